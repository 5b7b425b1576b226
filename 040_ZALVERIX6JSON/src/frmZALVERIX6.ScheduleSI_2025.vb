' Builds the ScheduleSI object of a JSON return through WriteJSON, for the client in Glcode and
' the year whose first four characters are in GlYear. SchSIJSON25 first reads several efile
' amounts into locals, then reads the client's ret_misc row, whose four slots (sec_, rate_, amtin_
' and amttax_ 1 to 4) hold section codes with their rates, income and tax. It walks a fixed
' sequence of section codes. At each step, a slot carrying that code is written by one of four
' slot handlers, and control returns through J to the following step; otherwise the step writes a
' default zero row or nothing. Str carries the separator between array rows, and TTIN and TTAX
' build the totals written after the array together with the GLVDA amounts. From 2016, when there
' is nothing to report, a fixed list of zero rows is written instead.
Imports ADODB
Imports System.Security.Cryptography
Partial Public Class frmZALVERIX6
    Inherits Form

    ''' <summary>
    ''' Writes the "ScheduleSI" member and ends it with "},". It reads through con, and WriteJSON
    ''' must append text in call order, because each row is assembled from several consecutive
    ''' calls.
    ''' </summary>
    Private Sub SchSIJSON25()
        ' TTIN and TTAX are the running totals of special-rate income and tax. They are set only
        ' inside the ret_misc branch, so when there is nothing to report they stay 0, and the PTI
        ' rows below are then suppressed.
        Dim TTIN As Double, TTAX As Double
        ' GOSLTCG is set from 2025 when a 2A row is owed SIBBJ2A income and no slot took the 112A
        ' step. LOOP17 reads it so that it writes the 2A pair instead of handling slot 1, and then
        ' clears it.
        Dim GOSLTCG As Boolean = False
        Dim PTIDIVTAX As Double = 0

        ' Str is the prefix placed before each array element. It is empty until the first row is
        ' written and "," afterwards, so rows join without a leading or doubled comma.
        Dim Str As String = ""
        ' chkcls provides ChkSecCode. Its result for a slot's section and rate picks the handler
        ' branch, or else becomes the SecCode that is written.
        Dim chkcls As New clsMain
        Dim rsSPI As New Recordset
        rsSPI.CursorLocation = CursorLocationEnum.adUseClient

        Dim rsSIBBJ As New Recordset
        rsSIBBJ.CursorLocation = CursorLocationEnum.adUseClient

        Dim rsSPIIT As New Recordset
        rsSPIIT.CursorLocation = CursorLocationEnum.adUseClient

        Dim SplCodeDescE As String = ""
        Dim AddSplCode1 As String = ""

        ' Each pair read below is an income and its tax, and it stays 0 when its efile row is
        ' missing. The SIBBJ pairs feed the 21, 1A and 2A rows and their _BE companions in the
        ' slot handlers: 111A and 112 go to 1A and 1A_BE, 2A and 112A go to 2A and 2A_BE, and 21
        ' goes to 21_BE.
        Dim DIV17 As Double = 0
        Dim DIV17TAX As Double = 0
        Dim SIBBJLFY As Double = 0
        Dim SIBBJ112 As Double = 0
        Dim SIBBJ111A As Double = 0
        Dim SIBBJ112A As Double = 0
        Dim SIBBJ2A As Double = 0
        Dim SIBBJ21 As Double = 0
        Dim SIBBJTAX112 As Double = 0
        Dim SIBBJTAX111A As Double = 0
        Dim SIBBJTAX112A As Double = 0
        Dim SIBBJTAX2A As Double = 0
        Dim SIBBJTAX21 As Double = 0

        Str = ""
        ' Quotes in the client code are doubled so the SQL literal stays closed. The client-side
        ' cursor gives a real RecordCount, and it is opened static with optimistic locking.
        ' Only the first matching row is read, and with no row the values stay 0.
        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            ' Val(x & "") turns a DBNull or non-numeric field into 0 and reads a leading number
            ' otherwise. For example, "1250.50" gives 1250.5.
            SIBBJ112 = Val(rsSPI("txt1").Value & "")
            SIBBJTAX112 = Val(rsSPI("txt2").Value & "")
        End If
        rsSPI.Close()

        ' Every efile read reopens the same rsSPI after Close, so these reads must stay in
        ' sequence, each closed before the next opens.
        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            SIBBJ111A = Val(rsSPI("txt1").Value & "")
            SIBBJTAX111A = Val(rsSPI("txt2").Value & "")
        End If
        rsSPI.Close()

        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            SIBBJ112A = Val(rsSPI("txt1").Value & "")
            SIBBJTAX112A = Val(rsSPI("txt2").Value & "")
        End If
        rsSPI.Close()

        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            SIBBJ2A = Val(rsSPI("txt1").Value & "")
            SIBBJTAX2A = Val(rsSPI("txt2").Value & "")
        End If
        rsSPI.Close()

        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            SIBBJ21 = Val(rsSPI("txt1").Value & "")
            SIBBJTAX21 = Val(rsSPI("txt2").Value & "")
        End If
        rsSPI.Close()

        ' DIV17 and DIV17TAX feed the entry test, both totals and the 5BBDA row.
        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            DIV17 = Val(rsSPI("txt1").Value & "")
            DIV17TAX = Val(rsSPI("txt2").Value & "")
        End If
        rsSPI.Close()

        ' SIBBJLFY takes txt5, the field that later becomes the SIBBJ row's tax. Here it only
        ' feeds the entry test.
        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            SIBBJLFY = Val(rsSPI("txt5").Value & "")
        End If
        rsSPI.Close()

        Dim VDA As Double = 0, VDATAX As Double = 0
        ' PF111 keeps its values in num1 and num2 rather than in txt fields. VDA and VDATAX are
        ' added to TTIN and TTAX in every year.
        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            VDA = Val(rsSPI("num1").Value & "")
            VDATAX = Val(rsSPI("num2").Value & "")
        End If
        rsSPI.Close()

        Dim PTIINC As Double = 0
        Dim PTI_STCG15P As Double = 0
        Dim PTIINCTAX As Double = 0
        Dim PTI_LTCG10P112A As Double = 0
        Dim PTI_LTCG20P As Double = 0
        ' num2, num4 and num5 of APTIINC become the PTI_STCG15P, PTI_LTCG10P112A and PTI_LTCG20P
        ' rows written after the main rows.
        rsSPI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'APTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If (rsSPI.RecordCount > 0) Then
            rsSPI.MoveFirst()
            PTIINC = Val(rsSPI("num1").Value & "")
            PTI_STCG15P = Val(rsSPI("num2").Value & "")
            PTIINCTAX = Val(rsSPI("num3").Value & "")
            PTI_LTCG10P112A = Val(rsSPI("num4").Value & "")
            PTI_LTCG20P = Val(rsSPI("num5").Value & "")
        End If
        rsSPI.Close()

        WriteJSON("""ScheduleSI"":")
        WriteJSON("{")

        ' The ret_misc row stays open on rsSPI through the whole step walk, because every step and
        ' every slot handler reads its sec_, rate_, amtin_ and amttax_ fields.
        rsSPI.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsSPI.RecordCount > 0 Then

            ' The array header is written here only when a ret_misc row exists. The default block
            ' at LOOP36 depends on this header already being in place when it is reached by GoTo
            ' from below.
            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            rsSPI.MoveFirst()
            ' Slot rows are built only if some tax is nonzero, or (from 2019) the slot income plus
            ' VDA and SIBBJLFY is positive, or any SIBBJ income is positive. For example, with
            ' every slot at 0 and SIBBJ2A = 5000, the walk still runs through the last clause. The
            ' tax clause tests <> 0, so a negative total tax also enters.
            If (Val(rsSPI("amttax_1").Value & "") + Val(rsSPI("amttax_2").Value & "") + Val(rsSPI("amttax_3").Value & "") + Val(rsSPI("amttax_4").Value & "") + DIV17TAX + VDATAX <> 0) Or (Val(Mid(GlYear, 1, 4)) >= 2019 And Val(rsSPI("amtin_1").Value & "") + Val(rsSPI("amtin_2").Value & "") + Val(rsSPI("amtin_3").Value & "") + Val(rsSPI("amtin_4").Value & "") + VDA + SIBBJLFY > 0) Or (SIBBJ112 + SIBBJ111A + SIBBJ112A + SIBBJ2A + SIBBJ21 > 0) Then
                ' Outside 2020 to 2024, TTIN starts from the SIBBJ incomes instead of the slot
                ' incomes. For example, SIBBJ2A = 5000, DIV17 = 1000 and VDA = 0 give 6000 before
                ' any slot adds to it.
                If Val(Mid(GlYear, 1, 4)) >= 2020 And Val(Mid(GlYear, 1, 4)) < 2025 Then
                    TTIN = Val(rsSPI("amtin_1").Value & "") + Val(rsSPI("amtin_2").Value & "") + Val(rsSPI("amtin_3").Value & "") + Val(rsSPI("amtin_4").Value & "") + DIV17 + VDA
                Else
                    TTIN = SIBBJ112 + SIBBJ111A + SIBBJ112A + SIBBJ2A + SIBBJ21 + DIV17 + VDA
                End If
                ' TTAX always starts from the slot taxes, whatever the year.
                TTAX = Val(rsSPI("amttax_1").Value & "") + Val(rsSPI("amttax_2").Value & "") + Val(rsSPI("amttax_3").Value & "") + Val(rsSPI("amttax_4").Value & "") + DIV17TAX + VDATAX


                ' J records the step to resume after a slot handler. Each step sets J before its
                ' slot tests, and LOOP99 maps that value to the next step's label. For example, J
                ' = 2 before the 111A test means a match resumes at LOOP2.
                Dim J As Double = 1
LOOP1:
                J = 2

                ' A slot whose section is 111A replaces the default 1A row. Slots are tried 1 to 4
                ' and the first match jumps, so a second slot with the same section is not written
                ' by this step.
                If rsSPI("sec_1").Value & "" = "111A" Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "111A" Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "111A" Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "111A" Then GoTo LOOP38

                ' No slot matched, so the 1A default is written with zero amounts. The first row
                ' written uses Str = "" and so carries no leading comma.
                WriteJSON(Str & "{")
                WriteJSON("""SecCode"":""1A"",")
                WriteJSON("""SplRatePercent"":20,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                Str = ","
LOOP2:
                J = 3

                ' Section 112 is split by rate: a slot at 20 replaces the 21 default here, and one
                ' at 10 replaces the 22 default at the next step. A 112 slot at, say, 15 matches
                ' neither, and is written only if a later step matches it.
                If rsSPI("sec_1").Value & "" = "112" And (Val(rsSPI("rate_1").Value & "") = 20) Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "112" And (Val(rsSPI("rate_2").Value & "") = 20) Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "112" And (Val(rsSPI("rate_3").Value & "") = 20) Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "112" And (Val(rsSPI("rate_4").Value & "") = 20) Then GoTo LOOP38

                WriteJSON(Str & "{")
                WriteJSON("""SecCode"":""21"",")
                WriteJSON("""SplRatePercent"":12.5,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                Str = ","
LOOP3:
                J = 4

                If rsSPI("sec_1").Value & "" = "112" And (Val(rsSPI("rate_1").Value & "") = 10) Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "112" And (Val(rsSPI("rate_2").Value & "") = 10) Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "112" And (Val(rsSPI("rate_3").Value & "") = 10) Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "112" And (Val(rsSPI("rate_4").Value & "") = 10) Then GoTo LOOP38

                WriteJSON(Str & "{")
                WriteJSON("""SecCode"":""22"",")
                WriteJSON("""SplRatePercent"":10,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")

                Str = ","
                ' 21ciii has no slot check, so from 2014 it is always a zero row, written after the
                ' 22 default or, as LOOP99 resumes a match of 112 at 10% here, after the matched row.
LOOP4:
                If (Val(Mid(GlYear, 1, 4)) >= 2014) Then
                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""21ciii"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","
                End If

                ' A slot matched by the 112A tests below resumes at LOOP5. This skips the 2A
                ' default, while the 21ciii row written above stays.
                J = 4.5

                If (Val(Mid(GlYear, 1, 4)) >= 2019) Then

                    ' Only from 2019 does a 112A slot at 10% replace the 2A default. Before 2019,
                    ' neither the slot test nor the 2A row happens here.
                    If rsSPI("sec_1").Value & "" = "112A" And (Val(rsSPI("rate_1").Value & "") = 10) Then GoTo LOOP17
                    If rsSPI("sec_2").Value & "" = "112A" And (Val(rsSPI("rate_2").Value & "") = 10) Then GoTo LOOP24
                    If rsSPI("sec_3").Value & "" = "112A" And (Val(rsSPI("rate_3").Value & "") = 10) Then GoTo LOOP31
                    If rsSPI("sec_4").Value & "" = "112A" And (Val(rsSPI("rate_4").Value & "") = 10) Then GoTo LOOP38


                    ' From 2025, if the 2A income has no tax and no slot took this step, LOOP17 is
                    ' borrowed with GOSLTCG set, so it writes the 2A and 2A_BE rows from the SIBBJ
                    ' values. For example, SIBBJ2A = 8000 and SIBBJTAX2A = 0 write 2A with 8000
                    ' and 0, and the walk then resumes at LOOP5 because J is 4.5.
                    If Val(Mid(GlYear, 1, 4)) >= 2025 And SIBBJTAX2A = 0 And SIBBJ2A > 0 Then
                        GOSLTCG = True
                        GoTo LOOP17
                    End If

                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""2A"",")
                    WriteJSON("""SplRatePercent"":12.5,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","
                End If
LOOP5:
                J = 14
                ' Only 115BB at 30% replaces 5BB. A 115BB slot at any other rate leaves the zero
                ' 5BB row in place.
                If rsSPI("sec_1").Value & "" = "115BB" And (Val(rsSPI("rate_1").Value & "") = 30) Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "115BB" And (Val(rsSPI("rate_2").Value & "") = 30) Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "115BB" And (Val(rsSPI("rate_3").Value & "") = 30) Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "115BB" And (Val(rsSPI("rate_4").Value & "") = 30) Then GoTo LOOP38

                WriteJSON(Str & "{")
                WriteJSON("""SecCode"":""5BB"",")
                WriteJSON("""SplRatePercent"":30,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")

                Str = ","
LOOP40:
                J = 5
                If Val(Mid(GlYear, 1, 4)) >= 2024 Then

                    ' From 2024 the SIBBJ record supplies this row's code as stored and its rate, income
                    ' and tax read by Val, and its income and tax are added to the totals. With no record,
                    ' a zero 5BBJ row takes its place.
                    rsSIBBJ.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    ' A second recordset is used so that rsSPI keeps its ret_misc row for the
                    ' steps still to come. A static cursor opens on its first record, so the
                    ' fields are read without MoveFirst.
                    If rsSIBBJ.RecordCount > 0 Then
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""" & rsSIBBJ("txt2").Value & "" & """" & ",")
                        WriteJSON("""SplRatePercent"":" & Val(rsSIBBJ("txt3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Val(rsSIBBJ("txt4").Value & "") & ",")
                        WriteJSON("""SplRateIncTax"":" & Val(rsSIBBJ("txt5").Value & ""))
                        TTIN = TTIN + Val(rsSIBBJ("txt4").Value & "")
                        TTAX = TTAX + Val(rsSIBBJ("txt5").Value & "")
                        WriteJSON("}")
                        Str = ","
                    Else
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""5BBJ"",")
                        WriteJSON("""SplRatePercent"":30,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        Str = ","
                    End If
                    rsSIBBJ.Close()
                End If

                ' 5ADii from 2014 and 5ADiiiP from 2020 have no slot tests, so in those years they
                ' are always written as zero rows.
                If (Val(Mid(GlYear, 1, 4)) >= 2014) Then

                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""5ADii"",")
                    WriteJSON("""SplRatePercent"":30,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","

                End If

                If (Val(Mid(GlYear, 1, 4)) >= 2020) Then
                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""5ADiiiP"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","
                End If
LOOP6:
                ' 5BBDA is written here only for 2017 to 2019. From 2020 it moves to LOOP41 after
                ' the DTAA rows, and since the ranges do not overlap it is written at most once
                ' per run. For example, DIV17 = 2000 and DIV17TAX = 200 are written as they are.
                If (Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2020) Then
                    J = 6
                    If DIV17 <> 0 Then
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & DIV17 & ",")
                        WriteJSON("""SplRateIncTax"":" & DIV17TAX & "")
                        WriteJSON("}")
                        Str = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(Str & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            Str = ","
                        End If
                    End If
                End If
LOOP7:
                J = 7
                ' From here through LOOP13 the steps have no default row. A matching slot is
                ' written by its handler, and an unmatched code writes nothing.
                If rsSPI("sec_1").Value & "" = "5BBD" And (Val(rsSPI("rate_1").Value & "") = 15) Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "5BBD" And (Val(rsSPI("rate_2").Value & "") = 15) Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "5BBD" And (Val(rsSPI("rate_3").Value & "") = 15) Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "5BBD" And (Val(rsSPI("rate_4").Value & "") = 15) Then GoTo LOOP38

LOOP8:
                J = 8
                If rsSPI("sec_1").Value & "" = "115BBE" And (Val(rsSPI("rate_1").Value & "") = 30) Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "115BBE" And (Val(rsSPI("rate_2").Value & "") = 30) Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "115BBE" And (Val(rsSPI("rate_3").Value & "") = 30) Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "115BBE" And (Val(rsSPI("rate_4").Value & "") = 30) Then GoTo LOOP38

LOOP9:
                J = 9
                ' 4A1, 5A1b2, 7A, 5A1b1 and 5A1a match on section alone, at any rate.
                If rsSPI("sec_1").Value & "" = "4A1" Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "4A1" Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "4A1" Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "4A1" Then GoTo LOOP38

LOOP10:
                J = 10
                If rsSPI("sec_1").Value & "" = "5A1b2" Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "5A1b2" Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "5A1b2" Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "5A1b2" Then GoTo LOOP38

LOOP11:
                J = 11
                If rsSPI("sec_1").Value & "" = "7A" Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "7A" Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "7A" Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "7A" Then GoTo LOOP38

LOOP12:
                J = 12
                If rsSPI("sec_1").Value & "" = "5A1b1" Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "5A1b1" Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "5A1b1" Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "5A1b1" Then GoTo LOOP38
LOOP13:
                J = 13
                If rsSPI("sec_1").Value & "" = "5A1a" Then GoTo LOOP17
                If rsSPI("sec_2").Value & "" = "5A1a" Then GoTo LOOP24
                If rsSPI("sec_3").Value & "" = "5A1a" Then GoTo LOOP31
                If rsSPI("sec_4").Value & "" = "5A1a" Then GoTo LOOP38

LOOP15:
                J = 15
                ' From 2019 the DTAASTCG and DTAALTCG zero rows are always written. A slot holding
                ' DTAA or DTAAOS then takes the place of the DTAAOS default.
                If (Val(Mid(GlYear, 1, 4)) >= 2019) Then
                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""DTAASTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","


                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""DTAALTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","
                    If rsSPI("sec_1").Value & "" = "DTAA" Or rsSPI("sec_1").Value & "" = "DTAAOS" Then GoTo LOOP17
                    If rsSPI("sec_2").Value & "" = "DTAA" Or rsSPI("sec_2").Value & "" = "DTAAOS" Then GoTo LOOP24
                    If rsSPI("sec_3").Value & "" = "DTAA" Or rsSPI("sec_3").Value & "" = "DTAAOS" Then GoTo LOOP31
                    If rsSPI("sec_4").Value & "" = "DTAA" Or rsSPI("sec_4").Value & "" = "DTAAOS" Then GoTo LOOP38
                    WriteJSON(Str & "{")
                    WriteJSON("""SecCode"":""DTAAOS"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    Str = ","
                End If

LOOP41:
                ' From 2020, when DIV17 is zero the zero 5BBDA row is kept only for 2020, so from
                ' 2021 the row is left out entirely.
                If (Val(Mid(GlYear, 1, 4)) >= 2020) Then
                    If DIV17 <> 0 Then
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & DIV17 & ",")
                        WriteJSON("""SplRateIncTax"":" & DIV17TAX & "")
                        WriteJSON("}")
                        Str = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(Str & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            Str = ","
                        End If
                    End If
                End If

                ' The walk is over. LOOP14 sits at the end of the branch, so this jump skips the
                ' slot handlers below.
                GoTo LOOP14
LOOP17:
                Dim SecVal As String = ""
                ' ChkSecCode on slot 1 picks the branch, unless GOSLTCG was set at the 2A step. In
                ' that case SecVal is forced to 2A and the flag is cleared, so a later visit reads
                ' slot 1 again. On that borrowed route, slot 1's own amounts are not written.
                If GOSLTCG = False Then SecVal = chkcls.ChkSecCode(rsSPI("sec_1").Value & "", Val(rsSPI("rate_1").Value & "")) Else If Val(Mid(GlYear, 1, 4)) >= 2025 Then SecVal = "2A" : GOSLTCG = False
                Select Case SecVal

                    ' Codes 21, 1A and 2A are written as a pair by WriteSPI, the main row and then
                    ' its _BE row. The amounts come from the SIBBJ values, so the slot's own amtin
                    ' and amttax are neither written nor added to TTIN here.
                    Case "21"
                        ' Str is passed for the first row of the pair and set to "," before the
                        ' second, so the pair joins correctly whether or not rows precede it.
                        WriteSPI("21", "12.5", "0", "0", Str)
                        Str = ","
                        WriteSPI("21_BE", "20", CStr(SIBBJ21), CStr(SIBBJTAX21), Str)

                    Case "1A"
                        WriteSPI("1A", "20", CStr(SIBBJ111A), CStr(SIBBJTAX111A), Str)
                        Str = ","
                        WriteSPI("1A_BE", "15", CStr(SIBBJ112), CStr(SIBBJTAX112), Str)

                    Case "2A"
                        WriteSPI("2A", "12.5", CStr(SIBBJ2A), CStr(SIBBJTAX2A), Str)
                        Str = ","
                        WriteSPI("2A_BE", "10", CStr(SIBBJ112A), CStr(SIBBJTAX112A), Str)
                    Case Else
                        ' A negative slot tax is written as 0. The slot income is added to TTIN
                        ' outside 2020 to 2024, where the amtin sum already holds it.
                        Dim Rate1 As Double = Val(rsSPI("rate_1").Value & "")
                        Dim Amt1 As Double = Val(rsSPI("amtin_1").Value & "")
                        Dim Tax1 As Double = Val(rsSPI("amttax_1").Value & "")
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""" & chkcls.ChkSecCode(rsSPI("sec_1").Value, Val(rsSPI("rate_1").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rsSPI("rate_1").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Amt1 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(Tax1 > 0, Tax1, 0) & "")
                        WriteJSON("}")

                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then TTIN = TTIN + Amt1
                End Select

                Str = ","
                ' Each handler leaves through LOOP99 and never falls into the next handler.
                GoTo LOOP99

LOOP24:
                ' Slot 2's handler differs from the other slots for codes 21 and 2A. For both it
                ' writes SIBBJ2A and SIBBJTAX2A and then zeroes them, so a later 2A row carries 0.
                ' The 2025 GOSLTCG route, which needs SIBBJ2A > 0, is then no longer taken.
                Select Case chkcls.ChkSecCode(rsSPI("sec_2").Value, Val(rsSPI("rate_2").Value & ""))
                    Case "21"
                        WriteSPI("21", "12.5", CStr(SIBBJ2A), CStr(SIBBJTAX2A), Str)
                        Str = ","
                        SIBBJ2A = 0
                        SIBBJTAX2A = 0
                        WriteSPI("21_BE", "20", CStr(SIBBJ21), CStr(SIBBJTAX21), Str)
                    Case "1A"
                        WriteSPI("1A", "20", CStr(SIBBJ111A), CStr(SIBBJTAX111A), Str)
                        Str = ","
                        WriteSPI("1A_BE", "15", CStr(SIBBJ112), CStr(SIBBJTAX112), Str)
                    Case "2A"
                        WriteSPI("2A", "12.5", CStr(SIBBJ2A), CStr(SIBBJTAX2A), Str)
                        Str = ","
                        SIBBJ2A = 0
                        SIBBJTAX2A = 0
                        WriteSPI("2A_BE", "10", CStr(SIBBJ112A), CStr(SIBBJTAX112A), Str)
                    Case Else
                        Dim Rate2 As Double = Val(rsSPI("rate_2").Value & "")
                        Dim Amt2 As Double = Val(rsSPI("amtin_2").Value & "")
                        Dim Tax2 As Double = Val(rsSPI("amttax_2").Value & "")
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""" & chkcls.ChkSecCode(rsSPI("sec_2").Value, Val(rsSPI("rate_2").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rsSPI("rate_2").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Amt2 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(Tax2 > 0, Tax2, 0) & "")
                        WriteJSON("}")
                        Str = ","

                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then TTIN = TTIN + Amt2
                End Select
                Str = ","
                GoTo LOOP99

LOOP31:
                ' Slots 3 and 4 follow slot 1's handler: 21 is written as a zero row, 1A and 2A
                ' use the SIBBJ values, and other codes use the slot's own amounts.
                Select Case chkcls.ChkSecCode(rsSPI("sec_3").Value, Val(rsSPI("rate_3").Value & ""))
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0", Str)
                        Str = ","
                        WriteSPI("21_BE", "20", CStr(SIBBJ21), CStr(SIBBJTAX21), Str)
                    Case "1A"
                        WriteSPI("1A", "20", CStr(SIBBJ111A), CStr(SIBBJTAX111A), Str)
                        Str = ","
                        WriteSPI("1A_BE", "15", CStr(SIBBJ112), CStr(SIBBJTAX112), Str)
                    Case "2A"
                        WriteSPI("2A", "12.5", CStr(SIBBJ2A), CStr(SIBBJTAX2A), Str)
                        Str = ","
                        WriteSPI("2A_BE", "10", CStr(SIBBJ112A), CStr(SIBBJTAX112A), Str)
                    Case Else
                        Dim Rate3 As Double = Val(rsSPI("rate_3").Value & "")
                        Dim Amt3 As Double = Val(rsSPI("amtin_3").Value & "")
                        Dim Tax3 As Double = Val(rsSPI("amttax_3").Value & "")
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""" & chkcls.ChkSecCode(rsSPI("sec_3").Value, Val(rsSPI("rate_3").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rsSPI("rate_3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Amt3 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(Tax3 > 0, Tax3, 0) & "")
                        WriteJSON("}")

                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then TTIN = TTIN + Amt3
                End Select
                Str = ","
                GoTo LOOP99

LOOP38:
                Select Case chkcls.ChkSecCode(rsSPI("sec_4").Value, Val(rsSPI("rate_4").Value & ""))
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0", Str)
                        Str = ","
                        WriteSPI("21_BE", "20", CStr(SIBBJ21), CStr(SIBBJTAX21), Str)
                    Case "1A"
                        WriteSPI("1A", "20", CStr(SIBBJ111A), CStr(SIBBJTAX111A), Str)
                        Str = ","
                        WriteSPI("1A_BE", "15", CStr(SIBBJ112), CStr(SIBBJTAX112), Str)
                    Case "2A"
                        WriteSPI("2A", "12.5", CStr(SIBBJ2A), CStr(SIBBJTAX2A), Str)
                        Str = ","
                        WriteSPI("2A_BE", "10", CStr(SIBBJ112A), CStr(SIBBJTAX112A), Str)
                    Case Else
                        Dim Rate4 As Double = Val(rsSPI("rate_4").Value & "")
                        Dim Amt4 As Double = Val(rsSPI("amtin_4").Value & "")
                        Dim Tax4 As Double = Val(rsSPI("amttax_4").Value & "")
                        WriteJSON(Str & "{")
                        WriteJSON("""SecCode"":""" & chkcls.ChkSecCode(rsSPI("sec_4").Value, Val(rsSPI("rate_4").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rsSPI("rate_4").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Amt4 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(Tax4 > 0, Tax4, 0) & "")
                        WriteJSON("}")

                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then TTIN = TTIN + Amt4
                End Select
                ' Str is reset after every branch, because the Case Else row of this handler does
                ' not set it.
                Str = ","
' J values 1 to 15 resume at the step after the one that jumped. Case 4.5 matches exactly because
' J is a Double. A match at LOOP5 (14) resumes at LOOP40 and one at LOOP15 (15) at LOOP41.
LOOP99:
                ' A J value with no Case here falls through to LOOP14 and ends the walk early, so
                ' any new step needs its J value listed here.
                Select Case J
                    Case 1
                        GoTo LOOP1
                    Case 2
                        GoTo LOOP2
                    Case 3
                        GoTo LOOP3
                    Case 4
                        GoTo LOOP4
                    Case 4.5
                        GoTo LOOP5
                    Case 5
                        GoTo LOOP6
                    Case 6
                        GoTo LOOP7
                    Case 7
                        GoTo LOOP8
                    Case 8
                        GoTo LOOP9
                    Case 9
                        GoTo LOOP10
                    Case 10
                        GoTo LOOP11
                    Case 11
                        GoTo LOOP12
                    Case 12
                        GoTo LOOP13
                    Case 13
                        GoTo LOOP15
                    Case 14
                        GoTo LOOP40
                    Case 15
                        GoTo LOOP41
                End Select
LOOP14:
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2016 Then
                GoTo LOOP36
            End If
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2016 Then
            WriteJSON("""SplCodeRateTax"":[")
LOOP36:
            ' This block is reached only when no rows have been written yet. So it starts without
            ' Str, writes its own "}," separators, and leaves Str as "," for the rows appended
            ' after it.
            WriteJSON("{")
            WriteJSON("""SecCode"":""1A"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""21"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""22"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""21ciii"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")


            WriteJSON("{")
            WriteJSON("""SecCode"":""2A"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")

            WriteJSON("{")
            WriteJSON("""SecCode"":""5BB"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""5ADii"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")


            WriteJSON("{")
            WriteJSON("""SecCode"":""5ADiiiP"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("}")
            Str = ","
        End If
        ' rsSPI is closed on every path, because it was opened by the ret_misc query whether or
        ' not a row came back.
        rsSPI.Close()
        rsSPI = Nothing

        ' With no special-rate income the PTI amounts are discarded, so no PTI row appears even if
        ' APTIINC holds values.
        If TTIN = 0 Then
            PTI_LTCG20P = 0
            PTI_LTCG10P112A = 0
            PTI_STCG15P = 0
        End If

        ' Each PTI row's tax is its income at the stated rate, rounded to a whole number by Format
        ' "###0" with no thousands separator. For example, PTI_LTCG20P = 12346 gives 2469.2,
        ' written as 2469.
        If PTI_LTCG20P > 0 Then
            WriteJSON(Str & "{")
            WriteJSON("""SecCode"":""PTI_LTCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & PTI_LTCG20P & ",")
            WriteJSON("""SplRateIncTax"":" & Format((PTI_LTCG20P * 20 / 100), "###0") & "")
            WriteJSON("}")
            Str = ","
        End If
        If PTI_LTCG10P112A > 0 Then
            WriteJSON(Str & "{")
            WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":" & PTI_LTCG10P112A & ",")
            ' The 112A PTI tax is capped at TTAX. For example, PTI_LTCG10P112A = 50000 gives 5000
            ' at 10%, but if TTAX is 3000 the row carries 3000.
            If TTAX >= (PTI_LTCG10P112A * 10 / 100) Then
                WriteJSON("""SplRateIncTax"":" & Format(((PTI_LTCG10P112A * 10 / 100) + PTIDIVTAX), "###0") & "")
            Else
                WriteJSON("""SplRateIncTax"":" & Format((TTAX + PTIDIVTAX), "###0") & "")
            End If
            WriteJSON("}")
            Str = ","
        End If
        ' For example, PTI_STCG15P = 10001 gives 1500.15, written as 1500.
        If PTI_STCG15P > 0 Then
            WriteJSON(Str & "{")
            WriteJSON("""SecCode"":""PTI_STCG15P"",")
            WriteJSON("""SplRatePercent"":15,")
            WriteJSON("""SplRateInc"":" & PTI_STCG15P & ",")
            WriteJSON("""SplRateIncTax"":" & Format((PTI_STCG15P * 15 / 100), "###0") & "")
            WriteJSON("}")
            Str = ","
        End If


        ' 5BBH is written when either VDA tax or GLVDAC is positive. The row carries only GLVDAC
        ' and GLVDACTax, while GLVDAP and GLVDAPTax reach the output only through the totals.
        If GLVDAPTax > 0 Or GLVDACTax > 0 Or GLVDAC > 0 Then
            WriteJSON(Str & "{")
            WriteJSON("""SecCode"":""5BBH"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":" & GLVDAC & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDACTax, "###0") & "")
            WriteJSON("}")
            Str = ","
        End If

        ' The array is closed here after the last row, whichever path wrote the rows.
        WriteJSON("],")
        ' In VB, + binds tighter than &, so the sum is computed before it is appended. For
        ' example, TTIN = 6000, GLVDAP = 500 and GLVDAC = 1500 write "TotSplRateInc":8000,.
        WriteJSON("""TotSplRateInc"":" & Val(TTIN) + GLVDAP + GLVDAC & ",")
        WriteJSON("""TotSplRateIncTax"":" & Val(TTAX) + GLVDAPTax + GLVDACTax & "")
        ' The object ends with a trailing comma, so ScheduleSI must be followed by another member
        ' in the enclosing JSON.
        WriteJSON("},")

        rsSPI = Nothing
        rsSPIIT = Nothing

    End Sub
End Class

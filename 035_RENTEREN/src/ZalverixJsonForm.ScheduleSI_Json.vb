' Builds the ScheduleSI member of the JSON output by passing text fragments to WriteJSON in order,
' using rows for Glcode from the efile, zalverix_1 and ret_misc tables and rows that depend on the
' year in GlYear. Single values are read first. A chain of labelled blocks then looks for each
' section among the four column sets of the ret_misc row. A match jumps to a shared handler that
' writes that column, and the SecStep dispatch at label 19 resumes the chain at the next block.
' CommaStr, the running totals and TaxExemptAmt are shared across all these jumps, and the
' pass-through, VDA and total rows are written last.
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Takes no arguments. It reads Glcode, GlYear, con and the GLVDA values from outside the
    ''' method, and returns nothing. Its output exists only as the sequence of WriteJSON calls, so
    ''' their order is the JSON text.
    ''' </summary>
    Public Sub SchSIJSON()
        Dim TotTaxInc As Double
        Dim TotTax As Double
        ' Holds the tax left at or below zero after a 2A column has had its pass-through share
        ' taken off. It is added back in the PTI_LTCG10P112A row, so the two rows together keep
        ' the column's original tax.
        Dim TaxExemptAmt As Double = 0
        ' Starts empty and becomes "," once any array entry is written. Every entry after the
        ' first is prefixed with it, which keeps the array free of a leading or doubled comma
        ' whichever defaults or handlers run.
        Dim CommaStr As String = ""
        Dim ObjGenFun As New clsMain
        ' One recordset is reused for every query below, so each Open must be matched by a Close
        ' before the next Open. The last one, on ret_misc, stays open through the handlers because
        ' they read its columns.
        Dim rstSchSI As New ADODB.Recordset
        'SOP here we initialise recordset
        rstSchSI.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rstSchSIdiv17 As New ADODB.Recordset
        Dim rstSchSISBBJ As New ADODB.Recordset
        rstSchSISBBJ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rstSchSIdiv17.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim strSecCode As String = ""
        Dim strSchCode As String = ""
        ' Records which block to resume once a handler at labels 15 to 18 has written a column. It
        ' is a Double so that the fractional step 4.5 can fit between 4 and 14.
        Dim SecStep As Double
        Dim divid_17 As Double
        Dim divid_18 As Double
        Dim sibbj As Double
        ' Doubling single quotes in Glcode keeps it inside the SQL string literal. The client
        ' cursor set above gives an exact RecordCount for each test below. When no row exists, the
        ' variables keep the Double default of 0, and appending "" lets Val read a null field as
        ' 0.
        rstSchSI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstSchSI.RecordCount > 0 Then
            rstSchSI.MoveFirst()
            divid_17 = Val(rstSchSI.Fields("txt1").Value & "")
            divid_18 = Val(rstSchSI.Fields("txt2").Value & "")
        End If
        rstSchSI.Close()
        ' The SIBBJ tax in txt5 is read only to help open the gate further down.
        rstSchSI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstSchSI.RecordCount > 0 Then
            rstSchSI.MoveFirst()
            sibbj = Val(rstSchSI.Fields("txt5").Value & "")
        End If
        rstSchSI.Close()
        Dim InitAdvTaxPay As Double
        Dim InitAdvTaxPayI As Double
        ' The PF111 income and tax feed the SecCode 1 row and both totals.
        rstSchSI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstSchSI.RecordCount > 0 Then
            rstSchSI.MoveFirst()
            InitAdvTaxPay = Val(rstSchSI.Fields("num1").Value & "")
            InitAdvTaxPayI = Val(rstSchSI.Fields("num2").Value & "")
        End If
        rstSchSI.Close()
        Dim issibbj As Boolean = False
        ' Runs the same SIBBJ query again. Here only the existence of a row matters, because
        ' issibbj alone opens the gate even when every amount is zero.
        rstSchSI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstSchSI.RecordCount > 0 Then
            issibbj = True
        End If
        rstSchSI.Close()
        Dim PTI_LTCG20P As Double, PTI_LTCG10InA As Double, PTI_STCG15PTax As Double, PTI_STCG15P As Double, PTI_LTCGA As Double
        ' num2, num4 and num5 are the pass-through amounts that the handlers subtract from
        ' matching columns. They reappear as separate PTI rows after the array's other entries.
        rstSchSI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'APTIINC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstSchSI.RecordCount > 0 Then
            rstSchSI.MoveFirst()
            PTI_LTCG20P = Val(rstSchSI.Fields("num1").Value & "")
            PTI_STCG15P = Val(rstSchSI.Fields("num2").Value & "")
            PTI_STCG15PTax = Val(rstSchSI.Fields("num3").Value & "")
            PTI_LTCG10InA = Val(rstSchSI.Fields("num4").Value & "")
            PTI_LTCGA = Val(rstSchSI.Fields("num5").Value & "")
        End If
        rstSchSI.Close()
        ' When fig_sptax is zero, the 15% pass-through amount is dropped. Neither the 1A
        ' subtraction in the handlers nor the PTI_STCG15P row will then happen.
        rstSchSI.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Val(rstSchSI.Fields("fig_sptax").Value & "") = 0 Then
            PTI_STCG15P = 0
        End If
        rstSchSI.Close()
        'For All YEAR
        WriteJSON("""ScheduleSI"":")
        ' This object is closed only at the end of the method, after the array and both totals
        ' have been written.
        WriteJSON("{")
        ' The row holds four parallel column sets, sec_n, rate_n, amtin_n and amttax_n with n from
        ' 1 to 4. Every lookup below scans them in the order 1 to 4.
        rstSchSI.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        WriteJSON("""SplCodeRateTax"":")
        WriteJSON("[")
        ' When no ret_misc row exists, control falls past this If to label 153, which writes zero
        ' defaults from 2016.
        If rstSchSI.RecordCount > 0 Then
            rstSchSI.MoveFirst()
            ' The gate opens on any nonzero tax, on positive income from 2019, or on an SIBBJ row.
            ' For example, a year beginning 2019 with amtin_1 of 50000 and no tax opens it, while
            ' the same row in 2018 does not and goes to the 2016 defaults.
            If ((Val(rstSchSI.Fields("amttax_1").Value & "") + Val(rstSchSI.Fields("amttax_2").Value & "") + Val(rstSchSI.Fields("amttax_3").Value & "") + Val(rstSchSI.Fields("amttax_4").Value & "") + divid_18 + InitAdvTaxPayI <> 0) Or (Val(Mid(GlYear, 1, 4)) >= 2019 And Val(rstSchSI.Fields("amtin_1").Value & "") + Val(rstSchSI.Fields("amtin_2").Value & "") + Val(rstSchSI.Fields("amtin_3").Value & "") + Val(rstSchSI.Fields("amtin_4").Value & "") + InitAdvTaxPay + sibbj > 0) Or issibbj = True) Then
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    ' Before 2020, TotTaxInc stays 0 unless the SIBBJ row adds to it from 2024, so
                    ' the reported income total for those years is only GLVDAP plus GLVDAC.
                    TotTaxInc = Val(rstSchSI.Fields("amtin_1").Value & "") + Val(rstSchSI.Fields("amtin_2").Value & "") + Val(rstSchSI.Fields("amtin_3").Value & "") + Val(rstSchSI.Fields("amtin_4").Value & "") + divid_17 + InitAdvTaxPay
                End If
                ' Both totals come from the raw column sums before any pass-through subtraction.
                ' Splitting a column into a reduced row and a PTI row therefore leaves the totals
                ' unchanged.
                TotTax = Val(rstSchSI.Fields("amttax_1").Value & "") + Val(rstSchSI.Fields("amttax_2").Value & "") + Val(rstSchSI.Fields("amttax_3").Value & "") + Val(rstSchSI.Fields("amttax_4").Value & "") + divid_18 + InitAdvTaxPayI

                ' The SecCode 1 entry is always the first in the array, so it carries no CommaStr
                ' prefix.
                WriteJSON("{")
                WriteJSON("""SecCode"":""1"",")
                WriteJSON("""SplRatePercent"":1,")
                WriteJSON("""SplRateInc"":" & InitAdvTaxPay & ",")
                WriteJSON("""SplRateIncTax"":" & InitAdvTaxPayI & "")
                WriteJSON("}")
                CommaStr = ","
                SecStep = 1
1:
                ' Each block follows the same pattern: it sets SecStep to the block after it, then
                ' scans columns 1 to 4. The first matching column jumps to its handler, and only
                ' when no column matches is the zero default written. A second column holding the
                ' same section is never written, because the dispatch resumes at the next block.
                SecStep = 2
                If ((rstSchSI.Fields("sec_1").Value & "") = "111A") Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "111A") Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "111A") Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "111A") Then GoTo 18
                WriteJSON(CommaStr & "{")
                WriteJSON("""SecCode"":""1A"",")
                WriteJSON("""SplRatePercent"":15,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                CommaStr = ","
2:
                SecStep = 3
                ' Section 112 is split by rate. A 20% column is matched here as 21, and a 10%
                ' column is matched by the next block as 22. For example, sec_2 = "112" with
                ' rate_2 = 10 fails every test here and jumps at the second test of the next
                ' block.
                If ((rstSchSI.Fields("sec_1").Value & "") = "112" And Val(rstSchSI.Fields("rate_1").Value & "") = 20) Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "112" And Val(rstSchSI.Fields("rate_2").Value & "") = 20) Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "112" And Val(rstSchSI.Fields("rate_3").Value & "") = 20) Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "112" And Val(rstSchSI.Fields("rate_4").Value & "") = 20) Then GoTo 18
                WriteJSON(CommaStr & "{")
                WriteJSON("""SecCode"":""21"",")
                WriteJSON("""SplRatePercent"":20,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                CommaStr = ","
3:
                SecStep = 4
                If ((rstSchSI.Fields("sec_1").Value & "") = "112" And Val(rstSchSI.Fields("rate_1").Value & "") = 10) Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "112" And Val(rstSchSI.Fields("rate_2").Value & "") = 10) Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "112" And Val(rstSchSI.Fields("rate_3").Value & "") = 10) Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "112" And Val(rstSchSI.Fields("rate_4").Value & "") = 10) Then GoTo 18
                WriteJSON(CommaStr & "{")
                WriteJSON("""SecCode"":""22"",")
                WriteJSON("""SplRatePercent"":10,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                CommaStr = ","
                ' 21ciii has no lookup: from 2014 it is always a zero row, written after the 22
                ' default or, as the handler of a 112 column at 10% resumes here, after that row.
4:
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    WriteJSON(CommaStr & "{")
                    WriteJSON("""SecCode"":""21ciii"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    CommaStr = ","
                End If
                ' Case 4.5 in the dispatch matches this value exactly and resumes at label 5.
                SecStep = 4.5
                ' Before 2019, neither the 112A lookup nor the 2A default runs, so no 2A entry
                ' appears.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    If ((rstSchSI.Fields("sec_1").Value & "") = "112A" And Val(rstSchSI.Fields("rate_1").Value & "") = 10) Then GoTo 15
                    If ((rstSchSI.Fields("sec_2").Value & "") = "112A" And Val(rstSchSI.Fields("rate_2").Value & "") = 10) Then GoTo 16
                    If ((rstSchSI.Fields("sec_3").Value & "") = "112A" And Val(rstSchSI.Fields("rate_3").Value & "") = 10) Then GoTo 17
                    If ((rstSchSI.Fields("sec_4").Value & "") = "112A" And Val(rstSchSI.Fields("rate_4").Value & "") = 10) Then GoTo 18
                    WriteJSON(CommaStr & "{")
                    WriteJSON("""SecCode"":""2A"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    CommaStr = ","
                End If
5:
                ' Step 14 resumes at label 6, not at 15, because 15 is reserved for the DTAA
                ' block. The step numbers follow the labels, not counting order.
                SecStep = 14
                If ((rstSchSI.Fields("sec_1").Value & "") = "115BB" And Val(rstSchSI.Fields("rate_1").Value & "") = 30) Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "115BB" And Val(rstSchSI.Fields("rate_2").Value & "") = 30) Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "115BB" And Val(rstSchSI.Fields("rate_3").Value & "") = 30) Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "115BB" And Val(rstSchSI.Fields("rate_4").Value & "") = 30) Then GoTo 18
                WriteJSON(CommaStr & "{")
                WriteJSON("""SecCode"":""5BB"",")
                WriteJSON("""SplRatePercent"":30,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                CommaStr = ","
6:
                SecStep = 5

                ' From 2024 the SIBBJ row is written with its stored code, and its rate, income
                ' and tax read by Val; its income and tax are added to the totals. Without
                ' a row the 5BBJ zero entry is written instead.
                If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                    ' A separate recordset is used because rstSchSI still holds the ret_misc row
                    ' that the later blocks and handlers read.
                    rstSchSISBBJ.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rstSchSISBBJ.RecordCount > 0 Then
                        WriteJSON(CommaStr & "{")
                        WriteJSON("""SecCode"":""" & rstSchSISBBJ.Fields("txt2").Value & "" & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rstSchSISBBJ.Fields("txt3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Val(rstSchSISBBJ.Fields("txt4").Value & "") & ",")
                        WriteJSON("""SplRateIncTax"":" & Val(rstSchSISBBJ.Fields("txt5").Value & "") & "")
                        TotTaxInc = TotTaxInc + Val(rstSchSISBBJ.Fields("txt4").Value & "")
                        TotTax = TotTax + Val(rstSchSISBBJ.Fields("txt5").Value & "")
                        WriteJSON("}")
                        CommaStr = ","
                    Else
                        WriteJSON(CommaStr & "{")
                        WriteJSON("""SecCode"":""5BBJ"",")
                        WriteJSON("""SplRatePercent"":30,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        CommaStr = ","
                    End If
                    rstSchSISBBJ.Close()
                End If
                ' These zero rows have no lookup. 5ADii appears from 2014, and 5ADiiiP from 2020.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    WriteJSON(CommaStr & "{")
                    WriteJSON("""SecCode"":""5ADii"",")
                    WriteJSON("""SplRatePercent"":30,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    CommaStr = ","
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    WriteJSON(CommaStr & "{")
                    WriteJSON("""SecCode"":""5ADiiiP"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    CommaStr = ","
                End If
61:
                ' For 2017 to 2019, 5BBDA is written here. From 2020 it moves to label 13, after
                ' the DTAA rows. Within this range the inner test on 2021 is always true, so a
                ' zero row appears whenever divid_17 is 0.
                If (Val(Mid(GlYear, 1, 4)) >= 2017) And Val(Mid(GlYear, 1, 4)) < 2020 Then
                    SecStep = 6
                    ' The DIV17 pair is written as its own row. divid_18 is always part of TotTax,
                    ' but divid_17 enters TotTaxInc only from 2020.
                    If (divid_17 <> 0) Then
                        WriteJSON(CommaStr & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & divid_17 & ",")
                        WriteJSON("""SplRateIncTax"":" & divid_18 & "")
                        WriteJSON("}")
                        CommaStr = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(CommaStr & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            CommaStr = ","
                        End If
                    End If
                End If
62:
                SecStep = 7
                ' From here to label 11 the blocks have no zero default. A 5BBD, 115BBE, 4A1,
                ' 5A1b2, 7A, 5A1b1 or 5A1a entry appears only when some column matches.
                If ((rstSchSI.Fields("sec_1").Value & "") = "5BBD" And Val(rstSchSI.Fields("rate_1").Value & "") = 15) Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "5BBD" And Val(rstSchSI.Fields("rate_2").Value & "") = 15) Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "5BBD" And Val(rstSchSI.Fields("rate_3").Value & "") = 15) Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "5BBD" And Val(rstSchSI.Fields("rate_4").Value & "") = 15) Then GoTo 18
63:
                SecStep = 8
                If ((rstSchSI.Fields("sec_1").Value & "") = "115BBE" And Val(rstSchSI.Fields("rate_1").Value & "") = 30) Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "115BBE" And Val(rstSchSI.Fields("rate_2").Value & "") = 30) Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "115BBE" And Val(rstSchSI.Fields("rate_3").Value & "") = 30) Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "115BBE" And Val(rstSchSI.Fields("rate_4").Value & "") = 30) Then GoTo 18
7:
                SecStep = 9
                ' These sections are matched on the code alone, whatever the rate, so the handler
                ' writes the column's own rate.
                If ((rstSchSI.Fields("sec_1").Value & "") = "4A1") Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "4A1") Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "4A1") Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "4A1") Then GoTo 18
8:
                SecStep = 10
                If ((rstSchSI.Fields("sec_1").Value & "") = "5A1b2") Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "5A1b2") Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "5A1b2") Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "5A1b2") Then GoTo 18
9:
                SecStep = 11
                If ((rstSchSI.Fields("sec_1").Value & "") = "7A") Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "7A") Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "7A") Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "7A") Then GoTo 18
10:
                SecStep = 12
                If ((rstSchSI.Fields("sec_1").Value & "") = "5A1b1") Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "5A1b1") Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "5A1b1") Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "5A1b1") Then GoTo 18
11:
                SecStep = 13
                If ((rstSchSI.Fields("sec_1").Value & "") = "5A1a") Then GoTo 15
                If ((rstSchSI.Fields("sec_2").Value & "") = "5A1a") Then GoTo 16
                If ((rstSchSI.Fields("sec_3").Value & "") = "5A1a") Then GoTo 17
                If ((rstSchSI.Fields("sec_4").Value & "") = "5A1a") Then GoTo 18
12:
                SecStep = 15
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' Both DTAA rows are written as zeros before any DTAA or DTAAOS column, so a
                    ' matching column follows them as a further entry.
                    WriteJSON(CommaStr & "{")
                    WriteJSON("""SecCode"":""DTAASTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    CommaStr = ","
                    WriteJSON(CommaStr & "{")
                    WriteJSON("""SecCode"":""DTAALTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    CommaStr = ","
                    ' A DTAA or DTAAOS match leaves SecStep at 15, so once that column is
                    ' written control resumes at label 13 with the 5BBDA entry below, for 2020
                    ' onward.
                    If ((rstSchSI.Fields("sec_1").Value & "") = "DTAA" Or (rstSchSI.Fields("sec_1").Value & "") = "DTAAOS") Then GoTo 15
                    If ((rstSchSI.Fields("sec_2").Value & "") = "DTAA" Or (rstSchSI.Fields("sec_2").Value & "") = "DTAAOS") Then GoTo 16
                    If ((rstSchSI.Fields("sec_3").Value & "") = "DTAA" Or (rstSchSI.Fields("sec_3").Value & "") = "DTAAOS") Then GoTo 17
                    If ((rstSchSI.Fields("sec_4").Value & "") = "DTAA" Or (rstSchSI.Fields("sec_4").Value & "") = "DTAAOS") Then GoTo 18
                End If
13:
                ' The year 2020 gets a zero 5BBDA row when divid_17 is 0, and 2021 onward writes
                ' nothing. For example, a year of 2022 with no DIV17 row leaves the array without
                ' any 5BBDA entry.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    If (divid_17 <> 0) Then
                        WriteJSON(CommaStr & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & divid_17 & ",")
                        WriteJSON("""SplRateIncTax"":" & divid_18 & "")
                        WriteJSON("}")
                        CommaStr = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(CommaStr & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            CommaStr = ","
                        End If
                    End If
                End If
14:
            Else
                ' With the gate closed, years from 2016 get the zero defaults at label 153.
                ' Earlier years skip to 155 with no entries from ret_misc.
                If (Val(Mid(GlYear, 1, 4)) >= 2016) Then GoTo 153
            End If

            ' Reached once the block chain has finished. It jumps over the handlers, which run
            ' only through the GoTo statements in the blocks.
            GoTo 155
15:
            ' Handler for column 1, shared by every block that matches in column 1. The block that
            ' jumped is known only through SecStep, which is read at label 19.
            Dim chksecVar As String
            chksecVar = ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_1").Value, Val(rstSchSI.Fields("rate_1").Value & ""))
            Dim rates_1 As Double = Val(rstSchSI.Fields("rate_1").Value & "")
            Dim amtin_1 As Double = Val(rstSchSI.Fields("amtin_1").Value & "")
            Dim amttax_1 As Double = Val(rstSchSI.Fields("amttax_1").Value & "")
            ' The pass-through part is moved out of the column. With amtin_1 500000, amttax_1
            ' 100000 and PTI_LTCGA 120000, the tax becomes 100000 minus 24000, or 76000, and the
            ' income becomes 380000. The later PTI_LTCG20P row carries 120000 and 24000.
            If chksecVar = "21" And rates_1 = 20 And PTI_LTCGA > 0 And amtin_1 > 0 Then
                amttax_1 = Val(amttax_1) - Val(Format(PTI_LTCGA * 20 / 100, "###0"))
                amtin_1 = Val(amtin_1) - PTI_LTCGA
            ElseIf chksecVar = "1A" And rates_1 = 15 And PTI_STCG15P > 0 And amtin_1 > 0 Then
                amttax_1 = Val(amttax_1) - Val(Format(PTI_STCG15P * 15 / 100, "###0"))
                amtin_1 = Val(amtin_1) - PTI_STCG15P
            ElseIf chksecVar = "2A" And rates_1 = 10 And PTI_LTCG10InA > 0 And amtin_1 > 0 Then
                amttax_1 = Val(amttax_1) - Val(Format(PTI_LTCG10InA * 10 / 100, "###0"))
                amtin_1 = Val(amtin_1) - PTI_LTCG10InA
            End If
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""" & ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_1").Value, Val(rstSchSI.Fields("rate_1").Value & "")) & """,")
            WriteJSON("""SplRatePercent"":" & Val(rstSchSI.Fields("rate_1").Value & "") & ",")
            WriteJSON("""SplRateInc"":" & amtin_1 & ",")
            ' A 2A tax that drops to zero or below is written as 0 and carried in TaxExemptAmt.
            ' For example, a tax of 3000 less 5000 on a 50000 pass-through gives minus 2000. The
            ' PTI row then shows 5000 minus 2000, or 3000.
            If chksecVar = "2A" And rates_1 = 10 Then
                If amttax_1 > 0 Then
                    WriteJSON("""SplRateIncTax"":" & amttax_1 & "")
                Else
                    TaxExemptAmt = amttax_1
                    WriteJSON("""SplRateIncTax"":0")
                End If
            Else
                WriteJSON("""SplRateIncTax"":" & amttax_1 & "")
            End If
            WriteJSON("}")
            CommaStr = ","
            ' Skips the other handlers and goes to the SecStep dispatch.
            GoTo 19
16:
            Dim chksec_2 As String
            ' Same steps as the column 1 handler, applied to the _2 fields.
            chksec_2 = ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_2").Value, Val(rstSchSI.Fields("rate_2").Value & ""))
            Dim rate_2 As Double = Val(rstSchSI.Fields("rate_2").Value & "")
            Dim amtin_2 As Double = Val(rstSchSI.Fields("amtin_2").Value & "")
            Dim amttax_2 As Double = Val(rstSchSI.Fields("amttax_2").Value & "")
            If chksec_2 = "21" And rate_2 = 20 And PTI_LTCGA > 0 And amtin_2 > 0 Then
                amttax_2 = Val(amttax_2) - Val(Format(PTI_LTCGA * 20 / 100, "###0"))
                amtin_2 = Val(amtin_2) - PTI_LTCGA
            ElseIf chksec_2 = "1A" And rate_2 = 15 And PTI_STCG15P > 0 And amtin_2 > 0 Then
                amttax_2 = Val(amttax_2) - Val(Format(PTI_STCG15P * 15 / 100, "###0"))
                amtin_2 = Val(amtin_2) - PTI_STCG15P
            ElseIf chksec_2 = "2A" And rate_2 = 10 And PTI_LTCG10InA > 0 And amtin_2 > 0 Then
                amttax_2 = Val(amttax_2) - Val(Format(PTI_LTCG10InA * 10 / 100, "###0"))
                amtin_2 = Val(amtin_2) - PTI_LTCG10InA
            End If
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""" & ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_2").Value, Val(rstSchSI.Fields("rate_2").Value & "")) & """,")
            WriteJSON("""SplRatePercent"":" & Val(rstSchSI.Fields("rate_2").Value & "") & ",")
            WriteJSON("""SplRateInc"":" & amtin_2 & ",")
            If chksec_2 = "2A" And rate_2 = 10 Then
                If amttax_2 > 0 Then
                    WriteJSON("""SplRateIncTax"":" & amttax_2 & "")
                Else
                    TaxExemptAmt = amttax_2
                    WriteJSON("""SplRateIncTax"":0")
                End If
            Else
                WriteJSON("""SplRateIncTax"":" & amttax_2 & "")
            End If

            WriteJSON("}")
            CommaStr = ","
            GoTo 19
17:
            Dim chksec_3 As String
            ' Same steps as the column 1 handler, applied to the _3 fields.
            chksec_3 = ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_3").Value, Val(rstSchSI.Fields("rate_3").Value & ""))
            Dim rate_3 As Double = Val(rstSchSI.Fields("rate_3").Value & "")
            Dim amtin_3 As Double = Val(rstSchSI.Fields("amtin_3").Value & "")
            Dim amttax_3 As Double = Val(rstSchSI.Fields("amttax_3").Value & "")
            If chksec_3 = "21" And rate_3 = 20 And PTI_LTCGA > 0 And amtin_3 > 0 Then
                amttax_3 = Val(amttax_3) - Val(Format(PTI_LTCGA * 20 / 100, "###0"))
                amtin_3 = Val(amtin_3) - PTI_LTCGA
            ElseIf chksec_3 = "1A" And rate_3 = 15 And PTI_STCG15P > 0 And amtin_3 > 0 Then
                amttax_3 = Val(amttax_3) - Val(Format(PTI_STCG15P * 15 / 100, "###0"))
                amtin_3 = Val(amtin_3) - PTI_STCG15P
            ElseIf chksec_3 = "2A" And rate_3 = 10 And PTI_LTCG10InA > 0 And amtin_3 > 0 Then
                amttax_3 = Val(amttax_3) - Val(Format(PTI_LTCG10InA * 10 / 100, "###0"))
                amtin_3 = Val(amtin_3) - PTI_LTCG10InA
            End If
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""" & ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_3").Value, Val(rstSchSI.Fields("rate_3").Value & "")) & """,")
            WriteJSON("""SplRatePercent"":" & Val(rstSchSI.Fields("rate_3").Value & "") & ",")
            WriteJSON("""SplRateInc"":" & amtin_3 & ",")
            If chksec_3 = "2A" And rate_3 = 10 Then
                If amttax_3 > 0 Then
                    WriteJSON("""SplRateIncTax"":" & amttax_3 & "")
                Else
                    TaxExemptAmt = amttax_3
                    WriteJSON("""SplRateIncTax"":0")
                End If
            Else
                WriteJSON("""SplRateIncTax"":" & amttax_3 & "")
            End If
            WriteJSON("}")
            CommaStr = ","
            GoTo 19
18:
            Dim chksec_4 As String
            ' Same steps as the column 1 handler, applied to the _4 fields. It falls straight into
            ' the dispatch, with no GoTo.
            chksec_4 = ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_4").Value, Val(rstSchSI.Fields("rate_4").Value & ""))
            Dim rate_4 As Double = Val(rstSchSI.Fields("rate_4").Value & "")
            Dim amtin_4 As Double = Val(rstSchSI.Fields("amtin_4").Value & "")
            Dim amttax_4 As Double = Val(rstSchSI.Fields("amttax_4").Value & "")
            If chksec_4 = "21" And rate_4 = 20 And PTI_LTCGA > 0 And amtin_4 > 0 Then
                amttax_4 = Val(amttax_4) - Val(Format(PTI_LTCGA * 20 / 100, "###0"))
                amtin_4 = Val(amtin_4) - PTI_LTCGA
            ElseIf chksec_4 = "1A" And rate_4 = 15 And PTI_STCG15P > 0 And amtin_4 > 0 Then
                amttax_4 = Val(amttax_4) - Val(Format(PTI_STCG15P * 15 / 100, "###0"))
                amtin_4 = Val(amtin_4) - PTI_STCG15P
            ElseIf chksec_4 = "2A" And rate_4 = 10 And PTI_LTCG10InA > 0 And amtin_4 > 0 Then
                amttax_4 = Val(amttax_4) - Val(Format(PTI_LTCG10InA * 10 / 100, "###0"))
                amtin_4 = Val(amtin_4) - PTI_LTCG10InA
            End If
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""" & ObjGenFun.ChkSecCode(rstSchSI.Fields("sec_4").Value, Val(rstSchSI.Fields("rate_4").Value & "")) & """,")
            WriteJSON("""SplRatePercent"":" & Val(rstSchSI.Fields("rate_4").Value & "") & ",")
            WriteJSON("""SplRateInc"":" & amtin_4 & ",")
            If chksec_4 = "2A" And rate_4 = 10 Then
                If amttax_4 > 0 Then
                    WriteJSON("""SplRateIncTax"":" & amttax_4 & "")
                Else
                    TaxExemptAmt = amttax_4
                    WriteJSON("""SplRateIncTax"":0")
                End If
            Else
                WriteJSON("""SplRateIncTax"":" & amttax_4 & "")
            End If
            WriteJSON("}")
            CommaStr = ","
19:
            ' SecStep names the block to resume after a column has been written by labels 15
            ' to 18. Each block sets it before its lookup, so each case sends control to the
            ' block after the one that jumped (4.5 resumes at label 5, 14 at label 6). Step
            ' 15, set in the DTAA block, resumes at label 13 for the 5BBDA entry.
            Select Case SecStep
                Case 1
                    GoTo 1
                Case 2
                    GoTo 2
                Case 3
                    GoTo 3
                Case 4
                    GoTo 4
                Case 4.5
                    GoTo 5
                Case 5
                    GoTo 61
                Case 6
                    GoTo 62
                Case 7
                    GoTo 63
                Case 8
                    GoTo 7
                Case 9
                    GoTo 8
                Case 10
                    GoTo 9
                Case 11
                    GoTo 10
                Case 12
                    GoTo 11
                Case 13
                    GoTo 12
                Case 14
                    GoTo 6
                Case 15
                    GoTo 13
            End Select
            GoTo 155
        End If
153:
        ' CommaStr is still empty on both paths into label 153, so only the first row uses it. The
        ' other rows put their comma after the closing brace, and the last sets CommaStr for the
        ' PTI and VDA rows.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""1"",")
            WriteJSON("""SplRatePercent"":1,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""1A"",")
            WriteJSON("""SplRatePercent"":15,")
            WriteJSON("""SplRateInc"":0,")
            WriteJSON("""SplRateIncTax"":0")
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""21"",")
            WriteJSON("""SplRatePercent"":20,")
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
            WriteJSON("""SplRatePercent"":10,")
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
            CommaStr = ","
        End If
155:
3333:
        ' Every path to this point arrives with the ret_misc recordset still open, so it is closed
        ' once here.
        rstSchSI.Close()
        rstSchSI = Nothing
156:
        ' The pass-through rows recompute the same rounded tax that the handlers subtracted, so
        ' each split column and its PTI row add up to the stored amounts.
        If PTI_LTCGA > 0 Then
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""PTI_LTCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & PTI_LTCGA & ",")
            WriteJSON("""SplRateIncTax"":" & Format(PTI_LTCGA * 20 / 100, "###0") & "")
            WriteJSON("}")
            CommaStr = ","
        End If
        If PTI_LTCG10InA > 0 Then
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":" & PTI_LTCG10InA & ",")
            ' TaxExemptAmt is zero or negative here, so it reduces this tax by whatever the 2A
            ' column could not absorb.
            WriteJSON("""SplRateIncTax"":" & Format(PTI_LTCG10InA * 10 / 100 + TaxExemptAmt, "###0") & "")
            WriteJSON("}")
            CommaStr = ","
        End If
        If PTI_STCG15P > 0 Then
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""PTI_STCG15P"",")
            WriteJSON("""SplRatePercent"":15,")
            WriteJSON("""SplRateInc"":" & PTI_STCG15P & ",")
            WriteJSON("""SplRateIncTax"":" & Format(PTI_STCG15P * 15 / 100, "###0") & "")
            WriteJSON("}")
            CommaStr = ","
        End If
        ' Both VDA rows are written together when any one of the three values is positive, even if
        ' the other rows then carry zeros.
        If GLVDAPTax > 0 Or GLVDACTax > 0 Or GLVDAC > 0 Then
            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""5BBH_BP"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":" & GLVDAP & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDAPTax, "###0") & "")
            WriteJSON("}")
            CommaStr = ","

            WriteJSON(CommaStr & "{")
            WriteJSON("""SecCode"":""5BBH"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":" & GLVDAC & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDACTax, "###0") & "")
            WriteJSON("}")
            CommaStr = ","
        End If

        WriteJSON("],")
        ' In VB, the + operator binds tighter than &, so the numeric sum is worked out before it
        ' is joined to the text.
        WriteJSON("""TotSplRateInc"":" & Val(TotTaxInc) + GLVDAP + GLVDAC & ",")
        WriteJSON("""TotSplRateIncTax"":" & Val(TotTax) + GLVDAPTax + GLVDACTax & "")
        ' The closing brace is followed by a comma, so whatever WriteJSON writes next continues
        ' the enclosing JSON object.
        WriteJSON("},")

157:
        rstSchSI = Nothing
        rstSchSIdiv17 = Nothing
    End Sub
End Class

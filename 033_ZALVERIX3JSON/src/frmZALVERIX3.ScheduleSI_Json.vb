' Builds the ScheduleSI member of a JSON document through WriteJSON: an array of special-rate
' entries, each holding a section code, rate percent, income and tax, followed by totals of income
' and tax. SchSIJSON first reads amounts for the current Glcode from several typed efile rows,
' then the ret_misc row, whose four slots of sec_n, rate_n, amtin_n and amttax_n hold per-section
' figures. For each known code it writes either the figures of the first matching slot or a zero
' entry, and the year prefix of Glyear decides which codes appear. Amounts from the APTIINC row
' are taken out of matching slots and written as separate PTI entries. The member ends with "},"
' so another member must follow it in the enclosing object.
Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the stored figures first, then writes entries in a fixed code order. cSeparator stays
    ''' empty until the first array entry is written, so every later entry is prefixed with a comma
    ''' and the array never starts with one.
    ''' </summary>
    Private Sub SchSIJSON()
        ' amtOnSCG is set only from year 2020 on (slot income sum) or by the 2024 SIBBJ entry, and
        ' otherwise stays 0, which at the end also suppresses every PTI entry. TAxonSCG is set
        ' whenever the detailed path runs.
        Dim amtOnSCG As Double, TAxonSCG As Double
        ' Holds a negative tax left on a 2A slot after its pass-through share is taken out. It is
        ' added to the PTI_LTCG10P112A tax, so the shortfall is taken from that entry instead.
        Dim ltcgTaxAdj As Double = 0
        Dim cSeparator As String = ""
        ' Used only for ChkSecCode, whose result is both compared in the slot writers and written
        ' as their SecCode.
        Dim objMain As New clsMain
        Dim rs As New ADODB.Recordset
        ' Client-side cursors make RecordCount return a real count, so the "> 0" tests below
        ' work; a server-side forward cursor would report -1.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Opened only for years from 2024, to re-read the SIBBJ row for the fields of a whole
        ' entry.
        Dim rsADVTAX As New ADODB.Recordset
        rsADVTAX.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsKrishi As New ADODB.Recordset
        rsKrishi.CursorLocation = CursorLocationEnum.adUseClient
        Dim splCode10 As String = ""
        Dim splCode11 As String = ""
        ' DIV17 supplies DAPPTRate (txt1), written as 5BBDA income and added to amtOnSCG, and
        ' DACapsRate (txt2), written as 5BBDA tax and added to TAxonSCG. Both stay 0 when the row
        ' is missing.
        Dim DAPPTRate As Double = 0
        Dim DACapsRate As Double = 0
        Dim DACRate As Double = 0
        ' Each lookup embeds the trimmed Glcode in the SQL text with every single quote doubled,
        ' so a quote stays inside the string literal. Appending "" before Val turns a Null field
        ' into "" and so into 0.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'DIV17'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            DAPPTRate = Val(rs.Fields("txt1").Value & "")
            DACapsRate = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        ' DACRate, from SIBBJ txt5, only feeds the start condition below, so from 2019 a return
        ' whose only special income is this amount still takes the detailed path.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            DACRate = Val(rs.Fields("txt5").Value & "")
        End If
        rs.Close()
        Dim prvsltcg20p As Double = 0
        Dim prvsltcg10p As Double = 0
        ' PF111 num1 is added to the slot income sum and num2 to the slot tax sum.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            prvsltcg20p = Val(rs.Fields("num1").Value & "")
            prvsltcg10p = Val(rs.Fields("num2").Value & "")
        End If
        rs.Close()

        Dim ltcg20p As Double = 0
        Dim ltcg10p As Double = 0
        Dim stcg15p As Double = 0
        Dim rltcg10p As Double = 0
        Dim rstcg15p As Double = 0

        ' APTIINC gives the pass-through amounts that the slot writers take out of matching slots:
        ' rstcg15p from a 21 slot at 20%, ltcg10p from a 1A slot at 15%, and rltcg10p from a 2A
        ' slot at 10%.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'APTIINC'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ltcg20p = Val(rs.Fields("num1").Value & "")
            ltcg10p = Val(rs.Fields("num2").Value & "")
            stcg15p = Val(rs.Fields("num3").Value & "")
            rltcg10p = Val(rs.Fields("num4").Value & "")
            rstcg15p = Val(rs.Fields("num5").Value & "")
        End If
        rs.Close()
        ' This object stays open until the totals at the end and is closed there with "},".
        WriteJSON("""ScheduleSI"":")
        WriteJSON("{")

        ' Without a ret_misc row the outer Else writes the array header itself and, for years from
        ' 2016, the fixed list of zero entries.
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            rs.MoveFirst()
            ' And binds tighter than Or, so this reads: nonzero tax sum, or (year from 2019 and
            ' positive income sum). Example: year 2019, all taxes 0, amtin_1 50000 passes; year
            ' 2018 with the same figures fails and falls to the zero list.
            If Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + DACapsRate + prvsltcg10p <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2019 And Val(rs.Fields("amtin_1").Value & "") + Val(rs.Fields("amtin_2").Value & "") + Val(rs.Fields("amtin_3").Value & "") + Val(rs.Fields("amtin_4").Value & "") + prvsltcg20p + DACRate > 0 Then
                ' Income counts DAPPTRate here, while the start condition counted DACRate instead.
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    amtOnSCG = Val(rs.Fields("amtin_1").Value & "") + Val(rs.Fields("amtin_2").Value & "") + Val(rs.Fields("amtin_3").Value & "") + Val(rs.Fields("amtin_4").Value & "") + DAPPTRate + prvsltcg20p
                End If
                TAxonSCG = Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + DACapsRate + prvsltcg10p

                ' Entry 1 is always first and always zero, so the separator is set from here on.
                WriteJSON("{")
                WriteJSON("""SecCode"":""1"",")
                WriteJSON("""SplRatePercent"":1,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                cSeparator = ","

                ' splCode1 is the resume key. Each checkpoint sets it to the next checkpoint's
                ' number before testing the slots, and after a slot entry is written L18
                ' dispatches on it. It is a Double so 4.5 can sit between 4 and 5; keys 14 and 15
                ' lead to L4b and L13b.
                Dim splCode1 As Double = 1
L0:
                splCode1 = 2
                ' Slots are tested in order 1 to 4 and only the first match is written for each
                ' code; a match also skips the zero entry below. Example: sec_3 = 111A jumps to
                ' L16, which writes slot 3, and L18 with key 2 resumes at L1.
                If rs.Fields("sec_1").Value & "" = "111A" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "111A" Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "111A" Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "111A" Then GoTo L17

                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""1A"",")
                WriteJSON("""SplRatePercent"":15,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                cSeparator = ","
L1:
                splCode1 = 3
                ' Section 112 is told apart by its rate: 20 here, 10 at L2. A 112 slot at any
                ' other rate matches neither checkpoint and is not written.
                If rs.Fields("sec_1").Value & "" = "112" And Val(rs.Fields("rate_1").Value & "") = 20 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "112" And Val(rs.Fields("rate_2").Value & "") = 20 Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "112" And Val(rs.Fields("rate_3").Value & "") = 20 Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "112" And Val(rs.Fields("rate_4").Value & "") = 20 Then GoTo L17

                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""21"",")
                WriteJSON("""SplRatePercent"":20,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                cSeparator = ","
L2:
                splCode1 = 4
                If rs.Fields("sec_1").Value & "" = "112" And Val(rs.Fields("rate_1").Value & "") = 10 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "112" And Val(rs.Fields("rate_2").Value & "") = 10 Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "112" And Val(rs.Fields("rate_3").Value & "") = 10 Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "112" And Val(rs.Fields("rate_4").Value & "") = 10 Then GoTo L17

                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""22"",")
                WriteJSON("""SplRatePercent"":10,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                cSeparator = ","

L3:
                'to add 21ciii
                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    WriteJSON(cSeparator & "{")
                    WriteJSON("""SecCode"":""21ciii"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    cSeparator = ","
                End If
                splCode1 = 4.5
                ' 112A slots are only tested from 2019 on and have no zero entry, so for earlier
                ' years a 112A slot is not written at all.
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    If rs.Fields("sec_1").Value & "" = "112A" And Val(rs.Fields("rate_1").Value & "") = 10 Then GoTo L14
                    If rs.Fields("sec_2").Value & "" = "112A" And Val(rs.Fields("rate_2").Value & "") = 10 Then GoTo L15
                    If rs.Fields("sec_3").Value & "" = "112A" And Val(rs.Fields("rate_3").Value & "") = 10 Then GoTo L16
                    If rs.Fields("sec_4").Value & "" = "112A" And Val(rs.Fields("rate_4").Value & "") = 10 Then GoTo L17
                End If
L4:
                ' Key 14 sends a 115BB match back to L4b rather than L5, so the 4b block still
                ' runs after the slot, and the 5BB zero entry is written only when no slot
                ' matched.
                splCode1 = 14
                If rs.Fields("sec_1").Value & "" = "115BB" And Val(rs.Fields("rate_1").Value & "") = 30 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "115BB" And Val(rs.Fields("rate_2").Value & "") = 30 Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "115BB" And Val(rs.Fields("rate_3").Value & "") = 30 Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "115BB" And Val(rs.Fields("rate_4").Value & "") = 30 Then GoTo L17
                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""5BB"",")
                WriteJSON("""SplRatePercent"":30,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                cSeparator = ","
L4b:
                splCode1 = 5
                If Val(Mid(Glyear, 1, 4)) >= 2024 Then
                    ' From 2024 the SIBBJ row gives a whole entry: its code text, rate, income and
                    ' tax, and its income and tax also go into the totals. Without that row a zero
                    ' 5BBJ entry is written.
                    rsADVTAX.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SIBBJ'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsADVTAX.RecordCount > 0 Then
                        WriteJSON(cSeparator & "{")
                        ' txt2 is written as stored; txt3 to txt5 as numbers read by Val.
                        WriteJSON("""SecCode"":""" & rsADVTAX.Fields("txt2").Value & "" & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rsADVTAX.Fields("txt3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Val(rsADVTAX.Fields("txt4").Value & "") & ",")
                        WriteJSON("""SplRateIncTax"":" & Val(rsADVTAX.Fields("txt5").Value & "") & "")
                        amtOnSCG = amtOnSCG + Val(rsADVTAX.Fields("txt4").Value & "")
                        TAxonSCG = TAxonSCG + Val(rsADVTAX.Fields("txt5").Value & "")
                        WriteJSON("}")
                        cSeparator = ","
                    Else
                        WriteJSON(cSeparator & "{")
                        WriteJSON("""SecCode"":""5BBJ"",")
                        WriteJSON("""SplRatePercent"":30,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        cSeparator = ","
                    End If
                    rsADVTAX.Close()
                End If
                ' Zero entries by year: 5ADii from 2014, 5ADiiiP from 2020.
                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                    WriteJSON(cSeparator & "{")
                    WriteJSON("""SecCode"":""5ADii"",")
                    WriteJSON("""SplRatePercent"":30,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    cSeparator = ","
                End If
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    '2020-21 update
                    WriteJSON(cSeparator & "{")
                    WriteJSON("""SecCode"":""5ADiiiP"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    cSeparator = ","
                End If
L5:
                ' For 2017 to 2019 the 5BBDA entry is written here; from 2020 it moves to L13b,
                ' after the DTAA entries. The inner test for years below 2021 always holds in this
                ' range, so a zero 5BBDA entry is written when DAPPTRate is 0.
                If Val(Mid(Glyear, 1, 4)) >= 2017 And Val(Mid(Glyear, 1, 4)) < 2020 Then
                    ' If this block is skipped the key stays 5, which does no harm because L6 sets
                    ' 7 before any jump.
                    splCode1 = 6

                    If DAPPTRate <> 0 Then
                        WriteJSON(cSeparator & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & DAPPTRate & ",")
                        WriteJSON("""SplRateIncTax"":" & DACapsRate & "" & "")
                        WriteJSON("}")
                        cSeparator = ","
                    Else
                        If Val(Mid(Glyear, 1, 4)) < 2021 Then
                            WriteJSON(cSeparator & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            cSeparator = ","
                        End If
                    End If
                End If
' 5BBD at 15, 115BBE at 30, 4A1, 5A1b2, 7A, 5A1b1 and 5A1a have no zero entry: they appear only
' when a slot holds them, each resuming at the next label.
L6:
                splCode1 = 7
                If rs.Fields("sec_1").Value & "" = "5BBD" And Val(rs.Fields("rate_1").Value & "") = 15 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5BBD" And Val(rs.Fields("rate_2").Value & "") = 15 Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "5BBD" And Val(rs.Fields("rate_3").Value & "") = 15 Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "5BBD" And Val(rs.Fields("rate_4").Value & "") = 15 Then GoTo L17
L7:
                splCode1 = 8
                If rs.Fields("sec_1").Value & "" = "115BBE" And Val(rs.Fields("rate_1").Value & "") = 30 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "115BBE" And Val(rs.Fields("rate_2").Value & "") = 30 Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "115BBE" And Val(rs.Fields("rate_3").Value & "") = 30 Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "115BBE" And Val(rs.Fields("rate_4").Value & "") = 30 Then GoTo L17
L8:
                splCode1 = 9
                ' From here to L12 codes match on section alone, whatever the rate.
                If rs.Fields("sec_1").Value & "" = "4A1" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "4A1" Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "4A1" Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "4A1" Then GoTo L17
L9:
                splCode1 = 10
                If rs.Fields("sec_1").Value & "" = "5A1b2" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5A1b2" Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "5A1b2" Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "5A1b2" Then GoTo L17
L10:
                splCode1 = 11
                If rs.Fields("sec_1").Value & "" = "7A" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "7A" Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "7A" Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "7A" Then GoTo L17
L11:
                splCode1 = 12
                If rs.Fields("sec_1").Value & "" = "5A1b1" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5A1b1" Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "5A1b1" Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "5A1b1" Then GoTo L17
L12:
                splCode1 = 13
                If rs.Fields("sec_1").Value & "" = "5A1a" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5A1a" Then GoTo L15
                If rs.Fields("sec_3").Value & "" = "5A1a" Then GoTo L16
                If rs.Fields("sec_4").Value & "" = "5A1a" Then GoTo L17
L13:
                splCode1 = 15
                ' Before 2019 DTAA slots are never tested or written. From 2019 two fixed zero
                ' entries come first, then a slot whose section is DTAA or DTAAOS, or else a zero
                ' DTAAOS entry.
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    WriteJSON(cSeparator & "{")
                    WriteJSON("""SecCode"":""DTAASTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    cSeparator = ","

                    WriteJSON(cSeparator & "{")
                    WriteJSON("""SecCode"":""DTAALTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    cSeparator = ","

                    If rs.Fields("sec_1").Value & "" = "DTAA" Or rs.Fields("sec_1").Value & "" = "DTAAOS" Then GoTo L14
                    If rs.Fields("sec_2").Value & "" = "DTAA" Or rs.Fields("sec_2").Value & "" = "DTAAOS" Then GoTo L15
                    If rs.Fields("sec_3").Value & "" = "DTAA" Or rs.Fields("sec_3").Value & "" = "DTAAOS" Then GoTo L16
                    If rs.Fields("sec_4").Value & "" = "DTAA" Or rs.Fields("sec_4").Value & "" = "DTAAOS" Then GoTo L17
                    WriteJSON(cSeparator & "{")
                    WriteJSON("""SecCode"":""DTAAOS"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    cSeparator = ","
                End If

L13b:
                ' From 2020 5BBDA carries the DIV17 figures when DAPPTRate is nonzero. Otherwise a
                ' zero entry is written only for 2020, and from 2021 no 5BBDA entry is written.
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    If DAPPTRate <> 0 Then
                        WriteJSON(cSeparator & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & DAPPTRate & ",")
                        WriteJSON("""SplRateIncTax"":" & DACapsRate & "" & "")
                        WriteJSON("}")
                        cSeparator = ","
                    Else
                        If Val(Mid(Glyear, 1, 4)) < 2021 Then
                            WriteJSON(cSeparator & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            cSeparator = ","
                        End If
                    End If
                End If
                ' Every checkpoint has run, so the slot writers below are skipped.
                GoTo L19
L14:
                ' Writes slot 1 for the checkpoint that jumped here; L15 to L17 repeat these steps
                ' for slots 2 to 4. The code from ChkSecCode decides which pass-through amount, if
                ' any, is taken out.
                Dim varRa14 As String = objMain.ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & ""))
                Dim varRate14 As Double = Val(rs.Fields("rate_1").Value & "")
                Dim varRateadv14 As Double = Val(rs.Fields("amtin_1").Value & "")
                Dim varRateadvTax14 As Double = Val(rs.Fields("amttax_1").Value & "")
                ' Both the pass-through amount and the slot income must be positive. Example:
                ' amtin 100000, amttax 20000, rstcg15p 30000 give tax 20000 - 6000 = 14000 and
                ' income 70000; the 30000 reappears later as PTI_LTCG20P.
                If varRa14 = "21" And varRate14 = 20 And rstcg15p > 0 And varRateadv14 > 0 Then
                    varRateadvTax14 = Val(varRateadvTax14) - Val(Format(rstcg15p * 20 / 100, "###0"))
                    varRateadv14 = Val(varRateadv14) - rstcg15p
                ElseIf varRa14 = "1A" And varRate14 = 15 And ltcg10p > 0 And varRateadv14 > 0 Then
                    varRateadvTax14 = Val(varRateadvTax14) - Val(Format(ltcg10p * 15 / 100, "###0"))
                    varRateadv14 = Val(varRateadv14) - ltcg10p
                ElseIf varRa14 = "2A" And varRate14 = 10 And rltcg10p > 0 And varRateadv14 > 0 Then
                    varRateadvTax14 = Val(varRateadvTax14) - Val(Format(rltcg10p * 10 / 100, "###0"))
                    varRateadv14 = Val(varRateadv14) - rltcg10p
                    ' Only this case keeps a negative tax. Example: amttax 2000 and rltcg10p 50000
                    ' give -3000, stored here and later added to the PTI_LTCG10P112A tax.
                    If varRateadvTax14 < 0 Then ltcgTaxAdj = varRateadvTax14
                End If
                WriteJSON(cSeparator & "{")
                ' The section code is computed again from the same fields, so it equals varRa14.
                WriteJSON("""SecCode"":""" & objMain.ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_1").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & varRateadv14 & ",")
                ' Tax below zero is written as 0, but income is written as computed and goes
                ' negative when the pass-through amount exceeds it.
                WriteJSON("""SplRateIncTax"":" & IIf(varRateadvTax14 > 0, varRateadvTax14, 0) & "")
                WriteJSON("}")
                cSeparator = ","
                ' Every slot writer ends at L18 to resume the checkpoint chain.
                GoTo L18
L15:
                ' Same steps as L14, reading the slot 2 fields.
                Dim varRa15 As String = objMain.ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & ""))
                Dim varRate15 As Double = Val(rs.Fields("rate_2").Value & "")
                Dim varRateadv15 As Double = Val(rs.Fields("amtin_2").Value & "")
                Dim varRateadvTax15 As Double = Val(rs.Fields("amttax_2").Value & "")
                If varRa15 = "21" And varRate15 = 20 And rstcg15p > 0 And varRateadv15 > 0 Then
                    varRateadvTax15 = Val(varRateadvTax15) - Val(Format(rstcg15p * 20 / 100, "###0"))
                    varRateadv15 = Val(varRateadv15) - rstcg15p
                ElseIf varRa15 = "1A" And varRate15 = 15 And ltcg10p > 0 And varRateadv15 > 0 Then
                    varRateadvTax15 = Val(varRateadvTax15) - Val(Format(ltcg10p * 15 / 100, "###0"))
                    varRateadv15 = Val(varRateadv15) - ltcg10p
                ElseIf varRa15 = "2A" And varRate15 = 10 And rltcg10p > 0 And varRateadv15 > 0 Then
                    varRateadvTax15 = Val(varRateadvTax15) - Val(Format(rltcg10p * 10 / 100, "###0"))
                    varRateadv15 = Val(varRateadv15) - rltcg10p
                    If varRateadvTax15 < 0 Then ltcgTaxAdj = varRateadvTax15
                End If
                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""" & objMain.ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_2").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & varRateadv15 & ",")
                WriteJSON("""SplRateIncTax"":" & IIf(varRateadvTax15 > 0, varRateadvTax15, 0) & "")
                WriteJSON("}")
                cSeparator = ","
                GoTo L18
L16:
                ' Same steps as L14, reading the slot 3 fields.
                Dim varRa16 As String = objMain.ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & ""))
                Dim varRate16 As Double = Val(rs.Fields("rate_3").Value & "")
                Dim varRateadv16 As Double = Val(rs.Fields("amtin_3").Value & "")
                Dim varRateadvTax16 As Double = Val(rs.Fields("amttax_3").Value & "")
                If varRa16 = "21" And varRate16 = 20 And rstcg15p > 0 And varRateadv16 > 0 Then
                    varRateadvTax16 = Val(varRateadvTax16) - Val(Format(rstcg15p * 20 / 100, "###0"))
                    varRateadv16 = Val(varRateadv16) - rstcg15p
                ElseIf varRa16 = "1A" And varRate16 = 15 And ltcg10p > 0 And varRateadv16 > 0 Then
                    varRateadvTax16 = Val(varRateadvTax16) - Val(Format(ltcg10p * 15 / 100, "###0"))
                    varRateadv16 = Val(varRateadv16) - ltcg10p
                ElseIf varRa16 = "2A" And varRate16 = 10 And rltcg10p > 0 And varRateadv16 > 0 Then
                    varRateadvTax16 = Val(varRateadvTax16) - Val(Format(rltcg10p * 10 / 100, "###0"))
                    varRateadv16 = Val(varRateadv16) - rltcg10p
                    If varRateadvTax16 < 0 Then ltcgTaxAdj = varRateadvTax16
                End If
                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""" & objMain.ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_3").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & varRateadv16 & ",")
                WriteJSON("""SplRateIncTax"":" & IIf(varRateadvTax16 > 0, varRateadvTax16, 0) & "")
                WriteJSON("}")
                cSeparator = ","
                GoTo L18
L17:
                ' Same steps as L14, reading the slot 4 fields.
                Dim varRa17 As String = objMain.ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & ""))
                Dim varRate17 As Double = Val(rs.Fields("rate_4").Value & "")
                Dim varRateadv17 As Double = Val(rs.Fields("amtin_4").Value & "")
                Dim varRateadvTax17 As Double = Val(rs.Fields("amttax_4").Value & "")
                If varRa17 = "21" And varRate17 = 20 And rstcg15p > 0 And varRateadv17 > 0 Then
                    varRateadvTax17 = Val(varRateadvTax17) - Val(Format(rstcg15p * 20 / 100, "###0"))
                    varRateadv17 = Val(varRateadv17) - rstcg15p
                ElseIf varRa17 = "1A" And varRate17 = 15 And ltcg10p > 0 And varRateadv17 > 0 Then
                    varRateadvTax17 = Val(varRateadvTax17) - Val(Format(ltcg10p * 15 / 100, "###0"))
                    varRateadv17 = Val(varRateadv17) - ltcg10p
                ElseIf varRa17 = "2A" And varRate17 = 10 And rltcg10p > 0 And varRateadv17 > 0 Then
                    varRateadvTax17 = Val(varRateadvTax17) - Val(Format(rltcg10p * 10 / 100, "###0"))
                    varRateadv17 = Val(varRateadv17) - rltcg10p
                    If varRateadvTax17 < 0 Then ltcgTaxAdj = varRateadvTax17
                End If
                WriteJSON(cSeparator & "{")
                WriteJSON("""SecCode"":""" & objMain.ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_4").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & varRateadv17 & ",")
                WriteJSON("""SplRateIncTax"":" & IIf(varRateadvTax17 > 0, varRateadvTax17, 0) & "")
                WriteJSON("}")
                cSeparator = ","
                GoTo L18
L18:
                ' Maps the key set before the jump to the label after the checkpoint that matched.
                ' Example: key 14, set at L4 before a 115BB match, resumes at L4b, and key 15
                ' resumes at L13b.
                Select Case splCode1
                    Case 1
                        GoTo L0
                    Case 2
                        GoTo L1
                    Case 3
                        GoTo L2
                    Case 4
                        GoTo L3
                    Case 4.5
                        GoTo L4
                    Case 5
                        GoTo L5
                    Case 6
                        GoTo L6
                    Case 7
                        GoTo L7
                    Case 8
                        GoTo L8
                    Case 9
                        GoTo L9
                    Case 10
                        GoTo L10
                    Case 11
                        GoTo L11
                    Case 12
                        GoTo L12
                    Case 13
                        GoTo L13
                    Case 14
                        GoTo L4b
                    Case 15
                        GoTo L13b
                End Select
L19:
            Else
                ' The start condition failed: from 2016 control jumps into the fixed zero list of
                ' the Else branch. The array header is already written and cSeparator is still
                ' empty. For earlier years the array stays empty.
                If Val(Mid(Glyear, 1, 4)) >= 2016 Then
                    GoTo L20
                End If
            End If
            ' Every path through the detailed branch ends at L21.
            GoTo L21
        Else
            ' No ret_misc row: the header is written here, since the detailed branch was skipped.
            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            If Val(Mid(Glyear, 1, 4)) >= 2016 Then
L20:
                ' Nine fixed zero entries joined by literal commas. cSeparator is empty on both
                ' paths that reach here, so no leading comma is written.
                WriteJSON(cSeparator & "{")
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
                ' Lets the PTI and 5BBH entries below follow with a comma.
                cSeparator = ","
            End If
        End If
L21:
        ' rs was opened on ret_misc on every path, so it is closed here once.
        rs.Close() : rs = Nothing
        ' With no special income the pass-through amounts are dropped, so no PTI entries are
        ' written. This covers years before 2020 without the 2024 SIBBJ income, and the path with
        ' no ret_misc row.
        If amtOnSCG = 0 Then
            rstcg15p = 0
            rltcg10p = 0
            ltcg10p = 0
        End If
        ' The share taken out of a 21 slot, written at 20%. Example: 30000 gives income 30000 and
        ' tax 6000, the same rounded share subtracted in the slot writer.
        If rstcg15p > 0 Then
            WriteJSON(cSeparator & "{")
            WriteJSON("""SecCode"":""PTI_LTCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & rstcg15p & ",")
            WriteJSON("""SplRateIncTax"":" & Format(rstcg15p * 20 / 100, "###0") & "" & "")
            WriteJSON("}")
            cSeparator = ","
        End If
        ' The share taken out of a 2A slot, written at 10%.
        If rltcg10p > 0 Then
            WriteJSON(cSeparator & "{")
            WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":" & rltcg10p & ",")
            ' The PTI tax is 10% of rltcg10p plus the carried adjustment, unless total
            ' special-rate tax is smaller, in which case it is TAxonSCG.
            ' Example: rltcg10p 50000, TAxonSCG 3000 gives 3000.
            If TAxonSCG >= rltcg10p * 10 / 100 Then
                WriteJSON("""SplRateIncTax"":" & Format(rltcg10p * 10 / 100 + ltcgTaxAdj, "###0") & "" & "")
            Else
                WriteJSON("""SplRateIncTax"":" & Format(TAxonSCG, "###0") & "" & "")
            End If
            WriteJSON("}")
            cSeparator = ","
        End If

        ' The share taken out of a 1A slot, written at 15%, with the same rounding as in the slot
        ' writer.
        If ltcg10p > 0 Then
            WriteJSON(cSeparator & "{")
            WriteJSON("""SecCode"":""PTI_STCG15P"",")
            WriteJSON("""SplRatePercent"":15,")
            WriteJSON("""SplRateInc"":" & ltcg10p & ",")
            WriteJSON("""SplRateIncTax"":" & Format(ltcg10p * 15 / 100, "###0") & "" & "")
            WriteJSON("}")
            cSeparator = ","
        End If
        ' GLVDAP, GLVDAPTax, GLVDAC and GLVDACTax are read here but set elsewhere. The entry is
        ' written when any of the three tested values is positive and carries the GLVDAC income
        ' with the GLVDACTax tax.
        If GLVDAPTax > 0 Or GLVDACTax > 0 Or GLVDAC > 0 Then
            WriteJSON(cSeparator & "{")
            WriteJSON("""SecCode"":""5BBH"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":" & GLVDAC & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDACTax, "###0") & "" & "")
            WriteJSON("}")
            cSeparator = ","
        End If
        ' Closes the array, which is empty when nothing was written, as before 2016 on a failed
        ' start condition.
        WriteJSON("],")
        ' Totals use the slot sums before any share was taken out, plus the GLVDAP and GLVDAC
        ' pair. The PTI entries are not added again. Example: amtOnSCG 100000, GLVDAP 0 and GLVDAC
        ' 5000 give 105000.
        WriteJSON("""TotSplRateInc"":" & Val(amtOnSCG) + GLVDAP + GLVDAC & ",")
        WriteJSON("""TotSplRateIncTax"":" & Val(TAxonSCG) + GLVDAPTax + GLVDACTax & "")
        ' The trailing comma leaves the enclosing object open for the next member.
        WriteJSON("},")
        rs = Nothing
        rsKrishi = Nothing
    End Sub
End Class

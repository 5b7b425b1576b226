' Builds the ScheduleSI member of a JSON return for the code in Glcode, reading efile and ret_misc
' records over the shared connection con and passing every fragment to WriteJSON. SchSIJSON first
' loads three single-record efile types (DIV17, PF111 and APTIINC). It then walks one ret_misc
' record whose four slots each hold a section, rate, income and tax. Each recognised slot gives
' one SplCodeRateTax row, and a zero default row stands in where a section has no slot. The year
' read from GlYear decides which rows exist, APTIINC amounts are split out of matching slots into
' separate PTI rows, and two totals close the object.
Imports ADODB

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes a member fragment that starts with "ScheduleSI": and ends with "},", so the caller
    ''' must already have an object open and must write a further member after it. con must be open
    ''' before the call.
    ''' </summary>
    Sub SchSIJSON()
        ' Totals for the closing TotSplRateInc and TotSplRateIncTax members. The income total is
        ' only assigned from 2020, so for earlier years it stays at the Double default of 0.
        Dim oSchSIAmtInc As Double, oSchSIAmtTax As Double
        ' Receives a negative 112A tax left over after the APTIINC split in a slot writer. It
        ' stays 0 otherwise, and it is added to the PTI_LTCG10P112A tax.
        Dim oSchSILTCG112A As Double = 0.0#
        ' Separator placed before each row. It is empty until a row has been written and ","
        ' afterwards, so no row gets a leading comma when it is first in the array.
        Dim trmSep As String = ""
        ' Used only for ChkSecCode, whose result chooses the written SecCode and which APTIINC
        ' adjustment a slot gets.
        Dim oCls As clsMain = New clsMain

        'Init Variables **************************************
        Dim rs As Recordset = New Recordset
        Dim rs1 As Recordset = New Recordset
        ' Client-side cursors give an accurate RecordCount, which every RecordCount > 0 test below
        ' relies on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' The single parameter is appended once and binds the trimmed Glcode to the one ? in every
        ' query below, so only CommandText changes between opens.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Dim strSQL As String
        Dim SecCode As String = ""
        Dim NewSecCode As String = ""
        Dim ocmprate As Double, ocmpamt As Double, ocmpamttax As Double

        'DIV17
        strSQL = "select * from efile where code = ? and  type  = 'DIV17'"
        cmd.CommandText = strSQL
        ' Only the first DIV17 record is read: txt1 is the gross amount and txt2 the tax.
        ' Appending "" turns a null field into an empty string, which Val reads as 0, so missing
        ' values count as zero.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim oSchDIV17GrsAmt As Double = 0.0#
        Dim oSchDIV17TdsAmt As Double = 0.0#
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            oSchDIV17GrsAmt = Val(rs.Fields("txt1").Value & "")
            oSchDIV17TdsAmt = Val(rs.Fields("txt2").Value & "")
        End If
        ' rs is reused for each query, so it must be closed before the next Open.
        rs.Close()

        'PF111
        strSQL = "select * from efile where code = ? and  type  = 'PF111'"
        cmd.CommandText = strSQL
        ' PF111 num1 is an amount and num2 a deduction. Both enter only the skip test and the
        ' totals; no row in this method carries them.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim oSchPF111Amt As Double = 0.0
        Dim oSchPF111DedAmt As Double = 0.0
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            oSchPF111Amt = Val(rs.Fields("num1").Value & "")
            oSchPF111DedAmt = Val(rs.Fields("num2").Value & "")
        End If
        rs.Close()

        'APTIINC
        Dim oLIGain30Per As Double = 0.0
        Dim ostcg15Per As Double = 0.0
        Dim oOLIGain As Double = 0.0
        Dim oLtcg10Per112A As Double = 0.0
        Dim oLtcg20Per As Double = 0.0

        strSQL = "select * from efile where code = ? and type = 'APTIINC'"
        cmd.CommandText = strSQL
        ' Of the five APTIINC numbers, num2 (STCG 15%), num4 (LTCG 10% under 112A) and num5 (LTCG
        ' 20%) drive the split of slot amounts into separate PTI rows further down.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            oLIGain30Per = Val(rs.Fields("num1").Value & "")
            ostcg15Per = Val(rs.Fields("num2").Value & "")
            oOLIGain = Val(rs.Fields("num3").Value & "")
            oLtcg10Per112A = Val(rs.Fields("num4").Value & "")
            oLtcg20Per = Val(rs.Fields("num5").Value & "")
        End If
        rs.Close()

        ' Opens the ScheduleSI object, which is closed with "}," before the method ends.
        WriteJSON("""ScheduleSI"":")
        WriteJSON("{")
        '*************************************************
        'Schedule SI part B
        '*************************************************
        strSQL = "select * from ret_misc where code = ?"
        cmd.CommandText = strSQL
        ' ret_misc holds one record per code, with four slots suffixed _1 to _4, each carrying
        ' sec, rate, amtin and amttax.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' When a ret_misc record exists the array opener is written here, and both the
            ' detailed path and the zero-row path share it. The no-record path writes its own
            ' opener further down.
            WriteJSON("""SplCodeRateTax"":")
            WriteJSON("[")
            ' The test passes if the slot taxes plus DIV17 TDS and PF111 deduction are non-zero,
            ' or, from 2019, if the slot incomes plus the PF111 amount are positive. DIV17 gross
            ' is not part of the income test. Example: for 2020 with amtin_1 = 50000 and every tax
            ' 0 it passes; for 2018 with the same figures it fails.
            rs.MoveFirst()
            'if no amount then skip
            If Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + oSchDIV17TdsAmt + oSchPF111DedAmt <> 0 Or (Val(Mid(GlYear, 1, 4)) >= 2019 And Val(rs.Fields("amtin_1").Value & "") + Val(rs.Fields("amtin_2").Value & "") + Val(rs.Fields("amtin_3").Value & "") + Val(rs.Fields("amtin_4").Value & "") + oSchPF111Amt > 0) Then
                ' The income total adds the raw slot incomes, DIV17 gross and the PF111 amount. It
                ' uses the figures before any APTIINC split made in the slot writers.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    oSchSIAmtInc = Val(rs.Fields("amtin_1").Value & "") + Val(rs.Fields("amtin_2").Value & "") + Val(rs.Fields("amtin_3").Value & "") + Val(rs.Fields("amtin_4").Value & "") + oSchDIV17GrsAmt + oSchPF111Amt
                End If
                ' The tax total is likewise built from raw slot taxes plus DIV17 TDS and the PF111
                ' deduction, unaffected by the later split.
                oSchSIAmtTax = Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") + oSchDIV17TdsAmt + oSchPF111DedAmt
                ' The "1" row at 1% is written only before 2021, and it is always zero here.
                If Val(Mid(GlYear, 1, 4)) < 2021 Then
                    WriteJSON("{")
                    WriteJSON("""SecCode"":""" & "1"",")
                    WriteJSON("""SplRatePercent"":" & 1 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")
                    trmSep = ","
                End If

                ' Stages run top to bottom, and each checks sec_1 to sec_4 in order, jumping to
                ' that slot's writer on the first match. A section held in two slots therefore
                ' yields only the first slot's row.
                Dim Cnt As Double = 1
nxt0:
                Cnt = 2
                ' 111A matches at any rate. With no match, the default row 1A at 15% is written.
                If rs.Fields("sec_1").Value & "" = "111A" Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "111A" Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "111A" Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "111A" Then GoTo nxt19
                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & "1A" & """,")
                WriteJSON("""SplRatePercent"":" & 15 & ",")
                WriteJSON("""SplRateInc"":" & 0 & ",")
                WriteJSON("""SplRateIncTax"":" & 0)
                WriteJSON("}")
                trmSep = ","
nxt1:
                Cnt = 3
                ' Section 112 matches this stage only at rate 20. A 112 slot at another rate is
                ' left for the 10% check in the next stage.
                If rs.Fields("sec_1").Value & "" = "112" And Val(rs.Fields("rate_1").Value & "") = 20 Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "112" And Val(rs.Fields("rate_2").Value & "") = 20 Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "112" And Val(rs.Fields("rate_3").Value & "") = 20 Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "112" And Val(rs.Fields("rate_4").Value & "") = 20 Then GoTo nxt19
                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & "21" & """,")
                WriteJSON("""SplRatePercent"":" & 20 & ",")
                WriteJSON("""SplRateInc"":" & 0 & ",")
                WriteJSON("""SplRateIncTax"":" & 0)
                WriteJSON("}")
                trmSep = ","
nxt2:
                Cnt = 4
                ' A match here leaves Cnt at 4, so the return lands on nxt3 and the 21ciii row
                ' still follows the slot row.
                If rs.Fields("sec_1").Value & "" = "112" And Val(rs.Fields("rate_1").Value & "") = 10 Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "112" And Val(rs.Fields("rate_2").Value & "") = 10 Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "112" And Val(rs.Fields("rate_3").Value & "") = 10 Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "112" And Val(rs.Fields("rate_4").Value & "") = 10 Then GoTo nxt19
                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & "22" & """,")
                WriteJSON("""SplRatePercent"":" & 10 & ",")
                WriteJSON("""SplRateInc"":" & 0 & ",")
                WriteJSON("""SplRateIncTax"":" & 0)
                WriteJSON("}")
                trmSep = ","
                ' The 21ciii row is always a zero row from 2014: written after the 22 default or,
                ' as the handler of a 112 slot at 10% resumes here, after that slot's row.
nxt3:
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "21ciii" & """,")
                    WriteJSON("""SplRatePercent"":" & 10 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")
                    trmSep = ","
                End If
                ' Cnt becomes 4.5 only after the 21ciii row, so a 112A match resumes at nxt4 and
                ' does not repeat 21ciii. Before 2019 there is neither a 112A check nor a 2A row.
                Cnt = 4.5
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    If rs.Fields("sec_1").Value & "" = "112A" And Val(rs.Fields("rate_1").Value & "") = 10 Then GoTo nxt15
                    If rs.Fields("sec_2").Value & "" = "112A" And Val(rs.Fields("rate_2").Value & "") = 10 Then GoTo nxt17
                    If rs.Fields("sec_3").Value & "" = "112A" And Val(rs.Fields("rate_3").Value & "") = 10 Then GoTo nxt18
                    If rs.Fields("sec_4").Value & "" = "112A" And Val(rs.Fields("rate_4").Value & "") = 10 Then GoTo nxt19

                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "2A" & """,")
                    WriteJSON("""SplRatePercent"":" & 10 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")
                    trmSep = ","
                End If
nxt4:
                Cnt = 5
                ' A 115BB slot at 30 resumes at nxt5, which skips the 5BB default as well as the
                ' 5ADii and 5ADiiiP rows. Those two are written only when no slot matched this
                ' stage.
                If rs.Fields("sec_1").Value & "" = "115BB" And Val(rs.Fields("rate_1").Value & "") = 30 Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "115BB" And Val(rs.Fields("rate_2").Value & "") = 30 Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "115BB" And Val(rs.Fields("rate_3").Value & "") = 30 Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "115BB" And Val(rs.Fields("rate_4").Value & "") = 30 Then GoTo nxt19
                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & "5BB" & """,")
                WriteJSON("""SplRatePercent"":" & 30 & ",")
                WriteJSON("""SplRateInc"":" & 0 & ",")
                WriteJSON("""SplRateIncTax"":" & 0)
                WriteJSON("}")

                trmSep = ","
                ' The 5ADii zero row is added from 2014.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "5ADii" & """,")
                    WriteJSON("""SplRatePercent"":" & 30 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")

                    trmSep = ","
                End If
                ' The 5ADiiiP zero row at 10% is added from 2020.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "5ADiiiP" & """,")
                    WriteJSON("""SplRatePercent"":" & 10 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")

                    trmSep = ","
                End If
nxt5:
                ' From 2017 to 2019 one 5BBDA row is written here, carrying the DIV17 gross and
                ' TDS when the gross is non-zero and zeros otherwise. From 2020 the row is written
                ' at nxt20 instead, after the DTAA rows.
                If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2020 Then
                    Cnt = 6
                    If oSchDIV17GrsAmt <> 0 Then
                        WriteJSON(trmSep & "{")
                        WriteJSON("""SecCode"":""" & "5BBDA" & """,")
                        WriteJSON("""SplRatePercent"":" & 10 & ",")
                        WriteJSON("""SplRateInc"":" & oSchDIV17GrsAmt & ",")
                        WriteJSON("""SplRateIncTax"":" & oSchDIV17TdsAmt & "")
                        WriteJSON("}")

                        trmSep = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(trmSep & "{")
                            WriteJSON("""SecCode"":""" & "5BBDA" & """,")
                            WriteJSON("""SplRatePercent"":" & 10 & ",")
                            WriteJSON("""SplRateInc"":" & 0 & ",")
                            WriteJSON("""SplRateIncTax"":" & 0)
                            WriteJSON("}")

                            trmSep = ","
                        End If
                    End If
                End If
nxt6:
                Cnt = 7
                ' The stages from here to nxt12 have no default rows, so these sections appear
                ' only when a slot holds them: 5BBD at 15, 115BBE at 30, and 4A1, 5A1b2, 7A, 5A1b1
                ' and 5A1a at any rate.
                If rs.Fields("sec_1").Value & "" = "5BBD" And Val(rs.Fields("rate_1").Value & "") = 15 Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "5BBD" And Val(rs.Fields("rate_2").Value & "") = 15 Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "5BBD" And Val(rs.Fields("rate_3").Value & "") = 15 Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "5BBD" And Val(rs.Fields("rate_4").Value & "") = 15 Then GoTo nxt19
nxt7:
                Cnt = 8
                If rs.Fields("sec_1").Value & "" = "115BBE" And Val(rs.Fields("rate_1").Value & "") = 30 Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "115BBE" And Val(rs.Fields("rate_2").Value & "") = 30 Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "115BBE" And Val(rs.Fields("rate_3").Value & "") = 30 Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "115BBE" And Val(rs.Fields("rate_4").Value & "") = 30 Then GoTo nxt19
nxt8:
                Cnt = 9
                If rs.Fields("sec_1").Value & "" = "4A1" Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "4A1" Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "4A1" Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "4A1" Then GoTo nxt19
nxt9:
                Cnt = 10
                If rs.Fields("sec_1").Value & "" = "5A1b2" Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "5A1b2" Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "5A1b2" Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "5A1b2" Then GoTo nxt19
nxt10:
                Cnt = 11
                If rs.Fields("sec_1").Value & "" = "7A" Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "7A" Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "7A" Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "7A" Then GoTo nxt19
nxt11:
                Cnt = 12
                If rs.Fields("sec_1").Value & "" = "5A1b1" Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "5A1b1" Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "5A1b1" Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "5A1b1" Then GoTo nxt19
nxt12:
                Cnt = 13
                If rs.Fields("sec_1").Value & "" = "5A1a" Then GoTo nxt15
                If rs.Fields("sec_2").Value & "" = "5A1a" Then GoTo nxt17
                If rs.Fields("sec_3").Value & "" = "5A1a" Then GoTo nxt18
                If rs.Fields("sec_4").Value & "" = "5A1a" Then GoTo nxt19
nxt13:
                Cnt = 14
                ' From 2019 the DTAASTCG and DTAALTCG zero rows are always written. A DTAA or
                ' DTAAOS slot then replaces only the DTAAOS default, and its writer resumes at
                ' nxt20 through Cnt 14.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "DTAASTCG" & """,")
                    WriteJSON("""SplRatePercent"":" & 1 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")
                    trmSep = ","

                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "DTAALTCG" & """,")
                    WriteJSON("""SplRatePercent"":" & 1 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")
                    trmSep = ","

                    If rs.Fields("sec_1").Value & "" = "DTAA" Or rs.Fields("sec_1").Value & "" = "DTAAOS" Then GoTo nxt15
                    If rs.Fields("sec_2").Value & "" = "DTAA" Or rs.Fields("sec_2").Value & "" = "DTAAOS" Then GoTo nxt17
                    If rs.Fields("sec_3").Value & "" = "DTAA" Or rs.Fields("sec_3").Value & "" = "DTAAOS" Then GoTo nxt18
                    If rs.Fields("sec_4").Value & "" = "DTAA" Or rs.Fields("sec_4").Value & "" = "DTAAOS" Then GoTo nxt19

                    WriteJSON(trmSep & "{")
                    WriteJSON("""SecCode"":""" & "DTAAOS" & """,")
                    WriteJSON("""SplRatePercent"":" & 1 & ",")
                    WriteJSON("""SplRateInc"":" & 0 & ",")
                    WriteJSON("""SplRateIncTax"":" & 0)
                    WriteJSON("}")
                    trmSep = ","
                End If

                ' From 2021 the zero-income 5BBDA row is left out, and the row appears only
                ' when the DIV17 gross amount is non-zero. After a DTAA slot match, nxtVal
                ' resumes here.
nxt20:
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    If oSchDIV17GrsAmt <> 0 Then
                        WriteJSON(trmSep & "{")
                        WriteJSON("""SecCode"":""" & "5BBDA" & """,")
                        WriteJSON("""SplRatePercent"":" & 10 & ",")
                        WriteJSON("""SplRateInc"":" & oSchDIV17GrsAmt & ",")
                        WriteJSON("""SplRateIncTax"":" & oSchDIV17TdsAmt & "")
                        WriteJSON("}")

                        trmSep = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(trmSep & "{")
                            WriteJSON("""SecCode"":""" & "5BBDA" & """,")
                            WriteJSON("""SplRatePercent"":" & 10 & ",")
                            WriteJSON("""SplRateInc"":" & 0 & ",")
                            WriteJSON("""SplRateIncTax"":" & 0)
                            WriteJSON("}")

                            trmSep = ","
                        End If
                    End If
                End If

                ' After the last stage, control jumps past the four slot writers.
                GoTo nxtDone

' Slot 1 writer. If ChkSecCode gives 21, 1A or 2A with the matching rate, and both the APTIINC
' portion and the slot income are positive, the portion is taken out of the income and its rounded
' tax out of the tax, so that part appears only in a PTI row. Example: amtin_1 100000, amttax_1
' 20000, rate 20, oLtcg20Per 30000 gives income 70000 and tax 20000 - 6000 = 14000.
nxt15:
                SecCode = oCls.ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & ""))
                'Adjust PTI,STCG and LTCG (10%,20%) and add them separately
                ocmprate = Val(rs.Fields("rate_1").Value & "")
                ocmpamt = Val(rs.Fields("amtin_1").Value & "")
                ocmpamttax = Val(rs.Fields("amttax_1").Value & "")
                If SecCode = "21" And ocmprate = 20 And oLtcg20Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg20Per * 20 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg20Per
                ElseIf SecCode = "1A" And ocmprate = 15 And ostcg15Per > 0 And ocmpamt > 0 Then
                    ' Format with "###0" rounds the portion's tax to a whole number before
                    ' subtracting. For example, ostcg15Per 10001 gives 1500.15, which becomes
                    ' 1500.
                    ocmpamttax = Val(ocmpamttax) - Val(Format(ostcg15Per * 15 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - ostcg15Per
                ElseIf SecCode = "2A" And ocmprate = 10 And oLtcg10Per112A > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg10Per112A * 10 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg10Per112A
                    ' Only the 112A branch clamps a negative tax to 0 and records the shortfall;
                    ' the 21 and 1A branches write whatever the subtraction gives.
                    If ocmpamttax < 0 Then
                        oSchSILTCG112A = Val(ocmpamttax)
                        ocmpamttax = 0
                    End If
                End If
                WriteJSON(trmSep & "{")
                ' SecCode is recomputed by ChkSecCode with the same arguments, while
                ' SplRatePercent is the slot's own rate.
                WriteJSON("""SecCode"":""" & oCls.ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_1").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & ocmpamt & ",")
                WriteJSON("""SplRateIncTax"":" & ocmpamttax & "")
                WriteJSON("}")
                trmSep = ","
                ' nxtVal uses Cnt to resume at the stage after the one that matched.
                GoTo nxtVal
nxt17:
                ' Slot 2 writer, the same logic over the _2 columns. All four writers must be
                ' changed together.
                SecCode = oCls.ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & ""))
                'Adjust PTI,STCG and LTCG (10%,20%) and add them separately
                ocmprate = Val(rs.Fields("rate_2").Value & "")
                ocmpamt = Val(rs.Fields("amtin_2").Value & "")
                ocmpamttax = Val(rs.Fields("amttax_2").Value & "")
                If SecCode = "21" And ocmprate = 20 And oLtcg20Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg20Per * 20 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg20Per
                ElseIf SecCode = "1A" And ocmprate = 15 And ostcg15Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(ostcg15Per * 15 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - ostcg15Per
                ElseIf SecCode = "2A" And ocmprate = 10 And oLtcg10Per112A > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg10Per112A * 10 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg10Per112A
                    If ocmpamttax < 0 Then
                        oSchSILTCG112A = Val(ocmpamttax)
                        ocmpamttax = 0
                    End If
                End If

                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & oCls.ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_2").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & ocmpamt & ",")
                WriteJSON("""SplRateIncTax"":" & ocmpamttax & "")
                WriteJSON("}")
                trmSep = ","
                GoTo nxtVal
nxt18:
                ' Slot 3 writer, the same logic over the _3 columns.
                SecCode = oCls.ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & ""))
                'Adjust PTI,STCG and LTCG (10%,20%) and add them separately
                ocmprate = Val(rs.Fields("rate_3").Value & "")
                ocmpamt = Val(rs.Fields("amtin_3").Value & "")
                ocmpamttax = Val(rs.Fields("amttax_3").Value & "")
                If SecCode = "21" And ocmprate = 20 And oLtcg20Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg20Per * 20 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg20Per
                ElseIf SecCode = "1A" And ocmprate = 15 And ostcg15Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(ostcg15Per * 15 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - ostcg15Per
                ElseIf SecCode = "2A" And ocmprate = 10 And oLtcg10Per112A > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg10Per112A * 10 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg10Per112A
                    If ocmpamttax < 0 Then
                        oSchSILTCG112A = Val(ocmpamttax)
                        ocmpamttax = 0
                    End If
                End If

                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & oCls.ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_3").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & ocmpamt & ",")
                WriteJSON("""SplRateIncTax"":" & ocmpamttax & "")
                WriteJSON("}")
                trmSep = ","
                GoTo nxtVal
nxt19:
                ' Slot 4 writer, the same logic over the _4 columns.
                SecCode = oCls.ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & ""))
                'Adjust PTI,STCG and LTCG (10%,20%) and add them separately
                ocmprate = Val(rs.Fields("rate_4").Value & "")
                ocmpamt = Val(rs.Fields("amtin_4").Value & "")
                ocmpamttax = Val(rs.Fields("amttax_4").Value & "")
                If SecCode = "21" And ocmprate = 20 And oLtcg20Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg20Per * 20 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg20Per
                ElseIf SecCode = "1A" And ocmprate = 15 And ostcg15Per > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(ostcg15Per * 15 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - ostcg15Per
                ElseIf SecCode = "2A" And ocmprate = 10 And oLtcg10Per112A > 0 And ocmpamt > 0 Then
                    ocmpamttax = Val(ocmpamttax) - Val(Format(oLtcg10Per112A * 10 / 100, "###0"))
                    ocmpamt = Val(ocmpamt) - oLtcg10Per112A
                    ' A negative 112A result is carried forward, as in slots 1 to 3: the row
                    ' shows tax 0 and the shortfall is added to the PTI_LTCG10P112A tax. Example:
                    ' amttax_4 500 with oLtcg10Per112A 10000 gives 500 - 1000 = -500, so this row
                    ' shows 0 and the PTI row shows 1000 + (-500) = 500.
                    If ocmpamttax < 0 Then
                        oSchSILTCG112A = Val(ocmpamttax)
                        ocmpamttax = 0
                    End If
                End If
                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & oCls.ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & "")) & """,")
                WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_4").Value & "") & ",")
                WriteJSON("""SplRateInc"":" & ocmpamt & ",")
                WriteJSON("""SplRateIncTax"":" & ocmpamttax & "")
                WriteJSON("}")
                ' This writer has no GoTo and falls straight through into nxtVal.
                trmSep = ","
nxtVal:
                ' Cnt holds the stage to resume after a slot row is written. Each stage sets
                ' it to the number of the next stage, so a match skips the rest of its own
                ' stage, including any default rows that follow its checks. Cnt is a Double so
                ' 4.5 can sit between 4 and 5, and Select Case compares it exactly.
                Select Case Cnt
                    Case 1
                        GoTo nxt0
                    Case 2
                        GoTo nxt1
                    Case 3
                        GoTo nxt2
                    Case 4
                        GoTo nxt3
                    Case 4.5
                        GoTo nxt4
                    Case 5
                        GoTo nxt5
                    Case 6
                        GoTo nxt6
                    Case 7
                        GoTo nxt7
                    Case 8
                        GoTo nxt8
                    Case 9
                        GoTo nxt9
                    Case 10
                        GoTo nxt10
                    Case 11
                        GoTo nxt11
                    Case 12
                        GoTo nxt12
                    Case 13
                        GoTo nxt13
                    Case 14
                        GoTo nxt20
                End Select
nxtDone:
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2016 Then
                GoTo zro
            End If
            ' Both branches for an existing record skip the opener that is meant for the no-record
            ' case.
            GoTo nxtClose
        End If
        ' Reached only when ret_misc has no record for the code.
        WriteJSON("""SplCodeRateTax"":[")
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
' trmSep is still empty on both ways in, so the first zero row has no leading comma. Each row then
' writes its own trailing comma except the last. Only the "1" row depends on the year here;
' 21ciii, 2A and 5ADiiiP are written for every year from 2016.
zro:
            If Val(Mid(GlYear, 1, 4)) < 2021 Then
                WriteJSON(trmSep & "{")
                WriteJSON("""SecCode"":""" & "1" & """,")
                WriteJSON("""SplRatePercent"":" & 0 & ",")
                WriteJSON("""SplRateInc"":" & 0 & ",")
                WriteJSON("""SplRateIncTax"":" & 0)
                WriteJSON("},")
            End If
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "1A" & """,")
            WriteJSON("""SplRatePercent"":" & 15 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "21" & """,")
            WriteJSON("""SplRatePercent"":" & 20 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "22" & """,")
            WriteJSON("""SplRatePercent"":" & 10 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "21ciii" & """,")
            WriteJSON("""SplRatePercent"":" & 10 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "2A" & """,")
            WriteJSON("""SplRatePercent"":" & 10 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "5BB" & """,")
            WriteJSON("""SplRatePercent"":" & 30 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "5ADii" & """,")
            WriteJSON("""SplRatePercent"":" & 30 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("},")
            WriteJSON("{")
            WriteJSON("""SecCode"":""" & "5ADiiiP" & """,")
            WriteJSON("""SplRatePercent"":" & 10 & ",")
            WriteJSON("""SplRateInc"":" & 0 & ",")
            WriteJSON("""SplRateIncTax"":" & 0)
            WriteJSON("}")
            ' Set so that any PTI or VDA row written after the zero set gets a leading comma.
            trmSep = ","

        End If
nxtClose:
        ' Every path reaches this close, the record paths through GoTo nxtClose.
        rs.Close()
        rs = Nothing

        'ADDING PTI,STCG 15% and LTCG 10% and 20% separate rows
        If oLtcg20Per > 0 Then
            ' The PTI rows follow the base rows and carry the APTIINC portions with their rounded
            ' tax. Example: oLtcg20Per 30000 gives income 30000 and tax 6000, matching what the
            ' slot writer took out.
            WriteJSON(trmSep & "{")
            WriteJSON("""SecCode"":""" & "PTI_LTCG20P" & """,")
            WriteJSON("""SplRatePercent"":" & 20 & ",")
            WriteJSON("""SplRateInc"":" & oLtcg20Per & ",")
            WriteJSON("""SplRateIncTax"":" & Format((oLtcg20Per * 20 / 100), "###0") & "")
            WriteJSON("}")
            trmSep = ","
        End If
        If oLtcg10Per112A > 0 Then
            ' The tax of this row is the rounded 10% of oLtcg10Per112A plus any negative shortfall
            ' recorded by a 2A slot writer.
            WriteJSON(trmSep & "{")
            WriteJSON("""SecCode"":""" & "PTI_LTCG10P112A" & """,")
            WriteJSON("""SplRatePercent"":" & 10 & ",")
            WriteJSON("""SplRateInc"":" & oLtcg10Per112A & ",")
            ' The sum is worked out before it is appended. oSchSILTCG112A stays 0 unless a
            ' slot left a negative 112A tax.
            WriteJSON("""SplRateIncTax"":" & CDbl(Format((oLtcg10Per112A * 10 / 100), "###0")) + oSchSILTCG112A & "")

            WriteJSON("}")
            trmSep = ","
        End If
        If ostcg15Per > 0 Then
            ' The STCG 15% portion, with its tax rounded to a whole number, e.g. 10001 gives 1500.
            WriteJSON(trmSep & "{")
            WriteJSON("""SecCode"":""" & "PTI_STCG15P" & """,")
            WriteJSON("""SplRatePercent"":" & 15 & ",")
            WriteJSON("""SplRateInc"":" & ostcg15Per & ",")
            WriteJSON("""SplRateIncTax"":" & Format((ostcg15Per * 15 / 100), "###0") & "")
            WriteJSON("}")
        End If

        ' Both VDA rows are written when either tax is positive. Income comes from GLVDAP and
        ' GLVDAC, and each tax is rounded to a whole number.
        If GLVDAPTax > 0 Or GLVDACTax > 0 Then
            WriteJSON(trmSep & "{")
            WriteJSON("""SecCode"":""" & "5BBH_BP" & """,")
            WriteJSON("""SplRatePercent"":" & 30 & ",")
            WriteJSON("""SplRateInc"":" & GLVDAP & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDAPTax, "###0") & "")
            WriteJSON("}")
            trmSep = ","

            WriteJSON(trmSep & "{")
            WriteJSON("""SecCode"":""" & "5BBH" & """,")
            WriteJSON("""SplRatePercent"":" & 30 & ",")
            WriteJSON("""SplRateInc"":" & GLVDAC & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDACTax, "###0") & "")
            WriteJSON("}")
            trmSep = ","
        End If


        ' Closes the SplCodeRateTax array. A comma follows because the totals come after it.
        WriteJSON("],")
        ' The VDA amounts are added to the raw totals. Example: for 2020 with slot incomes 50000,
        ' DIV17 gross 2000, PF111 amount 1000 and GLVDAC 5000, this gives 58000. Before 2020 only
        ' the VDA amounts count, because oSchSIAmtInc stays 0.
        WriteJSON("""TotSplRateInc"":" & Val(oSchSIAmtInc) + GLVDAP + GLVDAC & ",")
        WriteJSON("""TotSplRateIncTax"":" & Val(oSchSIAmtTax) + GLVDAPTax + GLVDACTax & "")
        ' Closes ScheduleSI with a trailing comma so that the caller's next member can follow.
        WriteJSON("},")
        '*************************************************
        rs = Nothing
        rs1 = Nothing
    End Sub
End Class

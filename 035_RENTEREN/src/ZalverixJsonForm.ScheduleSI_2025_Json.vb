' Builds the ScheduleSI member of a JSON return by reading the current code's rows from the efile
' and ret_misc tables and sending the text piece by piece to WriteJSON. SchSICmd binds the trimmed
' Glcode as the only parameter, and every query in SchSIJSON25 goes through it on the shared
' connection con. SchSIJSON25 first loads capital-gain, dividend, SIBBJ and loss figures into
' locals. It then walks a fixed list of section codes, writing a zero placeholder for each code
' or, when one of the four sec_n slots of the ret_misc row matches, a row built from that slot,
' and ends with loss-adjustment rows and two totals. The year in the first four characters of
' GlYear decides which rows appear, and PrevSplRateText carries the separating comma, so the order
' in which rows are written matters.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The SQL text needs exactly one ? placeholder, because a single parameter is appended. That
    ''' parameter is Glcode with its outer spaces trimmed, sent as a varchar of up to 255
    ''' characters. The code is bound rather than pasted into the text, so its contents cannot
    ''' change the SQL. The command runs only when Recordset.Open is called on it, so con must
    ''' already be open by then.
    ''' </summary>
    Private Function SchSICmd(ByVal SqlText As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = SqlText
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Return cmd
    End Function

    ''' <summary>
    ''' Writes "ScheduleSI": followed by an object holding the SplCodeRateTax array and the two
    ''' totals, and ends with "},". The caller must therefore be inside an enclosing JSON object
    ''' that has another member after this one.
    ''' </summary>
    Private Sub SchSIJSON25()
        ' Running totals that are written out as TotSplRateInc and TotSplRateIncTax at the end.
        ' Their starting values depend on the year, and the slot writers and the SIBBJ row add to
        ' them later.
        Dim SIIncome, SIITax As Double
        ' Set only on the 2025+ path for 2A income that has no tax. It tells the slot-1 writer to
        ' emit the 2A pair without reading slot 1, and that writer clears it again.
        Dim SplRateApply As Boolean
        SplRateApply = False
        ' Stays 0 in this method, so adding it in the PTI rows leaves those taxes unchanged.
        Dim SplRateApplyFlag As Double = 0
        ' Empty until the first array entry has been written, then ",". Each later entry is
        ' prefixed with it, so three rows come out as {...},{...},{...} with no leading comma.
        Dim PrevSplRateText As String = ""
        Dim cls111 As New clsMain
        ' In VB.NET each of the three names in this As New list gets its own Recordset.
        ' Client-side cursors give a real RecordCount, and the RecordCount > 0 tests below depend
        ' on that.
        Dim rs, rs1, rsSplRate As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsSplRate.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim STCG15, STCG30 As String
        STCG15 = ""
        STCG30 = ""
        Dim DivIncm As Double = 0
        Dim DivIncmTx As Double = 0
        Dim InvLTCGTot As Double = 0
        ' Each income and tax pair comes from txt1 and txt2 of one SP_ row. A pair stays 0 when
        ' its row is missing, and only the first matching row is read.
        Dim STCG15Amt As Double = 0
        Dim STCG30Amt As Double = 0
        Dim STCG15TxAmt As Double = 0
        Dim STCG30TxAmt As Double = 0
        Dim LTCG20Amt As Double = 0
        Dim LTCG20TxAmt As Double = 0
        Dim LTCG12_5Amt As Double = 0
        Dim LTCG12_5TxAmt As Double = 0
        Dim LTCG10Amt As Double = 0
        Dim LTCG10TxAmt As Double = 0
        ' Appending "" to a field value turns Null into "", and Val("") gives 0. Val reads digits
        ' only up to the first character it cannot use, so "1,200" gives 1 and " 500" gives 500.
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'SP_STCG1'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            STCG15Amt = Val(rs.Fields("txt1").Value & "")
            STCG15TxAmt = Val(rs.Fields("txt2").Value & "")
        End If
        ' rs is reused for every query, so it has to be closed before it is opened again. Opening
        ' a recordset that is already open raises an error.
        rs.Close()
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'SP_STCG2'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            STCG30Amt = Val(rs.Fields("txt1").Value & "")
            STCG30TxAmt = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'SP_LTCG1'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            LTCG20Amt = Val(rs.Fields("txt1").Value & "")
            LTCG20TxAmt = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'SP_LTCG2'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            LTCG12_5Amt = Val(rs.Fields("txt1").Value & "")
            LTCG12_5TxAmt = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'SP_LTCG3'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            LTCG10Amt = Val(rs.Fields("txt1").Value & "")
            LTCG10TxAmt = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        ' When the SP_LTCG3 row has tax but no income and SP_LTCG2 has income, the tax is moved
        ' across. Example: LTCG10 values 0 and 500, LTCG12_5 values 10000 and 1250, which become
        ' LTCG12_5 tax 1750 and LTCG10 tax 0.
        If LTCG10Amt = 0 And LTCG10TxAmt > 0 And LTCG12_5Amt > 0 Then
            LTCG12_5TxAmt = LTCG12_5TxAmt + LTCG10TxAmt
            LTCG10TxAmt = 0
        End If
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'DIV17'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            DivIncm = Val(rs.Fields("txt1").Value & "")
            DivIncmTx = Val(rs.Fields("txt2").Value & "")
        End If
        rs.Close()
        ' Only txt5 of the SIBBJ row is read here, and it is used only in the trigger test. The
        ' same row is read again for its own array entry in 2024 and later years.
        rs.Open(SchSICmd("select * from efile where code = ? and type = 'SIBBJ'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            InvLTCGTot = Val(rs.Fields("txt5").Value & "")
        End If
        rs.Close()
        Dim IncuLTCG As Double = 0
        Dim OIncuLTCG As Double = 0
        ' num1 of PF111 is added to SIIncome, and num2 is added to SIITax and to the trigger test.
        rs.Open(SchSICmd("select * from efile where code = ? and  type  = 'PF111'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            IncuLTCG = Val(rs.Fields("num1").Value & "")
            OIncuLTCG = Val(rs.Fields("num2").Value & "")
        End If
        rs.Close()
        Dim LTCGLoss As Double = 0
        Dim STCGLoss1 As Double = 0
        Dim STCGLoss2 As Double = 0
        Dim STCGLoss3 As Double = 0
        Dim LTCGLoss112A As Double = 0
        Dim OLTCGLoss112A As Double = 0
        Dim CurLossadj As Double = 0
        Dim ASTCG15 As Double = 0

        ' The later PTI rows read these fields as follows: num5 feeds PTI_LTCG20P, num8 feeds
        ' PTI_LTCG12_5P, num4 feeds PTI_LTCG10P112A, num7 feeds PTI_LTCG12_5P112A, num2 feeds
        ' PTI_STCG15P and num6 feeds PTI_STCG20P. The variable names do not follow those codes.
        rs.Open(SchSICmd("select * from efile where code = ? and type = 'APTIINC'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            LTCGLoss = Val(rs.Fields("num1").Value & "")
            LTCGLoss112A = Val(rs.Fields("num2").Value & "")
            OLTCGLoss112A = Val(rs.Fields("num3").Value & "")

            STCGLoss1 = Val(rs.Fields("num4").Value & "")
            STCGLoss2 = Val(rs.Fields("num5").Value & "")
            STCGLoss3 = Val(rs.Fields("num6").Value & "")
            ASTCG15 = Val(rs.Fields("num7").Value & "")
            CurLossadj = Val(rs.Fields("num8").Value & "")
        End If
        rs.Close()
        ' This object is closed by the "}," written after the totals.
        WriteJSON("""ScheduleSI"":")
        WriteJSON("{")
        ' The ret_misc row for the code holds four slots, each made of sec_n, rate_n, amtin_n and
        ' amttax_n. rs stays open through all the jumps below and is closed only at L37.
        rs.Open(SchSICmd("select * from ret_misc where code = ?"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        WriteJSON("""SplCodeRateTax"":")
        WriteJSON("[")
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Rows are built from ret_misc in three cases. The first is any nonzero tax. The
            ' second is a year of 2019 or later with a positive income from the slots, PF111 or
            ' SIBBJ. The third is a positive SP_ income. Example: year 2019, no taxes, slot
            ' incomes 0 and PF111 num1 of 5000 makes the test true.
            If (((Val(rs.Fields("amttax_1").Value & "")) + (Val(rs.Fields("amttax_2").Value & "")) + (Val(rs.Fields("amttax_3").Value & "")) + (Val(rs.Fields("amttax_4").Value & ""))) + DivIncmTx + OIncuLTCG <> 0) Or (Val(Mid(GlYear, 1, 4)) >= 2019 And (Val(rs.Fields("amtin_1").Value & "")) + (Val(rs.Fields("amtin_2").Value & "")) + (Val(rs.Fields("amtin_3").Value & "")) + (Val(rs.Fields("amtin_4").Value & "")) + IncuLTCG + InvLTCGTot > 0) Or (STCG15Amt + STCG30Amt + LTCG20Amt + LTCG12_5Amt + LTCG10Amt) > 0 Then
                ' For 2020 to 2024 the base income is the sum of the four slot incomes. For other
                ' years it is the SP_ amounts, and the slot writers below then add each matched
                ' slot's income. The dividend and PF111 incomes are counted in both cases.
                If Val(Mid(GlYear, 1, 4)) >= 2020 And Val(Mid(GlYear, 1, 4)) < 2025 Then
                    SIIncome = (Val(rs.Fields("amtin_1").Value & "")) + (Val(rs.Fields("amtin_2").Value & "")) + (Val(rs.Fields("amtin_3").Value & "")) + (Val(rs.Fields("amtin_4").Value & "")) + DivIncm + IncuLTCG
                Else
                    SIIncome = STCG15Amt + STCG30Amt + LTCG20Amt + LTCG12_5Amt + LTCG10Amt + DivIncm + IncuLTCG
                End If
                ' The tax total takes the raw slot taxes in every year. The rows written below
                ' print a negative slot tax as 0, so the two can differ.
                SIITax = (Val(rs.Fields("amttax_1").Value & "")) + (Val(rs.Fields("amttax_2").Value & "")) + (Val(rs.Fields("amttax_3").Value & "")) + (Val(rs.Fields("amttax_4").Value & "")) + DivIncmTx + OIncuLTCG
                ' The "1" row is written first on this path with no leading comma, so every later
                ' row can prefix PrevSplRateText.
                WriteJSON("{")
                WriteJSON("""SecCode"":""1"",")
                WriteJSON("""SplRatePercent"":1,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                PrevSplRateText = ","
                ' Each scan label sets SinR before its lookups, so a match knows where to resume
                ' once the matched slot has been written.
                Dim SinR As Double = 1
L0:
                SinR = 2
                ' The first slot whose sec is 111A wins. Slot 1 jumps to L14, slot 2 to L19, slot
                ' 3 to L24 and slot 4 to L29. A code held in two slots is written once, from the
                ' lower slot, and the 1A placeholder below is written only when no slot matches.
                If rs.Fields("sec_1").Value & "" = "111A" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "111A" Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "111A" Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "111A" Then GoTo L29
                WriteJSON(PrevSplRateText & "{")
                WriteJSON("""SecCode"":""1A"",")
                WriteJSON("""SplRatePercent"":20,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                PrevSplRateText = ","
L1:
                SinR = 3
                ' Both the section and the rate must match. The rate goes through Val, so "20.0"
                ' matches while "25" does not and falls through to the 21 placeholder.
                If rs.Fields("sec_1").Value & "" = "112" And Val(rs.Fields("rate_1").Value & "") = 20 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "112" And Val(rs.Fields("rate_2").Value & "") = 20 Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "112" And Val(rs.Fields("rate_3").Value & "") = 20 Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "112" And Val(rs.Fields("rate_4").Value & "") = 20 Then GoTo L29
                WriteJSON(PrevSplRateText & "{")
                WriteJSON("""SecCode"":""21"",")
                WriteJSON("""SplRatePercent"":12.5,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                PrevSplRateText = ","
L2:
                SinR = 4
                If rs.Fields("sec_1").Value & "" = "112" And Val(rs.Fields("rate_1").Value & "") = 10 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "112" And Val(rs.Fields("rate_2").Value & "") = 10 Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "112" And Val(rs.Fields("rate_3").Value & "") = 10 Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "112" And Val(rs.Fields("rate_4").Value & "") = 10 Then GoTo L29
                WriteJSON(PrevSplRateText & "{")
                WriteJSON("""SecCode"":""22"",")
                WriteJSON("""SplRatePercent"":10,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                PrevSplRateText = ","
                ' 21ciii has no lookup: from 2014 it is always a zero row, written after the 22
                ' default or, as L34 returns a match of 112 at 10% to L3, after the matched row.
L3:
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""21ciii"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                End If
                SinR = 4.5
                ' Before 2019 neither the 112A lookup nor the 2A placeholder is written.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    If rs.Fields("sec_1").Value & "" = "112A" And Val(rs.Fields("rate_1").Value & "") = 10 Then GoTo L14
                    If rs.Fields("sec_2").Value & "" = "112A" And Val(rs.Fields("rate_2").Value & "") = 10 Then GoTo L19
                    If rs.Fields("sec_3").Value & "" = "112A" And Val(rs.Fields("rate_3").Value & "") = 10 Then GoTo L24
                    If rs.Fields("sec_4").Value & "" = "112A" And Val(rs.Fields("rate_4").Value & "") = 10 Then GoTo L29
                    ' Example: year 2025, LTCG12_5Amt 80000 and tax 0. Control goes to L14 with
                    ' SplRateApply set, which writes 2A with 80000 and 0 and 2A_BE from SP_LTCG1,
                    ' whatever slot 1 holds.
                    If Val(Mid(GlYear, 1, 4)) >= 2025 And LTCG12_5TxAmt = 0 And LTCG12_5Amt > 0 Then
                        SplRateApply = True
                        GoTo L14
                    End If
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""2A"",")
                    WriteJSON("""SplRatePercent"":12.5,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                End If
L4:
                SinR = 14
                ' A 115BB slot at 30 takes the place of the 5BB placeholder.
                If rs.Fields("sec_1").Value & "" = "115BB" And Val(rs.Fields("rate_1").Value & "") = 30 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "115BB" And Val(rs.Fields("rate_2").Value & "") = 30 Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "115BB" And Val(rs.Fields("rate_3").Value & "") = 30 Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "115BB" And Val(rs.Fields("rate_4").Value & "") = 30 Then GoTo L29
                WriteJSON(PrevSplRateText & "{")
                WriteJSON("""SecCode"":""5BB"",")
                WriteJSON("""SplRatePercent"":30,")
                WriteJSON("""SplRateInc"":0,")
                WriteJSON("""SplRateIncTax"":0")
                WriteJSON("}")
                PrevSplRateText = ","
L39:
                SinR = 5
                ' A match at L4 writes its own 115BB row and resumes here.
                If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                    ' When an SIBBJ row exists it replaces the 5BBJ placeholder. Its code goes into
                    ' the JSON as stored, its rate and income as read by Val, and its tax is cut with
                    ' Int, which rounds down (1234.9 gives 1234, -0.5 gives -1).
                    rs1.Open(SchSICmd("select * from efile where code = ? and type = 'SIBBJ'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rs1.RecordCount > 0 Then
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""" & rs1.Fields("txt2").Value & "" & """" & ",")
                        WriteJSON("""SplRatePercent"":" & Val(rs1.Fields("txt3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & Val(rs1.Fields("txt4").Value & "") & ",")
                        WriteJSON("""SplRateIncTax"":" & Int(Val(rs1.Fields("txt5").Value & "")) & "")

                        ' The SIBBJ income and its rounded-down tax are added to the totals in
                        ' every year from 2024, on top of whichever base was chosen above.
                        SIIncome = SIIncome + Val(rs1.Fields("txt4").Value & "")
                        SIITax = SIITax + Int(Val(rs1.Fields("txt5").Value & ""))
                        WriteJSON("}")
                        PrevSplRateText = ","
                    Else
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""5BBJ"",")
                        WriteJSON("""SplRatePercent"":30,")
                        WriteJSON("""SplRateInc"":0,")
                        WriteJSON("""SplRateIncTax"":0")
                        WriteJSON("}")
                        PrevSplRateText = ","
                    End If
                    rs1.Close()
                End If
                ' These two rows are always zero placeholders, 5ADii from 2014 and 5ADiiiP from
                ' 2020. No slot lookup can replace them.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""5ADii"",")
                    WriteJSON("""SplRatePercent"":30,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""5ADiiiP"",")
                    WriteJSON("""SplRatePercent"":10,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                End If
L5:
                ' The 5BBDA row for 2017 to 2019 is written here. For 2020 and later it is written
                ' at L38, later in the array. In both places a zero dividend income still produces
                ' a zero row.
                If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2020 Then
                    SinR = 6
                    If DivIncm <> 0 Then
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & DivIncm & ",")
                        WriteJSON("""SplRateIncTax"":" & DivIncmTx & "")
                        WriteJSON("}")
                        PrevSplRateText = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(PrevSplRateText & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            PrevSplRateText = ","
                        End If
                    End If
                End If
L6:
                SinR = 7
                ' From L6 to L12 there are no placeholders, so a code found in no slot writes
                ' nothing. 5BBD must be at 15 and 115BBE at 30, while 4A1, 5A1b2, 7A, 5A1b1 and
                ' 5A1a match at any rate.
                If rs.Fields("sec_1").Value & "" = "5BBD" And Val(rs.Fields("rate_1").Value & "") = 15 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5BBD" And Val(rs.Fields("rate_2").Value & "") = 15 Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "5BBD" And Val(rs.Fields("rate_3").Value & "") = 15 Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "5BBD" And Val(rs.Fields("rate_4").Value & "") = 15 Then GoTo L29
L7:
                SinR = 8
                If rs.Fields("sec_1").Value & "" = "115BBE" And Val(rs.Fields("rate_1").Value & "") = 30 Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "115BBE" And Val(rs.Fields("rate_2").Value & "") = 30 Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "115BBE" And Val(rs.Fields("rate_3").Value & "") = 30 Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "115BBE" And Val(rs.Fields("rate_4").Value & "") = 30 Then GoTo L29
L8:
                SinR = 9
                If rs.Fields("sec_1").Value & "" = "4A1" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "4A1" Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "4A1" Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "4A1" Then GoTo L29
L9:
                SinR = 10
                If rs.Fields("sec_1").Value & "" = "5A1b2" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5A1b2" Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "5A1b2" Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "5A1b2" Then GoTo L29
L10:
                SinR = 11
                If rs.Fields("sec_1").Value & "" = "7A" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "7A" Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "7A" Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "7A" Then GoTo L29
L11:
                SinR = 12
                If rs.Fields("sec_1").Value & "" = "5A1b1" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5A1b1" Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "5A1b1" Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "5A1b1" Then GoTo L29
L12:
                SinR = 13
                If rs.Fields("sec_1").Value & "" = "5A1a" Then GoTo L14
                If rs.Fields("sec_2").Value & "" = "5A1a" Then GoTo L19
                If rs.Fields("sec_3").Value & "" = "5A1a" Then GoTo L24
                If rs.Fields("sec_4").Value & "" = "5A1a" Then GoTo L29
L13:
                SinR = 15
                ' From 2019 the DTAASTCG and DTAALTCG zero rows are always written. A slot holding
                ' DTAA or DTAAOS is then written instead of the DTAAOS placeholder.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""DTAASTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""DTAALTCG"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                    If rs.Fields("sec_1").Value & "" = "DTAA" Or rs.Fields("sec_1").Value & "" = "DTAAOS" Then GoTo L14
                    If rs.Fields("sec_2").Value & "" = "DTAA" Or rs.Fields("sec_2").Value & "" = "DTAAOS" Then GoTo L19
                    If rs.Fields("sec_3").Value & "" = "DTAA" Or rs.Fields("sec_3").Value & "" = "DTAAOS" Then GoTo L24
                    If rs.Fields("sec_4").Value & "" = "DTAA" Or rs.Fields("sec_4").Value & "" = "DTAAOS" Then GoTo L29
                    WriteJSON(PrevSplRateText & "{")
                    WriteJSON("""SecCode"":""DTAAOS"",")
                    WriteJSON("""SplRatePercent"":1,")
                    WriteJSON("""SplRateInc"":0,")
                    WriteJSON("""SplRateIncTax"":0")
                    WriteJSON("}")
                    PrevSplRateText = ","
                End If
L38:
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    ' A nonzero dividend writes its income and tax. A zero dividend writes a zero
                    ' row only in 2020.
                    If DivIncm <> 0 Then
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""5BBDA"",")
                        WriteJSON("""SplRatePercent"":10,")
                        WriteJSON("""SplRateInc"":" & DivIncm & ",")
                        WriteJSON("""SplRateIncTax"":" & DivIncmTx & "")
                        WriteJSON("}")
                        PrevSplRateText = ","
                    Else
                        If Val(Mid(GlYear, 1, 4)) < 2021 Then
                            WriteJSON(PrevSplRateText & "{")
                            WriteJSON("""SecCode"":""5BBDA"",")
                            WriteJSON("""SplRatePercent"":10,")
                            WriteJSON("""SplRateInc"":0,")
                            WriteJSON("""SplRateIncTax"":0")
                            WriteJSON("}")
                            PrevSplRateText = ","
                        End If
                    End If
                End If
                ' Ends the scan. L35 falls to the GoTo L37 below, which skips the L36 placeholder
                ' block.
                GoTo L35
L14:
                ' ChkSecCode turns the slot's section and rate into a SecCode, and three of its
                ' results are handled specially. SplRateApply is set only when the year is 2025 or
                ' later, so the ElseIf branch is always taken when the flag is on.
                Dim SecCd1 As String = ""
                If Not SplRateApply Then
                    SecCd1 = cls111.ChkSecCode(rs.Fields("sec_1").Value & "", Val(rs.Fields("rate_1").Value & ""))
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2025 Then
                    SecCd1 = "2A"
                    SplRateApply = False
                End If
                ' The 21, 1A and 2A results write a main row and a _BE row through WriteSPI from
                ' the SP_ amounts, not from the slot. These branches add nothing to SIIncome or
                ' SIITax. For 21 in slot 1 the main row has zero income, and 21_BE carries
                ' SP_LTCG3.
                Select Case SecCd1
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0")
                        WriteSPI("21_BE", "20", LTCG10Amt, LTCG10TxAmt)
                    Case "1A"
                        WriteSPI("1A", "20", STCG30Amt, STCG30TxAmt)
                        WriteSPI("1A_BE", "15", STCG15Amt, STCG15TxAmt)
                    Case "2A"
                        WriteSPI("2A", "12.5", LTCG12_5Amt, LTCG12_5TxAmt)
                        WriteSPI("2A_BE", "10", LTCG20Amt, LTCG20TxAmt)
                    Case Else
                        ' Any other code is written from the slot itself. A tax at or below 0
                        ' prints as 0, so an AmtTax1 of -300 gives "SplRateIncTax":0.
                        Dim Rate1 As Double = Val(rs.Fields("rate_1").Value & "")
                        Dim AmtIn1 As Double = Val(rs.Fields("amtin_1").Value & "")
                        Dim AmtTax1 As Double = Val(rs.Fields("amttax_1").Value & "")
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""" & cls111.ChkSecCode(rs.Fields("sec_1").Value, Val(rs.Fields("rate_1").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_1").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & AmtIn1 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(AmtTax1 > 0, AmtTax1, 0) & "")
                        WriteJSON("}")
                        ' Only the income is added here, outside 2020 to 2024 where it is already
                        ' in SIIncome, because the tax is already in SIITax.
                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then SIIncome = SIIncome + AmtIn1
                End Select
                PrevSplRateText = ","
                ' Returns to the resume dispatch at L34 so the scan carries on after the label
                ' that matched.
                GoTo L34
L19:
                ' Slot 2 differs from the other writers in one way. After writing LTCG12_5Amt and
                ' LTCG12_5TxAmt it sets both to 0, so a later 21 or 2A match from any slot writes
                ' zeros for them.
                Dim SecCd2 As String = cls111.ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & ""))
                Select Case SecCd2
                    Case "21"
                        WriteSPI("21", "12.5", LTCG12_5Amt, LTCG12_5TxAmt)
                        LTCG12_5Amt = 0
                        LTCG12_5TxAmt = 0
                        WriteSPI("21_BE", "20", LTCG10Amt, LTCG10TxAmt)
                    Case "1A"
                        WriteSPI("1A", "20", STCG30Amt, STCG30TxAmt)
                        WriteSPI("1A_BE", "15", STCG15Amt, STCG15TxAmt)
                    Case "2A"
                        WriteSPI("2A", "12.5", LTCG12_5Amt, LTCG12_5TxAmt)
                        LTCG12_5Amt = 0
                        LTCG12_5TxAmt = 0
                        WriteSPI("2A_BE", "10", LTCG20Amt, LTCG20TxAmt)
                    Case Else
                        Dim Rate2 As Double = Val(rs.Fields("rate_2").Value & "")
                        Dim AmtIn2 As Double = Val(rs.Fields("amtin_2").Value & "")
                        Dim AmtTax2 As Double = Val(rs.Fields("amttax_2").Value & "")
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""" & cls111.ChkSecCode(rs.Fields("sec_2").Value, Val(rs.Fields("rate_2").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_2").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & AmtIn2 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(AmtTax2 > 0, AmtTax2, 0) & "")
                        WriteJSON("}")
                        PrevSplRateText = ","
                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then SIIncome = SIIncome + AmtIn2
                End Select
                PrevSplRateText = ","
                GoTo L34
L24:
                ' Slot 3 works like slot 1 but has no SplRateApply path, so its SecCode always
                ' comes from ChkSecCode.
                Dim SecCd3 As String = cls111.ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & ""))
                Select Case SecCd3
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0")
                        WriteSPI("21_BE", "20", LTCG10Amt, LTCG10TxAmt)
                    Case "1A"
                        WriteSPI("1A", "20", STCG30Amt, STCG30TxAmt)
                        WriteSPI("1A_BE", "15", STCG15Amt, STCG15TxAmt)
                    Case "2A"
                        WriteSPI("2A", "12.5", LTCG12_5Amt, LTCG12_5TxAmt)
                        WriteSPI("2A_BE", "10", LTCG20Amt, LTCG20TxAmt)
                    Case Else
                        Dim Rate3 As Double = Val(rs.Fields("rate_3").Value & "")
                        Dim AmtIn3 As Double = Val(rs.Fields("amtin_3").Value & "")
                        Dim AmtTax3 As Double = Val(rs.Fields("amttax_3").Value & "")
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""" & cls111.ChkSecCode(rs.Fields("sec_3").Value, Val(rs.Fields("rate_3").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_3").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & AmtIn3 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(AmtTax3 > 0, AmtTax3, 0) & "")
                        WriteJSON("}")
                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then SIIncome = SIIncome + AmtIn3
                End Select
                PrevSplRateText = ","
                GoTo L34
L29:
                ' Slot 4 follows the same pattern as slot 3, using sec_4, rate_4, amtin_4 and
                ' amttax_4.
                Dim SecCd4 As String = cls111.ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & ""))
                Select Case SecCd4
                    Case "21"
                        WriteSPI("21", "12.5", "0", "0")
                        WriteSPI("21_BE", "20", LTCG10Amt, LTCG10TxAmt)
                    Case "1A"
                        WriteSPI("1A", "20", STCG30Amt, STCG30TxAmt)
                        WriteSPI("1A_BE", "15", STCG15Amt, STCG15TxAmt)
                    Case "2A"
                        WriteSPI("2A", "12.5", LTCG12_5Amt, LTCG12_5TxAmt)
                        WriteSPI("2A_BE", "10", LTCG20Amt, LTCG20TxAmt)
                    Case Else
                        Dim Rate4 As Double = Val(rs.Fields("rate_4").Value & "")
                        Dim AmtIn4 As Double = Val(rs.Fields("amtin_4").Value & "")
                        Dim AmtTax4 As Double = Val(rs.Fields("amttax_4").Value & "")
                        WriteJSON(PrevSplRateText & "{")
                        WriteJSON("""SecCode"":""" & cls111.ChkSecCode(rs.Fields("sec_4").Value, Val(rs.Fields("rate_4").Value & "")) & """,")
                        WriteJSON("""SplRatePercent"":" & Val(rs.Fields("rate_4").Value & "") & ",")
                        WriteJSON("""SplRateInc"":" & AmtIn4 & ",")
                        WriteJSON("""SplRateIncTax"":" & IIf(AmtTax4 > 0, AmtTax4, 0) & "")
                        WriteJSON("}")
                        If Val(Mid(GlYear, 1, 4)) < 2020 Or Val(Mid(GlYear, 1, 4)) >= 2025 Then SIIncome = SIIncome + AmtIn4
                End Select
                PrevSplRateText = ","
L34:
                ' Resumes the section scan after a match. Each label sets SinR to the key of the
                ' label after it, so a hit at L1 (SinR 3) returns to L2, and 4.5 returns to L4.
                ' SinR is a Double, and 4.5 is stored exactly, so that case matches. A hit at L4
                ' (SinR 14) resumes at L39, and a hit at L13 (SinR 15) skips the DTAAOS placeholder
                ' and resumes at the 2020+ 5BBDA row.
                Select Case SinR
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
                        GoTo L39
                    Case 15
                        GoTo L38
                End Select
L35:
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2016 Then
                GoTo L36
            End If
            GoTo L37
        End If
        ' Reached only when ret_misc has no row for the code. Years before 2016 write an empty
        ' array, and other years fall into L36. PrevSplRateText is still "" on both paths, so the
        ' block starts without a comma.
        If Val(Mid(GlYear, 1, 4)) < 2016 Then
            GoTo L37
        End If
L36:
        ' Nine zero rows, always in the same order and with no year gates: 1, 1A, 21, 22, 21ciii,
        ' 2A, 5BB, 5ADii and 5ADiiiP. Each row but the last ends with "},", and the last leaves
        ' PrevSplRateText as "," for the PTI rows.
        WriteJSON(PrevSplRateText & "{")
        WriteJSON("""SecCode"":""1"",")
        WriteJSON("""SplRatePercent"":1,")
        WriteJSON("""SplRateInc"":0,")
        WriteJSON("""SplRateIncTax"":0")
        WriteJSON("},")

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
        PrevSplRateText = ","
L37:
        ' Every path reaches L37 with the ret_misc recordset still open, so this single Close
        ' covers them all.
        rs.Close()
        rs = Nothing

        ' With no special-rate income, the rows fed by num5, num4 and num2 are dropped. The rows
        ' fed by num8, num7 and num6 can still appear.
        If SIIncome = 0 Then
            STCGLoss2 = 0#
            STCGLoss1 = 0#
            LTCGLoss112A = 0#
        End If
        ' Each PTI row's tax is its income times its rate, formatted "###0" as a whole number with
        ' no separators. Example: 1234 at 20 gives 246.8, which prints as 247.
        If STCGLoss2 > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""PTI_LTCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & STCGLoss2 & ",")
            WriteJSON("""SplRateIncTax"":" & Format(STCGLoss2 * 20 / 100, "###0") & "")
            WriteJSON("}")
            PrevSplRateText = ","
        End If
        If CurLossadj > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""PTI_LTCG12_5P"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":" & CurLossadj & ",")
            WriteJSON("""SplRateIncTax"":" & Format(CurLossadj * 12.5 / 100, "###0") & "")
            WriteJSON("}")
            PrevSplRateText = ","
        End If
        If STCGLoss1 > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""PTI_LTCG10P112A"",")
            WriteJSON("""SplRatePercent"":10,")
            WriteJSON("""SplRateInc"":" & STCGLoss1 & ",")
            ' The tax is capped at SIITax. Example: STCGLoss1 of 50000 gives 5000, but with SIITax
            ' at 3000 the row prints 3000.
            If SIITax >= STCGLoss1 * 10 / 100 Then
                WriteJSON("""SplRateIncTax"":" & Format(STCGLoss1 * 10 / 100 + SplRateApplyFlag, "###0") & "")
            Else
                WriteJSON("""SplRateIncTax"":" & Format(SIITax + SplRateApplyFlag, "###0") & "")
            End If
            WriteJSON("}")
            PrevSplRateText = ","
        End If
        If ASTCG15 > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""PTI_LTCG12_5P112A"",")
            WriteJSON("""SplRatePercent"":12.5,")
            WriteJSON("""SplRateInc"":" & ASTCG15 & ",")
            ' Same cap at 12.5. Example: ASTCG15 of 40000 gives 5000 unless SIITax is lower, in
            ' which case SIITax is printed.
            If SIITax >= ASTCG15 * 12.5 / 100 Then
                WriteJSON("""SplRateIncTax"":" & Format(ASTCG15 * 12.5 / 100 + SplRateApplyFlag, "###0") & "")
            Else
                WriteJSON("""SplRateIncTax"":" & Format(SIITax + SplRateApplyFlag, "###0") & "")
            End If

            WriteJSON("}")
            PrevSplRateText = ","
        End If
        If LTCGLoss112A > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""PTI_STCG15P"",")
            WriteJSON("""SplRatePercent"":15,")
            WriteJSON("""SplRateInc"":" & LTCGLoss112A & ",")
            WriteJSON("""SplRateIncTax"":" & Format(LTCGLoss112A * 15 / 100, "###0") & "")
            WriteJSON("}")
            PrevSplRateText = ","
        End If
        If STCGLoss3 > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""PTI_STCG20P"",")
            WriteJSON("""SplRatePercent"":20,")
            WriteJSON("""SplRateInc"":" & STCGLoss3 & ",")
            WriteJSON("""SplRateIncTax"":" & Format(STCGLoss3 * 20 / 100, "###0") & "")
            WriteJSON("}")
            PrevSplRateText = ","
        End If
        ' The row appears when any of the three values is positive. It shows GLVDAC and its tax,
        ' while GLVDAP and GLVDAPTax appear only in the totals below.
        If GLVDAPTax > 0 Or GLVDACTax > 0 Or GLVDAC > 0 Then
            WriteJSON(PrevSplRateText & "{")
            WriteJSON("""SecCode"":""5BBH"",")
            WriteJSON("""SplRatePercent"":30,")
            WriteJSON("""SplRateInc"":" & GLVDAC & ",")
            WriteJSON("""SplRateIncTax"":" & Format(GLVDACTax, "###0") & "")
            WriteJSON("}")
            PrevSplRateText = ","
        End If
        ' Closes SplCodeRateTax. The trailing comma is there because the total members follow.
        WriteJSON("],")

        ' In VB, + binds tighter than &, so the sum is worked out before it is turned into text.
        ' Example: SIIncome 100000, GLVDAP 0 and GLVDAC 5000 print 105000. The PTI row amounts are
        ' not part of either total.
        WriteJSON("""TotSplRateInc"":" & Val(SIIncome) + GLVDAP + GLVDAC & ",")
        WriteJSON("""TotSplRateIncTax"":" & Val(SIITax) + GLVDAPTax + GLVDACTax & "")
        ' Closes the ScheduleSI object, and the trailing comma leaves room for the caller's next
        ' member.
        WriteJSON("},")
        rs = Nothing
        rsSplRate = Nothing
    End Sub

End Class

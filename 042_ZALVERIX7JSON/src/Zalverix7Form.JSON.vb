' What ReadDataFromTableForJSON calls but exists nowhere in this part: the writer WriteJSON and the driver
' that opens the file (shape of 039's CreateForm5JSON; ITR-7 JSON has no digest step), the schedule
' writers ProjJSON, FillGen2, SchDJSON, SchIJSON, SchBS, SchVCJSON, TotIncFromVC, SchAIJSON, SchERJSON,
' SchAJSON, SchTIJSON2022 and SchTI2JSON2022 (written from their callers and the ITR-7 tables),
' and VcCorpusSec11 (Zalverix7Form.Fill_TTI_TI.vb:334-379) and AggregateIncomeUs1112
' (.GenAMT_GenAL_Remarks.vb:5-60), joined from the files that also repeat 041's XML code and stay out of
' the build.
Imports ADODB
Imports System.IO
Partial Public Class Zalverix7Form
    Private _jsonWriter As StreamWriter

    ''' <summary>Writes the ITR-7 JSON return of Glcode/GlYear (open con) into ClientPath.</summary>
    Public Sub CreateForm7JSON(ByVal ClientPath As String)
        _jsonWriter = New StreamWriter(New FileStream(ClientPath, FileMode.Create))
        ReadDataFromTableForJSON()
        _jsonWriter.Close()
    End Sub

    Public Sub WriteJSON(ByVal FSt As String)
        _jsonWriter.WriteLine(FSt)
    End Sub

    Private Function JsonText(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace("""", "\""").Replace(vbCr, "\r").Replace(vbLf, "\n").Replace(vbTab, "\t")
    End Function

    ''' <summary>
    ''' The efile rows of one type, in val(num1) order (empty recordset when none).
    ''' </summary>
    Private Function EfileRows(ByVal TempType As String) As Recordset
        EfileRows = Rows("select * from efile where code = ? and type = ? order by val(num1)", Trim(Glcode), TempType)
    End Function

    ''' <summary>
    ''' Writes "Name":[{...},...], from the efile rows of TempType, one key per txt1, txt2, ... column
    ''' (a key starting with # is written as a number); nothing when there is no row.
    ''' </summary>
    Private Sub EfileList(ByVal Name As String, ByVal TempType As String, ByVal ParamArray Keys() As String)
        Dim rs As Recordset = EfileRows(TempType)
        If rs.RecordCount > 0 Then
            WriteJSON("""" & Name & """:[")
            Do While Not rs.EOF
                Dim Item As String = ""
                For i As Integer = 0 To UBound(Keys)
                    If Mid(Keys(i), 1, 1) = "#" Then
                        Item &= IIf(i > 0, ",", "") & """" & Mid(Keys(i), 2) & """:" & Val(rs.Fields("txt" & i + 1).Value & "")
                    Else
                        Item &= IIf(i > 0, ",", "") & """" & Keys(i) & """:""" & JsonText(rs.Fields("txt" & i + 1).Value & "") & """"
                    End If
                Next
                rs.MoveNext()
                WriteJSON("{" & Item & IIf(rs.EOF, "}", "},"))
            Loop
            WriteJSON("],")
        End If
        rs.Close()
    End Sub

    ''' <summary>Projects/institutions run by the assessee (efile SCH_PROJ, as 041 Fill_SCH("SCH_PROJ")).</summary>
    Private Sub ProjJSON()
        Dim rs As Recordset = EfileRows("SCH_PROJ")
        WriteJSON("""ProjectOrInstDtlsFlg"":""" & IIf(rs.RecordCount > 0, "Y", "N") & """,")
        rs.Close()
        EfileList("ProjectOrInstDtls", "SCH_PROJ", "NameOfProjOrInstn", "NatureOfActivity", "ClassificationCode", "ApprovalOrRegnNo", "SecUnderWhichExempClaimed")
    End Sub

    ''' <summary>PartA_GEN2 from ret_1 (as 041 clsMain.PartA_GEN2_Details).</summary>
    Private Sub FillGen2()
        Dim rs As Recordset = Rows("select * from ret_1 where code = ?", Trim(Glcode))
        If rs.RecordCount > 0 Then
            WriteJSON("""PartA_GEN2"":{")
            If Val(rs.Fields("q_44ab_a").Value & "") = 1 Or Val(rs.Fields("q_44ab_c").Value & "") = 1 Then
                WriteJSON("""AuditDetails"":{""AuditorName"":""" & JsonText(rs.Fields("a_name").Value & "") & """,""AuditorMemNo"":""" & rs.Fields("a_memno").Value & """,""AudFrmName"":""" & JsonText(rs.Fields("a_firm").Value & "") & """,""AudFrmPAN"":""" & rs.Fields("a_pan").Value & """,""AuditDate"":""" & MdaDate(rs.Fields("q_44ab_a_date").Value & "") & """},")
            End If
            WriteJSON("""LiableSec44ABflg"":""" & IIf(Val(rs.Fields("q_44ab_a").Value & "") = 1, "Y", "N") & """,""LiableAnyOthThnINTActflg"":""N""")
            WriteJSON("},")
        End If
        rs.Close()
    End Sub

    ''' <summary>Schedule D (efile SCH-D; its txt6 is the amount that Schedule115BBI sums).</summary>
    Private Sub SchDJSON()
        EfileList("ScheduleD", "SCH-D", "Name", "PAN", "Address", "Nature", "Date", "#Amount")
    End Sub

    ''' <summary>Schedule I (efile SCH_I, as 041 Fill_SCH("SCH_I")).</summary>
    Private Sub SchIJSON()
        EfileList("ScheduleI", "SCH_I", "AssessmentYear", "#AmtAccumulated", "Purpose", "#AmtApplied", "#BalanceAmt")
    End Sub

    ''' <summary>Balance sheet from AY 2022-23 (efile SCH_BS: txt1 liabilities, txt2 assets).</summary>
    Private Sub SchBS()
        Dim rs As Recordset = EfileRows("SCH_BS")
        If rs.RecordCount > 0 Then WriteJSON("""ScheduleBS"":{""TotalLiabilities"":" & Val(rs.Fields("txt1").Value & "") & ",""TotalAssets"":" & Val(rs.Fields("txt2").Value & "") & "},")
        rs.Close()
    End Sub

    ''' <summary>Total income from voluntary contributions: D_CONTR txt1 (as 041 Fill_TI_2014 from 2019).</summary>
    Private Function TotIncFromVC() As Double
        Dim rs As Recordset = EfileRows("D_CONTR")
        If rs.RecordCount > 0 Then TotIncFromVC = Val(rs.Fields("txt1").Value & "")
        rs.Close()
    End Function

    ''' <summary>Schedule VC from efile D_CONTR and ANNDON (as 041 Fill_VC_2014).</summary>
    Private Sub SchVCJSON()
        Dim V(7) As Double, A1, A2 As Double
        Dim rs As Recordset = EfileRows("D_CONTR")
        If rs.RecordCount > 0 Then
            For i As Integer = 1 To 7 : V(i) = Val(rs.Fields("txt" & i).Value & "") : Next
        End If
        rs.Close()
        rs = EfileRows("ANNDON")
        If rs.RecordCount > 0 Then A1 = Val(rs.Fields("num1").Value & "") : A2 = Val(rs.Fields("num2").Value & "")
        rs.Close()
        WriteJSON("""ScheduleVC"":{""Local"":{""CorpusFundDonation"":" & V(1) - V(3) & ",""GrantsReceivedFormGovt"":" & V(5) & ",""GrantsReceivedFromCompanie"":" & V(6) & ",""OtherSpecificGrants"":" & V(7) & ",""OtherDonation"":" & V(2) - V(4) - V(5) - V(6) - V(7) & ",""TotalOtherThanCorpusFund"":" & V(2) - V(4) & ",""VoluntaryContribution"":" & V(1) + V(2) - V(3) - V(4) & "},")
        WriteJSON("""Foreign"":{""CorpusFundDonation"":" & V(3) & ",""OtherThanCorpusFund"":" & V(4) & ",""ForeignContribution"":" & V(3) + V(4) & "},""TotalContribution"":" & V(1) + V(2) & ",")
        WriteJSON("""AnonymousDonations"":{""AggregateAnonymousDonations"":" & A1 & ",""TotalDonationsReceived"":" & A2 & ",""AnonymousDonations115BBC"":" & A1 - A2 & "}},")
    End Sub

    ''' <summary>Schedule AI, receipts and income (efile SCH_AI: txt1 description, txt2 amount).</summary>
    Private Sub SchAIJSON()
        EfileList("ScheduleAI", "SCH_AI", "Description", "#Amount")
    End Sub

    ''' <summary>Schedule ER, revenue application (efile SCH_ER: txt1 description, txt2 amount), before AY 2023-24.</summary>
    Private Sub SchERJSON()
        EfileList("ScheduleER", "SCH_ER", "Description", "#Amount")
    End Sub

    ''' <summary>Schedule A, application of income (efile SCH_A: txt1 description, txt2 amount), from AY 2023-24.</summary>
    Private Sub SchAJSON()
        EfileList("ScheduleA", "SCH_A", "Description", "#Amount")
    End Sub

    ''' <summary>PartB_TI from AY 2022-23, from zalverix_1 and the figures SchTIJSON uses.</summary>
    Private Sub SchTIJSON2022()
        Dim Vc As Double = VcCorpusSec11(), Agg As Double = AggregateIncomeUs1112(), Tvc As Double = TotIncFromVC()
        WriteJSON("""PartB_TI"":{""VcCorpusSec11"":" & Vc & ",""TotIncFromVC"":" & Tvc & ",""AggregateIncomeUs1112"":" & Agg & ",""TotalIncome"":" & Vc + Agg + Tvc & "},")
    End Sub

    ''' <summary>The second PartB_TI part from AY 2022-23: total income and chargeable income from zalverix_1.</summary>
    Private Sub SchTI2JSON2022()
        Dim rs As Recordset = Rows("select * from zalverix_1 where code = ?", Trim(Glcode))
        If rs.RecordCount > 0 Then WriteJSON("""PartB_TI2"":{""GrossTotalIncome"":" & Val(rs.Fields("fig_gti").Value & "") & ",""TotalIncome"":" & Val(rs.Fields("fig_ti").Value & "") & "},")
        rs.Close()
    End Sub

    ''' <summary>
    ''' This returns the same figure Fill_TI_2017_1 writes, so the two must be changed together.
    ''' </summary>
    Private Function VcCorpusSec11() As Double
        Dim str1 As String = ""

        Dim d2 As Double = 0
        Dim rs As New Recordset

        rs.CursorLocation = CursorLocationEnum.adUseClient


        d2 = 0
        rs.Open("Select * from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type='T_F_1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            d2 = Val(rs("num2").Value & "")
        End If
        rs.Close()

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            rs.Open("select txt1 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                d2 = Val(rs("txt1").Value & "")
            End If

            rs.Close()

        End If

        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2019 Then
            rs.Open("select txt2 from efile where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and type = 'D_CONTR'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                d2 = Val(rs("txt2").Value & "")
            End If

            rs.Close()
        End If


        VcCorpusSec11 = d2
    End Function

    ''' <summary>
    ''' Returns the aggregate income figure and also adds it to the running GLTI2018 total, so each
    ''' call adds to that total again.
    ''' </summary>
    Private Function AggregateIncomeUs1112() As Double
        Dim NetTaxLiab As String = ""
        Dim POIQ As Double = 0
        Dim rstTemp As New ADODB.Recordset
        rstTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        POIQ = 0
        ' Val of an empty or Null field (Null & "" gives "") yields 0, so a missing row or a blank
        ' field counts as 0.
        rstTemp.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            rstTemp.MoveFirst()
            POIQ = Val(rstTemp.Fields("num2").Value & "")
        End If
        rstTemp.Close()

        rstTemp.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            rstTemp.MoveFirst()
            POIQ = POIQ + Val(rstTemp.Fields("txt2").Value & "")
        End If
        rstTemp.Close()

        rstTemp.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            rstTemp.MoveFirst()
            ' The net amount is fig_tot_heads minus the T_F_1 num2 and D_CONTR txt2 amounts added
            ' above. Example: 500000 - (100000 + 50000) = 350000. If there is no zalverix_1 row, POIQ
            ' keeps just that sum.
            POIQ = Val(rstTemp.Fields("fig_tot_heads").Value & "") - POIQ

        End If
        rstTemp.Close()

        ' GLSec12 is only ever set True by Fill_SCH or Fill_SCH_CHK, so one of them must run
        ' before this for the computed amount to be kept.
        If Not GLSec12 Then POIQ = 0

        ' A saved N12 row overrides the computed amount. Only the first row in val(num1) order is
        ' read.
        rstTemp.Open("select num9 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N12' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rstTemp.RecordCount > 0 Then
            AggregateIncomeUs1112 = Val(rstTemp.Fields("num9").Value & "")
            GLTI2018 = GLTI2018 + Val(rstTemp.Fields("num9").Value & "")
        Else
            AggregateIncomeUs1112 = POIQ
            GLTI2018 = GLTI2018 + POIQ
        End If
        rstTemp.Close()

    End Function
End Class

' Shared with clsMain (ScheduleHP).
Partial Module mdMain
    ''' <summary>The rows of Sql (open con), its ? markers taking Values in order.</summary>
    Public Function Rows(ByVal Sql As String, ByVal ParamArray Values() As String) As Recordset
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = Sql
        For Each V As String In Values
            Cmd.Parameters.Append(Cmd.CreateParameter("p", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, V))
        Next
        Rows = New Recordset
        Rows.CursorLocation = CursorLocationEnum.adUseClient
        Rows.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
    End Function
End Module

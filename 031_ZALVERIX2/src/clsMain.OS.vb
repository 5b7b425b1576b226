' ScheduleOS_Details of this clsMain: 032_ZALVERIX2/src/clsMain.cs rendered in VB with the same
' statements (a C# file cannot add a member to this VB class); clsMain.cs stays out of the build.
Partial Public Class clsMain
    ''' <summary>
    ''' Fills ScheduleOS and its child tables from the single ret_other row for the current
    ''' code; nothing is added when no row exists or when fig_new is zero before 2012.
    ''' </summary>
    Public Sub ScheduleOS_Details(ByRef das As DataSet)
        Dim dtblMap As New DataTable
        dtblMap = das.Tables("ScheduleOS")

        Dim drowBS As DataRow
        Dim dtblIncNoRH As DataTable
        dtblIncNoRH = New DataTable
        dtblIncNoRH = das.Tables("IncOthThanOwnRaceHorse")

        Dim dtblDeductions As DataTable
        dtblDeductions = New DataTable
        dtblDeductions = das.Tables("Deductions")

        Dim drowDeductions As DataRow

        Dim dtblIncOwnRH As DataTable
        dtblIncOwnRH = New DataTable
        dtblIncOwnRH = das.Tables("IncFromOwnHorse")

        Dim drowIncRH As DataRow

        Dim dtblOthersGross As DataTable
        dtblOthersGross = New DataTable
        dtblOthersGross = das.Tables("OthersGrossDtls")

        Dim dtblChargeableSpecRate As DataTable
        dtblChargeableSpecRate = New DataTable
        dtblChargeableSpecRate = das.Tables("IncChargblSplRateOS")

        Dim drowSpecRateOS As DataRow

        Dim rsData As New ADODB.Recordset
        rsData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsSub As New ADODB.Recordset
        rsSub.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes are doubled so the code can sit inside the quoted SQL literal below.
        Dim code As String = Trim(mdMain.Glcode).Replace("'", "''")

        rsData.Open("select * from ret_other where code = '" & code & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsData.RecordCount > 0 Then
            rsData.MoveFirst()
            ' From 2012 a ScheduleOS row is written even when fig_new is zero; earlier years
            ' skip the whole schedule in that case.
            If Val(rsData.Fields("fig_new").Value & "") <> 0 Or Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
                drowBS = dtblMap.NewRow()

                ' Before 2014 lottery winnings stay on the schedule itself; from 2014 they
                ' move to the special-rate table instead.
                If Val(Mid(mdMain.GlYear, 1, 4)) < 2014 Then drowBS("WinLottRacePuzz") = Val(rsData.Fields("fig_477").Value & "")
                drowBS("TotOthSrcNoRaceHorse") = Val(rsData.Fields("fig_new").Value & "")

                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
                    ' Negative or zero fig_499 is stored as 0, so IncChargeable never goes
                    ' below zero.
                    If Val(rsData.Fields("fig_499").Value & "") > 0 Then
                        drowBS("IncChargeable") = Val(rsData.Fields("fig_499").Value & "")
                    Else
                        drowBS("IncChargeable") = 0
                    End If
                End If
                ' The fixed ids 27 and 28 link the parent and child rows; every child row
                ' below must use the same values or the dataset relations break.
                drowBS("ScheduleOS_Id") = Val("27")
                drowBS("ZALVERIX2_Id") = Val("1")
                dtblMap.Rows.Add(drowBS)

                ' Node Inc Other than Race Horse
                drowIncRH = dtblIncNoRH.NewRow()
                drowIncRH("DividendGross") = Val(rsData.Fields("fig_460").Value & "")
                drowIncRH("InterestGross") = Val(rsData.Fields("fig_461").Value & "")
                drowIncRH("RentFromMachPlantBldgs") = Val(rsData.Fields("fig_462").Value & "")

                ' From 2015 fig_O1 is folded into OthersGross, e.g. fig_464 = 5000 and fig_O1
                ' = 1200 give 6200.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 Then
                    drowIncRH("OthersGross") = Val(rsData.Fields("fig_464").Value & "") + Val(rsData.Fields("fig_O1").Value & "")
                Else
                    drowIncRH("OthersGross") = Val(rsData.Fields("fig_464").Value & "")
                End If

                drowIncRH("TotalOSGross") = Val(rsData.Fields("fig_470").Value & "")
                drowIncRH("BalanceNoRaceHorse") = Val(rsData.Fields("fig_473").Value & "")

                ' Normal-rate income is the gross less the special-rate parts, e.g. 50000 -
                ' 10000 - 1200 = 38800; these are the same two fields summed into
                ' TotalOSGrossChargblSplRate below.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then drowIncRH("GrossAmtChargblNormalRate") = Val(rsData.Fields("fig_470").Value & "") - Val(rsData.Fields("fig_477").Value & "") - Val(rsData.Fields("fig_o1").Value & "")

                drowIncRH("IncOthThanOwnRaceHorse_Id") = Val("28")
                drowIncRH("ScheduleOS_Id") = Val("27")

                ' The parent row must be added before the special-rate and source rows that
                ' point at id 28.
                dtblIncNoRH.Rows.Add(drowIncRH)

                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
                    ' Node  Chargablr @ Special Rate
                    drowSpecRateOS = dtblChargeableSpecRate.NewRow()
                    drowSpecRateOS("WinningFrmLotteries") = Val(rsData.Fields("fig_477").Value & "")
                    drowSpecRateOS("SecXIIOth") = Val(rsData.Fields("fig_o1").Value & "")
                    drowSpecRateOS("TotalOSGrossChargblSplRate") = Val(rsData.Fields("fig_477").Value & "") + Val(rsData.Fields("fig_o1").Value & "")
                    drowSpecRateOS("IncOthThanOwnRaceHorse_Id") = Val("28")

                    dtblChargeableSpecRate.Rows.Add(drowSpecRateOS)
                End If
                ' Itemised source rows are read only from 2013; earlier years send just the
                ' totals.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 Then
                    ' Node  Source for IncOther
                    rsSub.Open("select * from ret_dep1 where code = '" & code & "' and d_type = 'OTHS1'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsSub.RecordCount > 0 Then
                        rsSub.MoveFirst()
                        While Not rsSub.EOF
                            Dim drowIncOSSrc As DataRow = dtblOthersGross.NewRow()
                            drowIncOSSrc("SourceDescription") = rsSub.Fields("name").Value & ""
                            ' Lottery winnings map to the 5BB code in every year this block
                            ' runs, ahead of the year checks below.
                            If rsSub.Fields("name").Value & "" = "Winnings from lotteries, crossword puzzles etc." Then
                                drowIncOSSrc("SourceDescription") = "5BB"
                            ElseIf (rsSub.Fields("name").Value & "" = "Undisclosed Source") And Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 Then
                                drowIncOSSrc("SourceDescription") = "5BBE"
                            ElseIf Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
                                drowIncOSSrc("SourceDescription") = "Others"
                                drowIncOSSrc("OtherSourceDesc") = rsSub.Fields("name").Value & ""
                            End If
                            drowIncOSSrc("SourceAmount") = Val(rsSub.Fields("Fig_1").Value & "")
                            drowIncOSSrc("IncOthThanOwnRaceHorse_Id") = Val("28")
                            dtblOthersGross.Rows.Add(drowIncOSSrc)

                            rsSub.MoveNext()
                        End While
                    End If
                    ' The sub recordset is closed inside the year block because it is only
                    ' opened there.
                    rsSub.Close()
                End If

                ' Node Deductions
                drowDeductions = dtblDeductions.NewRow()
                drowDeductions("Expenses") = Val(rsData.Fields("fig_3010").Value & "")
                drowDeductions("Depreciation") = Val(rsData.Fields("fig_3015").Value & "")
                drowDeductions("TotDeductions") = Val(rsData.Fields("fig_3020").Value & "")
                drowDeductions("IncOthThanOwnRaceHorse_Id") = Val("28")
                dtblDeductions.Rows.Add(drowDeductions)

                ' Node Inc From Own Race Horse
                drowIncRH = dtblIncOwnRH.NewRow()
                drowIncRH("Receipts") = Val(rsData.Fields("fig_474").Value & "")
                drowIncRH("DeductSec57") = Val(rsData.Fields("fig_475").Value & "")
                drowIncRH("BalanceOwnRaceHorse") = Val(rsData.Fields("fig_476").Value & "")
                drowIncRH("ScheduleOS_Id") = Val("27")
                dtblIncOwnRH.Rows.Add(drowIncRH)
            End If
        End If
        ' Closed whether or not a row was found, since the open always happens.
        rsData.Close()
        rsData = Nothing

    End Sub
End Class

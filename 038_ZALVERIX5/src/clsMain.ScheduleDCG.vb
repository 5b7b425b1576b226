' Copies depreciation figures from ADODB recordsets, read over the shared connection `con`, into
' tables of the caller's DataSet, keyed by the globals `Glcode` and `GlYear`. Each method first
' checks `ret_fassets` for the code and then adds a fixed header row to `ScheduleDCG`. It then
' reads the `DOA` row with slno 16 of `ret_dep1` for summary and building figures, and only after
' that the `DPM` row with slno 16 for plant and machinery figures. Child rows point to the header
' through id 924 and share id 9231 with one another. The two methods differ in how `GlYear` picks
' the target tables and which figure columns are written and totalled.
Partial Public Class clsMain


    ''' <summary>
    ''' Adds at most one row to each of four tables in das. das must already hold them with the
    ''' named columns: das.Tables returns Nothing for an unknown name, and NewRow on Nothing fails.
    ''' </summary>
    Public Sub ScheduleDCG_Details(ByRef das As DataSet)

        Dim RsAssets As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which every emptiness
        ' check below relies on.
        RsAssets.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsPla As New ADODB.Recordset
        RsPla.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsBui As New ADODB.Recordset
        RsBui.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps Glcode inside one SQL string literal. When no asset row
        ' exists, the method returns before touching das, so not even the header row is added.
        RsAssets.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsAssets.RecordCount = 0 Then
            ' Only RsAssets needs closing here; RsPla and RsBui have not been opened yet.
            RsAssets.Close()
            Exit Sub
        End If

        Dim dtprev As New DataTable
        ' The new DataTable is discarded at once, so rows added below go into das itself.
        dtprev = das.Tables("ScheduleDCG")

        Dim dtSummaryFromDeprSchCG As New DataTable
        ' Only the exact string "2007-08" selects the tables without the CG suffix. Any other
        ' GlYear, including the same year written differently, uses the CG tables.
        If GlYear = "2007-08" Then
            dtSummaryFromDeprSchCG = das.Tables("SummaryFromDeprSch")
        Else
            dtSummaryFromDeprSchCG = das.Tables("SummaryFromDeprSchCG")
        End If


        Dim dtPlantMachinerySummaryCG As New DataTable
        If GlYear = "2007-08" Then
            dtPlantMachinerySummaryCG = das.Tables("PlantMachinerySummary")
        Else
            dtPlantMachinerySummaryCG = das.Tables("PlantMachinerySummaryCG")
        End If

        Dim dtBuildingSummaryCG As New DataTable
        If GlYear = "2007-08" Then
            dtBuildingSummaryCG = das.Tables("BuildingSummary")
        Else
            dtBuildingSummaryCG = das.Tables("BuildingSummaryCG")
        End If

        Dim drprevrow As DataRow
        ' Header row with fixed id 924; the summary row below carries 924 in ScheduleDCG_Id to
        ' point back to it. A second call adds another header with the same id.
        drprevrow = dtprev.NewRow
        drprevrow.Item("ScheduleDCG_Id") = Val("924")
        drprevrow.Item("ZALVERIX5_Id") = Val("1")
        dtprev.Rows.Add(drprevrow)


        ' This single DOA row feeds both the summary row (fig_4 to fig_7) and the building row
        ' (fig_1, fig_2, fig_3, fig_8). If the row is missing, only the header is added and the
        ' DPM query never runs.
        RsBui.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DOA' and slno=16", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsBui.RecordCount > 0 Then
            Dim drSummaryFromDeprSchCG As DataRow
            drSummaryFromDeprSchCG = dtSummaryFromDeprSchCG.NewRow
            ' Appending "" turns a DBNull into an empty string, and Val of that is 0, so a missing
            ' figure becomes 0 instead of raising an error.
            drSummaryFromDeprSchCG.Item("FurnitureSummary") = Val(RsBui.Fields("fig_4").Value & "")
            drSummaryFromDeprSchCG.Item("IntangibleAssetSummary") = Val(RsBui.Fields("fig_5").Value & "")
            drSummaryFromDeprSchCG.Item("ShipsSummary") = Val(RsBui.Fields("fig_6").Value & "")
            drSummaryFromDeprSchCG.Item("TotalDepreciation") = Val(RsBui.Fields("fig_7").Value & "")
            ' The id column name follows the table chosen above. The value is 9231 either way, and
            ' the plant and building rows use the same value.
            If GlYear = "2007-08" Then
                drSummaryFromDeprSchCG.Item("SummaryFromDeprSch_Id") = Val("9231")
            Else
                drSummaryFromDeprSchCG.Item("SummaryFromDeprSchCG_Id") = Val("9231")
            End If
            drSummaryFromDeprSchCG.Item("ScheduleDCG_Id") = Val("924")
            dtSummaryFromDeprSchCG.Rows.Add(drSummaryFromDeprSchCG)

            ' RsPla is opened only inside this branch, which is why it is closed here and only set
            ' to Nothing later.
            RsPla.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DPM' and slno=16", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsPla.RecordCount > 0 Then
                Dim drPlantMachinerySummaryCG As DataRow
                drPlantMachinerySummaryCG = dtPlantMachinerySummaryCG.NewRow
                drPlantMachinerySummaryCG.Item("DeprBlockTot15Percent") = Val(RsPla.Fields("fig_1").Value & "")
                drPlantMachinerySummaryCG.Item("DeprBlockTot30Percent") = Val(RsPla.Fields("fig_2").Value & "")
                drPlantMachinerySummaryCG.Item("DeprBlockTot40Percent") = Val(RsPla.Fields("fig_3").Value & "")
                ' Mid takes the first four characters, so "2021-22" gives 2021 and fig_8 goes to
                ' the 45% column. For "2019-20", 2019 meets neither test, so neither the 45%
                ' column nor the 50% to 100% columns are written.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    drPlantMachinerySummaryCG.Item("DeprBlockTot45Percent") = Val(RsPla.Fields("fig_8").Value & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drPlantMachinerySummaryCG.Item("DeprBlockTot50Percent") = Val(RsPla.Fields("fig_4").Value & "")
                    drPlantMachinerySummaryCG.Item("DeprBlockTot60Percent") = Val(RsPla.Fields("fig_5").Value & "")
                    drPlantMachinerySummaryCG.Item("DeprBlockTot80Percent") = Val(RsPla.Fields("fig_6").Value & "")
                    drPlantMachinerySummaryCG.Item("DeprBlockTot100Percent") = Val(RsPla.Fields("fig_7").Value & "")
                End If
                ' All eight figures are summed whatever the year. With "2019-20", fig_4 to fig_8
                ' appear in no column of their own but still count toward TotPlntMach.
                drPlantMachinerySummaryCG.Item("TotPlntMach") = Val(RsPla.Fields("fig_1").Value & "") + Val(RsPla.Fields("fig_2").Value & "") + Val(RsPla.Fields("fig_3").Value & "") + Val(RsPla.Fields("fig_4").Value & "") + Val(RsPla.Fields("fig_5").Value & "") + Val(RsPla.Fields("fig_6").Value & "") + Val(RsPla.Fields("fig_7").Value & "") + Val(RsPla.Fields("fig_8").Value & "")
                If GlYear = "2007-08" Then
                    drPlantMachinerySummaryCG.Item("SummaryFromDeprSch_Id") = Val("9231")
                Else
                    drPlantMachinerySummaryCG.Item("SummaryFromDeprSchCG_Id") = Val("9231")
                End If
                dtPlantMachinerySummaryCG.Rows.Add(drPlantMachinerySummaryCG)
            End If
            RsPla.Close()

            Dim drBuildingSummaryCG As DataRow
            drBuildingSummaryCG = dtBuildingSummaryCG.NewRow

            ' These figures come from the same DOA record as the summary row, so both rows
            ' describe one source row.
            drBuildingSummaryCG.Item("DeprBlockTot5Percent") = Val(RsBui.Fields("fig_1").Value & "")
            drBuildingSummaryCG.Item("DeprBlockTot10Percent") = Val(RsBui.Fields("fig_2").Value & "")

            ' Uses the same year split as the plant row: fig_8 is written from 2020 on, and fig_3
            ' only before 2018.
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                drBuildingSummaryCG.Item("DeprBlockTot40Percent") = Val(RsBui.Fields("fig_8").Value & "")
            End If

            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                drBuildingSummaryCG.Item("DeprBlockTot100Percent") = Val(RsBui.Fields("fig_3").Value & "")
            End If

            ' Sums fig_1, fig_2, fig_3 and fig_8 whatever the year. For example, with 2021 fig_3
            ' still counts in TotBuildng although DeprBlockTot100Percent is left unset.
            drBuildingSummaryCG.Item("TotBuildng") = Val(RsBui.Fields("fig_1").Value & "") + Val(RsBui.Fields("fig_2").Value & "") + Val(RsBui.Fields("fig_3").Value & "") + Val(RsBui.Fields("fig_8").Value & "")
            If GlYear = "2007-08" Then
                drBuildingSummaryCG.Item("SummaryFromDeprSch_Id") = Val("9231")
            Else
                drBuildingSummaryCG.Item("SummaryFromDeprSchCG_Id") = Val("9231")
            End If
            dtBuildingSummaryCG.Rows.Add(drBuildingSummaryCG)
        End If
        RsPla = Nothing
        ' RsBui was opened whether or not it returned a row, so it is closed outside the branch.
        RsBui.Close()
        RsBui = Nothing

        RsAssets.Close()
        RsAssets = Nothing
        Exit Sub
    End Sub


    ''' <summary>
    ''' Same flow and ids as ScheduleDCG_Details, but it always writes the CG tables regardless of
    ''' GlYear. It never reads fig_8, so it has no 45% or building 40% column, and its totals leave
    ''' fig_8 out.
    ''' </summary>
    Public Sub ScheduleDCG_DetailsOld(ByRef das As DataSet)

        Dim RsAssets As New ADODB.Recordset
        RsAssets.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsPla As New ADODB.Recordset
        RsPla.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsBui As New ADODB.Recordset
        RsBui.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsAssets.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsAssets.RecordCount = 0 Then
            RsAssets.Close()
            Exit Sub
        End If

        Dim dtprev As New DataTable
        dtprev = das.Tables("ScheduleDCG")

        Dim dtSummaryFromDeprSchCG As New DataTable
        dtSummaryFromDeprSchCG = das.Tables("SummaryFromDeprSchCG")

        Dim dtPlantMachinerySummaryCG As New DataTable
        dtPlantMachinerySummaryCG = das.Tables("PlantMachinerySummaryCG")

        Dim dtBuildingSummaryCG As New DataTable
        dtBuildingSummaryCG = das.Tables("BuildingSummaryCG")

        Dim drprevrow As DataRow
        drprevrow = dtprev.NewRow
        drprevrow.Item("ScheduleDCG_Id") = Val("924")
        drprevrow.Item("ZALVERIX5_Id") = Val("1")
        dtprev.Rows.Add(drprevrow)


        RsBui.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DOA' and slno=16", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsBui.RecordCount > 0 Then
            Dim drSummaryFromDeprSchCG As DataRow
            drSummaryFromDeprSchCG = dtSummaryFromDeprSchCG.NewRow
            drSummaryFromDeprSchCG.Item("FurnitureSummary") = Val(RsBui.Fields("fig_4").Value & "")
            drSummaryFromDeprSchCG.Item("IntangibleAssetSummary") = Val(RsBui.Fields("fig_5").Value & "")
            drSummaryFromDeprSchCG.Item("ShipsSummary") = Val(RsBui.Fields("fig_6").Value & "")
            drSummaryFromDeprSchCG.Item("TotalDepreciation") = Val(RsBui.Fields("fig_7").Value & "")
            drSummaryFromDeprSchCG.Item("SummaryFromDeprSchCG_Id") = Val("9231")
            drSummaryFromDeprSchCG.Item("ScheduleDCG_Id") = Val("924")
            dtSummaryFromDeprSchCG.Rows.Add(drSummaryFromDeprSchCG)

            RsPla.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DPM' and slno=16", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsPla.RecordCount > 0 Then
                Dim drPlantMachinerySummaryCG As DataRow
                drPlantMachinerySummaryCG = dtPlantMachinerySummaryCG.NewRow
                drPlantMachinerySummaryCG.Item("DeprBlockTot15Percent") = Val(RsPla.Fields("fig_1").Value & "")
                drPlantMachinerySummaryCG.Item("DeprBlockTot30Percent") = Val(RsPla.Fields("fig_2").Value & "")
                drPlantMachinerySummaryCG.Item("DeprBlockTot40Percent") = Val(RsPla.Fields("fig_3").Value & "")
                ' From 2018 on, only the 15%, 30% and 40% columns are written, yet the total below
                ' still adds fig_4 to fig_7.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drPlantMachinerySummaryCG.Item("DeprBlockTot50Percent") = Val(RsPla.Fields("fig_4").Value & "")
                    drPlantMachinerySummaryCG.Item("DeprBlockTot60Percent") = Val(RsPla.Fields("fig_5").Value & "")
                    drPlantMachinerySummaryCG.Item("DeprBlockTot80Percent") = Val(RsPla.Fields("fig_6").Value & "")
                    drPlantMachinerySummaryCG.Item("DeprBlockTot100Percent") = Val(RsPla.Fields("fig_7").Value & "")
                End If
                ' Sums fig_1 to fig_7; for example, figures 100, 50 and 0 in fig_1 to fig_3, with
                ' 20 in fig_4, give 170 in any year.
                drPlantMachinerySummaryCG.Item("TotPlntMach") = Val(RsPla.Fields("fig_1").Value & "") + Val(RsPla.Fields("fig_2").Value & "") + Val(RsPla.Fields("fig_3").Value & "") + Val(RsPla.Fields("fig_4").Value & "") + Val(RsPla.Fields("fig_5").Value & "") + Val(RsPla.Fields("fig_6").Value & "") + Val(RsPla.Fields("fig_7").Value & "")
                drPlantMachinerySummaryCG.Item("SummaryFromDeprSchCG_Id") = Val("9231")
                dtPlantMachinerySummaryCG.Rows.Add(drPlantMachinerySummaryCG)
            End If
            RsPla.Close()

            Dim drBuildingSummaryCG As DataRow
            drBuildingSummaryCG = dtBuildingSummaryCG.NewRow

            drBuildingSummaryCG.Item("DeprBlockTot5Percent") = Val(RsBui.Fields("fig_1").Value & "")
            drBuildingSummaryCG.Item("DeprBlockTot10Percent") = Val(RsBui.Fields("fig_2").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                drBuildingSummaryCG.Item("DeprBlockTot100Percent") = Val(RsBui.Fields("fig_3").Value & "")
            End If
            ' Sums fig_1 to fig_3 whatever the year, so fig_3 counts even when its own column is
            ' skipped from 2018 on.
            drBuildingSummaryCG.Item("TotBuildng") = Val(RsBui.Fields("fig_1").Value & "") + Val(RsBui.Fields("fig_2").Value & "") + Val(RsBui.Fields("fig_3").Value & "")
            drBuildingSummaryCG.Item("SummaryFromDeprSchCG_Id") = Val("9231")

            dtBuildingSummaryCG.Rows.Add(drBuildingSummaryCG)
        End If
        RsPla = Nothing
        RsBui.Close()
        RsBui = Nothing

        RsAssets.Close()
        RsAssets = Nothing
        Exit Sub
    End Sub


End Class

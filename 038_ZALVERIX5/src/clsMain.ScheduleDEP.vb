' Fills the depreciation schedule tables of the caller's DataSet from the ret_fassets and ret_dep1
' records selected by Glcode over the shared connection con. Each method first checks that
' ret_fassets has a row for the code, then adds one ScheduleDEP row. When a DOA row with slno 14
' exists, it also adds a SummaryFromDeprSch row and a BuildingSummary row, plus a
' PlantMachinerySummary row only when a matching DPM row exists too. Child rows repeat the fixed
' id values of their parent rows, which is how the tables are linked. The two methods follow the
' same steps and differ in which fig columns the year in GlYear brings in.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' Adds at most one row to each of the four tables in das. The year checks read the first four
    ''' characters of GlYear, so a GlYear starting 2021 gives 2021, which fills the 45 percent plant
    ''' column and the 40 percent building column and leaves the 50 to 100 percent columns empty.
    ''' </summary>
    Public Sub ScheduleDEP_Details(ByRef das As DataSet)
        Dim dtScheduleDEP As DataTable
        Dim dtBuildingSummary As DataTable
        Dim drBuildingSummary As DataRow
        Dim dtSummaryFromDeprSch As DataTable
        Dim drSummaryFromDeprSch As DataRow
        Dim dtPlantMachinerySummary As DataTable
        Dim drPlantMachinerySummary As DataRow
        ' Client-side cursors make RecordCount return the actual row count, which the checks below
        ' depend on.
        Dim rs As ADODB.Recordset = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsp As ADODB.Recordset = New ADODB.Recordset
        rsp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsi As ADODB.Recordset = New ADODB.Recordset
        rsi.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in the code are doubled so the value stays inside the quoted SQL literal.
        ' Only the presence of a row matters here; no field of rs is read.
        rs.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Returning here leaves das untouched, so a code with no ret_fassets row adds no rows to
        ' any table.
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub
        Dim drScheduleDEP As DataRow
        Dim item As New DataTable

        ' The tables are looked up by name, so das must already hold these four tables with the
        ' columns written below.
        item = das.Tables("ScheduleDEP")
        dtSummaryFromDeprSch = New DataTable
        dtSummaryFromDeprSch = das.Tables("SummaryFromDeprSch")
        dtPlantMachinerySummary = New DataTable
        dtPlantMachinerySummary = das.Tables("PlantMachinerySummary")
        dtBuildingSummary = New DataTable
        dtBuildingSummary = das.Tables("BuildingSummary")

        'insert
        drScheduleDEP = item.NewRow
        ' The ScheduleDEP row is added before ret_dep1 is queried, so it is present even when no
        ' DOA row is found. Its id 922 is repeated in the ScheduleDEP_Id of the summary row.
        drScheduleDEP("ScheduleDEP_Id") = Val("922")
        drScheduleDEP("ZALVERIX5_Id") = Val("1")
        item.Rows.Add(drScheduleDEP)

        ' Only the first record of each ret_dep1 result is used, because Fields is read right
        ' after Open without moving the cursor.
        rsi.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DOA' and slno=14", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsi.RecordCount > 0 Then
            drSummaryFromDeprSch = dtSummaryFromDeprSch.NewRow
            ' Columns fig_4 to fig_7 of the DOA record feed the summary row. Columns fig_1, fig_2,
            ' fig_3 and fig_8 of the same record feed the building row further down.
            drSummaryFromDeprSch("FurnitureSummary") = Val(rsi.Fields("fig_4").Value & "")
            drSummaryFromDeprSch("IntangibleAssetSummary") = Val(rsi.Fields("fig_5").Value & "")
            drSummaryFromDeprSch("ShipsSummary") = Val(rsi.Fields("fig_6").Value & "")
            drSummaryFromDeprSch("TotalDepreciation") = Val(rsi.Fields("fig_7").Value & "")
            drSummaryFromDeprSch("SummaryFromDeprSch_Id") = Val("923")
            drSummaryFromDeprSch("ScheduleDEP_Id") = Val("922")
            dtSummaryFromDeprSch.Rows.Add(drSummaryFromDeprSch)

            ' This query runs only inside the DOA branch, so a plant row is never added without a
            ' summary row.
            rsp.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DPM' and slno=14", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsp.RecordCount > 0 Then
                drPlantMachinerySummary = dtPlantMachinerySummary.NewRow
                drPlantMachinerySummary("DeprBlockTot15Percent") = Val(rsp.Fields("fig_1").Value & "")
                drPlantMachinerySummary("DeprBlockTot30Percent") = Val(rsp.Fields("fig_2").Value & "")
                drPlantMachinerySummary("DeprBlockTot40Percent") = Val(rsp.Fields("fig_3").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then drPlantMachinerySummary("DeprBlockTot45Percent") = Val(rsp.Fields("fig_8").Value & "")
                ' A year below 2018, such as 2017, fills these four columns and not the 45 percent
                ' one. For 2018 and 2019, neither set is written.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drPlantMachinerySummary("DeprBlockTot50Percent") = Val(rsp.Fields("fig_4").Value & "")
                    drPlantMachinerySummary("DeprBlockTot60Percent") = Val(rsp.Fields("fig_5").Value & "")
                    drPlantMachinerySummary("DeprBlockTot80Percent") = Val(rsp.Fields("fig_6").Value & "")
                    drPlantMachinerySummary("DeprBlockTot100Percent") = Val(rsp.Fields("fig_7").Value & "")
                End If

                ' The total adds all eight fig columns whatever the year, so it can include
                ' amounts whose columns were left empty above. For example, fig_1=100, fig_2=50
                ' and fig_8=20 with the rest 0 give 170.
                drPlantMachinerySummary("TotPlntMach") = Val(rsp.Fields("fig_1").Value & "") + Val(rsp.Fields("fig_2").Value & "") + Val(rsp.Fields("fig_3").Value & "") + Val(rsp.Fields("fig_4").Value & "") + Val(rsp.Fields("fig_5").Value & "") + Val(rsp.Fields("fig_6").Value & "") + Val(rsp.Fields("fig_7").Value & "") + Val(rsp.Fields("fig_8").Value & "")

                ' Value 923 ties this row to the summary row added above.
                drPlantMachinerySummary("SummaryFromDeprSch_Id") = Val("923")

                dtPlantMachinerySummary.Rows.Add(drPlantMachinerySummary)
            End If

            ' rsp is closed here, inside the DOA branch. Later code only drops the reference.
            rsp.Close()
            drBuildingSummary = dtBuildingSummary.NewRow
            drBuildingSummary("DeprBlockTot5Percent") = Val(rsi.Fields("fig_1").Value & "")
            drBuildingSummary("DeprBlockTot10Percent") = Val(rsi.Fields("fig_2").Value & "")
            ' The building row uses the same year split: 2020 or later brings in fig_8, and below
            ' 2018 brings in fig_3.
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then drBuildingSummary("DeprBlockTot40Percent") = Val(rsi.Fields("fig_8").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then drBuildingSummary("DeprBlockTot100Percent") = Val(rsi.Fields("fig_3").Value & "")
            ' As with the plant total, all four columns are summed regardless of year. For
            ' example, fig_1=40, fig_2=10, fig_3=0 and fig_8=5 give 55.
            drBuildingSummary("TotBuildng") = Val(rsi.Fields("fig_1").Value & "") + Val(rsi.Fields("fig_2").Value & "") + Val(rsi.Fields("fig_3").Value & "") + Val(rsi.Fields("fig_8").Value & "")
            drBuildingSummary("SummaryFromDeprSch_Id") = Val("923")

            dtBuildingSummary.Rows.Add(drBuildingSummary)
        End If
        rsp = Nothing
        ' rsi is closed whether or not it had rows, and rs is closed last.
        rsi.Close()
        rsi = Nothing
        rs.Close()
        rs = Nothing


    End Sub

    ''' <summary>
    ''' Same steps and tables as ScheduleDEP_Details, but fig_8 is never read. For a GlYear starting
    ''' 2021, only the 15, 30 and 40 percent plant columns and the 5 and 10 percent building columns
    ''' are filled.
    ''' </summary>
    Public Sub ScheduleDEP_DetailsOld(ByRef das As DataSet)
        Dim dtScheduleDEP As DataTable
        Dim dtBuildingSummary As DataTable
        Dim drBuildingSummary As DataRow
        Dim dtSummaryFromDeprSch As DataTable
        Dim drSummaryFromDeprSch As DataRow
        Dim dtPlantMachinerySummary As DataTable
        Dim drPlantMachinerySummary As DataRow
        Dim rs As ADODB.Recordset = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsp As ADODB.Recordset = New ADODB.Recordset
        rsp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsi As ADODB.Recordset = New ADODB.Recordset
        rsi.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rs.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub
        Dim drScheduleDEP As DataRow
        Dim item As New DataTable

        item = das.Tables("ScheduleDEP")
        dtSummaryFromDeprSch = New DataTable
        dtSummaryFromDeprSch = das.Tables("SummaryFromDeprSch")
        dtPlantMachinerySummary = New DataTable
        dtPlantMachinerySummary = das.Tables("PlantMachinerySummary")
        dtBuildingSummary = New DataTable
        dtBuildingSummary = das.Tables("BuildingSummary")

        'insert
        drScheduleDEP = item.NewRow
        drScheduleDEP("ScheduleDEP_Id") = Val("922")
        drScheduleDEP("ZALVERIX5_Id") = Val("1")
        item.Rows.Add(drScheduleDEP)

        rsi.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DOA' and slno=14", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsi.RecordCount > 0 Then
            drSummaryFromDeprSch = dtSummaryFromDeprSch.NewRow
            drSummaryFromDeprSch("FurnitureSummary") = Val(rsi.Fields("fig_4").Value & "")
            drSummaryFromDeprSch("IntangibleAssetSummary") = Val(rsi.Fields("fig_5").Value & "")
            drSummaryFromDeprSch("ShipsSummary") = Val(rsi.Fields("fig_6").Value & "")
            drSummaryFromDeprSch("TotalDepreciation") = Val(rsi.Fields("fig_7").Value & "")
            drSummaryFromDeprSch("SummaryFromDeprSch_Id") = Val("923")
            drSummaryFromDeprSch("ScheduleDEP_Id") = Val("922")
            dtSummaryFromDeprSch.Rows.Add(drSummaryFromDeprSch)

            rsp.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DPM' and slno=14", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsp.RecordCount > 0 Then
                drPlantMachinerySummary = dtPlantMachinerySummary.NewRow
                drPlantMachinerySummary("DeprBlockTot15Percent") = Val(rsp.Fields("fig_1").Value & "")
                drPlantMachinerySummary("DeprBlockTot30Percent") = Val(rsp.Fields("fig_2").Value & "")
                drPlantMachinerySummary("DeprBlockTot40Percent") = Val(rsp.Fields("fig_3").Value & "")
                ' The only year split here is at 2018. Years below it add the 50 to 100 percent
                ' plant columns; 2018 and later leave them empty.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drPlantMachinerySummary("DeprBlockTot50Percent") = Val(rsp.Fields("fig_4").Value & "")
                    drPlantMachinerySummary("DeprBlockTot60Percent") = Val(rsp.Fields("fig_5").Value & "")
                    drPlantMachinerySummary("DeprBlockTot80Percent") = Val(rsp.Fields("fig_6").Value & "")
                    drPlantMachinerySummary("DeprBlockTot100Percent") = Val(rsp.Fields("fig_7").Value & "")
                End If

                ' Seven columns are summed whatever the year. For example, fig_1=100, fig_2=50 and
                ' fig_7=30 with the rest 0 give 180.
                drPlantMachinerySummary("TotPlntMach") = Val(rsp.Fields("fig_1").Value & "") + Val(rsp.Fields("fig_2").Value & "") + Val(rsp.Fields("fig_3").Value & "") + Val(rsp.Fields("fig_4").Value & "") + Val(rsp.Fields("fig_5").Value & "") + Val(rsp.Fields("fig_6").Value & "") + Val(rsp.Fields("fig_7").Value & "")

                drPlantMachinerySummary("SummaryFromDeprSch_Id") = Val("923")

                dtPlantMachinerySummary.Rows.Add(drPlantMachinerySummary)
            End If

            rsp.Close()
            drBuildingSummary = dtBuildingSummary.NewRow
            drBuildingSummary("DeprBlockTot5Percent") = Val(rsi.Fields("fig_1").Value & "")
            drBuildingSummary("DeprBlockTot10Percent") = Val(rsi.Fields("fig_2").Value & "")
            ' fig_3 fills the 100 percent building column only for years below 2018.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then drBuildingSummary("DeprBlockTot100Percent") = Val(rsi.Fields("fig_3").Value & "")
            ' The building total sums fig_1 to fig_3 even when the 100 percent column was left
            ' empty. For example, 40, 10 and 5 give 55.
            drBuildingSummary("TotBuildng") = Val(rsi.Fields("fig_1").Value & "") + Val(rsi.Fields("fig_2").Value & "") + Val(rsi.Fields("fig_3").Value & "")
            drBuildingSummary("SummaryFromDeprSch_Id") = Val("923")

            dtBuildingSummary.Rows.Add(drBuildingSummary)
        End If
        rsp = Nothing
        rsi.Close()
        rsi = Nothing
        rs.Close()
        rs = Nothing


    End Sub

End Class

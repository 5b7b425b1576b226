' Fills depreciation schedule tables in a DataSet from ADODB recordsets read over the shared
' connection con, using the current Glcode and GlYear. Each method first checks that ret_fassets
' has rows for the code and then adds one header row to its schedule table. It then reads the DOA
' row of ret_dep1, and only when that row exists does it add a summary row, a plant-and-machinery
' row taken from the DPM row, and a building row. Child rows link back through fixed numeric Id
' values, so the named tables and their Id columns must already exist in das. The DCG method
' differs in slno, in its Id values and, for any year but 2007-08, in its table names.
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Security.Cryptography

Partial Public Class clsMain

    ''' <summary>
    ''' Works on slno 14 rows and uses header Id 922 and summary Id 923.
    ''' </summary>
    Public Sub ScheduleDEP_Details(ByRef das As DataSet)
        Dim RsAss As New ADODB.Recordset
        RsAss.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsPlantSum As New ADODB.Recordset
        RsPlantSum.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsBuildSum As New ADODB.Recordset
        RsBuildSum.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled before it goes into the SQL literal.
        ' No field of this recordset is read, so it only decides whether anything is written; with
        ' no rows, das is left untouched.
        RsAss.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RsAss.RecordCount = 0 Then RsAss.Close() : Exit Sub
        Dim tblES As New DataTable
        ' The new DataTable is replaced at once by the DataSet's table. If the name is missing,
        ' das.Tables gives Nothing and NewRow below would throw.
        tblES = das.Tables("ScheduleDEP")
        Dim rowES As DataRow

        Dim tblSSA As New DataTable
        tblSSA = das.Tables("SummaryFromDeprSch")
        Dim rowSSA As DataRow

        Dim tblPMS As New DataTable
        tblPMS = das.Tables("PlantMachinerySummary")
        Dim rowPMS As DataRow

        Dim tblBS As New DataTable
        tblBS = das.Tables("BuildingSummary")
        Dim rowBS As DataRow

        rowES = tblES.NewRow
        ' Val("922") gives the Double 922. The same value is set on the summary row, which is how
        ' the two rows are tied together.
        rowES!ScheduleDEP_Id = Val("922")
        ' The column name depends on the return form, for example ITRNO "ZALVERIX4" gives "ZALVERIX4_Id".
        rowES(ITRNO & "_Id") = Val("1")
        tblES.Rows.Add(rowES)

        ' Only the first record is read. It feeds both the summary row (fig_4 to fig_7) and the
        ' building row (fig_1, fig_2, fig_3, fig_8).
        RsBuildSum.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DOA' and slno=14", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsBuildSum.RecordCount > 0 Then
            rowSSA = tblSSA.NewRow
            ' Appending "" turns a DBNull field into an empty string, and Val of that is 0, so a
            ' null figure is stored as zero.
            rowSSA!FurnitureSummary = Val(RsBuildSum!fig_4.Value & "")
            rowSSA!IntangibleAssetSummary = Val(RsBuildSum!fig_5.Value & "")
            rowSSA!ShipsSummary = Val(RsBuildSum!fig_6.Value & "")
            rowSSA!TotalDepreciation = Val(RsBuildSum!fig_7.Value & "")
            rowSSA!SummaryFromDeprSch_Id = Val("923")
            rowSSA!ScheduleDEP_Id = Val("922")
            tblSSA.Rows.Add(rowSSA)

            ' This recordset is opened and closed only inside the DOA branch. Outside it, the code
            ' below only drops the reference.
            RsPlantSum.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DPM' and slno=14", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If RsPlantSum.RecordCount > 0 Then
                rowPMS = tblPMS.NewRow
                rowPMS!DeprBlockTot15Percent = Val(RsPlantSum!fig_1.Value & "")
                rowPMS!DeprBlockTot30Percent = Val(RsPlantSum!fig_2.Value & "")
                rowPMS!DeprBlockTot40Percent = Val(RsPlantSum!fig_3.Value & "")
                ' The year is the first four characters of GlYear. "2021-22" gives 2021, so the
                ' 45% column comes from fig_8. "2016-17" gives 2016, so the 50% to 100% columns
                ' come from fig_4 to fig_7. For 2018 and 2019 neither applies, and those columns
                ' keep their default.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then rowPMS!DeprBlockTot45Percent = Val(RsPlantSum!fig_8.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot50Percent = Val(RsPlantSum!fig_4.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot60Percent = Val(RsPlantSum!fig_5.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot80Percent = Val(RsPlantSum!fig_6.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot100Percent = Val(RsPlantSum!fig_7.Value & "")
                ' The total adds all eight figures whatever the year. For example, fig_1 = 100,
                ' fig_2 = 50 and the rest 0 give 150.
                rowPMS!TotPlntMach = Val(RsPlantSum!fig_1.Value & "") + Val(RsPlantSum!fig_2.Value & "") + Val(RsPlantSum!fig_3.Value & "") + Val(RsPlantSum!fig_4.Value & "") + Val(RsPlantSum!fig_5.Value & "") + Val(RsPlantSum!fig_6.Value & "") + Val(RsPlantSum!fig_7.Value & "") + Val(RsPlantSum!fig_8.Value & "")
                rowPMS!SummaryFromDeprSch_Id = Val("923")
                tblPMS.Rows.Add(rowPMS)
            End If
            RsPlantSum.Close()

            rowBS = tblBS.NewRow
            rowBS!DeprBlockTot5Percent = Val(RsBuildSum!fig_1.Value & "")
            rowBS!DeprBlockTot10Percent = Val(RsBuildSum!fig_2.Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then rowBS!DeprBlockTot40Percent = Val(RsBuildSum!fig_8.Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then rowBS!DeprBlockTot100Percent = Val(RsBuildSum!fig_3.Value & "")
            ' The total sums fig_1, fig_2, fig_3 and fig_8 whatever the year. fig_4 to fig_7 of
            ' this DOA row go to the summary row instead.
            rowBS!TotBuildng = Val(RsBuildSum!fig_1.Value & "") + Val(RsBuildSum!fig_2.Value & "") + Val(RsBuildSum!fig_3.Value & "") + Val(RsBuildSum!fig_8.Value & "")
            rowBS!SummaryFromDeprSch_Id = Val("923")
            tblBS.Rows.Add(rowBS)

        End If
        RsPlantSum = Nothing
        ' Any run that reaches here has opened RsBuildSum, because the only early exit comes
        ' before it is opened.
        RsBuildSum.Close()
        RsBuildSum = Nothing
        RsAss.Close()
        RsAss = Nothing
    End Sub

    ''' <summary>
    ''' Mirrors ScheduleDEP_Details but uses slno 16, header Id 924 and summary Id 9231.
    ''' </summary>
    Public Sub ScheduleDCG_Details(ByRef das As DataSet)
        Dim RsAss As New ADODB.Recordset
        RsAss.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsPlantSum As New ADODB.Recordset
        RsPlantSum.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim RsBuildSum As New ADODB.Recordset
        RsBuildSum.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsAss.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RsAss.RecordCount = 0 Then RsAss.Close() : Exit Sub
        Dim tblES As New DataTable
        tblES = das.Tables("ScheduleDCG")
        Dim rowES As DataRow

        Dim tblSSA As New DataTable
        ' Only for GlYear exactly "2007-08" does this write into the same tables as
        ' ScheduleDEP_Details. Other years use the CG tables, whose link column is
        ' SummaryFromDeprSchCG_Id, which is why the Id column is chosen the same way further down.
        If GlYear = "2007-08" Then tblSSA = das.Tables("SummaryFromDeprSch") Else tblSSA = das.Tables("SummaryFromDeprSchCG")
        Dim rowSSA As DataRow

        Dim tblPMS As New DataTable
        If GlYear = "2007-08" Then tblPMS = das.Tables("PlantMachinerySummary") Else tblPMS = das.Tables("PlantMachinerySummaryCG")
        Dim rowPMS As DataRow

        Dim tblBS As New DataTable
        If GlYear = "2007-08" Then tblBS = das.Tables("BuildingSummary") Else tblBS = das.Tables("BuildingSummaryCG")
        Dim rowBS As DataRow

        rowES = tblES.NewRow
        rowES!ScheduleDCG_Id = Val("924")
        rowES(ITRNO & "_Id") = Val("1")
        tblES.Rows.Add(rowES)

        RsBuildSum.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DOA' and slno=16", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsBuildSum.RecordCount > 0 Then
            rowSSA = tblSSA.NewRow
            rowSSA!FurnitureSummary = Val(RsBuildSum!fig_4.Value & "")
            rowSSA!IntangibleAssetSummary = Val(RsBuildSum!fig_5.Value & "")
            rowSSA!ShipsSummary = Val(RsBuildSum!fig_6.Value & "")
            rowSSA!TotalDepreciation = Val(RsBuildSum!fig_7.Value & "")
            ' The Id column must match the table picked for this row, or the assignment fails
            ' because the column does not exist.
            If GlYear = "2007-08" Then rowSSA!SummaryFromDeprSch_Id = Val("9231") Else rowSSA!SummaryFromDeprSchCG_Id = Val("9231")
            rowSSA!ScheduleDCG_Id = Val("924")
            tblSSA.Rows.Add(rowSSA)

            RsPlantSum.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='DPM' and slno=16", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If RsPlantSum.RecordCount > 0 Then
                rowPMS = tblPMS.NewRow
                rowPMS!DeprBlockTot15Percent = Val(RsPlantSum!fig_1.Value & "")
                rowPMS!DeprBlockTot30Percent = Val(RsPlantSum!fig_2.Value & "")
                rowPMS!DeprBlockTot40Percent = Val(RsPlantSum!fig_3.Value & "")
                ' Uses the same year cut-offs as the DEP method: from 2020 on fills the 45%
                ' column, and before 2018 fills the 50% to 100% columns.
                If Val(Mid(GlYear, 1, 4)) >= 2020 Then rowPMS!DeprBlockTot45Percent = Val(RsPlantSum!fig_8.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot50Percent = Val(RsPlantSum!fig_4.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot60Percent = Val(RsPlantSum!fig_5.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot80Percent = Val(RsPlantSum!fig_6.Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then rowPMS!DeprBlockTot100Percent = Val(RsPlantSum!fig_7.Value & "")
                rowPMS!TotPlntMach = Val(RsPlantSum!fig_1.Value & "") + Val(RsPlantSum!fig_2.Value & "") + Val(RsPlantSum!fig_3.Value & "") + Val(RsPlantSum!fig_4.Value & "") + Val(RsPlantSum!fig_5.Value & "") + Val(RsPlantSum!fig_6.Value & "") + Val(RsPlantSum!fig_7.Value & "") + Val(RsPlantSum!fig_8.Value & "")
                ' Reuses 9231, so this row links to the summary row added above.
                If GlYear = "2007-08" Then rowPMS!SummaryFromDeprSch_Id = Val("9231") Else rowPMS!SummaryFromDeprSchCG_Id = Val("9231")
                tblPMS.Rows.Add(rowPMS)
            End If
            RsPlantSum.Close()

            rowBS = tblBS.NewRow
            rowBS!DeprBlockTot5Percent = Val(RsBuildSum!fig_1.Value & "")
            rowBS!DeprBlockTot10Percent = Val(RsBuildSum!fig_2.Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then rowBS!DeprBlockTot40Percent = Val(RsBuildSum!fig_8.Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2018 Then rowBS!DeprBlockTot100Percent = Val(RsBuildSum!fig_3.Value & "")
            ' The total is independent of the year checks above, so it also counts fig_3 in years
            ' where the 100% column is left unset.
            rowBS!TotBuildng = Val(RsBuildSum!fig_1.Value & "") + Val(RsBuildSum!fig_2.Value & "") + Val(RsBuildSum!fig_3.Value & "") + Val(RsBuildSum!fig_8.Value & "")
            If GlYear = "2007-08" Then rowBS!SummaryFromDeprSch_Id = Val("9231") Else rowBS!SummaryFromDeprSchCG_Id = Val("9231")
            tblBS.Rows.Add(rowBS)

        End If
        ' RsPlantSum was already closed inside the branch, or was never opened, so here it is only
        ' released.
        RsPlantSum = Nothing
        RsBuildSum.Close()
        RsBuildSum = Nothing
        RsAss.Close()
        RsAss = Nothing
    End Sub
End Class

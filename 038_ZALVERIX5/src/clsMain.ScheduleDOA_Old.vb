' Fills the depreciation-schedule tables of a caller-supplied DataSet from the ret_fassets rows of
' the current Glcode, leaving out Machinery & Plant. A first query checks that such rows exist,
' and one ScheduleDOA row is added. Two loops then walk fixed rate sequences: 5, 10 and 100 for
' Buildings, and 10, 25 and 20 for every other description. For each rate that has rows, the code
' adds a category row, a rate row linked to it by fixed ids, and a DepreciationDetail row built
' from summed amounts. The DataSet must already hold every named table with the columns used, and
' con, Glcode and GlYear must be set before the call.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic
Partial Public Class clsMain


    ''' <summary>
    ''' das is filled in place and nothing is returned; the early exit below leaves it untouched.
    ''' </summary>
    Public Sub ScheduleDOA_DetailsOld(ByRef das As DataSet)

        Dim rsSched, rsSched1, rsZalverix5 As New ADODB.Recordset
        Dim dtSched, dtBuild, dtRate, dtFurn, dtInta, dtShip, dtDepr As DataTable
        Dim drSched, drBuild, drRate, drFurn, drInta, drShip, drDepr As DataRow
        ' Client-side cursors make RecordCount report the real row count, and the emptiness checks
        ' below rely on that.
        rsSched.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsSched1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsZalverix5.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' This query only tests whether rows exist: its fields are never read, and the recordset
        ' stays open until the end of the method.
        rsSched.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc<>'Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' When no non-machinery assets exist for this code, the method returns before adding any
        ' row, including the ScheduleDOA parent.
        If rsSched.RecordCount = 0 Then rsSched.Close() : Exit Sub

        dtSched = New DataTable
        ' Each dt variable ends up pointing at the DataSet's own table, so rows added through it
        ' appear in das directly.
        dtSched = das.Tables("ScheduleDOA")

        dtBuild = New DataTable
        dtBuild = das.Tables("Building")

        ' dtRate is assigned inside the loops, because the target rate table is chosen on each
        ' pass.
        dtRate = New DataTable

        dtFurn = New DataTable
        dtFurn = das.Tables("FurnitureFittings")

        dtInta = New DataTable
        dtInta = das.Tables("IntangibleAssets")

        dtShip = New DataTable
        dtShip = das.Tables("Ships")

        dtDepr = New DataTable
        dtDepr = das.Tables("DepreciationDetail")

        ' This single ScheduleDOA row is the parent of every category row, and its id 914 is
        ' repeated below as their ScheduleDOA_Id.
        drSched = dtSched.NewRow()
        drSched.Item("ScheduleDOA_Id") = Val("914")
        drSched.Item("ZALVERIX5_Id") = Val("1")
        dtSched.Rows.Add(drSched)

        ' depratep drives both the f_deprate filter and the choice of Rate table; this loop visits
        ' 5, then 10, then 100.
        Dim depratep As Double = 5
        ' Keeps the Building parent row to one, even when buildings exist at several rates.
        Dim BuildingAssetPresent As Boolean = False
        Do While True
            ' An aggregate query without GROUP BY returns one row even when nothing matches, with
            ' Null sums, so existence is tested on the second query instead.
            rsSched1.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(depratep) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Lists the matching asset rows; the f_block value of the first row decides the
            ' capital-gain branch below.
            rsZalverix5.Open("select f_block from ret_fassets where f_deprate=" & Val(depratep) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsZalverix5.RecordCount > 0 Then

                If Not BuildingAssetPresent Then
                    drBuild = dtBuild.NewRow()
                    drBuild.Item("Building_Id") = Val("915")
                    drBuild.Item("ScheduleDOA_Id") = Val("914")
                    dtBuild.Rows.Add(drBuild)
                    BuildingAssetPresent = True
                End If

                ' Each rate writes to its own table with a fixed id, and Building_Id 915 ties the
                ' rate row to the building row added above.
                Select Case Val(depratep)
                    Case 5
                        dtRate = das.Tables("Rate5")
                        drRate = dtRate.NewRow()
                        drRate.Item("Rate5_Id") = Val("916")
                    Case 10
                        dtRate = das.Tables("Rate10")
                        drRate = dtRate.NewRow()
                        drRate.Item("Rate10_Id") = Val("917")
                    Case 100
                        dtRate = das.Tables("Rate100")
                        drRate = dtRate.NewRow()
                        drRate.Item("Rate100_Id") = Val("999")
                End Select
                drRate.Item("Building_Id") = Val("915")
                dtRate.Rows.Add(drRate)

                drDepr = dtDepr.NewRow()
                ' Appending "" turns a Null sum into an empty string, which Val reads as 0.
                drDepr.Item("WDVFirstDay") = Val(rsSched1.Fields("opBal").Value & "")
                drDepr.Item("AdditionsGrThan180Days") = Val(rsSched1.Fields("pur1").Value & "")
                drDepr.Item("RealizationTotalPeriod") = Val(rsSched1.Fields("sales1").Value & "")
                ' The full-rate base is opBal plus pur1 minus sales1, floored at zero: opBal 1000,
                ' pur1 200 and sales1 1500 give -300, which is stored as 0.
                drDepr.Item("FullRateDeprAmt") = IIf(((Val(rsSched1.Fields("opbal").Value & "") + Val(rsSched1.Fields("pur1").Value & "")) - Val(rsSched1.Fields("sales1").Value & "")) < 0, 0, (Val(rsSched1.Fields("opbal").Value & "") + Val(rsSched1.Fields("pur1").Value & "")) - Val(rsSched1.Fields("sales1").Value & ""))
                drDepr.Item("AdditionsLessThan180Days") = Val(rsSched1.Fields("pur2").Value & "")
                drDepr.Item("RealizationPeriodDuringYear") = Val(rsSched1.Fields("sales2").Value & "")
                ' The half-rate base is pur2 minus sales2, floored at zero: pur2 300 and sales2
                ' 100 give 200.
                drDepr.Item("HalfRateDeprAmt") = IIf((Val(rsSched1.Fields("pur2").Value & "") - Val(rsSched1.Fields("sales2").Value & "")) < 0, 0, Val(rsSched1.Fields("pur2").Value & "") - Val(rsSched1.Fields("sales2").Value & ""))
                drDepr.Item("DepreciationAtFullRate") = Val(rsSched1.Fields("dep1").Value & "")
                drDepr.Item("DepreciationAtHalfRate") = Val(rsSched1.Fields("dep2").Value & "")
                drDepr.Item("AddlnDeprOnGT180DayAdditions") = Val(rsSched1.Fields("add1").Value & "")
                ' The first four characters of GlYear are read as a year. Before 2018 the add2 sum
                ' fills this column, and from 2018 the dep sum also fills
                ' NetAggregateDepreciation, so each row gets exactly one of the two.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then drDepr.Item("AddlnDeprDuringYearAdditions") = Val(rsSched1.Fields("add2").Value & "")
                drDepr.Item("TotalDepreciation") = Val(rsSched1.Fields("dep").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then drDepr.Item("NetAggregateDepreciation") = Val(rsSched1.Fields("dep").Value & "")
                drDepr.Item("ExpdrOnTrforSaleAsset") = Val(rsSched1.Fields("exps").Value & "")
                ' Capital gain is computed only when the first row's f_block is true and there
                ' were sales. For example, sales1 1500 plus sales2 0, minus opBal 1000, pur1 200,
                ' pur2 0 and exps 50, gives 250; the result can be negative.
                If rsZalverix5.Fields("f_block").Value = True And (Val(rsSched1.Fields("sales1").Value & "") + Val(rsSched1.Fields("sales2").Value & "") > 0) Then
                    drDepr.Item("CapGainUs50") = Val(rsSched1.Fields("sales1").Value & "") + Val(rsSched1.Fields("sales2").Value & "") - Val(rsSched1.Fields("opbal").Value & "") - Val(rsSched1.Fields("pur1").Value & "") - Val(rsSched1.Fields("pur2").Value & "") - Val(rsSched1.Fields("exps").Value & "")
                Else
                    drDepr.Item("CapGainUs50") = Val("0")
                End If
                drDepr.Item("WDVLastDay") = Val(rsSched1.Fields("clbal").Value & "")
                ' The detail row carries the same rate id as the rate row, which places it under
                ' that rate.
                Select Case Val(depratep)
                    Case 5
                        drDepr.Item("Rate5_Id") = Val("916")
                    Case 10
                        drDepr.Item("Rate10_Id") = Val("917")
                    Case 100
                        drDepr.Item("Rate100_Id") = Val("999")
                End Select
                dtDepr.Rows.Add(drDepr)
            End If
            ' Both recordsets are closed on every pass, because an ADO recordset cannot be
            ' reopened while it is still open.
            rsZalverix5.Close()
            rsSched1.Close()
            ' Moves 5 to 10 to 100 and leaves the loop after 100, so each building rate is queried
            ' once.
            Select Case depratep
                Case 5
                    depratep = 10
                Case 10
                    depratep = 100
                Case 100
                    Exit Do
            End Select
        Loop

        ' This second pass covers every description except Buildings and Machinery & Plant,
        ' visiting 10, 25 and 20 in that order; each rate maps to its own category table.
        depratep = 10
        Do While True
            rsSched1.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(depratep) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            rsZalverix5.Open("select f_block from ret_fassets where f_deprate=" & Val(depratep) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsZalverix5.RecordCount > 0 Then
                ' The detail row is created before the Select because each case sets its own rate
                ' id on it.
                drDepr = dtDepr.NewRow()
                ' Each case adds a new category row. Since each rate is visited only once, each
                ' category gets at most one row per call.
                Select Case Val(depratep)
                    Case 10
                        drFurn = dtFurn.NewRow()
                        drFurn.Item("FurnitureFittings_Id") = Val("917")
                        drFurn.Item("ScheduleDOA_Id") = Val("914")
                        dtFurn.Rows.Add(drFurn)
                        dtRate = das.Tables("Rate10")
                        drRate = dtRate.NewRow()
                        drRate.Item("FurnitureFittings_Id") = Val("917")
                        drRate.Item("Rate10_Id") = Val("916")
                        drDepr.Item("Rate10_Id") = Val("916")
                    Case 25
                        drInta = dtInta.NewRow()
                        drInta.Item("IntangibleAssets_Id") = Val("918")
                        drInta.Item("ScheduleDOA_Id") = Val("914")
                        dtInta.Rows.Add(drInta)
                        dtRate = das.Tables("Rate25")
                        drRate = dtRate.NewRow()
                        drRate.Item("IntangibleAssets_Id") = Val("918")
                        drRate.Item("Rate25_Id") = Val("916")
                        drDepr.Item("Rate25_Id") = Val("916")
                    Case 20
                        drShip = dtShip.NewRow()
                        drShip.Item("Ships_Id") = Val("920")
                        drShip.Item("ScheduleDOA_Id") = Val("914")
                        dtShip.Rows.Add(drShip)
                        dtRate = das.Tables("Rate20")
                        drRate = dtRate.NewRow()
                        drRate.Item("Ships_Id") = Val("920")
                        drRate.Item("Rate20_Id") = Val("916")
                        drDepr.Item("Rate20_Id") = Val("916")
                End Select
                ' drRate comes from whichever case ran; depratep only holds 10, 25 or 20 here, so
                ' a case always matches.
                dtRate.Rows.Add(drRate)
                drDepr.Item("WDVFirstDay") = Val(rsSched1.Fields("opBal").Value & "")
                drDepr.Item("AdditionsGrThan180Days") = Val(rsSched1.Fields("pur1").Value & "")
                drDepr.Item("RealizationTotalPeriod") = Val(rsSched1.Fields("sales1").Value & "")
                drDepr.Item("FullRateDeprAmt") = IIf(((Val(rsSched1.Fields("opbal").Value & "") + Val(rsSched1.Fields("pur1").Value & "")) - Val(rsSched1.Fields("sales1").Value & "")) < 0, 0, (Val(rsSched1.Fields("opbal").Value & "") + Val(rsSched1.Fields("pur1").Value & "")) - Val(rsSched1.Fields("sales1").Value & ""))
                drDepr.Item("AdditionsLessThan180Days") = Val(rsSched1.Fields("pur2").Value & "")
                drDepr.Item("RealizationPeriodDuringYear") = Val(rsSched1.Fields("sales2").Value & "")
                drDepr.Item("HalfRateDeprAmt") = IIf((Val(rsSched1.Fields("pur2").Value & "") - Val(rsSched1.Fields("sales2").Value & "")) < 0, 0, Val(rsSched1.Fields("pur2").Value & "") - Val(rsSched1.Fields("sales2").Value & ""))
                drDepr.Item("DepreciationAtFullRate") = Val(rsSched1.Fields("dep1").Value & "")
                drDepr.Item("DepreciationAtHalfRate") = Val(rsSched1.Fields("dep2").Value & "")
                drDepr.Item("AddlnDeprOnGT180DayAdditions") = Val(rsSched1.Fields("add1").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2018 Then drDepr.Item("AddlnDeprDuringYearAdditions") = Val(rsSched1.Fields("add2").Value & "")
                drDepr.Item("TotalDepreciation") = Val(rsSched1.Fields("dep").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then drDepr.Item("NetAggregateDepreciation") = Val(rsSched1.Fields("dep").Value & "")
                drDepr.Item("ExpdrOnTrforSaleAsset") = Val(rsSched1.Fields("exps").Value & "")
                ' Uses the same capital-gain rule as the building loop, driven by the first
                ' matching row's f_block.
                If rsZalverix5.Fields("f_block").Value = True And (Val(rsSched1.Fields("sales1").Value & "") + Val(rsSched1.Fields("sales2").Value & "") > 0) Then
                    drDepr.Item("CapGainUs50") = Val(rsSched1.Fields("sales1").Value & "") + Val(rsSched1.Fields("sales2").Value & "") - Val(rsSched1.Fields("opbal").Value & "") - Val(rsSched1.Fields("pur1").Value & "") - Val(rsSched1.Fields("pur2").Value & "") - Val(rsSched1.Fields("exps").Value & "")
                Else
                    drDepr.Item("CapGainUs50") = Val("0")
                End If
                drDepr.Item("WDVLastDay") = Val(rsSched1.Fields("clbal").Value & "")
                dtDepr.Rows.Add(drDepr)
            End If
            rsZalverix5.Close()
            rsSched1.Close()
            ' Moves 10 to 25 to 20 and leaves the loop after 20.
            Select Case depratep
                Case 10
                    depratep = 25
                Case 25
                    depratep = 20
                Case 20
                    Exit Do
            End Select
        Loop
        ' The existence-check recordset is closed and released only here, after both loops have
        ' finished.
        rsSched.Close()
        rsSched = Nothing
    End Sub


End Class

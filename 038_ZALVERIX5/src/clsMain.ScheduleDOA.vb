' Builds a depreciation schedule inside the passed DataSet from the fixed-asset rows in
' ret_fassets for the current Glcode, leaving out 'Machinery & Plant'. A first loop handles
' Buildings at rates 5, 10, 40 and 100, and a second loop handles the remaining assets at rates
' 10, 25 and 20. For each rate that has rows, it adds a rate row and a DepreciationDetail row
' filled from summed amounts. Rows are linked through fixed id values. The code relies on the
' class members con, Glcode and GlYear being set before the call.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' Changes the DataSet's existing tables in place; nothing is returned, and the called code
    ''' expects every named table and column to be present in das.
    ''' </summary>
    Public Sub ScheduleDOA_Details(ByRef das As DataSet)
        Dim dt As DataTable
        Dim dr As DataRow
        Dim DTable5 As DataTable
        Dim DRow5 As DataRow
        Dim dtbuilding As DataTable
        Dim drbuilding As DataRow
        Dim dtfurniture As DataTable
        Dim drfurniture As DataRow
        Dim dtintagible As DataTable
        Dim drintagible As DataRow
        Dim dtships As DataTable
        Dim drships As DataRow

        ' Client-side cursors give a real RecordCount, which the existence tests below depend on.
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsop As ADODB.Recordset
        rsop = New ADODB.Recordset
        rsop.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsblock As ADODB.Recordset
        rsblock = New ADODB.Recordset
        rsblock.CursorLocation = CursorLocationEnum.adUseClient
        ' Checks whether any non-machinery row exists; if none does, the method returns before
        ' adding even the ScheduleDOA row.
        rs.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc<>'Machinery & Plant'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then
            rs.Close()
            rs = Nothing
            Exit Sub
        End If
        Dim dttemp As DataTable
        Dim drtemp As DataRow
        ' Each New DataTable here is replaced at once by the DataSet's own table, so rows added
        ' later land in das itself.
        dttemp = New DataTable
        dttemp = das.Tables("ScheduleDOA")
        dtbuilding = New DataTable
        dtbuilding = das.Tables("Building")
        DTable5 = New DataTable

        dtfurniture = New DataTable
        dtfurniture = das.Tables("FurnitureFittings")
        dtintagible = New DataTable
        dtintagible = das.Tables("IntangibleAssets")
        dtships = New DataTable
        dtships = das.Tables("Ships")


        dt = New DataTable
        dt = das.Tables("DepreciationDetail")
        ' Adds one ScheduleDOA row per call; the Building, FurnitureFittings, IntangibleAssets and
        ' Ships rows point back to it through id 914.
        drtemp = dttemp.NewRow
        drtemp.Item("ScheduleDOA_Id") = Val("914")
        drtemp.Item("ZALVERIX5_Id") = Val("1")
        dttemp.Rows.Add(drtemp)
        Dim dtol As Double
        Dim totcolomn As Double
        Dim bBuild As Boolean
        Dim Tempdol As Double
        ' Each rate is visited once: 5, 10, 40, then 100. The Select at the loop's end exits after
        ' 100 has been processed.
        dtol = 5
        bBuild = False
        Do
            ' Without GROUP BY, a SUM query returns one row even when nothing matches, with NULL
            ' sums. That is why existence is judged by rsblock instead.
            rsop.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(dtol) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rsblock.Open("select f_block from ret_fassets where f_deprate=" & Val(dtol) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsblock.RecordCount > 0 Then

                ' bBuild keeps the Building parent row to one, even when several rates have data.
                If bBuild = False Then
                    drbuilding = dtbuilding.NewRow
                    drbuilding.Item("Building_Id") = 915
                    drbuilding.Item("ScheduleDOA_Id") = Val("914")
                    dtbuilding.Rows.Add(drbuilding)
                    bBuild = True
                End If
                Tempdol = Val(dtol)
                ' Chooses the child table and id for the current rate; since dtol only takes the
                ' four listed values, one branch always runs and DRow5 is fresh.
                If Tempdol = 5 Then
                    DTable5 = das.Tables("Rate5")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("Rate5_Id") = Val("916")
                ElseIf Tempdol = 10 Then
                    DTable5 = das.Tables("Rate10")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("Rate10_Id") = Val("917")
                ElseIf Tempdol = 40 Then
                    DTable5 = das.Tables("Rate40")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("Rate40_Id") = Val("918")
                ElseIf Tempdol = 100 Then
                    DTable5 = das.Tables("Rate100")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("Rate100_Id") = Val("999")
                End If

                DRow5.Item("Building_Id") = 915
                DTable5.Rows.Add(DRow5)
                dr = dt.NewRow()
                ' Appending "" turns a NULL sum into an empty string, which Val reads as 0, so
                ' missing amounts become zero.
                dr.Item("WDVFirstDay") = Val(rsop.Fields("opBal").Value & "")
                dr.Item("AdditionsGrThan180Days") = Val(rsop.Fields("pur1").Value & "")
                dr.Item("RealizationTotalPeriod") = Val(rsop.Fields("sales1").Value & "")
                ' Full-rate base is opening balance plus early additions minus early sales,
                ' floored at zero; e.g. 100000 + 20000 − 150000 = −30000 gives 0.
                dr.Item("FullRateDeprAmt") = IIf((Val((rsop.Fields("opbal").Value & "")) + Val(rsop.Fields("pur1").Value & "") - Val(rsop.Fields("sales1").Value & "")) < 0, 0, (Val((rsop.Fields("opbal").Value & "")) + Val(rsop.Fields("pur1").Value & "") - Val(rsop.Fields("sales1").Value & "")))
                dr.Item("AdditionsLessThan180Days") = Val(rsop.Fields("pur2").Value & "")
                dr.Item("RealizationPeriodDuringYear") = Val(rsop.Fields("sales2").Value & "")
                ' Half-rate base is later additions minus later sales, floored at zero; e.g. 5000
                ' − 8000 gives 0, while 9000 − 4000 gives 5000.
                dr.Item("HalfRateDeprAmt") = IIf((Val(rsop.Fields("pur2").Value & "") - Val(rsop.Fields("sales2").Value & "")) < 0, 0, (Val(rsop.Fields("pur2").Value & "") - Val(rsop.Fields("sales2").Value & "")))
                dr.Item("DepreciationAtFullRate") = Val(rsop.Fields("dep1").Value & "")
                dr.Item("DepreciationAtHalfRate") = Val(rsop.Fields("dep2").Value & "")
                dr.Item("AddlnDeprOnGT180DayAdditions") = Val(rsop.Fields("add1").Value & "")
                ' The year is the number parsed from GlYear's first four characters; for years up
                ' to 2016 this column is left unset.
                If Val(Mid(GlYear, 1, 4)) > 2016 Then
                    dr.Item("AddlnDeprOnLessThan180DayAdditions") = Val(rsop.Fields("add2").Value & "")
                End If
                dr.Item("TotalDepreciation") = Val(rsop.Fields("dep").Value & "")
                ' From 2018 on, the same total is also written as the net aggregate figure.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    dr.Item("NetAggregateDepreciation") = Val(rsop.Fields("dep").Value & "")
                End If

                dr.Item("ExpdrOnTrforSaleAsset") = Val(rsop.Fields("exps").Value & "")
                ' Only the first f_block value returned is tested, and And evaluates both sides. A
                ' gain is computed when that flag is true and total sales exceed zero. Example:
                ' 60000 + 10000 − 40000 − 10000 − 5000 − 2000 = 13000, and a negative result is
                ' kept.
                If ((rsblock.Fields("f_block").Value = True) And (Val(rsop.Fields("sales1").Value & "") + Val(rsop.Fields("sales2").Value & "") > 0)) Then
                    dr.Item("CapGainUs50") = Val(rsop.Fields("sales1").Value & "") + Val(rsop.Fields("sales2").Value & "") - Val(rsop.Fields("opbal").Value & "") - Val(rsop.Fields("pur1").Value & "") - Val(rsop.Fields("pur2").Value & "") - Val(rsop.Fields("exps").Value & "")
                Else
                    dr.Item("CapGainUs50") = Val("0")
                End If
                dr.Item("WDVLastDay") = Val(rsop.Fields("clbal").Value & "")
                ' Sets the same rate id on the detail row so that it joins to the rate row added
                ' above.
                Tempdol = Val(dtol)
                If Tempdol = 5 Then
                    dr.Item("Rate5_Id") = Val("916")
                ElseIf Tempdol = 10 Then
                    dr.Item("Rate10_Id") = Val("917")
                ElseIf Tempdol = 40 Then
                    dr.Item("Rate40_Id") = Val("918")
                ElseIf Tempdol = 100 Then
                    dr.Item("Rate100_Id") = Val("999")
                End If
                dt.Rows.Add(dr)
            End If
            ' Both recordsets are reused on the next pass, so they must be closed before being
            ' opened again.
            rsblock.Close()
            rsop.Close()
            Select Case dtol
                Case 5
                    dtol = 10
                Case 10
                    dtol = 40
                Case 40
                    dtol = 100
                Case Else
                    Exit Do
            End Select
        Loop
        ' The second pass visits 10, then 25, then 20, and exits after 20.
        dtol = 10
        Do
            ' Same sums as the building pass, but over every description except Buildings and
            ' Machinery & Plant.
            rsop.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(dtol) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rsblock.Open("select f_block from ret_fassets where f_deprate=" & Val(dtol) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsblock.RecordCount > 0 Then
                ' The detail row is created first, so each branch can set its rate id on it
                ' directly.
                dr = dt.NewRow()
                totcolomn = Val(dtol & "")
                ' Each rate here adds its own parent row. Because each rate is visited once, at
                ' most one FurnitureFittings, IntangibleAssets and Ships row is added per call.
                If totcolomn = 10 Then
                    drfurniture = dtfurniture.NewRow()
                    drfurniture.Item("FurnitureFittings_Id") = Val("917")
                    drfurniture.Item("ScheduleDOA_Id") = Val("914")
                    dtfurniture.Rows.Add(drfurniture)
                    DTable5 = das.Tables("Rate10")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("FurnitureFittings_Id") = Val("917")
                    ' The Rate10 id set here is 916, not the 917 used for the building Rate10 row,
                    ' so the two kinds of Rate10 rows carry different ids.
                    DRow5.Item("Rate10_Id") = Val("916")
                    dr.Item("Rate10_Id") = Val("916")
                ElseIf totcolomn = 25 Then
                    drintagible = dtintagible.NewRow()
                    drintagible.Item("IntangibleAssets_Id") = Val("918")
                    drintagible.Item("ScheduleDOA_Id") = Val("914")
                    dtintagible.Rows.Add(drintagible)
                    DTable5 = das.Tables("Rate25")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("IntangibleAssets_Id") = Val("918")
                    DRow5.Item("Rate25_Id") = Val("9161")
                    dr.Item("Rate25_Id") = Val("9161")
                ElseIf totcolomn = 20 Then
                    drships = dtships.NewRow()
                    drships.Item("Ships_Id") = Val("920")
                    drships.Item("ScheduleDOA_Id") = Val("914")
                    dtships.Rows.Add(drships)
                    DTable5 = das.Tables("Rate20")
                    DRow5 = DTable5.NewRow
                    DRow5.Item("Ships_Id") = Val("920")
                    DRow5.Item("Rate20_Id") = Val("9162")
                    dr.Item("Rate20_Id") = Val("9162")
                End If


                ' Every rate this loop reaches matches one branch, so DRow5 is always the row just
                ' built.
                DTable5.Rows.Add(DRow5)
                dr.Item("WDVFirstDay") = Val(rsop.Fields("opBal").Value & "")
                dr.Item("AdditionsGrThan180Days") = Val(rsop.Fields("pur1").Value & "")
                dr.Item("RealizationTotalPeriod") = Val(rsop.Fields("sales1").Value & "")
                dr.Item("FullRateDeprAmt") = IIf((Val((rsop.Fields("opbal").Value & "")) + Val(rsop.Fields("pur1").Value & "") - Val(rsop.Fields("sales1").Value & "")) < 0, 0, (Val((rsop.Fields("opbal").Value & "")) + Val(rsop.Fields("pur1").Value & "") - Val(rsop.Fields("sales1").Value & "")))
                dr.Item("AdditionsLessThan180Days") = Val(rsop.Fields("pur2").Value & "")
                dr.Item("RealizationPeriodDuringYear") = Val(rsop.Fields("sales2").Value & "")
                dr.Item("HalfRateDeprAmt") = IIf((Val(rsop.Fields("pur2").Value & "") - Val(rsop.Fields("sales2").Value & "")) < 0, 0, (Val(rsop.Fields("pur2").Value & "") - Val(rsop.Fields("sales2").Value & "")))

                dr.Item("DepreciationAtFullRate") = Val(rsop.Fields("dep1").Value & "")
                dr.Item("DepreciationAtHalfRate") = Val(rsop.Fields("dep2").Value & "")
                dr.Item("AddlnDeprOnGT180DayAdditions") = Val(rsop.Fields("add1").Value & "")

                ' Here the add2 sum goes to AddlnDeprDuringYearAdditions, and only for years
                ' before 2018. The building pass instead fills a different column, from 2017 on.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    dr.Item("AddlnDeprDuringYearAdditions") = Val(rsop.Fields("add2").Value & "")
                End If


                dr.Item("TotalDepreciation") = Val(rsop.Fields("dep").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    dr.Item("NetAggregateDepreciation") = Val(rsop.Fields("dep").Value & "")
                End If
                ' Same gain rule as the building pass, using the first f_block value of this
                ' rate's non-building rows.
                If ((rsblock.Fields("f_block").Value = True) And (Val(rsop.Fields("sales1").Value & "") + Val(rsop.Fields("sales2").Value & "") > 0)) Then
                    dr.Item("CapGainUs50") = Val(rsop.Fields("sales1").Value & "") + Val(rsop.Fields("sales2").Value & "") - Val(rsop.Fields("opbal").Value & "") - Val(rsop.Fields("pur1").Value & "") - Val(rsop.Fields("pur2").Value & "") - Val(rsop.Fields("exps").Value & "")
                Else
                    dr.Item("CapGainUs50") = Val("0")
                End If
                dr.Item("WDVLastDay") = Val(rsop.Fields("clbal").Value & "")
                ' The detail row carries only a rate id, not a parent id; it reaches its parent
                ' through the rate row.
                dt.Rows.Add(dr)


            End If
            rsblock.Close()
            rsop.Close()
            Select Case dtol
                Case 10
                    dtol = 25
                Case 25
                    dtol = 20
                Case Else
                    Exit Do
            End Select
        Loop
        ' Only rs is released here; rsop and rsblock were closed inside the loops.
        rs.Close()
        rs = Nothing
    End Sub
End Class

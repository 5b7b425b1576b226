' Builds a Plant and Machinery depreciation schedule into a caller's DataSet from the ret_fassets
' rows whose code matches Glcode. ScheduleDPM_Details first checks that any such rows exist, then
' adds one ScheduleDPM row and one PlantMachinery row linked by fixed IDs. It then walks a fixed
' ladder of depreciation rates, summing each rate's columns in one query and reading its f_block
' flag in another. Each rate that has rows gets a rate-table row and a DepreciationDetail row,
' both tied back to the PlantMachinery row. The DataSet must already hold all these tables, and
' Glcode, GlYear and con must be set before the call.
Partial Public Class clsMain
    ''' <summary>
    ''' das is filled in place, so rows added here stay in the caller's tables; nothing is cleared
    ''' first, and calling twice adds duplicate rows.
    ''' </summary>
    Public Sub ScheduleDPM_Details(ByRef das As DataSet)
        Dim rsmain As New ADODB.Recordset
        Dim rsmainOpBal As New ADODB.Recordset
        Dim rsmainrate As New ADODB.Recordset
        ' Client-side cursors make RecordCount return the real row count, which the checks below
        ' depend on.
        rsmain.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsmainOpBal.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsmainrate.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsmain.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows the method returns before touching das, so no schedule tables get
        ' rows.
        If rsmain.RecordCount = 0 Then
            rsmain.Close()
            Exit Sub
        Else

            Dim dtScheduleDPM As New DataTable
            dtScheduleDPM = das.Tables("ScheduleDPM")
            Dim dtPlantMachinery As New DataTable
            dtPlantMachinery = das.Tables("PlantMachinery")
            Dim dtRate As New DataTable
            Dim dtDepreciationDetail As New DataTable
            dtDepreciationDetail = das.Tables("DepreciationDetail")
            Dim drScheduleDPM As DataRow
            Dim drPlantMachinery As DataRow
            Dim intDeprRate As Double
            Dim drRate As DataRow
            ' ScheduleDPM_Id 905 is written again into the PlantMachinery row, and
            ' PlantMachinery_Id 906 into each rate row, which links the tables as parent and
            ' child.
            drScheduleDPM = dtScheduleDPM.NewRow
            drScheduleDPM("ScheduleDPM_Id") = Val("905")
            drScheduleDPM("ZALVERIX5_Id") = Val("1")
            dtScheduleDPM.Rows.Add(drScheduleDPM)

            drPlantMachinery = dtPlantMachinery.NewRow
            drPlantMachinery("PlantMachinery_Id") = Val("906")
            drPlantMachinery("ScheduleDPM_Id") = Val("905")
            dtPlantMachinery.Rows.Add(drPlantMachinery)
            ' The loop starts at 15, and the Select at the bottom steps it through 30, 40, 45, 50,
            ' 60, 80 and 100, eight passes in all.
            intDeprRate = 15
            Do
                ' Each SUM covers every matching asset at the current rate; with no rows the sums
                ' come back Null, which the Val(... & "") pattern below turns into 0.
                rsmainOpBal.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(intDeprRate) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rsmainrate.Open("select f_block from ret_fassets where f_deprate=" & Val(intDeprRate) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' The f_block query decides whether this rate is reported, so a rate with no
                ' assets gets no rate row and no detail row.
                If rsmainrate.RecordCount > 0 Then
                    ' Every value the ladder can reach has a case here, so drRate and dtRate
                    ' always point to the rate table for the current rate before the shared lines
                    ' below.
                    Select Case Val(intDeprRate)
                        Case 15
                            dtRate = das.Tables("Rate15")
                            drRate = dtRate.NewRow
                            drRate("Rate15_Id") = Val("907")
                        Case 30
                            dtRate = das.Tables("Rate30")
                            drRate = dtRate.NewRow
                            drRate("Rate30_Id") = Val("908")
                        Case 40
                            dtRate = das.Tables("Rate40")
                            drRate = dtRate.NewRow
                            drRate("Rate40_Id") = Val("909")
                        Case 45
                            dtRate = das.Tables("Rate45")
                            drRate = dtRate.NewRow
                            drRate("Rate45_Id") = Val("914")
                        Case 50
                            dtRate = das.Tables("Rate50")
                            drRate = dtRate.NewRow
                            drRate("Rate50_Id") = Val("910")
                        Case 60
                            dtRate = das.Tables("Rate60")
                            drRate = dtRate.NewRow
                            drRate("Rate60_Id") = Val("911")
                        Case 80
                            dtRate = das.Tables("Rate80")
                            drRate = dtRate.NewRow
                            drRate("Rate80_Id") = Val("912")
                        Case 100
                            dtRate = das.Tables("Rate100")
                            drRate = dtRate.NewRow
                            drRate("Rate100_Id") = Val("913")
                    End Select
                    drRate("PlantMachinery_Id") = Val("906")
                    dtRate.Rows.Add(drRate)
                    Dim drDepreciationDetail As DataRow
                    drDepreciationDetail = dtDepreciationDetail.NewRow
                    drDepreciationDetail("WDVFirstDay") = Val(rsmainOpBal.Fields("opBal").Value & "")
                    drDepreciationDetail("AdditionsGrThan180Days") = Val(rsmainOpBal.Fields("pur1").Value & "")
                    drDepreciationDetail("RealizationTotalPeriod") = Val(rsmainOpBal.Fields("sales1").Value & "")
                    ' Opening balance plus additions in pur1 minus sales1, floored at 0. For
                    ' example, 100000 + 20000 - 150000 gives -30000, so 0 is stored.
                    drDepreciationDetail("FullRateDeprAmt") = IIf(Val(rsmainOpBal.Fields("opbal").Value & "") + Val(rsmainOpBal.Fields("pur1").Value & "") - Val(rsmainOpBal.Fields("sales1").Value & "") < 0, 0, Val(rsmainOpBal.Fields("opbal").Value & "") + Val(rsmainOpBal.Fields("pur1").Value & "") - Val(rsmainOpBal.Fields("sales1").Value & ""))
                    drDepreciationDetail("AdditionsLessThan180Days") = Val(rsmainOpBal.Fields("pur2").Value & "")
                    drDepreciationDetail("RealizationPeriodDuringYear") = Val(rsmainOpBal.Fields("sales2").Value & "")
                    ' Same floor at 0 applied to pur2 minus sales2, so sales above additions never
                    ' give a negative half-rate base.
                    drDepreciationDetail("HalfRateDeprAmt") = IIf(Val(rsmainOpBal.Fields("pur2").Value & "") - Val(rsmainOpBal.Fields("sales2").Value & "") < 0, 0, Val(rsmainOpBal.Fields("pur2").Value & "") - Val(rsmainOpBal.Fields("sales2").Value & ""))
                    drDepreciationDetail("DepreciationAtFullRate") = Val(rsmainOpBal.Fields("dep1").Value & "")
                    drDepreciationDetail("DepreciationAtHalfRate") = Val(rsmainOpBal.Fields("dep2").Value & "")
                    drDepreciationDetail("AddlnDeprOnGT180DayAdditions") = Val(rsmainOpBal.Fields("add1").Value & "")
                    drDepreciationDetail("AddlnDeprDuringYearAdditions") = Val(rsmainOpBal.Fields("add2").Value & "")
                    drDepreciationDetail("TotalDepreciation") = Val(rsmainOpBal.Fields("dep").Value & "")
                    ' The first four characters of GlYear are read as a number.
                    ' NetAggregateDepreciation is filled only from the threshold year on and is
                    ' left unset otherwise.
                    If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                        drDepreciationDetail("NetAggregateDepreciation") = Val(rsmainOpBal.Fields("dep").Value & "")
                    End If
                    drDepreciationDetail("ExpdrOnTrforSaleAsset") = Val(rsmainOpBal.Fields("exps").Value & "")

                    ' f_block is read from the first row of the rate query only. A gain is
                    ' computed just when that flag is True and total sales exceed 0.
                    If rsmainrate.Fields("f_block").Value = True And Val(rsmainOpBal.Fields("sales1").Value & "") + Val(rsmainOpBal.Fields("sales2").Value & "") > 0 Then
                        ' Total sales minus opening balance, both additions and exps. For example,
                        ' sales 150000 + 10000, opbal 100000, pur1 20000, pur2 5000 and exps 2000
                        ' give 33000. The result may be negative.
                        drDepreciationDetail("CapGainUs50") = Val(rsmainOpBal.Fields("sales1").Value & "") + Val(rsmainOpBal.Fields("sales2").Value & "") - Val(rsmainOpBal.Fields("opbal").Value & "") - Val(rsmainOpBal.Fields("pur1").Value & "") - Val(rsmainOpBal.Fields("pur2").Value & "") - Val(rsmainOpBal.Fields("exps").Value & "")
                    Else
                        drDepreciationDetail("CapGainUs50") = Val("0")
                    End If
                    drDepreciationDetail("WDVLastDay") = Val(rsmainOpBal.Fields("clbal").Value & "")
                    ' The detail row takes the same fixed ID as the rate row added above, so each
                    ' detail row joins to its own rate table.
                    Select Case Val(intDeprRate)
                        Case 15
                            drDepreciationDetail("Rate15_Id") = Val("907")
                        Case 30
                            drDepreciationDetail("Rate30_Id") = Val("908")
                        Case 40
                            drDepreciationDetail("Rate40_Id") = Val("909")
                        Case 45
                            drDepreciationDetail("Rate45_Id") = Val("914")
                        Case 50
                            drDepreciationDetail("Rate50_Id") = Val("910")
                        Case 60
                            drDepreciationDetail("Rate60_Id") = Val("911")
                        Case 80
                            drDepreciationDetail("Rate80_Id") = Val("912")
                        Case 100
                            drDepreciationDetail("Rate100_Id") = Val("913")
                    End Select
                    dtDepreciationDetail.Rows.Add(drDepreciationDetail)
                End If
                ' Both recordsets are closed on every pass, whether or not the rate had rows, so
                ' the same objects can be reopened for the next rate.
                rsmainrate.Close()
                rsmainOpBal.Close()
                Select Case intDeprRate
                    Case 15
                        intDeprRate = 30
                    Case 30
                        intDeprRate = 40
                    Case 40
                        intDeprRate = 45
                    Case 45
                        intDeprRate = 50
                    Case 50
                        intDeprRate = 60
                    Case 60
                        intDeprRate = 80
                    Case 80
                        intDeprRate = 100
                    ' After 100 there is no next rate, so the loop ends here. This is the only
                    ' exit from the Do loop.
                    Case Else
                        Exit Do
                End Select
            Loop
            rsmain.Close()
            rsmain = Nothing
        End If
    End Sub
End Class

' Builds the depreciation schedule inside the passed DataSet from the ret_fassets rows for the
' current Glcode. It adds one ScheduleDOA parent row. It then makes two passes over fixed
' depreciation rates: Buildings at 5, 10, 40 and 100, and every other description except Machinery
' & Plant at 10, 25 and 20. For each rate that has asset rows, it sums the ledger columns into one
' DepreciationDetail row and adds a category row and a rate row, all joined by hard-coded ids. It
' reads con, Glcode, GlYear and ITRNO, which the method does not declare.
Partial Public Class clsMain

    ''' <summary>
    ''' das must already hold the tables named below, with the columns written here, because rows
    ''' are only appended to them. If a table name is absent, Tables() returns Nothing and the first
    ''' NewRow on it throws.
    ''' </summary>
    Sub ScheduleDOA_Details(ByRef das As DataSet)
        Dim rsDep, rsmn, rsblock As New ADODB.Recordset
        rsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsmn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsblock.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' This probe query only checks, through RecordCount, whether the code has any
        ' non-Machinery assets. The client cursor set above is what makes RecordCount a real
        ' count.
        rsDep.Open("select * from ret_fassets where code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc<>'Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no qualifying assets the method leaves das unchanged, not even the ScheduleDOA row
        ' is added.
        If (rsDep.RecordCount = 0) Then
            rsDep.Close()
            Exit Sub
        End If
        Dim dtscd, dtBlock, dtFurniture, dtAssets, dtShips, dtdep As DataTable
        Dim drscd, drblcok, drFurniture, drAssets, drShips, dr As DataRow
        dtscd = New DataTable()
        ' The New DataTable is discarded at once, so rows added below go into the DataSet's own
        ' table.
        dtscd = das.Tables("ScheduleDOA")

        'block of building

        dtBlock = New DataTable()
        dtBlock = das.Tables("Building")

        Dim dtAssetRate As New DataTable
        Dim drAssetRate As DataRow = Nothing

        'Furniture and fittings

        dtFurniture = New DataTable
        dtFurniture = das.Tables("FurnitureFittings")

        'Intangible assets

        dtAssets = New DataTable
        dtAssets = das.Tables("IntangibleAssets")

        'Ships

        dtShips = New DataTable
        dtShips = das.Tables("Ships")

        'Depreciation details

        dtdep = New DataTable
        dtdep = das.Tables("DepreciationDetail")

        'Create a new row
        drscd = dtscd.NewRow()

        ' 914 is the key that the Building, FurnitureFittings, IntangibleAssets and Ships rows all
        ' repeat as ScheduleDOA_Id.
        drscd("ScheduleDOA_Id") = Val("914")
        ' The link column's name is built at run time from ITRNO, so ITRNO must match a column in
        ' ScheduleDOA.
        drscd(ITRNO & "_Id") = Val("1")

        ' Add the row to the table
        dtscd.Rows.Add(drscd)

        ' dbl holds the current rate, starting at 5. flg makes sure only one Building row is added
        ' however many building rates have data.
        Dim dbl As Double = 5
        Dim flg As Boolean = False

        Do
            ' A SUM over zero rows still returns one row of NULLs. That is why existence is tested
            ' with rsblock, and why every read below appends "" so Val turns Null into 0.
            rsmn.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(dbl) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con,
            ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            ' Only the first returned row's f_block is read later, so a mix of flags within one
            ' rate follows that row.
            rsblock.Open("select f_block from ret_fassets where f_deprate=" & Val(dbl) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='Buildings'", con,
      ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If (rsblock.RecordCount > 0) Then

                If flg = False Then
                    drblcok = dtBlock.NewRow()

                    drblcok("Building_Id") = 915
                    drblcok("ScheduleDOA_Id") = Val("914")

                    ' Add the row to the table
                    dtBlock.Rows.Add(drblcok)
                    flg = True
                End If

                ' Each building rate maps to its own RateN table and fixed id, with 100 using 999.
                ' Any other value would leave drAssetRate from an earlier pass, but the loop only
                ' produces these four.
                Select Case Val(dbl)
                    'buildings


                    Case 5
                        dtAssetRate = das.Tables("Rate5")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("Rate5_Id") = Val("916")

                    Case 10

                        dtAssetRate = das.Tables("Rate10")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("Rate10_Id") = Val("917")

                    Case 40
                        dtAssetRate = das.Tables("Rate40")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("Rate40_Id") = Val("918")

                    Case 100
                        dtAssetRate = das.Tables("Rate100")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("Rate100_Id") = Val("999")

                End Select

                ' Every building rate row points to the single Building row 915 created above.
                drAssetRate("Building_Id") = 915


                ' Add the row to the table
                dtAssetRate.Rows.Add(drAssetRate)
                'buildings

                dr = dtdep.NewRow()
                dr("WDVFirstDay") = Val(rsmn.Fields("opBal").Value & "")
                dr("AdditionsGrThan180Days") = Val(rsmn.Fields("pur1").Value & "")
                dr("RealizationTotalPeriod") = Val(rsmn.Fields("sales1").Value & "")
                ' Full-rate base is opbal + pur1 - sales1, floored at zero. For example, 1000 +
                ' 200 - 300 gives 900, while 1000 + 200 - 1500 gives 0.
                dr("FullRateDeprAmt") = IIf(Val(rsmn.Fields("opbal").Value & "") + Val(rsmn.Fields("pur1").Value & "") - Val(rsmn.Fields("sales1").Value & "") < 0, 0, Val(rsmn.Fields("opbal").Value & "") + Val(rsmn.Fields("pur1").Value & "") - Val(rsmn.Fields("sales1").Value & ""))
                dr("AdditionsLessThan180Days") = Val(rsmn.Fields("pur2").Value & "")
                dr("RealizationPeriodLessThan180days") = Val(rsmn.Fields("sales2").Value & "")
                ' Half-rate base is pur2 - sales2, floored at zero. For example, 50 - 80 gives 0.
                dr("HalfRateDeprAmt") = IIf(Val(rsmn.Fields("pur2").Value & "") - Val(rsmn.Fields("sales2").Value & "") < 0, 0, Val(rsmn.Fields("pur2").Value & "") - Val(rsmn.Fields("sales2").Value & ""))
                dr("DepreciationAtFullRate") = Val(rsmn.Fields("dep1").Value & "")
                dr("DepreciationAtHalfRate") = Val(rsmn.Fields("dep2").Value & "")
                dr("AddlnDeprOnGT180DayAdditions") = Val(rsmn.Fields("add1").Value & "")
                dr("AddlnDeprOnLessThan180DayAdditions") = Val(rsmn.Fields("add2").Value & "")
                dr("TotalDepreciation") = Val(rsmn.Fields("dep").Value & "")
                ' The year is taken from GlYear's first four characters. Before 2018 this column
                ' is not set on the row.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr("NetAggregateDepreciation") = Val(rsmn.Fields("dep").Value & "")
                dr("ExpdrOnTrforSaleAsset") = Val(rsmn.Fields("exps").Value & "")
                ' A gain is computed only when the first row is flagged f_block and total sales
                ' are positive. For example, sales 800 + 400 minus opbal 700, pur1 200, pur2 100
                ' and exps 50 gives 150. The result can be negative.
                If rsblock.Fields("f_block").Value = True And (Val(rsmn.Fields("sales1").Value & "") + Val(rsmn.Fields("sales2").Value & "") > 0) Then
                    dr("CapGainUs50") = Val(rsmn.Fields("sales1").Value & "") + Val(rsmn.Fields("sales2").Value & "") - Val(rsmn.Fields("opbal").Value & "") - Val(rsmn.Fields("pur1").Value & "") - Val(rsmn.Fields("pur2").Value & "") - Val(rsmn.Fields("exps").Value & "")

                Else
                    dr("CapGainUs50") = Val("0")
                End If

                dr("WDVLastDay") = Val(rsmn.Fields("clbal").Value & "")


                ' This uses the same id as the rate row added above, which ties the detail row to
                ' its rate.
                Select Case Val(dbl)

                    Case 5
                        dr("Rate5_Id") = Val("916")
                    Case 10
                        dr("Rate10_Id") = Val("917")

                    Case 40
                        dr("Rate40_Id") = Val("918")
                    Case 100
                        dr("Rate100_Id") = Val("999")
                End Select

                dtdep.Rows.Add(dr)

            End If
            ' Both recordsets are closed every pass, so the same objects can be reopened for the
            ' next rate.
            rsblock.Close()
            rsmn.Close()


            ' Rates advance 5, 10, 40, 100. After 100 the Case Else leaves the loop.
            Select Case dbl

                Case 5
                    dbl = 10
                Case 10
                    dbl = 40
                Case 40
                    dbl = 100
                Case Else
                    Exit Do
            End Select

        Loop

        ' The second pass covers the other asset groups and starts again at 10.
        dbl = 10
        Do
            ' All descriptions other than Buildings and Machinery & Plant are pooled per rate, so
            ' 10 here sums every such group at that rate together.
            rsmn.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(dbl) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con,
            ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            rsblock.Open("select f_block from ret_fassets where f_deprate=" & Val(dbl) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (ret_fassets.desc<>'Buildings' and ret_fassets.desc<>'Machinery & Plant')", con,
       ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If (rsblock.RecordCount > 0) Then

                ' The detail row is created first so each Case can set its rate link column before
                ' the shared fields are filled.
                dr = dtdep.NewRow()

                ' Each rate selects a category: 10 adds FurnitureFittings, 25 adds
                ' IntangibleAssets and 20 adds Ships, each with its own fixed id.
                Select Case Val(dbl & "")
                    Case 10
                        drFurniture = dtFurniture.NewRow()

                        drFurniture("FurnitureFittings_Id") = Val("917")
                        drFurniture("ScheduleDOA_Id") = Val("914")

                        ' Add the row to the table
                        dtFurniture.Rows.Add(drFurniture)

                        ' Rate10 is the same table the building pass used. This row links to
                        ' FurnitureFittings instead of Building.
                        dtAssetRate = das.Tables("Rate10")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("FurnitureFittings_Id") = Val("917")
                        drAssetRate("Rate10_Id") = Val("916")

                        dr("Rate10_Id") = Val("916")
                    Case 25
                        drAssets = dtAssets.NewRow()

                        drAssets("IntangibleAssets_Id") = Val("918")
                        drAssets("ScheduleDOA_Id") = Val("914")

                        ' Add the row to the table
                        dtAssets.Rows.Add(drAssets)

                        dtAssetRate = das.Tables("Rate25")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("IntangibleAssets_Id") = Val("918")
                        drAssetRate("Rate25_Id") = Val("9161")

                        dr("Rate25_Id") = Val("9161")


                    Case 20

                        drShips = dtShips.NewRow()

                        drShips("Ships_Id") = Val("920")
                        drShips("ScheduleDOA_Id") = Val("914")

                        ' Add the row to the table
                        dtShips.Rows.Add(drShips)

                        dtAssetRate = das.Tables("Rate20")

                        drAssetRate = dtAssetRate.NewRow
                        drAssetRate("Ships_Id") = Val("920")
                        drAssetRate("Rate20_Id") = Val("9162")

                        dr("Rate20_Id") = Val("9162")


                End Select

                ' Only 10, 25 and 20 reach this point, so one of the Cases has always just created
                ' drAssetRate.
                dtAssetRate.Rows.Add(drAssetRate)

                dr("WDVFirstDay") = Val(rsmn.Fields("opBal").Value & "")
                dr("AdditionsGrThan180Days") = Val(rsmn.Fields("pur1").Value & "")
                dr("RealizationTotalPeriod") = Val(rsmn.Fields("sales1").Value & "")
                dr("FullRateDeprAmt") = IIf(Val(rsmn.Fields("opbal").Value & "") + Val(rsmn.Fields("pur1").Value & "") - Val(rsmn.Fields("sales1").Value & "") < 0, 0, Val(rsmn.Fields("opbal").Value & "") + Val(rsmn.Fields("pur1").Value & "") - Val(rsmn.Fields("sales1").Value & ""))
                dr("AdditionsLessThan180Days") = Val(rsmn.Fields("pur2").Value & "")
                dr("RealizationPeriodLessThan180days") = Val(rsmn.Fields("sales2").Value & "")
                dr("HalfRateDeprAmt") = IIf(Val(rsmn.Fields("pur2").Value & "") - Val(rsmn.Fields("sales2").Value & "") < 0, 0, Val(rsmn.Fields("pur2").Value & "") - Val(rsmn.Fields("sales2").Value & ""))
                dr("DepreciationAtFullRate") = Val(rsmn.Fields("dep1").Value & "")
                dr("DepreciationAtHalfRate") = Val(rsmn.Fields("dep2").Value & "")
                dr("AddlnDeprOnGT180DayAdditions") = Val(rsmn.Fields("add1").Value & "")
                dr("AddlnDeprOnLessThan180DayAdditions") = Val(rsmn.Fields("add2").Value & "")
                dr("TotalDepreciation") = Val(rsmn.Fields("dep").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr("NetAggregateDepreciation") = Val(rsmn.Fields("dep").Value & "")
                dr("ExpdrOnTrforSaleAsset") = Val(rsmn.Fields("exps").Value & "")
                ' The same capital-gain rule as in the building pass applies, using the first
                ' row's f_block.
                If rsblock.Fields("f_block").Value = True And (Val(rsmn.Fields("sales1").Value & "") + Val(rsmn.Fields("sales2").Value & "") > 0) Then
                    dr("CapGainUs50") = Val(rsmn.Fields("sales1").Value & "") + Val(rsmn.Fields("sales2").Value & "") - Val(rsmn.Fields("opbal").Value & "") - Val(rsmn.Fields("pur1").Value & "") - Val(rsmn.Fields("pur2").Value & "") - Val(rsmn.Fields("exps").Value & "")

                Else
                    dr("CapGainUs50") = Val("0")
                End If
                dr("WDVLastDay") = Val(rsmn.Fields("clbal").Value & "")

                dtdep.Rows.Add(dr)

            End If
            rsblock.Close()
            rsmn.Close()


            ' Rates advance 10, 25, 20. After 20 the Case Else ends the loop.
            Select Case dbl

                Case 10
                    dbl = 25
                Case 25
                    dbl = 20
                Case Else
                    Exit Do
            End Select

        Loop

        ' rsDep stays open for the whole method and is released only here, on the path past the
        ' early exit.
        rsDep.Close()
        rsDep = Nothing




    End Sub



End Class

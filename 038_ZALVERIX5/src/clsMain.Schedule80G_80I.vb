' Builds the donation and profit-linked deduction schedules by reading rows from ret_dep1 for the
' current Glcode and writing them into named tables of the caller's DataSet. Schedule80G_Details
' writes one parent row of totals, then one section total and one row per donee for each of the
' three d_type groups. Parent and child rows are joined by fixed or counter-generated id columns
' rather than DataRelation objects. The three 80-I routines copy one record's figures into their
' tables and exit early when GlYear starts with 2014 or later. Each method relies on the shared
' con connection and on Glcode and GlYear being set first.
Partial Public Class clsMain
    Public Sub Schedule80G_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow
        Dim DataTableDoneeDetail, DataTableDon100Percent As DataTable
        Dim mDataRowDoneeDetail, mDataRowDon100Percent As DataRow

        Dim DataTableDon50PercentNoApprReqd As DataTable
        Dim mDataRowDon50PercentNoApprReqd As DataRow

        Dim DataTableDon50PercentApprReqd As DataTable
        Dim mDataRowDon50PercentApprReqd As DataRow

        Dim DataTableDoneeWithPan As DataTable
        Dim mDataRowDoneeWithPan As DataRow

        Dim DataTableAddressDetail As DataTable

        Dim RsDep As ADODB.Recordset
        Dim RsDep_Sch80 As ADODB.Recordset


        ' Seeds for generated ids. DoneeDetailCtr numbers 80GA donee rows, DoneeWithPanCtr numbers
        ' 80GB rows in the same DoneeDetail table, and AddrCtr numbers 80GC rows in the separate
        ' DoneeWithPan table.
        Dim DoneeDetailCtr As Double = 948
        Dim DoneeWithPanCtr As Double = 950
        Dim AddrCtr As Double = 951
        Dim DataTableSchedule80G As DataTable
        DataTableSchedule80G = New DataTable
        ' Each table must already exist in das under this exact name with the columns used below.
        ' DataTableCollection returns Nothing for an unknown name, so the first NewRow on that
        ' table would then throw.
        DataTableSchedule80G = das.Tables("Schedule80G")

        DataTableDon100Percent = New DataTable
        DataTableDon100Percent = das.Tables("Don100Percent")

        DataTableDoneeDetail = New DataTable
        DataTableDoneeDetail = das.Tables("DoneeDetail")

        DataTableDon50PercentNoApprReqd = New DataTable
        DataTableDon50PercentNoApprReqd = das.Tables("Don50PercentNoApprReqd")

        DataTableDon50PercentApprReqd = New DataTable
        DataTableDon50PercentApprReqd = das.Tables("Don50PercentApprReqd")

        DataTableDoneeWithPan = New DataTable
        DataTableDoneeWithPan = das.Tables("DoneeWithPan")

        DataTableAddressDetail = New DataTable
        DataTableAddressDetail = das.Tables("AddressDetail")


        ' One accumulator is reused for the grand total and then for each section total, so it is
        ' reset to 0 before each section's sum.
        Dim TotDonInterest As Double = 0


        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep_Sch80 = New ADODB.Recordset
        RsDep_Sch80.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code stays inside the SQL literal. The fig_1
        ' <> '0' filter is a text comparison, so values such as '0.00' still come back; the Val
        ' checks further down filter those out.
        RsDep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' All three detail sections sit inside this check. If the code has no 80GA, 80GB or 80GC
        ' row, no Schedule80G tables get any rows at all.
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            Do While Not RsDep.EOF
                ' Concatenating with "" turns a null field into an empty string, so Val yields 0
                ' instead of failing. Val also reads only the leading numeric part, so "150abc"
                ' adds 150.
                TotDonInterest = TotDonInterest + Val(RsDep.Fields("fig_1").Value & "")
                RsDep.MoveNext()
            Loop
            ' Parent row for the whole schedule. Its Schedule80G_Id of 946 is repeated in each
            ' section-total row below so those rows point back to it.
            mDataRow = DataTableSchedule80G.NewRow()
            mDataRow("TotalDonationsUs80G") = Val(TotDonInterest)
            mDataRow("Schedule80G_Id") = Val("946")
            mDataRow("ZALVERIX5_Id") = Val("1")
            DataTableSchedule80G.Rows.Add(mDataRow)

            ' Reads only the 80GA rows. If there are none, nothing in this block runs and no
            ' Don100Percent row is written.
            RsDep_Sch80.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsDep_Sch80.RecordCount > 0 Then
                TotDonInterest = 0
                RsDep_Sch80.MoveFirst()
                Do While Not RsDep_Sch80.EOF
                    TotDonInterest = TotDonInterest + Val(RsDep_Sch80.Fields("fig_1").Value & "")
                    RsDep_Sch80.MoveNext()
                Loop
                ' Section-total row. Its Don100Percent_Id of 947 is stamped on each 80GA
                ' DoneeDetail row below.
                mDataRow = DataTableDon100Percent.NewRow()
                mDataRow("TotDon100Percent") = Val(TotDonInterest)
                mDataRow("Don100Percent_Id") = Val("947")
                mDataRow("Schedule80G_Id") = Val("946")
                DataTableDon100Percent.Rows.Add(mDataRow)

                ' Second pass over the same client-side recordset. The first pass only summed
                ' amounts, so the cursor must be rewound before donee rows are written.
                RsDep_Sch80.MoveFirst()
                Do While Not RsDep_Sch80.EOF
                    ' Skips rows whose text passed the query filter but whose value is 0, so
                    ' neither a donee row nor an address row is written for them.
                    If Val(RsDep_Sch80.Fields("fig_1").Value & "") <> 0 Then
                        mDataRowDoneeDetail = DataTableDoneeDetail.NewRow()

                        mDataRowDoneeDetail("DoneeName") = Trim(RsDep_Sch80.Fields("name").Value & "")

                        mDataRowDoneeDetail("DonationAmt") = Val(RsDep_Sch80.Fields("fig_1").Value & "")
                        ' The donee row and its address row share this id. AddressDetail rows find
                        ' their donee through the DoneeDetail_Id column, so both must get the same
                        ' counter value before it is incremented.
                        mDataRowDoneeDetail("DoneeDetail_Id") = Val(DoneeDetailCtr)
                        mDataRowDoneeDetail("Don100Percent_Id") = Val("947")
                        DataTableDoneeDetail.Rows.Add(mDataRowDoneeDetail)

                        mDataRow = DataTableAddressDetail.NewRow()

                        mDataRow("AddrDetail") = RsDep_Sch80.Fields("add").Value & ""
                        mDataRow("CityOrTownOrDistrict") = RsDep_Sch80.Fields("city").Value & ""

                        mDataRow("StateCode") = GetStateCode(CStr(RsDep_Sch80.Fields("state").Value & ""))


                        mDataRow("PinCode") = Val(RsDep_Sch80.Fields("pin").Value & "")
                        mDataRow("DoneeDetail_Id") = Val(DoneeDetailCtr)
                        DataTableAddressDetail.Rows.Add(mDataRow)

                        ' Incremented only when a row is written. For example, three 80GA donees
                        ' use ids 948, 949 and 950, and the counter ends at 951.
                        DoneeDetailCtr = DoneeDetailCtr + 1

                    End If
                    RsDep_Sch80.MoveNext()
                Loop

            End If
            ' Closed even when no rows were found, because the same Recordset object is reopened
            ' with the next query and Open fails on an open recordset.
            RsDep_Sch80.Close()

            RsDep_Sch80.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsDep_Sch80.RecordCount > 0 Then
                TotDonInterest = 0
                RsDep_Sch80.MoveFirst()
                Do While Not RsDep_Sch80.EOF
                    TotDonInterest = TotDonInterest + Val(RsDep_Sch80.Fields("fig_1").Value & "")
                    RsDep_Sch80.MoveNext()
                Loop
                mDataRow = DataTableDon50PercentNoApprReqd.NewRow()
                mDataRow("TotDon50PercentNoApprReqd") = Val(TotDonInterest)
                mDataRow("Don50PercentNoApprReqd_Id") = Val("949")
                mDataRow("Schedule80G_Id") = Val("946")
                DataTableDon50PercentNoApprReqd.Rows.Add(mDataRow)

                RsDep_Sch80.MoveFirst()
                ' Set to False before the loop and True once any 80GB donee row is written. After
                ' the loop it shows whether this section produced donee rows.
                FLG_NO_50 = False
                ' Keeps 80GB ids above the 80GA ones in the shared DoneeDetail table. With three
                ' 80GA donees, DoneeDetailCtr is 951, which exceeds 950, so 80GB starts at 951.
                ' With one 80GA donee it is 949, so 80GB starts at 950.
                If DoneeDetailCtr > DoneeWithPanCtr Then DoneeWithPanCtr = DoneeDetailCtr
                Do While Not RsDep_Sch80.EOF
                    If Val(RsDep_Sch80.Fields("fig_1").Value & "") <> 0 Then
                        FLG_NO_50 = True
                        mDataRowDoneeDetail = DataTableDoneeDetail.NewRow()

                        mDataRowDoneeDetail("DoneeName") = Trim(RsDep_Sch80.Fields("name").Value & "")

                        mDataRowDoneeDetail("DonationAmt") = Val(RsDep_Sch80.Fields("fig_1").Value & "")
                        mDataRowDoneeDetail("DoneeDetail_Id") = Val(DoneeWithPanCtr)
                        ' 80GB donees link to their section through Don50PercentNoApprReqd_Id
                        ' rather than Don100Percent_Id. That column is the only thing that tells
                        ' them apart from 80GA donees in the same table.
                        mDataRowDoneeDetail("Don50PercentNoApprReqd_Id") = Val("949")
                        DataTableDoneeDetail.Rows.Add(mDataRowDoneeDetail)

                        mDataRow = DataTableAddressDetail.NewRow()

                        mDataRow("AddrDetail") = RsDep_Sch80.Fields("add").Value & ""
                        mDataRow("CityOrTownOrDistrict") = RsDep_Sch80.Fields("city").Value & ""
                        mDataRow("StateCode") = GetStateCode(CStr(RsDep_Sch80.Fields("state").Value & ""))

                        mDataRow("PinCode") = Val(RsDep_Sch80.Fields("pin").Value & "")
                        mDataRow("DoneeDetail_Id") = Val(DoneeWithPanCtr)
                        DataTableAddressDetail.Rows.Add(mDataRow)

                        DoneeWithPanCtr = DoneeWithPanCtr + 1
                    End If
                    RsDep_Sch80.MoveNext()
                Loop

            End If
            RsDep_Sch80.Close()


            ' Third section. These donees go to DoneeWithPan instead of DoneeDetail, and their
            ' addresses are linked through the DoneeWithPan_Id column.
            RsDep_Sch80.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsDep_Sch80.RecordCount > 0 Then
                TotDonInterest = 0
                RsDep_Sch80.MoveFirst()
                Do While Not RsDep_Sch80.EOF
                    TotDonInterest = TotDonInterest + Val(RsDep_Sch80.Fields("fig_1").Value & "")
                    RsDep_Sch80.MoveNext()
                Loop
                mDataRow = DataTableDon50PercentApprReqd.NewRow()
                mDataRow("TotDon50PercentApprReqd") = Val(TotDonInterest)
                mDataRow("Don50PercentApprReqd_Id") = Val("949")
                mDataRow("Schedule80G_Id") = Val("946")
                DataTableDon50PercentApprReqd.Rows.Add(mDataRow)


                RsDep_Sch80.MoveFirst()
                ' Same pattern as FLG_NO_50: it ends True only if at least one 80GC row with a
                ' non-zero amount was written.
                FLG_50 = False
                Do While Not RsDep_Sch80.EOF
                    If Val(RsDep_Sch80.Fields("fig_1").Value & "") <> 0 Then
                        FLG_50 = True

                        mDataRowDoneeWithPan = DataTableDoneeWithPan.NewRow()

                        mDataRowDoneeWithPan("DoneeWithPanName") = ((RsDep_Sch80.Fields("name").Value & ""))
                        ' The PAN is taken from the grp column of ret_dep1 as stored, and the name
                        ' is not trimmed here, unlike the DoneeDetail sections.
                        mDataRowDoneeWithPan("DoneePAN") = ((RsDep_Sch80.Fields("grp").Value & ""))
                        mDataRowDoneeWithPan("DonationAmt") = Val(RsDep_Sch80.Fields("fig_1").Value & "")
                        ' AddrCtr starts at 951, so these ids can match DoneeDetail ids. They sit
                        ' in a different AddressDetail column, DoneeWithPan_Id, so the two id
                        ' ranges do not collide in the links.
                        mDataRowDoneeWithPan("DoneeWithPan_Id") = Val(AddrCtr)
                        mDataRowDoneeWithPan("Don50PercentApprReqd_Id") = Val("949")
                        DataTableDoneeWithPan.Rows.Add(mDataRowDoneeWithPan)

                        mDataRow = DataTableAddressDetail.NewRow()
                        mDataRow("AddrDetail") = RsDep_Sch80.Fields("add").Value & ""
                        mDataRow("CityOrTownOrDistrict") = RsDep_Sch80.Fields("city").Value & ""

                        mDataRow("StateCode") = GetStateCode(CStr(RsDep_Sch80.Fields("state").Value & ""))
                        mDataRow("PinCode") = Val(RsDep_Sch80.Fields("pin").Value & "")
                        mDataRow("DoneeWithPan_Id") = Val(AddrCtr)
                        DataTableAddressDetail.Rows.Add(mDataRow)
                        AddrCtr = AddrCtr + 1
                    End If
                    RsDep_Sch80.MoveNext()
                Loop
            End If
            RsDep_Sch80.Close()
        End If
        ' Opened before the outer check, so it is closed whether or not any donation rows were
        ' found.
        RsDep.Close()
        RsDep = Nothing

    End Sub

    Public Sub Schedule80_IA_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow

        ' Mid takes the first four characters of GlYear. For "2013-14" Val gives 2013 and the
        ' method continues; for "2014-15" it exits before touching das, so Schedule80_IA stays
        ' empty.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IA As DataTable
        DataTableSchedule80_IA = New DataTable
        DataTableSchedule80_IA = das.Tables("Schedule80_IA")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Only the first matching record is used. Any further 80IA rows for the same code are
        ' ignored.
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            mDataRow = DataTableSchedule80_IA.NewRow()

            ' Inside this method the year is always below 2014 because of the early exit, so the
            ' five sub-section figures are always copied.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                mDataRow("DeductProfUs80_IA_4_i") = Val(RsDep.Fields("fig_1").Value & "")
                mDataRow("DeductProfUs80_IA_4_ii") = Val(RsDep.Fields("fig_2").Value & "")
                mDataRow("DeductProfUs80_IA_4_iii") = Val(RsDep.Fields("fig_3").Value & "")
                mDataRow("DeductProfUs80_IA_4_iv") = Val(RsDep.Fields("fig_4").Value & "")
                mDataRow("DeductProfUs80_IA_4_v") = Val(RsDep.Fields("fig_5").Value & "")


            End If
            ' The total is read from fig_6 as stored, not computed from fig_1 through fig_5, so it
            ' can differ from their sum if the stored data does.
            mDataRow("TotSchedule80_IA") = Val(RsDep.Fields("fig_6").Value & "")
            mDataRow("ZALVERIX5_Id") = Val("1")
            DataTableSchedule80_IA.Rows.Add(mDataRow)
        End If
        RsDep.Close()
        RsDep = Nothing

    End Sub

    Public Sub Schedule80_IB_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow

        ' Same four-character year gate as the 80-IA routine: 2014 or later leaves Schedule80_IB
        ' empty.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IB As DataTable
        DataTableSchedule80_IB = New DataTable
        DataTableSchedule80_IB = das.Tables("Schedule80_IB")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' A missing record leaves the table with no rows. When several records match, only the
        ' first is used.
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            mDataRow = DataTableSchedule80_IB.NewRow()
            ' The twelve deduction columns map in order to Fig_1 through Fig_12. The last
            ' sub-section and the total are read from the add and city columns of the same record.
            mDataRow("DeductSSIUs80_IB_3") = Val(RsDep.Fields("Fig_1").Value & "")
            mDataRow("DeductJKLocUs80_IB_4") = Val(RsDep.Fields("Fig_2").Value & "")
            mDataRow("DeductBackStatesUs80_IB_4") = Val(RsDep.Fields("Fig_3").Value & "")
            mDataRow("DeductBackDisttUs80_IB_5") = Val(RsDep.Fields("Fig_4").Value & "")
            mDataRow("DeductMultiplexUs80_IB_7A") = Val(RsDep.Fields("Fig_5").Value & "")
            mDataRow("DeductConvCentUs80_IB_7B") = Val(RsDep.Fields("Fig_6").Value & "")
            mDataRow("DeductScientificResUs80_IB_8A") = Val(RsDep.Fields("Fig_7").Value & "")
            mDataRow("DeductMinOilUs80_IB_9") = Val(RsDep.Fields("Fig_8").Value & "")
            mDataRow("DeductHousUs80_IB_10") = Val(RsDep.Fields("Fig_9").Value & "")
            mDataRow("DeductColdChainUs80_IB_11") = Val(RsDep.Fields("Fig_10").Value & "")
            mDataRow("DeductFruitVegUs80_IB_11A") = Val(RsDep.Fields("Fig_11").Value & "")
            mDataRow("DeductFoodGrainUs80_IB_11A") = Val(RsDep.Fields("Fig_12").Value & "")
            mDataRow("DeductRurHospUs80_IB_11B") = Val(RsDep.Fields("add").Value & "")
            mDataRow("TotSchedule80_IB") = Val(RsDep.Fields("city").Value & "")
            mDataRow("ZALVERIX5_Id") = Val("1")
            DataTableSchedule80_IB.Rows.Add(mDataRow)
        End If
        RsDep.Close()
        RsDep = Nothing
    End Sub

    Public Sub Schedule80_IC_Details(ByRef das As DataSet)
        Dim DataTableDeductInNorthEast As DataTable
        Dim mDataRowDeductInNorthEast As DataRow
        Dim mDataRow As DataRow
        ' The year check comes before any table lookup, so from 2014 on neither Schedule80_IC nor
        ' DeductInNorthEast is touched.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IC As DataTable
        DataTableSchedule80_IC = New DataTable
        DataTableSchedule80_IC = das.Tables("Schedule80_IC")

        DataTableDeductInNorthEast = New DataTable
        DataTableDeductInNorthEast = das.Tables("DeductInNorthEast")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IC'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            ' One ret_Dep1 record feeds two rows: Fig_1 to Fig_3 and Fig_12 go here, and Fig_4 to
            ' Fig_11 go to DeductInNorthEast.
            mDataRow = DataTableSchedule80_IC.NewRow()
            mDataRow("DeductInSikkim") = Val(RsDep.Fields("Fig_1").Value & "")
            mDataRow("DeductInHimachalP") = Val(RsDep.Fields("Fig_2").Value & "")
            mDataRow("DeductInUttaranchal") = Val(RsDep.Fields("Fig_3").Value & "")
            mDataRow("TotSchedule80_IC") = Val(RsDep.Fields("Fig_12").Value & "")
            ' The fixed id 952 is written to both rows and is the only link between this schedule
            ' row and its north-east breakdown row.
            mDataRow("Schedule80_IC_Id") = Val("952")
            mDataRow("ZALVERIX5_Id") = Val("1")
            DataTableSchedule80_IC.Rows.Add(mDataRow)

            mDataRowDeductInNorthEast = DataTableDeductInNorthEast.NewRow()
            mDataRowDeductInNorthEast("Assam") = Val(RsDep.Fields("Fig_4").Value & "")
            mDataRowDeductInNorthEast("ArunachalPradesh") = Val(RsDep.Fields("Fig_5").Value & "")
            mDataRowDeductInNorthEast("Manipur") = Val(RsDep.Fields("Fig_6").Value & "")
            mDataRowDeductInNorthEast("Mizoram") = Val(RsDep.Fields("Fig_7").Value & "")
            mDataRowDeductInNorthEast("Meghalaya") = Val(RsDep.Fields("Fig_8").Value & "")
            mDataRowDeductInNorthEast("Nagaland") = Val(RsDep.Fields("Fig_9").Value & "")
            mDataRowDeductInNorthEast("Tripura") = Val(RsDep.Fields("Fig_10").Value & "")
            ' The north-east total is copied from Fig_11, not summed from the seven state columns
            ' above it.
            mDataRowDeductInNorthEast("TotDeductInNorthEast") = Val(RsDep.Fields("Fig_11").Value & "")
            mDataRowDeductInNorthEast("Schedule80_IC_Id") = Val("952")
            DataTableDeductInNorthEast.Rows.Add(mDataRowDeductInNorthEast)
        End If
        RsDep.Close()
        RsDep = Nothing
    End Sub

End Class

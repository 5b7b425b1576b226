' Builds the donation schedule rows of the supplied DataSet from the ret_dep1 records whose code
' matches Glcode and whose d_type is 80GA, 80GB, 80GC or 80GD. One summary row goes into
' Schedule80G, and one group row goes into the group table for each d_type that has records. For
' every record with a non-zero amount it also adds one DoneeWithPan row and one AddressDetail row.
' Rows are linked by numeric id columns: group rows point to Schedule80G_Id 946, and donee rows
' point to their group's fixed id. Each address shares its donee's DoneewithPAN_Id.
Imports ADODB
Imports System.Data.OleDb
Imports System.Math

Partial Public Class clsMain

    ''' <summary>
    ''' Fills the tables in das, which must already hold the Schedule80G, Don100Percent,
    ''' Don50PercentNoApprReqd, Don100PercentApprReqd, Don50PercentApprReqd, DoneeWithPan and
    ''' AddressDetail tables with the columns written below. If no matching ret_dep1 record exists,
    ''' nothing is added.
    ''' </summary>
    Public Sub Schedule80G_Details(ByRef das As DataSet)

        ' Each counter is the first DoneewithPAN_Id for one d_type group and rises by one per
        ' donee. The ids stay distinct across groups only while the groups stay small enough: 80GA
        ' can take 1002 donees (948 to 1949) before reaching 1950, and 80GB and 80GC can take 1001
        ' each.
        Dim DoneeSrno As Double = 948
        Dim DoneeSrnoOtherMode As Double = 1950
        Dim DoneeSrnoOtherModeNew As Double = 2951
        Dim DoneeSrnoOtherModeNew1 As Double = 3952

        ' The New tables are replaced at once by the DataSet's own tables, so rows added below
        ' land in das itself.
        Dim dt80G As New DataTable
        dt80G = das.Tables("Schedule80G")
        Dim dr80G As DataRow
        Dim Don100Percent As New DataTable
        Don100Percent = das.Tables("Don100Percent")
        Dim Don100PercentRow As DataRow
        Dim Don50PercentNoApprReqd As New DataTable
        Don50PercentNoApprReqd = das.Tables("Don50PercentNoApprReqd")
        Dim Don50PercentNoApprReqdRow As DataRow
        Dim Don100PercentApprReqd As New DataTable
        Don100PercentApprReqd = das.Tables("Don100PercentApprReqd")
        Dim Don100PercentApprReqdRow As DataRow
        Dim Don50PercentApprReqd As New DataTable
        Don50PercentApprReqd = das.Tables("Don50PercentApprReqd")
        Dim Don50PercentApprReqdRow As DataRow
        Dim DoneeWithPan As New DataTable
        DoneeWithPan = das.Tables("DoneeWithPan")
        Dim DoneeWithPanRow As DataRow
        Dim AddressDetail As New DataTable
        AddressDetail = das.Tables("AddressDetail")
        Dim AddressDetailRow As DataRow
        ' These are running sums reused by every pass. Totdedoth holds total amount (fig_1) and
        ' TotEligible80G holds eligible amount (fig_2). flagval holds the amount of rows with
        ' non-zero fig_3 and funcval holds the amount of rows with zero fig_3.
        Dim Totdedoth As Double
        Dim TotEligible80G As Double
        Dim funcval As Double
        Dim flagval As Double

        Totdedoth = 0
        TotEligible80G = 0
        flagval = 0
        funcval = 0

        ' Doubling each single quote keeps the code value inside the quoted SQL literal of the
        ' queries below.
        Dim SafeCode As String = Replace(Trim(Glcode), "'", "''")

        Dim recset1 As New ADODB.Recordset
        Dim recset2 As New ADODB.Recordset
        ' A client-side cursor makes ADO report a real RecordCount, which the If tests below
        ' depend on.
        recset1.CursorLocation = CursorLocationEnum.adUseClient
        recset2.CursorLocation = CursorLocationEnum.adUseClient
        ' fig_1 is compared as text, so only values stored exactly as '0' are excluded. A value
        ' such as '0.00' still comes through and is dropped later by the Val check in the donee
        ' loops.
        recset1.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Everything else, including the per-group queries, runs only when at least one record of
        ' the four types exists.
        If recset1.RecordCount > 0 Then
            recset1.MoveFirst()
            Do While Not recset1.EOF
                ' Appending "" turns a Null field into an empty string, and Val then yields 0. Val
                ' also reads only the leading numeric part of the text.
                Totdedoth = Totdedoth + Val(recset1("fig_1").Value & "")
                TotEligible80G = TotEligible80G + Val(recset1("fig_2").Value & "")
                ' For example, rows with fig_1 1000 and fig_3 0 plus fig_1 500 and fig_3 1 give
                ' funcval 1000 ("OtherMode") and flagval 500 ("Cash"), with Totdedoth 1500.
                If Val(recset1("Fig_3").Value & "") = 0 Then
                    funcval = funcval + Val(recset1("fig_1").Value & "")
                Else
                    flagval = flagval + Val(recset1("fig_1").Value & "")
                End If
                recset1.MoveNext()
            Loop
            ' The summary row covers all four types together. Each group row below repeats the
            ' same sums restricted to one d_type.
            dr80G = dt80G.NewRow
            dr80G("TotalEligibleDonationsUs80G") = Val(TotEligible80G)
            ' The cash and other-mode split is written only when the first four characters of
            ' Glyear read as 2019 or later. Otherwise those columns are left unassigned.
            If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                dr80G("TotalDonationsUs80GCash") = Val(flagval)
                dr80G("TotalDonationsUs80GOtherMode") = Val(funcval)
            End If
            dr80G("TotalDonationsUs80G") = Val(Totdedoth)
            ' 946 is the key that every group row below carries in its own Schedule80G_Id column.
            dr80G("Schedule80G_Id") = Val("946")
            ' The column name is built at runtime from ITRNO, so the table must contain a column
            ' named ITRNO followed by "_Id".
            dr80G(ITRNO & "_Id") = Val("1")
            dt80G.Rows.Add(dr80G)
            ' Each group pass reuses recset2 with the same filter narrowed to one d_type. It opens
            ' a new query and closes it before the next pass.
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GA') and fig_1 <> '0'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                ' The sums are reset so the group row reflects only 80GA records, not the running
                ' totals of the summary pass.
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If

                    recset2.MoveNext()
                Loop
                ' The group row is written only when its query returned records, so a d_type with
                ' no records leaves its group table untouched.
                Don100PercentRow = Don100Percent.NewRow
                Don100PercentRow("TotEligibleDon100Percent") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don100PercentRow("TotDon100PercentCash") = Val(flagval)
                    Don100PercentRow("TotDon100PercentOtherMode") = Val(funcval)
                End If
                Don100PercentRow("TotDon100Percent") = Val(Totdedoth)
                ' 947 links this group row to the donee rows added in the loop below through their
                ' Don100Percent_Id column.
                Don100PercentRow("Don100Percent_Id") = Val("947")
                Don100PercentRow("Schedule80G_Id") = Val("946")
                Don100Percent.Rows.Add(Don100PercentRow)
                ' A second walk over the same static recordset adds the per-donee rows after the
                ' group totals have been written.
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    ' Records whose amount reads as 0 after Val, for example "0.00" or an empty
                    ' value, get no donee or address row. This also means they do not consume a
                    ' DoneewithPAN_Id.
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' The same counter value is written to the donee row and to its address
                        ' row, which pairs them one to one.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrno)
                        DoneeWithPanRow("Don100Percent_Id") = Val("947")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        ' Each donee gets exactly one address row, keyed only by DoneewithPAN_Id.
                        ' It has no direct link to the group.
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        ' The state text is converted by GetStateCode before storing; its result
                        ' is put in StateCode as returned.
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        ' Val keeps only the leading digits of the pin text, and a Null or
                        ' non-numeric pin becomes 0.
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrno)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        ' The counter advances only after both rows are added, so the next donee
                        ' gets the next id.
                        DoneeSrno = DoneeSrno + 1
                    End If
                    recset2.MoveNext()
                Loop
            End If
            ' Closing here is required before recset2 can be opened again with the 80GB query.
            recset2.Close()
            ' The 80GB pass repeats the 80GA steps but writes to Don50PercentNoApprReqd with group
            ' id 948. Its donees draw ids from the counter starting at 1950.
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GB') and fig_1 <> '0'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If
                    recset2.MoveNext()
                Loop
                Don50PercentNoApprReqdRow = Don50PercentNoApprReqd.NewRow
                Don50PercentNoApprReqdRow("TotEligibleDon50Percent") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don50PercentNoApprReqdRow("TotDon50PercentNoApprReqdCash") = Val(flagval)
                    Don50PercentNoApprReqdRow("TotDon50PercentNoApprReqdOtherMode") = Val(funcval)
                End If
                Don50PercentNoApprReqdRow("TotDon50PercentNoApprReqd") = Val(Totdedoth)
                ' This 948 is the group key in Don50PercentNoApprReqd. It is a separate column
                ' from DoneewithPAN_Id, where 948 is also the first value of the 80GA counter.
                Don50PercentNoApprReqdRow("Don50PercentNoApprReqd_Id") = Val("948")
                Don50PercentNoApprReqdRow("Schedule80G_Id") = Val("946")
                Don50PercentNoApprReqd.Rows.Add(Don50PercentNoApprReqdRow)
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' Donee rows of this group carry Don50PercentNoApprReqd_Id instead of
                        ' Don100Percent_Id, so each donee row has only its own group's link column
                        ' set.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherMode)
                        DoneeWithPanRow("Don50PercentNoApprReqd_Id") = Val("948")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherMode)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        DoneeSrnoOtherMode = DoneeSrnoOtherMode + 1
                    End If
                    recset2.MoveNext()
                Loop
            End If
            recset2.Close()
            ' The 80GC pass fills Don100PercentApprReqd with group id 949 and numbers its donees
            ' from 2951.
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GC') and fig_1 <> '0'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If
                    recset2.MoveNext()
                Loop
                Don100PercentApprReqdRow = Don100PercentApprReqd.NewRow
                Don100PercentApprReqdRow("TotEligibleDon100PercentApprReqd") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don100PercentApprReqdRow("TotDon100PercentApprReqdCash") = Val(flagval)
                    Don100PercentApprReqdRow("TotDon100PercentApprReqdOtherMode") = Val(funcval)
                End If
                Don100PercentApprReqdRow("TotDon100PercentApprReqd") = Val(Totdedoth)
                Don100PercentApprReqdRow("Don100PercentApprReqd_Id") = Val("949")
                Don100PercentApprReqdRow("Schedule80G_Id") = Val("946")
                Don100PercentApprReqd.Rows.Add(Don100PercentApprReqdRow)
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' This draws on the third counter, so 80GC donees follow the 80GB range as
                        ' long as 80GB held no more than 1001 donees.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew)
                        DoneeWithPanRow("Don100PercentApprReqd_Id") = Val("949")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        DoneeSrnoOtherModeNew = DoneeSrnoOtherModeNew + 1
                    End If
                    recset2.MoveNext()
                Loop
            End If
            recset2.Close()
            ' The 80GD pass fills Don50PercentApprReqd with group id 950 and numbers its donees
            ' from 3952.
            recset2.Open("select * from ret_dep1 where code = '" & SafeCode & "' and (d_type='80GD') and fig_1 <> '0'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If recset2.RecordCount > 0 Then
                Totdedoth = 0
                TotEligible80G = 0
                funcval = 0
                flagval = 0
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    Totdedoth = Totdedoth + Val(recset2("fig_1").Value & "")
                    TotEligible80G = TotEligible80G + Val(recset2("fig_2").Value & "")
                    If Val(recset2("Fig_3").Value & "") = 0 Then
                        funcval = funcval + Val(recset2("fig_1").Value & "")
                    Else
                        flagval = flagval + Val(recset2("fig_1").Value & "")
                    End If
                    recset2.MoveNext()
                Loop
                Don50PercentApprReqdRow = Don50PercentApprReqd.NewRow
                Don50PercentApprReqdRow("TotEligibleDon50PercentApprReqd") = Val(TotEligible80G)
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    Don50PercentApprReqdRow("TotDon50PercentApprReqdCash") = Val(flagval)
                    Don50PercentApprReqdRow("TotDon50PercentApprReqdOtherMode") = Val(funcval)
                End If
                Don50PercentApprReqdRow("TotDon50PercentApprReqd") = Val(Totdedoth)
                Don50PercentApprReqdRow("Don50PercentApprReqd_Id") = Val("950")
                Don50PercentApprReqdRow("Schedule80G_Id") = Val("946")
                Don50PercentApprReqd.Rows.Add(Don50PercentApprReqdRow)
                recset2.MoveFirst()
                Do While Not recset2.EOF
                    If Val((recset2("fig_1").Value & "")) = 0 Then
                    Else
                        DoneeWithPanRow = DoneeWithPan.NewRow
                        DoneeWithPanRow("DoneeWithPanName") = Trim((recset2("name").Value & ""))
                        DoneeWithPanRow("DoneePAN") = Trim((recset2("fig_12").Value & ""))
                        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            If Val((recset2("fig_3").Value & "")) = 0 Then
                                DoneeWithPanRow("DonationAmtCash") = 0
                                DoneeWithPanRow("DonationAmtOtherMode") = Val((recset2("fig_1").Value & ""))
                            Else
                                DoneeWithPanRow("DonationAmtOtherMode") = 0
                                DoneeWithPanRow("DonationAmtCash") = Val((recset2("fig_1").Value & ""))
                            End If
                        End If
                        DoneeWithPanRow("DonationAmt") = Val(recset2("fig_1").Value & "")
                        DoneeWithPanRow("EligibleDonationAmt") = Val(recset2("fig_2").Value & "")
                        ' This is the last counter. Nothing follows it, so the 80GD range has no
                        ' upper neighbour to reach.
                        DoneeWithPanRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew1)
                        DoneeWithPanRow("Don50PercentApprReqd_Id") = Val("950")
                        DoneeWithPan.Rows.Add(DoneeWithPanRow)
                        AddressDetailRow = AddressDetail.NewRow
                        AddressDetailRow("AddrDetail") = recset2("add").Value & ""
                        AddressDetailRow("CityOrTownOrDistrict") = recset2("city").Value & ""
                        AddressDetailRow("StateCode") = GetStateCode(recset2("state").Value & "")
                        AddressDetailRow("PinCode") = Val(recset2("pin").Value & "" & "")
                        AddressDetailRow("DoneewithPAN_Id") = Val(DoneeSrnoOtherModeNew1)
                        AddressDetail.Rows.Add(AddressDetailRow)
                        DoneeSrnoOtherModeNew1 = DoneeSrnoOtherModeNew1 + 1
                    End If
                    recset2.MoveNext()
                Loop

            End If
            ' recset2 is opened inside the outer If on every path, so it is closed there too. When
            ' recset1 is empty, recset2 is never opened.
            recset2.Close()
        End If
        ' recset1 is closed on both paths, whether or not any records were found.
        recset1.Close()
        recset1 = Nothing
    End Sub
End Class

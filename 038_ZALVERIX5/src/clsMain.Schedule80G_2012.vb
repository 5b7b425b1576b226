' Builds the Schedule 80G donation section of a DataSet from the ret_dep1 rows stored for the
' current Glcode. A first query over all four d_type groups (80GA, 80GB, 80GC, 80GD) produces one
' parent Schedule80G row of totals. Then each group is queried on its own; a group with rows gets
' one summary row in its own table, plus one DoneeDetail row and one AddressDetail row per donee.
' All these rows are linked by fixed Id values and by per-group counters. The code depends on the
' shared con, Glcode and GlYear values and on GetStateCode, and it adds rows straight into the
' tables already present in das.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' das must already hold tables named Schedule80G, Don100Percent, Don50PercentNoApprReqd,
    ''' Don100PercentApprReqd, Don50PercentApprReqd, DoneeDetail and AddressDetail, with the columns
    ''' written below. A name lookup that finds no table yields Nothing, and the first NewRow on
    ''' that table would then throw.
    ''' </summary>
    Sub Schedule80G_Details_2012(ByRef das As DataSet)
        Dim drSch80G_2012 As DataRow

        Dim drDon100Percent_2012 As DataRow
        Dim drDon100PercentApprReqd_2012 As DataRow
        Dim drDon50PercentNoApprReqd_2012 As DataRow
        Dim drDon50PercentApprReqd_2012 As DataRow

        Dim drDoneeDetail_2012 As DataRow
        Dim drAddrDetail_2012 As DataRow

        Dim dtSch80G_2012 As DataTable

        Dim dtDon100Percent_2012 As DataTable
        Dim dtDon100PercentApprReqd_2012 As DataTable
        Dim dtDon50PercentNoApprReqd_2012 As DataTable
        Dim dtDon50PercentApprReqd_2012 As DataTable

        Dim dtDoneeDetail_2012 As DataTable
        Dim dtAddrDetail_2012 As DataTable

        ' Each group numbers its donees from its own base and adds one per donee written. Ids stay
        ' distinct across groups only while 80GA has at most 1002 donees (948 to 1949), 80GB at
        ' most 1001 (1950 to 2950) and 80GC at most 1001 (2951 to 3951).
        Dim DoneeDetail_Id_80GA_2012 As Double
        Dim DoneeDetail_Id_80GB_2012 As Double
        Dim DoneeDetail_Id_80GC_2012 As Double
        Dim DoneeDetail_Id_80GD_2012 As Double

        DoneeDetail_Id_80GA_2012 = 948
        DoneeDetail_Id_80GB_2012 = 1950
        DoneeDetail_Id_80GC_2012 = 2951
        DoneeDetail_Id_80GD_2012 = 3952

        ' Each variable ends up pointing at the table held inside das, so every Rows.Add below
        ' changes the caller's DataSet directly.
        dtSch80G_2012 = New DataTable
        dtSch80G_2012 = das.Tables("Schedule80G")

        dtDon100Percent_2012 = New DataTable
        dtDon100Percent_2012 = das.Tables("Don100Percent")

        dtDon50PercentNoApprReqd_2012 = New DataTable
        dtDon50PercentNoApprReqd_2012 = das.Tables("Don50PercentNoApprReqd")

        dtDon100PercentApprReqd_2012 = New DataTable
        dtDon100PercentApprReqd_2012 = das.Tables("Don100PercentApprReqd")

        dtDon50PercentApprReqd_2012 = New DataTable
        dtDon50PercentApprReqd_2012 = das.Tables("Don50PercentApprReqd")

        dtDoneeDetail_2012 = New DataTable
        dtDoneeDetail_2012 = das.Tables("DoneeDetail")

        dtAddrDetail_2012 = New DataTable
        dtAddrDetail_2012 = das.Tables("AddressDetail")

        ' These totals are reused for the parent row and then for each group. totel sums fig_1
        ' (the amount), totedon sums fig_2 (the eligible amount), and the cash and other-mode
        ' totals split fig_1 by fig_3.
        Dim totel As Double
        Dim totedon As Double
        Dim totOthModeDon As Double
        Dim totCashDon As Double

        totel = 0
        totedon = 0
        totOthModeDon = 0
        totCashDon = 0


        Dim rsdep, rsdep1 As ADODB.Recordset
        rsdep = New ADODB.Recordset
        ' A client-side cursor gives a real RecordCount after Open, which the If checks below
        ' rely on. Open asks for a static cursor with optimistic locking.
        rsdep.CursorLocation = CursorLocationEnum.adUseClient
        rsdep1 = New ADODB.Recordset
        rsdep1.CursorLocation = CursorLocationEnum.adUseClient

        ' Replace doubles any single quote in Glcode so that it stays inside the SQL literal. The
        ' fig_1 filter compares text against '0', so values such as '0.00' or an empty string
        ' still come back from the query.
        rsdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When the combined query returns nothing, no row is written to any table, the parent
        ' included. The four group queries are nested inside this block, so they run only when
        ' this query has rows.
        If rsdep.RecordCount > 0 Then
            rsdep.MoveFirst()
            Do While Not rsdep.EOF
                ' Appending "" turns a Null field into an empty string, which Val reads as 0. Val
                ' also stops at the first character it cannot parse, so "1,500" gives 1.
                totel += Val(rsdep.Fields("fig_1").Value & "")
                totedon += Val(rsdep.Fields("fig_2").Value & "")
                ' A fig_3 of zero, empty or Null counts the row as other-mode, and any non-zero
                ' value counts it as cash. For example, rows (fig_1 5000, fig_3 0) and (fig_1
                ' 2000, fig_3 1) give other-mode 5000, cash 2000 and totel 7000.
                If Val(rsdep.Fields("Fig_3").Value & "") = 0 Then
                    totOthModeDon += Val(rsdep.Fields("fig_1").Value & "")
                Else
                    totCashDon += Val(rsdep.Fields("fig_1").Value & "")
                End If
                rsdep.MoveNext()
            Loop
            drSch80G_2012 = dtSch80G_2012.NewRow
            drSch80G_2012.Item("TotalEligibleDonationsUs80G") = Val(totedon)
            ' Only the first four characters of GlYear are read. "2019-20" gives 2019, so the
            ' cash/other-mode columns are filled; "2018-19" gives 2018, so they are left at their
            ' column default.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                drSch80G_2012.Item("TotalDonationsUs80GCash") = Val(totCashDon)
                drSch80G_2012.Item("TotalDonationsUs80GOtherMode") = Val(totOthModeDon)
            End If
            drSch80G_2012.Item("TotalDonationsUs80G") = Val(totel)
            ' 946 is the key that every group summary row carries in its own Schedule80G_Id
            ' column. Only one Schedule80G row is added per call, and it is linked to ZALVERIX5_Id
            ' 1.
            drSch80G_2012.Item("Schedule80G_Id") = Val("946")    '28.09.2015
            drSch80G_2012.Item("ZALVERIX5_Id") = Val("1")
            dtSch80G_2012.Rows.Add(drSch80G_2012)

            ' rsdep1 is reused for all four group queries, and it must be closed before each new
            ' Open. This first group (80GA) feeds Don100Percent.
            rsdep1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsdep1.RecordCount > 0 Then

                ' The totals still hold the all-group sums, so they are reset here to keep this
                ' group's summary row from including other groups.
                totel = 0
                totedon = 0
                totOthModeDon = 0
                totCashDon = 0

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    totel += Val(rsdep1.Fields("fig_1").Value & "")
                    totedon += Val(rsdep1.Fields("fig_2").Value & "")

                    If Val(rsdep1.Fields("Fig_3").Value & "") = 0 Then
                        totOthModeDon += Val(rsdep1.Fields("fig_1").Value & "")
                    Else
                        totCashDon += Val(rsdep1.Fields("fig_1").Value & "")
                    End If

                    rsdep1.MoveNext()
                Loop
                ' 947 is the Don100Percent_Id that every 80GA donee row below points back to.
                drDon100Percent_2012 = dtDon100Percent_2012.NewRow
                drDon100Percent_2012.Item("TotElgDon100Percent") = Val(totedon)

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    drDon100Percent_2012.Item("TotDon100PercentCash") = Val(totCashDon)
                    drDon100Percent_2012.Item("TotDon100PercentOtherMode") = Val(totOthModeDon)
                End If

                drDon100Percent_2012.Item("TotDon100Percent") = Val(totel)

                drDon100Percent_2012.Item("Don100Percent_Id") = Val("947")
                drDon100Percent_2012.Item("Schedule80G_Id") = Val("946")

                dtDon100Percent_2012.Rows.Add(drDon100Percent_2012)

                ' This second pass over the same static recordset writes one donee per row, now
                ' that the totals have been taken.
                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    ' This skips rows that passed the text filter but parse to zero, such as
                    ' '0.00' or an empty value. Such rows produce neither a donee row nor an
                    ' address row, and they use no id.
                    If Val(rsdep1.Fields("fig_1").Value & "") <> 0 Then
                        drDoneeDetail_2012 = dtDoneeDetail_2012.NewRow
                        drDoneeDetail_2012.Item("DoneeName") = Trim(rsdep1.Fields("name").Value & "")
                        drDoneeDetail_2012.Item("DoneePAN") = Trim(rsdep1.Fields("fig_12").Value & "")       '23.09.2015

                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            ' At the donee level, the whole fig_1 amount goes into one mode column
                            ' and the other column is set to 0, following the same fig_3 rule as
                            ' the totals.
                            If Val(rsdep1.Fields("fig_3").Value & "") = 0 Then
                                drDoneeDetail_2012.Item("DonationAmtCash") = 0
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = Val(rsdep1.Fields("fig_1").Value & "")
                            Else
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = 0
                                drDoneeDetail_2012.Item("DonationAmtCash") = Val(rsdep1.Fields("fig_1").Value & "")
                            End If
                        End If

                        drDoneeDetail_2012.Item("DonationAmt") = Val(rsdep1.Fields("fig_1").Value & "")
                        drDoneeDetail_2012.Item("DonationElgAmt") = Val(rsdep1.Fields("fig_2").Value & "")
                        drDoneeDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GA_2012)
                        drDoneeDetail_2012.Item("Don100Percent_Id") = Val("947")
                        dtDoneeDetail_2012.Rows.Add(drDoneeDetail_2012)

                        ' The address row takes the same DoneeDetail_Id as the donee row just
                        ' added, which pairs exactly one address with each donee. Val drops
                        ' spaces, so a pin of "560 001" is stored as 560001.
                        drAddrDetail_2012 = dtAddrDetail_2012.NewRow
                        drAddrDetail_2012.Item("AddrDetail") = rsdep1.Fields("add").Value & ""
                        drAddrDetail_2012.Item("CityOrTownOrDistrict") = rsdep1.Fields("city").Value & ""
                        drAddrDetail_2012.Item("StateCode") = GetStateCode(rsdep1.Fields("state").Value & "")
                        drAddrDetail_2012.Item("PinCode") = Val(rsdep1.Fields("pin").Value & "" & "")
                        drAddrDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GA_2012)
                        dtAddrDetail_2012.Rows.Add(drAddrDetail_2012)

                        ' The counter advances only after both the donee row and the address row
                        ' have used the current id. The next donee in this group therefore gets
                        ' the next number.
                        DoneeDetail_Id_80GA_2012 = DoneeDetail_Id_80GA_2012 + 1
                    End If
                    rsdep1.MoveNext()
                Loop
            End If

            ' The close runs whether or not the 80GA query found rows, leaving rsdep1 ready for
            ' the next Open.
            rsdep1.Close()

            ' The 80GB group fills Don50PercentNoApprReqd with key 948, and its donees are
            ' numbered from 1950.
            rsdep1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsdep1.RecordCount > 0 Then

                totel = 0
                totedon = 0
                totOthModeDon = 0
                totCashDon = 0

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    totel += Val(rsdep1.Fields("fig_1").Value & "")
                    totedon += Val(rsdep1.Fields("fig_2").Value & "")

                    If Val(rsdep1.Fields("Fig_3").Value & "") = 0 Then
                        totOthModeDon += Val(rsdep1.Fields("fig_1").Value & "")
                    Else
                        totCashDon += Val(rsdep1.Fields("fig_1").Value & "")
                    End If

                    rsdep1.MoveNext()
                Loop
                ' This summary row is written only when the 80GB query returned rows. With no
                ' rows, the group has no summary row and no donees.
                drDon50PercentNoApprReqd_2012 = dtDon50PercentNoApprReqd_2012.NewRow
                drDon50PercentNoApprReqd_2012.Item("TotElgDon50PercentNoApprReqd") = Val(totedon)

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    drDon50PercentNoApprReqd_2012.Item("TotDon50PercentNoApprReqdCash") = Val(totCashDon)
                    drDon50PercentNoApprReqd_2012.Item("TotDon50PercentNoApprReqdOtherMode") = Val(totOthModeDon)
                End If

                drDon50PercentNoApprReqd_2012.Item("TotDon50PercentNoApprReqd") = Val(totel)
                drDon50PercentNoApprReqd_2012.Item("Don50PercentNoApprReqd_Id") = Val("948")
                drDon50PercentNoApprReqd_2012.Item("Schedule80G_Id") = Val("946")
                dtDon50PercentNoApprReqd_2012.Rows.Add(drDon50PercentNoApprReqd_2012)

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    ' This applies the same zero-amount skip as in the 80GA pass, so a skipped row
                    ' leaves DoneeDetail_Id_80GB_2012 unchanged.
                    If Val(rsdep1.Fields("fig_1").Value & "") <> 0 Then
                        drDoneeDetail_2012 = dtDoneeDetail_2012.NewRow
                        drDoneeDetail_2012.Item("DoneeName") = Trim(rsdep1.Fields("name").Value & "")
                        drDoneeDetail_2012.Item("DoneePAN") = Trim(rsdep1.Fields("fig_12").Value & "")                    '23.09.2015

                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(rsdep1.Fields("fig_3").Value & "") = 0 Then
                                drDoneeDetail_2012.Item("DonationAmtCash") = 0
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = Val(rsdep1.Fields("fig_1").Value & "")
                            Else
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = 0
                                drDoneeDetail_2012.Item("DonationAmtCash") = Val(rsdep1.Fields("fig_1").Value & "")
                            End If
                        End If

                        drDoneeDetail_2012.Item("DonationAmt") = Val(rsdep1.Fields("fig_1").Value & "")
                        drDoneeDetail_2012.Item("DonationElgAmt") = Val(rsdep1.Fields("fig_2").Value & "")
                        drDoneeDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GB_2012)
                        ' Each 80GB donee links to its summary through Don50PercentNoApprReqd_Id
                        ' rather than Don100Percent_Id. The other group key columns on this row
                        ' are not set.
                        drDoneeDetail_2012.Item("Don50PercentNoApprReqd_Id") = Val("948")
                        dtDoneeDetail_2012.Rows.Add(drDoneeDetail_2012)

                        drAddrDetail_2012 = dtAddrDetail_2012.NewRow
                        drAddrDetail_2012.Item("AddrDetail") = rsdep1.Fields("add").Value & ""
                        drAddrDetail_2012.Item("CityOrTownOrDistrict") = rsdep1.Fields("city").Value & ""
                        drAddrDetail_2012.Item("StateCode") = GetStateCode(rsdep1.Fields("state").Value & "")
                        drAddrDetail_2012.Item("PinCode") = Val(rsdep1.Fields("pin").Value & "" & "")
                        drAddrDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GB_2012)
                        dtAddrDetail_2012.Rows.Add(drAddrDetail_2012)

                        DoneeDetail_Id_80GB_2012 = DoneeDetail_Id_80GB_2012 + 1
                    End If
                    rsdep1.MoveNext()
                Loop
            End If
            rsdep1.Close()

            ' The 80GC group fills Don100PercentApprReqd with key 949, and its donees are numbered
            ' from 2951.
            rsdep1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsdep1.RecordCount > 0 Then

                totel = 0
                totedon = 0
                totOthModeDon = 0
                totCashDon = 0

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    totel += Val(rsdep1.Fields("fig_1").Value & "")
                    totedon += Val(rsdep1.Fields("fig_2").Value & "")

                    If Val(rsdep1.Fields("Fig_3").Value & "") = 0 Then
                        totOthModeDon += Val(rsdep1.Fields("fig_1").Value & "")
                    Else
                        totCashDon += Val(rsdep1.Fields("fig_1").Value & "")
                    End If

                    rsdep1.MoveNext()
                Loop
                drDon100PercentApprReqd_2012 = dtDon100PercentApprReqd_2012.NewRow
                ' The total columns here use the same names as in the Don100Percent table
                ' (TotElgDon100Percent and TotDon100Percent). The cash and other-mode columns
                ' carry the ApprReqd names.
                drDon100PercentApprReqd_2012.Item("TotElgDon100Percent") = Val(totedon)

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    drDon100PercentApprReqd_2012.Item("TotDon100PercentApprReqdCash") = Val(totCashDon)
                    drDon100PercentApprReqd_2012.Item("TotDon100PercentApprReqdOtherMode") = Val(totOthModeDon)
                End If

                drDon100PercentApprReqd_2012.Item("TotDon100Percent") = Val(totel)
                drDon100PercentApprReqd_2012.Item("Don100PercentApprReqd_Id") = Val("949")
                drDon100PercentApprReqd_2012.Item("Schedule80G_Id") = Val("946")
                dtDon100PercentApprReqd_2012.Rows.Add(drDon100PercentApprReqd_2012)

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    If Val(rsdep1.Fields("fig_1").Value & "") <> 0 Then
                        drDoneeDetail_2012 = dtDoneeDetail_2012.NewRow
                        drDoneeDetail_2012.Item("DoneeName") = Trim(rsdep1.Fields("name").Value & "")
                        drDoneeDetail_2012.Item("DoneePAN") = Trim(rsdep1.Fields("fig_12").Value & "")                    '23.09.2015

                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(rsdep1.Fields("fig_3").Value & "") = 0 Then
                                drDoneeDetail_2012.Item("DonationAmtCash") = 0
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = Val(rsdep1.Fields("fig_1").Value & "")
                            Else
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = 0
                                drDoneeDetail_2012.Item("DonationAmtCash") = Val(rsdep1.Fields("fig_1").Value & "")
                            End If
                        End If

                        drDoneeDetail_2012.Item("DonationAmt") = Val(rsdep1.Fields("fig_1").Value & "")
                        drDoneeDetail_2012.Item("DonationElgAmt") = Val(rsdep1.Fields("fig_2").Value & "")
                        drDoneeDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GC_2012)
                        ' 80GC donees point to their summary through Don100PercentApprReqd_Id =
                        ' 949.
                        drDoneeDetail_2012.Item("Don100PercentApprReqd_Id") = Val("949")
                        dtDoneeDetail_2012.Rows.Add(drDoneeDetail_2012)

                        drAddrDetail_2012 = dtAddrDetail_2012.NewRow
                        drAddrDetail_2012.Item("AddrDetail") = rsdep1.Fields("add").Value & ""
                        drAddrDetail_2012.Item("CityOrTownOrDistrict") = rsdep1.Fields("city").Value & ""
                        drAddrDetail_2012.Item("StateCode") = GetStateCode(rsdep1.Fields("state").Value & "")
                        drAddrDetail_2012.Item("PinCode") = Val(rsdep1.Fields("pin").Value & "" & "")
                        drAddrDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GC_2012)
                        dtAddrDetail_2012.Rows.Add(drAddrDetail_2012)

                        DoneeDetail_Id_80GC_2012 = DoneeDetail_Id_80GC_2012 + 1
                    End If
                    rsdep1.MoveNext()
                Loop
            End If
            rsdep1.Close()

            ' The 80GD group fills Don50PercentApprReqd with key 1950, and its donees are numbered
            ' from 3952.
            rsdep1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GD') and fig_1 <> '0'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsdep1.RecordCount > 0 Then

                totel = 0
                totedon = 0
                totOthModeDon = 0
                totCashDon = 0

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    totel += Val(rsdep1.Fields("fig_1").Value & "")
                    totedon += Val(rsdep1.Fields("fig_2").Value & "")

                    If Val(rsdep1.Fields("Fig_3").Value & "") = 0 Then
                        totOthModeDon += Val(rsdep1.Fields("fig_1").Value & "")
                    Else
                        totCashDon += Val(rsdep1.Fields("fig_1").Value & "")
                    End If

                    rsdep1.MoveNext()
                Loop
                drDon50PercentApprReqd_2012 = dtDon50PercentApprReqd_2012.NewRow
                drDon50PercentApprReqd_2012.Item("TotElgDon50PercentApprReqd") = Val(totedon)

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    drDon50PercentApprReqd_2012.Item("TotDon50PercentApprReqdCash") = Val(totCashDon)
                    drDon50PercentApprReqd_2012.Item("TotDon50PercentApprReqdOtherMode") = Val(totOthModeDon)
                End If

                drDon50PercentApprReqd_2012.Item("TotDon50PercentApprReqd") = Val(totel)
                ' This summary key equals the first 80GB donee id, but the two values sit in
                ' different columns (Don50PercentApprReqd_Id and DoneeDetail_Id).
                drDon50PercentApprReqd_2012.Item("Don50PercentApprReqd_Id") = Val("1950")   '26.08.2015
                drDon50PercentApprReqd_2012.Item("Schedule80G_Id") = Val("946")
                dtDon50PercentApprReqd_2012.Rows.Add(drDon50PercentApprReqd_2012)

                rsdep1.MoveFirst()
                Do While Not rsdep1.EOF
                    If Val(rsdep1.Fields("fig_1").Value & "") <> 0 Then
                        drDoneeDetail_2012 = dtDoneeDetail_2012.NewRow
                        drDoneeDetail_2012.Item("DoneeName") = Trim(rsdep1.Fields("name").Value & "")
                        drDoneeDetail_2012.Item("DoneePAN") = Trim(rsdep1.Fields("fig_12").Value & "")                    '23.09.2015

                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(rsdep1.Fields("fig_3").Value & "") = 0 Then
                                drDoneeDetail_2012.Item("DonationAmtCash") = 0
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = Val(rsdep1.Fields("fig_1").Value & "")
                            Else
                                drDoneeDetail_2012.Item("DonationAmtOtherMode") = 0
                                drDoneeDetail_2012.Item("DonationAmtCash") = Val(rsdep1.Fields("fig_1").Value & "")
                            End If
                        End If

                        drDoneeDetail_2012.Item("DonationAmt") = Val(rsdep1.Fields("fig_1").Value & "")
                        drDoneeDetail_2012.Item("DonationElgAmt") = Val(rsdep1.Fields("fig_2").Value & "")
                        drDoneeDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GD_2012)
                        ' 80GD donees link to their summary through Don50PercentApprReqd_Id, so
                        ' each DoneeDetail row carries exactly one group key.
                        drDoneeDetail_2012.Item("Don50PercentApprReqd_Id") = Val("1950")
                        dtDoneeDetail_2012.Rows.Add(drDoneeDetail_2012)

                        drAddrDetail_2012 = dtAddrDetail_2012.NewRow
                        drAddrDetail_2012.Item("AddrDetail") = rsdep1.Fields("add").Value & ""
                        drAddrDetail_2012.Item("CityOrTownOrDistrict") = rsdep1.Fields("city").Value & ""
                        drAddrDetail_2012.Item("StateCode") = GetStateCode(rsdep1.Fields("state").Value & "")
                        drAddrDetail_2012.Item("PinCode") = Val(rsdep1.Fields("pin").Value & "" & "")
                        drAddrDetail_2012.Item("DoneeDetail_Id") = Val(DoneeDetail_Id_80GD_2012)
                        dtAddrDetail_2012.Rows.Add(drAddrDetail_2012)

                        ' As in the other groups, the 80GD counter moves only for written donees.
                        ' Three written donees use 3952, 3953 and 3954.
                        DoneeDetail_Id_80GD_2012 = DoneeDetail_Id_80GD_2012 + 1
                    End If
                    rsdep1.MoveNext()
                Loop
            End If
            ' rsdep1 is opened only inside the outer block, so it is closed here, within that
            ' block, after the last group.
            rsdep1.Close()
        End If
        ' rsdep is closed on every path because its Open ran in either case. The client-side
        ' recordset then holds no further rows.
        rsdep.Close()
        rsdep = Nothing
    End Sub

End Class

' Builds the donation part of the caller's DataSet from the donation records in table ret_dep1
' that carry the current Glcode. One query over all four d_type codes (80GA to 80GD) gives a
' single Schedule80G totals row. Each code is then queried again on its own. When it has rows, it
' adds one category totals row, plus one DoneeWithPan row and one AddressDetail row for each
' donation. The rows are linked by fixed Id values and by running donee counters rather than by
' database keys, so the order of the four category passes matters.
Partial Public Class clsMain

#Region "Deduction Making part"
    ''' <summary>
    ''' The caller must pass a das that already holds tables named Schedule80G, Don100Percent,
    ''' Don50PercentNoApprReqd, Don100PercentApprReqd, Don50PercentApprReqd, DoneeWithPan and
    ''' AddressDetail, with the columns written below. A missing table comes back as Nothing, and
    ''' the first NewRow on it fails. The method only appends rows, so calling it twice on the same
    ''' DataSet adds a second set of rows with the same Ids.
    ''' </summary>
    Public Sub Schedule80G_Details(ByRef das As DataSet)

        Dim dtTBDSchedule80G As New DataTable
        Dim drTBDSchedule80G As DataRow

        Dim dtTBDDon100Percent As New DataTable
        Dim drTBDDon100Percent As DataRow

        Dim dtTBDDon50PercentNoApprReqd As New DataTable
        Dim drTBDDon50PercentNoApprReqd As DataRow

        Dim dtTBDDon100PercentApprReqd As New DataTable
        Dim drTBDDon100PercentApprReqd As DataRow

        Dim dtTBDDon50PercentApprReqd As New DataTable
        Dim drTBDDon50PercentApprReqd As DataRow

        ' Each category numbers its donee rows from its own starting value: 948, 950, 960 and 970,
        ' or from where the previous category stopped when that is higher.
        ' A donee row and its address row share that value as DoneewithPAN_Id, and the counter
        ' steps only after both rows are added.
        Dim _80GDetailsCounter As Double = 948
        Dim _80GDetailsCounter1 As Double = 950
        Dim _80GDetailsCounter2 As Double = 960
        Dim _80GDetailsCounter3 As Double = 970

        ' From here on, rows are added to the caller's own tables inside das.
        dtTBDSchedule80G = das.Tables("Schedule80G")

        dtTBDDon100Percent = das.Tables("Don100Percent")
        dtTBDDon50PercentNoApprReqd = das.Tables("Don50PercentNoApprReqd")
        dtTBDDon100PercentApprReqd = das.Tables("Don100PercentApprReqd")
        dtTBDDon50PercentApprReqd = das.Tables("Don50PercentApprReqd")

        Dim dtTBDDoneeWithPan As New DataTable
        Dim drTBDDoneeWithPan As DataRow

        Dim dtTBDAddressDetail As New DataTable
        Dim drTBDAddressDetail As DataRow

        dtTBDDoneeWithPan = das.Tables("DoneeWithPan")
        dtTBDAddressDetail = das.Tables("AddressDetail")

        ' These running sums are used first for the grand totals, then reset and refilled for each
        ' category that has rows.
        Dim dblTotEligibleDon As Double = 0
        Dim dblTotDon As Double = 0

        ' rs holds the combined query and rs1 is reopened once per d_type. Client-side cursors
        ' give a usable RecordCount, which the RecordCount tests below depend on.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled so the code can sit inside the SQL string literal.
        ' fig_1 is summed as the donation amount and fig_2 as the eligible amount, as the target
        ' columns show.
        rs.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows, nothing is written to any table, not even a zero Schedule80G row,
        ' and rs1 is never opened.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                ' Appending "" turns a Null field into an empty string, which Val reads as 0. Val
                ' also stops at the first non-numeric character, so "1500abc" adds 1500.
                dblTotDon = dblTotDon + Val(rs.Fields("fig_1").Value & "")
                dblTotEligibleDon = dblTotEligibleDon + Val(rs.Fields("fig_2").Value & "")
                rs.MoveNext()
            Loop

            ' This is the grand total row. Its Id 946 is the parent key that every category row
            ' below stores in Schedule80G_Id, and the row itself hangs under ZALVERIX2_Id 1.
            drTBDSchedule80G = dtTBDSchedule80G.NewRow()
            drTBDSchedule80G.Item("TotalEligibleDonationsUs80G") = Val(dblTotEligibleDon)
            drTBDSchedule80G.Item("TotalDonationsUs80G") = Val(dblTotDon)
            drTBDSchedule80G.Item("Schedule80G_Id") = Val("946")
            drTBDSchedule80G.Item("ZALVERIX2_Id") = Val("1")
            dtTBDSchedule80G.Rows.Add(drTBDSchedule80G)


            ' The 80GA pass. Each of the four passes repeats the outer filter with a single
            ' d_type, so together they split the Schedule80G totals. For example, 80GA rows of
            ' 1000 and 500 give TotDon100Percent 1500.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' A category with no rows gets no totals row and no donee rows, and its counter is not
            ' advanced.
            If rs1.RecordCount > 0 Then
                dblTotDon = 0
                dblTotEligibleDon = 0
                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    dblTotDon = dblTotDon + Val(rs1.Fields("fig_1").Value & "")
                    dblTotEligibleDon = dblTotEligibleDon + Val(rs1.Fields("fig_2").Value & "")
                    rs1.MoveNext()
                Loop

                ' Category row Id 947 is the value this pass's donee rows store in
                ' Don100Percent_Id.
                drTBDDon100Percent = dtTBDDon100Percent.NewRow()
                drTBDDon100Percent.Item("TotEligibleDon100Percent") = Val(dblTotEligibleDon)
                drTBDDon100Percent.Item("TotDon100Percent") = Val(dblTotDon)
                drTBDDon100Percent.Item("Don100Percent_Id") = Val("947")
                drTBDDon100Percent.Item("Schedule80G_Id") = Val("946")
                dtTBDDon100Percent.Rows.Add(drTBDDon100Percent)

                ' Second walk over the same static recordset. MoveFirst rewinds it, because the
                ' totals loop left it at EOF.
                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    ' The SQL filter excludes only fig_1 equal to '0'. A value it lets through but
                    ' that Val reads as zero, such as empty or non-numeric text, adds nothing to
                    ' the totals and gets no donee or address row here.
                    If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                        drTBDDoneeWithPan = dtTBDDoneeWithPan.NewRow()
                        drTBDDoneeWithPan.Item("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                        drTBDDoneeWithPan.Item("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                        ' Name and PAN are trimmed, but the address and city further down are
                        ' copied exactly as read.
                        drTBDDoneeWithPan.Item("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                        drTBDDoneeWithPan.Item("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                        drTBDDoneeWithPan.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter)
                        drTBDDoneeWithPan.Item("Don100Percent_Id") = Val("947")
                        dtTBDDoneeWithPan.Rows.Add(drTBDDoneeWithPan)

                        ' The address row belongs to the donee row just added. The two are joined
                        ' only by the shared DoneewithPAN_Id value.
                        drTBDAddressDetail = dtTBDAddressDetail.NewRow()

                        drTBDAddressDetail.Item("AddrDetail") = rs1.Fields("add").Value & ""
                        drTBDAddressDetail.Item("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                        drTBDAddressDetail.Item("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                        ' PinCode is stored as a number. Val skips embedded spaces, so "400 001"
                        ' becomes 400001, and a blank pin becomes 0.
                        drTBDAddressDetail.Item("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                        drTBDAddressDetail.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter)
                        dtTBDAddressDetail.Rows.Add(drTBDAddressDetail)
                        _80GDetailsCounter = _80GDetailsCounter + 1
                    End If

                    rs1.MoveNext()
                Loop


            End If

            ' rs1 has to be closed before it can be opened on the next query. The Close sits
            ' outside the If, so it also runs when the 80GA query returned nothing.
            rs1.Close()

            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Carry-forward from the 80GA pass. Three 80GA donees take 948, 949 and 950 and leave
            ' the counter at 951, so 80GB starts at 951 instead of reusing 950. With only one 80GA
            ' donee the counter ends at 949, and 80GB keeps its own start of 950.
            If _80GDetailsCounter1 < _80GDetailsCounter Then _80GDetailsCounter1 = _80GDetailsCounter

            If rs1.RecordCount > 0 Then
                dblTotDon = 0
                dblTotEligibleDon = 0
                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    dblTotDon = dblTotDon + Val(rs1.Fields("fig_1").Value & "")
                    dblTotEligibleDon = dblTotEligibleDon + Val(rs1.Fields("fig_2").Value & "")
                    rs1.MoveNext()
                Loop

                drTBDDon50PercentNoApprReqd = dtTBDDon50PercentNoApprReqd.NewRow()
                drTBDDon50PercentNoApprReqd.Item("TotEligibleDon50Percent") = Val(dblTotEligibleDon)
                drTBDDon50PercentNoApprReqd.Item("TotDon50PercentNoApprReqd") = Val(dblTotDon)
                ' The 80GB category row has Id 948, which its donee rows store in
                ' Don50PercentNoApprReqd_Id.
                drTBDDon50PercentNoApprReqd.Item("Don50PercentNoApprReqd_Id") = Val("948")
                drTBDDon50PercentNoApprReqd.Item("Schedule80G_Id") = Val("946")
                dtTBDDon50PercentNoApprReqd.Rows.Add(drTBDDon50PercentNoApprReqd)

                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                        drTBDDoneeWithPan = dtTBDDoneeWithPan.NewRow()
                        drTBDDoneeWithPan.Item("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                        drTBDDoneeWithPan.Item("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                        drTBDDoneeWithPan.Item("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                        drTBDDoneeWithPan.Item("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                        drTBDDoneeWithPan.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter1)
                        ' Each donee row fills only the link column of its own category. The other
                        ' three category Id columns are not written.
                        drTBDDoneeWithPan.Item("Don50PercentNoApprReqd_Id") = Val("948")
                        dtTBDDoneeWithPan.Rows.Add(drTBDDoneeWithPan)

                        drTBDAddressDetail = dtTBDAddressDetail.NewRow()

                        drTBDAddressDetail.Item("AddrDetail") = rs1.Fields("add").Value & ""
                        drTBDAddressDetail.Item("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                        drTBDAddressDetail.Item("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                        drTBDAddressDetail.Item("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                        drTBDAddressDetail.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter1)
                        dtTBDAddressDetail.Rows.Add(drTBDAddressDetail)
                        _80GDetailsCounter1 = _80GDetailsCounter1 + 1

                    End If

                    rs1.MoveNext()
                Loop

            End If

            rs1.Close()

            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            ' _80GDetailsCounter1 already includes any overflow from 80GA, so comparing against it
            ' alone is enough. For example, if the 80GB donees ended at 962, 80GC starts at 963
            ' rather than 960.
            If _80GDetailsCounter2 < _80GDetailsCounter1 Then _80GDetailsCounter2 = _80GDetailsCounter1

            If rs1.RecordCount > 0 Then
                dblTotDon = 0
                dblTotEligibleDon = 0
                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    dblTotDon = dblTotDon + Val(rs1.Fields("fig_1").Value & "")
                    dblTotEligibleDon = dblTotEligibleDon + Val(rs1.Fields("fig_2").Value & "")
                    rs1.MoveNext()
                Loop

                drTBDDon100PercentApprReqd = dtTBDDon100PercentApprReqd.NewRow()
                drTBDDon100PercentApprReqd.Item("TotEligibleDon100PercentApprReqd") = Val(dblTotEligibleDon)
                drTBDDon100PercentApprReqd.Item("TotDon100PercentApprReqd") = Val(dblTotDon)
                ' The 80GC category row has Id 949, which its donee rows store in
                ' Don100PercentApprReqd_Id.
                drTBDDon100PercentApprReqd.Item("Don100PercentApprReqd_Id") = Val("949")
                drTBDDon100PercentApprReqd.Item("Schedule80G_Id") = Val("946")
                dtTBDDon100PercentApprReqd.Rows.Add(drTBDDon100PercentApprReqd)

                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                        drTBDDoneeWithPan = dtTBDDoneeWithPan.NewRow()
                        drTBDDoneeWithPan.Item("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                        drTBDDoneeWithPan.Item("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                        drTBDDoneeWithPan.Item("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                        drTBDDoneeWithPan.Item("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                        drTBDDoneeWithPan.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter2)
                        drTBDDoneeWithPan.Item("Don100PercentApprReqd_Id") = Val("949")
                        dtTBDDoneeWithPan.Rows.Add(drTBDDoneeWithPan)

                        drTBDAddressDetail = dtTBDAddressDetail.NewRow()

                        drTBDAddressDetail.Item("AddrDetail") = rs1.Fields("add").Value & ""
                        drTBDAddressDetail.Item("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                        drTBDAddressDetail.Item("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                        drTBDAddressDetail.Item("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                        drTBDAddressDetail.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter2)
                        dtTBDAddressDetail.Rows.Add(drTBDAddressDetail)
                        _80GDetailsCounter2 = _80GDetailsCounter2 + 1

                    End If

                    rs1.MoveNext()
                Loop
            End If

            rs1.Close()

            ' The last pass, for 80GD. Its category row uses Id 950, and its donees start at 970
            ' or right after the 80GC donees if those went further.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GD') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If _80GDetailsCounter3 < _80GDetailsCounter2 Then _80GDetailsCounter3 = _80GDetailsCounter2

            If rs1.RecordCount > 0 Then
                dblTotDon = 0
                dblTotEligibleDon = 0
                rs1.MoveFirst()
                Do While rs1.EOF <> True
                    dblTotDon = dblTotDon + Val(rs1.Fields("fig_1").Value & "")
                    dblTotEligibleDon = dblTotEligibleDon + Val(rs1.Fields("fig_2").Value & "")
                    rs1.MoveNext()
                Loop

                drTBDDon50PercentApprReqd = dtTBDDon50PercentApprReqd.NewRow()
                drTBDDon50PercentApprReqd.Item("TotEligibleDon50PercentApprReqd") = Val(dblTotEligibleDon)
                drTBDDon50PercentApprReqd.Item("TotDon50PercentApprReqd") = Val(dblTotDon)
                drTBDDon50PercentApprReqd.Item("Don50PercentApprReqd_Id") = Val("950")
                drTBDDon50PercentApprReqd.Item("Schedule80G_Id") = Val("946")
                dtTBDDon50PercentApprReqd.Rows.Add(drTBDDon50PercentApprReqd)

                rs1.MoveFirst()
                Do While rs1.EOF <> True

                    If Val(rs1.Fields("fig_1").Value & "") <> 0 Then
                        drTBDDoneeWithPan = dtTBDDoneeWithPan.NewRow()
                        drTBDDoneeWithPan.Item("DoneeWithPanName") = Trim(rs1.Fields("name").Value & "")
                        drTBDDoneeWithPan.Item("DoneePAN") = Trim(rs1.Fields("fig_12").Value & "")
                        drTBDDoneeWithPan.Item("DonationAmt") = Val(rs1.Fields("fig_1").Value & "")
                        drTBDDoneeWithPan.Item("EligibleDonationAmt") = Val(rs1.Fields("fig_2").Value & "")
                        drTBDDoneeWithPan.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter3)
                        drTBDDoneeWithPan.Item("Don50PercentApprReqd_Id") = Val("950")
                        dtTBDDoneeWithPan.Rows.Add(drTBDDoneeWithPan)

                        drTBDAddressDetail = dtTBDAddressDetail.NewRow()

                        drTBDAddressDetail.Item("AddrDetail") = rs1.Fields("add").Value & ""
                        drTBDAddressDetail.Item("CityOrTownOrDistrict") = rs1.Fields("city").Value & ""
                        drTBDAddressDetail.Item("StateCode") = GetStateCode(rs1.Fields("state").Value & "")
                        drTBDAddressDetail.Item("PinCode") = Val(rs1.Fields("pin").Value & "" & "")
                        drTBDAddressDetail.Item("DoneewithPAN_Id") = Val(_80GDetailsCounter3)
                        dtTBDAddressDetail.Rows.Add(drTBDAddressDetail)
                        _80GDetailsCounter3 = _80GDetailsCounter3 + 1
                    End If

                    rs1.MoveNext()
                Loop
            End If
            ' This Close is inside the outer If because rs1 is opened only on that path.
            rs1.Close()
        End If
        ' rs is closed whether or not any donation rows were found.
        rs.Close()
        rs = Nothing
    End Sub
#End Region

End Class

' Fills the Schedule80G group of tables in a caller's DataSet from donation rows in ret_dep1 for
' the current Glcode. A first query covers all four d_type categories and sums them into a single
' Schedule80G row. Each category (80GA to 80GD) is then queried again on a reused recordset,
' summed into its own summary row, and walked a second time to write one DoneeWithPan row and one
' AddressDetail row per donee. Summary rows link to the parent through fixed ids, and each donee
' links to its address through a per-category counter. The code relies on class state (Glcode,
' GlYear, con, ITRNO, GetStateCode), and con must be open before the call.
Partial Public Class clsMain

    ''' <summary>
    ''' The DataSet is only read for its tables, and all output is appended to them. Every named
    ''' table must already exist with the columns written below. Existing rows are never cleared, so
    ''' calling this twice adds a second set.
    ''' </summary>
    Sub Schedule80G_Details_2019(ByRef das As DataSet)
        ' These are the starting DoneewithPAN_Id values, one per category. Each counter goes up by
        ' one per donee written, and one value keys both the DoneeWithPan row and its
        ' AddressDetail row. For example, three 80GA donees get 948, 949 and 950.
        Dim donCtr100 As Double = 948
        Dim donCtr50 As Double = 1950
        Dim donCtr100_apprrequd As Double = 2951
        Dim donCtr50_apprrequd As Double = 3952

        ' The new DataTable is replaced at once by the dataset's own table. Rows added through
        ' these variables therefore land in das itself.
        Dim dt_schedule80G As New DataTable
        dt_schedule80G = das.Tables("Schedule80G")
        Dim dr_schedule80G As DataRow
        Dim dt_Don100Percent As New DataTable
        dt_Don100Percent = das.Tables("Don100Percent")
        Dim dr_Don100Percent As DataRow
        Dim dt_Don50PercentNoApprReqd As New DataTable
        dt_Don50PercentNoApprReqd = das.Tables("Don50PercentNoApprReqd")
        Dim dr_Don50PercentNoApprReqd As DataRow
        Dim dt_Don100PercentApprReqd As New DataTable
        dt_Don100PercentApprReqd = das.Tables("Don100PercentApprReqd")
        Dim dr_Don100PercentApprReqd As DataRow
        Dim dt_Don50PercentApprReqd As New DataTable
        dt_Don50PercentApprReqd = das.Tables("Don50PercentApprReqd")
        Dim dr_Don50PercentApprReqd As DataRow

        Dim dt_DoneeWithPan As New DataTable
        dt_DoneeWithPan = das.Tables("DoneeWithPan")
        Dim dr_DoneeWithPan As DataRow
        Dim dt_AddressDetail As New DataTable
        dt_AddressDetail = das.Tables("AddressDetail")
        Dim dr_AddressDetail As DataRow

        ' Running totals shared by every pass. Each category pass resets them to zero before it
        ' sums.
        Dim donAmt80G As Double = 0
        Dim donEligibleAmt80G As Double = 0
        Dim donAmtCash As Double = 0
        Dim donAmtOtherMode As Double = 0

        ' The brackets are needed because Or is a VB keyword. oR holds the all-category query,
        ' while oR1 is reopened once per category and closed between uses.
        Dim [oR] As New ADODB.Recordset
        ' A client-side cursor with a static open makes RecordCount a real count. It
        ' also allows the MoveFirst rewinds used for the second pass over each category.
        [oR].CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim oR1 As New ADODB.Recordset
        oR1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled before it goes into the SQL text.
        ' Each category query below is a subset of this one, so when this returns no rows, none of
        ' the category passes run and nothing is written.
        [oR].Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If [oR].RecordCount > 0 Then
            [oR].MoveFirst()
            ' Example: a row with Fig_1 500 and Fig_3 0, plus a row with Fig_1 200 and Fig_3 1,
            ' give a total of 700, other mode 500 and cash 200. The Fig_2 values sum separately as
            ' the eligible amount. A null field becomes "" and Val returns 0, so a null Fig_3
            ' counts as other mode.
            Do While [oR].EOF = False
                donAmt80G += Val([oR]!Fig_1 & "")
                donEligibleAmt80G += Val([oR]!fig_2 & "")
                If Val([oR]!Fig_3 & "") = 0 Then
                    donAmtOtherMode += Val([oR]!Fig_1 & "")
                Else
                    donAmtCash += Val([oR]!Fig_1 & "")
                End If
                [oR].MoveNext()
            Loop
            ' Exactly one Schedule80G row is written per call, and only when the outer query found
            ' rows.
            dr_schedule80G = dt_schedule80G.NewRow
            dr_schedule80G("TotalEligibleDonationsUs80G") = Val(donEligibleAmt80G)
            ' Val(Mid(GlYear, 1, 4)) reads the first four characters, so "2019-20" gives 2019. A
            ' non-numeric start gives 0, which leaves the cash and other-mode columns unset
            ' (DBNull).
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dr_schedule80G("TotalDonationsUs80GCash") = Val(donAmtCash)
                dr_schedule80G("TotalDonationsUs80GOtherMode") = Val(donAmtOtherMode)
            End If

            dr_schedule80G("TotalDonationsUs80G") = Val(donAmt80G)
            ' The fixed value 946 is the key that each category summary row repeats in its own
            ' Schedule80G_Id column.
            dr_schedule80G("Schedule80G_Id") = Val("946")
            ' The column name is built at run time from ITRNO, so the table needs a column with
            ' exactly that name.
            dr_schedule80G(ITRNO & "_Id") = Val("1")
            dt_schedule80G.Rows.Add(dr_schedule80G)

            ' 80GA pass. Its summary row gets Don100Percent_Id 947, and its donees take ids from
            ' donCtr100.
            oR1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If oR1.RecordCount > 0 Then
                ' The totals are reset here because they still hold the all-category sums from the
                ' first loop.
                donAmt80G = 0
                donEligibleAmt80G = 0
                donAmtOtherMode = 0
                donAmtCash = 0
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    donAmt80G += Val(oR1!Fig_1 & "")
                    donEligibleAmt80G += Val(oR1!fig_2 & "")
                    If Val(oR1!Fig_3 & "") = 0 Then
                        donAmtOtherMode += Val(oR1!Fig_1 & "")
                    Else
                        donAmtCash += Val(oR1!Fig_1 & "")
                    End If
                    oR1.MoveNext()
                Loop


                dr_Don100Percent = dt_Don100Percent.NewRow
                dr_Don100Percent("TotEligibleDon100Percent") = Val(donEligibleAmt80G)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    dr_Don100Percent("TotDon100PercentCash") = Val(donAmtCash)
                    dr_Don100Percent("TotDon100PercentOtherMode") = Val(donAmtOtherMode)
                End If

                dr_Don100Percent("TotDon100Percent") = Val(donAmt80G)
                dr_Don100Percent("Don100Percent_Id") = Val("947")
                dr_Don100Percent("Schedule80G_Id") = Val("946")
                dt_Don100Percent.Rows.Add(dr_Don100Percent)

                ' A second pass over the same static recordset. MoveFirst rewinds it, since the
                ' summing loop left it at EOF.
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    ' A row whose amount parses to zero adds nothing to the totals, and this check
                    ' keeps it from becoming a donee row.
                    If Val(oR1!Fig_1 & "") <> 0 Then
                        dr_DoneeWithPan = dt_DoneeWithPan.NewRow
                        dr_DoneeWithPan("DoneeWithPanName") = Trim(oR1!name & "")
                        dr_DoneeWithPan("DoneePAN") = Trim(oR1!fig_12 & "")
                        ' Of the two mode columns, one gets the amount and the other gets 0, using
                        ' the same Fig_3 rule as the totals. Both are skipped for years before
                        ' 2019.
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(oR1!fig_3 & "") = 0 Then
                                dr_DoneeWithPan("DonationAmtCash") = 0
                                dr_DoneeWithPan("DonationAmtOtherMode") = Val(oR1!Fig_1 & "")
                            Else
                                dr_DoneeWithPan("DonationAmtOtherMode") = 0
                                dr_DoneeWithPan("DonationAmtCash") = Val(oR1!Fig_1 & "")
                            End If
                        End If
                        dr_DoneeWithPan("DonationAmt") = Val(oR1!Fig_1 & "")
                        dr_DoneeWithPan("EligibleDonationAmt") = Val(oR1!fig_2 & "")
                        dr_DoneeWithPan("DoneewithPAN_Id") = Val(donCtr100)
                        dr_DoneeWithPan("Don100Percent_Id") = Val("947")
                        dt_DoneeWithPan.Rows.Add(dr_DoneeWithPan)

                        dr_AddressDetail = dt_AddressDetail.NewRow
                        ' Address text and city are copied as they are, with & "" turning nulls
                        ' into empty strings.
                        dr_AddressDetail("AddrDetail") = oR1!add & ""
                        dr_AddressDetail("CityOrTownOrDistrict") = oR1!city & ""
                        ' StateCode is whatever GetStateCode returns for the raw state text of
                        ' this row.
                        dr_AddressDetail("StateCode") = GetStateCode(oR1!state & "")
                        ' Val skips spaces and stops at the first non-digit, so "560 001" becomes
                        ' 560001 and a blank pin becomes 0.
                        dr_AddressDetail("PinCode") = Val(oR1!pin & "" & "")
                        dr_AddressDetail("DoneewithPAN_Id") = Val(donCtr100)
                        dt_AddressDetail.Rows.Add(dr_AddressDetail)
                        ' The counter advances only after both rows have used the value, so a
                        ' donee and its address always share one id.
                        donCtr100 += 1
                    End If
                    oR1.MoveNext()
                Loop
            End If
            ' Closed even when no rows matched, because the next Open on the same recordset object
            ' needs it closed first.
            oR1.Close()

            ' 80GB pass, with the same steps as 80GA. Its summary id is 948, its counter is
            ' donCtr50, and its donees link through Don50PercentNoApprReqd_Id.
            oR1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If oR1.RecordCount > 0 Then
                ' Reset again, since the totals now hold the 80GA sums.
                donAmt80G = 0
                donEligibleAmt80G = 0
                donAmtOtherMode = 0
                donAmtCash = 0
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    donAmt80G += Val(oR1!Fig_1 & "")
                    donEligibleAmt80G += Val(oR1!fig_2 & "")
                    If Val(oR1!Fig_3 & "") = 0 Then
                        donAmtOtherMode += Val(oR1!Fig_1 & "")
                    Else
                        donAmtCash += Val(oR1!Fig_1 & "")
                    End If
                    oR1.MoveNext()
                Loop
                dr_Don50PercentNoApprReqd = dt_Don50PercentNoApprReqd.NewRow
                ' The column names here differ from the 80GA table. Only the values and the link
                ' id follow the same pattern.
                dr_Don50PercentNoApprReqd("TotEligibleDon50Percent") = Val(donEligibleAmt80G)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    dr_Don50PercentNoApprReqd("TotDon50PercentNoApprReqdCash") = Val(donAmtCash)
                    dr_Don50PercentNoApprReqd("TotDon50PercentNoApprReqdOtherMode") = Val(donAmtOtherMode)
                End If
                dr_Don50PercentNoApprReqd("TotDon50PercentNoApprReqd") = Val(donAmt80G)
                dr_Don50PercentNoApprReqd("Don50PercentNoApprReqd_Id") = Val("948")
                dr_Don50PercentNoApprReqd("Schedule80G_Id") = Val("946")
                dt_Don50PercentNoApprReqd.Rows.Add(dr_Don50PercentNoApprReqd)

                ' The second walk over the 80GB rows writes the donee and address rows.
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    If Val(oR1!Fig_1 & "") <> 0 Then
                        dr_DoneeWithPan = dt_DoneeWithPan.NewRow
                        dr_DoneeWithPan("DoneeWithPanName") = Trim(oR1!name & "")
                        dr_DoneeWithPan("DoneePAN") = Trim(oR1!fig_12 & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(oR1!fig_3 & "") = 0 Then
                                dr_DoneeWithPan("DonationAmtCash") = 0
                                dr_DoneeWithPan("DonationAmtOtherMode") = Val(oR1!Fig_1 & "")
                            Else
                                dr_DoneeWithPan("DonationAmtOtherMode") = 0
                                dr_DoneeWithPan("DonationAmtCash") = Val(oR1!Fig_1 & "")
                            End If
                        End If
                        dr_DoneeWithPan("DonationAmt") = Val(oR1!Fig_1 & "")
                        dr_DoneeWithPan("EligibleDonationAmt") = Val(oR1!fig_2 & "")
                        ' Ids in this category come from donCtr50, separate from the 80GA counter.
                        dr_DoneeWithPan("DoneewithPAN_Id") = Val(donCtr50)
                        dr_DoneeWithPan("Don50PercentNoApprReqd_Id") = Val("948")
                        dt_DoneeWithPan.Rows.Add(dr_DoneeWithPan)

                        dr_AddressDetail = dt_AddressDetail.NewRow
                        dr_AddressDetail("AddrDetail") = oR1!add & ""
                        dr_AddressDetail("CityOrTownOrDistrict") = oR1!city & ""
                        dr_AddressDetail("StateCode") = GetStateCode(oR1!state & "")
                        dr_AddressDetail("PinCode") = Val(oR1!pin & "" & "")
                        dr_AddressDetail("DoneewithPAN_Id") = Val(donCtr50)
                        dt_AddressDetail.Rows.Add(dr_AddressDetail)
                        ' Only the 80GB counter moves here, so the other categories' numbering is
                        ' not affected.
                        donCtr50 += 1
                    End If
                    oR1.MoveNext()
                Loop
            End If
            ' Closed before the recordset is reused for 80GC.
            oR1.Close()

            ' 80GC pass, with summary id 949, counter donCtr100_apprrequd and link column
            ' Don100PercentApprReqd_Id.
            oR1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If oR1.RecordCount > 0 Then
                donAmt80G = 0
                donEligibleAmt80G = 0
                donAmtOtherMode = 0
                donAmtCash = 0
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    donAmt80G += Val(oR1!Fig_1 & "")
                    donEligibleAmt80G += Val(oR1!fig_2 & "")
                    If Val(oR1!Fig_3 & "") = 0 Then
                        donAmtOtherMode += Val(oR1!Fig_1 & "")
                    Else
                        donAmtCash += Val(oR1!Fig_1 & "")
                    End If
                    oR1.MoveNext()
                Loop
                ' This summary row reuses the totals just rebuilt from the 80GC rows only.
                dr_Don100PercentApprReqd = dt_Don100PercentApprReqd.NewRow
                dr_Don100PercentApprReqd("TotEligibleDon100PercentApprReqd") = Val(donEligibleAmt80G)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    dr_Don100PercentApprReqd("TotDon100PercentApprReqdCash") = Val(donAmtCash)
                    dr_Don100PercentApprReqd("TotDon100PercentApprReqdOtherMode") = Val(donAmtOtherMode)
                End If
                dr_Don100PercentApprReqd("TotDon100PercentApprReqd") = Val(donAmt80G)
                dr_Don100PercentApprReqd("Don100PercentApprReqd_Id") = Val("949")
                dr_Don100PercentApprReqd("Schedule80G_Id") = Val("946")
                dt_Don100PercentApprReqd.Rows.Add(dr_Don100PercentApprReqd)

                ' Rewinds the 80GC recordset for its donee pass.
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    If Val(oR1!Fig_1 & "") <> 0 Then
                        dr_DoneeWithPan = dt_DoneeWithPan.NewRow
                        dr_DoneeWithPan("DoneeWithPanName") = Trim(oR1!name & "")
                        dr_DoneeWithPan("DoneePAN") = Trim(oR1!fig_12 & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(oR1!fig_3 & "") = 0 Then
                                dr_DoneeWithPan("DonationAmtCash") = 0
                                dr_DoneeWithPan("DonationAmtOtherMode") = Val(oR1!Fig_1 & "")
                            Else
                                dr_DoneeWithPan("DonationAmtOtherMode") = 0
                                dr_DoneeWithPan("DonationAmtCash") = Val(oR1!Fig_1 & "")
                            End If
                        End If
                        dr_DoneeWithPan("DonationAmt") = Val(oR1!Fig_1 & "")
                        dr_DoneeWithPan("EligibleDonationAmt") = Val(oR1!fig_2 & "")
                        ' The donee and address rows of this category are keyed from
                        ' donCtr100_apprrequd.
                        dr_DoneeWithPan("DoneewithPAN_Id") = Val(donCtr100_apprrequd)
                        dr_DoneeWithPan("Don100PercentApprReqd_Id") = Val("949")
                        dt_DoneeWithPan.Rows.Add(dr_DoneeWithPan)

                        dr_AddressDetail = dt_AddressDetail.NewRow
                        dr_AddressDetail("AddrDetail") = oR1!add & ""
                        dr_AddressDetail("CityOrTownOrDistrict") = oR1!city & ""
                        dr_AddressDetail("StateCode") = GetStateCode(oR1!state & "")
                        dr_AddressDetail("PinCode") = Val(oR1!pin & "" & "")
                        dr_AddressDetail("DoneewithPAN_Id") = Val(donCtr100_apprrequd)
                        dt_AddressDetail.Rows.Add(dr_AddressDetail)
                        donCtr100_apprrequd += 1
                    End If
                    oR1.MoveNext()
                Loop
            End If
            ' Closed before the last reuse for 80GD.
            oR1.Close()

            ' 80GD pass, with summary id 950, counter donCtr50_apprrequd and link column
            ' Don50PercentApprReqd_Id.
            oR1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GD') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If oR1.RecordCount > 0 Then
                donAmt80G = 0
                donEligibleAmt80G = 0
                donAmtOtherMode = 0
                donAmtCash = 0
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    donAmt80G += Val(oR1!Fig_1 & "")
                    donEligibleAmt80G += Val(oR1!fig_2 & "")
                    If Val(oR1!Fig_3 & "") = 0 Then
                        donAmtOtherMode += Val(oR1!Fig_1 & "")
                    Else
                        donAmtCash += Val(oR1!Fig_1 & "")
                    End If
                    oR1.MoveNext()
                Loop
                ' This summary row is filled from the 80GD totals only.
                dr_Don50PercentApprReqd = dt_Don50PercentApprReqd.NewRow
                dr_Don50PercentApprReqd("TotEligibleDon50PercentApprReqd") = Val(donEligibleAmt80G)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    dr_Don50PercentApprReqd("TotDon50PercentApprReqdCash") = Val(donAmtCash)
                    dr_Don50PercentApprReqd("TotDon50PercentApprReqdOtherMode") = Val(donAmtOtherMode)
                End If
                dr_Don50PercentApprReqd("TotDon50PercentApprReqd") = Val(donAmt80G)
                dr_Don50PercentApprReqd("Don50PercentApprReqd_Id") = Val("950")
                dr_Don50PercentApprReqd("Schedule80G_Id") = Val("946")
                dt_Don50PercentApprReqd.Rows.Add(dr_Don50PercentApprReqd)

                ' Rewinds the 80GD recordset for its donee pass.
                oR1.MoveFirst()
                Do While oR1.EOF = False
                    If Val(oR1!Fig_1 & "") <> 0 Then
                        dr_DoneeWithPan = dt_DoneeWithPan.NewRow
                        dr_DoneeWithPan("DoneeWithPanName") = Trim(oR1!name & "")
                        dr_DoneeWithPan("DoneePAN") = Trim(oR1!fig_12 & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(oR1!fig_3 & "") = 0 Then
                                dr_DoneeWithPan("DonationAmtCash") = 0
                                dr_DoneeWithPan("DonationAmtOtherMode") = Val(oR1!Fig_1 & "")
                            Else
                                dr_DoneeWithPan("DonationAmtOtherMode") = 0
                                dr_DoneeWithPan("DonationAmtCash") = Val(oR1!Fig_1 & "")
                            End If
                        End If
                        dr_DoneeWithPan("DonationAmt") = Val(oR1!Fig_1 & "")
                        dr_DoneeWithPan("EligibleDonationAmt") = Val(oR1!fig_2 & "")
                        ' The donee id comes from donCtr50_apprrequd, and the address row below
                        ' reuses the same value.
                        dr_DoneeWithPan("DoneewithPAN_Id") = Val(donCtr50_apprrequd)
                        dr_DoneeWithPan("Don50PercentApprReqd_Id") = Val("950")
                        dt_DoneeWithPan.Rows.Add(dr_DoneeWithPan)

                        dr_AddressDetail = dt_AddressDetail.NewRow
                        dr_AddressDetail("AddrDetail") = oR1!add & ""
                        dr_AddressDetail("CityOrTownOrDistrict") = oR1!city & ""
                        dr_AddressDetail("StateCode") = GetStateCode(oR1!state & "")
                        dr_AddressDetail("PinCode") = Val(oR1!pin & "" & "")
                        dr_AddressDetail("DoneewithPAN_Id") = Val(donCtr50_apprrequd)
                        dt_AddressDetail.Rows.Add(dr_AddressDetail)
                        donCtr50_apprrequd += 1
                    End If
                    oR1.MoveNext()
                Loop
            End If
            ' Closes the last category recordset. oR1 is opened only inside the outer If, so this
            ' is its final close.
            oR1.Close()
        End If
        ' The outer recordset is closed and released whether or not any rows were found.
        [oR].Close()
        [oR] = Nothing
    End Sub

End Class

' Builds the donation-schedule rows of an in-memory DataSet from `ret_dep1` records selected by
' the current `Glcode`. One query over all four `d_type` codes (80GA to 80GD) produces a single
' Schedule80G summary row. If that query returns rows, each code is queried again on its own. Each
' code then gets a category total row plus one donee row and one matching address row per donor
' record. Every child row points back through fixed id values, so the Schedule80G row must exist
' before the category rows that reference it.
Imports ADODB
Imports System.Math
Partial Public Class clsMain

    ''' <summary>
    ''' Fills tables of `das` in place, so every named table must already exist in it; a missing
    ''' table name gives Nothing and the first `NewRow` on it fails. Relies on the class members
    ''' `Glcode`, `GlYear`, `con` and `TempRetFileSec` being set before the call.
    ''' </summary>
    Public Sub Schedule80G_Details(ByRef das As DataSet)
        Dim DGen As DataRow
        Dim DConA As DataTable
        Dim DConR As DataRow
        Dim DGF50NAR As DataTable
        Dim D50NAR As DataRow
        Dim DGF100AR As DataTable
        Dim D100AR As DataRow
        Dim DGF50AR As DataTable
        Dim D50AR As DataRow
        Dim DADF As DataRow
        Dim DACF As DataRow
        Dim RsADN As Recordset
        Dim RsACN As Recordset

        ' Running `DoneewithPAN_Id` for 80GA donees, starting at 948 and rising by one per donee
        ' written; for example, three 80GA donees get ids 948, 949 and 950.
        Dim iCnt As Double

        iCnt = 948
        ' Running `DoneewithPAN_Id` for 80GB donees, starting at 960; each of the four codes keeps
        ' its own counter and starting value.
        Dim iCntR As Double

        iCntR = 960
        ' Running `DoneewithPAN_Id` for 80GC donees, starting at 981.
        Dim iCntApr As Double

        iCntApr = 981

        ' Running `DoneewithPAN_Id` for 80GD donees, starting at 992.
        Dim iCntApr50 As Double

        iCntApr50 = 992

        'Schedule80G
        Dim DConS As DataTable

        DConS = New DataTable
        ' The `New DataTable` above is replaced at once; rows go into the table already held by
        ' `das`.
        DConS = das.Tables("Schedule80G")

        DConA = New DataTable
        DConA = das.Tables("Don100Percent")

        DGF50NAR = New DataTable
        DGF50NAR = das.Tables("Don50PercentNoApprReqd")

        DGF100AR = New DataTable
        DGF100AR = das.Tables("Don100PercentApprReqd")

        DGF50AR = New DataTable
        DGF50AR = das.Tables("Don50PercentApprReqd")

        Dim AdrF As DataTable
        Dim AdrC As DataTable
        AdrC = New DataTable
        ' Receives one row per donee; the address table below gets a partner row carrying the same
        ' `DoneewithPAN_Id`.
        AdrC = das.Tables("DoneeWithPan")

        AdrF = New DataTable
        AdrF = das.Tables("AddressDetail")
        ' These four accumulators are reused for the overall total and then for each code's total,
        ' so they are reset to zero before every category loop.
        Dim TDon100Percent As Double
        Dim TEDon100Percent As Double
        Dim TDon100PercentCash As Double
        Dim TDon100PercentOtherMode As Double
        TDon100Percent = 0
        TEDon100Percent = 0
        TDon100PercentCash = 0
        TDon100PercentOtherMode = 0
        RsADN = New ADODB.Recordset
        RsADN.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsACN = New ADODB.Recordset
        RsACN.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Apostrophes in `Glcode` are doubled so the code stays inside its SQL string literal. The
        ' filter `fig_1 <> '0'` is a text comparison, so it only drops rows whose `fig_1` text is
        ' exactly `0`.
        RsADN.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA' OR d_type='80GB' OR d_type='80GC' OR d_type='80GD') and fig_1 <>'0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The client-side static cursor gives a usable `RecordCount`; zero means no donation rows
        ' at all, which goes to the `Else` branch near the end.
        If RsADN.RecordCount > 0 Then
            RsADN.MoveFirst()
            Do While Not RsADN.EOF
                TDon100Percent = TDon100Percent + Val(RsADN.Fields("fig_1").Value & "")
                TEDon100Percent = TEDon100Percent + Val(RsADN.Fields("fig_2").Value & "")
                ' `Val` of a Null field joined to an empty string gives 0, so a missing `Fig_3`
                ' counts as other mode. For example, `fig_1` = 500 with `fig_3` = 0 adds 500 to
                ' other mode, while `fig_3` = 1 adds it to cash.
                If Val(RsADN.Fields("Fig_3").Value & "") = 0 Then
                    TDon100PercentOtherMode = TDon100PercentOtherMode + Val(RsADN.Fields("fig_1").Value & "")
                Else
                    TDon100PercentCash = TDon100PercentCash + Val(RsADN.Fields("fig_1").Value & "")
                End If

                RsADN.MoveNext()
            Loop
            ' The summary row is added before any category row, because category rows name
            ' `Schedule80G_Id` 946.
            DGen = DConS.NewRow

            DGen("TotalEligibleDonationsUs80G") = Val(TEDon100Percent)
            ' Only the first four characters of `GlYear` are read. "2019-20" gives 2019 and fills
            ' the cash and other-mode split; "2018-19" gives 2018 and leaves those columns at
            ' their defaults.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                DGen("TotalDonationsUs80GCash") = Val(TDon100PercentCash)
                DGen("TotalDonationsUs80GOtherMode") = Val(TDon100PercentOtherMode)
            End If
            DGen("TotalDonationsUs80G") = Val(TDon100Percent)
            ' Fixed id 946 is the key every category row repeats in its `Schedule80G_Id` column.
            DGen("Schedule80G_Id") = Val("946")
            DGen("ZALVERIX4S_Id") = Val("1")
            DConS.Rows.Add(DGen)

            ' Opened only inside the non-empty branch, so each per-code query runs only when the
            ' combined query found rows.
            RsACN.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GA') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsACN.RecordCount > 0 Then
                ' Totals are reset here, inside the `RecordCount` check, so a code with no rows
                ' adds no category row and its counters stay unchanged.
                TDon100Percent = 0
                TEDon100Percent = 0
                TDon100PercentCash = 0
                TDon100PercentOtherMode = 0
                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    TDon100Percent = TDon100Percent + Val(RsACN.Fields("fig_1").Value & "")
                    TEDon100Percent = TEDon100Percent + Val(RsACN.Fields("fig_2").Value & "")
                    If Val(RsACN.Fields("Fig_3").Value & "") = 0 Then
                        TDon100PercentOtherMode = TDon100PercentOtherMode + Val(RsACN.Fields("fig_1").Value & "")
                    Else
                        TDon100PercentCash = TDon100PercentCash + Val(RsACN.Fields("fig_1").Value & "")
                    End If
                    RsACN.MoveNext()
                Loop

                ' The category row uses fixed id 947, and each donee row of this code repeats 947
                ' as its parent key.
                DConR = DConA.NewRow
                DConR("TotEligibleDon100Percent") = Val(TEDon100Percent)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    DConR("TotDon100PercentCash") = Val(TDon100PercentCash)
                    DConR("TotDon100PercentOtherMode") = Val(TDon100PercentOtherMode)
                End If

                DConR("TotDon100Percent") = Val(TDon100Percent)
                DConR("Don100Percent_Id") = Val("947")
                DConR("Schedule80G_Id") = Val("946")
                DConA.Rows.Add(DConR)

                ' A second pass over the same static recordset writes the per-donee detail after
                ' the total has been added.
                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    ' This repeats the zero check numerically, so values such as "0.00" or an
                    ' empty `fig_1` that passed the text filter are skipped. Skipped rows consume
                    ' no id.
                    If Not Val(RsACN.Fields("fig_1").Value & "") = 0 Then
                        DADF = AdrC.NewRow

                        DADF("DoneeWithPanName") = Trim(RsACN.Fields("name").Value & "")
                        DADF("DoneePAN") = Trim(RsACN.Fields("fig_12").Value & "")
                        ' The same year rule as the summary row applies. A donee's amount goes
                        ' wholly to cash or wholly to other mode, never split, and the other
                        ' column is set to 0.
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(RsACN.Fields("fig_3").Value & "") = 0 Then
                                DADF("DonationAmtCash") = 0
                                DADF("DonationAmtOtherMode") = Val(RsACN.Fields("fig_1").Value & "")
                            Else
                                DADF("DonationAmtOtherMode") = 0
                                DADF("DonationAmtCash") = Val(RsACN.Fields("fig_1").Value & "")
                            End If

                        End If
                        DADF("DonationAmt") = Val(RsACN.Fields("fig_1").Value & "")
                        DADF("EligibleDonationAmt") = Val(RsACN.Fields("fig_2").Value & "")

                        ' The same id is written to the address row below, which is what pairs the
                        ' two rows.
                        DADF("DoneewithPAN_Id") = Val(iCnt)
                        DADF("Don100Percent_Id") = Val("947")

                        AdrC.Rows.Add(DADF)

                        ' The address text, city and pin are copied as stored. The state text goes
                        ' through `GetStateCode`.
                        DACF = AdrF.NewRow

                        DACF("AddrDetail") = RsACN.Fields("add").Value & ""
                        DACF("CityOrTownOrDistrict") = RsACN.Fields("city").Value & ""
                        DACF("StateCode") = GetStateCode(RsACN.Fields("state").Value & "")
                        ' `Val` reads leading digits only, so "560001" becomes 560001, and a blank
                        ' or non-numeric pin becomes 0.
                        DACF("PinCode") = Val(RsACN.Fields("pin").Value & "" & "")
                        DACF("DoneewithPAN_Id") = Val(iCnt)


                        AdrF.Rows.Add(DACF)
                        ' The counter advances only after both rows are added, so each donee and
                        ' its address share one id.
                        iCnt = iCnt + 1
                    End If
                    RsACN.MoveNext()
                Loop
            End If
            ' Closing frees `RsACN` for reuse by the next code's query; the same recordset object
            ' is opened four times in turn.
            RsACN.Close()


            ' 80GB repeats the 80GA pattern, writing into `Don50PercentNoApprReqd` with category
            ' id 948 and donee ids from `iCntR`.
            RsACN.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GB') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsACN.RecordCount > 0 Then
                TDon100Percent = 0
                TEDon100Percent = 0
                TDon100PercentCash = 0
                TDon100PercentOtherMode = 0

                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    TDon100Percent = TDon100Percent + Val(RsACN.Fields("fig_1").Value & "")
                    TEDon100Percent = TEDon100Percent + Val(RsACN.Fields("fig_2").Value & "")
                    If Val(RsACN.Fields("Fig_3").Value & "") = 0 Then
                        TDon100PercentOtherMode = TDon100PercentOtherMode + Val(RsACN.Fields("fig_1").Value & "")
                    Else
                        TDon100PercentCash = TDon100PercentCash + Val(RsACN.Fields("fig_1").Value & "")
                    End If
                    RsACN.MoveNext()
                Loop

                ' The 80GB sums are still held in the variables named for the 100 percent case;
                ' only the target columns differ.
                D50NAR = DGF50NAR.NewRow
                D50NAR("TotEligibleDon50Percent") = Val(TEDon100Percent)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    D50NAR("TotDon50PercentNoApprReqdCash") = Val(TDon100PercentCash)
                    D50NAR("TotDon50PercentNoApprReqdOtherMode") = Val(TDon100PercentOtherMode)
                End If
                D50NAR("TotDon50PercentNoApprReqd") = Val(TDon100Percent)
                D50NAR("Don50PercentNoApprReqd_Id") = Val("948")
                D50NAR("Schedule80G_Id") = Val("946")
                DGF50NAR.Rows.Add(D50NAR)

                ' The detail pass tags each donee with `Don50PercentNoApprReqd_Id` 948 so it links
                ' to the category row just added.
                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    If Not Val(RsACN.Fields("fig_1").Value & "") = 0 Then
                        DADF = AdrC.NewRow

                        DADF("DoneeWithPanName") = Trim(RsACN.Fields("name").Value & "")
                        DADF("DoneePAN") = Trim(RsACN.Fields("fig_12").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(RsACN.Fields("fig_3").Value & "") = 0 Then
                                DADF("DonationAmtCash") = 0
                                DADF("DonationAmtOtherMode") = Val(RsACN.Fields("fig_1").Value & "")
                            Else
                                DADF("DonationAmtOtherMode") = 0
                                DADF("DonationAmtCash") = Val(RsACN.Fields("fig_1").Value & "")
                            End If

                        End If
                        DADF("DonationAmt") = Val(RsACN.Fields("fig_1").Value & "")
                        DADF("EligibleDonationAmt") = Val(RsACN.Fields("fig_2").Value & "")

                        ' Because the id comes from `iCntR`, 80GB donee ids run from 960 upward,
                        ' independent of how many 80GA donees were written.
                        DADF("DoneewithPAN_Id") = Val(iCntR)
                        DADF("Don50PercentNoApprReqd_Id") = Val("948")
                        AdrC.Rows.Add(DADF)

                        DACF = AdrF.NewRow

                        DACF("AddrDetail") = RsACN.Fields("add").Value & ""
                        DACF("CityOrTownOrDistrict") = RsACN.Fields("city").Value & ""
                        DACF("StateCode") = GetStateCode(RsACN.Fields("state").Value & "")
                        DACF("PinCode") = Val(RsACN.Fields("pin").Value & "" & "")
                        DACF("DoneewithPAN_Id") = Val(iCntR)
                        AdrF.Rows.Add(DACF)


                        iCntR = iCntR + 1
                    End If
                    RsACN.MoveNext()
                Loop
            End If
            RsACN.Close()

            ' 80GC follows the same steps into `Don100PercentApprReqd`, with category id 949 and
            ' donee ids from `iCntApr`.
            RsACN.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GC') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsACN.RecordCount > 0 Then
                TDon100Percent = 0
                TEDon100Percent = 0
                TDon100PercentCash = 0
                TDon100PercentOtherMode = 0

                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    TDon100Percent = TDon100Percent + Val(RsACN.Fields("fig_1").Value & "")
                    TEDon100Percent = TEDon100Percent + Val(RsACN.Fields("fig_2").Value & "")
                    If Val(RsACN.Fields("Fig_3").Value & "") = 0 Then
                        TDon100PercentOtherMode = TDon100PercentOtherMode + Val(RsACN.Fields("fig_1").Value & "")
                    Else
                        TDon100PercentCash = TDon100PercentCash + Val(RsACN.Fields("fig_1").Value & "")
                    End If
                    RsACN.MoveNext()
                Loop

                ' The total row carries `Schedule80G_Id` 946, like every other category row.
                D100AR = DGF100AR.NewRow
                D100AR("TotEligibleDon100PercentApprReqd") = Val(TEDon100Percent)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    D100AR("TotDon100PercentApprReqdCash") = Val(TDon100PercentCash)
                    D100AR("TotDon100PercentApprReqdOtherMode") = Val(TDon100PercentOtherMode)
                End If
                D100AR("TotDon100PercentApprReqd") = Val(TDon100Percent)
                D100AR("Don100PercentApprReqd_Id") = Val("949")
                D100AR("Schedule80G_Id") = Val("946")

                DGF100AR.Rows.Add(D100AR)


                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    If Not Val(RsACN.Fields("fig_1").Value & "") = 0 Then
                        DADF = AdrC.NewRow

                        DADF("DoneeWithPanName") = Trim(RsACN.Fields("name").Value & "")
                        DADF("DoneePAN") = Trim(RsACN.Fields("fig_12").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(RsACN.Fields("fig_3").Value & "") = 0 Then
                                DADF("DonationAmtCash") = 0
                                DADF("DonationAmtOtherMode") = Val(RsACN.Fields("fig_1").Value & "")
                            Else
                                DADF("DonationAmtOtherMode") = 0
                                DADF("DonationAmtCash") = Val(RsACN.Fields("fig_1").Value & "")
                            End If

                        End If
                        DADF("DonationAmt") = Val(RsACN.Fields("fig_1").Value & "")
                        DADF("EligibleDonationAmt") = Val(RsACN.Fields("fig_2").Value & "")

                        ' For example, two 80GC donees receive ids 981 and 982, and their address
                        ' rows receive the same two values.
                        DADF("DoneewithPAN_Id") = Val(iCntApr)
                        DADF("Don100PercentApprReqd_Id") = Val("949")

                        AdrC.Rows.Add(DADF)

                        DACF = AdrF.NewRow

                        DACF("AddrDetail") = RsACN.Fields("add").Value & ""
                        DACF("CityOrTownOrDistrict") = RsACN.Fields("city").Value & ""
                        DACF("StateCode") = GetStateCode(RsACN.Fields("state").Value & "")
                        DACF("PinCode") = Val(RsACN.Fields("pin").Value & "" & "")
                        DACF("DoneewithPAN_Id") = Val(iCntApr)

                        AdrF.Rows.Add(DACF)

                        iCntApr = iCntApr + 1
                    End If
                    RsACN.MoveNext()
                Loop
            End If
            RsACN.Close()
            ' 80GD is the last code, writing into `Don50PercentApprReqd` with category id 950 and
            ' donee ids from `iCntApr50`.
            RsACN.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='80GD') and fig_1 <> '0'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RsACN.RecordCount > 0 Then
                TDon100Percent = 0
                TEDon100Percent = 0
                TDon100PercentCash = 0
                TDon100PercentOtherMode = 0

                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    TDon100Percent = TDon100Percent + Val(RsACN.Fields("fig_1").Value & "")
                    TEDon100Percent = TEDon100Percent + Val(RsACN.Fields("fig_2").Value & "")
                    If Val(RsACN.Fields("Fig_3").Value & "") = 0 Then
                        TDon100PercentOtherMode = TDon100PercentOtherMode + Val(RsACN.Fields("fig_1").Value & "")
                    Else
                        TDon100PercentCash = TDon100PercentCash + Val(RsACN.Fields("fig_1").Value & "")
                    End If
                    RsACN.MoveNext()
                Loop

                ' This row is added only when 80GD has rows, so any category table can end up
                ' empty while Schedule80G still has its summary row.
                D50AR = DGF50AR.NewRow
                D50AR("TotEligibleDon50PercentApprReqd") = Val(TEDon100Percent)
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    D50AR("TotDon50PercentApprReqdCash") = Val(TDon100PercentCash)
                    D50AR("TotDon50PercentApprReqdOtherMode") = Val(TDon100PercentOtherMode)
                End If
                D50AR("TotDon50PercentApprReqd") = Val(TDon100Percent)
                D50AR("Don50PercentApprReqd_Id") = Val("950")
                D50AR("Schedule80G_Id") = Val("946")

                DGF50AR.Rows.Add(D50AR)

                RsACN.MoveFirst()
                Do While Not RsACN.EOF
                    If Not Val(RsACN.Fields("fig_1").Value & "") = 0 Then
                        DADF = AdrC.NewRow

                        DADF("DoneeWithPanName") = Trim(RsACN.Fields("name").Value & "")
                        DADF("DoneePAN") = Trim(RsACN.Fields("fig_12").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            If Val(RsACN.Fields("fig_3").Value & "") = 0 Then
                                DADF("DonationAmtCash") = 0
                                DADF("DonationAmtOtherMode") = Val(RsACN.Fields("fig_1").Value & "")
                            Else
                                DADF("DonationAmtOtherMode") = 0
                                DADF("DonationAmtCash") = Val(RsACN.Fields("fig_1").Value & "")
                            End If

                        End If
                        DADF("DonationAmt") = Val(RsACN.Fields("fig_1").Value & "")
                        DADF("EligibleDonationAmt") = Val(RsACN.Fields("fig_2").Value & "")

                        ' The 80GD donee ids start at 992; each address row below copies the same
                        ' value.
                        DADF("DoneewithPAN_Id") = Val(iCntApr50)
                        DADF("Don50PercentApprReqd_Id") = Val("950")
                        AdrC.Rows.Add(DADF)

                        DACF = AdrF.NewRow

                        DACF("AddrDetail") = RsACN.Fields("add").Value & ""
                        DACF("CityOrTownOrDistrict") = RsACN.Fields("city").Value & ""
                        DACF("StateCode") = GetStateCode(RsACN.Fields("state").Value & "")
                        DACF("PinCode") = Val(RsACN.Fields("pin").Value & "" & "")
                        DACF("DoneewithPAN_Id") = Val(iCntApr50)
                        AdrF.Rows.Add(DACF)

                        iCntApr50 = iCntApr50 + 1
                    End If
                    RsACN.MoveNext()
                Loop
            End If
            ' After this close, only `RsADN` remains open, and it is closed once at the end on
            ' both branches.
            RsACN.Close()
        Else
            ' With no donation rows, a zero-valued summary row is written only when
            ' `TempRetFileSec` is "21". Otherwise no Schedule80G row and no category or donee rows
            ' are produced. The zero row sets the cash and other-mode columns regardless of
            ' `GlYear`.
            If TempRetFileSec = "21" Then

                DGen = DConS.NewRow
                DGen("TotalEligibleDonationsUs80G") = 0
                DGen("TotalDonationsUs80GCash") = 0
                DGen("TotalDonationsUs80GOtherMode") = 0
                DGen("TotalDonationsUs80G") = 0

                DGen("Schedule80G_Id") = Val("946")
                DGen("ZALVERIX4S_Id") = Val("1")
                DConS.Rows.Add(DGen)
            End If
        End If

        ' `RsADN` was opened on both paths, so it is closed here whether or not any rows were
        ' found.
        RsADN.Close()
        RsADN = Nothing

    End Sub

End Class

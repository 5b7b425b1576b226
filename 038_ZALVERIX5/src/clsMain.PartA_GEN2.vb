' Builds the PartA_GEN2 section of a caller-supplied DataSet from database rows keyed on the
' shared Glcode. The year in the first four characters of GlYear decides which tables and columns
' are filled. A single method reads the main return row from ret_1, nature-of-business and partner
' rows from ret_DEP1, and flag rows from efile, all over the open connection con. It then writes
' one PartA_GEN2 row and its child rows in AuditInfo, AuditDetails, NatOfBus, Business or
' NatureOfBusiness, Trade, PartnerOrMemberInfo and an address table. Child rows point to the
' parent through the fixed id 3, and each partner points to its address row through a running
' number from 801. The shared fields Temp44AB and Temp92e are also set along the way, and nothing
' is written when ret_1 has no row for the code.
Partial Public Class clsMain
    Sub PartA_GEN2_Details(ByRef das As DataSet)

        ' The new DataTable is replaced at once by the dataset's own table, so rows go into das.
        ' Each named table must already exist in das, because DataSet.Tables returns Nothing for
        ' an unknown name and the later NewRow would then fail.
        Dim dtAuditDetails As New DataTable
        Dim drAuditDetails As DataRow
        dtAuditDetails = das.Tables("AuditDetails")

        Dim dtPartA_GEN2 As New DataTable
        Dim drPartA_GEN2 As DataRow
        dtPartA_GEN2 = das.Tables("PartA_GEN2")

        Dim dtAuditInfo As New DataTable
        Dim drAuditInfo As DataRow
        dtAuditInfo = das.Tables("AuditInfo")

        Dim dtNatOfBus As New DataTable
        Dim drNatOfBus As DataRow
        dtNatOfBus = das.Tables("NatOfBus")

        Dim dtBusiness As New DataTable
        Dim drBusiness As DataRow
        ' For years from 2016, business rows go to NatureOfBusiness with a trade name. Earlier
        ' years use Business, with a matching Trade row linked by Business_Id.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            dtBusiness = das.Tables("NatureOfBusiness")
        Else
            dtBusiness = das.Tables("Business")
        End If


        Dim dtAddressDetailWithZipCode As New DataTable
        Dim drAddressDetailWithZipCode As DataRow
        ' The partner address table switches at 2017, which is the same year from which each
        ' address row also gets a CountryCode.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            dtAddressDetailWithZipCode = das.Tables("AddressDetail")
        Else
            dtAddressDetailWithZipCode = das.Tables("AddressDetailWithZipCode")
        End If

        Dim dtTrade As New DataTable
        Dim drTrade As DataRow
        dtTrade = das.Tables("Trade")

        Dim dtPartnerOrMemberInfo As New DataTable
        Dim drPartnerOrMemberInfo As DataRow
        dtPartnerOrMemberInfo = das.Tables("PartnerOrMemberInfo")

        ' In VB.NET, As New in a multi-name Dim creates a separate new instance for every name in
        ' the list, so these six recordsets are independent.
        Dim rs_A, rs_Res, rs_Aop, rs, rs1, rs2 As New ADODB.Recordset
        Dim intSlno As Integer
        Dim dbPart As Double

        Dim dblTemp As Double
        ' Client-side cursors, opened static and optimistic, give the RecordCount that
        ' the checks below depend on.
        rs_A.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value stays inside the SQL string literal,
        ' and every query below repeats this pattern.
        rs_A.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        rs_Res.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs_Aop.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' rs_Res holds the NAT rows and rs_Aop holds the PART rows, both ordered by SLNO, so that
        ' order also fixes the order and ids of the rows generated from them.
        rs_Res.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='NAT' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        rs_Aop.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='PART' ORDER BY SLNO", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' dbPart is the running Business_Id used for years before 2016. The first kept business
        ' row gets 903, the next gets 904, and so on.
        dbPart = 903

        ' All output depends on a ret_1 row for the code, and only its first row is read.
        If rs_A.RecordCount > 0 Then
            rs_A.MoveFirst()

            drPartA_GEN2 = dtPartA_GEN2.NewRow
            drPartA_GEN2("PartA_GEN2_Id") = Val("3")

            ' Val turns an empty or non-numeric field into 0, so only a stored 1 gives "Y" and
            ' anything else gives "N". The same mapping is used for the other flag fields.
            drPartA_GEN2("LiableSec44AAflg") = IIf(Val(rs_A.Fields("Q_44AA").Value & "") = 1, "Y", "N")
            ' From 2020, both flags default to "N" and can change only through the ret_PGBP check
            ' below.
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then

                drPartA_GEN2("IncDclrdUs") = "N"
                drPartA_GEN2("TotalSalesExcOneCr") = "N"

                rs.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then

                    ' IncDclrdUs becomes "Y" only when FIG_2535 + FIG_2536 + FIG_2537 equals
                    ' FIG_A37. For example, 100 + 50 + 0 against 150 gives "Y", while against 200
                    ' it gives "N" and the R44AB_2020 efile row is then read. Empty fields count
                    ' as 0, so four empty fields also give "Y".
                    If Not (Val(rs.Fields("FIG_2535").Value & "") + Val(rs.Fields("FIG_2536").Value & "") + Val(rs.Fields("FIG_2537").Value & "") = Val(rs.Fields("FIG_A37").Value & "")) Then
                        drPartA_GEN2("IncDclrdUs") = "N"

                        ' rs is reused for the efile query, so it is closed first. The later Close
                        ' then shuts whichever of the two queries is still open.
                        rs.Close()
                        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'R44AB_2020'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs.RecordCount > 0 Then
                            ' txt1 is copied as stored. Only the exact value "Y" fills the two
                            ' agreement fields, which start as "N" and take txt2 or txt3 when
                            ' those are non-empty.
                            drPartA_GEN2("TotalSalesExcOneCr") = rs.Fields("txt1").Value & ""
                            If rs.Fields("txt1").Value & "" = "Y" Then
                                drPartA_GEN2("AgrOFAllAmtsRcvd") = "N"
                                drPartA_GEN2("AgrOFAllPayMade") = "N"

                                If rs.Fields("txt2").Value & "" <> "" Then
                                    drPartA_GEN2("AgrOFAllAmtsRcvd") = rs.Fields("txt2").Value & ""
                                End If
                                If rs.Fields("txt3").Value & "" <> "" Then
                                    drPartA_GEN2("AgrOFAllPayMade") = rs.Fields("txt3").Value & ""
                                End If
                            End If
                        End If

                    Else
                        drPartA_GEN2("IncDclrdUs") = "Y"

                    End If

                End If

                rs.Close()

            End If
            drPartA_GEN2("LiableSec44ABflg") = IIf(Val(rs_A.Fields("Q_44AB_A").Value & "") = 1, "Y", "N")

            ' From 2013, "Y" needs both Q_44AB_A = 1 and a non-empty auditor name. Otherwise,
            ' years before 2017 always get "N". From 2017 the flag gets "N" only when liable but
            ' unnamed, and stays unset when Q_44AB_A is not 1.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                If Val(rs_A.Fields("Q_44AB_A").Value & "") = 1 And rs_A.Fields("a_name").Value & "" <> "" Then
                    drPartA_GEN2("AuditedByAccountantFlg") = "Y"
                Else
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        If Val(rs_A.Fields("Q_44AB_A").Value & "") = 1 Then
                            drPartA_GEN2("AuditedByAccountantFlg") = "N"
                        End If
                    Else
                        drPartA_GEN2("AuditedByAccountantFlg") = "N"
                    End If
                End If

            End If

            ' Only the first PART row's fig_2 decides this flag, because rs_Aop has not been moved
            ' since it was opened.
            If rs_Aop.RecordCount > 0 Then
                drPartA_GEN2("PrevYrMemPartChange") = IIf(Val(rs_Aop.Fields("fig_2").Value & "") = 1, "Y", "N")
            Else
                drPartA_GEN2("PrevYrMemPartChange") = "N"
            End If
            drPartA_GEN2("ZALVERIX5_Id") = Val("1")

            ' For 2013 alone, the "NO" default is immediately replaced by the Q_92E check, so
            ' Q_92E = 1 yields "YES".
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                drPartA_GEN2("RepSec92EFlag") = "NO"

                drPartA_GEN2("RepSec92EFlag") = IIf(Val(rs_A.Fields("Q_92E").Value & "") = 1, "YES", "NO")

            End If
            ' From 2017, the flag is "Y" whenever any D_92E efile row exists for the code, and the
            ' row's content is not read.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                drPartA_GEN2("LiableSec92Eflg") = "N"
                Dim rs3 As New ADODB.Recordset
                rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rs3.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_92E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs3.RecordCount > 0 Then
                    drPartA_GEN2("LiableSec92Eflg") = "Y"
                End If
                rs3.Close()
                rs3 = Nothing
            End If
            ' The parent row is added only after every flag above is set. Columns skipped for the
            ' current year keep the table's default.
            dtPartA_GEN2.Rows.Add(drPartA_GEN2)

            ' An AuditInfo row needs both Q_44AB_A = 1 and a non-empty A_NAME. Temp44AB is set to
            ' "Y" only in that case and is not cleared here otherwise.
            If Val(rs_A.Fields("Q_44AB_A").Value & "") = 1 Then
                If rs_A.Fields("A_NAME").Value & "" <> "" Then
                    Temp44AB = "Y"
                    drAuditInfo = dtAuditInfo.NewRow
                    drAuditInfo("AuditorName") = rs_A.Fields("A_NAME").Value & ""
                    drAuditInfo("AuditorMemNo") = rs_A.Fields("A_MEMNO").Value & ""
                    drAuditInfo("AudFrmName") = rs_A.Fields("A_FIRM").Value & ""
                    drAuditInfo("AudFrmPAN") = rs_A.Fields("A_PAN").Value & ""
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        ' A seven-character nat_oth gets a leading "0", so "1234567" becomes
                        ' "01234567". Values of any other length are copied unchanged.
                        drAuditInfo("AudFrmRegNo") = IIf(Len(rs_A.Fields("nat_oth").Value & "") = 7, "0", "") & rs_A.Fields("nat_oth").Value & ""
                    End If
                    drAuditInfo("AuditDate") = MdaDate(rs_A.Fields("Q_44AB_A_DATE").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_Furn'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rs2.RecordCount > 0 Then
                            ' The first D_Furn row's txt1 is stored as is, without the date
                            ' reordering applied to the audit detail rows below.
                            drAuditInfo("AuditReportFurnishDate") = rs2.Fields("txt1").Value & ""

                        End If
                        rs2.Close()
                    End If
                    ' This condition holds only for the year 2012.
                    If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2013 Then
                        drAuditInfo("RepSec92EFlag") = "NO"
                    End If

                    drAuditInfo("PartA_GEN2_Id") = Val("3")
                    dtAuditInfo.Rows.Add(drAuditInfo)
                End If
            End If

            ' rs92E is reused for several efile queries in turn, and each Open is matched by a
            ' Close before the next Open.
            Dim rs92E As New ADODB.Recordset
            rs92E.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' A 92E audit detail row is written only for years 2013 through 2016. It uses just the
            ' first D_92E row and also sets the shared Temp92e.
            If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2017 Then
                rs92E.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_92E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs92E.RecordCount > 0 Then
                    rs92E.MoveFirst()
                    drAuditDetails = dtAuditDetails.NewRow
                    drAuditDetails("AuditedSection") = "92E"
                    Temp92e = "Y"
                    ' txt1 is read by position: characters 1–2 as the day, 4–5 as the month and
                    ' 7–10 as the year. For example, "31-03-2016" becomes "2016-03-31", and the
                    ' separators at positions 3 and 6 are dropped.
                    drAuditDetails("DateOfAudit") = Mid(rs92E.Fields("txt1").Value, 7, 4) & "-" & Mid(rs92E.Fields("txt1").Value, 4, 2) & "-" & Mid(rs92E.Fields("txt1").Value, 1, 2)
                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        drAuditDetails("AuditFlag") = "Y"
                    End If

                    drAuditDetails("PartA_GEN2_Id") = Val("3")
                    dtAuditDetails.Rows.Add(drAuditDetails)
                End If
                rs92E.Close()
            End If


            ' From 2014, the first D_MAT row gives one 115JC detail row. Each remaining D_M6 row
            ' then gives its own detail row, named by txt1 and dated from txt2 in the same
            ' day-month-year order.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                rs92E.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_MAT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs92E.RecordCount > 0 Then
                    rs92E.MoveFirst()
                    drAuditDetails = dtAuditDetails.NewRow
                    drAuditDetails("AuditedSection") = "115JC"
                    drAuditDetails("DateOfAudit") = Mid(rs92E.Fields("txt1").Value, 7, 4) & "-" & Mid(rs92E.Fields("txt1").Value, 4, 2) & "-" & Mid(rs92E.Fields("txt1").Value, 1, 2)
                    drAuditDetails("PartA_GEN2_Id") = Val("3")

                    If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                        drAuditDetails("AuditFlag") = "Y"
                    End If
                    dtAuditDetails.Rows.Add(drAuditDetails)
                End If
                rs92E.Close()

                ' D_M6 rows whose txt1 is one of the three listed act names are excluded by the
                ' query itself.
                rs92E.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_M6' and (txt1 <> 'LLP Act' and txt1 <> 'MPT Act' and txt1 <> 'MCS Act')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs92E.RecordCount > 0 Then
                    rs92E.MoveFirst()
                    Do While Not rs92E.EOF

                        drAuditDetails = dtAuditDetails.NewRow
                        drAuditDetails("AuditedSection") = rs92E.Fields("txt1").Value
                        drAuditDetails("DateOfAudit") = Mid(rs92E.Fields("txt2").Value, 7, 4) & "-" & Mid(rs92E.Fields("txt2").Value, 4, 2) & "-" & Mid(rs92E.Fields("txt2").Value, 1, 2)
                        drAuditDetails("PartA_GEN2_Id") = Val("3")
                        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                            drAuditDetails("AuditFlag") = "Y"
                        End If
                        dtAuditDetails.Rows.Add(drAuditDetails)
                        rs92E.MoveNext()
                    Loop

                End If
                rs92E.Close()

            End If

            ' One NatOfBus parent with id 902 is added whenever any NAT row exists, even if every
            ' FIG_1 is blank. After that, only rows with a non-blank FIG_1 produce a business row.
            If rs_Res.RecordCount > 0 Then
                rs_Res.MoveFirst()
                drNatOfBus = dtNatOfBus.NewRow
                drNatOfBus("NatOfBus_Id") = Val("902")
                drNatOfBus("PartA_GEN2_Id") = Val("3")
                dtNatOfBus.Rows.Add(drNatOfBus)
                Do While Not rs_Res.EOF
                    If Trim(rs_Res.Fields("FIG_1").Value & "") <> "" Then
                        drBusiness = dtBusiness.NewRow
                        drBusiness("Code") = rs_Res.Fields("FIG_1").Value & ""
                        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                            drBusiness("TradeName1") = rs_Res.Fields("DESCR").Value & ""
                        Else
                            drBusiness("Business_Id") = Val(dbPart)

                        End If

                        drBusiness("NatOfBus_Id") = Val("902")

                        dtBusiness.Rows.Add(drBusiness)

                        ' Before 2016, each business row gets a Trade row with the same
                        ' Business_Id, named from grp. dbPart grows only for kept rows, so skipped
                        ' blank rows leave no gap in the ids.
                        If Val(Mid(GlYear, 1, 4)) < 2016 Then
                            drTrade = dtTrade.NewRow
                            drTrade("TradeNameOrDescription") = rs_Res.Fields("grp").Value & ""
                            drTrade("Business_Id") = Val(dbPart)
                            dtTrade.Rows.Add(drTrade)
                        End If
                        dbPart = dbPart + 1
                    End If

                    rs_Res.MoveNext()
                Loop
            End If
            ' Partner rows are numbered 801, 802 and so on. Rows with a blank name are skipped and
            ' use no number.
            intSlno = 801
            If rs_Aop.RecordCount > 0 Then
                rs_Aop.MoveFirst()
                Do While Not rs_Aop.EOF
                    If Trim(rs_Aop.Fields("name").Value & "") <> "" Then


                        drPartnerOrMemberInfo = dtPartnerOrMemberInfo.NewRow
                        drPartnerOrMemberInfo("PartnerOrMemberName") = Trim(rs_Aop.Fields("name").Value & "")
                        If Trim(rs_Aop.Fields("descr").Value & "") <> "" Then drPartnerOrMemberInfo("PAN") = rs_Aop.Fields("descr").Value & ""

                        If Trim(rs_Aop.Fields("fig_8").Value & "") <> "" And Val(Mid(GlYear, 1, 4)) >= 2014 Then drPartnerOrMemberInfo("LLPIdentificationNo") = rs_Aop.Fields("fig_8").Value & ""
                        If Trim(rs_Aop.Fields("fig_13").Value & "") <> "" And Val(Mid(GlYear, 1, 4)) >= 2017 Then drPartnerOrMemberInfo("AadhaarCardNo") = rs_Aop.Fields("fig_13").Value & ""
                        ' Val makes an empty or non-numeric share 0.
                        drPartnerOrMemberInfo("SharePercentage") = Val(rs_Aop.Fields("fig_1").Value & "")

                        drPartnerOrMemberInfo("PartnerOrMemberInfo_Id") = Val(intSlno)
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            dblTemp = 0
                            ' This sum covers every PART row with fig_10 = 'f', not only the
                            ' current partner, and it is recomputed for each partner. For example,
                            ' two such rows with shares 30 and 20 give "YES" and "50" on every
                            ' partner row.
                            rs2.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='PART' and fig_10 = 'f'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                            If rs2.RecordCount > 0 Then
                                rs2.MoveFirst()
                                Do While Not rs2.EOF
                                    dblTemp += Val(rs2.Fields("fig_1").Value & "")
                                    rs2.MoveNext()
                                Loop
                            End If
                            rs2.Close()
                            If dblTemp = 0 Then
                                drPartnerOrMemberInfo("PartnerForeignCompFlg") = "NO"
                                drPartnerOrMemberInfo("PercentageOfShareForeignComp") = "0"

                            Else
                                drPartnerOrMemberInfo("PartnerForeignCompFlg") = "YES"
                                ' The "###0" format rounds to a whole number, so 12.6 is written
                                ' as "13".
                                drPartnerOrMemberInfo("PercentageOfShareForeignComp") = Format(dblTemp, "###0")
                            End If


                            ' Only the first PART row's fig_9 is read, so every partner receives
                            ' the same TotIncFrmMemberOfAop value.
                            rs2.Open("select * from ret_DEP1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' AND D_TYPE='PART'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                            If rs2.RecordCount > 0 Then
                                rs2.MoveFirst()
                                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                    If rs2.Fields("fig_9").Value & "" = "1" Then
                                        drPartnerOrMemberInfo("TotIncFrmMemberOfAop") = "Y"
                                    Else
                                        drPartnerOrMemberInfo("TotIncFrmMemberOfAop") = "N"
                                    End If
                                End If

                            End If
                            rs2.Close()


                            ' An empty Fig_11 gives INDIVIDUAL. Otherwise Fig_11 and Fig_12 are
                            ' joined, and spaces and hyphens become underscores, so "A B" and "-C"
                            ' become "A_B__C".
                            If rs_Aop.Fields("Fig_11").Value & "" = "" Then
                                drPartnerOrMemberInfo("Status") = "INDIVIDUAL"
                            Else
                                drPartnerOrMemberInfo("Status") = Replace(Replace(rs_Aop.Fields("Fig_11").Value & rs_Aop.Fields("Fig_12").Value, " ", "_"), "-", "_")
                            End If
                            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                                ' From 2015, the interest rate keeps two decimals and the
                                ' remuneration is rounded to a whole number.
                                drPartnerOrMemberInfo("RateOfInterest") = Format(Val(rs_Aop.Fields("Fig_6").Value & ""), "###0.00")
                                drPartnerOrMemberInfo("RemunerationPaid") = Format(Val(rs_Aop.Fields("Fig_7").Value & ""), "###0")

                            End If
                        End If
                        drPartnerOrMemberInfo("PartA_GEN2_Id") = Val("3")
                        dtPartnerOrMemberInfo.Rows.Add(drPartnerOrMemberInfo)

                        ' Each kept partner gets one address row, linked by the same intSlno.
                        ' intSlno is raised only after both rows have taken it, which keeps the
                        ' pair matched.
                        drAddressDetailWithZipCode = dtAddressDetailWithZipCode.NewRow
                        drAddressDetailWithZipCode("AddrDetail") = rs_Aop.Fields("add").Value & ""
                        drAddressDetailWithZipCode("CityOrTownOrDistrict") = rs_Aop.Fields("city").Value & ""
                        drAddressDetailWithZipCode("StateCode") = GetStateCode(rs_Aop.Fields("state").Value & "")
                        ' Val makes an empty or non-numeric pin 0.
                        drAddressDetailWithZipCode("PinCode") = Val(rs_Aop.Fields("pin").Value & "")
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            drAddressDetailWithZipCode("CountryCode") = "91"
                        End If
                        drAddressDetailWithZipCode("PartnerOrMemberInfo_Id") = Val(intSlno)

                        intSlno += 1

                        dtAddressDetailWithZipCode.Rows.Add(drAddressDetailWithZipCode)
                    End If



                    rs_Aop.MoveNext()
                Loop

            End If
        End If
        ' These closes sit outside the ret_1 check, because rs_Res and rs_Aop were opened
        ' regardless of whether a ret_1 row was found.
        rs_A.Close()
        rs_A = Nothing
        rs_Res.Close()
        rs_Res = Nothing
        rs_Aop.Close()
        rs_Aop = Nothing

    End Sub

End Class

' Copies a client's foreign-asset entries from the ret_taxes table into the Schedule FA tables of
' a DataSet. A first query over d_type FA1 to FA8 checks whether any entries exist. If there are
' none, the method jumps to its end and adds nothing, not even the ScheduleFA parent row.
' Otherwise it adds one parent row with id 1, then runs one query per d_type and maps the generic
' ret_taxes columns onto that type's table, gating many fields on the year in GlYear. Every query
' reuses one client-side Recordset, which must be closed before each reopen, and every child row
' stores ScheduleFA_Id 1.
Option Strict Off
Option Explicit On

Imports ADODB


Partial Public Class clsMain

    ''' <summary>
    ''' Expects das to already hold the ScheduleFA table and the detail tables looked up below, with
    ''' the column names written here. A missing table makes das.Tables return Nothing, and the
    ''' later NewRow call fails on it.
    ''' </summary>
    Public Sub ScheduleFA_Details(ByRef das As DataSet)
        Dim rs As New ADODB.Recordset
        Dim dtt_FA As New DataTable
        Dim dtr_FA As DataRow

        ' A client-side cursor gives a real RecordCount, and every "RecordCount
        ' > 0" test below depends on that. A server-side forward-only cursor would report -1.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient


        ' The empty DataTable created on its declaration is discarded here, so rows go straight
        ' into the table owned by das.
        dtt_FA = das.Tables("ScheduleFA")

        ' Single quotes in Glcode are doubled so the value stays inside the SQL literal, and Trim
        ' drops outer spaces, so " AB'1 " is sent as 'AB''1'. Each query below builds its filter
        ' the same way.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no FA rows of any type, control skips every step below, and every table in das is
        ' left as it was.
        If rs.RecordCount = 0 Then rs.Close() : GoTo skipFA


        ' The one parent row for the schedule. Its id 1 matches the ScheduleFA_Id that each detail
        ' row below writes.
        dtr_FA = dtt_FA.NewRow
        dtr_FA("ScheduleFA_Id") = Val("1")
        ' The column name is built at run time from ITRNO, so the ScheduleFA table must have a
        ' column named ITRNO followed by "_Id".
        dtr_FA(ITRNO & "_Id") = Val("1")
        dtt_FA.Rows.Add(dtr_FA)

        Dim dt1 As New DataTable
        dt1 = das.Tables("DetailsForiegnBank")
        Dim dr1 As DataRow
        Dim dt2 As New DataTable
        dt2 = das.Tables("DetailsFinancialInterest")
        Dim dr2 As DataRow
        Dim dt3 As New DataTable
        dt3 = das.Tables("DetailsImmovableProperty")
        Dim dr3 As DataRow
        Dim dt4 As New DataTable
        dt4 = das.Tables("DetailsOthAssets")
        Dim dr4 As DataRow
        Dim dt5 As New DataTable
        dt5 = das.Tables("DetailsOfAccntsHvngSigningAuth")
        Dim dr5 As DataRow
        Dim dt6 As New DataTable
        dt6 = das.Tables("DetailsOfTrustOutIndiaTrustee")
        Dim dr6 As DataRow
        Dim dt7 As New DataTable
        dt7 = das.Tables("DtlsForeignEquityDebtInterest")
        Dim dr7 As DataRow
        ' P_name, P_Adr and Fare are scratch values reused by every split of a text field into a
        ' name line and an address.
        Dim P_name As String = ""
        Dim P_Adr As String = ""
        Dim Fare As Double = 0
        Dim Srno As Double = 1
        ' An ADODB Recordset cannot be opened again while it is open, so each query below is
        ' preceded by a Close.
        rs.Close()

        ' FA1 entries become rows of DetailsForiegnBank.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Do Until rs.EOF

                ' Entries with an empty name_bank are skipped. Appending "" turns a database Null
                ' into an empty string, so Null entries are skipped as well.
                If rs.Fields("name_bank").Value & "" <> "" Then

                    dr1 = dt1.NewRow
                    dr1("CountryName") = rs.Fields("name_bank").Value & ""
                    dr1("CountryCode") = rs.Fields("sno_chal").Value & ""
                    ' Splits notes at its first CRLF: the first line is the bank name and the rest
                    ' is the address. For "ABC Bank" + CRLF + "London", InStr gives 9, Mid(1, 8)
                    ' gives "ABC Bank" and Mid from 11 gives "London". With no CRLF, the whole
                    ' text is the name and the address is empty. Line breaks after the first one
                    ' stay in the address.
                    Fare = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If Fare <> 0 Then
                        P_name = Mid(rs.Fields("notes").Value & "", 1, Fare - 1)
                        P_Adr = Mid(rs.Fields("notes").Value & "", Fare + 2)
                    Else
                        P_name = rs.Fields("notes").Value & ""
                        P_Adr = ""
                    End If

                    dr1("Bankname") = P_name
                    dr1("AddressOfBank") = P_Adr
                    ' The year is read from the first four characters of GlYear, so "2018-19"
                    ' gives 2018. If GlYear does not start with digits, Val gives 0. Then every
                    ' ">=" field is left unset and every "< 2019" field is written.
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        dr1("NameAsInAccount") = rs.Fields("add_bank1").Value & ""
                    End If

                    ' Val parses only the leading numeric part, so "1,500" becomes 1 and
                    ' non-numeric text becomes 0.
                    dr1("PeakBalanceDuringYear") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                        dr1("ForeignAccountNumber") = rs.Fields("state").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then

                        ' Upper-cases the text and turns spaces into underscores, so "beneficial
                        ' owner" becomes "BENEFICIAL_OWNER".
                        dr1("OwnerStatus") = Replace(UCase(rs.Fields("add_bank2").Value & ""), " ", "_")
                        dr1("AccOpenDate") = MdaDate(rs.Fields("circle").Value & "")
                        dr1("IntrstAccured") = rs.Fields("nat_payment").Value & ""
                        ' The interest-offered fields are filled only for years 2015 to 2018.
                        If Val(Mid(GlYear, 1, 4)) < 2019 Then

                            dr1("IntrstTaxAmt") = rs.Fields("fig_tot1").Value & ""
                            dr1("IntrstTaxSch") = rs.Fields("fig_tot2").Value & ""
                            dr1("IntrstTaxSchNo") = rs.Fields("tds_sec").Value & ""

                        End If
                    End If
                    ' The ZipCode comes from utn from 2017 on. The IBAN/SWIFT code comes from
                    ' s_wift only in 2017 and 2018.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        dr1("ZipCode") = rs.Fields("utn").Value & ""
                        If Val(Mid(GlYear, 1, 4)) < 2019 Then
                            dr1("IBANSWIFTCode") = rs.Fields("s_wift").Value & ""
                        End If
                    End If

                        dr1("ScheduleFA_Id") = Val("1")
                        Srno = Srno + 1
                        dt1.Rows.Add(dr1)
                End If
                rs.MoveNext()
            Loop
        End If


        rs.Close()

        ' FA2 entries become rows of DetailsFinancialInterest, using the same notes split into
        ' entity name and address.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Do Until rs.EOF

                If rs.Fields("name_bank").Value & "" <> "" Then

                    dr2 = dt2.NewRow
                    dr2("CountryName") = rs.Fields("name_bank").Value & ""
                    dr2("CountryCode") = rs.Fields("sno_chal").Value & ""
                    Fare = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If Fare <> 0 Then
                        P_name = Mid(rs.Fields("notes").Value & "", 1, Fare - 1)
                        P_Adr = Mid(rs.Fields("notes").Value & "", Fare + 2)
                    Else
                        P_name = rs.Fields("notes").Value & ""
                        P_Adr = ""
                    End If

                    dr2("NameOfEntity") = P_name
                    dr2("AddressOfEntity") = P_Adr
                    dr2("NatureOfEntity") = rs.Fields("add_bank1").Value & ""
                    dr2("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")

                        ' Everything down to the matching End If, including the two 2019 defaults,
                        ' applies only from 2015.
                        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

                            ' The outer UCase leaves the result unchanged. The text is upper-cased
                            ' once, with spaces turned into underscores.
                            dr2("NatureOfInt") = UCase(Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_"))
                            dr2("DateHeld") = MdaDate(rs.Fields("circle").Value & "")
                            dr2("IncFromInt") = Val(rs.Fields("amt_recd").Value & "")
                            dr2("NatureOfInc") = rs.Fields("state").Value & ""
                            dr2("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                            dr2("IncTaxSch") = rs.Fields("fig_tot2").Value & ""

                            ' From 2019, an empty fig_tot2 makes the schedule "OS" instead of
                            ' blank.
                            If rs.Fields("fig_tot2").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                                dr2("IncTaxSch") = "OS"
                            End If

                            dr2("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""

                        ' From 2019, an empty tds_sec makes the schedule number "0".
                        If rs.Fields("tds_sec").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr2("IncTaxSchNo") = "0"
                        End If
                    End If


                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        dr2("ZipCode") = rs.Fields("utn").Value & ""
                    End If

                    dr2("ScheduleFA_Id") = Val("1")
                    Srno = Srno + 1
                        dt2.Rows.Add(dr2)
                End If
                rs.MoveNext()
            Loop
        End If


        rs.Close()

        ' FA3 entries become rows of DetailsImmovableProperty. Notes are not split here: the whole
        ' text becomes the property address.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Do Until rs.EOF

                If rs.Fields("name_bank").Value & "" <> "" Then

                    dr3 = dt3.NewRow
                    dr3("CountryName") = rs.Fields("name_bank").Value & ""
                    dr3("CountryCode") = rs.Fields("sno_chal").Value & ""
                    dr3("AddressOfProperty") = rs.Fields("notes").Value & ""
                    dr3("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")

                            ' From 2015 this block fills the same income fields as FA2 and FA4,
                            ' with the same "OS" and "0" defaults from 2019.
                            If Val(Mid(GlYear, 1, 4)) >= 2015 Then

                                dr3("Ownership") = Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")
                                dr3("DateOfAcq") = MdaDate(rs.Fields("circle").Value & "")
                                dr3("IncDrvProperty") = Val(rs.Fields("amt_recd").Value & "")
                                dr3("NatureOfInc") = rs.Fields("state").Value & ""
                                dr3("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                                dr3("IncTaxSch") = rs.Fields("fig_tot2").Value & ""

                                If rs.Fields("fig_tot2").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                                    dr3("IncTaxSch") = "OS"
                                End If


                                dr3("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""

                        If rs.Fields("tds_sec").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr3("IncTaxSchNo") = "0"
                        End If
                    End If
                            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                dr3("ZipCode") = rs.Fields("utn").Value & ""
                            End If

                    dr3("ScheduleFA_Id") = Val("1")
                    Srno = Srno + 1
                        dt3.Rows.Add(dr3)
                End If
                rs.MoveNext()
            Loop
        End If

        rs.Close()

        ' FA8 entries become rows of DtlsForeignEquityDebtInterest. Unlike the other types, every
        ' field here is written whatever the year.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA8'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Do Until rs.EOF

                If rs.Fields("name_bank").Value & "" <> "" Then

                    dr7 = dt7.NewRow
                    dr7("CountryName") = rs.Fields("name_bank").Value & ""
                    dr7("CountryCode") = rs.Fields("sno_chal").Value & ""
                    ' In this type the entity name comes from tds_sec, and notes go unsplit into
                    ' the address.
                    dr7("NameOfEntity") = rs.Fields("tds_sec").Value & ""
                    dr7("AddressOfEntity") = rs.Fields("notes").Value & ""
                    dr7("ZipCode") = rs.Fields("utn").Value & ""
                    dr7("NatureOfEntity") = rs.Fields("Nat_Payment").Value & ""
                    dr7("InterestAcquiringDate") = MdaDate(rs.Fields("circle").Value & "")
                    dr7("InitialValOfInvstmnt") = Val(rs.Fields("amt_recd").Value & "")
                    ' The peak balance, closing balance, gross amount credited and gross proceeds
                    ' come from fig_tot1, fig_tot2, Rate_Intt and Last_Amt, each parsed with Val.
                    dr7("PeakBalanceDuringPeriod") = Val(rs.Fields("fig_tot1").Value & "")
                    dr7("ClosingBalance") = Val(rs.Fields("fig_tot2").Value & "")
                    dr7("TotGrossAmtPaidCredited") = Val(rs.Fields("Rate_Intt").Value & "")
                    dr7("TotGrossProceeds") = Val(rs.Fields("Last_Amt").Value & "")
                    dr7("ScheduleFA_Id") = Val("1")
                    Srno = Srno + 1
                    dt7.Rows.Add(dr7)
                End If
                rs.MoveNext()
            Loop
        End If



        rs.Close()

        ' FA4 entries become rows of DetailsOthAssets. The whole notes text becomes the nature of
        ' the asset.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Do Until rs.EOF

                If rs.Fields("name_bank").Value & "" <> "" Then

                    dr4 = dt4.NewRow
                    dr4("CountryName") = rs.Fields("name_bank").Value & ""
                    dr4("CountryCode") = rs.Fields("sno_chal").Value & ""
                    dr4("NatureOfAsset") = rs.Fields("notes").Value & ""
                    dr4("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")

                            If Val(Mid(GlYear, 1, 4)) >= 2015 Then

                                dr4("Ownership") = Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")
                                dr4("DateOfAcq") = MdaDate(rs.Fields("circle").Value & "")
                                dr4("IncDrvAsset") = Val(rs.Fields("amt_recd").Value & "")
                                dr4("NatureOfInc") = rs.Fields("state").Value & ""
                                dr4("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                                dr4("IncTaxSch") = rs.Fields("fig_tot2").Value & ""

                                If rs.Fields("fig_tot2").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                                    dr4("IncTaxSch") = "OS"
                                End If

                                dr4("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""

                        If rs.Fields("tds_sec").Value & "" = "" And Val(Mid(GlYear, 1, 4)) >= 2019 Then
                            dr4("IncTaxSchNo") = "0"
                        End If
                    End If
                            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                dr4("ZipCode") = rs.Fields("utn").Value & ""
                            End If

                    dr4("ScheduleFA_Id") = Val("1")
                    Srno = Srno + 1
                        dt4.Rows.Add(dr4)
                End If
                rs.MoveNext()
            Loop
        End If

        rs.Close()

        ' FA5 entries become rows of DetailsOfAccntsHvngSigningAuth. Here name_bank is the
        ' institution name, and the country fields are filled only from 2017.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Do Until rs.EOF

                If rs.Fields("name_bank").Value & "" <> "" Then

                    dr5 = dt5.NewRow
                    dr5("NameOfInstitution") = rs.Fields("name_bank").Value & ""
                    dr5("AddressOfInstitution") = rs.Fields("notes").Value & ""
                    dr5("NameMentionedInAccnt") = rs.Fields("add_bank1").Value & ""
                    dr5("PeakBalanceOrInvestment") = Val(rs.Fields("bank_amt").Value & "")

                            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                                ' The account number from state is written only from 2013.
                                dr5("InstitutionAccountNumber") = rs.Fields("state").Value & ""
                            End If
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' The flag is the first character of circle, upper-cased, so "yes" gives
                        ' "Y". Only a "Y" fills the four income fields. Any other value leaves
                        ' them unset.
                        dr5("IncAccuredTaxFlag") = UCase(Mid(rs.Fields("circle").Value & "", 1, 1))
                        If UCase(Mid(rs.Fields("circle").Value & "", 1, 1)) = "Y" Then
                            ' Format with "###0" gives whole-number text without separators, so an
                            ' amount of 1234.6 becomes "1235".
                            dr5("IncAccuredInAcc") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                            dr5("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")
                            dr5("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            dr5("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If
                    End If
                            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                dr5("CountryName") = rs.Fields("nat_payment").Value & ""
                                dr5("CountryCode") = rs.Fields("sno_chal").Value & ""
                                dr5("ZipCode") = rs.Fields("utn").Value & ""
                            End If

                    dr5("ScheduleFA_Id") = Val("1")
                    Srno = Srno + 1
                        dt5.Rows.Add(dr5)
                End If
                rs.MoveNext()
            Loop
        End If

        rs.Close()

        ' Before 2013, no FA6 query runs, so DetailsOfTrustOutIndiaTrustee gets no rows. The
        ' recordset is already closed, so skipping the Close inside this block is harmless.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA6'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()

                Do Until rs.EOF

                    If rs.Fields("name_bank").Value & "" <> "" Then
                        dr6 = dt6.NewRow
                        dr6("CountryName") = rs.Fields("name_bank").Value & ""
                        dr6("CountryCode") = rs.Fields("sno_chal").Value & ""


                        ' The scratch values are reset before each of the four splits, so one
                        ' split's name or address cannot leak into the next.
                        P_name = ""
                        P_Adr = ""
                        Fare = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If Fare <> 0 Then
                            P_name = Mid(rs.Fields("notes").Value & "", 1, Fare - 1)
                            P_Adr = Mid(rs.Fields("notes").Value & "", Fare + 2)
                        Else
                            P_name = rs.Fields("notes").Value & ""
                            P_Adr = ""
                        End If

                        dr6("NameOfTrust") = P_name
                        dr6("AddressOfTrust") = P_Adr


                        P_name = ""
                        P_Adr = ""
                        ' The same first-CRLF split is applied to state for the other trustees, to
                        ' bank_amt for the settlor, and to add_bank1 for the beneficiaries. Here
                        ' bank_amt is used as text, not as an amount.
                        Fare = InStr(rs.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                        If Fare <> 0 Then
                            P_name = Mid(rs.Fields("state").Value & "", 1, Fare - 1)
                            P_Adr = Mid(rs.Fields("state").Value & "", Fare + 2)
                        Else
                            P_name = rs.Fields("state").Value & ""
                            P_Adr = ""
                        End If

                        dr6("NameOfOtherTrustees") = P_name
                        dr6("AddressOfOtherTrustees") = P_Adr


                        P_name = ""
                        P_Adr = ""
                        Fare = InStr(rs.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                        If Fare <> 0 Then
                            P_name = Mid(rs.Fields("bank_amt").Value & "", 1, Fare - 1)
                            P_Adr = Mid(rs.Fields("bank_amt").Value & "", Fare + 2)
                        Else
                            P_name = rs.Fields("bank_amt").Value & ""
                            P_Adr = ""
                        End If

                        dr6("NameOfSettlor") = P_name
                        dr6("AddressOfSettlor") = P_Adr


                        P_name = ""
                        P_Adr = ""
                        Fare = InStr(rs.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                        If Fare <> 0 Then
                            P_name = Mid(rs.Fields("add_bank1").Value & "", 1, Fare - 1)
                            P_Adr = Mid(rs.Fields("add_bank1").Value & "", Fare + 2)
                        Else
                            P_name = rs.Fields("add_bank1").Value & ""
                            P_Adr = ""
                        End If

                        dr6("NameOfBeneficiaries") = P_name
                        dr6("AddressOfBeneficiaries") = P_Adr

                        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            dr6("DateHeld") = MdaDate(rs.Fields("circle").Value & "")
                            ' The flag is "Y" only when the whole circle text, upper-cased, equals
                            ' "YES". Any other text gives "N".
                            dr6("IncDrvTaxFlag") = IIf(UCase(rs.Fields("circle").Value & "") = "YES", "Y", "N")
                            ' This reads back the flag just written to the row. With Option Strict
                            ' Off, comparing the Object value to "Y" is resolved at run time.
                            If dr6("IncDrvTaxFlag") = "Y" Then
                                ' The income amounts are rounded to whole-number text, as in FA5,
                                ' and are filled only when the flag is "Y".
                                dr6("IncDrvFromTrust") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                                dr6("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")
                                dr6("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                                dr6("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                            End If
                        End If
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            dr6("ZipCode") = rs.Fields("utn").Value & ""
                        End If


                        dr6("ScheduleFA_Id") = Val("1")
                        Srno = Srno + 1
                        dt6.Rows.Add(dr6)
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If
        ' FA7 entries, which go to DetailsOfOthSourcesIncOutsideIndia, are read only from 2015.
        ' That table is looked up only inside this block.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            Dim dt As New DataTable
            dt = das.Tables("DetailsOfOthSourcesIncOutsideIndia")
            Dim dr As DataRow

            rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA7'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()

                Do Until rs.EOF

                    If rs.Fields("name_bank").Value & "" <> "" Then
                        dr = dt.NewRow
                        dr("CountryName") = rs.Fields("name_bank").Value & ""
                        dr("CountryCode") = rs.Fields("sno_chal").Value & ""


                        P_name = ""
                        P_Adr = ""
                        ' Notes are split at the first CRLF into the person's name and address, as
                        ' for FA1.
                        Fare = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If Fare <> 0 Then
                            P_name = Mid(rs.Fields("notes").Value & "", 1, Fare - 1)
                            P_Adr = Mid(rs.Fields("notes").Value & "", Fare + 2)
                        Else
                            P_name = rs.Fields("notes").Value & ""
                            P_Adr = ""
                        End If

                        dr("NameOfPerson") = P_name
                        dr("AddressOfPerson") = P_Adr

                        dr("IncDerived") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                        dr("NatureOfInc") = rs.Fields("nat_payment").Value & ""
                        ' Here the taxed flag comes from state. Only the text "YES", in any case,
                        ' gives "Y", and only then are the offered amount and schedule fields
                        ' filled.
                        dr("IncDrvTaxFlag") = IIf(UCase(rs.Fields("state").Value & "") = "YES", "Y", "N")

                        If dr("IncDrvTaxFlag") = "Y" Then
                            dr("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")
                            dr("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            dr("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If
                        ' The ZipCode is added from 2017, as for the other types.
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            dr("ZipCode") = rs.Fields("utn").Value & ""
                        End If

                        dr("ScheduleFA_Id") = Val("1")
                        Srno = Srno + 1
                        dt.Rows.Add(dr)
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()

        End If
        ' Releases the recordset reference on the normal path. The early exit closes the recordset
        ' but jumps past this line.
        rs = Nothing
' Jump target for the case where the client has no FA entries at all.
skipFA:
    End Sub


End Class

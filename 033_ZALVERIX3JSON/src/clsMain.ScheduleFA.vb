' Copies a client's foreign-asset entries from the ret_taxes table into the ScheduleFA tables of a
' DataSet that the caller passes in. It reads through ADODB over Connection2, and nothing is
' returned. ScheduleFA_Details first checks that any FA1–FA8 row exists for Glcode. It then adds
' one ScheduleFA header row with id 1 and runs one query per d_type, reusing a single recordset.
' Each query maps its rows into its own detail table, and every detail row gets ScheduleFA_Id = 1
' so it points back to that header. The four-digit year at the start of Glyear decides which
' columns and which groups are filled. The method uses Glcode, Glyear, ITRNO, Connection2 and
' MdaDate without declaring them.
Imports System.Data.OleDb
Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' Results go into the tables of das, so das must already hold tables named ScheduleFA,
    ''' DetailsForiegnBank, DetailsFinancialInterest and so on, with the columns written below. If a
    ''' name is missing, das.Tables returns Nothing and the first NewRow on it throws.
    ''' </summary>
    Sub ScheduleFA_Details(ByRef das As DataSet)
        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, and the RecordCount
        ' checks below depend on that count to decide whether to loop.
        rs.CursorLocation = CursorLocationEnum.adUseClient

        Dim dtDetailsFA_Details As New DataTable
        ' The new DataTable is discarded at once. The variable now refers to the table inside das,
        ' so rows added to it land in the caller's DataSet.
        dtDetailsFA_Details = das.Tables("ScheduleFA")

        ' Doubling single quotes keeps a quote inside Glcode from ending the SQL string literal;
        ' for example, A'B is sent as A''B. The same escaping is repeated in every query below.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no FA rows of any type, the method leaves before the header row is created, so das
        ' is left unchanged.
        If rs.RecordCount = 0 Then
            rs.Close()
            ' The recordset is closed before leaving so the connection is not left with an open
            ' cursor.
            Exit Sub
        End If

        Dim drScheduleFA_Details As DataRow
        drScheduleFA_Details = dtDetailsFA_Details.NewRow
        ' Val("1") yields the Double 1. The same id is written into ScheduleFA_Id of every detail
        ' row, which ties all of them to this single header row.
        drScheduleFA_Details("ScheduleFA_Id") = Val("1")
        ' The column name is built at run time from the text of ITRNO plus "_Id", so the
        ' ScheduleFA table must have a column with exactly that name.
        drScheduleFA_Details(ITRNO & "_Id") = Val("1")
        dtDetailsFA_Details.Rows.Add(drScheduleFA_Details)

        Dim dtDetailsForiegnBank As New DataTable
        dtDetailsForiegnBank = das.Tables("DetailsForiegnBank")
        Dim drDetailsForiegnBank As DataRow

        Dim dtDetailsFinancialInterest As New DataTable
        dtDetailsFinancialInterest = das.Tables("DetailsFinancialInterest")
        Dim drDetailsFinancialInterest As DataRow

        Dim dtDetailsImmovableProperty As New DataTable
        dtDetailsImmovableProperty = das.Tables("DetailsImmovableProperty")
        Dim drDetailsImmovableProperty As DataRow

        Dim dtDetailsOthAssets As New DataTable
        dtDetailsOthAssets = das.Tables("DetailsOthAssets")
        Dim drDetailsOthAssets As DataRow

        Dim dtDetailsOfAccntsHvngSigningAuth As New DataTable
        dtDetailsOfAccntsHvngSigningAuth = das.Tables("DetailsOfAccntsHvngSigningAuth")
        Dim drDetailsOfAccntsHvngSigningAuth As DataRow

        Dim dtDetailsOfTrustOutIndiaTrustee As New DataTable
        dtDetailsOfTrustOutIndiaTrustee = das.Tables("DetailsOfTrustOutIndiaTrustee")
        Dim drDetailsOfTrustOutIndiaTrustee As DataRow

        Dim dtDtlsForeignEquityDebtInterest As New DataTable
        dtDtlsForeignEquityDebtInterest = das.Tables("DtlsForeignEquityDebtInterest")
        Dim drDtlsForeignEquityDebtInterest As DataRow

        ' msg and msg1 receive the two halves of a field that holds a name and an address
        ' separated by a line break. d holds the position of that break, or 0 if there is none.
        Dim msg As String = ""
        Dim msg1 As String = ""
        Dim d As Double = 0
        ' tempclm goes up by one for each detail row added, in every group.
        Dim tempclm As Double = 1

        ' An ADO recordset must be closed before Open can be called on it again. Each group below
        ' follows the same open, loop, close pattern on this one object.
        rs.Close()
        ' FA1 rows fill DetailsForiegnBank.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                ' Appending "" turns a database Null into an empty string. Rows whose name_bank is
                ' Null or empty are skipped without adding anything, and the same rule applies in
                ' every group.
                If rs.Fields("name_bank").Value & "" <> "" Then
                    drDetailsForiegnBank = dtDetailsForiegnBank.NewRow()

                    drDetailsForiegnBank("CountryName") = rs.Fields("name_bank").Value & ""
                    drDetailsForiegnBank("CountryCode") = rs.Fields("sno_chal").Value & ""
                    ' notes is split at its first CR/LF: the text before it becomes the bank name,
                    ' and the rest becomes the address with any further line breaks removed. For
                    ' example, "Bank A", CRLF, "Street 1", CRLF, "City" gives d = 7, msg = "Bank
                    ' A" and msg1 = "Street 1City".
                    d = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If d <> 0 Then
                        msg = Mid(rs.Fields("notes").Value & "", 1, d - 1)
                        msg1 = Replace(Mid(rs.Fields("notes").Value & "", d + 2), vbCrLf, "")
                    Else
                        msg = rs.Fields("notes").Value & ""
                        msg1 = ""
                    End If
                    drDetailsForiegnBank("Bankname") = msg
                    drDetailsForiegnBank("AddressOfBank") = msg1
                    ' The year is the number in the first four characters of Glyear; "2018-19"
                    ' gives 2018. If those characters are not numeric, Val returns 0, so every
                    ' ">=" test fails and every "< 2019" test passes.
                    If Val(Mid(Glyear, 1, 4)) < 2019 Then
                        drDetailsForiegnBank("NameAsInAccount") = rs.Fields("add_bank1").Value & ""
                    End If

                    ' Val reads digits only up to the first character it cannot parse, so "1,000"
                    ' becomes 1 and an empty field becomes 0.
                    drDetailsForiegnBank("PeakBalanceDuringYear") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                        drDetailsForiegnBank("ForeignAccountNumber") = rs.Fields("state").Value & ""
                    End If

                    If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        ' Owner status is upper-cased and its spaces turned into underscores; for
                        ' example, "beneficial owner" becomes "BENEFICIAL_OWNER".
                        drDetailsForiegnBank("OwnerStatus") = Replace(UCase(rs.Fields("add_bank2").Value & ""), " ", "_")
                        drDetailsForiegnBank("AccOpenDate") = MdaDate(rs.Fields("circle").Value & "")
                        drDetailsForiegnBank("IntrstAccured") = rs.Fields("nat_payment").Value & ""
                        ' Because this test sits inside the 2015 block, these three interest-tax
                        ' columns are filled only for years 2015 through 2018.
                        If Val(Mid(Glyear, 1, 4)) < 2019 Then
                            drDetailsForiegnBank("IntrstTaxAmt") = rs.Fields("fig_tot1").Value & ""
                            drDetailsForiegnBank("IntrstTaxSch") = rs.Fields("fig_tot2").Value & ""
                            drDetailsForiegnBank("IntrstTaxSchNo") = rs.Fields("tds_sec").Value & ""
                        End If
                    End If

                    drDetailsForiegnBank("ScheduleFA_Id") = Val("1")
                    ' ZipCode is written from 2017 on. IBANSWIFTCode is written only for 2017 and
                    ' 2018, so neither appears before 2017.
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        drDetailsForiegnBank("ZipCode") = rs.Fields("utn").Value & ""
                        If Val(Mid(Glyear, 1, 4)) < 2019 Then
                            drDetailsForiegnBank("IBANSWIFTCode") = rs.Fields("s_wift").Value & ""
                        End If

                    End If

                    tempclm = tempclm + 1
                    dtDetailsForiegnBank.Rows.Add(drDetailsForiegnBank)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' FA2 rows fill DetailsFinancialInterest. notes is split into entity name and address in
        ' the same way as for FA1.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA2'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                If rs.Fields("name_bank").Value & "" <> "" Then
                    drDetailsFinancialInterest = dtDetailsFinancialInterest.NewRow()

                    drDetailsFinancialInterest("CountryName") = rs.Fields("name_bank").Value & ""
                    drDetailsFinancialInterest("CountryCode") = rs.Fields("sno_chal").Value & ""
                    d = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If d <> 0 Then
                        msg = Mid(rs.Fields("notes").Value & "", 1, d - 1)
                        msg1 = Replace(Mid(rs.Fields("notes").Value & "", d + 2), vbCrLf, "")
                    Else
                        msg = rs.Fields("notes").Value & ""
                        msg1 = ""
                    End If
                    drDetailsFinancialInterest("NameOfEntity") = msg
                    drDetailsFinancialInterest("AddressOfEntity") = msg1
                    drDetailsFinancialInterest("NatureOfEntity") = rs.Fields("add_bank1").Value & ""

                    drDetailsFinancialInterest("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        ' Upper-casing and replacing spaces with underscores gives one upper-case
                        ' token, in the same way as the owner status of FA1.
                        drDetailsFinancialInterest("NatureOfInt") = UCase(Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_"))
                        drDetailsFinancialInterest("DateHeld") = MdaDate(rs.Fields("circle").Value & "")
                        drDetailsFinancialInterest("IncFromInt") = Val(rs.Fields("amt_recd").Value & "")
                        drDetailsFinancialInterest("NatureOfInc") = rs.Fields("state").Value & ""
                        drDetailsFinancialInterest("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                        drDetailsFinancialInterest("IncTaxSch") = rs.Fields("fig_tot2").Value & ""
                        ' From 2019 on, an empty schedule falls back to "OS". Before 2019 the
                        ' empty text is kept. The whole check runs only inside the 2015 block.
                        If (rs.Fields("fig_tot2").Value & "" = "") And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            drDetailsFinancialInterest("IncTaxSch") = "OS"
                        End If
                        drDetailsFinancialInterest("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        drDetailsFinancialInterest("ZipCode") = rs.Fields("utn").Value & ""
                    End If

                    drDetailsFinancialInterest("ScheduleFA_Id") = Val("1")

                    tempclm = tempclm + 1
                    dtDetailsFinancialInterest.Rows.Add(drDetailsFinancialInterest)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' FA3 rows fill DetailsImmovableProperty. Here notes is taken whole as the address and is
        ' not split.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                If rs.Fields("name_bank").Value & "" <> "" Then
                    drDetailsImmovableProperty = dtDetailsImmovableProperty.NewRow()

                    drDetailsImmovableProperty("CountryName") = rs.Fields("name_bank").Value & ""
                    drDetailsImmovableProperty("CountryCode") = rs.Fields("sno_chal").Value & ""
                    drDetailsImmovableProperty("AddressOfProperty") = rs.Fields("notes").Value & ""

                    drDetailsImmovableProperty("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        drDetailsImmovableProperty("Ownership") = Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")
                        drDetailsImmovableProperty("DateOfAcq") = MdaDate(rs.Fields("circle").Value & "")
                        drDetailsImmovableProperty("IncDrvProperty") = Val(rs.Fields("amt_recd").Value & "")
                        drDetailsImmovableProperty("NatureOfInc") = rs.Fields("state").Value & ""
                        drDetailsImmovableProperty("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                        drDetailsImmovableProperty("IncTaxSch") = rs.Fields("fig_tot2").Value & ""
                        If (rs.Fields("fig_tot2").Value & "" = "") And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            drDetailsImmovableProperty("IncTaxSch") = "OS"
                        End If
                        drDetailsImmovableProperty("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        drDetailsImmovableProperty("ZipCode") = rs.Fields("utn").Value & ""
                    End If

                    drDetailsImmovableProperty("ScheduleFA_Id") = Val("1")

                    tempclm = tempclm + 1
                    dtDetailsImmovableProperty.Rows.Add(drDetailsImmovableProperty)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' FA8 rows fill DtlsForeignEquityDebtInterest with no year test, so every column is
        ' written whatever Glyear holds. Each group writes only its own table, so running FA8
        ' before FA4 does not change what ends up in das.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA8'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                If rs.Fields("name_bank").Value & "" <> "" Then
                    drDtlsForeignEquityDebtInterest = dtDtlsForeignEquityDebtInterest.NewRow()

                    drDtlsForeignEquityDebtInterest("CountryName") = rs.Fields("name_bank").Value & ""
                    drDtlsForeignEquityDebtInterest("CountryCode") = rs.Fields("sno_chal").Value & ""
                    ' Unlike the other groups, the entity name comes from tds_sec, and notes is
                    ' taken whole as the address.
                    drDtlsForeignEquityDebtInterest("NameOfEntity") = rs.Fields("tds_sec").Value & ""
                    drDtlsForeignEquityDebtInterest("AddressOfEntity") = rs.Fields("notes").Value & ""
                    drDtlsForeignEquityDebtInterest("ZipCode") = rs.Fields("utn").Value & ""
                    drDtlsForeignEquityDebtInterest("NatureOfEntity") = rs.Fields("Nat_Payment").Value & ""

                    drDtlsForeignEquityDebtInterest("InterestAcquiringDate") = MdaDate(rs.Fields("circle").Value & "")
                    ' The amount fields pass through Val, so empty or non-numeric text is stored
                    ' as 0.
                    drDtlsForeignEquityDebtInterest("InitialValOfInvstmnt") = Val(rs.Fields("amt_recd").Value & "")
                    drDtlsForeignEquityDebtInterest("PeakBalanceDuringPeriod") = Val(rs.Fields("fig_tot1").Value & "")
                    drDtlsForeignEquityDebtInterest("ClosingBalance") = Val(rs.Fields("fig_tot2").Value & "")
                    drDtlsForeignEquityDebtInterest("TotGrossAmtPaidCredited") = Val(rs.Fields("Rate_Intt").Value & "")
                    drDtlsForeignEquityDebtInterest("TotGrossProceeds") = Val(rs.Fields("Last_Amt").Value & "")
                    drDtlsForeignEquityDebtInterest("ScheduleFA_Id") = Val("1")

                    tempclm = tempclm + 1
                    dtDtlsForeignEquityDebtInterest.Rows.Add(drDtlsForeignEquityDebtInterest)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' FA4 rows fill DetailsOthAssets. notes is copied whole as the nature of the asset.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA4'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                If rs.Fields("name_bank").Value & "" <> "" Then
                    drDetailsOthAssets = dtDetailsOthAssets.NewRow()

                    drDetailsOthAssets("CountryName") = rs.Fields("name_bank").Value & ""
                    drDetailsOthAssets("CountryCode") = rs.Fields("sno_chal").Value & ""
                    drDetailsOthAssets("NatureOfAsset") = rs.Fields("notes").Value & ""

                    drDetailsOthAssets("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        ' Ownership is normalised in the same way as the FA1 owner status: upper
                        ' case, with spaces turned into underscores.
                        drDetailsOthAssets("Ownership") = Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")
                        drDetailsOthAssets("DateOfAcq") = MdaDate(rs.Fields("circle").Value & "")
                        drDetailsOthAssets("IncDrvAsset") = Val(rs.Fields("amt_recd").Value & "")
                        drDetailsOthAssets("NatureOfInc") = rs.Fields("state").Value & ""
                        drDetailsOthAssets("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                        drDetailsOthAssets("IncTaxSch") = rs.Fields("fig_tot2").Value & ""
                        ' The "OS" default for an empty schedule follows the same 2019 rule as in
                        ' FA2 and FA3.
                        If (rs.Fields("fig_tot2").Value & "" = "") And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                            drDetailsOthAssets("IncTaxSch") = "OS"
                        End If
                        drDetailsOthAssets("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If

                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        drDetailsOthAssets("ZipCode") = rs.Fields("utn").Value & ""
                    End If
                    drDetailsOthAssets("ScheduleFA_Id") = Val("1")

                    tempclm = tempclm + 1
                    dtDetailsOthAssets.Rows.Add(drDetailsOthAssets)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' FA5 rows fill DetailsOfAccntsHvngSigningAuth. Here name_bank is the institution name,
        ' and the country name comes from nat_payment, but only from 2017 on.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA5'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                If rs.Fields("name_bank").Value & "" <> "" Then
                    drDetailsOfAccntsHvngSigningAuth = dtDetailsOfAccntsHvngSigningAuth.NewRow()

                    drDetailsOfAccntsHvngSigningAuth("NameOfInstitution") = rs.Fields("name_bank").Value & ""
                    drDetailsOfAccntsHvngSigningAuth("AddressOfInstitution") = rs.Fields("notes").Value & ""
                    drDetailsOfAccntsHvngSigningAuth("NameMentionedInAccnt") = rs.Fields("add_bank1").Value & ""

                    drDetailsOfAccntsHvngSigningAuth("PeakBalanceOrInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                        drDetailsOfAccntsHvngSigningAuth("InstitutionAccountNumber") = rs.Fields("state").Value & ""
                    End If
                    If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        ' The flag is the first character of circle, upper-cased: "yes" gives "Y",
                        ' "no" gives "N", and an empty field gives an empty string.
                        drDetailsOfAccntsHvngSigningAuth("IncAccuredTaxFlag") = UCase(Mid(rs.Fields("circle").Value & "", 1, 1))
                        ' The income columns are filled only when the flag is "Y". For any other
                        ' value they stay unset in the row.
                        If UCase(Mid(rs.Fields("circle").Value & "", 1, 1)) = "Y" Then
                            ' Format with "###0" gives a whole number with no grouping separators;
                            ' for example, 1234.6 becomes "1235" and an empty field becomes "0".
                            drDetailsOfAccntsHvngSigningAuth("IncAccuredInAcc") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                            drDetailsOfAccntsHvngSigningAuth("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")

                            drDetailsOfAccntsHvngSigningAuth("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            ' This is the same "OS" default as in the other groups, but it is
                            ' reached only when the flag is "Y" and the year is 2015 or later.
                            If (rs.Fields("fig_tot2").Value & "" = "") And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                                drDetailsOfAccntsHvngSigningAuth("IncOfferedSch") = "OS"
                            End If

                            drDetailsOfAccntsHvngSigningAuth("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If
                    End If
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        drDetailsOfAccntsHvngSigningAuth("CountryName") = rs.Fields("nat_payment").Value & ""
                        drDetailsOfAccntsHvngSigningAuth("CountryCode") = rs.Fields("sno_chal").Value & ""
                        drDetailsOfAccntsHvngSigningAuth("ZipCode") = rs.Fields("utn").Value & ""
                    End If
                    drDetailsOfAccntsHvngSigningAuth("ScheduleFA_Id") = Val("1")

                    tempclm = tempclm + 1
                    dtDetailsOfAccntsHvngSigningAuth.Rows.Add(drDetailsOfAccntsHvngSigningAuth)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        ' Trust rows (FA6) are read only from 2013 on. Below that year the recordset stays closed
        ' from the previous group, and the DetailsOfTrustOutIndiaTrustee table is not touched.
        If Val(Mid(Glyear, 1, 4)) >= 2013 Then
            rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA6'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While rs.EOF <> True
                    If rs.Fields("name_bank").Value & "" <> "" Then
                        drDetailsOfTrustOutIndiaTrustee = dtDetailsOfTrustOutIndiaTrustee.NewRow()

                        drDetailsOfTrustOutIndiaTrustee("CountryName") = rs.Fields("name_bank").Value & ""
                        drDetailsOfTrustOutIndiaTrustee("CountryCode") = rs.Fields("sno_chal").Value & ""

                        msg = ""
                        msg1 = ""
                        ' notes holds the trust name, a line break, then the trust address. Later
                        ' line breaks in the address are removed, as in FA1.
                        d = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If d <> 0 Then
                            msg = Mid(rs.Fields("notes").Value & "", 1, d - 1)
                            msg1 = Replace(Mid(rs.Fields("notes").Value & "", d + 2), vbCrLf, "")
                        Else
                            msg = rs.Fields("notes").Value & ""
                            msg1 = ""
                        End If
                        drDetailsOfTrustOutIndiaTrustee("NameOfTrust") = msg
                        drDetailsOfTrustOutIndiaTrustee("AddressOfTrust") = msg1


                        msg = ""
                        msg1 = ""
                        ' state is split in the same way, into the names and addresses of the
                        ' other trustees.
                        d = InStr(rs.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                        If d <> 0 Then
                            msg = Mid(rs.Fields("state").Value & "", 1, d - 1)
                            msg1 = Replace(Mid(rs.Fields("state").Value & "", d + 2), vbCrLf, "")
                        Else
                            msg = rs.Fields("state").Value & ""
                            msg1 = ""
                        End If
                        drDetailsOfTrustOutIndiaTrustee("NameOfOtherTrustees") = msg
                        drDetailsOfTrustOutIndiaTrustee("AddressOfOtherTrustees") = msg1

                        msg = ""
                        msg1 = ""
                        ' bank_amt is split at its first CR/LF, but the remainder keeps its own
                        ' line breaks. For example, "S", CRLF, "Road", CRLF, "Town" gives msg =
                        ' "S" and msg1 = "Road", CRLF, "Town".
                        d = InStr(rs.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                        If d <> 0 Then
                            msg = Mid(rs.Fields("bank_amt").Value & "", 1, d - 1)
                            msg1 = Mid(rs.Fields("bank_amt").Value & "", d + 2)
                        Else
                            msg = rs.Fields("bank_amt").Value & ""
                            msg1 = ""
                        End If
                        drDetailsOfTrustOutIndiaTrustee("NameOfSettlor") = msg
                        drDetailsOfTrustOutIndiaTrustee("AddressOfSettlor") = msg1

                        msg = ""
                        msg1 = ""
                        ' add_bank1 is split like bank_amt, with any later line breaks left in the
                        ' beneficiaries' address.
                        d = InStr(rs.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                        If d <> 0 Then
                            msg = Mid(rs.Fields("add_bank1").Value & "", 1, d - 1)
                            msg1 = Mid(rs.Fields("add_bank1").Value & "", d + 2)
                        Else
                            msg = rs.Fields("add_bank1").Value & ""
                            msg1 = ""
                        End If
                        drDetailsOfTrustOutIndiaTrustee("NameOfBeneficiaries") = msg
                        drDetailsOfTrustOutIndiaTrustee("AddressOfBeneficiaries") = msg1

                        If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                            drDetailsOfTrustOutIndiaTrustee("DateHeld") = MdaDate(rs.Fields("circle").Value & "")
                            ' This flag is "Y" only when circle reads exactly "YES" in any case,
                            ' so a lone "Y" gives "N". FA5 instead uses only the first letter.
                            drDetailsOfTrustOutIndiaTrustee("IncDrvTaxFlag") = IIf(UCase(rs.Fields("circle").Value & "") = "YES", "Y", "N")
                            ' The test reads back the flag just stored in the row, so the income
                            ' columns are written only for "Y".
                            If drDetailsOfTrustOutIndiaTrustee("IncDrvTaxFlag") = "Y" Then
                                drDetailsOfTrustOutIndiaTrustee("IncDrvFromTrust") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                                drDetailsOfTrustOutIndiaTrustee("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")

                                drDetailsOfTrustOutIndiaTrustee("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                                If (rs.Fields("fig_tot2").Value & "" = "") And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                                    drDetailsOfTrustOutIndiaTrustee("IncOfferedSch") = "OS"
                                End If

                                drDetailsOfTrustOutIndiaTrustee("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                            End If
                        End If

                        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                            drDetailsOfTrustOutIndiaTrustee("ZipCode") = rs.Fields("utn").Value & ""
                        End If
                        drDetailsOfTrustOutIndiaTrustee("ScheduleFA_Id") = Val("1")

                        tempclm = tempclm + 1
                        dtDetailsOfTrustOutIndiaTrustee.Rows.Add(drDetailsOfTrustOutIndiaTrustee)
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If

        ' FA7 rows are read only from 2015 on. Their table is fetched inside this block, so for
        ' earlier years DetailsOfOthSourcesIncOutsideIndia is left as it was.
        If Val(Mid(Glyear, 1, 4)) >= 2015 Then
            Dim dtDetailsOfOthSourcesIncOutsideIndia As New DataTable
            dtDetailsOfOthSourcesIncOutsideIndia = das.Tables("DetailsOfOthSourcesIncOutsideIndia")
            Dim drDetailsOfOthSourcesIncOutsideIndia As DataRow

            rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA7'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While rs.EOF <> True
                    If rs.Fields("name_bank").Value & "" <> "" Then
                        drDetailsOfOthSourcesIncOutsideIndia = dtDetailsOfOthSourcesIncOutsideIndia.NewRow()

                        drDetailsOfOthSourcesIncOutsideIndia("CountryName") = rs.Fields("name_bank").Value & ""
                        drDetailsOfOthSourcesIncOutsideIndia("CountryCode") = rs.Fields("sno_chal").Value & ""

                        msg = ""
                        msg1 = ""
                        ' The person's name comes before the first CR/LF in notes. The address
                        ' after it keeps any further line breaks, as in the settlor split of FA6.
                        d = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If d <> 0 Then
                            msg = Mid(rs.Fields("notes").Value & "", 1, d - 1)
                            msg1 = Mid(rs.Fields("notes").Value & "", d + 2)
                        Else
                            msg = rs.Fields("notes").Value & ""
                            msg1 = ""
                        End If
                        drDetailsOfOthSourcesIncOutsideIndia("NameOfPerson") = msg
                        drDetailsOfOthSourcesIncOutsideIndia("AddressOfPerson") = msg1

                        ' Income derived is always written, as whole-number text with "###0",
                        ' whatever the flag below says.
                        drDetailsOfOthSourcesIncOutsideIndia("IncDerived") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                        drDetailsOfOthSourcesIncOutsideIndia("NatureOfInc") = rs.Fields("nat_payment").Value & ""

                        ' Here the flag comes from state and is "Y" only when state reads "YES" in
                        ' any case. The offered amount and schedule columns follow only when the
                        ' flag is "Y".
                        drDetailsOfOthSourcesIncOutsideIndia("IncDrvTaxFlag") = IIf(UCase(rs.Fields("state").Value & "") = "YES", "Y", "N")
                        If drDetailsOfOthSourcesIncOutsideIndia("IncDrvTaxFlag") = "Y" Then
                            drDetailsOfOthSourcesIncOutsideIndia("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")

                            drDetailsOfOthSourcesIncOutsideIndia("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            If (rs.Fields("fig_tot2").Value & "" = "") And Val(Mid(Glyear, 1, 4)) >= 2019 Then
                                drDetailsOfOthSourcesIncOutsideIndia("IncOfferedSch") = "OS"
                            End If

                            drDetailsOfOthSourcesIncOutsideIndia("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If


                        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                            drDetailsOfOthSourcesIncOutsideIndia("ZipCode") = rs.Fields("utn").Value & ""
                        End If
                        drDetailsOfOthSourcesIncOutsideIndia("ScheduleFA_Id") = Val("1")

                        tempclm = tempclm + 1
                        dtDetailsOfOthSourcesIncOutsideIndia.Rows.Add(drDetailsOfOthSourcesIncOutsideIndia)
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If
        ' Every path that reaches this point has already closed the recordset, so only the
        ' reference is dropped here.
        rs = Nothing
    End Sub

End Class

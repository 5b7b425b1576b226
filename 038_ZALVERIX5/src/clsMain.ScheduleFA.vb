' Copies foreign-asset records for the current Glcode from the ret_taxes table into the DataTables
' already present in the passed DataSet. ScheduleFA_Details first checks that any record with a
' d_type from FA1 to FA8 exists. It then adds a single parent ScheduleFA row and runs one query
' per d_type, reusing one client-side recordset that is closed before each reopen. Every child row
' stores ScheduleFA_Id 1 so it hangs under that parent. The first four characters of GlYear, read
' as a number, decide which extra columns get filled (cut-offs 2013, 2015 and 2017) and whether
' the FA6 and FA7 blocks run at all.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class clsMain


    ''' <summary>
    ''' das must already contain the named tables with the columns written below. Nothing here
    ''' clears existing rows, so each call appends to whatever the tables already hold.
    ''' </summary>
    Sub ScheduleFA_Details(ByRef das As DataSet)
        Dim ADO As Recordset
        ADO = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, and every block
        ' below relies on that count to decide whether to walk the recordset.
        ADO.CursorLocation = CursorLocationEnum.adUseClient
        Dim Dtd_ScheduleFA As DataTable
        Dtd_ScheduleFA = New DataTable
        Dtd_ScheduleFA = das.Tables("ScheduleFA")
        ' Single quotes in Glcode are doubled before the value goes into the SQL text. This query
        ' only tests whether any FA1–FA8 record exists; its rows are never read.
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7' or d_type = 'FA8')", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' With no matching records the method returns before the parent row is added, so every
        ' table in das is left untouched.
        If ADO.RecordCount = 0 Then
            ADO.Close()
            Exit Sub
        End If
        Dim DRW As DataRow
        DRW = Dtd_ScheduleFA.NewRow
        ' Val("1") gives the Double 1. Each child row below copies this same value into
        ' ScheduleFA_Id to point at this one parent row.
        DRW("ScheduleFA_Id") = Val("1")
        DRW("ZALVERIX5_Id") = Val("1")
        Dtd_ScheduleFA.Rows.Add(DRW)
        Dim Dtd_DetForiegnBank, Dtd_DetFinInterest, Dtd_DetImmovProp, Dtd_DetOthAssets, Dtd_DetAccntsHvngSignAuth, Dtd_DetTrustOutsideIndia, Dtd_ForeignEquityDebtInt As DataTable
        Dtd_DetForiegnBank = New DataTable
        Dtd_DetForiegnBank = das.Tables("DetailsForiegnBank")
        Dtd_DetFinInterest = New DataTable
        Dtd_DetFinInterest = das.Tables("DetailsFinancialInterest")
        Dtd_DetImmovProp = New DataTable
        Dtd_DetImmovProp = das.Tables("DetailsImmovableProperty")
        Dtd_DetOthAssets = New DataTable
        Dtd_DetOthAssets = das.Tables("DetailsOthAssets")
        Dtd_DetAccntsHvngSignAuth = New DataTable
        Dtd_DetAccntsHvngSignAuth = das.Tables("DetailsOfAccntsHvngSigningAuth")
        Dtd_DetTrustOutsideIndia = New DataTable
        Dtd_DetTrustOutsideIndia = das.Tables("DetailsOfTrustOutIndiaTrustee")
        Dtd_ForeignEquityDebtInt = New DataTable
        Dtd_ForeignEquityDebtInt = das.Tables("DtlsForeignEquityDebtInterest")
        ' str1 and str2 receive the two halves of a text field split at its first CRLF, and m1
        ' holds the 1-based position of that CRLF (0 when there is none).
        Dim str1, str2 As String
        Dim m1, t1 As Double
        str1 = ""
        str2 = ""
        m1 = 0
        t1 = 1
        'Foreign Bank
        ADO.Close()
        ' The existence query is closed just before this, because an ADO recordset must be closed
        ' before it can be opened again. FA1 records fill the foreign bank table.
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If ADO.RecordCount > 0 Then
            ADO.MoveFirst()
            Do While Not ADO.EOF
                ' Records whose name_bank is empty are skipped. Concatenating with "" turns a
                ' DBNull field into "", so null names are skipped as well.
                If ADO.Fields("name_bank").Value & "" <> "" Then
                    Dim DRW1 As DataRow
                    DRW1 = Dtd_DetForiegnBank.NewRow
                    DRW1("CountryName") = ADO.Fields("name_bank").Value & ""
                    DRW1("CountryCode") = ADO.Fields("sno_chal").Value & ""
                    ' The notes field carries name and address separated by a line break. For
                    ' "Bank X" & vbCrLf & "London", m1 = 7, str1 = Mid(s, 1, 6) = "Bank X", and
                    ' str2 = Mid(s, 9) = "London". Only the first break splits the text; any later
                    ' lines stay inside str2.
                    m1 = InStr(ADO.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If m1 <> 0 Then
                        str1 = Mid(ADO.Fields("notes").Value & "", 1, m1 - 1)
                        str2 = Mid(ADO.Fields("notes").Value & "", m1 + 2)
                    Else
                        str1 = ADO.Fields("notes").Value & ""
                        str2 = ""
                    End If
                    DRW1("Bankname") = str1
                    DRW1("AddressOfBank") = str2
                    DRW1("NameAsInAccount") = ADO.Fields("add_bank1").Value & ""
                    ' Val reads the leading numeric part of the text and gives 0 for an empty or
                    ' non-numeric value, so a blank amount is stored as 0.
                    DRW1("PeakBalanceDuringYear") = Val(ADO.Fields("bank_amt").Value & "")
                    ' For GlYear "2016-17", Val(Mid(GlYear, 1, 4)) is 2016, so the 2013 and 2015
                    ' blocks run and the 2017 block does not. A GlYear that does not start with
                    ' digits gives 0 and skips every gated column.
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then DRW1("ForeignAccountNumber") = ADO.Fields("state").Value & ""
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' Spaces become underscores after upper-casing; for example, "beneficial
                        ' owner" is stored as "BENEFICIAL_OWNER".
                        DRW1("OwnerStatus") = Replace(UCase(ADO.Fields("add_bank2").Value & ""), " ", "_")
                        DRW1("AccOpenDate") = MdaDate(ADO.Fields("circle").Value & "")
                        ' Unlike the peak balance, these interest and tax values are copied as raw
                        ' text without Val.
                        DRW1("IntrstAccured") = ADO.Fields("nat_payment").Value & ""
                        DRW1("IntrstTaxAmt") = ADO.Fields("fig_tot1").Value & ""
                        DRW1("IntrstTaxSch") = ADO.Fields("fig_tot2").Value & ""
                        DRW1("IntrstTaxSchNo") = ADO.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DRW1("ZipCode") = ADO.Fields("utn").Value & ""
                        DRW1("IBANSWIFTCode") = ADO.Fields("s_wift").Value & ""
                    End If
                    DRW1("ScheduleFA_Id") = Val("1")
                    t1 = t1 + 1
                    Dtd_DetForiegnBank.Rows.Add(DRW1)
                End If
                ADO.MoveNext()
            Loop
        End If
        'Financial Interest
        ADO.Close()
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA2'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If ADO.RecordCount > 0 Then
            ADO.MoveFirst()
            Do While Not ADO.EOF
                ' Same empty-name skip as the FA1 block, here for FA2 financial-interest records.
                If ADO.Fields("name_bank").Value & "" <> "" Then
                    Dim DRW2 As DataRow
                    DRW2 = Dtd_DetFinInterest.NewRow
                    DRW2("CountryName") = ADO.Fields("name_bank").Value & ""
                    DRW2("CountryCode") = ADO.Fields("sno_chal").Value & ""
                    ' Same first-CRLF split as the FA1 block, giving the entity name and address.
                    m1 = InStr(ADO.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If m1 <> 0 Then
                        str1 = Mid(ADO.Fields("notes").Value & "", 1, m1 - 1)
                        str2 = Mid(ADO.Fields("notes").Value & "", m1 + 2)
                    Else
                        str1 = ADO.Fields("notes").Value & ""
                        str2 = ""
                    End If
                    DRW2("NameOfEntity") = str1
                    DRW2("AddressOfEntity") = str2
                    DRW2("NatureOfEntity") = ADO.Fields("add_bank1").Value & ""
                    DRW2("TotalInvestment") = Val(ADO.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' nat_payment is upper-cased and has its spaces turned into underscores,
                        ' the same way as the FA1 owner status.
                        DRW2("NatureOfInt") = UCase(Replace(UCase(ADO.Fields("nat_payment").Value & ""), " ", "_"))
                        DRW2("DateHeld") = MdaDate(ADO.Fields("circle").Value & "")
                        DRW2("IncFromInt") = Val(ADO.Fields("amt_recd").Value & "")
                        DRW2("NatureOfInc") = ADO.Fields("state").Value & ""
                        DRW2("IncTaxAmt") = Val(ADO.Fields("fig_tot1").Value & "")
                        DRW2("IncTaxSch") = ADO.Fields("fig_tot2").Value & ""
                        DRW2("IncTaxSchNo") = ADO.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then DRW2("ZipCode") = ADO.Fields("utn").Value & ""
                    DRW2("ScheduleFA_Id") = Val("1")
                    t1 = t1 + 1
                    Dtd_DetFinInterest.Rows.Add(DRW2)
                End If
                ADO.MoveNext()
            Loop
        End If
        'Immovable Property
        ADO.Close()
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA3'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If ADO.RecordCount > 0 Then
            ADO.MoveFirst()
            Do While Not ADO.EOF
                ' Same empty-name skip as above, here for FA3 immovable-property records.
                If ADO.Fields("name_bank").Value & "" <> "" Then
                    Dim DRW3 As DataRow
                    DRW3 = Dtd_DetImmovProp.NewRow
                    DRW3("CountryName") = ADO.Fields("name_bank").Value & ""
                    DRW3("CountryCode") = ADO.Fields("sno_chal").Value & ""
                    ' The property address is copied whole, including any line breaks, rather than
                    ' split.
                    DRW3("AddressOfProperty") = ADO.Fields("notes").Value & ""
                    DRW3("TotalInvestment") = Val(ADO.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        DRW3("Ownership") = Replace(UCase(ADO.Fields("nat_payment").Value & ""), " ", "_")
                        DRW3("DateOfAcq") = MdaDate(ADO.Fields("circle").Value & "")
                        DRW3("IncDrvProperty") = Val(ADO.Fields("amt_recd").Value & "")
                        DRW3("NatureOfInc") = ADO.Fields("state").Value & ""
                        DRW3("IncTaxAmt") = Val(ADO.Fields("fig_tot1").Value & "")
                        DRW3("IncTaxSch") = ADO.Fields("fig_tot2").Value & ""
                        DRW3("IncTaxSchNo") = ADO.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then DRW3("ZipCode") = ADO.Fields("utn").Value & ""
                    DRW3("ScheduleFA_Id") = Val("1")
                    t1 = t1 + 1
                    Dtd_DetImmovProp.Rows.Add(DRW3)
                End If
                ADO.MoveNext()
            Loop
        End If
        'Foreign Equity
        ADO.Close()
        ' The FA8 block runs between FA3 and FA4 and has no GlYear check, so all of its columns
        ' are written whatever the year.
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA8'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If ADO.RecordCount > 0 Then
            ADO.MoveFirst()
            Do While Not ADO.EOF
                If ADO.Fields("name_bank").Value & "" <> "" Then
                    Dim DRW7 As DataRow
                    DRW7 = Dtd_ForeignEquityDebtInt.NewRow
                    DRW7("CountryName") = ADO.Fields("name_bank").Value & ""
                    DRW7("CountryCode") = ADO.Fields("sno_chal").Value & ""
                    ' Here tds_sec supplies the entity name, while the other d_types use it for a
                    ' schedule number. The meaning of a ret_taxes column depends on d_type.
                    DRW7("NameOfEntity") = ADO.Fields("tds_sec").Value & ""
                    DRW7("AddressOfEntity") = ADO.Fields("notes").Value & ""
                    DRW7("ZipCode") = ADO.Fields("utn").Value & ""
                    DRW7("NatureOfEntity") = ADO.Fields("Nat_Payment").Value & ""
                    DRW7("InterestAcquiringDate") = MdaDate(ADO.Fields("circle").Value & "")
                    DRW7("InitialValOfInvstmnt") = Val(ADO.Fields("amt_recd").Value & "")
                    DRW7("PeakBalanceDuringPeriod") = Val(ADO.Fields("fig_tot1").Value & "")
                    DRW7("ClosingBalance") = Val(ADO.Fields("fig_tot2").Value & "")
                    DRW7("TotGrossAmtPaidCredited") = Val(ADO.Fields("Rate_Intt").Value & "")
                    DRW7("TotGrossProceeds") = Val(ADO.Fields("Last_Amt").Value & "")
                    DRW7("ScheduleFA_Id") = Val("1")
                    t1 = t1 + 1
                    Dtd_ForeignEquityDebtInt.Rows.Add(DRW7)
                End If
                ADO.MoveNext()
            Loop
        End If
        'Other Assets
        ADO.Close()
        ' Same empty-name skip as above, here for FA4 other-asset records.
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA4'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If ADO.RecordCount > 0 Then
            ADO.MoveFirst()
            Do While Not ADO.EOF
                If ADO.Fields("name_bank").Value & "" <> "" Then
                    Dim DRW4 As DataRow
                    DRW4 = Dtd_DetOthAssets.NewRow
                    DRW4("CountryName") = ADO.Fields("name_bank").Value & ""
                    DRW4("CountryCode") = ADO.Fields("sno_chal").Value & ""
                    DRW4("NatureOfAsset") = ADO.Fields("notes").Value & ""
                    DRW4("TotalInvestment") = Val(ADO.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        DRW4("Ownership") = Replace(UCase(ADO.Fields("nat_payment").Value & ""), " ", "_")
                        DRW4("DateOfAcq") = MdaDate(ADO.Fields("circle").Value & "")
                        DRW4("IncDrvAsset") = Val(ADO.Fields("amt_recd").Value & "")
                        DRW4("NatureOfInc") = ADO.Fields("state").Value & ""
                        DRW4("IncTaxAmt") = Val(ADO.Fields("fig_tot1").Value & "")
                        DRW4("IncTaxSch") = ADO.Fields("fig_tot2").Value & ""
                        DRW4("IncTaxSchNo") = ADO.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then DRW4("ZipCode") = ADO.Fields("utn").Value & ""
                    DRW4("ScheduleFA_Id") = Val("1")
                    t1 = t1 + 1
                    Dtd_DetOthAssets.Rows.Add(DRW4)
                End If
                ADO.MoveNext()
            Loop
        End If
        'Accounts having signing authority
        ADO.Close()
        ' For FA5, name_bank maps to the institution name, so the empty-name skip tests that
        ' value. Country columns are only filled from 2017 onward, and the country name comes from
        ' nat_payment.
        ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA5'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If ADO.RecordCount > 0 Then
            ADO.MoveFirst()
            Do While Not ADO.EOF
                If ADO.Fields("name_bank").Value & "" <> "" Then
                    Dim DRW5 As DataRow
                    DRW5 = Dtd_DetAccntsHvngSignAuth.NewRow
                    DRW5("NameOfInstitution") = ADO.Fields("name_bank").Value & ""
                    DRW5("AddressOfInstitution") = ADO.Fields("notes").Value & ""
                    DRW5("NameMentionedInAccnt") = ADO.Fields("add_bank1").Value & ""
                    DRW5("PeakBalanceOrInvestment") = Val(ADO.Fields("bank_amt").Value & "")
                    DRW5("ScheduleFA_Id") = Val("1")
                    If Val(Mid(GlYear, 1, 4)) >= 2013 Then DRW5("InstitutionAccountNumber") = ADO.Fields("state").Value & ""
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' The flag is the first character of circle, upper-cased. "yes" gives "Y",
                        ' "no" gives "N", and an empty field gives "". The four income columns
                        ' below are filled only when the flag is "Y".
                        DRW5("IncAccuredTaxFlag") = UCase(Mid(ADO.Fields("circle").Value & "", 1, 1))
                        If UCase(Mid(ADO.Fields("circle").Value & "", 1, 1)) = "Y" Then
                            ' Format with "###0" rounds to a whole number without grouping
                            ' separators. For example, "1234.56" becomes "1235", and an empty
                            ' field becomes Val 0, which formats as "0".
                            DRW5("IncAccuredInAcc") = Format(Val(ADO.Fields("amt_recd").Value & "" & ""), "###0")
                            DRW5("IncOfferedAmt") = Format(Val(ADO.Fields("fig_tot1").Value & "" & ""), "###0")
                            DRW5("IncOfferedSch") = ADO.Fields("fig_tot2").Value & ""
                            DRW5("IncOfferedSchNo") = ADO.Fields("tds_sec").Value & ""
                        End If
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DRW5("CountryName") = ADO.Fields("nat_payment").Value & ""
                        DRW5("CountryCode") = ADO.Fields("sno_chal").Value & ""
                        DRW5("ZipCode") = ADO.Fields("utn").Value & ""
                    End If
                    t1 = t1 + 1
                    Dtd_DetAccntsHvngSignAuth.Rows.Add(DRW5)
                End If
                ADO.MoveNext()
            Loop
        End If
        ' This Close runs unconditionally, so both year-gated blocks below start with a closed
        ' recordset. When GlYear is below 2013, no FA6 rows are read and the trust table gets no
        ' rows.
        ADO.Close()
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA6'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If ADO.RecordCount > 0 Then
                ADO.MoveFirst()
                Do While Not ADO.EOF
                    If ADO.Fields("name_bank").Value & "" <> "" Then
                        Dim DRW6 As DataRow
                        DRW6 = Dtd_DetTrustOutsideIndia.NewRow
                        DRW6("CountryName") = ADO.Fields("name_bank").Value & ""
                        DRW6("CountryCode") = ADO.Fields("sno_chal").Value & ""
                        ' The buffers are reset before each of the four splits in this block. Each
                        ' branch of the split also assigns both values, so one field's text never
                        ' carries into the next.
                        str1 = ""
                        str2 = ""
                        ' Four fields each hold a name and an address separated by a CRLF: notes
                        ' for the trust, state for other trustees, bank_amt for the settlor, and
                        ' add_bank1 for the beneficiaries. Here bank_amt is split as text instead
                        ' of being read as an amount.
                        m1 = InStr(ADO.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If m1 <> 0 Then
                            str1 = Mid(ADO.Fields("notes").Value & "", 1, m1 - 1)
                            str2 = Mid(ADO.Fields("notes").Value & "", m1 + 2)
                        Else
                            str1 = ADO.Fields("notes").Value & ""
                            str2 = ""
                        End If
                        DRW6("NameOfTrust") = str1
                        DRW6("AddressOfTrust") = str2
                        str1 = ""
                        str2 = ""
                        m1 = InStr(ADO.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                        If m1 <> 0 Then
                            str1 = Mid(ADO.Fields("state").Value & "", 1, m1 - 1)
                            str2 = Mid(ADO.Fields("state").Value & "", m1 + 2)
                        Else
                            str1 = ADO.Fields("state").Value & ""
                            str2 = ""
                        End If
                        DRW6("NameOfOtherTrustees") = str1
                        DRW6("AddressOfOtherTrustees") = str2
                        str1 = ""
                        str2 = ""
                        m1 = InStr(ADO.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                        If m1 <> 0 Then
                            str1 = Mid(ADO.Fields("bank_amt").Value & "", 1, m1 - 1)
                            str2 = Mid(ADO.Fields("bank_amt").Value & "", m1 + 2)
                        Else
                            str1 = ADO.Fields("bank_amt").Value & ""
                            str2 = ""
                        End If
                        DRW6("NameOfSettlor") = str1
                        DRW6("AddressOfSettlor") = str2
                        str1 = ""
                        str2 = ""
                        m1 = InStr(ADO.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                        If m1 <> 0 Then
                            str1 = Mid(ADO.Fields("add_bank1").Value & "", 1, m1 - 1)
                            str2 = Mid(ADO.Fields("add_bank1").Value & "", m1 + 2)
                        Else
                            str1 = ADO.Fields("add_bank1").Value & ""
                            str2 = ""
                        End If
                        DRW6("NameOfBeneficiaries") = str1
                        DRW6("AddressOfBeneficiaries") = str2
                        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                            ' circle feeds both the date column and the flag on the next line.
                            DRW6("DateHeld") = MdaDate(ADO.Fields("circle").Value & "")
                            ' The flag is "Y" only when circle, upper-cased, equals exactly "YES";
                            ' "Y", "yes " and an empty value all give "N".
                            DRW6("IncDrvTaxFlag") = IIf(UCase(ADO.Fields("circle").Value & "") = "YES", "Y", "N")
                            ' The test reads back the value just stored in the row. With Option
                            ' Strict Off, this comparison between an Object and a String is
                            ' resolved at run time.
                            If DRW6("IncDrvTaxFlag") = "Y" Then
                                DRW6("IncDrvFromTrust") = Format(Val(ADO.Fields("amt_recd").Value & "" & ""), "###0")
                                DRW6("IncOfferedAmt") = Format(Val(ADO.Fields("fig_tot1").Value & "" & ""), "###0")
                                DRW6("IncOfferedSch") = ADO.Fields("fig_tot2").Value & ""
                                DRW6("IncOfferedSchNo") = ADO.Fields("tds_sec").Value & ""
                            End If
                        End If
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            DRW6("ZipCode") = ADO.Fields("utn").Value & ""
                        End If
                        DRW6("ScheduleFA_Id") = Val("1")
                        t1 = t1 + 1
                        Dtd_DetTrustOutsideIndia.Rows.Add(DRW6)
                    End If
                    ADO.MoveNext()
                Loop
            End If
            ' Closing inside the gate leaves the recordset closed again for the FA7 block, which
            ' opens it next.
            ADO.Close()
        End If
        ' The other-sources table is only looked up inside this gate, so das needs
        ' DetailsOfOthSourcesIncOutsideIndia only when the year is 2015 or later.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            Dim Dtd_DtlsFrmOthSrcOutIndia As DataTable
            Dtd_DtlsFrmOthSrcOutIndia = New DataTable
            Dtd_DtlsFrmOthSrcOutIndia = das.Tables("DetailsOfOthSourcesIncOutsideIndia")
            ADO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'FA7'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If ADO.RecordCount > 0 Then
                ADO.MoveFirst()
                Do While Not ADO.EOF
                    If ADO.Fields("name_bank").Value & "" <> "" Then
                        Dim DRW8 As DataRow
                        DRW8 = Dtd_DtlsFrmOthSrcOutIndia.NewRow
                        DRW8("CountryName") = ADO.Fields("name_bank").Value & ""
                        DRW8("CountryCode") = ADO.Fields("sno_chal").Value & ""
                        str1 = ""
                        str2 = ""
                        ' The notes field is split at its first CRLF into the person's name and
                        ' address.
                        m1 = InStr(ADO.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If m1 <> 0 Then
                            str1 = Mid(ADO.Fields("notes").Value & "", 1, m1 - 1)
                            str2 = Mid(ADO.Fields("notes").Value & "", m1 + 2)
                        Else
                            str1 = ADO.Fields("notes").Value & ""
                            str2 = ""
                        End If
                        DRW8("NameOfPerson") = str1
                        DRW8("AddressOfPerson") = str2
                        ' The derived income is always written as a rounded whole number, whether
                        ' or not the flag below is "Y".
                        DRW8("IncDerived") = Format(Val(ADO.Fields("amt_recd").Value & "" & ""), "###0")
                        DRW8("NatureOfInc") = ADO.Fields("nat_payment").Value & ""
                        ' Here the flag comes from the state field and is "Y" only for an exact,
                        ' case-insensitive "YES". The offered amount, schedule and schedule number
                        ' are written only in that case.
                        DRW8("IncDrvTaxFlag") = IIf(UCase(ADO.Fields("state").Value & "") = "YES", "Y", "N")
                        If DRW8("IncDrvTaxFlag") = "Y" Then
                            DRW8("IncOfferedAmt") = Format(Val(ADO.Fields("fig_tot1").Value & "" & ""), "###0")
                            DRW8("IncOfferedSch") = ADO.Fields("fig_tot2").Value & ""
                            DRW8("IncOfferedSchNo") = ADO.Fields("tds_sec").Value & ""
                        End If
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            DRW8("ZipCode") = ADO.Fields("utn").Value & ""
                        End If
                        DRW8("ScheduleFA_Id") = Val("1")
                        t1 = t1 + 1
                        Dtd_DtlsFrmOthSrcOutIndia.Rows.Add(DRW8)
                    End If
                    ADO.MoveNext()
                Loop
            End If
            ADO.Close()
        End If
        ' The recordset was already closed on every path that reaches this line; this releases the
        ' reference.
        ADO = Nothing
    End Sub


End Class

' Copies one client's foreign-asset entries from the ret_taxes table into a ScheduleFA parent row
' and up to six child tables of the DataSet the caller passes in. The client is chosen by the
' trimmed Glcode, and the year-dependent columns are chosen by GlYear. A single ADODB recordset is
' reused throughout. A first query over d_type FA1 to FA7 decides whether anything is written at
' all. Each d_type is then opened, walked row by row into its own child table, and closed before
' the next one is opened. The class-level Glcode, GlYear, con and MdaDate are shared by every
' step, and each child row points at the one parent row through ScheduleFA_Id = 1.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' Fills tables that already exist in das, looked up by name. If a named table is absent, the
    ''' lookup yields Nothing and the first NewRow on it throws. Rows are appended to whatever the
    ''' tables already hold, so a second call adds a second parent row with the same id.
    ''' </summary>
    Public Sub ScheduleFA_Details(ByRef das As DataSet)
        Dim rs As ADODB.Recordset
        Dim adotable As System.Data.DataTable
        Dim adorow As DataRow
        Dim nam1 As String
        Dim nam2 As String
        ' Doubling single quotes keeps the code inside the SQL string literal. For example, a code
        ' of O'Neil becomes O''Neil in the WHERE clause. Trim drops surrounding spaces so they do
        ' not cause a mismatch.
        Dim sqlCode As String = Replace(Trim(Glcode), "'", "''")

        rs = New ADODB.Recordset
        ' With a client-side cursor, RecordCount reports the real number of rows. Every "no rows"
        ' test below relies on that count.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        adotable = New DataTable
        ' The empty table created on the line above is discarded here. From this point adotable is
        ' the DataSet's own ScheduleFA table, so rows added to it land in das.
        adotable = das.Tables("ScheduleFA")
        ' This probe covers all seven entry types at once. It only serves to decide whether the
        ' schedule is produced at all.
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' A client with no FA entries leaves das untouched: no parent row and no child rows are
        ' added.
        If rs.RecordCount = 0 Then Exit Sub
        ' The single parent row gets id 1 for both ScheduleFA_Id and ZALVERIX7_Id. Val("1") yields
        ' the Double 1, which the columns receive as their value.
        adorow = adotable.NewRow()
        adorow("ScheduleFA_Id") = Val("1")
        adorow("ZALVERIX7_Id") = Val("1")
        adotable.Rows.Add(adorow)

        ' Each child table is fetched from das the same way as the parent. The separate row
        ' variable is refilled for every qualifying record.
        Dim DetailsForiegnBank As DataTable = New DataTable
        DetailsForiegnBank = das.Tables("DetailsForiegnBank")
        Dim DetailsForiegnBankrow As DataRow

        Dim DetailsFinancialInterest As DataTable = New DataTable
        DetailsFinancialInterest = das.Tables("DetailsFinancialInterest")
        Dim DetailsFinancialInterestrow As DataRow

        Dim DetailsImmovableProperty As DataTable = New DataTable
        DetailsImmovableProperty = das.Tables("DetailsImmovableProperty")
        Dim DetailsImmovablePropertyrow As DataRow

        Dim DetailsOthAssets As DataTable = New DataTable
        DetailsOthAssets = das.Tables("DetailsOthAssets")
        Dim DetailsOthAssetsrow As DataRow

        Dim DetailsOfAccntsHvngSigningAuth As DataTable = New DataTable
        DetailsOfAccntsHvngSigningAuth = das.Tables("DetailsOfAccntsHvngSigningAuth")
        Dim DetailsOfAccntsHvngSigningAuthrow As DataRow

        Dim DetailsOfTrustOutIndiaTrustee As DataTable = New DataTable
        DetailsOfTrustOutIndiaTrustee = das.Tables("DetailsOfTrustOutIndiaTrustee")
        Dim DetailsOfTrustOutIndiaTrusteerow As DataRow
        ' str1 and str2 hold the two halves of a split text column in the FA6 and FA7 passes.
        ' cntrows holds the InStr position of the first CRLF.
        Dim str1 As String = ""
        Dim str2 As String = ""
        Dim cntrows As Double = 0
        Dim seq_no As Double = 1

        ' The recordset must be closed before it can be opened again with the narrower FA1 filter.
        rs.Close()
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' A count of 0, or of -1 if the provider cannot count, skips the loop, and the child table
        ' stays empty.
        If Not (rs.RecordCount <= 0) Then
            rs.MoveFirst()
            Do While Not rs.EOF
                ' Null becomes "" through the & "" concatenation, so rows whose name_bank is Null
                ' or blank are both skipped. This same guard opens every pass below.
                If rs.Fields("name_bank").Value & "" <> "" Then
                    DetailsForiegnBankrow = DetailsForiegnBank.NewRow
                    DetailsForiegnBankrow("CountryName") = rs.Fields("name_bank").Value & ""
                    DetailsForiegnBankrow("CountryCode") = rs.Fields("sno_chal").Value & ""
                    ' InStr returns the 1-based position of the first CRLF in notes, or 0 if there
                    ' is none. Comparing the Double with Nothing therefore tests against 0.
                    cntrows = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If cntrows <> Nothing Then
                        ' Text before the first CRLF goes to the bank name, and text after the
                        ' CR+LF pair goes to the address. For example, "ABC Bank" CRLF "London"
                        ' gives cntrows 9, nam1 = Mid(s,1,8) = "ABC Bank" and nam2 = Mid(s,11) =
                        ' "London". Later line breaks stay inside nam2.
                        nam1 = Mid(rs.Fields("notes").Value & "", 1, cntrows - 1)
                        nam2 = Mid(rs.Fields("notes").Value & "", cntrows + 2)
                    Else
                        nam1 = rs.Fields("notes").Value & ""
                        nam2 = ""
                    End If
                    DetailsForiegnBankrow("Bankname") = nam1
                    DetailsForiegnBankrow("AddressOfBank") = nam2
                    DetailsForiegnBankrow("NameAsInAccount") = rs.Fields("add_bank1").Value & ""
                    ' Val reads only the leading number and returns 0 for empty text. "2500.75"
                    ' gives 2500.75, while "12,500" gives 12 because Val stops at the comma.
                    DetailsForiegnBankrow("PeakBalanceDuringYear") = Val(rs.Fields("bank_amt").Value & "")
                    DetailsForiegnBankrow("ForeignAccountNumber") = rs.Fields("state").Value & ""

                    ' The first four characters of GlYear decide which columns are filled.
                    ' "2016-17" gives 2016, which fills this block but not the 2017 one. A
                    ' non-numeric GlYear gives 0, which fills neither.
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' Spaces become underscores after upper-casing, so "ab cd" is stored as
                        ' "AB_CD".
                        DetailsForiegnBankrow("OwnerStatus") = Replace(UCase(rs.Fields("add_bank2").Value & ""), " ", "_")
                        DetailsForiegnBankrow("AccOpenDate") = MdaDate(rs.Fields("circle").Value & "")
                        DetailsForiegnBankrow("IntrstAccured") = rs.Fields("nat_payment").Value & ""
                        DetailsForiegnBankrow("IntrstTaxAmt") = rs.Fields("fig_tot1").Value & ""
                        DetailsForiegnBankrow("IntrstTaxSch") = rs.Fields("fig_tot2").Value & ""
                        DetailsForiegnBankrow("IntrstTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If

                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DetailsForiegnBankrow("ZipCode") = rs.Fields("utn").Value & ""
                        DetailsForiegnBankrow("IBANSWIFTCode") = rs.Fields("s_wift").Value & ""

                    End If

                    ' Every child row points at the single parent row, which was given id 1 above.
                    DetailsForiegnBankrow("ScheduleFA_Id") = Val("1")
                    seq_no = seq_no + 1
                    ' The row joins the table only here, after all columns are set. NewRow alone
                    ' does not add it.
                    DetailsForiegnBank.Rows.Add(DetailsForiegnBankrow)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        'FA2
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not (rs.RecordCount <= 0) Then
            rs.MoveFirst()
            Do While Not rs.EOF
                If rs.Fields("name_bank").Value & "" <> "" Then
                    DetailsFinancialInterestrow = DetailsFinancialInterest.NewRow
                    DetailsFinancialInterestrow("CountryName") = rs.Fields("name_bank").Value & ""
                    DetailsFinancialInterestrow("CountryCode") = rs.Fields("sno_chal").Value & ""
                    cntrows = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If cntrows <> Nothing Then
                        nam1 = Mid(rs.Fields("notes").Value & "", 1, cntrows - 1)
                        nam2 = Mid(rs.Fields("notes").Value & "", cntrows + 2)
                    Else
                        nam1 = rs.Fields("notes").Value & ""
                        nam2 = ""
                    End If
                    DetailsFinancialInterestrow("NameOfEntity") = nam1
                    DetailsFinancialInterestrow("AddressOfEntity") = nam2
                    DetailsFinancialInterestrow("NatureOfEntity") = rs.Fields("add_bank1").Value & ""
                    DetailsFinancialInterestrow("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' Nature of interest is normalised the same way as OwnerStatus in FA1:
                        ' upper case, with spaces turned into underscores.
                        DetailsFinancialInterestrow("NatureOfInt") = UCase(Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_"))
                        DetailsFinancialInterestrow("DateHeld") = MdaDate(rs.Fields("circle").Value & "")
                        ' For FA2, the income amount comes from amt_recd and its nature from
                        ' state. FA1 instead stores the account number in state.
                        DetailsFinancialInterestrow("IncFromInt") = Val(rs.Fields("amt_recd").Value & "")
                        DetailsFinancialInterestrow("NatureOfInc") = rs.Fields("state").Value & ""
                        DetailsFinancialInterestrow("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                        DetailsFinancialInterestrow("IncTaxSch") = rs.Fields("fig_tot2").Value & ""
                        DetailsFinancialInterestrow("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DetailsFinancialInterestrow("ZipCode") = rs.Fields("utn").Value & ""

                    End If
                    DetailsFinancialInterestrow("ScheduleFA_Id") = Val("1")

                    seq_no = seq_no + 1
                    DetailsFinancialInterest.Rows.Add(DetailsFinancialInterestrow)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        'FA3
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not (rs.RecordCount <= 0) Then
            rs.MoveFirst()
            Do While Not rs.EOF
                If rs.Fields("name_bank").Value & "" <> "" Then
                    DetailsImmovablePropertyrow = DetailsImmovableProperty.NewRow
                    DetailsImmovablePropertyrow("CountryName") = rs.Fields("name_bank").Value & ""
                    DetailsImmovablePropertyrow("CountryCode") = rs.Fields("sno_chal").Value & ""
                    DetailsImmovablePropertyrow("AddressOfProperty") = rs.Fields("notes").Value & ""
                    DetailsImmovablePropertyrow("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        DetailsImmovablePropertyrow("Ownership") = Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")
                        DetailsImmovablePropertyrow("DateOfAcq") = MdaDate(rs.Fields("circle").Value & "")
                        DetailsImmovablePropertyrow("IncDrvProperty") = Val(rs.Fields("amt_recd").Value & "")
                        DetailsImmovablePropertyrow("NatureOfInc") = rs.Fields("state").Value & ""
                        DetailsImmovablePropertyrow("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                        DetailsImmovablePropertyrow("IncTaxSch") = rs.Fields("fig_tot2").Value & ""
                        DetailsImmovablePropertyrow("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If
                    ' On the single-line If form, only ZipCode depends on the 2017 test, so
                    ' ScheduleFA_Id on the next line is always set.
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then DetailsImmovablePropertyrow("ZipCode") = rs.Fields("utn").Value & ""
                    DetailsImmovablePropertyrow("ScheduleFA_Id") = Val("1")
                    seq_no = seq_no + 1
                    DetailsImmovableProperty.Rows.Add(DetailsImmovablePropertyrow)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        '<additional schedule FA data>
        'FA4
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not (rs.RecordCount <= 0) Then
            rs.MoveFirst()
            Do While Not rs.EOF
                If rs.Fields("name_bank").Value & "" <> "" Then
                    DetailsOthAssetsrow = DetailsOthAssets.NewRow
                    DetailsOthAssetsrow("CountryName") = rs.Fields("name_bank").Value & ""
                    DetailsOthAssetsrow("CountryCode") = rs.Fields("sno_chal").Value & ""
                    DetailsOthAssetsrow("NatureOfAsset") = rs.Fields("notes").Value & ""
                    DetailsOthAssetsrow("TotalInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        DetailsOthAssetsrow("Ownership") = Replace(UCase(rs.Fields("nat_payment").Value & ""), " ", "_")
                        DetailsOthAssetsrow("DateOfAcq") = MdaDate(rs.Fields("circle").Value & "")
                        DetailsOthAssetsrow("IncDrvAsset") = Val(rs.Fields("amt_recd").Value & "")
                        DetailsOthAssetsrow("NatureOfInc") = rs.Fields("state").Value & ""
                        DetailsOthAssetsrow("IncTaxAmt") = Val(rs.Fields("fig_tot1").Value & "")
                        DetailsOthAssetsrow("IncTaxSch") = rs.Fields("fig_tot2").Value & ""
                        DetailsOthAssetsrow("IncTaxSchNo") = rs.Fields("tds_sec").Value & ""
                    End If

                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then DetailsOthAssetsrow("ZipCode") = rs.Fields("utn").Value & ""
                    DetailsOthAssetsrow("ScheduleFA_Id") = Val("1")
                    seq_no = seq_no + 1
                    DetailsOthAssets.Rows.Add(DetailsOthAssetsrow)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        'FA5
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not (rs.RecordCount <= 0) Then
            rs.MoveFirst()
            Do While Not rs.EOF
                If rs.Fields("name_bank").Value & "" <> "" Then
                    DetailsOfAccntsHvngSigningAuthrow = DetailsOfAccntsHvngSigningAuth.NewRow
                    ' In FA5, name_bank holds the institution name rather than a country, yet it
                    ' still gates the row. The country columns are filled only from 2017, with the
                    ' name taken from nat_payment.
                    DetailsOfAccntsHvngSigningAuthrow("NameOfInstitution") = rs.Fields("name_bank").Value & ""
                    DetailsOfAccntsHvngSigningAuthrow("AddressOfInstitution") = rs.Fields("notes").Value & ""
                    DetailsOfAccntsHvngSigningAuthrow("NameMentionedInAccnt") = rs.Fields("add_bank1").Value & ""
                    DetailsOfAccntsHvngSigningAuthrow("PeakBalanceOrInvestment") = Val(rs.Fields("bank_amt").Value & "")
                    DetailsOfAccntsHvngSigningAuthrow("InstitutionAccountNumber") = rs.Fields("state").Value & ""
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' The flag is the first character of circle, upper-cased. "yes" gives "Y",
                        ' "no" gives "N", and an empty circle gives "".
                        DetailsOfAccntsHvngSigningAuthrow("IncAccuredTaxFlag") = UCase(Mid(rs.Fields("circle").Value & "", 1, 1))
                        ' The four income columns are filled only when that first character is Y.
                        ' Otherwise they stay at the table's default.
                        If UCase(Mid(rs.Fields("circle").Value & "", 1, 1)) = "Y" Then
                            ' Format with "###0" turns the Val result into text with no decimals
                            ' or digit grouping. For example, 1234.56 is stored as "1235" and 0 as
                            ' "0".
                            DetailsOfAccntsHvngSigningAuthrow("IncAccuredInAcc") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                            DetailsOfAccntsHvngSigningAuthrow("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")
                            DetailsOfAccntsHvngSigningAuthrow("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            DetailsOfAccntsHvngSigningAuthrow("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If
                    End If

                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DetailsOfAccntsHvngSigningAuthrow("CountryName") = rs.Fields("nat_payment").Value & ""
                        DetailsOfAccntsHvngSigningAuthrow("CountryCode") = rs.Fields("sno_chal").Value & ""
                        DetailsOfAccntsHvngSigningAuthrow("ZipCode") = rs.Fields("utn").Value & ""
                    End If
                    DetailsOfAccntsHvngSigningAuthrow("ScheduleFA_Id") = Val("1")
                    seq_no = seq_no + 1
                    DetailsOfAccntsHvngSigningAuth.Rows.Add(DetailsOfAccntsHvngSigningAuthrow)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()

        'FA6
        rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA6'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Not (rs.RecordCount <= 0) Then
            rs.MoveFirst()
            Do While Not rs.EOF
                If rs.Fields("name_bank").Value & "" <> "" Then

                    DetailsOfTrustOutIndiaTrusteerow = DetailsOfTrustOutIndiaTrustee.NewRow
                    DetailsOfTrustOutIndiaTrusteerow("CountryName") = rs.Fields("name_bank").Value & ""
                    DetailsOfTrustOutIndiaTrusteerow("CountryCode") = rs.Fields("sno_chal").Value & ""
                    '1184-1
                    str1 = ""
                    str2 = ""
                    ' FA6 splits four text columns at their first CRLF: notes, state, bank_amt and
                    ' add_bank1. Each split feeds a name and address pair, for the trust, the
                    ' other trustees, the settlor and the beneficiaries.
                    cntrows = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If cntrows <> Nothing Then
                        str1 = Mid(rs.Fields("notes").Value & "", 1, cntrows - 1)
                        str2 = Mid(rs.Fields("notes").Value & "", cntrows + 2)
                    Else
                        str1 = rs.Fields("notes").Value & ""
                        str2 = ""
                    End If

                    DetailsOfTrustOutIndiaTrusteerow("NameOfTrust") = str1
                    DetailsOfTrustOutIndiaTrusteerow("AddressOfTrust") = str2
                    '1184(2)
                    str1 = ""
                    str2 = ""
                    cntrows = InStr(rs.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                    If cntrows <> Nothing Then
                        str1 = Mid(rs.Fields("state").Value & "", 1, cntrows - 1)
                        str2 = Mid(rs.Fields("state").Value & "", cntrows + 2)
                    Else
                        str1 = rs.Fields("state").Value & ""
                        str2 = ""
                    End If

                    DetailsOfTrustOutIndiaTrusteerow("NameOfOtherTrustees") = str1
                    DetailsOfTrustOutIndiaTrusteerow("AddressOfOtherTrustees") = str2
                    '1184(3)
                    str1 = ""
                    str2 = ""
                    ' In this pass bank_amt is treated as text and split for the settlor. It is
                    ' not run through Val.
                    cntrows = InStr(rs.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                    If cntrows <> Nothing Then
                        str1 = Mid(rs.Fields("bank_amt").Value & "", 1, cntrows - 1)
                        str2 = Mid(rs.Fields("bank_amt").Value & "", cntrows + 2)
                    Else
                        str1 = rs.Fields("bank_amt").Value & ""
                        str2 = ""
                    End If
                    DetailsOfTrustOutIndiaTrusteerow("NameOfSettlor") = str1
                    DetailsOfTrustOutIndiaTrusteerow("AddressOfSettlor") = str2
                    '1184(4)
                    str1 = ""
                    str2 = ""
                    cntrows = InStr(rs.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                    If cntrows <> Nothing Then
                        str1 = Mid(rs.Fields("add_bank1").Value & "", 1, cntrows - 1)
                        str2 = Mid(rs.Fields("add_bank1").Value & "", cntrows + 2)
                    Else
                        str1 = rs.Fields("add_bank1").Value & ""
                        str2 = ""
                    End If
                    DetailsOfTrustOutIndiaTrusteerow("NameOfBeneficiaries") = str1
                    DetailsOfTrustOutIndiaTrusteerow("AddressOfBeneficiaries") = str2
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        ' circle feeds both DateHeld, through MdaDate, and the tax flag on the
                        ' next line.
                        DetailsOfTrustOutIndiaTrusteerow("DateHeld") = MdaDate(rs.Fields("circle").Value & "")
                        ' In FA6 only the whole word YES, in any case, gives "Y". Any other value,
                        ' including a lone "Y", gives "N". FA5 instead looks only at the first
                        ' letter.
                        DetailsOfTrustOutIndiaTrusteerow("IncDrvTaxFlag") = IIf(UCase(rs.Fields("circle").Value & "") = "YES", "Y", "N")
                        ' Under Option Strict Off, the Object read back from the row is compared
                        ' late-bound with "Y". The income columns are filled only for "Y".
                        If DetailsOfTrustOutIndiaTrusteerow("IncDrvTaxFlag") = "Y" Then
                            DetailsOfTrustOutIndiaTrusteerow("IncDrvFromTrust") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                            DetailsOfTrustOutIndiaTrusteerow("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")
                            DetailsOfTrustOutIndiaTrusteerow("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            DetailsOfTrustOutIndiaTrusteerow("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DetailsOfTrustOutIndiaTrusteerow("ZipCode") = rs.Fields("utn").Value & ""
                    End If
                    DetailsOfTrustOutIndiaTrusteerow("ScheduleFA_Id") = Val("1")
                    seq_no = seq_no + 1
                    DetailsOfTrustOutIndiaTrustee.Rows.Add(DetailsOfTrustOutIndiaTrusteerow)
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        '</additional schedule FA data>

        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            'FA7
            Dim DetailsOfOthSourcesIncOutsideIndia As DataTable = New DataTable
            ' The FA7 table is looked up only when the year test passes. For earlier years das is
            ' never asked for it.
            DetailsOfOthSourcesIncOutsideIndia = das.Tables("DetailsOfOthSourcesIncOutsideIndia")
            Dim DetailsOthSourcesIncOutsideIndiaRow As DataRow
            rs.Open("select * from ret_taxes where code = '" & sqlCode & "' and d_type = 'FA7'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Not (rs.RecordCount <= 0) Then
                rs.MoveFirst()
                Do While Not rs.EOF
                    If rs.Fields("name_bank").Value & "" <> "" Then


                        DetailsOthSourcesIncOutsideIndiaRow = DetailsOfOthSourcesIncOutsideIndia.NewRow()
                        DetailsOthSourcesIncOutsideIndiaRow("CountryName") = rs.Fields("name_bank").Value & ""
                        DetailsOthSourcesIncOutsideIndiaRow("CountryCode") = rs.Fields("sno_chal").Value & ""

                        str1 = ""
                        str2 = ""
                        ' notes splits at its first CRLF into the name and the address of the
                        ' person paying the income.
                        cntrows = InStr(rs.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If cntrows <> Nothing Then
                            str1 = Mid(rs.Fields("notes").Value & "", 1, cntrows - 1)
                            str2 = Mid(rs.Fields("notes").Value & "", cntrows + 2)
                        Else
                            str1 = rs.Fields("notes").Value & ""
                            str2 = ""
                        End If

                        DetailsOthSourcesIncOutsideIndiaRow("NameOfPerson") = str1
                        DetailsOthSourcesIncOutsideIndiaRow("AddressOfPerson") = str2
                        ' In FA7 the income amount is always written, rounded to whole units as
                        ' text. Only the offered-income columns depend on the flag.
                        DetailsOthSourcesIncOutsideIndiaRow("IncDerived") = Format(Val(rs.Fields("amt_recd").Value & "" & ""), "###0")
                        DetailsOthSourcesIncOutsideIndiaRow("NatureOfInc") = rs.Fields("nat_payment").Value & ""
                        ' Here the flag comes from state, again with only the whole word YES
                        ' giving "Y".
                        DetailsOthSourcesIncOutsideIndiaRow("IncDrvTaxFlag") = IIf(UCase(rs.Fields("state").Value & "") = "YES", "Y", "N")
                        If DetailsOthSourcesIncOutsideIndiaRow("IncDrvTaxFlag") = "Y" Then
                            DetailsOthSourcesIncOutsideIndiaRow("IncOfferedAmt") = Format(Val(rs.Fields("fig_tot1").Value & "" & ""), "###0")
                            DetailsOthSourcesIncOutsideIndiaRow("IncOfferedSch") = rs.Fields("fig_tot2").Value & ""
                            DetailsOthSourcesIncOutsideIndiaRow("IncOfferedSchNo") = rs.Fields("tds_sec").Value & ""
                        End If

                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            DetailsOthSourcesIncOutsideIndiaRow("ZipCode") = rs.Fields("utn").Value & ""
                        End If
                        DetailsOthSourcesIncOutsideIndiaRow("ScheduleFA_Id") = Val("1")
                        seq_no = seq_no + 1
                        DetailsOfOthSourcesIncOutsideIndia.Rows.Add(DetailsOthSourcesIncOutsideIndiaRow)
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If

        ' The recordset was already closed after the last pass that ran. Setting it to Nothing
        ' drops the reference.
        rs = Nothing
    End Sub
End Class

' Fills the ScheduleFA table of a caller-supplied DataSet and its child detail tables from the
' ret_taxes rows for MdMain.Glcode. Each d_type code from FA1 to FA7 feeds one child table. A
' first query over all seven codes decides whether anything is written. If any rows match, one
' parent row with ScheduleFA_Id 1 is added, and every child row points back to it through that
' same id. Each section then reopens one shared ADODB recordset for its own code, skips rows with
' an empty name_bank, and maps the generic ret_taxes columns onto that table's columns, so a
' column such as notes or state means something different per code. The first four characters of
' MdMain.GlYear gate extra columns: 2015 or more adds a group of fields and the FA7 table, and
' 2017 or more adds ZipCode and a few others.
Option Strict Off
Option Explicit On

Partial Public Class clsMain

#Region "ZALVERIX-7"
    'collection-ZALVERIX_7
    Public Sub ScheduleFA_Details(ByRef das As DataSet)
        Dim rs_tax As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of fetched rows, which
        ' every RecordCount test below relies on. A server-side cursor can report -1 instead.
        rs_tax.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim dtMain As New DataTable
        dtMain = das.Tables("ScheduleFA")
        ' Glcode is trimmed and each single quote is doubled so the value stays inside the quoted
        ' SQL literal, for example AB'C becomes AB''C. This query only tests whether any of the
        ' seven codes has rows; its rows are not read.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and (d_type = 'FA1' or d_type = 'FA2' or d_type = 'FA3' or d_type = 'FA4' or d_type = 'FA5' or d_type = 'FA6' or d_type = 'FA7')", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no rows for any code the method leaves before the parent row is added, so the
        ' DataSet gets no ScheduleFA row and no detail rows.
        If rs_tax.RecordCount = 0 Then
            rs_tax.Close()
            Exit Sub
        End If
        Dim drScheduleFA As DataRow
        ' One parent row is created, and both ids are fixed at 1 (Val("1") yields the Double 1).
        ' Every detail row below writes the same 1 into ScheduleFA_Id to link to this row.
        drScheduleFA = dtMain.NewRow
        drScheduleFA("ScheduleFA_Id") = Val("1")
        drScheduleFA("ZALVERIX7_Id") = Val("1")
        dtMain.Rows.Add(drScheduleFA)

        Dim dtDetailsForiegnBank As New DataTable
        dtDetailsForiegnBank = das.Tables("DetailsForiegnBank")

        Dim dtDetailsFinancialInterest As New DataTable
        dtDetailsFinancialInterest = das.Tables("DetailsFinancialInterest")

        Dim dtDetailsImmovableProperty As New DataTable
        dtDetailsImmovableProperty = das.Tables("DetailsImmovableProperty")

        Dim dtDetailsOthAssets As New DataTable
        dtDetailsOthAssets = das.Tables("DetailsOthAssets")

        Dim dtDetailsOfAccntsHvngSigningAuth As New DataTable
        dtDetailsOfAccntsHvngSigningAuth = das.Tables("DetailsOfAccntsHvngSigningAuth")


        Dim dtDetailsOfTrustOutIndiaTrustee As New DataTable
        dtDetailsOfTrustOutIndiaTrustee = das.Tables("DetailsOfTrustOutIndiaTrustee")

        Dim drDetailsForiegnBank As DataRow
        Dim drDetailsFinancialInterest As DataRow
        Dim drDetailsImmovableProperty As DataRow
        Dim drDetailsOthAssets As DataRow
        Dim drDetailsOfAccntsHvngSigningAuth As DataRow
        Dim drDetailsOfTrustOutIndiaTrustee As DataRow

        ' name and add receive the two halves of a text split at its first line break, and seek1
        ' holds the split position. All sections share and reuse these variables.
        Dim name As String = ""
        Dim add As String = ""
        Dim seek1 As Double = 0
        Dim seek2 As Double = 1

        '[1] Details of Foreign Banks..START
        rs_tax.Close()
        ' Each section closes and reopens the same recordset with a single d_type, because an ADO
        ' recordset must be closed before Open can be called on it again.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA1'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_tax.RecordCount > 0 Then
            rs_tax.MoveFirst()
            Do While rs_tax.EOF = False
                ' Rows whose name_bank is empty or Null are skipped. Appending "" turns a database
                ' Null into an empty string, so the test never meets DBNull.
                If rs_tax.Fields("name_bank").Value & "" <> "" Then
                    drDetailsForiegnBank = dtDetailsForiegnBank.NewRow
                    drDetailsForiegnBank("CountryName") = rs_tax.Fields("name_bank").Value & ""
                    drDetailsForiegnBank("CountryCode") = rs_tax.Fields("sno_chal").Value & ""

                    ' InStr gives the 1-based position of the first CR-LF pair in notes, or 0 when
                    ' there is none. For "ABC Bank" followed by CR-LF and "Main Road", it returns
                    ' 9.
                    seek1 = InStr(rs_tax.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If seek1 <> 0 Then
                        ' With seek1 = 9, the name is the first 8 characters, "ABC Bank".
                        name = Mid(rs_tax.Fields("notes").Value & "", 1, seek1 - 1)
                        ' Adding 2 skips both the CR and the LF, so Mid from 11 gives "Main Road".
                        ' Only the first break splits the text; any later breaks stay inside the
                        ' address.
                        add = Mid(rs_tax.Fields("notes").Value & "", seek1 + 2)
                    Else
                        ' Text without a break becomes the name in full, and the address is left
                        ' empty.
                        name = rs_tax.Fields("notes").Value & ""
                        add = ""
                    End If

                    drDetailsForiegnBank("Bankname") = name
                    drDetailsForiegnBank("AddressOfBank") = add
                    drDetailsForiegnBank("NameAsInAccount") = rs_tax.Fields("add_bank1").Value & ""
                    ' Val reads only the leading numeric part and gives 0 for empty text. A blank
                    ' amount therefore becomes 0 instead of raising an error, and "1500.75abc"
                    ' becomes 1500.75.
                    drDetailsForiegnBank("PeakBalanceDuringYear") = Val(rs_tax.Fields("bank_amt").Value & "")
                    drDetailsForiegnBank("ForeignAccountNumber") = rs_tax.Fields("state").Value & ""

                    ' For GlYear "2016-17", Mid gives "2016" and Val gives 2016, which passes this
                    ' test but not the 2017 one. If the first four characters are not digits, Val
                    ' yields a smaller number such as 0, and both blocks are skipped.
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
                        ' The text is upper-cased and its spaces become underscores, so "joint
                        ' owner" becomes "JOINT_OWNER".
                        drDetailsForiegnBank("OwnerStatus") = Replace(UCase(rs_tax.Fields("add_bank2").Value & ""), " ", "_")
                        drDetailsForiegnBank("AccOpenDate") = MdaDate(rs_tax.Fields("circle").Value & "")
                        drDetailsForiegnBank("IntrstAccured") = rs_tax.Fields("nat_payment").Value & ""
                        drDetailsForiegnBank("IntrstTaxAmt") = rs_tax.Fields("fig_tot1").Value & ""
                        drDetailsForiegnBank("IntrstTaxSch") = rs_tax.Fields("fig_tot2").Value & ""
                        drDetailsForiegnBank("IntrstTaxSchNo") = rs_tax.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                        drDetailsForiegnBank("ZipCode") = rs_tax.Fields("utn").Value & ""
                        drDetailsForiegnBank("IBANSWIFTCode") = rs_tax.Fields("s_wift").Value & ""
                    End If
                    drDetailsForiegnBank("ScheduleFA_Id") = Val("1")

                    seek2 = seek2 + 1
                    dtDetailsForiegnBank.Rows.Add(drDetailsForiegnBank)
                End If
                ' MoveNext sits outside the name_bank test, so skipped rows still advance the
                ' cursor and the loop reaches EOF.
                rs_tax.MoveNext()
            Loop
        End If
        '[1] Details of Foreign Banks..END

        '[2] Details of Financial Interest..START
        rs_tax.Close()
        ' FA2 follows the FA1 layout: notes is split into entity name and address, and bank_amt
        ' becomes the investment.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA2'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_tax.RecordCount > 0 Then
            rs_tax.MoveFirst()
            Do While rs_tax.EOF = False
                If rs_tax.Fields("name_bank").Value & "" <> "" Then
                    drDetailsFinancialInterest = dtDetailsFinancialInterest.NewRow
                    drDetailsFinancialInterest("CountryName") = rs_tax.Fields("name_bank").Value & ""
                    drDetailsFinancialInterest("CountryCode") = rs_tax.Fields("sno_chal").Value & ""

                    seek1 = InStr(rs_tax.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If seek1 <> 0 Then
                        name = Mid(rs_tax.Fields("notes").Value & "", 1, seek1 - 1)
                        add = Mid(rs_tax.Fields("notes").Value & "", seek1 + 2)
                    Else
                        name = rs_tax.Fields("notes").Value & ""
                        add = ""
                    End If

                    drDetailsFinancialInterest("NameOfEntity") = name
                    drDetailsFinancialInterest("AddressOfEntity") = add
                    drDetailsFinancialInterest("NatureOfEntity") = rs_tax.Fields("add_bank1").Value & ""
                    drDetailsFinancialInterest("TotalInvestment") = Val(rs_tax.Fields("bank_amt").Value & "")

                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
                        ' This uses the same upper-case and underscore rule as the owner status in
                        ' the first section, applied here to nat_payment.
                        drDetailsFinancialInterest("NatureOfInt") = UCase(Replace(UCase(rs_tax.Fields("nat_payment").Value & ""), " ", "_"))
                        drDetailsFinancialInterest("DateHeld") = MdaDate(rs_tax.Fields("circle").Value & "")
                        ' amt_recd is read only from 2015 on. Before that, the income columns of
                        ' this row stay unassigned.
                        drDetailsFinancialInterest("IncFromInt") = Val(rs_tax.Fields("amt_recd").Value & "")
                        drDetailsFinancialInterest("NatureOfInc") = rs_tax.Fields("state").Value & ""
                        drDetailsFinancialInterest("IncTaxAmt") = Val(rs_tax.Fields("fig_tot1").Value & "")
                        drDetailsFinancialInterest("IncTaxSch") = rs_tax.Fields("fig_tot2").Value & ""
                        drDetailsFinancialInterest("IncTaxSchNo") = rs_tax.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                        drDetailsFinancialInterest("ZipCode") = rs_tax.Fields("utn").Value & ""
                    End If
                    drDetailsFinancialInterest("ScheduleFA_Id") = Val("1")

                    seek2 = seek2 + 1
                    dtDetailsFinancialInterest.Rows.Add(drDetailsFinancialInterest)
                End If
                rs_tax.MoveNext()
            Loop
        End If
        '[2] Details of Financial Interest..END

        '[3] Details of Immovable Property..START
        rs_tax.Close()
        ' For FA3, notes is kept whole as the property address and is not split.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA3'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_tax.RecordCount > 0 Then
            rs_tax.MoveFirst()
            Do While rs_tax.EOF = False
                If rs_tax.Fields("name_bank").Value & "" <> "" Then
                    drDetailsImmovableProperty = dtDetailsImmovableProperty.NewRow
                    drDetailsImmovableProperty("CountryName") = rs_tax.Fields("name_bank").Value & ""
                    drDetailsImmovableProperty("CountryCode") = rs_tax.Fields("sno_chal").Value & ""
                    drDetailsImmovableProperty("AddressOfProperty") = rs_tax.Fields("notes").Value & ""
                    drDetailsImmovableProperty("TotalInvestment") = Val(rs_tax.Fields("bank_amt").Value & "")

                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
                        ' This uses the same upper-case and underscore rule, so "self" becomes
                        ' "SELF".
                        drDetailsImmovableProperty("Ownership") = Replace(UCase(rs_tax.Fields("nat_payment").Value & ""), " ", "_")
                        drDetailsImmovableProperty("DateOfAcq") = MdaDate(rs_tax.Fields("circle").Value & "")
                        drDetailsImmovableProperty("IncDrvProperty") = Val(rs_tax.Fields("amt_recd").Value & "")
                        drDetailsImmovableProperty("NatureOfInc") = rs_tax.Fields("state").Value & ""
                        drDetailsImmovableProperty("IncTaxAmt") = Val(rs_tax.Fields("fig_tot1").Value & "")
                        drDetailsImmovableProperty("IncTaxSch") = rs_tax.Fields("fig_tot2").Value & ""
                        drDetailsImmovableProperty("IncTaxSchNo") = rs_tax.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                        drDetailsImmovableProperty("ZipCode") = rs_tax.Fields("utn").Value & ""
                    End If
                    drDetailsImmovableProperty("ScheduleFA_Id") = Val("1")

                    seek2 = seek2 + 1
                    dtDetailsImmovableProperty.Rows.Add(drDetailsImmovableProperty)
                End If
                rs_tax.MoveNext()
            Loop
        End If
        '[3] Details of Immovable Property..END

        '[4] Details of Other Assets..START
        rs_tax.Close()
        ' For FA4, notes is kept whole as the nature of the asset. The rest follows the FA3
        ' mapping, with the income going to IncDrvAsset.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA4'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_tax.RecordCount > 0 Then
            rs_tax.MoveFirst()
            Do While rs_tax.EOF = False
                If rs_tax.Fields("name_bank").Value & "" <> "" Then
                    drDetailsOthAssets = dtDetailsOthAssets.NewRow
                    drDetailsOthAssets("CountryName") = rs_tax.Fields("name_bank").Value & ""
                    drDetailsOthAssets("CountryCode") = rs_tax.Fields("sno_chal").Value & ""
                    drDetailsOthAssets("NatureOfAsset") = rs_tax.Fields("notes").Value & ""
                    drDetailsOthAssets("TotalInvestment") = Val(rs_tax.Fields("bank_amt").Value & "")

                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
                        drDetailsOthAssets("Ownership") = Replace(UCase(rs_tax.Fields("nat_payment").Value & ""), " ", "_")
                        drDetailsOthAssets("DateOfAcq") = MdaDate(rs_tax.Fields("circle").Value & "")
                        drDetailsOthAssets("IncDrvAsset") = Val(rs_tax.Fields("amt_recd").Value & "")
                        drDetailsOthAssets("NatureOfInc") = rs_tax.Fields("state").Value & ""
                        drDetailsOthAssets("IncTaxAmt") = Val(rs_tax.Fields("fig_tot1").Value & "")
                        drDetailsOthAssets("IncTaxSch") = rs_tax.Fields("fig_tot2").Value & ""
                        drDetailsOthAssets("IncTaxSchNo") = rs_tax.Fields("tds_sec").Value & ""
                    End If
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                        drDetailsOthAssets("ZipCode") = rs_tax.Fields("utn").Value & ""
                    End If
                    drDetailsOthAssets("ScheduleFA_Id") = Val("1")

                    seek2 = seek2 + 1
                    dtDetailsOthAssets.Rows.Add(drDetailsOthAssets)
                End If
                rs_tax.MoveNext()
            Loop
        End If
        '[4] Details of Other Assets..END

        '[5] Details of Accounts held in Signing Authority..START
        rs_tax.Close()
        ' FA5 puts name_bank into the institution name, not the country. Its country columns come
        ' from nat_payment and sno_chal, and only from 2017 on.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA5'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_tax.RecordCount > 0 Then
            rs_tax.MoveFirst()
            Do While rs_tax.EOF = False
                If rs_tax.Fields("name_bank").Value & "" <> "" Then
                    drDetailsOfAccntsHvngSigningAuth = dtDetailsOfAccntsHvngSigningAuth.NewRow
                    drDetailsOfAccntsHvngSigningAuth("NameOfInstitution") = rs_tax.Fields("name_bank").Value & ""
                    drDetailsOfAccntsHvngSigningAuth("AddressOfInstitution") = rs_tax.Fields("notes").Value & ""
                    drDetailsOfAccntsHvngSigningAuth("NameMentionedInAccnt") = rs_tax.Fields("add_bank1").Value & ""
                    drDetailsOfAccntsHvngSigningAuth("PeakBalanceOrInvestment") = Val(rs_tax.Fields("bank_amt").Value & "")
                    drDetailsOfAccntsHvngSigningAuth("InstitutionAccountNumber") = rs_tax.Fields("state").Value & ""

                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
                        ' The flag is the upper-cased first character of circle, so "yes" gives
                        ' "Y", "no" gives "N", and an empty value gives an empty flag.
                        drDetailsOfAccntsHvngSigningAuth("IncAccuredTaxFlag") = UCase(Mid(rs_tax.Fields("circle").Value & "", 1, 1))
                        ' The income amounts and schedule fields are filled only when the flag is
                        ' "Y". Otherwise they stay unassigned in the row.
                        If UCase(Mid(rs_tax.Fields("circle").Value & "", 1, 1)) = "Y" Then
                            ' Format "###0" produces a whole number without grouping separators.
                            ' Val("1234.4") formats as "1234", and empty text gives "0".
                            drDetailsOfAccntsHvngSigningAuth("IncAccuredInAcc") = Format(Val(rs_tax.Fields("amt_recd").Value & "" & ""), "###0")
                            drDetailsOfAccntsHvngSigningAuth("IncOfferedAmt") = Format(Val(rs_tax.Fields("fig_tot1").Value & "" & ""), "###0")
                            drDetailsOfAccntsHvngSigningAuth("IncOfferedSch") = rs_tax.Fields("fig_tot2").Value & ""
                            drDetailsOfAccntsHvngSigningAuth("IncOfferedSchNo") = rs_tax.Fields("tds_sec").Value & ""
                        End If
                    End If
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                        ' In this table only, CountryName is read from nat_payment rather than
                        ' name_bank.
                        drDetailsOfAccntsHvngSigningAuth("CountryName") = rs_tax.Fields("nat_payment").Value & ""
                        drDetailsOfAccntsHvngSigningAuth("CountryCode") = rs_tax.Fields("sno_chal").Value & ""
                        drDetailsOfAccntsHvngSigningAuth("ZipCode") = rs_tax.Fields("utn").Value & ""
                    End If
                    drDetailsOfAccntsHvngSigningAuth("ScheduleFA_Id") = Val("1")

                    seek2 = seek2 + 1
                    dtDetailsOfAccntsHvngSigningAuth.Rows.Add(drDetailsOfAccntsHvngSigningAuth)
                End If
                rs_tax.MoveNext()
            Loop
        End If
        '[5] Details of Accounts held in Signing Authority..END

        '[6] Details of Trust (A) located outside India held by you as Trustee..START
        rs_tax.Close()
        ' For FA6, four text columns are each split at their first CR-LF: notes holds the trust,
        ' state the other trustees, bank_amt the settlor, and add_bank1 the beneficiaries.
        rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA6'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_tax.RecordCount > 0 Then
            rs_tax.MoveFirst()
            Do While rs_tax.EOF = False
                If rs_tax.Fields("name_bank").Value & "" <> "" Then
                    drDetailsOfTrustOutIndiaTrustee = dtDetailsOfTrustOutIndiaTrustee.NewRow
                    drDetailsOfTrustOutIndiaTrustee("CountryName") = rs_tax.Fields("name_bank").Value & ""
                    drDetailsOfTrustOutIndiaTrustee("CountryCode") = rs_tax.Fields("sno_chal").Value & ""
                    ' name and add are reset before each of the four splits, so no value carries
                    ' over from the previous split.
                    name = ""
                    add = ""
                    seek1 = InStr(rs_tax.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                    If seek1 <> 0 Then
                        name = Mid(rs_tax.Fields("notes").Value & "", 1, seek1 - 1)
                        add = Mid(rs_tax.Fields("notes").Value & "", seek1 + 2)
                    Else
                        name = rs_tax.Fields("notes").Value & ""
                        add = ""
                    End If
                    drDetailsOfTrustOutIndiaTrustee("NameOfTrust") = name
                    drDetailsOfTrustOutIndiaTrustee("AddressOfTrust") = add

                    name = ""
                    add = ""
                    seek1 = InStr(rs_tax.Fields("state").Value & "", vbCrLf, CompareMethod.Text)
                    If seek1 <> 0 Then
                        name = Mid(rs_tax.Fields("state").Value & "", 1, seek1 - 1)
                        add = Mid(rs_tax.Fields("state").Value & "", seek1 + 2)
                    Else
                        name = rs_tax.Fields("state").Value & ""
                        add = ""
                    End If
                    drDetailsOfTrustOutIndiaTrustee("NameOfOtherTrustees") = name
                    drDetailsOfTrustOutIndiaTrustee("AddressOfOtherTrustees") = add

                    name = ""
                    add = ""
                    ' Here bank_amt is handled as text and split, not passed through Val as in the
                    ' other sections.
                    seek1 = InStr(rs_tax.Fields("bank_amt").Value & "", vbCrLf, CompareMethod.Text)
                    If seek1 <> 0 Then
                        name = Mid(rs_tax.Fields("bank_amt").Value & "", 1, seek1 - 1)
                        add = Mid(rs_tax.Fields("bank_amt").Value & "", seek1 + 2)
                    Else
                        name = rs_tax.Fields("bank_amt").Value & ""
                        add = ""
                    End If
                    drDetailsOfTrustOutIndiaTrustee("NameOfSettlor") = name
                    drDetailsOfTrustOutIndiaTrustee("AddressOfSettlor") = add

                    name = ""
                    add = ""
                    seek1 = InStr(rs_tax.Fields("add_bank1").Value & "", vbCrLf, CompareMethod.Text)
                    If seek1 <> 0 Then
                        name = Mid(rs_tax.Fields("add_bank1").Value & "", 1, seek1 - 1)
                        add = Mid(rs_tax.Fields("add_bank1").Value & "", seek1 + 2)
                    Else
                        name = rs_tax.Fields("add_bank1").Value & ""
                        add = ""
                    End If
                    drDetailsOfTrustOutIndiaTrustee("NameOfBeneficiaries") = name
                    drDetailsOfTrustOutIndiaTrustee("AddressOfBeneficiaries") = add

                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
                        drDetailsOfTrustOutIndiaTrustee("DateHeld") = MdaDate(rs_tax.Fields("circle").Value & "")
                        ' The flag is "Y" only when the whole of circle equals YES in any letter
                        ' case, such as "Yes". A lone "Y" gives "N", unlike the first-character
                        ' rule in FA5.
                        drDetailsOfTrustOutIndiaTrustee("IncDrvTaxFlag") = IIf(UCase(rs_tax.Fields("circle").Value & "") = "YES", "Y", "N")
                        ' The flag is read back from the row cell. Option Strict Off lets this
                        ' Object value be compared to a String without an explicit conversion.
                        If drDetailsOfTrustOutIndiaTrustee("IncDrvTaxFlag") = "Y" Then
                            drDetailsOfTrustOutIndiaTrustee("IncDrvFromTrust") = Format(Val(rs_tax.Fields("amt_recd").Value & "" & ""), "###0")
                            drDetailsOfTrustOutIndiaTrustee("IncOfferedAmt") = Format(Val(rs_tax.Fields("fig_tot1").Value & "" & ""), "###0")
                            drDetailsOfTrustOutIndiaTrustee("IncOfferedSch") = rs_tax.Fields("fig_tot2").Value & ""
                            drDetailsOfTrustOutIndiaTrustee("IncOfferedSchNo") = rs_tax.Fields("tds_sec").Value & ""
                        End If
                    End If
                    ' ZipCode comes from utn here as in every other section, gated at 2017.
                    If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                        drDetailsOfTrustOutIndiaTrustee("ZipCode") = rs_tax.Fields("utn").Value & ""
                    End If
                    drDetailsOfTrustOutIndiaTrustee("ScheduleFA_Id") = Val("1")

                    seek2 = seek2 + 1
                    dtDetailsOfTrustOutIndiaTrustee.Rows.Add(drDetailsOfTrustOutIndiaTrustee)
                End If
                rs_tax.MoveNext()
            Loop
        End If
        '[6] Details of Trust (A) located outside India held by you as Trustee..END

        rs_tax.Close()

        ' The FA7 table is looked up and filled only from 2015 on. For earlier years it is never
        ' touched, so it need not exist in das. The recordset was closed just above, so it can be
        ' opened here.
        If Val(Mid(MdMain.GlYear, 1, 4)) >= 2015 Then
            Dim dtDetailsOfOthSourcesIncOutsideIndia As New DataTable
            Dim drDetailsOfOthSourcesIncOutsideIndia As DataRow
            dtDetailsOfOthSourcesIncOutsideIndia = das.Tables("DetailsOfOthSourcesIncOutsideIndia")

            ' This query has the same form as the others, restricted to FA7, and uses the same
            ' doubled-quote handling of Glcode.
            rs_tax.Open("select * from ret_taxes where code = '" & Replace(Trim(MdMain.Glcode), "'", "''") & "' and d_type = 'FA7'", MdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_tax.RecordCount > 0 Then
                rs_tax.MoveFirst()
                Do While rs_tax.EOF = False
                    If rs_tax.Fields("name_bank").Value & "" <> "" Then
                        drDetailsOfOthSourcesIncOutsideIndia = dtDetailsOfOthSourcesIncOutsideIndia.NewRow
                        drDetailsOfOthSourcesIncOutsideIndia("CountryName") = rs_tax.Fields("name_bank").Value & ""
                        drDetailsOfOthSourcesIncOutsideIndia("CountryCode") = rs_tax.Fields("sno_chal").Value & ""
                        name = ""
                        add = ""
                        seek1 = InStr(rs_tax.Fields("notes").Value & "", vbCrLf, CompareMethod.Text)
                        If seek1 <> 0 Then
                            name = Mid(rs_tax.Fields("notes").Value & "", 1, seek1 - 1)
                            add = Mid(rs_tax.Fields("notes").Value & "", seek1 + 2)
                        Else
                            name = rs_tax.Fields("notes").Value & ""
                            add = ""
                        End If
                        drDetailsOfOthSourcesIncOutsideIndia("NameOfPerson") = name
                        drDetailsOfOthSourcesIncOutsideIndia("AddressOfPerson") = add
                        ' IncDerived is always filled, whatever the flag. It uses the same "###0"
                        ' whole-number format, so an empty amt_recd gives "0".
                        drDetailsOfOthSourcesIncOutsideIndia("IncDerived") = Format(Val(rs_tax.Fields("amt_recd").Value & "" & ""), "###0")
                        drDetailsOfOthSourcesIncOutsideIndia("NatureOfInc") = rs_tax.Fields("nat_payment").Value & ""
                        ' The flag comes from state, using the same whole-word YES test as in FA6.
                        drDetailsOfOthSourcesIncOutsideIndia("IncDrvTaxFlag") = IIf(UCase(rs_tax.Fields("state").Value & "") = "YES", "Y", "N")
                        ' The offered amount and schedule fields are written only when the flag
                        ' just stored is "Y".
                        If drDetailsOfOthSourcesIncOutsideIndia("IncDrvTaxFlag") = "Y" Then
                            drDetailsOfOthSourcesIncOutsideIndia("IncOfferedAmt") = Format(Val(rs_tax.Fields("fig_tot1").Value & "" & ""), "###0")
                            drDetailsOfOthSourcesIncOutsideIndia("IncOfferedSch") = rs_tax.Fields("fig_tot2").Value & ""
                            drDetailsOfOthSourcesIncOutsideIndia("IncOfferedSchNo") = rs_tax.Fields("tds_sec").Value & ""
                        End If
                        If Val(Mid(MdMain.GlYear, 1, 4)) >= 2017 Then
                            drDetailsOfOthSourcesIncOutsideIndia("ZipCode") = rs_tax.Fields("utn").Value & ""
                        End If
                        drDetailsOfOthSourcesIncOutsideIndia("ScheduleFA_Id") = Val("1")

                        seek2 = seek2 + 1
                        dtDetailsOfOthSourcesIncOutsideIndia.Rows.Add(drDetailsOfOthSourcesIncOutsideIndia)
                    End If
                    rs_tax.MoveNext()
                Loop
            End If
            ' The close sits inside the year test because the recordset was opened only there.
            ' After the earlier close it is already closed for years before 2015.
            rs_tax.Close()
        End If

        ' The recordset has been closed on every path that reaches here, and only the reference is
        ' dropped.
        rs_tax = Nothing
    End Sub

#End Region
End Class

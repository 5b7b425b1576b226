' Fills tables of a shared DataSet with the tax-computation, verification and tax-return-preparer
' sections of one client's return. It reads ADODB recordsets over Connection2, each filtered by
' the trimmed client code Glcode. Each section has its own public method. Each method branches on
' the year taken from the first four characters of Glyear to decide which columns to set. Rows are
' linked by fixed ids rather than generated keys: the column named from ITRNO points at root id 1,
' and child rows carry their parent's id, so the DataSet must already hold these tables and
' columns. The methods share only the class-level values Glcode, Glyear, ITRNO and Connection2.
Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' Adds one PartB_TTI row (id 8) under the root row (id 1). Child rows link through fixed ids:
    ''' 9 for ComputationOfTaxLiability, 11 for TaxPaid and 12 for Refund. If zalverix_1 has no row for
    ''' the client, only the PartB_TTI row is added.
    ''' </summary>
    Public Sub PartB_TTI_Details(ByRef das As DataSet)
        ' Each New DataTable is replaced at once by the DataSet's own table, so all rows below are
        ' added to the tables inside das, not to fresh instances.
        Dim dt As New DataTable
        dt = das.Tables("PartB_TTI")
        Dim drow As DataRow
        Dim dt_ComputationOfTaxLiability As New DataTable
        dt_ComputationOfTaxLiability = das.Tables("ComputationOfTaxLiability")
        Dim drow_ComputationOfTaxLiability As DataRow
        Dim dt_TaxPayableOnTI As New DataTable
        dt_TaxPayableOnTI = das.Tables("TaxPayableOnTI")
        Dim drow_TaxPayableOnTI As DataRow
        Dim dt_TaxPayableOnDeemedTI As New DataTable
        dt_TaxPayableOnDeemedTI = das.Tables("TaxPayableOnDeemedTI")
        Dim drow_TaxPayableOnDeemedTI As DataRow
        Dim dt_TaxRelief As New DataTable
        dt_TaxRelief = das.Tables("TaxRelief")
        Dim drow_TaxRelief As DataRow
        Dim dt_IntrstPay As New DataTable
        dt_IntrstPay = das.Tables("IntrstPay")
        Dim drow_IntrstPay As DataRow
        Dim dt_TaxPaid As New DataTable
        dt_TaxPaid = das.Tables("TaxPaid")
        Dim drow_TaxPaid As DataRow
        Dim dt_TaxesPaid As New DataTable
        dt_TaxesPaid = das.Tables("TaxesPaid")
        Dim drow_TaxesPaid As DataRow
        Dim dt_Refund As New DataTable
        dt_Refund = das.Tables("Refund")
        Dim drow_Refund As DataRow
        Dim dt_DepositToBankAccount As New DataTable
        dt_DepositToBankAccount = das.Tables("DepositToBankAccount")
        Dim drow_DepositToBankAccount As DataRow
        Dim rs_zalverix_1 As New ADODB.Recordset
        ' Client-side cursors give an accurate RecordCount, which every emptiness check in this
        ' file relies on.
        rs_zalverix_1.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs_ef As New ADODB.Recordset
        rs_ef.CursorLocation = CursorLocationEnum.adUseClient

        ' The PartB_TTI row is created before any query so AssetOutIndiaFlag can be set on it; for
        ' years before 2012 that column is left unset.
        drow = dt.NewRow
        ' A Glyear starting with "2019" gives Mid(Glyear, 1, 4) = "2019" and Val = 2019; every
        ' year test in the file works this way.
        If Val(Mid(Glyear, 1, 4)) >= 2012 Then
            ' The flag is YES when any ret_taxes row of type FA1 to FA8 exists for the client,
            ' except from 2019 on when GLR_STATUS is "02", which gives NO; with no such rows it is
            ' NO.
            rs_zalverix_1.Open("Select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='FA1' or d_type='FA2' or d_type='FA3' or d_type='FA4' or d_type='FA5' or d_type='FA6' or d_type='FA7' or d_type='FA8')", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs_zalverix_1.RecordCount > 0 Then
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    If GLR_STATUS <> "02" Then
                        drow("AssetOutIndiaFlag") = "YES"
                    Else
                        drow("AssetOutIndiaFlag") = "NO"
                    End If
                Else
                    drow("AssetOutIndiaFlag") = "YES"
                End If
            Else
                drow("AssetOutIndiaFlag") = "NO"
            End If
            ' Closing here lets the same recordset object be reopened on zalverix_1 below.
            rs_zalverix_1.Close()
        End If

        drow("PartB_TTI_Id") = Val("8")
        drow(ITRNO & "_Id") = Val("1")
        dt.Rows.Add(drow)

        ' Only the first zalverix_1 row for the client is read.
        rs_zalverix_1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_zalverix_1.RecordCount > 0 Then
            rs_zalverix_1.MoveFirst()
            drow_ComputationOfTaxLiability = dt_ComputationOfTaxLiability.NewRow
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                ' Appending "" turns a DBNull field into an empty string, and Val of that is 0, so
                ' missing figures are written as zero rather than failing.
                drow_ComputationOfTaxLiability("RebateUs88E") = Val(rs_zalverix_1.Fields("fig_88e").Value & "")
                drow_ComputationOfTaxLiability("BalTaxPayable") = Val(rs_zalverix_1.Fields("fig_after88e").Value & "")
                drow_ComputationOfTaxLiability("SurchargeOnTaxPayable") = Val(rs_zalverix_1.Fields("fig_sur").Value & "")
            End If
            drow_ComputationOfTaxLiability("EducationCess") = Val(rs_zalverix_1.Fields("fig_cess").Value & "")
            drow_ComputationOfTaxLiability("GrossTaxLiability") = Val(rs_zalverix_1.Fields("fig_totaltax").Value & "")
            ' GrossTaxPayable, CreditUS115JD and TaxPayAfterCreditUs115JD are set only for 2013
            ' and for 2019 onward; a 2015 year, for example, passes the first test but fails the
            ' second and leaves them unset.
            If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                If Val(Mid(Glyear, 1, 4)) < 2014 Or Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    drow_ComputationOfTaxLiability("GrossTaxPayable") = Val(rs_zalverix_1.Fields("fig_totaltax").Value & "")
                    drow_ComputationOfTaxLiability("CreditUS115JD") = 0
                    drow_ComputationOfTaxLiability("TaxPayAfterCreditUs115JD") = Val(rs_zalverix_1.Fields("fig_totaltax").Value & "")
                End If
            End If
            ' From 2014, Rebate87A starts at 0 and TaxPayableOnRebate at fig_tax3. An efile row of
            ' type GL87A overrides both with txt1 and txt2. Format "###0" writes them as
            ' whole-number text, so 1234.6 becomes "1235".
            If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                drow_ComputationOfTaxLiability("Rebate87A") = 0
                drow_ComputationOfTaxLiability("TaxPayableOnRebate") = Val(rs_zalverix_1.Fields("fig_tax3").Value & "")
                rs_ef.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs_ef.RecordCount > 0 Then
                    drow_ComputationOfTaxLiability("Rebate87A") = Format(Val(rs_ef.Fields("txt1").Value & ""), "###0")
                    drow_ComputationOfTaxLiability("TaxPayableOnRebate") = Format(Val(rs_ef.Fields("txt2").Value & ""), "###0")
                End If
                rs_ef.Close()
                ' fig_sur feeds SurchargeOnAboveCrore from 2014 and also TotalSurcharge from 2017;
                ' before 2014 it went to SurchargeOnTaxPayable instead.
                drow_ComputationOfTaxLiability("SurchargeOnAboveCrore") = Val(rs_zalverix_1.Fields("fig_sur").Value & "")
                If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                    drow_ComputationOfTaxLiability("Surcharge25ofSI") = 0
                    drow_ComputationOfTaxLiability("TotalSurcharge") = Val(rs_zalverix_1.Fields("fig_sur").Value & "")
                End If
            End If
            drow_ComputationOfTaxLiability("NetTaxLiability") = Val(rs_zalverix_1.Fields("fig_bal_tax").Value & "")
            drow_ComputationOfTaxLiability("AggregateTaxInterestLiability") = Val(rs_zalverix_1.Fields("fig_totaltax_intt").Value & "")
            ' Id 9 is the parent key that TaxPayableOnDeemedTI, TaxPayableOnTI, TaxRelief and
            ' IntrstPay rows below point back to.
            drow_ComputationOfTaxLiability("ComputationOfTaxLiability_Id") = Val("9")
            drow_ComputationOfTaxLiability("PartB_TTI_Id") = Val("8")
            dt_ComputationOfTaxLiability.Rows.Add(drow_ComputationOfTaxLiability)

            ' The deemed-income row exists only for 2013, and all its amounts are fixed at zero.
            If Val(Mid(Glyear, 1, 4)) >= 2013 And Val(Mid(Glyear, 1, 4)) < 2014 Then
                drow_TaxPayableOnDeemedTI = dt_TaxPayableOnDeemedTI.NewRow
                drow_TaxPayableOnDeemedTI("TaxDeemedTISec115JC") = 0
                drow_TaxPayableOnDeemedTI("EducationCess") = 0
                drow_TaxPayableOnDeemedTI("TotalTax") = 0
                drow_TaxPayableOnDeemedTI("ComputationOfTaxLiability_Id") = Val("9")
                dt_TaxPayableOnDeemedTI.Rows.Add(drow_TaxPayableOnDeemedTI)
            End If
            drow_TaxPayableOnTI = dt_TaxPayableOnTI.NewRow
            ' fig_tax2 is counted twice: it is added into the normal-rate tax and also written
            ' alone as RebateOnAgriInc. For example, fig_nortax 50000 and fig_tax2 2000 give 52000
            ' and 2000.
            drow_TaxPayableOnTI("TaxAtNormalRatesOnAggrInc") = Val(rs_zalverix_1.Fields("fig_nortax").Value & "") + Val(rs_zalverix_1.Fields("fig_tax2").Value & "")
            drow_TaxPayableOnTI("TaxAtSpecialRates") = Val(rs_zalverix_1.Fields("fig_sptax").Value & "")
            ' TaxOnAggregateInc is written only before 2014.
            If Val(Mid(Glyear, 1, 4)) < 2014 Then
                drow_TaxPayableOnTI("TaxOnAggregateInc") = Val(rs_zalverix_1.Fields("fig_tax1").Value & "")
            End If
            drow_TaxPayableOnTI("RebateOnAgriInc") = Val(rs_zalverix_1.Fields("fig_tax2").Value & "")
            drow_TaxPayableOnTI("TaxPayableOnTotInc") = Val(rs_zalverix_1.Fields("fig_tax3").Value & "")
            drow_TaxPayableOnTI("ComputationOfTaxLiability_Id") = Val("9")
            dt_TaxPayableOnTI.Rows.Add(drow_TaxPayableOnTI)

            drow_TaxRelief = dt_TaxRelief.NewRow
            drow_TaxRelief("Section89") = Val(rs_zalverix_1.Fields("fig_89").Value & "")
            drow_TaxRelief("Section90") = Val(rs_zalverix_1.Fields("fig_90").Value & "")
            ' Section 91 relief is always written as zero, while the total comes straight from
            ' fig_tot_relief and is not summed here.
            drow_TaxRelief("Section91") = Val("0")
            drow_TaxRelief("TotTaxRelief") = Val(rs_zalverix_1.Fields("fig_tot_relief").Value & "")
            drow_TaxRelief("ComputationOfTaxLiability_Id") = Val("9")
            dt_TaxRelief.Rows.Add(drow_TaxRelief)

            drow_IntrstPay = dt_IntrstPay.NewRow
            drow_IntrstPay("IntrstPayUs234A") = Val(rs_zalverix_1.Fields("fig_234a").Value & "")
            drow_IntrstPay("IntrstPayUs234B") = Val(rs_zalverix_1.Fields("fig_234b").Value & "")
            drow_IntrstPay("IntrstPayUs234C") = Val(rs_zalverix_1.Fields("fig_234c").Value & "")
            ' From 2018 the late-filing fee comes from the first efile row of type L_FEE. Without
            ' such a row the column stays unset.
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                Dim rs_feya As New Recordset
                rs_feya.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rs_feya.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rs_feya.RecordCount > 0 Then
                    drow_IntrstPay("LateFilingFee234F") = Val(rs_feya.Fields("txt1").Value & "")
                End If
                rs_feya.Close()
                rs_feya = Nothing
            End If
            ' The total interest is read from fig_234intt, not computed from the three section
            ' amounts above.
            drow_IntrstPay("TotalIntrstPay") = Val(rs_zalverix_1.Fields("fig_234intt").Value & "")
            drow_IntrstPay("ComputationOfTaxLiability_Id") = Val("9")
            dt_IntrstPay.Rows.Add(drow_IntrstPay)

            drow_TaxPaid = dt_TaxPaid.NewRow
            drow_TaxPaid("BalTaxPayable") = Val(rs_zalverix_1.Fields("fig_TAXPAYABLE").Value & "")

            ' Id 11 links this TaxPaid row to PartB_TTI and is the parent key for the TaxesPaid
            ' row below.
            drow_TaxPaid("TaxPaid_Id") = Val("11")
            drow_TaxPaid("PartB_TTI_Id") = Val("8")
            dt_TaxPaid.Rows.Add(drow_TaxPaid)

            drow_TaxesPaid = dt_TaxesPaid.NewRow
            drow_TaxesPaid("AdvanceTax") = Val(rs_zalverix_1.Fields("fig_adv").Value & "")
            drow_TaxesPaid("TDS") = Val(rs_zalverix_1.Fields("fig_tds").Value & "")
            drow_TaxesPaid("TCS") = Val(rs_zalverix_1.Fields("fig_tcs").Value & "")
            drow_TaxesPaid("SelfAssessmentTax") = Val(rs_zalverix_1.Fields("fig_self").Value & "")
            drow_TaxesPaid("TotalTaxesPaid") = Val(rs_zalverix_1.Fields("fig_taxpaid").Value & "")
            drow_TaxesPaid("TaxPaid_Id") = Val("11")
            dt_TaxesPaid.Rows.Add(drow_TaxesPaid)

            ' From 2011 a Refund row is always added, even for a zero refund; for earlier years
            ' only a non-zero fig_refund adds one. RefundDue keeps the field's text as read.
            If Val(rs_zalverix_1.Fields("fig_refund").Value & "") <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2011 Then
                drow_Refund = dt_Refund.NewRow
                drow_Refund("RefundDue") = rs_zalverix_1.Fields("fig_refund").Value & ""
                ' Before 2015 the account number is written. Before 2014, EcsRequired is also set:
                ' "Y" only when Ch_Direct equals 2, and "N" for any other value, including blank.
                If Val(Mid(Glyear, 1, 4)) < 2015 Then
                    drow_Refund("BankAccountNumber") = rs_zalverix_1.Fields("bank_acc_no").Value & ""
                    If Val(Mid(Glyear, 1, 4)) < 2014 Then
                        If Val(rs_zalverix_1.Fields("Ch_Direct").Value & "") = 2 Then
                            drow_Refund("EcsRequired") = "Y"
                        Else
                            drow_Refund("EcsRequired") = "N"
                        End If
                    End If
                End If
                drow_Refund("Refund_Id") = Val("12")
                ' Only before 2012 does the Refund row link to PartB_TTI by id 8; from 2012 it
                ' carries only its own id 12.
                If Val(Mid(Glyear, 1, 4)) < 2012 Then
                    drow_Refund("PartB_TTI_Id") = Val("8")
                End If
                dt_Refund.Rows.Add(drow_Refund)
                ' Before 2015 one DepositToBankAccount row links to the refund by id 12. bank_micr
                ' fills IFSCCode from 2013 and MICRCode before that. Account type is "SAV" only
                ' when bank_acc_type is 1, and "CUR" otherwise, including blank.
                If Val(Mid(Glyear, 1, 4)) < 2015 Then
                    drow_DepositToBankAccount = dt_DepositToBankAccount.NewRow
                    If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                        drow_DepositToBankAccount("IFSCCode") = rs_zalverix_1.Fields("bank_micr").Value & ""
                    Else
                        drow_DepositToBankAccount("MICRCode") = rs_zalverix_1.Fields("bank_micr").Value & ""
                    End If
                    drow_DepositToBankAccount("BankAccountType") = IIf(Val(rs_zalverix_1.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")
                    drow_DepositToBankAccount("Refund_Id") = Val("12")
                    dt_DepositToBankAccount.Rows.Add(drow_DepositToBankAccount)
                End If
            End If
        End If
        ' The recordset is closed whether or not a zalverix_1 row was found, since it was opened
        ' in both cases.
        rs_zalverix_1.Close()
        rs_zalverix_1 = Nothing

    End Sub
    ''' <summary>
    ''' Builds the Verification row (id 13, linked to root id 1) and its Declaration child from the
    ''' first ret_1 row for the client. When ret_1 has no row, neither table gets a row. Before 2019
    ''' it writes the place and the ver_date text passed through MdaDate. From 2018 it writes a
    ''' one-letter capacity code.
    ''' </summary>
    Public Sub Verification_Details(ByRef das As DataSet)
        Dim dt_Verification As New DataTable
        dt_Verification = das.Tables("Verification")
        Dim drow_Verification As DataRow
        Dim dt_Declaration As New DataTable
        dt_Declaration = das.Tables("Declaration")
        Dim drow_Declaration As DataRow
        Dim rs_ret1 As New ADODB.Recordset
        rs_ret1.CursorLocation = CursorLocationEnum.adUseClient

        rs_ret1.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_ret1.RecordCount > 0 Then
            rs_ret1.MoveFirst()
            drow_Verification = dt_Verification.NewRow
            If Val(Mid(Glyear, 1, 4)) < 2019 Then
                drow_Verification("Place") = rs_ret1.Fields("ver_place").Value & ""
                drow_Verification("Date") = MdaDate(rs_ret1.Fields("ver_date").Value & "")
            End If
            drow_Verification("Verification_Id") = Val("13")
            drow_Verification(ITRNO & "_Id") = Val("1")
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                drow_Verification("Capacity") = rs_ret1.Fields("ver_capa").Value & ""
                ' A blank, "Individual" or "Self" capacity becomes "S". Otherwise GLStatus
                ' decides: "02" or "03" gives "K" and anything else "R". For example, "Director"
                ' with GLStatus "03" gives "K".
                If drow_Verification("Capacity") & "" = "" Or drow_Verification("Capacity") & "" = "Individual" Or drow_Verification("Capacity") & "" = "Self" Then
                    drow_Verification("Capacity") = "S"
                ElseIf GLStatus = "02" Or GLStatus = "03" Then
                    drow_Verification("Capacity") = "K"
                Else
                    drow_Verification("Capacity") = "R"
                End If
            End If
            dt_Verification.Rows.Add(drow_Verification)
            drow_Declaration = dt_Declaration.NewRow
            drow_Declaration("AssesseeVerName") = rs_ret1.Fields("ver_name").Value & ""
            ' Left returns at most 25 characters and the whole text when it is shorter, so longer
            ' father names are cut.
            drow_Declaration("FatherName") = Microsoft.VisualBasic.Left((rs_ret1.Fields("ver_fname").Value & ""), 25)
            ' The PAN is written only from 2009 and only when non-blank after trimming; otherwise
            ' the column stays unset.
            If Val(Mid(Glyear, 1, 4)) >= 2009 And Trim((rs_ret1.Fields("ver_pan").Value & "")) <> "" Then
                drow_Declaration("AssesseeVerPan") = Microsoft.VisualBasic.Left((rs_ret1.Fields("ver_pan").Value & ""), 25)
            End If
            drow_Declaration("Verification_Id") = Val("13")
            dt_Declaration.Rows.Add(drow_Declaration)
        End If
        rs_ret1.Close()
        rs_ret1 = Nothing
    End Sub

    ''' <summary>
    ''' Adds at most one TaxReturnPreparer row, linked to root id 1, from the first ret_taxes row of
    ''' type TRP for the client. The current row after Open is the first one, so any further TRP
    ''' rows are ignored. The ret_taxes columns name_bank, add_bank1 and add_bank2 hold the
    ''' preparer's id, name and reimbursement amount. The table is looked up only when such a row
    ''' exists, so with no TRP row nothing is added.
    ''' </summary>
    Public Sub TRP_Details(ByRef das As DataSet)
        Dim rs_ret As Recordset
        rs_ret = New Recordset
        rs_ret.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs_ret.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'TRP'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs_ret.RecordCount > 0 Then
            Dim dt_TaxReturnPreparer As New DataTable
            dt_TaxReturnPreparer = das.Tables("TaxReturnPreparer")
            Dim drow_TaxReturnPreparer As DataRow
            drow_TaxReturnPreparer = dt_TaxReturnPreparer.NewRow

            drow_TaxReturnPreparer("IdentificationNoOfTRP") = rs_ret.Fields("name_bank").Value & ""
            drow_TaxReturnPreparer("NameOfTRP") = rs_ret.Fields("add_bank1").Value & ""
            drow_TaxReturnPreparer("ReImbFrmGov") = Val(rs_ret.Fields("add_bank2").Value & "")
            drow_TaxReturnPreparer(ITRNO & "_Id") = Val("1")
            dt_TaxReturnPreparer.Rows.Add(drow_TaxReturnPreparer)

        End If
        rs_ret.Close()
        rs_ret = Nothing
    End Sub
End Class

' Reads records keyed by Glcode over the open ADODB connection con and appends rows to tables that
' must already exist in the passed DataSet. Which columns are filled, and whether child rows are
' added at all, depends on the year held in the first four characters of GlYear. Rows are tied
' together by fixed numeric ids: 1 for the parent, 9 for tax computation, 11 for tax paid, 12 for
' refund, 13 for verification and 52 for the tax schedule. Each routine opens and closes its own
' recordsets. ScheduleIT_Details also resets and accumulates the shared TAXPay_2015 total.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Partial Public Class clsMain

    ''' <summary>
    ''' Fills one ZALVERIX4S_TaxComputation row and, for some years, one IntrstPay row from the first
    ''' zalverix_1 record for Glcode. With no record, neither table gets a row. Both tables must already
    ''' exist in das.
    ''' </summary>
    Public Sub TaxComputation_Details(ByRef das As DataSet)
        Dim dtInterestNotPayUs234A, dtZALVERIX4STaxComputation As System.Data.DataTable
        Dim drInterestNotPayUs234A, drZALVERIX4STaxComputation As System.Data.DataRow
        Dim rs, rs87A As ADODB.Recordset

        ' The new DataTable is discarded at once for the table taken from das. If das has no table
        ' by that name, the lookup returns Nothing and the later NewRow call throws.
        dtZALVERIX4STaxComputation = New System.Data.DataTable
        dtZALVERIX4STaxComputation = das.Tables("ZALVERIX4S_TaxComputation")

        dtInterestNotPayUs234A = New System.Data.DataTable
        dtInterestNotPayUs234A = das.Tables("IntrstPay")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rs87A = New ADODB.Recordset
        rs87A.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Glcode is trimmed and its quotes doubled, so a code O'X becomes the literal 'O''X'. The
        ' client-side static cursor gives a real RecordCount; a server cursor could report -1.
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            drZALVERIX4STaxComputation = dtZALVERIX4STaxComputation.NewRow
            ' Val reads the leading digits, so GlYear "2016-17" gives 2016. A non-numeric prefix
            ' gives 0, which falls into every "before" branch.
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                ' Appending "" turns DBNull into an empty string, and Val of that is 0, so null
                ' figures land as 0 throughout these routines.
                drZALVERIX4STaxComputation("TaxOnAggregateInc") = Val(rs.Fields("fig_tax1").Value & "")
                drZALVERIX4STaxComputation("RebateOnAgriInc") = Val(rs.Fields("fig_tax2").Value & "")
            End If
            drZALVERIX4STaxComputation("TotalTaxPayable") = Val(rs.Fields("fig_tax3").Value & "")
            ' From 2014 the rebate defaults to 0 and TaxPayableOnRebate to fig_tax3. Both are
            ' overwritten when an efile GL87A record exists.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drZALVERIX4STaxComputation("Rebate87A") = 0
                drZALVERIX4STaxComputation("TaxPayableOnRebate") = Val(rs.Fields("fig_tax3").Value & "")
                rs87a.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs87a.RecordCount > 0 Then
                    ' Format with "###0" yields a whole-number string, so a stored 2500.6 becomes
                    ' "2501".
                    drZALVERIX4STaxComputation("Rebate87A") = Format(Val(rs87a.Fields("txt1").Value & ""), "###0")
                    drZALVERIX4STaxComputation("TaxPayableOnRebate") = Format(Val(rs87a.Fields("txt2").Value & ""), "###0")
                End If
                rs87a.Close()

                ' This is nested inside the 2014 check, so the surcharge is filled only for 2014
                ' through 2018.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    drZALVERIX4STaxComputation("SurchargeOnAboveCrore") = Val(rs.Fields("fig_sur").Value & "")
                End If
            End If
            drZALVERIX4STaxComputation("EducationCess") = Val(rs.Fields("fig_cess").Value & "")
            drZALVERIX4STaxComputation("GrossTaxLiability") = Val(rs.Fields("fig_totaltax").Value & "")
            drZALVERIX4STaxComputation("Section89") = Val(rs.Fields("fig_89").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                drZALVERIX4STaxComputation("Section90and91") = Val(rs.Fields("fig_90").Value & "")
            End If
            drZALVERIX4STaxComputation("NetTaxLiability") = Val(rs.Fields("fig_bal_tax").Value & "")

            ' The interest total on the parent row is filled only for 2010 through 2017.
            If Val(Mid(GlYear, 1, 4)) >= 2010 And Val(Mid(GlYear, 1, 4)) < 2018 Then
                drZALVERIX4STaxComputation("TotalIntrstPay") = Val(rs.Fields("fig_234intt").Value & "")
            End If
            ' For 2010 through 2012 neither id column is set, because the two conditions leave
            ' that gap.
            If Val(Mid(GlYear, 1, 4)) < 2010 Then
                drZALVERIX4STaxComputation("TaxComputation_Id") = Val("9")
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                drZALVERIX4STaxComputation("ZALVERIX4S_TaxComputation_Id") = Val("9")
            End If
            drZALVERIX4STaxComputation("TotTaxPlusIntrstPay") = Val(rs.Fields("fig_totaltax_intt").Value & "")
            drZALVERIX4STaxComputation("ZALVERIX4S_Id") = Val("1")

            dtZALVERIX4STaxComputation.Rows.Add(drZALVERIX4STaxComputation)

            ' For 2010 through 2012 no IntrstPay row is added. In those years the interest appears
            ' only as TotalIntrstPay on the parent row.
            If (Val(Mid(GlYear, 1, 4)) < 2010) Or (Val(Mid(GlYear, 1, 4)) >= 2013) Then
                ''Sec 234 -  Instt payable under section 234 A,234B,234C If applicable
                drInterestNotPayUs234A = dtInterestNotPayUs234A.NewRow
                drInterestNotPayUs234A("IntrstPayUs234A") = Val(rs.Fields("fig_234a").Value & "")
                drInterestNotPayUs234A("IntrstPayUs234B") = Val(rs.Fields("fig_234b").Value & "")
                drInterestNotPayUs234A("IntrstPayUs234C") = Val(rs.Fields("fig_234c").Value & "")
                ' From 2018 the fee defaults to "0" and is replaced by txt1 of an efile L_FEE
                ' record when one exists.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    drInterestNotPayUs234A("LateFilingFee234F") = "0"
                    Dim rsFee As ADODB.Recordset
                    rsFee = New ADODB.Recordset
                    rsFee.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                    rsFee.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_FEE'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsFee.RecordCount > 0 Then
                        drInterestNotPayUs234A("LateFilingFee234F") = Val(rsFee.Fields("txt1").Value & "")
                    End If
                    rsFee.Close()
                    rsFee = Nothing
                End If
                ' The Else branch can only mean 2013 or later, since the outer condition already
                ' excludes 2010 through 2012.
                If Val(Mid(GlYear, 1, 4)) < 2010 Then
                    drInterestNotPayUs234A("TaxComputation_Id") = Val("9")
                Else
                    drInterestNotPayUs234A("ZALVERIX4S_TaxComputation_Id") = Val("9")
                End If
                dtInterestNotPayUs234A.Rows.Add(drInterestNotPayUs234A)
            End If

        End If
        ' rs is closed whether or not a record was found. rs87A is opened and closed only inside
        ' the 2014 branch.
        rs.Close()
        rs = Nothing

    End Sub

    ''' <summary>
    ''' Adds TaxPaid and TaxesPaid rows whenever an zalverix_1 record exists. Refund and bank rows are
    ''' added only under the condition below. Id 11 links the tax rows and id 12 links the refund
    ''' rows.
    ''' </summary>
    Public Sub PartB_TTI_Details(ByRef das As DataSet)

        Dim dtTaxPaid, dtRefund, dtDepositToBankAccount, dtTaxesPaid As System.Data.DataTable
        Dim drTaxPaid, drTaxesPaid, drRefund, drDepositToBankAccount As System.Data.DataRow
        Dim rs As ADODB.Recordset

        dtTaxPaid = New System.Data.DataTable
        dtTaxPaid = das.Tables("TaxPaid")

        dtTaxesPaid = New System.Data.DataTable
        dtTaxesPaid = das.Tables("TaxesPaid")

        dtRefund = New System.Data.DataTable
        dtRefund = das.Tables("Refund")

        dtDepositToBankAccount = New System.Data.DataTable
        dtDepositToBankAccount = das.Tables("DepositToBankAccount")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The same quoting rule and client cursor as in TaxComputation_Details. Only the first
        ' matching record is used.
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ''TaxPaid 
            drTaxPaid = dtTaxPaid.NewRow
            ' Before 2015 a zero or negative balance leaves BalTaxPayable unset. For example, -500
            ' in 2012 adds the row without that column. From 2015 the value is written whatever
            ' its sign.
            If (Val(rs.Fields("fig_taxpayable").Value & "") > 0) Or (Val(Mid(GlYear, 1, 4)) >= 2015) Then
                drTaxPaid("BalTaxPayable") = Val(rs.Fields("fig_taxpayable").Value & "")
            End If
            drTaxPaid("TaxPaid_Id") = Val("11")
            drTaxPaid("ZALVERIX4S_Id") = Val("1")
            dtTaxPaid.Rows.Add(drTaxPaid)

            drTaxesPaid = dtTaxesPaid.NewRow
            drTaxesPaid("AdvanceTax") = Val(rs.Fields("fig_adv").Value & "")
            drTaxesPaid("TDS") = Val(rs.Fields("fig_tds").Value & "")
            drTaxesPaid("TCS") = Val(rs.Fields("fig_tcs").Value & "")
            drTaxesPaid("SelfAssessmentTax") = Val(rs.Fields("fig_self").Value & "")
            drTaxesPaid("TotalTaxesPaid") = Val(rs.Fields("fig_taxpaid").Value & "")
            drTaxesPaid("TaxPaid_Id") = Val("11")
            dtTaxesPaid.Rows.Add(drTaxesPaid)

            ' Refund and bank rows are added when fig_refund is non-zero, or always from 2011.
            ' Before 2011 a zero refund produces neither row.
            If (Val(rs.Fields("fig_refund").Value & "") <> 0) Or (Val(Mid(GlYear, 1, 4)) >= 2011) Then
                ''Refund
                drRefund = dtRefund.NewRow
                ' RefundDue and BankAccountNumber keep the raw text of the field rather than a Val
                ' result.
                drRefund("RefundDue") = (rs.Fields("fig_refund").Value & "")
                drRefund("BankAccountNumber") = (rs.Fields("bank_acc_no").Value & "")


                ' Before 2014, a Ch_Direct value equal to 2 gives "Y"; any other value, or null,
                ' gives "N". From 2014 EcsRequired is left unset.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    If Not (IsDBNull(rs.Fields("Ch_Direct").Value)) Then
                        If (rs.Fields("Ch_Direct").Value & "") = 2 Then
                            drRefund("EcsRequired") = "Y"
                        Else
                            drRefund("EcsRequired") = "N"
                        End If
                    Else
                        drRefund("EcsRequired") = "N"
                    End If
                End If
                drRefund("Refund_Id") = Val("12")
                drRefund("ZALVERIX4S_Id") = Val("1")
                dtRefund.Rows.Add(drRefund)

                ''DepositToBankAccount
                drDepositToBankAccount = dtDepositToBankAccount.NewRow

                ' The same bank_micr column goes to MICRCode before 2013 and to ifscCode from
                ' 2013.
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    drDepositToBankAccount("MICRCode") = (rs.Fields("bank_micr").Value & "")
                Else
                    drDepositToBankAccount("ifscCode") = (rs.Fields("bank_micr").Value & "")
                End If
                ' Only a type of 1 maps to SAV. Any other value, including an empty field (Val
                ' gives 0), maps to CUR.
                drDepositToBankAccount("BankAccountType") = IIf(Val((rs.Fields("bank_acc_type").Value & "")) = 1, "SAV", "CUR")
                drDepositToBankAccount("Refund_Id") = Val("12")
                dtDepositToBankAccount.Rows.Add(drDepositToBankAccount)
            End If
        End If
        rs.Close()
        rs = Nothing


    End Sub

    ''' <summary>
    ''' Reads the first ret_1 record and adds one Verification row and one Declaration row, linked
    ''' by id 13. When there is no record, neither row is added.
    ''' </summary>
    Public Sub Verification_Details(ByRef das As DataSet)
        Dim dtVerification, dtDeclaration As System.Data.DataTable
        Dim drVerification, drDeclaration As System.Data.DataRow
        Dim rs As ADODB.Recordset

        dtVerification = New System.Data.DataTable
        dtVerification = das.Tables("Verification")

        dtDeclaration = New System.Data.DataTable
        dtDeclaration = das.Tables("Declaration")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            drVerification = dtVerification.NewRow
            ' From 2018, an empty capacity, "Individual" or "Self" becomes "S". Otherwise
            ' GLStatus1 decides by exact string match: "02" or "03" gives K, "1" gives P, and
            ' anything else gives R, so "01" yields R.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                drVerification("Capacity") = (rs.Fields("ver_capa").Value & "")
                If ((drVerification("Capacity") & "") = "") Or ((drVerification("Capacity") & "") = "Individual") Or ((drVerification("Capacity") & "") = "Self") Then
                    drVerification("Capacity") = "S"
                Else
                    If (GLStatus1 = "02") Or (GLStatus1 = "03") Then
                        drVerification("Capacity") = "K"
                    ElseIf (GLStatus1 = "1") Then
                        drVerification("Capacity") = "P"
                    Else
                        drVerification("Capacity") = "R"
                    End If
                End If
            End If
            drVerification("Place") = (rs.Fields("ver_place").Value & "")
            ' The date is filled only before 2019. It is passed through MdaDate as text.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                drVerification("Date") = MdaDate((rs.Fields("ver_date").Value & ""))
            End If
            drVerification("Verification_Id") = Val("13")
            drVerification("ZALVERIX4S_Id") = Val("1")
            dtVerification.Rows.Add(drVerification)

            drDeclaration = dtDeclaration.NewRow
            drDeclaration("AssesseeVerName") = (rs.Fields("ver_name").Value & "")
            ' The father's name is cut to its first 25 characters.
            drDeclaration("FatherName") = Left((rs.Fields("ver_fname").Value & ""), 25)
            ' The PAN is set from 2009, and only when it is non-blank after trimming. The
            ' untrimmed field value is stored.
            If (Val(Mid(GlYear, 1, 4)) >= 2009) And (Not (Trim((rs.Fields("ver_pan").Value & "")) = "")) Then
                drDeclaration("AssesseeVerPAN") = rs.Fields("ver_pan").Value
            End If
            drDeclaration("Verification_Id") = Val("13")
            dtDeclaration.Rows.Add(drDeclaration)

        End If
        rs.Close()
        rs = Nothing

    End Sub

    ''' <summary>
    ''' Always adds exactly one AIRInfo row, even when ret_air has no record for Glcode.
    ''' </summary>
    Public Sub ScheduleAIR_Details(ByRef das As DataSet)
        Dim dtAIRInfo As System.Data.DataTable
        Dim drAIRInfo As System.Data.DataRow
        Dim rs As ADODB.Recordset

        dtAIRInfo = New System.Data.DataTable
        dtAIRInfo = das.Tables("AIRInfo")

        ' The eight codes start at 0, so a missing ret_air record still yields a complete row of
        ' zeros.
        drAIRInfo = dtAIRInfo.NewRow
        drAIRInfo("Code001") = Val("0")
        drAIRInfo("Code002") = Val("0")
        drAIRInfo("Code003") = Val("0")
        drAIRInfo("Code004") = Val("0")
        drAIRInfo("Code005") = Val("0")
        drAIRInfo("Code006") = Val("0")
        drAIRInfo("Code007") = Val("0")
        drAIRInfo("Code008") = Val("0")


        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        rs.Open("select * from ret_air where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Only the first record is read. Null or non-numeric figures become 0 through Val.
            drAIRInfo("Code001") = Val(rs.Fields("fig_001").Value & "")
            drAIRInfo("Code002") = Val(rs.Fields("fig_002").Value & "")
            drAIRInfo("Code003") = Val(rs.Fields("fig_003").Value & "")
            drAIRInfo("Code004") = Val(rs.Fields("fig_004").Value & "")
            drAIRInfo("Code005") = Val(rs.Fields("fig_005").Value & "")
            drAIRInfo("Code006") = Val(rs.Fields("fig_006").Value & "")
            drAIRInfo("Code007") = Val(rs.Fields("fig_007").Value & "")
            drAIRInfo("Code008") = Val(rs.Fields("fig_008").Value & "")

        End If
        rs.Close()
        rs = Nothing


        ' The row is added after the recordset is closed, because it was already fully filled in
        ' memory.
        drAIRInfo("ZALVERIX4S_Id") = Val("1")
        dtAIRInfo.Rows.Add(drAIRInfo)

    End Sub

    Public Sub ScheduleIT_Details(ByRef das As DataSet)

        Dim dtScheduleIT As System.Data.DataTable
        Dim drScheduleIT As System.Data.DataRow

        Dim dtTaxPayment As System.Data.DataTable
        Dim drTaxPayment As System.Data.DataRow

        Dim rs As ADODB.Recordset

        ' Reset on every call, so the total covers only the challans added for the current Glcode.
        TAXPay_2015 = 0

        dtScheduleIT = New System.Data.DataTable
        dtScheduleIT = das.Tables("ScheduleIT")

        dtTaxPayment = New System.Data.DataTable
        dtTaxPayment = das.Tables("TaxPayment")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim i As Double
        i = 53
        ' Only ADVTAX and SELFTAX records are read, ordered by srno, so TaxPayment rows follow
        ' srno order.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Only the first record (lowest srno) is tested here. If its BSR_bank is blank, no
            ' ScheduleIT row and no payments are added, even when later records carry a code.
            If (rs.Fields("BSR_bank").Value & "") <> "" Then
                drScheduleIT = dtScheduleIT.NewRow
                drScheduleIT("ScheduleIT_Id") = Val("52")
                drScheduleIT("ZALVERIX4S_Id") = Val("1")
                dtScheduleIT.Rows.Add(drScheduleIT)

                Do While (Not (rs.EOF))

                    ' Records with a blank BSR code are skipped and not summed. For example,
                    ' amounts 1000, 500 (blank code) and 2500 give two rows and TAXPay_2015 =
                    ' 3500.
                    If (rs.Fields("BSR_bank").Value & "") <> "" Then
                        drTaxPayment = dtTaxPayment.NewRow
                        drTaxPayment("BSRCode") = (rs.Fields("BSR_bank").Value & "")
                        drTaxPayment("DateDep") = MdaDate((rs.Fields("date_dep").Value & ""))
                        drTaxPayment("SrlNoOfChaln") = (rs.Fields("sno_chal").Value & "")
                        drTaxPayment("Amt") = Val(rs.Fields("bank_amt").Value & "")
                        TAXPay_2015 = TAXPay_2015 + Val(rs.Fields("bank_amt").Value & "")
                        drTaxPayment("ScheduleIT_Id") = Val("52")
                        dtTaxPayment.Rows.Add(drTaxPayment)
                        i = i + 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        ' rs is closed in every case, including when no records matched.
        rs.Close()
        rs = Nothing


    End Sub

End Class

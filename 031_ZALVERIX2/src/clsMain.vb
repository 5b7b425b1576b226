' Fills the PartB_TTI section of the in-memory DataSet and its child tables from the database, for
' the client in Glcode and the year in GlYear. One PartB_TTI row is added on every call. The first
' zalverix_1 row for the client then supplies the tax computation, relief, interest, tax paid,
' taxes paid, refund and bank rows. Each year check reads the first four characters of GlYear as a
' number and uses it to set or skip fields. Child rows point to their parents through fixed id
' values written on both sides.
Partial Public Class clsMain
    
    '---------------------------zalverix-2----------------------part-b-tti-------------
    Public Sub PartB_TTI_Details(ByRef das As DataSet)
        ' Each table fetched below must already exist in das, or NewRow fails. Rows are appended,
        ' so a second call on the same DataSet adds a second set of rows.
        Dim dtPartB_TTI As New DataTable
        dtPartB_TTI = das.Tables("PartB_TTI")

        Dim drPartB_TTI As DataRow
        Dim dtComputationOfTaxLiab As New DataTable
        dtComputationOfTaxLiab = das.Tables("ComputationOfTaxLiability")

        Dim drComputationOfTaxLiab As DataRow

        Dim dtTaxPayableOnDeemedTI As New DataTable
        dtTaxPayableOnDeemedTI = das.Tables("TaxPayableOnDeemedTI")

        Dim drTaxPayableOnDeemedTI As DataRow

        Dim dtTaxPayableOnTI As New DataTable
        dtTaxPayableOnTI = das.Tables("TaxPayableOnTI")

        Dim drTaxPayableOnTI As DataRow

        Dim dtTaxRelief As New DataTable
        dtTaxRelief = das.Tables("TaxRelief")

        Dim drTaxRelief As DataRow

        Dim dtIntrstPay As New DataTable
        dtIntrstPay = das.Tables("IntrstPay")

        Dim drIntrstPay As DataRow

        Dim dtTaxPaid As New DataTable
        dtTaxPaid = das.Tables("TaxPaid")

        Dim drTaxPaid As DataRow

        Dim dtTaxesPaid As New DataTable
        dtTaxesPaid = das.Tables("TaxesPaid")

        Dim drTaxesPaid As DataRow

        Dim dtRefund As New DataTable
        dtRefund = das.Tables("Refund")

        Dim drRefund As DataRow

        Dim dtDepositToBankAccount As New DataTable
        dtDepositToBankAccount = das.Tables("DepositToBankAccount")

        Dim drDepositToBankAccount As DataRow
        ' Client-side cursors make RecordCount return the real number of rows, which the
        ' RecordCount > 0 tests below depend on.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The row is created before the year check so the flag can be set on it. It is added later
        ' whatever the year, and before 2012 AssetOutIndiaFlag stays unset.
        drPartB_TTI = dtPartB_TTI.NewRow

        ' For GlYear "2012-13", Mid gives "2012" and Val gives 2012, so only the FA1 to FA5 query
        ' runs. From 2013 on, FA6 and FA7 are included too.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                rs.Open("Select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='FA1' or d_type='FA2' or d_type='FA3' or d_type='FA4' or d_type='FA5')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Else : rs.Open("Select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type='FA1' or d_type='FA2' or d_type='FA3' or d_type='FA4' or d_type='FA5' or d_type='FA6' or d_type='FA7')", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            End If
            ' Any matching ret_taxes row, whatever its values, sets the flag to YES.
            If rs.RecordCount > 0 Then
                drPartB_TTI.Item("AssetOutIndiaFlag") = "YES"
            Else : drPartB_TTI.Item("AssetOutIndiaFlag") = "NO"
            End If
            ' Closing here lets the same recordset be reopened on zalverix_1 below.
            rs.Close()
        End If
    
        ' The same value 8 is written into the ComputationOfTaxLiability and TaxPaid rows, which
        ' ties them to this row.
        drPartB_TTI.Item("PartB_TTI_Id") = Val("8")

        drPartB_TTI.Item("ZALVERIX2_Id") = Val("1")

        dtPartB_TTI.Rows.Add(drPartB_TTI)

        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first zalverix_1 row is used. With no row, only the PartB_TTI row is added.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            drComputationOfTaxLiab = dtComputationOfTaxLiab.NewRow

            ' The 88E rebate, the balance after it and the surcharge are filled only before 2014.
            ' From 2014 the surcharge goes to SurchargeOnAboveCrore instead.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                ' Appending an empty string turns a database Null into "", which Val reads as 0,
                ' so a missing figure becomes 0 instead of raising an error.
                drComputationOfTaxLiab.Item("RebateUs88E") = Val(rs.Fields("fig_88e").Value & "")
                drComputationOfTaxLiab.Item("BalTaxPayable") = Val(rs.Fields("fig_after88e").Value & "")

                drComputationOfTaxLiab.Item("SurchargeOnTaxPayable") = Val(rs.Fields("fig_sur").Value & "")

            End If
            drComputationOfTaxLiab.Item("EducationCess") = Val(rs.Fields("fig_cess").Value & "")


            drComputationOfTaxLiab.Item("GrossTaxLiability") = Val(rs.Fields("fig_totaltax").Value & "")

            If Val(Mid(GlYear, 1, 4)) >= 2013 Then

                ' Only 2013 reaches here. Gross tax payable and the amount after the 115JD credit
                ' both equal fig_totaltax, and the credit is fixed at 0.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drComputationOfTaxLiab.Item("GrossTaxPayable") = Val(rs.Fields("fig_totaltax").Value & "")
                    drComputationOfTaxLiab.Item("CreditUS115JD") = 0
                    drComputationOfTaxLiab.Item("TaxPayAfterCreditUs115JD") = Val(rs.Fields("fig_totaltax").Value & "")
                End If
            
            End If

            ' From 2014, Rebate87A defaults to 0 and TaxPayableOnRebate to fig_tax3. An efile row
            ' of type GL87A for the client overrides both.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drComputationOfTaxLiab.Item("Rebate87A") = 0
                drComputationOfTaxLiab.Item("TaxPayableOnRebate") = Val(rs.Fields("fig_tax3").Value & "")

                rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='GL87A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    ' These two values are stored as text from Format, not as the plain numbers
                    ' that Val gives elsewhere.
                    drComputationOfTaxLiab.Item("Rebate87A") = Format(Val(rs1.Fields("txt1").Value & ""), "###0")
                    drComputationOfTaxLiab.Item("TaxPayableOnRebate") = Format(Val(rs1.Fields("txt2").Value & ""), "###0")
                End If
                ' rs1 is closed inside this branch because it is opened only here.
                rs1.Close()

                drComputationOfTaxLiab.Item("SurchargeOnAboveCrore") = Val(rs.Fields("fig_sur").Value & "")

            End If

            drComputationOfTaxLiab.Item("NetTaxLiability") = Val(rs.Fields("fig_bal_tax").Value & "")
            drComputationOfTaxLiab.Item("AggregateTaxInterestLiability") = Val(rs.Fields("fig_totaltax_intt").Value & "")

            ' The value 9 is repeated in the TaxPayableOnDeemedTI, TaxPayableOnTI, TaxRelief and
            ' IntrstPay rows, which ties them to this row.
            drComputationOfTaxLiab.Item("ComputationOfTaxLiability_Id") = Val("9")

            drComputationOfTaxLiab.Item("PartB_TTI_Id") = Val("8")

            dtComputationOfTaxLiab.Rows.Add(drComputationOfTaxLiab)

            ' The all-zero deemed-income row is written only for 2013.
            If (Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2014) Then
                drTaxPayableOnDeemedTI = dtTaxPayableOnDeemedTI.NewRow

                drTaxPayableOnDeemedTI.Item("TaxDeemedTISec115JC") = 0
                drTaxPayableOnDeemedTI.Item("EducationCess") = 0
                drTaxPayableOnDeemedTI.Item("TotalTax") = 0
                drTaxPayableOnDeemedTI.Item("ComputationOfTaxLiability_Id") = Val("9")

                dtTaxPayableOnDeemedTI.Rows.Add(drTaxPayableOnDeemedTI)
            End If

            drTaxPayableOnTI = dtTaxPayableOnTI.NewRow

            ' Normal-rate tax includes fig_tax2 as well. With fig_nortax at 50000 and fig_tax2 at
            ' 2000, this column gets 52000, while RebateOnAgriInc below gets the 2000 alone.
            drTaxPayableOnTI.Item("TaxAtNormalRatesOnAggrInc") = Val(rs.Fields("fig_nortax").Value & "") + Val(rs.Fields("fig_tax2").Value & "")

            drTaxPayableOnTI.Item("TaxAtSpecialRates") = Val(rs.Fields("fig_sptax").Value & "")

            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drTaxPayableOnTI.Item("TaxOnAggregateInc") = Val(rs.Fields("fig_tax1").Value & "")
            End If
            drTaxPayableOnTI.Item("RebateOnAgriInc") = Val(rs.Fields("fig_tax2").Value & "")
            drTaxPayableOnTI.Item("TaxPayableOnTotInc") = Val(rs.Fields("fig_tax3").Value & "")
            drTaxPayableOnTI.Item("ComputationOfTaxLiability_Id") = Val("9")

            dtTaxPayableOnTI.Rows.Add(drTaxPayableOnTI)

            drTaxRelief = dtTaxRelief.NewRow
            drTaxRelief.Item("Section89") = Val(rs.Fields("fig_89").Value & "")
            drTaxRelief.Item("Section90") = Val(rs.Fields("fig_90").Value & "")
            ' Section 91 relief is always written as 0, whatever zalverix_1 holds.
            drTaxRelief.Item("Section91") = Val("0")

            drTaxRelief.Item("TotTaxRelief") = Val(rs.Fields("fig_tot_relief").Value & "")
            drTaxRelief.Item("ComputationOfTaxLiability_Id") = Val("9")

            dtTaxRelief.Rows.Add(drTaxRelief)

            drIntrstPay = dtIntrstPay.NewRow

            drIntrstPay.Item("IntrstPayUs234A") = Val(rs.Fields("fig_234a").Value & "")
            drIntrstPay.Item("IntrstPayUs234B") = Val(rs.Fields("fig_234b").Value & "")
            drIntrstPay.Item("IntrstPayUs234C") = Val(rs.Fields("fig_234c").Value & "")
            drIntrstPay.Item("TotalIntrstPay") = Val(rs.Fields("fig_234intt").Value & "")
            drIntrstPay.Item("ComputationOfTaxLiability_Id") = Val("9")

            dtIntrstPay.Rows.Add(drIntrstPay)

            drTaxPaid = dtTaxPaid.NewRow

            drTaxPaid.Item("BalTaxPayable") = Val(rs.Fields("fig_taxpayable").Value & "")


            ' The value 11 links the TaxesPaid row below to this row.
            drTaxPaid.Item("TaxPaid_Id") = Val("11")
            drTaxPaid.Item("PartB_TTI_Id") = Val("8")

            dtTaxPaid.Rows.Add(drTaxPaid)

            drTaxesPaid = dtTaxesPaid.NewRow
            drTaxesPaid.Item("AdvanceTax") = Val(rs.Fields("fig_adv").Value & "")

            drTaxesPaid.Item("TDS") = Val(rs.Fields("fig_tds").Value & "")

            ' TCS is written from 2016 on and before 2014. For 2014 and 2015 the column stays
            ' unset.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then

                drTaxesPaid.Item("TCS") = Val(rs.Fields("fig_tcs").Value & "")
            End If

            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                drTaxesPaid.Item("TCS") = Val(rs.Fields("fig_tcs").Value & "")
            End If


            drTaxesPaid.Item("SelfAssessmentTax") = Val(rs.Fields("fig_self").Value & "")

            drTaxesPaid.Item("TotalTaxesPaid") = Val(rs.Fields("fig_taxpaid").Value & "")
            drTaxesPaid.Item("TaxPaid_Id") = Val("11")

            dtTaxesPaid.Rows.Add(drTaxesPaid)

            ' From 2011 on, a Refund row is added even when the refund is zero. For earlier years
            ' it is added only when fig_refund is not 0.
            If Val(rs.Fields("fig_refund").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2011 Then

                drRefund = dtRefund.NewRow
                drRefund.Item("RefundDue") = Val(rs.Fields("fig_refund").Value & "")

                ' The account number is written only before 2015. The ECS flag is written only
                ' before 2014: Ch_Direct equal to 2 gives Y, and any other value, including an
                ' empty field, gives N.
                If (Val(Mid(GlYear, 1, 4)) < 2015) Then
                    drRefund.Item("BankAccountNumber") = rs.Fields("bank_acc_no").Value & ""

                    If (Val(Mid(GlYear, 1, 4)) < 2014) Then
                        If Val(rs.Fields("Ch_Direct").Value & "") = 2 Then
                            drRefund.Item("EcsRequired") = "Y"
                        Else
                            drRefund.Item("EcsRequired") = "N"
                        End If
                    End If
                End If
                drRefund.Item("Refund_Id") = Val("12")
                ' Only before 2012 does the refund row carry PartB_TTI_Id 8.
                If Val(Mid(GlYear, 1, 4)) < 2012 Then
                    drRefund.Item("PartB_TTI_Id") = Val("8")
                End If
                dtRefund.Rows.Add(drRefund)

                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    drDepositToBankAccount = dtDepositToBankAccount.NewRow
                    ' bank_micr goes to IFSCCode from 2013 on and to MICRCode before that, and the
                    ' other column is left unset.
                    If (Val(Mid(GlYear, 1, 4)) >= 2013) Then


                        drDepositToBankAccount.Item("IFSCCode") = rs.Fields("bank_micr").Value & ""

                    Else : drDepositToBankAccount.Item("MICRCode") = rs.Fields("bank_micr").Value & ""

                    End If

                    ' An account type of 1 gives SAV. Any other value, including an empty field
                    ' read as 0, gives CUR.
                    drDepositToBankAccount.Item("BankAccountType") = IIf(Val(rs.Fields("bank_acc_type").Value & "") = 1, "SAV", "CUR")
                    drDepositToBankAccount.Item("Refund_Id") = Val("12")

                    dtDepositToBankAccount.Rows.Add(drDepositToBankAccount)
                End If
            End If

        End If
        ' rs was opened on zalverix_1 above in every case, so closing it here always applies.
        rs.Close()
        rs = Nothing

    End Sub


End Class

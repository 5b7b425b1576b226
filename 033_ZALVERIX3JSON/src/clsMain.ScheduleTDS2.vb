' Turns the client's TDS records (tax deducted at source on income other than salary) from the
' ret_taxes table into linked rows of the supplied DataSet. The parent row is ScheduleTDS2, with
' one TDSonOthThanSal row per claim. Each claim also gets a deductor row, and depending on the
' year an address row and a TaxDeductCreditDtls row. The year in the first four characters of
' Glyear decides which columns are filled. The total of claimed amounts is kept in TDSOTHSAL_2015
' for use after the call.
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports ADODB

Partial Public Class clsMain
    Sub ScheduleTDS2_Details(ByRef das As DataSet)

        ' The claimed total is reset here because the loop only adds to it. A second call
        ' therefore does not double-count.
        TDSOTHSAL_2015 = 0
        ' Idcn links each TDSonOthThanSal row to its deductor and credit-detail rows. Idcn1 links
        ' a deductor row to its address row. Both start at fixed values and rise by one per
        ' emitted claim.
        Dim Idcn As Double = 58
        Dim Idcn1 As Double = 159


        Dim dtTDS2 As New DataTable
        dtTDS2 = das.Tables("ScheduleTDS2")
        Dim drwTDS2 As DataRow


        Dim dtCYTDS2 As New DataTable

        ' Both branches pick the same table, so the year has no effect here.
        If Val(Microsoft.VisualBasic.Mid(Glyear, 1, 4)) < 2019 Then
            dtCYTDS2 = das.Tables("TDSonOthThanSal")
        Else
            dtCYTDS2 = das.Tables("TDSonOthThanSal")
        End If
        Dim drwCYTDS2 As DataRow

        Dim dtemp As New DataTable
        dtemp = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim drwtemp As DataRow

        Dim dtAddr As New DataTable
        dtAddr = das.Tables("AddressDetail")
        Dim drwAddr As DataRow


        Dim dtTaxDeductCreditDtls As New DataTable
        dtTaxDeductCreditDtls = das.Tables("TaxDeductCreditDtls")
        Dim drwTaxDeductCreditDtls As DataRow

        Dim rsRecordSet As New ADODB.Recordset
        rsRecordSet.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' From 2014 a row is also taken when only a brought-forward amount (circle) is nonzero,
        ' and property-sale entries are left out. Quotes in Glcode are doubled so the literal
        ' stays intact.
        If Val(Microsoft.VisualBasic.Mid(Glyear, 1, 4)) >= 2014 Then
            rsRecordSet.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        Else
            rsRecordSet.Open("select * from ret_taxes where val(bank_amt & '')<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        End If

        Try
        ' RecordCount is only reliable here because the cursor is client-side and static.
        If rsRecordSet.RecordCount > 0 Then
            rsRecordSet.MoveFirst()


            ' Only the first record is tested before the single ScheduleTDS2 parent row (Id 57) is
            ' created. The query already filters on these amounts.
            If Val(rsRecordSet.Fields("bank_amt").Value & "") <> 0 Or Val(rsRecordSet.Fields("circle").Value & "") <> 0 Then

                drwTDS2 = dtTDS2.NewRow()
                drwTDS2("ScheduleTDS2_Id") = Val("57")
                ' The column name depends on ITRNO. For example, "ITR2" gives "ITR2_Id".
                drwTDS2(ITRNO & "_Id") = Val("1")
                dtTDS2.Rows.Add(drwTDS2)

                Do While Not (rsRecordSet.EOF)
                    If Val(rsRecordSet.Fields("bank_amt").Value & "") <> 0 Or Val(rsRecordSet.Fields("circle").Value & "") <> 0 Then

                        drwCYTDS2 = dtCYTDS2.NewRow

                        ' Before 2011 a blank deposit date falls back to a fixed date. Year 2011
                        ' matches neither this branch nor the 2012 branch, so it fills only the
                        ' TDS amount columns.
                        If Val(Mid((Glyear), 1, 4)) < 2011 Then
                            drwCYTDS2("AmtPaid") = Val(rsRecordSet.Fields("amt_recd").Value & "")
                            If Trim((rsRecordSet.Fields("date_dep").Value & "")) <> "" Then
                                drwCYTDS2("DatePayCred") = MdaDate(rsRecordSet.Fields("date_dep").Value & "")
                            Else
                                drwCYTDS2("DatePayCred") = "2007-01-01"
                            End If
                        End If


                        If Val(Mid((Glyear), 1, 4)) >= 2012 Then
                            drwCYTDS2("UniqueTDSCerNo") = (rsRecordSet.Fields("UTN").Value & "")
                            drwCYTDS2("DeductedYr") = (rsRecordSet.Fields("year").Value & "")

                            If Val(Mid((Glyear), 1, 4)) >= 2014 Then
                                drwCYTDS2("BroughtFwdTDSAmt") = Val(rsRecordSet.Fields("circle").Value & "")
                            End If

                        End If

                        If Val(Mid((Glyear), 1, 4)) < 2014 Then
                            drwCYTDS2("TotTDSOnAmtPaid") = Val(rsRecordSet.Fields("bank_amt").Value & "")
                            drwCYTDS2("ClaimOutOfTotTDSOnAmtPaid") = Val(rsRecordSet.Fields("last_amt").Value & "")
                        Else
                            If Val(Mid((Glyear), 1, 4)) < 2018 Then
                                drwCYTDS2("TotTDSOnAmtPaidCY") = Val(rsRecordSet.Fields("bank_amt").Value & "")
                                drwCYTDS2("AmtClaimedOnOwnHands") = Val(rsRecordSet.Fields("last_amt").Value & "")
                            End If
                            ' Carried forward is brought-forward plus deducted minus claimed. For
                            ' example, circle 1000, bank_amt 500 and last_amt 1200 give 300.
                            drwCYTDS2("AmtCarriedFwd") = (Val(rsRecordSet.Fields("circle").Value & "") + Val(rsRecordSet.Fields("bank_amt").Value & "")) - Val(rsRecordSet.Fields("last_amt").Value & "")
                        End If

                        ' last_amt is summed for every emitted claim, whatever the year.
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rsRecordSet.Fields("last_amt").Value & "")

                        drwCYTDS2("TDSonOthThanSal_Id") = Val(Idcn)
                        drwCYTDS2("ScheduleTDS2_Id") = Val("57")

                        If Val(Mid((Glyear), 1, 4)) >= 2018 Then
                            drwCYTDS2("TDSCreditName") = "S"
                        End If

                        dtCYTDS2.Rows.Add(drwCYTDS2)


                        ' From 2018 the deducted and claimed amounts go into this child table
                        ' instead, keyed by the same Idcn. The CY and own-hands columns above are
                        ' skipped.
                        If Val(Mid((Glyear), 1, 4)) >= 2018 Then
                            drwTaxDeductCreditDtls = dtTaxDeductCreditDtls.NewRow
                            drwTaxDeductCreditDtls("TDSonOthThanSal_Id") = Val(Idcn)
                            drwTaxDeductCreditDtls("TaxDeductedOwnHands") = Val(rsRecordSet.Fields("bank_amt").Value & "")
                            drwTaxDeductCreditDtls("TaxClaimedOwnHands") = Val(rsRecordSet.Fields("last_amt").Value & "")

                            dtTaxDeductCreditDtls.Rows.Add(drwTaxDeductCreditDtls)
                        End If

                        drwtemp = dtemp.NewRow

                        ' TAN is copied as the raw field value, without the & "" used for other
                        ' fields, so a null stays null.
                        drwtemp("TAN") = rsRecordSet.Fields("tan").Value
                        If Val(Mid((Glyear), 1, 4)) = 2009 Then
                            If Trim(rsRecordSet.Fields("utn").Value & "") <> "" Then
                                drwtemp("UTN") = rsRecordSet.Fields("utn").Value
                            End If
                        End If
                        drwtemp("EmployerOrDeductorOrCollecterName") = rsRecordSet.Fields("name_bank").Value & ""

                        ' Only before 2011 does the deductor row get its own Id, which the address
                        ' row below refers to.
                        If Val(Mid((Glyear), 1, 4)) < 2011 Then
                            drwtemp("EmployerOrDeductorOrCollectDetl_Id") = Val(Idcn1)
                        End If
                        drwtemp("TDSonOthThanSal_Id") = Val(Idcn)
                        dtemp.Rows.Add(drwtemp)


                        If Val(Mid((Glyear), 1, 4)) < 2011 Then
                            drwAddr = dtAddr.NewRow
                            drwAddr("AddrDetail") = rsRecordSet.Fields("add_bank1").Value & ""
                            drwAddr("CityOrTownOrDistrict") = rsRecordSet.Fields("add_bank2").Value & ""
                            ' An unrecognised state yields zero, which shows a message and ends
                            ' the whole application with End.
                            If Val(GetStateCode(rsRecordSet.Fields("state").Value & "")) Then
                                drwAddr("StateCode") = GetStateCode(rsRecordSet.Fields("state").Value & "")
                            Else
                                MsgBox("Please fill the State of deductor in Form 16A TDS Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            drwAddr("PinCode") = Val(rsRecordSet.Fields("pin").Value & "")
                            drwAddr("EmployerOrDeductorOrCollectDetl_Id") = Val(Idcn1)
                            dtAddr.Rows.Add(drwAddr)
                        End If

                        ' The counters advance only for emitted claims, so the linking Ids stay
                        ' consecutive.
                        Idcn = Idcn + 1
                        Idcn1 = Idcn1 + 1
                    End If
                    ' MoveNext sits outside the amount test, so skipped records still advance the
                    ' cursor and the loop ends.
                    rsRecordSet.MoveNext()
                Loop
            End If
        End If

        Finally
            ' The recordset is closed even if building a row throws.
            rsRecordSet.Close()
            rsRecordSet = Nothing
        End Try

    End Sub


End Class

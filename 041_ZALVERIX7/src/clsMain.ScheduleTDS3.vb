Partial Public Class clsMain

    Public Sub ScheduleTDS3_Details(ByRef das As DataSet)

        TDS3OTHSAL_2015 = 0

        Dim dt_ScheduleTDS3, dt_TDS3onOthThanSal, dt_EmployerOrDeductorOrCollectDetlTds3, dt_AddressDetail As DataTable
        Dim dr_ScheduleTDS3, dr_AddressDetail, dr_EmployerOrDeductorOrCollectDetlTds3 As DataRow
        Dim rs As ADODB.Recordset
        Dim dt_TaxDeductCreditDtls As DataTable
        Dim dr_TaxDeductCreditDtls As DataRow
        Dim Add_Count1, Add_Count2 As Double
        Add_Count1 = 5800
        Add_Count2 = 7900

        dt_ScheduleTDS3 = New DataTable
        dt_ScheduleTDS3 = das.Tables("ScheduleTDS3")

        dt_TDS3onOthThanSal = New DataTable
        dt_TDS3onOthThanSal = das.Tables("TDS3onOthThanSal")

        dt_EmployerOrDeductorOrCollectDetlTds3 = New DataTable
        dt_EmployerOrDeductorOrCollectDetlTds3 = das.Tables("EmployerOrDeductorOrCollectDetlTds3")

        dt_AddressDetail = New DataTable
        dt_AddressDetail = das.Tables("AddressDetail")

        dt_TaxDeductCreditDtls = New DataTable
        dt_TaxDeductCreditDtls = das.Tables("TaxDeductCreditDtls")

        rs = New ADODB.RecordsetClass
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_taxes where nat_payment='Sale of Property' and bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF = False Then
                dr_ScheduleTDS3 = dt_ScheduleTDS3.NewRow
                dr_ScheduleTDS3.Item("ScheduleTDS3_Id") = Val("5700")
                dr_ScheduleTDS3.Item("ZALVERIX7_Id") = Val("1")
                dt_ScheduleTDS3.Rows.Add(dr_ScheduleTDS3)

                Do Until rs.EOF
                    If Val(rs.Fields("bank_amt").Value & "") <> 0 Then
                        Dim dr_TDS3onOthThanSal As DataRow
                        dr_TDS3onOthThanSal = dt_TDS3onOthThanSal.NewRow
                        dr_TDS3onOthThanSal.Item("UniqueTDSCerNo") = rs.Fields("UTN").Value & ""
                        dr_TDS3onOthThanSal.Item("DeductedYr") = rs.Fields("year").Value & ""
                        dr_TDS3onOthThanSal.Item("BroughtFwdTDSAmt") = Val(rs.Fields("circle").Value & "")
                        If Val(Mid(GlYear, 1, 4)) < 2018 Then
                            dr_TDS3onOthThanSal.Item("TotTDSOnAmtPaidCY") = Val(rs.Fields("bank_amt").Value & "")
                            dr_TDS3onOthThanSal.Item("AmtClaimedOnOwnHands") = Val(rs.Fields("last_amt").Value & "")
                        End If
                        TDS3OTHSAL_2015 += Val(rs.Fields("last_amt").Value & "")
                        dr_TDS3onOthThanSal.Item("AmtCarriedFwd") = Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "")
                        dr_TDS3onOthThanSal.Item("TDS3onOthThanSal_Id") = Val(Add_Count1)
                        dr_TDS3onOthThanSal.Item("ScheduleTDS3_Id") = Val("5700")
                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr_TDS3onOthThanSal.Item("TDSCreditName") = "S"
                        dt_TDS3onOthThanSal.Rows.Add(dr_TDS3onOthThanSal)

                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            dr_TaxDeductCreditDtls = dt_TaxDeductCreditDtls.NewRow
                            dr_TaxDeductCreditDtls.Item("TDS3onOthThanSal_Id") = Val(Add_Count1)
                            dr_TaxDeductCreditDtls.Item("TaxDeductedOwnHands") = Val(rs.Fields("bank_amt").Value & "")
                            dr_TaxDeductCreditDtls.Item("TaxClaimedOwnHands") = Val(rs.Fields("last_amt").Value & "")
                            dt_TaxDeductCreditDtls.Rows.Add(dr_TaxDeductCreditDtls)
                        End If

                        dr_EmployerOrDeductorOrCollectDetlTds3 = dt_EmployerOrDeductorOrCollectDetlTds3.NewRow
                        dr_EmployerOrDeductorOrCollectDetlTds3.Item("PAN") = rs.Fields("tan").Value
                        dr_EmployerOrDeductorOrCollectDetlTds3.Item("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        dr_EmployerOrDeductorOrCollectDetlTds3.Item("TDS3onOthThanSal_Id") = Val(Add_Count1)
                        dt_EmployerOrDeductorOrCollectDetlTds3.Rows.Add(dr_EmployerOrDeductorOrCollectDetlTds3)
                        Add_Count1 += 1
                        Add_Count2 += 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        rs.Close()
        rs = Nothing

    End Sub

End Class

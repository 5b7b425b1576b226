' Fills the ScheduleTDS3 tables of the passed DataSet from "Sale of Property" TDS records in
' ret_taxes for Glcode, read through the open connection con. One parent row with id 5700 is
' added, plus one child row per record with a nonzero amount in TDS3onOthThanSal and
' EmployerOrDeductorOrCollectDetlTds3. From year 2018 a row in TaxDeductCreditDtls is also added.
' All of these are linked by an id that counts up from 5800. It also sets the shared TempT3 flag
' and the TDS3OTHSAL_2015 total.
Partial Public Class clsMain
    Public Sub ScheduleTDS3_Details(ByRef das As DataSet)
        ' Both are reset so that, after the call, they reflect only this call: TempT3 is True only
        ' if a child row was added, and the total starts at zero.
        TempT3 = False
        TDS3OTHSAL_2015 = 0
        Dim c As Double = 5800
        Dim c1 As Double = 7900
        'ScheduleTDS3
        Dim tdsotherthan As New DataTable
        tdsotherthan = das.Tables("ScheduleTDS3")
        Dim dr3 As DataRow
        Dim tdsotherthansal As New DataTable
        tdsotherthansal = das.Tables("TDS3onOthThanSal")
        Dim dr31 As DataRow
        '<EmployerOrDeductorOrCollectDetl>
        Dim EmployerOrDeductorOrCollectDetl3 As New DataTable
        EmployerOrDeductorOrCollectDetl3 = das.Tables("EmployerOrDeductorOrCollectDetlTds3")
        Dim dr133 As DataRow

        '<AddressDetail>
        Dim AddressDetail3 As New DataTable
        AddressDetail3 = das.Tables("AddressDetail")
        Dim dr143 As DataRow

        Dim DT26 As New DataTable
        DT26 = das.Tables("TaxDeductCreditDtls")
        Dim dr26 As DataRow

        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real count rather than -1.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' Appending '' turns a null into empty text before val, so a null amount counts as zero.
        cmd.CommandText = "select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = ? and D_type = 'TDS'"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Len(Trim(Glcode)) + 1, Trim(Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Leading records with zero amounts are passed over first; the single parent row, id
            ' 5700, is added only if some record remains. Every child row points back to it.
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0 AndAlso Val(rs.Fields("circle").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF = False Then
                dr3 = tdsotherthan.NewRow
                dr3("ScheduleTDS3_Id") = Val("5700")
                ' The name of the link column comes from ITRNO, so it changes with that value.
                dr3(ITRNO & "_Id") = Val("1")
                tdsotherthan.Rows.Add(dr3)
                Do While Not rs.EOF
                    If Val(rs.Fields("bank_amt").Value & "") <> 0 Or Val(rs.Fields("circle").Value & "") <> 0 Then
                        TempT3 = True
                        dr31 = tdsotherthansal.NewRow
                        dr31("UniqueTDSCerNo") = rs.Fields("UTN").Value & ""
                        dr31("DeductedYr") = rs.Fields("year").Value & ""
                        dr31("BroughtFwdTDSAmt") = Val(rs.Fields("circle").Value & "")
                        ' Example: a GlYear starting "2017" gives 2017 < 2018, so the paid and
                        ' claimed amounts go on the child row. A GlYear starting "2018" instead
                        ' sets TDSCreditName to "S" and puts the amounts in TaxDeductCreditDtls.
                        If Val(Mid(GlYear, 1, 4)) < 2018 Then
                            dr31("TotTDSOnAmtPaidCY") = Val(rs.Fields("bank_amt").Value & "")
                            dr31("AmtClaimedOnOwnHands") = Val(rs.Fields("last_amt").Value & "")
                        End If
                        ' last_amt is summed over every included record in both year branches.
                        TDS3OTHSAL_2015 = TDS3OTHSAL_2015 + Val(rs.Fields("last_amt").Value & "")
                        ' Example: circle 100, bank_amt 500 and last_amt 450 give 100 + 500 - 450
                        ' = 150 carried forward.
                        dr31("AmtCarriedFwd") = Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "")
                        dr31("TDS3onOthThanSal_Id") = Val(c)
                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr31("TDSCreditName") = "S"
                        dr31("ScheduleTDS3_Id") = Val("5700")
                        tdsotherthansal.Rows.Add(dr31)

                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            dr26 = DT26.NewRow
                            dr26("TDS3onOthThanSal_Id") = Val(c)
                            dr26("TaxDeductedOwnHands") = Val(rs.Fields("bank_amt").Value & "")
                            dr26("TaxClaimedOwnHands") = Val(rs.Fields("last_amt").Value & "")
                            DT26.Rows.Add(dr26)
                        End If


                        dr133 = EmployerOrDeductorOrCollectDetl3.NewRow

                        dr133("PAN") = rs.Fields("tan").Value
                        dr133("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        dr133("TDS3onOthThanSal_Id") = Val(c)
                        EmployerOrDeductorOrCollectDetl3.Rows.Add(dr133)
                        ' The first record gets id 5800, the next 5801, and so on. The same id
                        ' ties the record's rows across the child tables.
                        c = c + 1
                        c1 = c1 + 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        ' The recordset is closed whether or not any record was found.
        rs.Close()
        rs = Nothing

    End Sub

End Class

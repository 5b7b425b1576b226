' Reads the current code's TCS records from the ret_taxes table through ADODB and copies them into
' the DataSet tables ScheduleTCS, TCSDetails and EmployerOrDeductorOrCollectDetl. One ScheduleTCS
' header row is written, and for each record with a nonzero bank_amt a TCSDetails row and its
' collector row are written, linked by a shared TCSDetails_Id.
Imports ADODB

Partial Public Class clsMain

    Sub ScheduleTCS_Details(ByRef das As DataSet)
        ' Reset so that TCS_2015 holds only the last_amt total from this call.
        TCS_2015 = 0

        Dim intofs As Double = 1358
        ' Starts at 1359 and rises by one per record written, so the first record's two rows share
        ' 1359 and the second's share 1360.
        Dim intacid As Double = 1359

        Dim ScheduleTCS As New DataTable
        ScheduleTCS = das.Tables("ScheduleTCS")
        Dim RowsceduleTCS As DataRow
        Dim TCSDetails As New DataTable
        TCSDetails = das.Tables("TCSDetails")
        Dim RowsTCSDetails As DataRow
        Dim EmployerOrDeductorOrCollectDetl As New DataTable
        EmployerOrDeductorOrCollectDetl = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim RowsEmployerOrDeductorOrCollectDetl As DataRow
        Dim AddressDetail As New DataTable
        AddressDetail = das.Tables("AddressDetail")
        Dim Rowsaddressdetail As DataRow
        Dim rs As New ADODB.Recordset

        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' The SQL compares bank_amt as text, so values such as '0.00' pass; the Val checks below
        ' drop them.
        cmd.CommandText = "select * from ret_taxes where bank_amt <> '0' and code = ? and D_type = 'TCS'"
        Dim strCode As String = Trim(Glcode)
        ' Math.Max keeps the parameter size at least 1 even when Glcode trims to empty.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(strCode)), strCode))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Skipping leading zero amounts means the header row is added only if at least one
            ' nonzero record exists.
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF Then GoTo line12345

            RowsceduleTCS = ScheduleTCS.NewRow


            ' Each TCSDetails row points back to this fixed id through ScheduleTCS_Id.
            RowsceduleTCS("ScheduleTCS_Id") = Val("955")
            RowsceduleTCS("ZALVERIX7_Id") = Val("1")
            ScheduleTCS.Rows.Add(RowsceduleTCS)

            Do While Not rs.EOF
                If Val(rs.Fields("bank_amt").Value & "") = 0 Then GoTo LINE111

                RowsTCSDetails = TCSDetails.NewRow
                RowsTCSDetails("TotalTCS") = Val(rs.Fields("bank_amt").Value & "")
                RowsTCSDetails("AmtTCSClaimedThisYear") = Val(rs.Fields("last_amt").Value & "")
                TCS_2015 = TCS_2015 + Val(rs.Fields("last_amt").Value & "")
                RowsTCSDetails("TCSDetails_Id") = Val(intacid)
                RowsTCSDetails("ScheduleTCS_Id") = Val("955")
                TCSDetails.Rows.Add(RowsTCSDetails)

                RowsEmployerOrDeductorOrCollectDetl = EmployerOrDeductorOrCollectDetl.NewRow
                RowsEmployerOrDeductorOrCollectDetl("TAN") = rs.Fields("tan").Value
                RowsEmployerOrDeductorOrCollectDetl("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                RowsEmployerOrDeductorOrCollectDetl("TCSDetails_Id") = Val(intacid)
                EmployerOrDeductorOrCollectDetl.Rows.Add(RowsEmployerOrDeductorOrCollectDetl)


                intofs = intofs + 1
                intacid = intacid + 1
LINE111:
                rs.MoveNext()
            Loop
        End If
line12345:
        ' The early exit jumps here too, so the recordset is closed on both paths.
        rs.Close()
        rs = Nothing
    End Sub

End Class

' Reads the TCS records for the current code from ret_taxes and fills three dataset tables. It
' adds one ScheduleTCS parent row, then one TCS row per record with a nonzero bank_amt, plus one
' collector row tied to it by TCS_Id. It also sums last_amt into the class-level TCS_2015. Glcode,
' GlYear and con must be set before the call.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports ZALVERIX_4S.ClsMain.Temporary_DB
Partial Public Class clsMain

    Sub ScheduleTCS_Details(ByRef das As DataSet)

        ' Reset so the last_amt total covers only this call.
        TCS_2015 = 0
        Dim dt As DataTable
        Dim RowDt As DataRow
        Dim rs As ADODB.Recordset
        Dim dt1 As DataTable
        Dim RowDt1 As DataRow
        Dim EMp_Id As Double = 358
        Dim TCS_ID As Double = 359

        dt1 = New DataTable
        dt1 = das.Tables("ScheduleTCS")

        Dim dtTCS = New DataTable
        dtTCS = das.Tables("TCS")

        dt = New DataTable
        dt = das.Tables("EmployerOrDeductorOrCollectDetl")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so they cannot end the SQL literal.
        rs.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Skip leading zero-amount rows, so the parent row is added only if a nonzero row
            ' exists; Val of "" gives 0, so a null bank_amt counts as zero.
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF = False Then
                RowDt1 = dt1.NewRow()

                RowDt1("ScheduleTCS_Id") = Val("955") ' Int ID for TCS
                RowDt1("ZALVERIX4S_Id") = Val("1")
                dt1.Rows.Add(RowDt1)

                Do While rs.EOF = False
                    If Val(rs.Fields("bank_amt").Value & "") <> 0 Then
                        RowDt = dtTCS.NewRow()

                        ' Takes the first four characters as the year, so "2016-17" gives 2016 and
                        ' leaves Amtfrom26AS unset.
                        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                            RowDt("Amtfrom26AS") = Val(rs.Fields("amt_recd").Value & "")
                        End If

                        RowDt("TotalTCS") = Val(rs.Fields("bank_amt").Value & "")
                        RowDt("AmtTCSClaimedThisYear") = Val(rs.Fields("last_amt").Value & "")
                        TCS_2015 = TCS_2015 + Val(rs.Fields("last_amt").Value & "")
                        RowDt("TCS_Id") = Val(TCS_ID)
                        RowDt("ScheduleTCS_Id") = Val("955")
                        dtTCS.Rows.Add(RowDt)

                        ' The collector row reuses TCS_ID, linking it to the TCS row just added.
                        RowDt1 = dt.NewRow()
                        RowDt1("TAN") = rs.Fields("tan").Value
                        RowDt1("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        RowDt1("TCS_Id") = Val(TCS_ID)
                        dt.Rows.Add(RowDt1)

                        EMp_Id = EMp_Id + 1

                        ' IDs start at 359, so the first pair gets 359 and the next 360.
                        TCS_ID = TCS_ID + 1
                    End If
                    rs.MoveNext()

                Loop
            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub

End Class

' Builds the ScheduleTCS part of the dataset from the ret_taxes records of type TCS for the code
' in Glcode, read over the connection con. One header row goes into ScheduleTCS, then each record
' with a nonzero bank_amt adds a TCSDetails row and a collector row in
' EmployerOrDeductorOrCollectDetl. A running id links each detail row to its collector row.
' TCS_2015 ends as the sum of last_amt over those records.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class clsMain

#Region "Form 7"

    Sub ScheduleTCS_Details(ByRef das As DataSet)

        ' The total is reset here so that a second call does not add to the previous one.
        TCS_2015 = 0
        Dim dttcsadd As DataTable
        Dim dtrowtcs As DataRow
        Dim dttcs As DataTable
        Dim drowtcs As DataRow
        Dim rstcs As Recordset
        Dim dtScheduleFD As DataTable
        Dim drowScheduleFD As DataRow

        Dim reftcs_id As Double
        Dim reftcs2_id As Double

        reftcs_id = 1358
        reftcs2_id = 1359

        dtScheduleFD = New DataTable
        dtScheduleFD = das.Tables.Item("ScheduleTCS")

        Dim dtFD2 As New DataTable
        dtFD2 = das.Tables.Item("TCSDetails")

        dttcs = New DataTable
        dttcs = das.Tables.Item("EmployerOrDeductorOrCollectDetl")

        dttcsadd = New DataTable
        dttcsadd = das.Tables.Item("AddressDetail")

        Dim cmdtcs As New Command
        cmdtcs.ActiveConnection = con
        ' The SQL compares bank_amt as text, so values such as '0.00' still come back and are
        ' dropped by the Val checks below.
        cmdtcs.CommandText = "select * from ret_taxes where bank_amt <> '0' and code = ? and D_type = 'TCS'"
        cmdtcs.Parameters.Append(cmdtcs.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))

        rstcs = New Recordset
        ' A client-side cursor makes RecordCount a real count, which the check below depends on.
        rstcs.CursorLocation = CursorLocationEnum.adUseClient
        rstcs.Open(cmdtcs, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim drowFD2 As DataRow

        If rstcs.RecordCount > 0 Then
            rstcs.MoveFirst()

            ' Leading records with a zero amount are passed over; the header row is added only
            ' if some record remains.
            While rstcs.EOF = False AndAlso Val(rstcs("bank_amt").Value & "") = 0
                rstcs.MoveNext()
            End While
            If rstcs.EOF = False Then
                drowScheduleFD = dtScheduleFD.NewRow
                drowScheduleFD("ScheduleTCS_Id") = Val("955")
                drowScheduleFD("ZALVERIX7_Id") = Val("1")
                dtScheduleFD.Rows.Add(drowScheduleFD)

                Do Until rstcs.EOF
                    ' Zero amounts between or after nonzero ones are skipped here without using an
                    ' id.
                    If Val(rstcs("bank_amt").Value & "") <> 0 Then
                        drowFD2 = dtFD2.NewRow
                        drowFD2("TotalTCS") = Val(rstcs("bank_amt").Value & "")
                        drowFD2("AmtTCSClaimedThisYear") = Val(rstcs("last_amt").Value & "")
                        ' For two kept records with last_amt 500 and 300, TCS_2015 becomes 800.
                        TCS_2015 = TCS_2015 + Val(rstcs("last_amt").Value & "")
                        drowFD2("TCSDetails_Id") = Val(reftcs2_id)
                        drowFD2("ScheduleTCS_Id") = Val("955")
                        dtFD2.Rows.Add(drowFD2)

                        drowtcs = dttcs.NewRow
                        drowtcs("TAN") = rstcs("tan").Value
                        drowtcs("EmployerOrDeductorOrCollecterName") = rstcs("name_bank").Value & ""
                        ' This is the same id as the detail row above: the first record gets 1359,
                        ' the next 1360.
                        drowtcs("TCSDetails_Id") = Val(reftcs2_id)
                        dttcs.Rows.Add(drowtcs)

                        reftcs_id = reftcs_id + 1
                        reftcs2_id = reftcs2_id + 1
                    End If

                    rstcs.MoveNext()
                Loop
            End If
        End If

        ' The recordset is closed on every path, including when no rows were added.
        rstcs.Close()
        rstcs = Nothing

    End Sub
#End Region

End Class

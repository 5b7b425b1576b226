' Both procedures read TDS records for the current Glcode from ret_taxes through the shared ADODB
' connection and copy them into tables of the DataSet passed in, which must already hold the named
' tables and columns. ScheduleTDS2_Details takes every nature of payment except 'Sale of
' Property', and ScheduleTDS3_Details takes only that one. Each adds one parent schedule row with
' a fixed id. For each record with a nonzero amount it then adds a detail row and a deductor row,
' joined by a running id. The first four digits of GlYear pick the query and which columns are
' filled, and the claimed amounts are summed into class-level totals.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Partial Public Class clsMain

#Region "TDS Details"

    ''' <summary>
    ''' Fills ScheduleTDS2, TDSonOthThanSal, EmployerOrDeductorOrCollectDetl and, for years before
    ''' 2011, AddressDetail. TDSOTHSAL_2015 ends as the sum of last_amt over the rows added.
    ''' </summary>
    Public Sub ScheduleTDS2_Details(ByRef das As DataSet)
        ' Reset first so a repeated call does not add to the previous total.
        TDSOTHSAL_2015 = 0
        Dim adap As OleDbDataAdapter
        Dim St As String
        Dim j As Integer
        Dim rs As ADODB.Recordset

        Dim dt, ADt As DataTable
        Dim dr, ADr As DataRow
        Dim AddrDt As DataTable
        Dim AddrDr As DataRow
        Dim dt_Main As DataTable
        Dim InitCtr, X As Double
        Dim I As Double
        Dim StrTds As String
        ' InitCtr links each detail row to its deductor row, and X links deductor rows to address
        ' rows. The first record gets ids 58 and 79, the second 59 and 80, kept apart from the
        ' 5800/7900 range used for TDS3.
        InitCtr = 58
        X = 79

        '01 - Others
        dt = New DataTable
        ' The New DataTable is replaced at once, so rows added below go straight into the
        ' DataSet's own tables.
        dt = das.Tables("ScheduleTDS2")

        Dim dtTDSOthers As New DataTable
        dtTDSOthers = das.Tables("TDSonOthThanSal")

        ADt = New DataTable
        ADt = das.Tables("EmployerOrDeductorOrCollectDetl")

        AddrDt = New DataTable
        AddrDt = das.Tables("AddressDetail")

        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real count, which the check below
        ' relies on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' From 2014 onward a record also qualifies when only circle (the brought-forward amount)
        ' is nonzero, and val(x & '') reads a null field as 0. Earlier years test bank_amt as text
        ' only.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            cmd.CommandText = "select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '') <>'0' or val(circle & '')<>'0') and code = ? and D_type = 'TDS'"
        Else
            cmd.CommandText = "select * from ret_taxes where bank_amt<>'0' and code = ? and D_type = 'TDS'"

        End If
        ' Glcode is bound to the ? placeholder rather than joined into the SQL text.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' Leading records with zero amounts are passed over first; the schedule row is added
            ' only if some record remains.
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0 AndAlso Val(rs.Fields("circle").Value & "") = 0
                rs.MoveNext()
            End While
            ' The parent row is added only when at least one qualifying record exists, so a code
            ' without TDS gets no ScheduleTDS2 row.
            If rs.EOF = False Then
                dr = dt.NewRow()
                dr("ScheduleTDS2_Id") = Val("57")
                dr("ZALVERIX2_Id") = Val("1")
                dt.Rows.Add(dr)

                While rs.EOF = False

                    ' Checked again per record because the SQL test may pass rows whose amounts
                    ' are numerically zero. For example, a bank_amt of '0.00' differs from '0' as
                    ' text but gives Val 0.
                    If Val(rs.Fields("bank_amt").Value & "") <> 0 Or Val(rs.Fields("circle").Value & "") <> 0 Then
                        ADr = dtTDSOthers.NewRow()
                        ' Before 2011 the amount paid and a date are filled, and a blank date_dep
                        ' gets the fixed value 2007-01-01.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then

                            ADr("AmtPaid") = Val(rs.Fields("amt_recd").Value & "")
                            If Trim(rs.Fields("date_dep").Value & "") = "" Then
                                ADr("DatePayCred") = "2007-01-01"
                            Else
                                ADr("DatePayCred") = MdaDate(rs.Fields("date_dep").Value & "")

                            End If
                        End If
                        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                            ADr("UniqueTDSCerNo") = rs.Fields("UTN").Value & ""
                            ADr("DeductedYr") = rs.Fields("year").Value & ""
                            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                                ADr("BroughtFwdTDSAmt") = Val(rs.Fields("circle").Value & "")
                            End If
                        End If
                        ' From 2014 the carried-forward amount is circle + bank_amt − last_amt;
                        ' with circle 500, bank_amt 1000 and last_amt 1200 it is 300.
                        If Val(Mid(GlYear, 1, 4)) < 2014 Then
                            ADr("TotTDSOnAmtPaid") = Val(rs.Fields("bank_amt").Value & "")
                            ADr("ClaimOutOfTotTDSOnAmtPaid") = Val(rs.Fields("last_amt").Value & "")
                        Else
                            ADr("TotTDSOnAmtPaidCY") = Val(rs.Fields("bank_amt").Value & "")
                            ADr("AmtClaimedOnOwnHands") = Val(rs.Fields("last_amt").Value & "")
                            ADr("AmtCarriedFwd") = Val(rs.Fields("circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "")
                        End If
                        ' Summed for every added row whatever the year, even in years where
                        ' last_amt goes to ClaimOutOfTotTDSOnAmtPaid.
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rs.Fields("last_amt").Value & "")
                        ADr("TDSonOthThanSal_Id") = Val(InitCtr)
                        ADr("ScheduleTDS2_Id") = Val("57")
                        dtTDSOthers.Rows.Add(ADr)
                        ' The deductor row takes the same TDSonOthThanSal_Id as the detail row
                        ' just added, which is what joins them.
                        dr = ADt.NewRow()
                        dr("TAN") = rs.Fields("tan").Value
                        ' UTN is written on the deductor row only for 2009, and only when
                        ' non-blank. From 2012 it goes on the detail row instead.
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If Trim(rs.Fields("utn").Value & "") <> "" Then
                                dr("UTN") = rs.Fields("utn").Value
                            End If
                        End If
                        dr("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            dr("EmployerOrDeductorOrCollectDetl_Id") = Val(X)
                        End If

                        dr("TDSonOthThanSal_Id") = Val(InitCtr)
                        ADt.Rows.Add(dr)
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            AddrDr = AddrDt.NewRow()
                            AddrDr("AddrDetail") = rs.Fields("add_bank1").Value & ""
                            AddrDr("CityOrTownOrDistrict") = rs.Fields("add_bank2").Value & ""
                            ' A state that GetStateCode maps to 0 shows a message, and End then
                            ' stops the whole program at once, leaving the recordset open and the
                            ' DataSet partly filled.
                            If Val(GetStateCode(rs.Fields("state").Value & "")) <> 0 Then
                                AddrDr("StateCode") = GetStateCode(rs.Fields("state").Value & "")
                            Else
                                MsgBox("Please fill the State of deductor in Form 16A TDS Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            AddrDr("PinCode") = Val(rs.Fields("pin").Value & "")
                            AddrDr("EmployerOrDeductorOrCollectDetl_Id") = Val(X)
                            AddrDt.Rows.Add(AddrDr)
                        End If
                        ' Both counters advance only for rows actually added, so ids stay
                        ' consecutive.
                        InitCtr = InitCtr + 1
                        X = X + 1
                    End If
                    rs.MoveNext()
                End While
            End If
        End If
        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Same pattern for 'Sale of Property' records, always using the column layout of 2014 and
    ''' later whatever the year. TempT3 tells whether any detail row was added, and TDS3OTHSAL_2015
    ''' sums their last_amt.
    ''' </summary>
    Public Sub ScheduleTDS3_Details(ByRef das As DataSet)
        TempT3 = False
        TDS3OTHSAL_2015 = 0
        Dim adap As OleDbDataAdapter
        Dim St As String
        Dim j As Integer
        Dim rs As ADODB.Recordset
        Dim dt, ADt As DataTable
        Dim dr, ADr As DataRow
        Dim AddrDt As DataTable
        Dim dt_Main As DataTable
        Dim InitCtr, X As Double
        Dim I As Double
        Dim StrTds As String
        InitCtr = 5800
        X = 7900

        '01 - Others
        dt = New DataTable
        dt = das.Tables("ScheduleTDS3")

        Dim dtTDSOthers As New DataTable
        dtTDSOthers = das.Tables("TDS3onOthThanSal")

        ADt = New DataTable
        ADt = das.Tables("EmployerOrDeductorOrCollectDetlTds3")

        AddrDt = New DataTable
        AddrDt = das.Tables("AddressDetail")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' Unlike TDS2, records qualify on bank_amt or last_amt, not circle, and the query does not
        ' depend on the year.
        cmd.CommandText = "select * from ret_taxes where nat_payment='Sale of Property' and (bank_amt<>'0' or last_amt<>'0') and code = ? and D_type = 'TDS'"
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' Leading records whose bank_amt and last_amt are both numerically zero are skipped
            ' before the parent row is created.
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0 AndAlso Val(rs.Fields("last_amt").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF = False Then
                dr = dt.NewRow()
                dr("ScheduleTDS3_Id") = Val("5700")
                dr("ZALVERIX2_Id") = Val("1")
                dt.Rows.Add(dr)

                While rs.EOF = False

                    ' TempT3 becomes True only here, so it stays False when every record had zero
                    ' amounts.
                    If Val(rs.Fields("last_amt").Value & "") <> 0 Or Val(rs.Fields("bank_amt").Value & "") <> 0 Then
                        TempT3 = True
                        ADr = dtTDSOthers.NewRow()
                        ADr("UniqueTDSCerNo") = rs.Fields("UTN").Value & ""
                        ADr("DeductedYr") = rs.Fields("year").Value & ""
                        ADr("BroughtFwdTDSAmt") = Val(rs.Fields("circle").Value & "")
                        ADr("TotTDSOnAmtPaidCY") = Val(rs.Fields("bank_amt").Value & "")
                        ADr("AmtClaimedOnOwnHands") = Val(rs.Fields("last_amt").Value & "")
                        TDS3OTHSAL_2015 = TDS3OTHSAL_2015 + Val(rs.Fields("last_amt").Value & "")
                        ' Same carry-forward rule as TDS2: bank_amt 800, circle 0 and last_amt 800
                        ' leave 0.
                        ADr("AmtCarriedFwd") = Val(rs.Fields("bank_amt").Value & "") + Val(rs.Fields("circle").Value & "") - Val(rs.Fields("last_amt").Value & "")
                        ADr("TDS3onOthThanSal_Id") = Val(InitCtr)
                        ADr("ScheduleTDS3_Id") = Val("5700")
                        dtTDSOthers.Rows.Add(ADr)

                        dr = ADt.NewRow()
                        ' The record's tan field is written to the PAN column of the deductor row.
                        dr("PAN") = rs.Fields("tan").Value
                        dr("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        dr("TDS3onOthThanSal_Id") = Val(InitCtr)
                        ADt.Rows.Add(dr)

                        InitCtr = InitCtr + 1
                        X = X + 1
                    End If
                    rs.MoveNext()
                End While
            End If
        End If
        ' Reached only when no End occurred, so the recordset is closed on every normal path,
        ' including when no record was found.
        rs.Close()
        rs = Nothing
    End Sub


#End Region
End Class

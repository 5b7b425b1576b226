' Fills rows of a shared DataSet for the AIR, IT and TDS1 return schedules from ADODB recordsets
' read over Connection2 for the current Glcode. Each method adds one header row to its schedule
' table, keyed by a fixed id and ITRNO & "_Id" = 1, then child rows that carry the same id back.
' ScheduleIT_Details picks its layout from the first four characters of Glyear and hands years
' from 2011 on to ScheduleIT_Details1. The IT and TDS methods reset and then add to the shared
' totals TAXPay_2015 and TDSONSAL_2015. The DataSet must already hold every named table, because
' Tables(name) returns Nothing for a missing one and the NewRow call on it would then fail.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.SqlClient

Partial Public Class clsMain
    ''' <summary>
    ''' Always adds exactly one ScheduleAIR header (id 51) and one AIRInfo row, even when ret_air
    ''' has no record for this code.
    ''' </summary>
    Public Sub ScheduleAIR_Details(ByRef das As DataSet)
        Dim dtabRA As New DataTable
        dtabRA = das.Tables("ScheduleAIR")
        Dim drowRA As DataRow
        Dim dtabTP As New DataTable
        dtabTP = das.Tables("AIRInfo")
        Dim drowTP As DataRow

        drowRA = dtabRA.NewRow
        drowRA.Item("ScheduleAIR_Id") = Val("51")
        drowRA.Item(ITRNO & "_Id") = Val("1")
        dtabRA.Rows.Add(drowRA)

        drowTP = dtabTP.NewRow
        ' Zero defaults keep the AIRInfo row complete when the query below finds nothing; they are
        ' overwritten only from the first matching record.
        drowTP.Item("Code001") = Val("0")
        drowTP.Item("Code002") = Val("0")
        drowTP.Item("Code003") = Val("0")
        drowTP.Item("Code004") = Val("0")
        drowTP.Item("Code005") = Val("0")
        drowTP.Item("Code006") = Val("0")
        drowTP.Item("Code007") = Val("0")
        drowTP.Item("Code008") = Val("0")

        Dim rsAIR As New ADODB.Recordset
        rsAIR.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side static cursor makes RecordCount report the real row count, which the check
        ' below relies on; Replace doubles any apostrophe in the code so it stays inside the SQL
        ' literal.
        rsAIR.Open("select * from ret_air where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsAIR.RecordCount > 0 Then
            rsAIR.MoveFirst()
            ' Appending "" turns a DBNull field into an empty string, and Val of that gives 0; Val
            ' also keeps only the leading number, so "12abc" becomes 12.
            drowTP.Item("Code001") = Val(rsAIR.Fields("fig_001").Value & "")
            drowTP.Item("Code002") = Val(rsAIR.Fields("fig_002").Value & "")
            drowTP.Item("Code003") = Val(rsAIR.Fields("fig_003").Value & "")
            drowTP.Item("Code004") = Val(rsAIR.Fields("fig_004").Value & "")
            drowTP.Item("Code005") = Val(rsAIR.Fields("fig_005").Value & "")
            drowTP.Item("Code006") = Val(rsAIR.Fields("fig_006").Value & "")
            drowTP.Item("Code007") = Val(rsAIR.Fields("fig_007").Value & "")
            drowTP.Item("Code008") = Val(rsAIR.Fields("fig_008").Value & "")
        End If
        rsAIR.Close()
        rsAIR = Nothing
        ' Links this row to the header row added above through the same id, 51.
        drowTP.Item("ScheduleAIR_Id") = Val("51")
        dtabTP.Rows.Add(drowTP)
    End Sub
    ''' <summary>
    ''' Newer IT layout: challan rows carry only ScheduleIT_Id 52, with no TaxPayment_Id and no
    ''' bank-name rows.
    ''' </summary>
    Public Sub ScheduleIT_Details1(ByRef das As DataSet)
        TAXPay_2015 = 0
        Dim dtabRA As New DataTable
        dtabRA = das.Tables("ScheduleIT")
        Dim drowRA As DataRow
        Dim dtabTP As New DataTable
        dtabTP = das.Tables("TaxPayment")
        Dim drowTP As DataRow
        Dim rsITNO As New ADODB.Recordset
        rsITNO.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim m_id As Double = 53

        ' Sorting by srno keeps the challans in the order they were entered.
        rsITNO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsITNO.RecordCount > 0 Then
            rsITNO.MoveFirst()
            ' Only the first record decides whether the header is written, so if it has a blank
            ' BSR code, no rows are added even when later records have one.
            If rsITNO.Fields("BSR_bank").Value & "" <> "" Then
                'Scheduler Details
                drowRA = dtabRA.NewRow
                drowRA.Item("ScheduleIT_Id") = Val("52")

                drowRA.Item(ITRNO & "_Id") = Val("1")
                dtabRA.Rows.Add(drowRA)
                'End Scheduler 
                Do While Not rsITNO.EOF
                    ' Records with a blank BSR code are skipped without adding a row.
                    If rsITNO.Fields("BSR_bank").Value & "" <> "" Then
                        'Scheduler Details1
                        drowTP = dtabTP.NewRow
                        drowTP.Item("BSRCode") = rsITNO.Fields("BSR_bank").Value & ""
                        drowTP.Item("DateDep") = MdaDate(rsITNO.Fields("date_dep").Value & "")
                        drowTP.Item("SrlNoOfChaln") = rsITNO.Fields("sno_chal").Value & ""
                        drowTP.Item("Amt") = Val(rsITNO.Fields("bank_amt").Value & "")
                        ' Running total of the amounts written, e.g. challans of 5000 and 2500
                        ' leave TAXPay_2015 at 7500.
                        TAXPay_2015 += Val(rsITNO.Fields("bank_amt").Value & "")
                        drowTP.Item("ScheduleIT_Id") = Val("52")
                        dtabTP.Rows.Add(drowTP)
                        'endscheduler detail1
                        m_id = m_id + 1
                    End If
                    rsITNO.MoveNext()
                Loop
            End If
        End If
        rsITNO.Close()
        rsITNO = Nothing
    End Sub
    Public Sub ScheduleIT_Details(ByRef das As DataSet)
        TAXPay_2015 = 0
        ' Glyear "2011-12" gives 2011 and takes the newer layout; "2010-11" gives 2010 and runs
        ' the branch below.
        If Val(Mid(Glyear, 1, 4)) >= 2011 Then
            ScheduleIT_Details1(das)
        Else
            Dim dtabRA As New DataTable
            dtabRA = das.Tables("ScheduleIT")
            Dim drowRA As DataRow
            Dim dtabTP As New DataTable
            dtabTP = das.Tables("TaxPayment")
            Dim drowTP As DataRow
            Dim dtabTPB As New DataTable
            dtabTPB = das.Tables("NameOfBankAndBranch")
            Dim drowTPB As DataRow
            Dim rsITNO As New ADODB.Recordset
            rsITNO.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Ids start at 53, after the header id 52; each written challan takes the next one, so
            ' the first gets 53 and the second 54.
            Dim m_id As Double = 53

            rsITNO.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsITNO.RecordCount > 0 Then
                rsITNO.MoveFirst()
                If rsITNO.Fields("BSR_bank").Value & "" <> "" Then
                    'Scheduler Details
                    drowRA = dtabRA.NewRow
                    drowRA.Item("ScheduleIT_Id") = Val("52")


                    drowRA.Item(ITRNO & "_Id") = Val("1")
                    dtabRA.Rows.Add(drowRA)
                    'End Scheduler 
                    Do While Not rsITNO.EOF
                        If rsITNO.Fields("BSR_bank").Value & "" <> "" Then
                            'Scheduler Details1
                            drowTP = dtabTP.NewRow
                            drowTP.Item("BSRCode") = rsITNO.Fields("BSR_bank").Value & ""
                            drowTP.Item("DateDep") = MdaDate(rsITNO.Fields("date_dep").Value & "")
                            drowTP.Item("SrlNoOfChaln") = rsITNO.Fields("sno_chal").Value & ""
                            drowTP.Item("Amt") = Val(rsITNO.Fields("bank_amt").Value & "")
                            TAXPay_2015 += Val(rsITNO.Fields("bank_amt").Value & "")
                            ' The same m_id goes on the bank row below, and that shared value is
                            ' what pairs each payment with its bank name.
                            drowTP.Item("TaxPayment_Id") = Val(m_id)
                            drowTP.Item("ScheduleIT_Id") = Val("52")
                            dtabTP.Rows.Add(drowTP)
                            'endscheduler detail1
                            'Scheduler detail2
                            drowTPB = dtabTPB.NewRow
                            ' The bank name is cut to its first 25 characters.
                            drowTPB.Item("NameOfBank") = Mid(rsITNO.Fields("name_bank").Value & "", 1, 25)
                            drowTPB.Item("TaxPayment_Id") = Val(m_id)
                            dtabTPB.Rows.Add(drowTPB)
                            'end scheduler detail 2
                            m_id = m_id + 1
                        End If
                        rsITNO.MoveNext()
                    Loop
                End If
            End If
            rsITNO.Close()
            rsITNO = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Writes the salary TDS rows, reading ret_taxded up to three times: to find rows with fig_11,
    ''' to total fig_11, then for the rows to write.
    ''' </summary>
    Public Sub ScheduleTDS1_Details(ByRef das As DataSet)
        TDSONSAL_2015 = 0
        TDSONSAL_2015_Count = 0
        Dim dtabRA As New DataTable
        dtabRA = das.Tables("ScheduleTDS1")
        Dim drowRA As DataRow
        Dim dtabTP As New DataTable
        dtabTP = das.Tables("TDSonSalary")
        Dim drowTP As DataRow
        Dim dtabTPB As New DataTable
        dtabTPB = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim drowTPB As DataRow
        Dim dtabTPBPin As New DataTable
        dtabTPBPin = das.Tables("AddressDetail")
        Dim drowTPBPin As DataRow
        Dim rsITNO As New ADODB.Recordset
        rsITNO.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' m_id numbers TDSonSalary rows from 55, and m_id_ade numbers employer and address rows
        ' from 56; both step by one per written row, so the first row gets 55/56 and the second
        ' 56/57.
        Dim m_id As Double = 55
        Dim m_id_ade As Double = 56

        rsITNO.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (fig_11 is not null)", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsITNO.RecordCount > 0 Then
            rsITNO.Close()
            ' Reopened only when rows exist. Otherwise the empty first recordset stays open, and
            ' the check below skips everything, even for years from 2015 on.
            rsITNO.Open("select sum(val(fig_11)) as [TOT] from ret_taxded where (fig_11 is not null) and code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        If rsITNO.RecordCount > 0 Then
            ' Goes on when the fig_11 total is nonzero, or for any year from 2015 on whatever the
            ' total.
            If Val(rsITNO.Fields("tot").Value & "") <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2015 Then
                rsITNO.Close()
                rsITNO.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and fig_5 is not null", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                ' With no fig_5 rows the method leaves before writing the header; the recordset is
                ' closed here because the final Close is bypassed.
                If rsITNO.RecordCount = 0 Then
                    rsITNO.Close()
                    Exit Sub
                End If
                'Scheduler Details
                drowRA = dtabRA.NewRow
                drowRA.Item("ScheduleTDS1_Id") = Val("54")

                drowRA.Item(ITRNO & "_Id") = Val("1")
                dtabRA.Rows.Add(drowRA)
                'End Scheduler 
                rsITNO.MoveFirst()
                Do While Not rsITNO.EOF
                    ' Before 2015, rows whose fig_11 is zero or blank are skipped; from 2015 every
                    ' fig_5 row is written.
                    If Val(rsITNO.Fields("fig_11").Value & "") <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        'Scheduler Details1
                        drowTP = dtabTP.NewRow
                        drowTP.Item("IncChrgSal") = Val(rsITNO.Fields("fig_5").Value & "")
                        ' Years before 2011 also carry the Chapter VIA deduction, tax payable and
                        ' refund columns.
                        If Val(Mid(Glyear, 1, 4)) < 2011 Then
                            drowTP.Item("DeductUnderChapVIA") = Val(rsITNO.Fields("fig_7").Value & "")
                            drowTP.Item("TaxPayIncluSurchEdnCes") = Val(rsITNO.Fields("fig_9").Value & "")
                            drowTP.Item("TaxPayRefund") = Val(rsITNO.Fields("fig_12").Value & "")
                        End If
                        drowTP.Item("TotalTDSSal") = Val(rsITNO.Fields("fig_11").Value & "")
                        TDSONSAL_2015 += Val(rsITNO.Fields("fig_11").Value & "")
                        ' Set to 1 rather than counted, so it only marks that at least one TDS row
                        ' was written.
                        TDSONSAL_2015_Count = 1
                        drowTP.Item("TDSonSalary_Id") = Val(m_id)
                        drowTP.Item("ScheduleTDS1_Id") = Val("54")
                        dtabTP.Rows.Add(drowTP)
                        'endscheduler detail1
                        'Scheduler detail2
                        drowTPB = dtabTPB.NewRow
                        ' Unlike the other fields, TAN is assigned without the "" conversion.
                        drowTPB.Item("TAN") = rsITNO.Fields("fig_4").Value
                        ' UTN is written only for years starting 2009, and only when it isn't
                        ' blank.
                        If Val(Mid(Glyear, 1, 4)) = 2009 Then
                            If Trim(rsITNO.Fields("utn").Value & "") <> "" Then
                                drowTPB.Item("UTN") = Trim(rsITNO.Fields("UTN").Value & "")
                            End If
                        End If
                        drowTPB.Item("EmployerOrDeductorOrCollecterName") = rsITNO.Fields("add1").Value & ""
                        If Val(Mid(Glyear, 1, 4)) < 2011 Then
                            ' Before 2011 the employer row gets its own id, which links it to the
                            ' address row added below.
                            drowTPB.Item("EmployerOrDeductorOrCollectDetl_Id") = Val(m_id_ade)
                        End If
                        drowTPB.Item("TDSonSalary_Id") = Val(m_id)
                        dtabTPB.Rows.Add(drowTPB)
                        If Val(Mid(Glyear, 1, 4)) < 2011 Then
                            drowTPBPin = dtabTPBPin.NewRow
                            drowTPBPin.Item("AddrDetail") = rsITNO.Fields("add2").Value & ""
                            drowTPBPin.Item("CityOrTownOrDistrict") = rsITNO.Fields("add3").Value & ""
                            ' A state code of 0 counts as an unknown state: the message is shown
                            ' and End stops the whole application, so no later rows or schedules
                            ' are produced.
                            If GetStateCode(rsITNO.Fields("add4").Value & "") <> 0 Then
                                drowTPBPin.Item("StateCode") = GetStateCode(rsITNO.Fields("add4").Value & "")
                            Else
                                MsgBox("Please fill the State of Employer in Form 16 Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            ' The pin code comes from fig_8870 and becomes 0 when it is blank.
                            drowTPBPin.Item("PinCode") = Val(rsITNO.Fields("fig_8870").Value & "")
                            drowTPBPin.Item("EmployerOrDeductorOrCollectDetl_Id") = Val(m_id_ade)
                            dtabTPBPin.Rows.Add(drowTPBPin)
                        End If
                        m_id = m_id + 1
                        m_id_ade = m_id_ade + 1
                    End If
                    rsITNO.MoveNext()
                Loop
            End If
        End If
        ' Closes whichever recordset is open last on every path that reaches the end.
        rsITNO.Close()
    End Sub
End Class

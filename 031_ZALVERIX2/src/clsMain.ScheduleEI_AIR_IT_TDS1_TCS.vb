' Fills the return-schedule tables of a DataSet passed in, using rows read for the current client
' (Glcode) over the shared connection con. The four-digit year at the start of GlYear decides
' which columns are filled. Each method opens a client-side static ADODB recordset, adds one
' header row to its schedule table with a fixed id and ZALVERIX2_Id 1, then adds detail rows tied
' to it by fixed or counting ids, and closes the recordset. Running totals TAXPay_2015,
' TDSONSAL_2015 and TCS_2016 are shared state. Only ScheduleIT_Details and ScheduleTDS1_Details
' reset theirs to zero here, while TCS_2016 is only added to. The DataSet must already hold every
' named table and column.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class clsMain


    ''' <summary>
    ''' Adds at most one ScheduleEI row, and only when the first ret_misc row for Glcode has a
    ''' nonzero total in Fig_5520. Each Val(x &amp; "") turns a Null or empty field into 0.
    ''' </summary>
    Public Sub ScheduleEI_Details(ByRef das As DataSet)
        Dim dtse As DataTable = New DataTable
        ' The new DataTable is discarded at once, so dtse refers to the DataSet's own table and
        ' rows added here land in das. The same pattern recurs in every method below.
        dtse = das.Tables("ScheduleEI")
        Dim rsOS As ADODB.Recordset
        Dim drow As DataRow
        rsOS = New ADODB.Recordset
        rsOS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side cursor makes RecordCount the real row count. Quotes in Glcode are doubled so
        ' the code stays a single literal.
        rsOS.Open("select * from ret_misc where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Guards MoveFirst. With no matching row, nothing is added and the recordset is still
        ' closed.
        If rsOS.RecordCount > 0 Then
            rsOS.MoveFirst()
            ' total Exempt Income
            If Val(rsOS.Fields("Fig_5520").Value & "") <> 0 Then
                drow = dtse.NewRow()
                drow("InterestInc") = Val(rsOS.Fields("Fig_5501").Value & "")
                drow("DividendInc") = Val(rsOS.Fields("Fig_5502").Value & "")
                drow("LTCGWhereSTTPaid") = Val(rsOS.Fields("Fig_5503").Value & "")
                ' Val(Mid(GlYear, 1, 4)) reads the year, so a GlYear starting with "2015" fills
                ' the agricultural receipt and expense columns. For "2014" these stay unset, and
                ' so does the firm/AOP share below, which needs a year before 2014.
                If Val(VB.Mid(GlYear, 1, 4)) >= 2015 Then
                    drow("GrossAgriRecpt") = Val(rsOS.Fields("num_10b_8").Value & "")
                    drow("ExpIncAgri") = Val(rsOS.Fields("num_10ba_8").Value & "")
                End If
                drow("NetAgriIncOrOthrIncRule7") = Val(rsOS.Fields("Fig_5505").Value & "")
                If Val(VB.Mid(GlYear, 1, 4)) < 2014 Then
                    drow("ShareOfProfitFirmAOP") = Val(rsOS.Fields("Fig_aop").Value & "")
                End If
                drow("Others") = Val(rsOS.Fields("Fig_5504").Value & "")
                drow("TotalExemptInc") = Val(rsOS.Fields("Fig_5520").Value & "")
                ' Every header row written in this file uses ZALVERIX2_Id 1.
                drow("ZALVERIX2_Id") = Val("1")
                dtse.Rows.Add(drow)

            End If

        End If
        rsOS.Close()
        rsOS = Nothing
    End Sub

    ''' <summary>
    ''' Always adds one ScheduleAIR row and one AIRInfo row, even when ret_air has no row for
    ''' Glcode.
    ''' </summary>
    Public Sub ScheduleAIR_Details(ByRef das As DataSet)
        Dim dtAIR As DataTable = New DataTable
        dtAIR = das.Tables("ScheduleAIR")

        Dim dtAIRinfo As DataTable
        dtAIRinfo = New DataTable
        dtAIRinfo = das.Tables("AIRInfo")

        Dim drowAIRinfo As DataRow

        Dim drowAIR As DataRow
        drowAIR = dtAIR.NewRow()
        drowAIR("ScheduleAIR_Id") = Val("51")
        drowAIR("ZALVERIX2_Id") = Val("1")
        dtAIR.Rows.Add(drowAIR)


        ' The eight codes start at 0, so the AIRInfo row is complete even without data.
        drowAIRinfo = dtAIRinfo.NewRow()
        drowAIRinfo("Code001") = Val("0")
        drowAIRinfo("Code002") = Val("0")
        drowAIRinfo("Code003") = Val("0")
        drowAIRinfo("Code004") = Val("0")
        drowAIRinfo("Code005") = Val("0")
        drowAIRinfo("Code006") = Val("0")
        drowAIRinfo("Code007") = Val("0")
        drowAIRinfo("Code008") = Val("0")

        Dim rsAIR As ADODB.Recordset
        rsAIR = New ADODB.Recordset
        rsAIR.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsAIR.Open("select * from ret_air where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsAIR.RecordCount > 0 Then
            rsAIR.MoveFirst()

            ' fig_001 to fig_008 map one-to-one onto Code001 to Code008, and only the first
            ' matching ret_air row is read.
            drowAIRinfo("Code001") = Val(rsAIR.Fields("fig_001").Value & "")
            drowAIRinfo("Code002") = Val(rsAIR.Fields("fig_002").Value & "")
            drowAIRinfo("Code003") = Val(rsAIR.Fields("fig_003").Value & "")
            drowAIRinfo("Code004") = Val(rsAIR.Fields("fig_004").Value & "")
            drowAIRinfo("Code005") = Val(rsAIR.Fields("fig_005").Value & "")
            drowAIRinfo("Code006") = Val(rsAIR.Fields("fig_006").Value & "")
            drowAIRinfo("Code007") = Val(rsAIR.Fields("fig_007").Value & "")
            drowAIRinfo("Code008") = Val(rsAIR.Fields("fig_008").Value & "")

        End If

        rsAIR.Close()
        rsAIR = Nothing
        ' Links the info row to the header through ScheduleAIR_Id 51. The values were already
        ' copied, so adding the row after Close is fine.
        drowAIRinfo("ScheduleAIR_Id") = Val("51")
        dtAIRinfo.Rows.Add(drowAIRinfo)

    End Sub


    ''' <summary>
    ''' Zeroes TAXPay_2015 first. For 2011 and later the work goes to ScheduleIT_Details1. Older
    ''' years use the branch below, which also writes a bank-name row for each payment.
    ''' </summary>
    Public Sub ScheduleIT_Details(ByRef das As DataSet)
        TAXPay_2015 = 0
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            ScheduleIT_Details1(das)
        Else
            Dim dtIT As DataTable
            dtIT = New DataTable
            dtIT = das.Tables("ScheduleIT")

            Dim dtIT1 As DataTable
            dtIT1 = New DataTable
            dtIT1 = das.Tables("TaxPayment")

            Dim dtNBB As DataTable
            dtNBB = New DataTable
            dtNBB = das.Tables("NameOfBankAndBranch")

            Dim rslt As ADODB.Recordset
            Dim drow As DataRow
            rslt = New ADODB.Recordset
            rslt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim srrno As Double
            srrno = 53
            ' Only advance-tax and self-assessment-tax rows are read, ordered by srno so the
            ' payment ids follow that order.
            rslt.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rslt.RecordCount > 0 Then
                rslt.MoveFirst()

                ' Whether anything is written depends only on the first row in srno order. If that
                ' row has no BSR code, later rows are not examined.
                If (rslt.Fields("BSR_bank").Value & "") <> "" Then
                    drow = dtIT.NewRow()
                    drow("ScheduleIT_Id") = Val("52")
                    drow("ZALVERIX2_Id") = Val("1")
                    dtIT.Rows.Add(drow)
                    Dim dr1 As DataRow

                    Do While Not rslt.EOF
                        ' A row without a BSR code is skipped and uses up no id.
                        If (rslt.Fields("BSR_bank").Value & "") <> "" Then
                            dr1 = dtIT1.NewRow()
                            dr1("BSRCode") = rslt.Fields("BSR_bank").Value & ""
                            dr1("DateDep") = MdaDate(rslt.Fields("date_dep").Value & "")
                            dr1("SrlNoOfChaln") = rslt.Fields("sno_chal").Value & ""
                            dr1("Amt") = Val(rslt.Fields("bank_amt").Value & "")
                            TAXPay_2015 = TAXPay_2015 + Val(rslt.Fields("bank_amt").Value & "")
                            ' Ids start at 53 and rise by one per written row, so three rows with
                            ' codes get 53, 54 and 55. The bank-name row reuses the same id to
                            ' pair with its payment.
                            dr1("TaxPayment_Id") = Val(srrno)
                            dr1("ScheduleIT_Id") = Val("52")
                            dtIT1.Rows.Add(dr1)

                            Dim dtrw4 As DataRow
                            dtrw4 = dtNBB.NewRow()
                            ' Only the first 25 characters of the bank name are kept.
                            dtrw4("NameOfBank") = Mid((rslt.Fields("name_bank").Value & ""), 1, 25)
                            dtrw4("TaxPayment_Id") = Val(srrno)
                            dtNBB.Rows.Add(dtrw4)
                            srrno = srrno + 1
                        End If
                        rslt.MoveNext()

                    Loop


                End If
            End If
            rslt.Close()
            rslt = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same query and same first-row rule as the older branch. It writes TaxPayment rows without
    ''' TaxPayment_Id and writes no bank-name rows.
    ''' </summary>
    Public Sub ScheduleIT_Details1(ByRef das As DataSet)
        Dim dtIT As DataTable
        dtIT = New DataTable
        dtIT = das.Tables("ScheduleIT")

        Dim drow As DataRow
        Dim srrno As Double

        Dim dtIT1 As DataTable
        dtIT1 = New DataTable
        dtIT1 = das.Tables("TaxPayment")

        Dim rslt As ADODB.Recordset
        rslt = New ADODB.Recordset
        rslt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        srrno = 53
        rslt.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rslt.RecordCount > 0 Then
            rslt.MoveFirst()

            If (rslt.Fields("BSR_bank").Value & "") <> "" Then
                drow = dtIT.NewRow()
                drow("ScheduleIT_Id") = Val("52")
                drow("ZALVERIX2_Id") = Val("1")
                dtIT.Rows.Add(drow)
                Dim dr1 As DataRow
                Do While Not rslt.EOF
                    If (rslt.Fields("BSR_bank").Value & "") <> "" Then

                        dr1 = dtIT1.NewRow()
                        dr1("BSRCode") = rslt.Fields("BSR_bank").Value & ""
                        dr1("DateDep") = MdaDate(rslt.Fields("date_dep").Value & "")
                        dr1("SrlNoOfChaln") = rslt.Fields("sno_chal").Value & ""
                        dr1("Amt") = Val(rslt.Fields("bank_amt").Value & "")
                        ' Adds to TAXPay_2015 without zeroing it. ScheduleIT_Details zeroes it
                        ' before calling here.
                        TAXPay_2015 = TAXPay_2015 + Val(rslt.Fields("bank_amt").Value & "")
                        dr1("ScheduleIT_Id") = Val("52")
                        dtIT1.Rows.Add(dr1)
                        srrno = srrno + 1

                    End If
                    rslt.MoveNext()

                Loop


            End If
        End If
        rslt.Close()
        rslt = Nothing
    End Sub


    ''' <summary>
    ''' Zeroes TDSONSAL_2015, then writes salary-TDS rows from ret_taxded, each with an employer row
    ''' and, before 2011, an address row.
    ''' </summary>
    Public Sub ScheduleTDS1_Details(ByRef das As DataSet)
        TDSONSAL_2015 = 0
        Dim drow As DataRow
        Dim sno As Double
        Dim drng As Double


        Dim dttds1 As DataTable
        dttds1 = New DataTable
        dttds1 = das.Tables("ScheduleTDS1")


        Dim empfor16 As DataRow


        Dim dtIT1 As DataTable
        dtIT1 = New DataTable
        dtIT1 = das.Tables("TDSonSalary")

        Dim dtNBB1 As DataTable
        dtNBB1 = New DataTable
        dtNBB1 = das.Tables("EmployerOrDeductorOrCollectDetl")

        Dim drowa As DataRow

        Dim dtNBB2 As DataTable
        dtNBB2 = New DataTable
        dtNBB2 = das.Tables("AddressDetail")

        Dim rslt As ADODB.Recordset
        rslt = New ADODB.Recordset
        rslt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        sno = 55
        drng = 56
        ' This first query only checks whether any row has fig_11. If one does, the recordset is
        ' reopened as a one-row sum of fig_11 named TOT.
        rslt.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (fig_11 is not null)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rslt.RecordCount > 0 Then
            rslt.Close()
            rslt.Open("select sum(val(fig_11)) as [TOT] from ret_taxded where (fig_11 is not null) and code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        ' If no fig_11 row existed, the first recordset is still open with zero rows, so this test
        ' fails and the method only closes it.
        If rslt.RecordCount > 0 Then


            ' Continues when the fig_11 total is nonzero, or for any year from 2015. A total of 0
            ' in 2014 writes nothing.
            If Val(rslt.Fields("tot").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2015 Then
                rslt.Close()
                ' Reopens on rows with fig_5. If there are none, the method leaves before any
                ' header row is added, and TDSONSAL_2015 stays 0.
                rslt.Open("select * from ret_taxded where code = '" & Replace(Trim(Glcode), "'", "''") & "' and fig_5 is not null", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rslt.RecordCount = 0 Then
                    rslt.Close()
                    Exit Sub
                End If
                drow = dttds1.NewRow()
                drow("ScheduleTDS1_Id") = Val("54")
                drow("ZALVERIX2_Id") = Val("1")
                dttds1.Rows.Add(drow)

                rslt.MoveFirst()

                Do While Not rslt.EOF
                    ' Before 2015 a row needs a nonzero fig_11. From 2015 every fig_5 row is
                    ' written.
                    If (Val(rslt.Fields("fig_11").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2015) Then


                        drowa = dtIT1.NewRow()
                        drowa("IncChrgSal") = Val(rslt.Fields("fig_5").Value & "")
                        ' The Chapter VI-A deduction, tax payable and refund columns are filled
                        ' only before 2011.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            drowa("DeductUnderChapVIA") = Val(rslt.Fields("fig_7").Value & "")
                            drowa("TaxPayIncluSurchEdnCes") = Val(rslt.Fields("fig_9").Value & "")
                            drowa("TaxPayRefund") = Val(rslt.Fields("fig_12").Value & "")
                        End If
                        drowa("TotalTDSSal") = Val(rslt.Fields("fig_11").Value & "")
                        TDSONSAL_2015 = TDSONSAL_2015 + Val(rslt.Fields("fig_11").Value & "")
                        ' sno starts at 55 and drng at 56, and both step once per written row. The
                        ' second written row therefore gets TDSonSalary_Id 56 and detail id 57.
                        drowa("TDSonSalary_Id") = Val(sno)
                        drowa("ScheduleTDS1_Id") = Val("54")
                        dtIT1.Rows.Add(drowa)


                        empfor16 = dtNBB1.NewRow()
                        empfor16("TAN") = Trim((rslt.Fields("fig_4").Value & ""))
                        ' UTN is written only for 2009, and only when it is non-blank.
                        If Val(Mid(GlYear, 1, 4)) = 2009 Then
                            If (Trim(rslt.Fields("utn").Value & "") <> "") Then
                                empfor16("UTN") = Trim((rslt.Fields("UTN").Value & ""))
                            End If
                        End If


                        empfor16("EmployerOrDeductorOrCollecterName") = rslt.Fields("add1").Value & ""
                        ' The detail id is set only before 2011, the same years in which the
                        ' address row that references it is written.
                        If Val(Mid(GlYear, 1, 4)) < 2011 Then
                            empfor16("EmployerOrDeductorOrCollectDetl_Id") = Val(drng)
                        End If
                        empfor16("TDSonSalary_Id") = Val(sno)
                        dtNBB1.Rows.Add(empfor16)

                        If Val(Mid(GlYear, 1, 4)) < 2011 Then

                            Dim dtrw4 As DataRow
                            dtrw4 = dtNBB2.NewRow()
                            dtrw4("AddrDetail") = rslt.Fields("add2").Value & ""
                            dtrw4("CityOrTownOrDistrict") = rslt.Fields("add3").Value & ""

                            ' A state that GetStateCode maps to 0 shows a message, and End then
                            ' stops the whole application. No later schedule is built.
                            If GetStateCode(rslt.Fields("add4").Value & "") <> 0 Then
                                dtrw4("StateCode") = GetStateCode(rslt.Fields("add4").Value & "")
                            Else
                                MsgBox("Please fill the State of Employer in Form 16 Details Section correctly...", MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1")
                                End
                            End If
                            ' Val takes the leading digits of fig_8870, so an empty pin code
                            ' becomes 0.
                            dtrw4("PinCode") = Val(rslt.Fields("fig_8870").Value & "")
                            dtrw4("EmployerOrDeductorOrCollectDetl_Id") = Val(drng)
                            dtNBB2.Rows.Add(dtrw4)
                        End If
                        sno = sno + 1
                        drng = drng + 1
                    End If

                    rslt.MoveNext()

                Loop

            End If
        End If
        rslt.Close()

    End Sub


    ''' <summary>
    ''' Writes TCS rows from ret_taxes TCS entries, each paired with a collector row. Ids start at
    ''' 58.
    ''' </summary>
    Public Sub ScheduleTCS_Details(ByRef das As DataSet)
        Dim drow As DataRow
        Dim sno As Double
        Dim drng As Double
        drng = 58
        sno = 59
        Dim dttcs As DataTable
        dttcs = New DataTable
        dttcs = das.Tables("ScheduleTCS")
        Dim drowa As DataRow
        Dim dtTCS1 As DataTable
        dtTCS1 = New DataTable
        dtTCS1 = das.Tables("TCS")
        Dim dtNBB2 As DataTable
        dtNBB2 = New DataTable
        ' This is the same collector table that ScheduleTDS1_Details fills. TCS rows link to it
        ' through TCS_Id instead of TDSonSalary_Id.
        dtNBB2 = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim rslt As ADODB.Recordset
        rslt = New ADODB.Recordset
        rslt.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The SQL filter drops only amounts stored as the text '0'. Values such as '0.00' or
        ' blanks still arrive here.
        rslt.Open("select * from ret_taxes where bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rslt.RecordCount > 0 Then

            rslt.MoveFirst()

            ' Skips leading rows whose amount evaluates to 0. The header is added only if some row
            ' has a nonzero amount.
            While rslt.EOF = False AndAlso Val(rslt.Fields("bank_amt").Value & "") = 0
                rslt.MoveNext()
            End While
            If rslt.EOF = False Then

                drow = dttcs.NewRow()

                drow("ScheduleTCS_Id") = Val("57")
                drow("ZALVERIX2_Id") = Val("1")

                dttcs.Rows.Add(drow)
                Do While Not rslt.EOF
                    ' Zero-valued rows further on are skipped the same way and do not advance
                    ' drng.
                    If Val(rslt.Fields("bank_amt").Value & "") <> 0 Then

                        drowa = dtTCS1.NewRow()
                        drowa("TotalTCS") = Val(rslt.Fields("bank_amt").Value & "")
                        drowa("AmtTCSClaimedThisYear") = Val(rslt.Fields("last_amt").Value & "")
                        ' TCS_2016 sums last_amt, the amount claimed this year, not the total
                        ' bank_amt. It is never reset here.
                        TCS_2016 = TCS_2016 + Val(rslt.Fields("last_amt").Value & "")
                        drowa("TCS_Id") = Val(drng)
                        drowa("ScheduleTCS_Id") = Val("57")
                        dtTCS1.Rows.Add(drowa)
                        Dim dtrw4 As DataRow
                        dtrw4 = dtNBB2.NewRow()
                        ' The TAN is assigned as it is, without the & "" conversion used
                        ' elsewhere, so a Null TAN reaches the row as a null value.
                        dtrw4("TAN") = rslt.Fields("tan").Value
                        dtrw4("EmployerOrDeductorOrCollecterName") = rslt.Fields("name_bank").Value & ""
                        dtrw4("TCS_Id") = Val(drng)
                        dtNBB2.Rows.Add(dtrw4)
                        drng = drng + 1
                        sno = sno + 1

                    End If
                    rslt.MoveNext()

                Loop
            End If
        End If
        rslt.Close()
        rslt = Nothing

    End Sub

End Class

' Turns database rows for the current Glcode into tables of a caller-supplied DataSet and computes
' two running income totals, reading through the shared connection con. Every routine reuses one
' Recordset, closing it before each new Open, and sets a client-side cursor so RecordCount gives
' the real number of rows fetched. Numeric fields are read as Val(field & ""), so a null or blank
' field counts as 0 and trailing text is ignored. The schedule routines add a header row with a
' fixed id and tie child rows to it through that id. Two of them reset and then accumulate the
' class-level totals TAXPay_2015 and TDSOTHSAL_2015, which stay set for code that runs afterwards.
Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' Writes at most one ScheduleMATC row, taken from the first ret_mat row for Glcode, and one
    ''' UtilMATCredAvl row for each efile row of type MATC. Both tables must already exist in das
    ''' under these names.
    ''' </summary>
    Public Sub ScheduleMATC_Details_2012(ByRef das As DataSet)  ''2011-12 Start
        Dim rsQ As ADODB.Recordset
        Dim dtScheduleMATC As New DataTable
        dtScheduleMATC = das.Tables("ScheduleMATC")
        Dim newRow As DataRow
        Dim dtDetails As New DataTable
        dtDetails = das.Tables("UtilMATCredAvl")
        Dim newRow2 As DataRow

        rsQ = New ADODB.Recordset
        rsQ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code stays one SQL string literal; the same
        ' quoting is used in every query below.
        rsQ.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ.RecordCount > 0 Then
            rsQ.MoveFirst()
            newRow = dtScheduleMATC.NewRow
            newRow("TaxUs115JBCurrAssYr") = Val(rsQ.Fields("Fig_matc_4").Value & "")
            newRow("TaxOthProvCurrAssYr") = Val(rsQ.Fields("Fig_matc_5").Value & "")
            ' The credit amount is fig_matc_5 minus fig_matc_4, floored at zero. For example, 500
            ' and 300 give 200, while 500 and 600 give 0.
            If (Val(rsQ.Fields("Fig_matc_5").Value & "") - Val(rsQ.Fields("Fig_matc_4").Value & "")) > 0 Then
                newRow("AmtOfTaxWithCred") = (Val(rsQ.Fields("Fig_matc_5").Value & "") - Val(rsQ.Fields("Fig_matc_4").Value & ""))
            Else
                newRow("AmtOfTaxWithCred") = 0
            End If
            newRow("AmtTaxCredUs115JAA") = Val(rsQ.Fields("Fig_matc_7").Value & "")
            ' The carried-forward MAT liability is the sum of fig_matc_8 and fig_matc_9. For
            ' example, 40 and 60 give 100.
            newRow("AmtMATLiabAllAssYrAvailSubseqYr") = Val(rsQ.Fields("Fig_matc_8").Value & "") + Val(rsQ.Fields("Fig_matc_9").Value & "")
            ' The id "1" is what the detail rows below use in ScheduleMATC_ID to point back to
            ' this header.
            newRow("ScheduleMATC_ID") = "1"
            newRow("ZALVERIX7_Id") = Val("1")
            dtScheduleMATC.Rows.Add(newRow)
        End If
        rsQ.Close()

        ' Detail rows are added even when no ret_mat row was found. In that case their
        ' ScheduleMATC_ID of "1" has no matching header row. Rows come in num1 order.
        rsQ.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' order by num1 ASC", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ.RecordCount > 0 Then
            rsQ.MoveFirst()
            Do While rsQ.EOF = False
                newRow2 = dtDetails.NewRow()
                newRow2("AssYr") = rsQ.Fields("Txt1").Value & ""
                newRow2("MATCredBF") = Val(rsQ.Fields("num2").Value & "")
                newRow2("MATCredUtilCurrYr") = Val(rsQ.Fields("num3").Value & "")
                ' The carried-forward balance comes from the text column txt3, so Val turns text
                ' such as "250" into 250 and blank text into 0.
                newRow2("BalMATCredCF") = Val(rsQ.Fields("txt3").Value & "")
                newRow2("ScheduleMATC_ID") = "1"
                dtDetails.Rows.Add(newRow2)
                rsQ.MoveNext()
            Loop
        End If
        rsQ.Close()
        rsQ = Nothing
    End Sub  ''2011-12 End

    ''' <summary>
    ''' Builds an intermediate income total from efile and zalverix_1 rows for the current Glcode. The
    ''' order of the steps matters because the zalverix_1 step either negates the running amount or
    ''' subtracts it.
    ''' </summary>
    Public Function Y_2017_Tot1(ByVal Fig3i As Double) As Double
        Dim rsQ1 As Recordset = Nothing
        Y_2017_Tot1 = 0
        rsQ1 = New Recordset
        rsQ1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Y_2017_Tot1 = 0
        rsQ1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            rsQ1.MoveFirst()
            Y_2017_Tot1 = Val(rsQ1.Fields("num2").Value & "")
        End If
        rsQ1.Close()
        ' From 2019 onward, an existing D_CONTR row replaces the T_F_1 num2 start with its txt2.
        ' The next step then adds txt1 and txt2 again. For example, with txt1 20 and txt2 30, the
        ' running amount is 30 and then becomes 80.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            rsQ1.Open("select txt2 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsQ1.RecordCount > 0 Then
                Y_2017_Tot1 = Val(rsQ1.Fields("txt2").Value & "")
            End If
            rsQ1.Close()
        End If

        rsQ1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            rsQ1.MoveFirst()
            Y_2017_Tot1 = Y_2017_Tot1 + Val(rsQ1.Fields("txt1").Value & "") + Val(rsQ1.Fields("txt2").Value & "")
        End If
        rsQ1.Close()
        rsQ1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            rsQ1.MoveFirst()
            ' The head total is ignored only when GLSec12 is False and the year is before 2018. In
            ' that case the running amount is negated instead. With no zalverix_1 row, the amount keeps
            ' its sign and txt1 and txt2 end up added twice.
            If GLSec12 = False And Val(Mid(GlYear, 1, 4)) < 2018 Then
                Y_2017_Tot1 = -Y_2017_Tot1
            Else
                Y_2017_Tot1 = Val(rsQ1.Fields("fig_tot_heads").Value & "") - Y_2017_Tot1
            End If
        End If
        rsQ1.Close()
        ' Net effect of the two D_CONTR reads: with one D_CONTR row and an zalverix_1 row, txt1 and
        ' txt2 cancel out, leaving fig_tot_heads minus the starting amount minus txt3 and txt4.
        ' Example: start 100, txt1 20, txt2 30, txt3 5, txt4 5, heads 1000 gives 1000 - 150 + 50 -
        ' 10 = 890.
        rsQ1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            rsQ1.MoveFirst()
            Y_2017_Tot1 = Y_2017_Tot1 + Val(rsQ1.Fields("txt1").Value & "") + Val(rsQ1.Fields("txt2").Value & "") - Val(rsQ1.Fields("txt3").Value & "") - Val(rsQ1.Fields("txt4").Value & "")
        End If
        rsQ1.Close()
        ' The running amount is reduced by the sum of five T_F_1 fields. No MoveFirst is needed,
        ' because a freshly opened recordset already sits on its first row.
        rsQ1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            Y_2017_Tot1 = Y_2017_Tot1 - (Val(rsQ1.Fields("txt1").Value & "") + Val(rsQ1.Fields("txt2").Value & "") + Val(rsQ1.Fields("txt3").Value & "") + Val(rsQ1.Fields("num1").Value & "") + Val(rsQ1.Fields("num3").Value & ""))
        End If
        rsQ1.Close()
        rsQ1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            Y_2017_Tot1 = Y_2017_Tot1 + Val(rsQ1.Fields("num1").Value & "") + Val(rsQ1.Fields("num2").Value & "") + Val(rsQ1.Fields("num3").Value & "")
        End If
        rsQ1.Close()
        ' Only txt1 of the T_F_3 row is added here, and only when such a row exists.
        rsQ1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            Y_2017_Tot1 = Y_2017_Tot1 + Val(rsQ1.Fields("txt1").Value & "")
        End If
        rsQ1.Close()
        rsQ1.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SEC(11)4'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            ' Fig3i is added only when a SEC(11)4 row exists, and that row's txt1 is subtracted
            ' only when it is positive. For example, with 890, Fig3i 60 and txt1 40 the result is
            ' 910; with txt1 -10 it is 950.
            Y_2017_Tot1 = (Y_2017_Tot1 + Fig3i) - IIf(Val(rsQ1.Fields("txt1").Value & "") > 0, Val(rsQ1.Fields("txt1").Value & ""), 0)
        End If
        rsQ1.Close()
        Return Y_2017_Tot1
    End Function

    ''' <summary>
    ''' Nets the T_F_2 sum against the T_F_1 sum, starting from zero; Fig3i plays no part. For
    ''' example, T_F_1 fields summing to 40 and T_F_2 fields summing to 25 give -15. It returns 0
    ''' when neither row exists.
    ''' </summary>
    Public Function Y_2017_Tot2(ByVal Fig3i As Double) As Double
        Dim rsQ1 As Recordset = Nothing
        Y_2017_Tot2 = 0
        rsQ1 = New Recordset
        rsQ1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Y_2017_Tot2 = 0
        rsQ1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            Y_2017_Tot2 = Y_2017_Tot2 - (Val(rsQ1.Fields("txt1").Value & "") + Val(rsQ1.Fields("txt2").Value & "") + Val(rsQ1.Fields("txt3").Value & "") + Val(rsQ1.Fields("num1").Value & "") + Val(rsQ1.Fields("num3").Value & ""))
        End If
        rsQ1.Close()
        rsQ1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ1.RecordCount > 0 Then
            Y_2017_Tot2 = Y_2017_Tot2 + Val(rsQ1.Fields("num1").Value & "") + Val(rsQ1.Fields("num2").Value & "") + Val(rsQ1.Fields("num3").Value & "")
        End If
        rsQ1.Close()
        Return Y_2017_Tot2
    End Function

    Public Sub ScheduleIT_Details(ByRef das As DataSet)
        ' The total is reset on every call, so afterwards it holds only the bank_amt of the
        ' payment rows written by this call.
        TAXPay_2015 = 0
        Dim dtScheduleIT As New DataTable
        dtScheduleIT = das.Tables("ScheduleIT")
        Dim newRow As DataRow
        Dim dtTaxPayment As New DataTable
        dtTaxPayment = das.Tables("TaxPayment")
        Dim newRow2 As DataRow
        Dim dtNameOfBank As New DataTable
        dtNameOfBank = das.Tables("NameOfBankAndBranch")
        Dim newRow3 As DataRow
        Dim rsQ As ADODB.Recordset
        rsQ = New ADODB.Recordset
        rsQ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim I As Double = 53
        ' Advance-tax and self-assessment-tax rows are read in srno order, which sets the order of
        ' the TaxPayment rows.
        rsQ.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsQ.RecordCount > 0 Then
            rsQ.MoveFirst()
            ' The ScheduleIT header is added only if at least one row has a BSR code. If none has,
            ' no payment rows are written.
            Dim hasBsr As Boolean = False
            ' A first pass over every row decides whether the header is needed, so the header is
            ' added only once and before its children.
            Do While rsQ.EOF = False
                If (rsQ.Fields("BSR_bank").Value & "") <> "" Then hasBsr = True
                rsQ.MoveNext()
            Loop
            ' This rewind is required, because the scan above leaves the recordset at EOF and the
            ' write loop would otherwise add nothing.
            rsQ.MoveFirst()
            If hasBsr Then
                newRow = dtScheduleIT.NewRow
                ' The id 52 is copied into each TaxPayment row as ScheduleIT_Id to link it to this
                ' header.
                newRow("ScheduleIT_Id") = Val("52")
                newRow("ZALVERIX7_Id") = Val("1")
                dtScheduleIT.Rows.Add(newRow)
                Do While rsQ.EOF = False
                    ' Rows with a blank BSR_bank are skipped even after the header exists. They
                    ' add nothing to TAXPay_2015.
                    If (rsQ.Fields("BSR_bank").Value & "") <> "" Then
                        newRow2 = dtTaxPayment.NewRow
                        newRow2("BSRCode") = (rsQ.Fields("BSR_bank").Value & "")
                        newRow2("DateDep") = MdaDate(rsQ.Fields("date_dep").Value & "")
                        newRow2("SrlNoOfChaln") = (rsQ.Fields("sno_chal").Value & "")
                        newRow2("Amt") = Val(rsQ.Fields("bank_amt").Value & "")
                        '2017-18
                        TAXPay_2015 = TAXPay_2015 + Val(rsQ.Fields("bank_amt").Value & "")
                        '2017-18
                        newRow2("ScheduleIT_Id") = Val("52")
                        dtTaxPayment.Rows.Add(newRow2)
                        I = I + 1
                    End If
                    rsQ.MoveNext()
                Loop
            End If
        End If
        rsQ.Close()
        rsQ = Nothing

    End Sub

    Public Sub ScheduleTDS2_Details(ByRef das As DataSet)
        ' The total is reset per call and then sums last_amt, the claimed amount, over every TDS
        ' row written.
        TDSOTHSAL_2015 = 0
        Dim dtScheduleTDS2 As New DataTable
        dtScheduleTDS2 = das.Tables("ScheduleTDS2")
        Dim newRow As DataRow
        Dim dtTdso_others As New DataTable
        dtTdso_others = das.Tables("TDSonOthThanSal")
        Dim newRowTdso_others As DataRow
        Dim dtEmployer As New DataTable
        dtEmployer = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim newRowEmployer As DataRow
        Dim dtAddress As New DataTable
        dtAddress = das.Tables("AddressDetail")
        Dim newRowAddress As DataRow
        Dim dtTaxDeductCreditDtls As New DataTable
        dtTaxDeductCreditDtls = das.Tables("TaxDeductCreditDtls")
        Dim newRowTaxDeductCreditDtls As DataRow

        ' B starts at 58 and is the TDSonOthThanSal_Id shared by each written row's detail, credit
        ' and deductor rows.
        Dim B As Double = 58
        Dim C As Double = 59
        Dim rsQ As Recordset = Nothing
        rsQ = New Recordset
        rsQ.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' From 2014 onward, rows for 'Sale of Property' are excluded and rows are kept when either
        ' bank_amt or circle is nonzero. Earlier years filter only on bank_amt compared as text
        ' with '0'.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            rsQ.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '') <>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rsQ.Open("select * from ret_taxes where bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End If

        If rsQ.RecordCount > 0 Then
            rsQ.MoveFirst()
            ' Leading TDS rows with zero bank_amt and circle are passed over; the header is added
            ' only if some row remains.
            While rsQ.EOF = False AndAlso Val(rsQ.Fields("bank_amt").Value & "") = 0 AndAlso Val(rsQ.Fields("circle").Value & "") = 0
                rsQ.MoveNext()
            End While
            If rsQ.EOF = False Then
                newRow = dtScheduleTDS2.NewRow
                newRow("ScheduleTDS2_Id") = Val("57")
                newRow("ZALVERIX7_Id") = Val("1")
                dtScheduleTDS2.Rows.Add(newRow)
                Do While rsQ.EOF = False
                    ' The same nonzero test is applied to every row, not just leading ones. Rows
                    ' that pass the text comparison in the query but evaluate to zero are dropped
                    ' here.
                    If (Val(rsQ.Fields("bank_amt").Value & "") <> 0) Or (Val(rsQ.Fields("circle").Value & "") <> 0) Then
                        newRowTdso_others = dtTdso_others.NewRow
                        ' The columns filled depend on the year. Before 2014 only the totals are
                        ' set. From 2014 to 2017 the brought-forward amount, the totals and the
                        ' carried-forward amount are set. From 2018 the totals are left out of
                        ' this row and go to TaxDeductCreditDtls instead.
                        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                            newRowTdso_others("BroughtFwdTDSAmt") = Val(rsQ.Fields("circle").Value & "")
                        End If
                        If Val(Mid(GlYear, 1, 4)) < 2014 Then
                            newRowTdso_others("TotTDSOnAmtPaid") = Val(rsQ.Fields("bank_amt").Value & "")
                            newRowTdso_others("ClaimOutOfTotTDSOnAmtPaid") = Val(rsQ.Fields("last_amt").Value & "")
                        Else
                            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                                newRowTdso_others("TotTDSOnAmtPaid") = Val(rsQ.Fields("bank_amt").Value & "")
                                newRowTdso_others("ClaimOutOfTotTDSOnAmtPaid") = Val(rsQ.Fields("last_amt").Value & "")
                            End If
                            ' The carried-forward amount is circle plus bank_amt minus last_amt.
                            ' For example, 100 brought forward, 500 deducted and 450 claimed give
                            ' 150.
                            newRowTdso_others("AmtCarriedFwd") = (Val(rsQ.Fields("circle").Value & "") + Val(rsQ.Fields("bank_amt").Value & "")) - Val(rsQ.Fields("last_amt").Value & "")
                        End If

                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rsQ.Fields("last_amt").Value & "")

                        newRowTdso_others("TDSonOthThanSal_Id") = Val(B)
                        newRowTdso_others("ScheduleTDS2_Id") = Val("57")
                        '2018-19
                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            newRowTdso_others("TDSCreditName") = "S"
                        End If
                        '2018-19
                        dtTdso_others.Rows.Add(newRowTdso_others)


                        '2018-19
                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            ' Each credit detail row uses the same B id as its TDSonOthThanSal
                            ' row, which is how the two are joined.
                            newRowTaxDeductCreditDtls = dtTaxDeductCreditDtls.NewRow
                            newRowTaxDeductCreditDtls("TDSonOthThanSal_Id") = Val(B)
                            newRowTaxDeductCreditDtls("TaxDeductedOwnHands") = Val(rsQ.Fields("bank_amt").Value & "")
                            newRowTaxDeductCreditDtls("TaxClaimedOwnHands") = Val(rsQ.Fields("last_amt").Value & "")
                            dtTaxDeductCreditDtls.Rows.Add(newRowTaxDeductCreditDtls)
                        End If
                        '2018-19

                        newRowEmployer = dtEmployer.NewRow
                        ' The deductor row takes its TAN, name, certificate number and year from
                        ' the same ret_taxes row and shares its B id.
                        newRowEmployer("TAN") = (rsQ.Fields("tan").Value)
                        newRowEmployer("EmployerOrDeductorOrCollecterName") = (rsQ.Fields("name_bank").Value & "")
                        newRowEmployer("TDSonOthThanSal_Id") = Val(B)
                        newRowEmployer("TDSCertificateNumber") = (rsQ.Fields("UTN").Value & "")
                        newRowEmployer("TDSFinYr") = (rsQ.Fields("year").Value & "")
                        dtEmployer.Rows.Add(newRowEmployer)

                        ' B advances only after a row is written, so skipped rows leave no gaps in
                        ' the ids.
                        B = B + 1
                        C = C + 1
                    End If
                    rsQ.MoveNext()
                Loop
            End If
        End If
        rsQ.Close()
        rsQ = Nothing
    End Sub

End Class

' Fills tables of a caller-supplied DataSet with return schedule rows read through ADODB
' recordsets on the shared connection con, filtered by the current Glcode, and computes running
' totals from the efile table. Each schedule routine adds a parent row with a fixed id and child
' rows linked to it by that id, so the named DataSet tables must already exist with matching
' columns. ScheduleIT_Details and ScheduleTDS2_Details reset and then accumulate the shared totals
' TAXPay_2015 and TDSOTHSAL_2015. Year branches read the first four characters of GlYear as a
' number. Every recordset uses a client-side cursor, which lets RecordCount be tested before any
' field is read.
Partial Public Class clsMain
    ''' <summary>
    ''' Adds at most one ScheduleMATC row from ret_mat and one UtilMATCredAvl row per efile MATC
    ''' record, all linked by ScheduleMATC_ID "1". Fields are read as Val(field &amp; ""), so a null
    ''' or non-numeric value becomes 0 instead of raising an error.
    ''' </summary>
    Public Sub ScheduleMATC_Details_2012(ByRef das As DataSet)
        Dim dt As New DataTable
        dt = das.Tables("ScheduleMATC")
        Dim drow As DataRow
        Dim dt1 As New DataTable
        dt1 = das.Tables("UtilMATCredAvl")
        Dim drow1 As DataRow
        Dim rs01 As ADODB.Recordset
        rs01 = New ADODB.Recordset
        rs01.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs01.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            drow = dt.NewRow()
            drow("TaxUs115JBCurrAssYr") = Val(rs01!fig_matc_4.Value & "")
            drow("TaxOthProvCurrAssYr") = Val(rs01!fig_matc_5.Value & "")
            ' Tax with credit is the excess of figure 5 over figure 4, floored at zero: 900 and
            ' 600 give 300, while 600 and 900 give 0.
            If Val(rs01!fig_matc_5.Value & "") - Val(rs01!fig_matc_4.Value & "") > 0 Then
                drow("AmtOfTaxWithCred") = Val(rs01!fig_matc_5.Value & "") - Val(rs01!fig_matc_4.Value & "")
            Else
                drow("AmtOfTaxWithCred") = 0
            End If
            drow("AmtTaxCredUs115JAA") = Val(rs01!fig_matc_7.Value & "")
            ' The liability available for later years is the sum of figures 8 and 9, for example
            ' 400 + 250 = 650.
            drow("AmtMATLiabAllAssYrAvailSubseqYr") = Val(rs01!fig_matc_8.Value & "") + Val(rs01!fig_matc_9.Value & "")
            drow("ScheduleMATC_ID") = "1"
            drow("ZALVERIX7_Id") = Val("1")
            dt.Rows.Add(drow)
        End If
        rs01.Close()
        ' Sorting by num1 ascending fixes the order in which the credit rows land in the
        ' UtilMATCredAvl table.
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'MATC' order by num1 ASC", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ' A new row is created after each Add because one DataRow can be added to a table only
            ' once; the row created after the final record is never added.
            drow1 = dt1.NewRow()
            Do While rs01.EOF <> True
                drow1("AssYr") = rs01!Txt1.Value & ""
                drow1("MATCredBF") = Val(rs01!Num2.Value & "")
                drow1("MATCredUtilCurrYr") = Val(rs01!Num3.Value & "")
                ' BalMATCredCF comes from the text column Txt3 through Val, so text that does not
                ' begin with a number yields 0.
                drow1("BalMATCredCF") = Val(rs01!Txt3.Value & "")
                drow1("ScheduleMATC_ID") = "1"
                dt1.Rows.Add(drow1)
                rs01.MoveNext()
                drow1 = dt1.NewRow()
            Loop
        End If
        rs01.Close()
        rs01 = Nothing
    End Sub
    ''' <summary>
    ''' Builds a total by reusing one recordset for a chain of queries on efile and zalverix_1. Each
    ''' step changes the running value only when its query returns a row. Fig3i enters only in the
    ''' last step, and only when a SEC(11)4 record exists.
    ''' </summary>
    Public Function ComputeEfileTotal1(ByVal Fig3i As Double) As Double
        ComputeEfileTotal1 = 0
        Dim rs01 As ADODB.Recordset
        rs01 = New ADODB.Recordset
        rs01.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ComputeEfileTotal1 = 0
        ' The starting value is num2 of the first T_F_1 record, or 0 if there is none.
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ComputeEfileTotal1 = Val(rs01!num2.Value & "")
        End If
        rs01.Close()
        ' From 2019, Txt2 of the D_CONTR record replaces the T_F_1 starting value instead of being
        ' added to it.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            rs01.Open("select txt2 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs01.RecordCount > 0 Then
                ComputeEfileTotal1 = Val(rs01!Txt2.Value & "")
            End If
            rs01.Close()
        End If
        rs01.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ComputeEfileTotal1 = ComputeEfileTotal1 + Val(rs01!Txt1.Value & "") + Val(rs01!Txt2.Value & "")
        End If
        rs01.Close()
        rs01.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ' The order of the steps matters. Up to here the running value holds deductions only.
            ' This step turns it into "total of heads minus deductions", for example 5000 - 1200 =
            ' 3800. Before 2018, without GLSec12, it is just negated. With no zalverix_1 row it is left
            ' as it is.
            If GLSec12 = False And Val(Mid(GlYear, 1, 4)) < 2018 Then
                ComputeEfileTotal1 = -ComputeEfileTotal1
            Else
                ComputeEfileTotal1 = Val(rs01!fig_tot_heads.Value & "") - ComputeEfileTotal1
            End If
        End If
        rs01.Close()
        rs01.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ' With a running value of 3800 and Txt1 100, Txt2 50, Txt3 20, Txt4 30, the result is
            ' 3800 + 150 - 50 = 3900.
            ComputeEfileTotal1 = ComputeEfileTotal1 + Val(rs01!Txt1.Value & "") + Val(rs01!Txt2.Value & "") - Val(rs01!Txt3.Value & "") - Val(rs01!Txt4.Value & "")

        End If
        rs01.Close()
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ' Five T_F_1 fields are subtracted together, e.g. 100, 50, 0, 200 and 150 take 500 off
            ' the running value.
            ComputeEfileTotal1 = ComputeEfileTotal1 - (Val(rs01!Txt1.Value & "") + Val(rs01!Txt2.Value & "") + Val(rs01!Txt3.Value & "") + Val(rs01!Num1.Value & "") + Val(rs01!Num3.Value & ""))

        End If
        rs01.Close()
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ComputeEfileTotal1 = ComputeEfileTotal1 + (Val(rs01!Num1.Value & "") + Val(rs01!Num2.Value & "") + Val(rs01!Num3.Value & ""))
        End If
        rs01.Close()
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_3'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ComputeEfileTotal1 = ComputeEfileTotal1 + Val(rs01!Txt1.Value & "")
        End If
        rs01.Close()
        rs01.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SEC(11)4'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            ' A negative or blank Txt1 counts as zero, so this step only adds Fig3i and never adds
            ' back Txt1. From 3900 with Fig3i 200, Txt1 150 gives 3950 and Txt1 -50 gives 4100.
            ComputeEfileTotal1 = (ComputeEfileTotal1 + Fig3i) - IIf(Val(rs01!Txt1.Value & "") > 0, Val(rs01!Txt1.Value & ""), 0)
        End If
        rs01.Close()

    End Function

    ''' <summary>
    ''' Starts from zero and applies only the T_F_1 subtraction and the T_F_2 addition from
    ''' ComputeEfileTotal1. For example, T_F_1 fields summing to 500 and T_F_2 fields summing to 200
    ''' give -300.
    ''' </summary>
    Public Function ComputeEfileTotal2(ByVal Fig3i As Double) As Double
        ComputeEfileTotal2 = 0
        Dim rs01 As ADODB.Recordset

        rs01 = New ADODB.Recordset


        rs01.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ComputeEfileTotal2 = 0
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ComputeEfileTotal2 = ComputeEfileTotal2 - (Val(rs01!Txt1.Value & "") + Val(rs01!Txt2.Value & "") + Val(rs01!Txt3.Value & "") + Val(rs01!Num1.Value & "") + Val(rs01!Num3.Value & ""))

        End If
        rs01.Close()
        rs01.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='T_F_2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ComputeEfileTotal2 = ComputeEfileTotal2 + (Val(rs01!Num1.Value & "") + Val(rs01!Num2.Value & "") + Val(rs01!Num3.Value & ""))
        End If
        rs01.Close()

    End Function
    ''' <summary>
    ''' Writes advance and self-assessment tax payments from ret_taxes as TaxPayment rows under
    ''' ScheduleIT id 52. It sums their amounts into TAXPay_2015, which is reset first so that
    ''' repeated calls do not add up across runs.
    ''' </summary>
    Public Sub ScheduleIT_Details(ByRef das As DataSet)
        TAXPay_2015 = 0
        Dim dt As New DataTable
        dt = das.Tables("ScheduleIT")
        Dim drow As DataRow
        Dim dt1 As New DataTable
        dt1 = das.Tables("TaxPayment")
        Dim drow1 As DataRow
        Dim dt5 As New DataTable
        dt5 = das.Tables("NameOfBankAndBranch")
        Dim drow5 As DataRow
        Dim rs01 As ADODB.Recordset

        rs01 = New ADODB.Recordset


        rs01.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim srnotds As Double
        srnotds = 53
        ' Ordering by srno fixes the order of the TaxPayment rows.
        rs01.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ' The ScheduleIT parent row (id 52) and payments are written only if some record has
            ' a BSR code. If every BSR code is blank, nothing is added.
            If HasBsrRow(rs01) Then
                drow = dt.NewRow()
                drow("ScheduleIT_Id") = Val("52")
                drow("ZALVERIX7_Id") = Val("1")
                dt.Rows.Add(drow)
                Do While rs01.EOF <> True
                    ' A record with a blank BSR code writes no row and adds nothing to
                    ' TAXPay_2015.
                    If (rs01!BSR_bank.Value & "") <> "" Then
                        drow1 = dt1.NewRow()
                        drow1("BSRCode") = rs01!BSR_bank.Value & ""
                        drow1("DateDep") = MdaDate(rs01!date_dep.Value & "")
                        drow1("SrlNoOfChaln") = rs01!sno_chal.Value & ""
                        drow1("Amt") = Val(rs01!bank_amt.Value & "")
                        TAXPay_2015 = TAXPay_2015 + Val(rs01!bank_amt.Value & "")
                        drow1("ScheduleIT_Id") = Val("52")
                        dt1.Rows.Add(drow1)
                        srnotds = srnotds + 1
                    End If
                    rs01.MoveNext()
                Loop
            End If
        End If
        rs01.Close()
        rs01 = Nothing

    End Sub
    ''' <summary>
    ''' Returns True if any record has a non-blank BSR_bank. It scans the whole recordset without
    ''' stopping early and leaves the cursor on the first record. The caller passes it only a
    ''' non-empty recordset, so MoveFirst always has a record to move to.
    ''' </summary>
    Private Function HasBsrRow(ByVal rs As ADODB.Recordset) As Boolean
        HasBsrRow = False
        Do While rs.EOF <> True
            If (rs!BSR_bank.Value & "") <> "" Then HasBsrRow = True
            rs.MoveNext()
        Loop
        rs.MoveFirst()
    End Function
    ''' <summary>
    ''' Writes TDS on income other than salary from ret_taxes records of type TDS. It adds one
    ''' ScheduleTDS2 parent row with id 57, and for each qualifying record a TDSonOthThanSal row and
    ''' a deductor row, plus a TaxDeductCreditDtls row from 2018. The child rows are linked by
    ''' TDSonOthThanSal_Id, counting up from 58. TDSOTHSAL_2015 is reset and then accumulates
    ''' last_amt.
    ''' </summary>
    Public Sub ScheduleTDS2_Details(ByRef das As DataSet)
        TDSOTHSAL_2015 = 0
        Dim srnotds As Double
        Dim srnotds01 As Double
        srnotds = 58
        srnotds01 = 59
        Dim dt7 As New DataTable
        dt7 = das.Tables("ScheduleTDS2")
        Dim drow7 As DataRow
        Dim dt18 As New DataTable
        dt18 = das.Tables("TDSonOthThanSal")
        Dim drow18 As DataRow
        Dim dt20 As New DataTable
        dt20 = das.Tables("EmployerOrDeductorOrCollectDetl")
        Dim drow20 As DataRow
        Dim dt100 As New DataTable
        dt100 = das.Tables("AddressDetail")
        Dim drow100 As DataRow
        Dim dt22 As New DataTable
        dt22 = das.Tables("TaxDeductCreditDtls")
        Dim drow22 As DataRow
        Dim rs01 As ADODB.Recordset

        rs01 = New ADODB.Recordset


        rs01.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' From 2014 the query leaves out Sale of Property and keeps records where bank_amt or
        ' circle is non-zero. Before 2014 it filters only bank_amt, and compares it as text.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            rs01.Open("select * from ret_taxes where nat_payment<>'Sale of Property' and (val(bank_amt & '') <>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Else
            rs01.Open("select * from ret_taxes where bank_amt<>'0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        End If
        If rs01.RecordCount > 0 Then
            rs01.MoveFirst()
            ' Leading records with zero bank_amt and circle are passed over; the ScheduleTDS2
            ' parent row (id 57) is added only if some record remains.
            While rs01.EOF = False AndAlso Val(rs01!bank_amt.Value & "") = 0 AndAlso Val(rs01!circle.Value & "") = 0
                rs01.MoveNext()
            End While
            If rs01.EOF = False Then
                drow7 = dt7.NewRow()
                drow7("ScheduleTDS2_Id") = Val("57")
                drow7("ZALVERIX7_Id") = Val("1")
                dt7.Rows.Add(drow7)
                Do While rs01.EOF <> True
                    ' The query compares as text, so a value such as '0.00' passes it; this
                    ' numeric test skips such records.
                    If Val(rs01!bank_amt.Value & "") <> 0 Or Val(rs01!circle.Value & "") <> 0 Then
                        drow18 = dt18.NewRow()
                        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                            ' circle is carried as the TDS brought forward from earlier years from
                            ' 2014 onward.
                            drow18("BroughtFwdTDSAmt") = Val(rs01!circle.Value & "")
                        End If
                        If Val(Mid(GlYear, 1, 4)) < 2014 Then
                            drow18("TotTDSOnAmtPaid") = Val(rs01!bank_amt.Value & "")
                            drow18("ClaimOutOfTotTDSOnAmtPaid") = Val(rs01!last_amt.Value & "")
                        Else
                            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                                drow18("TotTDSOnAmtPaid") = Val(rs01!bank_amt.Value & "")
                                drow18("ClaimOutOfTotTDSOnAmtPaid") = Val(rs01!last_amt.Value & "")
                            End If
                            ' Carried forward = brought forward + deducted - claimed. For example,
                            ' circle 1000, bank_amt 500 and last_amt 1200 give 300.
                            drow18("AmtCarriedFwd") = Val(rs01!circle.Value & "") + Val(rs01!bank_amt.Value & "") - Val(rs01!last_amt.Value & "")
                        End If
                        ' The claimed amount is added to TDSOTHSAL_2015 in every year branch,
                        ' including years when ClaimOutOfTotTDSOnAmtPaid is not written.
                        TDSOTHSAL_2015 = TDSOTHSAL_2015 + Val(rs01!last_amt.Value & "")
                        ' srnotds ties together the rows written for one record. It rises only
                        ' when a record is written, so the ids stay consecutive: 58, 59 and so on.
                        drow18("TDSonOthThanSal_Id") = Val(srnotds)
                        drow18("ScheduleTDS2_Id") = Val("57")
                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            drow18("TDSCreditName") = "S"
                        End If
                        dt18.Rows.Add(drow18)

                        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                            drow22 = dt22.NewRow()
                            drow22("TDSonOthThanSal_Id") = Val(srnotds)
                            drow22("TaxDeductedOwnHands") = Val(rs01!bank_amt.Value & "")
                            drow22("TaxClaimedOwnHands") = Val(rs01!last_amt.Value & "")
                            dt22.Rows.Add(drow22)
                        End If
                        drow20 = dt20.NewRow()
                        ' tan is assigned without & "", so a null TAN reaches the row as DBNull
                        ' rather than as an empty string.
                        drow20("TAN") = rs01!tan.Value
                        drow20("EmployerOrDeductorOrCollecterName") = rs01!name_bank.Value & ""
                        drow20("TDSonOthThanSal_Id") = Val(srnotds)
                        drow20("TDSCertificateNumber") = rs01!utn.Value & ""
                        drow20("TDSFinYr") = rs01!year.Value & ""
                        dt20.Rows.Add(drow20)
                        srnotds = srnotds + 1
                        srnotds01 = srnotds01 + 1
                    End If
                    rs01.MoveNext()
                Loop
            End If
        End If
        rs01.Close()
        rs01 = Nothing

    End Sub
End Class

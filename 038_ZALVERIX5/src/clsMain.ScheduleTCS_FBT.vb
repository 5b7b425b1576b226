' Reads the current client's TCS and FBT records from the ret_taxes table through ADODB and turns
' them into rows of the named tables in the caller's DataSet. ScheduleTCS_Details adds one
' ScheduleTCS header row. For each record with a nonzero amount, it adds a TCSDetails row and a
' collector row, plus an address row for years before 2011, and it totals claimed amounts into
' TCS_2015. ScheduleFBT_Details does the same for FBT payments up to 2009, adding payment and
' bank-name rows. Both methods use mdMain.Glcode, mdMain.GlYear and the connection con, and they
' link child rows with counters that start at 358 and 359.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient


Partial Public Class clsMain

    Public Sub ScheduleTCS_Details(ByRef das As DataSet)

        ' The total is reset here, so after the call TCS_2015 holds only the sum of last_amt over
        ' the rows this call emits.
        TCS_2015 = 0

        Dim dtrowEOODCD As DataRow
        Dim dtrow As DataRow
        Dim Dt1row As DataRow
        Dim rsTCS As ADODB.Recordset

        Dim dtScheduleTCS As DataTable
        Dim dtrowScheduleTCS As DataRow

        Dim Val1 As Double
        Dim Val2 As Double

        ' Val1 keys the collector and address rows, and Val2 keys the TCSDetails rows. Both
        ' advance together for each emitted record, so the first record gets 358 and 359 and the
        ' second gets 359 and 360.
        Val1 = 358
        Val2 = 359

        dtScheduleTCS = New DataTable
        ' The new DataTable is replaced at once, so rows go into the DataSet's own tables. Those
        ' tables must already exist with the column names used below.
        dtScheduleTCS = das.Tables("ScheduleTCS")

        Dim TCSDetails As DataTable
        TCSDetails = New DataTable
        TCSDetails = das.Tables("TCSDetails")

        Dim EmpOrDedOrCollName As DataTable
        EmpOrDedOrCollName = New DataTable
        EmpOrDedOrCollName = das.Tables("EmployerOrDeductorOrCollectDetl")

        Dim AddressDetail As DataTable
        AddressDetail = New DataTable
        AddressDetail = das.Tables("AddressDetail")


        rsTCS = New ADODB.Recordset
        rsTCS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the code literal stays inside its quotes. Only
        ' TCS rows with a nonzero bank_amt or circle are requested.
        rsTCS.Open("select * from ret_taxes where (bank_amt <> '0' or val(circle & '')<>'0') and code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and D_type = 'TCS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTCS.RecordCount > 0 Then
            rsTCS.MoveFirst()

            ' Leading records are re-checked with VB Val. The header row is added only if some
            ' record with a nonzero bank_amt or circle remains.
            While rsTCS.EOF = False AndAlso Val(rsTCS.Fields("bank_amt").Value & "") = 0 AndAlso Val(rsTCS.Fields("circle").Value & "") = 0
                rsTCS.MoveNext()
            End While
            If rsTCS.EOF = False Then
                dtrowScheduleTCS = dtScheduleTCS.NewRow
                ' The header key 955 is repeated in every TCSDetails row so each row points back
                ' to this header.
                dtrowScheduleTCS("ScheduleTCS_Id") = Val("955")
                dtrowScheduleTCS("ZALVERIX5_Id") = Val("1")
                dtScheduleTCS.Rows.Add(dtrowScheduleTCS)

                Do While Not rsTCS.EOF
                    If (Val(rsTCS.Fields("bank_amt").Value & "") <> 0) Or (Val(rsTCS.Fields("circle").Value & "") <> 0) Then
                        dtrow = TCSDetails.NewRow
                        ' The year is the first four characters of GlYear. For example, "2010-11"
                        ' gives 2010, so AmtDebited and DatePayDeb are filled; from 2011 on they
                        ' stay unset.
                        If Val(Mid(mdMain.GlYear, 1, 4)) < 2011 Then
                            dtrow("AmtDebited") = Val(rsTCS.Fields("amt_recd").Value & "")
                            dtrow("DatePayDeb") = mdMain.MdaDate(rsTCS.Fields("date_dep").Value & "")
                        End If
                        dtrow("TotalTCS") = Val(rsTCS.Fields("bank_amt").Value & "")
                        dtrow("AmtTCSClaimedThisYear") = Val(rsTCS.Fields("last_amt").Value & "")
                        TCS_2015 = TCS_2015 + Val(rsTCS.Fields("last_amt").Value & "")
                        dtrow("TCSDetails_Id") = Val(Val2)
                        dtrow("ScheduleTCS_Id") = Val("955")
                        ' From 2014 the deduction year is the prior year, so 2015 gives 2014. From
                        ' 2016 the record's own year field overwrites it.
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2014 Then
                            dtrow("DeductedYr") = Val(Mid(mdMain.GlYear, 1, 4)) - 1
                        End If
                        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2016 Then
                            dtrow("BroughtFwdTCSAmt") = Val(rsTCS.Fields("circle").Value & "")
                            dtrow("DeductedYr") = rsTCS.Fields("year").Value & ""
                            ' The amount carried forward equals brought forward plus this year's
                            ' amount minus the amount claimed. For example, circle 500, bank_amt
                            ' 1200 and last_amt 900 give 800.
                            dtrow("AmtCarriedFwd") = Val(rsTCS.Fields("circle").Value & "") + Val(rsTCS.Fields("bank_amt").Value & "") - Val(rsTCS.Fields("last_amt").Value & "")
                        End If

                        TCSDetails.Rows.Add(dtrow)
                        dtrowEOODCD = EmpOrDedOrCollName.NewRow
                        dtrowEOODCD("TAN") = rsTCS.Fields("tan").Value
                        ' UTN is written only for 2009, and only when the field is not blank.
                        If Val(Mid(mdMain.GlYear, 1, 4)) = 2009 Then
                            If Trim(rsTCS.Fields("utn").Value & "") <> "" Then
                                dtrowEOODCD("UTN") = rsTCS.Fields("utn").Value
                            End If
                        End If
                        dtrowEOODCD("EmployerOrDeductorOrCollecterName") = rsTCS.Fields("name_bank").Value & ""
                        ' Before 2011 the collector row carries the Val1 key that its address row
                        ' repeats. From 2011 it links only through TCSDetails_Id.
                        If Val(Mid(mdMain.GlYear, 1, 4)) < 2011 Then
                            dtrowEOODCD("EmployerOrDeductorOrCollectDetl_Id") = Val(Val1)
                        End If
                        dtrowEOODCD("TCSDetails_Id") = Val(Val2)
                        EmpOrDedOrCollName.Rows.Add(dtrowEOODCD)

                        If Val(Mid(mdMain.GlYear, 1, 4)) < 2011 Then
                            Dt1row = AddressDetail.NewRow
                            Dt1row("AddrDetail") = rsTCS.Fields("add_bank1").Value & ""
                            Dt1row("CityOrTownOrDistrict") = rsTCS.Fields("add_bank2").Value & ""
                            Dt1row("StateCode") = GetStateCode(rsTCS.Fields("state").Value & "")
                            Dt1row("PinCode") = Val(rsTCS.Fields("pin").Value & "")
                            Dt1row("EmployerOrDeductorOrCollectDetl_Id") = Val(Val1)
                            AddressDetail.Rows.Add(Dt1row)
                        End If

                        ' The counters advance only for emitted records, so keys stay consecutive
                        ' even when zero records are skipped.
                        Val1 = Val1 + 1
                        Val2 = Val2 + 1
                    End If
                    rsTCS.MoveNext()
                Loop
            End If
        End If
        ' The recordset is closed whether or not any rows were produced.
        rsTCS.Close()
        rsTCS = Nothing

    End Sub

    Public Sub ScheduleFBT_Details(ByRef das As DataSet)
        ' FBT is processed only for 2009 or earlier. For example, "2010-11" gives 2010, so the
        ' method exits before the DataSet is touched.
        If Val(Mid(mdMain.GlYear, 1, 4)) > 2009 Then Exit Sub

        Dim dtrowEOODCD As DataRow
        Dim Dt1row As DataRow
        Dim rsFBT As ADODB.Recordset

        Dim dtScheduleFBT As DataTable
        Dim dtrowScheduleFBT As DataRow
        ' The header is added on the first record with a nonzero bank_amt, so if every amount is
        ' zero no ScheduleFBT row is created.
        Dim blnFBTHeader As Boolean = False
        Dim Val1 As Double
        Dim Val2 As Double

        Val1 = 358
        Val2 = 359

        dtScheduleFBT = New DataTable
        dtScheduleFBT = das.Tables("ScheduleFBT")


        Dim TaxPayment As DataTable
        TaxPayment = New DataTable
        TaxPayment = das.Tables("TaxPayment")

        Dim NameOfBankAndBranch As DataTable
        NameOfBankAndBranch = New DataTable
        NameOfBankAndBranch = das.Tables("NameOfBankAndBranch")


        rsFBT = New ADODB.Recordset
        rsFBT.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Both advance and self-assessment FBT records are read. Zero amounts are not filtered
        ' here; the loop skips them.
        rsFBT.Open("select * from ret_taxes where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and (D_type = 'FADVANCE' or D_type = 'FSELF')", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsFBT.RecordCount > 0 Then
            rsFBT.MoveFirst()

            If Not rsFBT.EOF Then
                Do While Not rsFBT.EOF


                    If Val(rsFBT.Fields("bank_amt").Value & "") <> 0 Then
                        If Not blnFBTHeader Then
                            dtrowScheduleFBT = dtScheduleFBT.NewRow
                            dtrowScheduleFBT("ScheduleFBT_Id") = Val("838")
                            dtrowScheduleFBT("ZALVERIX5_Id") = Val("1")
                            dtScheduleFBT.Rows.Add(dtrowScheduleFBT)
                            blnFBTHeader = True
                        End If
                        dtrowEOODCD = TaxPayment.NewRow
                        dtrowEOODCD = TaxPayment.NewRow
                        dtrowEOODCD("BSRCode") = rsFBT.Fields("BSR_bank").Value & ""
                        dtrowEOODCD("DateDep") = mdMain.MdaDate(rsFBT.Fields("date_dep").Value & "")
                        dtrowEOODCD("SrlNoOfChaln") = rsFBT.Fields("sno_chal").Value & ""
                        dtrowEOODCD("Amt") = Val(rsFBT.Fields("bank_amt").Value & "")
                        ' Val1 keys both this payment row and the bank-name row added below, which
                        ' ties each bank name to its payment.
                        dtrowEOODCD("TaxPayment_Id") = Val(Val1)
                        dtrowEOODCD("ScheduleFBT_Id") = Val("838")
                        TaxPayment.Rows.Add(dtrowEOODCD)

                        Dt1row = NameOfBankAndBranch.NewRow
                        ' Only the first 25 characters of the bank name are kept.
                        Dt1row("NameOfBank") = Mid(rsFBT.Fields("name_bank").Value & "", 1, 25)
                        Dt1row("TaxPayment_Id") = Val(Val1)
                        NameOfBankAndBranch.Rows.Add(Dt1row)

                        Val1 = Val1 + 1
                        Val2 = Val2 + 1
                    End If
                    rsFBT.MoveNext()
                Loop
            End If
        End If
        rsFBT.Close()
        rsFBT = Nothing

    End Sub
End Class

' Builds the foreign tax relief tables (ScheduleTR1, ScheduleTR, TotTaxreliefClaimed) and the
' unabsorbed depreciation tables (ZALVERIXScheduleUD, ScheduleUD) in the passed DataSet from
' ret_taxes rows for the current Glcode, read through the shared ADODB connection con. Each method
' first writes one summary row with Id 1 and then child rows that point back to it through that
' Id. The leading four digits of GlYear decide which rows are read and which columns are filled.
' Glcode, GlYear and con must be set before either method is called, and each method opens and
' closes its own recordset.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System
Imports System.Data.OleDb
Imports System.Data
Partial Public Class clsMain
    ''' <summary>
    ''' Reads REB90 rows in two passes over one recordset: the first sums amounts into a single
    ''' ScheduleTR1 row, the second adds one ScheduleTR row per row with a nonzero last_amt. When
    ''' the query returns no rows, nothing is added to any table.
    ''' </summary>
    Public Sub ScheduleTR1_Details(ByRef das As DataSet)
        Dim db_rst As Recordset
        Dim dttScheduleTR1, dttScheduleTR, dttTaxReliefCondtion As DataTable
        ' The new DataTable is replaced at once by the DataSet's own table, so the rows added
        ' below land in das itself.
        dttScheduleTR1 = New DataTable
        dttScheduleTR1 = das.Tables("ScheduleTR1")
        dttScheduleTR = New DataTable
        dttScheduleTR = das.Tables("ScheduleTR")
        dttTaxReliefCondtion = New DataTable
        dttTaxReliefCondtion = das.Tables("TotTaxreliefClaimed")
        Dim dtrScheduleTR1 As DataRow
        Dim dtrScheduleTR As DataRow
        Dim dtrTaxReliefCondition As DataRow
        ' Numbers only the ScheduleTR rows that pass the last_amt filter, starting at 1, so
        ' TotTaxreliefClaimed rows can point at the matching ScheduleTR_Id.
        Dim l_count As Double = 1
        db_rst = New Recordset
        Dim last_amt As Double = 0
        Dim tot_tax As Double = 0
        ' A client cursor makes RecordCount report the real row count and lets MoveFirst rewind
        ' for the second pass.
        db_rst.CursorLocation = CursorLocationEnum.adUseClient
        ' From 2013 on, rows whose rate_intt is '0' are left out; single quotes in Glcode are
        ' doubled so they cannot end the SQL string.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            db_rst.Open("select * from ret_taxes where rate_intt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Else
            db_rst.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'REB90'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        End If
        If db_rst.RecordCount > 0 Then
            db_rst.MoveFirst()

            dtrScheduleTR1 = dttScheduleTR1.NewRow()
            dtrScheduleTR1("ScheduleTR1_Id") = Val("1")
            dtrScheduleTR1("ZALVERIX5_Id") = Val("1")
            ' Before 2013 the header row carries only its two Ids.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    Dim PaidInIndiaDTAA As Double = 0
                    ' Example: rows with rate_intt 100 and PIN 1, and 50 and PIN 0, give last_amt
                    ' 150 and PaidInIndiaDTAA 100, so the NotDTAA split is 50.
                    Do While Not db_rst.EOF
                        last_amt = last_amt + Val(db_rst.Fields("rate_intt").Value & "")
                        If (db_rst.Fields("PIN").Value & "") = "1" Then
                            PaidInIndiaDTAA = PaidInIndiaDTAA + Val(db_rst.Fields("rate_intt").Value & "")
                        End If
                        db_rst.MoveNext()
                    Loop
                    dtrScheduleTR1("TotalTaxPaidOutsideIndia") = last_amt
                    ' 2013 writes the TaxPaid columns; 2014 writes the same split into the
                    ' TaxRelief columns instead.
                    If Val(Mid(GlYear, 1, 4)) < 2014 Then
                        dtrScheduleTR1("TaxPaidOutsideIndiaDTAA") = PaidInIndiaDTAA
                        dtrScheduleTR1("TaxPaidOutsideIndiaNotDTAA") = last_amt - PaidInIndiaDTAA
                    Else
                        dtrScheduleTR1("TaxReliefOutsideIndiaDTAA") = PaidInIndiaDTAA
                        dtrScheduleTR1("TaxReliefOutsideIndiaNotDTAA") = last_amt - PaidInIndiaDTAA
                        dtrScheduleTR1("TaxPaidOutsideIndFlg") = "NO"
                    End If
                Else
                    ' From 2015, rate_intt sums into income and last_amt sums into relief; all
                    ' relief is reported as DTAA and the NotDTAA column is fixed at 0.
                    Dim dTotalIncomeOutIndia As Double = 0
                    Dim dTaxReliefOutsideIndiaDTAA As Double = 0
                    Do While Not db_rst.EOF
                        dTotalIncomeOutIndia = dTotalIncomeOutIndia + Val(db_rst.Fields("rate_intt").Value & "")
                        dTaxReliefOutsideIndiaDTAA = dTaxReliefOutsideIndiaDTAA + Val(db_rst.Fields("last_amt").Value & "")
                        db_rst.MoveNext()
                    Loop
                    ' The ranges overlap: TotalIncomeOutIndia runs through 2018,
                    ' TotalTaxReliefOutsideIndia starts at 2018 and TotalTaxOutsideIndia at 2019,
                    ' so 2018 gets all three totals.
                    If Val(Mid(GlYear, 1, 4)) < 2019 Then
                        dtrScheduleTR1("TotalIncomeOutIndia") = dTotalIncomeOutIndia
                    End If
                    dtrScheduleTR1("TaxReliefOutsideIndiaDTAA") = dTaxReliefOutsideIndiaDTAA
                    If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                        dtrScheduleTR1("TotalTaxReliefOutsideIndia") = dTaxReliefOutsideIndiaDTAA
                    End If
                    If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                        dtrScheduleTR1("TotalTaxOutsideIndia") = dTaxReliefOutsideIndiaDTAA
                    End If

                    dtrScheduleTR1("TaxReliefOutsideIndiaNotDTAA") = 0
                    dtrScheduleTR1("TaxPaidOutsideIndFlg") = "NO"
                End If
            End If
            dttScheduleTR1.Rows.Add(dtrScheduleTR1)
            ' The first loop left the cursor at EOF, so it is rewound before the detail pass.
            db_rst.MoveFirst()

            Do While Not db_rst.EOF


                ' Rows with a zero or blank last_amt get no detail row and do not advance l_count,
                ' but they were still counted in the header totals above.
                If (Val(db_rst.Fields("last_amt").Value & "")) <> 0 Then
                    dtrScheduleTR = dttScheduleTR.NewRow()
                    dtrScheduleTR("CountryName") = db_rst.Fields("name_bank").Value & ""
                    dtrScheduleTR("CountryCode") = db_rst.Fields("add_bank1").Value & ""

                    dtrScheduleTR("TaxIdentificationNo") = db_rst.Fields("add_bank2").Value & ""

                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        dtrScheduleTR("Income") = Val(db_rst.Fields("amt_recd").Value & "")
                        dtrScheduleTR("Taxpaid") = Val(db_rst.Fields("rate_intt").Value & "")
                        dtrScheduleTR("TotTaxreliefClaimed") = Val(db_rst.Fields("last_amt").Value & "")
                    Else
                        If (db_rst.Fields("TAN").Value & "") <> "" Then
                            If (Val(Mid(GlYear, 1, 4)) < 2014) Then
                                dtrScheduleTR("RelavantArticleDTAA") = db_rst.Fields("TAN").Value & ""
                            End If
                        End If
                        If (Val(Mid(GlYear, 1, 4)) < 2014) Then
                            dtrScheduleTR("TotalTaxpaid") = Val(db_rst.Fields("rate_intt").Value & "")
                            ' ScheduleTR_Id is set only before 2014, which keeps it in step with
                            ' the 2013 TotTaxreliefClaimed row that reuses l_count.
                            dtrScheduleTR("ScheduleTR_Id") = l_count
                        Else
                            dtrScheduleTR("TaxPaidOutsideIndia") = Val(db_rst.Fields("rate_intt").Value & "")
                            dtrScheduleTR("TaxReliefOutsideIndia") = Val(db_rst.Fields("last_amt").Value & "")
                            dtrScheduleTR("ReliefClaimedUsSection") = 90
                        End If

                    End If
                    dtrScheduleTR("ScheduleTR1_Id") = Val("1")
                    dttScheduleTR.Rows.Add(dtrScheduleTR)

                    ' Only the 2013 year writes a TotTaxreliefClaimed row; it claims the row's
                    ' full last_amt under section 90/90A and 0 under 91.
                    If Val(Mid(GlYear, 1, 4)) = 2013 Then
                        dtrTaxReliefCondition = dttTaxReliefCondtion.NewRow()
                        dtrTaxReliefCondition("ScheduleTR_Id") = l_count
                        dtrTaxReliefCondition("ReliefClaimed90Or90A") = Val(db_rst.Fields("last_amt").Value & "")
                        dtrTaxReliefCondition("ReliefClaimedUs91") = 0
                        dttTaxReliefCondtion.Rows.Add(dtrTaxReliefCondition)
                    End If

                    l_count = l_count + 1
                End If
                db_rst.MoveNext()
            Loop
        End If
        ' Closing and releasing the recordset here runs whether or not any rows were found.
        db_rst.Close()
        db_rst = Nothing
    End Sub

    ''' <summary>
    ''' Reads SCHUD records that have a nonzero amt_recd or fig_tot1. It writes one total row to
    ''' ZALVERIXScheduleUD and one ScheduleUD row per listed assessment year.
    ''' </summary>
    Sub ScheduleUD(ByRef Das As DataSet)
        ' As above, the new table is discarded in favour of the DataSet's table, so added rows go
        ' into Das.
        Dim dttZALVERIXScheduleUD As New DataTable
        dttZALVERIXScheduleUD = Das.Tables("ZALVERIXScheduleUD")
        Dim drZALVERIXScheduleUD As DataRow
        Dim dblAmt As Double

        Dim db_rst As New Recordset
        db_rst.CursorLocation = CursorLocationEnum.adUseClient

        Dim dttScheduleUD As New DataTable
        dttScheduleUD = Das.Tables("ScheduleUD")
        Dim dtrScheduleUD As DataRow
        Dim Totbalcfny, totdepritamt, totcuryrdepritsetoffinc As Double
        Totbalcfny = 0
        totdepritamt = 0
        totcuryrdepritsetoffinc = 0
        dblAmt = 0
        ' Rows are skipped only when both amt_recd and fig_tot1 are the text '0'.
        db_rst.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCHUD' and (amt_recd <> '0' or fig_tot1 <> '0')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If db_rst.RecordCount > 0 Then
            db_rst.MoveFirst()
            Do While Not db_rst.EOF
                ' Every matched row adds to the carried-forward total in every year, including the
                ' row for the current year.
                Totbalcfny += Val(db_rst.Fields("last_amt").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    totdepritamt += Val(db_rst.Fields("amt_recd").Value & "")
                    totcuryrdepritsetoffinc += Val(db_rst.Fields("rate_intt").Value & "")
                    ' From 2014, a row whose name_bank equals the full GlYear is taken as the
                    ' current year. If several rows match, the last one read sets dblAmt; if none
                    ' match, it stays 0.
                    If (db_rst.Fields("name_bank").Value & "") = GlYear Then
                        dblAmt = Val(db_rst.Fields("last_amt").Value & "")
                    End If
                End If
                db_rst.MoveNext()
            Loop
            drZALVERIXScheduleUD = dttZALVERIXScheduleUD.NewRow()
            drZALVERIXScheduleUD("ZALVERIX5_Id") = Val("1")
            drZALVERIXScheduleUD("ZALVERIXScheduleUD_Id") = Val("1")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drZALVERIXScheduleUD("currassyr") = GlYear
                drZALVERIXScheduleUD("curbalcfny") = dblAmt
                drZALVERIXScheduleUD("curallowbalcfny") = 0
                drZALVERIXScheduleUD("totbfudepritamt") = totdepritamt
                drZALVERIXScheduleUD("totcuryrdepritsetoffinc") = totcuryrdepritsetoffinc
                ' The "###0" format rounds to a whole-number string, e.g. 1234.6 becomes "1235".
                drZALVERIXScheduleUD("totdepritbalcfny") = Format(Val(Totbalcfny), "###0")
            Else
                drZALVERIXScheduleUD("TotalBalCFNY") = Format(Val(Totbalcfny), "###0")
            End If
            dttZALVERIXScheduleUD.Rows.Add(drZALVERIXScheduleUD)

            ' The recordset is rewound for the per-year pass.
            db_rst.MoveFirst()
            Do While Not db_rst.EOF
                ' From 2014, the current-year row is reported only through the total row, so the
                ' empty branch skips it; before 2014 every row gets a ScheduleUD row.
                If (db_rst.Fields("name_bank").Value & "") = GlYear And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Else
                    dtrScheduleUD = dttScheduleUD.NewRow()
                    dtrScheduleUD("AssYr") = db_rst.Fields("name_bank").Value & ""
                    dtrScheduleUD("AmtBFUD") = Val(db_rst.Fields("amt_recd").Value & "")
                    ' Depreciation for the current year is written per row only before 2013.
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        dtrScheduleUD("AmtDepCurYr") = Val(db_rst.Fields("fig_tot1").Value & "")
                    End If
                    dtrScheduleUD("AmtDeprSOCY") = Val(db_rst.Fields("Rate_intt").Value & "")
                    dtrScheduleUD("BalCFNY") = Val(db_rst.Fields("Last_amt").Value & "")
                    ' Every per-year row links to the single total row, whose Id is always 1.
                    dtrScheduleUD("ZALVERIXScheduleUD_Id") = Val("1")
                    dttScheduleUD.Rows.Add(dtrScheduleUD)
                End If
                db_rst.MoveNext()
            Loop
        End If
        ' Closing and releasing the recordset here runs whether or not any rows were found.
        db_rst.Close()
        db_rst = Nothing
    End Sub

End Class

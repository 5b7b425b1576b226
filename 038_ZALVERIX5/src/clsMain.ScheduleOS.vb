' Copies one client's income-from-other-sources figures from the database into the ScheduleOS
' tables of a caller-supplied DataSet. The first ret_other row for Glcode supplies most amounts.
' Detail rows from ret_dep1 are mapped into columns or into extra rows, depending on the year. The
' first four characters of GlYear choose which columns and tables are filled, with cut-offs at
' 2013, 2014, 2015, 2017, 2018 and 2019. Child rows point to their parents through the fixed ids
' 27 and 28. The class-level GLOthInc, GLOthIncSp, LOTTInc, BBDAInc and OTH464 carry results out,
' or take values in, alongside the DataSet.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.OleDb
Partial Public Class clsMain
    ''' <summary>
    ''' das must already hold tables named ScheduleOS, IncOthThanOwnRaceHorse, OthersGrossDtls,
    ''' IncChargblSplRateOS, Deductions and IncFromOwnHorse. A missing name gives Nothing from
    ''' das.Tables, and NewRow on it then throws.
    ''' </summary>
    Sub ScheduleOS_Details(ByRef das As DataSet)
        ' Both "#name^amount" lists are emptied here, so they hold only this call's detail rows.
        ' OTH464 is not cleared here, so whatever it holds on entry is also subtracted from
        ' AnyOtherIncome later.
        GLOthInc = ""
        GLOthIncSp = ""
        Dim tableDeductions As DataTable
        Dim rowDeductions As DataRow
        Dim tableOwnHorseDetails As DataTable
        Dim rowOwnHorseDetails As DataRow
        Dim tableScheduleOSDetails As DataTable
        Dim rowScheduleOSDetails As DataRow
        Dim tableOthSourceDetails, tableSplRateDetails As DataTable
        Dim rowSplRateDetails, rowOthSourceDetails As DataRow
        Dim rsScheduleOs, rsOthSource As ADODB.Recordset
        Dim table As DataTable
        table = New DataTable
        ' The new DataTable is replaced at once, so rows added below go into the DataSet's own
        ' tables.
        table = das.Tables("ScheduleOS")
        tableScheduleOSDetails = New DataTable
        tableScheduleOSDetails = das.Tables("IncOthThanOwnRaceHorse")
        tableOthSourceDetails = New DataTable
        tableOthSourceDetails = das.Tables("OthersGrossDtls")
        tableSplRateDetails = New DataTable
        tableSplRateDetails = das.Tables("IncChargblSplRateOS")
        tableDeductions = New DataTable
        tableDeductions = das.Tables("Deductions")
        tableOwnHorseDetails = New DataTable
        tableOwnHorseDetails = das.Tables("IncFromOwnHorse")
        rsScheduleOs = New Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the checks below
        ' rely on.
        rsScheduleOs.CursorLocation = CursorLocationEnum.adUseClient
        rsOthSource = New Recordset
        rsOthSource.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in the code are doubled so the value stays inside the SQL string literal.
        ' Only the first matching row is read.
        rsScheduleOs.Open("select * from ret_other where code = '" + Replace(Trim(Glcode), "'", "''") + "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Dim row As DataRow
        Dim CDA As Object
        If rsScheduleOs.RecordCount > 0 Then
            rsScheduleOs.MoveFirst()
            ' Rows are written when fig_new is non-zero, or from 2014 on even if every figure is
            ' zero. For example, GlYear "2013-14" gives Val("2013") = 2013, so with fig_new = 0
            ' nothing is added to any table.
            If Val(rsScheduleOs.Fields("fig_new").Value & "") <> 0 Or Val(Mid(GlYear, 1, 4)) >= 2014 Then
                row = table.NewRow()
                ' WinLottRacePuzz is filled only before 2014; later years carry lottery winnings
                ' in the special-rate data instead.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    row.Item("WinLottRacePuzz") = Val(rsScheduleOs.Fields("fig_477").Value & "")
                End If
                row.Item("TotOthSrcNoRaceHorse") = Val(rsScheduleOs.Fields("fig_new").Value & "")
                row.Item("IncChargeableFrmOthSrc") = Val(rsScheduleOs.Fields("fig_new").Value & "")
                ' Val("27") yields the number 27. The child tables below use ScheduleOS_Id 27 and
                ' IncOthThanOwnRaceHorse_Id 28 to refer back to these parent rows.
                row.Item("ScheduleOS_Id") = Val("27")
                row.Item("ZALVERIX5_Id") = Val("1")
                table.Rows.Add(row)

                rowScheduleOSDetails = tableScheduleOSDetails.NewRow()
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' From 2019 the normal-rate amount is fig_470 less the special-rate parts, and
                    ' the next line sums those same parts, so the two add back to fig_470.
                    ' Example: 1000 - 100 - 50 - 20 - 0 - 30 = 800, and 100 + 50 + 20 + 0 + 30 =
                    ' 200.
                    rowScheduleOSDetails.Item("GrossIncChrgblTaxAtAppRate") = Val(rsScheduleOs.Fields("fig_470").Value & "") - Val(rsScheduleOs.Fields("fig_477").Value & "") - Val(rsScheduleOs.Fields("fig_o1").Value & "") - Val(rsScheduleOs.Fields("fig_bbd").Value & "") - Val(rsScheduleOs.Fields("fig_bbe").Value & "") - Val(rsScheduleOs.Fields("fig_bbf").Value & "")
                    rowScheduleOSDetails.Item("IncChargeableSpecialRates") = Val(rsScheduleOs.Fields("fig_477").Value & "") + Val(rsScheduleOs.Fields("fig_o1").Value & "") + Val(rsScheduleOs.Fields("fig_bbd").Value & "") + Val(rsScheduleOs.Fields("fig_bbe").Value & "") + Val(rsScheduleOs.Fields("fig_bbf").Value & "")
                End If


                rowScheduleOSDetails.Item("DividendGross") = Val(rsScheduleOs.Fields("fig_460").Value & "")
                rowScheduleOSDetails.Item("InterestGross") = Val(rsScheduleOs.Fields("fig_461").Value & "")
                ' The four-way interest split exists only from 2018.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    rowScheduleOSDetails.Item("IntrstFrmSavingBank") = Val(rsScheduleOs.Fields("fig_intt1").Value & "")
                    rowScheduleOSDetails.Item("IntrstFrmTermDeposit") = Val(rsScheduleOs.Fields("fig_intt2").Value & "")
                    rowScheduleOSDetails.Item("IntrstFrmIncmTaxRefund") = Val(rsScheduleOs.Fields("fig_intt3").Value & "")
                    rowScheduleOSDetails.Item("IntrstFrmOthers") = Val(rsScheduleOs.Fields("fig_intt4").Value & "")
                End If
                rowScheduleOSDetails.Item("RentFromMachPlantBldgs") = Val(rsScheduleOs.Fields("fig_462").Value & "")
                ' OthersGross depends on the year: before 2015 it is fig_464 alone. From 2015 to
                ' 2018 it is fig_464 plus fig_o1, fig_bbd, fig_bbe and fig_bbf. From 2019 it is
                ' fig_bbd only, and AnyOtherIncome takes fig_464 minus fig_477.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        rowScheduleOSDetails.Item("OthersGross") = Val(rsScheduleOs.Fields("fig_464").Value & "") + Val(rsScheduleOs.Fields("fig_O1").Value & "") + Val(rsScheduleOs.Fields("fig_bbd").Value & "") + Val(rsScheduleOs.Fields("fig_bbe").Value & "") + Val(rsScheduleOs.Fields("fig_bbf").Value & "")
                    Else
                        rowScheduleOSDetails.Item("OthersGross") = Val(rsScheduleOs.Fields("fig_464").Value & "")
                    End If
                Else
                    rowScheduleOSDetails.Item("OthersGross") = Val(rsScheduleOs.Fields("fig_bbd").Value & "")
                    rowScheduleOSDetails.Item("AnyOtherIncome") = Val(rsScheduleOs.Fields("fig_464").Value & "") - Val(rsScheduleOs.Fields("fig_477").Value & "")
                End If
                ' TotalOSGross is left unset from 2019.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    rowScheduleOSDetails.Item("TotalOSGross") = Val(rsScheduleOs.Fields("fig_470").Value & "")
                End If
                rowScheduleOSDetails.Item("BalanceNoRaceHorse") = Val(rsScheduleOs.Fields("fig_473").Value & "")
                ' From 2019 these two columns are written as zero rather than left empty.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    rowScheduleOSDetails.Item("AmtNotDeductibleUs58") = 0
                    rowScheduleOSDetails.Item("ProfitChargTaxUs59") = 0
                End If
                ' For 2014 to 2018 the same normal-rate formula used for 2019 fills a differently
                ' named column.
                If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                    rowScheduleOSDetails.Item("GrossAmtChargblNormalRate") = Val(rsScheduleOs.Fields("fig_470").Value & "") - Val(rsScheduleOs.Fields("fig_477").Value & "") - Val(rsScheduleOs.Fields("fig_o1").Value & "") - Val(rsScheduleOs.Fields("fig_bbd").Value & "") - Val(rsScheduleOs.Fields("fig_bbe").Value & "") - Val(rsScheduleOs.Fields("fig_bbf").Value & "")
                End If
                rowScheduleOSDetails.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                rowScheduleOSDetails.Item("ScheduleOS_Id") = Val("27")
                ' From 2019 each OTHS1 detail row is read in slno order and routed by its city
                ' value to a column of the same row. If two rows share a city, the later one
                ' overwrites the earlier.
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    rsOthSource.Open("select * from ret_dep1 where code = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsOthSource.RecordCount > 0 Then
                        rsOthSource.MoveFirst()
                        Do While Not rsOthSource.EOF
                            ' CDA holds the city text as an Object, and the comparisons below are
                            ' late-bound string compares.
                            CDA = rsOthSource.Fields("city").Value & ""
                            ' Tot562x is stored but not added to OTH464, while the five individual
                            ' 562x items are both stored and summed into OTH464.
                            If CDA = "Tot562x" Then
                                rowScheduleOSDetails.Item("Tot562x") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "aggrtvaluewithoutcons562x" Then
                                rowScheduleOSDetails.Item("Aggrtvaluewithoutcons562x") = Val(rsOthSource.Fields("Fig_1").Value & "")
                                OTH464 = OTH464 + (Val(rsOthSource.Fields("Fig_1").Value & ""))
                            ElseIf CDA = "immovpropwithoutcons562x" Then
                                rowScheduleOSDetails.Item("Immovpropwithoutcons562x") = Val(rsOthSource.Fields("Fig_1").Value & "")
                                OTH464 = OTH464 + (Val(rsOthSource.Fields("Fig_1").Value & ""))
                            ElseIf CDA = "immovpropinadeqcons562x" Then
                                rowScheduleOSDetails.Item("Immovpropinadeqcons562x") = Val(rsOthSource.Fields("Fig_1").Value & "")
                                OTH464 = OTH464 + (Val(rsOthSource.Fields("Fig_1").Value & ""))
                            ElseIf CDA = "anyotherpropwithoutcons562x" Then
                                rowScheduleOSDetails.Item("Anyotherpropwithoutcons562x") = Val(rsOthSource.Fields("Fig_1").Value & "")
                                OTH464 = OTH464 + (Val(rsOthSource.Fields("Fig_1").Value & ""))
                            ElseIf CDA = "anyotherpropinadeqcons562x" Then
                                rowScheduleOSDetails.Item("Anyotherpropinadeqcons562x") = Val(rsOthSource.Fields("Fig_1").Value & "")
                                OTH464 = OTH464 + (Val(rsOthSource.Fields("Fig_1").Value & ""))
                            ElseIf CDA = "Winnings from lotteries, crossword puzzles etc." Then
                                ' LOTTInc keeps the lottery amount for use outside this method.
                                LOTTInc = Val(rsOthSource.Fields("Fig_1").Value & "")
                                rowScheduleOSDetails.Item("LtryPzzlChrgblUs115BB") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Undisclosed Source" Then
                                rowScheduleOSDetails.Item("IncChrgblUs115BBE") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Cash Credit u/s 68" Then
                                rowScheduleOSDetails.Item("CashCreditsUs68") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Unexplained Investments u/s 69" Then
                                rowScheduleOSDetails.Item("UnExplndInvstmntsUs69") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Unexplained Money etc. u/s 69A" Then
                                rowScheduleOSDetails.Item("UnExplndMoneyUs69A") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Undisclosed investments etc. u/s 69B" Then
                                rowScheduleOSDetails.Item("UnDsclsdInvstmntsUs69B") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Unexplained Expenditure etc. us/ 69C" Then
                                rowScheduleOSDetails.Item("UnExplndExpndtrUs69C") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf CDA = "Amount borrowed or repaid on hundi u/s 69D" Then
                                rowScheduleOSDetails.Item("AmtBrwdRepaidOnHundiUs69D") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            ElseIf rsOthSource.Fields("name").Value & "" = "5BBDA" Then
                                GLOthIncSp = GLOthIncSp & "#" & rsOthSource.Fields("name").Value & "^" & "" & Val(rsOthSource.Fields("Fig_1").Value & "")
                                BBDAInc = Val(rsOthSource.Fields("Fig_1").Value & "")
                            Else
                                GLOthInc = GLOthInc & "#" & rsOthSource.Fields("name").Value & "^" & "" & Val(rsOthSource.Fields("Fig_1").Value & "")
                            End If
                            rsOthSource.MoveNext()
                        Loop
                    End If
                    ' The recordset is closed so the same object can be opened again for the
                    ' pre-2019 query, which runs only in other years.
                    rsOthSource.Close()
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' Example: fig_464 5000 and fig_477 1000 give 4000; 562x items of 300 and 200,
                    ' with OTH464 at 0 on entry, leave 3500.
                    rowScheduleOSDetails.Item("AnyOtherIncome") = Val(rowScheduleOSDetails.Item("AnyOtherIncome")) - OTH464
                End If
                ' The row is added after the detail loop so the columns set inside it are
                ' included.
                tableScheduleOSDetails.Rows.Add(rowScheduleOSDetails)

                ' The special-rate row exists only for 2014 to 2018. The dividend columns are set
                ' only from 2017, yet the total always includes fig_bbd, fig_bbe and fig_bbf.
                If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                    rowSplRateDetails = tableSplRateDetails.NewRow()
                    rowSplRateDetails.Item("WinningFrmLotteries") = Val(rsScheduleOs.Fields("fig_477").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        rowSplRateDetails.Item("DividendIncome115BBDA") = Val(rsScheduleOs.Fields("fig_bbd").Value & "")
                        rowSplRateDetails.Item("DividendIncome115BBE") = Val(rsScheduleOs.Fields("fig_bbe").Value & "")
                        rowSplRateDetails.Item("DividendIncome115BBF") = Val(rsScheduleOs.Fields("fig_bbf").Value & "")
                    End If
                    rowSplRateDetails.Item("SecXIIOth") = Val(rsScheduleOs.Fields("fig_o1").Value & "")
                    rowSplRateDetails.Item("TotalOSGrossChargblSplRate") = Val(rsScheduleOs.Fields("fig_477").Value & "") + Val(rsScheduleOs.Fields("fig_o1").Value & "") + Val(rsScheduleOs.Fields("fig_bbd").Value & "") + Val(rsScheduleOs.Fields("fig_bbe").Value & "") + Val(rsScheduleOs.Fields("fig_bbf").Value & "")
                    rowSplRateDetails.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                    tableSplRateDetails.Rows.Add(rowSplRateDetails)
                End If
                ' For 2013 to 2018 each OTHS1 detail row becomes its own OthersGrossDtls row
                ' instead of filling columns. SourceDescription starts as the raw name and may be
                ' replaced below.
                If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                    rsOthSource.Open("select * from ret_dep1 where code = '" + Replace(Trim(Glcode), "'", "''") + "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsOthSource.RecordCount > 0 Then
                        rsOthSource.MoveFirst()
                        Do While Not rsOthSource.EOF
                            rowOthSourceDetails = tableOthSourceDetails.NewRow()
                            rowOthSourceDetails.Item("SourceDescription") = rsOthSource.Fields("name").Value & ""
                            ' The checks run in order and the first match wins. In 2014
                            ' "Undisclosed Source" fails the 2015 test and falls through to
                            ' "Others", with the name moved to OtherSourceDesc. Names 68 through
                            ' 69D are prefixed, so "69A" becomes "5BBE69A". In 2013 an unmatched
                            ' row keeps its raw name.
                            If rsOthSource.Fields("name").Value & "" = "Winnings from lotteries, crossword puzzles etc." Then
                                rowOthSourceDetails.Item("SourceDescription") = "5BB"
                            ElseIf rsOthSource.Fields("name").Value & "" = "Undisclosed Source" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                                rowOthSourceDetails.Item("SourceDescription") = "5BBE"
                            ElseIf rsOthSource.Fields("name").Value & "" = "5BBDA" And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                rowOthSourceDetails.Item("SourceDescription") = "5BBDA"
                            ElseIf (rsOthSource.Fields("name").Value & "" = "68" Or rsOthSource.Fields("name").Value & "" = "69" Or rsOthSource.Fields("name").Value & "" = "69A" Or rsOthSource.Fields("name").Value & "" = "69B" Or rsOthSource.Fields("name").Value & "" = "69C" Or rsOthSource.Fields("name").Value & "" = "69D") Then
                                rowOthSourceDetails.Item("SourceDescription") = "5BBE" & rsOthSource.Fields("name").Value & ""
                            ElseIf (rsOthSource.Fields("city").Value & "" = "aggrtvaluewithoutcons562x" Or rsOthSource.Fields("city").Value & "" = "immovpropwithoutcons562x" Or rsOthSource.Fields("city").Value & "" = "immovpropinadeqcons562x" Or rsOthSource.Fields("city").Value & "" = "anyotherpropwithoutcons562x" Or rsOthSource.Fields("city").Value & "" = "anyotherpropinadeqcons562x" Or rsOthSource.Fields("city").Value & "" = "Tot562x") Then
                                rowOthSourceDetails.Item("SourceDescription") = rsOthSource.Fields("city").Value & ""
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
                                rowOthSourceDetails.Item("SourceDescription") = "Others"
                                rowOthSourceDetails.Item("OtherSourceDesc") = rsOthSource.Fields("name").Value & ""
                            End If
                            ' The amount and the parent id are written whichever description
                            ' branch was taken.
                            rowOthSourceDetails.Item("SourceAmount") = Val(rsOthSource.Fields("Fig_1").Value & "")
                            rowOthSourceDetails.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                            tableOthSourceDetails.Rows.Add(rowOthSourceDetails)
                            rsOthSource.MoveNext()
                        Loop
                    End If
                    rsOthSource.Close()
                End If

                ' One Deductions row is added whenever the gate above passed, taken from fig_3010,
                ' fig_3015 and fig_3020.
                rowDeductions = tableDeductions.NewRow()
                rowDeductions.Item("Expenses") = Val(rsScheduleOs.Fields("fig_3010").Value & "")
                rowDeductions.Item("Depreciation") = Val(rsScheduleOs.Fields("fig_3015").Value & "")
                rowDeductions.Item("TotDeductions") = Val(rsScheduleOs.Fields("fig_3020").Value & "")
                rowDeductions.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                tableDeductions.Rows.Add(rowDeductions)

                ' The own-race-horse row links to ScheduleOS through id 27, not to
                ' IncOthThanOwnRaceHorse.
                rowOwnHorseDetails = tableOwnHorseDetails.NewRow()
                rowOwnHorseDetails.Item("Receipts") = Val(rsScheduleOs.Fields("fig_474").Value & "")
                rowOwnHorseDetails.Item("DeductSec57") = Val(rsScheduleOs.Fields("fig_475").Value & "")
                rowOwnHorseDetails.Item("BalanceOwnRaceHorse") = Val(rsScheduleOs.Fields("fig_476").Value & "")
                rowOwnHorseDetails.Item("ScheduleOS_Id") = Val("27")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    rowOwnHorseDetails.Item("AmtNotDeductibleUs58") = 0
                    rowOwnHorseDetails.Item("ProfitChargTaxUs59") = 0
                End If
                tableOwnHorseDetails.Rows.Add(rowOwnHorseDetails)
            End If

        End If
        ' The recordset is closed whether or not any rows were written, and the reference is then
        ' released.
        rsScheduleOs.Close()
        rsScheduleOs = Nothing

    End Sub

End Class

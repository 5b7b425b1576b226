' Builds the Schedule OS rows of the passed DataSet from one client's ret_other record, picked by
' Glcode. It adds one row each to ScheduleOS, IncOthThanOwnRaceHorse, Deductions and
' IncFromOwnHorse, and in some years rows to IncChargblSplRateOS and OthersGrossDtls. Which
' columns are written depends on the first four characters of GlYear, with cut-offs at 2014, 2015,
' 2017, 2018 and 2019. Detail lines come from ret_dep1 rows of type OTHS1, read through a second
' recordset that is opened and closed inside each year branch. Rows are tied together by the fixed
' ids 27 and 28. The method also updates the shared values GLOthInc, OTH464 and LOTTInc.
Imports System.Data.OleDb
Imports ADODB
Imports System.Security.Cryptography
Imports System.Data
Partial Public Class clsMain
    ''' <summary>
    ''' Rows are added only when the client's ret_other row has a nonzero fig_new or fig_473.
    ''' Otherwise the tables stay untouched and only GLOthInc is cleared. das must already hold the
    ''' six tables named below with every column written here, or NewRow or the column indexers will
    ''' throw.
    ''' </summary>
    Sub ScheduleOS_Details(ByRef das As System.Data.DataSet)

        Dim dtScheduleOS As New System.Data.DataTable
        ' GLOthInc starts empty on every call; only the 2019+ detail loop appends to it, for rows
        ' whose city matches no case.
        GLOthInc = ""
        ' Each dt variable ends up pointing at the table inside das, so rows added below reach the
        ' caller through the DataSet passed ByRef.
        dtScheduleOS = das.Tables("ScheduleOS")
        Dim drScheduleOS As DataRow
        Dim dtIncOthThanOwnRaceHorse As New System.Data.DataTable
        dtIncOthThanOwnRaceHorse = das.Tables("IncOthThanOwnRaceHorse")
        Dim drIncOthThanOwnRaceHorse As DataRow
        Dim dtIncChargblSplRateOS As New System.Data.DataTable
        dtIncChargblSplRateOS = das.Tables("IncChargblSplRateOS")
        Dim drIncChargblSplRateOS As DataRow
        Dim dtOthersGrossDtls As New System.Data.DataTable
        dtOthersGrossDtls = das.Tables("OthersGrossDtls")
        Dim drOthersGrossDtls As DataRow
        Dim dtDeductions As New System.Data.DataTable
        dtDeductions = das.Tables("Deductions")
        Dim drDeductions As DataRow
        Dim dtIncFromOwnHorse As New System.Data.DataTable
        dtIncFromOwnHorse = das.Tables("IncFromOwnHorse")
        Dim drIncFromOwnHorse As DataRow
        Dim rsTemp1 As New ADODB.Recordset
        ' Client-side cursors give a real RecordCount, which the > 0 tests below depend on before
        ' MoveFirst is called.
        rsTemp1.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsTemp2 As New ADODB.Recordset
        rsTemp2.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled so the code stays one SQL literal. Only the first
        ' matching row is used.
        rsTemp1.Open("select * from ret_other where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsTemp1.RecordCount > 0 Then
            rsTemp1.MoveFirst()
            ' Appending an empty string before Val turns a Null field into 0, so missing figures
            ' count as zero here and in the later field reads. If both figures are zero, no
            ' Schedule OS rows are produced.
            If Val(rsTemp1.Fields("fig_new").Value & "") <> 0# Or Val(rsTemp1.Fields("fig_473").Value & "") <> 0# Then


                drScheduleOS = dtScheduleOS.NewRow
                ' Val(Mid(GlYear, 1, 4)) reads the leading four characters as the year. A GlYear
                ' beginning with 2013 gives 2013 and takes this branch, while one beginning with
                ' 2014 skips it.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drScheduleOS("WinLottRacePuzz") = Val(rsTemp1.Fields("fig_477").Value & "")
                End If

                ' The same fig_new value fills both totals.
                drScheduleOS("TotOthSrcNoRaceHorse") = Val(rsTemp1.Fields("fig_new").Value & "")
                drScheduleOS("IncChargeableFrmOthSrc") = Val(rsTemp1.Fields("fig_new").Value & "")
                ' Before 2014 the flag is Y exactly when fig_new is nonzero. From 2014 on, the
                ' column is left unset.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    If Val(rsTemp1.Fields("fig_new").Value & "") <> 0# Then
                        drScheduleOS("IncFromOtherSourcesFlag") = "Y"
                    Else
                        drScheduleOS("IncFromOtherSourcesFlag") = "N"
                    End If

                End If
                ' The numbers 27 and 28 are fixed. Child rows point back through ScheduleOS_Id and
                ' IncOthThanOwnRaceHorse_Id with the same values, which is what links the tables.
                drScheduleOS("ScheduleOS_Id") = Val("27")
                drScheduleOS("ZALVERIX7_Id") = Val("1")
                dtScheduleOS.Rows.Add(drScheduleOS)

                drIncOthThanOwnRaceHorse = dtIncOthThanOwnRaceHorse.NewRow

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' From 2019 on, fig_470 is split in two. The normal-rate part is fig_470 minus
                    ' fig_477, fig_o1, fig_bbd, fig_bbe and fig_bbf, and the special-rate part on
                    ' the next line is their sum, so the two add back to fig_470. For example,
                    ' fig_470 1000, fig_477 100, fig_o1 50 and the rest 0 give 850 and 150.
                    drIncOthThanOwnRaceHorse("GrossIncChrgblTaxAtAppRate") = Val(rsTemp1.Fields("fig_470").Value & "") - Val(rsTemp1.Fields("fig_477").Value & "") - Val(rsTemp1.Fields("fig_o1").Value & "") - Val(rsTemp1.Fields("fig_bbd").Value & "") - Val(rsTemp1.Fields("fig_bbe").Value & "") - Val(rsTemp1.Fields("fig_bbf").Value & "")  'for including special rates income 09/04/2019

                    drIncOthThanOwnRaceHorse("IncChargeableSpecialRates") = Val(rsTemp1.Fields("fig_477").Value & "") + Val(rsTemp1.Fields("fig_o1").Value & "") + Val(rsTemp1.Fields("fig_bbd").Value & "") + Val(rsTemp1.Fields("fig_bbe").Value & "") + Val(rsTemp1.Fields("fig_bbf").Value & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    ' Before 2014 both contribution columns start at 0. They are overwritten from
                    ' txt1 and txt2 only if a D_CONTR efile row exists.
                    drIncOthThanOwnRaceHorse("ContributionPartOfCorpus") = 0
                    drIncOthThanOwnRaceHorse("ContributionPartOfNonCorpus") = 0
                    rsTemp2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        drIncOthThanOwnRaceHorse("ContributionPartOfCorpus") = Val(rsTemp2.Fields("txt1").Value & "")
                        drIncOthThanOwnRaceHorse("ContributionPartOfNonCorpus") = Val(rsTemp2.Fields("txt2").Value & "")
                    End If
                    ' rsTemp2 must be closed here because the same object is reopened by later
                    ' queries.
                    rsTemp2.Close()
                End If
                drIncOthThanOwnRaceHorse("DividendGross") = Val(rsTemp1.Fields("fig_460").Value & "")
                drIncOthThanOwnRaceHorse("InterestGross") = Val(rsTemp1.Fields("fig_461").Value & "")
                ' The four interest columns are filled only from 2018 on. InterestGross above is
                ' written in every year.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    drIncOthThanOwnRaceHorse("IntrstFrmSavingBank") = Val(rsTemp1.Fields("fig_intt1").Value & "")
                    drIncOthThanOwnRaceHorse("IntrstFrmTermDeposit") = Val(rsTemp1.Fields("fig_intt2").Value & "")
                    drIncOthThanOwnRaceHorse("IntrstFrmIncmTaxRefund") = Val(rsTemp1.Fields("fig_intt3").Value & "")
                    drIncOthThanOwnRaceHorse("IntrstFrmOthers") = Val(rsTemp1.Fields("fig_intt4").Value & "")
                End If
                drIncOthThanOwnRaceHorse("RentFromMachPlantBldgs") = Val(rsTemp1.Fields("fig_462").Value & "")
                ' OthersGross is fig_464 alone before 2015, and fig_464 plus fig_O1, fig_bbd,
                ' fig_bbe and fig_bbf from 2015 to 2018. From 2019 on, OthersGross is not written;
                ' AnyOtherIncome instead gets fig_464 minus fig_477 and is reduced again after the
                ' detail loop.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                        drIncOthThanOwnRaceHorse("OthersGross") = Val(rsTemp1.Fields("fig_464").Value & "") + Val(rsTemp1.Fields("fig_O1").Value & "") + Val(rsTemp1.Fields("fig_bbd").Value & "") + Val(rsTemp1.Fields("fig_bbe").Value & "") + Val(rsTemp1.Fields("fig_bbf").Value & "")
                    Else
                        drIncOthThanOwnRaceHorse("OthersGross") = Val(rsTemp1.Fields("fig_464").Value & "")
                    End If
                Else
                    drIncOthThanOwnRaceHorse("AnyOtherIncome") = Val(rsTemp1.Fields("fig_464").Value & "") - Val(rsTemp1.Fields("fig_477").Value & "")
                End If
                ' From 2019 on, TotalOSGross is not written; the split at the top of the row
                ' carries the gross instead.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    drIncOthThanOwnRaceHorse("TotalOSGross") = Val(rsTemp1.Fields("fig_470").Value & "")
                End If
                drIncOthThanOwnRaceHorse("BalanceNoRaceHorse") = Val(rsTemp1.Fields("fig_473").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' From 2019 on, these two columns are set to zero rather than left null. The
                    ' own-horse row below does the same.
                    drIncOthThanOwnRaceHorse("AmtNotDeductibleUs58") = 0
                    drIncOthThanOwnRaceHorse("ProfitChargTaxUs59") = 0

                End If
                ' For 2014 through 2018 the normal-rate gross uses the same subtraction as the
                ' 2019 branch but is written to GrossAmtChargblNormalRate.
                If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                    drIncOthThanOwnRaceHorse("GrossAmtChargblNormalRate") = Val(rsTemp1.Fields("fig_470").Value & "") - Val(rsTemp1.Fields("fig_477").Value & "") - Val(rsTemp1.Fields("fig_o1").Value & "") - Val(rsTemp1.Fields("fig_bbd").Value & "") - Val(rsTemp1.Fields("fig_bbe").Value & "") - Val(rsTemp1.Fields("fig_bbf").Value & "")
                End If
                drIncOthThanOwnRaceHorse("IncOthThanOwnRaceHorse_Id") = Val("28")
                drIncOthThanOwnRaceHorse("ScheduleOS_Id") = Val("27")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' From 2019 on, each OTHS1 detail row is taken in slno order and routed by its
                    ' city value to one column. If a city value repeats, the column keeps the last
                    ' row's Fig_1.
                    rsTemp2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        rsTemp2.MoveFirst()
                        While rsTemp2.EOF = False
                            Select Case rsTemp2.Fields("city").Value & ""
                                Case "Tot562x"
                                    drIncOthThanOwnRaceHorse("Tot562x") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "aggrtvaluewithoutcons562x"
                                    drIncOthThanOwnRaceHorse("Aggrtvaluewithoutcons562x") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                    ' The five property amounts are also added to OTH464, which is
                                    ' subtracted from AnyOtherIncome after the loop. This method
                                    ' only adds to OTH464 and reads it; it never sets it back to
                                    ' zero.
                                    OTH464 += Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "immovpropwithoutcons562x"
                                    drIncOthThanOwnRaceHorse("Immovpropwithoutcons562x") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                    OTH464 += Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "immovpropinadeqcons562x"
                                    drIncOthThanOwnRaceHorse("Immovpropinadeqcons562x") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                    OTH464 += Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "anyotherpropwithoutcons562x"
                                    drIncOthThanOwnRaceHorse("Anyotherpropwithoutcons562x") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                    OTH464 += Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "anyotherpropinadeqcons562x"
                                    drIncOthThanOwnRaceHorse("Anyotherpropinadeqcons562x") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                    OTH464 += Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Winnings from lotteries, crossword puzzles etc."
                                    ' The lottery amount is also stored in LOTTInc, which is not
                                    ' local to this method.
                                    LOTTInc = Val(rsTemp2.Fields("Fig_1").Value & "")
                                    drIncOthThanOwnRaceHorse("LtryPzzlChrgblUs115BB") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Undisclosed Source"
                                    drIncOthThanOwnRaceHorse("IncChrgblUs115BBE") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Cash Credit u/s 68"
                                    drIncOthThanOwnRaceHorse("CashCreditsUs68") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Unexplained Investments u/s 69"
                                    drIncOthThanOwnRaceHorse("UnExplndInvstmntsUs69") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Unexplained Money etc. u/s 69A"
                                    drIncOthThanOwnRaceHorse("UnExplndMoneyUs69A") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Undisclosed investments etc. u/s 69B"
                                    drIncOthThanOwnRaceHorse("UnDsclsdInvstmntsUs69B") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Unexplained Expenditure etc. us/ 69C"
                                    drIncOthThanOwnRaceHorse("UnExplndExpndtrUs69C") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                Case "Amount borrowed or repaid on hundi u/s 69D"
                                    drIncOthThanOwnRaceHorse("AmtBrwdRepaidOnHundiUs69D") = Val(rsTemp2.Fields("Fig_1").Value & "")
                                ' Unmatched rows are appended as #name^amount. For example, a row
                                ' named Rent with Fig_1 500 adds #Rent^500 to GLOthInc.
                                Case Else
                                    GLOthInc = GLOthInc & "#" & rsTemp2.Fields("name").Value & "^" & "" & Val(rsTemp2.Fields("Fig_1").Value & "")
                            End Select
                            rsTemp2.MoveNext()
                        End While
                    End If
                    ' This Close runs whether or not rows were found, which frees rsTemp2 for any
                    ' later Open.
                    rsTemp2.Close()

                End If
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' AnyOtherIncome was set earlier to fig_464 minus fig_477. With fig_464 2000,
                    ' fig_477 300 and 400 collected in OTH464, the column ends at 1300.
                    drIncOthThanOwnRaceHorse("AnyOtherIncome") = Val(drIncOthThanOwnRaceHorse("AnyOtherIncome")) - OTH464

                End If

                ' The row joins the table only after the detail loop, so every routed column is
                ' already set when it is added.
                dtIncOthThanOwnRaceHorse.Rows.Add(drIncOthThanOwnRaceHorse)

                ' From 2014 to 2018, the special-rate figures get their own row. The 115BBE and
                ' 115BBF dividend columns are added from 2017. Its total is the same five-figure
                ' sum that 2019+ writes to IncChargeableSpecialRates.
                If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid(GlYear, 1, 4)) < 2019 Then
                    drIncChargblSplRateOS = dtIncChargblSplRateOS.NewRow
                    drIncChargblSplRateOS("WinningFrmLotteries") = Val(rsTemp1.Fields("fig_477").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        drIncChargblSplRateOS("DividendIncome115BBE") = Val(rsTemp1.Fields("fig_bbe").Value & "")
                        drIncChargblSplRateOS("DividendIncome115BBF") = Val(rsTemp1.Fields("fig_bbf").Value & "")
                    End If
                    drIncChargblSplRateOS("SecXIIOth") = Val(rsTemp1.Fields("fig_o1").Value & "")
                    drIncChargblSplRateOS("TotalOSGrossChargblSplRate") = Val(rsTemp1.Fields("fig_477").Value & "") + Val(rsTemp1.Fields("fig_o1").Value & "") + Val(rsTemp1.Fields("fig_bbd").Value & "") + Val(rsTemp1.Fields("fig_bbe").Value & "") + Val(rsTemp1.Fields("fig_bbf").Value & "")

                    drIncChargblSplRateOS("IncOthThanOwnRaceHorse_Id") = Val("28")
                    dtIncChargblSplRateOS.Rows.Add(drIncChargblSplRateOS)
                End If

                ' Before 2019, each OTHS1 detail row becomes its own OthersGrossDtls row instead
                ' of filling named columns.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    'OthersGrossDtls Section'
                    rsTemp2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rsTemp2.RecordCount > 0 Then
                        rsTemp2.MoveFirst()
                        While rsTemp2.EOF = False
                            drOthersGrossDtls = dtOthersGrossDtls.NewRow
                            drOthersGrossDtls("SourceDescription") = rsTemp2.Fields("name").Value & ""
                            ' The first matching branch decides SourceDescription. Lottery rows
                            ' become 5BB in any year, Undisclosed Source becomes 5BBE only from
                            ' 2015, and a 5BBDA name is kept only from 2017. A row matching none
                            ' of these keeps its own name before 2014; from 2014 on it becomes
                            ' Others, with the name moved to OtherSourceDesc.
                            If rsTemp2.Fields("name").Value & "" = "Winnings from lotteries, crossword puzzles etc." Then
                                drOthersGrossDtls("SourceDescription") = "5BB"
                            ElseIf rsTemp2.Fields("name").Value & "" = "Undisclosed Source" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                                drOthersGrossDtls("SourceDescription") = "5BBE"
                            ElseIf rsTemp2.Fields("name").Value & "" = "5BBDA" And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                drOthersGrossDtls("SourceDescription") = "5BBDA"
                            ElseIf rsTemp2.Fields("name").Value & "" = "68" Or rsTemp2.Fields("name").Value & "" = "69" Or rsTemp2.Fields("name").Value & "" = "69A" Or rsTemp2.Fields("name").Value & "" = "69B" Or rsTemp2.Fields("name").Value & "" = "69C" Or rsTemp2.Fields("name").Value & "" = "69D" Then
                                drOthersGrossDtls("SourceDescription") = rsTemp2.Fields("name").Value & ""
                            ElseIf rsTemp2.Fields("city").Value & "" = "aggrtvaluewithoutcons562x" Or rsTemp2.Fields("city").Value & "" = "immovpropwithoutcons562x" Or rsTemp2.Fields("city").Value & "" = "immovpropinadeqcons562x" Or rsTemp2.Fields("city").Value & "" = "anyotherpropwithoutcons562x" Or rsTemp2.Fields("city").Value & "" = "anyotherpropinadeqcons562x" Or rsTemp2.Fields("city").Value & "" = "Tot562x" Then
                                drOthersGrossDtls("SourceDescription") = rsTemp2.Fields("city").Value & ""
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
                                drOthersGrossDtls("SourceDescription") = "Others"
                                drOthersGrossDtls("OtherSourceDesc") = rsTemp2.Fields("name").Value & ""
                            End If
                            ' The amount and parent id are written for every detail row, whichever
                            ' description branch was taken.
                            drOthersGrossDtls("SourceAmount") = Val(rsTemp2.Fields("Fig_1").Value & "")
                            drOthersGrossDtls("IncOthThanOwnRaceHorse_Id") = Val("28")
                            dtOthersGrossDtls.Rows.Add(drOthersGrossDtls)

                            rsTemp2.MoveNext()
                        End While
                    End If
                    rsTemp2.Close()
                End If

                'Deductions
                drDeductions = dtDeductions.NewRow
                ' Deductions and own-horse rows are added for every client that passed the
                ' fig_new/fig_473 test, whatever the year.
                drDeductions("Expenses") = Val(rsTemp1.Fields("fig_3010").Value & "")
                drDeductions("Depreciation") = Val(rsTemp1.Fields("fig_3015").Value & "")
                ' TotDeductions is copied from fig_3020 rather than summed from the two figures
                ' above it.
                drDeductions("TotDeductions") = Val(rsTemp1.Fields("fig_3020").Value & "")
                drDeductions("IncOthThanOwnRaceHorse_Id") = Val("28")
                dtDeductions.Rows.Add(drDeductions)

                'IncFromOwnHorse

                drIncFromOwnHorse = dtIncFromOwnHorse.NewRow

                ' Receipts, DeductSec57 and BalanceOwnRaceHorse are copied from fig_474, fig_475
                ' and fig_476 as stored, with no check that they agree.
                drIncFromOwnHorse("Receipts") = Val(rsTemp1.Fields("fig_474").Value & "")
                drIncFromOwnHorse("DeductSec57") = Val(rsTemp1.Fields("fig_475").Value & "")
                drIncFromOwnHorse("BalanceOwnRaceHorse") = Val(rsTemp1.Fields("fig_476").Value & "")
                drIncFromOwnHorse("ScheduleOS_Id") = Val("27")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    drIncFromOwnHorse("AmtNotDeductibleUs58") = 0
                    drIncFromOwnHorse("ProfitChargTaxUs59") = 0

                End If
                dtIncFromOwnHorse.Rows.Add(drIncFromOwnHorse)
            End If
        End If
        ' rsTemp1 was opened whatever the outcome, so it is closed here on both paths before being
        ' released.
        rsTemp1.Close()
        rsTemp1 = Nothing

    End Sub

End Class

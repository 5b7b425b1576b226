' Fills the DataTables of the passed DataSet from the ret_other row saved for the current Glcode,
' choosing which columns to fill by the year in the first four characters of GlYear. Most amounts
' come from that one row. The efile table (before 2014) and the ret_dep1 rows of type OTHS1 add
' itemised figures, read through one recordset that is opened and closed again for each block.
' Child rows carry the fixed keys 27 and 28 so they link to their parent rows. The method also
' leaves results in GLOthInc, OTH464 and LOTTInc, which are not local to it.
Partial Public Class clsMain


    ''' <summary>
    ''' das must already hold the six tables named below with the columns written here, and con must
    ''' be open. DataTableCollection returns Nothing for an unknown table name, so a missing table
    ''' would fail at its NewRow call.
    ''' </summary>
    Public Sub ScheduleOS_Details(ByRef das As DataSet)
        ' Cleared so that the "#name^amount" list built in the Case Else branch holds only this
        ' call's unmatched ret_dep1 rows.
        GLOthInc = ""

        Dim DT_OtherSources As New DataTable
        ' The new DataTable is discarded at once. Rows are added to the table inside das, so the
        ' caller sees them through the DataSet.
        DT_OtherSources = das.Tables("ScheduleOS")

        Dim DT_IncOthThanOwnRaceHorse As New DataTable
        DT_IncOthThanOwnRaceHorse = das.Tables("IncOthThanOwnRaceHorse")

        Dim DT_IncChargblSplRateOS As New DataTable
        DT_IncChargblSplRateOS = das.Tables("IncChargblSplRateOS")

        Dim DT_OthersGrossDtls As New DataTable
        DT_OthersGrossDtls = das.Tables("OthersGrossDtls")

        Dim DT_Deductions As New DataTable
        DT_Deductions = das.Tables("Deductions")

        Dim DT_IncFromOwnHorse As New DataTable
        DT_IncFromOwnHorse = das.Tables("IncFromOwnHorse")

        Dim RSOT As New ADODB.Recordset
        ' A client-side cursor makes RecordCount a real count, which the "> 0" checks depend
        ' on. EFRS needs the same for the same reason.
        RSOT.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim EFRS As New ADODB.Recordset
        EFRS.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Apostrophes are doubled so the code stays inside the SQL literal. For example, AB'C
        ' becomes 'AB''C'.
        RSOT.Open("select * from ret_other where code = '" & Replace(Trim$(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no row for the code, no table gets a row, but RSOT is still closed at the end.
        If RSOT.RecordCount > 0 Then
            RSOT.MoveFirst()

            ' Rows are built only when fig_new or fig_473 is non-zero. Appending "" turns a Null
            ' field into "", which Val reads as 0.
            If Val(RSOT.Fields("fig_new").Value & "") <> 0 Or Val(RSOT.Fields("fig_473").Value & "") <> 0 Then


                'Schedule OS
                Dim DR_OtherSources As DataRow
                DR_OtherSources = DT_OtherSources.NewRow
                ' The year test reads the first four characters. GlYear "2013-14" gives 2013,
                ' which is below 2014, so this column and the Y/N flag are written. For "2014-15"
                ' both are left unset.
                If Val(Mid$(GlYear, 1, 4)) < 2014 Then
                    DR_OtherSources.Item("WinLottRacePuzz") = Val(RSOT.Fields("fig_477").Value & "")
                End If
                ' The same fig_new value fills both this column and the next one.
                DR_OtherSources.Item("TotOthSrcNoRaceHorse") = Val(RSOT.Fields("fig_new").Value & "")
                DR_OtherSources.Item("IncChargeableFrmOthSrc") = Val(RSOT.Fields("fig_new").Value & "")
                If Val(Mid$(GlYear, 1, 4)) < 2014 Then
                    If Val(RSOT.Fields("fig_new").Value & "") <> 0 Then
                        DR_OtherSources.Item("IncFromOtherSourcesFlag") = "Y"
                    Else
                        DR_OtherSources.Item("IncFromOtherSourcesFlag") = "N"
                    End If
                End If
                ' The fixed keys 27 and 28 are repeated in every child row below so they match
                ' these parent rows.
                DR_OtherSources.Item("ScheduleOS_Id") = Val("27")
                DR_OtherSources.Item("ZALVERIX7_Id") = Val("1")
                DT_OtherSources.Rows.Add(DR_OtherSources)

                'Inc Other than own Horse 
                Dim DR_IncOthThanOwnRaceHorse As DataRow
                DR_IncOthThanOwnRaceHorse = DT_IncOthThanOwnRaceHorse.NewRow
                ' From 2019 fig_470 is split into two parts that sum back to it. For example,
                ' fig_470=1000, fig_477=100, fig_o1=50, fig_bbd=0, fig_bbe=20 and fig_bbf=30 give
                ' 800 at the applicable rate and 200 at special rates.
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    DR_IncOthThanOwnRaceHorse.Item("GrossIncChrgblTaxAtAppRate") = Val(RSOT.Fields("fig_470").Value & "") - Val(RSOT.Fields("fig_477").Value & "") - Val(RSOT.Fields("fig_o1").Value & "") - Val(RSOT.Fields("fig_bbd").Value & "") - Val(RSOT.Fields("fig_bbe").Value & "") - Val(RSOT.Fields("fig_bbf").Value & "")
                    DR_IncOthThanOwnRaceHorse.Item("IncChargeableSpecialRates") = Val(RSOT.Fields("fig_477").Value & "") + Val(RSOT.Fields("fig_o1").Value & "") + Val(RSOT.Fields("fig_bbd").Value & "") + Val(RSOT.Fields("fig_bbe").Value & "") + Val(RSOT.Fields("fig_bbf").Value & "")
                End If

                'Contribution details
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    ' Zero defaults so both columns hold 0 when no D_CONTR row exists.
                    DR_IncOthThanOwnRaceHorse.Item("ContributionPartOfCorpus") = 0
                    DR_IncOthThanOwnRaceHorse.Item("ContributionPartOfNonCorpus") = 0

                    ' Only the record the static cursor sits on after Open is read, which is the
                    ' first one. Further D_CONTR rows are ignored.
                    EFRS.Open("select * from efile where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and type = 'D_CONTR'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If EFRS.RecordCount > 0 Then
                        DR_IncOthThanOwnRaceHorse.Item("ContributionPartOfCorpus") = Val(EFRS.Fields(("txt1")).Value & "")
                        DR_IncOthThanOwnRaceHorse.Item("ContributionPartOfNonCorpus") = Val(EFRS.Fields(("txt2")).Value & "")
                    End If
                    EFRS.Close()

                End If

                DR_IncOthThanOwnRaceHorse.Item("DividendGross") = Val(RSOT.Fields("fig_460").Value & "")
                DR_IncOthThanOwnRaceHorse.Item("InterestGross") = Val(RSOT.Fields("fig_461").Value & "")

                'Interest details

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' The four-way interest breakdown is written only from 2018 onward.
                    DR_IncOthThanOwnRaceHorse.Item("IntrstFrmSavingBank") = Val(RSOT.Fields("fig_intt1").Value & "")

                    DR_IncOthThanOwnRaceHorse.Item("IntrstFrmTermDeposit") = Val(RSOT.Fields("fig_intt2").Value & "")

                    DR_IncOthThanOwnRaceHorse.Item("IntrstFrmIncmTaxRefund") = Val(RSOT.Fields("fig_intt3").Value & "")

                    DR_IncOthThanOwnRaceHorse.Item("IntrstFrmOthers") = Val(RSOT.Fields("fig_intt4").Value & "")
                End If

                DR_IncOthThanOwnRaceHorse.Item("RentFromMachPlantBldgs") = Val(RSOT.Fields("fig_462").Value & "")
                ' There are three cases. Before 2014 OthersGross is fig_464 alone. From 2015 to
                ' 2018 the special-rate parts are added, so 500+50+0+20+30 gives 600. In 2014 the
                ' Else branch applies, giving fig_464 alone. From 2019 AnyOtherIncome is written
                ' instead.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    If Val(Mid$(GlYear, 1, 4)) >= 2015 Then
                        DR_IncOthThanOwnRaceHorse.Item("OthersGross") = Val(RSOT.Fields("fig_464").Value & "") + Val(RSOT.Fields("fig_O1").Value & "") + Val(RSOT.Fields("fig_bbd").Value & "") + Val(RSOT.Fields("fig_bbe").Value & "") + Val(RSOT.Fields("fig_bbf").Value & "")
                    Else
                        DR_IncOthThanOwnRaceHorse.Item("OthersGross") = Val(RSOT.Fields("fig_464").Value & "")
                    End If
                Else
                    ' This is only a starting value. After the ret_dep1 loop below, OTH464 is
                    ' subtracted from it.
                    DR_IncOthThanOwnRaceHorse.Item("AnyOtherIncome") = Val(RSOT.Fields("fig_464").Value & "") - Val(RSOT.Fields("fig_477").Value & "")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    DR_IncOthThanOwnRaceHorse.Item("TotalOSGross") = Val(RSOT.Fields("fig_470").Value & "")
                End If
                DR_IncOthThanOwnRaceHorse.Item("BalanceNoRaceHorse") = Val(RSOT.Fields("fig_473").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' From 2019 both columns are written as explicit zeros rather than left unset.
                    DR_IncOthThanOwnRaceHorse.Item("AmtNotDeductibleUs58") = 0
                    DR_IncOthThanOwnRaceHorse.Item("ProfitChargTaxUs59") = 0
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 And Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    ' Same difference as the 2019 split, but for 2014 to 2018 it goes into a
                    ' different column.
                    DR_IncOthThanOwnRaceHorse.Item("GrossAmtChargblNormalRate") = Val(RSOT.Fields("fig_470").Value & "") - Val(RSOT.Fields("fig_477").Value & "") - Val(RSOT.Fields("fig_o1").Value & "") - Val(RSOT.Fields("fig_bbd").Value & "") - Val(RSOT.Fields("fig_bbe").Value & "") - Val(RSOT.Fields("fig_bbf").Value & "")
                End If
                DR_IncOthThanOwnRaceHorse.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                DR_IncOthThanOwnRaceHorse.Item("ScheduleOS_Id") = Val("27")

'CHANGED ON MAR 27 2020 AS GOI CHANGED SCHEDULE DUE TO DIFFERENCE IN RETURN AND ELECTRONIC UTILITY
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    ' Sorting by slno fixes the order of entries appended to GLOthInc. Rows are
                    ' dispatched on the city column here, while the pre-2019 block below mostly
                    ' tests name.
                    EFRS.Open("select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If EFRS.RecordCount > 0 Then
                        EFRS.MoveFirst()
                        Do While Not EFRS.EOF
                            ' Matches are exact string comparisons. A city value that differs in
                            ' spelling falls through to Case Else and ends up in GLOthInc.
                            Select Case EFRS.Fields("city").Value & ""
                                Case "Tot562x"
                                    DR_IncOthThanOwnRaceHorse.Item("Tot562x") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "aggrtvaluewithoutcons562x"
                                    DR_IncOthThanOwnRaceHorse.Item("Aggrtvaluewithoutcons562x") = Val(EFRS.Fields("Fig_1").Value & "")
                                    ' Each of the five property rows is added onto OTH464. The
                                    ' method does not reset OTH464, unlike GLOthInc.
                                    OTH464 = OTH464 + Val(EFRS.Fields("Fig_1").Value & "")
                                Case "immovpropwithoutcons562x"
                                    DR_IncOthThanOwnRaceHorse.Item("Immovpropwithoutcons562x") = Val(EFRS.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(EFRS.Fields("Fig_1").Value & "")
                                Case "immovpropinadeqcons562x"
                                    DR_IncOthThanOwnRaceHorse.Item("Immovpropinadeqcons562x") = Val(EFRS.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(EFRS.Fields("Fig_1").Value & "")
                                Case "anyotherpropwithoutcons562x"
                                    DR_IncOthThanOwnRaceHorse.Item("Anyotherpropwithoutcons562x") = Val(EFRS.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(EFRS.Fields("Fig_1").Value & "")
                                Case "anyotherpropinadeqcons562x"
                                    DR_IncOthThanOwnRaceHorse.Item("Anyotherpropinadeqcons562x") = Val(EFRS.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Winnings from lotteries, crossword puzzles etc."
                                    ' LOTTInc is overwritten, not summed, so the last matching row
                                    ' in slno order wins.
                                    LOTTInc = Val(EFRS.Fields("Fig_1").Value & "")
                                    DR_IncOthThanOwnRaceHorse.Item("LtryPzzlChrgblUs115BB") = Val(EFRS.Fields("Fig_1").Value & "")

                                Case "Undisclosed Source"
                                    DR_IncOthThanOwnRaceHorse.Item("IncChrgblUs115BBE") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Cash Credit u/s 68"
                                    DR_IncOthThanOwnRaceHorse.Item("CashCreditsUs68") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Unexplained Investments u/s 69"
                                    DR_IncOthThanOwnRaceHorse.Item("UnExplndInvstmntsUs69") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Unexplained Money etc. u/s 69A"
                                    DR_IncOthThanOwnRaceHorse.Item("UnExplndMoneyUs69A") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Undisclosed investments etc. u/s 69B"
                                    DR_IncOthThanOwnRaceHorse.Item("UnDsclsdInvstmntsUs69B") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Unexplained Expenditure etc. us/ 69C"
                                    DR_IncOthThanOwnRaceHorse.Item("UnExplndExpndtrUs69C") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case "Amount borrowed or repaid on hundi u/s 69D"
                                    DR_IncOthThanOwnRaceHorse.Item("AmtBrwdRepaidOnHundiUs69D") = Val(EFRS.Fields("Fig_1").Value & "")
                                Case Else
                                    ' Appends "#", the name, "^" and the amount. Two rows named A
                                    ' (5000) and B (200) give "#A^5000#B^200".
                                    GLOthInc = GLOthInc & "#" & EFRS.Fields("name").Value & "^" & "" & Val(EFRS.Fields("Fig_1").Value & "")
                            End Select
                            EFRS.MoveNext()
                        Loop
                    End If
                    EFRS.Close()

                End If

                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' AnyOtherIncome already holds fig_464 minus fig_477 from the earlier 2019
                    ' branch. With fig_464=10000, fig_477=1000 and OTH464 ending at 2500 (starting
                    ' from 0), the stored value is 6500.
                    DR_IncOthThanOwnRaceHorse.Item("AnyOtherIncome") = Val(DR_IncOthThanOwnRaceHorse.Item("AnyOtherIncome")) - OTH464
                End If

                ' The row is added only after the ret_dep1 loop so the 2019 columns filled there
                ' are present first.
                DT_IncOthThanOwnRaceHorse.Rows.Add(DR_IncOthThanOwnRaceHorse)


                'Income chargeable to taxes at special rate FOR OTHER SOURCES THAN OWN RACE HORSES (NOT SHOWN IN PDF)
                If Val(Mid$(GlYear, 1, 4)) >= 2014 And Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    Dim DR_IncChargblSplRateOS As DataRow
                    DR_IncChargblSplRateOS = DT_IncChargblSplRateOS.NewRow
                    ' Only written for 2014 to 2018. The total below sums the same five fields
                    ' that are subtracted from fig_470 in the normal-rate figure.
                    DR_IncChargblSplRateOS.Item("WinningFrmLotteries") = Val(RSOT.Fields("fig_477").Value & "")
                    If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                        DR_IncChargblSplRateOS.Item("DividendIncome115BBE") = Val(RSOT.Fields("fig_bbe").Value & "")
                        DR_IncChargblSplRateOS.Item("DividendIncome115BBF") = Val(RSOT.Fields("fig_bbf").Value & "")
                    End If
                    DR_IncChargblSplRateOS.Item("SecXIIOth") = Val(RSOT.Fields("fig_o1").Value & "")
                    ' fig_bbd is included in the total even though no separate column receives it.
                    DR_IncChargblSplRateOS.Item("TotalOSGrossChargblSplRate") = Val(RSOT.Fields("fig_477").Value & "") + Val(RSOT.Fields("fig_o1").Value & "") + Val(RSOT.Fields("fig_bbd").Value & "") + Val(RSOT.Fields("fig_bbe").Value & "") + Val(RSOT.Fields("fig_bbf").Value & "")
                    DR_IncChargblSplRateOS.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                    DT_IncChargblSplRateOS.Rows.Add(DR_IncChargblSplRateOS)
                End If


                'Brkup of other income (Specify nature), (total within limit of 5%) (NOT SHOWN IN PDF)'
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    ' Same query as the 2019 block, but every ret_dep1 row becomes its own detail
                    ' row with no totals taken.
                    EFRS.Open("select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                    If EFRS.RecordCount > 0 Then
                        EFRS.MoveFirst()
                        Do While Not EFRS.EOF
                            Dim DR_OthersGrossDtls As DataRow
                            DR_OthersGrossDtls = DT_OthersGrossDtls.NewRow

                            'code added on 6/2/2019
                            DR_OthersGrossDtls.Item("SourceDescription") = EFRS.Fields("name").Value & ""

                            If EFRS.Fields("name").Value & "" = "Winnings from lotteries, crossword puzzles etc." Then
                                DR_OthersGrossDtls.Item("SourceDescription") = "5BB"
                            ElseIf EFRS.Fields("name").Value & "" = "Undisclosed Source" And Val(Mid(GlYear, 1, 4)) >= 2015 Then
                                DR_OthersGrossDtls.Item("SourceDescription") = "5BBE"
                            ElseIf EFRS.Fields("name").Value & "" = "5BBDA" And Val(Mid(GlYear, 1, 4)) >= 2017 Then
                                DR_OthersGrossDtls.Item("SourceDescription") = "5BBDA"
                            ElseIf EFRS.Fields("name").Value & "" = "68" Or EFRS.Fields("name").Value & "" = "69" Or EFRS.Fields("name").Value & "" = "69A" Or EFRS.Fields("name").Value & "" = "69B" Or EFRS.Fields("name").Value & "" = "69C" Or EFRS.Fields("name").Value & "" = "69D" Then
                                DR_OthersGrossDtls.Item("SourceDescription") = EFRS.Fields("name").Value & ""
                            ElseIf EFRS.Fields("city").Value & "" = "aggrtvaluewithoutcons562x" Or EFRS.Fields("city").Value & "" = "immovpropwithoutcons562x" Or EFRS.Fields("city").Value & "" = "immovpropinadeqcons562x" Or EFRS.Fields("city").Value & "" = "anyotherpropwithoutcons562x" Or EFRS.Fields("city").Value & "" = "anyotherpropinadeqcons562x" Or EFRS.Fields("city").Value & "" = "Tot562x" Then
                                DR_OthersGrossDtls.Item("SourceDescription") = EFRS.Fields("city").Value & ""
                            ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
                                DR_OthersGrossDtls.Item("SourceDescription") = "Others"
                                DR_OthersGrossDtls.Item("OtherSourceDesc") = EFRS.Fields("name").Value & ""
                            End If

                            ' The amount is copied whatever description was chosen.
                            DR_OthersGrossDtls.Item("SourceAmount") = Val(EFRS.Fields("Fig_1").Value & "")
                            DR_OthersGrossDtls.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                            DT_OthersGrossDtls.Rows.Add(DR_OthersGrossDtls)
                            EFRS.MoveNext()
                        Loop
                    End If
                    EFRS.Close()
                End If

                'Deduction Details by owner of race horse (NOT SHOWN IN PDF)'
                Dim DR_Deductions As DataRow
                DR_Deductions = DT_Deductions.NewRow
                ' Added whenever the gate above passed, regardless of year. The three amounts are
                ' copied without being recomputed, so the total is not checked against the parts.
                DR_Deductions.Item("Expenses") = Val(RSOT.Fields("fig_3010").Value & "")
                DR_Deductions.Item("Depreciation") = Val(RSOT.Fields("fig_3015").Value & "")
                DR_Deductions.Item("TotDeductions") = Val(RSOT.Fields("fig_3020").Value & "")
                DR_Deductions.Item("IncOthThanOwnRaceHorse_Id") = Val("28")
                DT_Deductions.Rows.Add(DR_Deductions)

                'Income Details from owners of race horse  (NOT SHOWN IN PDF)'
                Dim DR_IncFromOwnHorse As DataRow
                DR_IncFromOwnHorse = DT_IncFromOwnHorse.NewRow
                ' These are straight copies as well; BalanceOwnRaceHorse is taken from fig_476
                ' rather than derived from receipts minus deduction.
                DR_IncFromOwnHorse.Item("Receipts") = Val(RSOT.Fields("fig_474").Value & "")
                DR_IncFromOwnHorse.Item("DeductSec57") = Val(RSOT.Fields("fig_475").Value & "")
                DR_IncFromOwnHorse.Item("BalanceOwnRaceHorse") = Val(RSOT.Fields("fig_476").Value & "")
                DR_IncFromOwnHorse.Item("ScheduleOS_Id") = Val("27")
                If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ' Same explicit zeros as on the other income row for 2019 and later.
                    DR_IncFromOwnHorse.Item("AmtNotDeductibleUs58") = 0
                    DR_IncFromOwnHorse.Item("ProfitChargTaxUs59") = 0
                End If
                DT_IncFromOwnHorse.Rows.Add(DR_IncFromOwnHorse)
            End If
        End If
        ' Closed on every path once opened, including when no ret_other row was found.
        RSOT.Close()
        RSOT = Nothing

    End Sub

End Class

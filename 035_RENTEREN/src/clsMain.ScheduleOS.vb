' Fills the "ScheduleOS" table and its linked tables (other-source income, special-rate income,
' gross-income details, deductions, own-race-horse income) in the passed DataSet from database
' rows keyed by Glcode. The year comes from the first four characters of GlYear, and that year
' decides which columns are filled and how. Family pension, the PF111 interest figure and the
' PTIOS figure are read first because the later formulas use them. Everything depends on one
' ret_other row, and the itemised ret_dep1 rows are walked for the detail columns. As a side
' effect, the shared GLOthInc, GLOthIncSp, LOTTInc, BBDAInc and OTH464 values are updated.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports System.Security.Cryptography

Imports Microsoft.VisualBasic.FileIO
Partial Public Class clsMain


	''' <summary>
	''' Needs the six named tables to exist in das; a missing table gives Nothing here and fails at
	''' the first NewRow. If no ret_other row exists for Glcode, no row is added to any table.
	''' </summary>
	Sub ScheduleOS_Details(ByRef das As DataSet)
        Dim TotalFamilyPension As Double = 0
        ' Both strings are cleared on every call so that the "#name^amount" lists built in the
        ' ret_dep1 loop hold only this code's items.
        GLOthInc = ""
        GLOthIncSp = ""
        Dim dtScheduleOS As DataTable = New DataTable
        dtScheduleOS = das.Tables("ScheduleOS")
        Dim drScheduleOS As DataRow
        Dim dtIncomeOT As DataTable = New DataTable
        dtIncomeOT = das.Tables("IncOthThanOwnRaceHorse")
        Dim drIncomeOT As DataRow
        Dim dtDeduction As DataTable = New DataTable
        dtDeduction = das.Tables("Deductions")
        Dim drDeduction As DataRow
        Dim dtOthersGrossDtls As DataTable = New DataTable
        dtOthersGrossDtls = das.Tables("OthersGrossDtls")
        Dim drOthGrossDtls As DataRow
        Dim dtIncChgbaleSplRateOS As DataTable = New DataTable
        dtIncChgbaleSplRateOS = das.Tables("IncChargblSplRateOS")
        Dim drIncChgbaleSplRateOS As DataRow
        Dim dtIncOwnRaceHorse As DataTable = New DataTable
        dtIncOwnRaceHorse = das.Tables("IncFromOwnHorse")
        Dim drIncOwnRaceHorse As DataRow
        Dim RsOth As ADODB.Recordset = New ADODB.Recordset
        ' Client-side static cursors make RecordCount exact, which every "RecordCount > 0" test
        ' below relies on.
        RsOth.CursorLocation = CursorLocationEnum.adUseClient
        Dim RsDep As ADODB.Recordset = New ADODB.Recordset
        RsDep.CursorLocation = CursorLocationEnum.adUseClient

        ' Family pension is read only from 2019 on, so TotalFamilyPension stays 0 in earlier years
        ' and every "+ TotalFamilyPension" below adds nothing there.
        If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
            ' Single quotes in Glcode are doubled so the code can sit inside the quoted SQL
            ' literal.
            RsDep.Open("select * from ret_dep1 where city = 'Family Pension' and code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RsDep.RecordCount > 0 Then
                RsDep.MoveFirst()
                ' Only the first matching row's Fig_5 is used. Appending "" turns a DBNull into an
                ' empty string, which Val reads as 0.
                TotalFamilyPension = Val(RsDep.Fields("Fig_5").Value & "")
            End If
            RsDep.Close()
        End If
        Dim TotIntrstSvngsBnk115Bbd As Double = 0
        Dim TotDivIncm115Bbd As Double = 0
        RsOth.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsOth.RecordCount > 0 Then
            RsOth.MoveFirst()
            ' num1 feeds IncChargeableSpecialRates for 2019 and later.
            TotIntrstSvngsBnk115Bbd = Val(RsOth.Fields("num1").Value & "")
            TotDivIncm115Bbd = Val(RsOth.Fields("num2").Value & "")

        End If
        RsOth.Close()
        Dim TotTemp315bbd As Double = 0
        RsOth.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and  type  = 'PTIOS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsOth.RecordCount > 0 Then
            RsOth.MoveFirst()
            ' Used only as NatofPassThrghIncome from 2020 on.
            TotTemp315bbd = Val(RsOth.Fields("num1").Value & "")

        End If
        RsOth.Close()

        RsOth.Open("select * from ret_other where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RsOth.RecordCount > 0 Then
            ' Only the first ret_other row is used, and every fig_* value below comes from it.
            RsOth.MoveFirst()
            ' From 2012 on the rows are always built. Before 2012 they are built only when fig_new
            ' is nonzero.
            If Val(RsOth.Fields("fig_new").Value & "") <> 0 Or Val(Mid$(GlYear, 1, 4)) >= 2012 Then
                drScheduleOS = dtScheduleOS.NewRow
                If Val(Mid$(GlYear, 1, 4)) < 2014 Then
                    drScheduleOS("WinLottRacePuzz") = Val(RsOth.Fields("fig_477").Value & "")
                End If
                drScheduleOS("TotOthSrcNoRaceHorse") = Val(RsOth.Fields("fig_new").Value & "")
                If Val(Mid$(GlYear, 1, 4)) >= 2012 Then
                    If Val(RsOth.Fields("fig_499").Value & "") > 0 Then
                        ' Zero or negative fig_499 is stored as 0.
                        drScheduleOS("IncChargeable") = Val(RsOth.Fields("fig_499").Value & "")
                    Else
                        drScheduleOS("IncChargeable") = 0
                    End If
                End If
                ' These fixed ids link the child rows to their parents: 27 joins the ScheduleOS
                ' and IncFromOwnHorse rows, and 28 joins the deduction, special-rate and details
                ' rows to the IncOthThanOwnRaceHorse row. The column name on the next line depends
                ' on ITRNO.
                drScheduleOS("ScheduleOS_Id") = Val("27")
                drScheduleOS(ITRNO & "_Id") = Val("1")
                dtScheduleOS.Rows.Add(drScheduleOS)


                drIncomeOT = dtIncomeOT.NewRow
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    ' Normal-rate gross is the total (fig_470) minus the five special-rate
                    ' amounts, plus family pension. Example: 100000 − 5000 (bbd) − 10000 (477) +
                    ' 15000 pension = 100000.
                    drIncomeOT("GrossIncChrgblTaxAtAppRate") = Val(RsOth.Fields("fig_470").Value & "") - Val(RsOth.Fields("fig_bbd").Value & "") - Val(RsOth.Fields("fig_477").Value & "") - Val(RsOth.Fields("fig_o1").Value & "") - Val(RsOth.Fields("fig_bbe").Value & "") - Val(RsOth.Fields("fig_bbf").Value & "") + TotalFamilyPension

                    ' Special-rate total is the same five amounts plus the PF111 num1 figure.
                    ' Family pension is not included here.
                    drIncomeOT("IncChargeableSpecialRates") = Val(RsOth.Fields("fig_477").Value & "") + Val(RsOth.Fields("fig_o1").Value & "") + Val(RsOth.Fields("fig_bbd").Value & "") + Val(RsOth.Fields("fig_bbe").Value & "") + Val(RsOth.Fields("fig_bbf").Value & "") + TotIntrstSvngsBnk115Bbd

                End If
                drIncomeOT("DividendGross") = Val(RsOth.Fields("fig_460").Value & "")
                drIncomeOT("InterestGross") = Val(RsOth.Fields("fig_461").Value & "")
                If Val(Mid$(GlYear, 1, 4)) >= 2018 Then
                    drIncomeOT("IntrstFrmSavingBank") = Val(RsOth.Fields("fig_intt1").Value & "")
                    drIncomeOT("IntrstFrmTermDeposit") = Val(RsOth.Fields("fig_intt2").Value & "")
                    drIncomeOT("IntrstFrmIncmTaxRefund") = Val(RsOth.Fields("fig_intt3").Value & "")
                    ' The pass-through figure is written only from 2020, inside the 2018-and-later
                    ' block.
                    If Val(Mid$(GlYear, 1, 4)) >= 2020 Then drIncomeOT("NatofPassThrghIncome") = TotTemp315bbd
                    drIncomeOT("IntrstFrmOthers") = Val(RsOth.Fields("fig_intt4").Value & "")
                End If
                drIncomeOT("RentFromMachPlantBldgs") = Val(RsOth.Fields("fig_462").Value & "")
                ' OthersGross has three forms. Before 2015 it is fig_464 alone. From 2015 to 2018
                ' it is fig_464 plus the four other special-rate figures. From 2019 it is fig_bbd
                ' alone, with fig_464 less lottery income going to AnyOtherIncome, which is
                ' adjusted further after the ret_dep1 loop.
                If Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    If Val(Mid$(GlYear, 1, 4)) >= 2015 Then
                        drIncomeOT("OthersGross") = Val(RsOth.Fields("fig_464").Value & "") + Val(RsOth.Fields("fig_O1").Value & "") _
                                                    + Val(RsOth.Fields("fig_bbd").Value & "") + Val(RsOth.Fields("fig_bbe").Value & "") _
                                                    + Val(RsOth.Fields("fig_bbf").Value & "")
                    Else
                        drIncomeOT("OthersGross") = Val(RsOth.Fields("fig_464").Value & "")
                    End If
                Else
                    drIncomeOT("OthersGross") = Val(RsOth.Fields("fig_bbd").Value & "")
                    drIncomeOT("AnyOtherIncome") = Val(RsOth.Fields("fig_464").Value & "") - Val(RsOth.Fields("fig_477").Value & "")
                End If

                If Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    drIncomeOT("TotalOSGross") = Val(RsOth.Fields("fig_470").Value & "")
                End If
                drIncomeOT("BalanceNoRaceHorse") = Val(RsOth.Fields("fig_473").Value & "")
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    drIncomeOT("AmtNotDeductibleUs58") = 0
                    drIncomeOT("ProfitChargTaxUs59") = 0
                End If
                ' Before 2019 the normal-rate amount goes in this column. From 2019 it goes in
                ' GrossIncChrgblTaxAtAppRate instead.
                If Val(Mid$(GlYear, 1, 4)) >= 2014 And Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    drIncomeOT("GrossAmtChargblNormalRate") = Val(RsOth.Fields("fig_470").Value & "") - Val(RsOth.Fields("fig_477").Value & "") - Val(RsOth.Fields("fig_o1").Value & "") - Val(RsOth.Fields("fig_bbd").Value & "") - Val(RsOth.Fields("fig_bbe").Value & "") - Val(RsOth.Fields("fig_bbf").Value & "")

                End If
                drIncomeOT("IncOthThanOwnRaceHorse_Id") = Val("28")
                drIncomeOT("ScheduleOS_Id") = Val("27")

                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then

                    ' This query selects all OTHS1 items for the code, including the Family
                    ' Pension row read at the start.
                    RsDep.Open("select * from ret_dep1 where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RsDep.RecordCount > 0 Then
                        RsDep.MoveFirst()
                        While Not RsDep.EOF
                            ' The city field picks the target column. The five "without/inadequate
                            ' consideration" items also add to OTH464; Tot562x does not. Unmatched
                            ' rows are split by name into the two "#name^amount" strings.
                            Select Case RsDep.Fields("city").Value & ""
                                Case "Tot562x"
                                    drIncomeOT("Tot562x") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "aggrtvaluewithoutcons562x"
                                    drIncomeOT("Aggrtvaluewithoutcons562x") = Val(RsDep.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(RsDep.Fields("Fig_1").Value & "")
                                Case "immovpropwithoutcons562x"
                                    drIncomeOT("Immovpropwithoutcons562x") = Val(RsDep.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(RsDep.Fields("Fig_1").Value & "")
                                Case "immovpropinadeqcons562x"
                                    drIncomeOT("Immovpropinadeqcons562x") = Val(RsDep.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(RsDep.Fields("Fig_1").Value & "")
                                Case "anyotherpropwithoutcons562x"
                                    drIncomeOT("Anyotherpropwithoutcons562x") = Val(RsDep.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(RsDep.Fields("Fig_1").Value & "")
                                Case "anyotherpropinadeqcons562x"
                                    drIncomeOT("Anyotherpropinadeqcons562x") = Val(RsDep.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Winnings from lotteries, crossword puzzles etc."
                                    LOTTInc = Val(RsDep.Fields("Fig_1").Value & "")
                                    drIncomeOT("LtryPzzlChrgblUs115BB") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Undisclosed Source"
                                    drIncomeOT("IncChrgblUs115BBE") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Cash Credit u/s 68"
                                    drIncomeOT("CashCreditsUs68") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Unexplained Investments u/s 69"
                                    drIncomeOT("UnExplndInvstmntsUs69") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Unexplained Money etc. u/s 69A"
                                    drIncomeOT("UnExplndMoneyUs69A") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Undisclosed investments etc. u/s 69B"
                                    drIncomeOT("UnDsclsdInvstmntsUs69B") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Unexplained Expenditure etc. us/ 69C"
                                    drIncomeOT("UnExplndExpndtrUs69C") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Amount borrowed or repaid on hundi u/s 69D"
                                    drIncomeOT("AmtBrwdRepaidOnHundiUs69D") = Val(RsDep.Fields("Fig_1").Value & "")
                                Case "Family Pension"
                                    ' The item's Fig_1 is added to the Fig_5 read earlier from the
                                    ' first Family Pension row.
                                    drIncomeOT("FamilyPension") = Val(RsDep.Fields("Fig_1").Value & "") + TotalFamilyPension
                                Case Else
                                    If RsDep.Fields("name").Value & "" = "5BBDA" Then
                                        ' Example: rows named Gift (2000) and Royalty (500) make
                                        ' GLOthInc "#Gift^2000#Royalty^500". Only a row named
                                        ' exactly "5BBDA" goes to GLOthIncSp instead, and it also
                                        ' sets BBDAInc, so the last such row wins.
                                        GLOthIncSp = GLOthIncSp & "#" & RsDep.Fields("name").Value & "^" & "" & Val(RsDep.Fields("Fig_1").Value & "")
                                        BBDAInc = Val(RsDep.Fields("Fig_1").Value & "")
                                    Else
                                        GLOthInc = GLOthInc & "#" & RsDep.Fields("name").Value & "^" & "" & Val(RsDep.Fields("Fig_1").Value & "")
                                    End If
                            End Select
                            RsDep.MoveNext()
                        End While
                    End If
                    RsDep.Close()
                End If
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    ' The value is read back from the row and adjusted. Example: fig_464 50000 −
                    ' fig_477 10000 = 40000, minus 8000 of 562x items = 32000, plus 15000 pension
                    ' = 47000. This must run after the loop so that OTH464 includes the items.
                    drIncomeOT("AnyOtherIncome") = Val(drIncomeOT("AnyOtherIncome")) - OTH464 + TotalFamilyPension
                End If
                dtIncomeOT.Rows.Add(drIncomeOT)

                ' This single special-rate row exists only for 2014–2018. The three dividend
                ' columns are filled only from 2017.
                If Val(Mid$(GlYear, 1, 4)) >= 2014 And Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    drIncChgbaleSplRateOS = dtIncChgbaleSplRateOS.NewRow
                    drIncChgbaleSplRateOS("WinningFrmLotteries") = Val(RsOth.Fields("fig_477").Value & "")
                    If Val(Mid$(GlYear, 1, 4)) >= 2017 Then
                        drIncChgbaleSplRateOS("DividendIncome115BBDA") = Val(RsOth.Fields("fig_bbd").Value & "")
                        drIncChgbaleSplRateOS("DividendIncome115BBE") = Val(RsOth.Fields("fig_bbe").Value & "")
                        drIncChgbaleSplRateOS("DividendIncome115BBF") = Val(RsOth.Fields("fig_bbf").Value & "")
                    End If
                    drIncChgbaleSplRateOS("SecXIIOth") = Val(RsOth.Fields("fig_o1").Value & "")
                    drIncChgbaleSplRateOS("TotalOSGrossChargblSplRate") = Val(RsOth.Fields("fig_477").Value & "") + Val(RsOth.Fields("fig_o1").Value & "") + Val(RsOth.Fields("fig_bbd").Value & "") + Val(RsOth.Fields("fig_bbe").Value & "") + Val(RsOth.Fields("fig_bbf").Value & "")
                    drIncChgbaleSplRateOS("IncOthThanOwnRaceHorse_Id") = Val("28")
                    dtIncChgbaleSplRateOS.Rows.Add(drIncChgbaleSplRateOS)
                End If

                ' For 2013–2018, each OTHS1 item becomes one details row. It reads the same
                ' ret_dep1 rows as the 2019 loop, but those two year ranges never overlap.
                If Val(Mid$(GlYear, 1, 4)) >= 2013 And Val(Mid$(GlYear, 1, 4)) < 2019 Then
                    RsDep.Open("select * from ret_dep1 where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RsDep.RecordCount > 0 Then
                        RsDep.MoveFirst()
                        While Not RsDep.EOF
                            drOthGrossDtls = dtOthersGrossDtls.NewRow
                            drOthGrossDtls("SourceDescription") = RsDep.Fields("name").Value & ""
                            If RsDep.Fields("name").Value & "" = "Winnings from lotteries, crossword puzzles etc." Then
                                ' Lottery, undisclosed-source (2015 on) and 5BBDA (2017 on) items
                                ' get fixed codes. Section-number names and the 562x city keys
                                ' pass through unchanged.
                                drOthGrossDtls("SourceDescription") = "5BB"
                            ElseIf RsDep.Fields("name").Value & "" = "Undisclosed Source" And Val(Mid$(GlYear, 1, 4)) >= 2015 Then
                                drOthGrossDtls("SourceDescription") = "5BBE"
                            ElseIf RsDep.Fields("name").Value & "" = "5BBDA" And Val(Mid$(GlYear, 1, 4)) >= 2017 Then
                                drOthGrossDtls("SourceDescription") = "5BBDA"
                            ElseIf RsDep.Fields("name").Value & "" = "68" Or RsDep.Fields("name").Value & "" = "69" Or RsDep.Fields("name").Value & "" = "69A" Or RsDep.Fields("name").Value & "" = "69B" Or RsDep.Fields("name").Value & "" = "69C" Or RsDep.Fields("name").Value & "" = "69D" Then
                                drOthGrossDtls("SourceDescription") = RsDep.Fields("name").Value & ""
                            ElseIf RsDep.Fields("city").Value & "" = "aggrtvaluewithoutcons562x" Or RsDep.Fields("city").Value & "" = "immovpropwithoutcons562x" Or RsDep.Fields("city").Value & "" = "immovpropinadeqcons562x" Or RsDep.Fields("city").Value & "" = "anyotherpropwithoutcons562x" Or RsDep.Fields("city").Value & "" = "anyotherpropinadeqcons562x" Or RsDep.Fields("city").Value & "" = "Tot562x" Then
                                drOthGrossDtls("SourceDescription") = RsDep.Fields("city").Value & ""
                            Else
                                ' Other items become "Others" with the name in OtherSourceDesc
                                ' only from 2014. In 2013 the description stays as the raw name
                                ' set above.
                                If Val(Mid$(GlYear, 1, 4)) >= 2014 Then
                                    drOthGrossDtls("SourceDescription") = "Others"
                                    drOthGrossDtls("OtherSourceDesc") = RsDep.Fields("name").Value & ""
                                End If
                            End If
                            drOthGrossDtls("SourceAmount") = Val(RsDep.Fields("Fig_1").Value & "")
                            drOthGrossDtls("IncOthThanOwnRaceHorse_Id") = Val("28")
                            dtOthersGrossDtls.Rows.Add(drOthGrossDtls)
                            RsDep.MoveNext()
                        End While
                    End If
                    RsDep.Close()
                End If
                drDeduction = dtDeduction.NewRow
                drDeduction("Expenses") = Val(RsOth.Fields("fig_3010").Value & "")
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    drDeduction("DeductionUs57iia") = TotalFamilyPension
                End If
                drDeduction("Depreciation") = Val(RsOth.Fields("fig_3015").Value & "")
                ' Family pension is both its own deduction and part of the total. Before 2019 it
                ' is 0, so the total is fig_3020 alone.
                drDeduction("TotDeductions") = Val(RsOth.Fields("fig_3020").Value & "") + TotalFamilyPension
                drDeduction("IncOthThanOwnRaceHorse_Id") = Val("28")
                dtDeduction.Rows.Add(drDeduction)

                ' The own-race-horse row is always added with the others and uses fig_474, fig_475
                ' and fig_476.
                drIncOwnRaceHorse = dtIncOwnRaceHorse.NewRow
                drIncOwnRaceHorse("Receipts") = Val(RsOth.Fields("fig_474").Value & "")
                drIncOwnRaceHorse("DeductSec57") = Val(RsOth.Fields("fig_475").Value & "")
                drIncOwnRaceHorse("BalanceOwnRaceHorse") = Val(RsOth.Fields("fig_476").Value & "")
                If Val(Mid$(GlYear, 1, 4)) >= 2019 Then
                    drIncOwnRaceHorse("AmtNotDeductibleUs58") = 0
                    drIncOwnRaceHorse("ProfitChargTaxUs59") = 0
                End If
                drIncOwnRaceHorse("ScheduleOS_Id") = Val("27")
                dtIncOwnRaceHorse.Rows.Add(drIncOwnRaceHorse)
            End If
        End If
        ' This closes the ret_other recordset, which is open whether or not a row was found. Each
        ' RsDep open above is closed within its own block.
        RsOth.Close()
        RsOth = Nothing

    End Sub

End Class

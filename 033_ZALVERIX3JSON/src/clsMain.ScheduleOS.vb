' Copies one client's other-source income figures from the database into six tables of the passed
' DataSet. Fields are chosen by the assessment year in the first four characters of Glyear. Glcode
' keys every query: the recordset rs holds the main ret_other figures, rp walks the OTHS1 detail
' rows of ret_dep1, and efile rows add lottery and pass-through amounts. The same year test is
' repeated before most fields, so one call yields the column set of that year's layout. The class
' fields GLOthInc, GLOthIncSP, OTH464, LOTTInc and BBDAInc carry results to other members of
' clsMain.
Imports System
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data
Imports System.Math
Imports SHDocVw
Partial Public Class clsMain

    ''' <summary>
    ''' Expects das to already hold tables named ScheduleOS, IncOthThanOwnRaceHorse, Deductions,
    ''' OthersGrossDtls, IncChargblSplRateOS and IncFromOwnHorse with the columns written below. It
    ''' adds at most one row to each table except OthersGrossDtls, which gets one row per detail
    ''' record. When ret_other has no row for Glcode, no row is added anywhere.
    ''' </summary>
    Public Sub ScheduleOS_Details(ByRef das As DataSet)

        ' Stays 0 for years before 2019 or when no Family Pension row exists, so every later "+
        ' OthFamPenTax" changes nothing in those cases.
        Dim OthFamPenTax As Double = 0
        ' Cleared on each call because the detail loop below only appends "#name^amount" entries
        ' to these strings.
        GLOthInc = "" : GLOthIncSP = ""
        ' The new DataTable is replaced at once by the DataSet's own table, so rows added through
        ' these variables land in das itself.
        Dim dtScheduleOS As New DataTable                                                   ' ScheduleOS
        dtScheduleOS = das.Tables("ScheduleOS")
        Dim drScheduleOS As DataRow
        Dim dtIncOthThanOwnRaceHorse As New DataTable                                       ' IncOthThanOwnRaceHorse
        dtIncOthThanOwnRaceHorse = das.Tables("IncOthThanOwnRaceHorse")
        Dim drIncOthThanOwnRaceHorse As DataRow
        Dim dtDeductions As New DataTable                                                   ' Deductions
        dtDeductions = das.Tables("Deductions")
        Dim drDeductions As DataRow
        Dim dtOthersGrossDtls As New DataTable                                       ' OthersGrossDtls
        dtOthersGrossDtls = das.Tables("OthersGrossDtls")
        Dim drOthersGrossDtls As DataRow
        Dim dtIncChargblSplRateOS As New DataTable                                       ' IncChargblSplRateOS
        dtIncChargblSplRateOS = das.Tables("IncChargblSplRateOS")
        Dim drIncChargblSplRateOS As DataRow
        Dim dtIncFromOwnHorse As New DataTable                                       ' IncFromOwnHorse
        dtIncFromOwnHorse = das.Tables("IncFromOwnHorse")
        Dim drIncFromOwnHorse As DataRow
        ' rs holds the single ret_other row that every later block reads from, so it stays open
        ' until the end; it is first reused briefly for the efile lookups. Client-side cursors
        ' give a real RecordCount, which the "> 0" tests rely on.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim rp As New ADODB.Recordset
        rp.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        'Family Pension
        If Val(Mid(Glyear, 1, 4)) >= 2019 Then
            ' Doubling single quotes keeps a quote in Glcode from ending the SQL literal. Only the
            ' first Family Pension row by slno is read, and its Fig_5 becomes the amount added
            ' back into several totals below.
            rp.Open("select * from ret_dep1 where city = 'Family Pension' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rp.RecordCount > 0 Then
                rp.MoveFirst()
                OthFamPenTax = Val(rp.Fields("Fig_5").Value & "")
            End If
            rp.Close()
        End If

        Dim WinLottRacePuzz As Double = 0
        Dim compnumlist As Double = 0
        ' Only num1 and num2 of the first PF111 row are taken; num1 is later added into the
        ' 2019-onward special-rate total.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            WinLottRacePuzz = Val(rs.Fields("num1").Value & "")
            compnumlist = Val(rs.Fields("num2").Value & "")
        End If
        rs.Close()


        '5BBDA
        Dim DividendInc As Double = 0
        ' num1 of the first PTIOS row feeds NatofPassThrghIncome for 2020 onwards.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PTIOS'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            DividendInc = Val(rs.Fields("num1").Value & "")
        End If
        rs.Close()

        ' Every figure read below comes from the first ret_other row for the client; further rows
        ' are ignored. Appending "" to a field turns a null into an empty string, so Val gives 0.
        rs.Open("select * from ret_other where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Before 2012 a zero fig_new means nothing is written to any table; from 2012 the rows
            ' are written even when all figures are zero.
            If Val(rs.Fields("fig_new").Value & "") <> 0 Or Val(Mid(Glyear, 1, 4)) >= 2012 Then
                drScheduleOS = dtScheduleOS.NewRow
                If Val(Mid(Glyear, 1, 4)) < 2014 Then
                    drScheduleOS("WinLottRacePuzz") = Val(rs.Fields("fig_477").Value & "")                                                                          'WinLottRacePuzz
                End If
                drScheduleOS("TotOthSrcNoRaceHorse") = Val(rs.Fields("fig_new").Value & "")                                                                 'TotOthSrcNoRaceHorse	
                If Val(Mid(Glyear, 1, 4)) >= 2012 Then
                    drScheduleOS("IncChargeable") = Val(rs.Fields("fig_499").Value & "")
                End If
                ' Fixed ids link the tables: ScheduleOS rows use 27 and IncOthThanOwnRaceHorse
                ' rows use 28, and the child rows below carry the same numbers. The column for the
                ' parent id is named from ITRNO plus "_Id".
                drScheduleOS("ScheduleOS_Id") = Val("27")
                drScheduleOS(ITRNO & "_Id") = Val("1")
                dtScheduleOS.Rows.Add(drScheduleOS)

                drIncOthThanOwnRaceHorse = dtIncOthThanOwnRaceHorse.NewRow
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    ' Normal-rate income is the total less every special-rate part, plus
                    ' OthFamPenTax. Example: fig_470 100000, fig_477 10000, fig_bbd 5000, other
                    ' parts 0 and OthFamPenTax 15000 give 100000 - 10000 - 5000 + 15000 = 100000.
                    drIncOthThanOwnRaceHorse("GrossIncChrgblTaxAtAppRate") = Val(rs.Fields("fig_470").Value & "") - Val(rs.Fields("fig_477").Value & "") - Val(rs.Fields("fig_bbd").Value & "") - Val(rs.Fields("fig_o1").Value & "") - Val(rs.Fields("fig_bbe").Value & "") - Val(rs.Fields("fig_bbf").Value & "") + OthFamPenTax
                    ' The same parts summed, plus WinLottRacePuzz. With the example above and
                    ' WinLottRacePuzz 2000 this is 10000 + 5000 + 2000 = 17000.
                    drIncOthThanOwnRaceHorse("IncChargeableSpecialRates") = Val(rs.Fields("fig_477").Value & "") + Val(rs.Fields("fig_o1").Value & "") + Val(rs.Fields("fig_bbd").Value & "") + Val(rs.Fields("fig_bbe").Value & "") + Val(rs.Fields("fig_bbf").Value & "") + WinLottRacePuzz
                End If
                drIncOthThanOwnRaceHorse("DividendGross") = Val(rs.Fields("fig_460").Value & "")                                                                'DividendGross
                drIncOthThanOwnRaceHorse("InterestGross") = Val(rs.Fields("fig_461").Value & "")                                                                'InterestGross

                If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                    drIncOthThanOwnRaceHorse("IntrstFrmSavingBank") = Val(rs.Fields("fig_intt1").Value & "")
                    drIncOthThanOwnRaceHorse("IntrstFrmTermDeposit") = Val(rs.Fields("fig_intt2").Value & "")
                    drIncOthThanOwnRaceHorse("IntrstFrmIncmTaxRefund") = Val(rs.Fields("fig_intt3").Value & "")
                    If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                        drIncOthThanOwnRaceHorse("NatofPassThrghIncome") = DividendInc
                    End If
                    drIncOthThanOwnRaceHorse("IntrstFrmOthers") = Val(rs.Fields("fig_intt4").Value & "")
                End If

                drIncOthThanOwnRaceHorse("RentFromMachPlantBldgs") = Val(rs.Fields("fig_462").Value & "")                                                       'RentFromMachPlantBldgs
                ' OthersGross changes meaning by year. Before 2015 it is fig_464 alone, and for
                ' 2015 to 2018 it is fig_464 plus the special-rate parts. From 2019 it is only
                ' fig_bbd, and fig_464 less lottery winnings moves to AnyOtherIncome.
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    If Val(Mid(Glyear, 1, 4)) >= 2015 Then
                        drIncOthThanOwnRaceHorse("OthersGross") = Val(rs.Fields("fig_464").Value & "") + Val(rs.Fields("fig_O1").Value & "") + Val(rs.Fields("fig_bbd").Value & "") + Val(rs.Fields("fig_bbe").Value & "") + Val(rs.Fields("fig_bbf").Value & "")
                    Else
                        drIncOthThanOwnRaceHorse("OthersGross") = Val(rs.Fields("fig_464").Value & "")
                    End If
                Else                                                                   'OthersGross
                    drIncOthThanOwnRaceHorse("OthersGross") = Val(rs.Fields("fig_bbd").Value & "")                                                                'OthersGross
                    ' Provisional value. After the detail loop it is reduced by OTH464 and raised
                    ' by OthFamPenTax, before the row is added.
                    drIncOthThanOwnRaceHorse("AnyOtherIncome") = Val(rs.Fields("fig_464").Value & "") - Val(rs.Fields("fig_477").Value & "")
                End If
                If Val(Mid(Glyear, 1, 4)) < 2019 Then
                    drIncOthThanOwnRaceHorse("TotalOSGross") = Val(rs.Fields("fig_470").Value & "")                                                             'TotalOSGross
                End If
                drIncOthThanOwnRaceHorse("BalanceNoRaceHorse") = Val(rs.Fields("fig_473").Value & "")                                                           'BalanceNoRaceHorse
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    drIncOthThanOwnRaceHorse("AmtNotDeductibleUs58") = 0
                    drIncOthThanOwnRaceHorse("ProfitChargTaxUs59") = 0
                End If
                ' For 2014 to 2018 the normal-rate amount uses the same subtraction as the 2019
                ' formula but does not add OthFamPenTax.
                If Val(Mid(Glyear, 1, 4)) >= 2014 And Val(Mid(Glyear, 1, 4)) < 2019 Then
                    drIncOthThanOwnRaceHorse("GrossAmtChargblNormalRate") = Val(rs.Fields("fig_470").Value & "") - Val(rs.Fields("fig_477").Value & "") - Val(rs.Fields("fig_o1").Value & "") - Val(rs.Fields("fig_bbd").Value & "") - Val(rs.Fields("fig_bbe").Value & "") - Val(rs.Fields("fig_bbf").Value & "") 'GrossAmtChargblNormalRate
                End If
                drIncOthThanOwnRaceHorse("IncOthThanOwnRaceHorse_Id") = Val("28")               'Old                                                                      
                drIncOthThanOwnRaceHorse("ScheduleOS_Id") = Val("27")                           'Old

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    '5BBDA
                    ' ======================== family pension ===================================
                    rp.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    ' Every OTHS1 detail row is read in slno order, including the Family Pension
                    ' row already used for OthFamPenTax.
                    If rp.RecordCount > 0 Then
                        rp.MoveFirst()
                        ' Each row is routed by its city field. Known categories write their own
                        ' column, so a repeated category keeps only the last row's amount. The
                        ' five 562x property categories other than Tot562x also add to OTH464, on
                        ' top of whatever it held when the method was entered.
                        Do While rp.EOF = False
                            Select Case (rp.Fields("city").Value & "")
                                Case "Tot562x"
                                    drIncOthThanOwnRaceHorse("Tot562x") = Val(rp.Fields("Fig_1").Value & "")
                                Case "aggrtvaluewithoutcons562x"
                                    drIncOthThanOwnRaceHorse("Aggrtvaluewithoutcons562x") = Val(rp.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(rp.Fields("Fig_1").Value & "")
                                Case "immovpropwithoutcons562x"
                                    drIncOthThanOwnRaceHorse("Immovpropwithoutcons562x") = Val(rp.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(rp.Fields("Fig_1").Value & "")
                                Case "immovpropinadeqcons562x"
                                    drIncOthThanOwnRaceHorse("Immovpropinadeqcons562x") = Val(rp.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(rp.Fields("Fig_1").Value & "")
                                Case "anyotherpropwithoutcons562x"
                                    drIncOthThanOwnRaceHorse("Anyotherpropwithoutcons562x") = Val(rp.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(rp.Fields("Fig_1").Value & "")
                                Case "anyotherpropinadeqcons562x"
                                    drIncOthThanOwnRaceHorse("Anyotherpropinadeqcons562x") = Val(rp.Fields("Fig_1").Value & "")
                                    OTH464 = OTH464 + Val(rp.Fields("Fig_1").Value & "")
                                Case "Winnings from lotteries, crossword puzzles etc."
                                    drIncOthThanOwnRaceHorse("LtryPzzlChrgblUs115BB") = Val(rp.Fields("Fig_1").Value & "")
                                    ' LOTTInc keeps the last lottery row's amount rather than a
                                    ' sum.
                                    LOTTInc = Val(rp.Fields("Fig_1").Value & "")
                                Case "Undisclosed Source"
                                    drIncOthThanOwnRaceHorse("IncChrgblUs115BBE") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Cash Credit u/s 68"
                                    drIncOthThanOwnRaceHorse("CashCreditsUs68") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Unexplained Investments u/s 69"
                                    drIncOthThanOwnRaceHorse("UnExplndInvstmntsUs69") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Unexplained Money etc. u/s 69A"
                                    drIncOthThanOwnRaceHorse("UnExplndMoneyUs69A") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Undisclosed investments etc. u/s 69B"
                                    drIncOthThanOwnRaceHorse("UnDsclsdInvstmntsUs69B") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Unexplained Expenditure etc. us/ 69C"
                                    drIncOthThanOwnRaceHorse("UnExplndExpndtrUs69C") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Amount borrowed or repaid on hundi u/s 69D"
                                    drIncOthThanOwnRaceHorse("AmtBrwdRepaidOnHundiUs69D") = Val(rp.Fields("Fig_1").Value & "")
                                Case "Family Pension"
                                    ' The stored family pension is the entered Fig_1 plus the
                                    ' Fig_5 amount read earlier.
                                    drIncOthThanOwnRaceHorse("FamilyPension") = Val(rp.Fields("Fig_1").Value & "") + OthFamPenTax
                                Case Else
                                    ' Rows with an unrecognised city are listed by name, each as
                                    ' "#name^amount": a name of 5BBDA goes to GLOthIncSP and any
                                    ' other name to GLOthInc. Example: rows "Interest" 1200 and
                                    ' "Gift" 500 give GLOthInc "#Interest^1200#Gift^500". BBDAInc
                                    ' keeps only the last 5BBDA amount.
                                    If rp.Fields("name").Value & "" = "5BBDA" Then
                                        GLOthIncSP = (GLOthIncSP & "#") & rp.Fields("name").Value & "^" & "" & Val((rp.Fields("Fig_1").Value & ""))
                                        BBDAInc = Val((rp.Fields("Fig_1").Value & ""))
                                    Else
                                        GLOthInc = (GLOthInc & "#") & rp.Fields("name").Value & "^" & "" & Val((rp.Fields("Fig_1").Value & ""))
                                    End If
                            End Select
                            rp.MoveNext()
                        Loop
                    End If
                    rp.Close()
                End If

                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    ' Example: fig_464 50000 and fig_477 10000 gave 40000. With OTH464 8000 and
                    ' OthFamPenTax 15000 the stored value becomes 40000 - 8000 + 15000 = 47000.
                    drIncOthThanOwnRaceHorse("AnyOtherIncome") = Val(drIncOthThanOwnRaceHorse("AnyOtherIncome")) - OTH464 + OthFamPenTax
                End If
                dtIncOthThanOwnRaceHorse.Rows.Add(drIncOthThanOwnRaceHorse)
                ' From 2014 to 2018 the special-rate parts get their own row, linked to id 28. Its
                ' total is the same five-part sum the 2019 layout stores in
                ' IncChargeableSpecialRates, but without WinLottRacePuzz.
                If Val(Mid(Glyear, 1, 4)) >= 2014 And Val(Mid(Glyear, 1, 4)) < 2019 Then
                    drIncChargblSplRateOS = dtIncChargblSplRateOS.NewRow
                    drIncChargblSplRateOS("WinningFrmLotteries") = Val(rs.Fields("fig_477").Value & "") 'WinningFrmLotteries	decimal
                    If Val(Mid(Glyear, 1, 4)) >= 2017 Then
                        drIncChargblSplRateOS("DividendIncome115BBDA") = Val(rs.Fields("fig_bbd").Value & "")
                        drIncChargblSplRateOS("DividendIncome115BBE") = Val(rs.Fields("fig_bbe").Value & "")
                        drIncChargblSplRateOS("DividendIncome115BBF") = Val(rs.Fields("fig_bbf").Value & "")
                    End If
                    drIncChargblSplRateOS("SecXIIOth") = Val(rs.Fields("fig_o1").Value & "") 'SecXIIOth	decimal
                    drIncChargblSplRateOS("TotalOSGrossChargblSplRate") = Val(rs.Fields("fig_477").Value & "") + Val(rs.Fields("fig_o1").Value & "") + Val(rs.Fields("fig_bbd").Value & "") + Val(rs.Fields("fig_bbe").Value & "") + Val(rs.Fields("fig_bbf").Value & "") 'TotalOSGrossChargblSplRate	decimal
                    drIncChargblSplRateOS("IncOthThanOwnRaceHorse_Id") = Val("28")

                    If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                        drIncChargblSplRateOS("DividendIncome115BBG") = 0
                    End If
                    dtIncChargblSplRateOS.Rows.Add(drIncChargblSplRateOS)
                End If

                ' From 2013 to 2018 each OTHS1 row becomes its own OthersGrossDtls line instead of
                ' filling named columns.
                If Val(Mid(Glyear, 1, 4)) >= 2013 And Val(Mid(Glyear, 1, 4)) < 2019 Then
                    rp.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If rp.RecordCount > 0 Then
                        rp.MoveFirst()
                        Do While rp.EOF = False
                            drOthersGrossDtls = dtOthersGrossDtls.NewRow
                            ' The name is the default description. The branches below replace it
                            ' with a section code, with the 562x city key, or, from 2014, with
                            ' "Others" while the name moves to OtherSourceDesc. Before 2014 an
                            ' unmatched row keeps its plain name. "Undisclosed Source" before 2015
                            ' and "5BBDA" before 2017 fall through to these later tests.
                            drOthersGrossDtls("SourceDescription") = (rp.Fields("name").Value & "")                                              'Old
                            If (rp.Fields("name").Value & "") = "Winnings from lotteries, crossword puzzles etc." Then
                                drOthersGrossDtls("SourceDescription") = "5BB"
                            ElseIf (rp.Fields("name").Value & "") = "Undisclosed Source" And Val(Mid(Glyear, 1, 4)) >= 2015 Then
                                drOthersGrossDtls("SourceDescription") = "5BBE"
                            ElseIf (rp.Fields("name").Value & "") = "5BBDA" And Val(Mid(Glyear, 1, 4)) >= 2017 Then
                                drOthersGrossDtls("SourceDescription") = "5BBDA"
                            ElseIf (rp.Fields("name").Value & "") = "68" Or (rp.Fields("name").Value & "") = "69" Or (rp.Fields("name").Value & "") = "69A" Or (rp.Fields("name").Value & "") = "69B" Or (rp.Fields("name").Value & "") = "69C" Or (rp.Fields("name").Value & "") = "69D" Then
                                drOthersGrossDtls("SourceDescription") = "" & (rp.Fields("name").Value & "")
                            ElseIf (rp.Fields("city").Value & "") = "aggrtvaluewithoutcons562x" Or (rp.Fields("city").Value & "") = "immovpropwithoutcons562x" Or (rp.Fields("city").Value & "") = "immovpropinadeqcons562x" Or (rp.Fields("city").Value & "") = "anyotherpropwithoutcons562x" Or (rp.Fields("city").Value & "") = "anyotherpropinadeqcons562x" Or (rp.Fields("city").Value & "") = "Tot562x" Then
                                drOthersGrossDtls("SourceDescription") = "" & (rp.Fields("city").Value & "")
                            Else
                                If Val(Mid(Glyear, 1, 4)) >= 2014 Then
                                    drOthersGrossDtls("SourceDescription") = "Others"
                                    drOthersGrossDtls("OtherSourceDesc") = "" & (rp.Fields("name").Value & "")
                                End If
                            End If
                            drOthersGrossDtls("SourceAmount") = Val(rp.Fields("Fig_1").Value & "")
                            drOthersGrossDtls("IncOthThanOwnRaceHorse_Id") = Val("28")                              'Old
                            dtOthersGrossDtls.Rows.Add(drOthersGrossDtls)
                            rp.MoveNext()
                        Loop
                    End If
                    rp.Close()
                End If

                ' TotDeductions adds OthFamPenTax onto fig_3020, matching the DeductionUs57iia
                ' entry written for 2019 onwards. Before 2019 OthFamPenTax is 0, so the stored
                ' total is fig_3020 alone.
                drDeductions = dtDeductions.NewRow
                drDeductions("Expenses") = Val(rs.Fields("fig_3010").Value & "")
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    drDeductions("DeductionUs57iia") = OthFamPenTax
                End If
                drDeductions("Depreciation") = Val(rs.Fields("fig_3015").Value & "")
                drDeductions("TotDeductions") = Val(rs.Fields("fig_3020").Value & "") + OthFamPenTax
                drDeductions("IncOthThanOwnRaceHorse_Id") = Val("28")
                dtDeductions.Rows.Add(drDeductions)

                ' The race-horse income row links to ScheduleOS id 27, not to 28.
                drIncFromOwnHorse = dtIncFromOwnHorse.NewRow
                drIncFromOwnHorse("Receipts") = Val(rs.Fields("fig_474").Value & "")
                drIncFromOwnHorse("DeductSec57") = Val(rs.Fields("fig_475").Value & "")
                drIncFromOwnHorse("BalanceOwnRaceHorse") = Val(rs.Fields("fig_476").Value & "")
                If Val(Mid(Glyear, 1, 4)) >= 2019 Then
                    drIncFromOwnHorse("AmtNotDeductibleUs58") = 0
                    drIncFromOwnHorse("ProfitChargTaxUs59") = 0
                End If
                drIncFromOwnHorse("ScheduleOS_Id") = Val("27")                                                                              'Old
                dtIncFromOwnHorse.Rows.Add(drIncFromOwnHorse)

            End If
        End If
        ' rs is closed only here, after every block that reads the ret_other fields. This also
        ' covers the case where no ret_other row was found.
        rs.Close()
        rs = Nothing
    End Sub

End Class

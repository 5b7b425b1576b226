' Builds the ScheduleOS member of a JSON document for the client in Glcode. It reads rows from the
' ret_dep1, efile and ret_other tables over the shared connection con and passes text fragments to
' WriteJSON in document order. SchOSJSON first gathers amounts into locals and class members: a
' first pass over the OTHS1 rows, a family-pension row, and the PF111 and PTIOS efile rows. Then,
' only if a ret_other row exists, it writes each sub-object from those amounts and that row's fig_
' columns. Some keys are emitted or zero-filled depending on the first four characters of GlYear.
' rsretdep and rsefile are reused for several queries, so each is closed before it is reopened,
' while the ret_other row stays open for the whole writing phase.
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Takes no parameters and returns nothing; it reads Glcode, con and GlYear from the class, and
    ''' its results are the fragments passed to WriteJSON plus the class members it assigns.
    ''' </summary>
    Private Sub SchOSJSON()
        ' Set True only when the second OTHS1 pass writes a Family Pension row; the year check
        ' after that loop uses it to decide whether to emit a zero FamilyPension instead.
        Dim NRIDTMY As Boolean = False
        ' Holds the Tot562x amount, which is later subtracted from AnyOtherIncome.
        Dim Oth562x As Double = 0
        ' Separator prefix for array elements: empty before the first element and "," for every
        ' later one.
        Dim strchr As String = ""
        ' Both strings are reset because the first OTHS1 pass appends to them; without this,
        ' entries from an earlier call would be written again.
        GLOthInc = ""
        GLOthIncSp = ""
        ' Fig_5 of the Family Pension row, reported as the 57(iia) deduction and added back into
        ' several gross figures and into FamilyPension.
        Dim Fampenamt As Double = 0
        ' Bondwinc and StockDivInc come from num1 and num2 of the PF111 efile row and are written
        ' as TotalIncomeBenefit and TotalTaxBenefit.
        Dim Bondwinc As Double = 0
        Dim StockDivInc As Double = 0
        Dim DividendInc As Double = 0
        ' Written as the last period amount of IncFrmLottery; it stays 0 when no lottery row
        ' exists.
        Dim LotteryInc As Double = 0


        Dim rsefile As New ADODB.Recordset
        ' Client-side cursors make RecordCount report the real row count, which every RecordCount
        ' > 0 test below relies on.
        rsefile.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsretdep As New ADODB.Recordset
        rsretdep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsnra As New ADODB.Recordset
        rsnra.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Fig_1 of the first FINC row whose city is 5A1a, or 0. It is subtracted from the gross
        ' and balance figures and reported in OthersGrossDtls and DividendIncUs115A1ai.
        Dim Gross5A1a As Double = 0
        ' Replace doubles any apostrophe so that a code containing one stays inside the quoted SQL
        ' literal; every query below builds its filter the same way.
        rsretdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "FINC" & "' and city ='5A1a' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsretdep.RecordCount > 0 Then
            rsretdep.MoveFirst()
            ' Appending "" turns a Null field into "", and Val("") is 0, so a missing amount reads
            ' as 0 rather than raising an error.
            Gross5A1a = Val(rsretdep.Fields("Fig_1").Value & "")
        End If
        rsretdep.Close()

        ' First OTHS1 pass. The named cities have empty Case arms because the second pass writes
        ' each of them as its own key; every other row becomes an OthersIncDtls entry.
        rsretdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS1" & "' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsretdep.RecordCount > 0 Then
            rsretdep.MoveFirst()
            Do While Not rsretdep.EOF
                Select Case rsretdep.Fields("city").Value & ""
                    Case "Tot562x"
                    Case "aggrtvaluewithoutcons562x"
                    Case "immovpropwithoutcons562x"
                    Case "immovpropinadeqcons562x"
                    Case "anyotherpropwithoutcons562x"
                    Case "anyotherpropinadeqcons562x"
                    Case "Winnings from lotteries, crossword puzzles etc."
                    Case "Winnings from Online Games"
                    Case "Undisclosed Source"
                    Case "Cash Credit u/s 68"
                    Case "Unexplained Investments u/s 69"
                    Case "Unexplained Money etc. u/s 69A"
                    Case "Undisclosed investments etc. u/s 69B"
                    Case "Unexplained Expenditure etc. us/ 69C"
                    Case "Amount borrowed or repaid on hundi u/s 69D"
                    Case "Family Pension"
                    Case Else
                        ' A row named 5BBDA goes to GLOthIncSp and BBDAInc instead of GLOthInc;
                        ' this method does not read either of them again.
                        If rsretdep.Fields("name").Value & "" = "5BBDA" Then
                            GLOthIncSp = GLOthIncSp & "#" & rsretdep.Fields("name").Value & "^" & "" & Val(rsretdep.Fields("Fig_1").Value & "")
                            BBDAInc = Val(rsretdep.Fields("Fig_1").Value & "")
                        Else
                            ' Each entry is "#name^amount". For example, rows Rent 500 and Misc 20
                            ' give "#Rent^500#Misc^20", which is split apart when OthersInc is
                            ' written.
                            GLOthInc = GLOthInc & "#" & rsretdep.Fields("name").Value & "^" & "" & Val(rsretdep.Fields("Fig_1").Value & "")

                        End If

                End Select
                rsretdep.MoveNext()
            Loop
        End If
        rsretdep.Close()

        ' The family-pension amount is taken from Fig_5 of the first matching row, while the
        ' second pass writes that row's Fig_1 plus this value.
        rsretdep.Open("select * from ret_dep1 where city = '" & "Family Pension" & "' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS1" & "' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsretdep.RecordCount > 0 Then
            rsretdep.MoveFirst()
            Fampenamt = Val(rsretdep.Fields("Fig_5").Value & "")
        End If
        rsretdep.Close()
        rsefile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = '" & "PF111" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsefile.RecordCount > 0 Then
            rsefile.MoveFirst()
            Bondwinc = Val(rsefile.Fields("num1").Value & "")
            StockDivInc = Val(rsefile.Fields("num2").Value & "")
        End If
        rsefile.Close()

        Dim PassThrIncOS As Double = 0
        ' num1 of the PTIOS row is written as NatofPassThrghIncome.
        rsefile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = '" & "PTIOS" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsefile.RecordCount > 0 Then
            rsefile.MoveFirst()
            PassThrIncOS = Val(rsefile.Fields("num1").Value & "")
        End If
        rsefile.Close()


        ' The ret_other row supplies the fig_ columns read throughout the writing phase. With no
        ' row, nothing of ScheduleOS is written, and the amounts gathered above reach only the
        ' shared members.
        rsefile.Open("select * from ret_other where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsefile.RecordCount > 0 Then
            rsefile.MoveFirst()

            ' Each key carries its own trailing comma when another key follows, and the last
            ' member of each object is written without one; keep this when adding or removing
            ' keys.
            WriteJSON("""ScheduleOS"":")
            WriteJSON("{")
            WriteJSON("""IncOthThanOwnRaceHorse"":")
            WriteJSON("{")
            ' OthersInc is omitted entirely when the first pass found no unnamed rows.
            If GLOthInc <> "" Then
                WriteJSON("""OthersInc"":")
                WriteJSON("{")
                WriteJSON("""OthersIncDtls"":")
                WriteJSON("[")
                strchr = ""
                ' Splitting "#Rent^500#Misc^20" on "#" yields "", "Rent^500" and "Misc^20". The
                ' empty leading element is skipped, and each remaining one is split on "^" into
                ' the name a(0) and the amount a(1).
                Dim aa() As String = Split(GLOthInc, "#")
                For aat = 0 To UBound(aa)
                    If aa(aat) <> "" And aa(aat) <> "#" Then
                        Dim a() As String = Split(aa(aat), "^")
                        WriteJSON(strchr & "{")
                        ' Only the name goes through JsonText and quotes; a(1) is written unquoted
                        ' because it was produced by Val and is numeric text.
                        WriteJSON("""OthNatOfInc"":" & """" & JsonText(a(0)) & """,")
                        WriteJSON("""OthAmount"":" & a(1) & "")
                        WriteJSON("}")
                        strchr = ","
                    End If
                Next
                WriteJSON("]")
                ' Ends with a comma because TaxAccumulatedBalRecPF always follows.
                WriteJSON("},")
            End If


            strchr = ""
            WriteJSON("""TaxAccumulatedBalRecPF"":")
            WriteJSON("{")
            ' rsretdep is reused here for an efile query, and each PF111_1 row becomes one detail.
            ' A static cursor on a non-empty set starts at the first record, so no MoveFirst is
            ' needed.
            rsretdep.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = '" & "PF111_1" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsretdep.RecordCount > 0 Then
                WriteJSON("""TaxAccmltdBalRecPFDtls"":")
                WriteJSON("[")
                Do While Not rsretdep.EOF
                    WriteJSON("{")
                    WriteJSON("""AssessmentYear"":""" & rsretdep.Fields("txt1").Value & "" & """" & ",")
                    WriteJSON("""IncomeBenefit"":" & Val(rsretdep.Fields("txt2").Value & "") & ",")
                    WriteJSON("""TaxBenefit"":" & Val(rsretdep.Fields("txt3").Value & "") & "")

                    ' The move happens before the closing brace so that EOF tells whether this was
                    ' the last element. With 3 rows the braces written are "},", "}," and "}".
                    rsretdep.MoveNext()
                    If rsretdep.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                ' The array ends with a comma because TotalIncomeBenefit follows. With no rows the
                ' key is omitted and the object begins with TotalIncomeBenefit.
                WriteJSON("],")
            End If
            rsretdep.Close()


            ' Bondwinc is also counted again in IncChargeableSpecialRates.
            WriteJSON("""TotalIncomeBenefit"":" & Bondwinc & ",")
            WriteJSON("""TotalTaxBenefit"":" & StockDivInc & "")
            WriteJSON("},")
            WriteJSON("""IncChargblSplRateOS"":")
            WriteJSON("{")

            Dim DTAAOTH As Double = 0
            ' Only the first OTHS2 row is read, with no loop. Without a row, NRIOsDTAA is omitted
            ' and DTAAOTH stays 0, so TotalAmtTaxUsDTAASchOs writes 0.
            rsnra.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS2" & "' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsnra.RecordCount > 0 Then
                WriteJSON("""NRIOsDTAA"":")
                WriteJSON("{")
                WriteJSON("""NRIDTAADtlsSchOS"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DTAAamt"":" & Val(rsnra.Fields("fig_1").Value & "") & ",")
                ' DTAAOTH is added to IncChargeableSpecialRates and DividendGross, subtracted from
                ' BalanceNoRaceHorse and AnyOtherIncome, and written as the DividendDTAA
                ' last-period amount.
                DTAAOTH = Val(rsnra.Fields("fig_1").Value & "")
                WriteJSON("""NatureOfIncome"":""" & "1ai" & """" & ",")
                ' CountryName joins fig_4 and fig_3 with a hyphen; fig_4 alone is also written as
                ' CountryCodeExcludingIndia.
                WriteJSON("""CountryName"":""" & rsnra.Fields("fig_4").Value & "-" & rsnra.Fields("fig_3").Value & "" & """" & ",")

                WriteJSON("""CountryCodeExcludingIndia"":""" & rsnra.Fields("fig_4").Value & "" & """" & ",")
                WriteJSON("""DTAAarticle"":""" & rsnra.Fields("fig_5").Value & "" & """" & ",")
                ' The rates and the NatureOfIncome and ItemNoincl codes are fixed literals, not
                ' read from the row.
                WriteJSON("""RateAsPerTreaty"":" & 10 & ",")
                WriteJSON("""ItemNoincl"":""" & "56i" & """" & ",")
                WriteJSON("""RateAsPerITAct"":" & 30 & ",")
                WriteJSON("""ApplicableRate"":" & 10 & "")


                WriteJSON("}")
                WriteJSON("]")
                WriteJSON("},")
            End If
            rsnra.Close()

            WriteJSON("""TotalAmtTaxUsDTAASchOs"":" & DTAAOTH & "")
            WriteJSON("},")
            WriteJSON("""Deductions"":")
            WriteJSON("{")
            ' rsefile is still positioned on the ret_other row, so its fig_ columns are read
            ' directly from here to the end.
            WriteJSON("""Expenses"":" & Val(rsefile.Fields("fig_3010").Value & "") & ",")
            WriteJSON("""UsrIntExp57"":" & 0 & ",")
            WriteJSON("""IntExp57"":" & 0 & ",")
            ' Fampenamt is reported here and added again into TotDeductions.
            WriteJSON("""DeductionUs57iia"":" & Fampenamt & ",")
            WriteJSON("""Depreciation"":" & Val(rsefile.Fields("fig_3015").Value & "") & ",")
            ' In VB arithmetic binds tighter than &, so the sum is computed before concatenation.
            ' For example, fig_3020 1000 and Fampenamt 300 write "TotDeductions":1300.
            WriteJSON("""TotDeductions"":" & Val(rsefile.Fields("fig_3020").Value & "") + Fampenamt & "")
            WriteJSON("},")
            ' Takes fig_470 minus the special-rate parts, plus Fampenamt. Example: fig_470 10000,
            ' fig_477 1000, fig_bbd 500, fig_o1, fig_bbe and fig_bbf 0, Gross5A1a 200 and
            ' Fampenamt 300 give 10000-1000-500-200+300 = 8600.
            WriteJSON("""GrossIncChrgblTaxAtAppRate"":" & Val(rsefile.Fields("fig_470").Value & "") - Val(rsefile.Fields("fig_477").Value & "") - Val(rsefile.Fields("fig_bbd").Value & "") - Val(rsefile.Fields("fig_o1").Value & "") - Val(rsefile.Fields("fig_bbe").Value & "") _
                       - Val(rsefile.Fields("fig_bbf").Value & "") - Gross5A1a + Fampenamt & ",")
            ' Collects the parts removed above, plus Bondwinc and DTAAOTH. With the same numbers
            ' and both of those at 0: 1000+0+500+0+0+200 = 1700.
            WriteJSON("""IncChargeableSpecialRates"":" & Val(rsefile.Fields("fig_477").Value & "") + Val(rsefile.Fields("fig_o1").Value & "") + Val(rsefile.Fields("fig_bbd").Value & "") + Val(rsefile.Fields("fig_bbe").Value & "") + Val(rsefile.Fields("fig_bbf").Value & "") + Bondwinc + DTAAOTH + Gross5A1a & ",")

            WriteJSON("""DividendGross"":" & Val(rsefile.Fields("fig_460").Value & "") + DTAAOTH & ",")

            ' A positive total goes entirely to DividendOthThan22e. Otherwise both keys are
            ' written as 0 from 2021 and omitted before that. Val(Mid(GlYear, 1, 4)) reads the
            ' first four characters, e.g. "2023..." gives 2023, and a non-numeric start gives 0,
            ' which skips every year-gated block.
            If Val(rsefile.Fields("fig_460").Value & "") + DTAAOTH > 0 Then
                WriteJSON("""DividendOthThan22e"":" & Val(rsefile.Fields("fig_460").Value & "") + DTAAOTH & ",")
                WriteJSON("""Dividend22e"":" & 0 & ",")
            Else
                If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                    WriteJSON("""DividendOthThan22e"":" & 0 & ",")
                    WriteJSON("""Dividend22e"":" & 0 & ",")
                End If
            End If
            ' Captured here because the DividendIncUs115BBDA fallback writes it when no DIVBI row
            ' exists.
            DividendInc = Val(rsefile.Fields("fig_460").Value & "")
            WriteJSON("""InterestGross"":" & Val(rsefile.Fields("fig_461").Value & "") & ",")
            WriteJSON("""IntrstFrmSavingBank"":" & Val(rsefile.Fields("fig_intt1").Value & "") & ",")
            WriteJSON("""IntrstFrmTermDeposit"":" & Val(rsefile.Fields("fig_intt2").Value & "") & ",")
            WriteJSON("""IntrstFrmIncmTaxRefund"":" & Val(rsefile.Fields("fig_intt3").Value & "") & ",")
            WriteJSON("""NatofPassThrghIncome"":" & PassThrIncOS & ",")
            WriteJSON("""IntrstFrmOthers"":" & Val(rsefile.Fields("fig_intt4").Value & "") & ",")
            WriteJSON("""PassThrIncOSChrgblSplRate"":" & 0 & ",")
            WriteJSON("""RentFromMachPlantBldgs"":" & Val(rsefile.Fields("fig_462").Value & "") & ",")


            ' Second OTHS1 pass over the same query. This time each named city is written as its
            ' own key in slno order, and Case Else ignores the rows already listed in OthersInc.
            rsretdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS1" & "' order by slno", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsretdep.RecordCount > 0 Then
                rsretdep.MoveFirst()
                Do While Not rsretdep.EOF
                    Select Case rsretdep.Fields("city").Value & ""
                        Case "Tot562x"
                            WriteJSON("""Tot562x"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            ' If several Tot562x rows exist, Oth562x keeps the last one's Fig_1.
                            Oth562x = Val(rsretdep.Fields("Fig_1").Value & "")
                        Case "aggrtvaluewithoutcons562x"
                            WriteJSON("""Aggrtvaluewithoutcons562x"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            ' OTH464 is a shared member that each of the five 562x rows adds onto;
                            ' this method never resets it, so rows of 100 and 50 raise it by 150
                            ' from its previous value.
                            OTH464 = OTH464 + Val(rsretdep.Fields("Fig_1").Value & "")

                        Case "immovpropwithoutcons562x"
                            WriteJSON("""Immovpropwithoutcons562x"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rsretdep.Fields("Fig_1").Value & "")

                        Case "immovpropinadeqcons562x"
                            WriteJSON("""Immovpropinadeqcons562x"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rsretdep.Fields("Fig_1").Value & "")

                        Case "anyotherpropwithoutcons562x"
                            WriteJSON("""Anyotherpropwithoutcons562x"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rsretdep.Fields("Fig_1").Value & "")

                        Case "anyotherpropinadeqcons562x"
                            WriteJSON("""Anyotherpropinadeqcons562x"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rsretdep.Fields("Fig_1").Value & "")
                        Case "Winnings from lotteries, crossword puzzles etc."
                            WriteJSON("""LtryPzzlChrgblUs115BB"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            ' LOTTInc (shared) and LotteryInc (local) receive the same amount.
                            LOTTInc = Val(rsretdep.Fields("Fig_1").Value & "")
                            LotteryInc = Val(rsretdep.Fields("Fig_1").Value & "")

                        Case "Winnings from Online Games"
                            WriteJSON("""IncChrgblUs115BBJ"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                            ' OnlineBBJInc is a shared member assigned only when an online-games
                            ' row exists; it later decides whether IncFrmOnGames is written.
                            OnlineBBJInc = Val(rsretdep.Fields("Fig_1").Value & "")


                        Case "Undisclosed Source"
                            WriteJSON("""IncChrgblUs115BBE"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")

                        Case "Cash Credit u/s 68"
                            WriteJSON("""CashCreditsUs68"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Investments u/s 69"
                            WriteJSON("""UnExplndInvstmntsUs69"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")

                        Case "Unexplained Money etc. u/s 69A"
                            WriteJSON("""UnExplndMoneyUs69A"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")

                        Case "Undisclosed investments etc. u/s 69B"
                            WriteJSON("""UnDsclsdInvstmntsUs69B"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")

                        Case "Unexplained Expenditure etc. us/ 69C"
                            WriteJSON("""UnExplndExpndtrUs69C"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")

                        Case "Amount borrowed or repaid on hundi u/s 69D"
                            WriteJSON("""AmtBrwdRepaidOnHundiUs69D"":" & Val(rsretdep.Fields("Fig_1").Value & "") & ",")

                        Case "Family Pension"
                            ' Writes Fig_1 plus Fig_5 from the earlier family-pension query, e.g.
                            ' 9000 + 3000 = 12000.
                            WriteJSON("""FamilyPension"":" & Val(rsretdep.Fields("Fig_1").Value & "") + Fampenamt & ",")
                            NRIDTMY = True
                        Case Else
                    End Select
                    rsretdep.MoveNext()
                Loop
            End If
            rsretdep.Close()
            ' From 2021 FamilyPension always appears, as 0 when no Family Pension row was written;
            ' earlier years omit it.
            If Val(Mid(GlYear, 1, 4)) >= 2021 And NRIDTMY = False Then
                WriteJSON("""FamilyPension"":" & 0 & ",")
            End If
            ' OthersGross adds fig_bbd and Gross5A1a; the detail array is written only when
            ' Gross5A1a is positive.
            WriteJSON("""OthersGross"":" & Val(rsefile.Fields("fig_bbd").Value & "") + Gross5A1a & ",")
            If Gross5A1a > 0 Then

                WriteJSON("""OthersGrossDtls"":[")
                WriteJSON("{")
                WriteJSON("""SourceAmount"":" & Gross5A1a & ",")
                WriteJSON("""SourceDescription"":""" & "5A1ai" & """")
                WriteJSON("}")
                WriteJSON("],")
            End If
            ' Example: fig_473 5000, DTAAOTH 0 and Gross5A1a 200 give 4800.
            WriteJSON("""BalanceNoRaceHorse"":" & Val(rsefile.Fields("fig_473").Value & "") - DTAAOTH - Gross5A1a & ",")
            ' Last member of IncChargblSplRateOS, so no comma. Example: fig_464 6000, fig_477
            ' 1000, DTAAOTH 0, Oth562x 400, Fampenamt 300 and Gross5A1a 200 give
            ' 6000-1000-0-400+300-200 = 4700.
            WriteJSON("""AnyOtherIncome"":" & Val(rsefile.Fields("fig_464").Value & "") - Val(rsefile.Fields("fig_477").Value & "") - DTAAOTH - Oth562x + Fampenamt - Gross5A1a & "")
            WriteJSON("},")
            WriteJSON("""IncFromOwnHorse"":")
            WriteJSON("{")
            WriteJSON("""Receipts"":" & Val(rsefile.Fields("fig_474").Value & "") & ",")
            WriteJSON("""DeductSec57"":" & Val(rsefile.Fields("fig_475").Value & "") & ",")
            WriteJSON("""BalanceOwnRaceHorse"":" & Val(rsefile.Fields("fig_476").Value & "") & "")
            WriteJSON("},")
            ' A DIVBI row supplies five period amounts from txt1 to txt5. Without one, the whole
            ' fig_460 amount goes into the last period and the others are 0; e.g. fig_460 800
            ' writes Up16Of3To31Of3 as 800.
            rsretdep.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "DIVBI" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsretdep.RecordCount > 0 Then
                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & Val(rsretdep.Fields("txt1").Value & "") & ",")
                WriteJSON("""Up16Of6To15Of9"":" & Val(rsretdep.Fields("txt2").Value & "") & ",")
                WriteJSON("""Up16Of9To15Of12"":" & Val(rsretdep.Fields("txt3").Value & "") & ",")
                WriteJSON("""Up16Of12To15Of3"":" & Val(rsretdep.Fields("txt4").Value & "") & ",")
                WriteJSON("""Up16Of3To31Of3"":" & Val(rsretdep.Fields("txt5").Value & "") & "")
                WriteJSON("}")
                WriteJSON("},")
            Else

                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & DividendInc & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            rsretdep.Close()

            ' The lottery amount is always placed in the last period, with the earlier periods at
            ' 0.
            WriteJSON("""IncFrmLottery"":")
            WriteJSON("{")
            WriteJSON("""DateRange"":")
            WriteJSON("{")
            WriteJSON("""Upto15Of6"":" & 0 & ",")
            WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
            WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
            WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
            WriteJSON("""Up16Of3To31Of3"":" & LotteryInc & "")
            WriteJSON("}")
            WriteJSON("},")
            ' IncFrmOnGames is written only for years from 2024 and only when the online-games
            ' amount is positive.
            If Val(Mid(GlYear, 1, 4)) >= 2024 And OnlineBBJInc > 0 Then

                WriteJSON("""IncFrmOnGames"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")

                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")

                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & OnlineBBJInc & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' The DTAA dividend amount from the OTHS2 row is placed wholly in the last period.
            WriteJSON("""DividendDTAA"":")
            WriteJSON("{")
            WriteJSON("""DateRange"":")
            WriteJSON("{")
            WriteJSON("""Upto15Of6"":" & 0 & ",")
            WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
            WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
            WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
            WriteJSON("""Up16Of3To31Of3"":" & DTAAOTH & "")
            WriteJSON("}")
            WriteJSON("},")

            ' From 2022 five more period objects are written; only DividendIncUs115A1ai carries a
            ' value (Gross5A1a), and the rest are all zero.
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                WriteJSON("""DividendIncUs115A1ai"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & Gross5A1a & "")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115AC"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & 0 & "")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115ACA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & 0 & "")
                WriteJSON("}")
                WriteJSON("},")
                WriteJSON("""DividendIncUs115AD1i"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & 0 & "")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""NOT89A"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & 0 & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' From 2025 one more period object is added, always with zero amounts.
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""DividendIncUs115BBDAaiii"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & 0 & ",")
                WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
                WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
                WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
                WriteJSON("""Up16Of3To31Of3"":" & 0 & "")
                WriteJSON("}")
                WriteJSON("},")

            End If



            ' IncChargeable is the last member of ScheduleOS, so it has no comma.
            WriteJSON("""TotOthSrcNoRaceHorse"":" & Val(rsefile.Fields("fig_new").Value & "") & ",")
            WriteJSON("""IncChargeable"":" & Val(rsefile.Fields("fig_499").Value & "") & "")

            ' ScheduleOS closes with a comma, so the enclosing JSON is valid only if another
            ' member is written after this call.
            WriteJSON("},")

        End If
        ' Runs whether or not the ret_other row existed. rsretdep and rsnra were already closed
        ' after their last queries.
        rsefile.Close()
        rsefile = Nothing


    End Sub

End Class

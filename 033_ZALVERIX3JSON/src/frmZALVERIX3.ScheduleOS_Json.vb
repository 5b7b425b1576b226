' Builds the "ScheduleOS" member of a return JSON (income from other sources) for the client in
' Glcode and writes it piece by piece through WriteJSON. It first reads ret_dep1 and efile rows
' into locals and class-level fields (GLOthInc, GLOthIncSP, BBDAInc). If a ret_other row exists,
' it then emits nested objects whose totals combine that row's fig_ columns with the earlier
' figures. It also sets OTH464, LOTTInc and OnlineBBJInc as it goes. The output depends entirely
' on the order of the WriteJSON calls: each member is written with a trailing comma except the
' last in its object.
Imports ADODB
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.Data.SqlClient

Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every query filters on Glcode with its single quotes doubled so the value stays inside the
    ''' SQL literal, and every recordset is closed before it is reopened, since ADO will not open a
    ''' Recordset that is already open.
    ''' </summary>
    Private Sub SchOSJSON()

        ' Set only when the second OTHS1 pass writes a FamilyPension member; from 2021 onward a
        ' zero FamilyPension is written when it stays False.
        Dim BFB As Boolean = False
        ' Holds the Tot562x amount from the second OTHS1 pass; it is subtracted from
        ' AnyOtherIncome so that amount is not counted twice.
        Dim OTHSOSNoDTAA As Double = 0
        ' Separator written before each OthersIncDtls element: empty for the first, then ",".
        ' Three entries come out as {..},{..},{..} with no leading or trailing comma.
        Dim OCSC As String = ""
        ' Both shared strings are cleared on every call so a second run does not append to the
        ' previous client's entries.
        GLOthInc = ""
        GLOthIncSP = ""
        ' Fig_5 of the first Family Pension row; it is added to TotDeductions, FamilyPension,
        ' GrossIncChrgblTaxAtAppRate and AnyOtherIncome.
        Dim FPENSION As Double = 0
        ' PF111 and PF111_1 become TotalIncomeBenefit and TotalTaxBenefit; PF111 is also added to
        ' IncChargeableSpecialRates.
        Dim PF111 As Double = 0
        Dim PF111_1 As Double = 0
        Dim DIVBI1 As Double = 0
        ' Lottery winnings captured in the second OTHS1 pass and placed wholly in the last period
        ' of IncFrmLottery.
        Dim OSTTINCOME1 As Double = 0
        ' Client-side cursors make RecordCount return the real row count, which every "RecordCount
        ' > 0" test below depends on.
        Dim rs, rs2, rs3 As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs2.CursorLocation = CursorLocationEnum.adUseClient
        rs3.CursorLocation = CursorLocationEnum.adUseClient

        Dim TotNonSpecialRateAgriIncome As Double = 0
        ' Only the first matching FINC row with city 5A1a is read. Its Fig_1 is moved out of the
        ' at-normal-rate totals and into the special-rate totals, OthersGross and
        ' DividendIncUs115A1ai.
        rs2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "FINC" & "' and city ='5A1a' order by slno", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs2.RecordCount > 0 Then
            rs2.MoveFirst()
            TotNonSpecialRateAgriIncome = Val(rs2.Fields("Fig_1").Value & "")
        End If
        rs2.Close()

        ' First pass: named cities are skipped and handled later. Every other row is appended as
        ' "#name^amount". For example, rows A 100 and B 50 give "#A^100#B^50". Names must not
        ' contain # or ^, which are the separators.
        rs2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS1" & "' order by slno", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs2.RecordCount > 0 Then
            rs2.MoveFirst()
            Do While rs2.EOF = False
                ' Cases with no body do nothing, so these cities are kept out of GLOthInc; the
                ' second pass writes them as named fields.
                Select Case rs2.Fields("city").Value & ""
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
                        ' A row named 5BBDA goes to GLOthIncSP instead of OthersIncDtls. BBDAInc
                        ' is overwritten, so with several such rows only the last amount remains.
                        If rs2.Fields("name").Value & "" = "5BBDA" Then
                            GLOthIncSP = GLOthIncSP & "#" & rs2.Fields("name").Value & "^" & "" & Val(rs2.Fields("Fig_1").Value & "")
                            BBDAInc = Val(rs2.Fields("Fig_1").Value & "")
                        Else
                            GLOthInc = GLOthInc & "#" & rs2.Fields("name").Value & "^" & "" & Val(rs2.Fields("Fig_1").Value & "")
                        End If
                End Select
                rs2.MoveNext()
            Loop
        End If
        rs2.Close()
        ' Only the first Family Pension row is used here, and from Fig_5, not the Fig_1 the second
        ' pass reads.
        rs2.Open("select * from ret_dep1 where city = 'Family Pension' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS1" & "' order by slno", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs2.RecordCount > 0 Then
            rs2.MoveFirst()
            FPENSION = Val(rs2.Fields("Fig_5").Value & "")
        End If
        rs2.Close()

        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = '" & "PF111" & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            PF111 = Val(rs.Fields("num1").Value & "")
            PF111_1 = Val(rs.Fields("num2").Value & "")
        End If
        rs.Close()

        Dim ptios As Double = 0

        ' A single efile PTIOS row supplies NatofPassThrghIncome; it stays 0 when the row is
        ' absent.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = '" & "PTIOS" & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ptios = Val(rs.Fields("num1").Value & "")
        End If
        rs.Close()

        ' Nothing at all, not even the "ScheduleOS" key, is written unless ret_other has a row for
        ' the client; all fig_ columns below come from its first row.
        rs.Open("select * from ret_other where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            WriteJSON("""ScheduleOS"":")
            WriteJSON("{")
            WriteJSON("""IncOthThanOwnRaceHorse"":")
            WriteJSON("{")
            ' OthersInc is written only when the first pass found ordinary rows. It closes with
            ' "}," because TaxAccumulatedBalRecPF always follows.
            If GLOthInc <> "" Then
                WriteJSON("""OthersInc"":")
                WriteJSON("{")
                WriteJSON("""OthersIncDtls"":")
                WriteJSON("[")
                OCSC = ""

                ' GLOthInc starts with "#", so the first split element is empty and skipped. For
                ' example, "#A^100#B^50" yields "", "A^100" and "B^50", which become two entries.
                Dim Others() As String = Split(GLOthInc, "#")
                For k As Integer = 0 To UBound(Others)
                    If Others(k) <> "" And Others(k) <> "#" Then
                        Dim str() As String = Split(Others(k), "^")
                        WriteJSON(OCSC & "{")
                        ' The name is escaped through JsonText; the amount in str(1) is written
                        ' unquoted as a JSON number.
                        WriteJSON("""OthNatOfInc"":""" & JsonText(str(0)) & """,")
                        WriteJSON("""OthAmount"":" & str(1) & "" & "")
                        WriteJSON("}")
                        OCSC = ","

                    End If
                Next
                WriteJSON("]")
                WriteJSON("},")
            End If
            OCSC = ""
            WriteJSON("""TaxAccumulatedBalRecPF"":")
            WriteJSON("{")
            ' Each PF111_1 row becomes one year entry. The freshly opened recordset is already on
            ' its first row, so MoveFirst is not needed.
            rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = '" & "PF111_1" & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                WriteJSON("""TaxAccmltdBalRecPFDtls"":")
                WriteJSON("[")
                Do While rs2.EOF = False
                    WriteJSON("{")
                    WriteJSON("""AssessmentYear"":""" & rs2.Fields("txt1").Value & "" & """" & ",")
                    WriteJSON("""IncomeBenefit"":" & Val(rs2.Fields("txt2").Value & "") & ",")
                    WriteJSON("""TaxBenefit"":" & Val(rs2.Fields("txt3").Value & "") & "")
                    rs2.MoveNext()
                    ' The comma is decided after MoveNext: an entry gets "}," only when another
                    ' row follows, so the last one closes with "}".
                    If rs2.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
                ' The array ends with "]," only when it was written, because TotalIncomeBenefit is
                ' always written after it.
                WriteJSON("],")
            End If
            rs2.Close()
            WriteJSON("""TotalIncomeBenefit"":" & PF111 & ",")
            WriteJSON("""TotalTaxBenefit"":" & PF111_1 & "" & "")
            WriteJSON("},")

            WriteJSON("""IncChargblSplRateOS"":")
            WriteJSON("{")

            Dim TotAmtTaxUsDTAA As Double = 0
            ' Only the first OTHS2 row is used. It yields one DTAA entry with fixed treaty, Act
            ' and applicable rates and a country name of fig_4 & "-" & fig_3.
            rs3.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS2" & "' order by slno", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs3.RecordCount > 0 Then
                WriteJSON("""NRIOsDTAA"":")
                WriteJSON("{")
                WriteJSON("""NRIDTAADtlsSchOS"":")
                WriteJSON("[")
                WriteJSON("{")
                WriteJSON("""DTAAamt"":" & Val(rs3.Fields("fig_1").Value & "") & ",")
                ' TotAmtTaxUsDTAA stays 0 without an OTHS2 row. Otherwise it is added to
                ' DividendGross and IncChargeableSpecialRates and subtracted from
                ' BalanceNoRaceHorse and AnyOtherIncome.
                TotAmtTaxUsDTAA = Val(rs3.Fields("fig_1").Value & "")
                WriteJSON("""NatureOfIncome"":""1ai"",")
                WriteJSON("""CountryName"":""" & rs3.Fields("fig_4").Value & "-" & rs3.Fields("fig_3").Value & "" & """,")
                WriteJSON("""CountryCodeExcludingIndia"":""" & rs3.Fields("fig_4").Value & "" & """,")
                WriteJSON("""DTAAarticle"":""" & rs3.Fields("fig_5").Value & "" & """,")
                WriteJSON("""RateAsPerTreaty"":10,")
                WriteJSON("""ItemNoincl"":""56i"",")
                WriteJSON("""RateAsPerITAct"":30,")
                WriteJSON("""ApplicableRate"":10")
                WriteJSON("}")
                WriteJSON("]")
                ' NRIOsDTAA closes with "}," because TotalAmtTaxUsDTAASchOs always follows it.
                WriteJSON("},")
            End If
            rs3.Close()
            WriteJSON("""TotalAmtTaxUsDTAASchOs"":" & TotAmtTaxUsDTAA & "" & "")
            WriteJSON("},")

            WriteJSON("""Deductions"":")
            WriteJSON("{")

            WriteJSON("""Expenses"":" & Val(rs.Fields("fig_3010").Value & "") & ",")
            WriteJSON("""UsrIntExp57"":0,")
            WriteJSON("""IntExp57"":0,")
            WriteJSON("""DeductionUs57iia"":" & FPENSION & ",")
            WriteJSON("""Depreciation"":" & Val(rs.Fields("fig_3015").Value & "") & ",")
            ' "+" binds tighter than "&", so the sum is formed before concatenation. For example,
            ' fig_3020 = 2000 and FPENSION = 15000 give TotDeductions 17000.
            WriteJSON("""TotDeductions"":" & Val(rs.Fields("fig_3020").Value & "") + FPENSION & "" & "")
            WriteJSON("},")

            ' This is fig_470 minus the special-rate parts, plus family pension, minus the 5A1a
            ' amount. For example, 100000 − 10000 (fig_477) − 5000 (fig_bbd) + 15000 − 2000 gives
            ' 98000, with the other parts 0.
            WriteJSON("""GrossIncChrgblTaxAtAppRate"":" & Val(rs.Fields("fig_470").Value & "") - Val(rs.Fields("fig_477").Value & "") - Val(rs.Fields("fig_bbd").Value & "") - Val(rs.Fields("fig_o1").Value & "") - Val(rs.Fields("fig_bbe").Value & "") - Val(rs.Fields("fig_bbf").Value & "") + FPENSION - TotNonSpecialRateAgriIncome & ",")
            ' Sums the same special-rate parts plus PF111, the DTAA amount and the 5A1a amount, so
            ' the 5A1a figure moves from the previous total into this one.
            WriteJSON("""IncChargeableSpecialRates"":" & Val(rs.Fields("fig_477").Value & "") + Val(rs.Fields("fig_o1").Value & "") + Val(rs.Fields("fig_bbd").Value & "") + Val(rs.Fields("fig_bbe").Value & "") + Val(rs.Fields("fig_bbf").Value & "") + PF111 + TotAmtTaxUsDTAA + TotNonSpecialRateAgriIncome & ",")
            WriteJSON("""DividendGross"":" & Val(rs.Fields("fig_460").Value & "") + TotAmtTaxUsDTAA & ",")
            ' DividendOthThan22e repeats the gross dividend, and Dividend22e is fixed at 0; both
            ' are written only when the gross is positive.
            If Val(rs.Fields("fig_460").Value & "") + TotAmtTaxUsDTAA > 0 Then
                WriteJSON("""DividendOthThan22e"":" & Val(rs.Fields("fig_460").Value & "") + TotAmtTaxUsDTAA & ",")
                WriteJSON("""Dividend22e"":0,")
            End If
            ' Plain fig_460 without the DTAA amount; it fills the last period of
            ' DividendIncUs115BBDA when no DIVBI row exists.
            DIVBI1 = Val(rs.Fields("fig_460").Value & "")
            WriteJSON("""InterestGross"":" & Val(rs.Fields("fig_461").Value & "") & ",")
            WriteJSON("""IntrstFrmSavingBank"":" & Val(rs.Fields("fig_intt1").Value & "") & ",")
            WriteJSON("""IntrstFrmTermDeposit"":" & Val(rs.Fields("fig_intt2").Value & "") & ",")
            WriteJSON("""IntrstFrmIncmTaxRefund"":" & Val(rs.Fields("fig_intt3").Value & "") & ",")
            WriteJSON("""NatofPassThrghIncome"":" & ptios & ",")
            ' The year gate reads the first four characters of Glyear as a number, so a Glyear
            ' starting "2021" enables fields for 2021 and later.
            If Val(Mid(Glyear, 1, 4)) >= 2021 Then
                WriteJSON("""PassThrIncOSChrgblSplRate"":0,")
            End If
            WriteJSON("""IntrstFrmOthers"":" & Val(rs.Fields("fig_intt4").Value & "") & ",")
            WriteJSON("""RentFromMachPlantBldgs"":" & Val(rs.Fields("fig_462").Value & "") & ",")

            ' The second pass reopens the same OTHS1 rows. The named cities become individual
            ' fields, and other rows, already placed in OthersIncDtls, fall to the empty Case
            ' Else.
            rs2.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = '" & "OTHS1" & "' order by slno", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                rs2.MoveFirst()
                Do While rs2.EOF = False
                    Select Case rs2.Fields("city").Value & ""
                        Case "Tot562x"
                            WriteJSON("""Tot562x"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            OTHSOSNoDTAA = Val(rs2.Fields("Fig_1").Value & "")
                        Case "aggrtvaluewithoutcons562x"
                            WriteJSON("""Aggrtvaluewithoutcons562x"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            ' OTH464 is a class-level total that this method only adds to, across
                            ' the five 56(2)(x) sub-items; its starting value comes from outside
                            ' the method.
                            OTH464 = OTH464 + Val(rs2.Fields("Fig_1").Value & "")
                        Case "immovpropwithoutcons562x"
                            WriteJSON("""Immovpropwithoutcons562x"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs2.Fields("Fig_1").Value & "")
                        Case "immovpropinadeqcons562x"
                            WriteJSON("""Immovpropinadeqcons562x"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs2.Fields("Fig_1").Value & "")
                        Case "anyotherpropwithoutcons562x"
                            WriteJSON("""Anyotherpropwithoutcons562x"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs2.Fields("Fig_1").Value & "")
                        Case "anyotherpropinadeqcons562x"
                            WriteJSON("""Anyotherpropinadeqcons562x"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs2.Fields("Fig_1").Value & "")
                        Case "Winnings from lotteries, crossword puzzles etc."
                            WriteJSON("""LtryPzzlChrgblUs115BB"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            ' LOTTInc keeps the winnings for use outside the method; OSTTINCOME1
                            ' feeds IncFrmLottery below.
                            LOTTInc = Val(rs2.Fields("Fig_1").Value & "")
                            OSTTINCOME1 = Val(rs2.Fields("Fig_1").Value & "")
                        Case "Winnings from Online Games"
                            WriteJSON("""IncChrgblUs115BBJ"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            ' OnlineBBJInc is a class-level field; its value decides whether
                            ' IncFrmOnGames is written.
                            OnlineBBJInc = Val(rs2.Fields("Fig_1").Value & "")
                        Case "Undisclosed Source"
                            WriteJSON("""IncChrgblUs115BBE"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                            ' IncomeNotified89AOS is written only from 2023 and only when an
                            ' Undisclosed Source row exists.
                            If Val(Mid(Glyear, 1, 4)) >= 2023 Then
                                WriteJSON("""IncomeNotified89AOS"":0,")
                            End If
                        Case "Cash Credit u/s 68"
                            WriteJSON("""CashCreditsUs68"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Investments u/s 69"
                            WriteJSON("""UnExplndInvstmntsUs69"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Money etc. u/s 69A"
                            WriteJSON("""UnExplndMoneyUs69A"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                        Case "Undisclosed investments etc. u/s 69B"
                            WriteJSON("""UnDsclsdInvstmntsUs69B"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Expenditure etc. us/ 69C"
                            WriteJSON("""UnExplndExpndtrUs69C"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                        Case "Amount borrowed or repaid on hundi u/s 69D"
                            WriteJSON("""AmtBrwdRepaidOnHundiUs69D"":" & Val(rs2.Fields("Fig_1").Value & "") & ",")
                        Case "Family Pension"
                            ' Fig_1 of this row plus FPENSION. For example, 45000 and 15000 give
                            ' FamilyPension 60000.
                            WriteJSON("""FamilyPension"":" & Val(rs2.Fields("Fig_1").Value & "") + FPENSION & ",")
                            BFB = True
                        Case Else

                    End Select
                    rs2.MoveNext()
                Loop
            End If
            rs2.Close()

            ' This guarantees a FamilyPension member from 2021 onward even when no Family Pension
            ' row exists.
            If Val(Mid(Glyear, 1, 4)) >= 2021 And BFB = False Then
                WriteJSON("""FamilyPension"":0,")
            End If
            ' OthersGross is fig_bbd plus the 5A1a amount. A breakdown with source 5A1ai is added
            ' only when that amount is positive.
            WriteJSON("""OthersGross"":" & Val(rs.Fields("fig_bbd").Value & "") + TotNonSpecialRateAgriIncome & ",")
            If TotNonSpecialRateAgriIncome > 0 Then
                WriteJSON("""OthersGrossDtls"":[")
                WriteJSON("{")
                WriteJSON("""SourceAmount"":" & TotNonSpecialRateAgriIncome & ",")
                WriteJSON("""SourceDescription"":""5A1ai""")
                WriteJSON("}")
                WriteJSON("],")
            End If
            ' The DTAA and 5A1a amounts are removed from fig_473 because they are reported under
            ' the special-rate headings.
            WriteJSON("""BalanceNoRaceHorse"":" & Val(rs.Fields("fig_473").Value & "") - TotAmtTaxUsDTAA - TotNonSpecialRateAgriIncome & ",")
            ' This is fig_464 − fig_477 − Tot562x − DTAA + family pension − 5A1a. For example,
            ' 60000 − 5000 − 3000 − 0 + 15000 − 0 gives 67000; it is the last member of
            ' IncOthThanOwnRaceHorse, so it has no comma.
            WriteJSON("""AnyOtherIncome"":" & Val(rs.Fields("fig_464").Value & "") - Val(rs.Fields("fig_477").Value & "") - OTHSOSNoDTAA - TotAmtTaxUsDTAA + FPENSION - TotNonSpecialRateAgriIncome & "" & "")
            WriteJSON("},")
            WriteJSON("""IncFromOwnHorse"":")
            WriteJSON("{")
            ' The race-horse figures are copied straight from ret_other with no adjustment.
            WriteJSON("""Receipts"":" & Val(rs.Fields("fig_474").Value & "") & ",")
            WriteJSON("""DeductSec57"":" & Val(rs.Fields("fig_475").Value & "") & ",")
            WriteJSON("""BalanceOwnRaceHorse"":" & Val(rs.Fields("fig_476").Value & "") & "" & "")
            WriteJSON("},")

            ' A DIVBI row supplies all five period amounts. Without one, the whole fig_460
            ' dividend is placed in the last period, e.g. fig_460 = 8000 gives Up16Of3To31Of3
            ' 8000.
            rs2.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "DIVBI" & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & Val(rs2.Fields("txt1").Value & "") & ",")
                WriteJSON("""Upto15Of9"":" & Val(rs2.Fields("txt2").Value & "") & ",")
                WriteJSON("""Up16Of9To15Of12"":" & Val(rs2.Fields("txt3").Value & "") & ",")
                WriteJSON("""Up16Of12To15Of3"":" & Val(rs2.Fields("txt4").Value & "") & ",")
                WriteJSON("""Up16Of3To31Of3"":" & Val(rs2.Fields("txt5").Value & "") & "")
                WriteJSON("}")
                WriteJSON("},")
            Else
                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":" & DIVBI1 & "" & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            rs2.Close()

            ' Lottery winnings are always put in the last period, and the block is written as
            ' zeros when no lottery row exists.
            WriteJSON("""IncFrmLottery"":")
            WriteJSON("{")
            WriteJSON("""DateRange"":")
            WriteJSON("{")
            WriteJSON("""Upto15Of6"":0,")
            WriteJSON("""Upto15Of9"":0,")
            WriteJSON("""Up16Of9To15Of12"":0,")
            WriteJSON("""Up16Of12To15Of3"":0,")
            WriteJSON("""Up16Of3To31Of3"":" & OSTTINCOME1 & "" & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Written only from 2024 and only when online-game winnings are positive, with the
            ' amount in the last period.
            If Val(Mid(Glyear, 1, 4)) >= 2024 And OnlineBBJInc > 0 Then
                WriteJSON("""IncFrmOnGames"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":" & OnlineBBJInc & "" & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            WriteJSON("""DividendDTAA"":")
            WriteJSON("{")
            WriteJSON("""DateRange"":")
            WriteJSON("{")
            WriteJSON("""Upto15Of6"":0,")
            WriteJSON("""Upto15Of9"":0,")
            WriteJSON("""Up16Of9To15Of12"":0,")
            WriteJSON("""Up16Of12To15Of3"":0,")
            ' The DTAA amount is reported entirely in the last period.
            WriteJSON("""Up16Of3To31Of3"":" & TotAmtTaxUsDTAA & "" & "")
            WriteJSON("}")
            WriteJSON("},")

            ' From 2022, five more period blocks follow: only DividendIncUs115A1ai carries a value
            ' (the 5A1a amount), and the rest are all zeros.
            If Val(Mid(Glyear, 1, 4)) >= 2022 Then
                WriteJSON("""DividendIncUs115A1ai"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":" & TotNonSpecialRateAgriIncome & "")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115AC"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115ACA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115AD1i"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""NOT89A"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' From 2025, one more period block with all zeros is added.
            If Val(Mid(Glyear, 1, 4)) >= 2025 Then
                WriteJSON("""DividendIncUs115BBDAaiii"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Upto15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")
            End If


            ' The closing "}," leaves a comma after the ScheduleOS object, so the caller must
            ' write another member after it.
            WriteJSON("""TotOthSrcNoRaceHorse"":" & Val(rs.Fields("fig_new").Value & "") & ",")
            WriteJSON("""IncChargeable"":" & Val(rs.Fields("fig_499").Value & "") & "")
            WriteJSON("},")

        End If
        ' The ret_other recordset is closed whether or not a row was found; rs2 and rs3 were
        ' already closed after each use.
        rs.Close()
        rs = Nothing

    End Sub

End Class

' Builds the ScheduleOS JSON section for the record identified by Glcode. The JSON is written
' piece by piece through WriteJSON, so the commas and braces are placed by hand. The method reads
' rows for that code from ret_dep1, efile and ret_other. It first scans the OTHS1 rows to gather
' the uncategorised income lines into the shared strings GLOthInc and GLOthIncSp. It then reads
' the family pension, the PF111 and PTIOS figures, and emits the schedule only if ret_other has a
' row. Sections appear or disappear depending on the leading year in GlYear. Along the way it
' updates shared totals such as OTH464, LOTTInc and BBDAInc.
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes nothing at all when ret_other has no row for the code, but it still rebuilds GLOthInc
    ''' and GLOthIncSp in every case. The emitted object ends with "}," so the caller must write
    ''' another property after it.
    ''' </summary>
    Private Sub SchOSJSON()
        Dim IncLtryPzl As Double
        Dim B As String
        Dim OTHInc As Double
        ' Both accumulators are reset on each call so entries from an earlier run never carry
        ' over. OTH464, by contrast, is only added to further down and is never reset in this
        ' method.
        GLOthInc = ""
        GLOthIncSp = ""
        OTHInc = 0
        Dim DivInc As Double
        IncLtryPzl = 0
        DivInc = 0
        ' Single quotes are doubled so the code can be embedded inside the quoted SQL literals
        ' below. Trim drops surrounding spaces before matching.
        Dim SqlCode As String = Replace(Trim(Glcode), "'", "''")
        Dim rs As New ADODB.Recordset
        ' Client-side cursors give a usable RecordCount, which every "RecordCount > 0" test below
        ' depends on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' First pass over the OTHS1 rows, ordered by slno. Rows whose city matches a known
        ' category are skipped here because the second pass writes them as named JSON keys. Every
        ' other row becomes a free-form income line.
        rs1.Open("select * from ret_dep1 where code = '" & SqlCode & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            Do While Not rs1.EOF
                ' Each listed Case has an empty body, so only rows whose city falls under Case
                ' Else are collected. The "& """ turns a Null city into an empty string, which
                ' also falls to Case Else.
                Select Case rs1.Fields("city").Value & ""
                    Case "Tot562x"
                    Case "aggrtvaluewithoutcons562x"
                    Case "immovpropwithoutcons562x"
                    Case "immovpropinadeqcons562x"
                    Case "anyotherpropwithoutcons562x"
                    Case "anyotherpropinadeqcons562x"
                    Case "Winnings from lotteries, crossword puzzles etc."
                    Case "Undisclosed Source"
                    Case "Cash Credit u/s 68"
                    Case "Unexplained Investments u/s 69"
                    Case "Unexplained Money etc. u/s 69A"
                    Case "Undisclosed investments etc. u/s 69B"
                    Case "Unexplained Expenditure etc. us/ 69C"
                    Case "Amount borrowed or repaid on hundi u/s 69D"
                    Case "Family Pension"
                    Case Else
                        ' A row named 5BBDA goes to GLOthIncSp and sets BBDAInc instead of joining
                        ' the general list. If several such rows exist, BBDAInc keeps the last
                        ' one's amount.
                        If rs1.Fields("name").Value & "" = "5BBDA" Then
                            ' Each entry has the form "#name^^amount" with an empty middle part.
                            ' For example, a row named Interest X with Fig_1 "1500" appends
                            ' "#Interest X^^1500". Val makes a blank or non-numeric Fig_1 come out
                            ' as 0.
                            GLOthIncSp = GLOthIncSp & "#" & rs1.Fields("name").Value & "^" & "" & "^" & Val(rs1.Fields("Fig_1").Value & "")
                            BBDAInc = Val(rs1.Fields("Fig_1").Value & "")
                        Else
                            GLOthInc = GLOthInc & "#" & rs1.Fields("name").Value & "^" & "" & "^" & Val(rs1.Fields("Fig_1").Value & "")
                        End If

                End Select
                rs1.MoveNext()
            Loop

        End If
        ' rs1 must be closed before it can be reopened with the next query.
        rs1.Close()
        Dim FamiPension As Double
        rs1.Open("select * from ret_dep1 where city = 'Family Pension' and code = '" & SqlCode & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        FamiPension = 0
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            ' Only the first Family Pension row is read, and its Fig_5 column is used rather than
            ' Fig_1. This amount is then added to TotDeductions, GrossIncChrgblTaxAtAppRate,
            ' FamilyPension and AnyOtherIncome.
            FamiPension = Val(rs1.Fields("Fig_5").Value & "")
        End If
        rs1.Close()


        Dim TIncBenef, TTaxBenef As Double

        ' PF111 supplies the two values for TaxAccumulatedBalRecPF. TIncBenef is also added into
        ' IncChargeableSpecialRates. Both default to 0 when the row is absent.
        rs.Open("select * from efile where code = '" & SqlCode & "' and  type  = 'PF111'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TIncBenef = 0
        TTaxBenef = 0
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            TIncBenef = Val(rs.Fields("num1").Value & "")
            TTaxBenef = Val(rs.Fields("num2").Value & "")
        End If
        rs.Close()

        Dim rentpss As Double
        rentpss = 0
        ' The PTIOS num1 value is what gets written as NatofPassThrghIncome.
        rs.Open("select * from efile where code = '" & SqlCode & "' and  type  = 'PTIOS'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            rentpss = Val(rs.Fields("num1").Value & "")
        End If
        rs.Close()
        ' The whole schedule is gated on a ret_other row existing for the code. Only that first
        ' row's fig_ columns are read.
        rs.Open("select * from ret_other where code = '" & SqlCode & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Keys are written in a fixed order. Each property except the last inside an object
            ' carries its own trailing comma.
            WriteJSON("""ScheduleOS"":")
            WriteJSON("{")

            WriteJSON("""IncOthThanOwnRaceHorse"":")
            WriteJSON("{")

            ' OthersInc is omitted entirely when the first pass collected nothing. Its closing
            ' "}," relies on the following keys always being written.
            If GLOthInc <> "" Then

                WriteJSON("""OthersInc"":")
                WriteJSON("{")


                WriteJSON("""OthersIncDtls"":")
                WriteJSON("[")
                B = ""
                Dim RG() As String
                Dim J As Integer
                ' Because GLOthInc starts with "#", the split yields an empty first element, which
                ' the test below skips.
                RG = Split(GLOthInc, "#")
                For J = 0 To UBound(RG)
                    ' B is empty for the first written element and "," afterwards, so array
                    ' elements are separated without a leading comma.
                    If RG(J) <> "" And RG(J) <> "#" Then
                        Dim REc() As String
                        REc = Split(RG(J), "^")
                        WriteJSON(B & "{")
                        WriteJSON("""OthNatOfInc"":""" & JsonText(REc(0)) & """,")
                        ' REc(2) is the amount part of "name^^amount" and is written unquoted as a
                        ' JSON number. REc(1) is always empty and is ignored.
                        WriteJSON("""OthAmount"":" & REc(2) & "")
                        WriteJSON("}")
                        B = ","
                    End If
                Next
                WriteJSON("]")

                WriteJSON("},")

            End If
            ' B is reused as the array separator, so it is cleared once the array is finished.
            B = ""

            ' The first four characters of GlYear decide the layout. For example, a GlYear
            ' beginning 2020 gives 2020, which is below 2021, so TaxAccumulatedBalRecPF is
            ' written.
            If Val(Mid(GlYear, 1, 4)) < 2021 Then

                WriteJSON("""TaxAccumulatedBalRecPF"":")
                WriteJSON("{")

                WriteJSON("""TotalIncomeBenefit"":" & TIncBenef & ",")
                WriteJSON("""TotalTaxBenefit"":" & TTaxBenef & "")

                WriteJSON("},")
            End If

            ' This section always reports 0 and is not read from the data.
            WriteJSON("""IncChargblSplRateOS"":")
            WriteJSON("{")

            WriteJSON("""TotalAmtTaxUsDTAASchOs"":0")

            WriteJSON("},")

            ' TotDeductions is fig_3020 plus FamiPension, not the sum of the keys written before
            ' it. & binds more loosely than + and -, so the arithmetic is done before
            ' concatenation.
            WriteJSON("""Deductions"":")
            WriteJSON("{")

            WriteJSON("""Expenses"":" & Val(rs.Fields("fig_3010").Value & "") & ",")
            WriteJSON("""UsrIntExp57"":" & 0 & ",")
            WriteJSON("""IntExp57"":" & 0 & ",")

            WriteJSON("""Depreciation"":" & Val(rs.Fields("fig_3015").Value & "") & ",")
            WriteJSON("""TotDeductions"":" & Val(rs.Fields("fig_3020").Value & "") + FamiPension & "")

            WriteJSON("},")
            ' The result is fig_470 minus the five special-rate figures, plus FamiPension. For
            ' example, fig_470 100000, fig_477 10000, the others 0 and FamiPension 5000 give
            ' 95000.
            WriteJSON("""GrossIncChrgblTaxAtAppRate"":" & +Val(rs.Fields("fig_470").Value & "") - Val(rs.Fields("fig_477").Value & "") - Val(rs.Fields("fig_bbd").Value & "") - Val(rs.Fields("fig_o1").Value & "") - Val(rs.Fields("fig_bbe").Value & "") - Val(rs.Fields("fig_bbf").Value & "") + FamiPension & ",")

            ' This is the mirror of the line above: the same five figures are summed, plus
            ' TIncBenef. Using the numbers above with TIncBenef 0, it gives 10000.
            WriteJSON("""IncChargeableSpecialRates"":" & Val(rs.Fields("fig_477").Value & "") + Val(rs.Fields("fig_o1").Value & "") + Val(rs.Fields("fig_bbd").Value & "") + Val(rs.Fields("fig_bbe").Value & "") + Val(rs.Fields("fig_bbf").Value & "") + TIncBenef & ",")

            WriteJSON("""DividendGross"":" & Val(rs.Fields("fig_460").Value & "") & ",")
            ' A positive dividend is reported wholly as DividendOthThan22e, with 22e set to 0.
            ' Dividend22f is added only when the year is 2025 or later.
            If Val(rs.Fields("fig_460").Value & "") > 0 Then WriteJSON("""DividendOthThan22e"":" & Val(rs.Fields("fig_460").Value & "") & ",")
            If Val(rs.Fields("fig_460").Value & "") > 0 Then WriteJSON("""Dividend22e"":" & 0 & ",")
            If Val(rs.Fields("fig_460").Value & "") > 0 Then If Val(Mid(GlYear, 1, 4)) >= 2025 Then WriteJSON("""Dividend22f"":" & 0 & ",")

            ' With no dividend, the split keys appear only from 2021 onward, and only as zeros.
            If Val(rs.Fields("fig_460").Value & "") <= 0 Then If Val(Mid(GlYear, 1, 4)) >= 2021 Then WriteJSON("""DividendOthThan22e"":" & 0 & ",")
            If Val(rs.Fields("fig_460").Value & "") <= 0 Then If Val(Mid(GlYear, 1, 4)) >= 2021 Then WriteJSON("""Dividend22e"":" & 0 & ",")
            If Val(rs.Fields("fig_460").Value & "") <= 0 Then If Val(Mid(GlYear, 1, 4)) >= 2025 Then WriteJSON("""Dividend22f"":" & 0 & ",")

            ' DivInc is kept for the fallback DividendIncUs115BBDA block, which is used when no
            ' DIVBI row exists.
            DivInc = Val(rs.Fields("fig_460").Value & "")
            WriteJSON("""InterestGross"":" & Val(rs.Fields("fig_461").Value & "") & ",")

            WriteJSON("""IntrstFrmSavingBank"":" & Val(rs.Fields("fig_intt1").Value & "") & ",")
            WriteJSON("""IntrstFrmTermDeposit"":" & Val(rs.Fields("fig_intt2").Value & "") & ",")
            WriteJSON("""IntrstFrmIncmTaxRefund"":" & Val(rs.Fields("fig_intt3").Value & "") & ",")
            WriteJSON("""NatofPassThrghIncome"":" & rentpss & ",")
            WriteJSON("""IntrstFrmOthers"":" & Val(rs.Fields("fig_intt4").Value & "") & ",")
            ' This key is emitted from 2021 onward and is always 0.
            If Val(Mid(GlYear, 1, 4)) >= 2021 Then WriteJSON("""PassThrIncOSChrgblSplRate"":0" & ",")
            WriteJSON("""RentFromMachPlantBldgs"":" & Val(rs.Fields("fig_462").Value & "") & ",")
            ' Second pass over the same OTHS1 rows. Here the known categories become named keys,
            ' and Case Else rows are skipped because the first pass already listed them.
            rs1.Open("select * from ret_dep1 where code = '" & SqlCode & "' and d_type = 'OTHS1' order by slno", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                Do While Not rs1.EOF
                    Select Case rs1.Fields("city").Value & ""
                        Case "Tot562x"
                            WriteJSON("""Tot562x"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            OTHInc = Val(rs1.Fields("Fig_1").Value & "")
                        Case "aggrtvaluewithoutcons562x"
                            WriteJSON("""Aggrtvaluewithoutcons562x"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            ' Each of the four property categories adds its Fig_1 to the shared
                            ' OTH464 total. Tot562x is written separately and not added.
                            OTH464 = OTH464 + Val(rs1.Fields("Fig_1").Value & "")
                        Case "immovpropwithoutcons562x"
                            WriteJSON("""Immovpropwithoutcons562x"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs1.Fields("Fig_1").Value & "")
                        Case "immovpropinadeqcons562x"
                            WriteJSON("""Immovpropinadeqcons562x"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs1.Fields("Fig_1").Value & "")
                        Case "anyotherpropwithoutcons562x"
                            WriteJSON("""Anyotherpropwithoutcons562x"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs1.Fields("Fig_1").Value & "")
                        Case "anyotherpropinadeqcons562x"
                            WriteJSON("""Anyotherpropinadeqcons562x"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            OTH464 = OTH464 + Val(rs1.Fields("Fig_1").Value & "")
                        Case "Winnings from lotteries, crossword puzzles etc."
                            WriteJSON("""LtryPzzlChrgblUs115BB"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                            ' The lottery amount is stored both in the shared LOTTInc and in the
                            ' local IncLtryPzl, which later fills the last IncFrmLottery bucket.
                            LOTTInc = Val(rs1.Fields("Fig_1").Value & "")
                            IncLtryPzl = Val(rs1.Fields("Fig_1").Value & "")
                        Case "Undisclosed Source"
                            WriteJSON("""IncChrgblUs115BBE"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Cash Credit u/s 68"
                            WriteJSON("""CashCreditsUs68"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Investments u/s 69"
                            WriteJSON("""UnExplndInvstmntsUs69"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Money etc. u/s 69A"
                            WriteJSON("""UnExplndMoneyUs69A"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Undisclosed investments etc. u/s 69B"
                            WriteJSON("""UnDsclsdInvstmntsUs69B"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Expenditure etc. us/ 69C"
                            WriteJSON("""UnExplndExpndtrUs69C"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Amount borrowed or repaid on hundi u/s 69D"
                            WriteJSON("""AmtBrwdRepaidOnHundiUs69D"":" & Val(rs1.Fields("Fig_1").Value & "") & ",")
                        Case "Family Pension"
                            ' FamilyPension is this row's Fig_1 plus FamiPension, which was taken
                            ' from the same row's Fig_5. For example, Fig_1 20000 and Fig_5 5000
                            ' give 25000.
                            WriteJSON("""FamilyPension"":" & Val(rs1.Fields("Fig_1").Value & "") + FamiPension & ",")
                        Case Else

                    End Select
                    rs1.MoveNext()
                Loop
            End If
            rs1.Close()

            WriteJSON("""OthersGross"":" & Val(rs.Fields("fig_bbd").Value & "") & ",")
            WriteJSON("""BalanceNoRaceHorse"":" & Val(rs.Fields("fig_473").Value & "") & ",")
            ' The result is fig_464 minus fig_477, minus the Tot562x amount, plus FamiPension. For
            ' example, 50000 − 10000 − 8000 + 5000 = 37000. OTHInc stays 0 when no Tot562x row
            ' exists.
            WriteJSON("""AnyOtherIncome"":" & Val(rs.Fields("fig_464").Value & "") - Val(rs.Fields("fig_477").Value & "") - OTHInc + FamiPension & "")
            WriteJSON("},")

            WriteJSON("""IncFromOwnHorse"":")
            WriteJSON("{")

            WriteJSON("""Receipts"":" & Val(rs.Fields("fig_474").Value & "") & ",")
            WriteJSON("""DeductSec57"":" & Val(rs.Fields("fig_475").Value & "") & ",")
            WriteJSON("""BalanceOwnRaceHorse"":" & Val(rs.Fields("fig_476").Value & "") & "")

            WriteJSON("},")
            ' The branches differ in their source: with a DIVBI row the five buckets come from
            ' txt1 to txt5 of its first row; without one, the whole DivInc lands in the last
            ' bucket.
            rs1.Open("select * from efile where code = '" & SqlCode & "' and type = 'DIVBI'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs1.RecordCount > 0 Then
                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")


                WriteJSON("""DateRange"":")
                WriteJSON("{")

                WriteJSON("""Upto15Of6"":" & Val(rs1.Fields("txt1").Value & "") & ",")
                WriteJSON("""Up16Of6To15Of9"":" & Val(rs1.Fields("txt2").Value & "") & ",")
                WriteJSON("""Up16Of9To15Of12"":" & Val(rs1.Fields("txt3").Value & "") & ",")
                WriteJSON("""Up16Of12To15Of3"":" & Val(rs1.Fields("txt4").Value & "") & ",")
                WriteJSON("""Up16Of3To31Of3"":" & Val(rs1.Fields("txt5").Value & "") & "")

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
                ' For example, a fig_460 of 12000 with no DIVBI row gives four zeros and 12000
                ' here.
                WriteJSON("""Up16Of3To31Of3"":" & DivInc & "")

                WriteJSON("}")

                WriteJSON("},")

            End If

            rs1.Close()

            WriteJSON("""IncFrmLottery"":")
            WriteJSON("{")


            WriteJSON("""DateRange"":")
            WriteJSON("{")

            WriteJSON("""Upto15Of6"":" & 0 & ",")
            WriteJSON("""Up16Of6To15Of9"":" & 0 & ",")
            WriteJSON("""Up16Of9To15Of12"":" & 0 & ",")
            WriteJSON("""Up16Of12To15Of3"":" & 0 & ",")
            ' Only the last bucket carries the lottery amount. If no lottery row exists,
            ' IncLtryPzl remains 0.
            WriteJSON("""Up16Of3To31Of3"":" & IncLtryPzl & "")

            WriteJSON("}")

            WriteJSON("},")

            WriteJSON("""DividendDTAA"":")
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

            ' Years 2022 and later get the extra all-zero dividend blocks, and DividendIncUs115BBD
            ' is added only for exactly 2022.
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then

                If Val(Mid(GlYear, 1, 4)) = 2022 Then

                    WriteJSON("""DividendIncUs115BBD"":")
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

                WriteJSON("""DividendIncUs115A1ai"":")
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

                WriteJSON("""DividendIncUs115AD1iDiv"":")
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

                WriteJSON("""DividendIncUs115AD1IBd"":")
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
            ' The block for 2025 and later is also fixed at zeros.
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
            WriteJSON("""TotOthSrcNoRaceHorse"":" & Val(rs.Fields("fig_new").Value & "") & ",")
            WriteJSON("""IncChargeableFrmOthSrc"":" & Val(rs.Fields("fig_499").Value & "") & "")
            ' The trailing comma after ScheduleOS leaves the caller responsible for writing the
            ' next property.
            WriteJSON("},")

        End If
        ' rs is closed whether or not the schedule was written, because every query above reopened
        ' it only after a Close.
        rs.Close()
        rs = Nothing

    End Sub


End Class

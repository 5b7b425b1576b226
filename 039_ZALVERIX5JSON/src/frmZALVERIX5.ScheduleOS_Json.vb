' Writes the "ScheduleOS" JSON object for the current Glcode by reading other-source income
' figures from the ret_dep1, efile and ret_other tables and passing text fragments to WriteJSON in
' output order. A first pass over the OTHS1 rows in ret_dep1 gathers every unlisted income
' description into GLOthInc, and the 5BBDA row into GLOthIncSp and BBDAInc. Single-row lookups
' then load the family pension, PF111 and PTIOS figures into locals. When ret_other has a row for
' the code, that row supplies most amounts, and a second pass over the same ret_dep1 rows writes
' the named fields and updates OTH464 and LOTTInc. The first four characters of GlYear decide
' which optional blocks appear. The object ends with "},", so the writer that runs next must
' supply a following member.
Imports ADODB
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears GLOthInc and GLOthIncSp on entry but only adds to OTH464, so that total grows with
    ''' each call unless something else resets it.
    ''' </summary>
    Private Sub SchOSJSON()
        Dim j0 As Integer
        ' Separator for OthersIncDtls array items: it is empty before the first item and "," after
        ' it, which keeps a comma out of the first position.
        Dim strComma81 As String
        strComma81 = ""
        GLOthInc = ""
        GLOthIncSp = ""
        ' The Double locals start at 0, so any lookup below that finds no row still writes 0 into
        ' the JSON.
        Dim tmpTot1 As Double
        Dim tmpFamPen As Double
        Dim tmpPF1 As Double
        Dim tmpPF2 As Double
        Dim tmpOOS1 As Double
        Dim tmpDIVBI As Double
        Dim tmpLOttery As Double

        Dim rsOS As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, which the "> 0" checks
        ' below depend on.
        rsOS.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsOS1 As New ADODB.Recordset
        rsOS1.CursorLocation = CursorLocationEnum.adUseClient

        ' Glcode is trimmed and its single quotes are doubled so it fits inside the SQL string
        ' literal; ordering by slno keeps GLOthInc in entry order.
        rsOS1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        '*****  Income Other Thna race horse

        If rsOS1.RecordCount > 0 Then
            rsOS1.MoveFirst()
            Do While rsOS1.EOF = False
                ' Appending "" turns a Null city into an empty string, which falls to Case Else.
                ' The listed descriptions do nothing here because the second pass writes them as
                ' named keys, so only the other descriptions end up in OthersIncDtls.
                Select Case rsOS1.Fields("city").Value & ""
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
                        If (rsOS1.Fields("name").Value = "5BBDA") Then
                            ' Each entry is "#name^amount". For example, a row named "Rent" with
                            ' Fig_1 "1500" appends "#Rent^1500"; Val turns an empty or non-numeric
                            ' figure into 0.
                            GLOthIncSp = GLOthIncSp & "#" & rsOS1.Fields("name").Value & "^" & "" & Val(rsOS1.Fields("Fig_1").Value & "")
                            ' Each 5BBDA row overwrites BBDAInc, so only the last one's figure
                            ' remains.
                            BBDAInc = Val(rsOS1.Fields("Fig_1").Value & "")
                        Else
                            GLOthInc = GLOthInc & "#" & rsOS1.Fields("name").Value & "^" & "" & Val(rsOS1.Fields("Fig_1").Value & "")
                        End If
                End Select

                rsOS1.MoveNext()
            Loop
        End If

        ' The recordset is closed so the same object can be reopened with the family pension
        ' query.
        rsOS1.Close()

        ' Only the first matching row's Fig_5 is used. tmpFamPen is later added to TotDeductions,
        ' GrossIncChrgblTaxAtAppRate, FamilyPension and AnyOtherIncome.
        rsOS1.Open("select * from ret_dep1 where city = 'Family Pension' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsOS1.RecordCount > 0 Then
            rsOS1.MoveFirst()
            tmpFamPen = Val(rsOS1.Fields("Fig_5").Value & "")
        End If
        rsOS1.Close()

        ' num1 of the PF111 row becomes TotalIncomeBenefit and is also added into
        ' IncChargeableSpecialRates; num2 becomes TotalTaxBenefit.
        rsOS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PF111'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsOS.RecordCount > 0 Then
            rsOS.MoveFirst()
            tmpPF1 = Val(rsOS.Fields("num1").Value & "")
            tmpPF2 = Val(rsOS.Fields("num2").Value & "")
        End If
        rsOS.Close()
        tmpOOS1 = 0
        ' The PTIOS num1 value is written later as NatofPassThrghIncome.
        rsOS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'PTIOS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsOS.RecordCount > 0 Then
            rsOS.MoveFirst()
            tmpOOS1 = Val(rsOS.Fields("num1").Value & "")
        End If
        rsOS.Close()

        ' Only the first ret_other row is read. If there is none, nothing is written, not even the
        ' "ScheduleOS" key, but GLOthInc, GLOthIncSp and BBDAInc have already been set by the
        ' first pass.
        rsOS.Open("select * from ret_other where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsOS.RecordCount > 0 Then
            rsOS.MoveFirst()
            ' WriteJSON fragments are joined directly, so each key is followed straight by its
            ' value or an opening brace.
            WriteJSON("""ScheduleOS"":")
            WriteJSON("{")

            WriteJSON("""IncOthThanOwnRaceHorse"":")

            WriteJSON("{")


            ' OthersInc is written only when the first pass found at least one unlisted
            ' description.
            If GLOthInc <> "" Then
                WriteJSON("""OthersInc"":")
                WriteJSON("{")
                WriteJSON("""OthersIncDtls"":")
                WriteJSON("[")

                strComma81 = ""
                Dim str2345 As String()
                ' GLOthInc starts with "#", so the first element after the split is empty. For
                ' example, "#Rent^1500#Gift^200" splits into "", "Rent^1500" and "Gift^200", and
                ' the empty element is skipped.
                str2345 = Split(GLOthInc, "#")
                For j0 = 0 To UBound(str2345)
                    If str2345(j0) <> "" And str2345(j0) <> "#" Then
                        Dim str2346 As String()
                        str2346 = Split(str2345(j0), "^")
                        WriteJSON(strComma81 & "{")
                        ' The description goes through JsonText before it is quoted. The amount is
                        ' written unquoted because it was produced by Val.
                        WriteJSON("""OthNatOfInc"":""" & JsonText(str2346(0)) & """,")
                        WriteJSON("""OthAmount"":" & str2346(1) & "")
                        WriteJSON("}")
                        strComma81 = ","
                    End If
                Next
                WriteJSON("]")
                ' The trailing comma is correct because IncChargblSplRateOS is always written
                ' next.
                WriteJSON("},")
            End If


            strComma81 = ""
            ' Val(Mid(GlYear, 1, 4)) reads the leading year. A GlYear that begins with 2020 gives
            ' 2020 and writes the PF block; one that begins with 2021 leaves it out.
            If Val(Mid(GlYear, 1, 4)) < 2021 Then
                WriteJSON("""TaxAccumulatedBalRecPF"":")
                WriteJSON("{")
                WriteJSON("""TotalIncomeBenefit"":" & tmpPF1 & ",")
                WriteJSON("""TotalTaxBenefit"":" & tmpPF2 & "")
                WriteJSON("},")

            End If


            WriteJSON("""IncChargblSplRateOS"":")
            WriteJSON("{")
            WriteJSON("""TotalAmtTaxUsDTAASchOs"":0")
            WriteJSON("},")


            WriteJSON("""Deductions"":")
            WriteJSON("{")
            WriteJSON("""Expenses"":" & Val(rsOS.Fields("fig_3010").Value & "") & ",")
            WriteJSON("""UsrIntExp57"":0,")
            WriteJSON("""IntExp57"":0,")
            WriteJSON("""Depreciation"":" & Val(rsOS.Fields("fig_3015").Value & "") & ",")
            ' + binds tighter than &, so the sum is computed before concatenation. For example,
            ' fig_3020 1000 plus tmpFamPen 15000 writes 16000.
            WriteJSON("""TotDeductions"":" & Val(rsOS.Fields("fig_3020").Value & "") + tmpFamPen & "")
            WriteJSON("},")

            ' Removes the special-rate parts from fig_470 and adds family pension back. For
            ' example, 100000 - 5000 (fig_477) - 2000 (fig_bbe), with the other parts 0, + 15000
            ' gives 108000.
            WriteJSON("""GrossIncChrgblTaxAtAppRate"":" & Val(rsOS.Fields("fig_470").Value & "") - Val(rsOS.Fields("fig_477").Value & "") - Val(rsOS.Fields("fig_bbd").Value & "") - Val(rsOS.Fields("fig_o1").Value & "") - Val(rsOS.Fields("fig_bbe").Value & "") - Val(rsOS.Fields("fig_bbf").Value & "") + tmpFamPen & ",")
            ' Sums the same five fields that the previous line subtracts, plus tmpPF1, so for the
            ' example above with tmpPF1 0 it writes 7000.
            WriteJSON("""IncChargeableSpecialRates"":" & Val(rsOS.Fields("fig_477").Value & "") + Val(rsOS.Fields("fig_o1").Value & "") + Val(rsOS.Fields("fig_bbd").Value & "") + Val(rsOS.Fields("fig_bbe").Value & "") + Val(rsOS.Fields("fig_bbf").Value & "") + tmpPF1 & ",")
            WriteJSON("""DividendGross"":" & Val(rsOS.Fields("fig_460").Value & "") & ",")
            ' A positive fig_460 goes entirely to DividendOthThan22e. A zero or negative value
            ' writes both keys as 0 only from 2021; earlier years write neither key.
            If Val(rsOS.Fields("fig_460").Value & "") > 0 Then
                WriteJSON("""DividendOthThan22e"":" & Val(rsOS.Fields("fig_460").Value & "") & ",")
                WriteJSON("""Dividend22e"":0,")
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2021 Then
                WriteJSON("""DividendOthThan22e"":0,")
                WriteJSON("""Dividend22e"":0,")
            End If
            ' Keeps the gross dividend for the fallback DividendIncUs115BBDA block, which is used
            ' when no DIVBI row exists.
            tmpDIVBI = Val(rsOS.Fields("fig_460").Value & "")
            WriteJSON("""InterestGross"":" & Val(rsOS.Fields("fig_461").Value & "") & ",")
            WriteJSON("""IntrstFrmSavingBank"":" & Val(rsOS.Fields("fig_intt1").Value & "") & ",")
            WriteJSON("""IntrstFrmTermDeposit"":" & Val(rsOS.Fields("fig_intt2").Value & "") & ",")
            WriteJSON("""IntrstFrmIncmTaxRefund"":" & Val(rsOS.Fields("fig_intt3").Value & "") & ",")
            WriteJSON("""NatofPassThrghIncome"":" & tmpOOS1 & ",")
            WriteJSON("""IntrstFrmOthers"":" & Val(rsOS.Fields("fig_intt4").Value & "") & ",")
            ' From 2021 on, PassThrIncOSChrgblSplRate is added as a fixed 0.
            If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                WriteJSON("""PassThrIncOSChrgblSplRate"":0,")
            End If
            WriteJSON("""RentFromMachPlantBldgs"":" & Val(rsOS.Fields("fig_462").Value & "") & ",")

            ' Repeats the first query, this time writing the listed descriptions as their own
            ' keys. Each key ends with a comma because OthersGross always follows the loop.
            rsOS1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'OTHS1' order by slno", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            '*****  Income Other Thna race horse

            If rsOS1.RecordCount > 0 Then
                rsOS1.MoveFirst()
                Do While rsOS1.EOF = False
                    Select Case rsOS1.Fields("city").Value & ""
                        Case "Tot562x"
                            WriteJSON("""Tot562x"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                            ' tmpTot1 is subtracted later from AnyOtherIncome and stays 0 if there
                            ' is no Tot562x row.
                            tmpTot1 = Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "aggrtvaluewithoutcons562x"
                            WriteJSON("""Aggrtvaluewithoutcons562x"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")

                            ' The five 562x component rows, but not Tot562x, are added into
                            ' OTH464.
                            OTH464 = OTH464 + Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "immovpropwithoutcons562x"
                            WriteJSON("""Immovpropwithoutcons562x"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")

                            OTH464 = OTH464 + Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "immovpropinadeqcons562x"
                            WriteJSON("""Immovpropinadeqcons562x"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")

                            OTH464 = OTH464 + Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "anyotherpropwithoutcons562x"
                            WriteJSON("""Anyotherpropwithoutcons562x"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")

                            OTH464 = OTH464 + Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "anyotherpropinadeqcons562x"
                            WriteJSON("""Anyotherpropinadeqcons562x"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")

                            OTH464 = OTH464 + Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "Winnings from lotteries, crossword puzzles etc."
                            WriteJSON("""LtryPzzlChrgblUs115BB"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                            ' The last lottery row sets both LOTTInc and tmpLOttery. tmpLOttery
                            ' fills the final period of IncFrmLottery.
                            LOTTInc = Val(rsOS1.Fields("Fig_1").Value & "")
                            tmpLOttery = Val(rsOS1.Fields("Fig_1").Value & "")
                        Case "Undisclosed Source"
                            WriteJSON("""IncChrgblUs115BBE"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Cash Credit u/s 68"
                            WriteJSON("""CashCreditsUs68"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Investments u/s 69"
                            WriteJSON("""UnExplndInvstmntsUs69"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Money etc. u/s 69A"
                            WriteJSON("""UnExplndMoneyUs69A"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Undisclosed investments etc. u/s 69B"
                            WriteJSON("""UnDsclsdInvstmntsUs69B"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Unexplained Expenditure etc. us/ 69C"
                            WriteJSON("""UnExplndExpndtrUs69C"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Amount borrowed or repaid on hundi u/s 69D"
                            WriteJSON("""AmtBrwdRepaidOnHundiUs69D"":" & Val(rsOS1.Fields("Fig_1").Value & "") & ",")
                        Case "Family Pension"
                            ' Fig_1 plus the Fig_5 family pension figure read earlier. For
                            ' example, 60000 + 15000 writes 75000.
                            WriteJSON("""FamilyPension"":" & Val(rsOS1.Fields("Fig_1").Value & "") + tmpFamPen & ",")
                        Case Else
                    End Select

                    rsOS1.MoveNext()
                Loop
            End If

            rsOS1.Close()

            WriteJSON("""OthersGross"":" & Val(rsOS.Fields("fig_bbd").Value & "") & ",")

            WriteJSON("""BalanceNoRaceHorse"":" & Val(rsOS.Fields("fig_473").Value & "") & ",")
            ' Last member of IncOthThanOwnRaceHorse, so it has no trailing comma. For example,
            ' fig_464 50000 - fig_477 5000 - tmpTot1 10000 + tmpFamPen 15000 gives 50000.
            WriteJSON("""AnyOtherIncome"":" & Val(rsOS.Fields("fig_464").Value & "") - Val(rsOS.Fields("fig_477").Value & "") - tmpTot1 + tmpFamPen & "")
            WriteJSON("},")

            WriteJSON("""IncFromOwnHorse"":")
            WriteJSON("{")
            ' The race horse figures are written as stored, with no recalculation.
            WriteJSON("""Receipts"":" & Val(rsOS.Fields("fig_474").Value & "") & ",")
            WriteJSON("""DeductSec57"":" & Val(rsOS.Fields("fig_475").Value & "") & ",")
            WriteJSON("""BalanceOwnRaceHorse"":" & Val(rsOS.Fields("fig_476").Value & "") & "")
            WriteJSON("},")

            ' A DIVBI row supplies the five period amounts from txt1 to txt5 through Val. Without
            ' one, the whole gross dividend goes into the last period and the others are 0.
            rsOS1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DIVBI'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsOS1.RecordCount > 0 Then
                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":" & Val(rsOS1.Fields("txt1").Value & "") & ",")
                WriteJSON("""Up16Of6To15Of9"":" & Val(rsOS1.Fields("txt2").Value & "") & ",")
                WriteJSON("""Up16Of9To15Of12"":" & Val(rsOS1.Fields("txt3").Value & "") & ",")
                WriteJSON("""Up16Of12To15Of3"":" & Val(rsOS1.Fields("txt4").Value & "") & ",")
                WriteJSON("""Up16Of3To31Of3"":" & Val(rsOS1.Fields("txt5").Value & "") & "")
                WriteJSON("}")
                WriteJSON("},")
            Else
                WriteJSON("""DividendIncUs115BBDA"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Up16Of6To15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":" & tmpDIVBI & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            rsOS1.Close()



            ' All lottery income is placed in the final period; the earlier periods are always 0.
            WriteJSON("""IncFrmLottery"":")
            WriteJSON("{")
            WriteJSON("""DateRange"":")
            WriteJSON("{")
            WriteJSON("""Upto15Of6"":0,")
            WriteJSON("""Up16Of6To15Of9"":0,")
            WriteJSON("""Up16Of9To15Of12"":0,")
            WriteJSON("""Up16Of12To15Of3"":0,")
            WriteJSON("""Up16Of3To31Of3"":" & tmpLOttery & "")
            WriteJSON("}")
            WriteJSON("},")

            ' DividendDTAA is always written with every period 0.
            WriteJSON("""DividendDTAA"":")
            WriteJSON("{")
            WriteJSON("""DateRange"":")
            WriteJSON("{")
            WriteJSON("""Upto15Of6"":0,")
            WriteJSON("""Up16Of6To15Of9"":0,")
            WriteJSON("""Up16Of9To15Of12"":0,")
            WriteJSON("""Up16Of12To15Of3"":0,")
            WriteJSON("""Up16Of3To31Of3"":0")
            WriteJSON("}")
            WriteJSON("},")

            ' From 2022 on, four more dividend blocks are added, each with every period 0.
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                WriteJSON("""DividendIncUs115A1ai"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Up16Of6To15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115AC"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Up16Of6To15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")


                WriteJSON("""DividendIncUs115AD1iDiv"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Up16Of6To15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")

                WriteJSON("""DividendIncUs115AD1IBd"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Up16Of6To15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")

                If Val(Mid(GlYear, 1, 4)) < 2022 Then
                    WriteJSON("""NOT89A"":")
                    WriteJSON("{")
                    WriteJSON("""DateRange"":")
                    WriteJSON("{")
                    WriteJSON("""Upto15Of6"":0,")
                    WriteJSON("""Up16Of6To15Of9"":0,")
                    WriteJSON("""Up16Of9To15Of12"":0,")
                    WriteJSON("""Up16Of12To15Of3"":0,")
                    WriteJSON("""Up16Of3To31Of3"":0")
                    WriteJSON("}")
                    WriteJSON("},")

                End If
            End If

            ' From 2025 on, one more all-zero dividend block is added.
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""DividendIncUs115BBDAaiii"":")
                WriteJSON("{")
                WriteJSON("""DateRange"":")
                WriteJSON("{")
                WriteJSON("""Upto15Of6"":0,")
                WriteJSON("""Up16Of6To15Of9"":0,")
                WriteJSON("""Up16Of9To15Of12"":0,")
                WriteJSON("""Up16Of12To15Of3"":0,")
                WriteJSON("""Up16Of3To31Of3"":0")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' fig_new and fig_499 are written as stored. IncChargeableFrmOthSrc is the last
            ' member, so it has no comma.
            WriteJSON("""TotOthSrcNoRaceHorse"":" & Val(rsOS.Fields("fig_new").Value & "") & ",")
            WriteJSON("""IncChargeableFrmOthSrc"":" & Val(rsOS.Fields("fig_499").Value & "") & "")

            ' Closes ScheduleOS with a trailing comma, so the next writer must add another member.
            WriteJSON("},")

        End If

        ' rsOS was opened on ret_other whether or not a row was found, so it is closed outside the
        ' If.
        rsOS.Close()

        rsOS = Nothing
    End Sub
End Class

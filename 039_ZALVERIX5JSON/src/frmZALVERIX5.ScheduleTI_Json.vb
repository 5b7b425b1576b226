' Builds the "PartB-TI" member of a JSON document for the record keyed by Glcode. It emits the
' output as text fragments through WriteJSON, so the order of calls is the order of the output.
' From 2025 on it first reads rate-wise capital gain figures from five efile rows into locals. It
' then reads one zalverix_1 row and writes income heads, capital gains, losses, deductions and
' totals, choosing keys and sources by the four-digit year at the start of GlYear. Further efile
' and ret_mat lookups supply the long-term split, the special-rate income and the deemed income
' figure, and GLVDAC and GLVDAP are added into several totals.
Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits Form

    ''' <summary>
    ''' Call this where a JSON member is expected. The object it writes ends with "}," so the caller
    ''' has to write another member after it, and with no zalverix_1 row nothing is written at all.
    ''' </summary>
    Private Sub SchTIJSON()
        ' rsxml first holds the efile rate rows and then the zalverix_1 row, which stays open
        ' until the end because most values come from it; rs is reused for the side lookups and
        ' closed after each one.
        Dim rsxml As New Recordset
        rsxml.CursorLocation = CursorLocationEnum.adUseClient

        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient

        ' Each rate figure starts at 0 so the JSON still gets a number when the year is before
        ' 2025 or the efile row is missing.
        Dim s_cg_30 As Double = 0
        Dim s_cg_35 As Double = 0
        Dim l_cg_10 As Double = 0
        Dim l_cg_12_5 As Double = 0
        Dim s_cg_30_tot As Double = 0
        Dim s_cg_35_tot As Double = 0
        Dim l_cg_10_tot As Double = 0
        Dim l_cg_12_5_tot As Double = 0
        Dim l_124_add_cg_125_tot As Double = 0
        Dim l_124_add_cg_25_tot As Double = 0
        ' The rate-wise capital gain figures are read only from 2025. In earlier years they stay 0
        ' and the zalverix_1 columns are used instead.
        If Val(Mid(GlYear, 1, 4)) >= 2025 Then
            ' Each efile query uses only the first row of its type; Replace doubles any single
            ' quote so a quote in Glcode stays inside the SQL literal.
            rsxml.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsxml.RecordCount > 0 Then
                rsxml.MoveFirst()
                ' Joining the field with "" turns a Null into an empty string, which Val reads as
                ' 0, so a blank field adds nothing; for example, txt1 "1500" and a Null txt3 give
                ' 1500.
                s_cg_30 = Val(rsxml.Fields("txt1").Value & "") + Val(rsxml.Fields("txt3").Value & "")
                s_cg_30_tot = Val(rsxml.Fields("txt2").Value & "")
            End If
            rsxml.Close()
            rsxml.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsxml.RecordCount > 0 Then
                rsxml.MoveFirst()
                s_cg_35 = Val(rsxml.Fields("txt1").Value & "") + Val(rsxml.Fields("txt3").Value & "")
                s_cg_35_tot = Val(rsxml.Fields("txt2").Value & "")
            End If
            rsxml.Close()

            rsxml.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsxml.RecordCount > 0 Then
                rsxml.MoveFirst()
                ' For SP_LTCG1 only txt4 is read, not the txt1 plus txt3 sum that the other rows
                ' use.
                l_cg_10 = Val(rsxml.Fields("txt4").Value & "")
                l_cg_10_tot = Val(rsxml.Fields("txt2").Value & "")
            End If
            rsxml.Close()

            rsxml.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsxml.RecordCount > 0 Then
                rsxml.MoveFirst()
                l_cg_12_5 = Val(rsxml.Fields("txt1").Value & "") + Val(rsxml.Fields("txt3").Value & "")
                l_124_add_cg_125_tot = Val(rsxml.Fields("txt2").Value & "")
            End If
            rsxml.Close()
            rsxml.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsxml.RecordCount > 0 Then
                rsxml.MoveFirst()
                ' For SP_LTCG3 the amount is txt1 plus txt4, kept in l_124_add_cg_25_tot, which
                ' later becomes "LongTerm20Per".
                l_124_add_cg_25_tot = Val(rsxml.Fields("txt1").Value & "") + Val(rsxml.Fields("txt4").Value & "")
                l_cg_12_5_tot = Val(rsxml.Fields("txt2").Value & "")
            End If
            rsxml.Close()
        End If
        rsxml.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no zalverix_1 row, the whole PartB-TI object is left out, comma included. Only the first
        ' matching row is used.
        If rsxml.RecordCount > 0 Then
            ' Every member except the last in its object ends with a comma, and the last one (for
            ' example TotProfBusGain) has none, so adding or removing a member means moving that
            ' comma too.
            WriteJSON("""PartB-TI"":")
            WriteJSON("{")
            WriteJSON("""IncomeFromHP"":" & Val(rsxml.Fields("fig_hp").Value & "") & ",")
            WriteJSON("""ProfBusGain"":")
            WriteJSON("{")
            WriteJSON("""ProfGainNoSpecBus"":" & Val(rsxml.Fields("fig_3i").Value & "") & ",")
            WriteJSON("""ProfGainSpecBus"":" & Val(rsxml.Fields("fig_3ii").Value & "") & ",")
            WriteJSON("""ProfGainSpecifiedBus"":0,")
            WriteJSON("""IncChrgblTaxSplRate"":0,")
            WriteJSON("""TotProfBusGain"":" & Val(rsxml.Fields("fig_pgbp").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""CapGain"":")
            WriteJSON("{")
            WriteJSON("""ShortTerm"":")
            WriteJSON("{")
            ' A GlYear of "2024-25" gives Val("2024") = 2024 and takes the zalverix_1 columns;
            ' "2025-26" gives 2025 and writes the efile sums, adding a "ShortTerm20Per" key. In
            ' both cases ShortTermAppRate and TotalShortTerm come from zalverix_1.
            If Val(Mid(GlYear, 1, 4)) < 2025 Then
                WriteJSON("""ShortTerm15Per"":" & Val(rsxml.Fields("fig_s_cap1").Value & "") & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rsxml.Fields("fig_s_cap2").Value & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm"":" & Val(rsxml.Fields("fig_s_cap3").Value & "") & "")
            Else
                WriteJSON("""ShortTerm15Per"":" & s_cg_30 & ",")
                WriteJSON("""ShortTerm20Per"":" & s_cg_35 & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rsxml.Fields("fig_s_cap2").Value & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm"":" & Val(rsxml.Fields("fig_s_cap3").Value & "") & "")
            End If
            WriteJSON("},")
            WriteJSON("""LongTerm"":")
            WriteJSON("{")
            ' Only the presence of an LTCG efile row decides the branch. With a row, years before
            ' 2025 read num2 and num1 from it and later years use the locals read above, while
            ' TotalLongTerm comes from zalverix_1 in both cases.
            rs.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2025 Then
                    WriteJSON("""LongTerm10Per"":" & Val(rs.Fields("num2").Value & "") & ",")
                    WriteJSON("""LongTerm20Per"":" & Val(rs.Fields("num1").Value & "") & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    WriteJSON("""TotalLongTerm"":" & Val(rsxml.Fields("fig_l_cap1").Value & "") & "")
                Else
                    WriteJSON("""LongTerm10Per"":" & l_cg_10 & ",")
                    WriteJSON("""LongTerm12_5Per"":" & l_cg_12_5 & ",")
                    WriteJSON("""LongTerm20Per"":" & l_124_add_cg_25_tot & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    WriteJSON("""TotalLongTerm"":" & Val(rsxml.Fields("fig_l_cap1").Value & "") & "")
                End If
            Else
                ' Without an LTCG row every long-term key is 0, the total included, and the 12.5
                ' key appears only from 2025 so the key set matches the branch above.
                WriteJSON("""LongTerm10Per"":0,")
                If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                    WriteJSON("""LongTerm12_5Per"":0,")
                End If
                WriteJSON("""LongTerm20Per"":0,")
                WriteJSON("""LongTermSplRateDTAA"":0,")
                WriteJSON("""TotalLongTerm"":0")
            End If
            rs.Close()
            WriteJSON("},")

            ' Before 2023 these two keys are left out, but GLVDAC is still added into
            ' TotalCapGains.
            If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                WriteJSON("""ShortTermLongTermTotal"":" & Val(rsxml.Fields("fig_total_cap").Value & "") & ",")
                WriteJSON("""CapGains30Per115BBH"":" & GLVDAC & ",")
            End If
            ' Addition binds tighter than &, so the sum is formed before concatenation:
            ' fig_total_cap 1000 and GLVDAC 200 write 1200, not "1000200".
            WriteJSON("""TotalCapGains"":" & Val(rsxml.Fields("fig_total_cap").Value & "") + GLVDAC & "")
            WriteJSON("},")

            WriteJSON("""IncFromOS"":")
            WriteJSON("{")
            WriteJSON("""OtherSrcThanOwnRaceHorse"":" & Val(rsxml.Fields("fig_Other_other").Value & "") & ",")
            WriteJSON("""IncChargblSplRate"":" & Val(rsxml.Fields("fig_fbt_refund").Value & "") & ",")
            WriteJSON("""FromOwnRaceHorse"":" & Val(rsxml.Fields("fig_other_race").Value & "") & ",")
            WriteJSON("""TotIncFromOS"":" & Val(rsxml.Fields("fig_other").Value & "") & "")
            WriteJSON("},")
            ' TotalTI, BalanceAfterSetoffLosses, GrossTotalIncome, TotalIncome and both
            ' special-rate figures add GLVDAC and GLVDAP to the stored figure, using whatever
            ' values those two hold when this runs.
            WriteJSON("""TotalTI"":" & Val(rsxml.Fields("fig_tot_heads").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""CurrentYearLoss"":" & Val(rsxml.Fields("fig_loss_set").Value & "") & ",")
            WriteJSON("""BalanceAfterSetoffLosses"":" & Val(rsxml.Fields("fig_bal_loss").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""BroughtFwdLossesSetoff"":" & Val(rsxml.Fields("fig_bf_loss_set").Value & "") & ",")
            WriteJSON("""GrossTotalIncome"":" & Val(rsxml.Fields("fig_gti").Value & "") + GLVDAC + GLVDAP & ",")
            ' When a SITOT efile row exists its txt1 is used; otherwise fig_fbt_payable is used,
            ' the same column that later feeds IncChargeableTaxSplRates.
            rs.Open("Select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SITOT'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs.Fields("txt1").Value & "") + GLVDAC + GLVDAP & ",")
            Else
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rsxml.Fields("fig_fbt_payable").Value & "") + GLVDAC + GLVDAP & ",")
            End If
            rs.Close()
            WriteJSON("""DeductionsUndSchVIADtl"":")
            WriteJSON("{")
            ' The written split of fig_ded depends only on DedTot1 + DedTot3: Part B is capped at
            ' that sum and Part C takes the rest. For example, fig_ded 50000 with a sum of 30000
            ' gives 30000 and 20000, while fig_ded 25000 gives 25000 and 0.
            If Val(rsxml.Fields("fig_ded").Value & "") > DedTot1 + DedTot2 + DedTot3 Then
                If Val(rsxml.Fields("fig_ded").Value & "") > DedTot1 + DedTot3 Then
                    WriteJSON("""PartBchapterVIA"":" & DedTot1 + DedTot3 & ",")
                    WriteJSON("""PartCchapterVIA"":" & Val(rsxml.Fields("fig_ded").Value & "") - DedTot1 - DedTot3 & ",")
                Else
                    WriteJSON("""PartBchapterVIA"":" & Val(rsxml.Fields("fig_ded").Value & "") & ",")
                    WriteJSON("""PartCchapterVIA"":0,")
                End If
            Else
                If Val(rsxml.Fields("fig_ded").Value & "") > DedTot1 + DedTot3 Then
                    WriteJSON("""PartBchapterVIA"":" & DedTot1 + DedTot3 & ",")
                    WriteJSON("""PartCchapterVIA"":" & Val(rsxml.Fields("fig_ded").Value & "") - DedTot1 - DedTot3 & ",")
                Else
                    WriteJSON("""PartBchapterVIA"":" & Val(rsxml.Fields("fig_ded").Value & "") & ",")
                    WriteJSON("""PartCchapterVIA"":0,")
                End If
            End If
            ' TotDeductUndSchVIA is the whole fig_ded, so Part B plus Part C always equals it.
            WriteJSON("""TotDeductUndSchVIA"":" & Val(rsxml.Fields("fig_ded").Value & "") & "")
            WriteJSON("},")
            WriteJSON("""DeductionsUnder10Aor10AA"":0,")
            ' Only the year 2021 adds these three zero keys; every other year leaves them out.
            If Val(Mid(GlYear, 1, 4)) = 2021 Then
                WriteJSON("""IncInvstmntFundRefrd"":0,")
                WriteJSON("""IncBusTrustRefrd"":0,")
                WriteJSON("""IncNtFrmngPartOfTotalInc"":0,")
            End If
            WriteJSON("""TotalIncome"":" & Val(rsxml.Fields("fig_ti").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""IncChargeableTaxSplRates"":" & Val(rsxml.Fields("fig_fbt_payable").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""NetAgricultureIncomeOrOtherIncomeForRate"":" & Val(rsxml.Fields("fig_agri").Value & "") & ",")
            WriteJSON("""AggregateIncome"":" & Val(rsxml.Fields("fig_total").Value & "") & ",")
            WriteJSON("""LossesOfCurrentYearCarriedFwd"":" & Val(rsxml.Fields("fig_cf_loss").Value & "") & ",")
            ' ret_mat is checked only for GLSTATUS 4, 6, 7 or 8 from 2024 on. A row whose Fig_7 is
            ' 0 or less writes 0, while a missing row or a positive Fig_7 writes fig_fbt_tax_paid,
            ' as every other case does.
            If (GLSTATUS = 4 Or GLSTATUS = 6 Or GLSTATUS = 7 Or GLSTATUS = 8) And Val(Mid(GlYear, 1, 4)) >= 2024 Then
                rs.Open("select * from ret_mat where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    If Val(rs.Fields("Fig_7").Value & "") > 0 Then
                        WriteJSON("""DeemedTotIncSec115JC"":" & Val(rsxml.Fields("fig_fbt_tax_paid").Value & "") & "")
                    Else
                        WriteJSON("""DeemedTotIncSec115JC"":0")
                    End If
                Else
                    WriteJSON("""DeemedTotIncSec115JC"":" & Val(rsxml.Fields("fig_fbt_tax_paid").Value & "") & "")
                End If
                rs.Close()
            Else
                WriteJSON("""DeemedTotIncSec115JC"":" & Val(rsxml.Fields("fig_fbt_tax_paid").Value & "") & "")
            End If
            ' The closing "}," ends PartB-TI with a comma and leaves the next member to the
            ' caller.
            WriteJSON("},")
        End If
        ' rsxml is closed here whether or not a row was found, because the zalverix_1 query opened
        ' it in both cases.
        rsxml.Close()
        rsxml = Nothing
        rs = Nothing
    End Sub

End Class

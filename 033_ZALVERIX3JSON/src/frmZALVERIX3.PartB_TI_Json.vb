' Builds the "PartB-TI" object of the return JSON from the figures stored for Glcode on
' Connection2, passing text to WriteJSON one fragment at a time. For years from 2025, five efile
' rows (SP_STCG1, SP_STCG2, SP_LTCG1, SP_LTCG2, SP_LTCG3) are read first into locals that later
' fill the short-term and long-term capital gain members. Earlier years take those figures from
' the zalverix_1 row and the LTCG efile row instead. GLVDAC, and on several totals also GLVDAP,
' are added onto the stored figures. The object closes with "}," so another member must follow it
' in the enclosing JSON.
Imports ADODB
Partial Public Class frmZALVERIX3
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Writes the "PartB-TI" member of the return JSON from the zalverix_1 row and efile rows for
	''' Glcode. The shape depends on the first four characters of GLYEAR.
	''' </summary>
	Private Sub SchTIJSON()
        ' With a client-side cursor, ADO's RecordCount gives the real row count instead of -1,
        ' which every RecordCount > 0 test below relies on.
        Dim rs As Recordset = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim Rs1 As Recordset = New Recordset
        Rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' These locals stay 0 when their efile row is missing or the year is before 2025, and zero
        ' is then what gets written.
        Dim YS15a1 As Double = 0
        Dim YS20a1 As Double = 0
        Dim LT10 As Double = 0
        Dim LT20 As Double = 0
        Dim LT125 As Double = 0
        Dim YS15a As Double = 0
        Dim YS20a As Double = 0
        Dim LT10a As Double = 0
        Dim LT20a As Double = 0
        Dim LT125a As Double = 0

        ' The year is the numeric value of GLYEAR's first four characters, so "2025-26" gives
        ' 2025, and a prefix that is not a number gives 0, which takes the pre-2025 path.
        If Val(Mid(GLYEAR, 1, 4)) >= 2025 Then
            ' Glcode is trimmed and each single quote is doubled so that it fits inside the SQL
            ' string literal. Only the first matching row is read.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                ' Appending "" turns a Null field into an empty string, which Val reads as 0. For
                ' example, txt1 "1000" and txt3 "250" give 1250.
                YS15a1 = Val(rs.Fields.Item("txt1").Value & "") + Val(rs.Fields.Item("txt3").Value & "")
                YS15a = Val(rs.Fields.Item("txt2").Value & "")
            End If
            rs.Close()

            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                YS20a1 = Val(rs.Fields.Item("txt1").Value & "") + Val(rs.Fields.Item("txt3").Value & "")
                YS20a = Val(rs.Fields.Item("txt2").Value & "")
            End If
            rs.Close()

            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                ' Unlike the other rows, SP_LTCG1 takes txt4 alone rather than a sum.
                LT10 = Val(rs.Fields.Item("txt4").Value & "")
                LT10a = Val(rs.Fields.Item("txt2").Value & "")
            End If
            rs.Close()

            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                LT125 = Val(rs.Fields.Item("txt1").Value & "") + Val(rs.Fields.Item("txt3").Value & "")
                LT125a = Val(rs.Fields.Item("txt2").Value & "")
            End If
            rs.Close()

            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                ' SP_LTCG3 adds txt1 and txt4, not txt3.
                LT20 = Val(rs.Fields.Item("txt1").Value & "") + Val(rs.Fields.Item("txt4").Value & "")
                LT20a = Val(rs.Fields.Item("txt2").Value & "")
            End If
            rs.Close()
        End If

        ' With no zalverix_1 row, nothing at all is written for this part, not even the key.
        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' The nesting opened here is PartB-TI, then CapGain, then ShortTerm, and each level is
            ' closed by a later "}," call.
            WriteJSON("""PartB-TI"":")
            WriteJSON("{")
            WriteJSON("""CapGain"":")
            WriteJSON("{")
            WriteJSON("""ShortTerm"":")
            WriteJSON("{")

            ' Before 2025 there is no ShortTerm20Per member and the 15% figure is fig_s_cap1. From
            ' 2025 both rate figures come from the efile sums, while ShortTermAppRate and
            ' TotalShortTerm still come from zalverix_1.
            If Val(Mid(GLYEAR, 1, 4)) < 2025 Then
                WriteJSON("""ShortTerm15Per"":" & Val(rs.Fields("fig_s_cap1").Value & "") & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rs.Fields("fig_s_cap2").Value & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm"":" & Val(rs.Fields("fig_s_cap3").Value & ""))
            Else
                WriteJSON("""ShortTerm15Per"":" & YS15a1 & ",")
                WriteJSON("""ShortTerm20Per"":" & YS20a1 & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rs.Fields("fig_s_cap2").Value & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm"":" & Val(rs.Fields("fig_s_cap3").Value & ""))
            End If
            WriteJSON("},")

            WriteJSON("""LongTerm"":")
            WriteJSON("{")
            ' Whether an LTCG efile row exists decides between real figures and zeros, even from
            ' 2025, when the written values come from the SP_LTCG rows rather than this one.
            Rs1.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='" & "LTCG" & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Rs1.RecordCount > 0 Then
                If Val(Mid(GLYEAR, 1, 4)) < 2025 Then
                    ' Before 2025, num2 feeds the 10% member and num1 feeds the 20% member.
                    WriteJSON("""LongTerm10Per"":" & Val(Rs1.Fields("num2").Value & "") & ",")
                    WriteJSON("""LongTerm20Per"":" & Val(Rs1.Fields("num1").Value & "") & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    ' The total comes from the zalverix_1 row, not from the LTCG row.
                    WriteJSON("""TotalLongTerm"":" & Val(rs.Fields("fig_l_cap1").Value & ""))
                Else
                    WriteJSON("""LongTerm10Per"":" & LT10 & ",")
                    WriteJSON("""LongTerm12_5Per"":" & LT125 & ",")
                    WriteJSON("""LongTerm20Per"":" & LT20 & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    WriteJSON("""TotalLongTerm"":" & Val(rs.Fields("fig_l_cap1").Value & ""))
                End If
            Else
                ' The same keys as the other branch are written, all 0, so TotalLongTerm is 0 here
                ' even when fig_l_cap1 holds a value.
                WriteJSON("""LongTerm10Per"":0,")
                If Val(Mid(GLYEAR, 1, 4)) >= 2025 Then
                    WriteJSON("""LongTerm12_5Per"":0,")
                End If
                WriteJSON("""LongTerm20Per"":0,")
                WriteJSON("""LongTermSplRateDTAA"":0,")
                WriteJSON("""TotalLongTerm"":0")
            End If
            Rs1.Close()
            WriteJSON("},")

            ' From 2023 the combined total and the GLVDAC member are added ahead of TotalCapGains.
            If Val(Mid(GLYEAR, 1, 4)) >= 2023 Then
                WriteJSON("""ShortTermLongTermTotal"":" & Val(rs.Fields("fig_total_cap").Value & "") & ",")
                WriteJSON("""CapGains30Per115BBH"":" & GLVDAC & ",")
            End If
            ' Because + binds tighter than &, the sum is formed before it is joined to the key.
            ' With fig_total_cap 5000 and GLVDAC 300 the member reads 5300.
            WriteJSON("""TotalCapGains"":" & Val(rs.Fields("fig_total_cap").Value & "") + GLVDAC)
            WriteJSON("},")

            ' The other-source figures all come straight from zalverix_1 columns, without GLVDAC
            ' or GLVDAP.
            WriteJSON("""IncFromOS"":")
            WriteJSON("{")
            WriteJSON("""OtherSrcThanOwnRaceHorse"":" & Val(rs.Fields("fig_Other_other").Value & "") & ",")
            WriteJSON("""IncChargblSplRate"":" & Val(rs.Fields("fig_fbt_refund").Value & "") & ",")
            WriteJSON("""FromOwnRaceHorse"":" & Val(rs.Fields("fig_other_race").Value & "") & ",")
            WriteJSON("""TotIncFromOS"":" & Val(rs.Fields("fig_other").Value & "") & "")
            WriteJSON("},")

            WriteJSON("""Salaries"":" & Val(rs.Fields("fig_sal").Value & "") & ",")
            WriteJSON("""IncomeFromHP"":" & Val(rs.Fields("fig_hp").Value & "") & ",")
            ' TotalTI, BalanceAfterSetoffLosses, GrossTotalIncome and TotalIncome add both GLVDAC
            ' and GLVDAP, whereas TotalCapGains adds only GLVDAC.
            WriteJSON("""TotalTI"":" & Val(rs.Fields("fig_tot_heads").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""CurrentYearLoss"":" & Val(rs.Fields("fig_loss_set").Value & "") & ",")
            WriteJSON("""BalanceAfterSetoffLosses"":" & Val(rs.Fields("fig_bal_loss").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""BroughtFwdLossesSetoff"":" & Val(rs.Fields("fig_bf_loss_set").Value & "") & ",")
            WriteJSON("""GrossTotalIncome"":" & Val(rs.Fields("fig_gti").Value & "") + GLVDAC + GLVDAP & ",")

            ' Rs1 is reused after its earlier Close. A SITOT row's txt1 takes precedence, and
            ' without one the member falls back to fig_fbt_payable.
            Rs1.Open("Select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='" & "SITOT" & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Rs1.RecordCount > 0 Then
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(Rs1.Fields("txt1").Value & "") + GLVDAC + GLVDAP & ",")
            Else
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs.Fields("fig_fbt_payable").Value & "") + GLVDAC + GLVDAP & ",")
            End If
            Rs1.Close()

            WriteJSON("""DeductionsUnderScheduleVIA"":" & Val(rs.Fields("fig_ded").Value & "") & ",")
            WriteJSON("""TotalIncome"":" & Val(rs.Fields("fig_ti").Value & "") + GLVDAC + GLVDAP & ",")
            ' This member always uses fig_fbt_payable, so it equals the previous member whenever
            ' no SITOT row exists.
            WriteJSON("""IncChargeableTaxSplRates"":" & Val(rs.Fields("fig_fbt_payable").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""NetAgricultureIncomeOrOtherIncomeForRate"":" & Val(rs.Fields("fig_agri").Value & "") & ",")
            WriteJSON("""AggregateIncome"":" & Val(rs.Fields("fig_total").Value & "") & ",")
            WriteJSON("""LossesOfCurrentYearCarriedFwd"":" & Val(rs.Fields("fig_cf_loss").Value & "") & ",")

            ' This is the last member of PartB-TI, so neither branch writes a trailing comma.
            If Val(Mid(GLYEAR, 1, 4)) >= 2023 Then
                WriteJSON("""DeemedIncomeUs115JC"":" & Val(rs.Fields("fig_fbt_tax_paid").Value & "") & "")
            Else
                WriteJSON("""DeemedIncomeUs115JC"":0")
            End If

            WriteJSON("},")
        End If
        ' rs is closed outside the If because it is opened whether or not a row was found. Rs1 was
        ' already closed inside.
        rs.Close()
        rs = Nothing
        Rs1 = Nothing
    End Sub
End Class

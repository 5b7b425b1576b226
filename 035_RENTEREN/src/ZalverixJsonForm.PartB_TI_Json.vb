' Builds the "PartB-TI" member of a JSON document for the client in Glcode. It reads ADODB
' recordsets on Con from efile rows and from the client's zalverix_1 row, and passes each fragment
' to WriteJSON in output order, so the order of the calls is the member order. The first four
' characters of GlYear decide which members are emitted and where some figures come from. GLVDAP
' is added to the business-income totals and GLVDAC to the capital-gain totals. The form also
' supplies DedTot1 and DedTot3, which set the split of the deduction total.
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the "PartB-TI" JSON object only when the client has an zalverix_1 row; otherwise nothing
    ''' is written. The object ends with "}," so the caller must write at least one more member
    ''' after it.
    ''' </summary>
    Private Sub SchTIJSON()
        ' Client-side cursors make RecordCount give the real row count, and every "RecordCount >
        ' 0" test below depends on that.
        Dim rs As Recordset = New RecordsetClass
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs11 As Recordset = New RecordsetClass
        rs11.CursorLocation = CursorLocationEnum.adUseClient
        Dim STCG15 As Double = 0
        Dim STCG20 As Double = 0
        Dim LTCG10 As Double = 0
        Dim LTCG1225 As Double = 0
        Dim LTCG20 As Double = 0

        Dim STCG15P As Double = 0
        Dim STCG20P As Double = 0
        Dim LTCG10B As Double = 0
        Dim LTCG1225B As Double = 0
        Dim LTCG20B As Double = 0

        ' The rate-split gains are loaded only from the 2025 year (first four characters of
        ' GlYear). In earlier years they stay 0 and the older zalverix_1 and LTCG columns are used
        ' instead.
        If Val(Mid(GlYear, 1, 4)) >= 2025 Then
            ' Single quotes in Glcode are doubled so the code stays inside the SQL string literal.
            ' Each efile type is read from its first row only.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                ' For each short-term type, txt1 and txt3 are added together. Null fields become
                ' "" and Val turns them into 0.
                STCG15 = CDbl(Val(rs.Fields("txt1").Value & "")) + CDbl(Val(rs.Fields("txt3").Value & ""))
                STCG15P = CDbl(Val(rs.Fields("txt2").Value & ""))
            End If
            rs.Close()
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                STCG20 = CDbl(Val(rs.Fields("txt1").Value & "")) + CDbl(Val(rs.Fields("txt3").Value & ""))
                STCG20P = CDbl(Val(rs.Fields("txt2").Value & ""))
            End If
            rs.Close()

            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                ' SP_LTCG1 takes its gain from txt4 alone. SP_LTCG2 adds txt1 and txt3, and
                ' SP_LTCG3 adds txt1 and txt4.
                LTCG10 = CDbl(Val(rs.Fields("txt4").Value & ""))
                LTCG10B = CDbl(Val(rs.Fields("txt2").Value & ""))
            End If
            rs.Close()
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                LTCG1225 = CDbl(Val(rs.Fields("txt1").Value & "")) + CDbl(Val(rs.Fields("txt3").Value & ""))
                LTCG1225B = CDbl(Val(rs.Fields("txt2").Value & ""))
            End If
            rs.Close()
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                LTCG20 = CDbl(Val(rs.Fields("txt1").Value & "")) + CDbl(Val(rs.Fields("txt4").Value & ""))
                LTCG20B = CDbl(Val(rs.Fields("txt2").Value & ""))
            End If
            rs.Close()
        End If

        Dim SpNum As Double = 0
        ' This read happens even when no zalverix_1 row exists. SpNum stays 0 when there is no LTCG
        ' row.
        rs11.Open("Select num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            rs11.MoveFirst()
            SpNum = Val(rs11.Fields("num3").Value & "")
        End If
        rs11.Close()

        rs.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then

            WriteJSON("""PartB-TI"":")
            WriteJSON("{")

            WriteJSON("""ProfBusGain"":")
            WriteJSON("{")

            ' SpNum, read earlier from the LTCG row's num3, is written here as
            ' ProfGainSpecifiedBus.
            WriteJSON("""ProfGainNoSpecBus"":" & Val(rs.Fields("fig_3i").Value & "") & ",")
            WriteJSON("""ProfGainSpecBus"":" & Val(rs.Fields("fig_3ii").Value & "") & ",")
            WriteJSON("""ProfGainSpecifiedBus"":" & SpNum & ",")
            WriteJSON("""ProfIncome115BBF"":" & GLVDAP & ",")
            ' The + is evaluated before the &, so the sum is built first and then turned into
            ' text. For example, fig_pgbp 100000 plus GLVDAP 5000 is written as
            ' "TotProfBusGain":105000. The last member of each object has no trailing comma
            ' because the "}," that closes it follows.
            WriteJSON("""TotProfBusGain"":" & Val(rs.Fields("fig_pgbp").Value & "") + GLVDAP & "" & "")

            WriteJSON("},")

            WriteJSON("""CapGain"":")
            WriteJSON("{")

            WriteJSON("""ShortTerm"":")
            WriteJSON("{")

            ' A GlYear starting "2024" takes this branch and emits no ShortTerm20Per. A GlYear
            ' starting "2025" uses the SP_STCG1 and SP_STCG2 sums loaded above. In both branches
            ' the application-rate and total figures come from zalverix_1.
            If Val(Mid(GlYear, 1, 4)) < 2025 Then
                WriteJSON("""ShortTerm15Per"":" & Val(rs.Fields("fig_s_cap1").Value & "") & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rs.Fields("fig_s_cap2").Value & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm""" & ":" & _
                       Val(rs.Fields("fig_s_cap3").Value & ""))
            Else
                WriteJSON("""ShortTerm15Per"":" & STCG15 & ",")
                WriteJSON("""ShortTerm20Per"":" & STCG20 & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rs.Fields("fig_s_cap2").Value & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm""" & ":" & _
                   Val(rs.Fields("fig_s_cap3").Value & ""))
            End If


            WriteJSON("},")

            WriteJSON("""LongTerm"":")
            WriteJSON("{")

            ' rs11 was closed after the num3 read, so it can be reopened here for the full LTCG
            ' row.
            rs11.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs11.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2025 Then
                    ' Before 2025 the LTCG row's num2 fills the 10% member and num1 fills the 20%
                    ' member. From 2025 the SP_LTCG sums are used instead. TotalLongTerm comes
                    ' from zalverix_1's fig_l_cap1 in both cases.
                    WriteJSON("""LongTerm10Per"":" & Val(rs11.Fields("num2").Value & "") & ",")
                    WriteJSON("""LongTerm20Per"":" & Val(rs11.Fields("num1").Value & "") & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    WriteJSON("""TotalLongTerm""" & ":" & _
                       Val(rs.Fields("fig_l_cap1").Value & ""))
                Else
                    WriteJSON("""LongTerm10Per"":" & LTCG10 & ",")
                    WriteJSON("""LongTerm12_5Per"":" & LTCG1225 & ",")
                    WriteJSON("""LongTerm20Per"":" & LTCG20 & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")

                    WriteJSON("""TotalLongTerm""" & ":" & _
                       Val(rs.Fields("fig_l_cap1").Value & ""))
                End If
            Else
                ' With no LTCG row, every member is written as 0. LongTerm12_5Per is still added
                ' from 2025 on, so the keys match the branch above for that year.
                WriteJSON("""LongTerm10Per"":0,")
                If Val(Mid(GlYear, 1, 4)) >= 2025 Then WriteJSON("""LongTerm12_5Per"":0,")
                WriteJSON("""LongTerm20Per"":0,")
                WriteJSON("""LongTermSplRateDTAA"":0,")
                WriteJSON("""TotalLongTerm"":0")
            End If

            rs11.Close()

            WriteJSON("},")

            ' From the 2023 year, the combined total and the GLVDAC figure are also listed as
            ' separate members. TotalCapGains adds GLVDAC to fig_total_cap in every year.
            If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                WriteJSON("""ShortTermLongTermTotal"":" & Val(rs.Fields("fig_total_cap").Value & "") & ",")
                WriteJSON("""CapGains30Per115BBH"":" & GLVDAC & ",")
            End If

            WriteJSON("""TotalCapGains"":" & Val(rs.Fields("fig_total_cap").Value & "") + GLVDAC & "" & "")

            WriteJSON("},")

            WriteJSON("""IncFromOS"":")
            WriteJSON("{")


            WriteJSON("""OtherSrcThanOwnRaceHorse"":" & Val(rs.Fields("fig_Other_other").Value & "") & ",")

            WriteJSON("""IncChargblSplRate"":" & Val(rs.Fields("fig_fbt_refund").Value & "") & ",")
            WriteJSON("""FromOwnRaceHorse"":" & Val(rs.Fields("fig_other_race").Value & "") & ",")
            WriteJSON("""TotIncFromOS""" & ":" & _
                       Val(rs.Fields("fig_other").Value & "") & "" & "")

            WriteJSON("},")



            WriteJSON("""DeductionsUndSchVIADtl"":")
            WriteJSON("{")

            ' The deduction total fig_ded is split into two parts. PartB is capped at DedTot1 +
            ' DedTot3, and any excess goes to PartC. For example, with fig_ded 50000, DedTot1
            ' 30000 and DedTot3 5000, PartB is 35000 and PartC is 15000. With fig_ded 20000, PartB
            ' is 20000 and PartC is 0.
            If Val(rs.Fields("fig_ded").Value & "") > DedTot1 + DedTot2 + DedTot3 Then
                If Val(rs.Fields("fig_ded").Value & "") > DedTot1 + DedTot3 Then
                    WriteJSON("""PartBchapterVIA"":" & DedTot1 + DedTot3 & ",")
                    WriteJSON("""PartCchapterVIA"":" & Val(rs.Fields("fig_ded").Value & "") - DedTot1 - DedTot3 & ",")
                Else
                    WriteJSON("""PartBchapterVIA"":" & Val(rs.Fields("fig_ded").Value & "") & ",")
                    WriteJSON("""PartCchapterVIA"":" & "0" & ",")
                End If
            Else
                If Val(rs.Fields("fig_ded").Value & "") > DedTot1 + DedTot3 Then
                    WriteJSON("""PartBchapterVIA"":" & DedTot1 + DedTot3 & ",")
                    WriteJSON("""PartCchapterVIA"":" & Val(rs.Fields("fig_ded").Value & "") - DedTot1 - DedTot3 & ",")
                Else
                    WriteJSON("""PartBchapterVIA"":" & Val(rs.Fields("fig_ded").Value & "") & ",")
                    WriteJSON("""PartCchapterVIA"":" & "0" & ",")
                End If
            End If
            WriteJSON("""TotDeductUndSchVIA"":" & Val(rs.Fields("fig_ded").Value & "") & "" & "")

            WriteJSON("},")

            ' Deduct4 is an Integer, so each Double assigned to it is rounded to a whole number.
            ' It ends up holding the AggregateIncome value.
            Dim Deduct4 As Integer = 0

            WriteJSON("""Salaries"":" & Val(rs.Fields("fig_sal").Value & "") & ",")
            WriteJSON("""IncomeFromHP"":" & Val(rs.Fields("fig_hp").Value & "") & ",")
            WriteJSON("""TotalTI"":" & _
                           Val(rs.Fields("fig_tot_heads").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""CurrentYearLoss"":" & Val(rs.Fields("fig_loss_set").Value & "") & ",")
            WriteJSON("""BalanceAfterSetoffLosses"":" & _
                       Val(rs.Fields("fig_bal_loss").Value & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""BroughtFwdLossesSetoff"":" & Val(rs.Fields("fig_bf_loss_set").Value & "") & ",")
            WriteJSON("""GrossTotalIncome"":" & _
                       Val(rs.Fields("fig_gti").Value & "") + GLVDAC + GLVDAP & ",")


            ' The SITOT row's txt1 is used as the special-rate income when that row exists.
            ' Otherwise zalverix_1's fig_fbt_payable is used. Either way GLVDAC and GLVDAP are
            ' added, and the result is kept in Deduct4.
            rs11.Open("Select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SITOT'", Con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs11.RecordCount > 0 Then
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs11.Fields("txt1").Value & "") + GLVDAC + GLVDAP & ",")
                WriteJSON("""IncChargeableTaxSplRates"":" & _
                      Val(rs11.Fields("txt1").Value & "") + GLVDAC + GLVDAP & ",")
                Deduct4 = Val(rs11.Fields("txt1").Value & "") + GLVDAC + GLVDAP
            Else
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs.Fields("fig_fbt_payable").Value & "") + GLVDAC + GLVDAP & ",")
                WriteJSON("""IncChargeableTaxSplRates"":" & _
                      Val(rs.Fields("fig_fbt_payable").Value & "") + GLVDAP + GLVDAC & ",")
                Deduct4 = Val(rs.Fields("fig_fbt_payable").Value & "") + GLVDAP + GLVDAC
            End If
            rs11.Close()

            WriteJSON("""DeductionsUnder10Aor10AA"":0,")

            WriteJSON("""TotalIncome"":" & _
                      Val(rs.Fields("fig_ti").Value & "") + GLVDAP + GLVDAC & ",")

            ' AggregateIncome is total income minus special-rate income, plus agricultural income.
            ' For example, fig_ti 800000 with no GLVDAP or GLVDAC, SITOT 200000 and fig_agri 50000
            ' gives 600000 + 50000 = 650000.
            Deduct4 = Val(rs.Fields("fig_ti").Value & "") + GLVDAP + GLVDAC - Deduct4

            WriteJSON("""NetAgricultureIncomeOrOtherIncomeForRate"":" & _
                     Val(rs.Fields("fig_agri").Value & "") & ",")

            Deduct4 = Deduct4 + Val(rs.Fields("fig_agri").Value & "")
            ' A negative result is written as 0. From the 2022 year, a fig_nortax of zero or less
            ' also forces AggregateIncome to 0.
            If Deduct4 < 0 Then Deduct4 = 0
            If Val(rs.Fields("fig_nortax").Value & "") <= 0 And Val(Mid(GlYear, 1, 4)) >= 2022 Then Deduct4 = 0
            WriteJSON("""AggregateIncome"":" & Deduct4 & ",")

            WriteJSON("""LossesOfCurrentYearCarriedFwd"":" & _
                       Val(rs.Fields("fig_cf_loss").Value & "") & ",")
            WriteJSON("""DeemedIncomeUs115JC"":" & _
                        Val(rs.Fields("fig_fbt_tax_paid").Value & "") & "" & "")

            WriteJSON("},")
        End If
        ' This closes the zalverix_1 recordset whether or not a row was found, because it was
        ' opened before the RecordCount test.
        rs.Close()

        rs = Nothing
        rs11 = Nothing
    End Sub
End Class

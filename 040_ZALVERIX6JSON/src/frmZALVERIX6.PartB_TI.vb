' Emits the total-income block of a JSON return for the client in Glcode, taking most figures from
' that client's zalverix_1 row and some from typed efile rows. The first four characters of
' GlYear, read as a number, decide which members are written: from 2025 the per-rate capital gain
' figures are first loaded from efile rows into locals, then used while writing. WriteJSON
' receives the text piece by piece in output order, with commas placed by hand, so the order of
' calls is the JSON's structure. Form-level values GLVDAC, GLVDAP and DedTot1 to DedTot3 are read
' here but set elsewhere, and must be ready before this runs.
Imports System
Imports sql = System.Data.SqlClient
Imports adodb
Imports System.Security.Cryptography
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the "PartB-TI" member of the return through WriteJSON. Without an zalverix_1 row for
    ''' Glcode nothing is written at all. With a row, the member ends with "}," so the caller must
    ''' write another member after it.
    ''' </summary>
    Private Sub SchTIJSON()

        Dim rs1 As New ADODB.Recordset
        ' A client-side cursor is used so RecordCount gives the real number of rows; the checks
        ' below depend on that count being above zero.
        rs1.CursorLocation = CursorLocationEnum.adUseClient

        Dim rs11 As New ADODB.Recordset
        rs11.CursorLocation = CursorLocationEnum.adUseClient
        Dim STn1 As Double = 0
        Dim STn2 As Double = 0
        Dim LTn1 As Double = 0
        Dim LTn2 As Double = 0
        Dim LTn3 As Double = 0
        Dim STn2_ As Double = 0
        Dim STn3_ As Double = 0
        Dim LTn1_ As Double = 0
        Dim LTn2_ As Double = 0
        Dim LTn3_ As Double = 0
        ' For a GlYear starting "2025", Val(Mid(...)) gives 2025, so this block runs; for earlier
        ' years the short- and long-term locals stay 0 and are not written.
        If Val(Mid(GlYear, 1, 4)) >= 2025 Then
            ' Replace doubles any single quote in the code so it stays inside the SQL string
            ' literal. Appending "" to each field before Val turns a null field into an empty
            ' string, which Val reads as 0.
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG1'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                ' Only the first matching row counts; for example txt1 = 40000 and txt3 = 5000
                ' give STn1 = 45000.
                STn1 = Val(rs1!txt1 & "") + Val(rs1!txt3 & "")
                STn2_ = Val(rs1!txt2 & "")
            End If
            ' The recordset must be closed before it is opened again with the next query.
            rs1.Close()
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_STCG2'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                STn2 = Val(rs1!txt1 & "") + Val(rs1!txt3 & "")
                STn3_ = Val(rs1!txt2 & "")
            End If
            rs1.Close()
            'long term
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG1'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                LTn1 = Val(rs1!txt4 & "")
                LTn1_ = Val(rs1!txt2 & "")
            End If
            rs1.Close()
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG2'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                LTn2 = Val(rs1!txt1 & "") + Val(rs1!txt3 & "")
                LTn2_ = Val(rs1!txt2 & "")
            End If
            rs1.Close()
            rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SP_LTCG3'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                ' Unlike the other rows, this one adds txt4 rather than txt3 to txt1.
                LTn3 = Val(rs1!txt1 & "") + Val(rs1!txt4 & "")
                LTn3_ = Val(rs1!txt2 & "")
            End If
            rs1.Close()
        End If


        ' If no zalverix_1 row exists, nothing is written and the recordset is still closed below.
        rs1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            WriteJSON("""PartB-TI"":")
            WriteJSON("{")
            WriteJSON("""IncomeFromHP"":" & Val(rs1!fig_hp & "") & ",")
            WriteJSON("""ProfBusGain"":")
            WriteJSON("{")
            WriteJSON("""ProfGainNoSpecBus"":" & Val(rs1!fig_3i & "") & ",")
            If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                WriteJSON("""IncmForeignCompRule10TIA"":0,")
            End If
            WriteJSON("""ProfGainSpecBus"":" & Val(rs1!fig_3ii & "") & ",")
            WriteJSON("""ProfGainSpecifiedBus"":0,")
            WriteJSON("""IncChrgblTaxSplRate"":0,")
            ' Each object's last member has no trailing comma; the following "}," closes the
            ' object and separates it from the next member.
            WriteJSON("""TotProfBusGain"":" & Val(rs1!fig_pgbp & "") & "")
            WriteJSON("},")
            WriteJSON("""CapGain"":")
            WriteJSON("{")
            WriteJSON("""ShortTerm"":")
            WriteJSON("{")
            If Val(Mid(GlYear, 1, 4)) < 2025 Then
                WriteJSON("""ShortTerm15Per"":" & Val(rs1!fig_s_cap1 & "") & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rs1!fig_s_cap2 & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm"":" & Val(rs1!fig_s_cap3 & "") & "")
            Else
                ' From 2025 the 15% and 20% short-term figures come from the efile locals, while
                ' the applicable-rate and total figures still come from zalverix_1.
                WriteJSON("""ShortTerm15Per"":" & STn1 & ",")
                WriteJSON("""ShortTerm20Per"":" & STn2 & ",")
                WriteJSON("""ShortTerm30Per"":0,")
                WriteJSON("""ShortTermAppRate"":" & Val(rs1!fig_s_cap2 & "") & ",")
                WriteJSON("""ShortTermSplRateDTAA"":0,")
                WriteJSON("""TotalShortTerm"":" & Val(rs1!fig_s_cap3 & "") & "")
            End If
            WriteJSON("},")
            WriteJSON("""LongTerm"":")
            WriteJSON("{")
            ' Rate figures are written only when an LTCG efile row exists; otherwise every
            ' long-term member is 0, including the total.
            rs11.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs11.RecordCount > 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2025 Then
                    ' Before 2025, num2 supplies the 10% figure and num1 the 20% figure.
                    WriteJSON("""LongTerm10Per"":" & Val(rs11!num2 & "") & ",")
                    WriteJSON("""LongTerm20Per"":" & Val(rs11!num1 & "") & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    WriteJSON("""TotalLongTerm"":" & Val(rs1!fig_l_cap1 & "") & "")
                Else
                    WriteJSON("""LongTerm10Per"":" & LTn1 & ",")
                    WriteJSON("""LongTerm12_5Per"":" & LTn2 & ",")
                    WriteJSON("""LongTerm20Per"":" & LTn3 & ",")
                    WriteJSON("""LongTermSplRateDTAA"":0,")
                    WriteJSON("""TotalLongTerm"":" & Val(rs1!fig_l_cap1 & "") & "")
                End If
            Else
                WriteJSON("""LongTerm10Per"":0,")
                If Val(Mid(GlYear, 1, 4)) >= 2025 Then
                    WriteJSON("""LongTerm12_5Per"":0,")
                End If

                WriteJSON("""LongTerm20Per"":0,")
                WriteJSON("""LongTermSplRateDTAA"":0,")
                WriteJSON("""TotalLongTerm"":0")
            End If
            rs11.Close()
            WriteJSON("},")
            ' From 2023 two more members are written: the combined total, and GLVDAC as its own
            ' member.
            If Val(Mid(GlYear, 1, 4)) >= 2023 Then
                WriteJSON("""ShortTermLongTermTotal"":" & Val(rs1!fig_total_cap & "") & ",")
                WriteJSON("""CapGains30Per115BBH"":" & GLVDAC & ",")
            End If
            ' Addition binds tighter than &, so the sum is formed before concatenation;
            ' fig_total_cap = 50000 and GLVDAC = 10000 write "TotalCapGains":60000.
            WriteJSON("""TotalCapGains"":" & Val(rs1!fig_total_cap & "") + GLVDAC & "")
            WriteJSON("},")
            WriteJSON("""IncFromOS"":")
            WriteJSON("{")
            WriteJSON("""OtherSrcThanOwnRaceHorse"":" & Val(rs1!fig_Other_other & "") & ",")
            WriteJSON("""IncChargblSplRate"":" & Val(rs1!fig_fbt_refund & "") & ",")
            WriteJSON("""FromOwnRaceHorse"":" & Val(rs1!fig_other_race & "") & ",")
            WriteJSON("""TotIncFromOS"":" & Val(rs1!fig_other & "") & "")
            WriteJSON("},")
            ' GLVDAC and GLVDAP are added to these income totals but not to the loss figures
            ' written between them.
            WriteJSON("""TotalTI"":" & Val(rs1!fig_tot_heads & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""CurrentYearLoss"":" & Val(rs1!fig_loss_set & "") & ",")
            WriteJSON("""BalanceAfterSetoffLosses"":" & Val(rs1!fig_bal_loss & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""BroughtFwdLossesSetoff"":" & Val(rs1!fig_bf_loss_set & "") & ",")
            WriteJSON("""GrossTotalIncome"":" & Val(rs1!fig_gti & "") + GLVDAC + GLVDAP & ",")
            ' A SITOT efile row, when present, supplies the special-rate income in place of
            ' fig_fbt_payable.
            rs11.Open("Select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='SITOT'", mdMain.con, adodb.CursorTypeEnum.adOpenStatic, adodb.LockTypeEnum.adLockOptimistic)
            If rs11.RecordCount > 0 Then
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs11!txt1 & "") + GLVDAC + GLVDAP & ",")
            Else
                WriteJSON("""IncChargeTaxSplRate111A112"":" & Val(rs1!fig_fbt_payable & "") + GLVDAC + GLVDAP & ",")
            End If
            rs11.Close()
            WriteJSON("""DeductionsUndSchVIADtl"":")
            WriteJSON("{")
            ' When fig_ded exceeds DedTot1 + DedTot3, Part B gets that sum and Part C the rest;
            ' for example fig_ded = 150000, DedTot1 = 100000 and DedTot3 = 20000 give 120000 and
            ' 30000. Otherwise all of fig_ded goes to Part B.
            If Val(rs1!fig_ded & "") > DedTot1 + DedTot2 + DedTot3 Then
                If Val(rs1!fig_ded & "") > DedTot1 + DedTot3 Then
                    WriteJSON("""PartBchapterVIA"":" & DedTot1 + DedTot3 & ",")
                    WriteJSON("""PartCchapterVIA"":" & Val(rs1!fig_ded & "") - DedTot1 - DedTot3 & ",")
                Else
                    WriteJSON("""PartBchapterVIA"":" & Val(rs1!fig_ded & "") & ",")
                    WriteJSON("""PartCchapterVIA"":0,")
                End If
            Else
                If Val(rs1!fig_ded & "") > DedTot1 + DedTot3 Then
                    WriteJSON("""PartBchapterVIA"":" & DedTot1 + DedTot3 & ",")
                    WriteJSON("""PartCchapterVIA"":" & Val(rs1!fig_ded & "") - DedTot1 - DedTot3 & ",")
                Else
                    WriteJSON("""PartBchapterVIA"":" & Val(rs1!fig_ded & "") & ",")
                    WriteJSON("""PartCchapterVIA"":0,")
                End If
            End If
            ' The total is fig_ded itself, so the two parts written above always add up to it.
            WriteJSON("""TotDeductUndSchVIA"":" & Val(rs1!fig_ded & "") & "")
            WriteJSON("},")
            WriteJSON("""DeductionsUnder10Aor10AA"":0,")
            WriteJSON("""TotalIncome"":" & Val(rs1!fig_ti & "") + GLVDAC + GLVDAP & ",")
            WriteJSON("""IncChargeableTaxSplRates"":" & Val(rs1!fig_fbt_payable & "") + GLVDAC + GLVDAP & ",")
            ' From 2024 normal-rate income is fig_ti minus fig_fbt_payable, floored at 0: 800000
            ' and 200000 give 600000, while 800000 and 900000 give 0.
            If Val(Mid(GlYear, 1, 4)) >= 2024 Then
                If Val(rs1!fig_ti & "") - Val(rs1!fig_fbt_payable & "") > 0 Then
                    WriteJSON("""IncChargeableTaxNormalRates"":" & Val(rs1!fig_ti & "") - Val(rs1!fig_fbt_payable & "") & ",")
                Else
                    WriteJSON("""IncChargeableTaxNormalRates"":0,")
                End If
            End If
            WriteJSON("""NetAgricultureIncomeOrOtherIncomeForRate"":" & Val(rs1!fig_agri & "") & ",")
            ' AggregateIncome is written only for years before 2021.
            If Val(Mid(GlYear, 1, 4)) < 2021 Then
                WriteJSON("""AggregateIncome"":" & Val(rs1!fig_total & "") & ",")
            End If
            WriteJSON("""LossesOfCurrentYearCarriedFwd"":" & Val(rs1!fig_cf_loss & "") & ",")
            ' A negative fig_fbt_tax_paid is written as 0. This member has no trailing comma
            ' because it closes the object.
            If Val(rs1!fig_fbt_tax_paid & "") >= 0 Then
                WriteJSON("""DeemedTotIncSec115JB"":" & Val(rs1!fig_fbt_tax_paid & "") & "")
            Else
                WriteJSON("""DeemedTotIncSec115JB"":0")
            End If
            ' The trailing comma obliges the caller to write another member after this block.
            WriteJSON("},")
        End If
        rs1.Close()

        ' Both recordsets are released after rs1 is closed; rs11 was already closed after each of
        ' its uses.
        rs1 = Nothing
        rs11 = Nothing
    End Sub
    
End Class

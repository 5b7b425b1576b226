' Fills the PartB-TI table and its child tables for business profit, capital gains, other-source
' income and Schedule VIA deductions in a DataSet. The values come from the first zalverix_1 row
' and the LTCG rows of efile for the code in Glcode. The number in the first four characters of
' GlYear decides, year by year, which columns are filled and which are set to zero. The open
' connection con and the totals DedTot1, DedTot2 and DedTot3 must be ready before the call, and
' each table gets at most one row.
Imports System.Data.Odbc
Imports ADODB
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Math


Partial Public Class clsMain

    ''' <summary>
    ''' Tables are looked up by name, so each one must already exist in das; a missing name gives
    ''' Nothing, which fails as soon as a row is made for it.
    ''' </summary>
    Public Sub PartB_TI_Details(ByRef das As System.Data.DataSet)

        'PartBTIDtls
        Dim dt1 As New DataTable
        dt1 = das.Tables("PartB-TI")
        Dim dr1 As DataRow

        'ProfBusGainDtls
        Dim dt2 As New DataTable
        dt2 = das.Tables("ProfBusGain")
        Dim dr2 As DataRow

        'CapGainDtls
        Dim dt3 As New DataTable
        dt3 = das.Tables("CapGain")
        Dim dr3 As DataRow

        'ShortTermDtls
        Dim dt4 As New DataTable
        dt4 = das.Tables("ShortTerm")
        Dim dr4 As DataRow

        'LongTermDtls
        Dim dt5 As New DataTable
        dt5 = das.Tables("LongTerm")
        Dim dr5 As DataRow

        'IncFromOSDtls
        Dim dt6 As New DataTable
        dt6 = das.Tables("IncFromOS")
        Dim dr6 As DataRow

        'DeductionsUndSchVIADtls
        Dim dt7 As New DataTable
        dt7 = das.Tables("DeductionsUndSchVIADtl")
        Dim dr7 As DataRow
        Dim rs1 As ADODB.Recordset
        Dim rs2 As ADODB.Recordset
        rs1 = New ADODB.Recordset()
        ' A client-side cursor makes RecordCount exact, and the RecordCount > 0 tests below depend
        ' on that.
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the code stays inside the SQL string literal;
        ' only the first matching row is read.
        rs1.Open("select * from zalverix_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' rs2 is reused for each efile query below and must be closed after each one before it is
        ' opened again.
        rs2 = New ADODB.Recordset()
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' With no zalverix_1 record for the client, no table gets a row.
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            dr1 = dt1.NewRow
            ' Each field is joined with an empty string so a null becomes "" and Val turns it into
            ' 0; Val reads only the leading number, so "1200.50" gives 1200.5.
            dr1("IncomeFromHP") = Val(rs1.Fields("fig_hp").Value & "")
            dr1("TotalTI") = Val(rs1.Fields("fig_tot_heads").Value & "")
            dr1("CurrentYearLoss") = Val(rs1.Fields("fig_loss_set").Value & "")
            dr1("BalanceAfterSetoffLosses") = Val(rs1.Fields("fig_bal_loss").Value & "")
            dr1("BroughtFwdLossesSetoff") = Val(rs1.Fields("fig_bf_loss_set").Value & "")
            dr1("GrossTotalIncome") = Val(rs1.Fields("fig_gti").Value & "")
            ' A GlYear starting "2015" gives 2015, while a non-numeric start gives 0, which takes
            ' every "<" branch and skips every ">=" branch.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                dr1("IncChargeableTaxSplRates") = Val(rs1.Fields("fig_fbt_payable").Value & "")
                dr1("IncChargeTaxSplRate111A112") = Val(rs1.Fields("fig_fbt_payable").Value & "")
                dr1("DeemedTotIncSec115JC") = Val(rs1.Fields("fig_fbt_tax_paid").Value & "")
            End If
            ' Before 2014 the Schedule VIA total sits in this row; from 2014 it moves to its own
            ' DeductionsUndSchVIADtl row, with the Part B and Part C totals beside it.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr1("DeductionsUnderScheduleVIA") = Val(rs1.Fields("fig_ded").Value & "")
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr7 = dt7.NewRow()
                ' DedTot1, DedTot2 and DedTot3 are not computed here, so they must hold current
                ' values before this method runs.
                dr7("PartBchapterVIA") = DedTot1
                dr7("PartCchapterVIA") = (DedTot2 + (DedTot3))
                dr7("TotDeductUndSchVIA") = Val(rs1.Fields("fig_ded").Value & "")
                dt7.Rows.Add(dr7)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr1("DeductionsUnder10Aor10AA") = 0
            End If

            'eReturn_Main_74
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dr1("IncInvstmntFundRefrd") = 0
                dr1("IncBusTrustRefrd") = 0
            End If

            dr1("TotalIncome") = Val(rs1.Fields("fig_ti").Value & "")
            dr1("NetAgricultureIncomeOrOtherIncomeForRate") = Val(rs1.Fields("fig_agri").Value & "")
            dr1("AggregateIncome") = Val(rs1.Fields("fig_total").Value & "")
            dr1("LossesOfCurrentYearCarriedFwd") = Val(rs1.Fields("fig_cf_loss").Value & "")
            ' The fixed ids tie this row to the ZALVERIX5 parent and let the child rows refer to it as
            ' 6. Capital-gain rows use 7.
            dr1("PartB-TI_Id") = Val("6")
            dr1("ZALVERIX5_Id") = Val("1")
            dt1.Rows.Add(dr1)


            'ProfBusGain
            Dim scpbl As Double = 0
            ' Only num3 of the first LTCG row counts as specified-business profit; with no such
            ' row it stays 0 for both the check and the column.
            rs2.Open("Select num3 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs2.RecordCount > 0 Then
                rs2.MoveFirst()
                scpbl = Val(rs2.Fields("num3").Value & "")
            End If
            rs2.Close()
            ' Business profit must equal non-speculative plus speculative plus specified-business
            ' profit, for example 5000 + 1000 + 2000 = 8000. The comparison is made in Decimal, and
            ' on any mismatch End stops the whole application without closing the open recordsets.
            If CDec(Val(rs1.Fields("fig_pgbp").Value & "")) <> CDec(Val(rs1.Fields("fig_3i").Value & "")) + CDec(Val(rs1.Fields("fig_3ii").Value & "")) + CDec(scpbl) Then
                MsgBox("There is some problem in eReturn Generation..." & vbNewLine & "Please restart your software and generate again...", MsgBoxStyle.Information)
                End
            End If
            dr2 = dt2.NewRow()
            dr2("ProfGainNoSpecBus") = Val(rs1.Fields("fig_3i").Value & "")
            dr2("ProfGainSpecBus") = Val(rs1.Fields("fig_3ii").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                ' Stored as text rounded to whole units, so 2000.6 becomes "2001", while the check
                ' above used the unrounded value.
                dr2("ProfGainSpecifiedBus") = Format(scpbl, "###0")
            End If
            dr2("TotProfBusGain") = Val(rs1.Fields("fig_pgbp").Value & "")

            ' Only years 2017 and 2018 pass this test; the test two lines down passes 2018 alone.
            If Val(Mid(GlYear, 1, 4)) >= 2017 And Val(Mid(GlYear, 1, 4)) < 2019 Then dr2("UnderSecBBF") = 0
            dr2("PartB-TI_Id") = Val("6")
            If Val(Mid(GlYear, 1, 4)) >= 2018 And Val(Mid(GlYear, 1, 4)) < 2019 Then dr2("UnderSecBBG") = Val("0")

            'eReturn_Main_74
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then dr2("IncChrgblTaxSplRate") = 0

            dt2.Rows.Add(dr2)

            'CapGain
            dr3 = dt3.NewRow()
            ' Before 2012 the long-term total goes in this row; from 2012 it goes into the
            ' LongTerm row, which is made only for those years.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dr3("LongTerm") = Val(rs1.Fields("fig_l_cap1").Value & "")
            End If
            dr3("TotalCapGains") = Val(rs1.Fields("fig_total_cap").Value & "")
            dr3("CapGain_Id") = Val("7")
            dr3("PartB-TI_Id") = Val("6")
            dt3.Rows.Add(dr3)


            'ShortTerm 
            dr4 = dt4.NewRow()
            ' The same two source fields feed different columns by year: before 2014 the 111A and
            ' other columns, from 2014 the 15 percent and applicable-rate columns, with 30 percent
            ' fixed at 0.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr4("ShortTermUs111A") = Val(rs1.Fields("fig_s_cap1").Value & "")
                dr4("ShortTermOther") = Val(rs1.Fields("fig_s_cap2").Value & "")
            Else
                dr4("ShortTerm15Per") = Val(rs1.Fields("fig_s_cap1").Value & "")
                dr4("ShortTerm30Per") = 0
                dr4("ShortTermAppRate") = Val(rs1.Fields("fig_s_cap2").Value & "")
            End If
            dr4("TotalShortTerm") = Val(rs1.Fields("fig_s_cap3").Value & "")
            dr4("CapGain_Id") = Val("7")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr4("ShortTermSplRateDTAA") = 0
            dt4.Rows.Add(dr4)

            'Long Term
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dr5 = dt5.NewRow()
                ' Both branches set their two columns to 0 first so they are filled even when
                ' efile has no LTCG row; the first row is current after Open, so no MoveFirst is
                ' needed.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dr5("LongTermIndexation") = 0
                    dr5("LongTermWOIndexation") = 0
                    rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rs2.RecordCount > 0 Then
                        dr5("LongTermIndexation") = Val(rs2.Fields("num1").Value & "")
                        dr5("LongTermWOIndexation") = Val(rs2.Fields("num2").Value & "")
                    End If
                    rs2.Close()
                Else
                    ' From 2014 num2 goes to the 10 percent column and num1 to the 20 percent
                    ' column, the reverse order of the indexation branch above.
                    rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    dr5("LongTerm10Per") = 0
                    dr5("LongTerm20Per") = 0
                    If rs2.RecordCount > 0 Then
                        dr5("LongTerm10Per") = Val(rs2.Fields("num2").Value & "")
                        dr5("LongTerm20Per") = Val(rs2.Fields("num1").Value & "")
                    End If
                    rs2.Close()
                End If
                ' fig_l_cap1 is the same field that fills LongTerm in the CapGain row before 2012.
                dr5("TotalLongTerm") = Val(rs1.Fields("fig_l_cap1").Value & "")
                rs2.Open("Select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type='LTCG'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                rs2.Close()
                dr5("CapGain_Id") = Val("7")

                If Val(Mid(GlYear, 1, 4)) >= 2018 Then dr5("LongTermSplRateDTAA") = 0
                dt5.Rows.Add(dr5)
            End If

            'Income From OS
            dr6 = dt6.NewRow()
            dr6("OtherSrcThanOwnRaceHorse") = Val(rs1.Fields("fig_Other_other").Value & "")
            dr6("FromOwnRaceHorse") = Val(rs1.Fields("fig_other_race").Value & "")
            ' Year 2013 puts fig_fbt_refund in the lotteries column and later years put it in the
            ' special-rate column; earlier years leave both empty.
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                dr6("WinLotteriesRacesGambling") = Val(rs1.Fields("fig_fbt_refund").Value & "")
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr6("IncChargblSplRate") = Val(rs1.Fields("fig_fbt_refund").Value & "")
            End If
            dr6("TotIncFromOS") = Val(rs1.Fields("fig_other").Value & "")
            dr6("PartB-TI_Id") = Val("6")


            dt6.Rows.Add(dr6)

        End If
        ' rs1 is closed on both paths, whether or not a record was found.
        rs1.Close()
        rs1 = Nothing
    End Sub


End Class

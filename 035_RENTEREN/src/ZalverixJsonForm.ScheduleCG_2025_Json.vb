' Writes the ScheduleCGFor23 capital-gains object of a JSON return for the code held in Glcode. It
' reads figures through ADODB on con from the efile table, where each block picks its rows by the
' type column, and from the ret_cgain table. Key lines go out one at a time through
' _jsonWriter.WriteLine and braces and brackets through WriteJSON, so every key line carries its
' own trailing comma and the last member of each object carries none. Blocks run in a fixed order:
' short-term gains, long-term gains, deduction claims, current-year loss set-off, gains by period,
' then totals. Detail blocks add their gains to per-rate local totals that the later blocks read,
' and the class member Net54F is zeroed on entry, filled by the long-term blocks and drawn down by
' the 54F claim rows.
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing. It works only through class state (Glcode, GlYear,
    ''' con, GLVDAC, Net54F, VAR_LTCG_BE, VAR_LTCG_AF and _jsonWriter), and its first output is a
    ''' bare key. So the writer must already be inside an open JSON object, with any needed comma
    ''' before this key already written.
    ''' </summary>
    Private Sub SchCGJSON25()

        ' The stcg* Doubles are per-rate running totals, named by where the loss set-off block
        ' reads them: stcgacqcost feeds InStcg15Per, stcgacqcostp2 InStcg20Per, stcgimpcost
        ' InStcg30Per, stcgcapg InStcgAppRate, stcgstkOT10p02 InLtcg10Per, stcgstkot22p02
        ' InLtcg12_5Per and stcgstkot22 InLtcg20Per. Any gain written in a detail block has to be
        ' added to the matching total as well, or the set-off figures drift from the detail.
        Dim stcgacqcost As Double = 0
        Dim stcgacqcostp2 As Double = 0
        Dim stcgimpcost As Double = 0
        Dim stcgcapg As Double = 0
        Dim stcgsaledtl As Double = 0
        Dim stcgstkOT10p02 As Double = 0
        Dim stcgstkot22p02 As Double = 0
        Dim stcgstkot22 As Double = 0
        Dim stcgexptransfer As Double = 0
        ' Net54F is not declared here, so it is a member that outlives the call; zeroing it first
        ' keeps the 54F pool from carrying amounts over from an earlier run.
        Net54F = 0
        ' stcgstkOT10 is set, not summed, from the OLDCAP1 row's txt4. It is then added into
        ' TotalLTCG and LTCGTAX10.
        Dim stcgstkOT10 As Double = 0
        ' LTCGTAX10 becomes fig_3400 plus stcgstkOT10 near the end of the long-term block, and the
        ' final SumOfCGIncm and TotScheduleCGFor23 lines are built from it.
        Dim LTCGTAX10 As Double = 0
        ' L_2015_DEEM1 and S_2015_DEEM1 hold the summed num3 of the L_2015_DEEM and S_2015_DEEM
        ' rows. The S figure is taken off the SaleOnOtherAssets amounts and added to
        ' TotalAmtDeemedStcg; the L figure is added to the deemed long-term totals.
        Dim L_2015_DEEM1 As Double = 0
        Dim S_2015_DEEM1 As Double = 0
        Dim stcglossset As Double = 0
        Dim stcgbalcost As Double = 0
        Dim stcgsaleasset As Double = 0
        Dim stcgsaleasset112A As Double = 0
        Dim stcgsaleassetLT As Double = 0

        Dim rsStc As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count rather than -1, and
        ' every "RecordCount > 0" test in the method depends on that. rsStc1 below is set up the
        ' same way for the same reason.
        rsStc.CursorLocation = CursorLocationEnum.adUseClient
        Dim stcgs25Total As Double = 0
        Dim stcgs25Calc1 As Double = 0
        Dim stcgs25Calc2 As Double = 0
        Dim stcgs25Calc3 As Double = 0
        Dim stcgs25Calc4 As Double = 0
        Dim stcgs25Calc5 As Double = 0
        Dim stcgs25Calc6 As Double = 0
        Dim stcgCGonAstP12_5 As Double = 0
        ' Each query doubles any single quote in the trimmed Glcode so the value still forms one
        ' SQL string literal. Only the first PTIINC row is read; with no row, all eight
        ' pass-through figures stay 0.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            rsStc.MoveFirst()
            ' The columns do not follow the variable order. num2 goes to Calc1 (STCG 15%), num6 to
            ' Calc2 (STCG 20%), num3 to Calc3 (STCG applicable rate), num4 to Calc4 (LTCG 112A),
            ' num5 to Calc5 (LTCG 20%), num7 to Calc6 (LTCG 112A at 12.5%), and num8 to
            ' stcgCGonAstP12_5 (LTCG 12.5%).
            stcgs25Total = Val(rsStc.Fields("num1").Value & "")
            stcgs25Calc1 = Val(rsStc.Fields("num2").Value & "")
            stcgs25Calc3 = Val(rsStc.Fields("num3").Value & "")
            stcgs25Calc4 = Val(rsStc.Fields("num4").Value & "")
            stcgs25Calc5 = Val(rsStc.Fields("num5").Value & "")
            stcgs25Calc2 = Val(rsStc.Fields("num6").Value & "")
            stcgs25Calc6 = Val(rsStc.Fields("num7").Value & "")
            stcgCGonAstP12_5 = Val(rsStc.Fields("num8").Value & "")
        End If
        rsStc.Close()

        Dim rsStc1 As New ADODB.Recordset
        rsStc1.CursorLocation = CursorLocationEnum.adUseClient

        ' SUM with no GROUP BY returns one row even when nothing matches, so the count test passes
        ' and the sum is Null; Val of Null joined to "" gives 0. rsStc1 is reused, so each query
        ' is closed before the next Open.
        rsStc1.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc1.RecordCount > 0 Then
            rsStc1.MoveLast()
            L_2015_DEEM1 = Val(rsStc1.Fields("ttt").Value & "")
        End If
        rsStc1.Close()

        rsStc1.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc1.RecordCount > 0 Then
            rsStc1.MoveLast()
            S_2015_DEEM1 = Val(rsStc1.Fields("ttt").Value & "")
        End If
        rsStc1.Close()

        ' Opens ScheduleCGFor23 and its ShortTermCapGainFor23 child. They are closed at the end of
        ' the short-term block and at the very end of the method, and each WriteJSON("{") must
        ' keep a matching close.
        _jsonWriter.WriteLine("""ScheduleCGFor23"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""ShortTermCapGainFor23"":")
        WriteJSON("{")
        ' The value LandCAP returns for "S" seeds the applicable-rate short-term total and
        ' stcgsaleasset before any ret_cgain figure is added.
        stcgcapg = LandCAP("S")

        stcgsaleasset = stcgsaleasset + stcgcapg

        ' SlumpSaleInStcg is always written with fixed zeros. It ends with "}," because
        ' NRITransacSec48Dtl and the blocks after it always follow.
        _jsonWriter.WriteLine("""SlumpSaleInStcg"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""FMV11UAEii"":0,")
        _jsonWriter.WriteLine("""FMV11UAEiii"":0,")
        _jsonWriter.WriteLine("""FullConsideration"":0,")
        _jsonWriter.WriteLine("""NetWorthOfDivision"":0,")
        _jsonWriter.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")
        ' The whole EquityMFonSTT array is written only when at least one NCAP1 row exists;
        ' otherwise the key is left out. Its close is "]," so the output stays valid either way,
        ' since NRITransacSec48Dtl always comes next.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""EquityMFonSTT"":")
            WriteJSON("[")
            WriteJSON("{")
            ' STCG25_B_1 fills the _BE entry from its first row: txt1 is the acquisition cost,
            ' txt2 the full consideration and txt3 the section 94 loss. With no row, a block of
            ' zeros keeps the same keys.
            rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'STCG25_B_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsStc1.RecordCount > 0 Then
                _jsonWriter.WriteLine("""EquityMFonSTTDtls_BE"":")

                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                ' In VB, & binds more loosely than + and -, so an expression such as "key" & a - b
                ' & "," subtracts first and then joins the text. Putting brackets around a whole
                ' sum is not needed for the arithmetic to happen before concatenation.
                _jsonWriter.WriteLine("""AquisitCost"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & (Val(rsStc1.Fields("txt1").Value & "")))
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc1.Fields("txt2").Value & "")) & ",")
                ' BalanceCG is txt2 minus txt1, and CapgainonAssets adds txt3 back. For example,
                ' txt2 = 50000, txt1 = 42000 and txt3 = 1000 give BalanceCG 8000 and
                ' CapgainonAssets 9000.
                _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & (Val(rsStc1.Fields("txt3").Value & "")) & ",")
                _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc1.Fields("txt2").Value & "")) - Val(rsStc1.Fields("txt1").Value & "") + Val(rsStc1.Fields("txt3").Value & "") & "")
                ' The same gain goes into the 15% short-term total and into stcglossset, which at
                ' this point holds only the two equity-fund gains that TotalCapGainonassets
                ' reports.
                stcgacqcost = stcgacqcost + (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt3").Value & ""))
                stcglossset = stcglossset + (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt3").Value & ""))

                WriteJSON("},")

            Else
                ' Without a STCG25_B_1 row the same keys are written as zeros, so
                ' EquityMFonSTTDtls_BE is present whenever the array is.
                _jsonWriter.WriteLine("""EquityMFonSTTDtls_BE"":")

                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0")

                WriteJSON("},")
            End If
            rsStc1.Close()

            ' STCG25_A_1 fills EquityMFonSTTDtls with the same column meaning and formulas as the
            ' _BE entry. Its gain goes to the 20% short-term total instead of the 15% one.
            rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'STCG25_A_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsStc1.RecordCount > 0 Then
                _jsonWriter.WriteLine("""EquityMFonSTTDtls"":")

                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & (Val(rsStc1.Fields("txt1").Value & "")))
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc1.Fields("txt2").Value & "")) & ",")
                _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & (Val(rsStc1.Fields("txt3").Value & "")) & ",")
                _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc1.Fields("txt2").Value & "")) - Val(rsStc1.Fields("txt1").Value & "") + Val(rsStc1.Fields("txt3").Value & "") & "")
                ' The gain is added to both stcgacqcostp2 and stcglossset, mirroring the _BE pair
                ' above.
                stcgacqcostp2 = stcgacqcostp2 + (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt3").Value & ""))
                stcglossset = stcglossset + (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt3").Value & ""))

                WriteJSON("},")
            Else
                _jsonWriter.WriteLine("""EquityMFonSTTDtls"":")

                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0")

                WriteJSON("},")
            End If
            rsStc1.Close()

            ' TotalCapGainonassets is the sum of the two entry gains. For example, a _BE gain of
            ' 9000 and a gain of 3000 give 12000; with no rows of either type it is 0.
            _jsonWriter.WriteLine("""TotalCapGainonassets"":" & stcglossset & ",")

            ' The section code is a fixed "1A". As the last member of the array's only object, it
            ' has no trailing comma.
            _jsonWriter.WriteLine("""MFSectionCode"":""1A""")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rsStc.Close()

        ' NRITransacSec48Dtl and NRISecur115AD are always written with fixed zeros; nothing in the
        ' method reads non-resident figures.
        _jsonWriter.WriteLine("""NRITransacSec48Dtl"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""NRItaxSTTPaid"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTPaidTransferBE"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTPaidTransferAE"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTNotPaid"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""NRISecur115AD"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""AquisitCost"":0,")
        _jsonWriter.WriteLine("""ImproveCost"":0,")
        _jsonWriter.WriteLine("""ExpOnTrans"":0,")
        _jsonWriter.WriteLine("""TotalDedn"":0")
        WriteJSON("},")
        _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":0,")
        _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
        _jsonWriter.WriteLine("""FullValueConsdSec50CA"":0,")
        _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":0,")
        _jsonWriter.WriteLine("""FullConsideration"":0,")
        _jsonWriter.WriteLine("""BalanceCG"":0,")
        _jsonWriter.WriteLine("""LossSec94of7Or94of8"":0,")
        _jsonWriter.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")

        ' This ret_cgain read has no RecordCount check: its fields are read through RowFieldVal,
        ' which gives 0 at EOF, as do the Cap2014_3 read and the DateCGS and DateCGL reads further
        ' down.
        rsStc.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' SaleOnOtherAssets takes its deduction lines from ret_cgain: fig_609 acquisition, fig_610
        ' improvement, fig_611 transfer expenses, and fig_biv as the total as stored, not summed
        ' here.
        _jsonWriter.WriteLine("""SaleOnOtherAssets"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""AquisitCost"":" & (RowFieldVal(rsStc, "fig_609")) & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & (RowFieldVal(rsStc, "fig_610")) & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & (RowFieldVal(rsStc, "fig_611")) & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & (RowFieldVal(rsStc, "fig_biv")))
        WriteJSON("},")

        ' Only the first SHR_OTH row is read. txt1 is written to three keys, and
        ' FullValueConsdOthUnqshr is txt2 less the pass-through applicable-rate STCG
        ' (stcgs25Calc3).
        rsStc1.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc1.RecordCount > 0 Then
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            ' For example, txt2 = 20000 with stcgs25Calc3 = 1500 writes 18500. Without a SHR_OTH
            ' row all four keys are 0 and stcgs25Calc3 is not taken off anything here.
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & (Val(rsStc1.Fields("txt2").Value & "")) - stcgs25Calc3 & ",")
        Else
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":0,")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":0,")

        End If
        rsStc1.Close()

        ' FullConsideration and BalanceCG both take off S_2015_DEEM1 and stcgs25Calc3. For
        ' example, fig_607 = 100000, S_2015_DEEM1 = 1000 and stcgs25Calc3 = 500 write 98500.
        _jsonWriter.WriteLine("""FullConsideration"":" & (RowFieldVal(rsStc, "fig_607")) - S_2015_DEEM1 - stcgs25Calc3 & ",")
        _jsonWriter.WriteLine("""BalanceCG"":" & (RowFieldVal(rsStc, "fig_616")) - S_2015_DEEM1 - stcgs25Calc3 & ",")
        _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & (RowFieldVal(rsStc, "fig_947")) & ",")
        _jsonWriter.WriteLine("""DeemedStcgOnAssets"":" & (RowFieldVal(rsStc, "fig_643")) & ",")
        ' Only the first four characters of GlYear are compared as a number, so "2021" and later
        ' add an empty ExemptionOrDednUs54 with a zero grand total. Earlier years leave the key
        ' out.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")


        End If
        ' CapgainonAssets is fig_2f plus the deemed gain fig_643, less S_2015_DEEM1 and
        ' stcgs25Calc3. As the object's last member it has no comma.
        _jsonWriter.WriteLine("""CapgainonAssets"":" & RowFieldVal(rsStc, "fig_2f") + RowFieldVal(rsStc, "fig_643") - S_2015_DEEM1 - stcgs25Calc3)
        WriteJSON("},")

        ' stcgcapg takes off stcgs25Calc3 here and adds it back in the pass-through step below, so
        ' the net applicable-rate total is LandCAP("S") + fig_2f + fig_643 - S_2015_DEEM1. For
        ' example, 0 + 40000 + 2000 - 1000 gives 41000.
        stcgcapg = stcgcapg + RowFieldVal(rsStc, "fig_2f") + RowFieldVal(rsStc, "fig_643") - S_2015_DEEM1 - stcgs25Calc3
        stcgsaleasset = stcgsaleasset + RowFieldVal(rsStc, "fig_2f")
        ' TotalAmtDeemedStcg adds S_2015_DEEM1 back to fig_3255, the same amount that was taken
        ' off the SaleOnOtherAssets figures above.
        _jsonWriter.WriteLine("""TotalAmtDeemedStcg"":" & RowFieldVal(rsStc, "fig_3255") + S_2015_DEEM1 & ",")
        ' PassThrIncNatureSTCG is the sum of the three pass-through STCG figures, and the 15%, 20%
        ' and applicable-rate keys after it list them separately. The 30% share is fixed at 0.
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG"":" & stcgs25Calc1 + stcgs25Calc2 + stcgs25Calc3 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG15Per"":" & stcgs25Calc1 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG20Per"":" & stcgs25Calc2 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG30Per"":0,")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCGAppRate"":" & stcgs25Calc3 & ",")
        ' Pass-through STCG joins the rate totals here: Calc1 into the 15% total, Calc2 into the
        ' 20% total, and Calc3 into the applicable-rate total.
        stcgacqcost = stcgacqcost + stcgs25Calc1
        stcgacqcostp2 = stcgacqcostp2 + stcgs25Calc2
        stcgcapg = stcgcapg + stcgs25Calc3
        _jsonWriter.WriteLine("""TotalAmtNotTaxUsDTAAStcg"":0,")
        _jsonWriter.WriteLine("""TotalAmtTaxUsDTAAStcg"":0,")
        ' TotalSTCG is the stored fig_3260 and is not recomputed from the amounts written above.
        ' It is the last member, so it has no comma.
        _jsonWriter.WriteLine("""TotalSTCG""" & ":" & (RowFieldVal(rsStc, "fig_3260")) & "")
        stcgsaleasset = stcgsaleasset + RowFieldVal(rsStc, "fig_3255")
        ' The ret_cgain recordset is closed before ShortTermCapGainFor23 is closed with "},",
        ' since LongTermCapGain23 follows.
        rsStc.Close()
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermCapGain23"":")
        WriteJSON("{")
        ' LandCAP25("L") seeds the long-term asset total, and VAR_LTCG_BE and VAR_LTCG_AF go into
        ' the 20% and 12.5% long-term totals. Both are read as they stand when the method runs.
        stcgsaleassetLT = stcgsaleassetLT + LandCAP25("L")
        stcgstkot22 = stcgstkot22 + VAR_LTCG_BE
        stcgstkot22p02 = stcgstkot22p02 + VAR_LTCG_AF
        _jsonWriter.WriteLine("""SlumpSaleInLtcgDtls"":")
        WriteJSON("{")
        ' A CG_2014_B row fills SlumpSaleInLtcg: txt17 goes to the three consideration keys, txt18
        ' to net worth, txt19 to the balance and txt20 to the exemption. Without a row, a zero
        ' object is written that has no FMV keys.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CG_2014_B'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""SlumpSaleInLtcg"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""FMV11UAEii"":" & (Val(rsStc.Fields("txt17").Value & "")) & ",")
            _jsonWriter.WriteLine("""FMV11UAEiii"":" & (Val(rsStc.Fields("txt17").Value & "")) & ",")
            _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc.Fields("txt17").Value & "")) & ",")
            _jsonWriter.WriteLine("""NetWorthOfDivision"":" & (Val(rsStc.Fields("txt18").Value & "")) & ",")
            _jsonWriter.WriteLine("""SlumpBalance"":" & (Val(rsStc.Fields("txt19").Value & "")) & ",")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":" & (Val(rsStc.Fields("txt20").Value & "")) & "")
            WriteJSON("},")
            ' The slump gain is taken through Val from the date1 column. The same figure is
            ' written as CapgainonAssets_TOTSlump and added to the long-term asset total.
            _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc.Fields("date1").Value & "")) & "")
            WriteJSON("},")
            _jsonWriter.WriteLine("""CapgainonAssets_TOTSlump"":" & (Val(rsStc.Fields("date1").Value & "")) & "")
            stcgsaleassetLT = stcgsaleassetLT + (Val(rsStc.Fields("date1").Value & ""))
        Else
            _jsonWriter.WriteLine("""SlumpSaleInLtcg"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
            _jsonWriter.WriteLine("""FullConsideration"":0,")
            _jsonWriter.WriteLine("""NetWorthOfDivision"":0,")
            _jsonWriter.WriteLine("""SlumpBalance"":0,")
            _jsonWriter.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
            _jsonWriter.WriteLine("""CapgainonAssets_TOTSlump"":0")
        End If
        rsStc.Close()
        ' Closes SlumpSaleInLtcgDtls with a comma, since SaleofBondsDebntr is always written next.
        WriteJSON("},")

        ' With no Cap2014_3 row the block is written with zeros. Its num7 both
        ' writes DeductionUs54F and adds to the Net54F pool. num8, the gain, goes to the 20% LTCG
        ' bucket.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""SaleofBondsDebntr"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        ' Cap2014_3 columns map as follows: num1 consideration, num2 to num4 the three costs, num5
        ' total deduction, num6 balance, num7 the 54F deduction and num8 the gain.
        _jsonWriter.WriteLine("""AquisitCost"":" & (RowFieldVal(rsStc, "num2")) & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & (RowFieldVal(rsStc, "num3")) & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & (RowFieldVal(rsStc, "num4")) & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & (RowFieldVal(rsStc, "num5")))
        WriteJSON("},")
        _jsonWriter.WriteLine("""FullConsideration"":" & (RowFieldVal(rsStc, "num1")) & ",")
        _jsonWriter.WriteLine("""BalanceCG"":" & (RowFieldVal(rsStc, "num6")) & ",")
        _jsonWriter.WriteLine("""DeductionUs54F"":" & (RowFieldVal(rsStc, "num7")) & ",")
        Net54F = Net54F + RowFieldVal(rsStc, "num7")
        _jsonWriter.WriteLine("""CapgainonAssets"":" & (RowFieldVal(rsStc, "num8")))
        ' The bond gain num8 goes both to the 20% long-term total and to stcgsaleassetLT.
        stcgstkot22 = stcgstkot22 + (RowFieldVal(rsStc, "num8"))
        stcgsaleassetLT = stcgsaleassetLT + (RowFieldVal(rsStc, "num8"))
        WriteJSON("},")
        rsStc.Close()

        ' The Proviso112Applicable array is written only when an OLDCAP1 row exists. rsStc1 stays
        ' open on that row across both detail reads so its txt3 and txt4 can be used after them,
        ' which is why the detail reads use rsStc.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc1.RecordCount > 0 Then
            _jsonWriter.WriteLine("""Proviso112Applicable"":")
            WriteJSON("[")
            WriteJSON("{")

            ' LTCG25_B_1 gives the _BE entry: txt2 consideration, txt1 cost, which is also written
            ' as the indexed cost and both deduction totals, and txt3 the 54F deduction.
            rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_B_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsStc.RecordCount > 0 Then
                rsStc.MoveFirst()
                _jsonWriter.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc.Fields("txt2").Value & "")) & ",")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":" & (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""AquisitCostIndexed"":" & (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ImproveCostIndexed"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""TotalDednForExcess"":" & (Val(rsStc.Fields("txt1").Value & "")) & "")

                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""BalanceCGForExcess"":" & (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""DeductionUs54F"":" & (Val(rsStc.Fields("txt3").Value & "")) & ",")

                ' The gain is txt2 - txt1 - txt3. For example, 80000 - 50000 - 5000 gives 25000,
                ' which is written as both CapgainonAssets and CapgainonAssetsForExcess and added
                ' to the 10% long-term total.
                _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "") & ",")
                stcgstkOT10p02 = stcgstkOT10p02 + (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "")
                _jsonWriter.WriteLine("""CapgainonAssetsForExcess"":" & (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "") & ",")
                ' Both tax lines apply a rate to the same gain and round it to a whole number
                ' through the "###0" format. For example, a gain of 12340 writes Tax_S1121_20 as
                ' 2468 and Tax_S1121P_10 as 1234.
                _jsonWriter.WriteLine("""Tax_S1121_20"":" & Format(((Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "")) * 20 / 100, "###0") & ",")
                _jsonWriter.WriteLine("""Tax_S1121P_10"":" & Format(((Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "")) * 10 / 100, "###0") & ",")
                _jsonWriter.WriteLine("""ExcessTax"":0")
                WriteJSON("},")
            Else
                _jsonWriter.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""AquisitCostIndexed"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ImproveCostIndexed"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDednForExcess"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""BalanceCGForExcess"":0,")
                _jsonWriter.WriteLine("""DeductionUs54F"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0,")
                _jsonWriter.WriteLine("""CapgainonAssetsForExcess"":0,")
                _jsonWriter.WriteLine("""Tax_S1121_20"":0,")
                _jsonWriter.WriteLine("""Tax_S1121P_10"":0,")
                _jsonWriter.WriteLine("""ExcessTax"":0")
                WriteJSON("},")
            End If
            rsStc.Close()
            ' LTCG25_A_1 fills Proviso112Applicabledtls with the same formulas but with no indexed
            ' or excess keys. Its gain goes to the 12.5% long-term total.
            rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_A_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsStc.RecordCount > 0 Then
                _jsonWriter.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc.Fields("txt2").Value & "")) & ",")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":" & (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & (Val(rsStc.Fields("txt1").Value & "")) & "")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) & ",")
                _jsonWriter.WriteLine("""DeductionUs54F"":" & (Val(rsStc.Fields("txt3").Value & "")) & ",")
                _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "") & "")
                stcgstkot22p02 = stcgstkot22p02 + (Val(rsStc.Fields("txt2").Value & "")) - (Val(rsStc.Fields("txt1").Value & "")) - Val(rsStc.Fields("txt3").Value & "")
                WriteJSON("},")
            Else
                _jsonWriter.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""DeductionUs54F"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rsStc.Close()
            ' OLDCAP1 txt3 joins the 54F pool, and its txt4 becomes the array's CapgainonAssets
            ' and sets stcgstkOT10. These figures come from the OLDCAP1 row, not from the two
            ' detail rows above.
            Net54F = Net54F + Val(rsStc1.Fields("txt3").Value & "")
            _jsonWriter.WriteLine("""Proviso112SectionCode"":""22"",")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc1.Fields("txt4").Value & "")) & "")
            stcgstkOT10 = (Val(rsStc1.Fields("txt4").Value & ""))
            WriteJSON("}")
            WriteJSON("],")
        End If
        rsStc1.Close()

        ' ret_cgain is opened again. With no row, SaleOfEquityShareUs112A gets three zero keys and
        ' none of the transfer split.
        rsStc.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount = 0 Then
            _jsonWriter.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""BalanceCG"":0,")
            _jsonWriter.WriteLine("""DeductionUs54F"":0,")
            _jsonWriter.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
        Else

            _jsonWriter.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            ' With a row, fig_3365 is the balance, fig_3d the 54F deduction and fig_3e the gain.
            ' fig_3d is also added to the Net54F pool.
            _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc.Fields("fig_3365").Value & "")) & ",")
            _jsonWriter.WriteLine("""DeductionUs54F"":" & (Val(rsStc.Fields("fig_3d").Value & "")) & ",")
            Net54F = Net54F + Val(rsStc.Fields("fig_3d").Value & "")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc.Fields("fig_3e").Value & "")))

            Dim txtbe As Double = 0
            Dim txtae As Double = 0
            Dim d54fbe As Double = 0
            Dim d54fae As Double = 0

            rsStc1.Open("select * from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'New112A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rsStc1.RecordCount > 0 Then
                rsStc1.MoveFirst()
                ' Each New112A row whose TXT15 is exactly "BE" adds txt14 and txt16 to the BE
                ' sums; any other value, empty included, counts toward AE. For example, rows (BE,
                ' 7000, 1000) and ("", 3000, 0) give txtbe 7000, d54fbe 1000, txtae 3000 and
                ' d54fae 0.
                Do While Not rsStc1.EOF
                    If rsStc1.Fields("TXT15").Value & "" = "BE" Then
                        txtbe = txtbe + Val(rsStc1.Fields("txt14").Value & "")
                        d54fbe = d54fbe + Val(rsStc1.Fields("txt16").Value & "")
                    Else
                        txtae = txtae + Val(rsStc1.Fields("txt14").Value & "")
                        d54fae = d54fae + Val(rsStc1.Fields("txt16").Value & "")
                    End If
                    rsStc1.MoveNext()
                Loop
            End If
            rsStc1.Close()

            ' The leading comma continues the object after CapgainonAssets, which was written
            ' without one because it is the last key when there is no row.
            _jsonWriter.WriteLine("," & """BalanceCGTransferBE"":" & txtbe & ",")
            _jsonWriter.WriteLine("""BalanceCGTransferAE"":" & txtae & ",")
            _jsonWriter.WriteLine("""DeductionUs54FBE"":" & d54fbe & ",")
            _jsonWriter.WriteLine("""DeductionUs54FAE"":" & d54fae & ",")
            ' Each transfer gain is the balance less its 54F part. In the example above, BE gives
            ' 6000 and AE gives 3000.
            _jsonWriter.WriteLine("""CapgainonAssetsTransferBE"":" & txtbe - d54fbe & ",")
            _jsonWriter.WriteLine("""CapgainonAssetsTransferAE"":" & txtae - d54fae & "")
            ' The BE transfer gain goes to the 10% long-term total and the AE one to the 12.5%
            ' total. fig_3e is added only to stcgsaleasset112A.
            stcgstkOT10p02 = stcgstkOT10p02 + txtbe - d54fbe
            stcgstkot22p02 = stcgstkot22p02 + txtae - d54fae
            stcgsaleasset112A = stcgsaleasset112A + (Val(rsStc.Fields("fig_3e").Value & ""))
            WriteJSON("},")

        End If
        rsStc.Close()

        ' NRIProvisoSec48, NRISaleOfEquityShareUs112A and NRISaleofForeignAsset are always written
        ' with fixed zeros.
        _jsonWriter.WriteLine("""NRIProvisoSec48"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""LTCGWithoutBenefit"":0,")
        _jsonWriter.WriteLine("""LTCGWithoutBenefitTransferBEListDb"":0,")
        _jsonWriter.WriteLine("""LTCGWithoutBenefitTransferBE"":0,")
        _jsonWriter.WriteLine("""LTCGWithoutBenefitTransferAE"":0,")
        _jsonWriter.WriteLine("""DeductionUs54F"":0,")
        _jsonWriter.WriteLine("""DeductionUs54FTransferBEListDb"":0,")
        _jsonWriter.WriteLine("""DeductionUs54FTransferBE"":0,")
        _jsonWriter.WriteLine("""DeductionUs54FTransferAE"":0,")
        _jsonWriter.WriteLine("""BalanceCG"":0,")
        _jsonWriter.WriteLine("""BalanceCGTransferBEListDb"":0,")
        _jsonWriter.WriteLine("""BalanceCGTransferBE"":0,")
        _jsonWriter.WriteLine("""BalanceCGTransferAE"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""NRISaleOfEquityShareUs112A"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""BalanceCG"":0,")
        _jsonWriter.WriteLine("""BalanceCGTransferBE"":0,")
        _jsonWriter.WriteLine("""BalanceCGTransferAE"":0,")
        _jsonWriter.WriteLine("""DeductionUs54F"":0,")
        _jsonWriter.WriteLine("""DeductionUs54FBE"":0,")
        _jsonWriter.WriteLine("""DeductionUs54FAE"":0,")
        _jsonWriter.WriteLine("""CapgainonAssets"":0,")
        _jsonWriter.WriteLine("""CapgainonAssetsTransferBE"":0,")
        _jsonWriter.WriteLine("""CapgainonAssetsTransferAE"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""NRISaleofForeignAsset"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""SaleonSpecAsset"":0,")
        _jsonWriter.WriteLine("""SaleonSpecAssetTransferBE"":0,")
        _jsonWriter.WriteLine("""SaleonSpecAssetTransferAE"":0,")
        _jsonWriter.WriteLine("""DednSpecAssetus115"":0,")
        _jsonWriter.WriteLine("""DednSpecAssetus115BE"":0,")
        _jsonWriter.WriteLine("""DednSpecAssetus115AE"":0,")
        _jsonWriter.WriteLine("""BalonSpeciAsset"":0,")
        _jsonWriter.WriteLine("""BalonSpeciAssetTransferBE"":0,")
        _jsonWriter.WriteLine("""BalonSpeciAssetTransferAE"":0")
        WriteJSON("},")

        ' This ret_cgain recordset stays open through the deemed and total lines below and is
        ' closed only after TotalLTCG and LTCGTAX10 are read from it.
        rsStc.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""SaleofAssetNADtls"":")
        WriteJSON("{")
        ' A LTCG25_B_OTH row adds SaleofAssetNA_BE: txt8 is the unquoted-share consideration, txt2
        ' the full consideration, txt1, txt7 and txt6 the three costs, and txt3 the deduction.
        ' Without a row the entry is left out.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_B_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rsStc1.RecordCount > 0 Then
            rsStc1.MoveFirst()
            _jsonWriter.WriteLine("""SaleofAssetNA_BE"":")

            WriteJSON("{")
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rsStc1.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rsStc1.Fields("txt8").Value & "") & ",")
            ' FullValueConsdOthUnqshr is the remainder of the full consideration after the txt8
            ' part. For example, txt2 = 60000 and txt8 = 10000 give 50000.
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt8").Value & "")) & ",")

            _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc1.Fields("txt2").Value & "")) & ",")
            _jsonWriter.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""AquisitCost"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""ImproveCost"":" & (Val(rsStc1.Fields("txt7").Value & "")) & ",")
            _jsonWriter.WriteLine("""ExpOnTrans"":" & (Val(rsStc1.Fields("txt6").Value & "")) & ",")
            ' TotalDedn is summed here from the three cost columns, unlike SaleOnOtherAssets,
            ' which writes a stored total.
            _jsonWriter.WriteLine("""TotalDedn"":" & (Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & "")))
            WriteJSON("},")

            ' For example, txt2 = 60000 with costs 30000, 2000 and 1000 gives BalanceCG 27000.
            ' With txt3 = 4000, the CapgainonAssets below is 23000.
            _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc1.Fields("txt2").Value & "")) - ((Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & ""))) & ",")
            ' Whatever FillExDetJSON25 writes lands between BalanceCG, which already ends with a
            ' comma, and CapgainonAssets.
            FillExDetJSON25(5, "BE")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc1.Fields("txt2").Value & "")) - ((Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & ""))) - (Val(rsStc1.Fields("txt3").Value & "")))
            ' The _BE gain goes to the 20% long-term total.
            stcgstkot22 = stcgstkot22 + (Val(rsStc1.Fields("txt2").Value & "")) - ((Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & ""))) - (Val(rsStc1.Fields("txt3").Value & ""))
            WriteJSON("},")
        End If
        rsStc1.Close()

        ' LTCG25_A_OTH fills SaleofAssetNA with the same formulas, and its gain goes to the 12.5%
        ' long-term total instead.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_A_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc1.RecordCount > 0 Then
            rsStc1.MoveFirst()
            _jsonWriter.WriteLine("""SaleofAssetNA"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rsStc1.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rsStc1.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & (Val(rsStc1.Fields("txt2").Value & "")) - (Val(rsStc1.Fields("txt8").Value & "")) & ",")
            _jsonWriter.WriteLine("""FullConsideration"":" & (Val(rsStc1.Fields("txt2").Value & "")) & ",")

            _jsonWriter.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""AquisitCost"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""ImproveCost"":" & (Val(rsStc1.Fields("txt7").Value & "")) & ",")
            _jsonWriter.WriteLine("""ExpOnTrans"":" & (Val(rsStc1.Fields("txt6").Value & "")) & ",")
            _jsonWriter.WriteLine("""TotalDedn"":" & (Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & "")))
            WriteJSON("},")
            _jsonWriter.WriteLine("""BalanceCG"":" & (Val(rsStc1.Fields("txt2").Value & "")) - ((Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & ""))) & ",")

            FillExDetJSON25(5, "AE")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & (Val(rsStc1.Fields("txt2").Value & "")) - ((Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & ""))) - (Val(rsStc1.Fields("txt3").Value & "")))
            stcgstkot22p02 = stcgstkot22p02 + (Val(rsStc1.Fields("txt2").Value & "")) - ((Val(rsStc1.Fields("txt1").Value & "")) + (Val(rsStc1.Fields("txt7").Value & "")) + (Val(rsStc1.Fields("txt6").Value & ""))) - (Val(rsStc1.Fields("txt3").Value & ""))
            WriteJSON("},")
        End If
        rsStc1.Close()

        ' TotalCapgainonAssets is the stored fig_2e and is not summed from the two entries above.
        ' Both entries end with a comma, so either or both can be absent.
        _jsonWriter.WriteLine("""TotalCapgainonAssets"":" & (RowFieldVal(rsStc, "fig_2e")) & "")
        WriteJSON("},")
        ' fig_2d is the last amount added to the 54F pool, and it must be added before the
        ' DeducClaimDtlsUs54F rows draw the pool down.
        Net54F = Net54F + RowFieldVal(rsStc, "fig_2d")
        stcgsaleassetLT = stcgsaleassetLT + (RowFieldVal(rsStc, "fig_2e"))
        Dim loscom As String = ""

        ' The UnutilizedCg block and the "Y" flag are written only when L_2015_DEEM rows exist.
        ' The rows are then queried again in num1 order for the loop.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc1.RecordCount > 0 Then
            rsStc1.Close()
            _jsonWriter.WriteLine("""UnutilizedLtcgFlag"":""Y"",")
            _jsonWriter.WriteLine("""UnutilizedCg"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""UnutilizedCgPrvYrDtls"":")
            WriteJSON("[")
            rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rsStc1.MoveFirst()
            Do While Not rsStc1.EOF
                ' loscom is empty for the first object and "," after it, so the separator goes
                ' before each later object and none follows the last.
                WriteJSON(loscom & "{")
                ' txt1 and txt2 are written as stored, not through Val, so they must hold text
                ' without double quotes. num2 and num3 are read through Val.
                _jsonWriter.WriteLine("""PrvYrInWhichAsstTrnsfrd"":""" & rsStc1.Fields("txt1").Value & "" & """,")
                _jsonWriter.WriteLine("""SectionClmd"":""" & rsStc1.Fields("txt2").Value & "" & """,")
                ' YrInWhichAssetAcq is written only when txt3 has at least one character, and only
                ' its first four characters are used.
                If Mid((rsStc1.Fields("txt3").Value & ""), 1, 4) <> "" Then _jsonWriter.WriteLine("""YrInWhichAssetAcq"":""" & Mid((rsStc1.Fields("txt3").Value & ""), 1, 4) & """,")
                _jsonWriter.WriteLine("""AmtUtilized"":" & Val(rsStc1.Fields("num2").Value & "") & ",")
                ' DateofWithdrawalBE is added from GlYear 2025 onward, using txt4 as stored.
                ' AmtUnutilized after it carries no comma because it closes each object.
                If Val(Mid(GlYear, 1, 4)) >= 2025 Then _jsonWriter.WriteLine("""DateofWithdrawalBE"":""" & rsStc1.Fields("txt4").Value & "" & """,")
                _jsonWriter.WriteLine("""AmtUnutilized"":" & Val(rsStc1.Fields("num3").Value & "") & "")
                WriteJSON("}")
                rsStc1.MoveNext()
                loscom = ","
            Loop
            WriteJSON("]")
            WriteJSON("},")
        Else
            _jsonWriter.WriteLine("""UnutilizedLtcgFlag"":""N"",")
        End If
        rsStc1.Close()

        ' AmtDeemedLtcg is written only when fig_3385 is positive, so a zero or negative deemed
        ' amount leaves the key out.
        If RowFieldVal(rsStc, "fig_3385") > 0 Then
            _jsonWriter.WriteLine("""AmtDeemedLtcg"":" & (RowFieldVal(rsStc, "fig_3385")) & ",")
        End If
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DEEMEDLTCGBE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rsStc1.RecordCount > 0 Then
            ' DEEMEDLTCGBE txt1 is the BE share, and the rest of fig_3385 is AE. For example,
            ' fig_3385 = 10000, txt1 = 4000 and L_2015_DEEM1 = 2000 give AE 6000 and
            ' TotalAmtDeemedLtcgTransferAE 8000.
            _jsonWriter.WriteLine("""AmtDeemedLtcgTransferBE"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""AmtDeemedLtcgTransferAE"":" & (RowFieldVal(rsStc, "fig_3385")) - (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""TotalAmtDeemedLtcgTransferBE"":" & (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            _jsonWriter.WriteLine("""TotalAmtDeemedLtcgTransferAE"":" & (RowFieldVal(rsStc, "fig_3385")) + L_2015_DEEM1 - (Val(rsStc1.Fields("txt1").Value & "")) & ",")
            ' In that example, 4000 goes to the 20% long-term total and 8000 to the 12.5% total.
            ' Without a DEEMEDLTCGBE row, neither total gets the deemed amount.
            stcgstkot22 = stcgstkot22 + (Val(rsStc1.Fields("txt1").Value & ""))
            stcgstkot22p02 = stcgstkot22p02 + (RowFieldVal(rsStc, "fig_3385")) + L_2015_DEEM1 - (Val(rsStc1.Fields("txt1").Value & ""))
        End If
        rsStc1.Close()

        _jsonWriter.WriteLine("""TotalAmtDeemedLtcg"":" & (RowFieldVal(rsStc, "fig_3385")) + L_2015_DEEM1 & ",")
        ' PassThrIncNatureLTCG adds the four pass-through long-term figures written after it. The
        ' 10% share is fixed at 0.
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG"":" & stcgs25Calc4 + stcgs25Calc5 + stcgs25Calc6 + stcgCGonAstP12_5 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCGUs112A"":" & stcgs25Calc4 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG20Per"":" & stcgs25Calc5 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCGUs112A12_5Per"":" & stcgs25Calc6 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG10Per"":0,")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG12_5Per"":" & stcgCGonAstP12_5 & ",")
        _jsonWriter.WriteLine("""TotalAmtNotTaxUsDTAALtcg"":0,")
        _jsonWriter.WriteLine("""TotalAmtTaxUsDTAALtcg"":0,")

        ' Pass-through LTCG joins the rate totals here: 112A to 10%, the 20% figure to 20%, and
        ' both 12.5% figures to 12.5%. The 112A figure also goes to stcgsaleasset112A.
        stcgstkOT10p02 = stcgstkOT10p02 + stcgs25Calc4
        stcgstkot22 = stcgstkot22 + stcgs25Calc5
        stcgstkot22p02 = stcgstkot22p02 + stcgs25Calc6 + stcgCGonAstP12_5
        stcgsaleasset112A = stcgsaleasset112A + stcgs25Calc4
        stcglossset = stcglossset + stcgs25Calc1 + stcgs25Calc2

        stcgsaleassetLT = stcgsaleassetLT + RowFieldVal(rsStc, "fig_3385")
        ' TotalLTCG is fig_3390 plus the OLDCAP1 gain, and it closes LongTermCapGain23 without a
        ' comma.
        _jsonWriter.WriteLine("""TotalLTCG"":" & (RowFieldVal(rsStc, "fig_3390")) + stcgstkOT10)
        LTCGTAX10 = RowFieldVal(rsStc, "fig_3400") + stcgstkOT10
        rsStc.Close()
        WriteJSON("},")

        ' pribe sums every AmtDeducted written under DeducClaimInfo, across 54, 54B, 54EC, 54F and
        ' 54G, for TotDeductClaim.
        Dim pribe As Double = 0
        _jsonWriter.WriteLine("""DeducClaimInfo"":")
        WriteJSON("{")

        ' txt1 = '54' matches that value exactly, so 54B, 54EC, 54F and 54G rows are left to their
        ' own queries. The array is written only when a matching row exists.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54"":")
            WriteJSON("[")
            rsStc.MoveFirst()
            Dim bl1 As Boolean = False
            Dim bl2 As Boolean = False
            ' This first pass only sets bl1 when some row has a non-zero num2 (new house cost) and
            ' bl2 when some row has a non-zero num3 (deposit). The rows may be different ones.
            ' MoveFirst then rewinds for the writing pass.
            Do While Not rsStc.EOF
                If Val(rsStc.Fields("num2").Value & "") <> 0 Then bl1 = True
                If Val(rsStc.Fields("num3").Value & "") <> 0 Then bl2 = True
                rsStc.MoveNext()
            Loop
            rsStc.MoveFirst()
            ' When both kinds appear, all rows merge into one object. For example, rows (num2
            ' 500000, num3 0) and (num2 0, num3 200000) give CostofNewResHouse 500000 and
            ' AmtDeposited 200000. The purchase date comes from the first row's txt2 and the
            ' deposit date from the second's.
            If bl1 And bl2 Then
                Dim dtpDate As String = "" : Dim Amountin1p02 As String = ""
                Dim DepositAmt As String = "" : Dim DateofAsset As String = ""
                Dim DepositeDate As String = ""
                Dim AccId As String = ""
                Dim ifscId As String = ""
                Dim DeductAmt As String = ""


                ' DateofTransfer comes from the first row only. The sums are kept in Strings by
                ' turning each back into a number with Val before adding.
                dtpDate = MdaDate(rsStc.Fields("txt4").Value & "")
                Do While Not rsStc.EOF
                    Amountin1p02 = Val(Amountin1p02 & "") + Val(rsStc.Fields("num2").Value & "")
                    DepositAmt = Val(DepositAmt & "") + Val(rsStc.Fields("num3").Value & "")
                    ' txt2 holds either date. Later rows overwrite earlier ones, so the last row
                    ' with num2 > 0 gives DateofPurchase, and the last with num3 > 0 gives
                    ' DepositDate, AccountNo and IFSC.
                    If Val(rsStc.Fields("num2").Value & "") > 0 Then DateofAsset = MdaDate(rsStc.Fields("txt2").Value & "")
                    If Val(rsStc.Fields("num3").Value & "") > 0 Then
                        DepositeDate = MdaDate(rsStc.Fields("txt2").Value & "")
                        AccId = rsStc.Fields("txt5").Value & ""
                        ifscId = rsStc.Fields("txt6").Value & ""
                    End If
                    DeductAmt = Val(DeductAmt & "") + Val(rsStc.Fields("num1").Value & "")
                    pribe = pribe + Val(rsStc.Fields("num1").Value & "")
                    rsStc.MoveNext()
                Loop
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & dtpDate & """,")
                _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(Amountin1p02 & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(DepositAmt & "") & ",")
                _jsonWriter.WriteLine("""DateofPurchase"":""" & DateofAsset & """,")
                _jsonWriter.WriteLine("""DepositDate"":""" & DepositeDate & """,")
                _jsonWriter.WriteLine("""AccountNo"":""" & AccId & """,")
                _jsonWriter.WriteLine("""IFSC"":""" & ifscId & """,")
                _jsonWriter.WriteLine("""AmtDeducted"":" & DeductAmt & "")
                WriteJSON("}")
            Else
                ' Otherwise each row becomes its own object. From GlYear 2024 on, DateofPurchase
                ' appears only when num2 > 0, and the deposit keys only when num3 > 0. Earlier
                ' years always write DateofPurchase and never the deposit keys.
                Do While Not rsStc.EOF
                    WriteJSON("{")
                    _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsStc.Fields("txt4").Value & "") & """,")
                    _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(rsStc.Fields("num2").Value & "") & ",")
                    _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsStc.Fields("num3").Value & "") & ",")
                    If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsStc.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                    If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsStc.Fields("num3").Value & "") > 0 Then
                        _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                        _jsonWriter.WriteLine("""AccountNo"":""" & rsStc.Fields("txt5").Value & "" & """,")
                        _jsonWriter.WriteLine("""IFSC"":""" & rsStc.Fields("txt6").Value & "" & """,")
                    End If
                    _jsonWriter.WriteLine("""AmtDeducted"":" & (Val(rsStc.Fields("num1").Value & "")) & "")
                    pribe = pribe + Val(rsStc.Fields("num1").Value & "")
                    rsStc.MoveNext()
                    ' Checking EOF right after MoveNext lets the last object close without a comma
                    ' inside the array.
                    If rsStc.EOF Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop

            End If

            WriteJSON("],")
        End If



        rsStc.Close()

        ' 54B rows use the same per-row shape and year rules, with CostofNewAgriLand in place of
        ' CostofNewResHouse.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54B"":")
            WriteJSON("[")
            rsStc.MoveFirst()
            Do While Not rsStc.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsStc.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""CostofNewAgriLand"":" & Val(rsStc.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsStc.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsStc.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsStc.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsStc.Fields("txt5").Value & "" & """,")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsStc.Fields("txt6").Value & "" & """,")
                End If
                _jsonWriter.WriteLine("""AmtDeducted"":" & (Val(rsStc.Fields("num1").Value & "")) & "")
                pribe = pribe + Val(rsStc.Fields("num1").Value & "")
                rsStc.MoveNext()
                If rsStc.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If

        rsStc.Close()
        ' 54EC rows have no year gate: every row writes AmtInvested from num2 and DateofInvestment
        ' from txt2.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54EC"":")
            WriteJSON("[")
            rsStc.MoveFirst()
            Do While Not rsStc.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsStc.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""AmtInvested"":" & Val(rsStc.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""DateofInvestment"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                _jsonWriter.WriteLine("""AmtDeducted"":" & (Val(rsStc.Fields("num1").Value & "")) & "")
                pribe = pribe + Val(rsStc.Fields("num1").Value & "")
                rsStc.MoveNext()
                If rsStc.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rsStc.Close()

        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54F"":")
            WriteJSON("[")
            rsStc.MoveFirst()
            Do While Not rsStc.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsStc.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(rsStc.Fields("num2").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsStc.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsStc.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsStc.Fields("txt5").Value & "" & """,")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsStc.Fields("txt6").Value & "" & """,")
                End If
                _jsonWriter.WriteLine("""AmtDeposited"":" & (Val(rsStc.Fields("num3").Value & "")) & ",")
                ' Each 54F row deducts no more than what remains in the Net54F pool. For example,
                ' a pool of 100 with rows of 60 and 70 writes 60 and then 40, and pribe grows by
                ' 100.
                If Net54F - (Val(rsStc.Fields("num1").Value & "")) > 0 Then
                    _jsonWriter.WriteLine("""AmtDeducted"":" & (Val(rsStc.Fields("num1").Value & "")) & "")
                    pribe = pribe + Val(rsStc.Fields("num1").Value & "")
                Else
                    _jsonWriter.WriteLine("""AmtDeducted"":" & Net54F & "")
                    pribe = pribe + Net54F
                End If
                Net54F = Net54F - (Val(rsStc.Fields("num1").Value & ""))
                ' The pool is lowered by the full num1 and then clamped at 0, so once the pool is
                ' used up every later row writes an AmtDeducted of 0.
                If Net54F < 0 Then Net54F = 0
                rsStc.MoveNext()
                If rsStc.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rsStc.Close()


        ' 54G rows follow the per-row shape with CostofNewAsset and no cap.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54G' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54G"":")
            WriteJSON("[")
            rsStc.MoveFirst()
            Do While Not rsStc.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsStc.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""CostofNewAsset"":" & Val(rsStc.Fields("num2").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsStc.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsStc.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsStc.Fields("txt2").Value & "") & """,")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsStc.Fields("txt5").Value & "" & """,")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsStc.Fields("txt6").Value & "" & """,")
                End If
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsStc.Fields("num3").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeducted"":" & (Val(rsStc.Fields("num1").Value & "")) & "")
                pribe = pribe + Val(rsStc.Fields("num1").Value & "")
                rsStc.MoveNext()
                If rsStc.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop

            WriteJSON("],")
        End If
        rsStc.Close()
        ' TotDeductClaim is the last member of DeducClaimInfo, so it has no comma. It is 0 when no
        ' claim rows exist.
        _jsonWriter.WriteLine("""TotDeductClaim"":" & pribe)

        WriteJSON("},")

        ' These sums collect the amounts set off from each loss bucket by the BCap2014 rows below.
        ' The columns follow one scheme: num1 15%, num7 20%, num2 30%, num3 applicable rate, num4
        ' long-term 10%, num5 long-term 20%, num8 plus num9 long-term 12.5%.
        Dim STCLoss15 As Double = 0
        Dim STCLoss20 As Double = 0
        Dim STCLoss30 As Double = 0
        Dim STCLossApt As Double = 0
        Dim LTCLoss10 As Double = 0
        Dim LTCLoss12_5 As Double = 0
        Dim LTCLoss20 As Double = 0

        _jsonWriter.WriteLine("""CurrYrLosses"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""InLossSetOff"":")
        WriteJSON("{")
        ' InLossSetOff turns a negative rate total into a positive loss and writes 0 for a gain.
        ' For example, stcgacqcost = -500 writes StclSetoff15Per 500.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & IIf(stcgacqcost < 0, stcgacqcost * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff20Per"":" & IIf(stcgacqcostp2 < 0, stcgacqcostp2 * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & IIf(stcgimpcost < 0, stcgimpcost * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & IIf(stcgcapg < 0, stcgcapg * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & IIf(stcgstkOT10p02 < 0, stcgstkOT10p02 * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & IIf(stcgstkot22p02 < 0, stcgstkot22p02 * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & IIf(stcgstkot22 < 0, stcgstkot22 * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")
        ' Each InStcg and InLtcg object writes its bucket's positive income first, then the losses
        ' set off against it from other buckets, then CurrYrCapGain as income less those amounts.
        _jsonWriter.WriteLine("""InStcg15Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgacqcost > 0, stcgacqcost, 0) & ",")
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & (Val(rsStc.Fields("num7").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & (Val(rsStc.Fields("num3").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            ' For example, stcgacqcost = 12000 with BCap2014_1 num3 = 2000 and num7 = 3000 gives
            ' CurrYrCapGain 7000. That adds 3000 to STCLoss20 and 2000 to STCLossApt.
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgacqcost > 0, stcgacqcost, 0) - Val(rsStc.Fields("num3").Value & "") - Val(rsStc.Fields("num7").Value & "")))
            STCLoss20 = STCLoss20 + Val(rsStc.Fields("num7").Value & "")
            STCLossApt = STCLossApt + Val(rsStc.Fields("num3").Value & "")

        Else
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(stcgacqcost > 0, stcgacqcost, 0))


        End If
        rsStc.Close()
        WriteJSON("},")
        ' BCap2014_20 sets off num1 (15%) and num3 (applicable rate) against the positive 20%
        ' short-term income.
        _jsonWriter.WriteLine("""InStcg20Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgacqcostp2 > 0, stcgacqcostp2, 0) & ",")
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_20'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & (Val(rsStc.Fields("num1").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & (Val(rsStc.Fields("num3").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgacqcostp2 > 0, stcgacqcostp2, 0) - Val(rsStc.Fields("num1").Value & "") - Val(rsStc.Fields("num3").Value & "")))
            STCLoss15 = STCLoss15 + Val(rsStc.Fields("num1").Value & "")
            STCLossApt = STCLossApt + Val(rsStc.Fields("num3").Value & "")

        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(stcgacqcostp2 > 0, stcgacqcostp2, 0))
        End If
        rsStc.Close()
        WriteJSON("},")

        ' Nothing in the method adds to stcgimpcost, so the 30% income and gain written here come
        ' out as 0.
        _jsonWriter.WriteLine("""InStcg30Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgimpcost > 0, stcgimpcost, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")


        _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgimpcost > 0, stcgimpcost, 0)))
        WriteJSON("},")

        _jsonWriter.WriteLine("""InStcgAppRate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgcapg > 0, stcgcapg, 0) & ",")
        ' BCap2014_3 sets off num1 (15%) and num7 (20%) against the positive applicable-rate
        ' income.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & (Val(rsStc.Fields("num1").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & (Val(rsStc.Fields("num7").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgcapg > 0, stcgcapg, 0) - Val(rsStc.Fields("num1").Value & "") - Val(rsStc.Fields("num7").Value & "")) & "")
            STCLoss15 = STCLoss15 + Val(rsStc.Fields("num1").Value & "")
            STCLoss20 = STCLoss20 + Val(rsStc.Fields("num7").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(stcgcapg > 0, stcgcapg, 0))
        End If
        rsStc.Close()

        WriteJSON("},")
        ' InStcgDTAARate and InLtcgDTAARate are always written with fixed zeros.
        _jsonWriter.WriteLine("""InStcgDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":0,")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")
        Dim LTCG5txtbe As Double = 0
        Dim LTCG5txtae As Double = 0
        Dim LTCG5d54fbe As Double = 0
        Dim LTCG5d54fae As Double = 0

        If Val(Mid(GlYear, 1, 4)) >= 2024 And stcgstkOT10 > 0 And (stcgsaleasset112A > 0 Or stcgsaleassetLT > 0) Then
            rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsStc.RecordCount > 0 Then
                If stcgsaleassetLT <= 0 Then
                    LTCG5txtbe = Val(rsStc.Fields("num1").Value & "")
                    LTCG5txtae = Val(rsStc.Fields("num2").Value & "")
                    LTCG5d54fbe = Val(rsStc.Fields("num3").Value & "")

                End If
            End If
            rsStc.Close()
        End If

        _jsonWriter.WriteLine("""InLtcg10Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgstkOT10p02 > 0, stcgstkOT10p02, 0) & ",")
        ' BCap2014_4 supplies the set-offs against the positive 10% long-term income. Both 12.5%
        ' columns, num8 and num9, are written as one sum.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & (Val(rsStc.Fields("num1").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & (Val(rsStc.Fields("num7").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & (Val(rsStc.Fields("num2").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & (Val(rsStc.Fields("num3").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & (Val(rsStc.Fields("num8").Value & "") + Val(rsStc.Fields("num9").Value & "")) & ",")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":" & (Val(rsStc.Fields("num5").Value & "")) & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            ' CurrYrCapGain takes all seven set-off columns off the positive income. For example,
            ' an income of 30000 with num1 = 2000 and num5 = 5000 and the rest 0 gives 23000.
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgstkOT10p02 > 0, stcgstkOT10p02, 0) - Val(rsStc.Fields("num1").Value & "") - Val(rsStc.Fields("num2").Value & "") - Val(rsStc.Fields("num3").Value & "") - Val(rsStc.Fields("num5").Value & "") - Val(rsStc.Fields("num7").Value & "") - Val(rsStc.Fields("num8").Value & "") - Val(rsStc.Fields("num9").Value & "")))

            STCLoss15 = STCLoss15 + Val(rsStc.Fields("num1").Value & "")
            STCLoss20 = STCLoss20 + Val(rsStc.Fields("num7").Value & "")
            STCLossApt = STCLossApt + Val(rsStc.Fields("num3").Value & "")
            LTCLoss12_5 = LTCLoss12_5 + Val(rsStc.Fields("num8").Value & "") + Val(rsStc.Fields("num9").Value & "")
            LTCLoss20 = LTCLoss20 + Val(rsStc.Fields("num5").Value & "")

        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(stcgstkOT10p02 > 0, stcgstkOT10p02, 0))
        End If
        rsStc.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine("""InLtcg12_5Per"":")
        WriteJSON("{")
        ' CurrYearIncome is written inside both branches so that it comes before the set-off keys
        ' whichever branch runs. The BCap2014_6 row supplies the set-offs against the 12.5%
        ' long-term income.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_6'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgstkot22p02 > 0, stcgstkot22p02, 0) & ",")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":" & Val(rsStc.Fields("num4").Value & "") & ",")
            LTCLoss10 = LTCLoss10 + Val(rsStc.Fields("num4").Value & "")
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & (Val(rsStc.Fields("num1").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & (Val(rsStc.Fields("num7").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & (Val(rsStc.Fields("num2").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & (Val(rsStc.Fields("num3").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":" & (Val(rsStc.Fields("num5").Value & "")) & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgstkot22p02 > 0, stcgstkot22p02, 0) - Val(rsStc.Fields("num1").Value & "") - Val(rsStc.Fields("num2").Value & "") - Val(rsStc.Fields("num3").Value & "") - Val(rsStc.Fields("num4").Value & "") - Val(rsStc.Fields("num5").Value & "") - Val(rsStc.Fields("num7").Value & "")))

            STCLoss15 = STCLoss15 + Val(rsStc.Fields("num1").Value & "")
            STCLoss20 = STCLoss20 + Val(rsStc.Fields("num7").Value & "")
            STCLossApt = STCLossApt + Val(rsStc.Fields("num3").Value & "")
            LTCLoss12_5 = LTCLoss12_5 + Val(rsStc.Fields("num8").Value & "") + Val(rsStc.Fields("num9").Value & "")
            LTCLoss20 = LTCLoss20 + Val(rsStc.Fields("num5").Value & "")

        Else
            _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgstkot22p02 > 0, stcgstkot22p02, 0) & ",")
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(stcgstkot22p02 > 0, stcgstkot22p02, 0))
        End If
        WriteJSON("},")
        rsStc.Close()

        _jsonWriter.WriteLine("""InLtcg20Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(stcgstkot22 > 0, stcgstkot22, 0) & ",")
        ' BCap2014_5 supplies the set-offs against the 20% long-term income. CurrYrCapGain here
        ' takes off num1, num2, num3, num4, num7, num8 and num9.
        rsStc.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStc.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & (Val(rsStc.Fields("num1").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & (Val(rsStc.Fields("num7").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & (Val(rsStc.Fields("num2").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & (Val(rsStc.Fields("num3").Value & "")) & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":" & (Val(rsStc.Fields("num4").Value & "")) & ",")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & (Val(rsStc.Fields("num8").Value & "") + Val(rsStc.Fields("num9").Value & "")) & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(stcgstkot22 > 0, stcgstkot22, 0) - Val(rsStc.Fields("num1").Value & "") - Val(rsStc.Fields("num2").Value & "") - Val(rsStc.Fields("num3").Value & "") - Val(rsStc.Fields("num4").Value & "") - Val(rsStc.Fields("num7").Value & "") - Val(rsStc.Fields("num8").Value & "") - Val(rsStc.Fields("num9").Value & "")))

            STCLoss15 = STCLoss15 + Val(rsStc.Fields("num1").Value & "")
            STCLoss20 = STCLoss20 + Val(rsStc.Fields("num7").Value & "")
            STCLossApt = STCLossApt + Val(rsStc.Fields("num3").Value & "")
            LTCLoss12_5 = LTCLoss12_5 + Val(rsStc.Fields("num8").Value & "") + Val(rsStc.Fields("num9").Value & "")
            LTCLoss10 = LTCLoss10 + Val(rsStc.Fields("num4").Value & "")
            LTCLoss20 = LTCLoss20 + Val(rsStc.Fields("num5").Value & "")

        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(stcgstkot22 > 0, stcgstkot22, 0))
        End If
        rsStc.Close()
        WriteJSON("},")
        _jsonWriter.WriteLine("""InLtcgDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":0,")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":0,")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        ' TotLossSetOff writes the sums gathered from the BCap2014 rows above, so it depends on
        ' every income block having run first.
        _jsonWriter.WriteLine("""TotLossSetOff"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & STCLoss15 & ",")
        _jsonWriter.WriteLine("""StclSetoff20Per"":" & STCLoss20 & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & STCLoss30 & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & STCLossApt & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & LTCLoss10 & ",")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & LTCLoss12_5 & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & LTCLoss20 & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LossRemainSetOff"":")
        WriteJSON("{")
        ' LossRemainSetOff is each bucket's loss less what was set off from it. For example,
        ' stcgacqcostp2 = -3000 with STCLoss20 = 1000 leaves 2000; a bucket with a gain writes 0.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & IIf(stcgacqcost < 0, (stcgacqcost * -1) - STCLoss15, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff20Per"":" & IIf(stcgacqcostp2 < 0, (stcgacqcostp2 * -1) - STCLoss20, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & IIf(stcgimpcost < 0, (stcgimpcost * -1) - STCLoss30, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & IIf(stcgcapg < 0, (stcgcapg * -1) - STCLossApt, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & IIf(stcgstkOT10p02 < 0, (stcgstkOT10p02 * -1) - LTCLoss10, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & IIf(stcgstkot22p02 < 0, (stcgstkot22p02 * -1) - LTCLoss12_5, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & IIf(stcgstkot22 < 0, (stcgstkot22 * -1) - LTCLoss20, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        ' The first close ends LossRemainSetOff, with no comma as the last member, and the second
        ' ends CurrYrLosses with a comma because AccruOrRecOfCG follows.
        WriteJSON("}")
        WriteJSON("},")

        ' ret_cgain is opened once more for the applicable-rate periods (Fig_s1_c and Fig_s1 to
        ' Fig_s4) and stays open until AccruOrRecOfCG is closed.
        rsStc.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        _jsonWriter.WriteLine("""AccruOrRecOfCG"":")
        WriteJSON("{")

        _jsonWriter.WriteLine("""ShortTermUnder15Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' DateCGS1 is read without a RecordCount check (0 without a row). Txt1 to Txt5 fill
        ' the five periods in key order.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGS1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rsStc1, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsStc1, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsStc1, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsStc1, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsStc1, "Txt5"))
        rsStc1.Close()
        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""ShortTermUnder20Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' DateCGS2 fills the 20% short-term periods from Txt1 to Txt5, in the same way DateCGS1
        ' fills the 15% ones.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGS2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rsStc1, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsStc1, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsStc1, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsStc1, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsStc1, "Txt5"))
        rsStc1.Close()
        WriteJSON("}")
        WriteJSON("},")

        ' The 30% short-term periods are always written as zeros.
        _jsonWriter.WriteLine("""ShortTermUnder30Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""ShortTermUnderAppRate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' Upto15Of6 is written only when positive, otherwise 0. The other four are written as
        ' stored (0 for a Null field or when there is no row).
        _jsonWriter.WriteLine("""Upto15Of6"":" & IIf((RowFieldVal(rsStc, "Fig_s1_c") > 0), RowFieldVal(rsStc, "Fig_s1_c"), 0) & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsStc, "Fig_s1") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsStc, "Fig_s2") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsStc, "Fig_s3") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsStc, "Fig_s4"))

        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""ShortTermUnderDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LongTermUnder10Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' The long-term periods come from DateCGL1 (10%), DateCGL2 (12.5%) and DateCGL3 (20%),
        ' each mapping Txt1 to Txt5 onto the five periods in key order.
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rsStc1, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsStc1, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsStc1, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsStc1, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsStc1, "Txt5"))
        rsStc1.Close()
        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermUnder12_5Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rsStc1, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsStc1, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsStc1, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsStc1, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsStc1, "Txt5"))
        rsStc1.Close()

        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermUnder20Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        rsStc1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rsStc1, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsStc1, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsStc1, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsStc1, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsStc1, "Txt5"))
        rsStc1.Close()

        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermUnderDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")

        ' The VDA object puts the whole GLVDAC amount in the last period and writes zero for the
        ' four earlier ones.
        _jsonWriter.WriteLine("""VDATrnsfGainsUnder30Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & GLVDAC)
        WriteJSON("}")
        ' Closes DateRange, then VDATrnsfGainsUnder30Per without a comma as the last member, then
        ' AccruOrRecOfCG with a comma before the totals.
        WriteJSON("}")
        WriteJSON("},")
        rsStc.Close()
        ' From GlYear 2023 on, a negative LTCGTAX10 counts as 0 and GLVDAC is added. For example,
        ' LTCGTAX10 = -2000 and GLVDAC = 500 write 0, 500 and 500. Earlier years write LTCGTAX10
        ' as it is, with no VDA keys.
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            _jsonWriter.WriteLine("""SumOfCGIncm"":" & IIf(LTCGTAX10 > 0, LTCGTAX10, 0) & ",")
            _jsonWriter.WriteLine("""IncmFromVDATrnsf"":" & GLVDAC & ",")
            _jsonWriter.WriteLine("""TotScheduleCGFor23"":" & IIf(LTCGTAX10 > 0, LTCGTAX10 + GLVDAC, GLVDAC))
        Else
            _jsonWriter.WriteLine("""TotScheduleCGFor23"":" & LTCGTAX10)

        End If
        ' Closes ScheduleCGFor23 with a trailing comma, so another member must follow it in the
        ' enclosing object for the output to be valid JSON.
        WriteJSON("},")

    End Sub
End Class

' Writes the ScheduleCG member of a JSON document for the client in Glcode. It reads efile rows,
' chosen by their type column, and the client's ret_cgain row over con, and writes through
' Jsw.WriteLine and WriteJSON. The single method runs top to bottom: short-term blocks, long-term
' blocks, deduction claims, current-year loss set-off, quarterly accrual ranges, then the closing
' income totals. While writing the gain blocks it builds signed running totals per rate key, and
' the later set-off blocks read those totals, so the sections cannot be reordered freely. Net54F
' lives outside the method: it is reset at the start, filled from several long-term sources and
' drawn down by the 54F claims, while GlYear's first four digits switch year-dependent keys on and
' off.
Imports ADODB
Imports ADODB.CursorLocationEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports System.Security.Cryptography
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its inputs are Glcode, GlYear, GLVDAC, con and the
    ''' database rows, and its output is the text written to Jsw. It starts with a bare "ScheduleCG"
    ''' key and ends with "},", so Jsw must already be inside an enclosing object when it is called.
    ''' Every local Double starts at 0, so a section whose rows are missing simply adds nothing.
    ''' </summary>
    Private Sub SchCGJSON25()
        ' Each of these six accumulates a signed total that feeds one rate key in CurrYrLosses.
        ' STCGTOT feeds the 15Per keys, STCG20 the 20Per keys, STCGDTA the AppRate keys, LTCG_ADET
        ' the Ltcg10Per keys, LTCG12_5 the 12_5Per keys and LTCG20 the Ltcg20Per keys. A negative
        ' total is later reported as a loss and a positive one as current-year income.
        Dim STCGTOT, STCG20, STCG30, STCGDTA, LTCG_ADET, LTCG12_5, LTCG20 As Double
        ' Net54F is not declared in this method, so it keeps its value between calls. Resetting it
        ' here stops an earlier client's pool from reaching the 54F claim loop, which caps each
        ' claim by what is left in it.
        Net54F = 0
        ' CY46TO241 takes OLDCAP1's txt4, and CY45 and STCG__ take the two DEEM sums below.
        ' CY45TO59 is set near the end and drives the final income keys. A source that has no row
        ' leaves its variable at 0.
        Dim CY46TO241, CY45TO59, CY45, STCG__, STT_ALL, Totcap, LTCG112A, LTCGTOT As Double
        Dim rs As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount report the real number of rows, which
        ' every "RecordCount > 0" test in this method relies on. A server-side forward-only cursor
        ' can report -1 instead.
        rs.CursorLocation = adUseClient
        Dim ValOLDSTCG1, ValOLDSTCG2, ValOLDSTCG3, ValOLDSTCGAPP, ValOLDLTCG1, ValOLDLTCG2 As Double

        ' Only the first PTIINC row is read. num2 becomes the 15Per pass-through figure, num6 the
        ' 20Per one, num3 the AppRate one, num4 the long-term 112A one and num5 the long-term
        ' 20Per one, as the PassThrIncNature keys further down show. With no row all of them stay
        ' 0.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, adOpenStatic, adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Appending "" before Val turns a Null field into an empty string, and Val of an empty
            ' string is 0. Val also stops at the first character that cannot be part of a number,
            ' so "1200.50" gives 1200.5 and "12abc" gives 12.
            ValOLDSTCG1 = Val(rs.Fields("num1").Value & "")
            ValOLDSTCG2 = Val(rs.Fields("num2").Value & "")
            ValOLDSTCGAPP = Val(rs.Fields("num3").Value & "")
            ValOLDLTCG1 = Val(rs.Fields("num4").Value & "")
            ValOLDLTCG2 = Val(rs.Fields("num5").Value & "")
            ValOLDSTCG3 = Val(rs.Fields("num6").Value & "")
        End If
        rs.Close()

        Dim rs45 As New ADODB.Recordset
        rs45.CursorLocation = adUseClient

        ' An aggregate query returns one row even when no L_2015_DEEM rows exist, so this
        ' RecordCount test always passes. SUM over no rows is Null, which the Val idiom turns into
        ' 0. CY45 is later added to TotalAmtDeemedLtcg, TotalAmtDeemedLtcgTransferAE and LTCG12_5.
        rs45.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            rs45.MoveLast()
            CY45 = Val(rs45.Fields("ttt").Value & "")
        End If
        rs45.Close()
        ' The same recordset object is reopened after Close. STCG__ is subtracted from the
        ' SaleOnOtherAssets figures and added into TotalAmtDeemedStcg instead.
        rs45.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            rs45.MoveLast()
            STCG__ = Val(rs45.Fields("ttt").Value & "")
        End If

        rs45.Close()
        ' Keys go out through Jsw.WriteLine and brackets through WriteJSON, and every comma is
        ' written by hand. Each value carries a trailing comma unless it is the last member of its
        ' object, and a closing brace is "}," unless its object is the last one in its parent.
        ' Adding, removing or making a key conditional means moving these commas as well, or the
        ' output stops being valid JSON.
        Jsw.WriteLine("""ScheduleCG"":")
        WriteJSON("{")
        Jsw.WriteLine("""ShortTermCapGain"":")
        WriteJSON("{")
        ' The figure LandCAP("S") returns seeds STCGDTA, the total behind the AppRate keys, and
        ' also Totcap.
        STCGDTA = LandCAP("S")
        Totcap = Totcap + STCGDTA



        Jsw.WriteLine("""SlumpSaleInStcg"":")
        WriteJSON("{")
        Jsw.WriteLine("""FMV11UAEii"":0,")
        Jsw.WriteLine("""FMV11UAEiii"":0,")
        Jsw.WriteLine("""FullConsideration"":0,")
        Jsw.WriteLine("""NetWorthOfDivision"":0,")
        Jsw.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")

        ' The EquityMFonSTT array is written only when an NCAP1 row exists. Its content then comes
        ' from STCG25_B_1 and STCG25_A_1, each of which falls back to an all-zero object when it
        ' is absent. Without NCAP1 the key is left out entirely and any STCG25 rows are not read.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""EquityMFonSTT"":")
            WriteJSON("[")
            WriteJSON("{")
            ' Only the first STCG25_B_1 row is used: txt1 is the cost, txt2 the consideration, and
            ' txt3, the LossSec94of7Or94of8 amount, is added back. Example: txt2 100000, txt1
            ' 60000 and txt3 5000 give BalanceCG 40000 and CapgainonAssets 45000.
            rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'STCG25_B_1'", con, adOpenStatic, adLockOptimistic)
            If rs45.RecordCount > 0 Then
                Jsw.WriteLine("""EquityMFonSTTDtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(rs45.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs45.Fields("txt1").Value & "") & "")
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":" & Val(rs45.Fields("txt2").Value & "") & ",")
                ' Arithmetic binds tighter than &, so the subtraction is done before the number is
                ' joined to the text. Splitting the terms with & would join them as text instead
                ' of subtracting them.
                Jsw.WriteLine("""BalanceCG"":" & Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""LossSec94of7Or94of8"":" & Val(rs45.Fields("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt3").Value & "") & "")
                ' The 45000 from the example goes into STCGTOT, the 15Per total, and into STT_ALL,
                ' the running figure written as TotalCapGainonassets.
                STCGTOT = STCGTOT + Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt3").Value & "")
                STT_ALL = STT_ALL + Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt3").Value & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""EquityMFonSTTDtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":0,")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":0,")
                Jsw.WriteLine("""BalanceCG"":0,")
                Jsw.WriteLine("""LossSec94of7Or94of8"":0,")
                Jsw.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rs45.Close()

            rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'STCG25_A_1'", con, adOpenStatic, adLockOptimistic)
            If rs45.RecordCount > 0 Then
                Jsw.WriteLine("""EquityMFonSTTDtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(rs45.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs45.Fields("txt1").Value & "") & "")
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":" & Val(rs45.Fields("txt2").Value & "") & ",")
                Jsw.WriteLine("""BalanceCG"":" & Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""LossSec94of7Or94of8"":" & Val(rs45.Fields("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt3").Value & "") & "")
                ' The STCG25_A_1 row follows the same formula but feeds STCG20, the 20Per total,
                ' while STT_ALL keeps the sum of both rows.
                STCG20 = STCG20 + Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt3").Value & "")
                STT_ALL = STT_ALL + Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt3").Value & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""EquityMFonSTTDtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":0,")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":0,")
                Jsw.WriteLine("""BalanceCG"":0,")
                Jsw.WriteLine("""LossSec94of7Or94of8"":0,")
                Jsw.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rs45.Close()
            ' At this point STT_ALL holds only the two equity rows above. For example, 45000 plus
            ' an A_1 gain of 10000 writes 55000, because the pass-through amounts are added to
            ' STT_ALL only later.
            Jsw.WriteLine("""TotalCapGainonassets"":" & STT_ALL & ",")
            Jsw.WriteLine("""MFSectionCode"":""1A""")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rs.Close()
        ' The NRI objects are written with fixed zeros and change no running total.
        Jsw.WriteLine("""NRITransacSec48Dtl"":")
        WriteJSON("{")
        Jsw.WriteLine("""NRItaxSTTPaid"":0,")
        Jsw.WriteLine("""NRItaxSTTPaidTransferBE"":0,")
        Jsw.WriteLine("""NRItaxSTTPaidTransferAE"":0,")
        Jsw.WriteLine("""NRItaxSTTNotPaid"":0")
        WriteJSON("},")
        Jsw.WriteLine("""NRISecur115AD"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":0,")
        Jsw.WriteLine("""ImproveCost"":0,")
        Jsw.WriteLine("""ExpOnTrans"":0,")
        Jsw.WriteLine("""TotalDedn"":0")
        WriteJSON("},")
        Jsw.WriteLine("""FullValueConsdRecvUnqshr"":0,")
        Jsw.WriteLine("""FairMrktValueUnqshr"":0,")
        Jsw.WriteLine("""FullValueConsdSec50CA"":0,")
        Jsw.WriteLine("""FullValueConsdOthUnqshr"":0,")
        Jsw.WriteLine("""FullConsideration"":0,")
        Jsw.WriteLine("""BalanceCG"":0,")
        Jsw.WriteLine("""LossSec94of7Or94of8"":0,")
        Jsw.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")

        ' Fields are read from this row through RowFieldVal, so without a ret_cgain row for the
        ' client the figures are 0.
        rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, adOpenStatic, adLockOptimistic)
        Jsw.WriteLine("""SaleOnOtherAssets"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        ' fig_609, fig_610 and fig_611 are written as the three deduction parts, and fig_biv is
        ' written as TotalDedn as stored; the parts are not summed here.
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(rs, "fig_609") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(rs, "fig_610") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(rs, "fig_611") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(rs, "fig_biv") & "")
        WriteJSON("},")

        ' Only the first SHR_OTH row counts. txt1 is written unchanged into three keys, and
        ' FullValueConsdOthUnqshr is txt2 less ValOLDSTCGAPP, so a txt2 of 50000 with 8000 of
        ' AppRate pass-through writes 42000. Without the row all four keys are 0.
        rs45.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs45.Fields("txt2").Value & "") - ValOLDSTCGAPP & ",")
        Else
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            Jsw.WriteLine("""FairMrktValueUnqshr"":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA"":0,")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":0,")
        End If
        rs45.Close()

        ' STCG__ and ValOLDSTCGAPP are both taken out of fig_607 and fig_616. They are reported
        ' elsewhere: STCG__ inside TotalAmtDeemedStcg and ValOLDSTCGAPP as
        ' PassThrIncNatureSTCGAppRate. Example: fig_607 300000, STCG__ 20000 and ValOLDSTCGAPP
        ' 8000 write FullConsideration 272000.
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(rs, "fig_607") - STCG__ - ValOLDSTCGAPP & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(rs, "fig_616") - STCG__ - ValOLDSTCGAPP & ",")
        Jsw.WriteLine("""LossSec94of7Or94of8"":" & RowFieldVal(rs, "fig_947") & ",")
        Jsw.WriteLine("""DeemedSTCGDeprAsset"":" & RowFieldVal(rs, "fig_643") & ",")
        ' The year test reads the first four characters of GlYear, so "2025-26" gives 2025. From
        ' 2021 on, an ExemptionOrDednUs54 object with a zero total is added before
        ' CapgainonAssets.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If

        ' CapgainonAssets is fig_2f plus fig_643 less the same two amounts. Example: fig_2f
        ' 150000, fig_643 10000, STCG__ 20000 and ValOLDSTCGAPP 8000 write 132000.
        Jsw.WriteLine("""CapgainonAssets"":" & RowFieldVal(rs, "fig_2f") + RowFieldVal(rs, "fig_643") - STCG__ - ValOLDSTCGAPP & "")
        WriteJSON("},")
        ' STCGDTA takes the same 132000 here, and the pass-through step below adds ValOLDSTCGAPP
        ' back. The AppRate total therefore ends at LandCAP's figure plus fig_643 plus fig_2f less
        ' STCG__: with the example numbers and a LandCAP result of 5000, that is 5000 + 132000 +
        ' 8000 = 145000.
        STCGDTA = STCGDTA + RowFieldVal(rs, "fig_643") + RowFieldVal(rs, "fig_2f") - STCG__ - ValOLDSTCGAPP
        Totcap = Totcap + RowFieldVal(rs, "fig_2f")
        ' TotalAmtDeemedStcg is fig_3255 plus the STCG__ amount that was taken out of the
        ' SaleOnOtherAssets figures.
        Jsw.WriteLine("""TotalAmtDeemedStcg"":" & RowFieldVal(rs, "fig_3255") + STCG__ & ",")
        ' PassThrIncNatureSTCG is the sum of the three rate figures written after it, so 3000 +
        ' 2000 + 8000 writes 13000. The 30Per pass-through key is fixed at 0.
        Jsw.WriteLine("""PassThrIncNatureSTCG"":" & ValOLDSTCG2 + ValOLDSTCG3 + ValOLDSTCGAPP & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG15Per"":" & ValOLDSTCG2 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG20Per"":" & ValOLDSTCG3 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG30Per"":0,")
        Jsw.WriteLine("""PassThrIncNatureSTCGAppRate"":" & ValOLDSTCGAPP & ",")
        ' The 15Per and 20Per pass-through amounts join STCGTOT and STCG20, so they count in
        ' CurrYrLosses even though no gain row above carries them.
        STCGTOT = STCGTOT + ValOLDSTCG2
        STCG20 = STCG20 + ValOLDSTCG3
        STCGDTA = STCGDTA + ValOLDSTCGAPP
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAAStcg"":0,")
        Jsw.WriteLine("""TotalAmtTaxUsDTAAStcg"":0,")
        ' TotalSTCG is fig_3260 as stored, not a sum of the running totals built in this method.
        Jsw.WriteLine("""TotalSTCG"":" & RowFieldVal(rs, "fig_3260") & "")
        Totcap = Totcap + RowFieldVal(rs, "fig_643") + RowFieldVal(rs, "fig_3255")
        rs.Close()
        WriteJSON("},")
        Jsw.WriteLine("""LongTermCapGain"":")
        WriteJSON("{")
        ' LandCAP25("L") adds its return into LTCGTOT, the long-term running figure whose sign
        ' later gates the BCap2014_5 read.
        LTCGTOT = LTCGTOT + LandCAP25("L")

        ' VAR_LTCG_BE and VAR_LTCG_AF are read after the LandCAP25 call and seed LTCG20 and
        ' LTCG12_5.
        LTCG20 = LTCG20 + VAR_LTCG_BE
        LTCG12_5 = LTCG12_5 + VAR_LTCG_AF

        Jsw.WriteLine("""SlumpSaleInLtcgDtls"":")
        WriteJSON("{")
        ' Only the first CG_2014_B row counts. txt17 fills three keys, txt18 to txt20 fill the
        ' next three, and the gain comes from the date1 column through Val. For example, a stored
        ' "250000" gives 250000 for CapgainonAssets, CapgainonAssets_TOTSlump and the LTCGTOT
        ' addition.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CG_2014_B'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""SlumpSaleInLtcg"":")
            WriteJSON("{")
            Jsw.WriteLine("""FMV11UAEii"":" & Val(rs.Fields("txt17").Value & "") & ",")
            Jsw.WriteLine("""FMV11UAEiii"":" & Val(rs.Fields("txt17").Value & "") & ",")
            Jsw.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt17").Value & "") & ",")
            Jsw.WriteLine("""NetWorthOfDivision"":" & Val(rs.Fields("txt18").Value & "") & ",")
            Jsw.WriteLine("""SlumpBalance"":" & Val(rs.Fields("txt19").Value & "") & ",")
            Jsw.WriteLine("""DeductionUnderSec54"":" & Val(rs.Fields("txt20").Value & "") & ",")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("date1").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""CapgainonAssets_TOTSlump"":" & Val(rs.Fields("date1").Value & "") & "")
            LTCGTOT = LTCGTOT + Val(rs.Fields("date1").Value & "")

        Else
            ' With no row, the SlumpSaleInLtcg object carries ExemptionOrDednUs54 and SlumpBalance
            ' at zero instead of the FMV keys. CapgainonAssets_TOTSlump has no trailing comma in
            ' either branch because it closes SlumpSaleInLtcgDtls.
            Jsw.WriteLine("""SlumpSaleInLtcg"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
            Jsw.WriteLine("""FullConsideration"":0,")
            Jsw.WriteLine("""NetWorthOfDivision"":0,")
            Jsw.WriteLine("""SlumpBalance"":0,")
            Jsw.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
            Jsw.WriteLine("""CapgainonAssets_TOTSlump"":0")

        End If
        rs.Close()

        WriteJSON("},")


        ' With no Cap2014_3 row the block is written with zeros. num7 joins the
        ' 54F pool, and num8 goes to both the 20% bucket and LTCGTOT.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", con, adOpenStatic, adLockOptimistic)
        Jsw.WriteLine("""SaleofBondsDebntr"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(rs, "num2") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(rs, "num3") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(rs, "num4") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(rs, "num5") & "")
        WriteJSON("},")
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(rs, "num1") & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(rs, "num6") & "")
        Net54F = Net54F + RowFieldVal(rs, "num7")

        LTCG20 = LTCG20 + RowFieldVal(rs, "num8")
        LTCGTOT = LTCGTOT + RowFieldVal(rs, "num8")

        WriteJSON("},")
        rs.Close()


        ' OLDCAP1 gates the whole Proviso112Applicable array. rs45 stays open over the two inner
        ' queries on rs because its txt3 and txt4 are read after them, so the inner queries must
        ' keep using rs.
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            Jsw.WriteLine("""Proviso112Applicable"":")
            WriteJSON("[")
            WriteJSON("{")
            ' The first LTCG25_B_1 row supplies the values: txt2 is the consideration, txt1 the
            ' cost (also written as the indexed cost) and txt3 the DeductionUs54F amount. Example:
            ' txt2 500000, txt1 300000 and txt3 50000 give BalanceCG 200000 and CapgainonAssets
            ' 150000, which goes into LTCG_ADET.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_B_1'", con, adOpenStatic, adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Jsw.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt2").Value & "") & ",")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""AquisitCostIndexed"":" & Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ImproveCostIndexed"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""TotalDednForExcess"":" & Val(rs.Fields("txt1").Value & "") & "")
                WriteJSON("},")
                Jsw.WriteLine("""BalanceCG"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""BalanceCGForExcess"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""DeductionUs54F"":" & Val(rs.Fields("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "") & ",")
                LTCG_ADET = LTCG_ADET + Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "")
                Jsw.WriteLine("""CapgainonAssetsForExcess"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "") & ",")
                ' The two tax keys are 20% and 10% of the gain, formatted with "###0", which
                ' prints a whole number. A gain of 150000 writes 30000 and 15000; a gain of 150001
                ' gives 30000.2, printed as 30000.
                Jsw.WriteLine("""Tax_S1121_20"":" & Strings.Format(((Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "")) * 20) / 100, "###0") & ",")
                Jsw.WriteLine("""Tax_S1121P_10"":" & Strings.Format(((Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "")) * 10) / 100, "###0") & ",")
                Jsw.WriteLine("""ExcessTax"":0")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":0,")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":0,")
                Jsw.WriteLine("""AquisitCostIndexed"":0,")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ImproveCostIndexed"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDednForExcess"":0,")
                Jsw.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                Jsw.WriteLine("""BalanceCG"":0,")
                Jsw.WriteLine("""BalanceCGForExcess"":0,")
                Jsw.WriteLine("""DeductionUs54F"":0,")
                Jsw.WriteLine("""CapgainonAssets"":0,")
                Jsw.WriteLine("""CapgainonAssetsForExcess"":0,")
                Jsw.WriteLine("""Tax_S1121_20"":0,")
                Jsw.WriteLine("""Tax_S1121P_10"":0,")
                Jsw.WriteLine("""ExcessTax"":0")
                WriteJSON("},")
            End If
            rs.Close()
            ' The first LTCG25_A_1 row uses the same layout without the indexed and ForExcess
            ' keys, and its gain goes into LTCG12_5 instead.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_A_1'", con, adOpenStatic, adLockOptimistic)
            If rs.RecordCount > 0 Then
                Jsw.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt2").Value & "") & ",")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")

                Jsw.WriteLine("""AquisitCost"":" & Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs.Fields("txt1").Value & "") & "")
                WriteJSON("},")

                Jsw.WriteLine("""BalanceCG"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") & ",")
                Jsw.WriteLine("""DeductionUs54F"":" & Val(rs.Fields("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "") & "")
                LTCG12_5 = LTCG12_5 + Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") - Val(rs.Fields("txt3").Value & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":0,")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":0,")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                Jsw.WriteLine("""BalanceCG"":0,")
                Jsw.WriteLine("""DeductionUs54F"":0,")
                Jsw.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rs.Close()
            ' OLDCAP1's txt3 joins the 54F pool. Its txt4 is both the array's CapgainonAssets and
            ' CY46TO241, which later enters TotalLTCG, CY45TO59 and the BCap2014_5 condition.
            Net54F = Net54F + Val(rs45.Fields("txt3").Value & "")
            Jsw.WriteLine("""Proviso112SectionCode"":""22"",")

            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs45.Fields("txt4").Value & "") & "")
            CY46TO241 = Val(rs45.Fields("txt4").Value & "")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rs45.Close()

        ' ret_cgain is opened again here. With no row, SaleOfEquityShareUs112A gets a single zero
        ' member; with a row it also carries the TransferBE and TransferAE split from New112A.
        rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount = 0 Then
            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            Jsw.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
        Else
            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            ' fig_3d joins Net54F before the 54F claims are written. fig_3e is the reported gain
            ' and also goes into LTCG112A, which the BCap2014_5 condition reads.
            Net54F = Net54F + Val(rs.Fields("fig_3d").Value & "")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("fig_3e").Value & "") & ",")
            Dim LPTLOSSTRBE20OLD, LPTLOSSTRAE20OLD As Double
            LPTLOSSTRAE20OLD = 0
            LPTLOSSTRBE20OLD = 0
            Dim LPTLOSSTRBE20NEW, LPTLOSSTRAE20NEW As Double
            LPTLOSSTRBE20NEW = 0
            LPTLOSSTRAE20NEW = 0
            ' Every New112A row is summed. Rows whose TXT15 is "BE" go to the ...NEW pair and all
            ' others to the ...OLD pair, each pair summing txt14 and txt16. Example: a BE row of
            ' 80000/30000 and another row of 40000/10000 write CapgainonAssetsTransferBE 50000 and
            ' CapgainonAssetsTransferAE 30000.
            rs45.Open("select * from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'New112A'", con, adOpenStatic, adLockOptimistic)
            If rs45.RecordCount > 0 Then
                rs45.MoveFirst()
                Do While Not rs45.EOF
                    If rs45.Fields("TXT15").Value = "BE" Then
                        LPTLOSSTRBE20NEW = LPTLOSSTRBE20NEW + Val(rs45.Fields("txt14").Value & "")
                        LPTLOSSTRAE20NEW = LPTLOSSTRAE20NEW + Val(rs45.Fields("txt16").Value & "")
                    Else
                        LPTLOSSTRBE20OLD = LPTLOSSTRBE20OLD + Val(rs45.Fields("txt14").Value & "")
                        LPTLOSSTRAE20OLD = LPTLOSSTRAE20OLD + Val(rs45.Fields("txt16").Value & "")
                    End If
                    rs45.MoveNext()
                Loop

            End If
            rs45.Close()
            Jsw.WriteLine("""CapgainonAssetsTransferBE"":" & LPTLOSSTRBE20NEW - LPTLOSSTRAE20NEW & ",")
            Jsw.WriteLine("""CapgainonAssetsTransferAE"":" & LPTLOSSTRBE20OLD - LPTLOSSTRAE20OLD & "")
            ' The BE net goes into LTCG_ADET and the other net into LTCG12_5, while fig_3e goes
            ' into LTCG112A. The split and the reported total are therefore accumulated from
            ' different sources.
            LTCG_ADET = LTCG_ADET + LPTLOSSTRBE20NEW - LPTLOSSTRAE20NEW
            LTCG12_5 = LTCG12_5 + LPTLOSSTRBE20OLD - LPTLOSSTRAE20OLD
            LTCG112A = LTCG112A + Val(rs.Fields("fig_3e").Value & "")
            WriteJSON("},")
        End If
        rs.Close()


        ' Both NRI long-term objects are fixed zeros.
        Jsw.WriteLine("""NRIProvisoSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""LTCGWithoutBenefitTransferBEListDb"":0,")
        Jsw.WriteLine("""LTCGWithoutBenefitTransferBE"":0,")
        Jsw.WriteLine("""LTCGWithoutBenefitTransferAE"":0,")
        Jsw.WriteLine("""BalanceCG"":0")
        WriteJSON("},")
        Jsw.WriteLine("""NRISaleOfEquityShareUs112A"":")
        WriteJSON("{")
        Jsw.WriteLine("""CapgainonAssets"":0,")
        Jsw.WriteLine("""CapgainonAssetsTransferBE"":0,")
        Jsw.WriteLine("""CapgainonAssetsTransferAE"":0")
        WriteJSON("},")
        ' This ret_cgain recordset stays open across SaleofAssetNADtls, the unutilized and deemed
        ' blocks and TotalLTCG. It is closed only after CY45TO59 is set.
        rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, adOpenStatic, adLockOptimistic)



        Jsw.WriteLine("""SaleofAssetNADtls"":")
        WriteJSON("{")
        ' LTCG25_B_OTH and LTCG25_A_OTH each add an object only when they have a row; with
        ' neither, SaleofAssetNADtls holds just TotalCapgainonAssets. The B row's gain goes to
        ' LTCG20 and the A row's gain to LTCG12_5.
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_B_OTH'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            rs45.MoveFirst()
            Jsw.WriteLine("""SaleofAssetNA_BE"":")
            WriteJSON("{")
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs45.Fields("txt8").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rs45.Fields("txt8").Value & "") & ",")
            ' txt8 is written as both FullValueConsdRecvUnqshr and FullValueConsdSec50CA, and
            ' FullValueConsdOthUnqshr is txt2 less txt8. For example, txt2 900000 and txt8 200000
            ' write 700000.
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt8").Value & "") & ",")
            Jsw.WriteLine("""FullConsideration"":" & Val(rs45.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            Jsw.WriteLine("""AquisitCost"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost"":" & Val(rs45.Fields("txt7").Value & "") & ",")
            Jsw.WriteLine("""ExpOnTrans"":" & Val(rs45.Fields("txt6").Value & "") & ",")
            ' TotalDedn sums txt1, txt7 and txt6. Example: txt2 900000, txt1 400000, txt7 50000,
            ' txt6 10000 and txt3 100000 write TotalDedn 460000, BalanceCG 440000 and
            ' CapgainonAssets 340000.
            Jsw.WriteLine("""TotalDedn"":" & Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""BalanceCG"":" & Val(rs45.Fields("txt2").Value & "") - (Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "")) & ",")
            ' FillExDetJSON(5) runs inside the open object, between BalanceCG and CapgainonAssets.
            FillExDetJSON(5)
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs45.Fields("txt2").Value & "") - (Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "")) - Val(rs45.Fields("txt3").Value & "") & "")
            LTCG20 = LTCG20 + Val(rs45.Fields("txt2").Value & "") - (Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "")) - Val(rs45.Fields("txt3").Value & "")
            WriteJSON("},")

        End If
        rs45.Close()
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_A_OTH'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            rs45.MoveFirst()
            Jsw.WriteLine("""SaleofAssetNA"":")
            WriteJSON("{")
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs45.Fields("txt8").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rs45.Fields("txt8").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs45.Fields("txt2").Value & "") - Val(rs45.Fields("txt8").Value & "") & ",")
            Jsw.WriteLine("""FullConsideration"":" & Val(rs45.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            Jsw.WriteLine("""AquisitCost"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost"":" & Val(rs45.Fields("txt7").Value & "") & ",")
            Jsw.WriteLine("""ExpOnTrans"":" & Val(rs45.Fields("txt6").Value & "") & ",")
            Jsw.WriteLine("""TotalDedn"":" & Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""BalanceCG"":" & Val(rs45.Fields("txt2").Value & "") - (Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "")) & ",")
            FillExDetJSON(5)
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs45.Fields("txt2").Value & "") - (Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "")) - Val(rs45.Fields("txt3").Value & "") & "")
            LTCG12_5 = LTCG12_5 + Val(rs45.Fields("txt2").Value & "") - (Val(rs45.Fields("txt1").Value & "") + Val(rs45.Fields("txt7").Value & "") + Val(rs45.Fields("txt6").Value & "")) - Val(rs45.Fields("txt3").Value & "")
            WriteJSON("},")

        End If
        rs45.Close()
        ' TotalCapgainonAssets is fig_2e from ret_cgain, not a sum of the objects above. fig_2e
        ' also goes into LTCGTOT, and fig_2d goes into the 54F pool.
        Jsw.WriteLine("""TotalCapgainonAssets"":" & RowFieldVal(rs, "fig_2e") & "")
        WriteJSON("},")
        Net54F = Net54F + RowFieldVal(rs, "fig_2d")
        LTCGTOT = LTCGTOT + RowFieldVal(rs, "fig_2e")
        Dim FLAG1545 As String
        FLAG1545 = ""
        ' The L_2015_DEEM rows are queried once to test for any, closed, and queried again in num1
        ' order to write them. FLAG1545 starts empty and becomes "," after the first element, so
        ' the array reads {..},{..} with no leading or trailing comma.
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            rs45.Close()
            Jsw.WriteLine("""UnutilizedLtcgFlag"":""Y"",")
            Jsw.WriteLine("""UnutilizedCg"":")
            WriteJSON("{")
            Jsw.WriteLine("""UnutilizedCgPrvYrDtls"":")
            WriteJSON("[")
            rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, adOpenStatic, adLockOptimistic)
            rs45.MoveFirst()
            Do While Not rs45.EOF
                WriteJSON(FLAG1545 & "{")

                Jsw.WriteLine("""PrvYrInWhichAsstTrnsfrd"":""" & rs45.Fields("txt1").Value & "" & """" & ",")
                Jsw.WriteLine("""SectionClmd"":""" & rs45.Fields("txt2").Value & "" & """" & ",")
                ' YrInWhichAssetAcq is written only when txt3 is not empty, using its first four
                ' characters, so "2019-20" writes "2019".
                If Mid(rs45.Fields("txt3").Value & "", 1, 4) <> "" Then Jsw.WriteLine("""YrInWhichAssetAcq"":""" & Mid(rs45.Fields("txt3").Value & "", 1, 4) & """,")
                Jsw.WriteLine("""AmtUtilized"":" & rs45.Fields("num2").Value & "" & ",")
                ' From GlYear 2025 on, each element also carries DateofWithdrawalBE from txt4.
                ' AmtUnutilized follows it and ends the element without a comma.
                If Val(Mid(GlYear, 1, 4)) >= 2025 Then Jsw.WriteLine("""DateofWithdrawalBE"":""" & rs45.Fields("txt4").Value & "" & """" & ",")
                Jsw.WriteLine("""AmtUnutilized"":" & rs45.Fields("num3").Value & "" & "")


                WriteJSON("}")
                rs45.MoveNext()
                FLAG1545 = ","

            Loop
            WriteJSON("]")

            WriteJSON("},")
        Else
            ' Without L_2015_DEEM rows only the flag is written and the UnutilizedCg object is
            ' left out.
            Jsw.WriteLine("""UnutilizedLtcgFlag"":""N"",")

        End If
        rs45.Close()
        ' AmtDeemedLtcg is left out unless fig_3385 is positive, while the totals below use
        ' fig_3385 whatever its sign.
        If RowFieldVal(rs, "fig_3385") > 0 Then Jsw.WriteLine("""AmtDeemedLtcg"":" & RowFieldVal(rs, "fig_3385") & ",")
        ' A DEEMEDLTCGBE row splits the deemed amount: txt1 is the BE part and the rest is AE.
        ' Example: fig_3385 100000, CY45 20000 and txt1 30000 write AE 70000 and TotalAE 90000,
        ' and TotalAmtDeemedLtcg is 120000. LTCG20 takes 30000 and LTCG12_5 takes 90000.
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DEEMEDLTCGBE'", con, adOpenStatic, adLockOptimistic)
        If rs45.RecordCount > 0 Then
            Jsw.WriteLine("""AmtDeemedLtcgTransferBE"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""AmtDeemedLtcgTransferAE"":" & RowFieldVal(rs, "fig_3385") - Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""TotalAmtDeemedLtcgTransferBE"":" & Val(rs45.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""TotalAmtDeemedLtcgTransferAE"":" & RowFieldVal(rs, "fig_3385") + CY45 - Val(rs45.Fields("txt1").Value & "") & ",")
            LTCG20 = LTCG20 + Val(rs45.Fields("txt1").Value & "")
            LTCG12_5 = LTCG12_5 + RowFieldVal(rs, "fig_3385") + CY45 - Val(rs45.Fields("txt1").Value & "")
        End If
        rs45.Close()
        Jsw.WriteLine("""TotalAmtDeemedLtcg"":" & RowFieldVal(rs, "fig_3385") + CY45 & ",")
        ' PassThrIncNatureLTCG sums the 112A and 20Per pass-through figures, and the 12_5 and 10
        ' percent pass-through keys are fixed at 0.
        Jsw.WriteLine("""PassThrIncNatureLTCG"":" & ValOLDLTCG1 + ValOLDLTCG2 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCGUs112A"":" & ValOLDLTCG1 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG20Per"":" & ValOLDLTCG2 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCGUs112A12_5Per"":0,")
        Jsw.WriteLine("""PassThrIncNatureLTCG10Per"":0,")
        Jsw.WriteLine("""PassThrIncNatureLTCG12_5Per"":0,")
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAALtcg"":0,")
        Jsw.WriteLine("""TotalAmtTaxUsDTAALtcg"":0,")
        ' ValOLDLTCG1 goes into both LTCG_ADET and LTCG112A, and ValOLDLTCG2 into LTCG20.
        LTCG_ADET = LTCG_ADET + ValOLDLTCG1
        LTCG20 = LTCG20 + ValOLDLTCG2
        LTCG112A = LTCG112A + ValOLDLTCG1

        STT_ALL = STT_ALL + ValOLDSTCG2 + ValOLDSTCG3
        ' LTCGTOT ends as LandCAP25's figure plus the slump gain, Cap2014_3 num8, fig_2e and
        ' fig_3385. Only its sign is used below, in the BCap2014_5 condition.
        LTCGTOT = LTCGTOT + RowFieldVal(rs, "fig_3385")
        ' TotalLTCG is fig_3390 plus the OLDCAP1 txt4 figure. CY45TO59, used for the final income
        ' keys, is fig_3400 plus the same amount.
        Jsw.WriteLine("""TotalLTCG"":" & RowFieldVal(rs, "fig_3390") + CY46TO241 & "")
        CY45TO59 = RowFieldVal(rs, "fig_3400") + CY46TO241
        rs.Close()
        WriteJSON("},")
        ' CLMTAXDED sums the AmtDeducted values written in all four claim arrays for
        ' TotDeductClaim.
        Dim CLMTAXDED As Double
        CLMTAXDED = 0
        Jsw.WriteLine("""DeducClaimInfo"":")
        WriteJSON("{")
        ' Cap2014_4 rows are read separately for the txt1 values 54, 54B, 54EC and 54F, and each
        ' array is written only when it has rows. The closing brace is chosen after MoveNext: "}"
        ' when that was the last row and "}," otherwise, so no trailing comma is left.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54' order by txt1", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54"":")
            WriteJSON("[")

            rs.MoveFirst()
            Do While Not rs.EOF
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs.Fields("txt4").Value & "") & """" & ",")
                Jsw.WriteLine("""CostofNewResHouse"":" & Val(rs.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(rs.Fields("num3").Value & "") & ",")
                ' Before 2024, DateofPurchase is written for every row. From 2024 it appears only
                ' with a positive num2, and a positive num3 adds DepositDate, AccountNo and IFSC;
                ' both dates are read from txt2. Example for 2025: num2 0 and num3 50000 write
                ' only the deposit keys, while num2 300000 and num3 0 write only DateofPurchase.
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rs.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rs.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                    Jsw.WriteLine("""AccountNo"":""" & rs.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & rs.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs.Fields("num1").Value & "") & "")
                CLMTAXDED = CLMTAXDED + Val(rs.Fields("num1").Value & "")
                rs.MoveNext()

                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs.Close()
        ' The 54B array repeats the 54 layout with CostofNewAgriLand in place of
        ' CostofNewResHouse.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54B"":")
            WriteJSON("[")

            rs.MoveFirst()
            Do While Not rs.EOF
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs.Fields("txt4").Value & "") & """" & ",")
                Jsw.WriteLine("""CostofNewAgriLand"":" & Val(rs.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(rs.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rs.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rs.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                    Jsw.WriteLine("""AccountNo"":""" & rs.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & rs.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs.Fields("num1").Value & "") & "")
                CLMTAXDED = CLMTAXDED + Val(rs.Fields("num1").Value & "")
                rs.MoveNext()

                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs.Close()
        ' 54EC rows have no year-dependent keys: AmtInvested comes from num2 and DateofInvestment
        ' from txt2.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54EC"":")
            WriteJSON("[")

            rs.MoveFirst()
            Do While Not rs.EOF
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs.Fields("txt4").Value & "") & """" & ",")

                Jsw.WriteLine("""AmtInvested"":" & Val(rs.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""DateofInvestment"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs.Fields("num1").Value & "") & "")
                CLMTAXDED = CLMTAXDED + Val(rs.Fields("num1").Value & "")
                rs.MoveNext()

                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs.Close()
        ' 54F claims are capped by Net54F, which by now holds Cap2014_3 num7, OLDCAP1 txt3, fig_3d
        ' and fig_2d.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54F"":")
            WriteJSON("[")

            rs.MoveFirst()
            Do While Not rs.EOF
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs.Fields("txt4").Value & "") & """" & ",")
                Jsw.WriteLine("""CostofNewResHouse"":" & Val(rs.Fields("num2").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rs.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rs.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(rs.Fields("txt2").Value & "") & """" & ",")
                    Jsw.WriteLine("""AccountNo"":""" & rs.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & rs.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeposited"":" & Val(rs.Fields("num3").Value & "") & ",")
                ' A claim writes its num1 while the pool exceeds it, and otherwise writes what is
                ' left of the pool. Example: a pool of 100000 with claims of 60000 and 70000
                ' writes 60000 and then 40000. A claim equal to the pool takes the else branch and
                ' writes the same figure.
                If Net54F - Val(rs.Fields("num1").Value & "") > 0 Then
                    Jsw.WriteLine("""AmtDeducted"":" & Val(rs.Fields("num1").Value & "") & "")
                    CLMTAXDED = CLMTAXDED + Val(rs.Fields("num1").Value & "")

                Else
                    Jsw.WriteLine("""AmtDeducted"":" & Net54F & "")
                    CLMTAXDED = CLMTAXDED + Net54F

                End If
                Net54F = Net54F - Val(rs.Fields("num1").Value & "")
                ' The pool shrinks by the full num1 and is clamped at 0, so every claim after the
                ' pool runs out writes 0.
                If Net54F < 0 Then Net54F = 0
                rs.MoveNext()
                If rs.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs.Close()
        ' TotDeductClaim includes the capped 54F figures, not the raw num1 values. It has no comma
        ' because it closes DeducClaimInfo.
        Jsw.WriteLine("""TotDeductClaim"":" & CLMTAXDED)

        WriteJSON("},")


        ' These collect, per rate column, the set-off amounts read from the BCap2014 rows in the
        ' blocks below, for TotLossSetOff and LossRemainSetOff.
        Dim PTLOSS15, PTLOSS20, PTLOSS30, PTLOSSEF, LPTLOSS10, LPTLOSS12_5, LPTLOSS20 As Double
        PTLOSS15 = 0
        PTLOSS20 = 0
        PTLOSS30 = 0
        PTLOSSEF = 0
        LPTLOSS10 = 0
        LPTLOSS12_5 = 0
        LPTLOSS20 = 0
        Jsw.WriteLine("""CurrYrLosses"":")
        WriteJSON("{")
        Jsw.WriteLine("""InLossSetOff"":")
        WriteJSON("{")
        ' InLossSetOff turns each negative running total into a positive loss and writes 0 for a
        ' gain. For example, an STCGTOT of -80000 writes 80000.
        Jsw.WriteLine("""StclSetoff15Per"":" & IIf(STCGTOT < 0, STCGTOT * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & IIf(STCG20 < 0, STCG20 * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & IIf(STCG30 < 0, STCG30 * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & IIf(STCGDTA < 0, STCGDTA * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")

        Jsw.WriteLine("""LtclSetOff10Per"":" & IIf(LTCG_ADET < 0, LTCG_ADET * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & IIf(LTCG12_5 < 0, LTCG12_5 * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & IIf(LTCG20 < 0, LTCG20 * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")


        Jsw.WriteLine("""InStcg15Per"":")
        WriteJSON("{")
        ' CurrYearIncome is the 15Per total clamped at 0. With a BCap2014_1 row, num7 and num3 are
        ' the amounts set off against it, and CurrYrCapGain is what remains: 100000 less 20000 and
        ' 10000 writes 70000.
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCGTOT > 0, STCGTOT, 0) & ",")
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then


            Jsw.WriteLine("""StclSetoff20Per"":" & Val(rs.Fields("num7").Value & "") & ",")

            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCGTOT > 0, STCGTOT, 0) - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num7").Value & ""))
            PTLOSS20 = PTLOSS20 + Val(rs.Fields("num7").Value & "")
            PTLOSSEF = PTLOSSEF + Val(rs.Fields("num3").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff20Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCGTOT > 0, STCGTOT, 0))
        End If
        rs.Close()
        WriteJSON("},")

        Jsw.WriteLine("""InStcg20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCG20 > 0, STCG20, 0) & ",")
        ' In BCap2014_20, num1 is the 15Per set-off and num3 the AppRate set-off against the 20Per
        ' income, and each also adds into the matching PTLOSS total.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_20'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG20 > 0, STCG20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num3").Value & ""))
            PTLOSS15 = PTLOSS15 + Val(rs.Fields("num1").Value & "")
            PTLOSSEF = PTLOSSEF + Val(rs.Fields("num3").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG20 > 0, STCG20, 0))
        End If
        rs.Close()
        WriteJSON("},")


        Jsw.WriteLine("""InStcg30Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCG30 > 0, STCG30, 0) & ",")
        Jsw.WriteLine("""StclSetoff15Per"":0,")
        Jsw.WriteLine("""StclSetoff20Per"":0,")
        Jsw.WriteLine("""StclSetoffAppRate"":0,")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG30 > 0, STCG30, 0))
        WriteJSON("},")


        Jsw.WriteLine("""InStcgAppRate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCGDTA > 0, STCGDTA, 0) & ",")
        ' In BCap2014_3, num1 and num7 are the 15Per and 20Per set-offs against the AppRate
        ' income.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(rs.Fields("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCGDTA > 0, STCGDTA, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num7").Value & "") & "")
            PTLOSS15 = PTLOSS15 + Val(rs.Fields("num1").Value & "")
            PTLOSS20 = PTLOSS20 + Val(rs.Fields("num7").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff20Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCGDTA > 0, STCGDTA, 0))
        End If
        rs.Close()
        WriteJSON("},")


        ' The DTAA-rate short-term block is all zeros and touches no total.
        Jsw.WriteLine("""InStcgDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":0,")
        Jsw.WriteLine("""StclSetoff15Per"":0,")
        Jsw.WriteLine("""StclSetoff20Per"":0,")
        Jsw.WriteLine("""StclSetoff30Per"":0,")
        Jsw.WriteLine("""StclSetoffAppRate"":0,")
        Jsw.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        Dim PTLOSSTRBE, PTLOSSTRAE, PTLOSSTR As Double
        PTLOSSTRBE = 0
        PTLOSSTRAE = 0
        PTLOSSTR = 0

        ' The BCap2014_5 values are taken only when the year is 2024 or later, CY46TO241 is
        ' positive, and LTCG112A or LTCGTOT is positive. They are also taken only when LTCGTOT is
        ' not positive, so in practice this needs a positive LTCG112A and a non-positive LTCGTOT.
        If Val(Mid(GlYear, 1, 4)) >= 2024 And CY46TO241 > 0 And (LTCG112A > 0 Or LTCGTOT > 0) Then
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, adOpenStatic, adLockOptimistic)
            If rs.RecordCount > 0 Then
                If LTCGTOT <= 0 Then
                    PTLOSSTRBE = Val(rs.Fields("num1").Value & "")
                    PTLOSSTRAE = Val(rs.Fields("num2").Value & "")
                    PTLOSSTR = Val(rs.Fields("num3").Value & "")
                End If
            End If

            rs.Close()
        End If
        Jsw.WriteLine("""InLtcg10Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG_ADET > 0, LTCG_ADET, 0) & ",")
        ' BCap2014_4 columns map to keys as follows: num1 is 15Per, num7 is 20Per, num2 is 30Per,
        ' num3 is AppRate, num8 plus num9 is Ltcl 12_5Per and num5 is Ltcl 20Per.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then

            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(rs.Fields("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(rs.Fields("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff12_5Per"":" & Val(rs.Fields("num8").Value & "") + Val(rs.Fields("num9").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOff20Per"":" & Val(rs.Fields("num5").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            ' CurrYrCapGain subtracts all seven columns from the clamped income. For example, an
            ' income of 200000 with 30000 in num1 and 20000 in num8 writes 150000.
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG_ADET > 0, LTCG_ADET, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "") - Val(rs.Fields("num7").Value & "") - Val(rs.Fields("num8").Value & "") - Val(rs.Fields("num9").Value & ""))
            PTLOSS15 = PTLOSS15 + Val(rs.Fields("num1").Value & "")
            PTLOSS20 = PTLOSS20 + Val(rs.Fields("num7").Value & "")

            PTLOSSEF = PTLOSSEF + Val(rs.Fields("num3").Value & "")
            LPTLOSS12_5 = LPTLOSS12_5 + Val(rs.Fields("num8").Value & "") + Val(rs.Fields("num9").Value & "")
            LPTLOSS20 = LPTLOSS20 + Val(rs.Fields("num5").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff20Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff12_5Per"":0,")
            Jsw.WriteLine("""LtclSetOff20Per"":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG_ADET > 0, LTCG_ADET, 0))
        End If
        rs.Close()
        WriteJSON("},")
        Jsw.WriteLine("""InLtcg12_5Per"":")
        WriteJSON("{")
        ' BCap2014_6 adds num4 as the Ltcl 10Per set-off against the 12_5Per income. Its remaining
        ' columns keep the same meaning as in BCap2014_4.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_6'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then


            Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0) & ",")
            Jsw.WriteLine("""LtclSetOff10Per"":" & Val(rs.Fields("num4").Value & "") & ",")
            LPTLOSS10 = LPTLOSS10 + Val(rs.Fields("num4").Value & "")
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(rs.Fields("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(rs.Fields("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff20Per"":" & Val(rs.Fields("num5").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "") - Val(rs.Fields("num5").Value & "") - Val(rs.Fields("num7").Value & ""))
            PTLOSS15 = PTLOSS15 + Val(rs.Fields("num1").Value & "")
            PTLOSS20 = PTLOSS20 + Val(rs.Fields("num7").Value & "")

            PTLOSSEF = PTLOSSEF + Val(rs.Fields("num3").Value & "")
            LPTLOSS12_5 = LPTLOSS12_5 + Val(rs.Fields("num8").Value & "") + Val(rs.Fields("num9").Value & "")
            LPTLOSS20 = LPTLOSS20 + Val(rs.Fields("num5").Value & "")

        Else
            Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0) & ",")

            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff20Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff10Per"":0,")
            Jsw.WriteLine("""LtclSetOff20Per"":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0))
        End If
        WriteJSON("},")
        rs.Close()
        Jsw.WriteLine("""InLtcg20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG20 > 0, LTCG20, 0) & ",")
        ' BCap2014_5 is read here for the Ltcg20Per set-offs, with num4 as the Ltcl 10Per set-off
        ' and num8 plus num9 as the 12_5Per set-off.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, adOpenStatic, adLockOptimistic)
        If rs.RecordCount > 0 Then

            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(rs.Fields("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(rs.Fields("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff10Per"":" & Val(rs.Fields("num4").Value & "") & ",")

            Jsw.WriteLine("""LtclSetOff12_5Per"":" & Val(rs.Fields("num8").Value & "") + Val(rs.Fields("num9").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG20 > 0, LTCG20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "") - Val(rs.Fields("num7").Value & "") - Val(rs.Fields("num8").Value & "") - Val(rs.Fields("num9").Value & ""))
            PTLOSS15 = PTLOSS15 + Val(rs.Fields("num1").Value & "")
            PTLOSS20 = PTLOSS20 + Val(rs.Fields("num7").Value & "")

            PTLOSSEF = PTLOSSEF + Val(rs.Fields("num3").Value & "")
            LPTLOSS12_5 = LPTLOSS12_5 + Val(rs.Fields("num8").Value & "") + Val(rs.Fields("num9").Value & "")
            LPTLOSS10 = LPTLOSS10 + Val(rs.Fields("num4").Value & "")
            LPTLOSS20 = LPTLOSS20 + Val(rs.Fields("num5").Value & "")

        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff20Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff10Per"":0,")
            Jsw.WriteLine("""LtclSetOff12_5Per"":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG20 > 0, LTCG20, 0))

        End If
        rs.Close()
        WriteJSON("},")
        Jsw.WriteLine("""InLtcgDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":0,")
        Jsw.WriteLine("""StclSetoff15Per"":0,")
        Jsw.WriteLine("""StclSetoff20Per"":0,")
        Jsw.WriteLine("""StclSetoff30Per"":0,")
        Jsw.WriteLine("""StclSetoffAppRate"":0,")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":0,")
        Jsw.WriteLine("""LtclSetOff12_5Per"":0,")
        Jsw.WriteLine("""LtclSetOff20Per"":0,")
        Jsw.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")
        Jsw.WriteLine("""TotLossSetOff"":")
        WriteJSON("{")
        ' TotLossSetOff writes the per-column sums gathered from every BCap2014 row read above.
        Jsw.WriteLine("""StclSetoff15Per"":" & PTLOSS15 & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & PTLOSS20 & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & PTLOSS30 & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & PTLOSSEF & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":" & LPTLOSS10 & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & LPTLOSS12_5 & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & LPTLOSS20 & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")
        Jsw.WriteLine("""LossRemainSetOff"":")
        WriteJSON("{")
        ' LossRemainSetOff is the loss of each running total less what was set off. For example,
        ' an STCGTOT of -80000 with PTLOSS15 50000 writes 30000; a running total that is not
        ' negative writes 0.
        Jsw.WriteLine("""StclSetoff15Per"":" & IIf(STCGTOT < 0, (STCGTOT * -1) - PTLOSS15, 0) & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & IIf(STCG20 < 0, (STCG20 * -1) - PTLOSS20, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & IIf(STCG30 < 0, (STCG30 * -1) - PTLOSS30, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & IIf(STCGDTA < 0, (STCGDTA * -1) - PTLOSSEF, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":" & IIf(LTCG_ADET < 0, (LTCG_ADET * -1) - LPTLOSS10, 0) & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & IIf(LTCG12_5 < 0, (LTCG12_5 * -1) - LPTLOSS12_5, 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & IIf(LTCG20 < 0, (LTCG20 * -1) - LPTLOSS20, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("}")


        WriteJSON("},")

        ' ret_cgain is opened a third time for the AppRate accrual ranges and closed after the VDA
        ' block.
        rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, adOpenStatic, adLockOptimistic)

        Jsw.WriteLine("""AccruOrRecOfCG"":")
        WriteJSON("{")
        ' Each rate gets five DateRange keys covering the year in quarter-like spans. The 15Per,
        ' 20Per and long-term ranges come from the DateCG efile rows in Txt1 to Txt5.
        Jsw.WriteLine("""ShortTermUnder15Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' The DateCG rows are read through RowFieldVal: a Null field or a missing row gives 0.
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGS1'", con, adOpenStatic, adLockOptimistic)

        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs45, "Txt1") & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs45, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs45, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs45, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs45, "Txt5"))
        rs45.Close()
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""ShortTermUnder20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGS2'", con, adOpenStatic, adLockOptimistic)


        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs45, "Txt1") & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs45, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs45, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs45, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs45, "Txt5"))
        rs45.Close()
        WriteJSON("}")
        WriteJSON("},")
        ' The 30Per and DTAA ranges are fixed zeros.
        Jsw.WriteLine("""ShortTermUnder30Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")


        Jsw.WriteLine("""Upto15Of6"":0,")
        Jsw.WriteLine("""Up16Of6To15Of9"":0,")
        Jsw.WriteLine("""Up16Of9To15Of12"":0,")
        Jsw.WriteLine("""Up16Of12To15Of3"":0,")
        Jsw.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""ShortTermUnderAppRate"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' Only the first range is clamped at 0. The others are written as their value (0 for a Null
        ' field or when there is no ret_cgain row).
        Jsw.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rs, "Fig_s1_c") > 0, RowFieldVal(rs, "Fig_s1_c"), 0) & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs, "Fig_s1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Fig_s2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Fig_s3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Fig_s4"))
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""ShortTermUnderDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")


        Jsw.WriteLine("""Upto15Of6"":0,")
        Jsw.WriteLine("""Up16Of6To15Of9"":0,")
        Jsw.WriteLine("""Up16Of9To15Of12"":0,")
        Jsw.WriteLine("""Up16Of12To15Of3"":0,")
        Jsw.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""LongTermUnder10Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' DateCGL1, DateCGL2 and DateCGL3 feed the 10Per, 12_5Per and 20Per long-term ranges, in
        ' that order.
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL1'", con, adOpenStatic, adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs45, "Txt1") & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs45, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs45, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs45, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs45, "Txt5"))
        rs45.Close()
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""LongTermUnder12_5Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL2'", con, adOpenStatic, adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs45, "Txt1") & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs45, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs45, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs45, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs45, "Txt5"))
        rs45.Close()
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""LongTermUnder20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs45.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL3'", con, adOpenStatic, adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs45, "Txt1") & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs45, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs45, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs45, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs45, "Txt5"))
        rs45.Close()
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""LongTermUnderDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")


        Jsw.WriteLine("""Upto15Of6"":0,")
        Jsw.WriteLine("""Up16Of6To15Of9"":0,")
        Jsw.WriteLine("""Up16Of9To15Of12"":0,")
        Jsw.WriteLine("""Up16Of12To15Of3"":0,")
        Jsw.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")
        ' The VDA object puts GLVDAC only in the last range and writes zeros in the earlier ones.
        Jsw.WriteLine("""VDATrnsfGainsUnder30Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6"":0,")
        Jsw.WriteLine("""Up16Of6To15Of9"":0,")
        Jsw.WriteLine("""Up16Of9To15Of12"":0,")
        Jsw.WriteLine("""Up16Of12To15Of3"":0,")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & GLVDAC)
        WriteJSON("}")
        WriteJSON("}")
        WriteJSON("},")
        rs.Close()
        ' From 2023 on, SumOfCGIncm is CY45TO59 clamped at 0 and GLVDAC is added on top. Example:
        ' CY45TO59 -5000 and GLVDAC 2000 write 0, 2000 and 2000. Before 2023, CY45TO59 is written
        ' unclamped.
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then

            Jsw.WriteLine("""SumOfCGIncm"":" & IIf(CY45TO59 > 0, CY45TO59, 0) & ",")
            Jsw.WriteLine("""IncmFromVDATrnsf"":" & GLVDAC & ",")
            Jsw.WriteLine("""IncChargeableHeadCapGain"":" & IIf(CY45TO59 > 0, CY45TO59 + GLVDAC, GLVDAC))
        Else
            Jsw.WriteLine("""IncChargeableHeadCapGain"":" & CY45TO59 & "")

        End If

        ' Closes the ScheduleCG object with a trailing comma, so the enclosing JSON must have
        ' another member after it.
        WriteJSON("},")

    End Sub
End Class

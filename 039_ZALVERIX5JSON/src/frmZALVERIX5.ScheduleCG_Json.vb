' Builds the "ScheduleCG" member of the JSON output for the client in Glcode. It queries the efile
' and ret_cgain tables through con and writes one key per line to _jsonWriter, passing brackets
' and braces to WriteJSON. The work runs in a fixed order: pass-through and deemed figures are
' read first, then the short-term and long-term blocks write their rows while adding into local
' running totals. Those totals then drive the deduction, loss set-off and income blocks written at
' the end. Keys that exist only from certain years are gated on the first four characters of
' GlYear. Besides writing, the method leaves results in Net54F and CFIG1 to CFIG5, which are
' assigned here but declared elsewhere.
Partial Public Class frmZALVERIX5
    Inherits Form

    ''' <summary>
    ''' Takes no arguments: everything comes from Glcode, GlYear, GLVDAC, con and _jsonWriter. Two
    ''' recordsets are reused throughout, and each is closed before being reopened, because an ADO
    ''' Recordset cannot be opened while it is already open.
    ''' </summary>
    Private Sub SchCGJSON()
        ' Net54F is reset here so that the OLDCAP1 txt3 amount added in the Proviso112 block is
        ' the only budget the 54F deduction loop later draws down. Without the reset, a remainder
        ' left by an earlier call would be added to it.
        Net54F = 0
        ' TempIncChrgble1 is only read in this method and never assigned. It keeps the Double
        ' default of 0, so the StclSetoff30Per loss figures and the InStcg30Per income built from
        ' it come out 0.
        Dim TempIncChrgble1 As Double
        ' TempIncExmpt112 receives the OLDCAP1 txt4 amount by assignment, not addition, so only
        ' one row counts. It is added into TotalLTCG, TempIncChrgble4 and the InLtcg10Per income.
        Dim TempIncExmpt112 As Double
        ' TempIncChrgUSTcg collects NCAP2 num1 and the dbn2 pass-through amount. Its sign decides
        ' whether it shows as income in InStcg15Per or as a StclSetoff15Per loss.
        Dim TempIncChrgUSTcg As Double
        ' TempIncChrgbleNatCG starts from LandCAP("S") and adds ret_cgain fig_2f, fig_643 and
        ' fig_3255. It drives InStcgAppRate and the StclSetoffAppRate loss.
        Dim TempIncChrgbleNatCG As Double
        ' TempIncChrgble4 is set once, as fig_3400 plus TempIncExmpt112, and becomes the capital
        ' gains head total written at the very end.
        Dim TempIncChrgble4 As Double
        ' TempIncChrgbleLtcg starts from LandCAP("L") and adds the slump-sale date1 value,
        ' Cap2014_3 num8, fig_2e and fig_3385. It feeds InLtcg20Per and the LtclSetOff20Per loss.
        Dim TempIncChrgbleLtcg As Double
        ' TempIncChrgbleLtcg111A adds ret_cgain fig_3e and the dbn4 pass-through amount. It feeds
        ' InLtcg10Per and the LtclSetOff10Per loss.
        Dim TempIncChrgbleLtcg111A As Double
        Dim rsG As New ADODB.Recordset
        ' dbn2 to dbn5 come from num2 to num5 of the PTIINC row and stay 0 when there is no such
        ' row. dbn3 is subtracted from the short-term other-asset amounts and dbn5 from the
        ' long-term ones.
        Dim dbn2 As Double
        Dim dbn3 As Double
        Dim dbn4 As Double
        Dim dbn5 As Double
        ' These hold the sums of num3 over the S_2015_DEEM and L_2015_DEEM rows. They are
        ' subtracted from the other-asset consideration, balance and gain, and added to the deemed
        ' totals.
        Dim totAmtDeuDeemedStcg As Double
        Dim totAmtDeuDeemedLtcg As Double
        ' A client-side cursor makes RecordCount return the real row count, which every
        ' "RecordCount > 0" test below relies on.
        rsG.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim udfgn2015 As Double
        ' These five accumulators collect the set-off amounts taken from the BCap2014_1, _3, _4
        ' and _5 rows. They are written as TotLossSetOff and subtracted in LossRemainSetOff.
        Dim StNonAppNewRes As Double
        Dim StAppNonSCGNewRes As Double
        Dim StSCGApp30 As Double
        Dim StSCGApp15 As Double
        Dim StSCGApp10 As Double
        ' Glcode is trimmed and any single quote in it is doubled before it is placed inside the
        ' SQL string literal; every query here repeats this pattern. Only the first PTIINC row is
        ' read.
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'PTIINC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            rsG.MoveFirst()
            ' Appending "" turns a Null field into an empty string, and Val of an empty string is
            ' 0, so missing values read as 0. Val also stops at the first character it cannot
            ' parse, so "1,500" reads as 1.
            udfgn2015 = Val(rsG.Fields("num1").Value & "")
            dbn2 = Val(rsG.Fields("num2").Value & "")
            dbn3 = Val(rsG.Fields("num3").Value & "")
            dbn4 = Val(rsG.Fields("num4").Value & "")
            dbn5 = Val(rsG.Fields("num5").Value & "")
        End If
        rsG.Close()

        Dim rsJ As New ADODB.Recordset
        rsJ.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' An aggregate without GROUP BY returns exactly one row even when no rows match.
        ' RecordCount is therefore 1, and a Null sum becomes 0 through Val.
        rsJ.Open("select sum(num3) as [TTT] from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsJ.RecordCount > 0 Then
            ' There is only one row, so MoveLast simply positions on it.
            rsJ.MoveLast()
            totAmtDeuDeemedLtcg = Val(rsJ.Fields("ttt").Value() & "")
        End If
        rsJ.Close()
        rsJ.Open("select sum(num3) as [TTT] from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsJ.RecordCount > 0 Then
            rsJ.MoveLast()
            totAmtDeuDeemedStcg = Val(rsJ.Fields("ttt").Value() & "")
        End If
        rsJ.Close()
        ' The ScheduleCG object opened here is closed by the method's last WriteJSON("},"). Every
        ' nested block below must balance its own braces for the output to stay well formed.
        _jsonWriter.WriteLine("""ScheduleCG"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""ShortTermCapGain"":") : WriteJSON("{")
        ' LandCAP("S") is called after ShortTermCapGain is opened, and its return value seeds the
        ' TempIncChrgbleNatCG total.
        TempIncChrgbleNatCG = TempIncChrgbleNatCG + LandCAP("S")
        ' Val of the first four characters of GlYear gives the year used in every version test. A
        ' GlYear starting "2022" gives 2022, which passes both the 2021 and the 2022 checks.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""SlumpSaleInStcg"":") : WriteJSON("{")
            ' In a single-line If, every statement joined by colons after Then belongs to the Then
            ' part. Both FMV11UAE keys are therefore written only from 2022.
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""FMV11UAEii"":0,") : _jsonWriter.WriteLine("""FMV11UAEiii"":0,")
            ' The short-term slump sale block always carries zeros and reads no data.
            _jsonWriter.WriteLine("""FullConsideration"":0,") : _jsonWriter.WriteLine("""NetWorthOfDivision"":0,") : _jsonWriter.WriteLine("""CapgainonAssets"":0") : WriteJSON("},")
        End If
        ' NCAP1 supplies the consideration and the three cost parts; NCAP2, opened only when NCAP1
        ' has a row, supplies the total deduction, balance, loss and gain. Only the first row of
        ' each is read, so EquityMFonSTT is an array with exactly one element.
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            rsJ.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            _jsonWriter.WriteLine("""EquityMFonSTT"":") : WriteJSON("[") : WriteJSON("{")
            _jsonWriter.WriteLine("""EquityMFonSTTDtls"":") : WriteJSON("{") : _jsonWriter.WriteLine("""DeductSec48"":") : WriteJSON("{")
            ' Reduction48iii is the first key of DeductSec48, so its trailing comma is always
            ' followed by AquisitCost.
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
            _jsonWriter.WriteLine("""AquisitCost"":" & Val(rsG.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine("""ImproveCost"":" & Val(rsG.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(rsG.Fields("num1").Value & "") & ",")
            ' TotalDedn is taken from NCAP2 txt1, not summed from the three cost lines above. As
            ' the last DeductSec48 key it has no trailing comma.
            _jsonWriter.WriteLine("""TotalDedn"":" & Val(rsJ.Fields("txt1").Value & ""))
            WriteJSON("},") : _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsG.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""BalanceCG"":" & Val(rsJ.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & Val(rsJ.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsJ.Fields("num1").Value & ""))
            ' Only the NCAP2 gain is added to TempIncChrgUSTcg; the other figures in this block
            ' are written without being totalled.
            TempIncChrgUSTcg = TempIncChrgUSTcg + Val(rsJ.Fields("num1").Value & "")
            WriteJSON("},") : _jsonWriter.WriteLine("""MFSectionCode"":""1A""") : WriteJSON("}") : WriteJSON("],")
            rsJ.Close()
        End If
        rsG.Close()
        ' '' FOR NRI Code Part Temp
        _jsonWriter.WriteLine("""NRITransacSec48Dtl"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""NRItaxSTTPaid"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTNotPaid"":0")
        WriteJSON("},")
        _jsonWriter.WriteLine("""NRISecur115AD"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":") : WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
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
        ' Read through RowFieldVal: without a ret_cgain row for the client the figures are 0.
        rsG.Open("select * from ret_cgain where code = '" + Replace(Trim(Glcode), "'", "''") + "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""SaleOnOtherAssets"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":") : WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
        _jsonWriter.WriteLine("""AquisitCost"":" & RowFieldVal(rsG, "fig_609") & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & RowFieldVal(rsG, "fig_610") & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & RowFieldVal(rsG, "fig_611") & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & RowFieldVal(rsG, "fig_biv"))
        WriteJSON("},")
        ' Only the first SHR_OTH row is used. Its txt1 and txt2 columns serve the short-term
        ' block, and its txt3 and txt4 columns serve SaleofAssetNA further down.
        rsJ.Open("select * from efile  where code  = '" + Replace(Trim(Glcode), "'", "''") + "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsJ.RecordCount > 0 Then
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rsJ.Fields("txt1").Value & "") & ",")
            ' The same txt1 value is written to all three of these keys.
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":" & Val(rsJ.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rsJ.Fields("txt1").Value & "") & ",")
            ' Arithmetic binds tighter than &, so the subtraction happens before concatenation: a
            ' txt2 of "5000" with dbn3 of 1200 writes 3800. In the Else branch this key is 0 and
            ' dbn3 is not subtracted.
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rsJ.Fields("txt2").Value & "") - dbn3 & ",")
        Else
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":0,")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":0,")
        End If
        rsJ.Close()
        ' FullConsideration, BalanceCG and CapgainonAssets each have the deemed short-term total
        ' and dbn3 taken off. For example, fig_607 of 100000 with totAmtDeuDeemedStcg of 10000 and
        ' dbn3 of 5000 writes 85000.
        _jsonWriter.WriteLine("""FullConsideration"":" & RowFieldVal(rsG, "fig_607") - totAmtDeuDeemedStcg - dbn3 & ",")
        _jsonWriter.WriteLine("""BalanceCG"":" & RowFieldVal(rsG, "fig_616") - totAmtDeuDeemedStcg - dbn3 & ",")
        _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & RowFieldVal(rsG, "fig_947") & ",")
        ' fig_643 is written here and also added into the CapgainonAssets figure and into
        ' TempIncChrgbleNatCG below.
        _jsonWriter.WriteLine("""DeemedSTCGDeprAsset"":" & RowFieldVal(rsG, "fig_643") & ",")
        ' ExemptionOrDednUs54 exists only from 2021 and always carries zero here.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":") : WriteJSON("{") : _jsonWriter.WriteLine("""ExemptionGrandTotal"":0") : WriteJSON("},")
        End If
        ' The written gain is fig_2f plus fig_643 less the deemed total and dbn3.
        ' TempIncChrgbleNatCG, however, receives fig_2f and fig_643 without those deductions.
        _jsonWriter.WriteLine("""CapgainonAssets"":" & RowFieldVal(rsG, "fig_2f") + RowFieldVal(rsG, "fig_643") - totAmtDeuDeemedStcg - dbn3 & "")
        WriteJSON("},")
        TempIncChrgbleNatCG = TempIncChrgbleNatCG + RowFieldVal(rsG, "fig_2f")
        ' The deemed total adds the ret_cgain figure to the S_2015_DEEM sum read at the start.
        _jsonWriter.WriteLine("""TotalAmtDeemedStcg"":" & RowFieldVal(rsG, "fig_3255") + totAmtDeuDeemedStcg & ",")
        ' PassThrIncNatureSTCG is the sum of the parts written next: dbn2 goes to 15Per, dbn3 goes
        ' to AppRate, and 30Per is fixed at 0.
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG"":" & dbn2 + dbn3 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG15Per"":" & dbn2 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG30Per"":0,")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCGAppRate"":" & dbn3 & ",")
        _jsonWriter.WriteLine("""TotalAmtNotTaxUsDTAAStcg"":0,")
        _jsonWriter.WriteLine("""TotalAmtTaxUsDTAAStcg"":0,")
        ' TotalSTCG is read directly from fig_3260 and is not recomputed from the amounts written
        ' above.
        _jsonWriter.WriteLine("""TotalSTCG"":" & RowFieldVal(rsG, "fig_3260")) : TempIncChrgbleNatCG = TempIncChrgbleNatCG + RowFieldVal(rsG, "fig_643") + RowFieldVal(rsG, "fig_3255")
        rsG.Close()
        ' Closes ShortTermCapGain; the recordset was closed first because nothing later in this
        ' block reads it.
        WriteJSON("},")

        _jsonWriter.WriteLine("""LongTermCapGain"":") : WriteJSON("{")
        ' As in the short-term part, LandCAP("L") runs inside LongTermCapGain and seeds
        ' TempIncChrgbleLtcg.
        TempIncChrgbleLtcg = TempIncChrgbleLtcg + LandCAP("L")
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            ' The long-term slump sale block is filled from the first CG_2014_B row when there is
            ' one, and written with zeros otherwise.
            rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsG.RecordCount > 0 Then
                _jsonWriter.WriteLine("""SlumpSaleInLtcg"":") : WriteJSON("{")
                ' Both FMV11UAE keys and FullConsideration all take the same txt17 value.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""FMV11UAEii"":" & Val(rsG.Fields("txt17").Value & "") & ",") : _jsonWriter.WriteLine("""FMV11UAEiii"":" & Val(rsG.Fields("txt17").Value & "") & ",")
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsG.Fields("txt17").Value & "") & ",")
                _jsonWriter.WriteLine("""NetWorthOfDivision"":" & Val(rsG.Fields("txt18").Value & "") & ",")
                _jsonWriter.WriteLine("""SlumpBalance"":" & Val(rsG.Fields("txt19").Value & "") & ",")
                _jsonWriter.WriteLine("""DeductionUnderSec54"":" & Val(rsG.Fields("txt20").Value & "") & ",")
                ' The date1 column is read through Val as the gain amount and is also added to
                ' TempIncChrgbleLtcg below.
                _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsG.Fields("date1").Value & "") & "")
                WriteJSON("},")
                TempIncChrgbleLtcg = TempIncChrgbleLtcg + Val(rsG.Fields("date1").Value & "")
            Else
                ' The single-line If rule still applies even though WriteJSON("{") comes first on
                ' this line: both FMV keys depend on the 2022 test.
                _jsonWriter.WriteLine("""SlumpSaleInLtcg"":") : WriteJSON("{") : If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""FMV11UAEii"":0,") : _jsonWriter.WriteLine("""FMV11UAEiii"":0,")
                _jsonWriter.WriteLine("""FullConsideration"":0,") : _jsonWriter.WriteLine("""NetWorthOfDivision"":0,") : _jsonWriter.WriteLine("""SlumpBalance"":0,") : _jsonWriter.WriteLine("""DeductionUnderSec54"":0,") : _jsonWriter.WriteLine("""CapgainonAssets"":0") : WriteJSON("},")
            End If
            rsG.Close()
        End If
        ' With no Cap2014_3 row the block is written with zeros.
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only num8 is added to TempIncChrgbleLtcg. This block ends with BalanceCG and carries no
        ' gain key.
        _jsonWriter.WriteLine("""SaleofBondsDebntr"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":") : WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
        _jsonWriter.WriteLine("""AquisitCost"":" & RowFieldVal(rsG, "num2") & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & RowFieldVal(rsG, "num3") & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & RowFieldVal(rsG, "num4") & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & RowFieldVal(rsG, "num5"))
        WriteJSON("},")
        _jsonWriter.WriteLine("""FullConsideration"":" & RowFieldVal(rsG, "num1") & ",") : _jsonWriter.WriteLine("""BalanceCG"":" & RowFieldVal(rsG, "num8"))
        TempIncChrgbleLtcg = TempIncChrgbleLtcg + RowFieldVal(rsG, "num8") : WriteJSON("},")
        rsG.Close()
        ' Only the first OLDCAP1 row is read. BalanceCG is txt1 minus txt2, so 500000 and 200000
        ' write 300000. txt3 raises Net54F, the ceiling on the 54F AmtDeducted figures later.
        rsJ.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'OLDCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsJ.RecordCount > 0 Then
            _jsonWriter.WriteLine("""Proviso112Applicable"":") : WriteJSON("[") : WriteJSON("{")
            _jsonWriter.WriteLine("""Proviso112Applicabledtls"":") : WriteJSON("{") : _jsonWriter.WriteLine("""DeductSec48"":") : WriteJSON("{")
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
            _jsonWriter.WriteLine("""AquisitCost"":" & Val(rsJ.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine("""ImproveCost"":0,")
            _jsonWriter.WriteLine("""ExpOnTrans"":0,")
            _jsonWriter.WriteLine("""TotalDedn"":" & Val(rsJ.Fields("txt2").Value & "") & "")
            WriteJSON("},")
            _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsJ.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""BalanceCG"":" & Val(rsJ.Fields("txt1").Value & "") - Val(rsJ.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine("""DeductionUs54F"":" & Val(rsJ.Fields("txt3").Value & "") & ",")
            Net54F = Net54F + Val(rsJ.Fields("txt3").Value & "")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsJ.Fields("txt4").Value & "") & "")
            ' Proviso112SectionCode is fixed at "22", and the array always has this single
            ' element.
            WriteJSON("},") : _jsonWriter.WriteLine("""Proviso112SectionCode"":""22""")
            TempIncExmpt112 = Val(rsJ.Fields("txt4").Value & "") : WriteJSON("}") : WriteJSON("],")
        End If
        rsJ.Close()
        rsG.Open("select * from ret_cgain where code = '" + Replace(Trim(Glcode), "'", "''") + "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The Fields are read directly only in the Else branch, where a ret_cgain row is known to
        ' exist. The fig_3e gain also goes into TempIncChrgbleLtcg111A.
        If rsG.RecordCount = 0 Then
            _jsonWriter.WriteLine("""SaleOfEquityShareUs112A"":") : WriteJSON("{")
            _jsonWriter.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
        Else
            _jsonWriter.WriteLine("""SaleOfEquityShareUs112A"":") : WriteJSON("{")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsG.Fields("fig_3e").Value & ""))
            TempIncChrgbleLtcg111A = TempIncChrgbleLtcg111A + Val(rsG.Fields("fig_3e").Value & "")
            WriteJSON("},")
        End If
        rsG.Close()
        ' The NRI long-term blocks are written with fixed zeros.
        _jsonWriter.WriteLine("""NRIProvisoSec48"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""BalanceCG"":0")
        WriteJSON("},")
        _jsonWriter.WriteLine("""NRISaleOfEquityShareUs112A"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")
        ' ret_cgain is reopened here and kept open until after TotalLTCG, because fig_3385,
        ' fig_3390 and fig_3400 are read after the UnutilizedCg loop.
        rsG.Open("select * from ret_cgain where code = '" + Replace(Trim(Glcode), "'", "''") + "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""SaleofAssetNA"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":") : WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
        _jsonWriter.WriteLine("""AquisitCost"":" & RowFieldVal(rsG, "fig_659") & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & RowFieldVal(rsG, "fig_660") & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & RowFieldVal(rsG, "fig_661") & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & RowFieldVal(rsG, "fig_2biv"))
        WriteJSON("},")
        ' This is the same SHR_OTH row as in the short-term part, but here txt3 and txt4 are used
        ' and dbn5 is subtracted.
        rsJ.Open("select * from efile  where code  = '" + Replace(Trim(Glcode), "'", "''") + "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsJ.RecordCount > 0 Then
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rsJ.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":" & Val(rsJ.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rsJ.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rsJ.Fields("txt4").Value & "") - dbn5 & ",")
        Else
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":0,")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":0,")
        End If
        rsJ.Close()
        ' This mirrors the short-term block, using totAmtDeuDeemedLtcg and dbn5: fig_657 of 200000
        ' with a deemed total of 20000 and dbn5 of 0 writes 180000.
        _jsonWriter.WriteLine("""FullConsideration"":" & RowFieldVal(rsG, "fig_657") - totAmtDeuDeemedLtcg - dbn5 & ",")
        _jsonWriter.WriteLine("""BalanceCG"":" & RowFieldVal(rsG, "fig_666") - totAmtDeuDeemedLtcg - dbn5 & ",")
        ' FillExDetJSON(5) is called between BalanceCG and CapgainonAssets, so anything it writes
        ' lands inside SaleofAssetNA between these two keys.
        FillExDetJSON(5)
        _jsonWriter.WriteLine("""CapgainonAssets"":" & RowFieldVal(rsG, "fig_2e") - totAmtDeuDeemedLtcg - dbn5)
        ' TempIncChrgbleLtcg receives fig_2e without the deemed total and dbn5 taken off.
        TempIncChrgbleLtcg = TempIncChrgbleLtcg + RowFieldVal(rsG, "fig_2e")
        WriteJSON("},")
        ' TempComm is empty before the first element and "," after it, so it separates the array
        ' elements: three rows write "{", ",{" and ",{".
        Dim TempComm As String = ""
        ' This first open only tests whether any rows exist. It is closed and the same query is
        ' reopened before the loop writes the rows in num1 order.
        rsJ.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsJ.RecordCount > 0 Then
            rsJ.Close()
            ' With rows, the flag is "Y" and UnutilizedCg follows; without rows, only the "N" flag
            ' is written.
            _jsonWriter.WriteLine("""UnutilizedLtcgFlag"":""Y"",")
            _jsonWriter.WriteLine("""UnutilizedCg"":") : WriteJSON("{")
            _jsonWriter.WriteLine("""UnutilizedCgPrvYrDtls"":") : WriteJSON("[")
            rsJ.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            rsJ.MoveFirst()
            While rsJ.EOF = False
                WriteJSON(TempComm & "{")
                _jsonWriter.WriteLine("""PrvYrInWhichAsstTrnsfrd"":""" & rsJ.Fields("txt1").Value & "" & """" & ",")
                _jsonWriter.WriteLine("""SectionClmd"":""" & rsJ.Fields("txt2").Value & "" & """" & ",")
                ' Only the first four characters of txt3 are written.
                _jsonWriter.WriteLine("""YrInWhichAssetAcq"":""" & Mid(rsJ.Fields("txt3").Value & "", 1, 4) & """" & ",")
                _jsonWriter.WriteLine("""AmtUtilized"":" & Val(rsJ.Fields("num2").Value & "") & ",")
                ' AmtUnutilized is num3, the same column that was summed into totAmtDeuDeemedLtcg
                ' at the start.
                _jsonWriter.WriteLine("""AmtUnutilized"":" & Val(rsJ.Fields("num3").Value & ""))
                WriteJSON("}") : rsJ.MoveNext()
                TempComm = ","
            End While
            WriteJSON("]") : WriteJSON("},")
        Else
            _jsonWriter.WriteLine("""UnutilizedLtcgFlag"":""N"",")
        End If
        rsJ.Close()
        ' AmtDeemedLtcg is written only when fig_3385 is positive. TotalAmtDeemedLtcg is always
        ' written and adds the L_2015_DEEM sum.
        If RowFieldVal(rsG, "fig_3385") > 0 Then _jsonWriter.WriteLine("""AmtDeemedLtcg"":" & RowFieldVal(rsG, "fig_3385") & ",")
        _jsonWriter.WriteLine("""TotalAmtDeemedLtcg"":" & RowFieldVal(rsG, "fig_3385") + totAmtDeuDeemedLtcg & ",")
        ' As on the short-term side, the total is the sum of its parts: dbn4 goes to Us112A and
        ' dbn5 goes to 20Per.
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG"":" & dbn4 + dbn5 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCGUs112A"":" & dbn4 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG20Per"":" & dbn5 & ",")
        _jsonWriter.WriteLine("""TotalAmtNotTaxUsDTAALtcg"":0,")
        _jsonWriter.WriteLine("""TotalAmtTaxUsDTAALtcg"":0,")
        ' These totals are updated after the LongTermCapGain figures are written but before the
        ' loss and income blocks read them. dbn2 joins TempIncChrgUSTcg here even though it was
        ' written in the short-term part.
        TempIncChrgbleLtcg111A = TempIncChrgbleLtcg111A + dbn4
        TempIncChrgUSTcg = TempIncChrgUSTcg + dbn2
        TempIncChrgbleLtcg = TempIncChrgbleLtcg + RowFieldVal(rsG, "fig_3385")
        ' TotalLTCG adds TempIncExmpt112 to fig_3390, and TempIncChrgble4 adds it to fig_3400.
        _jsonWriter.WriteLine("""TotalLTCG"":" & RowFieldVal(rsG, "fig_3390") + TempIncExmpt112)
        TempIncChrgble4 = RowFieldVal(rsG, "fig_3400") + TempIncExmpt112
        rsG.Close()
        WriteJSON("},")

        ' totDedclmDeductVal sums the AmtDeducted values from all four lists below and becomes
        ' TotDeductClaim; it is 0 when no list has rows.
        Dim totDedclmDeductVal As Double = 0
        _jsonWriter.WriteLine("""DeducClaimInfo"":") : WriteJSON("{")
        ' Cap2014_4 rows are split by txt1 into the 54, 54B, 54EC and 54F lists. A list with no
        ' rows is left out entirely rather than written as an empty array.
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'Cap2014_4' and txt1='54' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54"":") : WriteJSON("[")
            rsG.MoveFirst()
            ' The statement after the colon is the first statement of the loop body, so each row
            ' opens with "{".
            While rsG.EOF = False : WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsG.Fields("txt4").Value & "") & """" & ",")
                _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(rsG.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsG.Fields("num3").Value & "") & ",")
                ' DateofPurchase is always written before 2024, and from 2024 only when num2 > 0.
                ' The deposit keys are written only from 2024 when num3 > 0. Both take their date
                ' from txt2, so a 2024 row with num2 and num3 both positive carries that date
                ' under both keys.
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsG.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsG.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsG.Fields("txt5").Value & "" & """" & ",")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsG.Fields("txt6").Value & "" & """" & ",")
                End If
                ' AmtDeducted is the last key of the row, so it has no trailing comma.
                _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsG.Fields("num1").Value & "") & "")
                totDedclmDeductVal = totDedclmDeductVal + Val(rsG.Fields("num1").Value & "")
                ' Moving to the next row before choosing the closer lets the final row close with
                ' "}" and every earlier row with "},".
                rsG.MoveNext() : If rsG.EOF = True Then WriteJSON("}") Else WriteJSON("},")
            End While
            ' The trailing comma is needed because TotDeductClaim always follows the lists.
            WriteJSON("],")
        End If
        rsG.Close()
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'Cap2014_4' and txt1='54B' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54B"":") : WriteJSON("[")
            rsG.MoveFirst()
            While rsG.EOF = False : WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsG.Fields("txt4").Value & "") & """" & ",")
                ' The 54B list is written like the 54 list, except that CostofNewAgriLand replaces
                ' CostofNewResHouse.
                _jsonWriter.WriteLine("""CostofNewAgriLand"":" & Val(rsG.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsG.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsG.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsG.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsG.Fields("txt5").Value & "" & """" & ",")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsG.Fields("txt6").Value & "" & """" & ",")
                End If
                _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsG.Fields("num1").Value & "") & "")
                totDedclmDeductVal = totDedclmDeductVal + Val(rsG.Fields("num1").Value & "")
                rsG.MoveNext() : If rsG.EOF = True Then WriteJSON("}") Else WriteJSON("},")
            End While
            WriteJSON("],")
        End If
        rsG.Close()
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54EC"":") : WriteJSON("[")
            rsG.MoveFirst()
            While rsG.EOF = False : WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsG.Fields("txt4").Value & "") & """" & ",")
                ' The 54EC rows have no deposit or purchase date branches, and num3 is not read.
                _jsonWriter.WriteLine("""AmtInvested"":" & Val(rsG.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""DateofInvestment"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsG.Fields("num1").Value & "") & "")
                totDedclmDeductVal = totDedclmDeductVal + Val(rsG.Fields("num1").Value & "")
                rsG.MoveNext() : If rsG.EOF = True Then WriteJSON("}") Else WriteJSON("},")
            End While
            WriteJSON("],")
        End If
        rsG.Close()
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'Cap2014_4' and txt1='54F' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54F"":") : WriteJSON("[")
            rsG.MoveFirst()
            While rsG.EOF = False : WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsG.Fields("txt4").Value & "") & """" & ",")
                _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(rsG.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsG.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsG.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rsG.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsG.Fields("txt2").Value & "") & """" & ",")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsG.Fields("txt5").Value & "" & """" & ",")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsG.Fields("txt6").Value & "" & """" & ",")
                End If
                ' Net54F caps each 54F AmtDeducted. In a single-line If with Else, colon-joined
                ' statements belong to their branch, so the running total always adds the amount
                ' actually written. When Net54F equals num1, the Else branch writes that same
                ' value.
                If Net54F - (Val(rsG.Fields("num1").Value & "")) > 0 Then _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsG.Fields("num1").Value & "") & "") : totDedclmDeductVal = totDedclmDeductVal + Val(rsG.Fields("num1").Value & "") Else _jsonWriter.WriteLine("""AmtDeducted"":" & Net54F & "") : totDedclmDeductVal = totDedclmDeductVal + Net54F
                ' Net54F drops by each row's num1 and is floored at 0. With Net54F at 100000 and
                ' rows of 60000 and 70000, the rows write 60000 and then 40000. With no OLDCAP1
                ' row, Net54F is 0 and every row writes 0.
                Net54F = Net54F - (Val(rsG.Fields("num1").Value & "")) : If Net54F < 0 Then Net54F = 0
                rsG.MoveNext() : If rsG.EOF = True Then WriteJSON("}") Else WriteJSON("},")
            End While
            WriteJSON("],")
        End If
        rsG.Close()
        ' TotDeductClaim closes DeducClaimInfo, and CurrYrLosses opens next.
        _jsonWriter.WriteLine("""TotDeductClaim"":" & totDedclmDeductVal) : WriteJSON("},")
        _jsonWriter.WriteLine("""CurrYrLosses"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""InLossSetOff"":") : WriteJSON("{")
        ' Each InLossSetOff amount is a negative running total turned positive, or 0 when the
        ' total is not negative: a TempIncChrgbleNatCG of -30000 writes 30000.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & IIf(TempIncChrgUSTcg < 0, TempIncChrgUSTcg * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & IIf(TempIncChrgble1 < 0, TempIncChrgble1 * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & IIf(TempIncChrgbleNatCG < 0, TempIncChrgbleNatCG * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & IIf(TempIncChrgbleLtcg111A < 0, TempIncChrgbleLtcg111A * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & IIf(TempIncChrgbleLtcg < 0, TempIncChrgbleLtcg * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")

        ' The accumulators are cleared right before the BCap2014 blocks add into them.
        StNonAppNewRes = 0 : StAppNonSCGNewRes = 0 : StSCGApp15 = 0 : StSCGApp30 = 0 : StSCGApp10 = 0
        _jsonWriter.WriteLine("""InStcg15Per"":") : WriteJSON("{")
        ' Each income block writes only the positive part of its running total.
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(TempIncChrgUSTcg > 0, TempIncChrgUSTcg, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            ' BCap2014_1 num3 is the only set-off in InStcg15Per, and it is also counted in
            ' StAppNonSCGNewRes.
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsG.Fields("num3").Value & "") & ",") : StAppNonSCGNewRes = StAppNonSCGNewRes + Val(rsG.Fields("num3").Value & "")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            ' CurrYrCapGain is the income less the set-off: income of 50000 with num3 of 20000
            ' writes 30000. CFIG1 is assigned only when a BCap2014_1 row exists; otherwise it
            ' keeps its earlier value.
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgUSTcg > 0, TempIncChrgUSTcg, 0) - Val(rsG.Fields("num3").Value & "")) : CFIG1 = IIf(TempIncChrgUSTcg > 0, TempIncChrgUSTcg, 0) - Val(rsG.Fields("num3").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgUSTcg > 0, TempIncChrgUSTcg, 0))
        End If
        rsG.Close() : WriteJSON("},")

        _jsonWriter.WriteLine("""InStcg30Per"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(TempIncChrgble1 > 0, TempIncChrgble1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgble1 > 0, TempIncChrgble1, 0))
        ' Unlike CFIG1, CFIG3, CFIG4 and CFIG5, CFIG2 is assigned on every call.
        CFIG2 = IIf(TempIncChrgble1 > 0, TempIncChrgble1, 0)
        WriteJSON("},")
        _jsonWriter.WriteLine("""InStcgAppRate"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(TempIncChrgbleNatCG > 0, TempIncChrgbleNatCG, 0) & ",")
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            ' BCap2014_3 num1 is the only set-off in InStcgAppRate and is counted in StSCGApp15.
            ' CFIG3 is assigned only in this branch.
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsG.Fields("num1").Value & "") & ",") : StSCGApp15 = StSCGApp15 + Val(rsG.Fields("num1").Value & "")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgbleNatCG > 0, TempIncChrgbleNatCG, 0) - Val(rsG.Fields("num1").Value & "")) : CFIG3 = IIf(TempIncChrgbleNatCG > 0, TempIncChrgbleNatCG, 0) - Val(rsG.Fields("num1").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgbleNatCG > 0, TempIncChrgbleNatCG, 0))
        End If
        rsG.Close() : WriteJSON("},")
        _jsonWriter.WriteLine("""InStcgDTAARate"":") : WriteJSON("{")
        ' The DTAA income block is always zeros.
        _jsonWriter.WriteLine("""CurrYearIncome"":0,")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""InLtcg10Per"":") : WriteJSON("{")
        ' IIf is evaluated first, then +, then &, so the written income is the positive part of
        ' the 111A total plus TempIncExmpt112.
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(TempIncChrgbleLtcg111A > 0, TempIncChrgbleLtcg111A, 0) + TempIncExmpt112 & ",")
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsG.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & Val(rsG.Fields("num2").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsG.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":" & Val(rsG.Fields("num5").Value & "") & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            ' From BCap2014_4, num1 goes to StSCGApp15, num2 to StSCGApp30, num3 to
            ' StAppNonSCGNewRes and num5 to StNonAppNewRes.
            StSCGApp15 = StSCGApp15 + Val(rsG.Fields("num1").Value & "")
            StSCGApp30 = StSCGApp30 + Val(rsG.Fields("num2").Value & "")
            StAppNonSCGNewRes = StAppNonSCGNewRes + Val(rsG.Fields("num3").Value & "")
            StNonAppNewRes = StNonAppNewRes + Val(rsG.Fields("num5").Value & "")
            ' CurrYrCapGain subtracts num1, num2, num3 and num5 from the income including
            ' TempIncExmpt112, but CFIG4 leaves TempIncExmpt112 out. A 111A total of 80000,
            ' TempIncExmpt112 of 20000 and set-offs of 30000 give 70000 written and 50000 in
            ' CFIG4.
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(TempIncChrgbleLtcg111A > 0, TempIncChrgbleLtcg111A, 0) + TempIncExmpt112) - Val(rsG.Fields("num1").Value & "") - Val(rsG.Fields("num2").Value & "") - Val(rsG.Fields("num3").Value & "") - Val(rsG.Fields("num5").Value & ""))
            CFIG4 = IIf(TempIncChrgbleLtcg111A > 0, TempIncChrgbleLtcg111A, 0) - Val(rsG.Fields("num1").Value & "") - Val(rsG.Fields("num2").Value & "") - Val(rsG.Fields("num3").Value & "") - Val(rsG.Fields("num5").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & (IIf(TempIncChrgbleLtcg111A > 0, TempIncChrgbleLtcg111A, 0) + TempIncExmpt112))
        End If
        rsG.Close() : WriteJSON("},")
        _jsonWriter.WriteLine("""InLtcg20Per"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(TempIncChrgbleLtcg > 0, TempIncChrgbleLtcg, 0) & ",")
        rsG.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsG.RecordCount > 0 Then
            ' BCap2014_5 subtracts num4 where BCap2014_4 used num5, and num4 is the only source of
            ' StSCGApp10. CFIG5 is assigned only when a row exists.
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsG.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & Val(rsG.Fields("num2").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsG.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":" & Val(rsG.Fields("num4").Value & "") & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgbleLtcg > 0, TempIncChrgbleLtcg, 0) - Val(rsG.Fields("num1").Value & "") - Val(rsG.Fields("num2").Value & "") - Val(rsG.Fields("num3").Value & "") - Val(rsG.Fields("num4").Value & ""))
            CFIG5 = IIf(TempIncChrgbleLtcg > 0, TempIncChrgbleLtcg, 0) - Val(rsG.Fields("num1").Value & "") - Val(rsG.Fields("num2").Value & "") - Val(rsG.Fields("num3").Value & "") - Val(rsG.Fields("num4").Value & "")
            StSCGApp15 = StSCGApp15 + Val(rsG.Fields("num1").Value & "")
            StSCGApp30 = StSCGApp30 + Val(rsG.Fields("num2").Value & "")
            StAppNonSCGNewRes = StAppNonSCGNewRes + Val(rsG.Fields("num3").Value & "")
            StSCGApp10 = StSCGApp10 + Val(rsG.Fields("num4").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(TempIncChrgbleLtcg > 0, TempIncChrgbleLtcg, 0))
        End If
        rsG.Close() : WriteJSON("},")
        _jsonWriter.WriteLine("""InLtcgDTAARate"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":0,")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""TotLossSetOff"":") : WriteJSON("{")
        ' TotLossSetOff writes the accumulators. StSCGApp15 is BCap2014_3 num1 plus the num1 of _4
        ' and _5; StSCGApp30 is num2 of _4 and _5; StAppNonSCGNewRes is num3 of _1, _4 and _5.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & StSCGApp15 & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & StSCGApp30 & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & StAppNonSCGNewRes & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & StSCGApp10 & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & StNonAppNewRes & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LossRemainSetOff"":") : WriteJSON("{")
        ' LossRemainSetOff is the positive loss less what was set off against it: a
        ' TempIncChrgbleNatCG of -80000 with StAppNonSCGNewRes of 30000 writes 50000. It is 0 when
        ' the total is not negative.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & IIf(TempIncChrgUSTcg < 0, TempIncChrgUSTcg * -1 - StSCGApp15, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & IIf(TempIncChrgble1 < 0, TempIncChrgble1 * -1 - StSCGApp30, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & IIf(TempIncChrgbleNatCG < 0, TempIncChrgbleNatCG * -1 - StAppNonSCGNewRes, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & IIf(TempIncChrgbleLtcg111A < 0, TempIncChrgbleLtcg111A * -1 - StSCGApp10, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & IIf(TempIncChrgbleLtcg < 0, TempIncChrgbleLtcg * -1 - StNonAppNewRes, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("}")
        ' The first brace closes LossRemainSetOff and the second closes CurrYrLosses.
        WriteJSON("},")
        ' ret_cgain is opened a third time to supply the AccruOrRecOfCG period amounts, and it
        ' stays open until that object is closed.
        rsG.Open("select * from ret_cgain where code = '" + Replace(Trim(Glcode), "'", "''") + "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""AccruOrRecOfCG"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""ShortTermUnder15Per"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        ' Only the first period is floored at 0. The other periods are written as their value (0 for
        ' a Null field or when there is no row).
        _jsonWriter.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rsG, "Fig_s1_5") > 0, RowFieldVal(rsG, "Fig_s1_5"), 0) & ",")
        ' The other four periods come from Fig_s1_1 to Fig_s1_4, in order.
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsG, "Fig_s1_1") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsG, "Fig_s1_2") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsG, "Fig_s1_3") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsG, "Fig_s1_4"))
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""ShortTermUnder30Per"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        ' The 30Per periods are always zeros.
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")

        WriteJSON("},")
        _jsonWriter.WriteLine("""ShortTermUnderAppRate"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        ' ShortTermUnderAppRate uses Fig_s1_c for the floored first period and Fig_s1 to Fig_s4
        ' for the rest.
        _jsonWriter.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rsG, "Fig_s1_c") > 0, RowFieldVal(rsG, "Fig_s1_c"), 0) & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsG, "Fig_s1") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsG, "Fig_s2") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsG, "Fig_s3") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsG, "Fig_s4"))
        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""ShortTermUnderDTAARate"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermUnder10Per"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        ' LongTermUnder10Per uses Fig_l1_5 for the floored first period and Fig_l1_1 to Fig_l1_4
        ' for the rest.
        _jsonWriter.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rsG, "Fig_l1_5") > 0, RowFieldVal(rsG, "Fig_l1_5"), 0) & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsG, "Fig_l1_1") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsG, "Fig_l1_2") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsG, "Fig_l1_3") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsG, "Fig_l1_4"))
        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermUnder20Per"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        ' LongTermUnder20Per uses Fig_l1_c for the floored first period and Fig_l1 to Fig_l4 for
        ' the rest.
        _jsonWriter.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rsG, "Fig_l1_c") > 0, RowFieldVal(rsG, "Fig_l1_c"), 0) & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsG, "Fig_l1") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsG, "Fig_l2") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsG, "Fig_l3") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsG, "Fig_l4"))
        WriteJSON("}")
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermUnderDTAARate"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        ' LongTermUnderDTAARate closes without a trailing comma, so the 2023 block carries its own
        ' leading comma. Before 2023, this is the last member of AccruOrRecOfCG.
        WriteJSON("}")
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            _jsonWriter.WriteLine(",""VDATrnsfGainsUnder30Per"":") : WriteJSON("{")
            _jsonWriter.WriteLine("""DateRange"":") : WriteJSON("{")
            _jsonWriter.WriteLine("""Upto15Of6"":0,")
            _jsonWriter.WriteLine("""Upto15Of9"":0,")
            _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
            _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
            ' GLVDAC fills only the last period; the earlier periods are always 0.
            _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & GLVDAC & "")
            WriteJSON("}")
            WriteJSON("}")
        End If

        ' Closes AccruOrRecOfCG. The recordset is closed after it, although nothing after the
        ' LongTermUnder20Per figures reads it.
        WriteJSON("},")
        rsG.Close()
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            ' From 2023, SumOfCGIncm is floored at 0 and the head total is TempIncChrgble4 plus
            ' GLVDAC, also floored at 0: -20000 and 50000 write 0 and 30000. Before 2023,
            ' TempIncChrgble4 is written unfloored and GLVDAC is not used.
            _jsonWriter.WriteLine("""SumOfCGIncm"":" & IIf(TempIncChrgble4 > 0, TempIncChrgble4, 0) & ",")
            _jsonWriter.WriteLine("""IncmFromVDATrnsf"":" & GLVDAC & ",")
            _jsonWriter.WriteLine("""IncChargeableHeadCapGain"":" & IIf(TempIncChrgble4 + GLVDAC > 0, TempIncChrgble4 + GLVDAC, 0) & "")
        Else
            _jsonWriter.WriteLine("""IncChargeableHeadCapGain"":" & TempIncChrgble4 & "")
        End If
        ' Closes ScheduleCG with a trailing comma, so it cannot be the last member of its
        ' enclosing object.
        WriteJSON("},")
    End Sub
End Class

' Writes the ScheduleCGFor23 object of a JSON return for the client in Glcode, taking figures from
' efile rows chosen by a type tag and from the client's ret_cgain row over Connection2. Keys and
' values go out through Jsw.WriteLine and braces and brackets through WriteJSON, so the code
' places every separating comma itself. The last member of each object never ends in a comma.
' While the gain sections are written, each gain is added into the rate buckets STCG15, STCG20,
' StcgAppRate, LTCG10, LTCG12_5 and LTCG20, and 54F amounts are added into Net54F; the later
' deduction, loss set-off and total sections read those running values, so the sections must stay
' in this order. Two Recordset objects are reused throughout, and each must be closed before it is
' opened again.
Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Emits the schedule as one "ScheduleCGFor23" member that ends in "},", so the caller must
    ''' already have opened the enclosing object and must write at least one more member after it.
    ''' The first four characters of Glyear, read through Val, switch some keys on or off by year. A
    ''' Glyear that does not start with digits reads as 0 and takes the paths for the oldest years.
    ''' </summary>
    Private Sub SchCGJSON25()
        Dim STCG15 As Double = 0
        Dim STCG20 As Double = 0
        Dim STCG30 As Double = 0
        Dim StcgAppRate As Double = 0
        Dim StcgDTAARate As Double = 0
        Dim LTCG10 As Double = 0
        Dim LTCG12_5 As Double = 0
        Dim LTCG20 As Double = 0
        Dim LTCGDTAAARate As Double = 0
        ' Net54F is not declared in this method, so it is reset on every call. It collects the 54F
        ' amounts from the bonds block, the Proviso112 block, the 112A block and ret_cgain fig_2d,
        ' and it then caps the DeducClaimDtlsUs54F amounts further down.
        Net54F = 0
        Dim Proviso112Amt As Double = 0
        Dim SumOfCGIncm As Double = 0
        Dim DeemedLtcg As Double = 0
        Dim ProThrStcgUs115AD As Double = 0
        Dim TotCapGainSTT As Double = 0
        Dim LtcgChk As Double = 0
        Dim NetStcgGain As Double = 0
        Dim LtcgAppRate As Double = 0
        Dim NetLtcgGain As Double = 0

        ' A client-side cursor is used so that RecordCount holds the real row count. Every "If
        ' RecordCount > 0" test below depends on that, because a server-side forward-only cursor
        ' can report -1.
        Dim Dbstcgltcg As New Recordset
        Dbstcgltcg.CursorLocation = CursorLocationEnum.adUseClient

        Dim Tmp_TA11_1 As Double = 0
        Dim Tmp_TA11_2 As Double = 0
        Dim Tmp_TA11_3 As Double = 0
        Dim Tmp_TA11_4 As Double = 0
        Dim Tmp_TA11_5 As Double = 0
        Dim Tmp_TA11_6 As Double = 0
        Dim Tmp_TA11_7 As Double = 0
        Dim Tmp_TA11_8 As Double = 0
        ' Only the first PTIINC row is read, and its num1 to num8 are loaded into Tmp_TA11_1 to
        ' Tmp_TA11_8. The short-term pass-through keys use parts 2, 3 and 6, and the long-term
        ' ones use parts 4, 5, 7 and 8. Without a row, every part stays 0.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If Dbstcgltcg.RecordCount > 0 Then
            Dbstcgltcg.MoveFirst()
            Tmp_TA11_1 = Val(Dbstcgltcg("num1").Value & "")
            Tmp_TA11_2 = Val(Dbstcgltcg("num2").Value & "")
            Tmp_TA11_3 = Val(Dbstcgltcg("num3").Value & "")
            Tmp_TA11_4 = Val(Dbstcgltcg("num4").Value & "")
            Tmp_TA11_5 = Val(Dbstcgltcg("num5").Value & "")
            Tmp_TA11_6 = Val(Dbstcgltcg("num6").Value & "")
            Tmp_TA11_7 = Val(Dbstcgltcg("num7").Value & "")
            Tmp_TA11_8 = Val(Dbstcgltcg("num8").Value & "")
        End If
        Dbstcgltcg.Close()

        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient

        ' An aggregate query always returns one row, so RecordCount is 1 even when no L_2015_DEEM
        ' rows exist. The sum is then Null, and Null & "" passed to Val gives 0. DeemedLtcg is
        ' later added into TotalAmtDeemedLtcg and into the DEEMEDLTCGBE split.
        rs.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveLast()
            DeemedLtcg = Val(rs("ttt").Value & "")
        End If
        rs.Close()

        ' ProThrStcgUs115AD is taken off the ret_cgain other-asset figures in SaleOnOtherAssets
        ' and added back into TotalAmtDeemedStcg, so the amount is counted in the deemed total and
        ' not in the other-asset gain.
        rs.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveLast()
            ProThrStcgUs115AD = Val(rs("ttt").Value & "")
        End If
        rs.Close()

        ' Opens ScheduleCGFor23 and, inside it, ShortTermCapGainFor23. The matching closing braces
        ' are the WriteJSON("},") right after TotalSTCG and the last line of the method.
        Jsw.WriteLine("""ScheduleCGFor23"":")
        WriteJSON("{")
        'ShortTermCapitalGains
        Jsw.WriteLine("""ShortTermCapGainFor23"":")
        WriteJSON("{")
        ' The LandCAP("S") result seeds both StcgAppRate and NetStcgGain. The other-asset gain and
        ' the pass-through amount are then added on top of it.
        StcgAppRate = LandCAP("S")
        NetStcgGain = NetStcgGain + StcgAppRate
        ' The EquityMFonSTT array is written only when an NCAP1 row exists; without one the key is
        ' left out and TotCapGainSTT stays 0 here. Dbstcgltcg stays open through the two inner rs
        ' queries and is closed after the End If in both cases.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""EquityMFonSTT"":")
            WriteJSON("[")
            WriteJSON("{")

            ' Only the first STCG25_B_1 row is used. Its gain goes into STCG15 and also into
            ' TotCapGainSTT for TotalCapGainonassets. Without a row the block is still written
            ' with zeros, so the array object always has both detail members.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'STCG25_B_1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                Jsw.WriteLine("""EquityMFonSTTDtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(rs("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":0,")
                Jsw.WriteLine("""ExpOnTrans"":0,")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs("txt1").Value & ""))
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":" & Val(rs("txt2").Value & "") & ",")
                ' Arithmetic binds tighter than & in Visual Basic, so the difference is computed
                ' before it is joined to the key. With txt2 = 500000 and txt1 = 300000, BalanceCG
                ' is 200000; adding txt3 = 10000 makes CapgainonAssets 210000, and that same
                ' 210000 goes into STCG15.
                Jsw.WriteLine("""BalanceCG"":" & Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") & ",")
                Jsw.WriteLine("""LossSec94of7Or94of8"":" & Val(rs("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") + Val(rs("txt3").Value & "") & "")
                STCG15 = STCG15 + Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") + Val(rs("txt3").Value & "")
                TotCapGainSTT = TotCapGainSTT + Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") + Val(rs("txt3").Value & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""EquityMFonSTTDtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & 0 & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & 0)
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":" & 0 & ",")
                Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
                Jsw.WriteLine("""LossSec94of7Or94of8"":" & 0 & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & 0 & "")
                WriteJSON("},")
            End If
            rs.Close()

            ' STCG25_A_1 is handled the same way as STCG25_B_1 above but is written as
            ' EquityMFonSTTDtls, and its gain goes into STCG20 instead of STCG15.
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'STCG25_A_1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                Jsw.WriteLine("""EquityMFonSTTDtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(rs("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(rs("txt1").Value & ""))
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":" & Val(rs("txt2").Value & "") & ",")
                Jsw.WriteLine("""BalanceCG"":" & Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") & ",")
                Jsw.WriteLine("""LossSec94of7Or94of8"":" & Val(rs("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") + Val(rs("txt3").Value & "") & "")
                STCG20 = STCG20 + Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") + Val(rs("txt3").Value & "")
                TotCapGainSTT = TotCapGainSTT + Val(rs("txt2").Value & "") - Val(rs("txt1").Value & "") + Val(rs("txt3").Value & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""EquityMFonSTTDtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & 0 & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & 0)
                WriteJSON("},")
                Jsw.WriteLine("""FullConsideration"":" & 0 & ",")
                Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
                Jsw.WriteLine("""LossSec94of7Or94of8"":" & 0 & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & 0 & "")
                WriteJSON("},")
            End If
            rs.Close()

            ' TotalCapGainonassets is the sum of the two CapgainonAssets values written above.
            ' MFSectionCode is always "1A" and, as the last member, carries no comma.
            Jsw.WriteLine("""TotalCapGainonassets"":" & TotCapGainSTT & ",")
            Jsw.WriteLine("""MFSectionCode"":""1A""")
            WriteJSON("}")
            WriteJSON("],")
        End If
        Dbstcgltcg.Close()
        ' The NRI blocks are written with fixed zeros so that their keys are always present; no
        ' data is read for them.
        Jsw.WriteLine("""NRITransacSec48Dtl"":")
        WriteJSON("{")
        Jsw.WriteLine("""NRItaxSTTPaid"":" & 0 & ",")
        Jsw.WriteLine("""NRItaxSTTPaidTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""NRItaxSTTPaidTransferAE"":" & 0 & ",")
        Jsw.WriteLine("""NRItaxSTTNotPaid"":" & 0 & "")
        WriteJSON("},")

        Jsw.WriteLine("""NRISecur115AD"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & 0 & ",")
        Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
        Jsw.WriteLine("""TotalDedn"":" & 0)
        WriteJSON("},")
        Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & 0 & ",")
        Jsw.WriteLine("""FairMrktValueUnqshr"":" & 0 & ",")
        Jsw.WriteLine("""FullValueConsdSec50CA"":" & 0 & ",")
        Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & 0 & ",")
        Jsw.WriteLine("""FullConsideration"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
        Jsw.WriteLine("""LossSec94of7Or94of8"":" & 0 & ",")
        Jsw.WriteLine("""CapgainonAssets"":" & 0 & "")
        WriteJSON("},")

        ' The ret_cgain row is read through RowFieldVal because the client may have none, in which
        ' case every figure reads as 0. This recordset stays open until TotalSTCG has been
        ' written.
        Dbstcgltcg.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""SaleOnOtherAssets"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(Dbstcgltcg, "fig_609") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(Dbstcgltcg, "fig_610") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(Dbstcgltcg, "fig_611") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(Dbstcgltcg, "fig_biv"))
        WriteJSON("},")

        ' With an SHR_OTH row, txt1 fills the first three keys, and FullValueConsdOthUnqshr is
        ' txt2 less Tmp_TA11_3. That is the same pass-through amount taken off FullConsideration,
        ' BalanceCG and CapgainonAssets below.
        rs.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs("txt2").Value & "") - Tmp_TA11_3 & ",")
        Else
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & 0 & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & 0 & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & 0 & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & 0 & ",")
        End If
        rs.Close()

        ' FullConsideration, BalanceCG and CapgainonAssets each drop ProThrStcgUs115AD and
        ' Tmp_TA11_3. For example, fig_2f = 100000 with ProThrStcgUs115AD = 20000 and Tmp_TA11_3 =
        ' 5000 gives CapgainonAssets of 75000.
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(Dbstcgltcg, "fig_607") - ProThrStcgUs115AD - Tmp_TA11_3 & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(Dbstcgltcg, "fig_616") - ProThrStcgUs115AD - Tmp_TA11_3 & ",")
        Jsw.WriteLine("""LossSec94of7Or94of8"":" & RowFieldVal(Dbstcgltcg, "fig_947") & ",")
        Jsw.WriteLine("""CapgainonAssets"":" & RowFieldVal(Dbstcgltcg, "fig_2f") - ProThrStcgUs115AD - Tmp_TA11_3 & "")
        WriteJSON("},")
        ' StcgAppRate takes the reduced gain here and gets Tmp_TA11_3 back a few lines later, so
        ' in the example above it grows by 75000 + 5000 = 80000. NetStcgGain takes fig_2f in full.
        StcgAppRate = StcgAppRate + RowFieldVal(Dbstcgltcg, "fig_2f") - ProThrStcgUs115AD - Tmp_TA11_3
        NetStcgGain = NetStcgGain + RowFieldVal(Dbstcgltcg, "fig_2f")
        ' TotalAmtDeemedStcg adds ProThrStcgUs115AD onto fig_3255, so the amount taken off the
        ' other-asset figures reappears in the deemed total.
        Jsw.WriteLine("""TotalAmtDeemedStcg"":" & RowFieldVal(Dbstcgltcg, "fig_3255") + ProThrStcgUs115AD & ",")
        ' PassThrIncNatureSTCG is the sum of the 15%, 20% and applicable-rate parts written after
        ' it (Tmp_TA11_2, Tmp_TA11_6 and Tmp_TA11_3). The 30% part is always 0.
        Jsw.WriteLine("""PassThrIncNatureSTCG"":" & Tmp_TA11_2 + Tmp_TA11_6 + Tmp_TA11_3 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG15Per"":" & Tmp_TA11_2 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG20Per"":" & Tmp_TA11_6 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG30Per"":" & 0 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCGAppRate"":" & Tmp_TA11_3 & ",")
        ' Each pass-through part is added to the bucket of the same rate, so the CurrYrLosses
        ' section counts it as current-year income.
        STCG15 = STCG15 + Tmp_TA11_2
        STCG20 = STCG20 + Tmp_TA11_6
        StcgAppRate = StcgAppRate + Tmp_TA11_3
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAAStcg"":" & 0 & ",")
        Jsw.WriteLine("""TotalAmtTaxUsDTAAStcg"":" & 0 & ",")
        ' TotalSTCG comes straight from ret_cgain fig_3260 and is not rebuilt from the parts
        ' written above, so changing those parts does not change it. It is the last member of
        ' ShortTermCapGainFor23 and carries no comma.
        Jsw.WriteLine("""TotalSTCG"":" & RowFieldVal(Dbstcgltcg, "fig_3260") & "")
        NetStcgGain = NetStcgGain + RowFieldVal(Dbstcgltcg, "fig_3255")
        Dbstcgltcg.Close()
        WriteJSON("},")

        '-----------------------       LTCG      -----------------------------------
        Jsw.WriteLine("""LongTermCapGain23"":")
        WriteJSON("{")
        ' NetLtcgGain starts from the LandCAP25("L") result. VAR_LTCG_BE and VAR_LTCG_AF are read
        ' right after that call and go into LTCG20 and LTCG12_5.
        NetLtcgGain = NetLtcgGain + LandCAP25("L")
        LTCG20 = LTCG20 + VAR_LTCG_BE
        LTCG12_5 = LTCG12_5 + VAR_LTCG_AF

        ' Without a Cap2014_3 row RowFieldVal writes the block with zeros, as in SchCGJSON. Its
        ' num7 counts toward the 54F cap, and its whole gain (num8) goes to the 20% bucket.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' The bonds block writes stored values without recomputing them. num1 is
        ' FullConsideration, num2 to num5 are the DeductSec48 members, and num6 is BalanceCG.
        Jsw.WriteLine("""SaleofBondsDebntr"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(Dbstcgltcg, "num2") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(Dbstcgltcg, "num3") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(Dbstcgltcg, "num4") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(Dbstcgltcg, "num5"))
        WriteJSON("},")
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(Dbstcgltcg, "num1") & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(Dbstcgltcg, "num6") & ",")
        Jsw.WriteLine("""DeductionUs54F"":" & RowFieldVal(Dbstcgltcg, "num7") & ",")
        Net54F = Net54F + RowFieldVal(Dbstcgltcg, "num7")
        Jsw.WriteLine("""CapgainonAssets"":" & RowFieldVal(Dbstcgltcg, "num8") & "")
        LTCG20 = LTCG20 + RowFieldVal(Dbstcgltcg, "num8")
        NetLtcgGain = NetLtcgGain + RowFieldVal(Dbstcgltcg, "num8")
        WriteJSON("},")
        Dbstcgltcg.Close()

        ' rs holds the OLDCAP1 row open for the whole Proviso112Applicable array, because its txt3
        ' and txt4 are read only after both inner LTCG25 queries; for that reason the inner
        ' queries use Dbstcgltcg. Without an OLDCAP1 row the array is left out and Proviso112Amt
        ' stays 0.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""Proviso112Applicable"":")
            WriteJSON("[")
            WriteJSON("{")

            ' Only the first LTCG25_B_1 row is used. Without one the object is still written with
            ' zeros, so the array object always carries both detail members.
            Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_B_1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Dbstcgltcg.RecordCount > 0 Then
                Dbstcgltcg.MoveFirst()
                Jsw.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":" & Val(Dbstcgltcg("txt2").Value & "") & ",")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""AquisitCostIndexed"":" & Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ImproveCostIndexed"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""TotalDednForExcess"":" & Val(Dbstcgltcg("txt1").Value & "") & "")
                WriteJSON("},")
                ' The indexed and ForExcess keys repeat the plain values: the indexed cost equals
                ' txt1, and BalanceCGForExcess equals BalanceCG. The gain is txt2 less txt1 less
                ' the DeductionUs54F amount in txt3, and it goes into LTCG10.
                Jsw.WriteLine("""BalanceCG"":" & Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""BalanceCGForExcess"":" & Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""DeductionUs54F"":" & Val(Dbstcgltcg("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "") & ",")
                LTCG10 = LTCG10 + Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "")
                Jsw.WriteLine("""CapgainonAssetsForExcess"":" & Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "") & ",")
                ' Both tax keys apply a percentage to the same gain and round to a whole number
                ' through the "###0" format. A gain of 123456 gives Tax_S1121_20 of 24691 and
                ' Tax_S1121P_10 of 12346. ExcessTax is always 0.
                Jsw.WriteLine("""Tax_S1121_20"":" & Format(((Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "")) * 20 / 100), "###0") & ",")
                Jsw.WriteLine("""Tax_S1121P_10"":" & Format(((Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "")) * 10 / 100), "###0") & ",")
                Jsw.WriteLine("""ExcessTax"":" & 0 & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":" & 0 & ",")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & 0 & ",")
                Jsw.WriteLine("""AquisitCostIndexed"":" & 0 & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ImproveCostIndexed"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDednForExcess"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & 0)
                WriteJSON("},")
                Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
                Jsw.WriteLine("""BalanceCGForExcess"":" & 0 & ",")
                Jsw.WriteLine("""DeductionUs54F"":" & 0 & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & 0 & ",")
                Jsw.WriteLine("""CapgainonAssetsForExcess"":" & 0 & ",")
                Jsw.WriteLine("""Tax_S1121_20"":" & 0 & ",")
                Jsw.WriteLine("""Tax_S1121P_10"":" & 0 & ",")
                Jsw.WriteLine("""ExcessTax"":" & 0 & "")
                WriteJSON("},")
            End If
            Dbstcgltcg.Close()

            ' The LTCG25_A_1 row is written the same way but without the indexed and ForExcess
            ' keys, and its gain goes into LTCG12_5 instead of LTCG10.
            Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_A_1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Dbstcgltcg.RecordCount > 0 Then
                Jsw.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":" & Val(Dbstcgltcg("txt2").Value & "") & ",")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & Val(Dbstcgltcg("txt1").Value & "") & "")
                WriteJSON("},")
                Jsw.WriteLine("""BalanceCG"":" & Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") & ",")
                Jsw.WriteLine("""DeductionUs54F"":" & Val(Dbstcgltcg("txt3").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "") & "")
                LTCG12_5 = LTCG12_5 + Val(Dbstcgltcg("txt2").Value & "") - Val(Dbstcgltcg("txt1").Value & "") - Val(Dbstcgltcg("txt3").Value & "")
                WriteJSON("},")
            Else
                Jsw.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                Jsw.WriteLine("""FullConsideration"":" & 0 & ",")
                Jsw.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                Jsw.WriteLine("""AquisitCost"":" & 0 & ",")
                Jsw.WriteLine("""ImproveCost"":" & 0 & ",")
                Jsw.WriteLine("""ExpOnTrans"":" & 0 & ",")
                Jsw.WriteLine("""TotalDedn"":" & 0)
                WriteJSON("},")
                Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
                Jsw.WriteLine("""DeductionUs54F"":" & 0 & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & 0 & "")
                WriteJSON("},")
            End If

            Dbstcgltcg.Close()

            ' OLDCAP1 txt3 is added to Net54F. txt4 becomes both the array's own CapgainonAssets
            ' and Proviso112Amt, which is later added into TotalLTCG and SumOfCGIncm.
            Net54F = Net54F + Val(rs("txt3").Value & "")
            Jsw.WriteLine("""Proviso112SectionCode"":""22"",")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs("txt4").Value & "") & "")
            Proviso112Amt = Val(rs("txt4").Value & "")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rs.Close()
        ' With no ret_cgain row, the 112A block holds only three zero members. With a row it gains
        ' six more split members, so the shape of the block depends on that row.
        Dbstcgltcg.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount = 0 Then
            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
            Jsw.WriteLine("""DeductionUs54F"":" & 0 & ",")
            Jsw.WriteLine("""CapgainonAssets"":" & 0 & "")
            WriteJSON("},")
        Else
            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            ' The fields are read directly because this branch runs only when the row exists.
            ' fig_3d is added to Net54F, and fig_3e is added to LtcgAppRate.
            Jsw.WriteLine("""BalanceCG"":" & Val(Dbstcgltcg("fig_3365").Value & "") & ",")
            Jsw.WriteLine("""DeductionUs54F"":" & Val(Dbstcgltcg("fig_3d").Value & "") & ",")
            Net54F = Net54F + Val(Dbstcgltcg("fig_3d").Value & "")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(Dbstcgltcg("fig_3e").Value & "") & "")
            Dim TransNew112A_BE As Double = 0
            Dim TransNew112A_AE As Double = 0
            Dim BalCG112A_BE As Double = 0
            Dim BalCG112A_AE As Double = 0

            ' All New112A rows are summed and split on txt15. A row whose TXT15 is exactly "BE"
            ' adds to the BE totals, and any other value, blank included, adds to the AE totals.
            ' txt14 feeds BalanceCGTransferBE and BalanceCGTransferAE, and txt16 feeds
            ' DeductionUs54FBE and DeductionUs54FAE.
            rs.Open("select * from efile where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'New112A'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While rs.EOF = False
                    If rs("TXT15").Value & "" = "BE" Then
                        TransNew112A_BE = TransNew112A_BE + Val(rs("txt14").Value & "")
                        BalCG112A_BE = BalCG112A_BE + Val(rs("txt16").Value & "")
                    Else
                        TransNew112A_AE = TransNew112A_AE + Val(rs("txt14").Value & "")
                        BalCG112A_AE = BalCG112A_AE + Val(rs("txt16").Value & "")
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
            ' The leading comma is needed because CapgainonAssets above was written without one.
            ' With BE rows totalling txt14 = 200000 and txt16 = 50000, CapgainonAssetsTransferBE
            ' is 150000, and that same amount goes into LTCG10 below.
            Jsw.WriteLine(",""BalanceCGTransferBE"":" & TransNew112A_BE & ",")
            Jsw.WriteLine("""BalanceCGTransferAE"":" & TransNew112A_AE & ",")
            Jsw.WriteLine("""DeductionUs54FBE"":" & BalCG112A_BE & ",")
            Jsw.WriteLine("""DeductionUs54FAE"":" & BalCG112A_AE & ",")
            Jsw.WriteLine("""CapgainonAssetsTransferBE"":" & TransNew112A_BE - BalCG112A_BE & ",")
            Jsw.WriteLine("""CapgainonAssetsTransferAE"":" & TransNew112A_AE - BalCG112A_AE & "")
            ' The BE difference goes to LTCG10 and the AE difference to LTCG12_5, matching the two
            ' CapgainonAssetsTransfer values just written.
            LTCG10 = LTCG10 + TransNew112A_BE - BalCG112A_BE
            LTCG12_5 = LTCG12_5 + TransNew112A_AE - BalCG112A_AE
            LtcgAppRate = LtcgAppRate + Val(Dbstcgltcg("fig_3e").Value & "")
            WriteJSON("},")
        End If
        Dbstcgltcg.Close()

        ' NRIProvisoSec48, NRISaleOfEquityShareUs112A and NRISaleofForeignAsset are fixed zero
        ' blocks that are written only so their keys are present.
        Jsw.WriteLine("""NRIProvisoSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""LTCGWithoutBenefit"":" & 0 & ",")
        Jsw.WriteLine("""LTCGWithoutBenefitTransferBEListDb"":" & 0 & ",")
        Jsw.WriteLine("""LTCGWithoutBenefitTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""LTCGWithoutBenefitTransferAE"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54F"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54FTransferBEListDb"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54FTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54FTransferAE"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCGTransferBEListDb"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCGTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCGTransferAE"":" & 0 & "")
        WriteJSON("},")

        'NRIProvisoSec112
        Jsw.WriteLine("""NRISaleOfEquityShareUs112A"":")
        WriteJSON("{")
        Jsw.WriteLine("""BalanceCG"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCGTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""BalanceCGTransferAE"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54F"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54FBE"":" & 0 & ",")
        Jsw.WriteLine("""DeductionUs54FAE"":" & 0 & ",")
        Jsw.WriteLine("""CapgainonAssets"":" & 0 & ",")
        Jsw.WriteLine("""CapgainonAssetsTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""CapgainonAssetsTransferAE"":" & 0 & "")
        WriteJSON("},")

        'Sale of Foreign Exchange Asset
        Jsw.WriteLine("""NRISaleofForeignAsset"":")
        WriteJSON("{")
        Jsw.WriteLine("""SaleonSpecAsset"":" & 0 & ",")
        Jsw.WriteLine("""SaleonSpecAssetTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""SaleonSpecAssetTransferAE"":" & 0 & ",")
        Jsw.WriteLine("""DednSpecAssetus115"":" & 0 & ",")
        Jsw.WriteLine("""DednSpecAssetus115BE"":" & 0 & ",")
        Jsw.WriteLine("""DednSpecAssetus115AE"":" & 0 & ",")
        Jsw.WriteLine("""BalonSpeciAsset"":" & 0 & ",")
        Jsw.WriteLine("""BalonSpeciAssetTransferBE"":" & 0 & ",")
        Jsw.WriteLine("""BalonSpeciAssetTransferAE"":" & 0 & "")
        WriteJSON("},")

        'SaleofAssetNADtls
        Dbstcgltcg.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""SaleofAssetNADtls"":")
        WriteJSON("{")
        ' SaleofAssetNA_BE is written only when an LTCG25_B_OTH row exists, and only the first
        ' such row is used. There is no zero-filled fallback, so the key is simply absent without
        ' a row.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_B_OTH'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Jsw.WriteLine("""SaleofAssetNA_BE"":")
            WriteJSON("{")
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs("txt8").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & 0 & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rs("txt8").Value & "") & ",")
            ' txt8 is both the received value and the 50CA value, and the rest of txt2 is reported
            ' as FullValueConsdOthUnqshr, so txt8 and that remainder add back up to
            ' FullConsideration.
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs("txt2").Value & "") - Val(rs("txt8").Value & "") & ",")
            Jsw.WriteLine("""FullConsideration"":" & Val(rs("txt2").Value & "") & ",")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            Jsw.WriteLine("""AquisitCost"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost"":" & Val(rs("txt7").Value & "") & ",")
            Jsw.WriteLine("""ExpOnTrans"":" & Val(rs("txt6").Value & "") & ",")
            Jsw.WriteLine("""TotalDedn"":" & Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & ""))
            WriteJSON("},")
            ' TotalDedn is txt1 + txt7 + txt6. With txt2 = 1000000, txt1 = 400000, txt7 = 50000,
            ' txt6 = 10000 and txt3 = 100000, TotalDedn is 460000, BalanceCG is 540000 and
            ' CapgainonAssets is 440000, and that 440000 is added to LTCG20.
            Jsw.WriteLine("""BalanceCG"":" & Val(rs("txt2").Value & "") - (Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & "")) & ",")
            Jsw.WriteLine("""DeductionUs54F"":" & Val(rs("txt3").Value & "") & ",")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs("txt2").Value & "") - (Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & "")) - Val(rs("txt3").Value & "") & "")
            LTCG20 = LTCG20 + Val(rs("txt2").Value & "") - (Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & "")) - Val(rs("txt3").Value & "")
            WriteJSON("},")
        End If
        rs.Close()

        ' The LTCG25_A_OTH row follows the same arithmetic and the same rule of being left out
        ' without a row, but its gain goes to LTCG12_5.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'LTCG25_A_OTH'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Jsw.WriteLine("""SaleofAssetNA"":")
            WriteJSON("{")
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs("txt8").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & 0 & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rs("txt8").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs("txt2").Value & "") - Val(rs("txt8").Value & "") & ",")
            Jsw.WriteLine("""FullConsideration"":" & Val(rs("txt2").Value & "") & ",")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            Jsw.WriteLine("""AquisitCost"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost"":" & Val(rs("txt7").Value & "") & ",")
            Jsw.WriteLine("""ExpOnTrans"":" & Val(rs("txt6").Value & "") & ",")
            Jsw.WriteLine("""TotalDedn"":" & Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & ""))
            WriteJSON("},")
            Jsw.WriteLine("""BalanceCG"":" & Val(rs("txt2").Value & "") - (Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & "")) & ",")
            Jsw.WriteLine("""DeductionUs54F"":" & Val(rs("txt3").Value & "") & ",")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs("txt2").Value & "") - (Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & "")) - Val(rs("txt3").Value & "") & "")
            LTCG12_5 = LTCG12_5 + Val(rs("txt2").Value & "") - (Val(rs("txt1").Value & "") + Val(rs("txt7").Value & "") + Val(rs("txt6").Value & "")) - Val(rs("txt3").Value & "")
            WriteJSON("},")
        End If
        rs.Close()
        ' TotalCapgainonAssets comes from ret_cgain fig_2e, not from the sum of the two blocks
        ' above. fig_2d is then added to Net54F and fig_2e to NetLtcgGain.
        Jsw.WriteLine("""TotalCapgainonAssets"":" & RowFieldVal(Dbstcgltcg, "fig_2e") & "")
        WriteJSON("},")
        Net54F = Net54F + RowFieldVal(Dbstcgltcg, "fig_2d")
        NetLtcgGain = NetLtcgGain + RowFieldVal(Dbstcgltcg, "fig_2e")


        'Unutilized LOSSES
        Dim Cond_74 As String = ""
        ' The L_2015_DEEM query runs once only to test whether rows exist, and it is then reopened
        ' for the loop. With rows, UnutilizedLtcgFlag is "Y" and an UnutilizedCg object follows;
        ' without rows, only the flag "N" is written.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.Close()
            Jsw.WriteLine("""UnutilizedLtcgFlag"":""Y"",")
            Jsw.WriteLine("""UnutilizedCg"":")
            WriteJSON("{")
            Jsw.WriteLine("""UnutilizedCgPrvYrDtls"":")
            WriteJSON("[")
            rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rs.MoveFirst()
            Do While rs.EOF = False
                ' Cond_74 is empty for the first object and "," afterwards, so each later object
                ' is preceded by the comma that separates it from the one before. Rows arrive in
                ' num1 order.
                WriteJSON(Cond_74 & "{")
                Jsw.WriteLine("""PrvYrInWhichAsstTrnsfrd"":""" & rs("txt1").Value & "" & """" & ",")
                Jsw.WriteLine("""SectionClmd"":""" & rs("txt2").Value & "" & """" & ",")
                ' YrInWhichAssetAcq is written only when txt3 is not empty, and only its first
                ' four characters are used.
                If Mid(rs("txt3").Value & "", 1, 4) <> "" Then
                    Jsw.WriteLine("""YrInWhichAssetAcq"":""" & Mid(rs("txt3").Value & "", 1, 4) & """" & ",")
                End If
                Jsw.WriteLine("""AmtUtilized"":" & rs("num2").Value & "" & ",")
                ' DateofWithdrawalBE is written only when Glyear begins with 2025 or later. It
                ' sits before AmtUnutilized so that the last member still carries no comma.
                If Val(Mid(Glyear, 1, 4)) >= 2025 Then
                    Jsw.WriteLine("""DateofWithdrawalBE"":""" & rs("txt4").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtUnutilized"":" & rs("num3").Value & "" & "")
                WriteJSON("}")
                rs.MoveNext()
                Cond_74 = ","
            Loop
            WriteJSON("]")
            WriteJSON("},")
        Else
            Jsw.WriteLine("""UnutilizedLtcgFlag"":""N"",")
        End If
        rs.Close()
        ' AmtDeemedLtcg is written only when fig_3385 is above 0, while TotalAmtDeemedLtcg below
        ' is always written.
        If RowFieldVal(Dbstcgltcg, "fig_3385") > 0 Then
            Jsw.WriteLine("""AmtDeemedLtcg"":" & RowFieldVal(Dbstcgltcg, "fig_3385") & ",")
        End If
        ' With a DEEMEDLTCGBE row, txt1 is the BE part and the remainder is the AE part. For
        ' fig_3385 = 300000, DeemedLtcg = 100000 and txt1 = 120000, AmtDeemedLtcgTransferAE is
        ' 180000 and TotalAmtDeemedLtcgTransferAE is 280000; LTCG20 gains 120000 and LTCG12_5
        ' gains 280000. Without the row, neither the split keys nor the bucket updates happen.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DEEMEDLTCGBE'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Jsw.WriteLine("""AmtDeemedLtcgTransferBE"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""AmtDeemedLtcgTransferAE"":" & RowFieldVal(Dbstcgltcg, "fig_3385") - Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""TotalAmtDeemedLtcgTransferBE"":" & Val(rs("txt1").Value & "") & ",")
            Jsw.WriteLine("""TotalAmtDeemedLtcgTransferAE"":" & RowFieldVal(Dbstcgltcg, "fig_3385") + DeemedLtcg - Val(rs("txt1").Value & "") & ",")
            LTCG20 = LTCG20 + Val(rs("txt1").Value & "")
            LTCG12_5 = LTCG12_5 + RowFieldVal(Dbstcgltcg, "fig_3385") + DeemedLtcg - Val(rs("txt1").Value & "")
        End If
        rs.Close()

        ' TotalAmtDeemedLtcg is fig_3385 + DeemedLtcg, which is 400000 in the example above. The
        ' pass-through keys split Tmp_TA11_4 + Tmp_TA11_5 + Tmp_TA11_7 + Tmp_TA11_8 into its
        ' parts, and the 10% part is always 0.
        Jsw.WriteLine("""TotalAmtDeemedLtcg"":" & RowFieldVal(Dbstcgltcg, "fig_3385") + DeemedLtcg & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG"":" & Tmp_TA11_4 + Tmp_TA11_5 + Tmp_TA11_7 + Tmp_TA11_8 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCGUs112A"":" & Tmp_TA11_4 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG20Per"":" & Tmp_TA11_5 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCGUs112A12_5Per"":" & Tmp_TA11_7 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG10Per"":" & 0 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG12_5Per"":" & Tmp_TA11_8 & ",")
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAALtcg"":" & 0 & ",")
        Jsw.WriteLine("""TotalAmtTaxUsDTAALtcg"":" & 0 & ",")
        ' Each pass-through part joins its bucket: Tmp_TA11_4 goes to LTCG10 and LtcgAppRate,
        ' Tmp_TA11_7 and Tmp_TA11_8 go to LTCG12_5, and Tmp_TA11_5 goes to LTCG20.
        LTCG10 = LTCG10 + Tmp_TA11_4
        LTCG12_5 = LTCG12_5 + Tmp_TA11_7 + Tmp_TA11_8
        LTCG20 = LTCG20 + Tmp_TA11_5
        LtcgAppRate = LtcgAppRate + Tmp_TA11_4
        TotCapGainSTT = TotCapGainSTT + Tmp_TA11_2 + Tmp_TA11_6
        NetLtcgGain = NetLtcgGain + RowFieldVal(Dbstcgltcg, "fig_3385")
        ' TotalLTCG and SumOfCGIncm both add Proviso112Amt onto a ret_cgain figure, fig_3390 and
        ' fig_3400 respectively. SumOfCGIncm is written at the end of the schedule.
        Jsw.WriteLine("""TotalLTCG"":" & RowFieldVal(Dbstcgltcg, "fig_3390") + Proviso112Amt & "")
        SumOfCGIncm = RowFieldVal(Dbstcgltcg, "fig_3400") + Proviso112Amt
        Dbstcgltcg.Close()
        WriteJSON("},")


        '----------------------------Deduction Claim U/S 54 ,54EC  and 54B of the Income-tax Act, 1961.
        Dim TotDeductClaim As Double = 0
        Jsw.WriteLine("""DeducClaimInfo"":")
        WriteJSON("{")
        ' The 54 claims come from Cap2014_4 rows with txt1 = '54'. The array appears only when
        ' such rows exist, and its closing "]," supplies the comma needed before TotDeductClaim.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54"":")
            WriteJSON("[")
            Dbstcgltcg.MoveFirst()


            ' A first pass sets the two flags: FlgDupSelUs54 if any row has a num2 amount, and
            ' FlgDupSelUs54F if any row has a num3 amount. The MoveFirst that follows rewinds for
            ' the second pass.
            Dim FlgDupSelUs54 As Boolean = False
            Dim FlgDupSelUs54F As Boolean = False

            Do While Dbstcgltcg.EOF = False
                If Val(Dbstcgltcg("num2").Value & "") <> 0 Then FlgDupSelUs54 = True
                If Val(Dbstcgltcg("num3").Value & "") <> 0 Then FlgDupSelUs54F = True
                Dbstcgltcg.MoveNext()
            Loop
            Dbstcgltcg.MoveFirst()


            ' When both kinds of amount occur across the rows, they are merged into one object. A
            ' row with num2 = 500000 and num1 = 400000 plus a row with num3 = 200000 and num1 =
            ' 150000 give CostofNewResHouse 500000, AmtDeposited 200000 and AmtDeducted 550000.
            If FlgDupSelUs54 = True And FlgDupSelUs54F = True Then
                Dim DateOfTrans As String = ""
                Dim CostOfNewUs54 As String = ""
                Dim AmtDepUs54F As String = ""
                Dim DateOfPurUs54 As String = ""
                Dim DateOFDepUs54F As String = ""
                Dim AcNoUs54F As String = ""
                Dim IFSCUs54F As String = ""
                Dim AmtDeductUs54 As String = ""

                ' DateofTransfer is taken from the first row only, read before the loop moves on.
                DateOfTrans = MdaDate(Dbstcgltcg("txt4").Value & "")
                Do While Dbstcgltcg.EOF = False
                    ' The running totals are String variables. Each pass reads the text back with
                    ' Val, adds the row's amount and stores the resulting Double as text; the
                    ' empty start reads as 0.
                    CostOfNewUs54 = Val(CostOfNewUs54 & "") + Val(Dbstcgltcg("num2").Value & "")
                    AmtDepUs54F = Val(AmtDepUs54F & "") + Val(Dbstcgltcg("num3").Value & "")

                    ' If several rows carry a num2 or num3 amount, the last such row wins. Its
                    ' txt2 date is used, and for num3 rows so are its txt5 and txt6.
                    If Val(Dbstcgltcg("num2").Value & "") > 0 Then
                        DateOfPurUs54 = MdaDate(Dbstcgltcg("txt2").Value & "")
                    End If
                    If Val(Dbstcgltcg("num3").Value & "") > 0 Then
                        DateOFDepUs54F = MdaDate(Dbstcgltcg("txt2").Value & "")
                        AcNoUs54F = Dbstcgltcg("txt5").Value & ""
                        IFSCUs54F = Dbstcgltcg("txt6").Value & ""
                    End If

                    AmtDeductUs54 = Val(AmtDeductUs54 & "") + Val(Dbstcgltcg("num1").Value & "")

                    TotDeductClaim = TotDeductClaim + Val(Dbstcgltcg("num1").Value & "")
                    Dbstcgltcg.MoveNext()
                Loop
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & DateOfTrans & """" & ",")
                Jsw.WriteLine("""CostofNewResHouse"":" & Val(CostOfNewUs54 & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(AmtDepUs54F & "") & ",")
                Jsw.WriteLine("""DateofPurchase"":""" & DateOfPurUs54 & """" & ",")
                Jsw.WriteLine("""DepositDate"":""" & DateOFDepUs54F & """" & ",")
                Jsw.WriteLine("""AccountNo"":""" & AcNoUs54F & """" & ",")
                Jsw.WriteLine("""IFSC"":""" & IFSCUs54F & """" & ",")
                Jsw.WriteLine("""AmtDeducted"":" & AmtDeductUs54 & "")
                WriteJSON("}")
            Else
                ' Otherwise each row becomes its own object.
                Do While Dbstcgltcg.EOF = False
                    WriteJSON("{")
                    Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(Dbstcgltcg("txt4").Value & "") & """,")
                    Jsw.WriteLine("""CostofNewResHouse"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
                    Jsw.WriteLine("""AmtDeposited"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
                    ' Before 2024, DateofPurchase is always written. From 2024 on, it is written
                    ' only for a row with a num2 amount, and the deposit date, account number and
                    ' IFSC are written only for a row with a num3 amount. Both dates come from
                    ' txt2.
                    If Val(Mid(Glyear, 1, 4)) < 2024 Or Val(Dbstcgltcg("num2").Value & "") > 0 Then
                        Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                    End If
                    If Val(Mid(Glyear, 1, 4)) >= 2024 And Val(Dbstcgltcg("num3").Value & "") > 0 Then
                        Jsw.WriteLine("""DepositDate"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                        Jsw.WriteLine("""AccountNo"":""" & Dbstcgltcg("txt5").Value & "" & """" & ",")
                        Jsw.WriteLine("""IFSC"":""" & Dbstcgltcg("txt6").Value & "" & """" & ",")
                    End If
                    Jsw.WriteLine("""AmtDeducted"":" & Val(Dbstcgltcg("num1").Value & "") & "")
                    TotDeductClaim = TotDeductClaim + Val(Dbstcgltcg("num1").Value & "")
                    Dbstcgltcg.MoveNext()
                    ' EOF is checked after MoveNext so that the last object closes without a comma
                    ' and every other object closes with one.
                    If Dbstcgltcg.EOF = True Then
                        WriteJSON("}")
                    Else
                        WriteJSON("},")
                    End If
                Loop
            End If
            WriteJSON("],")
        End If
        Dbstcgltcg.Close()
        ' The 54B rows follow the same year and amount rules as the row-by-row 54 path, with
        ' CostofNewAgriLand in place of CostofNewResHouse.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54B"":")
            WriteJSON("[")
            Dbstcgltcg.MoveFirst()
            Do While Dbstcgltcg.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(Dbstcgltcg("txt4").Value & "") & """,")
                Jsw.WriteLine("""CostofNewAgriLand"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
                If Val(Mid(Glyear, 1, 4)) < 2024 Or Val(Dbstcgltcg("num2").Value & "") > 0 Then
                    Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                End If
                If Val(Mid(Glyear, 1, 4)) >= 2024 And Val(Dbstcgltcg("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                    Jsw.WriteLine("""AccountNo"":""" & Dbstcgltcg("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & Dbstcgltcg("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeducted"":" & Val(Dbstcgltcg("num1").Value & "") & "")
                TotDeductClaim = TotDeductClaim + Val(Dbstcgltcg("num1").Value & "")
                Dbstcgltcg.MoveNext()
                If Dbstcgltcg.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        Dbstcgltcg.Close()
        ' The 54EC rows always write DateofInvestment from txt2 and add num1 in full to
        ' TotDeductClaim.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54EC"":")
            WriteJSON("[")
            Dbstcgltcg.MoveFirst()
            Do While Dbstcgltcg.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(Dbstcgltcg("txt4").Value & "") & """,")
                Jsw.WriteLine("""AmtInvested"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
                Jsw.WriteLine("""DateofInvestment"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                Jsw.WriteLine("""AmtDeducted"":" & Val(Dbstcgltcg("num1").Value & "") & "")
                TotDeductClaim = TotDeductClaim + Val(Dbstcgltcg("num1").Value & "")
                Dbstcgltcg.MoveNext()
                If Dbstcgltcg.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        Dbstcgltcg.Close()


        ' The 54F rows follow the 54 date rules, but each AmtDeducted is capped by what is left of
        ' Net54F.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54F"":")
            WriteJSON("[")
            Dbstcgltcg.MoveFirst()
            Do While Dbstcgltcg.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(Dbstcgltcg("txt4").Value & "") & """,")
                Jsw.WriteLine("""CostofNewResHouse"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
                If Val(Mid(Glyear, 1, 4)) < 2024 Or Val(Dbstcgltcg("num2").Value & "") > 0 Then
                    Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                End If
                If Val(Mid(Glyear, 1, 4)) >= 2024 And Val(Dbstcgltcg("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(Dbstcgltcg("txt2").Value & "") & """,")
                    Jsw.WriteLine("""AccountNo"":""" & Dbstcgltcg("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & Dbstcgltcg("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeposited"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
                ' With Net54F = 150000 and rows of 100000 and 80000, the first row writes 100000
                ' and leaves 50000. The second row fails the test, writes 50000 and leaves -30000,
                ' which is clamped to 0, so any later row writes 0. When a claim exactly equals
                ' what is left, the Else path writes that same amount.
                If Net54F - Val(Dbstcgltcg("num1").Value & "") > 0 Then
                    Jsw.WriteLine("""AmtDeducted"":" & Val(Dbstcgltcg("num1").Value & "") & "")
                    TotDeductClaim = TotDeductClaim + Val(Dbstcgltcg("num1").Value & "")
                Else
                    Jsw.WriteLine("""AmtDeducted"":" & Net54F & "")
                    TotDeductClaim = TotDeductClaim + Net54F
                End If
                Net54F = Net54F - Val(Dbstcgltcg("num1").Value & "")
                If Net54F < 0 Then
                    Net54F = 0
                End If
                Dbstcgltcg.MoveNext()
                If Dbstcgltcg.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        Dbstcgltcg.Close()
        ' TotDeductClaim is the sum of every AmtDeducted written above, capped 54F amounts
        ' included. It is the last member of DeducClaimInfo and has no comma.
        Jsw.WriteLine("""TotDeductClaim"":" & TotDeductClaim & "")
        WriteJSON("},")


        'CurrYrLosses
        Dim StclSetOff15Per As Double
        Dim StclSetOff20Per As Double
        Dim StclSetOff30Per As Double
        Dim StclSetOffAppRate As Double
        Dim LtclSetOff10Per As Double
        Dim LtclSetOff12_5Per As Double
        Dim LtclSetOff20Per As Double

        StclSetOff15Per = 0
        StclSetOff20Per = 0
        StclSetOff30Per = 0
        StclSetOffAppRate = 0
        LtclSetOff10Per = 0
        LtclSetOff12_5Per = 0
        LtclSetOff20Per = 0

        Jsw.WriteLine("""CurrYrLosses"":")
        WriteJSON("{")
        Jsw.WriteLine("""InLossSetOff"":")
        WriteJSON("{")
        ' InLossSetOff turns each negative bucket into a positive loss and writes 0 for a gain, so
        ' STCG15 = -40000 gives StclSetoff15Per of 40000.
        Jsw.WriteLine("""StclSetoff15Per"":" & IIf(STCG15 < 0, STCG15 * (-1), 0) & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & IIf(STCG20 < 0, STCG20 * (-1), 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & IIf(STCG30 < 0, STCG30 * (-1), 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & IIf(StcgAppRate < 0, StcgAppRate * (-1), 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
        Jsw.WriteLine("""LtclSetOff10Per"":" & IIf(LTCG10 < 0, LTCG10 * (-1), 0) & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & IIf(LTCG12_5 < 0, LTCG12_5 * (-1), 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & IIf(LTCG20 < 0, LTCG20 * (-1), 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & "")
        WriteJSON("},")


        Jsw.WriteLine("""InStcg15Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCG15 > 0, STCG15, 0) & ",")
        ' For each income bucket, an efile row of its own BCap2014 type gives how much loss of
        ' each other rate is set off against it. Without that row all set-offs are 0 and
        ' CurrYrCapGain equals the positive income.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(Dbstcgltcg("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            ' CurrYrCapGain is the positive gain less the set-offs, so STCG15 = 100000 with num3 =
            ' 30000 and num7 = 20000 gives 50000. The same amounts are added to StclSetOffAppRate
            ' and StclSetOff20Per for TotLossSetOff.
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG15 > 0, STCG15, 0) - Val(Dbstcgltcg("num3").Value & "") - Val(Dbstcgltcg("num7").Value & ""))
            StclSetOff20Per = StclSetOff20Per + Val(Dbstcgltcg("num7").Value & "")
            StclSetOffAppRate = StclSetOffAppRate + Val(Dbstcgltcg("num3").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG15 > 0, STCG15, 0))
        End If
        Dbstcgltcg.Close()
        WriteJSON("},")
        Jsw.WriteLine("""InStcg20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCG20 > 0, STCG20, 0) & ",")
        ' For InStcg20Per, the BCap2014_20 row's num1 is written as StclSetoff15Per and its num3
        ' as StclSetoffAppRate, and both are subtracted from the positive STCG20.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_20'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(Dbstcgltcg("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG20 > 0, STCG20, 0) - Val(Dbstcgltcg("num1").Value & "") - Val(Dbstcgltcg("num3").Value & ""))
            StclSetOff15Per = StclSetOff15Per + Val(Dbstcgltcg("num1").Value & "")
            StclSetOffAppRate = StclSetOffAppRate + Val(Dbstcgltcg("num3").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG20 > 0, STCG20, 0))
        End If
        Dbstcgltcg.Close()

        WriteJSON("},")

        Jsw.WriteLine("""InStcg30Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(STCG30 > 0, STCG30, 0) & ",")
        Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
        Jsw.WriteLine("""CurrYrCapGain"":" & IIf(STCG30 > 0, STCG30, 0))
        WriteJSON("},")

        Jsw.WriteLine("""InStcgAppRate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(StcgAppRate > 0, StcgAppRate, 0) & ",")
        ' InStcgAppRate has no StclSetoffAppRate key of its own. BCap2014_3 num1 and num7 are
        ' written and then subtracted from the positive StcgAppRate.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(Dbstcgltcg("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(Dbstcgltcg("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(StcgAppRate > 0, StcgAppRate, 0) - Val(Dbstcgltcg("num1").Value & "") - Val(Dbstcgltcg("num7").Value & "") & "")
            StclSetOff15Per = StclSetOff15Per + Val(Dbstcgltcg("num1").Value & "")
            StclSetOff20Per = StclSetOff20Per + Val(Dbstcgltcg("num7").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(StcgAppRate > 0, StcgAppRate, 0))
        End If
        Dbstcgltcg.Close()
        WriteJSON("},")

        Jsw.WriteLine("""InStcgDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
        Jsw.WriteLine("""CurrYrCapGain"":" & 0 & "")
        WriteJSON("},")

        Dim StclSetOff10_Ln36Per As Double
        Dim StclSetOff10_Ln37Per As Double
        Dim StclSetOff10_Ln38Per As Double
        Dim StclSetOff10_Ln39Per As Double
        StclSetOff10_Ln36Per = 0
        StclSetOff10_Ln37Per = 0
        StclSetOff10_Ln38Per = 0
        StclSetOff10_Ln39Per = 0

        If Val(Mid(Glyear, 1, 4)) >= 2024 _
            And Proviso112Amt > 0 _
            And (LtcgAppRate > 0 _
            Or NetLtcgGain > 0) Then
            Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If Dbstcgltcg.RecordCount > 0 Then
                If NetLtcgGain <= 0 Then
                    StclSetOff10_Ln36Per = Val(Dbstcgltcg("num1").Value & "")
                    StclSetOff10_Ln37Per = Val(Dbstcgltcg("num2").Value & "")
                    StclSetOff10_Ln38Per = Val(Dbstcgltcg("num3").Value & "")
                End If
            End If
            Dbstcgltcg.Close()
        End If

        Jsw.WriteLine("""InLtcg10Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG10 > 0, LTCG10, 0) & ",")
        ' For InLtcg10Per, BCap2014_4 supplies num1, num7, num2 and num3 as short-term set-offs,
        ' num8 plus num9 as LtclSetOff12_5Per, and num5 as LtclSetOff20Per. CurrYrCapGain
        ' subtracts all seven from the positive LTCG10, so LTCG10 = 200000 with num1 = 30000, num5
        ' = 40000 and num8 = 10000 gives 120000.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(Dbstcgltcg("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(Dbstcgltcg("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff12_5Per"":" & Val(Dbstcgltcg("num8").Value & "") + Val(Dbstcgltcg("num9").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOff20Per"":" & Val(Dbstcgltcg("num5").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG10 > 0, LTCG10, 0) - Val(Dbstcgltcg("num1").Value & "") - Val(Dbstcgltcg("num2").Value & "") - Val(Dbstcgltcg("num3").Value & "") - Val(Dbstcgltcg("num5").Value & "") - Val(Dbstcgltcg("num7").Value & "") - Val(Dbstcgltcg("num8").Value & "") - Val(Dbstcgltcg("num9").Value & ""))
            StclSetOff15Per = StclSetOff15Per + Val(Dbstcgltcg("num1").Value & "")
            StclSetOff20Per = StclSetOff20Per + Val(Dbstcgltcg("num7").Value & "")
            StclSetOffAppRate = StclSetOffAppRate + Val(Dbstcgltcg("num3").Value & "")
            LtclSetOff12_5Per = LtclSetOff12_5Per + Val(Dbstcgltcg("num8").Value & "") + Val(Dbstcgltcg("num9").Value & "")
            LtclSetOff20Per = LtclSetOff20Per + Val(Dbstcgltcg("num5").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff12_5Per"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff20Per"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG10 > 0, LTCG10, 0))
        End If
        Dbstcgltcg.Close()
        WriteJSON("},")

        Jsw.WriteLine("""InLtcg12_5Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0) & ",")
        ' InLtcg12_5Per reads BCap2014_6 and writes num4 as LtclSetOff10Per in place of a 12_5
        ' key. CurrYrCapGain subtracts num1, num2, num3, num4, num5 and num7 from the positive
        ' LTCG12_5.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_6'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(Dbstcgltcg("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(Dbstcgltcg("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff10Per"":" & Val(Dbstcgltcg("num4").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOff20Per"":" & Val(Dbstcgltcg("num5").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0) - Val(Dbstcgltcg("num1").Value & "") - Val(Dbstcgltcg("num2").Value & "") - Val(Dbstcgltcg("num3").Value & "") - Val(Dbstcgltcg("num4").Value & "") - Val(Dbstcgltcg("num5").Value & "") - Val(Dbstcgltcg("num7").Value & ""))
            StclSetOff15Per = StclSetOff15Per + Val(Dbstcgltcg("num1").Value & "")
            StclSetOff20Per = StclSetOff20Per + Val(Dbstcgltcg("num7").Value & "")
            StclSetOffAppRate = StclSetOffAppRate + Val(Dbstcgltcg("num3").Value & "")
            LtclSetOff12_5Per = LtclSetOff12_5Per + Val(Dbstcgltcg("num8").Value & "") + Val(Dbstcgltcg("num9").Value & "")
            LtclSetOff10Per = LtclSetOff10Per + Val(Dbstcgltcg("num4").Value & "")
            LtclSetOff20Per = LtclSetOff20Per + Val(Dbstcgltcg("num5").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff10Per"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff20Per"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG12_5 > 0, LTCG12_5, 0))

        End If
        WriteJSON("},")
        Dbstcgltcg.Close()

        Jsw.WriteLine("""InLtcg20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(LTCG20 > 0, LTCG20, 0) & ",")
        ' InLtcg20Per reads BCap2014_5. Its CurrYrCapGain subtracts num1, num2, num3, num4, num7,
        ' num8 and num9 from the positive LTCG20.
        Dbstcgltcg.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If Dbstcgltcg.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per"":" & Val(Dbstcgltcg("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & Val(Dbstcgltcg("num7").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(Dbstcgltcg("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(Dbstcgltcg("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff10Per"":" & Val(Dbstcgltcg("num4").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOff12_5Per"":" & Val(Dbstcgltcg("num8").Value & "") + Val(Dbstcgltcg("num9").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG20 > 0, LTCG20, 0) - Val(Dbstcgltcg("num1").Value & "") - Val(Dbstcgltcg("num2").Value & "") - Val(Dbstcgltcg("num3").Value & "") - Val(Dbstcgltcg("num4").Value & "") - Val(Dbstcgltcg("num7").Value & "") - Val(Dbstcgltcg("num8").Value & "") - Val(Dbstcgltcg("num9").Value & ""))
            StclSetOff15Per = StclSetOff15Per + Val(Dbstcgltcg("num1").Value & "")
            StclSetOff20Per = StclSetOff20Per + Val(Dbstcgltcg("num7").Value & "")
            StclSetOffAppRate = StclSetOffAppRate + Val(Dbstcgltcg("num3").Value & "")
            LtclSetOff12_5Per = LtclSetOff12_5Per + Val(Dbstcgltcg("num8").Value & "") + Val(Dbstcgltcg("num9").Value & "")
            LtclSetOff10Per = LtclSetOff10Per + Val(Dbstcgltcg("num4").Value & "")
            LtclSetOff20Per = LtclSetOff20Per + Val(Dbstcgltcg("num5").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff10Per"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOff12_5Per"":" & 0 & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & ",")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(LTCG20 > 0, LTCG20, 0))
        End If
        Dbstcgltcg.Close()
        WriteJSON("},")


        Jsw.WriteLine("""InLtcgDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff15Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & 0 & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
        Jsw.WriteLine("""LtclSetOff10Per"":" & 0 & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & 0 & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & 0 & ",")
        Jsw.WriteLine("""CurrYrCapGain"":" & 0 & "")
        WriteJSON("},")

        ' TotLossSetOff writes the set-off totals gathered from the income blocks above, so it
        ' must come after all of them.
        Jsw.WriteLine("""TotLossSetOff"":")
        WriteJSON("{")
        Jsw.WriteLine("""StclSetoff15Per"":" & StclSetOff15Per & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & StclSetOff20Per & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & StclSetOff30Per & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & StclSetOffAppRate & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
        Jsw.WriteLine("""LtclSetOff10Per"":" & LtclSetOff10Per & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & LtclSetOff12_5Per & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & LtclSetOff20Per & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & "")
        WriteJSON("},")

        Jsw.WriteLine("""LossRemainSetOff"":")
        WriteJSON("{")
        ' LossRemainSetOff is the loss from InLossSetOff less the amount set off, so STCG20 =
        ' -60000 with StclSetOff20Per = 45000 leaves 15000. A bucket with a gain writes 0 whatever
        ' its set-off total.
        Jsw.WriteLine("""StclSetoff15Per"":" & IIf(STCG15 < 0, (STCG15 * (-1)) - StclSetOff15Per, 0) & ",")
        Jsw.WriteLine("""StclSetoff20Per"":" & IIf(STCG20 < 0, (STCG20 * (-1)) - StclSetOff20Per, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & IIf(STCG30 < 0, (STCG30 * (-1)) - StclSetOff30Per, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & IIf(StcgAppRate < 0, (StcgAppRate * (-1)) - StclSetOffAppRate, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":" & 0 & ",")
        Jsw.WriteLine("""LtclSetOff10Per"":" & IIf(LTCG10 < 0, (LTCG10 * (-1)) - LtclSetOff10Per, 0) & ",")
        Jsw.WriteLine("""LtclSetOff12_5Per"":" & IIf(LTCG12_5 < 0, (LTCG12_5 * (-1)) - LtclSetOff12_5Per, 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & IIf(LTCG20 < 0, (LTCG20 * (-1)) - LtclSetOff20Per, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":" & 0 & "")
        ' This closes LossRemainSetOff as the last member without a comma; the next line closes
        ' CurrYrLosses with the comma that comes before AccruOrRecOfCG.
        WriteJSON("}")
        WriteJSON("},")


        '---------------------ANNEXURE II--------------------------------
        Dbstcgltcg.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""AccruOrRecOfCG"":")
        WriteJSON("{")
        Jsw.WriteLine("""ShortTermUnder15Per"":")
        WriteJSON("{")

        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' The DateCG rows are read through RowFieldVal: a Null field or a missing row gives 0. The
        ' L1 to L3 rows below follow the same rule.
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGS1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        Jsw.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""ShortTermUnder20Per"":")
        WriteJSON("{")

        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGS2'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        Jsw.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""ShortTermUnder30Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6"":" & 0 & ",")
        Jsw.WriteLine("""Upto15Of9"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & 0 & "")
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""ShortTermUnderAppRate"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' The applicable-rate period figures come from ret_cgain. Only the first is limited to 0
        ' or more, and the other four are written as stored (0 for a Null field or without a row).
        Jsw.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(Dbstcgltcg, "Fig_s1_c") > 0, RowFieldVal(Dbstcgltcg, "Fig_s1_c"), 0) & ",")
        Jsw.WriteLine("""Upto15Of9"":" & RowFieldVal(Dbstcgltcg, "Fig_s1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(Dbstcgltcg, "Fig_s2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(Dbstcgltcg, "Fig_s3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(Dbstcgltcg, "Fig_s4") & "")
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""ShortTermUnderDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6"":" & 0 & ",")
        Jsw.WriteLine("""Upto15Of9"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & 0 & "")
        WriteJSON("}")
        WriteJSON("},")


        ' LongTermUnder10Per, LongTermUnder12_5Per and LongTermUnder20Per read DateCGL1, DateCGL2
        ' and DateCGL3 in that order, so swapping a type tag moves figures between groups.
        Jsw.WriteLine("""LongTermUnder10Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        Jsw.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")


        Jsw.WriteLine("""LongTermUnder12_5Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL2'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        Jsw.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")


        Jsw.WriteLine("""LongTermUnder20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'DateCGL3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        Jsw.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""LongTermUnderDTAARate"":")
        WriteJSON("{")

        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6"":" & 0 & ",")
        Jsw.WriteLine("""Upto15Of9"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & 0 & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & 0 & "")
        WriteJSON("}")

        ' The first brace closes LongTermUnderDTAARate without a comma as the last member, and the
        ' second closes AccruOrRecOfCG with the comma that comes before the totals.
        WriteJSON("}")
        WriteJSON("},")
        Dbstcgltcg.Close()

        ' From 2023 on, SumOfCGIncm is written with a negative value shown as 0, and the total is
        ' that figure plus GLVDAC; SumOfCGIncm = -20000 with GLVDAC = 5000 gives 0 and 5000.
        ' Earlier years write only TotScheduleCGFor23, equal to SumOfCGIncm even when it is
        ' negative.
        If Val(Mid(Glyear, 1, 4)) >= 2023 Then
            Jsw.WriteLine("""SumOfCGIncm"":" & IIf(SumOfCGIncm > 0, SumOfCGIncm, 0) & ",")
            Jsw.WriteLine("""IncmFromVDATrnsf"":" & GLVDAC & ",")
            Jsw.WriteLine("""TotScheduleCGFor23"":" & IIf(SumOfCGIncm > 0, SumOfCGIncm + GLVDAC, GLVDAC))
        Else
            Jsw.WriteLine("""TotScheduleCGFor23"":" & SumOfCGIncm)
        End If

        ' Closes ScheduleCGFor23 with a trailing comma, so the caller must write another member
        ' after it.
        WriteJSON("},")


    End Sub

End Class

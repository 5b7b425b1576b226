' Writes the capital-gains schedule of a hand-built JSON document through Jsw, using rows for the
' current Glcode from the efile and ret_cgain tables on the shared connection con. SchCGJSON runs
' top to bottom through short-term gains, long-term gains, deduction claims, current-year loss
' set-off, accrual periods and the chargeable totals, writing each key as soon as its value is
' read. Running Doubles filled in the gain sections (sstcg, tltcg, pas1, pas3, quoteDObj,
' ret_cgain) feed the later set-off and total blocks, so those sections cannot be reordered
' without moving the sums with them. The method also sets the form-level CFIG1 to CFIG5 and gates
' keys on the year taken from GlYear. Its output begins with a "ScheduleCG" key and ends with
' "},", so the caller must have an object open before it and must write another property after it.
Imports ADODB
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Properties are written one per line with their own trailing comma, except the last property
    ''' of each object, so adding, removing or year-gating a key means moving the comma on its
    ''' neighbour too. Braces and brackets go through WriteJSON, property text through
    ''' Jsw.WriteLine.
    ''' </summary>
    Private Sub SchCGJSON()
        ' Each accumulator starts at 0. sstcg feeds the applicable-rate short-term entries, tltcg
        ' the 20 percent long-term ones, pas3 the 15 percent short-term ones, quoteDObj the 10
        ' percent long-term ones, and pas1 the Proviso112 gain added to several long-term totals.
        ' ret_cgain holds the total for the closing keys.
        Dim sstcg, tltcg, pas1, pas2, pas3, quoteDObj, ret_cgain As Double
        Dim rs11 As New Recordset
        ' A client-side cursor makes RecordCount the real row count, which every If below tests
        ' before it reads fields.
        rs11.CursorLocation = CursorLocationEnum.adUseClient
        Dim num1, num2, num3, num4, num5 As Double
        ' Only the first PTIINC row is read; with no row, num1 to num5 stay 0. Further down, num2
        ' and num3 feed the 15 percent and applicable-rate pass-through STCG keys, and num4 and
        ' num5 feed the 112A and 20 percent pass-through LTCG keys. Doubling single quotes in
        ' Glcode keeps the SQL string literal closed; every query here builds its text the same
        ' way.
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            rs11.MoveFirst()
            ' Appending "" turns a Null field into an empty string, which Val reads as 0; Val also
            ' stops at the first non-numeric character, so "12abc" gives 12.
            num1 = Val(rs11.Fields("num1").Value & "")
            num2 = Val(rs11.Fields("num2").Value & "")
            num3 = Val(rs11.Fields("num3").Value & "")
            num4 = Val(rs11.Fields("num4").Value & "")
            num5 = Val(rs11.Fields("num5").Value & "")
        End If
        rs11.Close()
        Dim rsStcg1 As Recordset
        rsStcg1 = New Recordset
        Dim numa3, numa4 As Double
        rsStcg1.CursorLocation = CursorLocationEnum.adUseClient
        ' A sum query without grouping returns one row even when nothing matches, with a Null sum
        ' that the Val idiom turns into 0. numa3 is taken out of the long-term other-assets
        ' figures and added to TotalAmtDeemedLtcg; numa4 plays the same part on the short-term
        ' side.
        rsStcg1.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStcg1.RecordCount > 0 Then
            rsStcg1.MoveLast()
            numa3 = Val(rsStcg1.Fields("ttt").Value & "")
        End If
        rsStcg1.Close()
        rsStcg1.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStcg1.RecordCount > 0 Then
            rsStcg1.MoveLast()
            numa4 = Val(rsStcg1.Fields("ttt").Value & "")
        End If
        rsStcg1.Close()

        ' The key order written below is the output order, and the object opened here stays open
        ' until the "}," at the end of the method.
        Jsw.WriteLine("""ScheduleCG"":")
        WriteJSON("{")
        Jsw.WriteLine("""ShortTermCapGain"":")
        WriteJSON("{")
        ' Whatever LandCAP("S") returns becomes the first amount in sstcg, ahead of every other
        ' short-term figure.
        sstcg = sstcg + LandCAP("S")
        ' Mid takes the first four characters of GlYear as the year, so a GlYear starting with
        ' "2021" turns this block on. A GlYear whose start is not numeric gives Val 0 and leaves
        ' out every year-gated key.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""SlumpSaleInStcg"":")
            WriteJSON("{")
            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                ' From 2022 the two FMV keys are placed in front of the other slump-sale keys, all
                ' written as constant zeros.
                Jsw.WriteLine("""FMV11UAEii"":0,")
                Jsw.WriteLine("""FMV11UAEiii"":0,")
            End If
            Jsw.WriteLine("""FullConsideration"":0,")
            Jsw.WriteLine("""NetWorthOfDivision"":0,")
            Jsw.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
        End If
        ' The EquityMFonSTT array is written only when an NCAP1 row exists, and it holds exactly
        ' one element built from the first NCAP1 row and the first NCAP2 row. rsStcg1 is read with
        ' no count check of its own, so the two types are expected to exist together.
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            rsStcg1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            Jsw.WriteLine("""EquityMFonSTT"":")
            WriteJSON("[")
            WriteJSON("{")
            Jsw.WriteLine("""EquityMFonSTTDtls"":")
            WriteJSON("{")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            ' The cost figures come from NCAP1, while TotalDedn and the balance figures come from
            ' NCAP2. They are copied, not computed, so TotalDedn is not checked against the three
            ' cost parts.
            Jsw.WriteLine("""AquisitCost"":" & Val(rs11.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost"":" & Val(rs11.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""ExpOnTrans"":" & Val(rs11.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""TotalDedn"":" & Val(rsStcg1.Fields("txt1").Value & ""))
            WriteJSON("},")
            Jsw.WriteLine("""FullConsideration"":" & Val(rs11.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""BalanceCG"":" & Val(rsStcg1.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""LossSec94of7Or94of8"":" & Val(rsStcg1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rsStcg1.Fields("num1").Value & ""))
            ' The NCAP2 gain is the first amount in pas3, which later becomes the 15 percent
            ' short-term income or, when negative, the 15 percent loss.
            pas3 = pas3 + Val(rsStcg1.Fields("num1").Value & "")
            WriteJSON("},")
            Jsw.WriteLine("""MFSectionCode"":""1A""")
            WriteJSON("}")
            WriteJSON("],")
            rsStcg1.Close()
        End If
        rs11.Close()
        ' The NRI short-term blocks write constant zeros for every value.
        Jsw.WriteLine("""NRITransacSec48Dtl"":")
        WriteJSON("{")
        Jsw.WriteLine("""NRItaxSTTPaid"":0,")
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
        ' rs11 is reopened on ret_cgain with no record-count check and stays open through
        ' TotalSTCG. Every read from it goes through RowFieldVal.
        rs11.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""SaleOnOtherAssets"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(rs11, "fig_609") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(rs11, "fig_610") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(rs11, "fig_611") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(rs11, "fig_biv"))
        WriteJSON("},")
        ' When an SHR_OTH row exists, txt1 fills the first three unquoted-share keys and
        ' FullValueConsdOthUnqshr is txt2 less num3, so txt2 = 50000 and num3 = 8000 give 42000.
        ' Without a row, all four keys are 0 and num3 is not taken off here.
        rsStcg1.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStcg1.RecordCount > 0 Then
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rsStcg1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & Val(rsStcg1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rsStcg1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rsStcg1.Fields("txt2").Value & "") - num3 & ",")
        Else
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            Jsw.WriteLine("""FairMrktValueUnqshr"":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA"":0,")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":0,")

        End If
        rsStcg1.Close()
        ' numa4 and num3 come off FullConsideration, BalanceCG and CapgainonAssets alike, and they
        ' come back in TotalAmtDeemedStcg and the pass-through keys. For fig_607 = 500000, numa4 =
        ' 20000 and num3 = 30000, FullConsideration is 450000.
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(rs11, "fig_607") - numa4 - num3 & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(rs11, "fig_616") - numa4 - num3 & ",")
        Jsw.WriteLine("""LossSec94of7Or94of8"":" & RowFieldVal(rs11, "fig_947") & ",")
        Jsw.WriteLine("""DeemedSTCGDeprAsset"":" & RowFieldVal(rs11, "fig_643") & ",")
        ' From 2021 an exemption object is placed before CapgainonAssets, always with a zero grand
        ' total.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            Jsw.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            Jsw.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        ' CapgainonAssets adds the deemed figure fig_643 back in, so fig_2f = 100000, fig_643 =
        ' 5000, numa4 = 20000 and num3 = 30000 give 55000.
        Jsw.WriteLine("""CapgainonAssets"":" & RowFieldVal(rs11, "fig_2f") + RowFieldVal(rs11, "fig_643") - numa4 - num3)
        WriteJSON("},")
        ' sstcg takes fig_2f gross, without the numa4 and num3 deductions used in the JSON value
        ' above; in the example it grows by 100000.
        sstcg = sstcg + RowFieldVal(rs11, "fig_2f")
        ' TotalAmtDeemedStcg is fig_3255 plus numa4, so 10000 and 20000 give 30000.
        Jsw.WriteLine("""TotalAmtDeemedStcg"":" & RowFieldVal(rs11, "fig_3255") + numa4 & ",")
        ' PassThrIncNatureSTCG is the sum of its 15 percent part num2 and its applicable-rate part
        ' num3, both written next; the 30 percent part is always 0.
        Jsw.WriteLine("""PassThrIncNatureSTCG"":" & num2 + num3 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG15Per"":" & num2 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG30Per"":0,")
        Jsw.WriteLine("""PassThrIncNatureSTCGAppRate"":" & num3 & ",")
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAAStcg"":0,")
        Jsw.WriteLine("""TotalAmtTaxUsDTAAStcg"":0,")
        ' TotalSTCG is copied from fig_3260 and is not summed from the values written above.
        Jsw.WriteLine("""TotalSTCG"":" & RowFieldVal(rs11, "fig_3260") & "")
        ' sstcg now holds LandCAP("S") + fig_2f + fig_643 + fig_3255, for example 0 + 100000 +
        ' 5000 + 10000 = 115000. This total drives the applicable-rate loss and income entries.
        sstcg = sstcg + RowFieldVal(rs11, "fig_643") + RowFieldVal(rs11, "fig_3255")
        rs11.Close()
        WriteJSON("},")
        Jsw.WriteLine("""LongTermCapGain"":")
        WriteJSON("{")
        ' The long-term section starts tltcg with whatever LandCAP("L") returns.
        tltcg = tltcg + LandCAP("L")
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            ' From 2021 the first CG_2014_B row fills SlumpSaleInLtcg, and its gain, stored in the
            ' date1 field, is read by Val and added to tltcg. Without a row, the same keys are
            ' written as zeros.
            rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CG_2014_B'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs11.RecordCount > 0 Then
                Jsw.WriteLine("""SlumpSaleInLtcg"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    ' From 2022 both FMV keys repeat txt17, the same value written as
                    ' FullConsideration.
                    Jsw.WriteLine("""FMV11UAEii"":" & Val(rs11.Fields("txt17").Value & "") & ",")
                    Jsw.WriteLine("""FMV11UAEiii"":" & Val(rs11.Fields("txt17").Value & "") & ",")

                End If
                Jsw.WriteLine("""FullConsideration"":" & Val(rs11.Fields("txt17").Value & "") & ",")
                Jsw.WriteLine("""NetWorthOfDivision"":" & Val(rs11.Fields("txt18").Value & "") & ",")
                Jsw.WriteLine("""SlumpBalance"":" & Val(rs11.Fields("txt19").Value & "") & ",")
                Jsw.WriteLine("""DeductionUnderSec54"":" & Val(rs11.Fields("txt20").Value & "") & ",")
                Jsw.WriteLine("""CapgainonAssets"":" & Val(rs11.Fields("date1").Value & "") & "")
                WriteJSON("},")
                tltcg = tltcg + Val(rs11.Fields("date1").Value & "")
            Else
                Jsw.WriteLine("""SlumpSaleInLtcg"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    Jsw.WriteLine("""FMV11UAEii"":0,")
                    Jsw.WriteLine("""FMV11UAEiii"":0,")
                End If
                Jsw.WriteLine("""FullConsideration"":0,")
                Jsw.WriteLine("""NetWorthOfDivision"":0,")
                Jsw.WriteLine("""SlumpBalance"":0,")
                Jsw.WriteLine("""DeductionUnderSec54"":0,")
                Jsw.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rs11.Close()
        End If
        ' The bonds block is read through RowFieldVal with no count check. Its BalanceCG comes
        ' from num8, which is also added to tltcg.
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""SaleofBondsDebntr"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(rs11, "num2") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(rs11, "num3") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(rs11, "num4") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(rs11, "num5"))
        WriteJSON("},")
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(rs11, "num1") & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(rs11, "num8"))
        tltcg = tltcg + RowFieldVal(rs11, "num8")
        WriteJSON("},")
        rs11.Close()
        '********** SEC 112 *****************
        rsStcg1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStcg1.RecordCount > 0 Then
            Jsw.WriteLine("""Proviso112Applicable"":")
            WriteJSON("[")
            WriteJSON("{")
            Jsw.WriteLine("""Proviso112Applicabledtls"":")
            WriteJSON("{")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            Jsw.WriteLine("""AquisitCost"":" & Val(rsStcg1.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost"":0,")
            Jsw.WriteLine("""ExpOnTrans"":0,")
            Jsw.WriteLine("""TotalDedn"":" & Val(rsStcg1.Fields("txt2").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""FullConsideration"":" & Val(rsStcg1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""BalanceCG"":" & Val(rsStcg1.Fields("txt1").Value & "") - Val(rsStcg1.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""DeductionUs54F"":" & Val(rsStcg1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rsStcg1.Fields("txt4").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""Proviso112SectionCode"":""22""")
            ' pas1 is set, not added to, from txt4, and it is later added to TotalLTCG, ret_cgain
            ' and the 10 percent long-term income.
            pas1 = Val(rsStcg1.Fields("txt4").Value & "")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rsStcg1.Close()
        ' This ret_cgain query checks RecordCount itself. With no row the 112A gain is 0;
        ' otherwise fig_3e is written and becomes the first amount in quoteDObj.
        rs11.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount = 0 Then
            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            Jsw.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
        Else
            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            Jsw.WriteLine("""CapgainonAssets"":" & Val(rs11.Fields("fig_3e").Value & ""))
            quoteDObj = quoteDObj + Val(rs11.Fields("fig_3e").Value & "")
            WriteJSON("},")
        End If
        rs11.Close()

        ' The NRI long-term blocks are constant zeros.
        Jsw.WriteLine("""NRIProvisoSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""BalanceCG"":0")
        WriteJSON("},")
        Jsw.WriteLine("""NRISaleOfEquityShareUs112A"":")
        WriteJSON("{")
        Jsw.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")

        ' ret_cgain is opened once more, and this rs11 stays open until after ret_cgain is set,
        ' because SaleofAssetNA, the deemed LTCG keys and the totals all read from it.
        rs11.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""SaleofAssetNA"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost"":" & RowFieldVal(rs11, "fig_659") & ",")
        Jsw.WriteLine("""ImproveCost"":" & RowFieldVal(rs11, "fig_660") & ",")
        Jsw.WriteLine("""ExpOnTrans"":" & RowFieldVal(rs11, "fig_661") & ",")
        Jsw.WriteLine("""TotalDedn"":" & RowFieldVal(rs11, "fig_2biv"))
        WriteJSON("},")

        ' The long-term side of SHR_OTH uses txt3 for the first three keys and txt4 less num5 for
        ' FullValueConsdOthUnqshr.
        rsStcg1.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStcg1.RecordCount > 0 Then
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rsStcg1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr"":" & Val(rsStcg1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA"":" & Val(rsStcg1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rsStcg1.Fields("txt4").Value & "") - num5 & ",")
        Else
            Jsw.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            Jsw.WriteLine("""FairMrktValueUnqshr"":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA"":0,")
            Jsw.WriteLine("""FullValueConsdOthUnqshr"":0,")
        End If
        rsStcg1.Close()
        ' numa3 and num5 come off the three long-term totals and come back in TotalAmtDeemedLtcg
        ' and PassThrIncNatureLTCG20Per. For fig_666 = 400000, numa3 = 50000 and num5 = 25000,
        ' BalanceCG is 325000.
        Jsw.WriteLine("""FullConsideration"":" & RowFieldVal(rs11, "fig_657") - numa3 - num5 & ",")
        Jsw.WriteLine("""BalanceCG"":" & RowFieldVal(rs11, "fig_666") - numa3 - num5 & ",")
        ' FillExDetJSON(5) writes between BalanceCG, which already ends with a comma, and
        ' CapgainonAssets, which has no leading comma, so anything it emits must end with its own
        ' comma.
        Call FillExDetJSON(5)
        Jsw.WriteLine("""CapgainonAssets"":" & RowFieldVal(rs11, "fig_2e") - numa3 - num5 & "")
        ' tltcg takes fig_2e gross, before numa3 and num5 are taken off.
        tltcg = tltcg + RowFieldVal(rs11, "fig_2e")
        WriteJSON("},")
        ' myvar2 separates array elements. It is empty before the first element and "," after it,
        ' so elements are joined by ",{" and the array gets no trailing comma.
        Dim myvar2 As String = ""

        ' This first open only tests whether L_2015_DEEM rows exist, to choose the flag. The
        ' recordset is closed at once and reopened with the same query just before the loop reads
        ' it.
        rsStcg1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsStcg1.RecordCount > 0 Then
            rsStcg1.Close()
            ' A "Y" flag opens the UnutilizedCg object and its array; an "N" flag writes only the
            ' flag line.
            Jsw.WriteLine("""UnutilizedLtcgFlag"":""Y"",")
            Jsw.WriteLine("""UnutilizedCg"":")
            WriteJSON("{")
            Jsw.WriteLine("""UnutilizedCgPrvYrDtls"":")
            WriteJSON("[")
            rsStcg1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            rsStcg1.MoveFirst()
            Do While Not rsStcg1.EOF()
                WriteJSON(myvar2 + "{")
                ' The text fields are written inside quotes as stored. YrInWhichAssetAcq keeps the
                ' first four characters of txt3, and AmtUtilized and AmtUnutilized are written raw
                ' rather than through Val.
                Jsw.WriteLine("""PrvYrInWhichAsstTrnsfrd"":""" & rsStcg1.Fields("txt1").Value & "" & """" & ",")
                Jsw.WriteLine("""SectionClmd"":""" & rsStcg1.Fields("txt2").Value & "" & """" & ",")
                Jsw.WriteLine("""YrInWhichAssetAcq"":""" & Mid((rsStcg1.Fields("txt3").Value & ""), 1, 4) & """" & ",")
                Jsw.WriteLine("""AmtUtilized"":" & rsStcg1.Fields("num2").Value & "" & ",")
                Jsw.WriteLine("""AmtUnutilized"":" & rsStcg1.Fields("num3").Value & "" & "")
                WriteJSON("}")
                rsStcg1.MoveNext()
                myvar2 = ","
            Loop
            WriteJSON("]")
            ' This closes UnutilizedCg with a comma, because the deemed LTCG keys follow.
            WriteJSON("},")
        Else
            Jsw.WriteLine("""UnutilizedLtcgFlag"":""N"",")
        End If
        rsStcg1.Close()

        ' AmtDeemedLtcg appears only when fig_3385 is positive, but TotalAmtDeemedLtcg is always
        ' written as fig_3385 plus numa3. For example, 0 + 50000 gives 50000 with AmtDeemedLtcg
        ' left out.
        If RowFieldVal(rs11, "fig_3385") > 0 Then Jsw.WriteLine("""AmtDeemedLtcg"":" & RowFieldVal(rs11, "fig_3385") & ",")
        Jsw.WriteLine("""TotalAmtDeemedLtcg"":" & RowFieldVal(rs11, "fig_3385") + numa3 & ",")
        ' PassThrIncNatureLTCG is num4 (the 112A part) plus num5 (the 20 percent part), the same
        ' two values written on the next lines.
        Jsw.WriteLine("""PassThrIncNatureLTCG"":" & num4 + num5 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCGUs112A"":" & num4 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG20Per"":" & num5 & ",")
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAALtcg"":0,")
        Jsw.WriteLine("""TotalAmtTaxUsDTAALtcg"":0,")
        ' After the pass-through keys, num4 joins quoteDObj, num2 joins pas3 and fig_3385 joins
        ' tltcg, so the loss set-off section sees gains and pass-through income together.
        quoteDObj = quoteDObj + num4
        pas3 = pas3 + num2
        tltcg = tltcg + RowFieldVal(rs11, "fig_3385")
        ' Both TotalLTCG and ret_cgain add pas1 to a stored total, for example fig_3400 = 600000
        ' and pas1 = 180000 give ret_cgain 780000. ret_cgain keeps its value for the closing keys
        ' after rs11 closes.
        Jsw.WriteLine("""TotalLTCG"":" & RowFieldVal(rs11, "fig_3390") + pas1 & "")
        ret_cgain = RowFieldVal(rs11, "fig_3400") + pas1
        rs11.Close()
        WriteJSON("},")
        ' tdeductcalimAmount sums AmtDeducted (num1) over every row of all four deduction arrays.
        Dim tdeductcalimAmount As Double = 0
        Jsw.WriteLine("""DeducClaimInfo"":")
        WriteJSON("{")
        ' Each of 54, 54B, 54EC and 54F runs its own query on txt1. An array is written only when
        ' rows exist, so empty sections are left out of DeducClaimInfo.
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54"":")
            WriteJSON("[")
            rs11.MoveFirst()
            ' Unlike the myvar2 loop, this loop picks the separator after MoveNext: "}" for the
            ' last row and "}," for the others.
            Do While Not rs11.EOF()
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs11.Fields("txt4").Value & "") & """" & ",")

                Jsw.WriteLine("""CostofNewResHouse"":" & Val(rs11.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(rs11.Fields("num3").Value & "") & ",")
                ' From 2024 the purchase and deposit dates both come from txt2 and are chosen by
                ' amount: DateofPurchase needs num2 > 0, and DepositDate, AccountNo and IFSC need
                ' num3 > 0. Before 2024 DateofPurchase is always written and the deposit keys
                ' never are. For 2024 with num2 = 0 and num3 = 100000, only the deposit keys
                ' appear.
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rs11.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rs11.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                    Jsw.WriteLine("""AccountNo"":""" & rs11.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & rs11.Fields("txt6").Value & "" & """" & ",")

                End If
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs11.Fields("num1").Value & "") & "")
                tdeductcalimAmount = tdeductcalimAmount + (Val(rs11.Fields("num1").Value & ""))
                rs11.MoveNext()
                If rs11.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs11.Close()
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54B"":")
            WriteJSON("[")
            rs11.MoveFirst()
            Do While Not rs11.EOF()
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs11.Fields("txt4").Value & "") & """" & ",")

                ' The 54B rows follow the same year and amount rules as 54, with CostofNewAgriLand
                ' in place of CostofNewResHouse.
                Jsw.WriteLine("""CostofNewAgriLand"":" & Val(rs11.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(rs11.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rs11.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rs11.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                    Jsw.WriteLine("""AccountNo"":""" & rs11.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & rs11.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs11.Fields("num1").Value & "") & "")
                tdeductcalimAmount = tdeductcalimAmount + (Val(rs11.Fields("num1").Value & ""))
                rs11.MoveNext()
                If rs11.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs11.Close()
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54EC"":")
            WriteJSON("[")
            rs11.MoveFirst()
            Do While Not rs11.EOF()
                WriteJSON("{")
                ' 54EC rows have no year-dependent keys; DateofInvestment always comes from txt2.
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs11.Fields("txt4").Value & "") & """" & ",")
                Jsw.WriteLine("""AmtInvested"":" & Val(rs11.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""DateofInvestment"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs11.Fields("num1").Value & "") & "")
                tdeductcalimAmount = tdeductcalimAmount + (Val(rs11.Fields("num1").Value & ""))
                rs11.MoveNext()
                If rs11.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs11.Close()
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54F"":")
            WriteJSON("[")
            rs11.MoveFirst()
            Do While Not rs11.EOF()
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer"":""" & MdaDate(rs11.Fields("txt4").Value & "") & """" & ",")
                Jsw.WriteLine("""CostofNewResHouse"":" & Val(rs11.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited"":" & Val(rs11.Fields("num3").Value & "") & ",")
                ' The 54F rows use the same date, deposit and account rules as the 54 rows.
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rs11.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(rs11.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate"":""" & MdaDate(rs11.Fields("txt2").Value & "") & """" & ",")
                    Jsw.WriteLine("""AccountNo"":""" & rs11.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC"":""" & rs11.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeducted"":" & Val(rs11.Fields("num1").Value & "") & "")
                tdeductcalimAmount = tdeductcalimAmount + (Val(rs11.Fields("num1").Value & ""))
                rs11.MoveNext()
                If rs11.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rs11.Close()

        ' TotDeductClaim is the running sum, or 0 when none of the four queries returned rows.
        Jsw.WriteLine("""TotDeductClaim"":" & tdeductcalimAmount & "")
        WriteJSON("},")

        Jsw.WriteLine("""CurrYrLosses"":")
        WriteJSON("{")
        Jsw.WriteLine("""InLossSetOff"":")
        WriteJSON("{")
        ' Each loss entry is the negated accumulator when it is below zero, and 0 otherwise, so
        ' sstcg = −25000 gives StclSetoffAppRate 25000. The 30 percent entry reads pas2.
        Jsw.WriteLine("""StclSetoff15Per"":" & IIf(pas3 < 0, pas3 * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & IIf(pas2 < 0, pas2 * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & IIf(sstcg < 0, sstcg * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":" & IIf(quoteDObj < 0, quoteDObj * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & IIf(tltcg < 0, tltcg * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")
        ' tr1 to tr5 total the set-off amounts read from the BCap2014 rows below, for the 15
        ' percent, 30 percent and applicable-rate short-term losses and the 10 percent and 20
        ' percent long-term losses.
        Dim tr1 As Double = 0
        Dim tr2 As Double = 0
        Dim tr3 As Double = 0
        Dim tr4 As Double = 0
        Dim tr5 As Double = 0
        'INSTCG 115
        Jsw.WriteLine("""InStcg15Per"":")
        WriteJSON("{")
        ' Income is pas3 floored at 0. A BCap2014_1 row supplies num3 as the applicable-rate loss
        ' set off against it, which is also added to tr3, so pas3 = 40000 with num3 = 15000 gives
        ' CurrYrCapGain 25000. CFIG1 takes that same net figure and is assigned only in that
        ' branch.
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(pas3 > 0, pas3, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":0,")
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then

            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs11.Fields("num3").Value & "") & ",")
            tr3 = tr3 + Val(rs11.Fields("num3").Value & "")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(pas3 > 0, pas3, 0) - Val(rs11.Fields("num3").Value & "") & "")
            CFIG1 = IIf(pas3 > 0, pas3, 0) - Val(rs11.Fields("num3").Value & "")
        Else
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(pas3 > 0, pas3, 0))
        End If
        rs11.Close()

        WriteJSON("},")

        Jsw.WriteLine("""InStcg30Per"":")
        WriteJSON("{")

        Jsw.WriteLine("""CurrYearIncome"":" & IIf(pas2 > 0, pas2, 0) & ",")
        Jsw.WriteLine("""StclSetoff15Per"":0,")
        Jsw.WriteLine("""StclSetoffAppRate"":0,")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""CurrYrCapGain"":" & IIf(pas2 > 0, pas2, 0))
        ' CFIG2 holds the same floored pas2 figure written as CurrYrCapGain.
        CFIG2 = IIf(pas2 > 0, pas2, 0)
        WriteJSON("},")

        Jsw.WriteLine("""InStcgAppRate"":")
        WriteJSON("{")

        ' Income is sstcg floored at 0. A BCap2014_3 row sets off num1 as the 15 percent loss,
        ' adds it to tr1, and gives CFIG3 the same net figure written as CurrYrCapGain.
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(sstcg > 0, sstcg, 0) & ",")
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then

            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs11.Fields("num1").Value & "") & ",")
            tr1 = tr1 + Val(rs11.Fields("num1").Value & "")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(sstcg > 0, sstcg, 0) - Val(rs11.Fields("num1").Value & "") & "")
            CFIG3 = IIf(sstcg > 0, sstcg, 0) - Val(rs11.Fields("num1").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(sstcg > 0, sstcg, 0))
        End If
        rs11.Close()

        WriteJSON("},")
        Jsw.WriteLine("""InStcgDTAARate"":")
        WriteJSON("{")

        Jsw.WriteLine("""CurrYearIncome"":0,")
        Jsw.WriteLine("""StclSetoff15Per"":0,")
        Jsw.WriteLine("""StclSetoff30Per"":0,")
        Jsw.WriteLine("""StclSetoffAppRate"":0,")
        Jsw.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        Jsw.WriteLine("""InLtcg10Per"":")
        WriteJSON("{")
        ' Income is quoteDObj floored at 0 plus pas1 unfloored. With a BCap2014_4 row, num1, num2,
        ' num3 and num5 are set off and join tr1, tr2, tr3 and tr5. For income 200000 with num1 =
        ' 10000 and num3 = 5000, CurrYrCapGain is 185000, and CFIG4 takes the same value.
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(quoteDObj > 0, quoteDObj, 0) + pas1 & ",")
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then

            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs11.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(rs11.Fields("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs11.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff20Per"":" & Val(rs11.Fields("num5").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            tr1 = tr1 + Val(rs11.Fields("num1").Value & "")
            tr2 = tr2 + Val(rs11.Fields("num2").Value & "")
            tr3 = tr3 + Val(rs11.Fields("num3").Value & "")
            tr5 = tr5 + Val(rs11.Fields("num5").Value & "")

            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(quoteDObj > 0, quoteDObj, 0) + pas1 - Val(rs11.Fields("num1").Value & "") - Val(rs11.Fields("num2").Value & "") - Val(rs11.Fields("num3").Value & "") - Val(rs11.Fields("num5").Value & "") & "")
            CFIG4 = IIf(quoteDObj > 0, quoteDObj, 0) + pas1 - Val(rs11.Fields("num1").Value & "") - Val(rs11.Fields("num2").Value & "") - Val(rs11.Fields("num3").Value & "") - Val(rs11.Fields("num5").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff20Per"":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(quoteDObj > 0, quoteDObj, 0) + pas1)
        End If
        rs11.Close()
        WriteJSON("},")
        Jsw.WriteLine("""InLtcg20Per"":")
        WriteJSON("{")
        ' Income is tltcg floored at 0. A BCap2014_5 row sets off num1 to num4, with num4 as the
        ' 10 percent long-term loss added to tr4, and CFIG5 takes the same net CurrYrCapGain.
        Jsw.WriteLine("""CurrYearIncome"":" & IIf(tltcg > 0, tltcg, 0) & ",")
        rs11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs11.RecordCount > 0 Then

            Jsw.WriteLine("""StclSetoff15Per"":" & Val(rs11.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""StclSetoff30Per"":" & Val(rs11.Fields("num2").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffAppRate"":" & Val(rs11.Fields("num3").Value & "") & ",")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff10Per"":" & Val(rs11.Fields("num4").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(tltcg > 0, tltcg, 0) - Val(rs11.Fields("num1").Value & "") - Val(rs11.Fields("num2").Value & "") - Val(rs11.Fields("num3").Value & "") - Val(rs11.Fields("num4").Value & "") & "")
            CFIG5 = IIf(tltcg > 0, tltcg, 0) - Val(rs11.Fields("num1").Value & "") - Val(rs11.Fields("num2").Value & "") - Val(rs11.Fields("num3").Value & "") - Val(rs11.Fields("num4").Value & "")
            tr1 = tr1 + Val(rs11.Fields("num1").Value & "")
            tr2 = tr2 + Val(rs11.Fields("num2").Value & "")
            tr3 = tr3 + Val(rs11.Fields("num3").Value & "")
            tr4 = tr4 + Val(rs11.Fields("num4").Value & "")

        Else
            Jsw.WriteLine("""StclSetoff15Per"":0,")
            Jsw.WriteLine("""StclSetoff30Per"":0,")
            Jsw.WriteLine("""StclSetoffAppRate"":0,")
            Jsw.WriteLine("""StclSetoffDTAARate"":0,")
            Jsw.WriteLine("""LtclSetOff10Per"":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate"":0,")
            Jsw.WriteLine("""CurrYrCapGain"":" & IIf(tltcg > 0, tltcg, 0))
        End If
        rs11.Close()

        WriteJSON("},")

        ' The DTAA rows, here and in the short-term block above, carry constant zeros.
        Jsw.WriteLine("""InLtcgDTAARate"":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome"":0,")
        Jsw.WriteLine("""StclSetoff15Per"":0,")
        Jsw.WriteLine("""StclSetoff30Per"":0,")
        Jsw.WriteLine("""StclSetoffAppRate"":0,")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":0,")
        Jsw.WriteLine("""LtclSetOff20Per"":0,")
        Jsw.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        ' TotLossSetOff reports the tr totals from the BCap2014 rows, which stay 0 for any type
        ' with no row.
        Jsw.WriteLine("""TotLossSetOff"":")
        WriteJSON("{")
        Jsw.WriteLine("""StclSetoff15Per"":" & tr1 & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & tr2 & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & tr3 & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":" & tr4 & ",")
        Jsw.WriteLine("""LtclSetOff20Per"":" & tr5 & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")
        ' Each remaining loss is the loss from InLossSetOff less the matching set-off total, or 0
        ' when the accumulator is not negative. sstcg = −25000 with tr3 = 15000 leaves 10000.
        Jsw.WriteLine("""LossRemainSetOff"":")
        WriteJSON("{")
        Jsw.WriteLine("""StclSetoff15Per"":" & IIf(pas3 < 0, pas3 * -1 - tr1, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per"":" & IIf(pas2 < 0, pas2 * -1 - tr2, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate"":" & IIf(sstcg < 0, sstcg * -1 - tr3, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate"":0,")
        Jsw.WriteLine("""LtclSetOff10Per"":" & IIf(quoteDObj < 0, quoteDObj * -1 - tr4, 0) & ",")

        Jsw.WriteLine("""LtclSetOff20Per"":" & IIf(tltcg < 0, tltcg * -1 - tr5, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("}")
        WriteJSON("},")

        ' ret_cgain is opened again for the accrual periods, with no count check, and stays open
        ' until the whole AccruOrRecOfCG object is written.
        rs11.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""AccruOrRecOfCG"":")
        WriteJSON("{")
        Jsw.WriteLine("""ShortTermUnder15Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' Only the first accrual period is floored at 0. The later periods are written as their value
        ' (0 for a Null field or when there is no ret_cgain row).
        Jsw.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rs11, "Fig_s1_5") > 0, RowFieldVal(rs11, "Fig_s1_5"), 0) & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs11, "Fig_s1_1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs11, "Fig_s1_2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs11, "Fig_s1_3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs11, "Fig_s1_4") & "")
        WriteJSON("}")
        WriteJSON("},")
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
        ' The applicable-rate periods read the Fig_s fields, with the same floor on the first
        ' period as the 15 percent block.
        Jsw.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rs11, "Fig_s1_c") > 0, RowFieldVal(rs11, "Fig_s1_c"), 0) & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs11, "Fig_s1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs11, "Fig_s2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs11, "Fig_s3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs11, "Fig_s4") & "")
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
        ' The 10 percent long-term periods read the Fig_l1_ fields and the 20 percent ones read
        ' the Fig_l fields; only the first period of each is floored.
        Jsw.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rs11, "Fig_l1_5") > 0, RowFieldVal(rs11, "Fig_l1_5"), 0) & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs11, "Fig_l1_1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs11, "Fig_l1_2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs11, "Fig_l1_3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs11, "Fig_l1_4") & "")
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""LongTermUnder20Per"":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange"":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rs11, "Fig_l1_c") > 0, RowFieldVal(rs11, "Fig_l1_c"), 0) & ",")
        Jsw.WriteLine("""Up16Of6To15Of9"":" & RowFieldVal(rs11, "Fig_l1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs11, "Fig_l2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs11, "Fig_l3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs11, "Fig_l4") & "")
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
        ' LongTermUnderDTAARate closes without a comma because the year-gated VDA block writes its
        ' own leading comma. Before 2023 it is the last member of AccruOrRecOfCG.
        WriteJSON("}")
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            Jsw.WriteLine(",""VDATrnsfGainsUnder30Per"":")
            WriteJSON("{")
            Jsw.WriteLine("""DateRange"":")
            WriteJSON("{")
            Jsw.WriteLine("""Upto15Of6"":0,")
            Jsw.WriteLine("""Up16Of6To15Of9"":0,")
            Jsw.WriteLine("""Up16Of9To15Of12"":0,")
            Jsw.WriteLine("""Up16Of12To15Of3"":0,")
            ' GLVDAC is placed only in the last period; the four earlier periods are constant
            ' zeros.
            Jsw.WriteLine("""Up16Of3To31Of3"":" & GLVDAC)
            WriteJSON("}")
            WriteJSON("}")
        End If
        WriteJSON("},")
        rs11.Close()
        ' From 2023, SumOfCGIncm is ret_cgain floored at 0 and IncChargeableHeadCapGain is
        ' ret_cgain plus GLVDAC floored at 0, so ret_cgain = −5000 with GLVDAC = 20000 gives 0 and
        ' 15000. Earlier years write ret_cgain as is.
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            Jsw.WriteLine("""SumOfCGIncm"":" & IIf(ret_cgain > 0, ret_cgain, 0) & ",")
            Jsw.WriteLine("""IncmFromVDATrnsf"":" & GLVDAC & ",")
            Jsw.WriteLine("""IncChargeableHeadCapGain"":" & IIf(ret_cgain + GLVDAC > 0, ret_cgain + GLVDAC, 0))
        Else
            Jsw.WriteLine("""IncChargeableHeadCapGain"":" & ret_cgain)
        End If
        ' This closes the ScheduleCG object with a trailing comma, so the caller must write
        ' another property after it.
        WriteJSON("},")

    End Sub

End Class

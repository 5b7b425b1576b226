' Builds the capital-gains part of the return JSON, the "ScheduleCGFor23" object, from efile rows
' selected by client code and row type and from the client's single ret_cgain row. Keys and values
' go straight to Jsw, and brackets go through WriteJSON. SchCGJSON writes its sections in a fixed
' order: short-term gains, long-term gains, deduction claims, current-year loss set-off, quarterly
' accrual and the schedule total. Running totals built in the gain sections feed the later loss
' figures. The form-level Net54F is reset, grown by each DeductionUs54F amount and then drawn down
' by the section 54F claims, while CFIG1 to CFIG5 are assigned and GLVDAC is read as shared form
' state.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Writes one complete member into an object the caller has already opened; the final "},"
    ''' means a further sibling member is expected after it.
    ''' </summary>
    Private Sub SchCGJSON()
        ' Net54F is reset because every DeductionUs54F written below adds to it, and the section
        ' 54F claim loop then caps its deductions by what has accumulated.
        Net54F = 0

        ' GSTCG collects applicable-rate short-term gains and GLTCG the 20% long-term gains; a
        ' negative total is later reported as a loss in InLossSetOff and LossRemainSetOff.
        Dim GLTCG As Double
        Dim GSTCG As Double

        ' GLTCG112 holds the proviso-112 gain from the OLDCAP1 row and GNLTCG the figure reported
        ' as the schedule total.
        Dim GLTCG112 As Double
        Dim GNLTCG As Double

        ' GLTAG collects section 112A gains (ret_cgain fig_3e plus the pass-through NUM4) and
        ' drives the 10% long-term columns.
        Dim GLTAG As Double

        ' GSTCG15 and GSTCG30 feed the 15% and 30% short-term columns of the loss set-off part.
        Dim GSTCG15 As Double
        Dim GSTCG30 As Double

        ' Doubling each single quote keeps the client code valid inside the quoted SQL literals of
        ' every query below; for example A'B becomes A''B.
        Dim CodeSql As String = Replace(Trim(mdMain.Glcode), "'", "''")

        Dim RecLand As New Recordset
        ' A client-side cursor makes RecordCount return the real row count, which each
        ' "RecordCount > 0" test below depends on.
        RecLand.CursorLocation = CursorLocationEnum.adUseClient

        ' NUM1 to NUM5 hold the pass-through figures from the PTIINC row and stay 0 when the
        ' client has no such row.
        Dim NUM5 As Double
        Dim NUM3 As Double
        Dim NUM4 As Double
        Dim NUM1 As Double
        Dim NUM2 As Double

        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'PTIINC'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)


        ' Only the first PTIINC row is read; Val on a field joined with "" turns a Null or empty
        ' field into 0.
        If RecLand.RecordCount > 0 Then
            RecLand.MoveFirst()

            NUM1 = Val(RecLand.Fields("num1").Value & "")
            NUM2 = Val(RecLand.Fields("num2").Value & "")
            NUM3 = Val(RecLand.Fields("num3").Value & "")
            NUM4 = Val(RecLand.Fields("num4").Value & "")

            NUM5 = Val(RecLand.Fields("num5").Value & "")

        End If
        RecLand.Close()

        Dim RecLand1 As New Recordset
        RecLand1.CursorLocation = CursorLocationEnum.adUseClient

        ' SLESS sums num3 over the L_2015_DEEM rows and LLESS over the S_2015_DEEM rows. LLESS is
        ' later deducted from the short-term other-asset figures and SLESS from the long-term
        ' ones, and each is added back into the matching deemed-gain total.
        Dim SLESS As Double
        Dim LLESS As Double
        RecLand1.Open("select sum(num3) as [TTT] from efile where code = '" & CodeSql & "' and type = 'L_2015_DEEM'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' A SUM query without grouping returns exactly one row, so this test passes and MoveLast
        ' lands on that row; with no matching rows the sum is Null and Val makes it 0.
        If RecLand1.RecordCount > 0 Then
            RecLand1.MoveLast()
            SLESS = Val(RecLand1.Fields("ttt").Value & "")
        End If
        ' RecLand1 is closed before each reopen because an ADO Recordset cannot be opened while it
        ' is already open; every later reuse of RecLand and RecLand1 follows the same
        ' close-then-open order.
        RecLand1.Close()
        RecLand1.Open("select sum(num3) as [TTT] from efile where code = '" & CodeSql & "' and type = 'S_2015_DEEM'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand1.RecordCount > 0 Then
            RecLand1.MoveLast()
            LLESS = Val(RecLand1.Fields("ttt").Value & "")
        End If
        RecLand1.Close()


        ' Each member line ends in a comma unless it is the last in its object, so adding or
        ' removing a member means adjusting the comma on its neighbour.
        Jsw.WriteLine("""ScheduleCGFor23"":")
        WriteJSON("{")

        Jsw.WriteLine("""ShortTermCapGainFor23"":")
        WriteJSON("{")
        ' The amount returned by LandCAP("S") starts the applicable-rate short-term total before
        ' the other-asset gain is added.
        GSTCG = GSTCG + LandCAP("S")
        ' The EquityMFonSTT array is written only when an NCAP1 row exists. Cost and consideration
        ' come from the first NCAP1 row, and the total deduction, balance, loss and gain come from
        ' the first NCAP2 row.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'NCAP1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            RecLand1.Open("select * from efile where code = '" & CodeSql & "' and type = 'NCAP2'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

            Jsw.WriteLine("""EquityMFonSTT"":")
            WriteJSON("[")
            WriteJSON("{")
            Jsw.WriteLine("""EquityMFonSTTDtls"":")
            WriteJSON("{")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            ' The txt columns hold numbers as text, and Val parses them, giving 0 for text that
            ' does not start with a number.
            Jsw.WriteLine("""AquisitCost""" & ":" & Val(RecLand.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost""" & ":" & Val(RecLand.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""ExpOnTrans""" & ":" & Val(RecLand.Fields("num1").Value & "") & ",")
            Jsw.WriteLine("""TotalDedn""" & ":" & Val(RecLand1.Fields("txt1").Value & ""))
            WriteJSON("},")
            Jsw.WriteLine("""FullConsideration""" & ":" & Val(RecLand.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""BalanceCG""" & ":" & Val(RecLand1.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""LossSec94of7Or94of8""" & ":" & Val(RecLand1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""CapgainonAssets""" & ":" & Val(RecLand1.Fields("num1").Value & ""))

            ' The equity fund gain from NCAP2 num1 goes into the 15% short-term total rather than
            ' into GSTCG.
            GSTCG15 = GSTCG15 + Val(RecLand1.Fields("num1").Value & "")
            WriteJSON("},")
            Jsw.WriteLine("""MFSectionCode"":""1A""")
            WriteJSON("}")
            WriteJSON("],")

            RecLand1.Close()
        End If
        RecLand.Close()
        ' The non-resident blocks are always written with zeros so the object keeps its full set
        ' of keys.
        Jsw.WriteLine("""NRITransacSec48Dtl"":")
        WriteJSON("{")
        Jsw.WriteLine("""NRItaxSTTPaid""" & ":0,")
        Jsw.WriteLine("""NRItaxSTTNotPaid""" & ":0")
        WriteJSON("},")
        Jsw.WriteLine("""NRISecur115AD"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost""" & ":0,")
        Jsw.WriteLine("""ImproveCost""" & ":0,")
        Jsw.WriteLine("""ExpOnTrans""" & ":0,")
        Jsw.WriteLine("""TotalDedn""" & ":0")
        WriteJSON("},")
        Jsw.WriteLine("""FullValueConsdRecvUnqshr""" & ":0,")
        Jsw.WriteLine("""FairMrktValueUnqshr""" & ":0,")
        Jsw.WriteLine("""FullValueConsdSec50CA""" & ":0,")
        Jsw.WriteLine("""FullValueConsdOthUnqshr""" & ":0,")
        Jsw.WriteLine("""FullConsideration""" & ":0,")
        Jsw.WriteLine("""BalanceCG""" & ":0,")
        Jsw.WriteLine("""LossSec94of7Or94of8""" & ":0,")
        Jsw.WriteLine("""CapgainonAssets""" & ":0")
        WriteJSON("},")
        ' RecLand stays open on the ret_cgain row until the short-term section ends; RowFieldVal
        ' gives 0 for each field when there is no row, so SaleOnOtherAssets is always written.
        RecLand.Open("select * from ret_cgain where code = '" & CodeSql & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        Jsw.WriteLine("""SaleOnOtherAssets"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost""" & ":" & RowFieldVal(RecLand, "fig_609") & ",")
        Jsw.WriteLine("""ImproveCost""" & ":" & RowFieldVal(RecLand, "fig_610") & ",")
        Jsw.WriteLine("""ExpOnTrans""" & ":" & RowFieldVal(RecLand, "fig_611") & ",")
        Jsw.WriteLine("""TotalDedn""" & ":" & RowFieldVal(RecLand, "fig_biv"))
        WriteJSON("},")


        ' Values come from the first SHR_OTH row, with txt1 used for three keys and txt2 for the
        ' fourth; with no row all four are written as 0.
        RecLand1.Open("select * from efile  where code  = '" & CodeSql & "' and  type  = 'SHR_OTH'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand1.RecordCount > 0 Then
            Jsw.WriteLine("""FullValueConsdRecvUnqshr""" & ":" & Val(RecLand1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr""" & ":" & Val(RecLand1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA""" & ":" & Val(RecLand1.Fields("txt1").Value & "") & ",")
            ' In VB, & binds more loosely than -, so NUM3 is subtracted before the number becomes
            ' text; txt2 = 50000 and NUM3 = 2000 give "FullValueConsdOthUnqshr":48000,.
            Jsw.WriteLine("""FullValueConsdOthUnqshr""" & ":" & Val(RecLand1.Fields("txt2").Value & "") - NUM3 & ",")
        Else
            Jsw.WriteLine("""FullValueConsdRecvUnqshr""" & ":0,")
            Jsw.WriteLine("""FairMrktValueUnqshr""" & ":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA""" & ":0,")
            Jsw.WriteLine("""FullValueConsdOthUnqshr""" & ":0,")
        End If
        RecLand1.Close()

        ' LLESS and NUM3 are taken off the consideration, balance and gain alike; fig_607 =
        ' 100000, LLESS = 5000 and NUM3 = 2000 give FullConsideration 93000.
        Jsw.WriteLine("""FullConsideration""" & ":" & RowFieldVal(RecLand, "fig_607") - LLESS - NUM3 & ",")
        Jsw.WriteLine("""BalanceCG""" & ":" & RowFieldVal(RecLand, "fig_616") - LLESS - NUM3 & ",")
        Jsw.WriteLine("""LossSec94of7Or94of8""" & ":" & RowFieldVal(RecLand, "fig_947") & ",")
        Jsw.WriteLine("""CapgainonAssets""" & ":" & RowFieldVal(RecLand, "fig_2f") - LLESS - NUM3)
        WriteJSON("},")
        ' The running total takes the unreduced fig_2f, not the reduced gain just written.
        GSTCG = GSTCG + RowFieldVal(RecLand, "fig_2f")
        ' The deemed short-term total adds LLESS back to fig_3255, and fig_3255 itself is also
        ' added to GSTCG further down.
        Jsw.WriteLine("""TotalAmtDeemedStcg""" & ":" & RowFieldVal(RecLand, "fig_3255") + LLESS & ",")

        ' Pass-through short-term income is NUM2 + NUM3, split as NUM2 at 15% and NUM3 at the
        ' applicable rate; NUM2 reaches GSTCG15 only near the end of the long-term section.
        Jsw.WriteLine("""PassThrIncNatureSTCG""" & ":" & NUM2 + NUM3 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG15Per""" & ":" & NUM2 & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCG30Per""" & ":" & "0" & ",")
        Jsw.WriteLine("""PassThrIncNatureSTCGAppRate""" & ":" & NUM3 & ",")
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAAStcg""" & ":0,")
        Jsw.WriteLine("""TotalAmtTaxUsDTAAStcg""" & ":0,")
        ' TotalSTCG is copied from fig_3260 rather than summed from the figures above.
        Jsw.WriteLine("""TotalSTCG""" & ":" & RowFieldVal(RecLand, "fig_3260") & "")
        GSTCG = GSTCG + RowFieldVal(RecLand, "fig_3255")
        RecLand.Close()
        WriteJSON("},")


        Jsw.WriteLine("""LongTermCapGain23"":")
        WriteJSON("{")
        ' LandCAP("L") seeds the 20% long-term total just as the short-term call seeded GSTCG.
        GLTCG = GLTCG + LandCAP("L")
        ' The bonds block is always written, as zeros when no Cap2014_3 row exists; its num7 adds
        ' to Net54F and num8 to GLTCG.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Jsw.WriteLine("""SaleofBondsDebntr"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost""" & ":" & RowFieldVal(RecLand, "num2") & ",")
        Jsw.WriteLine("""ImproveCost""" & ":" & RowFieldVal(RecLand, "num3") & ",")
        Jsw.WriteLine("""ExpOnTrans""" & ":" & RowFieldVal(RecLand, "num4") & ",")
        Jsw.WriteLine("""TotalDedn""" & ":" & RowFieldVal(RecLand, "num5"))
        WriteJSON("},")
        Jsw.WriteLine("""FullConsideration""" & ":" & RowFieldVal(RecLand, "num1") & ",")
        Jsw.WriteLine("""BalanceCG""" & ":" & RowFieldVal(RecLand, "num6") & ",")
        Jsw.WriteLine("""DeductionUs54F""" & ":" & RowFieldVal(RecLand, "num7") & ",")
        Net54F = Net54F + RowFieldVal(RecLand, "num7")
        Jsw.WriteLine("""CapgainonAssets""" & ":" & RowFieldVal(RecLand, "num8"))


        GLTCG = GLTCG + RowFieldVal(RecLand, "num8")
        WriteJSON("},")
        RecLand.Close()


        ' Proviso112Applicable holds one entry built from the first OLDCAP1 row and is left out
        ' when there is none. BalanceCG is txt1 minus txt2, so 80000 and 30000 give 50000.
        RecLand1.Open("select * from efile where code = '" & CodeSql & "' and type = 'OLDCAP1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand1.RecordCount > 0 Then

            Jsw.WriteLine("""Proviso112Applicable"":")
            WriteJSON("[")

            WriteJSON("{")
            Jsw.WriteLine("""Proviso112Applicabledtls"":")
            WriteJSON("{")
            Jsw.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            Jsw.WriteLine("""AquisitCost""" & ":" & Val(RecLand1.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""ImproveCost""" & ":0,")
            Jsw.WriteLine("""ExpOnTrans""" & ":0,")
            Jsw.WriteLine("""TotalDedn""" & ":" & Val(RecLand1.Fields("txt2").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""FullConsideration""" & ":" & Val(RecLand1.Fields("txt1").Value & "") & ",")
            Jsw.WriteLine("""BalanceCG""" & ":" & Val(RecLand1.Fields("txt1").Value & "") - Val(RecLand1.Fields("txt2").Value & "") & ",")
            Jsw.WriteLine("""DeductionUs54F""" & ":" & Val(RecLand1.Fields("txt3").Value & "") & ",")
            Net54F = Net54F + Val(RecLand1.Fields("txt3").Value & "")
            Jsw.WriteLine("""CapgainonAssets""" & ":" & Val(RecLand1.Fields("txt4").Value & "") & "")
            WriteJSON("},")
            Jsw.WriteLine("""Proviso112SectionCode""" & ":""22""")
            ' GLTCG112 is assigned rather than added, so it carries only this row's gain. It is
            ' later added to the 10% income and to TotalLTCG and GNLTCG.
            GLTCG112 = Val(RecLand1.Fields("txt4").Value & "")
            WriteJSON("}")


            WriteJSON("],")


        End If
        RecLand1.Close()
        RecLand.Open("select * from ret_cgain where code = '" & CodeSql & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no ret_cgain row, the 112A block is still written with zeros, so the key is always
        ' present.
        If RecLand.RecordCount = 0 Then


            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            Jsw.WriteLine("""BalanceCG""" & ":0,")
            Jsw.WriteLine("""DeductionUs54F""" & ":0,")
            Jsw.WriteLine("""CapgainonAssets""" & ":0")
            WriteJSON("},")
        Else

            Jsw.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")

            Jsw.WriteLine("""BalanceCG""" & ":" & Val(RecLand.Fields("fig_3365").Value & "") & ",")
            Jsw.WriteLine("""DeductionUs54F""" & ":" & Val(RecLand.Fields("fig_3d").Value & "") & ",")

            ' The 112A deduction adds to Net54F, and its gain goes to GLTAG, the 10% total, rather
            ' than to GLTCG.
            Net54F = Net54F + Val(RecLand.Fields("fig_3d").Value & "")
            Jsw.WriteLine("""CapgainonAssets""" & ":" & Val(RecLand.Fields("fig_3e").Value & ""))

            GLTAG = GLTAG + Val(RecLand.Fields("fig_3e").Value & "")

            WriteJSON("},")

        End If
        RecLand.Close()

        Jsw.WriteLine("""NRIProvisoSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""LTCGWithoutBenefit""" & ":0,")
        Jsw.WriteLine("""DeductionUs54F""" & ":0,")
        Jsw.WriteLine("""BalanceCG""" & ":0")
        WriteJSON("},")

        Jsw.WriteLine("""NRISaleOfEquityShareUs112A"":")
        WriteJSON("{")
        Jsw.WriteLine("""BalanceCG""" & ":0,")
        Jsw.WriteLine("""DeductionUs54F""" & ":0,")
        Jsw.WriteLine("""CapgainonAssets""" & ":0")
        WriteJSON("},")

        Jsw.WriteLine("""NRISaleofForeignAsset"":")
        WriteJSON("{")
        Jsw.WriteLine("""SaleonSpecAsset""" & ":0,")
        Jsw.WriteLine("""DednSpecAssetus115""" & ":0,")
        Jsw.WriteLine("""BalonSpeciAsset""" & ":0,")
        Jsw.WriteLine("""SaleOtherSpecAsset""" & ":0,")
        Jsw.WriteLine("""DednOtherSpecAssetus115""" & ":0,")
        Jsw.WriteLine("""BalOtherthanSpecAsset""" & ":0")
        WriteJSON("},")

        ' ret_cgain is opened again and stays open through the deemed-gain and TotalLTCG lines,
        ' which read from it.
        RecLand.Open("select * from ret_cgain where code = '" & CodeSql & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        Jsw.WriteLine("""SaleofAssetNA"":")
        WriteJSON("{")
        Jsw.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        Jsw.WriteLine("""AquisitCost""" & ":" & RowFieldVal(RecLand, "fig_659") & ",")
        Jsw.WriteLine("""ImproveCost""" & ":" & RowFieldVal(RecLand, "fig_660") & ",")
        Jsw.WriteLine("""ExpOnTrans""" & ":" & RowFieldVal(RecLand, "fig_661") & ",")
        Jsw.WriteLine("""TotalDedn""" & ":" & RowFieldVal(RecLand, "fig_2biv"))
        WriteJSON("},")

        RecLand1.Open("select * from efile  where code  = '" & CodeSql & "' and  type  = 'SHR_OTH'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand1.RecordCount > 0 Then
            Jsw.WriteLine("""FullValueConsdRecvUnqshr""" & ":" & Val(RecLand1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""FairMrktValueUnqshr""" & ":" & Val(RecLand1.Fields("txt3").Value & "") & ",")
            Jsw.WriteLine("""FullValueConsdSec50CA""" & ":" & Val(RecLand1.Fields("txt3").Value & "") & ",")
            ' Here txt3 fills three keys, and txt4 less the pass-through NUM5 fills the fourth.
            Jsw.WriteLine("""FullValueConsdOthUnqshr""" & ":" & Val(RecLand1.Fields("txt4").Value & "") - NUM5 & ",")
        Else
            Jsw.WriteLine("""FullValueConsdRecvUnqshr""" & ":0,")
            Jsw.WriteLine("""FairMrktValueUnqshr""" & ":0,")
            Jsw.WriteLine("""FullValueConsdSec50CA""" & ":0,")
            Jsw.WriteLine("""FullValueConsdOthUnqshr""" & ":0,")
        End If
        RecLand1.Close()



        ' SLESS and NUM5 reduce the consideration, balance and gain; fig_657 = 200000, SLESS =
        ' 10000 and NUM5 = 4000 give 186000.
        Jsw.WriteLine("""FullConsideration""" & ":" & RowFieldVal(RecLand, "fig_657") - SLESS - NUM5 & ",")
        Jsw.WriteLine("""BalanceCG""" & ":" & RowFieldVal(RecLand, "fig_666") - SLESS - NUM5 & ",")
        Jsw.WriteLine("""DeductionUs54F""" & ":" & RowFieldVal(RecLand, "fig_2d") & ",")
        Net54F = Net54F + RowFieldVal(RecLand, "fig_2d")
        Jsw.WriteLine("""CapgainonAssets""" & ":" & RowFieldVal(RecLand, "fig_2e") - SLESS - NUM5)
        ' As with fig_2f, GLTCG takes the unreduced fig_2e.
        GLTCG = GLTCG + RowFieldVal(RecLand, "fig_2e")
        WriteJSON("},")

        Dim OJN As String = ""
        ' This first open only tests whether any L_2015_DEEM row exists; the recordset is closed
        ' and reopened so that the loop starts from the first row in num1 order.
        RecLand1.Open("select * from efile where code = '" & CodeSql & "' and type = 'L_2015_DEEM' order by num1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand1.RecordCount > 0 Then
            RecLand1.Close()


            Jsw.WriteLine("""UnutilizedLtcgFlag""" & ":""Y"",")


            Jsw.WriteLine("""UnutilizedCg"":")
            WriteJSON("{")
            Jsw.WriteLine("""UnutilizedCgPrvYrDtls"":")
            WriteJSON("[")

            RecLand1.Open("select * from efile where code = '" & CodeSql & "' and type = 'L_2015_DEEM' order by num1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            RecLand1.MoveFirst()

            Do While RecLand1.EOF = False
                ' OJN is empty for the first entry and "," afterwards, so entries are separated
                ' without a trailing comma after the last one.
                WriteJSON(OJN & "{")
                Jsw.WriteLine("""PrvYrInWhichAsstTrnsfrd""" & ":""" & RecLand1.Fields("txt1").Value & "" & """" & ",")
                Jsw.WriteLine("""SectionClmd""" & ":""" & RecLand1.Fields("txt2").Value & "" & """" & ",")
                ' YrInWhichAssetAcq is written only when txt3 is not empty, and it takes txt3's
                ' first four characters.
                If Mid(RecLand1.Fields("txt3").Value & "", 1, 4) <> "" Then

                    Jsw.WriteLine("""YrInWhichAssetAcq""" & ":""" & Mid(RecLand1.Fields("txt3").Value & "", 1, 4) & """,")

                End If
                Jsw.WriteLine("""AmtUtilized""" & ":" & RecLand1.Fields("num2").Value & "" & ",")
                Jsw.WriteLine("""AmtUnutilized""" & ":" & RecLand1.Fields("num3").Value & "")


                WriteJSON("}")

                RecLand1.MoveNext()
                OJN = ","

            Loop
            WriteJSON("]")
            WriteJSON("},")


        Else
            Jsw.WriteLine("""UnutilizedLtcgFlag""" & ":""N"",")

        End If
        RecLand1.Close()

        ' AmtDeemedLtcg is left out when fig_3385 is zero or negative, but TotalAmtDeemedLtcg is
        ' always written as fig_3385 plus SLESS.
        If RowFieldVal(RecLand, "fig_3385") > 0 Then
            Jsw.WriteLine("""AmtDeemedLtcg""" & ":" & RowFieldVal(RecLand, "fig_3385") & ",")
        End If

        Jsw.WriteLine("""TotalAmtDeemedLtcg""" & ":" & RowFieldVal(RecLand, "fig_3385") + SLESS & ",")

        ' Pass-through long-term income is NUM4 + NUM5, with NUM4 under 112A and NUM5 at 20%; NUM4
        ' is also added to GLTAG just below.
        Jsw.WriteLine("""PassThrIncNatureLTCG""" & ":" & NUM4 + NUM5 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCGUs112A""" & ":" & NUM4 & ",")
        Jsw.WriteLine("""PassThrIncNatureLTCG20Per""" & ":" & NUM5 & ",")
        Jsw.WriteLine("""TotalAmtNotTaxUsDTAALtcg""" & ":0,")
        Jsw.WriteLine("""TotalAmtTaxUsDTAALtcg""" & ":0,")
        GLTAG = GLTAG + NUM4
        ' NUM2 joins GSTCG15 after the short-term block was written, so the pass-through 15%
        ' income reaches only the loss set-off figures.
        GSTCG15 = GSTCG15 + NUM2
        GLTCG = GLTCG + RowFieldVal(RecLand, "fig_3385")
        ' TotalLTCG and GNLTCG both add the proviso-112 gain to their own ret_cgain figure.
        Jsw.WriteLine("""TotalLTCG""" & ":" & RowFieldVal(RecLand, "fig_3390") + GLTCG112)
        GNLTCG = RowFieldVal(RecLand, "fig_3400") + GLTCG112

        RecLand.Close()
        WriteJSON("},")
        Dim sumClaim As Double

        sumClaim = 0
        ' sumClaim totals AmtDeducted across the four claim arrays and becomes TotDeductClaim;
        ' each array is written only when its section has rows.
        Jsw.WriteLine("""DeducClaimInfo"":")

        WriteJSON("{")
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4' and txt1='54' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54""" & ":")
            WriteJSON("[")
            RecLand.MoveFirst()
            Do While RecLand.EOF = False
                WriteJSON("{")
                ' The transfer date comes from txt4 and passes through mdMain.MdaDate before being
                ' quoted.
                Jsw.WriteLine("""DateofTransfer""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt4").Value & "") & """,")
                Jsw.WriteLine("""CostofNewResHouse""" & ":" & Val(RecLand.Fields("num2").Value & "") & ",")

                Jsw.WriteLine("""AmtDeposited""" & ":" & Val(RecLand.Fields("num3").Value & "") & ",")

                ' Val(Mid(Glyear, 1, 4)) reads the leading four characters of the year as a
                ' number. DateofPurchase appears before 2024 or whenever a cost is given, and from
                ' 2024 a positive deposit adds DepositDate, AccountNo and IFSC; both dates use
                ' txt2. For 2024 with num2 = 0 and num3 = 5000, only the deposit fields are
                ' written.
                If Val(Mid(mdMain.Glyear, 1, 4)) < 2024 Or Val(RecLand.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")
                If Val(Mid(mdMain.Glyear, 1, 4)) >= 2024 And Val(RecLand.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")

                    Jsw.WriteLine("""AccountNo""" & ":""" & RecLand.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC""" & ":""" & RecLand.Fields("txt6").Value & "" & """" & ",")
                End If
                ' AmtDeducted is written last without a comma, because it closes the entry.
                Jsw.WriteLine("""AmtDeducted""" & ":" & Val(RecLand.Fields("num1").Value & "") & "")
                sumClaim = sumClaim + Val(RecLand.Fields("num1").Value & "")
                RecLand.MoveNext()
                ' Testing EOF after MoveNext decides whether the entry just finished needs a
                ' trailing comma.
                If RecLand.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop

            WriteJSON("],")
        End If
        RecLand.Close()

        ' Same layout and year tests as section 54, with CostofNewAgriLand in place of
        ' CostofNewResHouse.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54B""" & ":")
            WriteJSON("[")
            RecLand.MoveFirst()
            Do While RecLand.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt4").Value & "") & """,")
                Jsw.WriteLine("""CostofNewAgriLand""" & ":" & Val(RecLand.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""AmtDeposited""" & ":" & Val(RecLand.Fields("num3").Value & "") & ",")
                If Val(Mid(mdMain.Glyear, 1, 4)) < 2024 Or Val(RecLand.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")
                If Val(Mid(mdMain.Glyear, 1, 4)) >= 2024 And Val(RecLand.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")

                    Jsw.WriteLine("""AccountNo""" & ":""" & RecLand.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC""" & ":""" & RecLand.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeducted""" & ":" & Val(RecLand.Fields("num1").Value & "") & "")
                sumClaim = sumClaim + Val(RecLand.Fields("num1").Value & "")
                RecLand.MoveNext()
                If RecLand.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("],")

        End If
        RecLand.Close()

        ' Section 54EC entries carry only the amount and date of investment, with no deposit or
        ' year test.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54EC""" & ":")
            WriteJSON("[")
            RecLand.MoveFirst()
            Do While RecLand.EOF = False

                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt4").Value & "") & """,")
                Jsw.WriteLine("""AmtInvested""" & ":" & Val(RecLand.Fields("num2").Value & "") & ",")
                Jsw.WriteLine("""DateofInvestment""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")

                Jsw.WriteLine("""AmtDeducted""" & ":" & Val(RecLand.Fields("num1").Value & "") & "")
                sumClaim = sumClaim + Val(RecLand.Fields("num1").Value & "")
                RecLand.MoveNext()
                If RecLand.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")

        End If
        RecLand.Close()

        ' Section 54F deductions are capped by the Net54F gathered from every DeductionUs54F
        ' above.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""DeducClaimDtlsUs54F""" & ":")
            WriteJSON("[")
            RecLand.MoveFirst()
            Do While RecLand.EOF = False
                WriteJSON("{")
                Jsw.WriteLine("""DateofTransfer""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt4").Value & "") & """,")

                Jsw.WriteLine("""CostofNewResHouse""" & ":" & Val(RecLand.Fields("num2").Value & "") & ",")
                If Val(Mid(mdMain.Glyear, 1, 4)) < 2024 Or Val(RecLand.Fields("num2").Value & "") > 0 Then Jsw.WriteLine("""DateofPurchase""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")
                If Val(Mid(mdMain.Glyear, 1, 4)) >= 2024 And Val(RecLand.Fields("num3").Value & "") > 0 Then
                    Jsw.WriteLine("""DepositDate""" & ":""" & mdMain.MdaDate(RecLand.Fields("txt2").Value & "") & """,")

                    Jsw.WriteLine("""AccountNo""" & ":""" & RecLand.Fields("txt5").Value & "" & """" & ",")
                    Jsw.WriteLine("""IFSC""" & ":""" & RecLand.Fields("txt6").Value & "" & """" & ",")
                End If
                Jsw.WriteLine("""AmtDeposited""" & ":" & Val(RecLand.Fields("num3").Value & "") & ",")
                ' AmtDeducted is the claimed num1 while Net54F exceeds it, otherwise the Net54F
                ' that remains. With Net54F = 100000 and claims of 70000 then 50000, the first
                ' writes 70000 and leaves 30000, and the second writes 30000. When the two are
                ' equal, the else branch writes the same amount.
                If Net54F - Val(RecLand.Fields("num1").Value & "") > 0 Then
                    Jsw.WriteLine("""AmtDeducted""" & ":" & Val(RecLand.Fields("num1").Value & "") & "")
                Else
                    Jsw.WriteLine("""AmtDeducted""" & ":" & Net54F & "")
                End If
                If Net54F - Val(RecLand.Fields("num1").Value & "") > 0 Then
                    sumClaim = sumClaim + Val(RecLand.Fields("num1").Value & "")
                Else
                    sumClaim = sumClaim + Net54F
                End If
                ' Net54F is lowered by the full claim and floored at 0, so once it is used up,
                ' later rows deduct nothing.
                Net54F = Net54F - Val(RecLand.Fields("num1").Value & "")
                If Net54F < 0 Then Net54F = 0
                RecLand.MoveNext()
                If RecLand.EOF = True Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")

        End If
        RecLand.Close()

        ' TotDeductClaim is the last member of DeducClaimInfo, so it has no trailing comma.
        Jsw.WriteLine("""TotDeductClaim""" & ":" & sumClaim)

        WriteJSON("},")

        Jsw.WriteLine("""CurrYrLosses"":")
        WriteJSON("{")
        Jsw.WriteLine("""InLossSetOff"":")
        WriteJSON("{")
        ' Each loss column shows the size of a negative running total and 0 for a positive one;
        ' GSTCG = -12000 gives StclSetoffAppRate 12000.
        Jsw.WriteLine("""StclSetoff15Per""" & ":" & IIf(GSTCG15 < 0, GSTCG15 * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per""" & ":" & IIf(GSTCG30 < 0, GSTCG30 * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate""" & ":" & IIf(GSTCG < 0, GSTCG * -1, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
        Jsw.WriteLine("""LtclSetOff10Per""" & ":" & IIf(GLTAG < 0, GLTAG * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per""" & ":" & IIf(GLTCG < 0, GLTCG * -1, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0")
        WriteJSON("},")
        ' These totals collect the set-off amounts from the BCap2014 rows for TotLossSetOff and
        ' LossRemainSetOff. CYL15L adds num1 of BCap2014_3, _4 and _5; CYL30L adds num2 of _4 and
        ' _5; CYLS15 adds num3 of _1, _4 and _5; CYLS20 takes num5 of _4; and CYL15L1 takes num4
        ' of _5.
        Dim CYL15L As Double
        Dim CYL15L1 As Double
        Dim CYL30L As Double
        Dim CYLS15 As Double
        Dim CYLS20 As Double
        CYL15L = 0
        CYL30L = 0
        CYLS15 = 0
        CYLS20 = 0

        Jsw.WriteLine("""InStcg15Per""" & ":")
        WriteJSON("{")

        ' CurrYearIncome is the positive part of the 15% total, and CurrYrCapGain subtracts the
        ' first BCap2014_1 row's num3 from it.
        Jsw.WriteLine("""CurrYearIncome""" & ":" & IIf(GSTCG15 > 0, GSTCG15, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_1'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoffAppRate""" & ":" & Val(RecLand.Fields("num3").Value & "") & ",")
            CYLS15 = CYLS15 + Val(RecLand.Fields("num3").Value & "")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GSTCG15 > 0, GSTCG15, 0) - Val(RecLand.Fields("num3").Value & "")))
            ' CFIG1 is assigned only when a BCap2014_1 row exists; otherwise it keeps the value it
            ' already held, and the same holds for CFIG3, CFIG4 and CFIG5 below.
            CFIG1 = (IIf(GSTCG15 > 0, GSTCG15, 0) - Val(RecLand.Fields("num3").Value & ""))
        Else
            Jsw.WriteLine("""StclSetoffAppRate""" & ":0,")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GSTCG15 > 0, GSTCG15, 0)))
        End If
        RecLand.Close()
        WriteJSON("},")

        Jsw.WriteLine("""InStcg30Per""" & ":")
        WriteJSON("{")

        Jsw.WriteLine("""CurrYearIncome""" & ":" & IIf(GSTCG30 > 0, GSTCG30, 0) & ",")

        Jsw.WriteLine("""StclSetoff15Per""" & ":0,")

        Jsw.WriteLine("""StclSetoffAppRate""" & ":0,")
        Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
        Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GSTCG30 > 0, GSTCG30, 0)))
        ' CFIG2 is always assigned, as the positive part of GSTCG30.
        CFIG2 = (IIf(GSTCG30 > 0, GSTCG30, 0))
        WriteJSON("},")
        Jsw.WriteLine("""InStcgAppRate""" & ":")
        WriteJSON("{")

        Jsw.WriteLine("""CurrYearIncome""" & ":" & IIf(GSTCG > 0, GSTCG, 0) & ",")
        ' The first BCap2014_3 row's num1 is the 15% loss set against the applicable-rate gain.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_3'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per""" & ":" & Val(RecLand.Fields("num1").Value & "") & ",")
            CYL15L = CYL15L + Val(RecLand.Fields("num1").Value & "")
            Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GSTCG > 0, GSTCG, 0) - Val(RecLand.Fields("num1").Value & "")))
            CFIG3 = (IIf(GSTCG > 0, GSTCG, 0) - Val(RecLand.Fields("num1").Value & ""))
        Else
            Jsw.WriteLine("""StclSetoff15Per""" & ":0,")
            Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GSTCG > 0, GSTCG, 0)))
        End If
        RecLand.Close()

        WriteJSON("},")
        Jsw.WriteLine("""InStcgDTAARate""" & ":")
        WriteJSON("{")

        Jsw.WriteLine("""CurrYearIncome""" & ":0,")

        Jsw.WriteLine("""StclSetoff15Per""" & ":0,")
        Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
        Jsw.WriteLine("""StclSetoffAppRate""" & ":0,")

        Jsw.WriteLine("""CurrYrCapGain""" & ":0")
        WriteJSON("},")

        ' NUM15 to NUM17 move BCap2014_5's first three set-off amounts from the 20% column to the
        ' 10% column: InLtcg10Per adds them and InLtcg20Per subtracts them. This happens only from
        ' 2024 with a proviso-112 gain, when GLTAG or GLTCG is positive but GLTCG itself is not,
        ' which in effect means GLTAG is positive.
        Dim NUM15 As Double
        Dim NUM16 As Double
        Dim NUM17 As Double
        Dim NUM19 As Double
        NUM15 = 0
        NUM16 = 0
        NUM17 = 0
        NUM19 = 0
        If Val(Mid(mdMain.Glyear, 1, 4)) >= 2024 And GLTCG112 > 0 And (GLTAG > 0 Or GLTCG > 0) Then
            RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_5'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RecLand.RecordCount > 0 Then

                ' With BCap2014_5 num1 = 400, the 10% column shows its own num1 plus 400, and the
                ' 20% column shows 400 - 400 = 0.
                If GLTCG <= 0 Then
                    NUM15 = Val(RecLand.Fields("num1").Value & "")
                    NUM16 = Val(RecLand.Fields("num2").Value & "")
                    NUM17 = Val(RecLand.Fields("num3").Value & "")

                End If
            End If
            RecLand.Close()
        End If


        Jsw.WriteLine("""InLtcg10Per""" & ":")
        WriteJSON("{")
        ' The 10% income is the positive part of GLTAG plus GLTCG112; CurrYrCapGain subtracts each
        ' adjusted set-off and num5 from it.
        Jsw.WriteLine("""CurrYearIncome""" & ":" & (IIf(GLTAG > 0, GLTAG, 0) + GLTCG112) & ",")
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_4'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per""" & ":" & Val(RecLand.Fields("num1").Value & "") + NUM15 & ",")
            Jsw.WriteLine("""StclSetoff30Per""" & ":" & Val(RecLand.Fields("num2").Value & "") + NUM16 & ",")
            Jsw.WriteLine("""StclSetoffAppRate""" & ":" & Val(RecLand.Fields("num3").Value & "") + NUM17 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""LtclSetOff20Per""" & ":" & Val(RecLand.Fields("num5").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0,")
            ' The totals take the unadjusted amounts; because NUM15 to NUM17 are added in one
            ' column and subtracted in the other, the combined totals come out the same.
            CYL15L = CYL15L + Val(RecLand.Fields("num1").Value & "")
            CYL30L = CYL30L + Val(RecLand.Fields("num2").Value & "")
            CYLS15 = CYLS15 + Val(RecLand.Fields("num3").Value & "")
            CYLS20 = CYLS20 + Val(RecLand.Fields("num5").Value & "")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (((IIf(GLTAG > 0, GLTAG, 0) + GLTCG112) - (Val(RecLand.Fields("num1").Value & "") + NUM15)) - (Val(RecLand.Fields("num2").Value & "") + NUM16) - (Val(RecLand.Fields("num3").Value & "") + NUM17)) - Val(RecLand.Fields("num5").Value & ""))
            CFIG4 = (((IIf(GLTAG > 0, GLTAG, 0) + GLTCG112) - (Val(RecLand.Fields("num1").Value & "") + NUM15)) - (Val(RecLand.Fields("num2").Value & "") + NUM16) - (Val(RecLand.Fields("num3").Value & "") + NUM17)) - Val(RecLand.Fields("num5").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per""" & ":0,")
            Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
            Jsw.WriteLine("""StclSetoffAppRate""" & ":0,")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""LtclSetOff20Per""" & ":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GLTAG > 0, GLTAG, 0) + GLTCG112))


        End If
        RecLand.Close()
        WriteJSON("},")


        Jsw.WriteLine("""InLtcg20Per""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome""" & ":" & IIf(GLTCG > 0, GLTCG, 0) & ",")
        ' This reads the same BCap2014_5 row that supplied NUM15 to NUM17.
        RecLand.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_5'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RecLand.RecordCount > 0 Then
            Jsw.WriteLine("""StclSetoff15Per""" & ":" & Val(RecLand.Fields("num1").Value & "") - NUM15 & ",")
            Jsw.WriteLine("""StclSetoff30Per""" & ":" & Val(RecLand.Fields("num2").Value & "") - NUM16 & ",")
            Jsw.WriteLine("""StclSetoffAppRate""" & ":" & Val(RecLand.Fields("num3").Value & "") - NUM17 & ",")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""LtclSetOff10Per""" & ":" & Val(RecLand.Fields("num4").Value & "") & ",")
            Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & ((IIf(GLTCG > 0, GLTCG, 0) - (Val(RecLand.Fields("num1").Value & "") - NUM15) - (Val(RecLand.Fields("num2").Value & "") - NUM16) - (Val(RecLand.Fields("num3").Value & "") - NUM17)) - Val(RecLand.Fields("num4").Value & "")))
            CFIG5 = (IIf(GLTCG > 0, GLTCG, 0) - (Val(RecLand.Fields("num1").Value & "") - NUM15) - (Val(RecLand.Fields("num2").Value & "") - NUM16) - (Val(RecLand.Fields("num3").Value & "") - NUM17)) - Val(RecLand.Fields("num4").Value & "")
            CYL15L = CYL15L + Val(RecLand.Fields("num1").Value & "")
            CYL30L = CYL30L + Val(RecLand.Fields("num2").Value & "")
            CYLS15 = CYLS15 + Val(RecLand.Fields("num3").Value & "")
            CYL15L1 = CYL15L1 + Val(RecLand.Fields("num4").Value & "")
        Else
            Jsw.WriteLine("""StclSetoff15Per""" & ":0,")
            Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
            Jsw.WriteLine("""StclSetoffAppRate""" & ":0,")
            Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
            Jsw.WriteLine("""LtclSetOff10Per""" & ":0,")
            Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0,")
            Jsw.WriteLine("""CurrYrCapGain""" & ":" & (IIf(GLTCG > 0, GLTCG, 0)))
        End If
        RecLand.Close()


        WriteJSON("},")
        Jsw.WriteLine("""InLtcgDTAARate""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""CurrYearIncome""" & ":0,")
        Jsw.WriteLine("""StclSetoff15Per""" & ":0,")

        Jsw.WriteLine("""StclSetoff30Per""" & ":0,")
        Jsw.WriteLine("""StclSetoffAppRate""" & ":0,")
        Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
        Jsw.WriteLine("""LtclSetOff10Per""" & ":0,")
        Jsw.WriteLine("""LtclSetOff20Per""" & ":0,")
        Jsw.WriteLine("""CurrYrCapGain""" & ":0")


        WriteJSON("},")
        Jsw.WriteLine("""TotLossSetOff""" & ":")
        WriteJSON("{")

        Jsw.WriteLine("""StclSetoff15Per""" & ":" & CYL15L & ",")
        Jsw.WriteLine("""StclSetoff30Per""" & ":" & CYL30L & ",")
        Jsw.WriteLine("""StclSetoffAppRate""" & ":" & CYLS15 & ",")
        Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
        Jsw.WriteLine("""LtclSetOff10Per""" & ":" & CYL15L1 & ",")
        Jsw.WriteLine("""LtclSetOff20Per""" & ":" & CYLS20 & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0")

        WriteJSON("},")

        Jsw.WriteLine("""LossRemainSetOff""" & ":")
        WriteJSON("{")
        ' The remaining loss is the size of a negative total less what was set off; GSTCG = -50000
        ' with CYLS15 = 20000 leaves 30000.
        Jsw.WriteLine("""StclSetoff15Per""" & ":" & IIf(GSTCG15 < 0, GSTCG15 * -1 - CYL15L, 0) & ",")
        Jsw.WriteLine("""StclSetoff30Per""" & ":" & IIf(GSTCG30 < 0, GSTCG30 * -1 - CYL30L, 0) & ",")
        Jsw.WriteLine("""StclSetoffAppRate""" & ":" & IIf(GSTCG < 0, GSTCG * -1 - CYLS15, 0) & ",")
        Jsw.WriteLine("""StclSetoffDTAARate""" & ":0,")
        Jsw.WriteLine("""LtclSetOff10Per""" & ":" & IIf(GLTAG < 0, GLTAG * -1 - CYL15L1, 0) & ",")
        Jsw.WriteLine("""LtclSetOff20Per""" & ":" & IIf(GLTCG < 0, GLTCG * -1 - CYLS20, 0) & ",")
        Jsw.WriteLine("""LtclSetOffDTAARate""" & ":0")
        WriteJSON("}")

        WriteJSON("},")
        ' ret_cgain is opened a third time for the quarterly figures and is closed only after the
        ' accrual object is finished.
        RecLand.Open("select * from ret_cgain where code = '" & CodeSql & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' The quarterly amounts come from the same ret_cgain row. Only Upto15Of6 is floored at 0,
        ' and the other fields are written as stored (0 for a Null field or when there is no row).
        Jsw.WriteLine("""AccruOrRecOfCG""" & ":")
        WriteJSON("{")

        Jsw.WriteLine("""ShortTermUnder15Per""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":" & IIf(RowFieldVal(RecLand, "Fig_s1_5") > 0, RowFieldVal(RecLand, "Fig_s1_5"), 0) & ",")
        Jsw.WriteLine("""Upto15Of9""" & ":" & RowFieldVal(RecLand, "Fig_s1_1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":" & RowFieldVal(RecLand, "Fig_s1_2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":" & RowFieldVal(RecLand, "Fig_s1_3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":" & RowFieldVal(RecLand, "Fig_s1_4") & "")
        WriteJSON("}")

        WriteJSON("},")

        Jsw.WriteLine("""ShortTermUnder30Per""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":0,")
        Jsw.WriteLine("""Upto15Of9""" & ":0,")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":0,")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":0,")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":0")
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""ShortTermUnderAppRate""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":" & IIf(RowFieldVal(RecLand, "Fig_s1_c") > 0, RowFieldVal(RecLand, "Fig_s1_c"), 0) & ",")
        Jsw.WriteLine("""Upto15Of9""" & ":" & RowFieldVal(RecLand, "Fig_s1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":" & RowFieldVal(RecLand, "Fig_s2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":" & RowFieldVal(RecLand, "Fig_s3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":" & RowFieldVal(RecLand, "Fig_s4") & "")
        WriteJSON("}")
        WriteJSON("},")
        Jsw.WriteLine("""ShortTermUnderDTAARate""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":0,")
        Jsw.WriteLine("""Upto15Of9""" & ":0,")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":0,")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":0,")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":0")
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""LongTermUnder10Per""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":" & IIf(RowFieldVal(RecLand, "Fig_l1_5") > 0, RowFieldVal(RecLand, "Fig_l1_5"), 0) & ",")
        Jsw.WriteLine("""Upto15Of9""" & ":" & RowFieldVal(RecLand, "Fig_l1_1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":" & RowFieldVal(RecLand, "Fig_l1_2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":" & RowFieldVal(RecLand, "Fig_l1_3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":" & RowFieldVal(RecLand, "Fig_l1_4") & "")

        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""LongTermUnder20Per""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":" & IIf(RowFieldVal(RecLand, "Fig_l1_c") > 0, RowFieldVal(RecLand, "Fig_l1_c"), 0) & ",")
        Jsw.WriteLine("""Upto15Of9""" & ":" & RowFieldVal(RecLand, "Fig_l1") & ",")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":" & RowFieldVal(RecLand, "Fig_l2") & ",")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":" & RowFieldVal(RecLand, "Fig_l3") & ",")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":" & RowFieldVal(RecLand, "Fig_l4") & "")
        WriteJSON("}")
        WriteJSON("},")

        Jsw.WriteLine("""LongTermUnderDTAARate""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""DateRange""" & ":")
        WriteJSON("{")
        Jsw.WriteLine("""Upto15Of6""" & ":0,")
        Jsw.WriteLine("""Upto15Of9""" & ":0,")
        Jsw.WriteLine("""Up16Of9To15Of12""" & ":0,")
        Jsw.WriteLine("""Up16Of12To15Of3""" & ":0,")
        Jsw.WriteLine("""Up16Of3To31Of3""" & ":0")
        WriteJSON("}")
        ' The first brace closes LongTermUnderDTAARate, the last member, without a comma; the next
        ' closes AccruOrRecOfCG.
        WriteJSON("}")


        WriteJSON("},")
        RecLand.Close()

        ' From 2023 the total is the positive part of GNLTCG plus GLVDAC, so GNLTCG = -5000 and
        ' GLVDAC = 2000 give 2000, while 10000 and 2000 give 12000. Earlier years write GNLTCG
        ' unchanged, even when negative.
        If Val(Mid(mdMain.Glyear, 1, 4)) >= 2023 Then

            Jsw.WriteLine("""SumOfCGIncm""" & ":" & (IIf(GNLTCG > 0, GNLTCG, 0)) & ",")
            Jsw.WriteLine("""IncmFromVDATrnsf""" & ":" & GLVDAC & ",")
            Jsw.WriteLine("""TotScheduleCGFor23""" & ":" & IIf(GNLTCG > 0, GNLTCG + GLVDAC, GLVDAC))
        Else
            Jsw.WriteLine("""TotScheduleCGFor23""" & ":" & GNLTCG)
        End If


        WriteJSON("},")

    End Sub

    ''' <summary>
    ''' Returns 0 when the recordset has no current row, as with an empty result, so callers can
    ''' treat an absent ret_cgain or efile row as zeros. A Null field also gives 0, because Null
    ''' joined with "" is an empty string and Val of that is 0.
    ''' </summary>
    Private Function RowFieldVal(ByVal Rs As Recordset, ByVal FieldName As String) As Double
        If Rs.EOF Then Return 0
        Return Val(Rs.Fields(FieldName).Value & "")
    End Function
End Class

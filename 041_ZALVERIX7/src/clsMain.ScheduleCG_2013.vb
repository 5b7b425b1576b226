' Fills the capital-gains schedule tables of the passed DataSet for the current Glcode, using one
' ret_cgain record and the efile records of type NCAP1 and NCAP2. The single method reads the
' first ret_cgain row. Only when one of four headline figures is nonzero does it add rows to the
' section tables, giving each a fixed integer id that ties child rows to their parents (18 for the
' schedule, 19 short-term, 21 long-term, 24 accrual, and so on). Shared tables such as
' DeductSec48, CapGainSlumpSale and DateRange get several rows each, told apart by which parent id
' column is set. It ends by leaving two rounded long-term totals in the class fields TempNewCgain1
' and TempNewCgain2.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class clsMain
    ''' <summary>
    ''' das is filled in place. Every named table must already exist in it with the columns assigned
    ''' below, because das.Tables returns Nothing for an unknown name and the following NewRow call
    ''' would then fail.
    ''' </summary>
    Public Sub ScheduleCGDetails_2013(ByRef das As DataSet)

        ' Reset first, so a code with no ret_cgain row, or with all four gate figures zero, leaves
        ' both totals at 0 rather than at values from an earlier call.
        TempNewCgain1 = 0
        TempNewCgain2 = 0

        ' Each variable ends up pointing at the DataSet's own table, so rows added through it land
        ' in the caller's das.
        Dim tScheduleCG As DataTable = New DataTable
        tScheduleCG = das.Tables("ScheduleCG")
        Dim rScheduleCG As DataRow
        Dim tShortTermCapGain As DataTable = New DataTable
        tShortTermCapGain = das.Tables("ShortTermCapGain")
        Dim rShortTermCapGain As DataRow
        Dim tCapGainSlumpSale As DataTable = New DataTable
        tCapGainSlumpSale = das.Tables("CapGainSlumpSale")
        Dim rCapGainSlumpSale As DataRow
        Dim tOtherAsset As DataTable = New DataTable
        tOtherAsset = das.Tables("OtherAsset")
        Dim rOtherAsset As DataRow
        Dim tNRIAssetSec48Dtl As DataTable = New DataTable
        tNRIAssetSec48Dtl = das.Tables("NRIAssetSec48Dtl")
        Dim rNRIAssetSec48Dtl As DataRow
        Dim tOtherAsset111AApplicable As DataTable = New DataTable
        tOtherAsset111AApplicable = das.Tables("OtherAsset111AApplicable")
        Dim rOtherAsset111AApplicable As DataRow
        Dim tDeductSec48 As DataTable = New DataTable
        tDeductSec48 = das.Tables("DeductSec48")
        Dim rDeductSec48 As DataRow
        Dim tLongTermCapGain As DataTable = New DataTable
        tLongTermCapGain = das.Tables("LongTermCapGain")
        Dim rLongTermCapGain As DataRow
        Dim tOtherAssetNoProviso112 As DataTable = New DataTable
        tOtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")
        Dim rOtherAssetNoProviso112 As DataRow
        Dim rOtherAssetProviso112 As DataRow
        Dim tOtherAssetProviso112 As DataTable = New DataTable
        tOtherAssetProviso112 = das.Tables("OtherAssetProviso112")
        Dim tAccruOrRecOfCG As DataTable = New DataTable
        tAccruOrRecOfCG = das.Tables("AccruOrRecOfCG")
        Dim rAccruOrRecOfCG As DataRow
        Dim tLongterm As DataTable = New DataTable
        tLongterm = das.Tables("Long-Term")
        Dim rLongterm As DataRow
        Dim tDateRange As DataTable = New DataTable
        tDateRange = das.Tables("DateRange")
        Dim rDateRange As DataRow
        Dim tShorterm As DataTable = New DataTable
        tShorterm = das.Tables("Short-Term")
        Dim rShorterm As DataRow
        Dim tLongTermApplicable As DataTable = New DataTable
        tLongTermApplicable = das.Tables("Long-Term-112_1_Applicable")
        Dim rLongTermApplicable As DataRow
        Dim tShortTermUnder_111A As DataTable = New DataTable
        tShortTermUnder_111A = das.Tables("Short-Term-Under-111A")
        Dim rShortTermUnder_111A As DataRow

        ' A client-side cursor opened static gives a real RecordCount, which the checks on both
        ' recordsets rely on before reading fields.
        Dim rsnew_132 As Recordset
        rsnew_132 = New Recordset
        rsnew_132.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsnew_221 As Recordset
        rsnew_221 = New Recordset
        rsnew_221.CursorLocation = CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled so the code can sit inside the quoted SQL literal.
        ' Only the first matching row is ever read.
        rsnew_132.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con,
                                CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsnew_132.RecordCount > 0 Then
            rsnew_132.MoveFirst()

            ' Appending an empty string keeps a null field from failing in Val, so a missing
            ' figure counts as 0. If all four figures are 0, no rows are added anywhere.
            If Val(rsnew_132("fig_3400").Value & "") <> 0 _
            Or Val(rsnew_132("fig_607").Value & "") <> 0 _
            Or Val(rsnew_132("fig_l_s1").Value & "") <> 0 _
            Or Val(rsnew_132("fig_657").Value & "") <> 0 Then

                rScheduleCG = tScheduleCG.NewRow
                ' 18 is the schedule's key. The short-term, long-term and accrual rows below all
                ' point back to it through ScheduleCG_Id.
                rScheduleCG("ScheduleCG_Id") = Val("18")
                ' The first four characters of GlYear are read as a year, so "2013-14" gives 2013
                ' and the field is set. Before 2012 the column is simply not assigned in the new
                ' row.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    rScheduleCG("IncChargeableHeadCapGain") = Val(rsnew_132("fig_3400").Value & "")
                End If
                ' Links the schedule row to parent id 1.
                rScheduleCG("ZALVERIX6_Id") = Val("1")
                tScheduleCG.Rows.Add(rScheduleCG)

                ' Short-term section, key 19. Its children are the NRI, 111A, slump-sale and
                ' other-asset rows that follow.
                rShortTermCapGain = tShortTermCapGain.NewRow
                rShortTermCapGain("DeemedSTCGDeprAsset") = Val(rsnew_132("fig_643").Value & "")
                rShortTermCapGain("AmtDeemedCGSec54") = Val(rsnew_132("fig_3255").Value & "")
                rShortTermCapGain("TotalSTCG") = Val(rsnew_132("fig_3260").Value & "")
                rShortTermCapGain("ShortTermCapGain_Id") = Val("19")
                rShortTermCapGain("ScheduleCG_Id") = Val("18")
                tShortTermCapGain.Rows.Add(rShortTermCapGain)

                ' The NRI section 48 detail is always written as zeros under the short-term key.
                rNRIAssetSec48Dtl = tNRIAssetSec48Dtl.NewRow
                rNRIAssetSec48Dtl("NRI111AApplicable") = 0
                rNRIAssetSec48Dtl("NRI111ANotApplicable") = 0
                rNRIAssetSec48Dtl("ShortTermCapGain_Id") = Val("19")
                tNRIAssetSec48Dtl.Rows.Add(rNRIAssetSec48Dtl)

                ' Defaults of 0 stand when the matching efile record is absent.
                rOtherAsset111AApplicable = tOtherAsset111AApplicable.NewRow
                rOtherAsset111AApplicable("FullConsideration") = 0
                rOtherAsset111AApplicable("BalanceCG") = 0
                rOtherAsset111AApplicable("LossSec94of7Or94of8") = 0
                rOtherAsset111AApplicable("BalCG") = 0

                ' NCAP1 supplies the full consideration from txt1. The same record is opened again
                ' further down for its cost fields.
                rsnew_221.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con,
                                    CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsnew_221.RecordCount > 0 Then
                    rOtherAsset111AApplicable("FullConsideration") = Val(rsnew_221("txt1").Value & "")
                End If
                rsnew_221.Close()

                ' The NCAP2 recordset stays open past the row add below, because the DeductSec48
                ' row that follows still reads its txt1 before the close.
                rsnew_221.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con,
                                    CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsnew_221.RecordCount > 0 Then
                    rOtherAsset111AApplicable("BalanceCG") = Val(rsnew_221("txt2").Value & "")
                    rOtherAsset111AApplicable("LossSec94of7Or94of8") = Val(rsnew_221("txt3").Value & "")
                    rOtherAsset111AApplicable("BalCG") = Val(rsnew_221("num1").Value & "")
                End If

                ' 20 is shared by the 111A-applicable row and the OtherAsset row. DeductSec48 rows
                ' tell them apart by which id column they fill.
                rOtherAsset111AApplicable("OtherAsset111AApplicable_ID") = Val("20")
                rOtherAsset111AApplicable("ShortTermCapGain_Id") = Val("19")
                tOtherAsset111AApplicable.Rows.Add(rOtherAsset111AApplicable)

                rDeductSec48 = tDeductSec48.NewRow
                ' TotalDedn comes from NCAP2's txt1, while the three cost parts come from NCAP1
                ' just below. Both fall back to 0 when their record is missing.
                If rsnew_221.RecordCount > 0 Then
                    rDeductSec48("TotalDedn") = Val(rsnew_221("txt1").Value & "")
                Else
                    rDeductSec48("TotalDedn") = 0
                End If
                rsnew_221.Close()

                ' NCAP1 is reopened, since the recordset was closed and reused for NCAP2.
                rsnew_221.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con,
                                    CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsnew_221.RecordCount > 0 Then
                    rDeductSec48("AquisitCost") = Val(rsnew_221("txt2").Value & "")
                    rDeductSec48("ImproveCost") = Val(rsnew_221("txt3").Value & "")
                    rDeductSec48("ExpOnTrans") = Val(rsnew_221("num1").Value & "")
                Else
                    rDeductSec48("AquisitCost") = 0
                    rDeductSec48("ImproveCost") = 0
                    rDeductSec48("ExpOnTrans") = 0
                End If
                rsnew_221.Close()

                ' The first of four DeductSec48 rows. This one hangs off
                ' OtherAsset111AApplicable_ID 20, and the others use OtherAsset_Id 20 and the
                ' no-proviso and proviso ids 22 and 23.
                rDeductSec48("OtherAsset111AApplicable_ID") = Val("20")
                tDeductSec48.Rows.Add(rDeductSec48)

                ' Short-term slump sale uses the fig_s_s1 to fig_s_s5 fields under key 19. The
                ' long-term one below uses fig_l_s1 to fig_l_s5 under key 21.
                rCapGainSlumpSale = tCapGainSlumpSale.NewRow
                rCapGainSlumpSale("FullConsideration") = Val(rsnew_132("fig_s_s1").Value & "")
                rCapGainSlumpSale("NetWorthOfUTDivn") = Val(rsnew_132("fig_s_s2").Value & "")
                rCapGainSlumpSale("CGSlumpSale") = Val(rsnew_132("fig_s_s3").Value & "")
                rCapGainSlumpSale("DednUs54s") = Val(rsnew_132("fig_s_s4").Value & "")
                rCapGainSlumpSale("NetCGSlumpSale") = Val(rsnew_132("fig_s_s5").Value & "")
                rCapGainSlumpSale("ShortTermCapGain_Id") = Val("19")
                tCapGainSlumpSale.Rows.Add(rCapGainSlumpSale)

                ' The other-asset short-term row takes its consideration from fig_607, one of the
                ' four gate figures.
                rOtherAsset = tOtherAsset.NewRow
                rOtherAsset("FullConsideration") = Val(rsnew_132("fig_607").Value & "")
                rOtherAsset("BalanceCG") = Val(rsnew_132("fig_616").Value & "")
                rOtherAsset("LossSec94of7Or94of8") = Val(rsnew_132("fig_947").Value & "")
                rOtherAsset("ExemptionOrDednUs54s") = Val(rsnew_132("fig_3250").Value & "")
                rOtherAsset("BalSCG") = Val(rsnew_132("fig_2f").Value & "")

                rOtherAsset("OtherAsset_Id") = Val("20")
                rOtherAsset("ShortTermCapGain_Id") = Val("19")
                tOtherAsset.Rows.Add(rOtherAsset)

                ' Acquisition, improvement and transfer costs for the short-term other-asset row,
                ' linked by OtherAsset_Id.
                rDeductSec48 = tDeductSec48.NewRow
                rDeductSec48("AquisitCost") = Val(rsnew_132("fig_609").Value & "")
                rDeductSec48("ImproveCost") = Val(rsnew_132("fig_610").Value & "")
                rDeductSec48("ExpOnTrans") = Val(rsnew_132("fig_611").Value & "")
                rDeductSec48("TotalDedn") = Val(rsnew_132("fig_biv").Value & "")
                rDeductSec48("OtherAsset_Id") = Val("20")
                tDeductSec48.Rows.Add(rDeductSec48)

                ' Long-term section, key 21. The NRI figure is fixed at 0, while the deemed gain
                ' and total come from the ret_cgain row.
                rLongTermCapGain = tLongTermCapGain.NewRow
                rLongTermCapGain("NRIAssetSec48") = Val("0")
                rLongTermCapGain("AmtDeemedCGSec54") = Val(rsnew_132("fig_3385").Value & "")
                rLongTermCapGain("TotalLTCG") = Val(rsnew_132("fig_3390").Value & "")
                rLongTermCapGain("LongTermCapGain_Id") = Val("21")
                rLongTermCapGain("ScheduleCG_Id") = Val("18")
                tLongTermCapGain.Rows.Add(rLongTermCapGain)

                ' A second CapGainSlumpSale row, distinguished from the short-term one by
                ' LongTermCapGain_Id instead of ShortTermCapGain_Id.
                rCapGainSlumpSale = tCapGainSlumpSale.NewRow
                rCapGainSlumpSale("FullConsideration") = Val(rsnew_132("fig_l_s1").Value & "")
                rCapGainSlumpSale("NetWorthOfUTDivn") = Val(rsnew_132("fig_l_s2").Value & "")
                rCapGainSlumpSale("CGSlumpSale") = Val(rsnew_132("fig_l_s3").Value & "")
                rCapGainSlumpSale("DednUs54s") = Val(rsnew_132("fig_l_s4").Value & "")
                rCapGainSlumpSale("NetCGSlumpSale") = Val(rsnew_132("fig_l_s5").Value & "")
                rCapGainSlumpSale("LongTermCapGain_Id") = Val("21")
                tCapGainSlumpSale.Rows.Add(rCapGainSlumpSale)

                ' Long-term assets without the section 112 proviso, key 22. Its consideration
                ' fig_657 is one of the gate figures.
                rOtherAssetNoProviso112 = tOtherAssetNoProviso112.NewRow
                rOtherAssetNoProviso112("FullConsideration") = Val(rsnew_132("fig_657").Value & "")
                rOtherAssetNoProviso112("BalanceCG") = Val(rsnew_132("fig_666").Value & "")
                rOtherAssetNoProviso112("ExemptionOrDednUs54s") = Val(rsnew_132("fig_2d").Value & "")
                rOtherAssetNoProviso112("BalLTCGNo112") = Val(rsnew_132("fig_2e").Value & "")
                rOtherAssetNoProviso112("OtherAssetNoProviso112_Id") = Val("22")
                rOtherAssetNoProviso112("LongTermCapGain_Id") = Val("21")
                tOtherAssetNoProviso112.Rows.Add(rOtherAssetNoProviso112)

                ' Cost breakdown for the key 22 row.
                rDeductSec48 = tDeductSec48.NewRow
                rDeductSec48("AquisitCost") = Val(rsnew_132("fig_659").Value & "")
                rDeductSec48("ImproveCost") = Val(rsnew_132("fig_660").Value & "")
                rDeductSec48("ExpOnTrans") = Val(rsnew_132("fig_661").Value & "")
                rDeductSec48("TotalDedn") = Val(rsnew_132("fig_2biv").Value & "")
                rDeductSec48("OtherAssetNoProviso112_Id") = Val("22")
                tDeductSec48.Rows.Add(rDeductSec48)

                ' Long-term assets with the proviso, key 23. Its balance fig_3e later becomes
                ' TempNewCgain2 on its own.
                rOtherAssetProviso112 = tOtherAssetProviso112.NewRow
                rOtherAssetProviso112("FullConsideration") = Val(rsnew_132("fig_3355").Value & "")
                rOtherAssetProviso112("BalanceCG") = Val(rsnew_132("fig_3365").Value & "")
                rOtherAssetProviso112("ExemptionOrDednUs54s") = Val(rsnew_132("fig_3d").Value & "")
                rOtherAssetProviso112("BalLTCG112") = Val(rsnew_132("fig_3e").Value & "")
                rOtherAssetProviso112("OtherAssetProviso112_Id") = Val("23")
                rOtherAssetProviso112("LongTermCapGain_Id") = Val("21")
                tOtherAssetProviso112.Rows.Add(rOtherAssetProviso112)

                ' Cost breakdown for the key 23 row.
                rDeductSec48 = tDeductSec48.NewRow
                rDeductSec48("AquisitCost") = Val(rsnew_132("fig_bi").Value & "")
                rDeductSec48("ImproveCost") = Val(rsnew_132("fig_bii").Value & "")
                rDeductSec48("ExpOnTrans") = Val(rsnew_132("fig_biii").Value & "")
                rDeductSec48("TotalDedn") = Val(rsnew_132("fig_3360").Value & "")
                rDeductSec48("OtherAssetProviso112_Id") = Val("23")
                tDeductSec48.Rows.Add(rDeductSec48)

                ' Accrual section, key 24. It is the parent of the long-term, short-term and
                ' year-dependent rows that follow.
                rAccruOrRecOfCG = tAccruOrRecOfCG.NewRow
                rAccruOrRecOfCG("AccruOrRecOfCG_Id") = Val("24")
                rAccruOrRecOfCG("ScheduleCG_Id") = Val("18")
                tAccruOrRecOfCG.Rows.Add(rAccruOrRecOfCG)

                ' Same year test as above. For years before 2010, such as "2009-10", neither this
                ' section nor its DateRange row is added.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    rLongTermApplicable = tLongTermApplicable.NewRow
                    rLongTermApplicable("Long-Term-112_1_Applicable_Id") = Val("27")
                    rLongTermApplicable("AccruOrRecOfCG_Id") = Val("24")
                    tLongTermApplicable.Rows.Add(rLongTermApplicable)

                    rDateRange = tDateRange.NewRow
                    ' Each period bucket keeps only positive amounts. A field of -500 or 0 is
                    ' written as 0, while 1200 stays 1200. IIf evaluates both arms, so Val runs
                    ' twice either way.
                    rDateRange("Upto15Of6") = IIf(Val(rsnew_132("fig_l1_5").Value & "") > 0, Val(rsnew_132("fig_l1_5").Value & ""), 0)
                    rDateRange("Up16Of6To15Of9") = IIf(Val(rsnew_132("fig_l1_1").Value & "") > 0, Val(rsnew_132("fig_l1_1").Value & ""), 0)
                    rDateRange("Up16Of9To15Of12") = IIf(Val(rsnew_132("fig_l1_2").Value & "") > 0, Val(rsnew_132("fig_l1_2").Value & ""), 0)
                    rDateRange("Up16Of12To15Of3") = IIf(Val(rsnew_132("fig_l1_3").Value & "") > 0, Val(rsnew_132("fig_l1_3").Value & ""), 0)
                    rDateRange("Up16Of3To31Of3") = IIf(Val(rsnew_132("fig_l1_4").Value & "") > 0, Val(rsnew_132("fig_l1_4").Value & ""), 0)
                    rDateRange("Long-Term-112_1_Applicable_Id") = Val("27")
                    tDateRange.Rows.Add(rDateRange)
                End If

                ' The long-term accrual row, key 25, is written for every year.
                rLongterm = tLongterm.NewRow
                rLongterm("Long-Term_Id") = Val("25")
                rLongterm("AccruOrRecOfCG_Id") = Val("24")
                tLongterm.Rows.Add(rLongterm)

                ' The period buckets for key 25 read fig_l1_c and fig_l1 to fig_l4, with the same
                ' clamp of non-positive values to 0.
                rDateRange = tDateRange.NewRow
                rDateRange("Upto15Of6") = IIf(Val(rsnew_132("fig_l1_c").Value & "") > 0, Val(rsnew_132("fig_l1_c").Value & ""), 0)
                rDateRange("Up16Of6To15Of9") = IIf(Val(rsnew_132("fig_l1").Value & "") > 0, Val(rsnew_132("fig_l1").Value & ""), 0)
                rDateRange("Up16Of9To15Of12") = IIf(Val(rsnew_132("fig_l2").Value & "") > 0, Val(rsnew_132("fig_l2").Value & ""), 0)
                rDateRange("Up16Of12To15Of3") = IIf(Val(rsnew_132("fig_l3").Value & "") > 0, Val(rsnew_132("fig_l3").Value & ""), 0)
                rDateRange("Up16Of3To31Of3") = IIf(Val(rsnew_132("fig_l4").Value & "") > 0, Val(rsnew_132("fig_l4").Value & ""), 0)
                rDateRange("Long-Term_Id") = Val("25")
                tDateRange.Rows.Add(rDateRange)

                ' Short-term section 111A, key 28, under the same 2010 cutoff.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    rShortTermUnder_111A = tShortTermUnder_111A.NewRow
                    rShortTermUnder_111A("Short-Term-Under-111A_Id") = Val("28")
                    rShortTermUnder_111A("AccruOrRecOfCG_Id") = Val("24")
                    tShortTermUnder_111A.Rows.Add(rShortTermUnder_111A)

                    rDateRange = tDateRange.NewRow
                    rDateRange("Upto15Of6") = IIf(Val(rsnew_132("fig_s1_5").Value & "") > 0, Val(rsnew_132("fig_s1_5").Value & ""), 0)
                    rDateRange("Up16Of6To15Of9") = IIf(Val(rsnew_132("fig_s1_1").Value & "") > 0, Val(rsnew_132("fig_s1_1").Value & ""), 0)
                    rDateRange("Up16Of9To15Of12") = IIf(Val(rsnew_132("fig_s1_2").Value & "") > 0, Val(rsnew_132("fig_s1_2").Value & ""), 0)
                    rDateRange("Up16Of12To15Of3") = IIf(Val(rsnew_132("fig_s1_3").Value & "") > 0, Val(rsnew_132("fig_s1_3").Value & ""), 0)
                    rDateRange("Up16Of3To31Of3") = IIf(Val(rsnew_132("fig_s1_4").Value & "") > 0, Val(rsnew_132("fig_s1_4").Value & ""), 0)
                    rDateRange("Short-Term-Under-111A_Id") = Val("28")
                    tDateRange.Rows.Add(rDateRange)
                End If

                ' The short-term accrual row, key 26, is written for every year.
                rShorterm = tShorterm.NewRow
                rShorterm("Short-Term_Id") = Val("26")
                rShorterm("AccruOrRecOfCG_Id") = Val("24")
                tShorterm.Rows.Add(rShorterm)

                ' The period buckets for key 26 read fig_s1_c and fig_s1 to fig_s4. DateRange can
                ' thus hold up to four rows, each with a different parent id column set.
                rDateRange = tDateRange.NewRow
                rDateRange("Upto15Of6") = IIf(Val(rsnew_132("fig_s1_c").Value & "") > 0, Val(rsnew_132("fig_s1_c").Value & ""), 0)
                rDateRange("Up16Of6To15Of9") = IIf(Val(rsnew_132("fig_s1").Value & "") > 0, Val(rsnew_132("fig_s1").Value & ""), 0)
                rDateRange("Up16Of9To15Of12") = IIf(Val(rsnew_132("fig_s2").Value & "") > 0, Val(rsnew_132("fig_s2").Value & ""), 0)
                rDateRange("Up16Of12To15Of3") = IIf(Val(rsnew_132("fig_s3").Value & "") > 0, Val(rsnew_132("fig_s3").Value & ""), 0)
                rDateRange("Up16Of3To31Of3") = IIf(Val(rsnew_132("fig_s4").Value & "") > 0, Val(rsnew_132("fig_s4").Value & ""), 0)
                rDateRange("Short-Term_Id") = Val("26")
                tDateRange.Rows.Add(rDateRange)


                ' Adds the long-term slump-sale net, the no-proviso balance and the long-term
                ' deemed gain, then rounds to a whole number through Format. For example, 100.4 +
                ' 200 + 0.3 = 300.7 gives "301", then 301.
                TempNewCgain1 = Val(Format((Val(rsnew_132("fig_l_s5").Value & "") + Val(rsnew_132("fig_2e").Value & "") + Val(rsnew_132("fig_3385").Value & "")), "###0"))

                ' Only the with-proviso balance, rounded to a whole number the same way.
                TempNewCgain2 = Val(Format((Val(rsnew_132("fig_3e").Value & "")), "###0"))


            End If
        End If
        ' Closed whether or not a row matched. The NCAP recordset has already been closed at each
        ' use.
        rsnew_132.Close()
        rsnew_132 = Nothing
    End Sub
End Class

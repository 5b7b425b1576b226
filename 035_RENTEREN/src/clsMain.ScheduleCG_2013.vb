' Builds the capital-gains schedule rows of a return DataSet for assessment years before 2014 from
' one client's record in ret_cgain, plus two efile records of types NCAP1 and NCAP2. Rows go into
' child tables linked to their parents by fixed id constants: 18 is the schedule root, 19 is the
' short-term branch, 21 the long-term branch and 24 the accrual block. Each accrual group adds its
' own row to the shared DateRange table. Rows are built only when the ret_cgain row shows some
' gain activity, and a few groups depend on the year prefix of GlYear.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System
Imports System.Data
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography
Partial Public Class clsMain

    ''' <summary>
    ''' Appends rows to tables already present in das and returns nothing; the client code, year,
    ''' connection and ITRNO are read from state outside this method. The ids are constants, so a
    ''' second call on the same DataSet adds another set of rows with the same ids.
    ''' </summary>
    Public Sub ScheduleCGFor4_Details_2013(ByRef das As DataSet)
        ' Val reads the leading year digits, so "2013-14" gives 2013 and the method runs, while
        ' "2014-15" gives 2014 and nothing is added. An empty GlYear gives 0 and also runs, but
        ' then fails the 2012 and 2010 checks below.
        If Not Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Dim dt_ScheduleCGFor4 As New DataTable
            ' Each table must already exist in das under this exact name; a missing name yields
            ' Nothing and the first NewRow on it throws. The new DataTable created on the line
            ' above is discarded at once.
            dt_ScheduleCGFor4 = das.Tables("ScheduleCGFor4")
            Dim dr_ScheduleCGFor4 As DataRow
            Dim dt_ShortTermCapGainFor4 As New DataTable
            dt_ShortTermCapGainFor4 = das.Tables("ShortTermCapGainFor4")
            Dim dr_ShortTermCapGainFor4 As DataRow
            Dim dt_CapGainSlumpSale As New DataTable
            dt_CapGainSlumpSale = das.Tables("CapGainSlumpSale")
            Dim dr_CapGainSlumpSale As DataRow
            Dim dt_OtherAsset As New DataTable
            dt_OtherAsset = das.Tables("OtherAsset")
            Dim dr_OtherAsset As DataRow
            Dim dt_NRIAssetSec48Dtl As New DataTable
            dt_NRIAssetSec48Dtl = das.Tables("NRIAssetSec48Dtl")
            Dim dr_NRIAssetSec48Dtl As DataRow
            Dim dt_OtherAsset111AApplicable As New DataTable
            dt_OtherAsset111AApplicable = das.Tables("OtherAsset111AApplicable")
            Dim dr_OtherAsset111AApplicable As DataRow
            Dim dt_DeductSec48 As New DataTable
            dt_DeductSec48 = das.Tables("DeductSec48")
            Dim dr_DeductSec48 As DataRow
            Dim dt_LongTermCapGain4 As New DataTable
            dt_LongTermCapGain4 = das.Tables("LongTermCapGain4")
            Dim dr_LongTermCapGain4 As DataRow
            Dim dt_OtherAssetNoProviso112 As New DataTable
            dt_OtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")
            Dim dr_OtherAssetNoProviso112 As DataRow
            Dim dt_OtherAssetProviso112 As New DataTable
            dt_OtherAssetProviso112 = das.Tables("OtherAssetProviso112")
            Dim dr_OtherAssetProviso112 As DataRow
            Dim dt_AccruOrRecOfCG As New DataTable
            dt_AccruOrRecOfCG = das.Tables("AccruOrRecOfCG")
            Dim dr_AccruOrRecOfCG As DataRow
            Dim dt_Long_Term As New DataTable
            dt_Long_Term = das.Tables("Long-Term")
            Dim dr_Long_Term As DataRow
            Dim dt_DateRange As New DataTable
            dt_DateRange = das.Tables("DateRange")
            Dim dr_DateRange As DataRow
            Dim dt_Short_Term As New DataTable
            dt_Short_Term = das.Tables("Short-Term")
            Dim dr_Short_Term As DataRow
            Dim dt_Long_Term_112_1_Applicable As New DataTable
            dt_Long_Term_112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")
            Dim dr_Long_Term_112_1_Applicable As DataRow
            Dim dt_Short_Term_Under_111A As New DataTable
            dt_Short_Term_Under_111A = das.Tables("Short-Term-Under-111A")
            Dim dr_Short_Term_Under_111A As DataRow

            Dim RsInc As New Recordset
            ' A client-side cursor makes RecordCount an exact count, which the If tests below rely
            ' on to tell an empty result from a filled one.
            RsInc.CursorLocation = CursorLocationEnum.adUseClient
            Dim RsChk As New Recordset
            RsChk.CursorLocation = CursorLocationEnum.adUseClient

            ' Single quotes in the code are doubled so the value stays inside the SQL literal.
            ' Only the first matching record is used.
            RsInc.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If RsInc.RecordCount > 0 Then
                RsInc.MoveFirst()
                ' Val of a field joined with "" turns a DBNull into 0, so a missing value counts
                ' as no activity. If all four figures are zero, no schedule rows are added at all.
                If Val(RsInc.Fields("fig_3400").Value & "") <> 0 Or Val(RsInc.Fields("fig_607").Value & "") <> 0 Or Val(RsInc.Fields("fig_l_s1").Value & "") <> 0 Or Val(RsInc.Fields("fig_657").Value & "") <> 0 Then
                    'School G
                    dr_ScheduleCGFor4 = dt_ScheduleCGFor4.NewRow
                    ' Id 18 is the root that the short-term (19), long-term (21) and accrual (24)
                    ' rows point back to through ScheduleCGFor4_Id.
                    dr_ScheduleCGFor4.Item("ScheduleCGFor4_Id") = Val("18")
                    ' For years 2010 and 2011 this column stays unset, while every other field of
                    ' the root row is still filled.
                    If Val(Mid(GlYear, 1, 4)) >= 2012 Then dr_ScheduleCGFor4.Item("IncChargeableHeadCapGains") = Val((RsInc.Fields("fig_3400").Value & ""))
                    ' The column name is built from ITRNO, so the root table needs a column named
                    ' after the current ITRNO value with the suffix _Id.
                    dr_ScheduleCGFor4.Item(ITRNO & "_Id") = Val("1")
                    dt_ScheduleCGFor4.Rows.Add(dr_ScheduleCGFor4)

                    ' Short-term branch row with id 19; the slump-sale, other-asset, NRI and
                    ' 111A-applicable rows below attach to it.
                    dr_ShortTermCapGainFor4 = dt_ShortTermCapGainFor4.NewRow
                    dr_ShortTermCapGainFor4.Item("DeemedSTCGDeprAsset") = Val((RsInc.Fields("fig_643").Value & ""))
                    dr_ShortTermCapGainFor4.Item("AmtDeemedCGSec54") = Val((RsInc.Fields("fig_3255").Value & ""))
                    dr_ShortTermCapGainFor4.Item("TotalSTCG") = Val((RsInc.Fields("fig_3260").Value & ""))
                    dr_ShortTermCapGainFor4.Item("ShortTermCapGainFor4_Id") = Val("19")
                    dr_ShortTermCapGainFor4.Item("ScheduleCGFor4_Id") = Val("18")
                    dt_ShortTermCapGainFor4.Rows.Add(dr_ShortTermCapGainFor4)

                    ' Both NRI figures are written as constant zeros and are not read from any
                    ' record.
                    dr_NRIAssetSec48Dtl = dt_NRIAssetSec48Dtl.NewRow
                    dr_NRIAssetSec48Dtl.Item("NRI111AApplicable") = 0
                    dr_NRIAssetSec48Dtl.Item("NRI111ANotApplicable") = 0
                    dr_NRIAssetSec48Dtl.Item("ShortTermCapGainFor4_Id") = Val("19")
                    dt_NRIAssetSec48Dtl.Rows.Add(dr_NRIAssetSec48Dtl)

                    dr_OtherAsset111AApplicable = dt_OtherAsset111AApplicable.NewRow
                    ' The four amounts start at zero, so they stay zero when the efile lookups
                    ' below find no record.
                    dr_OtherAsset111AApplicable.Item("FullConsideration") = 0
                    dr_OtherAsset111AApplicable.Item("BalanceCG") = 0
                    dr_OtherAsset111AApplicable.Item("LossSec94of7Or94of8") = 0
                    dr_OtherAsset111AApplicable.Item("BalCG") = 0
                    ' From the NCAP1 efile record only txt1 is taken here, as the full
                    ' consideration; that record is read again further down for the cost fields.
                    RsChk.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RsChk.RecordCount > 0 Then dr_OtherAsset111AApplicable.Item("FullConsideration") = Val(RsChk.Fields("txt1").Value & "")
                    RsChk.Close()

                    ' RsChk is left open on the NCAP2 result after this block, because the
                    ' DeductSec48 row built next reads it too.
                    RsChk.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RsChk.RecordCount > 0 Then
                        dr_OtherAsset111AApplicable.Item("BalanceCG") = Val(RsChk.Fields("txt2").Value & "")
                        dr_OtherAsset111AApplicable.Item("LossSec94of7Or94of8") = Val(RsChk.Fields("txt3").Value & "")
                        dr_OtherAsset111AApplicable.Item("BalCG") = Val(RsChk.Fields("num1").Value & "")
                    End If
                    dr_OtherAsset111AApplicable.Item("OtherAsset111AApplicable_ID") = Val("20")
                    dr_OtherAsset111AApplicable.Item("ShortTermCapGainFor4_Id") = Val("19")
                    dt_OtherAsset111AApplicable.Rows.Add(dr_OtherAsset111AApplicable)

                    dr_DeductSec48 = dt_DeductSec48.NewRow
                    ' RsChk still points at the NCAP2 record here, so TotalDedn comes from NCAP2's
                    ' txt1, while the three cost fields below come from NCAP1. Closing RsChk
                    ' before this line would make RecordCount fail.
                    If RsChk.RecordCount > 0 Then
                        dr_DeductSec48.Item("TotalDedn") = Val(RsChk.Fields("txt1").Value & "")
                    Else
                        dr_DeductSec48.Item("TotalDedn") = 0
                    End If
                    RsChk.Close()

                    ' NCAP1 is queried a second time to supply acquisition, improvement and
                    ' transfer costs; each one falls back to zero when there is no NCAP1 record.
                    RsChk.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If RsChk.RecordCount > 0 Then
                        dr_DeductSec48.Item("AquisitCost") = Val(RsChk.Fields("txt2").Value & "")
                        dr_DeductSec48.Item("ImproveCost") = Val(RsChk.Fields("txt3").Value & "")
                        dr_DeductSec48.Item("ExpOnTrans") = Val(RsChk.Fields("num1").Value & "")
                    Else
                        dr_DeductSec48.Item("AquisitCost") = 0
                        dr_DeductSec48.Item("ImproveCost") = 0
                        dr_DeductSec48.Item("ExpOnTrans") = 0
                    End If
                    RsChk.Close()
                    ' This deduction row links to its parent through OtherAsset111AApplicable_ID =
                    ' 20; the other-asset row below uses the same number 20, but in its
                    ' OtherAsset_Id column.
                    dr_DeductSec48.Item("OtherAsset111AApplicable_ID") = Val("20")
                    dt_DeductSec48.Rows.Add(dr_DeductSec48)

                    ' CapGainSlumpSale gets two rows in this method: this one from the fig_s_s
                    ' fields under short-term id 19, and a later one from the fig_l_s fields under
                    ' long-term id 21.
                    dr_CapGainSlumpSale = dt_CapGainSlumpSale.NewRow
                    dr_CapGainSlumpSale.Item("FullConsideration") = Val((RsInc.Fields("fig_s_s1").Value & ""))
                    dr_CapGainSlumpSale.Item("NetWorthOfUTDivn") = Val((RsInc.Fields("fig_s_s2").Value & ""))
                    dr_CapGainSlumpSale.Item("CGSlumpSale") = Val((RsInc.Fields("fig_s_s3").Value & ""))
                    dr_CapGainSlumpSale.Item("DednUs54s") = Val((RsInc.Fields("fig_s_s4").Value & ""))
                    dr_CapGainSlumpSale.Item("NetCGSlumpSale") = Val((RsInc.Fields("fig_s_s5").Value & ""))
                    dr_CapGainSlumpSale.Item("ShortTermCapGainFor4_Id") = Val("19")
                    dt_CapGainSlumpSale.Rows.Add(dr_CapGainSlumpSale)

                    ' Other-asset row with id 20; its full consideration comes from fig_607, one
                    ' of the four figures tested on entry.
                    dr_OtherAsset = dt_OtherAsset.NewRow
                    dr_OtherAsset.Item("FullConsideration") = Val((RsInc.Fields("fig_607").Value & ""))
                    dr_OtherAsset.Item("BalanceCG") = Val((RsInc.Fields("fig_616").Value & ""))
                    dr_OtherAsset.Item("LossSec94of7Or94of8") = Val((RsInc.Fields("fig_947").Value & ""))
                    dr_OtherAsset.Item("ExemptionOrDednUs54s") = Val((RsInc.Fields("fig_3250").Value & ""))
                    dr_OtherAsset.Item("BalCG") = Val((RsInc.Fields("fig_2f").Value & ""))
                    dr_OtherAsset.Item("OtherAsset_Id") = Val("20")
                    dr_OtherAsset.Item("ShortTermCapGainFor4_Id") = Val("19")
                    dt_OtherAsset.Rows.Add(dr_OtherAsset)

                    ' DeductSec48 ends up with four rows, one for each parent: the 111A-applicable
                    ' row, the other-asset row, the 112 no-proviso row and the 112 proviso row.
                    ' Each row is told apart only by which parent id column it fills.
                    dr_DeductSec48 = dt_DeductSec48.NewRow
                    dr_DeductSec48.Item("AquisitCost") = Val((RsInc.Fields("fig_609").Value & ""))
                    dr_DeductSec48.Item("ImproveCost") = Val((RsInc.Fields("fig_610").Value & ""))
                    dr_DeductSec48.Item("ExpOnTrans") = Val((RsInc.Fields("fig_611").Value & ""))
                    dr_DeductSec48.Item("TotalDedn") = Val((RsInc.Fields("fig_biv").Value & ""))
                    dr_DeductSec48.Item("OtherAsset_Id") = Val("20")
                    dt_DeductSec48.Rows.Add(dr_DeductSec48)

                    '--School H
                    dr_LongTermCapGain4 = dt_LongTermCapGain4.NewRow
                    ' Long-term branch row with id 21; its NRIAssetSec48 figure is fixed at zero.
                    dr_LongTermCapGain4.Item("NRIAssetSec48") = Val("0")
                    dr_LongTermCapGain4.Item("AmtDeemedCGSec54") = Val((RsInc.Fields("fig_3385").Value & ""))
                    dr_LongTermCapGain4.Item("TotalLTCG") = Val((RsInc.Fields("fig_3390").Value & ""))
                    dr_LongTermCapGain4.Item("LongTermCapGain4_Id") = Val("21")
                    dr_LongTermCapGain4.Item("ScheduleCGFor4_Id") = Val("18")
                    dt_LongTermCapGain4.Rows.Add(dr_LongTermCapGain4)

                    ' Long-term slump-sale row from the fig_l_s fields, under long-term id 21;
                    ' fig_l_s1 is one of the entry test figures.
                    dr_CapGainSlumpSale = dt_CapGainSlumpSale.NewRow
                    dr_CapGainSlumpSale.Item("FullConsideration") = Val((RsInc.Fields("fig_l_s1").Value & ""))
                    dr_CapGainSlumpSale.Item("NetWorthOfUTDivn") = Val((RsInc.Fields("fig_l_s2").Value & ""))
                    dr_CapGainSlumpSale.Item("CGSlumpSale") = Val((RsInc.Fields("fig_l_s3").Value & ""))
                    dr_CapGainSlumpSale.Item("DednUs54s") = Val((RsInc.Fields("fig_l_s4").Value & ""))
                    dr_CapGainSlumpSale.Item("NetCGSlumpSale") = Val((RsInc.Fields("fig_l_s5").Value & ""))
                    dr_CapGainSlumpSale.Item("LongTermCapGain4_Id") = Val("21")
                    dt_CapGainSlumpSale.Rows.Add(dr_CapGainSlumpSale)

                    ' Id 22 ties this row to the deduction row built right after it; fig_657 is
                    ' one of the entry test figures.
                    dr_OtherAssetNoProviso112 = dt_OtherAssetNoProviso112.NewRow
                    dr_OtherAssetNoProviso112.Item("FullConsideration") = Val((RsInc.Fields("fig_657").Value & ""))
                    dr_OtherAssetNoProviso112.Item("BalanceCG") = Val((RsInc.Fields("fig_666").Value & ""))
                    dr_OtherAssetNoProviso112.Item("ExemptionOrDednUs54s") = Val((RsInc.Fields("fig_2d").Value & ""))
                    dr_OtherAssetNoProviso112.Item("BalLTCGNo112") = Val((RsInc.Fields("fig_2e").Value & ""))
                    dr_OtherAssetNoProviso112.Item("OtherAssetNoProviso112_Id") = Val("22")
                    dr_OtherAssetNoProviso112.Item("LongTermCapGain4_Id") = Val("21")
                    dt_OtherAssetNoProviso112.Rows.Add(dr_OtherAssetNoProviso112)

                    dr_DeductSec48 = dt_DeductSec48.NewRow
                    dr_DeductSec48.Item("AquisitCost") = Val((RsInc.Fields("fig_659").Value & ""))
                    dr_DeductSec48.Item("ImproveCost") = Val((RsInc.Fields("fig_660").Value & ""))
                    dr_DeductSec48.Item("ExpOnTrans") = Val((RsInc.Fields("fig_661").Value & ""))
                    dr_DeductSec48.Item("TotalDedn") = Val((RsInc.Fields("fig_2biv").Value & ""))
                    dr_DeductSec48.Item("OtherAssetNoProviso112_Id") = Val("22")
                    dt_DeductSec48.Rows.Add(dr_DeductSec48)

                    ' Id 23 ties this row to the last DeductSec48 row, whose costs come from the
                    ' fig_bi, fig_bii and fig_biii fields.
                    dr_OtherAssetProviso112 = dt_OtherAssetProviso112.NewRow
                    dr_OtherAssetProviso112.Item("FullConsideration") = Val((RsInc.Fields("fig_3355").Value & ""))
                    dr_OtherAssetProviso112.Item("BalanceCG") = Val((RsInc.Fields("fig_3365").Value & ""))
                    dr_OtherAssetProviso112.Item("ExemptionOrDednUs54s") = Val((RsInc.Fields("fig_3d").Value & ""))
                    dr_OtherAssetProviso112.Item("BalLTCG112") = Val((RsInc.Fields("fig_3e").Value & ""))
                    dr_OtherAssetProviso112.Item("OtherAssetProviso112_Id") = Val("23")
                    dr_OtherAssetProviso112.Item("LongTermCapGain4_Id") = Val("21")
                    dt_OtherAssetProviso112.Rows.Add(dr_OtherAssetProviso112)

                    dr_DeductSec48 = dt_DeductSec48.NewRow
                    dr_DeductSec48.Item("AquisitCost") = Val((RsInc.Fields("fig_bi").Value & ""))
                    dr_DeductSec48.Item("ImproveCost") = Val((RsInc.Fields("fig_bii").Value & ""))
                    dr_DeductSec48.Item("ExpOnTrans") = Val((RsInc.Fields("fig_biii").Value & ""))
                    dr_DeductSec48.Item("TotalDedn") = Val((RsInc.Fields("fig_3360").Value & ""))
                    dr_DeductSec48.Item("OtherAssetProviso112_Id") = Val("23")
                    dt_DeductSec48.Rows.Add(dr_DeductSec48)

                    '--School J
                    dr_AccruOrRecOfCG = dt_AccruOrRecOfCG.NewRow
                    ' Accrual block with id 24; the long-term (25), short-term (26), 112_1 (27)
                    ' and 111A (28) groups attach to it. Each group also adds one DateRange row
                    ' carrying its own id column.
                    dr_AccruOrRecOfCG.Item("AccruOrRecOfCG_Id") = Val("24")
                    dr_AccruOrRecOfCG.Item("ScheduleCGFor4_Id") = Val("18")
                    dt_AccruOrRecOfCG.Rows.Add(dr_AccruOrRecOfCG)

                    ' The 112_1 group and its date range are built only from 2010 on; an earlier
                    ' year skips both, so the DateRange table gets two rows instead of four.
                    If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                        dr_Long_Term_112_1_Applicable = dt_Long_Term_112_1_Applicable.NewRow
                        dr_Long_Term_112_1_Applicable.Item("Long-Term-112_1_Applicable_Id") = Val("27")
                        dr_Long_Term_112_1_Applicable.Item("AccruOrRecOfCG_Id") = Val("24")
                        dt_Long_Term_112_1_Applicable.Rows.Add(dr_Long_Term_112_1_Applicable)

                        dr_DateRange = dt_DateRange.NewRow
                        ' IIf replaces any non-positive amount with 0, so a stored "-500" or a
                        ' blank value becomes 0 and "1200" stays 1200. The four columns hold the
                        ' four period amounts in the order of the fig_l1_1 to fig_l1_4 fields.
                        dr_DateRange.Item("Upto15Of9") = IIf(Val((RsInc.Fields("fig_l1_1").Value & "")) > 0, Val((RsInc.Fields("fig_l1_1").Value & "")), 0)
                        dr_DateRange.Item("Up16Of9To15Of12") = IIf(Val((RsInc.Fields("fig_l1_2").Value & "")) > 0, Val((RsInc.Fields("fig_l1_2").Value & "")), 0)
                        dr_DateRange.Item("Up16Of12To15Of3") = IIf(Val((RsInc.Fields("fig_l1_3").Value & "")) > 0, Val((RsInc.Fields("fig_l1_3").Value & "")), 0)
                        dr_DateRange.Item("Up16Of3To31Of3") = IIf(Val((RsInc.Fields("fig_l1_4").Value & "")) > 0, Val((RsInc.Fields("fig_l1_4").Value & "")), 0)
                        dr_DateRange.Item("Long-Term-112_1_Applicable_Id") = Val("27")
                        dt_DateRange.Rows.Add(dr_DateRange)
                    End If

                    dr_Long_Term = dt_Long_Term.NewRow
                    dr_Long_Term.Item("Long-Term_Id") = Val("25")
                    dr_Long_Term.Item("AccruOrRecOfCG_Id") = Val("24")
                    dt_Long_Term.Rows.Add(dr_Long_Term)

                    ' The long-term date range is always added; it uses the fig_l1 to fig_l4
                    ' fields and the same clamp to zero.
                    dr_DateRange = dt_DateRange.NewRow
                    dr_DateRange.Item("Upto15Of9") = IIf(Val((RsInc.Fields("fig_l1").Value & "")) > 0, Val((RsInc.Fields("fig_l1").Value & "")), 0)
                    dr_DateRange.Item("Up16Of9To15Of12") = IIf(Val((RsInc.Fields("fig_l2").Value & "")) > 0, Val((RsInc.Fields("fig_l2").Value & "")), 0)
                    dr_DateRange.Item("Up16Of12To15Of3") = IIf(Val((RsInc.Fields("fig_l3").Value & "")) > 0, Val((RsInc.Fields("fig_l3").Value & "")), 0)
                    dr_DateRange.Item("Up16Of3To31Of3") = IIf(Val((RsInc.Fields("fig_l4").Value & "")) > 0, Val((RsInc.Fields("fig_l4").Value & "")), 0)
                    dr_DateRange.Item("Long-Term_Id") = Val("25")
                    dt_DateRange.Rows.Add(dr_DateRange)

                    ' The 111A short-term group needs the same 2010 minimum as the 112_1 group
                    ' above.
                    If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                        dr_Short_Term_Under_111A = dt_Short_Term_Under_111A.NewRow
                        dr_Short_Term_Under_111A.Item("Short-Term-Under-111A_Id") = Val("28")
                        dr_Short_Term_Under_111A.Item("AccruOrRecOfCG_Id") = Val("24")
                        dt_Short_Term_Under_111A.Rows.Add(dr_Short_Term_Under_111A)

                        dr_DateRange = dt_DateRange.NewRow
                        dr_DateRange.Item("Upto15Of9") = IIf(Val((RsInc.Fields("fig_s1_1").Value & "")) > 0, Val((RsInc.Fields("fig_s1_1").Value & "")), 0)
                        dr_DateRange.Item("Up16Of9To15Of12") = IIf(Val((RsInc.Fields("fig_s1_2").Value & "")) > 0, Val((RsInc.Fields("fig_s1_2").Value & "")), 0)
                        dr_DateRange.Item("Up16Of12To15Of3") = IIf(Val((RsInc.Fields("fig_s1_3").Value & "")) > 0, Val((RsInc.Fields("fig_s1_3").Value & "")), 0)
                        dr_DateRange.Item("Up16Of3To31Of3") = IIf(Val((RsInc.Fields("fig_s1_4").Value & "")) > 0, Val((RsInc.Fields("fig_s1_4").Value & "")), 0)
                        dr_DateRange.Item("Short-Term-Under-111A_Id") = Val("28")
                        dt_DateRange.Rows.Add(dr_DateRange)
                    End If

                    ' The short-term group (26) is added in every year, with its date range taken
                    ' from fig_s1 to fig_s4.
                    dr_Short_Term = dt_Short_Term.NewRow
                    dr_Short_Term.Item("Short-Term_Id") = Val("26")
                    dr_Short_Term.Item("AccruOrRecOfCG_Id") = Val("24")
                    dt_Short_Term.Rows.Add(dr_Short_Term)

                    dr_DateRange = dt_DateRange.NewRow
                    dr_DateRange.Item("Upto15Of9") = IIf(Val((RsInc.Fields("fig_s1").Value & "")) > 0, Val((RsInc.Fields("fig_s1").Value & "")), 0)
                    dr_DateRange.Item("Up16Of9To15Of12") = IIf(Val((RsInc.Fields("fig_s2").Value & "")) > 0, Val((RsInc.Fields("fig_s2").Value & "")), 0)
                    dr_DateRange.Item("Up16Of12To15Of3") = IIf(Val((RsInc.Fields("fig_s3").Value & "")) > 0, Val((RsInc.Fields("fig_s3").Value & "")), 0)
                    dr_DateRange.Item("Up16Of3To31Of3") = IIf(Val((RsInc.Fields("fig_s4").Value & "")) > 0, Val((RsInc.Fields("fig_s4").Value & "")), 0)
                    dr_DateRange.Item("Short-Term_Id") = Val("26")
                    dt_DateRange.Rows.Add(dr_DateRange)
                End If
            End If
            ' RsInc is closed whether or not the query found a record, since it was opened above
            ' in every case.
            RsInc.Close()
            RsInc = Nothing
        End If
    End Sub

End Class

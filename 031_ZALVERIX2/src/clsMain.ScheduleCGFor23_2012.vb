' Copies one client's capital-gains figures into a set of linked tables inside a DataSet supplied
' by the caller. The figures come from the ret_cgain row whose code matches Glcode, plus extra
' short-term detail from efile rows of type NCAP1 and NCAP2. Each child row points to its parent
' through fixed numeric Ids: 18 for the schedule, 19 for short-term, 21 for long-term, 24 for
' accrual, and 20 and 22 to 28 for the sub-groups, so the nesting depends on those literals rather
' than on generated keys. Which columns and tables get filled depends on the first four characters
' of GlYear, compared against 2010, 2013 and 2015. Glcode, GlYear and con are read here but not
' declared in this method.
Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' das must already hold every table named below, with matching columns. DataSet.Tables returns
    ''' Nothing for an unknown name, and the first NewRow on that table would then throw. Rows are
    ''' only ever added, so calling this twice adds a second set of rows carrying the same fixed
    ''' Ids.
    ''' </summary>
    Sub ScheduleCGFor23_Details_2012(ByRef das As DataSet)
        Dim dtScheduleCGFor23 As New DataTable
        Dim dr1 As DataRow
        Dim dtShortTermCapGainFor23 As New DataTable
        Dim dr2 As DataRow

        Dim dtNRIAssetSec48Dtl As New DataTable
        Dim drNRIAssetSec48Dtl As DataRow

        Dim dtOtherAsset111AApplicable As New DataTable
        Dim drOtherAsset111AApplicable As DataRow

        Dim dtOtherAsset As New DataTable
        Dim drOtherAsset As DataRow

        Dim dtDeductSec48 As New DataTable
        Dim drDeductSec48 As DataRow

        Dim dtLongTermCapGain23 As New DataTable
        Dim drLongTermCapGain23 As DataRow

        Dim dtOtherAssetNoProviso112 As New DataTable
        Dim drOtherAssetNoProviso112 As DataRow

        Dim dtOtherAssetProviso112 As New DataTable
        Dim drOtherAssetProviso112 As DataRow

        Dim dtAccruOrRecOfCG As New DataTable
        Dim drAccruOrRecOfCG As DataRow

        Dim dtLong_Term As New DataTable
        Dim drLong_Term As DataRow

        Dim dtRangeChapter6 As New DataTable
        Dim drRangeChapter6 As DataRow

        Dim dtShort_Term As New DataTable
        Dim drShort_Term As DataRow

        Dim dtLong_Term112_1_Applicable As New DataTable
        Dim drLong_Term112_1_Applicable As DataRow

        Dim dtShort_Term111A As New DataTable
        Dim drShort_Term111A As DataRow

        ' Client-side cursors give an accurate RecordCount, and the RecordCount > 0 tests below
        ' rely on that.
        Dim rsCapGain As New Recordset
        rsCapGain.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsnew As New Recordset
        rsnew.CursorLocation = CursorLocationEnum.adUseClient

        ' These assignments replace the empty tables created in the declarations, so every row
        ' added below goes straight into das.
        dtScheduleCGFor23 = das.Tables("ScheduleCGFor23")
        dtShortTermCapGainFor23 = das.Tables("ShortTermCapGainFor23")
        dtNRIAssetSec48Dtl = das.Tables("NRIAssetSec48Dtl")
        dtOtherAsset111AApplicable = das.Tables("OtherAsset111AApplicable")
        dtOtherAsset = das.Tables("OtherAsset")
        dtDeductSec48 = das.Tables("DeductSec48")
        dtLongTermCapGain23 = das.Tables("LongTermCapGain23")
        dtOtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")
        dtOtherAssetProviso112 = das.Tables("OtherAssetProviso112")
        dtAccruOrRecOfCG = das.Tables("AccruOrRecOfCG")
        dtLong_Term = das.Tables("Long-Term")
        dtRangeChapter6 = das.Tables("DateRange")
        dtShort_Term = das.Tables("Short-Term")
        dtLong_Term112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")
        dtShort_Term111A = das.Tables("Short-Term-Under-111A")

        ' Doubling single quotes keeps a code containing an apostrophe inside the SQL literal.
        ' When several rows match, only the first is used.
        rsCapGain.Open("select * from ret_cgain where code = '" + Replace(Trim(Glcode), "'", "''") + "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCapGain.RecordCount > 0 Then
            rsCapGain.MoveFirst()
            ' If all three headline figures are zero, nothing is added to das. The recordset is
            ' still closed at the end.
            If Val(rsCapGain.Fields("fig_3400").Value & "") <> 0 Or Val(rsCapGain.Fields("fig_607").Value & "") <> 0 Or Val(rsCapGain.Fields("fig_657").Value & "") <> 0 Then
                dr1 = dtScheduleCGFor23.NewRow
                ' Concatenating an empty string turns a database Null into "", which Val reads as
                ' 0. Val also stops at the first non-numeric character, so "1,200" yields 1, not
                ' 1200.
                dr1("TotScheduleCGFor23") = Val(rsCapGain.Fields("fig_3400").Value & "")
                ' Id 18 ties the short-term, long-term and accrual parents to this schedule row.
                dr1("ScheduleCGFor23_Id") = Val("18")
                dr1("ZALVERIX2_Id") = Val("1")
                dtScheduleCGFor23.Rows.Add(dr1)

                dr2 = dtShortTermCapGainFor23.NewRow
                ' Mid takes the leading year. With GlYear "2012-13" the value is 2012, so this
                ' branch runs and the two section 111A columns are filled. With "2015-16",
                ' fig_3255 goes to TotalAmtDeemedStcg instead of AmtDeemedCGSec54.
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    dr2("NRIAssetSec48") = Val("0")
                End If
                If Val(Mid(GlYear, 1, 4)) < 2015 Then
                    dr2("AmtDeemedCGSec54") = Val(rsCapGain.Fields("fig_3255").Value & "")
                Else
                    dr2("TotalAmtDeemedStcg") = Val(rsCapGain.Fields("fig_3255").Value & "")
                End If
                dr2("TotalSTCG") = Val(rsCapGain.Fields("fig_3260").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    dr2("STCGSec111A") = Val(rsCapGain.Fields("fig_650").Value & "")
                    dr2("STCGNotSec111A") = Val(rsCapGain.Fields("fig_649").Value & "")
                End If
                dr2("ShortTermCapGainFor23_Id") = Val("19")
                dr2("ScheduleCGFor23_Id") = Val("18")
                dtShortTermCapGainFor23.Rows.Add(dr2)

                ' From year 2013 onward, a short-term breakdown filled from efile is added
                ' alongside the ret_cgain figures. Before 2013, these three tables get no rows.
                If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                    drNRIAssetSec48Dtl = dtNRIAssetSec48Dtl.NewRow
                    drNRIAssetSec48Dtl("NRI111AApplicable") = 0
                    drNRIAssetSec48Dtl("NRI111ANotApplicable") = 0
                    drNRIAssetSec48Dtl("ShortTermCapGainFor23_Id") = Val("19")
                    dtNRIAssetSec48Dtl.Rows.Add(drNRIAssetSec48Dtl)

                    drOtherAsset111AApplicable = dtOtherAsset111AApplicable.NewRow
                    drOtherAsset111AApplicable("FullConsideration") = 0
                    drOtherAsset111AApplicable("BalanceCG") = 0
                    drOtherAsset111AApplicable("LossSec94of7Or94of8") = 0
                    drOtherAsset111AApplicable("BalCG") = 0

                    ' From the NCAP1 row, only txt1 is used here. Its txt2, txt3 and num1 are read
                    ' again further down for the deduction row.
                    rsnew.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsnew.RecordCount > 0 Then
                        drOtherAsset111AApplicable("FullConsideration") = Val(rsnew.Fields("txt1").Value & "")
                    End If
                    rsnew.Close()
                    ' When no NCAP2 row exists, the zeros set just above remain.
                    rsnew.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'NCAP2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsnew.RecordCount > 0 Then
                        drOtherAsset111AApplicable("BalanceCG") = Val(rsnew.Fields("txt2").Value & "")
                        drOtherAsset111AApplicable("LossSec94of7Or94of8") = Val(rsnew.Fields("txt3").Value & "")
                        drOtherAsset111AApplicable("BalCG") = Val(rsnew.Fields("num1").Value & "")
                    End If
                    drOtherAsset111AApplicable("OtherAsset111AApplicable_ID") = Val("20")
                    drOtherAsset111AApplicable("ShortTermCapGainFor23_Id") = Val("19")
                    dtOtherAsset111AApplicable.Rows.Add(drOtherAsset111AApplicable)

                    drDeductSec48 = dtDeductSec48.NewRow
                    ' rsnew still holds the NCAP2 result at this point, so TotalDedn comes from
                    ' NCAP2's txt1. The Close must stay after this read; moving it earlier would
                    ' make the field access fail.
                    If rsnew.RecordCount > 0 Then
                        drDeductSec48("TotalDedn") = Val(rsnew.Fields("txt1").Value & "")
                    Else
                        drDeductSec48("TotalDedn") = 0
                    End If
                    rsnew.Close()

                    ' NCAP1 is reopened because the NCAP2 query replaced it. If no NCAP1 row
                    ' exists, all three costs are set to zero.
                    rsnew.Open("select * from efile where code = '" + Replace(Trim(Glcode), "'", "''") + "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsnew.RecordCount > 0 Then
                        drDeductSec48("AquisitCost") = Val(rsnew.Fields("txt2").Value & "")
                        drDeductSec48("ImproveCost") = Val(rsnew.Fields("txt3").Value & "")
                        drDeductSec48("ExpOnTrans") = Val(rsnew.Fields("num1").Value & "")
                    Else
                        drDeductSec48("AquisitCost") = 0
                        drDeductSec48("ImproveCost") = 0
                        drDeductSec48("ExpOnTrans") = 0
                    End If
                    rsnew.Close()
                    ' Id 20 is also used by OtherAsset below. Each deduction row names its parent
                    ' through whichever Id column is filled, and the other Id columns stay unset.
                    drDeductSec48("OtherAsset111AApplicable_ID") = Val("20")
                    dtDeductSec48.Rows.Add(drDeductSec48)
                End If

                drOtherAsset = dtOtherAsset.NewRow
                drOtherAsset("FullConsideration") = Val(rsCapGain.Fields("fig_607").Value & "")
                drOtherAsset("BalanceCG") = Val(rsCapGain.Fields("fig_616").Value & "")
                drOtherAsset("LossSec94of7Or94of8") = Val(rsCapGain.Fields("fig_947").Value & "")
                drOtherAsset("ExemptionOrDednUs54s") = Val(rsCapGain.Fields("fig_3250").Value & "")
                drOtherAsset("BalCG") = Val(rsCapGain.Fields("fig_2f").Value & "")
                drOtherAsset("OtherAsset_Id") = Val("20")
                drOtherAsset("ShortTermCapGainFor23_Id") = Val("19")
                dtOtherAsset.Rows.Add(drOtherAsset)

                ' DeductSec48 receives four rows per call from 2013 onward and three before that.
                ' Each row is linked through a different parent Id column:
                ' OtherAsset111AApplicable_ID, OtherAsset_Id, OtherAssetNoProviso112_Id or
                ' OtherAssetProviso112_Id.
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rsCapGain.Fields("fig_609").Value & "")
                drDeductSec48("ImproveCost") = Val(rsCapGain.Fields("fig_610").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rsCapGain.Fields("fig_611").Value & "")
                drDeductSec48("TotalDedn") = Val(rsCapGain.Fields("fig_biv").Value & "")
                drDeductSec48("OtherAsset_Id") = Val("20")
                dtDeductSec48.Rows.Add(drDeductSec48)

                drLongTermCapGain23 = dtLongTermCapGain23.NewRow
                ' NRIAssetSec48 is written as zero on every path.
                drLongTermCapGain23("NRIAssetSec48") = Val("0")
                drLongTermCapGain23("AmtDeemedCGSec54") = Val(rsCapGain.Fields("fig_3385").Value & "")
                drLongTermCapGain23("TotalLTCG") = Val(rsCapGain.Fields("fig_3390").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    drLongTermCapGain23("TotalLTCGUS112Ex") = Val(rsCapGain.Fields("fig_3e").Value & "")
                    ' fig_3385 is counted twice: as the deemed gain above, and inside this sum.
                    ' For example, fig_2e 40000 plus fig_3385 10000 gives 50000.
                    drLongTermCapGain23("TotalLTCGUS112NotEx") = Val(rsCapGain.Fields("fig_2e").Value & "") + Val(rsCapGain.Fields("fig_3385").Value & "")
                End If
                drLongTermCapGain23("LongTermCapGain23_Id") = Val("21")
                drLongTermCapGain23("ScheduleCGFor23_Id") = Val("18")
                dtLongTermCapGain23.Rows.Add(drLongTermCapGain23)

                ' fig_2e appears both here as the balance and in the pre-2013 not-exempt total
                ' above, so the two stay consistent.
                drOtherAssetNoProviso112 = dtOtherAssetNoProviso112.NewRow
                drOtherAssetNoProviso112("FullConsideration") = Val(rsCapGain.Fields("fig_657").Value & "")
                drOtherAssetNoProviso112("BalanceCG") = Val(rsCapGain.Fields("fig_666").Value & "")
                drOtherAssetNoProviso112("ExemptionOrDednUs54s") = Val(rsCapGain.Fields("fig_2d").Value & "")
                drOtherAssetNoProviso112("BalLTCGNo112") = Val(rsCapGain.Fields("fig_2e").Value & "")
                drOtherAssetNoProviso112("OtherAssetNoProviso112_Id") = Val("22")
                drOtherAssetNoProviso112("LongTermCapGain23_Id") = Val("21")
                dtOtherAssetNoProviso112.Rows.Add(drOtherAssetNoProviso112)

                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rsCapGain.Fields("fig_659").Value & "")
                drDeductSec48("ImproveCost") = Val(rsCapGain.Fields("fig_660").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rsCapGain.Fields("fig_661").Value & "")
                drDeductSec48("TotalDedn") = Val(rsCapGain.Fields("fig_2biv").Value & "")
                drDeductSec48("OtherAssetNoProviso112_Id") = Val("22")
                dtDeductSec48.Rows.Add(drDeductSec48)

                ' The proviso group mirrors the no-proviso one. Its balance fig_3e matches the
                ' pre-2013 TotalLTCGUS112Ex value.
                drOtherAssetProviso112 = dtOtherAssetProviso112.NewRow
                drOtherAssetProviso112("FullConsideration") = Val(rsCapGain.Fields("fig_3355").Value & "")
                drOtherAssetProviso112("BalanceCG") = Val(rsCapGain.Fields("fig_3365").Value & "")
                drOtherAssetProviso112("ExemptionOrDednUs54s") = Val(rsCapGain.Fields("fig_3d").Value & "")
                drOtherAssetProviso112("BalLTCG112") = Val(rsCapGain.Fields("fig_3e").Value & "")
                drOtherAssetProviso112("OtherAssetProviso112_Id") = Val("23")
                drOtherAssetProviso112("LongTermCapGain23_Id") = Val("21")
                dtOtherAssetProviso112.Rows.Add(drOtherAssetProviso112)

                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rsCapGain.Fields("fig_bi").Value & "")
                drDeductSec48("ImproveCost") = Val(rsCapGain.Fields("fig_bii").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rsCapGain.Fields("fig_biii").Value & "")
                drDeductSec48("TotalDedn") = Val(rsCapGain.Fields("fig_3360").Value & "")
                drDeductSec48("OtherAssetProviso112_Id") = Val("23")
                dtDeductSec48.Rows.Add(drDeductSec48)


                ' This row carries only Ids. It is the parent, under Id 24, of the up to four
                ' groups that follow.
                drAccruOrRecOfCG = dtAccruOrRecOfCG.NewRow
                drAccruOrRecOfCG("AccruOrRecOfCG_Id") = Val("24")
                drAccruOrRecOfCG("ScheduleCGFor23_Id") = Val("18")
                dtAccruOrRecOfCG.Rows.Add(drAccruOrRecOfCG)


                ' From year 2010 onward, the 112(1)-applicable group (Id 27) and its date-range
                ' row are added. Earlier years get only the plain long-term and short-term groups.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then


                    drLong_Term112_1_Applicable = dtLong_Term112_1_Applicable.NewRow
                    drLong_Term112_1_Applicable("Long-Term-112_1_Applicable_Id") = Val("27")
                    drLong_Term112_1_Applicable("AccruOrRecOfCG_Id") = Val("24")
                    dtLong_Term112_1_Applicable.Rows.Add(drLong_Term112_1_Applicable)


                    ' The DateRange table gets two to four rows per call. Each row is tied to
                    ' exactly one group through one of four Id columns (27, 25, 28 or 26), and the
                    ' other three stay unset.
                    drRangeChapter6 = dtRangeChapter6.NewRow
                    ' Each quarter value is clamped at zero. For example, fig_l1_1 of -500 is
                    ' stored as 0 and 300 is stored as 300. Both IIf branches are evaluated, which
                    ' is harmless here because Val has no side effects.
                    drRangeChapter6("Upto15Of9") = IIf(Val(rsCapGain.Fields("fig_l1_1").Value & "") > 0, Val(rsCapGain.Fields("fig_l1_1").Value & ""), 0)
                    drRangeChapter6("Up16Of9To15Of12") = IIf(Val(rsCapGain.Fields("fig_l1_2").Value & "") > 0, Val(rsCapGain.Fields("fig_l1_2").Value & ""), 0)
                    drRangeChapter6("Up16Of12To15Of3") = IIf(Val(rsCapGain.Fields("fig_l1_3").Value & "") > 0, Val(rsCapGain.Fields("fig_l1_3").Value & ""), 0)
                    drRangeChapter6("Up16Of3To31Of3") = IIf(Val(rsCapGain.Fields("fig_l1_4").Value & "") > 0, Val(rsCapGain.Fields("fig_l1_4").Value & ""), 0)
                    drRangeChapter6("Long-Term-112_1_Applicable_Id") = Val("27")
                    dtRangeChapter6.Rows.Add(drRangeChapter6)

                End If

                ' The long-term group is added for every year, with Id 25.
                drLong_Term = dtLong_Term.NewRow
                drLong_Term("Long-Term_Id") = Val("25")
                drLong_Term("AccruOrRecOfCG_Id") = Val("24")
                dtLong_Term.Rows.Add(drLong_Term)


                drRangeChapter6 = dtRangeChapter6.NewRow
                ' These columns use the plain fig_l1 to fig_l4 figures rather than the _1 to _4
                ' variants used for the 112(1) row.
                drRangeChapter6("Upto15Of9") = IIf(Val(rsCapGain.Fields("fig_l1").Value & "") > 0, Val(rsCapGain.Fields("fig_l1").Value & ""), 0)
                drRangeChapter6("Up16Of9To15Of12") = IIf(Val(rsCapGain.Fields("fig_l2").Value & "") > 0, Val(rsCapGain.Fields("fig_l2").Value & ""), 0)
                drRangeChapter6("Up16Of12To15Of3") = IIf(Val(rsCapGain.Fields("fig_l3").Value & "") > 0, Val(rsCapGain.Fields("fig_l3").Value & ""), 0)
                drRangeChapter6("Up16Of3To31Of3") = IIf(Val(rsCapGain.Fields("fig_l4").Value & "") > 0, Val(rsCapGain.Fields("fig_l4").Value & ""), 0)
                drRangeChapter6("Long-Term_Id") = Val("25")
                dtRangeChapter6.Rows.Add(drRangeChapter6)

                If Val(Mid(GlYear, 1, 4)) >= 2010 Then

                    ' From year 2010 onward, a short-term section 111A group (Id 28) is added with
                    ' its own quarter split, taken from fig_s1_1 to fig_s1_4.
                    drShort_Term111A = dtShort_Term111A.NewRow
                    drShort_Term111A("Short-Term-Under-111A_Id") = Val("28")
                    drShort_Term111A("AccruOrRecOfCG_Id") = Val("24")
                    dtShort_Term111A.Rows.Add(drShort_Term111A)

                    drRangeChapter6 = dtRangeChapter6.NewRow
                    drRangeChapter6("Upto15Of9") = IIf(Val(rsCapGain.Fields("fig_s1_1").Value & "") > 0, Val(rsCapGain.Fields("fig_s1_1").Value & ""), 0)
                    drRangeChapter6("Up16Of9To15Of12") = IIf(Val(rsCapGain.Fields("fig_s1_2").Value & "") > 0, Val(rsCapGain.Fields("fig_s1_2").Value & ""), 0)
                    drRangeChapter6("Up16Of12To15Of3") = IIf(Val(rsCapGain.Fields("fig_s1_3").Value & "") > 0, Val(rsCapGain.Fields("fig_s1_3").Value & ""), 0)
                    drRangeChapter6("Up16Of3To31Of3") = IIf(Val(rsCapGain.Fields("fig_s1_4").Value & "") > 0, Val(rsCapGain.Fields("fig_s1_4").Value & ""), 0)
                    drRangeChapter6("Short-Term-Under-111A_Id") = Val("28")
                    dtRangeChapter6.Rows.Add(drRangeChapter6)
                End If

                ' The short-term group is added for every year, with Id 26. Its date-range row
                ' comes from fig_s1 to fig_s4.
                drShort_Term = dtShort_Term.NewRow
                drShort_Term("Short-Term_Id") = Val("26")
                drShort_Term("AccruOrRecOfCG_Id") = Val("24")
                dtShort_Term.Rows.Add(drShort_Term)

                drRangeChapter6 = dtRangeChapter6.NewRow
                drRangeChapter6("Upto15Of9") = IIf(Val(rsCapGain.Fields("fig_s1").Value & "") > 0, Val(rsCapGain.Fields("fig_s1").Value & ""), 0)
                drRangeChapter6("Up16Of9To15Of12") = IIf(Val(rsCapGain.Fields("fig_s2").Value & "") > 0, Val(rsCapGain.Fields("fig_s2").Value & ""), 0)
                drRangeChapter6("Up16Of12To15Of3") = IIf(Val(rsCapGain.Fields("fig_s3").Value & "") > 0, Val(rsCapGain.Fields("fig_s3").Value & ""), 0)
                drRangeChapter6("Up16Of3To31Of3") = IIf(Val(rsCapGain.Fields("fig_s4").Value & "") > 0, Val(rsCapGain.Fields("fig_s4").Value & ""), 0)
                drRangeChapter6("Short-Term_Id") = Val("26")
                dtRangeChapter6.Rows.Add(drRangeChapter6)

            End If
        End If
        ' rsnew is closed after each of its queries inside the 2013 branch, so only rsCapGain
        ' remains open here. It is closed whether or not a row matched.
        rsCapGain.Close()
        rsCapGain = Nothing
    End Sub

End Class

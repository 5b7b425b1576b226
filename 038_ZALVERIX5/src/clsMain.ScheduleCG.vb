' Reads the capital-gains record for the current code from the ret_cgain table through ADODB and
' copies its figure columns into rows of the Schedule CG tables of the DataSet passed in. The rows
' are linked by fixed Id values used as parent/child keys: the ScheduleCG row (18) parents the
' short-term (19), long-term (21) and accrual (24) rows, and those parent the asset, deduction and
' date-range rows. Nothing is added unless a record exists and at least one of five headline
' figures is nonzero. Some rows are added only when the year prefix of GlYear is 2010 or later.
' The method relies on Glcode, GlYear and the open connection con, none of which it declares.
Imports ADODB
Partial Public Class clsMain
#Region "ScheduleCG_Details"
    ''' <summary>
    ''' das must already hold every table named below; a missing name makes das.Tables return
    ''' Nothing, and the first NewRow on it fails.
    ''' </summary>
    Public Sub ScheduleCG_Details(ByRef das As System.Data.DataSet)

        Dim drow2A As DataRow
        Dim drow2ACC As DataRow
        Dim drow2B As DataRow
        Dim drow112A As DataRow
        Dim drow112B As DataRow
        Dim drowavii As DataRow

        Dim drow112C As DataRow
        Dim drowtbl10 As DataRow

        Dim rssql As ADODB.Recordset

        '-----------Table Declaration-----------
        Dim tbl1 As New DataTable
        Dim tbl2ACC As New DataTable
        Dim tbl2AB As New DataTable
        Dim tbl2B As New DataTable
        Dim tbl2Aiv As New DataTable
        Dim tbl2A As New DataTable
        Dim tbl112C As New DataTable
        Dim tbl112B As New DataTable
        Dim tbl112D As New DataTable
        Dim tbl112A As New DataTable
        Dim tbl10 As New DataTable
        Dim drowtbl13 As DataRow
        '---------------------------------------
        tbl1 = das.Tables("ScheduleCG")
        Dim dtw1 As DataRow



        ' CapGainSlumpSale (tbl2AB) gets two rows, one short-term and one long-term. DeductSec48
        ' (tbl2B) gets three rows, one for each other-asset id: 20, 22 and 23.
        tbl2ACC = das.Tables("ShortTermCapGain")
        tbl2AB = das.Tables("CapGainSlumpSale")
        tbl2Aiv = das.Tables("OtherAsset")
        tbl2B = das.Tables("DeductSec48")
        tbl10 = das.Tables("LongTermCapGain")
        tbl112A = das.Tables("OtherAssetNoProviso112")
        tbl112B = das.Tables("OtherAssetProviso112")

        tbl2A = das.Tables("AccruOrRecOfCG")
        tbl112C = das.Tables("Long-Term")
        tbl112D = das.Tables("DateRange")

        '112-proviso 2nd proviso
        Dim tbl112_2ndProv As DataTable = das.Tables("Long-Term-112_1_Applicable")

        ' These two tables, with Long-Term-112_1_Applicable, are siblings under the accrual row
        ' 24. Each of them also owns one DateRange row.
        Dim tblSTR As DataTable = das.Tables("Short-Term")
        Dim tblSTRProvSecond As DataTable = das.Tables("Short-Term-Under-111A")

        rssql = New Recordset
        ' A client-side cursor makes RecordCount return the real row count, so the test below can
        ' rely on it being above zero.
        rssql.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so that a value such as O'Neil stays inside the
        ' SQL string literal.
        rssql.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no matching record, no rows are added to any table and the method goes straight to
        ' closing the recordset.
        If rssql.RecordCount > 0 Then
            rssql.MoveFirst()
            ' Appending "" turns a Null field into "", and Val("") is 0, so null columns count as
            ' zero here and in every read below. For example, if only fig_607 is 5000, the whole
            ' row tree is still built and every other value is 0.
            If Val((rssql!fig_3400 & "")) <> 0 Or Val((rssql!fig_s_s1 & "")) <> 0 _
            Or Val((rssql!fig_607 & "")) <> 0 Or Val((rssql!fig_l_s1 & "")) <> 0 _
            Or Val((rssql!fig_657 & "")) <> 0 Then

                dtw1 = tbl1.NewRow
                ' Val("18") yields the Double 18, the key that the child rows below repeat in
                ' their ScheduleCG_Id column.
                dtw1("ScheduleCG_Id") = Val("18")
                dtw1("IncChargeableHeadCapGain") = Val((rssql!fig_3400 & ""))
                dtw1("ZALVERIX5_Id") = Val("1")

                tbl1.Rows.Add(dtw1)

                ''='Part B Table 2 Start====================================

                drow2ACC = tbl2ACC.NewRow
                ' Mid takes the first four characters of GlYear, so "2012-13" gives 2012 and sets
                ' the column to 0. From 2013 onward the column is left at its default.
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    drow2ACC("NRIAssetSec48") = Val("0")
                End If
                drow2ACC("DeemedSTCGDeprAsset") = Val((rssql!fig_643 & ""))
                drow2ACC("AmtDeemedCGSec54") = Val((rssql!fig_3255 & ""))
                drow2ACC("TotalSTCG") = Val((rssql!fig_3260 & ""))
                drow2ACC("STCGSec111A") = Val((rssql!fig_650 & ""))
                drow2ACC("STCGNotSec111A") = Val((rssql!fig_649 & ""))
                drow2ACC("ShortTermCapGain_Id") = Val("19")


                drow2ACC("ScheduleCG_Id") = Val("18")
                tbl2ACC.Rows.Add(drow2ACC)

                ''--------------------
                drow2ACC = tbl2AB.NewRow

                drow2ACC("FullConsideration") = Val((rssql!fig_s_s1 & ""))
                drow2ACC("NetWorthOfUTDivn") = Val((rssql!fig_s_s2 & ""))
                drow2ACC("CGSlumpSale") = Val((rssql!fig_s_s3 & ""))
                drow2ACC("DednUs54s") = Val((rssql!fig_s_s4 & ""))
                drow2ACC("NetCGSlumpSale") = Val((rssql!fig_s_s5 & ""))
                drow2ACC("ShortTermCapGain_Id") = Val("19")

                tbl2AB.Rows.Add(drow2ACC)

                ' Other-asset row 20 sits under short-term parent 19. Its deduction costs go into
                ' DeductSec48 next, keyed by OtherAsset_Id 20.
                drowavii = tbl2Aiv.NewRow

                drowavii("FullConsideration") = Val((rssql!fig_607 & ""))
                drowavii("BalanceCG") = Val((rssql!fig_616 & ""))
                drowavii("LossSec94of7Or94of8") = Val((rssql!fig_947 & ""))
                drowavii("ExemptionOrDednUs54s") = Val((rssql!fig_3250 & ""))
                drowavii("BalSCG") = Val((rssql!fig_2f & ""))
                drowavii("OtherAsset_Id") = Val("20")

                drowavii("ShortTermCapGain_Id") = Val("19")

                tbl2Aiv.Rows.Add(drowavii)

                drow2B = tbl2B.NewRow
                drow2B("AquisitCost") = Val((rssql!fig_609 & ""))
                drow2B("ImproveCost") = Val((rssql!fig_610 & ""))
                drow2B("ExpOnTrans") = Val((rssql!fig_611 & ""))
                drow2B("TotalDedn") = Val((rssql!fig_biv & ""))
                drow2B("OtherAsset_Id") = Val("20")
                tbl2B.Rows.Add(drow2B)


                '===============Long Term===========================

                drowtbl10 = tbl10.NewRow
                ' Unlike the short-term row, NRIAssetSec48 is set to 0 here for every year. Id 21
                ' is the long-term parent used by the next four rows.
                drowtbl10("NRIAssetSec48") = Val("0")
                drowtbl10("AmtDeemedCGSec54") = Val((rssql!fig_3385 & ""))
                drowtbl10("TotalLTCG") = Val((rssql!fig_3390 & ""))
                drowtbl10("LongTermCapGain_Id") = Val("21")
                drowtbl10("ScheduleCG_Id") = Val("18")
                tbl10.Rows.Add(drowtbl10)

                ' This is the second CapGainSlumpSale row. It uses the fig_l_s columns and is
                ' linked through LongTermCapGain_Id, not ShortTermCapGain_Id.
                drow2ACC = tbl2AB.NewRow

                drow2ACC("FullConsideration") = Val((rssql!fig_l_s1 & ""))
                drow2ACC("NetWorthOfUTDivn") = Val((rssql!fig_l_s2 & ""))
                drow2ACC("CGSlumpSale") = Val((rssql!fig_l_s3 & ""))
                drow2ACC("DednUs54s") = Val((rssql!fig_l_s4 & ""))
                drow2ACC("NetCGSlumpSale") = Val((rssql!fig_l_s5 & ""))
                drow2ACC("LongTermCapGain_Id") = Val("21")

                tbl2AB.Rows.Add(drow2ACC)

                ' Row 22 holds long-term other-asset figures without the proviso, and the
                ' DeductSec48 row after it carries its costs.
                drow112A = tbl112A.NewRow

                drow112A("FullConsideration") = Val((rssql!fig_657 & ""))
                drow112A("BalanceCG") = Val((rssql!fig_666 & ""))
                drow112A("ExemptionOrDednUs54s") = Val((rssql!fig_2d & ""))
                drow112A("BalLTCGNo112") = Val((rssql!fig_2e & ""))
                drow112A("OtherAssetNoProviso112_Id") = Val("22")
                drow112A("LongTermCapGain_Id") = Val("21")

                tbl112A.Rows.Add(drow112A)

                drow2B = tbl2B.NewRow
                drow2B("AquisitCost") = Val((rssql!fig_659 & ""))
                drow2B("ImproveCost") = Val((rssql!fig_660 & ""))
                drow2B("ExpOnTrans") = Val((rssql!fig_661 & ""))
                drow2B("TotalDedn") = Val((rssql!fig_2biv & ""))
                drow2B("OtherAssetNoProviso112_Id") = Val("22")
                tbl2B.Rows.Add(drow2B)

                ' Row 23 holds the proviso variant. Its deduction row takes cost figures from
                ' fig_bi, fig_bii and fig_biii, with the total from fig_3360.
                drow112B = tbl112B.NewRow

                drow112B("FullConsideration") = Val((rssql!fig_3355 & ""))
                drow112B("BalanceCG") = Val((rssql!fig_3365 & ""))
                drow112B("ExemptionOrDednUs54s") = Val((rssql!fig_3d & ""))
                drow112B("BalLTCG112") = Val((rssql!fig_3e & ""))
                drow112B("OtherAssetProviso112_Id") = Val("23")
                drow112B("LongTermCapGain_Id") = Val("21")

                tbl112B.Rows.Add(drow112B)

                drow2B = tbl2B.NewRow

                drow2B("AquisitCost") = Val((rssql!fig_bi & ""))
                drow2B("ImproveCost") = Val((rssql!fig_bii & ""))
                drow2B("ExpOnTrans") = Val((rssql!fig_biii & ""))
                drow2B("TotalDedn") = Val((rssql!fig_3360 & ""))
                drow2B("OtherAssetProviso112_Id") = Val("23")

                tbl2B.Rows.Add(drow2B)

                ' ---------------------------
                drow2A = tbl2A.NewRow
                drow2A("AccruOrRecOfCG_Id") = Val("24")
                drow2A("ScheduleCG_Id") = Val("18")
                tbl2A.Rows.Add(drow2A)


                '===================================================================
                '==============112 Applicable==============================
                'For fye 31-03-2010 and after
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then


                    ' The year gate uses the same four-character prefix, so "2010-11" passes and
                    ' "2009-10" skips both this row (27) and its DateRange row.
                    drow112C = tbl112_2ndProv.NewRow
                    drow112C("Long-Term-112_1_Applicable_Id") = Val("27")
                    drow112C("AccruOrRecOfCG_Id") = Val("24")
                    tbl112_2ndProv.Rows.Add(drow112C)

                    ' DateRange gets one row per accrual category, at most four: 27, 25, 28 and
                    ' 26. Each row is linked only by the single category Id column set on it.
                    drowtbl13 = tbl112D.NewRow
                    ' IIf evaluates both branches and keeps only positive values, so fig_l1_5 of
                    ' -300 stores 0 and 1200 stores 1200. The same clamp applies to all five
                    ' period buckets.
                    drowtbl13("Upto15Of6") = IIf(Val(rssql!fig_l1_5 & "") > 0, Val(rssql!fig_l1_5 & ""), 0)
                    drowtbl13("Up16Of6To15Of9") = IIf(Val(rssql!fig_l1_1 & "") > 0, Val(rssql!fig_l1_1 & ""), 0)
                    drowtbl13("Up16Of9To15Of12") = IIf(Val(rssql!fig_l1_2 & "") > 0, Val(rssql!fig_l1_2 & ""), 0)
                    drowtbl13("Up16Of12To15Of3") = IIf(Val(rssql!fig_l1_3 & "") > 0, Val(rssql!fig_l1_3 & ""), 0)
                    drowtbl13("Up16Of3To31Of3") = IIf(Val(rssql!fig_l1_4 & "") > 0, Val(rssql!fig_l1_4 & ""), 0)
                    drowtbl13("Long-Term-112_1_Applicable_Id") = Val("27")
                    tbl112D.Rows.Add(drowtbl13)
                End If
                'end of 112 applicable ===================================

                drow112C = tbl112C.NewRow
                drow112C("Long-Term_Id") = Val("25")
                drow112C("AccruOrRecOfCG_Id") = Val("24")
                tbl112C.Rows.Add(drow112C)

                drowtbl13 = tbl112D.NewRow
                drowtbl13("Upto15Of6") = IIf(Val(rssql!fig_l1_c & "") > 0, Val(rssql!fig_l1_c & ""), 0)
                drowtbl13("Up16Of6To15Of9") = IIf(Val(rssql!fig_l1 & "") > 0, Val(rssql!fig_l1 & ""), 0)
                drowtbl13("Up16Of9To15Of12") = IIf(Val(rssql!fig_l2 & "") > 0, Val(rssql!fig_l2 & ""), 0)
                drowtbl13("Up16Of12To15Of3") = IIf(Val(rssql!fig_l3 & "") > 0, Val(rssql!fig_l3 & ""), 0)
                drowtbl13("Up16Of3To31Of3") = IIf(Val(rssql!fig_l4 & "") > 0, Val(rssql!fig_l4 & ""), 0)
                drowtbl13("Long-Term_Id") = Val("25")
                tbl112D.Rows.Add(drowtbl13)

                'For fye 31-03-2010 and after
                'Short term under 111A
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    ' drowtbl10 is reused for the Short-Term-Under-111A row 28, which is built
                    ' only under the same 2010 prefix gate as row 27.
                    drowtbl10 = tblSTRProvSecond.NewRow
                    drowtbl10("Short-Term-Under-111A_Id") = Val("28")
                    drowtbl10("AccruOrRecOfCG_Id") = Val("24")
                    tblSTRProvSecond.Rows.Add(drowtbl10)

                    drowtbl13 = tbl112D.NewRow
                    ' The bucket order follows the long-term block: fig_s1_5 goes into the first
                    ' period and fig_s1_1 to fig_s1_4 fill the later four.
                    drowtbl13("Upto15Of6") = IIf(Val(rssql!fig_s1_5 & "") > 0, Val(rssql!fig_s1_5 & ""), 0)
                    drowtbl13("Up16Of6To15Of9") = IIf(Val(rssql!fig_s1_1 & "") > 0, Val(rssql!fig_s1_1 & ""), 0)
                    drowtbl13("Up16Of9To15Of12") = IIf(Val(rssql!fig_s1_2 & "") > 0, Val(rssql!fig_s1_2 & ""), 0)
                    drowtbl13("Up16Of12To15Of3") = IIf(Val(rssql!fig_s1_3 & "") > 0, Val(rssql!fig_s1_3 & ""), 0)
                    drowtbl13("Up16Of3To31Of3") = IIf(Val(rssql!fig_s1_4 & "") > 0, Val(rssql!fig_s1_4 & ""), 0)
                    drowtbl13("Short-Term-Under-111A_Id") = Val("28")
                    tbl112D.Rows.Add(drowtbl13)
                End If

                ' Short-Term row 26 is added regardless of year, again through the reused drow2ACC
                ' variable.
                drow2ACC = tblSTR.NewRow

                drow2ACC("Short-Term_Id") = Val("26")
                drow2ACC("AccruOrRecOfCG_Id") = Val("24")
                tblSTR.Rows.Add(drow2ACC)

                ' This is the last DateRange row, filled from fig_s1_c and fig_s1 to fig_s4 with
                ' the same positive-only clamp.
                drowtbl13 = tbl112D.NewRow
                drowtbl13("Upto15Of6") = IIf(Val(rssql!fig_s1_c & "") > 0, Val(rssql!fig_s1_c & ""), 0)
                drowtbl13("Up16Of6To15Of9") = IIf(Val(rssql!fig_s1 & "") > 0, Val(rssql!fig_s1 & ""), 0)
                drowtbl13("Up16Of9To15Of12") = IIf(Val(rssql!fig_s2 & "") > 0, Val(rssql!fig_s2 & ""), 0)
                drowtbl13("Up16Of12To15Of3") = IIf(Val(rssql!fig_s3 & "") > 0, Val(rssql!fig_s3 & ""), 0)

                drowtbl13("Up16Of3To31Of3") = IIf(Val(rssql!fig_s4 & "") > 0, Val(rssql!fig_s4 & ""), 0)
                drowtbl13("Short-Term_Id") = Val("26")
                tbl112D.Rows.Add(drowtbl13)
            End If
        End If


        ' Reached both when a record was found and when none was, so the recordset is closed on
        ' either path of the checks above.
        rssql.Close()
        rssql = Nothing

    End Sub

#End Region
End Class

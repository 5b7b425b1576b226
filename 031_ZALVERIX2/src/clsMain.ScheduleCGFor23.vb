' Copies one ret_cgain record, chosen by the code in Glcode, into the capital-gains tables of a
' caller-supplied DataSet as a fixed tree of linked rows. Each row gets a hard-coded id, and each
' child row carries its parent's id in a column named after the parent table. ScheduleCGFor23 (18)
' heads a short-term branch (19), a long-term branch (21) and an accrual branch (24). Rows are
' added only when the record exists and at least one of three headline figures is nonzero. Two
' blocks of the accrual branch depend on the year in GlYear.
Partial Public Class clsMain

    ''' <summary>
    ''' The DataSet is filled in place. It must already hold every table named below, with the
    ''' columns written, because das.Tables returns Nothing for an unknown name and the first NewRow
    ''' on it would then throw. Calling this twice adds a second set of rows with the same fixed
    ''' ids.
    ''' </summary>
    Public Sub ScheduleCGFor23_Details(ByRef das As DataSet)

        Dim dtTableScheduleCGFor23 As New DataTable
        dtTableScheduleCGFor23 = das.Tables("ScheduleCGFor23")
        Dim drowScheduleCGFor23 As DataRow

        Dim dtTableShortTermCapGainFor23 As New DataTable
        dtTableShortTermCapGainFor23 = das.Tables("ShortTermCapGainFor23")
        Dim drowShortTermCapGainFor23 As DataRow

        Dim dtTableOtherAsset As New DataTable
        dtTableOtherAsset = das.Tables("OtherAsset")
        Dim drowOtherAsset As DataRow

        Dim dtTableDeductSec48 As New DataTable
        dtTableDeductSec48 = das.Tables("DeductSec48")
        Dim drowDeductSec48 As DataRow

        Dim dtTableLongTermCapGain23 As New DataTable
        dtTableLongTermCapGain23 = das.Tables("LongTermCapGain23")
        Dim drowLongTermCapGain23 As DataRow

        Dim dtTableOtherAssetNoProviso112 As New DataTable
        dtTableOtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")
        Dim drowOtherAssetNoProviso112 As DataRow

        ' dtTableDeductSec48, dtableDeductSec48 and dtableDeductSec48New all point at the same
        ' DeductSec48 table. Three rows go into it, told apart by which parent id column is
        ' filled: OtherAsset_Id, OtherAssetNoProviso112_Id or OtherAssetProviso112_Id.
        Dim dtableDeductSec48 As New DataTable
        dtableDeductSec48 = das.Tables("DeductSec48")
        Dim drowdtableDeductSec48 As DataRow

        Dim dtTableOtherAssetProviso112 As New DataTable
        dtTableOtherAssetProviso112 = das.Tables("OtherAssetProviso112")
        Dim drowOtherAssetProviso112 As DataRow

        Dim dtableDeductSec48New As New DataTable
        dtableDeductSec48New = das.Tables("DeductSec48")
        Dim drowdtableDeductSec48New As DataRow

        Dim dtTableAccruOrRecOfCG As New DataTable
        dtTableAccruOrRecOfCG = das.Tables("AccruOrRecOfCG")
        Dim drowAccruOrRecOfCG As DataRow

        Dim dtTableLongTerm As New DataTable
        dtTableLongTerm = das.Tables("Long-Term")
        Dim drowLongTerm As DataRow

        Dim dtTableDateRange As New DataTable
        dtTableDateRange = das.Tables("DateRange")
        Dim drowDateRange As DataRow

        Dim dtTableShortTerm As New DataTable
        dtTableShortTerm = das.Tables("Short-Term")
        Dim drowShortTerm As DataRow

        Dim dtTableLongTerm_112_1_Applicable As New DataTable
        dtTableLongTerm_112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")
        Dim drowLongTerm_112_1_Applicable As DataRow

        Dim dtTableShortTermUnder111A As New DataTable
        dtTableShortTermUnder111A = das.Tables("Short-Term-Under-111A")
        Dim drowShortTermUnder111A As DataRow

        ' Glcode is trimmed before matching, so leading or trailing spaces in it do not stop a
        ' match against the code column.
        Dim rsFig As New ADODB.Recordset
        rsFig.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value cannot end the SQL literal early. The
        ' client-side cursor gives a usable RecordCount for the check
        ' below.
        rsFig.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no matching record nothing is added to any table, and the recordset is just closed.
        If rsFig.RecordCount > 0 Then 'Start Check for Record >0
            ' Only the first matching row is read; any further rows with the same code are
            ' ignored.
            rsFig.MoveFirst()
            ' Each figure is read as Val(field & ""). A Null field joins to an empty string, which
            ' Val turns into 0, and Val reads only the leading number, so "1500" gives 1500. The
            ' whole schedule is written when any of fig_3400 (the total), fig_607 or fig_657 (the
            ' two full-consideration figures) is nonzero. If all three are 0, no table gets a row.
            If (Val(rsFig.Fields("fig_3400").Value & "") <> 0.0) Or _
            (Val(rsFig.Fields("fig_607").Value & "") <> 0.0) Or _
            (Val(rsFig.Fields("fig_657").Value & "") <> 0.0) Then 'Start for Adding ScheduleCGFor23 

                ' Root row. Id 18 is the key that every top-level child (19, 21, 24) points back
                ' to, and ZALVERIX2_Id 1 ties it to its own parent row.
                drowScheduleCGFor23 = dtTableScheduleCGFor23.NewRow
                drowScheduleCGFor23("TotScheduleCGFor23") = Val(rsFig.Fields("fig_3400").Value & "")
                ' Ids are given as Val of a string literal, so each is the fixed number 18 and
                ' never read from the record. The parent ids written below must match these
                ' literals exactly.
                drowScheduleCGFor23("ScheduleCGFor23_Id") = Val("18")
                drowScheduleCGFor23("ZALVERIX2_Id") = Val("1")
                dtTableScheduleCGFor23.Rows.Add(drowScheduleCGFor23)

                ' Short-term branch, id 19 under 18. NRIAssetSec48 is always 0 here rather than
                ' read from the record.
                drowShortTermCapGainFor23 = dtTableShortTermCapGainFor23.NewRow
                drowShortTermCapGainFor23("NRIAssetSec48") = Val("0")
                drowShortTermCapGainFor23("AmtDeemedCGSec54") = Val(rsFig.Fields("fig_3255").Value & "") 'Amount deemed as capital gain u/s 54F
                drowShortTermCapGainFor23("TotalSTCG") = Val(rsFig.Fields("fig_3260").Value & "") 'caption available in schedule BFLA
                drowShortTermCapGainFor23("STCGSec111A") = Val(rsFig.Fields("fig_650").Value & "") 'ST Capital gain taxable @15% (u/s 111A)
                drowShortTermCapGainFor23("STCGNotSec111A") = Val(rsFig.Fields("fig_649").Value & "") 'ST Capital gain @ applicable rates (Other than 111A)
                drowShortTermCapGainFor23("ShortTermCapGainFor23_Id") = Val("19")
                drowShortTermCapGainFor23("ScheduleCGFor23_Id") = Val("18")
                dtTableShortTermCapGainFor23.Rows.Add(drowShortTermCapGainFor23)

                ' OtherAsset, id 20, hangs under the short-term row 19 and is in turn the parent
                ' of the first DeductSec48 row.
                drowOtherAsset = dtTableOtherAsset.NewRow       'Start for adding OthetAsset record
                drowOtherAsset("FullConsideration") = Val(rsFig.Fields("fig_607").Value & "") 'full value of Consideration(iv)
                drowOtherAsset("BalanceCG") = Val(rsFig.Fields("fig_616").Value & "") 'Deemed capital gain on difference of Stamp curant & A.C(viii-b)
                drowOtherAsset("LossSec94of7Or94of8") = Val(rsFig.Fields("fig_947").Value & "") 'Loss dt.12-10-93
                drowOtherAsset("ExemptionOrDednUs54s") = Val(rsFig.Fields("fig_3250").Value & "") 'Exemption or deduction us54s
                drowOtherAsset("BalCG") = Val(rsFig.Fields("fig_2f").Value & "") 'Balance capital gain (V-(Vi+vii+vii-a)-viii)
                drowOtherAsset("OtherAsset_Id") = Val("20")
                drowOtherAsset("ShortTermCapGainFor23_Id") = Val("19")
                dtTableOtherAsset.Rows.Add(drowOtherAsset)     'End for OtherAsset record

                ' First of the three DeductSec48 rows, holding the short-term cost figures and
                ' linked only through OtherAsset_Id 20.
                drowDeductSec48 = dtTableDeductSec48.NewRow     'Start for adding DeductSec48 record
                drowDeductSec48("AquisitCost") = Val(rsFig.Fields("fig_609").Value & "") 'cost of accusition(ii-d)
                drowDeductSec48("ImproveCost") = Val(rsFig.Fields("fig_610").Value & "") 'cost of imprvement(iii-d)
                drowDeductSec48("ExpOnTrans") = Val(rsFig.Fields("fig_611").Value & "") 'Expenditure of transfer(iv-d)
                drowDeductSec48("TotalDedn") = Val(rsFig.Fields("fig_biv").Value & "") 'Total(b)(v-d)
                drowDeductSec48("OtherAsset_Id") = Val("20")
                dtTableDeductSec48.Rows.Add(drowDeductSec48)

                ' Long-term branch, id 21 under 18, with NRIAssetSec48 fixed at 0 as in the
                ' short-term row. Both OtherAssetNoProviso112 (22) and OtherAssetProviso112 (23)
                ' hang under it.
                drowLongTermCapGain23 = dtTableLongTermCapGain23.NewRow
                drowLongTermCapGain23("NRIAssetSec48") = Val("0")
                drowLongTermCapGain23("AmtDeemedCGSec54") = Val(rsFig.Fields("fig_3385").Value & "") 'Amount deemed as capital gain u/s 54F
                drowLongTermCapGain23("TotalLTCG") = Val(rsFig.Fields("fig_3390").Value & "") 'caption available in schedule BFLA
                drowLongTermCapGain23("LongTermCapGain23_Id") = Val("21")
                drowLongTermCapGain23("ScheduleCGFor23_Id") = Val("18")
                dtTableLongTermCapGain23.Rows.Add(drowLongTermCapGain23)

                ' OtherAssetNoProviso112, id 22 under 21, is the parent of the second DeductSec48
                ' row.
                drowOtherAssetNoProviso112 = dtTableOtherAssetNoProviso112.NewRow 'Start for  adding NO Provisio112 
                drowOtherAssetNoProviso112("FullConsideration") = Val(rsFig.Fields("fig_657").Value & "") 'full value of Consideration(iv)
                drowOtherAssetNoProviso112("BalanceCG") = Val(rsFig.Fields("fig_666").Value & "") 'Deemed capital gain on difference of Stamp curant & A.C(viii-b)
                drowOtherAssetNoProviso112("ExemptionOrDednUs54s") = Val(rsFig.Fields("fig_2d").Value & "") 'Exemption or deduction us54s
                drowOtherAssetNoProviso112("BalLTCGNo112") = Val(rsFig.Fields("fig_2e").Value & "")
                drowOtherAssetNoProviso112("OtherAssetNoProviso112_Id") = Val("22")
                drowOtherAssetNoProviso112("LongTermCapGain23_Id") = Val("21")
                dtTableOtherAssetNoProviso112.Rows.Add(drowOtherAssetNoProviso112) 'End for  adding NO Provisio112 

                ' Second DeductSec48 row, with the same columns as the first but filled from
                ' fig_659..fig_661 and fig_2biv, linked by OtherAssetNoProviso112_Id 22.
                drowdtableDeductSec48 = dtableDeductSec48.NewRow 'Start for adding DeductSec48 record
                drowdtableDeductSec48("AquisitCost") = Val(rsFig.Fields("fig_659").Value & "") 'cost of accusition(ii-d)
                drowdtableDeductSec48("ImproveCost") = Val(rsFig.Fields("fig_660").Value & "") 'cost of imprvement(iii-d)
                drowdtableDeductSec48("ExpOnTrans") = Val(rsFig.Fields("fig_661").Value & "") 'Expenditure of transfer(iv-d)
                drowdtableDeductSec48("TotalDedn") = Val(rsFig.Fields("fig_2biv").Value & "") 'Total(b)(v-d)
                drowdtableDeductSec48("OtherAssetNoProviso112_Id") = Val("22")
                dtableDeductSec48.Rows.Add(drowdtableDeductSec48)

                ' OtherAssetProviso112, id 23, is the second child of the long-term row 21.
                drowOtherAssetProviso112 = dtTableOtherAssetProviso112.NewRow  'Adding OtherAssetProviso112 record

                drowOtherAssetProviso112("FullConsideration") = Val(rsFig.Fields("fig_3355").Value & "") 'full value of Consideration(iv)
                drowOtherAssetProviso112("BalanceCG") = Val(rsFig.Fields("fig_3365").Value & "") 'Deemed capital gain on difference of Stamp curant & A.C(viii-b)
                drowOtherAssetProviso112("ExemptionOrDednUs54s") = Val(rsFig.Fields("fig_3d").Value & "") 'Exemption or deduction us54s
                drowOtherAssetProviso112("BalLTCG112") = Val(rsFig.Fields("fig_3e").Value & "") 'Balance(vi+vii+viii+ix-x-xi-xii)
                drowOtherAssetProviso112("OtherAssetProviso112_Id") = Val("23")
                drowOtherAssetProviso112("LongTermCapGain23_Id") = Val("21")
                dtTableOtherAssetProviso112.Rows.Add(drowOtherAssetProviso112)

                ' Third DeductSec48 row, linked by OtherAssetProviso112_Id 23. Its TotalDedn comes
                ' from fig_3360, while the other three columns come from fig_bi..fig_biii.
                drowdtableDeductSec48New = dtableDeductSec48New.NewRow 'Start for adding DeductSec48 record
                drowdtableDeductSec48New("AquisitCost") = Val(rsFig.Fields("fig_bi").Value & "") 'cost of accusition(ii-d)
                drowdtableDeductSec48New("ImproveCost") = Val(rsFig.Fields("fig_bii").Value & "") 'cost of imprvement(iii-d)
                drowdtableDeductSec48New("ExpOnTrans") = Val(rsFig.Fields("fig_biii").Value & "") 'Expenditure of transfer(iv-d)
                drowdtableDeductSec48New("TotalDedn") = Val(rsFig.Fields("fig_3360").Value & "") 'Total(b)(v-d)
                drowdtableDeductSec48New("OtherAssetProviso112_Id") = Val("23")
                dtableDeductSec48New.Rows.Add(drowdtableDeductSec48New)

                ' AccruOrRecOfCG, id 24, carries only its keys. It groups the blocks that follow:
                ' 25 and 26 always, and 27 and 28 by year.
                drowAccruOrRecOfCG = dtTableAccruOrRecOfCG.NewRow

                drowAccruOrRecOfCG("AccruOrRecOfCG_Id") = Val("24")
                drowAccruOrRecOfCG("ScheduleCGFor23_Id") = Val("18")
                dtTableAccruOrRecOfCG.Rows.Add(drowAccruOrRecOfCG)

                ' The year test takes the first four characters of GlYear. "2010-11" gives 2010
                ' and adds the Long-Term-112_1_Applicable block, while "2009-10" gives 2009 and
                ' skips it. A GlYear with no leading digits gives 0 and also skips it.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then

                    ' Block 27, a child of 24, written only for years from 2010.
                    drowLongTerm_112_1_Applicable = dtTableLongTerm_112_1_Applicable.NewRow
                    drowLongTerm_112_1_Applicable("Long-Term-112_1_Applicable_Id") = Val("27")
                    drowLongTerm_112_1_Applicable("AccruOrRecOfCG_Id") = Val("24")
                    dtTableLongTerm_112_1_Applicable.Rows.Add(drowLongTerm_112_1_Applicable)

                    ' Every DateRange row goes into one shared table and is tied to exactly one
                    ' block through whichever id column is set. This one uses
                    ' Long-Term-112_1_Applicable_Id 27.
                    drowDateRange = dtTableDateRange.NewRow
                    ' Each period amount is clamped at zero: a stored -500 is written as 0, 750
                    ' stays 750, and Null gives 0. IIf evaluates both branches, so the field is
                    ' parsed twice either way.
                    drowDateRange("Upto15Of9") = IIf(Val(rsFig.Fields("fig_l1_1").Value & "") > 0, Val(rsFig.Fields("fig_l1_1").Value & ""), 0)
                    drowDateRange("Up16Of9To15Of12") = IIf(Val(rsFig.Fields("fig_l1_2").Value & "") > 0, Val(rsFig.Fields("fig_l1_2").Value & ""), 0)
                    drowDateRange("Up16Of12To15Of3") = IIf(Val(rsFig.Fields("fig_l1_3").Value & "") > 0, Val(rsFig.Fields("fig_l1_3").Value & ""), 0)
                    drowDateRange("Up16Of3To31Of3") = IIf(Val(rsFig.Fields("fig_l1_4").Value & "") > 0, Val(rsFig.Fields("fig_l1_4").Value & ""), 0)
                    drowDateRange("Long-Term-112_1_Applicable_Id") = Val("27")
                    dtTableDateRange.Rows.Add(drowDateRange)

                End If

                ' Long-Term, id 25, is written for every year, unlike block 27.
                drowLongTerm = dtTableLongTerm.NewRow
                drowLongTerm("Long-Term_Id") = Val("25")
                drowLongTerm("AccruOrRecOfCG_Id") = Val("24")
                dtTableLongTerm.Rows.Add(drowLongTerm)

                ' Its DateRange row reads fig_l1..fig_l4 with the same clamp at zero and is linked
                ' by Long-Term_Id 25.
                drowDateRange = dtTableDateRange.NewRow
                drowDateRange("Upto15Of9") = IIf(Val(rsFig.Fields("fig_l1").Value & "") > 0, Val(rsFig.Fields("fig_l1").Value & ""), 0)
                drowDateRange("Up16Of9To15Of12") = IIf(Val(rsFig.Fields("fig_l2").Value & "") > 0, Val(rsFig.Fields("fig_l2").Value & ""), 0)
                drowDateRange("Up16Of12To15Of3") = IIf(Val(rsFig.Fields("fig_l3").Value & "") > 0, Val(rsFig.Fields("fig_l3").Value & ""), 0)
                drowDateRange("Up16Of3To31Of3") = IIf(Val(rsFig.Fields("fig_l4").Value & "") > 0, Val(rsFig.Fields("fig_l4").Value & ""), 0)
                drowDateRange("Long-Term_Id") = Val("25")
                dtTableDateRange.Rows.Add(drowDateRange)

                ' Same year rule as above, now for the Short-Term-Under-111A block, id 28.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then


                    drowShortTermUnder111A = dtTableShortTermUnder111A.NewRow
                    drowShortTermUnder111A("Short-Term-Under-111A_Id") = Val("28")
                    drowShortTermUnder111A("AccruOrRecOfCG_Id") = Val("24")
                    dtTableShortTermUnder111A.Rows.Add(drowShortTermUnder111A)


                    ' DateRange for block 28, read from fig_s1_1..fig_s1_4 and clamped at zero.
                    drowDateRange = dtTableDateRange.NewRow
                    drowDateRange("Upto15Of9") = IIf(Val(rsFig.Fields("fig_s1_1").Value & "") > 0, Val(rsFig.Fields("fig_s1_1").Value & ""), 0)
                    drowDateRange("Up16Of9To15Of12") = IIf(Val(rsFig.Fields("fig_s1_2").Value & "") > 0, Val(rsFig.Fields("fig_s1_2").Value & ""), 0)
                    drowDateRange("Up16Of12To15Of3") = IIf(Val(rsFig.Fields("fig_s1_3").Value & "") > 0, Val(rsFig.Fields("fig_s1_3").Value & ""), 0)
                    drowDateRange("Up16Of3To31Of3") = IIf(Val(rsFig.Fields("fig_s1_4").Value & "") > 0, Val(rsFig.Fields("fig_s1_4").Value & ""), 0)
                    drowDateRange("Short-Term-Under-111A_Id") = Val("28")
                    dtTableDateRange.Rows.Add(drowDateRange)
                End If

                ' Short-Term, id 26, is written whenever the schedule is, for every year.
                drowShortTerm = dtTableShortTerm.NewRow
                drowShortTerm("Short-Term_Id") = Val("26")
                drowShortTerm("AccruOrRecOfCG_Id") = Val("24")
                dtTableShortTerm.Rows.Add(drowShortTerm)

                ' Last DateRange row, read from fig_s1..fig_s4, clamped at zero and linked by
                ' Short-Term_Id 26. With a GlYear before 2010 the DateRange table gets two rows
                ' from this method; otherwise it gets four.
                drowDateRange = dtTableDateRange.NewRow
                drowDateRange("Upto15Of9") = IIf(Val(rsFig.Fields("fig_s1").Value & "") > 0, Val(rsFig.Fields("fig_s1").Value & ""), 0)
                drowDateRange("Up16Of9To15Of12") = IIf(Val(rsFig.Fields("fig_s2").Value & "") > 0, Val(rsFig.Fields("fig_s2").Value & ""), 0)
                drowDateRange("Up16Of12To15Of3") = IIf(Val(rsFig.Fields("fig_s3").Value & "") > 0, Val(rsFig.Fields("fig_s3").Value & ""), 0)
                drowDateRange("Up16Of3To31Of3") = IIf(Val(rsFig.Fields("fig_s4").Value & "") > 0, Val(rsFig.Fields("fig_s4").Value & ""), 0)
                drowDateRange("Short-Term_Id") = Val("26")
                dtTableDateRange.Rows.Add(drowDateRange)

            End If                                          'End of Adding ScheduleCGFor23
        End If
        ' The recordset is closed on both paths, whether or not any rows were added.
        rsFig.Close()
        rsFig = Nothing

    End Sub

End Class

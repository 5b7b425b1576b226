' Reads the capital-gains record for the current code from ret_cgain and, when any of five
' headline figures is non-zero, fills a set of linked DataTables inside the passed DataSet. The
' rows are tied together by fixed ids rather than generated keys: 18 for the schedule, 19 for
' short term, 20 to 23 for the asset groups, 24 for the accrual node and 25 to 28 for its period
' groups. Child rows point at their parent through *_Id columns, so the order of inserts mirrors
' that tree. The method depends on the connection con and on Glcode and GlYear, which it reads but
' never sets.
Option Strict Off
Option Explicit On
Imports System.Data
Imports VB = Microsoft.VisualBasic
Partial Public Class clsMain

    ''' <summary>
    ''' Every named table must already exist in das. DataSet.Tables returns Nothing for an unknown
    ''' name, so a missing table fails at the first NewRow call on it.
    ''' </summary>
    Public Sub ScheduleCG_Details(ByRef das As DataSet)

        Dim dt As New DataTable
        ' After this assignment, dt refers to the DataSet's own table, so rows added to dt land in
        ' das. The same holds for every table variable below.
        dt = das.Tables("ScheduleCG")
        Dim dr As DataRow

        Dim dtSTCG As New DataTable
        dtSTCG = das.Tables("ShortTermCapGain")

        Dim dtCapGainSlumpSale As New DataTable
        dtCapGainSlumpSale = das.Tables("CapGainSlumpSale")

        Dim dtOtherAsset As New DataTable
        dtOtherAsset = das.Tables("OtherAsset")

        Dim dtDeductSec48 As New DataTable
        dtDeductSec48 = das.Tables("DeductSec48")


        Dim dtLongTermCapGain As New DataTable
        dtLongTermCapGain = das.Tables("LongTermCapGain")

        Dim dtOtherAssetNoProviso112 As New DataTable
        dtOtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")

        Dim dtOtherAssetProviso112 As New DataTable
        dtOtherAssetProviso112 = das.Tables("OtherAssetProviso112")


        Dim dtAccruOrRecOfCG As New DataTable
        dtAccruOrRecOfCG = das.Tables("AccruOrRecOfCG")

        Dim dtLongTerm As New DataTable
        dtLongTerm = das.Tables("Long-Term")

        Dim dtDateRange As New DataTable
        dtDateRange = das.Tables("DateRange")

        Dim dtShortTerm As New DataTable
        dtShortTerm = das.Tables("Short-Term")


        ' Table and column names with hyphens can only be reached through string indexers like
        ' these, so they must match the DataSet schema exactly.
        Dim dtLongTerm_112_1_Applicable As New DataTable
        dtLongTerm_112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")

        Dim dtShortTerm_Under_111A As New DataTable
        dtShortTerm_Under_111A = das.Tables("Short-Term-Under-111A")

        Dim rsTab1 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count rather than -1, and the
        ' test below depends on that.
        rsTab1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim cmdTab1 As New ADODB.Command
        cmdTab1.ActiveConnection = con
        cmdTab1.CommandText = "select * from ret_cgain where code = ?"
        ' The code is trimmed and passed as a varchar parameter of up to 255 characters instead of
        ' being spliced into the SQL text.
        cmdTab1.Parameters.Append(cmdTab1.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rsTab1.Open(cmdTab1, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim oRsLong As DataRow
        Dim oRsShort As DataRow
        ' Only the first matching record is used. With no match, nothing is added and control goes
        ' straight to closing the recordset.
        If rsTab1.RecordCount > 0 Then
            rsTab1.MoveFirst()
            ' Appending "" turns a DBNull field into an empty string, and Val("") is 0, so null
            ' figures count as zero here and in every field read below. If all five figures are
            ' zero or null, no rows are written, even when other fields hold amounts.
            If Val(rsTab1.Fields("fig_3400").Value & "") <> 0.0# Or Val(rsTab1.Fields("fig_s_s1").Value & "") <> 0.0# Or Val(rsTab1.Fields("fig_607").Value & "") <> 0.0# Or Val(rsTab1.Fields("fig_l_s1").Value & "") <> 0.0# Or Val(rsTab1.Fields("fig_657").Value & "") <> 0.0# Then

                dr = dt.NewRow
                dr("IncChargeableHeadCapGain") = Val(rsTab1.Fields("fig_3400").Value & "")
                ' The ids are constants, so each call adds rows carrying the same ids 18 to 28.
                ' Val returns a Double, which the DataRow converts to the column's type.
                dr("ScheduleCG_Id") = Val("18")
                dr("ZALVERIX6_Id") = Val("1")
                dt.Rows.Add(dr)

                Dim drSTCG As DataRow
                drSTCG = dtSTCG.NewRow
                'TotalSTCG 
                drSTCG("NRIAssetSec48") = Val("0")
                ' NRIAssetSec48 is written as zero rather than read from the record. The same
                ' happens for the long-term row.
                drSTCG("DeemedSTCGDeprAsset") = Val(rsTab1.Fields("fig_643").Value & "")
                drSTCG("AmtDeemedCGSec54") = Val(rsTab1.Fields("fig_3255").Value & "")
                drSTCG("TotalSTCG") = Val(rsTab1.Fields("fig_3260").Value & "")
                drSTCG("STCGSec111A") = Val(rsTab1.Fields("fig_650").Value & "")
                drSTCG("STCGNotSec111A") = Val(rsTab1.Fields("fig_649").Value & "")
                ' Id 19 is the parent that the short-term slump-sale row and the OtherAsset row
                ' below point to.
                drSTCG("ShortTermCapGain_Id") = Val("19")
                drSTCG("ScheduleCG_Id") = Val("18")
                dtSTCG.Rows.Add(drSTCG)


                'CapGainSlumpSale
                Dim drCapGainSlumpSale As DataRow
                ' CapGainSlumpSale receives two rows in this method. The first sets only
                ' ShortTermCapGain_Id 19, the second only LongTermCapGain_Id 21. In each row, the
                ' other parent column is left unassigned.
                drCapGainSlumpSale = dtCapGainSlumpSale.NewRow
                drCapGainSlumpSale("FullConsideration") = Val(rsTab1.Fields("fig_s_s1").Value & "")
                drCapGainSlumpSale("NetWorthOfUTDivn") = Val(rsTab1.Fields("fig_s_s2").Value & "")
                drCapGainSlumpSale("CGSlumpSale") = Val(rsTab1.Fields("fig_s_s3").Value & "")
                drCapGainSlumpSale("DednUs54s") = Val(rsTab1.Fields("fig_s_s4").Value & "")
                drCapGainSlumpSale("NetCGSlumpSale") = Val(rsTab1.Fields("fig_s_s5").Value & "")
                drCapGainSlumpSale("ShortTermCapGain_Id") = Val("19")
                dtCapGainSlumpSale.Rows.Add(drCapGainSlumpSale)

                Dim drOtherAsset As DataRow
                'STOtherCap
                drOtherAsset = dtOtherAsset.NewRow
                ' Id 20 links this short-term other-asset row to the first DeductSec48 row.
                drOtherAsset("FullConsideration") = Val(rsTab1.Fields("fig_607").Value & "")
                drOtherAsset("BalanceCG") = Val(rsTab1.Fields("fig_616").Value & "")
                drOtherAsset("LossSec94of7Or94of8") = Val(rsTab1.Fields("fig_947").Value & "")
                drOtherAsset("ExemptionOrDednUs54s") = Val(rsTab1.Fields("fig_3250").Value & "")
                drOtherAsset("BalSCG") = Val(rsTab1.Fields("fig_2f").Value & "")
                drOtherAsset("OtherAsset_Id") = Val("20")
                drOtherAsset("ShortTermCapGain_Id") = Val("19")
                dtOtherAsset.Rows.Add(drOtherAsset)

                'Deduction Sec 48
                Dim drDeductSec48 As DataRow
                ' DeductSec48 gets three rows, and each sets exactly one parent column:
                ' OtherAsset_Id 20, OtherAssetNoProviso112_Id 22 or OtherAssetProviso112_Id 23. A
                ' reader that joins on one of those columns sees only its own row.
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rsTab1.Fields("fig_609").Value & "")
                drDeductSec48("ImproveCost") = Val(rsTab1.Fields("fig_610").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rsTab1.Fields("fig_611").Value & "")
                drDeductSec48("TotalDedn") = Val(rsTab1.Fields("fig_biv").Value & "")
                drDeductSec48("OtherAsset_Id") = Val("20")
                dtDeductSec48.Rows.Add(drDeductSec48)


                'LongTermCapGain
                'TotalLTCG 
                Dim drLongTermCapGain As DataRow
                ' Id 21 is the long-term parent for the second slump-sale row and for both
                ' other-asset groups, 22 and 23.
                drLongTermCapGain = dtLongTermCapGain.NewRow
                drLongTermCapGain("NRIAssetSec48") = Val("0")
                drLongTermCapGain("AmtDeemedCGSec54") = Val(rsTab1.Fields("fig_3385").Value & "")
                drLongTermCapGain("TotalLTCG") = Val(rsTab1.Fields("fig_3390").Value & "")
                drLongTermCapGain("LongTermCapGain_Id") = Val("21")
                drLongTermCapGain("ScheduleCG_Id") = Val("18")
                dtLongTermCapGain.Rows.Add(drLongTermCapGain)

                'CapGainSlumpSale
                drCapGainSlumpSale = dtCapGainSlumpSale.NewRow
                drCapGainSlumpSale("FullConsideration") = Val(rsTab1.Fields("fig_l_s1").Value & "")
                drCapGainSlumpSale("NetWorthOfUTDivn") = Val(rsTab1.Fields("fig_l_s2").Value & "")
                drCapGainSlumpSale("CGSlumpSale") = Val(rsTab1.Fields("fig_l_s3").Value & "")
                drCapGainSlumpSale("DednUs54s") = Val(rsTab1.Fields("fig_l_s4").Value & "")
                drCapGainSlumpSale("NetCGSlumpSale") = Val(rsTab1.Fields("fig_l_s5").Value & "")
                drCapGainSlumpSale("LongTermCapGain_Id") = Val("21")
                dtCapGainSlumpSale.Rows.Add(drCapGainSlumpSale)


                'OtherAsset 112
                Dim drOtherAssetNoProviso112 As DataRow
                ' This is the long-term group with id 22. Its deduction figures come from fig_659
                ' to fig_661 and fig_2biv in the DeductSec48 row that follows.
                drOtherAssetNoProviso112 = dtOtherAssetNoProviso112.NewRow
                drOtherAssetNoProviso112("FullConsideration") = Val(rsTab1.Fields("fig_657").Value & "")
                drOtherAssetNoProviso112("BalanceCG") = Val(rsTab1.Fields("fig_666").Value & "")
                drOtherAssetNoProviso112("ExemptionOrDednUs54s") = Val(rsTab1.Fields("fig_2d").Value & "")
                drOtherAssetNoProviso112("BalLTCGNo112") = Val(rsTab1.Fields("fig_2e").Value & "")
                drOtherAssetNoProviso112("OtherAssetNoProviso112_Id") = Val("22")
                drOtherAssetNoProviso112("LongTermCapGain_Id") = Val("21")
                dtOtherAssetNoProviso112.Rows.Add(drOtherAssetNoProviso112)

                'Deduction Sec 48
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rsTab1.Fields("fig_659").Value & "")
                drDeductSec48("ImproveCost") = Val(rsTab1.Fields("fig_660").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rsTab1.Fields("fig_661").Value & "")
                drDeductSec48("TotalDedn") = Val(rsTab1.Fields("fig_2biv").Value & "")
                drDeductSec48("OtherAssetNoProviso112_Id") = Val("22")
                dtDeductSec48.Rows.Add(drDeductSec48)

                ' OtherAssetProviso112
                Dim drOtherAssetProviso112 As DataRow
                ' This is the long-term group with id 23. Its deduction row takes fig_bi, fig_bii
                ' and fig_biii, with fig_3360 as the total.
                drOtherAssetProviso112 = dtOtherAssetProviso112.NewRow
                drOtherAssetProviso112("FullConsideration") = Val(rsTab1.Fields("fig_3355").Value & "")
                drOtherAssetProviso112("BalanceCG") = Val(rsTab1.Fields("fig_3365").Value & "")
                drOtherAssetProviso112("ExemptionOrDednUs54s") = Val(rsTab1.Fields("fig_3d").Value & "")
                drOtherAssetProviso112("BalLTCG112") = Val(rsTab1.Fields("fig_3e").Value & "")
                drOtherAssetProviso112("OtherAssetProviso112_Id") = Val("23")
                drOtherAssetProviso112("LongTermCapGain_Id") = Val("21")
                dtOtherAssetProviso112.Rows.Add(drOtherAssetProviso112)

                ' OtherAssetProviso112
                'Deduction Sec 48
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rsTab1.Fields("fig_bi").Value & "")
                drDeductSec48("ImproveCost") = Val(rsTab1.Fields("fig_bii").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rsTab1.Fields("fig_biii").Value & "")
                drDeductSec48("TotalDedn") = Val(rsTab1.Fields("fig_3360").Value & "")
                drDeductSec48("OtherAssetProviso112_Id") = Val("23")
                dtDeductSec48.Rows.Add(drDeductSec48)

                Dim drAccruOrRecOfCG As DataRow
                Dim drLongTerm As DataRow
                Dim drShortTerm As DataRow
                Dim drDateRange As DataRow
                'total linking

                'AccruOrRecOfCG
                drAccruOrRecOfCG = dtAccruOrRecOfCG.NewRow
                ' Id 24 is the parent of the period groups Long-Term 25, Short-Term 26,
                ' Long-Term-112_1_Applicable 27 and Short-Term-Under-111A 28. Each of those has
                ' its own DateRange row.
                drAccruOrRecOfCG("AccruOrRecOfCG_Id") = Val("24")
                drAccruOrRecOfCG("ScheduleCG_Id") = Val("18")
                dtAccruOrRecOfCG.Rows.Add(drAccruOrRecOfCG)

                'Long-Term-112_1_Applicable
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then

                    ' Reached only when the first four characters of GlYear read as a number of at
                    ' least 2010. For example, "2011-12" gives "2011", which is 2011 and passes
                    ' the test. An empty GlYear gives Val("") = 0, so this group is skipped.
                    Dim drLongTerm_112_1_Applicable As DataRow
                    drLongTerm_112_1_Applicable = dtLongTerm_112_1_Applicable.NewRow
                    drLongTerm_112_1_Applicable("Long-Term-112_1_Applicable_Id") = Val("27")
                    drLongTerm_112_1_Applicable("AccruOrRecOfCG_Id") = Val("24")
                    dtLongTerm_112_1_Applicable.Rows.Add(drLongTerm_112_1_Applicable)

                    'DateRange
                    drDateRange = dtDateRange.NewRow
                    ' Each period amount is kept only if it is positive; zero and negative values
                    ' are stored as 0. For example, -500 becomes 0 and 1200 stays 1200. IIf
                    ' evaluates both branches before choosing, so the field is read twice.
                    drDateRange("Upto15Of6") = IIf(Val(rsTab1.Fields("fig_l1_5").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1_5").Value & ""), 0)
                    drDateRange("Up16Of6To15Of9") = IIf(Val(rsTab1.Fields("fig_l1_1").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1_1").Value & ""), 0)
                    drDateRange("Up16Of9To15Of12") = IIf(Val(rsTab1.Fields("fig_l1_2").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1_2").Value & ""), 0)
                    drDateRange("Up16Of12To15Of3") = IIf(Val(rsTab1.Fields("fig_l1_3").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1_3").Value & ""), 0)
                    drDateRange("Up16Of3To31Of3") = IIf(Val(rsTab1.Fields("fig_l1_4").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1_4").Value & ""), 0)
                    ' Each DateRange row sets five period amounts and exactly one parent id. That
                    ' id decides which group the row belongs to.
                    drDateRange("Long-Term-112_1_Applicable_Id") = Val("27")
                    dtDateRange.Rows.Add(drDateRange)

                End If

                'Long-Term
                drLongTerm = dtLongTerm.NewRow
                ' The Long-Term group is added whatever the year, unlike groups 27 and 28.
                drLongTerm("Long-Term_Id") = Val("25")
                drLongTerm("AccruOrRecOfCG_Id") = Val("24")
                dtLongTerm.Rows.Add(drLongTerm)

                'DateRange
                drDateRange = dtDateRange.NewRow
                ' Here the long-term periods come from fig_l1_c and fig_l1 to fig_l4, whereas the
                ' 112_1 row above used the fig_l1_1 to fig_l1_5 family.
                drDateRange("Upto15Of6") = IIf(Val(rsTab1.Fields("fig_l1_c").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1_c").Value & ""), 0)
                drDateRange("Up16Of6To15Of9") = IIf(Val(rsTab1.Fields("fig_l1").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l1").Value & ""), 0)
                drDateRange("Up16Of9To15Of12") = IIf(Val(rsTab1.Fields("fig_l2").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l2").Value & ""), 0)
                drDateRange("Up16Of12To15Of3") = IIf(Val(rsTab1.Fields("fig_l3").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l3").Value & ""), 0)
                drDateRange("Up16Of3To31Of3") = IIf(Val(rsTab1.Fields("fig_l4").Value & "") > 0.0#, Val(rsTab1.Fields("fig_l4").Value & ""), 0)
                drDateRange("Long-Term_Id") = Val("25")
                dtDateRange.Rows.Add(drDateRange)

                ' The same year test as above, repeated so that the Short-Term-Under-111A group
                ' and its DateRange row are written only from 2010 on. DateRange therefore ends
                ' with four rows for such a year and two otherwise.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then

                    'Short-Term-Under-111A
                    Dim drShortTerm_Under_111A As DataRow
                    drShortTerm_Under_111A = dtShortTerm_Under_111A.NewRow
                    ' Id 28 links the following DateRange row to this group through
                    ' Short-Term-Under-111A_Id.
                    drShortTerm_Under_111A("Short-Term-Under-111A_Id") = Val("28")
                    drShortTerm_Under_111A("AccruOrRecOfCG_Id") = Val("24")
                    dtShortTerm_Under_111A.Rows.Add(drShortTerm_Under_111A)


                    'DateRange
                    drDateRange = dtDateRange.NewRow
                    ' The short-term 111A periods use the fig_s1_1 to fig_s1_5 family, with
                    ' fig_s1_5 going to the first period column, as in the 112_1 group.
                    drDateRange("Upto15Of6") = IIf(Val(rsTab1.Fields("fig_s1_5").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1_5").Value & ""), 0)
                    drDateRange("Up16Of6To15Of9") = IIf(Val(rsTab1.Fields("fig_s1_1").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1_1").Value & ""), 0)
                    drDateRange("Up16Of9To15Of12") = IIf(Val(rsTab1.Fields("fig_s1_2").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1_2").Value & ""), 0)
                    drDateRange("Up16Of12To15Of3") = IIf(Val(rsTab1.Fields("fig_s1_3").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1_3").Value & ""), 0)
                    drDateRange("Up16Of3To31Of3") = IIf(Val(rsTab1.Fields("fig_s1_4").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1_4").Value & ""), 0)
                    drDateRange("Short-Term-Under-111A_Id") = Val("28")
                    dtDateRange.Rows.Add(drDateRange)

                End If

                'Short-Term
                drShortTerm = dtShortTerm.NewRow
                ' The Short-Term group, id 26, is added whatever the year, matching Long-Term 25.
                drShortTerm("Short-Term_Id") = Val("26")
                drShortTerm("AccruOrRecOfCG_Id") = Val("24")
                dtShortTerm.Rows.Add(drShortTerm)


                'DateRange
                drDateRange = dtDateRange.NewRow
                ' The last DateRange row reads fig_s1_c and fig_s1 to fig_s4 and links to
                ' Short-Term through id 26, with the same positive-only rule.
                drDateRange("Upto15Of6") = IIf(Val(rsTab1.Fields("fig_s1_c").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1_c").Value & ""), 0)
                drDateRange("Up16Of6To15Of9") = IIf(Val(rsTab1.Fields("fig_s1").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s1").Value & ""), 0)
                drDateRange("Up16Of9To15Of12") = IIf(Val(rsTab1.Fields("fig_s2").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s2").Value & ""), 0)
                drDateRange("Up16Of12To15Of3") = IIf(Val(rsTab1.Fields("fig_s3").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s3").Value & ""), 0)
                drDateRange("Up16Of3To31Of3") = IIf(Val(rsTab1.Fields("fig_s4").Value & "") > 0.0#, Val(rsTab1.Fields("fig_s4").Value & ""), 0)
                drDateRange("Short-Term_Id") = Val("26")
                dtDateRange.Rows.Add(drDateRange)

            End If
        End If
        ' Close is reached on both the no-record path and the filled path, releasing the client
        ' cursor before the reference is dropped.
        rsTab1.Close()
        rsTab1 = Nothing

    End Sub


End Class

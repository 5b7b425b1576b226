' Copies the capital-gains figures stored for the current code in the ret_cgain table into a tree
' of linked DataTables inside the caller's DataSet. The single routine reads one recordset row and
' checks five headline figures. If any of them is non-zero, it adds rows to each section table in
' parent-to-child order, linking each child to its parent through constant id values. The code
' relies on the class members Glcode, GlYear and con being set before the call. For years from
' 2010, rows are added for two extra period sections.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Partial Public Class clsMain
    ''' <summary>
    ''' The tables are taken from das by name, so every table named below must already exist with
    ''' the columns written here. A name that is not found leaves its variable Nothing, and the
    ''' first NewRow on it throws.
    ''' </summary>
    Sub ScheduleCG_Details(ByRef das As DataSet)
        Dim dtScheduleCG As New DataTable
        ' Each variable is rebound to the DataSet's own table, so the rows added below land in das
        ' itself and not in a detached table.
        dtScheduleCG = das.Tables("ScheduleCG")
        Dim drScheduleCG As DataRow
        Dim dtSTCG As New DataTable
        dtSTCG = das.Tables("ShortTermCapGain")
        Dim drSTCG As DataRow
        Dim dtCGSS As New DataTable
        dtCGSS = das.Tables("CapGainSlumpSale")
        Dim drCGSS As DataRow
        Dim dtOtherAsset As New DataTable
        dtOtherAsset = das.Tables("OtherAsset")
        Dim drOtherAsset As DataRow
        Dim dtDeductSec48 As New DataTable
        dtDeductSec48 = das.Tables("DeductSec48")
        Dim drDeductSec48 As DataRow
        Dim dtLTCG As New DataTable
        dtLTCG = das.Tables("LongTermCapGain")
        Dim drLTCG As DataRow
        Dim dtOtherAsset1 As New DataTable
        dtOtherAsset1 = das.Tables("OtherAssetNoProviso112")
        Dim drOtherAsset1 As DataRow
        Dim dtOtherAsset2 As New DataTable
        dtOtherAsset2 = das.Tables("OtherAssetProviso112")
        Dim drOtherAsset2 As DataRow
        Dim dtAccrOrRec As New DataTable
        dtAccrOrRec = das.Tables("AccruOrRecOfCG")
        Dim drAccrOrRec As DataRow
        Dim dtLong As New DataTable
        dtLong = das.Tables("Long-Term")
        Dim drLong As DataRow
        Dim dtserviceYear As New DataTable
        ' DateRange is shared by up to four period sections. Each of its rows says which section
        ' it belongs to by setting only that section's id column (27, 25, 28 or 26).
        dtserviceYear = das.Tables("DateRange")
        Dim drserviceYear As DataRow
        Dim dtShort As New DataTable
        dtShort = das.Tables("Short-Term")
        Dim drShort As DataRow
        Dim dtLong112 As New DataTable
        dtLong112 = das.Tables("Long-Term-112_1_Applicable")
        Dim drLong112 As DataRow
        Dim dtShort112 As New DataTable
        dtShort112 = das.Tables("Short-Term-Under-111A")
        Dim drShort112 As DataRow
        Dim rs3 As New ADODB.Recordset
        ' A client-side cursor is used so that RecordCount holds the real row count for the test
        ' below.
        rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and any single quote in it is doubled, so the value stays one string
        ' literal inside the SQL text.
        rs3.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' If no row matches the code, nothing is added to the DataSet and execution goes straight
        ' to closing the recordset.
        If rs3.RecordCount > 0 Then
            rs3.MoveFirst()
            ' Only the first matching row is read. Appending "" turns a Null field into an empty
            ' string, and Val("") gives 0, so Null reads as 0 while "1500" reads as 1500. The
            ' schedule is built only when the chargeable total, either slump-sale consideration or
            ' either other-asset consideration is non-zero.
            If Val(rs3.Fields("fig_3400").Value & "") <> 0 Or Val(rs3.Fields("fig_s_s1").Value & "") <> 0 Or Val(rs3.Fields("fig_607").Value & "") <> 0 Or Val(rs3.Fields("fig_l_s1").Value & "") <> 0 Or Val(rs3.Fields("fig_657").Value & "") <> 0 Then
                drScheduleCG = dtScheduleCG.NewRow
                drScheduleCG("IncChargeableHeadCapGain") = Val(rs3.Fields("fig_3400").Value & "")
                ' The ids are constants (18 schedule, 19 short-term, 20 short-term other asset, 21
                ' long-term, 22 and 23 long-term other assets, 24 accrual, 25 to 28 periods). A
                ' second call on the same DataSet therefore adds rows that repeat these ids.
                drScheduleCG("ScheduleCG_Id") = Val("18")
                drScheduleCG("ZALVERIX6_Id") = Val("1")
                dtScheduleCG.Rows.Add(drScheduleCG)
                ' The short-term row hangs under schedule 18. NRIAssetSec48 is always written as
                ' 0, whatever the source data holds.
                drSTCG = dtSTCG.NewRow
                drSTCG("NRIAssetSec48") = Val("0")
                drSTCG("DeemedSTCGDeprAsset") = Val(rs3.Fields("fig_643").Value & "")
                drSTCG("AmtDeemedCGSec54") = Val(rs3.Fields("fig_3255").Value & "")
                drSTCG("TotalSTCG") = Val(rs3.Fields("fig_3260").Value & "")
                drSTCG("STCGSec111A") = Val(rs3.Fields("fig_650").Value & "")
                drSTCG("STCGNotSec111A") = Val(rs3.Fields("fig_649").Value & "")
                drSTCG("ShortTermCapGain_Id") = Val("19")
                drSTCG("ScheduleCG_Id") = Val("18")
                dtSTCG.Rows.Add(drSTCG)
                ' CapGainSlumpSale gets two rows. This first one sets only ShortTermCapGain_Id 19,
                ' and the long-term one below sets only LongTermCapGain_Id 21.
                drCGSS = dtCGSS.NewRow
                drCGSS("FullConsideration") = Val(rs3.Fields("fig_s_s1").Value & "")
                drCGSS("NetWorthOfUTDivn") = Val(rs3.Fields("fig_s_s2").Value & "")
                drCGSS("CGSlumpSale") = Val(rs3.Fields("fig_s_s3").Value & "")
                drCGSS("DednUs54s") = Val(rs3.Fields("fig_s_s4").Value & "")
                drCGSS("NetCGSlumpSale") = Val(rs3.Fields("fig_s_s5").Value & "")
                drCGSS("ShortTermCapGain_Id") = Val("19")
                dtCGSS.Rows.Add(drCGSS)
                ' The short-term other-asset row takes id 20, and the first DeductSec48 row below
                ' points to it.
                drOtherAsset = dtOtherAsset.NewRow
                drOtherAsset("FullConsideration") = Val(rs3.Fields("fig_607").Value & "")
                drOtherAsset("BalanceCG") = Val(rs3.Fields("fig_616").Value & "")
                drOtherAsset("LossSec94of7Or94of8") = Val(rs3.Fields("fig_947").Value & "")
                drOtherAsset("ExemptionOrDednUs54s") = Val(rs3.Fields("fig_3250").Value & "")
                drOtherAsset("BalSCG") = Val(rs3.Fields("fig_2f").Value & "")
                drOtherAsset("OtherAsset_Id") = Val("20")
                drOtherAsset("ShortTermCapGain_Id") = Val("19")
                dtOtherAsset.Rows.Add(drOtherAsset)
                ' DeductSec48 gets three rows, one for each other-asset parent. Each row sets only
                ' the id column of its own parent (OtherAsset_Id, OtherAssetNoProviso112_Id or
                ' OtherAssetProviso112_Id).
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rs3.Fields("fig_609").Value & "")
                drDeductSec48("ImproveCost") = Val(rs3.Fields("fig_610").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rs3.Fields("fig_611").Value & "")
                drDeductSec48("TotalDedn") = Val(rs3.Fields("fig_biv").Value & "")
                drDeductSec48("OtherAsset_Id") = Val("20")
                dtDeductSec48.Rows.Add(drDeductSec48)
                ' The long-term branch mirrors the short-term one under schedule 18, again with
                ' NRIAssetSec48 fixed at 0.
                drLTCG = dtLTCG.NewRow
                drLTCG("NRIAssetSec48") = Val("0")
                drLTCG("AmtDeemedCGSec54") = Val(rs3.Fields("fig_3385").Value & "")
                drLTCG("TotalLTCG") = Val(rs3.Fields("fig_3390").Value & "")
                drLTCG("LongTermCapGain_Id") = Val("21")
                drLTCG("ScheduleCG_Id") = Val("18")
                dtLTCG.Rows.Add(drLTCG)
                ' The second slump-sale row reads the fig_l_s1 to fig_l_s5 fields, where the first
                ' one read fig_s_s1 to fig_s_s5.
                drCGSS = dtCGSS.NewRow
                drCGSS("FullConsideration") = Val(rs3.Fields("fig_l_s1").Value & "")
                drCGSS("NetWorthOfUTDivn") = Val(rs3.Fields("fig_l_s2").Value & "")
                drCGSS("CGSlumpSale") = Val(rs3.Fields("fig_l_s3").Value & "")
                drCGSS("DednUs54s") = Val(rs3.Fields("fig_l_s4").Value & "")
                drCGSS("NetCGSlumpSale") = Val(rs3.Fields("fig_l_s5").Value & "")
                drCGSS("LongTermCapGain_Id") = Val("21")
                dtCGSS.Rows.Add(drCGSS)
                ' Long-term other assets are split into two parents: id 22 sets BalLTCGNo112 and
                ' id 23 sets BalLTCG112. Each parent is followed by its own DeductSec48 row.
                drOtherAsset1 = dtOtherAsset1.NewRow
                drOtherAsset1("FullConsideration") = Val(rs3.Fields("fig_657").Value & "")
                drOtherAsset1("BalanceCG") = Val(rs3.Fields("fig_666").Value & "")
                drOtherAsset1("ExemptionOrDednUs54s") = Val(rs3.Fields("fig_2d").Value & "")
                drOtherAsset1("BalLTCGNo112") = Val(rs3.Fields("fig_2e").Value & "")
                drOtherAsset1("OtherAssetNoProviso112_Id") = Val("22")
                drOtherAsset1("LongTermCapGain_Id") = Val("21")
                dtOtherAsset1.Rows.Add(drOtherAsset1)
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rs3.Fields("fig_659").Value & "")
                drDeductSec48("ImproveCost") = Val(rs3.Fields("fig_660").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rs3.Fields("fig_661").Value & "")
                drDeductSec48("TotalDedn") = Val(rs3.Fields("fig_2biv").Value & "")
                drDeductSec48("OtherAssetNoProviso112_Id") = Val("22")
                dtDeductSec48.Rows.Add(drDeductSec48)
                drOtherAsset2 = dtOtherAsset2.NewRow
                drOtherAsset2("FullConsideration") = Val(rs3.Fields("fig_3355").Value & "")
                drOtherAsset2("BalanceCG") = Val(rs3.Fields("fig_3365").Value & "")
                drOtherAsset2("ExemptionOrDednUs54s") = Val(rs3.Fields("fig_3d").Value & "")
                drOtherAsset2("BalLTCG112") = Val(rs3.Fields("fig_3e").Value & "")
                drOtherAsset2("OtherAssetProviso112_Id") = Val("23")
                drOtherAsset2("LongTermCapGain_Id") = Val("21")
                dtOtherAsset2.Rows.Add(drOtherAsset2)
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rs3.Fields("fig_bi").Value & "")
                drDeductSec48("ImproveCost") = Val(rs3.Fields("fig_bii").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rs3.Fields("fig_biii").Value & "")
                drDeductSec48("TotalDedn") = Val(rs3.Fields("fig_3360").Value & "")
                drDeductSec48("OtherAssetProviso112_Id") = Val("23")
                dtDeductSec48.Rows.Add(drDeductSec48)
                ' The accrual row carries no figures of its own. It only serves as parent 24 for
                ' the period sections added below.
                drAccrOrRec = dtAccrOrRec.NewRow
                drAccrOrRec("AccruOrRecOfCG_Id") = Val("24")
                drAccrOrRec("ScheduleCG_Id") = Val("18")
                dtAccrOrRec.Rows.Add(drAccrOrRec)
                ' Val reads the first four characters of GlYear. For example, "2011-12" gives 2011
                ' and the section is added, while "2009-10" gives 2009 and it is skipped. A
                ' non-numeric start gives 0 and is also skipped.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    drLong112 = dtLong112.NewRow
                    drLong112("Long-Term-112_1_Applicable_Id") = Val("27")
                    drLong112("AccruOrRecOfCG_Id") = Val("24")
                    dtLong112.Rows.Add(drLong112)
                    drserviceYear = dtserviceYear.NewRow
                    ' Each period amount is clamped at zero: -500 is stored as 0 and 1200 as 1200.
                    ' IIf evaluates both of its branches, so the field is read twice whichever way
                    ' the test goes.
                    drserviceYear("Upto15Of6") = IIf(Val(rs3.Fields("fig_l1_5").Value & "") > 0, Val(rs3.Fields("fig_l1_5").Value & ""), 0)
                    drserviceYear("Up16Of6To15Of9") = IIf(Val(rs3.Fields("fig_l1_1").Value & "") > 0, Val(rs3.Fields("fig_l1_1").Value & ""), 0)
                    drserviceYear("Up16Of9To15Of12") = IIf(Val(rs3.Fields("fig_l1_2").Value & "") > 0, Val(rs3.Fields("fig_l1_2").Value & ""), 0)
                    drserviceYear("Up16Of12To15Of3") = IIf(Val(rs3.Fields("fig_l1_3").Value & "") > 0, Val(rs3.Fields("fig_l1_3").Value & ""), 0)
                    drserviceYear("Up16Of3To31Of3") = IIf(Val(rs3.Fields("fig_l1_4").Value & "") > 0, Val(rs3.Fields("fig_l1_4").Value & ""), 0)
                    drserviceYear("Long-Term-112_1_Applicable_Id") = Val("27")
                    dtserviceYear.Rows.Add(drserviceYear)
                End If
                ' The plain long-term period section (25) and its DateRange row are added for
                ' every year, with no year test.
                drLong = dtLong.NewRow
                drLong("Long-Term_Id") = Val("25")
                drLong("AccruOrRecOfCG_Id") = Val("24")
                dtLong.Rows.Add(drLong)
                drserviceYear = dtserviceYear.NewRow
                ' This row reads fig_l1_c and fig_l1 to fig_l4. The 2010-onward row above reads
                ' fig_l1_5 and fig_l1_1 to fig_l1_4 into the same five columns.
                drserviceYear("Upto15Of6") = IIf(Val(rs3.Fields("fig_l1_c").Value & "") > 0, Val(rs3.Fields("fig_l1_c").Value & ""), 0)
                drserviceYear("Up16Of6To15Of9") = IIf(Val(rs3.Fields("fig_l1").Value & "") > 0, Val(rs3.Fields("fig_l1").Value & ""), 0)
                drserviceYear("Up16Of9To15Of12") = IIf(Val(rs3.Fields("fig_l2").Value & "") > 0, Val(rs3.Fields("fig_l2").Value & ""), 0)
                drserviceYear("Up16Of12To15Of3") = IIf(Val(rs3.Fields("fig_l3").Value & "") > 0, Val(rs3.Fields("fig_l3").Value & ""), 0)
                drserviceYear("Up16Of3To31Of3") = IIf(Val(rs3.Fields("fig_l4").Value & "") > 0, Val(rs3.Fields("fig_l4").Value & ""), 0)
                drserviceYear("Long-Term_Id") = Val("25")
                dtserviceYear.Rows.Add(drserviceYear)
                ' This is the same year test as above. It controls the section for short-term
                ' gains under 111A (id 28) and its DateRange row.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    drShort112 = dtShort112.NewRow
                    drShort112("Short-Term-Under-111A_Id") = Val("28")
                    drShort112("AccruOrRecOfCG_Id") = Val("24")
                    dtShort112.Rows.Add(drShort112)
                    drserviceYear = dtserviceYear.NewRow
                    ' The short-term 111A periods read fig_s1_5 and fig_s1_1 to fig_s1_4, with the
                    ' same clamping of negative values to zero.
                    drserviceYear("Upto15Of6") = IIf(Val(rs3.Fields("fig_s1_5").Value & "") > 0, Val(rs3.Fields("fig_s1_5").Value & ""), 0)
                    drserviceYear("Up16Of6To15Of9") = IIf(Val(rs3.Fields("fig_s1_1").Value & "") > 0, Val(rs3.Fields("fig_s1_1").Value & ""), 0)
                    drserviceYear("Up16Of9To15Of12") = IIf(Val(rs3.Fields("fig_s1_2").Value & "") > 0, Val(rs3.Fields("fig_s1_2").Value & ""), 0)
                    drserviceYear("Up16Of12To15Of3") = IIf(Val(rs3.Fields("fig_s1_3").Value & "") > 0, Val(rs3.Fields("fig_s1_3").Value & ""), 0)
                    drserviceYear("Up16Of3To31Of3") = IIf(Val(rs3.Fields("fig_s1_4").Value & "") > 0, Val(rs3.Fields("fig_s1_4").Value & ""), 0)
                    drserviceYear("Short-Term-Under-111A_Id") = Val("28")
                    dtserviceYear.Rows.Add(drserviceYear)
                End If
                ' The plain short-term period section (26) is added for every year, and it is the
                ' last row written for the schedule.
                drShort = dtShort.NewRow
                drShort("Short-Term_Id") = Val("26")
                drShort("AccruOrRecOfCG_Id") = Val("24")
                dtShort.Rows.Add(drShort)
                drserviceYear = dtserviceYear.NewRow
                ' This row reads fig_s1_c and fig_s1 to fig_s4, mirroring the long-term fields
                ' fig_l1_c and fig_l1 to fig_l4.
                drserviceYear("Upto15Of6") = IIf(Val(rs3.Fields("fig_s1_c").Value & "") > 0, Val(rs3.Fields("fig_s1_c").Value & ""), 0)
                drserviceYear("Up16Of6To15Of9") = IIf(Val(rs3.Fields("fig_s1").Value & "") > 0, Val(rs3.Fields("fig_s1").Value & ""), 0)
                drserviceYear("Up16Of9To15Of12") = IIf(Val(rs3.Fields("fig_s2").Value & "") > 0, Val(rs3.Fields("fig_s2").Value & ""), 0)
                drserviceYear("Up16Of12To15Of3") = IIf(Val(rs3.Fields("fig_s3").Value & "") > 0, Val(rs3.Fields("fig_s3").Value & ""), 0)
                drserviceYear("Up16Of3To31Of3") = IIf(Val(rs3.Fields("fig_s4").Value & "") > 0, Val(rs3.Fields("fig_s4").Value & ""), 0)
                drserviceYear("Short-Term_Id") = Val("26")
                dtserviceYear.Rows.Add(drserviceYear)

            End If
        End If
        ' The recordset is closed on both paths, whether or not any rows were added.
        rs3.Close()
        rs3 = Nothing
    End Sub

End Class

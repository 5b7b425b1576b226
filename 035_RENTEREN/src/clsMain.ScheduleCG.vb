' Reads the first ret_cgain record for the current Glcode and, unless four headline figures are
' all zero, adds one linked set of rows to the capital-gains tables of the passed DataSet. The
' rows form a parent-child tree joined by fixed Id numbers: 18 is the schedule root, 19 and 21 are
' the short- and long-term blocks, 20, 22 and 23 are asset blocks, and 24 is the root of the
' period groups 25 to 28. The method reads the shared Glcode, GlYear, ITRNO and the open
' connection con. The leading four characters of GlYear decide whether some rows and one column
' are written.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Office.Interop
Imports System.Data
Imports System.Xml.XPath


Partial Public Class clsMain

    ''' <summary>
    ''' Only existing tables of das are written to, by name. A missing table makes das.Tables(...)
    ''' return Nothing, and the later NewRow call on it then throws.
    ''' </summary>
    Public Sub ScheduleCGFor4_Details(ByRef das As DataSet)
        Dim dtScheduleCGFor4 As New DataTable
        dtScheduleCGFor4 = das.Tables("ScheduleCGFor4")
        Dim drScheduleCGFor4 As DataRow
        Dim dtShortTermCapGainFor4 As New DataTable
        dtShortTermCapGainFor4 = das.Tables("ShortTermCapGainFor4")
        Dim drShortTermCapGainFor4 As DataRow
        Dim dtCapGainSlumpSale As New DataTable
        dtCapGainSlumpSale = das.Tables("CapGainSlumpSale")
        Dim drCapGainSlumpSale As DataRow
        Dim dtOtherAsset As New DataTable
        dtOtherAsset = das.Tables("OtherAsset")
        Dim drOtherAsset As DataRow
        Dim dtDeductSec48 As New DataTable
        dtDeductSec48 = das.Tables("DeductSec48")
        Dim drDeductSec48 As DataRow
        Dim dtLongTermCapGain4 As New DataTable
        dtLongTermCapGain4 = das.Tables("LongTermCapGain4")
        Dim drLongTermCapGain4 As DataRow
        Dim dtOtherAssetNoProviso112 As New DataTable
        dtOtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")
        Dim drOtherAssetNoProviso112 As DataRow
        Dim dtOtherAssetProviso112 As New DataTable
        dtOtherAssetProviso112 = das.Tables("OtherAssetProviso112")
        Dim drOtherAssetProviso112 As DataRow
        Dim dtAccruOrRecOfCG As New DataTable
        dtAccruOrRecOfCG = das.Tables("AccruOrRecOfCG")
        Dim drAccruOrRecOfCG As DataRow
        Dim dtLongTerm As New DataTable
        dtLongTerm = das.Tables("Long-Term")
        Dim drLongTerm As DataRow
        Dim dtDateRange As New DataTable
        dtDateRange = das.Tables("DateRange")
        Dim drDateRange As DataRow
        Dim dtShortTerm As New DataTable
        dtShortTerm = das.Tables("Short-Term")
        Dim drShortTerm As DataRow
        Dim dtLongTerm_112_1_Applicable As New DataTable
        dtLongTerm_112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")
        Dim drLongTerm_112_1_Applicable As DataRow
        Dim dtShortTerm_Under_111A As New DataTable
        dtShortTerm_Under_111A = das.Tables("Short-Term-Under-111A")
        Dim drShortTerm_Under_111A As DataRow


        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a code containing an apostrophe inside the SQL literal.
        ' The Open arguments ask for a static cursor with optimistic locking, which together with the
        ' client cursor gives a real RecordCount.
        rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first matching record is used. With no match, no rows are added and the
        ' recordset is still closed below.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Val(field & "") turns a Null into "" and then 0, and it stops at the first
            ' non-numeric character. For example, Null gives 0 and "1250x" gives 1250. The whole
            ' tree is skipped only when fig_3400, fig_607, fig_l_s1 and fig_657 all come out as 0.
            ' If any one of them is nonzero, every table below gets its rows.
            If Val(rs.Fields("fig_3400").Value & "") = 0 And Val(rs.Fields("fig_607").Value & "") = 0 And Val(rs.Fields("fig_l_s1").Value & "") = 0 And Val(rs.Fields("fig_657").Value & "") = 0 Then
                GoTo skipschdcggj4
            Else
                ' The root row has Id 18, and the short-term, long-term and accrual rows point to
                ' it through ScheduleCGFor4_Id. Its last link column is named at run time from
                ' ITRNO. If ITRNO were "ITR4", the column would be "ITR4_Id", so the table must
                ' have a column matching the current ITRNO.
                drScheduleCGFor4 = dtScheduleCGFor4.NewRow
                drScheduleCGFor4("ScheduleCGFor4_Id") = Val("18")
                ' Mid(GlYear, 1, 4) takes the leading four characters. For example, "2012-13"
                ' gives 2012 and the figure is set, while "2011-12" gives 2011 and the column is
                ' left unassigned.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    drScheduleCGFor4("IncChargeableHeadCapGains") = Val(rs.Fields("fig_3400").Value & "")
                End If
                drScheduleCGFor4(ITRNO & "_Id") = Val("1")
                dtScheduleCGFor4.Rows.Add(drScheduleCGFor4)

                ' The short-term block (Id 19) hangs under root 18. NRIAssetSec48 is always
                ' written as 0 and is never read from the record.
                drShortTermCapGainFor4 = dtShortTermCapGainFor4.NewRow
                drShortTermCapGainFor4("NRIAssetSec48") = Val("0")
                drShortTermCapGainFor4("DeemedSTCGDeprAsset") = Val(rs.Fields("fig_643").Value & "")
                drShortTermCapGainFor4("AmtDeemedCGSec54") = Val(rs.Fields("fig_3255").Value & "")
                drShortTermCapGainFor4("TotalSTCG") = Val(rs.Fields("fig_3260").Value & "")
                drShortTermCapGainFor4("STCGSec111A") = Val(rs.Fields("fig_650").Value & "")
                drShortTermCapGainFor4("STCGNotSec111A") = Val(rs.Fields("fig_649").Value & "")
                drShortTermCapGainFor4("ShortTermCapGainFor4_Id") = Val("19")
                drShortTermCapGainFor4("ScheduleCGFor4_Id") = Val("18")
                dtShortTermCapGainFor4.Rows.Add(drShortTermCapGainFor4)

                ' CapGainSlumpSale receives two rows per call. This one comes from the fig_s_s
                ' fields and links only through ShortTermCapGainFor4_Id. The later one comes from
                ' the fig_l_s fields and links only through LongTermCapGain4_Id, so each row
                ' leaves the other parent column unset.
                drCapGainSlumpSale = dtCapGainSlumpSale.NewRow
                drCapGainSlumpSale("FullConsideration") = Val(rs.Fields("fig_s_s1").Value & "")
                drCapGainSlumpSale("NetWorthOfUTDivn") = Val(rs.Fields("fig_s_s2").Value & "")
                drCapGainSlumpSale("CGSlumpSale") = Val(rs.Fields("fig_s_s3").Value & "")
                drCapGainSlumpSale("DednUs54s") = Val(rs.Fields("fig_s_s4").Value & "")
                drCapGainSlumpSale("NetCGSlumpSale") = Val(rs.Fields("fig_s_s5").Value & "")
                drCapGainSlumpSale("ShortTermCapGainFor4_Id") = Val("19")
                dtCapGainSlumpSale.Rows.Add(drCapGainSlumpSale)

                ' The short-term other-asset block gets Id 20 under block 19. The deduction row
                ' that follows refers back to it through OtherAsset_Id.
                drOtherAsset = dtOtherAsset.NewRow
                drOtherAsset("FullConsideration") = Val(rs.Fields("fig_607").Value & "")
                drOtherAsset("BalanceCG") = Val(rs.Fields("fig_616").Value & "")
                drOtherAsset("LossSec94of7Or94of8") = Val(rs.Fields("fig_947").Value & "")
                drOtherAsset("ExemptionOrDednUs54s") = Val(rs.Fields("fig_3250").Value & "")
                drOtherAsset("BalCG") = Val(rs.Fields("fig_2f").Value & "")
                drOtherAsset("OtherAsset_Id") = Val("20")
                drOtherAsset("ShortTermCapGainFor4_Id") = Val("19")
                dtOtherAsset.Rows.Add(drOtherAsset)

                ' DeductSec48 receives three rows, one for each asset block 20, 22 and 23. Each
                ' row fills only the matching parent Id column, so a reader must check all three
                ' columns to place a row.
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rs.Fields("fig_609").Value & "")
                drDeductSec48("ImproveCost") = Val(rs.Fields("fig_610").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rs.Fields("fig_611").Value & "")
                drDeductSec48("TotalDedn") = Val(rs.Fields("fig_biv").Value & "")
                drDeductSec48("OtherAsset_Id") = Val("20")
                dtDeductSec48.Rows.Add(drDeductSec48)

                ' The long-term block (Id 21) sits beside short-term block 19 under root 18. As
                ' with block 19, NRIAssetSec48 is fixed at 0.
                drLongTermCapGain4 = dtLongTermCapGain4.NewRow
                drLongTermCapGain4("NRIAssetSec48") = Val("0")
                drLongTermCapGain4("AmtDeemedCGSec54") = Val(rs.Fields("fig_3385").Value & "")
                drLongTermCapGain4("TotalLTCG") = Val(rs.Fields("fig_3390").Value & "")
                drLongTermCapGain4("LongTermCapGain4_Id") = Val("21")
                drLongTermCapGain4("ScheduleCGFor4_Id") = Val("18")
                dtLongTermCapGain4.Rows.Add(drLongTermCapGain4)

                ' This is the second slump-sale row, now under long-term block 21 and filled from
                ' the fig_l_s fields.
                drCapGainSlumpSale = dtCapGainSlumpSale.NewRow
                drCapGainSlumpSale("FullConsideration") = Val(rs.Fields("fig_l_s1").Value & "")
                drCapGainSlumpSale("NetWorthOfUTDivn") = Val(rs.Fields("fig_l_s2").Value & "")
                drCapGainSlumpSale("CGSlumpSale") = Val(rs.Fields("fig_l_s3").Value & "")
                drCapGainSlumpSale("DednUs54s") = Val(rs.Fields("fig_l_s4").Value & "")
                drCapGainSlumpSale("NetCGSlumpSale") = Val(rs.Fields("fig_l_s5").Value & "")
                drCapGainSlumpSale("LongTermCapGain4_Id") = Val("21")
                dtCapGainSlumpSale.Rows.Add(drCapGainSlumpSale)

                ' Long-term other asset without the proviso gets Id 22 under block 21. Its
                ' deduction row below links back through OtherAssetNoProviso112_Id.
                drOtherAssetNoProviso112 = dtOtherAssetNoProviso112.NewRow
                drOtherAssetNoProviso112("FullConsideration") = Val(rs.Fields("fig_657").Value & "")
                drOtherAssetNoProviso112("BalanceCG") = Val(rs.Fields("fig_666").Value & "")
                drOtherAssetNoProviso112("ExemptionOrDednUs54s") = Val(rs.Fields("fig_2d").Value & "")
                drOtherAssetNoProviso112("BalLTCGNo112") = Val(rs.Fields("fig_2e").Value & "")
                drOtherAssetNoProviso112("OtherAssetNoProviso112_Id") = Val("22")
                drOtherAssetNoProviso112("LongTermCapGain4_Id") = Val("21")
                dtOtherAssetNoProviso112.Rows.Add(drOtherAssetNoProviso112)

                ' This deduction row takes its figures from fig_659 to fig_661 and fig_2biv for
                ' asset block 22.
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rs.Fields("fig_659").Value & "")
                drDeductSec48("ImproveCost") = Val(rs.Fields("fig_660").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rs.Fields("fig_661").Value & "")
                drDeductSec48("TotalDedn") = Val(rs.Fields("fig_2biv").Value & "")
                drDeductSec48("OtherAssetNoProviso112_Id") = Val("22")
                dtDeductSec48.Rows.Add(drDeductSec48)

                ' Long-term other asset with the proviso gets Id 23, also under block 21.
                drOtherAssetProviso112 = dtOtherAssetProviso112.NewRow
                drOtherAssetProviso112("FullConsideration") = Val(rs.Fields("fig_3355").Value & "")
                drOtherAssetProviso112("BalanceCG") = Val(rs.Fields("fig_3365").Value & "")
                drOtherAssetProviso112("ExemptionOrDednUs54s") = Val(rs.Fields("fig_3d").Value & "")
                drOtherAssetProviso112("BalLTCG112") = Val(rs.Fields("fig_3e").Value & "")
                drOtherAssetProviso112("OtherAssetProviso112_Id") = Val("23")
                drOtherAssetProviso112("LongTermCapGain4_Id") = Val("21")
                dtOtherAssetProviso112.Rows.Add(drOtherAssetProviso112)

                ' This deduction row belongs to block 23. Its total comes from fig_3360, not from
                ' a fig_b field like its three parts.
                drDeductSec48 = dtDeductSec48.NewRow
                drDeductSec48("AquisitCost") = Val(rs.Fields("fig_bi").Value & "")
                drDeductSec48("ImproveCost") = Val(rs.Fields("fig_bii").Value & "")
                drDeductSec48("ExpOnTrans") = Val(rs.Fields("fig_biii").Value & "")
                drDeductSec48("TotalDedn") = Val(rs.Fields("fig_3360").Value & "")
                drDeductSec48("OtherAssetProviso112_Id") = Val("23")
                dtDeductSec48.Rows.Add(drDeductSec48)

                ' The accrual root has Id 24 under 18. It parents Long-Term 25 and Short-Term 26,
                ' which are always written, and the groups 27 and 28, which are written only from
                ' 2010.
                drAccruOrRecOfCG = dtAccruOrRecOfCG.NewRow
                drAccruOrRecOfCG("AccruOrRecOfCG_Id") = Val("24")
                drAccruOrRecOfCG("ScheduleCGFor4_Id") = Val("18")
                dtAccruOrRecOfCG.Rows.Add(drAccruOrRecOfCG)

                ' The same four-character year test as above is used, here with 2010. Earlier
                ' years get no group 27 or 28 and no DateRange rows for them.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    drLongTerm_112_1_Applicable = dtLongTerm_112_1_Applicable.NewRow
                    drLongTerm_112_1_Applicable("Long-Term-112_1_Applicable_Id") = Val("27")
                    drLongTerm_112_1_Applicable("AccruOrRecOfCG_Id") = Val("24")
                    dtLongTerm_112_1_Applicable.Rows.Add(drLongTerm_112_1_Applicable)

                    drDateRange = dtDateRange.NewRow
                    ' Each period amount is kept only when positive. Zero or negative amounts
                    ' become 0, so -500 gives 0 and 1200 gives 1200. IIf evaluates both branches,
                    ' so the field is converted twice.
                    drDateRange("Upto15Of9") = IIf(Val(rs.Fields("fig_l1_1").Value & "") > 0, Val(rs.Fields("fig_l1_1").Value & ""), 0)
                    drDateRange("Up16Of9To15Of12") = IIf(Val(rs.Fields("fig_l1_2").Value & "") > 0, Val(rs.Fields("fig_l1_2").Value & ""), 0)
                    drDateRange("Up16Of12To15Of3") = IIf(Val(rs.Fields("fig_l1_3").Value & "") > 0, Val(rs.Fields("fig_l1_3").Value & ""), 0)
                    drDateRange("Up16Of3To31Of3") = IIf(Val(rs.Fields("fig_l1_4").Value & "") > 0, Val(rs.Fields("fig_l1_4").Value & ""), 0)
                    drDateRange("Long-Term-112_1_Applicable_Id") = Val("27")
                    dtDateRange.Rows.Add(drDateRange)
                End If

                ' The Long-Term group (Id 25) is written for every year that reaches this point.
                drLongTerm = dtLongTerm.NewRow
                drLongTerm("Long-Term_Id") = Val("25")
                drLongTerm("AccruOrRecOfCG_Id") = Val("24")
                dtLongTerm.Rows.Add(drLongTerm)

                ' DateRange holds up to four rows per call, one for each group 25 to 28. Each row
                ' sets only the Id column of its own group, and its four periods come from fig_l1
                ' to fig_l4.
                drDateRange = dtDateRange.NewRow
                drDateRange("Upto15Of9") = IIf(Val(rs.Fields("fig_l1").Value & "") > 0, Val(rs.Fields("fig_l1").Value & ""), 0)
                drDateRange("Up16Of9To15Of12") = IIf(Val(rs.Fields("fig_l2").Value & "") > 0, Val(rs.Fields("fig_l2").Value & ""), 0)
                drDateRange("Up16Of12To15Of3") = IIf(Val(rs.Fields("fig_l3").Value & "") > 0, Val(rs.Fields("fig_l3").Value & ""), 0)
                drDateRange("Up16Of3To31Of3") = IIf(Val(rs.Fields("fig_l4").Value & "") > 0, Val(rs.Fields("fig_l4").Value & ""), 0)
                drDateRange("Long-Term_Id") = Val("25")
                dtDateRange.Rows.Add(drDateRange)

                ' The short-term group under 111A (Id 28) is year-gated like group 27. Its periods
                ' come from the fig_s1_1 to fig_s1_4 fields.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    drShortTerm_Under_111A = dtShortTerm_Under_111A.NewRow
                    drShortTerm_Under_111A("Short-Term-Under-111A_Id") = Val("28")
                    drShortTerm_Under_111A("AccruOrRecOfCG_Id") = Val("24")
                    dtShortTerm_Under_111A.Rows.Add(drShortTerm_Under_111A)

                    drDateRange = dtDateRange.NewRow
                    drDateRange("Upto15Of9") = IIf(Val(rs.Fields("fig_s1_1").Value & "") > 0, Val(rs.Fields("fig_s1_1").Value & ""), 0)
                    drDateRange("Up16Of9To15Of12") = IIf(Val(rs.Fields("fig_s1_2").Value & "") > 0, Val(rs.Fields("fig_s1_2").Value & ""), 0)
                    drDateRange("Up16Of12To15Of3") = IIf(Val(rs.Fields("fig_s1_3").Value & "") > 0, Val(rs.Fields("fig_s1_3").Value & ""), 0)
                    drDateRange("Up16Of3To31Of3") = IIf(Val(rs.Fields("fig_s1_4").Value & "") > 0, Val(rs.Fields("fig_s1_4").Value & ""), 0)
                    drDateRange("Short-Term-Under-111A_Id") = Val("28")
                    dtDateRange.Rows.Add(drDateRange)
                End If

                ' The Short-Term group (Id 26) is always written, like group 25.
                drShortTerm = dtShortTerm.NewRow
                drShortTerm("Short-Term_Id") = Val("26")
                drShortTerm("AccruOrRecOfCG_Id") = Val("24")
                dtShortTerm.Rows.Add(drShortTerm)

                ' This last DateRange row draws on fig_s1 to fig_s4 and applies the same clamp to
                ' 0 for amounts that are not positive.
                drDateRange = dtDateRange.NewRow
                drDateRange("Upto15Of9") = IIf(Val(rs.Fields("fig_s1").Value & "") > 0, Val(rs.Fields("fig_s1").Value & ""), 0)
                drDateRange("Up16Of9To15Of12") = IIf(Val(rs.Fields("fig_s2").Value & "") > 0, Val(rs.Fields("fig_s2").Value & ""), 0)
                drDateRange("Up16Of12To15Of3") = IIf(Val(rs.Fields("fig_s3").Value & "") > 0, Val(rs.Fields("fig_s3").Value & ""), 0)
                drDateRange("Up16Of3To31Of3") = IIf(Val(rs.Fields("fig_s4").Value & "") > 0, Val(rs.Fields("fig_s4").Value & ""), 0)
                drDateRange("Short-Term_Id") = Val("26")
                dtDateRange.Rows.Add(drDateRange)
            End If

' The label is reached both by the all-zero skip and after a full fill. The following End If
' closes the RecordCount test, so the close below runs in either case.
skipschdcggj4:
        End If
        ' Closing here releases the client-side copy of the record. The recordset is then dropped.
        rs.Close()
        rs = Nothing

    End Sub

End Class

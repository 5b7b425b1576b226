' Fills the capital gains schedule part of the dataset for one client code. It reads that client's
' ret_cgain row over Connection2 and continues only when at least one of fig_3400, fig_607 or
' fig_657 is nonzero. In that case it appends rows to fifteen tables in das and links each child
' to its parent with fixed id numbers instead of generated keys: 18 is the schedule root, 19 is
' short term, 21 is long term and 24 is the accrual section. The first four characters of Glyear,
' read as a year, turn some parts on: below 2013 the short and long term split amounts are filled,
' from 2013 extra rows built from efile are added, and from 2010 the Long-Term-112_1_Applicable
' and Short-Term-Under-111A branches with their DateRange rows appear. Glcode, Glyear, ITRNO and
' Connection2 must hold usable values before the call.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic

Imports ADODB
Imports ADODB.CursorLocationEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports ADODB.FieldAttributeEnum
Imports ADODB.DataTypeEnum
Partial Public Class clsMain
    ''' <summary>
    ''' Writes its results by adding rows to tables already in das, so the caller's DataSet changes
    ''' in place. The ids are constants, so a second call on the same DataSet adds a second set of
    ''' rows carrying the same ids.
    ''' </summary>
    Public Sub ScheduleCGFor23_Details_2012(ByRef das As DataSet)

        'Code to FIll STCG by 20 % 30 %  valeu in case of ZALVERIX -3
        '----Declaration Of All Tables---

        Dim dtScheduleCGFor23 As New DataTable
        ' DataTableCollection returns Nothing for a name it does not hold. Each name looked up
        ' here, including the hyphenated ones such as "Long-Term", must exactly match a table in
        ' das, or the later NewRow call fails with a NullReferenceException. The New DataTable
        ' created on the line above is replaced straight away.
        dtScheduleCGFor23 = das.Tables("ScheduleCGFor23")
        Dim drScheduleCGFor23 As DataRow

        Dim dtShortTermCapGainFor23 As New DataTable
        dtShortTermCapGainFor23 = das.Tables("ShortTermCapGainFor23")
        Dim drShortTermCapGainFor23 As DataRow

        Dim dtOtherAsset As New DataTable
        dtOtherAsset = das.Tables("OtherAsset")
        Dim drOtherAsset As DataRow

        Dim dtNRIAssetSec48Dtl As New DataTable
        dtNRIAssetSec48Dtl = das.Tables("NRIAssetSec48Dtl")
        Dim drNRIAssetSec48Dtl As DataRow

        Dim dtOtherAsset111AApplicable As New DataTable
        dtOtherAsset111AApplicable = das.Tables("OtherAsset111AApplicable")
        Dim drOtherAsset111AApplicable As DataRow

        Dim dtDeductSec48 As New DataTable
        dtDeductSec48 = das.Tables("DeductSec48")
        Dim drDeductSec48 As DataRow

        Dim dtLongTermCapGain23 As New DataTable
        dtLongTermCapGain23 = das.Tables("LongTermCapGain23")
        Dim drLongTermCapGain23 As DataRow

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

        Dim dtLongTerm112_1_Applicable As New DataTable
        dtLongTerm112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")
        Dim drLongTerm112_1_Applicable As DataRow

        Dim dtShortTermUndr111A As New DataTable
        dtShortTermUndr111A = das.Tables("Short-Term-Under-111A")
        Dim drShortTermUndr111A As DataRow


        ' Both recordsets use a client-side cursor so that RecordCount gives the real row count,
        ' which the checks below rely on.
        Dim rsIT As New Recordset
        rsIT.CursorLocation = adUseClient
        Dim rs As New Recordset
        rs.CursorLocation = adUseClient

        ' Single quotes in Glcode are doubled before it goes into the SQL literal, so a code such
        ' as O'Neil becomes 'O''Neil'. Only the first matching row is used.
        rsIT.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, adOpenStatic, adLockOptimistic)

        If rsIT.RecordCount > 0 Then
            rsIT.MoveFirst()
            ' Appending & "" turns a DBNull field into an empty string, and Val then returns 0 for
            ' it. When the client has no ret_cgain row, or all three totals are zero, no rows are
            ' added at all and the method only closes rsIT.
            If (Val(rsIT.Fields("fig_3400").Value & "") <> 0) Or (Val(rsIT.Fields("fig_607").Value & "") <> 0) Or (Val(rsIT.Fields("fig_657").Value & "") <> 0) Then
                '---------------------------------ScheduleCGFor23----------------------------------------------------

                drScheduleCGFor23 = dtScheduleCGFor23.NewRow
                ' Val returns a Double and reads only the leading numeric part of the text, so
                ' "1500abc" gives 1500 and text that is not a number gives 0.
                drScheduleCGFor23.Item("TotScheduleCGFor23") = Val(rsIT.Fields("fig_3400").Value & "") '3400() from table
                drScheduleCGFor23.Item("ScheduleCGFor23_Id") = Val("18") '18 violet
                ' The name of this column is built by appending "_Id" to ITRNO. It ties the
                ' schedule root to its parent, which is always id 1.
                drScheduleCGFor23.Item(ITRNO & "_Id") = Val("1") '1 green
                dtScheduleCGFor23.Rows.Add(drScheduleCGFor23)


                '---------------------------------ScheduleCGFor23----------------------------------------------------

                '------------------------For ShortTermCapGainFor23--------------------------------------------------
                drShortTermCapGainFor23 = dtShortTermCapGainFor23.NewRow
                ' NRIAssetSec48 is set on the short-term row only for years before 2013. From 2013
                ' the NRIAssetSec48Dtl child row below takes its place.
                If Val(Mid(Glyear, 1, 4)) < 2013 Then drShortTermCapGainFor23.Item("NRIAssetSec48") = Val("0")

                ' The deemed gain and the total come straight from fig_3255 and fig_3260. Nothing
                ' here checks that the total agrees with the detail rows.
                drShortTermCapGainFor23.Item("AmtDeemedCGSec54") = Val(rsIT.Fields("fig_3255").Value & "")
                drShortTermCapGainFor23.Item("TotalSTCG") = Val(rsIT.Fields("fig_3260").Value & "") '3260 

                ' For Glyear "2012-13", Mid gives "2012", which is below 2013, so the 111A and
                ' non-111A split is filled. For "2013-14" both columns are left unset.
                If Val(Mid(Glyear, 1, 4)) < 2013 Then
                    drShortTermCapGainFor23.Item("STCGSec111A") = Val(rsIT.Fields("fig_650").Value & "")
                    drShortTermCapGainFor23.Item("STCGNotSec111A") = Val(rsIT.Fields("fig_649").Value & "")
                End If

                ' Id 19 is the key that the NRIAssetSec48Dtl, OtherAsset111AApplicable and
                ' OtherAsset rows use to point back to this short-term row. Id 18 links this row
                ' to the schedule root.
                drShortTermCapGainFor23.Item("ShortTermCapGainFor23_Id") = Val("19") '19 violte
                drShortTermCapGainFor23.Item("ScheduleCGFor23_Id") = Val("18") ' 18 red
                dtShortTermCapGainFor23.Rows.Add(drShortTermCapGainFor23)

                '------------------------For ShortTermCapGainFor23--------------------------------------------------
                '--------------------------For OtherAsset111AApplicable----------------------------------------
                If Val(Mid(Glyear, 1, 4)) >= 2013 Then
                    '--------------------------For OtherAsset111AApplicable----------------------------------------
                    drNRIAssetSec48Dtl = dtNRIAssetSec48Dtl.NewRow
                    ' Both NRI amounts are written as zero, so this row serves only to link to
                    ' short-term id 19.
                    drNRIAssetSec48Dtl("NRI111AApplicable") = 0
                    drNRIAssetSec48Dtl("NRI111ANotApplicable") = 0
                    drNRIAssetSec48Dtl.Item("ShortTermCapGainFor23_Id") = Val("19") '19
                    dtNRIAssetSec48Dtl.Rows.Add(drNRIAssetSec48Dtl)

                    '------------------------for OtherAsset111AApplicable-------------------------------------------------

                    drOtherAsset111AApplicable = dtOtherAsset111AApplicable.NewRow
                    ' All four amounts start at zero so that the row is complete even when the
                    ' matching efile rows are missing.
                    drOtherAsset111AApplicable.Item("FullConsideration") = 0
                    drOtherAsset111AApplicable.Item("BalanceCG") = 0
                    drOtherAsset111AApplicable.Item("LossSec94of7Or94of8") = 0
                    drOtherAsset111AApplicable.Item("BalCG") = 0
                    ' The NCAP1 efile row supplies only the full consideration (txt1) for this
                    ' row. The recordset is closed at once so that rs can be reopened.
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", Connection2, adOpenStatic, adLockOptimistic)
                    If rs.RecordCount > 0 Then
                        drOtherAsset111AApplicable.Item("FullConsideration") = Val(rs.Fields("txt1").Value & "")
                    End If
                    rs.Close()
                    ' The NCAP2 efile row supplies the balance, the loss and BalCG from txt2, txt3
                    ' and num1. This recordset stays open, because the DeductSec48 row below still
                    ' reads from it.
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", Connection2, adOpenStatic, adLockOptimistic)
                    If rs.RecordCount > 0 Then
                        drOtherAsset111AApplicable.Item("BalanceCG") = Val(rs.Fields("txt2").Value & "")
                        drOtherAsset111AApplicable.Item("LossSec94of7Or94of8") = Val(rs.Fields("txt3").Value & "")
                        drOtherAsset111AApplicable.Item("BalCG") = Val(rs.Fields("num1").Value & "")
                    End If
                    ' This row takes id 20, the same number used for the OtherAsset row added
                    ' later. DeductSec48 rows tell the two apart by which parent id column they
                    ' fill.
                    drOtherAsset111AApplicable.Item("OtherAsset111AApplicable_ID") = Val("20")
                    drOtherAsset111AApplicable.Item("ShortTermCapGainFor23_Id") = Val("19") '19
                    dtOtherAsset111AApplicable.Rows.Add(drOtherAsset111AApplicable)

                    '------------------------------------------------------------------------------------------------------------

                    '------------------------for Deduct48-------------------------------------------------

                    drDeductSec48 = dtDeductSec48.NewRow
                    ' rs still holds the NCAP2 result at this point, so TotalDedn comes from
                    ' NCAP2's txt1, and it is zero when there is no NCAP2 row.
                    If rs.RecordCount > 0 Then
                        drDeductSec48.Item("TotalDedn") = Val(rs.Fields("txt1").Value & "")
                    Else
                        drDeductSec48.Item("TotalDedn") = 0
                    End If
                    rs.Close()


                    ' NCAP1 is queried a second time because it was closed earlier. Its txt2, txt3
                    ' and num1 give the three cost parts, each zero when there is no NCAP1 row.
                    rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", Connection2, adOpenStatic, adLockOptimistic)
                    If rs.RecordCount > 0 Then
                        drDeductSec48.Item("AquisitCost") = Val(rs.Fields("txt2").Value & "")
                        drDeductSec48.Item("ImproveCost") = Val(rs.Fields("txt3").Value & "")
                        drDeductSec48.Item("ExpOnTrans") = Val(rs.Fields("num1").Value & "")
                    Else
                        drDeductSec48.Item("AquisitCost") = 0
                        drDeductSec48.Item("ImproveCost") = 0
                        drDeductSec48.Item("ExpOnTrans") = 0
                    End If

                    rs.Close()
                    ' Of the up to four DeductSec48 rows, this one hangs under
                    ' OtherAsset111AApplicable_ID. Each of the others fills a different parent
                    ' column.
                    drDeductSec48.Item("OtherAsset111AApplicable_ID") = Val("20")
                    dtDeductSec48.Rows.Add(drDeductSec48)
                    '------------------------for Deduct48-------------------------------------------------
                End If

                '------------------------for OtherAsset-------------------------------------------------

                drOtherAsset = dtOtherAsset.NewRow
                ' The other-asset short-term figures come only from ret_cgain, for every year.
                ' This is the row that the nonzero check on fig_607 looks at.
                drOtherAsset("FullConsideration") = Val(rsIT.Fields("fig_607").Value & "")
                drOtherAsset("BalanceCG") = Val(rsIT.Fields("fig_616").Value & "")
                drOtherAsset("LossSec94of7Or94of8") = Val(rsIT.Fields("fig_947").Value & "")
                drOtherAsset("ExemptionOrDednUs54s") = Val(rsIT.Fields("fig_3250").Value & "")
                drOtherAsset("BalCG") = Val(rsIT.Fields("fig_2f").Value & "")

                drOtherAsset("OtherAsset_Id") = Val("20")
                drOtherAsset("ShortTermCapGainFor23_Id") = Val("19") '19
                dtOtherAsset.Rows.Add(drOtherAsset)

                '------------------------for OtherAsset-------------------------------------------------

                '------------------------for Deduct48-------------------------------------------------

                drDeductSec48 = dtDeductSec48.NewRow
                ' The deduction row for the short-term other asset takes its costs from fig_609 to
                ' fig_611 and its total from fig_biv. It is linked through OtherAsset_Id 20.
                drDeductSec48.Item("AquisitCost") = Val(rsIT.Fields("fig_609").Value & "")
                drDeductSec48.Item("ImproveCost") = Val(rsIT.Fields("fig_610").Value & "")
                drDeductSec48.Item("ExpOnTrans") = Val(rsIT.Fields("fig_611").Value & "")
                drDeductSec48.Item("TotalDedn") = Val(rsIT.Fields("fig_biv").Value & "") ' 2biv

                drDeductSec48.Item("OtherAsset_Id") = Val("20") ' 20  new asset
                dtDeductSec48.Rows.Add(drDeductSec48)

                '------------------------for Deduct48-------------------------------------------------

                '---------------------- For long term capital gain----------------------
                drLongTermCapGain23 = dtLongTermCapGain23.NewRow()
                ' NRIAssetSec48 is always zero on the long-term row, whatever the year.
                drLongTermCapGain23.Item("NRIAssetSec48") = Val("0") ' 1                
                drLongTermCapGain23.Item("AmtDeemedCGSec54") = Val(rsIT.Fields("fig_3385").Value & "") ' 2

                drLongTermCapGain23.Item("TotalLTCG") = Val(rsIT.Fields("fig_3390").Value & "") '3 
                If Val(Mid(Glyear, 1, 4)) < 2013 Then
                    drLongTermCapGain23.Item("TotalLTCGUS112Ex") = Val(rsIT.Fields("fig_3e").Value & "") '4
                    ' The not-exempt figure adds the deemed gain to fig_2e. For example, fig_2e of
                    ' 1000 and fig_3385 of 250 give 1250, while fig_3e is copied unchanged into
                    ' the exempt column.
                    drLongTermCapGain23.Item("TotalLTCGUS112NotEx") = Val(rsIT.Fields("fig_2e").Value & "") + Val(rsIT.Fields("fig_3385").Value & "") '5             
                End If

                ' Id 21 is the parent that both the OtherAssetNoProviso112 row (22) and the
                ' OtherAssetProviso112 row (23) point to.
                drLongTermCapGain23.Item("LongTermCapGain23_Id") = Val("21") '6.1 green
                drLongTermCapGain23.Item("ScheduleCGFor23_Id") = Val("18") '6.2 red
                dtLongTermCapGain23.Rows.Add(drLongTermCapGain23)
                '---------------------- For long term capital gain----------------------

                '---------------------------------------- OtherAssetNoProviso112-----------------------------------------------

                drOtherAssetNoProviso112 = dtOtherAssetNoProviso112.NewRow
                ' fig_657 is the third value in the nonzero check at the top. Here it becomes the
                ' full consideration for the long-term asset without the proviso.
                drOtherAssetNoProviso112.Item("FullConsideration") = Val(rsIT.Fields("fig_657").Value & "")
                drOtherAssetNoProviso112.Item("BalanceCG") = Val(rsIT.Fields("fig_666").Value & "")
                drOtherAssetNoProviso112.Item("ExemptionOrDednUs54s") = Val(rsIT.Fields("fig_2d").Value & "")
                drOtherAssetNoProviso112.Item("BalLTCGNo112") = Val(rsIT.Fields("fig_2e").Value & "")

                drOtherAssetNoProviso112.Item("OtherAssetNoProviso112_Id") = Val("22") '7.1
                drOtherAssetNoProviso112.Item("LongTermCapGain23_Id") = Val("21") '7.2 violet
                dtOtherAssetNoProviso112.Rows.Add(drOtherAssetNoProviso112)

                '------------------------------------------- OtherAssetNoProviso112--------------------------------------------

                '-------------------------------------- Deduct48------------------------------------------------
                drDeductSec48 = dtDeductSec48.NewRow

                ' The costs come from fig_659 to fig_661 and the total from fig_2biv. This is a
                ' different field from the fig_biv used for the short-term deduction row.
                drDeductSec48.Item("AquisitCost") = Val(rsIT.Fields("fig_659").Value & "")
                drDeductSec48.Item("ImproveCost") = Val(rsIT.Fields("fig_660").Value & "")
                drDeductSec48.Item("ExpOnTrans") = Val(rsIT.Fields("fig_661").Value & "")
                drDeductSec48.Item("TotalDedn") = Val(rsIT.Fields("fig_2biv").Value & "")

                drDeductSec48.Item("OtherAssetNoProviso112_Id") = Val("22") '7.1 
                dtDeductSec48.Rows.Add(drDeductSec48)


                '-------------------------------------- Deduct48------------------------------------------------


                '-------------------------------------- OtherAssetProviso112 =111A------------------------------------------
                drOtherAssetProviso112 = dtOtherAssetProviso112.NewRow

                ' fig_3e also fills TotalLTCGUS112Ex above for years before 2013, so both places
                ' show the same value.
                drOtherAssetProviso112.Item("FullConsideration") = Val(rsIT.Fields("fig_3355").Value & "") '9 i
                drOtherAssetProviso112.Item("BalanceCG") = Val(rsIT.Fields("fig_3365").Value & "") '11 bii
                drOtherAssetProviso112.Item("ExemptionOrDednUs54s") = Val(rsIT.Fields("fig_3d").Value & "") '12 biii
                drOtherAssetProviso112.Item("BalLTCG112") = Val(rsIT.Fields("fig_3e").Value & "") '13

                drOtherAssetProviso112.Item("OtherAssetProviso112_Id") = Val("23") '8.2 pink
                drOtherAssetProviso112.Item("LongTermCapGain23_Id") = Val("21") ' 7.3 voilet
                dtOtherAssetProviso112.Rows.Add(drOtherAssetProviso112)

                '-------------------------------- OtherAssetProviso112 =111A--------------------------------------------

                'Add new entry for Cost of Acquisition+Cost of Improvement+Expenditure on Transfer

                '------------------------------------------ Deduct48---------------------------------------------------
                drDeductSec48 = dtDeductSec48.NewRow

                ' This fourth DeductSec48 row is the only one linked through
                ' OtherAssetProviso112_Id 23. Its total comes from fig_3360.
                drDeductSec48.Item("AquisitCost") = Val(rsIT.Fields("fig_bi").Value & "")
                drDeductSec48.Item("ImproveCost") = Val(rsIT.Fields("fig_bii").Value & "")
                drDeductSec48.Item("ExpOnTrans") = Val(rsIT.Fields("fig_biii").Value & "") '3iii
                drDeductSec48.Item("TotalDedn") = Val(rsIT.Fields("fig_3360").Value & "") '16 
                drDeductSec48.Item("OtherAssetProviso112_Id") = Val("23") '8.2 pink
                dtDeductSec48.Rows.Add(drDeductSec48)
                '------------------------------------------ Deduct48---------------------------------------------------

                '------------------------------------------ Accrded/Receiy-----------------------------------------------

                drAccruOrRecOfCG = dtAccruOrRecOfCG.NewRow

                ' The accrual row carries only ids. Id 24 is the parent for the Long-Term,
                ' Short-Term, Long-Term-112_1_Applicable and Short-Term-Under-111A rows.
                drAccruOrRecOfCG("AccruOrRecOfCG_Id") = Val("24") '14.1        
                drAccruOrRecOfCG("ScheduleCGFor23_Id") = Val("18") '14.2 red
                dtAccruOrRecOfCG.Rows.Add(drAccruOrRecOfCG)

                '------------------------------------------ Accrded/Receiy-----------------------------------------------

                '------------------------------ Long Term -----------------------------------------------      

                If Val(Mid(Glyear, 1, 4)) >= 2010 Then

                    ' This block is skipped for years before 2010. Its id 27 must match the
                    ' Long-Term-112_1_Applicable_Id set on the DateRange row that follows.
                    drLongTerm112_1_Applicable = dtLongTerm112_1_Applicable.NewRow

                    drLongTerm112_1_Applicable.Item("Long-Term-112_1_Applicable_Id") = Val("27") ' 14.3(a) violet
                    drLongTerm112_1_Applicable.Item("AccruOrRecOfCG_Id") = Val("24") '14.1
                    dtLongTerm112_1_Applicable.Rows.Add(drLongTerm112_1_Applicable)

                    '--------------------------------------------------Date Range-----------------------------------------------------

                    drDateRange = dtDateRange.NewRow

                    ' Each period amount is clamped at zero, so a value of -500 is stored as 0 and
                    ' 1200 stays 1200. IIf evaluates both branches, so the field is read twice.
                    drDateRange("Upto15Of9") = IIf(Val(rsIT.Fields("fig_l1_1").Value & "") > 0, Val(rsIT.Fields("fig_l1_1").Value & ""), 0)
                    drDateRange("Up16Of9To15Of12") = IIf(Val(rsIT.Fields("fig_l1_2").Value & "") > 0, Val(rsIT.Fields("fig_l1_2").Value & ""), 0)
                    drDateRange("Up16Of12To15Of3") = IIf(Val(rsIT.Fields("fig_l1_3").Value & "") > 0, Val(rsIT.Fields("fig_l1_3").Value & ""), 0)
                    drDateRange("Up16Of3To31Of3") = IIf(Val(rsIT.Fields("fig_l1_4").Value & "") > 0, Val(rsIT.Fields("fig_l1_4").Value & ""), 0)

                    drDateRange("Long-Term-112_1_Applicable_Id") = Val("27")
                    dtDateRange.Rows.Add(drDateRange)

                    '-------------------------------------------------- Date Range----------------------------------------------------
                End If

                'Code end to FIll STCG by 20 % 30 %  valeu in case of ZALVERIX -3

                drLongTerm = dtLongTerm.NewRow


                ' The Long-Term row is added for every year. Id 25 links it to the DateRange row
                ' filled from fig_l1 to fig_l4.
                drLongTerm("Long-Term_Id") = Val("25") 'green
                drLongTerm("AccruOrRecOfCG_Id") = Val("24") ' red            
                dtLongTerm.Rows.Add(drLongTerm)

                '--------------------------------------------------Date Range----------------------------------------------------

                drDateRange = dtDateRange.NewRow

                ' This DateRange row holds the long-term period amounts from fig_l1 to fig_l4,
                ' with the same clamping at zero. It is linked only through Long-Term_Id.
                drDateRange("Upto15Of9") = IIf(Val(rsIT.Fields("fig_l1").Value & "") > 0, Val(rsIT.Fields("fig_l1").Value & ""), 0)
                drDateRange("Up16Of9To15Of12") = IIf(Val(rsIT.Fields("fig_l2").Value & "") > 0, Val(rsIT.Fields("fig_l2").Value & ""), 0)
                drDateRange("Up16Of12To15Of3") = IIf(Val(rsIT.Fields("fig_l3").Value & "") > 0, Val(rsIT.Fields("fig_l3").Value & ""), 0)
                drDateRange("Up16Of3To31Of3") = IIf(Val(rsIT.Fields("fig_l4").Value & "") > 0, Val(rsIT.Fields("fig_l4").Value & ""), 0)

                drDateRange("Long-Term_Id") = Val("25") ' 25 geen
                dtDateRange.Rows.Add(drDateRange)

                '-------------------------------------------------- Date range----------------------------------------------------

                '------------------------------ Long Term -----------------------------------------------  

                'Code start to FIll STCG by 20 % 30 %  valeu in case of ZALVERIX -3

                If Val(Mid(Glyear, 1, 4)) >= 2010 Then

                    ' For years from 2010, id 28 links the Short-Term-Under-111A row to its own
                    ' DateRange row built from fig_s1_1 to fig_s1_4.
                    drShortTermUndr111A = dtShortTermUndr111A.NewRow

                    drShortTermUndr111A("Short-Term-Under-111A_Id") = Val("28") '14.3(b)
                    drShortTermUndr111A("AccruOrRecOfCG_Id") = Val("24") '14.1           
                    dtShortTermUndr111A.Rows.Add(drShortTermUndr111A)

                    '--------------------------------------------------Date range-----------------------------------------------------

                    drDateRange = dtDateRange.NewRow

                    ' The 111A short-term period amounts are clamped at zero the same way as the
                    ' long-term ones.
                    drDateRange("Upto15Of9") = IIf(Val(rsIT.Fields("fig_s1_1").Value & "") > 0, Val(rsIT.Fields("fig_s1_1").Value & ""), 0)
                    drDateRange("Up16Of9To15Of12") = IIf(Val(rsIT.Fields("fig_s1_2").Value & "") > 0, Val(rsIT.Fields("fig_s1_2").Value & ""), 0)
                    drDateRange("Up16Of12To15Of3") = IIf(Val(rsIT.Fields("fig_s1_3").Value & "") > 0, Val(rsIT.Fields("fig_s1_3").Value & ""), 0)
                    drDateRange("Up16Of3To31Of3") = IIf(Val(rsIT.Fields("fig_s1_4").Value & "") > 0, Val(rsIT.Fields("fig_s1_4").Value & ""), 0)

                    drDateRange("Short-Term-Under-111A_Id") = Val("28")
                    dtDateRange.Rows.Add(drDateRange)
                End If
                'Code end to FIll STCG by 20 % 30 %  valeu in case of ZALVERIX -3

                '-------------------------------------------------- Date range----------------------------------------------------

                drShortTerm = dtShortTerm.NewRow


                ' The Short-Term row is added for every year. Id 26 must match the Short-Term_Id
                ' on the last DateRange row.
                drShortTerm("Short-Term_Id") = Val("26") 'gray
                drShortTerm("AccruOrRecOfCG_Id") = Val("24")
                dtShortTerm.Rows.Add(drShortTerm)

                '--------------------------------------------------Date Range-----------------------------------------------------

                drDateRange = dtDateRange.NewRow

                ' The general short-term periods come from fig_s1 to fig_s4. Depending on the
                ' year, this brings DateRange to two or four rows for one client.
                drDateRange("Upto15Of9") = IIf(Val(rsIT.Fields("fig_s1").Value & "") > 0, Val(rsIT.Fields("fig_s1").Value & ""), 0)
                drDateRange("Up16Of9To15Of12") = IIf(Val(rsIT.Fields("fig_s2").Value & "") > 0, Val(rsIT.Fields("fig_s2").Value & ""), 0)
                drDateRange("Up16Of12To15Of3") = IIf(Val(rsIT.Fields("fig_s3").Value & "") > 0, Val(rsIT.Fields("fig_s3").Value & ""), 0)
                drDateRange("Up16Of3To31Of3") = IIf(Val(rsIT.Fields("fig_s4").Value & "") > 0, Val(rsIT.Fields("fig_s4").Value & ""), 0)

                drDateRange("Short-Term_Id") = Val("26") 'grey
                dtDateRange.Rows.Add(drDateRange)

                '-------------------------------------------------- Date Range----------------------------------------------------
            End If
        End If

        ' rsIT is closed on every path, whether or not rows were added. rs has already been closed
        ' inside the 2013 branch when that branch ran.
        rsIT.Close()
        rsIT = Nothing


    End Sub

End Class

' Copies one client's capital-gains figures from the ret_cgain table, plus two efile rows, into a
' nested set of DataTables inside a DataSet supplied by the caller. The single method reads the
' first ret_cgain row for Glcode over the shared connection con. Only when one of four trigger
' figures is nonzero does it add rows for each schedule section. Parent and child rows are tied
' together by fixed integer Ids (18 for ScheduleCG, 19 short term, 21 long term, 24 accrual and so
' on) rather than generated keys, so a parent and its children must use the same literal. As a
' side effect it sets the shared fields TempNewCgain1 and TempNewCgain2, which stay zero whenever
' no rows are written.
Partial Public Class clsMain


    ''' <summary>
    ''' Requires das to already hold tables with the names used below and the columns they fill.
    ''' das.Tables returns Nothing for an unknown name, so a missing table makes the first NewRow on
    ''' it throw. Rows are appended, not replaced, so calling this twice on the same DataSet repeats
    ''' every row with the same Ids.
    ''' </summary>
    Public Sub ScheduleCGDetails_2013(ByRef das As DataSet)
        Dim drowCG, drowSTCG, drowShortCapGainSlump, drowOtherAsset, drowNRIAssetSec48 As DataRow
        Dim drowOtherAsset111AApplicable, drowDeductSec48, drowLongTermCapGain, drowOtherAssetNoProviso112 As DataRow
        Dim drowOtherAssetProviso112, drowAccru, drowLongTerm, drowDateRange, drowShortTerm As DataRow
        Dim drowLongTerm112_1_Applicable, drowShortTerm111A As DataRow
        Dim tblCG, tblSTCG, tblShortCapGainSlump, tblOtherAsset, tblNRIAssetSec48 As DataTable
        Dim tblOtherAsset111AApplicable, tblDeductSec48, tblLongTermCapGain, tblOtherAssetNoProviso112 As DataTable
        Dim tblOtherAssetProviso112, tblAccru, tblLongTerm, tblDateRange, tblShortTerm As DataTable
        Dim tblLongTerm112_1_Applicable, tblShortTerm111A As DataTable
        Dim RsTemp As ADODB.Recordset
        Dim RsTempefile As ADODB.Recordset
        ' Reset first so that callers reading these after a client with no ret_cgain row, or with
        ' all four trigger figures zero, see 0 rather than the previous client's totals.
        TempNewCgain1 = 0
        TempNewCgain2 = 0

        tblCG = New DataTable

        ' Each variable ends up referring to the table held in das, so every row added below lands
        ' in the caller's DataSet.
        tblCG = das.Tables("ScheduleCG")
        tblSTCG = New DataTable
        tblSTCG = das.Tables("ShortTermCapGain")
        tblShortCapGainSlump = New DataTable
        tblShortCapGainSlump = das.Tables("CapGainSlumpSale")
        tblOtherAsset = New DataTable
        tblOtherAsset = das.Tables("OtherAsset")
        tblNRIAssetSec48 = New DataTable
        tblNRIAssetSec48 = das.Tables("NRIAssetSec48Dtl")
        tblOtherAsset111AApplicable = New DataTable
        tblOtherAsset111AApplicable = das.Tables("OtherAsset111AApplicable")
        tblDeductSec48 = New DataTable
        tblDeductSec48 = das.Tables("DeductSec48")
        tblLongTermCapGain = New DataTable
        tblLongTermCapGain = das.Tables("LongTermCapGain")
        tblOtherAssetNoProviso112 = New DataTable
        tblOtherAssetNoProviso112 = das.Tables("OtherAssetNoProviso112")
        tblOtherAssetProviso112 = New DataTable
        tblOtherAssetProviso112 = das.Tables("OtherAssetProviso112")
        tblAccru = New DataTable
        tblAccru = das.Tables("AccruOrRecOfCG")
        tblLongTerm = New DataTable
        tblLongTerm = das.Tables("Long-Term")
        tblDateRange = New DataTable
        tblDateRange = das.Tables("DateRange")
        tblShortTerm = New DataTable
        tblShortTerm = das.Tables("Short-Term")
        tblLongTerm112_1_Applicable = New DataTable
        tblLongTerm112_1_Applicable = das.Tables("Long-Term-112_1_Applicable")
        tblShortTerm111A = New DataTable
        tblShortTerm111A = das.Tables("Short-Term-Under-111A")

        RsTemp = New ADODB.Recordset
        ' Client-side cursors give a real RecordCount, which every RecordCount > 0 test in this
        ' method relies on.
        RsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsTempefile = New ADODB.Recordset
        RsTempefile.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in the code are doubled so the value stays inside the SQL string literal,
        ' and trimming makes " A1" and "A1" select the same row. Only the first matching row is
        ' ever read.
        RsTemp.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsTemp.RecordCount > 0 Then
            RsTemp.MoveFirst()
            ' Val(field & "") is the null-safe read used throughout: DBNull & "" gives "", and
            ' Val("") is 0, so empty or non-numeric fields count as 0. The four tested fields feed
            ' IncChargeableHeadCapGain, the short-term OtherAsset FullConsideration, the long-term
            ' slump-sale FullConsideration and the OtherAssetNoProviso112 FullConsideration below.
            If Val(RsTemp.Fields("fig_3400").Value & "") <> 0 Or Val(RsTemp.Fields("fig_607").Value & "") <> 0 Or Val(RsTemp.Fields("fig_l_s1").Value & "") <> 0 Or Val(RsTemp.Fields("fig_657").Value & "") <> 0 Then
                'CG
                drowCG = tblCG.NewRow
                ' Key 18 is reused as ScheduleCG_Id by the ShortTermCapGain, LongTermCapGain and
                ' AccruOrRecOfCG rows, and ZALVERIX6_Id 1 links this row to its own parent.
                drowCG("ScheduleCG_Id") = Val("18") 'INTEGER
                ' Val reads the first four characters of GlYear as a year. If GlYear starts with
                ' 2013 the figure is written, but if it starts with 2011 the column is left unset
                ' (DBNull).
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 Then
                    drowCG("IncChargeableHeadCapGain") = Val(RsTemp.Fields("fig_3400").Value & "") 'Integer
                End If
                drowCG("ZALVERIX6_Id") = Val("1") 'INTEGER
                tblCG.Rows.Add(drowCG)

                'SHORT TERM
                drowSTCG = tblSTCG.NewRow
                ' Key 19 below is the parent for the NRIAssetSec48, OtherAsset111AApplicable,
                ' short-term CapGainSlumpSale and OtherAsset rows.
                drowSTCG("DeemedSTCGDeprAsset") = Val(RsTemp.Fields("fig_643").Value & "") 'INTEGER
                drowSTCG("AmtDeemedCGSec54") = Val(RsTemp.Fields("fig_3255").Value & "") 'INTEGER
                drowSTCG("TotalSTCG") = Val(RsTemp.Fields("fig_3260").Value & "") 'INTEGER
                drowSTCG("ShortTermCapGain_Id") = Val("19") 'INTEGER
                drowSTCG("ScheduleCG_Id") = Val("18") 'INTEGER
                tblSTCG.Rows.Add(drowSTCG)


                drowNRIAssetSec48 = tblNRIAssetSec48.NewRow
                ' Both values are always written as zeros, since no database field feeds this row.
                drowNRIAssetSec48("NRI111AApplicable") = 0
                drowNRIAssetSec48("NRI111ANotApplicable") = 0
                drowNRIAssetSec48("ShortTermCapGain_Id") = Val("19")
                tblNRIAssetSec48.Rows.Add(drowNRIAssetSec48)

                'OtherAsset111AApplicable_ID
                drowOtherAsset111AApplicable = tblOtherAsset111AApplicable.NewRow
                drowOtherAsset111AApplicable("FullConsideration") = 0
                drowOtherAsset111AApplicable("BalanceCG") = 0
                drowOtherAsset111AApplicable("LossSec94of7Or94of8") = 0
                drowOtherAsset111AApplicable("BalCG") = 0
                ' The NCAP1 efile row supplies FullConsideration here. After the recordset is
                ' reopened further down, it also supplies the three cost fields of the first
                ' DeductSec48 row. If no NCAP1 row exists, the zero defaults set just above
                ' remain.
                RsTempefile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsTempefile.RecordCount > 0 Then
                    drowOtherAsset111AApplicable("FullConsideration") = Val(RsTempefile.Fields("txt1").Value & "") 'Integer
                End If
                RsTempefile.Close()
                ' This NCAP2 recordset stays open past the If block because the DeductSec48 row
                ' below reads its txt1 as TotalDedn. Moving the Close up would make that read fail
                ' or fall back to 0.
                RsTempefile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsTempefile.RecordCount > 0 Then
                    drowOtherAsset111AApplicable("BalanceCG") = Val(RsTempefile.Fields("txt2").Value & "") 'Integer
                    drowOtherAsset111AApplicable("LossSec94of7Or94of8") = Val(RsTempefile.Fields("txt3").Value & "") 'Integer
                    drowOtherAsset111AApplicable("BalCG") = Val(RsTempefile.Fields("num1").Value & "") 'Integer
                End If
                ' Id 20 is also used as OtherAsset_Id below. Their DeductSec48 children are told
                ' apart only by which Id column they fill.
                drowOtherAsset111AApplicable("OtherAsset111AApplicable_ID") = Val("20") 'INTEGER
                drowOtherAsset111AApplicable("ShortTermCapGain_Id") = Val("19") 'INTEGER
                tblOtherAsset111AApplicable.Rows.Add(drowOtherAsset111AApplicable)

                'DEDUCT
                drowDeductSec48 = tblDeductSec48.NewRow
                ' This is still the NCAP2 recordset, so TotalDedn comes from NCAP2.txt1 while the
                ' other three deduction fields come from NCAP1.
                If RsTempefile.RecordCount > 0 Then
                    drowDeductSec48("TotalDedn") = Val(RsTempefile.Fields("txt1").Value & "") 'Integer
                Else
                    drowDeductSec48("TotalDedn") = 0
                End If
                RsTempefile.Close()

                ' NCAP1 is queried a second time because the recordset was switched to NCAP2 in
                ' between.
                RsTempefile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RsTempefile.RecordCount > 0 Then
                    drowDeductSec48("AquisitCost") = Val(RsTempefile.Fields("txt2").Value & "") 'Integer
                    drowDeductSec48("ImproveCost") = Val(RsTempefile.Fields("txt3").Value & "") 'Integer
                    drowDeductSec48("ExpOnTrans") = Val(RsTempefile.Fields("num1").Value & "") 'Integer
                Else
                    drowDeductSec48("AquisitCost") = 0
                    drowDeductSec48("ImproveCost") = 0
                    drowDeductSec48("ExpOnTrans") = 0
                End If
                RsTempefile.Close()
                ' DeductSec48 gets four rows in total. Each fills only one of
                ' OtherAsset111AApplicable_ID, OtherAsset_Id, OtherAssetNoProviso112_Id and
                ' OtherAssetProviso112_Id, leaving the other three unset.
                drowDeductSec48("OtherAsset111AApplicable_ID") = Val("20") 'INTEGER
                tblDeductSec48.Rows.Add(drowDeductSec48)

                'SHORTCAPITALGAINSLUMPSALE
                drowShortCapGainSlump = tblShortCapGainSlump.NewRow
                ' CapGainSlumpSale receives two rows: this one under ShortTermCapGain_Id 19 from
                ' the fig_s_s fields, and a later one under LongTermCapGain_Id 21 from the fig_l_s
                ' fields.
                drowShortCapGainSlump("FullConsideration") = Val(RsTemp.Fields("fig_s_s1").Value & "") 'INT
                drowShortCapGainSlump("NetWorthOfUTDivn") = Val(RsTemp.Fields("fig_s_s2").Value & "") 'INT
                drowShortCapGainSlump("CGSlumpSale") = Val(RsTemp.Fields("fig_s_s3").Value & "") 'INT
                drowShortCapGainSlump("DednUs54s") = Val(RsTemp.Fields("fig_s_s4").Value & "") 'INT
                drowShortCapGainSlump("NetCGSlumpSale") = Val(RsTemp.Fields("fig_s_s5").Value & "") 'INT
                drowShortCapGainSlump("ShortTermCapGain_Id") = Val("19") 'INTEGER
                tblShortCapGainSlump.Rows.Add(drowShortCapGainSlump)

                'OTHER ASSET
                drowOtherAsset = tblOtherAsset.NewRow
                ' fig_607 here is one of the four trigger fields tested at the top.
                drowOtherAsset("FullConsideration") = Val(RsTemp.Fields("fig_607").Value & "") 'Integer
                drowOtherAsset("BalanceCG") = Val(RsTemp.Fields("fig_616").Value & "") 'Integer
                drowOtherAsset("LossSec94of7Or94of8") = Val(RsTemp.Fields("fig_947").Value & "") 'Integer
                drowOtherAsset("ExemptionOrDednUs54s") = Val(RsTemp.Fields("fig_3250").Value & "") 'Integer
                drowOtherAsset("BalSCG") = Val(RsTemp.Fields("fig_2f").Value & "") 'Integer
                drowOtherAsset("OtherAsset_Id") = Val("20") 'INTEGER
                drowOtherAsset("ShortTermCapGain_Id") = Val("19") 'INTEGER
                tblOtherAsset.Rows.Add(drowOtherAsset)

                'DEDUCT
                drowDeductSec48 = tblDeductSec48.NewRow
                drowDeductSec48("AquisitCost") = Val(RsTemp.Fields("fig_609").Value & "") 'Integer
                drowDeductSec48("ImproveCost") = Val(RsTemp.Fields("fig_610").Value & "") 'Integer
                drowDeductSec48("ExpOnTrans") = Val(RsTemp.Fields("fig_611").Value & "") 'Integer
                ' Unlike the NCAP-based deduction row, all four deduction figures here come from
                ' ret_cgain.
                drowDeductSec48("TotalDedn") = Val(RsTemp.Fields("fig_biv").Value & "") 'Integer
                drowDeductSec48("OtherAsset_Id") = Val("20") 'INTEGER
                tblDeductSec48.Rows.Add(drowDeductSec48)

                'LONGTERMCAPITALGAIN
                drowLongTermCapGain = tblLongTermCapGain.NewRow
                ' NRIAssetSec48 is always zero in the long-term row, as the NRI detail row is for
                ' short term.
                drowLongTermCapGain("NRIAssetSec48") = Val("0") 'INTEGER
                drowLongTermCapGain("AmtDeemedCGSec54") = Val(RsTemp.Fields("fig_3385").Value & "") 'INTEGER
                drowLongTermCapGain("TotalLTCG") = Val(RsTemp.Fields("fig_3390").Value & "") 'INTEGER
                ' Key 21 is the parent for the long-term slump-sale row and for the
                ' OtherAssetNoProviso112 and OtherAssetProviso112 rows.
                drowLongTermCapGain("LongTermCapGain_Id") = Val("21") 'INTEGER
                drowLongTermCapGain("ScheduleCG_Id") = Val("18") 'INTEGER
                tblLongTermCapGain.Rows.Add(drowLongTermCapGain)

                'SHORTCAPITALGAINSLUMPSALE
                drowShortCapGainSlump = tblShortCapGainSlump.NewRow
                ' fig_l_s1 is a trigger field, and fig_l_s5 below also feeds TempNewCgain1 at the
                ' end.
                drowShortCapGainSlump("FullConsideration") = Val(RsTemp.Fields("fig_l_s1").Value & "") 'INT
                drowShortCapGainSlump("NetWorthOfUTDivn") = Val(RsTemp.Fields("fig_l_s2").Value & "") 'INT
                drowShortCapGainSlump("CGSlumpSale") = Val(RsTemp.Fields("fig_l_s3").Value & "") 'INT
                drowShortCapGainSlump("DednUs54s") = Val(RsTemp.Fields("fig_l_s4").Value & "") 'INT
                drowShortCapGainSlump("NetCGSlumpSale") = Val(RsTemp.Fields("fig_l_s5").Value & "") 'INT
                drowShortCapGainSlump("LongTermCapGain_Id") = Val("21") 'INTEGER
                tblShortCapGainSlump.Rows.Add(drowShortCapGainSlump)

                'OTHERASSETNOPROVISO112
                drowOtherAssetNoProviso112 = tblOtherAssetNoProviso112.NewRow
                drowOtherAssetNoProviso112("FullConsideration") = Val(RsTemp.Fields("fig_657").Value & "") 'INTEGER
                drowOtherAssetNoProviso112("BalanceCG") = Val(RsTemp.Fields("fig_666").Value & "") 'INTEGER
                drowOtherAssetNoProviso112("ExemptionOrDednUs54s") = Val(RsTemp.Fields("fig_2d").Value & "") 'INTEGER
                ' fig_2e is read again as one of the three terms of TempNewCgain1.
                drowOtherAssetNoProviso112("BalLTCGNo112") = Val(RsTemp.Fields("fig_2e").Value & "") 'INTEGER
                drowOtherAssetNoProviso112("OtherAssetNoProviso112_Id") = Val("22") 'INTEGER
                drowOtherAssetNoProviso112("LongTermCapGain_Id") = Val("21") 'INTEGER
                tblOtherAssetNoProviso112.Rows.Add(drowOtherAssetNoProviso112)

                'DEDUCT
                drowDeductSec48 = tblDeductSec48.NewRow
                drowDeductSec48("AquisitCost") = Val(RsTemp.Fields("fig_659").Value & "") 'Integer
                drowDeductSec48("ImproveCost") = Val(RsTemp.Fields("fig_660").Value & "") 'Integer
                drowDeductSec48("ExpOnTrans") = Val(RsTemp.Fields("fig_661").Value & "") 'Integer
                drowDeductSec48("TotalDedn") = Val(RsTemp.Fields("fig_2biv").Value & "") 'Integer
                drowDeductSec48("OtherAssetNoProviso112_Id") = Val("22") 'INTEGER
                tblDeductSec48.Rows.Add(drowDeductSec48)

                'OTHERASSETPROVISO112
                drowOtherAssetProviso112 = tblOtherAssetProviso112.NewRow
                drowOtherAssetProviso112("FullConsideration") = Val(RsTemp.Fields("fig_3355").Value & "") 'INTEGER
                drowOtherAssetProviso112("BalanceCG") = Val(RsTemp.Fields("fig_3365").Value & "") 'INTEGER
                drowOtherAssetProviso112("ExemptionOrDednUs54s") = Val(RsTemp.Fields("fig_3d").Value & "") 'INTEGER
                ' fig_3e is also the sole source of TempNewCgain2.
                drowOtherAssetProviso112("BalLTCG112") = Val(RsTemp.Fields("fig_3e").Value & "") 'INTEGER
                drowOtherAssetProviso112("OtherAssetProviso112_Id") = Val("23") 'INTEGER
                drowOtherAssetProviso112("LongTermCapGain_Id") = Val("21") 'INTEGER
                tblOtherAssetProviso112.Rows.Add(drowOtherAssetProviso112)

                'DEDUCT
                drowDeductSec48 = tblDeductSec48.NewRow
                drowDeductSec48("AquisitCost") = Val(RsTemp.Fields("fig_bi").Value & "") 'Integer
                drowDeductSec48("ImproveCost") = Val(RsTemp.Fields("fig_bii").Value & "") 'Integer
                drowDeductSec48("ExpOnTrans") = Val(RsTemp.Fields("fig_biii").Value & "") 'Integer
                drowDeductSec48("TotalDedn") = Val(RsTemp.Fields("fig_3360").Value & "") 'Integer
                drowDeductSec48("OtherAssetProviso112_Id") = Val("23") 'INTEGER
                tblDeductSec48.Rows.Add(drowDeductSec48)

                'ACCRUORRECOFCG
                drowAccru = tblAccru.NewRow
                ' The accrual row carries only keys. Its amounts are held in DateRange rows under
                ' its Long-Term (25) and Short-Term (26) children and, from 2010, its 112_1 (27)
                ' and 111A (28) children.
                drowAccru("AccruOrRecOfCG_Id") = Val("24") 'INTEGER
                drowAccru("ScheduleCG_Id") = Val("18") 'INTEGER
                tblAccru.Rows.Add(drowAccru)

                ' For a year before 2010, neither the Long-Term-112_1_Applicable row nor its
                ' DateRange row is written, so DateRange then gets two rows instead of four.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2010 Then
                    'LONGTERM112_1_APPLICABLE
                    drowLongTerm112_1_Applicable = tblLongTerm112_1_Applicable.NewRow
                    drowLongTerm112_1_Applicable("Long-Term-112_1_Applicable_Id") = Val("27") 'INT
                    drowLongTerm112_1_Applicable("AccruOrRecOfCG_Id") = Val("24") 'INT
                    tblLongTerm112_1_Applicable.Rows.Add(drowLongTerm112_1_Applicable)

                    'DATERANGE
                    drowDateRange = tblDateRange.NewRow
                    ' Each period amount is clamped at zero: a figure of -500 or a blank field is
                    ' written as 0, while 1200 passes through unchanged. IIf evaluates both arms,
                    ' so the field is parsed twice.
                    drowDateRange("Upto15Of6") = IIf(Val(RsTemp.Fields("fig_l1_5").Value & "") > 0, Val(RsTemp.Fields("fig_l1_5").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of6To15Of9") = IIf(Val(RsTemp.Fields("fig_l1_1").Value & "") > 0, Val(RsTemp.Fields("fig_l1_1").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of9To15Of12") = IIf(Val(RsTemp.Fields("fig_l1_2").Value & "") > 0, Val(RsTemp.Fields("fig_l1_2").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of12To15Of3") = IIf(Val(RsTemp.Fields("fig_l1_3").Value & "") > 0, Val(RsTemp.Fields("fig_l1_3").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of3To31Of3") = IIf(Val(RsTemp.Fields("fig_l1_4").Value & "") > 0, Val(RsTemp.Fields("fig_l1_4").Value & ""), 0) 'INTEGER
                    drowDateRange("Long-Term-112_1_Applicable_Id") = Val("27") 'INTEGER
                    tblDateRange.Rows.Add(drowDateRange)
                End If

                'LONGTERM
                drowLongTerm = tblLongTerm.NewRow
                drowLongTerm("Long-Term_Id") = Val("25") 'INTEGER
                drowLongTerm("AccruOrRecOfCG_Id") = Val("24") 'INTEGER
                tblLongTerm.Rows.Add(drowLongTerm)

                'DATERANGE
                drowDateRange = tblDateRange.NewRow
                ' This row takes its first bucket from fig_l1_c and the rest from fig_l1 to
                ' fig_l4. The 112_1 row above uses the separate fig_l1_1 to fig_l1_5 fields.
                drowDateRange("Upto15Of6") = IIf(Val(RsTemp.Fields("fig_l1_c").Value & "") > 0, Val(RsTemp.Fields("fig_l1_c").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of6To15Of9") = IIf(Val(RsTemp.Fields("fig_l1").Value & "") > 0, Val(RsTemp.Fields("fig_l1").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of9To15Of12") = IIf(Val(RsTemp.Fields("fig_l2").Value & "") > 0, Val(RsTemp.Fields("fig_l2").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of12To15Of3") = IIf(Val(RsTemp.Fields("fig_l3").Value & "") > 0, Val(RsTemp.Fields("fig_l3").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of3To31Of3") = IIf(Val(RsTemp.Fields("fig_l4").Value & "") > 0, Val(RsTemp.Fields("fig_l4").Value & ""), 0) 'INTEGER
                drowDateRange("Long-Term_Id") = Val("25") 'INTEGER
                tblDateRange.Rows.Add(drowDateRange)

                ' This uses the same year test as the 112_1 block, so the 111A row and its
                ' DateRange appear only for 2010 onward.
                If Val(Mid(mdMain.GlYear, 1, 4)) >= 2010 Then
                    'SHORTTERM111A
                    drowShortTerm111A = tblShortTerm111A.NewRow
                    drowShortTerm111A("Short-Term-Under-111A_Id") = Val("28") 'INT
                    drowShortTerm111A("AccruOrRecOfCG_Id") = Val("24") 'INT
                    tblShortTerm111A.Rows.Add(drowShortTerm111A)

                    'DATERANGE
                    drowDateRange = tblDateRange.NewRow
                    ' As with the 112_1 row, the first bucket comes from the _5 field and the
                    ' later buckets come from _1 to _4.
                    drowDateRange("Upto15Of6") = IIf(Val(RsTemp.Fields("fig_s1_5").Value & "") > 0, Val(RsTemp.Fields("fig_s1_5").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of6To15Of9") = IIf(Val(RsTemp.Fields("fig_s1_1").Value & "") > 0, Val(RsTemp.Fields("fig_s1_1").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of9To15Of12") = IIf(Val(RsTemp.Fields("fig_s1_2").Value & "") > 0, Val(RsTemp.Fields("fig_s1_2").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of12To15Of3") = IIf(Val(RsTemp.Fields("fig_s1_3").Value & "") > 0, Val(RsTemp.Fields("fig_s1_3").Value & ""), 0) 'INTEGER
                    drowDateRange("Up16Of3To31Of3") = IIf(Val(RsTemp.Fields("fig_s1_4").Value & "") > 0, Val(RsTemp.Fields("fig_s1_4").Value & ""), 0) 'INTEGER
                    drowDateRange("Short-Term-Under-111A_Id") = Val("28") 'INTEGER
                    tblDateRange.Rows.Add(drowDateRange)
                End If

                'SHORTTERM
                drowShortTerm = tblShortTerm.NewRow
                drowShortTerm("Short-Term_Id") = Val("26") 'INT
                drowShortTerm("AccruOrRecOfCG_Id") = Val("24") 'INT
                tblShortTerm.Rows.Add(drowShortTerm)

                'DATERANGE
                drowDateRange = tblDateRange.NewRow
                ' The plain short-term row is written for every year, taking its first bucket from
                ' fig_s1_c.
                drowDateRange("Upto15Of6") = IIf(Val(RsTemp.Fields("fig_s1_c").Value & "") > 0, Val(RsTemp.Fields("fig_s1_c").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of6To15Of9") = IIf(Val(RsTemp.Fields("fig_s1").Value & "") > 0, Val(RsTemp.Fields("fig_s1").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of9To15Of12") = IIf(Val(RsTemp.Fields("fig_s2").Value & "") > 0, Val(RsTemp.Fields("fig_s2").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of12To15Of3") = IIf(Val(RsTemp.Fields("fig_s3").Value & "") > 0, Val(RsTemp.Fields("fig_s3").Value & ""), 0) 'INTEGER
                drowDateRange("Up16Of3To31Of3") = IIf(Val(RsTemp.Fields("fig_s4").Value & "") > 0, Val(RsTemp.Fields("fig_s4").Value & ""), 0) 'INTEGER
                drowDateRange("Short-Term_Id") = Val("26") 'INTEGER
                tblDateRange.Rows.Add(drowDateRange)

                'New Cgain1 and New Cgain2
                TempNewCgain1 = Val(Format(Val(RsTemp.Fields("fig_l_s5").Value & "") + Val(RsTemp.Fields("fig_2e").Value & "") + Val(RsTemp.Fields("fig_3385").Value & ""), "###0"))
                ' The same round-trip through "###0" rounds fig_3e alone, so 45.2 becomes 45.
                TempNewCgain2 = Val(Format(Val(RsTemp.Fields("fig_3e").Value & ""), "###0"))
            End If
        End If
        ' RsTemp is closed on both paths, including when the trigger figures are all zero.
        ' RsTempefile is only opened and closed inside the branch.
        RsTemp.Close()
        RsTemp = Nothing
    End Sub

End Class

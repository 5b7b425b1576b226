' Copies one client's capital-gains figures from the ret_cgain table, plus two efile rows, into
' the Schedule CG tables of a DataSet. The rows form a parent-child tree tied together by fixed Id
' values. ScheduleCGDetails_2013 takes the client code and year from the class fields Glcode and
' GlYear and queries through the shared connection con. It also writes two rounded long-term
' totals into TempNewCgain1 and TempNewCgain2. Every database field is read through Val(field &
' ""), so a null, blank or non-numeric value becomes 0.
Imports System.Data
Imports System.Math
Imports Microsoft.VisualBasic
Imports ADODB

Partial Public Class clsMain
    ''' <summary>
    ''' The DataSet is changed in place and rows are only appended, so calling this twice on the
    ''' same DataSet adds a second full set of rows carrying the same Id values.
    ''' </summary>
    Sub ScheduleCGDetails_2013(ByRef das As DataSet)
        ' Both totals are reset first, so a client with no qualifying record leaves them at 0
        ' rather than holding a value from an earlier call.
        TempNewCgain1 = 0
        TempNewCgain2 = 0
        Dim dtSCG As New DataTable
        ' Each variable is replaced by the DataSet's own table, so every row added below goes
        ' straight into das, and each named table must exist once rows are written.
        dtSCG = das.Tables("ScheduleCG")
        Dim datRowSCG As DataRow
        'section schduleCG (2013-14)
        Dim dt32_33l As New DataTable
        dt32_33l = das.Tables("ShortTermCapGain")
        Dim rwdt32_33l As DataRow
        Dim dt5a As New DataTable
        dt5a = das.Tables("CapGainSlumpSale")
        Dim dr5a As DataRow
        Dim dt6_3 As New DataTable
        dt6_3 = das.Tables("OtherAsset")
        Dim dr6_3 As DataRow
        Dim dt6_4 As New DataTable
        dt6_4 = das.Tables("NRIAssetSec48Dtl")
        Dim dr6_4 As DataRow
        Dim dt6_5 As New DataTable
        dt6_5 = das.Tables("OtherAsset111AApplicable")
        Dim dr6_5 As DataRow
        Dim dt8 As New DataTable
        dt8 = das.Tables("DeductSec48")
        Dim dr8 As DataRow
        Dim dt33_44 As New DataTable
        dt33_44 = das.Tables("LongTermCapGain")
        Dim dr33_44 As DataRow
        Dim dt7 As New DataTable
        dt7 = das.Tables("OtherAssetNoProviso112")
        Dim dr7 As DataRow
        Dim dt8a As New DataTable
        dt8a = das.Tables("OtherAssetProviso112")
        Dim dr8a As DataRow
        Dim dt45_47 As New DataTable
        dt45_47 = das.Tables("AccruOrRecOfCG")
        Dim dr45_47 As DataRow
        Dim dt34I As New DataTable
        dt34I = das.Tables("Long-Term")
        Dim dr34I As DataRow
        Dim dt45_46 As New DataTable
        dt45_46 = das.Tables("DateRange")
        Dim dr45_46 As DataRow
        Dim dt34A As New DataTable
        dt34A = das.Tables("Short-Term")
        Dim dr34A As DataRow
        Dim dt34II As New DataTable
        dt34II = das.Tables("Long-Term-112_1_Applicable")
        Dim dr34II As DataRow
        Dim dt34AA As New DataTable
        dt34AA = das.Tables("Short-Term-Under-111A")
        Dim dr34AA As DataRow
        Dim dtrec As ADODB.Recordset
        Dim dtrec1 As ADODB.Recordset
        dtrec = New ADODB.Recordset
        dtrec.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        dtrec1 = New ADODB.Recordset
        dtrec1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes are doubled so that a code containing an apostrophe stays inside the SQL
        ' string literal. The same escaped value is reused for every query below.
        Dim sqlCode As String = Replace(Trim(Glcode), "'", "''")
        ' Only the first matching row is read. It is opened as a static cursor with
        ' optimistic locking.
        dtrec.Open("select * from ret_cgain where code = '" & sqlCode & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' RecordCount can be trusted here because the cursor is client-side. When no record is
        ' found, the method adds nothing and closes the recordset.
        If dtrec.RecordCount > 0 Then
            dtrec.MoveFirst()
            ' Rows are written only when at least one of four figures is non-zero. These are the
            ' ones later copied into IncChargeableHeadCapGain, the short-term other-asset
            ' consideration, the long-term slump-sale consideration and the long-term no-proviso
            ' consideration. When all four are zero, nothing is added even if other fields hold
            ' values.
            If (Val(dtrec.Fields("fig_3400").Value & "") <> 0) Or (Val(dtrec.Fields("fig_607").Value & "") <> 0) Or (Val(dtrec.Fields("fig_l_s1").Value & "") <> 0) Or (Val(dtrec.Fields("fig_657").Value & "") <> 0) Then
                ' section Schdule-CG
                datRowSCG = dtSCG.NewRow
                ' Id values are fixed numbers, not generated keys: 18 ScheduleCG, 19 short-term,
                ' 20 the short-term asset rows, 21 long-term, 22 and 23 the two long-term asset
                ' rows, 24 the accrual parent and 25 to 28 its children. A child points at its
                ' parent by repeating that number.
                datRowSCG.Item("ScheduleCG_Id") = Val("18")
                ' For GlYear "2013-14", Mid takes "2013", which is 2012 or later, so the head
                ' total is filled. For an earlier year, the column is left unset.
                If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                    datRowSCG.Item("IncChargeableHeadCapGain") = Val(dtrec.Fields("fig_3400").Value & "")
                End If
                datRowSCG.Item("ZALVERIX5_Id") = Val("1")
                dtSCG.Rows.Add(datRowSCG)
                '32 to33 
                rwdt32_33l = dt32_33l.NewRow
                ' These three short-term summary figures come straight from ret_cgain, under
                ' parent 18.
                rwdt32_33l.Item("DeemedSTCGDeprAsset") = Val(dtrec.Fields("fig_643").Value & "")
                rwdt32_33l.Item("AmtDeemedCGSec54") = Val(dtrec.Fields("fig_3255").Value & "")
                rwdt32_33l.Item("TotalSTCG") = Val(dtrec.Fields("fig_3260").Value & "")
                rwdt32_33l.Item("ShortTermCapGain_Id") = Val("19")
                rwdt32_33l.Item("ScheduleCG_Id") = Val("18")
                dt32_33l.Rows.Add(rwdt32_33l)

                'section 6_4

                dr6_4 = dt6_4.NewRow
                ' The NRI row is always written with zeros; no database field feeds it.
                dr6_4.Item("NRI111AApplicable") = 0
                dr6_4.Item("NRI111ANotApplicable") = 0
                dr6_4.Item("ShortTermCapGain_Id") = Val("19")
                dt6_4.Rows.Add(dr6_4)
                'section 6_5
                dr6_5 = dt6_5.NewRow
                dr6_5.Item("FullConsideration") = 0
                dr6_5.Item("BalanceCG") = 0
                dr6_5.Item("LossSec94of7Or94of8") = 0
                dr6_5.Item("BalCG") = 0
                ' dtrec1 is reused for each efile lookup and must be closed before it is opened
                ' again. The NCAP1 row supplies the consideration and the NCAP2 row the other
                ' three figures, and each stays 0 when its row is absent.
                dtrec1.Open("select * from efile where code = '" & sqlCode & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If dtrec1.RecordCount > 0 Then
                    dr6_5.Item("FullConsideration") = Val(dtrec1.Fields("txt1").Value & "")
                End If
                dtrec1.Close()
                dtrec1.Open("select * from efile where code = '" & sqlCode & "' and type = 'NCAP2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If dtrec1.RecordCount > 0 Then
                    dr6_5.Item("BalanceCG") = Val(dtrec1.Fields("txt2").Value & "")

                    dr6_5.Item("LossSec94of7Or94of8") = Val(dtrec1.Fields("txt3").Value & "")
                    dr6_5.Item("BalCG") = Val(dtrec1.Fields("num1").Value & "")

                End If
                dr6_5.Item("OtherAsset111AApplicable_ID") = Val("20")
                dr6_5.Item("ShortTermCapGain_Id") = Val("19")
                dt6_5.Rows.Add(dr6_5)
                'section 8 Dedution 48
                dr8 = dt8.NewRow
                ' dtrec1 still holds the NCAP2 query here, so TotalDedn comes from that row's txt1
                ' and is 0 when no NCAP2 row exists.
                If dtrec1.RecordCount > 0 Then
                    dr8.Item("TotalDedn") = Val(dtrec1.Fields("txt1").Value & "")
                Else
                    dr8.Item("TotalDedn") = 0
                End If
                dtrec1.Close()
                ' NCAP1 is queried a second time for the three cost fields, which sit in txt2,
                ' txt3 and num1 of that row.
                dtrec1.Open("select * from efile where code = '" & sqlCode & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If dtrec1.RecordCount > 0 Then
                    dr8.Item("AquisitCost") = Val(dtrec1.Fields("txt2").Value & "")

                    dr8.Item("ImproveCost") = Val(dtrec1.Fields("txt3").Value & "")
                    dr8.Item("ExpOnTrans") = Val(dtrec1.Fields("num1").Value & "")

                Else
                    dr8.Item("AquisitCost") = 0
                    dr8.Item("ImproveCost") = 0
                    dr8.Item("ExpOnTrans") = 0
                End If
                dtrec1.Close()
                ' DeductSec48 receives four rows in all, and each marks its parent through a
                ' different Id column. This one uses OtherAsset111AApplicable_ID; later ones use
                ' OtherAsset_Id, OtherAssetNoProviso112_Id and OtherAssetProviso112_Id.
                dr8.Item("OtherAsset111AApplicable_ID") = Val("20")
                dt8.Rows.Add(dr8)
                'section 5a
                dr5a = dt5a.NewRow
                ' CapGainSlumpSale is filled twice. This row comes from the fig_s_s fields under
                ' short-term parent 19, and a later one from the fig_l_s fields under long-term
                ' parent 21.
                dr5a.Item("FullConsideration") = Val(dtrec.Fields("fig_s_s1").Value & "")

                dr5a.Item("NetWorthOfUTDivn") = Val(dtrec.Fields("fig_s_s2").Value & "")
                dr5a.Item("CGSlumpSale") = Val(dtrec.Fields("fig_s_s3").Value & "")
                dr5a.Item("DednUs54s") = Val(dtrec.Fields("fig_s_s4").Value & "")
                dr5a.Item("NetCGSlumpSale") = Val(dtrec.Fields("fig_s_s5").Value & "")
                dr5a.Item("ShortTermCapGain_Id") = Val("19")
                dt5a.Rows.Add(dr5a)
                'section 6_3

                dr6_3 = dt6_3.NewRow
                ' Unlike the row above, which took its figures from efile, these short-term
                ' other-asset figures come straight from ret_cgain columns.
                dr6_3.Item("FullConsideration") = Val(dtrec.Fields("fig_607").Value & "")
                dr6_3.Item("BalanceCG") = Val(dtrec.Fields("fig_616").Value & "")
                dr6_3.Item("LossSec94of7Or94of8") = Val(dtrec.Fields("fig_947").Value & "")
                dr6_3.Item("ExemptionOrDednUs54s") = Val(dtrec.Fields("fig_3250").Value & "")
                dr6_3.Item("BalSCG") = Val(dtrec.Fields("fig_2f").Value & "")
                dr6_3.Item("OtherAsset_Id") = Val("20")
                dr6_3.Item("ShortTermCapGain_Id") = Val("19")
                dt6_3.Rows.Add(dr6_3)
                ' section 8

                dr8 = dt8.NewRow
                ' This deduction row belongs to the OtherAsset row 20 just added.
                dr8.Item("AquisitCost") = Val(dtrec.Fields("fig_609").Value & "")
                dr8.Item("ImproveCost") = Val(dtrec.Fields("fig_610").Value & "")
                dr8.Item("ExpOnTrans") = Val(dtrec.Fields("fig_611").Value & "")
                dr8.Item("TotalDedn") = Val(dtrec.Fields("fig_biv").Value & "")
                dr8.Item("OtherAsset_Id") = Val("20")
                dt8.Rows.Add(dr8)
                'section 33_44

                dr33_44 = dt33_44.NewRow
                ' NRIAssetSec48 is always 0 for the long-term summary.
                dr33_44.Item("NRIAssetSec48") = Val("0")
                dr33_44.Item("AmtDeemedCGSec54") = Val(dtrec.Fields("fig_3385").Value & "")
                dr33_44.Item("TotalLTCG") = Val(dtrec.Fields("fig_3390").Value & "")
                dr33_44.Item("LongTermCapGain_Id") = Val("21")
                dr33_44.Item("ScheduleCG_Id") = Val("18")
                dt33_44.Rows.Add(dr33_44)
                'section 5a

                dr5a = dt5a.NewRow
                dr5a.Item("FullConsideration") = Val(dtrec.Fields("fig_l_s1").Value & "")
                dr5a.Item("NetWorthOfUTDivn") = Val(dtrec.Fields("fig_l_s2").Value & "")
                dr5a.Item("CGSlumpSale") = Val(dtrec.Fields("fig_l_s3").Value & "")
                dr5a.Item("DednUs54s") = Val(dtrec.Fields("fig_l_s4").Value & "")
                dr5a.Item("NetCGSlumpSale") = Val(dtrec.Fields("fig_l_s5").Value & "")
                dr5a.Item("LongTermCapGain_Id") = Val("21")
                dt5a.Rows.Add(dr5a)
                'section 7

                dr7 = dt7.NewRow
                ' The no-proviso long-term asset row (22) is filled from fig_657, fig_666, fig_2d
                ' and fig_2e. Its balance, fig_2e, is used again in TempNewCgain1.
                dr7.Item("FullConsideration") = Val(dtrec.Fields("fig_657").Value & "")
                dr7.Item("BalanceCG") = Val(dtrec.Fields("fig_666").Value & "")
                dr7.Item("ExemptionOrDednUs54s") = Val(dtrec.Fields("fig_2d").Value & "")
                dr7.Item("BalLTCGNo112") = Val(dtrec.Fields("fig_2e").Value & "")
                dr7.Item("OtherAssetNoProviso112_Id") = Val("22")
                dr7.Item("LongTermCapGain_Id") = Val("21")
                dt7.Rows.Add(dr7)
                'section 8

                dr8 = dt8.NewRow
                dr8.Item("AquisitCost") = Val(dtrec.Fields("fig_659").Value & "")
                dr8.Item("ImproveCost") = Val(dtrec.Fields("fig_660").Value & "")
                dr8.Item("ExpOnTrans") = Val(dtrec.Fields("fig_661").Value & "")
                dr8.Item("TotalDedn") = Val(dtrec.Fields("fig_2biv").Value & "")
                dr8.Item("OtherAssetNoProviso112_Id") = Val("22")
                dt8.Rows.Add(dr8)
                'section 8A

                dr8a = dt8a.NewRow
                ' The proviso-112 asset row (23) takes its balance from fig_3e, which alone makes
                ' up TempNewCgain2.
                dr8a.Item("FullConsideration") = Val(dtrec.Fields("fig_3355").Value & "")
                dr8a.Item("BalanceCG") = Val(dtrec.Fields("fig_3365").Value & "")
                dr8a.Item("ExemptionOrDednUs54s") = Val(dtrec.Fields("fig_3d").Value & "")
                dr8a.Item("BalLTCG112") = Val(dtrec.Fields("fig_3e").Value & "")
                dr8a.Item("OtherAssetProviso112_Id") = Val("23")
                dr8a.Item("LongTermCapGain_Id") = Val("21")
                dt8a.Rows.Add(dr8a)


                'section 8

                dr8 = dt8.NewRow
                dr8.Item("AquisitCost") = Val(dtrec.Fields("fig_bi").Value & "")
                dr8.Item("ImproveCost") = Val(dtrec.Fields("fig_bii").Value & "")
                dr8.Item("ExpOnTrans") = Val(dtrec.Fields("fig_biii").Value & "")
                dr8.Item("TotalDedn") = Val(dtrec.Fields("fig_3360").Value & "")
                dr8.Item("OtherAssetProviso112_Id") = Val("23")
                dt8.Rows.Add(dr8)
                'section 45_47

                dr45_47 = dt45_47.NewRow
                ' The accrual parent carries no figures of its own. The period amounts go into
                ' DateRange rows under its child rows 25 to 28.
                dr45_47.Item("AccruOrRecOfCG_Id") = Val("24")
                dr45_47.Item("ScheduleCG_Id") = Val("18")
                dt45_47.Rows.Add(dr45_47)
                ' Children 27 and 28 and their DateRange rows are added only from 2010 on, so an
                ' earlier year gets two DateRange rows instead of four.
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then
                    'section 34II

                    dr34II = dt34II.NewRow
                    dr34II.Item("Long-Term-112_1_Applicable_Id") = Val("27")
                    dr34II.Item("AccruOrRecOfCG_Id") = Val("24")
                    dt34II.Rows.Add(dr34II)
                    dr45_46 = dt45_46.NewRow
                    ' Each period amount keeps only a positive value: a field of 1200 is stored as
                    ' 1200, while -500, blank or null becomes 0. IIf evaluates both branches, so
                    ' each field is read twice.
                    dr45_46.Item("Upto15Of6") = IIf((Val(dtrec.Fields("fig_l1_5").Value & "")) > 0, Val(dtrec.Fields("fig_l1_5").Value & ""), 0)
                    dr45_46.Item("Up16Of6To15Of9") = IIf((Val(dtrec.Fields("fig_l1_1").Value & "")) > 0, Val(dtrec.Fields("fig_l1_1").Value & ""), 0)
                    dr45_46.Item("Up16Of9To15Of12") = IIf((Val(dtrec.Fields("fig_l1_2").Value & "")) > 0, Val(dtrec.Fields("fig_l1_2").Value & ""), 0)
                    dr45_46.Item("Up16Of12To15Of3") = IIf((Val(dtrec.Fields("fig_l1_3").Value & "")) > 0, Val(dtrec.Fields("fig_l1_3").Value & ""), 0)
                    dr45_46.Item("Up16Of3To31Of3") = IIf((Val(dtrec.Fields("fig_l1_4").Value & "")) > 0, Val(dtrec.Fields("fig_l1_4").Value & ""), 0)
                    dr45_46.Item("Long-Term-112_1_Applicable_Id") = Val("27")
                    dt45_46.Rows.Add(dr45_46)
                End If
                'section 34I
                dr34I = dt34I.NewRow
                dr34I.Item("Long-Term_Id") = Val("25")
                dr34I.Item("AccruOrRecOfCG_Id") = Val("24")
                dt34I.Rows.Add(dr34I)
                dr45_46 = dt45_46.NewRow
                ' The same five period columns are filled for the Long-Term row 25 from fig_l1_c
                ' and fig_l1 to fig_l4, with no year check.
                dr45_46.Item("Upto15Of6") = IIf((Val(dtrec.Fields("fig_l1_c").Value & "")) > 0, Val(dtrec.Fields("fig_l1_c").Value & ""), 0)
                dr45_46.Item("Up16Of6To15Of9") = IIf((Val(dtrec.Fields("fig_l1").Value & "")) > 0, Val(dtrec.Fields("fig_l1").Value & ""), 0)
                dr45_46.Item("Up16Of9To15Of12") = IIf((Val(dtrec.Fields("fig_l2").Value & "")) > 0, Val(dtrec.Fields("fig_l2").Value & ""), 0)
                dr45_46.Item("Up16Of12To15Of3") = IIf((Val(dtrec.Fields("fig_l3").Value & "")) > 0, Val(dtrec.Fields("fig_l3").Value & ""), 0)
                dr45_46.Item("Up16Of3To31Of3") = IIf((Val(dtrec.Fields("fig_l4").Value & "")) > 0, Val(dtrec.Fields("fig_l4").Value & ""), 0)
                dr45_46.Item("Long-Term_Id") = Val("25")
                dt45_46.Rows.Add(dr45_46)
                If Val(Mid(GlYear, 1, 4)) >= 2010 Then

                    'section 34AA
                    dr34AA = dt34AA.NewRow
                    dr34AA.Item("Short-Term-Under-111A_Id") = Val("28")
                    dr34AA.Item("AccruOrRecOfCG_Id") = Val("24")
                    dt34AA.Rows.Add(dr34AA)
                    dr45_46 = dt45_46.NewRow
                    ' For the 111A short-term row 28, the period amounts come from fig_s1_5 and
                    ' fig_s1_1 to fig_s1_4, again clamped at 0.
                    dr45_46.Item("Upto15Of6") = IIf((Val(dtrec.Fields("fig_s1_5").Value & "")) > 0, Val(dtrec.Fields("fig_s1_5").Value & ""), 0)
                    dr45_46.Item("Up16Of6To15Of9") = IIf((Val(dtrec.Fields("fig_s1_1").Value & "")) > 0, Val(dtrec.Fields("fig_s1_1").Value & ""), 0)
                    dr45_46.Item("Up16Of9To15Of12") = IIf((Val(dtrec.Fields("fig_s1_2").Value & "")) > 0, Val(dtrec.Fields("fig_s1_2").Value & ""), 0)
                    dr45_46.Item("Up16Of12To15Of3") = IIf((Val(dtrec.Fields("fig_s1_3").Value & "")) > 0, Val(dtrec.Fields("fig_s1_3").Value & ""), 0)
                    dr45_46.Item("Up16Of3To31Of3") = IIf((Val(dtrec.Fields("fig_s1_4").Value & "")) > 0, Val(dtrec.Fields("fig_s1_4").Value & ""), 0)
                    dr45_46.Item("Short-Term-Under-111A_Id") = Val("28")
                    dt45_46.Rows.Add(dr45_46)
                End If

                'section 34A
                dr34A = dt34A.NewRow
                dr34A.Item("Short-Term_Id") = Val("26")
                dr34A.Item("AccruOrRecOfCG_Id") = Val("24")
                dt34A.Rows.Add(dr34A)
                dr45_46 = dt45_46.NewRow
                ' The plain Short-Term row 26 is always written, taking its period amounts from
                ' fig_s1_c and fig_s1 to fig_s4.
                dr45_46.Item("Upto15Of6") = IIf((Val(dtrec.Fields("fig_s1_c").Value & "")) > 0, Val(dtrec.Fields("fig_s1_c").Value & ""), 0)
                dr45_46.Item("Up16Of6To15Of9") = IIf((Val(dtrec.Fields("fig_s1").Value & "")) > 0, Val(dtrec.Fields("fig_s1").Value & ""), 0)
                dr45_46.Item("Up16Of9To15Of12") = IIf((Val(dtrec.Fields("fig_s2").Value & "")) > 0, Val(dtrec.Fields("fig_s2").Value & ""), 0)
                dr45_46.Item("Up16Of12To15Of3") = IIf((Val(dtrec.Fields("fig_s3").Value & "")) > 0, Val(dtrec.Fields("fig_s3").Value & ""), 0)
                dr45_46.Item("Up16Of3To31Of3") = IIf((Val(dtrec.Fields("fig_s4").Value & "")) > 0, Val(dtrec.Fields("fig_s4").Value & ""), 0)
                dr45_46.Item("Short-Term_Id") = Val("26")
                dt45_46.Rows.Add(dr45_46)
                ' Format with "###0" rounds the sum to a whole number before Val turns it back
                ' into a number. For example, 100.4 + 200.3 + 0 gives 300.7, formatted as "301"
                ' and stored as 301. The three parts are the long-term slump-sale net gain, the
                ' no-proviso balance and the value copied into AmtDeemedCGSec54.
                TempNewCgain1 = Val(Format((Val(dtrec.Fields("fig_l_s5").Value & "") + Val(dtrec.Fields("fig_2e").Value & "") + Val(dtrec.Fields("fig_3385").Value & "")), "###0"))
                ' Only the proviso-112 balance feeds the second total, rounded to a whole number
                ' in the same way.
                TempNewCgain2 = Val(Format(Val(dtrec.Fields("fig_3e").Value & ""), "###0"))

            End If
        End If
        ' dtrec is closed whether or not rows were written. dtrec1 was either closed inside the
        ' branch or never opened.
        dtrec.Close()
        dtrec = Nothing
    End Sub
End Class

' Appends a capital-gains schedule as hand-built XML lines to the file at ClientPath & "_Dup". The
' figures come from the efile and ret_cgain tables, filtered by the escaped client code, and the
' short-term and long-term blocks are written in a fixed tag order. The year is the first four
' characters of mdMain.GlYear, and thresholds at 2015, 2016, 2017, 2018 and 2019 add, move or drop
' tags and turn on the deemed-gain handling. Gains written along the way are summed into five rate
' buckets, which then drive the loss set-off section together with the BCap2014 rows. Net set-off
' results go into the CFIG fields. Two recordsets are reused throughout: rs holds each section's
' main source and rs1 serves side queries, so each must be closed before it is reopened.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows are read in the exact order of the output tags, so moving a block changes where its
    ''' elements appear in the XML. Most figures pass through Val(field &amp; ""), which turns a
    ''' Null column into 0. A few are concatenated raw, and a Null there produces an empty element.
    ''' </summary>
    Private Sub CapGain_2014()
        Dim rs As New ADODB.Recordset
        ' Client-side static cursors give an exact RecordCount. Every "RecordCount > 0" test below
        ' relies on that count to decide whether a block is written.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient
        ' Append mode creates the file if it is missing and otherwise keeps its content, so this
        ' schedule lands after whatever earlier writers put there.
        Dim Fs1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw1 As New System.IO.StreamWriter(Fs1)
        ' The Finally closes the writer and so flushes buffered lines, even when a query or a
        ' field lookup throws partway through.
        Try

        Dim STDeemCap As String = ""

        ' The two deemed amounts are filled only from 2015 onward and are otherwise left at the
        ' Double default of 0. They are subtracted from the "other assets" figures and added to
        ' the deemed totals.
        Dim AMT_DEEM_STCG As Double
        Dim AMT_DEEM_LTCG As Double
        ' These are per-rate gain accumulators for the set-off section. Each takes the signed gain
        ' figure written for a block. A negative total is later reported as a loss to set off, and
        ' a positive one as current-year income.
        Dim STcg15 As Double
        Dim STcg30 As Double
        Dim STcgapprateT As Double
        Dim LTcg10 As Double
        Dim LTcg20 As Double

        STcg15 = 0
        STcg30 = 0
        STcgapprateT = 0
        LTcg10 = 0
        LTcg20 = 0

        ' Doubling single quotes lets a code containing an apostrophe sit inside the quoted SQL
        ' literals below. For example, A'B becomes A''B.
        Dim CodeSql As String = Replace(Trim(mdMain.Glcode), "'", "''")
        ' below the capital gain part
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 Then
            ' A SUM query always returns one row, even when nothing matches. The value is then
            ' Null, Null & "" gives an empty string, and Val gives 0. For example, L_2015_DEEM
            ' rows with num3 25000 and 15000 give AMT_DEEM_LTCG 40000.
            rs1.Open("select sum(num3) as [TTT] from efile where code = '" & CodeSql & "' and type = 'L_2015_DEEM'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveLast()
                AMT_DEEM_LTCG = Val(rs1.Fields("ttt").Value & "")
            End If
            rs1.Close()

            ' This is the short-term counterpart: the num3 sum over the S_2015_DEEM rows becomes
            ' AMT_DEEM_STCG.
            rs1.Open("select sum(num3) as [TTT] from efile where code = '" & CodeSql & "' and type = 'S_2015_DEEM'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveLast()
                AMT_DEEM_STCG = Val(rs1.Fields("ttt").Value & "")
            End If
            rs1.Close()
        End If
        sw1.WriteLine("<ScheduleCG>")
        sw1.WriteLine("<ShortTermCapGain>")
        ' Only the first Cap2014_1 row is read. Columns num1 to num10 map in order onto the land
        ' and building tags. With no row, the whole SaleofLandBuild element is omitted.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_1'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<SaleofLandBuild>")
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            sw1.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            sw1.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            sw1.WriteLine("<DeductSec48>")
            sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            sw1.WriteLine("</DeductSec48>")
            sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("num8").Value & "") & "</BalanceCG>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            ' Whatever FillExDet writes for code 1 lands inside ExemptionOrDednUs54, ahead of the
            ' grand total taken from num9.
            FillExDet(1, sw1)
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The land and building gain, num10, is counted in the applicable-rate short-term
            ' bucket.
            STcgapprateT = STcgapprateT + Val(rs.Fields("num10").Value & "")
            sw1.WriteLine("</SaleofLandBuild>")
        End If
        rs.Close()
        ' The slump-sale block is always written with zeros and has no source query.
        sw1.WriteLine("<SlumpSaleInStcg>")
        sw1.WriteLine("<FullConsideration>" & CStr(0) & "</FullConsideration>")
        sw1.WriteLine("<NetWorthOfDivision>" & CStr(0) & "</NetWorthOfDivision>")
        sw1.WriteLine("<CapgainonAssets>" & CStr(0) & "</CapgainonAssets>")
        sw1.WriteLine("</SlumpSaleInStcg>")
        ' The equity fund block spans two efile rows. NCAP1 supplies the consideration and cost
        ' lines, and NCAP2 supplies the rest. rs is closed and reopened in the middle of the block
        ' to switch from one row to the other.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'NCAP1'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<EquityMFonSTT>")
            sw1.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            sw1.WriteLine("<EquityMFonSTTDtls>")
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("txt1").Value & "") & "</FullConsideration>")
            sw1.WriteLine("<DeductSec48>")
            sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("txt2").Value & "") & "</AquisitCost>")
            sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("txt3").Value & "") & "</ImproveCost>")
            sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num1").Value & "") & "</ExpOnTrans>")
            rs.Close()
            rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'NCAP2'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("txt1").Value & "") & "</TotalDedn>")
            sw1.WriteLine("</DeductSec48>")
            sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("txt2").Value & "") & "</BalanceCG>")
            sw1.WriteLine("<LossSec94of7Or94of8>" & Val(rs.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' The NCAP2 num1 gain is the only amount added to STcg15 in this method.
            STcg15 = STcg15 + Val(rs.Fields("num1").Value & "")
            sw1.WriteLine("</EquityMFonSTTDtls>")
            sw1.WriteLine("</EquityMFonSTT>")

        End If
        ' This Close releases the NCAP2 recordset when the block ran, or the empty NCAP1 recordset
        ' when it did not.
        rs.Close()
        ' The NRI blocks carry only zeros. From 2018 the 115AD block also gets the four
        ' unquoted-share tags ahead of FullConsideration.
        sw1.WriteLine("<NRITransacSec48Dtl>")
        sw1.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        sw1.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        sw1.WriteLine("</NRITransacSec48Dtl>")
        sw1.WriteLine("<NRISecur115AD>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            sw1.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            sw1.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            sw1.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            sw1.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        sw1.WriteLine("<FullConsideration>0</FullConsideration>")
        sw1.WriteLine("<DeductSec48>")
        sw1.WriteLine("<AquisitCost>0</AquisitCost>")
        sw1.WriteLine("<ImproveCost>0</ImproveCost>")
        sw1.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        sw1.WriteLine("<TotalDedn>0</TotalDedn>")
        sw1.WriteLine("</DeductSec48>")
        sw1.WriteLine("<BalanceCG>0</BalanceCG>")
        sw1.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        sw1.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        sw1.WriteLine("</NRISecur115AD>")
        ' The single ret_cgain row opened here stays open until the end of the short-term section.
        ' It feeds the other-assets block, the deemed amounts, depreciation and TotalSTCG.
        rs.Open("select * from ret_cgain where code = '" & CodeSql & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        sw1.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
            ' From 2018 the SHR_OTH row feeds the unquoted-share tags: txt1 fills the first three
            ' and txt2 the fourth. Without a row, all four are 0.
            rs1.Open("select * from efile  where code  = '" & CodeSql & "' and  type  = 'SHR_OTH'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                sw1.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs1.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                sw1.WriteLine("<FairMrktValueUnqshr>" & Val(rs1.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                sw1.WriteLine("<FullValueConsdSec50CA>" & Val(rs1.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                sw1.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs1.Fields("txt2").Value & "") & "</FullValueConsdOthUnqshr>")
            Else
                sw1.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                sw1.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                sw1.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                sw1.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            rs1.Close()
        End If
        ' The deemed short-term amount is taken out of consideration, balance and gain. For
        ' example, fig_607 500000 with AMT_DEEM_STCG 40000 writes 460000.
        sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_607").Value & "") - AMT_DEEM_STCG & "</FullConsideration>")
        sw1.WriteLine("<DeductSec48>")
        sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_609").Value & "") & "</AquisitCost>")
        sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_610").Value & "") & "</ImproveCost>")
        sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_611").Value & "") & "</ExpOnTrans>")
        sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_biv").Value & "") & "</TotalDedn>")
        sw1.WriteLine("</DeductSec48>")
        sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_616").Value & "") - AMT_DEEM_STCG & "</BalanceCG>")
        sw1.WriteLine("<LossSec94of7Or94of8>" & Val(rs.Fields("fig_947").Value & "") & "</LossSec94of7Or94of8>")
        ' From 2016 fig_643 goes inside SaleOnOtherAssets. Before 2016 it is written after the
        ' deemed-gain part instead, so the tag appears exactly once whichever year applies.
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2016 Then
            sw1.WriteLine("<DeemedSTCGDeprAsset>" & Val(rs.Fields("fig_643").Value & "") & "</DeemedSTCGDeprAsset>")
        End If

        sw1.WriteLine("<ExemptionOrDednUs54>")
        ' Code 6 asks FillExDet for the exemption lines of this block, and the grand total follows
        ' from fig_3250.
        FillExDet(6, sw1)
        sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_3250").Value & "") & "</ExemptionGrandTotal>")
        sw1.WriteLine("</ExemptionOrDednUs54>")
        ' From 2019 the depreciation figure is added back into the reported gain. For example,
        ' fig_2f 100000, deemed 10000 and fig_643 5000 give 95000. Before 2019 the same inputs
        ' give 90000.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2019 Then
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_2f").Value & "") - AMT_DEEM_STCG & "</CapgainonAssets>")
        Else
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_2f").Value & "") - AMT_DEEM_STCG + Val(rs.Fields("fig_643").Value & "") & "</CapgainonAssets>")
        End If

        sw1.WriteLine("</SaleOnOtherAssets>")

        ' The bucket takes fig_2f as stored, without removing the deemed amount. fig_3255 and
        ' fig_643 are added to the same bucket further down.
        STcgapprateT = STcgapprateT + Val(rs.Fields("fig_2f").Value & "")

        ' Before 2015 only a zero deemed figure is supported, and it is written as an empty
        ' exemption wrapper.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2015 Then
            If Val(rs.Fields("fig_3255").Value & "") = 0 Then
                sw1.WriteLine("<AmtDeemedCGSec54Dtls>")
                sw1.WriteLine("<ExemptionOrDednUs54>")
                sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_3255").Value & "") & "</ExemptionGrandTotal>")
                sw1.WriteLine("</ExemptionOrDednUs54>")
                sw1.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                ' A nonzero figure shows a message, and End then stops the whole program, so the
                ' rest of the schedule is never written.
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If
        Else
            ' This first query only tests whether any S_2015_DEEM rows exist. The rows are then
            ' split by section: non-54B rows go into UnutilizedCg and 54B rows go into
            ' UnutilizedCgConst.
            rs1.Open("select * from efile where code = '" & CodeSql & "' and type = 'S_2015_DEEM' order by num1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.Close()
                ' SQL comparisons with a Null txt2 are never true, so a row whose txt2 is Null
                ' passes neither this filter nor the '54B' one and is left out of both lists. If
                ' every row is 54B, the Y flag and an empty UnutilizedCg element are still
                ' written.
                rs1.Open("select * from efile where txt2<>'54B' and code = '" & CodeSql & "' and type = 'S_2015_DEEM' order by num1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then rs1.MoveFirst()
                sw1.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                sw1.WriteLine("<UnutilizedCg>")
                Do While Not rs1.EOF
                    sw1.WriteLine("<UnutilizedCgPrvYrDtls>")
                    ' txt1, txt2, num2 and num3 are concatenated without Val, so a Null gives an
                    ' empty element rather than 0.
                    sw1.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sw1.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are kept. For example, "2016-17" is
                    ' written as 2016.
                    sw1.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sw1.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    sw1.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sw1.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rs1.MoveNext()
                Loop
                sw1.WriteLine("</UnutilizedCg>")
                rs1.Close()

                ' Only the first 54B row, in num1 order, is written. Any further 54B rows are not
                ' read.
                rs1.Open("select * from efile where txt2='54B' and code = '" & CodeSql & "' and type = 'S_2015_DEEM' order by num1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    sw1.WriteLine("<UnutilizedCgConst>")
                    sw1.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    sw1.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sw1.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    sw1.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sw1.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    sw1.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sw1.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    sw1.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                sw1.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' This Close releases either the 54B recordset or, when no deemed rows existed, the
            ' existence-check recordset.
            rs1.Close()
            ' AmtDeemedStcg appears only when fig_3255 is nonzero. The total below always adds the
            ' deemed sum. For example, fig_3255 0 and AMT_DEEM_STCG 40000 give TotalAmtDeemedStcg
            ' 40000.
            If Val(rs.Fields("fig_3255").Value & "") <> 0 Then
                sw1.WriteLine("<AmtDeemedStcg>" & Val(rs.Fields("fig_3255").Value & "") & "</AmtDeemedStcg>")
            End If
            sw1.WriteLine("<TotalAmtDeemedStcg>" & Val(rs.Fields("fig_3255").Value & "") + AMT_DEEM_STCG & "</TotalAmtDeemedStcg>")
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                sw1.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            sw1.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")
        End If

        ' The deemed amount and the depreciation figure both join the applicable-rate bucket for
        ' every year.
        STcgapprateT = STcgapprateT + Val(rs.Fields("fig_3255").Value & "")
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2016 Then
            sw1.WriteLine("<DeemedSTCGDeprAsset>" & Val(rs.Fields("fig_643").Value & "") & "</DeemedSTCGDeprAsset>")
        End If
        STcgapprateT = STcgapprateT + Val(rs.Fields("fig_643").Value & "")
        ' TotalSTCG comes straight from fig_3260 and is not rebuilt from the figures written
        ' above.
        sw1.WriteLine("<TotalSTCG>" & Val(rs.Fields("fig_3260").Value & "") & "</TotalSTCG>")
        rs.Close()
        sw1.WriteLine("</ShortTermCapGain>")


        sw1.WriteLine("<LongTermCapGain>")
        ' The long-term land block mirrors the short-term one, uses FillExDet code 2, and adds its
        ' num10 gain to the 20 percent bucket.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_2'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<SaleofLandBuild>")
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            sw1.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            sw1.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            sw1.WriteLine("<DeductSec48>")
            sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            sw1.WriteLine("</DeductSec48>")
            sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("num8").Value & "") & "</BalanceCG>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(2, sw1)
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            LTcg20 = LTcg20 + Val(rs.Fields("num10").Value & "")
            sw1.WriteLine("</SaleofLandBuild>")
        End If
        rs.Close()
        ' The slump-sale row stores its amounts in text columns txt17 to txt20, and the gain in
        ' date1, each passed through Val. Without a row, the same tags are written as zeros.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'CG_2014_B'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<SlumpSaleInLtcg>")
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("txt17").Value & "") & "</FullConsideration>")
            sw1.WriteLine("<NetWorthOfDivision>" & Val(rs.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
            sw1.WriteLine("<SlumpBalance>" & Val(rs.Fields("txt19").Value & "") & "</SlumpBalance>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("txt20").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("date1").Value & "") & "</CapgainonAssets>")
            sw1.WriteLine("</SlumpSaleInLtcg>")
        Else
            sw1.WriteLine("<SlumpSaleInLtcg>")
            sw1.WriteLine("<FullConsideration>" & CStr(0) & "</FullConsideration>")
            sw1.WriteLine("<NetWorthOfDivision>" & CStr(0) & "</NetWorthOfDivision>")
            sw1.WriteLine("<SlumpBalance>" & CStr(0) & "</SlumpBalance>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            sw1.WriteLine("<ExemptionGrandTotal>" & CStr(0) & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & CStr(0) & "</CapgainonAssets>")
            sw1.WriteLine("</SlumpSaleInLtcg>")
        End If
        rs.Close()
        ' The bonds and debentures block reads num1 to num8 and FillExDet code 3, and it also adds
        ' its gain to the 20 percent bucket.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_3'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<SaleofBondsDebntr>")
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            sw1.WriteLine("<DeductSec48>")
            sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("num2").Value & "") & "</AquisitCost>")
            sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("num3").Value & "") & "</ImproveCost>")
            sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num4").Value & "") & "</ExpOnTrans>")
            sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("num5").Value & "") & "</TotalDedn>")
            sw1.WriteLine("</DeductSec48>")
            sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("num6").Value & "") & "</BalanceCG>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(3, sw1)
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num8").Value & "") & "</CapgainonAssets>")
            LTcg20 = LTcg20 + Val(rs.Fields("num8").Value & "")
            sw1.WriteLine("</SaleofBondsDebntr>")
        End If
        rs.Close()
        ' ret_cgain is reopened for the proviso 112 block, with the fixed section code 22. Its
        ' gain, fig_3e, is the only amount added to LTcg10.
        rs.Open("select * from ret_cgain where code = '" & CodeSql & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            sw1.WriteLine("<Proviso112Applicable>")
            sw1.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            sw1.WriteLine("<Proviso112Applicabledtls>")
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_3355").Value & "") & "</FullConsideration>")
            sw1.WriteLine("<DeductSec48>")
            sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_bi").Value & "") & "</AquisitCost>")
            sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_bii").Value & "") & "</ImproveCost>")
            sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
            sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_3360").Value & "") & "</TotalDedn>")
            sw1.WriteLine("</DeductSec48>")
            sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_3365").Value & "") & "</BalanceCG>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(4, sw1)
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            LTcg10 = LTcg10 + Val(rs.Fields("fig_3e").Value & "")
            sw1.WriteLine("</Proviso112Applicabledtls>")
            sw1.WriteLine("</Proviso112Applicable>")
        End If
        rs.Close()
        ' The NRI proviso block is all zeros. The listed and unlisted security tags exist only
        ' before 2015.
        sw1.WriteLine("<NRIProvisoSec48>")
        sw1.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        sw1.WriteLine("<ExemptionOrDednUs54>")
        sw1.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
        sw1.WriteLine("</ExemptionOrDednUs54>")
        sw1.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2015 Then

            sw1.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            sw1.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        sw1.WriteLine("</NRIProvisoSec48>")

        ' This ret_cgain recordset stays open through the deemed long-term part and the chargeable
        ' total, where fig_3385, fig_3390 and fig_3400 are read.
        rs.Open("select * from ret_cgain where code = '" & CodeSql & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<SaleofAssetNA>")
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                ' The long-term side of SHR_OTH uses txt3 for the first three tags and txt4 for
                ' the fourth. The short-term side used txt1 and txt2.
                rs1.Open("select * from efile  where code  = '" & CodeSql & "' and  type  = 'SHR_OTH'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    sw1.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs1.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    sw1.WriteLine("<FairMrktValueUnqshr>" & Val(rs1.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    sw1.WriteLine("<FullValueConsdSec50CA>" & Val(rs1.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    sw1.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs1.Fields("txt4").Value & "") & "</FullValueConsdOthUnqshr>")
                Else
                    sw1.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    sw1.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    sw1.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    sw1.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                rs1.Close()
            End If
            ' The deemed long-term sum is subtracted from consideration, balance and gain, just as
            ' on the short-term side. The bucket below still takes fig_2e unreduced.
            sw1.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_657").Value & "") - AMT_DEEM_LTCG & "</FullConsideration>")
            sw1.WriteLine("<DeductSec48>")
            sw1.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_659").Value & "") & "</AquisitCost>")
            sw1.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_660").Value & "") & "</ImproveCost>")
            sw1.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            sw1.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            sw1.WriteLine("</DeductSec48>")
            sw1.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_666").Value & "") - AMT_DEEM_LTCG & "</BalanceCG>")
            sw1.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(5, sw1)
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
            sw1.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_2e").Value & "") - AMT_DEEM_LTCG & "</CapgainonAssets>")
            LTcg20 = LTcg20 + Val(rs.Fields("fig_2e").Value & "")
            sw1.WriteLine("</SaleofAssetNA>")

        End If


        ' Before 2015 fig_3385 is written only as an exemption grand total. From 2015 the same
        ' unutilized-gain lists as the short-term side are built from the L_2015_DEEM rows.
        If Val(Mid(mdMain.GlYear, 1, 4)) < 2015 Then
            sw1.WriteLine("<ExemptionOrDednUs54>")
            sw1.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_3385").Value & "") & "</ExemptionGrandTotal>")
            sw1.WriteLine("</ExemptionOrDednUs54>")
        Else
            rs1.Open("select * from efile where code = '" & CodeSql & "' and type = 'L_2015_DEEM' order by num1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.Close()
                rs1.Open("select * from efile where txt2<>'54B' and code = '" & CodeSql & "' and type = 'L_2015_DEEM' order by num1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then rs1.MoveFirst()
                sw1.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                sw1.WriteLine("<UnutilizedCg>")
                Do While Not rs1.EOF
                    sw1.WriteLine("<UnutilizedCgPrvYrDtls>")
                    sw1.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sw1.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    sw1.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sw1.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    sw1.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sw1.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rs1.MoveNext()
                Loop
                sw1.WriteLine("</UnutilizedCg>")
                rs1.Close()

                rs1.Open("select * from efile where txt2='54B' and code = '" & CodeSql & "' and type = 'L_2015_DEEM' order by num1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    sw1.WriteLine("<UnutilizedCgConst>")
                    sw1.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    sw1.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sw1.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    sw1.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sw1.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    sw1.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sw1.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    sw1.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                sw1.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            rs1.Close()
            If Val(rs.Fields("fig_3385").Value & "") <> 0 Then
                sw1.WriteLine("<AmtDeemedLtcg>" & Val(rs.Fields("fig_3385").Value & "") & "</AmtDeemedLtcg>")
            End If
            ' The total deemed long-term gain is fig_3385 plus the summed L_2015_DEEM num3. For
            ' example, 5000 + 40000 gives 45000.
            sw1.WriteLine("<TotalAmtDeemedLtcg>" & Val(rs.Fields("fig_3385").Value & "") + AMT_DEEM_LTCG & "</TotalAmtDeemedLtcg>")
            If Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 Then
                sw1.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If
            sw1.WriteLine("<TotalAmtTaxUsDTAALtcg>" & CStr(0) & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' fig_3385 joins the 20 percent bucket for every year, after the deemed part has been
        ' written.
        LTcg20 = LTcg20 + Val(rs.Fields("fig_3385").Value & "")
        sw1.WriteLine("<TotalLTCG>" & Val(rs.Fields("fig_3390").Value & "") & "</TotalLTCG>")
        sw1.WriteLine("</LongTermCapGain>")
        ' IncChargeableHeadCapGain comes straight from fig_3400 and is not computed from the
        ' totals written above.
        sw1.WriteLine("<IncChargeableHeadCapGain>" & Val(rs.Fields("fig_3400").Value & "") & "</IncChargeableHeadCapGain>")
        rs.Close()

        ' VV sums num1 over the deduction rows written. For example, rows of 50000 and 20000 give
        ' TotDeductClaim 70000, and with no rows it is 0.
        Dim VV As Double
        VV = 0
        sw1.WriteLine("<DeducClaimInfo>")

        If Val(Mid(mdMain.GlYear, 1, 4)) < 2018 Then
            ' Before 2018 every Cap2014_4 row becomes a generic claim. The section code is
            ' uppercased, and txt2 goes through the date helper.
            rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While Not rs.EOF
                    sw1.WriteLine("<DeducClaimDtls>")
                    sw1.WriteLine("<DeductedSecCode>" & UCase(rs.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    sw1.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                    sw1.WriteLine("<CostofAsset>" & Val(rs.Fields("num2").Value & "") & "</CostofAsset>")
                    sw1.WriteLine("<DateofAcquist>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofAcquist>")
                    sw1.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")

                    sw1.WriteLine("</DeducClaimDtls>")
                    VV = VV + Val(rs.Fields("num1").Value & "")
                    rs.MoveNext()

                Loop
            End If
            rs.Close()
        Else
            ' From 2018 the rows are ordered by txt1 and only 54EC is accepted. 54EC rows use txt4
            ' as the transfer date, txt2 as the investment date and num2 as the amount invested.
            rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4' order by txt1", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While Not rs.EOF
                    Select Case UCase(rs.Fields("txt1").Value & "")

                        Case "54EC"
                            sw1.WriteLine("<DeducClaimDtlsUs54EC>")
                            sw1.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sw1.WriteLine("<AmtInvested>" & Val(rs.Fields("num2").Value & "") & "</AmtInvested>")
                            sw1.WriteLine("<DateofInvestment>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofInvestment>")
                            sw1.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                            sw1.WriteLine("</DeducClaimDtlsUs54EC>")
                        Case Else
                            ' Any other section code shows a message and End stops the program.
                            ' The row is never added to VV, and the rest of the schedule is not
                            ' written.
                            MsgBox("Please contact JALRIVIA for Capital Gain Ded.")
                            End
                    End Select

                    VV = VV + Val(rs.Fields("num1").Value & "")
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If

        sw1.WriteLine("<TotDeductClaim>" & CStr(VV) & "</TotDeductClaim>")
        sw1.WriteLine("</DeducClaimInfo>")

        ' Only negative buckets count as losses to set off, written as positive amounts. For
        ' example, LTcg20 of -30000 writes 30000, and a positive bucket writes 0.
        sw1.WriteLine("<CurrYrLosses>")
        sw1.WriteLine("<InLossSetOff>")
        sw1.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        sw1.WriteLine("<StclSetoff15Per>" & IIf(STcg15 < 0, STcg15 * -1, 0) & "</StclSetoff15Per>")
        sw1.WriteLine("<StclSetoff30Per>" & IIf(STcg30 < 0, STcg30 * -1, 0) & "</StclSetoff30Per>")
        sw1.WriteLine("<StclSetoffAppRate>" & IIf(STcgapprateT < 0, STcgapprateT * -1, 0) & "</StclSetoffAppRate>")
        sw1.WriteLine("<LtclSetOff10Per>" & IIf(LTcg10 < 0, LTcg10 * -1, 0) & "</LtclSetOff10Per>")
        sw1.WriteLine("<LtclSetOff20Per>" & IIf(LTcg20 < 0, LTcg20 * -1, 0) & "</LtclSetOff20Per>")
        sw1.WriteLine("</InLossSetOff>")

        ' With VB.NET, "As Double" at the end of a Dim list types every name in that list. These
        ' five totals collect the set-off amounts applied from each loss bucket.
        Dim CPlus15, CPlus30, CPlusStcgAppRate, CPlusLtcg10, CPlusLtcg20 As Double
        CPlus15 = 0
        CPlus30 = 0
        CPlusStcgAppRate = 0
        CPlusLtcg10 = 0
        CPlusLtcg20 = 0

        sw1.WriteLine("<InStcg15Per>")
        sw1.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        sw1.WriteLine("<CurrYearIncome>" & IIf(STcg15 > 0, STcg15, 0) & "</CurrYearIncome>")
        sw1.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")

        ' In each BCap2014 row, num1 to num5 stand for the 15 percent, 30 percent,
        ' applicable-rate, 10 percent and 20 percent loss buckets, going by the tags they fill
        ' below. BCap2014_1 supplies only the applicable-rate set-off, num3.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_1'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            ' The set-off tag takes num3 unconverted, so a Null writes an empty element, while the
            ' running total uses Val and counts it as 0.
            sw1.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            CPlusStcgAppRate = CPlusStcgAppRate + Val(rs.Fields("num3").Value & "")
            ' Example: STcg15 50000 less num3 20000 from BCap2014_1 gives 30000. CFIG1 receives
            ' the same net figure. Without a row, the whole positive STcg15 is written as
            ' CurrYrCapGain and CFIG1 is not assigned here.
            sw1.WriteLine("<CurrYrCapGain>" & IIf(STcg15 > 0, STcg15, 0) - Val(rs.Fields("num3").Value & "") & "</CurrYrCapGain>")
            CFIG1 = (IIf(STcg15 > 0, STcg15, 0) - Val(rs.Fields("num3").Value & ""))
        Else
            sw1.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sw1.WriteLine("<CurrYrCapGain>" & IIf(STcg15 > 0, STcg15, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()

        sw1.WriteLine("</InStcg15Per>")

        sw1.WriteLine("<InStcg30Per>")
        sw1.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        sw1.WriteLine("<CurrYearIncome>" & IIf(STcg30 > 0, STcg30, 0) & "</CurrYearIncome>")
        sw1.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        sw1.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        sw1.WriteLine("<CurrYrCapGain>" & IIf(STcg30 > 0, STcg30, 0) & "</CurrYrCapGain>")
        ' The 30 percent income row has no set-off source. Both set-offs are zero, and CFIG2 is
        ' simply the positive part of STcg30.
        CFIG2 = IIf(STcg30 > 0, STcg30, 0)
        sw1.WriteLine("</InStcg30Per>")


        sw1.WriteLine("<InStcgAppRate>")
        sw1.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        sw1.WriteLine("<CurrYearIncome>" & IIf(STcgapprateT > 0, STcgapprateT, 0) & "</CurrYearIncome>")

        ' Against applicable-rate income only the 15 percent short-term loss is set off, taken
        ' from BCap2014_3 num1.
        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_3'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            sw1.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            CPlus15 = CPlus15 + Val(rs.Fields("num1").Value & "")
            sw1.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")

            sw1.WriteLine("<CurrYrCapGain>" & IIf(STcgapprateT > 0, STcgapprateT, 0) - Val(rs.Fields("num1").Value & "") & "</CurrYrCapGain>")
            ' For example, STcgapprateT 80000 less num1 30000 stores 50000 in CFIG3. A negative
            ' bucket counts as 0 before the subtraction. Without a row, CFIG3 is not assigned
            ' here.
            CFIG3 = IIf(STcgapprateT > 0, STcgapprateT, 0) - Val(rs.Fields("num1").Value & "")
        Else
            sw1.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sw1.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")

            sw1.WriteLine("<CurrYrCapGain>" & IIf(STcgapprateT > 0, STcgapprateT, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        sw1.WriteLine("</InStcgAppRate>")


        sw1.WriteLine("<InLtcg10Per>")
        sw1.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        sw1.WriteLine("<CurrYearIncome>" & IIf(LTcg10 > 0, LTcg10, 0) & "</CurrYearIncome>")

        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_4'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            sw1.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            sw1.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            sw1.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            sw1.WriteLine("<LtclSetOff20Per>" & rs.Fields("num5").Value & "</LtclSetOff20Per>")

            CPlus15 = CPlus15 + Val(rs.Fields("num1").Value & "")
            CPlus30 = CPlus30 + Val(rs.Fields("num2").Value & "")
            CPlusStcgAppRate = CPlusStcgAppRate + Val(rs.Fields("num3").Value & "")
            CPlusLtcg20 = CPlusLtcg20 + Val(rs.Fields("num5").Value & "")

            ' Four loss columns are subtracted from the positive LTCG at 10 percent. For example,
            ' 100000 - 10000 - 0 - 5000 - 20000 gives 65000, written here and stored in CFIG4.
            sw1.WriteLine("<CurrYrCapGain>" & IIf(LTcg10 > 0, LTcg10, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(LTcg10 > 0, LTcg10, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "")
        Else
            sw1.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sw1.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sw1.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sw1.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            sw1.WriteLine("<CurrYrCapGain>" & IIf(LTcg10 > 0, LTcg10, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        sw1.WriteLine("</InLtcg10Per>")

        sw1.WriteLine("<InLtcg20Per>")
        sw1.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        sw1.WriteLine("<CurrYearIncome>" & IIf(LTcg20 > 0, LTcg20, 0) & "</CurrYearIncome>")

        rs.Open("select * from efile where code = '" & CodeSql & "' and type = 'BCap2014_5'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            sw1.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            sw1.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            sw1.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            sw1.WriteLine("<LtclSetOff10Per>" & rs.Fields("num4").Value & "</LtclSetOff10Per>")
            ' Likewise, the 20 percent income is reduced by num1 to num4. For example, 200000 less
            ' 15000, 0, 0 and 25000 gives 160000 for CFIG5.
            sw1.WriteLine("<CurrYrCapGain>" & IIf(LTcg20 > 0, LTcg20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(LTcg20 > 0, LTcg20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "")

            CPlus15 = CPlus15 + Val(rs.Fields("num1").Value & "")
            CPlus30 = CPlus30 + Val(rs.Fields("num2").Value & "")
            CPlusStcgAppRate = CPlusStcgAppRate + Val(rs.Fields("num3").Value & "")
            CPlusLtcg10 = CPlusLtcg10 + Val(rs.Fields("num4").Value & "")

        Else
            sw1.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sw1.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sw1.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sw1.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            sw1.WriteLine("<CurrYrCapGain>" & IIf(LTcg20 > 0, LTcg20, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        sw1.WriteLine("</InLtcg20Per>")

        ' total curr yr loss
        sw1.WriteLine("<TotLossSetOff>")
        sw1.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        sw1.WriteLine("<StclSetoff15Per>" & CStr(CPlus15) & "</StclSetoff15Per>")
        sw1.WriteLine("<StclSetoff30Per>" & CStr(CPlus30) & "</StclSetoff30Per>")
        sw1.WriteLine("<StclSetoffAppRate>" & CStr(CPlusStcgAppRate) & "</StclSetoffAppRate>")
        sw1.WriteLine("<LtclSetOff10Per>" & CStr(CPlusLtcg10) & "</LtclSetOff10Per>")
        sw1.WriteLine("<LtclSetOff20Per>" & CStr(CPlusLtcg20) & "</LtclSetOff20Per>")
        sw1.WriteLine("</TotLossSetOff>")

        ' The remaining loss is the absolute loss less the set-offs applied. For example,
        ' STcgapprateT -50000 with set-offs of 20000 and 5000 leaves 25000. A bucket that is not
        ' negative writes 0.
        sw1.WriteLine("<LossRemainSetOff>")
        sw1.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        sw1.WriteLine("<StclSetoff15Per>" & IIf(STcg15 < 0, STcg15 * -1 - CPlus15, 0) & "</StclSetoff15Per>")
        sw1.WriteLine("<StclSetoff30Per>" & IIf(STcg30 < 0, STcg30 * -1 - CPlus30, 0) & "</StclSetoff30Per>")
        sw1.WriteLine("<StclSetoffAppRate>" & IIf(STcgapprateT < 0, STcgapprateT * -1 - CPlusStcgAppRate, 0) & "</StclSetoffAppRate>")
        sw1.WriteLine("<LtclSetOff10Per>" & IIf(LTcg10 < 0, LTcg10 * -1 - CPlusLtcg10, 0) & "</LtclSetOff10Per>")
        sw1.WriteLine("<LtclSetOff20Per>" & IIf(LTcg20 < 0, LTcg20 * -1 - CPlusLtcg20, 0) & "</LtclSetOff20Per>")
        sw1.WriteLine("</LossRemainSetOff>")
        sw1.WriteLine("</CurrYrLosses>")

        ' ret_cgain is opened again to supply the date-range split of gains for each rate.
        rs.Open("select * from ret_cgain where code = '" & CodeSql & "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        sw1.WriteLine("<AccruOrRecOfCG>")
        sw1.WriteLine("<ShortTermUnder15Per>")
        sw1.WriteLine("<DateRange>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
            ' From 2017 the first period is written only when its value is positive and as 0
            ' otherwise, so -200 becomes 0 and 1500 stays 1500. The later periods are written raw,
            ' and a DBNull gives an empty element through ToString.
            sw1.WriteLine("<Upto15Of6>" & IIf(Val(rs.Fields("Fig_s1_5").Value.ToString & "") > 0, rs.Fields("Fig_s1_5").Value.ToString, 0) & "</Upto15Of6> ")
        End If
        sw1.WriteLine("<Upto15Of9>" & rs.Fields("Fig_s1_1").Value.ToString & "</Upto15Of9> ")
        sw1.WriteLine("<Up16Of9To15Of12>" & rs.Fields("Fig_s1_2").Value.ToString & "</Up16Of9To15Of12> ")
        sw1.WriteLine("<Up16Of12To15Of3>" & rs.Fields("Fig_s1_3").Value.ToString & "</Up16Of12To15Of3> ")
        sw1.WriteLine("<Up16Of3To31Of3>" & rs.Fields("Fig_s1_4").Value.ToString & "</Up16Of3To31Of3> ")
        sw1.WriteLine("</DateRange>")
        sw1.WriteLine("</ShortTermUnder15Per>")

        ' The 30 percent date ranges are always zeros.
        sw1.WriteLine(" <ShortTermUnder30Per>")
        sw1.WriteLine(" <DateRange>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
            sw1.WriteLine("<Upto15Of6>0</Upto15Of6> ")
        End If
        sw1.WriteLine("<Upto15Of9>" & CStr(0) & "</Upto15Of9>")
        sw1.WriteLine("<Up16Of9To15Of12>" & CStr(0) & "</Up16Of9To15Of12> ")
        sw1.WriteLine("<Up16Of12To15Of3>" & CStr(0) & "</Up16Of12To15Of3> ")
        sw1.WriteLine("<Up16Of3To31Of3>" & CStr(0) & "</Up16Of3To31Of3> ")
        sw1.WriteLine("</DateRange>")
        sw1.WriteLine("</ShortTermUnder30Per>")

        ' The applicable-rate ranges use Fig_s1_c for the first period and Fig_s1 to Fig_s4 for
        ' the rest.
        sw1.WriteLine(" <ShortTermUnderAppRate>")
        sw1.WriteLine(" <DateRange>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
            sw1.WriteLine("<Upto15Of6>" & IIf(Val(rs.Fields("Fig_s1_c").Value.ToString & "") > 0, rs.Fields("Fig_s1_c").Value.ToString, 0) & "</Upto15Of6> ")
        End If
        sw1.WriteLine("<Upto15Of9>" & rs.Fields("Fig_s1").Value.ToString & "</Upto15Of9> ")
        sw1.WriteLine("<Up16Of9To15Of12>" & rs.Fields("Fig_s2").Value.ToString & "</Up16Of9To15Of12> ")
        sw1.WriteLine("<Up16Of12To15Of3>" & rs.Fields("Fig_s3").Value.ToString & "</Up16Of12To15Of3> ")
        sw1.WriteLine("<Up16Of3To31Of3>" & rs.Fields("Fig_s4").Value.ToString & " </Up16Of3To31Of3> ")
        sw1.WriteLine("</DateRange>")

        sw1.WriteLine("</ShortTermUnderAppRate>")
        ' The 10 percent long-term ranges use the Fig_l1_ columns, and the 20 percent ranges use
        ' Fig_l1_c and Fig_l1 to Fig_l4.
        sw1.WriteLine(" <LongTermUnder10Per>")
        sw1.WriteLine(" <DateRange>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
            sw1.WriteLine("<Upto15Of6>" & IIf(Val(rs.Fields("Fig_l1_5").Value.ToString & "") > 0, rs.Fields("Fig_l1_5").Value.ToString, 0) & "</Upto15Of6> ")
        End If
        sw1.WriteLine("<Upto15Of9>" & rs.Fields("Fig_l1_1").Value.ToString & "</Upto15Of9> ")
        sw1.WriteLine("<Up16Of9To15Of12>" & rs.Fields("Fig_l1_2").Value.ToString & "</Up16Of9To15Of12> ")
        sw1.WriteLine("<Up16Of12To15Of3>" & rs.Fields("Fig_l1_3").Value.ToString & "</Up16Of12To15Of3> ")
        sw1.WriteLine("<Up16Of3To31Of3>" & rs.Fields("Fig_l1_4").Value.ToString & "</Up16Of3To31Of3> ")

        sw1.WriteLine("</DateRange>")
        sw1.WriteLine("</LongTermUnder10Per>")
        sw1.WriteLine(" <LongTermUnder20Per>")
        sw1.WriteLine(" <DateRange>")
        If Val(Mid(mdMain.GlYear, 1, 4)) >= 2017 Then
            sw1.WriteLine("<Upto15Of6>" & IIf(Val(rs.Fields("Fig_l1_c").Value.ToString & "") > 0, rs.Fields("Fig_l1_c").Value.ToString, 0) & "</Upto15Of6> ")
        End If
        sw1.WriteLine("<Upto15Of9>" & rs.Fields("Fig_l1").Value.ToString & "</Upto15Of9> ")
        sw1.WriteLine("<Up16Of9To15Of12>" & rs.Fields("Fig_l2").Value.ToString & "</Up16Of9To15Of12> ")
        sw1.WriteLine("<Up16Of12To15Of3>" & rs.Fields("Fig_l3").Value.ToString & "</Up16Of12To15Of3> ")
        sw1.WriteLine("<Up16Of3To31Of3>" & rs.Fields("Fig_l4").Value.ToString & "</Up16Of3To31Of3> ")

        sw1.WriteLine("</DateRange>")
        sw1.WriteLine("</LongTermUnder20Per>")
        sw1.WriteLine("</AccruOrRecOfCG>")
        ' ScheduleCG closes here. Every element opened in this method is closed before this line.
        sw1.WriteLine("</ScheduleCG>")
        rs.Close()
        Finally
        ' Closing the writer flushes its buffer and also closes the FileStream it wraps.
        sw1.Close()
        End Try
    End Sub
End Class

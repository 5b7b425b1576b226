' Builds the capital-gains schedule of an XML return for the party in Glcode and appends it, tag
' by tag, to the file ClientPath & "_Dup". Data comes from single rows of the efile table, keyed
' by code and a type string, and from the ret_cgain row. The method writes the short-term part,
' then the long-term part, then deduction claims, the current-year loss set-off tables and the
' accrual-by-period table, and finally copies stored LTCG112A text after the closing ScheduleCG
' tag. As each gain section is written, its gain is added to a running total for one rate bucket,
' and the set-off tables read those totals, so the sections must keep their order. The first four
' characters of GlYear switch tags on and off, and the two recordsets are reused throughout, so
' each must be closed before it is opened again.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Math
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Takes no arguments and returns nothing. It reads Glcode, GlYear, ClientPath and con from the
    ''' enclosing class, and its effects are the lines appended to the file plus the values it
    ''' assigns to CFIG1 to CFIG5 in the set-off section.
    ''' </summary>
    Private Sub CapGain_2019()

        Dim FS As FileStream
        ' Gain from the OLDCAP1 row (txt4). It is kept apart from ln10 and added only where it
        ' appears below: TotalLTCG, IncChargeableHeadCapGain, and the LTCG_PER_10 CurrYearIncome
        ' and CurrYrCapGain. It is not added to CFIG4.
        Dim ln10Sec112 As Double = 0
        ' Total of num3 over all L_2015_DEEM rows. It is filled only when the year prefix is 2015
        ' or more, and otherwise stays 0. It is subtracted from the SaleofAssetNA figures and
        ' added to TotalAmtDeemedLtcg.
        Dim deemdLtcg As Double = 0
        Dim rs As ADODB.Recordset
        Dim rs1 As ADODB.Recordset
        ' Short-term counterpart of deemdLtcg, summed from S_2015_DEEM rows. It is subtracted from
        ' the SaleOnOtherAssets figures and added to TotalAmtDeemedStcg.
        Dim deemdStcg As Double = 0
        ' Brought-forward set-off amounts read from the BCap2014 rows in the set-off section. Each
        ' is summed across the income buckets, written as-is in TotLossSetOff, and then subtracted
        ' from the current-year loss in LossRemainSetOff.
        Dim StLossLy, stLossLy30p, StLossSallYear, LtclLossLastYear, Ltcl20LastYr As Double
        Dim sectionCode As String
        Dim SW As StreamWriter
        ' Five pass-through amounts from the PTIINC row (num1 to num5, in this order). ln20n feeds
        ' the 15 per cent pass-through tag and StLn10. ln10UsDTAAn is subtracted from the
        ' other-asset STCG figures and reported as the applicable-rate pass-through.
        ' ln20UsDTAAApp2n goes into the 112A pass-through and ln10. ln20UsDTAA2n is subtracted
        ' from the SaleofAssetNA figures and reported at 20 per cent.
        Dim ln10n, ln20n, ln10UsDTAAn, ln20UsDTAAApp2n, ln20UsDTAA2n As Double
        ' Running short-term gain for the 15 per cent bucket. It is built from the NCAP2 gain plus
        ' ln20n. A negative total is a loss, reported as a positive number in LOSS_TO_BE_SET_OFF.
        Dim StLn10 As Double = 0
        ' Short-term total for the 30 per cent bucket. Nothing in this method adds to it, so every
        ' tag derived from it comes out as 0.
        Dim StLn20 As Double = 0
        ' Running short-term total at the applicable rate. It collects the Cap2014_1 gain, fig_2f,
        ' fig_3255 and fig_643. Its sign decides whether it appears as income (InStcgAppRate) or
        ' as a loss to set off.
        Dim StLoss As Double = 0
        ' Long-term 10 per cent total, built from the 112A gain fig_3e plus ln20UsDTAAApp2n.
        Dim ln10 As Double = 0
        ' Long-term 20 per cent total. It collects the Cap2014_2 gain, the slump-sale gain, the
        ' bonds gain, fig_2e and fig_3385.
        Dim ln20 As Double = 0
        ' Sum of num1 over every Cap2014_4 row, written as TotDeductClaim. In the later-year
        ' branch it also counts rows whose section matches no tag.
        Dim exmpTotalSum As Double
        Dim strExmpType As String
        ' Doubles each single quote in the trimmed code so that it stays inside the quoted literal
        ' of every query string built below. For example, A'B becomes A''B. Every query in the
        ' method uses this value, never Glcode directly.
        Dim codeSql As String = Replace(Trim(Glcode), "'", "''")

        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count. The RecordCount > 0
        ' tests throughout depend on this; a server cursor can report -1.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ln10n = 0 : ln20n = 0 : ln10UsDTAAn = 0 : ln20UsDTAAApp2n = 0 : ln20UsDTAA2n = 0
        ' Only the first PTIINC row is read. With no row, the five amounts stay 0.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'PTIINC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ln10n = Val(rs.Fields("num1").Value & "")
            ln20n = Val(rs.Fields("num2").Value & "")
            ln10UsDTAAn = Val(rs.Fields("num3").Value & "")
            ln20UsDTAAApp2n = Val(rs.Fields("num4").Value & "")
            ln20UsDTAA2n = Val(rs.Fields("num5").Value & "")
        End If

        ' The recordset has to be closed here, because ADO refuses to open a recordset that is
        ' already open, and rs is reopened for Cap2014_1 further down.
        rs.Close()

        rs1 = New ADODB.Recordset
        ' Same client cursor as rs, so that rs1.RecordCount can be relied on in the many
        ' sub-queries below.
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' FileMode.Append creates the file if it is missing and otherwise positions at its end.
        ' Each call therefore adds another schedule after whatever the file already holds.
        FS = New FileStream(ClientPath & "_Dup", FileMode.Append)
        SW = New StreamWriter(FS)
        ' The Finally block closes the writer even when a query or field read throws. Opens and
        ' reads before this point are outside the Try.
        Try
        sectionCode = ""

        ' Mid takes the first four characters of GlYear and Val turns them into a number. For
        ' example, "2019-20" gives 2019. Every year test in the method uses this same expression.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' A SUM query without GROUP BY returns exactly one row. When no row matches, the sum
            ' is Null, and Val(Null & "") then gives 0.
            rs1.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveLast()
                deemdLtcg = Val(rs1.Fields("ttt").Value & "")
            End If
            rs1.Close()

            rs1.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                rs1.MoveLast()
                deemdStcg = Val(rs1.Fields("ttt").Value & "")
            End If
            rs1.Close()
        End If

        ' Opens ScheduleCG and ShortTermCapGain. They are closed at the end of the short-term
        ' block and just before the LTCG112A text.
        SW.WriteLine("<ScheduleCG>")
        SW.WriteLine("<ShortTermCapGain>")

        ' Short-term sale of land or building, taken from a single Cap2014_1 row whose num1 to
        ' num10 map in order onto the tags below. If the row is missing, the whole SaleofLandBuild
        ' element is left out.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then

            SW.WriteLine("<SaleofLandBuild>")
            SW.WriteLine("<SaleofLandBuildDtls>")
            SW.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            SW.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            SW.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            SW.WriteLine("<Balance>" & Val(rs.Fields("num8").Value & "") & "</Balance>")
            SW.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet receives the same writer, so whatever it writes lands between the opening
            ' ExemptionOrDednUs54 tag and ExemptionGrandTotal. The first argument (1 here, 2, 5
            ' and 6 elsewhere) selects the set to write.
            FillExDet(1, SW)
            SW.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
            SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' num10 is the net short-term gain of this sale. It goes into the applicable-rate
            ' bucket, so a negative num10 lowers StLoss toward a reportable loss.
            StLoss = StLoss + Val(rs.Fields("num10").Value & "")

            ' Buyer rows marked 'S' belong under the short-term sale. The long-term block repeats
            ' this loop with 'L'.
            rs1.Open("select * from efile where code = '" & codeSql & "' and type = 'CAP_H_B' and new1 = 'S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


            ' With no buyer rows, the TrnsfImmblPrprty wrapper is omitted entirely rather than
            ' written empty.
            If rs1.RecordCount > 0 Then
                SW.WriteLine("<TrnsfImmblPrprty>")
                While Not rs1.EOF
                    SW.WriteLine("<TrnsfImmblPrprtyDtls>")
                    ' SecurityElement.Escape replaces characters such as & and < in the free-text
                    ' name and address, so they do not break the XML. The other buyer fields are
                    ' written as stored, without escaping.
                    SW.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rs1.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    ' The PAN tag is written only when txt2 holds something other than spaces.
                    If Not Trim(rs1.Fields("txt2").Value & "") = "" Then
                        SW.WriteLine("<PANofBuyer>" & rs1.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    SW.WriteLine("<PercentageShare>" & rs1.Fields("txt3").Value & "</PercentageShare>")
                    SW.WriteLine("<Amount>" & rs1.Fields("num1").Value & "</Amount>")
                    SW.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rs1.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    SW.WriteLine("<PinCode>" & rs1.Fields("txt4").Value & "</PinCode>")
                    SW.WriteLine("</TrnsfImmblPrprtyDtls>")

                    rs1.MoveNext()
                End While

                SW.WriteLine("</TrnsfImmblPrprty>")
            End If
            rs1.Close()
            SW.WriteLine("</SaleofLandBuildDtls>")
            SW.WriteLine("</SaleofLandBuild>")

        End If


        rs.Close()
        ' Short-term slump sale is always written with zero figures; no table is read for it.
        SW.WriteLine("<SlumpSaleInStcg>")
        SW.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
        SW.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
        SW.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
        SW.WriteLine("</SlumpSaleInStcg>")


        ' The STT-paid equity or fund sale is spread over two rows. NCAP1 supplies consideration
        ' and costs, and NCAP2, opened inside this branch, supplies the totals and the gain. The
        ' element is written only when NCAP1 exists.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then

            SW.WriteLine("<EquityMFonSTT>")
            SW.WriteLine("<MFSectionCode>1A</MFSectionCode>")

            SW.WriteLine("<EquityMFonSTTDtls>")
            SW.WriteLine("<FullConsideration>" & Val(rs.Fields("txt1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(rs.Fields("txt2").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(rs.Fields("txt3").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num1").Value & "") & "</ExpOnTrans>")

            ' NCAP1 must be closed before rs can be reopened on NCAP2. After this line the
            ' remaining fields of the element come from NCAP2.
            rs.Close()

            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            SW.WriteLine("<TotalDedn>" & Val(rs.Fields("txt1").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")

            SW.WriteLine("<BalanceCG>" & Val(rs.Fields("txt2").Value & "") & "</BalanceCG>")
            SW.WriteLine("<LossSec94of7Or94of8>" & Val(rs.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")


            SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' The NCAP2 gain num1 is what fills the 15 per cent short-term bucket.
            StLn10 = StLn10 + Val(rs.Fields("num1").Value & "")
            SW.WriteLine("</EquityMFonSTTDtls>")
            SW.WriteLine("</EquityMFonSTT>")

        End If

        ' Closes NCAP2 when the branch ran, or NCAP1 when NCAP1 had no rows.
        rs.Close()


        ' Both NRI elements are written with zeros only. From a year prefix of 2018, four extra
        ' unquoted-share fields are added.
        SW.WriteLine("<NRITransacSec48Dtl>")
        SW.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        SW.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        SW.WriteLine("</NRITransacSec48Dtl>")
        SW.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            SW.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            SW.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            SW.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            SW.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If

        SW.WriteLine("<FullConsideration>0</FullConsideration>")
        SW.WriteLine("<DeductSec48>")
        SW.WriteLine("<AquisitCost>0</AquisitCost>")
        SW.WriteLine("<ImproveCost>0</ImproveCost>")
        SW.WriteLine("<ExpOnTrans>0</ExpOnTrans>")

        SW.WriteLine("<TotalDedn>0</TotalDedn>")
        SW.WriteLine("</DeductSec48>")

        SW.WriteLine("<BalanceCG>0</BalanceCG>")
        SW.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")

        SW.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        SW.WriteLine("</NRISecur115AD>")

        ' Every fig_ field below comes from the first ret_cgain row; with no row RowFieldVal gives 0.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' For a year prefix of 2018 or more, the first SHR_OTH row supplies the unquoted-share
        ' figures. txt1 is repeated into the first three tags, and the fourth is txt2 minus
        ' ln10UsDTAAn.
        SW.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            rs1.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


            If rs1.RecordCount > 0 Then
                SW.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs1.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                SW.WriteLine("<FairMrktValueUnqshr>" & Val(rs1.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                SW.WriteLine("<FullValueConsdSec50CA>" & Val(rs1.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                ' For example, txt2 = 50000 and ln10UsDTAAn = 5000 write 45000. With no SHR_OTH
                ' row, zeros are written instead.
                SW.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs1.Fields("txt2").Value & "") - ln10UsDTAAn & "</FullValueConsdOthUnqshr>")

            Else
                SW.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                SW.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                SW.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                SW.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")


            End If
            rs1.Close()
        End If
        ' The consideration is reduced by the deemed short-term gain and by the pass-through
        ' amount, since both are reported in their own tags further down. For example, fig_607 =
        ' 100000, deemdStcg = 20000 and ln10UsDTAAn = 5000 give 75000. The same two deductions are
        ' applied to BalanceCG and CapgainonAssets.
        SW.WriteLine("<FullConsideration>" & RowFieldVal(rs, "fig_607") - deemdStcg - ln10UsDTAAn & "</FullConsideration>")
        SW.WriteLine("<DeductSec48>")
        SW.WriteLine("<AquisitCost>" & RowFieldVal(rs, "fig_609") & "</AquisitCost>")
        SW.WriteLine("<ImproveCost>" & RowFieldVal(rs, "fig_610") & "</ImproveCost>")
        SW.WriteLine("<ExpOnTrans>" & RowFieldVal(rs, "fig_611") & "</ExpOnTrans>")
        SW.WriteLine("<TotalDedn>" & RowFieldVal(rs, "fig_biv") & "</TotalDedn>")
        SW.WriteLine("</DeductSec48>")
        SW.WriteLine("<BalanceCG>" & RowFieldVal(rs, "fig_616") - deemdStcg - ln10UsDTAAn & "</BalanceCG>")
        SW.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(rs, "fig_947") & "</LossSec94of7Or94of8>")

        ' fig_643 appears here only when the prefix is 2016 or more. Otherwise it is written later
        ' as DeemedStcgOnAssets, so it is reported in exactly one of the two places.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            SW.WriteLine("<DeemedSTCGDeprAsset>" & RowFieldVal(rs, "fig_643") & "</DeemedSTCGDeprAsset>")
        End If

        SW.WriteLine("<ExemptionOrDednUs54>")
        ' Selector 6 picks the exemption details for this other-assets section.
        FillExDet(6, SW)
        SW.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3250") & "</ExemptionGrandTotal>")
        SW.WriteLine("</ExemptionOrDednUs54>")
        ' From 2018 the reported gain also includes fig_643. For example, fig_2f = 60000,
        ' deemdStcg = 10000, ln10UsDTAAn = 0 and fig_643 = 4000 give 54000 from 2018 onward and
        ' 50000 before.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            SW.WriteLine("<CapgainonAssets>" & RowFieldVal(rs, "fig_2f") - deemdStcg - ln10UsDTAAn & "</CapgainonAssets>")
        Else
            SW.WriteLine("<CapgainonAssets>" & RowFieldVal(rs, "fig_2f") - deemdStcg - ln10UsDTAAn + RowFieldVal(rs, "fig_643") & "</CapgainonAssets>")
        End If
        SW.WriteLine("</SaleOnOtherAssets>")

        ' StLoss takes fig_2f as stored, without the deductions or the fig_643 added in the tag
        ' above. fig_643 is added to StLoss separately further down.
        StLoss = StLoss + RowFieldVal(rs, "fig_2f")
        ' Before 2015 only a zero deemed gain (fig_3255) can be written. A nonzero value shows a
        ' message and the End statement stops the whole program at once.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If RowFieldVal(rs, "fig_3255") = 0 Then
                SW.WriteLine("<AmtDeemedCGSec54Dtls>")
                SW.WriteLine("<ExemptionOrDednUs54>")
                SW.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3255") & "</ExemptionGrandTotal>")
                SW.WriteLine("</ExemptionOrDednUs54>")
                SW.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If
        Else

            ' This first query only tests whether any S_2015_DEEM row exists; it decides the Y or
            ' N flag. The detail rows are then re-queried and split by txt2 into non-'54B' and
            ' '54B', each ordered by num1.
            rs1.Open("select * from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs1.RecordCount > 0 Then
                rs1.Close()
                rs1.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                ' The flag is Y whenever any deemed row exists, even if every row is '54B' and the
                ' UnutilizedCg list ends up empty.
                SW.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                If rs1.RecordCount > 0 Then
                rs1.MoveFirst()
                SW.WriteLine("<UnutilizedCg>")
                While Not rs1.EOF
                    SW.WriteLine("<UnutilizedCgPrvYrDtls>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are written, whatever longer text the
                    ' field holds.
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    SW.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rs1.MoveNext()
                End While
                SW.WriteLine("</UnutilizedCg>")
                End If

                rs1.Close()

                ' The '54B' rows go into the separate construction element. Only the first such
                ' row is written, even when several exist.
                rs1.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    SW.WriteLine("<UnutilizedCgConst>")
                    SW.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    SW.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("</UnutilizedCgConst>")

                End If
            Else
                SW.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' Closes whichever query rs1 last opened, either the '54B' query or, when the flag was
            ' N, the existence test.
            rs1.Close()
            If Not RowFieldVal(rs, "fig_3255") = 0 Then
                ' AmtDeemedStcg is written only for a nonzero fig_3255, but the check just below
                ' then shows the message and stops the program for that same case.
                SW.WriteLine("<AmtDeemedStcg>" & RowFieldVal(rs, "fig_3255") & "</AmtDeemedStcg>")
            End If

            ' For example, fig_3255 = 0 and deemdStcg = 20000 give 20000.
            SW.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(rs, "fig_3255") + deemdStcg & "</TotalAmtDeemedStcg>")
            ' The total pass-through short-term gain is the 15 per cent part (ln20n) plus the
            ' applicable-rate part (ln10UsDTAAn). The 30 per cent part is always 0. Both parts are
            ' also written separately below.
            SW.WriteLine("<PassThrIncNatureSTCG>" & ln20n + ln10UsDTAAn & "</PassThrIncNatureSTCG>")
            SW.WriteLine("<PassThrIncNatureSTCG15Per>" & ln20n & "</PassThrIncNatureSTCG15Per>")
            SW.WriteLine("<PassThrIncNatureSTCG30Per>0</PassThrIncNatureSTCG30Per>")
            SW.WriteLine("<PassThrIncNatureSTCGAppRate>" & ln10UsDTAAn & "</PassThrIncNatureSTCGAppRate>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                SW.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            SW.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")

            ' From 2015 a zero fig_3255 writes the zero grand-total element only before 2018. A
            ' nonzero value again stops the program.
            If RowFieldVal(rs, "fig_3255") = 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    SW.WriteLine("<AmtDeemedCGSec54Dtls>")
                    SW.WriteLine("<ExemptionOrDednUs54>")
                    SW.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3255") & "</ExemptionGrandTotal>")
                    SW.WriteLine("</ExemptionOrDednUs54>")
                    SW.WriteLine("</AmtDeemedCGSec54Dtls>")
                End If
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If

        End If

        StLoss = StLoss + RowFieldVal(rs, "fig_3255")
        ' Before 2016 fig_643 appears under this tag instead of DeemedSTCGDeprAsset.
        If Val(Mid(GlYear, 1, 4)) < 2016 Then
            SW.WriteLine("<DeemedStcgOnAssets>" & RowFieldVal(rs, "fig_643") & "</DeemedStcgOnAssets>")
        End If
        ' fig_643 is always added to the applicable-rate short-term total, whatever the year.
        StLoss = StLoss + RowFieldVal(rs, "fig_643")

        ' TotalSTCG is taken directly from fig_3260; it is not recomputed from the figures written
        ' above.
        SW.WriteLine("<TotalSTCG>" & RowFieldVal(rs, "fig_3260") & "</TotalSTCG>")

        ' Closes the ret_cgain row that every fig_ lookup in the short-term part used.
        rs.Close()

        SW.WriteLine("</ShortTermCapGain>")
        SW.WriteLine("<LongTermCapGain>")

        ' The long-term land or building block mirrors the short-term one, with type Cap2014_2 and
        ' buyer rows marked 'L'. Its gain goes into the 20 per cent bucket.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then

            SW.WriteLine("<SaleofLandBuild>")
            SW.WriteLine("<SaleofLandBuildDtls>")
            SW.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            SW.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            SW.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            SW.WriteLine("<Balance>" & Val(rs.Fields("num8").Value & "") & "</Balance>")
            SW.WriteLine("<ExemptionOrDednUs54>")
            ' Selector 2 picks the long-term land and building exemption details.
            FillExDet(2, SW)
            SW.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
            SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' A negative num10 here lowers ln20 toward a long-term loss.
            ln20 = ln20 + Val(rs.Fields("num10").Value & "")

            rs1.Open("select * from efile where code = '" & codeSql & "' and type = 'CAP_H_B' and new1 = 'L'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs1.RecordCount > 0 Then
                SW.WriteLine("<TrnsfImmblPrprty>")
                While Not rs1.EOF
                    SW.WriteLine("<TrnsfImmblPrprtyDtls>")
                    SW.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rs1.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    If Not Trim(rs1.Fields("txt2").Value & "") = "" Then
                        SW.WriteLine("<PANofBuyer>" & rs1.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    SW.WriteLine("<PercentageShare>" & rs1.Fields("txt3").Value & "</PercentageShare>")
                    SW.WriteLine("<Amount>" & rs1.Fields("num1").Value & "</Amount>")
                    SW.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rs1.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    SW.WriteLine("<PinCode>" & rs1.Fields("txt4").Value & "</PinCode>")
                    SW.WriteLine("</TrnsfImmblPrprtyDtls>")


                    rs1.MoveNext()
                End While
                SW.WriteLine("</TrnsfImmblPrprty>")
            End If

            rs1.Close()
            SW.WriteLine("</SaleofLandBuildDtls>")
            SW.WriteLine("</SaleofLandBuild>")

        End If

        rs.Close()




        ' The long-term slump sale is read from a CG_2014_B row, using txt17 to txt20 and date1.
        ' date1 is passed through Val like the other amounts and is taken as the gain. With no
        ' row, a zero-filled element is written instead.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            SW.WriteLine("<SlumpSaleInLtcg>")
            SW.WriteLine("<FullConsideration>" & Val(rs.Fields("txt17").Value & "") & "</FullConsideration>")

            SW.WriteLine("<NetWorthOfDivision>" & Val(rs.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
            SW.WriteLine("<SlumpBalance>" & Val(rs.Fields("txt19").Value & "") & "</SlumpBalance>")
            ' Before 2020 the deduction sits inside ExemptionOrDednUs54. From 2020 it is a single
            ' DeductionUnderSec54 tag. The zero-filled else branch follows the same rule.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<ExemptionOrDednUs54>")
                SW.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("txt20").Value & "") & "</ExemptionGrandTotal>")
                SW.WriteLine("</ExemptionOrDednUs54>")
            Else
                SW.WriteLine("<DeductionUnderSec54>" & Val(rs.Fields("txt20").Value & "") & "</DeductionUnderSec54>")
            End If
            SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("date1").Value & "") & "</CapgainonAssets>")
            SW.WriteLine("</SlumpSaleInLtcg>")

            ' The slump-sale gain is added to the 20 per cent bucket.
            ln20 = ln20 + Val(rs.Fields("date1").Value & "")
        Else
            SW.WriteLine("<SlumpSaleInLtcg>")
            SW.WriteLine("<FullConsideration>0</FullConsideration>")
            SW.WriteLine("<NetWorthOfDivision>0</NetWorthOfDivision>")
            SW.WriteLine("<SlumpBalance>0</SlumpBalance>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<ExemptionOrDednUs54>")
                SW.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
                SW.WriteLine("</ExemptionOrDednUs54>")
            Else
                SW.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
            End If

            SW.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
            SW.WriteLine("</SlumpSaleInLtcg>")
        End If

        rs.Close()

        ' Bonds and debentures come from a Cap2014_3 row whose num1 to num8 map in order onto the
        ' tags.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then


            SW.WriteLine("<SaleofBondsDebntr>")
            SW.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")


            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(rs.Fields("num2").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(rs.Fields("num3").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num4").Value & "") & "</ExpOnTrans>")

            SW.WriteLine("<TotalDedn>" & Val(rs.Fields("num5").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")

            SW.WriteLine("<BalanceCG>" & Val(rs.Fields("num6").Value & "") & "</BalanceCG>")

            ' From 2020 neither the deduction nor the gain tag is written, but num8 is still added
            ' to ln20 below.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<DeductionUnderSec54>" & Val(rs.Fields("num7").Value & "") & "</DeductionUnderSec54>")
            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num8").Value & "") & "</CapgainonAssets>")
            End If
            ln20 = ln20 + Val(rs.Fields("num8").Value & "")
            SW.WriteLine("</SaleofBondsDebntr>")

        End If


        rs.Close()

        ' An OLDCAP1 row fills the Proviso112 element with section code 22. BalanceCG is computed
        ' as txt1 minus txt2, not read. For example, txt1 = 90000 and txt2 = 30000 give 60000.
        ' With no row, the element is still written with zeros.
        rs1.Open("select * from efile where code = '" & codeSql & "' and type = 'OLDCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs1.RecordCount > 0 Then
            SW.WriteLine("<Proviso112Applicable>")
            SW.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            SW.WriteLine("<Proviso112Applicabledtls>")
            SW.WriteLine("<FullConsideration>" & Val(rs1.Fields("txt1").Value & "") & "</FullConsideration>")

            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(rs1.Fields("txt2").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>0</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>0</ExpOnTrans>")

            SW.WriteLine("<TotalDedn>" & Val(rs1.Fields("txt2").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")
            SW.WriteLine("<BalanceCG>" & Val(rs1.Fields("txt1").Value & "") - Val(rs1.Fields("txt2").Value & "") & "</BalanceCG>")
            SW.WriteLine("<DeductionUs54F>" & Val(rs1.Fields("txt3").Value & "") & "</DeductionUs54F>")
            SW.WriteLine("<CapgainonAssets>" & Val(rs1.Fields("txt4").Value & "") & "</CapgainonAssets>")
            SW.WriteLine("</Proviso112Applicabledtls>")

            SW.WriteLine("</Proviso112Applicable>")
            ' Holds the Proviso112 gain for the later LTCG totals. It is not added to ln10 or
            ' ln20.
            ln10Sec112 = Val(rs1.Fields("txt4").Value & "")
        Else
            SW.WriteLine("<Proviso112Applicable>")
            SW.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            SW.WriteLine("<Proviso112Applicabledtls>")
            SW.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")

            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & 0 & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & 0 & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & 0 & "</ExpOnTrans>")

            SW.WriteLine("<TotalDedn>" & 0 & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")
            SW.WriteLine("<BalanceCG>" & 0 & "</BalanceCG>")

            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<DeductionUnderSec54>" & 0 & "</DeductionUnderSec54>")
            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
            End If
            SW.WriteLine("</Proviso112Applicabledtls>")

            SW.WriteLine("</Proviso112Applicable>")
        End If

        rs1.Close()



        ' The 112A equity-share figures come from the ret_cgain row. The whole element is skipped
        ' when there is none. From 2020 only the gain tag remains inside it.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            SW.WriteLine("<SaleOfEquityShareUs112A>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_3355").Value & "") & "</FullConsideration>")
                SW.WriteLine("<DeductSec48Sec112A>")
                SW.WriteLine("<CostOfAquisitionWoInd>" & Val(rs.Fields("fig_bi").Value & "") & "</CostOfAquisitionWoInd>")
                ' When an N_2019_Sha row exists, it supplies the cost and the two values compared
                ' below. Without one, all four tags repeat fig_bi.
                rs1.Open("select * from efile  where code  = '" & codeSql & "' and  type = 'N_2019_Sha'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    SW.WriteLine("<AquisitCost>" & Val(rs1.Fields("txt1").Value & "") & "</AquisitCost>")
                    ' LTCAAcquiredBf takes the smaller of txt2 and txt3. For example, txt2 = 40000
                    ' and txt3 = 55000 give 40000. When the two are equal, txt3 is written, which
                    ' is the same amount.
                    If Val(rs1.Fields("txt2").Value & "") < Val(rs1.Fields("txt3").Value & "") Then
                        SW.WriteLine("<LTCAAcquiredBf>" & Val(rs1.Fields("txt2").Value & "") & "</LTCAAcquiredBf>")
                    Else
                        SW.WriteLine("<LTCAAcquiredBf>" & Val(rs1.Fields("txt3").Value & "") & "</LTCAAcquiredBf>")
                    End If
                    SW.WriteLine("<FairMarketValue>" & Val(rs1.Fields("txt2").Value & "") & "</FairMarketValue>")
                    SW.WriteLine("<FullValueConsdrtn>" & Val(rs1.Fields("txt3").Value & "") & "</FullValueConsdrtn>")
                Else
                    SW.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_bi").Value & "") & "</AquisitCost>")
                    SW.WriteLine("<LTCAAcquiredBf>" & Val(rs.Fields("fig_bi").Value & "") & "</LTCAAcquiredBf>")
                    SW.WriteLine("<FairMarketValue>" & Val(rs.Fields("fig_bi").Value & "") & "</FairMarketValue>")
                    SW.WriteLine("<FullValueConsdrtn>" & Val(rs.Fields("fig_bi").Value & "") & "</FullValueConsdrtn>")
                End If
                rs1.Close()
                SW.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_bii").Value & "") & "</ImproveCost>")
                SW.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
                SW.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_3360").Value & "") & "</TotalDedn>")
                SW.WriteLine("</DeductSec48Sec112A>")
                SW.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_3365").Value & "") & "</BalanceCG>")
            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<DeductionUnderSec54>" & Val(rs.Fields("fig_3d").Value & "") & "</DeductionUnderSec54>")
            End If
            SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            ' The 112A gain fig_3e is what fills the 10 per cent long-term bucket.
            ln10 = ln10 + Val(rs.Fields("fig_3e").Value & "")
            SW.WriteLine("</SaleOfEquityShareUs112A>")


        End If
        rs.Close()


        ' The NRI proviso element is always zero-filled. Which tags appear depends on the year:
        ' before 2020 the first two, and before 2015 the listed and unlisted lines.
        SW.WriteLine("<NRIProvisoSec48>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            SW.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        End If
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            SW.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
        End If
        SW.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            SW.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            SW.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        SW.WriteLine("</NRIProvisoSec48>")

        ' The NRI 112A element is zero-filled. From 2020 only its CapgainonAssets tag is written.
        SW.WriteLine("<NRISaleOfEquityShareUs112A>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            SW.WriteLine("<FullConsideration>0</FullConsideration>")

            SW.WriteLine("<DeductSec48Sec112A>")
            SW.WriteLine("<CostOfAquisitionWoInd>0</CostOfAquisitionWoInd>")
            SW.WriteLine("<AquisitCost>0</AquisitCost>")
            SW.WriteLine("<LTCAAcquiredBf>0</LTCAAcquiredBf>")
            SW.WriteLine("<FairMarketValue>0</FairMarketValue>")
            SW.WriteLine("<FullValueConsdrtn>0</FullValueConsdrtn>")
            SW.WriteLine("<ImproveCost>0</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>0</TotalDedn>")
            SW.WriteLine("</DeductSec48Sec112A>")

            SW.WriteLine("<BalanceCG>0</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                SW.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
            End If
        End If
        SW.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        SW.WriteLine("</NRISaleOfEquityShareUs112A>")

        ' The ret_cgain row is opened again for the other long-term assets. It stays open through
        ' the deemed-gain and total tags below, which read fig_3385, fig_3390 and fig_3400 from
        ' it.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            SW.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' Same SHR_OTH row as in the short-term part, but here txt3 fills the first three
                ' tags and txt4 minus ln20UsDTAA2n fills the fourth.
                rs1.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


                If rs1.RecordCount > 0 Then
                    SW.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs1.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    SW.WriteLine("<FairMrktValueUnqshr>" & Val(rs1.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    SW.WriteLine("<FullValueConsdSec50CA>" & Val(rs1.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    SW.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs1.Fields("txt4").Value & "") - ln20UsDTAA2n & "</FullValueConsdOthUnqshr>")

                Else
                    SW.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    SW.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    SW.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    SW.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")

                End If
                rs1.Close()

            End If

            ' The long-term counterpart of the short-term deductions: deemdLtcg and the 20 per
            ' cent pass-through amount are taken off consideration, balance and gain. For example,
            ' fig_657 = 200000, deemdLtcg = 30000 and ln20UsDTAA2n = 10000 give 160000.
            SW.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_657").Value & "") - deemdLtcg - ln20UsDTAA2n & "</FullConsideration>")
            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_659").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_660").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")


            SW.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_666").Value & "") - deemdLtcg - ln20UsDTAA2n & "</BalanceCG>")

            SW.WriteLine("<ExemptionOrDednUs54>")
            ' Selector 5 picks the exemption details for this section.
            FillExDet(5, SW)
            SW.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")

            SW.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_2e").Value & "") - deemdLtcg - ln20UsDTAA2n & "</CapgainonAssets>")
            ' ln20 receives fig_2e as stored, without the two deductions applied in the tag above.
            ln20 = ln20 + Val(rs.Fields("fig_2e").Value & "")
            SW.WriteLine("</SaleofAssetNA>")
        End If


        ' Before 2015 fig_3385 goes in a plain ExemptionOrDednUs54 element. From 2015 the flag,
        ' the unutilized-gain lists and the deemed and pass-through totals are written instead.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            SW.WriteLine("<ExemptionOrDednUs54>")
            SW.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3385") & "</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
        Else


            ' This query only tests whether any L_2015_DEEM row exists, which decides the Y or N
            ' flag.
            rs1.Open("select * from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            ' As in the short-term block, the flag here is written before the detail, and the
            ' non-'54B' list is guarded by its own RecordCount check.
            If rs1.RecordCount > 0 Then
                rs1.Close()
                SW.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")

                rs1.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    SW.WriteLine("<UnutilizedCg>")
                    While Not rs1.EOF
                        SW.WriteLine("<UnutilizedCgPrvYrDtls>")
                        SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        SW.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                        SW.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        SW.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                        SW.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                        SW.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rs1.MoveNext()
                    End While
                    SW.WriteLine("</UnutilizedCg>")
                End If

                rs1.Close()

                rs1.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

                If rs1.RecordCount > 0 Then
                    rs1.MoveFirst()
                    ' As in the short-term part, only the first '54B' row is written into the
                    ' construction element.
                    SW.WriteLine("<UnutilizedCgConst>")
                    SW.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & rs1.Fields("txt2").Value & "" & "</SectionClmd>")
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    SW.WriteLine("<AmtUtilized>" & rs1.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & rs1.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                SW.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            ' Closes either the '54B' query or, when the flag was N, the existence test.
            rs1.Close()

            If Not RowFieldVal(rs, "fig_3385") = 0 Then
                SW.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(rs, "fig_3385") & "</AmtDeemedLtcg>")
            End If
            ' For example, fig_3385 = 5000 and deemdLtcg = 30000 give 35000.
            SW.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(rs, "fig_3385") + deemdLtcg & "</TotalAmtDeemedLtcg>")
            ' The total long-term pass-through is the 112A part plus the 20 per cent part. From
            ' 2020 the 112A part is also written on its own, and the 10 per cent part is always 0.
            SW.WriteLine("<PassThrIncNatureLTCG>" & ln20UsDTAAApp2n + ln20UsDTAA2n & "</PassThrIncNatureLTCG>")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                SW.WriteLine("<PassThrIncNatureLTCGUs112A>" & ln20UsDTAAApp2n & "</PassThrIncNatureLTCGUs112A>")
            End If
            SW.WriteLine("<PassThrIncNatureLTCG10Per>" & 0 & "</PassThrIncNatureLTCG10Per>")
            SW.WriteLine("<PassThrIncNatureLTCG20Per>" & ln20UsDTAA2n & "</PassThrIncNatureLTCG20Per>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                SW.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If

            SW.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' The pass-through amounts join the buckets only now, after all gain sections are written,
        ' so the set-off tables below include them. ln20 also takes the deemed long-term gain
        ' fig_3385.
        ln10 = ln10 + ln20UsDTAAApp2n
        StLn10 = StLn10 + ln20n
        ln20 = ln20 + RowFieldVal(rs, "fig_3385")

        ' TotalLTCG is fig_3390 from the row plus the Proviso112 gain, which the row does not
        ' hold.
        SW.WriteLine("<TotalLTCG>" & RowFieldVal(rs, "fig_3390") + ln10Sec112 & "</TotalLTCG>")

        SW.WriteLine("</LongTermCapGain>")

        ' The head total likewise adds ln10Sec112 to fig_3400. This is the last use of the
        ' ret_cgain row before it is closed.
        SW.WriteLine("<IncChargeableHeadCapGain>" & RowFieldVal(rs, "fig_3400") + ln10Sec112 & "</IncChargeableHeadCapGain>")

        rs.Close()
        exmpTotalSum = 0
        SW.WriteLine("<DeducClaimInfo>")




        ' Before 2018 every Cap2014_4 row becomes one generic DeducClaimDtls element. From 2018
        ' the rows are ordered by txt1 and written under a per-section tag.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then


            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()

                Do While Not rs.EOF
                    SW.WriteLine("<DeducClaimDtls>")
                    ' UCase makes the section code in txt1 compare and print in upper case,
                    ' whatever case it was stored in.
                    SW.WriteLine("<DeductedSecCode>" & VB.UCase(rs.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    SW.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                    SW.WriteLine("<CostofAsset>" & Val(rs.Fields("num2").Value & "") & "</CostofAsset>")
                    ' Dates held as text in txt2 pass through a conversion helper before being
                    ' written.
                    SW.WriteLine("<DateofAcquist>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofAcquist>")
                    SW.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")
                    SW.WriteLine("</DeducClaimDtls>")
                    exmpTotalSum = exmpTotalSum + Val(rs.Fields("num1").Value & "")
                    rs.MoveNext()

                Loop

            End If

            rs.Close()
        Else
            strExmpType = ""

            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()

                Do While Not rs.EOF
                    ' A row whose upper-cased txt1 is not one of 54, 54B, 54EC, 54EE or 54F writes
                    ' no element, but its num1 is still added to exmpTotalSum.
                    If VB.UCase(rs.Fields("TXT1").Value & "") = "54" Then

                        SW.WriteLine("<DeducClaimDtlsUs54>")
                        SW.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")
                        SW.WriteLine("<CostofNewResHouse>" & Val(rs.Fields("num2").Value & "") & "</CostofNewResHouse>")
                        SW.WriteLine("<DateofPurchase>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofPurchase>")
                        SW.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")
                        SW.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                        SW.WriteLine("</DeducClaimDtlsUs54>")


                    ElseIf VB.UCase(rs.Fields("TXT1").Value & "") = "54B" Then

                        SW.WriteLine("<DeducClaimDtlsUs54B>")
                        SW.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")
                        SW.WriteLine("<CostofNewAgriLand>" & Val(rs.Fields("num2").Value & "") & "</CostofNewAgriLand>")

                        SW.WriteLine("<DateofPurchase>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofPurchase>")
                        SW.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")
                        SW.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                        SW.WriteLine("</DeducClaimDtlsUs54B>")
                    ElseIf VB.UCase(rs.Fields("TXT1").Value & "") = "54EC" Then

                        ' The 54EC and 54EE elements have no AmtDeposited tag; num2 is written as
                        ' the amount invested.
                        SW.WriteLine("<DeducClaimDtlsUs54EC>")
                        SW.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")

                        SW.WriteLine("<AmtInvested>" & Val(rs.Fields("num2").Value & "") & "</AmtInvested>")
                        SW.WriteLine("<DateofInvestment>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofInvestment>")

                        SW.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                        SW.WriteLine("</DeducClaimDtlsUs54EC>")

                    ElseIf VB.UCase(rs.Fields("TXT1").Value & "") = "54EE" Then

                        SW.WriteLine("<DeducClaimDtlsUs54EE>")
                        SW.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")

                        SW.WriteLine("<AmtInvested>" & Val(rs.Fields("num2").Value & "") & "</AmtInvested>")
                        SW.WriteLine("<DateofInvestment>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofInvestment>")

                        SW.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                        SW.WriteLine("</DeducClaimDtlsUs54EE>")

                    ElseIf VB.UCase(rs.Fields("TXT1").Value & "") = "54F" Then
                        SW.WriteLine("<DeducClaimDtlsUs54F>")
                        SW.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")
                        SW.WriteLine("<CostofNewResHouse>" & Val(rs.Fields("num2").Value & "") & "</CostofNewResHouse>")
                        SW.WriteLine("<DateofPurchase>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofPurchase>")
                        SW.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")
                        SW.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                        SW.WriteLine("</DeducClaimDtlsUs54F>")

                    End If
                    exmpTotalSum = exmpTotalSum + Val(rs.Fields("num1").Value & "")
                    rs.MoveNext()

                Loop

            End If

            rs.Close()
        End If

        ' The total is the num1 sum from whichever branch ran. With no Cap2014_4 rows, it is 0.
        SW.WriteLine("<TotDeductClaim>" & exmpTotalSum & "</TotDeductClaim>")

        SW.WriteLine("</DeducClaimInfo>")

        ' The first row of the loss table lists each current-year loss. A bucket total that is
        ' negative is written as its positive size, and a total that is zero or positive gives 0.
        ' For example, StLoss = -5000 writes 5000 as StclSetoffAppRate. Both DTAA buckets are
        ' always 0.
        SW.WriteLine("<CurrYrLosses>")
        SW.WriteLine("<InLossSetOff>")
        SW.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")

        SW.WriteLine("<StclSetoff15Per>" & IIf(StLn10 < 0, StLn10 * -1, 0) & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & IIf(StLn20 < 0, StLn20 * -1, 0) & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & IIf(StLoss < 0, StLoss * -1, 0) & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & IIf(ln10 < 0, ln10 * -1, 0) & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & IIf(ln20 < 0, ln20 * -1, 0) & "</LtclSetOff20Per>")
        SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")

        SW.WriteLine("</InLossSetOff>")
        'current year - brought forward

        StLossLy = 0 : stLossLy30p = 0 : StLossSallYear = 0 : LtclLossLastYear = 0 : Ltcl20LastYr = 0

        ' Each income row writes the bucket's positive gain as CurrYearIncome, then the amounts
        ' set off against it, then the gain left after set-off as CurrYrCapGain.
        SW.WriteLine("<InStcg15Per>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")

        SW.WriteLine("<CurrYearIncome>" & IIf(StLn10 > 0, StLn10, 0) & "</CurrYearIncome>")

        SW.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
        ' A BCap2014_1 row supplies, in num3, the applicable-rate loss set off against the 15 per
        ' cent gain.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            SW.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            StLossSallYear = StLossSallYear + Val(rs.Fields("num3").Value & "")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            ' For example, StLn10 = 8000 and num3 = 3000 give 5000. When StLn10 is negative, the
            ' IIf gives 0 and the result is -3000. CFIG1 receives the same value, but only in this
            ' branch; with no row it keeps whatever value it already held.
            SW.WriteLine("<CurrYrCapGain>" & IIf(StLn10 > 0, StLn10, 0) - Val(rs.Fields("num3").Value & "") & "</CurrYrCapGain>")
            CFIG1 = IIf(StLn10 > 0, StLn10, 0) - Val(rs.Fields("num3").Value & "")
        Else
            SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(StLn10 > 0, StLn10, 0) & "</CurrYrCapGain>")
        End If

        rs.Close()
        SW.WriteLine("</InStcg15Per>")
        SW.WriteLine("<InStcg30Per>")

        SW.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")

        SW.WriteLine("<CurrYearIncome>" & IIf(StLn20 > 0, StLn20, 0) & "</CurrYearIncome>")

        SW.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")


        SW.WriteLine("<StclSetoffAppRate>" & 0 & "</StclSetoffAppRate>")


        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")

        SW.WriteLine("<CurrYrCapGain>" & IIf(StLn20 > 0, StLn20, 0) & "</CurrYrCapGain>")
        ' CFIG2 is assigned on every run. Since StLn20 is always 0 here, it becomes 0.
        CFIG2 = IIf(StLn20 > 0, StLn20, 0)




        SW.WriteLine("</InStcg30Per>")
        SW.WriteLine("<InStcgAppRate>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")

        SW.WriteLine("<CurrYearIncome>" & IIf(StLoss > 0, StLoss, 0) & "</CurrYearIncome>")

        ' A BCap2014_3 row supplies, in num1, the 15 per cent loss set off against the
        ' applicable-rate gain. It is added to StLossLy and subtracted in CurrYrCapGain and CFIG3.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            SW.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            StLossLy = StLossLy + Val(rs.Fields("num1").Value & "")
            SW.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(StLoss > 0, StLoss, 0) - Val(rs.Fields("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = IIf(StLoss > 0, StLoss, 0) - Val(rs.Fields("num1").Value & "")
        Else
            SW.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(StLoss > 0, StLoss, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()

        SW.WriteLine("</InStcgAppRate>")

        SW.WriteLine("<InStcgDTAARate>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_DTAA_RATE</TypeOfCapGain>")

        SW.WriteLine("<CurrYearIncome>" & 0 & "</CurrYearIncome>")
        SW.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & 0 & "</StclSetoffAppRate>")

        SW.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")

        SW.WriteLine("</InStcgDTAARate>")


        SW.WriteLine("<InLtcg10Per>")
        SW.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        ' The 10 per cent income is the positive part of ln10 plus the Proviso112 gain. The
        ' Proviso112 gain is added even when ln10 is negative.
        SW.WriteLine("<CurrYearIncome>" & IIf(ln10 > 0, ln10, 0) + ln10Sec112 & "</CurrYearIncome>")


        ' A BCap2014_4 row supplies four set-off amounts against the 10 per cent gain: num1, num2,
        ' num3 and num5. num5 is written as the 20 per cent long-term set-off. Each amount is also
        ' added to its accumulator.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            SW.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff20Per>" & rs.Fields("num5").Value & "</LtclSetOff20Per>")
            SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
            StLossLy = StLossLy + Val(rs.Fields("num1").Value & "")
            stLossLy30p = stLossLy30p + Val(rs.Fields("num2").Value & "")
            StLossSallYear = StLossSallYear + Val(rs.Fields("num3").Value & "")
            Ltcl20LastYr = Ltcl20LastYr + Val(rs.Fields("num5").Value & "")

            ' For example, ln10 = 10000, ln10Sec112 = 2000, num1 = 1000, num2 = 0, num3 = 500 and
            ' num5 = 300 give 12000 - 1800 = 10200.
            SW.WriteLine("<CurrYrCapGain>" & IIf(ln10 > 0, ln10, 0) + ln10Sec112 - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "") & "</CurrYrCapGain>")

            ' CFIG4 leaves out ln10Sec112. With the numbers above it becomes 8200, not the 10200
            ' written to the file.
            CFIG4 = IIf(ln10 > 0, ln10, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "")

        Else
            SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(ln10 > 0, ln10, 0) + ln10Sec112 & "</CurrYrCapGain>")
        End If
        rs.Close()

        SW.WriteLine("</InLtcg10Per>")

        SW.WriteLine("<InLtcg20Per>")


        SW.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")

        SW.WriteLine("<CurrYearIncome>" & IIf(ln20 > 0, ln20, 0) & "</CurrYearIncome>")

        ' A BCap2014_5 row supplies num1 to num4 as set-offs against the 20 per cent gain. num4 is
        ' the 10 per cent long-term loss and goes into LtclLossLastYear.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            SW.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff10Per>" & rs.Fields("num4").Value & "</LtclSetOff10Per>")
            SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")


            ' For example, ln20 = 50000 and num1 to num4 of 1000, 0, 2000 and 3000 give 44000.
            ' CFIG5, just below, gets the same value, and only in this branch.
            SW.WriteLine("<CurrYrCapGain>" & IIf(ln20 > 0, ln20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "") & "</CurrYrCapGain>")


            CFIG5 = IIf(ln20 > 0, ln20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "")
            StLossLy = StLossLy + Val(rs.Fields("num1").Value & "")
            stLossLy30p = stLossLy30p + Val(rs.Fields("num2").Value & "")
            StLossSallYear = StLossSallYear + Val(rs.Fields("num3").Value & "")
            LtclLossLastYear = LtclLossLastYear + Val(rs.Fields("num4").Value & "")

        Else
            SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            ' With no BCap2014_5 row, the full positive ln20 is written as CurrYrCapGain, as in
            ' the other buckets.
            SW.WriteLine("<CurrYrCapGain>" & IIf(ln20 > 0, ln20, 0) & "</CurrYrCapGain>")

        End If

        rs.Close()

        SW.WriteLine("</InLtcg20Per>")

        ' The long-term DTAA row is always zero-filled, like the short-term one.
        SW.WriteLine("<InLtcgDTAARate>")
        SW.WriteLine("<TypeOfCapGain>LTCG_PER_DTAA_RATE</TypeOfCapGain>")

        SW.WriteLine("<CurrYearIncome>" & 0 & "</CurrYearIncome>")
        SW.WriteLine("<StclSetoff15Per>" & 0 & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & 0 & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & 0 & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & 0 & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & 0 & "</LtclSetOff20Per>")
        SW.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")

        SW.WriteLine("</InLtcgDTAARate>")


        ' Totals of the brought-forward amounts actually read. For example, BCap2014_3, BCap2014_4
        ' and BCap2014_5 num1 values of 1000, 500 and 200 give StclSetoff15Per = 1700.
        SW.WriteLine("<TotLossSetOff>")

        SW.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")

        SW.WriteLine("<StclSetoff15Per>" & StLossLy & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & stLossLy30p & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & StLossSallYear & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & LtclLossLastYear & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & Ltcl20LastYr & "</LtclSetOff20Per>")
        SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")

        SW.WriteLine("</TotLossSetOff>")

        SW.WriteLine("<LossRemainSetOff>")

        SW.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")

        ' The loss left is the current loss minus what the set-off rows used, written only when
        ' the bucket is negative. For example, StLn10 = -4000 and StLossLy = 1500 give 2500. The
        ' result can be negative when the set-offs exceed the loss.
        SW.WriteLine("<StclSetoff15Per>" & IIf(StLn10 < 0, (StLn10 * -1) - StLossLy, 0) & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & IIf(StLn20 < 0, (StLn20 * -1) - stLossLy30p, 0) & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & IIf(StLoss < 0, (StLoss * -1) - StLossSallYear, 0) & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & IIf(ln10 < 0, (ln10 * -1) - LtclLossLastYear, 0) & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & IIf(ln20 < 0, (ln20 * -1) - Ltcl20LastYr, 0) & "</LtclSetOff20Per>")
        SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")

        SW.WriteLine("</LossRemainSetOff>")

        SW.WriteLine("</CurrYrLosses>")

        ' The ret_cgain row is opened a fourth time, for the accrual-by-period table.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        SW.WriteLine("<AccruOrRecOfCG>")
        SW.WriteLine("<ShortTermUnder15Per>")
        SW.WriteLine("<DateRange>")
        ' From 2017 a first period tag is written, and its value is clipped to 0 when the field is
        ' not positive. For example, Fig_s1_5 = -300 writes 0 while 300 writes 300.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_s1_5") > 0, RowFieldVal(rs, "Fig_s1_5"), 0) & "</Upto15Of6> ")
        End If

        ' The other periods are written as their value, negatives included; a Null field or no
        ' row gives 0.
        SW.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_s1_1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnder15Per>")
        ' The 30 per cent short-term periods are always zero-filled.
        SW.WriteLine(" <ShortTermUnder30Per>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        End If
        SW.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        SW.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnder30Per>")
        SW.WriteLine(" <ShortTermUnderAppRate>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_s1_c") > 0, RowFieldVal(rs, "Fig_s1_c"), 0) & "</Upto15Of6> ")
        End If

        ' The applicable-rate short-term periods use Fig_s1 to Fig_s4, with Fig_s1_c clipped at 0
        ' for the period written from 2017.
        SW.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_s1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_s2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_s3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_s4") & " </Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnderAppRate>")
        SW.WriteLine("<ShortTermUnderDTAARate>")
        SW.WriteLine(" <DateRange>")
        SW.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        SW.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnderDTAARate>")

        ' The 10 per cent long-term periods use Fig_l1_1 to Fig_l1_4, and the 20 per cent ones use
        ' Fig_l1 to Fig_l4. In both, only the period written from 2017 is clipped at 0.
        SW.WriteLine(" <LongTermUnder10Per>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_l1_5") > 0, RowFieldVal(rs, "Fig_l1_5"), 0) & "</Upto15Of6> ")
        End If

        SW.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_l1_1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</LongTermUnder10Per>")
        SW.WriteLine(" <LongTermUnder20Per>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_l1_c") > 0, RowFieldVal(rs, "Fig_l1_c"), 0) & "</Upto15Of6> ")
        End If

        SW.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_l1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_l2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_l3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_l4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</LongTermUnder20Per>")

        ' The DTAA periods, short and long, are always zeros.
        SW.WriteLine("<LongTermUnderDTAARate>")
        SW.WriteLine(" <DateRange>")
        SW.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        SW.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</LongTermUnderDTAARate>")
        SW.WriteLine("</AccruOrRecOfCG>")
        SW.WriteLine("</ScheduleCG>")

        ' ADO raises an error when Close is called on a recordset that is not open, so the state
        ' is checked before rs is reused.
        If rs.State = ADODB.ObjectStateEnum.adStateOpen Then
            rs.Close()
        End If

        ' Each LTCG112A row holds ready-made text in txtmem, written in num1 order after the
        ' closing ScheduleCG tag. The text is trimmed but not escaped, so it must already be valid
        ' markup for the file.
        rs.Open("select * from efile where code = '" & codeSql & "'  and type='LTCG112A' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While Not rs.EOF
                SW.WriteLine(Trim(rs.Fields("txtmem").Value & ""))
                rs.MoveNext()
            End While
        End If

        rs.Close()


        Finally
        ' Closing the StreamWriter flushes its buffer and also closes the FileStream it wraps.
        ' Without this, the last lines could stay unwritten and the file would stay locked.
        SW.Close()
        End Try

    End Sub

End Class

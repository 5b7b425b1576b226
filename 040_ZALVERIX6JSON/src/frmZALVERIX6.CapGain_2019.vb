' Appends a ScheduleCG XML block for the client in Glcode to the text file at ClientPath plus
' "_Dup". The figures come from efile rows, picked by their type column, and from the client's
' ret_cgain row. The method writes short-term gains, long-term gains, deduction claims,
' current-year loss set-off and quarterly accrual figures in that fixed order, so the element
' order in the output follows the order of the code. Two recordsets are reused throughout: RC1
' carries the main row of each section and RCG the side lookups, and each must be closed before it
' is opened again. Running totals of gain per rate bucket, gathered in the first two sections,
' drive the later set-off tables, and the year taken from GlYear switches elements on and off.
Option Strict Off
Option Explicit On
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX6
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Nothing is returned. The result is the text written to the append-mode stream, plus the
    ''' CFIG1 to CFIG5 values, which are not declared here and so outlive the call. Many branches
    ''' test Val(Mid(GlYear, 1, 4)), the first four characters read as a number. A GlYear of
    ''' "2019-20" gives 2019, which takes every branch tested as &gt;= 2018 or &lt; 2020.
    ''' </summary>
    Private Sub CapGain_2019()

        ' Rate-bucket accumulators, all starting at 0. lST15 takes the equity short-term gain,
        ' lSTGRP the other short-term gains, lLT10 the 112A equity gain and lLT20 the other
        ' long-term gains. A negative total is later reported as a loss to set off. lST30 is never
        ' added to in this method.
        Dim lST15 As Double
        Dim lST30 As Double
        Dim lSTGRP As Double
        Dim lLT10 As Double
        Dim lLT20 As Double
        ' Rs2015 and Drs2015 hold the summed num3 of the S_2015_DEEM and L_2015_DEEM rows. They
        ' stay 0 for years before 2015. Later they are taken off the sale figures and added to the
        ' deemed-gain totals.
        Dim Rs2015 As Double
        Dim Drs2015 As Double
        ' DP_1 holds the txt4 gain of the OLDCAP1 row. It is kept out of lLT20 and added directly
        ' to the 10 percent income and to the long-term totals.
        Dim DP_1 As Double
        ' Client-side cursors make RecordCount return the real row count, and every RecordCount >
        ' 0 test below relies on that. Both recordsets are reopened many times, and each Open must
        ' follow a Close of the same object.
        Dim RC1 As Recordset = New Recordset
        Dim RCG As Recordset = New Recordset
        RC1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RCG.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' FileMode.Append creates the file if it is absent and writes at its end, so calling this
        ' method twice leaves two ScheduleCG blocks one after the other.
        Dim fs As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
        Dim writer As StreamWriter = New StreamWriter(fs)
        Dim fs_year As String = ""
        ' Finally closes the writer, and with it the FileStream, whether the body finishes or
        ' throws. Whatever was written up to that point is flushed to disk.
        Try

        ' The deemed-gain sums are only needed from 2015 on. An aggregate query returns one row,
        ' and when no efile row matches, the sum is null, which the Val(... & "") idiom turns into
        ' 0.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' Single quotes in Glcode are doubled so the code stays one string literal; a code of
            ' AB'C becomes AB''C. The same pattern is used in every query in this method.
            RCG.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RCG.RecordCount > 0 Then
                RCG.MoveLast()
                Drs2015 = Val(RCG.Fields("ttt").Value & "")
            End If
            ' RCG is closed between the two sums because an open recordset cannot be opened again
            ' on a new query.
            RCG.Close()
            RCG.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RCG.RecordCount > 0 Then
                RCG.MoveLast()
                Rs2015 = Val(RCG.Fields("ttt").Value & "")
            End If
            RCG.Close()

        End If
        ' Opening tags are written here and closed near the end of the method. Every section in
        ' between must close what it opens, or the output nests wrongly.
        writer.WriteLine("<ScheduleCG>")
        'short term cap gain
        writer.WriteLine("<ShortTermCapGain>")
        ' Cap2014_1 holds the short-term land and building sale. Only the first row is read, so a
        ' second Cap2014_1 row for the same code is ignored. When no row exists, the whole
        ' SaleofLandBuild element is left out rather than zero-filled.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<SaleofLandBuild>")
            writer.WriteLine("<SaleofLandBuildDtls>")
            ' Appending "" turns a null field into an empty string before Val, so a null num1 is
            ' written as 0 instead of raising an error. This idiom recurs for nearly every numeric
            ' field below.
            writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("num1").Value & "") & "</FullConsideration>")
            writer.WriteLine("<PropertyValuation>" & Val(RC1.Fields("num2").Value & "") & "</PropertyValuation>")
            writer.WriteLine("<FullConsideration50C>" & Val(RC1.Fields("num3").Value & "") & "</FullConsideration50C>")
            writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("num4").Value & "") & "</AquisitCost>")
            writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("num5").Value & "") & "</ImproveCost>")
            writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("num6").Value & "") & "</ExpOnTrans>")
            writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("num7").Value & "") & "</TotalDedn>")
            writer.WriteLine("<Balance>" & Val(RC1.Fields("num8").Value & "") & "</Balance>")
            writer.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet receives section number 1 and the same writer, so whatever it writes sits
            ' inside ExemptionOrDednUs54, ahead of the grand total. The long-term land sale passes
            ' 2, and the two other-asset sections pass 6 and 5.
            FillExDet(1, writer)
            writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            writer.WriteLine("</ExemptionOrDednUs54>")
            writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The land-and-building gain num10 goes into the applicable-rate short-term bucket,
            ' not the 15 percent one.
            lSTGRP = lSTGRP + Val(RC1.Fields("num10").Value & "")
            ' CAP_H_B rows flagged S in new1 are the buyers for this short-term sale. The
            ' long-term block reads the same kind of rows flagged L.
            RCG.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'CAP_H_B' and new1 = 'S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RCG.RecordCount > 0 Then
                writer.WriteLine("<TrnsfImmblPrprty>")
                ' Each buyer row is visited once; the MoveNext at the end of the body is what
                ' moves toward EOF and ends the loop.
                Do While RCG.EOF = False
                    writer.WriteLine("<TrnsfImmblPrprtyDtls>")
                    ' Buyer name and address are free text, so SecurityElement.Escape turns
                    ' characters such as & and < into entities. PAN, share, amount and pin code
                    ' are written unescaped.
                    writer.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(RCG.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    ' For a blank or space-only txt2, the PANofBuyer element is dropped entirely
                    ' rather than written empty.
                    If Trim(RCG.Fields("txt2").Value & "") <> "" Then
                        writer.WriteLine("<PANofBuyer>" & RCG.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    writer.WriteLine("<PercentageShare>" & RCG.Fields("txt3").Value & "</PercentageShare>")
                    writer.WriteLine("<Amount>" & RCG.Fields("num1").Value & "</Amount>")
                    writer.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(RCG.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    writer.WriteLine("<PinCode>" & RCG.Fields("txt4").Value & "</PinCode>")
                    writer.WriteLine("</TrnsfImmblPrprtyDtls>")
                    RCG.MoveNext()
                Loop
                writer.WriteLine("</TrnsfImmblPrprty>")
            End If
            RCG.Close()
            writer.WriteLine("</SaleofLandBuildDtls>")
            writer.WriteLine("</SaleofLandBuild>")
        End If
        RC1.Close()
        ' ret_cgain is filtered by code alone. The slump-sale block is always written: with the
        ' fig_s_s fields when a row exists and with zeros otherwise.
        RC1.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<SlumpSaleInStcg>")
            writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("fig_s_s1").Value & "") & "</FullConsideration>")
            writer.WriteLine("<NetWorthOfDivision>" & Val(RC1.Fields("fig_s_s2").Value & "") & "</NetWorthOfDivision>")
            writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("fig_s_s5").Value & "") & "</CapgainonAssets>")
            writer.WriteLine("</SlumpSaleInStcg>")
        Else
            writer.WriteLine("<SlumpSaleInStcg>")
            writer.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
            writer.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
            writer.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
            writer.WriteLine("</SlumpSaleInStcg>")
        End If
        RC1.Close()
        ' NCAP1 and NCAP2 together describe the equity short-term sale. NCAP1 supplies the
        ' consideration and the first deductions. RC1 is then reopened on NCAP2 partway through
        ' the element for the total deduction, balance, loss and gain, so the block expects both
        ' rows to exist.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<EquityMFonSTT>")
            writer.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            writer.WriteLine("<EquityMFonSTTDtls>")
            ' These figures are stored in text columns and parsed with Val, which reads the
            ' leading numeric part. "12500.50" gives 12500.5, and a non-numeric value gives 0.
            writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("txt1").Value & "") & "</FullConsideration>")
            writer.WriteLine("<DeductSec48>")
            writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("txt2").Value & "") & "</AquisitCost>")
            writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("txt3").Value & "") & "</ImproveCost>")
            writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("num1").Value & "") & "</ExpOnTrans>")
            RC1.Close()
            RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("txt1").Value & "") & "</TotalDedn>")
            writer.WriteLine("</DeductSec48>")
            writer.WriteLine("<BalanceCG>" & Val(RC1.Fields("txt2").Value & "") & "</BalanceCG>")
            writer.WriteLine("<LossSec94of7Or94of8>" & Val(RC1.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' The NCAP2 gain in num1 is the only amount added to lST15.
            lST15 = lST15 + Val(RC1.Fields("num1").Value & "")
            writer.WriteLine("</EquityMFonSTTDtls>")
            writer.WriteLine("</EquityMFonSTT>")
        End If
        RC1.Close()
        ' The NRI blocks are written with zeros; the four unquoted-share fields appear only from
        ' 2018.
        writer.WriteLine("<NRITransacSec48Dtl>")
        writer.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        writer.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        writer.WriteLine("</NRITransacSec48Dtl>")
        writer.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            writer.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            writer.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            writer.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            writer.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        writer.WriteLine("<FullConsideration>0</FullConsideration>")
        writer.WriteLine("<DeductSec48>")
        writer.WriteLine("<AquisitCost>0</AquisitCost>")
        writer.WriteLine("<ImproveCost>0</ImproveCost>")
        writer.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        writer.WriteLine("<TotalDedn>0</TotalDedn>")
        writer.WriteLine("</DeductSec48>")
        writer.WriteLine("<BalanceCG>0</BalanceCG>")
        writer.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        writer.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        writer.WriteLine("</NRISecur115AD>")
        ' RC1 is reopened on ret_cgain and stays on that row until the TotalSTCG line, so every
        ' fig_ field in the following block comes from one record.
        RC1.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no ret_cgain row an unsaved blank row stands in, so the figures below read as 0.
        If RC1.RecordCount = 0 Then RC1.AddNew()
        writer.WriteLine("<SaleOnOtherAssets>")
        'new for 2018 EA
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' SHR_OTH supplies unquoted-share consideration. Here txt1 is written to three
            ' elements and txt2 to the fourth. The long-term block reads txt3 and txt4 of the same
            ' row.
            RCG.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RCG.RecordCount > 0 Then
                writer.WriteLine("<FullValueConsdRecvUnqshr>" & Val(RCG.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                writer.WriteLine("<FairMrktValueUnqshr>" & Val(RCG.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                writer.WriteLine("<FullValueConsdSec50CA>" & Val(RCG.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                writer.WriteLine("<FullValueConsdOthUnqshr>" & Val(RCG.Fields("txt2").Value & "") & "</FullValueConsdOthUnqshr>")
            Else
                writer.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                writer.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                writer.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                writer.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            RCG.Close()
        End If
        ' Rs2015, the summed short-term deemed amounts, is subtracted from consideration, balance
        ' and gain. With fig_607 = 500000 and Rs2015 = 20000, the element reads 480000. Before
        ' 2015 Rs2015 is 0, so the stored figure passes through unchanged.
        writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("fig_607").Value & "") - Rs2015 & "</FullConsideration>")
        writer.WriteLine("<DeductSec48>")
        writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("fig_609").Value & "") & "</AquisitCost>")
        writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("fig_610").Value & "") & "</ImproveCost>")
        writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("fig_611").Value & "") & "</ExpOnTrans>")
        writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("fig_biv").Value & "") & "</TotalDedn>")
        writer.WriteLine("</DeductSec48>")
        writer.WriteLine("<BalanceCG>" & Val(RC1.Fields("fig_616").Value & "") - Rs2015 & "</BalanceCG>")
        writer.WriteLine("<LossSec94of7Or94of8>" & Val(RC1.Fields("fig_947").Value & "") & "</LossSec94of7Or94of8>")
        ' From 2016, fig_643 is reported here as deemed gain on a depreciable asset. Before 2016
        ' the same field goes to DeemedStcgOnAssets after this block, so it is written once in
        ' either case.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then writer.WriteLine("<DeemedSTCGDeprAsset>" & Val(RC1.Fields("fig_643").Value & "") & "</DeemedSTCGDeprAsset>")
        writer.WriteLine("<ExemptionOrDednUs54>")
        FillExDet(6, writer)
        writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("fig_3250").Value & "") & "</ExemptionGrandTotal>")
        writer.WriteLine("</ExemptionOrDednUs54>")
        writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("fig_2f").Value & "") - Rs2015 & "</CapgainonAssets>")
        writer.WriteLine("</SaleOnOtherAssets>")
        ' The bucket takes the full fig_2f, without the Rs2015 subtraction applied to the written
        ' element.
        lSTGRP = lSTGRP + Val(RC1.Fields("fig_2f").Value & "")
        ' Before 2015, a zero fig_3255 produces a deemed-gain block whose total is 0. Any nonzero
        ' value shows a message box, and End then stops the whole program, so nothing further is
        ' written for that client.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If Val(RC1.Fields("fig_3255").Value & "") = 0 Then
                writer.WriteLine("<AmtDeemedCGSec54Dtls>")
                writer.WriteLine("<ExemptionOrDednUs54>")
                writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("fig_3255").Value & "") & "</ExemptionGrandTotal>")
                writer.WriteLine("</ExemptionOrDednUs54>")
                writer.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If


        Else
            ' This first query only tests whether any S_2015_DEEM rows exist. If any do, the flag
            ' is Y and the rows are read again, split by whether txt2 is 54B.
            RCG.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If RCG.RecordCount > 0 Then
                RCG.Close()
                ' Rows other than 54B each become one UnutilizedCgPrvYrDtls entry, in num1 order.
                ' If every row is 54B, the UnutilizedCg element is still written, with no entries.
                RCG.Open("select * from efile where txt2<>'54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then RCG.MoveFirst()

                writer.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                writer.WriteLine("<UnutilizedCg>")

                Do While (Not RCG.EOF)
                    writer.WriteLine("<UnutilizedCgPrvYrDtls>")
                    writer.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RCG.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    writer.WriteLine("<SectionClmd>" & RCG.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are kept as the acquisition year, so
                    ' "2017-18" becomes 2017.
                    writer.WriteLine("<YrInWhichAssetAcq>" & Mid(RCG.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    writer.WriteLine("<AmtUtilized>" & RCG.Fields("num2").Value & "" & "</AmtUtilized>")
                    writer.WriteLine("<AmtUnutilized>" & RCG.Fields("num3").Value & "" & "</AmtUnutilized>")
                    writer.WriteLine("</UnutilizedCgPrvYrDtls>")
                    RCG.MoveNext()
                Loop
                writer.WriteLine("</UnutilizedCg>")
                RCG.Close()
                ' Only the first 54B row, the one with the lowest num1, is written under
                ' UnutilizedCgConst; this part has no loop.
                RCG.Open("select * from efile where txt2='54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then
                    RCG.MoveFirst()
                    writer.WriteLine("<UnutilizedCgConst>")
                    writer.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    writer.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RCG.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    writer.WriteLine("<SectionClmd>" & RCG.Fields("txt2").Value & "" & "</SectionClmd>")
                    writer.WriteLine("<YrInWhichAssetAcq>" & Mid(RCG.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    writer.WriteLine("<AmtUtilized>" & RCG.Fields("num2").Value & "" & "</AmtUtilized>")
                    writer.WriteLine("<AmtUnutilized>" & RCG.Fields("num3").Value & "" & "</AmtUnutilized>")
                    writer.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    writer.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                writer.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' One Close covers both paths. When the flag is N, RCG is still open on the existence
            ' query; when it is Y, RCG is open on the 54B query.
            RCG.Close()

            ' AmtDeemedStcg appears only when fig_3255 is nonzero, but the total always adds
            ' Rs2015. With fig_3255 = 0 and Rs2015 = 20000, TotalAmtDeemedStcg is 20000.
            If Not Val(RC1.Fields("fig_3255").Value & "") = 0 Then
                writer.WriteLine("<AmtDeemedStcg>" & Val(RC1.Fields("fig_3255").Value & "") & "</AmtDeemedStcg>")
            End If
            writer.WriteLine("<TotalAmtDeemedStcg>" & Val(RC1.Fields("fig_3255").Value & "") + Rs2015 & "</TotalAmtDeemedStcg>")
            writer.WriteLine("<PassThrIncNatureSTCG>0</PassThrIncNatureSTCG>")
            writer.WriteLine("<PassThrIncNatureSTCG15Per>0</PassThrIncNatureSTCG15Per>")
            writer.WriteLine("<PassThrIncNatureSTCG30Per>0</PassThrIncNatureSTCG30Per>")
            writer.WriteLine("<PassThrIncNatureSTCGAppRate>0</PassThrIncNatureSTCGAppRate>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then writer.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            writer.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")

            ' As in the pre-2015 branch, a nonzero fig_3255 stops the program after a message.
            ' When it is zero, the section 54 detail block is written only for years before 2018.
            If Val(RC1.Fields("fig_3255").Value & "") = 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    writer.WriteLine("<AmtDeemedCGSec54Dtls>")
                    writer.WriteLine("<ExemptionOrDednUs54>")
                    writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("fig_3255").Value & "") & "</ExemptionGrandTotal>")
                    writer.WriteLine("</ExemptionOrDednUs54>")
                    writer.WriteLine("</AmtDeemedCGSec54Dtls>")
                End If
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If
        End If

        ' fig_3255 and fig_643 are added to the applicable-rate bucket for every year, whichever
        ' element carried fig_643.
        lSTGRP = lSTGRP + Val(RC1.Fields("fig_3255").Value & "")
        If Val(Mid(GlYear, 1, 4)) < 2016 Then writer.WriteLine("<DeemedStcgOnAssets>" & Val(RC1.Fields("fig_643").Value & "") & "</DeemedStcgOnAssets>")
        lSTGRP = lSTGRP + Val(RC1.Fields("fig_643").Value & "")
        ' TotalSTCG is the stored fig_3260 figure, not a sum of the accumulators or of the
        ' elements written above.
        writer.WriteLine("<TotalSTCG>" & Val(RC1.Fields("fig_3260").Value & "") & "</TotalSTCG>")
        ' If AddNew supplied a blank row, CancelUpdate discards it so that closing does not try to
        ' save it to ret_cgain.
        If RC1.EditMode = ADODB.EditModeEnum.adEditAdd Then RC1.CancelUpdate()
        RC1.Close()
        writer.WriteLine("</ShortTermCapGain>")
        'end of short term cap gain
        'start of long term cap gain
        writer.WriteLine("<LongTermCapGain>")

            ' This mirrors the short-term land block, using Cap2014_2, buyers flagged L and
            ' FillExDet section 2. Its num10 gain goes to lLT20.
            RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RC1.RecordCount > 0 Then
                writer.WriteLine("<SaleofLandBuild>")
                writer.WriteLine("<SaleofLandBuildDtls>")
                writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("num1").Value & "") & "</FullConsideration>")
                writer.WriteLine("<PropertyValuation>" & Val(RC1.Fields("num2").Value & "") & "</PropertyValuation>")
                writer.WriteLine("<FullConsideration50C>" & Val(RC1.Fields("num3").Value & "") & "</FullConsideration50C>")
                writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("num4").Value & "") & "</AquisitCost>")
                writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("num5").Value & "") & "</ImproveCost>")
                writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("num6").Value & "") & "</ExpOnTrans>")
                writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("num7").Value & "") & "</TotalDedn>")
                writer.WriteLine("<Balance>" & Val(RC1.Fields("num8").Value & "") & "</Balance>")
                writer.WriteLine("<ExemptionOrDednUs54>")
                FillExDet(2, writer)
                writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
                writer.WriteLine("</ExemptionOrDednUs54>")
                writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("num10").Value & "") & "</CapgainonAssets>")
                lLT20 = lLT20 + Val(RC1.Fields("num10").Value & "")
                RCG.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'CAP_H_B' and new1 = 'L'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then
                    writer.WriteLine("<TrnsfImmblPrprty>")
                    Do While RCG.EOF = False
                        writer.WriteLine("<TrnsfImmblPrprtyDtls>")
                        writer.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(RCG.Fields("txt1").Value & "") & "</NameOfBuyer>")
                        If Trim(RCG.Fields("txt2").Value & "") <> "" Then
                            writer.WriteLine("<PANofBuyer>" & RCG.Fields("txt2").Value & "</PANofBuyer>")
                        End If
                        writer.WriteLine("<PercentageShare>" & RCG.Fields("txt3").Value & "</PercentageShare>")
                        writer.WriteLine("<Amount>" & RCG.Fields("num1").Value & "</Amount>")
                        writer.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(RCG.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                        writer.WriteLine("<PinCode>" & RCG.Fields("txt4").Value & "</PinCode>")
                        writer.WriteLine("</TrnsfImmblPrprtyDtls>")
                        RCG.MoveNext()
                    Loop
                    writer.WriteLine("</TrnsfImmblPrprty>")
                End If
                RCG.Close()
                writer.WriteLine("</SaleofLandBuildDtls>")
                writer.WriteLine("</SaleofLandBuild>")
            End If
            RC1.Close()
            ' CG_2014_B keeps slump-sale figures in the text columns txt17 to txt20 and the gain
            ' in the column named date1, all parsed with Val. From 2020, the section 54 deduction
            ' moves from a nested ExemptionOrDednUs54 total to a flat DeductionUnderSec54 element.
            ' A GlYear of "2020-21" selects the flat form.
            RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RC1.RecordCount > 0 Then
                writer.WriteLine("<SlumpSaleInLtcg>")
                writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("txt17").Value & "") & "</FullConsideration>")
                writer.WriteLine("<NetWorthOfDivision>" & Val(RC1.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
                writer.WriteLine("<SlumpBalance>" & Val(RC1.Fields("txt19").Value & "") & "</SlumpBalance>")
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    writer.WriteLine("<ExemptionOrDednUs54>")
                    writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("txt20").Value & "") & "</ExemptionGrandTotal>")
                    writer.WriteLine("</ExemptionOrDednUs54>")


                Else
                    writer.WriteLine("<DeductionUnderSec54>" & Val(RC1.Fields("txt20").Value & "") & "</DeductionUnderSec54>")

                End If
                writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("date1").Value & "") & "</CapgainonAssets>")
                writer.WriteLine("</SlumpSaleInLtcg>")
                ' Only the branch with a row adds to lLT20; the zero-filled branch leaves it
                ' unchanged.
                lLT20 = lLT20 + Val(RC1.Fields("date1").Value & "")
            Else
                writer.WriteLine("<SlumpSaleInLtcg>")
                writer.WriteLine("<FullConsideration>0</FullConsideration>")
                writer.WriteLine("<NetWorthOfDivision>0</NetWorthOfDivision>")
                writer.WriteLine("<SlumpBalance>0</SlumpBalance>")
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    writer.WriteLine("<ExemptionOrDednUs54>")
                    writer.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
                    writer.WriteLine("</ExemptionOrDednUs54>")

                Else
                    writer.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")

                End If
                writer.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
                writer.WriteLine("</SlumpSaleInLtcg>")
            End If
            RC1.Close()
            ' Bond and debenture sale. Before 2020 the deduction and the gain are written here,
            ' and from 2020 both are omitted. num8 is still added to lLT20 for every year.
            RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RC1.RecordCount > 0 Then
                writer.WriteLine("<SaleofBondsDebntr>")
                writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("num1").Value & "") & "</FullConsideration>")
                writer.WriteLine("<DeductSec48>")
                writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("num2").Value & "") & "</AquisitCost>")
                writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("num3").Value & "") & "</ImproveCost>")
                writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("num4").Value & "") & "</ExpOnTrans>")
                writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("num5").Value & "") & "</TotalDedn>")
                writer.WriteLine("</DeductSec48>")
                writer.WriteLine("<BalanceCG>" & Val(RC1.Fields("num6").Value & "") & "</BalanceCG>")
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    writer.WriteLine("<DeductionUnderSec54>" & Val(RC1.Fields("num7").Value & "") & "</DeductionUnderSec54>")
                    writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("num8").Value & "") & "</CapgainonAssets>")
                End If
                lLT20 = lLT20 + Val(RC1.Fields("num8").Value & "")
                writer.WriteLine("</SaleofBondsDebntr>")
            End If
            RC1.Close()

            ' OLDCAP1 is always written with section code 22, and is zero-filled when the row is
            ' missing. Improvement and transfer costs are fixed at 0, so the total deduction is
            ' the acquisition cost alone. The balance is computed here: txt1 = 800000 and txt2 =
            ' 300000 give a BalanceCG of 500000.
            RCG.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'OLDCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RCG.RecordCount > 0 Then
                writer.WriteLine("<Proviso112Applicable>")
                writer.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
                writer.WriteLine("<Proviso112Applicabledtls>")
                writer.WriteLine("<FullConsideration>" & Val(RCG.Fields("txt1").Value & "") & "</FullConsideration>")
                writer.WriteLine("<DeductSec48>")
                writer.WriteLine("<AquisitCost>" & Val(RCG.Fields("txt2").Value & "") & "</AquisitCost>")
                writer.WriteLine("<ImproveCost>" & 0 & "</ImproveCost>")
                writer.WriteLine("<ExpOnTrans>" & 0 & "</ExpOnTrans>")
                writer.WriteLine("<TotalDedn>" & Val(RCG.Fields("txt2").Value & "") & "</TotalDedn>")
                writer.WriteLine("</DeductSec48>")
                writer.WriteLine("<BalanceCG>" & Val(RCG.Fields("txt1").Value & "") - Val(RCG.Fields("txt2").Value & "") & "</BalanceCG>")
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    writer.WriteLine("<DeductionUs54F>" & Val(RCG.Fields("txt3").Value & "") & "</DeductionUs54F>")
                    writer.WriteLine("<CapgainonAssets>" & Val(RCG.Fields("txt4").Value & "") & "</CapgainonAssets>")
                End If
                writer.WriteLine("</Proviso112Applicabledtls>")
                writer.WriteLine("</Proviso112Applicable>")
                ' The gain goes to DP_1 rather than lLT20, even from 2020 when its element is not
                ' written.
                DP_1 = Val(RCG.Fields("txt4").Value & "")
            Else
                writer.WriteLine("<Proviso112Applicable>")
                writer.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
                writer.WriteLine("<Proviso112Applicabledtls>")
                writer.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
                writer.WriteLine("<DeductSec48>")
                writer.WriteLine("<AquisitCost>" & 0 & "</AquisitCost>")
                writer.WriteLine("<ImproveCost>" & 0 & "</ImproveCost>")
                writer.WriteLine("<ExpOnTrans>" & 0 & "</ExpOnTrans>")
                writer.WriteLine("<TotalDedn>" & 0 & "</TotalDedn>")
                writer.WriteLine("</DeductSec48>")
                writer.WriteLine("<BalanceCG>" & 0 & "</BalanceCG>")
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    writer.WriteLine("<DeductionUs54F>" & 0 & "</DeductionUs54F>")
                    writer.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
                End If
                writer.WriteLine("</Proviso112Applicabledtls>")
                writer.WriteLine("</Proviso112Applicable>")
            End If
            RCG.Close()

            ' The 112A equity block is written only when a ret_cgain row exists. From 2020 it
            ' carries only CapgainonAssets.
            RC1.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<SaleOfEquityShareUs112A>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("fig_3355").Value & "") & "</FullConsideration>")

                writer.WriteLine("<DeductSec48Sec112A>")
                writer.WriteLine("<CostOfAquisitionWoInd>" & Val(RC1.Fields("fig_bi").Value & "") & "</CostOfAquisitionWoInd>")
                ''empty so get generalised
                RCG.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and  type = 'N_2019_Sha'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then
                    RCG.MoveFirst()
                    writer.WriteLine("<AquisitCost>" & Val(RCG.Fields("txt1").Value & "") & "</AquisitCost>")
                    If Val(RCG.Fields("txt2").Value & "") < Val(RCG.Fields("txt3").Value & "") Then
                        writer.WriteLine("<LTCAAcquiredBf>" & Val(RCG.Fields("txt2").Value & "") & "</LTCAAcquiredBf>")
                    Else
                        writer.WriteLine("<LTCAAcquiredBf>" & Val(RCG.Fields("txt3").Value & "") & "</LTCAAcquiredBf>")
                    End If
                    writer.WriteLine("<FairMarketValue>" & Val(RCG.Fields("txt2").Value & "") & "</FairMarketValue>")
                    writer.WriteLine("<FullValueConsdrtn>" & Val(RCG.Fields("txt3").Value & "") & "</FullValueConsdrtn>")
                Else
                    writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("fig_bi").Value & "") & "</AquisitCost>")
                    writer.WriteLine("<LTCAAcquiredBf>" & Val(RC1.Fields("fig_bi").Value & "") & "</LTCAAcquiredBf>")
                    writer.WriteLine("<FairMarketValue>" & Val(RC1.Fields("fig_bi").Value & "") & "</FairMarketValue>")
                    writer.WriteLine("<FullValueConsdrtn>" & Val(RC1.Fields("fig_bi").Value & "") & "</FullValueConsdrtn>")
                End If
                RCG.Close()

                ' Improvement cost, transfer expense, total deduction, balance and deduction come
                ' from ret_cgain whether or not an N_2019_Sha row was found.
                writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("fig_bii").Value & "") & "</ImproveCost>")
                writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
                writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("fig_3360").Value & "") & "</TotalDedn>")
                writer.WriteLine("</DeductSec48Sec112A>")
                writer.WriteLine("<BalanceCG>" & Val(RC1.Fields("fig_3365").Value & "") & "</BalanceCG>")
                writer.WriteLine("<DeductionUnderSec54>" & Val(RC1.Fields("fig_3d").Value & "") & "</DeductionUnderSec54>")

            End If
            writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            ' fig_3e is the only amount added to lLT10, and it is added for every year.
            lLT10 = lLT10 + Val(RC1.Fields("fig_3e").Value & "")
            writer.WriteLine("</SaleOfEquityShareUs112A>")
        End If
        RC1.Close()
        ' The NRI proviso and NRI 112A blocks are zeros; which child elements appear depends only
        ' on the year.
        writer.WriteLine("<NRIProvisoSec48>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                writer.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
                writer.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")

            End If
            writer.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            writer.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            writer.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        writer.WriteLine("</NRIProvisoSec48>")
        writer.WriteLine("<NRISaleOfEquityShareUs112A>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            writer.WriteLine("<FullConsideration>0</FullConsideration>")
            writer.WriteLine("<DeductSec48Sec112A>")
            writer.WriteLine("<CostOfAquisitionWoInd>0</CostOfAquisitionWoInd>")
            writer.WriteLine("<AquisitCost>0</AquisitCost>")
            writer.WriteLine("<LTCAAcquiredBf>0</LTCAAcquiredBf>")
            writer.WriteLine("<FairMarketValue>0</FairMarketValue>")
            writer.WriteLine("<FullValueConsdrtn>0</FullValueConsdrtn>")

            writer.WriteLine("<ImproveCost>0</ImproveCost>")
            writer.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            writer.WriteLine("<TotalDedn>0</TotalDedn>")
            writer.WriteLine("</DeductSec48Sec112A>")
            writer.WriteLine("<BalanceCG>0</BalanceCG>")
            writer.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
        End If
        writer.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        writer.WriteLine("</NRISaleOfEquityShareUs112A>")
        ' ret_cgain is opened a third time. The other-asset long-term block is skipped entirely
        ' when no row exists.
        RC1.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If RC1.RecordCount > 0 Then
            writer.WriteLine("<SaleofAssetNA>")
            'new for 2018 EA
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                RCG.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then
                    writer.WriteLine("<FullValueConsdRecvUnqshr>" & Val(RCG.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    writer.WriteLine("<FairMrktValueUnqshr>" & Val(RCG.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    writer.WriteLine("<FullValueConsdSec50CA>" & Val(RCG.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    writer.WriteLine("<FullValueConsdOthUnqshr>" & Val(RCG.Fields("txt4").Value & "") & "</FullValueConsdOthUnqshr>")
                Else
                    writer.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    writer.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    writer.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    writer.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                RCG.Close()
            End If
            ' Drs2015, the summed long-term deemed amounts, is taken off consideration, balance
            ' and gain, as Rs2015 is for short term. lLT20 still takes fig_2e unreduced.
            writer.WriteLine("<FullConsideration>" & Val(RC1.Fields("fig_657").Value & "") - Drs2015 & "</FullConsideration>")
            writer.WriteLine("<DeductSec48>")
            writer.WriteLine("<AquisitCost>" & Val(RC1.Fields("fig_659").Value & "") & "</AquisitCost>")
            writer.WriteLine("<ImproveCost>" & Val(RC1.Fields("fig_660").Value & "") & "</ImproveCost>")
            writer.WriteLine("<ExpOnTrans>" & Val(RC1.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            writer.WriteLine("<TotalDedn>" & Val(RC1.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            writer.WriteLine("</DeductSec48>")
            writer.WriteLine("<BalanceCG>" & Val(RC1.Fields("fig_666").Value & "") - Drs2015 & "</BalanceCG>")
            writer.WriteLine("<ExemptionOrDednUs54>")

            FillExDet(5, writer)

            writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            writer.WriteLine("</ExemptionOrDednUs54>")
            writer.WriteLine("<CapgainonAssets>" & Val(RC1.Fields("fig_2e").Value & "") - Drs2015 & "</CapgainonAssets>")
            lLT20 = lLT20 + Val(RC1.Fields("fig_2e").Value & "")
            writer.WriteLine("</SaleofAssetNA>")

        End If
        ' RC1 still holds the third ret_cgain query. With no row, a blank unsaved row is added so
        ' the reads of fig_3385, fig_3390 and fig_3400 below give 0.
        If RC1.RecordCount = 0 Then RC1.AddNew()
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            writer.WriteLine("<ExemptionOrDednUs54>")
            writer.WriteLine("<ExemptionGrandTotal>" & Val(RC1.Fields("fig_3385").Value & "") & "</ExemptionGrandTotal>")
            writer.WriteLine("</ExemptionOrDednUs54>")
        Else
            ' Unlike the short-term branch, the Y flag is written before the rows are split.
            ' UnutilizedCg is left out entirely when every L_2015_DEEM row is 54B.
            RCG.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RCG.RecordCount > 0 Then
                RCG.Close()
                writer.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                RCG.Open("select * from efile where txt2<>'54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then
                    RCG.MoveFirst()
                    writer.WriteLine("<UnutilizedCg>")
                    Do While (Not RCG.EOF)
                        writer.WriteLine("<UnutilizedCgPrvYrDtls>")
                        writer.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RCG.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        writer.WriteLine("<SectionClmd>" & RCG.Fields("txt2").Value & "" & "</SectionClmd>")
                        writer.WriteLine("<YrInWhichAssetAcq>" & Mid(RCG.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        writer.WriteLine("<AmtUtilized>" & RCG.Fields("num2").Value & "" & "</AmtUtilized>")
                        writer.WriteLine("<AmtUnutilized>" & RCG.Fields("num3").Value & "" & "</AmtUnutilized>")
                        writer.WriteLine("</UnutilizedCgPrvYrDtls>")
                        RCG.MoveNext()
                    Loop
                    writer.WriteLine("</UnutilizedCg>")
                End If
                RCG.Close()
                ' Only the first 54B row in num1 order is written.
                RCG.Open("select * from efile where txt2='54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RCG.RecordCount > 0 Then
                    RCG.MoveFirst()
                    writer.WriteLine("<UnutilizedCgConst>")
                    writer.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    writer.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & RCG.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    writer.WriteLine("<SectionClmd>" & RCG.Fields("txt2").Value & "" & "</SectionClmd>")
                    writer.WriteLine("<YrInWhichAssetAcq>" & Mid(RCG.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    writer.WriteLine("<AmtUtilized>" & RCG.Fields("num2").Value & "" & "</AmtUtilized>")
                    writer.WriteLine("<AmtUnutilized>" & RCG.Fields("num3").Value & "" & "</AmtUnutilized>")
                    writer.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    writer.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                writer.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            RCG.Close()
            ' TotalAmtDeemedLtcg adds Drs2015 to fig_3385, so 0 and 15000 give 15000. The
            ' pass-through and DTAA elements are zeros whose presence depends on the year; the
            ' Us112A one appears only from 2020.
            If Not Val(RC1.Fields("fig_3385").Value & "") = 0 Then writer.WriteLine("<AmtDeemedLtcg>" & Val(RC1.Fields("fig_3385").Value & "") & "</AmtDeemedLtcg>")
                writer.WriteLine("<TotalAmtDeemedLtcg>" & Val(RC1.Fields("fig_3385").Value & "") + Drs2015 & "</TotalAmtDeemedLtcg>")
                writer.WriteLine("<PassThrIncNatureLTCG>" & 0 & "</PassThrIncNatureLTCG>")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then writer.WriteLine("<PassThrIncNatureLTCGUs112A>" & 0 & "</PassThrIncNatureLTCGUs112A>")
            writer.WriteLine("<PassThrIncNatureLTCG10Per>" & 0 & "</PassThrIncNatureLTCG10Per>")
                writer.WriteLine("<PassThrIncNatureLTCG20Per>" & 0 & "</PassThrIncNatureLTCG20Per>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then writer.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            writer.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If
        ' fig_3385 is added to lLT20 for every year, including years before 2015.
        lLT20 = lLT20 + Val(RC1.Fields("fig_3385").Value & "")
        ' DP_1 is added to both stored totals, fig_3390 and fig_3400. With fig_3390 = 400000 and
        ' DP_1 = 50000, TotalLTCG is 450000.
        writer.WriteLine("<TotalLTCG>" & Val(RC1.Fields("fig_3390").Value & "") + DP_1 & "</TotalLTCG>")
        writer.WriteLine("</LongTermCapGain>")
        writer.WriteLine("<IncChargeableHeadCapGain>" & Val(RC1.Fields("fig_3400").Value & "") + DP_1 & "</IncChargeableHeadCapGain>")
        ' The blank row, if one was added, is discarded before closing, as in the short-term
        ' block.
        If RC1.EditMode = ADODB.EditModeEnum.adEditAdd Then RC1.CancelUpdate()
        RC1.Close()

        ' TDC sums num1 over the Cap2014_4 rows for TotDeductClaim, and stays 0 when there are
        ' none.
        Dim TDC As Double
        TDC = 0


        writer.WriteLine("<DeducClaimInfo>")
        ' Before 2018, every Cap2014_4 row becomes one generic DeducClaimDtls entry with its
        ' section code upper-cased. txt2 is passed through the shared date conversion.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            RC1.MoveFirst()
            Do While (Not RC1.EOF)
                writer.WriteLine("<DeducClaimDtls>")
                writer.WriteLine("<DeductedSecCode>" & UCase(RC1.Fields("txt1").Value & "") & "</DeductedSecCode>")
                writer.WriteLine("<AmtDeducted>" & Val(RC1.Fields("num1").Value & "") & "</AmtDeducted>")
                writer.WriteLine("<CostofAsset>" & Val(RC1.Fields("num2").Value & "") & "</CostofAsset>")
                writer.WriteLine("<DateofAcquist>" & JalriviaDate(RC1.Fields("txt2").Value & "") & "</DateofAcquist>")
                writer.WriteLine("<AmtDeposited>" & Val(RC1.Fields("num3").Value & "") & "</AmtDeposited>")
                writer.WriteLine("</DeducClaimDtls>")
                TDC = TDC + Val(RC1.Fields("num1").Value & "")
                RC1.MoveNext()
            Loop
        End If
            RC1.Close()
            Else
                Dim LTypes As String = ""
                ' From 2018, rows are sorted by txt1, and each is written under an element named
                ' for its section. A txt1 outside 54, 54B, 54EC, 54EE and 54F writes nothing, but
                ' its num1 still counts in TDC. Matching uses the upper-cased value, so 54ec is
                ' accepted.
                RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'Cap2014_4' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If RC1.RecordCount > 0 Then
                    RC1.MoveFirst()
                    Do While (RC1.EOF = False)
                        Select Case UCase(RC1.Fields("TXT1").Value & "")
                            Case Is = "54"
                                writer.WriteLine("<DeducClaimDtlsUs54>")
                                writer.WriteLine("<DateofTransfer>" & JalriviaDate(RC1.Fields("txt4").Value & "") & "</DateofTransfer>")
                                writer.WriteLine("<CostofNewResHouse>" & Val(RC1.Fields("num2").Value & "") & "</CostofNewResHouse>")
                                writer.WriteLine("<DateofPurchase>" & JalriviaDate(RC1.Fields("txt2").Value & "") & "</DateofPurchase>")
                                writer.WriteLine("<AmtDeposited>" & Val(RC1.Fields("num3").Value & "") & "</AmtDeposited>")
                                writer.WriteLine("<AmtDeducted>" & Val(RC1.Fields("num1").Value & "") & "</AmtDeducted>")
                                writer.WriteLine("</DeducClaimDtlsUs54>")
                            Case Is = "54B"
                                writer.WriteLine("<DeducClaimDtlsUs54B>")
                                writer.WriteLine("<DateofTransfer>" & JalriviaDate(RC1.Fields("txt4").Value & "") & "</DateofTransfer>")
                                writer.WriteLine("<CostofNewAgriLand>" & Val(RC1.Fields("num2").Value & "") & "</CostofNewAgriLand>")
                                writer.WriteLine("<DateofPurchase>" & JalriviaDate(RC1.Fields("txt2").Value & "") & "</DateofPurchase>")
                                writer.WriteLine("<AmtDeposited>" & Val(RC1.Fields("num3").Value & "") & "</AmtDeposited>")
                                writer.WriteLine("<AmtDeducted>" & Val(RC1.Fields("num1").Value & "") & "</AmtDeducted>")

                                writer.WriteLine("</DeducClaimDtlsUs54B>")
                            ' 54EC and 54EE record an invested amount and an investment date
                            ' instead of a purchase cost, and have no AmtDeposited element.
                            Case Is = "54EC"
                                writer.WriteLine("<DeducClaimDtlsUs54EC>")
                                writer.WriteLine("<DateofTransfer>" & JalriviaDate(RC1.Fields("txt4").Value & "") & "</DateofTransfer>")
                                writer.WriteLine("<AmtInvested>" & Val(RC1.Fields("num2").Value & "") & "</AmtInvested>")
                                writer.WriteLine("<DateofInvestment>" & JalriviaDate(RC1.Fields("txt2").Value & "") & "</DateofInvestment>")
                                writer.WriteLine("<AmtDeducted>" & Val(RC1.Fields("num1").Value & "") & "</AmtDeducted>")
                                writer.WriteLine("</DeducClaimDtlsUs54EC>")
                            Case Is = "54EE"
                                writer.WriteLine("<DeducClaimDtlsUs54EE>")
                                writer.WriteLine("<DateofTransfer>" & JalriviaDate(RC1.Fields("txt4").Value & "") & "</DateofTransfer>")
                                writer.WriteLine("<AmtInvested>" & Val(RC1.Fields("num2").Value & "") & "</AmtInvested>")
                                writer.WriteLine("<DateofInvestment>" & JalriviaDate(RC1.Fields("txt2").Value & "") & "</DateofInvestment>")
                                writer.WriteLine("<AmtDeducted>" & Val(RC1.Fields("num1").Value & "") & "</AmtDeducted>")
                                writer.WriteLine("</DeducClaimDtlsUs54EE>")
                            Case Is = "54F"
                                writer.WriteLine("<DeducClaimDtlsUs54F>")
                                writer.WriteLine("<DateofTransfer>" & JalriviaDate(RC1.Fields("txt4").Value & "") & "</DateofTransfer>")
                                writer.WriteLine("<CostofNewResHouse>" & Val(RC1.Fields("num2").Value & "") & "</CostofNewResHouse>")
                                writer.WriteLine("<DateofPurchase>" & JalriviaDate(RC1.Fields("txt2").Value & "") & "</DateofPurchase>")
                                writer.WriteLine("<AmtDeposited>" & Val(RC1.Fields("num3").Value & "") & "</AmtDeposited>")
                                writer.WriteLine("<AmtDeducted>" & Val(RC1.Fields("num1").Value & "") & "</AmtDeducted>")
                                writer.WriteLine("</DeducClaimDtlsUs54F>")
                        End Select
                        ' This addition sits outside the Select, so it runs for every row, matched
                        ' or not.
                        TDC = TDC + Val(RC1.Fields("num1").Value & "")
                        RC1.MoveNext()
                    Loop
                End If
                RC1.Close()
            End If

        ' Two claim rows of 300000 and 200000 give a TotDeductClaim of 500000.
        writer.WriteLine("<TotDeductClaim>" & TDC & "</TotDeductClaim>")
        writer.WriteLine("</DeducClaimInfo>")

        ' The first row restates each negative bucket as a positive loss: lSTGRP = -15000 gives a
        ' StclSetoffAppRate of 15000. Zero or positive totals give 0, and the DTAA columns are
        ' always 0.
        writer.WriteLine("<CurrYrLosses>")
        writer.WriteLine("<InLossSetOff>")
        writer.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        writer.WriteLine("<StclSetoff15Per>" & IIf(lST15 < 0, lST15 * -1, 0) & "</StclSetoff15Per>")
        writer.WriteLine("<StclSetoff30Per>" & IIf(lST30 < 0, lST30 * -1, 0) & "</StclSetoff30Per>")
        writer.WriteLine("<StclSetoffAppRate>" & IIf(lSTGRP < 0, lSTGRP * -1, 0) & "</StclSetoffAppRate>")
        writer.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        writer.WriteLine("<LtclSetOff10Per>" & IIf(lLT10 < 0, lLT10 * -1, 0) & "</LtclSetOff10Per>")
        writer.WriteLine("<LtclSetOff20Per>" & IIf(lLT20 < 0, lLT20 * -1, 0) & "</LtclSetOff20Per>")
        writer.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        writer.WriteLine("</InLossSetOff>")
        ' VT13 to VT17 sum the set-off amounts read from the BCap rows below, one per loss column.
        ' VT13 is the 15 percent column, VT14 the 30 percent, VT15 the applicable rate, VT16 the
        ' 10 percent long-term and VT17 the 20 percent long-term. They feed the total and
        ' remaining rows.
        Dim VT13 As Double
        Dim VT14 As Double
        Dim VT15 As Double
        Dim VT16 As Double
        Dim VT17 As Double
        VT13 = 0
        VT14 = 0
        VT15 = 0
        VT16 = 0
        VT17 = 0
        writer.WriteLine("<InStcg15Per>")
        writer.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' Only the positive part of lST15 counts as income; a negative lST15 gives 0 here and
        ' appears as a loss above.
        writer.WriteLine("<CurrYearIncome>" & IIf(lST15 > 0, lST15, 0) & "</CurrYearIncome>")
        writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        ' BCap2014_1 num3 is applicable-rate loss set off against this bucket. lST15 = 40000 and
        ' num3 = 10000 give a CurrYrCapGain of 30000, which is also stored in CFIG1. Without the
        ' row, CurrYrCapGain is written as 0 and CFIG1 is not assigned.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<StclSetoffAppRate>" & RC1.Fields("num3").Value & "</StclSetoffAppRate>")
            VT15 = VT15 + Val(RC1.Fields("num3").Value & "")
            writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            writer.WriteLine("<CurrYrCapGain>" & IIf(lST15 > 0, lST15, 0) - Val(RC1.Fields("num3").Value & "") & "</CurrYrCapGain>")

            CFIG1 = IIf(lST15 > 0, lST15, 0) - Val(RC1.Fields("num3").Value & "")
        Else
            writer.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            writer.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")

        End If
        RC1.Close()
        writer.WriteLine("</InStcg15Per>")
        writer.WriteLine("<InStcg30Per>")
        writer.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        writer.WriteLine("<CurrYearIncome>" & IIf(lST30 > 0, lST30, 0) & "</CurrYearIncome>")

        writer.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        writer.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        writer.WriteLine("<CurrYrCapGain>" & IIf(lST30 > 0, lST30, 0) & "</CurrYrCapGain>")

        ' Because lST30 is always 0 here, both the income and CFIG2 come out as 0.
        CFIG2 = IIf(lST30 > 0, lST30, 0)
        writer.WriteLine("</InStcg30Per>")
        writer.WriteLine("<InStcgAppRate>")
        writer.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        writer.WriteLine("<CurrYearIncome>" & IIf(lSTGRP > 0, lSTGRP, 0) & "</CurrYearIncome>")
        ' BCap2014_3 num1 is 15 percent loss set off against applicable-rate gains, and it is
        ' added to VT13. CFIG3 gets the remainder: lSTGRP = 60000 and num1 = 5000 give 55000.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<StclSetoff15Per>" & RC1.Fields("num1").Value & "</StclSetoff15Per>")

            VT13 = VT13 + Val(RC1.Fields("num1").Value & "")
            writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            writer.WriteLine("<CurrYrCapGain>" & IIf(lSTGRP > 0, lSTGRP, 0) - Val(RC1.Fields("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = IIf(lSTGRP > 0, lSTGRP, 0) - Val(RC1.Fields("num1").Value & "")
        Else
            writer.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            writer.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        RC1.Close()
        writer.WriteLine("</InStcgAppRate>")
        ' The DTAA bucket rows, short and long term, are written with zeros.
        writer.WriteLine("<InStcgDTAARate>")
        writer.WriteLine("<TypeOfCapGain>STCG_PER_DTAA_RATE</TypeOfCapGain>")
        writer.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        writer.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        writer.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        writer.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        writer.WriteLine("</InStcgDTAARate>")
        writer.WriteLine("<InLtcg10Per>")
        writer.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        ' The income for the 10 percent bucket is the positive part of lLT10 plus DP_1, so the
        ' OLDCAP1 gain counts here even when lLT10 is negative.
        writer.WriteLine("<CurrYearIncome>" & IIf(lLT10 > 0, lLT10, 0) + DP_1 & "</CurrYearIncome>")

        ' BCap2014_4 num1, num2, num3 and num5 are the 15 percent, 30 percent, applicable-rate and
        ' 20 percent losses set off here, each added to its VT total; num4 is not read. lLT10 =
        ' 200000, DP_1 = 50000, num1 = 10000, num2 = 0, num3 = 20000 and num5 = 5000 give a
        ' CurrYrCapGain and CFIG4 of 215000.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            writer.WriteLine("<StclSetoff15Per>" & RC1.Fields("num1").Value & "</StclSetoff15Per>")
            writer.WriteLine("<StclSetoff30Per>" & RC1.Fields("num2").Value & "</StclSetoff30Per>")
            writer.WriteLine("<StclSetoffAppRate>" & RC1.Fields("num3").Value & "</StclSetoffAppRate>")
            writer.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            writer.WriteLine("<LtclSetOff20Per>" & RC1.Fields("num5").Value & "</LtclSetOff20Per>")
            writer.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
            VT13 = VT13 + Val(RC1.Fields("num1").Value & "")
            VT14 = VT14 + Val(RC1.Fields("num2").Value & "")
            VT15 = VT15 + Val(RC1.Fields("num3").Value & "")
            VT17 = VT17 + Val(RC1.Fields("num5").Value & "")
            writer.WriteLine("<CurrYrCapGain>" & IIf(lLT10 > 0, lLT10, 0) + DP_1 - Val(RC1.Fields("num1").Value & "") - Val(RC1.Fields("num2").Value & "") - Val(RC1.Fields("num3").Value & "") - Val(RC1.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(lLT10 > 0, lLT10, 0) + DP_1 - Val(RC1.Fields("num1").Value & "") - Val(RC1.Fields("num2").Value & "") - Val(RC1.Fields("num3").Value & "") - Val(RC1.Fields("num5").Value & "")

        Else
            writer.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            writer.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            writer.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            writer.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            writer.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
            writer.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")

        End If
        RC1.Close()
        writer.WriteLine("</InLtcg10Per>")
        writer.WriteLine("<InLtcg20Per>")
        writer.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        writer.WriteLine("<CurrYearIncome>" & IIf(lLT20 > 0, lLT20, 0) & "</CurrYearIncome>")
        ' BCap2014_5 num1 to num4 are the 15 percent, 30 percent, applicable-rate and 10 percent
        ' losses set off against the 20 percent bucket. CFIG5 is assigned only when the row
        ' exists.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'" & " and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then

            writer.WriteLine("<StclSetoff15Per>" & RC1.Fields("num1").Value & "</StclSetoff15Per>")
            writer.WriteLine("<StclSetoff30Per>" & RC1.Fields("num2").Value & "</StclSetoff30Per>")
            writer.WriteLine("<StclSetoffAppRate>" & RC1.Fields("num3").Value & "</StclSetoffAppRate>")
            writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            writer.WriteLine("<LtclSetOff10Per>" & RC1.Fields("num4").Value & "</LtclSetOff10Per>")
            writer.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            writer.WriteLine("<CurrYrCapGain>" & IIf(lLT20 > 0, lLT20, 0) - Val(RC1.Fields("num1").Value & "") - Val(RC1.Fields("num2").Value & "") - Val(RC1.Fields("num3").Value & "") - Val(RC1.Fields("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(lLT20 > 0, lLT20, 0) - Val(RC1.Fields("num1").Value & "") - Val(RC1.Fields("num2").Value & "") - Val(RC1.Fields("num3").Value & "") - Val(RC1.Fields("num4").Value & "")
            VT13 = VT13 + Val(RC1.Fields("num1").Value & "")
            VT14 = VT14 + Val(RC1.Fields("num2").Value & "")
            VT15 = VT15 + Val(RC1.Fields("num3").Value & "")
            VT16 = VT16 + Val(RC1.Fields("num4").Value & "")

        Else
            writer.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            writer.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            writer.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            writer.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            ' Unlike the other buckets, this no-row branch writes the positive income as
            ' CurrYrCapGain instead of 0.
            writer.WriteLine("<CurrYrCapGain>" & IIf(lLT20 > 0, lLT20, 0) & "</CurrYrCapGain>")

        End If
        RC1.Close()
        writer.WriteLine("</InLtcg20Per>")
        writer.WriteLine("<InLtcgDTAARate>")
        writer.WriteLine("<TypeOfCapGain>LTCG_PER_DTAA_RATE</TypeOfCapGain>")
        writer.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        writer.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        writer.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        writer.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        writer.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        writer.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
        writer.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
        writer.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        writer.WriteLine("</InLtcgDTAARate>")
        ' Each total adds the same loss column across the BCap rows. For example, VT13 is
        ' BCap2014_3 num1 plus BCap2014_4 num1 plus BCap2014_5 num1.
        writer.WriteLine("<TotLossSetOff>")
        writer.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        writer.WriteLine("<StclSetoff15Per>" & VT13 & "</StclSetoff15Per>")
        writer.WriteLine("<StclSetoff30Per>" & VT14 & "</StclSetoff30Per>")
        writer.WriteLine("<StclSetoffAppRate>" & VT15 & "</StclSetoffAppRate>")
        writer.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        writer.WriteLine("<LtclSetOff10Per>" & VT16 & "</LtclSetOff10Per>")
        writer.WriteLine("<LtclSetOff20Per>" & VT17 & "</LtclSetOff20Per>")
        writer.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        writer.WriteLine("</TotLossSetOff>")
        ' The remaining loss is the reported loss minus the amount set off: lSTGRP = -15000 and
        ' VT15 = 6000 give 9000. A bucket that is not negative gives 0, whatever its VT total.
        writer.WriteLine("<LossRemainSetOff>")
        writer.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        writer.WriteLine("<StclSetoff15Per>" & IIf(lST15 < 0, (lST15 * -1) - VT13, 0) & "</StclSetoff15Per>")
        writer.WriteLine("<StclSetoff30Per>" & IIf(lST30 < 0, (lST30 * -1) - VT14, 0) & "</StclSetoff30Per>")
        writer.WriteLine("<StclSetoffAppRate>" & IIf(lSTGRP < 0, (lSTGRP * -1) - VT15, 0) & "</StclSetoffAppRate>")
        writer.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        writer.WriteLine("<LtclSetOff10Per>" & IIf(lLT10 < 0, (lLT10 * -1) - VT16, 0) & "</LtclSetOff10Per>")
        writer.WriteLine("<LtclSetOff20Per>" & IIf(lLT20 < 0, (lLT20 * -1) - VT17, 0) & "</LtclSetOff20Per>")
        writer.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        writer.WriteLine("</LossRemainSetOff>")
        writer.WriteLine("</CurrYrLosses>")
        ' ret_cgain is opened a fourth time for the quarterly accrual figures, with a blank row
        ' added when none exists. RC1 stays on this row until after ScheduleCG closes.
        RC1.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount = 0 Then RC1.AddNew()
        writer.WriteLine("<AccruOrRecOfCG>")
        writer.WriteLine("<ShortTermUnder15Per>")
        writer.WriteLine("<DateRange>")
        'happen for ay 2017-18 also....because source doc of cg has not been corrected
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then writer.WriteLine("<Upto15Of6>" & IIf(Val(RC1.Fields("Fig_s1_5").Value.ToString & "") > 0, RC1.Fields("Fig_s1_5").Value.ToString, 0) & "</Upto15Of6> ")
        writer.WriteLine("<Up16Of6To15Of9>" & RC1.Fields("Fig_s1_1").Value.ToString & "" & "</Up16Of6To15Of9> ")
        writer.WriteLine("<Up16Of9To15Of12>" & RC1.Fields("Fig_s1_2").Value.ToString & "" & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & RC1.Fields("Fig_s1_3").Value.ToString & "" & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & RC1.Fields("Fig_s1_4").Value.ToString & "" & "</Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</ShortTermUnder15Per>")
        ' The 30 percent and DTAA rows are zeros. The 30 percent row includes its first period
        ' only from 2017, while the DTAA rows always include it.
        writer.WriteLine(" <ShortTermUnder30Per>")
        writer.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then writer.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        writer.WriteLine("<Up16Of6To15Of9>" & 0 & "</Up16Of6To15Of9>")
        writer.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</ShortTermUnder30Per>")
        writer.WriteLine(" <ShortTermUnderAppRate>")
        writer.WriteLine(" <DateRange>")
        ' The applicable-rate periods come from Fig_s1_c and Fig_s1 to Fig_s4, with the same
        ' positive-only rule for the first period as the 15 percent row.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then writer.WriteLine("<Upto15Of6>" & IIf(Val(RC1.Fields("Fig_s1_c").Value.ToString & "") > 0, RC1.Fields("Fig_s1_c").Value.ToString, 0) & "</Upto15Of6> ")
        writer.WriteLine("<Up16Of6To15Of9>" & RC1.Fields("Fig_s1").Value.ToString & "" & "</Up16Of6To15Of9> ")
        writer.WriteLine("<Up16Of9To15Of12>" & RC1.Fields("Fig_s2").Value.ToString & "" & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & RC1.Fields("Fig_s3").Value.ToString & "" & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & RC1.Fields("Fig_s4").Value.ToString & "" & " </Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</ShortTermUnderAppRate>")
        writer.WriteLine("<ShortTermUnderDTAARate>")
        writer.WriteLine(" <DateRange>")
        writer.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        writer.WriteLine("<Up16Of6To15Of9>" & 0 & "</Up16Of6To15Of9> ")
        writer.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</ShortTermUnderDTAARate>")
        writer.WriteLine(" <LongTermUnder10Per>")
        writer.WriteLine(" <DateRange>")
        'happen for ay 2017-18 also....because source doc of cg has not been corrected
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then writer.WriteLine("<Upto15Of6>" & IIf(Val(RC1.Fields("Fig_l1_5").Value.ToString & "") > 0, RC1.Fields("Fig_l1_5").Value.ToString, 0) & "</Upto15Of6> ")
        writer.WriteLine("<Up16Of6To15Of9>" & RC1.Fields("Fig_l1_1").Value.ToString & "" & "</Up16Of6To15Of9> ")
        writer.WriteLine("<Up16Of9To15Of12>" & RC1.Fields("Fig_l1_2").Value.ToString & "" & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & RC1.Fields("Fig_l1_3").Value.ToString & "" & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & RC1.Fields("Fig_l1_4").Value.ToString & "" & "</Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</LongTermUnder10Per>")
        writer.WriteLine(" <LongTermUnder20Per>")
        writer.WriteLine(" <DateRange>")
        'happen for ay 2017-18 also....because source doc of cg has not been corrected
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then writer.WriteLine("<Upto15Of6>" & IIf(Val(RC1.Fields("Fig_l1_c").Value.ToString & "") > 0, RC1.Fields("Fig_l1_c").Value.ToString, 0) & "</Upto15Of6> ")
        writer.WriteLine("<Up16Of6To15Of9>" & RC1.Fields("Fig_l1").Value.ToString & "" & "</Up16Of6To15Of9> ")
        writer.WriteLine("<Up16Of9To15Of12>" & RC1.Fields("Fig_l2").Value.ToString & "" & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & RC1.Fields("Fig_l3").Value.ToString & "" & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & RC1.Fields("Fig_l4").Value.ToString & "" & "</Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</LongTermUnder20Per>")
        writer.WriteLine("<LongTermUnderDTAARate>")
        writer.WriteLine(" <DateRange>")
        writer.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        writer.WriteLine("<Up16Of6To15Of9>" & 0 & "</Up16Of6To15Of9> ")
        writer.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        writer.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        writer.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        writer.WriteLine("</DateRange>")
        writer.WriteLine("</LongTermUnderDTAARate>")
        writer.WriteLine("</AccruOrRecOfCG>")
        ' ScheduleCG closes before the LTCG112A text below, so those lines land after the schedule
        ' in the output.
        writer.WriteLine("</ScheduleCG>")
        ' At this point RC1 is still open on the ret_cgain row read for the
        ' quarterly figures.
        If RC1.State = ADODB.ObjectStateEnum.adStateOpen AndAlso RC1.EditMode = ADODB.EditModeEnum.adEditAdd Then RC1.CancelUpdate()
        If RC1.State = ADODB.ObjectStateEnum.adStateOpen Then RC1.Close()
        ' Each LTCG112A row's txtmem text is written trimmed, as one line, in the order the
        ' query's val(num1) sort gives. No escaping is applied, so the stored text is copied as it
        ' stands.
        RC1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' " & " and type='LTCG112A' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RC1.RecordCount > 0 Then
            RC1.MoveFirst()
            Do While (RC1.EOF = False)
                writer.WriteLine(Trim(RC1.Fields("txtmem").Value & ""))
                RC1.MoveNext()
            Loop
        End If
        RC1.Close()
        Finally
            writer.Close()
        End Try
    End Sub
End Class

' Builds a capital-gains schedule as XML text and appends it to the file named by ClientPath plus
' "_Dup". CapGain_2019 reads the client's rows from the efile and ret_cgain tables. Every query
' goes through CodeCommand, so its one ? placeholder is bound to the trimmed Glcode. The first
' four characters of Glyear give the year, which switches elements on or off at 2015, 2017, 2018
' and 2020. While the short-term and long-term sections are written, gains are summed into rate
' buckets that the loss set-off section then reuses, so the sections must keep this order.
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum

Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each call builds a new command on Connection2 with one input parameter, named code, holding
    ''' Glcode with its leading and trailing spaces removed. Every query passed in therefore uses a
    ''' single ? placeholder, and that placeholder is for the client code. Glcode is read again on
    ''' each call, so if it changes between calls, the later queries return rows for the new value.
    ''' The parameter is declared as a wide-character string of up to 255 characters.
    ''' </summary>
    Private Function CodeCommand(ByVal Sql As String) As ADODB.Command
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = Connection2
        Cmd.CommandText = Sql
        Cmd.Parameters.Append(Cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        Return Cmd
    End Function

    ''' <summary>
    ''' Writes the whole schedule in one pass: query, write, accumulate. The bucket totals gathered
    ''' on the way decide the loss set-off rows near the end. CFIG2 is set on every run, while
    ''' CFIG1, CFIG3, CFIG4 and CFIG5 are set only when their set-off row exists.
    ''' </summary>
    Private Sub CapGain_2019()
        ' Holds txt4 of the OLDCAP1 row and stays 0 without one. It is added on top of the 10%
        ' bucket income, TotalLTCG and TotScheduleCGFor23.
        Dim LtCgAmount1 As Double = 0
        ' Sum of num3 over the client's L_2015_DEEM rows, read only from 2015 on. It is subtracted
        ' from the SaleofAssetNA amounts and added into TotalAmtDeemedLtcg.
        Dim Ttt_2015 As Double = 0
        ' The short-term counterpart, summed from S_2015_DEEM rows. It is subtracted from the
        ' other-assets amounts and added into TotalAmtDeemedStcg.
        Dim Ttt_2015_s As Double = 0
        ' Running gain per short-term bucket. Stt_1 gets the 1A equity gain plus STCGForSet. Stt_3
        ' gets the land, other-asset and deemed gains. In the set-off section, a negative total is
        ' reported as a loss and a positive one as current-year income.
        Dim Stt_1 As Double = 0
        Dim Stt_2 As Double = 0
        Dim Stt_3 As Double = 0
        ' Ltt_1 gets the 112A equity gain plus m2_7. Ltt_2 gets the land, bond, other-asset and
        ' deemed long-term gains. Both use the figures as stored, before the deductions applied to
        ' the amounts written out.
        Dim Ltt_1 As Double = 0
        Dim Ltt_2 As Double = 0
        Dim Rs1 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount the true number of rows, which every RecordCount
        ' > 0 test in this method depends on. The setting stays in force across each Close and
        ' reopen of Rs1.
        Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim LtCG As Double = 0
        Dim STCGForSet As Double = 0
        Dim LTCGForSet As Double = 0
        Dim m2_7 As Double = 0
        Dim m2_8 As Double = 0

        ' Only the first PTIINC row is read; with no row, all five figures stay 0. Val keeps only
        ' the leading numeric part of a field, so Null or blank becomes 0 and "1,500" becomes 1.
        ' STCGForSet and LTCGForSet are taken off the short-term other-assets amounts and feed the
        ' pass-through lines. m2_8 is taken off SaleofAssetNA, and m2_7 joins the 10% bucket.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'PTIINC'"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            Rs1.MoveFirst()
            LtCG = Val(Rs1.Fields("num1").Value & "")
            STCGForSet = Val(Rs1.Fields("num2").Value & "")
            LTCGForSet = Val(Rs1.Fields("num3").Value & "")
            m2_7 = Val(Rs1.Fields("num4").Value & "")
            m2_8 = Val(Rs1.Fields("num5").Value & "")
        End If
        ' Rs1 is closed after each query and opened again for the next one, because an ADO
        ' recordset must be closed before Open is called on it again.
        Rs1.Close()

        ' Rs2 is a second recordset for the lookups made while Rs1 still holds an open set.
        Dim Rs2 As New ADODB.Recordset
        Rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' FileMode.Append creates the file if it is missing and otherwise writes after its current
        ' end, so this fragment follows whatever the file already holds. The StreamWriter owns the
        ' stream, so closing it also closes FW.
        Dim FW As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim SW As New System.IO.StreamWriter(FW)
        Dim ll As String = ""
        Try

        ' Val(Mid(Glyear, 1, 4)) takes the first four characters as the year, so "2019-20" gives
        ' 2019. A value that does not start with digits gives 0, which fails every >= test in this
        ' method and passes every < test.
        If Val(Mid(Glyear, 1, 4)) >= 2015 Then
            '2015 new
            Rs2.Open(CodeCommand("select sum(num3) as [TTT] from efile where code = ? and type = 'L_2015_DEEM'"), , adOpenStatic, adLockOptimistic)
            ' A sum query returns one row even when no rows match, and its total is then Null,
            ' which Val turns into 0. MoveLast simply lands on that single row.
            If Rs2.RecordCount > 0 Then
                Rs2.MoveLast()
                Ttt_2015 = Val(Rs2.Fields("ttt").Value & "")
            End If
            Rs2.Close()
            '2015 new
            Rs2.Open(CodeCommand("select sum(num3) as [TTT] from efile where code = ? and type = 'S_2015_DEEM'"), , adOpenStatic, adLockOptimistic)
            If Rs2.RecordCount > 0 Then
                Rs2.MoveLast()
                Ttt_2015_s = Val(Rs2.Fields("ttt").Value & "")
            End If
            Rs2.Close()
        End If

        ' Elements are built by joining strings. The & operator turns numbers into text using the
        ' current culture, so the machine's decimal separator is what appears in the output. Each
        ' branch writes its own opening and closing tags, which keeps the fragment balanced
        ' whichever sections are skipped.
        SW.WriteLine("<ScheduleCGFor23>")
        SW.WriteLine("<ShortTermCapGainFor23>")

        ' Short-term sale of land or building. num1 to num10 of the first Cap2014_1 row are
        ' written in order, and the whole block is left out when the client has no such row.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'Cap2014_1'"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<SaleofLandBuild>")
            SW.WriteLine("<SaleofLandBuildDtls>")
            SW.WriteLine("<FullConsideration>" & Val(Rs1.Fields("num1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<PropertyValuation>" & Val(Rs1.Fields("num2").Value & "") & "</PropertyValuation>")
            SW.WriteLine("<FullConsideration50C>" & Val(Rs1.Fields("num3").Value & "") & "</FullConsideration50C>")
            SW.WriteLine("<AquisitCost>" & Val(Rs1.Fields("num4").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(Rs1.Fields("num5").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(Rs1.Fields("num6").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(Rs1.Fields("num7").Value & "") & "</TotalDedn>")
            SW.WriteLine("<Balance>" & Val(Rs1.Fields("num8").Value & "") & "</Balance>")
            SW.WriteLine("<DeductionUs54B>" & Val(Rs1.Fields("num9").Value & "") & "</DeductionUs54B>")
            SW.WriteLine("<STCGonImmvblPrprty>" & Val(Rs1.Fields("num10").Value & "") & "</STCGonImmvblPrprty>")
            ' Stt_3 takes num10 as stored, so a negative value here counts toward the app-rate
            ' short-term loss.
            Stt_3 = Stt_3 + Val(Rs1.Fields("num10").Value & "")
            ' Buyer rows are the CAP_H_B rows with S in new1; the long-term block reads the rows
            ' with L. Only the buyer name and address pass through SecurityElement.Escape, which
            ' turns <, >, &, quotes and apostrophes into entities. The PAN, share, amount and pin
            ' columns are written as stored.
            Rs2.Open(CodeCommand("select * from efile where code = ? and type = 'CAP_H_B' and new1 = 'S'"), , adOpenStatic, adLockOptimistic)
            If Rs2.RecordCount > 0 Then
                SW.WriteLine("<TrnsfImmblPrprty>")
                Do Until Rs2.EOF
                    SW.WriteLine("<TrnsfImmblPrprtyDtls>")
                    SW.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(Rs2.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    ' The PAN element is left out when txt2 is blank or holds only spaces.
                    If Trim(Rs2.Fields("txt2").Value & "") <> "" Then
                        SW.WriteLine("<PANofBuyer>" & Rs2.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    SW.WriteLine("<PercentageShare>" & Rs2.Fields("txt3").Value & "</PercentageShare>")
                    SW.WriteLine("<Amount>" & Rs2.Fields("num1").Value & "</Amount>")
                    SW.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(Rs2.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    SW.WriteLine("<PinCode>" & Rs2.Fields("txt4").Value & "</PinCode>")
                    SW.WriteLine("</TrnsfImmblPrprtyDtls>")
                    Rs2.MoveNext()
                Loop
                SW.WriteLine("</TrnsfImmblPrprty>")
            End If
            Rs2.Close()
            SW.WriteLine("</SaleofLandBuildDtls>")
            SW.WriteLine("</SaleofLandBuild>")
        End If
        Rs1.Close()

        ' The 1A equity figures come from two efile rows. NCAP1 supplies the consideration and
        ' costs, then Rs1 is closed and reopened on NCAP2 for the totals and gain. The Close after
        ' End If closes the NCAP2 set, or the NCAP1 set when no NCAP1 row exists.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'NCAP1'"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<EquityMFonSTT>")
            SW.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            SW.WriteLine("<EquityMFonSTTDtls>")
            SW.WriteLine("<FullConsideration>" & Val(Rs1.Fields("txt1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(Rs1.Fields("txt2").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(Rs1.Fields("txt3").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(Rs1.Fields("num1").Value & "") & "</ExpOnTrans>")
            Rs1.Close()
            Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'NCAP2'"), , adOpenStatic, adLockOptimistic)
            SW.WriteLine("<TotalDedn>" & Val(Rs1.Fields("txt1").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")
            SW.WriteLine("<BalanceCG>" & Val(Rs1.Fields("txt2").Value & "") & "</BalanceCG>")
            SW.WriteLine("<LossSec94of7Or94of8>" & Val(Rs1.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            SW.WriteLine("<CapgainonAssets>" & Val(Rs1.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' Stt_1 starts from NCAP2 num1. STCGForSet is added to it after the long-term section.
            Stt_1 = Stt_1 + Val(Rs1.Fields("num1").Value & "")
            SW.WriteLine("</EquityMFonSTTDtls>")
            SW.WriteLine("</EquityMFonSTT>")
        End If
        Rs1.Close()
        ' The NRI blocks carry only zeros. From 2018, four unquoted-share elements are added ahead
        ' of FullConsideration.
        SW.WriteLine("<NRITransacSec48Dtl>")
        SW.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        SW.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        SW.WriteLine("</NRITransacSec48Dtl>")
        SW.WriteLine("<NRISecur115AD>")
        If Val(Mid(Glyear, 1, 4)) >= 2018 Then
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
        ' The ret_cgain fields are read through RowFieldVal, so without a row they are 0.
        Rs1.Open(CodeCommand("select * from ret_cgain where code = ?"), , adOpenStatic, adLockOptimistic)
        SW.WriteLine("<SaleOnOtherAssets>")
        ' From 2018 the block opens with figures from the first SHR_OTH row. txt1 fills three
        ' elements, and txt2 less LTCGForSet fills the fourth, so txt2 50000 with LTCGForSet 8000
        ' gives 42000. Arithmetic binds tighter than &, so the subtraction is done before the text
        ' is joined.
        If Val(Mid(Glyear, 1, 4)) >= 2018 Then
            Rs2.Open(CodeCommand("select * from efile  where code  = ? and  type  = 'SHR_OTH'"), , adOpenStatic, adLockOptimistic)
            If Rs2.RecordCount > 0 Then
                SW.WriteLine("<FullValueConsdRecvUnqshr>" & Val(Rs2.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                SW.WriteLine("<FairMrktValueUnqshr>" & Val(Rs2.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                SW.WriteLine("<FullValueConsdSec50CA>" & Val(Rs2.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                SW.WriteLine("<FullValueConsdOthUnqshr>" & Val(Rs2.Fields("txt2").Value & "") - LTCGForSet & "</FullValueConsdOthUnqshr>")
            Else
                SW.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                SW.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                SW.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                SW.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            Rs2.Close()
        End If
        ' FullConsideration, BalanceCG and CapgainonAssets each take Ttt_2015_s and LTCGForSet off
        ' the stored figure. For example, fig_607 100000 with Ttt_2015_s 5000 and LTCGForSet 8000
        ' gives 87000. The deduction figures in between are written unchanged.
        SW.WriteLine("<FullConsideration>" & RowFieldVal(Rs1, "fig_607") - Ttt_2015_s - LTCGForSet & "</FullConsideration>")
        SW.WriteLine("<DeductSec48>")
        SW.WriteLine("<AquisitCost>" & RowFieldVal(Rs1, "fig_609") & "</AquisitCost>")
        SW.WriteLine("<ImproveCost>" & RowFieldVal(Rs1, "fig_610") & "</ImproveCost>")
        SW.WriteLine("<ExpOnTrans>" & RowFieldVal(Rs1, "fig_611") & "</ExpOnTrans>")
        SW.WriteLine("<TotalDedn>" & RowFieldVal(Rs1, "fig_biv") & "</TotalDedn>")
        SW.WriteLine("</DeductSec48>")
        SW.WriteLine("<BalanceCG>" & RowFieldVal(Rs1, "fig_616") - Ttt_2015_s - LTCGForSet & "</BalanceCG>")
        SW.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(Rs1, "fig_947") & "</LossSec94of7Or94of8>")
        SW.WriteLine("<CapgainonAssets>" & RowFieldVal(Rs1, "fig_2f") - Ttt_2015_s - LTCGForSet & "</CapgainonAssets>")
        SW.WriteLine("</SaleOnOtherAssets>")
        ' Stt_3 adds fig_2f as stored, without the two deductions applied to CapgainonAssets.
        Stt_3 = Stt_3 + RowFieldVal(Rs1, "fig_2f")
        ' Before 2015 the deemed gain is a single AmtDeemedCGSec54 element. From 2015 the
        ' unutilized-gain details, the deemed amounts and the pass-through split are written
        ' instead.
        If Val(Mid(Glyear, 1, 4)) < 2015 Then
            SW.WriteLine("<AmtDeemedCGSec54>" & RowFieldVal(Rs1, "fig_3255") & "</AmtDeemedCGSec54>")
        Else
            '2015 new
            Rs2.Open(CodeCommand("select * from efile where code = ? and type = 'S_2015_DEEM' order by num1"), , adOpenStatic, adLockOptimistic)
            ' The first query only tests whether any S_2015_DEEM row exists, and if so the flag is
            ' Y. Rows whose txt2 is not 54B then go into UnutilizedCg, one detail element each,
            ' ordered by num1. If every row is 54B, the flag is still Y and UnutilizedCg is
            ' written empty. A row with a Null txt2 matches neither this query nor the 54B one.
            If Rs2.RecordCount > 0 Then
                Rs2.Close()
                Rs2.Open(CodeCommand("select * from efile where txt2<>'54B' and code = ? and type = 'S_2015_DEEM' order by num1"), , adOpenStatic, adLockOptimistic)
                ' When this query is empty, EOF is already true and the loop writes nothing.
                If Rs2.RecordCount > 0 Then Rs2.MoveFirst()
                SW.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                SW.WriteLine("<UnutilizedCg>")
                Do Until Rs2.EOF
                    SW.WriteLine("<UnutilizedCgPrvYrDtls>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & Rs2.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & Rs2.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are kept, so "2016-17" is written as
                    ' 2016.
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(Rs2.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    ' num2 and num3 are written as stored rather than through Val, so a Null gives
                    ' an empty element.
                    SW.WriteLine("<AmtUtilized>" & Rs2.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & Rs2.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtls>")
                    Rs2.MoveNext()
                Loop
                SW.WriteLine("</UnutilizedCg>")
                Rs2.Close()
                ' Only the first 54B row is written, as one UnutilizedCgPrvYrDtlsConst. Any
                ' further 54B rows are not output.
                Rs2.Open(CodeCommand("select * from efile where txt2='54B' and code = ? and type = 'S_2015_DEEM' order by num1"), , adOpenStatic, adLockOptimistic)
                If Rs2.RecordCount > 0 Then
                    Rs2.MoveFirst()
                    SW.WriteLine("<UnutilizedCgConst>")
                    SW.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & Rs2.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & Rs2.Fields("txt2").Value & "" & "</SectionClmd>")
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(Rs2.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    SW.WriteLine("<AmtUtilized>" & Rs2.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & Rs2.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                SW.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' This Close closes whichever set is open at this point: the 54B query when any row
            ' existed, or the existence check when none did.
            Rs2.Close()

            ' AmtDeemedStcg appears only when fig_3255 is nonzero. The total is always fig_3255
            ' plus Ttt_2015_s, so 2000 and 5000 give 7000.
            If RowFieldVal(Rs1, "fig_3255") <> 0 Then
                SW.WriteLine("<AmtDeemedStcg>" & RowFieldVal(Rs1, "fig_3255") & "</AmtDeemedStcg>")
            End If
            SW.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(Rs1, "fig_3255") + Ttt_2015_s & "</TotalAmtDeemedStcg>")

            ' The pass-through total is STCGForSet + LTCGForSet. Its parts put STCGForSet at 15%,
            ' 0 at 30% and LTCGForSet at the applicable rate, so the parts add up to the total.
            SW.WriteLine("<PassThrIncNatureSTCG>" & STCGForSet + LTCGForSet & "</PassThrIncNatureSTCG>")

            SW.WriteLine("<PassThrIncNatureSTCG15Per>" & STCGForSet & "</PassThrIncNatureSTCG15Per>")
            SW.WriteLine("<PassThrIncNatureSTCG30Per>0</PassThrIncNatureSTCG30Per>")
            SW.WriteLine("<PassThrIncNatureSTCGAppRate>" & LTCGForSet & "</PassThrIncNatureSTCGAppRate>")
            SW.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            SW.WriteLine("<TotalAmtTaxUsDTAAStcg>" & 0 & "</TotalAmtTaxUsDTAAStcg>")

        End If
        ' This runs for every year, so fig_3255 counts in Stt_3 even before 2015, when it was
        ' written only as AmtDeemedCGSec54.
        Stt_3 = Stt_3 + RowFieldVal(Rs1, "fig_3255")
        ' TotalSTCG is the stored fig_3260, not a sum of the elements written above.
        SW.WriteLine("<TotalSTCG>" & RowFieldVal(Rs1, "fig_3260") & "</TotalSTCG>")
        Rs1.Close()
        SW.WriteLine("</ShortTermCapGainFor23>")

        '===long

        SW.WriteLine("<LongTermCapGain23>")

        ' Long-term land or building from the first Cap2014_2 row. The layout matches the
        ' short-term block, but an exemption block takes the place of DeductionUs54B.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'Cap2014_2'"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<SaleofLandBuild>")
            SW.WriteLine("<SaleofLandBuildDtls>")
            SW.WriteLine("<FullConsideration>" & Val(Rs1.Fields("num1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<PropertyValuation>" & Val(Rs1.Fields("num2").Value & "") & "</PropertyValuation>")
            SW.WriteLine("<FullConsideration50C>" & Val(Rs1.Fields("num3").Value & "") & "</FullConsideration50C>")
            SW.WriteLine("<AquisitCost>" & Val(Rs1.Fields("num4").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(Rs1.Fields("num5").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(Rs1.Fields("num6").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(Rs1.Fields("num7").Value & "") & "</TotalDedn>")
            SW.WriteLine("<Balance>" & Val(Rs1.Fields("num8").Value & "") & "</Balance>")
            SW.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet receives the number 2 and the writer. It runs between the opening tag and
            ' ExemptionGrandTotal, so whatever it writes ends up inside ExemptionOrDednUs54.
            FillExDet(2, SW)
            SW.WriteLine("<ExemptionGrandTotal>" & Val(Rs1.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
            SW.WriteLine("<LTCGonImmvblPrprty>" & Val(Rs1.Fields("num10").Value & "") & "</LTCGonImmvblPrprty>")
            ' Ltt_2 takes num10 as stored, so a negative value counts toward the 20% long-term
            ' loss.
            Ltt_2 = Ltt_2 + Val(Rs1.Fields("num10").Value & "")
            Rs2.Open(CodeCommand("select * from efile where code = ? and type = 'CAP_H_B' and new1 = 'L'"), , adOpenStatic, adLockOptimistic)
            If Rs2.RecordCount > 0 Then
                SW.WriteLine("<TrnsfImmblPrprty>")
                Do Until Rs2.EOF
                    SW.WriteLine("<TrnsfImmblPrprtyDtls>")
                    SW.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(Rs2.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    If Trim(Rs2.Fields("txt2").Value & "") <> "" Then
                        SW.WriteLine("<PANofBuyer>" & Rs2.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    SW.WriteLine("<PercentageShare>" & Rs2.Fields("txt3").Value & "</PercentageShare>")
                    SW.WriteLine("<Amount>" & Rs2.Fields("num1").Value & "</Amount>")
                    SW.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(Rs2.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    SW.WriteLine("<PinCode>" & Rs2.Fields("txt4").Value & "</PinCode>")
                    SW.WriteLine("</TrnsfImmblPrprtyDtls>")
                    Rs2.MoveNext()
                Loop
                SW.WriteLine("</TrnsfImmblPrprty>")
            End If
            Rs2.Close()
            SW.WriteLine("</SaleofLandBuildDtls>")
            SW.WriteLine("</SaleofLandBuild>")
        End If
        Rs1.Close()

        ' Bonds and debentures from the first Cap2014_3 row. Before 2020, num7 is the grand total
        ' of an exemption block filled by FillExDet(3, SW). From 2020 the same num7 is written as
        ' a single DeductionUs54F.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'Cap2014_3'"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<SaleofBondsDebntr>")
            SW.WriteLine("<FullConsideration>" & Val(Rs1.Fields("num1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(Rs1.Fields("num2").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(Rs1.Fields("num3").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(Rs1.Fields("num4").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(Rs1.Fields("num5").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")
            SW.WriteLine("<BalanceCG>" & Val(Rs1.Fields("num6").Value & "") & "</BalanceCG>")
            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                SW.WriteLine("<ExemptionOrDednUs54>")
                FillExDet(3, SW)
                SW.WriteLine("<ExemptionGrandTotal>" & Val(Rs1.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
                SW.WriteLine("</ExemptionOrDednUs54>")
            Else
                SW.WriteLine("<DeductionUs54F>" & Val(Rs1.Fields("num7").Value & "") & "</DeductionUs54F>")
            End If
            SW.WriteLine("<CapgainonAssets>" & Val(Rs1.Fields("num8").Value & "") & "</CapgainonAssets>")
            Ltt_2 = Ltt_2 + Val(Rs1.Fields("num8").Value & "")
            SW.WriteLine("</SaleofBondsDebntr>")
        End If
        Rs1.Close()

        ' The OLDCAP1 row fills the proviso 112 block with the fixed section code 22. Improvement
        ' and transfer costs are written as 0, so TotalDedn equals the acquisition cost. BalanceCG
        ' is txt1 minus txt2, for example 300000 - 120000 = 180000.
        Rs2.Open(CodeCommand("select * from efile where code = ? and type = 'OLDCAP1'"), , adOpenStatic, adLockOptimistic)
        If Rs2.RecordCount > 0 Then
            SW.WriteLine("<Proviso112Applicable>")
            SW.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            SW.WriteLine("<Proviso112Applicabledtls>")
            SW.WriteLine("<FullConsideration>" & Val(Rs2.Fields("txt1").Value & "") & "</FullConsideration>")
            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(Rs2.Fields("txt2").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>0</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(Rs2.Fields("txt2").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")
            SW.WriteLine("<BalanceCG>" & Val(Rs2.Fields("txt1").Value & "") - Val(Rs2.Fields("txt2").Value & "") & "</BalanceCG>")
            SW.WriteLine("<DeductionUs54F>" & Val(Rs2.Fields("txt3").Value & "") & "</DeductionUs54F>")
            SW.WriteLine("<CapgainonAssets>" & Val(Rs2.Fields("txt4").Value & "") & "</CapgainonAssets>")
            SW.WriteLine("</Proviso112Applicabledtls>")
            SW.WriteLine("</Proviso112Applicable>")
            ' txt4 goes into LtCgAmount1 rather than Ltt_1 or Ltt_2. It therefore never enters the
            ' negative-total loss test and is added straight to the 10% income and the two totals.
            LtCgAmount1 = Val(Rs2.Fields("txt4").Value & "")
        End If
        Rs2.Close()

        ' The 112A equity block needs a ret_cgain row. Before 2020 it writes the full
        ' DeductSec48Sec112A breakdown. From 2020 that breakdown is left out, and BalanceCG
        ' follows the opening tag directly.
        Rs1.Open(CodeCommand("select * from ret_cgain where code = ?"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<SaleOfEquityShareUs112A>")
            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                SW.WriteLine("<FullConsideration>" & Val(Rs1.Fields("fig_3355").Value & "") & "</FullConsideration>")
                SW.WriteLine("<DeductSec48Sec112A>")
                SW.WriteLine("<CostOfAquisitionWoInd>" & Val(Rs1.Fields("fig_bi").Value & "") & "</CostOfAquisitionWoInd>")
                Rs2.Open(CodeCommand("select * from efile  where code  = ? and  type = 'N_2019_Sha'"), , adOpenStatic, adLockOptimistic)
                ' With an N_2019_Sha row, LTCAAcquiredBf is the smaller of txt2 and txt3: txt2
                ' 150000 and txt3 120000 give 120000, and equal values give txt3. Without that
                ' row, fig_bi stands for the cost, the bound and the market value, and fig_3355
                ' stands for the consideration.
                If Rs2.RecordCount > 0 Then
                    Rs2.MoveFirst()
                    SW.WriteLine("<AquisitCost>" & Val(Rs2.Fields("txt1").Value & "") & "</AquisitCost>")
                    If Val(Rs2.Fields("txt2").Value & "") < Val(Rs2.Fields("txt3").Value & "") Then
                        SW.WriteLine("<LTCAAcquiredBf>" & Val(Rs2.Fields("txt2").Value & "") & "</LTCAAcquiredBf>")
                    Else
                        SW.WriteLine("<LTCAAcquiredBf>" & Val(Rs2.Fields("txt3").Value & "") & "</LTCAAcquiredBf>")
                    End If
                    SW.WriteLine("<FairMarketValue>" & Val(Rs2.Fields("txt2").Value & "") & "</FairMarketValue>")
                    SW.WriteLine("<FullValueConsdrtn>" & Val(Rs2.Fields("txt3").Value & "") & "</FullValueConsdrtn>")
                Else
                    SW.WriteLine("<AquisitCost>" & Val(Rs1.Fields("fig_bi").Value & "") & "</AquisitCost>")
                    SW.WriteLine("<LTCAAcquiredBf>" & Val(Rs1.Fields("fig_bi").Value & "") & "</LTCAAcquiredBf>")
                    SW.WriteLine("<FairMarketValue>" & Val(Rs1.Fields("fig_bi").Value & "") & "</FairMarketValue>")
                    SW.WriteLine("<FullValueConsdrtn>" & Val(Rs1.Fields("fig_3355").Value & "") & "</FullValueConsdrtn>")
                End If
                Rs2.Close()
                SW.WriteLine("<ImproveCost>" & Val(Rs1.Fields("fig_bii").Value & "") & "</ImproveCost>")
                SW.WriteLine("<ExpOnTrans>" & Val(Rs1.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
                SW.WriteLine("<TotalDedn>" & Val(Rs1.Fields("fig_3360").Value & "") & "</TotalDedn>")
                SW.WriteLine("</DeductSec48Sec112A>")
            End If
            SW.WriteLine("<BalanceCG>" & Val(Rs1.Fields("fig_3365").Value & "") & "</BalanceCG>")
            If Val(Rs1.Fields("fig_3365").Value & "") > 0 Then
            Else
            End If
            ' Before 2020, FillExDet(4, SW) fills the exemption block for this section. From 2020,
            ' fig_3d becomes a single DeductionUs54F.
            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                SW.WriteLine("<ExemptionOrDednUs54>")
                FillExDet(4, SW)
                SW.WriteLine("<ExemptionGrandTotal>" & Val(Rs1.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
                SW.WriteLine("</ExemptionOrDednUs54>")
            Else
                SW.WriteLine("<DeductionUs54F>" & Val(Rs1.Fields("fig_3d").Value & "") & "</DeductionUs54F>")
            End If
            SW.WriteLine("<CapgainonAssets>" & Val(Rs1.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            ' Ltt_1 starts from the 112A gain fig_3e. m2_7 is added after the long-term section.
            Ltt_1 = Ltt_1 + Val(Rs1.Fields("fig_3e").Value & "")
            SW.WriteLine("</SaleOfEquityShareUs112A>")
        End If
        Rs1.Close()
        ' The NRI long-term blocks are filled with zeros. Like the sections above, they switch
        ' between ExemptionOrDednUs54 and DeductionUs54F at 2020.
        SW.WriteLine("<NRIProvisoSec48>")
        SW.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        If Val(Mid(Glyear, 1, 4)) < 2020 Then
            SW.WriteLine("<ExemptionOrDednUs54>")
            SW.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
        Else
            SW.WriteLine("<DeductionUs54F>0</DeductionUs54F>")
        End If
        SW.WriteLine("<BalanceCG>0</BalanceCG>")
        SW.WriteLine("</NRIProvisoSec48>")
        SW.WriteLine("<NRISaleOfEquityShareUs112A>")
        If Val(Mid(Glyear, 1, 4)) < 2020 Then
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
        End If
        SW.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(Glyear, 1, 4)) < 2020 Then
            SW.WriteLine("<ExemptionOrDednUs54>")
            SW.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
        Else
            SW.WriteLine("<DeductionUs54F>0</DeductionUs54F>")
        End If
        SW.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        SW.WriteLine("</NRISaleOfEquityShareUs112A>")
        SW.WriteLine("<NRISaleofForeignAsset>")
        SW.WriteLine("<SaleonSpecAsset>0</SaleonSpecAsset>")
        SW.WriteLine("<DednSpecAssetus115>0</DednSpecAssetus115>")
        SW.WriteLine("<BalonSpeciAsset>0</BalonSpeciAsset>")
        SW.WriteLine("<SaleOtherSpecAsset>0</SaleOtherSpecAsset>")
        SW.WriteLine("<DednOtherSpecAssetus115>0</DednOtherSpecAssetus115>")
        SW.WriteLine("<BalOtherthanSpecAsset>0</BalOtherthanSpecAsset>")
        SW.WriteLine("</NRISaleofForeignAsset>")
        ' This ret_cgain recordset stays open past the End If until the close after
        ' TotScheduleCGFor23, because fig_3385, fig_3390 and fig_3400 are read from it there
        ' (through RowFieldVal, 0 when the client has no ret_cgain row).
        Rs1.Open(CodeCommand("select * from ret_cgain where code = ?"), , adOpenStatic, adLockOptimistic)
        ' SaleofAssetNA mirrors the short-term other-assets block. The SHR_OTH row gives txt3
        ' three times and txt4 less m2_8. FullConsideration, BalanceCG and CapgainonAssets take
        ' off Ttt_2015 and m2_8, so fig_657 200000 with 10000 and 6000 gives 184000.
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<SaleofAssetNA>")
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                Rs2.Open(CodeCommand("select * from efile  where code  = ? and  type  = 'SHR_OTH'"), , adOpenStatic, adLockOptimistic)
                If Rs2.RecordCount > 0 Then
                    SW.WriteLine("<FullValueConsdRecvUnqshr>" & Val(Rs2.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    SW.WriteLine("<FairMrktValueUnqshr>" & Val(Rs2.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    SW.WriteLine("<FullValueConsdSec50CA>" & Val(Rs2.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    SW.WriteLine("<FullValueConsdOthUnqshr>" & Val(Rs2.Fields("txt4").Value & "") - m2_8 & "</FullValueConsdOthUnqshr>")
                Else
                    SW.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    SW.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    SW.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    SW.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                Rs2.Close()
            End If
            SW.WriteLine("<FullConsideration>" & Val(Rs1.Fields("fig_657").Value & "") - Ttt_2015 - m2_8 & "</FullConsideration>")
            SW.WriteLine("<DeductSec48>")
            SW.WriteLine("<AquisitCost>" & Val(Rs1.Fields("fig_659").Value & "") & "</AquisitCost>")
            SW.WriteLine("<ImproveCost>" & Val(Rs1.Fields("fig_660").Value & "") & "</ImproveCost>")
            SW.WriteLine("<ExpOnTrans>" & Val(Rs1.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            SW.WriteLine("<TotalDedn>" & Val(Rs1.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            SW.WriteLine("</DeductSec48>")
            SW.WriteLine("<BalanceCG>" & Val(Rs1.Fields("fig_666").Value & "") - Ttt_2015 - m2_8 & "</BalanceCG>")

            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                SW.WriteLine("<ExemptionOrDednUs54>")
                FillExDet(5, SW)
                SW.WriteLine("<ExemptionGrandTotal>" & Val(Rs1.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
                SW.WriteLine("</ExemptionOrDednUs54>")
            Else
                SW.WriteLine("<DeductionUs54F>" & Val(Rs1.Fields("fig_2d").Value & "") & "</DeductionUs54F>")
            End If
            SW.WriteLine("<CapgainonAssets>" & Val(Rs1.Fields("fig_2e").Value & "") - Ttt_2015 - m2_8 & "</CapgainonAssets>")
            ' Ltt_2 adds fig_2e as stored, before the two deductions applied to CapgainonAssets.
            Ltt_2 = Ltt_2 + Val(Rs1.Fields("fig_2e").Value & "")
            SW.WriteLine("</SaleofAssetNA>")
        End If

        '2015 new
        If Val(Mid(Glyear, 1, 4)) < 2015 Then
            ' Before 2015 the deemed long-term gain is only an ExemptionGrandTotal. This part sits
            ' outside the If above, so it is written whether or not SaleofAssetNA was.
            SW.WriteLine("<ExemptionOrDednUs54>")
            SW.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(Rs1, "fig_3385") & "</ExemptionGrandTotal>")
            SW.WriteLine("</ExemptionOrDednUs54>")
        Else
            '2015 new
            Rs2.Open(CodeCommand("select * from efile where code = ? and type = 'L_2015_DEEM' order by num1"), , adOpenStatic, adLockOptimistic)
            ' This follows the short-term pattern on L_2015_DEEM rows. Any matching row sets the
            ' flag to Y, and the non-54B rows go into UnutilizedCg ordered by num1. Rows with a
            ' Null txt2 fall into neither query.
            If Rs2.RecordCount > 0 Then
                Rs2.Close()
                Rs2.Open(CodeCommand("select * from efile where txt2<>'54B' and code = ? and type = 'L_2015_DEEM' order by num1"), , adOpenStatic, adLockOptimistic)
                If Rs2.RecordCount > 0 Then Rs2.MoveFirst()
                SW.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                SW.WriteLine("<UnutilizedCg>")
                Do Until Rs2.EOF
                    SW.WriteLine("<UnutilizedCgPrvYrDtls>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & Rs2.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & Rs2.Fields("txt2").Value & "" & "</SectionClmd>")
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(Rs2.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    SW.WriteLine("<AmtUtilized>" & Rs2.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & Rs2.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtls>")
                    Rs2.MoveNext()
                Loop
                SW.WriteLine("</UnutilizedCg>")
                Rs2.Close()
                Rs2.Open(CodeCommand("select * from efile where txt2='54B' and code = ? and type = 'L_2015_DEEM' order by num1"), , adOpenStatic, adLockOptimistic)
                ' As on the short-term side, only the first 54B row is written.
                If Rs2.RecordCount > 0 Then
                    Rs2.MoveFirst()
                    SW.WriteLine("<UnutilizedCgConst>")
                    SW.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & Rs2.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    SW.WriteLine("<SectionClmd>" & Rs2.Fields("txt2").Value & "" & "</SectionClmd>")
                    SW.WriteLine("<YrInWhichAssetAcq>" & Mid(Rs2.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    SW.WriteLine("<AmtUtilized>" & Rs2.Fields("num2").Value & "" & "</AmtUtilized>")
                    SW.WriteLine("<AmtUnutilized>" & Rs2.Fields("num3").Value & "" & "</AmtUnutilized>")
                    SW.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    SW.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                SW.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            Rs2.Close()

            ' AmtDeemedLtcg appears only when fig_3385 is nonzero. TotalAmtDeemedLtcg is always
            ' fig_3385 plus Ttt_2015.
            If RowFieldVal(Rs1, "fig_3385") <> 0 Then
                SW.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(Rs1, "fig_3385") & "</AmtDeemedLtcg>")
            End If
            SW.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(Rs1, "fig_3385") + Ttt_2015 & "</TotalAmtDeemedLtcg>")

            ' PassThrIncNatureLTCG is m2_7 + m2_8. From 2020, m2_7 is also written as the 112A
            ' part. The 10% part is always 0 and m2_8 goes to 20%, so before 2020 only the 20%
            ' part carries a figure.
            SW.WriteLine("<PassThrIncNatureLTCG>" & m2_7 + m2_8 & "</PassThrIncNatureLTCG>")
            If Val(Mid(Glyear, 1, 4)) >= 2020 Then SW.WriteLine("<PassThrIncNatureLTCGUs112A>" & m2_7 & "</PassThrIncNatureLTCGUs112A>")

            SW.WriteLine("<PassThrIncNatureLTCG10Per>" & 0 & "</PassThrIncNatureLTCG10Per>")
            SW.WriteLine("<PassThrIncNatureLTCG20Per>" & m2_8 & "</PassThrIncNatureLTCG20Per>")

            ' TotalAmtNotTaxUsDTAALtcg is written only from 2018. Its taxable counterpart is
            ' written for every year from 2015.
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then SW.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            SW.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' These lines run for every year. m2_7 joins the 10% bucket, STCGForSet joins the 15%
        ' bucket, and fig_3385 joins the 20% bucket.
        Ltt_1 = Ltt_1 + m2_7
        Stt_1 = Stt_1 + STCGForSet
        Ltt_2 = Ltt_2 + RowFieldVal(Rs1, "fig_3385")
        ' Both totals are the stored ret_cgain figure plus LtCgAmount1. For example, fig_3390
        ' 150000 with OLDCAP1 txt4 20000 gives 170000.
        SW.WriteLine("<TotalLTCG>" & RowFieldVal(Rs1, "fig_3390") + LtCgAmount1 & "</TotalLTCG>")

        SW.WriteLine("</LongTermCapGain23>")
        SW.WriteLine("<TotScheduleCGFor23>" & RowFieldVal(Rs1, "fig_3400") + LtCgAmount1 & "</TotScheduleCGFor23>")
        Rs1.Close()

        ' TotAmt sums num1 over every Cap2014_4 row and is written as TotDeductClaim.
        Dim TotAmt As Double = 0
        SW.WriteLine("<DeducClaimInfo>")

        ' Before 2018, each Cap2014_4 row becomes a generic DeducClaimDtls element. Its section
        ' code is the upper-cased txt1, and its date passes through MdaDate.
        If Val(Mid(Glyear, 1, 4)) < 2018 Then
            Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'Cap2014_4'"), , adOpenStatic, adLockOptimistic)
            If Rs1.RecordCount > 0 Then
                Rs1.MoveFirst()
                Do Until Rs1.EOF
                    SW.WriteLine("<DeducClaimDtls>")
                    SW.WriteLine("<DeductedSecCode>" & UCase(Rs1.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    SW.WriteLine("<AmtDeducted>" & Val(Rs1.Fields("num1").Value & "") & "</AmtDeducted>")
                    SW.WriteLine("<CostofAsset>" & Val(Rs1.Fields("num2").Value & "") & "</CostofAsset>")
                    SW.WriteLine("<DateofAcquist>" & MdaDate(Rs1.Fields("txt2").Value & "") & "</DateofAcquist>")
                    SW.WriteLine("<AmtDeposited>" & Val(Rs1.Fields("num3").Value & "") & "</AmtDeposited>")
                    SW.WriteLine("</DeducClaimDtls>")
                    TotAmt = TotAmt + Val(Rs1.Fields("num1").Value & "")
                    Rs1.MoveNext()
                Loop
            End If
            Rs1.Close()
        Else
            Dim ClType As String = ""
            ' From 2018 the rows are sorted by txt1, so claims under the same section come out
            ' together. Each row is routed by its upper-cased TXT1 to that section's element, and
            ' UCase lets "54ec" match "54EC".
            Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'Cap2014_4' order by txt1"), , adOpenStatic, adLockOptimistic)
            If Rs1.RecordCount > 0 Then
                Rs1.MoveFirst()
                Do Until Rs1.EOF
                    Select Case UCase(Rs1.Fields("TXT1").Value & "")
                        Case "54"
                            SW.WriteLine("<DeducClaimDtlsUs54>")
                            SW.WriteLine("<DateofTransfer>" & MdaDate(Rs1.Fields("txt4").Value & "") & "</DateofTransfer>")
                            SW.WriteLine("<CostofNewResHouse>" & Val(Rs1.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            SW.WriteLine("<DateofPurchase>" & MdaDate(Rs1.Fields("txt2").Value & "") & "</DateofPurchase>")
                            SW.WriteLine("<AmtDeposited>" & Val(Rs1.Fields("num3").Value & "") & "</AmtDeposited>")
                            SW.WriteLine("<AmtDeducted>" & Val(Rs1.Fields("num1").Value & "") & "</AmtDeducted>")
                            SW.WriteLine("</DeducClaimDtlsUs54>")
                        Case "54B"
                            SW.WriteLine("<DeducClaimDtlsUs54B>")
                            SW.WriteLine("<DateofTransfer>" & MdaDate(Rs1.Fields("txt4").Value & "") & "</DateofTransfer>")
                            SW.WriteLine("<CostofNewAgriLand>" & Val(Rs1.Fields("num2").Value & "") & "</CostofNewAgriLand>")
                            SW.WriteLine("<DateofPurchase>" & MdaDate(Rs1.Fields("txt2").Value & "") & "</DateofPurchase>")
                            SW.WriteLine("<AmtDeposited>" & Val(Rs1.Fields("num3").Value & "") & "</AmtDeposited>")
                            SW.WriteLine("<AmtDeducted>" & Val(Rs1.Fields("num1").Value & "") & "</AmtDeducted>")
                            SW.WriteLine("</DeducClaimDtlsUs54B>")
                        Case "54EC"
                            SW.WriteLine("<DeducClaimDtlsUs54EC>")
                            SW.WriteLine("<DateofTransfer>" & MdaDate(Rs1.Fields("txt4").Value & "") & "</DateofTransfer>")
                            SW.WriteLine("<AmtInvested>" & Val(Rs1.Fields("num2").Value & "") & "</AmtInvested>")
                            SW.WriteLine("<DateofInvestment>" & MdaDate(Rs1.Fields("txt2").Value & "") & "</DateofInvestment>")
                            SW.WriteLine("<AmtDeducted>" & Val(Rs1.Fields("num1").Value & "") & "</AmtDeducted>")
                            SW.WriteLine("</DeducClaimDtlsUs54EC>")
                        Case "54EE"
                            SW.WriteLine("<DeducClaimDtlsUs54EE>")
                            SW.WriteLine("<DateofTransfer>" & MdaDate(Rs1.Fields("txt4").Value & "") & "</DateofTransfer>")
                            SW.WriteLine("<AmtInvested>" & Val(Rs1.Fields("num2").Value & "") & "</AmtInvested>")
                            SW.WriteLine("<DateofInvestment>" & MdaDate(Rs1.Fields("txt2").Value & "") & "</DateofInvestment>")
                            SW.WriteLine("<AmtDeducted>" & Val(Rs1.Fields("num1").Value & "") & "</AmtDeducted>")
                            SW.WriteLine("</DeducClaimDtlsUs54EE>")
                        Case "54F"
                            SW.WriteLine("<DeducClaimDtlsUs54F>")
                            SW.WriteLine("<DateofTransfer>" & MdaDate(Rs1.Fields("txt4").Value & "") & "</DateofTransfer>")
                            SW.WriteLine("<CostofNewResHouse>" & Val(Rs1.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            SW.WriteLine("<DateofPurchase>" & MdaDate(Rs1.Fields("txt2").Value & "") & "</DateofPurchase>")
                            SW.WriteLine("<AmtDeposited>" & Val(Rs1.Fields("num3").Value & "") & "</AmtDeposited>")
                            SW.WriteLine("<AmtDeducted>" & Val(Rs1.Fields("num1").Value & "") & "</AmtDeducted>")
                            SW.WriteLine("</DeducClaimDtlsUs54F>")
                    End Select
                    ' num1 is added for every row, including rows whose section matches no Case
                    ' and so write no element. For example, rows 54EC 50000 and 54X 10000 give one
                    ' element and a TotDeductClaim of 60000.
                    TotAmt = TotAmt + Val(Rs1.Fields("num1").Value & "")
                    Rs1.MoveNext()
                Loop
            End If
            Rs1.Close()
        End If
        SW.WriteLine("<TotDeductClaim>" & TotAmt & "</TotDeductClaim>")
        SW.WriteLine("</DeducClaimInfo>")


        ' Loss to set off per bucket: a negative total is written as its size and a positive one
        ' as 0. For example, Stt_3 of -12000 gives 12000.
        SW.WriteLine("<CurrYrLosses>")
        SW.WriteLine("<InLossSetOff>")
        SW.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        SW.WriteLine("<StclSetoff15Per>" & IIf(Stt_1 < 0, Stt_1 * -1, 0) & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & IIf(Stt_2 < 0, Stt_2 * -1, 0) & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & IIf(Stt_3 < 0, Stt_3 * -1, 0) & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & IIf(Ltt_1 < 0, Ltt_1 * -1, 0) & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & IIf(Ltt_2 < 0, Ltt_2 * -1, 0) & "</LtclSetOff20Per>")
        SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        SW.WriteLine("</InLossSetOff>")

        ' These collect the set-off amounts read from the BCap2014 rows. TotLossSetOff writes
        ' them, and LossRemainSetOff takes them off each bucket's loss.
        Dim stcg15 As Double = 0
        Dim stcg30 As Double = 0
        Dim appRate As Double = 0
        Dim ltcg10 As Double = 0
        Dim ltcg20 As Double = 0

        SW.WriteLine("<InStcg15Per>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        SW.WriteLine("<CurrYearIncome>" & IIf(Stt_1 > 0, Stt_1, 0) & "</CurrYearIncome>")
        SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        ' BCap2014_1 num3 is set against the 15% gain: CurrYrCapGain is the positive Stt_1 less
        ' num3, so 40000 - 15000 = 25000. The element shows num3 as stored, while appRate adds its
        ' Val. CFIG1 is assigned only when the row exists.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'BCap2014_1'"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<StclSetoffAppRate>" & Rs1.Fields("num3").Value & "</StclSetoffAppRate>")

            appRate = appRate + Val(Rs1.Fields("num3").Value & "")

            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(Stt_1 > 0, Stt_1, 0) - Val(Rs1.Fields("num3").Value & "") & "</CurrYrCapGain>")
            CFIG1 = IIf(Stt_1 > 0, Stt_1, 0) - Val(Rs1.Fields("num3").Value & "")
        Else
            SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(Stt_1 > 0, Stt_1, 0) & "</CurrYrCapGain>")
        End If
        Rs1.Close()
        SW.WriteLine("</InStcg15Per>")

        SW.WriteLine("<InStcg30Per>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        SW.WriteLine("<CurrYearIncome>" & IIf(Stt_2 > 0, Stt_2, 0) & "</CurrYearIncome>")
        SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        SW.WriteLine("<CurrYrCapGain>" & IIf(Stt_2 > 0, Stt_2, 0) & "</CurrYrCapGain>")
        ' CFIG2 is assigned for every client, unlike CFIG1, CFIG3, CFIG4 and CFIG5.
        CFIG2 = IIf(Stt_2 > 0, Stt_2, 0)
        SW.WriteLine("</InStcg30Per>")

        SW.WriteLine("<InStcgAppRate>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        SW.WriteLine("<CurrYearIncome>" & IIf(Stt_3 > 0, Stt_3, 0) & "</CurrYearIncome>")

        ' BCap2014_3 num1 is set against the app-rate gain. CurrYrCapGain is the positive Stt_3
        ' less num1, the same value goes to CFIG3, and num1 feeds stcg15.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'BCap2014_3'"), , adOpenStatic, adLockOptimistic)

        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<StclSetoff15Per>" & Rs1.Fields("num1").Value & "</StclSetoff15Per>")

            stcg15 = stcg15 + Val(Rs1.Fields("num1").Value & "")
            SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(Stt_3 > 0, Stt_3, 0) - Val(Rs1.Fields("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = IIf(Stt_3 > 0, Stt_3, 0) - Val(Rs1.Fields("num1").Value & "")
        Else
            SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(Stt_3 > 0, Stt_3, 0) & "</CurrYrCapGain>")
        End If

        Rs1.Close()
        SW.WriteLine("</InStcgAppRate>")

        SW.WriteLine("<InStcgDTAARate>")
        SW.WriteLine("<TypeOfCapGain>STCG_PER_DTAA_RATE</TypeOfCapGain>")
        SW.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        SW.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        SW.WriteLine("</InStcgDTAARate>")

        SW.WriteLine("<InLtcg10Per>")
        SW.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        ' Income here is the positive Ltt_1 plus LtCgAmount1, so the OLDCAP1 gain counts even when
        ' Ltt_1 is negative.
        SW.WriteLine("<CurrYearIncome>" & IIf(Ltt_1 > 0, Ltt_1, 0) + LtCgAmount1 & "</CurrYearIncome>")
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'BCap2014_4'"), , adOpenStatic, adLockOptimistic)

        ' BCap2014_4 supplies num1, num2, num3 and num5, and CurrYrCapGain subtracts all four. For
        ' example, 100000 + 20000 - 10000 - 0 - 5000 - 15000 gives 90000. num4 is not read here,
        ' and num5 feeds ltcg20.
        If Rs1.RecordCount > 0 Then

            SW.WriteLine("<StclSetoff15Per>" & Rs1.Fields("num1").Value & "</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>" & Rs1.Fields("num2").Value & "</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>" & Rs1.Fields("num3").Value & "</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff20Per>" & Rs1.Fields("num5").Value & "</LtclSetOff20Per>")
            SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            stcg15 = stcg15 + Val(Rs1.Fields("num1").Value & "")
            stcg30 = stcg30 + Val(Rs1.Fields("num2").Value & "")
            appRate = appRate + Val(Rs1.Fields("num3").Value & "")

            ltcg20 = ltcg20 + Val(Rs1.Fields("num5").Value & "")
            SW.WriteLine("<CurrYrCapGain>" & IIf(Ltt_1 > 0, Ltt_1, 0) + LtCgAmount1 - Val(Rs1.Fields("num1").Value & "") - Val(Rs1.Fields("num2").Value & "") - Val(Rs1.Fields("num3").Value & "") - Val(Rs1.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(Ltt_1 > 0, Ltt_1, 0) + LtCgAmount1 - Val(Rs1.Fields("num1").Value & "") - Val(Rs1.Fields("num2").Value & "") - Val(Rs1.Fields("num3").Value & "") - Val(Rs1.Fields("num5").Value & "")
        Else
            SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            SW.WriteLine("<CurrYrCapGain>" & IIf(Ltt_1 > 0, Ltt_1, 0) + LtCgAmount1 & "</CurrYrCapGain>")
        End If
        Rs1.Close()
        SW.WriteLine("</InLtcg10Per>")
        SW.WriteLine("<InLtcg20Per>")
        SW.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        SW.WriteLine("<CurrYearIncome>" & IIf(Ltt_2 > 0, Ltt_2, 0) & "</CurrYearIncome>")
        ' BCap2014_5 works the same way for the 20% bucket using num1 to num4. num4 feeds ltcg10,
        ' and the resulting gain goes to CFIG5.
        Rs1.Open(CodeCommand("select * from efile where code = ? and type = 'BCap2014_5'"), , adOpenStatic, adLockOptimistic)

        If Rs1.RecordCount > 0 Then
            SW.WriteLine("<StclSetoff15Per>" & Rs1.Fields("num1").Value & "</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>" & Rs1.Fields("num2").Value & "</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>" & Rs1.Fields("num3").Value & "</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff10Per>" & Rs1.Fields("num4").Value & "</LtclSetOff10Per>")
            SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")

            SW.WriteLine("<CurrYrCapGain>" & IIf(Ltt_2 > 0, Ltt_2, 0) - Val(Rs1.Fields("num1").Value & "") - Val(Rs1.Fields("num2").Value & "") - Val(Rs1.Fields("num3").Value & "") - Val(Rs1.Fields("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(Ltt_2 > 0, Ltt_2, 0) - Val(Rs1.Fields("num1").Value & "") - Val(Rs1.Fields("num2").Value & "") - Val(Rs1.Fields("num3").Value & "") - Val(Rs1.Fields("num4").Value & "")

            stcg15 = stcg15 + Val(Rs1.Fields("num1").Value & "")
            stcg30 = stcg30 + Val(Rs1.Fields("num2").Value & "")
            appRate = appRate + Val(Rs1.Fields("num3").Value & "")
            ltcg10 = ltcg10 + Val(Rs1.Fields("num4").Value & "")
        Else
            SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            SW.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            ' Without a BCap2014_5 row, the 20% bucket shows its positive gain, as the other
            ' buckets do. CFIG5 is left unchanged.
            SW.WriteLine("<CurrYrCapGain>" & IIf(Ltt_2 > 0, Ltt_2, 0) & "</CurrYrCapGain>")
        End If
        Rs1.Close()

        SW.WriteLine("</InLtcg20Per>")

        ' The DTAA rows carry only zeros.
        SW.WriteLine("<InLtcgDTAARate>")
        SW.WriteLine("<TypeOfCapGain>LTCG_PER_DTAA_RATE</TypeOfCapGain>")
        SW.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        SW.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
        SW.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        SW.WriteLine("</InLtcgDTAARate>")

        ' stcg15 comes from BCap2014_3, _4 and _5; stcg30 from _4 and _5; appRate from _1, _4 and
        ' _5; ltcg10 from _5; and ltcg20 from _4.
        SW.WriteLine("<TotLossSetOff>")
        SW.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        SW.WriteLine("<StclSetoff15Per>" & stcg15 & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & stcg30 & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & appRate & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & ltcg10 & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & ltcg20 & "</LtclSetOff20Per>")
        SW.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
        SW.WriteLine("</TotLossSetOff>")

        SW.WriteLine("<LossRemainSetOff>")
        SW.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        ' The loss left over is the bucket's loss less what was set off. For example, Stt_3 of
        ' -30000 with appRate 12000 gives 18000, and a bucket with no loss gives 0.
        SW.WriteLine("<StclSetoff15Per>" & IIf(Stt_1 < 0, Stt_1 * -1 - stcg15, 0) & "</StclSetoff15Per>")
        SW.WriteLine("<StclSetoff30Per>" & IIf(Stt_2 < 0, Stt_2 * -1 - stcg30, 0) & "</StclSetoff30Per>")
        SW.WriteLine("<StclSetoffAppRate>" & IIf(Stt_3 < 0, Stt_3 * -1 - appRate, 0) & "</StclSetoffAppRate>")
        SW.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        SW.WriteLine("<LtclSetOff10Per>" & IIf(Ltt_1 < 0, Ltt_1 * -1 - ltcg10, 0) & "</LtclSetOff10Per>")
        SW.WriteLine("<LtclSetOff20Per>" & IIf(Ltt_2 < 0, Ltt_2 * -1 - ltcg20, 0) & "</LtclSetOff20Per>")
        SW.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        SW.WriteLine("</LossRemainSetOff>")
        SW.WriteLine("</CurrYrLosses>")

        ' ret_cgain is opened again for the accrual ranges and stays open until the guarded Close
        ' after ScheduleCGFor23.
        Rs1.Open(CodeCommand("select * from ret_cgain where code = ?"), , adOpenStatic, adLockOptimistic)

        SW.WriteLine("<AccruOrRecOfCG>")
        SW.WriteLine("<ShortTermUnder15Per>")
        SW.WriteLine("<DateRange>")
        ' Upto15Of6 exists only from 2017, and a blank or negative value is written as 0. The
        ' other columns are written as stored, 0 for a Null field or when there is no row.
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs1, "Fig_s1_5") > 0, RowFieldVal(Rs1, "Fig_s1_5"), 0) & "</Upto15Of6> ")
        End If
        SW.WriteLine("<Upto15Of9>" & RowFieldVal(Rs1, "Fig_s1_1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs1, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs1, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs1, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnder15Per>")
        ' The 30% ranges are filled with zeros. The leading spaces are whitespace between elements
        ' and change no value.
        SW.WriteLine(" <ShortTermUnder30Per>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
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
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
            ' The app-rate ranges read Fig_s1 to Fig_s4. From 2017, Fig_s1_c supplies the first
            ' range, floored at 0.
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs1, "Fig_s1_c") > 0, RowFieldVal(Rs1, "Fig_s1_c"), 0) & "</Upto15Of6> ")
        End If
        SW.WriteLine("<Upto15Of9>" & RowFieldVal(Rs1, "Fig_s1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs1, "Fig_s2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs1, "Fig_s3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs1, "Fig_s4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnderAppRate>")
        SW.WriteLine("<ShortTermUnderDTAARate>")
        SW.WriteLine(" <DateRange>")
        ' The DTAA ranges write Upto15Of6 for every year, while the other ranges add it only from
        ' 2017.
        SW.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        SW.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</ShortTermUnderDTAARate>")
        SW.WriteLine(" <LongTermUnder10Per>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
            ' The 10% long-term ranges read Fig_l1_1 to Fig_l1_4, plus Fig_l1_5 from 2017. The 20%
            ' ranges read Fig_l1 to Fig_l4, plus Fig_l1_c.
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs1, "Fig_l1_5") > 0, RowFieldVal(Rs1, "Fig_l1_5"), 0) & "</Upto15Of6> ")
        End If
        SW.WriteLine("<Upto15Of9>" & RowFieldVal(Rs1, "Fig_l1_1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs1, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs1, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs1, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</LongTermUnder10Per>")
        SW.WriteLine(" <LongTermUnder20Per>")
        SW.WriteLine(" <DateRange>")
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then
            SW.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs1, "Fig_l1_c") > 0, RowFieldVal(Rs1, "Fig_l1_c"), 0) & "</Upto15Of6> ")
        End If
        SW.WriteLine("<Upto15Of9>" & RowFieldVal(Rs1, "Fig_l1") & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs1, "Fig_l2") & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs1, "Fig_l3") & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs1, "Fig_l4") & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</LongTermUnder20Per>")
        SW.WriteLine("<LongTermUnderDTAARate>")
        SW.WriteLine(" <DateRange>")
        SW.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        SW.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        SW.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        SW.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        SW.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        SW.WriteLine("</DateRange>")
        SW.WriteLine("</LongTermUnderDTAARate>")
        SW.WriteLine("</AccruOrRecOfCG>")

        ' ScheduleCGFor23 closes here, so everything written below lies outside the schedule.
        SW.WriteLine("</ScheduleCGFor23>")
        ' The State test closes Rs1, the ret_cgain set opened for the accrual ranges, only when it
        ' is open.
        If Rs1.State = ADODB.ObjectStateEnum.adStateOpen Then Rs1.Close()

        ' Each LTCG112A row's txtmem is trimmed and written verbatim with no escaping, one line
        ' per row, in order of val(num1). The stored text therefore has to be the markup wanted in
        ' the file.
        Rs1.Open(CodeCommand("select * from efile where code = ?  and type='LTCG112A' order by val(num1)"), , adOpenStatic, adLockOptimistic)
        If Rs1.RecordCount > 0 Then
            Rs1.MoveFirst()
            Do Until Rs1.EOF
                SW.WriteLine(Trim(Rs1.Fields("txtmem").Value & ""))
                Rs1.MoveNext()
            Loop
        End If
        Rs1.Close()

        Finally
            ' Closing the writer flushes its buffer and closes FW. This also runs when a query
            ' throws, so whatever was written up to that point stays in the file.
            SW.Close()
        End Try
    End Sub
End Class

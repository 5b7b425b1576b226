' Writes the capital-gains schedule of a return as XML lines appended to a per-client file,
' reading figures from the efile and ret_cgain tables for the current client code. The schedule
' goes out in a fixed order: short-term gain sections, long-term gain sections, claimed
' deductions, current-year loss set-off, and gains split by date range. As it goes, the sections
' add their gains into five rate-bucket totals. The later set-off blocks read those totals, so the
' short- and long-term sections must be written first. RowFieldVal lets the single-row ret_cgain
' reads yield 0 when the client has no row.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Builds the whole ScheduleCGFor23 element in one pass. It depends on form-level state: Glcode
    ''' selects the client, GlYear picks the pre-2015 or 2015-onward layout, con is the open ADO
    ''' connection, and ClientPath names the output file. Results also go to the form-level CFIG1 to
    ''' CFIG5 fields, which are not declared here, so their values outlive the call.
    ''' </summary>
    Private Sub CapGain_2014()
        ' rs reads the section rows one query at a time, and each query is closed before the next
        ' Open. rsld is kept apart for the deemed-gain queries, so it can run while rs still holds
        ' the open ret_cgain row in the short- and long-term sections.
        Dim rs, rsld As ADODB.Recordset
        Dim Shcpo As System.IO.FileStream
        Dim Shpw As System.IO.StreamWriter
        Dim Strn As String

        ' Ldutlnow and Ldutlnus start at 0 and are filled only for years from 2015 on. So before
        ' 2015, every subtraction and addition of them below leaves the figures unchanged.
        Dim Ldutlnow As Double = 0
        Dim Ldutlnus As Double = 0

        ' These are bucket totals that start at 0. Lcyltcg gathers the short-term gains written
        ' under StclSetoffAppRate, Lcyltcg1 the short-term gains written under StclSetoff15Per,
        ' Lcyltcg10 the long-term gains written under LtclSetOff10Per, and Lcyltcg20 the long-term
        ' gains written under LtclSetOff20Per. A negative total later counts as a loss, and a
        ' positive total counts as income.
        Dim Lcyltcg, Lcyltcg1, Lcyltcg2, Lcyltcg10, Lcyltcg20 As Double

        ' Doubling each single quote lets the client code sit inside the quoted SQL literals
        ' below. For example, A'B becomes A''B, and every query in this method uses this escaped
        ' copy.
        Dim SqlCode As String = Replace(Trim(Glcode), "'", "''")

        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsld = New ADODB.Recordset
        rsld.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' FileMode.Append adds this schedule after whatever the file already holds. So the order
        ' in which this method and other writers run decides where the element lands in the file.
        Shcpo = New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Shpw = New System.IO.StreamWriter(Shcpo)
        ' The Finally closes the writer even when a query or field read throws, so the lines
        ' written up to that point are flushed to the file.
        Try
        Strn = ""
        ' The year is the numeric value of GlYear's first four characters. For example, "2015-16"
        ' gives 2015. A value that is not numeric gives 0 and takes the pre-2015 path.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' A SUM query always returns one row, even when nothing matches. In that case the sum
            ' is Null, and Null & "" passed to Val gives 0, so Ldutlnus ends up 0.
            rsld.Open("select sum(num3) as [TTT] from efile where code = '" & SqlCode & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' On a client-side cursor, RecordCount is the real row count. The aggregate has a
            ' single row, so MoveLast stays on that row.
            If rsld.RecordCount > 0 Then
                rsld.MoveLast()
                Ldutlnus = Val(rsld.Fields("ttt").Value & "")
            End If
            rsld.Close()
            ' This is the same summing for the short-term deemed rows. Its total is later taken
            ' off the SaleOnOtherAssets figures and added back into TotalAmtDeemedStcg.
            rsld.Open("select sum(num3) as [TTT] from efile where code = '" & SqlCode & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsld.RecordCount > 0 Then
                rsld.MoveLast()
                Ldutlnow = Val(rsld.Fields("ttt").Value & "")
            End If
            rsld.Close()
        End If
        ' Each element opened here is closed further down in the same method. Every section write
        ' must stay between these tags for the XML to nest properly.
        Shpw.WriteLine("<ScheduleCGFor23>")
        Shpw.WriteLine("<ShortTermCapGainFor23>")
        'Sale of Land/Buildings
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The section is written only when a Cap2014_1 row exists, and only its first row is read.
        ' The fields num1 to num10 map in order onto the consideration, deduction, balance,
        ' exemption and gain elements.
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<SaleofLandBuild>")
            Shpw.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            Shpw.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            Shpw.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            Shpw.WriteLine("<DeductSec48>")
            Shpw.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            Shpw.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            Shpw.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            Shpw.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            Shpw.WriteLine("</DeductSec48>")
            Shpw.WriteLine("<BalanceCG>" & Val(rs.Fields("num8").Value & "") & "</BalanceCG>")
            Shpw.WriteLine("<ExemptionOrDednUs54>")
            Shpw.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            Shpw.WriteLine("</ExemptionOrDednUs54>")
            Shpw.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The land and building short-term gain goes into the Lcyltcg bucket.
            Lcyltcg = Lcyltcg + Val(rs.Fields("num10").Value & "")
            Shpw.WriteLine("</SaleofLandBuild>")
        End If
        rs.Close()
        'Sale of securities post Budget amendments 2014      
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' This equity section spans two efile row types. NCAP1 supplies consideration, costs and
        ' transfer expenses, and NCAP2 supplies the total deduction, balance, loss and gain.
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<EquityMFonSTT>")
            Shpw.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            Shpw.WriteLine("<EquityMFonSTTDtls>")
            Shpw.WriteLine("<FullConsideration>" & Val(rs.Fields("txt1").Value & "") & "</FullConsideration>")
            Shpw.WriteLine("<DeductSec48>")
            Shpw.WriteLine("<AquisitCost>" & Val(rs.Fields("txt2").Value & "") & "</AquisitCost>")
            Shpw.WriteLine("<ImproveCost>" & Val(rs.Fields("txt3").Value & "") & "</ImproveCost>")
            Shpw.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num1").Value & "") & "</ExpOnTrans>")
            ' rs is switched to the NCAP2 row partway through the element. Because of this, the
            ' writes after this point read NCAP2's txt1 to txt3 and num1, not NCAP1's fields.
            rs.Close()
            rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Shpw.WriteLine("<TotalDedn>" & Val(rs.Fields("txt1").Value & "") & "</TotalDedn>")
            Shpw.WriteLine("</DeductSec48>")
            Shpw.WriteLine("<BalanceCG>" & Val(rs.Fields("txt2").Value & "") & "</BalanceCG>")
            Shpw.WriteLine("<LossSec94of7Or94of8>" & Val(rs.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            Shpw.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' NCAP2's num1 is the gain that feeds the Lcyltcg1 bucket. Its positive part later
            ' appears as the InStcg15Per income.
            Lcyltcg1 = Lcyltcg1 + Val(rs.Fields("num1").Value & "")
            Shpw.WriteLine("</EquityMFonSTTDtls>")
            Shpw.WriteLine("</EquityMFonSTT>")
        End If
        rs.Close()

        'Other Assets
        Shpw.WriteLine("<NRITransacSec48Dtl>")
        ' Both NRI blocks are written with fixed zeros whatever the client data, so they add
        ' nothing to any bucket.
        Shpw.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        Shpw.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        Shpw.WriteLine("</NRITransacSec48Dtl>")

        Shpw.WriteLine("<NRISecur115AD>")
        Shpw.WriteLine("<FullConsideration>0</FullConsideration>")
        Shpw.WriteLine("<DeductSec48>")
        Shpw.WriteLine("<AquisitCost>0</AquisitCost>")
        Shpw.WriteLine("<ImproveCost>0</ImproveCost>")
        Shpw.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        Shpw.WriteLine("<TotalDedn>0</TotalDedn>")
        Shpw.WriteLine("</DeductSec48>")
        Shpw.WriteLine("<BalanceCG>0</BalanceCG>")
        Shpw.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        Shpw.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        Shpw.WriteLine("</NRISecur115AD>")

        ' Fields are read through RowFieldVal, so without a ret_cgain row they are 0. Only its
        ' first row is used.
        rs.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' All three gain figures of this section are reduced by the short-term deemed total. For
        ' example, fig_607 = 500000 with Ldutlnow = 20000 writes 480000.
        Shpw.WriteLine("<SaleOnOtherAssets>")
        Shpw.WriteLine("<FullConsideration>" & RowFieldVal(rs, "fig_607") - Ldutlnow & "</FullConsideration>")
        Shpw.WriteLine("<DeductSec48>")
        Shpw.WriteLine("<AquisitCost>" & RowFieldVal(rs, "fig_609") & "</AquisitCost>")
        Shpw.WriteLine("<ImproveCost>" & RowFieldVal(rs, "fig_610") & "</ImproveCost>")
        Shpw.WriteLine("<ExpOnTrans>" & RowFieldVal(rs, "fig_611") & "</ExpOnTrans>")
        Shpw.WriteLine("<TotalDedn>" & RowFieldVal(rs, "fig_biv") & "</TotalDedn>")
        Shpw.WriteLine("</DeductSec48>")
        Shpw.WriteLine("<BalanceCG>" & RowFieldVal(rs, "fig_616") - Ldutlnow & "</BalanceCG>")

        Shpw.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(rs, "fig_947") & "</LossSec94of7Or94of8>")
        ' Only FullConsideration, BalanceCG and CapgainonAssets are reduced. The cost and
        ' deduction elements are written as stored.
        Shpw.WriteLine("<CapgainonAssets>" & RowFieldVal(rs, "fig_2f") - Ldutlnow & "</CapgainonAssets>")
        Shpw.WriteLine("</SaleOnOtherAssets>")
        ' The bucket takes fig_2f as stored, not the reduced figure written just above.
        Lcyltcg = Lcyltcg + RowFieldVal(rs, "fig_2f")

        ' Before 2015, a single deemed-gain element is written. From 2015 on, the unutilised-gain
        ' detail rows and the deemed totals replace it.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            Shpw.WriteLine("<AmtDeemedCGSec54>" & RowFieldVal(rs, "fig_3255") & "</AmtDeemedCGSec54>")
        Else
            ' This first query only checks whether any short-term deemed rows exist. If none do,
            ' the flag N is written and no detail blocks follow.
            rsld.Open("select * from efile where code = '" & SqlCode & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsld.RecordCount > 0 Then
                rsld.Close()
                ' Rows whose txt2 is not 54B go into the repeating detail list, ordered by num1.
                ' Under SQL comparison rules, a row with a Null txt2 matches neither this query
                ' nor the 54B query below.
                rsld.Open("select * from efile where txt2<>'54B' and code = '" & SqlCode & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' The flag Y and the UnutilizedCg wrapper are written even when every row is a 54B
                ' row. In that case the loop runs zero times and the wrapper stays empty.
                If rsld.RecordCount > 0 Then rsld.MoveFirst()
                Shpw.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                Shpw.WriteLine("<UnutilizedCg>")
                Do While Not rsld.EOF
                    Shpw.WriteLine("<UnutilizedCgPrvYrDtls>")
                    Shpw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rsld.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Shpw.WriteLine("<SectionClmd>" & rsld.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are written. For example, "2012-13"
                    ' becomes 2012.
                    Shpw.WriteLine("<YrInWhichAssetAcq>" & Mid((rsld.Fields("txt3").Value & ""), 1, 4) & "</YrInWhichAssetAcq>")
                    ' The utilised and unutilised amounts are written as raw field text, not
                    ' through Val. A Null field therefore leaves the element empty instead of
                    ' writing 0.
                    Shpw.WriteLine("<AmtUtilized>" & rsld.Fields("num2").Value & "" & "</AmtUtilized>")
                    Shpw.WriteLine("<AmtUnutilized>" & rsld.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Shpw.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rsld.MoveNext()
                Loop
                Shpw.WriteLine("</UnutilizedCg>")
                rsld.Close()
                ' Only the first 54B row is written, as the single Const detail. Any further 54B
                ' rows are not read.
                rsld.Open("select * from efile where txt2='54B' and code = '" & SqlCode & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsld.RecordCount > 0 Then
                    rsld.MoveFirst()
                    Shpw.WriteLine("<UnutilizedCgConst>")
                    Shpw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    Shpw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rsld.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Shpw.WriteLine("<SectionClmd>" & rsld.Fields("txt2").Value & "" & "</SectionClmd>")
                    Shpw.WriteLine("<YrInWhichAssetAcq>" & Mid((rsld.Fields("txt3").Value & ""), 1, 4) & "</YrInWhichAssetAcq>")
                    Shpw.WriteLine("<AmtUtilized>" & rsld.Fields("num2").Value & "" & "</AmtUtilized>")
                    Shpw.WriteLine("<AmtUnutilized>" & rsld.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Shpw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    Shpw.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                Shpw.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' This Close ends whichever rsld query is open on either branch: the existence check,
            ' or the 54B query.
            rsld.Close()
            ' AmtDeemedStcg is left out when the stored figure is 0. The total element that
            ' follows is always written.
            If RowFieldVal(rs, "fig_3255") <> 0 Then Shpw.WriteLine("<AmtDeemedStcg>" & RowFieldVal(rs, "fig_3255") & "</AmtDeemedStcg>")
            ' The total adds back the deemed amount taken off SaleOnOtherAssets. For example,
            ' fig_3255 = 10000 with Ldutlnow = 20000 writes 30000.
            Shpw.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(rs, "fig_3255") + Ldutlnow & "</TotalAmtDeemedStcg>")
            Shpw.WriteLine("<TotalAmtTaxUsDTAAStcg>" & 0 & "</TotalAmtTaxUsDTAAStcg>")
        End If
        ' The stored deemed short-term figure joins the Lcyltcg bucket in both year layouts.
        Lcyltcg = Lcyltcg + RowFieldVal(rs, "fig_3255")
        ' TotalSTCG is the stored fig_3260, not a sum of the elements written above.
        Shpw.WriteLine("<TotalSTCG>" & RowFieldVal(rs, "fig_3260") & "</TotalSTCG>")
        rs.Close()
        Shpw.WriteLine("</ShortTermCapGainFor23>")

        Shpw.WriteLine("<LongTermCapGain23>")
        'Sale of Land/Buildings
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' This is the long-term counterpart of the Cap2014_1 section, with the same num1 to num10
        ' layout. It also adds exemption details through FillExDet.
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<SaleofLandBuild>")
            Shpw.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            Shpw.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            Shpw.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            Shpw.WriteLine("<DeductSec48>")
            Shpw.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            Shpw.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            Shpw.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            Shpw.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            Shpw.WriteLine("</DeductSec48>")
            Shpw.WriteLine("<BalanceCG>" & Val(rs.Fields("num8").Value & "") & "</BalanceCG>")
            Shpw.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet receives the writer and the section number 2, and writes inside the open
            ' ExemptionOrDednUs54 element, just before the grand total.
            FillExDet(2, Shpw)
            Shpw.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            Shpw.WriteLine("</ExemptionOrDednUs54>")
            Shpw.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The long-term land gain goes into the Lcyltcg20 bucket.
            Lcyltcg20 = Lcyltcg20 + Val(rs.Fields("num10").Value & "")
            Shpw.WriteLine("</SaleofLandBuild>")
        End If
        rs.Close()
        'Sale of securities
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The Cap2014_3 row uses num1 to num8. There is no property valuation here, so the fields
        ' shift down by two compared with the land layout.
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<SaleofBondsDebntr>")
            Shpw.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            Shpw.WriteLine("<DeductSec48>")
            Shpw.WriteLine("<AquisitCost>" & Val(rs.Fields("num2").Value & "") & "</AquisitCost>")
            Shpw.WriteLine("<ImproveCost>" & Val(rs.Fields("num3").Value & "") & "</ImproveCost>")
            Shpw.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num4").Value & "") & "</ExpOnTrans>")
            Shpw.WriteLine("<TotalDedn>" & Val(rs.Fields("num5").Value & "") & "</TotalDedn>")
            Shpw.WriteLine("</DeductSec48>")
            Shpw.WriteLine("<BalanceCG>" & Val(rs.Fields("num6").Value & "") & "</BalanceCG>")
            Shpw.WriteLine("<ExemptionOrDednUs54>")
            ' Section number 3 is passed to FillExDet for this block.
            FillExDet(3, Shpw)
            Shpw.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
            Shpw.WriteLine("</ExemptionOrDednUs54>")
            Shpw.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num8").Value & "") & "</CapgainonAssets>")
            ' The bond and debenture gain also feeds Lcyltcg20.
            Lcyltcg20 = Lcyltcg20 + Val(rs.Fields("num8").Value & "")
            Shpw.WriteLine("</SaleofBondsDebntr>")
        End If
        rs.Close()

        ' The ret_cgain row is reopened here. This block is guarded by RecordCount, so it is
        ' skipped entirely when the client has no row.
        rs.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<Proviso112Applicable>")
            Shpw.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            Shpw.WriteLine("<Proviso112Applicabledtls>")
            ' These fig_ columns come straight from the ret_cgain row, each passed through Val so
            ' that Null gives 0.
            Shpw.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_3355").Value & "") & "</FullConsideration>")
            Shpw.WriteLine("<DeductSec48>")
            Shpw.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_bi").Value & "") & "</AquisitCost>")
            Shpw.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_bii").Value & "") & "</ImproveCost>")
            Shpw.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
            Shpw.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_3360").Value & "") & "</TotalDedn>")
            Shpw.WriteLine("</DeductSec48>")
            Shpw.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_3365").Value & "") & "</BalanceCG>")
            Shpw.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(4, Shpw)
            Shpw.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
            Shpw.WriteLine("</ExemptionOrDednUs54>")
            Shpw.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            ' fig_3e is the only source of the Lcyltcg10 bucket.
            Lcyltcg10 = Lcyltcg10 + Val(rs.Fields("fig_3e").Value & "")
            Shpw.WriteLine("</Proviso112Applicabledtls>")
            Shpw.WriteLine("</Proviso112Applicable>")
        End If
        rs.Close()

        ' This NRI block is written with zeros. The listed and unlisted security elements appear
        ' only in the pre-2015 layout.
        Shpw.WriteLine("<NRIProvisoSec48>")
        Shpw.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        Shpw.WriteLine("<ExemptionOrDednUs54>")
        Shpw.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
        Shpw.WriteLine("</ExemptionOrDednUs54>")
        Shpw.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            Shpw.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            Shpw.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        Shpw.WriteLine("</NRIProvisoSec48>")

        ' The foreign-asset block is always written with zeros.
        Shpw.WriteLine("<NRISaleofForeignAsset>")
        Shpw.WriteLine("<SaleonSpecAsset>0</SaleonSpecAsset>")
        Shpw.WriteLine("<DednSpecAssetus115>0</DednSpecAssetus115>")
        Shpw.WriteLine("<BalonSpeciAsset>0</BalonSpeciAsset>")
        Shpw.WriteLine("<SaleOtherSpecAsset>0</SaleOtherSpecAsset>")
        Shpw.WriteLine("<DednOtherSpecAssetus115>0</DednOtherSpecAssetus115>")
        Shpw.WriteLine("<BalOtherthanSpecAsset>0</BalOtherthanSpecAsset>")
        Shpw.WriteLine("</NRISaleofForeignAsset>")

        'Other Assets
        rs.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' This block is skipped when there is no ret_cgain row, but rs stays open afterwards. The
        ' deemed-gain and total reads below go through RowFieldVal, which gives 0 in that case.
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<SaleofAssetNA>")
            ' The long-term deemed total reduces the consideration, balance and gain figures, just
            ' as Ldutlnow does in the short-term SaleOnOtherAssets block.
            Shpw.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_657").Value & "") - Ldutlnus & "</FullConsideration>")
            Shpw.WriteLine("<DeductSec48>")
            Shpw.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_659").Value & "") & "</AquisitCost>")
            Shpw.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_660").Value & "") & "</ImproveCost>")
            Shpw.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            Shpw.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            Shpw.WriteLine("</DeductSec48>")
            Shpw.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_666").Value & "") - Ldutlnus & "</BalanceCG>")
            Shpw.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(5, Shpw)
            Shpw.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            Shpw.WriteLine("</ExemptionOrDednUs54>")
            Shpw.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_2e").Value & "") - Ldutlnus & "</CapgainonAssets>")
            ' Lcyltcg20 takes the unreduced fig_2e.
            Lcyltcg20 = Lcyltcg20 + Val(rs.Fields("fig_2e").Value & "")
            Shpw.WriteLine("</SaleofAssetNA>")
        End If

        ' This is the long-term mirror of the short-term deemed-gain branch, using L_2015_DEEM
        ' rows, fig_3385 and Ldutlnus.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            Shpw.WriteLine("<ExemptionOrDednUs54>")
            Shpw.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3385") & "</ExemptionGrandTotal>")
            Shpw.WriteLine("</ExemptionOrDednUs54>")
        Else
            ' This query only checks for existence, and it decides between flag Y with detail
            ' blocks and flag N.
            rsld.Open("select * from efile where code = '" & SqlCode & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rsld.RecordCount > 0 Then
                rsld.Close()
                ' Non-54B rows are ordered by num1 and listed one block per row. Rows with a Null
                ' txt2 fall out of both this query and the 54B query.
                rsld.Open("select * from efile where txt2<>'54B' and code = '" & SqlCode & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsld.RecordCount > 0 Then rsld.MoveFirst()
                Shpw.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                Shpw.WriteLine("<UnutilizedCg>")
                ' The loop reads each non-54B row, so the number of detail blocks equals the
                ' number of such rows. When there are none, the wrapper stays empty.
                Do While Not rsld.EOF
                    Shpw.WriteLine("<UnutilizedCgPrvYrDtls>")
                    Shpw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rsld.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Shpw.WriteLine("<SectionClmd>" & rsld.Fields("txt2").Value & "" & "</SectionClmd>")
                    Shpw.WriteLine("<YrInWhichAssetAcq>" & Mid((rsld.Fields("txt3").Value & ""), 1, 4) & "</YrInWhichAssetAcq>")
                    Shpw.WriteLine("<AmtUtilized>" & rsld.Fields("num2").Value & "" & "</AmtUtilized>")
                    Shpw.WriteLine("<AmtUnutilized>" & rsld.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Shpw.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rsld.MoveNext()
                Loop
                Shpw.WriteLine("</UnutilizedCg>")
                rsld.Close()
                ' As on the short-term side, only the first 54B row is written.
                rsld.Open("select * from efile where txt2='54B' and code = '" & SqlCode & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If rsld.RecordCount > 0 Then
                    rsld.MoveFirst()
                    Shpw.WriteLine("<UnutilizedCgConst>")
                    Shpw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    Shpw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rsld.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Shpw.WriteLine("<SectionClmd>" & rsld.Fields("txt2").Value & "" & "</SectionClmd>")
                    Shpw.WriteLine("<YrInWhichAssetAcq>" & Mid((rsld.Fields("txt3").Value & ""), 1, 4) & "</YrInWhichAssetAcq>")
                    Shpw.WriteLine("<AmtUtilized>" & rsld.Fields("num2").Value & "" & "</AmtUtilized>")
                    Shpw.WriteLine("<AmtUnutilized>" & rsld.Fields("num3").Value & "" & "</AmtUnutilized>")
                    Shpw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    Shpw.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                ' With no L_2015_DEEM rows at all, only the N flag is written.
                Shpw.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            rsld.Close()

            ' A zero stored figure leaves out AmtDeemedLtcg.
            If RowFieldVal(rs, "fig_3385") <> 0 Then Shpw.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(rs, "fig_3385") & "</AmtDeemedLtcg>")
            ' For example, fig_3385 = 8000 with Ldutlnus = 12000 writes 20000.
            Shpw.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(rs, "fig_3385") + Ldutlnus & "</TotalAmtDeemedLtcg>")
            Shpw.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' The stored deemed long-term figure is added to Lcyltcg20 in both year layouts.
        Lcyltcg20 = Lcyltcg20 + RowFieldVal(rs, "fig_3385")
        ' TotalLTCG and TotScheduleCGFor23 are stored ret_cgain totals, written as they are.
        Shpw.WriteLine("<TotalLTCG>" & RowFieldVal(rs, "fig_3390") & "</TotalLTCG>")
        Shpw.WriteLine("</LongTermCapGain23>")

        Shpw.WriteLine("<TotScheduleCGFor23>" & RowFieldVal(rs, "fig_3400") & "</TotScheduleCGFor23>")
        rs.Close()

        Dim TP As Double

        ' TP sums the deducted amounts of every Cap2014_4 row. For example, rows of 100, 200 and
        ' 300 write TotDeductClaim 600, and no rows write 0.
        TP = 0
        Shpw.WriteLine("<DeducClaimInfo>")
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF <> True
                Shpw.WriteLine("<DeducClaimDtls>")
                ' The section code is upper-cased. The date in txt2 is passed through MdaDate
                ' before it is written.
                Shpw.WriteLine("<DeductedSecCode>" & UCase(rs.Fields("txt1").Value & "") & "</DeductedSecCode>")
                Shpw.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                Shpw.WriteLine("<CostofAsset>" & Val(rs.Fields("num2").Value & "") & "</CostofAsset>")
                Shpw.WriteLine("<DateofAcquist>" & MdaDate(rs.Fields("txt2").Value & "") & "</DateofAcquist>")
                Shpw.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")
                Shpw.WriteLine("</DeducClaimDtls>")
                TP = TP + Val(rs.Fields("num1").Value & "")
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        Shpw.WriteLine("<TotDeductClaim>" & TP & "</TotDeductClaim>")
        Shpw.WriteLine("</DeducClaimInfo>")

        ' The set-off blocks below read the five bucket totals, which are complete only at this
        ' point.
        Shpw.WriteLine("<CurrYrLosses>")
        Shpw.WriteLine("<InLossSetOff>")
        Shpw.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        ' A negative bucket is written as a positive loss, and a zero or positive bucket is
        ' written as 0. For example, Lcyltcg1 = -5000 writes 5000.
        Shpw.WriteLine("<StclSetoff15Per>" & IIf(Lcyltcg1 < 0, Lcyltcg1 * -1, 0) & "</StclSetoff15Per>")
        Shpw.WriteLine("<StclSetoff30Per>" & IIf(Lcyltcg2 < 0, Lcyltcg2 * -1, 0) & "</StclSetoff30Per>")
        Shpw.WriteLine("<StclSetoffAppRate>" & IIf(Lcyltcg < 0, Lcyltcg * -1, 0) & "</StclSetoffAppRate>")
        Shpw.WriteLine("<LtclSetOff10Per>" & IIf(Lcyltcg10 < 0, Lcyltcg10 * -1, 0) & "</LtclSetOff10Per>")
        Shpw.WriteLine("<LtclSetOff20Per>" & IIf(Lcyltcg20 < 0, Lcyltcg20 * -1, 0) & "</LtclSetOff20Per>")
        Shpw.WriteLine("</InLossSetOff>")

        ' These five totals add up what the BCap2014 rows set off against each loss type.
        ' TotLossSetOff and LossRemainSetOff read them once all income blocks are done.
        Dim LcySetoff15Per, LcySetoff30Per, LcySetoffRate, LcySetoff10Per, LcySetoff20Per As Double

        LcySetoff15Per = 0
        LcySetoff30Per = 0
        LcySetoffRate = 0
        LcySetoff10Per = 0
        LcySetoff20Per = 0

        Shpw.WriteLine("<InStcg15Per>")
        Shpw.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' Income is only the positive part of the bucket. A loss bucket writes 0 here, because it
        ' already appears under InLossSetOff.
        Shpw.WriteLine("<CurrYearIncome>" & IIf(Lcyltcg1 > 0, Lcyltcg1, 0) & "</CurrYearIncome>")
        Shpw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")

        ' The first BCap2014_1 row gives, in num3, the app-rate loss set off against this 15
        ' percent income.
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then

            Shpw.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            LcySetoffRate = LcySetoffRate + Val(rs.Fields("num3").Value & "")

            ' The remaining gain is the positive income minus that set-off. For example, 40000 -
            ' 15000 writes 25000.
            Shpw.WriteLine("<CurrYrCapGain>" & IIf(Lcyltcg1 > 0, Lcyltcg1, 0) - Val(rs.Fields("num3").Value) & "</CurrYrCapGain>")
            ' The same figure is kept in CFIG1. It is assigned only when the BCap2014_1 row
            ' exists.
            CFIG1 = IIf(Lcyltcg1 > 0, Lcyltcg1, 0) - Val(rs.Fields("num3").Value)

        Else
            Shpw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Shpw.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        rs.Close()

        Shpw.WriteLine("</InStcg15Per>")


        Shpw.WriteLine("<InStcg30Per>")
        Shpw.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        ' No set-off row is read for this bucket, so its income and remaining gain are the same
        ' positive value.
        Shpw.WriteLine("<CurrYearIncome>" & IIf(Lcyltcg2 > 0, Lcyltcg2, 0) & "</CurrYearIncome>")
        Shpw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        Shpw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")

        Shpw.WriteLine("<CurrYrCapGain>" & IIf(Lcyltcg2 > 0, Lcyltcg2, 0) & "</CurrYrCapGain>")
        CFIG2 = IIf(Lcyltcg2 > 0, Lcyltcg2, 0)

        Shpw.WriteLine("</InStcg30Per>")

        Shpw.WriteLine("<InStcgAppRate>")
        Shpw.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        ' Income here is the positive part of Lcyltcg, which is gathered from the land short-term
        ' gain, the other-asset gain and the deemed short-term figure.
        Shpw.WriteLine("<CurrYearIncome>" & IIf(Lcyltcg > 0, Lcyltcg, 0) & "</CurrYearIncome>")

        ' BCap2014_3's num1 is the 15 percent loss set off against the app-rate income, and it is
        ' added to LcySetoff15Per.
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            LcySetoff15Per = LcySetoff15Per + Val(rs.Fields("num1").Value & "")

            Shpw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            ' For example, Lcyltcg = 60000 with num1 = 10000 writes 50000, and CFIG3 gets the same
            ' value.
            Shpw.WriteLine("<CurrYrCapGain>" & IIf(Lcyltcg > 0, Lcyltcg, 0) - Val(rs.Fields("num1").Value) & "</CurrYrCapGain>")
            CFIG3 = IIf(Lcyltcg > 0, Lcyltcg, 0) - Val(rs.Fields("num1").Value)
        Else
            Shpw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Shpw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Shpw.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        rs.Close()
        Shpw.WriteLine("</InStcgAppRate>")


        Shpw.WriteLine("<InLtcg10Per>")
        Shpw.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        Shpw.WriteLine("<CurrYearIncome>" & IIf(Lcyltcg10 > 0, Lcyltcg10, 0) & "</CurrYearIncome>")

        ' BCap2014_4 supplies the 15 percent, 30 percent, app-rate and 20 percent long-term
        ' set-offs in num1, num2, num3 and num5. Each is added to its running total, and num4 is
        ' not read.
        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            Shpw.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            Shpw.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            Shpw.WriteLine("<LtclSetOff20Per>" & rs.Fields("num5").Value & "</LtclSetOff20Per>")

            LcySetoff15Per = LcySetoff15Per + Val(rs.Fields("num1").Value & "")
            LcySetoff30Per = LcySetoff30Per + Val(rs.Fields("num2").Value & "")
            LcySetoffRate = LcySetoffRate + Val(rs.Fields("num3").Value & "")
            LcySetoff20Per = LcySetoff20Per + Val(rs.Fields("num5").Value & "")

            ' The remaining gain takes all four set-offs off the positive income. For example,
            ' 100000 - 10000 - 0 - 5000 - 20000 writes 65000.
            Shpw.WriteLine("<CurrYrCapGain>" & IIf(Lcyltcg10 > 0, Lcyltcg10, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(Lcyltcg10 > 0, Lcyltcg10, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "")
        Else
            Shpw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Shpw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Shpw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Shpw.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            Shpw.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        End If
        rs.Close()
        Shpw.WriteLine("</InLtcg10Per>")


        Shpw.WriteLine("<InLtcg20Per>")
        Shpw.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        ' This block follows the same pattern with BCap2014_5, using num1 to num4. Here num4 is
        ' the 10 percent long-term loss.
        Shpw.WriteLine("<CurrYearIncome>" & IIf(Lcyltcg20 > 0, Lcyltcg20, 0) & "</CurrYearIncome>")

        rs.Open("select * from efile where code = '" & SqlCode & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            Shpw.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            Shpw.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            Shpw.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            Shpw.WriteLine("<LtclSetOff10Per>" & rs.Fields("num4").Value & "</LtclSetOff10Per>")
            ' For example, Lcyltcg20 = 90000 with set-offs of 10000, 0, 5000 and 15000 writes
            ' 60000, and CFIG5 keeps the same value.
            Shpw.WriteLine("<CurrYrCapGain>" & IIf(Lcyltcg20 > 0, Lcyltcg20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "") & "</CurrYrCapGain>")

            CFIG5 = IIf(Lcyltcg20 > 0, Lcyltcg20, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "")

            LcySetoff15Per = LcySetoff15Per + Val(rs.Fields("num1").Value & "")
            LcySetoff30Per = LcySetoff30Per + Val(rs.Fields("num2").Value & "")
            LcySetoffRate = LcySetoffRate + Val(rs.Fields("num3").Value & "")
            LcySetoff10Per = LcySetoff10Per + Val(rs.Fields("num4").Value & "")
        Else
            Shpw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Shpw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Shpw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Shpw.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            ' Without a BCap2014_5 row, the full positive income is written as the remaining gain,
            ' and CFIG5 is left unchanged.
            Shpw.WriteLine("<CurrYrCapGain>" & IIf(Lcyltcg20 > 0, Lcyltcg20, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        Shpw.WriteLine("</InLtcg20Per>")

        ' These are the set-off totals gathered across the three BCap2014 rows read above.
        Shpw.WriteLine("<TotLossSetOff>")
        Shpw.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        Shpw.WriteLine("<StclSetoff15Per>" & LcySetoff15Per & "</StclSetoff15Per>")
        Shpw.WriteLine("<StclSetoff30Per>" & LcySetoff30Per & "</StclSetoff30Per>")
        Shpw.WriteLine("<StclSetoffAppRate>" & LcySetoffRate & "</StclSetoffAppRate>")
        Shpw.WriteLine("<LtclSetOff10Per>" & LcySetoff10Per & "</LtclSetOff10Per>")
        Shpw.WriteLine("<LtclSetOff20Per>" & LcySetoff20Per & "</LtclSetOff20Per>")
        Shpw.WriteLine("</TotLossSetOff>")

        ' The remaining loss is the positive loss minus what was set off. For example, Lcyltcg =
        ' -30000 with LcySetoffRate = 12000 writes 18000, and a bucket that is not negative writes
        ' 0.
        Shpw.WriteLine("<LossRemainSetOff>")
        Shpw.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        Shpw.WriteLine("<StclSetoff15Per>" & IIf(Lcyltcg1 < 0, Lcyltcg1 * -1 - LcySetoff15Per, 0) & "</StclSetoff15Per>")
        Shpw.WriteLine("<StclSetoff30Per>" & IIf(Lcyltcg2 < 0, Lcyltcg2 * -1 - LcySetoff30Per, 0) & "</StclSetoff30Per>")
        Shpw.WriteLine("<StclSetoffAppRate>" & IIf(Lcyltcg < 0, Lcyltcg * -1 - LcySetoffRate, 0) & "</StclSetoffAppRate>")
        Shpw.WriteLine("<LtclSetOff10Per>" & IIf(Lcyltcg10 < 0, Lcyltcg10 * -1 - LcySetoff10Per, 0) & "</LtclSetOff10Per>")
        Shpw.WriteLine("<LtclSetOff20Per>" & IIf(Lcyltcg20 < 0, Lcyltcg20 * -1 - LcySetoff20Per, 0) & "</LtclSetOff20Per>")
        Shpw.WriteLine("</LossRemainSetOff>")
        Shpw.WriteLine("</CurrYrLosses>")

        ' The ret_cgain row is read a fourth time for the date-range split. RowFieldVal turns a
        ' missing row into 0.
        rs.Open("select * from ret_cgain where code = '" & SqlCode & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Shpw.WriteLine("<AccruOrRecOfCG>")
        Shpw.WriteLine("<ShortTermUnder15Per>")
        Shpw.WriteLine("<DateRange>")
        ' The stored values are written as numbers, 0 for a Null field or when there is no row.
        Shpw.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_s1_1") & "</Upto15Of9> ")
        Shpw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        Shpw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        Shpw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        Shpw.WriteLine("</DateRange>")
        Shpw.WriteLine("</ShortTermUnder15Per>")

        ' The 30 percent short-term range block is always written with zeros.
        Shpw.WriteLine(" <ShortTermUnder30Per>")
        Shpw.WriteLine(" <DateRange>")
        Shpw.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        Shpw.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        Shpw.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        Shpw.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        Shpw.WriteLine("</DateRange>")
        Shpw.WriteLine("</ShortTermUnder30Per>")


        Shpw.WriteLine(" <ShortTermUnderAppRate>")
        Shpw.WriteLine(" <DateRange>")
        ' The app-rate short-term ranges come from Fig_s1 to Fig_s4, while the 15 percent ranges
        ' above use the Fig_s1_n columns.
        Shpw.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_s1") & "</Upto15Of9> ")
        Shpw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_s2") & "</Up16Of9To15Of12> ")
        Shpw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_s3") & "</Up16Of12To15Of3> ")
        Shpw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_s4") & " </Up16Of3To31Of3> ")
        Shpw.WriteLine("</DateRange>")
        Shpw.WriteLine("</ShortTermUnderAppRate>")

        Shpw.WriteLine(" <LongTermUnder10Per>")
        Shpw.WriteLine(" <DateRange>")
        ' The long-term 10 percent ranges use Fig_l1_1 to Fig_l1_4, and the 20 percent ranges
        ' below use Fig_l1 to Fig_l4.
        Shpw.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_l1_1") & "</Upto15Of9> ")
        Shpw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        Shpw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        Shpw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        Shpw.WriteLine("</DateRange>")
        Shpw.WriteLine("</LongTermUnder10Per>")

        Shpw.WriteLine(" <LongTermUnder20Per>")
        Shpw.WriteLine(" <DateRange>")
        Shpw.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_l1") & "</Upto15Of9> ")
        Shpw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_l2") & "</Up16Of9To15Of12> ")
        Shpw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_l3") & "</Up16Of12To15Of3> ")
        Shpw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_l4") & "</Up16Of3To31Of3> ")
        Shpw.WriteLine("</DateRange>")
        Shpw.WriteLine("</LongTermUnder20Per>")

        Shpw.WriteLine("</AccruOrRecOfCG>")
        rs.Close()


        ' This closes the element opened at the start of the Try. It is reached only when no read
        ' has thrown.
        Shpw.WriteLine("</ScheduleCGFor23>")
        Finally
        ' Closing the StreamWriter flushes its buffer and also closes the FileStream it wraps.
        Shpw.Close()
        End Try
    End Sub

    ' Reads a field of the recordset's row as a number; with no row (EOF) it is 0.
    Private Function RowFieldVal(ByVal Rs As ADODB.Recordset, ByVal FieldName As String) As Double
        ' The callers never move the cursor after Open, so EOF here means the query matched no
        ' row. Otherwise Val reads the leading number of the field text, for example "12.5x" gives
        ' 12.5, and a Null field gives 0.
        If Rs.EOF Then Return 0
        Return Val(Rs.Fields(FieldName).Value & "")
    End Function
End Class

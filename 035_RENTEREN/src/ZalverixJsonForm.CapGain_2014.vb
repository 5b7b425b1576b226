' Writes the capital-gains schedule as XML element lines and appends them to the client's
' duplicate output file, for the client whose trimmed code is in Glcode. The single method reads
' the efile table, keyed by code and a type tag, and the ret_cgain table, which holds a row of
' figures per client. It emits the short-term, long-term, deduction-claim, loss set-off and
' accrual sections in a fixed order. Five running totals are built while the short- and long-term
' sections are written, and they then drive the loss set-off section, so those sections must run
' first. The first four characters of GlYear, read as a year, switch elements on or off, and the
' class fields CFIG1 to CFIG5 receive each bucket's current-year gain after set-off.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.IO
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes in one pass and returns nothing. Every element line goes straight to the stream, so
    ''' the order of the WriteLine calls is the order of the XML. The output starts at
    ''' ScheduleCGFor23 and has no XML declaration.
    ''' </summary>
    Private Sub CapGain_2014()
        ' Sum of the CapgainonAssets figure from the NCAP2 row. It feeds the InStcg15Per bucket
        ' and the 15 percent columns of the loss set-off section.
        Dim reverseltcg As Double = 0 ''STCG AT 15%
        ' Feeds the InStcg30Per bucket and the 30 percent columns of the loss set-off section.
        Dim signreverse As Double = 0 ''STCG AT 30%
        ' Built from the Cap2014_1 gain and the ret_cgain figures fig_2f, fig_3255 and fig_643. It
        ' drives every StclSetoffAppRate loss column and the InStcgAppRate bucket.
        Dim setoffstcg As Double = 0 ''STCG AT APPLICABLE RATE
        ' Holds only the Proviso112 gain fig_3e. It drives the LtclSetOff10Per loss columns and
        ' the InLtcg10Per bucket.
        Dim setofftcg As Double = 0 ''LTCG AT 10%
        ' Sum of the long-term gains from Cap2014_2, the CG_2014_B slump sale, Cap2014_3, fig_2e
        ' and fig_3385. It drives the LtclSetOff20Per loss columns and the InLtcg20Per bucket. A
        ' negative total counts as a loss and a positive one as income.
        Dim totact As Double = 0 ''LTCG AT 20%
        ' rs_efile carries the main read of each section. rs1_efile serves reads that must happen
        ' while rs_efile is still open, such as the SHR_OTH row looked up inside the ret_cgain
        ' sections and the deemed-gain detail rows.
        Dim rs_efile As New ADODB.Recordset
        Dim rs1_efile As New ADODB.Recordset
        ' A client-side cursor fetches all rows on open, which gives RecordCount the real row
        ' count that every RecordCount > 0 test in this method relies on.
        rs_efile.CursorLocation = CursorLocationEnum.adUseClient
        rs1_efile.CursorLocation = CursorLocationEnum.adUseClient
        Dim fs As FileStream
        ' FileMode.Append creates the file when it is missing and otherwise positions at its end.
        ' Each run therefore adds this schedule after whatever the file already holds, and nothing
        ' here truncates it.
        fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim sw As StreamWriter
        ' deem_L_15 and deem_S_15 hold the summed num3 of the L_2015_DEEM and S_2015_DEEM rows,
        ' and they stay 0 for years before 2015. Otherwise each is taken off the consideration,
        ' balance and gain of the matching other-assets section and added into the matching total
        ' deemed figure.
        Dim deem_L_15 As Double = 0
        Dim deem_S_15 As Double = 0
        Dim SECTION_54B As String = ""
        sw = New StreamWriter(fs)
        ' Single quotes are doubled before the code goes into the SQL text, so a code such as AB'C
        ' becomes AB''C and the literal still closes where intended. Trim drops outer spaces, so
        ' the stored code must match without them.
        Dim codeSql As String = Replace(Trim(Glcode), "'", "''")
        ' Val reads the leading digits of the first four characters of GlYear, so a year text
        ' starting 2016 gives 2016. A text with no leading digits gives 0, which fails every >=
        ' year test in this method and passes every < test.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' An aggregate query always returns one row, so RecordCount is 1 even when no rows
            ' match. With no match, the sum is Null, and Null & "" gives "", which Val turns into
            ' 0. It is opened static with optimistic locking.
            rs1_efile.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1_efile.RecordCount > 0 Then
                rs1_efile.MoveLast()
                ' The alias TTT is read back as ttt, since ADO field lookup by name ignores case.
                deem_L_15 = Val(rs1_efile.Fields("ttt").Value & "")

            End If
            ' rs1_efile is reused for the second aggregate, so it must be closed before it is
            ' opened again.
            rs1_efile.Close()
            rs1_efile.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1_efile.RecordCount > 0 Then
                rs1_efile.MoveLast()
                deem_S_15 = Val(rs1_efile.Fields("ttt").Value & "")

            End If
            rs1_efile.Close()
        End If
        ' Root element of the schedule. It stays open until the very end, and every section below
        ' is written inside it.
        sw.WriteLine("<ScheduleCGFor23>")

        ' The short-term part closes only after TotalSTCG. Between those points come the land and
        ' building, slump sale, equity fund, non-resident, other-asset and deemed-gain blocks.
        sw.WriteLine("<ShortTermCapGainFor23>")
        ' Only the first Cap2014_1 row is read, so a client with several such rows still gets one
        ' SaleofLandBuild element. With no row the element is left out and setoffstcg gets nothing
        ' from it.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<SaleofLandBuild>")

            ' Fields num1 to num10 map in order to the consideration, valuation, deduction,
            ' balance, exemption and gain elements. Each is read through Val with an empty string
            ' appended, so a Null field writes 0. Val also stops at the first character it cannot
            ' read, so a stored 1,500 writes 1.
            sw.WriteLine("<FullConsideration>" & Val(rs_efile.Fields("num1").Value & "") & "</FullConsideration>")
            sw.WriteLine("<PropertyValuation>" & Val(rs_efile.Fields("num2").Value & "") & "</PropertyValuation>")
            sw.WriteLine("<FullConsideration50C>" & Val(rs_efile.Fields("num3").Value & "") & "</FullConsideration50C>")
            sw.WriteLine("<DeductSec48>")

            sw.WriteLine("<AquisitCost>" & Val(rs_efile.Fields("num4").Value & "") & "</AquisitCost>")
            sw.WriteLine("<ImproveCost>" & Val(rs_efile.Fields("num5").Value & "") & "</ImproveCost>")
            sw.WriteLine("<ExpOnTrans>" & Val(rs_efile.Fields("num6").Value & "") & "</ExpOnTrans>")
            sw.WriteLine("<TotalDedn>" & Val(rs_efile.Fields("num7").Value & "") & "</TotalDedn>")
            sw.WriteLine("</DeductSec48>")
            sw.WriteLine("<BalanceCG>" & Val(rs_efile.Fields("num8").Value & "") & "</BalanceCG>")
            sw.WriteLine("<ExemptionOrDednUs54>")
            ' Called between the opening and closing ExemptionOrDednUs54 tags, so whatever it
            ' writes to the same stream lands inside that element, before ExemptionGrandTotal.
            ' Each section passes its own first argument: 1 here, and 6, 2, 3, 4 and 5 further
            ' down.
            Call FillExDet(1, sw)
            sw.WriteLine("<ExemptionGrandTotal>" & Val(rs_efile.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>" & Val(rs_efile.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The gain, positive or negative, goes into setoffstcg. That total later decides
            ' whether the amount is reported as app-rate income or as a loss to set off.
            setoffstcg = setoffstcg + Val(rs_efile.Fields("num10").Value & "")
            sw.WriteLine("</SaleofLandBuild>")
        End If
        rs_efile.Close()
        ' The short-term slump sale block is always written with zeros, and no table is read for
        ' it.
        sw.WriteLine("<SlumpSaleInStcg>")
        sw.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
        sw.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
        sw.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
        sw.WriteLine("</SlumpSaleInStcg>")
        ' The equity fund block is built from two rows. NCAP1 supplies the consideration and the
        ' first three deduction figures, and NCAP2 supplies the rest. NCAP2 is read only when an
        ' NCAP1 row exists.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<EquityMFonSTT>")
            ' The section code is fixed at 1A, and nothing in the data selects it.
            sw.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            sw.WriteLine("<EquityMFonSTTDtls>")
            sw.WriteLine("<FullConsideration>" & Val(rs_efile.Fields("txt1").Value & "") & "</FullConsideration>")
            sw.WriteLine("<DeductSec48>")

            sw.WriteLine("<AquisitCost>" & Val(rs_efile.Fields("txt2").Value & "") & "</AquisitCost>")
            sw.WriteLine("<ImproveCost>" & Val(rs_efile.Fields("txt3").Value & "") & "</ImproveCost>")
            sw.WriteLine("<ExpOnTrans>" & Val(rs_efile.Fields("num1").Value & "") & "</ExpOnTrans>")

            ' rs_efile is closed and reopened on NCAP2 in the middle of DeductSec48. The element's
            ' first three children therefore come from one row, and TotalDedn onward from the
            ' other. The Close after End If closes whichever query is open: NCAP2 on this path, or
            ' NCAP1 when no NCAP1 row was found.
            rs_efile.Close()
            rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            sw.WriteLine("<TotalDedn>" & Val(rs_efile.Fields("txt1").Value & "") & "</TotalDedn>")
            sw.WriteLine("</DeductSec48>")
            sw.WriteLine("<BalanceCG>" & Val(rs_efile.Fields("txt2").Value & "") & "</BalanceCG>")

            sw.WriteLine("<LossSec94of7Or94of8>" & Val(rs_efile.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            sw.WriteLine("<CapgainonAssets>" & Val(rs_efile.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' Only NCAP2 num1 reaches reverseltcg. The NCAP1 num1 written as ExpOnTrans above
            ' belongs to the other row and is not added.
            reverseltcg = reverseltcg + Val(rs_efile.Fields("num1").Value & "")
            sw.WriteLine("</EquityMFonSTTDtls>")
            sw.WriteLine("</EquityMFonSTT>")
        End If
        rs_efile.Close()
        ' The non-resident blocks carry fixed zeros. From 2018 on, NRISecur115AD also gets the
        ' four unquoted-share elements, again zero, ahead of FullConsideration.
        sw.WriteLine("<NRITransacSec48Dtl>")

        sw.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        sw.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        sw.WriteLine("</NRITransacSec48Dtl>")
        sw.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")


        End If

        sw.WriteLine("<FullConsideration>0</FullConsideration>")
        sw.WriteLine("<DeductSec48>")
        sw.WriteLine("<AquisitCost>0</AquisitCost>")
        sw.WriteLine("<ImproveCost>0</ImproveCost>")
        sw.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        sw.WriteLine("<TotalDedn>0</TotalDedn>")
        sw.WriteLine("</DeductSec48>")
        sw.WriteLine("<BalanceCG>0</BalanceCG>")
        sw.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        sw.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        sw.WriteLine("</NRISecur115AD>")
        ' No RecordCount check is made here: the fields from fig_607 to fig_3260 are read through
        ' RowFieldVal, which gives 0 when the client has no ret_cgain row.
        rs_efile.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' From 2018 on, SaleOnOtherAssets starts with four unquoted-share figures from the SHR_OTH
        ' row. They are read through rs1_efile because rs_efile must stay on the ret_cgain row,
        ' and with no SHR_OTH row all four are written as 0. Before 2018 none of the four appear.
        sw.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            rs1_efile.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1_efile.RecordCount > 0 Then
                ' The first three elements all take txt1 and the fourth takes txt2. The long-term
                ' block further down reads txt3 and txt4 of the same row in the same pattern.
                sw.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs1_efile.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                sw.WriteLine("<FairMrktValueUnqshr>" & Val(rs1_efile.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                sw.WriteLine("<FullValueConsdSec50CA>" & Val(rs1_efile.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                sw.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs1_efile.Fields("txt2").Value & "") & "</FullValueConsdOthUnqshr>")

            Else
                sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            rs1_efile.Close()
        End If

        ' deem_S_15 is taken off the full consideration, the balance and the gain. With fig_607 at
        ' 100000 and deem_S_15 at 20000, this element reads 80000. Before 2015 deem_S_15 is 0, so
        ' the ret_cgain figures pass through unchanged.
        sw.WriteLine("<FullConsideration>" & (RowFieldVal(rs_efile, "fig_607") - deem_S_15) & "</FullConsideration>")
        sw.WriteLine("<DeductSec48>")
        sw.WriteLine("<AquisitCost>" & RowFieldVal(rs_efile, "fig_609") & "</AquisitCost>")
        sw.WriteLine("<ImproveCost>" & RowFieldVal(rs_efile, "fig_610") & "</ImproveCost>")
        sw.WriteLine("<ExpOnTrans>" & RowFieldVal(rs_efile, "fig_611") & "</ExpOnTrans>")
        sw.WriteLine("<TotalDedn>" & RowFieldVal(rs_efile, "fig_biv") & "</TotalDedn>")
        sw.WriteLine("</DeductSec48>")
        sw.WriteLine("<BalanceCG>" & (RowFieldVal(rs_efile, "fig_616") - deem_S_15) & "</BalanceCG>")
        sw.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(rs_efile, "fig_947") & "</LossSec94of7Or94of8>")
        ' From 2016 on, DeemedStcgOnAssets sits inside SaleOnOtherAssets. For earlier years the
        ' same fig_643 is written later, after the deemed-gain block, and setoffstcg takes it in
        ' every year.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            sw.WriteLine("<DeemedStcgOnAssets>" & RowFieldVal(rs_efile, "fig_643") & "</DeemedStcgOnAssets>")
        End If

        sw.WriteLine("<ExemptionOrDednUs54>")
        Call FillExDet(6, sw)
        sw.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs_efile, "fig_3250") & "</ExemptionGrandTotal>")
        sw.WriteLine("</ExemptionOrDednUs54>")
        sw.WriteLine("<CapgainonAssets>" & (RowFieldVal(rs_efile, "fig_2f") - deem_S_15) & "</CapgainonAssets>")
        sw.WriteLine("</SaleOnOtherAssets>")
        ' setoffstcg takes fig_2f as stored, without deem_S_15 taken off. The CapgainonAssets
        ' element above shows the reduced figure.
        setoffstcg = setoffstcg + RowFieldVal(rs_efile, "fig_2f")
        ' Before 2015 the deemed-gain block holds only a grand total, and only a zero fig_3255 is
        ' handled. Any other value shows a message, and End then stops the application at once.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If RowFieldVal(rs_efile, "fig_3255") = 0 Then

                sw.WriteLine("<AmtDeemedCGSec54Dtls>")

                sw.WriteLine("<ExemptionOrDednUs54>")

                sw.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs_efile, "fig_3255") & "</ExemptionGrandTotal>")
                sw.WriteLine("</ExemptionOrDednUs54>")
                sw.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End

            End If
        Else

            ' This first query only tests whether any S_2015_DEEM row exists, which sets
            ' UnutilizedStcgFlag to Y or N. The rows themselves are then read again in two groups,
            ' split on txt2.
            rs1_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1_efile.RecordCount > 0 Then
                rs1_efile.Close()
                ' Rows whose txt2 is not 54B go into UnutilizedCg, one UnutilizedCgPrvYrDtls per
                ' row, in ascending num1 order. Under SQL comparison rules a row whose txt2 is
                ' Null fails both this test and the 54B test below, so it appears in neither
                ' group.
                rs1_efile.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                sw.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                If rs1_efile.RecordCount > 0 Then
                    rs1_efile.MoveFirst()
                    sw.WriteLine("<UnutilizedCg>")
                    ' Each detail writes txt1, txt2, num2 and num3 as stored, with no Val, so a
                    ' Null writes an empty element rather than 0. Only the first four characters
                    ' of txt3 are written, so 2016-17 becomes 2016.
                    While Not rs1_efile.EOF
                        sw.WriteLine("<UnutilizedCgPrvYrDtls>")
                        sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1_efile.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        sw.WriteLine("<SectionClmd>" & rs1_efile.Fields("txt2").Value & "" & "</SectionClmd>")
                        sw.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1_efile.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        sw.WriteLine("<AmtUtilized>" & rs1_efile.Fields("num2").Value & "" & "</AmtUtilized>")
                        sw.WriteLine("<AmtUnutilized>" & rs1_efile.Fields("num3").Value & "" & "</AmtUnutilized>")
                        sw.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rs1_efile.MoveNext()
                    End While
                    sw.WriteLine("</UnutilizedCg>")
                End If

                rs1_efile.Close()
                ' The 54B rows share one UnutilizedCgConst element. Only the first of them in num1
                ' order is written, since there is no loop here.
                rs1_efile.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1_efile.RecordCount > 0 Then
                    rs1_efile.MoveFirst()
                    sw.WriteLine("<UnutilizedCgConst>")
                    sw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1_efile.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sw.WriteLine("<SectionClmd>" & rs1_efile.Fields("txt2").Value & "" & "</SectionClmd>")
                    sw.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1_efile.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sw.WriteLine("<AmtUtilized>" & rs1_efile.Fields("num2").Value & "" & "</AmtUtilized>")
                    sw.WriteLine("<AmtUnutilized>" & rs1_efile.Fields("num3").Value & "" & "</AmtUnutilized>")

                    sw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    sw.WriteLine("</UnutilizedCgConst>")
                End If

            Else

                sw.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' This Close serves both branches. On the Y path rs1_efile holds the 54B query, and on
            ' the N path it still holds the existence query opened above.
            rs1_efile.Close()
            ' AmtDeemedStcg is written only for a nonzero fig_3255. TotalAmtDeemedStcg below is
            ' written in every case and adds deem_S_15.
            If RowFieldVal(rs_efile, "fig_3255") <> 0 Then
                sw.WriteLine("<AmtDeemedStcg>" & RowFieldVal(rs_efile, "fig_3255") & "</AmtDeemedStcg>")
            End If


            ' The + is evaluated before &, so the element holds the numeric sum: fig_3255 of 0
            ' with deem_S_15 of 20000 writes 20000. This is the amount that deem_S_15 was taken
            ' out of in SaleOnOtherAssets.
            sw.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(rs_efile, "fig_3255") + deem_S_15 & "</TotalAmtDeemedStcg>")
            ' From 2018 on, an extra DTAA zero element comes before TotalAmtTaxUsDTAAStcg, which
            ' is written as 0 for every year from 2015.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                sw.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")

            End If
            sw.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")

            ' As in the pre-2015 branch, only a zero fig_3255 is handled. Years 2015 to 2017 then
            ' get an empty-total AmtDeemedCGSec54Dtls and 2018 on get nothing more. A nonzero
            ' value shows the message and ends the application.
            If RowFieldVal(rs_efile, "fig_3255") = 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    sw.WriteLine("<AmtDeemedCGSec54Dtls>")

                    sw.WriteLine("<ExemptionOrDednUs54>")

                    sw.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs_efile, "fig_3255") & "</ExemptionGrandTotal>")
                    sw.WriteLine("</ExemptionOrDednUs54>")
                    sw.WriteLine("</AmtDeemedCGSec54Dtls>")
                End If
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End

            End If

        End If
        setoffstcg = setoffstcg + RowFieldVal(rs_efile, "fig_3255")
        ' This is the pre-2016 placement of DeemedStcgOnAssets; from 2016 it is written inside
        ' SaleOnOtherAssets. Exactly one of the two writes happens for any year.
        If Val(Mid(GlYear, 1, 4)) < 2016 Then
            sw.WriteLine("<DeemedStcgOnAssets>" & RowFieldVal(rs_efile, "fig_643") & "</DeemedStcgOnAssets>")
        End If
        setoffstcg = setoffstcg + RowFieldVal(rs_efile, "fig_643")
        ' TotalSTCG is copied from the stored fig_3260, not recomputed from the figures written
        ' above. A change to any of those figures must be matched in that stored total.
        sw.WriteLine("<TotalSTCG>" & RowFieldVal(rs_efile, "fig_3260") & "</TotalSTCG>")
        rs_efile.Close()
        sw.WriteLine("</ShortTermCapGainFor23>")
        ' The long-term part follows the short-term one: land and building, slump sale, bonds, the
        ' proviso block, non-resident zeros, other assets, then deemed gains and the totals.
        sw.WriteLine("<LongTermCapGain23>")
        ' Same field layout as Cap2014_1 above, but the gain goes into totact and the exemption
        ' details use argument 2.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<SaleofLandBuild>")

            sw.WriteLine("<FullConsideration>" & Val(rs_efile.Fields("num1").Value & "") & "</FullConsideration>")
            sw.WriteLine("<PropertyValuation>" & Val(rs_efile.Fields("num2").Value & "") & "</PropertyValuation>")
            sw.WriteLine("<FullConsideration50C>" & Val(rs_efile.Fields("num3").Value & "") & "</FullConsideration50C>")
            sw.WriteLine("<DeductSec48>")

            sw.WriteLine("<AquisitCost>" & Val(rs_efile.Fields("num4").Value & "") & "</AquisitCost>")
            sw.WriteLine("<ImproveCost>" & Val(rs_efile.Fields("num5").Value & "") & "</ImproveCost>")
            sw.WriteLine("<ExpOnTrans>" & Val(rs_efile.Fields("num6").Value & "") & "</ExpOnTrans>")
            sw.WriteLine("<TotalDedn>" & Val(rs_efile.Fields("num7").Value & "") & "</TotalDedn>")
            sw.WriteLine("</DeductSec48>")
            sw.WriteLine("<BalanceCG>" & Val(rs_efile.Fields("num8").Value & "") & "</BalanceCG>")
            sw.WriteLine("<ExemptionOrDednUs54>")
            Call FillExDet(2, sw)
            sw.WriteLine("<ExemptionGrandTotal>" & Val(rs_efile.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>" & Val(rs_efile.Fields("num10").Value & "") & "</CapgainonAssets>")
            totact = totact + Val(rs_efile.Fields("num10").Value & "")
            sw.WriteLine("</SaleofLandBuild>")
        End If
        rs_efile.Close()
        ' Unlike the other blocks, the long-term slump sale is written in every case: from the
        ' first CG_2014_B row when one exists, and with zeros otherwise. Its gain is read from the
        ' date1 field through Val, so a stored text starting with digits gives that number.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<SlumpSaleInLtcg>")

            sw.WriteLine("<FullConsideration>" & Val(rs_efile.Fields("txt17").Value & "") & "</FullConsideration>")
            sw.WriteLine("<NetWorthOfDivision>" & Val(rs_efile.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
            sw.WriteLine("<SlumpBalance>" & Val(rs_efile.Fields("txt19").Value & "") & "</SlumpBalance>")
            sw.WriteLine("<ExemptionOrDednUs54>")

            sw.WriteLine("<ExemptionGrandTotal>" & Val(rs_efile.Fields("txt20").Value & "") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>" & Val(rs_efile.Fields("date1").Value & "") & "</CapgainonAssets>")
            sw.WriteLine("</SlumpSaleInLtcg>")
            totact = totact + Val(rs_efile.Fields("date1").Value & "")
        Else
            sw.WriteLine("<SlumpSaleInLtcg>")
            sw.WriteLine("<FullConsideration>0</FullConsideration>")
            sw.WriteLine("<NetWorthOfDivision>0</NetWorthOfDivision>")
            sw.WriteLine("<SlumpBalance>0</SlumpBalance>")
            sw.WriteLine("<ExemptionOrDednUs54>")

            sw.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
            sw.WriteLine("</SlumpSaleInLtcg>")
        End If
        rs_efile.Close()


        ' Bonds use num1 to num8: consideration, three deductions, total deduction, balance,
        ' exemption total and gain. The gain goes into totact.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<SaleofBondsDebntr>")

            sw.WriteLine("<FullConsideration>" & Val(rs_efile.Fields("num1").Value & "") & "</FullConsideration>")
            sw.WriteLine("<DeductSec48>")
            sw.WriteLine("<AquisitCost>" & Val(rs_efile.Fields("num2").Value & "") & "</AquisitCost>")
            sw.WriteLine("<ImproveCost>" & Val(rs_efile.Fields("num3").Value & "") & "</ImproveCost>")
            sw.WriteLine("<ExpOnTrans>" & Val(rs_efile.Fields("num4").Value & "") & "</ExpOnTrans>")

            sw.WriteLine("<TotalDedn>" & Val(rs_efile.Fields("num5").Value & "") & "</TotalDedn>")
            sw.WriteLine("</DeductSec48>")
            sw.WriteLine("<BalanceCG>" & Val(rs_efile.Fields("num6").Value & "") & "</BalanceCG>")
            sw.WriteLine("<ExemptionOrDednUs54>")
            Call FillExDet(3, sw)
            sw.WriteLine("<ExemptionGrandTotal>" & Val(rs_efile.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>" & Val(rs_efile.Fields("num8").Value & "") & "</CapgainonAssets>")
            totact = totact + Val(rs_efile.Fields("num8").Value & "")
            sw.WriteLine("</SaleofBondsDebntr>")
        End If
        rs_efile.Close()

        ' ret_cgain is opened again here, and Proviso112Applicable is written only when the client
        ' has a row. Its section code is fixed at 22, and its gain fig_3e is the only input to
        ' setofftcg.
        rs_efile.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<Proviso112Applicable>")
            sw.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            sw.WriteLine("<Proviso112Applicabledtls>")

            sw.WriteLine("<FullConsideration>" & Val(rs_efile.Fields("fig_3355").Value & "") & "</FullConsideration>")
            sw.WriteLine("<DeductSec48>")
            sw.WriteLine("<AquisitCost>" & Val(rs_efile.Fields("fig_bi").Value & "") & "</AquisitCost>")
            sw.WriteLine("<ImproveCost>" & Val(rs_efile.Fields("fig_bii").Value & "") & "</ImproveCost>")
            sw.WriteLine("<ExpOnTrans>" & Val(rs_efile.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
            sw.WriteLine("<TotalDedn>" & Val(rs_efile.Fields("fig_3360").Value & "") & "</TotalDedn>")
            sw.WriteLine("</DeductSec48>")
            sw.WriteLine("<BalanceCG>" & Val(rs_efile.Fields("fig_3365").Value & "") & "</BalanceCG>")
            sw.WriteLine("<ExemptionOrDednUs54>")
            Call FillExDet(4, sw)
            sw.WriteLine("<ExemptionGrandTotal>" & Val(rs_efile.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>" & Val(rs_efile.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            setofftcg = setofftcg + Val(rs_efile.Fields("fig_3e").Value & "")
            sw.WriteLine("</Proviso112Applicabledtls>")
            sw.WriteLine("</Proviso112Applicable>")
        End If
        rs_efile.Close()
        ' These are fixed zeros. Before 2015, two more security elements are added at the end.
        sw.WriteLine("<NRIProvisoSec48>")
        sw.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        sw.WriteLine("<ExemptionOrDednUs54>")

        sw.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
        sw.WriteLine("</ExemptionOrDednUs54>")
        sw.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            sw.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            sw.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        sw.WriteLine("</NRIProvisoSec48>")

        sw.WriteLine("<NRISaleofForeignAsset>")
        sw.WriteLine("<SaleonSpecAsset>0</SaleonSpecAsset>")
        sw.WriteLine("<DednSpecAssetus115>0</DednSpecAssetus115>")
        sw.WriteLine("<BalonSpeciAsset>0</BalonSpeciAsset>")
        sw.WriteLine("<SaleOtherSpecAsset>0</SaleOtherSpecAsset>")
        sw.WriteLine("<DednOtherSpecAssetus115>0</DednOtherSpecAssetus115>")
        sw.WriteLine("<BalOtherthanSpecAsset>0</BalOtherthanSpecAsset>")
        sw.WriteLine("</NRISaleofForeignAsset>")
        ' This recordset stays open until the schedule totals are written. The branch below and
        ' the TotalLTCG and TotScheduleCGFor23 lines read it even when RecordCount is 0, through
        ' RowFieldVal, which gives 0 without a ret_cgain row.
        rs_efile.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' SaleofAssetNA appears only with a ret_cgain row, so its fields are read directly with
        ' Val. From 2018 on it opens with the SHR_OTH txt3 and txt4 figures, in the same way as
        ' the short-term block.
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rs1_efile.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1_efile.RecordCount > 0 Then
                    sw.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs1_efile.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    sw.WriteLine("<FairMrktValueUnqshr>" & Val(rs1_efile.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    sw.WriteLine("<FullValueConsdSec50CA>" & Val(rs1_efile.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    sw.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs1_efile.Fields("txt4").Value & "") & "</FullValueConsdOthUnqshr>")

                Else
                    sw.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    sw.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    sw.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    sw.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If

                rs1_efile.Close()
            End If
            ' deem_L_15 is taken off the consideration, balance and gain, as on the short-term
            ' side. totact below takes fig_2e unreduced, and deem_L_15 itself appears in
            ' TotalAmtDeemedLtcg.
            sw.WriteLine("<FullConsideration>" & (Val(rs_efile.Fields("fig_657").Value & "") - deem_L_15) & "</FullConsideration>")
            sw.WriteLine("<DeductSec48>")
            sw.WriteLine("<AquisitCost>" & Val(rs_efile.Fields("fig_659").Value & "") & "</AquisitCost>")
            sw.WriteLine("<ImproveCost>" & Val(rs_efile.Fields("fig_660").Value & "") & "</ImproveCost>")
            sw.WriteLine("<ExpOnTrans>" & Val(rs_efile.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            sw.WriteLine("<TotalDedn>" & Val(rs_efile.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            sw.WriteLine("</DeductSec48>")
            sw.WriteLine("<BalanceCG>" & (Val(rs_efile.Fields("fig_666").Value & "") - deem_L_15) & "</BalanceCG>")
            sw.WriteLine("<ExemptionOrDednUs54>")
            Call FillExDet(5, sw)
            sw.WriteLine("<ExemptionGrandTotal>" & Val(rs_efile.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
            sw.WriteLine("<CapgainonAssets>" & (Val(rs_efile.Fields("fig_2e").Value & "") - deem_L_15) & "</CapgainonAssets>")
            totact = totact + Val(rs_efile.Fields("fig_2e").Value & "")
            sw.WriteLine("</SaleofAssetNA>")
        End If
        ' Before 2015 the long-term deemed part is only an exemption total from fig_3385. From
        ' 2015 it follows the same pattern of flag, details, 54B row and total as the short-term
        ' side, but a nonzero fig_3385 is written rather than stopping the application.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then

            sw.WriteLine("<ExemptionOrDednUs54>")
            sw.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs_efile, "fig_3385") & "</ExemptionGrandTotal>")
            sw.WriteLine("</ExemptionOrDednUs54>")
        Else

            ' This existence check sets UnutilizedLtcgFlag. The rows are then read again, split on
            ' txt2 as on the short-term side, so Null txt2 rows again fall into neither group.
            rs1_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1_efile.RecordCount > 0 Then
                rs1_efile.Close()
                sw.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                rs1_efile.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1_efile.RecordCount > 0 Then
                    rs1_efile.MoveFirst()
                    sw.WriteLine("<UnutilizedCg>")
                    While Not rs1_efile.EOF
                        sw.WriteLine("<UnutilizedCgPrvYrDtls>")
                        sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1_efile.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        sw.WriteLine("<SectionClmd>" & rs1_efile.Fields("txt2").Value & "" & "</SectionClmd>")
                        sw.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1_efile.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        sw.WriteLine("<AmtUtilized>" & rs1_efile.Fields("num2").Value & "" & "</AmtUtilized>")
                        sw.WriteLine("<AmtUnutilized>" & rs1_efile.Fields("num3").Value & "" & "</AmtUnutilized>")
                        sw.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rs1_efile.MoveNext()
                    End While
                    sw.WriteLine("</UnutilizedCg>")
                End If

                rs1_efile.Close()
                ' Only the first 54B row in num1 order is written, as on the short-term side.
                rs1_efile.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs1_efile.RecordCount > 0 Then
                    rs1_efile.MoveFirst()
                    sw.WriteLine("<UnutilizedCgConst>")
                    sw.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    sw.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs1_efile.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sw.WriteLine("<SectionClmd>" & rs1_efile.Fields("txt2").Value & "" & "</SectionClmd>")
                    sw.WriteLine("<YrInWhichAssetAcq>" & Mid(rs1_efile.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sw.WriteLine("<AmtUtilized>" & rs1_efile.Fields("num2").Value & "" & "</AmtUtilized>")
                    sw.WriteLine("<AmtUnutilized>" & rs1_efile.Fields("num3").Value & "" & "</AmtUnutilized>")

                    sw.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    sw.WriteLine("</UnutilizedCgConst>")
                End If

            Else

                sw.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            ' Closes the 54B query on the Y path, or the existence query on the N path.
            rs1_efile.Close()
            If RowFieldVal(rs_efile, "fig_3385") <> 0 Then
                sw.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(rs_efile, "fig_3385") & "</AmtDeemedLtcg>")
            End If


            ' Sum of fig_3385 and deem_L_15, computed before the concatenation. For example, 5000
            ' and 15000 write 20000.
            sw.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(rs_efile, "fig_3385") + deem_L_15 & "</TotalAmtDeemedLtcg>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                sw.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If
            sw.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If
        ' fig_3385 is added to totact for every year, including before 2015, when it was written
        ' as an exemption total.
        totact = totact + RowFieldVal(rs_efile, "fig_3385")

        ' TotalLTCG and TotScheduleCGFor23 are copied from stored ret_cgain figures, not summed
        ' from the elements above.
        sw.WriteLine("<TotalLTCG>" & RowFieldVal(rs_efile, "fig_3390") & "</TotalLTCG>")
        sw.WriteLine("</LongTermCapGain23>")
        sw.WriteLine("<TotScheduleCGFor23>" & RowFieldVal(rs_efile, "fig_3400") & "</TotScheduleCGFor23>")
        rs_efile.Close()

        ' Running sum of num1 over all Cap2014_4 rows, written out as TotDeductClaim.
        Dim deductedamt As Double = 0

        sw.WriteLine("<DeducClaimInfo>")
        ' Before 2018, each Cap2014_4 row becomes a generic DeducClaimDtls with its section code
        ' taken upper-cased from txt1. From 2018 the code picks one of five section-specific
        ' elements.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then

            rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_efile.RecordCount > 0 Then
                rs_efile.MoveFirst()
                While Not rs_efile.EOF
                    sw.WriteLine("<DeducClaimDtls>")
                    sw.WriteLine("<DeductedSecCode>" & UCase(rs_efile.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    sw.WriteLine("<AmtDeducted>" & Val(rs_efile.Fields("num1").Value & "") & "</AmtDeducted>")
                    sw.WriteLine("<CostofAsset>" & Val(rs_efile.Fields("num2").Value & "") & "</CostofAsset>")
                    ' Every date in this section is passed through the same helper as field text.
                    ' A Null field reaches it as an empty string.
                    sw.WriteLine("<DateofAcquist>" & JalriviaDate(rs_efile.Fields("txt2").Value & "") & "</DateofAcquist>")
                    sw.WriteLine("<AmtDeposited>" & Val(rs_efile.Fields("num3").Value & "") & "</AmtDeposited>")
                    sw.WriteLine("</DeducClaimDtls>")
                    deductedamt = deductedamt + Val(rs_efile.Fields("num1").Value & "")
                    rs_efile.MoveNext()
                End While

            End If
            rs_efile.Close()
        Else
            Dim secode As String = ""
            ' Ordering by txt1 groups rows of the same section together in the output. For
            ' example, all 54 rows come before 54B rows, since 54 sorts before 54B as text.
            rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_efile.RecordCount > 0 Then
                rs_efile.MoveFirst()
                While Not rs_efile.EOF
                    ' Upper-casing lets a stored 54ec match the 54EC case. A code outside the five
                    ' cases writes no element, but its num1 still counts toward TotDeductClaim.
                    Select Case UCase(rs_efile.Fields("TXT1").Value & "")
                        Case "54"
                            sw.WriteLine("<DeducClaimDtlsUs54>")

                            ' In every case txt4 is the transfer date, txt2 the purchase or
                            ' investment date, num2 the cost or amount invested, and num1 the
                            ' amount deducted. The 54EC and 54EE elements have no deposit field,
                            ' so num3 is not written for them.
                            sw.WriteLine("<DateofTransfer>" & JalriviaDate(rs_efile.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sw.WriteLine("<CostofNewResHouse>" & Val(rs_efile.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            sw.WriteLine("<DateofPurchase>" & JalriviaDate(rs_efile.Fields("txt2").Value & "") & "</DateofPurchase>")
                            sw.WriteLine("<AmtDeposited>" & Val(rs_efile.Fields("num3").Value & "") & "</AmtDeposited>")
                            sw.WriteLine("<AmtDeducted>" & Val(rs_efile.Fields("num1").Value & "") & "</AmtDeducted>")
                            sw.WriteLine("</DeducClaimDtlsUs54>")


                        Case "54B"
                            sw.WriteLine("<DeducClaimDtlsUs54B>")

                            sw.WriteLine("<DateofTransfer>" & JalriviaDate(rs_efile.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sw.WriteLine("<CostofNewAgriLand>" & Val(rs_efile.Fields("num2").Value & "") & "</CostofNewAgriLand>")
                            sw.WriteLine("<DateofPurchase>" & JalriviaDate(rs_efile.Fields("txt2").Value & "") & "</DateofPurchase>")
                            sw.WriteLine("<AmtDeposited>" & Val(rs_efile.Fields("num3").Value & "") & "</AmtDeposited>")
                            sw.WriteLine("<AmtDeducted>" & Val(rs_efile.Fields("num1").Value & "") & "</AmtDeducted>")
                            sw.WriteLine("</DeducClaimDtlsUs54B>")


                        Case "54EC"
                            sw.WriteLine("<DeducClaimDtlsUs54EC>")

                            sw.WriteLine("<DateofTransfer>" & JalriviaDate(rs_efile.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sw.WriteLine("<AmtInvested>" & Val(rs_efile.Fields("num2").Value & "") & "</AmtInvested>")
                            sw.WriteLine("<DateofInvestment>" & JalriviaDate(rs_efile.Fields("txt2").Value & "") & "</DateofInvestment>")
                            sw.WriteLine("<AmtDeducted>" & Val(rs_efile.Fields("num1").Value & "") & "</AmtDeducted>")
                            sw.WriteLine("</DeducClaimDtlsUs54EC>")


                        Case "54EE"
                            sw.WriteLine("<DeducClaimDtlsUs54EE>")

                            sw.WriteLine("<DateofTransfer>" & JalriviaDate(rs_efile.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sw.WriteLine("<AmtInvested>" & Val(rs_efile.Fields("num2").Value & "") & "</AmtInvested>")
                            sw.WriteLine("<DateofInvestment>" & JalriviaDate(rs_efile.Fields("txt2").Value & "") & "</DateofInvestment>")
                            sw.WriteLine("<AmtDeducted>" & Val(rs_efile.Fields("num1").Value & "") & "</AmtDeducted>")
                            sw.WriteLine("</DeducClaimDtlsUs54EE>")


                        Case "54F"
                            sw.WriteLine("<DeducClaimDtlsUs54F>")

                            sw.WriteLine("<DateofTransfer>" & JalriviaDate(rs_efile.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sw.WriteLine("<CostofNewResHouse>" & Val(rs_efile.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            sw.WriteLine("<DateofPurchase>" & JalriviaDate(rs_efile.Fields("txt2").Value & "") & "</DateofPurchase>")
                            sw.WriteLine("<AmtDeposited>" & Val(rs_efile.Fields("num3").Value & "") & "</AmtDeposited>")
                            sw.WriteLine("<AmtDeducted>" & Val(rs_efile.Fields("num1").Value & "") & "</AmtDeducted>")
                            sw.WriteLine("</DeducClaimDtlsUs54F>")

                    End Select
                    deductedamt = deductedamt + Val(rs_efile.Fields("num1").Value & "")
                    rs_efile.MoveNext()
                End While

            End If
            rs_efile.Close()

        End If
        sw.WriteLine("<TotDeductClaim>" & deductedamt & "</TotDeductClaim>")
        sw.WriteLine("</DeducClaimInfo>")

        ' The loss set-off part works on the five running totals. InLossSetOff shows each negative
        ' total as a positive loss. Each In bucket then shows its positive total less the losses
        ' set against it, and the last two blocks sum those set-offs and what remains.
        sw.WriteLine("<CurrYrLosses>")
        sw.WriteLine("<InLossSetOff>")
        sw.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")

        ' A negative total is turned into a positive loss, and a positive one gives 0. reverseltcg
        ' of -4000 writes 4000, while 4000 writes 0.
        sw.WriteLine("<StclSetoff15Per>" & IIf(reverseltcg < 0, reverseltcg * -1, 0) & "</StclSetoff15Per>")



        sw.WriteLine("<StclSetoff30Per>" & IIf(signreverse < 0, signreverse * -1, 0) & "</StclSetoff30Per>")

        sw.WriteLine("<StclSetoffAppRate>" & IIf(setoffstcg < 0, setoffstcg * -1, 0) & "</StclSetoffAppRate>")

        sw.WriteLine("<LtclSetOff10Per>" & IIf(setofftcg < 0, setofftcg * -1, 0) & "</LtclSetOff10Per>")
        sw.WriteLine("<LtclSetOff20Per>" & IIf(totact < 0, totact * -1, 0) & "</LtclSetOff20Per>")
        sw.WriteLine("</InLossSetOff>")
        ' These five sums collect, per loss type, the amounts set off in the buckets below, read
        ' from the BCap2014_1, _3, _4 and _5 rows. They feed TotLossSetOff and LossRemainSetOff.
        Dim exemptionofStcl15 As Double = 0
        Dim exemptionofstcl30 As Double = 0
        Dim exemptionofstcgatapp As Double = 0
        Dim exemptionofltcl10 As Double = 0
        Dim exemptionofltcl20 As Double = 0
        sw.WriteLine("<InStcg15Per>")
        sw.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' CurrYearIncome is the positive part of the bucket's total, so a loss shows here as 0.
        sw.WriteLine("<CurrYearIncome>" & IIf(reverseltcg > 0, reverseltcg, 0) & "</CurrYearIncome>")
        sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")

        ' BCap2014_1 num3 is the app-rate loss set against this bucket. It is written as stored,
        ' added to exemptionofstcgatapp through Val, and taken off the income to give the
        ' current-year gain.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<StclSetoffAppRate>" & rs_efile.Fields("num3").Value & "</StclSetoffAppRate>")
            exemptionofstcgatapp = exemptionofstcgatapp + Val(rs_efile.Fields("num3").Value & "")
            ' Subtraction binds tighter than &, so the gain is computed before it is joined into
            ' the text: reverseltcg 8000 and num3 3000 write 5000. CFIG1 gets the same number, and
            ' it is left unchanged when there is no BCap2014_1 row.
            sw.WriteLine("<CurrYrCapGain>" & IIf(reverseltcg > 0, reverseltcg, 0) - Val(rs_efile.Fields("num3").Value & "") & "</CurrYrCapGain>")
            CFIG1 = (IIf(reverseltcg > 0, reverseltcg, 0) - Val(rs_efile.Fields("num3").Value & ""))
        Else
            sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sw.WriteLine("<CurrYrCapGain>" & IIf(reverseltcg > 0, reverseltcg, 0) & "</CurrYrCapGain>")
        End If
        rs_efile.Close()

        sw.WriteLine("</InStcg15Per>")
        sw.WriteLine("<InStcg30Per>")
        sw.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        sw.WriteLine("<CurrYearIncome>" & IIf(signreverse > 0, signreverse, 0) & "</CurrYearIncome>")
        sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        sw.WriteLine("<CurrYrCapGain>" & IIf(signreverse > 0, signreverse, 0) & "</CurrYrCapGain>")
        ' CFIG2 is set on every run. CFIG1, CFIG3, CFIG4 and CFIG5 change only when their BCap row
        ' exists.
        CFIG2 = (IIf(signreverse > 0, signreverse, 0))
        sw.WriteLine("</InStcg30Per>")
        sw.WriteLine("<InStcgAppRate>")
        sw.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        sw.WriteLine("<CurrYearIncome>" & IIf(setoffstcg > 0, setoffstcg, 0) & "</CurrYearIncome>")

        ' BCap2014_3 num1 is the 15 percent loss set against app-rate gains. It goes into
        ' exemptionofStcl15 and comes off the current-year gain, which CFIG3 also receives.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<StclSetoff15Per>" & rs_efile.Fields("num1").Value & "</StclSetoff15Per>")
            exemptionofStcl15 = exemptionofStcl15 + Val(rs_efile.Fields("num1").Value & "")
            sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sw.WriteLine("<CurrYrCapGain>" & IIf(setoffstcg > 0, setoffstcg, 0) - Val(rs_efile.Fields("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = (IIf(setoffstcg > 0, setoffstcg, 0) - Val(rs_efile.Fields("num1").Value & ""))
        Else
            sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sw.WriteLine("<CurrYrCapGain>" & IIf(setoffstcg > 0, setoffstcg, 0) & "</CurrYrCapGain>")
        End If
        rs_efile.Close()
        sw.WriteLine("</InStcgAppRate>")

        sw.WriteLine("<InLtcg10Per>")
        sw.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        sw.WriteLine("<CurrYearIncome>" & IIf(setofftcg > 0, setofftcg, 0) & "</CurrYearIncome>")
        ' BCap2014_4 supplies four set-offs against the 10 percent bucket: num1, num2, num3 and
        ' num5, each added to its loss-type sum. num4 is not read here.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then
            sw.WriteLine("<StclSetoff15Per>" & rs_efile.Fields("num1").Value & "</StclSetoff15Per>")
            sw.WriteLine("<StclSetoff30Per>" & rs_efile.Fields("num2").Value & "</StclSetoff30Per>")

            sw.WriteLine("<StclSetoffAppRate>" & rs_efile.Fields("num3").Value & "</StclSetoffAppRate>")
            sw.WriteLine("<LtclSetOff20Per>" & rs_efile.Fields("num5").Value & "</LtclSetOff20Per>")
            exemptionofStcl15 = exemptionofStcl15 + Val(rs_efile.Fields("num1").Value & "")
            exemptionofstcl30 = exemptionofstcl30 + Val(rs_efile.Fields("num2").Value & "")
            exemptionofstcgatapp = exemptionofstcgatapp + Val(rs_efile.Fields("num3").Value & "")
            exemptionofltcl20 = exemptionofltcl20 + Val(rs_efile.Fields("num5").Value & "")

            ' The gain is the positive part of setofftcg less all four set-offs. For example,
            ' 10000 less 1000, 0, 2000 and 500 gives 6500, which is written and stored in CFIG4. A
            ' result below 0 is written as it is.
            sw.WriteLine("<CurrYrCapGain>" & IIf(setofftcg > 0, setofftcg, 0) - Val(rs_efile.Fields("num1").Value & "") - Val(rs_efile.Fields("num2").Value & "") - Val(rs_efile.Fields("num3").Value & "") - Val(rs_efile.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = (IIf(setofftcg > 0, setofftcg, 0) - Val(rs_efile.Fields("num1").Value & "") - Val(rs_efile.Fields("num2").Value & "") - Val(rs_efile.Fields("num3").Value & "") - Val(rs_efile.Fields("num5").Value & ""))
        Else
            sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sw.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            sw.WriteLine("<CurrYrCapGain>" & IIf(setofftcg > 0, setofftcg, 0) & "</CurrYrCapGain>")
        End If
        rs_efile.Close()

        sw.WriteLine("</InLtcg10Per>")
        sw.WriteLine("<InLtcg20Per>")
        sw.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        sw.WriteLine("<CurrYearIncome>" & IIf(totact > 0, totact, 0) & "</CurrYearIncome>")
        ' BCap2014_5 follows the layout of BCap2014_4 for the 20 percent bucket, with num4 as the
        ' 10 percent loss set off; num5 is not read.
        rs_efile.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_efile.RecordCount > 0 Then

            sw.WriteLine("<StclSetoff15Per>" & rs_efile.Fields("num1").Value & "</StclSetoff15Per>")
            sw.WriteLine("<StclSetoff30Per>" & rs_efile.Fields("num2").Value & "</StclSetoff30Per>")
            sw.WriteLine("<StclSetoffAppRate>" & rs_efile.Fields("num3").Value & "</StclSetoffAppRate>")
            sw.WriteLine("<LtclSetOff10Per>" & rs_efile.Fields("num4").Value & "</LtclSetOff10Per>")
            sw.WriteLine("<CurrYrCapGain>" & IIf(totact > 0, totact, 0) - Val(rs_efile.Fields("num1").Value & "") - Val(rs_efile.Fields("num2").Value & "") - Val(rs_efile.Fields("num3").Value & "") - Val(rs_efile.Fields("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = (IIf(totact > 0, totact, 0) - Val(rs_efile.Fields("num1").Value & "") - Val(rs_efile.Fields("num2").Value & "") - Val(rs_efile.Fields("num3").Value & "") - Val(rs_efile.Fields("num4").Value & ""))


            ' These sums are updated after the gain is written, while the other buckets update
            ' them first. The order makes no difference, since the sums are read only in the
            ' blocks below.
            exemptionofStcl15 = exemptionofStcl15 + Val(rs_efile.Fields("num1").Value & "")
            exemptionofstcl30 = exemptionofstcl30 + Val(rs_efile.Fields("num2").Value & "")
            exemptionofstcgatapp = exemptionofstcgatapp + Val(rs_efile.Fields("num3").Value & "")
            exemptionofltcl10 = exemptionofltcl10 + Val(rs_efile.Fields("num4").Value & "")
        Else

            sw.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sw.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sw.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sw.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            ' With no BCap2014_5 row, the full positive totact is written as the current-year
            ' gain, as in the other buckets; CFIG5 keeps its value.
            sw.WriteLine("<CurrYrCapGain>" & IIf(totact > 0, totact, 0) & "</CurrYrCapGain>")
        End If
        rs_efile.Close()
        sw.WriteLine("</InLtcg20Per>")

        ' Each column is the total set off for that loss type across all buckets. For example,
        ' exemptionofstcgatapp is BCap2014_1 num3 plus BCap2014_4 num3 plus BCap2014_5 num3.
        sw.WriteLine("<TotLossSetOff>")
        sw.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        sw.WriteLine("<StclSetoff15Per>" & exemptionofStcl15 & "</StclSetoff15Per>")
        sw.WriteLine("<StclSetoff30Per>" & exemptionofstcl30 & "</StclSetoff30Per>")
        sw.WriteLine("<StclSetoffAppRate>" & exemptionofstcgatapp & "</StclSetoffAppRate>")
        sw.WriteLine("<LtclSetOff10Per>" & exemptionofltcl10 & "</LtclSetOff10Per>")
        sw.WriteLine("<LtclSetOff20Per>" & exemptionofltcl20 & "</LtclSetOff20Per>")
        sw.WriteLine("</TotLossSetOff>")


        sw.WriteLine("<LossRemainSetOff>")

        sw.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        ' For a negative total, what remains is the loss less what was set off: setoffstcg of
        ' -5000 with 3000 set off leaves 2000. For a zero or positive total the column is 0,
        ' whatever the set-off sums hold.
        sw.WriteLine("<StclSetoff15Per>" & IIf(reverseltcg < 0, reverseltcg * -1 - exemptionofStcl15, 0) & "</StclSetoff15Per>")
        sw.WriteLine("<StclSetoff30Per>" & IIf(signreverse < 0, signreverse * -1 - exemptionofstcl30, 0) & "</StclSetoff30Per>")

        sw.WriteLine("<StclSetoffAppRate>" & IIf(setoffstcg < 0, setoffstcg * -1 - exemptionofstcgatapp, 0) & "</StclSetoffAppRate>")

        sw.WriteLine("<LtclSetOff10Per>" & IIf(setofftcg < 0, setofftcg * -1 - exemptionofltcl10, 0) & "</LtclSetOff10Per>")


        sw.WriteLine("<LtclSetOff20Per>" & IIf(totact < 0, totact * -1 - exemptionofltcl20, 0) & "</LtclSetOff20Per>")


        sw.WriteLine("</LossRemainSetOff>")
        sw.WriteLine("</CurrYrLosses>")
        ' The quarterly accrual figures come from the client's ret_cgain row. Like the reads
        ' above, they are 0 when there is no row.
        rs_efile.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Accrual is written by date range in five fixed groups. From 2017 on, each group starts
        ' with an Upto15Of6 element. For the three groups read from ret_cgain that first figure is
        ' raised to 0 when negative, so -300 writes 0, while the other ranges are written as
        ' stored.
        sw.WriteLine("<AccruOrRecOfCG>")
        sw.WriteLine("<ShortTermUnder15Per>")
        sw.WriteLine("<DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            sw.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs_efile, "Fig_s1_5") > 0, RowFieldVal(rs_efile, "Fig_s1_5"), 0) & "</Upto15Of6> ")
        End If
        ' A Null figure, or no row, is written as 0.
        sw.WriteLine("<Upto15Of9>" & RowFieldVal(rs_efile, "Fig_s1_1") & "</Upto15Of9> ")
        sw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs_efile, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        sw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs_efile, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        sw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs_efile, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        sw.WriteLine("</DateRange>")
        sw.WriteLine("</ShortTermUnder15Per>")
        ' The 30 percent group carries zeros in every case. The leading spaces before some tags
        ' fall outside element content.
        sw.WriteLine(" <ShortTermUnder30Per>")
        sw.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            sw.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        End If
        sw.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        sw.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        sw.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        sw.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        sw.WriteLine("</DateRange>")
        sw.WriteLine("</ShortTermUnder30Per>")
        sw.WriteLine(" <ShortTermUnderAppRate>")
        sw.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            sw.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs_efile, "Fig_s1_c") > 0, RowFieldVal(rs_efile, "Fig_s1_c"), 0) & "</Upto15Of6> ")
        End If

        ' The app-rate group reads Fig_s1 to Fig_s4, which are separate from the 15 percent
        ' Fig_s1_1 to Fig_s1_4 above. The long-term groups follow the same pattern with the Fig_l
        ' names.
        sw.WriteLine("<Upto15Of9>" & RowFieldVal(rs_efile, "Fig_s1") & "</Upto15Of9> ")
        sw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs_efile, "Fig_s2") & "</Up16Of9To15Of12> ")
        sw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs_efile, "Fig_s3") & "</Up16Of12To15Of3> ")
        sw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs_efile, "Fig_s4") & " </Up16Of3To31Of3> ")
        sw.WriteLine("</DateRange>")
        sw.WriteLine("</ShortTermUnderAppRate>")
        sw.WriteLine(" <LongTermUnder10Per>")
        sw.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            sw.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs_efile, "Fig_l1_5") > 0, RowFieldVal(rs_efile, "Fig_l1_5"), 0) & "</Upto15Of6> ")
        End If

        sw.WriteLine("<Upto15Of9>" & RowFieldVal(rs_efile, "Fig_l1_1") & "</Upto15Of9> ")
        sw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs_efile, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        sw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs_efile, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        sw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs_efile, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        sw.WriteLine("</DateRange>")
        sw.WriteLine("</LongTermUnder10Per>")
        sw.WriteLine(" <LongTermUnder20Per>")
        sw.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            sw.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs_efile, "Fig_l1_c") > 0, RowFieldVal(rs_efile, "Fig_l1_c"), 0) & "</Upto15Of6> ")
        End If
        sw.WriteLine("<Upto15Of9>" & RowFieldVal(rs_efile, "Fig_l1") & "</Upto15Of9> ")
        sw.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs_efile, "Fig_l2") & "</Up16Of9To15Of12> ")
        sw.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs_efile, "Fig_l3") & "</Up16Of12To15Of3> ")
        sw.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs_efile, "Fig_l4") & "</Up16Of3To31Of3> ")
        sw.WriteLine("</DateRange>")
        sw.WriteLine("</LongTermUnder20Per>")
        sw.WriteLine("</AccruOrRecOfCG>")
        sw.WriteLine("</ScheduleCGFor23>")
        ' Closes the last ret_cgain read before the writer is closed.
        rs_efile.Close()

        ' Closing the StreamWriter flushes its buffer and closes the FileStream beneath it, so the
        ' appended text reaches the file here.
        sw.Close()

    End Sub


End Class

' Builds the capital gains schedule of a return as XML text and appends it, one line at a time, to
' a side file whose name is ClientPath with "_Dup" added. Each section reads one client's rows
' from the efile table, chosen by a type code, or from the client's single ret_cgain row, and the
' first four characters of GlYear decide which elements a given year gets. While writing, gains
' are summed into rate buckets, and those buckets later drive the current-year loss set-off
' section. The accrual-by-period figures follow, and stored LTCG112A fragments close the output.
' Two recordsets are reused throughout, so every Open must be matched by a Close before the next
' Open on the same object.
Imports System.IO
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    Private Sub CapGain_2019()
        ' TPTI holds the gain of the first OLDCAP1 row, or 0. It is added on top of TotalLTCG,
        ' TotScheduleCGFor23 and the 10 percent LTCG income, but not into ltcg112A, so it never
        ' appears as a loss in the set-off section.
        Dim TPTI As Double = 0
        ' STcgLSO30 sums short-term gains at the applicable rate: Cap2014_1 num10 and ret_cgain
        ' fig_2f, fig_3255 and fig_643. Its sign decides whether it later appears as a loss to set
        ' off or as current-year income.
        Dim STcgLSO30 As Double = 0
        ' LtcgLSO20 sums long-term gains at 20 percent: Cap2014_2 num10, CG_2014_B date1,
        ' Cap2014_3 num8, and ret_cgain fig_2e and fig_3385. A negative total is reported as a
        ' loss and a positive one as income.
        Dim LtcgLSO20 As Double = 0
        ' CF_STCG15 collects the 15 percent short-term gain from the NCAP2 row and, near the end,
        ' the pass-through figure Pti_Stcg_15.
        Dim CF_STCG15 As Double = 0
        ' CF_STCG30 is never added to after this point, so every tag built from it comes out as 0
        ' and CFIG2 is set to 0.
        Dim CF_STCG30 As Double = 0
        ' ltcg112A collects the section 112A gain, which is ret_cgain fig_3e plus Pti_Ltcg_112A.
        ' It feeds the 10 percent long-term rows of the set-off section.
        Dim ltcg112A As Double = 0
        ' The client-side cursor, opened static with optimistic locking, makes RecordCount
        ' the real row count that every If below relies on.
        Dim rtit As New ADODB.Recordset
        rtit.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The five pass-through figures come from the first PTIINC row, num1 to num5, and stay 0
        ' when the client has no such row. The schedule subtracts them from the other-assets
        ' amounts and writes them separately in the PassThrInc tags.
        Dim Pti_Stcg_20 As Double = 0
        Dim Pti_Stcg_15 As Double = 0
        Dim Pti_Stcg_App As Double = 0
        Dim Pti_Ltcg_112A As Double = 0
        Dim Pti_Ltcg_20 As Double = 0

        ' Glcode is trimmed and each apostrophe is doubled before the code is placed inside the
        ' SQL quotes, so a code such as O'K becomes O''K and stays one literal. Every query in
        ' this method builds its filter the same way.
        rtit.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rtit.RecordCount > 0 Then
            rtit.MoveFirst()
            ' Appending an empty string turns a Null field into text, and Val then gives 0 for
            ' empty or non-numeric text, so a missing value becomes 0 instead of raising an error.
            ' Nearly every amount below is read with the same Val(field & "") pattern.
            Pti_Stcg_20 = Val(rtit("num1").Value & "")
            Pti_Stcg_15 = Val(rtit("num2").Value & "")
            Pti_Stcg_App = Val(rtit("num3").Value & "")
            Pti_Ltcg_112A = Val(rtit("num4").Value & "")
            Pti_Ltcg_20 = Val(rtit("num5").Value & "")
        End If
        ' rtit must be closed here because it is reopened later for detail queries, and opening a
        ' recordset that is already open fails.
        rtit.Close()
        Dim Rs As New ADODB.Recordset

        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' FileMode.Append creates the file when it is missing and otherwise writes at its end, so
        ' running this twice leaves two schedules in the same file. The writer and its stream are
        ' closed only by the Finally block or by the two message-and-exit branches below.
        Dim FS As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim Fin As StreamWriter = New StreamWriter(FS)
        ' Finally closes the writer whatever happens, which keeps what has been written so far. An
        ' exception still leaves Rs or rtit open and passes on to the caller.
        Try
        Dim Pre As String = ""
        Dim L_2015_DEEM As Double = 0
        Dim S_2015_DEEM As Double = 0
        ' The sums of num3 over the L_2015_DEEM and S_2015_DEEM rows are taken only for years from
        ' 2015 and stay 0 before that. The subtractions from the other-assets amounts further down
        ' therefore change nothing before 2015.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            Rs.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                ' A sum query always returns exactly one row, even when no efile rows match, so
                ' RecordCount is 1 here; with no matching rows the sum is Null and Val gives 0.
                ' For example, two S_2015_DEEM rows with num3 of 12000 and 8000 give S_2015_DEEM =
                ' 20000.
                Rs.MoveLast()
                L_2015_DEEM = Val(Rs("ttt").Value & "")
            End If
            Rs.Close()

            Rs.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                Rs.MoveLast()
                S_2015_DEEM = Val(Rs("ttt").Value & "")
            End If
            Rs.Close()
        End If

        ' ScheduleCGFor23 is the root of everything written up to its closing tag near the end.
        ' The short-term part opens here and runs until TotalSTCG.
        Fin.WriteLine("<ScheduleCGFor23>")
        Fin.WriteLine("<ShortTermCapGainFor23>")

        ' Only the current, first Cap2014_1 row is read, and the whole element is left out when
        ' the client has no such row. Fields num1 to num10 supply the land and building figures in
        ' the order the tags are written.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<SaleofLandBuild>")

            Fin.WriteLine("<SaleofLandBuildDtls>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("num1").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<PropertyValuation>" & Val(Rs("num2").Value & "") & "</PropertyValuation>")
            Fin.WriteLine("<FullConsideration50C>" & Val(Rs("num3").Value & "") & "</FullConsideration50C>")
            Fin.WriteLine("<AquisitCost>" & Val(Rs("num4").Value & "") & "</AquisitCost>")
            Fin.WriteLine("<ImproveCost>" & Val(Rs("num5").Value & "") & "</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>" & Val(Rs("num6").Value & "") & "</ExpOnTrans>")
            Fin.WriteLine("<TotalDedn>" & Val(Rs("num7").Value & "") & "</TotalDedn>")
            Fin.WriteLine("<Balance>" & Val(Rs("num8").Value & "") & "</Balance>")
            Fin.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet writes into the same writer, between the ExemptionOrDednUs54 tag and the
            ' grand total. Each section passes its own number: 1 here, and 6, 2, 3, 4 and 5 in the
            ' later sections.
            FillExDet(1, Fin)
            Fin.WriteLine("<ExemptionGrandTotal>" & Val(Rs("num9").Value & "") & "</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("num10").Value & "") & "</CapgainonAssets>")
            ' The land and building gain goes into the applicable-rate short-term bucket, so a
            ' loss here reduces that bucket.
            STcgLSO30 = STcgLSO30 + Val(Rs("num10").Value & "")
            ' rtit lists the buyers of the property, with new1 'S' picking the short-term sale
            ' rows. Every matching row becomes one TrnsfImmblPrprtyDtls element, and the wrapper
            ' is written only when there is at least one row.
            rtit.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B' and new1 = 'S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rtit.RecordCount > 0 Then
                Fin.WriteLine("<TrnsfImmblPrprty>")
                While Not rtit.EOF
                    Fin.WriteLine("<TrnsfImmblPrprtyDtls>")
                    ' SecurityElement.Escape replaces the XML special characters, so a name such
                    ' as A & B is written as A &amp; B. The address gets the same treatment, while
                    ' the other fields are written as stored.
                    Fin.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rtit("txt1").Value & "") & "</NameOfBuyer>")
                    ' PANofBuyer is optional: when txt2 is Null or empty the element is left out
                    ' rather than written empty.
                    If rtit("txt2").Value & "" <> "" Then
                        Fin.WriteLine("<PANofBuyer>" & rtit("txt2").Value & "</PANofBuyer>")
                    End If
                    Fin.WriteLine("<PercentageShare>" & rtit("txt3").Value & "</PercentageShare>")
                    ' Amount is written from the raw value without Val, so a Null num1 gives an
                    ' empty element.
                    Fin.WriteLine("<Amount>" & rtit("num1").Value & "</Amount>")
                    Fin.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rtit("txtmem").Value & "") & "</AddressOfProperty>")
                    Fin.WriteLine("<PinCode>" & rtit("txt4").Value & "</PinCode>")
                    Fin.WriteLine("</TrnsfImmblPrprtyDtls>")
                    rtit.MoveNext()
                End While
                Fin.WriteLine("</TrnsfImmblPrprty>")

            End If
            ' rtit is closed inside the If because it was opened there; when Cap2014_1 has no row,
            ' rtit was never opened and needs no Close.
            rtit.Close()
            Fin.WriteLine("</SaleofLandBuildDtls>")
            Fin.WriteLine("</SaleofLandBuild>")
        End If
        Rs.Close()


        ' The short-term slump sale element is always written: from ret_cgain figures when the
        ' client has a row, otherwise with three zeros.
        Rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<SlumpSaleInStcg>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("fig_s_s1").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<NetWorthOfDivision>" & Val(Rs("fig_s_s2").Value & "") & "</NetWorthOfDivision>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("fig_s_s5").Value & "") & "</CapgainonAssets>")
            Fin.WriteLine("</SlumpSaleInStcg>")
        Else
            Fin.WriteLine("<SlumpSaleInStcg>")
            Fin.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
            Fin.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
            Fin.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
            Fin.WriteLine("</SlumpSaleInStcg>")
        End If
        Rs.Close()

        ' This equity element spans two efile rows. NCAP1 supplies the consideration and costs; Rs
        ' is then closed and reopened on NCAP2 in the middle of the element for the totals and the
        ' gain. The Close after End If closes whichever of the two sets is open.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<EquityMFonSTT>")
            Fin.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            Fin.WriteLine("<EquityMFonSTTDtls>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("txt1").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<DeductSec48>")
            Fin.WriteLine("<AquisitCost>" & Val(Rs("txt2").Value & "") & "</AquisitCost>")
            Fin.WriteLine("<ImproveCost>" & Val(Rs("txt3").Value & "") & "</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>" & Val(Rs("num1").Value & "") & "</ExpOnTrans>")
            Rs.Close()
            Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            Fin.WriteLine("<TotalDedn>" & Val(Rs("txt1").Value & "") & "</TotalDedn>")
            Fin.WriteLine("</DeductSec48>")
            Fin.WriteLine("<BalanceCG>" & Val(Rs("txt2").Value & "") & "</BalanceCG>")
            Fin.WriteLine("<LossSec94of7Or94of8>" & Val(Rs("txt3").Value & "") & "</LossSec94of7Or94of8>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("num1").Value & "") & "</CapgainonAssets>")
            ' The 15 percent short-term bucket takes the NCAP2 gain. For example, a num1 of -4000
            ' makes CF_STCG15 equal to -4000, which later shows as 4000 of loss to be set off.
            CF_STCG15 = CF_STCG15 + Val(Rs("num1").Value & "")
            Fin.WriteLine("</EquityMFonSTTDtls>")
            Fin.WriteLine("</EquityMFonSTT>")
        End If
        Rs.Close()

        ' The non-resident elements are always written with zero amounts. Only the four
        ' unquoted-share tags depend on the year, and they appear from 2018 on.
        Fin.WriteLine("<NRITransacSec48Dtl>")
        Fin.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        Fin.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        Fin.WriteLine("</NRITransacSec48Dtl>")

        Fin.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Fin.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            Fin.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            Fin.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            Fin.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        Fin.WriteLine("<FullConsideration>0</FullConsideration>")
        Fin.WriteLine("<DeductSec48>")
        Fin.WriteLine("<AquisitCost>0</AquisitCost>")
        Fin.WriteLine("<ImproveCost>0</ImproveCost>")
        Fin.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        Fin.WriteLine("<TotalDedn>0</TotalDedn>")
        Fin.WriteLine("</DeductSec48>")
        Fin.WriteLine("<BalanceCG>0</BalanceCG>")
        Fin.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        Fin.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        Fin.WriteLine("</NRISecur115AD>")


        ' The fields below are read without a RecordCount check, through RowFieldVal, which gives 0
        ' when the client has no ret_cgain row.
        Rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' The other-assets element is written in every run, and its amounts come from the
        ' ret_cgain row opened just above.
        Fin.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' From 2018 the four unquoted-share tags come from the first SHR_OTH row. The first
            ' three all show txt1, and the last shows txt2 less Pti_Stcg_App, so a txt2 of 50000
            ' with 5000 of pass-through gives 45000. Without a row, all four tags are 0.
            rtit.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rtit.RecordCount > 0 Then
                Fin.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rtit("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                Fin.WriteLine("<FairMrktValueUnqshr>" & Val(rtit("txt1").Value & "") & "</FairMrktValueUnqshr>")
                Fin.WriteLine("<FullValueConsdSec50CA>" & Val(rtit("txt1").Value & "") & "</FullValueConsdSec50CA>")
                Fin.WriteLine("<FullValueConsdOthUnqshr>" & Val(rtit("txt2").Value & "") - Pti_Stcg_App & "</FullValueConsdOthUnqshr>")
            Else
                Fin.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                Fin.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                Fin.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                Fin.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            rtit.Close()
        End If

        ' Consideration, balance and gain of other assets are each reduced by the deemed
        ' short-term sum and by the applicable-rate pass-through figure. With fig_607 of 300000,
        ' S_2015_DEEM of 20000 and Pti_Stcg_App of 5000, the tag shows 275000.
        Fin.WriteLine("<FullConsideration>" & RowFieldVal(Rs, "fig_607") - S_2015_DEEM - Pti_Stcg_App & "</FullConsideration>")
        Fin.WriteLine("<DeductSec48>")
        Fin.WriteLine("<AquisitCost>" & RowFieldVal(Rs, "fig_609") & "</AquisitCost>")
        Fin.WriteLine("<ImproveCost>" & RowFieldVal(Rs, "fig_610") & "</ImproveCost>")
        Fin.WriteLine("<ExpOnTrans>" & RowFieldVal(Rs, "fig_611") & "</ExpOnTrans>")
        Fin.WriteLine("<TotalDedn>" & RowFieldVal(Rs, "fig_biv") & "</TotalDedn>")
        Fin.WriteLine("</DeductSec48>")
        Fin.WriteLine("<BalanceCG>" & RowFieldVal(Rs, "fig_616") - S_2015_DEEM - Pti_Stcg_App & "</BalanceCG>")
        Fin.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(Rs, "fig_947") & "</LossSec94of7Or94of8>")
        ' DeemedStcgOnAssets is written here, inside SaleOnOtherAssets, from 2016; for earlier
        ' years it is written after the deemed-gain block. Each year therefore gets the tag
        ' exactly once.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Fin.WriteLine("<DeemedStcgOnAssets>" & RowFieldVal(Rs, "fig_643") & "</DeemedStcgOnAssets>")
        End If
        Fin.WriteLine("<ExemptionOrDednUs54>")
        FillExDet(6, Fin)
        Fin.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(Rs, "fig_3250") & "</ExemptionGrandTotal>")
        Fin.WriteLine("</ExemptionOrDednUs54>")
        ' From 2018 the deemed gain fig_643 is added back into the reported gain. For example,
        ' fig_2f of 100000, S_2015_DEEM of 20000, Pti_Stcg_App of 5000 and fig_643 of 3000 give
        ' 78000; before 2018 the same figures give 75000.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            Fin.WriteLine("<CapgainonAssets>" & RowFieldVal(Rs, "fig_2f") - S_2015_DEEM - Pti_Stcg_App & "</CapgainonAssets>")
        Else
            Fin.WriteLine("<CapgainonAssets>" & RowFieldVal(Rs, "fig_2f") - S_2015_DEEM - Pti_Stcg_App + RowFieldVal(Rs, "fig_643") & "</CapgainonAssets>")
        End If
        Fin.WriteLine("</SaleOnOtherAssets>")
        ' The bucket takes fig_2f as stored, without the subtractions made in the written tags.
        STcgLSO30 = STcgLSO30 + RowFieldVal(Rs, "fig_2f")
        ' Before 2015 only a zero deemed-gain block is written. From 2015 the unutilized-gain
        ' details, the deemed totals and the pass-through tags are written, using the S_2015_DEEM
        ' rows and the PTIINC figures.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If (RowFieldVal(Rs, "fig_3255") = 0) Then
                Fin.WriteLine("<AmtDeemedCGSec54Dtls>")
                Fin.WriteLine("<ExemptionOrDednUs54>")
                Fin.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(Rs, "fig_3255") & "</ExemptionGrandTotal>")
                Fin.WriteLine("</ExemptionOrDednUs54>")
                Fin.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                ' A nonzero fig_3255 shows a message, and End stops the whole application at once.
                ' Fin is closed first, so the lines written so far are kept. The later
                ' message in the 2015-onward branch behaves the same way.
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                Fin.Close()
                End
            End If
        Else

            ' The first query only tests whether any S_2015_DEEM row exists, which sets the flag.
            ' It is then closed and replaced by the rows whose section is not 54B, and all of
            ' those are listed in num1 order.
            rtit.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rtit.RecordCount > 0 Then
                rtit.Close()
                rtit.Open("select * from efile where txt2<>'54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                Fin.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                If rtit.RecordCount > 0 Then
                rtit.MoveFirst()
                Fin.WriteLine("<UnutilizedCg>")
                While Not rtit.EOF
                    Fin.WriteLine("<UnutilizedCgPrvYrDtls>")
                    ' These values are written as stored, without Val or escaping, so a Null
                    ' amount gives an empty element.
                    Fin.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rtit("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Fin.WriteLine("<SectionClmd>" & rtit("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are kept, so a value such as 2016-17
                    ' is written as 2016.
                    Fin.WriteLine("<YrInWhichAssetAcq>" & Mid(rtit("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Fin.WriteLine("<AmtUtilized>" & rtit("num2").Value & "" & "</AmtUtilized>")
                    Fin.WriteLine("<AmtUnutilized>" & rtit("num3").Value & "" & "</AmtUnutilized>")
                    Fin.WriteLine("</UnutilizedCgPrvYrDtls>")

                    rtit.MoveNext()
                End While

                Fin.WriteLine("</UnutilizedCg>")
                End If

                rtit.Close()

                ' For section 54B only the first row in num1 order is written, because there is no
                ' loop here.
                rtit.Open("select * from efile where txt2='54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rtit.RecordCount > 0 Then
                    rtit.MoveFirst()
                    Fin.WriteLine("<UnutilizedCgConst>")
                    Fin.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    Fin.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rtit("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Fin.WriteLine("<SectionClmd>" & rtit("txt2").Value & "" & "</SectionClmd>")
                    Fin.WriteLine("<YrInWhichAssetAcq>" & Mid(rtit("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Fin.WriteLine("<AmtUtilized>" & rtit("num2").Value & "" & "</AmtUtilized>")
                    Fin.WriteLine("<AmtUnutilized>" & rtit("num3").Value & "" & "</AmtUnutilized>")
                    Fin.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    Fin.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                Fin.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' Both paths leave rtit open at this point: the 54B query after a Y flag, or the
            ' existence test after an N flag. This single Close therefore serves either path.
            rtit.Close()
            ' Comparing the test with False makes the condition true only when fig_3255 is
            ' nonzero. In that case the element is written, the remaining tags follow, and then
            ' the message-and-exit branch further down ends the run.
            If (RowFieldVal(Rs, "fig_3255") = 0) = False Then
                Fin.WriteLine("<AmtDeemedStcg>" & RowFieldVal(Rs, "fig_3255") & "</AmtDeemedStcg>")
            End If
            ' TotalAmtDeemedStcg adds the current deemed gain to the earlier-year sum; for
            ' example, 0 plus an S_2015_DEEM of 20000 gives 20000.
            Fin.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(Rs, "fig_3255") + S_2015_DEEM & "</TotalAmtDeemedStcg>")
            ' PassThrIncNatureSTCG is the sum of its 15 percent and applicable-rate parts, and the
            ' 30 percent part is fixed at 0. For example, 4000 and 5000 give 9000.
            Fin.WriteLine("<PassThrIncNatureSTCG>" & Pti_Stcg_15 + Pti_Stcg_App & "</PassThrIncNatureSTCG>")
            Fin.WriteLine("<PassThrIncNatureSTCG15Per>" & Pti_Stcg_15 & "</PassThrIncNatureSTCG15Per>")
            Fin.WriteLine("<PassThrIncNatureSTCG30Per>0</PassThrIncNatureSTCG30Per>")
            Fin.WriteLine("<PassThrIncNatureSTCGAppRate>" & Pti_Stcg_App & "</PassThrIncNatureSTCGAppRate>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Fin.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            Fin.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")
            ' When fig_3255 is 0, the zero Sec54 block is needed only before 2018. A nonzero value
            ' shows the message and ends the application, as in the pre-2015 branch.
            If (RowFieldVal(Rs, "fig_3255") = 0) Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    Fin.WriteLine("<AmtDeemedCGSec54Dtls>")
                    Fin.WriteLine("<ExemptionOrDednUs54>")
                    Fin.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(Rs, "fig_3255") & "</ExemptionGrandTotal>")
                    Fin.WriteLine("</ExemptionOrDednUs54>")
                    Fin.WriteLine("</AmtDeemedCGSec54Dtls>")
                End If
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                Fin.Close()
                End
            End If
        End If

        ' Any run that reaches this line has fig_3255 equal to 0, because both branches above end
        ' the application otherwise, so this addition leaves the bucket unchanged.
        STcgLSO30 = STcgLSO30 + RowFieldVal(Rs, "fig_3255")
        If Val(Mid(GlYear, 1, 4)) < 2016 Then
            Fin.WriteLine("<DeemedStcgOnAssets>" & RowFieldVal(Rs, "fig_643") & "</DeemedStcgOnAssets>")
        End If

        ' fig_643 enters the applicable-rate bucket in every year, whichever of the two places its
        ' tag was written in.
        STcgLSO30 = STcgLSO30 + RowFieldVal(Rs, "fig_643")

        ' TotalSTCG is the stored ret_cgain total and is not rebuilt from the amounts written
        ' above.
        Fin.WriteLine("<TotalSTCG>" & RowFieldVal(Rs, "fig_3260") & "</TotalSTCG>")
        Rs.Close()
        Fin.WriteLine("</ShortTermCapGainFor23>")
        Fin.WriteLine("<LongTermCapGain23>")

        ' The long-term land and building section mirrors the short-term one: it uses the first
        ' Cap2014_2 row, FillExDet number 2, and buyer rows with new1 'L'. Its gain goes into
        ' LtcgLSO20.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<SaleofLandBuild>")
            Fin.WriteLine("<SaleofLandBuildDtls>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("num1").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<PropertyValuation>" & Val(Rs("num2").Value & "") & "</PropertyValuation>")
            Fin.WriteLine("<FullConsideration50C>" & Val(Rs("num3").Value & "") & "</FullConsideration50C>")
            Fin.WriteLine("<AquisitCost>" & Val(Rs("num4").Value & "") & "</AquisitCost>")
            Fin.WriteLine("<ImproveCost>" & Val(Rs("num5").Value & "") & "</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>" & Val(Rs("num6").Value & "") & "</ExpOnTrans>")
            Fin.WriteLine("<TotalDedn>" & Val(Rs("num7").Value & "") & "</TotalDedn>")
            Fin.WriteLine("<Balance>" & Val(Rs("num8").Value & "") & "</Balance>")
            Fin.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(2, Fin)
            Fin.WriteLine("<ExemptionGrandTotal>" & Val(Rs("num9").Value & "") & "</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("num10").Value & "") & "</CapgainonAssets>")
            LtcgLSO20 = LtcgLSO20 + Val(Rs("num10").Value & "")
            rtit.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B' and new1 = 'L'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rtit.RecordCount > 0 Then
                Fin.WriteLine("<TrnsfImmblPrprty>")
                While Not rtit.EOF

                    Fin.WriteLine("<TrnsfImmblPrprtyDtls>")
                    Fin.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rtit("txt1").Value & "") & "</NameOfBuyer>")
                    If rtit("txt2").Value & "" <> "" Then
                        Fin.WriteLine("<PANofBuyer>" & rtit("txt2").Value & "</PANofBuyer>")
                    End If
                    Fin.WriteLine("<PercentageShare>" & rtit("txt3").Value & "</PercentageShare>")
                    Fin.WriteLine("<Amount>" & rtit("num1").Value & "</Amount>")
                    Fin.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rtit("txtmem").Value & "") & "</AddressOfProperty>")
                    Fin.WriteLine("<PinCode>" & rtit("txt4").Value & "</PinCode>")
                    Fin.WriteLine("</TrnsfImmblPrprtyDtls>")
                    rtit.MoveNext()
                End While
                Fin.WriteLine("</TrnsfImmblPrprty>")
            End If
            rtit.Close()
            Fin.WriteLine("</SaleofLandBuildDtls>")
            Fin.WriteLine("</SaleofLandBuild>")
        End If
        Rs.Close()

        ' CG_2014_B supplies the long-term slump sale from columns txt17 to txt20 and date1, all
        ' read as numbers through Val. date1 is the gain that is added to LtcgLSO20. Without a row
        ' the element is still written, with zeros.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<SlumpSaleInLtcg>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("txt17").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<NetWorthOfDivision>" & Val(Rs("txt18").Value & "") & "</NetWorthOfDivision>")
            Fin.WriteLine("<SlumpBalance>" & Val(Rs("txt19").Value & "") & "</SlumpBalance>")
            Fin.WriteLine("<ExemptionOrDednUs54>")
            Fin.WriteLine("<ExemptionGrandTotal>" & Val(Rs("txt20").Value & "") & "</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("date1").Value & "") & "</CapgainonAssets>")
            Fin.WriteLine("</SlumpSaleInLtcg>")
            LtcgLSO20 = LtcgLSO20 + Val(Rs("date1").Value & "")
        Else
            Fin.WriteLine("<SlumpSaleInLtcg>")
            Fin.WriteLine("<FullConsideration>0</FullConsideration>")
            Fin.WriteLine("<NetWorthOfDivision>0</NetWorthOfDivision>")
            Fin.WriteLine("<SlumpBalance>0</SlumpBalance>")
            Fin.WriteLine("<ExemptionOrDednUs54>")
            Fin.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
            Fin.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
            Fin.WriteLine("</SlumpSaleInLtcg>")
        End If
        Rs.Close()


        ' Bonds and debentures come from the first Cap2014_3 row, and num7 is the deduction.
        ' Before 2020 it is written as the grand total after FillExDet(3); from 2020 it is written
        ' as a single DeductionUs54F tag.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<SaleofBondsDebntr>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("num1").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<DeductSec48>")
            Fin.WriteLine("<AquisitCost>" & Val(Rs("num2").Value & "") & "</AquisitCost>")
            Fin.WriteLine("<ImproveCost>" & Val(Rs("num3").Value & "") & "</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>" & Val(Rs("num4").Value & "") & "</ExpOnTrans>")
            Fin.WriteLine("<TotalDedn>" & Val(Rs("num5").Value & "") & "</TotalDedn>")
            Fin.WriteLine("</DeductSec48>")
            Fin.WriteLine("<BalanceCG>" & Val(Rs("num6").Value & "") & "</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                Fin.WriteLine("<ExemptionOrDednUs54>")
                FillExDet(3, Fin)
                Fin.WriteLine("<ExemptionGrandTotal>" & Val(Rs("num7").Value & "") & "</ExemptionGrandTotal>")
                Fin.WriteLine("</ExemptionOrDednUs54>")
            Else
                Fin.WriteLine("<DeductionUs54F>" & Val(Rs("num7").Value & "") & "</DeductionUs54F>")
            End If
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("num8").Value & "") & "</CapgainonAssets>")
            LtcgLSO20 = LtcgLSO20 + Val(Rs("num8").Value & "")
            Fin.WriteLine("</SaleofBondsDebntr>")
        End If
        Rs.Close()


        ' OLDCAP1 fills one Proviso112Applicable element with section code 22. Improvement and
        ' transfer costs are fixed at 0, so the total deduction equals the acquisition cost and
        ' the balance is txt1 minus txt2; for example, 500000 - 300000 gives 200000.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<Proviso112Applicable>")
            Fin.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            Fin.WriteLine("<Proviso112Applicabledtls>")
            Fin.WriteLine("<FullConsideration>" & Val(Rs("txt1").Value & "") & "</FullConsideration>")
            Fin.WriteLine("<DeductSec48>")
            Fin.WriteLine("<AquisitCost>" & Val(Rs("txt2").Value & "") & "</AquisitCost>")
            Fin.WriteLine("<ImproveCost>0</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            Fin.WriteLine("<TotalDedn>" & Val(Rs("txt2").Value & "") & "</TotalDedn>")
            Fin.WriteLine("</DeductSec48>")
            Fin.WriteLine("<BalanceCG>" & Val(Rs("txt1").Value & "") - Val(Rs("txt2").Value & "") & "</BalanceCG>")
            Fin.WriteLine("<DeductionUs54F>" & Val(Rs("txt3").Value & "") & "</DeductionUs54F>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("txt4").Value & "") & "</CapgainonAssets>")
            Fin.WriteLine("</Proviso112Applicabledtls>")
            Fin.WriteLine("</Proviso112Applicable>")
            ' TPTI is assigned from this first row's gain, not added to, and it stays 0 when there
            ' is no OLDCAP1 row.
            TPTI = Val(Rs("txt4").Value & "")
        End If
        Rs.Close()


        '' with value 0 
        Fin.WriteLine("<Proviso112Applicable>")
        ' This zero-valued Proviso112Applicable element is written in every run, after any filled
        ' one. Its deduction takes the pre-2020 exemption form or the DeductionUs54F form from
        ' 2020, like the other sections.
        Fin.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
        Fin.WriteLine("<Proviso112Applicabledtls>")
        Fin.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
        Fin.WriteLine("<DeductSec48>")
        Fin.WriteLine("<AquisitCost>" & 0 & "</AquisitCost>")
        Fin.WriteLine("<ImproveCost>" & 0 & "</ImproveCost>")
        Fin.WriteLine("<ExpOnTrans>" & 0 & "</ExpOnTrans>")
        Fin.WriteLine("<TotalDedn>" & 0 & "</TotalDedn>")
        Fin.WriteLine("</DeductSec48>")
        Fin.WriteLine("<BalanceCG>" & 0 & "</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Fin.WriteLine("<ExemptionOrDednUs54>")
            Fin.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
        Else
            Fin.WriteLine("<DeductionUs54F>0</DeductionUs54F>")
        End If
        Fin.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
        Fin.WriteLine("</Proviso112Applicabledtls>")
        Fin.WriteLine("</Proviso112Applicable>")


        ' The section 112A element needs a ret_cgain row. From 2020 only the balance, the
        ' deduction and the gain are written; before 2020 the full deduction breakdown comes
        ' first.
        Rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<SaleOfEquityShareUs112A>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                Fin.WriteLine("<FullConsideration>" & Val(Rs("fig_3355").Value & "") & "</FullConsideration>")
                Fin.WriteLine("<DeductSec48Sec112A>")
                Fin.WriteLine("<CostOfAquisitionWoInd>" & Val(Rs("fig_bi").Value & "") & "</CostOfAquisitionWoInd>")

                ' With an N_2019_Sha row, txt1 is the acquisition cost, txt2 the fair market value
                ' and txt3 the consideration. Without such a row, all four tags repeat ret_cgain
                ' fig_bi.
                rtit.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'N_2019_Sha'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rtit.RecordCount > 0 Then
                    rtit.MoveFirst()
                    Fin.WriteLine("<AquisitCost>" & Val(rtit("txt1").Value & "") & "</AquisitCost>")
                    ' LTCAAcquiredBf takes the smaller of txt2 and txt3, so a fair value of 80000
                    ' against a consideration of 95000 gives 80000. When the two are equal, that
                    ' same value is written.
                    If Val(rtit("txt2").Value & "") < Val(rtit("txt3").Value & "") Then
                        Fin.WriteLine("<LTCAAcquiredBf>" & Val(rtit("txt2").Value & "") & "</LTCAAcquiredBf>")
                    Else
                        Fin.WriteLine("<LTCAAcquiredBf>" & Val(rtit("txt3").Value & "") & "</LTCAAcquiredBf>")
                    End If
                    Fin.WriteLine("<FairMarketValue>" & Val(rtit("txt2").Value & "") & "</FairMarketValue>")
                    Fin.WriteLine("<FullValueConsdrtn>" & Val(rtit("txt3").Value & "") & "</FullValueConsdrtn>")
                Else
                    Fin.WriteLine("<AquisitCost>" & Val(Rs("fig_bi").Value & "") & "</AquisitCost>")
                    Fin.WriteLine("<LTCAAcquiredBf>" & Val(Rs("fig_bi").Value & "") & "</LTCAAcquiredBf>")
                    Fin.WriteLine("<FairMarketValue>" & Val(Rs("fig_bi").Value & "") & "</FairMarketValue>")
                    Fin.WriteLine("<FullValueConsdrtn>" & Val(Rs("fig_bi").Value & "") & "</FullValueConsdrtn>")
                End If
                rtit.Close()
                Fin.WriteLine("<ImproveCost>" & Val(Rs("fig_bii").Value & "") & "</ImproveCost>")
                Fin.WriteLine("<ExpOnTrans>" & Val(Rs("fig_biii").Value & "") & "</ExpOnTrans>")
                Fin.WriteLine("<TotalDedn>" & Val(Rs("fig_3360").Value & "") & "</TotalDedn>")
                Fin.WriteLine("</DeductSec48Sec112A>")
            End If
            Fin.WriteLine("<BalanceCG>" & Val(Rs("fig_3365").Value & "") & "</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                Fin.WriteLine("<ExemptionOrDednUs54>")
                FillExDet(4, Fin)
                Fin.WriteLine("<ExemptionGrandTotal>" & Val(Rs("fig_3d").Value & "") & "</ExemptionGrandTotal>")

                Fin.WriteLine("</ExemptionOrDednUs54>")
            Else
                Fin.WriteLine("<DeductionUs54F>" & Val(Rs("fig_3d").Value & "") & "</DeductionUs54F>")
            End If
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("fig_3e").Value & "") & "</CapgainonAssets>")
            ' The 112A gain goes into ltcg112A, which later reaches the 10 percent long-term rows.
            ltcg112A = ltcg112A + Val(Rs("fig_3e").Value & "")

            Fin.WriteLine("</SaleOfEquityShareUs112A>")
        End If
        Rs.Close()



        ' The non-resident long-term elements carry only zeros, and the year decides their shape.
        ' The exemption block is used before 2020 and DeductionUs54F from 2020, the listed and
        ' unlisted security tags appear only before 2015, and the 112A deduction breakdown appears
        ' only before 2020.
        Fin.WriteLine("<NRIProvisoSec48>")
        Fin.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Fin.WriteLine("<ExemptionOrDednUs54>")
            Fin.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
        Else

            Fin.WriteLine("<DeductionUs54F>0</DeductionUs54F>")
        End If
        Fin.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            Fin.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            Fin.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        Fin.WriteLine("</NRIProvisoSec48>")

        Fin.WriteLine("<NRISaleOfEquityShareUs112A>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Fin.WriteLine("<FullConsideration>0</FullConsideration>")
            Fin.WriteLine("<DeductSec48Sec112A>")
            Fin.WriteLine("<CostOfAquisitionWoInd>0</CostOfAquisitionWoInd>")
            Fin.WriteLine("<AquisitCost>0</AquisitCost>")
            Fin.WriteLine("<LTCAAcquiredBf>0</LTCAAcquiredBf>")
            Fin.WriteLine("<FairMarketValue>0</FairMarketValue>")
            Fin.WriteLine("<FullValueConsdrtn>0</FullValueConsdrtn>")
            Fin.WriteLine("<ImproveCost>0</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            Fin.WriteLine("<TotalDedn>0</TotalDedn>")
            Fin.WriteLine("</DeductSec48Sec112A>")

        End If
        Fin.WriteLine("<BalanceCG>0</BalanceCG>")

        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            Fin.WriteLine("<ExemptionOrDednUs54>")
            Fin.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
        Else

            Fin.WriteLine("<DeductionUs54F>0</DeductionUs54F>")
        End If
        Fin.WriteLine("<CapgainonAssets>0</CapgainonAssets>")

        Fin.WriteLine("</NRISaleOfEquityShareUs112A>")


        ' Foreign asset figures for non-residents are always written as zeros.
        Fin.WriteLine("<NRISaleofForeignAsset>")
        Fin.WriteLine("<SaleonSpecAsset>0</SaleonSpecAsset>")
        Fin.WriteLine("<DednSpecAssetus115>0</DednSpecAssetus115>")
        Fin.WriteLine("<BalonSpeciAsset>0</BalonSpeciAsset>")
        Fin.WriteLine("<SaleOtherSpecAsset>0</SaleOtherSpecAsset>")
        Fin.WriteLine("<DednOtherSpecAssetus115>0</DednOtherSpecAssetus115>")
        Fin.WriteLine("<BalOtherthanSpecAsset>0</BalOtherthanSpecAsset>")
        Fin.WriteLine("</NRISaleofForeignAsset>")


        ' Rs stays open on this row past End If. The deemed-LTCG block, the bucket update,
        ' TotalLTCG and TotScheduleCGFor23 all read it (0 without a row), and it is closed only
        ' after those lines.
        Rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If Rs.RecordCount > 0 Then

            Fin.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' From 2018 the long-term other-assets element uses SHR_OTH txt3 for the first
                ' three unquoted-share tags and txt4 less Pti_Ltcg_20 for the last one.
                rtit.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rtit.RecordCount > 0 Then
                    Fin.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rtit("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    Fin.WriteLine("<FairMrktValueUnqshr>" & Val(rtit("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    Fin.WriteLine("<FullValueConsdSec50CA>" & Val(rtit("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    Fin.WriteLine("<FullValueConsdOthUnqshr>" & Val(rtit("txt4").Value & "") - Pti_Ltcg_20 & "</FullValueConsdOthUnqshr>")
                Else
                    Fin.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    Fin.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    Fin.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    Fin.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                rtit.Close()
            End If

            ' As in the short-term part, the deemed long-term sum and the 20 percent pass-through
            ' figure are taken off the consideration, the balance and the gain. A fig_657 of
            ' 900000 with L_2015_DEEM of 100000 and Pti_Ltcg_20 of 50000 shows 750000.
            Fin.WriteLine("<FullConsideration>" & Val(Rs("fig_657").Value & "") - L_2015_DEEM - Pti_Ltcg_20 & "</FullConsideration>")
            Fin.WriteLine("<DeductSec48>")
            Fin.WriteLine("<AquisitCost>" & Val(Rs("fig_659").Value & "") & "</AquisitCost>")
            Fin.WriteLine("<ImproveCost>" & Val(Rs("fig_660").Value & "") & "</ImproveCost>")
            Fin.WriteLine("<ExpOnTrans>" & Val(Rs("fig_661").Value & "") & "</ExpOnTrans>")
            Fin.WriteLine("<TotalDedn>" & Val(Rs("fig_2biv").Value & "") & "</TotalDedn>")
            Fin.WriteLine("</DeductSec48>")
            Fin.WriteLine("<BalanceCG>" & Val(Rs("fig_666").Value & "") - L_2015_DEEM - Pti_Ltcg_20 & "</BalanceCG>")
            Fin.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(5, Fin)
            Fin.WriteLine("<ExemptionGrandTotal>" & Val(Rs("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
            Fin.WriteLine("<CapgainonAssets>" & Val(Rs("fig_2e").Value & "") - L_2015_DEEM - Pti_Ltcg_20 & "</CapgainonAssets>")
            ' The bucket takes fig_2e as stored, without those subtractions.
            LtcgLSO20 = LtcgLSO20 + Val(Rs("fig_2e").Value & "")
            Fin.WriteLine("</SaleofAssetNA>")
        End If
        ' Before 2015 only an exemption total is written. From 2015 the flag, the non-54B rows,
        ' the first 54B row and the totals follow the same pattern as the short-term part, using
        ' the L_2015_DEEM rows.
        If (Val(Mid(GlYear, 1, 4))) < 2015 Then
            Fin.WriteLine("<ExemptionOrDednUs54>")
            Fin.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(Rs, "fig_3385") & "</ExemptionGrandTotal>")
            Fin.WriteLine("</ExemptionOrDednUs54>")
        Else
            rtit.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rtit.RecordCount > 0 Then
                rtit.Close()
                Fin.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                rtit.Open("select * from efile where txt2<>'54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rtit.RecordCount > 0 Then
                    rtit.MoveFirst()

                    Fin.WriteLine("<UnutilizedCg>")

                    While Not rtit.EOF
                        Fin.WriteLine("<UnutilizedCgPrvYrDtls>")
                        Fin.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rtit("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        Fin.WriteLine("<SectionClmd>" & rtit("txt2").Value & "" & "</SectionClmd>")
                        Fin.WriteLine("<YrInWhichAssetAcq>" & Mid(rtit("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        Fin.WriteLine("<AmtUtilized>" & rtit("num2").Value & "" & "</AmtUtilized>")
                        Fin.WriteLine("<AmtUnutilized>" & rtit("num3").Value & "" & "</AmtUnutilized>")
                        Fin.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rtit.MoveNext()
                    End While
                    Fin.WriteLine("</UnutilizedCg>")
                End If

                rtit.Close()
                rtit.Open("select * from efile where txt2='54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rtit.RecordCount > 0 Then
                    rtit.MoveFirst()
                    Fin.WriteLine("<UnutilizedCgConst>")
                    Fin.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    Fin.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rtit("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    Fin.WriteLine("<SectionClmd>" & rtit("txt2").Value & "" & "</SectionClmd>")
                    Fin.WriteLine("<YrInWhichAssetAcq>" & Mid(rtit("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    Fin.WriteLine("<AmtUtilized>" & rtit("num2").Value & "" & "</AmtUtilized>")
                    Fin.WriteLine("<AmtUnutilized>" & rtit("num3").Value & "" & "</AmtUnutilized>")
                    Fin.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    Fin.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                Fin.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            ' As in the short-term part, this single Close serves both the Y path and the N path.
            rtit.Close()
            ' The expression reads as (value = 0) = False, so AmtDeemedLtcg is written only for a
            ' nonzero fig_3385. Unlike the short-term part, a nonzero value here does not end the
            ' run.
            If RowFieldVal(Rs, "fig_3385") = 0 = False Then
                Fin.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(Rs, "fig_3385") & "</AmtDeemedLtcg>")
            End If
            ' The total deemed long-term gain is the current fig_3385 plus the earlier-year
            ' L_2015_DEEM sum; for example, 0 and 100000 give 100000.
            Fin.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(Rs, "fig_3385") + L_2015_DEEM & "</TotalAmtDeemedLtcg>")
            ' PassThrIncNatureLTCG sums its 112A part and its 20 percent part. The 112A tag is
            ' written only from 2020, and the 10 percent part is fixed at 0.
            Fin.WriteLine("<PassThrIncNatureLTCG>" & Pti_Ltcg_112A + Pti_Ltcg_20 & "</PassThrIncNatureLTCG>")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then
                Fin.WriteLine("<PassThrIncNatureLTCGUs112A>" & Pti_Ltcg_112A & "</PassThrIncNatureLTCGUs112A>")
            End If
            Fin.WriteLine("<PassThrIncNatureLTCG10Per>" & 0 & "</PassThrIncNatureLTCG10Per>")
            Fin.WriteLine("<PassThrIncNatureLTCG20Per>" & Pti_Ltcg_20 & "</PassThrIncNatureLTCG20Per>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                Fin.WriteLine("<TotalAmtNotTaxUsDTAALtcg>" & 0 & "</TotalAmtNotTaxUsDTAALtcg>")
            End If
            Fin.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If
        ' These bucket updates run in every year, after all schedule elements have been written.
        ' The pass-through amounts therefore affect only the set-off section and no tag above.
        ltcg112A = ltcg112A + Pti_Ltcg_112A
        CF_STCG15 = CF_STCG15 + Pti_Stcg_15
        LtcgLSO20 = LtcgLSO20 + RowFieldVal(Rs, "fig_3385")

        ' TotalLTCG and TotScheduleCGFor23 are the stored ret_cgain totals plus TPTI; for example,
        ' a fig_3390 of 200000 and a TPTI of 30000 give 230000.
        Fin.WriteLine("<TotalLTCG>" & RowFieldVal(Rs, "fig_3390") + TPTI & "</TotalLTCG>")


        Fin.WriteLine("</LongTermCapGain23>")
        Fin.WriteLine("<TotScheduleCGFor23>" & RowFieldVal(Rs, "fig_3400") + TPTI & "</TotScheduleCGFor23>")
        Rs.Close()
        ' DDcl sums num1 of every Cap2014_4 row, including rows whose section matches none of the
        ' cases below, and is written as TotDeductClaim.
        Dim DDcl As Double = 0
        Fin.WriteLine("<DeducClaimInfo>")
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            ' Before 2018 each row becomes a generic DeducClaimDtls element. The section code is
            ' txt1 in upper case, and the date goes through the class's date helper.
            Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                Rs.MoveFirst()
                While Not Rs.EOF
                    Fin.WriteLine("<DeducClaimDtls>")
                    Fin.WriteLine("<DeductedSecCode>" & UCase(Rs("txt1").Value & "") & "</DeductedSecCode>")
                    Fin.WriteLine("<AmtDeducted>" & Val(Rs("num1").Value & "") & "</AmtDeducted>")
                    Fin.WriteLine("<CostofAsset>" & Val(Rs("num2").Value & "") & "</CostofAsset>")
                    Fin.WriteLine("<DateofAcquist>" & JalriviaDate(Rs("txt2").Value & "") & "</DateofAcquist>")
                    Fin.WriteLine("<AmtDeposited>" & Val(Rs("num3").Value & "") & "</AmtDeposited>")
                    Fin.WriteLine("</DeducClaimDtls>")
                    DDcl = DDcl + Val(Rs("num1").Value & "")
                    Rs.MoveNext()

                End While
            End If
            Rs.Close()
        Else
            Dim Pre2019 As String = ""
            ' From 2018 the rows are sorted by txt1, so the claims of one section are written
            ' together, and the upper-cased section picks the element. For example, a row with
            ' txt1 of 54ec writes DeducClaimDtlsUs54EC. A section outside the five cases writes
            ' nothing but still adds to DDcl.
            Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                Rs.MoveFirst()
                While Not Rs.EOF

                    Select Case UCase(Rs("TXT1").Value & "")
                        Case "54"

                            Fin.WriteLine("<DeducClaimDtlsUs54>")
                            ' txt4 holds the transfer date and txt2 the purchase or investment
                            ' date. num2 is the cost of the new asset or the amount invested, num3
                            ' the amount deposited, and num1 the deduction.
                            Fin.WriteLine("<DateofTransfer>" & JalriviaDate(Rs("txt4").Value & "") & "</DateofTransfer>")
                            Fin.WriteLine("<CostofNewResHouse>" & Val(Rs("num2").Value & "") & "</CostofNewResHouse>")
                            Fin.WriteLine("<DateofPurchase>" & JalriviaDate(Rs("txt2").Value & "") & "</DateofPurchase>")
                            Fin.WriteLine("<AmtDeposited>" & Val(Rs("num3").Value & "") & "</AmtDeposited>")
                            Fin.WriteLine("<AmtDeducted>" & Val(Rs("num1").Value & "") & "</AmtDeducted>")

                            Fin.WriteLine("</DeducClaimDtlsUs54>")
                        Case "54B"

                            Fin.WriteLine("<DeducClaimDtlsUs54B>")
                            Fin.WriteLine("<DateofTransfer>" & JalriviaDate(Rs("txt4").Value & "") & "</DateofTransfer>")
                            Fin.WriteLine("<CostofNewAgriLand>" & Val(Rs("num2").Value & "") & "</CostofNewAgriLand>")
                            Fin.WriteLine("<DateofPurchase>" & JalriviaDate(Rs("txt2").Value & "") & "</DateofPurchase>")
                            Fin.WriteLine("<AmtDeposited>" & Val(Rs("num3").Value & "") & "</AmtDeposited>")
                            Fin.WriteLine("<AmtDeducted>" & Val(Rs("num1").Value & "") & "</AmtDeducted>")

                            Fin.WriteLine("</DeducClaimDtlsUs54B>")
                        Case "54EC"

                            Fin.WriteLine("<DeducClaimDtlsUs54EC>")
                            Fin.WriteLine("<DateofTransfer>" & JalriviaDate(Rs("txt4").Value & "") & "</DateofTransfer>")
                            ' The 54EC and 54EE elements have no deposit tag, so num3 is not used
                            ' for them.
                            Fin.WriteLine("<AmtInvested>" & Val(Rs("num2").Value & "") & "</AmtInvested>")
                            Fin.WriteLine("<DateofInvestment>" & JalriviaDate(Rs("txt2").Value & "") & "</DateofInvestment>")
                            Fin.WriteLine("<AmtDeducted>" & Val(Rs("num1").Value & "") & "</AmtDeducted>")

                            Fin.WriteLine("</DeducClaimDtlsUs54EC>")
                        Case "54EE"

                            Fin.WriteLine("<DeducClaimDtlsUs54EE>")
                            Fin.WriteLine("<DateofTransfer>" & JalriviaDate(Rs("txt4").Value & "") & "</DateofTransfer>")
                            Fin.WriteLine("<AmtInvested>" & Val(Rs("num2").Value & "") & "</AmtInvested>")
                            Fin.WriteLine("<DateofInvestment>" & JalriviaDate(Rs("txt2").Value & "") & "</DateofInvestment>")
                            Fin.WriteLine("<AmtDeducted>" & Val(Rs("num1").Value & "") & "</AmtDeducted>")

                            Fin.WriteLine("</DeducClaimDtlsUs54EE>")
                        Case "54F"

                            Fin.WriteLine("<DeducClaimDtlsUs54F>")
                            Fin.WriteLine("<DateofTransfer>" & JalriviaDate(Rs("txt4").Value & "") & "</DateofTransfer>")
                            Fin.WriteLine("<CostofNewResHouse>" & Val(Rs("num2").Value & "") & "</CostofNewResHouse>")
                            Fin.WriteLine("<DateofPurchase>" & JalriviaDate(Rs("txt2").Value & "") & "</DateofPurchase>")
                            Fin.WriteLine("<AmtDeposited>" & Val(Rs("num3").Value & "") & "</AmtDeposited>")
                            Fin.WriteLine("<AmtDeducted>" & Val(Rs("num1").Value & "") & "</AmtDeducted>")

                            Fin.WriteLine("</DeducClaimDtlsUs54F>")
                    End Select
                    DDcl = DDcl + Val(Rs("num1").Value & "")


                    Rs.MoveNext()

                End While

            End If
            Rs.Close()
        End If
        Fin.WriteLine("<TotDeductClaim>" & DDcl & "</TotDeductClaim>")
        Fin.WriteLine("</DeducClaimInfo>")
        ' The current-year loss section reads the buckets built above: a negative bucket is a
        ' loss, shown as a positive amount, and a positive bucket is income. For example, a
        ' CF_STCG15 of -5000 writes 5000 in StclSetoff15Per.
        Fin.WriteLine("<CurrYrLosses>")

        Fin.WriteLine("<InLossSetOff>")
        Fin.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        Fin.WriteLine("<StclSetoff15Per>" & IIf(CF_STCG15 < 0, CF_STCG15 * -1, 0) & "</StclSetoff15Per>")
        Fin.WriteLine("<StclSetoff30Per>" & IIf(CF_STCG30 < 0, CF_STCG30 * -1, 0) & "</StclSetoff30Per>")
        Fin.WriteLine("<StclSetoffAppRate>" & IIf(STcgLSO30 < 0, STcgLSO30 * -1, 0) & "</StclSetoffAppRate>")
        Fin.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        Fin.WriteLine("<LtclSetOff10Per>" & IIf(ltcg112A < 0, ltcg112A * -1, 0) & "</LtclSetOff10Per>")
        Fin.WriteLine("<LtclSetOff20Per>" & IIf(LtcgLSO20 < 0, LtcgLSO20 * -1, 0) & "</LtclSetOff20Per>")
        Fin.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        Fin.WriteLine("</InLossSetOff>")

        ' These totals count the losses used against each income row below, and they feed
        ' TotLossSetOff and LossRemainSetOff.
        Dim uti15 As Double = 0
        Dim uti30 As Double = 0
        Dim util_App As Double = 0
        Dim utill20 As Double = 0
        Dim utill30 As Double = 0

        Fin.WriteLine("<InStcg15Per>")
        Fin.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' Only a positive bucket counts as current-year income; a loss gives 0 here.
        Fin.WriteLine("<CurrYearIncome>" & IIf(CF_STCG15 > 0, CF_STCG15, 0) & "</CurrYearIncome>")
        Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        ' BCap2014_1 num3 is the applicable-rate loss set off against the 15 percent gain. The tag
        ' shows the stored value while Val gives the number used in the sums, so a Null num3
        ' writes an empty tag but counts as 0. With income of 40000 and num3 of 10000, the gain
        ' left is 30000.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<StclSetoffAppRate>" & Rs("num3").Value & "</StclSetoffAppRate>")
            util_App = util_App + Val(Rs("num3").Value & "")
            Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")

            Fin.WriteLine("<CurrYrCapGain>" & IIf(CF_STCG15 > 0, CF_STCG15, 0) - Val(Rs("num3").Value & "") & "</CurrYrCapGain>")
            ' When CF_STCG15 is not positive, the income part is 0 and the result is simply the
            ' negative of num3.
            CFIG1 = IIf(CF_STCG15 > 0, CF_STCG15, 0) - Val(Rs("num3").Value & "")
        Else
            Fin.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            Fin.WriteLine("<CurrYrCapGain>" & IIf(CF_STCG15 > 0, CF_STCG15, 0) & "</CurrYrCapGain>")
        End If
        Rs.Close()
        Fin.WriteLine("</InStcg15Per>")

        Fin.WriteLine("<InStcg30Per>")
        Fin.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        Fin.WriteLine("<CurrYearIncome>" & IIf(CF_STCG30 > 0, CF_STCG30, 0) & "</CurrYearIncome>")
        Fin.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        Fin.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        Fin.WriteLine("<CurrYrCapGain>" & IIf(CF_STCG30 > 0, CF_STCG30, 0) & "</CurrYrCapGain>")
        CFIG2 = IIf(CF_STCG30 > 0, CF_STCG30, 0)
        Fin.WriteLine("</InStcg30Per>")

        Fin.WriteLine("<InStcgAppRate>")
        Fin.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        Fin.WriteLine("<CurrYearIncome>" & IIf(STcgLSO30 > 0, STcgLSO30, 0) & "</CurrYearIncome>")

        ' BCap2014_3 num1 is the 15 percent loss set off against the applicable-rate gain. It
        ' reduces that gain and is added to uti15.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<StclSetoff15Per>" & Rs("num1").Value & "</StclSetoff15Per>")
            uti15 = uti15 + Val(Rs("num1").Value & "")
            Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            Fin.WriteLine("<CurrYrCapGain>" & IIf(STcgLSO30 > 0, STcgLSO30, 0) - Val(Rs("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = IIf(STcgLSO30 > 0, STcgLSO30, 0) - Val(Rs("num1").Value & "")
        Else
            Fin.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            Fin.WriteLine("<CurrYrCapGain>" & IIf(STcgLSO30 > 0, STcgLSO30, 0) & "</CurrYrCapGain>")
        End If
        Rs.Close()
        Fin.WriteLine("</InStcgAppRate>")

        Fin.WriteLine("<InStcgDTAARate>")
        Fin.WriteLine("<TypeOfCapGain>STCG_PER_DTAA_RATE</TypeOfCapGain>")

        Fin.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        Fin.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        Fin.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")

        Fin.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        Fin.WriteLine("</InStcgDTAARate>")

        Fin.WriteLine("<InLtcg10Per>")
        Fin.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        ' The 10 percent long-term income is the positive part of ltcg112A plus TPTI, so TPTI
        ' counts even when ltcg112A is a loss; for example, -2000 and 7000 give 7000.
        Fin.WriteLine("<CurrYearIncome>" & IIf(ltcg112A > 0, ltcg112A, 0) + TPTI & "</CurrYearIncome>")


        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' BCap2014_4 supplies four set-offs against this income: num1, num2, num3 and num5. Each
        ' one is added to its total, and num5 goes into utill30, which is later written as
        ' LtclSetOff20Per.
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<StclSetoff15Per>" & Rs("num1").Value & "</StclSetoff15Per>")
            Fin.WriteLine("<StclSetoff30Per>" & Rs("num2").Value & "</StclSetoff30Per>")
            Fin.WriteLine("<StclSetoffAppRate>" & Rs("num3").Value & "</StclSetoffAppRate>")
            Fin.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            Fin.WriteLine("<LtclSetOff20Per>" & Rs("num5").Value & "</LtclSetOff20Per>")
            Fin.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
            uti15 = uti15 + Val(Rs("num1").Value & "")
            uti30 = uti30 + Val(Rs("num2").Value & "")
            util_App = util_App + Val(Rs("num3").Value & "")
            utill30 = utill30 + Val(Rs("num5").Value & "")

            ' The written gain subtracts all four set-offs from an income that includes TPTI,
            ' while CFIG4 leaves TPTI out. With ltcg112A of 50000, TPTI of 10000 and set-offs of
            ' 5000 and 3000, the tag shows 52000 and CFIG4 gets 42000.
            Fin.WriteLine("<CurrYrCapGain>" & IIf(ltcg112A > 0, ltcg112A, 0) + TPTI - Val(Rs("num1").Value & "") - Val(Rs("num2").Value & "") - Val(Rs("num3").Value & "") - Val(Rs("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(ltcg112A > 0, ltcg112A, 0) - Val(Rs("num1").Value & "") - Val(Rs("num2").Value & "") - Val(Rs("num3").Value & "") - Val(Rs("num5").Value & "")

        Else
            Fin.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Fin.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Fin.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            Fin.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            Fin.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")

            Fin.WriteLine("<CurrYrCapGain>" & IIf(ltcg112A > 0, ltcg112A, 0) + TPTI & "</CurrYrCapGain>")

        End If
        Rs.Close()
        Fin.WriteLine("</InLtcg10Per>")



        Fin.WriteLine("<InLtcg20Per>")
        Fin.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        Fin.WriteLine("<CurrYearIncome>" & IIf(LtcgLSO20 > 0, LtcgLSO20, 0) & "</CurrYearIncome>")

        ' BCap2014_5 supplies four set-offs against the 20 percent income, num1 to num4. num4, the
        ' 10 percent long-term loss, goes into utill20.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Fin.WriteLine("<StclSetoff15Per>" & Val(Rs("num1").Value & "") & "</StclSetoff15Per>")
            Fin.WriteLine("<StclSetoff30Per>" & Rs("num2").Value & "</StclSetoff30Per>")
            Fin.WriteLine("<StclSetoffAppRate>" & Rs("num3").Value & "</StclSetoffAppRate>")
            Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            Fin.WriteLine("<LtclSetOff10Per>" & Rs("num4").Value & "</LtclSetOff10Per>")
            Fin.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            Fin.WriteLine("<CurrYrCapGain>" & IIf(LtcgLSO20 > 0, LtcgLSO20, 0) - Val(Rs("num1").Value & "") - Val(Rs("num2").Value & "") - Val(Rs("num3").Value & "") - Val(Rs("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(LtcgLSO20 > 0, LtcgLSO20, 0) - Val(Rs("num1").Value & "") - Val(Rs("num2").Value & "") - Val(Rs("num3").Value & "") - Val(Rs("num4").Value & "")
            ' A negative num1 is left out of uti15 but is still subtracted in the written gain.
            uti15 = uti15 + IIf(Val(Rs("num1").Value & "") < 0, 0, Val(Rs("num1").Value & ""))
            uti30 = uti30 + Val(Rs("num2").Value & "")
            util_App = util_App + Val(Rs("num3").Value & "")
            utill20 = utill20 + Val(Rs("num4").Value & "")
        Else
            Fin.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            Fin.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            Fin.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            Fin.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            Fin.WriteLine("<CurrYrCapGain>" & IIf(LtcgLSO20 > 0, LtcgLSO20, 0) & "</CurrYrCapGain>")

        End If
        Rs.Close()
        Fin.WriteLine("</InLtcg20Per>")

        Fin.WriteLine("<InLtcgDTAARate>")
        Fin.WriteLine("<TypeOfCapGain>LTCG_PER_DTAA_RATE</TypeOfCapGain>")
        Fin.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        Fin.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        Fin.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        Fin.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        Fin.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        Fin.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
        Fin.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
        Fin.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")

        Fin.WriteLine("</InLtcgDTAARate>")
        ' TotLossSetOff reports the totals used across all rows; utill20 is written as
        ' LtclSetOff10Per and utill30 as LtclSetOff20Per.
        Fin.WriteLine("<TotLossSetOff>")
        Fin.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        Fin.WriteLine("<StclSetoff15Per>" & uti15 & "</StclSetoff15Per>")
        Fin.WriteLine("<StclSetoff30Per>" & uti30 & "</StclSetoff30Per>")
        Fin.WriteLine("<StclSetoffAppRate>" & util_App & "</StclSetoffAppRate>")
        Fin.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        Fin.WriteLine("<LtclSetOff10Per>" & utill20 & "</LtclSetOff10Per>")
        Fin.WriteLine("<LtclSetOff20Per>" & utill30 & "</LtclSetOff20Per>")
        Fin.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        Fin.WriteLine("</TotLossSetOff>")

        Fin.WriteLine("<LossRemainSetOff>")
        Fin.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        ' The loss left is the loss shown in InLossSetOff less what was used, so an STcgLSO30 of
        ' -50000 with util_App of 12000 leaves 38000. A bucket that is not negative gives 0, even
        ' if some amount was recorded as used.
        Fin.WriteLine("<StclSetoff15Per>" & IIf(CF_STCG15 < 0, CF_STCG15 * -1 - uti15, 0) & "</StclSetoff15Per>")
        Fin.WriteLine("<StclSetoff30Per>" & IIf(CF_STCG30 < 0, CF_STCG30 * -1 - uti30, 0) & "</StclSetoff30Per>")
        Fin.WriteLine("<StclSetoffAppRate>" & IIf(STcgLSO30 < 0, STcgLSO30 * -1 - util_App, 0) & "</StclSetoffAppRate>")
        Fin.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        Fin.WriteLine("<LtclSetOff10Per>" & IIf(ltcg112A < 0, ltcg112A * -1 - utill20, 0) & "</LtclSetOff10Per>")
        Fin.WriteLine("<LtclSetOff20Per>" & IIf(LtcgLSO20 < 0, LtcgLSO20 * -1 - utill30, 0) & "</LtclSetOff20Per>")
        Fin.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")

        Fin.WriteLine("</LossRemainSetOff>")

        Fin.WriteLine("</CurrYrLosses>")
        ' The quarter-wise accrual figures come from the same ret_cgain row. From 2017 an extra
        ' first period, Upto15Of6, is written, and only a positive value is kept there, otherwise
        ' 0. The other periods are written as stored, 0 for a Null field or when there is no row.
        Rs.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Fin.WriteLine("<AccruOrRecOfCG>")
        Fin.WriteLine("<ShortTermUnder15Per>")
        Fin.WriteLine("<DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            ' IIf evaluates both of its arguments, so RowFieldVal is called twice here; a zero or
            ' negative Fig_s1_5, such as -3000, writes 0.
            Fin.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs, "Fig_s1_5") > 0, RowFieldVal(Rs, "Fig_s1_5"), 0) & "</Upto15Of6> ")
        End If
        Fin.WriteLine("<Upto15Of9>" & RowFieldVal(Rs, "Fig_s1_1") & "</Upto15Of9> ")
        Fin.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</ShortTermUnder15Per>")
        ' The 30 percent short-term row and both DTAA rows are written as zeros. The DTAA rows
        ' include Upto15Of6 in every year, while the other rows add it only from 2017.
        Fin.WriteLine(" <ShortTermUnder30Per>")
        Fin.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fin.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        End If
        Fin.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        Fin.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</ShortTermUnder30Per>")
        Fin.WriteLine(" <ShortTermUnderAppRate>")
        Fin.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fin.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs, "Fig_s1_c") > 0, RowFieldVal(Rs, "Fig_s1_c"), 0) & "</Upto15Of6> ")
        End If
        Fin.WriteLine("<Upto15Of9>" & RowFieldVal(Rs, "Fig_s1") & "</Upto15Of9> ")
        Fin.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs, "Fig_s2") & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs, "Fig_s3") & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs, "Fig_s4") & " </Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</ShortTermUnderAppRate>")

        Fin.WriteLine("<ShortTermUnderDTAARate>")
        Fin.WriteLine(" <DateRange>")
        Fin.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        Fin.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        Fin.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</ShortTermUnderDTAARate>")

        Fin.WriteLine(" <LongTermUnder10Per>")
        Fin.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fin.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs, "Fig_l1_5") > 0, RowFieldVal(Rs, "Fig_l1_5"), 0) & "</Upto15Of6> ")
        End If
        Fin.WriteLine("<Upto15Of9>" & RowFieldVal(Rs, "Fig_l1_1") & "</Upto15Of9> ")
        Fin.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</LongTermUnder10Per>")
        Fin.WriteLine(" <LongTermUnder20Per>")
        Fin.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fin.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(Rs, "Fig_l1_c") > 0, RowFieldVal(Rs, "Fig_l1_c"), 0) & "</Upto15Of6> ")
        End If
        Fin.WriteLine("<Upto15Of9>" & RowFieldVal(Rs, "Fig_l1") & "</Upto15Of9> ")
        Fin.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(Rs, "Fig_l2") & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(Rs, "Fig_l3") & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(Rs, "Fig_l4") & "</Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</LongTermUnder20Per>")

        Fin.WriteLine("<LongTermUnderDTAARate>")
        Fin.WriteLine(" <DateRange>")
        Fin.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        Fin.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        Fin.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        Fin.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        Fin.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        Fin.WriteLine("</DateRange>")
        Fin.WriteLine("</LongTermUnderDTAARate>")

        Fin.WriteLine("</AccruOrRecOfCG>")

        ' The schedule's root element is closed before the LTCG112A lines, so those lines come
        ' after ScheduleCGFor23 in the output.
        Fin.WriteLine("</ScheduleCGFor23>")
        ' The check avoids closing a set that is already closed.
        If Rs.State = ADODB.ObjectStateEnum.adStateOpen Then Rs.Close()

        ' The val(num1) in the query orders the rows by the number in num1, so 9 comes before 10
        ' where a text sort would put 10 first. Each row's txtmem is written as one trimmed line,
        ' without escaping.
        Rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and type='LTCG112A' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            While Not Rs.EOF
                Fin.WriteLine(Trim(Rs("txtmem").Value & ""))
                Rs.MoveNext()
            End While
        End If
        Rs.Close()
        Finally
        ' Closing the writer flushes its buffer and also closes the underlying FileStream.
        Fin.Close()
        End Try
    End Sub
End Class

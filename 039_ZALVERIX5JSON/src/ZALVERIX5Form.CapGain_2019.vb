' Builds the capital-gains schedule of a return as XML text and appends it line by line to the
' file at ClientPath with "_Dup" added. CapGain_2019 reads rows keyed by the current Glcode from
' the efile and ret_cgain tables over the shared connection con. It writes, in a fixed order, the
' short-term sections, long-term sections, deduction claims, current-year loss set-off and accrual
' date ranges, then appends stored LTCG112A text. The tag set changes with the first four
' characters of GlYear. Running totals gathered in the gain sections feed the later loss blocks,
' and five form-level CFIG values are left set for other code.
Imports System.IO

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the form-level Glcode, GlYear, con and ClientPath and assigns CFIG1 to CFIG5, so those
    ''' inputs must be set before the call. Two ADODB recordsets are reused throughout: rs_CAPGAIN
    ''' for the main row of a section and rs_ for lookups nested inside it. An ADODB recordset
    ''' cannot be opened while already open, which is why many Close calls sit after both branches
    ''' of an If. The local accumulators must be fully summed before the CurrYrLosses section reads
    ''' them.
    ''' </summary>
    Private Sub CapGain_2019()
        '************************ Capital Gains Start 14M ******************************************************
        Dim lta_req_1 As Double = 0.0
        ' Sum of num3 over the L_2015_DEEM rows for years from 2015. It is subtracted from the
        ' long-term other-asset consideration, balance and gain, and added to TotalAmtDeemedLtcg.
        Dim lta_req_2 As Double = 0.0
        ' Sum of num3 over the S_2015_DEEM rows for years from 2015, with the same role on the
        ' short-term side. It is subtracted from the other-asset figures and added to
        ' TotalAmtDeemedStcg.
        Dim Immov_date_1Y As Double = 0.0
        ' Short-term total built from NCAP2 num1 plus GDT6. Its sign decides whether it appears as
        ' a loss to set off or as current-year income in the 15-percent blocks.
        Dim stcg_15 As Double = 0.0
        ' Read by the 30-percent loss and income cells. No line in this method adds to it, so
        ' those cells compute from 0.
        Dim stcg_30 As Double = 0.0
        ' Short-term applicable-rate total: num10 of Cap2014_1 plus ret_cgain fig_2f, fig_3255 and
        ' fig_643. Each is taken as stored, before any subtraction applied to the written tags.
        Dim lta_req_3 As Double = 0.0
        ' 10-percent long-term total: ret_cgain fig_3e plus GDT8.
        Dim ltcg_10 As Double = 0.0
        ' 20-percent long-term total: num10 of Cap2014_2, date1 of CG_2014_B, num8 of Cap2014_3,
        ' and fig_2e and fig_3385 of ret_cgain.
        Dim lta_req_4 As Double = 0.0

        Dim rs_CAPGAIN As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count. All the
        ' "RecordCount > 0" tests below depend on that. The Open arguments are a static
        ' cursor with optimistic locking.
        rs_CAPGAIN.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' GDT5 to GDT9 take num1 to num5 of the first PTIINC row and stay 0 when there is none.
        ' GDT6 to GDT9 are added to or subtracted from several figures further down.
        Dim GDT5 As Double = 0.0
        Dim GDT6 As Double = 0.0
        Dim GDT7 As Double = 0.0
        Dim GDT8 As Double = 0.0
        Dim GDT9 As Double = 0.0

        ' Glcode is trimmed and each single quote doubled before it goes inside the SQL string
        ' literal. Every query in this method builds its code filter the same way.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            rs_CAPGAIN.MoveFirst()
            ' Appending "" to a field value turns a database null into an empty string, and Val of
            ' an empty or non-numeric string is 0. Missing numbers therefore read as 0 here and in
            ' the rest of the method.
            GDT5 = Val(rs_CAPGAIN.Fields("num1").Value & "")
            GDT6 = Val(rs_CAPGAIN.Fields("num2").Value & "")
            GDT7 = Val(rs_CAPGAIN.Fields("num3").Value & "")
            GDT8 = Val(rs_CAPGAIN.Fields("num4").Value & "")
            GDT9 = Val(rs_CAPGAIN.Fields("num5").Value & "")
        End If
        ' Closed at once so the same object can be reopened for the Cap2014_1 query further down.
        rs_CAPGAIN.Close()

        Dim rs_ As New ADODB.Recordset
        rs_.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' FileMode.Append creates the file when it is absent and otherwise starts writing at its
        ' end. This schedule is therefore added after whatever the file already holds rather than
        ' replacing it.
        Dim fss_Dup As New FileStream((ClientPath & "_Dup"), FileMode.Append)
        Dim sss_Dup As New StreamWriter(fss_Dup)
        Dim lrectype As String = ""
        ' The Try lets the Finally close the writer, flushing buffered lines to disk, when a query
        ' or field read throws partway through.
        Try

        ' The year test takes the first four characters of GlYear: "2019-20" gives 2019, so this
        ' block runs. A GlYear that does not start with digits gives 0, which fails every ">="
        ' year test in this method and passes every "<" one.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' SUM returns one row. Over no matching rows its value is null, which Val turns into
            ' 0, so lta_req_2 stays 0 when there are no L_2015_DEEM rows.
            rs_.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                rs_.MoveLast()
                lta_req_2 = Val(rs_.Fields("ttt").Value & "")
            End If
            rs_.Close()
            ' Same aggregate over S_2015_DEEM. It yields 0 when no row matches, by the same
            ' null-to-zero path.
            rs_.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                rs_.MoveLast()
                Immov_date_1Y = Val(rs_.Fields("ttt").Value & "")
            End If
            rs_.Close()
        End If
        ' ScheduleCG stays open until the accrual section ends. The sections in between open and
        ' close their own tags within the same branch, and changes must keep that nesting
        ' balanced.
        sss_Dup.WriteLine("<ScheduleCG>")

        sss_Dup.WriteLine("<ShortTermCapGain>")

        ' Only the first Cap2014_1 row is read. When there is none, the whole SaleofLandBuild
        ' block is left out.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<SaleofLandBuild>")
            sss_Dup.WriteLine("<SaleofLandBuildDtls>")
            ' Consideration through gain are num1 to num10 of that row, each passed through Val so
            ' a null prints as 0.
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</FullConsideration>")
            sss_Dup.WriteLine("<PropertyValuation>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</PropertyValuation>")
            sss_Dup.WriteLine("<FullConsideration50C>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</FullConsideration50C>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("num4").Value & "") & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("num5").Value & "") & "</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("num6").Value & "") & "</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("num7").Value & "") & "</TotalDedn>")
            sss_Dup.WriteLine("<Balance>" & Val(rs_CAPGAIN.Fields("num8").Value & "") & "</Balance>")
            sss_Dup.WriteLine("<ExemptionOrDednUs54>")

            ' FillExDet receives the writer between the opening ExemptionOrDednUs54 tag and
            ' ExemptionGrandTotal, so anything it writes nests inside that element. Its first
            ' argument differs per section: 1, 2, 5 and 6 in this method.
            FillExDet(1, sss_Dup)


            sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("num9").Value & "") & "</ExemptionGrandTotal>")

            sss_Dup.WriteLine("</ExemptionOrDednUs54>")
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("num10").Value & "") & "</CapgainonAssets>")

            ' The gain is also carried into lta_req_3 for the applicable-rate loss and income
            ' blocks.
            lta_req_3 = lta_req_3 + Val(rs_CAPGAIN.Fields("num10").Value & "")

            ' Buyer rows for short-term property are marked by new1 = 'S'; the long-term section
            ' repeats this loop with 'L'. Name and address pass through SecurityElement.Escape,
            ' which replaces XML-special characters. The other fields are written as stored.
            rs_.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B' and new1 = 'S'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                sss_Dup.WriteLine("<TrnsfImmblPrprty>")
                Do While Not rs_.EOF
                    sss_Dup.WriteLine("<TrnsfImmblPrprtyDtls>")
                    sss_Dup.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rs_.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    ' The PAN element is left out entirely when txt2 is blank or only spaces.
                    If Trim(rs_.Fields("txt2").Value & "") <> "" Then
                        sss_Dup.WriteLine("<PANofBuyer>" & rs_.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    sss_Dup.WriteLine("<PercentageShare>" & rs_.Fields("txt3").Value & "</PercentageShare>")
                    sss_Dup.WriteLine("<Amount>" & rs_.Fields("num1").Value & "</Amount>")
                    sss_Dup.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rs_.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    sss_Dup.WriteLine("<PinCode>" & rs_.Fields("txt4").Value & "</PinCode>")
                    sss_Dup.WriteLine("</TrnsfImmblPrprtyDtls>")
                    rs_.MoveNext()
                Loop
                sss_Dup.WriteLine("</TrnsfImmblPrprty>")
            End If
            ' Closed whether or not rows were found, since the Open succeeded either way.
            rs_.Close()

            sss_Dup.WriteLine("</SaleofLandBuildDtls>")
            sss_Dup.WriteLine("</SaleofLandBuild>")
        End If
        rs_CAPGAIN.Close()

        ' The short-term slump-sale block is always written, with zero values.
        sss_Dup.WriteLine("<SlumpSaleInStcg>")
        sss_Dup.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
        sss_Dup.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
        sss_Dup.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
        sss_Dup.WriteLine("</SlumpSaleInStcg>")

        ' One EquityMFonSTTDtls element is built from two records. NCAP1 supplies the
        ' consideration and first deductions, then the same recordset is closed and reopened on
        ' NCAP2 for the rest. On both paths the object is open at the Close after End If, so that
        ' one Close serves both.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then

            sss_Dup.WriteLine("<EquityMFonSTT>")
            sss_Dup.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            sss_Dup.WriteLine("<EquityMFonSTTDtls>")
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("txt1").Value & "") & "</FullConsideration>")
            sss_Dup.WriteLine("<DeductSec48>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("txt2").Value & "") & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("txt3").Value & "") & "</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</ExpOnTrans>")

            rs_CAPGAIN.Close()

            rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("txt1").Value & "") & "</TotalDedn>")
            sss_Dup.WriteLine("</DeductSec48>")
            sss_Dup.WriteLine("<BalanceCG>" & Val(rs_CAPGAIN.Fields("txt2").Value & "") & "</BalanceCG>")
            sss_Dup.WriteLine("<LossSec94of7Or94of8>" & Val(rs_CAPGAIN.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")

            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' The NCAP2 num1 gain feeds stcg_15, the 15-percent short-term total.
            stcg_15 = stcg_15 + Val(rs_CAPGAIN.Fields("num1").Value & "")
            sss_Dup.WriteLine("</EquityMFonSTTDtls>")
            sss_Dup.WriteLine("</EquityMFonSTT>")
        End If
        rs_CAPGAIN.Close()
        ' The NRI blocks carry only fixed zeros. From 2018, four extra unquoted-share elements
        ' open the 115AD block.
        sss_Dup.WriteLine("<NRITransacSec48Dtl>")
        sss_Dup.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        sss_Dup.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        sss_Dup.WriteLine("</NRITransacSec48Dtl>")

        sss_Dup.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            sss_Dup.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            sss_Dup.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            sss_Dup.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            sss_Dup.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        sss_Dup.WriteLine("<FullConsideration>0</FullConsideration>")
        sss_Dup.WriteLine("<DeductSec48>")
        sss_Dup.WriteLine("<AquisitCost>0</AquisitCost>")
        sss_Dup.WriteLine("<ImproveCost>0</ImproveCost>")
        sss_Dup.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        sss_Dup.WriteLine("<TotalDedn>0</TotalDedn>")
        sss_Dup.WriteLine("</DeductSec48>")
        sss_Dup.WriteLine("<BalanceCG>0</BalanceCG>")
        sss_Dup.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        sss_Dup.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        sss_Dup.WriteLine("</NRISecur115AD>")

        ' ret_cgain supplies the computed figures for the other-asset, deemed-gain and total
        ' sections that follow. Field reads use the row the cursor starts on, and this recordset
        ' stays open until after TotalSTCG.
        rs_CAPGAIN.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        '*********************************************************************************************************
        sss_Dup.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' From 2018 the SHR_OTH row fills four unquoted-share elements: txt1 goes into three
            ' of them and txt2 less GDT7 into the fourth. For example, txt2 of 80000 with GDT7 of
            ' 30000 gives 50000. Without a row, all four are 0.
            rs_.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                sss_Dup.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs_.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                sss_Dup.WriteLine("<FairMrktValueUnqshr>" & Val(rs_.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                sss_Dup.WriteLine("<FullValueConsdSec50CA>" & Val(rs_.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                sss_Dup.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs_.Fields("txt2").Value & "") - GDT7 & "</FullValueConsdOthUnqshr>")
            Else
                sss_Dup.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                sss_Dup.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                sss_Dup.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                sss_Dup.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            rs_.Close()
        End If
        ' Consideration, balance and gain on other assets each have Immov_date_1Y and GDT7 taken
        ' off the stored figure. For example, fig_607 of 500000 less 20000 and 30000 writes
        ' 450000.
        sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("fig_607").Value & "") - Immov_date_1Y - GDT7 & "</FullConsideration>")
            sss_Dup.WriteLine("<DeductSec48>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("fig_609").Value & "") & "</AquisitCost>")
        sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("fig_610").Value & "") & "</ImproveCost>")
        sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("fig_611").Value & "") & "</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("fig_biv").Value & "") & "</TotalDedn>")

        sss_Dup.WriteLine("</DeductSec48>")
            sss_Dup.WriteLine("<BalanceCG>" & Val(rs_CAPGAIN.Fields("fig_616").Value & "") - Immov_date_1Y - GDT7 & "</BalanceCG>")
            sss_Dup.WriteLine("<LossSec94of7Or94of8>" & Val(rs_CAPGAIN.Fields("fig_947").Value & "") & "</LossSec94of7Or94of8>")
            ' fig_643 is written here from 2016 on. For earlier years the same value appears
            ' instead as DeemedStcgOnAssets after the deemed-gain block.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                sss_Dup.WriteLine("<DeemedSTCGDeprAsset>" & Val(rs_CAPGAIN.Fields("fig_643").Value & "") & "</DeemedSTCGDeprAsset>")
            End If

            sss_Dup.WriteLine("<ExemptionOrDednUs54>")

        FillExDet(6, sss_Dup)


        ' The grand total comes from ret_cgain fig_3250, separately from whatever FillExDet wrote
        ' above it.
        sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("fig_3250").Value & "") & "</ExemptionGrandTotal>")

        sss_Dup.WriteLine("</ExemptionOrDednUs54>")
        ' From 2018 the written gain adds fig_643 back. For example, fig_2f of 100000,
        ' Immov_date_1Y of 10000, GDT7 of 0 and fig_643 of 5000 give 95000, against 90000 before
        ' 2018.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("fig_2f").Value & "") - Immov_date_1Y - GDT7 & "</CapgainonAssets>")
        Else
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("fig_2f").Value & "") - Immov_date_1Y - GDT7 + Val(rs_CAPGAIN.Fields("fig_643").Value & "") & "</CapgainonAssets>")
        End If
        sss_Dup.WriteLine("</SaleOnOtherAssets>")
        ' lta_req_3 takes fig_2f as stored, without the subtractions or the fig_643 addition
        ' applied to the written tag. fig_643 is added to it separately below.
        lta_req_3 = lta_req_3 + Val(rs_CAPGAIN.Fields("fig_2f").Value & "")

        '**********************************************************************************************************************************
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            ' Before 2015 the deemed-gain wrapper is written only when fig_3255 is zero, carrying
            ' that zero as its total. A non-zero amount shows a message box, and End then stops
            ' the whole application.
            If Val(rs_CAPGAIN.Fields("fig_3255").Value & "") = 0 Then

                sss_Dup.WriteLine("<AmtDeemedCGSec54Dtls>")
                    sss_Dup.WriteLine("<ExemptionOrDednUs54>")


                    sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("fig_3255").Value & "") & "</ExemptionGrandTotal>")
                    sss_Dup.WriteLine("</ExemptionOrDednUs54>")
                    sss_Dup.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                    MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                    End
            End If
        Else
            ' From 2015 this first query only tests whether any S_2015_DEEM rows exist, which sets
            ' the flag; the rows are then read again, split on txt2. Under SQL comparison rules, a
            ' row whose txt2 is null matches neither txt2<>'54B' nor txt2='54B'. Such a row counts
            ' toward flag Y but is written in neither list.
            rs_.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                rs_.Close()
                rs_.Open("select * from efile where txt2<>'54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                sss_Dup.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                ' Rows not tagged 54B are written in num1 order, one UnutilizedCgPrvYrDtls each.
                ' Only the first four characters of txt3 are kept as the acquisition year.
                If rs_.RecordCount > 0 Then
                rs_.MoveFirst()
                sss_Dup.WriteLine("<UnutilizedCg>")
                Do Until rs_.EOF
                    sss_Dup.WriteLine("<UnutilizedCgPrvYrDtls>")
                    sss_Dup.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sss_Dup.WriteLine("<SectionClmd>" & rs_.Fields("txt2").Value & "" & "</SectionClmd>")
                    sss_Dup.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sss_Dup.WriteLine("<AmtUtilized>" & rs_.Fields("num2").Value & "" & "</AmtUtilized>")
                    sss_Dup.WriteLine("<AmtUnutilized>" & rs_.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sss_Dup.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rs_.MoveNext()
                Loop
                sss_Dup.WriteLine("</UnutilizedCg>")
                End If
                rs_.Close()
                ' For 54B rows, a single UnutilizedCgConst block is written from the first row in
                ' num1 order.
                rs_.Open("select * from efile where txt2='54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_.RecordCount > 0 Then
                    rs_.MoveFirst()
                    sss_Dup.WriteLine("<UnutilizedCgConst>")

                    sss_Dup.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    sss_Dup.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sss_Dup.WriteLine("<SectionClmd>" & rs_.Fields("txt2").Value & "" & "</SectionClmd>")
                    sss_Dup.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sss_Dup.WriteLine("<AmtUtilized>" & rs_.Fields("num2").Value & "" & "</AmtUtilized>")
                    sss_Dup.WriteLine("<AmtUnutilized>" & rs_.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sss_Dup.WriteLine("</UnutilizedCgPrvYrDtlsConst>")

                    sss_Dup.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                sss_Dup.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' On the Y path rs_ holds the 54B query and on the N path the existence check, so this
            ' one Close serves both.
            rs_.Close()
            If Val(rs_CAPGAIN.Fields("fig_3255").Value & "") <> 0 Then

                sss_Dup.WriteLine("<AmtDeemedStcg>" & Val(rs_CAPGAIN.Fields("fig_3255").Value & "") & "</AmtDeemedStcg>")
            End If
            ' The total deemed short-term gain adds Immov_date_1Y to fig_3255; for example, 0 plus
            ' 25000 writes 25000.
            sss_Dup.WriteLine("<TotalAmtDeemedStcg>" & Val(rs_CAPGAIN.Fields("fig_3255").Value & "") + Immov_date_1Y & "</TotalAmtDeemedStcg>")
            ' Pass-through short-term income is GDT6 plus GDT7. It is then split into GDT6 at 15
            ' percent, a fixed 0 at 30 percent and GDT7 at the applicable rate.
            sss_Dup.WriteLine("<PassThrIncNatureSTCG>" & GDT6 + GDT7 & "</PassThrIncNatureSTCG>")
            sss_Dup.WriteLine("<PassThrIncNatureSTCG15Per>" & GDT6 & "</PassThrIncNatureSTCG15Per>")
            sss_Dup.WriteLine("<PassThrIncNatureSTCG30Per>0</PassThrIncNatureSTCG30Per>")
            sss_Dup.WriteLine("<PassThrIncNatureSTCGAppRate>" & GDT7 & "</PassThrIncNatureSTCGAppRate>")

            If Val(Mid(GlYear, 1, 4)) >= 2018 Then sss_Dup.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")

            sss_Dup.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")

            ' From 2015 a non-zero fig_3255 also shows a message and ends the application. With
            ' zero, the empty deemed-gain wrapper is written only for years before 2018.
            If Val(rs_CAPGAIN.Fields("fig_3255").Value & "") = 0 Then
                If Val(Mid(GlYear, 1, 4)) < 2018 Then

                    sss_Dup.WriteLine("<AmtDeemedCGSec54Dtls>")
                    sss_Dup.WriteLine("<ExemptionOrDednUs54>")


                    sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("fig_3255").Value & "") & "</ExemptionGrandTotal>")
                    sss_Dup.WriteLine("</ExemptionOrDednUs54>")
                    sss_Dup.WriteLine("</AmtDeemedCGSec54Dtls>")
                End If
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If
        End If

        ' Every path that reaches this line has fig_3255 equal to zero, since the non-zero cases
        ' end the application above, so this addition leaves lta_req_3 unchanged.
        lta_req_3 = lta_req_3 + Val(rs_CAPGAIN.Fields("fig_3255").Value & "")

        ' Before 2016 fig_643 is written here; from 2016 it went out earlier inside
        ' SaleOnOtherAssets. It is added to lta_req_3 in every year.
        If Val(Mid(GlYear, 1, 4)) < 2016 Then sss_Dup.WriteLine("<DeemedStcgOnAssets>" & Val(rs_CAPGAIN.Fields("fig_643").Value & "") & "</DeemedStcgOnAssets>")

        lta_req_3 = lta_req_3 + Val(rs_CAPGAIN.Fields("fig_643").Value & "")
        ' TotalSTCG is taken straight from ret_cgain fig_3260 rather than summed from the elements
        ' written above.
        sss_Dup.WriteLine("<TotalSTCG>" & Val(rs_CAPGAIN.Fields("fig_3260").Value & "") & "</TotalSTCG>")
        rs_CAPGAIN.Close()

        sss_Dup.WriteLine("</ShortTermCapGain>")

        sss_Dup.WriteLine("<LongTermCapGain>")
        ' Long-term land and building mirrors the short-term Cap2014_1 block field for field, with
        ' FillExDet code 2. Its gain goes to lta_req_4.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<SaleofLandBuild>")
            sss_Dup.WriteLine("<SaleofLandBuildDtls>")
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</FullConsideration>")
            sss_Dup.WriteLine("<PropertyValuation>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</PropertyValuation>")
            sss_Dup.WriteLine("<FullConsideration50C>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</FullConsideration50C>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("num4").Value & "") & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("num5").Value & "") & "</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("num6").Value & "") & "</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("num7").Value & "") & "</TotalDedn>")
            sss_Dup.WriteLine("<Balance>" & Val(rs_CAPGAIN.Fields("num8").Value & "") & "</Balance>")
            sss_Dup.WriteLine("<ExemptionOrDednUs54>")

            FillExDet(2, sss_Dup)

            sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("num9").Value & "") & "</ExemptionGrandTotal>")

            sss_Dup.WriteLine("</ExemptionOrDednUs54>")
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("num10").Value & "") & "</CapgainonAssets>")

            lta_req_4 = lta_req_4 + Val(rs_CAPGAIN.Fields("num10").Value & "")

            ' Same buyer loop as the short-term block, here for rows with new1 = 'L'.
            rs_.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CAP_H_B' and new1 = 'L'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                sss_Dup.WriteLine("<TrnsfImmblPrprty>")
                Do While Not rs_.EOF
                    sss_Dup.WriteLine("<TrnsfImmblPrprtyDtls>")
                    sss_Dup.WriteLine("<NameOfBuyer>" & System.Security.SecurityElement.Escape(rs_.Fields("txt1").Value & "") & "</NameOfBuyer>")
                    If Trim(rs_.Fields("txt2").Value & "") <> "" Then
                        sss_Dup.WriteLine("<PANofBuyer>" & rs_.Fields("txt2").Value & "</PANofBuyer>")
                    End If
                    sss_Dup.WriteLine("<PercentageShare>" & rs_.Fields("txt3").Value & "</PercentageShare>")
                    sss_Dup.WriteLine("<Amount>" & rs_.Fields("num1").Value & "</Amount>")
                    sss_Dup.WriteLine("<AddressOfProperty>" & System.Security.SecurityElement.Escape(rs_.Fields("txtmem").Value & "") & "</AddressOfProperty>")
                    sss_Dup.WriteLine("<PinCode>" & rs_.Fields("txt4").Value & "</PinCode>")
                    sss_Dup.WriteLine("</TrnsfImmblPrprtyDtls>")
                    rs_.MoveNext()
                Loop
                sss_Dup.WriteLine("</TrnsfImmblPrprty>")
            End If
            rs_.Close()

            sss_Dup.WriteLine("</SaleofLandBuildDtls>")
            sss_Dup.WriteLine("</SaleofLandBuild>")
        End If
        rs_CAPGAIN.Close()

        ' The long-term slump-sale block is always present, filled from the first CG_2014_B row or
        ' with zeros. From 2020 a bare DeductionUnderSec54 replaces the ExemptionOrDednUs54
        ' wrapper.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<SlumpSaleInLtcg>")
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("txt17").Value & "") & "</FullConsideration>")
            sss_Dup.WriteLine("<NetWorthOfDivision>" & Val(rs_CAPGAIN.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
            sss_Dup.WriteLine("<SlumpBalance>" & Val(rs_CAPGAIN.Fields("txt19").Value & "") & "</SlumpBalance>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                sss_Dup.WriteLine("<ExemptionOrDednUs54>")
                sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("txt20").Value & "") & "</ExemptionGrandTotal>")
                sss_Dup.WriteLine("</ExemptionOrDednUs54>")
            Else
                sss_Dup.WriteLine("<DeductionUnderSec54>" & Val(rs_CAPGAIN.Fields("txt20").Value & "") & "</DeductionUnderSec54>")
            End If

            ' The gain is read from the date1 field through Val and is also added to lta_req_4.
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("date1").Value & "") & "</CapgainonAssets>")
            sss_Dup.WriteLine("</SlumpSaleInLtcg>")
            lta_req_4 = lta_req_4 + Val(rs_CAPGAIN.Fields("date1").Value & "")
        Else
            sss_Dup.WriteLine("<SlumpSaleInLtcg>")
            sss_Dup.WriteLine("<FullConsideration>0</FullConsideration>")
            sss_Dup.WriteLine("<NetWorthOfDivision>0</NetWorthOfDivision>")
            sss_Dup.WriteLine("<SlumpBalance>0</SlumpBalance>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                sss_Dup.WriteLine("<ExemptionOrDednUs54>")
                sss_Dup.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
                sss_Dup.WriteLine("</ExemptionOrDednUs54>")
            Else
                sss_Dup.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
            End If
            sss_Dup.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
            sss_Dup.WriteLine("</SlumpSaleInLtcg>")
        End If
        rs_CAPGAIN.Close()

        ' The bonds block is written only when a Cap2014_3 row exists. From 2020 its deduction and
        ' gain tags are left out, yet num8 is still added to lta_req_4.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<SaleofBondsDebntr>")
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</FullConsideration>")

            sss_Dup.WriteLine("<DeductSec48>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("num4").Value & "") & "</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("num5").Value & "") & "</TotalDedn>")
            sss_Dup.WriteLine("</DeductSec48>")
            sss_Dup.WriteLine("<BalanceCG>" & Val(rs_CAPGAIN.Fields("num6").Value & "") & "</BalanceCG>")

            If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<DeductionUnderSec54>" & Val(rs_CAPGAIN.Fields("num7").Value & "") & "</DeductionUnderSec54>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("num8").Value & "") & "</CapgainonAssets>")

            lta_req_4 = lta_req_4 + Val(rs_CAPGAIN.Fields("num8").Value & "")
            sss_Dup.WriteLine("</SaleofBondsDebntr>")
        End If
        rs_CAPGAIN.Close()

        ' The OLDCAP1 block is written either way under section code 22. With a row, BalanceCG is
        ' txt1 minus txt2 (300000 less 100000 gives 200000), and txt4 is assigned to lta_req_1.
        ' Without one, every figure is 0, and from 2020 the deduction and gain tags drop out.
        rs_.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_.RecordCount > 0 Then
            sss_Dup.WriteLine("<Proviso112Applicable>")
            sss_Dup.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            sss_Dup.WriteLine("<Proviso112Applicabledtls>")
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_.Fields("txt1").Value & "") & "</FullConsideration>")
            sss_Dup.WriteLine("<DeductSec48>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_.Fields("txt2").Value & "") & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>0</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_.Fields("txt2").Value & "") & "</TotalDedn>")
            sss_Dup.WriteLine("</DeductSec48>")
            sss_Dup.WriteLine("<BalanceCG>" & Val(rs_.Fields("txt1").Value & "") - Val(rs_.Fields("txt2").Value & "") & "</BalanceCG>")
            sss_Dup.WriteLine("<DeductionUs54F>" & Val(rs_.Fields("txt3").Value & "") & "</DeductionUs54F>")
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_.Fields("txt4").Value & "") & "</CapgainonAssets>")
            sss_Dup.WriteLine("</Proviso112Applicabledtls>")
            sss_Dup.WriteLine("</Proviso112Applicable>")
            lta_req_1 = Val(rs_.Fields("txt4").Value & "")
        Else
            sss_Dup.WriteLine("<Proviso112Applicable>")
            sss_Dup.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            sss_Dup.WriteLine("<Proviso112Applicabledtls>")
            sss_Dup.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
            sss_Dup.WriteLine("<DeductSec48>")
            sss_Dup.WriteLine("<AquisitCost>" & 0 & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>" & 0 & "</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>" & 0 & "</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & 0 & "</TotalDedn>")
            sss_Dup.WriteLine("</DeductSec48>")
            sss_Dup.WriteLine("<BalanceCG>" & 0 & "</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<DeductionUnderSec54>" & 0 & "</DeductionUnderSec54>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
            sss_Dup.WriteLine("</Proviso112Applicabledtls>")
            sss_Dup.WriteLine("</Proviso112Applicable>")
        End If
        rs_.Close()

        ' ret_cgain is reopened for the 112A equity block, which is written only when the code has
        ' a ret_cgain row.
        rs_CAPGAIN.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<SaleOfEquityShareUs112A>")
            ' Before 2020 the consideration and deductions are itemised. From 2020 the block holds
            ' only CapgainonAssets.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then

                sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("fig_3355").Value & "") & "</FullConsideration>")
                sss_Dup.WriteLine("<DeductSec48Sec112A>")
                sss_Dup.WriteLine("<CostOfAquisitionWoInd>" & Val(rs_CAPGAIN.Fields("fig_bi").Value & "") & "</CostOfAquisitionWoInd>")
                ' An N_2019_Sha row supplies acquisition cost, fair market value and
                ' consideration. The acquired-before figure is the smaller of txt2 and txt3, so
                ' 150000 and 120000 give 120000. Without such a row, fig_bi fills all four
                ' elements.
                rs_.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type = 'N_2019_Sha'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_.RecordCount > 0 Then
                    rs_.MoveFirst()
                    sss_Dup.WriteLine("<AquisitCost>" & Val(rs_.Fields("txt1").Value & "") & "</AquisitCost>")
                    If Val(rs_.Fields("txt2").Value & "") < Val(rs_.Fields("txt3").Value & "") Then
                        sss_Dup.WriteLine("<LTCAAcquiredBf>" & Val(rs_.Fields("txt2").Value & "") & "</LTCAAcquiredBf>")
                    Else
                        sss_Dup.WriteLine("<LTCAAcquiredBf>" & Val(rs_.Fields("txt3").Value & "") & "</LTCAAcquiredBf>")
                    End If
                    sss_Dup.WriteLine("<FairMarketValue>" & Val(rs_.Fields("txt2").Value & "") & "</FairMarketValue>")
                    sss_Dup.WriteLine("<FullValueConsdrtn>" & Val(rs_.Fields("txt3").Value & "") & "</FullValueConsdrtn>")
                Else
                    sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("fig_bi").Value & "") & "</AquisitCost>")
                    sss_Dup.WriteLine("<LTCAAcquiredBf>" & Val(rs_CAPGAIN.Fields("fig_bi").Value & "") & "</LTCAAcquiredBf>")
                    sss_Dup.WriteLine("<FairMarketValue>" & Val(rs_CAPGAIN.Fields("fig_bi").Value & "") & "</FairMarketValue>")
                    sss_Dup.WriteLine("<FullValueConsdrtn>" & Val(rs_CAPGAIN.Fields("fig_bi").Value & "") & "</FullValueConsdrtn>")
                End If
                rs_.Close()

                sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("fig_bii").Value & "") & "</ImproveCost>")
                sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
                sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("fig_3360").Value & "") & "</TotalDedn>")

                sss_Dup.WriteLine("</DeductSec48Sec112A>")
                sss_Dup.WriteLine("<BalanceCG>" & Val(rs_CAPGAIN.Fields("fig_3365").Value & "") & "</BalanceCG>")

            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<DeductionUnderSec54>" & Val(rs_CAPGAIN.Fields("fig_3d").Value & "") & "</DeductionUnderSec54>")
            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            ' The 112A gain is carried into ltcg_10.
            ltcg_10 = ltcg_10 + Val(rs_CAPGAIN.Fields("fig_3e").Value & "")

            sss_Dup.WriteLine("</SaleOfEquityShareUs112A>")
        End If
        rs_CAPGAIN.Close()

        '***************************************************************************************************************************
        sss_Dup.WriteLine("<NRIProvisoSec48>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
        sss_Dup.WriteLine("<BalanceCG>0</BalanceCG>")
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            sss_Dup.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            sss_Dup.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        sss_Dup.WriteLine("</NRIProvisoSec48>")

        sss_Dup.WriteLine("<NRISaleOfEquityShareUs112A>")
        If Val(Mid(GlYear, 1, 4)) < 2020 Then

            sss_Dup.WriteLine("<FullConsideration>0</FullConsideration>")
            sss_Dup.WriteLine("<DeductSec48Sec112A>")
            sss_Dup.WriteLine("<CostOfAquisitionWoInd>0</CostOfAquisitionWoInd>")
            sss_Dup.WriteLine("<AquisitCost>0</AquisitCost>")
            sss_Dup.WriteLine("<LTCAAcquiredBf>0</LTCAAcquiredBf>")
            sss_Dup.WriteLine("<FairMarketValue>0</FairMarketValue>")
            sss_Dup.WriteLine("<FullValueConsdrtn>0</FullValueConsdrtn>")
            sss_Dup.WriteLine("<ImproveCost>0</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>0</TotalDedn>")
            sss_Dup.WriteLine("</DeductSec48Sec112A>")
            sss_Dup.WriteLine("<BalanceCG>0</BalanceCG>")
            If Val(Mid(GlYear, 1, 4)) < 2020 Then sss_Dup.WriteLine("<DeductionUnderSec54>0</DeductionUnderSec54>")
        End If
        sss_Dup.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        sss_Dup.WriteLine("</NRISaleOfEquityShareUs112A>")

        ' ret_cgain is opened a third time for other long-term assets. It stays open through
        ' IncChargeableHeadCapGain, and the deemed-gain and total lines below also read from it.
        rs_CAPGAIN.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' From 2018 SHR_OTH supplies txt3 for three unquoted-share elements and txt4 less
                ' GDT9 for the fourth. This mirrors the short-term use of txt1, txt2 and GDT7.
                rs_.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_.RecordCount > 0 Then
                    sss_Dup.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs_.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    sss_Dup.WriteLine("<FairMrktValueUnqshr>" & Val(rs_.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    sss_Dup.WriteLine("<FullValueConsdSec50CA>" & Val(rs_.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    sss_Dup.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs_.Fields("txt4").Value & "") - GDT9 & "</FullValueConsdOthUnqshr>")
                Else
                    sss_Dup.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    sss_Dup.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    sss_Dup.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    sss_Dup.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                rs_.Close()
            End If
            ' Long-term other-asset consideration, balance and gain each subtract lta_req_2 and
            ' GDT9; for example, fig_657 of 400000 less 15000 and 5000 writes 380000. lta_req_4
            ' below takes fig_2e without these subtractions.
            sss_Dup.WriteLine("<FullConsideration>" & Val(rs_CAPGAIN.Fields("fig_657").Value & "") - lta_req_2 - GDT9 & "</FullConsideration>")
            sss_Dup.WriteLine("<DeductSec48>")
            sss_Dup.WriteLine("<AquisitCost>" & Val(rs_CAPGAIN.Fields("fig_659").Value & "") & "</AquisitCost>")
            sss_Dup.WriteLine("<ImproveCost>" & Val(rs_CAPGAIN.Fields("fig_660").Value & "") & "</ImproveCost>")
            sss_Dup.WriteLine("<ExpOnTrans>" & Val(rs_CAPGAIN.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            sss_Dup.WriteLine("<TotalDedn>" & Val(rs_CAPGAIN.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            sss_Dup.WriteLine("</DeductSec48>")
            sss_Dup.WriteLine("<BalanceCG>" & Val(rs_CAPGAIN.Fields("fig_666").Value & "") - lta_req_2 - GDT9 & "</BalanceCG>")
            sss_Dup.WriteLine("<ExemptionOrDednUs54>")


            FillExDet(5, sss_Dup)

            sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")

            sss_Dup.WriteLine("</ExemptionOrDednUs54>")

            sss_Dup.WriteLine("<CapgainonAssets>" & Val(rs_CAPGAIN.Fields("fig_2e").Value & "") - lta_req_2 - GDT9 & "</CapgainonAssets>")
            lta_req_4 = lta_req_4 + Val(rs_CAPGAIN.Fields("fig_2e").Value & "")
            sss_Dup.WriteLine("</SaleofAssetNA>")
        End If
        ' Before 2015 only a wrapper carrying fig_3385 is written. From 2015 the L_2015_DEEM rows
        ' drive the same flag, 54B split lists and single Const block as the short-term side,
        ' including the null-txt2 behaviour.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            sss_Dup.WriteLine("<ExemptionOrDednUs54>")

            sss_Dup.WriteLine("<ExemptionGrandTotal>" & Val(rs_CAPGAIN.Fields("fig_3385").Value & "") & "</ExemptionGrandTotal>")
            sss_Dup.WriteLine("</ExemptionOrDednUs54>")
        Else
            rs_.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_.RecordCount > 0 Then
                rs_.Close()
                sss_Dup.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")

                rs_.Open("select * from efile where txt2<>'54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_.RecordCount > 0 Then
                    rs_.MoveFirst()
                    sss_Dup.WriteLine("<UnutilizedCg>")
                    Do Until rs_.EOF
                        sss_Dup.WriteLine("<UnutilizedCgPrvYrDtls>")
                        sss_Dup.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                        sss_Dup.WriteLine("<SectionClmd>" & rs_.Fields("txt2").Value & "" & "</SectionClmd>")
                        sss_Dup.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                        sss_Dup.WriteLine("<AmtUtilized>" & rs_.Fields("num2").Value & "" & "</AmtUtilized>")
                        sss_Dup.WriteLine("<AmtUnutilized>" & rs_.Fields("num3").Value & "" & "</AmtUnutilized>")
                        sss_Dup.WriteLine("</UnutilizedCgPrvYrDtls>")
                        rs_.MoveNext()
                    Loop
                    sss_Dup.WriteLine("</UnutilizedCg>")
                End If
                rs_.Close()

                rs_.Open("select * from efile where txt2='54B' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_.RecordCount > 0 Then
                    rs_.MoveFirst()
                    sss_Dup.WriteLine("<UnutilizedCgConst>")
                    sss_Dup.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    sss_Dup.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    sss_Dup.WriteLine("<SectionClmd>" & rs_.Fields("txt2").Value & "" & "</SectionClmd>")
                    sss_Dup.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    sss_Dup.WriteLine("<AmtUtilized>" & rs_.Fields("num2").Value & "" & "</AmtUtilized>")
                    sss_Dup.WriteLine("<AmtUnutilized>" & rs_.Fields("num3").Value & "" & "</AmtUnutilized>")
                    sss_Dup.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    sss_Dup.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                sss_Dup.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            ' One Close serves both the Y and N paths, as on the short-term side.
            rs_.Close()

            ' AmtDeemedLtcg appears only when fig_3385 is non-zero, while TotalAmtDeemedLtcg adds
            ' lta_req_2 to it either way.
            If Val(rs_CAPGAIN.Fields("fig_3385").Value & "") <> 0 Then

                sss_Dup.WriteLine("<AmtDeemedLtcg>" & Val(rs_CAPGAIN.Fields("fig_3385").Value & "") & "</AmtDeemedLtcg>")
            End If
            sss_Dup.WriteLine("<TotalAmtDeemedLtcg>" & Val(rs_CAPGAIN.Fields("fig_3385").Value & "") + lta_req_2 & "</TotalAmtDeemedLtcg>")

            ' Pass-through long-term income is GDT8 plus GDT9. From 2020 GDT8 is also reported on
            ' its own, and GDT9 is reported at 20 percent with 10 percent fixed at 0.
            sss_Dup.WriteLine("<PassThrIncNatureLTCG>" & GDT8 + GDT9 & "</PassThrIncNatureLTCG>")
            If Val(Mid(GlYear, 1, 4)) >= 2020 Then sss_Dup.WriteLine("<PassThrIncNatureLTCGUs112A>" & GDT8 & "</PassThrIncNatureLTCGUs112A>")
            sss_Dup.WriteLine("<PassThrIncNatureLTCG10Per>" & 0 & "</PassThrIncNatureLTCG10Per>")
            sss_Dup.WriteLine("<PassThrIncNatureLTCG20Per>" & GDT9 & "</PassThrIncNatureLTCG20Per>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then sss_Dup.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            sss_Dup.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' These additions must come after the gain sections and before the loss blocks. GDT8 joins
        ' ltcg_10, GDT6 joins stcg_15 and fig_3385 joins lta_req_4.
        ltcg_10 = ltcg_10 + GDT8
        stcg_15 = stcg_15 + GDT6
        lta_req_4 = lta_req_4 + Val(rs_CAPGAIN.Fields("fig_3385").Value & "")
        ' Both totals are ret_cgain figures plus lta_req_1 from OLDCAP1; for example, fig_3390 of
        ' 500000 with lta_req_1 of 40000 writes 540000.
        sss_Dup.WriteLine("<TotalLTCG>" & Val(rs_CAPGAIN.Fields("fig_3390").Value & "") + lta_req_1 & "</TotalLTCG>")

        sss_Dup.WriteLine("</LongTermCapGain>")
        sss_Dup.WriteLine("<IncChargeableHeadCapGain>" & Val(rs_CAPGAIN.Fields("fig_3400").Value & "") + lta_req_1 & "</IncChargeableHeadCapGain>")
        rs_CAPGAIN.Close()

        ' gtoti sums num1 of every Cap2014_4 row, whichever format is used, and becomes
        ' TotDeductClaim.
        Dim gtoti As Double = 0.0

        sss_Dup.WriteLine("<DeducClaimInfo>")

        ' Before 2018 each Cap2014_4 row becomes one generic DeducClaimDtls with its section code
        ' upper-cased. The txt2 date goes through the date conversion helper.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_CAPGAIN.RecordCount > 0 Then
                rs_CAPGAIN.MoveFirst()
                Do Until rs_CAPGAIN.EOF

                    sss_Dup.WriteLine("<DeducClaimDtls>")

                    sss_Dup.WriteLine("<DeductedSecCode>" & UCase(rs_CAPGAIN.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    sss_Dup.WriteLine("<AmtDeducted>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</AmtDeducted>")
                    sss_Dup.WriteLine("<CostofAsset>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</CostofAsset>")
                    sss_Dup.WriteLine("<DateofAcquist>" & JalriviaDate(rs_CAPGAIN.Fields("txt2").Value & "") & "</DateofAcquist>")
                    sss_Dup.WriteLine("<AmtDeposited>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</AmtDeposited>")

                    sss_Dup.WriteLine("</DeducClaimDtls>")
                    gtoti = gtoti + Val(rs_CAPGAIN.Fields("num1").Value & "")
                    rs_CAPGAIN.MoveNext()
                Loop
            End If
            rs_CAPGAIN.Close()
        Else
            Dim crec As String = ""
            ' From 2018 rows are ordered by txt1 so claims under one section come out together.
            ' Each is wrapped in a section-specific element chosen by the upper-cased code, so
            ' "54b" matches "54B". A code outside the five cases writes nothing.
            rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_CAPGAIN.RecordCount > 0 Then
                rs_CAPGAIN.MoveFirst()
                Do Until rs_CAPGAIN.EOF
                    Select Case UCase(rs_CAPGAIN.Fields("TXT1").Value & "")
                        Case "54"
                            ' Rows under 54 and 54F write the same fields under different tag
                            ' names. txt4 is the transfer date and txt2 the purchase date, both
                            ' converted by the same helper.
                            sss_Dup.WriteLine("<DeducClaimDtlsUs54>")
                            sss_Dup.WriteLine("<DateofTransfer>" & JalriviaDate(rs_CAPGAIN.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sss_Dup.WriteLine("<CostofNewResHouse>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            sss_Dup.WriteLine("<DateofPurchase>" & JalriviaDate(rs_CAPGAIN.Fields("txt2").Value & "") & "</DateofPurchase>")
                            sss_Dup.WriteLine("<AmtDeposited>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</AmtDeposited>")
                            sss_Dup.WriteLine("<AmtDeducted>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</AmtDeducted>")
                            sss_Dup.WriteLine("</DeducClaimDtlsUs54>")
                        Case "54B"
                            sss_Dup.WriteLine("<DeducClaimDtlsUs54B>")
                            sss_Dup.WriteLine("<DateofTransfer>" & JalriviaDate(rs_CAPGAIN.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sss_Dup.WriteLine("<CostofNewAgriLand>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</CostofNewAgriLand>")
                            sss_Dup.WriteLine("<DateofPurchase>" & JalriviaDate(rs_CAPGAIN.Fields("txt2").Value & "") & "</DateofPurchase>")
                            sss_Dup.WriteLine("<AmtDeposited>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</AmtDeposited>")
                            sss_Dup.WriteLine("<AmtDeducted>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</AmtDeducted>")
                            sss_Dup.WriteLine("</DeducClaimDtlsUs54B>")
                        ' 54EC and 54EE rows carry an invested amount and an investment date
                        ' instead of a deposit.
                        Case "54EC"
                            sss_Dup.WriteLine("<DeducClaimDtlsUs54EC>")
                            sss_Dup.WriteLine("<DateofTransfer>" & JalriviaDate(rs_CAPGAIN.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sss_Dup.WriteLine("<AmtInvested>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</AmtInvested>")
                            sss_Dup.WriteLine("<DateofInvestment>" & JalriviaDate(rs_CAPGAIN.Fields("txt2").Value & "") & "</DateofInvestment>")
                            sss_Dup.WriteLine("<AmtDeducted>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</AmtDeducted>")
                            sss_Dup.WriteLine("</DeducClaimDtlsUs54EC>")
                        Case "54EE"
                            sss_Dup.WriteLine("<DeducClaimDtlsUs54EE>")
                            sss_Dup.WriteLine("<DateofTransfer>" & JalriviaDate(rs_CAPGAIN.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sss_Dup.WriteLine("<AmtInvested>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</AmtInvested>")
                            sss_Dup.WriteLine("<DateofInvestment>" & JalriviaDate(rs_CAPGAIN.Fields("txt2").Value & "") & "</DateofInvestment>")
                            sss_Dup.WriteLine("<AmtDeducted>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</AmtDeducted>")
                            sss_Dup.WriteLine("</DeducClaimDtlsUs54EE>")
                        Case "54F"
                            sss_Dup.WriteLine("<DeducClaimDtlsUs54F>")
                            sss_Dup.WriteLine("<DateofTransfer>" & JalriviaDate(rs_CAPGAIN.Fields("txt4").Value & "") & "</DateofTransfer>")
                            sss_Dup.WriteLine("<CostofNewResHouse>" & Val(rs_CAPGAIN.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            sss_Dup.WriteLine("<DateofPurchase>" & JalriviaDate(rs_CAPGAIN.Fields("txt2").Value & "") & "</DateofPurchase>")
                            sss_Dup.WriteLine("<AmtDeposited>" & Val(rs_CAPGAIN.Fields("num3").Value & "") & "</AmtDeposited>")
                            sss_Dup.WriteLine("<AmtDeducted>" & Val(rs_CAPGAIN.Fields("num1").Value & "") & "</AmtDeducted>")
                            sss_Dup.WriteLine("</DeducClaimDtlsUs54F>")
                    End Select
                    ' The sum runs for every row, including codes the Select Case writes nothing
                    ' for.
                    gtoti = gtoti + Val(rs_CAPGAIN.Fields("num1").Value & "")
                    rs_CAPGAIN.MoveNext()
                Loop
            End If
            rs_CAPGAIN.Close()
        End If

        sss_Dup.WriteLine("<TotDeductClaim>" & gtoti & "</TotDeductClaim>")
        sss_Dup.WriteLine("</DeducClaimInfo>")

        ' CurrYrLosses reads the accumulators, so every addition to stcg_15, stcg_30, lta_req_3,
        ' ltcg_10 and lta_req_4 must already have happened.
        sss_Dup.WriteLine("<CurrYrLosses>")

        ''*****************************************************************************************************************************************
        sss_Dup.WriteLine("<InLossSetOff>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "LOSS_TO_BE_SET_OFF" & "</TypeOfCapGain>")
        ' A negative total becomes a positive loss to set off, and a positive one gives 0. For
        ' example, lta_req_3 of -12000 writes 12000, and of 8000 writes 0.
        sss_Dup.WriteLine("<StclSetoff15Per>" & IIf(stcg_15 < 0, stcg_15 * -1, 0) & "</StclSetoff15Per>")
        sss_Dup.WriteLine("<StclSetoff30Per>" & IIf(stcg_30 < 0, stcg_30 * -1, 0) & "</StclSetoff30Per>")
        sss_Dup.WriteLine("<StclSetoffAppRate>" & IIf(lta_req_3 < 0, lta_req_3 * -1, 0) & "</StclSetoffAppRate>")
        sss_Dup.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        sss_Dup.WriteLine("<LtclSetOff10Per>" & IIf(ltcg_10 < 0, ltcg_10 * -1, 0) & "</LtclSetOff10Per>")
        sss_Dup.WriteLine("<LtclSetOff20Per>" & IIf(lta_req_4 < 0, lta_req_4 * -1, 0) & "</LtclSetOff20Per>")
        sss_Dup.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        sss_Dup.WriteLine("</InLossSetOff>")
        '*****************************************************************************************************************************************

        Dim stclsetoff15 As Double = 0.0
        ' These totals gather the set-off amounts read from the BCap rows for TotLossSetOff and
        ' LossRemainSetOff.
        Dim stclsetoff30 As Double = 0.0
        Dim stclsetoffappr As Double = 0.0
        Dim lclsetoff10 As Double = 0.0
        Dim lclsetoff20 As Double = 0.0

        sss_Dup.WriteLine("<InStcg15Per>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "STCG_PER_15" & "</TypeOfCapGain>")
        ' A positive stcg_15 is current income. A negative one was already written as a loss
        ' above, so it gives 0 here.
        sss_Dup.WriteLine("<CurrYearIncome>" & IIf(stcg_15 > 0, stcg_15, 0) & "</CurrYearIncome>")
        sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        ' A BCap2014_1 row sets off num3 against the 15-percent income; for example, stcg_15 of
        ' 80000 with num3 of 20000 writes 60000. The set-off element prints num3 as stored, so a
        ' null shows as an empty element while the arithmetic treats it as 0. CFIG1 is assigned
        ' only in this branch and otherwise keeps its earlier value.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<StclSetoffAppRate>" & rs_CAPGAIN.Fields("num3").Value & "</StclSetoffAppRate>")
            stclsetoffappr = stclsetoffappr + Val(rs_CAPGAIN.Fields("num3").Value & "")
            sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(stcg_15 > 0, stcg_15, 0) - Val(rs_CAPGAIN.Fields("num3").Value & "") & "</CurrYrCapGain>")
            CFIG1 = IIf(stcg_15 > 0, stcg_15, 0) - Val(rs_CAPGAIN.Fields("num3").Value & "")
        Else
            sss_Dup.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(stcg_15 > 0, stcg_15, 0) & "</CurrYrCapGain>")
        End If
        rs_CAPGAIN.Close()

        sss_Dup.WriteLine("</InStcg15Per>")

        sss_Dup.WriteLine("<InStcg30Per>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "STCG_PER_30" & "</TypeOfCapGain>")
        sss_Dup.WriteLine("<CurrYearIncome>" & IIf(stcg_30 > 0, stcg_30, 0) & "</CurrYearIncome>")
        sss_Dup.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        sss_Dup.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(stcg_30 > 0, stcg_30, 0) & "</CurrYrCapGain>")
        ' CFIG2 is assigned on every run, unlike the other CFIG values.
        CFIG2 = IIf(stcg_30 > 0, stcg_30, 0)
        sss_Dup.WriteLine("</InStcg30Per>")
        sss_Dup.WriteLine("<InStcgAppRate>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "STCG_PER_APP_RATE" & "</TypeOfCapGain>")
        ' Applicable-rate income is the positive part of lta_req_3.
        sss_Dup.WriteLine("<CurrYearIncome>" & IIf(lta_req_3 > 0, lta_req_3, 0) & "</CurrYearIncome>")

        ' BCap2014_3 num1 reduces that income and feeds stclsetoff15. CFIG3 takes the reduced
        ' figure only when the row exists.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<StclSetoff15Per>" & rs_CAPGAIN.Fields("num1").Value & "</StclSetoff15Per>")
            stclsetoff15 = stclsetoff15 + Val(rs_CAPGAIN.Fields("num1").Value & "")
            sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(lta_req_3 > 0, lta_req_3, 0) - Val(rs_CAPGAIN.Fields("num1").Value & "") & "</CurrYrCapGain>")
            CFIG3 = IIf(lta_req_3 > 0, lta_req_3, 0) - Val(rs_CAPGAIN.Fields("num1").Value & "")
        Else
            sss_Dup.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(lta_req_3 > 0, lta_req_3, 0) & "</CurrYrCapGain>")
        End If
        rs_CAPGAIN.Close()

        sss_Dup.WriteLine("</InStcgAppRate>")
        sss_Dup.WriteLine("<InStcgDTAARate>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "STCG_PER_DTAA_RATE" & "</TypeOfCapGain>")
        sss_Dup.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        sss_Dup.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        sss_Dup.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        sss_Dup.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")

        sss_Dup.WriteLine("</InStcgDTAARate>")

        sss_Dup.WriteLine("<InLtcg10Per>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "LTCG_PER_10" & "</TypeOfCapGain>")

        ' 10-percent income is the positive part of ltcg_10 plus lta_req_1; for example, ltcg_10
        ' of -3000 with lta_req_1 of 40000 gives 40000.
        sss_Dup.WriteLine("<CurrYearIncome>" & IIf(ltcg_10 > 0, ltcg_10, 0) + lta_req_1 & "</CurrYearIncome>")
        ' BCap2014_4 supplies four set-offs, num1, num2, num3 and num5. Each is added to its
        ' running total and subtracted from the income, so 100000 less 10000, 0, 5000 and 2000
        ' writes 83000. CFIG4 uses the same subtraction but starts from the positive part of
        ' ltcg_10 without lta_req_1.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<StclSetoff15Per>" & rs_CAPGAIN.Fields("num1").Value & "</StclSetoff15Per>")
            sss_Dup.WriteLine("<StclSetoff30Per>" & rs_CAPGAIN.Fields("num2").Value & "</StclSetoff30Per>")
            sss_Dup.WriteLine("<StclSetoffAppRate>" & rs_CAPGAIN.Fields("num3").Value & "</StclSetoffAppRate>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<LtclSetOff20Per>" & rs_CAPGAIN.Fields("num5").Value & "</LtclSetOff20Per>")
            sss_Dup.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
            stclsetoff15 = stclsetoff15 + Val(rs_CAPGAIN.Fields("num1").Value & "")
            stclsetoff30 = stclsetoff30 + Val(rs_CAPGAIN.Fields("num2").Value & "")
            stclsetoffappr = stclsetoffappr + Val(rs_CAPGAIN.Fields("num3").Value & "")
            lclsetoff20 = lclsetoff20 + Val(rs_CAPGAIN.Fields("num5").Value & "")

            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(ltcg_10 > 0, ltcg_10, 0) + lta_req_1 - Val(rs_CAPGAIN.Fields("num1").Value & "") - Val(rs_CAPGAIN.Fields("num2").Value & "") - Val(rs_CAPGAIN.Fields("num3").Value & "") - Val(rs_CAPGAIN.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(ltcg_10 > 0, ltcg_10, 0) - Val(rs_CAPGAIN.Fields("num1").Value & "") - Val(rs_CAPGAIN.Fields("num2").Value & "") - Val(rs_CAPGAIN.Fields("num3").Value & "") - Val(rs_CAPGAIN.Fields("num5").Value & "")
        Else
            sss_Dup.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sss_Dup.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            sss_Dup.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")

            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(ltcg_10 > 0, ltcg_10, 0) + lta_req_1 & "</CurrYrCapGain>")
        End If
        rs_CAPGAIN.Close()

        sss_Dup.WriteLine("</InLtcg10Per>")
        sss_Dup.WriteLine("<InLtcg20Per>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "LTCG_PER_20" & "</TypeOfCapGain>")
        sss_Dup.WriteLine("<CurrYearIncome>" & IIf(lta_req_4 > 0, lta_req_4, 0) & "</CurrYearIncome>")
        ' BCap2014_5 mirrors this for the 20-percent income with num1 to num4, num4 being the
        ' 10-percent long-term loss set off here. CFIG5 equals the written CurrYrCapGain.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            sss_Dup.WriteLine("<StclSetoff15Per>" & rs_CAPGAIN.Fields("num1").Value & "</StclSetoff15Per>")
            sss_Dup.WriteLine("<StclSetoff30Per>" & rs_CAPGAIN.Fields("num2").Value & "</StclSetoff30Per>")
            sss_Dup.WriteLine("<StclSetoffAppRate>" & rs_CAPGAIN.Fields("num3").Value & "</StclSetoffAppRate>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<LtclSetOff10Per>" & rs_CAPGAIN.Fields("num4").Value & "</LtclSetOff10Per>")
            sss_Dup.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(lta_req_4 > 0, lta_req_4, 0) - Val(rs_CAPGAIN.Fields("num1").Value & "") - Val(rs_CAPGAIN.Fields("num2").Value & "") - Val(rs_CAPGAIN.Fields("num3").Value & "") - Val(rs_CAPGAIN.Fields("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(lta_req_4 > 0, lta_req_4, 0) - Val(rs_CAPGAIN.Fields("num1").Value & "") - Val(rs_CAPGAIN.Fields("num2").Value & "") - Val(rs_CAPGAIN.Fields("num3").Value & "") - Val(rs_CAPGAIN.Fields("num4").Value & "")
            stclsetoff15 = stclsetoff15 + Val(rs_CAPGAIN.Fields("num1").Value & "")
            stclsetoff30 = stclsetoff30 + Val(rs_CAPGAIN.Fields("num2").Value & "")
            stclsetoffappr = stclsetoffappr + Val(rs_CAPGAIN.Fields("num3").Value & "")
            lclsetoff10 = lclsetoff10 + Val(rs_CAPGAIN.Fields("num4").Value & "")

        Else
            sss_Dup.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            sss_Dup.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
            sss_Dup.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            sss_Dup.WriteLine("<LtclSetOffDTAARate>0</LtclSetOffDTAARate>")
            sss_Dup.WriteLine("<CurrYrCapGain>" & IIf(lta_req_4 > 0, lta_req_4, 0) & "</CurrYrCapGain>")
        End If
        rs_CAPGAIN.Close()

        sss_Dup.WriteLine("</InLtcg20Per>")
        ' The DTAA-rate long-term block is always fixed zeros.
        sss_Dup.WriteLine("<InLtcgDTAARate>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "LTCG_PER_DTAA_RATE" & "</TypeOfCapGain>")
        sss_Dup.WriteLine("<CurrYearIncome>0</CurrYearIncome>")
        sss_Dup.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        sss_Dup.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        sss_Dup.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        sss_Dup.WriteLine("<StclSetoffDTAARate>0</StclSetoffDTAARate>")
        sss_Dup.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
        sss_Dup.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
        sss_Dup.WriteLine("<CurrYrCapGain>0</CurrYrCapGain>")
        sss_Dup.WriteLine("</InLtcgDTAARate>")

        ' These are totals across all BCap rows. stclsetoff15 is num1 of BCap2014_3, BCap2014_4
        ' and BCap2014_5 together, and stclsetoffappr also includes BCap2014_1 num3.
        sss_Dup.WriteLine("<TotLossSetOff>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "TOT_LOSS_SET_OFF" & "</TypeOfCapGain>")
        sss_Dup.WriteLine("<StclSetoff15Per>" & stclsetoff15 & "</StclSetoff15Per>")
        sss_Dup.WriteLine("<StclSetoff30Per>" & stclsetoff30 & "</StclSetoff30Per>")
        sss_Dup.WriteLine("<StclSetoffAppRate>" & stclsetoffappr & "</StclSetoffAppRate>")
        sss_Dup.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        sss_Dup.WriteLine("<LtclSetOff10Per>" & lclsetoff10 & "</LtclSetOff10Per>")
        sss_Dup.WriteLine("<LtclSetOff20Per>" & lclsetoff20 & "</LtclSetOff20Per>")
        sss_Dup.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        sss_Dup.WriteLine("</TotLossSetOff>")

        ' Remaining loss is the loss less what was set off, and 0 when the total was not negative.
        ' For example, stcg_15 of -5000 with stclsetoff15 of 3000 leaves 2000.
        sss_Dup.WriteLine("<LossRemainSetOff>")
        sss_Dup.WriteLine("<TypeOfCapGain>" & "LOSS_REMAIN_SET_OFF" & "</TypeOfCapGain>")
        sss_Dup.WriteLine("<StclSetoff15Per>" & IIf(stcg_15 < 0, (stcg_15 * -1) - stclsetoff15, 0) & "</StclSetoff15Per>")
        sss_Dup.WriteLine("<StclSetoff30Per>" & IIf(stcg_30 < 0, (stcg_30 * -1) - stclsetoff30, 0) & "</StclSetoff30Per>")
        sss_Dup.WriteLine("<StclSetoffAppRate>" & IIf(lta_req_3 < 0, (lta_req_3 * -1) - stclsetoffappr, 0) & "</StclSetoffAppRate>")
        sss_Dup.WriteLine("<StclSetoffDTAARate>" & 0 & "</StclSetoffDTAARate>")
        sss_Dup.WriteLine("<LtclSetOff10Per>" & IIf(ltcg_10 < 0, (ltcg_10 * -1) - lclsetoff10, 0) & "</LtclSetOff10Per>")
        sss_Dup.WriteLine("<LtclSetOff20Per>" & IIf(lta_req_4 < 0, (lta_req_4 * -1) - lclsetoff20, 0) & "</LtclSetOff20Per>")
        sss_Dup.WriteLine("<LtclSetOffDTAARate>" & 0 & "</LtclSetOffDTAARate>")
        sss_Dup.WriteLine("</LossRemainSetOff>")

        sss_Dup.WriteLine("</CurrYrLosses>")


        ' ret_cgain is opened a fourth time for the accrual date ranges. It stays open past the
        ' end of ScheduleCG and is closed by the state check below.
        rs_CAPGAIN.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        sss_Dup.WriteLine("<AccruOrRecOfCG>")
        sss_Dup.WriteLine("<ShortTermUnder15Per>")
        sss_Dup.WriteLine("<DateRange>")
        ' The earliest range is written only from 2017 and clamps a value that is not positive to
        ' 0. The other ranges print the stored value through ToString, and DBNull.ToString gives
        ' an empty string, so a null becomes an empty element.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then sss_Dup.WriteLine("<Upto15Of6>" & IIf(Val(rs_CAPGAIN.Fields("Fig_s1_5").Value.ToString & "") > 0, rs_CAPGAIN.Fields("Fig_s1_5").Value.ToString, 0) & "</Upto15Of6> ")
        sss_Dup.WriteLine("<Upto15Of9>" & rs_CAPGAIN.Fields("Fig_s1_1").Value.ToString & "</Upto15Of9> ")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & rs_CAPGAIN.Fields("Fig_s1_2").Value.ToString & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & rs_CAPGAIN.Fields("Fig_s1_3").Value.ToString & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & rs_CAPGAIN.Fields("Fig_s1_4").Value.ToString & "</Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")

        sss_Dup.WriteLine("</ShortTermUnder15Per>")
        sss_Dup.WriteLine(" <ShortTermUnder30Per>")
        sss_Dup.WriteLine(" <DateRange>")
        ' The 30-percent and DTAA rows are fixed zeros, while the applicable-rate and long-term
        ' rows read the matching Fig_s and Fig_l columns.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then sss_Dup.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        sss_Dup.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")

        sss_Dup.WriteLine("</ShortTermUnder30Per>")
        sss_Dup.WriteLine(" <ShortTermUnderAppRate>")
        sss_Dup.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then sss_Dup.WriteLine("<Upto15Of6>" & IIf(Val(rs_CAPGAIN.Fields("Fig_s1_c").Value.ToString & "") > 0, rs_CAPGAIN.Fields("Fig_s1_c").Value.ToString, 0) & "</Upto15Of6> ")
        sss_Dup.WriteLine("<Upto15Of9>" & rs_CAPGAIN.Fields("Fig_s1").Value.ToString & "</Upto15Of9> ")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & rs_CAPGAIN.Fields("Fig_s2").Value.ToString & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & rs_CAPGAIN.Fields("Fig_s3").Value.ToString & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & rs_CAPGAIN.Fields("Fig_s4").Value.ToString & " </Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")


        sss_Dup.WriteLine("</ShortTermUnderAppRate>")
        sss_Dup.WriteLine("<ShortTermUnderDTAARate>")
        sss_Dup.WriteLine(" <DateRange>")
        sss_Dup.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        sss_Dup.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")

        sss_Dup.WriteLine("</ShortTermUnderDTAARate>")
        sss_Dup.WriteLine(" <LongTermUnder10Per>")
        sss_Dup.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then sss_Dup.WriteLine("<Upto15Of6>" & IIf(Val(rs_CAPGAIN.Fields("Fig_l1_5").Value.ToString & "") > 0, rs_CAPGAIN.Fields("Fig_l1_5").Value.ToString, 0) & "</Upto15Of6> ")
        sss_Dup.WriteLine("<Upto15Of9>" & rs_CAPGAIN.Fields("Fig_l1_1").Value.ToString & "</Upto15Of9> ")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & rs_CAPGAIN.Fields("Fig_l1_2").Value.ToString & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & rs_CAPGAIN.Fields("Fig_l1_3").Value.ToString & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & rs_CAPGAIN.Fields("Fig_l1_4").Value.ToString & "</Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")
        sss_Dup.WriteLine("</LongTermUnder10Per>")
        sss_Dup.WriteLine(" <LongTermUnder20Per>")
        sss_Dup.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then sss_Dup.WriteLine("<Upto15Of6>" & IIf(Val(rs_CAPGAIN.Fields("Fig_l1_c").Value.ToString & "") > 0, rs_CAPGAIN.Fields("Fig_l1_c").Value.ToString, 0) & "</Upto15Of6> ")
        sss_Dup.WriteLine("<Upto15Of9>" & rs_CAPGAIN.Fields("Fig_l1").Value.ToString & "</Upto15Of9> ")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & rs_CAPGAIN.Fields("Fig_l2").Value.ToString & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & rs_CAPGAIN.Fields("Fig_l3").Value.ToString & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & rs_CAPGAIN.Fields("Fig_l4").Value.ToString & "</Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")
        sss_Dup.WriteLine("</LongTermUnder20Per>")
        sss_Dup.WriteLine("<LongTermUnderDTAARate>")
        sss_Dup.WriteLine(" <DateRange>")
        sss_Dup.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6> ")
        sss_Dup.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9> ")
        sss_Dup.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        sss_Dup.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        sss_Dup.WriteLine("<Up16Of3To31Of3>" & 0 & " </Up16Of3To31Of3> ")
        sss_Dup.WriteLine("</DateRange>")

        sss_Dup.WriteLine("</LongTermUnderDTAARate>")

        sss_Dup.WriteLine("</AccruOrRecOfCG>")
        sss_Dup.WriteLine("</ScheduleCG>")

        ' The ret_cgain recordset from the accrual section is still open here
        ' and must be closed before the object is reopened.
        If rs_CAPGAIN.State = ADODB.ObjectStateEnum.adStateOpen Then rs_CAPGAIN.Close()

        ' The txtmem text of LTCG112A rows is trimmed and written verbatim, in val(num1) order,
        ' after ScheduleCG closes. It is not escaped, so whatever it contains becomes part of the
        ' file as is.
        rs_CAPGAIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and type='LTCG112A' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs_CAPGAIN.RecordCount > 0 Then
            rs_CAPGAIN.MoveFirst()
            Do Until rs_CAPGAIN.EOF
                sss_Dup.WriteLine(Trim(rs_CAPGAIN.Fields("txtmem").Value & ""))
                rs_CAPGAIN.MoveNext()
            Loop
        End If
        rs_CAPGAIN.Close()
        Finally
        ' Closing the StreamWriter flushes it and also closes the FileStream beneath it.
        sss_Dup.Close()
        End Try

    End Sub

End Class

' Writes the ScheduleCGFor23 member of a JSON return as text, taking each figure for the client
' Glcode from efile rows (picked by type) and from ret_cgain over the shared connection con.
' SchCGJSON emits keys through _jsonWriter and braces through WriteJSON in one fixed order:
' short-term gains, long-term gains, deductions claimed, current-year loss set-off, accrual date
' ranges, then totals. The gain sections feed local buckets SummCg1 to SummCg5, and those buckets
' drive the set-off blocks. Net54F, CFIG1 to CFIG5 and GLVDAC are form-level values that are read
' or set here. Every comma is written by hand, so entries must stay in this order.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Two recordsets, RS and rsdeem, serve every query in turn. Each Open is paired with a Close
    ''' before the next Open on the same object. RS from the SaleofAssetNA query stays open across
    ''' several rsdeem queries, because its ret_cgain fields are read again further down.
    ''' </summary>
    Private Sub SchCGJSON()
        ' The five SummCg buckets match the set-off rates in the JSON: SummCg1 is the 15%
        ' short-term gain, SummCg2 the 30% short-term gain, SummCg3 the applicable-rate short-term
        ' gain, SummCg4 the 10% long-term gain and SummCg5 the 20% long-term gain. A negative
        ' bucket becomes a loss in InLossSetOff and LossRemainSetOff, and a positive one becomes
        ' CurrYearIncome. sumbal holds the Proviso112 capital gain and sumall the schedule total.
        Dim sumbal, sumall, Slump6, Slump5, SummCg1, SummCg2, SummCg3, SummCg4, SummCg5 As Double
        ' Slump2, Slump3, Slump4 and lumpum hold the PTIINC pass-through amounts. They are written
        ' as the PassThrIncNature 15%, applicable-rate, 112A and 20% figures, and Slump3 and
        ' lumpum are also taken off the other-assets figures. Slump5 and Slump6 hold the short-
        ' and long-term deemed-gain sums.
        Dim Slump1, Slump2, Slump3, Slump4, lumpum As Double
        ' Net54F is form-level, so it is reset here. It then collects the 54F deduction amounts
        ' from Cap2014_3, OLDCAP1 and the 112A row, and the DeducClaimDtlsUs54F loop draws it down
        ' to cap each AmtDeducted.
        Net54F = 0
        sumbal = 0
        sumall = 0
        Slump6 = 0
        Slump5 = 0
        SummCg1 = 0
        SummCg2 = 0
        SummCg3 = 0
        SummCg4 = 0
        SummCg5 = 0

        Dim RS As New ADODB.Recordset
        ' A client-side static cursor makes RecordCount the true row count, and every "RecordCount
        ' > 0" test below depends on that; ADO reports -1 for a forward-only server cursor.
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Slump1 = 0
        Slump2 = 0
        Slump3 = 0
        Slump4 = 0
        lumpum = 0
        ' Single quotes in Glcode are doubled so the code stays one SQL string literal. Only the
        ' first PTIINC row is read: num1 to num5 fill Slump1 to Slump4 and lumpum. With no row
        ' they all stay 0.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PTIINC'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            RS.MoveFirst()
            ' Val takes the leading number of the text, so an empty or non-numeric field gives 0
            ' rather than an error.
            Slump1 = Val(RS.Fields("num1").Value & "")
            Slump2 = Val(RS.Fields("num2").Value & "")
            Slump3 = Val(RS.Fields("num3").Value & "")
            Slump4 = Val(RS.Fields("num4").Value & "")
            lumpum = Val(RS.Fields("num5").Value & "")
        End If
        RS.Close()

        Dim rsdeem As New ADODB.Recordset
        rsdeem.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' A SUM with no GROUP BY returns one row even when no L_2015_DEEM row matches, with a Null
        ' total. The count test therefore passes, and Slump6 becomes 0 through Val. Slump6 is
        ' taken off the SaleofAssetNA figures and added back in TotalAmtDeemedLtcg.
        rsdeem.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsdeem.RecordCount > 0 Then
            rsdeem.MoveLast()
            Slump6 = Val(rsdeem.Fields("ttt").Value & "")
        End If
        rsdeem.Close()

        ' The same single-row sum is taken for S_2015_DEEM into Slump5. Slump5 is taken off the
        ' SaleOnOtherAssets consideration, balance and gain, and added into TotalAmtDeemedStcg.
        ' rsdeem can be reopened here only because it was closed just above.
        rsdeem.Open("select sum(num3) as [TTT] from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsdeem.RecordCount > 0 Then
            rsdeem.MoveLast()
            Slump5 = Val(rsdeem.Fields("ttt").Value & "")
        End If
        rsdeem.Close()

        ' Each key is written with a trailing colon, and its value object follows from WriteJSON.
        ' Inside an object every line ends with a comma except the last, and a closing brace
        ' carries the comma when another member follows.
        _jsonWriter.WriteLine(Chr(34) & "ScheduleCGFor23" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "ShortTermCapGainFor23" & Chr(34) & ":")
        WriteJSON("{")

        ' Nature of income under capital gain.
        SummCg3 = SummCg3 + LandCAP("S")

        ' Val of the first four characters of GlYear gives the year used for every schema switch.
        ' Text starting "2022" gives 2022, which passes both the 2021 and the 2022 tests. If
        ' GlYear does not start with digits, Val gives 0 and every year-gated block is left out.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            ' The short-term slump sale is always written with zeros. The two FMV keys are added
            ' only from 2022, and they end with commas because FullConsideration always follows.
            _jsonWriter.WriteLine(Chr(34) & "SlumpSaleInStcg" & Chr(34) & ":")
            WriteJSON("{")

            If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                _jsonWriter.WriteLine(Chr(34) & "FMV11UAEii" & Chr(34) & ":0,")
                _jsonWriter.WriteLine(Chr(34) & "FMV11UAEiii" & Chr(34) & ":0,")
            End If

            _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "NetWorthOfDivision" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":0")
            WriteJSON("},")
        End If

        ' EquityMFonSTT is written only when an NCAP1 row exists; with none, the whole key is left
        ' out. The first NCAP1 row supplies acquisition, improvement and transfer costs and the
        ' consideration. The first NCAP2 row supplies total deduction, balance, loss and capital
        ' gain. The array holds a single item with section code "1A".
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            rsdeem.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


            _jsonWriter.WriteLine(Chr(34) & "EquityMFonSTT" & Chr(34) & ":")
            WriteJSON("[")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "EquityMFonSTTDtls" & Chr(34) & ":")

            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "DeductSec48" & Chr(34) & ":")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "AquisitCost" & Chr(34) & ":" & Val(RS.Fields("txt2").Value & "") & ",")            ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "ImproveCost" & Chr(34) & ":" & Val(RS.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "ExpOnTrans" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "TotalDedn" & Chr(34) & ":" & Val(rsdeem.Fields("txt1").Value & ""))           ' add 1.3
            WriteJSON("},")

            _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":" & Val(RS.Fields("txt1").Value & "") & ",") ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":" & Val(rsdeem.Fields("txt2").Value & "") & ",")         ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "LossSec94of7Or94of8" & Chr(34) & ":" & Val(rsdeem.Fields("txt3").Value & "") & ",")  ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & Val(rsdeem.Fields("num1").Value & ""))
            ' The NCAP2 capital gain goes into the 15% short-term bucket, so a loss here lowers
            ' SummCg1 and can appear later as StclSetoff15Per.
            SummCg1 = SummCg1 + Val(rsdeem.Fields("num1").Value & "")

            WriteJSON("},")

            _jsonWriter.WriteLine(Chr(34) & "MFSectionCode" & Chr(34) & ":" & Chr(34) & "1A" & Chr(34))
            WriteJSON("}")
            WriteJSON("],")
            ' rsdeem is closed inside the branch because it is only opened there. RS is closed
            ' after End If because it was opened in both cases.
            rsdeem.Close()

        End If
        RS.Close()

        ' NRI
        _jsonWriter.WriteLine(Chr(34) & "NRITransacSec48Dtl" & Chr(34) & ":")
        WriteJSON("{")

        _jsonWriter.WriteLine(Chr(34) & "NRItaxSTTPaid" & Chr(34) & ":0,")       ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "NRItaxSTTNotPaid" & Chr(34) & ":0")     ' add 1.3
        WriteJSON("},")


        ' The NRI transaction and 115AD blocks carry no stored data. Every value is a fixed zero,
        ' written so the object keeps its full key set.
        _jsonWriter.WriteLine(Chr(34) & "NRISecur115AD" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DeductSec48" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "AquisitCost" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "ImproveCost" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "ExpOnTrans" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "TotalDedn" & Chr(34) & ":0")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "FullValueConsdRecvUnqshr" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "FairMrktValueUnqshr" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "FullValueConsdSec50CA" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "FullValueConsdOthUnqshr" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "LossSec94of7Or94of8" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":0")
        WriteJSON("},")


        ' The fields are read with no count check, through RowFieldVal: 0 when this code has no
        ' ret_cgain row. The same holds at the later ret_cgain opens before SaleofAssetNA and
        ' AccruOrRecOfCG.
        RS.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)


        ' SaleOnOtherAssets takes its cost, deduction, consideration and gain figures from the
        ' ret_cgain row opened above. The SHR_OTH efile row supplies the unquoted-share lines.
        _jsonWriter.WriteLine(Chr(34) & "SaleOnOtherAssets" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DeductSec48" & Chr(34) & ":")
        WriteJSON("{")


        _jsonWriter.WriteLine(Chr(34) & "AquisitCost" & Chr(34) & ":" & RowFieldVal(RS, "fig_609") & ",") ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "ImproveCost" & Chr(34) & ":" & RowFieldVal(RS, "fig_610") & ",")    ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "ExpOnTrans" & Chr(34) & ":" & RowFieldVal(RS, "fig_611") & ",")    ' add 1.3

        _jsonWriter.WriteLine(Chr(34) & "TotalDedn" & Chr(34) & ":" & RowFieldVal(RS, "fig_biv"))
        WriteJSON("},")

        ' With an SHR_OTH row, txt1 is written into the three unquoted-share fields, and txt2 less
        ' Slump3 into FullValueConsdOthUnqshr; for example, txt2 50000 and Slump3 8000 give 42000.
        ' Without the row the four fields are zeros, so the key set is the same either way.
        rsdeem.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsdeem.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdRecvUnqshr" & Chr(34) & ":" & Val(rsdeem.Fields("txt1").Value & "") & ",") ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "FairMrktValueUnqshr" & Chr(34) & ":" & Val(rsdeem.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdSec50CA" & Chr(34) & ":" & Val(rsdeem.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdOthUnqshr" & Chr(34) & ":" & (Val(rsdeem.Fields("txt2").Value & "") - Slump3) & ",")        ' add 1.3
        Else
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdRecvUnqshr" & Chr(34) & ":0,") ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "FairMrktValueUnqshr" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdSec50CA" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdOthUnqshr" & Chr(34) & ":0,")
        End If

        rsdeem.Close()

        ' & binds more loosely than minus, so the subtraction is done before the text is joined.
        ' fig_607 100000, Slump5 5000 and Slump3 8000 write "FullConsideration":87000. BalanceCG
        ' follows the same rule with fig_616.
        _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":" & RowFieldVal(RS, "fig_607") - Slump5 - Slump3 & ",") ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":" & RowFieldVal(RS, "fig_616") - Slump5 - Slump3 & ",")

        _jsonWriter.WriteLine(Chr(34) & "LossSec94of7Or94of8" & Chr(34) & ":" & RowFieldVal(RS, "fig_947") & ",")
        _jsonWriter.WriteLine(Chr(34) & "DeemedStcgOnAssets" & Chr(34) & ":" & RowFieldVal(RS, "fig_643") & ",")
        ' From 2021 an ExemptionOrDednUs54 object with a zero grand total is inserted before
        ' CapgainonAssets. Earlier years get no exemption key in this block.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine(Chr(34) & "ExemptionOrDednUs54" & Chr(34) & ":")  ' remove in next zalverix
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "ExemptionGrandTotal" & Chr(34) & ":0")
            WriteJSON("},")
        End If
        ' The written gain is fig_2f plus the deemed gain fig_643, less Slump5 and Slump3. With
        ' fig_2f 40000, fig_643 2000, Slump5 5000 and Slump3 8000 it is 29000.
        _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & RowFieldVal(RS, "fig_2f") + RowFieldVal(RS, "fig_643") - Slump5 - Slump3)
        WriteJSON("},")
        ' The applicable-rate bucket receives fig_2f here, and fig_643 and fig_3255 a few lines
        ' below, on top of LandCAP("S"). SummCg3 is thus built from the ret_cgain figures without
        ' the Slump reductions used in the written values.
        SummCg3 = SummCg3 + RowFieldVal(RS, "fig_2f")


        ' TotalAmtDeemedStcg adds back the S_2015_DEEM sum that was taken off the other-assets
        ' lines, so that amount is reported in this total instead.
        _jsonWriter.WriteLine(Chr(34) & "TotalAmtDeemedStcg" & Chr(34) & ":" & RowFieldVal(RS, "fig_3255") + Slump5 & ",")
        ' The pass-through total is split into its parts. Slump2 3000 and Slump3 8000 give
        ' PassThrIncNatureSTCG 11000, with 3000 under 15% and 8000 under the applicable rate; the
        ' 30% part is always 0.
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureSTCG" & Chr(34) & ":" & Slump2 + Slump3 & ",")
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureSTCG15Per" & Chr(34) & ":" & Slump2 & ",")
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureSTCG30Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureSTCGAppRate" & Chr(34) & ":" & Slump3 & ",")
        _jsonWriter.WriteLine(Chr(34) & "TotalAmtNotTaxUsDTAAStcg" & Chr(34) & ":0,") 'add 1.3
        _jsonWriter.WriteLine(Chr(34) & "TotalAmtTaxUsDTAAStcg" & Chr(34) & ":0,") 'add 1.3
        ' TotalSTCG is the stored fig_3260, not a sum of the lines above, so it changes only when
        ' ret_cgain changes. It is the last key of ShortTermCapGainFor23, hence no comma.
        _jsonWriter.WriteLine(Chr(34) & "TotalSTCG" & Chr(34) & ":" & RowFieldVal(RS, "fig_3260") & "")
        SummCg3 = SummCg3 + RowFieldVal(RS, "fig_643") + RowFieldVal(RS, "fig_3255")
        ' RS is closed before the long-term section reopens it for CG_2014_B.
        RS.Close()
        WriteJSON("},")


        ' LongTermCapGain23 follows the same pattern. LandCAP("L") starts the 20% bucket, then
        ' each sub-block writes its figures and adds its capital gain to SummCg4 or SummCg5.
        _jsonWriter.WriteLine(Chr(34) & "LongTermCapGain23" & Chr(34) & ":")
        WriteJSON("{")
        ' Nature of income under capital gain.
        SummCg5 = SummCg5 + LandCAP("L")

        ' The long-term slump sale appears only from 2021. With a CG_2014_B row, txt17 feeds the
        ' consideration (and both FMV keys from 2022), txt18 the net worth, txt19 the balance and
        ' txt20 the exemption total. date1 is read as a number for the capital gain. Without the
        ' row, a zero block is written.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RS.RecordCount > 0 Then
                _jsonWriter.WriteLine(Chr(34) & "SlumpSaleInLtcg" & Chr(34) & ":")
                WriteJSON("{")

                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    _jsonWriter.WriteLine(Chr(34) & "FMV11UAEii" & Chr(34) & ":" & Val(RS.Fields("txt17").Value & "") & ",")
                    _jsonWriter.WriteLine(Chr(34) & "FMV11UAEiii" & Chr(34) & ":" & Val(RS.Fields("txt17").Value & "") & ",")
                End If

                _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":" & Val(RS.Fields("txt17").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "NetWorthOfDivision" & Chr(34) & ":" & Val(RS.Fields("txt18").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "SlumpBalance" & Chr(34) & ":" & Val(RS.Fields("txt19").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2021 Then
                    _jsonWriter.WriteLine(Chr(34) & "ExemptionOrDednUs54" & Chr(34) & ":")  ' remove in next zalverix 
                    WriteJSON("{")
                    _jsonWriter.WriteLine(Chr(34) & "ExemptionGrandTotal" & Chr(34) & ":" & Val(RS.Fields("txt20").Value & "") & "")
                    WriteJSON("},")
                Else
                    _jsonWriter.WriteLine(Chr(34) & "DeductionUnderSec54" & Chr(34) & ":" & Val(RS.Fields("txt20").Value & "") & ",")
                End If
                _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & Val(RS.Fields("date1").Value & "") & "")
                WriteJSON("},")
                ' date1 is passed through Val, so only a numeric prefix counts. The gain joins the
                ' 20% long-term bucket.
                SummCg5 = SummCg5 + Val(RS.Fields("date1").Value & "")
            Else
                ' Without a CG_2014_B row the block still appears, with DeductionUnderSec54 zero
                ' in place of the exemption object.
                _jsonWriter.WriteLine(Chr(34) & "SlumpSaleInLtcg" & Chr(34) & ":")
                WriteJSON("{")

                If Val(Mid(GlYear, 1, 4)) >= 2022 Then
                    _jsonWriter.WriteLine(Chr(34) & "FMV11UAEii" & Chr(34) & ":0,")
                    _jsonWriter.WriteLine(Chr(34) & "FMV11UAEiii" & Chr(34) & ":0,")
                End If

                _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":0,")
                _jsonWriter.WriteLine(Chr(34) & "NetWorthOfDivision" & Chr(34) & ":0,")
                _jsonWriter.WriteLine(Chr(34) & "SlumpBalance" & Chr(34) & ":0,")
                _jsonWriter.WriteLine(Chr(34) & "DeductionUnderSec54" & Chr(34) & ":0,")
                _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":0")
                WriteJSON("},")
            End If
            RS.Close()
        End If

        ' With no Cap2014_3 row the block is written with zeros. Its num7 is added to Net54F,
        ' which later caps the 54F deductions.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        _jsonWriter.WriteLine(Chr(34) & "SaleofBondsDebntr" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DeductSec48" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "AquisitCost" & Chr(34) & ":" & RowFieldVal(RS, "num2") & ",")
        _jsonWriter.WriteLine(Chr(34) & "ImproveCost" & Chr(34) & ":" & RowFieldVal(RS, "num3") & ",")
        _jsonWriter.WriteLine(Chr(34) & "ExpOnTrans" & Chr(34) & ":" & RowFieldVal(RS, "num4") & ",")
        _jsonWriter.WriteLine(Chr(34) & "TotalDedn" & Chr(34) & ":" & RowFieldVal(RS, "num5"))
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":" & RowFieldVal(RS, "num1") & ",") 'add 1.3
        _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":" & RowFieldVal(RS, "num6") & ",")
        _jsonWriter.WriteLine(Chr(34) & "DeductionUs54F" & Chr(34) & ":" & RowFieldVal(RS, "num7") & ",")
        ' The Cap2014_3 54F amount raises the cap that the DeducClaimDtlsUs54F loop applies.
        Net54F = Net54F + RowFieldVal(RS, "num7")
        _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & RowFieldVal(RS, "num8"))

        ' The Cap2014_3 gain goes to the 20% long-term bucket.
        SummCg5 = SummCg5 + RowFieldVal(RS, "num8")
        WriteJSON("},")
        RS.Close()

        ' Proviso112Applicable is written only when an OLDCAP1 row exists. Acquisition cost txt2
        ' is also the total deduction, with improvement and transfer costs fixed at 0. BalanceCG
        ' is txt1 less txt2: a consideration of 200000 and a cost of 150000 give 50000.
        rsdeem.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'OLDCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsdeem.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "Proviso112Applicable" & Chr(34) & ":")
            WriteJSON("[")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "Proviso112Applicabledtls" & Chr(34) & ":")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "DeductSec48" & Chr(34) & ":")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "AquisitCost" & Chr(34) & ":" & Val(rsdeem.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "ImproveCost" & Chr(34) & ":0,")  ' remove 1.3
            _jsonWriter.WriteLine(Chr(34) & "ExpOnTrans" & Chr(34) & ":0,")   ' remove 1.3
            _jsonWriter.WriteLine(Chr(34) & "TotalDedn" & Chr(34) & ":" & Val(rsdeem.Fields("txt2").Value & "") & "")
            WriteJSON("},")

            _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":" & Val(rsdeem.Fields("txt1").Value & "") & ",") 'add 1.3
            _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":" & Val(rsdeem.Fields("txt1").Value & "") - Val(rsdeem.Fields("txt2").Value & "") & ",") ' change 1.3
            _jsonWriter.WriteLine(Chr(34) & "DeductionUs54F" & Chr(34) & ":" & Val(rsdeem.Fields("txt3").Value & "") & ",")
            ' The OLDCAP1 54F amount joins Net54F.
            Net54F = Net54F + Val(rsdeem.Fields("txt3").Value & "")
            _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & Val(rsdeem.Fields("txt4").Value & "") & "")
            WriteJSON("},")
            _jsonWriter.WriteLine(Chr(34) & "Proviso112SectionCode" & Chr(34) & ":" & Chr(34) & "22" & Chr(34))
            ' sumbal takes the gain from the first OLDCAP1 row only. It stays out of the buckets
            ' and is added separately to TotalLTCG, sumall and the 10% CurrYearIncome. With no row
            ' it stays 0.
            sumbal = Val(rsdeem.Fields("txt4").Value & "")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rsdeem.Close()

        ' Here the 112A block checks the count itself and reads fields directly; with no ret_cgain
        ' row it writes zeros. fig_3d is added to Net54F, and the gain fig_3e to the 10% long-term
        ' bucket.
        RS.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount = 0 Then
            _jsonWriter.WriteLine(Chr(34) & "SaleOfEquityShareUs112A" & Chr(34) & ":")
            WriteJSON("{")


            _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "DeductionUs54F" & Chr(34) & ":0,") ' add 1.3
            _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":0")
            WriteJSON("},")


        Else
            _jsonWriter.WriteLine(Chr(34) & "SaleOfEquityShareUs112A" & Chr(34) & ":")
            WriteJSON("{")

            _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":" & Val(RS.Fields("fig_3365").Value & "") & ",")

            _jsonWriter.WriteLine(Chr(34) & "DeductionUs54F" & Chr(34) & ":" & Val(RS.Fields("fig_3d").Value & "") & ",") 'add 1.3
            Net54F = Net54F + Val(RS.Fields("fig_3d").Value & "")
            _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & Val(RS.Fields("fig_3e").Value & ""))
            SummCg4 = SummCg4 + Val(RS.Fields("fig_3e").Value & "")
            WriteJSON("},")


        End If
        RS.Close()

        'FOREIGN INCOME 
        _jsonWriter.WriteLine(Chr(34) & "NRIProvisoSec48" & Chr(34) & ":")
        ' The NRI proviso, NRI 112A and foreign-asset blocks are all fixed zeros.
        WriteJSON("{")


        _jsonWriter.WriteLine(Chr(34) & "LTCGWithoutBenefit" & Chr(34) & ":0,") 'add 1.3
        _jsonWriter.WriteLine(Chr(34) & "DeductionUs54F" & Chr(34) & ":0,") 'add 1.3
        _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":0")
        WriteJSON("},")


        _jsonWriter.WriteLine(Chr(34) & "NRISaleOfEquityShareUs112A" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":0,")    ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "DeductionUs54F" & Chr(34) & ":0,") ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":0")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "NRISaleofForeignAsset" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "SaleonSpecAsset" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "DednSpecAssetus115" & Chr(34) & ":0,")    ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "BalonSpeciAsset" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "SaleOtherSpecAsset" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "DednOtherSpecAssetus115" & Chr(34) & ":0,")  ' add 1.3
        _jsonWriter.WriteLine(Chr(34) & "BalOtherthanSpecAsset" & Chr(34) & ":0")
        WriteJSON("},")

        ' This ret_cgain recordset stays open until the TotalLTCG line, because fig_3385, fig_3390
        ' and fig_3400 are read after the L_2015_DEEM queries. Those queries use rsdeem, so RS
        ' must not be closed or reused before then.
        RS.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        _jsonWriter.WriteLine(Chr(34) & "SaleofAssetNA" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DeductSec48" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "AquisitCost" & Chr(34) & ":" & RowFieldVal(RS, "fig_659") & ",")
        _jsonWriter.WriteLine(Chr(34) & "ImproveCost" & Chr(34) & ":" & RowFieldVal(RS, "fig_660") & ",")
        _jsonWriter.WriteLine(Chr(34) & "ExpOnTrans" & Chr(34) & ":" & RowFieldVal(RS, "fig_661") & ",")
        _jsonWriter.WriteLine(Chr(34) & "TotalDedn" & Chr(34) & ":" & RowFieldVal(RS, "fig_2biv"))
        WriteJSON("},")


        ' The second SHR_OTH read uses txt3 for the three unquoted-share fields, and txt4 less
        ' lumpum for the other-share consideration.
        rsdeem.Open("select * from efile  where code  = '" & Replace(Trim(Glcode), "'", "''") & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsdeem.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdRecvUnqshr" & Chr(34) & ":" & Val(rsdeem.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "FairMrktValueUnqshr" & Chr(34) & ":" & Val(rsdeem.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdSec50CA" & Chr(34) & ":" & Val(rsdeem.Fields("txt3").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdOthUnqshr" & Chr(34) & ":" & (Val(rsdeem.Fields("txt4").Value & "")) - lumpum & ",")
        Else
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdRecvUnqshr" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "FairMrktValueUnqshr" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdSec50CA" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "FullValueConsdOthUnqshr" & Chr(34) & ":0,")
        End If

        rsdeem.Close()

        ' FullConsideration, BalanceCG and CapgainonAssets of SaleofAssetNA each have Slump6 and
        ' lumpum taken off. fig_657 300000 with Slump6 10000 and lumpum 20000 writes 270000.
        _jsonWriter.WriteLine(Chr(34) & "FullConsideration" & Chr(34) & ":" & RowFieldVal(RS, "fig_657") - Slump6 - lumpum & ",")
        _jsonWriter.WriteLine(Chr(34) & "BalanceCG" & Chr(34) & ":" & RowFieldVal(RS, "fig_666") - Slump6 - lumpum & ",") ' add 1.3

        ' FillExDetJSON(5) is called between BalanceCG and CapgainonAssets, so whatever it writes
        ' falls inside SaleofAssetNA at that point.
        FillExDetJSON(5)

        _jsonWriter.WriteLine(Chr(34) & "CapgainonAssets" & Chr(34) & ":" & RowFieldVal(RS, "fig_2e") - Slump6 - lumpum)

        ' The bucket takes fig_2e without the Slump6 and lumpum reduction applied to the written
        ' gain.
        SummCg5 = SummCg5 + RowFieldVal(RS, "fig_2e")

        WriteJSON("},")

        Dim str As String = ""
        ' The L_2015_DEEM query is opened once to test for rows, closed, then reopened ordered by
        ' num1 to walk the rows. The Close after End If matches whichever open is current, in both
        ' branches.
        rsdeem.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rsdeem.RecordCount > 0 Then
            rsdeem.Close()
            _jsonWriter.WriteLine(Chr(34) & "UnutilizedLtcgFlag" & Chr(34) & ":" & Chr(34) & "Y" & Chr(34) & ",")
            _jsonWriter.WriteLine(Chr(34) & "UnutilizedCg" & Chr(34) & ":")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "UnutilizedCgPrvYrDtls" & Chr(34) & ":")
            WriteJSON("[")

            rsdeem.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            rsdeem.MoveFirst()
            Do While Not rsdeem.EOF
                ' str is empty for the first object and "," after it, so the separator goes before
                ' every object but the first. Three rows give "{", ",{", ",{".
                WriteJSON(str & "{")
                ' txt1 and txt2 are written as JSON strings exactly as stored.
                _jsonWriter.WriteLine(Chr(34) & "PrvYrInWhichAsstTrnsfrd" & Chr(34) & ":" & Chr(34) & rsdeem.Fields("txt1").Value & "" & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "SectionClmd" & Chr(34) & ":" & Chr(34) & rsdeem.Fields("txt2").Value & "" & Chr(34) & ",")
                ' YrInWhichAssetAcq is written only when txt3 has text. Its first four characters
                ' are used, so a longer value is cut to four.
                If Mid(rsdeem.Fields("txt3").Value & "", 1, 4) <> "" Then _jsonWriter.WriteLine(Chr(34) & "YrInWhichAssetAcq" & Chr(34) & ":" & Chr(34) & Mid(rsdeem.Fields("txt3").Value & "", 1, 4) & Chr(34) & ",")

                _jsonWriter.WriteLine(Chr(34) & "AmtUtilized" & Chr(34) & ":" & Val(rsdeem.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtUnutilized" & Chr(34) & ":" & Val(rsdeem.Fields("num3").Value & "") & "")
                WriteJSON("}")
                rsdeem.MoveNext()
                str = ","
            Loop
            WriteJSON("]")
            WriteJSON("},")

        Else
            _jsonWriter.WriteLine(Chr(34) & "UnutilizedLtcgFlag" & Chr(34) & ":" & Chr(34) & "N" & Chr(34) & ",")
        End If
        rsdeem.Close()

        ' AmtDeemedLtcg is optional and is left out unless fig_3385 is positive.
        ' TotalAmtDeemedLtcg is always written, as fig_3385 plus Slump6.
        If RowFieldVal(RS, "fig_3385") > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "AmtDeemedLtcg" & Chr(34) & ":" & RowFieldVal(RS, "fig_3385") & ",")
        End If

        _jsonWriter.WriteLine(Chr(34) & "TotalAmtDeemedLtcg" & Chr(34) & ":" & RowFieldVal(RS, "fig_3385") + Slump6 & ",")   ' add 1.3 slump6
        ' Slump4 5000 and lumpum 20000 give PassThrIncNatureLTCG 25000, split into 5000 under 112A
        ' and 20000 at 20%.
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureLTCG" & Chr(34) & ":" & Slump4 + lumpum & ",")
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureLTCGUs112A" & Chr(34) & ":" & Slump4 & ",")
        _jsonWriter.WriteLine(Chr(34) & "PassThrIncNatureLTCG20Per" & Chr(34) & ":" & lumpum & ",")
        _jsonWriter.WriteLine(Chr(34) & "TotalAmtNotTaxUsDTAALtcg" & Chr(34) & ":0,")  'add 1.3
        _jsonWriter.WriteLine(Chr(34) & "TotalAmtTaxUsDTAALtcg" & Chr(34) & ":0,")  'add 1.3
        ' These bucket updates come after every gain line and before any set-off block. The 112A
        ' pass-through joins the 10% bucket, the 15% short-term pass-through Slump2 joins SummCg1,
        ' and fig_3385 joins the 20% bucket.
        SummCg4 = SummCg4 + Slump4
        SummCg1 = SummCg1 + Slump2
        SummCg5 = SummCg5 + RowFieldVal(RS, "fig_3385")
        ' TotalLTCG is fig_3390 plus sumbal, and sumall is fig_3400 plus sumbal. sumall is used
        ' only at the end, for the schedule total.
        _jsonWriter.WriteLine(Chr(34) & "TotalLTCG" & Chr(34) & ":" & RowFieldVal(RS, "fig_3390") + sumbal & "")  ' 1.3
        sumall = RowFieldVal(RS, "fig_3400") + sumbal
        RS.Close()
        WriteJSON("},")

        ' ny1 sums AmtDeducted across all six deduction sections for TotDeductClaim.
        Dim ny1 As Double = 0
        _jsonWriter.WriteLine(Chr(34) & "DeducClaimInfo" & Chr(34) & ":")
        WriteJSON("{")

        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Each Cap2014_4 query picks one section by txt1. A section with no rows writes no key at
        ' all.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim R7, R8, R9, R10, R11, R12, R13, R14, R15 As Double
        If RS.RecordCount > 0 Then

            ' From 2024, exactly two section-54 rows are merged into one object when some row has
            ' a nonzero num2 and some row a nonzero num3. Row A (num2 400000, num1 400000) and row
            ' B (num3 100000, num1 100000) give one entry: CostofNewResHouse 400000, AmtDeposited
            ' 100000, AmtDeducted 500000. Otherwise control goes to std, and each row becomes its
            ' own entry.
            If RS.RecordCount = 2 And Val(Mid(GlYear, 1, 4)) >= 2024 Then
                Dim f1key As Boolean = False
                Dim f2key As Boolean = False
                Dim ot As Double = 0
                RS.MoveFirst()
                Do While Not RS.EOF
                    If Val(RS.Fields("num2").Value & "") <> 0 Then f1key = True
                    If Val(RS.Fields("num3").Value & "") <> 0 Then f2key = True
                    RS.MoveNext()
                Loop

                If f1key And f2key Then
                    _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54" & Chr(34) & ":")
                    WriteJSON("[")
                    RS.MoveFirst()
                    WriteJSON("{")
                    ' DateofTransfer is taken from the first row only. Each row's key lines end in
                    ' commas because AmtDeducted, the summed num1, closes the object.
                    _jsonWriter.WriteLine(Chr(34) & "DateofTransfer" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")
                    Do While Not RS.EOF
                        If Val(RS.Fields("num2").Value & "") <> 0 Then _jsonWriter.WriteLine(Chr(34) & "CostofNewResHouse" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                        If Val(RS.Fields("num3").Value & "") <> 0 Then _jsonWriter.WriteLine(Chr(34) & "AmtDeposited" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") & ",")
                        ' txt2 is the purchase date for a row with a positive num2. For a row with
                        ' a positive num3 it is the deposit date, with txt5 and txt6 as account
                        ' and IFSC.
                        If Val(RS.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine(Chr(34) & "DateofPurchase" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                        If Val(RS.Fields("num3").Value & "") > 0 Then
                            _jsonWriter.WriteLine(Chr(34) & "DepositDate" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                            _jsonWriter.WriteLine(Chr(34) & "AccountNo" & Chr(34) & ":" & Chr(34) & RS.Fields("txt5").Value & "" & Chr(34) & ",")
                            _jsonWriter.WriteLine(Chr(34) & "IFSC" & Chr(34) & ":" & Chr(34) & RS.Fields("txt6").Value & "" & Chr(34) & ",")
                        End If
                        ot = ot + Val(RS.Fields("num1").Value & "")
                        ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                        RS.MoveNext()
                    Loop
                    _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & ot & "")
                    WriteJSON("}")
                    WriteJSON("],")
                Else
                    GoTo std
                End If

                ' After the merged entry, GoTo STD1 skips the per-row list. std is reached either
                ' by the GoTo above or directly when the two-row test fails.
                GoTo STD1
            End If
std:
            _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54" & Chr(34) & ":")
            WriteJSON("[")
            RS.MoveFirst()
            ' Each row becomes one object. The cursor is advanced before the brace is chosen, so
            ' the last row closes with "}" and the rest with "},".
            Do While Not RS.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine(Chr(34) & "DateofTransfer" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "CostofNewResHouse" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtDeposited" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") & ",")
                ' Before 2024 DateofPurchase is always written; from 2024 only for a row with a
                ' positive num2. A row with a positive num3 gets deposit date, account and IFSC
                ' instead. For 2024, num2 0 and num3 50000 write DepositDate, AccountNo and IFSC
                ' but no DateofPurchase.
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(RS.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine(Chr(34) & "DateofPurchase" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(RS.Fields("num3").Value & "") > 0 Then  ' AY:2024
                    _jsonWriter.WriteLine(Chr(34) & "DepositDate" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "AccountNo" & Chr(34) & ":" & Chr(34) & RS.Fields("txt5").Value & "" & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "IFSC" & Chr(34) & ":" & Chr(34) & RS.Fields("txt6").Value & "" & Chr(34) & ",")
                End If
                _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Val(RS.Fields("num1").Value & ""))
                ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                RS.MoveNext()
                If RS.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If

            Loop
            WriteJSON("],")
        End If


' STD1 is reached from every path, including an empty result, so the single Close here always
' matches the open above.
STD1:
        RS.Close()

        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Section 54B uses the same row layout as 54, with CostofNewAgriLand for num2 and
        ' AmtDeposited written after the deposit details.
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54B" & Chr(34) & ":")
            WriteJSON("[")
            RS.MoveFirst()
            Do While Not RS.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine(Chr(34) & "DateofTransfer" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")

                _jsonWriter.WriteLine(Chr(34) & "CostofNewAgriLand" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(RS.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine(Chr(34) & "DateofPurchase" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(RS.Fields("num3").Value & "") > 0 Then  ' AY:2024
                    _jsonWriter.WriteLine(Chr(34) & "DepositDate" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "AccountNo" & Chr(34) & ":" & Chr(34) & RS.Fields("txt5").Value & "" & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "IFSC" & Chr(34) & ":" & Chr(34) & RS.Fields("txt6").Value & "" & Chr(34) & ",")
                End If
                _jsonWriter.WriteLine(Chr(34) & "AmtDeposited" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & "")
                ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                RS.MoveNext()
                If RS.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        RS.Close()

        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54D' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Section 54D uses txt4 as the acquisition date and has no year-dependent fields.
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54D" & Chr(34) & ":")
            WriteJSON("[")
            RS.MoveFirst()
            Do While Not RS.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine(Chr(34) & "DateofAcquisition" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "CostofNewLandBuilding" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "DateofPurchase" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & "")
                ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                RS.MoveNext()
                If RS.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        RS.Close()

        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Section 54EC writes num2 as the amount invested and txt2 as its date.
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54EC" & Chr(34) & ":")
            WriteJSON("[")
            RS.MoveFirst()
            Do While Not RS.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine(Chr(34) & "DateofTransfer" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtInvested" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "DateofInvestment" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & "")
                ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                RS.MoveNext()
                If RS.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        RS.Close()

        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Section 54F rows use the same date rules as section 54, but each AmtDeducted is capped
        ' by what is left in Net54F.
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54F" & Chr(34) & ":")
            WriteJSON("[")
            RS.MoveFirst()
            Do While Not RS.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine(Chr(34) & "DateofTransfer" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "CostofNewResHouse" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtDeposited" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(RS.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine(Chr(34) & "DateofPurchase" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(RS.Fields("num3").Value & "") > 0 Then  ' AY:2024
                    _jsonWriter.WriteLine(Chr(34) & "DepositDate" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "AccountNo" & Chr(34) & ":" & Chr(34) & RS.Fields("txt5").Value & "" & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "IFSC" & Chr(34) & ":" & Chr(34) & RS.Fields("txt6").Value & "" & Chr(34) & ",")
                End If
                ' If the remaining Net54F exceeds num1, the full num1 is written; otherwise Net54F
                ' itself is written. With Net54F 300000 and rows of 200000 and 150000, the first
                ' writes 200000 and leaves 100000, and the second writes 100000 and leaves 0. Any
                ' later row then writes 0. A row equal to the remainder takes the else branch but
                ' writes the same amount.
                If Net54F - Val(RS.Fields("num1").Value & "") > 0 Then
                    _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & "")
                    ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                Else
                    _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Net54F & "")
                    ny1 = ny1 + Net54F
                End If
                ' Net54F never goes below 0. Being form-level, it keeps the leftover after this
                ' method returns.
                Net54F = Net54F - Val(RS.Fields("num1").Value & "")
                If Net54F < 0 Then Net54F = 0
                RS.MoveNext()
                If RS.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        RS.Close()

        ' Section 54G uses the same layout as 54F, but with CostofNewAsset and no cap.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'Cap2014_4' and txt1='54G' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic) ' Remove for AY 2022
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "DeducClaimDtlsUs54G" & Chr(34) & ":")
            WriteJSON("[")
            RS.MoveFirst()
            Do While Not RS.EOF
                WriteJSON("{")
                _jsonWriter.WriteLine(Chr(34) & "DateofTransfer" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt4").Value & "") & Chr(34) & ",")
                _jsonWriter.WriteLine(Chr(34) & "CostofNewAsset" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine(Chr(34) & "AmtDeposited" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(RS.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine(Chr(34) & "DateofPurchase" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And Val(RS.Fields("num3").Value & "") > 0 Then  ' AY:2024
                    _jsonWriter.WriteLine(Chr(34) & "DepositDate" & Chr(34) & ":" & Chr(34) & MdaDate(RS.Fields("txt2").Value & "") & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "AccountNo" & Chr(34) & ":" & Chr(34) & RS.Fields("txt5").Value & "" & Chr(34) & ",")
                    _jsonWriter.WriteLine(Chr(34) & "IFSC" & Chr(34) & ":" & Chr(34) & RS.Fields("txt6").Value & "" & Chr(34) & ",")
                End If
                _jsonWriter.WriteLine(Chr(34) & "AmtDeducted" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & "")
                ny1 = ny1 + Val(RS.Fields("num1").Value & "")
                RS.MoveNext()
                If RS.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        RS.Close()

        ' TotDeductClaim holds the capped 54F amounts, not the raw num1 values.
        _jsonWriter.WriteLine(Chr(34) & "TotDeductClaim" & Chr(34) & ":" & ny1)
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "CurrYrLosses" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "InLossSetOff" & Chr(34) & ":")
        WriteJSON("{")


        ' Each loss field is the magnitude of a negative bucket, and 0 otherwise: SummCg3 -25000
        ' writes StclSetoffAppRate 25000. The DTAA fields are always 0.
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":" & IIf(SummCg1 < 0, (SummCg1) * -1, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":" & IIf(SummCg2 < 0, (SummCg2) * -1, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":" & IIf(SummCg3 < 0, (SummCg3) * -1, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff10Per" & Chr(34) & ":" & IIf(SummCg4 < 0, (SummCg4) * -1, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff20Per" & Chr(34) & ":" & IIf(SummCg5 < 0, (SummCg5) * -1, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0")
        WriteJSON("},")

        ' R7 to R11 total the losses set off at 15%, 30%, applicable rate, 10% long term and 20%
        ' long term across the blocks below. They feed TotLossSetOff and LossRemainSetOff.
        R7 = 0
        R8 = 0
        R9 = 0
        R10 = 0
        R11 = 0
        _jsonWriter.WriteLine(Chr(34) & "InStcg15Per" & Chr(34) & ":")
        WriteJSON("{")
        ' CurrYearIncome is the positive part of SummCg1. A negative bucket writes 0 here and
        ' shows as a loss in InLossSetOff.
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":" & IIf(SummCg1 > 0, SummCg1, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
        ' BCap2014_1 num3 is the applicable-rate loss set off against the 15% gain, and it is
        ' added to R9.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") & ",")
            R9 = R9 + Val(RS.Fields("num3").Value & "")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            ' The 15% gain after set-off is the positive bucket less the applicable-rate loss
            ' taken from BCap2014_1 num3. With no row, the positive bucket is written.
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg1 > 0, SummCg1, 0) - Val(RS.Fields("num3").Value & ""))  ' change 1.3
            CFIG1 = IIf(SummCg1 > 0, SummCg1, 0) - Val(RS.Fields("num3").Value & "")  ' change 1.3
        Else
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg1 > 0, SummCg1, 0))
        End If
        RS.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "InStcg30Per" & Chr(34) & ":")
        WriteJSON("{")
        ' SummCg2 is not added to anywhere in this method, so this block writes 0 throughout and
        ' CFIG2 becomes 0.
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":" & IIf(SummCg2 > 0, SummCg2, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg2 > 0, SummCg2, 0))
        CFIG2 = IIf(SummCg2 > 0, SummCg2, 0)
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "InStcgAppRate" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":" & IIf(SummCg3 > 0, SummCg3, 0) & ",")
        ' BCap2014_3 num1 is the 15% loss set off against the applicable-rate gain, and it is
        ' added to R7. CurrYrCapGain is the positive bucket less that amount: SummCg3 60000 and
        ' num1 15000 give 45000.
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") & ",")
            R7 = R7 + Val(RS.Fields("num1").Value & "")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg3 > 0, SummCg3, 0) - Val(RS.Fields("num1").Value & ""))  ' change 1.3
            CFIG3 = IIf(SummCg3 > 0, SummCg3, 0) - Val(RS.Fields("num1").Value & "")  ' change 1.3
        Else
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg3 > 0, SummCg3, 0))
        End If
        RS.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "InStcgDTAARate" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":0")
        WriteJSON("},")


        ' R12 to R14 move short-term set-off from the 20% long-term block to the 10% one. They are
        ' filled only when all of these hold: the year is 2024 or later, sumbal is positive, a
        ' long-term bucket is positive, a BCap2014_5 row exists and SummCg5 is 0 or below.
        ' Otherwise they stay 0, and both blocks use their rows unchanged.
        R12 = 0
        R13 = 0
        R14 = 0
        R15 = 0

        If Val(Mid(GlYear, 1, 4)) >= 2024 And sumbal > 0 And (SummCg4 > 0 Or SummCg5 > 0) Then

            RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If RS.RecordCount > 0 Then
                If SummCg5 <= 0 Then
                    ' For example, BCap2014_5 num1 40000 gives R12 40000. The 10% block then
                    ' writes StclSetoff15Per as BCap2014_4 num1 plus 40000, and the 20% block
                    ' writes 40000 less 40000, which is 0.
                    R12 = Val(RS.Fields("num1").Value & "")
                    R13 = Val(RS.Fields("num2").Value & "")
                    R14 = Val(RS.Fields("num3").Value & "")
                End If
            End If
            RS.Close()


        End If
        _jsonWriter.WriteLine(Chr(34) & "InLtcg10Per" & Chr(34) & ":")  ' page 4
        WriteJSON("{")
        ' The 10% income includes sumbal. SummCg4 -3000 and sumbal 5000 write 5000, because the
        ' negative bucket counts as 0.
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":" & IIf(SummCg4 > 0, SummCg4, 0) + sumbal & ",")
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") + R12 & "" & ",")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") + R13 & "" & ",")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") + R14 & "" & ",")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOff20Per" & Chr(34) & ":" & Val(RS.Fields("num5").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0,")
            ' R7 to R9 take the raw BCap2014_4 values without R12 to R14, and the 20% block below
            ' adds the raw BCap2014_5 values. An amount moved between blocks is therefore counted
            ' once in TotLossSetOff.
            R7 = R7 + Val(RS.Fields("num1").Value & "")
            R8 = R8 + Val(RS.Fields("num2").Value & "")
            R9 = R9 + Val(RS.Fields("num3").Value & "")
            R11 = R11 + Val(RS.Fields("num5").Value & "")
            ' The gain after set-off is income plus sumbal, less the three short-term set-offs
            ' (including R12 to R14) and the 20% loss num5. Income 100000 plus sumbal 5000, less
            ' 10000, 0, 5000 and 20000, gives 70000. CFIG4 takes the same deductions from the
            ' positive SummCg4, without sumbal.
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg4 > 0, SummCg4, 0) + sumbal - (Val(RS.Fields("num1").Value & "") + R12) - (Val(RS.Fields("num2").Value & "") + R13) - (Val(RS.Fields("num3").Value & "") + R14) - Val(RS.Fields("num5").Value & ""))  ' change 1.3
            CFIG4 = IIf(SummCg4 > 0, SummCg4, 0) - (Val(RS.Fields("num1").Value & "") + R12) - (Val(RS.Fields("num2").Value & "") + R13) - (Val(RS.Fields("num3").Value & "") + R14) - Val(RS.Fields("num5").Value & "")
        Else
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOff20Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg4 > 0, SummCg4, 0) + sumbal)
        End If
        RS.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "InLtcg20Per" & Chr(34) & ":")
        WriteJSON("{")
        ' The 20% block sets off BCap2014_5 num1 to num3 less R12 to R14, and the 10% loss num4;
        ' R10 takes num4.
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":" & IIf(SummCg5 > 0, SummCg5, 0) & ",")
        RS.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":" & Val(RS.Fields("num1").Value & "") - R12 & "" & ",")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":" & Val(RS.Fields("num2").Value & "") - R13 & "" & ",")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":" & Val(RS.Fields("num3").Value & "") - R14 & "" & ",")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOff10Per" & Chr(34) & ":" & Val(RS.Fields("num4").Value & "") & ",")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0,")
            ' With R12 to R14 at 0, SummCg5 100000, num1 10000, num2 0, num3 5000 and num4 20000
            ' write 65000. CFIG5 stores the same value.
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg5 > 0, SummCg5, 0) - Val(RS.Fields("num1").Value & "") + R12 - Val(RS.Fields("num2").Value & "") + R13 - Val(RS.Fields("num3").Value & "") + R14 - Val(RS.Fields("num4").Value & "") & "")  ' change 1.3
            CFIG5 = IIf(SummCg5 > 0, SummCg5, 0) - Val(RS.Fields("num1").Value & "") + R12 - Val(RS.Fields("num2").Value & "") + R13 - Val(RS.Fields("num3").Value & "") + R14 - Val(RS.Fields("num4").Value & "") 'add 1.3
            R7 = R7 + Val(RS.Fields("num1").Value & "")
            R8 = R8 + Val(RS.Fields("num2").Value & "")
            R9 = R9 + Val(RS.Fields("num3").Value & "")
            R10 = R10 + Val(RS.Fields("num4").Value & "")
        Else
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOff10Per" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":" & IIf(SummCg5 > 0, SummCg5, 0))
        End If
        RS.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "InLtcgDTAARate" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "CurrYearIncome" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff10Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff20Per" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "CurrYrCapGain" & Chr(34) & ":0")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "TotLossSetOff" & Chr(34) & ":")
        WriteJSON("{")
        ' TotLossSetOff reports the R totals. For example, R7 is BCap2014_3, BCap2014_4 and
        ' BCap2014_5 num1 together.
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":" & R7 & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":" & R8 & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":" & R9 & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff10Per" & Chr(34) & ":" & R10 & ",")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff20Per" & Chr(34) & ":" & R11 & ",")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "LossRemainSetOff" & Chr(34) & ":")
        WriteJSON("{")
        ' The remaining loss is a negative bucket's magnitude less what was set off: SummCg3
        ' -25000 and R9 10000 give 15000. A positive bucket writes 0, whatever R holds.
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff15Per" & Chr(34) & ":" & IIf(SummCg1 < 0, (SummCg1 * -1) - R7, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoff30Per" & Chr(34) & ":" & IIf(SummCg2 < 0, (SummCg2 * -1) - R8, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffAppRate" & Chr(34) & ":" & IIf(SummCg3 < 0, (SummCg3 * -1) - R9, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "StclSetoffDTAARate" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff10Per" & Chr(34) & ":" & IIf(SummCg4 < 0, (SummCg4 * -1) - R10, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOff20Per" & Chr(34) & ":" & IIf(SummCg5 < 0, (SummCg5 * -1) - R11, 0) & ",")
        _jsonWriter.WriteLine(Chr(34) & "LtclSetOffDTAARate" & Chr(34) & ":0")
        WriteJSON("}")

        WriteJSON("},")

        ' ret_cgain is opened once more for the accrual date ranges, and every field is read
        ' through RowFieldVal.
        RS.Open("select * from ret_cgain where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine(Chr(34) & "AccruOrRecOfCG" & Chr(34) & ":")
        WriteJSON("{")


        _jsonWriter.WriteLine(Chr(34) & "ShortTermUnder15Per" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        ' Only Upto15Of6 is held at zero or above. The other ranges are written as stored (0 for a
        ' Null field or when there is no row).
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":" & IIf(RowFieldVal(RS, "Fig_s1_5") > 0, RowFieldVal(RS, "Fig_s1_5"), 0) & ",")  '28
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s1_1") & ",") '22
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s1_2") & ",") '23
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s1_3") & ",") '24
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s1_4") & "")  '25
        WriteJSON("}")
        WriteJSON("},")


        _jsonWriter.WriteLine(Chr(34) & "ShortTermUnder30Per" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        ' The 30% and DTAA date ranges are fixed zeros.
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":0")
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "ShortTermUnderAppRate" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":" & IIf(RowFieldVal(RS, "Fig_s1_c") > 0, RowFieldVal(RS, "Fig_s1_c"), 0) & ",")  '28
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s1") & ",") '22
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s2") & ",") '23
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s3") & ",") '24
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_s4") & "")  '25
        WriteJSON("}")
        WriteJSON("},")


        _jsonWriter.WriteLine(Chr(34) & "ShortTermUnderDTAARate" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":0")
        WriteJSON("}")
        WriteJSON("},")


        _jsonWriter.WriteLine(Chr(34) & "LongTermUnder10Per" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        ' LongTermUnder10Per reads the Fig_l1_ fields and LongTermUnder20Per the Fig_l fields.
        ' This is the same split as the short-term Fig_s1_ and Fig_s fields.
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":" & IIf(RowFieldVal(RS, "Fig_l1_5") > 0, RowFieldVal(RS, "Fig_l1_5"), 0) & ",")  '33
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l1_1") & ",") '29
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l1_2") & ",")  '30
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l1_3") & ",")  '31
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l1_4") & "")   '32
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "LongTermUnder20Per" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":" & IIf(RowFieldVal(RS, "Fig_l1_c") > 0, RowFieldVal(RS, "Fig_l1_c"), 0) & ",")  '33
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l1") & ",") '29
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l2") & ",")  '30
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l3") & ",")  '31
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":" & RowFieldVal(RS, "Fig_l4") & "")   '32
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine(Chr(34) & "LongTermUnderDTAARate" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
        WriteJSON("{")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":0,")
        _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":0")
        WriteJSON("}")
        ' LongTermUnderDTAARate closes without a comma. The VDA block writes its own leading
        ' comma, so a comma appears only when that block is written.
        WriteJSON("}")
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            _jsonWriter.WriteLine("," & Chr(34) & "VDATrnsfGainsUnder30Per" & Chr(34) & ":")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "DateRange" & Chr(34) & ":")
            WriteJSON("{")
            _jsonWriter.WriteLine(Chr(34) & "Upto15Of6" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "Upto15Of9" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "Up16Of9To15Of12" & Chr(34) & ":0,")
            _jsonWriter.WriteLine(Chr(34) & "Up16Of12To15Of3" & Chr(34) & ":0,")
            ' The VDA gain GLVDAC is placed entirely in the last date range; every earlier range
            ' is 0.
            _jsonWriter.WriteLine(Chr(34) & "Up16Of3To31Of3" & Chr(34) & ":" & GLVDAC)
            WriteJSON("}")
            WriteJSON("}")
        End If
        WriteJSON("},")
        RS.Close()

        ' From 2023 a negative sumall is reported as 0, and GLVDAC is added on top. sumall -20000
        ' with GLVDAC 5000 gives SumOfCGIncm 0 and TotScheduleCGFor23 5000. Earlier years write
        ' sumall as it is, negative or not.
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            _jsonWriter.WriteLine(Chr(34) & "SumOfCGIncm" & Chr(34) & ":" & IIf(sumall > 0, sumall, 0) & ",")
            _jsonWriter.WriteLine(Chr(34) & "IncmFromVDATrnsf" & Chr(34) & ":" & GLVDAC & ",")
            _jsonWriter.WriteLine(Chr(34) & "TotScheduleCGFor23" & Chr(34) & ":" & IIf(sumall > 0, sumall + GLVDAC, GLVDAC))
        Else
            _jsonWriter.WriteLine(Chr(34) & "TotScheduleCGFor23" & Chr(34) & ":" & sumall)

        End If
        ' The member opened with a bare key and closes with "},". The caller must therefore
        ' already be inside an object and must write at least one further member after the
        ' schedule.
        WriteJSON("},")
    End Sub

End Class

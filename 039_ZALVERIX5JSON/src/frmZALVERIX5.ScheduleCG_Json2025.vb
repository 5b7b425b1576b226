' Writes the "ScheduleCG" member of a JSON document for the client in Glcode. It reads efile rows
' of many type tags and the client's ret_cgain row, writing keys line by line through
' _jsonWriter.WriteLine and braces through WriteJSON. One method runs top to bottom: short-term
' sections, long-term sections, deduction claims, current-year loss set-off, period-wise accruals,
' then the chargeable total. Along the way it sums gains into per-rate buckets (FinSTCG15,
' FinLTCG10 and the rest) and into the form field Net54F. The later set-off and 54F sections read
' those sums, so the earlier sections must stay ahead of them. GlYear, Glcode, GLVDAC, con and
' _jsonWriter come from the form and are only read here.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Takes no arguments and returns nothing: its input is the database reached through con plus
    ''' form fields, and its output is text on _jsonWriter. Every efile query filters on code =
    ''' codeSql and a type tag. A tag with no rows falls to a branch that either writes the same
    ''' keys with zeros or leaves the section out.
    ''' </summary>
    Private Sub SchCGJSON25()
        ' Per-rate gain buckets. A negative bucket is reported later as a current-year loss
        ' (InLossSetOff, LossRemainSetOff), and a positive one as CurrYearIncome in its matching
        ' In... block. FinSTCG30 is only ever read after this reset, so its blocks show 0.
        Dim FinSTCG15, FinSTCG20, FinSTCG30, FinSTCGApp, FinSTCGDTAA, FinLTCG10, FinLTCG12, FinLTCG20, FinLTCGDTAA As Double

        FinSTCG15 = 0
        FinSTCG20 = 0
        FinSTCG30 = 0
        FinSTCGApp = 0
        FinSTCGDTAA = 0
        FinLTCG10 = 0
        FinLTCG12 = 0
        FinLTCG20 = 0
        FinLTCGDTAA = 0
        ' Net54F is a form field, not a local, so it is reset here before it collects amounts from
        ' Cap2014_3 num7, OLDCAP1 txt3, ret_cgain fig_3d and fig_2d. The 54F claim loop near the
        ' end draws it down and caps each claim at what is left.
        Net54F = 0
        Dim ProvisoCapGain, TotCGIncome, TotLTCG, TotSTCG, Tot112, TotDedn112, TotSTCG112, Tot112L, NatureLTCG As Double
        ProvisoCapGain = 0
        TotCGIncome = 0
        TotLTCG = 0
        TotSTCG = 0
        Tot112 = 0
        TotDedn112 = 0
        TotSTCG112 = 0
        Tot112L = 0
        NatureLTCG = 0
        Dim rsCg As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, and every
        ' RecordCount > 0 test below depends on that. A server-side forward-only cursor would
        ' report -1 instead.
        rsCg.CursorLocation = CursorLocationEnum.adUseClient
        Dim PassThrInc, PassThrStcg15, PassThrStcg20, PassThrStcgApp, PassThrLtcg112A, PassThrLtcg20 As Double
        PassThrInc = 0 : PassThrStcg15 = 0 : PassThrStcg20 = 0 : PassThrStcgApp = 0 : PassThrLtcg112A = 0 : PassThrLtcg20 = 0
        ' Single quotes are doubled so the code can sit inside a quoted SQL literal: a code A'B
        ' becomes A''B. All queries below reuse this escaped value.
        Dim codeSql As String = Replace(Trim(Glcode), "'", "''")
        ' Only the first PTIINC row is read, and with no row every pass-through amount stays 0.
        ' Note the field order: num6 feeds the 20 per cent short-term figure, while num3 feeds the
        ' applicable-rate one.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'PTIINC'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            rsCg.MoveFirst()
            ' Appending "" turns a DBNull field into an empty string, and Val of that is 0. Val
            ' also keeps only the leading number, so "1500abc" gives 1500. Most field reads in
            ' this method use this pattern.
            PassThrInc = Val(rsCg.Fields("num1").Value & "")
            PassThrStcg15 = Val(rsCg.Fields("num2").Value & "")
            PassThrStcgApp = Val(rsCg.Fields("num3").Value & "")
            PassThrLtcg112A = Val(rsCg.Fields("num4").Value & "")
            PassThrLtcg20 = Val(rsCg.Fields("num5").Value & "")
            PassThrStcg20 = Val(rsCg.Fields("num6").Value & "")
        End If
        rsCg.Close()
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' An aggregate with no matching rows still returns one row, whose TTT is NULL, so
        ' RecordCount is 1 and Val yields 0. Example: L_2015_DEEM rows with num3 of 10000, 5000
        ' and 0 give TotLTCG 15000. The same rows are listed later as UnutilizedCgPrvYrDtls, with
        ' num3 as AmtUnutilized.
        rs.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveLast()
            TotLTCG = Val(rs.Fields("ttt").Value & "")
        End If
        rs.Close()
        ' TotSTCG is subtracted from the short-term other-asset figures below and added back in
        ' TotalAmtDeemedStcg. That keeps deemed short-term gains out of the sale figures while
        ' still counting them in the deemed total.
        rs.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveLast()
            TotSTCG = Val(rs.Fields("ttt").Value & "")
        End If
        rs.Close()
        ' Keys and scalar values go out through WriteLine with their separating comma inside the
        ' literal, while braces and brackets go out through WriteJSON. Any key you add or make
        ' conditional must leave a comma on every member except the last one in its object.
        _jsonWriter.WriteLine("""ScheduleCG"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""ShortTermCapGain"":")
        WriteJSON("{")
        ' LandCAP("S") is called at this point in the output, right after the ShortTermCapGain
        ' brace opens. Its return value starts the applicable-rate short-term bucket.
        FinSTCGApp = LandCAP("S")
        TotSTCG112 = TotSTCG112 + FinSTCGApp
        _jsonWriter.WriteLine("""SlumpSaleInStcg"":")
        WriteJSON("{")
        ' The slump-sale short-term block is always written with constant zeros; no table feeds
        ' it.
        _jsonWriter.WriteLine("""FMV11UAEii"":0,")
        _jsonWriter.WriteLine("""FMV11UAEiii"":0,")
        _jsonWriter.WriteLine("""FullConsideration"":0,")
        _jsonWriter.WriteLine("""NetWorthOfDivision"":0,")
        _jsonWriter.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")
        ' The whole EquityMFonSTT array depends on an NCAP1 row existing. Without one, the key is
        ' left out and the output goes straight to NRITransacSec48Dtl.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""EquityMFonSTT"":")
            WriteJSON("[")
            WriteJSON("{")
            ' rs is opened while rsCg is still open on NCAP1; the two recordsets are separate
            ' objects. In ADO, opening a recordset that is already open raises an error, so each
            ' Open below is paired with a Close before the same object is reopened.
            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'STCG25_B_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                _jsonWriter.WriteLine("""EquityMFonSTTDtls_BE"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                ' The year test takes the number in the first four characters of GlYear, so a
                ' GlYear starting with 2022 or later adds Reduction48iii. The key carries its own
                ' comma because AquisitCost always follows it.
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
                _jsonWriter.WriteLine("""AquisitCost"":" & Val(rs.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(rs.Fields("txt1").Value & ""))
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt2").Value & "") & ",")
                ' In VB, & binds more loosely than + and -, so the difference is computed first
                ' and then appended. Example: txt2 = 100000 and txt1 = 60000 write
                ' "BalanceCG":40000.
                _jsonWriter.WriteLine("""BalanceCG"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & Val(rs.Fields("txt3").Value & "") & ",")
                ' CapgainonAssets adds txt3 (the LossSec94 amount) to the balance rather than
                ' subtracting it. With txt2 100000, txt1 60000 and txt3 5000, it writes 45000.
                ' This is the last member of the object, so no comma follows.
                _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt3").Value & "") & "")
                ' The same 45000 goes into FinSTCG15 and into Tot112. At this point Tot112 holds
                ' only the gains written inside this array.
                FinSTCG15 = FinSTCG15 + Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt3").Value & "")
                Tot112 = Tot112 + Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt3").Value & "")

                WriteJSON("},")
            Else

                ' Without a STCG25_B_1 row, the same key layout is written with zeros, so the
                ' array element carries both detail objects whenever NCAP1 exists.
                _jsonWriter.WriteLine("""EquityMFonSTTDtls_BE"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rs.Close()
            ' The STCG25_A_1 row follows the same formulas as the row above, but its gain goes
            ' into FinSTCG20 instead of FinSTCG15.
            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'STCG25_A_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                _jsonWriter.WriteLine("""EquityMFonSTTDtls"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
                _jsonWriter.WriteLine("""AquisitCost"":" & Val(rs.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(rs.Fields("txt1").Value & ""))
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt2").Value & "") & ",")
                _jsonWriter.WriteLine("""BalanceCG"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & Val(rs.Fields("txt3").Value & "") & ",")
                _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt3").Value & "") & "")
                FinSTCG20 = FinSTCG20 + Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt3").Value & "")
                Tot112 = Tot112 + Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt3").Value & "")

                WriteJSON("},")

            Else
                _jsonWriter.WriteLine("""EquityMFonSTTDtls"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""LossSec94of7Or94of8"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rs.Close()
            ' Tot112 started at 0, so here it is the sum of the two CapgainonAssets values just
            ' written. For example, 45000 plus 20000 writes 65000.
            _jsonWriter.WriteLine("""TotalCapGainonassets"":" & Tot112 & ",")
            _jsonWriter.WriteLine("""MFSectionCode"":""1A""")
            WriteJSON("}")
            ' The array always holds exactly one element with section code "1A", and it is closed
            ' with a comma because NRITransacSec48Dtl follows.
            WriteJSON("],")
        End If
        rsCg.Close()
        ' The NRI short-term blocks carry no data and are written with constant zeros, apart from
        ' the year-dependent Reduction48iii key.
        _jsonWriter.WriteLine("""NRITransacSec48Dtl"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""NRItaxSTTPaid"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTPaidTransferBE"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTPaidTransferAE"":0,")
        _jsonWriter.WriteLine("""NRItaxSTTNotPaid"":0")
        WriteJSON("},")
        _jsonWriter.WriteLine("""NRISecur115AD"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
        _jsonWriter.WriteLine("""AquisitCost"":0,")
        _jsonWriter.WriteLine("""ImproveCost"":0,")
        _jsonWriter.WriteLine("""ExpOnTrans"":0,")
        _jsonWriter.WriteLine("""TotalDedn"":0")
        WriteJSON("},")
        _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":0,")
        _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
        _jsonWriter.WriteLine("""FullValueConsdSec50CA"":0,")
        _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":0,")
        _jsonWriter.WriteLine("""FullConsideration"":0,")
        _jsonWriter.WriteLine("""BalanceCG"":0,")
        _jsonWriter.WriteLine("""LossSec94of7Or94of8"":0,")
        _jsonWriter.WriteLine("""CapgainonAssets"":0")
        WriteJSON("},")


        ' Reads the first ret_cgain row through RowFieldVal, so without a row the figures are 0.
        rsCg.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""SaleOnOtherAssets"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
        _jsonWriter.WriteLine("""AquisitCost"":" & RowFieldVal(rsCg, "fig_609") & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & RowFieldVal(rsCg, "fig_610") & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & RowFieldVal(rsCg, "fig_611") & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & RowFieldVal(rsCg, "fig_biv"))
        WriteJSON("},")
        ' Only the first SHR_OTH row counts. The first three keys all repeat txt1, and the
        ' remainder of consideration is txt2 less the pass-through applicable-rate STCG. For
        ' example, txt2 300000 and PassThrStcgApp 10000 write 290000.
        rs.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs.Fields("txt2").Value & "") - PassThrStcgApp & ",")
        Else
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":0,")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":0,")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":0,")
        End If
        rs.Close()
        ' FullConsideration and BalanceCG take out the deemed STCG and the pass-through amount.
        ' For example, fig_607 500000, TotSTCG 20000 and PassThrStcgApp 10000 write 470000.
        _jsonWriter.WriteLine("""FullConsideration"":" & RowFieldVal(rsCg, "fig_607") - TotSTCG - PassThrStcgApp & ",")
        _jsonWriter.WriteLine("""BalanceCG"":" & RowFieldVal(rsCg, "fig_616") - TotSTCG - PassThrStcgApp & ",")
        _jsonWriter.WriteLine("""LossSec94of7Or94of8"":" & RowFieldVal(rsCg, "fig_947") & ",")
        _jsonWriter.WriteLine("""DeemedSTCGDeprAsset"":" & RowFieldVal(rsCg, "fig_643") & ",")
        ' From GlYear 2021 onward, an empty exemption object with a zero grand total is inserted
        ' before CapgainonAssets.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
        End If
        _jsonWriter.WriteLine("""CapgainonAssets"":" & RowFieldVal(rsCg, "fig_2f") - TotSTCG - PassThrStcgApp)
        WriteJSON("},")
        FinSTCGApp = FinSTCGApp + RowFieldVal(rsCg, "fig_2f") - TotSTCG - PassThrStcgApp
        TotSTCG112 = TotSTCG112 + RowFieldVal(rsCg, "fig_2f")


        ' The deemed-STCG total adds the ret_cgain figure fig_3255 to the TotSTCG sum read at the
        ' start.
        _jsonWriter.WriteLine("""TotalAmtDeemedStcg"":" & RowFieldVal(rsCg, "fig_3255") + TotSTCG & ",")
        ' The pass-through STCG total is the sum of the three rate parts written after it. For
        ' example, 15-per-cent 4000 + 20-per-cent 1000 + applicable-rate 10000 gives 15000.
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG"":" & PassThrStcg15 + PassThrStcg20 + PassThrStcgApp & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG15Per"":" & PassThrStcg15 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG20Per"":" & PassThrStcg20 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCG30Per"":0,")
        _jsonWriter.WriteLine("""PassThrIncNatureSTCGAppRate"":" & PassThrStcgApp & ",")
        ' Pass-through STCG joins the rate buckets here, so the set-off sections treat it like any
        ' other gain at that rate.
        FinSTCG15 = FinSTCG15 + PassThrStcg15
        FinSTCG20 = FinSTCG20 + PassThrStcg20
        FinSTCGApp = FinSTCGApp + PassThrStcgApp
        _jsonWriter.WriteLine("""TotalAmtNotTaxUsDTAAStcg"":0,")
        _jsonWriter.WriteLine("""TotalAmtTaxUsDTAAStcg"":0,")
        ' TotalSTCG is taken as-is from fig_3260, not added up from the figures written above.
        ' Changing those figures does not change this total.
        _jsonWriter.WriteLine("""TotalSTCG"":" & RowFieldVal(rsCg, "fig_3260") & "")
        TotSTCG112 = TotSTCG112 + RowFieldVal(rsCg, "fig_3255")
        ' The ret_cgain row is no longer needed for the short-term part. The "}," after it closes
        ' ShortTermCapGain.
        rsCg.Close()
        WriteJSON("},")
        _jsonWriter.WriteLine("""LongTermCapGain"":")
        WriteJSON("{")
        ' VAR_LTCG_BE and VAR_LTCG_AF are read only after LandCAP25("L") returns. If these lines
        ' moved above the call, they would read whatever those fields held before it.
        NatureLTCG = NatureLTCG + LandCAP25("L")
        FinLTCG20 = FinLTCG20 + VAR_LTCG_BE
        FinLTCG12 = FinLTCG12 + VAR_LTCG_AF
        _jsonWriter.WriteLine("""SlumpSaleInLtcgDtls"":")
        WriteJSON("{")
        ' With a CG_2014_B row, the slump-sale figures come from the first row's txt17 to txt20
        ' and date1. FMV11UAEii, FMV11UAEiii and FullConsideration all repeat txt17.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'CG_2014_B'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""SlumpSaleInLtcg"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""FMV11UAEii"":" & Val(rsCg.Fields("txt17").Value & "") & ",")
            _jsonWriter.WriteLine("""FMV11UAEiii"":" & Val(rsCg.Fields("txt17").Value & "") & ",")
            _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsCg.Fields("txt17").Value & "") & ",")
            _jsonWriter.WriteLine("""NetWorthOfDivision"":" & Val(rsCg.Fields("txt18").Value & "") & ",")
            _jsonWriter.WriteLine("""SlumpBalance"":" & Val(rsCg.Fields("txt19").Value & "") & ",")
            _jsonWriter.WriteLine("""DeductionUnderSec54"":" & Val(rsCg.Fields("txt20").Value & "") & ",")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsCg.Fields("date1").Value & "") & "")
            WriteJSON("},")

            _jsonWriter.WriteLine("""CapgainonAssets_TOTSlump"":" & Val(rsCg.Fields("date1").Value & "") & "")
            ' The slump-sale gain (date1) is added only to NatureLTCG, not to any rate bucket.
            NatureLTCG = NatureLTCG + Val(rsCg.Fields("date1").Value & "")
        Else
            ' The zero branch uses a different key set (ExemptionOrDednUs54 instead of the
            ' FMV11UAE keys and DeductionUnderSec54). Keep this in mind if the two branches are
            ' compared or merged.
            _jsonWriter.WriteLine("""SlumpSaleInLtcg"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionOrDednUs54"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""ExemptionGrandTotal"":0")
            WriteJSON("},")
            _jsonWriter.WriteLine("""FullConsideration"":0,")
            _jsonWriter.WriteLine("""NetWorthOfDivision"":0,")
            _jsonWriter.WriteLine("""SlumpBalance"":0,")
            _jsonWriter.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
            _jsonWriter.WriteLine("""CapgainonAssets_TOTSlump"":0")
        End If
        rsCg.Close()
        WriteJSON("},")
        ' With no Cap2014_3 row the block is written with zeros.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""SaleofBondsDebntr"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DeductSec48"":")
        WriteJSON("{")
        If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
        _jsonWriter.WriteLine("""AquisitCost"":" & RowFieldVal(rsCg, "num2") & ",")
        _jsonWriter.WriteLine("""ImproveCost"":" & RowFieldVal(rsCg, "num3") & ",")
        _jsonWriter.WriteLine("""ExpOnTrans"":" & RowFieldVal(rsCg, "num4") & ",")
        _jsonWriter.WriteLine("""TotalDedn"":" & RowFieldVal(rsCg, "num5"))
        WriteJSON("},")
        _jsonWriter.WriteLine("""FullConsideration"":" & RowFieldVal(rsCg, "num1") & ",")
        _jsonWriter.WriteLine("""BalanceCG"":" & RowFieldVal(rsCg, "num6") & "")
        ' Three Cap2014_3 figures are used but not written in this block: num7 feeds the Net54F
        ' pool, and num8 goes into both FinLTCG20 and NatureLTCG.
        Net54F = Net54F + RowFieldVal(rsCg, "num7")
        FinLTCG20 = FinLTCG20 + RowFieldVal(rsCg, "num8")
        NatureLTCG = NatureLTCG + RowFieldVal(rsCg, "num8")

        WriteJSON("},")
        rsCg.Close()
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'OLDCAP1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            _jsonWriter.WriteLine("""Proviso112Applicable"":")
            WriteJSON("[")
            WriteJSON("{")
            ' The first LTCG25_B_1 row supplies the BE details. The "Indexed" and "ForExcess" keys
            ' repeat the plain cost, balance and gain values.
            rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'LTCG25_B_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCg.RecordCount > 0 Then
                rsCg.MoveFirst()
                _jsonWriter.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsCg.Fields("txt2").Value & "") & ",")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
                _jsonWriter.WriteLine("""AquisitCost"":" & Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""AquisitCostIndexed"":" & Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ImproveCostIndexed"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""TotalDednForExcess"":" & Val(rsCg.Fields("txt1").Value & "") & "")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":" & Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""BalanceCGForExcess"":" & Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""DeductionUs54F"":" & Val(rsCg.Fields("txt3").Value & "") & ",")
                _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "") & ",")
                ' The BE gain is consideration less cost less the 54F deduction. For example,
                ' 200000 - 120000 - 35000 gives 45000, and that amount goes into the 10 per cent
                ' long-term bucket.
                FinLTCG10 = FinLTCG10 + Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "")
                _jsonWriter.WriteLine("""CapgainonAssetsForExcess"":" & Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "") & ",")
                ' Both tax keys apply a fixed percentage to the same gain and format the result as
                ' a whole number without grouping. A gain of 45000 writes Tax_S1121_20 as 9000 and
                ' Tax_S1121P_10 as 4500.
                _jsonWriter.WriteLine("""Tax_S1121_20"":" & Format(((Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "")) * 20) / 100, "###0") & ",")
                _jsonWriter.WriteLine("""Tax_S1121P_10"":" & Format(((Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "")) * 10) / 100, "###0") & ",")
                _jsonWriter.WriteLine("""ExcessTax"":0")
                WriteJSON("},")
            Else

                ' In this zero branch, TotalDednForExcess comes before TotalDedn so that the last
                ' member is the one without a comma. The filled branch uses the opposite order.
                _jsonWriter.WriteLine("""Proviso112Applicabledtls_BE"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                If Val(Mid(GlYear, 1, 4)) >= 2022 Then _jsonWriter.WriteLine("""Reduction48iii"":0,")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""AquisitCostIndexed"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ImproveCostIndexed"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDednForExcess"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""BalanceCGForExcess"":0,")
                _jsonWriter.WriteLine("""DeductionUs54F"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0,")
                _jsonWriter.WriteLine("""CapgainonAssetsForExcess"":0,")
                _jsonWriter.WriteLine("""Tax_S1121_20"":0,")
                _jsonWriter.WriteLine("""Tax_S1121P_10"":0,")
                _jsonWriter.WriteLine("""ExcessTax"":0")
                WriteJSON("},")
            End If
            rsCg.Close()
            ' The LTCG25_A_1 details carry no Reduction48iii key and no indexed or excess keys in
            ' any year. Their gain goes into the 12.5 per cent bucket.
            rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'LTCG25_A_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCg.RecordCount > 0 Then
                _jsonWriter.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":" & Val(rsCg.Fields("txt2").Value & "") & ",")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":" & Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":" & Val(rsCg.Fields("txt1").Value & "") & "")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":" & Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") & ",")
                _jsonWriter.WriteLine("""DeductionUs54F"":" & Val(rsCg.Fields("txt3").Value & "") & ",")
                _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "") & "")
                FinLTCG12 = FinLTCG12 + Val(rsCg.Fields("txt2").Value & "") - Val(rsCg.Fields("txt1").Value & "") - Val(rsCg.Fields("txt3").Value & "")
                WriteJSON("},")
            Else

                _jsonWriter.WriteLine("""Proviso112Applicabledtls"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""FullConsideration"":0,")
                _jsonWriter.WriteLine("""DeductSec48"":")
                WriteJSON("{")
                _jsonWriter.WriteLine("""AquisitCost"":0,")
                _jsonWriter.WriteLine("""ImproveCost"":0,")
                _jsonWriter.WriteLine("""ExpOnTrans"":0,")
                _jsonWriter.WriteLine("""TotalDedn"":0")
                WriteJSON("},")
                _jsonWriter.WriteLine("""BalanceCG"":0,")
                _jsonWriter.WriteLine("""DeductionUs54F"":0,")
                _jsonWriter.WriteLine("""CapgainonAssets"":0")
                WriteJSON("},")
            End If
            rsCg.Close()
            ' rs still sits on the OLDCAP1 row, because only rsCg was reopened inside this block.
            ' Its txt3 feeds Net54F, and its txt4 becomes the array's CapgainonAssets.
            Net54F = Net54F + Val(rs.Fields("txt3").Value & "")
            _jsonWriter.WriteLine("""Proviso112SectionCode"":""22"",")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt4").Value & "") & "")
            ProvisoCapGain = Val(rs.Fields("txt4").Value & "")
            WriteJSON("}")
            WriteJSON("],")
        End If
        rs.Close()

        ' This is the second ret_cgain read. When a row exists its fields are read directly; with
        ' no row, only a zero CapgainonAssets is written.
        rsCg.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount = 0 Then
            _jsonWriter.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""CapgainonAssets"":0")
            WriteJSON("},")
        Else

            _jsonWriter.WriteLine("""SaleOfEquityShareUs112A"":")
            WriteJSON("{")
            ' fig_3d adds to the Net54F pool, and fig_3e is written as the 112A gain and added to
            ' Tot112L.
            Net54F = Net54F + Val(rsCg.Fields("fig_3d").Value & "")
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rsCg.Fields("fig_3e").Value & "") & ",")
            Dim EqTx2BE, EqTx2AE, DeduALL1, DeduALL2 As Double
            EqTx2BE = 0 : EqTx2AE = 0 : DeduALL1 = 0 : DeduALL2 = 0

            ' New112A rows are split into BE and AE sums of txt14 (gain) and txt16 (deduction). No
            ' rows leaves all four sums at 0.
            rs.Open("select * from efile where code  = '" & codeSql & "' and type = 'New112A'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While Not rs.EOF
                    ' A row whose TXT15 is anything other than "BE" counts as AE, and that
                    ' includes empty or NULL values.
                    If rs.Fields("TXT15").Value & "" = "BE" Then
                        EqTx2BE = EqTx2BE + Val(rs.Fields("txt14").Value & "")
                        DeduALL1 = DeduALL1 + Val(rs.Fields("txt16").Value & "")
                    Else
                        EqTx2AE = EqTx2AE + Val(rs.Fields("txt14").Value & "")
                        DeduALL2 = DeduALL2 + Val(rs.Fields("txt16").Value & "")
                    End If
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
            ' Each side is written as its gain less its deduction. For example, a BE row (50000,
            ' 5000) and an AE row (30000, 2000) write 45000 and 28000, and those amounts go into
            ' FinLTCG10 and FinLTCG12.
            _jsonWriter.WriteLine("""CapgainonAssetsTransferBE"":" & EqTx2BE - DeduALL1 & ",")
            _jsonWriter.WriteLine("""CapgainonAssetsTransferAE"":" & EqTx2AE - DeduALL2 & "")
            FinLTCG10 = FinLTCG10 + EqTx2BE - DeduALL1
            FinLTCG12 = FinLTCG12 + EqTx2AE - DeduALL2
            Tot112L = Tot112L + Val(rsCg.Fields("fig_3e").Value & "")
            WriteJSON("},")
        End If
        rsCg.Close()
        _jsonWriter.WriteLine("""NRIProvisoSec48"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""LTCGWithoutBenefitTransferBEListDb"":0,")
        _jsonWriter.WriteLine("""LTCGWithoutBenefitTransferBE"":0,")
        _jsonWriter.WriteLine("""LTCGWithoutBenefitTransferAE"":0,")
        _jsonWriter.WriteLine("""BalanceCG"":0")
        WriteJSON("},")
        _jsonWriter.WriteLine("""NRISaleOfEquityShareUs112A"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CapgainonAssets"":0,")
        _jsonWriter.WriteLine("""CapgainonAssetsTransferBE"":0,")
        _jsonWriter.WriteLine("""CapgainonAssetsTransferAE"":0")
        WriteJSON("},")

        ' The third ret_cgain read. It stays open until the LTCG totals are written (0 through
        ' RowFieldVal when there is no row).
        rsCg.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' This is the third ret_cgain read. The SaleofAssetNA_BE and SaleofAssetNA objects each
        ' appear only when their efile row exists, and TotalCapgainonAssets is written in every
        ' case.
        _jsonWriter.WriteLine("""SaleofAssetNADtls"":")
        WriteJSON("{")
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'LTCG25_B_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            _jsonWriter.WriteLine("""SaleofAssetNA_BE"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rs.Fields("txt8").Value & "") & ",")
            ' The other-consideration value is the full consideration less the txt8 value that is
            ' also written as the 50CA amount. For example, txt2 900000 and txt8 100000 write
            ' 800000.
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""Reduction48iii"":0,")
            _jsonWriter.WriteLine("""AquisitCost"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""ImproveCost"":" & Val(rs.Fields("txt7").Value & "") & ",")
            _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(rs.Fields("txt6").Value & "") & ",")
            _jsonWriter.WriteLine("""TotalDedn"":" & Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & ""))
            WriteJSON("},")
            _jsonWriter.WriteLine("""BalanceCG"":" & Val(rs.Fields("txt2").Value & "") - (Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & "")) & ",")
            ' FillExDetJSON(5) is called between BalanceCG and CapgainonAssets, so anything it
            ' writes lands between those two keys in the output.
            FillExDetJSON(5)

            ' The gain is consideration less cost (txt1 + txt7 + txt6) less txt3. For example,
            ' 900000 - (400000 + 50000 + 10000) - 100000 gives 340000, which also goes into
            ' FinLTCG20.
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt2").Value & "") - (Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & "")) - Val(rs.Fields("txt3").Value & ""))
            FinLTCG20 = FinLTCG20 + Val(rs.Fields("txt2").Value & "") - (Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & "")) - Val(rs.Fields("txt3").Value & "")
            WriteJSON("},")
        End If
        rs.Close()
        ' The LTCG25_A_OTH row uses the same layout and formulas as the row above, but its gain
        ' goes into the 12.5 per cent bucket.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'LTCG25_A_OTH'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            _jsonWriter.WriteLine("""SaleofAssetNA"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""FullValueConsdRecvUnqshr"":" & Val(rs.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FairMrktValueUnqshr"":0,")
            _jsonWriter.WriteLine("""FullValueConsdSec50CA"":" & Val(rs.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FullValueConsdOthUnqshr"":" & Val(rs.Fields("txt2").Value & "") - Val(rs.Fields("txt8").Value & "") & ",")
            _jsonWriter.WriteLine("""FullConsideration"":" & Val(rs.Fields("txt2").Value & "") & ",")
            _jsonWriter.WriteLine("""DeductSec48"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""Reduction48iii"":0,")
            _jsonWriter.WriteLine("""AquisitCost"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""ImproveCost"":" & Val(rs.Fields("txt7").Value & "") & ",")
            _jsonWriter.WriteLine("""ExpOnTrans"":" & Val(rs.Fields("txt6").Value & "") & ",")
            _jsonWriter.WriteLine("""TotalDedn"":" & Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & ""))
            WriteJSON("},")
            _jsonWriter.WriteLine("""BalanceCG"":" & Val(rs.Fields("txt2").Value & "") - (Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & "")) & ",")
            FillExDetJSON(5)
            _jsonWriter.WriteLine("""CapgainonAssets"":" & Val(rs.Fields("txt2").Value & "") - (Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & "")) - Val(rs.Fields("txt3").Value & ""))
            FinLTCG12 = FinLTCG12 + Val(rs.Fields("txt2").Value & "") - (Val(rs.Fields("txt1").Value & "") + Val(rs.Fields("txt7").Value & "") + Val(rs.Fields("txt6").Value & "")) - Val(rs.Fields("txt3").Value & "")
            WriteJSON("},")
        End If
        rs.Close()
        ' The total is taken from fig_2e, not added up from the two objects above. fig_2e also
        ' goes into NatureLTCG, and fig_2d goes into Net54F.
        _jsonWriter.WriteLine("""TotalCapgainonAssets"":" & RowFieldVal(rsCg, "fig_2e") & "")
        WriteJSON("},")
        Net54F = Net54F + RowFieldVal(rsCg, "fig_2d")

        NatureLTCG = NatureLTCG + RowFieldVal(rsCg, "fig_2e")
        Dim ShoAQueryStr As String

        ShoAQueryStr = ""
        ' The query is opened once to test for rows and, if any exist, closed and reopened for the
        ' loop. ShoAQueryStr is the element separator: empty before the first element and ","
        ' after it.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.Close()
            _jsonWriter.WriteLine("""UnutilizedLtcgFlag"":""Y"",")
            _jsonWriter.WriteLine("""UnutilizedCg"":")
            WriteJSON("{")
            _jsonWriter.WriteLine("""UnutilizedCgPrvYrDtls"":")
            WriteJSON("[")
            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            rs.MoveFirst()
            Do While rs.EOF = False
                ' With two rows this writes "{" and then ",{", which gives valid commas between
                ' array elements with no trailing comma.
                WriteJSON(ShoAQueryStr & "{")
                _jsonWriter.WriteLine("""PrvYrInWhichAsstTrnsfrd"":""" & rs.Fields("txt1").Value & "" & """" & ",")
                _jsonWriter.WriteLine("""SectionClmd"":""" & rs.Fields("txt2").Value & "" & """" & ",")

                ' YrInWhichAssetAcq is added only when txt3 is non-empty, and only its first four
                ' characters are written.
                If Mid(rs.Fields("txt3").Value & "", 1, 4) <> "" Then _jsonWriter.WriteLine("""YrInWhichAssetAcq"":""" & Mid(rs.Fields("txt3").Value & "", 1, 4) & """" & ",")

                _jsonWriter.WriteLine("""AmtUtilized"":" & Val(rs.Fields("num2").Value & "") & ",")
                ' DateofWithdrawalBE is added only when GlYear starts at 2025 or later, and it
                ' comes from txt4.
                If Val(Mid(GlYear, 1, 4)) >= 2025 Then _jsonWriter.WriteLine("""DateofWithdrawalBE"":""" & rs.Fields("txt4").Value & "" & """" & ",")
                _jsonWriter.WriteLine("""AmtUnutilized"":" & Val(rs.Fields("num3").Value & ""))
                WriteJSON("}")
                rs.MoveNext()
                ShoAQueryStr = ","
            Loop
            WriteJSON("]")
            WriteJSON("},")
        Else
            _jsonWriter.WriteLine("""UnutilizedLtcgFlag"":""N"",")
        End If
        rs.Close()


        ' AmtDeemedLtcg is written only when fig_3385 is positive.
        If RowFieldVal(rsCg, "fig_3385") > 0 Then _jsonWriter.WriteLine("""AmtDeemedLtcg"":" & RowFieldVal(rsCg, "fig_3385") & ",")
        ' A DEEMEDLTCGBE row splits fig_3385 into BE and AE parts, and TotLTCG joins the AE total.
        ' For example, fig_3385 80000, txt1 30000 and TotLTCG 20000 write AE 50000, TotalAE 70000
        ' and TotalAmtDeemedLtcg 100000.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'DEEMEDLTCGBE'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then


            _jsonWriter.WriteLine("""AmtDeemedLtcgTransferBE"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""AmtDeemedLtcgTransferAE"":" & RowFieldVal(rsCg, "fig_3385") - Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""TotalAmtDeemedLtcgTransferBE"":" & Val(rs.Fields("txt1").Value & "") & ",")
            _jsonWriter.WriteLine("""TotalAmtDeemedLtcgTransferAE"":" & RowFieldVal(rsCg, "fig_3385") + TotLTCG - Val(rs.Fields("txt1").Value & "") & ",")
            FinLTCG20 = FinLTCG20 + Val(rs.Fields("txt1").Value & "")
            FinLTCG12 = FinLTCG12 + RowFieldVal(rsCg, "fig_3385") + TotLTCG - Val(rs.Fields("txt1").Value & "")
        End If
        rs.Close()
        _jsonWriter.WriteLine("""TotalAmtDeemedLtcg"":" & RowFieldVal(rsCg, "fig_3385") + TotLTCG & ",")
        ' The pass-through LTCG total is the 112A part plus the 20 per cent part. The 12.5 and 10
        ' per cent pass-through keys are constant zeros.
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG"":" & PassThrLtcg112A + PassThrLtcg20 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCGUs112A"":" & PassThrLtcg112A & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG20Per"":" & PassThrLtcg20 & ",")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCGUs112A12_5Per"":0,")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG10Per"":0,")
        _jsonWriter.WriteLine("""PassThrIncNatureLTCG12_5Per"":0,")
        _jsonWriter.WriteLine("""TotalAmtNotTaxUsDTAALtcg"":0,")
        _jsonWriter.WriteLine("""TotalAmtTaxUsDTAALtcg"":0,")
        ' Pass-through LTCG joins the 10 and 20 per cent buckets here, after all other long-term
        ' amounts.
        FinLTCG10 = FinLTCG10 + PassThrLtcg112A
        FinLTCG20 = FinLTCG20 + PassThrLtcg20
        Tot112L = Tot112L + PassThrLtcg112A
        Tot112 = Tot112 + PassThrStcg15 + PassThrStcg20
        NatureLTCG = NatureLTCG + RowFieldVal(rsCg, "fig_3385")
        ' TotalLTCG and TotCGIncome both add ProvisoCapGain to a ret_cgain figure. Only
        ' TotCGIncome is used again, for the chargeable-income keys at the end.
        _jsonWriter.WriteLine("""TotalLTCG"":" & RowFieldVal(rsCg, "fig_3390") + ProvisoCapGain)
        TotCGIncome = RowFieldVal(rsCg, "fig_3400") + ProvisoCapGain
        rsCg.Close()
        WriteJSON("},")

        Dim DecDedUS As Double
        DecDedUS = 0
        ' Each 54-series claim array is written only when Cap2014_4 rows exist for that section.
        ' DecDedUS adds up every AmtDeducted written and becomes TotDeductClaim.
        _jsonWriter.WriteLine("""DeducClaimInfo"":")
        WriteJSON("{")
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' and txt1='54' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54"":")
            WriteJSON("[")
            rsCg.MoveFirst()
            ' After MoveNext, EOF tells whether this was the last row, so only the last element
            ' closes without a comma. The array then ends with "]," because TotDeductClaim always
            ' follows.
            Do While rsCg.EOF = False
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsCg.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(rsCg.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsCg.Fields("num3").Value & "") & ",")
                ' Both dates come from txt2. From 2024 on, DateofPurchase needs num2 > 0, and the
                ' deposit keys need num3 > 0. A row from 2024 or later with both values at 0
                ' writes neither date.
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsCg.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And
                                Val(rsCg.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsCg.Fields("txt5").Value & "" & """" & ",")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsCg.Fields("txt6").Value & "" & """" & ",")
                End If

                _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsCg.Fields("num1").Value & "") & "")
                DecDedUS = DecDedUS + Val(rsCg.Fields("num1").Value & "")
                rsCg.MoveNext()
                If rsCg.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")
        End If
        rsCg.Close()
        ' The 54B claims follow the same pattern as 54, with num2 written as CostofNewAgriLand.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' and txt1='54B' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54B"":")
            WriteJSON("[")
            rsCg.MoveFirst()
            Do While rsCg.EOF = False
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsCg.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""CostofNewAgriLand"":" & Val(rsCg.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsCg.Fields("num3").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsCg.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And
                                Val(rsCg.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsCg.Fields("txt5").Value & "" & """" & ",")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsCg.Fields("txt6").Value & "" & """" & ",")
                End If


                _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsCg.Fields("num1").Value & "") & "")
                DecDedUS = DecDedUS + Val(rsCg.Fields("num1").Value & "")
                rsCg.MoveNext()
                If rsCg.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")

        End If
        rsCg.Close()
        ' The 54EC claims write the invested amount and investment date only, with no deposit or
        ' bank keys.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' and txt1='54EC' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54EC"":")
            WriteJSON("[")
            rsCg.MoveFirst()
            Do While rsCg.EOF = False
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsCg.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""AmtInvested"":" & Val(rsCg.Fields("num2").Value & "") & ",")
                _jsonWriter.WriteLine("""DateofInvestment"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")

                _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsCg.Fields("num1").Value & "") & "")
                DecDedUS = DecDedUS + Val(rsCg.Fields("num1").Value & "")
                rsCg.MoveNext()
                If rsCg.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop
            WriteJSON("],")

        End If
        rsCg.Close()

        ' The 54F claims write AmtDeposited after the bank keys. Their AmtDeducted is capped by
        ' the Net54F pool built earlier.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' and txt1='54F' order by txt1", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""DeducClaimDtlsUs54F"":")
            WriteJSON("[")

            rsCg.MoveFirst()
            Do While rsCg.EOF = False
                WriteJSON("{")
                _jsonWriter.WriteLine("""DateofTransfer"":""" & MdaDate(rsCg.Fields("txt4").Value & "") & """,")
                _jsonWriter.WriteLine("""CostofNewResHouse"":" & Val(rsCg.Fields("num2").Value & "") & ",")
                If Val(Mid(GlYear, 1, 4)) < 2024 Or Val(rsCg.Fields("num2").Value & "") > 0 Then _jsonWriter.WriteLine("""DateofPurchase"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")
                If Val(Mid(GlYear, 1, 4)) >= 2024 And
                                Val(rsCg.Fields("num3").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""DepositDate"":""" & MdaDate(rsCg.Fields("txt2").Value & "") & """,")
                    _jsonWriter.WriteLine("""AccountNo"":""" & rsCg.Fields("txt5").Value & "" & """" & ",")
                    _jsonWriter.WriteLine("""IFSC"":""" & rsCg.Fields("txt6").Value & "" & """" & ",")
                End If
                _jsonWriter.WriteLine("""AmtDeposited"":" & Val(rsCg.Fields("num3").Value & "") & ",")
                ' Each claim takes at most what is left of Net54F, and the pool then shrinks by
                ' the full claim and stops at 0. For example, a pool of 100000 with claims of
                ' 70000 and 50000 writes 70000 and then 30000.
                If Net54F - Val(rsCg.Fields("num1").Value & "") > 0 Then
                    _jsonWriter.WriteLine("""AmtDeducted"":" & Val(rsCg.Fields("num1").Value & "") & "")
                    DecDedUS = DecDedUS + Val(rsCg.Fields("num1").Value & "")
                Else
                    _jsonWriter.WriteLine("""AmtDeducted"":" & Net54F & "")
                    DecDedUS = DecDedUS + Net54F
                End If
                Net54F = Net54F - Val(rsCg.Fields("num1").Value & "")
                If Net54F < 0 Then Net54F = 0
                rsCg.MoveNext()
                If rsCg.EOF Then
                    WriteJSON("}")
                Else
                    WriteJSON("},")
                End If
            Loop

            WriteJSON("],")

        End If

        rsCg.Close()

        _jsonWriter.WriteLine("""TotDeductClaim"":" & DecDedUS)
        WriteJSON("},")
        ' These totals collect the set-off amounts from each rate block for TotLossSetOff, and
        ' they are subtracted in LossRemainSetOff.
        Dim STCGSET15, STCGSET20, STCGSET30, STCGSETAPP, LTCGSET10, LTCGSET12, LTCGSET20 As Double
        STCGSET15 = 0
        STCGSET20 = 0
        STCGSET30 = 0
        STCGSETAPP = 0
        LTCGSET10 = 0
        LTCGSET12 = 0
        LTCGSET20 = 0
        _jsonWriter.WriteLine("""CurrYrLosses"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""InLossSetOff"":")
        WriteJSON("{")
        ' A negative bucket is written as a positive loss, and a positive bucket as 0. For
        ' example, FinSTCG15 = -12000 writes StclSetoff15Per 12000.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & IIf(FinSTCG15 < 0, FinSTCG15 * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff20Per"":" & IIf(FinSTCG20 < 0, FinSTCG20 * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & IIf(FinSTCG30 < 0, FinSTCG30 * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & IIf(FinSTCGApp < 0, FinSTCGApp * -1, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & IIf(FinLTCG10 < 0, FinLTCG10 * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & IIf(FinLTCG12 < 0, FinLTCG12 * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & IIf(FinLTCG20 < 0, FinLTCG20 * -1, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")


        _jsonWriter.WriteLine("""InStcg15Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinSTCG15 > 0, FinSTCG15, 0) & ",")
        ' In the BCap2014 rows, num1 is the 15 per cent set-off, num7 the 20 per cent, num2 the 30
        ' per cent, num3 the applicable rate, num4 the 10 per cent long-term, num5 the 20 per cent
        ' long-term, and num8 + num9 the 12.5 per cent long-term. Each set-off written is also
        ' added to its total.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & Val(rsCg.Fields("num7").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsCg.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            ' CurrYrCapGain is the positive income less the set-offs. For example, 50000 - 8000 -
            ' 2000 writes 40000. When the bucket is a loss, income is 0 and the result is minus
            ' the set-offs.
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCG15 > 0, FinSTCG15, 0) - Val(rsCg.Fields("num3").Value & "") - Val(rsCg.Fields("num7").Value & ""))
            STCGSET20 = STCGSET20 + Val(rsCg.Fields("num7").Value & "")
            STCGSETAPP = STCGSETAPP + Val(rsCg.Fields("num3").Value & "")


        Else
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCG15 > 0, FinSTCG15, 0))
        End If
        rsCg.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine("""InStcg20Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinSTCG20 > 0, FinSTCG20, 0) & ",")
        ' The BCap2014_20 row supplies the 15 per cent and applicable-rate set-offs against the 20
        ' per cent short-term income.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_20'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsCg.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsCg.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCG20 > 0, FinSTCG20, 0) - Val(rsCg.Fields("num1").Value & "") - Val(rsCg.Fields("num3").Value & ""))
            STCGSET15 = STCGSET15 + Val(rsCg.Fields("num1").Value & "")
            STCGSETAPP = STCGSETAPP + Val(rsCg.Fields("num3").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCG20 > 0, FinSTCG20, 0))
        End If
        rsCg.Close()
        WriteJSON("},")

        ' The 30 per cent block has no set-off row. It writes the positive part of FinSTCG30 as
        ' both income and gain.
        _jsonWriter.WriteLine("""InStcg30Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinSTCG30 > 0, FinSTCG30, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCG30 > 0, FinSTCG30, 0))
        WriteJSON("},")

        _jsonWriter.WriteLine("""InStcgAppRate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinSTCGApp > 0, FinSTCGApp, 0) & ",")
        ' The BCap2014_3 row supplies the 15 and 20 per cent set-offs against the applicable-rate
        ' short-term income.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsCg.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & Val(rsCg.Fields("num7").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCGApp > 0, FinSTCGApp, 0) - Val(rsCg.Fields("num1").Value & "") - Val(rsCg.Fields("num7").Value & "") & "")

            STCGSET15 = STCGSET15 + Val(rsCg.Fields("num1").Value & "")
            STCGSET20 = STCGSET20 + Val(rsCg.Fields("num7").Value & "")
        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinSTCGApp > 0, FinSTCGApp, 0))
        End If
        rsCg.Close()
        WriteJSON("},")

        ' The DTAA rate block is written with constant zeros.
        _jsonWriter.WriteLine("""InStcgDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":0,")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")
        Dim LTCGSETDLTCG10, LTCGSETDLTCG12, TotLTCGSETDLTCG10, TotLTCGSETDLTCG12 As Double
        LTCGSETDLTCG10 = 0 : LTCGSETDLTCG12 = 0 : TotLTCGSETDLTCG10 = 0 : TotLTCGSETDLTCG12 = 0
        ' BCap2014_5 is read here only from 2024 on, with a positive ProvisoCapGain, and with
        ' Tot112L or NatureLTCG positive. Its values are taken only when NatureLTCG is not
        ' positive, which leaves Tot112L as the positive one.
        If Val(Mid(GlYear, 1, 4)) >= 2024 And ProvisoCapGain > 0 And (Tot112L > 0 Or NatureLTCG > 0) Then
            rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsCg.RecordCount > 0 Then
                If NatureLTCG <= 0 Then
                    LTCGSETDLTCG10 = Val(rsCg.Fields("num1").Value & "")
                    LTCGSETDLTCG12 = Val(rsCg.Fields("num2").Value & "")
                    TotLTCGSETDLTCG10 = Val(rsCg.Fields("num3").Value & "")

                End If

            End If
            rsCg.Close()

        End If

        _jsonWriter.WriteLine("""InLtcg10Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinLTCG10 > 0, FinLTCG10, 0) & ",")
        ' The BCap2014_4 row supplies every set-off against the 10 per cent income. For example,
        ' income 100000 with num1 10000 and num5 5000 writes CurrYrCapGain 85000.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsCg.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & Val(rsCg.Fields("num7").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & Val(rsCg.Fields("num2").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsCg.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & Val(rsCg.Fields("num8").Value & "") + Val(rsCg.Fields("num9").Value & "") & ",")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":" & Val(rsCg.Fields("num5").Value & "") & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinLTCG10 > 0, FinLTCG10, 0) - Val(rsCg.Fields("num1").Value & "") - Val(rsCg.Fields("num2").Value & "") - Val(rsCg.Fields("num3").Value & "") - Val(rsCg.Fields("num5").Value & "") - Val(rsCg.Fields("num7").Value & "") - Val(rsCg.Fields("num8").Value & "") - Val(rsCg.Fields("num9").Value & ""))
            STCGSET15 = STCGSET15 + Val(rsCg.Fields("num1").Value & "")
            STCGSET20 = STCGSET20 + Val(rsCg.Fields("num7").Value & "")
            STCGSETAPP = STCGSETAPP + Val(rsCg.Fields("num3").Value & "")
            LTCGSET12 = LTCGSET12 + Val(rsCg.Fields("num8").Value & "") + Val(rsCg.Fields("num9").Value & "")
            LTCGSET20 = LTCGSET20 + Val(rsCg.Fields("num5").Value & "")

        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinLTCG10 > 0, FinLTCG10, 0))
        End If
        rsCg.Close()
        WriteJSON("},")

        _jsonWriter.WriteLine("""InLtcg12_5Per"":")
        WriteJSON("{")
        ' For the 12.5 per cent block, CurrYearIncome is written inside both branches, so it stays
        ' the first member either way.
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_6'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinLTCG12 > 0, FinLTCG12, 0) & ",")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":" & Val(rsCg.Fields("num4").Value & "") & ",")
            LTCGSET10 = LTCGSET10 + Val(rsCg.Fields("num4").Value & "")
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsCg.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & Val(rsCg.Fields("num7").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & Val(rsCg.Fields("num2").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsCg.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":" & Val(rsCg.Fields("num5").Value & "") & ",")

            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinLTCG12 > 0, FinLTCG12, 0) - Val(rsCg.Fields("num1").Value & "") - Val(rsCg.Fields("num2").Value & "") - Val(rsCg.Fields("num3").Value & "") - Val(rsCg.Fields("num4").Value & "") - Val(rsCg.Fields("num5").Value & "") - Val(rsCg.Fields("num7").Value & ""))
            STCGSET15 = STCGSET15 + Val(rsCg.Fields("num1").Value & "")
            STCGSET20 = STCGSET20 + Val(rsCg.Fields("num7").Value & "")
            STCGSETAPP = STCGSETAPP + Val(rsCg.Fields("num3").Value & "")
            LTCGSET12 = LTCGSET12 + Val(rsCg.Fields("num8").Value & "") + Val(rsCg.Fields("num9").Value & "")
            LTCGSET20 = LTCGSET20 + Val(rsCg.Fields("num5").Value & "")
        Else
            _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinLTCG12 > 0, FinLTCG12, 0) & ",")
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinLTCG12 > 0, FinLTCG12, 0))
        End If
        WriteJSON("},")
        rsCg.Close()


        _jsonWriter.WriteLine("""InLtcg20Per"":")
        WriteJSON("{")

        _jsonWriter.WriteLine("""CurrYearIncome"":" & IIf(FinLTCG20 > 0, FinLTCG20, 0) & ",")
        rsCg.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_5'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsCg.RecordCount > 0 Then
            _jsonWriter.WriteLine("""StclSetoff15Per"":" & Val(rsCg.Fields("num1").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff20Per"":" & Val(rsCg.Fields("num7").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoff30Per"":" & Val(rsCg.Fields("num2").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":" & Val(rsCg.Fields("num3").Value & "") & ",")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":" & Val(rsCg.Fields("num4").Value & "") & ",")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & Val(rsCg.Fields("num8").Value & "") + Val(rsCg.Fields("num9").Value & "") & ",")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinLTCG20 > 0, FinLTCG20, 0) - Val(rsCg.Fields("num1").Value & "") - Val(rsCg.Fields("num2").Value & "") - Val(rsCg.Fields("num3").Value & "") - Val(rsCg.Fields("num4").Value & "") - Val(rsCg.Fields("num7").Value & "") - Val(rsCg.Fields("num8").Value & "") - Val(rsCg.Fields("num9").Value & ""))
            STCGSET15 = STCGSET15 + Val(rsCg.Fields("num1").Value & "")
            STCGSET20 = STCGSET20 + Val(rsCg.Fields("num7").Value & "")
            STCGSETAPP = STCGSETAPP + Val(rsCg.Fields("num3").Value & "")
            LTCGSET12 = LTCGSET12 + Val(rsCg.Fields("num8").Value & "") + Val(rsCg.Fields("num9").Value & "")
            LTCGSET10 = LTCGSET10 + Val(rsCg.Fields("num4").Value & "")
            LTCGSET20 = LTCGSET20 + Val(rsCg.Fields("num5").Value & "")

        Else
            _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
            _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
            _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
            _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
            _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOff12_5Per"":0,")
            _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0,")
            _jsonWriter.WriteLine("""CurrYrCapGain"":" & IIf(FinLTCG20 > 0, FinLTCG20, 0))
        End If
        rsCg.Close()

        WriteJSON("},")

        _jsonWriter.WriteLine("""InLtcgDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""CurrYearIncome"":0,")
        _jsonWriter.WriteLine("""StclSetoff15Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff20Per"":0,")
        _jsonWriter.WriteLine("""StclSetoff30Per"":0,")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":0,")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":0,")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":0,")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":0,")
        _jsonWriter.WriteLine("""CurrYrCapGain"":0")
        WriteJSON("},")

        ' These are the totals built from every set-off written in the rate blocks above.
        _jsonWriter.WriteLine("""TotLossSetOff"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & STCGSET15 & ",")
        _jsonWriter.WriteLine("""StclSetoff20Per"":" & STCGSET20 & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & STCGSET30 & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & STCGSETAPP & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & LTCGSET10 & ",")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & LTCGSET12 & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & LTCGSET20 & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LossRemainSetOff"":")
        WriteJSON("{")
        ' The remaining loss is the loss less what was set off. For example, FinSTCG15 = -12000
        ' with STCGSET15 = 8000 writes 4000. A positive bucket writes 0.
        _jsonWriter.WriteLine("""StclSetoff15Per"":" & IIf(FinSTCG15 < 0, FinSTCG15 * -1 - STCGSET15, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff20Per"":" & IIf(FinSTCG20 < 0, FinSTCG20 * -1 - STCGSET20, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoff30Per"":" & IIf(FinSTCG30 < 0, FinSTCG30 * -1 - STCGSET30, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffAppRate"":" & IIf(FinSTCGApp < 0, FinSTCGApp * -1 - STCGSETAPP, 0) & ",")
        _jsonWriter.WriteLine("""StclSetoffDTAARate"":0,")
        _jsonWriter.WriteLine("""LtclSetOff10Per"":" & IIf(FinLTCG10 < 0, FinLTCG10 * -1 - LTCGSET10, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff12_5Per"":" & IIf(FinLTCG12 < 0, FinLTCG12 * -1 - LTCGSET12, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOff20Per"":" & IIf(FinLTCG20 < 0, FinLTCG20 * -1 - LTCGSET20, 0) & ",")
        _jsonWriter.WriteLine("""LtclSetOffDTAARate"":0")
        WriteJSON("}")

        ' This closes CurrYrLosses. The "}," before it closed LossRemainSetOff, which is the last
        ' member and so has no comma.
        WriteJSON("},")

        '*************Accruals& receipt of income from cap gain

        rsCg.Open("select * from ret_cgain where code = '" & codeSql & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        _jsonWriter.WriteLine("""AccruOrRecOfCG"":")
        WriteJSON("{")

        _jsonWriter.WriteLine("""ShortTermUnder15Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' The DateCG rows are read through RowFieldVal: a NULL field or a missing row gives 0.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'DateCGS1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""ShortTermUnder20Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")

        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'DateCGS2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""ShortTermUnder30Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""ShortTermUnderAppRate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' The first period takes Fig_s1_c only when it is positive. The other periods are written
        ' as their value (0 for a NULL field or when there is no row).
        _jsonWriter.WriteLine("""Upto15Of6"":" & IIf(RowFieldVal(rsCg, "Fig_s1_c") > 0, RowFieldVal(rsCg, "Fig_s1_c"), 0) & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rsCg, "Fig_s1") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rsCg, "Fig_s2") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rsCg, "Fig_s3") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rsCg, "Fig_s4"))
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""ShortTermUnderDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LongTermUnder10Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        ' DateCGL1, DateCGL2 and DateCGL3 feed the 10, 12.5 and 20 per cent long-term periods,
        ' just as DateCGS1 and DateCGS2 fed the 15 and 20 per cent short-term ones. txt1 to txt5
        ' follow the period order.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'DateCGL1'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LongTermUnder12_5Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")

        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'DateCGL2'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LongTermUnder20Per"":")
        WriteJSON("{")

        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'DateCGL3'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        _jsonWriter.WriteLine("""Upto15Of6"":" & RowFieldVal(rs, "Txt1") & ",")
        _jsonWriter.WriteLine("""Upto15Of9"":" & RowFieldVal(rs, "Txt2") & ",")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":" & RowFieldVal(rs, "Txt3") & ",")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":" & RowFieldVal(rs, "Txt4") & ",")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & RowFieldVal(rs, "Txt5"))
        rs.Close()
        WriteJSON("}")
        WriteJSON("},")

        _jsonWriter.WriteLine("""LongTermUnderDTAARate"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":0")
        WriteJSON("}")
        WriteJSON("},")


        _jsonWriter.WriteLine("""VDATrnsfGainsUnder30Per"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""DateRange"":")
        WriteJSON("{")
        _jsonWriter.WriteLine("""Upto15Of6"":0,")
        _jsonWriter.WriteLine("""Upto15Of9"":0,")
        _jsonWriter.WriteLine("""Up16Of9To15Of12"":0,")
        _jsonWriter.WriteLine("""Up16Of12To15Of3"":0,")
        ' GLVDAC is put entirely in the last period. The other four VDA periods are constant
        ' zeros.
        _jsonWriter.WriteLine("""Up16Of3To31Of3"":" & GLVDAC)
        WriteJSON("}")
        ' The first brace closes DateRange, this one closes VDATrnsfGainsUnder30Per (the last
        ' member, so no comma), and the next line closes AccruOrRecOfCG.
        WriteJSON("}")
        WriteJSON("},")
        rsCg.Close()

        ' From 2023 on, a negative TotCGIncome counts as 0 before GLVDAC is added. For example,
        ' -5000 with GLVDAC 2000 writes SumOfCGIncm 0 and IncChargeableHeadCapGain 2000.
        If Val(Mid(GlYear, 1, 4)) >= 2023 Then
            _jsonWriter.WriteLine("""SumOfCGIncm"":" & IIf(TotCGIncome > 0, TotCGIncome, 0) & ",")
            _jsonWriter.WriteLine("""IncmFromVDATrnsf"":" & GLVDAC & ",")
            _jsonWriter.WriteLine("""IncChargeableHeadCapGain"":" & IIf(TotCGIncome > 0, TotCGIncome + GLVDAC, GLVDAC))
        Else
            ' Before 2023 the total is written as-is, even when it is negative, and GLVDAC is not
            ' added.
            _jsonWriter.WriteLine("""IncChargeableHeadCapGain"":" & TotCGIncome)
        End If
        ' This closes the ScheduleCG object. It ends with a comma, so the enclosing object must
        ' have another member after it.
        WriteJSON("},")

    End Sub

End Class

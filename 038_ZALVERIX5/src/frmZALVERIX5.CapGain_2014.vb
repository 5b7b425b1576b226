' Writes the capital gains schedule of an XML tax return as hand-built tags, appended line by line
' to a text file. The figures come from efile rows, chosen by client code and type, and from the
' client's ret_cgain row. Control runs top to bottom: the deemed-transfer sums are read first,
' then the short-term sections, the long-term sections, the deduction claims, the current-year
' loss set-off table and the accrual-by-date-range table. While the gain sections are written,
' their gains are added into five rate buckets, and those buckets drive the loss set-off table.
' The first four characters of GlYear, read as a number, decide which tags are written, so one
' method serves several years of the schema.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

#Region "FORM 2014 CAP_GAIN"
    ''' <summary>
    ''' Reads the members Glcode, GlYear, ClientPath and con, and sets mdMain.CFIG1 to CFIG5. It
    ''' needs con open and the client's efile and ret_cgain rows saved before it runs. Tags are
    ''' opened and closed by hand in a fixed order, so any added element needs both its open and
    ''' close lines placed where the schema expects them.
    ''' </summary>
    Private Sub CapGain_2014()
        Dim fs00 As FileStream
        ' Sum of num3 over L_2015_DEEM rows, read only for years from 2015; it stays 0 for earlier
        ' years. It is taken off the SaleofAssetNA consideration, balance and gain, and added to
        ' TotalAmtDeemedLtcg.
        Dim lonTransfer As Double = 0
        Dim rs As ADODB.Recordset
        Dim rs_newF As ADODB.Recordset
        ' Sum of num3 over S_2015_DEEM rows, read only for years from 2015. It is taken off the
        ' SaleOnOtherAssets consideration, balance and gain, and added to TotalAmtDeemedStcg.
        Dim shrTransfer As Double = 0
        Dim STR_1 As String
        Dim oWrite As IO.StreamWriter
        ' Running totals for the five rate buckets whose set-off tags they later fill. After all
        ' the gain sections, a negative total is a loss to set off and a positive total is
        ' current-year income.
        Dim STCG_15_Old As Double = 0
        Dim STCG_30_Old As Double = 0
        Dim STCG_Sp_Old As Double = 0
        Dim LTCG_10_Old As Double = 0
        Dim LTCG_20_Old As Double = 0
        ' Doubles each single quote, so a client code containing an apostrophe stays inside the
        ' quoted literal of every SQL string built below.
        Dim codeSql As String = Replace(Trim(Glcode), "'", "''")
        rs = New ADODB.Recordset
        ' Client-side cursors opened static give a real RecordCount, and the many RecordCount > 0
        ' tests below depend on that rather than on EOF.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs_newF = New ADODB.Recordset
        rs_newF.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' FileMode.Append creates the file if it is missing and adds this schedule after whatever
        ' is already in it. The writer is created before Try, so a failure to open the file leaves
        ' the method without reaching the Finally.
        fs00 = New FileStream(ClientPath & "_Dup", FileMode.Append)
        oWrite = New IO.StreamWriter(fs00)
        ' The Finally closes the writer even when a query or a field read throws part way through;
        ' the file then holds only the tags written up to that point.
        Try
        STR_1 = ""

        ' Val of the first four characters turns a year string starting with 2015 into the number
        ' 2015, and the same test gates many tags below.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' An aggregate without GROUP BY returns one row even when nothing matches, so
            ' RecordCount is 1 and a Null sum turns into 0 through Val(Null & ""). The field is
            ' read as ttt, which matches the TTT alias because ADO field names are not
            ' case-sensitive.
            rs_newF.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_newF.RecordCount > 0 Then
                rs_newF.MoveLast()
                lonTransfer = Val(rs_newF.Fields("ttt").Value & "")
            End If
            rs_newF.Close()
            rs_newF.Open("select sum(num3) as [TTT] from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_newF.RecordCount > 0 Then
                rs_newF.MoveLast()
                shrTransfer = Val(rs_newF.Fields("ttt").Value & "")
            End If
            rs_newF.Close()
        End If

        oWrite.WriteLine("<ScheduleCG>")

        oWrite.WriteLine("<ShortTermCapGain>")

        ' Cap2014_1 supplies one short-term land and building sale. Only the row under the cursor
        ' after the open is read, num1 to num10 fill the tags in order, and the whole element is
        ' left out when there is no row.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<SaleofLandBuild>")
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            oWrite.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            oWrite.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            oWrite.WriteLine("<DeductSec48>")
            oWrite.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            oWrite.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            oWrite.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            oWrite.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            oWrite.WriteLine("</DeductSec48>")
            oWrite.WriteLine("<BalanceCG>" & Val(rs.Fields("num8").Value & "") & "</BalanceCG>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet receives the writer between the opening exemption tag and the grand total.
            ' Each section passes its own number (1 here, then 6, 2, 3, 4 and 5 further down).
            FillExDet(1, oWrite)
            oWrite.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' num10 is added as stored, with no change of sign, so a loss kept as a negative
            ' number lowers the applicable-rate total.
            STCG_Sp_Old = STCG_Sp_Old + Val(rs.Fields("num10").Value & "")
            oWrite.WriteLine("</SaleofLandBuild>")
        End If
        rs.Close()

        ' The short-term slump sale is written with zeros in every year; no table feeds it.
        oWrite.WriteLine("<SlumpSaleInStcg>")
        oWrite.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
        oWrite.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
        oWrite.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
        oWrite.WriteLine("</SlumpSaleInStcg>")

        ' NCAP1 and NCAP2 together make one EquityMFonSTT entry. NCAP1 gives the consideration and
        ' the first costs, then it is closed and NCAP2 is opened in the same recordset for the
        ' rest of the element. Either path leaves exactly one open recordset for the Close after
        ' End If.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<EquityMFonSTT>")
            oWrite.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            oWrite.WriteLine("<EquityMFonSTTDtls>")
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("txt1").Value & "") & "</FullConsideration>")
            oWrite.WriteLine("<DeductSec48>")
            oWrite.WriteLine("<AquisitCost>" & Val(rs.Fields("txt2").Value & "") & "</AquisitCost>")
            oWrite.WriteLine("<ImproveCost>" & Val(rs.Fields("txt3").Value & "") & "</ImproveCost>")
            oWrite.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num1").Value & "") & "</ExpOnTrans>")
            rs.Close()
            ' Precondition: an NCAP2 row must exist whenever an NCAP1 row does, because its fields
            ' are read straight after the open with no row check.
            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'NCAP2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            oWrite.WriteLine("<TotalDedn>" & Val(rs.Fields("txt1").Value & "") & "</TotalDedn>")
            oWrite.WriteLine("</DeductSec48>")
            oWrite.WriteLine("<BalanceCG>" & Val(rs.Fields("txt2").Value & "") & "</BalanceCG>")
            oWrite.WriteLine("<LossSec94of7Or94of8>" & Val(rs.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num1").Value & "") & "</CapgainonAssets>")

            ' NCAP2 num1 is both the gain written to the tag and the amount added to the 15%
            ' short-term total.
            STCG_15_Old = STCG_15_Old + Val(rs.Fields("num1").Value & "")
            oWrite.WriteLine("</EquityMFonSTTDtls>")
            oWrite.WriteLine("</EquityMFonSTT>")
        End If
        rs.Close()

        ' The NRI sections hold fixed zeros. From 2018 four unquoted-share fields, also zero, are
        ' added at the start of NRISecur115AD.
        oWrite.WriteLine("<NRITransacSec48Dtl>")
        oWrite.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        oWrite.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        oWrite.WriteLine("</NRITransacSec48Dtl>")
        oWrite.WriteLine("<NRISecur115AD>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            oWrite.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            oWrite.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            oWrite.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            oWrite.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        oWrite.WriteLine("<FullConsideration>0</FullConsideration>")
        oWrite.WriteLine("<DeductSec48>")
        oWrite.WriteLine("<AquisitCost>0</AquisitCost>")
        oWrite.WriteLine("<ImproveCost>0</ImproveCost>")
        oWrite.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        oWrite.WriteLine("<TotalDedn>0</TotalDedn>")
        oWrite.WriteLine("</DeductSec48>")
        oWrite.WriteLine("<BalanceCG>0</BalanceCG>")
        oWrite.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        oWrite.WriteLine("<CapgainonAssets>0</CapgainonAssets>")
        oWrite.WriteLine("</NRISecur115AD>")

        ' This ret_cgain recordset stays open until after TotalSTCG. Through RowFieldVal it feeds
        ' SaleOnOtherAssets, the deemed short-term part and the total, with no RecordCount check.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        oWrite.WriteLine("<SaleOnOtherAssets>")

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' For the short-term block, SHR_OTH txt1 fills three of the four unquoted-share fields
            ' and txt2 fills the fourth; with no row, all four are 0. The long-term block further
            ' down uses txt3 and txt4 of the same row in the same way.
            rs_newF.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_newF.RecordCount > 0 Then
                oWrite.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs_newF.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                oWrite.WriteLine("<FairMrktValueUnqshr>" & Val(rs_newF.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                oWrite.WriteLine("<FullValueConsdSec50CA>" & Val(rs_newF.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                oWrite.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs_newF.Fields("txt2").Value & "") & "</FullValueConsdOthUnqshr>")
            Else
                oWrite.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                oWrite.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                oWrite.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                oWrite.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            rs_newF.Close()
        End If

        ' Arithmetic binds tighter than &, so the subtraction happens before concatenation. For
        ' example, fig_607 of 500000 with shrTransfer of 20000 writes 480000.
        oWrite.WriteLine("<FullConsideration>" & RowFieldVal(rs, "fig_607") - shrTransfer & "</FullConsideration>")
        oWrite.WriteLine("<DeductSec48>")
        oWrite.WriteLine("<AquisitCost>" & RowFieldVal(rs, "fig_609") & "</AquisitCost>")
        oWrite.WriteLine("<ImproveCost>" & RowFieldVal(rs, "fig_610") & "</ImproveCost>")
        oWrite.WriteLine("<ExpOnTrans>" & RowFieldVal(rs, "fig_611") & "</ExpOnTrans>")
        oWrite.WriteLine("<TotalDedn>" & RowFieldVal(rs, "fig_biv") & "</TotalDedn>")
        oWrite.WriteLine("</DeductSec48>")
        oWrite.WriteLine("<BalanceCG>" & RowFieldVal(rs, "fig_616") - shrTransfer & "</BalanceCG>")
        oWrite.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(rs, "fig_947") & "</LossSec94of7Or94of8>")
        ' From 2016 DeemedSTCGDeprAsset sits inside SaleOnOtherAssets. Before 2016 it is written
        ' after the deemed-gain part instead, so in any year the tag appears once.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            oWrite.WriteLine("<DeemedSTCGDeprAsset>" & RowFieldVal(rs, "fig_643") & "</DeemedSTCGDeprAsset>")
        End If
        oWrite.WriteLine("<ExemptionOrDednUs54>")
        FillExDet(6, oWrite)
        oWrite.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3250") & "</ExemptionGrandTotal>")
        oWrite.WriteLine("</ExemptionOrDednUs54>")
        ' From 2019 the gain also adds fig_643. For example, fig_2f of 100000, shrTransfer of
        ' 20000 and fig_643 of 5000 give 85000, while an earlier year gives 80000.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then
            oWrite.WriteLine("<CapgainonAssets>" & RowFieldVal(rs, "fig_2f") - shrTransfer & "</CapgainonAssets>")
        Else
            oWrite.WriteLine("<CapgainonAssets>" & RowFieldVal(rs, "fig_2f") - shrTransfer + RowFieldVal(rs, "fig_643") & "</CapgainonAssets>")
        End If

        oWrite.WriteLine("</SaleOnOtherAssets>")

        ' The applicable-rate total takes fig_2f as stored, without the shrTransfer deduction or
        ' the fig_643 addition used in the tag above; fig_643 is added to the total separately
        ' further down.
        STCG_Sp_Old = STCG_Sp_Old + RowFieldVal(rs, "fig_2f")
        ' Before 2015 only a zero deemed gain can be written. A non-zero fig_3255 shows a message,
        ' and End then stops the program at once, so none of the remaining tags are written.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            If RowFieldVal(rs, "fig_3255") = 0 Then
                oWrite.WriteLine("<AmtDeemedCGSec54Dtls>")
                oWrite.WriteLine("<ExemptionOrDednUs54>")
                oWrite.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3255") & "</ExemptionGrandTotal>")
                oWrite.WriteLine("</ExemptionOrDednUs54>")
                oWrite.WriteLine("</AmtDeemedCGSec54Dtls>")
            Else
                MsgBox("Please contact JALRIVIA for Deemed gain u/s 54")
                End
            End If
        Else
            ' This first query only tests whether any S_2015_DEEM row exists, which sets the flag
            ' to Y or N. The rows themselves are then read in two groups by txt2, non-54B and 54B,
            ' both ordered by num1.
            rs_newF.Open("select * from efile where code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_newF.RecordCount > 0 Then
                rs_newF.Close()
                rs_newF.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                oWrite.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                ' Each non-54B row becomes one UnutilizedCgPrvYrDtls entry. The flag is still Y
                ' when every row is 54B and this block is skipped.
                If rs_newF.RecordCount > 0 Then
                rs_newF.MoveFirst()
                oWrite.WriteLine("<UnutilizedCg>")
                Do While rs_newF.EOF = False
                    oWrite.WriteLine("<UnutilizedCgPrvYrDtls>")
                    oWrite.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_newF.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    oWrite.WriteLine("<SectionClmd>" & rs_newF.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are written as the acquisition year.
                    oWrite.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_newF.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    oWrite.WriteLine("<AmtUtilized>" & rs_newF.Fields("num2").Value & "" & "</AmtUtilized>")
                    oWrite.WriteLine("<AmtUnutilized>" & rs_newF.Fields("num3").Value & "" & "</AmtUnutilized>")
                    oWrite.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rs_newF.MoveNext()
                Loop
                oWrite.WriteLine("</UnutilizedCg>")
                End If
                rs_newF.Close()
                rs_newF.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'S_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                ' For 54B rows there is no loop: only the first row, the one with the lowest num1,
                ' goes into UnutilizedCgConst.
                If rs_newF.RecordCount > 0 Then
                    rs_newF.MoveFirst()
                    oWrite.WriteLine("<UnutilizedCgConst>")
                    oWrite.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    oWrite.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_newF.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    oWrite.WriteLine("<SectionClmd>" & rs_newF.Fields("txt2").Value & "" & "</SectionClmd>")
                    oWrite.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_newF.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    oWrite.WriteLine("<AmtUtilized>" & rs_newF.Fields("num2").Value & "" & "</AmtUtilized>")
                    oWrite.WriteLine("<AmtUnutilized>" & rs_newF.Fields("num3").Value & "" & "</AmtUnutilized>")
                    oWrite.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    oWrite.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                oWrite.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If
            ' Closes whichever recordset the branch above left open: the 54B query on the Y path,
            ' or the existence test on the N path.
            rs_newF.Close()
            ' AmtDeemedStcg appears only when fig_3255 is non-zero, but the total is written in
            ' either case and includes the deemed transfer. For example, fig_3255 of 0 with
            ' shrTransfer of 15000 omits the first tag and writes a total of 15000.
            If RowFieldVal(rs, "fig_3255") <> 0 Then oWrite.WriteLine("<AmtDeemedStcg>" & RowFieldVal(rs, "fig_3255") & "</AmtDeemedStcg>")
            oWrite.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(rs, "fig_3255") + shrTransfer & "</TotalAmtDeemedStcg>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                oWrite.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            oWrite.WriteLine("<TotalAmtTaxUsDTAAStcg>0</TotalAmtTaxUsDTAAStcg>")
        End If

        ' The deemed gain and the depreciable-asset gain join the applicable-rate total in every
        ' year, whichever branch ran above.
        STCG_Sp_Old = STCG_Sp_Old + RowFieldVal(rs, "fig_3255")
        If Val(Mid(GlYear, 1, 4)) < 2016 Then oWrite.WriteLine("<DeemedSTCGDeprAsset>" & RowFieldVal(rs, "fig_643") & "</DeemedSTCGDeprAsset>")
        STCG_Sp_Old = STCG_Sp_Old + RowFieldVal(rs, "fig_643")

        ' TotalSTCG is copied from fig_3260; it is not summed from the tags written above.
        oWrite.WriteLine("<TotalSTCG>" & RowFieldVal(rs, "fig_3260") & "</TotalSTCG>")
        rs.Close()

        oWrite.WriteLine("</ShortTermCapGain>")

        oWrite.WriteLine("<LongTermCapGain>")
        ' Same layout as the short-term Cap2014_1 block, with exemption section 2. The gain goes
        ' into the 20% long-term total, and the element is left out when there is no row.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_2'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<SaleofLandBuild>")
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            oWrite.WriteLine("<PropertyValuation>" & Val(rs.Fields("num2").Value & "") & "</PropertyValuation>")
            oWrite.WriteLine("<FullConsideration50C>" & Val(rs.Fields("num3").Value & "") & "</FullConsideration50C>")
            oWrite.WriteLine("<DeductSec48>")
            oWrite.WriteLine("<AquisitCost>" & Val(rs.Fields("num4").Value & "") & "</AquisitCost>")
            oWrite.WriteLine("<ImproveCost>" & Val(rs.Fields("num5").Value & "") & "</ImproveCost>")
            oWrite.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num6").Value & "") & "</ExpOnTrans>")
            oWrite.WriteLine("<TotalDedn>" & Val(rs.Fields("num7").Value & "") & "</TotalDedn>")
            oWrite.WriteLine("</DeductSec48>")
            oWrite.WriteLine("<BalanceCG>" & Val(rs.Fields("num8").Value & "") & "</BalanceCG>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(2, oWrite)
            oWrite.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num10").Value & "") & "</CapgainonAssets>")
            LTCG_20_Old = LTCG_20_Old + Val(rs.Fields("num10").Value & "")
            oWrite.WriteLine("</SaleofLandBuild>")
        End If
        rs.Close()

        ' CG_2014_B fields txt17 to txt20 and date1 carry the slump sale figures, each passed
        ' through Val. Without a row the same element is written with zeros, so SlumpSaleInLtcg is
        ' present either way.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'CG_2014_B'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<SlumpSaleInLtcg>")
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("txt17").Value & "") & "</FullConsideration>")
            oWrite.WriteLine("<NetWorthOfDivision>" & Val(rs.Fields("txt18").Value & "") & "</NetWorthOfDivision>")
            oWrite.WriteLine("<SlumpBalance>" & Val(rs.Fields("txt19").Value & "") & "</SlumpBalance>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            oWrite.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("txt20").Value & "") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("date1").Value & "") & "</CapgainonAssets>")
            oWrite.WriteLine("</SlumpSaleInLtcg>")
        Else
            oWrite.WriteLine("<SlumpSaleInLtcg>")
            oWrite.WriteLine("<FullConsideration>" & 0 & "</FullConsideration>")
            oWrite.WriteLine("<NetWorthOfDivision>" & 0 & "</NetWorthOfDivision>")
            oWrite.WriteLine("<SlumpBalance>" & 0 & "</SlumpBalance>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            oWrite.WriteLine("<ExemptionGrandTotal>" & 0 & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & 0 & "</CapgainonAssets>")
            oWrite.WriteLine("</SlumpSaleInLtcg>")
        End If
        rs.Close()

        ' Bonds and debentures: num1 to num8 fill the tags in order, and the gain goes into the
        ' 20% long-term total. The element is left out when there is no row.
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<SaleofBondsDebntr>")
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("num1").Value & "") & "</FullConsideration>")
            oWrite.WriteLine("<DeductSec48>")
            oWrite.WriteLine("<AquisitCost>" & Val(rs.Fields("num2").Value & "") & "</AquisitCost>")
            oWrite.WriteLine("<ImproveCost>" & Val(rs.Fields("num3").Value & "") & "</ImproveCost>")
            oWrite.WriteLine("<ExpOnTrans>" & Val(rs.Fields("num4").Value & "") & "</ExpOnTrans>")
            oWrite.WriteLine("<TotalDedn>" & Val(rs.Fields("num5").Value & "") & "</TotalDedn>")
            oWrite.WriteLine("</DeductSec48>")
            oWrite.WriteLine("<BalanceCG>" & Val(rs.Fields("num6").Value & "") & "</BalanceCG>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(3, oWrite)
            oWrite.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("num8").Value & "") & "</CapgainonAssets>")
            LTCG_20_Old = LTCG_20_Old + Val(rs.Fields("num8").Value & "")
            oWrite.WriteLine("</SaleofBondsDebntr>")
        End If
        rs.Close()

        ' The ret_cgain row is reopened for each section that uses it. Here the fig_3355 group
        ' forms the Proviso112 entry, whose gain feeds the 10% long-term total.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<Proviso112Applicable>")
            oWrite.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            oWrite.WriteLine("<Proviso112Applicabledtls>")
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_3355").Value & "") & "</FullConsideration>")
            oWrite.WriteLine("<DeductSec48>")
            oWrite.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_bi").Value & "") & "</AquisitCost>")
            oWrite.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_bii").Value & "") & "</ImproveCost>")
            oWrite.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
            oWrite.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_3360").Value & "") & "</TotalDedn>")
            oWrite.WriteLine("</DeductSec48>")
            oWrite.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_3365").Value & "") & "</BalanceCG>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(4, oWrite)
            oWrite.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            LTCG_10_Old = LTCG_10_Old + Val(rs.Fields("fig_3e").Value & "")
            oWrite.WriteLine("</Proviso112Applicabledtls>")
            oWrite.WriteLine("</Proviso112Applicable>")
        End If
        rs.Close()

        oWrite.WriteLine("<NRIProvisoSec48>")
        oWrite.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        oWrite.WriteLine("<ExemptionOrDednUs54>")
        oWrite.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
        oWrite.WriteLine("</ExemptionOrDednUs54>")
        oWrite.WriteLine("<BalanceCG>0</BalanceCG>")
        ' The listed and unlisted security tags exist only before 2015; later years close
        ' NRIProvisoSec48 after BalanceCG.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            oWrite.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            oWrite.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If
        oWrite.WriteLine("</NRIProvisoSec48>")

        ' This recordset stays open until after IncChargeableHeadCapGain. The deemed long-term
        ' part and the totals below read it through RowFieldVal even when SaleofAssetNA is skipped
        ' for lack of a row.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<SaleofAssetNA>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                rs_newF.Open("select * from efile  where code  = '" & codeSql & "' and  type  = 'SHR_OTH'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_newF.RecordCount > 0 Then
                    oWrite.WriteLine("<FullValueConsdRecvUnqshr>" & Val(rs_newF.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    oWrite.WriteLine("<FairMrktValueUnqshr>" & Val(rs_newF.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    oWrite.WriteLine("<FullValueConsdSec50CA>" & Val(rs_newF.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    oWrite.WriteLine("<FullValueConsdOthUnqshr>" & Val(rs_newF.Fields("txt4").Value & "") & "</FullValueConsdOthUnqshr>")
                Else
                    oWrite.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    oWrite.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    oWrite.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    oWrite.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                rs_newF.Close()
            End If
            ' lonTransfer is taken off the consideration, the balance and the gain. For example,
            ' fig_657 of 800000 with lonTransfer of 50000 writes 750000.
            oWrite.WriteLine("<FullConsideration>" & Val(rs.Fields("fig_657").Value & "") - lonTransfer & "</FullConsideration>")
            oWrite.WriteLine("<DeductSec48>")
            oWrite.WriteLine("<AquisitCost>" & Val(rs.Fields("fig_659").Value & "") & "</AquisitCost>")
            oWrite.WriteLine("<ImproveCost>" & Val(rs.Fields("fig_660").Value & "") & "</ImproveCost>")
            oWrite.WriteLine("<ExpOnTrans>" & Val(rs.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            oWrite.WriteLine("<TotalDedn>" & Val(rs.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            oWrite.WriteLine("</DeductSec48>")
            oWrite.WriteLine("<BalanceCG>" & Val(rs.Fields("fig_666").Value & "") - lonTransfer & "</BalanceCG>")
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(5, oWrite)
            oWrite.WriteLine("<ExemptionGrandTotal>" & Val(rs.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
            oWrite.WriteLine("<CapgainonAssets>" & Val(rs.Fields("fig_2e").Value & "") - lonTransfer & "</CapgainonAssets>")
            LTCG_20_Old = LTCG_20_Old + Val(rs.Fields("fig_2e").Value & "")
            oWrite.WriteLine("</SaleofAssetNA>")
        End If

        ' Long-term counterpart of the deemed short-term part. Before 2015 it writes a plain
        ' exemption total from fig_3385; from 2015 it writes the L_2015_DEEM flag, the non-54B
        ' list, one 54B entry and the deemed totals. Unlike the short-term side, a non-zero
        ' fig_3385 does not stop the program here.
        If Val(Mid(GlYear, 1, 4)) < 2015 Then
            oWrite.WriteLine("<ExemptionOrDednUs54>")
            oWrite.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(rs, "fig_3385") & "</ExemptionGrandTotal>")
            oWrite.WriteLine("</ExemptionOrDednUs54>")
        Else
            rs_newF.Open("select * from efile where code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs_newF.RecordCount > 0 Then
                rs_newF.Close()
                rs_newF.Open("select * from efile where txt2<>'54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                oWrite.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                If rs_newF.RecordCount > 0 Then
                rs_newF.MoveFirst()
                oWrite.WriteLine("<UnutilizedCg>")
                Do While rs_newF.EOF = False
                    oWrite.WriteLine("<UnutilizedCgPrvYrDtls>")
                    oWrite.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_newF.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    oWrite.WriteLine("<SectionClmd>" & rs_newF.Fields("txt2").Value & "" & "</SectionClmd>")
                    oWrite.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_newF.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    oWrite.WriteLine("<AmtUtilized>" & rs_newF.Fields("num2").Value & "" & "</AmtUtilized>")
                    oWrite.WriteLine("<AmtUnutilized>" & rs_newF.Fields("num3").Value & "" & "</AmtUnutilized>")
                    oWrite.WriteLine("</UnutilizedCgPrvYrDtls>")
                    rs_newF.MoveNext()
                Loop
                oWrite.WriteLine("</UnutilizedCg>")
                End If
                rs_newF.Close()
                rs_newF.Open("select * from efile where txt2='54B' and code = '" & codeSql & "' and type = 'L_2015_DEEM' order by num1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs_newF.RecordCount > 0 Then
                    rs_newF.MoveFirst()
                    oWrite.WriteLine("<UnutilizedCgConst>")
                    oWrite.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    oWrite.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & rs_newF.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    oWrite.WriteLine("<SectionClmd>" & rs_newF.Fields("txt2").Value & "" & "</SectionClmd>")
                    oWrite.WriteLine("<YrInWhichAssetAcq>" & Mid(rs_newF.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    oWrite.WriteLine("<AmtUtilized>" & rs_newF.Fields("num2").Value & "" & "</AmtUtilized>")
                    oWrite.WriteLine("<AmtUnutilized>" & rs_newF.Fields("num3").Value & "" & "</AmtUnutilized>")
                    oWrite.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    oWrite.WriteLine("</UnutilizedCgConst>")
                End If
            Else
                oWrite.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If
            rs_newF.Close()
            If RowFieldVal(rs, "fig_3385") <> 0 Then oWrite.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(rs, "fig_3385") & "</AmtDeemedLtcg>")

            ' The total adds lonTransfer to fig_3385. For example, fig_3385 of 0 with lonTransfer
            ' of 50000 leaves out AmtDeemedLtcg and writes a total of 50000.
            oWrite.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(rs, "fig_3385") + lonTransfer & "</TotalAmtDeemedLtcg>")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                oWrite.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If

            oWrite.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' As on the short-term side, fig_3385 joins the 20% total in every year.
        LTCG_20_Old = LTCG_20_Old + RowFieldVal(rs, "fig_3385")
        oWrite.WriteLine("<TotalLTCG>" & RowFieldVal(rs, "fig_3390") & "</TotalLTCG>")
        oWrite.WriteLine("</LongTermCapGain>")
        ' The head total fig_3400 is written after LongTermCapGain closes, as its sibling inside
        ' ScheduleCG.
        oWrite.WriteLine("<IncChargeableHeadCapGain>" & RowFieldVal(rs, "fig_3400") & "</IncChargeableHeadCapGain>")
        rs.Close()

        ' STR_DedTot adds up num1 of every claim row written and becomes TotDeductClaim. For
        ' example, rows of 10000 and 5000 give 15000; with no rows it is 0.
        Dim STR_DedTot As Double = 0
        oWrite.WriteLine("<DeducClaimInfo>")
        ' Before 2018 every Cap2014_4 row is listed in the general DeducClaimDtls form, with its
        ' section code upper-cased. From 2018 the rows are sorted by txt1 and each must be a 54EC
        ' claim, written in its own element.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While rs.EOF = False
                    oWrite.WriteLine("<DeducClaimDtls>")
                    oWrite.WriteLine("<DeductedSecCode>" & UCase(rs.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    oWrite.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                    oWrite.WriteLine("<CostofAsset>" & Val(rs.Fields("num2").Value & "") & "</CostofAsset>")
                    ' txt2 goes through the shared date-conversion helper before it is written as
                    ' the acquisition date.
                    oWrite.WriteLine("<DateofAcquist>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofAcquist>")
                    oWrite.WriteLine("<AmtDeposited>" & Val(rs.Fields("num3").Value & "") & "</AmtDeposited>")
                    oWrite.WriteLine("</DeducClaimDtls>")
                    STR_DedTot = STR_DedTot + Val(rs.Fields("num1").Value & "")
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        Else
            rs.Open("select * from efile where code = '" & codeSql & "' and type = 'Cap2014_4' order by txt1", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                rs.MoveFirst()
                Do While rs.EOF = False
                    ' UCase lets 54ec in any letter case match. Any other section code shows a
                    ' message, and End stops the program, so the rest of the schedule is not
                    ' written.
                    If UCase(rs.Fields("txt1").Value & "") = "54EC" Then
                        oWrite.WriteLine("<DeducClaimDtlsUs54EC>")
                        oWrite.WriteLine("<DateofTransfer>" & JalriviaDate(rs.Fields("txt4").Value & "") & "</DateofTransfer>")
                        oWrite.WriteLine("<AmtInvested>" & Val(rs.Fields("num2").Value & "") & "</AmtInvested>")
                        oWrite.WriteLine("<DateofInvestment>" & JalriviaDate(rs.Fields("txt2").Value & "") & "</DateofInvestment>")
                        oWrite.WriteLine("<AmtDeducted>" & Val(rs.Fields("num1").Value & "") & "</AmtDeducted>")
                        oWrite.WriteLine("</DeducClaimDtlsUs54EC>")
                    Else
                        MsgBox("Please contact JALRIVIA for Capital Gain Ded.")
                        End
                    End If
                    STR_DedTot = STR_DedTot + Val(rs.Fields("num1").Value & "")
                    rs.MoveNext()
                Loop
            End If
            rs.Close()
        End If
        oWrite.WriteLine("<TotDeductClaim>" & STR_DedTot & "</TotDeductClaim>")
        oWrite.WriteLine("</DeducClaimInfo>")

        ' Each negative bucket is written as a positive loss, and a bucket with a gain writes 0.
        ' For example, STCG_15_Old of -3000 writes 3000, and one of 2000 writes 0.
        oWrite.WriteLine("<CurrYrLosses>")
        oWrite.WriteLine("<InLossSetOff>")
        oWrite.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        oWrite.WriteLine("<StclSetoff15Per>" & IIf(STCG_15_Old < 0, STCG_15_Old * -1, 0) & "</StclSetoff15Per>")
        oWrite.WriteLine("<StclSetoff30Per>" & IIf(STCG_30_Old < 0, STCG_30_Old * -1, 0) & "</StclSetoff30Per>")
        oWrite.WriteLine("<StclSetoffAppRate>" & IIf(STCG_Sp_Old < 0, STCG_Sp_Old * -1, 0) & "</StclSetoffAppRate>")
        oWrite.WriteLine("<LtclSetOff10Per>" & IIf(LTCG_10_Old < 0, LTCG_10_Old * -1, 0) & "</LtclSetOff10Per>")
        oWrite.WriteLine("<LtclSetOff20Per>" & IIf(LTCG_20_Old < 0, LTCG_20_Old * -1, 0) & "</LtclSetOff20Per>")
        oWrite.WriteLine("</InLossSetOff>")

        ' In VB.NET the As Double applies to all five names. These totals collect the set-offs
        ' from the BCap2014 rows below, feed TotLossSetOff and are subtracted in LossRemainSetOff.
        Dim STCG_150, STCG_300, STCG_APP, LTCG_100, LTCG_200 As Double
        STCG_150 = 0
        STCG_300 = 0
        STCG_APP = 0
        LTCG_100 = 0
        LTCG_200 = 0

        ' Each In block writes the bucket's positive income, the set-offs taken from its BCap2014
        ' row, and CurrYrCapGain as that income minus the set-offs.
        oWrite.WriteLine("<InStcg15Per>")
        oWrite.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        oWrite.WriteLine("<CurrYearIncome>" & IIf(STCG_15_Old > 0, STCG_15_Old, 0) & "</CurrYearIncome>")
        oWrite.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_1'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            ' num3 of BCap2014_1 fills StclSetoffAppRate, so it is counted in the applicable-rate
            ' set-off total.
            STCG_APP = STCG_APP + Val(rs.Fields("num3").Value & "")
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(STCG_15_Old > 0, STCG_15_Old, 0) - Val(rs.Fields("num3").Value & "") & "</CurrYrCapGain>")
            ' mdMain.CFIG1 is set only when a BCap2014_1 row exists; otherwise this method leaves
            ' it unchanged. CFIG3, CFIG4 and CFIG5 follow the same rule, while CFIG2 is set in
            ' every case.
            mdMain.CFIG1 = IIf(STCG_15_Old > 0, STCG_15_Old, 0) - Val(rs.Fields("num3").Value & "")
        Else
            oWrite.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(STCG_15_Old > 0, STCG_15_Old, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        oWrite.WriteLine("</InStcg15Per>")

        oWrite.WriteLine("<InStcg30Per>")
        oWrite.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        oWrite.WriteLine("<CurrYearIncome>" & IIf(STCG_30_Old > 0, STCG_30_Old, 0) & "</CurrYearIncome>")
        oWrite.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        oWrite.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        oWrite.WriteLine("<CurrYrCapGain>" & IIf(STCG_30_Old > 0, STCG_30_Old, 0) & "</CurrYrCapGain>")
        mdMain.CFIG2 = IIf(STCG_30_Old > 0, STCG_30_Old, 0)
        oWrite.WriteLine("</InStcg30Per>")

        oWrite.WriteLine("<InStcgAppRate>")
        oWrite.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        oWrite.WriteLine("<CurrYearIncome>" & IIf(STCG_Sp_Old > 0, STCG_Sp_Old, 0) & "</CurrYearIncome>")
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_3'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' BCap2014_3 num1 is the 15% short-term loss set off against the applicable-rate gain,
            ' so it is added to STCG_150.
            oWrite.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            STCG_150 = STCG_150 + Val(rs.Fields("num1").Value & "")
            oWrite.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(STCG_Sp_Old > 0, STCG_Sp_Old, 0) - Val(rs.Fields("num1").Value & "") & "</CurrYrCapGain>")
            mdMain.CFIG3 = IIf(STCG_Sp_Old > 0, STCG_Sp_Old, 0) - Val(rs.Fields("num1").Value & "")
        Else
            oWrite.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            oWrite.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(STCG_Sp_Old > 0, STCG_Sp_Old, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        oWrite.WriteLine("</InStcgAppRate>")

        oWrite.WriteLine("<InLtcg10Per>")
        oWrite.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        oWrite.WriteLine("<CurrYearIncome>" & IIf(LTCG_10_Old > 0, LTCG_10_Old, 0) & "</CurrYearIncome>")
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_4'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            oWrite.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            oWrite.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            oWrite.WriteLine("<LtclSetOff20Per>" & rs.Fields("num5").Value & "</LtclSetOff20Per>")
            STCG_150 = STCG_150 + Val(rs.Fields("num1").Value & "")
            STCG_300 = STCG_300 + Val(rs.Fields("num2").Value & "")
            STCG_APP = STCG_APP + Val(rs.Fields("num3").Value & "")
            LTCG_200 = LTCG_200 + Val(rs.Fields("num5").Value & "")
            ' All four set-offs are subtracted, and nothing clamps the result at 0. For example,
            ' LTCG_10_Old of 40000 with num1 of 1000, num2 of 0, num3 of 2000 and num5 of 500
            ' gives 36500.
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(LTCG_10_Old > 0, LTCG_10_Old, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "") & "</CurrYrCapGain>")
            mdMain.CFIG4 = IIf(LTCG_10_Old > 0, LTCG_10_Old, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num5").Value & "")
        Else
            oWrite.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            oWrite.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            oWrite.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            oWrite.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(LTCG_10_Old > 0, LTCG_10_Old, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        oWrite.WriteLine("</InLtcg10Per>")

        oWrite.WriteLine("<InLtcg20Per>")
        oWrite.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        oWrite.WriteLine("<CurrYearIncome>" & IIf(LTCG_20_Old > 0, LTCG_20_Old, 0) & "</CurrYearIncome>")
        rs.Open("select * from efile where code = '" & codeSql & "' and type = 'BCap2014_5'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            oWrite.WriteLine("<StclSetoff15Per>" & rs.Fields("num1").Value & "</StclSetoff15Per>")
            oWrite.WriteLine("<StclSetoff30Per>" & rs.Fields("num2").Value & "</StclSetoff30Per>")
            oWrite.WriteLine("<StclSetoffAppRate>" & rs.Fields("num3").Value & "</StclSetoffAppRate>")
            oWrite.WriteLine("<LtclSetOff10Per>" & rs.Fields("num4").Value & "</LtclSetOff10Per>")
            ' Same pattern for the 20% bucket, except that the fourth set-off is the 10% long-term
            ' loss in num4, which is added to LTCG_100.
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(LTCG_20_Old > 0, LTCG_20_Old, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "") & "</CurrYrCapGain>")
            mdMain.CFIG5 = IIf(LTCG_20_Old > 0, LTCG_20_Old, 0) - Val(rs.Fields("num1").Value & "") - Val(rs.Fields("num2").Value & "") - Val(rs.Fields("num3").Value & "") - Val(rs.Fields("num4").Value & "")
            STCG_150 = STCG_150 + Val(rs.Fields("num1").Value & "")
            STCG_300 = STCG_300 + Val(rs.Fields("num2").Value & "")
            STCG_APP = STCG_APP + Val(rs.Fields("num3").Value & "")
            LTCG_100 = LTCG_100 + Val(rs.Fields("num4").Value & "")
        Else
            oWrite.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            oWrite.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            oWrite.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            oWrite.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            oWrite.WriteLine("<CurrYrCapGain>" & IIf(LTCG_20_Old > 0, LTCG_20_Old, 0) & "</CurrYrCapGain>")
        End If
        rs.Close()
        oWrite.WriteLine("</InLtcg20Per>")

        ' TotLossSetOff reports the per-bucket sums gathered from all the BCap2014 rows above.
        oWrite.WriteLine("<TotLossSetOff>")
        oWrite.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        oWrite.WriteLine("<StclSetoff15Per>" & STCG_150 & "</StclSetoff15Per>")
        oWrite.WriteLine("<StclSetoff30Per>" & STCG_300 & "</StclSetoff30Per>")
        oWrite.WriteLine("<StclSetoffAppRate>" & STCG_APP & "</StclSetoffAppRate>")
        oWrite.WriteLine("<LtclSetOff10Per>" & LTCG_100 & "</LtclSetOff10Per>")
        oWrite.WriteLine("<LtclSetOff20Per>" & LTCG_200 & "</LtclSetOff20Per>")
        oWrite.WriteLine("</TotLossSetOff>")

        oWrite.WriteLine("<LossRemainSetOff>")
        oWrite.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        ' The remaining loss is the loss minus what was set off. For example, STCG_15_Old of -3000
        ' with STCG_150 of 1000 leaves 2000; a bucket with a gain writes 0.
        oWrite.WriteLine("<StclSetoff15Per>" & IIf(STCG_15_Old < 0, (STCG_15_Old * -1) - STCG_150, 0) & "</StclSetoff15Per>")
        oWrite.WriteLine("<StclSetoff30Per>" & IIf(STCG_30_Old < 0, (STCG_30_Old * -1) - STCG_300, 0) & "</StclSetoff30Per>")
        oWrite.WriteLine("<StclSetoffAppRate>" & IIf(STCG_Sp_Old < 0, (STCG_Sp_Old * -1) - STCG_APP, 0) & "</StclSetoffAppRate>")
        oWrite.WriteLine("<LtclSetOff10Per>" & IIf(LTCG_10_Old < 0, (LTCG_10_Old * -1) - LTCG_100, 0) & "</LtclSetOff10Per>")
        oWrite.WriteLine("<LtclSetOff20Per>" & IIf(LTCG_20_Old < 0, (LTCG_20_Old * -1) - LTCG_200, 0) & "</LtclSetOff20Per>")
        oWrite.WriteLine("</LossRemainSetOff>")
        oWrite.WriteLine("</CurrYrLosses>")

        ' A fresh ret_cgain read supplies the accrual quarters: the Fig_s1_ fields for 15%
        ' short-term, Fig_s1 to Fig_s4 and Fig_s1_c for applicable-rate short-term, and the Fig_l
        ' fields for the two long-term rates.
        rs.Open("select * from ret_cgain where code = '" & codeSql & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        oWrite.WriteLine("<AccruOrRecOfCG>")
        oWrite.WriteLine("<ShortTermUnder15Per>")
        oWrite.WriteLine("<DateRange>")
        ' Upto15Of6 exists only from 2017, and a value that is not positive is written as 0. The
        ' other quarters are written as their value, 0 for a Null field or when there is no row.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            oWrite.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_s1_5") > 0, RowFieldVal(rs, "Fig_s1_5"), 0) & "</Upto15Of6> ")
        End If
        oWrite.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_s1_1") & "</Upto15Of9> ")
        oWrite.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        oWrite.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        oWrite.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        oWrite.WriteLine("</DateRange>")
        oWrite.WriteLine("</ShortTermUnder15Per>")
        ' The 30% short-term row is all zeros in every year, with its Upto15Of6 zero added from
        ' 2017.
        oWrite.WriteLine(" <ShortTermUnder30Per>")
        oWrite.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            oWrite.WriteLine("<Upto15Of6>0</Upto15Of6> ")
        End If
        oWrite.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        oWrite.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        oWrite.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        oWrite.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        oWrite.WriteLine("</DateRange>")
        oWrite.WriteLine("</ShortTermUnder30Per>")
        oWrite.WriteLine(" <ShortTermUnderAppRate>")
        oWrite.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            oWrite.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_s1_c") > 0, RowFieldVal(rs, "Fig_s1_c"), 0) & "</Upto15Of6> ")
        End If
        oWrite.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_s1") & "</Upto15Of9> ")
        oWrite.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_s2") & "</Up16Of9To15Of12> ")
        oWrite.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_s3") & "</Up16Of12To15Of3> ")
        oWrite.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_s4") & " </Up16Of3To31Of3> ")
        oWrite.WriteLine("</DateRange>")
        oWrite.WriteLine("</ShortTermUnderAppRate>")
        oWrite.WriteLine(" <LongTermUnder10Per>")
        oWrite.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            oWrite.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_l1_5") > 0, RowFieldVal(rs, "Fig_l1_5"), 0) & "</Upto15Of6> ")
        End If
        oWrite.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_l1_1") & "</Upto15Of9> ")
        oWrite.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        oWrite.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        oWrite.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        oWrite.WriteLine("</DateRange>")

        oWrite.WriteLine("</LongTermUnder10Per>")
        oWrite.WriteLine(" <LongTermUnder20Per>")
        oWrite.WriteLine(" <DateRange>")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            oWrite.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(rs, "Fig_l1_c") > 0, RowFieldVal(rs, "Fig_l1_c"), 0) & "</Upto15Of6> ")
        End If
        oWrite.WriteLine("<Upto15Of9>" & RowFieldVal(rs, "Fig_l1") & "</Upto15Of9> ")
        oWrite.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(rs, "Fig_l2") & "</Up16Of9To15Of12> ")
        oWrite.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(rs, "Fig_l3") & "</Up16Of12To15Of3> ")
        oWrite.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(rs, "Fig_l4") & "</Up16Of3To31Of3> ")
        oWrite.WriteLine("</DateRange>")
        oWrite.WriteLine("</LongTermUnder20Per>")
        oWrite.WriteLine("</AccruOrRecOfCG>")
        oWrite.WriteLine("</ScheduleCG>")
        Finally
            ' Closing the StreamWriter also closes fs00, so the FileStream needs no separate
            ' Close.
            oWrite.Close()
        End Try
    End Sub


#End Region

End Class

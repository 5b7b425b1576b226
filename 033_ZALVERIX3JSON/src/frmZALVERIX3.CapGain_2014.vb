' Writes the capital-gains schedule for the client in Glcode as XML lines, appending them to the
' file named by ClientPath followed by "_Dup". Each block queries the efile or ret_cgain table
' over Connection2 and copies the stored figures into elements. Gain figures are added into
' running totals per rate category (CapG15, CapG30, CapGAr, CapG10, CapG20s), and those totals,
' together with set-off amounts read from the BCap2014 rows and summed into CAT1 to CAT5, drive
' the loss set-off section near the end. The year at the start of Glyear decides which optional
' elements are written and whether the older deemed-gain layout or the 2015 one is used. Elements
' come out in the order the calls run, so moving a block moves its elements in the file, and a
' Finally closes the writer even when a query throws.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing. It reads Glcode, Glyear, ClientPath and Connection2
    ''' from the form, and as a side effect it assigns CFIG1 to CFIG5 with net current-year gains.
    ''' Connection2 must be usable as the ActiveConnection of Recordset.Open, because every query
    ''' passes it that way.
    ''' </summary>
    Private Sub CapGain_2014()
        ' Main recordset, reused for every efile and ret_cgain query. Each Open is paired with a
        ' Close before the next Open, because ADO raises an error when Open is called on a
        ' recordset that is already open.
        Dim ADO_Riginal As ADODB.Recordset
        ' Helper recordset for the deemed-gain sums, the SHR_OTH row and the lists of unutilized
        ' gains. It follows the same rule of one Open followed by one Close.
        Dim ADPP As ADODB.Recordset
        ' Sum of num3 over the L_2015_DEEM rows. It stays at the Double default of 0 when the year
        ' is before 2015. It is subtracted from the long-term FullConsideration, BalanceCG and
        ' CapgainonAssets figures, and it is added into TotalAmtDeemedLtcg.
        Dim TMAMT As Double
        ' Sum of num3 over the S_2015_DEEM rows, also 0 before 2015. It reduces the short-term
        ' SaleOnOtherAssets figures and is added into TotalAmtDeemedStcg.
        Dim SHRSET As Double
        ' In VB.NET the trailing As Double applies to every name in this list, so all five totals
        ' are Doubles that start at 0. A positive total is later reported as current-year income,
        ' and a negative total is reported as a loss to set off.
        Dim CapG15, CapG30, CapGAr, CapG10, CapG20s As Double
        Dim Hfile As String
        Dim fs As FileStream
        Dim LogFile As StreamWriter
        Dim sign As String
        Dim CodeSql As String

        ADO_Riginal = New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real number of rows instead of -1,
        ' which every RecordCount > 0 test below depends on.
        ADO_Riginal.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ADPP = New ADODB.Recordset
        ADPP.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' FileMode.Append creates the file if it is missing and otherwise writes after the
        ' existing content. Each call therefore adds another ScheduleCGFor23 block rather than
        ' replacing one.
        Hfile = ClientPath + "_Dup"
        fs = New FileStream(Hfile, FileMode.Append)
        LogFile = New StreamWriter(fs)
        ' The stream is opened before the Try, so a failure to open the file throws before there
        ' is a writer to close. Any failure after this point still reaches the Finally, but the
        ' elements written so far stay in the file without their closing tags.
        Try
        sign = ""

        ' Doubling each single quote keeps the code inside one SQL string literal when it is
        ' embedded in the queries below. Trim drops surrounding spaces, so a padded Glcode still
        ' matches the stored code.
        CodeSql = Replace(Trim(Glcode), "'", "''")

        ' Val of the first four characters turns a Glyear that starts with 2016 into 2016. A
        ' Glyear with no leading digits gives 0, which takes every branch meant for years before
        ' 2015. The same test, with limits of 2015, 2017 and 2018, is repeated throughout the
        ' method.
        If Val(Mid(Glyear, 1, 4)) >= 2015 Then

            ' SUM returns exactly one row even when no rows match, with a Null value in that case.
            ' Appending "" before Val turns the Null into "" and then into 0, so TMAMT becomes 0
            ' rather than failing.
            ADPP.Open("select sum(num3) as [TTT] from efile where code = '" & CodeSql & _
                         "' and type = 'L_2015_DEEM'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                         ADODB.LockTypeEnum.adLockOptimistic)

            ' With a single aggregate row, MoveLast and the first row are the same record. The
            ' count check only guards against an empty result.
            If ADPP.RecordCount > 0 Then
                ADPP.MoveLast()
                TMAMT = Val(ADPP.Fields("ttt").Value & "")
            End If
            ADPP.Close()

            ' The same sum over the short-term deemed rows, kept in SHRSET.
            ADPP.Open("select sum(num3) as [TTT] from efile where code = '" & CodeSql & _
            "' and type = 'S_2015_DEEM'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
            ADODB.LockTypeEnum.adLockOptimistic)

            If ADPP.RecordCount > 0 Then
                ADPP.MoveLast()
                SHRSET = Val(ADPP.Fields("ttt").Value & "")
            End If
            ADPP.Close()

        End If

        ' The root element opened here is closed just before the Finally. Everything else in the
        ' method nests inside it.
        LogFile.WriteLine("<ScheduleCGFor23>")
        '*****************************************************************

        LogFile.WriteLine("<ShortTermCapGainFor23>")

        ' Only the first matching Cap2014_1 row is read, because the fields are taken from the
        ' record that is current right after Open and the recordset is never moved.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                       "' and type = 'Cap2014_1'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                       ADODB.LockTypeEnum.adLockOptimistic)


        ' When there is no Cap2014_1 row, the whole SaleofLandBuild element is left out, and
        ' CapGAr gets nothing from this block.
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<SaleofLandBuild>")
            ' The pattern Val(field & "") maps a Null field to 0 and keeps only a leading number
            ' from text. For example, "1500" gives 1500, while "1,500" gives 1 because Val stops
            ' at the comma.
            LogFile.WriteLine("<FullConsideration>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</FullConsideration>")
            LogFile.WriteLine("<PropertyValuation>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</PropertyValuation>")
            LogFile.WriteLine("<FullConsideration50C>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</FullConsideration50C>")

            LogFile.WriteLine("<DeductSec48>")
            LogFile.WriteLine("<AquisitCost>" & Val(ADO_Riginal.Fields("num4").Value & "") & "</AquisitCost>")
            LogFile.WriteLine("<ImproveCost>" & Val(ADO_Riginal.Fields("num5").Value & "") & "</ImproveCost>")
            LogFile.WriteLine("<ExpOnTrans>" & Val(ADO_Riginal.Fields("num6").Value & "") & "</ExpOnTrans>")
            LogFile.WriteLine("<TotalDedn>" & Val(ADO_Riginal.Fields("num7").Value & "") & "</TotalDedn>")
            LogFile.WriteLine("</DeductSec48>")

            LogFile.WriteLine("<BalanceCG>" & Val(ADO_Riginal.Fields("num8").Value & "") & "</BalanceCG>")
            LogFile.WriteLine("<ExemptionOrDednUs54>")
            ' FillExDet is given the block number (1 to 5 across this method) and the same writer.
            ' Whatever it writes therefore lands inside ExemptionOrDednUs54, ahead of
            ' ExemptionGrandTotal.
            FillExDet(1, LogFile)

            LogFile.WriteLine("<ExemptionGrandTotal>" & Val(ADO_Riginal.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            LogFile.WriteLine("</ExemptionOrDednUs54>")

            LogFile.WriteLine("<CapgainonAssets>" & Val(ADO_Riginal.Fields("num10").Value & "") & "</CapgainonAssets>")
            ' The land and building gain on this short-term side counts toward the applicable-rate
            ' total CapGAr.
            CapGAr = CapGAr + Val(ADO_Riginal.Fields("num10").Value & "")
            LogFile.WriteLine("</SaleofLandBuild>")
        End If
        ADO_Riginal.Close()


        ' One EquityMFonSTT element is built from two rows. NCAP1 supplies the consideration and
        ' cost elements, and NCAP2 supplies the total deduction, balance, loss and gain.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                     "' and type = 'NCAP1'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                     ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<EquityMFonSTT>")
            ' The section code is a fixed literal and is not read from any row.
            LogFile.WriteLine("<MFSectionCode>1A</MFSectionCode>")
            LogFile.WriteLine("<EquityMFonSTTDtls>")
            ' On NCAP1 the amounts are kept in the text columns, so Val parses them. A Null column
            ' or one without leading digits gives 0.
            LogFile.WriteLine("<FullConsideration>" & Val(ADO_Riginal.Fields("txt1").Value & "") & "</FullConsideration>")
            LogFile.WriteLine("<DeductSec48>")
            LogFile.WriteLine("<AquisitCost>" & Val(ADO_Riginal.Fields("txt2").Value & "") & "</AquisitCost>")
            LogFile.WriteLine("<ImproveCost>" & Val(ADO_Riginal.Fields("txt3").Value & "") & "</ImproveCost>")
            LogFile.WriteLine("<ExpOnTrans>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</ExpOnTrans>")
            ' The NCAP1 recordset is closed inside the If because it is reopened at once with the
            ' NCAP2 query. When NCAP1 is absent, the Close after End If handles it instead.
            ADO_Riginal.Close()

            ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                             "' and type = 'NCAP2'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                             ADODB.LockTypeEnum.adLockOptimistic)
            ' These fields come from the NCAP2 row, which is the current record of the reopened
            ' recordset.
            LogFile.WriteLine("<TotalDedn>" & Val(ADO_Riginal.Fields("txt1").Value & "") & "</TotalDedn>")
            LogFile.WriteLine("</DeductSec48>")
            LogFile.WriteLine("<BalanceCG>" & Val(ADO_Riginal.Fields("txt2").Value & "") & "</BalanceCG>")

            LogFile.WriteLine("<LossSec94of7Or94of8>" & Val(ADO_Riginal.Fields("txt3").Value & "") & "</LossSec94of7Or94of8>")
            LogFile.WriteLine("<CapgainonAssets>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</CapgainonAssets>")
            ' The net gain from the NCAP2 row goes into CapG15, the total that feeds the
            ' 15-percent categories further down.
            CapG15 = CapG15 + Val(ADO_Riginal.Fields("num1").Value & "")


            LogFile.WriteLine("</EquityMFonSTTDtls>")
            LogFile.WriteLine("</EquityMFonSTT>")
        End If
        ADO_Riginal.Close()

        ' The NRI block is always written and is filled with literal zeros. No query supplies it.
        LogFile.WriteLine("<NRITransacSec48Dtl>")
        LogFile.WriteLine("<NRItaxSTTPaid>0</NRItaxSTTPaid>")
        LogFile.WriteLine("<NRItaxSTTNotPaid>0</NRItaxSTTNotPaid>")
        LogFile.WriteLine("</NRITransacSec48Dtl>")

        LogFile.WriteLine("<NRISecur115AD>")
        ' From 2018 on, four unquoted-share elements are added to this block, all fixed at 0.
        If Val(Mid(Glyear, 1, 4)) >= 2018 Then
            LogFile.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
            LogFile.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
            LogFile.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
            LogFile.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
        End If
        LogFile.WriteLine("<FullConsideration>0</FullConsideration>")
        LogFile.WriteLine("<DeductSec48>")
        LogFile.WriteLine("<AquisitCost>0</AquisitCost>")
        LogFile.WriteLine("<ImproveCost>0</ImproveCost>")
        LogFile.WriteLine("<ExpOnTrans>0</ExpOnTrans>")
        LogFile.WriteLine("<TotalDedn>0</TotalDedn>")
        LogFile.WriteLine("</DeductSec48>")
        LogFile.WriteLine("<BalanceCG>0</BalanceCG>")

        LogFile.WriteLine("<LossSec94of7Or94of8>0</LossSec94of7Or94of8>")
        LogFile.WriteLine("<CapgainonAssets>0</CapgainonAssets>")

        LogFile.WriteLine("</NRISecur115AD>")


        ' Fields of this recordset are read through RowFieldVal, so without a ret_cgain row they
        ' are 0. Only the first row is used.
        ADO_Riginal.Open("select * from ret_cgain where code = '" & CodeSql & _
               "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
               ADODB.LockTypeEnum.adLockOptimistic)

        ' SaleOnOtherAssets is written whether or not a ret_cgain row exists. Without a row, its
        ' amounts come out as 0 minus SHRSET.
        LogFile.WriteLine("<SaleOnOtherAssets>")
        If Val(Mid(Glyear, 1, 4)) >= 2018 Then
            ' From 2018 on, the first SHR_OTH row supplies the unquoted-share elements. txt1 fills
            ' the first three elements and txt2 fills the fourth. When there is no SHR_OTH row,
            ' all four are written as 0.
            ADPP.Open("select * from efile  where code  = '" & CodeSql & "' and  type  = 'SHR_OTH'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If ADPP.RecordCount > 0 Then
                LogFile.WriteLine("<FullValueConsdRecvUnqshr>" & Val(ADPP.Fields("txt1").Value & "") & "</FullValueConsdRecvUnqshr>")
                LogFile.WriteLine("<FairMrktValueUnqshr>" & Val(ADPP.Fields("txt1").Value & "") & "</FairMrktValueUnqshr>")
                LogFile.WriteLine("<FullValueConsdSec50CA>" & Val(ADPP.Fields("txt1").Value & "") & "</FullValueConsdSec50CA>")
                LogFile.WriteLine("<FullValueConsdOthUnqshr>" & Val(ADPP.Fields("txt2").Value & "") & "</FullValueConsdOthUnqshr>")
            Else
                LogFile.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                LogFile.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                LogFile.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                LogFile.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
            End If
            ADPP.Close()
        End If

        ' Subtraction binds tighter than &, so the difference is computed before it is joined to
        ' the tags. For example, a fig_607 of 500000 with an SHRSET of 100000 writes 400000.
        LogFile.WriteLine("<FullConsideration>" & RowFieldVal(ADO_Riginal, "fig_607") - SHRSET & "</FullConsideration>")
        LogFile.WriteLine("<DeductSec48>")
        LogFile.WriteLine("<AquisitCost>" & RowFieldVal(ADO_Riginal, "fig_609") & "</AquisitCost>")
        LogFile.WriteLine("<ImproveCost>" & RowFieldVal(ADO_Riginal, "fig_610") & "</ImproveCost>")
        LogFile.WriteLine("<ExpOnTrans>" & RowFieldVal(ADO_Riginal, "fig_611") & "</ExpOnTrans>")
        LogFile.WriteLine("<TotalDedn>" & RowFieldVal(ADO_Riginal, "fig_biv") & "</TotalDedn>")
        LogFile.WriteLine("</DeductSec48>")
        ' The balance is reduced by the same SHRSET as the full consideration.
        LogFile.WriteLine("<BalanceCG>" & RowFieldVal(ADO_Riginal, "fig_616") - SHRSET & "</BalanceCG>")
        LogFile.WriteLine("<LossSec94of7Or94of8>" & RowFieldVal(ADO_Riginal, "fig_947") & "</LossSec94of7Or94of8>")

        ' The written gain is also reduced by SHRSET. For example, a fig_2f of 80000 with an
        ' SHRSET of 30000 writes 50000.
        LogFile.WriteLine("<CapgainonAssets>" & RowFieldVal(ADO_Riginal, "fig_2f") - SHRSET & "</CapgainonAssets>")

        LogFile.WriteLine("</SaleOnOtherAssets>")
        ' CapGAr receives fig_2f as stored. The SHRSET reduction applied to the written
        ' CapgainonAssets is not applied to the running total.
        CapGAr = CapGAr + RowFieldVal(ADO_Riginal, "fig_2f")
        '*****************************************************************

        If Val(Mid(Glyear, 1, 4)) < 2015 Then
            ' Before 2015 a single AmtDeemedCGSec54 element carries the stored deemed amount, and
            ' no unutilized-gain detail is written.
            LogFile.WriteLine("<AmtDeemedCGSec54>" & RowFieldVal(ADO_Riginal, "fig_3255") & "</AmtDeemedCGSec54>")
        Else

            ' This query only tests whether any S_2015_DEEM row exists. The rows actually written
            ' are fetched again below with a filter on txt2.
            ADPP.Open("select * from efile where code = '" & CodeSql & _
                           "' and type = 'S_2015_DEEM' order by num1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                           ADODB.LockTypeEnum.adLockOptimistic)

            If ADPP.RecordCount > 0 Then

                ' The existence query is closed because the same recordset is reopened with the
                ' filtered query.
                ADPP.Close()

                ' In SQL, txt2<>'54B' is not true when txt2 is Null, so rows with a Null txt2
                ' appear in neither this list nor the 54B query. Rows come out in num1 order.
                ADPP.Open("select * from efile where txt2<>'54B' and code = '" & CodeSql & _
                           "' and type = 'S_2015_DEEM' order by num1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                           ADODB.LockTypeEnum.adLockOptimistic)
                ' When this filtered query is empty, EOF is already true, so the loop is skipped.
                ' The flag is still Y and an empty UnutilizedCg element is written, which happens
                ' when every deemed row is a 54B row.
                If ADPP.RecordCount > 0 Then ADPP.MoveFirst()

                LogFile.WriteLine("<UnutilizedStcgFlag>Y</UnutilizedStcgFlag>")
                LogFile.WriteLine("<UnutilizedCg>")

                ' Each non-54B row becomes one UnutilizedCgPrvYrDtls element. MoveNext advances
                ' until EOF ends the loop.
                Do Until ADPP.EOF

                    LogFile.WriteLine("<UnutilizedCgPrvYrDtls>")
                    ' These fields are written without Val, so a Null becomes empty text and
                    ' stored text is copied as it stands.
                    LogFile.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & ADPP.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    LogFile.WriteLine("<SectionClmd>" & ADPP.Fields("txt2").Value & "" & "</SectionClmd>")
                    ' Only the first four characters of txt3 are written.
                    LogFile.WriteLine("<YrInWhichAssetAcq>" & Mid(ADPP.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    LogFile.WriteLine("<AmtUtilized>" & ADPP.Fields("num2").Value & "" & "</AmtUtilized>")
                    LogFile.WriteLine("<AmtUnutilized>" & ADPP.Fields("num3").Value & "" & "</AmtUnutilized>")
                    LogFile.WriteLine("</UnutilizedCgPrvYrDtls>")
                    ADPP.MoveNext()
                Loop

                LogFile.WriteLine("</UnutilizedCg>")
                ADPP.Close()

                ' The 54B rows form a separate UnutilizedCgConst element. Only the first of them,
                ' in num1 order, is written, even when there are several.
                ADPP.Open("select * from efile where txt2='54B' and code = '" & CodeSql & _
                           "' and type = 'S_2015_DEEM' order by num1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                           ADODB.LockTypeEnum.adLockOptimistic)

                If ADPP.RecordCount > 0 Then
                    ADPP.MoveFirst()

                    LogFile.WriteLine("<UnutilizedCgConst>")
                    LogFile.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    LogFile.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & ADPP.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    LogFile.WriteLine("<SectionClmd>" & ADPP.Fields("txt2").Value & "" & "</SectionClmd>")
                    LogFile.WriteLine("<YrInWhichAssetAcq>" & Mid(ADPP.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    LogFile.WriteLine("<AmtUtilized>" & ADPP.Fields("num2").Value & "" & "</AmtUtilized>")
                    LogFile.WriteLine("<AmtUnutilized>" & ADPP.Fields("num3").Value & "" & "</AmtUnutilized>")
                    LogFile.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    LogFile.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                ' With no S_2015_DEEM rows at all, only the N flag is written, and no UnutilizedCg
                ' element appears.
                LogFile.WriteLine("<UnutilizedStcgFlag>N</UnutilizedStcgFlag>")
            End If

            ' This closes whichever query is open at this point: the 54B query after the Y branch,
            ' or the existence query after the N branch.
            ADPP.Close()

            ' AmtDeemedStcg is left out when the stored deemed amount is 0.
            If RowFieldVal(ADO_Riginal, "fig_3255") <> 0 Then
                LogFile.WriteLine("<AmtDeemedStcg>" & RowFieldVal(ADO_Riginal, "fig_3255") & "</AmtDeemedStcg>")
            End If
            ' The total is the stored deemed amount plus SHRSET. For example, a fig_3255 of 3000
            ' with an SHRSET of 2000 writes 5000.
            LogFile.WriteLine("<TotalAmtDeemedStcg>" & RowFieldVal(ADO_Riginal, "fig_3255") + SHRSET & "</TotalAmtDeemedStcg>")
            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                ' From 2018 on, a not-taxable total is added, fixed at 0, ahead of the fixed
                ' taxable total below.
                LogFile.WriteLine("<TotalAmtNotTaxUsDTAAStcg>0</TotalAmtNotTaxUsDTAAStcg>")
            End If
            LogFile.WriteLine("<TotalAmtTaxUsDTAAStcg>" & 0 & "</TotalAmtTaxUsDTAAStcg>")

        End If

        ' The stored deemed amount counts toward CapGAr in every year, in either branch.
        CapGAr = CapGAr + RowFieldVal(ADO_Riginal, "fig_3255")

        ' TotalSTCG is copied from the stored fig_3260 field. It is not computed from the running
        ' totals.
        LogFile.WriteLine("<TotalSTCG>" & RowFieldVal(ADO_Riginal, "fig_3260") & "</TotalSTCG>")

        ' Closing here ends the short-term use of the ret_cgain row. The long-term blocks reopen
        ' it.
        ADO_Riginal.Close()
        LogFile.WriteLine("</ShortTermCapGainFor23>")
        '*****************************************************************
        LogFile.WriteLine("<LongTermCapGain23>")


        ' Cap2014_2 fills the long-term land and building element with the same field layout as
        ' Cap2014_1. Here the gain counts toward CapG20s.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                      "' and type = 'Cap2014_2'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                      ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<SaleofLandBuild>")
            LogFile.WriteLine("<FullConsideration>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</FullConsideration>")
            LogFile.WriteLine("<PropertyValuation>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</PropertyValuation>")
            LogFile.WriteLine("<FullConsideration50C>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</FullConsideration50C>")
            LogFile.WriteLine("<DeductSec48>")
            LogFile.WriteLine("<AquisitCost>" & Val(ADO_Riginal.Fields("num4").Value & "") & "</AquisitCost>")
            LogFile.WriteLine("<ImproveCost>" & Val(ADO_Riginal.Fields("num5").Value & "") & "</ImproveCost>")
            LogFile.WriteLine("<ExpOnTrans>" & Val(ADO_Riginal.Fields("num6").Value & "") & "</ExpOnTrans>")
            LogFile.WriteLine("<TotalDedn>" & Val(ADO_Riginal.Fields("num7").Value & "") & "</TotalDedn>")
            LogFile.WriteLine("</DeductSec48>")
            LogFile.WriteLine("<BalanceCG>" & Val(ADO_Riginal.Fields("num8").Value & "") & "</BalanceCG>")

            LogFile.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(2, LogFile)

            LogFile.WriteLine("<ExemptionGrandTotal>" & Val(ADO_Riginal.Fields("num9").Value & "") & "</ExemptionGrandTotal>")
            LogFile.WriteLine("</ExemptionOrDednUs54>")

            LogFile.WriteLine("<CapgainonAssets>" & Val(ADO_Riginal.Fields("num10").Value & "") & "</CapgainonAssets>")
            CapG20s = CapG20s + Val(ADO_Riginal.Fields("num10").Value & "")
            LogFile.WriteLine("</SaleofLandBuild>")
        End If
        ADO_Riginal.Close()

        ' The bond row uses a shorter layout, num1 to num8, with no valuation or 50C fields. Only
        ' its first row is read.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                     "' and type = 'Cap2014_3'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                     ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<SaleofBondsDebntr>")
            LogFile.WriteLine("<FullConsideration>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</FullConsideration>")
            LogFile.WriteLine("<DeductSec48>")
            LogFile.WriteLine("<AquisitCost>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</AquisitCost>")
            LogFile.WriteLine("<ImproveCost>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</ImproveCost>")
            LogFile.WriteLine("<ExpOnTrans>" & Val(ADO_Riginal.Fields("num4").Value & "") & "</ExpOnTrans>")
            LogFile.WriteLine("<TotalDedn>" & Val(ADO_Riginal.Fields("num5").Value & "") & "</TotalDedn>")
            LogFile.WriteLine("</DeductSec48>")
            LogFile.WriteLine("<BalanceCG>" & Val(ADO_Riginal.Fields("num6").Value & "") & "</BalanceCG>")

            LogFile.WriteLine("<ExemptionOrDednUs54>")
            FillExDet(3, LogFile)

            LogFile.WriteLine("<ExemptionGrandTotal>" & Val(ADO_Riginal.Fields("num7").Value & "") & "</ExemptionGrandTotal>")
            LogFile.WriteLine("</ExemptionOrDednUs54>")
            LogFile.WriteLine("<CapgainonAssets>" & Val(ADO_Riginal.Fields("num8").Value & "") & "</CapgainonAssets>")
            ' The bond gain in num8 also counts toward the 20-percent total.
            CapG20s = CapG20s + Val(ADO_Riginal.Fields("num8").Value & "")
            LogFile.WriteLine("</SaleofBondsDebntr>")
        End If
        ADO_Riginal.Close()
        '**************************************************


        ADO_Riginal.Open("select * from ret_cgain where code = '" & CodeSql & _
             "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
             ADODB.LockTypeEnum.adLockOptimistic)

        ' The Proviso112Applicable element is written only when a ret_cgain row exists. Its
        ' section code is a fixed literal.
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<Proviso112Applicable>") ' START
            LogFile.WriteLine("<Proviso112SectionCode>22</Proviso112SectionCode>")
            LogFile.WriteLine("<Proviso112Applicabledtls>")
            LogFile.WriteLine("<FullConsideration>" & Val(ADO_Riginal.Fields("fig_3355").Value & "") & "</FullConsideration>")
            LogFile.WriteLine("<DeductSec48>")
            LogFile.WriteLine("<AquisitCost>" & Val(ADO_Riginal.Fields("fig_bi").Value & "") & "</AquisitCost>")
            LogFile.WriteLine("<ImproveCost>" & Val(ADO_Riginal.Fields("fig_bii").Value & "") & "</ImproveCost>")
            LogFile.WriteLine("<ExpOnTrans>" & Val(ADO_Riginal.Fields("fig_biii").Value & "") & "</ExpOnTrans>")
            LogFile.WriteLine("<TotalDedn>" & Val(ADO_Riginal.Fields("fig_3360").Value & "") & "</TotalDedn>")
            LogFile.WriteLine("</DeductSec48>")
            LogFile.WriteLine("<BalanceCG>" & Val(ADO_Riginal.Fields("fig_3365").Value & "") & "</BalanceCG>")
            LogFile.WriteLine("<ExemptionOrDednUs54>")

            ' Block number 4 is passed for the exemptions inside the proviso details.
            FillExDet(4, LogFile)

            LogFile.WriteLine("<ExemptionGrandTotal>" & Val(ADO_Riginal.Fields("fig_3d").Value & "") & "</ExemptionGrandTotal>")
            LogFile.WriteLine("</ExemptionOrDednUs54>")

            LogFile.WriteLine("<CapgainonAssets>" & Val(ADO_Riginal.Fields("fig_3e").Value & "") & "</CapgainonAssets>")
            ' The proviso gain is the only source of CapG10 in this method.
            CapG10 = CapG10 + Val(ADO_Riginal.Fields("fig_3e").Value & "")

            LogFile.WriteLine("</Proviso112Applicabledtls>")

            LogFile.WriteLine("</Proviso112Applicable>")


        End If

        ADO_Riginal.Close()

        ' NRIProvisoSec48 is always written with zeros. Before 2015 it carries two extra security
        ' elements.
        LogFile.WriteLine("<NRIProvisoSec48>")
        LogFile.WriteLine("<LTCGWithoutBenefit>0</LTCGWithoutBenefit>")
        LogFile.WriteLine("<ExemptionOrDednUs54>")
        LogFile.WriteLine("<ExemptionGrandTotal>0</ExemptionGrandTotal>")
        LogFile.WriteLine("</ExemptionOrDednUs54>")
        LogFile.WriteLine("<BalanceCG>0</BalanceCG>")

        If Val(Mid(Glyear, 1, 4)) < 2015 Then

            LogFile.WriteLine("<LTCGOnListedSecurity>0</LTCGOnListedSecurity>")
            LogFile.WriteLine("<LTCGOnUnlistedSecurity>0</LTCGOnUnlistedSecurity>")
        End If

        LogFile.WriteLine("</NRIProvisoSec48>")

        ' NRISaleofForeignAsset is always written with literal zeros.
        LogFile.WriteLine("<NRISaleofForeignAsset>")
        LogFile.WriteLine("<SaleonSpecAsset>0</SaleonSpecAsset>")
        LogFile.WriteLine("<DednSpecAssetus115>0</DednSpecAssetus115>")
        LogFile.WriteLine("<BalonSpeciAsset>0</BalonSpeciAsset>")
        LogFile.WriteLine("<SaleOtherSpecAsset>0</SaleOtherSpecAsset>")
        LogFile.WriteLine("<DednOtherSpecAssetus115>0</DednOtherSpecAssetus115>")
        LogFile.WriteLine("<BalOtherthanSpecAsset>0</BalOtherthanSpecAsset>")
        LogFile.WriteLine("</NRISaleofForeignAsset>")

        ' This ret_cgain query stays open through TotScheduleCGFor23. The deemed long-term amount,
        ' TotalLTCG and the schedule total are all read from it through RowFieldVal.
        ADO_Riginal.Open("select * from ret_cgain where code = '" & CodeSql & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
               ADODB.LockTypeEnum.adLockOptimistic)

        ' SaleofAssetNA is left out entirely without a ret_cgain row. CapG20s then gets nothing
        ' from fig_2e.
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<SaleofAssetNA>")

            If Val(Mid(Glyear, 1, 4)) >= 2018 Then

                ' The same SHR_OTH row is used as on the short-term side, but its txt3 and txt4
                ' columns fill this long-term copy of the elements.
                ADPP.Open("select * from efile  where code  = '" & CodeSql & "' and  type  = 'SHR_OTH'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If ADPP.RecordCount > 0 Then
                    LogFile.WriteLine("<FullValueConsdRecvUnqshr>" & Val(ADPP.Fields("txt3").Value & "") & "</FullValueConsdRecvUnqshr>")
                    LogFile.WriteLine("<FairMrktValueUnqshr>" & Val(ADPP.Fields("txt3").Value & "") & "</FairMrktValueUnqshr>")
                    LogFile.WriteLine("<FullValueConsdSec50CA>" & Val(ADPP.Fields("txt3").Value & "") & "</FullValueConsdSec50CA>")
                    LogFile.WriteLine("<FullValueConsdOthUnqshr>" & Val(ADPP.Fields("txt4").Value & "") & "</FullValueConsdOthUnqshr>")
                Else
                    LogFile.WriteLine("<FullValueConsdRecvUnqshr>0</FullValueConsdRecvUnqshr>")
                    LogFile.WriteLine("<FairMrktValueUnqshr>0</FairMrktValueUnqshr>")
                    LogFile.WriteLine("<FullValueConsdSec50CA>0</FullValueConsdSec50CA>")
                    LogFile.WriteLine("<FullValueConsdOthUnqshr>0</FullValueConsdOthUnqshr>")
                End If
                ADPP.Close()
            End If

            ' TMAMT is subtracted before the join, for the same reason as on the short-term side.
            ' For example, a fig_657 of 900000 with a TMAMT of 250000 writes 650000.
            LogFile.WriteLine("<FullConsideration>" & Val(ADO_Riginal.Fields("fig_657").Value & "") - TMAMT & "</FullConsideration>")
            LogFile.WriteLine("<DeductSec48>")
            LogFile.WriteLine("<AquisitCost>" & Val(ADO_Riginal.Fields("fig_659").Value & "") & "</AquisitCost>")
            LogFile.WriteLine("<ImproveCost>" & Val(ADO_Riginal.Fields("fig_660").Value & "") & "</ImproveCost>")
            LogFile.WriteLine("<ExpOnTrans>" & Val(ADO_Riginal.Fields("fig_661").Value & "") & "</ExpOnTrans>")
            LogFile.WriteLine("<TotalDedn>" & Val(ADO_Riginal.Fields("fig_2biv").Value & "") & "</TotalDedn>")
            LogFile.WriteLine("</DeductSec48>")
            LogFile.WriteLine("<BalanceCG>" & Val(ADO_Riginal.Fields("fig_666").Value & "") - TMAMT & "</BalanceCG>")

            LogFile.WriteLine("<ExemptionOrDednUs54>")

            FillExDet(5, LogFile)

            LogFile.WriteLine("<ExemptionGrandTotal>" & Val(ADO_Riginal.Fields("fig_2d").Value & "") & "</ExemptionGrandTotal>")
            LogFile.WriteLine("</ExemptionOrDednUs54>")

            LogFile.WriteLine("<CapgainonAssets>" & Val(ADO_Riginal.Fields("fig_2e").Value & "") - TMAMT & "</CapgainonAssets>")
            ' CapG20s receives fig_2e as stored, without the TMAMT reduction applied to the
            ' written element.
            CapG20s = CapG20s + Val(ADO_Riginal.Fields("fig_2e").Value & "")
            LogFile.WriteLine("</SaleofAssetNA>")
        End If
        '********** 2014
        If Val(Mid(Glyear, 1, 4)) < 2015 Then
            LogFile.WriteLine("<ExemptionOrDednUs54>")
            LogFile.WriteLine("<ExemptionGrandTotal>" & RowFieldVal(ADO_Riginal, "fig_3385") & "</ExemptionGrandTotal>")
            LogFile.WriteLine("</ExemptionOrDednUs54>")
        Else
            ' From 2015 on, the long-term deemed rows follow the same three-query sequence as the
            ' short-term ones: an existence test, the non-54B list, and the first 54B row.
            ADPP.Open("select * from efile where code = '" & CodeSql & _
                         "' and type = 'L_2015_DEEM' order by num1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                         ADODB.LockTypeEnum.adLockOptimistic)

            If ADPP.RecordCount > 0 Then

                ADPP.Close()

                ADPP.Open("select * from efile where txt2<>'54B' and code = '" & CodeSql & _
                           "' and type = 'L_2015_DEEM' order by num1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                           ADODB.LockTypeEnum.adLockOptimistic)
                ' When every L_2015_DEEM row is a 54B row, the loop is skipped, and the Y flag is
                ' followed by an empty UnutilizedCg element.
                If ADPP.RecordCount > 0 Then ADPP.MoveFirst()

                LogFile.WriteLine("<UnutilizedLtcgFlag>Y</UnutilizedLtcgFlag>")
                LogFile.WriteLine("<UnutilizedCg>")

                Do Until ADPP.EOF

                    LogFile.WriteLine("<UnutilizedCgPrvYrDtls>")
                    LogFile.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & ADPP.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    LogFile.WriteLine("<SectionClmd>" & ADPP.Fields("txt2").Value & "" & "</SectionClmd>")
                    LogFile.WriteLine("<YrInWhichAssetAcq>" & Mid(ADPP.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    LogFile.WriteLine("<AmtUtilized>" & ADPP.Fields("num2").Value & "" & "</AmtUtilized>")
                    LogFile.WriteLine("<AmtUnutilized>" & ADPP.Fields("num3").Value & "" & "</AmtUnutilized>")
                    LogFile.WriteLine("</UnutilizedCgPrvYrDtls>")
                    ADPP.MoveNext()
                Loop
                LogFile.WriteLine("</UnutilizedCg>")
                ADPP.Close()


                ' Only the first 54B row in num1 order is written into UnutilizedCgConst.
                ADPP.Open("select * from efile where txt2='54B' and code = '" & CodeSql & _
                           "' and type = 'L_2015_DEEM' order by num1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                           ADODB.LockTypeEnum.adLockOptimistic)

                If ADPP.RecordCount > 0 Then
                    ADPP.MoveFirst()

                    LogFile.WriteLine("<UnutilizedCgConst>")
                    LogFile.WriteLine("<UnutilizedCgPrvYrDtlsConst>")
                    LogFile.WriteLine("<PrvYrInWhichAsstTrnsfrd>" & ADPP.Fields("txt1").Value & "" & "</PrvYrInWhichAsstTrnsfrd>")
                    LogFile.WriteLine("<SectionClmd>" & ADPP.Fields("txt2").Value & "" & "</SectionClmd>")
                    LogFile.WriteLine("<YrInWhichAssetAcq>" & Mid(ADPP.Fields("txt3").Value & "", 1, 4) & "</YrInWhichAssetAcq>")
                    LogFile.WriteLine("<AmtUtilized>" & ADPP.Fields("num2").Value & "" & "</AmtUtilized>")
                    LogFile.WriteLine("<AmtUnutilized>" & ADPP.Fields("num3").Value & "" & "</AmtUnutilized>")
                    LogFile.WriteLine("</UnutilizedCgPrvYrDtlsConst>")
                    LogFile.WriteLine("</UnutilizedCgConst>")
                End If

            Else
                ' With no L_2015_DEEM rows at all, only the N flag is written.
                LogFile.WriteLine("<UnutilizedLtcgFlag>N</UnutilizedLtcgFlag>")
            End If

            ' This closes whichever long-term deemed query is still open, so ADPP is closed before
            ' the deduction section.
            ADPP.Close()

            ' AmtDeemedLtcg is left out when the stored amount is 0.
            If RowFieldVal(ADO_Riginal, "fig_3385") <> 0 Then
                LogFile.WriteLine("<AmtDeemedLtcg>" & RowFieldVal(ADO_Riginal, "fig_3385") & "</AmtDeemedLtcg>")
            End If
            ' The stored deemed amount plus TMAMT. For example, a fig_3385 of 0 with a TMAMT of
            ' 40000 writes 40000, even though AmtDeemedLtcg itself was left out.
            LogFile.WriteLine("<TotalAmtDeemedLtcg>" & RowFieldVal(ADO_Riginal, "fig_3385") + TMAMT & "</TotalAmtDeemedLtcg>")

            If Val(Mid(Glyear, 1, 4)) >= 2018 Then
                LogFile.WriteLine("<TotalAmtNotTaxUsDTAALtcg>0</TotalAmtNotTaxUsDTAALtcg>")
            End If
            LogFile.WriteLine("<TotalAmtTaxUsDTAALtcg>" & 0 & "</TotalAmtTaxUsDTAALtcg>")
        End If

        ' The stored fig_3385 counts toward CapG20s in every year. TMAMT is not added to the
        ' running total here.
        CapG20s = CapG20s + RowFieldVal(ADO_Riginal, "fig_3385")

        ' TotalLTCG and the schedule total below are copied from stored ret_cgain fields. They are
        ' not computed from the running totals.
        LogFile.WriteLine("<TotalLTCG>" & RowFieldVal(ADO_Riginal, "fig_3390") & "</TotalLTCG>")

        LogFile.WriteLine("</LongTermCapGain23>")

        LogFile.WriteLine("<TotScheduleCGFor23>" & RowFieldVal(ADO_Riginal, "fig_3400") & "</TotScheduleCGFor23>")

        ADO_Riginal.Close()

        '*********************************************************************

        Dim DedClm As Double = 0

        LogFile.WriteLine("<DeducClaimInfo>")
        ' Before 2018 every Cap2014_4 row becomes a generic DeducClaimDtls element. From 2018 on,
        ' the rows are split into one element type per section code.
        If Val(Mid(Glyear, 1, 4)) < 2018 Then
            ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                             "' and type = 'Cap2014_4'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                             ADODB.LockTypeEnum.adLockOptimistic)
            If ADO_Riginal.RecordCount > 0 Then
                ' With a client cursor the recordset already sits on the first row after Open.
                ' MoveFirst makes that explicit before the loop.
                ADO_Riginal.MoveFirst()

                Do Until ADO_Riginal.EOF

                    LogFile.WriteLine("<DeducClaimDtls>")
                    ' The section code is uppercased, so a stored "54b" is written as "54B".
                    LogFile.WriteLine("<DeductedSecCode>" & UCase(ADO_Riginal.Fields("txt1").Value & "") & "</DeductedSecCode>")
                    LogFile.WriteLine("<AmtDeducted>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</AmtDeducted>")
                    LogFile.WriteLine("<CostofAsset>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</CostofAsset>")
                    ' The acquisition date text is passed through MdaDate before it is written. A
                    ' Null date reaches MdaDate as an empty string.
                    LogFile.WriteLine("<DateofAcquist>" & MdaDate(ADO_Riginal.Fields("txt2").Value & "") & "</DateofAcquist>")
                    LogFile.WriteLine("<AmtDeposited>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</AmtDeposited>")
                    LogFile.WriteLine("</DeducClaimDtls>")

                    ' DedClm sums num1, the deducted amount, over every row, in the same order the
                    ' rows are written.
                    DedClm = DedClm + Val(ADO_Riginal.Fields("num1").Value & "")
                    ADO_Riginal.MoveNext()
                Loop
            End If
            ADO_Riginal.Close()

        Else

            Dim DarSTR As String = ""
            ' Ordering by txt1 keeps the rows of one section code next to each other in the
            ' output.
            ADO_Riginal.Open("select * from efile where code = '" & CodeSql & "' and type = 'Cap2014_4' order by txt1", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If ADO_Riginal.RecordCount > 0 Then
                ADO_Riginal.MoveFirst()

                Do Until ADO_Riginal.EOF
                    ' The Select Case compares the uppercased code, so a lowercase code still
                    ' picks its element. A code outside these five writes no element, but its num1
                    ' still goes into DedClm below.
                    Select Case UCase(ADO_Riginal.Fields("TXT1").Value & "")
                        Case "54"


                            LogFile.WriteLine("<DeducClaimDtlsUs54>")
                            LogFile.WriteLine("<DateofTransfer>" & MdaDate(ADO_Riginal.Fields("txt4").Value & "") & "</DateofTransfer>")
                            LogFile.WriteLine("<CostofNewResHouse>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            LogFile.WriteLine("<DateofPurchase>" & MdaDate(ADO_Riginal.Fields("txt2").Value & "") & "</DateofPurchase>")
                            LogFile.WriteLine("<AmtDeposited>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</AmtDeposited>")
                            LogFile.WriteLine("<AmtDeducted>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</AmtDeducted>")
                            LogFile.WriteLine("</DeducClaimDtlsUs54>")

                        Case "54B"

                            LogFile.WriteLine("<DeducClaimDtlsUs54B>")
                            LogFile.WriteLine("<DateofTransfer>" & MdaDate(ADO_Riginal.Fields("txt4").Value & "") & "</DateofTransfer>")
                            LogFile.WriteLine("<CostofNewAgriLand>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</CostofNewAgriLand>")
                            LogFile.WriteLine("<DateofPurchase>" & MdaDate(ADO_Riginal.Fields("txt2").Value & "") & "</DateofPurchase>")
                            LogFile.WriteLine("<AmtDeposited>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</AmtDeposited>")
                            LogFile.WriteLine("<AmtDeducted>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</AmtDeducted>")
                            LogFile.WriteLine("</DeducClaimDtlsUs54B>")

                        ' The 54EC and 54EE elements have no AmtDeposited. They use AmtInvested
                        ' and DateofInvestment instead of the cost and purchase date.
                        Case "54EC"

                            LogFile.WriteLine("<DeducClaimDtlsUs54EC>")
                            LogFile.WriteLine("<DateofTransfer>" & MdaDate(ADO_Riginal.Fields("txt4").Value & "") & "</DateofTransfer>")
                            LogFile.WriteLine("<AmtInvested>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</AmtInvested>")
                            LogFile.WriteLine("<DateofInvestment>" & MdaDate(ADO_Riginal.Fields("txt2").Value & "") & "</DateofInvestment>")
                            LogFile.WriteLine("<AmtDeducted>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</AmtDeducted>")
                            LogFile.WriteLine("</DeducClaimDtlsUs54EC>")
                        Case "54EE"

                            LogFile.WriteLine("<DeducClaimDtlsUs54EE>")
                            LogFile.WriteLine("<DateofTransfer>" & MdaDate(ADO_Riginal.Fields("txt4").Value & "") & "</DateofTransfer>")
                            LogFile.WriteLine("<AmtInvested>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</AmtInvested>")
                            LogFile.WriteLine("<DateofInvestment>" & MdaDate(ADO_Riginal.Fields("txt2").Value & "") & "</DateofInvestment>")
                            LogFile.WriteLine("<AmtDeducted>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</AmtDeducted>")
                            LogFile.WriteLine("</DeducClaimDtlsUs54EE>")

                        Case "54F"

                            LogFile.WriteLine("<DeducClaimDtlsUs54F>")
                            LogFile.WriteLine("<DateofTransfer>" & MdaDate(ADO_Riginal.Fields("txt4").Value & "") & "</DateofTransfer>")
                            LogFile.WriteLine("<CostofNewResHouse>" & Val(ADO_Riginal.Fields("num2").Value & "") & "</CostofNewResHouse>")
                            LogFile.WriteLine("<DateofPurchase>" & MdaDate(ADO_Riginal.Fields("txt2").Value & "") & "</DateofPurchase>")
                            LogFile.WriteLine("<AmtDeposited>" & Val(ADO_Riginal.Fields("num3").Value & "") & "</AmtDeposited>")
                            LogFile.WriteLine("<AmtDeducted>" & Val(ADO_Riginal.Fields("num1").Value & "") & "</AmtDeducted>")
                            LogFile.WriteLine("</DeducClaimDtlsUs54F>")
                    End Select

                    ' This runs for every row, whichever case matched.
                    DedClm = DedClm + Val(ADO_Riginal.Fields("num1").Value & "")
                    ADO_Riginal.MoveNext()
                Loop
            End If
            ADO_Riginal.Close()


        End If
        ' The total deduction claimed is the sum of num1 over all rows, or 0 when there are no
        ' Cap2014_4 rows.
        LogFile.WriteLine("<TotDeductClaim>" & DedClm & "</TotDeductClaim>")
        LogFile.WriteLine("</DeducClaimInfo>")

        '*********************************************************************

        LogFile.WriteLine("<CurrYrLosses>")
        ' InLossSetOff reports each negative running total as a positive loss and a positive total
        ' as 0. For example, a CapG15 of -2500 writes 2500, and a CapGAr of 12000 writes 0.
        LogFile.WriteLine("<InLossSetOff>")
        LogFile.WriteLine("<TypeOfCapGain>LOSS_TO_BE_SET_OFF</TypeOfCapGain>")
        LogFile.WriteLine("<StclSetoff15Per>" & IIf(CapG15 < 0, CapG15 * (-1), 0) & "</StclSetoff15Per>")
        LogFile.WriteLine("<StclSetoff30Per>" & IIf(CapG30 < 0, CapG30 * (-1), 0) & "</StclSetoff30Per>")
        LogFile.WriteLine("<StclSetoffAppRate>" & IIf(CapGAr < 0, CapGAr * (-1), 0) & "</StclSetoffAppRate>")
        LogFile.WriteLine("<LtclSetOff10Per>" & IIf(CapG10 < 0, CapG10 * (-1), 0) & "</LtclSetOff10Per>")
        LogFile.WriteLine("<LtclSetOff20Per>" & IIf(CapG20s < 0, CapG20s * (-1), 0) & "</LtclSetOff20Per>")
        LogFile.WriteLine("</InLossSetOff>")

        '*********************************************************************
        Dim CAT1, CAT2, CAT3, CAT4, CAT5 As Double

        ' CAT1 to CAT5 total the losses set off from the 15-percent, 30-percent, applicable-rate,
        ' 10-percent and 20-percent categories, in the order they are written in TotLossSetOff.
        CAT1 = 0
        CAT2 = 0
        CAT3 = 0
        CAT4 = 0
        CAT5 = 0
        LogFile.WriteLine("<InStcg15Per>")
        LogFile.WriteLine("<TypeOfCapGain>STCG_PER_15</TypeOfCapGain>")
        ' Current-year income is the positive part of the running total. A negative total shows as
        ' 0 here and appears only in the loss elements.
        LogFile.WriteLine("<CurrYearIncome>" & IIf(CapG15 > 0, CapG15, 0) & "</CurrYearIncome>")
        LogFile.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")


        ' Only the first BCap2014_1 row is used, and its num3 is the applicable-rate loss set off
        ' against the 15-percent gain.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                         "' and type = 'BCap2014_1'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                         ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            ' The raw field value is written here, so a Null gives an empty element. CAT3 still
            ' adds 0 through Val.
            LogFile.WriteLine("<StclSetoffAppRate>" & ADO_Riginal.Fields("num3").Value & "</StclSetoffAppRate>")
            CAT3 = CAT3 + Val(ADO_Riginal.Fields("num3").Value & "")
            ' The net gain is the positive income minus the set-off. For example, a CapG15 of
            ' 20000 with a num3 of 5000 writes 15000. A CapG15 of -2000 with the same num3 writes
            ' -5000, because the income part is 0.
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG15 > 0, CapG15, 0) - Val(ADO_Riginal.Fields("num3").Value & "") & "</CurrYrCapGain>")
            ' CFIG1 gets the same net value that was just written. It is assigned only when a
            ' BCap2014_1 row exists.
            CFIG1 = IIf(CapG15 > 0, CapG15, 0) - Val(ADO_Riginal.Fields("num3").Value & "")
        Else
            LogFile.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG15 > 0, CapG15, 0) & "</CurrYrCapGain>")

        End If

        ADO_Riginal.Close()

        LogFile.WriteLine("</InStcg15Per>")
        '*********************************************************************

        LogFile.WriteLine("<InStcg30Per>")
        LogFile.WriteLine("<TypeOfCapGain>STCG_PER_30</TypeOfCapGain>")
        LogFile.WriteLine("<CurrYearIncome>" & IIf(CapG30 > 0, CapG30, 0) & "</CurrYearIncome>")
        LogFile.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
        LogFile.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
        LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG30 > 0, CapG30, 0) & "</CurrYrCapGain>")

        ' Unlike CFIG1, CFIG3, CFIG4 and CFIG5, CFIG2 is assigned on every call, with the positive
        ' part of CapG30.
        CFIG2 = IIf(CapG30 > 0, CapG30, 0)
        LogFile.WriteLine("</InStcg30Per>")

        '*********************************************************************
        LogFile.WriteLine("<InStcgAppRate>")
        LogFile.WriteLine("<TypeOfCapGain>STCG_PER_APP_RATE</TypeOfCapGain>")
        LogFile.WriteLine("<CurrYearIncome>" & IIf(CapGAr > 0, CapGAr, 0) & "</CurrYearIncome>")


        ' Only the first BCap2014_3 row is used, and its num1 is the 15-percent loss set off
        ' against the applicable-rate gain.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                     "' and type = 'BCap2014_3'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                     ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<StclSetoff15Per>" & ADO_Riginal.Fields("num1").Value & "</StclSetoff15Per>")
            CAT1 = CAT1 + Val(ADO_Riginal.Fields("num1").Value & "")
            LogFile.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")

            ' For example, a CapGAr of 30000 with a num1 of 12000 writes 18000, and CFIG3 gets the
            ' same 18000.
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapGAr > 0, CapGAr, 0) - Val(ADO_Riginal.Fields("num1").Value & "") & "</CurrYrCapGain>")

            CFIG3 = IIf(CapGAr > 0, CapGAr, 0) - Val(ADO_Riginal.Fields("num1").Value & "")

        Else
            LogFile.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            LogFile.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapGAr > 0, CapGAr, 0) & "</CurrYrCapGain>")
        End If
        ADO_Riginal.Close()

        LogFile.WriteLine("</InStcgAppRate>")
        '*********************************************************************

        LogFile.WriteLine("<InLtcg10Per>")
        LogFile.WriteLine("<TypeOfCapGain>LTCG_PER_10</TypeOfCapGain>")
        LogFile.WriteLine("<CurrYearIncome>" & IIf(CapG10 > 0, CapG10, 0) & "</CurrYearIncome>")


        ' Only the first BCap2014_4 row is used. num1, num2, num3 and num5 are losses from the
        ' 15-percent, 30-percent, applicable-rate and 20-percent categories set off against the
        ' 10-percent gain.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                        "' and type = 'BCap2014_4'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                        ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<StclSetoff15Per>" & ADO_Riginal.Fields("num1").Value & "</StclSetoff15Per>")
            LogFile.WriteLine("<StclSetoff30Per>" & ADO_Riginal.Fields("num2").Value & "</StclSetoff30Per>")
            LogFile.WriteLine("<StclSetoffAppRate>" & ADO_Riginal.Fields("num3").Value & "</StclSetoffAppRate>")
            LogFile.WriteLine("<LtclSetOff20Per>" & ADO_Riginal.Fields("num5").Value & "</LtclSetOff20Per>")

            CAT1 = CAT1 + Val(ADO_Riginal.Fields("num1").Value & "")
            CAT2 = CAT2 + Val(ADO_Riginal.Fields("num2").Value & "")
            CAT3 = CAT3 + Val(ADO_Riginal.Fields("num3").Value & "")
            CAT5 = CAT5 + Val(ADO_Riginal.Fields("num5").Value & "")

            ' All four set-offs come off the positive gain. For example, a CapG10 of 50000 with a
            ' num1 of 10000, a num2 of 0, a num3 of 5000 and a num5 of 2000 writes 33000.
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG10 > 0, CapG10, 0) - Val(ADO_Riginal.Fields("num1").Value & "") - _
           Val(ADO_Riginal.Fields("num2").Value & "") - Val(ADO_Riginal.Fields("num3").Value & "") - Val(ADO_Riginal.Fields("num5").Value & "") & "</CurrYrCapGain>")
            CFIG4 = IIf(CapG10 > 0, CapG10, 0) - Val(ADO_Riginal.Fields("num1").Value & "") - _
            Val(ADO_Riginal.Fields("num2").Value & "") - Val(ADO_Riginal.Fields("num3").Value & "") - Val(ADO_Riginal.Fields("num5").Value & "")

        Else
            LogFile.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            LogFile.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            LogFile.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            LogFile.WriteLine("<LtclSetOff20Per>0</LtclSetOff20Per>")
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG10 > 0, CapG10, 0) & "</CurrYrCapGain>")
        End If
        ADO_Riginal.Close()

        LogFile.WriteLine("</InLtcg10Per>")
        '*********************************************************************

        LogFile.WriteLine("<InLtcg20Per>")
        LogFile.WriteLine("<TypeOfCapGain>LTCG_PER_20</TypeOfCapGain>")
        LogFile.WriteLine("<CurrYearIncome>" & IIf(CapG20s > 0, CapG20s, 0) & "</CurrYearIncome>")

        ' Only the first BCap2014_5 row is used. num1 to num4 are the 15-percent, 30-percent,
        ' applicable-rate and 10-percent losses set off against the 20-percent gain.
        ADO_Riginal.Open("select * from efile where code = '" & CodeSql & _
                        "' and type = 'BCap2014_5'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, _
                        ADODB.LockTypeEnum.adLockOptimistic)
        If ADO_Riginal.RecordCount > 0 Then
            LogFile.WriteLine("<StclSetoff15Per>" & ADO_Riginal.Fields("num1").Value & "</StclSetoff15Per>")
            LogFile.WriteLine("<StclSetoff30Per>" & ADO_Riginal.Fields("num2").Value & "</StclSetoff30Per>")
            LogFile.WriteLine("<StclSetoffAppRate>" & ADO_Riginal.Fields("num3").Value & "</StclSetoffAppRate>")
            LogFile.WriteLine("<LtclSetOff10Per>" & ADO_Riginal.Fields("num4").Value & "</LtclSetOff10Per>")
            ' For example, a CapG20s of 100000 with set-offs of 10000, 0, 20000 and 5000 writes
            ' 65000, and CFIG5 gets the same value.
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG20s > 0, CapG20s, 0) - Val(ADO_Riginal.Fields("num1").Value & "") _
             - Val(ADO_Riginal.Fields("num2").Value & "") - Val(ADO_Riginal.Fields("num3").Value & "") - Val(ADO_Riginal.Fields("num4").Value & "") & "</CurrYrCapGain>")
            CFIG5 = IIf(CapG20s > 0, CapG20s, 0) - Val(ADO_Riginal.Fields("num1").Value & "") - Val(ADO_Riginal.Fields("num2").Value & "") _
                  - Val(ADO_Riginal.Fields("num3").Value & "") - Val(ADO_Riginal.Fields("num4").Value & "")
            CAT1 = CAT1 + Val(ADO_Riginal.Fields("num1").Value & "")
            CAT2 = CAT2 + Val(ADO_Riginal.Fields("num2").Value & "")
            CAT3 = CAT3 + Val(ADO_Riginal.Fields("num3").Value & "")
            CAT4 = CAT4 + Val(ADO_Riginal.Fields("num4").Value & "")
        Else
            LogFile.WriteLine("<StclSetoff15Per>0</StclSetoff15Per>")
            LogFile.WriteLine("<StclSetoff30Per>0</StclSetoff30Per>")
            LogFile.WriteLine("<StclSetoffAppRate>0</StclSetoffAppRate>")
            LogFile.WriteLine("<LtclSetOff10Per>0</LtclSetOff10Per>")
            ' Without a BCap2014_5 row the positive 20-percent gain is reported, as in the other
            ' categories. CFIG5 is left unchanged here.
            LogFile.WriteLine("<CurrYrCapGain>" & IIf(CapG20s > 0, CapG20s, 0) & "</CurrYrCapGain>")
        End If
        ADO_Riginal.Close()


        LogFile.WriteLine("</InLtcg20Per>")
        '*********************************************************************
        LogFile.WriteLine("<TotLossSetOff>")
        LogFile.WriteLine("<TypeOfCapGain>TOT_LOSS_SET_OFF</TypeOfCapGain>")
        ' Each total is the sum of that category's set-offs across all gain categories. For
        ' example, CAT1 is the BCap2014_3 num1 plus the BCap2014_4 num1 plus the BCap2014_5 num1.
        LogFile.WriteLine("<StclSetoff15Per>" & CAT1 & "</StclSetoff15Per>")
        LogFile.WriteLine("<StclSetoff30Per>" & CAT2 & "</StclSetoff30Per>")
        LogFile.WriteLine("<StclSetoffAppRate>" & CAT3 & "</StclSetoffAppRate>")
        LogFile.WriteLine("<LtclSetOff10Per>" & CAT4 & "</LtclSetOff10Per>")
        LogFile.WriteLine("<LtclSetOff20Per>" & CAT5 & "</LtclSetOff20Per>")
        LogFile.WriteLine("</TotLossSetOff>")

        '*********************************************************************

        LogFile.WriteLine("<LossRemainSetOff>")
        LogFile.WriteLine("<TypeOfCapGain>LOSS_REMAIN_SET_OFF</TypeOfCapGain>")
        ' The remaining loss is the loss magnitude minus the amount set off, and it is written as
        ' 0 when the category had no loss. For example, a CapGAr of -10000 with a CAT3 of 4000
        ' writes 6000.
        LogFile.WriteLine("<StclSetoff15Per>" & IIf(CapG15 < 0, (CapG15 * (-1)) - CAT1, 0) & "</StclSetoff15Per>")
        LogFile.WriteLine("<StclSetoff30Per>" & IIf(CapG30 < 0, (CapG30 * (-1)) - CAT2, 0) & "</StclSetoff30Per>")
        LogFile.WriteLine("<StclSetoffAppRate>" & IIf(CapGAr < 0, (CapGAr * (-1)) - CAT3, 0) & "</StclSetoffAppRate>")
        LogFile.WriteLine("<LtclSetOff10Per>" & IIf(CapG10 < 0, (CapG10 * (-1)) - CAT4, 0) & "</LtclSetOff10Per>")
        LogFile.WriteLine("<LtclSetOff20Per>" & IIf(CapG20s < 0, (CapG20s * (-1)) - CAT5, 0) & "</LtclSetOff20Per>")
        LogFile.WriteLine("</LossRemainSetOff>")
        LogFile.WriteLine("</CurrYrLosses>")
        '*********************************************************************
        ADO_Riginal.Open("select * from ret_cgain where code = '" & CodeSql & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' AccruOrRecOfCG reads the ret_cgain row opened just above. The elements inside follow the
        ' same date-range layout for each rate category.
        LogFile.WriteLine("<AccruOrRecOfCG>")
        LogFile.WriteLine("<ShortTermUnder15Per>")
        LogFile.WriteLine("<DateRange>")
        ' From 2017 an extra Upto15Of6 range is written first, and only a positive stored amount
        ' is kept there. The other amounts are written as stored, 0 for a Null field or when there
        ' is no row.
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then LogFile.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(ADO_Riginal, "Fig_s1_5") > 0, RowFieldVal(ADO_Riginal, "Fig_s1_5"), 0) & "</Upto15Of6> ")
        LogFile.WriteLine("<Upto15Of9>" & RowFieldVal(ADO_Riginal, "Fig_s1_1") & "</Upto15Of9> ")
        LogFile.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(ADO_Riginal, "Fig_s1_2") & "</Up16Of9To15Of12> ")
        LogFile.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(ADO_Riginal, "Fig_s1_3") & "</Up16Of12To15Of3> ")
        LogFile.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(ADO_Riginal, "Fig_s1_4") & "</Up16Of3To31Of3> ")
        LogFile.WriteLine("</DateRange>")
        LogFile.WriteLine("</ShortTermUnder15Per>")
        '******
        LogFile.WriteLine("<ShortTermUnder30Per>")
        LogFile.WriteLine("<DateRange>")
        ' The 30-percent row is always written with zeros, including the extra range from 2017 on.
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then LogFile.WriteLine("<Upto15Of6>" & 0 & "</Upto15Of6>")
        LogFile.WriteLine("<Upto15Of9>" & 0 & "</Upto15Of9>")
        LogFile.WriteLine("<Up16Of9To15Of12>" & 0 & "</Up16Of9To15Of12> ")
        LogFile.WriteLine("<Up16Of12To15Of3>" & 0 & "</Up16Of12To15Of3> ")
        LogFile.WriteLine("<Up16Of3To31Of3>" & 0 & "</Up16Of3To31Of3> ")
        LogFile.WriteLine("</DateRange>")
        LogFile.WriteLine("</ShortTermUnder30Per>")
        '*******
        LogFile.WriteLine("<ShortTermUnderAppRate>")
        LogFile.WriteLine("<DateRange>")
        ' The applicable-rate ranges read the Fig_s columns, with Fig_s1_c as the range added from
        ' 2017.
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then LogFile.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(ADO_Riginal, "Fig_s1_c") > 0, RowFieldVal(ADO_Riginal, "Fig_s1_c"), 0) & "</Upto15Of6> ")
        LogFile.WriteLine("<Upto15Of9>" & RowFieldVal(ADO_Riginal, "Fig_s1") & "</Upto15Of9> ")
        LogFile.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(ADO_Riginal, "Fig_s2") & "</Up16Of9To15Of12> ")
        LogFile.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(ADO_Riginal, "Fig_s3") & "</Up16Of12To15Of3> ")
        LogFile.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(ADO_Riginal, "Fig_s4") & "</Up16Of3To31Of3> ")
        LogFile.WriteLine("</DateRange>")
        LogFile.WriteLine("</ShortTermUnderAppRate>")

        '*******
        LogFile.WriteLine("<LongTermUnder10Per>")
        LogFile.WriteLine("<DateRange>")
        ' The 10-percent long-term ranges read the Fig_l1_ columns. The 20-percent ranges below
        ' read Fig_l1_c and Fig_l1 to Fig_l4.
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then LogFile.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(ADO_Riginal, "Fig_l1_5") > 0, RowFieldVal(ADO_Riginal, "Fig_l1_5"), 0) & "</Upto15Of6> ")
        LogFile.WriteLine("<Upto15Of9>" & RowFieldVal(ADO_Riginal, "Fig_l1_1") & "</Upto15Of9> ")
        LogFile.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(ADO_Riginal, "Fig_l1_2") & "</Up16Of9To15Of12> ")
        LogFile.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(ADO_Riginal, "Fig_l1_3") & "</Up16Of12To15Of3> ")
        LogFile.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(ADO_Riginal, "Fig_l1_4") & "</Up16Of3To31Of3> ")
        LogFile.WriteLine("</DateRange>")
        LogFile.WriteLine("</LongTermUnder10Per>")
        '******
        LogFile.WriteLine("<LongTermUnder20Per>")
        LogFile.WriteLine("<DateRange>")
        If Val(Mid(Glyear, 1, 4)) >= 2017 Then LogFile.WriteLine("<Upto15Of6>" & IIf(RowFieldVal(ADO_Riginal, "Fig_l1_c") > 0, RowFieldVal(ADO_Riginal, "Fig_l1_c"), 0) & "</Upto15Of6> ")
        LogFile.WriteLine("<Upto15Of9>" & RowFieldVal(ADO_Riginal, "Fig_l1") & "</Upto15Of9> ")
        LogFile.WriteLine("<Up16Of9To15Of12>" & RowFieldVal(ADO_Riginal, "Fig_l2") & "</Up16Of9To15Of12> ")
        LogFile.WriteLine("<Up16Of12To15Of3>" & RowFieldVal(ADO_Riginal, "Fig_l3") & "</Up16Of12To15Of3> ")
        LogFile.WriteLine("<Up16Of3To31Of3>" & RowFieldVal(ADO_Riginal, "Fig_l4") & "</Up16Of3To31Of3> ")
        LogFile.WriteLine("</DateRange>")
        LogFile.WriteLine("</LongTermUnder20Per>")
        LogFile.WriteLine("</AccruOrRecOfCG>")
        ' This is the last query. Every recordset opened in the method is closed by this point on
        ' the normal path.
        ADO_Riginal.Close()
        '*****************************************
        LogFile.WriteLine("</ScheduleCGFor23>")
        Finally
            ' Closing the StreamWriter flushes the buffered lines and closes the underlying
            ' FileStream with it.
            LogFile.Close()
        End Try
    End Sub

End Class

' Builds the brought-forward loss set-off schedule into a DataSet whose tables already exist. It
' reads one saved record per client code from ret_prevloss and, for later years, per-rate records
' from efile. ScheduleBFLA_Details adds five UInt64 figure columns to IncCYLA. It then writes one
' ScheduleBFLA parent row with id 32 and one head row per income head, each with ScheduleBFLA_Id
' pointing back to 32, plus a figure row in IncCYLA or IncBFLA that carries only that head's id.
' The first four characters of GlYear decide which heads appear, with breaks at 2012 and 2014, and
' a TotalBFLossSetOff row closes the schedule with sums drawn from the same ret_prevloss record.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data
Imports VB = Microsoft.VisualBasic
Partial Public Class clsMain

    ''' <summary>
    ''' Fills the schedule for the client in Glcode over the open connection con. It must run only
    ''' once per DataSet, because DataColumnCollection.Add throws if IncCYLA already holds a column
    ''' of the same name. When ret_prevloss has no row for the code, the columns are still added but
    ''' no rows are written.
    ''' </summary>
    Public Sub ScheduleBFLA_Details(ByRef das As DataSet)
        ' These five columns take the same five figures for every head, by the suffix of the
        ' source field: _1 goes to IncOfCurYrUndHeadFromCYLA, _2 to BFlossPrevYrUndSameHeadSetoff,
        ' _3 to BFUnabsorbedDeprSetoff, _4 to BFAllUs35Cl4Setoff and _5 to
        ' IncOfCurYrAfterSetOffBFLosses.
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFUnabsorbedDeprSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFAllUs35Cl4Setoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", Type.GetType("System.UInt64"))

        Dim dtrHP As DataRow

        ' Each DataTable variable here is only a reference to the table of that name already in
        ' das, since the New instance is replaced at once. Rows added through these variables
        ' therefore land in das itself.
        Dim dtbSTCG15Per As New DataTable
        dtbSTCG15Per = das.Tables("STCG15Per")
        Dim dtrSTCG15Per As DataRow


        Dim dtbSTCG30Per As New DataTable
        dtbSTCG30Per = das.Tables("STCG30Per")
        Dim dtrSTCG30Per As DataRow

        Dim dtbSTCGAppRate As New DataTable
        dtbSTCGAppRate = das.Tables("STCGAppRate")
        Dim dtrSTCGAppRate As DataRow

        Dim dtbLTCG10Per As New DataTable
        dtbLTCG10Per = das.Tables("LTCG10Per")
        Dim dtrLTCG10Per As DataRow

        Dim dtbLTCG20Per As New DataTable
        dtbLTCG20Per = das.Tables("LTCG20Per")
        Dim dtrLTCG20Per As DataRow

        Dim dtbScheduleBFLA As New DataTable
        dtbScheduleBFLA = das.Tables("ScheduleBFLA")
        Dim dtrScheduleBFLA As DataRow
        Dim dtbHP As New DataTable
        dtbHP = das.Tables("HP")


        Dim dtbBusProfInclSpecProf As New DataTable
        dtbBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        Dim dtrBusProfInclSpecProf As DataRow

        Dim dtbBusProfExclSpecProf As New DataTable
        dtbBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        Dim dtrBusProfExclSpecProf As DataRow

        Dim dtbSpeculationIncome As New DataTable
        dtbSpeculationIncome = das.Tables("SpeculationIncome")
        Dim dtrSpeculationIncome As DataRow

        Dim dtbSpecifiedBusIncome As New DataTable
        dtbSpecifiedBusIncome = das.Tables("SpecifiedBusIncome")
        Dim dtrSpecifiedBusIncome As DataRow

        Dim dtbSTCG As New DataTable
        dtbSTCG = das.Tables("STCG")
        Dim dtrSTCG As DataRow

        Dim dtbLTCG As New DataTable
        dtbLTCG = das.Tables("LTCG")
        Dim dtrLTCG As DataRow

        Dim dtbOthSrcInclRaceHorse As New DataTable
        dtbOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        Dim dtrOthSrcInclRaceHorse As DataRow

        Dim dtbOthSrcExclRaceHorse As New DataTable
        dtbOthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        Dim dtrOthSrcExclRaceHorse As DataRow

        Dim dtbProfitFrmRaceHorse As New DataTable
        dtbProfitFrmRaceHorse = das.Tables("ProfitFrmRaceHorse")
        Dim dtrProfitFrmRaceHorse As DataRow

        Dim dtbTotalBFLossSetOff As New DataTable
        dtbTotalBFLossSetOff = das.Tables("TotalBFLossSetOff")
        Dim dtrTotalBFLossSetOff As DataRow

        Dim dtbIncCYLA As New DataTable
        dtbIncCYLA = das.Tables("IncCYLA")
        Dim dtrIncCYLA As DataRow


        Dim dtbIncBFLA As New DataTable
        dtbIncBFLA = das.Tables("IncBFLA")
        Dim dtrIncBFLA As DataRow

        Dim rsrec As New ADODB.Recordset
        rsrec.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' A client-side static cursor makes RecordCount known before any read. The code is trimmed
        ' and each single quote doubled so it fits inside the SQL string literal.
        rsrec.Open("select * from ret_prevloss where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim rsefile As ADODB.Recordset
        ' Only the first matching record is read, and any further rows for the same code are
        ' ignored.
        If rsrec.RecordCount > 0 Then
            rsrec.MoveFirst()

            ' The parent row takes id 32, and every head row below hangs under it by setting
            ' ScheduleBFLA_Id to 32.
            dtrScheduleBFLA = dtbScheduleBFLA.NewRow
            dtrScheduleBFLA.Item("IncomeOfCurrYrAftCYLABFLA") = Val(rsrec!Fig_8730)
            dtrScheduleBFLA.Item("ScheduleBFLA_Id") = Val("32")
            dtrScheduleBFLA.Item("ZALVERIX5_Id") = Val("1")
            dtbScheduleBFLA.Rows.Add(dtrScheduleBFLA)

            ' House property, id 302, is written for every year, and its figure row in IncCYLA
            ' links back only through HP_Id.
            dtrHP = dtbHP.NewRow
            dtrHP.Item("HP_Id") = Val("302")
            dtrHP.Item("ScheduleBFLA_Id") = Val("32")
            dtbHP.Rows.Add(dtrHP)

            ' Each IncCYLA row sets just one of the head id columns and leaves the others null, so
            ' that single id is how the row is matched to its head.
            dtrIncCYLA = dtbIncCYLA.NewRow
            ' Appending "" turns the field into text before Val, which reads the leading number.
            ' So "1250" gives 1250, and text with no leading digits gives 0.
            dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_1_1 & "")
            dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_1_2 & "")
            dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_1_3 & "")
            dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_1_4 & "")
            dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_1_5 & "")
            dtrIncCYLA.Item("HP_Id") = Val("302")
            dtbIncCYLA.Rows.Add(dtrIncCYLA)

            ' Year gate: a GlYear starting "2011" gives 2011. Before 2012 a single combined
            ' business head is written. From 2012 it splits into business without speculation,
            ' speculation income (403) and specified business income (404), each with its own
            ' IncCYLA row.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dtrBusProfInclSpecProf = dtbBusProfInclSpecProf.NewRow
                dtrBusProfInclSpecProf.Item("BusProfInclSpecProf_Id") = Val("303")
                dtrBusProfInclSpecProf.Item("ScheduleBFLA_Id") = Val("32")
                dtbBusProfInclSpecProf.Rows.Add(dtrBusProfInclSpecProf)
            Else
                dtrBusProfExclSpecProf = dtbBusProfExclSpecProf.NewRow
                dtrBusProfExclSpecProf.Item("BusProfExclSpecProf_Id") = Val("303")
                dtrBusProfExclSpecProf.Item("ScheduleBFLA_Id") = Val("32")
                dtbBusProfExclSpecProf.Rows.Add(dtrBusProfExclSpecProf)

                dtrSpeculationIncome = dtbSpeculationIncome.NewRow
                dtrSpeculationIncome.Item("SpeculationIncome_Id") = Val("403")
                dtrSpeculationIncome.Item("ScheduleBFLA_Id") = Val("32")
                dtbSpeculationIncome.Rows.Add(dtrSpeculationIncome)

                dtrSpecifiedBusIncome = dtbSpecifiedBusIncome.NewRow
                dtrSpecifiedBusIncome.Item("SpecifiedBusIncome_Id") = Val("404")
                dtrSpecifiedBusIncome.Item("ScheduleBFLA_Id") = Val("32")
                dtbSpecifiedBusIncome.Rows.Add(dtrSpecifiedBusIncome)

                ' Speculation figures come from the Fig_sp_ fields, and the specified-business row
                ' below takes the Fig_sp35_ fields. Both rows exist only from 2012.
                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_sp_1)
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_sp_2)
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_sp_3)
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_sp_4)
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_sp_5)
                dtrIncCYLA.Item("SpeculationIncome_Id") = Val("403")
                dtbIncCYLA.Rows.Add(dtrIncCYLA)

                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_sp35_1)
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_sp35_2)
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_sp35_3)
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_sp35_4)
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_sp35_5)
                dtrIncCYLA.Item("SpecifiedBusIncome_Id") = Val("404")
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
            End If

            ' The Fig_2_ business figures are written every year. Only the link column changes,
            ' matching whichever business head table received id 303 above, so the row stays
            ' joined to its head in both layouts.
            dtrIncCYLA = dtbIncCYLA.NewRow
            dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_2_1)
            dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_2_2)
            dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_2_3)
            dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_2_4)
            dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_2_5)
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dtrIncCYLA.Item("BusProfInclSpecProf_Id") = Val("303")
            Else
                dtrIncCYLA.Item("BusProfExclSpecProf_Id") = Val("303")
            End If
            dtbIncCYLA.Rows.Add(dtrIncCYLA)

            ' Before 2014, capital gains go in as two heads: short term (304, from Fig_3_) and
            ' long term (305, from Fig_4_). From 2014 the five rate rows further down take their
            ' place, so Fig_3_ and Fig_4_ reach no head row then, though they still feed the
            ' totals.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dtrSTCG = dtbSTCG.NewRow
                dtrSTCG.Item("STCG_Id") = Val("304")
                dtrSTCG.Item("ScheduleBFLA_Id") = Val("32")
                dtbSTCG.Rows.Add(dtrSTCG)

                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_3_1)
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_3_2)
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_3_3)
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_3_4)
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_3_5)
                dtrIncCYLA.Item("STCG_Id") = Val("304")
                dtbIncCYLA.Rows.Add(dtrIncCYLA)

                dtrLTCG = dtbLTCG.NewRow
                dtrLTCG.Item("LTCG_Id") = Val("305")
                dtrLTCG.Item("ScheduleBFLA_Id") = Val("32")
                dtbLTCG.Rows.Add(dtrLTCG)

                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_4_1)
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_4_2)
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_4_3)
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_4_4)
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_4_5)
                dtrIncCYLA.Item("LTCG_Id") = Val("305")
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
            End If

            ' Other sources use id 306. Before 2012 the combined head gets its figures in IncCYLA;
            ' from 2012 the head excluding race horses gets them in IncBFLA instead.
            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                dtrOthSrcInclRaceHorse = dtbOthSrcInclRaceHorse.NewRow
                dtrOthSrcInclRaceHorse.Item("OthSrcInclRaceHorse_Id") = Val("306")
                dtrOthSrcInclRaceHorse.Item("ScheduleBFLA_Id") = Val("32")
                dtbOthSrcInclRaceHorse.Rows.Add(dtrOthSrcInclRaceHorse)

                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_5_1)
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_5_2)
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_5_3)
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_5_4)
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_5_5)
                dtrIncCYLA.Item("OthSrcInclRaceHorse_Id") = Val("306")
                dtbIncCYLA.Rows.Add(dtrIncCYLA)

            Else

                dtrOthSrcExclRaceHorse = dtbOthSrcExclRaceHorse.NewRow
                dtrOthSrcExclRaceHorse.Item("OthSrcExclRaceHorse_Id") = Val("306")
                dtrOthSrcExclRaceHorse.Item("ScheduleBFLA_Id") = Val("32")
                dtbOthSrcExclRaceHorse.Rows.Add(dtrOthSrcExclRaceHorse)

                ' IncBFLA gets none of the columns added at the top, so it must already carry
                ' these five figure columns and the head link in das.
                dtrIncBFLA = dtbIncBFLA.NewRow()
                dtrIncBFLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsrec!Fig_5_1)
                ' From 2014 this column is left unset. For a GlYear starting 2015 it stays null
                ' even when Fig_5_2 holds a value, while the total at the end still adds Fig_5_2.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    dtrIncBFLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsrec!Fig_5_2)
                End If
                dtrIncBFLA.Item("BFUnabsorbedDeprSetoff") = Val(rsrec!Fig_5_3)
                dtrIncBFLA.Item("BFAllUs35Cl4Setoff") = Val(rsrec!Fig_5_4)
                dtrIncBFLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsrec!Fig_5_5)
                dtrIncBFLA.Item("OthSrcExclRaceHorse_Id") = Val("306")
                dtbIncBFLA.Rows.Add(dtrIncBFLA)
            End If
            ' Race-horse profit, id 307, exists only from 2012.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dtrProfitFrmRaceHorse = dtbProfitFrmRaceHorse.NewRow
                dtrProfitFrmRaceHorse.Item("ProfitFrmRaceHorse_Id") = Val("307")
                dtrProfitFrmRaceHorse.Item("ScheduleBFLA_Id") = Val("32")
                dtbProfitFrmRaceHorse.Rows.Add(dtrProfitFrmRaceHorse)

                ' This row is always all zeros, and the string "0" is converted to the column's
                ' UInt64 type when stored.
                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = "0"
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = "0"
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = "0"
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = "0"
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = "0"
                dtrIncCYLA.Item("ProfitFrmRaceHorse_Id") = Val("307")
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
            End If

            ' From 2014 on, there are five capital-gain rows by rate (310 to 314). Their figures
            ' come from the efile table, type BFLA_1, where num6 picks the row. Row 311 takes no
            ' efile record and is filled with zeros, as is a row whose efile record is missing.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dtrSTCG15Per = dtbSTCG15Per.NewRow
                dtrSTCG15Per.Item("STCG15Per_Id") = Val("310")
                dtrSTCG15Per.Item("ScheduleBFLA_Id") = Val("32")
                dtbSTCG15Per.Rows.Add(dtrSTCG15Per)

                ' Each rate row opens efile with its own num6 letter: A for 310, C for 312, D for
                ' 313 and E for 314. Fields num1 to num5 fill the five figure columns in order.
                rsefile = New ADODB.Recordset
                rsefile.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rsefile.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'A'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                dtrIncCYLA = dtbIncCYLA.NewRow
                ' Only the first efile record is read. EOF means no record exists for this code,
                ' type and letter, and the Else branch then writes explicit zeros instead of
                ' leaving nulls.
                If Not rsefile.EOF Then
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsefile!num1 & "")
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsefile!num2 & "")
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsefile!num3 & "")
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsefile!num4 & "")
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsefile!num5 & "")
                Else
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = 0 : dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = 0 : dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = 0 : dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = 0 : dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                dtrIncCYLA.Item("STCG15Per_Id") = Val("310")
                ' IncOfCurYrUnderThatHead is set only on the five rate rows, always to "0". It is
                ' not added at the top, so the IncCYLA schema in das must already contain it.
                dtrIncCYLA.Item("IncOfCurYrUnderThatHead") = "0"
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
                ' Closing before the next Open lets the same Recordset object be reused for the C,
                ' D and E queries, since ADO refuses to open a Recordset that is already open.
                rsefile.Close()

                dtrSTCG30Per = dtbSTCG30Per.NewRow
                dtrSTCG30Per.Item("STCG30Per_Id") = Val("311")
                dtrSTCG30Per.Item("ScheduleBFLA_Id") = Val("32")
                dtbSTCG30Per.Rows.Add(dtrSTCG30Per)
                dtrIncCYLA = dtbIncCYLA.NewRow
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = 0
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = 0
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = 0
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = 0
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = 0
                dtrIncCYLA.Item("STCG30Per_Id") = Val("311")
                dtrIncCYLA.Item("IncOfCurYrUnderThatHead") = "0"
                dtbIncCYLA.Rows.Add(dtrIncCYLA)

                dtrSTCGAppRate = dtbSTCGAppRate.NewRow
                dtrSTCGAppRate.Item("STCGAppRate_Id") = Val("312")
                dtrSTCGAppRate.Item("ScheduleBFLA_Id") = Val("32")
                dtbSTCGAppRate.Rows.Add(dtrSTCGAppRate)
                ' The Recordset was closed after the A query and stays closed through row 311, so
                ' it can be opened again here.
                rsefile.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'C'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                dtrIncCYLA = dtbIncCYLA.NewRow
                If Not rsefile.EOF Then
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsefile!num1 & "")
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsefile!num2 & "")
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsefile!num3 & "")
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsefile!num4 & "")
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsefile!num5 & "")
                Else
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = 0 : dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = 0 : dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = 0 : dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = 0 : dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                dtrIncCYLA.Item("STCGAppRate_Id") = Val("312")
                dtrIncCYLA.Item("IncOfCurYrUnderThatHead") = "0"
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
                rsefile.Close()

                dtrLTCG10Per = dtbLTCG10Per.NewRow
                dtrLTCG10Per.Item("LTCG10Per_Id") = Val("313")
                dtrLTCG10Per.Item("ScheduleBFLA_Id") = Val("32")
                dtbLTCG10Per.Rows.Add(dtrLTCG10Per)
                rsefile.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'D'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                dtrIncCYLA = dtbIncCYLA.NewRow
                If Not rsefile.EOF Then
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsefile!num1 & "")
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsefile!num2 & "")
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsefile!num3 & "")
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsefile!num4 & "")
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsefile!num5 & "")
                Else
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = 0 : dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = 0 : dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = 0 : dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = 0 : dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                dtrIncCYLA.Item("LTCG10Per_Id") = Val("313")
                dtrIncCYLA.Item("IncOfCurYrUnderThatHead") = "0"
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
                rsefile.Close()

                dtrLTCG20Per = dtbLTCG20Per.NewRow
                dtrLTCG20Per.Item("LTCG20Per_Id") = Val("314")
                dtrLTCG20Per.Item("ScheduleBFLA_Id") = Val("32")
                dtbLTCG20Per.Rows.Add(dtrLTCG20Per)
                rsefile.Open("select * from efile where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "' and type = 'BFLA_1' and num6 = 'E'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                dtrIncCYLA = dtbIncCYLA.NewRow
                If Not rsefile.EOF Then
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = Val(rsefile!num1 & "")
                dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = Val(rsefile!num2 & "")
                dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = Val(rsefile!num3 & "")
                dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = Val(rsefile!num4 & "")
                dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = Val(rsefile!num5 & "")
                Else
                dtrIncCYLA.Item("IncOfCurYrUndHeadFromCYLA") = 0 : dtrIncCYLA.Item("BFlossPrevYrUndSameHeadSetoff") = 0 : dtrIncCYLA.Item("BFUnabsorbedDeprSetoff") = 0 : dtrIncCYLA.Item("BFAllUs35Cl4Setoff") = 0 : dtrIncCYLA.Item("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                dtrIncCYLA.Item("LTCG20Per_Id") = Val("314")
                dtrIncCYLA.Item("IncOfCurYrUnderThatHead") = "0"
                dtbIncCYLA.Rows.Add(dtrIncCYLA)
                rsefile.Close()
            End If

            ' Totals come from the ret_prevloss fields whatever the year, so figures for heads not
            ' written that year still count. For example, with Fig_1_2 = 100, Fig_2_2 = 50,
            ' Fig_sp_2 = 30 and the rest 0, TotBFLossSetoff is 180 even before 2012, when no
            ' speculation row exists. The efile rate figures never enter these totals.
            dtrTotalBFLossSetOff = dtbTotalBFLossSetOff.NewRow
            dtrTotalBFLossSetOff.Item("TotBFLossSetoff") = Val(rsrec!Fig_1_2) + Val(rsrec!Fig_2_2) + Val(rsrec!Fig_sp_2) + Val(rsrec!Fig_sp35_2) + Val(rsrec!Fig_3_2) + Val(rsrec!Fig_4_2) + Val(rsrec!Fig_5_2)
            ' Unlike the loss total above, the depreciation total and the BFAllUs35Cl4 total below
            ' add only the five Fig_N fields. The Fig_sp_ and Fig_sp35_ fields are left out.
            dtrTotalBFLossSetOff.Item("TotUnabsorbedDeprSetoff") = Val(rsrec!Fig_1_3) + Val(rsrec!Fig_2_3) + Val(rsrec!Fig_3_3) + Val(rsrec!Fig_4_3) + Val(rsrec!Fig_5_3)
            dtrTotalBFLossSetOff.Item("TotAllUs35cl4Setoff") = Val(rsrec!Fig_1_4) + Val(rsrec!Fig_2_4) + Val(rsrec!Fig_3_4) + Val(rsrec!Fig_4_4) + Val(rsrec!Fig_5_4)
            dtrTotalBFLossSetOff.Item("ScheduleBFLA_Id") = Val("32")
            dtbTotalBFLossSetOff.Rows.Add(dtrTotalBFLossSetOff)

        End If
        ' Runs whether or not a record was found. rsefile is opened and closed only inside the
        ' 2014 branch and is not touched here.
        rsrec.Close()
        rsrec = Nothing
    End Sub
End Class

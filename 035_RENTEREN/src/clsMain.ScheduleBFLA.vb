' Fills the Schedule BFLA part of a return DataSet from the saved loss set-off figures of the
' client whose code is in Glcode. ScheduleBFLA_Details reads one ret_prevloss record over the
' shared connection con and adds a ScheduleBFLA parent row with Id 32. For each income head it
' then adds a head row linked to 32 and an IncCYLA row holding that head's five figures. The start
' year taken from GlYear decides which head tables get rows and which link columns are set, and
' from 2014 on further rate-wise rows are read from the efile table. Every row goes into tables
' the caller has already placed in the DataSet, so those tables and their columns must exist
' before the call, except the five IncCYLA columns added here.
Partial Public Class clsMain
    ''' <summary>
    ''' Call this once per DataSet. The first five statements add columns to IncCYLA, and
    ''' DataColumnCollection.Add throws a DuplicateNameException for a name that already exists.
    ''' Because the columns are UInt64, every figure later stored in them has to be a whole,
    ''' non-negative number within that range.
    ''' </summary>
    Sub ScheduleBFLA_Details(ByRef das As DataSet)
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrUndHeadFromCYLA", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFlossPrevYrUndSameHeadSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFUnabsorbedDeprSetoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("BFAllUs35Cl4Setoff", Type.GetType("System.UInt64"))
        das.Tables("IncCYLA").Columns.Add("IncOfCurYrAfterSetOffBFLosses", Type.GetType("System.UInt64"))

        ' Each New DataTable is replaced at once by the DataSet's own table, so rows added through
        ' these variables land in das itself; the same holds for every table variable below.
        Dim dtlBFLA As New DataTable
        dtlBFLA = das.Tables("ScheduleBFLA")
        Dim rowlBFLA As DataRow

        Dim dtlsal As New DataTable
        dtlsal = das.Tables("Salary")
        Dim rowsal As DataRow

        Dim dtlHP As New DataTable
        dtlHP = das.Tables("HP")
        Dim rowHP As DataRow

        Dim dtlSTCG15percent As New DataTable
        dtlSTCG15percent = das.Tables("STCG15Per")
        Dim rowSTCG15percent As DataRow

        Dim dtlSTCG30percent As New DataTable
        dtlSTCG30percent = das.Tables("STCG30Per")
        Dim rowSTCG30percent As DataRow

        Dim dtlSTCGAppRate As New DataTable
        dtlSTCGAppRate = das.Tables("STCGAppRate")
        Dim rowSTCGAppRate As DataRow

        Dim dtlLTCG10percent As New DataTable
        dtlLTCG10percent = das.Tables("LTCG10Per")
        Dim rowLTCG10percent As DataRow

        Dim dtlLTCG20percent As New DataTable
        dtlLTCG20percent = das.Tables("LTCG20Per")
        Dim rowLTCG20percent As DataRow

        Dim dtlBusProfInclSpecProf As New DataTable
        dtlBusProfInclSpecProf = das.Tables("BusProfInclSpecProf")
        Dim rowBusProfInclSpecProf As DataRow

        Dim dtlBusProfExclSpecProf As New DataTable
        dtlBusProfExclSpecProf = das.Tables("BusProfExclSpecProf")
        Dim rowBusProfExclSpecProf As DataRow

        Dim dtlSpeculativeInc As New DataTable
        dtlSpeculativeInc = das.Tables("SpeculativeInc")
        Dim rowSpeculativeInc As DataRow

        Dim dtlSpecifiedInc As New DataTable
        dtlSpecifiedInc = das.Tables("SpecifiedInc")
        Dim rowSpecifiedInc As DataRow

        Dim dtlSTCG As New DataTable
        dtlSTCG = das.Tables("STCG")
        Dim rowSTCG As DataRow

        Dim dtlLTCG As New DataTable
        dtlLTCG = das.Tables("LTCG")
        Dim rowLTCG As DataRow

        Dim dtlOthSrcInclRaceHorse As New DataTable
        dtlOthSrcInclRaceHorse = das.Tables("OthSrcInclRaceHorse")
        Dim rowOthSrcInclRaceHorse As DataRow

        Dim dtlOthSrcExclRaceHorse As New DataTable
        dtlOthSrcExclRaceHorse = das.Tables("OthSrcExclRaceHorse")
        Dim rowOthSrcExclRaceHorse As DataRow

        Dim dtlOthSrcRaceHorse As New DataTable
        dtlOthSrcRaceHorse = das.Tables("OthSrcRaceHorse")
        Dim rowOthSrcRaceHorse As DataRow

        ' TotalBFLossSetOff receives the single totals row built at the end of the method.
        Dim dtlBFLosssetoff As New DataTable
        dtlBFLosssetoff = das.Tables("TotalBFLossSetOff")

        Dim rowets As DataRow
        Dim dtlIncCYLA As New DataTable
        dtlIncCYLA = das.Tables("IncCYLA")
        Dim rowIncCYLA As DataRow

        ' A client-side static cursor makes RecordCount a real count, which the test below relies
        ' on; a server-side forward-only cursor may report -1 instead.
        Dim rs7 As New ADODB.Recordset
        rs7.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the trimmed code are doubled so the value stays inside its SQL literal;
        ' for example AB'C is sent as 'AB''C'.
        rs7.Open("select * from ret_prevloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no saved figures nothing is added to any table, and rs7 is still closed after End
        ' If. When several records match, only the first is read.
        If rs7.RecordCount > 0 Then
            rs7.MoveFirst()
            rowlBFLA = dtlBFLA.NewRow
            ' Val reads the leading numeric part of the field, so a value it cannot parse gives 0.
            rowlBFLA("IncomeOfCurrYrAftCYLABFLA") = Val(rs7!Fig_8730.Value)
            ' Id 32 ties this parent row to every head row below, each of which stores the same 32
            ' in its ScheduleBFLA_Id column.
            rowlBFLA("ScheduleBFLA_Id") = Val("32")
            ' The link column's name is built from ITRNO plus "_Id", so the table must have a
            ' column of exactly that name.
            rowlBFLA(ITRNO & "_Id") = Val("1")
            dtlBFLA.Rows.Add(rowlBFLA)

            ' Mid(GlYear, 1, 4) takes the start year, so "2019-20" gives 2019. The salary head is
            ' written only for "2007-08" or a start year of 2018 or later; for 2008 to 2017 it is
            ' skipped.
            If GlYear = "2007-08" Or Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) >= 2018 Then
                rowsal = dtlsal.NewRow
                rowsal("Salary_Id") = Val("301")
                rowsal("ScheduleBFLA_Id") = Val("32")
                dtlsal.Rows.Add(rowsal)

                ' Head rows and IncCYLA rows share one Id: the head row gets 301 as its own key,
                ' and the IncCYLA row stores 301 in Salary_Id, which links the figures to the
                ' head.
                rowIncCYLA = dtlIncCYLA.NewRow
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_sal_1.Value)
                ' Only the 2007-08 case reaches this branch. From 2018 the three brought-forward
                ' columns are left unassigned, so they stay DBNull rather than 0.
                If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2018 Then
                    rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val("0")
                    rowIncCYLA("BFUnabsorbedDeprSetoff") = Val("0")
                    rowIncCYLA("BFAllUs35Cl4Setoff") = Val("0")
                End If
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_sal_5.Value)
                rowIncCYLA("Salary_Id") = Val("301")
                dtlIncCYLA.Rows.Add(rowIncCYLA)
            End If

            ' House property is written for every year.
            rowHP = dtlHP.NewRow
            rowHP("HP_Id") = Val("302")
            rowHP("ScheduleBFLA_Id") = Val("32")
            dtlHP.Rows.Add(rowHP)

            ' Its IncCYLA row takes all five figures from Fig_1_1 to Fig_1_5 in column order and
            ' links through HP_Id 302.
            rowIncCYLA = dtlIncCYLA.NewRow
            rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_1_1.Value)
            rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_1_2.Value)
            rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_1_3.Value)
            rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_1_4.Value)
            rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_1_5.Value)
            rowIncCYLA("HP_Id") = Val("302")
            dtlIncCYLA.Rows.Add(rowIncCYLA)

            ' Before 2012 the business head is one BusProfInclSpecProf row. From 2012 it becomes
            ' BusProfExclSpecProf plus separate speculative and specified rows, each with its own
            ' IncCYLA row. The Id 303 is the same either way, so the business IncCYLA row further
            ' down must pick the matching link column.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2012 Then
                rowBusProfInclSpecProf = dtlBusProfInclSpecProf.NewRow
                rowBusProfInclSpecProf("BusProfInclSpecProf_Id") = Val("303")
                rowBusProfInclSpecProf("ScheduleBFLA_Id") = Val("32")
                dtlBusProfInclSpecProf.Rows.Add(rowBusProfInclSpecProf)
            Else
                rowBusProfExclSpecProf = dtlBusProfExclSpecProf.NewRow
                rowBusProfExclSpecProf("BusProfExclSpecProf_Id") = Val("303")
                rowBusProfExclSpecProf("ScheduleBFLA_Id") = Val("32")
                dtlBusProfExclSpecProf.Rows.Add(rowBusProfExclSpecProf)

                rowSpeculativeInc = dtlSpeculativeInc.NewRow
                ' For 2012 and 2013 the row gets Id 403; from 2014 its Id column is not assigned
                ' here, and the row carries only ScheduleBFLA_Id.
                If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then rowSpeculativeInc("SpeculativeInc_Id") = Val("403")
                rowSpeculativeInc("ScheduleBFLA_Id") = Val("32")
                dtlSpeculativeInc.Rows.Add(rowSpeculativeInc)

                rowSpecifiedInc = dtlSpecifiedInc.NewRow
                If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then rowSpecifiedInc("SpecifiedInc_Id") = Val("404")
                rowSpecifiedInc("ScheduleBFLA_Id") = Val("32")
                dtlSpecifiedInc.Rows.Add(rowSpecifiedInc)

                ' Speculative figures come from Fig_sp_1 to Fig_sp_5, and the link to 403 is set
                ' only before 2014, the same year test used for the head row.
                rowIncCYLA = dtlIncCYLA.NewRow
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_sp_1.Value)
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_sp_2.Value)
                rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_sp_3.Value)
                rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_sp_4.Value)
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_sp_5.Value)
                If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then rowIncCYLA("SpeculativeInc_Id") = Val("403")
                dtlIncCYLA.Rows.Add(rowIncCYLA)

                ' Specified figures come from the Fig_sp35 columns and link to 404 under the same
                ' before-2014 rule.
                rowIncCYLA = dtlIncCYLA.NewRow
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_sp35_1.Value)
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_sp35_2.Value)
                rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_sp35_3.Value)
                rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_sp35_4.Value)
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_sp35_5.Value)
                If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then rowIncCYLA("SpecifiedInc_Id") = Val("404")
                dtlIncCYLA.Rows.Add(rowIncCYLA)
            End If

            ' The Fig_2 business figures are written in every year. The year test below repeats
            ' the one that chose the head table, so 2011 links through BusProfInclSpecProf_Id and
            ' 2012 through BusProfExclSpecProf_Id.
            rowIncCYLA = dtlIncCYLA.NewRow
            rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_2_1.Value)
            rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_2_2.Value)
            rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_2_3.Value)
            rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_2_4.Value)
            rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_2_5.Value)
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2012 Then
                rowIncCYLA("BusProfInclSpecProf_Id") = Val("303")
            Else
                rowIncCYLA("BusProfExclSpecProf_Id") = Val("303")
            End If
            dtlIncCYLA.Rows.Add(rowIncCYLA)

            ' Single STCG and LTCG head rows exist only before 2014; from then on the gains are
            ' written as the rate-wise rows further down.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then
                rowSTCG = dtlSTCG.NewRow
                rowSTCG("STCG_Id") = Val("304")
                rowSTCG("ScheduleBFLA_Id") = Val("32")
                dtlSTCG.Rows.Add(rowSTCG)
            End If

            ' The Fig_3 row is added in all years, but its STCG_Id link is set only before 2014,
            ' matching the head row above.
            rowIncCYLA = dtlIncCYLA.NewRow
            rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_3_1.Value)
            rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_3_2.Value)
            rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_3_3.Value)
            rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_3_4.Value)
            rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_3_5.Value)
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then rowIncCYLA("STCG_Id") = Val("304")
            dtlIncCYLA.Rows.Add(rowIncCYLA)

            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then
                rowLTCG = dtlLTCG.NewRow
                rowLTCG("LTCG_Id") = Val("305")
                rowLTCG("ScheduleBFLA_Id") = Val("32")
                dtlLTCG.Rows.Add(rowLTCG)
            End If

            ' The Fig_4 row follows the same rule: it is always added, and it links to LTCG_Id 305
            ' only before 2014.
            rowIncCYLA = dtlIncCYLA.NewRow
            rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_4_1.Value)
            rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_4_2.Value)
            rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_4_3.Value)
            rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_4_4.Value)
            rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_4_5.Value)
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2014 Then rowIncCYLA("LTCG_Id") = Val("305")
            dtlIncCYLA.Rows.Add(rowIncCYLA)

            ' Other sources split at 2012 just as the business head does, and Id 306 is reused for
            ' whichever table is chosen.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2012 Then
                rowOthSrcInclRaceHorse = dtlOthSrcInclRaceHorse.NewRow
                rowOthSrcInclRaceHorse("OthSrcInclRaceHorse_Id") = Val("306")
                rowOthSrcInclRaceHorse("ScheduleBFLA_Id") = Val("32")
                dtlOthSrcInclRaceHorse.Rows.Add(rowOthSrcInclRaceHorse)
            Else
                rowOthSrcExclRaceHorse = dtlOthSrcExclRaceHorse.NewRow
                rowOthSrcExclRaceHorse("OthSrcExclRaceHorse_Id") = Val("306")
                rowOthSrcExclRaceHorse("ScheduleBFLA_Id") = Val("32")
                dtlOthSrcExclRaceHorse.Rows.Add(rowOthSrcExclRaceHorse)
            End If

            rowIncCYLA = dtlIncCYLA.NewRow
            rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7!Fig_5_1.Value)
            ' Fig_5_2 is copied only before 2018. From 2018 this column is left DBNull, though the
            ' total at the end still adds Fig_5_2.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2018 Then rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7!Fig_5_2.Value)
            rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7!Fig_5_3.Value)
            rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7!Fig_5_4.Value)
            rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7!Fig_5_5.Value)
            ' The test is written as >= 2012 with the branches swapped, which gives the same split
            ' as the head row above: 2012 links through OthSrcExclRaceHorse_Id, and 2011 through
            ' OthSrcInclRaceHorse_Id.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) >= 2012 Then
                rowIncCYLA("OthSrcExclRaceHorse_Id") = Val("306")
            Else
                rowIncCYLA("OthSrcInclRaceHorse_Id") = Val("306")
            End If
            dtlIncCYLA.Rows.Add(rowIncCYLA)

            ' From 2012 the race-horse head gets its own row, Id 307, and its IncCYLA row is all
            ' zeros; the string "0" is converted to UInt64 when it is stored.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) >= 2012 Then
                rowOthSrcRaceHorse = dtlOthSrcRaceHorse.NewRow
                rowOthSrcRaceHorse("OthSrcRaceHorse_Id") = Val("307")
                rowOthSrcRaceHorse("ScheduleBFLA_Id") = Val("32")
                dtlOthSrcRaceHorse.Rows.Add(rowOthSrcRaceHorse)

                rowIncCYLA = dtlIncCYLA.NewRow
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = "0"
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = "0"
                rowIncCYLA("BFUnabsorbedDeprSetoff") = "0"
                rowIncCYLA("BFAllUs35Cl4Setoff") = "0"
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = "0"
                rowIncCYLA("OthSrcRaceHorse_Id") = Val("307")
                dtlIncCYLA.Rows.Add(rowIncCYLA)
            End If

            ' From 2014 each rate gets a head row with its own Id and an IncCYLA row. The
            ' STCG15Per, STCGAppRate, LTCG10Per and LTCG20Per figures come from efile records of
            ' type BFLA_1 with num6 "A", "C", "D" and "E". The STCG30Per row runs no query.
            If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) >= 2014 Then
                rowSTCG15percent = dtlSTCG15percent.NewRow
                rowSTCG15percent("STCG15Per_Id") = Val("310")
                rowSTCG15percent("ScheduleBFLA_Id") = Val("32")
                dtlSTCG15percent.Rows.Add(rowSTCG15percent)

                Dim rs7a As New ADODB.Recordset
                rs7a.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                ' Only the first matching efile record is used; any further records with the same
                ' code, type and num6 are ignored.
                rs7a.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "BFLA_1" & "' and num6 = '" & "A" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rowIncCYLA = dtlIncCYLA.NewRow
                ' Not EOF means a matching record exists, and the cursor then sits on its first
                ' row.
                If Not rs7a.EOF Then
                ' Appending "" turns a Null field into an empty string, and Val then returns 0 for
                ' it. Without a matching row the rate's figures are zero.
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7a!num1.Value & "")
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7a!num2.Value & "")
                rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7a!num3.Value & "")
                rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7a!num4.Value & "")
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7a!num5.Value & "")
                Else
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : rowIncCYLA("BFUnabsorbedDeprSetoff") = 0 : rowIncCYLA("BFAllUs35Cl4Setoff") = 0 : rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                rowIncCYLA("STCG15Per_Id") = Val("310")
                ' IncOfCurYrUnderThatHead is not among the columns added at the top, so IncCYLA
                ' must already have it; it is set to 0 only on these rate-wise rows.
                rowIncCYLA("IncOfCurYrUnderThatHead") = "0"
                dtlIncCYLA.Rows.Add(rowIncCYLA)
                ' The recordset must be closed before it is reopened for the next num6 value,
                ' because Open on an open ADO Recordset raises an error. The client cursor
                ' location set above carries over to each reopen.
                rs7a.Close()

                rowSTCG30percent = dtlSTCG30percent.NewRow
                rowSTCG30percent("STCG30Per_Id") = Val("311")
                rowSTCG30percent("ScheduleBFLA_Id") = Val("32")
                dtlSTCG30percent.Rows.Add(rowSTCG30percent)
                ' No efile value is read for the STCG30Per row, so all five figures are written as
                ' 0.
                rowIncCYLA = dtlIncCYLA.NewRow
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0
                rowIncCYLA("BFUnabsorbedDeprSetoff") = 0
                rowIncCYLA("BFAllUs35Cl4Setoff") = 0
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
                rowIncCYLA("STCG30Per_Id") = Val("311")
                rowIncCYLA("IncOfCurYrUnderThatHead") = "0"
                dtlIncCYLA.Rows.Add(rowIncCYLA)

                rowSTCGAppRate = dtlSTCGAppRate.NewRow
                rowSTCGAppRate("STCGAppRate_Id") = Val("312")
                rowSTCGAppRate("ScheduleBFLA_Id") = Val("32")
                dtlSTCGAppRate.Rows.Add(rowSTCGAppRate)

                ' The same recordset is reopened for num6 "C", whose figures go to the STCGAppRate
                ' row, Id 312; num6 "B" is never queried.
                rs7a.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "BFLA_1" & "' and num6 = '" & "C" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rowIncCYLA = dtlIncCYLA.NewRow
                If Not rs7a.EOF Then
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7a!num1.Value & "")
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7a!num2.Value & "")
                rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7a!num3.Value & "")
                rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7a!num4.Value & "")
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7a!num5.Value & "")
                Else
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : rowIncCYLA("BFUnabsorbedDeprSetoff") = 0 : rowIncCYLA("BFAllUs35Cl4Setoff") = 0 : rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                rowIncCYLA("STCGAppRate_Id") = Val("312")
                rowIncCYLA("IncOfCurYrUnderThatHead") = "0"
                dtlIncCYLA.Rows.Add(rowIncCYLA)
                rs7a.Close()

                rowLTCG10percent = dtlLTCG10percent.NewRow
                rowLTCG10percent("LTCG10Per_Id") = Val("313")
                rowLTCG10percent("ScheduleBFLA_Id") = Val("32")
                dtlLTCG10percent.Rows.Add(rowLTCG10percent)
                ' The num6 "D" record feeds the LTCG10Per row, Id 313, and falls back to zeros in
                ' the same way when no record matches.
                rs7a.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "BFLA_1" & "' and num6 = '" & "D" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rowIncCYLA = dtlIncCYLA.NewRow
                If Not rs7a.EOF Then
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7a!num1.Value & "")
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7a!num2.Value & "")
                rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7a!num3.Value & "")
                rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7a!num4.Value & "")
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7a!num5.Value & "")
                Else
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : rowIncCYLA("BFUnabsorbedDeprSetoff") = 0 : rowIncCYLA("BFAllUs35Cl4Setoff") = 0 : rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                rowIncCYLA("LTCG10Per_Id") = Val("313")
                rowIncCYLA("IncOfCurYrUnderThatHead") = "0"
                dtlIncCYLA.Rows.Add(rowIncCYLA)
                rs7a.Close()

                rowLTCG20percent = dtlLTCG20percent.NewRow
                rowLTCG20percent("LTCG20Per_Id") = Val("314")
                rowLTCG20percent("ScheduleBFLA_Id") = Val("32")
                dtlLTCG20percent.Rows.Add(rowLTCG20percent)
                ' The num6 "E" record feeds the LTCG20Per row, Id 314, the last rate-wise row.
                rs7a.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "BFLA_1" & "' and num6 = '" & "E" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                rowIncCYLA = dtlIncCYLA.NewRow
                If Not rs7a.EOF Then
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = Val(rs7a!num1.Value & "")
                rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = Val(rs7a!num2.Value & "")
                rowIncCYLA("BFUnabsorbedDeprSetoff") = Val(rs7a!num3.Value & "")
                rowIncCYLA("BFAllUs35Cl4Setoff") = Val(rs7a!num4.Value & "")
                rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = Val(rs7a!num5.Value & "")
                Else
                rowIncCYLA("IncOfCurYrUndHeadFromCYLA") = 0 : rowIncCYLA("BFlossPrevYrUndSameHeadSetoff") = 0 : rowIncCYLA("BFUnabsorbedDeprSetoff") = 0 : rowIncCYLA("BFAllUs35Cl4Setoff") = 0 : rowIncCYLA("IncOfCurYrAfterSetOffBFLosses") = 0
                End If
                rowIncCYLA("LTCG20Per_Id") = Val("314")
                rowIncCYLA("IncOfCurYrUnderThatHead") = "0"
                dtlIncCYLA.Rows.Add(rowIncCYLA)
                rs7a.Close()
            End If

            ' The totals come straight from the ret_prevloss columns, not from the rows built
            ' above, so efile figures never enter them. For example, Fig_1_2 = 5000 and Fig_2_2 =
            ' 12000 with the other _2 columns at 0 gives TotBFLossSetoff 17000.
            rowets = dtlBFLosssetoff.NewRow
            ' The brought-forward loss total adds the _2 column of seven heads, including both
            ' Fig_sp_2 and Fig_sp35_2.
            rowets("TotBFLossSetoff") = Val(rs7!Fig_1_2.Value) + Val(rs7!Fig_2_2.Value) + Val(rs7!Fig_sp_2.Value) + Val(rs7!Fig_sp35_2.Value) + Val(rs7!Fig_3_2.Value) + Val(rs7!Fig_4_2.Value) + Val(rs7!Fig_5_2.Value)
            ' The unabsorbed depreciation total adds six heads: Fig_sp_3 is included, but
            ' Fig_sp35_3 is not.
            rowets("TotUnabsorbedDeprSetoff") = Val(rs7!Fig_1_3.Value) + Val(rs7!Fig_2_3.Value) + Val(rs7!Fig_3_3.Value) + Val(rs7!Fig_4_3.Value) + Val(rs7!Fig_5_3.Value) + Val(rs7!Fig_sp_3.Value)
            ' TotAllUs35cl4Setoff adds only the five columns Fig_1_4 to Fig_5_4; neither Fig_sp_4
            ' nor Fig_sp35_4 is counted.
            rowets("TotAllUs35cl4Setoff") = Val(rs7!Fig_1_4.Value) + Val(rs7!Fig_2_4.Value) + Val(rs7!Fig_3_4.Value) + Val(rs7!Fig_4_4.Value) + Val(rs7!Fig_5_4.Value)
            rowets("ScheduleBFLA_Id") = Val("32")
            dtlBFLosssetoff.Rows.Add(rowets)
        End If
        ' Closing runs whether or not a record was found, and setting rs7 to Nothing releases the
        ' reference.
        rs7.Close()
        rs7 = Nothing

    End Sub
End Class

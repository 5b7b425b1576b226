' Builds a carry-forward loss schedule inside the caller's DataSet from one database row.
' ScheduleCFL_Details_2012 reads the ret_cfloss row for the current code and adds one parent row
' to ScheduleCFL. For each earlier year whose figures are not all zero, it adds a header row in
' that year's table and a row in CarryFwdLossDetail that points to the header by Id. It then
' writes the total, adjusted, current-year and carried-forward figures into LossSummaryDetail,
' each row tied to its own header row. Glcode, GlYear and con must be set before the call, and the
' first four characters of GlYear decide which business-loss column exists.
Partial Public Class clsMain
    ''' <summary>
    ''' Fills the tables of das in place, so every table and column named below must already exist
    ''' in it. Each call appends a new set of rows that carry the same fixed Ids. When the year is
    ''' below 2014 the schema also changes, and removing a column that an earlier call already
    ''' dropped raises an ArgumentException.
    ''' </summary>
    Public Sub ScheduleCFL_Details_2012(ByRef das As DataSet)
        Dim dtScheduleCFL_Details As New DataTable
        ' From here on, rows added through this variable go into das's own table. The empty table
        ' created on the line above takes no part.
        dtScheduleCFL_Details = das.Tables("CarryFwdLossDetail")
        Dim drScheduleCFL_Details As DataRow
        Dim rsLosscf As ADODB.Recordset

        ''ScheduleCFl
        Dim dtScheduleCFL As DataTable
        Dim drScheduleCFL As DataRow

        ''Calculation of losses of earlier yrs (*to be set off against income of the current year*)
        Dim dtLossCFFromPrev8thYearFromAY As DataTable
        Dim drLossCFFromPrev8thYearFromAY As DataRow

        Dim dtLossCFFromPrev7thYearFromAY As DataTable
        Dim drLossCFFromPrev7thYearFromAY As DataRow

        Dim dtLossCFFromPrev6thYearFromAY As DataTable
        Dim drLossCFFromPrev6thYearFromAY As DataRow

        Dim dtLossCFFromPrev5thYearFromAY As DataTable
        Dim drLossCFFromPrev5thYearFromAY As DataRow

        Dim dtLossCFFromPrev4thYearFromAY As DataTable
        Dim drLossCFFromPrev4thYearFromAY As DataRow

        Dim dtLossCFFromPrev3rdYearFromAY As DataTable
        Dim drLossCFFromPrev3rdYearFromAY As DataRow

        Dim dtLossCFFromPrev2ndYearFromAY As DataTable
        Dim drLossCFFromPrev2ndYearFromAY As DataRow

        Dim dtLossCFFromPrevYrToAY As DataTable
        Dim drLossCFFromPrevYrToAY As DataRow

        Dim dtTotalOfBFLossesEarlierYrs As DataTable
        Dim drTotalOfBFLossesEarlierYrs As DataRow

        Dim dtAdjTotBFLossInBFLA As DataTable
        Dim drAdjTotBFLossInBFLA As DataRow

        Dim dtCurrentAYloss As DataTable
        Dim drCurrentAYloss As DataRow

        Dim dtTotalLossCFSummary As DataTable
        Dim drTotalLossCFSummary As DataRow


        ''Losses
        Dim dtLosses As DataTable
        Dim drLosses As DataRow

        ' Mid takes the first four characters of GlYear. For a value starting "2013", Val gives
        ' 2013, so the specified-business column is dropped and BusLossOthThanSpecLossCF is filled
        ' in each block below. For "2014" the column stays, but this method never assigns it.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then dtScheduleCFL_Details.Columns.Remove("LossFrmSpecifiedBusCF")

        rsLosscf = New ADODB.Recordset
        ' A client-side cursor gives RecordCount the real row count, which the test below depends
        ' on. A server-side forward-only cursor can report -1 instead.
        rsLosscf.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled so the value stays inside the SQL
        ' string literal. Only the first matching row is read, even if several rows share the
        ' code.
        rsLosscf.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no row for the code, nothing is added to any table. The CarryFwdLossDetail column
        ' removal above has already taken effect, and the recordset is still closed at the end.
        If rsLosscf.RecordCount > 0 Then
            rsLosscf.MoveFirst()

            dtScheduleCFL = New DataTable
            dtScheduleCFL = das.Tables("ScheduleCFL")
            drScheduleCFL = dtScheduleCFL.NewRow
            ' These Ids are fixed numbers, not generated ones. Every header row below points back
            ' to this parent through ScheduleCFL_Id = 33, and Ids 34 to 46 each name one header
            ' row, so each header appears at most once per call.
            drScheduleCFL("ScheduleCFL_Id") = Val("33")
            drScheduleCFL("ZALVERIX2_Id") = Val("1")
            dtScheduleCFL.Rows.Add(drScheduleCFL)


            'From AY 2012 - 2013
            If Val(rsLosscf.Fields("fig_3_0").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_0").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_0").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_0").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_0").Value) <> 0 Then
                dtLossCFFromPrev8thYearFromAY = New DataTable
                dtLossCFFromPrev8thYearFromAY = das.Tables("LossCFFromPrev8thYearFromAY")
                drLossCFFromPrev8thYearFromAY = dtLossCFFromPrev8thYearFromAY.NewRow
                drLossCFFromPrev8thYearFromAY("LossCFFromPrev8thYearFromAY_Id") = Val("34")
                drLossCFFromPrev8thYearFromAY("ScheduleCFL_Id") = Val("33")
                ' The header row is added before the detail row that carries its Id 34, so the Id
                ' the detail row refers to is already in das.
                dtLossCFFromPrev8thYearFromAY.Rows.Add(drLossCFFromPrev8thYearFromAY)


                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                ' Appending an empty string passes the field to MdaDate as text rather than as the
                ' raw field value.
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_0").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_0").Value)
                ' Filled only below 2014, in step with the column removal at the start. From 2014
                ' on, this column is left unassigned on every detail row.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_0").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_0").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_0").Value)
                ' Each detail row sets exactly one header-Id column. That column is the only thing
                ' in the row that tells which earlier year it belongs to.
                drScheduleCFL_Details("LossCFFromPrev8thYearFromAY_Id") = Val("34")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)
            End If

            'From AY 2013 - 2014
            If Val(rsLosscf.Fields("fig_3_7").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_7").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_7").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_7").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_7").Value) <> 0 Then
                dtLossCFFromPrev7thYearFromAY = New DataTable
                dtLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                drLossCFFromPrev7thYearFromAY = dtLossCFFromPrev7thYearFromAY.NewRow
                drLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("35")
                drLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev7thYearFromAY.Rows.Add(drLossCFFromPrev7thYearFromAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_7").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_7").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_7").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_7").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_7").Value)
                drScheduleCFL_Details("LossCFFromPrev7thYearFromAY_Id") = Val("35")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            'From AY 2014 - 2015
            If Val(rsLosscf.Fields("fig_3_6").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_6").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_6").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_6").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_6").Value) <> 0 Then
                dtLossCFFromPrev6thYearFromAY = New DataTable
                dtLossCFFromPrev6thYearFromAY = das.Tables("LossCFFromPrev6thYearFromAY")
                drLossCFFromPrev6thYearFromAY = dtLossCFFromPrev6thYearFromAY.NewRow
                drLossCFFromPrev6thYearFromAY("LossCFFromPrev6thYearFromAY_Id") = Val("36")
                drLossCFFromPrev6thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev6thYearFromAY.Rows.Add(drLossCFFromPrev6thYearFromAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_6").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_6").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_6").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_6").Value)
                drScheduleCFL_Details("LossCFFromPrev6thYearFromAY_Id") = Val("36")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            'From AY 2015 - 2016
            If Val(rsLosscf.Fields("fig_3_5").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_5").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_5").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_5").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_5").Value) <> 0 Then
                dtLossCFFromPrev5thYearFromAY = New DataTable
                dtLossCFFromPrev5thYearFromAY = das.Tables("LossCFFromPrev5thYearFromAY")
                drLossCFFromPrev5thYearFromAY = dtLossCFFromPrev5thYearFromAY.NewRow
                drLossCFFromPrev5thYearFromAY("LossCFFromPrev5thYearFromAY_Id") = Val("37")
                drLossCFFromPrev5thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev5thYearFromAY.Rows.Add(drLossCFFromPrev5thYearFromAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_5").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_5").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_5").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_5").Value)
                drScheduleCFL_Details("LossCFFromPrev5thYearFromAY_Id") = Val("37")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            'From AY 2016 - 2017
            If Val(rsLosscf.Fields("fig_3_4").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_4").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_4").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_4").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_4").Value) <> 0 Then
                dtLossCFFromPrev4thYearFromAY = New DataTable
                dtLossCFFromPrev4thYearFromAY = das.Tables("LossCFFromPrev4thYearFromAY")
                drLossCFFromPrev4thYearFromAY = dtLossCFFromPrev4thYearFromAY.NewRow
                drLossCFFromPrev4thYearFromAY("LossCFFromPrev4thYearFromAY_Id") = Val("38")
                drLossCFFromPrev4thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev4thYearFromAY.Rows.Add(drLossCFFromPrev4thYearFromAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_4").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_4").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_4").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_4").Value)
                drScheduleCFL_Details("LossCFFromPrev4thYearFromAY_Id") = Val("38")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            'From AY 2017 - 2018
            If Val(rsLosscf.Fields("fig_3_3").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_3").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_3").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_3").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_3").Value) <> 0 Then
                dtLossCFFromPrev3rdYearFromAY = New DataTable
                dtLossCFFromPrev3rdYearFromAY = das.Tables("LossCFFromPrev3rdYearFromAY")
                drLossCFFromPrev3rdYearFromAY = dtLossCFFromPrev3rdYearFromAY.NewRow
                drLossCFFromPrev3rdYearFromAY("LossCFFromPrev3rdYearFromAY_Id") = Val("39")
                drLossCFFromPrev3rdYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev3rdYearFromAY.Rows.Add(drLossCFFromPrev3rdYearFromAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_3").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_3").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_3").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_3").Value)
                drScheduleCFL_Details("LossCFFromPrev3rdYearFromAY_Id") = Val("39")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            'From AY 2018 - 2019
            If Val(rsLosscf.Fields("fig_3_2").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_2").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_2").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_2").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_2").Value) <> 0 Then
                dtLossCFFromPrev2ndYearFromAY = New DataTable
                dtLossCFFromPrev2ndYearFromAY = das.Tables("LossCFFromPrev2ndYearFromAY")
                drLossCFFromPrev2ndYearFromAY = dtLossCFFromPrev2ndYearFromAY.NewRow
                drLossCFFromPrev2ndYearFromAY("LossCFFromPrev2ndYearFromAY_Id") = Val("40")
                drLossCFFromPrev2ndYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev2ndYearFromAY.Rows.Add(drLossCFFromPrev2ndYearFromAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_2").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_2").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_2").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_2").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_2").Value)
                drScheduleCFL_Details("LossCFFromPrev2ndYearFromAY_Id") = Val("40")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            'From AY 2019 - 2020 (or earlier yr for which the loss was determined in the latest yr in which it can be carried forward)
            If Val(rsLosscf.Fields("fig_3_1").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_1").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_1").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_1").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_1").Value) <> 0 Then
                dtLossCFFromPrevYrToAY = New DataTable
                dtLossCFFromPrevYrToAY = das.Tables("LossCFFromPrevYrToAY")
                drLossCFFromPrevYrToAY = dtLossCFFromPrevYrToAY.NewRow
                drLossCFFromPrevYrToAY("LossCFFromPrevYrToAY_Id") = Val("41")
                drLossCFFromPrevYrToAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrevYrToAY.Rows.Add(drLossCFFromPrevYrToAY)

                drScheduleCFL_Details = dtScheduleCFL_Details.NewRow
                drScheduleCFL_Details("DateOfFiling") = MdaDate(rsLosscf.Fields("fig_2_1").Value & "")
                drScheduleCFL_Details("HPLossCF") = Val(rsLosscf.Fields("fig_3_1").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drScheduleCFL_Details("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_1").Value)
                drScheduleCFL_Details("STCGLossCF") = Val(rsLosscf.Fields("fig_t_1").Value)
                drScheduleCFL_Details("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_1").Value)
                drScheduleCFL_Details("LossCFFromPrevYrToAY_Id") = Val("41")
                dtScheduleCFL_Details.Rows.Add(drScheduleCFL_Details)

            End If

            ''From here for Total of b/f losses of earlier yrs
            dtTotalOfBFLossesEarlierYrs = New DataTable
            ' The total, adjustment and carry-forward sections are written whenever the row
            ' exists, even if all their figures are zero. Only the current-year section below
            ' depends on its figures.
            dtTotalOfBFLossesEarlierYrs = das.Tables("TotalOfBFLossesEarlierYrs")


            dtLosses = New DataTable
            dtLosses = das.Tables("LossSummaryDetail")
            ' The summary table drops the same column under the same year test. Unlike the detail
            ' table, this happens only when a row was found.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then dtLosses.Columns.Remove("LossFrmSpecifiedBusCF")


            drTotalOfBFLossesEarlierYrs = dtTotalOfBFLossesEarlierYrs.NewRow
            drTotalOfBFLossesEarlierYrs("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            drTotalOfBFLossesEarlierYrs("ScheduleCFL_Id") = Val("33")
            dtTotalOfBFLossesEarlierYrs.Rows.Add(drTotalOfBFLossesEarlierYrs)

            ' All four summary sections share LossSummaryDetail. Each row sets just one of
            ' TotalOfBFLossesEarlierYrs_Id, AdjTotBFLossInBFLA_Id, CurrentAYloss_Id or
            ' TotalLossCFSummary_Id, and that column is how the sections are told apart.
            drLosses = dtLosses.NewRow
            ' The _tot fields are copied as stored. The method does not add up the year rows
            ' written above, so any agreement between them comes from the data.
            drLosses("HPLossCF") = Val(rsLosscf.Fields("fig_3_tot").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then drLosses("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_tot").Value)
            drLosses("STCGLossCF") = Val(rsLosscf.Fields("fig_t_tot").Value)
            drLosses("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_tot").Value)
            drLosses("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dtLosses.Rows.Add(drLosses)


            ''Adjust of B/F losses in BFLA
            dtAdjTotBFLossInBFLA = New DataTable
            dtAdjTotBFLossInBFLA = das.Tables("AdjTotBFLossInBFLA")
            ' Header 45 is added before its summary row, following the same order as every other
            ' section.
            drAdjTotBFLossInBFLA = dtAdjTotBFLossInBFLA.NewRow
            drAdjTotBFLossInBFLA("AdjTotBFLossInBFLA_Id") = Val("45")
            drAdjTotBFLossInBFLA("ScheduleCFL_Id") = Val("33")
            dtAdjTotBFLossInBFLA.Rows.Add(drAdjTotBFLossInBFLA)

            drLosses = dtLosses.NewRow
            ' The _SET fields go into the row linked to header 45. Like the totals, they are
            ' copied without any check against the other sections.
            drLosses("HPLossCF") = Val(rsLosscf.Fields("fig_3_SET").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then drLosses("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_set").Value)
            drLosses("STCGLossCF") = Val(rsLosscf.Fields("fig_t_SET").Value)
            drLosses("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_SET").Value)
            drLosses("AdjTotBFLossInBFLA_Id") = Val("45")
            dtLosses.Rows.Add(drLosses)

            ''Current Assessment year loss
            If Val(rsLosscf.Fields("fig_3_8").Value) <> 0 Or Val(rsLosscf.Fields("fig_b_8").Value) <> 0 Or Val(rsLosscf.Fields("fig_t_8").Value) <> 0 Or Val(rsLosscf.Fields("fig_c_8").Value) <> 0 Or Val(rsLosscf.Fields("fig_9_8").Value) <> 0 Then
                dtCurrentAYloss = New DataTable
                dtCurrentAYloss = das.Tables("CurrentAYloss")
                drCurrentAYloss = dtCurrentAYloss.NewRow
                drCurrentAYloss("CurrentAYloss_Id") = Val("42")
                drCurrentAYloss("ScheduleCFL_Id") = Val("33")
                dtCurrentAYloss.Rows.Add(drCurrentAYloss)

                ' This current-year summary row exists only when the test above passes. Code that
                ' reads LossSummaryDetail must therefore allow for a missing CurrentAYloss_Id row.
                drLosses = dtLosses.NewRow
                drLosses("HPLossCF") = Val(rsLosscf.Fields("fig_3_8").Value)
                If Val(Mid(GlYear, 1, 4)) < 2014 Then drLosses("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_8").Value)
                drLosses("STCGLossCF") = Val(rsLosscf.Fields("fig_t_8").Value)
                drLosses("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_8").Value)
                drLosses("CurrentAYloss_Id") = Val("42")
                dtLosses.Rows.Add(drLosses)
            End If

            ''Total Of Loss-CF of Sch CFL
            dtTotalLossCFSummary = New DataTable
            dtTotalLossCFSummary = das.Tables("TotalLossCFSummary")
            drTotalLossCFSummary = dtTotalLossCFSummary.NewRow
            drTotalLossCFSummary("TotalLossCFSummary_Id") = Val("46")
            drTotalLossCFSummary("ScheduleCFL_Id") = Val("33")
            dtTotalLossCFSummary.Rows.Add(drTotalLossCFSummary)

            drLosses = dtLosses.NewRow
            ' The _cf fields fill the carried-forward row under header 46. They are copied as
            ' stored, not computed from the totals, adjustments or current-year figures above.
            drLosses("HPLossCF") = Val(rsLosscf.Fields("fig_3_cf").Value)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then drLosses("BusLossOthThanSpecLossCF") = Val(rsLosscf.Fields("fig_b_cf").Value)
            drLosses("STCGLossCF") = Val(rsLosscf.Fields("fig_t_cf").Value)
            drLosses("LTCGLossCF") = Val(rsLosscf.Fields("fig_c_cf").Value)
            drLosses("TotalLossCFSummary_Id") = Val("46")
            dtLosses.Rows.Add(drLosses)

        End If 'record count
        ' Closing sits outside the If, so the recordset is released whether or not a row was
        ' found. Setting the variable to Nothing afterwards drops the method's reference to it.
        rsLosscf.Close()
        rsLosscf = Nothing
    End Sub
End Class

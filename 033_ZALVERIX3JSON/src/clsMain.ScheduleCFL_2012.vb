' Reads one carry-forward loss record for the current Glcode from ret_cfloss and writes it into
' named tables of the DataSet passed in. First it adds a ScheduleCFL parent row with id 33. It
' then adds one group row and one CarryFwdLossDetail row for each earlier year (ids 34 to 41)
' whose figures are not all zero. Last come the summary group rows 43, 45, 42 and 46, each with a
' matching LossSummaryDetail row. Rows are tied together only by the fixed Id values written into
' link columns. The year in the first four characters of Glyear decides which columns are dropped
' and which get filled.
Partial Public Class clsMain

    ''' <summary>
    ''' The caller's DataSet must already hold every table named below, with the columns used here.
    ''' DataTableCollection returns Nothing for an unknown name, so a missing table fails on first
    ''' use. Columns are removed for early years, and Columns.Remove throws when a column is absent,
    ''' so calling this twice on the same DataSet for such a year raises an exception.
    ''' </summary>
    Sub ScheduleCFL_Details_2012(ByRef das As DataSet)
        Dim dtCFL As New DataTable
        ' The New DataTable above is discarded at once; every change below goes to the DataSet's
        ' own table.
        dtCFL = das.Tables("CarryFwdLossDetail")
        Dim drCFL As DataRow
        ' Val of the first four characters gives the year as a number, for example 2013 from a
        ' Glyear beginning "2013", which is below 2014 and drops both specified-business columns
        ' from the detail table.
        If Val(Mid(Glyear, 1, 4)) < 2014 Then
            dtCFL.Columns.Remove("LossFrmSpecBusCF")
            dtCFL.Columns.Remove("LossFrmSpecifiedBusCF")
        End If

        Dim Rs3 As New ADODB.Recordset
        Rs3.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value stays inside the SQL literal. A
        ' client-side static cursor gives a real RecordCount for the test below instead of -1.
        Rs3.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' Only the first matching record is read. With no match, nothing is added to the DataSet
        ' and the code goes straight to closing the recordset.
        If Rs3.RecordCount > 0 Then
            Rs3.MoveFirst()

            Dim dtScheduleCFL As New DataTable
            dtScheduleCFL = das.Tables("ScheduleCFL")
            Dim dteScheduleCFL As DataRow
            dteScheduleCFL = dtScheduleCFL.NewRow
            ' Val("33") yields the number 33. Each group row below stores this same value in
            ' ScheduleCFL_Id to point back to this parent.
            dteScheduleCFL("ScheduleCFL_Id") = Val("33")
            ' The name of the parent's key column is built at run time from ITRNO plus "_Id", so
            ' it must match a column in ScheduleCFL.
            dteScheduleCFL(ITRNO & "_Id") = Val("1")
            dtScheduleCFL.Rows.Add(dteScheduleCFL)
            ' Suffix _0 fields feed the eighth-year group, id 34. fig_9_0 only decides whether the
            ' rows appear and is never copied. For example, if fig_3_0, fig_b_0, fig_t_0 and
            ' fig_c_0 are 0 and fig_9_0 is 1500, both rows are still added with zero amounts.
            If Val(Rs3!fig_3_0) <> 0 Or Val(Rs3!fig_b_0) <> 0 Or Val(Rs3!fig_t_0) <> 0 Or Val(Rs3!fig_c_0) <> 0 Or Val(Rs3!fig_9_0) <> 0 Then
                '34
                Dim dtLossCFFromPrev8thYearFromAY As New DataTable
                dtLossCFFromPrev8thYearFromAY = das.Tables("LossCFFromPrev8thYearFromAY")
                Dim dteLossCFFromPrev8thYearFromAY As DataRow
                dteLossCFFromPrev8thYearFromAY = dtLossCFFromPrev8thYearFromAY.NewRow
                dteLossCFFromPrev8thYearFromAY("LossCFFromPrev8thYearFromAY_Id") = Val("34")
                dteLossCFFromPrev8thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev8thYearFromAY.Rows.Add(dteLossCFFromPrev8thYearFromAY)
                ' One detail row per year block, linked to its group through the group's own Id
                ' column rather than through ScheduleCFL_Id.
                drCFL = dtCFL.NewRow
                ' Concatenating "" turns a null date field into an empty string before it reaches
                ' MdaDate.
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_0 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_0)
                ' From 2018 on, this column is not assigned, so the row keeps the column's default
                ' value.
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_0)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_0)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_0)
                drCFL("LossCFFromPrev8thYearFromAY_Id") = Val("34")
                ' For 2020 and later, the same three amounts are written twice, into the plain
                ' columns and into the Total...PTI columns.
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_0)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_0)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_0)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffixes 7 down to 1 map to the 7th through the previous year, with group id 42
            ' minus the suffix: 7 gives 35 and 1 gives 41.
            If Val(Rs3!fig_3_7) <> 0 Or Val(Rs3!fig_b_7) <> 0 Or Val(Rs3!fig_t_7) <> 0 Or Val(Rs3!fig_c_7) <> 0 Or Val(Rs3!fig_9_7) <> 0 Then
                '35
                Dim dtLossCFFromPrev7thYearFromAY As New DataTable
                dtLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                Dim dteLossCFFromPrev7thYearFromAY As DataRow
                dteLossCFFromPrev7thYearFromAY = dtLossCFFromPrev7thYearFromAY.NewRow
                dteLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("35")
                dteLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev7thYearFromAY.Rows.Add(dteLossCFFromPrev7thYearFromAY)
                ' drCFL is reused, but NewRow returns a fresh row each time, so earlier added rows
                ' are not overwritten.
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_7 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_7)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_7)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_7)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_7)
                drCFL("LossCFFromPrev7thYearFromAY_Id") = Val("35")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_7)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_7)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_7)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffix _6 gives the sixth-year group, id 36, with the same all-zero skip rule.
            If Val(Rs3!fig_3_6) <> 0 Or Val(Rs3!fig_b_6) <> 0 Or Val(Rs3!fig_t_6) <> 0 Or Val(Rs3!fig_c_6) <> 0 Or Val(Rs3!fig_9_6) <> 0 Then
                '36
                Dim dtLossCFFromPrev6thYearFromAY As New DataTable
                dtLossCFFromPrev6thYearFromAY = das.Tables("LossCFFromPrev6thYearFromAY")
                Dim dteLossCFFromPrev6thYearFromAY As DataRow
                dteLossCFFromPrev6thYearFromAY = dtLossCFFromPrev6thYearFromAY.NewRow
                dteLossCFFromPrev6thYearFromAY("LossCFFromPrev6thYearFromAY_Id") = Val("36")
                dteLossCFFromPrev6thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev6thYearFromAY.Rows.Add(dteLossCFFromPrev6thYearFromAY)
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_6 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_6)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_6)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_6)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_6)
                drCFL("LossCFFromPrev6thYearFromAY_Id") = Val("36")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_6)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_6)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_6)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffix _5 gives the fifth-year group, id 37.
            If Val(Rs3!fig_3_5) <> 0 Or Val(Rs3!fig_b_5) <> 0 Or Val(Rs3!fig_t_5) <> 0 Or Val(Rs3!fig_c_5) <> 0 Or Val(Rs3!fig_9_5) <> 0 Then
                '37
                Dim dtLossCFFromPrev5thYearFromAY As New DataTable
                dtLossCFFromPrev5thYearFromAY = das.Tables("LossCFFromPrev5thYearFromAY")
                Dim dteLossCFFromPrev5thYearFromAY As DataRow
                dteLossCFFromPrev5thYearFromAY = dtLossCFFromPrev5thYearFromAY.NewRow
                dteLossCFFromPrev5thYearFromAY("LossCFFromPrev5thYearFromAY_Id") = Val("37")
                dteLossCFFromPrev5thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev5thYearFromAY.Rows.Add(dteLossCFFromPrev5thYearFromAY)
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_5 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_5)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_5)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_5)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_5)
                drCFL("LossCFFromPrev5thYearFromAY_Id") = Val("37")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_5)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_5)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_5)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffix _4 gives the fourth-year group, id 38.
            If Val(Rs3!fig_3_4) <> 0 Or Val(Rs3!fig_b_4) <> 0 Or Val(Rs3!fig_t_4) <> 0 Or Val(Rs3!fig_c_4) <> 0 Or Val(Rs3!fig_9_4) <> 0 Then
                '38
                Dim dtLossCFFromPrev4thYearFromAY As New DataTable
                dtLossCFFromPrev4thYearFromAY = das.Tables("LossCFFromPrev4thYearFromAY")
                Dim dteLossCFFromPrev4thYearFromAY As DataRow
                dteLossCFFromPrev4thYearFromAY = dtLossCFFromPrev4thYearFromAY.NewRow
                dteLossCFFromPrev4thYearFromAY("LossCFFromPrev4thYearFromAY_Id") = Val("38")
                dteLossCFFromPrev4thYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev4thYearFromAY.Rows.Add(dteLossCFFromPrev4thYearFromAY)
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_4 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_4)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_4)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_4)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_4)
                drCFL("LossCFFromPrev4thYearFromAY_Id") = Val("38")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_4)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_4)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_4)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffix _3 gives the third-year group, id 39.
            If Val(Rs3!fig_3_3) <> 0 Or Val(Rs3!fig_b_3) <> 0 Or Val(Rs3!fig_t_3) <> 0 Or Val(Rs3!fig_c_3) <> 0 Or Val(Rs3!fig_9_3) <> 0 Then
                '39
                Dim dtLossCFFromPrev3rdYearFromAY As New DataTable
                dtLossCFFromPrev3rdYearFromAY = das.Tables("LossCFFromPrev3rdYearFromAY")
                Dim dteLossCFFromPrev3rdYearFromAY As DataRow
                dteLossCFFromPrev3rdYearFromAY = dtLossCFFromPrev3rdYearFromAY.NewRow
                dteLossCFFromPrev3rdYearFromAY("LossCFFromPrev3rdYearFromAY_Id") = Val("39")
                dteLossCFFromPrev3rdYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev3rdYearFromAY.Rows.Add(dteLossCFFromPrev3rdYearFromAY)
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_3 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_3)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_3)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_3)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_3)
                drCFL("LossCFFromPrev3rdYearFromAY_Id") = Val("39")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_3)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_3)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_3)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffix _2 gives the second-year group, id 40.
            If Val(Rs3!fig_3_2) <> 0 Or Val(Rs3!fig_b_2) <> 0 Or Val(Rs3!fig_t_2) <> 0 Or Val(Rs3!fig_c_2) <> 0 Or Val(Rs3!fig_9_2) <> 0 Then
                '40
                Dim dtLossCFFromPrev2ndYearFromAY As New DataTable
                dtLossCFFromPrev2ndYearFromAY = das.Tables("LossCFFromPrev2ndYearFromAY")
                Dim dteLossCFFromPrev2ndYearFromAY As DataRow
                dteLossCFFromPrev2ndYearFromAY = dtLossCFFromPrev2ndYearFromAY.NewRow
                dteLossCFFromPrev2ndYearFromAY("LossCFFromPrev2ndYearFromAY_Id") = Val("40")
                dteLossCFFromPrev2ndYearFromAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrev2ndYearFromAY.Rows.Add(dteLossCFFromPrev2ndYearFromAY)
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_2 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_2)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_2)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_2)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_2)
                drCFL("LossCFFromPrev2ndYearFromAY_Id") = Val("40")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_2)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_2)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_2)
                End If
                dtCFL.Rows.Add(drCFL)
            End If
            ' Suffix _1 gives the previous-year group, id 41, the last of the year blocks.
            If Val(Rs3!fig_3_1) <> 0 Or Val(Rs3!fig_b_1) <> 0 Or Val(Rs3!fig_t_1) <> 0 Or Val(Rs3!fig_c_1) <> 0 Or Val(Rs3!fig_9_1) <> 0 Then
                '41
                Dim dtLossCFFromPrevYrToAY As New DataTable
                dtLossCFFromPrevYrToAY = das.Tables("LossCFFromPrevYrToAY")
                Dim dteLossCFFromPrevYrToAY As DataRow
                dteLossCFFromPrevYrToAY = dtLossCFFromPrevYrToAY.NewRow
                dteLossCFFromPrevYrToAY("LossCFFromPrevYrToAY_Id") = Val("41")
                dteLossCFFromPrevYrToAY("ScheduleCFL_Id") = Val("33")
                dtLossCFFromPrevYrToAY.Rows.Add(dteLossCFFromPrevYrToAY)
                drCFL = dtCFL.NewRow
                drCFL("DateOfFiling") = MdaDate(Rs3!fig_2_1 & "")
                drCFL("HPLossCF") = Val(Rs3!fig_3_1)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then drCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_1)
                drCFL("STCGLossCF") = Val(Rs3!fig_t_1)
                drCFL("LTCGLossCF") = Val(Rs3!fig_c_1)
                drCFL("LossCFFromPrevYrToAY_Id") = Val("41")
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    drCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_1)
                    drCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_1)
                    drCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_1)
                End If
                dtCFL.Rows.Add(drCFL)
            End If

            '43
            Dim dtTotalOfBFLossesEarlierYrs As New DataTable
            ' From here on, the summary groups 43, 45 and 46 are always added once a record
            ' exists; only group 42 is conditional.
            dtTotalOfBFLossesEarlierYrs = das.Tables("TotalOfBFLossesEarlierYrs")
            Dim dteTotalOfBFLossesEarlierYrs As DataRow
            Dim dteCFL As DataRow
            Dim dtLossSummaryDetail As New DataTable
            dtLossSummaryDetail = das.Tables("LossSummaryDetail")
            ' The summary table loses its specified-business columns below 2018, while the detail
            ' table loses them only below 2014. Detail rows for 2014 to 2017 therefore keep those
            ' columns and summary rows do not.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                dtLossSummaryDetail.Columns.Remove("LossFrmSpecBusCF")
                dtLossSummaryDetail.Columns.Remove("LossFrmSpecifiedBusCF")
            End If
            ' Group 43 holds the totals of the brought-forward years, read from the _tot fields.
            dteTotalOfBFLossesEarlierYrs = dtTotalOfBFLossesEarlierYrs.NewRow
            dteTotalOfBFLossesEarlierYrs("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dteTotalOfBFLossesEarlierYrs("ScheduleCFL_Id") = Val("33")
            dtTotalOfBFLossesEarlierYrs.Rows.Add(dteTotalOfBFLossesEarlierYrs)
            dteCFL = dtLossSummaryDetail.NewRow
            If Val(Mid(Glyear, 1, 4)) < 2018 Then dteCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_tot)
            ' Unlike the detail rows, summary rows get either the plain columns (before 2020) or
            ' the Total...PTI columns (2020 on), never both.
            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                dteCFL("HPLossCF") = Val(Rs3!fig_3_tot)
                dteCFL("STCGLossCF") = Val(Rs3!fig_t_tot)
                dteCFL("LTCGLossCF") = Val(Rs3!fig_c_tot)
            Else
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    dteCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_tot)
                    dteCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_tot)
                    dteCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_tot)
                End If
            End If
            ' The LossSummaryDetail row is linked to its group only through this Id column.
            dteCFL("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dtLossSummaryDetail.Rows.Add(dteCFL)
            '45
            Dim dtAdjTotBFLossInBFLA As New DataTable
            ' Group 45 takes the _SET / _set fields into a second LossSummaryDetail row, built the
            ' same way as the totals row.
            dtAdjTotBFLossInBFLA = das.Tables("AdjTotBFLossInBFLA")
            Dim dteAdjTotBFLossInBFLA As DataRow
            dteAdjTotBFLossInBFLA = dtAdjTotBFLossInBFLA.NewRow
            dteAdjTotBFLossInBFLA("AdjTotBFLossInBFLA_Id") = Val("45")
            dteAdjTotBFLossInBFLA("ScheduleCFL_Id") = Val("33")
            dtAdjTotBFLossInBFLA.Rows.Add(dteAdjTotBFLossInBFLA)
            dteCFL = dtLossSummaryDetail.NewRow
            ' The business-loss column exists in the summary table only below 2018, because of the
            ' removal above, so it is written only then.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then dteCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_set)
            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                dteCFL("HPLossCF") = Val(Rs3!fig_3_SET)
                dteCFL("STCGLossCF") = Val(Rs3!fig_t_SET)
                dteCFL("LTCGLossCF") = Val(Rs3!fig_c_SET)
            Else
                If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                    dteCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_SET)
                    dteCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_SET)
                    dteCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_SET)
                End If
            End If
            ' Links this summary row to group 45.
            dteCFL("AdjTotBFLossInBFLA_Id") = Val("45")
            dtLossSummaryDetail.Rows.Add(dteCFL)

            '42
            If Val(Mid(Glyear, 1, 4)) >= 2020 Or Val(Rs3!fig_3_8) <> 0 Or Val(Rs3!fig_b_8) <> 0 Or Val(Rs3!fig_t_8) <> 0 Or Val(Rs3!fig_c_8) <> 0 Or Val(Rs3!fig_9_8) <> 0 Then
                ' Group 42 is always added for 2020 and later. Before 2020 it is added only when
                ' some _8 figure, fig_9_8 included, is nonzero. It is added after 43 and 45, so
                ' LossSummaryDetail rows end up ordered 43, 45, 42, 46 despite the lower id.
                Dim dtCurrentAYloss As New DataTable
                dtCurrentAYloss = das.Tables("CurrentAYloss")
                Dim dteCurrentAYloss As DataRow
                dteCurrentAYloss = dtCurrentAYloss.NewRow
                dteCurrentAYloss("CurrentAYloss_Id") = Val("42")
                dteCurrentAYloss("ScheduleCFL_Id") = Val("33")
                dtCurrentAYloss.Rows.Add(dteCurrentAYloss)
                dteCFL = dtLossSummaryDetail.NewRow
                ' Same year rules as the other summary rows, reading the _8 fields.
                If Val(Mid(Glyear, 1, 4)) < 2018 Then dteCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_8)
                If Val(Mid(Glyear, 1, 4)) < 2020 Then
                    dteCFL("HPLossCF") = Val(Rs3!fig_3_8)
                    dteCFL("STCGLossCF") = Val(Rs3!fig_t_8)
                    dteCFL("LTCGLossCF") = Val(Rs3!fig_c_8)
                Else
                    If Val(Mid(Glyear, 1, 4)) >= 2020 Then
                        dteCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_8)
                        dteCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_8)
                        dteCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_8)
                    End If
                End If
                ' Links this summary row to group 42.
                dteCFL("CurrentAYloss_Id") = Val("42")
                dtLossSummaryDetail.Rows.Add(dteCFL)
            End If
            '46
            Dim dtTotalLossCFSummary As New DataTable
            ' Group 46 closes the schedule with the _cf fields and is added whenever a record was
            ' found.
            dtTotalLossCFSummary = das.Tables("TotalLossCFSummary")
            Dim dteTotalLossCFSummary As DataRow
            dteTotalLossCFSummary = dtTotalLossCFSummary.NewRow
            dteTotalLossCFSummary("TotalLossCFSummary_Id") = Val("46")
            dteTotalLossCFSummary("ScheduleCFL_Id") = Val("33")
            dtTotalLossCFSummary.Rows.Add(dteTotalLossCFSummary)
            dteCFL = dtLossSummaryDetail.NewRow
            ' Same per-year column choice as groups 43 and 45, here fed by the _cf fields.
            If Val(Mid(Glyear, 1, 4)) < 2018 Then dteCFL("BusLossOthThanSpecLossCF") = Val(Rs3!fig_b_cf)
            If Val(Mid(Glyear, 1, 4)) < 2020 Then
                dteCFL("HPLossCF") = Val(Rs3!fig_3_cf)
                dteCFL("STCGLossCF") = Val(Rs3!fig_t_cf)
                dteCFL("LTCGLossCF") = Val(Rs3!fig_c_cf)
            ElseIf Val(Mid(Glyear, 1, 4)) >= 2020 Then
                dteCFL("TotalHPPTILossCF") = Val(Rs3!fig_3_cf)
                dteCFL("TotalSTCGPTILossCF") = Val(Rs3!fig_t_cf)
                dteCFL("TotalLTCGPTILossCF") = Val(Rs3!fig_c_cf)
            End If
            ' Links the final summary row to group 46.
            dteCFL("TotalLossCFSummary_Id") = Val("46")
            dtLossSummaryDetail.Rows.Add(dteCFL)
        End If
        ' The recordset is closed on both the found and not-found paths, since this follows the
        ' RecordCount block.
        Rs3.Close()
        Rs3 = Nothing
    End Sub

End Class

' Builds the ScheduleCFL member of a JSON document from one carried-forward loss row in the
' ret_cfloss table, writing it piece by piece through WriteJSON. The row is picked by Glcode over
' the shared connection con. Its columns follow a fig_<kind>_<suffix> pattern, where the suffix
' selects a year block or a summary line. Up to eight year blocks are written, each only when its
' tested amounts are non-zero, and then four summary blocks are always written. Commas are placed
' by hand, and the method leaves one after its closing brace, so the caller must write another
' member next.
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

#Region "PART B-TI"
    'Brought forward Loss or Depreciation Details
    Private Sub SchCFLJSON2425()
        Dim rs_CFL As New ADODB.Recordset
        ' A client-side cursor is set before Open so that the whole result is fetched and
        ' RecordCount holds the actual row count used in the test below.
        rs_CFL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rsd_CFL As New ADODB.Recordset
        rsd_CFL.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The key and opening brace are written before the query runs, so ScheduleCFL appears in
        ' the output even when no row matches; in that case it is just an empty object.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")

        ' Single quotes in the trimmed Glcode are doubled, so a code such as AB'C still forms a
        ' valid SQL string literal; the value is joined into the query text, not passed as a
        ' parameter.
        rs_CFL.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching row, everything up to the closing brace is skipped. Only the first row
        ' is read; if several rows share the code, the rest are ignored.
        If rs_CFL.RecordCount > 0 Then
            rs_CFL.MoveFirst()

            ' Each year block is emitted only if at least one of kinds 7, 3, b, t, c or 9 is
            ' non-zero for its suffix. Kind 4 and the date column 2 are not tested, so a year
            ' whose only amount sits in fig_4 is left out. Val reads the leading number of each
            ' value and gives 0 for empty text.
            If Val(rs_CFL.Fields("fig_7_0").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_0").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_0").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_0").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_0").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string turns the field value into a string before MdaDate
                ' formats it for DateOfFiling.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_0").Value) & ",")
                ' Because & binds more loosely than -, the subtraction runs before the text join.
                ' Example: fig_b_0 = 1000, fig_4_0 = 200 and fig_7_0 = 300 give 500, the business
                ' loss net of the two kinds that are reported separately.
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_0").Value) - Val(rs_CFL.Fields("fig_4_0").Value) - Val(rs_CFL.Fields("fig_7_0").Value) & ",")
                ' This adjustment amount is always written as a literal 0; no column feeds it.
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                ' Same formula as BrtFwdBusLoss, so both keys carry the same number within any
                ' year block.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_0").Value) - Val(rs_CFL.Fields("fig_4_0").Value) - Val(rs_CFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_0").Value) & ",")
                ' This is the last member of the inner object, so no comma follows it. The four
                ' blocks for suffixes 0, 7, 6 and 5 stop here and write no fig_4 or fig_9 member.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' Every year block ends with a comma. That holds because the summary blocks
                ' written after all year blocks are unconditional, so a year block is never the
                ' last member.
                WriteJSON("},")
            End If
            ' The year blocks run in suffix order 0, 7, 6, 5, 4, 3, 2, 1, and they appear in the
            ' output in that order, not in numeric order.
            If Val(rs_CFL.Fields("fig_7_7").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_7").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_7").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_7").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_7").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_7").Value) - Val(rs_CFL.Fields("fig_4_7").Value) - Val(rs_CFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_7").Value) - Val(rs_CFL.Fields("fig_4_7").Value) - Val(rs_CFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 6 block, with the same shape and the same emptiness test as the two blocks
            ' above.
            If Val(rs_CFL.Fields("fig_7_6").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_6").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_6").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_6").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_6").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_6").Value) - Val(rs_CFL.Fields("fig_4_6").Value) - Val(rs_CFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_6").Value) - Val(rs_CFL.Fields("fig_4_6").Value) - Val(rs_CFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 5 is the last block in the shorter shape, the one without LossFrmSpecBusCF
            ' and OthSrcLossRaceHorseCF.
            If Val(rs_CFL.Fields("fig_7_5").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_5").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_5").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_5").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_5").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_5").Value) - Val(rs_CFL.Fields("fig_4_5").Value) - Val(rs_CFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_5").Value) - Val(rs_CFL.Fields("fig_4_5").Value) - Val(rs_CFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' From suffix 4 on, each year block also writes fig_4 as LossFrmSpecBusCF and fig_9 as
            ' OthSrcLossRaceHorseCF. Across its three members, the business split then adds back
            ' to fig_b: (b − 4 − 7) + 4 + 7.
            If Val(rs_CFL.Fields("fig_7_4").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_4").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_4").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_4").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_4").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_4").Value) - Val(rs_CFL.Fields("fig_4_4").Value) - Val(rs_CFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_4").Value) - Val(rs_CFL.Fields("fig_4_4").Value) - Val(rs_CFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_4").Value) & ",")
                ' Here fig_9 is the last member, so it carries no comma, while the fig_c line
                ' above gains one compared with the shorter blocks.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 3 block, in the same wider shape as suffix 4.
            If Val(rs_CFL.Fields("fig_7_3").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_3").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_3").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_3").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_3").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_3").Value) - Val(rs_CFL.Fields("fig_4_3").Value) - Val(rs_CFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_3").Value) - Val(rs_CFL.Fields("fig_4_3").Value) - Val(rs_CFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 2 block, in the same wider shape; the date and amounts come from the _2
            ' columns.
            If Val(rs_CFL.Fields("fig_7_2").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_2").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_2").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_2").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_2").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_2").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_2").Value) - Val(rs_CFL.Fields("fig_4_2").Value) - Val(rs_CFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_2").Value) - Val(rs_CFL.Fields("fig_4_2").Value) - Val(rs_CFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 1 is the last year block. After it come the four summary blocks, which are
            ' written even when every amount in them is zero.
            If Val(rs_CFL.Fields("fig_7_1").Value) <> 0 Or Val(rs_CFL.Fields("fig_3_1").Value) <> 0 Or Val(rs_CFL.Fields("fig_b_1").Value) <> 0 Or Val(rs_CFL.Fields("fig_t_1").Value) <> 0 Or Val(rs_CFL.Fields("fig_c_1").Value) <> 0 Or Val(rs_CFL.Fields("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2024"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs_CFL.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs_CFL.Fields("fig_b_1").Value) - Val(rs_CFL.Fields("fig_4_1").Value) - Val(rs_CFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_1").Value) - Val(rs_CFL.Fields("fig_4_1").Value) - Val(rs_CFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Summary blocks use LossSummaryDetail and carry no DateOfFiling, BrtFwdBusLoss or
            ' adjustment member. Each writes all seven amounts, and this first one reads the _tot
            ' columns.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_tot").Value) & ",")
            ' The same net-of-kinds formula as the year blocks, here on the _tot columns. Example:
            ' fig_b_tot = 900, fig_4_tot = 100 and fig_7_tot = 50 give 750.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_tot").Value) - Val(rs_CFL.Fields("fig_4_tot").Value) - Val(rs_CFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_tot").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' The adjusted-total block reads the _SET columns with the same seven-member layout.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_SET").Value) - Val(rs_CFL.Fields("fig_4_SET").Value) - Val(rs_CFL.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_SET").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Suffix 8 feeds the current-year loss, which has no year block of its own above.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_8").Value) - Val(rs_CFL.Fields("fig_4_8").Value) - Val(rs_CFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' The final summary reads the _cf columns.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs_CFL.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs_CFL.Fields("fig_b_cf").Value) - Val(rs_CFL.Fields("fig_4_cf").Value) - Val(rs_CFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs_CFL.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs_CFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs_CFL.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs_CFL.Fields("fig_9_cf").Value) & "")
            WriteJSON("}")
            ' Closes the last summary without a comma, since it is the final member of
            ' ScheduleCFL.
            WriteJSON("}")
        End If
        ' The recordset is closed after both branches, because Open ran before the row-count test.
        rs_CFL.Close()

        ' Closes ScheduleCFL with a trailing comma, so the caller has to write another member
        ' after it for the document to parse.
        WriteJSON("},")
        ' Drops the references so that the COM recordset objects can be released.
        rs_CFL = Nothing
        rsd_CFL = Nothing
    End Sub

#End Region

End Class

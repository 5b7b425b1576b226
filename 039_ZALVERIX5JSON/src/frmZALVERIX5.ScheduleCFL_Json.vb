' Builds the ScheduleCFL member of a JSON document from the ret_cfloss row for the current Glcode,
' handing each text fragment to WriteJSON in output order. The row's columns are named
' fig_<item>_<suffix>. Suffixes 0, 7, 6, 5, 4, 3, 2 and 1 feed eight per-year carry-forward
' blocks, and tot, SET, 8 and cf feed four summary blocks. A per-year block is emitted only when
' one of its guarded figures is non-zero, so empty years are left out. The summary blocks are
' written whenever a row is found. All braces and commas are emitted as literal strings, so any
' added or removed member must keep them balanced by hand.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    Private Sub SchCFLJSON()
        ' RstCFL holds the ret_cfloss row. Only its first record's fields are read, and nothing is
        ' written back.
        Dim RstCFL As New ADODB.Recordset
        Dim rsQry As New ADODB.Recordset

        ' A client-side cursor makes RecordCount return the real number of rows rather than -1,
        ' and the RecordCount > 0 test below depends on that.
        RstCFL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsQry.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The key and opening brace are written before the query runs. When no row matches, the
        ' output is still a valid empty object: "ScheduleCFL":{}, with a comma after it.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")

        ' Glcode is trimmed and each single quote is doubled so the value stays inside the quoted
        ' SQL literal. For example, AB'1 is sent as AB''1.
        RstCFL.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching row, nothing is written between the braces. With several matching rows,
        ' only the first is used, because the code never moves past MoveFirst.
        If RstCFL.RecordCount > 0 Then
            RstCFL.MoveFirst()
            '1
            If Val(RstCFL.Fields("fig_7_0").Value) <> 0 Or Val(RstCFL.Fields("fig_3_0").Value) <> 0 Or Val(RstCFL.Fields("fig_b_0").Value) <> 0 Or Val(RstCFL.Fields("fig_t_0").Value) <> 0 Or Val(RstCFL.Fields("fig_c_0").Value) <> 0 Or Val(RstCFL.Fields("fig_9_0").Value) <> 0 Then
                ' Per-year block built from the suffix 0 columns. The guard checks fig_7, fig_3,
                ' fig_b, fig_t, fig_c and fig_9 but not fig_4 or the fig_2 date, so a year holding
                ' only those two is skipped.
                WriteJSON("""LossCFFromPrev6thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Value & "" turns the field into a string before MdaDate formats it. The result
                ' is wrapped in JSON quotes, while every amount below is written as a bare number.
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_0").Value) & ",")
                ' Subtraction binds tighter than &, so fig_b - fig_4 - fig_7 is computed before
                ' being appended. For example, fig_b 100000, fig_4 20000 and fig_7 5000 give
                ' 75000. Val reads only a leading number, so text with no leading digits counts as
                ' 0.
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_0").Value) - Val(RstCFL.Fields("fig_4_0").Value) - Val(RstCFL.Fields("fig_7_0").Value) & ",")
                ' AdjustAccTax115BADAmt is a constant 0 in every per-year block. No column feeds
                ' it.
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                ' Uses the same three-column difference as BrtFwdBusLoss, so both keys always
                ' carry equal values.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_0").Value) - Val(RstCFL.Fields("fig_4_0").Value) - Val(RstCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_0").Value) & ",")
                ' The last member has no trailing comma. The two closing braces that follow end
                ' with a comma because the summary blocks are always written after the per-year
                ' blocks.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '2
            If Val(RstCFL.Fields("fig_7_7").Value) <> 0 Or Val(RstCFL.Fields("fig_3_7").Value) <> 0 Or Val(RstCFL.Fields("fig_b_7").Value) <> 0 Or Val(RstCFL.Fields("fig_t_7").Value) <> 0 Or Val(RstCFL.Fields("fig_c_7").Value) <> 0 Or Val(RstCFL.Fields("fig_9_7").Value) <> 0 Then
                ' Same layout as the suffix 0 block, reading the suffix 7 columns.
                WriteJSON("""LossCFFromPrev5thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_7").Value) - Val(RstCFL.Fields("fig_4_7").Value) - Val(RstCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_7").Value) - Val(RstCFL.Fields("fig_4_7").Value) - Val(RstCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '3
            If Val(RstCFL.Fields("fig_7_6").Value) <> 0 Or Val(RstCFL.Fields("fig_3_6").Value) <> 0 Or Val(RstCFL.Fields("fig_b_6").Value) <> 0 Or Val(RstCFL.Fields("fig_t_6").Value) <> 0 Or Val(RstCFL.Fields("fig_c_6").Value) <> 0 Or Val(RstCFL.Fields("fig_9_6").Value) <> 0 Then
                ' Same layout again, reading the suffix 6 columns.
                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_6").Value) - Val(RstCFL.Fields("fig_4_6").Value) - Val(RstCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_6").Value) - Val(RstCFL.Fields("fig_4_6").Value) - Val(RstCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '4
            If Val(RstCFL.Fields("fig_7_5").Value) <> 0 Or Val(RstCFL.Fields("fig_3_5").Value) <> 0 Or Val(RstCFL.Fields("fig_b_5").Value) <> 0 Or Val(RstCFL.Fields("fig_t_5").Value) <> 0 Or Val(RstCFL.Fields("fig_c_5").Value) <> 0 Or Val(RstCFL.Fields("fig_9_5").Value) <> 0 Then
                ' Reads the suffix 5 columns. Like the three blocks before it, this block writes
                ' neither LossFrmSpecBusCF nor OthSrcLossRaceHorseCF, even though fig_9 is part of
                ' its guard.
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_5").Value) - Val(RstCFL.Fields("fig_4_5").Value) - Val(RstCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_5").Value) - Val(RstCFL.Fields("fig_4_5").Value) - Val(RstCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '5
            If Val(RstCFL.Fields("fig_7_4").Value) <> 0 Or Val(RstCFL.Fields("fig_3_4").Value) <> 0 Or Val(RstCFL.Fields("fig_b_4").Value) <> 0 Or Val(RstCFL.Fields("fig_t_4").Value) <> 0 Or Val(RstCFL.Fields("fig_c_4").Value) <> 0 Or Val(RstCFL.Fields("fig_9_4").Value) <> 0 Then
                ' Reads the suffix 4 columns. From here on each per-year block adds
                ' LossFrmSpecBusCF (fig_4) and OthSrcLossRaceHorseCF (fig_9). So fig_4 is written
                ' on its own and is also subtracted inside the business-loss figure.
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_4").Value) - Val(RstCFL.Fields("fig_4_4").Value) - Val(RstCFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_4").Value) - Val(RstCFL.Fields("fig_4_4").Value) - Val(RstCFL.Fields("fig_7_4").Value) & ",")
                ' Example: with fig_b_4 60000, fig_4_4 15000 and fig_7_4 0, this key gets 15000
                ' and BusLossOthThanSpecLossCF gets 45000.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_4").Value) & ",")
                ' OthSrcLossRaceHorseCF is now the final member, so it drops the comma and
                ' TotalLTCGPTILossCF above keeps one.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '6
            If Val(RstCFL.Fields("fig_7_3").Value) <> 0 Or Val(RstCFL.Fields("fig_3_3").Value) <> 0 Or Val(RstCFL.Fields("fig_b_3").Value) <> 0 Or Val(RstCFL.Fields("fig_t_3").Value) <> 0 Or Val(RstCFL.Fields("fig_c_3").Value) <> 0 Or Val(RstCFL.Fields("fig_9_3").Value) <> 0 Then
                ' Reads the suffix 3 columns. It uses the nine-member layout of the suffix 4
                ' block.
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_3").Value) - Val(RstCFL.Fields("fig_4_3").Value) - Val(RstCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_3").Value) - Val(RstCFL.Fields("fig_4_3").Value) - Val(RstCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '7
            If Val(RstCFL.Fields("fig_7_2").Value) <> 0 Or Val(RstCFL.Fields("fig_3_2").Value) <> 0 Or Val(RstCFL.Fields("fig_3_2").Value) <> 0 Or Val(RstCFL.Fields("fig_b_2").Value) <> 0 Or Val(RstCFL.Fields("fig_t_2").Value) <> 0 Or Val(RstCFL.Fields("fig_c_2").Value) <> 0 Or Val(RstCFL.Fields("fig_9_2").Value) <> 0 Then
                ' Reads the suffix 2 columns, with the same nine members.
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_2").Value) - Val(RstCFL.Fields("fig_4_2").Value) - Val(RstCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_2").Value) - Val(RstCFL.Fields("fig_4_2").Value) - Val(RstCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            '8
            If Val(RstCFL.Fields("fig_7_1").Value) <> 0 Or Val(RstCFL.Fields("fig_3_1").Value) <> 0 Or Val(RstCFL.Fields("fig_b_1").Value) <> 0 Or Val(RstCFL.Fields("fig_t_1").Value) <> 0 Or Val(RstCFL.Fields("fig_c_1").Value) <> 0 Or Val(RstCFL.Fields("fig_9_1").Value) <> 0 Then
                ' Reads the suffix 1 columns. This is the last per-year block, and it still closes
                ' with a comma because the summaries follow.
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RstCFL.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RstCFL.Fields("fig_b_1").Value) - Val(RstCFL.Fields("fig_4_1").Value) - Val(RstCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_1").Value) - Val(RstCFL.Fields("fig_4_1").Value) - Val(RstCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' The four summary blocks are written unconditionally once a row is found, even when
            ' every figure is zero. They use LossSummaryDetail, which has no DateOfFiling,
            ' BrtFwdBusLoss or AdjustAccTax115BADAmt. This first summary reads the tot columns.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")

            WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_tot").Value) & ",")
            ' Same difference as in the per-year blocks. For example, fig_b_tot 50000, fig_4_tot
            ' 10000 and fig_7_tot 0 give 40000.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_tot").Value) - Val(RstCFL.Fields("fig_4_tot").Value) - Val(RstCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_tot").Value) & "")

            ' Closes LossSummaryDetail. The brace after it carries the comma that separates this
            ' summary from the next.
            WriteJSON("}")

            WriteJSON("},")

            ' Second summary, read from the SET columns with the same seven members in the same
            ' order.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")

            WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_SET").Value) & ",")
            ' The SET business figure is derived the same way: for example, 30000 - 5000 - 2000
            ' gives 23000.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_SET").Value) - Val(RstCFL.Fields("fig_4_SET").Value) - Val(RstCFL.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_SET").Value) & "")

            WriteJSON("}")

            WriteJSON("},")

            ' Current-year summary, read from the suffix 8 columns. No per-year block uses that
            ' suffix.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")

            WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_8").Value) & ",")
            ' Same derivation on the suffix 8 columns: fig_b_8 minus fig_4_8 minus fig_7_8.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_8").Value) - Val(RstCFL.Fields("fig_4_8").Value) - Val(RstCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_8").Value) & "")

            WriteJSON("}")

            WriteJSON("},")

            ' Carried-forward summary, read from the cf columns. It is the last member of the
            ' ScheduleCFL object.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")

            WriteJSON("""TotalHPPTILossCF"":" & Val(RstCFL.Fields("fig_3_cf").Value) & ",")
            ' Business loss other than specified uses the cf columns in the same three-column
            ' difference as every other block.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RstCFL.Fields("fig_b_cf").Value) - Val(RstCFL.Fields("fig_4_cf").Value) - Val(RstCFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RstCFL.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RstCFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RstCFL.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RstCFL.Fields("fig_c_cf").Value) & ",")
            ' Last member of the final LossSummaryDetail, so it carries no comma.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RstCFL.Fields("fig_9_cf").Value) & "")

            WriteJSON("}")

            ' This brace closes TotalLossCFSummary with no comma because nothing follows it inside
            ' the schedule. The schedule's own closing brace is written only after the recordset
            ' is closed.
            WriteJSON("}")

        End If
        ' Runs whether or not a row was found, because the recordset was opened before the
        ' RecordCount test.
        RstCFL.Close()
        ' Closes the ScheduleCFL object in both the empty and the populated case. The trailing
        ' comma means another member must follow it in the enclosing JSON object.
        WriteJSON("},")
        RstCFL = Nothing
        rsQry = Nothing
    End Sub

End Class

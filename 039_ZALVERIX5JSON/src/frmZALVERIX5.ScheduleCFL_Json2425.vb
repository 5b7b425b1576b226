' Writes the ScheduleCFL member of a JSON document through WriteJSON, using one row of ret_cfloss
' that it selects with the form's Glcode over the shared connection con. Each earlier-year
' carry-forward block is written only when one of its guard columns is non-zero. When a row
' exists, the five summary blocks that follow are always written, even if every figure is zero.
' Each number is Val of a fig_ column, and every business-loss figure is fig_b minus fig_4 minus
' fig_7 for the same column suffix. The fragments depend on the commas between them, so the caller
' must already have opened an enclosing object and must write another member after this one.
Partial Public Class frmZALVERIX5
    Inherits Form


    ''' <summary>
    ''' Writes an empty object when no row matches and a full object otherwise. Both paths end with
    ''' "},", so the caller's next member must follow. Output goes through WriteJSON in call order,
    ''' so reordering any call changes the JSON structure.
    ''' </summary>
    Private Sub SchCFLJSON2425()
        Dim rs1 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real row count, which the If below
        ' relies on. Server-side forward-only cursors can report -1.
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs2 As New ADODB.Recordset
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The key and opening brace are written before the query runs. If no row matches, the
        ' output is still the valid fragment "ScheduleCFL":{},.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")
        ' Trimming means stray spaces in Glcode do not stop the code column from matching.
        Dim code As String = Trim(Glcode)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_cfloss where code = ?"
        ' The code is bound as a parameter rather than concatenated into the SQL text. Math.Max
        ' keeps the declared size at least 1, so an empty code still gets a usable parameter
        ' length.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(code)), code))
        ' The recordset is only read here, so the static cursor and optimistic lock do not lead to
        ' any writes.
        rs1.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first row is used, and any further rows with the same code are ignored.
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            ' Suffix _0 feeds LossCFFromPrev3rdYearFromAY. The block is written if any of fig_7,
            ' fig_3, fig_b, fig_t, fig_c or fig_9 is non-zero. fig_4 and fig_2 are not checked, so
            ' a row where only those are set writes no block.
            If Val(rs1("fig_7_0").Value) <> 0 Or _
                    Val(rs1("fig_3_0").Value) <> 0 Or _
                    Val(rs1("fig_b_0").Value) <> 0 Or _
                    Val(rs1("fig_t_0").Value) <> 0 Or _
                    Val(rs1("fig_c_0").Value) <> 0 Or _
                    Val(rs1("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string turns the field into a string before MdaDate formats
                ' it, and the result is wrapped in JSON quotes.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_0").Value) & ",")
                ' BrtFwdBusLoss is derived, not read. For example, fig_b_0 = 50000, fig_4_0 =
                ' 10000 and fig_7_0 = 5000 give 50000 - 10000 - 5000 = 35000.
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_0").Value) - Val(rs1("fig_4_0").Value) - Val(rs1("fig_7_0").Value)) & ",")
                ' This amount is always written as the constant 0 and does not come from any
                ' column.
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                ' This uses the same expression as BrtFwdBusLoss, so the two keys always carry the
                ' same value in every year block.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_0").Value) - Val(rs1("fig_4_0").Value) - Val(rs1("fig_7_0").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_0").Value) & ",")
                ' This is the last member of CarryFwdLossDetail, so it has no trailing comma. The
                ' first four year blocks do not write LossFrmSpecBusCF or OthSrcLossRaceHorseCF.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_0").Value) & "")
                WriteJSON("}")
                ' A trailing comma here is always valid because the summary blocks below always
                ' follow inside the same If.
                WriteJSON("},")
            End If
            ' Suffix _7 feeds LossCFFromPrev2ndYearFromAY, with the same guard rule and the same
            ' field layout as the _0 block.
            If Val(rs1("fig_7_7").Value) <> 0 Or _
                    Val(rs1("fig_3_7").Value) <> 0 Or _
                    Val(rs1("fig_b_7").Value) <> 0 Or _
                    Val(rs1("fig_t_7").Value) <> 0 Or _
                    Val(rs1("fig_c_7").Value) <> 0 Or _
                    Val(rs1("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_7").Value) - Val(rs1("fig_4_7").Value) - Val(rs1("fig_7_7").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_7").Value) - Val(rs1("fig_4_7").Value) - Val(rs1("fig_7_7").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix _6 feeds LossCFFromPrevYrToAY. Blocks are written oldest first, and each is
            ' independent, so any subset can appear.
            If Val(rs1("fig_7_6").Value) <> 0 Or _
                    Val(rs1("fig_3_6").Value) <> 0 Or _
                    Val(rs1("fig_b_6").Value) <> 0 Or _
                    Val(rs1("fig_t_6").Value) <> 0 Or _
                    Val(rs1("fig_c_6").Value) <> 0 Or _
                    Val(rs1("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_6").Value) - Val(rs1("fig_4_6").Value) - Val(rs1("fig_7_6").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_6").Value) - Val(rs1("fig_4_6").Value) - Val(rs1("fig_7_6").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix _5 feeds LossCFCurrentAssmntYear. It still uses the shorter field set without
            ' LossFrmSpecBusCF and the race horse figure.
            If Val(rs1("fig_7_5").Value) <> 0 Or _
                    Val(rs1("fig_3_5").Value) <> 0 Or _
                    Val(rs1("fig_b_5").Value) <> 0 Or _
                    Val(rs1("fig_t_5").Value) <> 0 Or _
                    Val(rs1("fig_c_5").Value) <> 0 Or _
                    Val(rs1("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_5").Value) - Val(rs1("fig_4_5").Value) - Val(rs1("fig_7_5").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_5").Value) - Val(rs1("fig_4_5").Value) - Val(rs1("fig_7_5").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' From suffix _4 onward the suffixes count down, 4 to 1, while the key years count up,
            ' 2021 to 2024. These blocks add LossFrmSpecBusCF and OthSrcLossRaceHorseCF.
            If Val(rs1("fig_7_4").Value) <> 0 Or _
                    Val(rs1("fig_3_4").Value) <> 0 Or _
                    Val(rs1("fig_b_4").Value) <> 0 Or _
                    Val(rs1("fig_t_4").Value) <> 0 Or _
                    Val(rs1("fig_c_4").Value) <> 0 Or _
                    Val(rs1("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_4").Value) - Val(rs1("fig_4_4").Value) - Val(rs1("fig_7_4").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_4").Value) - Val(rs1("fig_4_4").Value) - Val(rs1("fig_7_4").Value)) & ",")
                ' LossFrmSpecBusCF is the raw fig_4 value. Together with BusLossOthThanSpecLossCF
                ' and LossFrmSpecifiedBusCF it adds back to fig_b: in the example above, 35000 +
                ' 10000 + 5000 = 50000.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_4").Value) & ",")
                ' This is now the final member, so the closing comma moves here from the LTCG line
                ' above.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(rs1("fig_7_3").Value) <> 0 Or _
                    Val(rs1("fig_3_3").Value) <> 0 Or _
                    Val(rs1("fig_b_3").Value) <> 0 Or _
                    Val(rs1("fig_t_3").Value) <> 0 Or _
                    Val(rs1("fig_c_3").Value) <> 0 Or _
                    Val(rs1("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_3").Value) - Val(rs1("fig_4_3").Value) - Val(rs1("fig_7_3").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_3").Value) - Val(rs1("fig_4_3").Value) - Val(rs1("fig_7_3").Value)) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix _2 feeds LossCFCurrentAssmntYear2023.
            If Val(rs1("fig_7_2").Value) <> 0 Or _
                    Val(rs1("fig_3_2").Value) <> 0 Or _
                    Val(rs1("fig_3_2").Value) <> 0 Or _
                    Val(rs1("fig_b_2").Value) <> 0 Or _
                    Val(rs1("fig_t_2").Value) <> 0 Or _
                    Val(rs1("fig_c_2").Value) <> 0 Or _
                    Val(rs1("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_2").Value) - Val(rs1("fig_4_2").Value) - Val(rs1("fig_7_2").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_2").Value) - Val(rs1("fig_4_2").Value) - Val(rs1("fig_7_2").Value)) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix _1 feeds LossCFCurrentAssmntYear2024, the last optional year block before the
            ' summaries.
            If Val(rs1("fig_7_1").Value) <> 0 Or _
                    Val(rs1("fig_3_1").Value) <> 0 Or _
                    Val(rs1("fig_b_1").Value) <> 0 Or _
                    Val(rs1("fig_t_1").Value) <> 0 Or _
                    Val(rs1("fig_c_1").Value) <> 0 Or _
                    Val(rs1("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2024"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs1("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & (Val(rs1("fig_b_1").Value) - Val(rs1("fig_4_1").Value) - Val(rs1("fig_7_1").Value)) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_1").Value) - Val(rs1("fig_4_1").Value) - Val(rs1("fig_7_1").Value)) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' The summary blocks have no guard, so all five always appear when a row exists. The
            ' _tot columns feed this first summary.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_tot").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_tot").Value) - Val(rs1("fig_4_tot").Value) - Val(rs1("fig_7_tot").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_tot").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' AdjTotBFLossInBFLA reads the _SET columns. It uses the same business-loss
            ' subtraction as every other block.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_SET").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_SET").Value) - Val(rs1("fig_4_SET").Value) - Val(rs1("fig_7_SET").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_SET").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' CurrentAYloss reads the _8 columns.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_8").Value) - Val(rs1("fig_4_8").Value) - Val(rs1("fig_7_8").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' CurrentYearLossCF reads the same _8 columns as CurrentAYloss, so the two blocks
            ' always hold identical values.
            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_8").Value) - Val(rs1("fig_4_8").Value) - Val(rs1("fig_7_8").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' TotalLossCFSummary reads the _cf columns. It is the final member of ScheduleCFL.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs1("fig_3_cf").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & (Val(rs1("fig_b_cf").Value) - Val(rs1("fig_4_cf").Value) - Val(rs1("fig_7_cf").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs1("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs1("fig_7_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs1("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs1("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs1("fig_9_cf").Value) & "")
            WriteJSON("}")
            ' The summary closes without a comma because nothing follows it inside ScheduleCFL.
            WriteJSON("}")
        End If
        ' The recordset is closed outside the If, so it is also closed when no row matched.
        rs1.Close()
        ' This closes the ScheduleCFL object. The trailing comma means the caller must write
        ' another member before closing its own object.
        WriteJSON("},")
        ' The recordset references are released once the JSON for this schedule is complete.
        rs1 = Nothing
        rs2 = Nothing
    End Sub
End Class

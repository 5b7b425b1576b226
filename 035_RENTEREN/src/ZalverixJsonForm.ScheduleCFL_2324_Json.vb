' Builds the "ScheduleCFL" member of a JSON document from one row of the ret_cfloss table, chosen
' by the trimmed Glcode value, and passes each text fragment to WriteJSON in order so the
' fragments join into JSON. The row holds columns named fig_<item>_<suffix>: the suffix picks a
' year or a summary column, and the item picks a loss head. Each suffix becomes one nested object.
' Year objects appear only when one of their tested figures is non-zero, while the four summary
' objects are always written once a row exists. The connection con, Glcode, WriteJSON and MdaDate
' come from elsewhere in the partial class, so con must be open before the call.
Imports Microsoft.Win32
Imports System.Data.OleDb
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Emits either "ScheduleCFL":{...}, with the blocks below, or an empty "ScheduleCFL":{}, when
    ''' no row matches the code, so the enclosing object gets the member in both cases.
    ''' </summary>
    Private Sub SchCFLJSON2324()
        Dim rs As New ADODB.Recordset
        ' A client-side cursor gives RecordCount the true number of rows, which the row check
        ' below relies on; ADO can report -1 for cursors that do not know their count.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim adoCommand As New ADODB.Recordset
        adoCommand.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The key and opening brace are written before the query runs, so they appear even when no
        ' row is found; the closing brace written after the If keeps the braces balanced in both
        ' cases.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")

        ' A parameterised command sends the code as a typed parameter rather than splicing it into
        ' the SQL text.
        Dim cfCommand As New ADODB.Command
        cfCommand.ActiveConnection = con
        cfCommand.CommandText = "select * from ret_cfloss where code = ?"
        ' The code is trimmed before binding, so stored codes must match without leading or
        ' trailing spaces; the parameter is declared as a Unicode string of up to 255 characters.
        cfCommand.Parameters.Append(cfCommand.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' Opens a static client cursor on the command's results; the recordset is closed further
        ' down whether or not a row came back.
        rs.Open(cfCommand, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Zero rows skips every block and leaves an empty object; when several rows match, only
        ' the first is read, because the cursor is never moved past it.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            ' Suffix 0 is the earliest year written. The block appears if any of fig_7, fig_3,
            ' fig_b, fig_t, fig_c or fig_9 is non-zero; fig_4 is not tested, so a year whose only
            ' non-zero figure is fig_4 is left out. Although fig_9 is tested, this block and the
            ' next three write no OthSrcLossRaceHorseCF or LossFrmSpecBusCF value.
            If Val(rs.Fields("fig_7_0").Value) <> 0 Or Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_b_0").Value) <> 0 Or Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or Val(rs.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' fig_2 holds the filing date for the year; concatenating an empty string turns
                ' the field value into a string before MdaDate formats it, and the result is
                ' quoted as a JSON string.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_0").Value) & ",")
                ' Because & binds more loosely than -, the subtraction runs before concatenation.
                ' For example, fig_b = 100000, fig_4 = 20000 and fig_7 = 15000 give 100000 - 20000
                ' - 15000 = 65000, written as "BrtFwdBusLoss":65000.
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                ' This amount is always written as a literal zero; no column feeds it.
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                ' Uses the same formula as BrtFwdBusLoss above, so both keys always carry the same
                ' number for this year.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_0").Value) & ",")
                ' As the last member of the inner object, it is written without a trailing comma.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' The trailing comma holds even when later year blocks are skipped, because the
                ' TotalOfBFLossesEarlierYrs block is always written after the year blocks.
                WriteJSON("},")
            End If
            ' Suffix 7 feeds the LossCFFromPrev3rdYearFromAY block, with the same keys, test and
            ' formulas as the suffix 0 block.
            If Val(rs.Fields("fig_7_7").Value) <> 0 Or Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_b_7").Value) <> 0 Or Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or Val(rs.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 6 feeds LossCFFromPrev2ndYearFromAY and is laid out like the two blocks
            ' above.
            If Val(rs.Fields("fig_7_6").Value) <> 0 Or Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_b_6").Value) <> 0 Or Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or Val(rs.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 5 feeds LossCFFromPrevYrToAY, the last block with the shorter key set.
            If Val(rs.Fields("fig_7_5").Value) <> 0 Or Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_b_5").Value) <> 0 Or Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or Val(rs.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' From suffix 4 onward, the year blocks add LossFrmSpecBusCF, taken straight from
            ' fig_4, and OthSrcLossRaceHorseCF from fig_9. As a result, fig_4 appears both on its
            ' own and as a deduction inside BusLossOthThanSpecLossCF.
            If Val(rs.Fields("fig_7_4").Value) <> 0 Or Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_b_4").Value) <> 0 Or Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or Val(rs.Fields("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                ' With fig_b = 100000, fig_4 = 20000 and fig_7 = 15000, this block writes 65000
                ' for BusLossOthThanSpecLossCF, 20000 here and 15000 for LossFrmSpecifiedBusCF, so
                ' the three add back to fig_b.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_4").Value) & ",")
                ' OthSrcLossRaceHorseCF is the last member here, so the comma moves to the
                ' TotalLTCGPTILossCF line above it.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 3 feeds LossCFCurrentAssmntYear2021, with the same longer key set as the
            ' suffix 4 block.
            If Val(rs.Fields("fig_7_3").Value) <> 0 Or Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_b_3").Value) <> 0 Or Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or Val(rs.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 2 feeds LossCFCurrentAssmntYear2022, tested and written like the suffix 3
            ' block.
            If Val(rs.Fields("fig_7_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_b_2").Value) <> 0 Or Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or Val(rs.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix 1 feeds LossCFCurrentAssmntYear2023, the last year block written.
            If Val(rs.Fields("fig_7_1").Value) <> 0 Or Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_b_1").Value) <> 0 Or Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or Val(rs.Fields("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' The four summary blocks that follow are written whenever a row exists, even if every
            ' figure is zero. Unlike the year blocks, they carry no DateOfFiling, BrtFwdBusLoss or
            ' AdjustAccTax115BACAmt.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_tot").Value) & ",")
            ' The tot columns use the same split as the year blocks: fig_b less fig_4 and fig_7.
            ' Nothing here checks these totals against the sum of the year blocks above; they are
            ' read as stored.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_tot").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' The SET columns feed the AdjTotBFLossInBFLA block, with the same key layout as the
            ' totals block.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_SET").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' Suffix 8 feeds the CurrentAYloss block, again with the summary key layout.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' The cf columns feed TotalLossCFSummary, the final member of ScheduleCFL.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_cf").Value) & "")
            WriteJSON("}")
            ' Closes TotalLossCFSummary without a comma, because nothing else follows inside
            ' ScheduleCFL.
            WriteJSON("}")
        End If
        ' Close runs on both paths, because the recordset was opened before the row check.
        rs.Close()
        ' Closes the ScheduleCFL object. The trailing comma means the caller's next WriteJSON call
        ' must supply another member of the enclosing object.
        WriteJSON("},")
        rs = Nothing
        adoCommand = Nothing
    End Sub
End Class

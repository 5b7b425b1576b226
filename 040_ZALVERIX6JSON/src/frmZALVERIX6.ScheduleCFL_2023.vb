' Writes the "ScheduleCFL" JSON object for the record identified by Glcode by reading one row of
' ret_cfloss and passing text fragments to WriteJSON in document order, so the order of the calls
' alone produces the braces, keys and commas. Columns are named fig_<item>_<column>. Each column
' suffix feeds one block: 0, 7, 6 and 5 feed the earlier-year blocks, 4, 3, 2 and 1 the
' current-year blocks, and tot, SET, 8 and cf the summary blocks. A year block is written only
' when at least one of its gating figures is nonzero. The summary blocks are always written when
' the row exists. When no row matches, only an empty "ScheduleCFL" object is emitted.
Imports System.Data.OleDb
Imports System.Math
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

#Region "JSON SCH CFL"
    ''' <summary>
    ''' Builds the carry-forward loss schedule from the row of ret_cfloss that matches Glcode. It
    ''' reads the shared connection con and leaves the object followed by a comma, so the caller
    ''' must write more keys after it.
    ''' </summary>
    Private Sub SchCFLJSON2023()
        Dim adoreco1 As New ADODB.Recordset
        ' A client-side cursor with a static cursor type makes RecordCount report the real row
        ' count, and the If below depends on that count.
        adoreco1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim Adoreco As New ADODB.Recordset
        Adoreco.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The key and its opening brace are written before the query runs, so the object is opened
        ' even when no row is found; the closing brace after Close matches it in both cases.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")
        ' Each single quote in Glcode is doubled so that it stays inside the SQL string literal
        ' instead of ending it; surrounding spaces are trimmed before matching on code.
        adoreco1.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With zero rows, every block is skipped and the output is "ScheduleCFL":{ followed by },
        ' which is an empty object.
        If adoreco1.RecordCount > 0 Then
            ' Only the first matching row is read, even if several rows share the same code.
            adoreco1.MoveFirst()
            ' Gate for the fourth-earlier-year block. Val returns the leading numeric part of a
            ' field and 0 for non-numeric text, so a block is skipped only when all six figures
            ' read as zero. fig_9_0 affects the gate, but this block does not write it.
            If (Val(adoreco1.Fields("fig_7_0").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_0").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_0").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_0").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_0").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_0").Value) <> 0) Then
                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string turns a Null field into text before MdaDate converts
                ' it to the date form written into the quoted DateOfFiling value.
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_0").Value) & ",")
                ' The & operator has lower precedence than subtraction, so the difference is
                ' computed first and then concatenated. For example, fig_b_0 = 50000, fig_4_0 =
                ' 10000 and fig_7_0 = 5000 give 35000.
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_0").Value) - Val(adoreco1.Fields("fig_4_0").Value) - Val(adoreco1.Fields("fig_7_0").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                ' The same difference is written under a second key, so these two values always
                ' match within a block.
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_0").Value) - Val(adoreco1.Fields("fig_4_0").Value) - Val(adoreco1.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_0").Value) & ",")
                ' The last key in the inner object has no trailing comma, which keeps the object
                ' valid JSON.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' The trailing comma is always correct because TotalOfBFLossesEarlierYrs is
                ' written unconditionally after the year blocks, whichever of them are skipped.
                WriteJSON("},")
            End If

            ' Same layout as the block above, but reads column suffix 7 and is keyed as the third
            ' earlier year.
            If (Val(adoreco1.Fields("fig_7_7").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_7").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_7").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_7").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_7").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_7").Value) <> 0) Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_7").Value) & ",")
                ' fig_4_7 is subtracted here but is not written as a key of its own in the
                ' earlier-year blocks; only the current-year blocks also emit LossFrmSpecBusCF.
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_7").Value) - Val(adoreco1.Fields("fig_4_7").Value) - Val(adoreco1.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_7").Value) - Val(adoreco1.Fields("fig_4_7").Value) - Val(adoreco1.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Block for the second earlier year, driven by column suffix 6.
            If ((Val(adoreco1.Fields("fig_7_6").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_6").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_6").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_6").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_6").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_6").Value) <> 0)) Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_6").Value) - Val(adoreco1.Fields("fig_4_6").Value) - Val(adoreco1.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_6").Value) - Val(adoreco1.Fields("fig_4_6").Value) - Val(adoreco1.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Block for the year just before the assessment year, driven by column suffix 5. This
            ' is the last of the four blocks that write only the shorter key set.
            If ((Val(adoreco1.Fields("fig_7_5").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_5").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_5").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_5").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_5").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_5").Value) <> 0)) Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_5").Value) - Val(adoreco1.Fields("fig_4_5").Value) - Val(adoreco1.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_5").Value) - Val(adoreco1.Fields("fig_4_5").Value) - Val(adoreco1.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' The current-year blocks, starting here with column suffix 4, add LossFrmSpecBusCF
            ' and OthSrcLossRaceHorseCF, so the race-horse figure that the gate already checks is
            ' also written.
            If (Val(adoreco1.Fields("fig_7_4").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_4").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_4").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_4").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_4").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_4").Value) <> 0) Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_4").Value) - Val(adoreco1.Fields("fig_4_4").Value) - Val(adoreco1.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_4").Value) - Val(adoreco1.Fields("fig_4_4").Value) - Val(adoreco1.Fields("fig_7_4").Value) & ",")
                ' LossFrmSpecBusCF carries the fig_4 amount that was subtracted from the business
                ' loss just above. Together with the specified-business figure, it accounts for
                ' the whole fig_b amount.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_4").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_4").Value) & ",")
                ' Unlike the earlier-year blocks, TotalLTCGPTILossCF takes a comma here because
                ' OthSrcLossRaceHorseCF now comes last.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_4").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(adoreco1.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Same layout as the block above, driven by column suffix 3.
            If (Val(adoreco1.Fields("fig_7_3").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_3").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_3").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_3").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_3").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_3").Value) <> 0) Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_3").Value) - Val(adoreco1.Fields("fig_4_3").Value) - Val(adoreco1.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_3").Value) - Val(adoreco1.Fields("fig_4_3").Value) - Val(adoreco1.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(adoreco1.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Same layout, driven by column suffix 2. fig_3_2 appears twice in the condition,
            ' which does not change the result of the Or chain.
            If (Val(adoreco1.Fields("fig_7_2").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_2").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_2").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_2").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_2").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_2").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_2").Value) <> 0) Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_2").Value) - Val(adoreco1.Fields("fig_4_2").Value) - Val(adoreco1.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_2").Value) - Val(adoreco1.Fields("fig_4_2").Value) - Val(adoreco1.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(adoreco1.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Same layout, driven by column suffix 1; this is the last conditional block before
            ' the summaries.
            If (Val(adoreco1.Fields("fig_7_1").Value) <> 0) Or (Val(adoreco1.Fields("fig_3_1").Value) <> 0) Or (Val(adoreco1.Fields("fig_b_1").Value) <> 0) Or (Val(adoreco1.Fields("fig_t_1").Value) <> 0) Or (Val(adoreco1.Fields("fig_c_1").Value) <> 0) Or (Val(adoreco1.Fields("fig_9_1").Value) <> 0) Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(adoreco1.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(adoreco1.Fields("fig_b_1").Value) - Val(adoreco1.Fields("fig_4_1").Value) - Val(adoreco1.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_1").Value) - Val(adoreco1.Fields("fig_4_1").Value) - Val(adoreco1.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(adoreco1.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Summary of the earlier-year losses from the tot columns, written whenever the row
            ' exists. The business figure is split the same way as in the year blocks: fig_b minus
            ' fig_4 minus fig_7.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_tot").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_tot").Value) - Val(adoreco1.Fields("fig_4_tot").Value) - Val(adoreco1.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_tot").Value) & ",")
            ' The race-horse figure is always written as 0 in the summary blocks; no fig_9 summary
            ' column is read.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")


            ' Adjusted totals come from the SET columns with the same split of the business loss.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_SET").Value) - Val(adoreco1.Fields("fig_4_SET").Value) - Val(adoreco1.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_SET").Value) & ",")
            ' The name is lowercase here, but ADO looks up field names without regard to case, so
            ' this reads the same column as the other SET references.
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_set").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' The current assessment-year loss reads column suffix 8.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_8").Value) - Val(adoreco1.Fields("fig_4_8").Value) - Val(adoreco1.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Every value in this block is a constant 0, and it omits the business keys that the
            ' other summary blocks carry.
            WriteJSON("""CurrentYearDistrUnitHolder"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":0,")
            WriteJSON("""TotalSTCGPTILossCF"":0,")
            WriteJSON("""TotalLTCGPTILossCF"":0,")
            WriteJSON("""OthSrcLossRaceHorseCF"":0")
            WriteJSON("}")
            WriteJSON("},")

            ' Reads the same column-8 fields as CurrentAYloss, so both blocks always hold
            ' identical values.
            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_8").Value) - Val(adoreco1.Fields("fig_4_8").Value) - Val(adoreco1.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")


            ' The carried-forward totals come from the cf columns; this is the final key of
            ' ScheduleCFL.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(adoreco1.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(adoreco1.Fields("fig_b_cf").Value) - Val(adoreco1.Fields("fig_4_cf").Value) - Val(adoreco1.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(adoreco1.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(adoreco1.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(adoreco1.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(adoreco1.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            ' No comma follows because TotalLossCFSummary is the last member. Adding a key after
            ' it would require a comma after the previous brace.
            WriteJSON("}")
        End If
        ' The recordset is closed before the outer brace is written, and this point is reached
        ' whether or not a row was found.
        adoreco1.Close()
        ' Closes the "ScheduleCFL" object opened at the start. The trailing comma means the caller
        ' must write another key next, or the enclosing object will be malformed.
        WriteJSON("},")
        ' Both recordset variables are cleared; Adoreco was never opened.
        adoreco1 = Nothing
        Adoreco = Nothing
    End Sub

#End Region

End Class

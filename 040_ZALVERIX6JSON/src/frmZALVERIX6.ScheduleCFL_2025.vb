' Reads the single carry-forward loss row stored in ret_cfloss for the current Glcode and streams
' it, fragment by fragment through WriteJSON, as the "ScheduleCFL" JSON object. Each per-year
' block is written only when at least one of its figures is nonzero, and the summary blocks that
' follow are always written once a row exists. The method depends on form-level state: the open
' connection con, the Glcode value, and the WriteJSON and MdaDate helpers. The output ends with a
' trailing comma, so the caller must invoke it where another member follows inside an enclosing
' object.
Imports ADODB

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds ScheduleCFL from the first matching row only. Field names follow the pattern
    ''' fig_&lt;column&gt;_&lt;suffix&gt;, where the suffix picks the year or summary line and the
    ''' column picks the loss head. Numbers pass through Val, which reads the leading numeric part
    ''' of the value: "12abc" gives 12 and an empty string gives 0.
    ''' </summary>
    Private Sub SchCFLJSON2025()
        Dim rs As New ADODB.Recordset
        Dim rs1 As New ADODB.Recordset
        ' A client-side cursor makes ADO return a real RecordCount; server-side cursors can report
        ' -1, which would fail the > 0 test below even when a row exists.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The key and opening brace are written before the query runs, and the matching "}," is
        ' written after the If block. With no matching row the result is therefore
        ' "ScheduleCFL":{}, and the enclosing document stays balanced.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        ' The code is bound as a parameter rather than concatenated into the SQL text, so quotes
        ' inside Glcode cannot alter the statement.
        cmd.CommandText = "select * from ret_cfloss where code = ?"
        ' The declared length is the trimmed code's length but never less than 1, because ADO
        ' rejects a variable-length parameter declared with size 0. A blank Glcode ("   ") trims
        ' to "" and is sent with size 1.
        cmd.Parameters.Append(cmd.CreateParameter("code", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        ' Opened static with optimistic locking; this method only reads the row and never updates
        ' it.
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first record is used; any further rows with the same code are ignored.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Suffix _0 feeds LossCFFromPrev2ndYearFromAY. The emptiness test looks at fig_7,
            ' fig_3, fig_b, fig_t, fig_c and fig_9, but not fig_4 or the date in fig_2. A year
            ' that holds only a fig_4 amount is therefore skipped entirely.
            If Val(rs.Fields("fig_7_0").Value) <> 0 Or Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_b_0").Value) <> 0 Or Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or Val(rs.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending "" turns a DBNull date into an empty string before MdaDate formats it.
                ' In VB, & treats DBNull as a zero-length string.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_0").Value) & ",")
                ' In VB, & binds more loosely than -, so the difference is computed first and then
                ' turned into text. For example, fig_b 50000, fig_4 10000 and fig_7 5000 give
                ' 35000. The same value is written again two lines below under
                ' BroughtFrwdBusLossSetOffDrYr.
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_0").Value) & ",")
                ' This is the last member of CarryFwdLossDetail, so it carries no comma. The
                ' closing "}," that follows always adds one, which is valid because the summary
                ' blocks are always written after the year blocks.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _7 feeds LossCFFromPrevYrToAY. Blocks are emitted in suffix order 0, 7, 6, 5,
            ' 4, 3, 2, 1, and that order is the key order in the output.
            If Val(rs.Fields("fig_7_7").Value) <> 0 Or Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_b_7").Value) <> 0 Or Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or Val(rs.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _6 feeds LossCFCurrentAssmntYear. The layout is identical to the two previous
            ' blocks, with no separate fig_4 or fig_9 member.
            If Val(rs.Fields("fig_7_6").Value) <> 0 Or Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_b_6").Value) <> 0 Or Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or Val(rs.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _5 feeds LossCFCurrentAssmntYear2021. Here fig_9 still takes part in the
            ' nonzero test but is not written out.
            If Val(rs.Fields("fig_7_5").Value) <> 0 Or Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_b_5").Value) <> 0 Or Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or Val(rs.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' From suffix _4 onward, each year block also writes LossFrmSpecBusCF (fig_4) and
            ' OthSrcLossRaceHorseCF (fig_9). The last member moves from TotalLTCGPTILossCF to the
            ' race-horse figure, which is why the comma placement changes.
            If Val(rs.Fields("fig_7_4").Value) <> 0 Or Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_b_4").Value) <> 0 Or Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or Val(rs.Fields("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                ' Because fig_4 is both written here and subtracted from BroughtFrwrdBusLoss, the
                ' three business members together add back up to fig_b. With 50000, 10000 and
                ' 5000, the members are 35000, 10000 and 5000.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_4").Value) & ",")
                ' This is the final member of the block and has no comma; fig_9 counts toward the
                ' nonzero test above and is printed as-is.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(rs.Fields("fig_7_3").Value) <> 0 Or Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_b_3").Value) <> 0 Or Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or Val(rs.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                ' Suffix _3 block; the fig_4 split works exactly as in the _4 block.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Suffix _2 feeds LossCFCurrentAssmntYear2024. Repeating fig_3_2 in the test changes
            ' nothing, because Or keeps the same truth value.
            If Val(rs.Fields("fig_7_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_b_2").Value) <> 0 Or Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or Val(rs.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2024"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _1 feeds LossCFCurrentAssmntYear2025, the last conditional year block. Its
            ' closing "}," is followed unconditionally by the summary blocks.
            If Val(rs.Fields("fig_7_1").Value) <> 0 Or Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_b_1").Value) <> 0 Or Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or Val(rs.Fields("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2025"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' The summary blocks are written whenever a row exists, even when every figure is
            ' zero. Suffix tot supplies the totals of the earlier years.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_tot").Value) & ",")
            ' The summary uses only the set-off form of the business figure: fig_b_tot minus
            ' fig_4_tot minus fig_7_tot. The year blocks additionally print BroughtFrwrdBusLoss.
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_tot").Value) & ",")
            ' In every LossSummaryDetail the race-horse figure is the constant Val("0"), that is
            ' 0, and is not read from any fig_9 total field.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' Suffix SET supplies the amounts adjusted against the brought-forward losses; the
            ' formulas match the tot block.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_SET").Value) & ",")
            ' This field is written in lower case (fig_7_set) while its neighbours use SET. ADO
            ' looks up field names without regard to case, so both resolve to the same column.
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_set").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' Suffix _8 supplies the current year's loss. The same six fig_*_8 values are written
            ' again under CurrentYearLossCF, so the two blocks always match.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' CurrentYearDistrUnitHolder has no backing fields; every member is a literal 0, and
            ' it has no business-loss members at all.
            WriteJSON("""CurrentYearDistrUnitHolder"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & 0 & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & 0 & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & 0 & "")
            WriteJSON("}")
            WriteJSON("},")
            ' CurrentYearLossCF repeats the _8 figures of CurrentAYloss; changing the source for
            ' one means changing both to keep them consistent.
            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' Suffix cf supplies the totals that are carried forward. This is the last member
            ' inside ScheduleCFL, so its outer brace below closes without a comma.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            ' This closes TotalLossCFSummary with no trailing comma. The brace that closes
            ' ScheduleCFL itself is written after the If block.
            WriteJSON("}")
        End If
        ' The recordset is closed on both paths, matched or not; it was opened in either case.
        rs.Close()
        ' This closes the ScheduleCFL object. The trailing comma assumes the caller writes at
        ' least one more member of the enclosing object afterwards.
        WriteJSON("},")
        ' Releases the references to both recordset objects at the end of the method.
        rs = Nothing
        rs1 = Nothing
    End Sub
End Class

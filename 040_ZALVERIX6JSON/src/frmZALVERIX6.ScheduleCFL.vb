' Builds the "ScheduleCFL" member of a JSON document by reading carried-forward loss figures for
' the current code and passing each text fragment to WriteJSON in order. A parameterised query on
' ret_cfloss selects rows whose code equals the trimmed Glcode, over the form's connection con,
' and only the first row is read. For each year column suffix, a CarryFwdLossDetail block is
' written only if some of its figures are nonzero. The five summary blocks and one all-zero block
' are then always written. Every number is passed through Val before it is concatenated into the
' output, and the method closes the schedule object with a trailing comma.
Imports System.Math

Partial Public Class frmZALVERIX6

    
    ''' <summary>
    ''' Must be called while con is open and Glcode holds the code to look up, at a point in the
    ''' output where a member name is expected. It writes the key, the braces and the trailing comma
    ''' itself, so the caller adds no delimiters around it.
    ''' </summary>
    Private Sub SchCFLJSON()
        Dim RSCFL As New ADODB.Recordset
        Dim RSCFLVerify As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real number of rows fetched, which the
        ' test below relies on. A server-side forward-only cursor would report -1 here.
        RSCFL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RSCFLVerify.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The key and the opening brace are written before the query runs, so an empty object
        ' "ScheduleCFL":{} still appears when no row matches.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")


        Dim CmdCFL As New ADODB.Command
        CmdCFL.ActiveConnection = con
        ' The code value is bound as a parameter rather than concatenated into the SQL text.
        ' Leading and trailing spaces in Glcode therefore never reach the comparison.
        CmdCFL.CommandText = "select * from ret_cfloss where code = ?"
        CmdCFL.Parameters.Append(CmdCFL.CreateParameter("code", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' The recordset is opened through the command so the bound parameter is used. The static
        ' cursor lets MoveFirst and RecordCount work on the fetched rows.
        RSCFL.Open(CmdCFL, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With zero rows the whole body is skipped, and only the closing brace and comma are
        ' written below.
        If RSCFL.RecordCount > 0 Then
            ' Only the first matching row is used; any further rows with the same code are
            ' ignored.
            RSCFL.MoveFirst()
            ' Suffix _0 feeds the sixth-year block. The block is written if any of fig_7, fig_3,
            ' fig_b, fig_t, fig_c or fig_9 is nonzero. A row where only fig_4 or the date fig_2 is
            ' set produces no block for that year.
            If Val(RSCFL.Fields("fig_7_0").Value) <> 0 Or Val(RSCFL.Fields("fig_3_0").Value) <> 0 Or Val(RSCFL.Fields("fig_b_0").Value) <> 0 Or Val(RSCFL.Fields("fig_t_0").Value) <> 0 Or Val(RSCFL.Fields("fig_c_0").Value) <> 0 Or Val(RSCFL.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev6thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string turns the field into a string before MdaDate formats
                ' it. The result is wrapped in quotes, unlike every other member, which is a bare
                ' number.
                WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_0").Value) & ",")
                ' Subtraction binds tighter than &, so the arithmetic is done before
                ' concatenation. For example, fig_b_0=50000, fig_4_0=10000 and fig_7_0=5000 give
                ' 50000-10000-5000 and write "BroughtFrwrdBusLoss":35000.
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_0").Value) - Val(RSCFL.Fields("fig_4_0").Value) - Val(RSCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                ' Carries exactly the same figure as BroughtFrwrdBusLoss above, so the two members
                ' of a year block always agree.
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_0").Value) - Val(RSCFL.Fields("fig_4_0").Value) - Val(RSCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_0").Value) & ",")
                ' This is the last member, so it has no comma. The outer "}," that follows lets
                ' the next year block or summary block come after it.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _7 maps to the fifth-year block. It uses the same six-field test and the same
            ' member layout as the sixth-year block.
            If Val(RSCFL.Fields("fig_7_7").Value) <> 0 Or Val(RSCFL.Fields("fig_3_7").Value) <> 0 Or Val(RSCFL.Fields("fig_b_7").Value) <> 0 Or Val(RSCFL.Fields("fig_t_7").Value) <> 0 Or Val(RSCFL.Fields("fig_c_7").Value) <> 0 Or Val(RSCFL.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev5thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_7").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_7").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_7").Value) - Val(RSCFL.Fields("fig_4_7").Value) - Val(RSCFL.Fields("fig_7_7").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_7").Value) - Val(RSCFL.Fields("fig_4_7").Value) - Val(RSCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_7").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_7").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _6 maps to the fourth-year block, with the same shape as above.
            If Val(RSCFL.Fields("fig_7_6").Value) <> 0 Or Val(RSCFL.Fields("fig_3_6").Value) <> 0 Or Val(RSCFL.Fields("fig_b_6").Value) <> 0 Or Val(RSCFL.Fields("fig_t_6").Value) <> 0 Or Val(RSCFL.Fields("fig_c_6").Value) <> 0 Or Val(RSCFL.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_6").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_6").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_6").Value) - Val(RSCFL.Fields("fig_4_6").Value) - Val(RSCFL.Fields("fig_7_6").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_6").Value) - Val(RSCFL.Fields("fig_4_6").Value) - Val(RSCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_6").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_6").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _5 maps to the third-year block. Like the three earlier blocks, it omits
            ' LossFrmSpecBusCF and OthSrcLossRaceHorseCF, even though fig_9_5 takes part in the
            ' test.
            If Val(RSCFL.Fields("fig_7_5").Value) <> 0 Or Val(RSCFL.Fields("fig_3_5").Value) <> 0 Or Val(RSCFL.Fields("fig_b_5").Value) <> 0 Or Val(RSCFL.Fields("fig_t_5").Value) <> 0 Or Val(RSCFL.Fields("fig_c_5").Value) <> 0 Or Val(RSCFL.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_5").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_5").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_5").Value) - Val(RSCFL.Fields("fig_4_5").Value) - Val(RSCFL.Fields("fig_7_5").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_5").Value) - Val(RSCFL.Fields("fig_4_5").Value) - Val(RSCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_5").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_5").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' From suffix _4 onward, the year blocks also write LossFrmSpecBusCF from fig_4 and
            ' OthSrcLossRaceHorseCF from fig_9. That makes ten members instead of eight.
            If Val(RSCFL.Fields("fig_7_4").Value) <> 0 Or Val(RSCFL.Fields("fig_3_4").Value) <> 0 Or Val(RSCFL.Fields("fig_b_4").Value) <> 0 Or Val(RSCFL.Fields("fig_t_4").Value) <> 0 Or Val(RSCFL.Fields("fig_c_4").Value) <> 0 Or Val(RSCFL.Fields("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_4").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_4").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_4").Value) - Val(RSCFL.Fields("fig_4_4").Value) - Val(RSCFL.Fields("fig_7_4").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_4").Value) - Val(RSCFL.Fields("fig_4_4").Value) - Val(RSCFL.Fields("fig_7_4").Value) & ",")
                ' fig_4_4 is reported on its own here, while it is also subtracted inside
                ' BroughtFrwdBusLossSetOffDrYr above. Changing either place changes how the two
                ' members relate.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_4").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_4").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_4").Value) & ",")
                ' OthSrcLossRaceHorseCF is now the last member and carries no comma, so
                ' TotalLTCGPTILossCF above ends with one instead.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RSCFL.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _3 maps to the previous-year block, using the ten-member layout.
            If Val(RSCFL.Fields("fig_7_3").Value) <> 0 Or Val(RSCFL.Fields("fig_3_3").Value) <> 0 Or Val(RSCFL.Fields("fig_b_3").Value) <> 0 Or Val(RSCFL.Fields("fig_t_3").Value) <> 0 Or Val(RSCFL.Fields("fig_c_3").Value) <> 0 Or Val(RSCFL.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_3").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_3").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_3").Value) - Val(RSCFL.Fields("fig_4_3").Value) - Val(RSCFL.Fields("fig_7_3").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_3").Value) - Val(RSCFL.Fields("fig_4_3").Value) - Val(RSCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_3").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_3").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RSCFL.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _2 maps to the current assessment-year block. The test lists fig_3_2 twice,
            ' which does not change the result of the Or chain.
            If Val(RSCFL.Fields("fig_7_2").Value) <> 0 Or Val(RSCFL.Fields("fig_3_2").Value) <> 0 Or Val(RSCFL.Fields("fig_3_2").Value) <> 0 Or Val(RSCFL.Fields("fig_b_2").Value) <> 0 Or Val(RSCFL.Fields("fig_t_2").Value) <> 0 Or Val(RSCFL.Fields("fig_c_2").Value) <> 0 Or Val(RSCFL.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_2").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_2").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_2").Value) - Val(RSCFL.Fields("fig_4_2").Value) - Val(RSCFL.Fields("fig_7_2").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_2").Value) - Val(RSCFL.Fields("fig_4_2").Value) - Val(RSCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_2").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_2").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RSCFL.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix _1 maps to the last year block, written under the key
            ' LossCFCurrentAssmntYear2021 with the same ten members.
            If Val(RSCFL.Fields("fig_7_1").Value) <> 0 Or Val(RSCFL.Fields("fig_3_1").Value) <> 0 Or Val(RSCFL.Fields("fig_b_1").Value) <> 0 Or Val(RSCFL.Fields("fig_t_1").Value) <> 0 Or Val(RSCFL.Fields("fig_c_1").Value) <> 0 Or Val(RSCFL.Fields("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                    WriteJSON("""DateOfFiling"":""" & MdaDate(RSCFL.Fields("fig_2_1").Value & "") & """,")
                    WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_1").Value) & ",")
                    WriteJSON("""BroughtFrwrdBusLoss"":" & Val(RSCFL.Fields("fig_b_1").Value) - Val(RSCFL.Fields("fig_4_1").Value) - Val(RSCFL.Fields("fig_7_1").Value) & ",")
                    WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0,")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_1").Value) - Val(RSCFL.Fields("fig_4_1").Value) - Val(RSCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_1").Value) & ",")
                    WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                    WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_1").Value) & ",")
                    WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RSCFL.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If


            ' Unlike the year blocks, the summary blocks below are written whenever a row exists,
            ' even when every figure is zero. This block reads the _tot columns.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_tot").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_tot").Value) - Val(RSCFL.Fields("fig_4_tot").Value) - Val(RSCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_tot").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_tot").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_tot").Value) & ",")
            ' Val("0") always yields 0, so OthSrcLossRaceHorseCF is fixed at zero in every summary
            ' block rather than read from a column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Reads the _SET columns. The specified-business member names its column in lower case
            ' as fig_7_set, while its neighbours use _SET.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_SET").Value) - Val(RSCFL.Fields("fig_4_SET").Value) - Val(RSCFL.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_set").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_SET").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Reads the _8 columns with the same member layout and arithmetic as the other summary
            ' blocks.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_8").Value) - Val(RSCFL.Fields("fig_4_8").Value) - Val(RSCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_8").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_8").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")


            ' Every member here is the constant 0 and no column is read. This block also has no
            ' business-loss members.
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

            ' Reads the same _8 columns as CurrentAYloss, so these two blocks always carry
            ' identical numbers. Editing one without the other makes them diverge.
            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_8").Value) - Val(RSCFL.Fields("fig_4_8").Value) - Val(RSCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_8").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_8").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Reads the _cf columns. It is the final member inside ScheduleCFL, so its closing
            ' brace is written without a comma.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RSCFL.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(RSCFL.Fields("fig_b_cf").Value) - Val(RSCFL.Fields("fig_4_cf").Value) - Val(RSCFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RSCFL.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RSCFL.Fields("fig_7_cf").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0,")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RSCFL.Fields("fig_t_cf").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RSCFL.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("}")
        End If
            ' Close runs whether or not a row was found, because the recordset was opened in both
            ' cases.
            RSCFL.Close()
            ' Closes the ScheduleCFL object and adds a comma, so the caller must write another
            ' member after it.
            WriteJSON("},")
            ' Releasing both recordset references lets the ADO objects be freed once this method
            ' returns.
            RSCFL = Nothing
            RSCFLVerify = Nothing

    End Sub

End Class

' Writes the ScheduleCFL member of a JSON document by reading one row of ret_cfloss for the
' current Glcode over the shared connection con. The text is built as a series of fragments passed
' to WriteJSON, so the output is valid only if WriteJSON keeps them in call order. The caller must
' already have opened the enclosing object, because the member ends with "}," and another key is
' expected to follow. Up to eight per-year loss blocks are written only when their tested figures
' are non-zero. Four summary blocks follow and are always written whenever a row exists. Columns
' are named fig_<item>_<period>: the period suffix picks the year or summary, and the item picks
' the loss head.
Imports ADODB
Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only one recordset is opened and read here. RsSchCGAsses is created and released but never
    ''' queried.
    ''' </summary>
    Private Sub SchCFLJSON2526()
        Dim RsTaxDetail As Recordset = New Recordset
        ' A client-side cursor makes RecordCount return the real row count, which the If below
        ' depends on. A server-side cursor can report -1 instead.
        RsTaxDetail.CursorLocation = CursorLocationEnum.adUseClient
        Dim RsSchCGAsses As Recordset = New Recordset
        RsSchCGAsses.CursorLocation = CursorLocationEnum.adUseClient

        ' The key and the opening brace are written before the query runs. An empty object is
        ' therefore produced even when no row matches.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")
        ' Single quotes in Glcode are doubled so the value stays inside the SQL string literal.
        ' For example, A'B becomes 'A''B'.
        RsTaxDetail.Open("select * from ret_cfloss where code = '" & Replace(Trim$(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no matching row, nothing is written between the braces, and the output is
        ' "ScheduleCFL":{ }, followed by the closing text below.
        If RsTaxDetail.RecordCount > 0 Then
            ' Only the first matching row is used. Any further rows for the same code are ignored.
            RsTaxDetail.MoveFirst()

            ' The first period block (suffix 0) is written when any of the six tested figures is
            ' non-zero. A non-zero fig_9_0 alone is enough to emit it, although this block writes
            ' no fig_9 value.
            If Val(RsTaxDetail.Fields("fig_7_0").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_0").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_0").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_0").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_0").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Concatenating "" turns the field value into a string before MdaDate formats it,
                ' and the result is wrapped in JSON quotes.
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_0").Value) & ",")
                ' Subtraction binds tighter than &, so the arithmetic finishes before the text is
                ' joined. For example, fig_b_0 = 50000, fig_4_0 = 10000 and fig_7_0 = 5000 give
                ' "BrtFwdBusLoss":35000,.
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_0").Value) - Val(RsTaxDetail.Fields("fig_4_0").Value) - Val(RsTaxDetail.Fields("fig_7_0").Value) & ",")
                ' The amount is always emitted as the literal 0, whatever the row holds.
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                ' The same fig_b minus fig_4 minus fig_7 formula as BrtFwdBusLoss is used, so the
                ' two keys always carry equal values within a year block.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_0").Value) - Val(RsTaxDetail.Fields("fig_4_0").Value) - Val(RsTaxDetail.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_0").Value) & ",")
                ' As the last key in the inner object, this one has no trailing comma.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' Every year block ends with "}," because the summary blocks after it are
                ' unconditional. The comma therefore always has a following sibling, whichever
                ' year blocks are skipped.
                WriteJSON("},")
            End If

            ' Suffix 7 fills LossCFFromPrevYrToAY. It uses the same six-figure test and the same
            ' key layout as the suffix 0 block.
            If Val(RsTaxDetail.Fields("fig_7_7").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_7").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_7").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_7").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_7").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_7").Value) - Val(RsTaxDetail.Fields("fig_4_7").Value) - Val(RsTaxDetail.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_7").Value) - Val(RsTaxDetail.Fields("fig_4_7").Value) - Val(RsTaxDetail.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix 6 fills LossCFCurrentAssmntYear, and suffix 5 below fills the 2021 key.
            ' Neither block writes LossFrmSpecBusCF or OthSrcLossRaceHorseCF.
            If Val(RsTaxDetail.Fields("fig_7_6").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_6").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_6").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_6").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_6").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_6").Value) - Val(RsTaxDetail.Fields("fig_4_6").Value) - Val(RsTaxDetail.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_6").Value) - Val(RsTaxDetail.Fields("fig_4_6").Value) - Val(RsTaxDetail.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(RsTaxDetail.Fields("fig_7_5").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_5").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_5").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_5").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_5").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_5").Value) - Val(RsTaxDetail.Fields("fig_4_5").Value) - Val(RsTaxDetail.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_5").Value) - Val(RsTaxDetail.Fields("fig_4_5").Value) - Val(RsTaxDetail.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' From suffix 4 (the 2022 key) through suffix 1 (the 2025 key), each block adds
            ' LossFrmSpecBusCF and OthSrcLossRaceHorseCF. That makes nine keys per block instead
            ' of seven.
            If Val(RsTaxDetail.Fields("fig_7_4").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_4").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_4").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_4").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_4").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_4").Value) - Val(RsTaxDetail.Fields("fig_4_4").Value) - Val(RsTaxDetail.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_4").Value) - Val(RsTaxDetail.Fields("fig_4_4").Value) - Val(RsTaxDetail.Fields("fig_7_4").Value) & ",")
                ' fig_4 is written on its own here and is also subtracted inside the two
                ' business-loss keys above. The three business parts together equal fig_b: 35000 +
                ' 10000 + 5000 = 50000.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_4").Value) & ",")
                ' Because the race horse figure is last in these blocks, the TotalLTCGPTILossCF
                ' line before it carries a comma, unlike in the earlier blocks.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix 3 maps to the 2023 key. The layout is identical to the suffix 4 block apart
            ' from the column suffix.
            If Val(RsTaxDetail.Fields("fig_7_3").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_3").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_3").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_3").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_3").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_3").Value) - Val(RsTaxDetail.Fields("fig_4_3").Value) - Val(RsTaxDetail.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_3").Value) - Val(RsTaxDetail.Fields("fig_4_3").Value) - Val(RsTaxDetail.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix 2 maps to the 2024 key. Its test names fig_3_2 twice, which does not change
            ' the result of the Or chain.
            If Val(RsTaxDetail.Fields("fig_7_2").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_2").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_2").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_2").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_2").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_2").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2024"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_2").Value) - Val(RsTaxDetail.Fields("fig_4_2").Value) - Val(RsTaxDetail.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_2").Value) - Val(RsTaxDetail.Fields("fig_4_2").Value) - Val(RsTaxDetail.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Suffix 1 maps to the 2025 key, the last optional block before the summaries.
            If Val(RsTaxDetail.Fields("fig_7_1").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_3_1").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_b_1").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_t_1").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_c_1").Value) <> 0 Or Val(RsTaxDetail.Fields("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2025"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(RsTaxDetail.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(RsTaxDetail.Fields("fig_b_1").Value) - Val(RsTaxDetail.Fields("fig_4_1").Value) - Val(RsTaxDetail.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":" & 0 & ",")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_1").Value) - Val(RsTaxDetail.Fields("fig_4_1").Value) - Val(RsTaxDetail.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If


            ' The summary blocks use LossSummaryDetail and have no DateOfFiling or
            ' AdjustAccTax115BACAmt. Each one writes the same seven loss heads taken from a single
            ' column suffix.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_tot").Value) & ",")
            ' As in the year blocks, the business loss outside specified heads is fig_b minus
            ' fig_4 minus fig_7. Here it is read from the tot columns.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_tot").Value) - Val(RsTaxDetail.Fields("fig_4_tot").Value) - Val(RsTaxDetail.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_tot").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' AdjTotBFLossInBFLA takes every figure from the SET columns.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_SET").Value) - Val(RsTaxDetail.Fields("fig_4_SET").Value) - Val(RsTaxDetail.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_SET").Value) & ",")
            ' ADO looks up fields by name without regard to case, so fig_7_set resolves to the
            ' same column as the upper-case SET names around it.
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_SET").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' CurrentAYloss reads suffix 8, which is outside the 0 to 7 range used by the year
            ' blocks.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_8").Value) - Val(RsTaxDetail.Fields("fig_4_8").Value) - Val(RsTaxDetail.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' TotalLossCFSummary reads the cf columns and is the last member inside ScheduleCFL.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(RsTaxDetail.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(RsTaxDetail.Fields("fig_b_cf").Value) - Val(RsTaxDetail.Fields("fig_4_cf").Value) - Val(RsTaxDetail.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(RsTaxDetail.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(RsTaxDetail.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(RsTaxDetail.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(RsTaxDetail.Fields("fig_9_cf").Value) & "")
            WriteJSON("}")
            ' Without a trailing comma, this brace closes TotalLossCFSummary as the final member
            ' of the object opened at the start of the method.
            WriteJSON("}")

        End If
        ' The recordset is closed whether or not a row was found, since Open always runs before
        ' the If.
        RsTaxDetail.Close()
        ' This brace closes ScheduleCFL. Its comma is left for the caller's next key.
        WriteJSON("},")

        ' Setting both references to Nothing releases the recordset objects once the output is
        ' complete.
        RsTaxDetail = Nothing
        RsSchCGAsses = Nothing
    End Sub
End Class

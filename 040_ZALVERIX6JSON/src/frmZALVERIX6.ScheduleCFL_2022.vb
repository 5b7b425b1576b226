' Builds the "ScheduleCFL" member of the JSON output from the single ret_cfloss row keyed by the
' current Glcode. The row holds loss figures in columns named fig_<kind>_<slot>. Each year slot is
' written as its own CarryFwdLossDetail block, in a fixed order, but only when that slot has a
' nonzero figure. The summary slots tot, SET, 8 and cf then become LossSummaryDetail blocks. All
' text goes out through WriteJSON as consecutive fragments, so the order of calls is what makes
' the braces and commas line up.
Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the first matching row and writes its figures as JSON. The object it writes ends with
    ''' "},", so the pair must be followed by another member in whatever object the caller has open.
    ''' With no matching row, the result is just the key and an empty object.
    ''' </summary>
    Private Sub SchCFLJSON2022()
        Dim Rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount an actual row count, so the test below can rely
        ' on it instead of walking the rows.
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rst As New ADODB.Recordset
        rst.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Writes the key for the whole section. The value object opened next stays open until the
        ' final "}," after the If block.
        WriteJSON("""ScheduleCFL"":")

        WriteJSON("{")

        ' Single quotes in Glcode are doubled so the code stays one SQL string literal.
        ' Surrounding spaces are trimmed before matching.
        Rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic) '1
        ' Only the first row is used. When nothing matches, the year and summary blocks are all
        ' skipped and the braces written before and after enclose nothing.
        If Rs.RecordCount > 0 Then
            Rs.MoveFirst()
            ' A year block is left out only when all six checked figures (7, 3, b, t, c, 9) are
            ' zero. The 4 and 2 columns play no part in the test, so a slot whose only nonzero
            ' figure is fig_4 produces no block.
            If Val(Rs.Fields("fig_7_0").Value) = 0 And _
                Val(Rs.Fields("fig_3_0").Value) = 0 And _
                Val(Rs.Fields("fig_b_0").Value) = 0 And _
                Val(Rs.Fields("fig_t_0").Value) = 0 And _
                Val(Rs.Fields("fig_c_0").Value) = 0 And _
                Val(Rs.Fields("fig_9_0").Value) = 0 Then
            Else
                WriteJSON("""LossCFFromPrev5thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending "" turns a null database value into an empty string before MdaDate
                ' sees it. The result is written as a quoted JSON string.
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_0").Value) & ",")
                ' The business loss is fig_b less fig_4 less fig_7. For example, b = 10000, 4 =
                ' 2500 and 7 = 1500 give 6000. The same expression is written again as
                ' BroughtFrwdBusLossSetOffDrYr two lines down, so the two keys always carry equal
                ' values.
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_0").Value) - Val(Rs.Fields("fig_4_0").Value) - Val(Rs.Fields("fig_7_0").Value)) & ",")
                ' Written as a literal zero in every block, whatever the row holds.
                ' LossFrmLifeInsBusUs115B below is handled the same way.
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_0").Value) - Val(Rs.Fields("fig_4_0").Value) - Val(Rs.Fields("fig_7_0").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_0").Value) & ",")
                ' The last member of the inner object carries no trailing comma. For the four
                ' oldest slots that member is the LTCG figure, because OthSrcLossRaceHorseCF is
                ' not written for them even though fig_9 takes part in the skip test.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' Every year block ends in "},". This is safe because TotalOfBFLossesEarlierYrs is
                ' always written after the year blocks whenever a row exists.
                WriteJSON("},")
            End If
            If Val(Rs.Fields("fig_7_7").Value) = 0 And _
                Val(Rs.Fields("fig_3_7").Value) = 0 And _
                Val(Rs.Fields("fig_b_7").Value) = 0 And _
                Val(Rs.Fields("fig_t_7").Value) = 0 And _
                Val(Rs.Fields("fig_c_7").Value) = 0 And _
                Val(Rs.Fields("fig_9_7").Value) = 0 Then
            Else
                ' Slot 7 maps to the fourth previous year. The slots are read in the order 0, 7,
                ' 6, 5, 4, 3, 2, 1, so this list, not the suffix number, sets the key order in the
                ' output.
                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_7").Value) - Val(Rs.Fields("fig_4_7").Value) - Val(Rs.Fields("fig_7_7").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_7").Value) - Val(Rs.Fields("fig_4_7").Value) - Val(Rs.Fields("fig_7_7").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(Rs.Fields("fig_7_6").Value) = 0 And _
               Val(Rs.Fields("fig_3_6").Value) = 0 And _
               Val(Rs.Fields("fig_b_6").Value) = 0 And _
               Val(Rs.Fields("fig_t_6").Value) = 0 And _
               Val(Rs.Fields("fig_c_6").Value) = 0 And _
               Val(Rs.Fields("fig_9_6").Value) = 0 Then
            Else
                ' Slot 6 is written with exactly the same layout and skip test as slots 0 and 7.
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_6").Value) - Val(Rs.Fields("fig_4_6").Value) - Val(Rs.Fields("fig_7_6").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_6").Value) - Val(Rs.Fields("fig_4_6").Value) - Val(Rs.Fields("fig_7_6").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(Rs.Fields("fig_7_5").Value) = 0 And _
               Val(Rs.Fields("fig_3_5").Value) = 0 And _
               Val(Rs.Fields("fig_b_5").Value) = 0 And _
               Val(Rs.Fields("fig_t_5").Value) = 0 And _
               Val(Rs.Fields("fig_c_5").Value) = 0 And _
               Val(Rs.Fields("fig_9_5").Value) = 0 Then
            Else
                ' Slot 5 is the last slot that uses the shorter nine-member layout.
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_5").Value) - Val(Rs.Fields("fig_4_5").Value) - Val(Rs.Fields("fig_7_5").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_5").Value) - Val(Rs.Fields("fig_4_5").Value) - Val(Rs.Fields("fig_7_5").Value)) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(Rs.Fields("fig_7_4").Value) = 0 And _
               Val(Rs.Fields("fig_3_4").Value) = 0 And _
               Val(Rs.Fields("fig_b_4").Value) = 0 And _
               Val(Rs.Fields("fig_t_4").Value) = 0 And _
               Val(Rs.Fields("fig_c_4").Value) = 0 And _
               Val(Rs.Fields("fig_9_4").Value) = 0 Then
            Else
                ' From slot 4 on, each block gains two members: LossFrmSpecBusCF, taken straight
                ' from fig_4, and OthSrcLossRaceHorseCF, taken from fig_9. That makes
                ' OthSrcLossRaceHorseCF the comma-free last member.
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_4").Value) - Val(Rs.Fields("fig_4_4").Value) - Val(Rs.Fields("fig_7_4").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_4").Value) - Val(Rs.Fields("fig_4_4").Value) - Val(Rs.Fields("fig_7_4").Value)) & ",")
                ' fig_4 is written on its own here as well as being subtracted in the
                ' business-loss figure above. The output therefore shows both the net amount and
                ' this component.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_4").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(Rs.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(Rs.Fields("fig_7_3").Value) = 0 And _
                Val(Rs.Fields("fig_3_3").Value) = 0 And _
                Val(Rs.Fields("fig_b_3").Value) = 0 And _
                Val(Rs.Fields("fig_t_3").Value) = 0 And _
                Val(Rs.Fields("fig_c_3").Value) = 0 And _
                Val(Rs.Fields("fig_9_3").Value) = 0 Then
            Else
                ' Slot 3 is written under LossCFCurrentAssmntYear with the extended eleven-member
                ' layout.
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")

                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_3").Value) - Val(Rs.Fields("fig_4_3").Value) - Val(Rs.Fields("fig_7_3").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_3").Value) - Val(Rs.Fields("fig_4_3").Value) - Val(Rs.Fields("fig_7_3").Value)) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(Rs.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' fig_3_2 is listed twice in this test. The repeat makes no difference to the outcome,
            ' so slot 2 is skipped under the same all-zero rule as the other slots.
            If Val(Rs.Fields("fig_7_2").Value) = 0 And _
                Val(Rs.Fields("fig_3_2").Value) = 0 And _
                Val(Rs.Fields("fig_3_2").Value) = 0 And _
                Val(Rs.Fields("fig_b_2").Value) = 0 And _
                Val(Rs.Fields("fig_t_2").Value) = 0 And _
                Val(Rs.Fields("fig_c_2").Value) = 0 And _
                Val(Rs.Fields("fig_9_2").Value) = 0 Then
            Else
                ' Slot 2 goes under a key that carries a year suffix. Otherwise its layout is the
                ' same as slot 3.
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_2").Value) - Val(Rs.Fields("fig_4_2").Value) - Val(Rs.Fields("fig_7_2").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_2").Value) - Val(Rs.Fields("fig_4_2").Value) - Val(Rs.Fields("fig_7_2").Value)) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(Rs.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(Rs.Fields("fig_7_1").Value) = 0 And _
                Val(Rs.Fields("fig_3_1").Value) = 0 And _
                Val(Rs.Fields("fig_b_1").Value) = 0 And _
                Val(Rs.Fields("fig_t_1").Value) = 0 And _
                Val(Rs.Fields("fig_c_1").Value) = 0 And _
                Val(Rs.Fields("fig_9_1").Value) = 0 Then
            Else

                ' Slot 1 is the last year block in the order. Its trailing "}," is still followed
                ' by the summary blocks.
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")


                WriteJSON("""DateOfFiling"":""" & MdaDate(Rs.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & (Val(Rs.Fields("fig_b_1").Value) - Val(Rs.Fields("fig_4_1").Value) - Val(Rs.Fields("fig_7_1").Value)) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":" & 0 & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_1").Value) - Val(Rs.Fields("fig_4_1").Value) - Val(Rs.Fields("fig_7_1").Value)) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(Rs.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' The totals block is written whenever a row exists, with no zero check. It uses the
            ' tot columns and no DateOfFiling. OthSrcLossRaceHorseCF is fixed at zero here;
            ' Val("0").ToString yields "0" regardless of any fig_9 column.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_tot").Value) & ",")
            ' The tot columns use the same business-loss rule as the year blocks, b minus 4 minus
            ' 7, but this block writes it only under BroughtFrwdBusLossSetOffDrYr.
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_tot").Value) - Val(Rs.Fields("fig_4_tot").Value) - Val(Rs.Fields("fig_7_tot").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_tot").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0").ToString & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Written from the SET columns, with the same member list and fixed zeros as the
            ' totals block above.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_SET").Value) - Val(Rs.Fields("fig_4_SET").Value) - Val(Rs.Fields("fig_7_SET").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_set").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0").ToString & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Built from the slot-8 columns and always written when a row exists, even if every
            ' figure is zero.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_8").Value) - Val(Rs.Fields("fig_4_8").Value) - Val(Rs.Fields("fig_7_8").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0").ToString & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Every member of this block is a literal zero, and it has no business-loss members.
            ' It is still written, so the object keeps the same set of keys for every row.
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

            ' Repeats the slot-8 figures written for CurrentAYloss. Any change to one of these two
            ' blocks must be made to both to keep them equal.
            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_8").Value) - Val(Rs.Fields("fig_4_8").Value) - Val(Rs.Fields("fig_7_8").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0").ToString & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Built from the cf columns. This is the last member of the ScheduleCFL object, so it
            ' closes without a trailing comma.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(Rs.Fields("fig_3_cf").Value) & ",")
            ' Example with the cf columns: b = 8000, 4 = 0 and 7 = 3000 give 5000 here.
            ' LossFrmSpecifiedBusCF then shows the 3000 that was taken out.
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & (Val(Rs.Fields("fig_b_cf").Value) - Val(Rs.Fields("fig_4_cf").Value) - Val(Rs.Fields("fig_7_cf").Value)) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(Rs.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(Rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":" & 0 & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(Rs.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(Rs.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0").ToString & "")
            WriteJSON("}")
            ' Closes the TotalLossCFSummary wrapper with no comma, because nothing else follows
            ' inside the section object.
            WriteJSON("}")
        End If
        ' The recordset is closed whether or not a row was found. It was opened before the If, so
        ' this is reached on both paths.
        Rs.Close()
        ' Closes the section object opened at the start. It sits outside the If, so the braces
        ' stay balanced even when no row matched.
        WriteJSON("},")
        ' Drops the recordset references after Close; neither variable is used again in this
        ' method.
        Rs = Nothing
        rst = Nothing

    End Sub


End Class

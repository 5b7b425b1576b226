' Builds the "ScheduleCFL" member of a JSON document from one ret_cfloss row, chosen by Glcode,
' and sends each fragment in order to WriteJSON. Column names follow the pattern
' fig_<kind>_<suffix>. The suffix picks a year row (0, 7, 6, 5, 4, 3, 2, 1) or a summary row (tot,
' SET, 8, cf), and the kind picks a loss category. Year blocks are written only when one of their
' tested columns is non-zero, while the five summary blocks are always written once a row is
' found. The JSON is assembled purely by the order of WriteJSON calls, so every brace and comma
' depends on which blocks precede and follow it.
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Takes no arguments and returns nothing: it reads Glcode and con from the form and produces
    ''' output only through WriteJSON. Its first fragment is a member key, so it must be called
    ''' where a key is valid inside an open JSON object.
    ''' </summary>
    Private Sub SchCFLJSON2223()

        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of fetched rows, which the
        ' test below relies on; a server-side forward-only cursor would report -1.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The key and opening brace are written before the query runs, so they appear even when no
        ' row matches.
        Call WriteJSON("""ScheduleCFL"":")
        Call WriteJSON("{")

        ' Single quotes in the trimmed Glcode are doubled so the value stays inside its SQL string
        ' literal; for example O'Neil becomes O''Neil.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1)
        ' When no row matches, every block is skipped and only the empty object braces are
        ' produced.
        If rs.RecordCount > 0 Then
            ' Only the first matching row is read; any further rows with the same code are
            ' ignored.
            rs.MoveFirst()

            'ScheduleCFL - LossCFF5thYear - fig 7,0		
            If Val(rs.Fields("fig_7_0").Value) <> 0 Or Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_b_0").Value) <> 0 Or Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or Val(rs.Fields("fig_9_0").Value) <> 0 Then
                ' Each year block has the same two-level shape: the year key, an object, and a
                ' CarryFwdLossDetail object that holds the figures.
                Call WriteJSON("""LossCFFromPrev5thYearFromAY"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                ' Appending an empty string turns the field value into a String before it reaches
                ' MdaDate. The result is the only value in the block wrapped in quotes; every
                ' other figure is written as a bare number.
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_0").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_0").Value) & ",")
                ' In Visual Basic, subtraction binds tighter than &, so the difference is computed
                ' as a number before it is joined to the text. For example, fig_b_0 = 50000,
                ' fig_4_0 = 10000 and fig_7_0 = 5000 give 50000 - 10000 - 5000 = 35000.
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                ' This amount is a fixed literal 0 in every year block, whatever the row holds.
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                ' Repeats the exact difference written for BrtFwdBusLoss, so both fields always
                ' carry the same number.
                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_0").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_0").Value) & ",")
                ' Has no trailing comma because it is the last member of CarryFwdLossDetail in
                ' this block; any field added after it must move the comma.
                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_0").Value) & "")
                Call WriteJSON("}")
                ' The trailing comma is always followed by something, because the summary blocks
                ' are written unconditionally in this same branch.
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFF4thYear - fig 7,7	
            If Val(rs.Fields("fig_7_7").Value) <> 0 Or Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_b_7").Value) <> 0 Or Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or Val(rs.Fields("fig_9_7").Value) <> 0 Then
                Call WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_7").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_7").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_7").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_7").Value) & ",")
                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_7").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFF3rdYear - fig 7,6	
            If Val(rs.Fields("fig_7_6").Value) <> 0 Or Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_b_6").Value) <> 0 Or Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or Val(rs.Fields("fig_9_6").Value) <> 0 Then
                Call WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_6").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_6").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_6").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_6").Value) & ",")
                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_6").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFF2ndYear - fig 7,5
            If Val(rs.Fields("fig_7_5").Value) <> 0 Or Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_b_5").Value) <> 0 Or Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or Val(rs.Fields("fig_9_5").Value) <> 0 Then
                Call WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_5").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_5").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_5").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_5").Value) & ",")
                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_5").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFFromPrevYrToAY - fig 7,2
            If Val(rs.Fields("fig_7_4").Value) <> 0 Or Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_b_4").Value) <> 0 Or Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or Val(rs.Fields("fig_9_4").Value) <> 0 Then
                Call WriteJSON("""LossCFFromPrevYrToAY"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_4").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_4").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                ' fig_4 is written here on its own and is also subtracted in
                ' BusLossOthThanSpecLossCF, so the three business fields add back to fig_b. With
                ' 50000, 10000 and 5000 they are 35000, 10000 and 5000, which sum to 50000.
                Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_4").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_4").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_4").Value) & ",")

                ' Takes a trailing comma here, unlike the earlier blocks, because
                ' OthSrcLossRaceHorseCF now comes last.
                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_4").Value) & ",")
                Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_4").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFCurrentAssmntYear - fig 7,3
            If Val(rs.Fields("fig_7_3").Value) <> 0 Or Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_b_3").Value) <> 0 Or Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or Val(rs.Fields("fig_9_3").Value) <> 0 Then
                Call WriteJSON("""LossCFCurrentAssmntYear"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_3").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_3").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_3").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_3").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_3").Value) & ",")

                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_3").Value) & ",")
                Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_3").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFCurrentAssmntYear - fig 7,4(1)       
            If Val(rs.Fields("fig_7_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_b_2").Value) <> 0 Or Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or Val(rs.Fields("fig_9_2").Value) <> 0 Then
                ' Two of the final year blocks are told apart from LossCFCurrentAssmntYear only by
                ' the year appended to the key.
                Call WriteJSON("""LossCFCurrentAssmntYear2021"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_2").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_2").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_2").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_2").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_2").Value) & ",")

                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_2").Value) & ",")
                Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_2").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - LossCFCurrentAssmntYear - fig 7,1
            If Val(rs.Fields("fig_7_1").Value) <> 0 Or Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_b_1").Value) <> 0 Or Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or Val(rs.Fields("fig_9_1").Value) <> 0 Then
                Call WriteJSON("""LossCFCurrentAssmntYear2022"":")
                Call WriteJSON("{")
                Call WriteJSON("""CarryFwdLossDetail"":")
                Call WriteJSON("{")
                Call WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_1").Value & "") & """" & ",")

                Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_1").Value) & ",")
                Call WriteJSON("""BrtFwdBusLoss"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                Call WriteJSON("""AdjustAccTax115BADAmt"":0,")

                Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_1").Value) & ",")
                Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_1").Value) & ",")
                Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_1").Value) & ",")

                Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_1").Value) & ",")
                Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_1").Value) & "")
                Call WriteJSON("}")
                Call WriteJSON("},")
            End If

            'ScheduleCFL - TotalOfBFLossesEarlierYrs - total
            Call WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            Call WriteJSON("{")
            Call WriteJSON("""LossSummaryDetail"":")
            Call WriteJSON("{")
            Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_tot").Value) & ",")
            ' Uses the same b minus 4 minus 7 split as the year blocks, applied to the _tot
            ' columns.
            Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & ",")
            Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_tot").Value) & ",")
            Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_tot").Value) & ",")
            Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_tot").Value) & ",")

            Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_tot").Value) & "")
            Call WriteJSON("}")
            Call WriteJSON("},")


            'ScheduleCFL - AdjTotBFLossInBFLA - total

            Call WriteJSON("""AdjTotBFLossInBFLA"":")
            Call WriteJSON("{")
            Call WriteJSON("""LossSummaryDetail"":")
            Call WriteJSON("{")
            Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_SET").Value) & ",")
            Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & ",")
            Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_SET").Value) & ",")
            Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_set").Value) & ",")
            Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_SET").Value) & ",")

            Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_SET").Value) & ",")
            Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_SET").Value) & "")
            Call WriteJSON("}")
            Call WriteJSON("},")

            'ScheduleCFL - CurrentAYloss - fig 3,3
            Call WriteJSON("""CurrentAYloss"":")
            Call WriteJSON("{")
            Call WriteJSON("""LossSummaryDetail"":")
            Call WriteJSON("{")
            Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")

            Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_8").Value) & "")
            Call WriteJSON("}")
            Call WriteJSON("},")

            'ScheduleCFL - CurrentYearLossCF - fig 3,7-b 
            Call WriteJSON("""CurrentYearLossCF"":")
            Call WriteJSON("{")
            Call WriteJSON("""LossSummaryDetail"":")
            Call WriteJSON("{")
            Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")

            Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_8").Value) & "")
            Call WriteJSON("}")
            Call WriteJSON("},")

            'ScheduleCFL - TotalLossCFSummary - total
            Call WriteJSON("""TotalLossCFSummary"":")
            Call WriteJSON("{")
            Call WriteJSON("""LossSummaryDetail"":")
            Call WriteJSON("{")
            Call WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_cf").Value) & ",")
            Call WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & ",")
            Call WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_cf").Value) & ",")
            Call WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_cf").Value) & ",")
            Call WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_cf").Value) & ",")

            Call WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_cf").Value) & ",")
            Call WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_cf").Value) & "")
            Call WriteJSON("}")
            ' Closes the block without a comma because nothing follows it inside ScheduleCFL.
            Call WriteJSON("}")

        End If
        ' Runs whether or not a row was found, since the recordset was opened in both cases.
        rs.Close()

        ' Closes ScheduleCFL with a trailing comma, so in valid JSON another member must follow it
        ' in the parent object. With no matching row, the output is the key, an opening brace and
        ' this closing brace, which is an empty object.
        Call WriteJSON("},")

        ' Drops the references once the last WriteJSON call is done.
        rs = Nothing
        rs1 = Nothing

    End Sub
End Class

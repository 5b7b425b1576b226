' Builds the "ScheduleCFL" member of a JSON document from one row of carried-forward loss figures
' for the current Glcode. It reads the row from the ret_cfloss table over the shared connection
' con and passes each fragment to WriteJSON in output order. The row holds one group of fig_
' columns per earlier year, suffixed 0 and 1 to 7, plus summary groups suffixed tot, SET, 8 and
' cf. Each year group becomes a nested object only when it has a nonzero tested figure, while the
' summary objects are always written once a row exists. Commas and braces are written by hand, so
' the JSON stays valid only because every optional year object ends with a comma and is followed
' by the fixed summary objects.
Imports System.Math
Imports System.Data.OleDb
Imports System.Security.Cryptography

Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Produces no return value and reads the recordset without changing it; the output depends
    ''' entirely on WriteJSON appending each fragment in the order of the calls.
    ''' </summary>
    Private Sub SchCFLJSON2526()

        Dim rsCFL As New ADODB.Recordset
        ' A client-side cursor with a static recordset gives RecordCount the real number of rows,
        ' which the test below depends on; a server-side forward-only cursor in ADO can report -1
        ' instead.
        rsCFL.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The key and opening brace are written before the query, so even when no row matches, the
        ' method still writes an empty object, "ScheduleCFL":{},.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")

        ' Single quotes in the trimmed code are doubled so that a code containing an apostrophe
        ' stays inside the SQL string literal.
        rsCFL.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no matching row, every year and summary object is skipped and only the closing
        ' brace is written.
        If rsCFL.RecordCount > 0 Then
            ' Only the first matching row is read; any further rows with the same code have no
            ' effect on the output.
            rsCFL.MoveFirst()
            ' The suffix 0 year block is written only when at least one of the six tested figures
            ' is nonzero; fig_4 is not tested, so a year whose only nonzero figure is fig_4_0 =
            ' 5000 is left out entirely.
            If Val(rsCFL.Fields("fig_7_0").Value) <> 0 Or
               Val(rsCFL.Fields("fig_3_0").Value) <> 0 Or
               Val(rsCFL.Fields("fig_b_0").Value) <> 0 Or
               Val(rsCFL.Fields("fig_t_0").Value) <> 0 Or
               Val(rsCFL.Fields("fig_c_0").Value) <> 0 Or
               Val(rsCFL.Fields("fig_9_0").Value) <> 0 Then

                ' Each year object wraps its figures in a CarryFwdLossDetail object, so it closes
                ' with two braces; the comma after the outer brace is valid because
                ' TotalOfBFLossesEarlierYrs is always written after the year objects.
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                ' Appending an empty string turns the field value into a String before MdaDate
                ' formats it, and the result is wrapped in quotes as a JSON string.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_0").Value) & ",")
                ' Arithmetic binds tighter than & in Visual Basic, so fig_b minus fig_4 minus
                ' fig_7 is computed first and then concatenated; for example, fig_b_0 = 100000,
                ' fig_4_0 = 20000 and fig_7_0 = 5000 give "BrtFwdBusLoss":75000.
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_0").Value) - Val(rsCFL.Fields("fig_4_0").Value) - Val(rsCFL.Fields("fig_7_0").Value) & ",")
                ' This amount is always the literal 0 and is never read from the row.
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                ' Uses the same difference as BrtFwdBusLoss, so the two keys always carry equal
                ' values within one year block.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_0").Value) - Val(rsCFL.Fields("fig_4_0").Value) - Val(rsCFL.Fields("fig_7_0").Value) & ",")
                ' fig_7 is written here on its own and is also subtracted from the business loss
                ' above, so the amount appears once as specified-business loss and is left out of
                ' the other total.
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_0").Value) & ",")
                ' This is the last member in the shorter year layout, so it has no trailing comma;
                ' the suffix 0, 7, 6 and 5 blocks write neither LossFrmSpecBusCF nor
                ' OthSrcLossRaceHorseCF, although fig_9 still takes part in their inclusion test.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_0").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(rsCFL.Fields("fig_7_7").Value) <> 0 Or
               Val(rsCFL.Fields("fig_3_7").Value) <> 0 Or
               Val(rsCFL.Fields("fig_b_7").Value) <> 0 Or
               Val(rsCFL.Fields("fig_t_7").Value) <> 0 Or
               Val(rsCFL.Fields("fig_c_7").Value) <> 0 Or
               Val(rsCFL.Fields("fig_9_7").Value) <> 0 Then

                ' The suffix 7 group follows the same layout and inclusion rule as the suffix 0
                ' group.
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_7").Value) - Val(rsCFL.Fields("fig_4_7").Value) - Val(rsCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_7").Value) - Val(rsCFL.Fields("fig_4_7").Value) - Val(rsCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_7").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(rsCFL.Fields("fig_7_6").Value) <> 0 Or
               Val(rsCFL.Fields("fig_3_6").Value) <> 0 Or
               Val(rsCFL.Fields("fig_b_6").Value) <> 0 Or
               Val(rsCFL.Fields("fig_t_6").Value) <> 0 Or
               Val(rsCFL.Fields("fig_c_6").Value) <> 0 Or
               Val(rsCFL.Fields("fig_9_6").Value) <> 0 Then

                ' The suffix 6 group follows the same shorter layout.
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_6").Value) - Val(rsCFL.Fields("fig_4_6").Value) - Val(rsCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_6").Value) - Val(rsCFL.Fields("fig_4_6").Value) - Val(rsCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_6").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(rsCFL.Fields("fig_7_5").Value) <> 0 Or
               Val(rsCFL.Fields("fig_3_5").Value) <> 0 Or
               Val(rsCFL.Fields("fig_b_5").Value) <> 0 Or
               Val(rsCFL.Fields("fig_t_5").Value) <> 0 Or
               Val(rsCFL.Fields("fig_c_5").Value) <> 0 Or
               Val(rsCFL.Fields("fig_9_5").Value) <> 0 Then

                ' The suffix 5 group is the last one in the shorter layout.
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_5").Value) - Val(rsCFL.Fields("fig_4_5").Value) - Val(rsCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_5").Value) - Val(rsCFL.Fields("fig_4_5").Value) - Val(rsCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_5").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            ' From suffix 4 on, the year layout adds LossFrmSpecBusCF from fig_4 and
            ' OthSrcLossRaceHorseCF from fig_9. The race horse field becomes the last member, so
            ' TotalLTCGPTILossCF now needs a trailing comma.
            If Val(rsCFL.Fields("fig_7_4").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_3_4").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_b_4").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_t_4").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_c_4").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_9_4").Value) <> 0 Then

                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_4").Value) - Val(rsCFL.Fields("fig_4_4").Value) - Val(rsCFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_4").Value) - Val(rsCFL.Fields("fig_4_4").Value) - Val(rsCFL.Fields("fig_7_4").Value) & ",")
                ' fig_4 is written here directly and is also subtracted in both business loss keys
                ' above; for example, fig_b_4 = 80000, fig_4_4 = 30000 and fig_7_4 = 0 give 50000
                ' for those keys and 30000 here.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_4").Value) & ",")
                ' This is the last member in the extended layout, so it is written without a
                ' comma.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_4").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(rsCFL.Fields("fig_7_3").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_3_3").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_b_3").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_t_3").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_c_3").Value) <> 0 Or
                   Val(rsCFL.Fields("fig_9_3").Value) <> 0 Then

                ' The suffix 3 group uses the same extended layout as suffix 4.
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_3").Value) - Val(rsCFL.Fields("fig_4_3").Value) - Val(rsCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_3").Value) - Val(rsCFL.Fields("fig_4_3").Value) - Val(rsCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_3").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            If Val(rsCFL.Fields("fig_7_2").Value) <> 0 Or
               Val(rsCFL.Fields("fig_3_2").Value) <> 0 Or
               Val(rsCFL.Fields("fig_3_2").Value) <> 0 Or
               Val(rsCFL.Fields("fig_b_2").Value) <> 0 Or
               Val(rsCFL.Fields("fig_t_2").Value) <> 0 Or
               Val(rsCFL.Fields("fig_c_2").Value) <> 0 Or
               Val(rsCFL.Fields("fig_9_2").Value) <> 0 Then

                ' The suffix 2 group uses the same extended layout.
                WriteJSON("""LossCFCurrentAssmntYear2024"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_2").Value) - Val(rsCFL.Fields("fig_4_2").Value) - Val(rsCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_2").Value) - Val(rsCFL.Fields("fig_4_2").Value) - Val(rsCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_2").Value) & "")

                WriteJSON("}")
                WriteJSON("},")
            End If

            ' The suffix 1 group is the last optional year object; it still ends with a comma
            ' because the summary objects always follow.
            If Val(rsCFL.Fields("fig_7_1").Value) <> 0 Or
                Val(rsCFL.Fields("fig_3_1").Value) <> 0 Or
                Val(rsCFL.Fields("fig_b_1").Value) <> 0 Or
                Val(rsCFL.Fields("fig_t_1").Value) <> 0 Or
                Val(rsCFL.Fields("fig_c_1").Value) <> 0 Or
                Val(rsCFL.Fields("fig_9_1").Value) <> 0 Then

                WriteJSON("""LossCFCurrentAssmntYear2025"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_1").Value) - Val(rsCFL.Fields("fig_4_1").Value) - Val(rsCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0" & ",")

                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_1").Value) - Val(rsCFL.Fields("fig_4_1").Value) - Val(rsCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_1").Value) & "")
                WriteJSON("}")

                WriteJSON("},")
            End If
            ' Every summary object from here on is written for any matched row, even when all its
            ' figures are zero, and uses LossSummaryDetail with no DateOfFiling.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' The tot columns fill this object, with the business loss again split by subtracting
            ' fig_4 and fig_7 from fig_b.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_tot").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_tot").Value) - Val(rsCFL.Fields("fig_4_tot").Value) - Val(rsCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_tot").Value) & "")
            WriteJSON("}")

            WriteJSON("},")

            ' The SET columns fill this object; ADO looks up field names without regard to case,
            ' so fig_7_set reads the same column that fig_7_SET would.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_SET").Value) - Val(rsCFL.Fields("fig_4_SET").Value) - Val(rsCFL.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_SET").Value) & "")
            WriteJSON("}")

            WriteJSON("},")

            ' CurrentAYloss and the CurrentYearLossCF object below are both filled from the same
            ' suffix 8 columns, so they always carry identical values.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_8").Value) - Val(rsCFL.Fields("fig_4_8").Value) - Val(rsCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_8").Value) & "")
            WriteJSON("}")

            WriteJSON("},")

            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_8").Value) - Val(rsCFL.Fields("fig_4_8").Value) - Val(rsCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' The cf columns fill the final summary; its closing brace has no trailing comma
            ' because it is the last member of ScheduleCFL.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_cf").Value) - Val(rsCFL.Fields("fig_4_cf").Value) - Val(rsCFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_cf").Value) & "")
            WriteJSON("}")
            ' This brace closes TotalLossCFSummary; the ScheduleCFL object itself is closed after
            ' the If, so that the no-row case also gets its closing brace.
            WriteJSON("}")
        End If
        ' The recordset is closed only after every value above has been read from its current row.
        rsCFL.Close()
        ' Pairs with the brace written before the query and is written whether or not a row
        ' matched; the trailing comma means the caller must write another member after ScheduleCFL
        ' for the document to stay valid.
        WriteJSON("},")
        rsCFL = Nothing
        rs1 = Nothing
    End Sub

End Class

' Builds the ScheduleCFL member of a JSON document from one row of carried-forward loss figures in
' the ret_cfloss table, selected by the code held in Glcode, and passes the text to WriteJSON
' piece by piece in output order. The row's columns follow a fig_<kind>_<suffix> pattern, where
' the suffix picks a year slot or one of the summary sets tot, SET, 8 and cf. Each of the eight
' year blocks is written only when one of its figures is non-zero, while the five summary blocks
' after them are always written once a row exists. The JSON is valid only if the caller already
' has an object open, because this method writes its own member name and ends with a trailing
' comma.
Imports ADODB
Imports System.Data.OleDb
Partial Public Class frmZALVERIX5
    Inherits Form

    Private Sub SchCFLJSON2324()

        ' Only this recordset is ever opened; it holds the single ret_cfloss row that every block
        ' below reads.
        Dim rsCFL As Recordset
        rsCFL = New Recordset
        ' A client-side cursor makes ADO report the real RecordCount, which the row test further
        ' down depends on.
        rsCFL.CursorLocation = CursorLocationEnum.adUseClient
        Dim RsC As Recordset
        RsC = New Recordset
        RsC.CursorLocation = CursorLocationEnum.adUseClient

        ' The member name and its opening brace are written before the query runs, so the caller
        ' gets a ScheduleCFL object even when no row matches.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")


        ' Glcode is trimmed and its single quotes are doubled so the value stays inside the SQL
        ' string literal; for example, a code of AB'C becomes 'AB''C'. A static, optimistic
        ' recordset is requested over the shared con connection.
        rsCFL.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With zero rows, nothing is written between the opening brace and the closing brace
        ' further down, so the output is an empty ScheduleCFL object.
        If rsCFL.RecordCount > 0 Then

            ' Only the first matching row is used; any further rows for the same code are ignored.
            rsCFL.MoveFirst()
            ' Gate for the slot-0 block, emitted as LossCFFromPrev4thYearFromAY. Val turns each
            ' field into a Double and reads only the leading numeric part of a string, so "0" and
            ' "0.00" both count as zero. The fig_9_0 figure can open this block even though no
            ' member written inside it carries that value.
            If Val(rsCFL.Fields("fig_7_0").Value) <> 0 Or Val(rsCFL.Fields("fig_3_0").Value) <> 0 Or Val(rsCFL.Fields("fig_b_0").Value) <> 0 Or Val(rsCFL.Fields("fig_t_0").Value) <> 0 Or Val(rsCFL.Fields("fig_c_0").Value) <> 0 Or Val(rsCFL.Fields("fig_9_0").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                ' The filing date in fig_2_0 is concatenated with an empty string so that MdaDate
                ' always receives a string. The surrounding literal quotes make the date a JSON
                ' string value, while every other member in the block is a bare number.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_0").Value) & ",")
                ' Arithmetic binds tighter than & in VB, so the subtraction runs before the text
                ' is joined. For example, fig_b_0 = 100000, fig_4_0 = 20000 and fig_7_0 = 30000
                ' give BrtFwdBusLoss 50000. BusLossOthThanSpecLossCF two lines down repeats the
                ' same formula and value.
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_0").Value) - Val(rsCFL.Fields("fig_4_0").Value) - Val(rsCFL.Fields("fig_7_0").Value) & ",")
                ' The 115BAD adjustment is always written as the literal 0, whatever the row
                ' holds.
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_0").Value) - Val(rsCFL.Fields("fig_4_0").Value) - Val(rsCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_0").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_0").Value) & ",")
                ' The last member of the inner object has no trailing comma, so the closing brace
                ' that follows leaves valid JSON.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_0").Value) & "")


                WriteJSON("}")

                ' Every year block ends with "},". This is valid because the summary blocks below
                ' are always written after the year blocks, so a comma is never left dangling
                ' before the end of ScheduleCFL.
                WriteJSON("},")
            End If

            ' Slot 7 feeds LossCFFromPrev3rdYearFromAY. It uses the same six-figure non-zero test,
            ' date handling and business-loss subtraction as slot 0, only with the _7 columns.
            If Val(rsCFL.Fields("fig_7_7").Value) <> 0 Or Val(rsCFL.Fields("fig_3_7").Value) <> 0 Or Val(rsCFL.Fields("fig_b_7").Value) <> 0 Or Val(rsCFL.Fields("fig_t_7").Value) <> 0 Or Val(rsCFL.Fields("fig_c_7").Value) <> 0 Or Val(rsCFL.Fields("fig_9_7").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_7").Value) - Val(rsCFL.Fields("fig_4_7").Value) - Val(rsCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_7").Value) - Val(rsCFL.Fields("fig_4_7").Value) - Val(rsCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_7").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_7").Value) & "")

                WriteJSON("}")

                WriteJSON("},")
            End If

            ' Slot 6 feeds LossCFFromPrev2ndYearFromAY. It has the same members as the older
            ' slots, so no LossFrmSpecBusCF or race horse figure is written here.
            If Val(rsCFL.Fields("fig_7_6").Value) <> 0 Or Val(rsCFL.Fields("fig_3_6").Value) <> 0 Or Val(rsCFL.Fields("fig_b_6").Value) <> 0 Or Val(rsCFL.Fields("fig_t_6").Value) <> 0 Or Val(rsCFL.Fields("fig_c_6").Value) <> 0 Or Val(rsCFL.Fields("fig_9_6").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_6").Value) - Val(rsCFL.Fields("fig_4_6").Value) - Val(rsCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_6").Value) - Val(rsCFL.Fields("fig_4_6").Value) - Val(rsCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_6").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_6").Value) & "")


                WriteJSON("}")

                WriteJSON("},")
            End If

            ' Slot 5 feeds LossCFFromPrevYrToAY, the last block in the shorter layout that omits
            ' LossFrmSpecBusCF and OthSrcLossRaceHorseCF.
            If Val(rsCFL.Fields("fig_7_5").Value) <> 0 Or Val(rsCFL.Fields("fig_3_5").Value) <> 0 Or Val(rsCFL.Fields("fig_b_5").Value) <> 0 Or Val(rsCFL.Fields("fig_t_5").Value) <> 0 Or Val(rsCFL.Fields("fig_c_5").Value) <> 0 Or Val(rsCFL.Fields("fig_9_5").Value) <> 0 Then

                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_5").Value) - Val(rsCFL.Fields("fig_4_5").Value) - Val(rsCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_5").Value) - Val(rsCFL.Fields("fig_4_5").Value) - Val(rsCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_5").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_5").Value) & "")


                WriteJSON("}")

                WriteJSON("},")
            End If

            ' Slot 4 feeds LossCFCurrentAssmntYear and starts the longer layout that slots 3, 2
            ' and 1 share. In this layout the fig_4 figure appears on its own as well as inside
            ' the business-loss subtraction.
            If Val(rsCFL.Fields("fig_7_4").Value) <> 0 Or Val(rsCFL.Fields("fig_3_4").Value) <> 0 Or Val(rsCFL.Fields("fig_b_4").Value) <> 0 Or Val(rsCFL.Fields("fig_t_4").Value) <> 0 Or Val(rsCFL.Fields("fig_c_4").Value) <> 0 Or Val(rsCFL.Fields("fig_9_4").Value) <> 0 Then

                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_4").Value) - Val(rsCFL.Fields("fig_4_4").Value) - Val(rsCFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_4").Value) - Val(rsCFL.Fields("fig_4_4").Value) - Val(rsCFL.Fields("fig_7_4").Value) & ",")
                ' Here fig_4_4 is written as LossFrmSpecBusCF, so this member plus
                ' BusLossOthThanSpecLossCF plus LossFrmSpecifiedBusCF adds back to fig_b_4. For
                ' example, 20000 + 50000 + 30000 = 100000.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_4").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_4").Value) & ",")
                ' In this layout the race horse figure is the final member, so it carries no
                ' trailing comma, while TotalLTCGPTILossCF just above it now ends with one.
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_4").Value) & "")

                WriteJSON("}")

                WriteJSON("},")
            End If

            ' Slot 3 is written under LossCFCurrentAssmntYear2021, using the same longer layout
            ' with the _3 columns.
            If Val(rsCFL.Fields("fig_7_3").Value) <> 0 Or Val(rsCFL.Fields("fig_3_3").Value) <> 0 Or Val(rsCFL.Fields("fig_b_3").Value) <> 0 Or Val(rsCFL.Fields("fig_t_3").Value) <> 0 Or Val(rsCFL.Fields("fig_c_3").Value) <> 0 Or Val(rsCFL.Fields("fig_9_3").Value) <> 0 Then

                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_3").Value) - Val(rsCFL.Fields("fig_4_3").Value) - Val(rsCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_3").Value) - Val(rsCFL.Fields("fig_4_3").Value) - Val(rsCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_3").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_3").Value) & "")

                WriteJSON("}")

                WriteJSON("},")
            End If

            ' Slot 2 is written under LossCFCurrentAssmntYear2022. The condition tests fig_3_2
            ' twice, which gives the same result as testing it once.
            If Val(rsCFL.Fields("fig_7_2").Value) <> 0 Or Val(rsCFL.Fields("fig_3_2").Value) <> 0 Or Val(rsCFL.Fields("fig_3_2").Value) <> 0 Or Val(rsCFL.Fields("fig_b_2").Value) <> 0 Or Val(rsCFL.Fields("fig_t_2").Value) <> 0 Or Val(rsCFL.Fields("fig_c_2").Value) <> 0 Or Val(rsCFL.Fields("fig_9_2").Value) <> 0 Then

                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_2").Value) - Val(rsCFL.Fields("fig_4_2").Value) - Val(rsCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_2").Value) - Val(rsCFL.Fields("fig_4_2").Value) - Val(rsCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_2").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_2").Value) & "")


                WriteJSON("}")

                WriteJSON("},")
            End If

            ' Slot 1 is written under LossCFCurrentAssmntYear2023, the last conditional year block
            ' before the summaries.
            If Val(rsCFL.Fields("fig_7_1").Value) <> 0 Or Val(rsCFL.Fields("fig_3_1").Value) <> 0 Or Val(rsCFL.Fields("fig_b_1").Value) <> 0 Or Val(rsCFL.Fields("fig_t_1").Value) <> 0 Or Val(rsCFL.Fields("fig_c_1").Value) <> 0 Or Val(rsCFL.Fields("fig_9_1").Value) <> 0 Then

                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")

                WriteJSON("""DateOfFiling"":""" & MdaDate(rsCFL.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rsCFL.Fields("fig_b_1").Value) - Val(rsCFL.Fields("fig_4_1").Value) - Val(rsCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AdjustAccTax115BADAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_1").Value) - Val(rsCFL.Fields("fig_4_1").Value) - Val(rsCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_1").Value) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_1").Value) & "")

                WriteJSON("}")

                WriteJSON("},")
            End If


            ' The five summary blocks from here on are written unconditionally whenever a row
            ' exists, even when all their figures are zero. Each uses the LossSummaryDetail
            ' wrapper and has no filing date.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")

            ' The _tot columns are read directly from the row. Nothing in this method sums the
            ' year slots to produce them.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_tot").Value) & ",")
            ' The summary business loss uses the same split as the year blocks: fig_b minus fig_4
            ' minus fig_7, with fig_4 and fig_7 also written on their own in the next two members.
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_tot").Value) - Val(rsCFL.Fields("fig_4_tot").Value) - Val(rsCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_tot").Value) & "")

            WriteJSON("}")

            WriteJSON("},")

            ' AdjTotBFLossInBFLA takes its figures from the _SET columns, following the same
            ' seven-member layout as the other summaries.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")

            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")

            ' The LossFrmSpecifiedBusCF member below names its column as fig_7_set in lower case,
            ' while the other members in this block name their columns with upper-case SET.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rsCFL.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rsCFL.Fields("fig_b_SET").Value) - Val(rsCFL.Fields("fig_4_SET").Value) - Val(rsCFL.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rsCFL.Fields("fig_4_SET").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rsCFL.Fields("fig_7_set").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rsCFL.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rsCFL.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rsCFL.Fields("fig_9_SET").Value) & "")

            WriteJSON("}")

            WriteJSON("},")

            ' CurrentAYloss and the CurrentYearLossCF block after it both read the _8 columns, so
            ' the two blocks always carry identical numbers.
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


            ' This block is a second copy of the _8 figures under a different member name;
            ' changing one block's columns without the other would make them disagree.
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

            ' TotalLossCFSummary uses the _cf columns and is the final member inside ScheduleCFL.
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

            ' Unlike the blocks before it, this closing brace has no comma, because nothing else
            ' follows inside ScheduleCFL.
            WriteJSON("}")

        End If

        ' The recordset is closed on both paths, after the row-found branch and after the
        ' empty-result branch.
        rsCFL.Close()

        ' This brace closes ScheduleCFL in every case. Its trailing comma means the caller must
        ' write another member after this one for the surrounding object to remain valid JSON.
        WriteJSON("},")
        rsCFL = Nothing
        RsC = Nothing
    End Sub
End Class

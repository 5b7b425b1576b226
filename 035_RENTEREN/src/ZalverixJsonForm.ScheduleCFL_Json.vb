' Writes the "ScheduleCFL" member of a JSON text by sending fragments, in order, to WriteJSON,
' with values read from the first ret_cfloss row whose code matches Glcode over the connection
' con. SchCFLJSON first emits a block for each earlier year, oldest first, but only where that
' year's columns hold a nonzero figure. When a row is found it then always emits four summary
' blocks. Braces and commas are written as literal fragments, so the call order here is what keeps
' the JSON well formed. The section ends with a trailing comma, so the caller must write another
' member after it.
Imports ADODB

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each column suffix picks one block: 0, 7, 6, 5, 4, 3, 2 and 1 feed the year blocks in the
    ''' order written, and tot, SET, 8 and cf feed the four summaries.
    ''' </summary>
    Private Sub SchCFLJSON()
        ' A client-side cursor lets RecordCount report the real row count, which the check below
        ' depends on.
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsSet As New ADODB.Recordset
        rsSet.CursorLocation = CursorLocationEnum.adUseClient

        ' The opening brace is written before the query runs, so the closing brace at the end
        ' pairs with it even when no row matches.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")

        ' Single quotes in the trimmed code are doubled so the value stays inside the SQL string
        ' literal.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' With no matching row nothing goes between the braces, and the section comes out as an
        ' empty object followed by a comma.
        If rs.RecordCount > 0 Then

            ' Only the first matching row is read, and any further rows with the same code are
            ' ignored.
            rs.MoveFirst()
            ' A year block is skipped unless one of these six columns is nonzero, and fig_4 is not
            ' among them. So a year whose only nonzero figure is fig_4 produces no block. Val
            ' turns a blank or non-numeric value into 0.
            If Val(rs!fig_7_0) <> 0 Or Val(rs!fig_3_0) <> 0 Or Val(rs!fig_b_0) <> 0 Or Val(rs!fig_t_0) <> 0 Or Val(rs!fig_c_0) <> 0 Or Val(rs!fig_9_0) <> 0 Then
                WriteJSON("""LossCFFromPrev6thYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string makes the filing date a string before MdaDate formats
                ' it, and the result is written inside quotes.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_0 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_0) & ",")
                ' Subtraction binds tighter than &, so the difference is worked out before it is
                ' joined to the text. For example fig_b 1000, fig_4 200 and fig_7 300 give 500.
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_0) - Val(rs!fig_4_0) - Val(rs!fig_7_0) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                ' Gets the same difference as BrtFwdBusLoss, so both keys always carry equal
                ' values.
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_0) - Val(rs!fig_4_0) - Val(rs!fig_7_0) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_0) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_0) & ",")
                ' The last member has no comma, and the two closing lines that follow end the
                ' inner and outer objects. The outer one is followed by a comma because the
                ' summary blocks always come after it.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_0) & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' Same layout as the block above, but reads the columns with suffix 7.
            If Val(rs!fig_7_7) <> 0 Or Val(rs!fig_3_7) <> 0 Or Val(rs!fig_b_7) <> 0 Or Val(rs!fig_t_7) <> 0 Or Val(rs!fig_c_7) <> 0 Or Val(rs!fig_9_7) <> 0 Then
                WriteJSON("""LossCFFromPrev5thYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_7 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_7) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_7) - Val(rs!fig_4_7) - Val(rs!fig_7_7) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_7) - Val(rs!fig_4_7) - Val(rs!fig_7_7) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_7) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_7) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_7) & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' Same layout again, using suffix 6.
            If Val(rs!fig_7_6) <> 0 Or Val(rs!fig_3_6) <> 0 Or Val(rs!fig_b_6) <> 0 Or Val(rs!fig_t_6) <> 0 Or Val(rs!fig_c_6) <> 0 Or Val(rs!fig_9_6) <> 0 Then
                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_6 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_6) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_6) - Val(rs!fig_4_6) - Val(rs!fig_7_6) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_6) - Val(rs!fig_4_6) - Val(rs!fig_7_6) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_6) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_6) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_6) & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' Same layout, using suffix 5.
            If Val(rs!fig_7_5) <> 0 Or Val(rs!fig_3_5) <> 0 Or Val(rs!fig_b_5) <> 0 Or Val(rs!fig_t_5) <> 0 Or Val(rs!fig_c_5) <> 0 Or Val(rs!fig_9_5) <> 0 Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_5 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_5) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_5) - Val(rs!fig_4_5) - Val(rs!fig_7_5) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_5) - Val(rs!fig_4_5) - Val(rs!fig_7_5) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_5) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_5) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_5) & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' From this block on, each year block also writes LossFrmSpecBusCF from fig_4 and the
            ' race horse figure from fig_9, which the three earlier blocks leave out.
            If Val(rs!fig_7_4) <> 0 Or Val(rs!fig_3_4) <> 0 Or Val(rs!fig_b_4) <> 0 Or Val(rs!fig_t_4) <> 0 Or Val(rs!fig_c_4) <> 0 Or Val(rs!fig_9_4) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_4 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_4) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_4) - Val(rs!fig_4_4) - Val(rs!fig_7_4) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_4) - Val(rs!fig_4_4) - Val(rs!fig_7_4) & ",")
                ' fig_4 is written here as its own figure and is also subtracted in the two keys
                ' above. A fig_4 of 200 therefore appears once as 200 and lowers each of those two
                ' values by 200.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_4) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_4) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_4) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_4) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_4) & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' Uses suffix 3, with the same ten members as the block above.
            If Val(rs!fig_7_3) <> 0 Or Val(rs!fig_3_3) <> 0 Or Val(rs!fig_b_3) <> 0 Or Val(rs!fig_t_3) <> 0 Or Val(rs!fig_c_3) <> 0 Or Val(rs!fig_9_3) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_3 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_3) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_3) - Val(rs!fig_4_3) - Val(rs!fig_7_3) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_3) - Val(rs!fig_4_3) - Val(rs!fig_7_3) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_3) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_3) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_3) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_3) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_3) & "")
                WriteJSON("}")
                WriteJSON("},")

            End If

            ' Uses suffix 2. Any one nonzero column among those tested is enough to emit the
            ' block.
            If Val(rs!fig_7_2) <> 0 Or Val(rs!fig_3_2) <> 0 Or Val(rs!fig_3_2) <> 0 Or Val(rs!fig_b_2) <> 0 Or Val(rs!fig_t_2) <> 0 Or Val(rs!fig_c_2) <> 0 Or Val(rs!fig_9_2) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_2 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_2) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_2) - Val(rs!fig_4_2) - Val(rs!fig_7_2) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_2) - Val(rs!fig_4_2) - Val(rs!fig_7_2) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_2) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_2) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_2) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_2) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_2) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' Uses suffix 1. This is the last year block, and like the others it ends with a comma
            ' because the summaries always follow.
            If Val(rs!fig_7_1) <> 0 Or Val(rs!fig_3_1) <> 0 Or Val(rs!fig_b_1) <> 0 Or Val(rs!fig_t_1) <> 0 Or Val(rs!fig_c_1) <> 0 Or Val(rs!fig_9_1) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")

                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs!fig_2_1 & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_1) & ",")
                WriteJSON("""BrtFwdBusLoss"":" & Val(rs!fig_b_1) - Val(rs!fig_4_1) - Val(rs!fig_7_1) & ",")
                WriteJSON("""AdjustAccTax115BACAmt"":0,")
                WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_1) - Val(rs!fig_4_1) - Val(rs!fig_7_1) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_1) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_1) & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_1) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_1) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_1) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If

            ' The four summary blocks have no nonzero test, so they are always written when a row
            ' exists, even if every figure is 0. They carry no DateOfFiling and no
            ' AdjustAccTax115BACAmt.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' The tot columns feed this block, using the same subtraction of fig_4 and fig_7 from
            ' fig_b as the year blocks.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_tot) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_tot) - Val(rs!fig_4_tot) - Val(rs!fig_7_tot) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_tot) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_tot) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_tot) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_tot) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_tot) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Reads the SET columns.
            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_SET) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_SET) - Val(rs!fig_4_SET) - Val(rs!fig_7_SET) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_SET) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_set) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_SET) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_SET) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_SET) & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Reads the columns with suffix 8, which no year block uses.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_8) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_8) - Val(rs!fig_4_8) - Val(rs!fig_7_8) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_8) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_8) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_8) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_8) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_8) & "")
            WriteJSON("}")
            WriteJSON("},")


            ' Reads the cf columns. As the last member inside the section, this block is not
            ' followed by a comma.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs!fig_3_cf) & ",")
            WriteJSON("""BusLossOthThanSpecLossCF"":" & Val(rs!fig_b_cf) - Val(rs!fig_4_cf) - Val(rs!fig_7_cf) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs!fig_4_cf) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs!fig_7_cf) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs!fig_t_cf) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs!fig_c_cf) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs!fig_9_cf) & "")
            WriteJSON("}")
            ' Closes TotalLossCFSummary. The section's own closing brace is written after the
            ' recordset is closed.
            WriteJSON("}")
        End If

        ' rs is closed only after a successful Open. If Open throws, nothing below runs, and the
        ' section's closing brace is never written.
        rs.Close()
        ' Closes the object opened before the query, in both the found and not-found cases. The
        ' trailing comma is there because the caller writes further members after it.
        WriteJSON("},")

        ' Both recordset variables are released here. rsSet is never opened in this method.
        rs = Nothing
        rsSet = Nothing
    End Sub

End Class

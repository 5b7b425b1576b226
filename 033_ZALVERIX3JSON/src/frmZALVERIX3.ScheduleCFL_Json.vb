' Builds the ScheduleCFL section of a JSON document by passing text fragments to WriteJSON, so an
' enclosing object must already be open for the output to be valid. SchCFLJSON reads one row from
' ret_cfloss for the current Glcode over Connection2. It writes one nested object for each loss
' year that holds a nonzero figure, then four summary objects. WriteSPI emits one array element as
' raw text. Both methods build JSON by string concatenation, so numeric values are written
' unquoted.
Imports ADODB

Partial Public Class frmZALVERIX3
    Inherits Form

    ''' <summary>
    ''' Begins with a comma, so it can only follow an earlier element of the same array. Txt1 is
    ''' quoted, while txt2 to txt4 are inserted raw, so each must already be valid JSON number text
    ''' such as 12.5 or the output will not parse.
    ''' </summary>
    Private Sub WriteSPI(ByVal Txt1 As String, ByVal txt2 As String, ByVal txt3 As String, ByVal txt4 As String)

        WriteJSON(",{")
        WriteJSON("""SecCode"":" & """" & Txt1 & """" & ",")
        WriteJSON("""SplRatePercent"":" & txt2 & ",")
        WriteJSON("""SplRateInc"":" & txt3 & ",")
        WriteJSON("""SplRateIncTax"":" & txt4)
        WriteJSON("}")

    End Sub

    ''' <summary>
    ''' Writes the ScheduleCFL key and its object, ending with a trailing comma. Columns follow
    ''' fig_&lt;kind&gt;_&lt;suffix&gt;. Suffixes 0 and 7 to 1 are per-year figures, while tot, SET,
    ''' 8 and cf feed the summary objects. Kind 2 holds the filing date.
    ''' </summary>
    Private Sub SchCFLJSON()
        Dim rs As New Recordset
        ' A client-side cursor makes RecordCount report the real row count. A server-side
        ' forward-only cursor can report -1, and the check below would then skip the data.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim rs1 As New Recordset
        rs1.CursorLocation = CursorLocationEnum.adUseClient

        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")

        ' Trim runs first, then single quotes in Glcode are doubled for the SQL literal, so a code
        ' of AB'C is sent as 'AB''C'.
        rs.Open("select * from ret_cfloss " & "where code = '" & Replace(Trim(Glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' With no matching row the output is "ScheduleCFL":{}, and if several rows match, only the
        ' first is used.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            '' ============ Sch CFL - Start ==================

            If Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_b_0").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_0").Value) <> 0 Then

                ' A year block is written when any of its five figures is nonzero. Val turns empty
                ' or non-numeric text into 0, so such fields count as zero. fig_b_* takes part in
                ' this test but its value is never written.
                WriteJSON("""LossCFFromPrev8thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string turns a null date field into text before MdaDate
                ' receives it, and the result is wrapped in quotes as a JSON string.
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_0").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_0").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_0").Value) & ",")
                ' This is the last member of the block, so it has no comma. Blocks for suffixes 0
                ' and 7 to 5 carry no race-horse figure, while blocks 4 to 1 add one after this
                ' key.
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_0").Value))


                WriteJSON("}")
                ' Each year block ends with a comma because TotalOfBFLossesEarlierYrs is always
                ' written after the last one, so skipping any of the years still leaves valid
                ' separators.
                WriteJSON("},")
            End If

            If Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_b_7").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_7").Value) <> 0 Then

                ' Blocks are written in suffix order 0, 7, 6, 5, 4, 3, 2, 1, which fixes the
                ' member order in the output.
                WriteJSON("""LossCFFromPrev7thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_7").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_7").Value) & ",")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_7").Value))
                WriteJSON("}")
                WriteJSON("},")

            End If
            If Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_b_6").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_6").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev6thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_6").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_6").Value) & ",")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_6").Value))
                WriteJSON("}")
                WriteJSON("},")

            End If
            If Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_b_5").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_5").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev5thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_5").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_5").Value) & ",")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_5").Value))
                WriteJSON("}")
                WriteJSON("},")

            End If
            If Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_b_4").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_4").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev4thYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_4").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_4").Value) & ",")
                ' From this block on, the race-horse figure follows, so this line now ends with a
                ' comma.
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_4").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_4").Value))
                WriteJSON("}")
                WriteJSON("},")

            End If
            If Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_b_3").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_3").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_3").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_3").Value) & ",")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_3").Value))
                WriteJSON("}")
                WriteJSON("},")

            End If
            If Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_b_2").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_2").Value) <> 0 Then

                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_2").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_2").Value) & ",")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_2").Value))
                WriteJSON("}")
                WriteJSON("},")

            End If
            If Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_b_1").Value) <> 0 Or _
                            Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or _
                        Val(rs.Fields("fig_9_1").Value) <> 0 Then


                ' Suffix 1 uses the key LossCFFromPrevYrToAY rather than the numbered pattern used
                ' by the other years.
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":" & """" & MdaDate(rs.Fields("fig_2_1").Value & "") & """" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_1").Value) & ",")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_1").Value))
                WriteJSON("}")
                WriteJSON("},")


            End If
            ' The four summary objects below are written whenever a row exists, even when all
            ' their figures are zero.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' The race-horse figure below is summed from the yearly columns rather than read from
            ' a total column. For example, fig_9_1 to fig_9_4 of 100, 0, 50 and 0 give 150, and
            ' suffixes 0 and 7 to 5 are left out. The other totals come straight from the *_tot
            ' columns.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_tot").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_tot").Value) & ",")
            ' The race-horse total here is the sum of the yearly fig_9 values written above.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & (Val(rs.Fields("fig_9_1").Value) + Val(rs.Fields("fig_9_2").Value) + Val(rs.Fields("fig_9_3").Value) + Val(rs.Fields("fig_9_4").Value)))
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' The SET columns use the same four keys as the other summaries, with the race-horse
            ' value read directly from fig_9_SET.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_SET").Value))
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' Suffix 8 is not part of the per-year blocks; it is written only here, under
            ' CurrentAYloss.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_8").Value))
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_cf").Value))
            WriteJSON("}")
            ' No comma here, because TotalLossCFSummary is the last member of ScheduleCFL.
            WriteJSON("}")
        End If
        ' The recordset is closed whether or not a row was found. The brace written next matches
        ' the one opened before the query.
        rs.Close()
        ' The trailing comma means another member of the enclosing object must be written after
        ' ScheduleCFL for the JSON to stay valid.
        WriteJSON("},")
        rs = Nothing
        rs1 = Nothing
        ' ======== Sch CFL - End ========


    End Sub

End Class

' Builds the "ScheduleCFL" member of a JSON document from the ret_cfloss row whose code matches
' Glcode, read over the shared con connection and written fragment by fragment through WriteJSON.
' Each year-suffixed group of columns becomes a CarryFwdLossDetail object, written only when one
' of its tested figures is nonzero. Fixed summary objects built from the _tot, _SET, _8 and _cf
' columns always follow these year objects. Fragments go out strictly in call order, so the caller
' must already have written whatever comes before this member.
Option Strict Off
Option Explicit On

Partial Public Class frmZALVERIX6
    Inherits System.Windows.Forms.Form

#Region "Method"

#Region "Method Schedule CFL JSON 2024"
    ''' <summary>
    ''' Columns are named fig_&lt;item&gt;_&lt;suffix&gt;. The suffix selects a year or a summary,
    ''' and the item letter selects the loss type. Each item letter maps to the same JSON key in
    ''' every block, so changing a key or a formula means repeating the change in each block below.
    ''' </summary>
    Private Sub SchCFLJSON2024()

        Dim rs As New ADODB.Recordset
        ' A client-side cursor opened as static makes RecordCount return the real row count. A
        ' server-side forward-only cursor can report -1, which would fail the RecordCount > 0 test
        ' and skip the row.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim rcfyl As New ADODB.Recordset
        rcfyl.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' The key and the opening brace are written before the query runs. If no row matches, the
        ' output is still "ScheduleCFL":{},.
        WriteJSON("""ScheduleCFL"":")
        WriteJSON("{")
        ' Glcode is trimmed and each single quote in it is doubled before it is spliced into the
        ' SQL string literal, so a code such as AB'1 is sent as 'AB''1'.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' Only the first matching row is read; any further rows with the same code are
            ' ignored.
            rs.MoveFirst()
            ' This block is written only when at least one of the _0 columns 7, 3, b, t, c or 9
            ' converts to nonzero through Val. fig_4_0 is not part of this test, so a row whose
            ' only nonzero _0 value is fig_4_0 produces no block.
            If Val(rs.Fields("fig_7_0").Value) <> 0 Or
               Val(rs.Fields("fig_3_0").Value) <> 0 Or
               Val(rs.Fields("fig_b_0").Value) <> 0 Or
               Val(rs.Fields("fig_t_0").Value) <> 0 Or
               Val(rs.Fields("fig_c_0").Value) <> 0 Or
               Val(rs.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev3rdYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                ' Appending an empty string turns a database Null into "" before MdaDate receives
                ' it, and the result is wrapped in quotes as a JSON string.
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_0").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_0").Value) & ",")
                ' In Visual Basic, subtraction binds tighter than &, so the three Val results are
                ' subtracted first and only the difference is concatenated. For example, fig_b_0 =
                ' 100000, fig_4_0 = 20000 and fig_7_0 = 5000 give 75000.
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                ' This key is always a literal zero; no column feeds it.
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                ' The same difference as BroughtFrwrdBusLoss is written again under this key, so
                ' the two values are equal in every block that writes both.
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_0").Value) & ",")
                ' This is the last member of the inner object, so it takes no trailing comma.
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' The comma after this closing brace separates the block from whatever follows.
                ' That works because the unconditional summary objects always come after the last
                ' year block.
                WriteJSON("},")
            End If
            ' Same pattern as the _0 block, reading the _7 columns under the
            ' LossCFFromPrev2ndYearFromAY key.
            If Val(rs.Fields("fig_7_7").Value) <> 0 Or
               Val(rs.Fields("fig_3_7").Value) <> 0 Or
               Val(rs.Fields("fig_b_7").Value) <> 0 Or
               Val(rs.Fields("fig_t_7").Value) <> 0 Or
               Val(rs.Fields("fig_c_7").Value) <> 0 Or
               Val(rs.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON("""LossCFFromPrev2ndYearFromAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_7").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_7").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_7").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Same pattern, reading the _6 columns under LossCFFromPrevYrToAY.
            If Val(rs.Fields("fig_7_6").Value) <> 0 Or
               Val(rs.Fields("fig_3_6").Value) <> 0 Or
               Val(rs.Fields("fig_b_6").Value) <> 0 Or
               Val(rs.Fields("fig_t_6").Value) <> 0 Or
               Val(rs.Fields("fig_c_6").Value) <> 0 Or
               Val(rs.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON("""LossCFFromPrevYrToAY"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_6").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_6").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_6").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Same pattern, reading the _5 columns under LossCFCurrentAssmntYear.
            If Val(rs.Fields("fig_7_5").Value) <> 0 Or
               Val(rs.Fields("fig_3_5").Value) <> 0 Or
               Val(rs.Fields("fig_b_5").Value) <> 0 Or
               Val(rs.Fields("fig_t_5").Value) <> 0 Or
               Val(rs.Fields("fig_c_5").Value) <> 0 Or
               Val(rs.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_5").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_5").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_5").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' From the _4 columns onward, each block also writes LossFrmSpecBusCF from fig_4 and
            ' OthSrcLossRaceHorseCF from fig_9. As a result, TotalLTCGPTILossCF gains a comma and
            ' OthSrcLossRaceHorseCF becomes the last member.
            If Val(rs.Fields("fig_7_4").Value) <> 0 Or
               Val(rs.Fields("fig_3_4").Value) <> 0 Or
               Val(rs.Fields("fig_b_4").Value) <> 0 Or
               Val(rs.Fields("fig_t_4").Value) <> 0 Or
               Val(rs.Fields("fig_c_4").Value) <> 0 Or
               Val(rs.Fields("fig_9_4").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2021"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_4").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_4").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                ' fig_4_4 is written here on its own and is also subtracted in the business-loss
                ' figure above. So BroughtFrwrdBusLoss, LossFrmSpecBusCF and LossFrmSpecifiedBusCF
                ' add back up to fig_b_4, as in 75000 + 20000 + 5000 = 100000.
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_4").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_4").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_4").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Reads the _3 columns under LossCFCurrentAssmntYear2022, with the same shape as the
            ' _4 block.
            If Val(rs.Fields("fig_7_3").Value) <> 0 Or
               Val(rs.Fields("fig_3_3").Value) <> 0 Or
               Val(rs.Fields("fig_b_3").Value) <> 0 Or
               Val(rs.Fields("fig_t_3").Value) <> 0 Or
               Val(rs.Fields("fig_c_3").Value) <> 0 Or
               Val(rs.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2022"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_3").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_3").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_3").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_3").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_3").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Reads the _2 columns under LossCFCurrentAssmntYear2023, with the same shape as the
            ' _4 block.
            If Val(rs.Fields("fig_7_2").Value) <> 0 Or
               Val(rs.Fields("fig_3_2").Value) <> 0 Or
               Val(rs.Fields("fig_3_2").Value) <> 0 Or
               Val(rs.Fields("fig_b_2").Value) <> 0 Or
               Val(rs.Fields("fig_t_2").Value) <> 0 Or
               Val(rs.Fields("fig_c_2").Value) <> 0 Or
               Val(rs.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2023"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_2").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_2").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_2").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_2").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_2").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' Reads the _1 columns under LossCFCurrentAssmntYear2024; this is the last of the
            ' conditional year blocks.
            If Val(rs.Fields("fig_7_1").Value) <> 0 Or
               Val(rs.Fields("fig_3_1").Value) <> 0 Or
               Val(rs.Fields("fig_b_1").Value) <> 0 Or
               Val(rs.Fields("fig_t_1").Value) <> 0 Or
               Val(rs.Fields("fig_c_1").Value) <> 0 Or
               Val(rs.Fields("fig_9_1").Value) <> 0 Then
                WriteJSON("""LossCFCurrentAssmntYear2024"":")
                WriteJSON("{")
                WriteJSON("""CarryFwdLossDetail"":")
                WriteJSON("{")
                WriteJSON("""DateOfFiling"":""" & MdaDate(rs.Fields("fig_2_1").Value & "") & """,")
                WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_1").Value) & ",")
                WriteJSON("""BroughtFrwrdBusLoss"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""AmtAdjAccOptTaxUs115BAA_115BA"":0" & ",")
                WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_1").Value) & ",")
                WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
                WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_1").Value) & ",")
                WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_1").Value) & ",")
                WriteJSON("""OthSrcLossRaceHorseCF"":" & Val(rs.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' From here on, the summary objects are written whenever the row exists, even if every
            ' year block above was skipped. None of these summary objects carries a DateOfFiling.
            WriteJSON("""TotalOfBFLossesEarlierYrs"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' Totals across the earlier years come from the _tot columns.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_tot").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_tot").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_tot").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_tot").Value) & ",")
            ' Val("0") is always 0, so in every summary object this key carries no column value.
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            WriteJSON("""AdjTotBFLossInBFLA"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            ' Adjusted totals come from the _SET columns; the business figure is again fig_b minus
            ' fig_4 minus fig_7.
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_SET").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_SET").Value) & ",")
            ' ADO looks up field names without regard to case, so fig_7_set reads the same column
            ' as fig_7_SET.
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_set").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_SET").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_SET").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")

            ' Current-year figures come from the _8 columns.
            WriteJSON("""CurrentAYloss"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' Every member of this object is written as the literal text 0, and no column is read.
            WriteJSON("""CurrentYearDistrUnitHolder"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & "0" & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & "0" & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & "0" & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & "0" & "")
            WriteJSON("}")
            WriteJSON("},")
            ' This object is built from the same _8 columns as CurrentAYloss, so the two objects
            ' always carry identical values.
            WriteJSON("""CurrentYearLossCF"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_8").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            WriteJSON("},")
            ' Carried-forward totals come from the _cf columns.
            WriteJSON("""TotalLossCFSummary"":")
            WriteJSON("{")
            WriteJSON("""LossSummaryDetail"":")
            WriteJSON("{")
            WriteJSON("""TotalHPPTILossCF"":" & Val(rs.Fields("fig_3_cf").Value) & ",")
            WriteJSON("""BroughtFrwdBusLossSetOffDrYr"":" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmSpecBusCF"":" & Val(rs.Fields("fig_4_cf").Value) & ",")
            WriteJSON("""LossFrmSpecifiedBusCF"":" & Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON("""LossFrmLifeInsBusUs115B"":0" & ",")
            WriteJSON("""TotalSTCGPTILossCF"":" & Val(rs.Fields("fig_t_cf").Value) & ",")
            WriteJSON("""TotalLTCGPTILossCF"":" & Val(rs.Fields("fig_c_cf").Value) & ",")
            WriteJSON("""OthSrcLossRaceHorseCF"":" & Val("0") & "")
            WriteJSON("}")
            ' No comma here, because TotalLossCFSummary is the last member inside ScheduleCFL.
            WriteJSON("}")
        End If
        ' The recordset is closed whether or not a row was found, since Open succeeded in both
        ' cases.
        rs.Close()
        ' Closes ScheduleCFL with a trailing comma, so the caller must write another member after
        ' this one before the enclosing object closes.
        WriteJSON("},")
        rs = Nothing
        rcfyl = Nothing
    End Sub
#End Region

#End Region

End Class

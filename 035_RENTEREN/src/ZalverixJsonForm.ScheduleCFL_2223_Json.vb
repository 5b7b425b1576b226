' Writes the ScheduleCFL section of a JSON document, built from one carry-forward loss row in the
' ret_cfloss table that matches the current Glcode. The row holds families of columns named
' fig_X_Y, where X picks the loss kind and Y picks the year or summary level. Each per-year object
' is written only when that year has a non-zero value, and the four summary objects follow
' whenever a row is found. All text goes out through WriteJSON in order, so the braces and commas
' placed here must line up with what the caller writes before and after this section.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Type
Imports System.Reflection.Assembly

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Emits the key and opening brace, reads the first matching row, writes up to eight year
    ''' objects in a fixed suffix order (_0, _7, _6, _5, _4, _3, _2, _1) and then four summary
    ''' objects, and finally closes the section with a trailing comma. When no row matches, the
    ''' output is just the key and an empty object followed by a comma.
    ''' </summary>
    Private Sub SchCFLJSON2223()
        Dim rs As New Recordset
        Dim RS1 As New Recordset
        ' A client-side cursor gives the real row count, and the RecordCount test further down
        ' relies on that count to decide whether any loss data exists.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        RS1.CursorLocation = CursorLocationEnum.adUseClient

        ' The key and opening brace are written before the query runs, so the section appears in
        ' the output even when the table holds no row for this code.
        WriteJSON(Chr(34) + "ScheduleCFL" + Chr(34) + ":")
        WriteJSON("{")
        ' Single quotes in the trimmed code are doubled so the value stays inside the SQL string
        ' literal. Only the first row returned is ever read.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' A year object is written only if at least one of the fig_7, fig_3, fig_b, fig_t,
            ' fig_c or fig_9 columns for that suffix is non-zero. The fig_2 date column and the
            ' fig_4 column are not part of this test. For example, a year that has only a filing
            ' date and all six tested values at zero produces no object.
            If Val(rs.Fields("fig_7_0").Value) <> 0 Or Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_b_0").Value) <> 0 Or Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or Val(rs.Fields("fig_9_0").Value) <> 0 Then
                WriteJSON(Chr(34) + "LossCFFromPrev5thYearFromAY" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                ' Appending an empty string turns the field into text before MdaDate formats it.
                ' The result is written between literal quote characters, so it becomes a JSON
                ' string and not a number.
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_0").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_0").Value) & ",")
                ' In VB the subtraction binds more tightly than the & operator, so the arithmetic
                ' is done before the result is joined into the text. For example, fig_b_0=100000,
                ' fig_4_0=20000 and fig_7_0=30000 give "BrtFwdBusLoss":50000. The same expression
                ' feeds BusLossOthThanSpecLossCF two lines below, so the two keys always carry
                ' equal values.
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                ' This amount is written as a fixed 0 in every year object. It is not read from
                ' the table.
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_0").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_0").Value) & ",")
                ' As the last member of the inner object, this value has no trailing comma. The
                ' closing brace comes on the next call.
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_0").Value) & "")
                WriteJSON("}")
                ' Each year object ends with "}," because at least the four summary objects always
                ' follow it. That keeps the comma valid no matter which year objects were skipped.
                WriteJSON("},")
            End If
            ' This block repeats the same layout for the suffix _7 columns and writes them under
            ' the next key in the sequence.
            If Val(rs.Fields("fig_7_7").Value) <> 0 Or Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_b_7").Value) <> 0 Or Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or Val(rs.Fields("fig_9_7").Value) <> 0 Then
                WriteJSON(Chr(34) + "LossCFFromPrev4thYearFromAY" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_7").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_7").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_7").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_7").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_7").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(rs.Fields("fig_7_6").Value) <> 0 Or Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_b_6").Value) <> 0 Or Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or Val(rs.Fields("fig_9_6").Value) <> 0 Then
                WriteJSON(Chr(34) + "LossCFFromPrev3rdYearFromAY" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_6").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_6").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_6").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_6").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_6").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(rs.Fields("fig_7_5").Value) <> 0 Or Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_b_5").Value) <> 0 Or Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or Val(rs.Fields("fig_9_5").Value) <> 0 Then
                WriteJSON(Chr(34) + "LossCFFromPrev2ndYearFromAY" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_5").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_5").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_5").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_5").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_5").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(rs.Fields("fig_7_4").Value) <> 0 Or Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_b_4").Value) <> 0 Or Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or Val(rs.Fields("fig_9_4").Value) <> 0 Then
                ' From suffix _4 onward, each year object carries two more members than the
                ' earlier ones. LossFrmSpecBusCF takes the raw fig_4 value, and
                ' OthSrcLossRaceHorseCF takes the fig_9 value.
                WriteJSON(Chr(34) + "LossCFFromPrevYrToAY" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_4").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_4").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_4").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_4").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_4").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_4").Value) & ",")
                ' In the longer layout, the fig_9 value is the last member, so it is the one
                ' written without a comma.
                WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_4").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            If Val(rs.Fields("fig_7_3").Value) <> 0 Or Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_b_3").Value) <> 0 Or Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or Val(rs.Fields("fig_9_3").Value) <> 0 Then
                WriteJSON(Chr(34) + "LossCFCurrentAssmntYear" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_3").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_3").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_3").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_3").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_3").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_3").Value) & ",")
                WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_3").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' This block covers the suffix _2 columns and is written with the longer layout that
            ' includes the fig_4 and fig_9 members.
            If Val(rs.Fields("fig_7_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_b_2").Value) <> 0 Or Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or Val(rs.Fields("fig_9_2").Value) <> 0 Then
                WriteJSON(Chr(34) + "LossCFCurrentAssmntYear2021" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_2").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_2").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_2").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_2").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_2").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_2").Value) & ",")
                WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_2").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            'LossCFCurrentAssmntYear2022
            If Val(rs.Fields("fig_7_1").Value) <> 0 Or Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_b_1").Value) <> 0 Or Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or Val(rs.Fields("fig_9_1").Value) <> 0 Then
                ' This block covers the suffix _1 columns, the last year object in the sequence.
                ' Its layout is the same as the _2 block, and it also ends with a comma because
                ' the summary objects follow.
                WriteJSON(Chr(34) + "LossCFCurrentAssmntYear2022" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "CarryFwdLossDetail" + Chr(34) + ":")
                WriteJSON("{")
                WriteJSON(Chr(34) + "DateOfFiling" + Chr(34) + ":" + Chr(34) + MdaDate(rs.Fields("fig_2_1").Value & "") & Chr(34) + ",")
                WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_1").Value) & ",")
                WriteJSON(Chr(34) + "BrtFwdBusLoss" + Chr(34) + ":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON(Chr(34) + "AdjustAccTax115BACAmt" + Chr(34) + ":" & 0 & ",")
                WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_1").Value) & ",")
                WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_1").Value) & ",")
                WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_1").Value) & ",")
                WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_1").Value) & ",")
                WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_1").Value) & "")
                WriteJSON("}")
                WriteJSON("},")
            End If
            ' The summary objects are written for any matching row, even when every year object
            ' was skipped. In that case they carry the values of the _tot, _SET, _8 and _cf
            ' columns, which may all be zero.
            WriteJSON(Chr(34) + "TotalOfBFLossesEarlierYrs" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "LossSummaryDetail" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_tot").Value) & ",")
            ' As in the year objects, this value is fig_b minus fig_4 minus fig_7, here taken from
            ' the _tot columns. For example, fig_b_tot=80000, fig_4_tot=5000 and fig_7_tot=15000
            ' give 60000. The summary objects have no BrtFwdBusLoss key and no DateOfFiling key.
            WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_tot").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_tot").Value) & ",")
            WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_tot").Value) & ",")
            WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_tot").Value) & ",")
            ' The race horse total in each summary block comes from the matching fig_9 column.
            WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_tot").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' This summary uses the _SET column family and follows the same seven-member layout as
            ' the _tot summary above.
            WriteJSON(Chr(34) + "AdjTotBFLossInBFLA" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "LossSummaryDetail" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_SET").Value) & ",")
            WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_SET").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_set").Value) & ",")
            WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_SET").Value) & ",")
            WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_SET").Value) & ",")
            WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_SET").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' This summary takes its values from the suffix _8 columns.
            WriteJSON(Chr(34) + "CurrentAYloss" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "LossSummaryDetail" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_8").Value) & ",")
            WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_8").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_8").Value) & ",")
            WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_8").Value) & ",")
            WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_8").Value) & ",")
            WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_8").Value) & "")
            WriteJSON("}")
            WriteJSON("},")
            ' The _cf summary is the last member of ScheduleCFL, so it ends with a plain brace and
            ' no comma.
            WriteJSON(Chr(34) + "TotalLossCFSummary" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "LossSummaryDetail" + Chr(34) + ":")
            WriteJSON("{")
            WriteJSON(Chr(34) + "TotalHPPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_3_cf").Value) & ",")
            WriteJSON(Chr(34) + "BusLossOthThanSpecLossCF" + Chr(34) + ":" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_4_cf").Value) & ",")
            WriteJSON(Chr(34) + "LossFrmSpecifiedBusCF" + Chr(34) + ":" & Val(rs.Fields("fig_7_cf").Value) & ",")
            WriteJSON(Chr(34) + "TotalSTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_t_cf").Value) & ",")
            WriteJSON(Chr(34) + "TotalLTCGPTILossCF" + Chr(34) + ":" & Val(rs.Fields("fig_c_cf").Value) & ",")
            WriteJSON(Chr(34) + "OthSrcLossRaceHorseCF" + Chr(34) + ":" & Val(rs.Fields("fig_9_cf").Value) & "")
            WriteJSON("}")
            ' This brace closes TotalLossCFSummary. The ScheduleCFL object itself is closed after
            ' the record set is released.
            WriteJSON("}")
        End If
        ' The record set is closed on both paths, whether or not a row was found, and before the
        ' section is closed.
        rs.Close()
        ' This brace closes the ScheduleCFL object opened at the start. The trailing comma means
        ' the caller must write another member after this section before closing the enclosing
        ' object.
        WriteJSON("},")
        rs = Nothing
        RS1 = Nothing
    End Sub

End Class

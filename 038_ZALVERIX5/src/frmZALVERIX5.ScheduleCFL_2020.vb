' Appends a ScheduleCFL XML fragment about carried-forward losses to the file named by ClientPath
' plus "_Dup". The data comes from one row of the ret_cfloss table, chosen by the form's Glcode
' through the shared connection con. The single method opens the file in append mode, runs the
' query and writes each element as a plain text line through a StreamWriter, with no XML library
' involved. Eight optional year blocks come first, each written only when at least one of its
' amounts is non-zero. Seven summary blocks follow and are always written once a row exists.
' Column names follow a fig_<item>_<slot> pattern, and each block reads the same item letters with
' a different slot suffix.
Imports System.IO
Partial Public Class frmZALVERIX5
    ''' <summary>
    ''' Nothing is returned; the result is the text appended to the file, which is opened and closed
    ''' inside this call, so each call adds at most one ScheduleCFL element.
    ''' </summary>
    Public Sub ScheduleCFL_Details_2020(ByRef das As DataSet)
        ' FileMode.Append creates the file when it is absent and writes after any existing
        ' content, so earlier text is kept; calling this twice for the same Glcode writes the
        ' schedule twice.
        Dim fs As New FileStream(ClientPath & "_Dup", FileMode.Append)
        ' The writer buffers text over fs, so nothing is certain to reach the file until sw.Close
        ' at the end of the method.
        Dim sw As New StreamWriter(fs)
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount hold the real row count. A server-side cursor can
        ' report -1, and the test below would then skip the whole schedule.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and each single quote is doubled before it is placed inside the quoted
        ' SQL literal, so a code such as AB'7 becomes AB''7 and stays one literal. Every fig_
        ' column read below must exist in this table, or the Fields lookup fails.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching row nothing is written, but the recordset and writer are still closed
        ' below, and the file is left as it was, apart from being created if it was absent.
        If rs.RecordCount > 0 Then
            ' Only this row is read; if several rows share the code, the others are ignored, and
            ' with no ORDER BY the choice of row is up to the database.
            rs.MoveFirst()
            sw.WriteLine("<ScheduleCFL>")

            ' This block is written only when any of seven slot _0 amounts is non-zero. fig_9_0
            ' takes part in the test but is never written, so a non-zero fig_9_0 alone still
            ' produces a block whose written amounts are all zero. The blocks then walk the slots
            ' downward: _7 sixth, _6 fifth, _5 fourth, _4 third, _3 second, _2 previous year and
            ' _1 current year.
            If (Val(rs.Fields("fig_7_0").Value) <> 0) Or (Val(rs.Fields("fig_3_0").Value) <> 0) Or (Val(rs.Fields("fig_b_0").Value) <> 0) Or (Val(rs.Fields("fig_4_0").Value) <> 0) Or (Val(rs.Fields("fig_t_0").Value) <> 0) Or (Val(rs.Fields("fig_c_0").Value) <> 0) Or (Val(rs.Fields("fig_9_0").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrev7thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                ' Appending an empty string turns a Null date field into "" before MdaDate sees
                ' it, so a block with no filing date passes an empty string instead of a Null
                ' value.
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_0").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_0").Value) & "</HPLossCF>")
                ' The PTI part is fixed at 0, so TotalHPPTILossCF on the next line always equals
                ' HPLossCF from fig_3.
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_0").Value) & "</TotalHPPTILossCF>")
                ' Arithmetic binds tighter than & in Visual Basic, so the subtraction runs first
                ' and only its result becomes text. The value is fig_b less fig_4 and fig_7; for
                ' example 150000, 30000 and 20000 give 100000. If fig_4 plus fig_7 exceeds fig_b,
                ' a negative number is written.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & "</BusLossOthThanSpecLossCF>")
                ' fig_7 is written here on its own and is also deducted in the line above, so the
                ' two elements together never count it twice.
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_0").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_0").Value) & "</STCGLossCF>")
                ' The literal 0 is joined as text, giving the same output as the fixed zeros in
                ' the neighbouring lines.
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                ' As with house property, the STCG total repeats fig_t because its PTI part is
                ' always 0.
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_0").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_0").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                ' The LTCG total likewise repeats fig_c, since LTCGPTILossCF above is fixed at 0.
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_0").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev7thYearFromAY>")
            End If

            ' This block has the same layout as the seventh-year block but reads slot _7. Like the
            ' two blocks after it, it writes fig_4 only as a deduction inside
            ' BusLossOthThanSpecLossCF and has no LossFrmSpecBusCF or OthSrcLossRaceHorseCF
            ' element.
            If (Val(rs.Fields("fig_7_7").Value) <> 0) Or (Val(rs.Fields("fig_3_7").Value) <> 0) Or (Val(rs.Fields("fig_b_7").Value) <> 0) Or (Val(rs.Fields("fig_4_7").Value) <> 0) Or (Val(rs.Fields("fig_t_7").Value) <> 0) Or (Val(rs.Fields("fig_c_7").Value) <> 0) Or (Val(rs.Fields("fig_9_7").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrev6thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_7").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_7").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_7").Value) & "</TotalHPPTILossCF>")
                ' Same subtraction with slot _7: fig_b_7 less fig_4_7 and fig_7_7.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_7").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_7").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_7").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_7").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_7").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev6thYearFromAY>")
            End If

            ' Slot _6 feeds the fifth-year element; the test and the element list match the two
            ' blocks above.
            If (Val(rs.Fields("fig_7_6").Value) <> 0) Or (Val(rs.Fields("fig_3_6").Value) <> 0) Or (Val(rs.Fields("fig_b_6").Value) <> 0) Or (Val(rs.Fields("fig_4_6").Value) <> 0) Or (Val(rs.Fields("fig_t_6").Value) <> 0) Or (Val(rs.Fields("fig_c_6").Value) <> 0) Or (Val(rs.Fields("fig_9_6").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrev5thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_6").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_6").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_6").Value) & "</TotalHPPTILossCF>")
                ' Same subtraction for slot _6.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_6").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_6").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_6").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_6").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_6").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev5thYearFromAY>")
            End If

            ' Slot _5 feeds the fourth-year element, the last block without LossFrmSpecBusCF and
            ' the race-horse element.
            If (Val(rs.Fields("fig_7_5").Value) <> 0) Or (Val(rs.Fields("fig_3_5").Value) <> 0) Or (Val(rs.Fields("fig_b_5").Value) <> 0) Or (Val(rs.Fields("fig_4_5").Value) <> 0) Or (Val(rs.Fields("fig_t_5").Value) <> 0) Or (Val(rs.Fields("fig_c_5").Value) <> 0) Or (Val(rs.Fields("fig_9_5").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrev4thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_5").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_5").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_5").Value) & "</TotalHPPTILossCF>")
                ' Same subtraction for slot _5.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_5").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_5").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_5").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_5").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_5").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev4thYearFromAY>")
            End If

            ' Slot _4 feeds the third-year element. From this block down to the current year, the
            ' detail also carries LossFrmSpecBusCF from fig_4 and a fixed-zero
            ' OthSrcLossRaceHorseCF, so its element list is longer than in the four older blocks.
            If (Val(rs.Fields("fig_7_4").Value) <> 0) Or (Val(rs.Fields("fig_3_4").Value) <> 0) Or (Val(rs.Fields("fig_b_4").Value) <> 0) Or (Val(rs.Fields("fig_4_4").Value) <> 0) Or (Val(rs.Fields("fig_t_4").Value) <> 0) Or (Val(rs.Fields("fig_c_4").Value) <> 0) Or (Val(rs.Fields("fig_9_4").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrev3rdYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_4").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_4").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_4").Value) & "</TotalHPPTILossCF>")
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & "</BusLossOthThanSpecLossCF>")
                ' fig_4 now appears both as its own element and as a deduction above, so the three
                ' business elements add back to fig_b; for example 90000, 10000 and 5000 give
                ' 75000 + 10000 + 5000 = 90000.
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_4").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_4").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_4").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_4").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_4").Value) & "</TotalLTCGPTILossCF>")
                ' The race-horse loss is always written as 0; no column feeds it.
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev3rdYearFromAY>")
            End If

            ' Slot _3 feeds the second-year element, with the longer element list.
            If (Val(rs.Fields("fig_7_3").Value) <> 0) Or (Val(rs.Fields("fig_3_3").Value) <> 0) Or (Val(rs.Fields("fig_b_3").Value) <> 0) Or (Val(rs.Fields("fig_4_3").Value) <> 0) Or (Val(rs.Fields("fig_t_3").Value) <> 0) Or (Val(rs.Fields("fig_c_3").Value) <> 0) Or (Val(rs.Fields("fig_9_3").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrev2ndYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_3").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_3").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_3").Value) & "</TotalHPPTILossCF>")
                ' Same subtraction for slot _3.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_3").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_3").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_3").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_3").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_3").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev2ndYearFromAY>")
            End If

            ' Slot _2 feeds the previous-year element, which uses a different tag naming pattern
            ' from the numbered years.
            If (Val(rs.Fields("fig_7_2").Value) <> 0) Or (Val(rs.Fields("fig_3_2").Value) <> 0) Or (Val(rs.Fields("fig_b_2").Value) <> 0) Or (Val(rs.Fields("fig_4_2").Value) <> 0) Or (Val(rs.Fields("fig_t_2").Value) <> 0) Or (Val(rs.Fields("fig_c_2").Value) <> 0) Or (Val(rs.Fields("fig_9_2").Value) <> 0) Then
                sw.WriteLine("<LossCFFromPrevYrToAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_2").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_2").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_2").Value) & "</TotalHPPTILossCF>")
                ' Same subtraction for slot _2.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_2").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_2").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_2").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_2").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_2").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrevYrToAY>")
            End If

            ' Slot _1 feeds the current-year element. It is still governed by the non-zero test,
            ' unlike CurrentAYloss below, which reads slot _8.
            If (Val(rs.Fields("fig_7_1").Value) <> 0) Or (Val(rs.Fields("fig_3_1").Value) <> 0) Or (Val(rs.Fields("fig_b_1").Value) <> 0) Or (Val(rs.Fields("fig_4_1").Value) <> 0) Or (Val(rs.Fields("fig_t_1").Value) <> 0) Or (Val(rs.Fields("fig_c_1").Value) <> 0) Or (Val(rs.Fields("fig_9_1").Value) <> 0) Then
                sw.WriteLine("<LossCFCurrentAssmntYear>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_1").Value & "") & "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_1").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_1").Value) & "</TotalHPPTILossCF>")
                ' Same subtraction for slot _1.
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_1").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                sw.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_1").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_1").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_1").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_1").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFCurrentAssmntYear>")
            End If

            ' From here on, every summary block is written without any test, even when all its
            ' amounts are zero, and none carries a DateOfFiling. This one reads the _tot columns
            ' and has only the total elements, not the base HPLossCF, STCGLossCF or LTCGLossCF.
            sw.WriteLine("<TotalOfBFLossesEarlierYrs>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            ' Same fig_b less fig_4 less fig_7 rule, applied to the _tot columns.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</TotalOfBFLossesEarlierYrs>")

            ' The unit-holder distribution is all fixed zeros and has only four elements, with no
            ' business lines.
            sw.WriteLine("<LossDistributedUnitHolder>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</LossDistributedUnitHolder>")

            ' This block writes exactly the same _tot values as TotalOfBFLossesEarlierYrs, so a
            ' change to one should be made to the other, or the two blocks will disagree.
            sw.WriteLine("<BalanceAvlTotalOfEarlierYr>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            ' Same _tot subtraction as in the earlier totals block.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</BalanceAvlTotalOfEarlierYr>")

            ' The adjustment block reads the _SET columns, using the same business subtraction
            ' pattern as the other summaries.
            sw.WriteLine("<AdjTotBFLossInBFLA>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_SET").Value) & "</TotalHPPTILossCF>")
            ' For example fig_b_SET 40000, fig_4_SET 5000 and fig_7_SET 0 give 35000.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_SET").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_set").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_SET").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_SET").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</AdjTotBFLossInBFLA>")

            ' The current-year loss reads slot _8, which no conditional year block uses.
            sw.WriteLine("<CurrentAYloss>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_8").Value) & "</TotalHPPTILossCF>")
            ' Same subtraction for slot _8.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_8").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_8").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_8").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_8").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</CurrentAYloss>")

            ' The carried-forward summary reads the _cf columns in the same element order as the
            ' other summary blocks.
            sw.WriteLine("<TotalLossCFSummary>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_cf").Value) & "</TotalHPPTILossCF>")
            ' Same subtraction for the _cf columns.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_cf").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_cf").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_cf").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_cf").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</TotalLossCFSummary>")

            ' Fixed zeros with the same four elements as LossDistributedUnitHolder.
            sw.WriteLine("<CurrentYearDistrUnitHolder>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</CurrentYearDistrUnitHolder>")

            ' The closing tag sits inside the same If as the opening tag, so the two are always
            ' written as a pair or not at all.
            sw.WriteLine("</ScheduleCFL>")
        End If
        ' This runs whether or not a row was found and releases the recordset before the writer is
        ' closed.
        rs.Close()
        rs = Nothing
        ' Closing the writer flushes the buffered XML to the file and also closes fs; without it,
        ' text still in the buffer may never reach the file.
        sw.Close()
    End Sub

End Class

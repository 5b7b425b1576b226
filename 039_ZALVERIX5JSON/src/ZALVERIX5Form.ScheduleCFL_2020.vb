' Appends the ScheduleCFL section as text lines of XML elements to the file at ClientPath &
' "_Dup", with every figure taken from the first ret_cfloss row whose code matches Glcode over the
' connection con. The single routine opens the file and queries the row. It then writes eight year
' blocks, each only when one of its tested columns is non-zero, followed by seven summary sections
' that are written whenever a row exists. Finally it closes the recordset and the file. Column
' names follow fig_<kind>_<suffix>, where the suffix selects a year (0 to 7) or a summary (tot,
' SET, 8, cf). Callers must open con and set Glcode and ClientPath first. Because the file is
' appended, anything written earlier to the same path stays ahead of this section.
Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The only result is text appended to the file. With no matching row the file is opened and
    ''' closed but gains no text, and with several matching rows only the first one is written.
    ''' </summary>
    Sub ScheduleCFL_Details_2020(ByRef das As DataSet)
        ' FileMode.Append creates the file when it is absent and positions writes at its end, so
        ' each call adds to what earlier calls wrote; running the routine twice for the same code
        ' writes two ScheduleCFL sections.
        Dim Format1 As System.IO.FileStream = New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        ' The writer wraps the file stream with the default UTF-8 encoding and buffers lines,
        ' which reach disk when the buffer fills or at Format.Close at the end; that call also
        ' closes Format1.
        Dim Format As System.IO.StreamWriter = New System.IO.StreamWriter(Format1)
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount report the real number of rows, which the check
        ' below depends on; a forward-only server cursor can report -1, which would fail the > 0
        ' test and skip the whole section.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and each single quote is doubled before it goes inside the quoted
        ' literal, so a code such as O'K becomes 'O''K' in the SQL text. Every column is fetched
        ' because the sections below read fig_ columns with many suffixes.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' This guard alone decides whether anything is written; even the opening ScheduleCFL tag
        ' depends on a row existing.
        If rs.RecordCount > 0 Then
            ' Every read below uses this first row; the cursor is not moved again before Close.
            rs.MoveFirst()

            ' Pairs with the closing tag written just before End If. Elements are emitted in a
            ' fixed sequence, so a new element must be placed at the same relative position in
            ' every block that carries it.
            Format.WriteLine("<ScheduleCFL>")
            ' Year blocks are written oldest first: suffix 0 feeds the 7th-year block, suffixes 7,
            ' 6, 5, 4, 3 and 2 feed the 6th through the immediately previous year, and suffix 1
            ' feeds the current year. A block appears when any of seven columns with its suffix is
            ' non-zero. fig_9 counts in the test but is never written, and fig_2, the date, is not
            ' tested. Or does not short-circuit, so all seven fields must exist even when the
            ' first one is non-zero.
            If Val(rs.Fields("fig_7_0").Value) <> 0 Or Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_b_0").Value) <> 0 Or Val(rs.Fields("fig_4_0").Value) <> 0 Or Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or Val(rs.Fields("fig_9_0").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrev7thYearFromAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                ' An empty string is appended to fig_2_0 before it reaches MdaDate, so MdaDate is
                ' given the field's value as a string.
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_0").Value & "") & "</DateOfFiling>")
                ' The HP figure is written twice, as HPLossCF and as TotalHPPTILossCF, because the
                ' PTI part is fixed at 0 on the next line, so the total always equals the plain
                ' loss; the STCG and LTCG groups below follow the same pattern.
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_0").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_0").Value) & "</TotalHPPTILossCF>")
                ' & binds more loosely than -, so the three Val results are subtracted before
                ' concatenation: fig_b 50000, fig_4 8000 and fig_7 2000 write 40000. When fig_4
                ' and fig_7 together exceed fig_b, the element holds a negative number.
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value) - Val(rs.Fields("fig_7_0").Value) & "</BusLossOthThanSpecLossCF>")
                ' In the four oldest blocks (suffixes 0, 7, 6 and 5), fig_4 is subtracted above
                ' but never written as an element of its own; the newer blocks add
                ' LossFrmSpecBusCF for it.
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_0").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_0").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_0").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_0").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_0").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrev7thYearFromAY>")
            End If
            ' Same template as the suffix-0 block, but with suffix 7. The blocks for suffixes 0,
            ' 7, 6 and 5 share an identical element list, so a change to one of them has to be
            ' repeated in the other three.
            If Val(rs.Fields("fig_7_7").Value) <> 0 Or Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_b_7").Value) <> 0 Or Val(rs.Fields("fig_4_7").Value) <> 0 Or Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or Val(rs.Fields("fig_9_7").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrev6thYearFromAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_7").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_7").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_7").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value) - Val(rs.Fields("fig_7_7").Value) & "</BusLossOthThanSpecLossCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_7").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_7").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_7").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_7").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_7").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrev6thYearFromAY>")
            End If
            ' Suffix 6 feeds the 5th previous year. The block is skipped entirely when all seven
            ' tested columns are zero; for example, a year with only a date in fig_2_6 produces
            ' nothing.
            If Val(rs.Fields("fig_7_6").Value) <> 0 Or Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_b_6").Value) <> 0 Or Val(rs.Fields("fig_4_6").Value) <> 0 Or Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or Val(rs.Fields("fig_9_6").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrev5thYearFromAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_6").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_6").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_6").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value) - Val(rs.Fields("fig_7_6").Value) & "</BusLossOthThanSpecLossCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_6").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_6").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_6").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_6").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_6").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrev5thYearFromAY>")
            End If
            ' Suffix 5 feeds the 4th previous year; this is the last block without the
            ' LossFrmSpecBusCF and OthSrcLossRaceHorseCF elements.
            If Val(rs.Fields("fig_7_5").Value) <> 0 Or Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_b_5").Value) <> 0 Or Val(rs.Fields("fig_4_5").Value) <> 0 Or Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or Val(rs.Fields("fig_9_5").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrev4thYearFromAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_5").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_5").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_5").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value) - Val(rs.Fields("fig_7_5").Value) & "</BusLossOthThanSpecLossCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_5").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_5").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_5").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_5").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_5").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrev4thYearFromAY>")
            End If
            ' From suffix 4 onward, each year block carries two extra elements: LossFrmSpecBusCF
            ' from fig_4, and a constant-zero OthSrcLossRaceHorseCF after the LTCG totals.
            If Val(rs.Fields("fig_7_4").Value) <> 0 Or Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_b_4").Value) <> 0 Or Val(rs.Fields("fig_4_4").Value) <> 0 Or Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or Val(rs.Fields("fig_9_4").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrev3rdYearFromAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_4").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_4").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_4").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value) - Val(rs.Fields("fig_7_4").Value) & "</BusLossOthThanSpecLossCF>")
                ' Placed between the business-loss remainder and the specified-business loss, so
                ' the three business elements add back up to fig_b: remainder + fig_4 + fig_7.
                Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_4").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_4").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_4").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_4").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_4").Value) & "</TotalLTCGPTILossCF>")
                ' Always 0, because no column is read for it; it is the last element before the
                ' block closes.
                Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrev3rdYearFromAY>")
            End If
            ' Suffix 3 feeds the 2nd previous year, using the extended element list that starts
            ' with suffix 4.
            If Val(rs.Fields("fig_7_3").Value) <> 0 Or Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_b_3").Value) <> 0 Or Val(rs.Fields("fig_4_3").Value) <> 0 Or Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or Val(rs.Fields("fig_9_3").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrev2ndYearFromAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_3").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_3").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_3").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value) - Val(rs.Fields("fig_7_3").Value) & "</BusLossOthThanSpecLossCF>")
                Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_3").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_3").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_3").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_3").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_3").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrev2ndYearFromAY>")
            End If
            ' Suffix 2 is the year immediately before the current one, and its tag name breaks the
            ' ordinal pattern of the older blocks.
            If Val(rs.Fields("fig_7_2").Value) <> 0 Or Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_b_2").Value) <> 0 Or Val(rs.Fields("fig_4_2").Value) <> 0 Or Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or Val(rs.Fields("fig_9_2").Value) <> 0 Then
                Format.WriteLine("<LossCFFromPrevYrToAY>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_2").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_2").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_2").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value) - Val(rs.Fields("fig_7_2").Value) & "</BusLossOthThanSpecLossCF>")
                Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_2").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_2").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_2").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_2").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_2").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFFromPrevYrToAY>")
            End If
            ' Suffix 1 feeds the current-year block, the last of the eight conditional year
            ' blocks; every section after it is written without any test.
            If Val(rs.Fields("fig_7_1").Value) <> 0 Or Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_b_1").Value) <> 0 Or Val(rs.Fields("fig_4_1").Value) <> 0 Or Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or Val(rs.Fields("fig_9_1").Value) <> 0 Then
                Format.WriteLine("<LossCFCurrentAssmntYear>")
                Format.WriteLine("<CarryFwdLossDetail>")
                Format.WriteLine("<DateOfFiling>" & MdaDate(rs.Fields("fig_2_1").Value & "") & "</DateOfFiling>")
                Format.WriteLine("<HPLossCF>" & Val(rs.Fields("fig_3_1").Value) & "</HPLossCF>")
                Format.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_1").Value) & "</TotalHPPTILossCF>")
                Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value) - Val(rs.Fields("fig_7_1").Value) & "</BusLossOthThanSpecLossCF>")
                Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>")
                Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_1").Value) & "</LossFrmSpecifiedBusCF>")
                Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
                Format.WriteLine("<STCGLossCF>" & Val(rs.Fields("fig_t_1").Value) & "</STCGLossCF>")
                Format.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_1").Value) & "</TotalSTCGPTILossCF>")
                Format.WriteLine("<LTCGLossCF>" & Val(rs.Fields("fig_c_1").Value) & "</LTCGLossCF>")
                Format.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_1").Value) & "</TotalLTCGPTILossCF>")
                Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                Format.WriteLine("</CarryFwdLossDetail>")
                Format.WriteLine("</LossCFCurrentAssmntYear>")
            End If
            ' Summary sections use LossSummaryDetail, which has no DateOfFiling and no split HP,
            ' STCG or LTCG elements, only their totals. They are written even when every year
            ' block was skipped, and then carry whatever the summary columns hold.
            Format.WriteLine("<TotalOfBFLossesEarlierYrs>")
            Format.WriteLine("<LossSummaryDetail>")
            ' The _tot columns are read as stored rather than summed from the year blocks, so
            ' whether they agree with the per-year figures depends on how ret_cfloss was filled.
            Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            ' Same remainder rule as the year blocks: fig_b_tot minus fig_4_tot minus fig_7_tot.
            Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & "</BusLossOthThanSpecLossCF>")
            Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</TotalOfBFLossesEarlierYrs>")
            ' Every figure in this section is a fixed 0, and no column is read for it.
            Format.WriteLine("<LossDistributedUnitHolder>")
            Format.WriteLine("<LossSummaryDetail>")
            Format.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
            Format.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</LossDistributedUnitHolder>")
            ' Repeats the _tot values of TotalOfBFLossesEarlierYrs exactly, so both sections
            ' always hold identical figures; changing the source of one leaves the other as it is.
            Format.WriteLine("<BalanceAvlTotalOfEarlierYr>")
            Format.WriteLine("<LossSummaryDetail>")
            Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value) - Val(rs.Fields("fig_7_tot").Value) & "</BusLossOthThanSpecLossCF>")
            Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</BalanceAvlTotalOfEarlierYr>")
            ' Reads the _SET column family, which no other section uses; the business remainder is
            ' derived the same way as elsewhere.
            Format.WriteLine("<AdjTotBFLossInBFLA>")
            Format.WriteLine("<LossSummaryDetail>")
            Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_SET").Value) & "</TotalHPPTILossCF>")
            Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value) - Val(rs.Fields("fig_7_SET").Value) & "</BusLossOthThanSpecLossCF>")
            Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_SET").Value) & "</LossFrmSpecBusCF>")
            Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_set").Value) & "</LossFrmSpecifiedBusCF>")
            Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_SET").Value) & "</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_SET").Value) & "</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</AdjTotBFLossInBFLA>")
            ' Suffix 8 supplies the current-year loss summary; unlike the suffix-1 year block, it
            ' is written without any non-zero test.
            Format.WriteLine("<CurrentAYloss>")
            Format.WriteLine("<LossSummaryDetail>")
            Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_8").Value) & "</TotalHPPTILossCF>")
            Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value) - Val(rs.Fields("fig_7_8").Value) & "</BusLossOthThanSpecLossCF>")
            Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_8").Value) & "</LossFrmSpecBusCF>")
            Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_8").Value) & "</LossFrmSpecifiedBusCF>")
            Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_8").Value) & "</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_8").Value) & "</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</CurrentAYloss>")
            ' The _cf columns supply the total carried forward; like the other summaries, they are
            ' taken as stored and not added up from the sections above.
            Format.WriteLine("<TotalLossCFSummary>")
            Format.WriteLine("<LossSummaryDetail>")
            Format.WriteLine("<TotalHPPTILossCF>" & Val(rs.Fields("fig_3_cf").Value) & "</TotalHPPTILossCF>")
            Format.WriteLine("<BusLossOthThanSpecLossCF>" & Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value) - Val(rs.Fields("fig_7_cf").Value) & "</BusLossOthThanSpecLossCF>")
            Format.WriteLine("<LossFrmSpecBusCF>" & Val(rs.Fields("fig_4_cf").Value) & "</LossFrmSpecBusCF>")
            Format.WriteLine("<LossFrmSpecifiedBusCF>" & Val(rs.Fields("fig_7_cf").Value) & "</LossFrmSpecifiedBusCF>")
            Format.WriteLine("<LossFrmLifeInsBusUs115B>0</LossFrmLifeInsBusUs115B>")
            Format.WriteLine("<TotalSTCGPTILossCF>" & Val(rs.Fields("fig_t_cf").Value) & "</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>" & Val(rs.Fields("fig_c_cf").Value) & "</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</TotalLossCFSummary>")
            ' Another all-zero section, with the same four elements as LossDistributedUnitHolder.
            Format.WriteLine("<CurrentYearDistrUnitHolder>")
            Format.WriteLine("<LossSummaryDetail>")
            Format.WriteLine("<TotalHPPTILossCF>0</TotalHPPTILossCF>")
            Format.WriteLine("<TotalSTCGPTILossCF>0</TotalSTCGPTILossCF>")
            Format.WriteLine("<TotalLTCGPTILossCF>0</TotalLTCGPTILossCF>")
            Format.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            Format.WriteLine("</LossSummaryDetail>")
            Format.WriteLine("</CurrentYearDistrUnitHolder>")
            ' Closes the section opened before the year blocks; nothing else is written inside the
            ' If after it.
            Format.WriteLine("</ScheduleCFL>")
        End If

        ' Runs whether or not a row was found, releasing the client-side copy of the result before
        ' the file is closed.
        rs.Close()
        rs = Nothing
        ' Closing the writer flushes the buffered lines and also closes Format1, so the file
        ' handle is released and a later append to the same path follows all the text written
        ' here.
        Format.Close()
    End Sub
End Class

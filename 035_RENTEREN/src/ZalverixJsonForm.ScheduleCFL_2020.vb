' Builds the ScheduleCFL section of an XML return from one row of the ret_cfloss table and appends
' it as plain text to a file. The single method looks up the row by the form's Glcode through the
' shared ADODB connection con. It then writes up to eight per-year CarryFwdLossDetail blocks, each
' only when its columns hold a nonzero figure, followed by four summary blocks that are written
' whenever a row exists. Every column name joins a figure letter or digit (3, b, 4, 7, t, c, 9, 2)
' with a suffix that picks the year or summary row, so each block reads the same pattern with a
' different suffix. Because the file is opened for appending, whatever it held before the call
' stays in front of this fragment.
#Region "Imports"
Imports System.IO
Imports ADODB
#End Region

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads three form-level values: Glcode picks the row, con runs the query and ClientPath names
    ''' the output file, so all three must be set before the call. When no row matches, the file is
    ''' still opened, or created empty if absent, and then closed with no text added.
    ''' </summary>
    Public Sub ScheduleCFL_Details_2020(ByRef das As DataSet)
        ' FileMode.Append creates the file if it does not exist and positions writes at its end,
        ' so repeated calls add further ScheduleCFL fragments rather than replacing earlier ones.
        ' A stream opened this way can only be written, not read.
        Dim mystream As New FileStream(ClientPath & "_Dup", FileMode.Append)
        ' StreamWriter buffers text and, with no encoding given, writes UTF-8. Text reaches the
        ' disk only when the buffer fills or when the writer is closed in the Finally block.
        Dim sw As New StreamWriter(mystream)
        Try

        Dim RsXML As New Recordset
        ' A client-side cursor fetches the whole result into memory, which is what lets
        ' RecordCount below report the real number of rows instead of -1.
        RsXML.CursorLocation = CursorLocationEnum.adUseClient
        Dim CmdXML As New Command
        CmdXML.ActiveConnection = con
        ' The ? placeholder is filled by position from the single parameter appended next, so the
        ' code value is passed as data and is not spliced into the SQL text.
        CmdXML.CommandText = "select * from ret_cfloss where code = ?"
        ' The parameter is declared as a varchar of up to 255 characters, and Glcode is trimmed
        ' first so that leading or trailing spaces on the form value do not stop it matching the
        ' stored code.
        CmdXML.Parameters.Append(CmdXML.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' The static cursor and optimistic lock open the recordset as a scrollable snapshot. The
        ' method only reads fields from it and never updates them.
        RsXML.Open(CmdXML, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        ' Only the first row is used. If several rows share the code, the query has no ORDER BY,
        ' so which of them is written is left to the database.
        If RsXML.RecordCount > 0 Then
            RsXML.MoveFirst()
            ' The opening and closing ScheduleCFL tags are written only inside this branch, so
            ' when no row matches no tags at all reach the file.
            sw.WriteLine("<ScheduleCFL>")

            ' The suffix _0 feeds the 7th-year block. The block is skipped when all seven figures
            ' give zero through Val. Because the condition uses And, which does not short-circuit,
            ' all seven fields are read every time. fig_9_0 takes part in the test but is not
            ' written, so a row where only fig_9_0 is nonzero still produces a block whose written
            ' figures are all zero.
            If Not (Val(RsXML.Fields("fig_7_0").Value) = 0 And Val(RsXML.Fields("fig_3_0").Value) = 0 And Val(RsXML.Fields("fig_b_0").Value) = 0 And Val(RsXML.Fields("fig_4_0").Value) = 0 _
                And Val(RsXML.Fields("fig_t_0").Value) = 0 And Val(RsXML.Fields("fig_c_0").Value) = 0 And Val(RsXML.Fields("fig_9_0").Value) = 0) Then
                sw.WriteLine("<LossCFFromPrev7thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                ' Appending an empty string turns the field value into a string before MdaDate
                ' receives it. The result is used as the DateOfFiling text without further checks.
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_0").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_0").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                ' The PTI part is written as a fixed 0, so each Total...PTILossCF equals its plain
                ' loss figure. For example, fig_3_0 = 12000 gives 12000 in both HPLossCF and
                ' TotalHPPTILossCF.
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_0").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_0").Value) - Val(RsXML.Fields("fig_4_0").Value) - Val(RsXML.Fields("fig_7_0").Value)) & "</BusLossOthThanSpecLossCF>")
                ' fig_7 is written here on its own and was also subtracted from fig_b in the line
                ' above. With fig_b_0 = 50000, fig_4_0 = 10000 and fig_7_0 = 5000,
                ' BusLossOthThanSpecLossCF is 35000. If the parts exceed fig_b the difference is
                ' negative and is written unchanged, for example 1000 − 0 − 3000 gives −2000.
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_0").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_0").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_0").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_0").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_0").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev7thYearFromAY>")
            End If

            ' Suffixes run opposite to the year numbers in the tags: _7 feeds the 6th year, _6 the
            ' 5th, _5 the 4th, _4 the 3rd, _3 the 2nd, _2 the previous year and _1 the current
            ' year. When adding or moving a block, match the suffix to the tag rather than to the
            ' ordinal in it.
            If Not (Val(RsXML.Fields("fig_7_7").Value) = 0 And Val(RsXML.Fields("fig_3_7").Value) = 0 And Val(RsXML.Fields("fig_b_7").Value) = 0 And Val(RsXML.Fields("fig_4_7").Value) = 0 _
                And Val(RsXML.Fields("fig_t_7").Value) = 0 And Val(RsXML.Fields("fig_c_7").Value) = 0 And Val(RsXML.Fields("fig_9_7").Value) = 0) Then

                sw.WriteLine("<LossCFFromPrev6thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_7").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_7").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_7").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_7").Value) - Val(RsXML.Fields("fig_4_7").Value) - Val(RsXML.Fields("fig_7_7").Value)) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_7").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_7").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_7").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_7").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_7").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev6thYearFromAY>")
            End If

            ' Same seven-field test as the blocks above, applied to the _6 columns of the 5th-year
            ' block.
            If Not (Val(RsXML.Fields("fig_7_6").Value) = 0 And Val(RsXML.Fields("fig_3_6").Value) = 0 And Val(RsXML.Fields("fig_b_6").Value) = 0 And Val(RsXML.Fields("fig_4_6").Value) = 0 _
                  And Val(RsXML.Fields("fig_t_6").Value) = 0 And Val(RsXML.Fields("fig_c_6").Value) = 0 And Val(RsXML.Fields("fig_9_6").Value) = 0) Then

                sw.WriteLine("<LossCFFromPrev5thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_6").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_6").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_6").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_6").Value) - Val(RsXML.Fields("fig_4_6").Value) - Val(RsXML.Fields("fig_7_6").Value)) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_6").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_6").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_6").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_6").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_6").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev5thYearFromAY>")
            End If

            ' The 4th-year block is the last one without a LossFrmSpecBusCF or
            ' OthSrcLossRaceHorseCF element. fig_4_5 is subtracted inside BusLossOthThanSpecLossCF
            ' but does not appear as a tag of its own.
            If Not (Val(RsXML.Fields("fig_7_5").Value) = 0 And Val(RsXML.Fields("fig_3_5").Value) = 0 And Val(RsXML.Fields("fig_b_5").Value) = 0 And Val(RsXML.Fields("fig_4_5").Value) = 0 _
                   And Val(RsXML.Fields("fig_t_5").Value) = 0 And Val(RsXML.Fields("fig_c_5").Value) = 0 And Val(RsXML.Fields("fig_9_5").Value) = 0) Then

                sw.WriteLine("<LossCFFromPrev4thYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_5").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_5").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_5").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_5").Value) - Val(RsXML.Fields("fig_4_5").Value) - Val(RsXML.Fields("fig_7_5").Value)) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_5").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_5").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_5").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_5").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_5").Value) & "</TotalLTCGPTILossCF>")

                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev4thYearFromAY>")
            End If

            ' From the 3rd-year block onward, each detail block carries two more elements than the
            ' older-year blocks: fig_4 as LossFrmSpecBusCF and a fixed zero OthSrcLossRaceHorseCF.
            If Not (Val(RsXML.Fields("fig_7_4").Value) = 0 And Val(RsXML.Fields("fig_3_4").Value) = 0 And Val(RsXML.Fields("fig_b_4").Value) = 0 And Val(RsXML.Fields("fig_4_4").Value) = 0 _
                   And Val(RsXML.Fields("fig_t_4").Value) = 0 And Val(RsXML.Fields("fig_c_4").Value) = 0 And Val(RsXML.Fields("fig_9_4").Value) = 0) Then

                sw.WriteLine("<LossCFFromPrev3rdYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_4").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_4").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_4").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_4").Value) - Val(RsXML.Fields("fig_4_4").Value) - Val(RsXML.Fields("fig_7_4").Value)) & "</BusLossOthThanSpecLossCF>")
                ' Because fig_4_4 is written here and also subtracted in the line above,
                ' BusLossOthThanSpecLossCF plus LossFrmSpecBusCF plus LossFrmSpecifiedBusCF adds
                ' back up to fig_b_4.
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_4").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_4").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_4").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_4").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_4").Value) & "</TotalLTCGPTILossCF>")
                ' No column feeds this element, so it is written as 0 in every block that has it,
                ' including the four summaries below.
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev3rdYearFromAY>")
            End If

            ' The 2nd-year block reads the _3 columns and has the same element list as the
            ' 3rd-year block.
            If Not (Val(RsXML.Fields("fig_7_3").Value) = 0 And Val(RsXML.Fields("fig_3_3").Value) = 0 And Val(RsXML.Fields("fig_b_3").Value) = 0 And Val(RsXML.Fields("fig_4_3").Value) = 0 _
                  And Val(RsXML.Fields("fig_t_3").Value) = 0 And Val(RsXML.Fields("fig_c_3").Value) = 0 And Val(RsXML.Fields("fig_9_3").Value) = 0) Then

                sw.WriteLine("<LossCFFromPrev2ndYearFromAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_3").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_3").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_3").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_3").Value) - Val(RsXML.Fields("fig_4_3").Value) - Val(RsXML.Fields("fig_7_3").Value)) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_3").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_3").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_3").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_3").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_3").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrev2ndYearFromAY>")
            End If

            ' The previous-year block reads the _2 columns. Its tag, LossCFFromPrevYrToAY, differs
            ' in pattern from the ordinal-year tags above.
            If Not (Val(RsXML.Fields("fig_7_2").Value) = 0 And Val(RsXML.Fields("fig_3_2").Value) = 0 And Val(RsXML.Fields("fig_b_2").Value) = 0 And Val(RsXML.Fields("fig_4_2").Value) = 0 _
                  And Val(RsXML.Fields("fig_t_2").Value) = 0 And Val(RsXML.Fields("fig_c_2").Value) = 0 And Val(RsXML.Fields("fig_9_2").Value) = 0) Then

                sw.WriteLine("<LossCFFromPrevYrToAY>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_2").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_2").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_2").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_2").Value) - Val(RsXML.Fields("fig_4_2").Value) - Val(RsXML.Fields("fig_7_2").Value)) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_2").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_2").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_2").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_2").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_2").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFFromPrevYrToAY>")
            End If

            ' The current-year block reads the _1 columns. It is the last block that is skipped
            ' when all its figures are zero.
            If Not (Val(RsXML.Fields("fig_7_1").Value) = 0 And Val(RsXML.Fields("fig_3_1").Value) = 0 And Val(RsXML.Fields("fig_b_1").Value) = 0 And Val(RsXML.Fields("fig_4_1").Value) = 0 _
                  And Val(RsXML.Fields("fig_t_1").Value) = 0 And Val(RsXML.Fields("fig_c_1").Value) = 0 And Val(RsXML.Fields("fig_9_1").Value) = 0) Then
                sw.WriteLine("<LossCFCurrentAssmntYear>")
                sw.WriteLine("<CarryFwdLossDetail>")
                sw.WriteLine("<DateOfFiling>" + MdaDate(RsXML.Fields("fig_2_1").Value & "") + "</DateOfFiling>")
                sw.WriteLine("<HPLossCF>" & Val(RsXML.Fields("fig_3_1").Value) & "</HPLossCF>")
                sw.WriteLine("<HPPTILossCF>0</HPPTILossCF>")
                sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_1").Value) & "</TotalHPPTILossCF>")

                'Business Loss Other than Specified Business
                sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_1").Value) - Val(RsXML.Fields("fig_4_1").Value) - Val(RsXML.Fields("fig_7_1").Value)) & "</BusLossOthThanSpecLossCF>")
                sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>")
                sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_1").Value) & "</LossFrmSpecifiedBusCF>")
                sw.WriteLine("<STCGLossCF>" & Val(RsXML.Fields("fig_t_1").Value) & "</STCGLossCF>")
                sw.WriteLine("<STCGPTILossCF>" & 0 & "</STCGPTILossCF>")
                sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_1").Value) & "</TotalSTCGPTILossCF>")
                sw.WriteLine("<LTCGLossCF>" & Val(RsXML.Fields("fig_c_1").Value) & "</LTCGLossCF>")
                sw.WriteLine("<LTCGPTILossCF>0</LTCGPTILossCF>")
                sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_1").Value) & "</TotalLTCGPTILossCF>")
                sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
                sw.WriteLine("</CarryFwdLossDetail>")
                sw.WriteLine("</LossCFCurrentAssmntYear>")
            End If


            ' This and the three summary blocks that follow are written unconditionally once a row
            ' exists, even when every figure in them is zero. Unlike the year blocks, they hold
            ' only the Total... forms and no DateOfFiling.
            sw.WriteLine("<TotalOfBFLossesEarlierYrs>")
            sw.WriteLine("<LossSummaryDetail>")
            ' The _tot columns are read as stored. The code does not add up the year blocks above,
            ' so they can differ if the table's totals do not match the per-year figures.
            sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_tot").Value) & "</TotalHPPTILossCF>")
            ' Same split as in the year blocks: fig_b_tot minus fig_4_tot and fig_7_tot, with both
            ' parts also written on their own lines below.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_tot").Value) - Val(RsXML.Fields("fig_4_tot").Value) - Val(RsXML.Fields("fig_7_tot").Value)) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_tot").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_tot").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_tot").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_tot").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</TotalOfBFLossesEarlierYrs>")

            'Adjustment of total of business losses set off against other sources of income of *AY*
            sw.WriteLine("<AdjTotBFLossInBFLA>")
            ' Summary figures here come from the columns with the SET suffix.
            ' LossFrmSpecifiedBusCF reads fig_7_set in lower case while the other lines use SET.
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_SET").Value) & "</TotalHPPTILossCF>")
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_SET").Value) - Val(RsXML.Fields("fig_4_SET").Value) - Val(RsXML.Fields("fig_7_SET").Value)) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_SET").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_set").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_SET").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_SET").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</AdjTotBFLossInBFLA>")

            ' The current-year loss summary reads the _8 columns. No year block uses the _8
            ' suffix, so these figures appear only here.
            sw.WriteLine("<CurrentAYloss>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_8").Value) & "</TotalHPPTILossCF>")
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_8").Value) - Val(RsXML.Fields("fig_4_8").Value) - Val(RsXML.Fields("fig_7_8").Value)) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_8").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_8").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_8").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_8").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</CurrentAYloss>")

            ' The carried-forward total reads the _cf columns as stored. The code does not compute
            ' it from the totals, the set-off or the current-year figures above.
            sw.WriteLine("<TotalLossCFSummary>")
            sw.WriteLine("<LossSummaryDetail>")
            sw.WriteLine("<TotalHPPTILossCF>" & Val(RsXML.Fields("fig_3_cf").Value) & "</TotalHPPTILossCF>")
            ' With fig_b_cf = 80000, fig_4_cf = 20000 and fig_7_cf = 0, the line writes 60000, and
            ' the next two lines write 20000 and 0.
            sw.WriteLine("<BusLossOthThanSpecLossCF>" & (Val(RsXML.Fields("fig_b_cf").Value) - Val(RsXML.Fields("fig_4_cf").Value) - Val(RsXML.Fields("fig_7_cf").Value)) & "</BusLossOthThanSpecLossCF>")
            sw.WriteLine("<LossFrmSpecBusCF>" & Val(RsXML.Fields("fig_4_cf").Value) & "</LossFrmSpecBusCF>")
            sw.WriteLine("<LossFrmSpecifiedBusCF>" & Val(RsXML.Fields("fig_7_cf").Value) & "</LossFrmSpecifiedBusCF>")
            sw.WriteLine("<TotalSTCGPTILossCF>" & Val(RsXML.Fields("fig_t_cf").Value) & "</TotalSTCGPTILossCF>")
            sw.WriteLine("<TotalLTCGPTILossCF>" & Val(RsXML.Fields("fig_c_cf").Value) & "</TotalLTCGPTILossCF>")
            sw.WriteLine("<OthSrcLossRaceHorseCF>0</OthSrcLossRaceHorseCF>")
            sw.WriteLine("</LossSummaryDetail>")
            sw.WriteLine("</TotalLossCFSummary>")

            ' The closing tag ends the fragment. Any text written to the file afterwards follows
            ' this tag directly, because each WriteLine ends its own line.
            sw.WriteLine("</ScheduleCFL>")
        End If
        ' Closing releases the in-memory rows held by the client cursor. Setting the variable to
        ' Nothing drops the reference, so the recordset cannot be reused later in the method.
        RsXML.Close()
        RsXML = Nothing

        Finally
        ' Closing the writer flushes its buffered text and closes the FileStream under it. The
        ' Finally block runs this even when an exception is raised earlier in the method.
        sw.Close()
        End Try

    End Sub

End Class

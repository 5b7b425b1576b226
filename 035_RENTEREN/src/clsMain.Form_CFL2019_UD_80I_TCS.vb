Imports ADODB
Imports VB = Microsoft.VisualBasic

' clsMain members that ZalverixJsonForm calls and this part lacks, ported from the sibling programs'
' namesakes (033_ZALVERIX3JSON: ScheduleTCS, whose file also holds a PartB_TI_Details; 038_ZALVERIX5:
' ScheduleCFL_Details_2019, ScheduleUD, Schedule80_IA/IB/IC), with this program's connection `con`
' and root `ITRNO`; Form_ZALVERIX4_Details written from its callers. The other members taken from 033
' are built from 033's files, linked (see RENTEREN.vbproj).
Partial Public Class clsMain

    ''' <summary>Form_ZALVERIX4 (ITR-4) or Form_ZALVERIX3 (ITR-3): form name, year and versions.</summary>
    Public Sub Form_ZALVERIX4_Details(ByRef das As DataSet)
        Dim dr As DataRow = das.Tables("Form_" & ITRNO).NewRow
        dr("FormName") = TempZALVERIX
        dr("Description") = "For individuals and HUFs having income from a proprietary business or profession"
        dr("AssessmentYear") = Mid(GlYear, 1, 4)
        dr("SchemaVer") = "Ver1.0"
        dr("FormVer") = "Ver1.0"
        dr(ITRNO & "_Id") = Val("1")
        das.Tables("Form_" & ITRNO).Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Fills the carried-forward loss schedule for the assessee in Glcode from the single
    ''' ret_cfloss record. The fixed Id numbers (33 to 46) are the keys that tie each child row to
    ''' its parent table in the dataset, so each one must match between the rows that share it. When
    ''' no record exists, nothing is added to any table.
    ''' </summary>
    Sub ScheduleCFL_Details_2019(ByRef das As DataSet)
        ' Only the first four characters of GlYear are read as the year, for example 2019 from
        ' "2019-20". If they are not numeric, Val gives 0 and every year test below takes its
        ' "earlier year" branch.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            ' These columns are added only from 2019. Columns.Add throws if a column of that name
            ' already exists, so the dataset must not already hold them. Being UInt64, they accept
            ' only values of zero or more.
            das.Tables("CarryFwdLossDetail").Columns.Add("HPLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("BusLossOthThanSpecLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("STCGLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("LTCGLossCF", System.Type.GetType("System.UInt64"))
        End If
        Dim TableCfl As New DataTable
        Dim RowCfl As DataRow
        TableCfl = das.Tables("CarryFwdLossDetail")
        Dim rs1 As New ADODB.Recordset
        ' A client-side static cursor is needed so that RecordCount below gives the real row
        ' count.
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes are doubled so that the code stays inside the SQL string literal.
        rs1.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs1.RecordCount > 0 Then
            ' Only the first record is read. Any further records for the same code are ignored.
            rs1.MoveFirst()

            Dim TableScheduleCFL As New DataTable
            Dim RowScheduleCFL As DataRow
            TableScheduleCFL = das.Tables("ScheduleCFL")
            RowScheduleCFL = TableScheduleCFL.NewRow
            ' 33 is the ScheduleCFL_Id that every year and summary row below points back to.
            RowScheduleCFL("ScheduleCFL_Id") = Val("33")
            RowScheduleCFL(ITRNO & "_Id") = Val("1")
            TableScheduleCFL.Rows.Add(RowScheduleCFL)

            ' Each earlier-year block runs only when at least one of its figures is non-zero. The
            ' field suffix picks the year: _0 is the 7th earlier year, _7 the 6th, _6 the 5th, _5
            ' the 4th, _4 the 3rd, _3 the 2nd, _2 the previous year and _1 the current year.
            If Val(rs1.Fields("fig_7_0").Value) <> 0 Or Val(rs1.Fields("fig_3_0").Value) <> 0 Or Val(rs1.Fields("fig_b_0").Value) <> 0 Or Val(rs1.Fields("fig_4_0").Value) <> 0 Or Val(rs1.Fields("fig_t_0").Value) <> 0 Or Val(rs1.Fields("fig_c_0").Value) <> 0 Or Val(rs1.Fields("fig_9_0").Value) <> 0 Then
                Dim TableLossCFFromPrev7thYearFromAY As New DataTable
                Dim RowLossCFFromPrev7thYearFromAY As DataRow
                TableLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                RowLossCFFromPrev7thYearFromAY = TableLossCFFromPrev7thYearFromAY.NewRow
                ' The year row and its CarryFwdLossDetail row share this Id. The same number is
                ' set again on the detail row further down.
                RowLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("34")
                RowLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev7thYearFromAY.Rows.Add(RowLossCFFromPrev7thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_0").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_0").Value)
                ' For this oldest year, the business loss is taken straight from fig_5_0 rather
                ' than derived.
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_5_0").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_0").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_0").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_0").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_0").Value)
                End If
                RowCfl("LossCFFromPrev7thYearFromAY_Id") = Val("34")
                TableCfl.Rows.Add(RowCfl)
            End If
            If Val(rs1.Fields("fig_7_7").Value) <> 0 Or Val(rs1.Fields("fig_3_7").Value) <> 0 Or Val(rs1.Fields("fig_b_7").Value) <> 0 Or Val(rs1.Fields("fig_4_7").Value) <> 0 Or Val(rs1.Fields("fig_t_7").Value) <> 0 Or Val(rs1.Fields("fig_c_7").Value) <> 0 Or Val(rs1.Fields("fig_9_7").Value) <> 0 Then
                Dim TableLossCFFromPrev6thYearFromAY As New DataTable
                Dim RowLossCFFromPrev6thYearFromAY As DataRow
                TableLossCFFromPrev6thYearFromAY = das.Tables("LossCFFromPrev6thYearFromAY")
                RowLossCFFromPrev6thYearFromAY = TableLossCFFromPrev6thYearFromAY.NewRow
                RowLossCFFromPrev6thYearFromAY("LossCFFromPrev6thYearFromAY_Id") = Val("35")
                RowLossCFFromPrev6thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev6thYearFromAY.Rows.Add(RowLossCFFromPrev6thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_7").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_7").Value)
                ' The business loss other than speculation is the total business figure minus the
                ' speculative and specified parts. For example, 100000 - 20000 - 30000 gives
                ' 50000.
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_7").Value) - Val(rs1.Fields("fig_4_7").Value) - Val(rs1.Fields("fig_7_7").Value)
                ' Before 2018 the speculative loss goes into the row, and in those years the
                ' race-horse loss does too. From 2018 neither is written for this year.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_7").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_7").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_7").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_7").Value)
                End If
                RowCfl("LossCFFromPrev6thYearFromAY_Id") = Val("35")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_6").Value) <> 0 Or Val(rs1.Fields("fig_3_6").Value) <> 0 Or Val(rs1.Fields("fig_b_6").Value) <> 0 Or Val(rs1.Fields("fig_4_6").Value) <> 0 Or Val(rs1.Fields("fig_t_6").Value) <> 0 Or Val(rs1.Fields("fig_c_6").Value) <> 0 Or Val(rs1.Fields("fig_9_6").Value) <> 0 Then
                Dim TableLossCFFromPrev5thYearFromAY As New DataTable
                Dim RowLossCFFromPrev5thYearFromAY As DataRow
                TableLossCFFromPrev5thYearFromAY = das.Tables("LossCFFromPrev5thYearFromAY")
                RowLossCFFromPrev5thYearFromAY = TableLossCFFromPrev5thYearFromAY.NewRow
                RowLossCFFromPrev5thYearFromAY("LossCFFromPrev5thYearFromAY_Id") = Val("36")
                RowLossCFFromPrev5thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev5thYearFromAY.Rows.Add(RowLossCFFromPrev5thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_6").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_6").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_6").Value) - Val(rs1.Fields("fig_4_6").Value) - Val(rs1.Fields("fig_7_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_6").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_6").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_6").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_6").Value)
                End If
                RowCfl("LossCFFromPrev5thYearFromAY_Id") = Val("36")
                TableCfl.Rows.Add(RowCfl)

            End If

            If Val(rs1.Fields("fig_7_5").Value) <> 0 Or Val(rs1.Fields("fig_3_5").Value) <> 0 Or Val(rs1.Fields("fig_b_5").Value) <> 0 Or Val(rs1.Fields("fig_4_5").Value) <> 0 Or Val(rs1.Fields("fig_t_5").Value) <> 0 Or Val(rs1.Fields("fig_c_5").Value) <> 0 Or Val(rs1.Fields("fig_9_5").Value) <> 0 Then
                Dim TableLossCFFromPrev4thYearFromAY As New DataTable
                Dim RowLossCFFromPrev4thYearFromAY As DataRow
                TableLossCFFromPrev4thYearFromAY = das.Tables("LossCFFromPrev4thYearFromAY")
                RowLossCFFromPrev4thYearFromAY = TableLossCFFromPrev4thYearFromAY.NewRow
                RowLossCFFromPrev4thYearFromAY("LossCFFromPrev4thYearFromAY_Id") = Val("37")
                RowLossCFFromPrev4thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev4thYearFromAY.Rows.Add(RowLossCFFromPrev4thYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_5").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_5").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_5").Value) - Val(rs1.Fields("fig_4_5").Value) - Val(rs1.Fields("fig_7_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_5").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_5").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_5").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_5").Value)
                End If
                RowCfl("LossCFFromPrev4thYearFromAY_Id") = Val("37")
                TableCfl.Rows.Add(RowCfl)

            End If

            If Val(rs1.Fields("fig_7_4").Value) <> 0 Or Val(rs1.Fields("fig_3_4").Value) <> 0 Or Val(rs1.Fields("fig_b_4").Value) <> 0 Or Val(rs1.Fields("fig_4_4").Value) <> 0 Or Val(rs1.Fields("fig_t_4").Value) <> 0 Or Val(rs1.Fields("fig_c_4").Value) <> 0 Or Val(rs1.Fields("fig_9_4").Value) <> 0 Then
                Dim TableLossCFFromPrev3rdYearFromAY As New DataTable
                Dim RowLossCFFromPrev3rdYearFromAY As DataRow
                TableLossCFFromPrev3rdYearFromAY = das.Tables("LossCFFromPrev3rdYearFromAY")
                RowLossCFFromPrev3rdYearFromAY = TableLossCFFromPrev3rdYearFromAY.NewRow
                RowLossCFFromPrev3rdYearFromAY("LossCFFromPrev3rdYearFromAY_Id") = Val("38")
                RowLossCFFromPrev3rdYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev3rdYearFromAY.Rows.Add(RowLossCFFromPrev3rdYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_4").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_4").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_4").Value) - Val(rs1.Fields("fig_4_4").Value) - Val(rs1.Fields("fig_7_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_4").Value)
                Else
                    ' From 2018 the speculative loss is kept as a ready XML element instead of a
                    ' column. For example, 5000 gives "<LossFrmSpecBusCF>5000</LossFrmSpecBusCF>".
                    ' Loss4 is set only when this block runs, so otherwise it keeps whatever value
                    ' it held before.
                    Loss4 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>"
                End If
                ' The specified business loss is written only for the 3rd, 2nd, previous and
                ' current years, and only from 2014.
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_4").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_4").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_4").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_4").Value)
                End If
                RowCfl("LossCFFromPrev3rdYearFromAY_Id") = Val("38")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_3").Value) <> 0 Or Val(rs1.Fields("fig_3_3").Value) <> 0 Or Val(rs1.Fields("fig_b_3").Value) <> 0 Or Val(rs1.Fields("fig_4_3").Value) <> 0 Or Val(rs1.Fields("fig_t_3").Value) <> 0 Or Val(rs1.Fields("fig_c_3").Value) <> 0 Or Val(rs1.Fields("fig_9_3").Value) <> 0 Then
                Dim TableLossCFFromPrev2ndYearFromAY As New DataTable
                Dim RowLossCFFromPrev2ndYearFromAY As DataRow
                TableLossCFFromPrev2ndYearFromAY = das.Tables("LossCFFromPrev2ndYearFromAY")
                RowLossCFFromPrev2ndYearFromAY = TableLossCFFromPrev2ndYearFromAY.NewRow
                RowLossCFFromPrev2ndYearFromAY("LossCFFromPrev2ndYearFromAY_Id") = Val("39")
                RowLossCFFromPrev2ndYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev2ndYearFromAY.Rows.Add(RowLossCFFromPrev2ndYearFromAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_3").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_3").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_3").Value) - Val(rs1.Fields("fig_4_3").Value) - Val(rs1.Fields("fig_7_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_3").Value)
                Else
                    ' This works like Loss4, but for the 2nd earlier year. Loss3 is left unchanged
                    ' when this year has no figures.
                    Loss3 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_3").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_3").Value)
                End If

                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_3").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_3").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_3").Value)
                End If
                RowCfl("LossCFFromPrev2ndYearFromAY_Id") = Val("39")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_2").Value) <> 0 Or Val(rs1.Fields("fig_3_2").Value) <> 0 Or Val(rs1.Fields("fig_b_2").Value) <> 0 Or Val(rs1.Fields("fig_4_2").Value) <> 0 Or Val(rs1.Fields("fig_t_2").Value) <> 0 Or Val(rs1.Fields("fig_c_2").Value) <> 0 Or Val(rs1.Fields("fig_9_2").Value) <> 0 Then
                Dim TableLossCFFromPrevYrToAY As New DataTable
                Dim RowLossCFFromPrevYrToAY As DataRow
                TableLossCFFromPrevYrToAY = das.Tables("LossCFFromPrevYrToAY")
                RowLossCFFromPrevYrToAY = TableLossCFFromPrevYrToAY.NewRow
                RowLossCFFromPrevYrToAY("LossCFFromPrevYrToAY_Id") = Val("40")
                RowLossCFFromPrevYrToAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrevYrToAY.Rows.Add(RowLossCFFromPrevYrToAY)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_2").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_2").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_2").Value) - Val(rs1.Fields("fig_4_2").Value) - Val(rs1.Fields("fig_7_2").Value)

                If Val(Mid(GlYear, 1, 4)) < 2018 Then

                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_2").Value)
                Else
                    ' This works like Loss4, but for the previous year. Loss2 is left unchanged
                    ' when this year has no figures.
                    Loss2 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_2").Value) & "</LossFrmSpecBusCF>"
                End If
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_2").Value)
                End If

                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_2").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_2").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then

                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_2").Value)
                End If
                RowCfl("LossCFFromPrevYrToAY_Id") = Val("40")
                TableCfl.Rows.Add(RowCfl)
            End If

            If Val(rs1.Fields("fig_7_1").Value) <> 0 Or Val(rs1.Fields("fig_3_1").Value) <> 0 Or Val(rs1.Fields("fig_b_1").Value) <> 0 Or Val(rs1.Fields("fig_4_1").Value) <> 0 Or Val(rs1.Fields("fig_t_1").Value) <> 0 Or Val(rs1.Fields("fig_c_1").Value) <> 0 Or Val(rs1.Fields("fig_9_1").Value) <> 0 Then
                Dim TableLossCFCurrentAssmntYear As New DataTable
                Dim RowLossCFCurrentAssmntYear As DataRow
                TableLossCFCurrentAssmntYear = das.Tables("LossCFCurrentAssmntYear")
                RowLossCFCurrentAssmntYear = TableLossCFCurrentAssmntYear.NewRow
                RowLossCFCurrentAssmntYear("LossCFCurrentAssmntYear_Id") = Val("41")
                RowLossCFCurrentAssmntYear("ScheduleCFL_Id") = Val("33")
                TableLossCFCurrentAssmntYear.Rows.Add(RowLossCFCurrentAssmntYear)

                RowCfl = TableCfl.NewRow
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_1").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_1").Value)
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_1").Value) - Val(rs1.Fields("fig_4_1").Value) - Val(rs1.Fields("fig_7_1").Value)
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_1").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_1").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_1").Value)
                Else
                    ' This works like Loss4, but for the current year. Loss1 is left unchanged
                    ' when this year has no figures.
                    Loss1 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_1").Value) & "</LossFrmSpecBusCF>"
                End If

                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    RowCfl("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_1").Value)
                End If

                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_1").Value)
                End If
                RowCfl("LossCFCurrentAssmntYear_Id") = Val("41")
                TableCfl.Rows.Add(RowCfl)
            End If

            ' The four summary blocks that follow always add their rows when a record exists, even
            ' if every figure is zero. Each LossSummaryDetail row links to its parent by the Id
            ' set on it: 43 for totals, 45 for set-offs, 42 for the current year and 46 for the
            ' amount carried forward.
            Dim TableTotalOfBFLossesEarlierYrs As New DataTable
            Dim RowTotalOfBFLossesEarlierYrs As DataRow
            TableTotalOfBFLossesEarlierYrs = das.Tables("TotalOfBFLossesEarlierYrs")
            Dim TableLossDetail As New DataTable
            Dim RowLossDetail As DataRow
            TableLossDetail = das.Tables("LossSummaryDetail")
            RowTotalOfBFLossesEarlierYrs = TableTotalOfBFLossesEarlierYrs.NewRow
            RowTotalOfBFLossesEarlierYrs("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            RowTotalOfBFLossesEarlierYrs("ScheduleCFL_Id") = Val("33")
            TableTotalOfBFLossesEarlierYrs.Rows.Add(RowTotalOfBFLossesEarlierYrs)

            RowLossDetail = TableLossDetail.NewRow()

            ' From 2020 the house-property loss is left out of the total row. STCG and LTCG are
            ' left out as well.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_tot").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_tot").Value) - Val(rs1.Fields("fig_4_tot").Value) - Val(rs1.Fields("fig_7_tot").Value)
            ' Unlike the year rows, the summary rows always carry the speculative loss as a
            ' column, whatever the year.
            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_tot").Value)

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_tot").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_tot").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_tot").Value)
            End If
            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_tot").Value)
            RowLossDetail("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            TableLossDetail.Rows.Add(RowLossDetail)

            Dim TableAdjTotBFLossInBFLA As New DataTable
            Dim RowAdjTotBFLossInBFLA As DataRow
            TableAdjTotBFLossInBFLA = das.Tables("AdjTotBFLossInBFLA")
            RowAdjTotBFLossInBFLA = TableAdjTotBFLossInBFLA.NewRow
            RowAdjTotBFLossInBFLA("AdjTotBFLossInBFLA_Id") = Val("45")
            RowAdjTotBFLossInBFLA("ScheduleCFL_Id") = Val("33")
            TableAdjTotBFLossInBFLA.Rows.Add(RowAdjTotBFLossInBFLA)

            RowLossDetail = TableLossDetail.NewRow()
            ' From 2020 the house-property, STCG and LTCG set-offs are not filled.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_SET").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_SET").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_SET").Value)
            End If

            ' This is the same subtraction as in the year rows, applied to the set-off figures.
            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_SET").Value) - Val(rs1.Fields("fig_4_SET").Value) - Val(rs1.Fields("fig_7_SET").Value)
            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_SET").Value)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_set").Value)
            End If

            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_set").Value)
            RowLossDetail("AdjTotBFLossInBFLA_Id") = Val("45")
            TableLossDetail.Rows.Add(RowLossDetail)

            Dim TableCurrentAYloss As New DataTable
            Dim RowCurrentAYloss As DataRow
            TableCurrentAYloss = das.Tables("CurrentAYloss")
            RowCurrentAYloss = TableCurrentAYloss.NewRow
            RowCurrentAYloss("CurrentAYloss_Id") = Val("42")
            RowCurrentAYloss("ScheduleCFL_Id") = Val("33")
            TableCurrentAYloss.Rows.Add(RowCurrentAYloss)

            RowLossDetail = TableLossDetail.NewRow()
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_8").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_8").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_8").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_8").Value) - Val(rs1.Fields("fig_4_8").Value) - Val(rs1.Fields("fig_7_8").Value)

            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_8").Value)
            ' From 2012 the specified business loss first comes from fig_sp35_8. From 2014 the
            ' next test overwrites it with fig_7_8, so fig_sp35_8 is the one kept only for 2012
            ' and 2013. This relies on the 2012 test running before the 2014 test.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_sp35_8").Value)
            End If
            ' This overrides the value written just above for years from 2014. It matches fig_7_8,
            ' which is the figure subtracted in the business loss.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_8").Value)
            End If
            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_8").Value)
            RowLossDetail("CurrentAYloss_Id") = Val("42")
            TableLossDetail.Rows.Add(RowLossDetail)

            Dim TableTotalLossCFSummary As New DataTable
            Dim RowTotalLossCFSummary As DataRow
            TableTotalLossCFSummary = das.Tables("TotalLossCFSummary")
            RowTotalLossCFSummary = TableTotalLossCFSummary.NewRow
            RowTotalLossCFSummary("TotalLossCFSummary_Id") = Val("46")
            RowTotalLossCFSummary("ScheduleCFL_Id") = Val("33")
            TableTotalLossCFSummary.Rows.Add(RowTotalLossCFSummary)

            RowLossDetail = TableLossDetail.NewRow()
            ' From 2020 the house-property, STCG and LTCG amounts carried forward are not filled.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_cf").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_cf").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_cf").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_cf").Value) - Val(rs1.Fields("fig_4_cf").Value) - Val(rs1.Fields("fig_7_cf").Value)

            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_cf").Value)
            ' The same rule applies as for the current-year row: fig_sp35_cf is kept for 2012 and
            ' 2013, and from 2014 fig_7_cf replaces it.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_sp35_cf").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_cf").Value)
            End If

            RowLossDetail("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_cf").Value)
            RowLossDetail("TotalLossCFSummary_Id") = Val("46")

            TableLossDetail.Rows.Add(RowLossDetail)
        End If
        ' The recordset is closed whether or not a record was found.
        rs1.Close()
        rs1 = Nothing
    End Sub

    ''' <summary>
    ''' Reads SCHUD records that have a nonzero amt_recd or fig_tot1. It writes one total row to
    ''' ZALVERIXScheduleUD and one ScheduleUD row per listed assessment year.
    ''' </summary>
    Sub ScheduleUD(ByRef Das As DataSet)
        Dim dttZALVERIXScheduleUD As New DataTable
        dttZALVERIXScheduleUD = Das.Tables(ITRNO & "ScheduleUD")
        Dim drZALVERIXScheduleUD As DataRow
        Dim dblAmt As Double

        Dim db_rst As New Recordset
        db_rst.CursorLocation = CursorLocationEnum.adUseClient

        Dim dttScheduleUD As New DataTable
        dttScheduleUD = Das.Tables("ScheduleUD")
        Dim dtrScheduleUD As DataRow
        Dim Totbalcfny, totdepritamt, totcuryrdepritsetoffinc As Double
        Totbalcfny = 0
        totdepritamt = 0
        totcuryrdepritsetoffinc = 0
        dblAmt = 0
        db_rst.Open("select * from ret_taxes where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type = 'SCHUD' and (amt_recd <> '0' or fig_tot1 <> '0')", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If db_rst.RecordCount > 0 Then
            db_rst.MoveFirst()
            Do While Not db_rst.EOF
                ' This total includes the current-year record as well as earlier years.
                Totbalcfny += Val(db_rst.Fields("last_amt").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    totdepritamt += Val(db_rst.Fields("amt_recd").Value & "")
                    totcuryrdepritsetoffinc += Val(db_rst.Fields("rate_intt").Value & "")
                    ' name_bank holds the assessment year. The record matching GlYear supplies
                    ' curbalcfny; if several match, the last one wins, and if none match it stays
                    ' 0.
                    If (db_rst.Fields("name_bank").Value & "") = GlYear Then
                        dblAmt = Val(db_rst.Fields("last_amt").Value & "")
                    End If
                End If
                db_rst.MoveNext()
            Loop
            drZALVERIXScheduleUD = dttZALVERIXScheduleUD.NewRow()
            drZALVERIXScheduleUD(ITRNO & "_Id") = Val("1")
            drZALVERIXScheduleUD(ITRNO & "ScheduleUD_Id") = Val("1")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                drZALVERIXScheduleUD("currassyr") = GlYear
                drZALVERIXScheduleUD("curbalcfny") = dblAmt
                drZALVERIXScheduleUD("curallowbalcfny") = 0
                drZALVERIXScheduleUD("totbfudepritamt") = totdepritamt
                drZALVERIXScheduleUD("totcuryrdepritsetoffinc") = totcuryrdepritsetoffinc
                ' "###0" rounds to a whole number with no grouping, so 1234.6 becomes "1235".
                drZALVERIXScheduleUD("totdepritbalcfny") = Format(Val(Totbalcfny), "###0")
            Else
                drZALVERIXScheduleUD("TotalBalCFNY") = Format(Val(Totbalcfny), "###0")
            End If
            dttZALVERIXScheduleUD.Rows.Add(drZALVERIXScheduleUD)

            db_rst.MoveFirst()
            Do While Not db_rst.EOF
                ' From 2014 the current-year record is reported through the cur fields above, so
                ' it is skipped here. Earlier years list every record.
                If (db_rst.Fields("name_bank").Value & "") = GlYear And Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Else
                    dtrScheduleUD = dttScheduleUD.NewRow()
                    dtrScheduleUD("AssYr") = db_rst.Fields("name_bank").Value & ""
                    dtrScheduleUD("AmtBFUD") = Val(db_rst.Fields("amt_recd").Value & "")
                    ' The current-year depreciation column is filled only before 2013.
                    If Val(Mid(GlYear, 1, 4)) < 2013 Then
                        dtrScheduleUD("AmtDepCurYr") = Val(db_rst.Fields("fig_tot1").Value & "")
                    End If
                    dtrScheduleUD("AmtDeprSOCY") = Val(db_rst.Fields("Rate_intt").Value & "")
                    dtrScheduleUD("BalCFNY") = Val(db_rst.Fields("Last_amt").Value & "")
                    dtrScheduleUD(ITRNO & "ScheduleUD_Id") = Val("1")
                    dttScheduleUD.Rows.Add(dtrScheduleUD)
                End If
                db_rst.MoveNext()
            Loop
        End If
        db_rst.Close()
        db_rst = Nothing
    End Sub

    Public Sub Schedule80_IA_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow

        ' The first four characters of GlYear are read as the year, so "2013-14" gives 2013. From
        ' 2014 on, this schedule is not filled.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IA As DataTable
        DataTableSchedule80_IA = New DataTable
        DataTableSchedule80_IA = das.Tables("Schedule80_IA")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Unlike the donation query, this one has no fig_1 filter, so a row is written even when
        ' every figure is zero.
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IA'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            ' Only the first matching record is used, and any further 80IA records are ignored.
            mDataRow = DataTableSchedule80_IA.NewRow()

            ' After the early exit above this condition always holds. fig_1 to fig_5 map in order
            ' to sub-items i to v.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                mDataRow("DeductProfUs80_IA_4_i") = Val(RsDep.Fields("fig_1").Value & "")
                mDataRow("DeductProfUs80_IA_4_ii") = Val(RsDep.Fields("fig_2").Value & "")
                mDataRow("DeductProfUs80_IA_4_iii") = Val(RsDep.Fields("fig_3").Value & "")
                mDataRow("DeductProfUs80_IA_4_iv") = Val(RsDep.Fields("fig_4").Value & "")
                mDataRow("DeductProfUs80_IA_4_v") = Val(RsDep.Fields("fig_5").Value & "")


            End If
            ' The total is taken from fig_6 as stored and is not summed from the five items.
            mDataRow("TotSchedule80_IA") = Val(RsDep.Fields("fig_6").Value & "")
            mDataRow(ITRNO & "_Id") = Val("1")
            DataTableSchedule80_IA.Rows.Add(mDataRow)
        End If
        RsDep.Close()
        RsDep = Nothing

    End Sub

    Public Sub Schedule80_IB_Details(ByRef das As DataSet)
        Dim mDataRow As DataRow

        ' The same GlYear rule applies: from 2014 on, this schedule is not filled.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IB As DataTable
        DataTableSchedule80_IB = New DataTable
        DataTableSchedule80_IB = das.Tables("Schedule80_IB")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IB'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first 80IB record is read. Each output column takes a fixed source column by
        ' position.
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            mDataRow = DataTableSchedule80_IB.NewRow()
            mDataRow("DeductSSIUs80_IB_3") = Val(RsDep.Fields("Fig_1").Value & "")
            mDataRow("DeductJKLocUs80_IB_4") = Val(RsDep.Fields("Fig_2").Value & "")
            mDataRow("DeductBackStatesUs80_IB_4") = Val(RsDep.Fields("Fig_3").Value & "")
            mDataRow("DeductBackDisttUs80_IB_5") = Val(RsDep.Fields("Fig_4").Value & "")
            mDataRow("DeductMultiplexUs80_IB_7A") = Val(RsDep.Fields("Fig_5").Value & "")
            mDataRow("DeductConvCentUs80_IB_7B") = Val(RsDep.Fields("Fig_6").Value & "")
            mDataRow("DeductScientificResUs80_IB_8A") = Val(RsDep.Fields("Fig_7").Value & "")
            mDataRow("DeductMinOilUs80_IB_9") = Val(RsDep.Fields("Fig_8").Value & "")
            mDataRow("DeductHousUs80_IB_10") = Val(RsDep.Fields("Fig_9").Value & "")
            mDataRow("DeductColdChainUs80_IB_11") = Val(RsDep.Fields("Fig_10").Value & "")
            mDataRow("DeductFruitVegUs80_IB_11A") = Val(RsDep.Fields("Fig_11").Value & "")
            mDataRow("DeductFoodGrainUs80_IB_11A") = Val(RsDep.Fields("Fig_12").Value & "")
            mDataRow("DeductRurHospUs80_IB_11B") = Val(RsDep.Fields("add").Value & "")
            mDataRow("TotSchedule80_IB") = Val(RsDep.Fields("city").Value & "")
            mDataRow(ITRNO & "_Id") = Val("1")
            DataTableSchedule80_IB.Rows.Add(mDataRow)
        End If
        RsDep.Close()
        RsDep = Nothing
    End Sub

    Public Sub Schedule80_IC_Details(ByRef das As DataSet)
        Dim DataTableDeductInNorthEast As DataTable
        Dim mDataRowDeductInNorthEast As DataRow
        Dim mDataRow As DataRow
        ' The same GlYear rule applies: from 2014 on, this schedule is not filled.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Exit Sub
        End If

        Dim DataTableSchedule80_IC As DataTable
        DataTableSchedule80_IC = New DataTable
        DataTableSchedule80_IC = das.Tables("Schedule80_IC")

        DataTableDeductInNorthEast = New DataTable
        DataTableDeductInNorthEast = das.Tables("DeductInNorthEast")

        Dim RsDep As ADODB.Recordset
        RsDep = New ADODB.Recordset
        RsDep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        RsDep.Open("select * from ret_Dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='80IC'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' One 80IC record feeds two rows. fig_1 to fig_3 and the fig_12 total go to Schedule80_IC,
        ' and fig_4 to fig_10 and the fig_11 total go to the north-east row.
        If RsDep.RecordCount > 0 Then
            RsDep.MoveFirst()
            mDataRow = DataTableSchedule80_IC.NewRow()
            mDataRow("DeductInSikkim") = Val(RsDep.Fields("Fig_1").Value & "")
            mDataRow("DeductInHimachalP") = Val(RsDep.Fields("Fig_2").Value & "")
            mDataRow("DeductInUttaranchal") = Val(RsDep.Fields("Fig_3").Value & "")
            mDataRow("TotSchedule80_IC") = Val(RsDep.Fields("Fig_12").Value & "")
            ' The north-east row carries the same id 952 as its Schedule80_IC_Id, which links the
            ' two rows.
            mDataRow("Schedule80_IC_Id") = Val("952")
            mDataRow(ITRNO & "_Id") = Val("1")
            DataTableSchedule80_IC.Rows.Add(mDataRow)

            mDataRowDeductInNorthEast = DataTableDeductInNorthEast.NewRow()
            mDataRowDeductInNorthEast("Assam") = Val(RsDep.Fields("Fig_4").Value & "")
            mDataRowDeductInNorthEast("ArunachalPradesh") = Val(RsDep.Fields("Fig_5").Value & "")
            mDataRowDeductInNorthEast("Manipur") = Val(RsDep.Fields("Fig_6").Value & "")
            mDataRowDeductInNorthEast("Mizoram") = Val(RsDep.Fields("Fig_7").Value & "")
            mDataRowDeductInNorthEast("Meghalaya") = Val(RsDep.Fields("Fig_8").Value & "")
            mDataRowDeductInNorthEast("Nagaland") = Val(RsDep.Fields("Fig_9").Value & "")
            mDataRowDeductInNorthEast("Tripura") = Val(RsDep.Fields("Fig_10").Value & "")
            ' The north-east total is copied from fig_11 and is not recomputed from the seven
            ' state figures.
            mDataRowDeductInNorthEast("TotDeductInNorthEast") = Val(RsDep.Fields("Fig_11").Value & "")
            mDataRowDeductInNorthEast("Schedule80_IC_Id") = Val("952")
            DataTableDeductInNorthEast.Rows.Add(mDataRowDeductInNorthEast)
        End If
        RsDep.Close()
        RsDep = Nothing
    End Sub

    ''' <summary>
    ''' Adds one ScheduleTCS header row (id 955) under return row 1, then one TCS row and one
    ''' collector row per nonzero TCS record.
    ''' </summary>
    Public Sub ScheduleTCS_Details(ByRef das As DataSet)
        TCS_2015 = 0


        ' Both ids start here and rise together once per written record, so each TCS row, its
        ' collector row and any address row share a step.
        Dim TCS_Id As Double = 359
        Dim EmployerOrDeductorOrCollectDetl_Id As Double = 358
        Dim dt As New DataTable
        dt = das.Tables("ScheduleTCS")

        Dim dr As DataRow
        Dim dt1 As New DataTable
        dt1 = das.Tables("TCS")

        Dim dr1 As DataRow
        Dim dt2 As New DataTable
        dt2 = das.Tables("EmployerOrDeductorOrCollectDetl")

        Dim dr2 As DataRow
        Dim dt3 As New DataTable
        dt3 = das.Tables("AddressDetail")

        Dim dr3 As DataRow
        'tcs
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' bank_amt is compared as text here, so a value like '0.00' still comes back; the Val
        ' checks below drop such records.
        rs.Open("select * from ret_taxes where bank_amt <> '0' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TCS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            While rs.EOF = False AndAlso Val(rs.Fields("bank_amt").Value & "") = 0
                rs.MoveNext()
            End While
            If rs.EOF Then

            Else


                dr = dt.NewRow
                dr("ScheduleTCS_Id") = Val(955)
                dr(ITRNO & "_Id") = Val(1)
                dt.Rows.Add(dr)

                Do While Not rs.EOF
                    If Val(rs.Fields("bank_amt").Value & "") = 0 Then

                    Else
                        dr1 = dt1.NewRow
                        dr1("TotalTCS") = Val(rs.Fields("bank_amt").Value & "")
                        dr1("AmtTCSClaimedThisYear") = Val(rs.Fields("last_amt").Value & "")
                        ' Running total of the amounts claimed this year across every written
                        ' record; it is reset to 0 at the start of this method.
                        TCS_2015 = TCS_2015 + Val(rs.Fields("last_amt").Value & "")
                        dr1("TCS_Id") = Val(TCS_Id)
                        dr1("ScheduleTCS_Id") = Val(955)
                        dt1.Rows.Add(dr1)


                        dr2 = dt2.NewRow

                        dr2("TAN") = rs.Fields("tan").Value
                        dr2("EmployerOrDeductorOrCollecterName") = rs.Fields("name_bank").Value & ""
                        ' Glyear's first four characters give the assessment year, e.g. "2010-11"
                        ' gives 2010. Val of a non-numeric start gives 0, which counts as before
                        ' 2011. Only then does the detail row get its own id, so that an address
                        ' row can point to it.
                        If Val(Mid(Glyear, 1, 4)) < 2011 Then dr2("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                        dr2("TCS_Id") = Val(TCS_Id)
                        dt2.Rows.Add(dr2)

                        If Val(Mid(Glyear, 1, 4)) < 2011 Then
                            dr3 = dt3.NewRow
                            dr3("AddrDetail") = rs.Fields("add_bank1").Value & ""
                            dr3("CityOrTownOrDistrict") = rs.Fields("add_bank2").Value & ""
                            dr3("StateCode") = GetStateCode(rs.Fields("state").Value & "")
                            dr3("PinCode") = Val(rs.Fields("pin").Value & "")
                            dr3("EmployerOrDeductorOrCollectDetl_Id") = Val(EmployerOrDeductorOrCollectDetl_Id)
                            dt3.Rows.Add(dr3)
                        End If
                        ' Ids advance only for records actually written, so they stay consecutive
                        ' when zero amounts are skipped.
                        EmployerOrDeductorOrCollectDetl_Id = EmployerOrDeductorOrCollectDetl_Id + 1
                        TCS_Id = TCS_Id + 1
                    End If
                    rs.MoveNext()
                Loop
            End If
        End If
        rs.Close()
        rs = Nothing


    End Sub

End Class

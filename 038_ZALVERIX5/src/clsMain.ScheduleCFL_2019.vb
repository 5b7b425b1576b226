' Fills the carry-forward loss part of a DataSet from one ret_cfloss record looked up by the
' current code. ScheduleCFL_Details_2019 first adds four unsigned columns to CarryFwdLossDetail
' for years from 2019. It then reads the first matching record and writes a fixed tree of rows:
' one ScheduleCFL parent, one parent plus one CarryFwdLossDetail row for each earlier year that
' has any nonzero loss, and four LossSummaryDetail rows. Child rows point at their parents through
' constant ids, so every table and column named here must already exist in the DataSet. The
' class-level GlYear, Glcode and the open connection con must be set before the call.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data
Imports System.Data.OleDb
Imports System.DBNull
Partial Public Class clsMain


    ''' <summary>
    ''' Only the first row of the query is read; further rows for the same code are ignored. Every
    ''' year test takes Val of the first four characters of GlYear, so "2019-20" gives 2019. An
    ''' empty or non-numeric GlYear gives 0, which takes every "&lt; year" branch and no "&gt;=
    ''' year" branch.
    ''' </summary>
    Sub ScheduleCFL_Details_2019(ByRef das As DataSet)
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            ' Columns.Add throws when the name is already present, so this runs at most once per
            ' DataSet for such years. For earlier years these four columns must already be in
            ' CarryFwdLossDetail, because the year slots below write them on every path. As UInt64
            ' columns they cannot hold a negative value, such as a business loss whose subtraction
            ' falls below zero.
            das.Tables("CarryFwdLossDetail").Columns.Add("HPLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("BusLossOthThanSpecLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("STCGLossCF", System.Type.GetType("System.UInt64"))
            das.Tables("CarryFwdLossDetail").Columns.Add("LTCGLossCF", System.Type.GetType("System.UInt64"))
        End If
        Dim TableCfl As New DataTable
        Dim RowCfl As DataRow
        ' Rows are added to the DataSet's own table, so the caller's das sees every row built
        ' below. Each row is tied to its year only by which LossCF...Id column it sets.
        TableCfl = das.Tables("CarryFwdLossDetail")
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and its single quotes are doubled, so the value stays one SQL string
        ' literal. A client-side static cursor gives RecordCount a real count. Open comes before
        ' the Try, so if it fails the Finally block does not run and there is nothing to close.
        rs1.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Try

        ' When no record matches, no rows are added at all, not even the ScheduleCFL parent.
        If rs1.RecordCount > 0 Then
            ' Moves to the first record; this single record feeds every section below.
            rs1.MoveFirst()

            Dim TableScheduleCFL As New DataTable
            Dim RowScheduleCFL As DataRow
            TableScheduleCFL = das.Tables("ScheduleCFL")
            RowScheduleCFL = TableScheduleCFL.NewRow
            ' Id 33 is the constant that every section parent below carries in ScheduleCFL_Id. The
            ' numbers 34 to 46 are used the same way for the year and summary sections, so
            ' changing one of them means changing it at both the parent and the child.
            RowScheduleCFL("ScheduleCFL_Id") = Val("33")
            RowScheduleCFL("ZALVERIX5_Id") = Val("1")
            TableScheduleCFL.Rows.Add(RowScheduleCFL)

            ' Each year slot is written only when at least one of its seven tested fields is
            ' nonzero. Field suffixes map to years: _0 is the seventh previous year, _7 the sixth,
            ' and so on down to _2 for the previous year and _1 for the current one. Or does not
            ' short-circuit, so all seven fields are read each time. fig_5_0 is not among the
            ' tested fields, so a slot whose only nonzero value is fig_5_0 produces no row.
            If Val(rs1.Fields("fig_7_0").Value) <> 0 Or Val(rs1.Fields("fig_3_0").Value) <> 0 Or Val(rs1.Fields("fig_b_0").Value) <> 0 Or Val(rs1.Fields("fig_4_0").Value) <> 0 Or Val(rs1.Fields("fig_t_0").Value) <> 0 Or Val(rs1.Fields("fig_c_0").Value) <> 0 Or Val(rs1.Fields("fig_9_0").Value) <> 0 Then
                Dim TableLossCFFromPrev7thYearFromAY As New DataTable
                Dim RowLossCFFromPrev7thYearFromAY As DataRow
                TableLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                RowLossCFFromPrev7thYearFromAY = TableLossCFFromPrev7thYearFromAY.NewRow
                RowLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("34")
                RowLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33")
                TableLossCFFromPrev7thYearFromAY.Rows.Add(RowLossCFFromPrev7thYearFromAY)

                RowCfl = TableCfl.NewRow
                ' Appending an empty string turns the field into text, so MdaDate is always passed
                ' a string even when the field holds no date.
                RowCfl("DateOfFiling") = MdaDate(rs1.Fields("fig_2_0").Value & "")
                RowCfl("HPLossCF") = Val(rs1.Fields("fig_3_0").Value)
                ' The oldest slot takes fig_5_0 directly as the business loss. Every other slot
                ' derives it as fig_b minus fig_4 minus fig_7.
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_5_0").Value)
                ' For years from 2018, slots _0 to _5 keep no speculative or race-horse value at
                ' all. Only slots _4 to _1 save the speculative figure, in a string field.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_0").Value)
                End If
                RowCfl("STCGLossCF") = Val(rs1.Fields("fig_t_0").Value)
                RowCfl("LTCGLossCF") = Val(rs1.Fields("fig_c_0").Value)
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    RowCfl("OthSrcLossRaceHorseCF") = Val(rs1.Fields("fig_9_0").Value)
                End If
                ' Setting parent id 34 is what places this detail row under the seventh-year
                ' section.
                RowCfl("LossCFFromPrev7thYearFromAY_Id") = Val("34")
                TableCfl.Rows.Add(RowCfl)
            End If
            ' Sixth-year slot, parent id 35, read from the _7 fields.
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
                ' Example: fig_b_7 = 100000, fig_4_7 = 20000 and fig_7_7 = 5000 give 75000, which
                ' is the business loss net of the amounts held in fig_4_7 and fig_7_7.
                RowCfl("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_7").Value) - Val(rs1.Fields("fig_4_7").Value) - Val(rs1.Fields("fig_7_7").Value)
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

            ' Fifth-year slot, parent id 36, read from the _6 fields.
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

            ' Fourth-year slot, parent id 37, read from the _5 fields.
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

            ' Third-year slot, parent id 38, read from the _4 fields. From this slot onward the
            ' specified-business column and the speculative-loss string are also filled.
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
                    ' From 2018 the speculative loss has no column in the row. It is kept instead
                    ' as a finished element string in the class-level Loss4; Loss3, Loss2 and
                    ' Loss1 do the same for the newer slots. These fields are not reset when their
                    ' slot is skipped, so they keep whatever value they held before.
                    Loss4 = "<LossFrmSpecBusCF>" & Val(rs1.Fields("fig_4_4").Value) & "</LossFrmSpecBusCF>"
                End If
                ' fig_7 gets its own column only in slots _4 to _1. The older slots only subtract
                ' it from the business loss.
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

            ' Second-year slot, parent id 39, read from the _3 fields.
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

            ' Previous-year slot, parent id 40, read from the _2 fields.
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

            ' Current-year slot, parent id 41, read from the _1 fields. Here the capital-gain
            ' columns are set before the year-dependent ones; this order does not change the
            ' result, because each column is written only once.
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

            ' Four LossSummaryDetail rows follow: totals from the _tot fields (parent 43),
            ' set-offs from _SET (parent 45), the current-year loss from _8 (parent 42) and the
            ' amount carried forward from _cf (parent 46). They are written whenever a record
            ' exists, even when all of their figures are zero.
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

            ' From 2020 the house-property and capital-gain columns of the summary rows are left
            ' unset, so they keep the column default.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_tot").Value)
            End If

            ' Example: fig_b_tot 300000, fig_4_tot 50000 and fig_7_tot 10000 give 240000. Unlike
            ' in the year slots, LossFrmSpecBusCF is written here for every year.
            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_tot").Value) - Val(rs1.Fields("fig_4_tot").Value) - Val(rs1.Fields("fig_7_tot").Value)
            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_tot").Value)

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_7_tot").Value)
            End If
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_tot").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_tot").Value)
            End If
            ' The race-horse figure is stored in every summary row whatever the year, whereas the
            ' year slots drop it from 2018.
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

            ' Each summary needs a fresh row, because reusing the previous one would overwrite a
            ' row already in the table.
            RowLossDetail = TableLossDetail.NewRow()
            ' For the set-off row, the 2020 cut-off covers the house-property and both
            ' capital-gain columns in a single block.
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_SET").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_SET").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_SET").Value)
            End If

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

            ' Current-year loss row, read from the _8 fields and linked to parent 42.
            RowLossDetail = TableLossDetail.NewRow()
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_8").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_8").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_8").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_8").Value) - Val(rs1.Fields("fig_4_8").Value) - Val(rs1.Fields("fig_7_8").Value)

            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_8").Value)
            ' The two checks overlap, and their order matters. For 2012 and 2013 only fig_sp35_8
            ' is stored; from 2014 the second assignment overwrites it with fig_7_8; before 2012
            ' the column is not set. Swapping the two blocks would let fig_sp35_8 win for every
            ' year from 2014.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                RowLossDetail("LossFrmSpecifiedBusCF") = Val(rs1.Fields("fig_sp35_8").Value)
            End If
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

            ' Carried-forward row, read from the _cf fields and linked to parent 46.
            RowLossDetail = TableLossDetail.NewRow()
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RowLossDetail("HPLossCF") = Val(rs1.Fields("fig_3_cf").Value)
                RowLossDetail("STCGLossCF") = Val(rs1.Fields("fig_t_cf").Value)
                RowLossDetail("LTCGLossCF") = Val(rs1.Fields("fig_c_cf").Value)
            End If

            RowLossDetail("BusLossOthThanSpecLossCF") = Val(rs1.Fields("fig_b_cf").Value) - Val(rs1.Fields("fig_4_cf").Value) - Val(rs1.Fields("fig_7_cf").Value)

            RowLossDetail("LossFrmSpecBusCF") = Val(rs1.Fields("fig_4_cf").Value)
            ' The same order rule applies as for the current-year row: fig_sp35_cf is used for
            ' 2012 and 2013, and fig_7_cf replaces it from 2014.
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
        Finally
        ' Runs whether or not filling the tables threw, so the recordset is closed on every path
        ' after a successful Open. Setting rs1 to Nothing then drops the reference.
        rs1.Close()
        rs1 = Nothing
        End Try
    End Sub



End Class

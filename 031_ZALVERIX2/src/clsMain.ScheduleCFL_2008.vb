' Copies one client's carried-forward loss record from the ret_cfloss table into a DataSet laid
' out as a parent/child tree of schedule tables. The single method opens an ADODB recordset on the
' class's shared connection con for the code held in Glcode. If a row exists, it adds one
' ScheduleCFL root row. For each year slot it then adds a header row with a fixed id, followed by
' a detail row that points back to that header. Year-by-year amounts go to CarryFwdLossDetail,
' while the total, adjustment, current-year and carried-forward figures go to LossSummaryDetail,
' all hanging from root id 33.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports SHDocVw

Partial Public Class clsMain


    ''' <summary>
    ''' The DataSet passed in must already hold every table named below. das.Tables returns Nothing
    ''' for a missing name, so the first NewRow on such a table throws. Rows are only appended, so
    ''' calling twice on the same DataSet repeats every fixed id.
    ''' </summary>
    Public Sub ScheduleCFL_Details_2008(ByRef das As DataSet)

        ' CarryFwdLossDetail receives one row per earlier year that has any nonzero figure. Each
        ' row is linked to its year header by that year's own id column.
        Dim myTablee As New DataTable
        myTablee = das.Tables("CarryFwdLossDetail")
        Dim newRowDw As DataRow

        ' A client-side static cursor makes RecordCount return a real count instead of -1. The
        ' check below depends on that.
        Dim rsMain As New ADODB.Recordset
        rsMain.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Glcode is trimmed and its single quotes are doubled before being placed inside the SQL
        ' literal. For example, " AB'1 " becomes 'AB''1'. Only the first matching record is read
        ' later, so any extra rows with the same code are ignored.
        rsMain.Open("select * from ret_cfloss where code = '" & Replace(VB.Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        Dim mtableTotalLossCFSummary As DataTable
        Dim mrowTotalLossCFSummary As DataRow
        Dim mtableLossSummaryDetail As DataTable
        Dim mrowLossSummaryDetail As DataRow

        Dim mtableLossCFFromPrev8thYearFromAY As DataTable
        Dim mrowLossCFFromPrev8thYearFromAY As DataRow

        Dim mtableLossCFFromPrev7thYearFromAY As DataTable
        Dim mrowLossCFFromPrev7thYearFromAY As DataRow

        Dim mtableLossCFFromPrev6thYearFromAY As DataTable
        Dim mrowLossCFFromPrev6thYearFromAY As DataRow

        Dim mtableLossCFFromPrev5thYearFromAY As DataTable
        Dim mrowLossCFFromPrev5thYearFromAY As DataRow

        Dim mtableLossCFFromPrev4thYearFromAY As DataTable
        Dim mrowLossCFFromPrev4thYearFromAY As DataRow

        Dim mtableLossCFFromPrev3rdYearFromAY As DataTable
        Dim mrowLossCFFromPrev3rdYearFromAY As DataRow

        Dim mtableLossCFFromPrev2ndYearFromAY As DataTable
        Dim mrowLossCFFromPrev2ndYearFromAY As DataRow

        Dim mtableLossCFFromPrevYrToAY As DataTable
        Dim mrowLossCFFromPrevYrToAY As DataRow

        Dim mtableTotalOfBFLossesEarlierYrs As DataTable
        Dim mrowTotalOfBFLossesEarlierYrs As DataRow

        Dim mtableAdjTotBFLossInBFLA As DataTable
        Dim mrowAdjTotBFLossInBFLA As DataRow

        Dim mtableCurrentAYloss As DataTable
        Dim mrowCurrentAYloss As DataRow

        Dim mtableScheduleCFL As DataTable
        Dim mrowScheduleCFL As DataRow

        ' With no matching record, nothing is added to any table and the method only closes the
        ' recordset.
        If rsMain.RecordCount > 0 Then
            rsMain.MoveFirst()

            ' The root row is added first, so the headers created later can reference
            ' ScheduleCFL_Id 33 through any relation the DataSet defines.
            mtableScheduleCFL = New DataTable
            mtableScheduleCFL = das.Tables("ScheduleCFL")
            mrowScheduleCFL = mtableScheduleCFL.NewRow()

            ' Val("33") yields the Double 33, which the column converts to its own type. Every
            ' header in this method reuses 33 as its parent key.
            mrowScheduleCFL("ScheduleCFL_Id") = Val("33")
            mrowScheduleCFL("ZALVERIX2_Id") = Val("1")

            mtableScheduleCFL.Rows.Add(mrowScheduleCFL)

            ' Column suffix 0 feeds the eighth earlier year. Suffixes 7 down to 1 feed the seventh
            ' through the immediately previous year, and suffix 8 feeds the current year further
            ' down. A slot is written when any of its fig_3, fig_t, fig_c or fig_9 values is
            ' nonzero. Since fig_9 is tested but never copied, a slot whose only nonzero value is
            ' fig_9 still gets rows whose three amounts are all 0.
            If Val(rsMain.Fields("fig_3_0").Value) <> 0 Or Val(rsMain.Fields("fig_t_0").Value) <> 0 Or Val(rsMain.Fields("fig_c_0").Value) <> 0 Or Val(rsMain.Fields("fig_9_0").Value) <> 0 Then
                mtableLossCFFromPrev8thYearFromAY = New DataTable
                mtableLossCFFromPrev8thYearFromAY = das.Tables("LossCFFromPrev8thYearFromAY")
                mrowLossCFFromPrev8thYearFromAY = mtableLossCFFromPrev8thYearFromAY.NewRow()

                mrowLossCFFromPrev8thYearFromAY("LossCFFromPrev8thYearFromAY_Id") = Val("34")
                mrowLossCFFromPrev8thYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev8thYearFromAY.Rows.Add(mrowLossCFFromPrev8thYearFromAY)

                ' The header row (id 34) is added before this detail row, which carries the same
                ' id in LossCFFromPrev8thYearFromAY_Id. Adding them in the other order could leave
                ' the detail without a parent if a relation enforces one.
                newRowDw = myTablee.NewRow
                ' Appending an empty string turns the field value into a string before it reaches
                ' MdaDate.
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_0").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_0").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_0").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_0").Value)
                newRowDw("LossCFFromPrev8thYearFromAY_Id") = Val("34")
                myTablee.Rows.Add(newRowDw)
            End If

            ' The seventh earlier year follows the same pattern with column suffix 7 and id 35.
            If Val(rsMain.Fields("fig_3_7").Value) <> 0 Or Val(rsMain.Fields("fig_t_7").Value) <> 0 Or Val(rsMain.Fields("fig_c_7").Value) <> 0 Or Val(rsMain.Fields("fig_9_7").Value) <> 0 Then
                mtableLossCFFromPrev7thYearFromAY = New DataTable
                mtableLossCFFromPrev7thYearFromAY = das.Tables("LossCFFromPrev7thYearFromAY")
                mrowLossCFFromPrev7thYearFromAY = mtableLossCFFromPrev7thYearFromAY.NewRow()

                mrowLossCFFromPrev7thYearFromAY("LossCFFromPrev7thYearFromAY_Id") = Val("35")
                mrowLossCFFromPrev7thYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev7thYearFromAY.Rows.Add(mrowLossCFFromPrev7thYearFromAY)

                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_7").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_7").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_7").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_7").Value)
                newRowDw("LossCFFromPrev7thYearFromAY_Id") = Val("35")
                myTablee.Rows.Add(newRowDw)
            End If

            ' The sixth earlier year uses suffix 6 and id 36.
            If Val(rsMain.Fields("fig_3_6").Value) <> 0 Or Val(rsMain.Fields("fig_t_6").Value) <> 0 Or Val(rsMain.Fields("fig_c_6").Value) <> 0 Or Val(rsMain.Fields("fig_9_6").Value) <> 0 Then
                mtableLossCFFromPrev6thYearFromAY = New DataTable
                mtableLossCFFromPrev6thYearFromAY = das.Tables("LossCFFromPrev6thYearFromAY")
                mrowLossCFFromPrev6thYearFromAY = mtableLossCFFromPrev6thYearFromAY.NewRow()

                mrowLossCFFromPrev6thYearFromAY("LossCFFromPrev6thYearFromAY_Id") = Val("36")
                mrowLossCFFromPrev6thYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev6thYearFromAY.Rows.Add(mrowLossCFFromPrev6thYearFromAY)

                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_6").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_6").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_6").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_6").Value)
                newRowDw("LossCFFromPrev6thYearFromAY_Id") = Val("36")
                myTablee.Rows.Add(newRowDw)
            End If

            ' The fifth earlier year uses suffix 5 and id 37. For example, if fig_t_5 is 1200 and
            ' the other three are 0, the test passes. A header row 37 is added, plus a detail row
            ' with HPLossCF 0, STCGLossCF 1200 and LTCGLossCF 0.
            If Val(rsMain.Fields("fig_3_5").Value) <> 0 Or Val(rsMain.Fields("fig_t_5").Value) <> 0 Or Val(rsMain.Fields("fig_c_5").Value) <> 0 Or Val(rsMain.Fields("fig_9_5").Value) <> 0 Then
                mtableLossCFFromPrev5thYearFromAY = New DataTable
                mtableLossCFFromPrev5thYearFromAY = das.Tables("LossCFFromPrev5thYearFromAY")
                mrowLossCFFromPrev5thYearFromAY = mtableLossCFFromPrev5thYearFromAY.NewRow()

                mrowLossCFFromPrev5thYearFromAY("LossCFFromPrev5thYearFromAY_Id") = Val("37")
                mrowLossCFFromPrev5thYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev5thYearFromAY.Rows.Add(mrowLossCFFromPrev5thYearFromAY)

                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_5").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_5").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_5").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_5").Value)
                newRowDw("LossCFFromPrev5thYearFromAY_Id") = Val("37")
                myTablee.Rows.Add(newRowDw)
            End If

            ' The fourth earlier year uses suffix 4 and id 38.
            If Val(rsMain.Fields("fig_3_4").Value) <> 0 Or Val(rsMain.Fields("fig_t_4").Value) <> 0 Or Val(rsMain.Fields("fig_c_4").Value) <> 0 Or Val(rsMain.Fields("fig_9_4").Value) <> 0 Then
                mtableLossCFFromPrev4thYearFromAY = New DataTable
                mtableLossCFFromPrev4thYearFromAY = das.Tables("LossCFFromPrev4thYearFromAY")
                mrowLossCFFromPrev4thYearFromAY = mtableLossCFFromPrev4thYearFromAY.NewRow()

                mrowLossCFFromPrev4thYearFromAY("LossCFFromPrev4thYearFromAY_Id") = Val("38")
                mrowLossCFFromPrev4thYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev4thYearFromAY.Rows.Add(mrowLossCFFromPrev4thYearFromAY)

                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_4").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_4").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_4").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_4").Value)
                newRowDw("LossCFFromPrev4thYearFromAY_Id") = Val("38")
                myTablee.Rows.Add(newRowDw)
            End If


            ' The third earlier year uses suffix 3 and id 39.
            If Val(rsMain.Fields("fig_3_3").Value) <> 0 Or Val(rsMain.Fields("fig_t_3").Value) <> 0 Or Val(rsMain.Fields("fig_c_3").Value) <> 0 Or Val(rsMain.Fields("fig_9_3").Value) <> 0 Then

                mtableLossCFFromPrev3rdYearFromAY = New DataTable
                mtableLossCFFromPrev3rdYearFromAY = das.Tables("LossCFFromPrev3rdYearFromAY")
                mrowLossCFFromPrev3rdYearFromAY = mtableLossCFFromPrev3rdYearFromAY.NewRow()

                mrowLossCFFromPrev3rdYearFromAY("LossCFFromPrev3rdYearFromAY_Id") = Val("39")
                mrowLossCFFromPrev3rdYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev3rdYearFromAY.Rows.Add(mrowLossCFFromPrev3rdYearFromAY)

                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_3").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_3").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_3").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_3").Value)
                newRowDw("LossCFFromPrev3rdYearFromAY_Id") = Val("39")
                myTablee.Rows.Add(newRowDw)
            End If


            ' The second earlier year uses suffix 2 and id 40.
            If Val(rsMain.Fields("fig_3_2").Value) <> 0 Or Val(rsMain.Fields("fig_t_2").Value) <> 0 Or Val(rsMain.Fields("fig_c_2").Value) <> 0 Or Val(rsMain.Fields("fig_9_2").Value) <> 0 Then
                mtableLossCFFromPrev2ndYearFromAY = New DataTable
                mtableLossCFFromPrev2ndYearFromAY = das.Tables("LossCFFromPrev2ndYearFromAY")
                mrowLossCFFromPrev2ndYearFromAY = mtableLossCFFromPrev2ndYearFromAY.NewRow()

                mrowLossCFFromPrev2ndYearFromAY("LossCFFromPrev2ndYearFromAY_Id") = Val("40")
                mrowLossCFFromPrev2ndYearFromAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrev2ndYearFromAY.Rows.Add(mrowLossCFFromPrev2ndYearFromAY)

                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_2").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_2").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_2").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_2").Value)
                newRowDw("LossCFFromPrev2ndYearFromAY_Id") = Val("40")
                myTablee.Rows.Add(newRowDw)
            End If

            ' The year just before the current one uses suffix 1 and id 41. It is the last slot
            ' written into CarryFwdLossDetail.
            If Val(rsMain.Fields("fig_3_1").Value) <> 0 Or Val(rsMain.Fields("fig_t_1").Value) <> 0 Or Val(rsMain.Fields("fig_c_1").Value) <> 0 Or Val(rsMain.Fields("fig_9_1").Value) <> 0 Then
                mtableLossCFFromPrevYrToAY = New DataTable
                mtableLossCFFromPrevYrToAY = das.Tables("LossCFFromPrevYrToAY")
                mrowLossCFFromPrevYrToAY = mtableLossCFFromPrevYrToAY.NewRow()

                mrowLossCFFromPrevYrToAY("LossCFFromPrevYrToAY_Id") = Val("41")
                mrowLossCFFromPrevYrToAY("ScheduleCFL_Id") = Val("33")

                mtableLossCFFromPrevYrToAY.Rows.Add(mrowLossCFFromPrevYrToAY)
                newRowDw = myTablee.NewRow
                newRowDw("DateOfFiling") = MdaDate(rsMain.Fields("fig_2_1").Value & "")
                newRowDw("HPLossCF") = Val(rsMain.Fields("fig_3_1").Value)
                newRowDw("STCGLossCF") = Val(rsMain.Fields("fig_t_1").Value)
                newRowDw("LTCGLossCF") = Val(rsMain.Fields("fig_c_1").Value)
                newRowDw("LossCFFromPrevYrToAY_Id") = Val("41")
                myTablee.Rows.Add(newRowDw)
            End If

            ' From here on, the header rows for the total (43), the adjustment (45) and the
            ' carried-forward figures (46) are added whether or not their amounts are zero. Only
            ' the current-year header (42) is conditional.
            mtableTotalOfBFLossesEarlierYrs = New DataTable
            mtableTotalOfBFLossesEarlierYrs = das.Tables("TotalOfBFLossesEarlierYrs")

            mtableLossSummaryDetail = New DataTable
            mtableLossSummaryDetail = das.Tables("LossSummaryDetail")

            mrowTotalOfBFLossesEarlierYrs = mtableTotalOfBFLossesEarlierYrs.NewRow()

            mrowTotalOfBFLossesEarlierYrs("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            mrowTotalOfBFLossesEarlierYrs("ScheduleCFL_Id") = Val("33")
            mtableTotalOfBFLossesEarlierYrs.Rows.Add(mrowTotalOfBFLossesEarlierYrs)

            ' LossSummaryDetail is shared by four different parents. Each row sets exactly one of
            ' the four parent id columns and leaves the other three unset. Here the _tot columns
            ' are linked to header 43.
            mrowLossSummaryDetail = mtableLossSummaryDetail.NewRow
            mrowLossSummaryDetail("HPLossCF") = Val(rsMain.Fields("fig_3_tot").Value)
            mrowLossSummaryDetail("STCGLossCF") = Val(rsMain.Fields("fig_t_tot").Value)
            mrowLossSummaryDetail("LTCGLossCF") = Val(rsMain.Fields("fig_c_tot").Value)
            mrowLossSummaryDetail("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            mtableLossSummaryDetail.Rows.Add(mrowLossSummaryDetail)


            ' Header 45 is added before the summary row that names it, in the same
            ' parent-then-child order used above.
            mtableAdjTotBFLossInBFLA = New DataTable
            mtableAdjTotBFLossInBFLA = das.Tables("AdjTotBFLossInBFLA")
            mrowAdjTotBFLossInBFLA = mtableAdjTotBFLossInBFLA.NewRow()

            mrowAdjTotBFLossInBFLA("AdjTotBFLossInBFLA_Id") = Val("45")
            mrowAdjTotBFLossInBFLA("ScheduleCFL_Id") = Val("33")
            mtableAdjTotBFLossInBFLA.Rows.Add(mrowAdjTotBFLossInBFLA)

            ' The _SET columns fill the summary row tied to header 45.
            mrowLossSummaryDetail = mtableLossSummaryDetail.NewRow
            mrowLossSummaryDetail("HPLossCF") = Val(rsMain.Fields("fig_3_SET").Value)
            mrowLossSummaryDetail("STCGLossCF") = Val(rsMain.Fields("fig_t_SET").Value)
            mrowLossSummaryDetail("LTCGLossCF") = Val(rsMain.Fields("fig_c_SET").Value)
            mrowLossSummaryDetail("AdjTotBFLossInBFLA_Id") = Val("45")
            mtableLossSummaryDetail.Rows.Add(mrowLossSummaryDetail)


            ' The current-year loss uses suffix 8 and the same four-value test as the earlier
            ' years. When it passes, its amounts go to LossSummaryDetail under id 42 rather than
            ' to CarryFwdLossDetail.
            If Val(rsMain.Fields("fig_3_8").Value) <> 0 Or Val(rsMain.Fields("fig_t_8").Value) <> 0 Or Val(rsMain.Fields("fig_c_8").Value) <> 0 Or Val(rsMain.Fields("fig_9_8").Value) <> 0 Then
                mtableCurrentAYloss = New DataTable
                mtableCurrentAYloss = das.Tables("CurrentAYloss")
                mrowCurrentAYloss = mtableCurrentAYloss.NewRow()

                mrowCurrentAYloss("CurrentAYloss_Id") = Val("42")
                mrowCurrentAYloss("ScheduleCFL_Id") = Val("33")

                mtableCurrentAYloss.Rows.Add(mrowCurrentAYloss)

                ' This row reuses the summary variable; each summary row is a fresh NewRow, so the
                ' rows already added remain unchanged.
                mrowLossSummaryDetail = mtableLossSummaryDetail.NewRow
                mrowLossSummaryDetail("HPLossCF") = Val(rsMain.Fields("fig_3_8").Value)
                mrowLossSummaryDetail("STCGLossCF") = Val(rsMain.Fields("fig_t_8").Value)
                mrowLossSummaryDetail("LTCGLossCF") = Val(rsMain.Fields("fig_c_8").Value)
                mrowLossSummaryDetail("CurrentAYloss_Id") = Val("42")
                mtableLossSummaryDetail.Rows.Add(mrowLossSummaryDetail)
            End If

            ' The carried-forward total (46) is always written last, with amounts read from the
            ' _cf columns.
            mtableTotalLossCFSummary = New DataTable
            mtableTotalLossCFSummary = das.Tables("TotalLossCFSummary")
            mrowTotalLossCFSummary = mtableTotalLossCFSummary.NewRow()

            mrowTotalLossCFSummary("TotalLossCFSummary_Id") = Val("46")
            mrowTotalLossCFSummary("ScheduleCFL_Id") = Val("33")
            mtableTotalLossCFSummary.Rows.Add(mrowTotalLossCFSummary)

            ' The _cf columns are copied as stored; none of the totals written here are recomputed
            ' from the yearly rows.
            mrowLossSummaryDetail = mtableLossSummaryDetail.NewRow
            mrowLossSummaryDetail("HPLossCF") = Val(rsMain.Fields("fig_3_cf").Value)
            mrowLossSummaryDetail("STCGLossCF") = Val(rsMain.Fields("fig_t_cf").Value)
            mrowLossSummaryDetail("LTCGLossCF") = Val(rsMain.Fields("fig_c_cf").Value)
            mrowLossSummaryDetail("TotalLossCFSummary_Id") = Val("46")
            mtableLossSummaryDetail.Rows.Add(mrowLossSummaryDetail)


        End If
        ' The recordset is closed on both paths: when a record was found and copied, and when no
        ' record matched.
        rsMain.Close()
        rsMain = Nothing

    End Sub

End Class

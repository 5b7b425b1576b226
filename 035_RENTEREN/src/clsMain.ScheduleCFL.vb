' Copies one client's carried-forward loss record from the ret_cfloss table into the ScheduleCFL
' part of a DataSet that the caller supplies. ScheduleCFL_Details looks the record up by the
' shared Glcode over the shared con connection. It then builds a single ScheduleCFL parent row and
' links child rows to it through ScheduleCFL_Id. These are earlier-year rows with their
' CarryFwdLossDetail rows, plus four summary rows whose figures go into LossSummaryDetail. The
' DataSet must already contain every named table with these columns, and the fixed ids 33 to 46
' are what tie each child row to its parent.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.Data.OleDb
Imports System.Math
Imports System.Security.Cryptography
Partial Public Class clsMain

	''' <summary>
	''' Only the first matching record is read, and when none exists the DataSet is left untouched.
	''' Every id is a fixed number, so calling this twice on the same DataSet tries to add a second
	''' copy of every row with the same ids.
	''' </summary>
	Public Sub ScheduleCFL_Details(ByRef das As DataSet)
        Dim DT As DataTable = New DataTable
        ' DT is the CarryFwdLossDetail table, and each earlier year adds at most one row to it.
        DT = das.Tables("CarryFwdLossDetail")
        Dim DR As DataRow
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side static cursor is used so that RecordCount below reports the actual number
        ' of rows instead of -1.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled so the value stays inside the SQL string literal,
        ' and surrounding spaces are trimmed first.
        rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()

            Dim ds As DataTable = New DataTable
            ds = das.Tables("ScheduleCFL")
            Dim DRds As DataRow = ds.NewRow
            ' Id 33 is the key that every child table below points back to through its
            ' ScheduleCFL_Id column. The second column's name is built from ITRNO, linking the
            ' schedule to row 1 of whatever table that names.
            DRds("ScheduleCFL_Id") = Val("33")
            DRds(ITRNO + "_Id") = Val("1")
            ds.Rows.Add(DRds)
            ' Every earlier-year block follows this pattern: a year is reported only when at least
            ' one of its six loss figures is non-zero, so a year that has only a filing date in
            ' fig_2 is skipped. Column suffix 0 holds 1999-00, then suffixes 7 down to 1 hold
            ' 2000-01 through 2006-07, with year ids 34 to 41 in calendar order.
            If ((Val(rs.Fields("fig_3_0").Value) <> 0) Or (Val(rs.Fields("fig_b_0").Value) <> 0) Or (Val(rs.Fields("fig_4_0").Value) <> 0) Or (Val(rs.Fields("fig_t_0").Value) <> 0) Or (Val(rs.Fields("fig_c_0").Value) <> 0) Or (Val(rs.Fields("fig_9_0").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr1999-00")
                ' The year row and its detail row carry the same year id, which is how the detail
                ' is tied to its year.
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr1999-00_Id") = Val("34")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                ' Appending an empty string turns the raw field into a string before MdaDate
                ' converts it.
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_0").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_0").Value)
                ' The fig_b figure includes the speculative part held in fig_4, so only the
                ' remainder goes here. For example, fig_b_0 of 50000 and fig_4_0 of 20000 give
                ' 30000 here and 20000 as LossFrmSpecBusCF.
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_0").Value) - Val(rs.Fields("fig_4_0").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_0").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_0").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_0").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_0").Value)
                DR("Yr1999-00_Id") = Val("34")
                DT.Rows.Add(DR)
            End If
            ' Suffix 7 is 2000-01, not the seventh year after 1999-00; from here the suffixes
            ' count down to 1 while the years count up.
            If ((Val(rs.Fields("fig_3_7").Value) <> 0) Or (Val(rs.Fields("fig_b_7").Value) <> 0) Or (Val(rs.Fields("fig_4_7").Value) <> 0) Or (Val(rs.Fields("fig_t_7").Value) <> 0) Or (Val(rs.Fields("fig_c_7").Value) <> 0) Or (Val(rs.Fields("fig_9_7").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2000-01")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2000-01_Id") = Val("35")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_7").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_7").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_7").Value) - Val(rs.Fields("fig_4_7").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_7").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_7").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_7").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_7").Value)
                DR("Yr2000-01_Id") = Val("35")
                DT.Rows.Add(DR)
            End If
            ' Suffix 6 maps to 2001-02 with id 36, following the same test and field layout as the
            ' blocks above.
            If ((Val(rs.Fields("fig_3_6").Value) <> 0) Or (Val(rs.Fields("fig_b_6").Value) <> 0) Or (Val(rs.Fields("fig_4_6").Value) <> 0) Or (Val(rs.Fields("fig_t_6").Value) <> 0) Or (Val(rs.Fields("fig_c_6").Value) <> 0) Or (Val(rs.Fields("fig_9_6").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2001-02")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2001-02_Id") = Val("36")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_6").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_6").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_6").Value) - Val(rs.Fields("fig_4_6").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_6").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_6").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_6").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_6").Value)
                DR("Yr2001-02_Id") = Val("36")
                DT.Rows.Add(DR)
            End If
            If ((Val(rs.Fields("fig_3_5").Value) <> 0) Or (Val(rs.Fields("fig_b_5").Value) <> 0) Or (Val(rs.Fields("fig_4_5").Value) <> 0) Or (Val(rs.Fields("fig_t_5").Value) <> 0) Or (Val(rs.Fields("fig_c_5").Value) <> 0) Or (Val(rs.Fields("fig_9_5").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2002-03")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2002-03_Id") = Val("37")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_5").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_5").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_5").Value) - Val(rs.Fields("fig_4_5").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_5").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_5").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_5").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_5").Value)
                DR("Yr2002-03_Id") = Val("37")
                DT.Rows.Add(DR)
            End If
            If ((Val(rs.Fields("fig_3_4").Value) <> 0) Or (Val(rs.Fields("fig_b_4").Value) <> 0) Or (Val(rs.Fields("fig_4_4").Value) <> 0) Or (Val(rs.Fields("fig_t_4").Value) <> 0) Or (Val(rs.Fields("fig_c_4").Value) <> 0) Or (Val(rs.Fields("fig_9_4").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2003-04")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2003-04_Id") = Val("38")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_4").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_4").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_4").Value) - Val(rs.Fields("fig_4_4").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_4").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_4").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_4").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_4").Value)
                DR("Yr2003-04_Id") = Val("38")
                DT.Rows.Add(DR)
            End If
            If ((Val(rs.Fields("fig_3_3").Value) <> 0) Or (Val(rs.Fields("fig_b_3").Value) <> 0) Or (Val(rs.Fields("fig_4_3").Value) <> 0) Or (Val(rs.Fields("fig_t_3").Value) <> 0) Or (Val(rs.Fields("fig_c_3").Value) <> 0) Or (Val(rs.Fields("fig_9_3").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2004-05")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2004-05_Id") = Val("39")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_3").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_3").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_3").Value) - Val(rs.Fields("fig_4_3").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_3").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_3").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_3").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_3").Value)
                DR("Yr2004-05_Id") = Val("39")
                DT.Rows.Add(DR)
            End If
            If ((Val(rs.Fields("fig_3_2").Value) <> 0) Or (Val(rs.Fields("fig_b_2").Value) <> 0) Or (Val(rs.Fields("fig_4_2").Value) <> 0) Or (Val(rs.Fields("fig_t_2").Value) <> 0) Or (Val(rs.Fields("fig_c_2").Value) <> 0) Or (Val(rs.Fields("fig_9_2").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2005-06")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2005-06_Id") = Val("40")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_2").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_2").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_2").Value) - Val(rs.Fields("fig_4_2").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_2").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_2").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_2").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_2").Value)
                DR("Yr2005-06_Id") = Val("40")
                DT.Rows.Add(DR)
            End If
            ' This is the last earlier year, suffix 1 with id 41. The summary section after it
            ' runs whether or not any year row was added.
            If ((Val(rs.Fields("fig_3_1").Value) <> 0) Or (Val(rs.Fields("fig_b_1").Value) <> 0) Or (Val(rs.Fields("fig_4_1").Value) <> 0) Or (Val(rs.Fields("fig_t_1").Value) <> 0) Or (Val(rs.Fields("fig_c_1").Value) <> 0) Or (Val(rs.Fields("fig_9_1").Value) <> 0)) Then
                Dim dt4 As DataTable = New DataTable
                dt4 = das.Tables("Yr2006-07")
                Dim DR4 As DataRow = dt4.NewRow
                DR4("Yr2006-07_Id") = Val("41")
                DR4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(DR4)
                DR = DT.NewRow
                DR("DateOfFiling") = MdaDate(rs.Fields("fig_2_1").Value & "")
                DR("HPLossCF") = Val(rs.Fields("fig_3_1").Value)
                DR("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_1").Value) - Val(rs.Fields("fig_4_1").Value)
                DR("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_1").Value)
                DR("STCGLossCF") = Val(rs.Fields("fig_t_1").Value)
                DR("LTCGLossCF") = Val(rs.Fields("fig_c_1").Value)
                DR("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_1").Value)
                DR("Yr2006-07_Id") = Val("41")
                DT.Rows.Add(DR)
            End If
            ' Once a record exists, the four summary sections below are always written, even when
            ' every figure is zero. Each one is a parent row plus one LossSummaryDetail row that
            ' names its parent through that parent's own Id column.
            Dim dt2 As DataTable = New DataTable
            dt2 = das.Tables("TotalOfBFLossesEarlierYrs")
            Dim dt3 As DataTable = New DataTable
            dt3 = das.Tables("LossSummaryDetail")
            Dim DR2, dr3 As DataRow
            ' Id 43 links the earlier-year total to the schedule, and the LossSummaryDetail row
            ' below repeats it.
            DR2 = dt2.NewRow
            DR2("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            DR2("ScheduleCFL_Id") = Val("33")
            dt2.Rows.Add(DR2)
            dr3 = dt3.NewRow
            ' The _tot columns fill the summary linked to TotalOfBFLossesEarlierYrs, using the
            ' same business-minus-speculative split as the yearly rows.
            dr3("HPLossCF") = Val(rs.Fields("fig_3_tot").Value)
            dr3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_tot").Value) - Val(rs.Fields("fig_4_tot").Value)
            dr3("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_tot").Value)
            dr3("STCGLossCF") = Val(rs.Fields("fig_t_tot").Value)
            dr3("LTCGLossCF") = Val(rs.Fields("fig_c_tot").Value)
            dr3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_tot").Value)
            ' Race horse loss has no source column and is set to zero in every summary row. The
            ' yearly detail rows leave it unset.
            dr3("OthSrcLossRaceHorseCF") = Val("0")
            dr3("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dt3.Rows.Add(dr3)
            Dim dt33 As DataTable = New DataTable
            dt33 = das.Tables("AdjTotBFLossInBFLA")
            Dim dr33 As DataRow
            dr33 = dt33.NewRow
            dr33("AdjTotBFLossInBFLA_Id") = Val("45")
            dr33("ScheduleCFL_Id") = Val("33")
            dt33.Rows.Add(dr33)
            dr3 = dt3.NewRow
            ' The _SET columns fill the LossSummaryDetail row linked to AdjTotBFLossInBFLA id 45.
            dr3("HPLossCF") = Val(rs.Fields("fig_3_SET").Value)
            dr3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_SET").Value) - Val(rs.Fields("fig_4_SET").Value)
            dr3("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_SET").Value)
            dr3("STCGLossCF") = Val(rs.Fields("fig_t_SET").Value)
            dr3("LTCGLossCF") = Val(rs.Fields("fig_c_SET").Value)
            dr3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_SET").Value)
            dr3("OthSrcLossRaceHorseCF") = Val("0")
            dr3("AdjTotBFLossInBFLA_Id") = Val("45")
            dt3.Rows.Add(dr3)
            Dim dt1 As DataTable = New DataTable
            dt1 = das.Tables("Yr2007-08")
            Dim DR1 As DataRow
            DR1 = dt1.NewRow
            ' Suffix 8 is 2007-08 with id 42. Unlike the earlier years, it is added even when all
            ' its figures are zero, and its figures go into LossSummaryDetail rather than
            ' CarryFwdLossDetail.
            DR1("Yr2007-08_Id") = Val("42")
            DR1("ScheduleCFL_Id") = Val("33")
            dt1.Rows.Add(DR1)
            dr3 = dt3.NewRow
            dr3("HPLossCF") = Val(rs.Fields("fig_3_8").Value)
            dr3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_8").Value) - Val(rs.Fields("fig_4_8").Value)
            dr3("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_8").Value)
            dr3("STCGLossCF") = Val(rs.Fields("fig_t_8").Value)
            dr3("LTCGLossCF") = Val(rs.Fields("fig_c_8").Value)
            dr3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_8").Value)
            dr3("OthSrcLossRaceHorseCF") = Val("0")
            dr3("Yr2007-08_Id") = Val("42")
            dt3.Rows.Add(dr3)
            Dim dt5 As DataTable = New DataTable
            dt5 = das.Tables("TotalLossCFSummary")
            Dim dr5 As DataRow
            dr5 = dt5.NewRow
            dr5("TotalLossCFSummary_Id") = Val("46")
            dr5("ScheduleCFL_Id") = Val("33")
            dt5.Rows.Add(dr5)
            dr3 = dt3.NewRow
            ' The _cf columns fill the LossSummaryDetail row linked to TotalLossCFSummary id 46,
            ' again with fig_4 taken out of the fig_b figure.
            dr3("HPLossCF") = Val(rs.Fields("fig_3_cf").Value)
            dr3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_cf").Value) - Val(rs.Fields("fig_4_cf").Value)
            dr3("LossFrmSpecBusCF") = Val(rs.Fields("fig_4_cf").Value)
            dr3("STCGLossCF") = Val(rs.Fields("fig_t_cf").Value)
            dr3("LTCGLossCF") = Val(rs.Fields("fig_c_cf").Value)
            dr3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_cf").Value)
            dr3("OthSrcLossRaceHorseCF") = Val("0")
            dr3("TotalLossCFSummary_Id") = Val("46")
            dt3.Rows.Add(dr3)
        End If
        ' Closing sits outside the record check, so it runs both when a record was found and when
        ' none was.
        rs.Close()
        rs = Nothing
    End Sub

End Class

' Reads one carry-forward-loss record for the current code from the ret_cfloss table over the
' shared ADODB connection, and turns it into rows of the caller's DataSet. A single parent
' ScheduleCFL row with the fixed id 33 is created first. Each earlier assessment year then gets a
' link row in its own year table and a detail row in CarryFwdLossDetail, but only when that year
' has a non-zero figure. Four summary rows then always go into LossSummaryDetail, each behind its
' own link row. Every row is tied to its parent through constant ids, so the same ids come out on
' every call.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class clsMain
	''' <summary>
	''' Fills the tables of das in place; the caller supplies the DataSet, which must already hold
	''' every table and column named below. Glcode and con are class members, so they must be set
	''' before this is called.
	''' </summary>
	Public Sub ScheduleCFL_Details(ByRef das As DataSet)
        Dim rsTable As New DataTable
        ' rsTable is the detail table that receives the per-year rows, until the summary section
        ' points it at LossSummaryDetail instead.
        rsTable = das.Tables("CarryFwdLossDetail")
        Dim dtblRow As DataRow
		Dim oResultset As New ADODB.Recordset
        'adjustments for built-in structure for CARRY FORWARD LOSS
        'select data from db into resultset
        oResultset.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the trimmed code are doubled so that they stay inside the SQL literal;
        ' for example A'1 is sent as 'A''1'.
        oResultset.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim dtblTable As DataTable
        Dim dtblRow1 As DataRow
        ' When no record matches the code, the method adds nothing to any table, not even the
        ' ScheduleCFL parent row, and only closes the recordset.
        If oResultset.RecordCount > 0 Then
            ' Only the first matching record is read; any further records with the same code are
            ' ignored.
            oResultset.MoveFirst()
            '*** For Row 1999-00 and 2000-01 ***
            dtblTable = New DataTable
            dtblTable = das.Tables("ScheduleCFL")
            ' The parent row is added before any child row, so every link row below refers to a
            ' ScheduleCFL_Id of 33 that already exists.
            dtblRow1 = dtblTable.NewRow
            dtblRow1("ScheduleCFL_Id") = Val("33")
            dtblRow1("ZALVERIX5_Id") = Val("1")
            dtblTable.Rows.Add(dtblRow1)

            'Adding rows for Schedule-CFL
            If Not (Val(oResultset.Fields("fig_3_0").Value) = 0 And Val(oResultset.Fields("fig_b_0").Value) = 0 And Val(oResultset.Fields("fig_4_0").Value) = 0 And Val(oResultset.Fields("fig_t_0").Value) = 0 And Val(oResultset.Fields("fig_c_0").Value) = 0 And Val(oResultset.Fields("fig_9_0").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr1999-00")
                ' The year link row is added before the detail row because the detail row carries
                ' the same year id (34 here) to point at it.
                dtblRow = dtblTable.NewRow
                dtblRow("Yr1999-00_Id") = Val("34")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                ' Concatenating with an empty string turns a null field into text before MdaDate
                ' receives it.
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_0").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_0").Value)
                ' The business figure is stored net of the speculative figure: fig_b_0 = 50000
                ' with fig_4_0 = 20000 gives 30000, while LossFrmSpecBusCF gets the 20000 on the
                ' next line.
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_0").Value) - Val(oResultset.Fields("fig_4_0").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_0").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_0").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_0").Value)
                ' This column is never read from the record; it is always written as zero, for
                ' every year and for every summary row.
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_0").Value)
                dtblRow("Yr1999-00_Id") = Val("34")
                rsTable.Rows.Add(dtblRow)
            End If

            ' The year blocks repeat the same pattern with the column suffix counting down as the
            ' year advances: suffix 7 gives 2000-01 (id 35), 6 gives 2001-02 (id 36), and so on
            ' down to 1, which gives 2006-07 (id 41).
            If Not (Val(oResultset.Fields("fig_3_7").Value) = 0 And Val(oResultset.Fields("fig_b_7").Value) = 0 And Val(oResultset.Fields("fig_4_7").Value) = 0 And Val(oResultset.Fields("fig_t_7").Value) = 0 And Val(oResultset.Fields("fig_c_7").Value) = 0 And Val(oResultset.Fields("fig_9_7").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2000-01")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2000-01_Id") = Val("35")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_7").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_7").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_7").Value) - Val(oResultset.Fields("fig_4_7").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_7").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_7").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_7").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_7").Value)
                dtblRow("Yr2000-01_Id") = Val("35")
                rsTable.Rows.Add(dtblRow)
            End If

            '*** For Row 2001-02 ***
            If Not (Val(oResultset.Fields("fig_3_6").Value) = 0 And Val(oResultset.Fields("fig_b_6").Value) = 0 And Val(oResultset.Fields("fig_4_6").Value) = 0 And Val(oResultset.Fields("fig_t_6").Value) = 0 And Val(oResultset.Fields("fig_c_6").Value) = 0 And Val(oResultset.Fields("fig_9_6").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2001-02")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2001-02_Id") = Val("36")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_6").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_6").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_6").Value) - Val(oResultset.Fields("fig_4_6").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_6").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_6").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_6").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_6").Value)
                dtblRow("Yr2001-02_Id") = Val("36")
                rsTable.Rows.Add(dtblRow)
            End If
            '*** For Row 2002-03 ***
            If Not (Val(oResultset.Fields("fig_3_5").Value) = 0 And Val(oResultset.Fields("fig_b_5").Value) = 0 And Val(oResultset.Fields("fig_4_5").Value) = 0 And Val(oResultset.Fields("fig_t_5").Value) = 0 And Val(oResultset.Fields("fig_c_5").Value) = 0 And Val(oResultset.Fields("fig_9_5").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2002-03")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2002-03_Id") = Val("37")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_5").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_5").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_5").Value) - Val(oResultset.Fields("fig_4_5").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_5").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_5").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_5").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_5").Value)
                dtblRow("Yr2002-03_Id") = Val("37")
                rsTable.Rows.Add(dtblRow)
            End If
            '*** For Row 2003-04 ***

            If Not (Val(oResultset.Fields("fig_3_4").Value) = 0 And Val(oResultset.Fields("fig_b_4").Value) = 0 And Val(oResultset.Fields("fig_4_4").Value) = 0 And Val(oResultset.Fields("fig_t_4").Value) = 0 And Val(oResultset.Fields("fig_c_4").Value) = 0 And Val(oResultset.Fields("fig_9_4").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2003-04")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2003-04_Id") = Val("38")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_4").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_4").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_4").Value) - Val(oResultset.Fields("fig_4_4").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_4").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_4").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_4").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_4").Value)
                dtblRow("Yr2003-04_Id") = Val("38")
                rsTable.Rows.Add(dtblRow)
            End If

            '*** For Row 2004-05 ***
            If Not (Val(oResultset.Fields("fig_3_3").Value) = 0 And Val(oResultset.Fields("fig_b_3").Value) = 0 And Val(oResultset.Fields("fig_4_3").Value) = 0 And Val(oResultset.Fields("fig_t_3").Value) = 0 And Val(oResultset.Fields("fig_c_3").Value) = 0 And Val(oResultset.Fields("fig_9_3").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2004-05")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2004-05_Id") = Val("39")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_3").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_3").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_3").Value) - Val(oResultset.Fields("fig_4_3").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_3").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_3").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_3").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_3").Value)
                dtblRow("Yr2004-05_Id") = Val("39")
                rsTable.Rows.Add(dtblRow)
            End If

            '*** For Row 2005-06 ***
            If Not (Val(oResultset.Fields("fig_3_2").Value) = 0 And Val(oResultset.Fields("fig_b_2").Value) = 0 And Val(oResultset.Fields("fig_4_2").Value) = 0 And Val(oResultset.Fields("fig_t_2").Value) = 0 And Val(oResultset.Fields("fig_c_2").Value) = 0 And Val(oResultset.Fields("fig_9_2").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2005-06")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2005-06_Id") = Val("40")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_2").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_2").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_2").Value) - Val(oResultset.Fields("fig_4_2").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_2").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_2").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_2").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_2").Value)
                dtblRow("Yr2005-06_Id") = Val("40")
                rsTable.Rows.Add(dtblRow)
            End If

            '*** For Row 2006-07 ***
            If Not (Val(oResultset.Fields("fig_3_1").Value) = 0 And Val(oResultset.Fields("fig_b_1").Value) = 0 And Val(oResultset.Fields("fig_4_1").Value) = 0 And Val(oResultset.Fields("fig_t_1").Value) = 0 And Val(oResultset.Fields("fig_c_1").Value) = 0 And Val(oResultset.Fields("fig_9_1").Value) = 0) Then
                dtblTable = New DataTable
                dtblTable = das.Tables("Yr2006-07")
                dtblRow = dtblTable.NewRow
                dtblRow("Yr2006-07_Id") = Val("41")
                dtblRow("ScheduleCFL_Id") = Val("33")
                dtblTable.Rows.Add(dtblRow)
                'now add row
                dtblRow = rsTable.NewRow
                dtblRow("DateOfFiling") = MdaDate(oResultset.Fields("fig_2_1").Value & "")
                dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_1").Value)
                dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_1").Value) - Val(oResultset.Fields("fig_4_1").Value)
                dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_1").Value)
                dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_1").Value)
                dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_1").Value)
                dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
                dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_1").Value)
                dtblRow("Yr2006-07_Id") = Val("41")
                rsTable.Rows.Add(dtblRow)
            End If

            'Add rows for FOR SUMMARY OF ABOVE DETAILS
            'Summary -Total of earlier year losses b/fwd
            dtblTable = New DataTable
            ' From here on, the link rows go into the summary tables and the value rows go into
            ' LossSummaryDetail. Because rsTable is repointed here, the year detail table receives
            ' no more rows.
            dtblTable = das.Tables("TotalOfBFLossesEarlierYrs")
            rsTable = New DataTable
            rsTable = das.Tables("LossSummaryDetail")
            Dim dtblRow2 As DataRow
            ' The summary rows are added whenever a record exists, with no zero test, so all four
            ' appear even when every figure is zero.
            dtblRow2 = dtblTable.NewRow
            dtblRow2("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dtblRow2("ScheduleCFL_Id") = Val("33")
            dtblTable.Rows.Add(dtblRow2)

            dtblRow = rsTable.NewRow
            ' The _tot columns fill the total-of-earlier-years row, using the same net business
            ' subtraction as the year rows. Unlike the year rows, summary rows carry no
            ' DateOfFiling.
            dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_tot").Value)
            dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_tot").Value) - Val(oResultset.Fields("fig_4_tot").Value)
            dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_tot").Value)
            dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_tot").Value)
            dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_tot").Value)
            dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
            dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_tot").Value)
            dtblRow("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            rsTable.Rows.Add(dtblRow)

            dtblTable = New DataTable
            ' Link id 45 ties the adjustment row to the parent; dtblRow2 is reused for each
            ' summary link row, which is safe because every row is added before the variable is
            ' reassigned.
            dtblTable = das.Tables("AdjTotBFLossInBFLA")
            dtblRow2 = dtblTable.NewRow
            dtblRow2("AdjTotBFLossInBFLA_Id") = Val("45")
            dtblRow2("ScheduleCFL_Id") = Val("33")
            dtblTable.Rows.Add(dtblRow2)

            dtblRow = rsTable.NewRow
            ' The _SET columns supply the adjustment figures; for example fig_b_SET = 8000 with
            ' fig_4_SET = 3000 stores 5000 as the non-speculative business amount.
            dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_SET").Value)
            dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_SET").Value) - Val(oResultset.Fields("fig_4_SET").Value)
            dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_SET").Value)
            dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_SET").Value)
            dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_SET").Value)
            dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
            dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_set").Value)
            dtblRow("AdjTotBFLossInBFLA_Id") = Val("45")
            rsTable.Rows.Add(dtblRow)
            'Summary - Current Year's income(+) and losses(-)
            dtblTable = New DataTable
            ' The current-year row goes into the Yr2007-08 table with id 42 and is filled from
            ' suffix 8, the suffix that follows the earlier years' 0 to 7.
            dtblTable = das.Tables("Yr2007-08")
            dtblRow2 = dtblTable.NewRow
            dtblRow2("Yr2007-08_Id") = Val("42")
            dtblRow2("ScheduleCFL_Id") = Val("33")
            dtblTable.Rows.Add(dtblRow2)

            dtblRow = rsTable.NewRow
            ' Suffix 8 holds the current year's figures; here they are copied without the non-zero
            ' test that the earlier years use.
            dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_8").Value)
            dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_8").Value) - Val(oResultset.Fields("fig_4_8").Value)
            dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_8").Value)
            dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_8").Value)
            dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_8").Value)
            dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
            dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_8").Value)
            dtblRow("Yr2007-08_Id") = Val("42")
            rsTable.Rows.Add(dtblRow)
            'Summary-Total Loss remaning to be cf
            dtblTable = New DataTable
            ' The last summary row, with link id 46, carries the totals that remain to be carried
            ' forward.
            dtblTable = das.Tables("TotalLossCFSummary")
            dtblRow2 = dtblTable.NewRow
            dtblRow2("TotalLossCFSummary_Id") = Val("46")
            dtblRow2("ScheduleCFL_Id") = Val("33")
            dtblTable.Rows.Add(dtblRow2)

            dtblRow = rsTable.NewRow
            ' The _cf columns supply the carry-forward totals, with the same
            ' business-minus-speculative split as every other row.
            dtblRow("HPLossCF") = Val(oResultset.Fields("fig_3_cf").Value)
            dtblRow("BusLossOthThanSpecLossCF") = Val(oResultset.Fields("fig_b_cf").Value) - Val(oResultset.Fields("fig_4_cf").Value)
            dtblRow("LossFrmSpecBusCF") = Val(oResultset.Fields("fig_4_cf").Value)
            dtblRow("STCGLossCF") = Val(oResultset.Fields("fig_t_cf").Value)
            dtblRow("LTCGLossCF") = Val(oResultset.Fields("fig_c_cf").Value)
            dtblRow("OthSrcLossNotRaceHorseCF") = Val("0")
            dtblRow("OthSrcLossRaceHorseCF") = Val(oResultset.Fields("fig_9_cf").Value)
            dtblRow("TotalLossCFSummary_Id") = Val("46")
            rsTable.Rows.Add(dtblRow)
            'End of SUMMARY
        End If
        ' The recordset is closed on both paths, whether or not a record was found, and the
        ' reference is then released.
        oResultset.Close()
        oResultset = Nothing
    End Sub

    End Class

' Copies one client's carried-forward loss figures from the ret_cfloss table into the typed tables
' of a caller-supplied DataSet. It builds a parent-child tree joined by fixed numeric ids: one
' ScheduleCFL row (id 33), then year rows and total rows that point to it, each with a figures row
' that points back to that year or total. ScheduleCFL_Details relies on the shared class members
' Glcode (the client code) and con (an open ADODB connection). The DataSet must already contain
' every named table and column before the call.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Security.Cryptography
Partial Public Class clsMain

    ''' <summary>
    ''' Fills das in place and returns nothing; if ret_cfloss has no row for Glcode, no table is
    ''' touched. The ids are constants, so calling this twice on the same DataSet adds a second set
    ''' of rows with the same ids.
    ''' </summary>
    Sub ScheduleCFL_Details(ByRef das As DataSet)
        Dim dt As New DataTable
        Dim dtr As DataRow
        Dim Rs As New ADODB.Recordset
        ' The per-year detail rows go into CarryFwdLossDetail until dt is repointed further down.
        dt = das.Tables("CarryFwdLossDetail")
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Glcode is trimmed and any single quote doubled before being placed in the SQL literal,
        ' so a code such as O'NEIL still forms a valid string. A client-side static cursor is used
        ' so that RecordCount returns a real count rather than -1.
        Rs.Open("select * from ret_cfloss where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            ' Only the first matching record is read; any later rows with the same code are
            ' ignored.
            Rs.MoveFirst()
            Dim dt3 As System.Data.DataTable
            Dim row3 As System.Data.DataRow
            dt3 = New DataTable
            ' The ScheduleCFL row is added as soon as a record exists, even if every year turns
            ' out to be zero, so the child rows below always have a parent id of 33.
            dt3 = das.Tables("ScheduleCFL")
            row3 = dt3.NewRow
            ' Val returns a Double, so every id column receives a number such as 33.0 rather than
            ' an integer.
            row3("ScheduleCFL_Id") = Val("33")
            row3("ZALVERIX2_Id") = Val("1")
            dt3.Rows.Add(row3)
            ' Each year block runs only if at least one of its four loss columns (house property,
            ' short-term gains, long-term gains, other sources) is nonzero. When all four are
            ' zero, neither the year row nor its detail row is written, and the filing date is
            ' dropped even if it holds a value.
            If Val(Rs.Fields("fig_3_0").Value) <> 0 Or Val(Rs.Fields("fig_t_0").Value) <> 0 Or Val(Rs.Fields("fig_c_0").Value) <> 0 Or Val(Rs.Fields("fig_9_0").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow

                dt2 = New DataTable
                dt2 = das.Tables("Yr1999-00")
                row2 = dt2.NewRow
                row2("Yr1999-00_Id") = Val("34")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                ' Appending "" turns a database Null into an empty string before MdaDate formats
                ' it; the fig_2 column of each slot holds the filing date.
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_0").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_0").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_0").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_0").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_0").Value)

                ' This id must match the id given to the Yr1999-00 row above, or the detail row
                ' would point to a year row that does not exist.
                dtr("Yr1999-00_Id") = Val("34")
                dt.Rows.Add(dtr)

            End If
            ' Column suffixes do not follow year order: suffix 0 maps to 1999-00, then 7, 6, 5, 4,
            ' 3, 2 and 1 map to 2000-01 through 2006-07 in turn. For example, fig_3_7 = 5000 with
            ' the other _7 columns zero creates Yr2000-01 id 35 and a detail row with HPLossCF
            ' 5000.
            If Val(Rs.Fields("fig_3_7").Value) <> 0 Or Val(Rs.Fields("fig_t_7").Value) <> 0 Or Val(Rs.Fields("fig_c_7").Value) <> 0 Or Val(Rs.Fields("fig_9_7").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2000-01")
                row2 = dt2.NewRow
                row2("Yr2000-01_Id") = Val("35")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_7").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_7").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_7").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_7").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_7").Value)
                dtr("Yr2000-01_Id") = Val("35")
                dt.Rows.Add(dtr)
            End If
            ' This block has the same structure as the ones before it; only the suffix _6, table
            ' Yr2001-02 and id 36 change.
            If Val(Rs.Fields("fig_3_6").Value) <> 0 Or Val(Rs.Fields("fig_t_6").Value) <> 0 Or Val(Rs.Fields("fig_c_6").Value) <> 0 Or Val(Rs.Fields("fig_9_6").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2001-02")
                row2 = dt2.NewRow
                row2("Yr2001-02_Id") = Val("36")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_6").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_6").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_6").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_6").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_6").Value)
                dtr("Yr2001-02_Id") = Val("36")
                dt.Rows.Add(dtr)
            End If
            If Val(Rs.Fields("fig_3_5").Value) <> 0 Or Val(Rs.Fields("fig_t_5").Value) <> 0 Or Val(Rs.Fields("fig_c_5").Value) <> 0 Or Val(Rs.Fields("fig_9_5").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2002-03")
                row2 = dt2.NewRow
                row2("Yr2002-03_Id") = Val("37")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_5").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_5").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_5").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_5").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_5").Value)
                dtr("Yr2002-03_Id") = Val("37")
                dt.Rows.Add(dtr)
            End If
            If Val(Rs.Fields("fig_3_4").Value) <> 0 Or Val(Rs.Fields("fig_t_4").Value) <> 0 Or Val(Rs.Fields("fig_c_4").Value) <> 0 Or Val(Rs.Fields("fig_9_4").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2003-04")
                row2 = dt2.NewRow
                row2("Yr2003-04_Id") = Val("38")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_4").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_4").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_4").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_4").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_4").Value)
                dtr("Yr2003-04_Id") = Val("38")
                dt.Rows.Add(dtr)
            End If
            If Val(Rs.Fields("fig_3_3").Value) <> 0 Or Val(Rs.Fields("fig_t_3").Value) <> 0 Or Val(Rs.Fields("fig_c_3").Value) <> 0 Or Val(Rs.Fields("fig_9_3").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2004-05")
                row2 = dt2.NewRow
                row2("Yr2004-05_Id") = Val("39")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_3").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_3").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_3").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_3").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_3").Value)
                dtr("Yr2004-05_Id") = Val("39")
                dt.Rows.Add(dtr)
            End If
            If Val(Rs.Fields("fig_3_2").Value) <> 0 Or Val(Rs.Fields("fig_t_2").Value) <> 0 Or Val(Rs.Fields("fig_c_2").Value) <> 0 Or Val(Rs.Fields("fig_9_2").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2005-06")
                row2 = dt2.NewRow
                row2("Yr2005-06_Id") = Val("40")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_2").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_2").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_2").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_2").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_2").Value)
                dtr("Yr2005-06_Id") = Val("40")
                dt.Rows.Add(dtr)
            End If
            ' Suffix 1 is the last year slot with a filing date; suffix 8, handled below, has
            ' none.
            If Val(Rs.Fields("fig_3_1").Value) <> 0 Or Val(Rs.Fields("fig_t_1").Value) <> 0 Or Val(Rs.Fields("fig_c_1").Value) <> 0 Or Val(Rs.Fields("fig_9_1").Value) <> 0 Then
                Dim dt2 As System.Data.DataTable
                Dim row2 As System.Data.DataRow
                dt2 = New DataTable
                dt2 = das.Tables("Yr2006-07")
                row2 = dt2.NewRow
                row2("Yr2006-07_Id") = Val("41")
                row2("ScheduleCFL_Id") = Val("33")
                dt2.Rows.Add(row2)
                dtr = dt.NewRow
                dtr("DateOfFiling") = MdaDate(Rs.Fields("fig_2_1").Value & "")
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_1").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_1").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_1").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_1").Value)
                dtr("Yr2006-07_Id") = Val("41")
                dt.Rows.Add(dtr)
            End If
            Dim dt1, dt5 As System.Data.DataTable
            Dim row1, row5 As System.Data.DataRow
            Dim dt4 As System.Data.DataTable
            Dim row4 As System.Data.DataRow
            dt1 = New DataTable
            dt1 = das.Tables("TotalOfBFLossesEarlierYrs")
            ' From this point dt refers to LossSummaryDetail, so every dtr added after this lands
            ' there and not in CarryFwdLossDetail.
            dt = New DataTable
            dt = das.Tables("LossSummaryDetail")
            ' The total of brought-forward losses (id 43) is always written, even when the _tot
            ' columns are zero, unlike the conditional year blocks.
            row1 = dt1.NewRow
            row1("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            row1("ScheduleCFL_Id") = Val("33")
            dt1.Rows.Add(row1)
            dtr = dt.NewRow
            ' These totals are read as stored in the _tot columns; they are not summed from the
            ' year rows added above.
            dtr("HPLossCF") = Val(Rs.Fields("fig_3_tot").Value)
            dtr("STCGLossCF") = Val(Rs.Fields("fig_t_tot").Value)
            dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_tot").Value)
            dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_tot").Value)
            dtr("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dt.Rows.Add(dtr)

            dt5 = New DataTable
            ' The adjusted row (id 45) takes its figures from the _SET columns and is always
            ' written.
            dt5 = das.Tables("AdjTotBFLossInBFLA")
            row5 = dt5.NewRow
            row5("AdjTotBFLossInBFLA_Id") = Val("45")
            row5("ScheduleCFL_Id") = Val("33")
            dt5.Rows.Add(row5)
            dtr = dt.NewRow
            dtr("HPLossCF") = Val(Rs.Fields("fig_3_SET").Value)
            dtr("STCGLossCF") = Val(Rs.Fields("fig_t_SET").Value)
            dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_SET").Value)
            dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_SET").Value)
            dtr("AdjTotBFLossInBFLA_Id") = Val("45")
            dt.Rows.Add(dtr)
            ' Suffix 8 uses the same nonzero test as the earlier years, but its figures go into
            ' LossSummaryDetail without a DateOfFiling. It is keyed to Yr2007-08 id 42, which is
            ' lower than ids 43 and 45 added before it.
            If Val(Rs.Fields("fig_3_8").Value) <> 0 Or Val(Rs.Fields("fig_t_8").Value) <> 0 Or Val(Rs.Fields("fig_c_8").Value) <> 0 Or Val(Rs.Fields("fig_9_8").Value) <> 0 Then
                dt4 = New DataTable
                dt4 = das.Tables("Yr2007-08")
                row4 = dt4.NewRow
                row4("Yr2007-08_Id") = Val("42")
                row4("ScheduleCFL_Id") = Val("33")
                dt4.Rows.Add(row4)
                ' dt still points to LossSummaryDetail here, so this row sits beside the total
                ' rows rather than with the earlier year details.
                dtr = dt.NewRow
                dtr("HPLossCF") = Val(Rs.Fields("fig_3_8").Value)
                dtr("STCGLossCF") = Val(Rs.Fields("fig_t_8").Value)
                dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_8").Value)
                dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_8").Value)
                dtr("Yr2007-08_Id") = Val("42")
                dt.Rows.Add(dtr)
            End If
            Dim dt6 As System.Data.DataTable
            Dim row6 As System.Data.DataRow
            dt6 = New DataTable
            ' The closing carry-forward summary (id 46) comes from the _cf columns and is written
            ' whenever a record was found.
            dt6 = das.Tables("TotalLossCFSummary")
            row6 = dt6.NewRow
            row6("TotalLossCFSummary_Id") = Val("46")
            row6("ScheduleCFL_Id") = Val("33")
            dt6.Rows.Add(row6)
            ' All four loss columns of every figures row use the same names, so only the *_Id
            ' column tells which parent a LossSummaryDetail row belongs to.
            dtr = dt.NewRow
            dtr("HPLossCF") = Val(Rs.Fields("fig_3_cf").Value)
            dtr("STCGLossCF") = Val(Rs.Fields("fig_t_cf").Value)
            dtr("LTCGLossCF") = Val(Rs.Fields("fig_c_cf").Value)
            dtr("OthSrcLossNotRaceHorseCF") = Val(Rs.Fields("fig_9_cf").Value)
            dtr("TotalLossCFSummary_Id") = Val("46")
            dt.Rows.Add(dtr)

        End If
        ' Close is placed outside the If, so the recordset opened above is closed whether or not a
        ' record was found.
        Rs.Close()
        Rs = Nothing
    End Sub
End Class

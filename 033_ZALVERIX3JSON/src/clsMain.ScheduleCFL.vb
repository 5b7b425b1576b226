' Reads one row of carried-forward loss figures for the current code from ret_cfloss through ADODB
' and turns it into rows of the dataset's schedule tables. ScheduleCFL_Details first adds a
' ScheduleCFL row with id 33. For each earlier year whose figures are not all zero, it then adds a
' year row plus a CarryFwdLossDetail row that shares that year's id. After that it adds total,
' adjustment, 2007-08 and carried-forward rows to LossSummaryDetail, each under its own parent row
' linked back to id 33. The work depends on the class members Connection2, Glcode, Glyear and
' ITRNO, and on MdaDate.
Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' Every table named in this method must already exist in das with the columns written here.
    ''' For an unknown name, das.Tables returns Nothing, and the following NewRow call throws.
    ''' </summary>
    Public Sub ScheduleCFL_Details(ByRef das As DataSet)
        Dim dts1 As New DataTable
        Dim drs1 As DataRow
        ' dts1 collects one CarryFwdLossDetail row for each year from 1999-00 to 2006-07 that
        ' passes its non-zero test.
        dts1 = das.Tables("CarryFwdLossDetail")

        Dim dts As DataTable
        Dim drs As DataRow
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New Command
        cmd.ActiveConnection = Connection2
        cmd.CommandText = "select * from ret_cfloss where code = ?"
        ' The code is sent as a parameter and trimmed first, so a padded Glcode still matches.
        ' Only the first matching record is read later.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        ' Opened static with optimistic locking. Together with the
        ' client-side cursor set above, this gives a real RecordCount rather than -1.
        rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' When no record matches, the method adds no rows to any table and only closes the
        ' recordset.
        If rs.RecordCount > 0 Then
            ' From here on, every figure comes from this first record. The cursor is never moved
            ' again.
            rs.MoveFirst()

            dts = New DataTable
            dts = das.Tables("ScheduleCFL")
            drs = dts.NewRow
            ' These ids are fixed literals, and Val turns them into numbers. Child rows point to
            ' their parent by repeating the parent's id: 33 for ScheduleCFL, and 1 for the root
            ' row whose id column name is built from ITRNO.
            drs("ScheduleCFL_Id") = Val("33")
            drs(ITRNO & "_Id") = Val("1")
            dts.Rows.Add(drs)

            ' A year block is written only when at least one head for that year is non-zero.
            ' Business loss counts only when the first four characters of Glyear parse below 2018.
            ' For Glyear "2019-20", Val("2019") is 2019, so a record with only fig_b_0 = 500
            ' produces no 1999-00 rows.
            If Val(rs.Fields("fig_3_0").Value) <> 0 Or Val(rs.Fields("fig_t_0").Value) <> 0 Or Val(rs.Fields("fig_c_0").Value) <> 0 Or Val(rs.Fields("fig_9_0").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_0").Value) <> 0) Then
                Dim dts15 As New DataTable
                dts15 = das.Tables("Yr1999-00")
                Dim drs15 As DataRow
                drs15 = dts15.NewRow

                ' The year row gets id 34, and its ScheduleCFL_Id ties it to the parent row added
                ' above.
                drs15("Yr1999-00_Id") = Val("34")
                drs15("ScheduleCFL_Id") = Val("33")

                dts15.Rows.Add(drs15)

                drs1 = dts1.NewRow
                ' Appending "" turns a Null field into an empty string before MdaDate sees it.
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_0").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_0").Value)
                ' From 2018 onward this column is never assigned, so it keeps the table's default
                ' for the new row.
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_0").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_0").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_0").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_0").Value)


                ' The detail row is joined to its year row by repeating id 34 in the year's own id
                ' column.
                drs1("Yr1999-00_Id") = Val("34")
                dts1.Rows.Add(drs1)

            End If
            ' Suffixes run backwards while ids run forwards: _7 is 2000-01 (id 35), _6 is 2001-02
            ' (36), and so on down to _1 for 2006-07 (41). Each block otherwise repeats the
            ' 1999-00 pattern.
            If Val(rs.Fields("fig_3_7").Value) <> 0 Or Val(rs.Fields("fig_t_7").Value) <> 0 Or Val(rs.Fields("fig_c_7").Value) <> 0 Or Val(rs.Fields("fig_9_7").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_7").Value) <> 0) Then
                Dim dts14 As New DataTable
                dts14 = das.Tables("Yr2000-01")
                Dim drs14 As DataRow
                drs14 = dts14.NewRow

                drs14("Yr2000-01_Id") = Val("35")
                drs14("ScheduleCFL_Id") = Val("33")

                dts14.Rows.Add(drs14)

                drs1 = dts1.NewRow
                ' Date of filing comes from the fig_2 column with the same suffix as the year's
                ' loss figures.
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_7").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_7").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_7").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_7").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_7").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_7").Value)


                drs1("Yr2000-01_Id") = Val("35")
                dts1.Rows.Add(drs1)


            End If
            ' 2001-02 block: suffix _6, id 36, with the same test and the same columns.
            If Val(rs.Fields("fig_3_6").Value) <> 0 Or Val(rs.Fields("fig_t_6").Value) <> 0 Or Val(rs.Fields("fig_c_6").Value) <> 0 Or Val(rs.Fields("fig_9_6").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_6").Value) <> 0) Then
                Dim dts13 As New DataTable
                dts13 = das.Tables("Yr2001-02")
                Dim drs13 As DataRow
                drs13 = dts13.NewRow

                drs13("Yr2001-02_Id") = Val("36")
                drs13("ScheduleCFL_Id") = Val("33")

                dts13.Rows.Add(drs13)

                drs1 = dts1.NewRow
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_6").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_6").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_6").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_6").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_6").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_6").Value)


                drs1("Yr2001-02_Id") = Val("36")
                dts1.Rows.Add(drs1)
            End If
            ' 2002-03 block: suffix _5, id 37.
            If Val(rs.Fields("fig_3_5").Value) <> 0 Or Val(rs.Fields("fig_t_5").Value) <> 0 Or Val(rs.Fields("fig_c_5").Value) <> 0 Or Val(rs.Fields("fig_9_5").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_5").Value) <> 0) Then
                Dim dts12 As New DataTable
                dts12 = das.Tables("Yr2002-03")
                Dim drs12 As DataRow
                drs12 = dts12.NewRow

                drs12("Yr2002-03_Id") = Val("37")
                drs12("ScheduleCFL_Id") = Val("33")

                dts12.Rows.Add(drs12)

                drs1 = dts1.NewRow
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_5").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_5").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_5").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_5").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_5").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_5").Value)


                drs1("Yr2002-03_Id") = Val("37")
                dts1.Rows.Add(drs1)
            End If
            ' 2003-04 block: suffix _4, id 38.
            If Val(rs.Fields("fig_3_4").Value) <> 0 Or Val(rs.Fields("fig_t_4").Value) <> 0 Or Val(rs.Fields("fig_c_4").Value) <> 0 Or Val(rs.Fields("fig_9_4").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_4").Value) <> 0) Then
                Dim dts11 As New DataTable
                dts11 = das.Tables("Yr2003-04")
                Dim drs11 As DataRow
                drs11 = dts11.NewRow

                drs11("Yr2003-04_Id") = Val("38")
                drs11("ScheduleCFL_Id") = Val("33")

                dts11.Rows.Add(drs11)

                drs1 = dts1.NewRow
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_4").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_4").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_4").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_4").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_4").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_4").Value)


                drs1("Yr2003-04_Id") = Val("38")
                dts1.Rows.Add(drs1)
            End If
            ' 2004-05 block: suffix _3, id 39.
            If Val(rs.Fields("fig_3_3").Value) <> 0 Or Val(rs.Fields("fig_t_3").Value) <> 0 Or Val(rs.Fields("fig_c_3").Value) <> 0 Or Val(rs.Fields("fig_9_3").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_3").Value) <> 0) Then
                Dim dts10 As New DataTable
                dts10 = das.Tables("Yr2004-05")
                Dim drs10 As DataRow
                drs10 = dts10.NewRow

                drs10("Yr2004-05_Id") = Val("39")
                drs10("ScheduleCFL_Id") = Val("33")

                dts10.Rows.Add(drs10)

                drs1 = dts1.NewRow
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_3").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_3").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_3").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_3").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_3").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_3").Value)


                drs1("Yr2004-05_Id") = Val("39")
                dts1.Rows.Add(drs1)
            End If
            ' 2005-06 block: suffix _2, id 40.
            If Val(rs.Fields("fig_3_2").Value) <> 0 Or Val(rs.Fields("fig_t_2").Value) <> 0 Or Val(rs.Fields("fig_c_2").Value) <> 0 Or Val(rs.Fields("fig_9_2").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_2").Value) <> 0) Then
                Dim dts9 As New DataTable
                dts9 = das.Tables("Yr2005-06")
                Dim drs9 As DataRow
                drs9 = dts9.NewRow

                drs9("Yr2005-06_Id") = Val("40")
                drs9("ScheduleCFL_Id") = Val("33")

                dts9.Rows.Add(drs9)

                drs1 = dts1.NewRow
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_2").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_2").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_2").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_2").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_2").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_2").Value)


                drs1("Yr2005-06_Id") = Val("40")
                dts1.Rows.Add(drs1)
            End If
            ' 2006-07 block: suffix _1, id 41. This is the last year written to
            ' CarryFwdLossDetail.
            If Val(rs.Fields("fig_3_1").Value) <> 0 Or Val(rs.Fields("fig_t_1").Value) <> 0 Or Val(rs.Fields("fig_c_1").Value) <> 0 Or Val(rs.Fields("fig_9_1").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_1").Value) <> 0) Then
                Dim dts8 As New DataTable
                dts8 = das.Tables("Yr2006-07")
                Dim drs8 As DataRow
                drs8 = dts8.NewRow

                drs8("Yr2006-07_Id") = Val("41")
                drs8("ScheduleCFL_Id") = Val("33")

                dts8.Rows.Add(drs8)

                drs1 = dts1.NewRow
                drs1("DateOfFiling") = MdaDate(rs.Fields("fig_2_1").Value & "")


                drs1("HPLossCF") = Val(rs.Fields("fig_3_1").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs1("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_1").Value)
                End If

                drs1("STCGLossCF") = Val(rs.Fields("fig_t_1").Value)
                drs1("LTCGLossCF") = Val(rs.Fields("fig_c_1").Value)
                drs1("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_1").Value)


                drs1("Yr2006-07_Id") = Val("41")
                dts1.Rows.Add(drs1)
            End If

            ' Unlike the year blocks, the summary rows below are added whenever a record exists,
            ' even if all their figures are zero.
            Dim dts7 As New DataTable
            dts7 = das.Tables("TotalOfBFLossesEarlierYrs")
            Dim drs7 As DataRow

            Dim dts3 As New DataTable
            dts3 = das.Tables("LossSummaryDetail")
            Dim drs3 As DataRow

            ' Parent row with id 43 for the total of earlier-year losses. The LossSummaryDetail
            ' row that follows refers to it.
            drs7 = dts7.NewRow

            drs7("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            drs7("ScheduleCFL_Id") = Val("33")

            dts7.Rows.Add(drs7)


            ' Totals come from the _tot columns. This row goes into LossSummaryDetail, not
            ' CarryFwdLossDetail, and has no DateOfFiling.
            drs3 = dts3.NewRow
            drs3("HPLossCF") = Val(rs.Fields("fig_3_tot").Value)
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                drs3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_tot").Value)
            End If

            drs3("STCGLossCF") = Val(rs.Fields("fig_t_tot").Value)
            drs3("LTCGLossCF") = Val(rs.Fields("fig_c_tot").Value)
            drs3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_tot").Value)

            drs3("TotalOfBFLossesEarlierYrs_Id") = Val("43")
            dts3.Rows.Add(drs3)

            Dim dts6 As New DataTable
            ' Parent row with id 45 for the losses adjusted against this year. The next summary
            ' row refers to it.
            dts6 = das.Tables("AdjTotBFLossInBFLA")
            Dim drs6 As DataRow
            drs6 = dts6.NewRow

            drs6("AdjTotBFLossInBFLA_Id") = Val("45")
            drs6("ScheduleCFL_Id") = Val("33")

            dts6.Rows.Add(drs6)

            ' drs3 is reused for each summary row. NewRow gives a fresh row each time, and the
            ' previous one is already in dts3, so nothing is overwritten.
            drs3 = dts3.NewRow
            ' Adjustment figures come from the _SET columns.
            drs3("HPLossCF") = Val(rs.Fields("fig_3_SET").Value)
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                drs3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_set").Value)
            End If

            drs3("STCGLossCF") = Val(rs.Fields("fig_t_SET").Value)
            drs3("LTCGLossCF") = Val(rs.Fields("fig_c_SET").Value)
            drs3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_SET").Value)

            drs3("AdjTotBFLossInBFLA_Id") = Val("45")
            dts3.Rows.Add(drs3)

            ' The 2007-08 figures (suffix _8) use the same non-zero test as the earlier years.
            ' However, they go into LossSummaryDetail with id 42 and no filing date, and they are
            ' added after the adjustment rows.
            If Val(rs.Fields("fig_3_8").Value) <> 0 Or Val(rs.Fields("fig_t_8").Value) <> 0 Or Val(rs.Fields("fig_c_8").Value) <> 0 Or Val(rs.Fields("fig_9_8").Value) <> 0 Or (Val(Mid(Glyear, 1, 4)) < 2018 AndAlso Val(rs.Fields("fig_b_8").Value) <> 0) Then
                Dim dts5 As New DataTable
                dts5 = das.Tables("Yr2007-08")
                Dim drs5 As DataRow
                drs5 = dts5.NewRow

                ' Id 42 sits below 43 and 45 even though this row is added after them. Links are
                ' made by id value, not by the order rows are added.
                drs5("Yr2007-08_Id") = Val("42")
                drs5("ScheduleCFL_Id") = Val("33")
                dts5.Rows.Add(drs5)

                drs3 = dts3.NewRow
                drs3("HPLossCF") = Val(rs.Fields("fig_3_8").Value)
                If Val(Mid(Glyear, 1, 4)) < 2018 Then
                    drs3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_8").Value)
                End If

                drs3("STCGLossCF") = Val(rs.Fields("fig_t_8").Value)
                drs3("LTCGLossCF") = Val(rs.Fields("fig_c_8").Value)
                drs3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_8").Value)

                drs3("Yr2007-08_Id") = Val("42")
                dts3.Rows.Add(drs3)

            End If


            Dim dts2 As New DataTable
            ' Parent row with id 46 for the losses carried forward to later years. It is always
            ' added when a record exists.
            dts2 = das.Tables("TotalLossCFSummary")
            Dim drs2 As DataRow
            drs2 = dts2.NewRow

            drs2("TotalLossCFSummary_Id") = Val("46")
            drs2("ScheduleCFL_Id") = Val("33")

            dts2.Rows.Add(drs2)

            drs3 = dts3.NewRow
            ' Carried-forward amounts come from the _cf columns. The business head again follows
            ' the pre-2018 rule.
            drs3("HPLossCF") = Val(rs.Fields("fig_3_cf").Value)
            If Val(Mid(Glyear, 1, 4)) < 2018 Then
                drs3("BusLossOthThanSpecLossCF") = Val(rs.Fields("fig_b_cf").Value)
            End If

            drs3("STCGLossCF") = Val(rs.Fields("fig_t_cf").Value)
            drs3("LTCGLossCF") = Val(rs.Fields("fig_c_cf").Value)
            drs3("OthSrcLossNotRaceHorseCF") = Val(rs.Fields("fig_9_cf").Value)

            ' Linking by TotalLossCFSummary_Id keeps this row apart from the total, adjustment and
            ' 2007-08 rows in the same table.
            drs3("TotalLossCFSummary_Id") = Val("46")
            dts3.Rows.Add(drs3)

        End If
        ' The recordset is closed whether or not a record was found. Dropping the reference
        ' releases the ADODB object.
        rs.Close()
        rs = Nothing
    End Sub


End Class

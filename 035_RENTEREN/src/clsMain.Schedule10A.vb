' Builds the deduction schedule tables in a DataSet from the ret_dep1 rows for the current Glcode,
' one method per d_type (10A, 10AA, 10B, 10BA). Each method sums fig_1 over the matching rows and
' adds four kinds of rows. These are a schedule header linked to the root row through the column
' named from ITRNO, a group row, a DedUs10Detail row holding the group total, and one Undertaking
' row per source row. Fixed numeric Ids tie each child to its parent. All four methods write to
' the same DedUs10Detail and Undertaking tables, so their Ids must stay distinct, and calling a
' method twice adds duplicate Ids.
Partial Public Class clsMain
    ''' <summary>
    ''' Reads every 10A row once for the grand total, and adds nothing at all when there are none.
    ''' Otherwise it queries five named groups one by one, each adding rows only if it has data. For
    ''' example, STP rows of 60 and 40 plus an SEZ row of 50 give TotalDedUs10A 150. STP then gets a
    ''' detail total of 100 with two Undertaking rows, and SEZ gets 50 with one. Rows whose grp
    ''' matches none of the five names still count toward the grand total.
    ''' </summary>
    Public Sub Schedule10A_Details(ByRef das As DataSet)
        Dim dtScheduleBP As New DataTable
        ' The new table is discarded at once; the variable then refers to the DataSet's own table,
        ' so added rows land in das. A missing table name leaves Nothing here, and NewRow further
        ' down would then throw.
        dtScheduleBP = das.Tables("Schedule10A")
        Dim drScheduleBP As DataRow

        Dim dtDeductSTP As New DataTable
        dtDeductSTP = das.Tables("DeductSTP")
        Dim drDeductSTP As DataRow

        Dim dtDedUs10Detail As New DataTable
        dtDedUs10Detail = das.Tables("DedUs10Detail")
        Dim drDedUs10Detail As DataRow

        Dim dtUndertaking As New DataTable
        dtUndertaking = das.Tables("Undertaking")
        Dim drUndertaking As DataRow

        Dim dtDeductEHTP As New DataTable
        dtDeductEHTP = das.Tables("DeductEHTP")
        Dim drDeductEHTP As DataRow

        Dim dtDeductFTZ As New DataTable
        dtDeductFTZ = das.Tables("DeductFTZ")
        Dim drDeductFTZ As DataRow


        Dim dtDeductEPZ As New DataTable
        dtDeductEPZ = das.Tables("DeductEPZ")
        Dim drDeductEPZ As DataRow

        Dim dtDeductSEZ As New DataTable
        dtDeductSEZ = das.Tables("DeductSEZ")
        Dim drDeductSEZ As DataRow
        ' Holds the grand total first, then is reset and reused as each group's subtotal.
        Dim total As Double
        Dim rsdep As New ADODB.Recordset
        ' Client-side cursor makes RecordCount return the real row count, which every If below
        ' depends on, and lets MoveFirst rewind for a second pass.
        rsdep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' One recordset is reused for all five group queries, so each Open has to be followed by
        ' Close before the next Open.
        Dim rs1 As New ADODB.Recordset
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a quote in Glcode inside the SQL literal. The last two
        ' arguments open a static cursor with optimistic locking.
        rsdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With a zero count no header or group rows are written, and rs1 is never opened.
        If rsdep.RecordCount > 0 Then
            rsdep.MoveFirst()
            While rsdep.EOF = False
                ' Appending "" turns a Null field into text so Val can take it. Val reads only a
                ' leading number, so "12.5x" gives 12.5 and text with no leading number gives 0.
                total = total + Val(rsdep.Fields("fig_1").Value & "")
                rsdep.MoveNext()
            End While
            drScheduleBP = dtScheduleBP.NewRow
            drScheduleBP.Item("TotalDedUs10A") = Val(total)
            ' 934 is the header Id that every 10A group row below repeats as Schedule10A_Id.
            drScheduleBP.Item("Schedule10A_Id") = Val("934")
            ' The column name is built at run time from ITRNO, so ITRNO must name a column that
            ' exists in this table. Id 1 points at the root row.
            drScheduleBP.Item(ITRNO & "_Id") = Val("1")
            dtScheduleBP.Rows.Add(drScheduleBP)

            ' The grp literal is compared exactly, so it has to match the stored text character
            ' for character. The same holds for every group query below.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                ' Without this reset the subtotal would start from the grand total.
                total = 0
                rs1.MoveFirst()
                While rs1.EOF = False
                    total = total + Val(rs1.Fields("fig_1").Value & "")
                    rs1.MoveNext()
                End While
                ' The group row carries only Ids; its amount lives in the DedUs10Detail child.
                drDeductSTP = dtDeductSTP.NewRow
                drDeductSTP.Item("DeductSTP_Id") = Val("935")
                drDeductSTP.Item("Schedule10A_Id") = Val("934")
                dtDeductSTP.Rows.Add(drDeductSTP)

                ' Detail Id 936 is the key the Undertaking rows below point back to.
                drDedUs10Detail = dtDedUs10Detail.NewRow
                drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
                drDedUs10Detail.Item("DedUs10Detail_Id") = Val("936")
                drDedUs10Detail.Item("DeductSTP_Id") = Val("935")
                dtDedUs10Detail.Rows.Add(drDedUs10Detail)


                ' The second pass rewinds the same client-side cursor to emit one Undertaking row
                ' per source row. Their amounts add up to the TotalDedUs10Sub written above.
                rs1.MoveFirst()
                While rs1.EOF = False
                    drUndertaking = dtUndertaking.NewRow
                    drUndertaking.Item("DedFromUndertaking") = Val(rs1.Fields("fig_1").Value & "")
                    drUndertaking.Item("DedUs10Detail_Id") = Val("936")
                    dtUndertaking.Rows.Add(drUndertaking)
                    rs1.MoveNext()
                End While
            End If
            ' Close sits outside the If because the Open succeeded even when the group is empty,
            ' and the next group's Open needs rs1 closed.
            rs1.Close()

            ' This group uses group Id 937 and detail Id 9361. It cannot reuse 936, because every
            ' group's detail and Undertaking rows share the same two tables.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                total = 0
                rs1.MoveFirst()
                While rs1.EOF = False
                    total = total + Val(rs1.Fields("fig_1").Value & "")
                    rs1.MoveNext()
                End While
                drDeductEHTP = dtDeductEHTP.NewRow
                drDeductEHTP.Item("DeductEHTP_Id") = Val("937")
                drDeductEHTP.Item("Schedule10A_Id") = Val("934")
                dtDeductEHTP.Rows.Add(drDeductEHTP)

                drDedUs10Detail = dtDedUs10Detail.NewRow
                drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
                ' Undertaking rows below must carry this same 9361 to attach to this total.
                drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9361")
                drDedUs10Detail.Item("DeductEHTP_Id") = Val("937")
                dtDedUs10Detail.Rows.Add(drDedUs10Detail)

                rs1.MoveFirst()
                While rs1.EOF = False
                    drUndertaking = dtUndertaking.NewRow
                    drUndertaking.Item("DedFromUndertaking") = Val(rs1.Fields("fig_1").Value & "")
                    drUndertaking.Item("DedUs10Detail_Id") = Val("9361")
                    dtUndertaking.Rows.Add(drUndertaking)
                    rs1.MoveNext()
                End While
            End If
            rs1.Close()

            ' Free Trade Zone group: group Id 938, detail Id 9362.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                total = 0
                rs1.MoveFirst()
                While rs1.EOF = False
                    total = total + Val(rs1.Fields("fig_1").Value & "")
                    rs1.MoveNext()
                End While
                drDeductFTZ = dtDeductFTZ.NewRow
                drDeductFTZ.Item("DeductFTZ_Id") = Val("938")
                drDeductFTZ.Item("Schedule10A_Id") = Val("934")
                dtDeductFTZ.Rows.Add(drDeductFTZ)

                drDedUs10Detail = dtDedUs10Detail.NewRow
                drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
                drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9362")
                drDedUs10Detail.Item("DeductFTZ_Id") = Val("938")
                dtDedUs10Detail.Rows.Add(drDedUs10Detail)

                rs1.MoveFirst()
                While rs1.EOF = False
                    drUndertaking = dtUndertaking.NewRow
                    drUndertaking.Item("DedFromUndertaking") = Val(rs1.Fields("fig_1").Value & "")
                    drUndertaking.Item("DedUs10Detail_Id") = Val("9362")
                    dtUndertaking.Rows.Add(drUndertaking)
                    rs1.MoveNext()
                End While
            End If
            rs1.Close()

            ' Export Processing Zone group: group Id 939, detail Id 9363.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                total = 0
                rs1.MoveFirst()
                While rs1.EOF = False
                    total = total + Val(rs1.Fields("fig_1").Value & "")
                    rs1.MoveNext()
                End While
                drDeductEPZ = dtDeductEPZ.NewRow
                drDeductEPZ.Item("DeductEPZ_Id") = Val("939")
                drDeductEPZ.Item("Schedule10A_Id") = Val("934")
                dtDeductEPZ.Rows.Add(drDeductEPZ)

                drDedUs10Detail = dtDedUs10Detail.NewRow
                drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
                drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9363")
                drDedUs10Detail.Item("DeductEPZ_Id") = Val("939")
                dtDedUs10Detail.Rows.Add(drDedUs10Detail)

                rs1.MoveFirst()
                While rs1.EOF = False
                    drUndertaking = dtUndertaking.NewRow
                    drUndertaking.Item("DedFromUndertaking") = Val(rs1.Fields("fig_1").Value & "")
                    drUndertaking.Item("DedUs10Detail_Id") = Val("9363")
                    dtUndertaking.Rows.Add(drUndertaking)
                    rs1.MoveNext()
                End While
            End If
            rs1.Close()

            ' Special Economic Zone group: group Id 940, detail Id 9364. DeductSEZ also receives
            ' Id 9401 from Schedule10AA_Details, so the two Ids must not collide.
            rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs1.RecordCount > 0 Then
                total = 0
                rs1.MoveFirst()
                While rs1.EOF = False
                    total = total + Val(rs1.Fields("fig_1").Value & "")
                    rs1.MoveNext()
                End While
                drDeductSEZ = dtDeductSEZ.NewRow
                drDeductSEZ.Item("DeductSEZ_Id") = Val("940")
                drDeductSEZ.Item("Schedule10A_Id") = Val("934")
                dtDeductSEZ.Rows.Add(drDeductSEZ)

                drDedUs10Detail = dtDedUs10Detail.NewRow
                drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
                drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9364")
                drDedUs10Detail.Item("DeductSEZ_Id") = Val("940")
                dtDedUs10Detail.Rows.Add(drDedUs10Detail)

                rs1.MoveFirst()
                While rs1.EOF = False
                    drUndertaking = dtUndertaking.NewRow
                    drUndertaking.Item("DedFromUndertaking") = Val(rs1.Fields("fig_1").Value & "")
                    drUndertaking.Item("DedUs10Detail_Id") = Val("9364")
                    dtUndertaking.Rows.Add(drUndertaking)
                    rs1.MoveNext()
                End While
            End If
            rs1.Close()

        End If
        ' rsdep is closed on both paths. rs1 is only released, since it was either never opened or
        ' already closed above.
        rsdep.Close()
        rsdep = Nothing
        rs1 = Nothing
    End Sub
    ''' <summary>
    ''' Runs one query for 10AA rows in the Software Technology Park group. When any exist, it adds
    ''' header 941, a DeductSEZ row 9401 linked to that header, detail 9367 holding the sum, and one
    ''' Undertaking row per source row.
    ''' </summary>
    Public Sub Schedule10AA_Details(ByRef das As DataSet)
        Dim dtScheduleBP As New DataTable
        dtScheduleBP = das.Tables("Schedule10AA")
        Dim drScheduleBP As DataRow
        Dim dtDedUs10Detail As New DataTable
        dtDedUs10Detail = das.Tables("DedUs10Detail")
        Dim drDedUs10Detail As DataRow

        Dim dtUndertaking As New DataTable
        dtUndertaking = das.Tables("Undertaking")
        Dim drUndertaking As DataRow

        Dim dtDeductSEZ As New DataTable
        dtDeductSEZ = das.Tables("DeductSEZ")
        Dim drDeductSEZ As DataRow
        Dim total As Double
        Dim rsdep As New ADODB.Recordset
        rsdep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Unlike 10A there is no separate grand-total query; this single filtered recordset feeds
        ' both the sum and the Undertaking rows.
        rsdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsdep.RecordCount > 0 Then
            rsdep.MoveFirst()
            While rsdep.EOF = False
                total = total + Val(rsdep.Fields("fig_1").Value & "")
                rsdep.MoveNext()
            End While
            ' The header here gets only Ids; no total column is set on it.
            drScheduleBP = dtScheduleBP.NewRow
            drScheduleBP.Item("Schedule10AA_Id") = Val("941")
            drScheduleBP.Item(ITRNO & "_Id") = Val("1")
            dtScheduleBP.Rows.Add(drScheduleBP)

            drDeductSEZ = dtDeductSEZ.NewRow
            ' 9401 keeps this row distinct from the 940 row that Schedule10A_Details adds to the
            ' same DeductSEZ table.
            drDeductSEZ.Item("DeductSEZ_Id") = Val("9401")
            drDeductSEZ.Item("Schedule10AA_Id") = Val("941")
            dtDeductSEZ.Rows.Add(drDeductSEZ)

            drDedUs10Detail = dtDedUs10Detail.NewRow
            drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
            drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9367")
            drDedUs10Detail.Item("DeductSEZ_Id") = Val("9401")
            dtDedUs10Detail.Rows.Add(drDedUs10Detail)

            ' Rewinds for the second pass, as the first loop left the cursor at EOF.
            rsdep.MoveFirst()
            While rsdep.EOF = False
                drUndertaking = dtUndertaking.NewRow
                drUndertaking.Item("DedFromUndertaking") = Val(rsdep.Fields("fig_1").Value & "")
                drUndertaking.Item("DedUs10Detail_Id") = Val("9367")
                dtUndertaking.Rows.Add(drUndertaking)
                rsdep.MoveNext()
            End While

        End If
        ' Reached with or without rows, because Open succeeded in both cases.
        rsdep.Close()
        rsdep = Nothing
    End Sub
    ''' <summary>
    ''' Handles 10B rows in the 100 % Export Oriented Units group with Ids 942 (header), 943 (group)
    ''' and 9365 (detail). Header and group rows are added before the sum is taken, because neither
    ''' holds the total.
    ''' </summary>
    Public Sub Schedule10B_Details(ByRef das As DataSet)
        Dim dtScheduleBP As New DataTable
        dtScheduleBP = das.Tables("Schedule10B")
        Dim drScheduleBP As DataRow
        Dim dtDedUs10Detail As New DataTable
        dtDedUs10Detail = das.Tables("DedUs10Detail")
        Dim drDedUs10Detail As DataRow

        Dim dtUndertaking As New DataTable
        dtUndertaking = das.Tables("Undertaking")
        Dim drUndertaking As DataRow

        Dim dtDeductEOU As New DataTable
        dtDeductEOU = das.Tables("DeductEOU")
        Dim drDeductEOU As DataRow
        Dim total As Double
        Dim rsdep As New ADODB.Recordset
        rsdep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rsdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10B' and grp='Units located in 100 % Export Oriented Units' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rsdep.RecordCount > 0 Then
            ' The rows added next do not read the cursor; the summing loop rewinds again on its
            ' own.
            rsdep.MoveFirst()
            drScheduleBP = dtScheduleBP.NewRow
            drScheduleBP.Item("Schedule10B_Id") = Val("942")
            drScheduleBP.Item(ITRNO & "_Id") = Val("1")
            dtScheduleBP.Rows.Add(drScheduleBP)

            drDeductEOU = dtDeductEOU.NewRow
            drDeductEOU.Item("DeductEOU_Id") = Val("943")
            drDeductEOU.Item("Schedule10B_Id") = Val("942")
            dtDeductEOU.Rows.Add(drDeductEOU)

            rsdep.MoveFirst()
            While rsdep.EOF = False
                ' total starts at 0 because it is a fresh local Double.
                total = total + Val(rsdep.Fields("fig_1").Value & "")
                rsdep.MoveNext()
            End While
            drDedUs10Detail = dtDedUs10Detail.NewRow
            drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
            drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9365")
            drDedUs10Detail.Item("DeductEOU_Id") = Val("943")
            dtDedUs10Detail.Rows.Add(drDedUs10Detail)

            ' Third pass over the same rows, one Undertaking row each, all linked to 9365.
            rsdep.MoveFirst()
            While rsdep.EOF = False
                drUndertaking = dtUndertaking.NewRow
                drUndertaking.Item("DedFromUndertaking") = Val(rsdep.Fields("fig_1").Value & "")
                drUndertaking.Item("DedUs10Detail_Id") = Val("9365")
                dtUndertaking.Rows.Add(drUndertaking)
                rsdep.MoveNext()
            End While
        End If
        rsdep.Close()
        rsdep = Nothing
    End Sub
    ''' <summary>
    ''' Handles 10BA rows for exports of handmade wooden articles, with Ids 944 (header), 945
    ''' (group) and 9366 (detail). It follows the same order as Schedule10B_Details: header, group,
    ''' summed detail, then one Undertaking row per source row.
    ''' </summary>
    Public Sub Schedule10BA_Details(ByRef das As DataSet)
        Dim dtScheduleBP As New DataTable
        dtScheduleBP = das.Tables("Schedule10BA")
        Dim drScheduleBP As DataRow
        Dim dtDedUs10Detail As New DataTable
        dtDedUs10Detail = das.Tables("DedUs10Detail")
        Dim drDedUs10Detail As DataRow

        Dim dtUndertaking As New DataTable
        dtUndertaking = das.Tables("Undertaking")
        Dim drUndertaking As DataRow

        Dim dtDeductHandWoodArt As New DataTable
        dtDeductHandWoodArt = das.Tables("DeductHandWoodArt")
        Dim drDeductHandWoodArt As DataRow

        Dim rsdep As New ADODB.Recordset
        rsdep.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' The SQL is split across two lines; the leading space in the second part keeps a gap
        ' before "and" in the joined text.
        rsdep.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' " & _
                            " and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Declared after the query runs, but still starts at 0 before the summing loop.
        Dim total As Double
        If rsdep.RecordCount > 0 Then

            rsdep.MoveFirst()
            drScheduleBP = dtScheduleBP.NewRow
            drScheduleBP.Item("Schedule10BA_Id") = Val("944")
            drScheduleBP.Item(ITRNO & "_Id") = Val("1")
            dtScheduleBP.Rows.Add(drScheduleBP)

            drDeductHandWoodArt = dtDeductHandWoodArt.NewRow
            drDeductHandWoodArt.Item("DeductHandWoodArt_Id") = Val("945")
            drDeductHandWoodArt.Item("Schedule10BA_Id") = Val("944")
            dtDeductHandWoodArt.Rows.Add(drDeductHandWoodArt)

            ' Rewinds before summing so the loop starts from the first row.
            rsdep.MoveFirst()
            While rsdep.EOF = False
                total = total + Val(rsdep.Fields("fig_1").Value & "")
                rsdep.MoveNext()
            End While
            drDedUs10Detail = dtDedUs10Detail.NewRow
            drDedUs10Detail.Item("TotalDedUs10Sub") = Val(total)
            drDedUs10Detail.Item("DedUs10Detail_Id") = Val("9366")
            drDedUs10Detail.Item("DeductHandWoodArt_Id") = Val("945")
            dtDedUs10Detail.Rows.Add(drDedUs10Detail)

            ' Each source row becomes its own Undertaking row under detail 9366, so the row
            ' amounts add up to the total written above.
            rsdep.MoveFirst()
            While rsdep.EOF = False
                drUndertaking = dtUndertaking.NewRow
                drUndertaking.Item("DedFromUndertaking") = Val(rsdep.Fields("fig_1").Value & "")
                drUndertaking.Item("DedUs10Detail_Id") = Val("9366")
                dtUndertaking.Rows.Add(drUndertaking)
                rsdep.MoveNext()
            End While

        End If
        ' Closed whether or not rows were found, then released.
        rsdep.Close()
        rsdep = Nothing
    End Sub
End Class

' Builds the rows for the deduction schedules 10A, 10AA, 10B and 10BA by reading `ret_dep1` rows
' for the current `mdMain.Glcode` through ADO and writing them into tables of the `DataSet` the
' caller passes in. Each method follows the same path: open a client-side static recordset
' filtered by `d_type` and `grp`, sum the `fig_1` column, and add a schedule row, a zone or
' category link row, and a `DedUs10Detail` amount row. The rows are tied together only by fixed
' numeric ids written into matching `_Id` columns. All four methods add to the shared
' `DedUs10Detail` table, each filling a different foreign key column. No method clears existing
' rows, so calling one twice adds duplicate rows with the same ids.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System
Imports System.Data
Imports System.Data.OleDb

Partial Public Class clsMain


    ''' <summary>
    ''' Adds one `Schedule10A` row carrying the sum of every `10A` figure for the current code, then
    ''' one link row per zone group that has data. For the EHTP, FTZ, EPZ and SEZ zones it also adds
    ''' a `DedUs10Detail` row with that zone's own sum. When no `10A` rows exist, nothing is added
    ''' to any table.
    ''' </summary>
    Public Sub Schedule10A_Details(ByRef das As DataSet)
        Dim rowScheduleUs10A As DataRow
        Dim rowDedUs10 As DataRow
        Dim rowDedStp As DataRow
        Dim rowDeductEHTP As DataRow
        Dim rowDeductFTZ As DataRow
        Dim rowDeductEPZ As DataRow
        Dim rowDeductSEZ As DataRow
        ' Each `New DataTable` is replaced at once by the dataset's own table, so rows added below
        ' land in `das` and the caller sees them; a missing table name leaves the variable
        ' `Nothing`, and the first `NewRow` on it then fails.
        Dim cmdScheduleUs100A As DataTable = New DataTable
        cmdScheduleUs100A = das.Tables("Schedule10A")
        Dim cmddeductStp As DataTable = New DataTable
        cmddeductStp = das.Tables("DeductSTP")
        Dim cmdDedUs10 As DataTable = New DataTable
        cmdDedUs10 = das.Tables("DedUs10Detail")
        Dim cmdDedEHTP As DataTable = New DataTable
        cmdDedEHTP = das.Tables("DeductEHTP")
        Dim cmdDedFTZ As DataTable = New DataTable
        cmdDedFTZ = das.Tables("DeductFTZ")
        Dim cmdDedEPZ As DataTable = New DataTable
        cmdDedEPZ = das.Tables("DeductEPZ")
        Dim cmdDedSEZ As DataTable = New DataTable
        cmdDedSEZ = das.Tables("DeductSEZ")
        Dim rsData As New Recordset
        ' A client-side cursor makes `RecordCount` return the real row count, which the `If` tests
        ' below depend on; a server cursor can report -1 instead.
        rsData.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsChild As New Recordset
        rsChild.CursorLocation = CursorLocationEnum.adUseClient
        Dim total10A As Double
        ' Single quotes in the code are doubled so that the value stays inside the SQL string
        ' literal.
        rsData.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10A' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsData.RecordCount > 0 Then
            rsData.MoveFirst()
            Do While rsData.EOF = False
                ' Appending `""` turns a Null field into an empty string, which `Val` reads as 0;
                ' `Val` also stops at the first non-numeric character, so "12abc" counts as 12.
                total10A = total10A + Val(rsData.Fields("fig_1").Value & "")
                rsData.MoveNext()
            Loop

            ' The schedule row takes the grand total now, because `total10A` is reset and reused
            ' for each zone below.
            rowScheduleUs10A = cmdScheduleUs100A.NewRow
            rowScheduleUs10A("TotalDedUs10A") = Val(total10A)
            ' 934 is the key that each zone row below repeats in its Schedule10A_Id, which links
            ' the rows together. ZALVERIX5_Id 1 ties this schedule to the return row.
            rowScheduleUs10A("Schedule10A_Id") = Val("934")
            rowScheduleUs10A("ZALVERIX5_Id") = Val("1")
            cmdScheduleUs100A.Rows.Add(rowScheduleUs10A)

            'STP
            rsChild.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsChild.RecordCount > 0 Then
                rowDedStp = cmddeductStp.NewRow
                rowDedStp("DeductSTP_Id") = Val("935")
                rowDedStp("Schedule10A_Id") = Val("934")
                cmddeductStp.Rows.Add(rowDedStp)
            End If
            ' `rsChild` must be closed before it is reopened, since ADO raises an error when
            ' `Open` is called on an open recordset.
            rsChild.Close()

            'EHTPs
            rsChild.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rsChild.RecordCount > 0 Then
                ' Reset so this zone's sum does not include the grand total or another zone's
                ' figures.
                total10A = 0
                rsChild.MoveFirst()
                Do While rsChild.EOF = False
                    total10A = total10A + Val(rsChild.Fields("fig_1").Value & "")
                    rsChild.MoveNext()
                Loop
                rowDeductEHTP = cmdDedEHTP.NewRow
                rowDeductEHTP("DeductEHTP_Id") = Val("937")
                rowDeductEHTP("Schedule10A_Id") = Val("934")
                cmdDedEHTP.Rows.Add(rowDeductEHTP)


                ' `TotalDedUs10Sub` gets the zone sum, while `DedFromUndertaking` gets only the
                ' first row's figure; for example, `fig_1` values "1200" and "300" give 1500 and
                ' 1200.
                rowDedUs10 = cmdDedUs10.NewRow
                rowDedUs10("TotalDedUs10Sub") = Val(total10A)
                ' The summing loop left the cursor at EOF, and reading a field there raises an
                ' error, so the recordset is rewound first.
                rsChild.MoveFirst()
                rowDedUs10("DedFromUndertaking") = Val(rsChild.Fields("fig_1").Value & "")
                ' Only the EHTP key is set on this detail row; the other zone key columns stay
                ' unset, which tells the zone rows apart inside the shared table.
                rowDedUs10("DeductEHTP_Id") = Val("937")
                cmdDedUs10.Rows.Add(rowDedUs10)
            End If
            rsChild.Close()

            'FTZ
            rsChild.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' Same pattern as the EHTP block, with 938 linking the FTZ row and its detail row.
            If rsChild.RecordCount > 0 Then
                total10A = 0
                rsChild.MoveFirst()
                Do While rsChild.EOF = False
                    total10A = total10A + Val(rsChild.Fields("fig_1").Value & "")
                    rsChild.MoveNext()
                Loop
                rowDeductFTZ = cmdDedFTZ.NewRow
                rowDeductFTZ("DeductFTZ_Id") = Val("938")
                rowDeductFTZ("Schedule10A_Id") = Val("934")
                cmdDedFTZ.Rows.Add(rowDeductFTZ)


                rowDedUs10 = cmdDedUs10.NewRow
                rowDedUs10("TotalDedUs10Sub") = Val(total10A)
                rsChild.MoveFirst()
                rowDedUs10("DedFromUndertaking") = Val(rsChild.Fields("fig_1").Value & "")
                rowDedUs10("DeductFTZ_Id") = Val("938")
                cmdDedUs10.Rows.Add(rowDedUs10)
            End If
            rsChild.Close()

            'EPZ
            rsChild.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' Same pattern again, with 939 for the EPZ zone.
            If rsChild.RecordCount > 0 Then
                total10A = 0
                rsChild.MoveFirst()
                Do While rsChild.EOF = False
                    total10A = total10A + Val(rsChild.Fields("fig_1").Value & "")
                    rsChild.MoveNext()
                Loop
                rowDeductEPZ = cmdDedEPZ.NewRow
                rowDeductEPZ("DeductEPZ_Id") = Val("939")
                rowDeductEPZ("Schedule10A_Id") = Val("934")
                cmdDedEPZ.Rows.Add(rowDeductEPZ)


                rowDedUs10 = cmdDedUs10.NewRow
                rowDedUs10("TotalDedUs10Sub") = Val(total10A)
                rsChild.MoveFirst()
                rowDedUs10("DedFromUndertaking") = Val(rsChild.Fields("fig_1").Value & "")
                rowDedUs10("DeductEPZ_Id") = Val("939")
                cmdDedUs10.Rows.Add(rowDedUs10)
            End If
            rsChild.Close()

            'SEZ
            rsChild.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            ' Same pattern, with 940 for the SEZ zone under schedule 934.
            If rsChild.RecordCount > 0 Then
                total10A = 0
                rsChild.MoveFirst()
                Do While rsChild.EOF = False
                    total10A = total10A + Val(rsChild.Fields("fig_1").Value & "")
                    rsChild.MoveNext()
                Loop
                rowDeductSEZ = cmdDedSEZ.NewRow
                rowDeductSEZ("DeductSEZ_Id") = Val("940")
                rowDeductSEZ("Schedule10A_Id") = Val("934")
                cmdDedSEZ.Rows.Add(rowDeductSEZ)


                rowDedUs10 = cmdDedUs10.NewRow
                rowDedUs10("TotalDedUs10Sub") = Val(total10A)
                rsChild.MoveFirst()
                rowDedUs10("DedFromUndertaking") = Val(rsChild.Fields("fig_1").Value & "")
                rowDedUs10("DeductSEZ_Id") = Val("940")
                cmdDedUs10.Rows.Add(rowDedUs10)
            End If
            rsChild.Close()

        End If
        ' `rsData` is always closed here, whether or not rows were found, while `rsChild` is
        ' opened and closed only inside the `If`.
        rsData.Close()
        rsData = Nothing
        rsChild = Nothing

    End Sub

    ''' <summary>
    ''' Handles `d_type` `10AA`, but only for the Software Technology Park group. It adds the
    ''' schedule row 941, an SEZ link row, and one `DedUs10Detail` row, or nothing when the group
    ''' has no rows.
    ''' </summary>
    Public Sub Schedule10AA_Details(ByRef das As DataSet)
        Dim rowScheduleUs10AA As DataRow
        Dim rowDedUs10 As DataRow
        Dim rowDeductSEZ As DataRow
        Dim cmdScheduleUs100AA As DataTable = New DataTable
        cmdScheduleUs100AA = das.Tables("Schedule10AA")
        Dim cmdDedUs10 As DataTable = New DataTable
        cmdDedUs10 = das.Tables("DedUs10Detail")
        Dim cmdDedSEZ As DataTable = New DataTable
        cmdDedSEZ = das.Tables("DeductSEZ")
        Dim rsData As New Recordset
        rsData.CursorLocation = CursorLocationEnum.adUseClient
        Dim total10AA As Double

        ' The filter fixes the group, so the sum covers only that group's rows for `10AA`.
        rsData.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsData.RecordCount > 0 Then
            rsData.MoveFirst()
            Do While rsData.EOF = False
                total10AA = total10AA + Val(rsData.Fields("fig_1").Value & "")
                rsData.MoveNext()
            Loop

            rowScheduleUs10AA = cmdScheduleUs100AA.NewRow
            rowScheduleUs10AA("Schedule10AA_Id") = Val("941")
            rowScheduleUs10AA("ZALVERIX5_Id") = Val("1")
            cmdScheduleUs100AA.Rows.Add(rowScheduleUs10AA)

            rowDeductSEZ = cmdDedSEZ.NewRow
            ' Key 9401 differs from the 940 used in `Schedule10A_Details`, so both methods can add
            ' rows to `DeductSEZ` without colliding ids.
            rowDeductSEZ("DeductSEZ_Id") = Val("9401")
            ' This SEZ row links to the schedule through `Schedule10AA_Id` rather than
            ' `Schedule10A_Id`.
            rowDeductSEZ("Schedule10AA_Id") = Val("941")
            cmdDedSEZ.Rows.Add(rowDeductSEZ)


            rowDedUs10 = cmdDedUs10.NewRow
            rowDedUs10("TotalDedUs10Sub") = Val(total10AA)
            ' The cursor is rewound after the sum because the loop ended at EOF;
            ' `DedFromUndertaking` again takes only the first row's figure.
            rsData.MoveFirst()
            rowDedUs10("DedFromUndertaking") = Val(rsData.Fields("fig_1").Value & "")
            rowDedUs10("DeductSEZ_Id") = Val("9401")
            cmdDedUs10.Rows.Add(rowDedUs10)
        End If
        rsData.Close()
        rsData = Nothing
    End Sub

    ''' <summary>
    ''' Handles `d_type` `10B` for the export oriented units group. It adds schedule row 942, link
    ''' row 943 in `DeductEOU`, and one `DedUs10Detail` row holding the group sum and the first
    ''' figure.
    ''' </summary>
    Public Sub Schedule10B_Details(ByRef das As DataSet)
        Dim rowScheduleUs10B As DataRow
        Dim rowDedUs10 As DataRow
        Dim rowDeductEOU As DataRow

        Dim cmdScheduleUs100B As DataTable = New DataTable
        cmdScheduleUs100B = das.Tables("Schedule10B")
        Dim cmdDedUs10 As DataTable = New DataTable
        cmdDedUs10 = das.Tables("DedUs10Detail")
        Dim cmdDedEOU As DataTable = New DataTable
        cmdDedEOU = das.Tables("DeductEOU")
        Dim rsData As New Recordset
        rsData.CursorLocation = CursorLocationEnum.adUseClient
        Dim total10B As Double

        rsData.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' and d_type='10B' and grp='Units located in 100 % Export Oriented Units' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsData.RecordCount > 0 Then
            rsData.MoveFirst()

            ' The link rows are added before the sum is computed, unlike in 10A, but the detail
            ' row is only built after the loop, so the amounts it holds are unaffected.
            rowScheduleUs10B = cmdScheduleUs100B.NewRow
            rowScheduleUs10B("Schedule10B_Id") = Val("942")
            rowScheduleUs10B("ZALVERIX5_Id") = Val("1")
            cmdScheduleUs100B.Rows.Add(rowScheduleUs10B)

            rowDeductEOU = cmdDedEOU.NewRow
            rowDeductEOU("DeductEOU_Id") = Val("943")
            rowDeductEOU("Schedule10B_Id") = Val("942")
            cmdDedEOU.Rows.Add(rowDeductEOU)

            ' The cursor is rewound before summing; for instance, figures "500", "250" and a Null
            ' give a total of 750.
            rsData.MoveFirst()
            Do While rsData.EOF = False
                total10B = total10B + Val(rsData.Fields("fig_1").Value & "")
                rsData.MoveNext()
            Loop
            rowDedUs10 = cmdDedUs10.NewRow
            rowDedUs10("TotalDedUs10Sub") = Val(total10B)
            ' The rewind puts the first row back under the cursor for the `DedFromUndertaking`
            ' value, 500 in that example.
            rsData.MoveFirst()
            rowDedUs10("DedFromUndertaking") = Val(rsData.Fields("fig_1").Value & "")
            rowDedUs10("DeductEOU_Id") = Val("943")
            cmdDedUs10.Rows.Add(rowDedUs10)
        End If
        rsData.Close()
        rsData = Nothing
    End Sub

    ''' <summary>
    ''' Handles `d_type` `10BA` for the handmade wooden articles group. It follows the same steps as
    ''' 10B, using 944 for the schedule row and 945 for the `DeductHandWoodArt` link row.
    ''' </summary>
    Public Sub Schedule10BA_Details(ByRef das As DataSet)
        Dim rowScheduleUs10BA As DataRow
        Dim rowDedUs10 As DataRow
        Dim rowDeductHandWoodArt As DataRow

        Dim cmdScheduleUs100BA As DataTable = New DataTable
        cmdScheduleUs100BA = das.Tables("Schedule10BA")
        Dim cmdDedUs10 As DataTable = New DataTable
        cmdDedUs10 = das.Tables("DedUs10Detail")
        Dim cmdDeductHandWoodArt As DataTable = New DataTable
        cmdDeductHandWoodArt = das.Tables("DeductHandWoodArt")
        Dim rsData As New Recordset
        rsData.CursorLocation = CursorLocationEnum.adUseClient
        Dim total10BA As Double

        ' The line continuation splits one SQL string; the leading space before `and` keeps the
        ' two parts from running together.
        rsData.Open("select * from ret_dep1 where code = '" & Replace(Trim(mdMain.Glcode), "'", "''") & "' " & _
                    " and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rsData.RecordCount > 0 Then
            rsData.MoveFirst()

            rowScheduleUs10BA = cmdScheduleUs100BA.NewRow
            rowScheduleUs10BA("Schedule10BA_Id") = Val("944")
            rowScheduleUs10BA("ZALVERIX5_Id") = Val("1")
            cmdScheduleUs100BA.Rows.Add(rowScheduleUs10BA)

            rowDeductHandWoodArt = cmdDeductHandWoodArt.NewRow
            rowDeductHandWoodArt("DeductHandWoodArt_Id") = Val("945")
            rowDeductHandWoodArt("Schedule10BA_Id") = Val("944")
            cmdDeductHandWoodArt.Rows.Add(rowDeductHandWoodArt)

            rsData.MoveFirst()
            Do While rsData.EOF = False
                total10BA = total10BA + Val(rsData.Fields("fig_1").Value & "")
                rsData.MoveNext()
            Loop
            rowDedUs10 = cmdDedUs10.NewRow
            rowDedUs10("TotalDedUs10Sub") = Val(total10BA)
            rsData.MoveFirst()
            ' Only the first row's figure is stored here, while `TotalDedUs10Sub` above holds the
            ' sum of every row in the group.
            rowDedUs10("DedFromUndertaking") = Val(rsData.Fields("fig_1").Value & "")
            rowDedUs10("DeductHandWoodArt_Id") = Val("945")
            cmdDedUs10.Rows.Add(rowDedUs10)
        End If
        ' `rsData` is closed and released in every case after `Open` succeeds, so no recordset
        ' stays open between calls.
        rsData.Close()
        rsData = Nothing
    End Sub

End Class

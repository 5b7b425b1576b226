' Fills a report DataSet with Plant and Machinery depreciation figures read from the ret_fassets
' table for the current Glcode. The method first checks that any Machinery & Plant rows exist for
' that code. It then adds one ScheduleDPM row and one PlantMachinery row linked to it, and walks
' the rates 15, 30, 40, 50, 60, 80 and 100 in turn. For each rate that has rows, it writes one
' rate-table row and one DepreciationDetail row, tied together by fixed ids. It relies on the
' shared con connection and on Glcode and GlYear being set beforehand.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Math
Imports ADODB
Partial Public Class clsMain

    ''' <summary>
    ''' das must already hold the ScheduleDPM, PlantMachinery, DepreciationDetail and Rate15 to
    ''' Rate100 tables with the columns named below, because rows are appended to them and never
    ''' removed.
    ''' </summary>
    Public Sub ScheduleDPM_DetailsOld(ByRef das As DataSet)

        Dim tb1 As Data.DataTable
        Dim tb1r As Data.DataRow
        Dim tb2 As Data.DataTable
        Dim tb2r As Data.DataRow
        Dim tb3 As Data.DataTable
        Dim tb3r As Data.DataRow = Nothing

        Dim RsRet As New ADODB.Recordset
        RsRet.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim RsRetList As New ADODB.Recordset
        RsRetList.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim RsRetBlock As New ADODB.Recordset
        RsRetBlock.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        ' Single quotes in Glcode are doubled so the value cannot end the SQL literal early. The
        ' client-side cursor makes RecordCount give a real count for the check that follows.
        RsRet.Open("select * from ret_fassets where code = '" + Replace(Trim(Glcode), "'", "''") + "' and ret_fassets.desc='" & "Machinery & Plant" & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' With no Machinery & Plant rows the method returns before touching das, so no empty
        ' ScheduleDPM or PlantMachinery row is added.
        If RsRet.RecordCount = 0 Then
            RsRet.Close()
            RsRet = Nothing
            Exit Sub
        End If

        Dim dt0 As Data.DataTable
        dt0 = New Data.DataTable
        dt0 = das.Tables("ScheduleDPM")

        tb2 = New Data.DataTable
        tb2 = das.Tables("PlantMachinery")

        tb3 = New Data.DataTable

        tb1 = New Data.DataTable
        tb1 = das.Tables("DepreciationDetail")

        Dim dt0r As DataRow
        dt0r = dt0.NewRow

        ' The fixed ids chain the rows together: PlantMachinery 906 points at ScheduleDPM 905,
        ' each rate row points at 906, and each detail row points at its rate row through 907 to
        ' 913.
        dt0r.Item("ScheduleDPM_Id") = Val("905")
        dt0r.Item("ZALVERIX5_Id") = Val("1")

        dt0.Rows.Add(dt0r)

        tb2r = tb2.NewRow

        tb2r.Item("PlantMachinery_Id") = Val("906")
        tb2r.Item("ScheduleDPM_Id") = Val("905")

        tb2.Rows.Add(tb2r)

        Dim DeprRate As Double
        ' The loop starts at 15, and the Select at the bottom moves DeprRate up the fixed ladder.
        ' It exits after 100, so there are at most seven passes.
        DeprRate = 15
        Do

            ' All asset rows at this rate are summed into a single row. Each field is later read
            ' as Val(value & "") so that an empty sum reads as 0.
            RsRetList.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(DeprRate) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='" & "Machinery & Plant" & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' This query decides whether the rate has any rows at all. f_block is then taken from
            ' the first matching row only.
            RsRetBlock.Open("select f_block from ret_fassets where f_deprate=" & Val(DeprRate) & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and ret_fassets.desc='" & "Machinery & Plant" & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            If RsRetBlock.RecordCount > 0 Then

                ' DeprRate can only hold the seven ladder values, so one of these cases always
                ' runs and tb3r is set before it is used below.
                Select Case Val(DeprRate)

                    Case 15
                        tb3 = das.Tables("Rate15")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate15_Id") = Val("907")
                    Case 30
                        tb3 = das.Tables("Rate30")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate30_Id") = Val("908")
                    Case 40
                        tb3 = das.Tables("Rate40")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate40_Id") = Val("909")
                    Case 50
                        tb3 = das.Tables("Rate50")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate50_Id") = Val("910")
                    Case 60
                        tb3 = das.Tables("Rate60")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate60_Id") = Val("911")
                    Case 80
                        tb3 = das.Tables("Rate80")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate80_Id") = Val("912")
                    Case 100
                        tb3 = das.Tables("Rate100")
                        tb3r = tb3.NewRow
                        tb3r.Item("Rate100_Id") = Val("913")
                End Select

                tb3r.Item("PlantMachinery_Id") = Val("906")

                tb3.Rows.Add(tb3r)

                tb1r = tb1.NewRow

                tb1r.Item("WDVFirstDay") = Val(RsRetList.Fields("opBal").Value & "")
                tb1r.Item("AdditionsGrThan180Days") = Val(RsRetList.Fields("pur1").Value & "")
                tb1r.Item("RealizationTotalPeriod") = Val(RsRetList.Fields("sales1").Value & "")
                ' The full-rate base is opbal + pur1 - sales1, floored at 0. For example, 100000 +
                ' 20000 - 150000 = -30000 stores 0, while sales of 50000 would store 70000.
                tb1r.Item("FullRateDeprAmt") = IIf(Val(RsRetList.Fields("opbal").Value & "") + Val(RsRetList.Fields("pur1").Value & "") - Val(RsRetList.Fields("sales1").Value & "") < 0, 0, Val(RsRetList.Fields("opbal").Value & "") + Val(RsRetList.Fields("pur1").Value & "") - Val(RsRetList.Fields("sales1").Value & ""))
                tb1r.Item("AdditionsLessThan180Days") = Val(RsRetList.Fields("pur2").Value & "")
                tb1r.Item("RealizationPeriodDuringYear") = Val(RsRetList.Fields("sales2").Value & "")
                ' The half-rate base is pur2 - sales2, also floored at 0. For example, 40000 -
                ' 10000 stores 30000, and 10000 - 40000 stores 0.
                tb1r.Item("HalfRateDeprAmt") = IIf(Val(RsRetList.Fields("pur2").Value & "") - Val(RsRetList.Fields("sales2").Value & "") < 0, 0, Val(RsRetList.Fields("pur2").Value & "") - Val(RsRetList.Fields("sales2").Value & ""))
                tb1r.Item("DepreciationAtFullRate") = Val(RsRetList.Fields("dep1").Value & "")
                tb1r.Item("DepreciationAtHalfRate") = Val(RsRetList.Fields("dep2").Value & "")
                tb1r.Item("AddlnDeprOnGT180DayAdditions") = Val(RsRetList.Fields("add1").Value & "")
                tb1r.Item("AddlnDeprDuringYearAdditions") = Val(RsRetList.Fields("add2").Value & "")
                tb1r.Item("TotalDepreciation") = Val(RsRetList.Fields("dep").Value & "")

                ' The first four characters of GlYear are read as the year. From 2018 on,
                ' NetAggregateDepreciation repeats the total depreciation; for earlier years the
                ' column is left unset.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    tb1r.Item("NetAggregateDepreciation") = Val(RsRetList.Fields("dep").Value & "")
                End If

                tb1r.Item("ExpdrOnTrforSaleAsset") = Val(RsRetList.Fields("exps").Value & "")

                ' A gain is computed only when the block flag is true and there are sales in
                ' either period. It is total sales minus opening balance, both purchase sums and
                ' expenses. For example, 500000 - 300000 - 100000 - 50000 - 20000 = 30000.
                If RsRetBlock.Fields("f_block").Value = True And Val(RsRetList.Fields("sales1").Value & "") + Val(RsRetList.Fields("sales2").Value & "") > 0 Then
                    tb1r.Item("CapGainUs50") = Val(RsRetList.Fields("sales1").Value & "") + Val(RsRetList.Fields("sales2").Value & "") - Val(RsRetList.Fields("opbal").Value & "") - Val(RsRetList.Fields("pur1").Value & "") - Val(RsRetList.Fields("pur2").Value & "") - Val(RsRetList.Fields("exps").Value & "")
                Else
                    tb1r.Item("CapGainUs50") = Val("0")
                End If

                tb1r.Item("WDVLastDay") = Val(RsRetList.Fields("clbal").Value & "")

                ' The detail row is tagged with the same rate id given to the rate row above,
                ' which links the two.
                Select Case Val(DeprRate)

                    Case 15
                        tb1r.Item("Rate15_Id") = Val("907")
                    Case 30
                        tb1r.Item("Rate30_Id") = Val("908")
                    Case 40
                        tb1r.Item("Rate40_Id") = Val("909")
                    Case 50
                        tb1r.Item("Rate50_Id") = Val("910")
                    Case 60
                        tb1r.Item("Rate60_Id") = Val("911")
                    Case 80
                        tb1r.Item("Rate80_Id") = Val("912")
                    Case 100
                        tb1r.Item("Rate100_Id") = Val("913")
                End Select

                tb1.Rows.Add(tb1r)

            End If

            ' Both per-rate recordsets are closed on every pass, including rates with no rows, so
            ' they can be reopened with the next rate's query.
            RsRetBlock.Close()
            RsRetList.Close()

            ' Case Else is only reached at 100, which ends the loop after the last rate.
            Select Case DeprRate

                Case 15
                    DeprRate = 30

                Case 30
                    DeprRate = 40

                Case 40
                    DeprRate = 50

                Case 50
                    DeprRate = 60

                Case 60
                    DeprRate = 80

                Case 80
                    DeprRate = 100

                Case Else
                    Exit Do
            End Select

        Loop

        ' RsRet served only the existence check at the start, so it is released once the loop is
        ' done.
        RsRet.Close()
        RsRet = Nothing

    End Sub

End Class

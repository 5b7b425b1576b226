' Builds the plant-and-machinery depreciation schedule inside a caller-supplied DataSet from the
' ret_fassets rows for the current Glcode. ScheduleDPM_Details first checks that any 'Machinery &
' Plant' rows exist. It then adds one ScheduleDPM parent row and one PlantMachinery child row, and
' walks a fixed ladder of depreciation rates. For each rate that has data it adds a rate row and a
' DepreciationDetail row. It relies on con, Glcode, GlYear and ITRNO, which it reads but never
' sets, and on das already holding the named tables and columns.
Option Strict Off
Option Explicit On
Partial Public Class clsMain
    ''' <summary>
    ''' Rows are only appended to das and nothing is removed, so each call adds a fresh set of rows
    ''' with the same fixed ids.
    ''' </summary>
    Sub ScheduleDPM_Details(ByRef das As DataSet)
        ' Each of the three variables gets its own Recordset instance; rs11 and rs12 are reopened
        ' on every loop pass.
        Dim rs, rs11, rs12 As New ADODB.Recordset
        ' Client-side cursors let RecordCount return a real count, which the checks below depend
        ' on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs11.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs12.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' This is only an existence check, with quotes in Glcode doubled so the SQL literal stays
        ' intact; rs stays open until the end of the method.
        rs.Open("select * from ret_fassets where code = '" + Replace(Trim(Glcode), "'", "''") + "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no matching rows, the method returns before touching das.
        If rs.RecordCount = 0 Then
            rs.Close()
            Exit Sub
        End If

        Dim dtScheduleDPM As New DataTable
        dtScheduleDPM = das.Tables("ScheduleDPM")
       
        Dim drScheduleDPM As DataRow
        Dim dtPlantMachinery As New DataTable
        dtPlantMachinery = das.Tables("PlantMachinery")
       
        Dim drPlantMachinery As DataRow
        Dim dtRate As New DataTable
        Dim drRate As DataRow
        Dim dtDepreciationDetail As New DataTable
        dtDepreciationDetail = das.Tables("DepreciationDetail")
        Dim DR15 As DataRow
        Dim Rate As Double = 15

        ' The fixed ids link the tables: PlantMachinery 906 points to ScheduleDPM 905. The
        ' schedule row is also tied to id 1 in the column named from ITRNO plus "_Id".
        drScheduleDPM = dtScheduleDPM.NewRow
        drScheduleDPM("ScheduleDPM_Id") = Val("905")
        drScheduleDPM(ITRNO & "_Id") = Val("1")
        dtScheduleDPM.Rows.Add(drScheduleDPM)
        drPlantMachinery = dtPlantMachinery.NewRow
        drPlantMachinery("PlantMachinery_Id") = Val("906")
        drPlantMachinery("ScheduleDPM_Id") = Val("905")
        dtPlantMachinery.Rows.Add(drPlantMachinery)
        '-----------------------------------------------------------------------
        Do
            ' Rate starts at 15, and each pass sums every money column for that one rate. SUM over
            ' zero rows still returns one row of nulls, which Val(value & "") turns into 0.
            rs11.Open("select sum(f_opbal) as opBal, sum(f_pur1) as pur1,sum(f_sales1) as sales1,sum(f_sales2) as sales2,sum(f_pur2) as pur2,sum(f_dep) as dep,sum(f_dep1) as dep1,sum(f_dep2) as dep2,sum(f_add1) as add1,sum(f_add2) as add2,sum(f_exps) as exps,sum(f_clbal) as clbal from ret_fassets where f_deprate=" & Val(Rate) & " and code = '" + Replace(Trim(Glcode), "'", "''") + "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            ' rs12 decides whether this rate has any rows at all; only its first f_block value is
            ' read below.
            rs12.Open("select f_block from ret_fassets where f_deprate=" & Val(Rate) & " and code = '" + Replace(Trim(Glcode), "'", "''") + "' and ret_fassets.desc='Machinery & Plant'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

            If rs12.RecordCount > 0 Then
                ' Each rate maps to its own table and fixed id, for example 15 to Rate15 with 907
                ' and 45 to Rate45 with 914.
                Select Case Val(Rate)
                    Case 15
                        dtRate = das.Tables("Rate15")
                        drRate = dtRate.NewRow
                        drRate("Rate15_Id") = Val("907")
                    Case 30
                        dtRate = das.Tables("Rate30")

                        drRate = dtRate.NewRow

                        drRate("Rate30_Id") = Val("908")

                    Case 40
                        dtRate = das.Tables("Rate40")

                        drRate = dtRate.NewRow

                        drRate("Rate40_Id") = Val("909")

                    Case 45
                        dtRate = das.Tables("Rate45")

                        drRate = dtRate.NewRow

                        drRate("Rate45_Id") = Val("914")

                    Case 50
                        dtRate = das.Tables("Rate50")

                        drRate = dtRate.NewRow

                        drRate("Rate50_Id") = Val("910")

                    Case 60
                        dtRate = das.Tables("Rate60")

                        drRate = dtRate.NewRow
                        drRate("Rate60_Id") = Val("911")

                    Case 80
                        dtRate = das.Tables("Rate80")

                        drRate = dtRate.NewRow

                        drRate("Rate80_Id") = Val("912")

                    Case 100
                        dtRate = das.Tables("Rate100")

                        drRate = dtRate.NewRow

                        drRate("Rate100_Id") = Val("913")

                End Select
                ' Every rate row points to the single PlantMachinery row 906.
                drRate("PlantMachinery_Id") = Val("906")
                dtRate.Rows.Add(drRate)
                DR15 = dtDepreciationDetail.NewRow
                DR15("WDVFirstDay") = Val(rs11.Fields("opBal").Value & "")
                DR15("AdditionsGrThan180Days") = Val(rs11.Fields("pur1").Value & "")
                DR15("RealizationTotalPeriod") = Val(rs11.Fields("sales1").Value & "")
                ' The full-rate base is opening WDV plus additions over 180 days minus sales1,
                ' floored at 0. For example, 100000 + 20000 - 150000 = -30000, so 0 is stored.
                DR15("FullRateDeprAmt") = IIf(Val(rs11.Fields("opbal").Value & "") + Val(rs11.Fields("pur1").Value & "") - Val(rs11.Fields("sales1").Value & "") < 0, 0, Val(rs11.Fields("opbal").Value & "") + Val(rs11.Fields("pur1").Value & "") - Val(rs11.Fields("sales1").Value & ""))

                DR15("AdditionsLessThan180Days") = Val(rs11.Fields("pur2").Value & "")
                DR15("RealizationPeriodLessThan180days") = Val(rs11.Fields("sales2").Value & "")
                ' The half-rate base is pur2 minus sales2, floored at 0. For example, 5000 - 2000
                ' gives 3000.
                DR15("HalfRateDeprAmt") = IIf(Val(rs11.Fields("pur2").Value & "") - Val(rs11.Fields("sales2").Value & "") < 0, 0, Val(rs11.Fields("pur2").Value & "") - Val(rs11.Fields("sales2").Value & ""))
                DR15("DepreciationAtFullRate") = Val(rs11.Fields("dep1").Value & "")
                DR15("DepreciationAtHalfRate") = Val(rs11.Fields("dep2").Value & "")
                DR15("AddlnDeprOnGT180DayAdditions") = Val(rs11.Fields("add1").Value & "")
                DR15("AddlnDeprOnLessThan180DayAdditions") = Val(rs11.Fields("add2").Value & "")
                DR15("TotalDepreciation") = Val(rs11.Fields("dep").Value & "")
                ' Only when the first four characters of GlYear read as 2018 or later; otherwise
                ' this column keeps its default.
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then DR15("NetAggregateDepreciation") = Val(rs11.Fields("dep").Value & "")
                DR15("ExpdrOnTrforSaleAsset") = Val(rs11.Fields("exps").Value & "")
                ' A gain is computed only when the first f_block flag is True and there were
                ' sales. It is total sales minus opening, both purchases and expenses. For
                ' example, 80000 - 50000 - 10000 - 5000 - 2000 = 13000.
                If rs12.Fields("f_block").Value = True And Val(rs11.Fields("sales1").Value & "") + Val(rs11.Fields("sales2").Value & "") > 0 Then
                    DR15("CapGainUs50") = Val(rs11.Fields("sales1").Value & "") + Val(rs11.Fields("sales2").Value & "") - Val(rs11.Fields("opbal").Value & "") - Val(rs11.Fields("pur1").Value & "") - Val(rs11.Fields("pur2").Value & "") - Val(rs11.Fields("exps").Value & "")
                Else
                    DR15("CapGainUs50") = Val("0")
                End If
                DR15("WDVLastDay") = Val(rs11.Fields("clbal").Value & "")
                ' The detail row carries the same fixed id as its rate row so the two join.
                Select Case Val(Rate)
                    Case 15
                        DR15("Rate15_Id") = Val("907")
                    Case 30
                        DR15("Rate30_Id") = Val("908")
                    Case 40
                        DR15("Rate40_Id") = Val("909")
                    Case 45
                        DR15("Rate45_Id") = Val("914")
                    Case 50
                        DR15("Rate50_Id") = Val("910")
                    Case 60
                        DR15("Rate60_Id") = Val("911")
                    Case 80
                        DR15("Rate80_Id") = Val("912")
                    Case 100
                        DR15("Rate100_Id") = Val("913")
                End Select
                dtDepreciationDetail.Rows.Add(DR15)
            End If
            ' Both recordsets must be closed here because the next pass reopens them.
            rs12.Close()
            rs11.Close()
            ' The ladder advances 15, 30, 40, 45, 50, 60, 80, 100; after 100 the Case Else ends
            ' the loop.
            Select Case Rate
                Case 15
                    Rate = 30
                Case 30
                    Rate = 40
                Case 40
                    Rate = 45
                Case 45
                    Rate = 50
                Case 50
                    Rate = 60
                Case 60
                    Rate = 80
                Case 80
                    Rate = 100
                Case Else
                    Exit Do
            End Select

        Loop
        ' Releases the existence-check recordset; on the early exit it was already closed above.
        rs.Close()
        rs = Nothing

    End Sub
 
End Class

' Two routines read the partner-firm rows stored for the current code in zalverix_firm, ordered by
' srno, and turn them into rows of tables in the caller's DataSet. ScheduleIF_Details adds one
' ScheduleIF row with the summed profit share and capital balance, then one PartnerFirmDetails row
' per firm. ScheduleBPA_Details adds one ScheduleBPA row, one PartnerFirmIncomes row per firm and
' one Total row of column sums. Each child row carries the same fixed Id as its parent row. The
' DataSet must already hold these tables and columns, and neither routine adds anything when no
' firm row matches.
Option Strict Off
Option Explicit On

Imports System
Imports ADODB
Imports Microsoft.VisualBasic
Imports System.Data

Partial Public Class clsMain

    Public Sub ScheduleIF_Details(ByRef das As DataSet)

        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        ' A client-side cursor gives an accurate RecordCount, which the empty check below relies
        ' on.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = Connection2
        cmd.CommandText = "select * from zalverix_firm where code = ? and name_f<>'' order by srno"
        ' ADO rejects a zero size for a variable-length parameter, so a blank code still gets size
        ' 1.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' With no matching firms the routine returns before any row is created, leaving every
        ' target table untouched.
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub

        Dim ss As Double
        ss = 17

        Dim dtSchFirmInfo As New DataTable
        dtSchFirmInfo = das.Tables("ScheduleIF")

        Dim drSchFirmInfo As DataRow

        Dim dtFirmTotDet As New DataTable
        dtFirmTotDet = das.Tables("PartnerFirmDetails")

        drSchFirmInfo = dtSchFirmInfo.NewRow
        Dim drFirmTotDet As DataRow

        Dim profit As Double
        Dim FirmCapBalOn31Mar As Double
        profit = 0
        FirmCapBalOn31Mar = 0
        ' The recordset is walked twice: first for the totals here, then, after rewinding below,
        ' for one detail row per firm.
        rs.MoveFirst()

        While rs.EOF = False

            ' Appending "" turns a Null field into an empty string, and Val of that is 0. Val also
            ' stops at the first non-numeric character, so "1,200" counts as 1.
            profit = profit + Val(rs.Fields("amt_pro").Value & "")
            FirmCapBalOn31Mar = FirmCapBalOn31Mar + Val(rs.Fields("amt_cap").Value & "")

            rs.MoveNext()

        End While

        drSchFirmInfo("TotalProfitShareAmt") = Val(profit & "")

        drSchFirmInfo("TotalFirmCapBalOn31Mar") = Val(FirmCapBalOn31Mar & "")

        ' The fixed Id matches the one set on each PartnerFirmDetails row below.
        drSchFirmInfo("ScheduleIF_Id") = Val("416")
        drSchFirmInfo(ITRNO & "_Id") = Val("1")
        dtSchFirmInfo.Rows.Add(drSchFirmInfo)

        rs.MoveFirst()

        While rs.EOF = False
            ' Only rows with a non-empty firm name produce a detail row.
            If rs.Fields("name_f").Value & "" <> "" Then
                drFirmTotDet = dtFirmTotDet.NewRow
                drFirmTotDet("FirmName") = rs.Fields("name_f").Value & ""
                drFirmTotDet("FirmPAN") = rs.Fields("pan").Value & ""
                drFirmTotDet("ProfitSharePercent") = Val(rs.Fields("per_share").Value & "")
                drFirmTotDet("ProfitShareAmt") = Val(rs.Fields("amt_pro").Value & "")
                drFirmTotDet("FirmCapBalOn31Mar") = Val(Val(rs.Fields("amt_cap").Value & ""))
                ' The year is read from the first four characters of Glyear. For "2015-16", the
                ' value 2015 sets isLiableToAudit but not Sec92EFirmFlag.
                If Val(Mid(Glyear, 1, 4)) >= 2013 Then drFirmTotDet("isLiableToAudit") = rs.Fields("Audit").Value & ""
                If Val(Mid(Glyear, 1, 4)) >= 2016 Then drFirmTotDet("Sec92EFirmFlag") = "N"
                drFirmTotDet("ScheduleIF_Id") = Val("416")
                dtFirmTotDet.Rows.Add(drFirmTotDet)

            End If
            rs.MoveNext()
        End While
        rs.Close()
        rs = Nothing
    End Sub

    Public Sub ScheduleBPA_Details(ByRef das As DataSet)

        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = Connection2
        cmd.CommandText = "select * from zalverix_firm where code = ? and name_f<>'' order by srno"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(Trim(Glcode))), Trim(Glcode)))
        rs.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount = 0 Then rs.Close() : Exit Sub

        Dim ss As Double
        ss = 17

        Dim dtIncomeFromFirm As New DataTable
        dtIncomeFromFirm = das.Tables("ScheduleBPA")

        Dim drIncomeFromFirm As DataRow

        Dim dtFirmIncome As New DataTable
        dtFirmIncome = das.Tables("PartnerFirmIncomes")

        Dim drFirmIncome As DataRow

        Dim dtFirmTotDet As New DataTable
        dtFirmTotDet = das.Tables("Total")
        drIncomeFromFirm = dtIncomeFromFirm.NewRow

        drIncomeFromFirm("ScheduleBPA_Id") = Val("516")
        ' Net income from the firms is summed into the parent row only from year 2014 on. Earlier
        ' years leave NetIncFrmBus unset.
        If Val(Mid(Glyear, 1, 4)) >= 2014 Then
            Dim netp As Double
            netp = 0
            While rs.EOF = False
                netp = netp + Val(rs.Fields("amt_net").Value & "")
                rs.MoveNext()
            End While

            ' Rewind so the per-firm loop below starts at the first record again.
            rs.MoveFirst()

            ' The "###0" format rounds to a whole number without separators, so 1234.6 becomes
            ' "1235".
            drIncomeFromFirm("NetIncFrmBus") = Format(netp, "###0")
        End If
        drIncomeFromFirm(ITRNO & "_Id") = Val("1")
        dtIncomeFromFirm.Rows.Add(drIncomeFromFirm)

        'TOTAL
        Dim sarise, intt, total, expss, net As Double
        Dim drFirmTotDet As DataRow

        sarise = 0
        intt = 0
        total = 0
        expss = 0
        net = 0

        rs.MoveFirst()
        While rs.EOF = False
            If rs.Fields("name_f").Value & "" <> "" Then

                drFirmIncome = dtFirmIncome.NewRow
                drFirmIncome("FirmPAN") = rs.Fields("pan").Value & ""
                ' Raw field text is stored here, and the column type decides the conversion. The
                ' running sums below use Val, so a Null amount adds 0.
                drFirmIncome("FirmSalBonComRen") = rs.Fields("amt_sal").Value & ""
                drFirmIncome("IntFirmCap") = rs.Fields("amt_intt").Value & ""
                drFirmIncome("TotalIncome") = rs.Fields("amt_total").Value & ""
                drFirmIncome("Expenses") = rs.Fields("amt_exps").Value & ""
                drFirmIncome("NetIncome") = rs.Fields("amt_net").Value & ""
                drFirmIncome("ScheduleBPA_Id") = Val("516")
                dtFirmIncome.Rows.Add(drFirmIncome)

                sarise = sarise + Val(rs.Fields("AMT_SAL").Value & "")
                intt = intt + Val(rs.Fields("AMT_INTT").Value & "")
                total = total + Val(rs.Fields("AMT_TOTAL").Value & "")
                expss = expss + Val(rs.Fields("AMT_EXPS").Value & "")
                net = net + Val(rs.Fields("AMT_NET").Value & "")

            End If

            rs.MoveNext()
            ss = ss + 1
        End While

        ' One Total row is always added after the loop, holding the five sums gathered from the
        ' rows that had a firm name.
        drFirmTotDet = dtFirmTotDet.NewRow
        drFirmTotDet("AggreFirmSalBonComRen") = Val(sarise)
        drFirmTotDet("AggreIntFirmCap") = Val(intt)
        drFirmTotDet("AggreTotalIncome") = Val(total)
        drFirmTotDet("AggreExpensesTotal") = Val(expss)
        drFirmTotDet("AggreNetIncome") = Val(net)
        drFirmTotDet("ScheduleBPA_Id") = Val("516")
        dtFirmTotDet.Rows.Add(drFirmTotDet)
        rs.Close()
        rs = Nothing
    End Sub

End Class

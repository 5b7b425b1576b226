' Fills the business-income schedule tables of a supplied DataSet from the ret_PGBP figures and
' efile entries stored for the current Glcode. One summary row keyed 904 is written first. Then
' each ret_PGBP record adds linked rows to up to six child tables, numbered by an Id that starts
' at 17. Which columns or tables get filled depends on the first four characters of GlYear read as
' a year. The shared flag GLPGBP is set to True when certain amounts are nonzero and is never
' reset here, and the connection con must already be open.
Option Strict Off
Option Explicit On

Partial Public Class clsMain
    Sub CorpScheduleBP_Details(ByRef das As DataSet)
        ' Client-side cursors make RecordCount reliable, which the empty checks below depend on.
        Dim rs, rs1, rs2 As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs2.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        '---14-Jul-2021
        rs1.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "SP35" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        '---14-Jul-2021
        rs2.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no ret_PGBP rows, nothing is added to any table, and both recordsets opened so far
        ' are closed before leaving.
        If rs2.RecordCount = 0 Then rs2.Close() : rs1.Close() : Exit Sub
        ' Id rises by one for each ret_PGBP record and ties that pass's IncCredPL,
        ' DeemedProfitBusUs and DeductionUs10s rows to its BusinessIncOthThanSpec row, so the
        ' second record uses 18.
        Dim Id As Double = 17
        Dim dtbl As New DataTable
        ' Each dtbl variable is pointed at the table inside das, so added rows land in the
        ' caller's DataSet, and these tables and columns must already exist there.
        dtbl = das.Tables("CorpScheduleBP")
        Dim nrow As DataRow

        Dim dtbl1 As New DataTable
        dtbl1 = das.Tables("BusinessIncOthThanSpec")
        Dim nrow1 As DataRow

        Dim dtbl2 As New DataTable
        dtbl2 = das.Tables("IncCredPL")
        Dim nrow2 As DataRow

        Dim dtbl3 As New DataTable
        dtbl3 = das.Tables("DeemedProfitBusUs")
        Dim nrow3 As DataRow

        Dim dtbl4 As New DataTable
        dtbl4 = das.Tables("DeductionUs10s")
        Dim nrow4 As DataRow

        Dim dtbl5 As New DataTable
        dtbl5 = das.Tables("SpecBusinessInc")
        Dim nrow5 As DataRow

        Dim dtbl6 As New DataTable
        dtbl6 = das.Tables("IncChargbleUs11_4")
        Dim nrow6 As DataRow

        ' The summary row takes fig_599 from the last ret_PGBP record only, and MoveFirst then
        ' rewinds for the loop.
        rs2.MoveLast()
        nrow = dtbl.NewRow
        nrow("IncChrgUnHdProftGain") = Val(rs2.Fields("fig_599").Value & "")
        nrow("CorpScheduleBP_Id") = Val("904")
        nrow("ZALVERIX7_Id") = Val("1")
        dtbl.Rows.Add(nrow)
        rs2.MoveFirst()
        Do While Not rs2.EOF
            nrow1 = dtbl1.NewRow
            nrow1("ProfBfrTaxPL") = Val(rs2.Fields("FIG_2500").Value & "")
            nrow1("NetPLFromSpecBus") = Val(rs2.Fields("FIG_2505").Value & "")
            nrow1("NetProfLossSpecifiedBus") = Val("0")
            ' Only the first SP35 efile row is read, and the same value is used on every pass.
            If rs1.RecordCount > 0 Then nrow1("NetProfLossSpecifiedBus") = Val(rs1.Fields("num3").Value & "")
            nrow1("PLUs44sChapXIIG") = Val(rs2.Fields("FIG_2558").Value & "")
            nrow1("BalancePLOthThanSpecBus") = Val(rs2.Fields("FIG_6").Value & "")
            nrow1("ExpDebToPLOthHeads") = Val(rs2.Fields("FIG_2520").Value & "")
            nrow1("ExpDebToPLExemptInc") = Val(rs2.Fields("FIG_8").Value & "")
            nrow1("TotExpDebPL") = Val(rs2.Fields("FIG_9").Value & "")
            nrow1("AdjustedPLOthThanSpecBus") = Val(rs2.Fields("FIG_10").Value & "")
            ' For a GlYear such as "2017-18", Val("2017") gives 2017, so FIG_21 is written, while
            ' from 2018 on the column is left unset.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then nrow1("DeemIncUs3380HHD80IA") = Val(rs2.Fields("FIG_21").Value & "")
            nrow1("OthItemDisallowUs28To44DA") = Val(rs2.Fields("FIG_22").Value & "")
            '---Begin Changes on 12-Jun-2018.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                ' rs is opened and closed within the same pass, so it is free again for the
                ' SEC(11)4 query below.
                rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "PGBP_FI" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
                If rs.RecordCount > 0 Then
                    nrow1("SalaryExpDisallowPL") = Val(rs.Fields("txt1").Value & "")
                    nrow1("InterestExpDisallowPL") = Val(rs.Fields("txt2").Value & "")
                End If
                rs.Close()
                ' OthersExpDisallowPL is FIG_23 minus the salary and interest parts, so FIG_23
                ' 500, txt1 200 and txt2 100 give 200. Without a PGBP_FI row those parts are
                ' unset, Val of them yields 0, and all of FIG_23 lands here.
                nrow1("OthersExpDisallowPL") = Val(rs2.Fields("FIG_23").Value & "") - Val(nrow1("SalaryExpDisallowPL") & "") - Val(nrow1("InterestExpDisallowPL") & "")
            End If
            nrow1("AnyOthIncNotInclInExpDisallowPL") = Val(rs2.Fields("FIG_23").Value & "")
            '---End Change on 12-Jun-2018.
            nrow1("TotAfterAddToPLDeprOthSpecInc") = Val(rs2.Fields("FIG_13").Value & "") + Val(rs2.Fields("FIG_24").Value & "")
            nrow1("TotAfterAddToPLDeprOthSpecInc") = Val(rs2.Fields("FIG_24").Value & "")
            nrow1("DeductUs32_1_iii") = Val(rs2.Fields("FIG_25").Value & "")
            nrow1("AnyOthAmtAllDeduct") = Val(rs2.Fields("FIG_30").Value & "")
            nrow1("TotDeductionAmts") = Val(rs2.Fields("FIG_31").Value & "")
            nrow1("PLAftAdjDedBusOthThanSpec") = Val(rs2.Fields("FIG_32").Value & "")
            ' This column is filled only for years before 2014.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then nrow1("ProfitLossBfrDeductUs10s") = Val(rs2.Fields("FIG_34").Value & "")
            nrow1("NetPLAftAdjBusOthThanSpec") = Val(rs2.Fields("FIG_36").Value & "")
            nrow1("NetPLBusOthThanSpec7A7B7C") = Val(rs2.Fields("FIG_A37").Value & "")
            nrow1("BusinessIncOthThanSpec_Id") = Val(Id)
            nrow1("CorpScheduleBP_Id") = Val("904")
            dtbl1.Rows.Add(nrow1)

            nrow2 = dtbl2.NewRow
            nrow2("FirmShareInc") = Val(rs2.Fields("fig_2556").Value & "")
            nrow2("AOPBOISharInc") = Val(rs2.Fields("fig_2557").Value & "")
            nrow2("OthExempInc") = Val(rs2.Fields("fig_5C").Value & "")
            nrow2("TotExempInc") = Val(rs2.Fields("fig_5D").Value & "")
            nrow2("BusinessIncOthThanSpec_Id") = Val(Id)
            dtbl2.Rows.Add(nrow2)

            nrow3 = dtbl3.NewRow
            ' Section44AD is filled only for years before 2019, while Section44AE and the total
            ' are always filled.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then nrow3("Section44AD") = Val(rs2.Fields("FIG_2535").Value & "")
            nrow3("Section44AE") = Val(rs2.Fields("FIG_2536").Value & "")
            nrow3("TotDeemedProfitBusUs") = Val(rs2.Fields("FIG_2590").Value & "")
            nrow3("BusinessIncOthThanSpec_Id") = Val(Id)
            dtbl3.Rows.Add(nrow3)

            ' DeductionUs10s rows are added only for years before 2014, and later years add none.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                nrow4 = dtbl4.NewRow
                nrow4("Section10A") = Val(rs2.Fields("FIG_35I").Value & "")
                nrow4("Section10AA") = Val(rs2.Fields("FIG_35II").Value & "")
                nrow4("TotDeductionUs10s") = Val(rs2.Fields("FIG_35V").Value & "")
                nrow4("BusinessIncOthThanSpec_Id") = Val(Id)
                dtbl4.Rows.Add(nrow4)
            End If

            nrow5 = dtbl5.NewRow
            nrow5("NetPLFrmSpecBus") = Val(rs2.Fields("FIG_2605").Value & "")
            nrow5("AdditionUs28to44DA") = Val(rs2.Fields("FIG_39").Value & "")
            nrow5("DeductUs28to44DA") = Val(rs2.Fields("FIG_40").Value & "")
            nrow5("AdjustedPLFrmSpecuBus") = Val(rs2.Fields("FIG_2615").Value & "")
            nrow5("CorpScheduleBP_Id") = Val("904")
            dtbl5.Rows.Add(nrow5)

            nrow6 = dtbl6.NewRow
            ' Without a SEC(11)4 efile row, IncFromBusUndertaking keeps fig_599 and
            ' IncChargbleToTax stays 0.
            nrow6("IncFromBusUndertaking") = Val(rs2.Fields("fig_599").Value & "")
            nrow6("IncChargbleToTax") = 0
            rs.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & "SEC(11)4" & "'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                ' Up to 2016, txt1 is copied as it is, including negative values, and later years
                ' clamp a negative value to 0.
                If Val(Mid(GlYear, 1, 4)) <= 2016 Then
                    nrow6("IncFromBusUndertaking") = Val(rs.Fields("txt1").Value & "")
                Else
                    nrow6("IncFromBusUndertaking") = IIf(Val(rs.Fields("txt1").Value & "") > 0, Val(rs.Fields("txt1").Value & ""), 0)
                End If
                ' The chargeable amount is fig_599 minus the undertaking income, so 1000 and 300
                ' give 700.
                nrow6("IncChargbleToTax") = Val(rs2.Fields("fig_599").Value & "") - Val(nrow6("IncFromBusUndertaking") & "")
                If Val(rs.Fields("txt1").Value & "") <> 0 Then GLPGBP = True
            End If
            rs.Close()
            nrow6("CorpScheduleBP_Id") = Val("904")
            dtbl6.Rows.Add(nrow6)
            ' Any nonzero fig_599, FIG_36 or FIG_A37 in any record marks the return as having
            ' business income.
            If (Val(rs2.Fields("fig_599").Value & "") <> 0) Or (Val(rs2.Fields("FIG_36").Value & "") <> 0) Or (Val(rs2.Fields("FIG_A37").Value & "") <> 0) Then GLPGBP = True
            rs2.MoveNext()
            Id = Id + 1
        Loop
        ' Both recordsets are closed only after the loop, since rs1 is read on every pass.
        rs2.Close() : rs2 = Nothing
        rs1.Close() : rs1 = Nothing
    End Sub

End Class

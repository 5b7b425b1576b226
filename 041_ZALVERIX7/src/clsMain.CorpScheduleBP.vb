' Builds a business-income schedule from the ret_PGBP rows for the current Glcode, plus efile
' lookups, and appends rows to seven tables of the passed DataSet. One header row goes into
' CorpScheduleBP with id 904. Each ret_PGBP row then yields a BusinessIncOthThanSpec row keyed by
' a running counter. IncCredPL, DeemedProfitBusUs and, for early years, DeductionUs10s rows link
' to it through that counter, while SpecBusinessInc and IncChargbleUs11_4 rows link to 904. The
' year at the start of GlYear decides which fields are filled, and nonzero figures set the shared
' GLPGBP flag.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class clsMain


    ''' <summary>
    ''' das must already hold all seven named tables with the columns used here. Rows are only
    ''' appended, never cleared, so calling this twice duplicates them. When ret_PGBP has no row for
    ''' the code, das is left untouched.
    ''' </summary>
    Public Sub CorpScheduleBP_Details(ByRef das As DataSet)

        Dim rsICDI As New ADODB.Recordset, rscat As New ADODB.Recordset
        Dim rsefile As New ADODB.Recordset
        Dim dtCorpScheduleBP As DataTable, drCorpScheduleBP As DataRow
        Dim dtBusinessIncOthThanSpec As DataTable, drBusinessIncOthThanSpec As DataRow
        Dim dtIncCredPL As DataTable, drIncCredPL As DataRow
        Dim dtDeemedProfitBusUs As DataTable, drDeemedProfitBusUs As DataRow
        Dim dtDeductionUs10s As DataTable, drDeductionUs10s As DataRow
        Dim dtSpecBusinessInc As DataTable, drSpecBusinessInc As DataRow
        Dim dtIncChargbleUS11_4 As DataTable, drIncChargbleUS11_4 As DataRow

        ' Client-side cursors give an accurate RecordCount, and the checks on RecordCount further
        ' down rely on that.
        rsICDI.CursorLocation = CursorLocationEnum.adUseClient
        rscat.CursorLocation = CursorLocationEnum.adUseClient
        rsefile.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so they stay inside the SQL literal. Only the
        ' first SP35 row is ever read, because this recordset is never moved.
        rsefile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        rscat.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' Both open recordsets are closed before the early exit.
        If rscat.RecordCount = 0 Then
            rscat.Close()
            rsefile.Close()
            Exit Sub
        End If

        ' incr is the id that links each BusinessIncOthThanSpec row to its child rows. The first
        ' ret_PGBP row gets 17, the next 18, and so on.
        Dim incr As Double = 17

        ' The new DataTable is discarded at once for the DataSet's own table, so rows land in das.
        ' If a table name is absent, the variable is Nothing and the later NewRow call fails.
        dtCorpScheduleBP = New DataTable
        dtCorpScheduleBP = das.Tables("CorpScheduleBP")

        dtBusinessIncOthThanSpec = New DataTable
        dtBusinessIncOthThanSpec = das.Tables("BusinessIncOthThanSpec")

        dtIncCredPL = New DataTable
        dtIncCredPL = das.Tables("IncCredPL")

        dtDeemedProfitBusUs = New DataTable
        dtDeemedProfitBusUs = das.Tables("DeemedProfitBusUs")

        dtDeductionUs10s = New DataTable
        dtDeductionUs10s = das.Tables("DeductionUs10s")

        dtSpecBusinessInc = New DataTable
        dtSpecBusinessInc = das.Tables("SpecBusinessInc")

        dtIncChargbleUS11_4 = New DataTable
        dtIncChargbleUS11_4 = das.Tables("IncChargbleUs11_4")

        ' The header takes fig_599 from the last ret_PGBP row; MoveFirst below rewinds before the
        ' loop.
        rscat.MoveLast()

        If True Then


            drCorpScheduleBP = dtCorpScheduleBP.NewRow
            drCorpScheduleBP("IncChrgUnHdProftGain") = Val(rscat.Fields("fig_599").Value & "")
            ' Val turns "904" into the Double 904 used as the parent id for this schedule.
            drCorpScheduleBP("CorpScheduleBP_Id") = Val("904")
            drCorpScheduleBP("ZALVERIX7_Id") = Val("1")
            dtCorpScheduleBP.Rows.Add(drCorpScheduleBP)

            rscat.MoveFirst()
            Do While Not rscat.EOF

                drBusinessIncOthThanSpec = dtBusinessIncOthThanSpec.NewRow
                drBusinessIncOthThanSpec("ProfBfrTaxPL") = Val(rscat.Fields("FIG_2500").Value & "")
                drBusinessIncOthThanSpec("NetPLFromSpecBus") = Val(rscat.Fields("FIG_2505").Value & "")
                drBusinessIncOthThanSpec("NetProfLossSpecifiedBus") = Val("0")
                ' NetProfLossSpecifiedBus stays 0 unless an SP35 row exists, in which case every
                ' loop row gets the same num3.
                If rsefile.RecordCount > 0 Then
                    drBusinessIncOthThanSpec("NetProfLossSpecifiedBus") = Val(rsefile.Fields("num3").Value & "")
                End If
                drBusinessIncOthThanSpec("PLUs44sChapXIIG") = Val(rscat.Fields("FIG_2558").Value & "")
                drBusinessIncOthThanSpec("BalancePLOthThanSpecBus") = Val(rscat.Fields("FIG_6").Value & "")
                drBusinessIncOthThanSpec("ExpDebToPLOthHeads") = Val(rscat.Fields("FIG_2520").Value & "")
                drBusinessIncOthThanSpec("ExpDebToPLExemptInc") = Val(rscat.Fields("FIG_8").Value & "")
                drBusinessIncOthThanSpec("TotExpDebPL") = Val(rscat.Fields("FIG_9").Value & "")
                drBusinessIncOthThanSpec("AdjustedPLOthThanSpecBus") = Val(rscat.Fields("FIG_10").Value & "")
                ' The first four characters of GlYear are read as a year. For example, "2017-18"
                ' gives 2017, which is below 2018, so DeemIncUs3380HHD80IA is filled.
                If Val(Mid(GlYear, 1, 4)) < 2018 Then
                    drBusinessIncOthThanSpec("DeemIncUs3380HHD80IA") = Val(rscat.Fields("FIG_21").Value & "")
                End If
                drBusinessIncOthThanSpec("OthItemDisallowUs28To44DA") = Val(rscat.Fields("FIG_22").Value & "")
                If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    ' rsICDI is opened and closed within each iteration, because it must be closed
                    ' before the SEC(11)4 query reopens it.
                    Call rsICDI.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PGBP_FI'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                    If rsICDI.RecordCount > 0 Then
                        drBusinessIncOthThanSpec("SalaryExpDisallowPL") = Val(rsICDI.Fields("txt1").Value & "")
                        drBusinessIncOthThanSpec("InterestExpDisallowPL") = Val(rsICDI.Fields("txt2").Value & "")
                    End If
                    rsICDI.Close()
                    ' Others is FIG_23 minus salary minus interest. For example, FIG_23 500, txt1
                    ' 200 and txt2 100 give 200. Without a PGBP_FI row, the two columns were never
                    ' set in this row.
                    drBusinessIncOthThanSpec("OthersExpDisallowPL") = Val(rscat.Fields("FIG_23").Value & "") - Val(drBusinessIncOthThanSpec("SalaryExpDisallowPL") & "") - Val(drBusinessIncOthThanSpec("InterestExpDisallowPL") & "")
                End If
                drBusinessIncOthThanSpec("AnyOthIncNotInclInExpDisallowPL") = Val(rscat.Fields("FIG_23").Value & "")
                drBusinessIncOthThanSpec("TotAfterAddToPLDeprOthSpecInc") = Val(rscat.Fields("FIG_13").Value & "") + Val(rscat.Fields("FIG_24").Value & "")
                drBusinessIncOthThanSpec("TotAfterAddToPLDeprOthSpecInc") = Val(rscat.Fields("FIG_24").Value & "")
                drBusinessIncOthThanSpec("DeductUs32_1_iii") = Val(rscat.Fields("FIG_25").Value & "")
                drBusinessIncOthThanSpec("AnyOthAmtAllDeduct") = Val(rscat.Fields("FIG_30").Value & "")
                drBusinessIncOthThanSpec("TotDeductionAmts") = Val(rscat.Fields("FIG_31").Value & "")
                drBusinessIncOthThanSpec("PLAftAdjDedBusOthThanSpec") = Val(rscat.Fields("FIG_32").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drBusinessIncOthThanSpec("ProfitLossBfrDeductUs10s") = Val(rscat.Fields("FIG_34").Value & "")
                End If
                drBusinessIncOthThanSpec("NetPLAftAdjBusOthThanSpec") = Val(rscat.Fields("FIG_36").Value & "")
                drBusinessIncOthThanSpec("NetPLBusOthThanSpec7A7B7C") = Val(rscat.Fields("FIG_A37").Value & "")
                ' The same incr value is written to the child rows below, which ties them to this
                ' row.
                drBusinessIncOthThanSpec("BusinessIncOthThanSpec_Id") = Val(incr)
                drBusinessIncOthThanSpec("CorpScheduleBP_Id") = Val("904")
                dtBusinessIncOthThanSpec.Rows.Add(drBusinessIncOthThanSpec)


                drIncCredPL = dtIncCredPL.NewRow
                drIncCredPL("FirmShareInc") = Val(rscat.Fields("fig_2556").Value & "")
                drIncCredPL("AOPBOISharInc") = Val(rscat.Fields("fig_2557").Value & "")
                drIncCredPL("OthExempInc") = Val(rscat.Fields("fig_5C").Value & "")
                drIncCredPL("TotExempInc") = Val(rscat.Fields("fig_5D").Value & "")
                drIncCredPL("BusinessIncOthThanSpec_Id") = Val(incr)
                dtIncCredPL.Rows.Add(drIncCredPL)


                drDeemedProfitBusUs = dtDeemedProfitBusUs.NewRow

                ' Section44AD is filled only for years before 2019; Section44AE and the total are
                ' filled for every year.
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    drDeemedProfitBusUs("Section44AD") = Val(rscat.Fields("FIG_2535").Value & "")
                End If
                drDeemedProfitBusUs("Section44AE") = Val(rscat.Fields("FIG_2536").Value & "")
                drDeemedProfitBusUs("TotDeemedProfitBusUs") = Val(rscat.Fields("FIG_2590").Value & "")
                drDeemedProfitBusUs("BusinessIncOthThanSpec_Id") = Val(incr)
                dtDeemedProfitBusUs.Rows.Add(drDeemedProfitBusUs)

                ' For years from 2014 on, no DeductionUs10s row is added at all.
                If Val(Mid(GlYear, 1, 4)) < 2014 Then
                    drDeductionUs10s = dtDeductionUs10s.NewRow
                    drDeductionUs10s("Section10A") = Val(rscat.Fields("FIG_35I").Value & "")
                    drDeductionUs10s("Section10AA") = Val(rscat.Fields("FIG_35II").Value & "")
                    drDeductionUs10s("TotDeductionUs10s") = Val(rscat.Fields("FIG_35V").Value & "")
                    drDeductionUs10s("BusinessIncOthThanSpec_Id") = Val(incr)
                    dtDeductionUs10s.Rows.Add(drDeductionUs10s)
                End If

                drSpecBusinessInc = dtSpecBusinessInc.NewRow
                drSpecBusinessInc("NetPLFrmSpecBus") = Val(rscat.Fields("FIG_2605").Value & "")
                drSpecBusinessInc("AdditionUs28to44DA") = Val(rscat.Fields("FIG_39").Value & "")
                drSpecBusinessInc("DeductUs28to44DA") = Val(rscat.Fields("FIG_40").Value & "")
                drSpecBusinessInc("AdjustedPLFrmSpecuBus") = Val(rscat.Fields("FIG_2615").Value & "")
                drSpecBusinessInc("CorpScheduleBP_Id") = Val("904")
                dtSpecBusinessInc.Rows.Add(drSpecBusinessInc)


                ' These defaults stand when no SEC(11)4 row exists: the whole fig_599 counts as
                ' income from the undertaking and nothing is chargeable.
                drIncChargbleUS11_4 = dtIncChargbleUS11_4.NewRow
                drIncChargbleUS11_4("IncFromBusUndertaking") = Val(rscat.Fields("fig_599").Value & "")
                drIncChargbleUS11_4("IncChargbleToTax") = 0

                Call rsICDI.Open("select txt1 from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SEC(11)4'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
                If rsICDI.RecordCount > 0 Then
                    ' Up to 2016, txt1 is used as stored; later, a negative txt1 becomes 0. For
                    ' example, with fig_599 1000 and txt1 -200, year 2016 gives an undertaking
                    ' income of -200 and 1200 chargeable, while 2017 gives 0 and 1000.
                    If Val(Mid(GlYear, 1, 4)) <= 2016 Then
                        drIncChargbleUS11_4("IncFromBusUndertaking") = Val(rsICDI.Fields("txt1").Value & "")
                    Else
                        drIncChargbleUS11_4("IncFromBusUndertaking") = IIf((Val(rsICDI.Fields("txt1").Value & "") > 0), Val(rsICDI.Fields("txt1").Value & ""), 0)
                    End If
                    drIncChargbleUS11_4("IncChargbleToTax") = Val(rscat.Fields("fig_599").Value & "") - Val(drIncChargbleUS11_4("IncFromBusUndertaking") & "")
                    ' The flag follows the raw txt1, so it is set even when a negative value was
                    ' clamped to 0.
                    If Val(rsICDI.Fields("txt1").Value & "") <> 0 Then
                        GLPGBP = True
                    End If
                End If
                rsICDI.Close()

                drIncChargbleUS11_4("CorpScheduleBP_Id") = Val("904")
                dtIncChargbleUS11_4.Rows.Add(drIncChargbleUS11_4)

                ' GLPGBP is only ever set to True here, never reset, so one qualifying row is
                ' enough to keep it True.
                If Val(rscat.Fields("fig_599").Value & "") <> 0 Or Val(rscat.Fields("FIG_36").Value & "") <> 0 Or Val(rscat.Fields("FIG_A37").Value & "") <> 0 Then
                    GLPGBP = True
                End If

                rscat.MoveNext()
                ' The counter advances after MoveNext, so the next row's id is one higher.
                incr = incr + 1

            Loop
            ' The recordsets are closed here only on the normal path; the early exit above closes
            ' its own.
            rscat.Close()
            rscat = Nothing

            rsefile.Close()
            rsefile = Nothing

        End If

    End Sub
End Class

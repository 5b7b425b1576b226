' Copies the stored figures for the current Glcode from ret_PGBP, plus a few efile rows, into
' named tables of a caller-supplied DataSet. The routine reads the shared connection con and the
' class values Glcode and GlYear, so those must be set before the call. It adds one summary row
' and then walks every ret_PGBP row in order, adding rows to most of the target tables for each
' one. Those rows are linked to the summary by a fixed parent id and to each other by a running
' counter. The four-digit year taken from GlYear decides which columns are written and which child
' tables receive rows at all.
Option Strict Off
Option Explicit On

Imports ADODB

Partial Public Class clsMain

    ''' <summary>
    ''' Fills the ZALVERIX-5 business and profession tables in das from the ret_PGBP rows stored for
    ''' Glcode. Rows are only appended, so calling it twice on the same DataSet adds the rows twice.
    ''' Year checks use the first four characters of GlYear; if those are not numeric, Val gives 0
    ''' and every "earlier than" branch applies.
    ''' </summary>
    Public Sub CorpScheduleBP_Details(ByRef das As DataSet)
        ' Quotes in Glcode are doubled before it goes into the SQL literal, so a code such as AB'C
        ' is sent as 'AB''C' and the query still parses. This recordset stays open through the
        ' whole loop, because num3 of its first record is read again for each ret_PGBP row.
        Dim rsRS35 As New ADODB.Recordset
        ' A client-side cursor makes RecordCount return the real row count, and the checks against
        ' zero further down depend on that.
        rsRS35.CursorLocation = CursorLocationEnum.adUseClient
        rsRS35.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SP35'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Dim rsRet_PGBP As New ADODB.Recordset
        rsRet_PGBP.CursorLocation = CursorLocationEnum.adUseClient
        rsRet_PGBP.Open("select * from ret_PGBP where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' When the code has no ret_PGBP rows, both open recordsets are closed and das is left
        ' unchanged, including the summary table.
        If rsRet_PGBP.RecordCount = 0 Then
            rsRet_PGBP.Close()
            rsRS35.Close()
            Exit Sub
        End If
        ' This one recordset is reused for every efile lookup inside the loop. Each Open is paired
        ' with a Close before the next query, because ADODB raises an error when Open is called on
        ' a recordset that is already open.
        Dim rsEfile As New ADODB.Recordset
        rsEfile.CursorLocation = CursorLocationEnum.adUseClient
        ' Running id written to BusinessIncOthThanSpec_Id on the main row and on its child rows so
        ' they share one value. The first ret_PGBP row gets 17, the second gets 18, and so on.
        Dim ii As Double = 17
        Dim dt1, dt2, dt3, dt4, dt5, dt6, dt7, dt8, dt9, dt10, dt11 As DataTable
        Dim dr1, dr2, dr3, dr4, dr5, dr6, dr7, dr8, dr9, dr10, dr11 As DataRow
        ' The new DataTable is replaced at once by the DataSet's table. If a name is missing from
        ' das, Tables returns Nothing and the first NewRow call on it fails.
        dt1 = New DataTable
        dt1 = das.Tables("CorpScheduleBP")
        dt2 = New DataTable
        dt2 = das.Tables("BusinessIncOthThanSpec")
        dt3 = New DataTable
        dt3 = das.Tables("IncCredPL")

        dt4 = New DataTable
        dt4 = das.Tables("DepreciationAllowITAct32")

        dt5 = New DataTable
        dt5 = das.Tables("DeductUs35AC")

        dt6 = New DataTable
        dt6 = das.Tables("DeemedProfitBusUs")

        dt7 = New DataTable
        dt7 = das.Tables("DeductionUs10s")

        dt8 = New DataTable
        dt8 = das.Tables("SpecBusinessInc")

        dt9 = New DataTable
        dt9 = das.Tables("IncRecCredPLOthHeadDtls")

        dt10 = New DataTable
        dt10 = das.Tables("ExpDebToPLOthHeadDtls")

        dt11 = New DataTable
        dt11 = das.Tables("OtherExmptIncDtls")

        ' The summary row takes fig_599 from the last ret_PGBP row, so when there are several rows
        ' only the last one's value is kept. MoveFirst below rewinds the recordset for the loop.
        rsRet_PGBP.MoveLast()
        If True Then
            dr1 = dt1.NewRow
            ' Concatenating with "" turns a DBNull field into text, and Val then reads the leading
            ' number: a null gives 0, "1250.5" gives 1250.5 and "12abc" gives 12.
            dr1.Item("IncChrgUnHdProftGain") = Val("" & rsRet_PGBP.Fields("fig_599").Value & "")
            ' The same literal parent id is written on every BusinessIncOthThanSpec row and every
            ' SpecBusinessInc row, so it has to change in all three places together.
            dr1.Item("CorpScheduleBP_Id") = Val("904")
            dr1.Item("ZALVERIX5_Id") = Val("1")
            dt1.Rows.Add(dr1)
        End If
        rsRet_PGBP.MoveFirst()

        ' Each ret_PGBP row adds one row to dt2, dt3, dt4, dt6 and dt8. Rows in dt5, dt7, dt9,
        ' dt10 and dt11 depend on the year.
        While Not rsRet_PGBP.EOF
            dr2 = dt2.NewRow
            dr2.Item("ProfBfrTaxPL") = Val("" & rsRet_PGBP.Fields("FIG_2500").Value & "")

            dr2.Item("NetPLFromSpecBus") = Val("" & rsRet_PGBP.Fields("FIG_2505").Value & "")

            ' From 2012 the column defaults to 0 and is then overwritten with num3 from the first
            ' SP35 record, if there is one. That same value is repeated on every row.
            If Val(Mid(GlYear, 1, 4)) >= 2012 Then
                dr2.Item("NetProfLossSpecifiedBus") = Val("0")
                If rsRS35.RecordCount > 0 Then
                    dr2.Item("NetProfLossSpecifiedBus") = Val("" & rsRS35.Fields("num3").Value & "")
                End If
            End If
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr2.Item("IncRecCredPLOthHeads") = Val("" & rsRet_PGBP.Fields("FIG_2515").Value & "")
                dr2.Item("ExpDebToPLOthHeads") = Val("" & rsRet_PGBP.Fields("FIG_2520").Value & "")
                dr2.Item("ProfitLossBfrDeductUs10s") = Val("" & rsRet_PGBP.Fields("FIG_34").Value & "")
            End If

            ' FIG_2558 goes to PLUs44sChapXIIG before 2018 and to PLUs44sChapXIIGOther in 2018
            ' only. From 2019 it is not written at all, while the Us115B column is set to 0 from
            ' 2018 on.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                dr2.Item("PLUs44sChapXIIG") = Val("" & rsRet_PGBP.Fields("FIG_2558").Value & "")
            Else
                dr2.Item("PLUs44sChapXIIGUs115B") = 0
                If Val(Mid(GlYear, 1, 4)) < 2019 Then
                    dr2.Item("PLUs44sChapXIIGOther") = Val("" & rsRet_PGBP.Fields("FIG_2558").Value & "")
                End If
            End If
            dr2.Item("BalancePLOthThanSpecBus") = Val("" & rsRet_PGBP.Fields("FIG_6").Value & "")

            dr2.Item("ExpDebToPLExemptInc") = Val("" & rsRet_PGBP.Fields("FIG_8").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dr2.Item("ExpDebToPLExemptIncDisAllwUs14A") = Val("" & rsRet_PGBP.Fields("FIG_8b").Value & "")
            End If
            dr2.Item("TotExpDebPL") = Val("" & rsRet_PGBP.Fields("FIG_9").Value & "")
            dr2.Item("AdjustedPLOthThanSpecBus") = Val("" & rsRet_PGBP.Fields("FIG_10").Value & "")
            dr2.Item("DepreciationDebPLCosAct") = Val("" & rsRet_PGBP.Fields("FIG_2565").Value & "")
            dr2.Item("AdjustPLAfterDeprOthSpecInc") = Val("" & rsRet_PGBP.Fields("FIG_13").Value & "")
            dr2.Item("AmtDebPLDisallowUs36") = Val("" & rsRet_PGBP.Fields("FIG_14").Value & "")
            dr2.Item("AmtDebPLDisallowUs37") = Val("" & rsRet_PGBP.Fields("FIG_15").Value & "")
            dr2.Item("AmtDebPLDisallowUs40") = Val("" & rsRet_PGBP.Fields("FIG_16").Value & "")
            dr2.Item("AmtDebPLDisallowUs40A") = Val("" & rsRet_PGBP.Fields("FIG_17").Value & "")
            dr2.Item("AmtDebPLDisallowUs43B") = Val("" & rsRet_PGBP.Fields("FIG_18").Value & "")
            dr2.Item("InterestDisAllowUs23SMEAct") = Val("" & rsRet_PGBP.Fields("FIG_19").Value & "")
            dr2.Item("DeemIncUs41") = Val("" & rsRet_PGBP.Fields("FIG_20").Value & "")
            dr2.Item("DeemIncUs3380HHD80IA") = Val("" & rsRet_PGBP.Fields("FIG_21").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr2.Item("DeemIncUs43CA") = Val("" & rsRet_PGBP.Fields("FIG_2555").Value & "")
            End If
            ' FIG_22 fills the 28To44DA column up to 2018 and the 28To44DB column from 2019. The
            ' 2019 total further down adds only the DB column.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                dr2.Item("OthItemDisallowUs28To44DA") = Val("" & rsRet_PGBP.Fields("FIG_22").Value & "")
            Else
                dr2.Item("OthItemDisallowUs28To44DB") = Val("" & rsRet_PGBP.Fields("FIG_22").Value & "")
            End If
            ' From 2018, FIG_23 is split as Others = FIG_23 - txt1 - txt2. For example, FIG_23
            ' 1000, txt1 300 and txt2 200 give 500. With no PGBP_FI record, the two columns are
            ' not assigned here and an empty value reads as 0.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                ' This query depends only on Glcode, so it returns the same record on every pass
                ' of the loop.
                rsEfile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'PGBP_FI'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rsEfile.RecordCount > 0 Then
                    dr2.Item("SalaryExpDisallowPL") = Val("" & rsEfile.Fields("txt1").Value & "")
                    dr2.Item("InterestExpDisallowPL") = Val("" & rsEfile.Fields("txt2").Value & "")
                End If
                rsEfile.Close()

                dr2.Item("OthersExpDisallowPL") = Val("" & rsRet_PGBP.Fields("FIG_23").Value & "") - Val(dr2.Item("SalaryExpDisallowPL") & "") - Val(dr2.Item("InterestExpDisallowPL") & "")

            End If
            ' The whole of FIG_23 is stored here in every year, alongside the 2018 split above.
            ' The 2019 total reads this column.
            dr2.Item("AnyOthIncNotInclInExpDisallowPL") = Val("" & rsRet_PGBP.Fields("FIG_23").Value & "")
            ' A positive FIG_icds goes to the increase column here, and a negative one is handled
            ' after TotDeductionAmts. A zero fills neither column.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And Val("" & rsRet_PGBP.Fields("FIG_icds").Value & "") > 0 Then
                dr2.Item("IncProfDecLossAccICDSAdj") = Val("" & rsRet_PGBP.Fields("FIG_icds").Value & "")
            End If
            dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val("" & rsRet_PGBP.Fields("FIG_24").Value & "")
            ' From 2019 the FIG_24 total is discarded and rebuilt as the sum of twelve columns
            ' already set on this row, so this block must follow their assignments. A column left
            ' unset, such as the ICDS increase when FIG_icds is not positive, adds 0.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("AmtDebPLDisallowUs36") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("AmtDebPLDisallowUs37") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("AmtDebPLDisallowUs40") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("AmtDebPLDisallowUs40A") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("AmtDebPLDisallowUs43B") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("InterestDisAllowUs23SMEAct") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("DeemIncUs41") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("DeemIncUs3380HHD80IA") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("DeemIncUs43CA") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("OthItemDisallowUs28To44DB") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("AnyOthIncNotInclInExpDisallowPL") & "")
                dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") + Val(dr2.Item("IncProfDecLossAccICDSAdj") & "")
            End If

            dr2.Item("DeductUs32_1_iii") = Val("" & rsRet_PGBP.Fields("FIG_25").Value & "")
            ' From 2016 this deduction is always 0, whatever ret_PGBP holds.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                dr2.Item("DeductUs32AD") = 0
            End If

            dr2.Item("DebPLUs35ExcessAmt") = Val("" & rsRet_PGBP.Fields("FIG_26").Value & "")

            dr2.Item("AmtDisallUs40NowAllow") = Val("" & rsRet_PGBP.Fields("FIG_27").Value & "")

            dr2.Item("AmtDisallUs43BNowAllow") = Val("" & rsRet_PGBP.Fields("FIG_28").Value & "")

            dr2.Item("AnyOthAmtAllDeduct") = Val("" & rsRet_PGBP.Fields("FIG_30").Value & "")
            dr2.Item("TotDeductionAmts") = Val("" & rsRet_PGBP.Fields("FIG_31").Value & "")

            ' A negative FIG_icds is stored as a positive decrease and added to TotDeductionAmts,
            ' so this must run after FIG_31 is copied. For example, FIG_icds -400 with FIG_31 5000
            ' gives a decrease of 400 and a total of 5400. Only in 2018 is
            ' TotAfterAddToPLDeprOthSpecInc also raised by 400; from 2019 that total has already
            ' been rebuilt.
            If Val(Mid(GlYear, 1, 4)) >= 2018 And Val("" & rsRet_PGBP.Fields("FIG_icds").Value & "") < 0 Then

                dr2.Item("DecProfIncLossAccICDSAdj") = Val("" & rsRet_PGBP.Fields("FIG_icds").Value & "") * -1

                If Val(Mid(GlYear, 1, 4)) = 2018 Then

                    dr2.Item("TotAfterAddToPLDeprOthSpecInc") = Val(dr2.Item("TotAfterAddToPLDeprOthSpecInc") & "") - Val("" & rsRet_PGBP.Fields("FIG_icds").Value & "")
                End If

                dr2.Item("TotDeductionAmts") = Val(dr2.Item("TotDeductionAmts") & "") + Val("" & rsRet_PGBP.Fields("FIG_icds").Value & "") * -1

            End If

            dr2.Item("PLAftAdjDedBusOthThanSpec") = Val("" & rsRet_PGBP.Fields("FIG_32").Value & "")

            dr2.Item("NetPLAftAdjBusOthThanSpec") = Val("" & rsRet_PGBP.Fields("FIG_36").Value & "")

            dr2.Item("NetPLBusOthThanSpec7A7B7C") = Val("" & rsRet_PGBP.Fields("FIG_A37").Value & "")
            ' From 2019 the rule-based columns are fixed at 0, and FIG_A37 is copied a second time
            ' into IncomeOtherThanRule.
            If Val(Mid(GlYear, 1, 4)) >= 2019 Then
                dr2.Item("ChrgblIncUndrRule7") = 0
                dr2.Item("DeemedChrgblIncUndrRule7A") = 0
                dr2.Item("DeemedChrgblIncUndrRule7B1") = 0

                dr2.Item("DeemedChrgblIncUndrRule7B1A") = 0
                dr2.Item("DeemedChrgblIncUndrRule8") = 0
                dr2.Item("IncomeOtherThanRule") = Val("" & rsRet_PGBP.Fields("FIG_A37").Value & "")

                dr2.Item("BalIncDeemedFrmAgri") = 0
            End If
            dr2.Item("BusinessIncOthThanSpec_Id") = Val(ii)
            dr2.Item("CorpScheduleBP_Id") = Val("904")
            dt2.Rows.Add(dr2)

            ' From 2014 the first BP_2014_1 record supplies the other-head details that replace
            ' the FIG_2515 and FIG_2520 columns used before 2014. dr10 becomes the
            ' IncRecCredPLOthHeadDtls row, filled from num2 to num4, and dr9 becomes the
            ' ExpDebToPLOthHeadDtls row, filled from num6 to num8.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr9 = dt10.NewRow
                dr10 = dt9.NewRow
                rsEfile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_1'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' Only the first BP_2014_1 record is read. If there is none, all six amounts are
                ' set to 0, so both detail rows are still added.
                If rsEfile.RecordCount > 0 Then

                    dr10.Item("HouseProperty") = Val("" & rsEfile.Fields("num2").Value & "")

                    dr10.Item("CapitalGains") = Val("" & rsEfile.Fields("num3").Value & "")

                    dr10.Item("OtherSources") = Val("" & rsEfile.Fields("num4").Value & "")

                    dr9.Item("HouseProperty") = Val("" & rsEfile.Fields("num6").Value & "")

                    dr9.Item("CapitalGains") = Val("" & rsEfile.Fields("num7").Value & "")

                    dr9.Item("OtherSources") = Val("" & rsEfile.Fields("num8").Value & "")

                Else
                    dr10.Item("HouseProperty") = 0
                    dr10.Item("CapitalGains") = 0
                    dr10.Item("OtherSources") = 0

                    dr9.Item("HouseProperty") = 0

                    dr9.Item("CapitalGains") = 0

                    dr9.Item("OtherSources") = 0

                End If

                rsEfile.Close()

                dr10.Item("BusinessIncOthThanSpec_Id") = Val(ii)
                dr9.Item("BusinessIncOthThanSpec_Id") = Val(ii)

                dt9.Rows.Add(dr10)
                dt10.Rows.Add(dr9)

            End If

            ' The exempt-income row is added for every ret_PGBP row, with the same running id as
            ' the main row.
            dr3 = dt3.NewRow

            dr3.Item("FirmShareInc") = Val("" & rsRet_PGBP.Fields("fig_2556").Value & "")

            dr3.Item("AOPBOISharInc") = Val("" & rsRet_PGBP.Fields("fig_2557").Value & "")

            dr3.Item("OthExempInc") = Val("" & rsRet_PGBP.Fields("fig_5C").Value & "")

            dr3.Item("TotExempInc") = Val("" & rsRet_PGBP.Fields("fig_5D").Value & "")

            dr3.Item("BusinessIncOthThanSpec_Id") = Val(ii)

            ' From 2014 the link id is the constant 1, and every OtherExmptIncDtls row below
            ' carries that same 1.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                dr3.Item("IncCredPL_ID") = 1
            End If
            dt3.Rows.Add(dr3)

            ' Every BP_2014_2 record becomes an OtherExmptIncDtls row. Because this runs inside
            ' the ret_PGBP loop, the full set is added again for each ret_PGBP row: 2 ret_PGBP
            ' rows and 3 efile records give 6 rows.
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                rsEfile.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'BP_2014_2'", con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rsEfile.RecordCount > 0 Then
                    rsEfile.MoveFirst()
                    While Not rsEfile.EOF
                        dr11 = dt11.NewRow
                        dr11.Item("IncCredPL_ID") = 1
                        ' A null name becomes an empty string rather than DBNull.
                        dr11.Item("OperatingRevenueName") = "" & rsEfile.Fields("txt1").Value & ""
                        dr11.Item("OperatingRevenueAmt") = Val("" & rsEfile.Fields("num1").Value & "")
                        dt11.Rows.Add(dr11)
                        rsEfile.MoveNext()
                    End While

                End If

                rsEfile.Close()
            End If
            ' One depreciation row is added per ret_PGBP row in every year, linked by the running
            ' id.
            dr4 = dt4.NewRow

            dr4.Item("DepreciationAllowUs32_1_ii") = Val("" & rsRet_PGBP.Fields("FIG_2570").Value & "")

            dr4.Item("DepreciationAllowUs32_1_i") = Val("" & rsRet_PGBP.Fields("FIG_12II").Value & "")

            dr4.Item("TotDeprAllowITAct") = Val("" & rsRet_PGBP.Fields("FIG_12III").Value & "")

            dr4.Item("BusinessIncOthThanSpec_Id") = Val(ii)

            dt4.Rows.Add(dr4)
            ' The DeductUs35AC row is added only for years before 2018. From 2018 that table gets
            ' no rows at all.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                dr5 = dt5.NewRow

                dr5.Item("DebPL35ACAmt") = Val("" & rsRet_PGBP.Fields("FIG_29A").Value & "")

                dr5.Item("AmtAllowUs35ACt") = Val("" & rsRet_PGBP.Fields("FIG_29B").Value & "")

                dr5.Item("ExcessAmtDeduct35AC") = Val("" & rsRet_PGBP.Fields("FIG_29C").Value & "")

                dr5.Item("BusinessIncOthThanSpec_Id") = Val(ii)

                dt5.Rows.Add(dr5)
            End If
            dr6 = dt6.NewRow

            dr6.Item("Section44AD") = Val("" & rsRet_PGBP.Fields("FIG_2535").Value & "")
            ' FIG_2537 goes to Section44ADA from 2017 and to Section44AF before 2014. For 2014 to
            ' 2016 it is not written anywhere.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                dr6.Item("Section44ADA") = Val("" & rsRet_PGBP.Fields("FIG_2537").Value & "")
            End If
            dr6.Item("Section44AE") = Val("" & rsRet_PGBP.Fields("FIG_2536").Value & "")
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr6.Item("Section44AF") = Val("" & rsRet_PGBP.Fields("FIG_2537").Value & "")
                dr6.Item("ChapterXIIG") = Val("" & rsRet_PGBP.Fields("FIG_33X").Value & "")
            End If
            dr6.Item("Section44B") = Val("" & rsRet_PGBP.Fields("FIG_33IV").Value & "")

            dr6.Item("Section44BB") = Val("" & rsRet_PGBP.Fields("FIG_2538").Value & "")

            dr6.Item("Section44BBA") = Val("" & rsRet_PGBP.Fields("FIG_2539").Value & "")

            dr6.Item("Section44BBB") = Val("" & rsRet_PGBP.Fields("FIG_2540").Value & "")

            dr6.Item("Section44D") = Val("" & rsRet_PGBP.Fields("FIG_33VIII").Value & "")

            dr6.Item("Section44DA") = Val("" & rsRet_PGBP.Fields("FIG_33IX").Value & "")
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                dr6.Item("Section44DB") = "0"
            End If
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                dr6.Item("FirstSchTAct") = Val("" & rsRet_PGBP.Fields("FIG_33XI").Value & "")
            End If

            dr6.Item("TotDeemedProfitBusUs") = Val("" & rsRet_PGBP.Fields("FIG_2590").Value & "")

            dr6.Item("BusinessIncOthThanSpec_Id") = Val(ii)

            dt6.Rows.Add(dr6)
            ' The DeductionUs10s row exists only before 2014, and Section10B and Section10BA are
            ' filled only before 2013.
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                dr7 = dt7.NewRow

                dr7.Item("Section10A") = Val("" & rsRet_PGBP.Fields("FIG_35I").Value & "")

                dr7.Item("Section10AA") = Val("" & rsRet_PGBP.Fields("FIG_35II").Value & "")
                If Val(Mid(GlYear, 1, 4)) < 2013 Then
                    dr7.Item("Section10B") = Val("" & rsRet_PGBP.Fields("FIG_35III").Value & "")

                    dr7.Item("Section10BA") = Val("" & rsRet_PGBP.Fields("FIG_35IV").Value & "")
                End If

                dr7.Item("TotDeductionUs10s") = Val("" & rsRet_PGBP.Fields("FIG_35V").Value & "")

                dr7.Item("BusinessIncOthThanSpec_Id") = Val(ii)

                dt7.Rows.Add(dr7)

            End If
            ' SpecBusinessInc rows link straight to the fixed parent id, not to the running id, so
            ' nothing ties them to their matching main row.
            dr8 = dt8.NewRow

            dr8.Item("NetPLFrmSpecBus") = Val("" & rsRet_PGBP.Fields("FIG_2605").Value & "")
            ' The additions and deductions in FIG_39 and FIG_40 are copied only up to 2018.
            If Val(Mid(GlYear, 1, 4)) < 2019 Then
                dr8.Item("AdditionUs28to44DA") = Val("" & rsRet_PGBP.Fields("FIG_39").Value & "")
                dr8.Item("DeductUs28to44DA") = Val("" & rsRet_PGBP.Fields("FIG_40").Value & "")
            End If
            dr8.Item("AdjustedPLFrmSpecuBus") = Val("" & rsRet_PGBP.Fields("FIG_2615").Value & "")

            dr8.Item("CorpScheduleBP_Id") = Val("904")

            dt8.Rows.Add(dr8)

            ' The recordset advances and the counter increments together, so the next row's child
            ' rows receive the next id.
            rsRet_PGBP.MoveNext()
            ii = ii + 1
        End While

        rsRet_PGBP.Close()
        rsRet_PGBP = Nothing
        rsRS35.Close()
        rsRS35 = Nothing
    End Sub

End Class

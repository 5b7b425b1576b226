' Fills three return schedules held in a caller-supplied DataSet from per-code database records:
' special-rate income, the MAT computation and the MAT credit. Each public method runs its own
' query on the shared connection con, filtered on the shared glcode value. It reads only the first
' matching record and appends rows to tables it finds by name in the DataSet. Nothing is cleared
' first, so calling a method twice adds the same rows again. The methods share no state with each
' other and can run in any order, but GlYear must already hold the year text, because it selects
' the columns or fallback rows written.
Option Strict Off
Option Explicit On

Partial Public Class clsMain

    ''' <summary>
    ''' Writes one summary row to ScheduleSI and up to four detail rows to SplCodeRateTax from the
    ''' four numbered rate slots of the ret_misc record. If no taxed amount is found, it writes a
    ''' zero summary row and seven fixed detail rows instead, for years from 2016 on.
    ''' </summary>
    Public Sub ScheduleSI_Details(ByRef das As DataSet)
        '*************************************************************************************
        'PURPOSE: This Function Updates the SI Schedules
        'Parameters: Dataset
        'Returns: Nothing
        '*************************************************************************************
        Dim rs As ADODB.Recordset
        Dim drnew As DataRow
        Dim bsnew As DataRow
        Dim dt As New DataTable
        Dim dt1 As DataTable
        Dim blnRowsAdded As Boolean = False
        ' Both tables must already exist in the DataSet with these column names; das.Tables
        ' returns Nothing for an unknown name, and NewRow would then fail.
        dt = das.Tables("ScheduleSI")
        dt1 = New DataTable
        dt1 = das.Tables("SplCodeRateTax")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in the code are doubled so the value stays inside the SQL string literal.
        rs.Open("select * from ret_misc where code = '" & Replace(Trim(glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, _
                    ADODB.LockTypeEnum.adLockOptimistic)
        ' A client-side cursor is set above so that RecordCount gives the real count here; only
        ' the first record is used even if several match.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' Each field is joined with "" so a null becomes an empty string, which Val turns into
            ' 0. Example: amttax_1..4 of 100, null, 50, 0 sum to 150, so rows are written. Taxes
            ' of 100 and -100 sum to 0 and fall through to the fallback below.
            If (Val((rs.Fields("amttax_1").Value) & "") + Val((rs.Fields("amttax_2").Value) & "") + _
                Val((rs.Fields("amttax_3").Value) & "") + Val((rs.Fields("amttax_4").Value) & "")) <> 0 Then
                ' Marks that real data was written, so the zero-filled fallback is skipped.
                blnRowsAdded = True
                drnew = dt.NewRow()
                drnew("TotSplRateIncTax") = Val((rs.Fields("amttax_1").Value) & "") + Val((rs.Fields("amttax_2").Value) & "") + Val((rs.Fields("amttax_3").Value) & "") + Val((rs.Fields("amttax_4").Value) & "")
                drnew("TotSplRateInc") = Val((rs.Fields("amtin_1").Value) & "") + Val((rs.Fields("amtin_2").Value) & "") + Val((rs.Fields("amtin_3").Value) & "") + Val((rs.Fields("amtin_4").Value) & "")
                ' The summary row and every detail row get the same ScheduleSI_Id value.
                drnew("ScheduleSI_Id") = Val("49")
                drnew("ZALVERIX7_Id") = Val("1")
                dt.Rows.Add(drnew)

                ' Each slot's detail row depends on its own income amount, not its tax. A slot
                ' with income but zero tax still gets a row, and a slot with tax but zero income
                ' gets none.
                If Val((rs.Fields("amtin_1").Value) & "") <> 0 Then
                    bsnew = dt1.NewRow()
                    ' ChkSecCode receives the slot's section text and numeric rate; whatever it
                    ' returns is stored as the section code.
                    bsnew("SecCode") = ChkSecCode(rs.Fields("sec_1").Value & "", Val((rs.Fields("rate_1").Value) & ""))
                    bsnew("SplRatePercent") = Val((rs.Fields("rate_1").Value) & "")
                    bsnew("SplRateInc") = Val((rs.Fields("amtin_1").Value) & "")
                    bsnew("SplRateIncTax") = Val((rs.Fields("amttax_1").Value) & "")
                    bsnew("ScheduleSI_Id") = Val("49")
                    dt1.Rows.Add(bsnew)
                End If
                If Val((rs.Fields("amtin_2").Value) & "") <> 0 Then
                    bsnew = dt1.NewRow()
                    bsnew("SecCode") = ChkSecCode(rs.Fields("sec_2").Value & "", Val((rs.Fields("rate_2").Value) & ""))
                    bsnew("SplRatePercent") = Val((rs.Fields("rate_2").Value) & "")
                    bsnew("SplRateInc") = Val((rs.Fields("amtin_2").Value) & "")
                    bsnew("SplRateIncTax") = Val((rs.Fields("amttax_2").Value) & "")
                    bsnew("ScheduleSI_Id") = Val("49")
                    dt1.Rows.Add(bsnew)
                End If
                If Val((rs.Fields("amtin_3").Value) & "") <> 0 Then
                    bsnew = dt1.NewRow()
                    bsnew("SecCode") = ChkSecCode(rs.Fields("sec_3").Value & "", Val((rs.Fields("rate_3").Value) & ""))
                    bsnew("SplRatePercent") = Val((rs.Fields("rate_3").Value) & "")
                    bsnew("SplRateInc") = Val((rs.Fields("amtin_3").Value) & "")
                    bsnew("SplRateIncTax") = Val((rs.Fields("amttax_3").Value) & "")
                    bsnew("ScheduleSI_Id") = Val("49")
                    dt1.Rows.Add(bsnew)
                End If
                If Val((rs.Fields("amtin_4").Value) & "") <> 0 Then
                    bsnew = dt1.NewRow()
                    bsnew("SecCode") = ChkSecCode(rs.Fields("sec_4").Value & "", Val((rs.Fields("rate_4").Value) & ""))
                    bsnew("SplRatePercent") = Val((rs.Fields("rate_4").Value) & "")
                    bsnew("SplRateInc") = Val((rs.Fields("amtin_4").Value) & "")
                    bsnew("SplRateIncTax") = Val((rs.Fields("amttax_4").Value) & "")
                    bsnew("ScheduleSI_Id") = Val("49")
                    dt1.Rows.Add(bsnew)
                End If
            End If
        End If

        ' Reached when no record matched or the four taxes summed to zero. For years before 2016
        ' nothing at all is added.
        If Not blnRowsAdded Then

            ' Only the first four characters of GlYear are read, so "2016-17" gives 2016 and takes
            ' this branch. A value with no leading digits gives 0.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                drnew = dt.NewRow()
                drnew("TotSplRateIncTax") = 0
                drnew("TotSplRateInc") = 0
                drnew("ScheduleSI_Id") = Val("49")
                drnew("ZALVERIX7_Id") = Val("1")
                dt.Rows.Add(drnew)

                ' Seven template rows with fixed section codes and rates follow, all with zero
                ' amounts, so the schedule still lists these codes.
                bsnew = dt1.NewRow()
                bsnew("SecCode") = "1A"
                bsnew("SplRatePercent") = 15
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)

                bsnew = dt1.NewRow()
                bsnew("SecCode") = "22"
                bsnew("SplRatePercent") = 10
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)

                bsnew = dt1.NewRow()
                bsnew("SecCode") = "21"
                bsnew("SplRatePercent") = 20
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)

                bsnew = dt1.NewRow()
                bsnew("SecCode") = "5BB"
                bsnew("SplRatePercent") = 30
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)

                bsnew = dt1.NewRow()
                bsnew("SecCode") = "5BBE"
                bsnew("SplRatePercent") = 30
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)
                bsnew = dt1.NewRow()
                bsnew("SecCode") = "DTAA"
                bsnew("SplRatePercent") = 1
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)
                bsnew = dt1.NewRow()
                bsnew("SecCode") = "1"
                bsnew("SplRatePercent") = 10
                bsnew("SplRateInc") = 0
                bsnew("SplRateIncTax") = 0
                bsnew("ScheduleSI_Id") = Val("49")
                dt1.Rows.Add(bsnew)

            End If

        End If
        ' The recordset is closed on every path through the method.
        rs.Close()
        rs = Nothing
    End Sub

    ''' <summary>
    ''' Writes one row each to ScheduleMAT, Additions and Deducts from the first ret_mat record for
    ''' the code. If there is no record, none of the three tables changes.
    ''' </summary>
    Public Sub ScheduleMAT_Details(ByRef das As DataSet)
        '*************************************************************************************
        'PURPOSE: This Function Updates the MAT schedules
        'Parameters: Dataset
        'Returns: Nothing
        '*************************************************************************************
        Dim rs As ADODB.Recordset
        Dim drnew As DataRow
        Dim addnew As DataRow
        Dim dednew As DataRow
        Dim dt As New DataTable
        Dim dtadd As New DataTable
        Dim dtded As DataTable
        dt = das.Tables("ScheduleMAT")
        dtadd = das.Tables("Additions")
        dtded = New DataTable
        dtded = das.Tables("Deducts")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, _
                    ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            ' All three rows carry the same ScheduleMAT_Id value.
            drnew = dt.NewRow()
            ' These two columns get the parsed number as text. Val reads only the leading numeric
            ' part, so "12abc" is stored as "12" and a null as "0".
            drnew("PLAcntPrepSchedVICompAct") = CStr(Val((rs.Fields("fig_1").Value) & ""))
            drnew("PLAcntPrepAsperAGM") = CStr(Val((rs.Fields("fig_2").Value) & ""))
            drnew("ProfAfterTaxPLAcnt") = Val((rs.Fields("fig_3").Value) & "")
            drnew("BookProfUs115JB") = Val((rs.Fields("fig_6").Value) & "")
            drnew("TaxPayableUs115JB") = Val((rs.Fields("fig_7").Value) & "")
            drnew("ScheduleMAT_Id") = Val("408")
            drnew("ZALVERIX7_Id") = Val("1")
            dt.Rows.Add(drnew)

            addnew = dtadd.NewRow()
            addnew("ITPaidInclDefTax") = Val((rs.Fields("fig_4a").Value) & "")
            addnew("ResvrNo33AC") = Val((rs.Fields("fig_4b").Value) & "")
            addnew("ProvUncertainLiab") = Val((rs.Fields("fig_4c").Value) & "")
            addnew("ProvLossOfSubsComp") = Val((rs.Fields("fig_4d").Value) & "")
            addnew("DividendPaidOrProposed") = Val((rs.Fields("fig_4e").Value) & "")
            addnew("ExpendExempIncUs10s") = Val((rs.Fields("fig_4f").Value) & "")
            ' For years from 2016 these extra columns are set to zero. For earlier years they stay
            ' at the column default.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                addnew("ExpAopBoi") = 0
                addnew("ExpClauseFb") = 0
                addnew("NotLossClauseFc") = 0
            End If
            addnew("DepreciatAttribToRevalAsset") = Val((rs.Fields("fig_4g").Value) & "")
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                addnew("GainClauseK") = 0
            End If
            addnew("Others") = Val((rs.Fields("fig_4h").Value) & "")
            ' The total is copied from stored fig_4i rather than summed from the items above. It
            ' matches them only if the stored record does.
            addnew("TotAdditions") = Val((rs.Fields("fig_4i").Value) & "")
            addnew("ScheduleMAT_Id") = Val("408")
            dtadd.Rows.Add(addnew)

            dednew = dtded.NewRow()
            dednew("AmtWithdrawFromResvrIfCredPL") = Val((rs.Fields("fig_5a").Value) & "")
            dednew("IncExempIncUs10s") = Val((rs.Fields("fig_5b").Value) & "")
            dednew("AmtWithdrawFromResvrIfCredPLNoAttrib") = Val((rs.Fields("fig_5c").Value) & "")
            ' Same year rule as for the additions: these deduction columns are zeroed from 2016 on
            ' and left at their default before that.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                dednew("ShareIncAopBoi") = 0
                dednew("IncClauseiid") = 0
                dednew("NotGainClauseiie") = 0
                dednew("LossTrnsClauseiif") = 0
            End If
            dednew("UnAbsorbedDepreciat") = Val((rs.Fields("fig_5d").Value) & "")
            dednew("ProSickIndustryOrExcedAccumLos") = Val((rs.Fields("fig_5e").Value) & "")
            dednew("Others") = Val((rs.Fields("fig_5f").Value) & "")
            ' As with the additions, the deductions total comes straight from stored fig_5g and is
            ' not recomputed.
            dednew("TotDeducts") = Val((rs.Fields("fig_5g").Value) & "")
            dednew("ScheduleMAT_Id") = Val("408")
            dtded.Rows.Add(dednew)
        End If
        rs.Close()
        rs = Nothing
    End Sub
    ''' <summary>
    ''' Writes one ScheduleMATC row from the same ret_mat record that ScheduleMAT_Details reads. It
    ''' uses the Fig_matc fields and adds nothing when no record matches.
    ''' </summary>
    Public Sub ScheduleMATC_Details(ByRef das As DataSet)
        '*************************************************************************************
        'PURPOSE: This Function Updates the MATC schedules
        'Parameters: Dataset
        'Returns: Nothing
        '*************************************************************************************
        Dim rs As ADODB.Recordset
        Dim drnew As DataRow
        Dim dt As New DataTable
        dt = das.Tables("ScheduleMATC")
        rs = New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from ret_mat where code = '" & Replace(Trim(glcode), "'", "''") & "'", con, ADODB.CursorTypeEnum.adOpenDynamic, _
                    ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            drnew = dt.NewRow()
            ' This is an exact string match. Only the value "2007-08" fills the year-specific
            ' columns; any other GlYear, including other formats of the same year, fills the
            ' generic previous/current-year columns. The nine source fields are the same in both
            ' branches.
            If GlYear = "2007-08" Then
                drnew("TaxUs115JBAssYr06_07") = Val((rs.Fields("Fig_matc_1").Value) & "")
                drnew("TaxOthProvAssYr06_07") = Val((rs.Fields("Fig_matc_2").Value) & "")
                drnew("AmtMATLiabAssYr06_07AvailSubseqYr") = Val((rs.Fields("Fig_matc_3").Value) & "")
                drnew("TaxUs115JBAssYr07_08") = Val((rs.Fields("Fig_matc_4").Value) & "")
                drnew("TaxOthProvAssYr07_08") = Val((rs.Fields("Fig_matc_5").Value) & "")
                drnew("AmtOfTaxCredWithMATLiab") = Val((rs.Fields("Fig_matc_6").Value) & "")
                drnew("AmtTaxCredUs115JAA") = Val((rs.Fields("Fig_matc_7").Value) & "")
                drnew("BalMATLiabAsyr06_07") = Val((rs.Fields("Fig_matc_8").Value) & "")
                drnew("BalMATLiabAsyr07_08") = Val((rs.Fields("Fig_matc_9").Value) & "")
            Else
                drnew("TaxUs115JBPrevAssYr") = Val((rs.Fields("Fig_matc_1").Value) & "")
                drnew("TaxOthProvPrevAssYr") = Val((rs.Fields("Fig_matc_2").Value) & "")
                drnew("AmtMATLiabAllAssYrAvailSubseqYr") = Val((rs.Fields("Fig_matc_3").Value) & "")
                drnew("TaxUs115JBCurrAssYr") = Val((rs.Fields("Fig_matc_4").Value) & "")
                drnew("TaxOthProvCurrAssYr") = Val((rs.Fields("Fig_matc_5").Value) & "")
                drnew("AmtOfTaxCredWithMATLiab") = Val((rs.Fields("Fig_matc_6").Value) & "")
                drnew("AmtTaxCredUs115JAA") = Val((rs.Fields("Fig_matc_7").Value) & "")
                drnew("BalMATCredAvlAllPrevAssYr") = Val((rs.Fields("Fig_matc_8").Value) & "")
                drnew("BalMATCredAvlCurrAssYr") = Val((rs.Fields("Fig_matc_9").Value) & "")
            End If
            ' Unlike the other two methods, no schedule id is set on this row; only this parent id
            ' is written.
            drnew("ZALVERIX6_Id") = Val("1")
            dt.Rows.Add(drnew)
        End If
        rs.Close()
        rs = Nothing
    End Sub
End Class

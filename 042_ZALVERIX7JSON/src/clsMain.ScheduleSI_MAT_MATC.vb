' Builds schedule rows in an in-memory DataSet from ADODB queries keyed on the trimmed global
' glCode, using only the first record each query returns. ScheduleSI_Details reads ret_misc and
' writes one total row plus per-slot detail rows, or a fixed default set. ScheduleMAT_Details and
' ScheduleMATC_Details both read ret_mat: the first spreads its figures over ScheduleMAT,
' Additions and Deducts, and the second picks one of two column layouts by year. Every method
' relies on the shared connection con, on GlYear for year checks, and on das already holding the
' named tables with matching columns. Child rows are linked to parents only through fixed Id
' constants.
Imports ADODB
Partial Public Class clsMain
	
	''' <summary>
	''' Writes into ScheduleSI and SplCodeRateTax, either from the record's four numbered slots or,
	''' if nothing taxable is found, from a fixed default list.
	''' </summary>
	Public Sub ScheduleSI_Details(ByRef das As DataSet)
		Dim dt As New DataTable
		' The new DataTable is discarded; dt now refers to the DataSet's own table, so rows added
		' here land in das, and a missing table makes NewRow fail with a null reference.
		dt = das.Tables("ScheduleSI")
		Dim dr As DataRow
		
		Dim dt1 As New DataTable
		dt1 = das.Tables("SplCodeRateTax")
		Dim dr1 As DataRow
		
		' Stays True when there is no record or its tax total is zero, which sends control to the
		' default block below.
		Dim addDefault As Boolean = True
		
		Dim rs As New ADODB.Recordset
		' A client-side cursor gives a real RecordCount, which the check below depends on.
		rs.CursorLocation = CursorLocationEnum.adUseClient
		Dim cmd As New ADODB.Command
		cmd.ActiveConnection = con
		cmd.CommandText = "select * from ret_misc where code = ?"
		cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(glCode)))
		rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If rs.RecordCount > 0 Then
			rs.MoveFirst()
			' Appending "" turns a Null field into an empty string, which Val reads as 0. For
			' example, amttax_1..4 of 100, 0, Null and 50 sum to 150, so detail rows are written.
			' A zero sum ignores the record even if its income amounts are nonzero.
			If Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "") <> 0 Then
				addDefault = False
				dr = dt.NewRow
				' Both totals are sums of all four slots, including slots whose detail rows are
				' skipped below.
				dr("TotSplRateIncTax") = Val(rs.Fields("amttax_1").Value & "") + Val(rs.Fields("amttax_2").Value & "") + Val(rs.Fields("amttax_3").Value & "") + Val(rs.Fields("amttax_4").Value & "")
				dr("TotSplRateInc") = Val(rs.Fields("amtin_1").Value & "") + Val(rs.Fields("amtin_2").Value & "") + Val(rs.Fields("amtin_3").Value & "") + Val(rs.Fields("amtin_4").Value & "")
				dr("ScheduleSI_Id") = Val("49")
				dr("ZALVERIX7_Id") = Val("1")
				dt.Rows.Add(dr)
				
				' A slot yields a detail row only when its income amount is nonzero, so a slot
				' holding tax but zero income adds to the total row without a matching detail row.
				If Val(rs.Fields("amtin_1").Value & "") <> 0 Then
					dr1 = dt1.NewRow
					dr1("SecCode") = ChkSecCode(rs.Fields("sec_1").Value & "", Val(rs.Fields("rate_1").Value & ""))
					dr1("SplRatePercent") = Val(rs.Fields("rate_1").Value & "")
					dr1("SplRateInc") = Val(rs.Fields("amtin_1").Value & "")
					dr1("SplRateIncTax") = Val(rs.Fields("amttax_1").Value & "")
					
					dr1("ScheduleSI_Id") = Val("49")
					dt1.Rows.Add(dr1)
				End If
				
				If Val(rs.Fields("amtin_2").Value & "") <> 0 Then
					dr1 = dt1.NewRow
					dr1("SecCode") = ChkSecCode(rs.Fields("sec_2").Value & "", Val(rs.Fields("rate_2").Value & ""))
					dr1("SplRatePercent") = Val(rs.Fields("rate_2").Value & "")
					dr1("SplRateInc") = Val(rs.Fields("amtin_2").Value & "")
					dr1("SplRateIncTax") = Val(rs.Fields("amttax_2").Value & "")
					
					dr1("ScheduleSI_Id") = Val("49")
					dt1.Rows.Add(dr1)
				End If
				
				If Val(rs.Fields("amtin_3").Value & "") <> 0 Then
					dr1 = dt1.NewRow
					dr1("SecCode") = ChkSecCode(rs.Fields("sec_3").Value & "", Val(rs.Fields("rate_3").Value & ""))
					dr1("SplRatePercent") = Val(rs.Fields("rate_3").Value & "")
					dr1("SplRateInc") = Val(rs.Fields("amtin_3").Value & "")
					dr1("SplRateIncTax") = Val(rs.Fields("amttax_3").Value & "")
					
					dr1("ScheduleSI_Id") = Val("49")
					dt1.Rows.Add(dr1)
				End If
				
				If Val(rs.Fields("amtin_4").Value & "") <> 0 Then
					dr1 = dt1.NewRow
					dr1("SecCode") = ChkSecCode(rs.Fields("sec_4").Value & "", Val(rs.Fields("rate_4").Value & ""))
					dr1("SplRatePercent") = Val(rs.Fields("rate_4").Value & "")
					dr1("SplRateInc") = Val(rs.Fields("amtin_4").Value & "")
					dr1("SplRateIncTax") = Val(rs.Fields("amttax_4").Value & "")
					
					dr1("ScheduleSI_Id") = Val("49")
					dt1.Rows.Add(dr1)
				End If
			End If
		End If
		' Defaults are written only when the first four characters of GlYear are 2016 or later.
		' For example, "2017-18" gives 2017 and gets defaults, while "2015-16" gives 2015 and
		' leaves both tables without rows from this method.
		If addDefault Then
			If Val(Mid(GlYear, 1, 4)) >= 2016 Then
				dr = dt.NewRow
				dr("TotSplRateIncTax") = 0
				dr("TotSplRateInc") = 0
				dr("ScheduleSI_Id") = Val("49")
				dr("ZALVERIX7_Id") = Val("1")
				dt.Rows.Add(dr)
				
				' Seven fixed code and rate pairs are added, all with zero amounts, in this order.
				dr1 = dt1.NewRow
				dr1("SecCode") = "1A"
				dr1("SplRatePercent") = 15
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
				dr1 = dt1.NewRow
				dr1("SecCode") = "22"
				dr1("SplRatePercent") = 10
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
				dr1 = dt1.NewRow
				dr1("SecCode") = "21"
				dr1("SplRatePercent") = 20
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
				
				dr1 = dt1.NewRow
				dr1("SecCode") = "5BB"
				dr1("SplRatePercent") = 30
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
				dr1 = dt1.NewRow
				dr1("SecCode") = "5BBE"
				dr1("SplRatePercent") = 30
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
				dr1 = dt1.NewRow
				dr1("SecCode") = "DTAA"
				dr1("SplRatePercent") = 1
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
				dr1 = dt1.NewRow
				dr1("SecCode") = "1"
				dr1("SplRatePercent") = 10
				dr1("SplRateInc") = 0
				dr1("SplRateIncTax") = 0
				dr1("ScheduleSI_Id") = Val("49")
				dt1.Rows.Add(dr1)
			End If
		End If
		' The recordset is closed on every path, but the shared connection is left open for the
		' other methods.
		rs.Close()
		rs = Nothing
	End Sub
	
	''' <summary>
	''' One ret_mat record fills one row in each of three tables linked by the same ScheduleMAT_Id.
	''' With no record, none of the three tables gets a row.
	''' </summary>
	Public Sub ScheduleMAT_Details(ByRef das As DataSet)
		Dim dt As New DataTable
		dt = das.Tables("ScheduleMAT")
		Dim dr As DataRow
		
		Dim dt1 As New DataTable
		dt1 = das.Tables("Additions")
		Dim dr1 As DataRow
		Dim dt2 As New DataTable
		dt2 = das.Tables("Deducts")
		Dim dr2 As DataRow
		
		Dim rs As New ADODB.Recordset
		rs.CursorLocation = CursorLocationEnum.adUseClient
		Dim cmd As New ADODB.Command
		cmd.ActiveConnection = con
		cmd.CommandText = "select * from ret_mat where code = ?"
		cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(glCode)))
		rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If rs.RecordCount > 0 Then
			rs.MoveFirst()
			dr = dt.NewRow
			' CStr(Val(...)) stores the first two figures as numeric text, so a Null field becomes
			' "0" rather than empty.
			dr("PLAcntPrepSchedVICompAct") = CStr(Val(rs.Fields("fig_1").Value & ""))
			dr("PLAcntPrepAsperAGM") = CStr(Val(rs.Fields("fig_2").Value & ""))
			dr("ProfAfterTaxPLAcnt") = Val(rs.Fields("fig_3").Value & "")
			' fig_4* and fig_5* are not skipped but go to the Additions and Deducts rows below.
			dr("BookProfUs115JB") = Val(rs.Fields("fig_6").Value & "")
			dr("TaxPayableUs115JB") = Val(rs.Fields("fig_7").Value & "")
			dr("ScheduleMAT_Id") = Val("408")
			dr("ZALVERIX7_Id") = Val("1")
			dt.Rows.Add(dr)
			
			dr1 = dt1.NewRow
			dr1("ITPaidInclDefTax") = Val(rs.Fields("fig_4a").Value & "")
			dr1("ResvrNo33AC") = Val(rs.Fields("fig_4b").Value & "")
			dr1("ProvUncertainLiab") = Val(rs.Fields("fig_4c").Value & "")
			dr1("ProvLossOfSubsComp") = Val(rs.Fields("fig_4d").Value & "")
			dr1("DividendPaidOrProposed") = Val(rs.Fields("fig_4e").Value & "")
			dr1("ExpendExempIncUs10s") = Val(rs.Fields("fig_4f").Value & "")
			' These columns are set to zero only for GlYear 2016 onward. For earlier years they
			' are left unset and keep the column's default.
			If Val(Mid(GlYear, 1, 4)) >= 2016 Then
				dr1("ExpAopBoi") = 0
				dr1("ExpClauseFb") = 0
				dr1("NotLossClauseFc") = 0
			End If
			dr1("DepreciatAttribToRevalAsset") = Val(rs.Fields("fig_4g").Value & "")
			If Val(Mid(GlYear, 1, 4)) >= 2016 Then
				dr1("GainClauseK") = 0
			End If
			dr1("Others") = Val(rs.Fields("fig_4h").Value & "")
			' The total is taken from the stored figure, not summed from the items above, so it
			' can differ from them.
			dr1("TotAdditions") = Val(rs.Fields("fig_4i").Value & "")
			dr1("ScheduleMAT_Id") = Val("408")
			dt1.Rows.Add(dr1)
			
			dr2 = dt2.NewRow
			dr2("AmtWithdrawFromResvrIfCredPL") = Val(rs.Fields("fig_5a").Value & "")
			dr2("IncExempIncUs10s") = Val(rs.Fields("fig_5b").Value & "")
			dr2("AmtWithdrawFromResvrIfCredPLNoAttrib") = Val(rs.Fields("fig_5c").Value & "")
			If Val(Mid(GlYear, 1, 4)) >= 2016 Then
				dr2("ShareIncAopBoi") = 0
				dr2("IncClauseiid") = 0
				dr2("NotGainClauseiie") = 0
				dr2("LossTrnsClauseiif") = 0
			End If
			dr2("UnAbsorbedDepreciat") = Val(rs.Fields("fig_5d").Value & "")
			dr2("ProSickIndustryOrExcedAccumLos") = Val(rs.Fields("fig_5e").Value & "")
			dr2("Others") = Val(rs.Fields("fig_5f").Value & "")
			' Like TotAdditions, this is read as stored and not recomputed.
			dr2("TotDeducts") = Val(rs.Fields("fig_5g").Value & "")
			dr2("ScheduleMAT_Id") = Val("408")
			dt2.Rows.Add(dr2)
		End If
		rs.Close()
		rs = Nothing
	End Sub
	
	''' <summary>
	''' Fills one ScheduleMATC row from the same ret_mat record that ScheduleMAT_Details reads.
	''' </summary>
	Public Sub ScheduleMATC_Details(ByRef das As DataSet)
		Dim dt As New DataTable
		dt = das.Tables("ScheduleMATC")
		Dim dr As DataRow
		
		Dim rs As New ADODB.Recordset
		rs.CursorLocation = CursorLocationEnum.adUseClient
		Dim cmd As New ADODB.Command
		cmd.ActiveConnection = con
		cmd.CommandText = "select * from ret_mat where code = ?"
		cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(glCode)))
		rs.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If rs.RecordCount > 0 Then
			rs.MoveFirst()
			dr = dt.NewRow
			' Only the exact string "2007-08" selects the year-named columns; every other GlYear,
			' earlier or later, uses the previous and current year columns. Fig_matc_1 to
			' Fig_matc_9 map in the same order in both branches.
			If GlYear = "2007-08" Then
				dr("TaxUs115JBAssYr06_07") = Val(rs.Fields("Fig_matc_1").Value & "")
				dr("TaxOthProvAssYr06_07") = Val(rs.Fields("Fig_matc_2").Value & "")
				dr("AmtMATLiabAssYr06_07AvailSubseqYr") = Val(rs.Fields("Fig_matc_3").Value & "")
				dr("TaxUs115JBAssYr07_08") = Val(rs.Fields("Fig_matc_4").Value & "")
				dr("TaxOthProvAssYr07_08") = Val(rs.Fields("Fig_matc_5").Value & "")
				dr("AmtOfTaxCredWithMATLiab") = Val(rs.Fields("Fig_matc_6").Value & "")
				dr("AmtTaxCredUs115JAA") = Val(rs.Fields("Fig_matc_7").Value & "")
				dr("BalMATLiabAsyr06_07") = Val(rs.Fields("Fig_matc_8").Value & "")
				dr("BalMATLiabAsyr07_08") = Val(rs.Fields("Fig_matc_9").Value & "")
			Else
				dr("TaxUs115JBPrevAssYr") = Val(rs.Fields("Fig_matc_1").Value & "")
				dr("TaxOthProvPrevAssYr") = Val(rs.Fields("Fig_matc_2").Value & "")
				dr("AmtMATLiabAllAssYrAvailSubseqYr") = Val(rs.Fields("Fig_matc_3").Value & "")
				dr("TaxUs115JBCurrAssYr") = Val(rs.Fields("Fig_matc_4").Value & "")
				dr("TaxOthProvCurrAssYr") = Val(rs.Fields("Fig_matc_5").Value & "")
				dr("AmtOfTaxCredWithMATLiab") = Val(rs.Fields("Fig_matc_6").Value & "")
				dr("AmtTaxCredUs115JAA") = Val(rs.Fields("Fig_matc_7").Value & "")
				dr("BalMATCredAvlAllPrevAssYr") = Val(rs.Fields("Fig_matc_8").Value & "")
				dr("BalMATCredAvlCurrAssYr") = Val(rs.Fields("Fig_matc_9").Value & "")
			End If
			' This row is linked through ZALVERIX6_Id, not the ZALVERIX7_Id used by the other two
			' methods.
			dr("ZALVERIX6_Id") = Val("1")
			dt.Rows.Add(dr)
		End If
		rs.Close()
		rs = Nothing
	End Sub
End Class

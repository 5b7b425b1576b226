' Builds income-tax return XML fragments by appending text to the working file ClientPath &
' "_Dup". The figures come from the efile and ret_taxes tables through con, keyed on the trimmed
' Glcode. Each writer opens _Dup in append mode, writes its lines and closes the file before
' returning. As a result, the order in which callers invoke these routines is the order of
' elements in the output. Correction2020 works the other way round: it streams the existing
' ClientPath file through _Dup, inserting extra elements at marker lines, and then copies the
' result back over ClientPath.
Option Strict Off
Option Explicit On

Imports ADODB
Imports System.Data.OleDb
Imports System.IO
Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Writes a complete ScheduleDI element whose section order is fixed: three Chapter VIA rows,
	''' the 10AA block, three long-term rows and their totals, then three short-term rows and their
	''' totals.
	''' </summary>
	Private Sub GenSchDI()
		Dim fs1 As FileStream
		Dim sFile As StreamWriter
		Dim TranStr As String
		Dim RetDuplicate As Boolean
		TranStr = ""
		' The opening tag is written and the stream closed before any helper runs, because each
		' helper reopens the same path. A FileStream opened this way shares the file for reading
		' only, so a second append stream opened while this one is still open would fail.
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile = New StreamWriter(fs1)
		Dim cnt11 As New ADODB.Recordset
		cnt11.CursorLocation = CursorLocationEnum.adUseClient
		RetDuplicate = False
		sFile.WriteLine("<ScheduleDI>")
		sFile.Close()
		fs1.Close()
		' Doubling single quotes keeps Glcode inside the SQL string literal. Only the row the
		' cursor starts on is read.
		cnt11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SCHDI'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If cnt11.RecordCount > 0 Then
			' Val turns the field text into a number: "1500.50" gives 1500.5, and an empty field
			' gives 0. The Double is converted to the String parameter, which Option Strict Off
			' allows.
			GenSchDI1("80G", Val(cnt11.Fields("txt7").Value.ToString), Val(cnt11.Fields("txt8").Value.ToString))
			GenSchDI1("80GGA", Val(cnt11.Fields("txt11").Value.ToString), Val(cnt11.Fields("txt12").Value.ToString))
			GenSchDI1("80GGC", Val(cnt11.Fields("txt13").Value.ToString), Val(cnt11.Fields("txt14").Value.ToString))
			Dim fs2 As FileStream
			Dim sFile1 As StreamWriter
			fs2 = New FileStream(ClientPath & "_Dup", FileMode.Append)
			sFile1 = New StreamWriter(fs2)
			' The two 10AA undertaking blocks and their total are fixed at 0 whether or not a
			' record exists.
			sFile1.WriteLine("<TotalEligibleAmount>" & Val(cnt11.Fields("txt21").Value.ToString) & "</TotalEligibleAmount>")
			sFile1.WriteLine("<TotalDeductionAttribute>" & Val(cnt11.Fields("txt22").Value.ToString) & "</TotalDeductionAttribute>")
			sFile1.WriteLine("<DeductionUs10AA>")
			sFile1.WriteLine("<UndrtakAsPrSchedule10AA>Undertaking No.1</UndrtakAsPrSchedule10AA>")
			sFile1.WriteLine("<AmountDedSchedule10AA>0</AmountDedSchedule10AA>")
			sFile1.WriteLine("</DeductionUs10AA>")
			sFile1.WriteLine("<DeductionUs10AA>")
			sFile1.WriteLine("<UndrtakAsPrSchedule10AA>Undertaking No.2</UndrtakAsPrSchedule10AA>")
			sFile1.WriteLine("<AmountDedSchedule10AA>0</AmountDedSchedule10AA>")
			sFile1.WriteLine("</DeductionUs10AA>")
			sFile1.WriteLine("<TotalDedn10AAInvstmntDtls>0</TotalDedn10AAInvstmntDtls>")
			sFile1.Close()
			fs2.Close()
			' The 54D, 54G and 54GA rows are written with 0 even when a record exists; only the
			' two totals after them come from new5 and new6.
			GenSchDI2("54D", 0, 0)
			GenSchDI2("54G", 0, 0)
			GenSchDI2("54GA", 0, 0)
			Dim fs4 As FileStream
			Dim sFile3 As StreamWriter
			fs4 = New FileStream(ClientPath & "_Dup", FileMode.Append)
			sFile3 = New StreamWriter(fs4)
			sFile3.WriteLine("<TotalAmountUtilizedCGLTCG>" & Val(cnt11.Fields("new5").Value.ToString) & "</TotalAmountUtilizedCGLTCG>")
			sFile3.WriteLine("<TotalAmountUtilizedLTCG>" & Val(cnt11.Fields("new6").Value.ToString) & "</TotalAmountUtilizedLTCG>")
			sFile3.Close()
			fs4.Close()
			GenSchDI3("54D", 0, 0)
			GenSchDI3("54G", 0, 0)
			GenSchDI3("54GA", 0, 0)
			Dim fs3 As FileStream
			Dim sFile2 As StreamWriter
			fs3 = New FileStream(ClientPath & "_Dup", FileMode.Append)
			sFile2 = New StreamWriter(fs3)
			' The short-term totals are taken from a2 and a3 of the same record.
			sFile2.WriteLine("<TotalAmountUtilizedCGSTCG>" & Val(cnt11.Fields("a2").Value.ToString) & "</TotalAmountUtilizedCGSTCG>")
			sFile2.WriteLine("<TotalAmountUtilizedSTCG>" & Val(cnt11.Fields("a3").Value.ToString) & "</TotalAmountUtilizedSTCG>")
			sFile2.Close()
			fs3.Close()
		Else
			' With no SCHDI record, the same element sequence is written with every value set to
			' 0, so the schedule keeps its full structure.
			GenSchDI1("80G", "0", "0")
			GenSchDI1("80GGA", "0", "0")
			GenSchDI1("80GGC", "0", "0")
			Dim fs2 As FileStream
			Dim sFile1 As StreamWriter
			fs2 = New FileStream(ClientPath & "_Dup", FileMode.Append)
			sFile1 = New StreamWriter(fs2)
			sFile1.WriteLine("<TotalEligibleAmount>0</TotalEligibleAmount>")
			sFile1.WriteLine("<TotalDeductionAttribute>0</TotalDeductionAttribute>")
			sFile1.WriteLine("<DeductionUs10AA>")
			sFile1.WriteLine("<UndrtakAsPrSchedule10AA>Undertaking No.1</UndrtakAsPrSchedule10AA>")
			sFile1.WriteLine("<AmountDedSchedule10AA>0</AmountDedSchedule10AA>")
			sFile1.WriteLine("</DeductionUs10AA>")
			sFile1.WriteLine("<DeductionUs10AA>")
			sFile1.WriteLine("<UndrtakAsPrSchedule10AA>Undertaking No.2</UndrtakAsPrSchedule10AA>")
			sFile1.WriteLine("<AmountDedSchedule10AA>0</AmountDedSchedule10AA>")
			sFile1.WriteLine("</DeductionUs10AA>")
			sFile1.WriteLine("<TotalDedn10AAInvstmntDtls>0</TotalDedn10AAInvstmntDtls>")
			sFile1.Close()
			fs2.Close()
			GenSchDI2("54D", "0", "0")
			GenSchDI2("54G", "0", "0")
			GenSchDI2("54GA", "0", "0")
			Dim fs4 As FileStream
			Dim sFile3 As StreamWriter
			fs4 = New FileStream(ClientPath & "_Dup", FileMode.Append)
			sFile3 = New StreamWriter(fs4)
			sFile3.WriteLine("<TotalAmountUtilizedCGLTCG>0</TotalAmountUtilizedCGLTCG>")
			sFile3.WriteLine("<TotalAmountUtilizedLTCG>0</TotalAmountUtilizedLTCG>")
			sFile3.Close()
			fs4.Close()
			GenSchDI3("54D", "0", "0")
			GenSchDI3("54G", "0", "0")
			GenSchDI3("54GA", "0", "0")
			Dim fs3 As FileStream
			Dim sFile2 As StreamWriter
			fs3 = New FileStream(ClientPath & "_Dup", FileMode.Append)
			sFile2 = New StreamWriter(fs3)
			sFile2.WriteLine("<TotalAmountUtilizedCGSTCG>0</TotalAmountUtilizedCGSTCG>")
			sFile2.WriteLine("<TotalAmountUtilizedSTCG>0</TotalAmountUtilizedSTCG>")
			sFile2.Close()
			fs3.Close()
		End If
		cnt11.Close()
		Dim fs5 As FileStream
		Dim sFile4 As StreamWriter
		fs5 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile4 = New StreamWriter(fs5)
		' The closing tag is appended in both branches, after the recordset is closed.
		sFile4.WriteLine("</ScheduleDI>")
		sFile4.Close()
		fs5.Close()
		Exit Sub
	End Sub
	''' <summary>
	''' Appends one DeductionUndChapVIA block. The values are inserted exactly as passed, with no
	''' escaping or number formatting. Closing the writer also closes fs1.
	''' </summary>
	Private Sub GenSchDI1(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
		Dim fs1 As FileStream
		Dim sFile As StreamWriter
		Dim TranStr As String
		TranStr = ""
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile = New StreamWriter(fs1)
		sFile.WriteLine("<DeductionUndChapVIA>")
		sFile.WriteLine("<Section>" & TempSec & "</Section>")
		sFile.WriteLine("<EligibleAmount>" & TempFig1 & "</EligibleAmount>")
		sFile.WriteLine("<DeductionAttribute>" & TempFig2 & "</DeductionAttribute>")
		sFile.WriteLine("</DeductionUndChapVIA>")
		sFile.Close()
	End Sub
	''' <summary>
	''' Appends one LongTermCapitalGain block with the same shape and the same as-passed values.
	''' </summary>
	Private Sub GenSchDI2(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
		Dim fs1 As FileStream
		Dim sFile As StreamWriter
		Dim TranStr As String
		TranStr = ""
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile = New StreamWriter(fs1)
		sFile.WriteLine("<LongTermCapitalGain>")
		sFile.WriteLine("<Section>" & TempSec & "</Section>")
		sFile.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
		sFile.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
		sFile.WriteLine("</LongTermCapitalGain>")
		sFile.Close()
	End Sub
	''' <summary>
	''' Appends one ShortTermCapitalGain block, mirroring GenSchDI2.
	''' </summary>
	Private Sub GenSchDI3(ByVal TempSec As String, ByVal TempFig1 As String, ByVal TempFig2 As String)
		Dim fs1 As FileStream
		Dim sFile As StreamWriter
		Dim TranStr As String
		TranStr = ""
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile = New StreamWriter(fs1)
		sFile.WriteLine("<ShortTermCapitalGain>")
		sFile.WriteLine("<Section>" & TempSec & "</Section>")
		sFile.WriteLine("<AmountUtilizedCG>" & TempFig1 & "</AmountUtilizedCG>")
		sFile.WriteLine("<AmountUtilized>" & TempFig2 & "</AmountUtilized>")
		sFile.WriteLine("</ShortTermCapitalGain>")
		sFile.Close()
	End Sub
	
	Private Sub Correction2020()
		'copies the current file into the _Dup file and then back over the current file
		'inside <TradingAccount>, <DirectExpensesTotal> is written just before <DutyTaxPay>
		'efile type 'N_2020': txt1 goes into <BadDebtAmtDtlsTotal> before <OthersPANNotAvlblDtl>, txt2 into <OthersPANNotAvlblDtlTotal> before <OthersAmtLt1Lakh>
		'inside <AmtDisall43B>, <SumPayaleLoanBrToFinComp>0</SumPayaleLoanBrToFinComp> is written after <IntPayaleToFI>
		
		Dim SourceFile As System.IO.FileInfo
		Dim FileCopied As System.IO.FileInfo
		Dim fs1 As FileStream
		Dim TempS As String
		Dim TempS1 As String
		Dim TempS2 As String
		Dim TempS3 As String
		Dim cnt11 As ADODB.Recordset
		Dim sFile As StreamReader
		Dim TranStr As String
		Dim sFile1 As StreamWriter
		Dim TotalCapital As Double
		Dim TotalMarketValue As Double
		Dim SaleCost As Double
		Dim PriviousAssessmentYear As String
		Dim RetDuplicate As Boolean
		RetDuplicate = False
		TotalCapital = 0
		TotalMarketValue = 0
		SaleCost = 0
		TempS = ""
		TempS1 = ""
		TempS2 = ""
		TempS3 = ""
		PriviousAssessmentYear = ""
		cnt11 = New ADODB.Recordset
		cnt11.CursorLocation = CursorLocationEnum.adUseClient
		' ClientPath is opened with FileMode.Open, so it must already exist; all output goes to
		' _Dup until the copy at the end.
		fs = New FileStream(ClientPath, FileMode.Open)
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile1 = New StreamWriter(fs1)
		sFile = New StreamReader(fs)
		' Each line is copied unchanged unless it contains one of the markers. InStr with
		' CompareMethod.Text matches case-insensitively anywhere in the line.
		While sFile.Peek() > -1
			TranStr = sFile.ReadLine
			If InStr(TranStr, "<TradingAccount>", CompareMethod.Text) <> 0 Then
				' Copies the trading-account lines one by one until the DutyTaxPay line is
				' reached; that marker line is written after the inserted total.
				Do While sFile.Peek() > -1
					If InStr(TranStr, "<DutyTaxPay>", CompareMethod.Text) <> 0 Then
						' The "###0" format gives a whole number with no grouping, for example
						' 12345.6 becomes "12346" and 0 becomes "0".
						sFile1.WriteLine("<DirectExpensesTotal>" & Format(TotDirectExps2020, "###0") & "</DirectExpensesTotal>")
						sFile1.WriteLine(TranStr)
						Exit Do
					Else
						sFile1.WriteLine(TranStr)
						TranStr = sFile.ReadLine
					End If
				Loop
			ElseIf InStr(TranStr, "<OthersPANNotAvlblDtl>", CompareMethod.Text) <> 0 Then 
				' The N_2020 query is run again each time a marker appears, and only its first row
				' is used.
				cnt11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				If cnt11.RecordCount > 0 Then
					cnt11.MoveFirst()
					' RetDuplicate makes sure <BadDebtAmtDtlsTotal> is written at most once. It
					' goes before whichever of <OthersPANNotAvlblDtl> or <OthersAmtLt1Lakh> comes
					' first.
					If RetDuplicate = False Then
						sFile1.WriteLine("<BadDebtAmtDtlsTotal>" & cnt11.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
					End If
					RetDuplicate = True
				End If
				cnt11.Close()
				sFile1.WriteLine(TranStr)
			ElseIf InStr(TranStr, "<OthersAmtLt1Lakh>", CompareMethod.Text) <> 0 Then 
				cnt11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'N_2020'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
				If cnt11.RecordCount > 0 Then
					cnt11.MoveFirst()
					If RetDuplicate = False Then
						sFile1.WriteLine("<BadDebtAmtDtlsTotal>" & cnt11.Fields("txt1").Value & "" & "</BadDebtAmtDtlsTotal>")
					End If
					RetDuplicate = True
					sFile1.WriteLine("<OthersPANNotAvlblDtlTotal>" & cnt11.Fields("txt2").Value & "" & "</OthersPANNotAvlblDtlTotal>")
				End If
				cnt11.Close()
				sFile1.WriteLine(TranStr)
			ElseIf InStr(TranStr, "<AmtDisall43B>", CompareMethod.Text) <> 0 Then 
				' Copies the AmtDisall43B line and every following line up to and including
				' IntPayaleToFI; the zero element is placed directly after that line.
				sFile1.WriteLine(TranStr)
				Do While sFile.Peek() > -1
					TranStr = sFile.ReadLine
					If InStr(TranStr, "<IntPayaleToFI>", CompareMethod.Text) <> 0 Then
						sFile1.WriteLine(TranStr)
						sFile1.WriteLine("<SumPayaleLoanBrToFinComp>0</SumPayaleLoanBrToFinComp>")
						Exit Do
					Else
						sFile1.WriteLine(TranStr)
					End If
				Loop
			ElseIf InStr(TranStr, "<Rate45>", CompareMethod.Text) <> 0 Then 
				' Writes the Rate45 line and the line after it, then reads a third line into
				' TranStr. The outer loop's next ReadLine replaces that third line, so it does not
				' appear in the output.
				sFile1.WriteLine(TranStr)
				TranStr = sFile.ReadLine
				sFile1.WriteLine(TranStr)
				TranStr = sFile.ReadLine
			Else
				sFile1.WriteLine(TranStr)
			End If
		End While
		' Both streams are closed before the copy, so _Dup is fully written and ClientPath is no
		' longer held open.
		sFile.Close()
		sFile1.Close()
		' Copying "_Dup" over
		' ClientPath and then deleting it leaves only the rewritten file.
		SourceFile = New IO.FileInfo(ClientPath & "_Dup")
		' CopyTo is called with overwrite set to True, so it replaces the existing ClientPath.
		FileCopied = SourceFile.CopyTo(ClientPath, True)
		SourceFile.Delete()
		Exit Sub
	End Sub
	Private Sub GenGST()
		Dim fs1 As FileStream
		Dim sFile As StreamWriter
		Dim TranStr As String
		TranStr = ""
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile = New StreamWriter(fs1)
		Dim cnt11 As New ADODB.Recordset
		cnt11.CursorLocation = CursorLocationEnum.adUseClient
		' The schedule depends on the numeric value of the first four characters of GlYear. For
		' example, "2019-20" gives 2019 and is processed, while "2018-19" gives 2018 and nothing
		' is written.
		If Val(Mid(GlYear, 1, 4)) >= 2019 Then
			cnt11.CursorLocation = CursorLocationEnum.adUseClient
			cnt11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'GSTR'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
			If cnt11.RecordCount > 0 Then
				cnt11.MoveFirst()
				' The ScheduleGST wrapper is written only when GSTR rows exist. Rows with a blank
				' txt1 are skipped, so if every row is blank an empty wrapper is still written.
				sFile.WriteLine("<ScheduleGST>")
				While Not cnt11.EOF
					If cnt11.Fields("txt1").Value & "" <> "" Then
						sFile.WriteLine("<TurnoverGrsRcptForGSTIN>")
						sFile.WriteLine("<GSTINNo>" & cnt11.Fields("txt1").Value & "" & "</GSTINNo>")
						sFile.WriteLine("<AmtTurnGrossRcptGSTIN>" & cnt11.Fields("txt2").Value & "" & "</AmtTurnGrossRcptGSTIN>")
						sFile.WriteLine("</TurnoverGrsRcptForGSTIN>")
					End If
					cnt11.MoveNext()
				End While
				sFile.WriteLine("</ScheduleGST>")
			End If
			cnt11.Close()
		End If
		sFile.Close()
	End Sub
	''' <summary>
	''' Appends the stored txtmem text of every efile row of the given type exactly as stored. Rows
	''' are ordered by val(num1) so that a num1 of "9" comes before "10"; with no rows, nothing is
	''' written.
	''' </summary>
	Private Sub Fill_SCH(ByVal TempType As String)
		Dim fs1 As FileStream
		Dim sFile As StreamWriter
		Dim TranStr As String
		TranStr = ""
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		sFile = New StreamWriter(fs1)
		Dim cnt11 As New ADODB.Recordset
		cnt11.CursorLocation = CursorLocationEnum.adUseClient
		' Both Glcode and TempType have their single quotes doubled before being placed in the SQL
		' literals.
		cnt11.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If cnt11.RecordCount > 0 Then
			cnt11.MoveFirst()
			Do While Not cnt11.EOF
				sFile.WriteLine(cnt11.Fields("txtmem").Value)
				cnt11.MoveNext()
			Loop
		End If
		cnt11.Close()
		sFile.Close()
	End Sub
	Private Sub FillTDS_3_2019()
		Dim fs1 As FileStream
		Dim TotalAmt As Double
		TotalAmt = 0
		fs1 = New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sFile As StreamWriter
		sFile = New StreamWriter(fs1)
		Dim TranStr As String
		TranStr = ""
		Dim cnt11 As New ADODB.Recordset
		cnt11.CursorLocation = CursorLocationEnum.adUseClient
		' Selects the client's TDS rows for Sale of Property where the current-year amount
		' (bank_amt) or the brought-forward amount (Circle) is nonzero.
		cnt11.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If cnt11.RecordCount > 0 Then
			TranStr = "<ScheduleTDS3>"
			sFile.WriteLine(TranStr)
			cnt11.MoveFirst()
			While Not cnt11.EOF
				TranStr = "<TDS3onOthThanSalDtls>"
				sFile.WriteLine(TranStr)
				TranStr = "<TDSCreditName>S</TDSCreditName>"
				sFile.WriteLine(TranStr)
				' The buyer or tenant PAN is taken from the tan field.
				TranStr = "<PANOfBuyerTenant>" & cnt11.Fields("tan").Value & "</PANOfBuyerTenant>"
				sFile.WriteLine(TranStr)
				' DeductedYr and BroughtFwdTDSAmt are written only when the brought-forward amount
				' in Circle is positive.
				If Val(cnt11.Fields("Circle").Value & "") > 0 Then
					TranStr = "<DeductedYr>" & cnt11.Fields("year").Value & "" & "</DeductedYr>"
					sFile.WriteLine(TranStr)
					TranStr = "<BroughtFwdTDSAmt>" & Val(cnt11.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
					sFile.WriteLine(TranStr)
				End If
				TranStr = "<TaxDeductCreditDtls>"
				sFile.WriteLine(TranStr)
				' TaxDeductedOwnHands is omitted when bank_amt is 0 or negative.
				If Val(cnt11.Fields("bank_amt").Value & "") > 0 Then
					TranStr = "<TaxDeductedOwnHands>" & Val(cnt11.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
					sFile.WriteLine(TranStr)
				End If
				' The claimed amount is always written, even when it is 0, and it is added to the
				' running total.
				TranStr = "<TaxClaimedOwnHands>" & Val(cnt11.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
				sFile.WriteLine(TranStr)
				TotalAmt = TotalAmt + Val(cnt11.Fields("last_amt").Value & "")
				TranStr = "</TaxDeductCreditDtls>"
				sFile.WriteLine(TranStr)
				TranStr = "<GrossAmount>" & Val(cnt11.Fields("amt_recd").Value & "") & "</GrossAmount>"
				sFile.WriteLine(TranStr)
				' HeadOfIncome is written only when s_wift is not blank after trimming.
				If Trim(cnt11.Fields("s_wift").Value & "") <> "" Then
					TranStr = "<HeadOfIncome>" & cnt11.Fields("s_wift").Value & "" & "</HeadOfIncome>"
					sFile.WriteLine(TranStr)
				End If
				' The carried-forward amount is brought-forward plus deducted minus claimed. For
				' example, Circle 1000, bank_amt 500 and last_amt 1200 give 300.
				TranStr = "<AmtCarriedFwd>" & (Val(cnt11.Fields("Circle").Value & "") + Val(cnt11.Fields("bank_amt").Value & "") - Val(cnt11.Fields("last_amt").Value & "")) & "</AmtCarriedFwd>"
				sFile.WriteLine(TranStr)
				TranStr = "</TDS3onOthThanSalDtls>"
				sFile.WriteLine(TranStr)
				cnt11.MoveNext()
			End While
			' The total is the sum of last_amt over all rows written; for example, claims of 1200
			' and 800 give 2000.
			TranStr = "<TotalTDS3OnOthThanSal>" & TotalAmt & "</TotalTDS3OnOthThanSal>"
			sFile.WriteLine(TranStr)
			TranStr = "</ScheduleTDS3>"
			sFile.WriteLine(TranStr)
		End If
		' When no rows match, no ScheduleTDS3 element is written at all, but the recordset and
		' writer are still closed.
		cnt11.Close()
		sFile.Close()
		Exit Sub
	End Sub
End Class

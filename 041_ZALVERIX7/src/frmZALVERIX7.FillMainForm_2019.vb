' Builds the return's XML for the 2019 layout. clsMain loads each schedule into the shared DataSet
' ds, ds is written to ClientPath, and then a fixed sequence of tag-range calls and hand-written
' fragments assembles the output. Year checks on the first four characters of GlYear choose the
' schedule variants. OTH_OTH and FillTDS_3_2019 append their XML straight to ClientPath & "_Dup",
' so their place in FillMainForm_2019's call sequence decides where their elements appear. For
' years from 2015, an external helper computes a digest, which is then patched into ClientPath
' line by line through a temporary _Dup copy.
Option Explicit On

Imports System
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX7
	Inherits System.Windows.Forms.Form

	Private Sub FillMainForm_2019()
		Fill_SCH_CHK("SCH_GEN2")

		' Each Details call fills its own part of ds, and all of them must run before the WriteXml
		' call below, because ds is written out only once.
		Dim obj_ZALVERIX7 As clsMain = New clsMain
		obj_ZALVERIX7.CreationInfo_Details(ds)
		obj_ZALVERIX7.Form_ZALVERIX6_Details(ds)
		obj_ZALVERIX7.PartA_GEN1_Details(ds)
		obj_ZALVERIX7.PartA_GEN2_Details(ds)
		obj_ZALVERIX7.ScheduleBA_Details(ds)
		obj_ZALVERIX7.Verification_Details(ds)
		' Val of the first four characters turns "2016-17" into 2016, so that year uses
		' ScheduleHP_Details while 2017-18 onward uses the _2017 variant; the same test gates
		' every year-dependent branch below.
		If (Val(Mid$(GlYear, 1, 4)) < 2017) Then
			obj_ZALVERIX7.ScheduleHP_Details(ds)
		Else
			obj_ZALVERIX7.ScheduleHP_Details_2017(ds)
		End If
		obj_ZALVERIX7.ScheduleOS_Details(ds)
		obj_ZALVERIX7.CorpScheduleBP_Details(ds)
		obj_ZALVERIX7.ScheduleCYLA_Details(ds)
		obj_ZALVERIX7.ScheduleSI_Details(ds)
		obj_ZALVERIX7.ScheduleIT_Details(ds)
		obj_ZALVERIX7.ScheduleTCS_Details(ds)
		obj_ZALVERIX7.ScheduleFA_Details(ds)
		obj_ZALVERIX7.PartB_TI_Details(ds)
		obj_ZALVERIX7.PartB_TTI_Details_2012(ds)


		ds.WriteXml(ClientPath)
		RemoveRows_Xml()
		EditXmlFile()
		'Start of PartA_GEN1 
		edfunGeneral_2("<AssesseeName>", "</AssesseeName>", False)
		edfunGeneral_1("<PAN")
		edfunGeneral_2("<Address>", "</PinCode>", False)
		edfunGeneral_2("<Phone>", "</Phone>", False)
		If (Val(Mid$(GlYear, 1, 4)) >= 2018) Then
			' CountryCodeMobile is copied only for 2018 and later years.
			edfunGeneral_1("<CountryCodeMobile>")
		End If
		edfunGeneral_1("<MobileNo>")
		edfunGeneral_1("<EmailAddress>")
		edfunGeneral_1("</Address>")
		edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
		If (Val(Mid$(GlYear, 1, 4)) >= 2016) Then
			edfunGeneral_1("</SubStatus>")
		End If
		edfunGeneral_1("</OrgFirmInfo>")
		edfunGeneral_1("<ProjectOrInstDtlsFlg>")
		Fill_SCH("SCH_PROJ")
		Fill_SCH("ITREG")
		edfunGeneral_1("<FilingStatus>")
		edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>", False)
		edfunGeneral_1("SecExemptionClaimed")
		' The two checks are independent: a revised return ("R") adds the range up to
		' OrigRetFiledDate, section "14" adds the range up to NoticeDateUnderSec, and both ranges
		' are copied when both conditions hold.
		If GLRetType = "R" Then
			edfunGeneral_2("<UniqueNumNoticeUs>", "</OrigRetFiledDate>", False)
		End If
		If TempRetSec = "14" Then
			edfunGeneral_2("<UniqueNumNoticeUs>", "</NoticeDateUnderSec>", False)
		End If
		edfunGeneral_2("<ResidentialStatus>", "</HeldUnlistedEqShrPrYrFlg>", False)
		edfunGeneral_1("</FilingStatus>")
		' Before 2014, SCH_PROJ is filled a second time here, after FilingStatus, in addition to
		' the unconditional fill above.
		If (Val(Mid$(GlYear, 1, 4)) < 2014) Then
			Fill_SCH("SCH_PROJ")
		End If
		edfunGeneral_1("</PartA_GEN1>")
		'End  of PartA_GEN1

		' Start of PartA_GEN2
		edfunGeneral_1("<PartA_GEN2 >")
		Fill_SCH("SCH_GEN2")
		If (Val(Mid$(GlYear, 1, 4)) >= 2017) Then
			edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
		End If
		edfunGeneral_2("<LiableSec44ABflg>", "</LiableSec44ABflg>", False)
		edfunGeneral_2("<AuditDetails>", "</AuditDetails>", False)
		If (Val(Mid$(GlYear, 1, 4)) >= 2017) Then
			edfunGeneral_2("<LiableAnyOthThnINTActflg>", "</LiableAnyOthThnINTActflg>", False)
		End If
		edfunGeneral_1("</PartA_GEN2>")
		'End of PartA_GEN2

		Fill_SCH("SCH_I")
		Fill_SCH("SCH_J")
		Fill_SCH("SCH_K")
		Fill_SCH("SCH_LA")
		Fill_SCH("SCH_ELE")
		Fill_VC_2014()
		Fill_SCH("N12_R")
		Fill_SCH("SCH_7_IE")

		edfunGeneral_1("<ScheduleHP >")
		If (Val(Mid$(GlYear, 1, 4)) < 2017) Then
			edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
		Else
			edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
		End If

		edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
		edfunGeneral_1("</ScheduleHP>")

		edfunGeneral_1("<ScheduleOS >")
		edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)
		' OTH_OTH appends the OthersInc breakup between the AnyOtherIncome and
		' IncChargeableSpecialRates ranges, and writes nothing at all when GLOthInc is empty.
		OTH_OTH() 'Seperately coded, This is repeated condition
		edfunGeneral_2("<IncChargeableSpecialRates>", "</PassThrIncOSChrgblSplRate>", False)
		edfunGeneral_2("<Deductions>", "</Deductions>", False)
		edfunGeneral_1("</AmtNotDeductibleUs58>")
		edfunGeneral_1("</ProfitChargTaxUs59>")
		edfunGeneral_1("</BalanceNoRaceHorse>")
		edfunGeneral_1("</IncOthThanOwnRaceHorse>")
		edfunGeneral_1("<TotOthSrcNoRaceHorse>")
		edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
		edfunGeneral_1("<IncChargeableFrmOthSrc>")
		edfunGeneral_1("</ScheduleOS>")


		Fill_SCH("SCH_OA")
		' The CorpScheduleBP block is emitted only when GLPGBP is True; otherwise the output goes
		' from SCH_OA straight to ScheduleCYLA.
		If GLPGBP = True Then
			edfunGeneral_1("<CorpScheduleBP >")
			edfunGeneral_2("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>", False)
			edfunGeneral_2("<IncCredPL>", "</IncCredPL>", False)
			edfunGeneral_2("<BalancePLOthThanSpecBus>", "</PLAftAdjDedBusOthThanSpec>", False)
			edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
			edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
			edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>", False)
			edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
			edfunGeneral_1("</BusinessIncOthThanSpec>")

			edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>", False)
			edfunGeneral_New1()
			edfunGeneral_1("</IncChrgUnHdProftGain>")
			edfunGeneral_2("<IncChargbleUs11_4>", "</IncChargbleUs11_4>", False)
			edfunGeneral_1("</CorpScheduleBP>")
		End If
		edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>", False)
		ScheduleFSI()
		ScheduleTR()
		edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>", False)
		edfunGeneral_1("<PartB_TI >")
		Fill_TI_2017_1()
		Fill_TI_2014()
		Fill_TI_2017_2()
		edfunGeneral_2("<TIDeductions>", "</TIDeductions>", False)
		edfunGeneral_2("<TIAdditions>", "</IncChargeableUs11_3>", False)
		Fill_TI_2014_2()
		edfunGeneral_2("<IncChargeableUs12_2>", "</TIAdditions>", False)


		edfunGeneral_1("<IncChargeableUs11_4>")
		Fill_TI_2018()
		edfunGeneral_2("<TotExemptionUs10_21to29>", "</ExemptionUs13_B>", False)
		edfunGeneral_1("<IncomeFromHP>")
		edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)
		edfunGeneral_1("<CapGain>")
		edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)
		edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
		edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>", False)
		edfunGeneral_2("</CapGain>", "</IncFromOS>", False)
		edfunGeneral_2("<TotIncNotPart7And11Abv>", "<IncChrgbleMaxMarginalRates>", False)
		edfunGeneral_1("</PartB_TI>")

		edfunGeneral_1("<PartB_TTI >")
		edfunGeneral_1("<ComputationOfTaxLiability>")
		edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
		edfunGeneral_1("<Surcharge25ofSI>")
		edfunGeneral_2("<SurchargeOnTaxPayable>", "</GrossTaxLiability>", False)
		edfunGeneral_2("<TaxRelief>", "</TaxRelief>", False)
		edfunGeneral_1("<NetTaxLiability>")
		edfunGeneral_2("<IntrstPay>", "</IntrstPay>", False)
		edfunGeneral_1("<AggregateTaxInterestLiability>")
		edfunGeneral_1("</ComputationOfTaxLiability>")
		edfunGeneral_1("<TaxPaid>")
		edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>", False)
		edfunGeneral_BAL("</BalTaxPayable>")
		edfunGeneral_1("</TaxPaid>")
		Fill_TTI_2014_1()
		edfunGeneral_1("</PartB_TTI>")

		edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")
		FillTDS2019()
		' FillTDS_3_2019 writes ScheduleTDS3 only when sale-of-property TDS rows exist, so
		' ScheduleTCS can follow the FillTDS2019 output directly.
		FillTDS_3_2019()
		edfunGeneral_1("<ScheduleTCS >")

		' There are three TCS layouts: years before 2014 use edfunGeneral_TDS2 with 2, 2018 onward
		' use edfunGeneral_TCS2018, and 2014 through 2017 use edfunGeneral_TCS2014.
		If (Val(Mid$(GlYear, 1, 4)) < 2014) Then
			edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
		ElseIf (Val(Mid$(GlYear, 1, 4)) >= 2018) Then
			edfunGeneral_TCS2018("<TCSDetails>", "</TCSDetails>")
		Else
			edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
		End If
		' TotalSchTCS is added only from 2015 and only for a positive TCS_2015, so a zero total
		' omits the element.
		If (Val(Mid$(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0) Then
			ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
		End If
		edfunGeneral_1("</ScheduleTCS>")

		edfunGeneral_1("<Verification >")
		edfunGeneral_2("<Declaration>", "</Declaration>", False)
		edfunGeneral_1("<Place>")
		edfunGeneral_1("</Verification>")
		edfunGeneral_2("</ZALVERIX7>", "</ZALVERIX>", True)


		' This is an exact string compare, unlike the numeric year checks: only "2013-14" takes
		' the 2013 variant, and every other year, earlier ones included, uses the 2014 one.
		If GlYear = "2013-14" Then
			edfunGeneral_ZALVERIX_2013()
		Else
			edfunGeneral_ZALVERIX_2014()
		End If
		edfunGeneral_ZALVERIX1()
		edfunGeneral_PIN()
		Remarks()
		Dim Digest As String
		' "-" matches the placeholder text in the Digest element that is replaced below; before
		' 2015, or when the helper executable is absent, the file keeps "-".
		Digest = "-"
		If Val(Mid$(GlYear, 1, 4)) >= 2015 Then
			Dim fiEXE As FileInfo
			' The helper must sit in the application's startup folder; if it is missing, the user
			' is told to update and ClientPath is left unpatched.
			fiEXE = New System.IO.FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
			If fiEXE.Exists = True Then
				Dim Anyresult As Process
				' Each year from 2015 passes its own caret-separated argument of the form
				' code^ClientPath^key, and 2020 and later share the last one.
				If Val(Mid$(GlYear, 1, 4)) = 2015 Then
					'Newly Getting Digest
					Anyresult = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^YOUR_DIGEST_KEY_2015")
				ElseIf Val(Mid$(GlYear, 1, 4)) = 2016 Then
					Anyresult = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^YOUR_DIGEST_KEY_2016")

				ElseIf Val(Mid$(GlYear, 1, 4)) = 2017 Then
					Anyresult = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^YOUR_DIGEST_KEY_2017")

				ElseIf Val(Mid$(GlYear, 1, 4)) = 2018 Then
					Anyresult = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^YOUR_DIGEST_KEY_2018")

				ElseIf Val(Mid$(GlYear, 1, 4)) = 2019 Then
					Anyresult = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^YOUR_DIGEST_KEY_2019")
				ElseIf Val(Mid$(GlYear, 1, 4)) >= 2020 Then
					Anyresult = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1645^" & ClientPath & "^YOUR_DIGEST_KEY_2020")
				End If

				' Polls until the helper process exits, blocking this thread, because the INI
				' value is read immediately afterwards.
				Do Until Anyresult.HasExited = True

				Loop

				Dim objIniFile As New clsIniFile()
				objIniFile.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"

				' The value is looked up in section ZALVERIX under ClientPath with all spaces
				' removed, and every "###1234###" in it becomes "=", so a stored "abc###1234###"
				' reads as "abc=".
				Digest = Replace(objIniFile.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
				objIniFile = Nothing

				' fs here is the form-level field, not a local variable.
				fs = New FileStream(ClientPath, FileMode.Open)
				' FileMode.Create truncates any existing _Dup file before the patched copy is
				' written.
				Dim fsDup = New FileStream(ClientPath & "_Dup", FileMode.Create)
				Dim sWriterDup As New StreamWriter(fsDup)
				Dim sReader As StreamReader = New StreamReader(fs)
				Dim sLine As String
				Do While sReader.Peek() > -1
					sLine = sReader.ReadLine
					' When RefuseXML is True, lines are copied unchanged and the digest stays "-".
					If RefuseXML = False Then
						sLine = Replace(sLine, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & Digest & "</ZALVERIXForm:Digest>")
					End If
					sWriterDup.WriteLine(sLine)
				Loop
				sReader.Close()
				sWriterDup.Close()


				' The copy over ClientPath and the delete leave no _Dup file behind.
				Dim filInfo2 As FileInfo = New FileInfo(ClientPath & "_Dup")
				Dim copyInfo As FileInfo
				copyInfo = filInfo2.CopyTo(ClientPath, True)
				filInfo2.Delete()
			Else
				MsgBox("Please update the software to generate the return")
			End If
		End If


	End Sub

	''' <summary>
	''' Appends fixed DividendIncUs115BBDA and IncFrmLottery blocks to the _Dup file. Every
	''' date-range bucket is zero except the final lottery bucket, which carries LOTTInc.
	''' </summary>
	Private Sub OTH_NewLast()
		Dim fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sWriter As New StreamWriter(fs)
		Dim a As String
		a = ""

		'Last Column
		sWriter.WriteLine("<DividendIncUs115BBDA>")
		sWriter.WriteLine("<DateRange>")
		sWriter.WriteLine("<Upto15Of6>0</Upto15Of6>")
		sWriter.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")
		sWriter.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
		sWriter.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
		sWriter.WriteLine("<Up16Of3To31Of3>0</Up16Of3To31Of3>")
		sWriter.WriteLine("</DateRange>")
		sWriter.WriteLine("</DividendIncUs115BBDA>")
		sWriter.WriteLine("<IncFrmLottery>")
		sWriter.WriteLine("<DateRange>")
		sWriter.WriteLine("<Upto15Of6>0</Upto15Of6>")
		sWriter.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")
		sWriter.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")
		sWriter.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
		sWriter.WriteLine("<Up16Of3To31Of3>" & LOTTInc & "</Up16Of3To31Of3>")
		sWriter.WriteLine("</DateRange>")
		sWriter.WriteLine("</IncFrmLottery>")
		'End Of Last Column

		sWriter.Close()
	End Sub

	''' <summary>
	''' Parses GLOthInc as '#'-separated entries of the form 'nature^amount': for example,
	''' "Rent^1200#Fees^300#" yields two OthersIncDtls elements, and the empty piece after the
	''' trailing '#' is skipped.
	''' </summary>
	Private Sub OTH_OTH()
		If GLOthInc = "" Then
			Exit Sub
		End If
		Dim data() As String
		Dim InsideData() As String
		data = Split(GLOthInc, "#")
		Dim fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sWriter As New StreamWriter(fs)
		Dim a As String
		a = ""

		sWriter.WriteLine("<OthersInc>")

		'Middle of Breakup

		For i = 0 To UBound(data)
			If data(i) <> "" And data(i) <> "#" Then
				InsideData = Split(data(i), "^")

				sWriter.WriteLine("<OthersIncDtls>")
				' The nature text goes through SecurityElement.Escape so that &, <, > and quotes
				' cannot break the XML; the amount is written as it stands.
				sWriter.WriteLine("<OthNatOfInc>" & System.Security.SecurityElement.Escape(InsideData(0)) & "</OthNatOfInc>")
				sWriter.WriteLine("<OthAmount>" & InsideData(1) & "</OthAmount>")
				sWriter.WriteLine("</OthersIncDtls>")
			End If

		Next

		sWriter.WriteLine("</OthersInc>")
		sWriter.Close()
	End Sub

	''' <summary>
	''' Emits ScheduleTDS3 for TDS rows of the current Glcode whose nature is 'Sale of Property',
	''' with one TDS3onOthThanSalDtls element per row followed by the total of claimed amounts.
	''' </summary>
	Private Sub FillTDS_3_2019()
		Dim fs = New FileStream(ClientPath & "_Dup", FileMode.Append)
		Dim sWriter As New StreamWriter(fs)
		Dim a As String
		a = ""
		Dim Total As Double = 0
		Dim rsTemp As Recordset
		rsTemp = New Recordset
		' A client-side cursor gives an accurate RecordCount for the check below; when no rows
		' match, nothing is written, not even the wrapper element.
		rsTemp.CursorLocation = CursorLocationEnum.adUseClient
		' Fields are concatenated with '' before val so that Null columns count as zero, and a row
		' qualifies when either bank_amt or circle is nonzero; single quotes in Glcode are doubled
		' to keep the SQL literal intact.
		rsTemp.Open("select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0')" _
		 & " and code = '" & Replace(Trim(Glcode), "'", "''") & "' and D_type = 'TDS'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		If rsTemp.RecordCount > 0 Then
			a = "<ScheduleTDS3>"
			sWriter.WriteLine(a)
			rsTemp.MoveFirst()
			Do While Not rsTemp.EOF
				a = "<TDS3onOthThanSalDtls>"
				sWriter.WriteLine(a)
				a = "<TDSCreditName>S</TDSCreditName>"
				sWriter.WriteLine(a)
				' The PAN element is filled from the tan column.
				a = "<PANOfBuyerTenant>" & rsTemp.Fields("tan").Value & "</PANOfBuyerTenant>"
				sWriter.WriteLine(a)
				' Brought-forward details appear only when Circle is positive, and the deduction
				' year is then taken from the year field.
				If Val(rsTemp.Fields("Circle").Value & "") > 0 Then
					a = "<DeductedYr>" & rsTemp.Fields("year").Value & "" & "</DeductedYr>"
					sWriter.WriteLine(a)
					a = "<BroughtFwdTDSAmt>" & Val(rsTemp.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
					sWriter.WriteLine(a)
				End If

				'StartTDSCreditDtls
				a = "<TaxDeductCreditDtls>"
				sWriter.WriteLine(a)
				If Val(rsTemp.Fields("bank_amt").Value & "") > 0 Then
					a = "<TaxDeductedOwnHands>" & Val(rsTemp.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
					sWriter.WriteLine(a)
				End If
				a = "<TaxClaimedOwnHands>" & Val(rsTemp.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
				sWriter.WriteLine(a)
				' Total sums last_amt over every row and is written after the loop as
				' TotalTDS3OnOthThanSal.
				Total += Val(rsTemp.Fields("last_amt").Value & "")
				a = "</TaxDeductCreditDtls>"
				sWriter.WriteLine(a)
				'EndTDSCreditDtls

				a = "<GrossAmount>" & Val(rsTemp.Fields("amt_recd").Value & "") & "</GrossAmount>"
				sWriter.WriteLine(a)
				If Trim(rsTemp.Fields("s_wift").Value & "") <> "" Then
					a = "<HeadOfIncome>" & rsTemp.Fields("s_wift").Value & "" & "</HeadOfIncome>"
					sWriter.WriteLine(a)
				End If


				' + and - bind tighter than &, so the amount is computed before concatenation:
				' Circle 1000, bank_amt 500 and last_amt 1200 give 300.
				a = "<AmtCarriedFwd>" & Val(rsTemp.Fields("Circle").Value & "") + Val(rsTemp.Fields("bank_amt").Value & "") - Val(rsTemp.Fields("last_amt").Value & "") & "</AmtCarriedFwd>"
				sWriter.WriteLine(a)

				a = "</TDS3onOthThanSalDtls>"
				sWriter.WriteLine(a)

				rsTemp.MoveNext()
			Loop
			a = "<TotalTDS3OnOthThanSal>" & Total & "</TotalTDS3OnOthThanSal>"
			sWriter.WriteLine(a)
			a = "</ScheduleTDS3>"
			sWriter.WriteLine(a)
		End If
		rsTemp.Close()
		' Closing the writer flushes it and closes the appended stream; because every helper opens
		' _Dup in Append mode, earlier content is kept.
		sWriter.Close()
	End Sub
End Class

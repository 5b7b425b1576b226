' Builds an XML return file for the assessment year held in GlYear. A clsMain object first fills
' the shared dataset ds table by table, and the dataset is written to ClientPath. A long, fixed
' sequence of edfunGeneral and schedule helper calls then follows. Each call is passed tag text,
' and the order of the calls sets the order of the sections in the output. The first four
' characters of GlYear, compared as a number, pick which sections and which variants appear. For
' years 2015 and later, an external helper computes a digest, which is read back from an INI file
' and patched into the finished file.
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX5
	Inherits System.Windows.Forms.Form

#Region "XML"
	''' <summary>
	''' Works through the shared members ds, ClientPath, GlYear, Glcode, con, fs and TempRetFileSec.
	''' It has no parameters and no return value.
	''' </summary>
	Private Sub FillMainForm2019()

		' Every _Details call below receives the same ds, so each one adds its own tables before
		' the single WriteXml call further down. The calls run in schedule order.
		Dim Obj As New clsMain
		Obj.CreationInfo_Details(ds)
		Obj.Form_ZALVERIX5_Details(ds)
		Obj.PartA_GEN1_Details(ds)
		Obj.PartA_GEN2_Details(ds)
		Obj.PartB_QD_Details(ds)
		Obj.ScheduleVIA_Details(ds)
		Obj.PartB_TI_Details(ds)
		Obj.PartB_TTI_Details(ds)
		Obj.Verification_Details(ds)
		Obj.ScheduleBA_Details(ds)
		' Val(Mid(GlYear, 1, 4)) takes the leading year, so "2019-20" gives 2019. If those four
		' characters are not numeric, Val returns 0, and every "< year" branch in this method is
		' taken.
		If Val(Mid(GlYear, 1, 4)) < 2017 Then
			Obj.ScheduleHP_Details(ds)
		Else
			Obj.ScheduleHP_Details_2017(ds)
		End If
		Obj.CorpScheduleBP_Details(ds)
		Obj.ScheduleDPM_Details(ds)
		Obj.ScheduleDOA_Details(ds)
		Obj.ScheduleDEP_Details(ds)
		Obj.ScheduleDCG_Details(ds)
		Obj.ScheduleESR_Details(ds)
		' The capital-gain tables are added here only for 2013 and earlier. From 2014, no CG
		' details are added at this stage.
		If Val(Mid(GlYear, 1, 4)) = 2013 Then
			Obj.ScheduleCGDetails_2013(ds)
		ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
			Obj.ScheduleCG_Details(ds)
		End If
		Obj.ScheduleOS_Details(ds)

		Obj.ScheduleCYLA_Details(ds)
		Obj.ScheduleBFLA_Details(ds)
		' Carried-forward losses use this routine only before 2020. From 2020,
		' ScheduleCFL_Details_2020 is called later, after the schedule sections are written.
		If Val(Mid(GlYear, 1, 4)) < 2020 Then
			Obj.ScheduleCFL_Details_2019(ds)
		End If

		If Val(Mid(GlYear, 1, 4)) < 2012 Then
			Obj.Schedule80G_Details(ds)
		Else
			Obj.Schedule80G_Details_2012(ds)
		End If
		Obj.Schedule80_IA_Details(ds)
		If Val(Mid(GlYear, 1, 4)) < 2014 Then
			Obj.Schedule80_IB_Details(ds)
		End If
		Obj.Schedule80_IC_Details(ds)
		Obj.ScheduleSTTC_Details(ds)
		Obj.ScheduleSI_Details_2019(ds)
		Obj.ScheduleEI_Details(ds)
		Obj.ScheduleFBI_Details(ds)

		Obj.ScheduleFB_Details(ds)
		Obj.ScheduleIT_Details(ds)
		Obj.ScheduleTCS_Details(ds)
		Obj.ScheduleFBT_Details(ds)
		' Before 2012, none of these three run. From 2012 to 2016, UD and FA run. From 2017, TR1
		' is added ahead of them.
		If Val(Mid(GlYear, 1, 4)) >= 2012 Then
			If Val(Mid(GlYear, 1, 4)) >= 2017 Then
				Obj.ScheduleTR1_Details(ds)
			End If
			Obj.ScheduleUD(ds)
			Obj.ScheduleFA_Details(ds)
		End If
		' The dataset is written out to ClientPath here, once all the _Details calls have filled
		' it.
		ds.WriteXml(ClientPath)

		' The digest starts as "-" to match the "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" text that is
		' searched for later. If the helper step is skipped, that "-" stays in the file.
		Dim K As Process, _strManualTotalDigest As String = "-"
		RemoveRows_Xml()
		EditXmlFile()

		' edfunGeneral_1 is given one tag, and edfunGeneral_2 a start tag and an end tag. The two
		' tags in a pair need not belong to the same element, as with "<Address>" and "</PinCode>"
		' just below.
		edfunGeneral_2("<AssesseeName>", "</AssesseeName>")   ' Not Edited
		edfunGeneral_1("<PAN")   ' Not Edited
		edfunGeneral_1("<LLPINissuedByMCA")   ' Not Edited
		edfunGeneral_2("<Address>", "</PinCode>") 'Not Edited
		edfunGeneral_2("<Phone>", "</Phone>")   ' Not Edited
		' Contact fields are gated by year: CountryCodeMobile from 2018, MobileNo from 2011, and
		' EmailAddress in every year.
		If Val(Mid(GlYear, 1, 4)) >= 2018 Then
			edfunGeneral_1("<CountryCodeMobile>")
		End If
		If Val(Mid(GlYear, 1, 4)) >= 2011 Then
			edfunGeneral_1("<MobileNo>")   ' Not Edited
		End If
		edfunGeneral_1("<EmailAddress>")   ' Not Edited
		edfunGeneral_1("</Address>")   ' Not Edited
		edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>")  ' Not Edited
		If Val(Mid(GlYear, 1, 4)) >= 2016 Then
			edfunGeneral_1("<SubStatus>")
		End If
		edfunGeneral_1("</OrgFirmInfo>")
		edfunGeneral_1("<FilingStatus>")   ' Not Edited
		edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>")   ' Not Edited
		edfunGeneral_2("<BusinessTrustFlag>", "</InvstmntFundRefrdSec115UB>")   ' Not Edited
		Rev_2019()
		edfunGeneral_1("<ResidentialStatus>")   ' Not Edited
		edfunGeneral_2("<ForeignExchangeFlag>", "</FiiFpiFlag>")   ' Not Edited
		edfunGeneral_1("<SebiRegnNo>")   ' Not Edited
		edfunGeneral_1("<AsseseeRepFlg>")
		edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>")   ' Not Edited
		edfunGeneral_1("<PartnerInFirmFlg>")   ' Not Edited
		Fill_SCH("SCH_UnLstEShPY")
		edfunGeneral_1("</FilingStatus>")   ' Not Edited
		edfunGeneral_1("</PartA_GEN1>")   ' Not Edited
		' Section openings are passed with a space before ">", as in "<PartA_GEN2 >" and
		' "<ScheduleHP >", while inner tags are not. New calls should follow the same spelling.
		edfunGeneral_2("<PartA_GEN2 >", "</LiableSec44ABflg>")   ' Not Edited
		edfunGeneral_1("<AuditedByAccountantFlg>")   ' Not Edited
		edfunGeneral_2("<AuditInfo>", "</AuditInfo>")   ' Not Edited
		edfunGeneral_2("<RepSec92EFlag>", "</RepSec92EFlag>")   ' Not Edited
		edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>")   ' Not Edited
		If Val(Mid(GlYear, 1, 4)) >= 2017 Then
			Fill92E()
		End If
		edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>")   ' Not Edited
		ADDOthAudit()
		edfunGeneral_1("</PrevYrMemPartChange>")   ' Not Edited
		' There are three partner-information variants: before 2014, exactly 2014, and 2015
		' onward.
		If Val(Mid(GlYear, 1, 4)) < 2014 Then
			edfunGeneral_Part("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
		ElseIf Val(Mid(GlYear, 1, 4)) = 2014 Then
			edfunGeneral_Part_2014("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
		Else
			edfunGeneral_Part_2015("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
		End If
		edfunGeneral_2("<NatOfBus>", "</NatOfBus>")   ' Not Edited
		edfunGeneral_1("</PartA_GEN2>")   ' Not Edited


		' A return section of "21" adds FillUp_Ret1 here and FillUp_Ret2 before Verification. It
		' also selects the _2014_Update final pass for years after 2013-14.
		If TempRetFileSec = "21" Then
			FillUp_Ret1()
		End If
		' These literal lines and F_BSXML("BAL") together make up the PARTA_BS element. The
		' closing </NoBooksOfAccBS> written here pairs with whatever F_BSXML writes.
		edfunGeneral_WL("   <PARTA_BS >")
		edfunGeneral_WL("       <FundSrc>")
		F_BSXML("BAL")
		edfunGeneral_WL("       </NoBooksOfAccBS>")
		edfunGeneral_WL("   </PARTA_BS>")
		If Val(Mid(GlYear, 1, 4)) >= 2014 Then
			' These four updates renumber rows 201 to 204 of type OI_5 to 34.1 to 34.4 in the
			' table itself. They run before the PL and OI parts are built below. A second run
			' matches no rows. Replace doubles any single quote in Glcode, so a code A'B is sent
			' as 'A''B'.
			con.Execute("update ret_taxauditnew set pslno=34.1 where pslno = 201 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
			con.Execute("update ret_taxauditnew set pslno=34.2 where pslno = 202 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
			con.Execute("update ret_taxauditnew set pslno=34.3 where pslno = 203 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
			con.Execute("update ret_taxauditnew set pslno=34.4 where pslno = 204 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
		End If

		' The PL part is opened by F_BSXML_2019("PL"). It is closed by the literal </PARTA_PL>
		' after the special-activity figures.
		F_BSXML_2019("PL")
		Dim rsSpecActv As New Recordset
		rsSpecActv.CursorLocation = CursorLocationEnum.adUseClient
		' A client-side cursor, opened static with optimistic
		' locking, so RecordCount is an exact count.
		rsSpecActv.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SPEC19'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
		' With no SPEC19 row, only turnover and net income are written, both as 0. With rows, only
		' the first record's txt1 to txt4 are used, because the cursor is not moved after Open.
		If rsSpecActv.RecordCount = 0 Then
			edfunGeneral_WL("<TurnverFrmSpecActivity>0</TurnverFrmSpecActivity>")
			edfunGeneral_WL("<NetIncomeFrmSpecActivity>0</NetIncomeFrmSpecActivity>")
		Else
			edfunGeneral_WL("<TurnverFrmSpecActivity>" & rsSpecActv.Fields("txt1").Value & "" & "</TurnverFrmSpecActivity>")
			edfunGeneral_WL("<GrossProfit>" & rsSpecActv.Fields("txt2").Value & "" & "</GrossProfit>")
			edfunGeneral_WL("<Expenditure>" & rsSpecActv.Fields("txt3").Value & "" & "</Expenditure>")
			edfunGeneral_WL("<NetIncomeFrmSpecActivity>" & rsSpecActv.Fields("txt4").Value & "" & "</NetIncomeFrmSpecActivity>")
		End If
		rsSpecActv.Close()
		edfunGeneral_WL("   </PARTA_PL>")
		edfunGeneral_WL("   <PARTA_OI >")
		F_BSXML("OI") '------- sub tags
		' OI14A is checked right after F_BSXML("OI"). When it is False, a zero-valued
		' AmountOfExpDisAllwUs14A is written so that the element is present.
		If OI14A = False Then
			edfunGeneral_WL("<AmountOfExpDisAllwUs14A>" & "0" & "</AmountOfExpDisAllwUs14A>")
		End If
		If Val(Mid(GlYear, 1, 4)) >= 2020 Then
			edfunGeneral_WL("<ScheduleTPSAFlg>N</ScheduleTPSAFlg>")
		End If
		edfunGeneral_WL("   </PARTA_OI>")
		' From 2018, for a manufacturing assessee, the QD range is split at <ManfactrConcern> so
		' that ADDManu's output lands between the two halves. Otherwise the whole PARTA_QD range
		' is passed in one call.
		If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu = True Then
			edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>")
			ADDManu()
			edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>")
		Else
			edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>")
		End If   ' NOT EDITED
		edfunGeneral_1("<ScheduleHP >")   ' Not Edited.
		edfunGeneral_H_2019("<PropertyDetails>", "</PropertyDetails>")   ' Not Edited
		edfunGeneral_1("</TotalIncomeChargeableUnHP>")   ' Not Edited.
		edfunGeneral_1("</ScheduleHP>")   ' Not Edited.
		edfunGeneral_1("<CorpScheduleBP >")   ' Not Edited.
		edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>")   ' Not Edited.
		edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>")   ' Not Edited
		' The business-schedule calls below must keep their order. Each start and end tag
		' continues from the previous one, ending at </CorpScheduleBP>.
		Fill_Bus_2019()	  ' Not Edited.
		edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>")   ' Not Edited.
		edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>")   ' Not Edited.
		edfunGeneral_2("<OthExempInc>", "</TotExempInc>")   ' Not Edited.
		edfunGeneral_1("</IncCredPL>")   ' Not Edited.
		edfunGeneral_1("<BalancePLOthThanSpecBus>")  ' Not Edited.
		edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>")	  ' Not Edited.
		edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>")	  ' Not Edited.
		edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>")   ' Not Edited.
		edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>")   ' Not Edited.
		edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>")   ' Not Edited.
		edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>")   ' Not Edited.
		edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>")   ' Not Edited.
		edfunGeneral_1("</ProfitLossBfrDeductUs10s>")   ' Not Edited.
		edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>")	 ' Not Edited.
		edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>")	  ' Not Edited.
		edfunGeneral_2("<ChrgblIncUndrRule7>", "</BalIncDeemedFrmAgri>")   ' Not Edited.
		edfunGeneral_1("</BusinessIncOthThanSpec>")   ' Not Edited.
		edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>")   ' Not Edited.
		edfunGeneral_New1()   ' New Code Added
		edfunGeneral_1("</IncChrgUnHdProftGain>") 'Not Edited
		FillBusLoss_2014()
		edfunGeneral_1("</CorpScheduleBP>")   ' Not Edited.
		edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>")   ' Not Edited.
		edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>")   ' Not Edited
		edfunGeneral_1("<ScheduleDEP >")  ' Not Edited
		edfunGeneral_1("<SummaryFromDeprSch>")  ' Not Edited
		edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>")  ' Not Edited
		edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>")  ' Not Edited
		edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>")  ' Not Edited
		edfunGeneral_1("</SummaryFromDeprSch>")  ' Not Edited
		edfunGeneral_1("</ScheduleDEP>")  ' Not Edited
		edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")	  ' Not Edited
		edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>")   ' Not Edited
		' CapGain_2019 is called in every year, between ScheduleESR and ScheduleOS.
		CapGain_2019()
		edfunGeneral_1("<ScheduleOS >")
		' ScheduleOS is built in pieces. OTH_OTH and OTH_OTHSP are placed after the ranges ending
		' at </AnyOtherIncome> and </OthersGross>, and OTH_NewLast just before the closing tag.
		edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>")
		OTH_OTH()
		edfunGeneral_2("<IncChargeableSpecialRates>", "</OthersGross>")
		OTH_OTHSP()
		edfunGeneral_1("</PassThrIncOSChrgblSplRate>")
		edfunGeneral_2("<Deductions>", "</Deductions>")
		edfunGeneral_1("</AmtNotDeductibleUs58>")
		edfunGeneral_1("</ProfitChargTaxUs59>")
		edfunGeneral_1("</BalanceNoRaceHorse>")
		edfunGeneral_1("</IncOthThanOwnRaceHorse>")
		edfunGeneral_1("<TotOthSrcNoRaceHorse>")
		edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>")
		edfunGeneral_1("<IncChargeableFrmOthSrc>")
		OTH_NewLast()
		edfunGeneral_1("</ScheduleOS>")
		edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>")
		edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
		If Val(Mid(GlYear, 1, 4)) < 2020 Then
			edfunGeneral_CFL("<ScheduleCFL >", "</ScheduleCFL>", False)
		Else
			ScheduleCFL_Details_2020(ds) ' Accelerated depreciation & world wide profit
		End If
		' From 2014, unabsorbed depreciation is placed inside a ZALVERIXScheduleUD wrapper. Its
		' ScheduleUD rows go through edfunGeneral_2_SI.
		If Val(Mid(GlYear, 1, 4)) >= 2014 Then
			edfunGeneral_2("<ZALVERIXScheduleUD >", "</CurAllowBalCFNY>")
			edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>")
			edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>")
			edfunGeneral_1("</ZALVERIXScheduleUD>")
		End If
		If Val(Mid(GlYear, 1, 4)) >= 2016 Then
			ICDS()
		End If

		' Sum10A totals fig_1 across every 10A row of this code, in all groups. An empty field
		' counts as 0 through Val. For example, rows of 100 and 50 give 150.
		Dim rs10A As New Recordset
		Dim SQLstring As String, Sum10A As Double = 0.0

		' The recordset is opened static, so RecordCount is set. When it is 0, the loop is skipped
		' and Sum10A stays 0.
		rs10A.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

		If rs10A.RecordCount > 0 Then
			rs10A.MoveFirst()
			Do While rs10A.EOF = False
				Sum10A = Sum10A + Val(rs10A("fig_1").Value & "")
				rs10A.MoveNext()
			Loop
		End If
		rs10A.Close()

		' Schedule10A is written only when the total is non-zero. TotalDedUs10A carries the full
		' Sum10A, which includes groups other than the five queried below.
		If Val(Sum10A) <> 0 Then
			edfunGeneral_WL("    <Schedule10A >")
			''--256		
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
			edfunGeneral_10GEN2("10A", SQLstring, "<DeductSTP>", "</DeductSTP>")

			''--257   ' Not Edited
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
			edfunGeneral_10GEN2("10A", SQLstring, "<DeductEHTP>", "</DeductEHTP>")

			''--258
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
			edfunGeneral_10GEN2("10A", SQLstring, "<DeductFTZ>", "</DeductFTZ>")

			''--259
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
			edfunGeneral_10GEN2("10A", SQLstring, "<DeductEPZ>", "</DeductEPZ>")

			''--260
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
			edfunGeneral_10GEN2("10A", SQLstring, "<DeductSEZ>", "</DeductSEZ>")

			edfunGeneral_WL("          <TotalDedUs10A>" & Val(Sum10A) & "</TotalDedUs10A>")

			edfunGeneral_WL("    </Schedule10A>")
		End If

		''--10AA
		SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp"
		' The 10AA call runs in every year and queries only the Software Technology Park group.
		edfunGeneral_10GEN("10AA", SQLstring, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")   ' Not Edited

		' Schedules 10B and 10BA are produced only before 2014.
		If Val(Mid(GlYear, 1, 4)) < 2014 Then
			''--261
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"
			edfunGeneral_10GEN("10B", SQLstring, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")   ' Not Edited

			''--262
			SQLstring = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
			edfunGeneral_10GEN("10AB", SQLstring, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")   ' Not Edited
		End If

		''-->>>>>>>>>> All the 80 Sect here

		edfunGeneral_1("<Schedule80G")
		' The four 80G donation categories are written in this order, followed by the four total
		' tags.
		edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
		edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
		edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
		edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
		edfunGeneral_1("<TotalDonationsUs80GCash>")
		edfunGeneral_1("<TotalDonationsUs80GOtherMode>")
		edfunGeneral_1("<TotalDonationsUs80G>")
		edfunGeneral_1("<TotalEligibleDonationsUs80G>")
		edfunGeneral_1("</Schedule80G>")
		' Before 2014, the 80-IA, IB and IC ranges are passed as tag pairs. From 2014, the _2014
		' routines build them instead. Both paths then share the North-East deduction and the
		' closing tags.
		If Val(Mid(GlYear, 1, 4)) < 2014 Then
			edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>")
			edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>")
			edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>")
		Else
			Schedule80IA_2014()
			Schedule80IB_2014()
			Schedule80IC_2014()
		End If
		edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>")
		edfunGeneral_1("</TotSchedule80_IC>")
		edfunGeneral_1("</Schedule80_IC>")
		Fill_SCH("SCH_80P")
		edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>")   ' Not Edited.
		'''' All the 80 Sect Ends here '''''

		'' New Section for Alternate Minimum Tax '''''
		If GLSTATUS = 1 Or GLSTATUS = 5 Or (GLSTATUS = 7 Or GLSTATUS = 4 Or _
			GLSTATUS = 8 Or GLSTATUS = 2 Or GLSTATUS = 6) And Val(Mid(GlYear, 1, 4)) >= 2019 Then
			' In the condition above, And binds tighter than Or. GLSTATUS 1 or 5 enters in any
			' year, while 7, 4, 8, 2 and 6 need 2019 or later. For example, status 1 in 2015
			' enters, but status 4 in 2018 does not.
			edfunGeneral_AMT_2019()
			edfunGeneral_AMTC_2019()
		End If
		'' New Section for Alternate Minimum Tax  Ends here '''''

		edfunGeneral_1("<ScheduleSI >")
		edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>")
		' The special-rate income total tag is added only from 2020.
		If Val(Mid(GlYear, 1, 4)) >= 2020 Then
			edfunGeneral_1("</TotSplRateInc>")
		End If
		edfunGeneral_1("</TotSplRateIncTax>")
		edfunGeneral_1("</ScheduleSI>")

		edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>")   ' Not Edited
		If Val(Mid(GlYear, 1, 4)) >= 2020 Then
			FillSchPTI()
		End If

		' This is called on the form rather than on Obj, and it runs in every year.
		ScheduleFSI_2014_Details(ds)
		edfunGeneral_1("<ScheduleTR1 >")   ' COMPLETELY WORKING
		edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>")   ' COMPLETED
		edfunGeneral_1("<TotalTaxOutsideIndia>")   ' Not Edited.
		edfunGeneral_1("<TotalIncomeOutIndia>")   ' Not Edited.
		edfunGeneral_1("<TotalTaxReliefOutsideIndia>")   ' Not Edited.
		edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")   ' Not Edited.
		edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")   ' Not Edited.
		edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>")   ' Not Edited.
		edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>")   ' Not Edited.
		edfunGeneral_1("<TaxPaidOutsideIndFlg>")   ' Not Edited.
		edfunGeneral_1("</ScheduleTR1>")   ' Not Edited.

		edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>")   ' Not Edited.
		' GenSchDI runs only for exactly 2020. GenGST runs for every year.
		If Val(Mid(GlYear, 1, 4)) = 2020 Then
			GenSchDI()
		End If
		GenGST()

		edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>")   ' Not Edited.
		edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>")   ' Not Edited.
		edfunGeneral_1("<CapGain>")   ' Not Edited.
		edfunGeneral_2("<ShortTerm>", "</ShortTerm>")   ' Not Edited.

		' Before 2012, LongTerm through TotalCapGains is one range. From 2012, they are two
		' separate ranges.
		If Val(Mid(GlYear, 1, 4)) < 2012 Then
			edfunGeneral_2("<LongTerm>", "</TotalCapGains>")

		Else
			edfunGeneral_2("<LongTerm>", "</LongTerm>")
			edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>")
		End If

		edfunGeneral_2("</CapGain>", "</IncFromOS>")   ' Not Edited.
		' There are three total-income layouts: before 2014, 2014 to 2019, and 2020 onward. The
		' later two split the range so that the 10A/10AA, fund and VI-A detail ranges fall in
		' between.
		If Val(Mid(GlYear, 1, 4)) < 2014 Then
			edfunGeneral_2("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>")   ' Not Edited.
		Else
			If Val(Mid(GlYear, 1, 4)) < 2020 Then
				edfunGeneral_2("<TotalTI>", "</DeductionsUnder10Aor10AA>")
				edfunGeneral_2("<IncInvstmntFundRefrd>", "</IncBusTrustRefrd>")
				edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>")
				edfunGeneral_2("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>")
			Else
				edfunGeneral_2("<TotalTI>", "</IncChargeTaxSplRate111A112>")
				edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>")  ' Not Edited.
				edfunGeneral_2("<IncNtFrmngPartOfTotalInc>", "</IncBusTrustRefrd>")
				edfunGeneral_2("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>")  ' Not Edited.
			End If
		End If

		If Val(Mid(GlYear, 1, 4)) >= 2013 Then
			edfunGeneral_2("<DeemedTotIncSec115JC>", "</DeemedTotIncSec115JC>")
		End If
		edfunGeneral_1("</PartB-TI>")   ' Not Edited.
		edfunGeneral_1("<PartB_TTI >")   ' Not Edited.
		edfunGeneral_1("<ComputationOfTaxLiability>")   ' Not Edited.

		' edfunGeneral_New runs from 2012, ahead of TaxPayableOnTI.
		If Val(Mid(GlYear, 1, 4)) >= 2012 Then
			edfunGeneral_New()
		End If
		edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>")   ' Not Edited.
		' Gross tax has three ranges by year: RebateUs88E before 2012, EducationCess for 2012 and
		' 2013, and GrossTaxPayable to TaxPaidUnderCredit from 2014.
		If Val(Mid(GlYear, 1, 4)) < 2012 Then
			edfunGeneral_2("<RebateUs88E>", "</GrossTaxLiability>")   ' Not Edited.
		ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
			edfunGeneral_2("<EducationCess>", "</GrossTaxLiability>")   ' Not Edited.
		Else
			edfunGeneral_2("<GrossTaxPayable>", "</TaxPaidUnderCredit>")
		End If
		edfunGeneral_2("<TaxRelief>", "</TaxRelief>")	' Added
		edfunGeneral_1("<NetTaxLiability>")   ' Not Edited.
		edfunGeneral_2("<IntrstPay>", "</IntrstPay>")   ' Not Edited.
		edfunGeneral_1("<AggregateTaxInterestLiability>")   ' Not Edited.
		edfunGeneral_1("</ComputationOfTaxLiability>")   ' Not Edited.
		edfunGeneral_1("<TaxPaid>")   ' Not Edited.
		edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>")   ' Not Edited.
		edfunGeneral_BAL("</BalTaxPayable>")   ' Not Edited.
		edfunGeneral_1("</TaxPaid>")   ' Not Edited.
		' From 2015, the refund is assembled with bank rows from GenBank_2015. Before 2015, both
		' branches pass the Refund element as one range.
		If Val(Mid(GlYear, 1, 4)) >= 2012 Then
			If Val(Mid(GlYear, 1, 4)) >= 2015 Then
				edfunGeneral_1("<Refund>")   ' Not Edited.
				edfunGeneral_1("<RefundDue>")   ' Not Edited.
				GenBank_2015()   ' Not Edited.
				edfunGeneral_1("</Refund>")   ' Not Edited.
			Else
				edfunGeneral_2("<Refund>", "</Refund>")   ' Not Edited.
			End If
		Else
			edfunGeneral_2("<Refund>", "</Refund>")   ' Not Edited.
		End If
		If Val(Mid(GlYear, 1, 4)) >= 2014 Then
			edfunGeneral_1("<AssetOutsideIndiaFlg>")   ' Not Edited.
		End If

		edfunGeneral_1("</RefundsDue>")   ' Not Edited.
		edfunGeneral_1("</PartB_TTI>")   ' Not Edited.
		edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")   ' Not Edited.
		FillTDS2019()
		FillTDS_3_2019()
		edfunGeneral_1("<ScheduleTCS >")
		edfunGeneral_TCS("<TCSDetails>", "</TCSDetails>")
		' TCS_2015 is read right after edfunGeneral_TCS. The total is added only when it is
		' positive and the year is 2015 or later.
		If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
			ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
		End If
		edfunGeneral_1("</ScheduleTCS>")

		If TempRetFileSec = "21" Then
			FillUp_Ret2()
		End If


		edfunGeneral_1("<Verification >")
		edfunGeneral_2("<Declaration>", "</Declaration>")
		edfunGeneral_2("<Place>", "</Date>")
		edfunGeneral_1("</Verification>")

		' Before 2014 the ZALVERIX5 and ZALVERIX closing tags are copied together. Later years close ZALVERIX5 on
		' its own first.
		If Val(Mid(GlYear, 1, 4)) < 2014 Then
			edfunGeneral_2("</ZALVERIX5>", "</ZALVERIX>", True)
		Else
			edfunGeneral_1("</ZALVERIX5>")
			edfunGeneral_2("</ZALVERIX>", "</ZALVERIX>", True)
		End If

		' These calls come after the closing root tags have been passed.
		CorrTrading()

		Pres_2019()
		NoBooks_2018() 'Head of Income Earned
		NoBooks_2019_Prof()

		If Val(Mid(GlYear, 1, 4)) >= 2020 Then
			'Remaining tags for correction of errors
			Correction2020()
		End If
		'''''''''''''''''''''End Of XML'''''''''''''''''''''''''''''''''''
		If GlYear = "2007-08" Then
			edfunGeneral_ZALVERIX()
		ElseIf GlYear = "2008-09" Then
			edfunGeneral_ZALVERIX_2008()
		ElseIf GlYear = "2009-10" Then
			edfunGeneral_ZALVERIX_2009()
		ElseIf GlYear = "2010-11" Then
			edfunGeneral_ZALVERIX_2010()
		ElseIf GlYear = "2011-12" Then
			edfunGeneral_ZALVERIX_2011()
		ElseIf GlYear = "2012-13" Then
			edfunGeneral_ZALVERIX_2012()
		ElseIf GlYear = "2013-14" Then
			edfunGeneral_ZALVERIX_2013()
		ElseIf TempRetFileSec = "21" Then
			edfunGeneral_ZALVERIX_2014_Update()
		Else
			edfunGeneral_ZALVERIX_2014()
		End If

		' These three steps run for every year, after the year-specific pass.
		edfunGeneral_ZALVERIX1()
		edfunGeneral_PIN()

		Remarks()

		' Only years 2015 and later get a digest. The helper iTAX_ZALVERIX.exe must sit next to the
		' application, and its argument is three parts joined with "^": a code, the return path
		' and a year string.
		If Val(Mid(GlYear, 1, 4)) >= 2015 Then   ' old file
			Dim FI As System.IO.FileInfo = New FileInfo(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe")
			' When the helper is absent, only the message is shown, and no digest is written.
			If FI.Exists Then
				' Each of the years 2015 to 2019 passes its own first part and year string, and
				' 2020 onward shares one. For any four-digit year from 2015, exactly one branch
				' assigns K.
				If Val(Mid(GlYear, 1, 4)) = 2015 Then
					K = System.Diagnostics.Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1526" & "^" & ClientPath & "^" & "YOUR_ZALVERIX_KEY_2015")
				ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
					K = System.Diagnostics.Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1961" & "^" & ClientPath & "^" & "YOUR_ZALVERIX_KEY_2016")
				ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
					K = System.Diagnostics.Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1624" & "^" & ClientPath & "^" & "YOUR_ZALVERIX_KEY_2017")
				ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
					K = System.Diagnostics.Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1405" & "^" & ClientPath & "^" & "YOUR_ZALVERIX_KEY_2018")
				ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
					K = System.Diagnostics.Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1248" & "^" & ClientPath & "^" & "YOUR_ZALVERIX_KEY_2019")
				ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
					K = System.Diagnostics.Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1645" & "^" & ClientPath & "^" & "YOUR_ZALVERIX_KEY_2020")
				End If
				' This polls HasExited until the helper ends, so the INI value is read only after
				' the helper has finished. The calling thread does nothing else while it waits.
				Do While K.HasExited = False
					'Wait For Application.exe to finish

				Loop
				Dim ObjINI As New clsIniFile
				ObjINI.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
				' The helper leaves the digest in TempZALVERIX.ini under section "ZALVERIX", keyed by
				' ClientPath with its spaces removed. In the stored value, "###1234###" stands for
				' "=", and it is turned back here.
				_strManualTotalDigest = Replace(ObjINI.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
				ObjINI = Nothing
				' The rewrite goes to ClientPath & "_Dup". FileMode.Create means a _Dup file left
				' from an earlier run is replaced, not added to.
				fs = New FileStream(ClientPath, FileMode.Open)
				Dim Fout As New FileStream(ClientPath & "_Dup", FileMode.Create)
				Dim sw As New StreamWriter(Fout)
				Dim sr As New StreamReader(fs)
				Dim strarray As String
				' Peek returns -1 at end of file, so every line is copied. The placeholder is
				' matched only when the whole tag sits on one line in exactly this form. Lines
				' without it are copied unchanged.
				While (sr.Peek() > -1)
					strarray = sr.ReadLine()
					strarray = Replace(strarray, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & _strManualTotalDigest & "</ZALVERIXForm:Digest>")
					sw.WriteLine(strarray)
				End While
				' Closing the reader and writer also closes fs and Fout. Both handles are released
				' before CopyTo overwrites ClientPath.
				sr.Close()
				sw.Close()
				Dim FI1 As System.IO.FileInfo = New FileInfo(ClientPath & "_Dup")
				' With overwrite set to True, the _Dup copy replaces the original at ClientPath,
				' and the temporary file is deleted next.
				Dim fi2 As FileInfo = FI1.CopyTo(ClientPath, True)
				'DELETE A FILE FROM HARD DISK.
				FI1.Delete()
			Else
				MsgBox("Please update the software to generate the return", MsgBoxStyle.OkOnly)
			End If
		End If

	End Sub
#End Region

End Class

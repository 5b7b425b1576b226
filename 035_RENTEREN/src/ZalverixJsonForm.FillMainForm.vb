' Builds the XML return file for the selected year in three stages inside one method. First a
' clsMain instance fills the shared dataset ds section by section, and ds is written to ClientPath
' and passed through RemoveRows_Xml and EditXmlFile. Next a long run of tag calls works through
' the return in element order. The year, read from the first four characters of GlYear, decides
' which tags and helper variants apply. Last, year-specific closing routines and Remarks run, and
' from 2015 an external helper supplies a digest that replaces a placeholder in the file at
' ClientPath.
Imports System.IO

Partial Public Class ZalverixJsonForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the form-level ds, GlYear, ClientPath and several flags and totals, and leaves its
    ''' result only in the file at ClientPath. Year tests use Val(Mid(GlYear, 1, 4)): for "2014-15",
    ''' Mid gives "2014" and Val gives 2014. Text with no leading digits gives 0, which takes the
    ''' lowest-year branch of every numeric test.
    ''' </summary>
    Private Sub FillMainForm()

        ' One clsMain instance serves every fill call below, and each call gets the same ds, so
        ' the sections are added to one dataset in this order before it is written out.
        Dim cMain As New clsMain
        '----CREATION INFO SECTION----
        cMain.CreationInfo_Details(ds)
        '----FORM_ZALVERIX4 SECTION----
        cMain.Form_ZALVERIX4_Details(ds)
        '----PART A_GEN1 SECTION----
        cMain.PartA_GEN1_Details(ds)
        '----PART A_GEN2 SECTION----
        cMain.PartA_GEN2_Details(ds)
        '----PART B_QD SECTION----
        cMain.PartB_QD_Details(ds)
        '----Schedule VIA SECTION----
        cMain.ScheduleVIA_Details(ds)
        '----PART B_TI SECTION----
        cMain.PartB_TI_Details(ds)
        '----PARTB_TTI  SECTION----
        cMain.PartB_TTI_Details(ds)
        '----VERIFICATION SECTION----
        cMain.Verification_Details(ds)
        '----TAX RETURN PREPARER SECTION----
        cMain.TRP_Details(ds)
        '-------Schedule S----
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            ' The year gates in this fill stage pair with gates in the rewrite stage. From 2016
            ' the multi-salary fill used here is later emitted through edfunGeneral_SMulti, and
            ' earlier years use edfunGeneral_S.
            cMain.ScheduleS_DetailsMulti(ds)
        Else
            cMain.ScheduleS_Details(ds)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            ' House property uses the 2017 fill from 2017 on. The rewrite stage splits the years
            ' further, with separate property-detail helpers for before 2012, 2012 to 2014, 2015
            ' to 2016, and 2017 onward.
            cMain.ScheduleHP_Details_2017(ds)
        Else
            cMain.ScheduleHP_Details(ds)
        End If
        cMain.ZALVERIX4ScheduleBP_Details(ds)
        cMain.ScheduleDPM_Details(ds)
        cMain.ScheduleDOA_Details(ds)
        cMain.ScheduleDEP_Details(ds)
        cMain.ScheduleDCG_Details(ds)
        cMain.ScheduleESR_Details(ds)
        ' Form 4 capital gains are filled only up to 2013: the base variant before 2013 and the
        ' _2013 variant for 2013. From 2014 neither runs, and for "2014-15" the rewrite stage
        ' calls CapGain_2014 instead.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            cMain.ScheduleCGFor4_Details(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) = 2013 Then
            cMain.ScheduleCGFor4_Details_2013(ds)
        End If
        cMain.ScheduleOS_Details(ds)
        cMain.ScheduleCYLA_Details(ds)
        cMain.ScheduleBFLA_Details(ds)
        ' Only the exact text "2007-08" picks the base carried-forward-loss fill. Every other
        ' value gets the _2008 variant, including a GlYear whose year part is not numeric.
        If GlYear = "2007-08" Then
            cMain.ScheduleCFL_Details(ds)
        Else
            cMain.ScheduleCFL_Details_2008(ds)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' UD data is filled only from 2012, while the UD part of the rewrite stage runs for
            ' every year.
            cMain.ScheduleUD(ds)
        End If
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            ' From 2012 donations use the _2012 fill, which matches the rewrite branch that passes
            ' the four donation groups through edfunGeneral_80_2012.
            cMain.Schedule80G_Details(ds)
        Else
            cMain.Schedule80G_Details_2012(ds)
        End If
        cMain.Schedule80_IA_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' The 80-IB and 80-IC fills stop after 2013. From 2014 the rewrite builds those
            ' schedules through Schedule80IB_2014 and Schedule80IC_2014.
            cMain.Schedule80_IB_Details(ds)
            cMain.Schedule80_IC_Details(ds)
        End If
        cMain.ScheduleSTTR_Details(ds)
        cMain.ScheduleSPI_Details(ds)
        cMain.ScheduleSI_Details(ds)
        cMain.ScheduleIF_Details(ds)
        cMain.ScheduleEI_Details(ds)
        cMain.ScheduleIT_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            ' ScheduleAIR is filled only before 2011, and the rewrite stage emits it under the
            ' same test.
            cMain.ScheduleAIR_Details(ds)
        End If
        cMain.ScheduleTDS1_Details(ds)
        cMain.ScheduleTDS2_Details(ds)
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' TDS3 is filled from 2014, the same year the rewrite starts writing a ScheduleTDS3
            ' block.
            cMain.ScheduleTDS3_Details(ds)
        End If
        cMain.ScheduleTCS_Details(ds)
        '---2012 forms
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' Within the 2012-onward block, foreign source income is filled here only for 2013.
            ' From 2014 the rewrite calls ScheduleFSI_2014_Details on this form with ds, and 2012
            ' gets no FSI section at all.
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                '----Schedule FSI Details ----
                cMain.ScheduleFSI_Details(ds)
            End If
            '----Schedule TR1 Details ----
            cMain.ScheduleTR1_Details(ds)
            '----Foreign Asset Details -----
            cMain.ScheduleFA_Details(ds)
        End If
        '-------2012 forms ends
        '------------------Create XML File------------------------------
        ds.WriteXml(ClientPath)
        '--------------------------------------------------------------------
        '---Call the function to remove the nodes not required with null values
        RemoveRows_Xml()
        '----------- Edit xml file --------------------
        EditXmlFile()
        ' The rewrite stage starts here, once ds has been written to ClientPath and RemoveRows_Xml
        ' and EditXmlFile have run. The calls follow the return's element order, with each opening
        ' tag passed before its matching closing tag, so a new call belongs at the position of its
        ' tags.
        RewriteScheduleSection("<AssesseeName>", "</AssesseeName>", False)
        ' Single tags such as <PAN> go through edfunGeneral_1, and start-to-end spans such as
        ' <Address> to </PinCode> go through RewriteScheduleSection. </Address> is passed only
        ' after the phone, mobile and email tags that sit inside it.
        edfunGeneral_1("<PAN>", False)
        RewriteScheduleSection("<Address>", "</PinCode>", False)
        RewriteScheduleSection("<Phone>", "</Phone>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' The mobile country code is added from 2018 and the mobile number from 2011. Both sit
            ' inside the address block, ahead of the email tag.
            edfunGeneral_1("<CountryCodeMobile>", False)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            edfunGeneral_1("<MobileNo>", False)
        End If
        edfunGeneral_1("<EmailAddress>", False)
        edfunGeneral_1("</Address>", False)
        RewriteScheduleSection("<DOB>", "</Status>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' From 2015 GenAADHAR runs between the date-of-birth-to-status span and the close of
            ' PersonalInfo.
            GenAADHAR()
        End If
        edfunGeneral_1("</PersonalInfo>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ' From 2013 filing status is handled in pieces, with the representative block and the
            ' PortugeseCC5A closing tag placed before </FilingStatus>. Earlier years take
            ' <FilingStatus> to </FilingStatus> as one span.
            RewriteScheduleSection("<FilingStatus>", "</AsseseeRepFlg>", False)
            RewriteScheduleSection("<AssesseeRep>", "</AssesseeRep>", False)
            edfunGeneral_1("</PortugeseCC5A>", False)
            edfunGeneral_1("</FilingStatus>", False)
        Else
            RewriteScheduleSection("<FilingStatus>", "</FilingStatus>", False)
        End If
        edfunGeneral_1("</PartA_GEN1>", False)

        RewriteScheduleSection("<PartA_GEN2 >", "</PartA_GEN2>", False)
        '------- BALANCE SHEET--------
        edfunGeneral_WL("   <PARTA_BS >") :
        ' The balance sheet opens with <PARTA_BS > and <FundSrc>, and F_BSXML("BAL") fills the
        ' body. The last inner closing tag passed here is </NoBooksOfAccBS>.
        edfunGeneral_WL("       <FundSrc>")
        F_BSXML("BAL")
        edfunGeneral_WL("       </NoBooksOfAccBS>")
        edfunGeneral_WL("   </PARTA_BS>")
        '------- Profit and Loss <PARTA_PL>--------
        edfunGeneral_WL("   <PARTA_PL >")
        ' Before 2014 the profit and loss part opens with <CreditsToPL> and F_BSXML writes it.
        ' From 2014 ExportZalverix4Xml writes it instead.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_WL("       <CreditsToPL>")
        End If
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            F_BSXML("PL")
        Else
            ExportZalverix4Xml("PL")
        End If
        edfunGeneral_WL("   </PARTA_PL>")
        edfunGeneral_WL("   <PARTA_OI >")
        '----- Other income<PARTA_OI>--------
        F_BSXML("OI")
        edfunGeneral_WL("   </PARTA_OI>")

        ' QD is split around ADDManu only when the year is 2018 or later and GLManu is True. With
        ' GLManu False, or in any earlier year, the whole <PARTA_QD > to </PARTA_QD> span is one
        ' call.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu Then
            RewriteScheduleSection("<PARTA_QD >", "<ManfactrConcern>", False)
            ADDManu()
            RewriteScheduleSection("<FinishrByProd>", "</PARTA_QD>", False)
        Else
            RewriteScheduleSection("<PARTA_QD >", "</PARTA_QD>", False)
        End If

        '-------Part B TI-------
        RewriteScheduleSection("<PartB-TI >", "</IncomeFromHP>", False)
        ' Part B-TI is walked span by span: the start up to </IncomeFromHP>, then business gains,
        ' then the capital-gains pieces under <CapGain>.
        RewriteScheduleSection("<ProfBusGain>", "</ProfBusGain>", False)
        'Handle the empty capital gains
        edfunGeneral_1("<CapGain>", False)
        RewriteScheduleSection("<ShortTerm>", "</ShortTerm>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' From 2012 long-term gains end at </LongTerm>, and </TotalCapGains> is passed on its
            ' own. Before 2012 one span runs from <LongTerm> through </TotalCapGains>.
            RewriteScheduleSection("<LongTerm>", "</LongTerm>", False) 'to handle empty long term capital gains
            edfunGeneral_1("</TotalCapGains>", False)
        Else
            RewriteScheduleSection("<LongTerm>", "</TotalCapGains>", False) 'to handle empty long term capital gains
        End If
        ' This span starts at </CapGain>, so the close of capital gains and the other-sources
        ' income are taken together.
        RewriteScheduleSection("</CapGain>", "</IncFromOS>", False)
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)
        Else
            ' From 2014 total income is split around the Chapter VI-A deduction details. It runs
            ' from the start to </DeductionsUnder10Aor10AA>, then the details block, then
            ' <TotalIncome> to the same carried-forward-loss tag that ends the single pre-2014
            ' span.
            RewriteScheduleSection("<TotalTI>", "</DeductionsUnder10Aor10AA>", False)
            RewriteScheduleSection("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
            RewriteScheduleSection("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>", False)
        End If
        edfunGeneral_1("</PartB-TI>", False)

        '-------Part B TTI----
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' From 2012 the Part B-TTI and ComputationOfTaxLiability opening tags go out as two
            ' single-tag calls. Before 2012 they form one span.
            edfunGeneral_1("<PartB_TTI >", False)
            edfunGeneral_1("<ComputationOfTaxLiability>", False)
        Else
            RewriteScheduleSection("<PartB_TTI >", "<ComputationOfTaxLiability>", False)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ' From 2013 two extra spans are added: deemed-income tax before TaxPayableOnTI, and
            ' the span ending at the 115JD credit after the rebate-to-gross-liability span.
            RewriteScheduleSection("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        End If
        RewriteScheduleSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        RewriteScheduleSection("<RebateUs88E>", "</GrossTaxLiability>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            RewriteScheduleSection("<GrossTaxPayable>", "</TaxPayAfterCreditUs115JD>", False)
        End If
        RewriteScheduleSection("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>", False)
        RewriteScheduleSection("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>", False)
        edfunGeneral_1("</ComputationOfTaxLiability>", False)
        edfunGeneral_1("<TaxPaid>", False)
        RewriteScheduleSection("<TaxesPaid>", "</TaxesPaid>", False)
        ' The closing tag for the balance payable goes through edfunGeneral_BAL, its only call
        ' here, between TaxesPaid and </TaxPaid>.
        edfunGeneral_BAL("</BalTaxPayable>")

        edfunGeneral_1("</TaxPaid>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                ' From 2015 the refund block is built from its opening tags, GenBank_2015 and
                ' </Refund>. Both 2012 to 2014 and years before 2012 use the one-span form, so the
                ' inner and outer else branches make the same call.
                edfunGeneral_1("<Refund>", False)
                edfunGeneral_1("<RefundDue>", False)
                GenBank_2015()
                edfunGeneral_1("</Refund>", False)
            Else
                RewriteScheduleSection("<Refund>", "</Refund>", False)
            End If
        Else
            RewriteScheduleSection("<Refund>", "</Refund>", False)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' AssetOutIndiaFlag is passed from 2012, the same year foreign-asset data starts being
            ' filled.
            edfunGeneral_1("<AssetOutIndiaFlag>", False)
        End If
        edfunGeneral_1("</PartB_TTI>", False)

        '-------Verification Section----
        edfunGeneral_1("<Verification >", False)
        RewriteScheduleSection("<Declaration>", "</Declaration>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            ' From 2018 Capacity sits between the declaration span and the place-to-date span.
            edfunGeneral_1("<Capacity>", False)
        End If
        RewriteScheduleSection("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>", False)

        '-------Tax Return Preparer----
        RewriteScheduleSection("<TaxReturnPreparer >", "</TaxReturnPreparer>", False)
        ' --------------- Schedule "S"------------------
        edfunGeneral_1("    <ScheduleS >", False)
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            edfunGeneral_SMulti("      <Salaries>", "      </Salaries>")
        Else
            edfunGeneral_S("      <Salaries>", "      </Salaries>")
        End If
        edfunGeneral_1("<TotIncUnderHeadSalaries>", False)
        edfunGeneral_1("</ScheduleS>", False)
        '-----------------END of  Schedule "S"----------------------------------------
        '--------------- Schedule "HP"------------------

        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            ' All three year bands open and close ScheduleHP the same way and share the
            ' rent-of-earlier-year span. Only the property-detail helper changes: _H before 2012,
            ' _H_2012 for 2012 to 2014, _H_2015 for 2015 and 2016, and _H_2017 from 2017.
            edfunGeneral_1("<ScheduleHP >", False)
            edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")
            RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>", False)

        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2015 Then
            edfunGeneral_1("<ScheduleHP >", False)
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
            RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>", False)
        Else
            edfunGeneral_1("<ScheduleHP >", False)
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            Else
                edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
            End If

            RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>", False)

        End If

        '-----------------END of  Schedule "HP"----------------------------------------
        ' --------------- Schedule "BP"------------------
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            ' From 2017 the schedule is named ZALVERIX3ScheduleBP. The closing tag below uses the same
            ' year test, and the two must stay in step.
            edfunGeneral_1("<ZALVERIX4ScheduleBP >", False)
        Else
            edfunGeneral_1("<ZALVERIX3ScheduleBP >", False)
        End If

        ' Before 2014 business income other than speculative runs as one span to
        ' </PLUs44sChapXIIG>. From 2014 that span stops at </NetPLFromSpecifiedBus>, the
        ' other-head income details follow, and </PLUs44sChapXIIG> is passed alone.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>", False)
            RewriteScheduleSection("<IncCredPL>", "</IncCredPL>", False)
        Else
            RewriteScheduleSection("<BusinessIncOthThanSpec>", "</NetPLFromSpecifiedBus>", False)
            RewriteScheduleSection("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
            edfunGeneral_1("</PLUs44sChapXIIG>", False)
            ' From 2014 IncCredPL is split so that the exempt-income rows go through
            ' edfunGeneral_2_SI. They sit between the span ending at </AOPBOISharInc> and the span
            ' ending at </TotExempIncPL>.
            RewriteScheduleSection("<IncCredPL>", "</AOPBOISharInc>", False)
            edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
            RewriteScheduleSection("<OthExempInc>", "</TotExempIncPL>", False)
            edfunGeneral_1("</IncCredPL>", False)
        End If

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<BalancePLOthThanSpecBus>", "</DepreciationDebPLCosAct>", False)
        Else
            ' The debit side gets the same split from 2014. <BalancePLOthThanSpecBus> is passed
            ' alone, and the other-head and exempt-income expense spans follow up to the
            ' depreciation tag.
            edfunGeneral_1("<BalancePLOthThanSpecBus>", False)
            RewriteScheduleSection("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
            RewriteScheduleSection("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        End If

        RewriteScheduleSection("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        RewriteScheduleSection("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)

        'taking care of the real non-null values
        RewriteScheduleSection("<DeductUs35AC>", "</DeductUs35AC>", False)
        RewriteScheduleSection("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)
        RewriteScheduleSection("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
        ' </ProfitLossBfrDeductUs10s> is closed after the deemed-profit span and before the
        ' section 10 deductions span.
        edfunGeneral_1("</ProfitLossBfrDeductUs10s>", False)
        RewriteScheduleSection("<DeductionUs10s>", "</DeductionUs10s>", False)
        RewriteScheduleSection("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
        edfunGeneral_1("</BusinessIncOthThanSpec>", False)

        'Not to create "SpecifiedBusinessInc" tag with no child node
        RewriteScheduleSection("<SpecBusinessInc>", "</SpecBusinessInc>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' From 2012 a second specified-business span follows the SpecBusinessInc span.
            RewriteScheduleSection("<SpecifiedBusinessInc>", "</SpecifiedBusinessInc>", False)
        End If
        edfunGeneral_1("</IncChrgUnHdProftGain>", False)
        'Business loss changes w.r.t 2014 form changes
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' From 2014 FillBusLoss_2014 sits between </IncChrgUnHdProftGain> and the closing tag
            ' of the BP schedule.
            FillBusLoss_2014()
        End If
        '-----------------END OF  Schedule "BP"----------------------------------------
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            ' This uses the same 2017 cutover as the opening tag. For "2016-17" both tags use
            ' ZALVERIX4ScheduleBP, and for "2017-18" both use ZALVERIX3ScheduleBP.
            edfunGeneral_1("</ZALVERIX4ScheduleBP>", False)
        Else
            edfunGeneral_1("</ZALVERIX3ScheduleBP>", False)
        End If
        ' --------------- Schedule "DPM"------------------
        RewriteScheduleSection("<ScheduleDPM >", "</ScheduleDPM>", False)
        '-----------------END OF Schedule "DPM"------------------
        ' --------------- Schedule "DOA"------------------
        RewriteScheduleSection("<ScheduleDOA >", "</ScheduleDOA>", False)
        '-----------------END OF Schedule "DOA"------------------
        ' --------------- Schedule "DEP"------------------
        edfunGeneral_1("<ScheduleDEP >", False)
        ' The depreciation summary is opened and closed around three spans. The furniture span
        ' runs on to </TotalDepreciation>.
        edfunGeneral_1("<SummaryFromDeprSch>", False)
        RewriteScheduleSection("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)
        RewriteScheduleSection("<BuildingSummary>", "</BuildingSummary>", False)
        RewriteScheduleSection("<FurnitureSummary>", "</TotalDepreciation>", False)
        edfunGeneral_1("</SummaryFromDeprSch>", False)
        edfunGeneral_1("</ScheduleDEP>", False)
        '--------------------END OF Schedule "DEP"------------------
        '--------------- Schedule "DCG"------------------
        edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")
        '-------------End of Schedule "DCG"-----------------

        ' --------------- Schedule "ESR"------------------
        RewriteScheduleSection("<ScheduleESR >", "</ScheduleESR>", False)
        '---------------------- END of Schedule "ESR"---------------------------------------
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Before 2014 CGFor4 is built here. Short term uses edfunGeneral_ST before 2013 and
            ' _ST_2013 in 2013. Long term uses _LT before 2012, _LT_2012 in 2012 and _LT_2013 in
            ' 2013, and those last two add <IncChargeableHeadCapGains>. From 2014 CapGain_2014
            ' builds the schedule.
            edfunGeneral_1("<ScheduleCGFor4 >", False)

            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                edfunGeneral_ST("<ShortTermCapGainFor4>", "</ShortTermCapGainFor4>")
            Else
                edfunGeneral_ST_2013("<ShortTermCapGainFor4>", "</ShortTermCapGainFor4>")
            End If

            If Val(Mid(GlYear, 1, 4)) < 2012 Then
                edfunGeneral_LT("<LongTermCapGain4>", "</LongTermCapGain4>")
            ElseIf Val(Mid(GlYear, 1, 4)) = 2012 Then
                edfunGeneral_LT_2012("<LongTermCapGain4>", "</LongTermCapGain4>")
                edfunGeneral_1("<IncChargeableHeadCapGains>", False)

            Else
                edfunGeneral_LT_2013("<LongTermCapGain4>", "</LongTermCapGain4>")
                edfunGeneral_1("<IncChargeableHeadCapGains>", False)
            End If
            RewriteScheduleSection("<AccruOrRecOfCG>", "</ScheduleCGFor4>", False)
        Else
            CapGain_2014()
        End If

        ' ---------------End of Schedule "CGFor4"------------------
        ' --------------- Schedule "OS"------------------
        edfunGeneral_1("<ScheduleOS >", False)
        ' Before 2013 other-source income runs in one span to </TotalOSGross>. From 2013 it stops
        ' at </RentFromMachPlantBldgs>, edfunGeneral_OTNew handles the other-gross details, and a
        ' second span resumes up to </TotalOSGross>. From 2014 the special-rate block and the
        ' normal-rate total follow.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            RewriteScheduleSection("<IncOthThanOwnRaceHorse>", "</TotalOSGross>", False)
        Else
            RewriteScheduleSection("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            RewriteScheduleSection("<OthersGross>", "</TotalOSGross>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                RewriteScheduleSection("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
                edfunGeneral_1("<GrossAmtChargblNormalRate>", False)
            End If
        End If
        RewriteScheduleSection("<Deductions>", "</Deductions>", False)

        edfunGeneral_1("<BalanceNoRaceHorse>", False)
        edfunGeneral_1("</IncOthThanOwnRaceHorse>", False)

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Before 2014 the lottery-winnings span reaches </TotOthSrcNoRaceHorse>. From 2014
            ' only that tag is passed.
            RewriteScheduleSection("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
        Else
            edfunGeneral_1("<TotOthSrcNoRaceHorse>", False)
        End If
        RewriteScheduleSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_1("<IncChargeable>", False)
        End If
        edfunGeneral_1("</ScheduleOS>", False)
        '---------------------- Schedule OS---------------------------------------
        ' --------------- Schedule "CYLA"------------------
        'To remove the blank tag when there is no loss set off
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' From 2014 CYLA is split at <SpeculativeInc>, with FillCYLA_2014 between the leading
            ' span and the span that resumes at </SpecifiedInc>.
            RewriteScheduleSection("<ScheduleCYLA >", "<SpeculativeInc>", False)
            FillCYLA_2014()
            RewriteScheduleSection("</SpecifiedInc>", "</ScheduleCYLA>", False)
        Else
            RewriteScheduleSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        End If
        '---------------------- Schedule "CYLA"---------------------------------------

        ' --------------- Schedule "BFLA"------------------
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        ' --------------- Schedule CFL------------------
        RewriteScheduleSection("<ScheduleCFL >", "</ScheduleCFL>", False)

        '---------------------- Schedule UD---------------------------------------
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                edfunGeneral_UD("<ZALVERIX4ScheduleUD >", "</ZALVERIX4ScheduleUD>", False)
            Else
                edfunGeneral_UD("<ZALVERIX3ScheduleUD >", "</ZALVERIX3ScheduleUD>", False)
            End If

        Else

            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                ' From 2014 UD runs from its root to </CurAllowBalCFNY>. The inner ScheduleUD rows
                ' then go through edfunGeneral_2_SI, and the totals span follows before the root
                ' tag closes under the same 2017 naming split.
                RewriteScheduleSection("<ZALVERIX4ScheduleUD >", "</CurAllowBalCFNY>", False)
            Else
                RewriteScheduleSection("<ZALVERIX3ScheduleUD >", "</CurAllowBalCFNY>", False)
            End If

            edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
            RewriteScheduleSection("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                edfunGeneral_1("</ZALVERIX4ScheduleUD>", False)
            Else
                edfunGeneral_1("</ZALVERIX3ScheduleUD>", False)
            End If
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            ' From 2016 ICDS runs after UD and before Schedule10A.
            ICDS()
        End If
        '---------------------- End of SCHEDULE UD---------------------------------------
        '---------------------- Schedule 10A---------------------------------------
        edfunGeneral_1("<Schedule10A >", False)
        ' Schedule 10A passes five deduction groups through FilterDedUs10Details. The <DeductSEZ>
        ' pair is passed again under Schedule10AA, so that pair is handled once in each schedule.
        FilterDedUs10Details("<DeductSTP>", "</DeductSTP>")
        FilterDedUs10Details("<DeductEHTP>", "</DeductEHTP>")
        FilterDedUs10Details("<DeductFTZ>", "</DeductFTZ>")
        FilterDedUs10Details("<DeductEPZ>", "</DeductEPZ>")
        FilterDedUs10Details("<DeductSEZ>", "</DeductSEZ>")
        edfunGeneral_1("</TotalDedUs10A>", False)
        edfunGeneral_1("</Schedule10A>", False)
        '---------------------- Schedule 10AA---------------------------------------
        edfunGeneral_1("<Schedule10AA >", False)
        FilterDedUs10Details("<DeductSEZ>", "</DeductSEZ>")
        edfunGeneral_1("</Schedule10AA>", False)
        '---------------------- Schedule 10B---------------------------------------
        edfunGeneral_1("<Schedule10B >", False)
        FilterDedUs10Details("<DeductEOU>", "</DeductEOU>")
        edfunGeneral_1("</Schedule10B>", False)

        '---------------------- Schedule 10BA---------------------------------------
        edfunGeneral_1("<Schedule10BA >", False)
        FilterDedUs10Details("<DeductHandWoodArt>", "</DeductHandWoodArt>")
        edfunGeneral_1("</Schedule10BA>", False)
        '---------------------- End of Schedule 10BA---------------------------------------
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_1("<Schedule80G >", False)
            FilterSection80Details("<Don100Percent>", "</Don100Percent>")
            ' Before 2012 the two 50 percent groups depend on flags. FLG_NO_50 True sends the
            ' no-approval group through FilterSection80Details, and FLG_50 True sends the approval
            ' group through edfunGeneral_80_2. A False flag takes the plain span call instead.
            If FLG_NO_50 = True Then
                FilterSection80Details("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            Else
                RewriteScheduleSection("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>", False)
            End If
            If FLG_50 = True Then
                edfunGeneral_80_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")

            Else
                RewriteScheduleSection("<Don50PercentApprReqd>", "</Don50PercentApprReqd>", False)
            End If
            edfunGeneral_1("</TotalDonationsUs80G>", False)
            edfunGeneral_1("</Schedule80G>", False)
        Else
            edfunGeneral_1("<Schedule80G", False)
            edfunGeneral_80_2012("<Don100Percent>", "</Don100Percent>")
            edfunGeneral_80_2012("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            edfunGeneral_80_2012("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            edfunGeneral_80_2012("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")

            ' The two total tags swap order from 2018: before 2018 the eligible total comes first,
            ' and from 2018 the plain total comes first.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                edfunGeneral_1("<TotalEligibleDonationsUs80G>", False)
                edfunGeneral_1("<TotalDonationsUs80G>", False)
            Else
                edfunGeneral_1("<TotalDonationsUs80G>", False)
                edfunGeneral_1("<TotalEligibleDonationsUs80G>", False)
            End If
            edfunGeneral_1("</Schedule80G>", False)
        End If
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<Schedule80_IA >", "</Schedule80_IA>", False)
            RewriteScheduleSection("<Schedule80_IB >", "</Schedule80_IB>", False)
            RewriteScheduleSection("<Schedule80_IC >", "</DeductInUttaranchal>", False)
        Else
            ' From 2014 the three 80-I schedules come from their own routines. Both branches then
            ' share the north-east span and the two tags that close Schedule80_IC.
            Schedule80IA_2014()
            Schedule80IB_2014()
            Schedule80IC_2014()
        End If


        RewriteScheduleSection("<DeductInNorthEast>", "</DeductInNorthEast>", False)

        edfunGeneral_1("</TotSchedule80_IC>", False)
        edfunGeneral_1("</Schedule80_IC>", False)
        '---------------------- Schedule VIA---------------------------------------

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<ScheduleVIA >", "</Section80GGC>", False)
            RewriteScheduleSection("<Section80U>", "</Section80QQB>", False)

            ' Before 2014 Chapter VI-A is taken in spans. 2013 adds 80ID and 80JJA as single tags
            ' plus a span from 80CCG to 80TTA, while 2012 and earlier take one span from 80IA to
            ' 80JJA. From 2014 the whole schedule is one span.
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                RewriteScheduleSection("<Section80IA>", "</Section80IC>", False)
                edfunGeneral_1("<Section80ID>", False)
                edfunGeneral_1("<Section80JJA>", False)
                RewriteScheduleSection("<Section80CCG>", "</Section80TTA>", False)
            Else
                RewriteScheduleSection("<Section80IA>", "</Section80JJA>", False)
            End If
            RewriteScheduleSection("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        Else
            RewriteScheduleSection("<ScheduleVIA >", "</ScheduleVIA>", False)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ' From 2013 GenAMT runs right after Schedule VIA and before STTR.
            GenAMT()
        End If

        'Schedule STTR
        edfunGeneral_1("<ScheduleSTTR >", False)
        RewriteScheduleSection("<IncChrgSTT>", "</IncChrgSTT>", False)
        RewriteScheduleSection("<TaxPaySTTAvgRate>", "</RebateUs88E>", False)
        edfunGeneral_1("</ScheduleSTTR>", False)
        RewriteScheduleSection("<ScheduleSPI >", "</ScheduleSPI>", False)

        'Schedule SI
        edfunGeneral_1("<ScheduleSI >", False)
        ' Special-rate income rows go through edfunGeneral_2_SI, the same helper used here for
        ' exempt income, UD, FSI and TR rows.
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        edfunGeneral_1("</TotSplRateIncTax>", False)
        edfunGeneral_1("</ScheduleSI>", False)

        'Schedule IF
        edfunGeneral_1("<ScheduleIF >", False)
        ' Partner-firm rows use edfunGeneral_2Last, the only call of that helper in this method.
        edfunGeneral_2Last("<PartnerFirmDetails>", "</PartnerFirmDetails>", False)
        RewriteScheduleSection("<TotalProfitShareAmt>", "</TotalFirmCapBalOn31Mar>", False)
        edfunGeneral_1("</ScheduleIF>", False)

        'Schedule EI nil field removal
        RewriteScheduleSection("<ScheduleEI >", "</ScheduleEI>", False)
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            RewriteScheduleSection("<ScheduleAIR >", "</ScheduleAIR>", False)
        End If

        edfunGeneral_1("<ScheduleIT >", False)
        edfunGeneral_IT("<TaxPayment>", "</TaxPayment>")
        ' From 2015 a total element is appended through ADDSTR only when the running total is
        ' above zero. For TAXPay_2015 = 5000 the text is
        ' <TotalTaxPayments>5000</TotalTaxPayments>, and for 0 nothing is added. The TDS and TCS
        ' totals below follow the same rule.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
            ADDSTR("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
        End If
        edfunGeneral_1("</ScheduleIT>", False)

        '---------------------- Schedule TDS1---------------------------------------
        edfunGeneral_1("<ScheduleTDS1 >", False)
        edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>")
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TDSONSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonSalaries>" & TDSONSAL_2015 & "</TotalTDSonSalaries>")
        End If
        edfunGeneral_1("</ScheduleTDS1>", False)
        '---------------------- End of Schedule TDS1---------------------------------------
        '---------------------- Schedule TDS2---------------------------------------
        edfunGeneral_1("<ScheduleTDS2 >", False)
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>")
        Else
            ' From 2014 TDS2 and TDS3 share edfunGeneral_TDS2_2014 and are told apart by the last
            ' argument: 1 here and 2 for TDS3.
            edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2015 And TDSOTHSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If
        edfunGeneral_1("</ScheduleTDS2>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >", False)
            edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)

            ' Unlike the other totals, the TDS3 total is also written when TempT3 is True. A zero
            ' total then gives <TotalTDS3OnOthThanSal>0</TotalTDS3OnOthThanSal>.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDS3OTHSAL_2015 > 0 Or TempT3 = True) Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            edfunGeneral_1("</ScheduleTDS3>", False)
        End If

        edfunGeneral_1("<ScheduleTCS >", False)
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TCS("<TCS>", "</TCS>")
        Else
            edfunGeneral_TCS2014("<TCS>", "</TCS>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If
        edfunGeneral_1("</ScheduleTCS>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' For 2012 TR1 is one span. From 2013 the FSI section comes first, and TR1 is built
            ' from edfunGeneral_2_SI rows plus seven single total and flag tags.
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                RewriteScheduleSection("<ScheduleTR1 >", "</ScheduleTR1>", False)
            Else
                If Val(Mid(GlYear, 1, 4)) = 2013 Then
                    edfunGeneral_1("<ZALVERIXScheduleFSI >", False)
                    edfunGeneral_2_SI("<ScheduleFSI>", "</ScheduleFSI>", False)
                    edfunGeneral_1("<TotalIncomeOutIndia>", False)
                    edfunGeneral_1("<TotalIncomeOutIndiaDTAA>", False)
                    edfunGeneral_1("<TotalIncomeOutIndiaWoDTAA>", False)

                    edfunGeneral_1("</ZALVERIXScheduleFSI>", False)

                Else
                    ' From 2014 FSI comes from ScheduleFSI_2014_Details, called on this form with
                    ' ds rather than on cMain.
                    ScheduleFSI_2014_Details(ds)
                End If

                edfunGeneral_1("<ScheduleTR1 >", False)
                edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
                edfunGeneral_1("<TotalTaxPaidOutsideIndia>", False)
                edfunGeneral_1("<TotalTaxReliefOutsideIndia>", False)
                edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>", False)
                edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>", False)
                edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>", False)
                edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>", False)

                edfunGeneral_1("<TaxPaidOutsideIndFlg>", False)
                edfunGeneral_1("</ScheduleTR1>", False)
            End If

            RewriteScheduleSection("<ScheduleFA >", "</ScheduleFA>", False)

            'AL SECTION IN XML----
            If Val(Mid(GlYear, 1, 4)) >= 2013 And Val(Mid(GlYear, 1, 4)) < 2017 Then
                ' Asset-liability output uses GenAL for 2013 to 2016 and GenAL17 from 2017, and
                ' GenGST follows only in the 2017 branch. A 2012 return gets neither.
                GenAL()

            ElseIf Val(Mid(GlYear, 1, 4)) >= 2017 Then
                GenAL17()

                'GST SECTION IN XML----
                GenGST()

            End If

            ' From 2017 the form root closes as </ZALVERIX3>, in step with the ZALVERIX3 names used for
            ' Schedule BP and UD in those years.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                edfunGeneral_1("</ZALVERIX3>", False)
            Else
                edfunGeneral_1("</ZALVERIX4>", False)
            End If

            ' This call and the pre-2012 one below are the only calls in the rewrite that pass
            ' True, and each one closes the document with </ZALVERIX>.
            edfunGeneral_1("</ZALVERIX>", True)
        Else
            ' Before 2012 the tail from </ZALVERIX4> to </ZALVERIX> is copied as one block, so those years
            ' get none of the TR1, FA, AL or GST sections.
            RewriteScheduleSection("</ZALVERIX4>", "</ZALVERIX>", True)
        End If

        ' CorrTrading runs for every year once the end-of-document tag has been handled.
        ' NoBooks_2018 follows it from 2018.
        CorrTrading()

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            NoBooks_2018()
        End If

        '------------------Create XML File- --------------------------------------------------------

        If GlYear = "2007-08" Then
            ' This exact-text chain picks one closing routine per year from "2007-08" to
            ' "2013-14". Any other GlYear, including "2014-15" and later, lands on
            ' edfunGeneral_ZALVERIX_2014.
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
        Else
            edfunGeneral_ZALVERIX_2014()
        End If

        ' edfunGeneral_ZALVERIX1 and Remarks run for every year, after the year-specific routine
        ' and before the digest step.
        edfunGeneral_ZALVERIX1()

        Remarks()

        ' "-" is also the text inside the <ZALVERIXForm:Digest> placeholder replaced below. Years
        ' before 2015, or a missing helper, leave the file untouched with that placeholder.
        Dim digestValue As String = "-"

        ' Only returns from 2015 on get a digest, and only when iTAX_ZALVERIX.exe is in the application
        ' folder. Otherwise the user is asked to update and the file keeps its placeholder.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' The helper is looked for only in Application.StartupPath. If it is absent, the
            ' message at the end of this block is the only outcome, and no exception is raised.
            Dim helperExe As New System.IO.FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")

            If helperExe.Exists Then

                Dim myAppend As Process
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    ' The helper gets a single argument string of three parts joined by "^": a
                    ' per-year code, ClientPath, and a per-year key.
                    myAppend = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526" & "^" & ClientPath & "^HELPER_KEY_2015")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    myAppend = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961" & "^" & ClientPath & "^HELPER_KEY_2016")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    myAppend = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624" & "^" & ClientPath & "^HELPER_KEY_2017")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2018 Then
                    myAppend = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405" & "^" & ClientPath & "^HELPER_KEY_2018")
                End If


                ' Waits here until the helper process exits, so the digest is read from
                ' TempZALVERIX.ini only after the helper is done. Every year from 2015 on takes one of
                ' the four branches above, so myAppend is always assigned by this point.
                Do While myAppend.HasExited = False
                Loop

                Dim ini As New clsIniFile
                ini.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                ' The digest is read from section ZALVERIX under a key made from ClientPath with
                ' its spaces removed, so "D:\A B\r.xml" is looked up as "D:\AB\r.xml". Every
                ' "###1234###" in the stored value then becomes "=".
                digestValue = Replace(ini.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                ini = Nothing


                ' _sourceStream is a class field that holds ClientPath open for reading. The file
                ' is copied line by line into ClientPath & "_Dup", because ClientPath can't be
                ' rewritten while it is being read. Each line is matched on its own, so the
                ' placeholder is replaced only where it sits whole on one line.
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                Dim FL As New FileStream(ClientPath & "_Dup", FileMode.Create)
                Dim sw As New StreamWriter(FL)
                Dim sr As New StreamReader(_sourceStream)

                Dim RowStr As String

                Do While sr.Peek > -1
                    RowStr = sr.ReadLine()
                    RowStr = Replace(RowStr, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & digestValue & "</ZALVERIXForm:Digest>")
                    sw.WriteLine(RowStr)
                Loop

                ' Both streams are closed before the copy, so that neither file is held open when
                ' _Dup is copied over ClientPath and then deleted.
                sr.Close()
                sw.Close()
                Dim mess As New System.IO.FileInfo(ClientPath & "_Dup")
                ' Passing True lets CopyTo overwrite ClientPath. The FileInfo it returns is not
                ' used afterwards.
                Dim s As System.IO.FileInfo = mess.CopyTo(ClientPath, True)
                mess.Delete()

            Else
                ' The method then ends without a digest and without raising an error.
                MsgBox("Please update the software to generate the return")
            End If


        End If

    End Sub
End Class

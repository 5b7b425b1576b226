' Builds the return file for the assessment year in Glyear in three stages. First, a clsMain
' instance loads _dataSet with the sections the year calls for, and the set is written to
' ClientPath. Next, a long run of edfunGeneral_*, FilterScheduleSection and Gen* calls walks the
' return's elements in document order, with year tests choosing the markers and variant routines;
' the year-specific ZALVERIX routine, edfunGeneral_ZALVERIX1 and Remarks follow. Last, from 2015,
' the startup-folder utility is run on ClientPath, and its digest, read back from
' TempZALVERIX.ini, is written into the file through a "_Dup" copy.
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the return file. It also serves, without spaces, as the key for the digest in
    ''' TempZALVERIX.ini.
    ''' </summary>
    Private ClientPath As String
    ''' <summary>
    ''' Kept as a field but assigned only in the digest step below, where it opens ClientPath for
    ''' reading; it is released when the StreamReader wrapping it is closed.
    ''' </summary>
    Private _sourceStream As System.IO.FileStream

    ''' <summary>
    ''' Fills _dataSet from stored data for the assessment year in Glyear, writes it to ClientPath,
    ''' rebuilds the file section by section, and for 2015 onward inserts the digest returned by
    ''' iTAX_ZALVERIX.exe. Year checks use the first four characters of Glyear, so "2015-16" gives 2015;
    ''' a value whose start is not numeric gives 0 and takes every "&lt; year" branch.
    ''' </summary>
    Private Sub FillMainForm()
        ' The Details calls that follow only load _dataSet; nothing touches ClientPath until
        ' WriteXml runs after all of them. Year tests decide which variant each schedule uses.
        Dim objMain As New clsMain
        objMain.CreationInfo_Details(_dataSet)
        objMain.Form_ZALVERIX3_Details(_dataSet)
        objMain.PartA_GEN1_Details(_dataSet)
        objMain.PartB_TI_Details(_dataSet)
        objMain.PartB_TTI_Details(_dataSet)
        objMain.Verification_Details(_dataSet)
        objMain.TRP_Details(_dataSet)
        ' Salary schedule: 2016 and later use the Multi loader, and earlier years use the single
        ' one. The rebuild step below makes the same split with edfunGeneral_SMulti and
        ' edfunGeneral_S.
        If Val(Mid$(Glyear, 1, 4)) >= 2016 Then
            objMain.ScheduleS_DetailsMulti(_dataSet)
        Else
            objMain.ScheduleS_Details(_dataSet)
        End If
        If Val(Mid$(Glyear, 1, 4)) < 2017 Then
            objMain.ScheduleHP_Details(_dataSet)
        Else
            objMain.ScheduleHP_Details_2017(_dataSet)
        End If
        objMain.ScheduleIF_Details(_dataSet)
        objMain.ScheduleBPA_Details(_dataSet)
        ' Capital gains for section 23 are loaded only before 2014: 2011 and earlier use
        ' ScheduleCGFor23_Details, and 2012–2013 use the _2012 variant. From 2014 nothing is
        ' loaded here, and CapGain_2014 handles the section during the rebuild.
        If Val(Mid$(Glyear, 1, 4)) < 2012 Then
            objMain.ScheduleCGFor23_Details(_dataSet)
        ElseIf Val(Mid$(Glyear, 1, 4)) < 2014 Then
            objMain.ScheduleCGFor23_Details_2012(_dataSet)
        End If
        objMain.ScheduleOS_Details(_dataSet)
        objMain.ScheduleCYLA_Details(_dataSet)
        If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
            objMain.ScheduleBFLA_Details_2014(_dataSet)
        Else
            objMain.ScheduleBFLA_Details(_dataSet)
        End If
        ' An exact string match is used here, not the numeric year. "2007-08" takes the plain CFL
        ' loader, 2008–2011 take _2008, and 2012 onward takes _2012. A value such as "2007-2008"
        ' fails the match and falls to the numeric test, which sends it to _2008.
        If Glyear = "2007-08" Then
            objMain.ScheduleCFL_Details(_dataSet)
        Else
            If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
                objMain.ScheduleCFL_Details_2012(_dataSet)
            Else
                objMain.ScheduleCFL_Details_2008(_dataSet)
            End If
        End If
        objMain.ScheduleVIA_Details(_dataSet)
        objMain.ScheduleSPI_Details(_dataSet)
        objMain.ScheduleSI_Details(_dataSet)
        objMain.ScheduleEI_Details(_dataSet)
        objMain.ScheduleIT_Details(_dataSet)
        ' The AIR schedule exists only before 2011. Its section range is dropped under the same
        ' test further down.
        If Val(Mid$(Glyear, 1, 4)) < 2011 Then
            objMain.ScheduleAIR_Details(_dataSet)
        End If
        objMain.ScheduleTDS1_Details(_dataSet)
        objMain.ScheduleTDS2_Details(_dataSet)
        If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
            objMain.ScheduleTDS3_Details(_dataSet)
            objMain.ScheduleTCS_Details(_dataSet)
        End If
        ' These four schedules start in 2012. FSI is loaded here only for exactly 2013; 2014 and
        ' later years get FSI from ScheduleFSI_2014_Details during the rebuild instead.
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            objMain.Schedule80G_Details(_dataSet)
            If Val(Mid$(Glyear, 1, 4)) = 2013 Then objMain.ScheduleFSI_Details(_dataSet)
            objMain.ScheduleTR1_Details(_dataSet)
            objMain.ScheduleFA_Details(_dataSet)
        End If
        ' The file must be on disk before the rebuild and the digest step. The digest step reopens
        ' ClientPath by name and replaces it wholesale.
        _dataSet.WriteXml(ClientPath)
        RemoveRows_Xml()
        EditXmlFile()
        ' From here on, the marker pairs follow the element order of the return, from personal
        ' details through Part B, verification and each schedule, so moving a call moves where its
        ' part lands.
        FilterScheduleSection("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN>")
        FilterScheduleSection("<Address>", "</PinCode>", False)
        FilterScheduleSection("<Phone>", "</Phone>", False)
        'COUNTRY CODE
        If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
            ' Contact fields depend on the year: a 2015 return gets <MobileNo> but no
            ' <CountryCodeMobile>, a 2018 return gets both, and a 2010 return gets neither.
            edfunGeneral_1("<CountryCodeMobile>")
        End If
        If Val(Mid$(Glyear, 1, 4)) >= 2011 Then
            edfunGeneral_1("<MobileNo>")
        End If
        edfunGeneral_1("<EmailAddress>")
        edfunGeneral_1("</Address>")
        FilterScheduleSection("<DOB>", "</Status>", False)
        If Val(Mid$(Glyear, 1, 4)) >= 2015 Then
            GenAADHAR()
        End If
        edfunGeneral_1("</PersonalInfo>")
        ' From 2013, the filing-status block is split at the representative-assessee markers and
        ' <PortugeseCC5A>. Earlier years pass it as a single range through </IncomeFromHP>.
        If Val(Mid$(Glyear, 1, 4)) >= 2013 Then
            FilterScheduleSection("<FilingStatus>", "</AsseseeRepFlg>", False)
            FilterScheduleSection("<AssesseeRep>", "</AssesseeRep>", False)
            edfunGeneral_1("</PortugeseCC5A>")
            FilterScheduleSection("</FilingStatus>", "</IncomeFromHP>", False)
        Else
            FilterScheduleSection("<FilingStatus>", "</IncomeFromHP>", False)
        End If
        If Val(Mid$(Glyear, 1, 4)) < 2018 Then
            FilterScheduleSection("<ProfBusGain>", "</ProfBusGain>", False)
        End If
        edfunGeneral_1("<CapGain>")
        FilterScheduleSection("<ShortTerm>", "</ShortTerm>", False)
        ' Before 2012, one range runs from <LongTerm> to </TotalCapGains>. From 2012, long-term
        ' gains and the total closing tag are handled separately.
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            FilterScheduleSection("<LongTerm>", "</LongTerm>", False)
            edfunGeneral_1("</TotalCapGains>")
        Else
            FilterScheduleSection("<LongTerm>", "</TotalCapGains>", False)
        End If
        FilterScheduleSection("</CapGain>", "</IncFromOS>", False)
        FilterScheduleSection("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)
        ' The marker text "<PartB_TTI >" keeps its trailing space, just as "<Refund >",
        ' "<Verification >" and the schedule openers below do, so the literals must stay exactly
        ' as written.
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            FilterScheduleSection("</PartB-TI>", "<PartB_TTI >", False)
            edfunGeneral_1("<ComputationOfTaxLiability>")
        Else
            FilterScheduleSection("</PartB-TI>", "<ComputationOfTaxLiability>", False)
        End If
        If Val(Mid$(Glyear, 1, 4)) >= 2013 Then
            FilterScheduleSection("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        End If
        'TaxPayableOnTI
        FilterScheduleSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        ' The rebate range starts at <Rebate87A> from 2014 and at <RebateUs88E> before that; both
        ' end at </GrossTaxLiability>.
        If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
            FilterScheduleSection("<Rebate87A>", "</GrossTaxLiability>", False)
        Else
            FilterScheduleSection("<RebateUs88E>", "</GrossTaxLiability>", False)
        End If
        If Val(Mid$(Glyear, 1, 4)) >= 2013 Then
            'GrossTaxPayable
            FilterScheduleSection("<GrossTaxPayable>", "</TaxPayAfterCreditUs115JD>", False)
        End If
        'TaxRelief
        FilterScheduleSection("<TaxRelief>", "</TaxRelief>", False)
        'NetTaxLiability
        edfunGeneral_1("<NetTaxLiability>")
        'IntrstPay
        FilterScheduleSection("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")
        'TaxesPaid
        edfunGeneral_1("<TaxPaid>")
        FilterScheduleSection("<TaxesPaid>", "</TaxesPaid>", False)
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")
        ' Refund handling comes in three forms. Before 2012, the marker is "<Refund>" with no
        ' space. For 2012–2014, it is one range from "<Refund >". From 2015, it is built piece by
        ' piece, with bank details from GenBank_2015.
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            'Refund
            If Val(Mid$(Glyear, 1, 4)) >= 2015 Then
                edfunGeneral_1("<Refund >")
                edfunGeneral_1("<RefundDue>")
                GenBank_2015()
                edfunGeneral_1("</Refund>")
            Else
                FilterScheduleSection("<Refund >", "</Refund>", False)
            End If
        Else
            FilterScheduleSection("<Refund>", "</Refund>", False)
        End If
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            edfunGeneral_1("<AssetOutIndiaFlag>")
        End If
        edfunGeneral_1("</PartB_TTI>")
        edfunGeneral_1("<Verification >")
        FilterScheduleSection("<Declaration>", "</Declaration>", False)
        If Val(Mid$(Glyear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<Capacity>")
        End If
        FilterScheduleSection("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>")
        FilterScheduleSection("<TaxReturnPreparer >", "</TaxReturnPreparer>", False)
        ' These ScheduleS and Salaries markers are the only ones passed with leading spaces, and
        ' they must stay that way.
        edfunGeneral_1("    <ScheduleS >")
        If Val(Mid$(Glyear, 1, 4)) >= 2016 Then
            edfunGeneral_SMulti("      <Salaries>", "      </Salaries>")
        Else
            edfunGeneral_S("      <Salaries>", "      </Salaries>")
        End If
        edfunGeneral_1("<TotIncUnderHeadSalaries>")
        edfunGeneral_1("</ScheduleS>")
        ' House property uses four variants: before 2012, edfunGeneral_H; 2012–2014, _2012;
        ' 2015–2016, _2015; 2017–2018, _2017; and 2019 onward, _2019. Each one is wrapped in the
        ' same opening and closing marker calls and followed by the same rent-to-total range.
        If Val(Mid$(Glyear, 1, 4)) < 2012 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")

            FilterScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")

        ElseIf Val(Mid$(Glyear, 1, 4)) >= 2012 And Val(Mid$(Glyear, 1, 4)) < 2015 Then
            edfunGeneral_1("<ScheduleHP >")

            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
            FilterScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")
        Else
            edfunGeneral_1("<ScheduleHP >")
            If Val(Mid$(Glyear, 1, 4)) < 2017 Then
                edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            ElseIf Val(Mid$(Glyear, 1, 4)) < 2019 Then
                edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
            Else
                edfunGeneral_H_2019("<PropertyDetails>", "</PropertyDetails>")
            End If
            FilterScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")
        End If
        edfunGeneral_1("<ScheduleIF >")
        edfunGeneral_2Last("<PartnerFirmDetails>", "</PartnerFirmDetails>", False)
        FilterScheduleSection("<TotalProfitShareAmt>", "</TotalFirmCapBalOn31Mar>", False)
        edfunGeneral_1("</ScheduleIF>")
        ' Before 2014, ScheduleBPA is passed as a single range. From 2014, it is rebuilt from its
        ' partner-firm income rows, the total, and the range from <DeductSchemeUs35AC> to
        ' </NetIncFrmBus>.
        If Val(Mid$(Glyear, 1, 4)) < 2014 Then
            FilterScheduleSection("<ScheduleBPA >", "</ScheduleBPA>", False)
        Else
            edfunGeneral_1("<ScheduleBPA >")
            edfunGeneral_2_SI("<PartnerFirmIncomes>", "</PartnerFirmIncomes>", False)
            FilterScheduleSection("<Total>", "</Total>", False)
            FilterScheduleSection("<DeductSchemeUs35AC>", "</NetIncFrmBus>", False)
            edfunGeneral_1("</ScheduleBPA>")
        End If
        ' Section 23 capital gains before 2014 choose short-term and long-term routines
        ' separately. Short-term uses _2013 for 2013 and the plain routine otherwise. Long-term
        ' uses _2012 for exactly 2012, _2013 for 2013, and the plain routine for 2011 and earlier.
        If Val(Mid$(Glyear, 1, 4)) < 2014 Then
            edfunGeneral_1("<ScheduleCGFor23 >")
            If Val(Mid$(Glyear, 1, 4)) >= 2013 Then
                edfunGeneral_ST_2013("<ShortTermCapGainFor23>", "</ShortTermCapGainFor23>")
            Else
                edfunGeneral_ST("<ShortTermCapGainFor23>", "</ShortTermCapGainFor23>")
            End If
            If Val(Mid$(Glyear, 1, 4)) = 2012 Then
                edfunGeneral_LT_2012("<LongTermCapGain23>", "</LongTermCapGain23>")
            ElseIf Val(Mid$(Glyear, 1, 4)) >= 2013 Then
                edfunGeneral_LT_2013("<LongTermCapGain23>", "</LongTermCapGain23>")
            Else
                edfunGeneral_LT("<LongTermCapGain23>", "</LongTermCapGain23>")
            End If
            edfunGeneral_1("</TotScheduleCGFor23>")
            FilterScheduleSection("<AccruOrRecOfCG>", "</ScheduleCGFor23>", False)
        Else
            CapGain_2014()
        End If

        edfunGeneral_1("<ScheduleOS >")
        ' Before 2013, other-source income up to </TotalOSGross> is a single range. From 2013,
        ' <OthersGrossDtls> rows are split out, and from 2014 the special-rate block and
        ' <GrossAmtChargblNormalRate> are added after the gross total.
        If Val(Mid$(Glyear, 1, 4)) < 2013 Then
            FilterScheduleSection("<IncOthThanOwnRaceHorse>", "</TotalOSGross>", False)
        Else
            FilterScheduleSection("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)

            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            FilterScheduleSection("<OthersGross>", "</TotalOSGross>", False)
            If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
                FilterScheduleSection("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
                edfunGeneral_1("<GrossAmtChargblNormalRate>")
            End If
        End If
        FilterScheduleSection("<Deductions>", "</Deductions>", False)
        edfunGeneral_1("<BalanceNoRaceHorse>")
        edfunGeneral_1("</IncOthThanOwnRaceHorse>")
        ' Before 2014, the lottery and race winnings range is passed through to
        ' </TotOthSrcNoRaceHorse>. From 2014, only that total's marker is handled.
        If Val(Mid$(Glyear, 1, 4)) < 2014 Then
            FilterScheduleSection("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
        Else
            edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        End If
        FilterScheduleSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            edfunGeneral_1("<IncChargeable>")
        End If
        edfunGeneral_1("</ScheduleOS>")
        FilterScheduleSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        FilterScheduleSection("<ScheduleCFL >", "</ScheduleCFL>", False)
        ' Chapter VIA ranges depend on the year. Before 2013, the range runs to </Section80QQB>
        ' and then the totals follow. For exactly 2013, it runs to </Section80TTA>. From 2014, an
        ' extra range from <Section80CCG> to </Section80TTA> sits between the two.
        If Val(Mid$(Glyear, 1, 4)) < 2013 Then
            FilterScheduleSection("<ScheduleVIA >", "</Section80QQB>", False)
            FilterScheduleSection("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        ElseIf Val(Mid$(Glyear, 1, 4)) >= 2014 Then
            FilterScheduleSection("<ScheduleVIA >", "</Section80QQB>", False)
            FilterScheduleSection("<Section80CCG>", "</Section80TTA>", False)
            FilterScheduleSection("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        Else
            FilterScheduleSection("<ScheduleVIA >", "</Section80TTA>", False)
            FilterScheduleSection("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        End If
        ' The marker "<Schedule80G" is passed without a closing bracket. The four donation
        ' categories are then handled in a fixed order.
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            edfunGeneral_1("<Schedule80G")
            edfunGeneral_80("<Don100Percent>", "</Don100Percent>")
            edfunGeneral_80("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            edfunGeneral_80("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            edfunGeneral_80("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            ' The two 80G totals swap order from 2018: before that, eligible comes before total;
            ' from 2018, total comes before eligible.
            If Val(Mid$(Glyear, 1, 4)) < 2018 Then
                edfunGeneral_1("<TotalEligibleDonationsUs80G>")
                edfunGeneral_1("<TotalDonationsUs80G>")
            Else
                edfunGeneral_1("<TotalDonationsUs80G>")
                edfunGeneral_1("<TotalEligibleDonationsUs80G>")
            End If
            edfunGeneral_1("</Schedule80G>")
        End If
        FilterScheduleSection("<ScheduleSPI >", "</ScheduleSPI>", False)
        edfunGeneral_1("<ScheduleSI >")
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        edfunGeneral_1("</TotSplRateIncTax>")
        edfunGeneral_1("</ScheduleSI>")
        FilterScheduleSection("<ScheduleEI >", "</ScheduleEI>", False)
        If Val(Mid$(Glyear, 1, 4)) < 2011 Then
            FilterScheduleSection("<ScheduleAIR >", "</ScheduleAIR>", False)
        End If
        edfunGeneral_1("<ScheduleIT >")
        edfunGeneral_IT("<TaxPayment>", "</TaxPayment>")
        ' A total element is added only when its running amount is positive, so a year with no tax
        ' payments gets no <TotalTaxPayments> line at all. The TDS1, TDS2 and TCS totals below
        ' follow the same rule.
        If Val(Mid$(Glyear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
            ADDSTR("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
        End If
        edfunGeneral_1("</ScheduleIT>")
        edfunGeneral_1("<ScheduleTDS1 >")
        edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>")
        If Val(Mid$(Glyear, 1, 4)) >= 2015 And TDSONSAL_2015 > 0 Then

            ADDSTR("<TotalTDSonSalaries>" & TDSONSAL_2015 & "</TotalTDSonSalaries>")
        End If
        edfunGeneral_1("</ScheduleTDS1>")
        edfunGeneral_1("<ScheduleTDS2 >")
        If Val(Mid$(Glyear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>")
        Else
            ' The same routine builds both TDS2 and TDS3 from 2014 onward. The third argument, 1
            ' here and 2 for TDS3, is the only difference between the two calls.
            edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If
        If Val(Mid$(Glyear, 1, 4)) >= 2015 And TDSOTHSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If
        edfunGeneral_1("</ScheduleTDS2>")
        'Schedule TDS-3
        If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >")
            edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            ' Here the test is on TDS3OTHSAL_Count rather than on the amount, so a schedule that
            ' has rows but a zero total still gets a <TotalTDS3OnOthThanSal> element.
            If Val(Mid$(Glyear, 1, 4)) >= 2015 And TDS3OTHSAL_Count > 0 Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            edfunGeneral_1("</ScheduleTDS3>")
        End If
        If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTCS >")
            edfunGeneral_TCS("<TCS>", "</TCS>")
            If Val(Mid$(Glyear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
                ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
            End If
            edfunGeneral_1("</ScheduleTCS>")
        End If
        ' The tail depends on the year. Before 2012, one range from </ZALVERIX3> to </ZALVERIX>
        ' closes the file. 2012 passes TR1 as a range. 2013 builds FSI inside the
        ' ZALVERIXScheduleFSI wrapper. 2014 onward builds FSI from _dataSet. Each year from 2013
        ' then rebuilds TR1 and its totals.
        If Val(Mid$(Glyear, 1, 4)) >= 2012 Then
            If Val(Mid$(Glyear, 1, 4)) < 2013 Then
                FilterScheduleSection("<ScheduleTR1 >", "</ScheduleTR1>", False)
            Else
                If Val(Mid$(Glyear, 1, 4)) < 2014 Then
                    edfunGeneral_1("<ZALVERIXScheduleFSI >")
                    edfunGeneral_2_SI("<ScheduleFSI>", "</ScheduleFSI>", False)
                    edfunGeneral_1("<TotalIncomeOutIndia>")
                    edfunGeneral_1("<TotalIncomeOutIndiaDTAA>")
                    edfunGeneral_1("<TotalIncomeOutIndiaWoDTAA>")
                    edfunGeneral_1("</ZALVERIXScheduleFSI>")
                End If
                If Val(Mid$(Glyear, 1, 4)) >= 2014 Then
                    ScheduleFSI_2014_Details(_dataSet)
                End If
                edfunGeneral_1("<ScheduleTR1 >")
                edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
                edfunGeneral_1("<TotalTaxPaidOutsideIndia>")

                edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
                edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
                edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndFlg>")
                edfunGeneral_1("</ScheduleTR1>")
            End If
            FilterScheduleSection("<ScheduleFA >", "</ScheduleFA>", False)
            ' The AL section is added only from 2013: GenAL for 2013–2016 and GenAL17 from 2017.
            ' For 2012, the code goes straight from ScheduleFA to the closing tags.
            If Val(Mid$(Glyear, 1, 4)) >= 2013 And Val(Mid$(Glyear, 1, 4)) < 2017 Then
                GenAL()
            ElseIf Val(Mid$(Glyear, 1, 4)) >= 2017 Then
                GenAL17()
            End If

            ' From 2017 the inner closing tag written is </ZALVERIX2>, not </ZALVERIX3>.
            If Val(Mid$(Glyear, 1, 4)) >= 2017 Then
                edfunGeneral_1("</ZALVERIX2>")

            Else
                edfunGeneral_1("</ZALVERIX3>")
            End If
            ' True is passed only with the final </ZALVERIX> marker, on both branches of the year
            ' test.
            edfunGeneral_1("</ZALVERIX>", True)
        Else
            FilterScheduleSection("</ZALVERIX3>", "</ZALVERIX>", True)
        End If
        ' Again an exact string match. Every value not among these seven, including all years from
        ' 2014-15 and values that are not numeric, runs edfunGeneral_ZALVERIX_2014.
        If Glyear = "2007-08" Then
            edfunGeneral_ZALVERIX()
        ElseIf Glyear = "2008-09" Then
            edfunGeneral_ZALVERIX_2008()
        ElseIf Glyear = "2009-10" Then
            edfunGeneral_ZALVERIX_2009()
        ElseIf Glyear = "2010-11" Then
            edfunGeneral_ZALVERIX_2010()
        ElseIf Glyear = "2011-12" Then
            edfunGeneral_ZALVERIX_2011()
        ElseIf Glyear = "2012-13" Then
            edfunGeneral_ZALVERIX_2012()
        ElseIf Glyear = "2013-14" Then
            edfunGeneral_ZALVERIX_2013()
        Else
            edfunGeneral_ZALVERIX_2014()
        End If
        ' These two run after the year-specific routine for every year, and they are the last
        ' steps before the digest check.
        edfunGeneral_ZALVERIX1()
        Remarks()
        ' "-" is the placeholder in <ZALVERIXForm:Digest>. It stays in the file for years before 2015,
        ' and also when iTAX_ZALVERIX.exe is absent.
        Dim strRetDigest As String = "-"
        ' The digest step is skipped entirely before 2015, which leaves the "-" placeholder in
        ' place.
        If Val(Mid$(Glyear, 1, 4)) >= 2015 Then
            Dim objFileInfo As System.IO.FileInfo = Nothing
            Dim objProcess As Process = Nothing
            ' The path is joined with a literal backslash, so it assumes Application.StartupPath
            ' has no trailing separator.
            objFileInfo = New System.IO.FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If objFileInfo.Exists Then
                If Val(Mid$(Glyear, 1, 4)) = 2015 Then
                    ' The argument is three parts joined by "^", with ClientPath in the middle.
                    ' For 2016 it reads "SOFTWARE_ID_2016^" + ClientPath + "^SOFTWARE_KEY_2016".
                    ' Any year from 2020 on reuses the 2020 pair, and since every year from 2015
                    ' matches a branch, objProcess is set before the wait.
                    objProcess = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2015^" & ClientPath & "^SOFTWARE_KEY_2015")
                ElseIf Val(Mid$(Glyear, 1, 4)) = 2016 Then
                    objProcess = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2016^" & ClientPath & "^SOFTWARE_KEY_2016")
                ElseIf Val(Mid$(Glyear, 1, 4)) = 2017 Then
                    objProcess = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2017^" & ClientPath & "^SOFTWARE_KEY_2017")
                ElseIf Val(Mid$(Glyear, 1, 4)) = 2018 Then
                    objProcess = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2018^" & ClientPath & "^SOFTWARE_KEY_2018")
                ElseIf Val(Mid$(Glyear, 1, 4)) = 2019 Then
                    objProcess = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2019^" & ClientPath & "^SOFTWARE_KEY_2019")
                ElseIf Val(Mid$(Glyear, 1, 4)) >= 2020 Then
                    objProcess = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2020^" & ClientPath & "^SOFTWARE_KEY_2020")
                End If

                ' This loop spins on the calling thread until the utility exits. TempZALVERIX.ini is
                ' read only after that.
                While objProcess.HasExited = False
                End While

                Dim clsIni As New clsIniFile
                clsIni.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                ' The key is ClientPath with every space removed, so "C:\My Files\r.xml" is looked
                ' up as "C:\MyFiles\r.xml". In the returned value, each "###1234###" is replaced
                ' with "=" before use.
                strRetDigest = Replace(CStr(clsIni.GetValue("ZALVERIX", Replace(ClientPath, " ", ""))), "###1234###", "=")
                clsIni = Nothing

                ' FileMode.Open requires ClientPath to exist, and it does because WriteXml created
                ' it earlier.
                _sourceStream = New System.IO.FileStream(ClientPath, System.IO.FileMode.Open)
                ' Create mode empties anything already in ClientPath_Dup, so a copy left over from
                ' an earlier run does not end up in the final file.
                Dim fs11 As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Create)

                Dim st1 As New System.IO.StreamWriter(fs11)
                Dim sr1 As New System.IO.StreamReader(_sourceStream)
                Dim s1 As String

                ' The file is copied line by line. The replacement matches only the exact one-line
                ' placeholder element, so if the placeholder is formatted differently or split
                ' across lines, that line is copied unchanged.
                While sr1.Peek > -1
                    s1 = sr1.ReadLine
                    s1 = Replace(s1, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & strRetDigest & "</ZALVERIXForm:Digest>")
                    ' WriteLine adds a line break after every line, so the copy ends with a
                    ' newline even if the source did not.
                    st1.WriteLine(s1)
                End While

                ' Closing the reader also closes _sourceStream and frees ClientPath for the
                ' overwrite below. Closing the writer flushes the "_Dup" file, so the copy is
                ' complete before CopyTo reads it.
                sr1.Close()
                st1.Close()

                Dim objInfo As New IO.FileInfo(ClientPath & "_Dup")
                Dim objfileinfo12 As IO.FileInfo

                ' CopyTo with overwrite set to True replaces ClientPath with the copy that holds
                ' the digest, and the temporary "_Dup" file is then deleted.
                objfileinfo12 = objInfo.CopyTo(ClientPath, True)
                objInfo.Delete()
            Else
                ' When the utility is missing, no digest is fetched, and the file already written
                ' keeps the "-" placeholder.
                MsgBox("Please update the software to generate the return")
            End If
        End If
    End Sub
End Class

' Builds the return file for the selected year in two stages. First, a chain of clsMain loaders
' fills the shared DataSet ds, which is written once as XML to ClientPath. Then RemoveRows_Xml,
' EditXmlFile and a long run of edfunGeneral_* calls take tag names in sequence, either singly or
' as start/end pairs, schedule by schedule. The first four characters of GlYear, read with Val,
' pick both the loader variants and the tag ranges, so a year branch added on one side usually
' needs its partner on the other. From 2015 on, a helper executable processes the finished file,
' and the value it leaves in an INI file is written into the Digest element.
#Region "Imports"
Imports System.IO
Imports System.Data.OleDb
Imports ADODB
Imports System.Data.SqlClient
Imports System.IO.File


#End Region
Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form


#Region "Procedures"


    ''' <summary>
    ''' Runs the whole pipeline in a fixed order: load ds, write the XML, tag passes, closing root
    ''' tags, year-specific and common finishing routines, then the digest step from 2015. It relies
    ''' on the form-level GlYear, ClientPath, ds and fs.
    ''' </summary>
    Private Sub FillMainForm()


        ' Only assigned when the helper executable exists and the year is 2015 or later; outside
        ' that block it stays Nothing.
        Dim pro As Process

        ' Reads ClientPath line by line during the digest rewrite near the end.
        Dim objRead As System.IO.StreamReader
        Dim clsMain As New clsMain

        ' Every loader receives the same ds, so whatever they add is serialized together by the
        ' single WriteXml call below.
        clsMain.CreationInfo_Details(ds)

        clsMain.Form_ZALVERIX2_Details(ds)

        clsMain.PartA_GEN1_Details(ds)

        clsMain.PartB_TI_Details(ds)

        clsMain.PartB_TTI_Details(ds)

        clsMain.Verification_Details(ds)

        clsMain.TRP_Details(ds)

        ' Val(Mid(GlYear,1,4)) reads the leading year. For example, "2016-17" gives 2016 and
        ' selects the multi-salary loader, while "2015-16" gives 2015 and selects
        ' ScheduleS_Details. This choice must agree with the Salaries branch further down.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            clsMain.ScheduleS_DetailsMulti(ds)
        Else
            clsMain.ScheduleS_Details(ds)
        End If

        clsMain.ScheduleHP_Details(ds)

        ' Three ranges: below 2012 uses ScheduleCGFor23_Details, 2012–2013 uses the _2012 variant,
        ' and 2014 onward loads nothing here. For those later years, capital gains are produced by
        ' CapGain_2014 in the tag pass.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            clsMain.ScheduleCGFor23_Details(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
            clsMain.ScheduleCGFor23_Details_2012(ds)
        End If

        clsMain.ScheduleOS_Details(ds)

        clsMain.ScheduleCYLA_Details(ds)

        ' The 2014 split matches no later tag branch, because the BFLA output always goes through
        ' edfunGeneral_BFLA.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            clsMain.ScheduleBFLA_Details_2014(ds)
        Else
            clsMain.ScheduleBFLA_Details(ds)
        End If

        ' The exact string "2007-08" is checked before the numeric test. Years "2008-09" through
        ' "2011-12" fall through to the _2008 loader, and 2012 or later uses _2012.
        If GlYear = "2007-08" Then
            clsMain.ScheduleCFL_Details(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 Then
            clsMain.ScheduleCFL_Details_2012(ds)
        Else
            clsMain.ScheduleCFL_Details_2008(ds)
        End If

        clsMain.ScheduleVIA_Details(ds)

        clsMain.ScheduleSPI_Details(ds)

        clsMain.ScheduleSI_Details(ds)

        clsMain.ScheduleEI_Details(ds)

        clsMain.ScheduleIT_Details(ds)

        ' ScheduleAIR is loaded only before 2011, matching the ScheduleAIR tag range emitted under
        ' the same condition later.
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            clsMain.ScheduleAIR_Details(ds)
        End If

        clsMain.ScheduleTDS1_Details(ds)

        clsMain.ScheduleTDS2_Details(ds)
        ' TDS3 is loaded from 2014 and TCS from 2016; their schedules are emitted under the same
        ' year tests further down.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            clsMain.ScheduleTDS3_Details(ds)
        End If


        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            clsMain.ScheduleTCS_Details(ds)
        End If

        ' From 2012 the 80G, TR1 and FA data are loaded, with FSI loaded here only for 2013. For
        ' 2014 onward, FSI comes from ScheduleFSI_2014_Details in the tag pass instead.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            clsMain.Schedule80G_Details(ds)
            If Val(Mid(GlYear, 1, 4)) = 2013 Then
                clsMain.ScheduleFSI_Details(ds)
            End If
            clsMain.ScheduleTR1_Details(ds)

            clsMain.ScheduleFA_Details(ds)
        End If

        ' Serializes ds to ClientPath once, after every loader has run. Rows added to ds after
        ' this call do not appear in this write.
        ds.WriteXml(ClientPath)


        RemoveRows_Xml()

        EditXmlFile()


        'Part A - GEN1
        '<AssesseeName>
        edfunGeneral_2("<AssesseeName>", "</AssesseeName>", False)
        '<PAN>
        edfunGeneral_1("<PAN>", False)
        ' Address is opened as a range ending at </PinCode>. Phone, MobileNo (2011 onward) and
        ' EmailAddress follow, and only then is </Address> passed on its own, so those elements
        ' are handled in that order.
        edfunGeneral_2("<Address>", "</PinCode>", False)
        edfunGeneral_2("<Phone>", "</Phone>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            edfunGeneral_1("<MobileNo>", False)
        End If
        edfunGeneral_1("<EmailAddress>", False)

        edfunGeneral_1("</Address>", False)
        edfunGeneral_2("<DOB>", "</Status>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' From 2015 the Aadhaar output is generated between the Status range and the closing
            ' </PersonalInfo>.
            GenAADHAR()

        End If


        edfunGeneral_1("</PersonalInfo>", False)

        ' From 2013 FilingStatus is handled in pieces: up to AsseseeRepFlg, the AssesseeRep block,
        ' the PortugeseCC5A close, notice details (2014 onward), then the rest up to
        ' </IncomeFromHP>. Earlier years use one range for all of it.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then

            edfunGeneral_2("<FilingStatus>", "</AsseseeRepFlg>", False)
            edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>", False)

            edfunGeneral_1("</PortugeseCC5A>", False)

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then

                FillNotice()

            End If

            edfunGeneral_2("</FilingStatus>", "</IncomeFromHP>", False)
        Else
            edfunGeneral_2("<FilingStatus>", "</IncomeFromHP>", False)
        End If

        '------------------------------------------------------------------
        edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)
        '------------------------------------------------------------------

        'Capital gains
        '------------------------------------------------------------------
        edfunGeneral_1("<CapGain>", False)
        edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)


        ' From 2012 LongTerm closes at its own end tag and </TotalCapGains> is passed separately.
        ' Earlier years cover LongTerm through TotalCapGains as one range.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
            edfunGeneral_1("</TotalCapGains>", False)
        Else
            edfunGeneral_2("<LongTerm>", "</TotalCapGains>", False)
        End If
        edfunGeneral_2("</CapGain>", "</IncFromOS>", False)
        '------------------------------------------------------------------


        'Ch Via(Deduction)
        '------------------------------------------------------------------
        edfunGeneral_2("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' From 2012, "<PartB_TTI >" ends the range and ComputationOfTaxLiability is passed by
            ' itself. Earlier years run straight to ComputationOfTaxLiability. Tag strings are
            ' passed exactly as written, including any space before '>'.
            edfunGeneral_2("</PartB-TI>", "<PartB_TTI >", False)
            edfunGeneral_1("<ComputationOfTaxLiability>", False)
        Else
            edfunGeneral_2("</PartB-TI>", "<ComputationOfTaxLiability>", False)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        End If

        edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)

        ' The rebate element that opens this range is Rebate87A from 2014 and RebateUs88E before
        ' that; both ranges end at GrossTaxLiability.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_2("<Rebate87A>", "</GrossTaxLiability>", False)
        Else
            edfunGeneral_2("<RebateUs88E>", "</GrossTaxLiability>", False)
        End If

        ' Present only from 2013: the range from GrossTaxPayable to TaxPayAfterCreditUs115JD.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_2("<GrossTaxPayable>", "</TaxPayAfterCreditUs115JD>", False)
        End If


        edfunGeneral_2("<TaxRelief>", "</TaxRelief>", False)

        edfunGeneral_1("<NetTaxLiability>", False)


        edfunGeneral_2("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>", False)
        edfunGeneral_1("</ComputationOfTaxLiability>", False)

        'Tax Paid Section
        edfunGeneral_1("<TaxPaid>", False)
        edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>", False)
        ' The balance-payable tag uses its own routine, edfunGeneral_BAL, rather than the generic
        ' single or pair helpers.
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' There are three Refund forms. From 2015 it is split, with GenBank_2015 placed
            ' between RefundDue and </Refund>. For 2012–2014 it is one range starting at "<Refund
            ' >", and before 2012 one range starting at "<Refund>".
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then

                edfunGeneral_1("<Refund >", False)
                edfunGeneral_1("<RefundDue>", False)
                GenBank_2015()
                edfunGeneral_1("</Refund>", False)

            Else
                edfunGeneral_2("<Refund >", "</Refund>", False)
            End If
        Else
            edfunGeneral_2("<Refund>", "</Refund>", False)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' AssetOutIndiaFlag is emitted only from 2012.
            edfunGeneral_1("<AssetOutIndiaFlag>", False)
        End If

        'Taxpayments
        '------------------------------------------------------------------
        edfunGeneral_1("</PartB_TTI>", False)
        '------------------------------------------------------------------

        'Verification
        '--------------------------------------
        edfunGeneral_1("<Verification >", False)
        edfunGeneral_2("<Declaration>", "</Declaration>", False)
        edfunGeneral_2("<Place>", "</Date>", False)

        edfunGeneral_1("</Verification>", False)

        'TaxPreparer
        '-------------------------------------------
        edfunGeneral_2("<TaxReturnPreparer >", "</TaxReturnPreparer>", False)

        'SchS
        edfunGeneral_1("    <ScheduleS >", False)

        ' From 2016 salaries go through the multi-entry routine, matching ScheduleS_DetailsMulti
        ' loaded for the same years.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then

            edfunGeneral_SMulti("      <Salaries>", "      </Salaries>")
        Else
            edfunGeneral_S("      <Salaries>", "      </Salaries>")
        End If
        edfunGeneral_1("<TotIncUnderHeadSalaries>", False)
        edfunGeneral_1("</ScheduleS>", False)

        'SchHP
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            ' House property has three year bands with their own property-detail routines: before
            ' 2012, 2012–2014, and 2015 onward. The surrounding tags are identical in all three
            ' bands.
            edfunGeneral_1("<ScheduleHP >", False)
            edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>", False)

        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2015 Then
            edfunGeneral_1("<ScheduleHP >", False)
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>", False)
        Else
            edfunGeneral_1("<ScheduleHP >", False)
            edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>", False)
        End If
        'Schedulecgfor23
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' ScheduleCGFor23 exists only before 2014. The short-term routine switches at 2013,
            ' and the long-term routine has separate versions for 2012, 2013 and earlier years.
            ' For 2014 onward, CapGain_2014 replaces the whole block.
            edfunGeneral_1("<ScheduleCGFor23 >", False)
            If Val(Mid(GlYear, 1, 4)) >= 2013 Then
                edfunGeneral_ST_2013("<ShortTermCapGainFor23>", "</ShortTermCapGainFor23>")
            Else
                edfunGeneral_ST("<ShortTermCapGainFor23>", "</ShortTermCapGainFor23>")
            End If
            If Val(Mid(GlYear, 1, 4)) = 2012 Then
                edfunGeneral_LT_2012("<LongTermCapGain23>", "</LongTermCapGain23>")
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2013 Then
                edfunGeneral_LT_2013("<LongTermCapGain23>", "</LongTermCapGain23>")
            Else
                edfunGeneral_LT("<LongTermCapGain23>", "</LongTermCapGain23>")
            End If

            edfunGeneral_1("</TotScheduleCGFor23>", False)
            edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCGFor23>", False)
        Else
            CapGain_2014()

        End If

        'SchOS
        edfunGeneral_1("<ScheduleOS >", False)

        ' Before 2013 the other-sources gross runs as one range to TotalOSGross. From 2013 it
        ' stops at RentFromMachPlantBldgs, so OthersGrossDtls can use its own routine. The
        ' special-rate and normal-rate elements are added from 2014.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</TotalOSGross>", False)
        Else
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            edfunGeneral_2("<OthersGross>", "</TotalOSGross>", False)

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then

                edfunGeneral_2("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
                edfunGeneral_1("<GrossAmtChargblNormalRate>", False)

            End If

        End If

        edfunGeneral_2("<Deductions>", "</Deductions>", False)

        edfunGeneral_1("<BalanceNoRaceHorse>", False)
        edfunGeneral_1("</IncOthThanOwnRaceHorse>", False)

        ' The lottery-winnings range exists before 2014; from 2014 only TotOthSrcNoRaceHorse is
        ' emitted.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
        Else
            edfunGeneral_1("<TotOthSrcNoRaceHorse>", False)
        End If

        edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_1("<IncChargeable>", False)

        End If

        edfunGeneral_1("</ScheduleOS>", False)


        'CYLA
        edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>", False)

        'BFLA
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")

        'CFL
        edfunGeneral_2("<ScheduleCFL >", "</ScheduleCFL>", False)

        'VIA
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            ' Chapter VIA ends at Section80QQB before 2013 and at Section80TTA in 2013. From 2014
            ' it is split so that the range from Section80CCG to Section80TTA is handled
            ' separately.
            edfunGeneral_2("<ScheduleVIA >", "</Section80QQB>", False)
            edfunGeneral_2("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                edfunGeneral_2("<ScheduleVIA >", "</Section80QQB>", False)
                edfunGeneral_2("<Section80CCG>", "</Section80TTA>", False)
                edfunGeneral_2("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
            Else
                edfunGeneral_2("<ScheduleVIA >", "</Section80TTA>", False)
                edfunGeneral_2("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
            End If
        End If
        'Sch 80G

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' From 2012 each of the four donation categories goes through edfunGeneral_80,
            ' followed by the eligible and total 80G figures.
            edfunGeneral_1("<Schedule80G", False)
            edfunGeneral_80("<Don100Percent>", "</Don100Percent>")
            edfunGeneral_80("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            edfunGeneral_80("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            edfunGeneral_80("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            edfunGeneral_1("<TotalEligibleDonationsUs80G>", False)
            edfunGeneral_1("<TotalDonationsUs80G>", False)
            edfunGeneral_1("</Schedule80G>", False)
        End If


        'SPI
        edfunGeneral_2("<ScheduleSPI >", "</ScheduleSPI>", False)

        'Sc SI
        edfunGeneral_1("<ScheduleSI >", False)
        ' Special-rate income rows use the _SI variant of the pair routine.
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        edfunGeneral_1("</TotSplRateIncTax>", False)
        edfunGeneral_1("</ScheduleSI>", False)

        'Sc EI
        edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>", False)

        'Sch AIR
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            edfunGeneral_2("<ScheduleAIR >", "</ScheduleAIR>", False)
        End If


        'TaxPayments
        'Schedule-IT
        edfunGeneral_1("<ScheduleIT >", False)
        edfunGeneral_IT("<TaxPayment>", "</TaxPayment>")

        ' The total is written directly with ADDSTR only when positive. For example, a value of 0
        ' omits TotalTaxPayments entirely.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
            ADDSTR("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")

        End If

        edfunGeneral_1("</ScheduleIT>", False)


        'Schedule TDS 1
        edfunGeneral_1("<ScheduleTDS1 >", False)

        edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>")
        ' As with tax payments, TotalTDSonSalaries appears from 2015 only when the accumulated
        ' value is above zero.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TDSONSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonSalaries>" & TDSONSAL_2015 & "</TotalTDSonSalaries>")
        End If

        edfunGeneral_1("</ScheduleTDS1>", False)

        'Schedule TDS 2
        edfunGeneral_1("<ScheduleTDS2 >", False)

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>")
        Else
            ' From 2014 TDS2 and TDS3 share edfunGeneral_TDS2_2014, distinguished by the last
            ' argument: 1 here and 2 for TDS3.
            edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2015 And TDSOTHSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If

        edfunGeneral_1("</ScheduleTDS2>", False)

        'Schedule TDS 3
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >", False)
            edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            ' Unlike the other totals, this one is also written when TempT3 is True. For example,
            ' a total of 0 with TempT3 True writes the element with 0.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDS3OTHSAL_2015 > 0 Or TempT3 = True) Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            edfunGeneral_1("</ScheduleTDS3>", False)
        End If
        'Schedule TCS
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            edfunGeneral_1("<ScheduleTCS >", False)
            edfunGeneral_TCS("<TCS>", "</TCS>")

            ' TotalSchTCS is added only when TCS_2016 is positive.
            If Val(Mid(GlYear, 1, 4)) >= 2016 And TCS_2016 > 0 Then
                ADDSTR("<TotalSchTCS>" & TCS_2016 & "</TotalSchTCS>")
            End If

            edfunGeneral_1("</ScheduleTCS>", False)

        End If

        ' From 2012, ScheduleTR1 is one range for 2012. For 2013 the FSI block comes first, then
        ' TR1 in pieces. For 2014 onward, ScheduleFSI_2014_Details(ds) is called before the same
        ' TR1 pieces.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                'Schedule TR 
                edfunGeneral_2("<ScheduleTR1 >", "</ScheduleTR1>", False)
            Else


                If Val(Mid(GlYear, 1, 4)) < 2014 Then

                    edfunGeneral_1("<ZALVERIXScheduleFSI >", False)
                    edfunGeneral_2_SI("<ScheduleFSI>", "</ScheduleFSI>", False)
                    edfunGeneral_1("<TotalIncomeOutIndia>", False)
                    edfunGeneral_1("<TotalIncomeOutIndiaDTAA>", False)
                    edfunGeneral_1("<TotalIncomeOutIndiaWoDTAA>", False)
                    edfunGeneral_1("</ZALVERIXScheduleFSI>", False)


                End If

                If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                    ScheduleFSI_2014_Details(ds)
                End If

                'Schedule TR 
                edfunGeneral_1("<ScheduleTR1 >", False)
                edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
                edfunGeneral_1("<TotalTaxPaidOutsideIndia>", False)
                edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>", False)
                edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>", False)
                edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>", False)
                edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>", False)
                edfunGeneral_1("<TaxPaidOutsideIndFlg>", False)
                edfunGeneral_1("</ScheduleTR1>", False)

            End If


            'Schedule FA
            edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>", False)


            ' From 2016 GenAL runs after ScheduleFA and before the closing root tags.
            If Val(Mid(GlYear, 1, 4)) >= 2016 Then
                GenAL()
            End If


            ' The root is closed with two single-tag calls, and only the last one passes True.
            ' Before 2012 both closing tags go as one range, again with True.
            edfunGeneral_1("</ZALVERIX2>", False)
            edfunGeneral_1("</ZALVERIX>", True)
        Else

            edfunGeneral_2("</ZALVERIX2>", "</ZALVERIX>", True)

        End If


        ' Finishing routines are chosen by exact GlYear string; any year not listed, including
        ' everything after "2013-14", uses the _2014 routine.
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
        Else
            edfunGeneral_ZALVERIX_2014()
        End If

        edfunGeneral_ZALVERIX1()
        Remarks()
        Dim uniqueno As String
        ' "-" matches the placeholder text searched for in the Digest element, so it is the value
        ' the digest holds until the helper supplies one.
        uniqueno = "-"

        If Val(Mid(GlYear, 1, 4)) >= 2015 Then


            Dim IndiaGovFileObj As FileInfo
            ' The helper must sit in the application's startup folder; if it is missing, the user
            ' is told to update and the digest step is skipped.
            IndiaGovFileObj = New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If IndiaGovFileObj.Exists = True Then
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    ' Arguments are caret-separated: a year-specific number, the output path, and
                    ' a key. The year picks which set is used.
                    pro = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^YOUR_2015_KEY")

                ElseIf Val(Mid(GlYear, 1, 4)) >= 2016 Then
                    pro = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^YOUR_2016_KEY")
                End If

                ' Polls HasExited until the helper ends, then reads section ZALVERIX of
                ' TempZALVERIX.ini. The key is ClientPath with all spaces removed, e.g. "C:\My
                ' Files\r.xml" becomes "C:\MyFiles\r.xml". Each "###1234###" in the value is
                ' replaced by "=".
                Do While True
                    If pro.HasExited = True Then
                        Dim Work As New clsIniFile
                        Work.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                        uniqueno = Microsoft.VisualBasic.Strings.Replace(Work.GetValue("ZALVERIX", Microsoft.VisualBasic.Strings.Replace(ClientPath, " ", "")), "###1234###", "=")
                        Work = Nothing
                        Exit Do
                    End If
                Loop

                ' The file is rewritten through ClientPath & "_Dup". Only a line containing
                ' exactly the placeholder Digest element is changed, so one split across lines or
                ' spaced differently is left as is.
                fs = New FileStream(ClientPath, FileMode.Open)
                Dim dup As New FileStream(ClientPath & "_Dup", FileMode.Create)
                Dim objSW As StreamWriter = New StreamWriter(dup)
                Dim sline As String
                objRead = New System.IO.StreamReader(fs)
                Do While objRead.Peek() > -1
                    sline = objRead.ReadLine()
                    sline = Microsoft.VisualBasic.Strings.Replace(sline, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & uniqueno & "</ZALVERIXForm:Digest>")
                    objSW.WriteLine(sline)
                Loop
                ' Closing the reader also closes fs, which releases ClientPath before CopyTo
                ' overwrites it.
                objRead.Close()
                objSW.Close()
                Dim A_FileObj As New FileInfo(ClientPath & "_Dup")
                ' CopyTo with overwrite True replaces the original with the rewritten copy, after
                ' which the temporary _Dup file is deleted.
                Dim A_FileCopy As FileInfo = A_FileObj.CopyTo(ClientPath, True)
                A_FileObj.Delete()


            Else
                ' Reached when the helper executable is absent, for any year from 2015. The XML
                ' has been written, but its digest still holds "-".
                MsgBox("Please update the software to generate the return")

            End If

        End If

    End Sub

#End Region

End Class

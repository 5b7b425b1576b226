' Builds the year's return file at ClientPath in stages and, for 2015 and later, stamps it with a
' digest. FillMainForm_2019 first has a clsMain fill the shared dataset ds schedule by schedule
' and writes it out with WriteXml. It then runs a long, fixed sequence of section calls whose
' start and end tag arguments follow the element nesting of the return, branching on the year
' taken from GlYear and on flags such as GLStatus and GLManu. After the closing root tag it runs
' correction passes and a year-picked edfunGeneral_ZALVERIX variant. It then launches
' iTAX_ZALVERIX.exe, reads the digest back from TempZALVERIX.ini and rewrites the file through a
' ClientPath_Dup copy. FillSchPTI, called only for 2020 and later, appends stored SCHPTI text rows
' to that _Dup path.
Partial Public Class ZalverixJsonForm
    Inherits Form

    ''' <summary>
    ''' Class-level flag, False by default, that is read only after F_BSXML("OI"); while it is
    ''' False, a zero AmountOfExpDisAllwUs14A element is written into PARTA_OI.
    ''' </summary>
    Dim OI14A As Boolean
    ''' <summary>
    ''' Every step below is order-dependent: opening tags, filler calls and closing tags are issued
    ''' in the nesting order of the return, so moving one call moves its output to a different place
    ''' in the file.
    ''' </summary>
    Private Sub FillMainForm_2019()


        Dim clsM As New clsMain


        ' Each clsMain call receives the same dataset ds and adds its schedule's data to it; all
        ' of them must run before ds.WriteXml, because nothing is added to ds afterwards.
        clsM.CreationInfo_Details(ds)
        clsM.Form_ZALVERIX4_Details(ds)

        clsM.PartA_GEN1_Details(ds)
        clsM.PartA_GEN2_Details(ds)

        clsM.PartB_QD_Details(ds)
        clsM.ScheduleVIA_Details(ds)
        clsM.PartB_TI_Details(ds)
        clsM.PartB_TTI_Details(ds)

        clsM.Verification_Details(ds)
        clsM.TRP_Details(ds)
        clsM.ScheduleS_DetailsMulti(ds)

        clsM.ScheduleHP_Details_2017(ds)

        clsM.ZALVERIX4ScheduleBP_Details(ds)

        clsM.ScheduleDPM_Details(ds)

        clsM.ScheduleDOA_Details(ds)

        clsM.ScheduleDEP_Details(ds)

        clsM.ScheduleDCG_Details(ds)

        clsM.ScheduleESR_Details(ds)

        clsM.ScheduleOS_Details(ds)

        clsM.ScheduleCYLA_Details(ds)

        clsM.ScheduleBFLA_Details(ds)

        ' The year is the numeric value of GlYear's first four characters, e.g. "2019-20" gives
        ' 2019. Val of non-numeric text is 0, so a malformed GlYear falls into every "< year"
        ' branch.
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            ' The CFL data is only put into ds before 2020; for 2020 and later,
            ' ScheduleCFL_Details_2020 is called after WriteXml instead, in the CFL step further
            ' down.
            clsM.ScheduleCFL_Details_2019(ds)
        End If

        clsM.ScheduleUD(ds)

        clsM.Schedule80G_Details_2019(ds)

        clsM.Schedule80_IA_Details(ds)

        clsM.ScheduleSTTR_Details(ds)
        clsM.ScheduleSPI_Details(ds)
        clsM.ScheduleSI_Details(ds)
        clsM.ScheduleIF_Details(ds)

        clsM.ScheduleEI_Details(ds)
        clsM.ScheduleIT_Details(ds)
        clsM.ScheduleTDS1_Details(ds)
        clsM.ScheduleTCS_Details(ds)

        clsM.ScheduleTR1_Details(ds)
        clsM.ScheduleFA_Details(ds)
        ' From here on the dataset is no longer touched; the remaining steps work with the XML
        ' written out to ClientPath.
        ds.WriteXml(ClientPath)

        RemoveRows_Xml()
        EditXmlFile()
        RewriteScheduleSection("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN>", False)
        RewriteScheduleSection("<Address>", "</PinCode>", False)
        RewriteScheduleSection("<Phone>", "</Phone>", False)
        edfunGeneral_1("<CountryCodeMobile>", False)
        edfunGeneral_1("<MobileNo>", False)
        edfunGeneral_1("<EmailAddress>", False)
        edfunGeneral_1("</Address>", False)
        RewriteScheduleSection("<DOB>", "</Status>", False)
        GenAADHAR()
        edfunGeneral_1("</PersonalInfo>", False)
        ' For status "01", the FilingStatus range is split so that Fill_RStat's output lands
        ' between ConditionsResStatus and BenefitUs115HFlg. Any other status copies the whole
        ' range in one piece and never calls Fill_RStat.
        If GLStatus = "01" Then
            RewriteScheduleSection("<FilingStatus>", "</ConditionsResStatus>", False)
            Fill_RStat()
            RewriteScheduleSection("<BenefitUs115HFlg>", "</AsseseeRepFlg>", False)
        Else
            RewriteScheduleSection("<FilingStatus>", "</AsseseeRepFlg>", False)
        End If

        RewriteScheduleSection("<AssesseeRep>", "</AssesseeRep>", False)
        Fill_SCH("SCH_DIR_PRYR")
        Fill_Part()
        Fill_SCH("SCH_UnLstEShPY")
        edfunGeneral_1("<ForeignExchangeFlag>", False)
        edfunGeneral_1("</FilingStatus>", False)
        edfunGeneral_1("</PartA_GEN1>", False)

        RewriteScheduleSection("<PartA_GEN2 >", "</PartA_GEN2>", False)

        ' edfunGeneral_WL writes literal markup, so the opening FundSrc and the closing
        ' NoBooksOfAccBS around F_BSXML("BAL") must match what that call emits.
        edfunGeneral_WL("   <PARTA_BS >")

        edfunGeneral_WL("       <FundSrc>")
        Call F_BSXML("BAL")
        edfunGeneral_WL("       </NoBooksOfAccBS>")

        edfunGeneral_WL("   </PARTA_BS>")

        'sch19
        F_BSXML_2019("PL")

        Dim rsT As New ADODB.Recordset
        rsT.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Single quotes in Glcode are doubled before being placed in the SQL literal, e.g. O'Neil
        ' becomes O''Neil. The client-side cursor is what gives RecordCount a real row count for
        ' the check below.
        rsT.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SPEC19'", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no SPEC19 row, only turnover and net income are written, both as 0, and GrossProfit
        ' and Expenditure are left out entirely. With a row, all four elements come from txt1 to
        ' txt4 in that order.
        If rsT.RecordCount = 0 Then
            edfunGeneral_WL("<TurnverFrmSpecActivity>0</TurnverFrmSpecActivity>")
            edfunGeneral_WL("<NetIncomeFrmSpecActivity>0</NetIncomeFrmSpecActivity>")
        Else
            edfunGeneral_WL("<TurnverFrmSpecActivity>" & rsT!txt1 & "" & "</TurnverFrmSpecActivity>")
            edfunGeneral_WL("<GrossProfit>" & rsT!txt2 & "" & "</GrossProfit>")
            edfunGeneral_WL("<Expenditure>" & rsT!txt3 & "" & "</Expenditure>")
            edfunGeneral_WL("<NetIncomeFrmSpecActivity>" & rsT!txt4 & "" & "</NetIncomeFrmSpecActivity>")
        End If
        rsT.Close()
        ' Closes PARTA_PL after the PL output and the special-activity lines, then opens PARTA_OI
        ' for F_BSXML("OI").
        edfunGeneral_WL("   </PARTA_PL>")
        edfunGeneral_WL("   <PARTA_OI >")
        F_BSXML("OI")
        If Not OI14A Then
            edfunGeneral_WL("<AmountOfExpDisAllwUs14A>" & 0 & "</AmountOfExpDisAllwUs14A>")
        End If
        ' ScheduleTPSAFlg is written as "N" for 2020 and later, and is absent for earlier years.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            edfunGeneral_WL("<ScheduleTPSAFlg>N</ScheduleTPSAFlg>")
        End If
        edfunGeneral_WL("   </PARTA_OI>")
        ' The QD range is split around ADDManu only when both hold, e.g. "2019-20" with GLManu
        ' True; otherwise it is copied whole and no manufacturing block is added.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu Then
            RewriteScheduleSection("<PARTA_QD >", "<ManfactrConcern>", False)
            ADDManu()
            RewriteScheduleSection("<FinishrByProd>", "</PARTA_QD>", False)
        Else

            RewriteScheduleSection("<PARTA_QD >", "</PARTA_QD>", False)
        End If
        'sch S
        edfunGeneral_1("    <ScheduleS >", False)
        ' The salary block is written with edfunGeneral_SMulti. Sal_Allow then inserts the
        ' allowance entries between the AllwncExtentExemptUs10 end and the net-salary part.
        edfunGeneral_SMulti("      <Salaries>", "      </Salaries>")
        RewriteScheduleSection("<TotalGrossSalary>", "</AllwncExtentExemptUs10>", False)
        Sal_Allow()
        RewriteScheduleSection("NetSalary", "</TotIncUnderHeadSalaries>", False)
        edfunGeneral_1("</ScheduleS>", False)

        'sch HP
        edfunGeneral_1("<ScheduleHP >", False)
        'houseproperty
        edfunGeneral_H_2019("<PropertyDetails>", "</PropertyDetails>")
        ' Only closing tags follow the property details, so TotalIncomeChargeableUnHP must already
        ' be opened by edfunGeneral_H_2019's output.
        edfunGeneral_1("</TotalIncomeChargeableUnHP>", False)
        edfunGeneral_1("</ScheduleHP>", False)
        'sch bp
        edfunGeneral_1("<ZALVERIX3ScheduleBP >", False)
        ' The 44AD markers bracket the IncRecCredPLOthHeadDtls range; Fill_Bus_2019 then fills
        ' what follows the PLUs44sChapXIIG close.
        RewriteScheduleSection("<BusinessIncOthThanSpec>", "</NetPLFromSpecifiedBus>", False)
        '<44AD>

        RewriteScheduleSection("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
        '</44AD>
        edfunGeneral_1("</PLUs44sChapXIIG>", False)

        Fill_Bus_2019()

        'sch si
        RewriteScheduleSection("<IncCredPL>", "</AOPBOISharInc>", False)
        ' Exempt income details come from edfunGeneral_2_SI between the two surrounding ranges, so
        ' IncCredPL is closed only after the TotExempIncPL range.
        edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
        RewriteScheduleSection("<OthExempInc>", "</TotExempIncPL>", False)
        edfunGeneral_1("</IncCredPL>", False)

        edfunGeneral_1("<BalancePLOthThanSpecBus>", False)
        RewriteScheduleSection("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
        RewriteScheduleSection("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        RewriteScheduleSection("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        RewriteScheduleSection("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)
        RewriteScheduleSection("<DeductUs35AC>", "</DeductUs35AC>", False)
        RewriteScheduleSection("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)
        RewriteScheduleSection("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
        edfunGeneral_1("</ProfitLossBfrDeductUs10s>", False)
        RewriteScheduleSection("<DeductionUs10s>", "</DeductionUs10s>", False)
        RewriteScheduleSection("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
        RewriteScheduleSection("<ChrgblIncUndrRule7>", "</BalIncDeemedFrmAgri>", False)
        edfunGeneral_1("</BusinessIncOthThanSpec>", False)
        '4AE
        RewriteScheduleSection("<SpecBusinessInc>", "</SpecBusinessInc>", False)
        RewriteScheduleSection("<SpecifiedBusinessInc>", "</SpecifiedBusinessInc>", False)

        edfunGeneral_1("</IncChrgUnHdProftGain>", False)

        'setoff loss
        FillBusLoss_2014()

        edfunGeneral_1("</ZALVERIX3ScheduleBP>", False)

        RewriteScheduleSection("<ScheduleDPM >", "</ScheduleDPM>", False)

        RewriteScheduleSection("<ScheduleDOA >", "</ScheduleDOA>", False)

        ' The depreciation summary is rebuilt from three ranges. The last range runs from
        ' FurnitureSummary to TotalDepreciation, so any elements between those two are copied with
        ' it.
        edfunGeneral_1("<ScheduleDEP >", False)
        edfunGeneral_1("<SummaryFromDeprSch>", False)
        RewriteScheduleSection("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)
        RewriteScheduleSection("<BuildingSummary>", "</BuildingSummary>", False)
        RewriteScheduleSection("<FurnitureSummary>", "</TotalDepreciation>", False)
        edfunGeneral_1("</SummaryFromDeprSch>", False)
        edfunGeneral_1("</ScheduleDEP>", False)

        edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")

        RewriteScheduleSection("<ScheduleESR >", "</ScheduleESR>", False)

        ' Capital gains output is placed after ScheduleESR and before ScheduleOS; any code that
        ' depends on this position must keep the order.
        CapGain_2019()

        ' 2018<ScheduleOS >

        edfunGeneral_1("<ScheduleOS >", False)
        ' ScheduleOS is assembled by alternating copied ranges with OTH_OTH, OTH_OTHSP and
        ' OTH_NewLast. The chain of closing tags that follows must stay in this order to match the
        ' nesting.
        RewriteScheduleSection("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)
        OTH_OTH()
        RewriteScheduleSection("<IncChargeableSpecialRates>", "</OthersGross>", False)
        OTH_OTHSP()
        edfunGeneral_1("</PassThrIncOSChrgblSplRate>", False)
        RewriteScheduleSection("<Deductions>", "</Deductions>", False)
        edfunGeneral_1("</AmtNotDeductibleUs58>", False)
        edfunGeneral_1("</ProfitChargTaxUs59>", False)
        edfunGeneral_1("</BalanceNoRaceHorse>", False)
        edfunGeneral_1("</IncOthThanOwnRaceHorse>", False)
        edfunGeneral_1("<TotOthSrcNoRaceHorse>", False)
        RewriteScheduleSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        edfunGeneral_1("<IncChargeable>", False)
        OTH_NewLast()

        edfunGeneral_1("</ScheduleOS>", False)
        'cyla
        RewriteScheduleSection("<ScheduleCYLA >", "<SpeculativeInc>", False)
        FillCYLA_2014()
        RewriteScheduleSection("</SpecifiedInc>", "</ScheduleCYLA>", False)
        'bfla
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")

        'Cfl
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            RewriteScheduleSection("<ScheduleCFL >", "</ScheduleCFL>", False)
        Else
            ScheduleCFL_Details_2020(ds)
        End If

        RewriteScheduleSection("<ZALVERIX3ScheduleUD >", "</CurAllowBalCFNY>", False)
        edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
        RewriteScheduleSection("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
        edfunGeneral_1("</ZALVERIX3ScheduleUD>", False)

        ICDS()

        'Shedule10A
        edfunGeneral_1("<Schedule10A >", False)
        ' Each deduction type is filtered separately in schema order. DeductSEZ is requested again
        ' under Schedule10AA, so SEZ details can appear in both schedules.
        FilterDedUs10Details("<DeductSTP>", "</DeductSTP>")
        FilterDedUs10Details("<DeductEHTP>", "</DeductEHTP>")
        FilterDedUs10Details("<DeductFTZ>", "</DeductFTZ>")
        FilterDedUs10Details("<DeductEPZ>", "</DeductEPZ>")
        FilterDedUs10Details("<DeductSEZ>", "</DeductSEZ>")
        edfunGeneral_1("</TotalDedUs10A>", False)
        edfunGeneral_1("</Schedule10A>", False)

        edfunGeneral_1("<Schedule10AA >", False)
        FilterDedUs10Details("<DeductSEZ>", "</DeductSEZ>")
        edfunGeneral_1("</Schedule10AA>", False)

        edfunGeneral_1("<Schedule10B >", False)
        FilterDedUs10Details("<DeductEOU>", "</DeductEOU>")
        edfunGeneral_1("</Schedule10B>", False)

        edfunGeneral_1("<Schedule10BA >", False)
        FilterDedUs10Details("<DeductHandWoodArt>", "</DeductHandWoodArt>")
        edfunGeneral_1("</Schedule10BA>", False)

        'Schedule-80G()
        edfunGeneral_1("<Schedule80G", False)
        ' The four donation categories are written in a fixed order, followed by the cash,
        ' other-mode, total and eligible total elements.
        edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")

        edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
        edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
        edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")

        edfunGeneral_1("<TotalDonationsUs80GCash>", False)

        edfunGeneral_1("<TotalDonationsUs80GOtherMode>", False)

        edfunGeneral_1("<TotalDonationsUs80G>", False)
        edfunGeneral_1("<TotalEligibleDonationsUs80G>", False)

        edfunGeneral_1("</Schedule80G>", False)
        ' This uses "=" rather than ">=", so FillScheduleD2020 runs only for 2020; 2019 and 2021
        ' skip it.
        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            FillScheduleD2020()
        End If

        'sch 80ia
        Schedule80IA_2014()

        Schedule80IB_2014()

        'sch ic
        Schedule80IC_2014()
        RewriteScheduleSection("<DeductInNorthEast>", "</DeductInNorthEast>", False)
        edfunGeneral_1("</TotSchedule80_IC>", False)
        edfunGeneral_1("</Schedule80_IC>", False)
        '2019<ScheduleVIA >
        RewriteScheduleSection("<ScheduleVIA >", "</ScheduleVIA>", False)
        ' GenAMT runs after the Chapter VI-A range and before ScheduleSI opens, so its output
        ' lands between them.
        GenAMT()
        edfunGeneral_1("<ScheduleSI >", False)

        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        ' TotSplRateInc is closed only for 2020 and later; earlier years go straight to
        ' TotSplRateIncTax.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            edfunGeneral_1("</TotSplRateInc>", False)
        End If

        edfunGeneral_1("</TotSplRateIncTax>", False)
        edfunGeneral_1("</ScheduleSI>", False)

        RewriteScheduleSection("<ScheduleSPI >", "</ScheduleSPI>", False)

        edfunGeneral_1("<ScheduleIF >", False)
        edfunGeneral_2Last("<PartnerFirmDetails>", "</PartnerFirmDetails>", False)
        RewriteScheduleSection("<TotalProfitShareAmt>", "</TotalFirmCapBalOn31Mar>", False)
        edfunGeneral_1("</ScheduleIF>", False)
        'Schedule EI
        RewriteScheduleSection("<ScheduleEI >", "</ScheduleEI>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            FillSchPTI()
        End If
        ' Foreign tax credit schedule FSI
        ScheduleFSI_2014_Details(ds)

        ' TR1 is the TR rows from edfunGeneral_2_SI followed by six totals and the flag, in this
        ' fixed order.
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
        RewriteScheduleSection("<ScheduleFA >", "</ScheduleFA>", False)
        '2019>ScheduleFA
        GenAL17()
        ' GenSchDI runs only for 2020 and later, between GenAL17 and GenGST.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            GenSchDI()
        End If

        GenGST()

        'ZALVERIX3
        RewriteScheduleSection("<PartB-TI >", "</IncomeFromHP>", False)
        RewriteScheduleSection("<ProfBusGain>", "</ProfBusGain>", False)
        edfunGeneral_1("<CapGain>", False)
        RewriteScheduleSection("<ShortTerm>", "</ShortTerm>", False)
        RewriteScheduleSection("<LongTerm>", "</LongTerm>", False)
        edfunGeneral_1("</TotalCapGains>", False)
        RewriteScheduleSection("</CapGain>", "</IncFromOS>", False)
        RewriteScheduleSection("<TotalTI>", "</IncChargeTaxSplRate111A112>", False)
        RewriteScheduleSection("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
        edfunGeneral_1("</DeductionsUnder10Aor10AA>", False)
        RewriteScheduleSection("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>", False)
        edfunGeneral_1("</DeemedIncomeUs115JC>", False)
        edfunGeneral_1("</PartB-TI>", False)


        edfunGeneral_1("<PartB_TTI >", False)
        edfunGeneral_1("<ComputationOfTaxLiability>", False)
        RewriteScheduleSection("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        RewriteScheduleSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        RewriteScheduleSection("<RebateUs88E>", "</GrossTaxLiability>", False)
        RewriteScheduleSection("<GrossTaxPayable>", "</TaxPayAfterCreditUs115JD>", False)
        RewriteScheduleSection("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>", False)
        RewriteScheduleSection("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>", False)
        edfunGeneral_1("</ComputationOfTaxLiability>", False)
        edfunGeneral_1("<TaxPaid>", False)
        RewriteScheduleSection("<TaxesPaid>", "</TaxesPaid>", False)
        ' The balance-payable element goes through edfunGeneral_BAL rather than edfunGeneral_1 and
        ' is closed before TaxPaid.
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>", False)
        edfunGeneral_1("<Refund>", False)
        edfunGeneral_1("<RefundDue>", False)
        GenBank_2015()
        edfunGeneral_1("</Refund>", False)
        edfunGeneral_1("<AssetOutIndiaFlag>", False)
        edfunGeneral_1("</PartB_TTI>", False)

        RewriteScheduleSection("<TaxReturnPreparer >", "</TaxReturnPreparer>", False)

        edfunGeneral_1("<ScheduleIT >", False)
        edfunGeneral_IT("<TaxPayment>", "</TaxPayment>")

        ' The total is added only when TAXPay_2015 is positive, so a zero total leaves the element
        ' out.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
            ADDSTR("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
        End If

        edfunGeneral_1("</ScheduleIT>", False)
        'Sch TDS1
        edfunGeneral_1("<ScheduleTDS1 >", False)
        edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>")

        ' Unlike the tax-payment total, the salary TDS total is also written when it is 0 but
        ' TDSONSAL_2015_count shows at least one entry.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSONSAL_2015 > 0 Or TDSONSAL_2015_count > 0) Then
            ADDSTR("<TotalTDSonSalaries>" & TDSONSAL_2015 & "</TotalTDSonSalaries>")
        End If

        edfunGeneral_1("</ScheduleTDS1>", False)
        FillTDS2019()
        FillTDS_3_2019()
        edfunGeneral_1("<ScheduleTCS >", False)
        edfunGeneral_TCS2014("<TCS>", "</TCS>")
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If

        edfunGeneral_1("</ScheduleTCS>", False)
        edfunGeneral_1("<Verification >", False)
        RewriteScheduleSection("<Declaration>", "</Declaration>", False)
        edfunGeneral_1("<Capacity>", False)
        RewriteScheduleSection("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>", False)

        edfunGeneral_1("</ZALVERIX3>", False)
        ' This is the only edfunGeneral_1 call whose last argument is True, and it comes with the
        ' root closing tag.
        edfunGeneral_1("</ZALVERIX>", True)


        ' The correction passes run only after the root tag is written; Correction2020 is added
        ' for 2020 and later.
        CorrTrading()

        Pres_2019()
        NoBooks_2018()

        NoBooks_2019_Prof()

        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            Correction2020()
        End If

        ' Only the exact strings "2007-08" through "2013-14" pick an older variant; every other
        ' GlYear, including "2019-20", uses edfunGeneral_ZALVERIX_2014.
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

        ' dgtlstrg is used only by the placeholder replacement below.
        Dim dgtlstrg As String = "-"


        Dim rFileinfo As System.IO.FileInfo
        Dim pr8 As Process

        ' Only returns for 2015 and later are signed. If iTAX_ZALVERIX.exe is missing, the file keeps
        ' the "-" digest placeholder and the user is only warned.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            rFileinfo = New System.IO.FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If rFileinfo.Exists Then
                ' Each year sends a different leading token and key name, joined to ClientPath
                ' with "^". Any year from 2021 on also takes the >= 2020 branch, e.g. 2022.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    pr8 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^DIGEST_KEY_2015")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    pr8 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^DIGEST_KEY_2016")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    pr8 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^DIGEST_KEY_2017")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    pr8 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^DIGEST_KEY_2018")

                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                    pr8 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^DIGEST_KEY_2019")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    pr8 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1645^" & ClientPath & "^DIGEST_KEY_2020")

                End If
                ' The signing helper must finish before its result is read back from TempZALVERIX.ini,
                ' so this loop spins until the process exits. Every year from 2015 on matches one
                ' branch above, so pr8 is always set here.
                While pr8.HasExited = False
                End While

                ' The INI file is read only after the helper process has exited; the clsIniFile
                ' object is dropped once the value is read.
                Dim inti = New clsIniFile
                inti.INIFileName = Application.StartupPath + "\TempZALVERIX.ini"

                ' The digest is looked up in section "ZALVERIX" under ClientPath with all spaces
                ' removed, and every "###1234###" in the stored value is turned back into "=".
                dgtlstrg = Replace(inti.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")

                inti = Nothing

                ' The file is rewritten through a copy because the source is still open for
                ' reading. FileMode.Create truncates any existing ClientPath_Dup before copying
                ' begins.
                _sourceStream = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
                Dim F As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
                Dim sw As New System.IO.StreamWriter(F)
                Dim sr As New System.IO.StreamReader(_sourceStream)
                Dim line1 As String
                ' Peek returns -1 at end of stream, so every line is copied, including a last line
                ' without a terminator.
                While (sr.Peek > -1)
                    line1 = sr.ReadLine
                    ' Only the exact one-line placeholder "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" is
                    ' replaced. If it is split or already filled, the line is copied unchanged and
                    ' no digest is inserted.
                    line1 = Replace(line1, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & dgtlstrg & "</ZALVERIXForm:Digest>")

                    ' ReadLine drops line endings and WriteLine adds the platform's, so the
                    ' rewritten file ends with a line break whatever the original ending was.
                    sw.WriteLine(line1)
                End While
                ' Closing both writer and reader here releases ClientPath and flushes _Dup before
                ' the copy below; without it the overwrite could not open ClientPath.
                sr.Close()
                sw.Close()

                Dim fi As New System.IO.FileInfo(ClientPath & "_Dup")
                ' CopyTo with overwrite True replaces ClientPath with the digest-stamped copy, and
                ' the temporary _Dup file is then removed.
                Dim fi2 As System.IO.FileInfo = fi.CopyTo(ClientPath, True)
                fi.Delete()

            Else
                ' With the helper missing, the file stays as written, with the "-" digest, and
                ' only this message is shown.
                MsgBox("Please update the software to generate the return")

            End If

        End If

    End Sub
    ''' <summary>
    ''' Appends each stored SCHPTI text row, in order, to ClientPath_Dup. FileMode.Append creates
    ''' that file when it does not exist and positions writing at its end.
    ''' </summary>
    Private Sub FillSchPTI()
        Dim F As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim sw As New System.IO.StreamWriter(F)
        Dim rsIN As New ADODB.Recordset
        Dim strAdd As String = ""
        rsIN.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Ordering by val(num1) sorts numerically, so a row numbered "10" comes after "2" rather
        ' than before it.
        rsIN.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and type='SCHPTI' order by val(num1)", con, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' MoveFirst runs only when rows exist; with none, nothing is written, but the stream is
        ' still opened and closed.
        If rsIN.RecordCount > 0 Then
            rsIN.MoveFirst()
            Do While rsIN.EOF = False
                ' Each row's txtmem is written as one line, with leading and trailing spaces
                ' trimmed.
                sw.WriteLine(Trim(rsIN!txtmem & ""))
                rsIN.MoveNext()
            Loop
        End If
        rsIN.Close()
        sw.Close()
    End Sub


End Class

' Builds the XML return file in two stages. First, a clsMain helper fills the shared DataSet ds
' section by section, and the result is written to ClientPath. Then a long, fixed sequence of
' FilterReturnSection, edfunGeneral_*, Fill_* and ADDSTR calls runs, and each call is given the
' tags of one element, so the order of the calls follows the order of elements in the return. Most
' branches depend on the year taken from the first four characters of GlYear. For years from 2015,
' a helper executable is then run, and a value it leaves in an ini file replaces the Digest
' placeholder in the written file.
Imports System.IO
Imports System.Xml.Serialization
Imports System.Security.Cryptography

Partial Public Class Zalverix7Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Path of the return file: WriteXml creates it, the helper executable receives it as an
    ''' argument, it keys the ini lookup, and the digest pass rewrites it in place.
    ''' </summary>
    Dim ClientPath As String
    ''' <summary>
    ''' DataSet that every clsMain *_Details call receives; it must be assigned before FillMainForm
    ''' runs, because WriteXml is called on it directly.
    ''' </summary>
    Private ds As System.Data.DataSet
    ''' <summary>
    ''' Stream opened on ClientPath only during the digest pass; closing the StreamReader that wraps
    ''' it also closes this stream.
    ''' </summary>
    Dim _sourceStream As System.IO.FileStream

    ''' <summary>
    ''' ClientPath, ds and GlYear must already be set when this runs; the call order below is the
    ''' output order, so moving a call moves its element in the file.
    ''' </summary>
    Private Sub FillMainForm()
        Dim mainHelper As clsMain

        ' Runs before the helper is created and before any section is filled into ds.
        Fill_SCH_CHK("SCH_GEN2")
        mainHelper = New clsMain()

        mainHelper.CreationInfo_Details(ds)
        mainHelper.Form_ZALVERIX6_Details(ds)
        mainHelper.PartA_GEN1_Details(ds)

        mainHelper.PartA_GEN2_Details(ds)
        mainHelper.ScheduleBA_Details(ds)
        mainHelper.Verification_Details(ds)
        ' Val(Mid(GlYear, 1, 4)) reads the leading year: "2017-18" gives "2017", then 2017, so the
        ' _2017 property routine is used. A GlYear that does not start with digits gives 0, which
        ' takes every "earlier year" branch in this method.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            mainHelper.ScheduleHP_Details(ds)
        Else
            mainHelper.ScheduleHP_Details_2017(ds)
        End If
        mainHelper.ScheduleOS_Details(ds)
        mainHelper.CorpScheduleBP_Details(ds)
        mainHelper.ScheduleCYLA_Details(ds)
        mainHelper.ScheduleMAT_Details(ds)
        mainHelper.ScheduleMATC_Details_2012(ds)
        mainHelper.ScheduleSI_Details(ds)
        mainHelper.ScheduleIT_Details(ds)

        mainHelper.ScheduleTDS2_Details(ds)
        ' ScheduleTDS3 data is added to ds only from 2014, matching the ScheduleTDS3 block that is
        ' emitted further down.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            mainHelper.ScheduleTDS3_Details(ds)
        End If
        mainHelper.ScheduleTCS_Details(ds)

        mainHelper.ScheduleFA_Details(ds)

        mainHelper.PartB_TI_Details(ds)

        mainHelper.PartB_TTI_Details_2012(ds)

        ' Persists the filled dataset to ClientPath before the post-processing steps; the digest
        ' pass at the end reads and rewrites this same path.
        ds.WriteXml(ClientPath)

        RemoveRows_Xml()
        EditXmlFile()

        FilterReturnSection("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN")
        FilterReturnSection("<Address>", "</PinCode>", False)
        FilterReturnSection("<Phone>", "</Phone>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then edfunGeneral_1("<CountryCodeMobile>")

        edfunGeneral_1("<MobileNo>")
        edfunGeneral_1("<EmailAddress>")
        edfunGeneral_1("</Address>")

        FilterReturnSection("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then edfunGeneral_1("</SubStatus>")

        edfunGeneral_1("</OrgFirmInfo>")

        ' From 2014, the SCH_PROJ output comes before <FilingStatus>; for earlier years the same
        ' call is made after </FilingStatus> instead.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_SCH("SCH_PROJ")
        End If

        edfunGeneral_1("<FilingStatus>")

        FilterReturnSection("<ReturnFileSec>", "</ReturnFileSec>", False)
        FilterReturnSection("<DesigTaxOfficeInfo>", "</DesigTaxOfficeInfo>", False)

        ' The ReturnType range ends at </NRI_PE> before 2014 and at </AsseseeRepFlg> from 2014 on.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            FilterReturnSection("<ReturnType>", "</NRI_PE>", False)
        Else
            FilterReturnSection("<ReturnType>", "</AsseseeRepFlg>", False)
        End If

        edfunGeneral_1("</FilingStatus>")

        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Fill_SCH("SCH_PROJ")
        End If

        edfunGeneral_1("</PartA_GEN1>")

        edfunGeneral_1("<PartA_GEN2 >")

        Fill_SCH("SCH_GEN2")

        ' LiableSec92Eflg and LiableAnyOthThnINTActflg appear only from 2017; they sit on either
        ' side of the 44AB flag and the audit details.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then FilterReturnSection("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)

        FilterReturnSection("<LiableSec44ABflg>", "</LiableSec44ABflg>", False)

        FilterReturnSection("<AuditDetails>", "</AuditDetails>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2017 Then FilterReturnSection("<LiableAnyOthThnINTActflg>", "</LiableAnyOthThnINTActflg>", False)
        edfunGeneral_1("</PartA_GEN2>")

        ' Before 2017, PartB_TI starts with a range running through IncomeFromHP. From 2017 the
        ' section opens with its own tag, and IncomeFromHP comes later, after the additions and
        ' exemptions.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            FilterReturnSection("<PartB_TI >", "</IncomeFromHP>", False)

            FilterReturnSection("<ProfBusGain>", "</ProfBusGain>", False)
            edfunGeneral_1("<CapGain>")
            FilterReturnSection("<ShortTerm>", "</ShortTerm>", False)
            FilterReturnSection("<LongTerm>", "</LongTerm>", False)
            FilterReturnSection("<TotalCapGains>", "</TotalCapGains>", False)
            FilterReturnSection("</CapGain>", "</IncFromOS>", False)

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Fill_TI_2014()
            End If

            edfunGeneral_1("<GrossIncome>")

            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Fill_TI_2014_1()
            End If

            FilterReturnSection("<TIDeductions>", "</TIDeductions>", False)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                FilterReturnSection("<TIAdditions>", "</TIAdditions>", False)
            Else
                ' From 2014, the TIAdditions range is split at </IncChargeableUs11_3>, so the
                ' output of Fill_TI_2014_2 falls between that element and IncChargeableUs12_2.
                FilterReturnSection("<TIAdditions>", "</IncChargeableUs11_3>", False)
                Fill_TI_2014_2()
                FilterReturnSection("<IncChargeableUs12_2>", "</TIAdditions>", False)
            End If
            FilterReturnSection("<IncChargeableUs11_4>", "</IncChrgbleMaxMarginalRates>", False)
            edfunGeneral_1("</PartB_TI>")
        Else

            edfunGeneral_1("<PartB_TI >")


            Fill_TI_2017_1()

            Fill_TI_2014()
            Fill_TI_2017_2()

            FilterReturnSection("<TIDeductions>", "</TIDeductions>", False)
            FilterReturnSection("<TIAdditions>", "</IncChargeableUs11_3>", False)
            Fill_TI_2014_2()
            FilterReturnSection("<IncChargeableUs12_2>", "</TIAdditions>", False)
            ' From 2018, IncChargeableUs11_4 is emitted on its own, so that Fill_TI_2018 can
            ' insert its output before the range that starts at TotExemptionUs10_21to23.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_1("<IncChargeableUs11_4>")
                Fill_TI_2018()
                FilterReturnSection("<TotExemptionUs10_21to23>", "</ExemptionUs13_B>", False)
            Else
                FilterReturnSection("<IncChargeableUs11_4>", "</ExemptionUs13_B>", False)
            End If


            edfunGeneral_1("<IncomeFromHP>")

            FilterReturnSection("<ProfBusGain>", "</ProfBusGain>", False)

            edfunGeneral_1("<CapGain>")
            FilterReturnSection("<ShortTerm>", "</ShortTerm>", False)
            FilterReturnSection("<LongTerm>", "</LongTerm>", False)
            FilterReturnSection("<TotalCapGains>", "</TotalCapGains>", False)
            FilterReturnSection("</CapGain>", "</IncFromOS>", False)
            FilterReturnSection("<TotIncNotPart7And11Abv>", "<IncChrgbleMaxMarginalRates>", False)
            edfunGeneral_1("</PartB_TI>")
        End If

        ' PartB_TTI is emitted for every year; only its refund tail, further down, depends on the
        ' year.
        edfunGeneral_1("<PartB_TTI >")
        edfunGeneral_1("<ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxOnDeemedTotIncSec115JB>")

        FilterReturnSection("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        FilterReturnSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            edfunGeneral_1("<Surcharge25ofSI>")
        End If
        FilterReturnSection("<SurchargeOnTaxPayable>", "</TaxPayableAfterCredUs115JAA>", False)
        FilterReturnSection("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>")

        FilterReturnSection("<IntrstPay>", "</IntrstPay>", False)

        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")

        edfunGeneral_1("<TaxPaid>")

        FilterReturnSection("<TaxesPaid>", "</TaxesPaid>", False)

        ' The balance-payable element uses its own routine, edfunGeneral_BAL, rather than
        ' edfunGeneral_1.
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")

        ' From 2014, Fill_TTI_2014_1 takes the place of the single </RefundsDue> line that earlier
        ' years get.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_TTI_2014_1()

        Else
            edfunGeneral_1("</RefundsDue>")
        End If
        edfunGeneral_1("</PartB_TTI>")

        edfunGeneral_1("<Verification >")

        FilterReturnSection("<Declaration>", "</Declaration>", False)
        FilterReturnSection("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>")

        ' Schedules I, J and K are emitted only from 2014, and come before SCH_LA and SCH_ELE.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_SCH("SCH_I")
            Fill_SCH("SCH_J")
            Fill_SCH("SCH_K")
        End If

        Fill_SCH("SCH_LA")

        Fill_SCH("SCH_ELE")

        ' ScheduleBA is written into the file here only before 2014, although ScheduleBA_Details
        ' fills ds for every year.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            FilterReturnSection("<ScheduleBA >", "</EcsRequired>", False)

            FilterReturnSection("<DepositToBankAccount>", "</DepositToBankAccount>", False)
            edfunGeneral_1("<AssetOutsideIndiaFlg>")
            edfunGeneral_1("</ScheduleBA>")

        End If

        ' N12_R is added only from 2017, before ScheduleHP.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fill_SCH("N12_R")
        End If


        edfunGeneral_1("<ScheduleHP >")
        ' The property-detail routine is chosen by the same 2017 cut-off as ScheduleHP_Details and
        ' ScheduleHP_Details_2017 above.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
        Else
            edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
        End If

        FilterReturnSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)


        edfunGeneral_1("</ScheduleHP>")

        ' Before 2014, ScheduleOS opens through a range ending at IncFromOtherSourcesFlag and
        ' takes TotOthSrcNoRaceHorse from the WinLottRacePuzz range. From 2014 it adds
        ' IncChargblSplRateOS and GrossAmtChargblNormalRate, and emits TotOthSrcNoRaceHorse alone.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            FilterReturnSection("<ScheduleOS >", "</IncFromOtherSourcesFlag>", False)

            FilterReturnSection("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")


            FilterReturnSection("<OthersGross>", "</TotalOSGross>", False)
            FilterReturnSection("<Deductions>", "</Deductions>", False)
            edfunGeneral_1("<BalanceNoRaceHorse>")
            edfunGeneral_1("</IncOthThanOwnRaceHorse>")
            FilterReturnSection("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
            FilterReturnSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
            edfunGeneral_1("<IncChargeableFrmOthSrc>")
            edfunGeneral_1("</ScheduleOS>")

        Else
            edfunGeneral_1("<ScheduleOS >")

            FilterReturnSection("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")

            FilterReturnSection("<OthersGross>", "</TotalOSGross>", False)
            FilterReturnSection("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
            edfunGeneral_1("<GrossAmtChargblNormalRate>")
            FilterReturnSection("<Deductions>", "</Deductions>", False)
            edfunGeneral_1("<BalanceNoRaceHorse>")
            edfunGeneral_1("</IncOthThanOwnRaceHorse>")

            edfunGeneral_1("<TotOthSrcNoRaceHorse>")

            FilterReturnSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
            edfunGeneral_1("<IncChargeableFrmOthSrc>")
            edfunGeneral_1("</ScheduleOS>")

        End If

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_VC_2014()
        End If


        Fill_SCH("SCH_OA")



        ' CorpScheduleBP is written only when GLPGBP is True, even though CorpScheduleBP_Details
        ' always fills ds.
        If GLPGBP Then
            edfunGeneral_1("<CorpScheduleBP >")
            FilterReturnSection("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>", False)
            FilterReturnSection("<IncCredPL>", "</IncCredPL>", False)
            FilterReturnSection("<BalancePLOthThanSpecBus>", "</PLAftAdjDedBusOthThanSpec>", False)
            FilterReturnSection("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
            edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
            FilterReturnSection("<DeductionUs10s>", "</DeductionUs10s>", False)
            FilterReturnSection("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
            edfunGeneral_1("</BusinessIncOthThanSpec>")
            FilterReturnSection("<SpecBusinessInc>", "</SpecBusinessInc>", False)

            edfunGeneral_New1()
            edfunGeneral_1("</IncChrgUnHdProftGain>")
            FilterReturnSection("<IncChargbleUs11_4>", "</IncChargbleUs11_4>", False)

            edfunGeneral_1("</CorpScheduleBP>")
        End If

        FilterReturnSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        ' GLStatus equal to 12 writes ScheduleMAT and ScheduleMATC; any other value calls GenAMT
        ' instead.
        If GLStatus = 12 Then
            edfunGeneral_1("<ScheduleMAT >")
            FilterReturnSection("<PLAcntPrepSchedVICompAct>", "</ProfAfterTaxPLAcnt>", False)
            FilterReturnSection("<Additions>", "</Additions>", False)
            FilterReturnSection("<Deducts>", "</Deducts>", False)
            FilterReturnSection("<BookProfUs115JB>", "</TaxPayableUs115JB>", False)
            edfunGeneral_1("</ScheduleMAT>")
            FilterReturnSection("<ScheduleMATC >", "</AmtOfTaxWithCred>", False)
            ' The same edfunGeneral_2_SI routine used for special-rate codes in ScheduleSI handles
            ' the MAT credit utilisation rows here.
            edfunGeneral_2_SI("<UtilMATCredAvl>", "</UtilMATCredAvl>", False)
            FilterReturnSection("<TotMatCredGross>", "</TotMatCredSetOff>", False)
            FilterReturnSection("<TotMatCredBF>", "</AmtMATLiabAllAssYrAvailSubseqYr>", False)
            edfunGeneral_1("</ScheduleMATC>")
        Else
            GenAMT()
        End If

        edfunGeneral_1("<ScheduleSI >")
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        edfunGeneral_1("</TotSplRateInc>")
        edfunGeneral_1("</TotSplRateIncTax>")
        edfunGeneral_1("</ScheduleSI>")

        edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")

        edfunGeneral_1("<ScheduleTDS2 >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Before 2014 the TDS2 routine is used with mode 1; 2014 to 2017 use the _2014
            ' routine; from 2018 the _2018 routine serves both TDS2 (mode 1) and TDS3 (mode 2).
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_TDS2_2018("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
            Else
                edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
            End If
        End If

        ' A total element is appended only from 2015 and only when the running total is above
        ' zero; for example, TDSOTHSAL_2015 = 0 adds nothing, and 1500 adds
        ' <TotalTDSonOthThanSals>1500</TotalTDSonOthThanSals>.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TDSOTHSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If
        edfunGeneral_1("</ScheduleTDS2>")

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_TDS2_2018("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            Else
                edfunGeneral_TDS3_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            End If

            ' The same rule as the TDS2 total, applied to TDS3OTHSAL_2015 inside the ScheduleTDS3
            ' block, which itself exists only from 2014.
            If Val(Mid(GlYear, 1, 4)) >= 2015 And TDS3OTHSAL_2015 > 0 Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If


            edfunGeneral_1("</ScheduleTDS3>")
        End If

        edfunGeneral_1("<ScheduleTCS >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Before 2014, TCS rows are produced by the TDS2 routine in mode 2; later years have
            ' their own TCS routines.
            edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_TCS2018("<TCSDetails>", "</TCSDetails>")
            Else
                edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
            End If
        End If
        ' The TCS total follows the same rule: from 2015, and only when TCS_2015 is above zero.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If
        edfunGeneral_1("</ScheduleTCS>")


        ScheduleFSI()

        ScheduleTR()
        FilterReturnSection("<ScheduleFA >", "</ScheduleFA>", False)

        ' The only call in this method that passes True as the third argument; it comes after
        ' every schedule has been emitted.
        FilterReturnSection("</ZALVERIX7>", "</ZALVERIX>", True)

        ' This compares the whole string, so only exactly "2013-14" uses the 2013 routine; every
        ' other value, earlier years included, uses the 2014 routine.
        If GlYear = "2013-14" Then
            edfunGeneral_ZALVERIX_2013()
        Else
            edfunGeneral_ZALVERIX_2014()
        End If

        edfunGeneral_ZALVERIX1()

        'PIN AND ACKNOWLEDGMENT
        edfunGeneral_PIN()
        Remarks()
        ' dig starts as "-", which is the same text as the Digest placeholder that the loop below
        ' looks for.
        Dim dig As String = "-"
        ' Before 2015 the digest pass is skipped entirely, and the file stays exactly as the calls
        ' above left it.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            Dim FInfo As New FileInfo(Application.StartupPath + "\iTAX_ZALVERIX.exe")
            If FInfo.Exists Then
                Dim ps As Process = Nothing
                ' Each year from 2015 to 2018 gets its own argument pair, and 2019 or later shares
                ' the 2019 pair. The argument is built as id^path^key, for example
                ' "SOFTWARE_ID_2016^C:\R\a.xml^DIGEST_KEY_2016".
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    ps = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2015^" & ClientPath & "^" & "DIGEST_KEY_2015")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    ps = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2016^" & ClientPath & "^" & "DIGEST_KEY_2016")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    ps = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2017^" & ClientPath & "^" & "DIGEST_KEY_2017")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    ps = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2018^" & ClientPath & "^" & "DIGEST_KEY_2018")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    ps = System.Diagnostics.Process.Start(Application.StartupPath + "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2019^" & ClientPath & "^" & "DIGEST_KEY_2019")
                End If

                ' Spins on HasExited until the helper process ends, so the ini value below is read
                ' only after the process has finished; the form stays blocked meanwhile.
                Do While ps.HasExited <> True
                Loop

                Dim ini1 As New clsIniFile
                ini1.INIFileName = Application.StartupPath + "\TempZALVERIX.ini"
                ' Looks up section "ZALVERIX" with ClientPath minus its spaces as the key; for
                ' example, "C:\My Ret\a.xml" becomes the key "C:\MyRet\a.xml". Every "###1234###"
                ' in the value found is turned into "=".
                dig = Replace(ini1.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                ini1 = Nothing
                ' The file is copied line by line into ClientPath & "_Dup" and then copied back.
                ' Create mode empties a leftover _Dup file, so it does not end up in the return.
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                Dim fs2 As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Create)
                Dim sw As StreamWriter = New StreamWriter(fs2)
                Dim sr As StreamReader = New StreamReader(_sourceStream)
                Dim sLine As String = ""
                While sr.Peek() > -1
                    sLine = sr.ReadLine()

                    ' When RefuseXML is True, each line is copied unchanged and the "-"
                    ' placeholder stays. The Replace matches only when the whole Digest element
                    ' sits on one line.
                    If RefuseXML <> True Then
                        sLine = Replace(sLine, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & dig & "</ZALVERIXForm:Digest>")
                    End If

                    sw.WriteLine(sLine)
                End While
                ' Closing the reader and the writer also closes _sourceStream and fs2, so both
                ' files are released before ClientPath is overwritten.
                sr.Close()
                sw.Close()
                Dim FInfo1 As New FileInfo(ClientPath & "_dup")
                ' Overwrites ClientPath with the rewritten copy, then deletes the temporary file,
                ' so only the updated return remains.
                Dim FInfo2 As FileInfo = FInfo1.CopyTo(ClientPath, True)
                FInfo1.Delete()
            Else
                ' When the helper executable is missing, the file written above keeps its "-"
                ' digest and the user is only shown this message.
                MsgBox("Please update the software to generate the return", MsgBoxStyle.OkOnly)
            End If
        End If
    End Sub

End Class

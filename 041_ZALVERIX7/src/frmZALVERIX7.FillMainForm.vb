' Builds the ZALVERIX7 return file at ClientPath. It first fills the shared dataset ds through
' clsMain detail methods and writes it out as XML. It then makes a long, ordered run of
' Fill_/edfun calls, one per element or tag range, in the order the elements appear in the return,
' from PartA_GEN1 through the schedules to the closing root tags. Most branches key on the first
' four characters of GlYear read as a number. From 2015 on, a helper executable in the startup
' folder computes a digest, which is spliced into the written file through a temporary "_Dup"
' copy.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.IO

Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form

#Region "Fill Main form"
    Private Sub FillMainForm()
        Dim proc As Process
        ' Runs before clsMain touches ds, so whatever it prepares is in place before any dataset
        ' table is filled.
        Fill_SCH_CHK("SCH_GEN2")
        Dim objMain As New clsMain
        ' Every detail method below receives the same ds. All of them must run before the WriteXml
        ' call, because the dataset is written only once.
        objMain.CreationInfo_Details(ds)
        objMain.Form_ZALVERIX6_Details(ds)
        objMain.PartA_GEN1_Details(ds)
        objMain.PartA_GEN2_Details(ds)
        objMain.ScheduleBA_Details(ds)
        objMain.Verification_Details(ds)
        ' Val(Mid(GlYear, 1, 4)) turns the first four characters into a number. For example,
        ' "2016-17" gives 2016, which selects ScheduleHP_Details here, while "2017-18" gives 2017
        ' and selects the _2017 variant. A non-numeric GlYear gives 0, which falls into every "<
        ' year" branch.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            objMain.ScheduleHP_Details(ds)
        Else
            objMain.ScheduleHP_Details_2017(ds)
        End If
        objMain.ScheduleOS_Details(ds)
        objMain.CorpScheduleBP_Details(ds)
        objMain.ScheduleCYLA_Details(ds)
        objMain.ScheduleMAT_Details(ds)
        objMain.ScheduleMATC_Details_2012(ds)
        objMain.ScheduleSI_Details(ds)
        objMain.ScheduleIT_Details(ds)
        objMain.ScheduleTDS2_Details(ds)
        ' ScheduleTDS3 data exists only for years 2014 and later. This matches the ScheduleTDS3
        ' block emitted further down, which has the same condition.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            objMain.ScheduleTDS3_Details(ds)
        End If
        objMain.ScheduleTCS_Details(ds)
        objMain.ScheduleFA_Details(ds)
        objMain.PartB_TI_Details(ds)
        objMain.PartB_TTI_Details_2012(ds)
        ' Everything after this line works on the file at ClientPath rather than on ds. It must
        ' come after all the clsMain calls and before the edfun sequence.
        ds.WriteXml(ClientPath)
        RemoveRows_Xml()
        EditXmlFile()
        ' From here on, each call names the tag, or the start and end tags, of the next part of
        ' the return. The calls must stay in the same order as those elements appear in the
        ' output.
        edfunGeneral_2("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN")
        edfunGeneral_2("<Address>", "</PinCode>", False)
        edfunGeneral_2("<Phone>", "</Phone>", False)
        ' CountryCodeMobile appears only from 2018. For earlier years the sequence goes straight
        ' from Phone to MobileNo.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<CountryCodeMobile>")
        End If
        edfunGeneral_1("<MobileNo>")
        edfunGeneral_1("<EmailAddress>")

        edfunGeneral_1("</Address>")
        edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
        ' SubStatus appears only from 2016.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            edfunGeneral_1("</SubStatus>")
        End If
        edfunGeneral_1("</OrgFirmInfo>")

        ' SCH_PROJ is placed by year. From 2014 it comes before FilingStatus; before 2014 it comes
        ' after FilingStatus closes (see the matching check below).
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_SCH("SCH_PROJ")
        End If
        edfunGeneral_1("<FilingStatus>")
        edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>", False)
        edfunGeneral_2("<DesigTaxOfficeInfo>", "</DesigTaxOfficeInfo>", False)
        ' The ReturnType range ends at NRI_PE before 2014 and at AsseseeRepFlg from 2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<ReturnType>", "</NRI_PE>", False)
        Else
            edfunGeneral_2("<ReturnType>", "</AsseseeRepFlg>", False)
        End If
        edfunGeneral_1("</FilingStatus>")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Fill_SCH("SCH_PROJ")
        End If
        edfunGeneral_1("</PartA_GEN1>")
        edfunGeneral_1("<PartA_GEN2 >")

        ' SCH_GEN2 fills the body of PartA_GEN2, right after its opening tag is handled.
        Fill_SCH("SCH_GEN2")
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
        End If
        edfunGeneral_2("<LiableSec44ABflg>", "</LiableSec44ABflg>", False)
        edfunGeneral_2("<AuditDetails>", "</AuditDetails>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            edfunGeneral_2("<LiableAnyOthThnINTActflg>", "</LiableAnyOthThnINTActflg>", False)
        End If
        edfunGeneral_1("</PartA_GEN2>")
        ' PartB_TI has two layouts. Before 2017 it starts with a range running up to IncomeFromHP.
        ' From 2017 the TI fill routines come first, and IncomeFromHP follows the
        ' IncChargeableUs11_4 part.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_2("<PartB_TI >", "</IncomeFromHP>", False)
            edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)
            edfunGeneral_1("<CapGain>")
            edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)
            edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
            edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>", False)
            edfunGeneral_2("</CapGain>", "</IncFromOS>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Fill_TI_2014()
            End If
            edfunGeneral_1("<GrossIncome>")
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Fill_TI_2014_1()
            End If
            edfunGeneral_2("<TIDeductions>", "</TIDeductions>", False)
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                edfunGeneral_2("<TIAdditions>", "</TIAdditions>", False)
            Else
                ' From 2014, TIAdditions is split at IncChargeableUs11_3 so that Fill_TI_2014_2
                ' can run between its two halves.
                edfunGeneral_2("<TIAdditions>", "</IncChargeableUs11_3>", False)
                Fill_TI_2014_2()
                edfunGeneral_2("<IncChargeableUs12_2>", "</TIAdditions>", False)

            End If
            edfunGeneral_2("<IncChargeableUs11_4>", "</IncChrgbleMaxMarginalRates>", False)
            edfunGeneral_1("</PartB_TI>")
        Else
            edfunGeneral_1("<PartB_TI >")
            Fill_TI_2017_1()
            Fill_TI_2014()
            Fill_TI_2017_2()
            edfunGeneral_2("<TIDeductions>", "</TIDeductions>", False)
            edfunGeneral_2("<TIAdditions>", "</IncChargeableUs11_3>", False)
            Fill_TI_2014_2()
            edfunGeneral_2("<IncChargeableUs12_2>", "</TIAdditions>", False)
            ' From 2018, IncChargeableUs11_4 is opened on its own so that Fill_TI_2018 can run
            ' before the rest of the range up to ExemptionUs13_B.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_1("<IncChargeableUs11_4>")
                Fill_TI_2018()
                edfunGeneral_2("<TotExemptionUs10_21to23>", "</ExemptionUs13_B>", False)

            Else
                edfunGeneral_2("<IncChargeableUs11_4>", "</ExemptionUs13_B>", False)
            End If
            edfunGeneral_1("<IncomeFromHP>")
            edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)
            edfunGeneral_1("<CapGain>")
            edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)
            edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
            edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>", False)
            edfunGeneral_2("</CapGain>", "</IncFromOS>", False)
            edfunGeneral_2("<TotIncNotPart7And11Abv>", "<IncChrgbleMaxMarginalRates>", False)
            edfunGeneral_1("</PartB_TI>")
        End If
        ' PartB_TTI is emitted in the same way for every year. Only the optional Surcharge25ofSI
        ' tag and the refund part vary.
        edfunGeneral_1("<PartB_TTI >")
        edfunGeneral_1("<ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxOnDeemedTotIncSec115JB>")

        edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            edfunGeneral_1("<Surcharge25ofSI>")
        End If

        edfunGeneral_2("<SurchargeOnTaxPayable>", "</TaxPayableAfterCredUs115JAA>", False)

        edfunGeneral_2("<TaxRelief>", "</TaxRelief>", False)

        edfunGeneral_1("<NetTaxLiability>")
        edfunGeneral_2("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>")

        edfunGeneral_1("</ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxPaid>")
        edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>", False)
        ' BalTaxPayable goes through edfunGeneral_BAL instead of the general single-tag call.
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")
        ' From 2014, Fill_TTI_2014_1 takes the place of the single RefundsDue step used for
        ' earlier years.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_TTI_2014_1()
        Else
            edfunGeneral_1("</RefundsDue>")
        End If
        edfunGeneral_1("</PartB_TTI>")
        edfunGeneral_1("<Verification >")
        edfunGeneral_2("<Declaration>", "</Declaration>", False)
        edfunGeneral_2("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>")

        ' Schedules I, J and K exist only from 2014. They come between Verification and SCH_LA.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_SCH("SCH_I")
            Fill_SCH("SCH_J")
            Fill_SCH("SCH_K")

        End If
        Fill_SCH("SCH_LA")
        Fill_SCH("SCH_ELE")
        ' ScheduleBA is emitted here only for years before 2014. For later years nothing in this
        ' method produces it.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<ScheduleBA >", "</EcsRequired>", False)
            edfunGeneral_2("<DepositToBankAccount>", "</DepositToBankAccount>", False)
            edfunGeneral_1("<AssetOutsideIndiaFlg>")
            edfunGeneral_1("</ScheduleBA>")
        End If
        ' N12_R is filled only from 2017.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fill_SCH("N12_R")
        End If

        edfunGeneral_1("<ScheduleHP >")
        ' PropertyDetails uses a different handler depending on the year. The ranges around it are
        ' the same for both.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
        Else
            edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
        End If

        edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
        edfunGeneral_1("</ScheduleHP>")
        ' ScheduleOS has two layouts. From 2014 it adds IncChargblSplRateOS and
        ' GrossAmtChargblNormalRate, and TotOthSrcNoRaceHorse becomes a single tag instead of the
        ' end of a range that starts at WinLottRacePuzz.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<ScheduleOS >", "</IncFromOtherSourcesFlag>", False)
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            edfunGeneral_2("<OthersGross>", "</TotalOSGross>", False)
            edfunGeneral_2("<Deductions>", "</Deductions>", False)
            edfunGeneral_1("<BalanceNoRaceHorse>")
            edfunGeneral_1("</IncOthThanOwnRaceHorse>")
            edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
            edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
            edfunGeneral_1("<IncChargeableFrmOthSrc>")
            edfunGeneral_1("</ScheduleOS>")

        Else
            edfunGeneral_1("<ScheduleOS >")
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            edfunGeneral_2("<OthersGross>", "</TotalOSGross>", False)
            edfunGeneral_2("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
            edfunGeneral_1("<GrossAmtChargblNormalRate>")
            edfunGeneral_2("<Deductions>", "</Deductions>", False)
            edfunGeneral_1("<BalanceNoRaceHorse>")
            edfunGeneral_1("</IncOthThanOwnRaceHorse>")

            edfunGeneral_1("<TotOthSrcNoRaceHorse>")

            edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
            edfunGeneral_1("<IncChargeableFrmOthSrc>")

            edfunGeneral_1("</ScheduleOS>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Fill_VC_2014()

        End If
        Fill_SCH("SCH_OA")
        ' GLPGBP decides whether the whole CorpScheduleBP block is emitted. When it is False,
        ' nothing from this block appears.
        If GLPGBP Then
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
            ' edfunGeneral_New1 takes no tag arguments. It runs between SpecBusinessInc and the
            ' closing IncChrgUnHdProftGain tag.
            edfunGeneral_New1()
            edfunGeneral_1("</IncChrgUnHdProftGain>")
            edfunGeneral_2("<IncChargbleUs11_4>", "</IncChargbleUs11_4>", False)
            edfunGeneral_1("</CorpScheduleBP>")
        End If
        edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        ' When GLStatus is 12, ScheduleMAT and ScheduleMATC are emitted. Any other value runs
        ' GenAMT instead.
        If GLStatus = 12 Then
            edfunGeneral_1("<ScheduleMAT >")
            edfunGeneral_2("<PLAcntPrepSchedVICompAct>", "</ProfAfterTaxPLAcnt>", False)
            edfunGeneral_2("<Additions>", "</Additions>", False)
            edfunGeneral_2("<Deducts>", "</Deducts>", False)
            edfunGeneral_2("<BookProfUs115JB>", "</TaxPayableUs115JB>", False)
            edfunGeneral_1("</ScheduleMAT>")
            edfunGeneral_2("<ScheduleMATC >", "</AmtOfTaxWithCred>", False)
            ' UtilMATCredAvl uses the _SI variant of the range call, the same one used for
            ' SplCodeRateTax in ScheduleSI.
            edfunGeneral_2_SI("<UtilMATCredAvl>", "</UtilMATCredAvl>", False)
            edfunGeneral_2("<TotMatCredGross>", "</TotMatCredSetOff>", False)
            edfunGeneral_2("<TotMatCredBF>", "</AmtMATLiabAllAssYrAvailSubseqYr>", False)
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

        ' The TDS2 handler depends on the year: before 2014, 2014 to 2017, and 2018 onward. The
        ' third argument is 1 here and 2 for the TDS3 and pre-2014 TCS calls.
        edfunGeneral_1("<ScheduleTDS2 >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_TDS2_2018("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
            Else
                edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
            End If


        End If
        ' The total is appended with ADDSTR only from 2015 and only when it is above zero. For
        ' example, a 2016 return with TDSOTHSAL_2015 = 0 gets no TotalTDSonOthThanSals element.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TDSOTHSAL_2015 > 0 Then
            ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If
        edfunGeneral_1("</ScheduleTDS2>")
        ' ScheduleTDS3 exists only from 2014. From 2018 it reuses the TDS2 2018 handler with
        ' argument 2.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<ScheduleTDS3 >")
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_TDS2_2018("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            Else
                edfunGeneral_TDS3_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            End If

            If Val(Mid(GlYear, 1, 4)) >= 2015 And TDS3OTHSAL_2015 > 0 Then
                ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            edfunGeneral_1("</ScheduleTDS3>")
        End If
        ' Before 2014, TCSDetails goes through the TDS2 handler with argument 2. Later years use
        ' the TCS-specific handlers.
        edfunGeneral_1("<ScheduleTCS >")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then
                edfunGeneral_TCS2018("<TCSDetails>", "</TCSDetails>")
            Else
                edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
            End If


        End If
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If
        edfunGeneral_1("</ScheduleTCS>")
        ScheduleFSI()
        ScheduleTR()
        edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>", False)

        ' This is the only range call in the sequence that passes True as its third argument.
        edfunGeneral_2("</ZALVERIX7>", "</ZALVERIX>", True)
        ' This check compares the exact string "2013-14" rather than the numeric year. Any other
        ' value, including "2012-13", takes the _2014 path.
        If GlYear = "2013-14" Then
            edfunGeneral_ZALVERIX_2013()
        Else
            edfunGeneral_ZALVERIX_2014()
        End If
        edfunGeneral_ZALVERIX1()
        edfunGeneral_PIN()
        Remarks()
        ' The default "-" is the same text as the Digest placeholder that the rewrite below
        ' searches for.
        Dim strDigest As String = "-"
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' If the helper executable is missing, only a message is shown. The file at ClientPath
            ' keeps whatever Digest text it already has.
            Dim objFile As New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If objFile.Exists Then
                ' Each year from 2015 to 2018 passes its own number and key. Any year from 2019 on
                ' shares the last pair. For example, "2017-18" gives 2017 and takes the third
                ' branch. The three parts of the argument are joined with "^".
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    proc = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526" & "^" & ClientPath & "^<DIGEST_KEY_2015>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    proc = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961" & "^" & ClientPath & "^<DIGEST_KEY_2016>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    proc = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624" & "^" & ClientPath & "^<DIGEST_KEY_2017>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    proc = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405" & "^" & ClientPath & "^<DIGEST_KEY_2018>")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    proc = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248" & "^" & ClientPath & "^<DIGEST_KEY_2019>")
                End If
                ' This loop keeps checking HasExited and does not go on until the helper has
                ' exited. That way the INI value is read only after the helper has finished
                ' writing it.
                While True
                    If proc.HasExited Then
                        Dim obj As New clsIniFile
                        obj.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                        ' The tool stores the digest in TempZALVERIX.ini under section "ZALVERIX". The key
                        ' is ClientPath with every space removed, and "###1234###" in the stored
                        ' value is changed back to "=".
                        strDigest = Replace(obj.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                        obj = Nothing
                        Exit While
                    End If
                End While
                ' The file cannot be rewritten while it is being read. So each line is copied into
                ' ClientPath & "_Dup", with the placeholder replaced, and the copy is then moved
                ' back over the original.
                fs = New FileStream(ClientPath, FileMode.Open)

                ' FileMode.Create empties anything already in "_Dup", so a copy left over from an
                ' earlier run does not end up in the final file.
                Dim Fsa As FileStream = New FileStream(ClientPath & "_Dup", FileMode.Create)
                Dim sWriter As StreamWriter = New StreamWriter(Fsa)
                Dim sReader As StreamReader = New StreamReader(fs)
                Dim stringa As String
                ' Peek returns -1 at the end of the stream, so every line, including blank ones,
                ' is copied.
                While sReader.Peek > -1
                    stringa = sReader.ReadLine()
                    ' When RefuseXML is set, the lines are copied unchanged and the Digest
                    ' placeholder stays in the file.
                    If Not RefuseXML Then
                        ' Only an exact "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" sitting on a single
                        ' line is replaced. Any other spacing or namespace prefix is left
                        ' untouched.
                        stringa = Replace(stringa, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & strDigest & "</ZALVERIXForm:Digest>")
                    End If

                    sWriter.WriteLine(stringa)
                End While
                ' Closing the reader and the writer also closes fs and Fsa. Both files must be
                ' released before CopyTo, or the copy over ClientPath would fail on a locked file.
                sReader.Close()
                sWriter.Close()
                Dim oldFile As New FileInfo(ClientPath & "_Dup")
                Dim newFile As FileInfo
                ' The True argument lets CopyTo overwrite ClientPath. The temporary "_Dup" file is
                ' then deleted, so only the final file is left.
                newFile = oldFile.CopyTo(ClientPath, True)
                oldFile.Delete()
            Else
                MsgBox("Please update the software to generate the return")
            End If
        End If
    End Sub

#End Region


End Class

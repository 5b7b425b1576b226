' Builds the client's year-specific XML return and puts a digest into it. The clsMain calls fill
' _dataSet, which is written to ClientPath, and then a long fixed sequence of section calls emits
' the return's elements in order. Many branches depend on the assessment year, read from the first
' four characters of glyear. Fill_RStat, Fill_SCH and OTH_OTHSP append their own elements to
' ClientPath & "_Dup" at the moment they are called, so moving a call moves its elements. From
' 2015 an external helper executable is run on the finished file, and the digest it leaves in an
' INI file replaces the "-" placeholder in the Digest element.
Imports System.Data.OleDb
Imports System.IO
Imports ADODB
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Uses glyear, GLStatus, glcode, ClientPath, Connection2 and _dataSet as they are when it is
    ''' called, so these must already be set.
    ''' </summary>
    Private Sub FillMainForm_2019()
        Dim m As New clsMain()
        ' Each clsMain call loads one part of the return into _dataSet; for several schedules the
        ' year decides which variant runs.
        m.CreationInfo_Details(_dataSet)
        m.Form_ZALVERIX3_Details(_dataSet)
        m.PartA_GEN1_Details(_dataSet)
        m.PartB_TI_Details(_dataSet)
        m.PartB_TTI_Details(_dataSet)
        m.Verification_Details(_dataSet)
        m.TRP_Details(_dataSet)
        ' Val(Mid(glyear, 1, 4)) reads the leading year. "2016-17" gives 2016 and selects
        ' ScheduleS_DetailsMulti, while "2015-16" gives 2015 and selects ScheduleS_Details.
        If Val(Mid(glyear, 1, 4)) >= 2016 Then
            m.ScheduleS_DetailsMulti(_dataSet)
        Else
            m.ScheduleS_Details(_dataSet)
        End If
        If Val(Mid(glyear, 1, 4)) < 2017 Then
            m.ScheduleHP_Details(_dataSet)
        Else
            m.ScheduleHP_Details_2017(_dataSet)
        End If
        m.ScheduleIF_Details(_dataSet)
        m.ScheduleBPA_Details(_dataSet)
        ' Capital-gain details are loaded here only before 2014. "2011-12" takes
        ' ScheduleCGFor23_Details and "2013-14" takes the _2012 variant; "2014-15" and later years
        ' load neither.
        If Val(Mid(glyear, 1, 4)) < 2012 Then
            m.ScheduleCGFor23_Details(_dataSet)
        ElseIf Val(Mid(glyear, 1, 4)) < 2014 Then
            m.ScheduleCGFor23_Details_2012(_dataSet)
        End If

        m.ScheduleOS_Details(_dataSet)
        m.ScheduleCYLA_Details(_dataSet)
        If Val(Mid(glyear, 1, 4)) >= 2014 Then
            m.ScheduleBFLA_Details_2014(_dataSet)
        Else
            m.ScheduleBFLA_Details(_dataSet)
        End If
        ' The exact string "2007-08" is tested first. Otherwise "2012-13" and later take the _2012
        ' variant, and "2008-09" to "2011-12" take the _2008 variant.
        If glyear = "2007-08" Then
            m.ScheduleCFL_Details(_dataSet)
        ElseIf Val(Mid(glyear, 1, 4)) >= 2012 Then
            m.ScheduleCFL_Details_2012(_dataSet)
        Else
            m.ScheduleCFL_Details_2008(_dataSet)
        End If
        m.ScheduleVIA_Details(_dataSet)

        m.ScheduleSPI_Details(_dataSet)
        m.ScheduleSI_Details(_dataSet)
        m.ScheduleEI_Details(_dataSet)
        m.ScheduleIT_Details(_dataSet)
        m.ScheduleTDS1_Details(_dataSet)
        m.ScheduleTCS_Details(_dataSet)
        m.Schedule80G_Details(_dataSet)
        m.ScheduleTR1_Details(_dataSet)
        m.ScheduleFA_Details(_dataSet)
        ' The dataset built above is saved to ClientPath as XML before any of the section calls
        ' below run; the digest step at the end reads ClientPath back.
        _dataSet.WriteXml(ClientPath)
        RemoveRows_Xml()
        EditXmlFile()
        ' From here the calls follow the element order of the return, so moving a call up or down
        ' moves its output in the final file.
        FilterScheduleSection("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN>", False)
        FilterScheduleSection("<Address>", "</PinCode>", False)
        FilterScheduleSection("<Phone>", "</Phone>", False)

        edfunGeneral_1("<CountryCodeMobile>", False)
        edfunGeneral_1("<MobileNo>", False)
        edfunGeneral_1("<EmailAddress>", False)
        edfunGeneral_1("</Address>", False)
        FilterScheduleSection("<DOB>", "</Status>", False)
        GenAADHAR()
        edfunGeneral_1("</PersonalInfo>", False)
        ' Only GLStatus "01" gets Fill_RStat's residential details, written between two separately
        ' copied ranges. Any other status copies FilingStatus through AsseseeRepFlg as one range,
        ' and none of the Fill_RStat elements appear.
        If GLStatus = "01" Then
            FilterScheduleSection("<FilingStatus>", "</ConditionsResStatus>", False)
            Fill_RStat()
            FilterScheduleSection("<BenefitUs115HFlg>", "</AsseseeRepFlg>", False)
        Else
            FilterScheduleSection("<FilingStatus>", "</AsseseeRepFlg>", False)
        End If
        FilterScheduleSection("<AssesseeRep>", "</AssesseeRep>", False)
        edfunGeneral_1("</PortugeseCC5A>", False)
        ' The two Fill_SCH calls append stored text lines in this order, the SCH_DIR_PRYR lines
        ' before the SCH_UnLstEShPY lines.
        Fill_SCH("SCH_DIR_PRYR")
        Fill_SCH("SCH_UnLstEShPY")
        FilterScheduleSection("</FilingStatus>", "</PartA_GEN1>", False)
        ' The TaxReturnPreparer block is placed here, after PartA_GEN1, only when the year is
        ' exactly 2019. From 2020 it is placed after Verification instead, and other years get
        ' none from this method.
        If Val(Mid(glyear, 1, 4)) = 2019 Then
            FilterScheduleSection("<TaxReturnPreparer >", "</TaxReturnPreparer>", False)
        End If

        edfunGeneral_1("    <ScheduleS >", False)
        edfunGeneral_SMulti("      <Salaries>", "      </Salaries>")
        FilterScheduleSection("<TotalGrossSalary>", "</AllwncExtentExemptUs10>", False)
        Sal_Allow()
        FilterScheduleSection("NetSalary", "</TotIncUnderHeadSalaries>", False)
        edfunGeneral_1("</ScheduleS>", False)
        edfunGeneral_1("<ScheduleHP >", False)
        edfunGeneral_H_2019("<PropertyDetails>", "</PropertyDetails>")
        edfunGeneral_1("</TotalIncomeChargeableUnHP>", False)
        edfunGeneral_1("</ScheduleHP>", False)
        CapGain_2019()

        edfunGeneral_1("<ScheduleOS >", False)
        FilterScheduleSection("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)
        ' OTH_OTH and OTH_OTHSP run between the copied ranges, so their detail rows land after
        ' AnyOtherIncome and after OthersGross respectively.
        OTH_OTH()
        FilterScheduleSection("<IncChargeableSpecialRates>", "</OthersGross>", False)
        OTH_OTHSP()
        edfunGeneral_1("</PassThrIncOSChrgblSplRate>", False)
        FilterScheduleSection("<Deductions>", "</Deductions>", False)
        edfunGeneral_1("</AmtNotDeductibleUs58>", False)
        edfunGeneral_1("</ProfitChargTaxUs59>", False)
        edfunGeneral_1("</BalanceNoRaceHorse>", False)
        edfunGeneral_1("</IncOthThanOwnRaceHorse>", False)
        edfunGeneral_1("<TotOthSrcNoRaceHorse>", False)
        FilterScheduleSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        edfunGeneral_1("<IncChargeable>", False)

        OTH_NewLast()
        edfunGeneral_1("</ScheduleOS>", False)
        FilterScheduleSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        FilterScheduleSection("<ScheduleCFL >", "</ScheduleCFL>", False)
        ' From 2020, the ScheduleVIA opening tag is written separately so GenDed2020 can write
        ' before the copied ranges, and the second range starts at Section80TTA. Earlier years
        ' copy from the schedule's start and begin the second range at Section80CCG.
        If Val(Mid(glyear, 1, 4)) >= 2020 Then
            edfunGeneral_1("<ScheduleVIA >", False)
            GenDed2020()
            FilterScheduleSection("<DeductUndChapVIA>", "</Section80QQB>", False)
            FilterScheduleSection("<Section80TTA>", "</Section80TTB>", False)
            FilterScheduleSection("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        Else
            FilterScheduleSection("<ScheduleVIA >", "</Section80QQB>", False)
            FilterScheduleSection("<Section80CCG>", "</Section80TTB>", False)
            FilterScheduleSection("<TotalChapVIADeductions>", "</ScheduleVIA>", False)
        End If
        ' FillScheduleD2020 runs only when the year is exactly 2020, not for later years.
        If Val(Mid(glyear, 1, 4)) = 2020 Then
            FillScheduleD2020()
        End If
        edfunGeneral_1("<Schedule80G", False)

        ' The four donation categories are each handled between their own start and end tags,
        ' always in this order, before the 80G totals.
        edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
        edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
        edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
        edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
        edfunGeneral_1("<TotalDonationsUs80GCash>", False)
        edfunGeneral_1("<TotalDonationsUs80GOtherMode>", False)
        edfunGeneral_1("<TotalDonationsUs80G>", False)
        edfunGeneral_1("<TotalEligibleDonationsUs80G>", False)
        edfunGeneral_1("</Schedule80G>", False)

        GenAMT()
        FilterScheduleSection("<ScheduleSPI >", "</ScheduleSPI>", False)
        edfunGeneral_1("<ScheduleSI >", False)
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        ' The TotSplRateInc closing element is emitted only for 2020 and later, and always ahead
        ' of TotSplRateIncTax.
        If Val(Mid(glyear, 1, 4)) >= 2020 Then
            edfunGeneral_1("</TotSplRateInc>", False)
        End If
        edfunGeneral_1("</TotSplRateIncTax>", False)
        edfunGeneral_1("</ScheduleSI>", False)
        FilterScheduleSection("<ScheduleEI >", "</ScheduleEI>", False)
        If Val(Mid(glyear, 1, 4)) >= 2020 Then
            FillSchPTI()
        End If
        ScheduleFSI_2014_Details(_dataSet)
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
        FilterScheduleSection("<ScheduleFA >", "</ScheduleFA>", False)
        GenAL17()
        ' GenSchDI, like FillScheduleD2020 above, runs only for the year 2020 exactly.
        If Val(Mid(glyear, 1, 4)) = 2020 Then
            GenSchDI()
        End If
        FilterScheduleSection("<PartB-TI >", "</IncomeFromHP>", False)

        edfunGeneral_1("<CapGain>", False)
        FilterScheduleSection("<ShortTerm>", "</ShortTerm>", False)
        FilterScheduleSection("<LongTerm>", "</LongTerm>", False)

        edfunGeneral_1("</TotalCapGains>", False)
        FilterScheduleSection("</CapGain>", "</IncFromOS>", False)
        FilterScheduleSection("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)

        edfunGeneral_1("</DeemedIncomeUs115JC>", False)
        FilterScheduleSection("</PartB-TI>", "<PartB_TTI >", False)
        ' The deemed-income tax elements below come straight from the database rather than from a
        ' copied range. The tax comes from zalverix_1.fig_mattax, and the surcharge and cess come
        ' from the efile row of type MATSUR.
        Dim rsF As New Recordset
        rsF.CursorLocation = CursorLocationEnum.adUseClient
        Dim rsF1 As New Recordset
        rsF1.CursorLocation = CursorLocationEnum.adUseClient
        Dim TF As Double
        TF = 0
        ' glcode is trimmed and each single quote doubled before it goes inside the SQL string
        ' literal.
        rsF.Open("select * from zalverix_1 where code = '" & Replace(Trim(glcode), "'", "''") & "'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' With no zalverix_1 row, all four elements are still written as 0, so the element set stays
        ' complete.
        If rsF.RecordCount > 0 Then
            rsF.MoveFirst()

            ' Val applied to the field joined with "" turns a Null or non-numeric value into 0
            ' instead of raising an error.
            ADDSTR("<TaxPayDeemedTotIncUs115JC>" & Val(rsF.Fields("fig_mattax").Value & "") & "</TaxPayDeemedTotIncUs115JC>")
            ' TF starts as fig_mattax and gains txt1 and txt2 when a MATSUR row exists. For
            ' example, 1000 + 100 + 44 gives a TotalTaxPayablDeemedTotInc of 1144; without that
            ' row the total equals fig_mattax alone.
            TF = Val(rsF.Fields("fig_mattax").Value & "")

            rsF1.Open("select * from efile where code = '" & Replace(Trim(glcode), "'", "''") & "' and  type = 'MATSUR'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' Only the first MATSUR row is read. Surcharge and cess are written as 0 when there is
            ' no such row, but the elements are still present.
            If rsF1.RecordCount > 0 Then
                ADDSTR("<Surcharge>" & Val(rsF1.Fields("txt1").Value & "") & "</Surcharge>")
                ADDSTR("<HealthEduCess>" & Val(rsF1.Fields("txt2").Value & "") & "</HealthEduCess>")
                TF = TF + Val(rsF1.Fields("txt1").Value & "") + Val(rsF1.Fields("txt2").Value & "")
            Else
                ADDSTR("<Surcharge>0</Surcharge>")
                ADDSTR("<HealthEduCess>0</HealthEduCess>")
            End If
            ' rsF1 is closed only inside this branch because it is opened only here.
            rsF1.Close()
            ADDSTR("<TotalTaxPayablDeemedTotInc>" & TF & "</TotalTaxPayablDeemedTotInc>")

        Else
            ADDSTR("<TaxPayDeemedTotIncUs115JC>0</TaxPayDeemedTotIncUs115JC>")
            ADDSTR("<Surcharge>0</Surcharge>")
            ADDSTR("<HealthEduCess>0</HealthEduCess>")
            ADDSTR("<TotalTaxPayablDeemedTotInc>0</TotalTaxPayablDeemedTotInc>")
        End If
        rsF.Close()
        rsF = Nothing
        rsF1 = Nothing
        edfunGeneral_1("<ComputationOfTaxLiability>", False)
        FilterScheduleSection("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>", False)
        FilterScheduleSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        FilterScheduleSection("<Rebate87A>", "</GrossTaxLiability>", False)
        FilterScheduleSection("<GrossTaxPayable>", "</TaxPayAfterCreditUs115JD>", False)
        FilterScheduleSection("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>", False)
        FilterScheduleSection("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>", False)
        edfunGeneral_1("</ComputationOfTaxLiability>", False)
        edfunGeneral_1("<TaxPaid>", False)
        FilterScheduleSection("<TaxesPaid>", "</TaxesPaid>", False)
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>", False)
        edfunGeneral_1("<Refund >", False)
        edfunGeneral_1("<RefundDue>", False)
        GenBank_2015()
        edfunGeneral_1("</Refund>", False)
        edfunGeneral_1("<AssetOutIndiaFlag>", False)
        edfunGeneral_1("</PartB_TTI>", False)

        edfunGeneral_1("<ScheduleIT >", False)
        edfunGeneral_IT("<TaxPayment>", "</TaxPayment>")
        ' Totals for ScheduleIT, ScheduleTDS1 and ScheduleTCS are written only from 2015 onward
        ' and only when the total is above 0.
        If Val(Mid(glyear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
            ADDSTR("<TotalTaxPayments>" & TAXPay_2015 & "</TotalTaxPayments>")
        End If
        edfunGeneral_1("</ScheduleIT>", False)

        edfunGeneral_1("<ScheduleTDS1 >", False)
        edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>")
        ' TDS on salary is the exception: its total is also written, even as 0, when
        ' TDSONSAL_2015_Count is above 0.
        If Val(Mid(glyear, 1, 4)) >= 2015 And (TDSONSAL_2015 > 0 Or TDSONSAL_2015_Count > 0) Then
            ADDSTR("<TotalTDSonSalaries>" & TDSONSAL_2015 & "</TotalTDSonSalaries>")
        End If
        edfunGeneral_1("</ScheduleTDS1>", False)
        ' FillTDS2019 and FillTDS_3_2019 sit between the ScheduleTDS1 and ScheduleTCS blocks.
        FillTDS2019()
        FillTDS_3_2019()
        edfunGeneral_1("<ScheduleTCS >", False)
        edfunGeneral_TCS("<TCS>", "</TCS>")
        If Val(Mid(glyear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If

        edfunGeneral_1("</ScheduleTCS>", False)


        edfunGeneral_1("<Verification >", False)
        FilterScheduleSection("<Declaration>", "</Declaration>", False)
        ' The Capacity element in Verification is emitted only for 2018 and later.
        If Val(Mid(glyear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<Capacity>", False)
        End If
        FilterScheduleSection("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>", False)
        If Val(Mid(glyear, 1, 4)) >= 2020 Then
            FilterScheduleSection("<TaxReturnPreparer >", "</TaxReturnPreparer>", False)
        End If
        edfunGeneral_1("</ZALVERIX2>", False)
        ' This closing call is the only edfunGeneral_1 call in the method that passes True.
        edfunGeneral_1("</ZALVERIX>", True)
        ' The finishing step is chosen by the exact glyear string. Any year not listed, including
        ' "2014-15" and every later year, uses edfunGeneral_ZALVERIX_2014.
        If glyear = "2007-08" Then
            edfunGeneral_ZALVERIX()
        ElseIf glyear = "2008-09" Then
            edfunGeneral_ZALVERIX_2008()
        ElseIf glyear = "2009-10" Then
            edfunGeneral_ZALVERIX_2009()
        ElseIf glyear = "2010-11" Then
            edfunGeneral_ZALVERIX_2010()
        ElseIf glyear = "2011-12" Then
            edfunGeneral_ZALVERIX_2011()
        ElseIf glyear = "2012-13" Then
            edfunGeneral_ZALVERIX_2012()
        ElseIf glyear = "2013-14" Then
            edfunGeneral_ZALVERIX_2013()
        Else
            edfunGeneral_ZALVERIX_2014()
        End If
        edfunGeneral_ZALVERIX1()
        Remarks()

        Dim D As String
        ' D starts as "-", the same text that the placeholder Digest element holds, and is
        ' replaced only by the INI value read below.
        D = "-"
        ' The digest step applies only from 2015. For earlier years the method ends after Remarks
        ' and leaves the file as written.
        If Val(Mid(glyear, 1, 4)) >= 2015 Then
            Dim allFiles As System.IO.FileInfo
            allFiles = New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            ' If the helper executable is not in the startup folder, the user is told to update,
            ' and no digest is put into the file.
            If allFiles.Exists Then
                Dim P1 As Process = Nothing
                ' Each year passes the helper a caret-separated argument: a year-specific number,
                ' then ClientPath, then a year-specific key. The year 2020 and all later years
                ' share the last form, so every year from 2015 matches one branch and P1 is always
                ' set.
                If Val(Mid(glyear, 1, 4)) = 2015 Then
                    P1 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^<DIGEST_KEY_2015>")
                ElseIf Val(Mid(glyear, 1, 4)) = 2016 Then
                    P1 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^<DIGEST_KEY_2016>")
                ElseIf Val(Mid(glyear, 1, 4)) = 2017 Then
                    P1 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^<DIGEST_KEY_2017>")
                ElseIf Val(Mid(glyear, 1, 4)) = 2018 Then
                    P1 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^<DIGEST_KEY_2018>")
                ElseIf Val(Mid(glyear, 1, 4)) = 2019 Then
                    P1 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^<DIGEST_KEY_2019>")
                ElseIf Val(Mid(glyear, 1, 4)) >= 2020 Then
                    P1 = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1645^" & ClientPath & "^<DIGEST_KEY_2020>")
                End If
                ' The loop checks HasExited repeatedly until the helper ends, so the INI file is
                ' read only after the helper has finished.
                While True
                    If P1.HasExited = True Then
                        Dim oIniFile As New clsIniFile

                        oIniFile.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"

                        ' The helper leaves the digest in TempZALVERIX.ini under section "ZALVERIX", keyed
                        ' by ClientPath with its spaces removed. Any "###1234###" in the stored
                        ' value is turned back into "=".
                        D = Replace(oIniFile.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                        oIniFile = Nothing
                        Exit While
                    End If
                End While

                ' The finished file is copied line by line into ClientPath & "_Dup" so the digest
                ' can be put in. The placeholder is only replaced when the whole
                ' "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" element sits on one line.
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                ' FileMode.Create empties anything already in "_Dup", so a copy left over from an
                ' earlier run does not end up in the final file.
                Dim fsnew As New FileStream(ClientPath & "_Dup", FileMode.Create)
                Dim swnew As New StreamWriter(fsnew)
                Dim srnew As New StreamReader(_sourceStream)
                Dim txtline As String
                ' Peek returns -1 at the end of the stream, so every line is read, has the
                ' placeholder replaced if it is present, and is written to the copy.
                While srnew.Peek > -1
                    txtline = srnew.ReadLine()
                    txtline = Replace(txtline, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & D & "</ZALVERIXForm:Digest>")
                    swnew.WriteLine(txtline)
                End While
                ' Closing the reader also closes _sourceStream, and closing the writer flushes the
                ' copy. Both must happen before ClientPath is overwritten and "_Dup" is deleted.
                srnew.Close()
                swnew.Close()
                ' The copy overwrites ClientPath, and then the temporary file is
                ' deleted.
                Dim ipFile As New FileInfo(ClientPath & "_Dup")
                ' CopyTo with overwrite True replaces the existing ClientPath with the
                ' digest-filled copy.
                Dim opFile As FileInfo = ipFile.CopyTo(ClientPath, True)
                ipFile.Delete()
            Else
                MsgBox("Please update the software to generate the return")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes prior-year jurisdiction details from the client's first efile row of type New_Resi1;
    ''' when there is no row, nothing is written. The txt1 and txt2 values are written as stored,
    ''' while the txt3 and txt4 elements appear only when their numeric value is above 0, so "0" or
    ''' an empty field omits them.
    ''' </summary>
    Private Sub Fill_RStat()
        ' FileMode.Append creates "_Dup" if it is missing, and otherwise adds after its current
        ' end, after whatever earlier steps wrote.
        Dim fsnew As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim swnew As New StreamWriter(fsnew)
        Dim tmpstr As String = ""
        Dim rsF As New Recordset
        rsF.CursorLocation = CursorLocationEnum.adUseClient
        rsF.Open("Select * from efile where code = '" & Replace(Trim(glcode), "'", "''") & "' and type='New_Resi1'", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsF.RecordCount > 0 Then
            rsF.MoveFirst()
            swnew.WriteLine("<JurisdictionResPrevYr>")
            swnew.WriteLine("<JurisdictionResPrevYrDtls>")
            swnew.WriteLine("<JurisdictionResidence>" & rsF.Fields("txt1").Value & "</JurisdictionResidence>")
            swnew.WriteLine("<TIN>" & rsF.Fields("txt2").Value & "</TIN>")
            swnew.WriteLine("</JurisdictionResPrevYrDtls>")
            swnew.WriteLine("</JurisdictionResPrevYr>")
            If Val(rsF.Fields("txt3").Value & "") > 0 Then swnew.WriteLine("<TotalPrStayIndiaPrevYr>" & rsF.Fields("txt3").Value & "</TotalPrStayIndiaPrevYr>")
            If Val(rsF.Fields("txt4").Value & "") > 0 Then swnew.WriteLine("<TotalPrStayIndia4PrecYr>" & rsF.Fields("txt4").Value & "</TotalPrStayIndia4PrecYr>")
        End If
        rsF.Close()
        ' Closing the writer flushes the lines and releases "_Dup" so the next step can open it
        ' again.
        swnew.Close()
    End Sub
    ''' <summary>
    ''' Writes the txtmem text of every efile row of the given type for the client, one line per
    ''' row. Quotes in TempType are doubled like those in glcode, and when there are no rows nothing
    ''' is written.
    ''' </summary>
    Private Sub Fill_SCH(ByVal TempType As String)
        Dim fsnew As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim swnew As New StreamWriter(fsnew)
        Dim tmpstr As String = ""
        Dim rsF As New Recordset
        rsF.CursorLocation = CursorLocationEnum.adUseClient
        ' Ordering by val(num1) sorts numerically, so a row numbered 2 comes before one numbered
        ' 10.
        rsF.Open("select * from efile where code = '" & Replace(Trim(glcode), "'", "''") & "' and type = '" & Replace(TempType, "'", "''") & "' order by val(num1)", Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rsF.RecordCount > 0 Then
            rsF.MoveFirst()
            While rsF.EOF = False
                ' txtmem is written as stored, with no escaping, so it must already be finished
                ' XML text.
                swnew.WriteLine(rsF.Fields("txtmem").Value)
                rsF.MoveNext()
            End While
        End If
        rsF.Close()
        swnew.Close()
    End Sub
    ''' <summary>
    ''' GLOthIncSP holds entries separated by "#", each written as description^amount. An empty
    ''' string returns before "_Dup" is opened.
    ''' </summary>
    Private Sub OTH_OTHSP()
        If GLOthIncSP = "" Then
            Exit Sub
        End If
        Dim DedtStr() As String = Split(GLOthIncSP, "#")
        Dim fsnew As New FileStream(ClientPath & "_Dup", FileMode.Append)
        Dim swnew As New StreamWriter(fsnew)
        Dim tmpstr As String = ""
        ' For example, "Rent^500#Gift^200#" gives three pieces. Two OthersGrossDtls blocks are
        ' written, and the empty piece after the last "#" is skipped.
        For i As Int32 = 0 To UBound(DedtStr)
            If DedtStr(i) <> "" And DedtStr(i) <> "#" Then
                ' Each non-empty entry must contain a "^"; only its first two parts are used, as
                ' the description and the amount.
                Dim W_Str() As String = Split(DedtStr(i), "^")
                swnew.WriteLine("<OthersGrossDtls>")
                swnew.WriteLine("<SourceDescription>" & W_Str(0) & "</SourceDescription>")
                swnew.WriteLine("<SourceAmount>" & W_Str(1) & "</SourceAmount>")
                swnew.WriteLine("</OthersGrossDtls>")
            End If
        Next
        ' Closing the writer flushes the appended blocks and releases "_Dup" for the calls that
        ' follow.
        swnew.Close()
    End Sub

End Class

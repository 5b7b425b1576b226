' Assembles the XML return for the client. It fills the shared dataset `ds` through a sequence of
' `clsMain` calls, writes it to `ClientPath` and then emits the return's elements in a fixed order
' by pulling tag ranges and single tags. Several sections are switched on the assessment year
' taken from the first four characters of `GlYear`. The helpers shown here append their fragments
' to `ClientPath & "_Dup"`, so their order of calls decides the element order in that file. From
' 2015 onward an external helper program computes a digest, which is read back from an INI file
' and stamped into the finished XML.
Imports ADODB
Imports System.IO

Partial Public Class Zalverix7Form
    Inherits Form


    ' -------------------------------------------FILLING DATA STARTS FROM HEAR------------------------------------------------------
    Private Sub FillMainForm_2019()

        ''CREATING DATASET
        Fill_SCH_CHK("SCH_GEN2")
        ' Each `clsMain` call adds its schedule's data to the shared `ds`, so every schedule must
        ' be loaded here before `ds.WriteXml` writes the file that the extraction steps below
        ' read.
        Dim objclsMain As New clsMain
        objclsMain.CreationInfo_Details(ds)
        objclsMain.Form_ZALVERIX6_Details(ds)
        objclsMain.PartA_GEN1_Details(ds)
        objclsMain.PartA_GEN2_Details(ds)
        objclsMain.ScheduleBA_Details(ds)
        objclsMain.Verification_Details(ds)


        ' The year is parsed from the first four characters of `GlYear`, e.g. "2016-17" gives
        ' `Mid` = "2016" and `Val` = 2016, which is below 2017 and takes the older house-property
        ' routine.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            objclsMain.ScheduleHP_Details(ds)
        Else
            objclsMain.ScheduleHP_Details_2017(ds)
        End If


        objclsMain.ScheduleOS_Details(ds)
        objclsMain.CorpScheduleBP_Details(ds)
        objclsMain.ScheduleCYLA_Details(ds)
        objclsMain.ScheduleSI_Details(ds)
        objclsMain.ScheduleIT_Details(ds)
        objclsMain.ScheduleTCS_Details(ds)
        objclsMain.ScheduleFA_Details(ds)
        objclsMain.PartB_TI_Details(ds)
        objclsMain.PartB_TTI_Details_2012(ds)


        '--------------------------------------------------XML FILE CREATION STARTS FROM HEAR-------------------------------------------------------------


        ds.WriteXml(ClientPath)
        ' These run after the dataset has been written to `ClientPath` and before any section is
        ' pulled from it.
        RemoveRows_Xml()
        EditXmlFile()


        FilterReturnSection("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN")
        FilterReturnSection("<Address>", "</PinCode>", False)

        FilterReturnSection("<Phone>", "</Phone>", False)

        ' The mobile country code is emitted only for 2018 and later, placed just before the
        ' mobile number.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then edfunGeneral_1("<CountryCodeMobile>")
        edfunGeneral_1("<MobileNo>")

        edfunGeneral_1("<EmailAddress>")
        edfunGeneral_1("</Address>")


        FilterReturnSection("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)

        ' The `SubStatus` closing tag is included only from 2016 onward; earlier years go straight
        ' to closing `OrgFirmInfo`.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            edfunGeneral_1("</SubStatus>")
        End If

        edfunGeneral_1("</OrgFirmInfo>")
        edfunGeneral_1("<ProjectOrInstDtlsFlg>")
        Call Fill_SCH("SCH_PROJ")

        Call Fill_SCH("ITREG")

        edfunGeneral_1("<FilingStatus>")
        FilterReturnSection("<ReturnFileSec>", "</ReturnFileSec>", False)
        edfunGeneral_1("SecExemptionClaimed")
        ' Receipt number through original filing date are included only when `GLRetType` is "R".
        If GLRetType = "R" Then FilterReturnSection("<ReceiptNo>", "</OrigRetFiledDate>", False)

        FilterReturnSection("<ResidentialStatus>", "</HeldUnlistedEqShrPrYrFlg>", False)

        edfunGeneral_1("</FilingStatus>")
        ' For years before 2014, `SCH_PROJ` is also filled here, after `FilingStatus` closes, in
        ' addition to the earlier call.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then Call Fill_SCH("SCH_PROJ")

        edfunGeneral_1("</PartA_GEN1>")

        'PART A
        '------------SCH_GEN2--------------
        edfunGeneral_1("<PartA_GEN2 >")
        Call Fill_SCH("SCH_GEN2")

        ' Both the 92E flag and the any-other-Act flag are bracketed by the same 2017-onward gate,
        ' around the 44AB and audit sections that every year gets.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            FilterReturnSection("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
        End If

        FilterReturnSection("<LiableSec44ABflg>", "</LiableSec44ABflg>", False)
        FilterReturnSection("<AuditDetails>", "</AuditDetails>", False)

        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            FilterReturnSection("<LiableAnyOthThnINTActflg>", "</LiableAnyOthThnINTActflg>", False)
        End If

        edfunGeneral_1("</PartA_GEN2>")

        Call Fill_SCH("SCH_I")
        Call Fill_SCH("SCH_J")


        Call Fill_SCH("SCH_K")

        Call Fill_SCH("SCH_LA")

        Call Fill_SCH("SCH_ELE")

        Call Fill_VC_2014()


        Call Fill_SCH("N12_R")
        Call Fill_SCH("SCH_7_IE")
        ''Part B-TI
        ''------------Schedule HP------------------

        edfunGeneral_1("<ScheduleHP >")


        ' The same year split as the dataset stage picks which property-details writer runs, so
        ' the dataset and XML stages stay matched for a given year.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
        Else
            edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
        End If

        FilterReturnSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)

        edfunGeneral_1("</ScheduleHP>")
        edfunGeneral_1("<ScheduleOS >")
        FilterReturnSection("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)

        ' Itemised other income is written between the general other-source range and the
        ' special-rate income range.
        Call OTH_OTH()

        FilterReturnSection("<IncChargeableSpecialRates>", "</PassThrIncOSChrgblSplRate>", False)

        FilterReturnSection("<Deductions>", "</Deductions>", False)

        edfunGeneral_1("</AmtNotDeductibleUs58>")

        edfunGeneral_1("</ProfitChargTaxUs59>")

        edfunGeneral_1("</BalanceNoRaceHorse>")

        edfunGeneral_1("</IncOthThanOwnRaceHorse>")

        edfunGeneral_1("<TotOthSrcNoRaceHorse>")

        FilterReturnSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)

        edfunGeneral_1("<IncChargeableFrmOthSrc>")

        edfunGeneral_1("</ScheduleOS>")

        Call Fill_SCH("SCH_OA")

        ' The whole corporate business-profit schedule is produced only when `GLPGBP` is True;
        ' otherwise the output goes from `SCH_OA` straight to `ScheduleCYLA`.
        If GLPGBP = True Then
            ''------------------------CORP BP------------------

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
            '------------------------------
        End If

        FilterReturnSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        ScheduleFSI()
        ScheduleTR()
        FilterReturnSection("<ScheduleFA >", "</ScheduleFA>", False)
        edfunGeneral_1("<PartB_TI >")

        ' The total-income parts are interleaved with tag ranges in this sequence, so reordering
        ' these calls changes the element order in `PartB_TI`.
        Fill_TI_2017_1()
        Fill_TI_2014()
        Fill_TI_2017_2()
        FilterReturnSection("<TIDeductions>", "</TIDeductions>", False)

        FilterReturnSection("<TIAdditions>", "</IncChargeableUs11_3>", False)

        Fill_TI_2014_2()
        FilterReturnSection("<IncChargeableUs12_2>", "</TIAdditions>", False)
        edfunGeneral_1("<IncChargeableUs11_4>")

        Fill_TI_2018()

        FilterReturnSection("<TotExemptionUs10_21to29>", "</ExemptionUs13_B>", False)

        edfunGeneral_1("<IncomeFromHP>")

        FilterReturnSection("<ProfBusGain>", "</ProfBusGain>", False)

        edfunGeneral_1("<CapGain>")
        FilterReturnSection("<ShortTerm>", "</ShortTerm>", False)
        FilterReturnSection("<LongTerm>", "</LongTerm>", False)
        FilterReturnSection("<TotalCapGains>", "</TotalCapGains>", False)
        ' The range starts at the `CapGain` closing tag and runs to the close of `IncFromOS`,
        ' carrying everything between the two heads.
        FilterReturnSection("</CapGain>", "</IncFromOS>", False)

        FilterReturnSection("<TotIncNotPart7And11Abv>", "<IncChrgbleMaxMarginalRates>", False)

        edfunGeneral_1("</PartB_TI>")
        'PART B-TTI

        edfunGeneral_1("<PartB_TTI >")
        edfunGeneral_1("<ComputationOfTaxLiability>")


        ' Tax liability is laid out as tax on income, surcharge, gross liability, relief, net
        ' liability, interest and then the aggregate.
        FilterReturnSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)

        edfunGeneral_1("<Surcharge25ofSI>")



        FilterReturnSection("<SurchargeOnTaxPayable>", "</GrossTaxLiability>", False)

        FilterReturnSection("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>")

        FilterReturnSection("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")

        edfunGeneral_1("<TaxPaid>")
        FilterReturnSection("<TaxesPaid>", "</TaxesPaid>", False)


        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")

        Fill_TTI_2014_1()


        edfunGeneral_1("</PartB_TTI>")

        edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")

        ' TDS schedules come before the TCS schedule; the TDS3 block for property sales follows
        ' the general TDS output.
        FillTDS2019()
        FillTDS_3_2019()

        edfunGeneral_1("<ScheduleTCS >")

        ' Three-way year split, e.g. "2016-17" gives 2016, which is neither below 2014 nor 2018 or
        ' later, so it uses the 2014 TCS writer.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TCSDetails>", "</TCSDetails>", 2)
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_TCS2018("<TCSDetails>", "</TCSDetails>")
        Else
            edfunGeneral_TCS2014("<TCSDetails>", "</TCSDetails>")
        End If

        ' The TCS total is added only from 2015 onward and only when `TCS_2015` is positive; a
        ' zero total omits the element entirely.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            AddStr("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If

        edfunGeneral_1("</ScheduleTCS>")

        ''START VR
        edfunGeneral_1("<Verification >")
        FilterReturnSection("<Declaration>", "</Declaration>", False)
        edfunGeneral_1("<Place>")

        edfunGeneral_1("</Verification>")

        'END VR
        FilterReturnSection("</ZALVERIX7>", "</ZALVERIX>", True)

        ' Only the exact string "2013-14" selects the 2013 variant; every other year value uses
        ' the 2014 one.
        If GlYear = "2013-14" Then
            Call edfunGeneral_ZALVERIX_2013()
        Else
            Call edfunGeneral_ZALVERIX_2014()
        End If


        Call edfunGeneral_ZALVERIX1()
        Call edfunGeneral_PIN()


        Call Remarks()

        ' `DigestValue` starts as "-", matching the placeholder digest in the file, so it stays
        ' "-" unless the INI lookup returns something else.
        Dim DigestValue As String = "-"
        Dim procHTML As Process
        Dim objfile As FileInfo
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' The digest step runs only when the helper executable sits in the startup folder;
            ' without it the user is told to update and the file is left without a digest.
            objfile = New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If objfile.Exists Then
                ' Each year from 2015 to 2019 passes its own caret-separated argument of a number,
                ' the client path and a code; every year from 2020 on shares the last argument.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    procHTML = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^KEY_2015_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    procHTML = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^KEY_2016_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    procHTML = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^KEY_2017_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    procHTML = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^KEY_2018_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                    procHTML = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^KEY_2019_PLACEHOLDER")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    procHTML = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1645^" & ClientPath & "^KEY_2020_PLACEHOLDER")

                End If
                ' The helper must have exited before TempZALVERIX.ini is read, because the digest is
                ' taken from that file straight after this wait.
                Do Until procHTML.HasExited = True
                Loop
                ' The digest is read from section "ZALVERIX" under a key equal to `ClientPath`
                ' with spaces removed, and each "###1234###" in the value is turned back into "=".
                Dim objIniFile As New clsIniFile
                objIniFile.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                DigestValue = Replace(objIniFile.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                objIniFile = Nothing


                ' The finished file is copied line by line into a fresh "_Dup" file, which
                ' `FileMode.Create` truncates, so anything appended there earlier is discarded.
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                Dim oWriter As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Create)
                Dim oSw As New System.IO.StreamWriter(oWriter)

                Dim sr As New StreamReader(_sourceStream) ' reader is the stream object i.e. a file
                Dim line As String


                While sr.Peek > -1
                    line = sr.ReadLine

                    ' When `RefuseXML` is True the lines are copied unchanged and the placeholder
                    ' digest stays in place.
                    If RefuseXML = False Then
                        line = Replace(line, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & DigestValue & "</ZALVERIXForm:Digest>")

                    End If


                    oSw.WriteLine(line)

                End While

                ' Both streams are closed before the copy below so the duplicate is flushed and
                ' `ClientPath` is free to be overwritten.
                sr.Close()

                oSw.Close()

                Dim rgFiles As FileInfo
                rgFiles = New FileInfo(ClientPath & "_dup")

                Dim rgDirectory2 As FileInfo

                ' The overwrite flag lets the rebuilt duplicate replace the original at
                ' `ClientPath`, after which the temporary copy is deleted.
                rgDirectory2 = rgFiles.CopyTo(ClientPath, True)

                'DELETE DUMMY
                rgFiles.Delete()
            Else
                MsgBox("Please update the software to generate the return")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends a dividend block whose five date-range amounts are all zero, then a lottery block in
    ''' which only the last range, 16 March to 31 March, carries `LOTTInc`.
    ''' </summary>
    Private Sub OTH_NewLast()
        Dim oWriter As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim oSw As New System.IO.StreamWriter(oWriter)

        Dim ln As String = ""

        oSw.WriteLine("<DividendIncUs115BBDA>") ''Dividend Income
        oSw.WriteLine("<DateRange>")
        oSw.WriteLine("<Upto15Of6>0</Upto15Of6>")

        oSw.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")

        oSw.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")

        oSw.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")
        oSw.WriteLine("<Up16Of3To31Of3>0</Up16Of3To31Of3>")
        oSw.WriteLine("</DateRange>")
        oSw.WriteLine("</DividendIncUs115BBDA>") ''Dividend Income
        '-------------------------------------------------
        oSw.WriteLine("<IncFrmLottery>")


        oSw.WriteLine("<DateRange>")
        oSw.WriteLine("<Upto15Of6>0</Upto15Of6>")

        oSw.WriteLine("<Up16Of6To15Of9>0</Up16Of6To15Of9>")

        oSw.WriteLine("<Up16Of9To15Of12>0</Up16Of9To15Of12>")

        oSw.WriteLine("<Up16Of12To15Of3>0</Up16Of12To15Of3>")

        oSw.WriteLine("<Up16Of3To31Of3>" & LOTTInc & "</Up16Of3To31Of3>")

        oSw.WriteLine("</DateRange>")
        oSw.WriteLine("</IncFrmLottery>")


        oSw.Close()
    End Sub

    ''' <summary>
    ''' Turns `GLOthInc` into `OthersIncDtls` entries. The value is split on "#" into entries, and
    ''' each entry is split on "^" into nature and amount. For example, "Interest^500#Rent^200#"
    ''' gives two entries, and the trailing empty piece is skipped. Each non-empty entry must
    ''' contain a caret so that `Spl(1)` exists. An empty `GLOthInc` writes nothing, but a value
    ''' such as "#" still writes an empty `OthersInc` wrapper.
    ''' </summary>
    Private Sub OTH_OTH()
        Dim GL_Othnew As String
        Dim Spl_OtherInc As String()

        If GLOthInc = "" Then Exit Sub

        GL_Othnew = GLOthInc

        Spl_OtherInc = Split(GL_Othnew, "#")

        Dim oWriter As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim oSw As New System.IO.StreamWriter(oWriter)

        Dim ln As String = ""
        oSw.WriteLine("<OthersInc>")
        For K As Integer = 0 To UBound(Spl_OtherInc)
            If Spl_OtherInc(K) <> "" And Spl_OtherInc(K) <> "#" Then
                Dim Spl As String()
                Spl = Split(Spl_OtherInc(K), "^")
                oSw.WriteLine("<OthersIncDtls>")
                oSw.WriteLine("<OthNatOfInc>" & Spl(0) & "</OthNatOfInc>")
                oSw.WriteLine("<OthAmount>" & Spl(1) & "</OthAmount>")
                oSw.WriteLine("</OthersIncDtls>")

            End If
        Next
        oSw.WriteLine("</OthersInc>")
        '-------------------------
        oSw.Close()
    End Sub


    ''' <summary>
    ''' Builds the TDS3 schedule from `ret_taxes` rows for property sales of the current `Glcode`
    ''' where the deducted or brought-forward amount is non-zero. Each row gives buyer PAN, optional
    ''' brought-forward year and amount, optional deducted amount, claimed amount, gross receipt and
    ''' optional head of income. The carried-forward amount is `Circle` + `bank_amt` − `last_amt`;
    ''' for example 1000 + 500 − 1200 = 300. The schedule total sums `last_amt`, and no schedule is
    ''' written when no row matches.
    ''' </summary>
    Private Sub FillTDS_3_2019()
        Dim GrosPropertyTDS As Double = 0
        Dim oWriter As New System.IO.FileStream(ClientPath & "_Dup", System.IO.FileMode.Append)
        Dim oSw As New System.IO.StreamWriter(oWriter)
        Dim ln As String = ""
        Dim rs As New ADODB.Recordset
        ' A client-side cursor with a static open gives a real `RecordCount`, which the check
        ' below depends on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = con
        cmd.CommandText = "select * from ret_taxes where nat_payment='Sale of Property' and (val(bank_amt & '')<>'0' or val(circle & '')<>'0') and code = ? and D_type = 'TDS'"
        ' The code is bound as a parameter to the "?" placeholder after trimming.
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ln = "<ScheduleTDS3>"
            oSw.WriteLine(ln)
            rs.MoveFirst()
            Do While Not rs.EOF
                ln = "<TDS3onOthThanSalDtls>"
                oSw.WriteLine(ln)
                ln = "<TDSCreditName>S</TDSCreditName>"
                oSw.WriteLine(ln)
                ln = "<PANOfBuyerTenant>" & rs.Fields("tan").Value & "</PANOfBuyerTenant>"
                oSw.WriteLine(ln)

                ' Appending "" turns a Null field into an empty string, which `Val` reads as 0, so
                ' missing amounts count as zero throughout.
                If Val(rs.Fields("Circle").Value & "") > 0 Then
                    ln = "<DeductedYr>" & rs.Fields("year").Value & "" & "</DeductedYr>"
                    oSw.WriteLine(ln)
                    ln = "<BroughtFwdTDSAmt>" & Val(rs.Fields("Circle").Value & "") & "</BroughtFwdTDSAmt>"
                    oSw.WriteLine(ln)
                End If

                ln = "<TaxDeductCreditDtls>"
                oSw.WriteLine(ln)

                If Val(rs.Fields("bank_amt").Value & "") > 0 Then
                    ln = "<TaxDeductedOwnHands>" & Val(rs.Fields("bank_amt").Value & "") & "</TaxDeductedOwnHands>"
                    oSw.WriteLine(ln)
                End If

                ln = "<TaxClaimedOwnHands>" & Val(rs.Fields("last_amt").Value & "") & "</TaxClaimedOwnHands>"
                oSw.WriteLine(ln)
                ' Only the claimed amount feeds the schedule total; deducted and brought-forward
                ' amounts do not.
                GrosPropertyTDS = GrosPropertyTDS + Val(rs.Fields("last_amt").Value & "")

                ln = "</TaxDeductCreditDtls>"
                oSw.WriteLine(ln)
                ln = "<GrossAmount>" & Val(rs.Fields("amt_recd").Value & "") & "</GrossAmount>"
                oSw.WriteLine(ln)
                If Trim(rs.Fields("s_wift").Value & "") <> "" Then
                    ln = "<HeadOfIncome>" & rs.Fields("s_wift").Value & "" & "</HeadOfIncome>"
                    oSw.WriteLine(ln)
                End If
                ' This figure is written even when it is zero or negative.
                ln = "<AmtCarriedFwd>" & (Val(rs.Fields("Circle").Value & "") + Val(rs.Fields("bank_amt").Value & "") - Val(rs.Fields("last_amt").Value & "")) & "</AmtCarriedFwd>"
                oSw.WriteLine(ln)
                ln = "</TDS3onOthThanSalDtls>"
                oSw.WriteLine(ln)

                rs.MoveNext()
            Loop
            ln = "<TotalTDS3OnOthThanSal>" & GrosPropertyTDS & "</TotalTDS3OnOthThanSal>"
            oSw.WriteLine(ln)
            ln = "</ScheduleTDS3>"
            oSw.WriteLine(ln)
        End If
        ' The recordset and writer are closed whether or not any row matched, so the "_Dup" file
        ' is left unchanged when nothing is written.
        rs.Close()
        oSw.Close()
    End Sub


    ' -------------------------------------------Filling Data Ends hear------------------------------------------------------

End Class

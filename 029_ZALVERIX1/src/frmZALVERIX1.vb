' Builds an income-tax return XML file at ClientPath for the year in GlYear and, from 2015 onward,
' stamps it with a digest produced by an external program. FillMainForm first has clsMain load
' each section into the shared DataSet and writes that to ClientPath, then rewrites the markup
' section by section through the edfunGeneral helpers, switching tags by year. GenAL appends the
' asset-and-liability schedule to the ClientPath "_Dup" file and runs only for 2016, before the
' closing tags. The year-specific finishers then run, and the digest step runs last, replacing the
' "-" placeholder in the file on disk.
Imports ADODB
Imports System.IO

Partial Public Class frmZALVERIX1

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Full path of the return XML, used as the DataSet output, as the "_Dup" working-file prefix,
    ''' as an argument to the external program and, with spaces removed, as the INI key for its
    ''' result; it must be set before FillMainForm runs.
    ''' </summary>
    Dim ClientPath As String
    ''' <summary>
    ''' Shared DataSet that each clsMain Details call fills in turn before the whole set is written
    ''' out as XML.
    ''' </summary>
    Private ds As DataSet
    ''' <summary>
    ''' Every year test below uses the leading four characters of GlYear, so "2016-17" gives 2016.
    ''' That value decides which tags are emitted, their order and which extra schedules are
    ''' inserted.
    ''' </summary>
    Private Sub FillMainForm()

        Dim pid As Process
        Dim objMain As New clsMain

        ' These calls load the section tables into ds in the order the return lists them. Skipping
        ' one leaves its section absent from the XML written at the next step.
        Call objMain.CreationInfo_Details(ds)
        Call objMain.Form_ZALVERIX1_Details(ds)
        Call objMain.PartA_GEN1_Details(ds)
        Call objMain.IncomeDeductions_Details(ds)
        Call objMain.TaxComputation_Details(ds)
        Call objMain.PartB_TTI_Details(ds)
        Call objMain.ScheduleTDS1_Details(ds)
        Call objMain.ScheduleTDS2_Details(ds)
        ' The TCS schedule exists only from 2016. For "2015-16", Mid gives "2015" and this load is
        ' skipped.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Call objMain.ScheduleTCS_Details(ds)
        End If
        Call objMain.ScheduleIT_Details(ds)

        Call objMain.Schedule80G_Details(ds)
        ' AIR data is loaded only before 2011, which matches the AIRInfo rewrite further down.
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            Call objMain.ScheduleAIR_Details(ds)
        End If
        Call objMain.Verification_Details(ds)
        Call objMain.TRP_Details(ds)

        ' The raw DataSet XML must be on disk first, because RemoveRows_Xml, EditXmlFile and the
        ' tag rewrites that follow all work on the written file.
        ds.WriteXml(ClientPath)
        RemoveRows_Xml()

        EditXmlFile()

        ' From here the calls follow the return's element order. Moving one changes where its
        ' block lands in the output.
        edfunGeneral_2("<ZALVERIXForm:CreationInfo >", "<ZALVERIXForm:PersonalInfo >")
        edfunGeneral_2("<ZALVERIXForm:AssesseeName>", "</ZALVERIXForm:AssesseeName>")
        edfunGeneral_1("<ZALVERIXForm:PAN>")
        edfunGeneral_2("<ZALVERIXForm:Address>", "</ZALVERIXForm:PinCode>")
        edfunGeneral_2("<ZALVERIXForm:Phone>", "</ZALVERIXForm:Phone>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<ZALVERIXForm:CountryCodeMobile>")
        End If

        edfunGeneral_1("<ZALVERIXForm:MobileNo>")
        edfunGeneral_1("<ZALVERIXForm:EmailAddress>")
        edfunGeneral_1("</ZALVERIXForm:Address>")
        ' The personal-info range ends at Status before 2017 and at EmployerCategory from 2017.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_2("<ZALVERIXForm:DOB>", "</ZALVERIXForm:Status>")
        Else
            edfunGeneral_2("<ZALVERIXForm:DOB>", "</ZALVERIXForm:EmployerCategory>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            GenAADHAR()
        End If
        edfunGeneral_1("</ZALVERIXForm:PersonalInfo>")
        edfunGeneral_2("<ZALVERIXForm:FilingStatus >", "</ZALVERIXForm:FilingStatus>")
        ' Return-filing section "21" adds extra blocks here and at FillUp_Ret2. For years after
        ' 2013-14 it also selects the update finisher at the end.
        If TempRetFileSec = "21" Then
            FillUp_Ret1()
        End If


        ' From 2019 the salary part is split so that Sal_Allow can insert allowance detail between
        ' GrossSalary and NetSalary. 2010–2018 copies the whole range through house property in
        ' one call. Earlier years stop at IncomeFromSal.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            edfunGeneral_1("<ZALVERIXForm:IncomeDeductions >")
            edfunGeneral_2("<ZALVERIXForm:GrossSalary>", "</ZALVERIXForm:ProfitsInSalary>")
            Sal_Allow()
            edfunGeneral_2("<ZALVERIXForm:NetSalary>", "</ZALVERIXForm:ProfessionalTaxUs16iii>")
            edfunGeneral_2("<ZALVERIXForm:IncomeFromSal>", "</ZALVERIXForm:TotalIncomeOfHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2010 Then
            edfunGeneral_2("<ZALVERIXForm:IncomeDeductions >", "</ZALVERIXForm:TotalIncomeOfHP>")
        Else
            edfunGeneral_2("<ZALVERIXForm:IncomeDeductions >", "</ZALVERIXForm:IncomeFromSal>")
        End If
        edfunGeneral_2("<ZALVERIXForm:IncomeOthSrc>", "</ZALVERIXForm:IncomeOthSrc>")
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            fillOthers()
        End If
        edfunGeneral_1("</ZALVERIXForm:GrossTotIncome>")
        ' GenDed2020 runs only when the year is exactly 2020. For "2021-22" it is skipped, though
        ' the later 2020-onward steps still run.
        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            GenDed2020()
        End If
        edfunGeneral_2("<ZALVERIXForm:DeductUndChapVIA>", "</ZALVERIXForm:DeductUndChapVIA>")
        If Val(Mid(GlYear, 1, 4)) >= 2010 Then
            edfunGeneral_2("<ZALVERIXForm:TotalIncome>", "</ZALVERIXForm:TotalIncome>")
        Else
            edfunGeneral_2("<ZALVERIXForm:TotalIncome>", "</ZALVERIXForm:AggregateIncome>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            ADDExempt()
        End If
        edfunGeneral_1("</ZALVERIXForm:IncomeDeductions>")
        edfunGeneral_2("<ZALVERIXForm:TaxComputation >", "</ZALVERIXForm:NetTaxLiability>")
        If Val(Mid(GlYear, 1, 4)) < 2010 Then
            edfunGeneral_2("<ZALVERIXForm:IntrstPay>", "</ZALVERIXForm:IntrstPay>")
        Else
            edfunGeneral_2("<ZALVERIXForm:TotalIntrstPay>", "</ZALVERIXForm:TotalIntrstPay>")
        End If

        ' From 2013 both TotalIntrstPay and IntrstPay are emitted. Before 2010 only IntrstPay is
        ' emitted, and 2010–2012 gets only TotalIntrstPay.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            edfunGeneral_2("<ZALVERIXForm:IntrstPay>", "</ZALVERIXForm:IntrstPay>")
        End If
        edfunGeneral_1("<ZALVERIXForm:TotTaxPlusIntrstPay>")
        edfunGeneral_1("</ZALVERIXForm:TaxComputation>")

        If Val(Mid(GlYear, 1, 4)) >= 2010 Then
            edfunGeneral_1("<ZALVERIXForm:TaxPaid >")
            edfunGeneral_2("<ZALVERIXForm:TaxesPaid>", "</ZALVERIXForm:TaxesPaid>")
            edfunGeneral_2("<ZALVERIXForm:BalTaxPayable>", "</ZALVERIXForm:BalTaxPayable>")
            edfunGeneral_1("</ZALVERIXForm:TaxPaid>")
        Else
            edfunGeneral_2("<ZALVERIXForm:TaxPaid >", "</ZALVERIXForm:TaxPaid>")
        End If
        ' From 2015 the refund block opens RefundDue and lets GenBank_2015 insert bank details
        ' before closing Refund. Earlier years copy the block whole.
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            edfunGeneral_1("<ZALVERIXForm:Refund >")
            edfunGeneral_1("<ZALVERIXForm:RefundDue>")
            GenBank_2015()

            edfunGeneral_1("</ZALVERIXForm:Refund>")
        Else
            edfunGeneral_2("<ZALVERIXForm:Refund >", "</ZALVERIXForm:Refund>")
        End If
        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            GenSchDI()
        End If
        ' For 2019 onward, GL80G picks between real 80G donation data and, for 2019 only, a
        ' zero-filled Schedule80G. For 2020 and later with no donations, no Schedule80G is
        ' written.
        If Val(Mid(GlYear, 1, 4)) >= 2019 Then
            If GL80G = True Then
                edfunGeneral_1("<ZALVERIXForm:Schedule80G")
                edfunGeneral_80_2019("<ZALVERIXForm:Don100Percent>", "</ZALVERIXForm:Don100Percent>")
                edfunGeneral_80_2019("<ZALVERIXForm:Don50PercentNoApprReqd>", "</ZALVERIXForm:Don50PercentNoApprReqd>")
                edfunGeneral_80_2019("<ZALVERIXForm:Don100PercentApprReqd>", "</ZALVERIXForm:Don100PercentApprReqd>")
                edfunGeneral_80_2019("<ZALVERIXForm:Don50PercentApprReqd>", "</ZALVERIXForm:Don50PercentApprReqd>")


                edfunGeneral_1("<ZALVERIXForm:TotalDonationsUs80GCash>")
                edfunGeneral_1("<ZALVERIXForm:TotalDonationsUs80GOtherMode>")
                edfunGeneral_1("<ZALVERIXForm:TotalDonationsUs80G>")

                edfunGeneral_1("<ZALVERIXForm:TotalEligibleDonationsUs80G>")
                edfunGeneral_1("</ZALVERIXForm:Schedule80G>")
            Else
                If Val(Mid(GlYear, 1, 4)) < 2020 Then
                    ADDSTR("<ZALVERIXForm:Schedule80G>")
                    ADDSTR("<ZALVERIXForm:TotalDonationsUs80GCash>0</ZALVERIXForm:TotalDonationsUs80GCash>")
                    ADDSTR("<ZALVERIXForm:TotalDonationsUs80GOtherMode>0</ZALVERIXForm:TotalDonationsUs80GOtherMode>")
                    ADDSTR("<ZALVERIXForm:TotalDonationsUs80G>0</ZALVERIXForm:TotalDonationsUs80G>")

                    ADDSTR("<ZALVERIXForm:TotalEligibleDonationsUs80G>0</ZALVERIXForm:TotalEligibleDonationsUs80G>")
                    ADDSTR("</ZALVERIXForm:Schedule80G>")
                End If
            End If
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_1("<ZALVERIXForm:Schedule80G")
            edfunGeneral_80("<ZALVERIXForm:Don100Percent>", "</ZALVERIXForm:Don100Percent>")
            edfunGeneral_80("<ZALVERIXForm:Don50PercentNoApprReqd>", "</ZALVERIXForm:Don50PercentNoApprReqd>")
            edfunGeneral_80("<ZALVERIXForm:Don100PercentApprReqd>", "</ZALVERIXForm:Don100PercentApprReqd>")
            edfunGeneral_80("<ZALVERIXForm:Don50PercentApprReqd>", "</ZALVERIXForm:Don50PercentApprReqd>")
            ' The two total elements swap order at 2018: TotalDonationsUs80G comes first from
            ' 2018, and TotalEligibleDonationsUs80G comes first for 2012–2017.
            If Val(Mid(GlYear, 1, 4)) >= 2018 Then

                edfunGeneral_1("<ZALVERIXForm:TotalDonationsUs80G>")
                edfunGeneral_1("<ZALVERIXForm:TotalEligibleDonationsUs80G>")
            Else
                edfunGeneral_1("<ZALVERIXForm:TotalEligibleDonationsUs80G>")
                edfunGeneral_1("<ZALVERIXForm:TotalDonationsUs80G>")
            End If


            edfunGeneral_1("</ZALVERIXForm:Schedule80G>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            FillScheduleD2020()
        End If

        edfunGeneral_1("<ZALVERIXForm:TDSonSalaries >")

        edfunGeneral_TDS1("<ZALVERIXForm:TDSonSalary>", "</ZALVERIXForm:TDSonSalary>")
        ' The total is written when either the amount or the row count is positive, so a salary
        ' TDS total of 0 still appears when rows exist.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSONSAL_2015 > 0 Or TDSONSAL_2015_Count > 0) Then
            ADDSTR("<ZALVERIXForm:TotalTDSonSalaries>" & CStr(TDSONSAL_2015) & "</ZALVERIXForm:TotalTDSonSalaries>")
        End If

        edfunGeneral_1("</ZALVERIXForm:TDSonSalaries>")



        edfunGeneral_1("<ZALVERIXForm:TDSonOthThanSals >")
        edfunGeneral_TDS2("<ZALVERIXForm:TDSonOthThanSal>", "</ZALVERIXForm:TDSonOthThanSal>")
        ' Same rule for non-salary TDS, with TDSTOT in place of a row count.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSOTHSAL_2015 > 0 Or TDSTOT) Then
            ADDSTR("<ZALVERIXForm:TotalTDSonOthThanSals>" & CStr(TDSOTHSAL_2015) & "</ZALVERIXForm:TotalTDSonOthThanSals>")
        End If

        edfunGeneral_1("</ZALVERIXForm:TDSonOthThanSals>")
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            edfunGeneral_1("<ZALVERIXForm:ScheduleTCS >")
            edfunGeneral_TCS("<ZALVERIXForm:TCS>", "</ZALVERIXForm:TCS>")
            ' The TCS total element is written only when the TCS amount is positive.
            If Val(Mid(GlYear, 1, 4)) >= 2016 And TCS_2016 > 0 Then
                ADDSTR("<ZALVERIXForm:TotalSchTCS>" & CStr(TCS_2016) & "</ZALVERIXForm:TotalSchTCS>")
            End If

            edfunGeneral_1("</ZALVERIXForm:ScheduleTCS>")
        End If
        edfunGeneral_1("<ZALVERIXForm:TaxPayments >")
        edfunGeneral_IT("<ZALVERIXForm:TaxPayment>", "</ZALVERIXForm:TaxPayment>")
        ' TotalTaxPayments appears only from 2015 and only for a positive payment total.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TAXPay_2015 > 0 Then
            ADDSTR("<ZALVERIXForm:TotalTaxPayments>" & CStr(TAXPay_2015) & "</ZALVERIXForm:TotalTaxPayments>")
        End If
        edfunGeneral_1("</ZALVERIXForm:TaxPayments>")
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            edfunGeneral_2("<ZALVERIXForm:AIRInfo >", "</ZALVERIXForm:AIRInfo>")
        End If

        edfunGeneral_1("</ZALVERIX1FORM:TaxExmpIntInc>")
        If TempRetFileSec = "21" Then
            FillUp_Ret2()
        End If
        edfunGeneral_1("<ZALVERIXForm:Verification >")
        edfunGeneral_2("<ZALVERIXForm:Declaration>", "</ZALVERIXForm:Declaration>")
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<ZALVERIXForm:Capacity>")
        End If
        ' Before 2019 the verification copies Place through Date. From 2019 only Place is handled.
        If Val(Mid(GlYear, 1, 4)) < 2019 Then
            edfunGeneral_2("<ZALVERIXForm:Place>", "</ZALVERIXForm:Date>")
        Else
            edfunGeneral_1("<ZALVERIXForm:Place>")
        End If

        edfunGeneral_1("</ZALVERIXForm:Verification>")

        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_2("<ZALVERIXForm:TaxReturnPreparer >", "</ZALVERIXForm:TaxReturnPreparer>")
        End If

        ' The asset-and-liability schedule is added only for exactly 2016, and it goes in before
        ' the closing tags written next.
        If Val(Mid(GlYear, 1, 4)) = 2016 Then
            GenAL()
        End If

        edfunGeneral_2("</ZALVERIX1FORM:ZALVERIX1>", "</ITRETURN:ZALVERIX>", True)

        ' Years up to 2013-14 are matched by exact string, so any other GlYear, including a
        ' differently formatted early year, falls to the 2014 finishers. Section "21" is
        ' considered only after those exact matches fail.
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

        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            CorrDEDVIA2020()
        End If

        ' "-" is the placeholder digest. It stays in the file for years before 2015, and that step
        ' is skipped entirely when the helper program is missing.
        Dim Result As String
        Result = "-"
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then

            ' The external program must sit in the application folder. When it is absent, the user
            ' is told to update and the file keeps its placeholder.
            Dim exeFile As New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If exeFile.Exists Then
                ' Each year from 2015 to 2019 passes its own identifier and key, joined with
                ' ClientPath by "^", and 2020 onward shares one pair. Every year of 2015 or later
                ' matches a branch, so pid is always set here.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    pid = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "<SOFTWARE_ID_2015>^" & ClientPath & "^<SOFTWARE_KEY_2015>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    pid = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "<SOFTWARE_ID_2016>^" & ClientPath & "^<SOFTWARE_KEY_2016>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    pid = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "<SOFTWARE_ID_2017>^" & ClientPath & "^<SOFTWARE_KEY_2017>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    pid = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "<SOFTWARE_ID_2018>^" & ClientPath & "^<SOFTWARE_KEY_2018>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then

                    pid = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "<SOFTWARE_ID_2019>^" & ClientPath & "^<SOFTWARE_KEY_2019>")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then

                    pid = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "<SOFTWARE_ID_2020>^" & ClientPath & "^<SOFTWARE_KEY_2020>")
                End If

                ' The loop polls HasExited continuously, so the INI file is read only after the
                ' program has finished writing its result.
                Do
                    If pid.HasExited Then
                        Dim objINIFTIM As New clsIniFile
                        objINIFTIM.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                        ' The INI key is ClientPath with every space removed. In the stored value
                        ' each "###1234###" becomes "=", so "ab###1234###" yields "ab=". A missing
                        ' entry leaves whatever GetValue returns.
                        Result = Replace(objINIFTIM.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")

                        objINIFTIM = Nothing
                        Exit Do
                    End If
                Loop

                ' This shared field holds the open input stream, which myReader.Close releases
                ' through the StreamReader.
                fs = New System.IO.FileStream(ClientPath, IO.FileMode.Open)
                ' Create mode replaces any _Dup file already present.
                Dim fstream1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Create)
                Dim myStream As StreamWriter
                myStream = New StreamWriter(fstream1)
                Dim myReader As System.IO.StreamReader
                myReader = New StreamReader(fs)
                Dim aLine As String = Nothing

                ' Each line is copied to the "_Dup" file with both forms of the placeholder
                ' digest, prefixed and unprefixed, replaced by Result.
                Do While myReader.Peek > -1
                    aLine = myReader.ReadLine
                    aLine = Replace(aLine, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & Result & "</ZALVERIXForm:Digest>")
                    aLine = Replace(aLine, "<Digest>-</Digest>", "<Digest>" & Result & "</Digest>")
                    myStream.WriteLine(aLine)
                Loop
                myReader.Close()

                ' The writer must be closed so the "_Dup" file is complete before it is copied
                ' back.
                myStream.Close()
                Dim fileInfo1 As New FileInfo(ClientPath & "_Dup")
                ' The "_Dup" copy overwrites the original file and is then deleted, leaving only
                ' ClientPath.
                Dim fi1 = fileInfo1.CopyTo(ClientPath, True)
                fileInfo1.Delete()

            Else
                MsgBox("Please update the software to generate the return", vbOKOnly)
            End If
        End If


    End Sub
    Private fs As IO.FileStream
    ''' <summary>
    ''' Writes the ScheduleAL block for the client in Glcode by appending lines to the ClientPath
    ''' "_Dup" file, so whatever that file already holds stays ahead of it.
    ''' </summary>
    Private Sub GenAL()
        Dim fstream1 As New System.IO.FileStream(ClientPath & "_Dup", IO.FileMode.Append)
        Dim myStream1 As StreamWriter = New StreamWriter(fstream1)
        Dim STR As String = ""
        Dim RSTDS As New Recordset
        RSTDS.CursorLocation = CursorLocationEnum.adUseClient
        Dim Slno As Double
        ' Every amount starts at 0, so a missing serial number, or no rows at all, still produces
        ' the element with 0.
        Dim Immo_Land As Double = 0
        Dim Immo_Build As Double = 0
        Dim Mov_Deposit As Double = 0
        Dim Mov_Shares As Double = 0
        Dim Mov_Ins As Double = 0
        Dim Mov_Loans As Double = 0
        Dim Mov_Cash As Double = 0
        Dim Mov_Jewel As Double = 0
        Dim Mov_Art As Double = 0
        Dim Mov_Veh As Double = 0
        Dim Mov_Tot As Double = 0
        Dim Li_Tot As Double = 0

        Dim cmdAL As New Command
        cmdAL.ActiveConnection = con
        cmdAL.CommandText = "select * from ret_taxauditnew where code = ? and d_type='Sch_AL' order by slno"
        ' The parameter size is at least 1 so that an empty Glcode still makes a valid parameter.
        cmdAL.Parameters.Append(cmdAL.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(Trim(Glcode)), 1), Trim(Glcode)))
        ' A static client-side cursor gives a usable RecordCount for the test below.
        RSTDS.Open(cmdAL, Type.Missing, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If RSTDS.RecordCount > 0 Then
            RSTDS.MoveFirst()
            Do While Not RSTDS.EOF
                ' The serial number selects the field. Rows with numbers other than 3, 4 and 7–16
                ' are ignored, and a repeated number keeps the last row read, since the rows are
                ' ordered by slno.
                Slno = Val(RSTDS.Fields("slno").Value & "")

                If Slno = 3 Then
                    Immo_Land = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 4 Then
                    Immo_Build = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 7 Then
                    Mov_Deposit = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 8 Then
                    Mov_Shares = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 9 Then
                    Mov_Ins = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 10 Then
                    Mov_Loans = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 11 Then
                    Mov_Cash = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 12 Then
                    Mov_Jewel = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 13 Then
                    Mov_Art = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 14 Then
                    Mov_Veh = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 15 Then
                    Mov_Tot = Val(RSTDS.Fields("figure").Value & "")
                ElseIf Slno = 16 Then
                    Li_Tot = Val(RSTDS.Fields("figure").Value & "")
                End If
                RSTDS.MoveNext()
            Loop
        End If
        RSTDS.Close()
        RSTDS = Nothing

        STR = "<ZALVERIXForm:ScheduleAL>"
        myStream1.WriteLine(STR)
        STR = "<ZALVERIXForm:ImmovableAssetLand>" & Immo_Land & "</ZALVERIXForm:ImmovableAssetLand>"
        myStream1.WriteLine(STR)

        STR = "<ZALVERIXForm:ImmovableAssetBuilding>" & Immo_Build & "</ZALVERIXForm:ImmovableAssetBuilding>"
        myStream1.WriteLine(STR)

        STR = "<ZALVERIXForm:MovableAsset>"
        myStream1.WriteLine(STR)
        STR = "<ZALVERIXForm:CashInHand>" & Mov_Cash & "</ZALVERIXForm:CashInHand>"
        myStream1.WriteLine(STR)

        STR = "<ZALVERIXForm:JewelleryBullionEtc>" & Mov_Jewel & "</ZALVERIXForm:JewelleryBullionEtc>"
        myStream1.WriteLine(STR)

        STR = "<ZALVERIXForm:VehiclYachtsBoatsAircrafts>" & Mov_Veh & "</ZALVERIXForm:VehiclYachtsBoatsAircrafts>"
        myStream1.WriteLine(STR)

        ' The total adds only land, building, cash, jewellery and vehicles: 100000 + 200000 + 5000
        ' + 0 + 0 gives 305000. Numeric addition happens before concatenation because + binds
        ' tighter than &.
        STR = "<ZALVERIXForm:TotalImmovablMovablAssets>" & Immo_Land + Immo_Build + Mov_Cash + Mov_Jewel + Mov_Veh & "</ZALVERIXForm:TotalImmovablMovablAssets>"
        myStream1.WriteLine(STR)

        STR = "</ZALVERIXForm:MovableAsset>"
        myStream1.WriteLine(STR)

        ' Liabilities come from serial number 16.
        STR = "<ZALVERIXForm:LiabilityInRelatAssets>" & Li_Tot & "</ZALVERIXForm:LiabilityInRelatAssets>"
        myStream1.WriteLine(STR)
        STR = "</ZALVERIXForm:ScheduleAL>"
        myStream1.WriteLine(STR)
        ' Closing the writer flushes the appended lines to the "_Dup" file.
        myStream1.Close()


    End Sub
End Class

' Builds a year-specific return XML file at ClientPath from the shared dataset ds and from
' database rows for Glcode. First, clsMain loads each schedule into ds, and ds is written to disk.
' The file is then reworked section by section by the form's helper routines, called in the
' element order of the output, so moving a call moves its elements. After the root is closed and
' year-specific correction passes run, years from 2015 on run an external helper and put the
' digest it reports into the placeholder digest element. Branches are chosen on the leading
' four-digit year in GlYear.
Imports System.Xml
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form
#Region "ZALVERIX-5 XML"


    ''' <summary>
    ''' Reads GlYear, Glcode, GLSTATUS, GLManu, OI14A, TCS_2015, con and ds, so all of them must be
    ''' set first; it overwrites the file at ClientPath.
    ''' </summary>
    Private Sub FillMainForm2019()
        '*********************************************************
        '                   2019 Format
        '********************************************************
        Dim M As clsMain = New clsMain()
        M.CreationInfo_Details(ds)
        M.Form_ZALVERIX5_Details(ds)
        M.PartA_GEN1_Details(ds)
        M.PartA_GEN2_Details(ds)
        M.PartB_QD_Details(ds)
        M.ScheduleVIA_Details(ds)
        M.PartB_TI_Details(ds)
        M.PartB_TTI_Details(ds)
        M.Verification_Details(ds)

        M.ScheduleBA_Details(ds)
        ' Val(Mid(GlYear, 1, 4)) takes the leading year, so "2019-20" gives 2019; Val gives 0 for
        ' non-numeric text, so an empty or malformed GlYear takes every "less than" branch in this
        ' method.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            M.ScheduleHP_Details(ds)
        Else
            M.ScheduleHP_Details_2017(ds)
        End If

        M.CorpScheduleBP_Details(ds)
        M.ScheduleDPM_Details(ds)
        M.ScheduleDOA_Details(ds)

        M.ScheduleDEP_Details(ds)
        M.ScheduleDCG_Details(ds)
        M.ScheduleESR_Details(ds)

        ' Only 2013 uses the 2013 loader and earlier years the older one; from 2014 on no
        ' capital-gain schedule is loaded at this point.
        If Val(Mid(GlYear, 1, 4)) = 2013 Then
            M.ScheduleCGDetails_2013(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
            M.ScheduleCG_Details(ds)
        End If

        M.ScheduleOS_Details(ds)
        M.ScheduleCYLA_Details(ds)

        M.ScheduleBFLA_Details(ds)

        ' The carry-forward loss schedule is loaded into ds only before 2020; from 2020
        ' ScheduleCFL_Details_2020 is called later, during the rewrite.
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            M.ScheduleCFL_Details_2019(ds)
        End If

        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            M.Schedule80G_Details(ds)
        Else
            M.Schedule80G_Details_2012(ds)
        End If

        M.Schedule80_IA_Details(ds)

        ' Schedule 80-IB data is loaded only for years before 2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            M.Schedule80_IB_Details(ds)
        End If

        M.Schedule80_IC_Details(ds)


        M.ScheduleSTTC_Details(ds)
        M.ScheduleSI_Details_2019(ds)
        M.ScheduleEI_Details(ds)
        M.ScheduleFBI_Details(ds)
        M.ScheduleFB_Details(ds)
        M.ScheduleIT_Details(ds)
        M.ScheduleTCS_Details(ds)
        M.ScheduleFBT_Details(ds)

        ' Years before 2012 load none of these; 2012 to 2016 load UD and FA; from 2017 TR1 is
        ' loaded as well.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                M.ScheduleTR1_Details(ds)
            End If
            M.ScheduleUD(ds)
            M.ScheduleFA_Details(ds)
        End If

        '*********************************************
        ds.WriteXml(ClientPath)

        ' These run on the file just written from ds, before any section rewrite.
        RemoveRows_Xml()
        EditXmlFile()

        ' RewriteScheduleSection takes a start and an end tag, and the range may span several
        ' sibling elements, such as <Address> through </PinCode> below; single tags go through
        ' edfunGeneral_1.
        RewriteScheduleSection("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN")
        edfunGeneral_1("<LLPINissuedByMCA")

        ' The address group is built in pieces: this range, the phone range, mobile country code
        ' from 2018, mobile number from 2011, email, then the explicit </Address>.
        RewriteScheduleSection("<Address>", "</PinCode>", False)
        RewriteScheduleSection("<Phone>", "</Phone>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            edfunGeneral_1("<CountryCodeMobile>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            edfunGeneral_1("<MobileNo>")
        End If

        edfunGeneral_1("<EmailAddress>")
        edfunGeneral_1("</Address>")

        ' SubStatus is added only from 2016, between the incorporation range and the
        ' </OrgFirmInfo> close.
        RewriteScheduleSection("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            edfunGeneral_1("<SubStatus>")
        End If
        edfunGeneral_1("</OrgFirmInfo>")

        ' FilingStatus is assembled from single elements and ranges, with Rev_2019 and the
        ' SCH_UnLstEShPY block placed at fixed points before </FilingStatus>.
        edfunGeneral_1("<FilingStatus>")
        RewriteScheduleSection("<ReturnFileSec>", "</ReturnFileSec>", False)
        RewriteScheduleSection("<BusinessTrustFlag>", "</InvstmntFundRefrdSec115UB>", False)
        Rev_2019()
        edfunGeneral_1("<ResidentialStatus>")
        RewriteScheduleSection("<ForeignExchangeFlag>", "</FiiFpiFlag>", False)
        edfunGeneral_1("<SebiRegnNo>")
        edfunGeneral_1("<AsseseeRepFlg>")
        RewriteScheduleSection("<AssesseeRep>", "</AssesseeRep>", False)
        edfunGeneral_1("<PartnerInFirmFlg>")
        Fill_SCH("SCH_UnLstEShPY")
        edfunGeneral_1("</FilingStatus>")
        edfunGeneral_1("</PartA_GEN1>")

        ' Top-level section tags are passed with a space before ">", as here, while inner tags are
        ' not; each string must be kept exactly as written.
        RewriteScheduleSection("<PartA_GEN2 >", "</LiableSec44ABflg>", False)
        edfunGeneral_1("<AuditedByAccountantFlg>")
        RewriteScheduleSection("<AuditInfo>", "</AuditInfo>", False)
        RewriteScheduleSection("<RepSec92EFlag>", "</RepSec92EFlag>", False)
        RewriteScheduleSection("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
        ' The section 92E block from Fill92E is added only from 2017, right after the 92E flag
        ' ranges.
        If Val(Mid(GlYear, 1, 4)) >= 2017 Then
            Fill92E()
        End If
        edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>", False)
        ADDOthAudit()
        edfunGeneral_1("</PrevYrMemPartChange>")

        ' Partner details use three layouts: before 2014, exactly 2014, and 2015 or later.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_Part("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
        ElseIf Val(Mid(GlYear, 1, 4)) = 2014 Then
            edfunGeneral_Part_2014("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
        Else
            edfunGeneral_Part_2015("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
        End If

        RewriteScheduleSection("<NatOfBus>", "</NatOfBus>", False)
        edfunGeneral_1("</PartA_GEN2>")

        ' edfunGeneral_WL writes the given text as a line; the balance sheet wrapper is opened
        ' here by hand, F_BSXML("BAL") fills it, and it is closed after </NoBooksOfAccBS>.
        edfunGeneral_WL("   <PARTA_BS >")
        edfunGeneral_WL("       <FundSrc>")

        F_BSXML("BAL")
        edfunGeneral_WL("       </NoBooksOfAccBS>")
        edfunGeneral_WL("   </PARTA_BS>")

        ' From 2014, OI_5 rows numbered 201 to 204 are renumbered 34.1 to 34.4 in the table itself
        ' before PL and OI are generated. A second run finds no 201 to 204 rows, so it changes
        ' nothing. Single quotes in Glcode are doubled so they stay inside the SQL literal.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            con.Execute("update ret_taxauditnew set pslno=34.1 where pslno = 201 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.2 where pslno = 202 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.3 where pslno = 203 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.4 where pslno = 204 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
        End If


        F_BSXML_2019("PL")

        Dim rs As New ADODB.Recordset
        ' A client-side cursor makes RecordCount the real row count, which the branch below relies
        ' on.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("select * from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'SPEC19'", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no SPEC19 row, only turnover and net income are written, as 0. With a row, four
        ' elements come from txt1 to txt4, and appending "" turns a Null field into empty text.
        If rs.RecordCount = 0 Then
            edfunGeneral_WL("<TurnverFrmSpecActivity>0</TurnverFrmSpecActivity>")
            edfunGeneral_WL("<NetIncomeFrmSpecActivity>0</NetIncomeFrmSpecActivity>")
        Else
            edfunGeneral_WL("<TurnverFrmSpecActivity>" & rs.Fields("txt1").Value & "" & "</TurnverFrmSpecActivity>")
            edfunGeneral_WL("<GrossProfit>" & rs.Fields("txt2").Value & "" & "</GrossProfit>")
            edfunGeneral_WL("<Expenditure>" & rs.Fields("txt3").Value & "" & "</Expenditure>")
            edfunGeneral_WL("<NetIncomeFrmSpecActivity>" & rs.Fields("txt4").Value & "" & "</NetIncomeFrmSpecActivity>")
        End If
        rs.Close()
        edfunGeneral_WL("   </PARTA_PL>")

        edfunGeneral_WL("   <PARTA_OI >")
        F_BSXML("OI")

        ' When OI14A is False, a zero section 14A element is written so the element is still
        ' present.
        If Not OI14A Then edfunGeneral_WL("<AmountOfExpDisAllwUs14A>0</AmountOfExpDisAllwUs14A>")

        ' From 2020 the TPSA flag is written as N, without any data lookup.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            edfunGeneral_WL("<ScheduleTPSAFlg>N</ScheduleTPSAFlg>")
        End If

        edfunGeneral_WL("   </PARTA_OI>")

        ' From 2018, for a manufacturing concern, the QD range is split at <ManfactrConcern>.
        ' ADDManu output goes in that gap, and copying resumes at <FinishrByProd>.
        If (Val(Mid(GlYear, 1, 4)) >= 2018) And GLManu = True Then
            RewriteScheduleSection("<PARTA_QD >", "<ManfactrConcern>", False)
            ADDManu()
            RewriteScheduleSection("<FinishrByProd>", "</PARTA_QD>", False)
        Else
            RewriteScheduleSection("<PARTA_QD >", "</PARTA_QD>", False)
        End If


        edfunGeneral_1("<ScheduleHP >")

        ' Property details use the 2019 house-property routine between the explicitly emitted
        ' ScheduleHP tags.
        edfunGeneral_H_2019("<PropertyDetails>", "</PropertyDetails>")

        edfunGeneral_1("</TotalIncomeChargeableUnHP>")
        edfunGeneral_1("</ScheduleHP>")

        edfunGeneral_1("<CorpScheduleBP >")
        ' Business income is built from ordered ranges, with Fill_Bus_2019 inserted after the
        ' other-head income details. Each range end must be followed by the next range start, or
        ' elements are lost or repeated.
        RewriteScheduleSection("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>", False)

        RewriteScheduleSection("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
        Fill_Bus_2019()
        RewriteScheduleSection("<IncCredPL>", "</AOPBOISharInc>", False)

        edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
        RewriteScheduleSection("<OthExempInc>", "</TotExempInc>", False)
        edfunGeneral_1("</IncCredPL>")
        edfunGeneral_1("<BalancePLOthThanSpecBus>")
        RewriteScheduleSection("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
        RewriteScheduleSection("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        RewriteScheduleSection("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        RewriteScheduleSection("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)
        RewriteScheduleSection("<DeductUs35AC>", "</DeductUs35AC>", False)
        RewriteScheduleSection("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)

        RewriteScheduleSection("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
        edfunGeneral_1("</ProfitLossBfrDeductUs10s>")

        RewriteScheduleSection("<DeductionUs10s>", "</DeductionUs10s>", False)
        RewriteScheduleSection("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)

        RewriteScheduleSection("<ChrgblIncUndrRule7>", "</BalIncDeemedFrmAgri>", False)
        edfunGeneral_1("</BusinessIncOthThanSpec>")

        RewriteScheduleSection("<SpecBusinessInc>", "</SpecBusinessInc>", False)
        ' edfunGeneral_New1 and FillBusLoss_2014 add content after speculative business and after
        ' the chargeable-income close, before </CorpScheduleBP>.
        edfunGeneral_New1()
        edfunGeneral_1("</IncChrgUnHdProftGain>")
        FillBusLoss_2014()
        edfunGeneral_1("</CorpScheduleBP>")

        RewriteScheduleSection("<ScheduleDPM >", "</ScheduleDPM>", False)


        RewriteScheduleSection("<ScheduleDOA >", "</ScheduleDOA>", False)

        ' The depreciation summary is wrapped explicitly around three ranges; the last one runs
        ' from furniture through </TotalDepreciation>.
        edfunGeneral_1("<ScheduleDEP >")
        edfunGeneral_1("<SummaryFromDeprSch>")

        RewriteScheduleSection("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)


        RewriteScheduleSection("<BuildingSummary>", "</BuildingSummary>", False)


        RewriteScheduleSection("<FurnitureSummary>", "</TotalDepreciation>", False)
        edfunGeneral_1("</SummaryFromDeprSch>")
        edfunGeneral_1("</ScheduleDEP>")

        edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")

        RewriteScheduleSection("<ScheduleESR >", "</ScheduleESR>", False)

        ' Capital gains are produced by CapGain_2019 for every year, after the DCG and ESR
        ' sections.
        CapGain_2019()

        edfunGeneral_1("<ScheduleOS >")

        ' Other-sources income alternates ranges with generated parts (WriteOtherIncome,
        ' OTH_OTHSP, OTH_NewLast), and the nested closing tags are emitted one by one in this
        ' order.
        RewriteScheduleSection("<IncOthThanOwnRaceHorse>", "</AnyOtherIncome>", False)

        WriteOtherIncome()

        RewriteScheduleSection("<IncChargeableSpecialRates>", "</OthersGross>", False)
        OTH_OTHSP()
        edfunGeneral_1("</PassThrIncOSChrgblSplRate>")
        RewriteScheduleSection("<Deductions>", "</Deductions>", False)
        edfunGeneral_1("</AmtNotDeductibleUs58>")
        edfunGeneral_1("</ProfitChargTaxUs59>")
        edfunGeneral_1("</BalanceNoRaceHorse>")
        edfunGeneral_1("</IncOthThanOwnRaceHorse>")
        edfunGeneral_1("<TotOthSrcNoRaceHorse>")


        RewriteScheduleSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        edfunGeneral_1("<IncChargeableFrmOthSrc>")
        OTH_NewLast()
        edfunGeneral_1("</ScheduleOS>")
        RewriteScheduleSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")

        ' Before 2020 the CFL section comes from the file; from 2020 it is generated from ds.
        If Val(Mid(GlYear, 1, 4)) < 2020 Then
            edfunGeneral_CFL("<ScheduleCFL >", "</ScheduleCFL>", False)
        Else
            ScheduleCFL_Details_2020(ds)
        End If

        ' From 2014 the unabsorbed-depreciation wrapper is rebuilt around the repeating ScheduleUD
        ' entries.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            RewriteScheduleSection("<ZALVERIXScheduleUD >", "</CurAllowBalCFNY>", False)
            edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
            RewriteScheduleSection("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
            edfunGeneral_1("</ZALVERIXScheduleUD>")
        End If

        ' The ICDS section is added only from 2016.
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            ICDS()
        End If

        Dim Strq1 As String
        Dim rs_dept As New ADODB.Recordset
        Dim Ttot1 As Double = 0
        ' The first pass only totals fig_1 over all 10A rows; Val of Null & "" is 0, so blank
        ' figures add nothing.
        rs_dept.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)

        If rs_dept.RecordCount > 0 Then

            rs_dept.MoveFirst()
            Do While Not rs_dept.EOF
                Ttot1 = Ttot1 + Val(rs_dept.Fields("fig_1").Value & "")

                rs_dept.MoveNext()
            Loop
        End If
        rs_dept.Close()

        ' Schedule 10A is written only when the total is nonzero. Rows of 100 and -100 sum to 0,
        ' so the whole schedule is left out even though rows exist. Each unit group is queried on
        ' its own, and grp must equal the stored text exactly.
        If Not Val(Ttot1) = 0 Then
            edfunGeneral_WL("    <Schedule10A >")
            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            edfunGeneral_10GEN2("10A", Strq1, "<DeductSTP>", "</DeductSTP>")

            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            edfunGeneral_10GEN2("10A", Strq1, "<DeductEHTP>", "</DeductEHTP>")

            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            edfunGeneral_10GEN2("10A", Strq1, "<DeductFTZ>", "</DeductFTZ>")

            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            edfunGeneral_10GEN2("10A", Strq1, "<DeductEPZ>", "</DeductEPZ>")

            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            edfunGeneral_10GEN2("10A", Strq1, "<DeductSEZ>", "</DeductSEZ>")

            edfunGeneral_WL("          <TotalDedUs10A>" & Val(Ttot1) & "</TotalDedUs10A>")
            edfunGeneral_WL("    </Schedule10A>")
        End If

        ' Schedule 10AA reads only the Software Technology Park group and writes it under
        ' DeductSEZ.
        Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp"
        edfunGeneral_10GEN("10AA", Strq1, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")


        ' Schedules 10B and 10BA are produced only before 2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B' and grp = '" & "Units located in 100  Export Oriented Units" & "' order by grp"
            edfunGeneral_10GEN("10B", Strq1, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")

            Strq1 = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            edfunGeneral_10GEN("10AB", Strq1, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")

        End If

        edfunGeneral_1("<Schedule80G")
        ' The four donation categories are written in this fixed order, followed by the four total
        ' elements.
        edfunGeneral_80_2019("<Don100Percent>", "</Don100Percent>")
        edfunGeneral_80_2019("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
        edfunGeneral_80_2019("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
        edfunGeneral_80_2019("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
        edfunGeneral_1("<TotalDonationsUs80GCash>")
        edfunGeneral_1("<TotalDonationsUs80GOtherMode>")
        edfunGeneral_1("<TotalDonationsUs80G>")
        edfunGeneral_1("<TotalEligibleDonationsUs80G>")
        edfunGeneral_1("</Schedule80G>")

        ' Before 2014, 80-IA, 80-IB and 80-IC come from the file; later years generate them. Both
        ' paths then share the North-East range and the two closing tags.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<Schedule80_IA >", "</Schedule80_IA>", False)
            RewriteScheduleSection("<Schedule80_IB >", "</Schedule80_IB>", False)
            RewriteScheduleSection("<Schedule80_IC >", "</DeductInUttaranchal>", False)
        Else
            Schedule80IA_2014()
            Schedule80IB_2014()
            Schedule80IC_2014()
        End If

        RewriteScheduleSection("<DeductInNorthEast>", "</DeductInNorthEast>", False)
        edfunGeneral_1("</TotSchedule80_IC>")
        edfunGeneral_1("</Schedule80_IC>")
        Fill_SCH("SCH_80P")

        RewriteScheduleSection("<ScheduleVIA >", "</ScheduleVIA>", False)
        ' AMT and AMT credit are written for GLSTATUS 1 or 5 in any year, and for 2, 4, 7 or 8
        ' only from 2019. Any other status gets neither section.
        If GLSTATUS = 1 Or GLSTATUS = 5 Or ((GLSTATUS = 7 Or GLSTATUS = 4 Or GLSTATUS = 8 Or GLSTATUS = 2) And Val(Mid(GlYear, 1, 4)) >= 2019) Then
            edfunGeneral_AMT_2019()
            edfunGeneral_AMTC_2019()
        End If

        edfunGeneral_1("<ScheduleSI >")
        ' </TotSplRateInc> is emitted only from 2020, before the special-rate tax total.
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            edfunGeneral_1("</TotSplRateInc>")
        End If
        edfunGeneral_1("</TotSplRateIncTax>")
        edfunGeneral_1("</ScheduleSI>")
        RewriteScheduleSection("<ScheduleEI >", "</ScheduleEI>", False)

        ' The PTI schedule is generated only from 2020, before the FSI section that is built from
        ' ds.
        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            FillSchPTI()
        End If

        ScheduleFSI_2014_Details(ds)

        edfunGeneral_1("<ScheduleTR1 >")
        edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
        edfunGeneral_1("<TotalTaxOutsideIndia>")
        edfunGeneral_1("<TotalIncomeOutIndia>")
        edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
        edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
        edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
        edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>")
        edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>")
        edfunGeneral_1("<TaxPaidOutsideIndFlg>")
        edfunGeneral_1("</ScheduleTR1>")

        RewriteScheduleSection("<ScheduleFA >", "</ScheduleFA>", False)

        ' GenSchDI runs only when the year is exactly 2020, not later.
        If Val(Mid(GlYear, 1, 4)) = 2020 Then
            GenSchDI()
        End If

        GenGST()

        RewriteScheduleSection("<PartB-TI >", "</IncomeFromHP>", False)
        RewriteScheduleSection("<ProfBusGain>", "</ProfBusGain>", False)
        edfunGeneral_1("<CapGain>")

        RewriteScheduleSection("<ShortTerm>", "</ShortTerm>", False)
        ' Before 2012, long-term gains and the total form one range; later they are two ranges.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            RewriteScheduleSection("<LongTerm>", "</TotalCapGains>", False)
        Else
            RewriteScheduleSection("<LongTerm>", "</LongTerm>", False)
            RewriteScheduleSection("<TotalCapGains>", "</TotalCapGains>", False)
        End If


        RewriteScheduleSection("</CapGain>", "</IncFromOS>", False)

        ' Total income has three layouts: before 2014, 2014 to 2019, and 2020 on. Each one ends at
        ' </LossesOfCurrentYearCarriedFwd>.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)
        Else
            If Val(Mid(GlYear, 1, 4)) < 2020 Then
                RewriteScheduleSection("<TotalTI>", "</DeductionsUnder10Aor10AA>", False)
                RewriteScheduleSection("<IncInvstmntFundRefrd>", "</IncBusTrustRefrd>", False)
                RewriteScheduleSection("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
                RewriteScheduleSection("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>", False)
            Else
                RewriteScheduleSection("<TotalTI>", "</IncChargeTaxSplRate111A112>", False)
                RewriteScheduleSection("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)

                RewriteScheduleSection("<IncNtFrmngPartOfTotalInc>", "</IncBusTrustRefrd>", False)
                RewriteScheduleSection("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>", False)
            End If

        End If

        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            RewriteScheduleSection("<DeemedTotIncSec115JC>", "</DeemedTotIncSec115JC>", False)
        End If
        edfunGeneral_1("</PartB-TI>")
        edfunGeneral_1("<PartB_TTI >")
        edfunGeneral_1("<ComputationOfTaxLiability>")
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_New()
        End If
        RewriteScheduleSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)

        ' The tax-computation range starts at a different element in each of three year bands.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            RewriteScheduleSection("<RebateUs88E>", "</GrossTaxLiability>", False)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("<EducationCess>", "</GrossTaxLiability>", False)
        Else
            RewriteScheduleSection("<GrossTaxPayable>", "</TaxPaidUnderCredit>", False)
        End If

        RewriteScheduleSection("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>")

        RewriteScheduleSection("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxPaid>")
        RewriteScheduleSection("<TaxesPaid>", "</TaxesPaid>", False)

        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")


        ' From 2015 the refund is opened explicitly and bank details come from GenBank_2015. All
        ' earlier years copy the whole Refund range.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                edfunGeneral_1("<Refund>")
                edfunGeneral_1("<RefundDue>")
                GenBank_2015()
                edfunGeneral_1("</Refund>")
            Else
                RewriteScheduleSection("<Refund>", "</Refund>", False)
            End If

        Else
            RewriteScheduleSection("<Refund>", "</Refund>", False)
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_1("<AssetOutsideIndiaFlg>")
        End If

        edfunGeneral_1("</RefundsDue>")


        edfunGeneral_1("</PartB_TTI>")

        edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")


        FillTDS2019()
        FillTDS_3_2019()

        edfunGeneral_1("<ScheduleTCS >")
        edfunGeneral_TCS("<TCSDetails>", "</TCSDetails>")
        ' TotalSchTCS is written only from 2015 and only when TCS_2015 is above zero, so a zero
        ' total leaves the element out.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If

        edfunGeneral_1("</ScheduleTCS>")


        edfunGeneral_1("<Verification >")
        RewriteScheduleSection("<Declaration>", "</Declaration>", False)
        RewriteScheduleSection("<Place>", "</Date>", False)

        edfunGeneral_1("</Verification>")
        ' These are the only RewriteScheduleSection calls passed True, and both close the root.
        ' Before 2014 one range covers both closing tags.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            RewriteScheduleSection("</ZALVERIX5>", "</ZALVERIX>", True)
        Else
            edfunGeneral_1("</ZALVERIX5>")
            RewriteScheduleSection("</ZALVERIX>", "</ZALVERIX>", True)
        End If

        ' These passes run after the document is closed, so they work on the complete file.
        CorrTrading()
        Pres_2019()
        NoBooks_2018()
        NoBooks_2019_Prof()

        If Val(Mid(GlYear, 1, 4)) >= 2020 Then
            Correction2020()
        End If

        ' This is an exact string match. Any value not listed, including every year from 2014 on,
        ' goes to edfunGeneral_ZALVERIX_2014.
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

        ' These run after the year-specific header routine selected above.
        edfunGeneral_ZALVERIX1()
        edfunGeneral_PIN()
        Remarks()

        ' "-" matches the placeholder digest text, so years before 2015 keep the placeholder
        ' unchanged.
        Dim CCSPEC As String = "-"
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' If the helper is missing from the startup folder, a message is shown and the file
            ' keeps its placeholder digest.
            Dim FV15 As New System.IO.FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If FV15.Exists = True Then
                Dim pro_15 As System.Diagnostics.Process
                ' Each year passes a number, "^", ClientPath, "^" and a key label. 2020 and later
                ' share one branch, so pro_15 is assigned for every year that reaches here.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    pro_15 = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526" & "^" & ClientPath & "^DIGEST_KEY_2015")

                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    pro_15 = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961" & "^" & ClientPath & "^DIGEST_KEY_2016")

                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    pro_15 = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624" & "^" & ClientPath & "^DIGEST_KEY_2017")

                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    pro_15 = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405" & "^" & ClientPath & "^DIGEST_KEY_2018")

                ElseIf Val(Mid(GlYear, 1, 4)) = 2019 Then
                    pro_15 = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248" & "^" & ClientPath & "^DIGEST_KEY_2019")

                ElseIf Val(Mid(GlYear, 1, 4)) >= 2020 Then
                    pro_15 = System.Diagnostics.Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1645" & "^" & ClientPath & "^DIGEST_KEY_2020")
                End If

                ' The INI is read only after the helper process has exited.
                Do While pro_15.HasExited = False

                Loop


                ' The INI key is ClientPath with spaces removed, so "C:\My Files\r.xml" is looked
                ' up as "C:\MyFiles\r.xml", and each "###1234###" in the value becomes "=".
                Dim myini As New clsIniFile
                myini.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                CCSPEC = Replace(myini.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                myini = Nothing

                '--------Create a Duplicate File-----------------
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                ' The file is copied line by line into a duplicate, with the digest placeholder
                ' substituted on the way.
                Dim fss As FileStream = New FileStream(ClientPath + "_Dup", FileMode.Append)
                Dim sw As StreamWriter = New StreamWriter(fss)
                Dim r As StreamReader = New StreamReader(_sourceStream)
                Dim c As String

                ' Peek returns -1 at end of stream, so the loop reads every line, including a
                ' final line without a newline.
                While r.Peek() > -1
                    c = r.ReadLine()
                    ' Only a placeholder written as exactly "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>"
                    ' on one line is replaced. If the INI has no value, the digest element is
                    ' filled with whatever GetValue returned.
                    c = Replace(c, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & CCSPEC & "</ZALVERIXForm:Digest>")
                    sw.WriteLine(c)

                End While
                ' Both streams are closed before the copy, so ClientPath is not held open when it
                ' is overwritten.
                r.Close()
                sw.Close()

                '=========================Delete Original File and rename _dup as original file=================================
                Dim fil_Dup As System.IO.FileInfo = New System.IO.FileInfo(ClientPath + "_dup")
                ' CopyTo with overwrite replaces ClientPath with the updated copy; the duplicate
                ' is then deleted.
                Dim oldfile As System.IO.FileInfo = fil_Dup.CopyTo(ClientPath, True)
                fil_Dup.Delete()

            Else
                MsgBox("Please update the software to generate the return")
            End If


        End If

    End Sub


#End Region

End Class

' Builds the return XML for the selected assessment year in three stages. First, clsMain calls
' fill the shared DataSet ds, which is then written to ClientPath. Next, a long ordered series of
' helper calls is passed the return's tag strings, with a variant for each section chosen from the
' four-digit year at the start of GlYear; some of these steps also change or read the
' ret_taxauditnew and ret_dep1 tables through con, filtered by the current Glcode. Finally,
' year-specific finishing calls run, and from 2015 on a tool in the startup folder supplies a
' digest value that is put into the file through a temporary copy. GlYear, Glcode, ClientPath, ds
' and con must be set before FillMainForm runs. Option Strict Off lets recordset fields and mixed
' values be joined and passed to Val without casts.
Option Strict Off
Option Explicit On
Imports ADODB
Imports System.IO
Partial Public Class frmZALVERIX5
    Inherits System.Windows.Forms.Form
#Region "Main Form Code"
    ''' <summary>
    ''' Takes no arguments and returns nothing: its inputs are form-level state (ds, GlYear, Glcode,
    ''' ClientPath, con, GLSTATUS, GLManu and the TDS/TCS totals and flags), and its result is the
    ''' file at ClientPath. The steps run strictly top to bottom. The DataSet must be filled before
    ''' WriteXml, and the tag calls and the digest rewrite come after the file exists.
    ''' </summary>
    Private Sub FillMainForm()
        Dim objmain As clsMain
        Dim sSql, digest As String
        Dim FI1, FI2, FI3 As IO.FileInfo
        ' A new clsMain is created for each export, and every *_Details call gets the same ds, so
        ' all the schedules collect in one DataSet that is written out as a single document
        ' further down.
        objmain = New clsMain
        objmain.CreationInfo_Details(ds)
        objmain.Form_ZALVERIX5_Details(ds)
        objmain.PartA_GEN1_Details(ds)
        objmain.PartA_GEN2_Details(ds)
        objmain.PartB_QD_Details(ds)
        objmain.ScheduleVIA_Details(ds)
        objmain.PartB_TI_Details(ds)
        objmain.PartB_TTI_Details(ds)
        objmain.Verification_Details(ds)
        objmain.ScheduleBA_Details(ds)
        ' Year test used throughout: Mid(GlYear, 1, 4) takes the first four characters and Val
        ' turns them into a number. "2016-17" gives 2016 and picks ScheduleHP_Details, while
        ' "2017-18" gives 2017 and picks ScheduleHP_Details_2017. A GlYear that does not start
        ' with digits gives 0, which sends every such test down its earlier-year branch.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            objmain.ScheduleHP_Details(ds)
        Else
            objmain.ScheduleHP_Details_2017(ds)
        End If
        objmain.CorpScheduleBP_Details(ds)
        objmain.ScheduleDPM_Details(ds)
        objmain.ScheduleDOA_Details(ds)
        objmain.ScheduleDEP_Details(ds)
        objmain.ScheduleDCG_Details(ds)
        objmain.ScheduleESR_Details(ds)
        ' Three cases: exactly 2013 uses ScheduleCGDetails_2013, below 2013 uses
        ' ScheduleCG_Details, and 2014 onward fills no capital-gain schedule here; for those years
        ' the CG section comes from the CapGain_2014 call further down.
        If Val(Mid(GlYear, 1, 4)) = 2013 Then
            objmain.ScheduleCGDetails_2013(ds)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
            objmain.ScheduleCG_Details(ds)
        End If
        objmain.ScheduleOS_Details(ds)
        objmain.ScheduleCYLA_Details(ds)
        objmain.ScheduleBFLA_Details(ds)
        ' This is an exact string comparison, so only "2007-08" takes the older routine; "2008-09"
        ' and every later or malformed year use ScheduleCFL_Details_2008.
        If GlYear = "2007-08" Then
            objmain.ScheduleCFL_Details(ds)
        Else
            objmain.ScheduleCFL_Details_2008(ds)
        End If
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            objmain.Schedule80G_Details(ds)
        Else
            objmain.Schedule80G_Details_2012(ds)
        End If

        objmain.Schedule80_IA_Details(ds)
        ' 80-IB is filled into ds only below 2014; from 2014 the tag stage calls Schedule80IB_2014
        ' instead.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            objmain.Schedule80_IB_Details(ds)
        End If
        objmain.Schedule80_IC_Details(ds)
        objmain.ScheduleSTTC_Details(ds)
        ' The SI schedule switches routines at 2018, while the SI tag calls further down are the
        ' same for every year.
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            objmain.ScheduleSI_Details(ds)
        Else
            objmain.ScheduleSI_Details_2018(ds)
        End If
        objmain.ScheduleEI_Details(ds)
        objmain.ScheduleFBI_Details(ds)

        objmain.ScheduleFB_Details(ds)
        objmain.ScheduleIT_Details(ds)
        objmain.ScheduleTDS2_Details(ds)
        'Applicable from A.Y. 2014-15 Modification in XML Schema
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            objmain.ScheduleTDS3_Details(ds)
        End If
        objmain.ScheduleTCS_Details(ds)
        objmain.ScheduleFBT_Details(ds)
        ' Nested test: 2012 to 2016 fill ScheduleUD and ScheduleFA only, 2017 onward add
        ' ScheduleTR1 before them, and years below 2012 fill none of the three.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                objmain.ScheduleTR1_Details(ds)
            End If
            objmain.ScheduleUD(ds)
            objmain.ScheduleFA_Details(ds)
        End If

        ' WriteXml serialises the whole DataSet to ClientPath, replacing any file already there.
        ' It must come after the last *_Details call, and the digest step at the end reads and
        ' rewrites this same path.
        ds.WriteXml(ClientPath)
        RemoveRows_Xml()
        EditXmlFile()

        ' From here on the calls pass tag strings in the order they occur in the return.
        ' edfunGeneral_1 takes one tag, edfunGeneral_2 a start tag and an end tag that often
        ' belong to different elements (as with "<Address>" and "</PinCode>"), and edfunGeneral_WL
        ' a literal line that includes its leading spaces. Moving a call changes where its element
        ' falls in the nesting.
        edfunGeneral_2("<AssesseeName>", "</AssesseeName>", False)
        edfunGeneral_1("<PAN")
        edfunGeneral_1("<LLPINissuedByMCA")
        edfunGeneral_2("<Address>", "</PinCode>", False)
        edfunGeneral_2("<Phone>", "</Phone>", False)
        'AY 2018-19
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then edfunGeneral_1("<CountryCodeMobile>")
        'AY 2011-12
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then edfunGeneral_1("<MobileNo>")
        edfunGeneral_1("<EmailAddress>")
        ' "</Address>" comes after the phone, mobile and email tags, so those elements sit inside
        ' Address. Each year-gated tag above keeps its place in that order.
        edfunGeneral_1("</Address>")
        edfunGeneral_2("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)

        ' Added for AY 2016-17
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then edfunGeneral_1("<SubStatus>")

        edfunGeneral_1("</OrgFirmInfo>")
        edfunGeneral_1("<FilingStatus>")
        edfunGeneral_2("<ReturnFileSec>", "</ReturnFileSec>", False)
        edfunGeneral_2("<DesigTaxOfficeInfo>", "</DesigTaxOfficeInfo>", False)
        edfunGeneral_2("<ReturnType>", "</AsseseeRepFlg>", False)
        edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>", False)
        edfunGeneral_1("</FilingStatus>")
        edfunGeneral_1("</PartA_GEN1>")
        ' Tag strings are passed exactly as written, including the space before ">" in section
        ' tags such as this one and "<PARTA_BS >"; changing the spacing changes the string the
        ' helper receives.
        edfunGeneral_2("<PartA_GEN2 >", "</LiableSec44ABflg>", False)
        edfunGeneral_1("<AuditedByAccountantFlg>")
        edfunGeneral_2("<AuditInfo>", "</AuditInfo>", False)


        '------------------------------------------------------------------------------
        'Applicable from A.Y. 2013-14 Modification in XML Schema & Addition of accounting 
        'code and Schedule TR for Form ZALVERIX-5
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            ' From 2013 the two 92E flag spans come before AuditDetails. Fill92E runs only from
            ' 2017, in the gap between LiableSec92Eflg and AuditDetails.
            edfunGeneral_2("<RepSec92EFlag>", "</RepSec92EFlag>", False)
            edfunGeneral_2("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                Fill92E()
            End If
            ' The _SI variant takes the same three arguments as edfunGeneral_2 and is used here
            ' and for OtherExmptIncDtls, ScheduleUD, SplCodeRateTax and ScheduleTR.
            edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>", False)
        End If
        '------------------------------------------------------------------------------
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' NatOfBus changes position with the year: below 2014 it comes before
            ' PrevYrMemPartChange and the partner block, and from 2014 it comes after the partner
            ' block (the matching call follows below).
            edfunGeneral_2("<NatOfBus>", "</NatOfBus>", False)
        End If
        edfunGeneral_1("</PrevYrMemPartChange>")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' The partner or member block has three variants: below 2014, exactly 2014, and 2015
            ' onward.
            edfunGeneral_Part("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
        Else
            If Val(Mid(GlYear, 1, 4)) = 2014 Then
                edfunGeneral_Part_2014("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            Else
                edfunGeneral_Part_2015("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            End If
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            edfunGeneral_2("<NatOfBus>", "</NatOfBus>", False)
        End If
        edfunGeneral_1("</PartA_GEN2>")
        ' The balance sheet, P&L and other-information blocks all follow one pattern: literal
        ' wrapper lines are written, with F_BSXML called between them using "BAL", "PL" or "OI".
        ' The call must stay between its opening and closing lines.
        edfunGeneral_WL("   <PARTA_BS >")
        edfunGeneral_WL("       <FundSrc>")
        F_BSXML("BAL")
        edfunGeneral_WL("       </NoBooksOfAccBS>")
        edfunGeneral_WL("   </PARTA_BS>")
        edfunGeneral_WL("   <PARTA_PL >")
        ' The CreditsToPL opening line is written only below 2013.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            edfunGeneral_WL("       <CreditsToPL>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' From 2014 the stored tax-audit rows for this client are changed in place before the
            ' PL pass. PL_5 rows with slno 449 or 520 are deleted, and some pslno values are
            ' renumbered: 228 becomes 226.05 for PL_5, and 201 to 204 become 34.1 to 34.4 for
            ' OI_5. These are lasting table changes, so a later run finds no rows with the old
            ' pslno values unless they have been added again. Glcode is trimmed and each quote
            ' doubled, so a code such as AB'C stays inside the SQL literal.
            con.Execute("delete * from ret_taxauditnew where d_type = 'PL_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "' and (slno = 449 or slno=520)")

            con.Execute("update ret_taxauditnew set pslno=226.05 where pslno = 228 and d_type = 'PL_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.1 where pslno = 201 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.2 where pslno = 202 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.3 where pslno = 203 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.4 where pslno = 204 and d_type = 'OI_5' and code = '" & Replace(Trim(Glcode), "'", "''") & "'")
        End If
        F_BSXML("PL")
        edfunGeneral_WL("   </PARTA_PL>")
        edfunGeneral_WL("   <PARTA_OI >")
        F_BSXML("OI")
        edfunGeneral_WL("   </PARTA_OI>")
        ' From 2018, when GLManu is set, the QD span is split so that ADDManu runs between
        ' "<ManfactrConcern>" and "<FinishrByProd>". In every other case the whole PARTA_QD span
        ' is one call. Because the test uses And rather than AndAlso, GLManu is evaluated even
        ' when the year test fails.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu Then
            edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>", False)
            ADDManu()
            edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>", False)
        Else
            edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>", False)
        End If

        ' Total income is passed in separate spans: from the PartB-TI opening through house
        ' property, then business gains, then the capital gain parts, then through other sources.
        edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>", False)
        edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>", False)
        edfunGeneral_1("<CapGain>")
        edfunGeneral_2("<ShortTerm>", "</ShortTerm>", False)
        '----------------------------------------------------------------------------------------
        'CHANGED ON 27/09/2014 MODIFICATION IN XML SCHEMA FOR LTCG
        'Modification in XML Schema for Short Term and Long Term capital gain
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            ' Below 2012 a single span runs from LongTerm to TotalCapGains; from 2012 LongTerm and
            ' TotalCapGains are two separate spans.
            edfunGeneral_2("<LongTerm>", "</TotalCapGains>", False)
        Else
            edfunGeneral_2("<LongTerm>", "</LongTerm>", False)
            edfunGeneral_2("<TotalCapGains>", "</TotalCapGains>", False)
        End If
        '----------------------------------------------------------------------------------------
        edfunGeneral_2("</CapGain>", "</IncFromOS>", False)
        'Applicable fro A.Y. 2014-15 Addittion of Element in XML Schema
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Below 2014 one span reaches LossesOfCurrentYearCarriedFwd. From 2014 it is split at
            ' DeductionsUnder10Aor10AA, so the DeductionsUndSchVIADtl span sits between TotalTI
            ' and TotalIncome.
            edfunGeneral_2("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)
        Else
            edfunGeneral_2("<TotalTI>", "</DeductionsUnder10Aor10AA>", False)
            edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
            edfunGeneral_2("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>", False)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then edfunGeneral_2("<DeemedTotIncSec115JC>", "</DeemedTotIncSec115JC>", False)
        edfunGeneral_1("</PartB-TI>")
        edfunGeneral_1("<PartB_TTI >")
        edfunGeneral_1("<ComputationOfTaxLiability>")
        ' edfunGeneral_New runs only from 2012, between the ComputationOfTaxLiability tag and the
        ' TaxPayableOnTI span.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            edfunGeneral_New()
        End If
        edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        ' The gross-tax span depends on the year: below 2012 it runs from RebateUs88E, for 2012
        ' and 2013 from EducationCess (both ending at GrossTaxLiability), and from 2014 it runs
        ' from GrossTaxPayable to TaxPaidUnderCredit.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            edfunGeneral_2("<RebateUs88E>", "</GrossTaxLiability>", False)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<EducationCess>", "</GrossTaxLiability>", False)
        Else
            edfunGeneral_2("<GrossTaxPayable>", "</TaxPaidUnderCredit>", False)
        End If
        edfunGeneral_2("<TaxRelief>", "</TaxRelief>", False)
        edfunGeneral_1("<NetTaxLiability>")
        edfunGeneral_2("<IntrstPay>", "</IntrstPay>", False)
        edfunGeneral_1("<AggregateTaxInterestLiability>")
        edfunGeneral_1("</ComputationOfTaxLiability>")
        edfunGeneral_1("<TaxPaid>")
        edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>", False)
        ' BalTaxPayable's closing tag goes through edfunGeneral_BAL, between the TaxesPaid span
        ' and the closing TaxPaid tag.
        edfunGeneral_BAL("</BalTaxPayable>")
        edfunGeneral_1("</TaxPaid>")
        ' Only 2015 onward splits the Refund block, with GenBank_2015 running between RefundDue
        ' and the closing Refund tag. The inner and outer else branches make the same single-span
        ' call, so every year below 2015 behaves the same.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            'AY 2015-16
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                edfunGeneral_1("<Refund>")
                edfunGeneral_1("<RefundDue>")
                ' Changed for AY 2015-16
                GenBank_2015()
                edfunGeneral_1("</Refund>")
            Else
                edfunGeneral_2("<Refund>", "</Refund>", False)
            End If
        Else
            edfunGeneral_2("<Refund>", "</Refund>", False)
        End If
        'AY 2014-15
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then edfunGeneral_1("<AssetOutsideIndiaFlg>")
        edfunGeneral_1("</RefundsDue>")
        edfunGeneral_1("</PartB_TTI>")

        ' The fringe benefit part is written only for years up to 2009; the ScheduleFBI/FB and
        ' ScheduleFBT calls below use the same cutoff.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            edfunGeneral_1("<PartCAnd8B >")
            edfunGeneral_2("<ValueOfFBT>", "</ValueOfFBT>", False)
            edfunGeneral_2("<FBTPayable>", "</TotFBTLiability>", False)
            edfunGeneral_2("<FBTInterestPayable>", "</FBTInterestPayable>", False)
            edfunGeneral_1("<AggreFBTLiability>")
            edfunGeneral_2("<FBTTaxesPaid>", "</FBTTaxesPaid>", False)
            edfunGeneral_2("<BalFBTLiability>", "</RefundFBT>", False)
            edfunGeneral_1("</PartCAnd8B>")
        End If
        ' The Verification block is written for every year, with Place through Date as one span.
        edfunGeneral_1("<Verification >")
        edfunGeneral_2("<Declaration>", "</Declaration>", False)
        edfunGeneral_2("<Place>", "</Date>", False)
        edfunGeneral_1("</Verification>")


        ' The trailing underscore continues this If onto the next line, so ScheduleBA is written
        ' only below 2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then _
            edfunGeneral_2("<ScheduleBA >", "</ScheduleBA>", False)


        '-----------------------------------------------------------------------------------
        'CHANGED ON 27/09/2014 MODIFICATION IN XML SCHEMA FOR Schedule-HP
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            ' The four HP ranges (below 2012, 2012 to 2014, 2015 to 2016, and 2017 onward) differ
            ' only in the property-details helper; the opening tag, the rent span and the closing
            ' tag are the same. For example, "2015-16" gives 2015 and uses edfunGeneral_H_2015.
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2015 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 And Val(Mid(GlYear, 1, 4)) < 2017 Then
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")
        Else
            edfunGeneral_1("<ScheduleHP >")
            edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
            edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            edfunGeneral_1("</ScheduleHP>")
        End If
        '-----------------------------------------------------------------------------------
        edfunGeneral_1("<CorpScheduleBP >")
        '-----------------------------------------------------------------------------------
        'CHANGED ON 27/09/2014 MODIFICATION IN XML SCHEMA FOR Schedule-BP
        'Applicable from A.Y. 2014-15 Change of xml schema
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Below 2014 the business-income span ends at PLUs44sChapXIIG. From 2014 it ends at
            ' NetProfLossSpecifiedBus, and the exempt-income detail spans follow, with a further
            ' split at 2018 between closing PLUs44sChapXIIG and the span from
            ' PLUs44sChapXIIGUs115B to PLUs44sChapXIIGOther.
            edfunGeneral_2("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>", False)
            edfunGeneral_2("<IncCredPL>", "</IncCredPL>", False)
        Else
            edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>", False)
            edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                edfunGeneral_1("</PLUs44sChapXIIG>")
            Else
                edfunGeneral_2("<PLUs44sChapXIIGUs115B>", "</PLUs44sChapXIIGOther>", False)
            End If
            edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>", False)
            edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
            edfunGeneral_2("<OthExempInc>", "</TotExempInc>", False)
            edfunGeneral_1("</IncCredPL>")
        End If
        'Applicable from A.Y. 2014-15 Change of xml schema
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' From 2014 BalancePLOthThanSpecBus is opened on its own, so the two expense spans
            ' that follow sit inside it; below 2014 one span covers it through
            ' DepreciationDebPLCosAct.
            edfunGeneral_2("<BalancePLOthThanSpecBus>", "</DepreciationDebPLCosAct>", False)
        Else
            edfunGeneral_1("<BalancePLOthThanSpecBus>")
            edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
            edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        End If
        '----------------------------------------------------------------------------------
        edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        ' These spans follow each other without gaps; each start tag picks up after the previous
        ' end tag in the business-income order.
        edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)
        edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>", False)
        edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)
        edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)

        ' ProfitLossBfrDeductUs10s is closed with a single tag before the DeductionUs10s span.
        edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
        edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>", False)

        edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)

        edfunGeneral_1("</BusinessIncOthThanSpec>")
        edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>", False)

        '-------------------------------------------------------------------------
        'Applicable from A.Y. 2012-13
        'Modification in XML Schema for Define 44AD Block
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then edfunGeneral_New1()
        '-------------------------------------------------------------------------
        edfunGeneral_1("</IncChrgUnHdProftGain>")

        '------------------------------------------------------------------------------------------------------------------------
        ' AY 2014-15 Addition of Business Loss Tag after Speculative Business Tag
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' FillBusLoss_2014 runs between the closing IncChrgUnHdProftGain tag and the closing
            ' CorpScheduleBP tag.
            Call FillBusLoss_2014()
        End If

        edfunGeneral_1("</CorpScheduleBP>")

        edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>", False)
        edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>", False)
        ' ScheduleDEP is made of three summary spans inside SummaryFromDeprSch; the last runs from
        ' FurnitureSummary through TotalDepreciation.
        edfunGeneral_1("<ScheduleDEP >")
        edfunGeneral_1("<SummaryFromDeprSch>")
        edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)
        edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>", False)
        edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>", False)
        edfunGeneral_1("</SummaryFromDeprSch>")
        edfunGeneral_1("</ScheduleDEP>")


        ' ScheduleDCG goes through edfunGeneral_D rather than the span call used for the DPM, DOA
        ' and ESR schedules around it.
        edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")
        edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>", False)

        '----------------Added for realization of cap gain in AY 2013-14---------------------------------------------------
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Capital gains have three paths. Below 2013 the ST and LT helpers are used. 2013 uses
            ' the _2013 helpers plus the IncChargeableHeadCapGain tag. 2014 onward hands the whole
            ' schedule to CapGain_2014.
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                edfunGeneral_1("<ScheduleCG >")
                edfunGeneral_ST("<ShortTermCapGain>", "</ShortTermCapGain>")

                edfunGeneral_LT("<LongTermCapGain>", "</LongTermCapGain>")
                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCG>", False)
            Else
                edfunGeneral_1("<ScheduleCG >")
                edfunGeneral_ST_2013("<ShortTermCapGain>", "</ShortTermCapGain>")
                edfunGeneral_LT_2013("<LongTermCapGain>", "</LongTermCapGain>")
                edfunGeneral_1("<IncChargeableHeadCapGain>")
                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCG>", False)
            End If
        Else
            'Applicable from A.Y. 2014-15 Change of xml schema
            Call CapGain_2014()
        End If
        '-----------------------------------------------------------------------------------------------------------------
        edfunGeneral_1("<ScheduleOS >")

        'Changed on 27/09/2014 MODIFICATION IN XML SCHEMA FOR Schedule-OS
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            ' Before A.Y. 2013-14 Tag 'IncOthThanOwnRaceHorse' & 'TotOthSrcNoRaceHorse' under Node 'PartB-OS' i.e Schedule OS
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</TotalOSGross>", False)
        Else
            ' From 2013 the other-sources span stops at RentFromMachPlantBldgs, so
            ' edfunGeneral_OTNew can handle OthersGrossDtls before the OthersGross span; 2014
            ' onward adds the special-rate span and the normal-rate tag.
            edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            edfunGeneral_2("<OthersGross>", "</TotalOSGross>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                edfunGeneral_2("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
                edfunGeneral_1("<GrossAmtChargblNormalRate>")
            End If
        End If
        edfunGeneral_2("<Deductions>", "</Deductions>", False)
        edfunGeneral_1("<BalanceNoRaceHorse>")

        edfunGeneral_1("</IncOthThanOwnRaceHorse>")

        'Changed on 27/09/2014 MODIFICATION IN XML SCHEMA FOR Schedule-OS
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Below 2014 one span runs from WinLottRacePuzz through TotOthSrcNoRaceHorse; from
            ' 2014 only the TotOthSrcNoRaceHorse tag is passed.
            edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
        Else
            edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        End If
        edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        edfunGeneral_1("<IncChargeableFrmOthSrc>")
        edfunGeneral_1("</ScheduleOS>")
        edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        ' ScheduleBFLA goes through its own helper, between the CYLA and CFL spans.
        edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")


        edfunGeneral_2("<ScheduleCFL >", "</ScheduleCFL>", False)
        ' From 2014 ScheduleUD sits inside ZALVERIXScheduleUD here. For 2012 and 2013 it is handled
        ' later, next to ScheduleTR.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' The first span ends at CurAllowBalCFNY, so the ScheduleUD rows fall before the
            ' TotBFUDepritAmt to TotalBalCFNY span and the closing tag.
            edfunGeneral_2("<ZALVERIXScheduleUD >", "</CurAllowBalCFNY>", False)
            edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
            edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
            edfunGeneral_1("</ZALVERIXScheduleUD>")
        End If
        ' Added new block for AY 2016-17
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            ' ICDS runs only from 2016, after the unabsorbed depreciation block.
            Call ICDS()
        End If
        ' Schedule10A is written only when this client's 10A rows add up to a nonzero amount. The
        ' static cursor makes RecordCount exact, so an empty result skips the loop. Each fig_1 is
        ' joined with "" before Val, so a Null field counts as 0: values 1500, Null and 2500 give
        ' a sum of 4000. Rows that cancel out, such as 700 and -700, also give 0 and leave the
        ' block out.
        Dim rs1 As New Recordset
        Dim sum As Double = 0
        rs1.Open("select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' order by grp", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs1.RecordCount > 0 Then
            rs1.MoveFirst()
            Do Until rs1.EOF
                sum = sum + Val(rs1("fig_1") & "")
                rs1.MoveNext()
            Loop
        End If
        rs1.Close()
        If Not Val(sum) = 0 Then
            edfunGeneral_WL("    <Schedule10A >")
            ' Each of the five queries matches grp exactly as written, so a stored group whose
            ' text differs in any character is picked up by none of them. The calls run in the
            ' order STP, EHTP, FTZ, EPZ, SEZ.
            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", sSql, "<DeductSTP>", "</DeductSTP>")
            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", sSql, "<DeductEHTP>", "</DeductEHTP>")
            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", sSql, "<DeductFTZ>", "</DeductFTZ>")
            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", sSql, "<DeductEPZ>", "</DeductEPZ>")
            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", sSql, "<DeductSEZ>", "</DeductSEZ>")
            ' The total is the sum over all 10A rows, including any whose grp matches none of the
            ' five queries. The number is joined unformatted, so a sum of 4000 is written as
            ' "4000".
            edfunGeneral_WL("          <TotalDedUs10A>" & Val(sum) & "</TotalDedUs10A>")
            edfunGeneral_WL("    </Schedule10A>")
        End If

        sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp"
        ' Schedule10AA is passed to edfunGeneral_10GEN for every year, in one call with the type,
        ' query, outer tags and inner tags, unlike the 10A block, which writes its own wrapper
        ' lines.
        edfunGeneral_10GEN("10AA", sSql, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")

        'Applicable from A.Y. 2014-15 Modification in XML Schema (REMOVE FROM 2014-15)
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' The 10B and 10BA schedules are passed only below 2014, each with its own grp filter
            ' that must match the stored text exactly.
            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"
            edfunGeneral_10GEN("10B", sSql, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")

            sSql = "select * from ret_dep1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            edfunGeneral_10GEN("10AB", sSql, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")
        End If

        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            ' Below 2012 the two 50-percent categories pick a helper by flag: FLG_NO_50 selects
            ' edfunGeneral_80 and FLG_50 selects edfunGeneral_80_2, and otherwise the plain span
            ' call is used.
            edfunGeneral_1("<Schedule80G >")
            edfunGeneral_80("<Don100Percent>", "</Don100Percent>")
            If FLG_NO_50 = True Then
                edfunGeneral_80("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            Else
                edfunGeneral_2("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>", False)
            End If
            If FLG_50 = True Then
                edfunGeneral_80_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            Else
                edfunGeneral_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>", False)
            End If
            edfunGeneral_1("</TotalDonationsUs80G>")
            edfunGeneral_1("</Schedule80G>")
        Else
            ' From 2012 each of the four donation categories goes through edfunGeneral_80_2012,
            ' followed by the two total tags and the closing tag.
            edfunGeneral_1("<Schedule80G")
            edfunGeneral_80_2012("<Don100Percent>", "</Don100Percent>")
            edfunGeneral_80_2012("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            edfunGeneral_80_2012("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            edfunGeneral_80_2012("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            edfunGeneral_1("<TotalDonationsUs80G>")
            edfunGeneral_1("<TotalEligibleDonationsUs80G>")
            edfunGeneral_1("</Schedule80G>")
        End If

        'Applicable from A.Y. 2014-15 New XML Schema modification
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Below 2014 the 80-IA, IB and IC parts are spans; from 2014 the three *_2014 routines
            ' are used. Both paths then go on to the DeductInNorthEast span and the two closing
            ' tags, which must follow whichever branch ran.
            edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>", False)
            edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>", False)
            edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>", False)
        Else
            'Edits for AY 2014-15
            Call Schedule80IA_2014()
            Call Schedule80IB_2014()
            Call Schedule80IC_2014()
        End If
        edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>", False)
        edfunGeneral_1("</TotSchedule80_IC>")
        edfunGeneral_1("</Schedule80_IC>")
        'Added in AY 2018-19
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then Fill_SCH("SCH_80P")
        ' The SCH_80P fill from 2018 comes right before the ScheduleVIA span.
        edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>", False)
        ' From 2014, AMT and AMTC come right after ScheduleVIA, only for GLSTATUS 1 or 5. For 2012
        ' and 2013 they appear later, after ScheduleFSI, only for GLSTATUS 1 and in the opposite
        ' order.
        If Val(Mid(GlYear, 1, 4)) >= 2014 And (GLSTATUS = 1 Or GLSTATUS = 5) Then
            edfunGeneral_AMT()
            edfunGeneral_AMTC()
        End If

        If Val(Mid(GlYear, 1, 4)) < 2014 Then

            ' The STTC schedule is written only below 2014.
            edfunGeneral_1("<ScheduleSTTC >")
            edfunGeneral_2("<IncChrgSTT>", "</IncChrgSTT>", False)
            edfunGeneral_2("<TaxPaySTTAvgRate>", "</RebateUs88E>", False)
            edfunGeneral_1("</ScheduleSTTC>")
        End If

        ' ScheduleSI uses the same three calls for every year.
        edfunGeneral_1("<ScheduleSI >")
        'Applicable from the A.Y. 2014-15 Changes in XML Schema
        edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        edfunGeneral_1("</TotSplRateIncTax>")
        edfunGeneral_1("</ScheduleSI>")

        edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>", False)

        'Changed on 27/09/2014 MODIFICATION IN XML SCHEMA FOR Schedule-FBT
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            ' FBI and the FB block appear only for years up to 2009.
            edfunGeneral_2("<ScheduleFBI >", "</ScheduleFBI>", False)
            edfunGeneral_1("<ScheduleFB >")
            edfunGeneral_2("<FreeOrConcTktForEmpl>", "</TourTravelIncludForeign>", False)
            edfunGeneral_2("<ValueOfFringeBenefit>", "</TotValueOfFB>", False)
            edfunGeneral_1("</ScheduleFB>")
        End If
        ' ScheduleIT goes through edfunGeneral_IT for every year.
        edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")

        edfunGeneral_1("<ScheduleTDS2 >")

        ' Below 2014 edfunGeneral_TDS2 is used. From 2014 edfunGeneral_TDS2_2014 gets 1 as its
        ' last argument here, and the same helper gets 2 for ScheduleTDS3 below.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>")
        Else
            'Applicable from A.Y. 2014-15 Changes in xml schema i.e. deduct name from 25 to 21 characters
            edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If
        ' From 2015 the TDS2 total line is added when TDSOTHSAL_2015 is positive or
        ' FlgTDS2OTHSAL_2016 is set, so a zero total still appears when the flag is on. The value
        ' is joined unformatted.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSOTHSAL_2015 > 0 Or FlgTDS2OTHSAL_2016) Then _
            Call ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        edfunGeneral_1("</ScheduleTDS2>")
        ''|-----------added on 27/09/2015 from A.Y. 2014-15---------
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' ScheduleTDS3 is written only from 2014. Its total follows the same rule as TDS2,
            ' using TDS3OTHSAL_2015 and FlgTDS3OTHSAL_2015.
            edfunGeneral_1("<ScheduleTDS3 >")
            'Applicable from A.Y. 2014-15 Changes in xml schema i.e. deduct name from 25 to 21 characters
            edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            'Added for the A.Y. 2015-16
            If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDS3OTHSAL_2015 > 0 Or FlgTDS3OTHSAL_2015) Then _
                Call ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            edfunGeneral_1("</ScheduleTDS3>")
        End If
        ' ScheduleTCS has no flag: the total line is added only when TCS_2015 is above zero, so a
        ' zero TCS total is never written.
        edfunGeneral_1("<ScheduleTCS >")
        edfunGeneral_TCS("<TCSDetails>", "</TCSDetails>")
        ' Added for the A.Y. 2015-16
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then _
            Call ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        edfunGeneral_1("</ScheduleTCS>")

        If Val(Mid(GlYear, 1, 4)) <= 2009 Then edfunGeneral_FBT("<ScheduleFBT >", "</ScheduleFBT>")

        ' For 2012 and 2013 the order is UD, TR, FA, FSI, then AMT. From 2014, years up to 2016
        ' call ScheduleFSI and then ScheduleTR, and 2017 onward use ScheduleFSI_2014_Details with
        ' ds and then the ScheduleTR1 block. ScheduleUD for 2014 onward was handled above.
        If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 Then
            edfunGeneral_2("<ZALVERIXScheduleUD >", "</ZALVERIXScheduleUD>", False)
            Call ScheduleTR()
            'Changed on 27/09/2014 MODIFICATION IN XML SCHEMA FOR Schedule-FA
            edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>", False)
            Call ScheduleFSI()
            If GLSTATUS = 1 Then
                edfunGeneral_AMTC()
                edfunGeneral_AMT()
            End If
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                Call ScheduleFSI()
                Call ScheduleTR()
            Else
                ' New Schedule-FSI from A.Y. 2016-17
                Call ScheduleFSI_2014_Details(ds)
                '-----------------------
                ' New Schedule-TR A.Y. 2016-17
                edfunGeneral_1("<ScheduleTR1 >")
                ' Inside ScheduleTR1 the ScheduleTR rows go through the _SI variant, followed by
                ' the seven summary tags in this order.
                edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
                edfunGeneral_1("<TotalIncomeOutIndia>")
                edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
                edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
                edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>")
                edfunGeneral_1("<TaxPaidOutsideIndFlg>")
                edfunGeneral_1("</ScheduleTR1>")
            End If

        End If


        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            ' Below 2014 a single call covers both closing tags. From 2014 they are passed
            ' separately. These two closing calls are the only edfunGeneral_2 calls in the method
            ' that pass True.
            edfunGeneral_2("</ZALVERIX5>", "</ZALVERIX>", True)
        Else
            edfunGeneral_1("</ZALVERIX5>")
            edfunGeneral_2("</ZALVERIX>", "</ZALVERIX>", True)
        End If

        ' CorrTrading runs for every year after the closing tags; NoBooks_2018 is added from 2018.
        Call CorrTrading()
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            NoBooks_2018()
        End If

        ' Exact GlYear matches choose the finishing routine. Any value not listed, meaning
        ' "2014-15", every later year and any malformed value, falls to
        ' edfunGeneral_ZALVERIX_2014. The three calls after this block run for all years.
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
        edfunGeneral_PIN()

        Call Remarks()
        ' For AY 2015-16 the download XML will have unique structure
        digest = "-"
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            ' iTAX_ZALVERIX.exe must sit in the application's startup folder. Without it no digest is
            ' added and the user is told to update.
            FI1 = New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")
            If FI1.Exists Then
                Dim itrproc As Process
                ' The argument is three caret-separated parts: a numeric prefix, ClientPath and a
                ' key, with the prefix and key chosen by year. Every year from 2015 matches
                ' exactly one branch (2019 onward share the last one), so itrproc is always set
                ' before the wait.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    itrproc = Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1526^" & ClientPath & "^<DIGEST_KEY_2015>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    itrproc = Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1961^" & ClientPath & "^<DIGEST_KEY_2016>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    itrproc = Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1624^" & ClientPath & "^<DIGEST_KEY_2017>")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    itrproc = Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1405^" & ClientPath & "^<DIGEST_KEY_2018>")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    itrproc = Process.Start(Application.StartupPath & "\" & "iTAX_ZALVERIX.exe", "1248^" & ClientPath & "^<DIGEST_KEY_2019>")
                End If

                ' The empty loop checks HasExited until the tool exits, so TempZALVERIX.ini is
                ' read only after the tool has finished; the form's thread is busy in this loop
                ' until then.
                Do While (itrproc.HasExited = False)
                Loop
                ' *********************  Reading File for Digest ***************************
                Dim initfileobj As New clsIniFile
                ' The INI file is read from the startup folder, the same folder the tool runs
                ' from.
                initfileobj.INIFileName = Application.StartupPath & "\" & "TempZALVERIX.ini"
                ' The INI key is ClientPath with all spaces removed, under section ZALVERIX. Each
                ' "###1234###" in the value becomes "=", so "ab###1234###" gives "ab=".
                digest = Replace(initfileobj.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                initfileobj = Nothing
                ' ************************************************************************

                ' Read File Write File
                fs = New FileStream(ClientPath, IO.FileMode.Open)
                ' FileMode.Create starts a new file, so a copy left over from an earlier run does
                ' not end up in the return.
                Dim fsn As New FileStream(ClientPath & "_Dup", IO.FileMode.Create)
                ' The StreamReader wraps fs, a form-level stream, so closing sr below also closes
                ' fs and releases ClientPath, which must happen before CopyTo overwrites that
                ' file.
                Dim sw As New StreamWriter(fsn)
                Dim sr As New StreamReader(fs)
                Dim s As String
                ' Peek returns -1 at the end of the stream. A line is changed only when it
                ' contains the Digest element with "-" as its whole value on one line; every other
                ' line is copied as is. With digest "ab=", the element becomes
                ' "<ZALVERIXForm:Digest>ab=</ZALVERIXForm:Digest>". WriteLine ends each line with
                ' Environment.NewLine.
                Do While sr.Peek() > -1
                    s = sr.ReadLine()
                    s = Replace(s, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & digest & "</ZALVERIXForm:Digest>")
                    sw.WriteLine(s)
                Loop
                sr.Close()
                ' Closing sw flushes its buffer and closes fsn; without it the _Dup file could be
                ' incomplete or still locked when it is copied.
                sw.Close()

                ' For File Copy after writing File
                FI2 = New FileInfo(ClientPath & "_Dup")
                ' CopyTo with overwrite set to True replaces ClientPath with the rewritten copy,
                ' and the _Dup file is then deleted, leaving only the final return.
                FI3 = FI2.CopyTo(ClientPath, True)
                FI2.Delete()
            Else
                ' When the tool is absent, ClientPath keeps the contents written above with no
                ' digest substitution, and this message is the only result.
                MsgBox("Please update the software to generate the return", MsgBoxStyle.OkOnly)
            End If
        End If

    End Sub
#End Region

End Class

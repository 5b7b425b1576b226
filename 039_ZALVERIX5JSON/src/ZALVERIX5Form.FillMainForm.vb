' Builds an income-tax return file for the year in GlYear and the client in Glcode. clsMain first
' loads the schedules into the shared DataSet DS, and DS is written to ClientPath. A long fixed
' sequence of section steps then reworks that file in the order the return's elements appear, so
' the position of each call decides where its section lands. The year taken from the first four
' characters of GlYear picks between versioned steps and decides which sections exist at all. From
' 2015 on, an external signing tool is run, and its digest is copied into the file through a
' temporary "_Dup" copy.
Imports System.IO

Partial Public Class ZALVERIX5Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the return file for GlYear. It fills DS through clsMain, writes it to ClientPath, and
    ''' rewrites the file section by section in form order. From 2015 on it runs iTAX_ZALVERIX.exe and
    ''' puts the digest it reports into the file. For 2014 and later it also changes stored
    ''' ret_taxauditnew rows.
    ''' </summary>
    Private Sub FillMainForm()

        ' Each Details call receives DS and fills its part of it. None of them writes to disk;
        ' everything the file holds at DS.WriteXml comes from these calls plus whatever DS held
        ' before.
        Dim clsMain1 As New clsMain
        Call clsMain1.CreationInfo_Details(DS)
        Call clsMain1.Form_ZALVERIX5_Details(DS)
        Call clsMain1.PartA_GEN1_Details(DS)
        Call clsMain1.PartA_GEN2_Details(DS)
        Call clsMain1.PartB_QD_Details(DS)
        Call clsMain1.ScheduleVIA_Details(DS)
        Call clsMain1.PartB_TI_Details(DS)

        Call clsMain1.PartB_TTI_Details(DS)
        Call clsMain1.Verification_Details(DS)

        Call clsMain1.ScheduleBA_Details(DS)

        ' The year is taken as Val of the first four characters, so "2016-17" gives 2016 and keeps
        ' ScheduleHP_Details, while "2017-18" gives 2017 and switches to ScheduleHP_Details_2017.
        ' Every later year check uses the same conversion.
        If Val(Mid(GlYear, 1, 4)) < 2017 Then
            Call clsMain1.ScheduleHP_Details(DS)
        Else
            Call clsMain1.ScheduleHP_Details_2017(DS)
        End If

        Call clsMain1.CorpScheduleBP_Details(DS)
        Call clsMain1.ScheduleDPM_Details(DS)
        Call clsMain1.ScheduleDOA_Details(DS)
        Call clsMain1.ScheduleDEP_Details(DS)
        Call clsMain1.ScheduleDCG_Details(DS)
        Call clsMain1.ScheduleESR_Details(DS)
        ' Exactly 2013 gets the 2013 filler and earlier years get the older one. From 2014 on, no
        ' capital-gains filler runs here, and that schedule is written later by CapGain_2014.
        If Val(Mid(GlYear, 1, 4)) = 2013 Then
            Call clsMain1.ScheduleCGDetails_2013(DS)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2013 Then
            Call clsMain1.ScheduleCG_Details(DS)
        End If
        Call clsMain1.ScheduleOS_Details(DS)
        Call clsMain1.ScheduleCYLA_Details(DS)
        Call clsMain1.ScheduleBFLA_Details(DS)
        ' This is an exact string comparison, so only the text "2007-08" takes the older filler.
        ' Every other value of GlYear, whatever its format, uses ScheduleCFL_Details_2008.
        If GlYear = "2007-08" Then
            Call clsMain1.ScheduleCFL_Details(DS)
        Else
            Call clsMain1.ScheduleCFL_Details_2008(DS)
        End If
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call clsMain1.Schedule80G_Details(DS)
        Else
            Call clsMain1.Schedule80G_Details_2012(DS)
        End If

        Call clsMain1.Schedule80_IA_Details(DS)
        ' Schedule 80-IB data is filled only before 2014. From 2014 the file's 80-IB part comes
        ' from Schedule80IB_2014 further down.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call clsMain1.Schedule80_IB_Details(DS)
        End If
        Call clsMain1.Schedule80_IC_Details(DS)
        Call clsMain1.ScheduleSTTC_Details(DS)
        If Val(Mid(GlYear, 1, 4)) < 2018 Then
            Call clsMain1.ScheduleSI_Details(DS)
        Else
            Call clsMain1.ScheduleSI_Details_2018(DS)
        End If


        Call clsMain1.ScheduleEI_Details(DS)
        Call clsMain1.ScheduleFBI_Details(DS)
        Call clsMain1.ScheduleFB_Details(DS)
        Call clsMain1.ScheduleIT_Details(DS)
        Call clsMain1.ScheduleTDS2_Details(DS)
        ' TDS3 data is filled only from 2014, the same years in which the ScheduleTDS3 block is
        ' written below.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call clsMain1.ScheduleTDS3_Details(DS)
        End If
        Call clsMain1.ScheduleTCS_Details(DS)
        Call clsMain1.ScheduleFBT_Details(DS)
        ''From 2012-13 ZALVERIX-5
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            ' Within the 2012-and-later block, TR1 data is added only from 2017. UD and FA data
            ' are added for every year from 2012.
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                Call clsMain1.ScheduleTR1_Details(DS)
            End If
            Call clsMain1.ScheduleUD(DS)
            Call clsMain1.ScheduleFA_Details(DS)
        End If
        ' From here on, every step works on the file at ClientPath rather than on DS.
        ' RemoveRows_Xml and EditXmlFile run before any section is rewritten, so later steps see
        ' the file as those two leave it.
        DS.WriteXml(ClientPath)
        Call RemoveRows_Xml()
        Call EditXmlFile()
        Call RewriteScheduleSection("<AssesseeName>", "</AssesseeName>", False)
        ' Single-marker steps go through edfunGeneral_1 with one marker. That marker may be an
        ' opening fragment without its closing bracket, such as "<PAN", or a closing tag. Spans go
        ' through RewriteScheduleSection with a start and an end marker.
        Call edfunGeneral_1("<PAN")
        Call edfunGeneral_1("<LLPINissuedByMCA")
        Call RewriteScheduleSection("<Address>", "</PinCode>", False)
        Call RewriteScheduleSection("<Phone>", "</Phone>", False)
        ' CountryCodeMobile is handled from 2018 and MobileNo from 2011. For a 2018 file the
        ' country code is therefore placed before the mobile number.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Call edfunGeneral_1("<CountryCodeMobile>")
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2011 Then
            Call edfunGeneral_1("<MobileNo>")
        End If

        Call edfunGeneral_1("<EmailAddress>")
        Call edfunGeneral_1("</Address>")
        Call RewriteScheduleSection("<DateOFFormOrIncorp>", "</StatusOrCompanyType>", False)
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Call edfunGeneral_1("<SubStatus>")
        End If
        Call edfunGeneral_1("</OrgFirmInfo>")
        Call edfunGeneral_1("<FilingStatus>")
        Call RewriteScheduleSection("<ReturnFileSec>", "</ReturnFileSec>", False)
        Call RewriteScheduleSection("<DesigTaxOfficeInfo>", "</DesigTaxOfficeInfo>", False)
        Call RewriteScheduleSection("<ReturnType>", "</AsseseeRepFlg>", False)
        Call RewriteScheduleSection("<AssesseeRep>", "</AssesseeRep>", False)
        Call edfunGeneral_1("</FilingStatus>")
        Call edfunGeneral_1("</PartA_GEN1>")
        Call RewriteScheduleSection("<PartA_GEN2 >", "</LiableSec44ABflg>", False)
        Call edfunGeneral_1("<AuditedByAccountantFlg>")
        Call RewriteScheduleSection("<AuditInfo>", "</AuditInfo>", False)

        ' The two 92E flag spans are added from 2013. From 2017, Fill92E runs between those flags
        ' and the AuditDetails step, so its output falls in that position.
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            Call RewriteScheduleSection("<RepSec92EFlag>", "</RepSec92EFlag>", False)
            Call RewriteScheduleSection("<LiableSec92Eflg>", "</LiableSec92Eflg>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2017 Then
                Call Fill92E()
            End If

            Call edfunGeneral_2_SI("<AuditDetails>", "</AuditDetails>", False)
        End If

        ' Both branches handle the same items and differ only in order. Before 2014, NatOfBus
        ' comes before the partner details; from 2014 it comes after them. For "2013-14", the year
        ' 2013 selects edfunGeneral_Part.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<NatOfBus>", "</NatOfBus>", False)
            Call edfunGeneral_1("</PrevYrMemPartChange>")
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                Call edfunGeneral_Part("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            ElseIf Val(Mid(GlYear, 1, 4)) = 2014 Then
                Call edfunGeneral_Part_2014("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            Else
                Call edfunGeneral_Part_2015("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            End If
        Else
            Call edfunGeneral_1("</PrevYrMemPartChange>")
            If Val(Mid(GlYear, 1, 4)) < 2014 Then
                Call edfunGeneral_Part("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            ElseIf Val(Mid(GlYear, 1, 4)) = 2014 Then
                Call edfunGeneral_Part_2014("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            Else
                Call edfunGeneral_Part_2015("<PartnerOrMemberInfo>", "</PartnerOrMemberInfo>")
            End If
            Call RewriteScheduleSection("<NatOfBus>", "</NatOfBus>", False)
        End If

        Call edfunGeneral_1("</PartA_GEN2>")
        ' The balance-sheet wrapper lines are written here as literal text, including their
        ' indentation. F_BSXML("BAL") runs between the FundSrc opening and the NoBooksOfAccBS
        ' closing, so its output sits inside them.
        Call edfunGeneral_WL("   <PARTA_BS >")
        Call edfunGeneral_WL("       <FundSrc>")
        Call F_BSXML("BAL")
        Call edfunGeneral_WL("       </NoBooksOfAccBS>")
        Call edfunGeneral_WL("   </PARTA_BS>")
        Call edfunGeneral_WL("   <PARTA_PL >")
        ' The CreditsToPL opening line is written only before 2013. From 2013 the profit-and-loss
        ' block starts directly with F_BSXML("PL").
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            Call edfunGeneral_WL("       <CreditsToPL>")
        End If
        ' sql, rs and k are used only for the Schedule 10A check further down. L holds each query
        ' string passed to the 10A, 10AA, 10B and 10BA steps.
        Dim sql As String, rs As ADODB.Recordset, k As Double, L As String
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            ' The rows deleted and renumbered here belong to the current Glcode only, because
            ' single quotes in the code are doubled to keep the value inside the SQL literal.
            ' These changes run before F_BSXML("PL") and F_BSXML("OI"), so they are already in
            ' place when those steps run. A repeat run finds no rows with the old pslno values, so
            ' it changes nothing further.
            con.Execute("delete * from ret_taxauditnew where d_type = 'PL_5'" & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "' and (slno = 449 or slno=520)")
            con.Execute("update ret_taxauditnew set pslno=226.05 where pslno = 228" & " and d_type = 'PL_5'" & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.1 where pslno = 201" & " and d_type = 'OI_5'" & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.2 where pslno = 202" & " and d_type = 'OI_5'" & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.3 where pslno = 203" & " and d_type = 'OI_5'" & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "'")
            con.Execute("update ret_taxauditnew set pslno=34.4 where pslno = 204" & " and d_type = 'OI_5'" & " and code = '" & Replace(Trim$(Glcode), "'", "''") & "'")
        End If
        Call F_BSXML("PL")
        Call edfunGeneral_WL("   </PARTA_PL>")
        Call edfunGeneral_WL("   <PARTA_OI >")
        Call F_BSXML("OI")
        Call edfunGeneral_WL("   </PARTA_OI>")
        ' Only from 2018, and only when GLManu is True, is the PARTA_QD span split at
        ' ManfactrConcern. ADDManu then writes between the two halves. In every other case
        ' PARTA_QD is copied as one span.
        If Val(Mid(GlYear, 1, 4)) >= 2018 And GLManu = True Then
            Call RewriteScheduleSection("<PARTA_QD >", "<ManfactrConcern>", False)
            Call ADDManu()
            Call RewriteScheduleSection("<FinishrByProd>", "</PARTA_QD>", False)
        Else
            Call RewriteScheduleSection("<PARTA_QD >", "</PARTA_QD>", False)
        End If

        Call RewriteScheduleSection("<PartB-TI >", "</IncomeFromHP>", False)
        Call RewriteScheduleSection("<ProfBusGain>", "</ProfBusGain>", False)
        Call edfunGeneral_1("<CapGain>")
        Call RewriteScheduleSection("<ShortTerm>", "</ShortTerm>", False)
        ' Before 2012, LongTerm through TotalCapGains is copied in one span. From 2012 the two are
        ' copied as separate spans.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call RewriteScheduleSection("<LongTerm>", "</TotalCapGains>", False)
        Else
            Call RewriteScheduleSection("<LongTerm>", "</LongTerm>", False)
            Call RewriteScheduleSection("<TotalCapGains>", "</TotalCapGains>", False)
        End If
        Call RewriteScheduleSection("</CapGain>", "</IncFromOS>", False)
        ' From 2014 the single TotalTI span is split into three. This lets the
        ' DeductionsUndSchVIADtl span sit between DeductionsUnder10Aor10AA and TotalIncome.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>", False)
        Else
            Call RewriteScheduleSection("<TotalTI>", "</DeductionsUnder10Aor10AA>", False)
            Call RewriteScheduleSection("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>", False)
            Call RewriteScheduleSection("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>", False)
        End If
        If Val(Mid(GlYear, 1, 4)) >= 2013 Then
            Call RewriteScheduleSection("<DeemedTotIncSec115JC>", "</DeemedTotIncSec115JC>", False)
        End If
        Call edfunGeneral_1("</PartB-TI>")
        Call edfunGeneral_1("<PartB_TTI >")
        Call edfunGeneral_1("<ComputationOfTaxLiability>")
        ' From 2012, edfunGeneral_New runs right after ComputationOfTaxLiability and before
        ' TaxPayableOnTI, so its output lands at the start of that computation.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            Call edfunGeneral_New()
        End If
        Call RewriteScheduleSection("<TaxPayableOnTI>", "</TaxPayableOnTI>", False)
        ' There are three year ranges. Before 2012 the span runs from RebateUs88E; 2012 and 2013
        ' use EducationCess to GrossTaxLiability; from 2014 it is GrossTaxPayable to
        ' TaxPaidUnderCredit. For example, "2013-14" takes the middle range.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call RewriteScheduleSection("<RebateUs88E>", "</GrossTaxLiability>", False)
        ElseIf Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<EducationCess>", "</GrossTaxLiability>", False)
        Else
            Call RewriteScheduleSection("<GrossTaxPayable>", "</TaxPaidUnderCredit>", False)
        End If

        Call RewriteScheduleSection("<TaxRelief>", "</TaxRelief>", False)
        Call edfunGeneral_1("<NetTaxLiability>")
        Call RewriteScheduleSection("<IntrstPay>", "</IntrstPay>", False)

        Call edfunGeneral_1("<AggregateTaxInterestLiability>")

        Call edfunGeneral_1("</ComputationOfTaxLiability>")
        Call edfunGeneral_1("<TaxPaid>")
        Call RewriteScheduleSection("<TaxesPaid>", "</TaxesPaid>", False)
        Call edfunGeneral_BAL("</BalTaxPayable>")
        Call edfunGeneral_1("</TaxPaid>")
        ' From 2015 the refund block is built in pieces, with GenBank_2015 running between
        ' RefundDue and the closing Refund. Every earlier year copies the Refund span whole. That
        ' is why both inner branches before 2015 are the same.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            If Val(Mid(GlYear, 1, 4)) >= 2015 Then
                Call edfunGeneral_1("<Refund>")
                Call edfunGeneral_1("<RefundDue>")
                Call GenBank_2015()
                Call edfunGeneral_1("</Refund>")
            Else
                Call RewriteScheduleSection("<Refund>", "</Refund>", False)
            End If
        Else
            Call RewriteScheduleSection("<Refund>", "</Refund>", False)
        End If
        ' AssetOutsideIndiaFlg is placed after the refund block and before the RefundsDue closing,
        ' from 2014 only.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call edfunGeneral_1("<AssetOutsideIndiaFlg>")
        End If
        Call edfunGeneral_1("</RefundsDue>")
        Call edfunGeneral_1("</PartB_TTI>")
        ' The fringe-benefit-tax part is written only up to 2009; a year of 2010 or later skips
        ' this block entirely.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            Call edfunGeneral_1("<PartCAnd8B >")
            Call RewriteScheduleSection("<ValueOfFBT>", "</ValueOfFBT>", False)
            Call RewriteScheduleSection("<FBTPayable>", "</TotFBTLiability>", False)
            Call RewriteScheduleSection("<FBTInterestPayable>", "</FBTInterestPayable>", False)
            Call edfunGeneral_1("<AggreFBTLiability>")
            Call RewriteScheduleSection("<FBTTaxesPaid>", "</FBTTaxesPaid>", False)
            Call RewriteScheduleSection("<BalFBTLiability>", "</RefundFBT>", False)
            Call edfunGeneral_1("</PartCAnd8B>")
        End If
        Call edfunGeneral_1("<Verification >")
        Call RewriteScheduleSection("<Declaration>", "</Declaration>", False)
        Call RewriteScheduleSection("<Place>", "</Date>", False)
        Call edfunGeneral_1("</Verification>")
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<ScheduleBA >", "</ScheduleBA>", False)
        End If
        ' Property details have four versions. Before 2012 the base writer is used; 2012 to 2014
        ' use _2012; 2015 and 2016 use _2015; 2017 on use _2017. For example, "2015-16" gives 2015
        ' and selects edfunGeneral_H_2015. The surrounding ScheduleHP lines are the same in every
        ' case.
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call edfunGeneral_1("<ScheduleHP >")
            Call edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>")
            Call RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
            Call edfunGeneral_1("</ScheduleHP>")
        Else
            If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2015 Then
                Call edfunGeneral_1("<ScheduleHP >")
                Call edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>")
                Call RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
                Call edfunGeneral_1("</ScheduleHP>")
            ElseIf Val(Mid(GlYear, 1, 4)) >= 2015 And Val(Mid(GlYear, 1, 4)) < 2017 Then
                Call edfunGeneral_1("<ScheduleHP >")
                Call edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>")
                Call RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
                Call edfunGeneral_1("</ScheduleHP>")
                'from 2017-18
            Else
                Call edfunGeneral_1("<ScheduleHP >")
                Call edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>")
                Call RewriteScheduleSection("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>", False)
                Call edfunGeneral_1("</ScheduleHP>")
            End If
        End If
        Call edfunGeneral_1("<CorpScheduleBP >")
        ' Before 2014 the business-income opening ends at PLUs44sChapXIIG. From 2014 it ends at
        ' NetProfLossSpecifiedBus, and the other-heads details and exempt-income details are
        ' written inside IncCredPL.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>", False)
            Call RewriteScheduleSection("<IncCredPL>", "</IncCredPL>", False)
        Else
            Call RewriteScheduleSection("<BusinessIncOthThanSpec>", "</NetProfLossSpecifiedBus>", False)
            Call RewriteScheduleSection("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>", False)
            ' In the years from 2014, a year before 2018 closes PLUs44sChapXIIG with a single tag.
            ' From 2018 the span runs from PLUs44sChapXIIGUs115B to PLUs44sChapXIIGOther.
            If Val(Mid(GlYear, 1, 4)) < 2018 Then
                Call edfunGeneral_1("</PLUs44sChapXIIG>")
            Else
                Call RewriteScheduleSection("<PLUs44sChapXIIGUs115B>", "</PLUs44sChapXIIGOther>", False)
            End If
            Call RewriteScheduleSection("<IncCredPL>", "</AOPBOISharInc>", False)
            Call edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>", False)
            Call RewriteScheduleSection("<OthExempInc>", "</TotExempInc>", False)
            Call edfunGeneral_1("</IncCredPL>")
        End If

        ' From 2014, the BalancePLOthThanSpecBus opening is handled on its own. This lets the
        ' expense-debited details be placed before the span that ends at DepreciationDebPLCosAct.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<BalancePLOthThanSpecBus>", "</DepreciationDebPLCosAct>", False)
        Else
            Call edfunGeneral_1("<BalancePLOthThanSpecBus>")
            Call RewriteScheduleSection("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>", False)
            Call RewriteScheduleSection("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>", False)
        End If
        Call RewriteScheduleSection("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>", False)
        Call RewriteScheduleSection("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>", False)
        Call RewriteScheduleSection("<DeductUs35AC>", "</DeductUs35AC>", False)
        Call RewriteScheduleSection("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>", False)
        Call RewriteScheduleSection("<DeemedProfitBusUs>", "</DeemedProfitBusUs>", False)
        Call edfunGeneral_1("</ProfitLossBfrDeductUs10s>")
        Call RewriteScheduleSection("<DeductionUs10s>", "</DeductionUs10s>", False)
        Call RewriteScheduleSection("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>", False)
        Call edfunGeneral_1("</BusinessIncOthThanSpec>")
        Call RewriteScheduleSection("<SpecBusinessInc>", "</SpecBusinessInc>", False)
        ' edfunGeneral_New1 runs from 2012, after SpecBusinessInc and before the
        ' IncChrgUnHdProftGain closing.
        If Val(Mid(GlYear, 1, 4)) >= 2012 Then
            Call edfunGeneral_New1()
        End If
        Call edfunGeneral_1("</IncChrgUnHdProftGain>")
        ' From 2014, FillBusLoss_2014 writes just before the CorpScheduleBP closing, so its output
        ' is the last part of that schedule.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call FillBusLoss_2014()
        End If
        Call edfunGeneral_1("</CorpScheduleBP>")
        Call RewriteScheduleSection("<ScheduleDPM >", "</ScheduleDPM>", False)
        Call RewriteScheduleSection("<ScheduleDOA >", "</ScheduleDOA>", False)
        Call edfunGeneral_1("<ScheduleDEP >")
        Call edfunGeneral_1("<SummaryFromDeprSch>")
        Call RewriteScheduleSection("<PlantMachinerySummary>", "</PlantMachinerySummary>", False)
        Call RewriteScheduleSection("<BuildingSummary>", "</BuildingSummary>", False)
        Call RewriteScheduleSection("<FurnitureSummary>", "</TotalDepreciation>", False)

        Call edfunGeneral_1("</SummaryFromDeprSch>")
        Call edfunGeneral_1("</ScheduleDEP>")
        ' Schedule DCG goes through edfunGeneral_D with its own start and end tags, rather than
        ' through a plain span copy.
        Call edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>")
        Call RewriteScheduleSection("<ScheduleESR >", "</ScheduleESR>", False)
        ' Capital gains have three paths. Before 2013 the base short- and long-term writers are
        ' used; exactly 2013 uses the _2013 writers plus IncChargeableHeadCapGain; from 2014
        ' CapGain_2014 handles the whole schedule.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            If Val(Mid(GlYear, 1, 4)) < 2013 Then
                Call edfunGeneral_1("<ScheduleCG >")
                Call edfunGeneral_ST("<ShortTermCapGain>", "</ShortTermCapGain>")
                Call edfunGeneral_LT("<LongTermCapGain>", "</LongTermCapGain>")
                Call RewriteScheduleSection("<AccruOrRecOfCG>", "</ScheduleCG>", False)
            Else
                Call edfunGeneral_1("<ScheduleCG >")
                Call edfunGeneral_ST_2013("<ShortTermCapGain>", "</ShortTermCapGain>")
                Call edfunGeneral_LT_2013("<LongTermCapGain>", "</LongTermCapGain>")
                Call edfunGeneral_1("<IncChargeableHeadCapGain>")
                Call RewriteScheduleSection("<AccruOrRecOfCG>", "</ScheduleCG>", False)
            End If
        Else
            Call CapGain_2014()
        End If
        Call edfunGeneral_1("<ScheduleOS >")
        ' Before 2013 the other-sources income is one span up to TotalOSGross. From 2013 it is
        ' split so that edfunGeneral_OTNew can write OthersGrossDtls. From 2014 the special-rate
        ' income and the normal-rate amount are added after that.
        If Val(Mid(GlYear, 1, 4)) < 2013 Then
            Call RewriteScheduleSection("<IncOthThanOwnRaceHorse>", "</TotalOSGross>", False)
        Else
            Call RewriteScheduleSection("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>", False)
            Call edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>")
            Call RewriteScheduleSection("<OthersGross>", "</TotalOSGross>", False)
            If Val(Mid(GlYear, 1, 4)) >= 2014 Then
                Call RewriteScheduleSection("<IncChargblSplRateOS>", "</IncChargblSplRateOS>", False)
                Call edfunGeneral_1("<GrossAmtChargblNormalRate>")
            End If
        End If
        Call RewriteScheduleSection("<Deductions>", "</Deductions>", False)
        Call edfunGeneral_1("<BalanceNoRaceHorse>")
        Call edfunGeneral_1("</IncOthThanOwnRaceHorse>")

        ' From 2014 the WinLottRacePuzz span is not copied, and only the TotOthSrcNoRaceHorse
        ' marker is handled.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>", False)
        Else
            Call edfunGeneral_1("<TotOthSrcNoRaceHorse>")
        End If
        Call RewriteScheduleSection("<IncFromOwnHorse>", "</IncFromOwnHorse>", False)
        Call edfunGeneral_1("<IncChargeableFrmOthSrc>")
        Call edfunGeneral_1("</ScheduleOS>")
        Call RewriteScheduleSection("<ScheduleCYLA >", "</ScheduleCYLA>", False)
        Call edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>")
        Call RewriteScheduleSection("<ScheduleCFL >", "</ScheduleCFL>", False)
        ' From 2014 the UD schedule is written here, between ScheduleCFL and the Chapter VI-B
        ' schedules. For 2012 and 2013 it is copied near the end instead.
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call RewriteScheduleSection("<ZALVERIXScheduleUD >", "</CurAllowBalCFNY>", False)
            Call edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>", False)
            Call RewriteScheduleSection("<TotBFUDepritAmt>", "</TotalBalCFNY>", False)
            Call edfunGeneral_1("</ZALVERIXScheduleUD>")
        End If

        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Call ICDS()
        End If

        ' The query reads every 10A row for this client. Adding fig_1 with "& """ turns a Null
        ' into text, so Val counts it as 0.
        sql = "select * from ret_dep1" & _
              " where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10A' order by grp"
        rs = New ADODB.Recordset
        rs.Open(sql, con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        ''check whether there's any value to be included for Chapter VIB----10A
        k = 0
        ' The total decides whether Schedule 10A is written at all. For example, rows of 1500 and
        ' 2500 give k = 4000, the schedule is written, and TotalDedUs10A is 4000. Rows of 100 and
        ' -100 give 0, and the whole schedule is left out.
        If rs.RecordCount > 0 Then
            rs.MoveFirst()
            Do While rs.EOF = False
                k = k + Val(rs("fig_1").Value & "")
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        If Val(k) <> 0 Then

            ' The five group queries below filter on exact grp texts. Rows whose grp matches none
            ' of them are still counted in TotalDedUs10A, because that total comes from k, which
            ' sums all 10A rows.
            Call edfunGeneral_WL("    <Schedule10A >")

            '-----10A
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", L, "<DeductSTP>", "</DeductSTP>")

            '-----10A
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp"
            Call edfunGeneral_10GEN2("10A", L, "<DeductEHTP>", "</DeductEHTP>")

            '-----10A
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", L, "<DeductFTZ>", "</DeductFTZ>")

            '-----10A
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", L, "<DeductEPZ>", "</DeductEPZ>")

            '-----10A
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp"
            Call edfunGeneral_10GEN2("10A", L, "<DeductSEZ>", "</DeductSEZ>")

            Call edfunGeneral_WL("          <TotalDedUs10A>" & Val(k) & "</TotalDedUs10A>")

            Call edfunGeneral_WL("    </Schedule10A>")
        End If
        '-----10AA
        L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp"
        ' The 10AA step runs every year, with no total check here. edfunGeneral_10GEN receives the
        ' outer schedule tags itself, whereas for 10A the outer lines are written directly above.
        Call edfunGeneral_10GEN("10AA", L, "<Schedule10AA >", "<DeductSEZ>", "</DeductSEZ>", "</Schedule10AA>")

        '-----10B
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' " & _
                " and d_type='10B' and grp = 'Units located in 100  Export Oriented Units' order by grp"


            Call edfunGeneral_10GEN("10B", L, "<Schedule10B >", "<DeductEOU>", "</DeductEOU>", "</Schedule10B>")

            '-----10BA
            L = "select * from ret_dep1 where code = '" & Replace(Trim$(Glcode), "'", "''") & "' " & _
                " and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp"
            Call edfunGeneral_10GEN("10AB", L, "<Schedule10BA >", "<DeductHandWoodArt>", "</DeductHandWoodArt>", "</Schedule10BA>")

        End If
        '80G from 2012-13 onwards
        If Val(Mid(GlYear, 1, 4)) < 2012 Then
            Call edfunGeneral_1("<Schedule80G >")
            Call edfunGeneral_80("<Don100Percent>", "</Don100Percent>")
            If FLG_NO_50 = True Then
                Call edfunGeneral_80("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            Else
                Call RewriteScheduleSection("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>", False)
            End If
            If FLG_50 = True Then
                Call edfunGeneral_80_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            Else
                Call RewriteScheduleSection("<Don50PercentApprReqd>", "</Don50PercentApprReqd>", False)
            End If

            Call edfunGeneral_1("</TotalDonationsUs80G>")
            Call edfunGeneral_1("</Schedule80G>")
        Else
            Call edfunGeneral_1("<Schedule80G")
            Call edfunGeneral_80_2012("<Don100Percent>", "</Don100Percent>")
            Call edfunGeneral_80_2012("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>")
            Call edfunGeneral_80_2012("<Don100PercentApprReqd>", "</Don100PercentApprReqd>")
            Call edfunGeneral_80_2012("<Don50PercentApprReqd>", "</Don50PercentApprReqd>")
            Call edfunGeneral_1("<TotalDonationsUs80G>")
            Call edfunGeneral_1("<TotalEligibleDonationsUs80G>")
            Call edfunGeneral_1("</Schedule80G>")
        End If

        ' Before 2014 the three 80-I schedules are span copies, the last one ending at
        ' DeductInUttaranchal. From 2014 they are written by the _2014 routines. The
        ' DeductInNorthEast span and the 80-IC closings that follow are applied in both cases.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            '----------------------80-I-------------------------------------------------
            Call RewriteScheduleSection("<Schedule80_IA >", "</Schedule80_IA>", False)
            Call RewriteScheduleSection("<Schedule80_IB >", "</Schedule80_IB>", False)
            Call RewriteScheduleSection("<Schedule80_IC >", "</DeductInUttaranchal>", False)
        Else
            Call Schedule80IA_2014()
            Call Schedule80IB_2014()
            Call Schedule80IC_2014()
        End If
        Call RewriteScheduleSection("<DeductInNorthEast>", "</DeductInNorthEast>", False)


        Call edfunGeneral_1("</TotSchedule80_IC>")
        Call edfunGeneral_1("</Schedule80_IC>")

        ' From 2018, the SCH_80P section is filled before ScheduleVIA, so it comes ahead of that
        ' schedule.
        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Call Fill_SCH("SCH_80P")
        End If
        Call RewriteScheduleSection("<ScheduleVIA >", "</ScheduleVIA>", False)
        ' From 2014, AMT and AMTC run here, after ScheduleVIA, when GLSTATUS is 1 or 5. For 2012
        ' and 2013 they run instead near the end, only for GLSTATUS 1, and in the reverse order.
        If Val(Mid(GlYear, 1, 4)) >= 2014 And (GLSTATUS = 1 Or GLSTATUS = 5) Then
            Call edfunGeneral_AMT()
            Call edfunGeneral_AMTC()
        End If
        ' The STTC schedule is copied only before 2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_1("<ScheduleSTTC >")
            Call RewriteScheduleSection("<IncChrgSTT>", "</IncChrgSTT>", False)
            Call RewriteScheduleSection("<TaxPaySTTAvgRate>", "</RebateUs88E>", False)
            Call edfunGeneral_1("</ScheduleSTTC>")
        End If

        Call edfunGeneral_1("<ScheduleSI >")
        Call edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>", False)
        Call edfunGeneral_1("</TotSplRateIncTax>")
        Call edfunGeneral_1("</ScheduleSI>")

        Call RewriteScheduleSection("<ScheduleEI >", "</ScheduleEI>", False)
        ' The FBI and FB fringe-benefit schedules exist only up to 2009, matching the FBT part
        ' above.
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            Call RewriteScheduleSection("<ScheduleFBI >", "</ScheduleFBI>", False)
            Call edfunGeneral_1("<ScheduleFB >")
            Call RewriteScheduleSection("<FreeOrConcTktForEmpl>", "</TourTravelIncludForeign>", False)
            Call RewriteScheduleSection("<ValueOfFringeBenefit>", "</TotValueOfFB>", False)
            Call edfunGeneral_1("</ScheduleFB>")
        End If
        Call edfunGeneral_IT("<ScheduleIT >", "</ScheduleIT>")
        Call edfunGeneral_1("<ScheduleTDS2 >")
        ' The third argument is 1 for the TDS2 pass here and 2 for the TDS3 pass below. Apart from
        ' the tags, it is what separates the two calls to edfunGeneral_TDS2_2014.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>")
        Else
            Call edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1)
        End If
        ' The TDS2 total is written when it is above zero. A zero total is written only when
        ' FlgTDS2OTHSAL_2016 is set. The TDS3 check below works the same way with its own flag.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDSOTHSAL_2015 > 0 Or FlgTDS2OTHSAL_2016) Then
            Call ADDSTR("<TotalTDSonOthThanSals>" & TDSOTHSAL_2015 & "</TotalTDSonOthThanSals>")
        End If

        Call edfunGeneral_1("</ScheduleTDS2>")
        If Val(Mid(GlYear, 1, 4)) >= 2014 Then
            Call edfunGeneral_1("<ScheduleTDS3 >")
            Call edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2)
            If Val(Mid(GlYear, 1, 4)) >= 2015 And (TDS3OTHSAL_2015 > 0 Or FlgTDS3OTHSAL_2015) Then
                Call ADDSTR("<TotalTDS3OnOthThanSal>" & TDS3OTHSAL_2015 & "</TotalTDS3OnOthThanSal>")
            End If
            Call edfunGeneral_1("</ScheduleTDS3>")
        End If
        Call edfunGeneral_1("<ScheduleTCS >")
        Call edfunGeneral_TCS("<TCSDetails>", "</TCSDetails>")
        ' The TCS total has no flag, so a total of zero or less is left out.
        If Val(Mid(GlYear, 1, 4)) >= 2015 And TCS_2015 > 0 Then
            Call ADDSTR("<TotalSchTCS>" & TCS_2015 & "</TotalSchTCS>")
        End If
        Call edfunGeneral_1("</ScheduleTCS>")
        If Val(Mid(GlYear, 1, 4)) <= 2009 Then
            Call edfunGeneral_FBT("<ScheduleFBT >", "</ScheduleFBT>")
        End If
        ' For 2012 and 2013, the UD, TR, FA and FSI schedules, plus AMT for GLSTATUS 1, are
        ' written here at the end. From 2014, FSI and TR come here too. From 2017, the TR1 block
        ' is assembled from its separate markers instead of ScheduleTR.
        If Val(Mid(GlYear, 1, 4)) >= 2012 And Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("<ZALVERIXScheduleUD >", "</ZALVERIXScheduleUD>", False)
            Call ScheduleTR()
            Call RewriteScheduleSection("<ScheduleFA >", "</ScheduleFA>", False)
            Call ScheduleFSI()
            If GLSTATUS = 1 Then
                Call edfunGeneral_AMTC()
                Call edfunGeneral_AMT()
            End If
        ElseIf Val(Mid(GlYear, 1, 4)) >= 2014 Then
            If Val(Mid(GlYear, 1, 4)) < 2017 Then
                Call ScheduleFSI()
                Call ScheduleTR()
            Else
                Call ScheduleFSI_2014_Details(DS)

                Call edfunGeneral_1("<ScheduleTR1 >")
                Call edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>", False)
                Call edfunGeneral_1("<TotalIncomeOutIndia>")
                Call edfunGeneral_1("<TotalTaxReliefOutsideIndia>")
                Call edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>")
                Call edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>")
                Call edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>")
                Call edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>")
                Call edfunGeneral_1("<TaxPaidOutsideIndFlg>")
                Call edfunGeneral_1("</ScheduleTR1>")
            End If

        End If

        ' Before 2014 the closing of ZALVERIX5 is copied together with the closing of ZALVERIX as one span.
        ' From 2014 they are written in two steps. These are the only spans passed True.
        If Val(Mid(GlYear, 1, 4)) < 2014 Then
            Call RewriteScheduleSection("</ZALVERIX5>", "</ZALVERIX>", True)
        Else
            Call edfunGeneral_1("</ZALVERIX5>")
            Call RewriteScheduleSection("</ZALVERIX>", "</ZALVERIX>", True)
        End If
        ' CorrTrading runs once the whole body has been rewritten. NoBooks_2018 follows it from
        ' 2018, and both run before the year-specific finishing step.
        Call CorrTrading()

        If Val(Mid(GlYear, 1, 4)) >= 2018 Then
            Call NoBooks_2018()
        End If

        ' Exact string matches pick the year-specific finishing step. Any year not listed,
        ' including every year from 2014-15 on and a blank year, falls to edfunGeneral_ZALVERIX_2014.
        If GlYear = "2007-08" Then
            Call edfunGeneral_ZALVERIX()
        ElseIf GlYear = "2008-09" Then
            Call edfunGeneral_ZALVERIX_2008()

        ElseIf GlYear = "2009-10" Then
            Call edfunGeneral_ZALVERIX_2009()

        ElseIf GlYear = "2010-11" Then
            Call edfunGeneral_ZALVERIX_2010()

        ElseIf GlYear = "2011-12" Then
            Call edfunGeneral_ZALVERIX_2011()

        ElseIf GlYear = "2012-13" Then
            Call edfunGeneral_ZALVERIX_2012()

        ElseIf GlYear = "2013-14" Then
            Call edfunGeneral_ZALVERIX_2013()
        Else
            Call edfunGeneral_ZALVERIX_2014()
        End If

        ' These run for every year after the year-specific finishing step, and Remarks comes last,
        ' before any signing.
        Call edfunGeneral_ZALVERIX1()
        Call edfunGeneral_PIN()

        Call Remarks()
        Dim strpath As String
        ' "-" marks a digest that has not been filled. Before 2015 nothing replaces it. From 2015
        ' it is replaced by whatever the INI lookup returns.
        strpath = "-"
        If Val(Mid(GlYear, 1, 4)) >= 2015 Then
            Dim fil67 As FileInfo = New FileInfo(Application.StartupPath & "\iTAX_ZALVERIX.exe")

            If fil67.Exists Then
                Dim Owner As Process = Nothing

                ' The tool's argument is three parts joined by "^": a year-specific number,
                ' ClientPath, and a year-specific key. For example, "2016-17" gives 2016 and takes
                ' the second branch. All years from 2019 share the last pair.
                If Val(Mid(GlYear, 1, 4)) = 2015 Then
                    Owner = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1526" & "^" & ClientPath & "^" & "KEY_PLACEHOLDER_2015")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2016 Then
                    Owner = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1961" & "^" & ClientPath & "^" & "KEY_PLACEHOLDER_2016")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2017 Then
                    Owner = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1624" & "^" & ClientPath & "^" & "KEY_PLACEHOLDER_2017")
                ElseIf Val(Mid(GlYear, 1, 4)) = 2018 Then
                    Owner = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1405" & "^" & ClientPath & "^" & "KEY_PLACEHOLDER_2018")
                ElseIf Val(Mid(GlYear, 1, 4)) >= 2019 Then
                    Owner = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1248" & "^" & ClientPath & "^" & "KEY_PLACEHOLDER_2019")
                End If

                ' These hold the "_Dup" copy that receives the digest. Linedup holds one line at a
                ' time while it is copied.
                Dim fs1 As FileStream
                Dim sw As StreamWriter
                Dim Linedup As String
                ' This blocks until the signing tool exits, and only then reads TempZALVERIX.ini, where
                ' the digest is looked up in section "ZALVERIX" under ClientPath with every space
                ' removed. The tool must store it under that same key. Each "###1234###" in the
                ' stored value is turned back into "=".
                Do While (True)
                    If Owner.HasExited = True Then
                        Dim ini As clsIniFile
                        ini = New clsIniFile
                        ini.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
                        strpath = Replace(ini.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
                        ini = Nothing
                        Exit Do
                    End If
                Loop

                ' Closing the StreamReader after the loop also closes _sourceStream, and
                ' ClientPath has to be closed before CopyTo below can overwrite it. The copy is
                ' opened in Create mode, so any "_Dup" file already there is emptied first;
                ' the copy is deleted once it has been copied back.
                _sourceStream = New FileStream(ClientPath, FileMode.Open)
                fs1 = New FileStream(ClientPath & "_Dup", FileMode.Create)
                sw = New StreamWriter(fs1)
                Dim sr As StreamReader = New StreamReader(_sourceStream)
                ' Reading continues until Peek returns -1 at the end of the file. ReadLine drops
                ' each line ending and WriteLine adds the writer's own, so the copy's line endings
                ' all become Environment.NewLine.
                While sr.Peek > -1
                    Linedup = sr.ReadLine
                    ' Only a line holding exactly "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>" receives
                    ' the digest. If earlier steps write that element with other content or split
                    ' it across lines, the file keeps no digest.
                    Linedup = Replace(Linedup, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" & strpath & "</ZALVERIXForm:Digest>")
                    sw.WriteLine(Linedup)
                End While
                sr.Close()
                sw.Close()

                ' CopyTo with True overwrites ClientPath with the digest-bearing copy. This works
                ' only because both streams were closed just above.
                Dim file1 As FileInfo = New FileInfo(ClientPath & "_dup")
                Dim file2 As FileInfo
                file2 = file1.CopyTo(ClientPath, True)
                file1.Delete()

            Else
                ' From 2015 on, iTAX_ZALVERIX.exe has to sit in the application folder; without it the
                ' file stays as written, with no digest filled in.
                MsgBox("Please update the software to generate the return")
            End If
        End If

    End Sub


End Class

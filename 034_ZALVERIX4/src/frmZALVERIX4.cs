/*
 * Builds a year-specific XML return in three phases that share the form's ds, ClientPath and fs
 * fields and the year, flag and total fields on mdMain. First, FillMainForm passes ds by reference
 * to a chain of clsMain schedule methods, picking variants from the year, and writes ds to
 * ClientPath. Second, it runs a long sequence of calls that take opening and closing tag strings,
 * with helper calls such as GenAADHAR or FillCYLA_2014 placed between them, in the order the tags
 * appear in the output. Third, it runs a few finishing calls and, from 2015, runs an external
 * program and puts the digest it returns into the file. Each year branch in the fill phase has a
 * matching branch in the tag phase, so a change to one gate usually needs the same change in the
 * other.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static Microsoft.VisualBasic.Conversion;
using static Microsoft.VisualBasic.Strings;
using static Microsoft.VisualBasic.Interaction;
using static Microsoft.VisualBasic.CompilerServices.Operators;

namespace ZALVERIX_4
{
    public partial class frmZALVERIX4 : Form
    {
        /// <summary>
        /// Builds the return for the year in mdMain.GlYear. It fills ds schedule by schedule,
        /// writes it to ClientPath, then rewrites that file in place through the edfunGeneral_* and
        /// F_BSXML* calls. From 2015 onward it also runs iTAX_ZALVERIX.exe and stores the digest that
        /// program returns. Every year gate reads the first four characters of GlYear through Val,
        /// so "2016-17" compares as 2016.
        /// </summary>
        private void FillMainForm()
        {
            // The clsMain instance is used only in the fill phase. Each call gets ds by ref, so it
            // can change the dataset or replace it, and the ds written to ClientPath further down
            // is whatever the last call left.
            var a = new clsMain();

            // These first ten calls run for every year, in this order, before any year-gated
            // schedule.
            a.CreationInfo_Details(ref ds);
            a.Form_ZALVERIX4_Details(ref ds);
            a.PartA_GEN1_Details(ref ds);
            a.PartA_GEN2_Details(ref ds);
            a.PartB_QD_Details(ref ds);
            a.ScheduleVIA_Details(ref ds);
            a.PartB_TI_Details(ref ds);
            a.PartB_TTI_Details(ref ds);
            a.Verification_Details(ref ds);
            a.TRP_Details(ref ds);

            // For example, GlYear "2015-16" gives Mid "2015" and Val 2015, so the single-salary
            // ScheduleS_Details runs. The edit phase makes the same 2016 split when it picks
            // edfunGeneral_SMulti or edfunGeneral_S.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2016)
            {
                a.ScheduleS_DetailsMulti(ref ds);
            }
            else
            {
                a.ScheduleS_Details(ref ds);
            }

            // The fill phase splits house property only at 2017. The edit phase splits it further,
            // at 2012 and 2015 as well as 2017.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2017)
            {
                a.ScheduleHP_Details_2017(ref ds);
            }
            else
            {
                a.ScheduleHP_Details(ref ds);
            }

            a.ZALVERIX4ScheduleBP_Details(ref ds);
            a.ScheduleDPM_Details(ref ds);
            a.ScheduleDOA_Details(ref ds);

            a.ScheduleDEP_Details(ref ds);
            a.ScheduleDCG_Details(ref ds);
            a.ScheduleESR_Details(ref ds);
            // From 2014 neither ScheduleCGFor4 method runs here. For those years the edit phase
            // calls CapGain_2014 instead of emitting ScheduleCGFor4 tags.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2013)
            {
                a.ScheduleCGFor4_Details(ref ds);
            }
            else if (Val(Mid(mdMain.GlYear, 1, 4)) == 2013)
            {
                a.ScheduleCGFor4_Details_2013(ref ds);
            }

            a.ScheduleOS_Details(ref ds);
            a.ScheduleCYLA_Details(ref ds);
            a.ScheduleBFLA_Details(ref ds);
            // Unlike the Val gates, this test compares the whole string exactly. Only "2007-08"
            // picks ScheduleCFL_Details, and every other GlYear value goes to the _2008 variant.
            if (mdMain.GlYear == "2007-08")
            {
                a.ScheduleCFL_Details(ref ds);
            }
            else
            {
                a.ScheduleCFL_Details_2008(ref ds);
            }
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                a.ScheduleUD(ref ds);
            }
            // This gate and the UD gate above both switch at 2012, so from 2012 the run gets
            // ScheduleUD and the 2012 form of 80G together.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2012)
            {
                a.Schedule80G_Details(ref ds);
            }
            else
            {
                a.Schedule80G_Details_2012(ref ds);
            }

            a.Schedule80_IA_Details(ref ds);
            // 80-IB and 80-IC are filled here only before 2014. From 2014 the edit phase builds
            // those schedules with the Schedule80IA/IB/IC_2014 calls instead.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                a.Schedule80_IB_Details(ref ds);
                a.Schedule80_IC_Details(ref ds);
            }

            a.ScheduleSTTR_Details(ref ds);
            a.ScheduleSPI_Details(ref ds);
            a.ScheduleSI_Details(ref ds);
            a.ScheduleIF_Details(ref ds);
            a.ScheduleEI_Details(ref ds);
            a.ScheduleIT_Details(ref ds);
            // AIR is filled only before 2011, which matches the ScheduleAIR span in the edit
            // phase.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2011)
            {
                a.ScheduleAIR_Details(ref ds);
            }
            a.ScheduleTDS1_Details(ref ds);
            a.ScheduleTDS2_Details(ref ds);
            // TDS3 is filled from 2014, matching the ScheduleTDS3 block in the edit phase.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014)
            {
                a.ScheduleTDS3_Details(ref ds);
            }
            a.ScheduleTCS_Details(ref ds);
            // For example, 2012 fills TR1 and FA without FSI, and 2013 fills all three. For 2014
            // and later, FSI comes from ScheduleFSI_2014_Details, which is called during the edit
            // phase.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                if (Val(Mid(mdMain.GlYear, 1, 4)) == 2013)
                {
                    a.ScheduleFSI_Details(ref ds);
                }
                a.ScheduleTR1_Details(ref ds);
                a.ScheduleFA_Details(ref ds);
            }

            // The dataset is written to disk once, here. The file at ClientPath is the starting
            // point for every call below.
            ds.WriteXml(ClientPath);

            // These two calls run before any tag-bounded edit, in this order.
            RemoveRows_Xml();
            EditXmlFile();

            // edfunGeneral_2 takes a start tag and an end tag, while edfunGeneral_1 takes a single
            // tag. A pair such as "<Address>" and "</PinCode>" opens and closes in different
            // elements, so one span can cover several sibling elements.
            edfunGeneral_2("<AssesseeName>", "</AssesseeName>");
            edfunGeneral_1("<PAN>");
            edfunGeneral_2("<Address>", "</PinCode>");
            edfunGeneral_2("<Phone>", "</Phone>");
            // For 2018 and later both lines run, with CountryCodeMobile before MobileNo. For 2011
            // to 2017 only MobileNo runs, and before 2011 neither does.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2018)
            {
                edfunGeneral_1("<CountryCodeMobile>");
            }

            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2011)
            {
                edfunGeneral_1("<MobileNo>");
            }
            edfunGeneral_1("<EmailAddress>");
            edfunGeneral_1("</Address>");
            edfunGeneral_2("<DOB>", "</Status>");
            // GenAADHAR sits between the DOB–Status span and </PersonalInfo>, so moving it moves
            // its output within PersonalInfo.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015)
            {
                GenAADHAR();
            }

            edfunGeneral_1("</PersonalInfo>");

            // From 2013 filing status is handled in four pieces, which leaves room for the
            // AssesseeRep span and the PortugeseCC5A tag. Before 2013 a single span covers it.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2013)
            {
                edfunGeneral_2("<FilingStatus>", "</AsseseeRepFlg>");
                edfunGeneral_2("<AssesseeRep>", "</AssesseeRep>");
                edfunGeneral_1("</PortugeseCC5A>");
                edfunGeneral_1("</FilingStatus>");
            }
            else
            {
                edfunGeneral_2("<FilingStatus>", "</FilingStatus>");
            }

            edfunGeneral_1("</PartA_GEN1>");

            edfunGeneral_2("<PartA_GEN2 >", "</PartA_GEN2>");

            // The balance sheet, profit and loss, and other-information blocks are written with
            // edfunGeneral_WL using indented tag strings, and F_BSXML runs between them with a
            // section key: "BAL", "PL" or "OI".
            edfunGeneral_WL("   <PARTA_BS >");
            edfunGeneral_WL("       <FundSrc>");
            F_BSXML("BAL");
            edfunGeneral_WL("       </NoBooksOfAccBS>");
            edfunGeneral_WL("   </PARTA_BS>");

            edfunGeneral_WL("   <PARTA_PL >");
            // The two tests here use the same year, so before 2014 the CreditsToPL line is always
            // followed by F_BSXML("PL"). From 2014 F_BSXML_2014("PL") runs with no CreditsToPL
            // line.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_WL("       <CreditsToPL>");
            }

            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                F_BSXML("PL");
            }
            else
            {
                F_BSXML_2014("PL");
            }
            edfunGeneral_WL("   </PARTA_PL>");

            edfunGeneral_WL("   <PARTA_OI >");
            F_BSXML("OI");
            edfunGeneral_WL("   </PARTA_OI>");

            // Both conditions must hold. For example, 2018 with GLManu false takes the single QD
            // span, while 2018 with GLManu true splits the span so that ADDManu runs between
            // ManfactrConcern and FinishrByProd.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2018 && mdMain.GLManu == true)
            {
                edfunGeneral_2("<PARTA_QD >", "<ManfactrConcern>");
                ADDManu();
                edfunGeneral_2("<FinishrByProd>", "</PARTA_QD>");
            }
            else
            {
                edfunGeneral_2("<PARTA_QD >", "</PARTA_QD>");
            }

            edfunGeneral_2("<PartB-TI >", "</IncomeFromHP>");
            edfunGeneral_2("<ProfBusGain>", "</ProfBusGain>");
            edfunGeneral_1("<CapGain>");
            edfunGeneral_2("<ShortTerm>", "</ShortTerm>");

            // From 2012 LongTerm is closed by its own span and TotalCapGains by a separate tag.
            // Before 2012 a single span runs from LongTerm through TotalCapGains.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                edfunGeneral_2("<LongTerm>", "</LongTerm>");
                edfunGeneral_1("</TotalCapGains>");
            }
            else
            {
                edfunGeneral_2("<LongTerm>", "</TotalCapGains>");
            }

            edfunGeneral_2("</CapGain>", "</IncFromOS>");
            // From 2014 the TI span is split into three so that DeductionsUndSchVIADtl is handled
            // as its own span between DeductionsUnder10Aor10AA and TotalIncome.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_2("<TotalTI>", "</LossesOfCurrentYearCarriedFwd>");
            }
            else
            {
                edfunGeneral_2("<TotalTI>", "</DeductionsUnder10Aor10AA>");
                edfunGeneral_2("<DeductionsUndSchVIADtl >", "</DeductionsUndSchVIADtl>");
                edfunGeneral_2("<TotalIncome>", "</LossesOfCurrentYearCarriedFwd>");
            }

            edfunGeneral_1("</PartB-TI>");

            // From 2012 the TTI part and its ComputationOfTaxLiability child are two separate
            // single-tag calls. Before that, one span covers both.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                edfunGeneral_1("<PartB_TTI >");
                edfunGeneral_1("<ComputationOfTaxLiability>");
            }
            else
            {
                edfunGeneral_2("<PartB_TTI >", "<ComputationOfTaxLiability>");
            }
            // The deemed-income span and the GrossTaxPayable–TaxPayAfterCreditUs115JD span further
            // down both start at 2013.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2013)
            {
                edfunGeneral_2("<TaxPayableOnDeemedTI>", "</TaxPayableOnDeemedTI>");
            }

            edfunGeneral_2("<TaxPayableOnTI>", "</TaxPayableOnTI>");
            edfunGeneral_2("<RebateUs88E>", "</GrossTaxLiability>");
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2013)
            {
                edfunGeneral_2("<GrossTaxPayable>", "</TaxPayAfterCreditUs115JD>");
            }

            edfunGeneral_2("<TaxRelief>", "</TaxRelief>");
            edfunGeneral_1("<NetTaxLiability>");
            edfunGeneral_2("<IntrstPay>", "</IntrstPay>");
            edfunGeneral_1("<AggregateTaxInterestLiability>");
            edfunGeneral_1("</ComputationOfTaxLiability>");
            edfunGeneral_1("<TaxPaid>");
            edfunGeneral_2("<TaxesPaid>", "</TaxesPaid>");
            // edfunGeneral_BAL is used only for </BalTaxPayable>, between the TaxesPaid span and
            // </TaxPaid>.
            edfunGeneral_BAL("</BalTaxPayable>");
            edfunGeneral_1("</TaxPaid>");

            // The nested test only separates 2015 and later. For example, 2013 and 2010 take the
            // same single Refund span, and only 2015 onward adds RefundDue with GenBank_2015
            // before </Refund>.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015)
                {
                    edfunGeneral_1("<Refund>");
                    edfunGeneral_1("<RefundDue>");
                    GenBank_2015();
                    edfunGeneral_1("</Refund>");
                }
                else
                {
                    edfunGeneral_2("<Refund>", "</Refund>");
                }
            }
            else
            {
                edfunGeneral_2("<Refund>", "</Refund>");
            }

            // AssetOutIndiaFlag runs from 2012 and is the last call before </PartB_TTI> in those
            // years.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                edfunGeneral_1("<AssetOutIndiaFlag>");
            }

            edfunGeneral_1("</PartB_TTI>");

            edfunGeneral_1("<Verification >");
            edfunGeneral_2("<Declaration>", "</Declaration>");
            // Capacity is added only from 2018 and sits between Declaration and the Place–Date
            // span.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2018)
            {
                edfunGeneral_1("<Capacity>");
            }

            edfunGeneral_2("<Place>", "</Date>");

            edfunGeneral_1("</Verification>");

            edfunGeneral_2("<TaxReturnPreparer >", "</TaxReturnPreparer>");

            // Both tag strings in this part carry leading spaces. The salary routine is chosen
            // with the same 2016 gate that picked ScheduleS_DetailsMulti in the fill phase.
            edfunGeneral_1("    <ScheduleS >");
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2016)
            {
                edfunGeneral_SMulti("      <Salaries>", "      </Salaries>");
            }
            else
            {
                edfunGeneral_S("      <Salaries>", "      </Salaries>");
            }

            edfunGeneral_1("<TotIncUnderHeadSalaries>");

            edfunGeneral_1("</ScheduleS>");
            // House property has four cases: before 2012 uses edfunGeneral_H, 2012–2014 uses
            // _H_2012, 2015–2016 uses _H_2015, and 2017 on uses _H_2017. Every case then closes
            // with the same RentOfEarlierYrSec25AandAA span and </ScheduleHP>.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2012)
            {
                edfunGeneral_1("<ScheduleHP >");
                edfunGeneral_H("<PropertyDetails>", "</PropertyDetails>");
                edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>");
                edfunGeneral_1("</ScheduleHP>");
            }
            else if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012 && Val(Mid(mdMain.GlYear, 1, 4)) < 2015)
            {
                edfunGeneral_1("<ScheduleHP >");
                edfunGeneral_H_2012("<PropertyDetails>", "</PropertyDetails>");
                edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>");
                edfunGeneral_1("</ScheduleHP>");
            }
            else
            {
                edfunGeneral_1("<ScheduleHP >");
                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
                {
                    edfunGeneral_H_2015("<PropertyDetails>", "</PropertyDetails>");
                }
                else
                {
                    edfunGeneral_H_2017("<PropertyDetails>", "</PropertyDetails>");
                }
                edfunGeneral_2("<RentOfEarlierYrSec25AandAA>", "</TotalIncomeChargeableUnHP>");
                edfunGeneral_1("</ScheduleHP>");
            }

            // From 2017 the business schedule is named ZALVERIX3ScheduleBP, and its closing tag further
            // down has to follow the same gate.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
            {
                edfunGeneral_1("<ZALVERIX4ScheduleBP >");
            }
            else
            {
                edfunGeneral_1("<ZALVERIX3ScheduleBP >");
            }

            // From 2014 the business-income body is cut into smaller spans. This lets
            // IncRecCredPLOthHeadDtls and OtherExmptIncDtls, the latter through edfunGeneral_2_SI,
            // be handled on their own.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_2("<BusinessIncOthThanSpec>", "</PLUs44sChapXIIG>");
                edfunGeneral_2("<IncCredPL>", "</IncCredPL>");
            }
            else
            {
                edfunGeneral_2("<BusinessIncOthThanSpec>", "</NetPLFromSpecifiedBus>");
                edfunGeneral_2("<IncRecCredPLOthHeadDtls>", "</IncRecCredPLOthHeadDtls>");

                edfunGeneral_1("</PLUs44sChapXIIG>");
                edfunGeneral_2("<IncCredPL>", "</AOPBOISharInc>");
                edfunGeneral_2_SI("<OtherExmptIncDtls>", "</OtherExmptIncDtls>");
                edfunGeneral_2("<OthExempInc>", "</TotExempIncPL>");
                edfunGeneral_1("</IncCredPL>");
            }
            // From 2014 the BalancePLOthThanSpecBus tag is processed alone, and
            // ExpDebToPLOthHeadDtls gets its own span before the span that ends at
            // DepreciationDebPLCosAct.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_2("<BalancePLOthThanSpecBus>", "</DepreciationDebPLCosAct>");
            }
            else
            {
                edfunGeneral_1("<BalancePLOthThanSpecBus>");
                edfunGeneral_2("<ExpDebToPLOthHeadDtls>", "</ExpDebToPLOthHeadDtls>");
                edfunGeneral_2("<ExpDebToPLExemptInc>", "</DepreciationDebPLCosAct>");
            }

            edfunGeneral_2("<DepreciationAllowITAct32>", "</DepreciationAllowITAct32>");
            edfunGeneral_2("<AdjustPLAfterDeprOthSpecInc>", "</AmtDisallUs43BNowAllow>");
            edfunGeneral_2("<DeductUs35AC>", "</DeductUs35AC>");
            edfunGeneral_2("<AnyOthAmtAllDeduct>", "</PLAftAdjDedBusOthThanSpec>");
            edfunGeneral_2("<DeemedProfitBusUs>", "</DeemedProfitBusUs>");
            edfunGeneral_1("</ProfitLossBfrDeductUs10s>");
            edfunGeneral_2("<DeductionUs10s>", "</DeductionUs10s>");
            edfunGeneral_2("<NetPLAftAdjBusOthThanSpec>", "</NetPLBusOthThanSpec7A7B7C>");
            edfunGeneral_1("</BusinessIncOthThanSpec>");
            edfunGeneral_2("<SpecBusinessInc>", "</SpecBusinessInc>");

            // SpecifiedBusinessInc is included from 2012, between SpecBusinessInc and
            // </IncChrgUnHdProftGain>.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                edfunGeneral_2("<SpecifiedBusinessInc>", "</SpecifiedBusinessInc>");
            }
            edfunGeneral_1("</IncChrgUnHdProftGain>");
            // FillBusLoss_2014 runs after </IncChrgUnHdProftGain> and before the closing BP tag,
            // so its output falls at the end of the BP schedule.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014)
            {
                FillBusLoss_2014();
            }

            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
            {
                edfunGeneral_1("</ZALVERIX4ScheduleBP>");
            }
            else
            {
                edfunGeneral_1("</ZALVERIX3ScheduleBP>");
            }

            // DPM and DOA are single spans, while DEP is split so that its three summaries are
            // separate spans inside SummaryFromDeprSch.
            edfunGeneral_2("<ScheduleDPM >", "</ScheduleDPM>");
            edfunGeneral_2("<ScheduleDOA >", "</ScheduleDOA>");
            edfunGeneral_1("<ScheduleDEP >");
            edfunGeneral_1("<SummaryFromDeprSch>");
            edfunGeneral_2("<PlantMachinerySummary>", "</PlantMachinerySummary>");
            edfunGeneral_2("<BuildingSummary>", "</BuildingSummary>");
            edfunGeneral_2("<FurnitureSummary>", "</TotalDepreciation>");
            edfunGeneral_1("</SummaryFromDeprSch>");
            edfunGeneral_1("</ScheduleDEP>");

            // edfunGeneral_D is used only for ScheduleDCG.
            edfunGeneral_D("<ScheduleDCG >", "</ScheduleDCG>");

            edfunGeneral_2("<ScheduleESR >", "</ScheduleESR>");

            // Within this pre-2014 block, short-term uses ST before 2013 and ST_2013 in 2013.
            // Long-term uses LT before 2012, LT_2012 in 2012, and LT_2013 otherwise, which here
            // can only be 2013. For example, 2011 gets ST and LT with no IncChargeableHeadCapGains
            // tag.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_1("<ScheduleCGFor4 >");
                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2013)
                {
                    edfunGeneral_ST("<ShortTermCapGainFor4>", "</ShortTermCapGainFor4>");
                }
                else
                {
                    edfunGeneral_ST_2013("<ShortTermCapGainFor4>", "</ShortTermCapGainFor4>");
                }

                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2012)
                {
                    edfunGeneral_LT("<LongTermCapGain4>", "</LongTermCapGain4>");
                }
                else if (Val(Mid(mdMain.GlYear, 1, 4)) == 2012)
                {
                    edfunGeneral_LT_2012("<LongTermCapGain4>", "</LongTermCapGain4>");

                    edfunGeneral_1("<IncChargeableHeadCapGains>");
                }
                else
                {
                    edfunGeneral_LT_2013("<LongTermCapGain4>", "</LongTermCapGain4>");
                    edfunGeneral_1("<IncChargeableHeadCapGains>");
                }

                edfunGeneral_2("<AccruOrRecOfCG>", "</ScheduleCGFor4>");
            }
            else
            {
                CapGain_2014();
            }

            // Before 2013 one span covers OS up to TotalOSGross. From 2013 OthersGrossDtls goes
            // through edfunGeneral_OTNew, and from 2014 the special-rate span and
            // GrossAmtChargblNormalRate tag are added.
            edfunGeneral_1("<ScheduleOS >");
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2013)
            {
                edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</TotalOSGross>");
            }
            else
            {
                edfunGeneral_2("<IncOthThanOwnRaceHorse>", "</RentFromMachPlantBldgs>");
                edfunGeneral_OTNew("<OthersGrossDtls>", "</OthersGrossDtls>");
                edfunGeneral_2("<OthersGross>", "</TotalOSGross>");
                if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014)
                {
                    edfunGeneral_2("<IncChargblSplRateOS>", "</IncChargblSplRateOS>");
                    edfunGeneral_1("<GrossAmtChargblNormalRate>");
                }
            }
            edfunGeneral_2("<Deductions>", "</Deductions>");

            edfunGeneral_1("<BalanceNoRaceHorse>");
            edfunGeneral_1("</IncOthThanOwnRaceHorse>");

            // From 2014 the WinLottRacePuzz span is dropped and only the TotOthSrcNoRaceHorse tag
            // is processed.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_2("<WinLottRacePuzz>", "</TotOthSrcNoRaceHorse>");
            }
            else
            {
                edfunGeneral_1("<TotOthSrcNoRaceHorse>");
            }

            edfunGeneral_2("<IncFromOwnHorse>", "</IncFromOwnHorse>");
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                edfunGeneral_1("<IncChargeable>");
            }

            edfunGeneral_1("</ScheduleOS>");

            // From 2014 the CYLA span is split so that FillCYLA_2014 runs between the
            // SpeculativeInc tag and the span that begins at </SpecifiedInc>.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014)
            {
                edfunGeneral_2("<ScheduleCYLA >", "<SpeculativeInc>");
                FillCYLA_2014();
                edfunGeneral_2("</SpecifiedInc>", "</ScheduleCYLA>");
            }
            else
            {
                edfunGeneral_2("<ScheduleCYLA >", "</ScheduleCYLA>");
            }

            // edfunGeneral_BFLA is used only for ScheduleBFLA.
            edfunGeneral_BFLA("<ScheduleBFLA >", "</ScheduleBFLA>");

            edfunGeneral_2("<ScheduleCFL >", "</ScheduleCFL>");

            // In this block the inner "< 2017" test is always true, so before 2014 the tag is
            // always ZALVERIX4ScheduleUD.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
                {
                    edfunGeneral_UD("<ZALVERIX4ScheduleUD >", "</ZALVERIX4ScheduleUD>");
                }
                else
                {
                    edfunGeneral_UD("<ZALVERIX3ScheduleUD >", "</ZALVERIX3ScheduleUD>");
                }
            }
            else
            {
                // From 2014 UD is built in three spans, and its inner ScheduleUD rows go through
                // edfunGeneral_2_SI, the same call used for OtherExmptIncDtls, SplCodeRateTax,
                // ScheduleFSI and ScheduleTR. The outer tag name follows the 2017 switch used by
                // the BP schedule.
                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
                {
                    edfunGeneral_2("<ZALVERIX4ScheduleUD >", "</CurAllowBalCFNY>");
                }
                else
                {
                    edfunGeneral_2("<ZALVERIX3ScheduleUD >", "</CurAllowBalCFNY>");
                }

                edfunGeneral_2_SI("<ScheduleUD>", "</ScheduleUD>");
                edfunGeneral_2("<TotBFUDepritAmt>", "</TotalBalCFNY>");
                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
                {
                    edfunGeneral_1("</ZALVERIX4ScheduleUD>");
                }
                else
                {
                    edfunGeneral_1("</ZALVERIX3ScheduleUD>");
                }
            }

            // ICDS runs only from 2016, after UD and before the 10A schedules.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2016)
            {
                ICDS();
            }

            // Schedule10A passes five zone tags to edfunGeneral_10 before its total and closing
            // tags. 10AA, 10B and 10BA each pass one tag.
            edfunGeneral_1("<Schedule10A >");
            edfunGeneral_10("<DeductSTP>", "</DeductSTP>");
            edfunGeneral_10("<DeductEHTP>", "</DeductEHTP>");
            edfunGeneral_10("<DeductFTZ>", "</DeductFTZ>");
            edfunGeneral_10("<DeductEPZ>", "</DeductEPZ>");
            edfunGeneral_10("<DeductSEZ>", "</DeductSEZ>");
            edfunGeneral_1("</TotalDedUs10A>");
            edfunGeneral_1("</Schedule10A>");

            edfunGeneral_1("<Schedule10AA >");
            edfunGeneral_10("<DeductSEZ>", "</DeductSEZ>");
            edfunGeneral_1("</Schedule10AA>");

            edfunGeneral_1("<Schedule10B >");
            edfunGeneral_10("<DeductEOU>", "</DeductEOU>");
            edfunGeneral_1("</Schedule10B>");

            edfunGeneral_1("<Schedule10BA >");
            edfunGeneral_10("<DeductHandWoodArt>", "</DeductHandWoodArt>");
            edfunGeneral_1("</Schedule10BA>");

            // Before 2012 two flags choose the handler for each 50% donation group. For example,
            // FLG_NO_50 true with FLG_50 false sends NoApprReqd to edfunGeneral_80 and ApprReqd to
            // a plain edfunGeneral_2 span.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2012)
            {
                edfunGeneral_1("<Schedule80G >");
                edfunGeneral_80("<Don100Percent>", "</Don100Percent>");
                if (mdMain.FLG_NO_50)
                {
                    edfunGeneral_80("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>");
                }
                else
                {
                    edfunGeneral_2("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>");
                }
                if (mdMain.FLG_50)
                {
                    edfunGeneral_80_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>");
                }
                else
                {
                    edfunGeneral_2("<Don50PercentApprReqd>", "</Don50PercentApprReqd>");
                }
                edfunGeneral_1("</TotalDonationsUs80G>");
                edfunGeneral_1("</Schedule80G>");
            }
            else
            {
                // From 2012 all four donation groups use edfunGeneral_80_2012, and the two total
                // tags swap order at 2018: TotalEligibleDonationsUs80G comes first before 2018 and
                // second from 2018.
                edfunGeneral_1("<Schedule80G");
                edfunGeneral_80_2012("<Don100Percent>", "</Don100Percent>");
                edfunGeneral_80_2012("<Don50PercentNoApprReqd>", "</Don50PercentNoApprReqd>");
                edfunGeneral_80_2012("<Don100PercentApprReqd>", "</Don100PercentApprReqd>");
                edfunGeneral_80_2012("<Don50PercentApprReqd>", "</Don50PercentApprReqd>");

                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2018)
                {
                    edfunGeneral_1("<TotalEligibleDonationsUs80G>");
                    edfunGeneral_1("<TotalDonationsUs80G>");
                }
                else
                {
                    edfunGeneral_1("<TotalDonationsUs80G>");
                    edfunGeneral_1("<TotalEligibleDonationsUs80G>");
                }
                edfunGeneral_1("</Schedule80G>");
            }
            // Both branches are followed by the DeductInNorthEast span and the </TotSchedule80_IC>
            // and </Schedule80_IC> tags, so those three calls apply to every year.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_2("<Schedule80_IA >", "</Schedule80_IA>");
                edfunGeneral_2("<Schedule80_IB >", "</Schedule80_IB>");
                edfunGeneral_2("<Schedule80_IC >", "</DeductInUttaranchal>");
            }
            else
            {
                Schedule80IA_2014();
                Schedule80IB_2014();
                Schedule80IC_2014();
            }
            edfunGeneral_2("<DeductInNorthEast>", "</DeductInNorthEast>");
            edfunGeneral_1("</TotSchedule80_IC>");
            edfunGeneral_1("</Schedule80_IC>");

            // Before 2014 Chapter VI-A is split into several spans, with 2013 adding separate
            // Section80ID and Section80JJA tags and a span from Section80CCG to Section80TTA. From
            // 2014 one span covers the whole schedule.
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_2("<ScheduleVIA >", "</Section80GGC>");
                edfunGeneral_2("<Section80U>", "</Section80QQB>");
                if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2013)
                {
                    edfunGeneral_2("<Section80IA>", "</Section80IC>");
                    edfunGeneral_1("<Section80ID>");
                    edfunGeneral_1("<Section80JJA>");
                    edfunGeneral_2("<Section80CCG>", "</Section80TTA>");
                }
                else
                {
                    edfunGeneral_2("<Section80IA>", "</Section80JJA>");
                }
                edfunGeneral_2("<TotalChapVIADeductions>", "</ScheduleVIA>");
            }
            else
            {
                edfunGeneral_2("<ScheduleVIA >", "</ScheduleVIA>");
            }

            // GenAMT runs from 2013, after ScheduleVIA and before ScheduleSTTR.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2013)
            {
                GenAMT();
            }

            edfunGeneral_1("<ScheduleSTTR >");
            edfunGeneral_2("<IncChrgSTT>", "</IncChrgSTT>");
            edfunGeneral_2("<TaxPaySTTAvgRate>", "</RebateUs88E>");
            edfunGeneral_1("</ScheduleSTTR>");

            edfunGeneral_2("<ScheduleSPI >", "</ScheduleSPI>");
            edfunGeneral_1("<ScheduleSI >");
            edfunGeneral_2_SI("<SplCodeRateTax>", "</SplCodeRateTax>");

            edfunGeneral_1("</TotSplRateIncTax>");
            edfunGeneral_1("</ScheduleSI>");

            edfunGeneral_1("<ScheduleIF >");
            // edfunGeneral_2Last is used only for PartnerFirmDetails.
            edfunGeneral_2Last("<PartnerFirmDetails>", "</PartnerFirmDetails>");
            edfunGeneral_2("<TotalProfitShareAmt>", "</TotalFirmCapBalOn31Mar>");
            edfunGeneral_1("</ScheduleIF>");

            edfunGeneral_2("<ScheduleEI >", "</ScheduleEI>");

            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2011)
            {
                edfunGeneral_2("<ScheduleAIR >", "</ScheduleAIR>");
            }

            edfunGeneral_1("<ScheduleIT >");
            edfunGeneral_IT("<TaxPayment>", "</TaxPayment>");

            // The total is added only when the year is 2015 or later and the mdMain total is above
            // zero. For example, TAXPay_2015 of 0 leaves ScheduleIT with no TotalTaxPayments
            // element. The same rule covers the TDS1, TDS2 and TCS totals below.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 && mdMain.TAXPay_2015 > 0)
                ADDSTR("<TotalTaxPayments>" + Conversions.ToString(mdMain.TAXPay_2015) + "</TotalTaxPayments>");

            edfunGeneral_1("</ScheduleIT>");

            edfunGeneral_1("<ScheduleTDS1 >");
            edfunGeneral_TDS1("<TDSonSalary>", "</TDSonSalary>");

            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 && mdMain.TDSONSAL_2015 > 0)
                ADDSTR("<TotalTDSonSalaries>" + Conversions.ToString(mdMain.TDSONSAL_2015) + "</TotalTDSonSalaries>");
            edfunGeneral_1("</ScheduleTDS1>");

            edfunGeneral_1("<ScheduleTDS2 >");
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_TDS2("<TDSonOthThanSal>", "</TDSonOthThanSal>");
            }
            else
            {
                // From 2014 TDS2 uses edfunGeneral_TDS2_2014 with 1. The same method serves TDS3
                // below with 2.
                edfunGeneral_TDS2_2014("<TDSonOthThanSal>", "</TDSonOthThanSal>", 1);
            }
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 && mdMain.TDSOTHSAL_2015 > 0)
                ADDSTR("<TotalTDSonOthThanSals>" + Conversions.ToString(mdMain.TDSOTHSAL_2015) + "</TotalTDSonOthThanSals>");
            edfunGeneral_1("</ScheduleTDS2>");

            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2014)
            {
                edfunGeneral_1("<ScheduleTDS3 >");
                edfunGeneral_TDS2_2014("<TDS3onOthThanSal>", "</TDS3onOthThanSal>", 2);
                // This total is also written when TempT3 is true, even if TDS3OTHSAL_2015 is not
                // positive. In that case the value is written as it stands.
                if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 && (mdMain.TDS3OTHSAL_2015 > 0 || mdMain.TempT3))
                    ADDSTR("<TotalTDS3OnOthThanSal>" + Conversions.ToString(mdMain.TDS3OTHSAL_2015) + "</TotalTDS3OnOthThanSal>");
                edfunGeneral_1("</ScheduleTDS3>");
            }

            edfunGeneral_1("<ScheduleTCS >");
            if (Val(Mid(mdMain.GlYear, 1, 4)) < 2014)
            {
                edfunGeneral_TCS("<TCS>", "</TCS>");
            }
            else
            {
                edfunGeneral_TCS2014("<TCS>", "</TCS>");
            }
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015 && mdMain.TCS_2015 > 0)
                ADDSTR("<TotalSchTCS>" + Conversions.ToString(mdMain.TCS_2015) + "</TotalSchTCS>");

            edfunGeneral_1("</ScheduleTCS>");

            // From 2012 the tail holds FSI, TR1, FA and the asset and liability calls, then the
            // form tag and </ZALVERIX>. For 2012 TR1 is one span. From 2013 it is built from
            // ScheduleTR rows and eight single tags, and from 2014 the FSI part comes from
            // ScheduleFSI_2014_Details.
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                if (Val(Mid(mdMain.GlYear, 1, 4)) < 2013)
                {
                    edfunGeneral_2("<ScheduleTR1 >", "</ScheduleTR1>");
                }
                else
                {
                    if (Val(Mid(mdMain.GlYear, 1, 4)) == 2013)
                    {
                        edfunGeneral_1("<ZALVERIXScheduleFSI >");
                        edfunGeneral_2_SI("<ScheduleFSI>", "</ScheduleFSI>");
                        edfunGeneral_1("<TotalIncomeOutIndia>");
                        edfunGeneral_1("<TotalIncomeOutIndiaDTAA>");
                        edfunGeneral_1("<TotalIncomeOutIndiaWoDTAA>");
                        edfunGeneral_1("</ZALVERIXScheduleFSI>");
                    }
                    else
                    {
                        ScheduleFSI_2014_Details(ref ds);

                    }

                    edfunGeneral_1("<ScheduleTR1 >");
                    edfunGeneral_2_SI("<ScheduleTR>", "</ScheduleTR>");

                    edfunGeneral_1("<TotalTaxPaidOutsideIndia>");
                    edfunGeneral_1("<TotalTaxReliefOutsideIndia>");
                    edfunGeneral_1("<TaxReliefOutsideIndiaDTAA>");
                    edfunGeneral_1("<TaxReliefOutsideIndiaNotDTAA>");
                    edfunGeneral_1("<TaxPaidOutsideIndiaDTAA>");
                    edfunGeneral_1("<TaxPaidOutsideIndiaNotDTAA>");
                    edfunGeneral_1("<TaxPaidOutsideIndFlg>");
                    edfunGeneral_1("</ScheduleTR1>");
                }

                edfunGeneral_2("<ScheduleFA >", "</ScheduleFA>");

                // 2012 gets neither GenAL call. 2013–2016 get GenAL, and 2017 on get GenAL17
                // followed by GenGST.
                if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2013 && Val(Mid(mdMain.GlYear, 1, 4)) < 2017)
                {
                    GenAL();
                }
                else if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2017)
                {
                    GenAL17();

                    GenGST();
                }

                // The form element is named ZALVERIX3 from 2017 and ZALVERIX4 before that, which matches the
                // BP and UD schedule names.
                if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2017)
                {
                    edfunGeneral_1("</ZALVERIX3>");
                }
                else
                {
                    edfunGeneral_1("</ZALVERIX4>");
                }
                // The extra true argument is passed only on the call that writes </ZALVERIX>, the last
                // tag of the file.
                edfunGeneral_1("</ZALVERIX>", true);
            }
            else
            {
                // Before 2012 a single span closes both the form element and </ZALVERIX>, again
                // with the true argument.
                edfunGeneral_2("</ZALVERIX4>", "</ZALVERIX>", true);
            }

            // CorrTrading runs for every year after the closing tag calls. NoBooks_2018 follows it
            // only from 2018.
            CorrTrading();

            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2018)
            {
                NoBooks_2018();
            }

            // These are exact string tests. Any GlYear not listed, such as "2014-15" or "2019-20",
            // falls through to edfunGeneral_ZALVERIX_2014.
            if (mdMain.GlYear == "2007-08")
            {
                edfunGeneral_ZALVERIX();
            }
            else if (mdMain.GlYear == "2008-09")
            {
                edfunGeneral_ZALVERIX_2008();
            }
            else if (mdMain.GlYear == "2009-10")
            {
                edfunGeneral_ZALVERIX_2009();
            }
            else if (mdMain.GlYear == "2010-11")
            {
                edfunGeneral_ZALVERIX_2010();
            }
            else if (mdMain.GlYear == "2011-12")
            {
                edfunGeneral_ZALVERIX_2011();
            }
            else if (mdMain.GlYear == "2012-13")
            {
                edfunGeneral_ZALVERIX_2012();
            }
            else if (mdMain.GlYear == "2013-14")
            {
                edfunGeneral_ZALVERIX_2013();
            }
            else
            {
                edfunGeneral_ZALVERIX_2014();
            }


            // edfunGeneral_ZALVERIX1 and then Remarks run for every year, after the year-specific
            // call and before the digest step.
            edfunGeneral_ZALVERIX1();
            Remarks();

            string mStr;

            // "-" matches the digest placeholder <ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>. If the signer
            // is missing or years before 2015 apply, the file keeps the placeholder.
            mStr = "-";
            if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2015)
            {
                FileInfo mFileInfo;
                // Process stays null until a Start call runs. Under the 2015 gate, the four
                // branches cover 2015, 2016, 2017 and 2018 onward, so one of them always runs.
                System.Diagnostics.Process Process = null;

                mFileInfo = new FileInfo(Application.StartupPath + "\\iTAX_ZALVERIX.exe");

                // When iTAX_ZALVERIX.exe is not beside the application, no digest is produced and the
                // user is asked to update.
                if (mFileInfo.Exists)
                {
                    // Each branch passes one argument string of three fields joined by '^': a
                    // year-specific leading number, ClientPath, and a year-specific trailing
                    // value. All years from 2018 share the last set.
                    if (Val(Mid(mdMain.GlYear, 1, 4)) == 2015)
                    {
                        Process = System.Diagnostics.Process.Start(Application.StartupPath + "\\iTAX_ZALVERIX.exe", "1526^" + ClientPath + "^YOUR_SIGNING_KEY_2015");
                    }
                    else if (Val(Mid(mdMain.GlYear, 1, 4)) == 2016)
                    {
                        Process = System.Diagnostics.Process.Start(Application.StartupPath + "\\iTAX_ZALVERIX.exe", "1961^" + ClientPath + "^YOUR_SIGNING_KEY_2016");
                    }
                    else if (Val(Mid(mdMain.GlYear, 1, 4)) == 2017)
                    {
                        Process = System.Diagnostics.Process.Start(Application.StartupPath + "\\iTAX_ZALVERIX.exe", "1624^" + ClientPath + "^YOUR_SIGNING_KEY_2017");
                    }

                    else if (Val(Mid(mdMain.GlYear, 1, 4)) >= 2018)
                    {
                        Process = System.Diagnostics.Process.Start(Application.StartupPath + "\\iTAX_ZALVERIX.exe", "1405^" + ClientPath + "^YOUR_SIGNING_KEY_2018");
                    }

                    // This loop polls HasExited with no wait and no timeout, so it keeps the CPU
                    // busy until the signer exits. The signer writes its result to TempZALVERIX.ini, so
                    // the file is read only after the process has ended.
                    while (true)
                    {
                        if (Process.HasExited)
                        {
                            // The result is read from TempZALVERIX.ini in the startup folder,
                            // under section "ZALVERIX". The key is ClientPath with every space
                            // removed, so "C:\My Returns\r.xml" looks up "C:\MyReturns\r.xml".
                            // Every "###1234###" in the value is then turned into "=", matched
                            // case-sensitively by vbBinaryCompare.
                            var mIni = new clsIniFile();
                            mIni.INIFileName = Application.StartupPath + "\\" + "TempZALVERIX" + ".ini";
                            mStr = Replace(Conversions.ToString(mIni.GetValue("ZALVERIX", Replace(ClientPath, " ", "", 1, -1, Constants.vbBinaryCompare))), "###1234###", "=", 1, -1, Constants.vbBinaryCompare);
                            mIni = null;
                            break;
                        }
                    }


                    // The file is copied line by line into ClientPath + "_Dup", with the digest
                    // placeholder replaced. FileMode.Create means any "_Dup" file left from an
                    // earlier run is emptied before the new contents are written.
                    fs = new FileStream(ClientPath, FileMode.Open);
                    FileStream newFS = new FileStream(ClientPath + "_Dup", FileMode.Create);

                    System.IO.StreamWriter sw = new System.IO.StreamWriter(newFS);
                    System.IO.StreamReader sr = new System.IO.StreamReader(fs);
                    string str2;
                    // Peek returns -1 at end of stream, so every line is copied. ReadLine drops
                    // each line ending and WriteLine adds Environment.NewLine, so the copy ends
                    // with a line break.
                    while (sr.Peek() > -1)
                    {
                        str2 = sr.ReadLine();
                        str2 = Replace(str2, "<ZALVERIXForm:Digest>-</ZALVERIXForm:Digest>", "<ZALVERIXForm:Digest>" + mStr + "</ZALVERIXForm:Digest>", 1, -1, Constants.vbBinaryCompare);
                        sw.WriteLine(str2);
                    }

                    // Closing the reader also closes fs, and closing the writer flushes and closes
                    // newFS. Both must be closed before CopyTo overwrites ClientPath and the
                    // temporary file is deleted.
                    sr.Close();
                    sw.Close();

                    // The copy overwrites ClientPath (the true argument allows this), and the
                    // temporary file is then deleted, so ClientPath ends up holding the text with
                    // the digest in place.
                    var file = new FileInfo(ClientPath + "_dup");

                    var OldFile = file.CopyTo(ClientPath, true);
                    file.Delete();
                }
                else
                {
                    Interaction.MsgBox("Please update the software to generate the return");
                }

            }

        }
    }
}

/*
 * Copies one client's income-from-other-sources figures from the database into child tables of the
 * passed DataSet. It reads the first ret_other row for mdMain.Glcode and, from 2013, the itemised
 * sources in ret_dep1. Each figure becomes a new row in the ScheduleOS, IncOthThanOwnRaceHorse,
 * IncChargblSplRateOS, OthersGrossDtls, Deductions and IncFromOwnHorse tables. The rows are linked
 * through the fixed ids 27 and 28. Which columns and tables get filled depends on the year taken
 * from the first four characters of mdMain.GlYear. All six tables must already exist in the
 * DataSet, because every table lookup is used without a null check.
 */
using System;
using System.Linq;
using System.Data;
using System.Windows.Forms;

using  Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ZALVERIX_2
{
    public partial class clsMain
    {
        public void ScheduleOS_Details(ref DataSet das)
        {
            // The freshly created table is discarded at once. If the DataSet has no table of that
            // name, the lookup yields null and the later NewRow call throws.
            DataTable dtblMap = new DataTable();
            dtblMap = das.Tables["ScheduleOS"];

            DataRow drowBS;
            DataTable dtblIncNoRH;
            dtblIncNoRH = new DataTable();
            dtblIncNoRH = das.Tables["IncOthThanOwnRaceHorse"];

            DataTable dtblDeductions;
            dtblDeductions = new DataTable();
            dtblDeductions = das.Tables["Deductions"];

            DataRow drowDeductions;

            DataTable dtblIncOwnRH;
            dtblIncOwnRH = new DataTable();
            dtblIncOwnRH = das.Tables["IncFromOwnHorse"];

            DataRow drowIncRH;

            DataTable dtblOthersGross;
            dtblOthersGross = new DataTable();
            dtblOthersGross = das.Tables["OthersGrossDtls"];

            DataTable dtblChargeableSpecRate;
            dtblChargeableSpecRate = new DataTable();
            dtblChargeableSpecRate = das.Tables["IncChargblSplRateOS"];

            DataRow drowSpecRateOS;


            ADODB.Recordset rsData = new ADODB.Recordset();
            rsData.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            ADODB.Recordset rsSub = new ADODB.Recordset();
            rsSub.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // Single quotes are doubled so the code can sit inside the quoted SQL literal, e.g.
            // A'B becomes A''B.
            string code = Strings.Trim(mdMain.Glcode).Replace("'", "''");

            // A client-side static cursor gives a usable RecordCount, which the next line relies
            // on.
            rsData.Open("select * from ret_other where code = '" + code + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsData.RecordCount > 0)
            {
                // Only the first matching record is read; any further rows for the same code are
                // ignored.
                rsData.MoveFirst();
                // The year is the leading four characters of GlYear, so "2014-15" gives 2014; Val
                // turns a non-numeric year into 0. The non-short-circuit OR builds the rows when
                // fig_new is non-zero or the year is 2012 or later.
                if (Conversion.Val(rsData.Fields["fig_new"].Value + "") != 0 | Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                {
                    drowBS = dtblMap.NewRow();

                    // Before 2014 the lottery amount is stored here; from 2014 it moves to the
                    // special-rate table instead.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                        drowBS["WinLottRacePuzz"] = Conversion.Val(rsData.Fields["fig_477"].Value + "");
                    drowBS["TotOthSrcNoRaceHorse"] = Conversion.Val(rsData.Fields["fig_new"].Value + "");

                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                    {
                        // A zero or negative fig_499 is stored as 0, so this column never holds a
                        // negative value.
                        if (Conversion.Val(rsData.Fields["fig_499"].Value + "") > 0)
                            drowBS["IncChargeable"] = Conversion.Val(rsData.Fields["fig_499"].Value + "");
                        else {
                            drowBS["IncChargeable"] = 0;
                        }
                    }
                    // Id 27 is the key that the IncOthThanOwnRaceHorse and IncFromOwnHorse rows
                    // point back to.
                    drowBS["ScheduleOS_Id"] = Conversion.Val("27");
                    drowBS["ZALVERIX2A_Id"] = Conversion.Val("1");
                    dtblMap.Rows.Add(drowBS);

                    // Node Inc Other than Race Horse
                    drowIncRH = dtblIncNoRH.NewRow();
                    drowIncRH["DividendGross"] = Conversion.Val(rsData.Fields["fig_460"].Value + "");
                    drowIncRH["InterestGross"] = Conversion.Val(rsData.Fields["fig_461"].Value + "");
                    drowIncRH["RentFromMachPlantBldgs"] = Conversion.Val(rsData.Fields["fig_462"].Value + "");

                    // From 2015 the other-sources gross also includes fig_O1, which is the same
                    // amount later stored as SecXIIOth.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                        drowIncRH["OthersGross"] = Conversion.Val(rsData.Fields["fig_464"].Value + "") + Conversion.Val(rsData.Fields["fig_O1"].Value + "");
                    else {
                        drowIncRH["OthersGross"] = Conversion.Val(rsData.Fields["fig_464"].Value + "");
                    }

                    drowIncRH["TotalOSGross"] = Conversion.Val(rsData.Fields["fig_470"].Value + "");
                    drowIncRH["BalanceNoRaceHorse"] = Conversion.Val(rsData.Fields["fig_473"].Value + "");


                    // The normal-rate gross removes the special-rate amounts from the total, e.g.
                    // 50000 - 10000 - 5000 = 35000. Before 2014 this column is left unset.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                        drowIncRH["GrossAmtChargblNormalRate"] = Conversion.Val(rsData.Fields["fig_470"].Value + "") - Conversion.Val(rsData.Fields["fig_477"].Value + "") - Conversion.Val(rsData.Fields["fig_o1"].Value + "");

                    // Id 28 is the key that the special-rate, source-detail and deduction rows
                    // refer to.
                    drowIncRH["IncOthThanOwnRaceHorse_Id"] = Conversion.Val("28");
                    drowIncRH["ScheduleOS_Id"] = Conversion.Val("27");


                    dtblIncNoRH.Rows.Add(drowIncRH);

                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                    {

                        // Node  Chargablr @ Special Rate
                        drowSpecRateOS = dtblChargeableSpecRate.NewRow();
                        drowSpecRateOS["WinningFrmLotteries"] = Conversion.Val(rsData.Fields["fig_477"].Value + "");
                        drowSpecRateOS["SecXIIOth"] = Conversion.Val(rsData.Fields["fig_o1"].Value + "");
                        // The total is the sum of the two amounts above, e.g. 10000 + 5000 =
                        // 15000.
                        drowSpecRateOS["TotalOSGrossChargblSplRate"] = Conversion.Val(rsData.Fields["fig_477"].Value + "") + Conversion.Val(rsData.Fields["fig_o1"].Value + "");
                        drowSpecRateOS["IncOthThanOwnRaceHorse_Id"] = Conversion.Val("28");

                        dtblChargeableSpecRate.Rows.Add(drowSpecRateOS);
                    }
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2013)
                    {
                        // Node  Source for IncOther
                        rsSub.Open("select * from ret_dep1 where code = '" + code + "' and d_type = 'OTHS1'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
                        if (rsSub.RecordCount > 0)
                        {
                            rsSub.MoveFirst();
                            while (!rsSub.EOF)
                            {
                                DataRow drowIncOSSrc = dtblOthersGross.NewRow();
                                drowIncOSSrc["SourceDescription"] = rsSub.Fields["name"].Value + "";
                                // The branches are checked in order, with case-sensitive matches
                                // on the name. The lottery name maps to "5BB" in every year.
                                // "Undisclosed Source" maps to "5BBE" only from 2015. From 2014
                                // any other name becomes "Others", with the real name kept in
                                // OtherSourceDesc. Before 2014 the raw name stays.
                                if (Operators.ConditionalCompareObjectEqual(rsSub.Fields["name"].Value + "", "Winnings from lotteries, crossword puzzles etc.", false))
                                    drowIncOSSrc["SourceDescription"] = "5BB";
                                else if (Conversions.ToBoolean(Operators.CompareObjectEqual(rsSub.Fields["name"].Value + "", "Undisclosed Source", false)) & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                                    drowIncOSSrc["SourceDescription"] = "5BBE";
                                else if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                                {
                                    drowIncOSSrc["SourceDescription"] = "Others";
                                    drowIncOSSrc["OtherSourceDesc"] = rsSub.Fields["name"].Value + "";
                                }
                                // Blank or non-numeric amounts become 0 through Val.
                                drowIncOSSrc["SourceAmount"] = Conversion.Val(rsSub.Fields["Fig_1"].Value + "");
                                drowIncOSSrc["IncOthThanOwnRaceHorse_Id"] = Conversion.Val("28");
                                dtblOthersGross.Rows.Add(drowIncOSSrc);

                                // Without this step EOF is never reached and the loop would not
                                // end.
                                rsSub.MoveNext();
                            }
                        }
                        rsSub.Close();
                    }

                    // Node Deductions
                    drowDeductions = dtblDeductions.NewRow();
                    // Exactly one deductions row is written per client, even when all three
                    // figures are zero.
                    drowDeductions["Expenses"] = Conversion.Val(rsData.Fields["fig_3010"].Value + "");
                    drowDeductions["Depreciation"] = Conversion.Val(rsData.Fields["fig_3015"].Value + "");
                    drowDeductions["TotDeductions"] = Conversion.Val(rsData.Fields["fig_3020"].Value + "");
                    drowDeductions["IncOthThanOwnRaceHorse_Id"] = Conversion.Val("28");
                    dtblDeductions.Rows.Add(drowDeductions);

                    // Node Inc From Own Race Horse
                    drowIncRH = dtblIncOwnRH.NewRow();
                    drowIncRH["Receipts"] = Conversion.Val(rsData.Fields["fig_474"].Value + "");
                    drowIncRH["DeductSec57"] = Conversion.Val(rsData.Fields["fig_475"].Value + "");
                    drowIncRH["BalanceOwnRaceHorse"] = Conversion.Val(rsData.Fields["fig_476"].Value + "");
                    drowIncRH["ScheduleOS_Id"] = Conversion.Val("27");
                    dtblIncOwnRH.Rows.Add(drowIncRH);
                }
            }
            // The main recordset is closed whether or not a matching record was found.
            rsData.Close();
            rsData = null;

        }
    }
}

/*
 * Fills the business-schedule and nature-of-business tables of a caller-supplied DataSet with rows
 * built from stored figures in ret_DEP1, plus efile for vehicle entries. The reads go through the
 * shared ADODB connection mdMain.con and are filtered by the trimmed code in mdMain.Glcode. The
 * four-digit year at the start of mdMain.GlYear decides which target columns each stored figure
 * lands in, so the same source field feeds different columns in different years. The DataSet must
 * already hold every named table and column. Child rows are tied to their parents through fixed
 * ids 102 and 902. ScheduleBP_Details also sets the shared mdMain.GLSalary for 2016 and later
 * years.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using ADODB;
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.Win32;

namespace ZALVERIX_4SJSON
{
    public partial class clsMain
    {
        /// <summary>
        /// Builds one row each for ScheduleBPForZALVERIX4S, PersumptiveInc44AD, PersumptiveInc44AE
        /// and NoBooksOfAccBS, plus PersumptiveInc44ADA from 2017, all from the first F4S record.
        /// When no F4S record exists, nothing is added, and the F4S18 record is never read.
        /// </summary>
        public void ScheduleBP_Details(ref DataSet das)
        {
            DataTable b = new DataTable();
            // The DataTableCollection indexer returns null for an unknown name, so a missing table
            // only fails later at NewRow.
            b = das.Tables["ScheduleBPForZALVERIX4S"];

            DataRow c;
            DataTable d = new DataTable();
            d = das.Tables["PersumptiveInc44AD"];

            DataRow e;
            DataTable f = new DataTable();
            f = das.Tables["PersumptiveInc44AE"];

            DataRow g;
            DataTable h = new DataTable();
            h = das.Tables["NoBooksOfAccBS"];

            DataRow i;
            // Client-side cursors make RecordCount return the real count rather than -1, which the
            // RecordCount > 0 tests below depend on.
            ADODB.Recordset j = new ADODB.RecordsetClass();
            j.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            ADODB.Recordset k = new ADODB.RecordsetClass();
            k.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            ADODB.Recordset l = new ADODB.RecordsetClass();
            l.CursorLocation = ADODB.CursorLocationEnum.adUseClient;


            // Doubling single quotes keeps a code such as A'B inside the SQL literal as A''B.
            j.Open("select * from ret_DEP1 where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' AND D_TYPE='F4S'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);

            k.Open("select * from ret_DEP1 where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' AND D_TYPE='F4S18'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);



            if (j.RecordCount > 0)
            {
                c = b.NewRow();
                // Conversion.Val("102") gives the double 102. Every child row below carries this
                // same id to link back to this schedule row.
                c["ScheduleBPForZALVERIX4S_ID"] = Conversion.Val("102");
                c["ZALVERIX4S_Id"] = Conversion.Val("1");

                // Mid takes the first four characters, so "2016-17" gives 2016, and text that is
                // not numeric gives 0 and falls in this branch. Before 2017 the income is
                // FIG_2+FIG_3+FIG_4-FIG_10, for example 100+50+30-20=160. ConcatenateObject with
                // "" turns a null field into "" so that Val yields 0.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2017)
                    c["IncChargeableUnderBus"] = (Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_2"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, ""))) - (Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_10"].Value, "")));
                b.Rows.Add(c);

                e = d.NewRow();
                e["ScheduleBPForZALVERIX4S_ID"] = Conversion.Val("102");
                // From 2017 turnover is split into bank and other-mode amounts, and the name and
                // city columns are read as numbers. Earlier years write only the single FIG_1
                // turnover.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2017)
                {
                    e["GrsTrnOverBank"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_12"].Value, ""));
                    e["GrsTrnOverAnyOthMode"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_11"].Value, ""));
                    e["PersumptiveInc44AD6Per"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["name"].Value, ""));
                    e["PersumptiveInc44AD8Per"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["city"].Value, ""));
                }
                else
                {
                    e["GrsTrnOverOrReceipt"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_1"].Value, ""));
                }

                e["TotPersumptiveInc44AD"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_2"].Value, ""));

                d.Rows.Add(e);

                g = f.NewRow();
                g["ScheduleBPForZALVERIX4S_ID"] = Conversion.Val("102");
                // The split by vehicle kind is written only before 2015.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2015)
                {
                    g["PersumptiveIncHeavyVehicle"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, ""));
                    g["PersumptiveIncOtherVehicle"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, ""));
                }

                // This FIG_3+FIG_4 default is kept unless the 2019 branch finds VEHTN rows and
                // replaces it.
                g["TotPersumInc44AE"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, ""));

                // For exactly 2016 the total includes FIG_2 as well, and GLSalary takes FIG_10.
                // Before 2016 GLSalary keeps whatever value it already had.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2016)
                {
                    g["TotalPersumptiveInc"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_2"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, ""));
                    mdMain.GLSalary = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_10"].Value, ""));
                }

                // For 2017 and 2018, FIG_3=50, FIG_4=30 and FIG_10=20 give a total of 60. With
                // FIG_2=100 and grp=40, the chargeable income is 100+50+30-20+40=200.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2017 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                {
                    g["TotalPersumptiveInc"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, "")) - Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_10"].Value, ""));
                    mdMain.GLSalary = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_10"].Value, ""));

                    g["IncChargeableUnderBus"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_2"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, "")) - Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_10"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["grp"].Value, ""));

                }


                else if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                {
                    // This total is provisional, because the block below always overwrites it for
                    // these years. GLSalary is set here first since that block subtracts it.
                    g["TotalPersumptiveInc"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_4"].Value, ""));
                    mdMain.GLSalary = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_10"].Value, ""));

                    // Holds only FIG_2+grp for now, and the presumptive total is added further
                    // down.
                    g["IncChargeableUnderBus"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_2"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["grp"].Value, ""));
                }

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                {
                    // Every VEHTN row for the same code contributes its txt5 amount to the vehicle
                    // total.
                    l.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' AND TYPE='VEHTN'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
                    if (l.RecordCount > 0)
                    {
                        l.MoveFirst();
                        // Resetting to 0 drops the FIG_3+FIG_4 default so that only the txt5
                        // amounts are summed, for example 10+25=35.
                        g["TotPersumInc44AE"] = 0;
                        while (!l.EOF)
                        {
                            // The running total is read back from the row as an object, so it
                            // passes through the same concat-and-Val conversion.
                            g["TotPersumInc44AE"] =Conversion.Val( Operators.ConcatenateObject(g["TotPersumInc44AE"], "")) +Conversion.Val(Operators.ConcatenateObject(l.Fields["txt5"].Value, "") );
                            l.MoveNext();
                        }                           
                    }
                    // l is opened only in this branch, so it is closed here, whether or not rows
                    // were found.
                    l.Close();
                    // Subtracts the FIG_10 value held in GLSalary. A vehicle sum of 35 with
                    // FIG_10=20 gives 15. With no VEHTN rows, the FIG_3+FIG_4 default is used
                    // instead.
                    g["TotalPersumptiveInc"] = Operators.SubtractObject(g["TotPersumInc44AE"], mdMain.GLSalary);
                    // Continuing the example, FIG_2=100 and grp=40 give 140+15=155.
                    g["IncChargeableUnderBus"] = Conversion.Val(Operators.ConcatenateObject(g["IncChargeableUnderBus"], "")) + Conversion.Val(Operators.ConcatenateObject(g["TotalPersumptiveInc"], ""));
                }
                f.Rows.Add(g);

                i = h.NewRow();
                i["ScheduleBPForZALVERIX4S_ID"] = Conversion.Val("102");
                // Before 2018 only four summary amounts are written. From 2018 the full
                // balance-sheet layout is zero-filled and then completed from F4S data.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2018)
                {
                    i["TotSundryDbtAmt"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_5"].Value, ""));
                    i["TotSundryCrdAmt"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_6"].Value, ""));
                    i["TotStkInTradAmt"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_7"].Value, ""));
                    i["CashBalAmt"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_8"].Value, ""));
                }
                else
                {

                    i["PartnerMemberOwnCapital"] = 0;
                    i["SecuredLoans"] =0; ;
                    i["UnSecuredLoans"] = 0;
                    i["Advances"] = 0;
                    i["SundryCreditors"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_6"].Value, ""));
                    i["OthrCurrLiab"] = 0;
                    // Without an F4S18 record, total liabilities equal sundry creditors and total
                    // assets are inventory plus debtors plus cash.
                    i["TotCapLiabilities"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_6"].Value, ""));
                    i["FixedAssets"] = 0;
                    i["Inventories"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_7"].Value, ""));
                    i["SundryDebtors"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_5"].Value, ""));
                    i["BalWithBanks"] = 0;
                    i["CashInHand"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_8"].Value, ""));
                    i["LoansAndAdvances"] = 0;
                    i["OtherAssets"] = 0;
                    i["TotalAssets"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_7"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_5"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_8"].Value, ""));

                    // k is read only here, after its own RecordCount check, because j having rows
                    // does not guarantee an F4S18 record.
                    if (k.RecordCount > 0)
                    {
                        i["PartnerMemberOwnCapital"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_1"].Value, ""));
                        i["SecuredLoans"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_2"].Value, ""));
                        i["UnSecuredLoans"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_3"].Value, ""));
                        i["Advances"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_4"].Value, ""));
                        i["OthrCurrLiab"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_5"].Value, ""));
                        // Liabilities add k FIG_1 to FIG_5 to sundry creditors. With FIG_6=40 and
                        // k figures 10, 20, 5, 0 and 5, the total is 80.
                        i["TotCapLiabilities"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_6"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_1"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_2"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_3"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_4"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_5"].Value, ""));
                        i["FixedAssets"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_6"].Value, ""));
                        i["BalWithBanks"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_7"].Value, ""));
                        i["LoansAndAdvances"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_8"].Value, ""));
                        i["OtherAssets"] = Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_9"].Value, ""));
                        // Assets add k FIG_6 to FIG_9 to the inventory, debtors and cash taken
                        // from the F4S record.
                        i["TotalAssets"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_7"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_5"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(j.Fields["FIG_8"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_6"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_7"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_8"].Value, "")) + Conversion.Val(Operators.ConcatenateObject(k.Fields["FIG_9"].Value, ""));
                    }

                }
                h.Rows.Add(i);
                // From 2017 grp is also added into the chargeable income above, so the same figure
                // appears in both tables.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2017)
                {
                    DataTable z = new DataTable();
                    z = das.Tables["PersumptiveInc44ADA"];

                    DataRow aa = z.NewRow();
                    aa["ScheduleBPForZALVERIX4S_ID"] = Conversion.Val("102");
                    aa["GrsReceipt"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["descr"].Value, ""));
                    aa["TotPersumptiveInc44ADA"] = Conversion.Val(Operators.ConcatenateObject(j.Fields["grp"].Value, ""));
                    z.Rows.Add(aa);
                }
            }
            // j and k are always opened, so both are closed here even when j returned no rows.
            k.Close();
            k = null;
            j.Close();
            j = null;
        }

        /// <summary>
        /// Adds one NatOfBus parent row with id 902 when any NAT rows exist. It then walks those
        /// rows in SLNO order and adds a child row for each row with a non-blank FIG_1. From 2016
        /// the children go to NatureOfBusiness with a trade name. Earlier years use Business rows
        /// plus matching Trade rows that share a numbered Business_Id.
        /// </summary>
        public void ScheduleNAT_Details(ref DataSet das)
        {
            DataTable b = new DataTable();
            b = das.Tables["NatOfBus"];

            DataRow c;
            DataTable d = new DataTable();
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2016)
                d = das.Tables["NatureOfBusiness"];
            else
            {
                d = das.Tables["Business"];

            }

            DataRow e;
            DataTable f = new DataTable();
            f = das.Tables["Trade"];

            DataRow g;

            // Numbering starts at 903 and advances only for rows that were kept, so the kept rows
            // get consecutive ids, for example 903 and 904, even when a blank row sits between
            // them.
            double GLBC = 903;
            ADODB.Recordset h = new ADODB.RecordsetClass();
            h.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            h.Open("select * from ret_DEP1 where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' AND D_TYPE='NAT' ORDER BY SLNO", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);

            if (h.RecordCount > 0)
            {
                h.MoveFirst();
                c = b.NewRow();

                c["NatOfBus_Id"] = Conversion.Val("902");
                c["ZALVERIX4S_Id"] = Conversion.Val("1");

                b.Rows.Add(c);

                while (!(h.EOF == true))
                {

                    // A binary comparison against "" skips rows whose trimmed FIG_1 is empty or
                    // null.
                    if (Operators.CompareString(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(h.Fields["FIG_1"].Value, ""))), "", false) != 0)
                    {

                        e = d.NewRow();

                        // The code is stored as the concatenated text, not through Val as the
                        // amounts are.
                        e["Code"] = Operators.ConcatenateObject(h.Fields["FIG_1"].Value, "");

                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2016)
                        {
                            e["TradeName1"] = Operators.ConcatenateObject(h.Fields["DESCR"].Value, "");
                        }
                        else
                        {
                            e["Business_Id"] = Conversion.Val(GLBC);
                        }
                        e["NatOfBus_Id"] = Conversion.Val("902");
                        d.Rows.Add(e);

                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2016)
                        {
                            g = f.NewRow();
                            g["TradeName"] = Operators.ConcatenateObject(h.Fields["DESCR"].Value, "");

                            // Inside this branch the year is below 2016, so the else path runs and
                            // the Trade row receives the same Business_Id as the Business row just
                            // added.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2016)
                            {
                            }
                            else
                            {
                                g["Business_Id"] = Conversion.Val(GLBC);
                            }

                            f.Rows.Add(g);
                        }
                        // Incremented after both rows use the current value, so each Business and
                        // Trade pair shares one id.
                        GLBC = GLBC + 1;
                    }
                    h.MoveNext();
                }
            }
            // h is closed even when no NAT rows were returned.
            h.Close();
            h = null;
        }
    }
}

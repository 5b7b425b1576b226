/*
 * Builds income-tax schedule rows in the passed DataSet for the client in mdMain.Glcode, using
 * ADODB recordsets read over mdMain.con. Each method opens a client-side static recordset filtered
 * on the trimmed client code, with single quotes doubled. It then adds a parent schedule row and
 * any child rows, linked to it by a shared fixed Id value. Which columns get filled depends on the
 * year taken from the first four characters of mdMain.GlYear. Two methods also write shared state:
 * ScheduleEI_Details may set mdMain.GLExOth, and the tax-payment path from 2011 on rebuilds
 * mdMain.TAXPay_2015.
 */
using System;
using System.Data;
using ADODB;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows.Forms;

namespace ZALVERIX_4
{
    public partial class clsMain
    {
        /// <summary>
        /// Fills one ScheduleIF totals row and one PartnerFirmDetails row per named firm. If the
        /// client has no firm rows, it returns before anything is added to either table. It makes
        /// two passes over the same recordset: the first sums the amounts and the second writes the
        /// detail rows.
        /// </summary>
        public void ScheduleIF_Details(ref DataSet das)
        {
            var tblFirm = new DataTable();
            var dr = default(DataRow);
            var RS = new Recordset();
            RS.CursorLocation = CursorLocationEnum.adUseClient;
            // Rows with an empty firm name are excluded, and ordering by srno fixes the order of
            // the detail rows.
            RS.Open("select * from zalverix_firm where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and name_f <> '' order by srno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
            var tbl = default(DataTable);
            var drP = default(DataRow);
            double TPS, TCBO;
            if (RS.RecordCount == 0)
                return;
            tbl = new DataTable();
            tbl = das.Tables["ScheduleIF"];
            tblFirm = new DataTable();
            tblFirm = das.Tables["PartnerFirmDetails"];
            drP = tbl.NewRow();
            TPS = 0d;
            TCBO = 0d;
            RS.MoveFirst();
            // A null field concatenated with "" becomes "", and Val of that is 0, so blank amounts
            // add nothing. For example, amt_pro values of 1500.5 and 2499.5 give TPS = 4000.
            while (!RS.EOF)
            {
                TPS = TPS + Conversion.Val(Operators.ConcatenateObject(RS.Fields["amt_pro"].Value, ""));
                TCBO = TCBO + Conversion.Val(Operators.ConcatenateObject(RS.Fields["amt_cap"].Value, ""));
                RS.MoveNext();
            }

            // The totals go through a string and back through Val before being stored as numbers.
            drP["TotalProfitShareAmt"] = Conversion.Val(Conversions.ToString(TPS) + "");
            drP["TotalFirmCapBalOn31Mar"] = Conversion.Val(Conversions.ToString(TCBO) + "");
            // 416 is the key that each PartnerFirmDetails row below repeats, which ties the firms
            // to this totals row.
            drP["ScheduleIF_Id"] = Conversion.Val("416");
            drP[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
            tbl.Rows.Add(drP);
            // Rewinds to the start, because the summing loop left the cursor at EOF.
            RS.MoveFirst();
            while (!RS.EOF)
            {
                // Repeats the name check made in the query, so a row whose name is empty is still
                // skipped here.
                if (ObjectType.ObjTst(Operators.ConcatenateObject(RS.Fields["name_f"].Value, ""), "", false) != 0)
                {
                    dr = tblFirm.NewRow();
                    dr["FirmName"] = Operators.ConcatenateObject(RS.Fields["name_f"].Value, "");
                    dr["FirmPAN"] = Operators.ConcatenateObject(RS.Fields["pan"].Value, "");
                    dr["ProfitSharePercent"] = Conversion.Val(Operators.ConcatenateObject(RS.Fields["per_share"].Value, ""));
                    dr["ProfitShareAmt"] = Conversion.Val(Operators.ConcatenateObject(RS.Fields["amt_pro"].Value, ""));
                    dr["FirmCapBalOn31Mar"] = Conversion.Val(Conversion.Val(Conversions.ToString(Operators.ConcatenateObject(RS.Fields["amt_cap"].Value, ""))));
                    // The year is the numeric value of the first four characters of GlYear. For
                    // "2016-17" that is 2016, so both the audit column and the Sec92E flag are
                    // written. For "2012-13" neither is written.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2013)
                        dr["IsLiabletoAudit"] = Operators.ConcatenateObject(RS.Fields["audit"].Value, "");
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2016)
                        dr["Sec92EFirmFlag"] = "N";
                    dr["ScheduleIF_Id"] = Conversion.Val("416");
                    tblFirm.Rows.Add(dr);
                }

                RS.MoveNext();
            }

            RS.Close();
            RS = null;
        }

        /// <summary>
        /// Adds at most one ScheduleEI row, built only from the first ret_misc record of the
        /// client.
        /// </summary>
        public void ScheduleEI_Details(ref DataSet das)
        {
            var rs123 = new Recordset();
            var tblR1 = new DataTable();
            tblR1 = das.Tables["ScheduleEI"];
            rs123 = new Recordset();
            rs123.CursorLocation = CursorLocationEnum.adUseClient;
            rs123.Open("select * from ret_misc where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
            var dr1 = default(DataRow);
            if (rs123.RecordCount > 0)
            {
                rs123.MoveFirst();
                // Fig_5520 holds the exempt-income total. When it is zero, no row is added, even
                // if the other figures are not zero.
                if (Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5520"].Value, "")) != 0d)
                {
                    dr1 = tblR1.NewRow();
                    dr1["InterestInc"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5501"].Value, ""));
                    dr1["DividendInc"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5502"].Value, ""));
                    // Columns are gated by year. LTCG is written only before 2019, agricultural
                    // receipt and expense from 2015 on, and firm/AOP profit share only before
                    // 2016.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                        dr1["LTCGWhereSTTPaid"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5503"].Value, ""));
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                    {
                        dr1["GrossAgriRecpt"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["num_10b_8"].Value, ""));
                        dr1["ExpIncAgri"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["num_10ba_8"].Value, ""));
                    }

                    dr1["NetAgriIncOrOthrIncRule7"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5505"].Value, ""));
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2016)
                        dr1["ShareOfProfitFirmAOP"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_aop"].Value, ""));
                    // GLExOth is changed only when Fig_5504 is positive and the year is 2018 or
                    // later; in every other case it keeps whatever value it already had. The
                    // single & evaluates both conditions.
                    if (Conversion.Val(Conversion.Val(Conversions.ToString(Operators.ConcatenateObject(rs123.Fields["Fig_5504"].Value, "")))) > 0d & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                        mdMain.GLExOth = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5504"].Value, ""));
                    dr1["Others"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5504"].Value, ""));
                    dr1["TotalExemptInc"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["Fig_5520"].Value, ""));
                    dr1[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                    tblR1.Rows.Add(dr1);
                }
            }

            rs123.Close();
            rs123 = null;
        }

        /// <summary>
        /// Always adds one ScheduleAIR parent row with Id 51 and one AIRInfo child row, even when
        /// the client has no ret_air record.
        /// </summary>
        public void ScheduleAIR_Details(ref DataSet das)
        {
            var tbl = new DataTable();
            var dr = default(DataRow);
            var rs123 = default(Recordset);
            var tblA = new DataTable();
            tblA = das.Tables["ScheduleAIR"];
            tbl = new DataTable();
            tbl = das.Tables["AIRInfo"];
            var dr1 = tblA.NewRow();
            dr1["ScheduleAIR_Id"] = Conversion.Val("51");
            dr1[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
            tblA.Rows.Add(dr1);
            // All eight codes start at 0, so a missing ret_air record still gives a full row of
            // zeros.
            dr = tbl.NewRow();
            dr["Code001"] = Conversion.Val("0");
            dr["Code002"] = Conversion.Val("0");
            dr["Code003"] = Conversion.Val("0");
            dr["Code004"] = Conversion.Val("0");
            dr["Code005"] = Conversion.Val("0");
            dr["Code006"] = Conversion.Val("0");
            dr["Code007"] = Conversion.Val("0");
            dr["Code008"] = Conversion.Val("0");
            rs123 = new Recordset();
            rs123.CursorLocation = CursorLocationEnum.adUseClient;
            rs123.Open("select * from ret_air where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
            // Only the first matching record is read. Any further records for the same code are
            // ignored.
            if (rs123.RecordCount > 0)
            {
                rs123.MoveFirst();
                dr["Code001"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_001"].Value, ""));
                dr["Code002"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_002"].Value, ""));
                dr["Code003"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_003"].Value, ""));
                dr["Code004"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_004"].Value, ""));
                dr["Code005"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_005"].Value, ""));
                dr["Code006"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_006"].Value, ""));
                dr["Code007"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_007"].Value, ""));
                dr["Code008"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["fig_008"].Value, ""));
            }

            rs123.Close();
            rs123 = null;
            // The child row takes the parent's Id 51 before it is added to the table.
            dr["ScheduleAIR_Id"] = Conversion.Val("51");
            tbl.Rows.Add(dr);
        }

        /// <summary>
        /// Layout used from 2011 on. It adds one ScheduleIT row with Id 52 and one TaxPayment row
        /// per advance or self-assessment tax record that has a BSR code.
        /// </summary>
        public void ScheduleIT_Details1(ref DataSet das)
        {
            // Reset before summing, so each call recomputes the total instead of adding to an
            // earlier call's total.
            mdMain.TAXPay_2015 = 0d;
            var rs123 = new Recordset();
            var tblT6 = new DataTable();
            var dr6 = default(DataRow);
            var tblT = new DataTable();
            tblT = das.Tables["ScheduleIT"];
            tblT6 = das.Tables["TaxPayment"];

            rs123 = new Recordset();
            rs123.CursorLocation = CursorLocationEnum.adUseClient;
            rs123.Open("select * from ret_taxes where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
            var dr = default(DataRow);
            if (rs123.RecordCount > 0)
            {
                rs123.MoveFirst();
                // Whether any rows are written depends on the BSR code of the first record in srno
                // order. If that one is empty, nothing is added, even when later records have
                // codes.
                if (ObjectType.ObjTst(Operators.ConcatenateObject(rs123.Fields["BSR_bank"].Value, ""), "", false) != 0)
                {
                    dr = tblT.NewRow();
                    dr["ScheduleIT_Id"] = Conversion.Val("52");
                    dr[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                    tblT.Rows.Add(dr);
                    while (!rs123.EOF)
                    {
                        // Records without a BSR code are skipped, so they add neither a row nor an
                        // amount.
                        if (ObjectType.ObjTst(Operators.ConcatenateObject(rs123.Fields["BSR_bank"].Value, ""), "", false) != 0)
                        {
                            dr6 = tblT6.NewRow();
                            dr6["BSRCode"] = Operators.ConcatenateObject(rs123.Fields["BSR_bank"].Value, "");
                            // The deposit date is passed to mdMain.MdaDate as text before it is
                            // stored.
                            dr6["DateDep"] = mdMain.MdaDate(Conversions.ToString(Operators.ConcatenateObject(rs123.Fields["date_dep"].Value, "")));
                            dr6["SrlNoOfChaln"] = Operators.ConcatenateObject(rs123.Fields["sno_chal"].Value, "");
                            dr6["Amt"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["bank_amt"].Value, ""));
                            // Runs in step with the row writes. For example, challans of 10000 and
                            // 5000 leave TAXPay_2015 at 15000.
                            mdMain.TAXPay_2015 += Conversion.Val(Operators.ConcatenateObject(rs123.Fields["bank_amt"].Value, ""));
                            dr6["ScheduleIT_Id"] = Conversion.Val("52");
                            tblT6.Rows.Add(dr6);
                        }

                        rs123.MoveNext();
                    }
                }
            }

            rs123.Close();
            rs123 = null;
        }

        /// <summary>
        /// Selects the tax-payment layout by year. From 2011 on it delegates to
        /// ScheduleIT_Details1. Before that it writes TaxPayment rows with their own Ids, plus
        /// matching NameOfBankAndBranch rows. The older path leaves mdMain.TAXPay_2015 unchanged.
        /// </summary>
        public void ScheduleIT_Details(ref DataSet das)
        {
            var tbl2 = default(DataTable);
            var dr2 = default(DataRow);
            var rs123 = default(Recordset);
            var tblT = default(DataTable);
            var dr = default(DataRow);
            double k;
            var tblT6 = default(DataTable);
            var dr6 = default(DataRow);
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2011)
                ScheduleIT_Details1(ref das);
            else
            {
                tblT = new DataTable();
                tblT = das.Tables["ScheduleIT"];
                tblT6 = new DataTable();
                tblT6 = das.Tables["TaxPayment"];
                tbl2 = new DataTable();
                tbl2 = das.Tables["NameOfBankAndBranch"];
                rs123 = new Recordset();
                rs123.CursorLocation = CursorLocationEnum.adUseClient;
                // TaxPayment Ids start at 53, one above the ScheduleIT Id of 52. The counter
                // advances only when a row is written, so three challans get 53, 54 and 55 with no
                // gaps from skipped records.
                k = 53d;
                rs123.Open("select * from ret_taxes where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and (d_type = 'ADVTAX' or d_type = 'SELFTAX') order by srno", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
                if (rs123.RecordCount > 0)
                {
                    rs123.MoveFirst();
                    // As in the newer layout, the first record's BSR code decides whether any rows
                    // are written.
                    if (ObjectType.ObjTst(Operators.ConcatenateObject(rs123.Fields["BSR_bank"].Value, ""), "", false) != 0)
                    {
                        dr = tblT.NewRow();
                        dr["ScheduleIT_Id"] = Conversion.Val("52");
                        dr[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                        tblT.Rows.Add(dr);
                        while (!rs123.EOF)
                        {
                            if (ObjectType.ObjTst(Operators.ConcatenateObject(rs123.Fields["BSR_bank"].Value, ""), "", false) != 0)
                            {
                                dr6 = tblT6.NewRow();
                                dr6["BSRCode"] = Operators.ConcatenateObject(rs123.Fields["BSR_bank"].Value, "");
                                dr6["DateDep"] = mdMain.MdaDate(Conversions.ToString(Operators.ConcatenateObject(rs123.Fields["date_dep"].Value, "")));
                                dr6["SrlNoOfChaln"] = Operators.ConcatenateObject(rs123.Fields["sno_chal"].Value, "");
                                dr6["Amt"] = Conversion.Val(Operators.ConcatenateObject(rs123.Fields["bank_amt"].Value, ""));
                                dr6["TaxPayment_Id"] = Conversion.Val(k);
                                dr6["ScheduleIT_Id"] = Conversion.Val("52");
                                tblT6.Rows.Add(dr6);
                                dr2 = tbl2.NewRow();
                                // The bank name is cut to its first 25 characters. It shares the
                                // counter value k with its TaxPayment row, which pairs the two
                                // rows.
                                dr2["NameOfBank"] = Strings.Mid(Conversions.ToString(Operators.ConcatenateObject(rs123.Fields["name_bank"].Value, "")), 1, 25);
                                dr2["TaxPayment_Id"] = Conversion.Val(k);
                                tbl2.Rows.Add(dr2);
                                k = k + 1d;
                            }

                            rs123.MoveNext();
                        }
                    }
                }

                rs123.Close();
                rs123 = null;
            }
        }
    }
}

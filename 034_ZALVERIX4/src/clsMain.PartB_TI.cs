/*
 * Reads one client's computed figures from the zalverix_1 table, plus split values from the efile
 * table, and adds them as new rows to the caller's DataSet tables PartB-TI, ProfBusGain, CapGain,
 * ShortTerm, LongTerm, IncFromOS and DeductionsUndSchVIADtl. The client comes from mdMain.Glcode,
 * and the year, taken from the first four characters of mdMain.GlYear, decides which columns get
 * filled. Both ADODB recordsets use mdMain.con. The recordset rs stays open for the whole method,
 * while rsec is opened and closed around each efile lookup, so it must be closed before it is
 * opened again. Child rows carry the same fixed id values as the PartB-TI and CapGain rows.
 */
using ADODB;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

namespace ZALVERIX_4
{
    public partial class clsMain
    {

        /// <summary>
        /// Adds at most one row to each table per call, so calling it twice for the same client
        /// adds a second set of rows with the same fixed ids. Each numeric field goes through
        /// Conversion.Val after an empty string is appended, so a null or DBNull field reads as 0,
        /// and text such as "12a" reads as 12.
        /// </summary>
        public void PartB_TI_Details(ref System.Data.DataSet das)
        {
            // The new DataTable is replaced at once by the table of that name from das, so every
            // row below lands in the caller's DataSet rather than in a local table.
            System.Data.DataTable Par = new DataTable();
            Par = das.Tables["PartB-TI"];

            DataRow PartRow;

            System.Data.DataTable DedVIA = new DataTable();
            DedVIA = das.Tables["ProfBusGain"];

            System.Data.DataTable CapGainTable = new DataTable();
            CapGainTable = das.Tables["CapGain"];

            System.Data.DataRow CapGainRow;

            ADODB.Recordset rs;

            System.Data.DataTable ShortsRow = new DataTable();
            ShortsRow = das.Tables["ShortTerm"];

            System.Data.DataRow rowsterm;

            System.Data.DataTable LongsRow = new DataTable();
            LongsRow = das.Tables["LongTerm"];

            DataRow lrowterm;
            System.Data.DataTable OisRow = new DataTable();
            OisRow = das.Tables["IncFromOS"];

            System.Data.DataRow rowOis;

            System.Data.DataTable DISRow = new DataTable();
            DISRow = das.Tables["DeductionsUndSchVIADtl"];

            System.Data.DataRow rowDis;

            // This single recordset is reused for every efile lookup: SITOT, then LTCG twice.
            ADODB.Recordset rsec;
            rsec = new Recordset();
            rsec.CursorLocation = CursorLocationEnum.adUseClient;

            rs = new Recordset();
            rs.CursorLocation = CursorLocationEnum.adUseClient;

            // Quotes in the client code are doubled so that the string literal stays well-formed.
            // Only the first matching zalverix_1 row is used. With no row, no table gets any row and
            // only the recordset is closed.
            rs.Open("select * from zalverix_1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);

            if (rs.RecordCount > 0)
            {
                rs.MoveFirst();
                PartRow = Par.NewRow();

                PartRow["Salaries"] = Conversion.Val(rs.Fields["fig_sal"].Value + "");

                PartRow["IncomeFromHP"] = Conversion.Val(rs.Fields["fig_hp"].Value + "");

                PartRow["TotalTI"] = Conversion.Val(rs.Fields["fig_tot_heads"].Value + "");

                PartRow["CurrentYearLoss"] = Conversion.Val(rs.Fields["fig_loss_set"].Value + "");

                PartRow["BalanceAfterSetoffLosses"] = Conversion.Val(rs.Fields["fig_bal_loss"].Value + "");

                PartRow["BroughtFwdLossesSetoff"] = Conversion.Val(rs.Fields["fig_bf_loss_set"].Value + "");

                PartRow["GrossTotalIncome"] = Conversion.Val(rs.Fields["fig_gti"].Value + "");

                // The year is Val of the first four characters of GlYear, so "2014-15" gives 2014;
                // every year branch below compares against this number.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2013)
                {
                    PartRow["IncChargeableTaxSplRates"] = Conversion.Val(rs.Fields["fig_fbt_payable"].Value + "");

                    // Both special-rate columns start from the same zalverix_1 figure; from 2018
                    // the second one may be overwritten just below.
                    PartRow["IncChargeTaxSplRate111A112"] = Conversion.Val(rs.Fields["fig_fbt_payable"].Value + "");
                }

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                {
                    // From 2018, when an efile SITOT row exists, its txt1 value replaces the
                    // figure written above; with no such row, the fig_fbt_payable value stays.
                    rsec.Open("Select txt1 from efile where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and type='SITOT'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);

                    if (rsec.RecordCount > 0)
                    {
                        rsec.MoveFirst();
                        PartRow["IncChargeTaxSplRate111A112"] = Conversion.Val(rsec.Fields["txt1"].Value + "");
                    }

                    rsec.Close();
                }

                // Before 2014 the deduction total sits directly in PartB-TI; from 2014 it goes
                // into a separate DeductionsUndSchVIADtl row instead.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                {
                    PartRow["DeductionsUnderScheduleVIA"] = Conversion.Val(rs.Fields["fig_ded"].Value + "");
                }

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                {
                    rowDis = DISRow.NewRow();
                    // The Part B share starts as DedTot1 plus DedTot3, and the Part C share starts
                    // as DedTot2; both may be cut down below so that they fit inside fig_ded.
                    rowDis["PartBchapterVIA"] = (mdMain.DedTot1 + mdMain.DedTot3);
                    rowDis["PartCchapterVIA"] = mdMain.DedTot2;
                    rowDis["TotDeductUndSchVIA"] = Conversion.Val(rs.Fields["fig_ded"].Value + "");

                    // The shares are trimmed only when fig_ded is smaller than their sum. Example:
                    // with Part B 100000 and Part C 50000, a fig_ded of 120000 gives Part C 20000,
                    // while a fig_ded of 80000 gives Part B 80000 and Part C 0. A fig_ded of
                    // 150000 or more leaves both shares unchanged.
                    if (Conversion.Val(rowDis["TotDeductUndSchVIA"] + "") < Conversion.Val(rowDis["PartBchapterVIA"] + "") + Conversion.Val(rowDis["PartCchapterVIA"] + ""))
                    {
                        if (Conversion.Val(rowDis["TotDeductUndSchVIA"] + "") < Conversion.Val(rowDis["PartBchapterVIA"] + ""))
                        {
                            rowDis["PartCchapterVIA"] = 0;
                            rowDis["PartBchapterVIA"] = Conversion.Val(rs.Fields["fig_ded"].Value + "");
                        }
                        else
                        {
                            rowDis["PartCchapterVIA"] = (Conversion.Val(rs.Fields["fig_ded"].Value + "") - Conversion.Val(rowDis["PartBchapterVIA"] + ""));
                        }
                    }
                    DISRow.Rows.Add(rowDis);
                }

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                    PartRow["DeductionsUnder10Aor10AA"] = 0;

                PartRow["TotalIncome"] = Conversion.Val(rs.Fields["fig_ti"].Value + "");

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    PartRow["DeemedIncomeUs115JC"] = Conversion.Val(rs.Fields["fig_fbt_tax_paid"].Value + "");

                PartRow["NetAgricultureIncomeOrOtherIncomeForRate"] = Conversion.Val(rs.Fields["fig_agri"].Value + "");

                PartRow["AggregateIncome"] = Conversion.Val(rs.Fields["fig_total"].Value + "");

                PartRow["LossesOfCurrentYearCarriedFwd"] = Conversion.Val(rs.Fields["fig_cf_loss"].Value + "");

                // These ids are constants, so every row written here shares them: PartB-TI_Id is 6
                // and CapGain_Id is 7. The column name for the 1 depends on mdMain.ITRNO.
                PartRow["PartB-TI_Id"] = Conversion.Val("6");

                PartRow[mdMain.ITRNO + "_Id"] = Conversion.Val("1");

                Par.Rows.Add(PartRow);

                // ltcg112 stays 0 when the client has no efile LTCG row.
                double ltcg112, amt_to_add;
                ltcg112 = 0;
                rsec.Open("Select num3 from efile where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and type='LTCG'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);

                if (rsec.RecordCount > 0)
                {
                    rsec.MoveFirst();
                    ltcg112 = Conversion.Val(rsec.Fields["num3"].Value + "");
                }
                rsec.Close();
                amt_to_add = 0;
                // The expected business total is fig_3i plus fig_3ii plus the LTCG num3 value,
                // raised to 0 if the sum is negative.
                amt_to_add = Conversion.Val(rs.Fields["fig_3i"].Value + "") + Conversion.Val(rs.Fields["fig_3ii"].Value + "") + ltcg112;

                if (amt_to_add < 0)
                    amt_to_add = 0;

                // If fig_pgbp differs from that total even slightly, the user sees a message and
                // the whole application ends, with no rows added to the remaining tables. Example:
                // 50000 + 0 + 20000 passes only if fig_pgbp is exactly 70000.
                if (Conversion.Val(rs.Fields["fig_pgbp"].Value + "") != amt_to_add)
                {
                    Interaction.MsgBox("There is some problem in eReturn Generation...\r\nPlease restart your software and generate again...", MsgBoxStyle.Information);
                    ProjectData.EndApp();
                }

                DataRow drdv;
                drdv = DedVIA.NewRow();

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2017)
                    drdv["ProfIncome115BBF"] = 0;

                drdv["ProfGainNoSpecBus"] = Conversion.Val(rs.Fields["fig_3i"].Value + "");

                drdv["ProfGainSpecBus"] = Conversion.Val(rs.Fields["fig_3ii"].Value + "");

                // The LTCG num3 value is stored here as whole-number text rather than as a number.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                    drdv["ProfGainSpecifiedBus"] = Strings.Format(ltcg112, "###0");

                drdv["TotProfBusGain"] = Conversion.Val(rs.Fields["fig_pgbp"].Value + "");

                drdv["PartB-TI_Id"] = Conversion.Val("6");

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2018)
                    drdv["ProfIncome115BBG"] = Conversion.Val("0");

                DedVIA.Rows.Add(drdv);

                CapGainRow = CapGainTable.NewRow();

                // Before 2012 the long-term figure goes into the CapGain row; from 2012 the same
                // fig_l_cap1 value goes into a LongTerm row instead.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2012)
                    CapGainRow["LongTerm"] = Conversion.Val(rs.Fields["fig_l_cap1"].Value + "");

                CapGainRow["TotalCapGains"] = Conversion.Val(rs.Fields["fig_total_cap"].Value + "");
                CapGainRow["CapGain_Id"] = Conversion.Val("7");
                CapGainRow["PartB-TI_Id"] = Conversion.Val("6");
                CapGainTable.Rows.Add(CapGainRow);

                rowsterm = ShortsRow.NewRow();

                // The fig_s_cap1 and fig_s_cap2 figures map to two columns before 2014 and to the
                // 15Per and AppRate columns from 2014 on, with 30Per always 0.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                {
                    rowsterm["ShortTermUs111A"] = Conversion.Val(rs.Fields["fig_s_cap1"].Value + "");
                    rowsterm["ShortTermOther"] = Conversion.Val(rs.Fields["fig_s_cap2"].Value + "");
                }
                else
                {
                    rowsterm["ShortTerm15Per"] = Conversion.Val(rs.Fields["fig_s_cap1"].Value + "");
                    rowsterm["ShortTerm30Per"] = 0;
                    rowsterm["ShortTermAppRate"] = Conversion.Val(rs.Fields["fig_s_cap2"].Value + "");
                }

                rowsterm["TotalShortTerm"] = Conversion.Val(rs.Fields["fig_s_cap3"].Value + "");
                rowsterm["CapGain_Id"] = Conversion.Val("7");

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                    rowsterm["ShortTermSplRateDTAA"] = 0;

                ShortsRow.Rows.Add(rowsterm);

                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                {
                    lrowterm = LongsRow.NewRow();

                    // The split columns are first set to 0 so that they hold a value even when no
                    // efile LTCG row exists.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                    {
                        lrowterm["LongTermIndexation"] = 0;
                        lrowterm["LongTermWOIndexation"] = 0;
                    }
                    else
                    {
                        lrowterm["LongTerm10Per"] = 0;
                        lrowterm["LongTerm20Per"] = 0;
                    }

                    // TotalLongTerm comes from zalverix_1 and is not the sum of the efile split values.
                    lrowterm["TotalLongTerm"] = Conversion.Val(rs.Fields["fig_l_cap1"].Value + "");

                    // This second LTCG query selects every column because both num1 and num2 are
                    // read here, while the earlier query read only num3.
                    rsec.Open("Select * from efile where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and type='LTCG'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);

                    if (rsec.RecordCount > 0)
                    {
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                        {
                            lrowterm["LongTermIndexation"] = Conversion.Val(rsec.Fields["num1"].Value + "");
                            lrowterm["LongTermWOIndexation"] = Conversion.Val(rsec.Fields["num2"].Value + "");
                        }
                        else
                        {
                            // From 2014, num2 feeds the 10Per column and num1 feeds the 20Per
                            // column, the opposite order to the pre-2014 indexation columns.
                            lrowterm["LongTerm10Per"] = Conversion.Val(rsec.Fields["num2"].Value + "");
                            lrowterm["LongTerm20Per"] = Conversion.Val(rsec.Fields["num1"].Value + "");
                        }
                    }
                    rsec.Close();

                    lrowterm["CapGain_Id"] = Conversion.Val("7");
                    
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                        lrowterm["LongTermSplRateDTAA"] = 0;

                    LongsRow.Rows.Add(lrowterm);
                }

                rowOis = OisRow.NewRow();
                rowOis["OtherSrcThanOwnRaceHorse"] = Conversion.Val(rs.Fields["fig_Other_other"].Value + "");

                // The fig_fbt_refund figure goes only into the 2013 column, or only into the
                // column used from 2014 on; before 2013 it is not written at all.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2013)
                {
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                        rowOis["WinLotteriesRacesGambling"] = Conversion.Val(rs.Fields["fig_fbt_refund"].Value + "");
                    else
                        rowOis["IncChargblSplRate"] = Conversion.Val(rs.Fields["fig_fbt_refund"].Value + "");
                }

                rowOis["FromOwnRaceHorse"] = Conversion.Val(rs.Fields["fig_other_race"].Value + "");
                rowOis["TotIncFromOS"] = Conversion.Val(rs.Fields["fig_other"].Value + "");

                rowOis["PartB-TI_Id"] = Conversion.Val("6");

                OisRow.Rows.Add(rowOis);
            }

            // The recordset is closed whether or not a zalverix_1 row was found, since the method
            // returns right after.
            rs.Close();
            rs = null;
        }
    }
}

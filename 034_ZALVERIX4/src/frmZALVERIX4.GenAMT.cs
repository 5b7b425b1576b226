/*
 * Appends XML for two schedules to a client file: one built from a single stored row of
 * minimum-tax figures, and one for tax-credit figures, built one of two ways by assessment year.
 * The numeric year is read from the first four characters of the global year string. It decides
 * the element names, whether one extra deduction element is written, and which tables feed the
 * second schedule. From 2014, a ret_mat row gives the top figures, and efile rows for earlier
 * years become one detail block each, with running totals. For earlier years, a ret_dep1 row gives
 * the top figures and a fixed zero block follows. One recordset is opened and closed in turn for
 * each query, and one writer is held open until the end.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Linq;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ADODB;

namespace ZALVERIX_4
{
    public partial class frmZALVERIX4 : System.Windows.Forms.Form
    {

        private void GenAMT()
        {
            // Holds fig_7, the Section 35AD deduction. Its default of 0 stays in place when no
            // DAMT row exists.
            double DESC = default;
            FileStream oFileStream;
            StreamWriter oStreamWriter;
            // Append mode creates the file if it is missing and writes after whatever is already
            // there. The schedules therefore land after anything written to this file earlier, and
            // a second call writes them a second time.
            oFileStream = new FileStream(ClientPath + "_Dup", FileMode.Append);
            oStreamWriter = new StreamWriter(oFileStream);
            string TextLine;
            ADODB.Recordset Rs;
            Rs = new ADODB.RecordsetClass();
            // A client-side cursor makes RecordCount report the real row count once the query
            // runs, so the RecordCount > 0 checks below can stand in for an EOF test.
            Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // These values are reused: first for the DAMT figures, then, after a reset, for the
            // credit schedule's figures.
            double TOTI = 0, DEDU = 0, ADJU = 0, TOTA = 0, AULU = 0, TPAY = 0;
            double EGBM = 0, ETOT = 0, CREA = 0, ETCF = 0, ETOU = 0;

            // The trimmed client code goes into the SQL text with each single quote doubled, so a
            // quote inside the code stays part of the string literal.
            Rs.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='DAMT'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
            // Only the first matching row is read. With no row, every figure stays 0 and the
            // schedule is still written, filled with zeros.
            if (Rs.RecordCount > 0)
            {
                Rs.MoveFirst();
                // Joining the field to "" turns a DBNull into an empty string. Val then reads the
                // leading number and gives 0 for empty or non-numeric text, so a null column
                // becomes 0.
                TOTI = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_1"].Value, "")));
                DEDU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_2"].Value, "")));
                ADJU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_3"].Value, "")));
                TOTA = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_4"].Value, "")));
                AULU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_5"].Value, "")));
                TPAY = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_6"].Value, "")));
                DESC = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_7"].Value, "")));
            }
            Rs.Close();

            TextLine = "<ZALVERIXScheduleAMT>";
            // The year is the number in the first four characters: "2019-20" gives 2019. From 2019
            // on, the root element is ScheduleAMT, and the closing tag below has to follow the
            // same rule.
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                TextLine = "<ScheduleAMT>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "<TotalIncItem11>" + Conversions.ToString(TOTI) + "</TotalIncItem11>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "<AdjustmentSec115JC>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "<DeductClaimSec6A>" + Conversions.ToString(DEDU) + "</DeductClaimSec6A>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "<DeductClaimSec10AA>" + Conversions.ToString(ADJU) + "</DeductClaimSec10AA>";
            oStreamWriter.WriteLine(TextLine);
            // The 35AD deduction element is written only when the year is 2015 or later. Earlier
            // years leave it out completely rather than writing a zero.
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
            {
                TextLine = "<DeductClaimSec35AD>" + Conversions.ToString(DESC) + "</DeductClaimSec35AD>";
                oStreamWriter.WriteLine(TextLine);
            }
            TextLine = "<Total>" + Conversions.ToString(TOTA) + "</Total>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "</AdjustmentSec115JC>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "<AdjustedUnderSec115JC>" + Conversions.ToString(AULU) + "</AdjustedUnderSec115JC>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "<TaxPayableUnderSec115JC>" + Conversions.ToString(TPAY) + "</TaxPayableUnderSec115JC>";
            oStreamWriter.WriteLine(TextLine);
            TextLine = "</ZALVERIXScheduleAMT>";
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                TextLine = "</ScheduleAMT>";
            oStreamWriter.WriteLine(TextLine);



            // The reset keeps the DAMT figures from leaking into the credit schedule when the next
            // query finds no row. TPAY and DESC are not reset because they are not written again.
            TOTI = 0;
            DEDU = 0;
            ADJU = 0;
            TOTA = 0;
            AULU = 0;
            // From 2014 the credit schedule comes from ret_mat and the efile history. Earlier
            // years use the fixed layout in the else branch.
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
            {
                Rs.Open("select * from ret_mat where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
                if (Rs.RecordCount > 0)
                {
                    Rs.MoveFirst();
                    TOTI = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_4"].Value, "")));
                    DEDU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_5"].Value, "")));
                    // Credit available is fig_matc_5 minus fig_matc_4, and a negative result is
                    // clamped to 0. For example, 500 − 800 = −300, which is written as 0, while
                    // 900 − 800 writes 100.
                    ADJU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_5"].Value, ""))) - Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_4"].Value, "")));
                    if (ADJU < 0)
                        ADJU = 0;
                    TOTA = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_7"].Value, "")));
                    // AULU adds two columns: fig_matc_8 = 40 and fig_matc_9 = 60 give 100.
                    AULU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_8"].Value, ""))) + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_matc_9"].Value, "")));
                }
                Rs.Close();

                TextLine = "<ZALVERIXScheduleAMTC>";
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    TextLine = "<ScheduleAMTC>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TaxSection115JC>" + Conversions.ToString(TOTI) + "</TaxSection115JC>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TaxOthProvisions>" + Conversions.ToString(DEDU) + "</TaxOthProvisions>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<AmtTaxCreditAvailable>" + Conversions.ToString(ADJU) + "</AmtTaxCreditAvailable>";
                oStreamWriter.WriteLine(TextLine);


                // These totals add up the detail rows written below and are reset so each run
                // starts from zero.
                EGBM = 0;
                ETOT = 0;
                CREA = 0;
                ETCF = 0;
                ETOU = 0;
                // Sorting by val(txt1) orders the years by their leading number, so "2015-16"
                // comes before "2016-17" even if the text sort would place them differently.
                Rs.Open("select * from efile where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and type = 'MATC' order by val(txt1)", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
                // With no MATC rows, no detail blocks and no CurrAssYr elements are written, and
                // every total below is written as 0.
                if (Rs.RecordCount > 0)
                {
                    // The loop stops at EOF or at the current-year row. If no row matches GlYear,
                    // every row is written as a detail block and the current-year elements are
                    // missing.
                    while (!Rs.EOF)
                    {
                        // A row whose txt1 equals the full GlYear is the current year, wherever
                        // it comes: its txt3 is written once as both current-year figures, added
                        // to the gross and carry-forward totals, and ends the loop; any rows after
                        // it are never written.
                        if (Operators.ConditionalCompareObjectEqual(Operators.ConcatenateObject(Rs.Fields["txt1"].Value, ""), mdMain.GlYear, false))
                        {
                            oStreamWriter.WriteLine("<CurrAssYr>" + mdMain.GlYear + "</CurrAssYr>");
                            oStreamWriter.WriteLine("<CurrYrAmtCreditFwd>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt3"].Value, "")))) + "</CurrYrAmtCreditFwd>");
                            oStreamWriter.WriteLine("<CurrYrCreditCarryFwd>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt3"].Value, "")))) + "</CurrYrCreditCarryFwd>");

                            EGBM = EGBM + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt3"].Value, "")));
                            ETOU = ETOU + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt3"].Value, "")));

                            break;
                        }
                        // Before 2019 each per-year block reuses the ScheduleAMTC name inside
                        // ZALVERIXScheduleAMTC; from 2019 it is ScheduleAMTCDtls, since the outer
                        // element itself becomes ScheduleAMTC.
                        TextLine = "<ScheduleAMTC>";
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                            TextLine = "<ScheduleAMTCDtls>";
                        oStreamWriter.WriteLine(TextLine);
                        TextLine = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject("<AssYr>", Rs.Fields["txt1"].Value), "</AssYr>"));
                        oStreamWriter.WriteLine(TextLine);
                        // The credit brought forward is txt2 plus num2. For example, 100 set off
                        // in earlier years plus 250 balance brought forward gives 350.
                        TextLine = "<AmtCreditFwd>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt2"].Value, ""))) + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["num2"].Value, "")))) + "</AmtCreditFwd>";
                        oStreamWriter.WriteLine(TextLine);
                        TextLine = "<AmtCreditSetOfEy>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt2"].Value, "")))) + "</AmtCreditSetOfEy>";
                        oStreamWriter.WriteLine(TextLine);
                        TextLine = "<AmtCreditBalBroughtFwd>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["num2"].Value, "")))) + "</AmtCreditBalBroughtFwd>";
                        oStreamWriter.WriteLine(TextLine);
                        TextLine = "<AmtCreditUtilized>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["num3"].Value, "")))) + "</AmtCreditUtilized>";
                        oStreamWriter.WriteLine(TextLine);
                        TextLine = "<BalAmtCreditCarryFwd>" + Conversions.ToString(Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt3"].Value, "")))) + "</BalAmtCreditCarryFwd>";
                        oStreamWriter.WriteLine(TextLine);
                        TextLine = "</ScheduleAMTC>";
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                            TextLine = "</ScheduleAMTCDtls>";
                        oStreamWriter.WriteLine(TextLine);

                        // Each total adds up exactly what the block wrote for its column, so
                        // TotAMTGross equals the sum of the AmtCreditFwd values plus the
                        // current-year txt3.
                        EGBM = EGBM + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt2"].Value, ""))) + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["num2"].Value, "")));
                        ETOT = ETOT + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt2"].Value, "")));
                        CREA = CREA + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["num2"].Value, "")));
                        ETCF = ETCF + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["num3"].Value, "")));
                        ETOU = ETOU + Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["txt3"].Value, "")));

                        // The move sits after the break test, so a current-year row is never
                        // skipped past. It ends the loop instead.
                        Rs.MoveNext();
                    }
                }
                // The totals follow the last block and the current-year elements, whichever of
                // them were written.
                TextLine = "<TotAMTGross>" + Conversions.ToString(EGBM) + "</TotAMTGross>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotSetOffEys>" + Conversions.ToString(ETOT) + "</TotSetOffEys>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotBalBF>" + Conversions.ToString(CREA) + "</TotBalBF>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotAmtCreditUtilisedCY>" + Conversions.ToString(ETCF) + "</TotAmtCreditUtilisedCY>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotBalAMTCreditCF>" + Conversions.ToString(ETOU) + "</TotBalAMTCreditCF>";
                oStreamWriter.WriteLine(TextLine);

                // TaxSection115JD comes from fig_matc_7 in ret_mat, not from the efile rows.
                TextLine = "<TaxSection115JD>" + Conversions.ToString(TOTA) + "</TaxSection115JD>";
                oStreamWriter.WriteLine(TextLine);
                // The liability available repeats ETOU, so it always equals TotBalAMTCreditCF
                // written just above.
                TextLine = "<AmtLiabilityAvailable>" + Conversions.ToString(ETOU) + "</AmtLiabilityAvailable>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "</ZALVERIXScheduleAMTC>";
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    TextLine = "</ScheduleAMTC>";
                oStreamWriter.WriteLine(TextLine);
            }
            else
            {
                // For years before 2014, the top figures come from the ret_dep1 row tagged DAMTC,
                // using its first five columns in the same way as the DAMT read.
                Rs.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='DAMTC'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
                if (Rs.RecordCount > 0)
                {
                    Rs.MoveFirst();
                    TOTI = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_1"].Value, "")));
                    DEDU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_2"].Value, "")));
                    ADJU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_3"].Value, "")));
                    TOTA = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_4"].Value, "")));
                    AULU = Conversion.Val(RuntimeHelpers.GetObjectValue(Operators.ConcatenateObject(Rs.Fields["fig_5"].Value, "")));
                }
                Rs.Close();
                // The recordset is released only on this path. The 2014-and-later path leaves it
                // closed but still referenced.
                Rs = null;

                // The header and the three top figures match the later branch in shape, so both
                // layouts start the same way.
                TextLine = "<ZALVERIXScheduleAMTC>";
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    TextLine = "<ScheduleAMTC>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TaxSection115JC>" + Conversions.ToString(TOTI) + "</TaxSection115JC>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TaxOthProvisions>" + Conversions.ToString(DEDU) + "</TaxOthProvisions>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<AmtTaxCreditAvailable>" + Conversions.ToString(ADJU) + "</AmtTaxCreditAvailable>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<ScheduleAMTC>";
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    TextLine = "<ScheduleAMTCDtls>";
                oStreamWriter.WriteLine(TextLine);
                // One fixed detail block for assessment year 2013-14 is written, with every amount
                // set to 0, whatever the database holds.
                TextLine = "<AssYr>2013-14</AssYr>";
                oStreamWriter.WriteLine(TextLine);

                TextLine = "<AmtCreditFwd>0</AmtCreditFwd>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<AmtCreditSetOfEy>0</AmtCreditSetOfEy>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<AmtCreditBalBroughtFwd>0</AmtCreditBalBroughtFwd>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<AmtCreditUtilized>0</AmtCreditUtilized>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<BalAmtCreditCarryFwd>0</BalAmtCreditCarryFwd>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "</ScheduleAMTC>";
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    TextLine = "</ScheduleAMTCDtls>";
                oStreamWriter.WriteLine(TextLine);
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                {
                    oStreamWriter.WriteLine("<CurrAssYr>2014-15</CurrAssYr>");

                    oStreamWriter.WriteLine("<CurrYrAmtCreditFwd>0</CurrYrAmtCreditFwd>");
                    oStreamWriter.WriteLine("<CurrYrCreditCarryFwd>0</CurrYrCreditCarryFwd>");
                }
                // All five totals are literal zeros here, matching the zero detail block above.
                TextLine = "<TotAMTGross>" + Conversions.ToString(0) + "</TotAMTGross>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotSetOffEys>" + Conversions.ToString(0) + "</TotSetOffEys>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotBalBF>" + Conversions.ToString(0) + "</TotBalBF>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotAmtCreditUtilisedCY>" + Conversions.ToString(0) + "</TotAmtCreditUtilisedCY>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<TotBalAMTCreditCF>" + Conversions.ToString(0) + "</TotBalAMTCreditCF>";
                oStreamWriter.WriteLine(TextLine);

                // TaxSection115JD and AmtLiabilityAvailable come from fig_4 and fig_5 of the DAMTC
                // row, so only these two closing figures can be non-zero besides the three at the
                // top.
                TextLine = "<TaxSection115JD>" + Conversions.ToString(TOTA) + "</TaxSection115JD>";
                oStreamWriter.WriteLine(TextLine);
                TextLine = "<AmtLiabilityAvailable>" + Conversions.ToString(AULU) + "</AmtLiabilityAvailable>";
                oStreamWriter.WriteLine(TextLine);



                TextLine = "</ZALVERIXScheduleAMTC>";
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    TextLine = "<ScheduleAMTC>";
                oStreamWriter.WriteLine(TextLine);
            }
            // Closing the writer flushes its buffer and closes the file stream beneath it. Until
            // this line runs, the appended XML may not all be on disk.
            oStreamWriter.Close();
        }




    }
}

/*
 * Fills the deduction schedule tables of a DataSet with figures read from the ret_dep1 table for
 * the current mdMain.Glcode, with one method for each d_type (10A, 10AA, 10B, 10BA). Each method
 * opens an ADODB recordset on mdMain.con, filtered by code, d_type and group name, and sums the
 * fig_1 column. It then writes a chain of rows: a schedule row tied to form row id 1, a group row,
 * a DedUs10Detail row holding the group total, and one Undertaking row per record holding that
 * record's fig_1. Rows are linked only by fixed numeric values in matching _Id columns, so each
 * value must stay distinct across methods that fill the same DataSet. The methods only add rows
 * and never clear a table, so calling one twice duplicates its rows.
 */
using System;
using System.Linq;
using System.Data;
using Microsoft.VisualBasic;

namespace ZALVERIX_4
{
    public partial class clsMain
    {
        /// <summary>
        /// Needs das to already hold the Schedule10A, DeductSTP, DedUs10Detail, Undertaking,
        /// DeductEHTP, DeductFTZ, DeductEPZ and DeductSEZ tables with the columns named below. The
        /// first query covers every 10A record, and only when it returns any are the Schedule10A
        /// row and the five group blocks written. Each group block follows the same steps and adds
        /// nothing when its group has no records.
        /// </summary>
        public void Schedule10A_Details(ref DataSet das)
        {
            // Holds the overall 10A sum first; each group block then resets it to 0 and reuses it
            // for that group's own sum.
            double tot = 0;
            DataTable ds34 = new DataTable();
            ds34 = das.Tables["Schedule10A"];
            DataTable ds20 = new DataTable();
            ds20 = das.Tables["DeductSTP"];
            DataTable ds29 = new DataTable();
            ds29 = das.Tables["DedUs10Detail"];
            DataTable ds12 = new DataTable();
            ds12 = das.Tables["Undertaking"];
            DataTable ds21 = new DataTable();
            ds21 = das.Tables["DeductEHTP"];
            DataTable ds24 = new DataTable();
            ds24 = das.Tables["DeductFTZ"];
            DataTable ds26 = new DataTable();
            ds26 = das.Tables["DeductEPZ"];
            DataTable ds28 = new DataTable();
            ds28 = das.Tables["DeductSEZ"];


            // rsdums10a stays open on the whole 10A query until the end of the method, while
            // rsdums10a1 is reopened once per group, so it must be closed before each new Open.
            ADODB.Recordset rsdums10a = new ADODB.Recordset();
            ADODB.Recordset rsdums10a1 = new ADODB.Recordset();

            // A client-side cursor gives RecordCount the real row count, and every > 0 check here
            // depends on that.
            rsdums10a.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            rsdums10a1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // Glcode is trimmed and its single quotes are doubled, so a quote in the code stays
            // inside the SQL string literal.
            rsdums10a.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10A' order by grp", mdMain.con,ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a.RecordCount > 0)
            {
                rsdums10a.MoveFirst();
                while (!(rsdums10a.EOF == true))
                {
                    // Concatenating "" turns a null value into an empty string, which Val reads as
                    // 0; Val also reads only the leading number, so "120abc" counts as 120.
                    tot = tot + Conversion.Val(rsdums10a.Fields["fig_1"].Value + "");

                    rsdums10a.MoveNext();
                }

                // For example, 10A records with fig_1 of 100, 250 and 400 spread over any groups
                // give a TotalDedUs10A of 750 on this single row.
                DataRow R34 = ds34.NewRow();

                R34["TotalDedUs10A"] = Conversion.Val(tot);
                R34["Schedule10A_Id"] = Conversion.Val("934");
                    
                // The column name comes from mdMain.ITRNO plus "_Id", tying this schedule row to
                // the form row with id 1.
                R34[mdMain.ITRNO + "_Id"] = Conversion.Val("1");

                    ds34.Rows.Add(R34);

                // grp must match the stored text exactly. A record whose group name differs is
                // still counted in the 10A total above but gets no group or detail rows.
                rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10A' and grp='Units located in Software Technology Park' order by grp", mdMain.con,ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
                {
                    // Resetting here keeps the overall 10A sum out of the STP total.
                    tot = 0;
                    rsdums10a1.MoveFirst();
                    while (!(rsdums10a1.EOF == true))
                    {
                        tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                        rsdums10a1.MoveNext();
                    }

                    DataRow R20 = ds20.NewRow();

                    // The group row carries no amount; it only links back to the Schedule10A row
                    // through the shared id 934.
                    R20["DeductSTP_Id"] = Conversion.Val("935");
                    R20["Schedule10A_Id"] = Conversion.Val("934");
                        ds20.Rows.Add(R20);

                        // With STP records of 100 and 250, this detail row gets TotalDedUs10Sub
                        // 350 and links to the STP row through id 935.
                        DataRow R29 = ds29.NewRow();

                    R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                    R29["DedUs10Detail_Id"] = Conversion.Val("936");
                    R29["DeductSTP_Id"] = Conversion.Val("935");
                        ds29.Rows.Add(R29);

                        // The summing loop left the recordset at EOF, so it is rewound before the
                        // same records are walked again.
                        rsdums10a1.MoveFirst();
                        while (!(rsdums10a1.EOF == true))
                        {
                            // One Undertaking row per record, each under detail id 936, so the
                            // Undertaking amounts for a group add up to that group's
                            // TotalDedUs10Sub.
                            DataRow R12 = ds12.NewRow();
                            R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                            R12["DedUs10Detail_Id"] = Conversion.Val("936");
                            ds12.Rows.Add(R12);

                        rsdums10a1.MoveNext();
                    }
                }
                // Close runs whether or not the group had rows, leaving rsdums10a1 ready for the
                // next Open.
                rsdums10a1.Close();

                // Same pattern as the STP block, using group id 937 and detail id 9361.
                rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10A' and grp='Units in Electronic Hadrware Technology Park' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
                {
                    tot = 0;

                    rsdums10a1.MoveFirst();
                    while (!(rsdums10a1.EOF == true))
                    {
                        tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                        rsdums10a1.MoveNext();
                    }
                       
                    DataRow R21 = ds21.NewRow();

                        R21["DeductEHTP_Id"] = Conversion.Val("937");
                        R21["Schedule10A_Id"] = Conversion.Val("934");
                        ds21.Rows.Add(R21);

                        DataRow R29 = ds29.NewRow();

                    R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                    // A detail id distinct from the STP block's 936 keeps this group's Undertaking
                    // rows apart from the others in the shared DedUs10Detail and Undertaking
                    // tables.
                    R29["DedUs10Detail_Id"] = Conversion.Val("9361");
                    R29["DeductEHTP_Id"] = Conversion.Val("937");
                        ds29.Rows.Add(R29);

                        rsdums10a1.MoveFirst();
                        while (!(rsdums10a1.EOF == true))
                        {
                            DataRow R12 = ds12.NewRow();
                            R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                            R12["DedUs10Detail_Id"] = Conversion.Val("9361");
                            ds12.Rows.Add(R12);

                        rsdums10a1.MoveNext();
                    }
                    }
                    rsdums10a1.Close();

                // Same pattern for the Free Trade Zone group, using ids 938 and 9362.
                rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10A' and grp='Units located in Free Trade Zone' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
                {
                    tot = 0;
                    rsdums10a1.MoveFirst();
                    while (!(rsdums10a1.EOF == true))
                    {
                        tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                        rsdums10a1.MoveNext();
                    }
                       
                    DataRow R24 = ds24.NewRow();

                    R24["DeductFTZ_Id"] = Conversion.Val("938");
                    R24["Schedule10A_Id"] = Conversion.Val("934");
                        ds24.Rows.Add(R24);

                        DataRow R29 = ds29.NewRow();

                    R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                    R29["DedUs10Detail_Id"] = Conversion.Val("9362");
                    R29["DeductFTZ_Id"] = Conversion.Val("938");
                        ds29.Rows.Add(R29);

                        rsdums10a1.MoveFirst();
                        while (!(rsdums10a1.EOF == true))
                        {
                            DataRow R12 = ds12.NewRow();
                            R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                            R12["DedUs10Detail_Id"] = Conversion.Val("9362");
                            ds12.Rows.Add(R12);

                        rsdums10a1.MoveNext();
                    }
                    }
                    rsdums10a1.Close();

                // Same pattern for the Export Processing Zone group, using ids 939 and 9363.
                rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10A' and grp='Units located in Export Processing Zone' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
                {
                    tot = 0;

                    rsdums10a1.MoveFirst();
                    while (!(rsdums10a1.EOF == true))
                    {
                        tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                        rsdums10a1.MoveNext();
                    }
                      
                    DataRow R26 = ds26.NewRow();

                    R26["DeductEPZ_Id"] = Conversion.Val("939");
                    R26["Schedule10A_Id"] = Conversion.Val("934");
                        ds26.Rows.Add(R26);

                        DataRow R29 = ds29.NewRow();

                    R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                    R29["DedUs10Detail_Id"] = Conversion.Val("9363");
                    R29["DeductEPZ_Id"] = Conversion.Val("939");
                        ds29.Rows.Add(R29);

                        rsdums10a1.MoveFirst();
                        while (!(rsdums10a1.EOF == true))
                        {
                            DataRow R12 = ds12.NewRow();
                            R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                            R12["DedUs10Detail_Id"] = Conversion.Val("9363");
                            ds12.Rows.Add(R12);

                        rsdums10a1.MoveNext();
                    }
                    }
                    rsdums10a1.Close();

                // Same pattern for the Special Economic Zone group, using ids 940 and 9364.
                rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10A' and grp='Units located in Special Economic Zone' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
                {
                    tot = 0;

                    rsdums10a1.MoveFirst();
                    while (!(rsdums10a1.EOF == true))
                    {
                        tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                        rsdums10a1.MoveNext();
                    }
                        
                    DataRow R28 = ds28.NewRow();

                    R28["DeductSEZ_Id"] = Conversion.Val("940");
                    R28["Schedule10A_Id"] = Conversion.Val("934");
                        ds28.Rows.Add(R28);

                        DataRow R29 = ds29.NewRow();

                    R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                    R29["DedUs10Detail_Id"] = Conversion.Val("9364");
                    R29["DeductSEZ_Id"] = Conversion.Val("940");
                        ds29.Rows.Add(R29);

                        rsdums10a1.MoveFirst();
                        while (!(rsdums10a1.EOF == true))
                        {
                            DataRow R12 = ds12.NewRow();
                            R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                            R12["DedUs10Detail_Id"] = Conversion.Val("9364");
                            ds12.Rows.Add(R12);

                        rsdums10a1.MoveNext();
                    }
                    }
                    rsdums10a1.Close();
                }
            // This Close sits outside the RecordCount check, so it also runs when there were no
            // 10A records and none of the group blocks opened rsdums10a1.
            rsdums10a.Close();

            rsdums10a = null;
            rsdums10a1 = null;


        }

        /// <summary>
        /// Reads the 10AA records of the single group named in the query. Only when any exist does
        /// it write one Schedule10AA row, one DeductSEZ row, one DedUs10Detail row with their
        /// total, and one Undertaking row per record. It needs the Schedule10AA, DedUs10Detail,
        /// Undertaking and DeductSEZ tables in das.
        /// </summary>
        public void Schedule10AA_Details(ref DataSet das)
        {

            double tot = 0;

            DataTable ds36 = new DataTable();
            ds36 = das.Tables["Schedule10AA"];
            DataTable ds29 = new DataTable();
            ds29 = das.Tables["DedUs10Detail"];
            DataTable ds12 = new DataTable();
            ds12 = das.Tables["Undertaking"];
            DataTable ds28 = new DataTable();
            ds28 = das.Tables["DeductSEZ"];



            ADODB.Recordset rsdums10a1 = new ADODB.Recordset();
            rsdums10a1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // Uses the same quote doubling and client cursor as the 10A queries, so RecordCount is
            // reliable here.
            rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10AA' and grp='Units located in Software Technology Park' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
            {
                tot = 0;

                // With records of 40 and 60, tot ends at 100 and becomes TotalDedUs10Sub on the
                // detail row below.
                rsdums10a1.MoveFirst();
                while (!(rsdums10a1.EOF == true))
                {
                    tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                    rsdums10a1.MoveNext();
                }

                DataRow R36 = ds36.NewRow();

                // DeductSEZ 9401 and DedUs10Detail 9367 are this schedule's own ids, apart from the
                // 940 and 936 that Schedule10A_Details writes, so both can fill one DataSet.
                R36["Schedule10AA_Id"] = Conversion.Val("941");
                R36[mdMain.ITRNO + "_Id"] = Conversion.Val("1");

                ds36.Rows.Add(R36);

                DataRow R28 = ds28.NewRow();

                R28["DeductSEZ_Id"] = Conversion.Val("9401");
                R28["Schedule10AA_Id"] = Conversion.Val("941");
                ds28.Rows.Add(R28);

                DataRow R29 = ds29.NewRow();

                R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                R29["DedUs10Detail_Id"] = Conversion.Val("9367");
                R29["DeductSEZ_Id"] = Conversion.Val("9401");
                ds29.Rows.Add(R29);

                // The recordset is rewound after summing so each record can also get its own
                // Undertaking row under detail id 9367.
                rsdums10a1.MoveFirst();
                while (!(rsdums10a1.EOF == true))
                {
                    DataRow R12 = ds12.NewRow();
                    R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                    R12["DedUs10Detail_Id"] = Conversion.Val("9367");
                    ds12.Rows.Add(R12);

                rsdums10a1.MoveNext();
            }
            }

            // Runs whether or not rows were found, since the recordset was opened in both cases.
            rsdums10a1.Close();

            rsdums10a1 = null;



        }

        /// <summary>
        /// Reads the 10B records of the 100 % Export Oriented Units group and writes Schedule10B
        /// (942), DeductEOU (943), one DedUs10Detail total under 9365, and one Undertaking row per
        /// record. Here the schedule and group rows are added before the total is summed; this has
        /// no effect on the values, because only the detail row carries the total.
        /// </summary>
        public void Schedule10B_Details(ref DataSet das)
        {
            double tot = 0;

            DataTable ds37 = new DataTable();
            ds37 = das.Tables["Schedule10B"];
            DataTable ds29 = new DataTable();
            ds29 = das.Tables["DedUs10Detail"];
            DataTable ds12 = new DataTable();
            ds12 = das.Tables["Undertaking"];
            DataTable ds30 = new DataTable();
            ds30 = das.Tables["DeductEOU"];

            ADODB.Recordset rsdums10a1 = new ADODB.Recordset();

            rsdums10a1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // Only one group is read for 10B, so there is no separate overall total as in
            // Schedule10A_Details.
            rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and d_type='10B' and grp='Units located in 100 % Export Oriented Units' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
            {


                rsdums10a1.MoveFirst();

                DataRow R37 = ds37.NewRow();

                R37["Schedule10B_Id"] = Conversion.Val("942");
                R37[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                ds37.Rows.Add(R37);

                DataRow R30 = ds30.NewRow();

                R30["DeductEOU_Id"] = Conversion.Val("943");
                R30["Schedule10B_Id"] = Conversion.Val("942");
                ds30.Rows.Add(R30);

                // tot starts at 0 from its declaration and is summed only once, so no reset is
                // needed.
                rsdums10a1.MoveFirst();
                while (!(rsdums10a1.EOF == true))
                {
                    tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                    rsdums10a1.MoveNext();
                }

                // For example, records of 500 and 300 give TotalDedUs10Sub 800 here, followed by
                // two Undertaking rows holding 500 and 300.
                DataRow R29 = ds29.NewRow();

                R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                R29["DedUs10Detail_Id"] = Conversion.Val("9365");
                R29["DeductEOU_Id"] = Conversion.Val("943");
                ds29.Rows.Add(R29);

                rsdums10a1.MoveFirst();
                while (!(rsdums10a1.EOF == true))
                {
                    DataRow R12 = ds12.NewRow();
                    R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                    R12["DedUs10Detail_Id"] = Conversion.Val("9365");
                    ds12.Rows.Add(R12);

                rsdums10a1.MoveNext();
            }
            }

            // Close runs whether or not any rows were found.
            rsdums10a1.Close();

            rsdums10a1 = null;

        }

        /// <summary>
        /// Reads the 10BA records for exports of handmade wooden articles and writes Schedule10BA
        /// (944), DeductHandWoodArt (945), one DedUs10Detail total under 9366, and one Undertaking
        /// row per record. It needs those four tables in das, and it adds nothing when the query
        /// returns no rows.
        /// </summary>
        public void Schedule10BA_Details(ref DataSet das)
        {
            double tot = 0;

            DataTable ds38 = new DataTable();
            ds38 = das.Tables["Schedule10BA"];
            DataTable ds29 = new DataTable();
            ds29 = das.Tables["DedUs10Detail"];
            DataTable ds12 = new DataTable();
            ds12 = das.Tables["Undertaking"];
            DataTable ds27 = new DataTable();
            ds27 = das.Tables["DeductHandWoodArt"];

            ADODB.Recordset rsdums10a1 = new ADODB.Recordset();

            rsdums10a1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // The group filter matches the stored grp text exactly, so records under any other
            // spelling are left out of this schedule.
            rsdums10a1.Open("select * from ret_dep1 where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "'  and d_type='10BA' and grp='Exports of handmade wooden articles' order by grp", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsdums10a1.RecordCount > 0)
            {
                rsdums10a1.MoveFirst();

                DataRow R38 = ds38.NewRow();

                R38["Schedule10BA_Id"] = Conversion.Val("944");
                R38[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                ds38.Rows.Add(R38);

                DataRow R27 = ds27.NewRow();

                R27["DeductHandWoodArt_Id"] = Conversion.Val("945");
                R27["Schedule10BA_Id"] = Conversion.Val("944");
                ds27.Rows.Add(R27);

                // Sums fig_1 over all matching records, with null or non-numeric values counting
                // as 0 through Val.
                rsdums10a1.MoveFirst();
                while (!(rsdums10a1.EOF == true))
                {
                    tot = tot + Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");

                    rsdums10a1.MoveNext();
                }

                DataRow R29 = ds29.NewRow();

                R29["TotalDedUs10Sub"] = Conversion.Val(tot);
                R29["DedUs10Detail_Id"] = Conversion.Val("9366");
                R29["DeductHandWoodArt_Id"] = Conversion.Val("945");
                ds29.Rows.Add(R29);

                // The second pass writes each record's own amount under detail id 9366, matching
                // the total row added just above.
                rsdums10a1.MoveFirst();
                while (!(rsdums10a1.EOF == true))
                {
                    DataRow R12 = ds12.NewRow();
                    R12["DedFromUndertaking"] = Conversion.Val(rsdums10a1.Fields["fig_1"].Value + "");
                    R12["DedUs10Detail_Id"] = Conversion.Val("9366");
                    ds12.Rows.Add(R12);

                rsdums10a1.MoveNext();
            }
            }
            // Runs whether or not any rows were found, since the recordset was opened in both
            // cases.
            rsdums10a1.Close();

            rsdums10a1 = null;
        }
    }
}

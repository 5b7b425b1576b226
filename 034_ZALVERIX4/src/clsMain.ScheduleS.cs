/*
 * Fills the salary schedule tables of a DataSet from the ret_sal and efile tables, reached through
 * mdMain.con, for the code in mdMain.Glcode. One summary row goes into ScheduleS. Each employer
 * row (the code with an "A" suffix) then yields linked rows in Salaries, AddressDetail and
 * Salarys, plus OtherAllowances and OthersIncDtls rows for 2018 only. The columns written depend
 * on the year taken from the first four characters of mdMain.GlYear. Rows are tied together by
 * running Id counters, and SqlText escapes each value spliced into the queries.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;
using CompilerServices = Microsoft.VisualBasic.CompilerServices;

namespace ZALVERIX_4
{
    public partial class clsMain
    {
        /// <summary>
        /// Prepares text for a single-quoted SQL literal by doubling each apostrophe, so a'b
        /// becomes a''b; null is treated as an empty string.
        /// </summary>
        private static string SqlText(string value)
        {
            return (value ?? "").Replace("'", "''");
        }

        /// <summary>
        /// Reads the summary row, writes it to ScheduleS, then walks the employer rows. When the
        /// summary row is absent, or both fig_220 and fig_201 are zero, nothing is added. A state
        /// that GetStateCode maps to zero, or a negative fig_208 before 2019, shows a message and
        /// ends the application.
        /// </summary>
        public void ScheduleS_DetailsMulti(ref DataSet das)
        {
            // Each target table is taken from das by name, so rows added below land in the
            // caller's DataSet; a missing table leaves the variable null.
            var s_dt = new DataTable();
            s_dt = das.Tables.Contains("ScheduleS") ? das.Tables["ScheduleS"] : null;

            var a_dt = new DataTable();
            a_dt = das.Tables.Contains("AddressDetail") ? das.Tables["AddressDetail"] : null;

            var g_dt = new DataTable();
            g_dt = das.Tables.Contains("Salarys") ? das.Tables["Salarys"] : null;

            var e_dt = new DataTable();
            e_dt = das.Tables.Contains("Salaries") ? das.Tables["Salaries"] : null;

            // Starting Salaries_Id, raised by one per employer. The first employer gets 15 and the
            // second 16, and from 2018 their Salarys_Id values are 1500 and 1600.
            double e_ct = 15;

            var o_dt = new DataTable();
            o_dt = das.Tables.Contains("OtherAllowances") ? das.Tables["OtherAllowances"] : null;

            var p_dt = new DataTable();
            p_dt = das.Tables.Contains("OthersIncDtls") ? das.Tables["OthersIncDtls"] : null;

            // OtherAllowances_Id counter. It rises with every employer, including those with no
            // efile rows, so the Ids actually written can have gaps.
            double o_ct = 1;

            // Client-side static cursors give a usable RecordCount and let oRs1 use MoveFirst for
            // the second pass over the 2018 details.
            var oRs = new ADODB.Recordset();
            oRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            var oRs1 = new ADODB.Recordset();
            oRs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            // The summary row matches the code exactly; employer rows are stored under the same
            // code with "A" appended.
            oRs.Open("select * from ret_sal where code = '" + SqlText(Strings.Trim(mdMain.Glcode)) + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (oRs.RecordCount > 0)
            {
                // Concatenating with "" turns a null field into text that Val reads as 0, so empty
                // figures count as zero here and throughout the method.
                if (Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_220"].Value, "")) != 0 || Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_201"].Value, "")) != 0)
                {
                    var dr = s_dt.NewRow();
                    dr["TotIncUnderHeadSalaries"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_220"].Value, ""));
                    // The year is the Val of the first four characters of GlYear, so "2019-20"
                    // gives 2019. From 2019 the gross and exempt totals are rebuilt from the
                    // employer rows rather than taken from the summary row.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    {
                        oRs1.Open("select * from ret_sal where code = '" + SqlText(Strings.Trim(mdMain.Glcode)) + "A'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
                        if (oRs1.RecordCount > 0)
                        {
                            while (!oRs1.EOF)
                            {
                                // The row is new, so the unset column reads as 0 on the first
                                // pass. Each employer adds fig_201 + fig_204 + profi: rows of
                                // 500000, 20000, 0 and 300000, 0, 0 give 820000.
                                dr["TotalGrossSalary"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(dr["TotalGrossSalary"], "")) + Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs1.Fields["fig_201"].Value, "")) + Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs1.Fields["fig_204"].Value, "")) + Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs1.Fields["profi"].Value, ""));
                                dr["AllwncExtentExemptUs10"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(dr["AllwncExtentExemptUs10"], "")) + Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs1.Fields["fig_202"].Value, ""));
                                oRs1.MoveNext();
                            }
                        }
                        // NetSalary is gross minus the summed fig_202 exemptions, and both are 0
                        // when there are no employer rows. The deductions that follow come from
                        // the summary row, not the employer rows.
                        dr["NetSalary"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(dr["TotalGrossSalary"], "")) - Conversion.Val(CompilerServices.Operators.ConcatenateObject(dr["AllwncExtentExemptUs10"], ""));
                        dr["DeductionUS16"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["sal4"].Value, ""));
                        dr["DeductionUnderSection16ia"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["ded1"].Value, ""));
                        dr["EntertainmntalwncUs16ii"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["ded2"].Value, ""));
                        dr["ProfessionalTaxUs16iii"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["ded3"].Value, ""));
                        oRs1.Close();
                    }
                    // ScheduleS_Id 14 links this row to the Salaries rows below, which carry the
                    // same value.
                    dr["ScheduleS_Id"] = Conversion.Val("14");
                    // The Id column name depends on mdMain.ITRNO; an ITRNO of X writes the column
                    // X_Id.
                    dr[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                    s_dt.Rows.Add(dr);
                    // oRs is reopened on the employer rows, so from here on it no longer points at
                    // the summary row, whose fields were all read above.
                    oRs.Close();
                    oRs.Open("select * from ret_sal where code = '" + SqlText(Strings.Trim(mdMain.Glcode)) + "A'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
                    while (!oRs.EOF)
                    {
                        var dr1 = e_dt.NewRow();
                        dr1["NameOfEmployer"] = CompilerServices.Operators.ConcatenateObject(oRs.Fields["name"].Value, "");
                        // The pan field goes to PANofEmployer before 2019 and to TANofEmployer
                        // from 2019 on.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                            dr1["PANofEmployer"] = CompilerServices.Operators.ConcatenateObject(oRs.Fields["pan"].Value, "");
                        else
                        {
                            dr1["TANofEmployer"] = CompilerServices.Operators.ConcatenateObject(oRs.Fields["pan"].Value, "");
                        }

                        dr1["Salaries_Id"] = e_ct;
                        dr1["ScheduleS_Id"] = Conversion.Val("14");
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                            dr1["NatureOfEmployment"] = CompilerServices.Operators.ConcatenateObject(oRs.Fields["emp_cate"].Value, "");
                        e_dt.Rows.Add(dr1);
                        var dr2 = a_dt.NewRow();
                        dr2["AddrDetail"] = CompilerServices.Operators.ConcatenateObject(oRs.Fields["add1"].Value, "");
                        dr2["CityOrTownOrDistrict"] = CompilerServices.Operators.ConcatenateObject(oRs.Fields["city"].Value, "");
                        // GetStateCode is called twice with the same state text. A result that Val
                        // reads as 0 stops the application through EndApp, after this employer's
                        // Salaries row has already been added.
                        if (Conversion.Val(GetStateCode(CompilerServices.Conversions.ToString(CompilerServices.Operators.ConcatenateObject(oRs.Fields["state"].Value, "")))) != 0)
                            dr2["StateCode"] = GetStateCode(CompilerServices.Conversions.ToString(CompilerServices.Operators.ConcatenateObject(oRs.Fields["state"].Value, "")));
                        else
                        {
                            Interaction.MsgBox("Please fill the State in Employer Address in Salary Section correctly...", Microsoft.VisualBasic.MsgBoxStyle.Information, "XML Generator Error :- ZALVERIX-1");
                            CompilerServices.ProjectData.EndApp();
                        }

                        // The & operator evaluates all three conditions. A pin of 12345 formats as
                        // "12345" (length 5), so with StateCode 99 from 2018 it goes to ZipCode. A
                        // six-digit pin such as 110001, or any other state, goes to PinCode.
                        if (Conversion.Val(CompilerServices.Operators.ConcatenateObject(dr2["StateCode"], "")) == 99 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.Len(Strings.Format(Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["pin"].Value, "")), "###0")) == 5)
                            dr2["ZipCode"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["pin"].Value, ""));
                        else
                        {
                            dr2["PinCode"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["pin"].Value, ""));
                        }

                        // Salaries_Id ties this address to the Salaries row added above for the
                        // same employer.
                        dr2["Salaries_Id"] = e_ct;
                        a_dt.Rows.Add(dr2);
                        var dr3 = g_dt.NewRow();
                        // GrossSalary uses the same three-field sum as TotalGrossSalary, but for
                        // this employer alone.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                            dr3["GrossSalary"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_201"].Value, "")) + Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_204"].Value, "")) + Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["profi"].Value, ""));
                        dr3["Salary"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_201"].Value, ""));
                        // fig_202 goes to AllowancesExemptUSection10 before 2014 and to
                        // ExemptUSection10Oth from 2014 through 2017; from 2018 it is not written
                        // on this row.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)
                            dr3["AllowancesExemptUSection10"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_202"].Value, ""));
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                        {
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                            {
                                // The house rent and travel exemptions come from oth3 and oth2 for
                                // 2014 through 2018 only.
                                dr3["ExemptUSection10HouseRent"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["oth3"].Value, ""));
                                dr3["ExemptUSection10Travel"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["oth2"].Value, ""));
                            }

                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2018)
                                dr3["ExemptUSection10Oth"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_202"].Value, ""));
                        }

                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                        {
                            // Before 2019 a negative fig_208 ends the application, while zero and
                            // positive values are stored.
                            if (Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_208"].Value, "")) >= 0)
                                dr3["AllowancesNotExempt"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_208"].Value, ""));
                            else
                            {
                                Interaction.MsgBox("Please fill the allowance recd. details in salary to generate the return..", Microsoft.VisualBasic.MsgBoxStyle.Information);
                                CompilerServices.ProjectData.EndApp();
                            }
                        }

                        dr3["ValueOfPerquisites"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_204"].Value, ""));
                        dr3["ProfitsinLieuOfSalary"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["profi"].Value, ""));
                        // DeductionUnderSection16 is written for 2013 through 2018; from 2019 the
                        // deduction sits on the ScheduleS row instead.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2013 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                            dr3["DeductionUnderSection16"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["sal4"].Value, ""));
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                            dr3["IncomeFromSalary"] = Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs.Fields["fig_220"].Value, ""));
                        dr3["Salaries_Id"] = e_ct;
                        // Salarys_Id is Salaries_Id times 100, and the OtherAllowances row below
                        // points back to the same value.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                            dr3["Salarys_Id"] = e_ct * 100;
                        g_dt.Rows.Add(dr3);
                        // Extra allowance details are read for 2018 only and are matched to the
                        // employer by the name stored in txt4.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2018)
                        {
                            oRs1.Open("select * from efile where code = '" + SqlText(Strings.Trim(mdMain.Glcode)) + "' and type = 'SCHS_2018' and txt4 = '" + SqlText(CompilerServices.Conversions.ToString(CompilerServices.Operators.ConcatenateObject(oRs.Fields["name"].Value, ""))) + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
                            if (oRs1.RecordCount > 0)
                            {
                                // The first pass sums txt3 over the matching rows into
                                // OthersIncTotal. MoveFirst then rewinds so the second pass can
                                // write one detail row per record.
                                double otinv = 0;
                                var dr5 = o_dt.NewRow();
                                dr5["OtherAllowances_Id"] = o_ct;
                                dr5["Salarys_Id"] = e_ct * 100;
                                while (!oRs1.EOF)
                                {
                                    otinv += Conversion.Val(CompilerServices.Operators.ConcatenateObject(oRs1.Fields["txt3"].Value, ""));
                                    oRs1.MoveNext();
                                }

                                oRs1.MoveFirst();
                                dr5["OthersIncTotal"] = otinv;
                                o_dt.Rows.Add(dr5);
                                while (!oRs1.EOF)
                                {
                                    var dr6 = p_dt.NewRow();
                                    dr6["NatureDesc"] = CompilerServices.Operators.ConcatenateObject(oRs1.Fields["txt1"].Value, "");
                                    // The comparison is binary, so only an exact "OTH" in txt1
                                    // copies txt2 as the other-income description.
                                    if (CompilerServices.Operators.ConditionalCompareObjectEqual(CompilerServices.Operators.ConcatenateObject(oRs1.Fields["txt1"].Value, ""), "OTH", false))
                                        dr6["OthNatOfInc"] = CompilerServices.Operators.ConcatenateObject(oRs1.Fields["txt2"].Value, "");
                                    // OthAmount keeps txt3 as text, unlike the Val-converted total
                                    // above.
                                    dr6["OthAmount"] = CompilerServices.Operators.ConcatenateObject(oRs1.Fields["txt3"].Value, "");
                                    dr6["OtherAllowances_Id"] = o_ct;
                                    p_dt.Rows.Add(dr6);
                                    oRs1.MoveNext();
                                }
                            }

                            // oRs1 is closed for each employer so that the next employer's query
                            // can reopen it.
                            oRs1.Close();
                        }

                        oRs.MoveNext();
                        // Both counters advance once per employer row, so Salaries_Id, Salarys_Id
                        // and OtherAllowances_Id stay distinct within one call.
                        e_ct += 1;
                        o_ct += 1;
                    }
                }
            }

            // Every path reaches this line with oRs still open, whether or not employer rows were
            // read.
            oRs.Close();
            oRs = null;
        }
    }
}

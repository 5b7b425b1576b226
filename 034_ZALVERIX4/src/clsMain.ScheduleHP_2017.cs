/*
 * Builds the house-property part of a return in the DataSet passed in, using the current client's
 * rows from the ret_house table. If there is any house property, it adds one ScheduleHP summary
 * row taken from the last record. It then walks every record and adds linked rows to
 * PropertyDetails, TenantDetails, Rentdetails, AddressDetailWithZipCode and CoOwners. Each
 * property's child rows share one PropertyDetails_Id, counted up from 117. The year is read from
 * the first four characters of mdMain.GlYear, and it decides which fields are filled in and which
 * codes are used.
 */
using System;
using System.Data;
using Microsoft.VisualBasic;

namespace ZALVERIX_4
{
    public partial class clsMain
    {

        /// <summary>
        /// Only adds rows; the named tables must already exist in das with matching columns. Each
        /// das.Tables lookup returns null for a missing name, and the following NewRow call would
        /// then throw. If ret_house has no rows for mdMain.Glcode, nothing is added.
        /// </summary>
        public void ScheduleHP_Details_2017(ref DataSet das)
        {
            DataTable TblScheduleHP, TblTenantDetails;
            DataTable TblAddressDetailWithZipCode, TblRentdetails, TblCoOwners;
            DataTable TblPropertyDetails;
            DataRow dr, dr_171, dr_Co;
            // Two recordsets are needed: rsh walks the house records, while rsh1 is reopened for
            // each property to fetch extra co-owners from efile.
            ADODB.Recordset rsh = new ADODB.RecordsetClass();
            rsh.CursorLocation = ADODB.CursorLocationEnum.adUseServer;
            ADODB.Recordset rsh1 = new ADODB.RecordsetClass();
            rsh1.CursorLocation = ADODB.CursorLocationEnum.adUseServer;

            // Single quotes in the client code are doubled so the SQL string literal stays intact.
            // A static cursor is used because RecordCount, MoveLast and MoveFirst are called on it
            // below.
            rsh.Open("select * from ret_house where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
            if (rsh.RecordCount == 0)
            {
            }
            else
            {
                // Running PropertyDetails_Id for the next qualifying property; HPSNO is this value
                // minus 16. For example, the first property gets id 117 and HPSNO 101, and the
                // third gets id 119 and HPSNO 103.
                double DHPS = 117;
                TblScheduleHP = new DataTable();
                // The new DataTable from the previous line is discarded; the row-building code
                // below writes into the dataset's own table.
                TblScheduleHP = das.Tables["ScheduleHP"];
                TblPropertyDetails = new DataTable();
                TblPropertyDetails = das.Tables["PropertyDetails"];
                TblRentdetails = new DataTable();
                TblRentdetails = das.Tables["Rentdetails"]; TblAddressDetailWithZipCode = new DataTable();
                TblAddressDetailWithZipCode = das.Tables["AddressDetailWithZipCode"];
                TblCoOwners = new DataTable();
                TblCoOwners = das.Tables["CoOwners"];
                TblTenantDetails = new DataTable();
                TblTenantDetails = das.Tables["TenantDetails"];

                // The schedule-level figures below are read from the last record.
                rsh.MoveLast();
                // The pattern Convert.ToString(...) + "" turns a null or DBNull field into "", and
                // Val("") gives 0, so a missing value reads as zero. A non-zero total income from
                // house property on the last record is enough to emit the schedule.
                bool hasHouseProperty = Conversion.Val(Convert.ToString(rsh.Fields["fig_347"].Value) + "") != 0;
                // From 2012 onward, a zero total still produces the schedule if any record has an
                // address. For instance, a GlYear beginning "2017" yields 2017 here.
                if (!hasHouseProperty && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                {
                    // Stops at the first record with a non-blank address; the cursor is moved back
                    // to the last record afterward.
                    rsh.MoveFirst();
                    while (!(rsh.EOF))
                    {
                        if (Convert.ToString(rsh.Fields["add_H1"].Value) + "" != "")
                        {
                            hasHouseProperty = true;
                            break;
                        }
                        rsh.MoveNext();
                    }
                }
                if (hasHouseProperty)
                {
                    // Repositions on the last record, because the address scan above may have
                    // moved the cursor.
                    rsh.MoveLast();
                    dr_171 = TblScheduleHP.NewRow();
                    // Earlier-year rent (fig_335) is written only before 2019, and the arrears
                    // figure (fig_338) only before 2017.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019)
                    {
                        dr_171["RentOfEarlierYrSec25AandAA"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_335"].Value) + "");
                    }
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2017)
                    {
                        dr_171["RentArearsSec25BAfter30pcDeduct"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_338"].Value) + "");
                    }
                    dr_171["TotalIncomeChargeableUnHP"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_347"].Value) + "");
                    // ScheduleHP_Id 16 ties this summary row to every PropertyDetails row added
                    // below, which use the same value.
                    dr_171["ScheduleHP_Id"] = Conversion.Val("16");
                    // The parent-link column name depends on mdMain.ITRNO; the summary row is
                    // linked to parent id 1.
                    dr_171[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                    TblScheduleHP.Rows.Add(dr_171);
                    // Rewinds so that each record can be tested as a separate property.
                    rsh.MoveFirst();

                    while (!(rsh.EOF))
                    {
                        // A record counts as a property if its income (fig_11_h1) or balance
                        // (fig_7_h1) is non-zero, or its address is non-blank. From 2019 onward,
                        // non-zero v25a plus v25b also qualifies. Records that fail the test add
                        // no rows and do not advance DHPS.
                        if (Conversion.Val(Convert.ToString(rsh.Fields["fig_11_h1"].Value) + "") != 0 ||
                            Conversion.Val(Convert.ToString(rsh.Fields["fig_7_h1"].Value) + "") != 0 ||
                            Convert.ToString(rsh.Fields["add_H1"].Value) + "" != "" ||
                            (Conversion.Val(Convert.ToString(rsh.Fields["v25a"].Value) + "") +
                             Conversion.Val(Convert.ToString(rsh.Fields["v25b"].Value) + "") != 0 &&
                             Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019))
                        {
                            dr = TblPropertyDetails.NewRow();
                            // HPSNO and the co-ownership fields are written only from 2012.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                            {
                                dr["HPSNO"] = DHPS - 16;
                                // A non-zero Co_Owner_Share marks the property as co-owned and
                                // stores that share. Otherwise the property is marked NO and the
                                // share is fixed at the text "100".
                                if (Conversion.Val(Convert.ToString(rsh.Fields["Co_Owner_Share"].Value) + "") != 0)
                                {
                                    dr["PropCoOwnedFlg"] = "YES";
                                    dr["AsseseeShareProperty"] = Conversion.Val(Convert.ToString(rsh.Fields["Co_Owner_Share"].Value) + "");
                                }
                                else
                                {
                                    dr["PropCoOwnedFlg"] = "NO";
                                    dr["AsseseeShareProperty"] = "100";
                                }
                            }
                            // Only a trimmed add_h2 of exactly "1" means not let out ("N"); any
                            // other value, including a blank, gives "Y".
                            if (Strings.Trim(Convert.ToString(rsh.Fields["add_h2"].Value) + "") != "1")
                                dr["ifLetOut"] = "Y";
                            else
                            {
                                dr["ifLetOut"] = "N";
                            }
                            // Before 2015 the tenant is stored on the property row. From 2015 it
                            // goes into TenantDetails instead, as done further down.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2015)
                            {
                                dr["NameofTenant"] = rsh.Fields["ten_name"].Value + "";
                                if (Strings.Trim(Convert.ToString(rsh.Fields["ten_pan"].Value) + "") != "")
                                    dr["PANofTenant"] = rsh.Fields["ten_pan"].Value + "";
                            }
                            dr["PropertyDetails_Id"] = Conversion.Val(DHPS);
                            dr["ScheduleHP_Id"] = Conversion.Val("16");
                            // The two overrides run in order, so the later one wins. From 2018, a
                            // blank tenant name gives "D". From 2019, a blank tenant together with
                            // a zero fig_7_h1 changes that to "N". For example, in 2019 with no
                            // tenant and fig_7_h1 = 50000 the result stays "D"; with fig_7_h1 = 0
                            // it becomes "N". The tenant name is not trimmed, so a name made of
                            // spaces counts as present.
                            if (rsh.Fields["ten_name"].Value + "" == "" && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                                dr["ifLetOut"] = "D";
                            if (rsh.Fields["ten_name"].Value + "" == "" && Conversion.Val(rsh.Fields["fig_7_h1"].Value + "") == 0 && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                                dr["ifLetOut"] = "N";
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                                dr["PropertyOwner"] = "SE";

                            TblPropertyDetails.Rows.Add(dr);
                            // Each property gets at most one tenant row, always with serial number
                            // 1.
                            if (rsh.Fields["ten_name"].Value + "" != "" && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                            {
                                DataRow drTen = TblTenantDetails.NewRow();
                                drTen["TenantSNo"] = "1";
                                drTen["NameofTenant"] = rsh.Fields["ten_name"].Value + "";
                                if (Strings.Trim(Convert.ToString(rsh.Fields["ten_pan"].Value) + "") != "")
                                    drTen["PANofTenant"] = rsh.Fields["ten_pan"].Value + "";
                                drTen["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                TblTenantDetails.Rows.Add(drTen);
                            }
                            // The dr variable is reused for a new Rentdetails row, so
                            // PropertyDetails_Id has to be set again below to link it to this
                            // property.
                            dr = TblRentdetails.NewRow();
                            dr["AnnualLetableValue"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_3_h1"].Value) + "");
                            dr["RentNotRealized"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_4_h1"].Value) + "");
                            dr["LocalTaxes"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_5_h1"].Value) + "");
                            dr["TotalUnrealizedAndTax"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_6_h1"].Value) + "");
                            dr["BalanceALV"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_7_h1"].Value) + "");
                            // AnnualOfPropOwned comes from fig_7_h1 in 2014 only, from fig_3_h2
                            // from 2015 onward, and is left unset in earlier years.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2014)
                            {
                                dr["AnnualOfPropOwned"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_7_h1"].Value) + "");
                            }
                            else if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                                dr["AnnualOfPropOwned"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_3_h2"].Value) + "");
                            dr["ThirtyPercentOfBalance"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_8_h1"].Value) + "");
                            dr["IntOnBorwCap"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_9_h1"].Value) + "");
                            dr["TotalDeduct"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_10_h1"].Value) + "");
                            // From 2019, arrears and unrealised rent (v25a + v25b) are reported
                            // separately and also added to income. For example, fig_11_h1 = 70000,
                            // v25a = 5000 and v25b = 3000 give ArrearsUnrealizedRentRcvd = 8000
                            // and IncomeOfHP = 78000.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                            {
                                dr["ArrearsUnrealizedRentRcvd"] = Conversion.Val(Convert.ToString(rsh.Fields["v25a"].Value) + "") + Conversion.Val(Convert.ToString(rsh.Fields["v25b"].Value) + "");
                                dr["IncomeOfHP"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_11_h1"].Value) + "") + Conversion.Val(Convert.ToString(rsh.Fields["v25a"].Value) + "") + Conversion.Val(Convert.ToString(rsh.Fields["v25b"].Value) + "");
                            }
                            else
                            {
                                dr["IncomeOfHP"] = Conversion.Val(Convert.ToString(rsh.Fields["fig_11_h1"].Value) + "");
                            }
                            dr["PropertyDetails_Id"] = Conversion.Val(DHPS);
                            TblRentdetails.Rows.Add(dr);
                            dr = TblAddressDetailWithZipCode.NewRow();
                            dr["AddrDetail"] = Convert.ToString(rsh.Fields["add_H1"].Value) + "";
                            dr["CityOrTownOrDistrict"] = Convert.ToString(rsh.Fields["City"].Value) + "";
                            // The state text is mapped to a code by GetStateCode. The code "99" is
                            // treated as outside the country, so the country and zipcode are taken
                            // from the record.
                            dr["StateCode"] = GetStateCode(Convert.ToString(rsh.Fields["state"].Value) + "");
                            if (Convert.ToString(dr["StateCode"]) == "99")
                            {
                                dr["CountryCode"] = Convert.ToString(rsh.Fields["country"].Value) + "";
                                dr["zipcode"] = Convert.ToString(rsh.Fields["zipcode"].Value) + "";
                            }
                            else
                            {
                                // For domestic addresses, a blank PIN is written as "0" and the
                                // country code is fixed at "91".
                                dr["PinCode"] = Strings.Trim(Convert.ToString(rsh.Fields["pin"].Value) + "") != "" ? Strings.Trim(Convert.ToString(rsh.Fields["pin"].Value) + "") : "0";

                                dr["CountryCode"] = "91";
                            }
                            dr["PropertyDetails_Id"] = Conversion.Val(DHPS);
                            TblAddressDetailWithZipCode.Rows.Add(dr);
                            // Co-owners 1 to 4 come from the record's own CoN_1, CoN_2 and CoN_3
                            // columns (name, PAN, percent). One is added only when its name column
                            // is non-blank, and only from 2012. The PAN and percent are copied as
                            // text without checks.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                            {
                                if (Convert.ToString(rsh.Fields["Co1_1"].Value) + "" != "")
                                {
                                    dr_Co = TblCoOwners.NewRow();
                                    dr_Co["CoOwnersSNo"] = "1";
                                    dr_Co["NameCoOwner"] = Convert.ToString(rsh.Fields["Co1_1"].Value) + "";
                                    dr_Co["PAN_CoOwner"] = Convert.ToString(rsh.Fields["Co1_2"].Value) + "";
                                    dr_Co["PercentShareProperty"] = Convert.ToString(rsh.Fields["Co1_3"].Value) + "";
                                    dr_Co["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                    TblCoOwners.Rows.Add(dr_Co);
                                }

                                if (Convert.ToString(rsh.Fields["Co2_1"].Value) + "" != "")
                                {
                                    dr_Co = TblCoOwners.NewRow();
                                    dr_Co["CoOwnersSNo"] = "2";
                                    dr_Co["NameCoOwner"] = Convert.ToString(rsh.Fields["Co2_1"].Value) + "";
                                    dr_Co["PAN_CoOwner"] = Convert.ToString(rsh.Fields["Co2_2"].Value) + "";
                                    dr_Co["PercentShareProperty"] = Convert.ToString(rsh.Fields["Co2_3"].Value) + "";
                                    dr_Co["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                    TblCoOwners.Rows.Add(dr_Co);
                                }

                                if (Convert.ToString(rsh.Fields["Co3_1"].Value) + "" != "")
                                {
                                    dr_Co = TblCoOwners.NewRow();
                                    dr_Co["CoOwnersSNo"] = "3";
                                    dr_Co["NameCoOwner"] = Convert.ToString(rsh.Fields["Co3_1"].Value) + "";
                                    dr_Co["PAN_CoOwner"] = Convert.ToString(rsh.Fields["Co3_2"].Value) + "";
                                    dr_Co["PercentShareProperty"] = Convert.ToString(rsh.Fields["Co3_3"].Value) + "";
                                    dr_Co["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                    TblCoOwners.Rows.Add(dr_Co);
                                }

                                if (Convert.ToString(rsh.Fields["Co4_1"].Value) + "" != "")
                                {
                                    dr_Co = TblCoOwners.NewRow();
                                    dr_Co["CoOwnersSNo"] = "4";
                                    dr_Co["NameCoOwner"] = Convert.ToString(rsh.Fields["Co4_1"].Value) + "";
                                    dr_Co["PAN_CoOwner"] = Convert.ToString(rsh.Fields["Co4_2"].Value) + "";
                                    dr_Co["PercentShareProperty"] = Convert.ToString(rsh.Fields["Co4_3"].Value) + "";
                                    dr_Co["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                    TblCoOwners.Rows.Add(dr_Co);
                                }
                            }
                            // Co-owners 5 and 6 are looked up in efile rows of type CO5 and CO6.
                            // They are matched on txt22 being equal to this property's full
                            // address text, so two properties with identical address text both
                            // receive the same rows. Only the first matching row is used, and this
                            // lookup does not depend on the year.
                            rsh1.Open("select * from efile where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and type = 'CO5' and txt22 = '" + (Convert.ToString(rsh.Fields["add_H1"].Value) + "").Replace("'", "''") + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                            if (rsh1.RecordCount > 0)
                            {
                                dr_Co = TblCoOwners.NewRow();
                                dr_Co["CoOwnersSNo"] = "5";
                                dr_Co["NameCoOwner"] = Convert.ToString(rsh1.Fields["txt1"].Value) + "";
                                dr_Co["PAN_CoOwner"] = Convert.ToString(rsh1.Fields["txt2"].Value) + "";
                                dr_Co["PercentShareProperty"] = Convert.ToString(rsh1.Fields["txt3"].Value) + "";
                                dr_Co["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                TblCoOwners.Rows.Add(dr_Co);
                            }
                            // rsh1 has to be closed before it is opened again for the CO6 query
                            // and for the next property; an ADODB recordset cannot be reopened
                            // while it is still open.
                            rsh1.Close();
                            rsh1.Open("select * from efile where code = '" + Strings.Trim(mdMain.Glcode).Replace("'", "''") + "' and type = 'CO6' and txt22 = '" + (Convert.ToString(rsh.Fields["add_H1"].Value) + "").Replace("'", "''") + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                            if (rsh1.RecordCount > 0)
                            {
                                dr_Co = TblCoOwners.NewRow();
                                dr_Co["CoOwnersSNo"] = "6";
                                dr_Co["NameCoOwner"] = Convert.ToString(rsh1.Fields["txt1"].Value) + "";
                                dr_Co["PAN_CoOwner"] = Convert.ToString(rsh1.Fields["txt2"].Value) + "";
                                dr_Co["PercentShareProperty"] = Convert.ToString(rsh1.Fields["txt3"].Value) + "";
                                dr_Co["PropertyDetails_Id"] = Conversion.Val(DHPS);
                                TblCoOwners.Rows.Add(dr_Co);
                            }
                            rsh1.Close();
                            // DHPS advances only for qualifying records, so PropertyDetails ids
                            // and HPSNO values stay consecutive.
                            DHPS++;
                        }
                        // The cursor moves on for every record, including records that did not
                        // qualify, so the loop always reaches EOF.
                        rsh.MoveNext();
                    }
                }
                // The recordset is closed only on this path; it is released after all records have
                // been processed.
                rsh.Close();
                rsh = null;
            }

        }

    }
}

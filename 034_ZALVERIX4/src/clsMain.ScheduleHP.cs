using System;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ZALVERIX_4
{
    public partial class clsMain
    {
        public void ScheduleHP_Details(ref System.Data.DataSet das)
        {
            System.Data.DataTable dt;
            System.Data.DataRow dr;
            System.Data.DataTable dt1;
            System.Data.DataRow dr1;
            System.Data.DataRow dr2;
            System.Data.DataTable dt2;
            System.Data.DataRow dr3;
            System.Data.DataTable dt3;
            System.Data.DataRow dr4;
            System.Data.DataTable dt4;
            System.Data.DataRow dr5;
            System.Data.DataTable dt5;
            ADODB.Recordset rsL = new ADODB.Recordset();
            rsL.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            ADODB.Recordset rsL1 = new ADODB.Recordset();
            rsL1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            rsL.Open(CreateScheduleHPCommand("select * from ret_house where code = ?", Strings.Trim(mdMain.Glcode)), Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
            if (rsL.RecordCount == 0)
                return;
            double Id = 117;
            dt = new System.Data.DataTable();
            dt = das.Tables["ScheduleHP"];
            dt1 = new System.Data.DataTable();
            dt1 = das.Tables["PropertyDetails"];
            dt2 = new System.Data.DataTable();
            dt2 = das.Tables["Rentdetails"];
            dt3 = new System.Data.DataTable();
            dt3 = das.Tables["AddressDetail"];
            dt4 = new System.Data.DataTable();
            dt4 = das.Tables["CoOwners"];
            dt5 = new System.Data.DataTable();
            dt5 = das.Tables["TenantDetails"];
            rsL.MoveLast();
            bool addSchedule = Conversion.Val(rsL.Fields["fig_347"].Value + "") != 0;
            if (!addSchedule && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
            {
                rsL.MoveFirst();
                while (!rsL.EOF)
                {
                    if (rsL.Fields["add_H1"].Value + "" != "")
                    {
                        addSchedule = true;
                        break;
                    }
                    rsL.MoveNext();
                }
            }

            if (addSchedule)
            {
                rsL.MoveLast();
                dr = dt.NewRow();
                dr["RentOfEarlierYrSec25AandAA"] = Conversion.Val(rsL.Fields["fig_335"].Value + "");
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2017)
                    dr["RentArearsSec25BAfter30pcDeduct"] = Conversion.Val(rsL.Fields["fig_338"].Value + "");
                dr["TotalIncomeChargeableUnHP"] = Conversion.Val(rsL.Fields["fig_347"].Value + "");
                dr["ScheduleHP_Id"] = Conversion.Val("16");
                dr[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
                dt.Rows.Add(dr);
                rsL.MoveFirst();
                while (!rsL.EOF)
                {
                    if (Conversion.Val(rsL.Fields["fig_11_h1"].Value + "") != 0 | Conversion.Val(rsL.Fields["fig_7_h1"].Value + "") != 0 | rsL.Fields["add_H1"].Value + "" != "")
                    {
                        dr1 = dt1.NewRow();
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                        {
                            dr1["HPSNO"] = Id - 16;
                            if (Conversion.Val(rsL.Fields["Co_Owner_Share"].Value + "") != 0)
                            {
                                dr1["PropCoOwnedFlg"] = "YES";
                                dr1["AsseseeShareProperty"] = Conversion.Val(rsL.Fields["Co_Owner_Share"].Value + "");
                            }
                            else
                            {
                                dr1["PropCoOwnedFlg"] = "NO";
                                dr1["AsseseeShareProperty"] = "100";
                            }
                        }
                        if (Strings.Trim(rsL.Fields["add_h2"].Value + "") == "1")
                            dr1["ifLetOut"] = "Y";
                        else
                            dr1["ifLetOut"] = "N";
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2015)
                        {
                            dr1["NameofTenant"] = rsL.Fields["ten_name"].Value + "";
                            if (Strings.Trim(rsL.Fields["ten_pan"].Value + "") != "")
                                dr1["PANofTenant"] = rsL.Fields["ten_pan"].Value + "";
                        }

                        dr1["PropertyDetails_Id"] = Conversion.Val(Id);
                        dr1["ScheduleHP_Id"] = Conversion.Val("16");
                        if (rsL.Fields["ten_name"].Value + "" == "" & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                            dr1["ifLetOut"] = "D";
                        dt1.Rows.Add(dr1);
                        if (rsL.Fields["ten_name"].Value + "" != "" & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                        {
                            dr5 = dt5.NewRow();
                            dr5["TenantSNo"] = "1";
                            dr5["NameofTenant"] = rsL.Fields["ten_name"].Value + "";
                            if (Strings.Trim(rsL.Fields["ten_pan"].Value + "") != "")
                                dr5["PANofTenant"] = rsL.Fields["ten_pan"].Value + "";
                            dr5["PropertyDetails_Id"] = Conversion.Val(Id);
                            dt5.Rows.Add(dr5);
                        }

                        dr2 = dt2.NewRow();
                        dr2["AnnualLetableValue"] = Conversion.Val(rsL.Fields["fig_3_h1"].Value + "");
                        dr2["RentNotRealized"] = Conversion.Val(rsL.Fields["fig_4_h1"].Value + "");
                        dr2["LocalTaxes"] = Conversion.Val(rsL.Fields["fig_5_h1"].Value + "");
                        dr2["TotalUnrealizedAndTax"] = Conversion.Val(rsL.Fields["fig_6_h1"].Value + "");
                        dr2["BalanceALV"] = Conversion.Val(rsL.Fields["fig_7_h1"].Value + "");
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2014)
                            dr2["AnnualOfPropOwned"] = Conversion.Val(rsL.Fields["fig_7_h1"].Value + "");
                        else if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2015)
                            dr2["AnnualOfPropOwned"] = Conversion.Val(rsL.Fields["fig_3_h2"].Value + "");
                        dr2["ThirtyPercentOfBalance"] = Conversion.Val(rsL.Fields["fig_8_h1"].Value + "");
                        dr2["IntOnBorwCap"] = Conversion.Val(rsL.Fields["fig_9_h1"].Value + "");
                        dr2["TotalDeduct"] = Conversion.Val(rsL.Fields["fig_10_h1"].Value + "");
                        dr2["IncomeOfHP"] = Conversion.Val(rsL.Fields["fig_11_h1"].Value + "");
                        dr2["PropertyDetails_Id"] = Conversion.Val(Id);
                        dt2.Rows.Add(dr2);
                        dr3 = dt3.NewRow();
                        dr3["AddrDetail"] = rsL.Fields["add_H1"].Value + "";
                        dr3["CityOrTownOrDistrict"] = rsL.Fields["City"].Value + "";
                        dr3["StateCode"] = GetStateCode(rsL.Fields["state"].Value + "");
                        dr3["PinCode"] = RuntimeHelpers.GetObjectValue(Interaction.IIf(Strings.Trim(rsL.Fields["pin"].Value + "") != "", Strings.Trim(rsL.Fields["pin"].Value + ""), "0"));
                        dr3["PropertyDetails_Id"] = Conversion.Val(Id);
                        dt3.Rows.Add(dr3);
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                        {
                            // One
                            if (Conversions.ToBoolean(rsL.Fields["Co1_1"].Value + "" != ""))
                            {
                                dr4 = dt4.NewRow();
                                dr4["CoOwnersSNo"] = "1";
                                dr4["NameCoOwner"] = rsL.Fields["Co1_1"].Value + "";
                                dr4["PAN_CoOwner"] = rsL.Fields["Co1_2"].Value + "";
                                dr4["PercentShareProperty"] = rsL.Fields["Co1_3"].Value + "";
                                dr4["PropertyDetails_Id"] = Conversion.Val(Id);
                                dt4.Rows.Add(dr4);
                            }

                            // Two
                            if (Conversions.ToBoolean(rsL.Fields["Co2_1"].Value + "" != ""))
                            {
                                dr4 = dt4.NewRow();
                                dr4["CoOwnersSNo"] = "2";
                                dr4["NameCoOwner"] = rsL.Fields["Co2_1"].Value + "";
                                dr4["PAN_CoOwner"] = rsL.Fields["Co2_2"].Value + "";
                                dr4["PercentShareProperty"] = rsL.Fields["Co2_3"].Value + "";
                                dr4["PropertyDetails_Id"] = Conversion.Val(Id);
                                dt4.Rows.Add(dr4);
                            }

                            // Three
                            if (Conversions.ToBoolean(rsL.Fields["Co3_1"].Value + "" != ""))
                            {
                                dr4 = dt4.NewRow();
                                dr4["CoOwnersSNo"] = "3";
                                dr4["NameCoOwner"] = rsL.Fields["Co3_1"].Value + "";
                                dr4["PAN_CoOwner"] = rsL.Fields["Co3_2"].Value + "";
                                dr4["PercentShareProperty"] = rsL.Fields["Co3_3"].Value + "";
                                dr4["PropertyDetails_Id"] = Conversion.Val(Id);
                                dt4.Rows.Add(dr4);
                            }

                            // Four
                            if (Conversions.ToBoolean(rsL.Fields["Co4_1"].Value + "" != ""))
                            {
                                dr4 = dt4.NewRow();
                                dr4["CoOwnersSNo"] = "4";
                                dr4["NameCoOwner"] = rsL.Fields["Co4_1"].Value + "";
                                dr4["PAN_CoOwner"] = rsL.Fields["Co4_2"].Value + "";
                                dr4["PercentShareProperty"] = rsL.Fields["Co4_3"].Value + "";
                                dr4["PropertyDetails_Id"] = Conversion.Val(Id);
                                dt4.Rows.Add(dr4);
                            }
                        }

                        // Five
                        rsL1.Open(CreateScheduleHPCommand("select * from efile where code = ? and type = 'CO5' and txt22 = ?", Strings.Trim(mdMain.Glcode), rsL.Fields["add_H1"].Value + ""), Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
                        if (Conversions.ToBoolean(rsL1.RecordCount > 0))
                        {
                            dr4 = dt4.NewRow();
                            dr4["CoOwnersSNo"] = "5";
                            dr4["NameCoOwner"] = rsL1.Fields["txt1"].Value + "";
                            dr4["PAN_CoOwner"] = rsL1.Fields["txt2"].Value + "";
                            dr4["PercentShareProperty"] = rsL1.Fields["txt3"].Value + "";
                            dr4["PropertyDetails_Id"] = Conversion.Val(Id);
                            dt4.Rows.Add(dr4);
                        }

                        rsL1.Close();
                        // Six
                        rsL1.Open(CreateScheduleHPCommand("select * from efile where code = ? and type = 'CO6' and txt22 = ?", Strings.Trim(mdMain.Glcode), rsL.Fields["add_H1"].Value + ""), Type.Missing, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
                        if (Conversions.ToBoolean(rsL1.RecordCount > 0))
                        {
                            dr4 = dt4.NewRow();
                            dr4["CoOwnersSNo"] = "6";
                            dr4["NameCoOwner"] = rsL1.Fields["txt1"].Value + "";
                            dr4["PAN_CoOwner"] = rsL1.Fields["txt2"].Value + "";
                            dr4["PercentShareProperty"] = rsL1.Fields["txt3"].Value + "";
                            dr4["PropertyDetails_Id"] = Conversion.Val(Id);
                            dt4.Rows.Add(dr4);
                        }

                        rsL1.Close();
                        Id = Conversion.Val(Conversions.ToString(Id)) + 1;
                    }

                    rsL.MoveNext();
                }
            }

            rsL.Close();
            rsL = null;
        }

        private ADODB.Command CreateScheduleHPCommand(string sql, params string[] values)
        {
            ADODB.Command cmd = new ADODB.Command();
            cmd.ActiveConnection = mdMain.con;
            cmd.CommandText = sql;
            foreach (string value in values)
            {
                string text = value ?? "";
                cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, text.Length), text));
            }
            return cmd;
        }
    }
}

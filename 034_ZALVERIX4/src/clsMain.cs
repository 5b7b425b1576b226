/*
 * Builds the general-information section of a return from database rows for the current code and
 * year, writing into tables of a DataSet that the caller supplies. PartA_GEN2_Details first adds
 * one parent row. It then reads the ret_1 record for the code and, only if that record exists,
 * derives an audit-information row, audit-detail rows from efile entries, and nature-of-business
 * and trade rows from ret_DEP1. Many branches depend on the year, which is the numeric value of
 * the first four characters of mdMain.GlYear, so "2020-21" gives 2020. The code, year, connection
 * and ITRNO come from mdMain, and the method also sets mdMain.Temp44AB and mdMain.Temp92e.
 */
using System;
using System.Data;
using System.Windows.Forms;
using ADODB;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ZALVERIX_4
{
    public partial class clsMain
    {

        #region 'Schedule GEN'

        /// <summary>
        /// Each call appends new rows to the named tables, and nothing here clears them first, so
        /// the DataSet must already hold those tables with the columns used below.
        /// </summary>
        public void PartA_GEN2_Details(ref DataSet das)
        {
            DataTable TdtMain, TdtAudit, TdtDetails, TdtNatOfBussiness, TdtTradeMaster, TdtTrade;
            DataRow TdrMain, TdrTrade, TdrTradeMaster, TdrNatOfBus, TdrAudit, TdrDetails;

            // The code is trimmed and each single quote is doubled so it can sit inside the quoted
            // SQL literals below; O'K becomes O''K.
            string GlCodeSql = Strings.Trim(mdMain.Glcode).Replace("'", "''");

            TdtMain = new DataTable();
            TdtMain = das.Tables["PartA_GEN2"];

            TdtAudit = new DataTable();
            TdtAudit = das.Tables["AuditInfo"];

            TdtDetails = new DataTable();
            TdtDetails = das.Tables["AuditDetails"];

            TdtNatOfBussiness = new DataTable();
            TdtNatOfBussiness = das.Tables["NatOfBus"];

            // The year decides which table receives the trade rows: "NatureOfBusiness" from 2016,
            // "Business" before. The loop at the end fills different columns to match that choice.
            TdtTradeMaster = new DataTable();
            // schema change
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2016)
                TdtTradeMaster = das.Tables["NatureOfBusiness"];
            else
            {
                TdtTradeMaster = das.Tables["Business"];
            }

            TdtTrade = new DataTable();
            TdtTrade = das.Tables["Trade"];

            // The constant 3 is the same value later written as PartA_GEN2_Id on the audit and
            // nature-of-business rows. The second column name is built from mdMain.ITRNO, so a
            // value X gives the column "X_Id".
            TdrMain=TdtMain.NewRow();
            TdrMain["PartA_GEN2_Id"] = Conversion.Val("3");
            TdrMain[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
            TdtMain.Rows.Add(TdrMain);


            ADODB.Recordset ORsRead = new ADODB.Recordset();
            ORsRead.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            ADODB.Recordset ORsRead2 = new ADODB.Recordset();
            ORsRead2.CursorLocation = ADODB.CursorLocationEnum.adUseClient;


            // ret_1 supplies the flags and auditor fields. If it has no row for the code, only the
            // parent row above is added.
            ORsRead2.Open("select * from ret_1 where code = '" + GlCodeSql + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);


            ADODB.Recordset ORsRead3 = new ADODB.Recordset();
            ORsRead3.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            // From 2019, rows whose fig_2 is 44AD, 44ADA or 44AE are left out; earlier years take
            // every NAT row. Ordering by SLNO fixes the order in which trade ids are handed out.
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4))<2019)
                        ORsRead.Open("select * from ret_DEP1 where code = '" + GlCodeSql + "' AND D_TYPE='NAT' ORDER BY SLNO" , mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
            else
                        ORsRead.Open("select * from ret_DEP1 where code = '" + GlCodeSql + "' AND D_TYPE='NAT' and (fig_2<>'44AD' and fig_2<>'44ADA' and fig_2<>'44AE') ORDER BY SLNO" , mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);

            // Running id for trade rows. It starts at 903 and goes up by one for each ret_DEP1 row
            // with a non-blank FIG_1.
            double GNatOfBus_Id;

            GNatOfBus_Id = 903;
            // Client-side static cursors give a real RecordCount, which every branch tests before
            // it reads fields.
            if (ORsRead2.RecordCount > 0)
            {
                ORsRead2.MoveFirst();
                TdrAudit = TdtAudit.NewRow();

                // A null field concatenated with "" becomes "", and Val("") is 0, so a missing
                // Q_44AA yields "N".
                TdrAudit["LiableSec44AAflg"] = Interaction.IIf(Conversion.Val(("" + ORsRead2.Fields["Q_44AA"].Value)) == 1, "Y", "N");

                // From 2020 both flags start as "N" and change only through the ret_PGBP and efile
                // checks below.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2020 )
                {
                    TdrAudit["IncDclrdUs"] = "N";
                    TdrAudit["TotalSalesExcOneCr"] = "N";

                        ORsRead3.Open("select * from ret_PGBP where code = '" + GlCodeSql + "'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                        if (ORsRead3.RecordCount > 0){
                            // If FIG_2535 + FIG_2536 + FIG_2537 equals FIG_A37, IncDclrdUs becomes
                            // "Y"; for example 100 + 200 + 0 against 300. Any difference keeps "N"
                            // and reads the R44AB_2020 efile entry instead. With no ret_PGBP row,
                            // IncDclrdUs stays "N".
                            if (Conversion.Val("" + ORsRead3.Fields["FIG_2535"].Value) + Conversion.Val("" + ORsRead3.Fields["FIG_2536"].Value)+ Conversion.Val("" + ORsRead3.Fields["FIG_2537"].Value) != Conversion.Val("" + ORsRead3.Fields["FIG_A37"].Value))
                            {
                                TdrAudit["IncDclrdUs"] = "N";
                                ORsRead3.Close();
                                // ORsRead3 is reused, so the ret_PGBP query has to be closed
                                // before this open.
                                ORsRead3.Open("select * from efile where code = '" + GlCodeSql + "' and  type = 'R44AB_2020'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                                if (ORsRead3.RecordCount > 0){
                                    TdrAudit["TotalSalesExcOneCr"] ="" + ORsRead3.Fields["txt1"].Value;
                                    // TotalSalesExcOneCr takes txt1 whatever its value. The two
                                    // agreement fields are written only when txt1 is exactly "Y":
                                    // they start as "N" and then take txt2 and txt3 when those are
                                    // non-blank.
                                    if ("" + ORsRead3.Fields["txt1"].Value == "Y")
                                    {
                                        TdrAudit["AgrOFAllAmtsRcvd"] = "N";
                                        TdrAudit["AgrOFAllPayMade"] = "N";

                                    if ("" + ORsRead3.Fields["txt2"].Value != "")
                                            TdrAudit["AgrOFAllAmtsRcvd"] ="" + ORsRead3.Fields["txt2"].Value;
                                    
                                    if ("" + ORsRead3.Fields["txt3"].Value != "")
                                            TdrAudit["AgrOFAllPayMade"] ="" + ORsRead3.Fields["txt3"].Value;
                                }
                            }
                        }
                        else
                        {
                                    TdrAudit["IncDclrdUs"] = "Y";
                        }
                        }
                   // Closes whichever query ORsRead3 opened last, either ret_PGBP or the efile
                   // entry.
                   ORsRead3.Close();
                }

                TdrAudit["LiableSec44ABflg"] = Interaction.IIf(Conversion.Val(("" + ORsRead2.Fields["Q_44AB_A"].Value)) == 1, "Y", "N");

                // Applies to year 2013 only. "YES" or "NO" is cut to its first letter, so
                // RepSec92EFlag is "Y" or "N".
                if ((Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2013) &  (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014)){
                    TdrAudit["RepSec92EFlag"] = (Strings.Mid(("" + Interaction.IIf(Conversion.Val(("" + ORsRead2.Fields["Q_92E"].Value)) == 1, "YES", "NO")), 1, 1));
                }

                // Auditor columns are filled only when Q_44AB_A is 1 and A_NAME is non-blank;
                // otherwise they stay unset.
                if (Conversion.Val(("" + ORsRead2.Fields["Q_44AB_A"].Value)) == 1)
                {
                    if (("" + ORsRead2.Fields["A_NAME"].Value) != "")
                    {
                        // Temp44AB is set here and never cleared in this method, so a "Y" already
                        // held in mdMain also counts in the AuditAccountantFlg test below.
                        mdMain.Temp44AB = "Y";
                        TdrAudit["AuditorName"] ="" + ORsRead2.Fields["A_NAME"].Value;
                        TdrAudit["AuditorMemNo"] ="" + ORsRead2.Fields["A_MEMNO"].Value;
                        TdrAudit["AudFrmName"] ="" + ORsRead2.Fields["A_FIRM"].Value;
                        TdrAudit["AudFrmPAN"] ="" + ORsRead2.Fields["A_PAN"].Value;
                        TdrAudit["AuditDate"] = mdMain.MdaDate(Conversions.ToString(("" + ORsRead2.Fields["Q_44AB_A_DATE"].Value)));

                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4))>=2013)
                        {
                            ADODB.Recordset ORsRead4 = new ADODB.Recordset();
                            ORsRead4.CursorLocation=ADODB.CursorLocationEnum.adUseClient;


                            // Only the txt1 of the current D_Furn record is copied, as plain text
                            // with no date reordering.
                            ORsRead4.Open("select * from efile where code = '" + GlCodeSql + "' and type = 'D_Furn'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);

                            if(ORsRead4.RecordCount>0)
                                TdrAudit["AuditReportFurnishDate"] ="" + ORsRead4.Fields["txt1"].Value;

                            ORsRead4.Close();

                        }

                    }

                }

              // Before the "Y" test, AuditAccountantFlg defaults to "N": always for 2014 to 2016,
              // and from 2017 only when Q_44AB_A is 1.
              if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
              {
                   if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2017)
                   {
                        if (Conversion.Val(("" + ORsRead2.Fields["Q_44AB_A"].Value)) == 1)
                            TdrAudit["AuditAccountantFlg"] = "N";
                   }
                   else
                   {
                            TdrAudit["AuditAccountantFlg"] = "N";
                   }

                   { 
                       var withBlock = ORsRead2;
                       var withBlock1 = TdrAudit;
                       // "Y" needs a non-blank A_NAME plus either Q_44AB_A of 1 or mdMain.Temp44AB
                       // already "Y". From 2017, if Q_44AB_A is not 1 and this test fails, the
                       // column is left unset.
                       if ((Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014) & ((Conversion.Val(("" + withBlock.Fields["Q_44AB_A"].Value)) == 1) | (mdMain.Temp44AB == "Y")) & ("" + withBlock.Fields["A_NAME"].Value) != "")
                       withBlock1["AuditAccountantFlg"] = "Y";
                     }
                }
                // From 2017, any D_92E efile entry for the code sets LiableSec92Eflg to "Y" and
                // sets mdMain.Temp92e.
                if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2017)
                {
                    {
                        TdrAudit["LiableSec92Eflg"] = "N";

                        ADODB.Recordset ORsRead4 = new ADODB.Recordset();

                        ORsRead4.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

                        ORsRead4.Open("select * from efile where code = '" + GlCodeSql + "' and type = 'D_92E'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);

                        if (ORsRead4.RecordCount > 0)
                        {
                            TdrAudit["LiableSec92Eflg"] = "Y";
                            mdMain.Temp92e = "Y";
                        }
                        ORsRead4.Close();
                        ORsRead4 = null;
                    }
                }


                    { 
                        // The audit row is added only after all the columns above are set, and it
                        // carries the parent id 3.
                        var withBlock2 = TdrAudit;
                        withBlock2["PartA_GEN2_Id"] = Conversion.Val("3");
                        TdtAudit.Rows.Add(TdrAudit);


                    }

                        // From 2014, efile entries become AuditDetails rows: one for D_92E, one
                        // for D_MAT (section 115JC), and one for each D_M6 entry. Each row has
                        // AuditInfo_ID 0, and from 2020 AuditFlag "Y".
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                        {
                            ADODB.Recordset ORsRead5 = new ADODB.Recordset();

                            ORsRead5.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
                            ORsRead5.Open("select * from efile where code = '" + GlCodeSql + "' and type = 'D_92E'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);

                            if (ORsRead5.RecordCount > 0)
                            {
                                ORsRead5.MoveFirst();
                                TdrDetails = TdtDetails.NewRow();
                                TdrDetails["AuditedSection"] = "92E";
                                // The date is rebuilt by character position into yyyy-mm-dd, so
                                // "31/10/2020" gives "2020-10-31". Only positions 1-2, 4-5 and
                                // 7-10 are read, so the separator character does not matter. Only
                                // the first D_92E record is used.
                                TdrDetails["DateOfAudit"] = Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt1"].Value), 7, 4) + '-' + Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt1"].Value), 4, 2) + '-' + Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt1"].Value), 1, 2);
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2020)
                          TdrDetails["AuditFlag"] = "Y";
                                TdrDetails["AuditInfo_ID"] = Conversion.Val("0");
                                TdtDetails.Rows.Add(TdrDetails);

                            }

                            ORsRead5.Close();

                            // As with D_92E, only the first D_MAT record becomes a row.
                            ORsRead5.Open("select * from efile where code = '" + GlCodeSql + "' and type = 'D_MAT'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);


                            if (ORsRead5.RecordCount > 0)
                            {
                                ORsRead5.MoveFirst();

                                TdrDetails = TdtDetails.NewRow();

                                TdrDetails["AuditedSection"] = "115JC";
                                TdrDetails["DateOfAudit"] = Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt1"].Value), 7, 4) + '-' + Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt1"].Value), 4, 2) + '-' + Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt1"].Value), 1, 2);
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2020)
                          TdrDetails["AuditFlag"] = "Y";
                       TdrDetails["AuditInfo_ID"] = Conversion.Val("0");
                                TdtDetails.Rows.Add(TdrDetails);
                            }
                            ORsRead5.Close();

                            // D_M6 entries name their own section in txt1 and keep the date in
                            // txt2 rather than txt1.
                            ORsRead5.Open("select * from efile where code = '" + GlCodeSql + "' and type = 'D_M6'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                            if (ORsRead5.RecordCount > 0)
                            {
                                ORsRead5.MoveFirst();

                                // A do-while works here because the RecordCount > 0 test
                                // guarantees at least one record before the first read.
                                do
                                {
                                    TdrDetails = TdtDetails.NewRow();

                                    TdrDetails["AuditedSection"] = ORsRead5.Fields["txt1"].Value;
                                    TdrDetails["DateOfAudit"] = Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt2"].Value), 7, 4) + '-' + Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt2"].Value), 4, 2) + '-' + Strings.Mid(Conversions.ToString(ORsRead5.Fields["txt2"].Value), 1, 2);

                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2020)
                              TdrDetails["AuditFlag"] = "Y";
                                    TdrDetails["AuditInfo_ID"] = Conversion.Val("0");
                                    TdtDetails.Rows.Add(TdrDetails);


                                    ORsRead5.MoveNext();
                                } while (!(ORsRead5.EOF == true));

                            }

                        ORsRead5.Close();
                    }

                        // The NatOfBus parent row with id 902 is added whenever ret_DEP1 returned
                        // any row, even if every FIG_1 later turns out blank.
                        if (ORsRead.RecordCount > 0)
                        {
                            ORsRead.MoveFirst();
                            TdrNatOfBus = TdtNatOfBussiness.NewRow();
                            TdrNatOfBus["NatOfBus_Id"] = Conversion.Val("902");
                            TdrNatOfBus["PartA_GEN2_Id"] = Conversion.Val("3");
                            TdtNatOfBussiness.Rows.Add(TdrNatOfBus);

                            do
                            {
                                // Rows with a blank FIG_1 are skipped and do not use up an id.
                                if (Strings.Trim("" + ORsRead.Fields["FIG_1"].Value) != "")
                                {
                                    TdrTrade = TdtTradeMaster.NewRow();

                                    TdrTrade["Code"] = "" + ORsRead.Fields["FIG_1"].Value;

                            // From 2016 the description goes on the row itself as TradeName1.
                            // Before 2016 the row gets Business_Id, and the description goes into
                            // a separate Trade row.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2016)
                              TdrTrade["TradeName1"] = "" + ORsRead.Fields["DESCR"].Value;
                            else
                            {
                              TdrTrade["Business_Id"] = Conversion.Val(GNatOfBus_Id);
                            }
                                    TdrTrade["NatOfBus_Id"] = Conversion.Val("902");
                                    TdtTradeMaster.Rows.Add(TdrTrade);

                        // Before 2016, the Trade row shares its Business_Id with the row just
                        // added. A blank DESCR adds no Trade row, but the id still advances. For
                        // FIG_1 values A, blank, B, the rows get ids 903 and 904.
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2016)
                        {
                                    if (("" + ORsRead.Fields["DESCR"].Value) != "")
                                    {
                                        TdrTradeMaster = TdtTrade.NewRow();
                                        TdrTradeMaster["TradeName"] = "" + ORsRead.Fields["DESCR"].Value;
                                        TdrTradeMaster["Business_Id"] = Conversion.Val(GNatOfBus_Id);
                                        TdtTrade.Rows.Add(TdrTradeMaster);
                                    }                     
                        }
                                    GNatOfBus_Id = GNatOfBus_Id + 1;
                                }
                                ORsRead.MoveNext();
                            } while (!(ORsRead.EOF == true));
                        }
            }

                    // ORsRead2 and ORsRead are opened whether or not ret_1 had a row, so both are
                    // closed here on every path.
                    ORsRead2.Close();
                    ORsRead2 = null;

                    ORsRead.Close();
                    ORsRead = null;


        }

        #endregion
    }
}

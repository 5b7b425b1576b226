/*
 * Builds one Schedule VIA row, holding deduction figures, from the database tables for the return
 * whose code is mdMain.Glcode, and writes it into the DataSet's ScheduleVIA and DeductUndChapVIA
 * tables. Most amounts come from one ret_misc row; the rest come from efile rows keyed by a type
 * string, and one comes from ret_eret. The year prefix of mdMain.GlYear decides which columns are
 * filled and which sources are read. While filling the row, it adds to running totals and sets
 * category flags on mdMain for later code to read.
 */
using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using ADODB;
using System;
using System.Windows.Forms;




namespace ZALVERIX_4
{
	public partial class clsMain
	{
		
		/// <summary>
		/// Needs an open mdMain.con and an existing GLTOT6A value, because amounts are added to it
		/// and never reset here. If ret_misc has no row for the code, neither table gets a row and
		/// DedTot1 to DedTot3 are set to 0.
		/// </summary>
		public void ScheduleVIA_Details(ref DataSet das) {

			DataTable dtable;
			DataRow drow;
			Recordset rs,rst;
			DataTable dtable2;
			DataRow drow2;

			double Totpartb=0, Totpartc=0, Totpartcande=0;

			// Doubles single quotes so the code can sit inside the quoted SQL literals used by
			// every query below.
			string glcode = Strings.Trim(mdMain.Glcode).Replace("'", "''");

			dtable2 = new DataTable();
			dtable2 = das.Tables["ScheduleVIA"];
			dtable = new DataTable();
			dtable = das.Tables["DeductUndChapVIA"];

			rs = new Recordset();
			rs.CursorLocation = CursorLocationEnum.adUseClient;

			rst = new Recordset();
			rst.CursorLocation = CursorLocationEnum.adUseClient;

			rs.Open("select * from ret_misc where code = '" + glcode + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rs.RecordCount > 0) {
			 rs.MoveFirst();

			 // The parent row is added before the detail row and carries the same ScheduleVIA_Id
			 // (953) that the detail row gets later.
			 drow2 = dtable2.NewRow();

			 drow2["ScheduleVIA_Id"] = Conversion.Val("953");
			 drow2[mdMain.ITRNO + "_Id"] = Conversion.Val("1");

			 dtable2.Rows.Add(drow2);

			 drow = dtable.NewRow();
			 // Each figure is read as field value + "" and passed through Conversion.Val, so a
			 // null or blank field becomes 0 instead of throwing.
			 drow["Section80C"]= Conversion.Val(rs.Fields["fig_262"].Value + "");
			 mdMain.GL80COld = Conversion.Val(rs.Fields["fig_262"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_262"].Value + "");
			 drow["Section80CCC"]= Conversion.Val(rs.Fields["fig_235"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_235"].Value + "");

			// The year is the number in the first four characters of GlYear; for example "2019-20"
			// gives 2019. Before 2012 one ret_misc field fills Section80CCD; from 2012 the two
			// 80CCD columns come from the first efile row of that type.
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2012) {
			 drow["Section80CCD"]= Conversion.Val(rs.Fields["num_933"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["num_933"].Value + "");
				} else {
			 rst.Open("Select * from efile where code = '" + glcode + "' and type='80CCD'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
				if (rst.RecordCount > 0) {
			 drow["Section80CCDEmployeeOrSE"]= Conversion.Val(rst.Fields["num2"].Value + "");
			 drow["Section80CCDEmployer"]= Conversion.Val(rst.Fields["num1"].Value + "");
				mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["num1"].Value + "") + Conversion.Val(rst.Fields["num2"].Value + "");
				} else {
			 drow["Section80CCDEmployeeOrSE"]= 0;
			 drow["Section80CCDEmployer"]= 0;
				}
				
			 rst.Close();
				}

			// Only from 2016. The columns are preset to 0 so they hold a number even when efile
			// has no matching row. Strings.Format with "###0" stores the value with no decimal
			// places or group separators.
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2016) {
			 drow["Section80CCD1B"]= 0;
			 rst.Open("Select * from efile where code = '" + glcode + "' and type='80CCD1B'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			 drow["Section80CCD1B"]= Strings.Format(Conversion.Val(rst.Fields["txt1"].Value + ""), "###0");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["txt1"].Value + "");
				}
			 rst.Close();
			 drow["Section80JJAA"]= Conversion.Val(rs.Fields["fig_257"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_257"].Value + "");

				}
			 // Cleared on every call so an earlier return's category does not remain. It is set
			 // again only when fig_236 is positive, the year is 2017 or later and the efile text
			 // is non-zero.
			 mdMain.GL80D_CAT = "";
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2011 & Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2013) {
			 drow["Section80CCF"]= Conversion.Val(rs.Fields["fig_80CCF"].Value + "");
				}
			 drow["Section80D"]= Conversion.Val(rs.Fields["fig_236"].Value + "");
			 mdMain.GL80D = Conversion.Val(rs.Fields["fig_236"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_236"].Value + "");
			if (Conversion.Val(rs.Fields["fig_236"].Value + "") > 0 & Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2017) {
			 rst.Open("select txt1 from efile where code  = '" + glcode + "' and type = '80D_CAT'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			if (Conversion.Val(rst.Fields["txt1"].Value + "") != 0) {
			 mdMain.GL80D_CAT = Conversions.ToString(rst.Fields["txt1"].Value + "");
				}
				}
			 rst.Close();
				}
			 drow["Section80DD"]= Conversion.Val(rs.Fields["fig_237"].Value + "");
			 drow["Section80DDB"]= Conversion.Val(rs.Fields["fig_240"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_237"].Value + "") + Conversion.Val(rs.Fields["fig_240"].Value + "");
			// Sets the flag "1" for amounts below 100000 and "2" from 100000 up; for example 75000
			// gives "1" and 125000 gives "2". A zero amount leaves GL80DD unchanged.
			if (Conversion.Val(rs.Fields["fig_237"].Value + "") > 0) {
			if (Conversion.Val(rs.Fields["fig_237"].Value + "") < 100000) {
			 mdMain.GL80DD = "1";
				} else {
			 mdMain.GL80DD = "2";
				}
				}
			// Before 2019 there are three bands: up to 40000, up to 60000, and above that. From
			// 2019 there are two bands, split at 40000. For example, 50000 gives "2" under both
			// rules, and 70000 gives "3" before 2019 but "2" after.
			if (Conversion.Val(rs.Fields["fig_240"].Value + "") > 0) {
			if(Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2019 ) {
			if(Conversion.Val(rs.Fields["fig_240"].Value + "")<=40000) {
			 mdMain.GL80DDB = "1";
			}
			else if(Conversion.Val(rs.Fields["fig_240"].Value + "")<=60000) {
			 mdMain.GL80DDB = "2";
			}
			else {
			 mdMain.GL80DDB = "3";
			}
			}
			else
				{
			if(Conversion.Val(rs.Fields["fig_240"].Value + "")<=40000) {
			 mdMain.GL80DDB = "1";
			}
			else 			
			{
			 mdMain.GL80DDB = "2";
			}
				}
				}
			 drow["Section80E"]= Conversion.Val(rs.Fields["fig_239"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_239"].Value + "");
		  // In C#, & binds tighter than |, so this means 2014 to 2015, or 2017 onward. A 2016 year
		  // skips the efile lookup and leaves Section80EE unset.
		  if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2014 & Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2016 | Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2017) {
			 drow["Section80EE"]= 0;
			 rst.Open("Select * from efile where code = '" + glcode + "' and type='80EE'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			 drow["Section80EE"]= Strings.Format(Conversion.Val(rst.Fields["txt1"].Value + ""), "###0");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["txt1"].Value + "");
				}
				rst.Close();
				}
			 drow["Section80G"]= Conversion.Val(rs.Fields["fig_242"].Value + "");
			 drow["Section80GG"]= Conversion.Val(rs.Fields["fig_243"].Value + "");
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2014) {
			 drow["Section80GGA"]= Conversion.Val(rs.Fields["fig_248"].Value + "");
				}
			 drow["Section80GGC"]= Conversion.Val(rs.Fields["fig_264"].Value + "");
			 // fig_248 is added to GLTOT6A in every year, even though Section80GGA is filled only
			 // before 2014.
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_242"].Value + "") + Conversion.Val(rs.Fields["fig_243"].Value + "") + Conversion.Val(rs.Fields["fig_248"].Value + "") + Conversion.Val(rs.Fields["fig_264"].Value + "");
			 drow["Section80IA"]= Conversion.Val(rs.Fields["fig_292"].Value + "");
			 drow["Section80IB"]= Conversion.Val(rs.Fields["fig_295"].Value + "");
			 drow["Section80IC"]= Conversion.Val(rs.Fields["fig_252"].Value + "");
		// From 2013 on, Section80TTA is always filled. Section80ID is filled only up to 2017 and
		// Section80CCG only up to 2019.
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2013) {
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2018) {
			 drow["Section80ID"]= Conversion.Val(rs.Fields["fig_256"].Value + "");
				}
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2020) {
			 drow["Section80CCG"]= Conversion.Val(rs.Fields["fig_8810"].Value + "");
				}
			 drow["Section80TTA"]= Conversion.Val(rs.Fields["fig_8815"].Value + "");
				}
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2019) {
			 drow["Section80TTB"]= 0;
			 rst.Open("Select * from efile where code = '" + glcode + "' and type='80TTB'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			 drow["Section80TTB"]= Strings.Format(Conversion.Val(rst.Fields["txt1"].Value + ""), "###0");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["txt1"].Value + "");
				}
			 rst.Close();
				}
			 // Collects the efile amounts for 80EEA and 80EEB so they can be added to the part B
			 // total below. It stays 0 before 2020.
			 double TotalHomeLoanInterest=0;
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2020) {
			 drow["Section80EEA"]= 0;
			 rst.Open("Select * from efile where code = '" + glcode + "' and type='80EEA'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			 drow["Section80EEA"]= Strings.Format(Conversion.Val(rst.Fields["txt1"].Value + ""), "###0");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["txt1"].Value + "");
			 TotalHomeLoanInterest += Conversion.Val(rst.Fields["txt1"].Value + "");
				}
			 rst.Close();
			 drow["Section80EEB"]= 0;
			 rst.Open("Select * from efile where code = '" + glcode + "' and type='80EEB'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			 drow["Section80EEB"]= Strings.Format(Conversion.Val(rst.Fields["txt1"].Value + ""), "###0");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["txt1"].Value + "");
			 TotalHomeLoanInterest += Conversion.Val(rst.Fields["txt1"].Value + "");
				}
			 rst.Close();
				}

			 // These ret_misc fields are added to GLTOT6A whatever the year, including fig_256 and
			 // fig_8810, whose columns are filled only in some years.
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_292"].Value + "") + Conversion.Val(rs.Fields["fig_295"].Value + "") + Conversion.Val(rs.Fields["fig_252"].Value + "") + Conversion.Val(rs.Fields["fig_256"].Value + "") + Conversion.Val(rs.Fields["fig_8810"].Value + "") + Conversion.Val(rs.Fields["fig_8815"].Value + "");
		// From 2012, Section80JJA starts at 0 and is replaced by num1 from the efile 80JJA row if
		// one exists; only that efile value is added to GLTOT6A.
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2012) {
			 drow["Section80JJA"]= Conversion.Val(rs.Fields["fig_256"].Value + "");
				} else {
			 drow["Section80JJA"]= Conversion.Val("0");
			 rst.Open("select * from efile where code = '" + glcode + "' and type = '80JJA'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rst.RecordCount > 0) {
			 rst.MoveFirst();
			 drow["Section80JJA"]= Conversion.Val(rst.Fields["num1"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rst.Fields["num1"].Value + "");
				}
				rst.Close();
				}
			 drow["Section80U"]= Conversion.Val(rs.Fields["fig_283"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_283"].Value + "");
			// The flag is "1" only when the amount is exactly 75000 and "2" for any other positive
			// amount. A zero amount leaves GL80U unchanged.
			if (Conversion.Val(drow["Section80U"] + "") > 0) {
			if (Conversion.Val(drow["Section80U"] + "") == 75000) {
			 mdMain.GL80U = "1";
				} else {
			 mdMain.GL80U = "2";
				}
				}
			 drow["Section80RRB"]= Conversion.Val(rs.Fields["fig_282"].Value + "");
			 drow["Section80QQB"]= Conversion.Val(rs.Fields["fig_275"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["fig_282"].Value + "") + Conversion.Val(rs.Fields["fig_275"].Value + "");
			 double tota=0;
			 double totb=0;
			 double totc=0;
			// Part totals are computed only from 2014. For earlier years the three total columns
			// and GlDEDTot1 are not written, and DedTot1 to DedTot3 end as 0.
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2014) {
			 tota = Conversion.Val(rs.Fields["fig_264"].Value + "") + Conversion.Val(rs.Fields["fig_248"].Value + "") + Conversion.Val(rs.Fields["fig_243"].Value + "") + Conversion.Val(rs.Fields["fig_242"].Value + "");
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) < 2016) {
			 // Values already written to drow are read back through Val. A column that was never
			 // assigned in this year's branch has a null or blank value, which reads as 0, so the
			 // same sum works across years.
			 tota += Conversion.Val(drow["Section80EE"]+ "");
				}
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2017) {
			 tota += Conversion.Val(drow["Section80EE"]+ "");
				}
			if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2016) {
			 tota += Conversion.Val(drow["Section80CCD1B"]+ "");
				}
			 tota = TotalHomeLoanInterest + tota + Conversion.Val(rs.Fields["fig_239"].Value + "") + Conversion.Val(rs.Fields["fig_240"].Value + "") + Conversion.Val(rs.Fields["fig_237"].Value + "") + Conversion.Val(rs.Fields["fig_236"].Value + "") + Conversion.Val(rs.Fields["fig_80CCF"].Value + "") + Conversion.Val(rs.Fields["fig_235"].Value + "") + Conversion.Val(rs.Fields["fig_262"].Value + "");
			 // Both the 80CCD columns and num_933 are summed. Which of them hold a value depends
			 // on whether the year is before or after 2012.
			 tota = tota + Conversion.Val(drow["Section80CCDEmployeeOrSE"]+ "") + Conversion.Val(drow["Section80CCDEmployer"]+ "") + Conversion.Val(rs.Fields["num_933"].Value + "") + Conversion.Val(rs.Fields["fig_8810"].Value + "");
			 totb = Conversion.Val(rs.Fields["fig_292"].Value + "") + Conversion.Val(rs.Fields["fig_295"].Value + "") + Conversion.Val(rs.Fields["fig_252"].Value + "") + Conversion.Val(rs.Fields["fig_256"].Value + "") + Conversion.Val(drow["Section80JJA"]+ "") + Conversion.Val(rs.Fields["fig_282"].Value + "") + Conversion.Val(rs.Fields["fig_275"].Value + "");
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2016) {
			 totb += Conversion.Val(drow["Section80JJAA"]+ "");
				}
			 // The third total combines fig_8815 and fig_283, plus Section80TTB from 2019 onward.
			 totc = Conversion.Val(rs.Fields["fig_8815"].Value + "") + Conversion.Val(rs.Fields["fig_283"].Value + "");
		if (Conversion.Val(Strings.Mid(mdMain.GlYear,1,4)) >= 2019) {
			 totc += Conversion.Val(drow["Section80TTB"]+ "");
				}
			 drow["totpartbchaptervia"] = tota;
			 mdMain.GlDEDTot1 = tota;
			 drow["totpartcchaptervia"] = totb;
			 drow["totpartcaanddchaptervia"] = totc;
			 Totpartb = tota;
			 Totpartc = totb;
			 Totpartcande = totc;
				}
			 // The overall total is copied straight from fig_747, not from the part totals
			 // computed above.
			 drow["TotalChapVIADeductions"]= Conversion.Val(rs.Fields["fig_747"].Value + "");
			 drow["ScheduleVIA_Id"]= Conversion.Val("953");
			 // Every ret_misc field must be read before this point, because rs is closed here and
			 // reopened on another table.
			 rs.Close();

			 rs.Open("select * from ret_eret where code = '" + glcode + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
			if (rs.RecordCount > 0) {
			 rs.MoveFirst();
			 drow["Section80IAB"]= Conversion.Val(rs.Fields["f_80iab"].Value + "");
			 mdMain.GLTOT6A = mdMain.GLTOT6A + Conversion.Val(rs.Fields["f_80iab"].Value + "");
			} else {
			 drow["Section80IAB"]= Conversion.Val("0");
			}
			 // The detail row is added only after the ret_eret lookup, so Section80IAB is always
			 // set, either to f_80iab or to 0.
			 dtable.Rows.Add(drow);
			}
			 rs.Close();
			 rs = null;		 
			 // These are assigned even when no ret_misc row was found, so callers always see the
			 // totals for this call, or 0.
			 mdMain.DedTot1=Totpartb;
			 mdMain.DedTot2=Totpartc;
			 mdMain.DedTot3=Totpartcande;

		}	
	}
}

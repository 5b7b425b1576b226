/*
 * Rewrites the XML return file at ClientPath so that every tag carries the ZALVERIXForm prefix,
 * under a root element whose namespaces depend on the year in mdMain.GlYear. Output goes to a
 * "_Dup" side file, which is then copied over the original and deleted. Inside the
 * UsrDeductUndChapVIA block, lines are written out as they are processed and also buffered in
 * ComboBox1. When the block closes, the buffered lines are written again under the
 * DeductUndChapVIA name. The Section80C figure comes from the efile table and changes the shared
 * mdMain.GLTOT6A total, which later lines of the same block report.
 */
namespace ZALVERIX_4
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using System.Runtime.CompilerServices;
	using System.Windows.Forms;
	using ADODB;
	using Microsoft.VisualBasic;
	using Microsoft.VisualBasic.CompilerServices;

	public partial class frmZALVERIX4 : Form
	{
		private void edfunGeneral_ZALVERIX_2014()
		{
			// A client-side cursor is used so that RecordCount gives the real row count for the
			// checks on the query result.
			Recordset rs = new Recordset();
			rs.CursorLocation = CursorLocationEnum.adUseClient;
			// TOT80C holds how much the database 80C figure exceeds mdMain.GL80COld; it is added
			// to the TotPartBchapterVIA total.
			double TOT80C;
			TOT80C = 0;
			// ComboBox1 serves as the buffer for the lines of the deduction block, so it must
			// start empty.
			ComboBox1.Items.Clear();
			// FileMode.Create on the side file means a leftover "_Dup" from an earlier pass is
			// emptied before the new output is written.
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = null;
			fs1 = new FileStream(ClientPath + "_Dup", FileMode.Create);
			StreamWriter sw = new StreamWriter(fs1);
			StreamReader sr = new StreamReader(fs);
			string strText;
			// The input's first line is dropped, and a UTF-8 declaration is written in its place;
			// only the last assignment reaches the writer.
			strText = sr.ReadLine();
			strText = @"<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>";
			strText = @"<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>";
			sw.WriteLine(strText);
			int I;
			int MaxIndex, ua;
			// Returns whose year starts below 2017 declare the ZALVERIX4FORM namespace; later years
			// declare ZALVERIX3FORM instead. Mid(GlYear, 1, 4) reads the leading four characters, so
			// for example "2019-20" gives 2019.
			if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2017)
			{
				strText = @"<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX4FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX4"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">";
			}
			else
			{
				strText = @"<ITRETURN:ZALVERIX xmlns:ITRETURN=""http://incometaxindiaefiling.gov.in/main"" xmlns:ZALVERIX3FORM=""http://incometaxindiaefiling.gov.in/ZALVERIX3"" xmlns:ZALVERIXForm=""http://incometaxindiaefiling.gov.in/master"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"">";
			}
			sw.WriteLine(strText);
			// The input's second line is read and dropped; the root element written above takes
			// its place.
			strText = sr.ReadLine();

			bool closed = false;
			// closed forces one more pass after a finished block, whose closing line has already
			// been written, so that the outer loop skips straight to reading the next line.
			while (closed || sr.Peek() > -1)
			{
				closed = false;
				strText = sr.ReadLine();
				// Every "<" gets the ZALVERIXForm prefix. Lines already carrying it become
				// "ZALVERIXForm:ZALVERIXForm:", which the next three replaces collapse back. A closing tag
				// becomes "<ZALVERIXForm:/Name>", and the end-of-block test below matches that form.
				strText = Strings.Replace(strText, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				strText = Strings.Replace(strText, "<ZALVERIXForm:ZALVERIXForm:", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				strText = Strings.Replace(strText, "</ZALVERIXForm:ZALVERIXForm:", "</ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				strText = Strings.Replace(strText, "ZALVERIXForm:ZALVERIXForm:", "ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				// Renaming here makes the opening-tag test below match, and it marks the first
				// copy of the block with the Usr name.
				strText = Strings.Replace(strText, "DeductUndChapVIA", "UsrDeductUndChapVIA", 1, -1, CompareMethod.Binary);
				// Once the block opens, the inner loop owns reading until the matching closing tag
				// or the end of input.
				if (Operators.CompareString(Strings.Trim(strText), "<ZALVERIXForm:UsrDeductUndChapVIA>", false) == 0)
				{
					while (sr.Peek() > -1) // Not Eof
					{
						// The closing line is written, then added to the buffer, so the replay
						// that follows repeats the whole block, closing tag included, with the Usr
						// prefix removed from the element names.
						if (Operators.CompareString(Strings.Trim(strText), "<ZALVERIXForm:/UsrDeductUndChapVIA>", false) == 0)
						{
							sw.WriteLine(strText);
							ComboBox1.Items.Add(strText);
							MaxIndex = ComboBox1.Items.Count - 1;
							for (I = 0; I <= MaxIndex; I++)
							{
								strText = Convert.ToString(ComboBox1.Items[I]);
								strText = Strings.Replace(strText, "ZALVERIXForm:ZALVERIXForm:", "ZALVERIXForm:", 1, -1, CompareMethod.Binary);
								sw.WriteLine(Strings.Replace(strText, "UsrDeductUndChapVIA", "DeductUndChapVIA", 1, -1, CompareMethod.Binary));
							}
							closed = true;
							break;
						}

						// Blank lines are left out of both the written block and the buffer.
						if (Operators.CompareString(strText, "", false) != 0)
						{
							// The line is buffered before the Section80C and total substitutions
							// below, so the repeated copy keeps the figures as they were read from
							// the input.
							ComboBox1.Items.Add(strText);
							if (Strings.InStr(1, strText, "Section80C>", CompareMethod.Binary) != 0)
							{
								// Single quotes in Glcode are doubled so the value stays inside
								// the SQL string literal.
								rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''", 1, -1, CompareMethod.Binary) + "' and type = 'T80C'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
								if (rs.RecordCount > 0)
								{
									strText = Convert.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject("        <ZALVERIXForm:Section80C>", rs.Fields["txt1"].Value), ""), "<ZALVERIXForm:/Section80C>"));
									// The old 80C figure in the running total is swapped for the
									// database one. For example, GLTOT6A 150000, GL80COld 100000
									// and txt1 "120000" give GLTOT6A 170000 and TOT80C 20000.
									mdMain.GLTOT6A = mdMain.GLTOT6A - mdMain.GL80COld + Conversion.Val(Operators.ConcatenateObject(rs.Fields["txt1"].Value, ""));
									TOT80C = Conversion.Val(Operators.ConcatenateObject(rs.Fields["txt1"].Value, "")) - mdMain.GL80COld;
								}

								rs.Close();
							}

							// These totals include the database 80C figure only when Section80C
							// comes before them in the block.
							if (Strings.InStr(1, strText, "TotalChapVIADeductions", CompareMethod.Binary) != 0)
								strText = "        <ZALVERIXForm:TotalChapVIADeductions>" + Strings.Format(mdMain.GLTOT6A, "###0") + "</ZALVERIXForm:TotalChapVIADeductions>";
							if (Strings.InStr(1, strText, "TotPartBchapterVIA>", CompareMethod.Binary) != 0)
								strText = "        <ZALVERIXForm:TotPartBchapterVIA>" + Strings.Format(mdMain.GlDEDTot1 + TOT80C, "###0") + "</ZALVERIXForm:TotPartBchapterVIA>";
							sw.WriteLine(strText);
						}

						// Reading ahead: the next line is prefixed and checked here, but it is
						// written at the top of the next pass. Any UsrType line written in this
						// step therefore lands just before its element.
						strText = sr.ReadLine();
						// Before 2018, a non-empty GL80D_CAT is emitted as its own
						// Section80DUsrType element.
						if (Operators.CompareString(mdMain.GL80D_CAT, "", false) != 0 & Strings.InStr(1, strText, "Section80D>", CompareMethod.Binary) != 0 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2018)
						{
							sw.WriteLine("<ZALVERIXForm:Section80DUsrType>" + mdMain.GL80D_CAT + "</ZALVERIXForm:Section80DUsrType>");
						}
						strText = Strings.Replace(strText, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
						strText = Strings.Replace(strText, "<ZALVERIXForm:ZALVERIXForm:", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
						strText = Strings.Replace(strText, "</ZALVERIXForm:ZALVERIXForm:", "</ZALVERIXForm:", 1, -1, CompareMethod.Binary);
						strText = Strings.Replace(strText, "ZALVERIXForm:ZALVERIXForm:", "ZALVERIXForm:", 1, -1, CompareMethod.Binary);
						// For 2018, the Section80D line is wrapped in a Section80DHealthInsPremium
						// group, keeping its value as the premium. The medical and check-up
						// entries are set to zero.
						if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2018 & Strings.InStr(1, strText, "Section80D>", CompareMethod.Binary) != 0)
						{
							sw.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>");
							if (Operators.CompareString(mdMain.GL80D_CAT, "", false) != 0)
								sw.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" + mdMain.GL80D_CAT + "</ZALVERIXForm:HealthInsurancePremium>");

							sw.WriteLine(Strings.Replace(strText, "Section80D", "Sec80DHealthInsurancePremiumUsr", 1, -1, CompareMethod.Binary));
							sw.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>");
							sw.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>");
							sw.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>");
							ComboBox1.Items.Add(strText);
							// Clearing strText stops the top of the loop from writing or buffering
							// this line a second time.
							strText = "";
						}
						if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2019 & Strings.InStr(1, strText, "Section80D>", CompareMethod.Binary) != 0)
						{
							ComboBox1.Items.Add(strText);
							sw.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>");
							Recordset rsTmp1 = new Recordset();
							rsTmp1.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
							rsTmp1.Open("select * from efile  where code =  '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''", 1, -1, CompareMethod.Binary) + "' and type =  '80D_PRE'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
							if (rsTmp1.RecordCount > 0)
							{
								// The premium is GL80D less the preventive check-up amount in
								// txt2. A null field gives an empty string, which Val reads as 0.
								if (Operators.CompareString(mdMain.GL80D_CAT, "", false) != 0 & mdMain.GL80D - Conversion.Val(((object)rsTmp1.Fields["txt2"].Value).ToString() + "") > 0)
								{
									sw.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" + mdMain.GL80D_CAT + "</ZALVERIXForm:HealthInsurancePremium>");
								}
								// For example, GL80D 25000 and txt2 "5000" give a premium of
								// 20000, a check-up of 5000 and the check-up flag 1.
								strText = "<ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>" + Conversions.ToString(mdMain.GL80D - Conversion.Val(((object)rsTmp1.Fields["txt2"].Value).ToString() + "")) + "</ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>";
								sw.WriteLine(strText);
								sw.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>");
								if (Conversion.Val(((object)rsTmp1.Fields["txt2"].Value).ToString() + "") != 0)
								{
									sw.WriteLine("<ZALVERIXForm:PreventiveHealthCheckUp>1</ZALVERIXForm:PreventiveHealthCheckUp>");
								}
								sw.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>" + Conversions.ToString(Conversion.Val(((object)rsTmp1.Fields["txt2"].Value).ToString() + "")) + "</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>");
								sw.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>");
								strText = "";
							}
							else
							{
								if (Operators.CompareString(mdMain.GL80D_CAT, "", false) != 0 & mdMain.GL80D > 0)
								{
									sw.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" + mdMain.GL80D_CAT + "</ZALVERIXForm:HealthInsurancePremium>");
								}
								sw.WriteLine(Strings.Replace(strText, "Section80D", "Sec80DHealthInsurancePremiumUsr", 1, -1, CompareMethod.Binary));
								sw.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>");
								sw.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>");
								sw.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>");
								strText = "";
							}
							rsTmp1.Close();
						}
						// From 2018 on, each non-empty category in GL80U, GL80DD and GL80DDB is
						// written as a UsrType element ahead of its section's line.
						if (Operators.CompareString(mdMain.GL80U, "", false) != 0 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.InStr(1, strText, "Section80U>", CompareMethod.Binary) != 0)
						{
							sw.WriteLine("<ZALVERIXForm:Section80UUsrType>" + mdMain.GL80U + "</ZALVERIXForm:Section80UUsrType>");
						}
						if (Operators.CompareString(mdMain.GL80DD, "", false) != 0 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.InStr(1, strText, "Section80DD>", CompareMethod.Binary) != 0)
						{
							sw.WriteLine("<ZALVERIXForm:Section80DDUsrType>" + mdMain.GL80DD + "</ZALVERIXForm:Section80DDUsrType>");
						}
						if (Operators.CompareString(mdMain.GL80DDB, "", false) != 0 & Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.InStr(1, strText, "Section80DDB>", CompareMethod.Binary) != 0)
						{
							sw.WriteLine("<ZALVERIXForm:Section80DDBUsrType>" + mdMain.GL80DDB + "</ZALVERIXForm:Section80DDBUsrType>");
						}
						// The look-ahead line gets the same rename as the outer loop, so the
						// closing-tag test can match it.
						strText = Strings.Replace(strText, "DeductUndChapVIA", "UsrDeductUndChapVIA", 1, -1, CompareMethod.Binary);
					}
				}
				if (closed)
					continue;
				// Lines outside the block, or the last line when input ends inside the block, are
				// written out here.
				strText = Strings.Replace(strText, "ZALVERIXForm:ZALVERIXForm:", "ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				sw.WriteLine(strText);
			}

			// Both streams are closed first so the copy reads the complete output. The rewritten
			// file then overwrites ClientPath, and the side file is deleted.
			sr.Close();
			sw.Close();
			FileInfo fInfo2 = new FileInfo(ClientPath + "_dup");
			FileInfo fInfo3 = default(FileInfo);
			fInfo3 = fInfo2.CopyTo(ClientPath, true);
			fInfo2.Delete();
		}
	}
}

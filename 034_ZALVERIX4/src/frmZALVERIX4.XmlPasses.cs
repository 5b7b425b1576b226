/*
 * Rewrites the XML return file at ClientPath line by line through a side file named ClientPath
 * plus "_Dup", using plain string replacement rather than an XML parser. The year passes write a
 * fixed root element, with a fixed declaration in all but the 2009 pass. They discard the input's
 * second line and put the ZALVERIXForm prefix on tags. The 2013 and 2014 passes also emit the
 * DeductUndChapVIA section twice: first as UsrDeductUndChapVIA, then as a buffered copy under the
 * original name. RemoveRows_Xml renames dataset tags, strips two default namespace attributes and
 * cuts midnight time parts from dates. EditXmlFile, edfunGeneral_UD and edfunGeneral_OTNew copy
 * slices into the side file, and only passes ending in CopyTo write it back over ClientPath.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;



namespace ZALVERIX_4
{
	public partial class frmZALVERIX4
	{
		/// <summary>
		/// Converts the file for the 2014-and-later layout and edits Chapter VI-A amounts on the
		/// way. ComboBox1 is cleared and used as a line buffer for the DeductUndChapVIA section,
		/// and GLTOT6A in mdMain is updated as a side effect.
		/// </summary>
		private void edfunGeneral_ZALVERIX_2014_Update()
		{
			// A client-side cursor makes RecordCount report the real row count, which the T80C
			// test depends on.
			ADODB.Recordset rs = new ADODB.Recordset();
			rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
			//Variable declaration edit

			System.IO.FileInfo fileInfo;
			System.IO.FileInfo nfileInfo;

			// Difference between the stored 80C amount and GL80COld. It stays 0 when no T80C row
			// exists and is added to GlDEDTot1 for the TotPartBchapterVIA line.
			double tempVarible = 0;
			// Set once the section's closing tag has been written and replayed, so the outer loop
			// skips its own write of that line.
			bool sectionDone = false;

			ComboBox1.Items.Clear();
			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
			// Append mode keeps anything already in the side file ahead of this output.
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);

			System.IO.StreamReader sr;
			string data;
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);

			sr = new System.IO.StreamReader(fs);
			// The input's first line is discarded. Of the two declarations assigned next, only the
			// second reaches the writer.
			data = sr.ReadLine();
			data = "<?xml version=\"1.0\" encoding=\"ISO-8859-1\" ?>";

			data = "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"no\" ?>";
			
			sw.WriteLine(data);

			// The root element comes from a fixed string, so the input's own second line, read and
			// discarded below, never reaches the output.
			data = "<ITRETURN:ZALVERIX xmlns:ITRETURN=\"http://incometaxindiaefiling.gov.in/main\" xmlns:ZALVERIX3FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX3\" xmlns:ZALVERIXForm=\"http://incometaxindiaefiling.gov.in/master\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">";
			sw.WriteLine(data);

			data = sr.ReadLine();
			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();
				// Every "<" gets the prefix. "<ZALVERIXForm:X>" would become "<ZALVERIXForm:ZALVERIXForm:X>", and
				// the next line undoes that. "</X>" becomes "<ZALVERIXForm:/X>", and the line after
				// turns it into "</ZALVERIXForm:X>".
				data = Strings.Replace(data, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				data = Strings.Replace(data, "<ZALVERIXForm:ZALVERIXForm:", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				data = Strings.Replace(data, "<ZALVERIXForm:/ZALVERIXForm:", "</ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				// The rename makes the opening tag match the trimmed comparison below, and Trim
				// lets indented lines match too.
				data = Strings.Replace(data, "DeductUndChapVIA", "UsrDeductUndChapVIA", 1, -1, CompareMethod.Binary);
				if (Operators.CompareString(Strings.Trim(data), "<ZALVERIXForm:UsrDeductUndChapVIA>", false) == 0)
				{
					// Each section line is written now, with edits, and also kept in ComboBox1. At
					// the closing tag the buffer is written again with the Usr part removed,
					// giving an UsrDeductUndChapVIA copy followed by a DeductUndChapVIA copy. The
					// buffer holds lines as read and prefixed, so the second copy keeps the
					// original 80C and total amounts and lacks the inserted 80D, 80U, 80DD and
					// 80DDB elements. If the input ends before the closing tag, no replay happens
					// and the outer loop writes the last line read.
					while (sr.Peek() > -1)
					{
						// The closing tag is matched in the "<ZALVERIXForm:/" form that the prefixing
						// in the inner loop produces.
						if (Operators.CompareString(Strings.Trim(data), "<ZALVERIXForm:/UsrDeductUndChapVIA>", false) == 0)
						{
							sw.WriteLine(data);
							ComboBox1.Items.Add(data);
							int loopVar = 0;
							int loopVarLmt = ComboBox1.Items.Count - 1;
							for (loopVar = 0; loopVar <= loopVarLmt; loopVar++)
							{
								sw.WriteLine(Strings.Replace(Conversions.ToString(ComboBox1.Items[loopVar]), "UsrDeductUndChapVIA", "DeductUndChapVIA", 1, -1, CompareMethod.Binary));
							}
							sectionDone = true;
							break;
						}
						else if (Operators.CompareString(data, "", false) != 0)
						{
							ComboBox1.Items.Add(data);

							if (Strings.InStr(1, data, "Section80C>", CompareMethod.Binary) != 0)
							{
								// Single quotes in Glcode are doubled to keep them inside the SQL
								// literal. Without a T80C row, the Section80C line passes through
								// unchanged.
								rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''", 1, -1, CompareMethod.Binary) + "' and type = 'T80C'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
								if ((rs.RecordCount > 0))
								{

									// Example: GLTOT6A 150000, GL80COld 100000 and txt1 120000
									// give GLTOT6A 170000 and tempVarible 20000.
									data = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject("        <ZALVERIXForm:Section80C>", rs.Fields["txt1"].Value), ""), "<ZALVERIXForm:/Section80C>"));
									mdMain.GLTOT6A = mdMain.GLTOT6A - mdMain.GL80COld + Conversion.Val(Operators.ConcatenateObject(rs.Fields["txt1"].Value, ""));
									tempVarible = Conversion.Val(Operators.ConcatenateObject(rs.Fields["txt1"].Value, "")) - mdMain.GL80COld;

								}
								rs.Close();
							}

							// The format "###0" writes the adjusted GLTOT6A rounded to a whole
							// number without grouping, e.g. 170000.
							if (Strings.InStr(1, data, "TotalChapVIADeductions", CompareMethod.Binary) != 0)
								data = "        <ZALVERIXForm:TotalChapVIADeductions>" + Strings.Format(mdMain.GLTOT6A, "###0") + "</ZALVERIXForm:TotalChapVIADeductions>";

							// The Part B total is GlDEDTot1 plus the 80C difference, e.g. 200000 +
							// 20000 gives 220000.
							if (Strings.InStr(1, data, "TotPartBchapterVIA>", CompareMethod.Binary) != 0)
								data = "        <ZALVERIXForm:TotPartBchapterVIA>" + Strings.Format(mdMain.GlDEDTot1 + tempVarible, "###0") + "</ZALVERIXForm:TotPartBchapterVIA>";
							sw.WriteLine(data);

						}
						// This line is written only on the next pass, so the elements inserted
						// below land just ahead of it.
						data = sr.ReadLine();

						// The year is the value of the first four characters of GlYear, so
						// "2018-19" gives 2018. This test runs on the raw line, before prefixing.
						if (!(Operators.CompareString(mdMain.GL80D_CAT, "", false) == 0) && Strings.InStr(1, data, "Section80D>", CompareMethod.Binary) != 0 && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2018)
							sw.WriteLine("<ZALVERIXForm:Section80DUsrType>" + mdMain.GL80D_CAT + "</ZALVERIXForm:Section80DUsrType>");

						data = Strings.Replace(data, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
						data = Strings.Replace(data, "<ZALVERIXForm:ZALVERIXForm:", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
						data = Strings.Replace(data, "</ZALVERIXForm:ZALVERIXForm:", "</ZALVERIXForm:", 1, -1, CompareMethod.Binary);

						// For 2018 the Section80D line is replaced by a Section80DHealthInsPremium
						// block that holds its amount under a new tag and zero medical and
						// check-up amounts. The original line goes only to the buffer.
						if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2018 && Strings.InStr(1, data, "Section80D>", CompareMethod.Binary) != 0)
						{
							sw.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>");
							if (!(Operators.CompareString(mdMain.GL80D_CAT, "", false) == 0))
								sw.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" + mdMain.GL80D_CAT + "</ZALVERIXForm:HealthInsurancePremium>");

							sw.WriteLine(Strings.Replace(data, "Section80D", "Sec80DHealthInsurancePremiumUsr", 1, -1, CompareMethod.Binary));
							sw.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>");
							sw.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>");

							sw.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>");
							ComboBox1.Items.Add(data);
							data = "";
						}

						// For 2019 the block is built from the 80D_PRE row when present: the
						// premium is GL80D minus txt2, and txt2 is the check-up amount. Example:
						// GL80D 30000 and txt2 5000 write a premium of 25000,
						// PreventiveHealthCheckUp 1 and a check-up amount of 5000. Without a row
						// the block matches the 2018 one, except that HealthInsurancePremium also
						// needs GL80D above 0.
						if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2019 && Strings.InStr(1, data, "Section80D>", CompareMethod.Binary) != 0)
						{
							ComboBox1.Items.Add(data);
							sw.WriteLine("<ZALVERIXForm:Section80DHealthInsPremium>");
							ADODB.Recordset rs80d = new ADODB.Recordset();
							rs80d.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
							rs80d.Open("select * from efile  where code =  '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''", 1, -1, CompareMethod.Binary) + "' and type =  '80D_PRE'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic);
							if ((rs80d.RecordCount > 0))
							{
								// The category element is written only when the premium left after
								// the check-up amount is positive.
								if (!(Operators.CompareString(mdMain.GL80D_CAT, "", false) == 0) && (mdMain.GL80D - Conversion.Val(rs80d.Fields["txt2"].Value.ToString() + "")) > 0)
									sw.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" + mdMain.GL80D_CAT + "</ZALVERIXForm:HealthInsurancePremium>");

								data = "<ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>" + Conversions.ToString(mdMain.GL80D - Conversion.Val(rs80d.Fields["txt2"].Value.ToString() + "")) + "</ZALVERIXForm:Sec80DHealthInsurancePremiumUsr>";
								sw.WriteLine(data);


								sw.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>");

								if (!(Conversion.Val(rs80d.Fields["txt2"].Value.ToString() + "") == 0))
									sw.WriteLine("<ZALVERIXForm:PreventiveHealthCheckUp>1</ZALVERIXForm:PreventiveHealthCheckUp>");

								sw.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>" + Conversions.ToString(Conversion.Val(rs80d.Fields["txt2"].Value.ToString())) + "</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>");
								sw.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>");
								data = "";
							}
							else
							{
								if (!(Operators.CompareString(mdMain.GL80D_CAT, "", false) == 0) && mdMain.GL80D > 0)
									sw.WriteLine("<ZALVERIXForm:HealthInsurancePremium>" + mdMain.GL80D_CAT + "</ZALVERIXForm:HealthInsurancePremium>");

								sw.WriteLine(Strings.Replace(data, "Section80D", "Sec80DHealthInsurancePremiumUsr", 1, -1, CompareMethod.Binary));
								sw.WriteLine("<ZALVERIXForm:Sec80DMedicalExpenditureUsr>0</ZALVERIXForm:Sec80DMedicalExpenditureUsr>");
								sw.WriteLine("<ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>0</ZALVERIXForm:Sec80DPreventiveHealthCheckUpUsr>");


								sw.WriteLine("</ZALVERIXForm:Section80DHealthInsPremium>");
								data = "";
							}


							rs80d.Close();
						}

						// Written before the current line, which goes out on the next pass, so
						// each type element sits just ahead of its amount element.
						if (!(Operators.CompareString(mdMain.GL80U, "", false) == 0) && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 && (Strings.InStr(1, data, "Section80U>", CompareMethod.Binary) != 0))
							sw.WriteLine("<ZALVERIXForm:Section80UUsrType>" + mdMain.GL80U + "</ZALVERIXForm:Section80UUsrType>");

						if (!(Operators.CompareString(mdMain.GL80DD, "", false) == 0) && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 && (Strings.InStr(1, data, "Section80DD>", CompareMethod.Binary) != 0))
							sw.WriteLine("<ZALVERIXForm:Section80DDUsrType>" + mdMain.GL80DD + "</ZALVERIXForm:Section80DDUsrType>");

						if (!(Operators.CompareString(mdMain.GL80DDB, "", false) == 0) && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 && (Strings.InStr(1, data, "Section80DDB>", CompareMethod.Binary) != 0))
							sw.WriteLine("<ZALVERIXForm:Section80DDBUsrType>" + mdMain.GL80DDB + "</ZALVERIXForm:Section80DDBUsrType>");


						// Renaming after the inserts keeps the next closing-tag test in step with
						// the outer loop's rename.
						data = Strings.Replace(data, "DeductUndChapVIA", "UsrDeductUndChapVIA", 1, -1, CompareMethod.Binary);
					}
					// The closing line is already written, so continue skips the write below.
					// Resetting the flag lets a later section be detected afresh.
					if (sectionDone)
					{
						sectionDone = false;
						continue;
					}
				}
				sw.WriteLine(data);
			}

			sr.Close();
			sw.Close();

			// The side file replaces ClientPath and is then deleted.
			fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
			nfileInfo = fileInfo.CopyTo(ClientPath, true);
			fileInfo.Delete();
		}
		/// <summary>
		/// Converts the file for the 2013 layout with the same section duplication as the 2014 pass
		/// but no value edits. Unlike that pass, blank lines inside the section are written and
		/// buffered.
		/// </summary>
		private void edfunGeneral_ZALVERIX_2013()
		{
			//Variable declaration edit

			System.IO.FileInfo fileInfo;
			System.IO.FileInfo nfileInfo;
			bool sectionDone = false;

			ComboBox1.Items.Clear();
			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);

			System.IO.StreamReader sr;
			string data;
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);

			sr = new System.IO.StreamReader(fs);
			data = sr.ReadLine();
			// The input's first line is discarded and an ISO-8859-1 declaration is written in its
			// place.
			data = "<?xml version=\"1.0\" encoding=\"ISO-8859-1\" ?>";
			sw.WriteLine(data);

			data = "<ITRETURN:ZALVERIX xsi:schemaLocation=\"http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd\" xmlns:ZALVERIX1FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX1\" xmlns:ZALVERIX2FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX2\" xmlns:ZALVERIX3FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX3\" xmlns:ZALVERIX4FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX4\" xmlns:ITRETURN=\"http://incometaxindiaefiling.gov.in/main\" xmlns:ZALVERIXForm=\"http://incometaxindiaefiling.gov.in/master\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\">";
			sw.WriteLine(data);

			data = sr.ReadLine();
			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();
				data = Strings.Replace(data, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
				data = Strings.Replace(data, "DeductUndChapVIA", "UsrDeductUndChapVIA", 1, -1, CompareMethod.Binary);
				if (Operators.CompareString(Strings.Trim(data), "<ZALVERIXForm:UsrDeductUndChapVIA>", false) == 0)
				{
					// Each section line is written under the Usr name and buffered. At the closing
					// tag the buffer is written again under the original name.
					while (sr.Peek() > -1)
					{
						if (Operators.CompareString(Strings.Trim(data), "<ZALVERIXForm:/UsrDeductUndChapVIA>", false) == 0)
						{
							sw.WriteLine(data);
							ComboBox1.Items.Add(data);
							int loopVar = 0;
							int loopVarLmt = ComboBox1.Items.Count - 1;
							for (loopVar = 0; loopVar <= loopVarLmt; loopVar++)
							{
								sw.WriteLine(Strings.Replace(Conversions.ToString(ComboBox1.Items[loopVar]), "UsrDeductUndChapVIA", "DeductUndChapVIA", 1, -1, CompareMethod.Binary));
							}
							sectionDone = true;
							break;
						}
						else
						{
							sw.WriteLine(data);
							ComboBox1.Items.Add(data);
							data = sr.ReadLine();
							// This step only prefixes "<". The closing tag therefore keeps the
							// "<ZALVERIXForm:/" form that 229 matches.
							data = Strings.Replace(data, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary);
							data = Strings.Replace(data, "DeductUndChapVIA", "UsrDeductUndChapVIA", 1, -1, CompareMethod.Binary);

						}
					}
					if (sectionDone)
					{
						sectionDone = false;
						continue;
					}
				}
				sw.WriteLine(data);
			}

			sr.Close();
			sw.Close();

			fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
			nfileInfo = fileInfo.CopyTo(ClientPath, true);
			fileInfo.Delete();
		}
		/// <summary>
		/// Replaces the declaration and root element, then prefixes every "&lt;" in the remaining
		/// lines. There is no section handling.
		/// </summary>
		private void edfunGeneral_ZALVERIX_2010()
		{
			//Variable declaration edit

			System.IO.FileInfo fileInfo;
			System.IO.FileInfo nfileInfo;

			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);

			System.IO.StreamReader sr;
			string data;
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);

			sr = new System.IO.StreamReader(fs);
			data = sr.ReadLine();
			data = "<?xml version=\"1.0\" encoding=\"ISO-8859-1\"?>";
			sw.WriteLine(data);

			data = "<ITRETURN:ZALVERIX xsi:schemaLocation=\"http://incometaxindiaefiling.gov.in/main ZALVERIXMain10.xsd\" xmlns:ZALVERIX1FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX1\" xmlns:ZALVERIX2FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX2\" xmlns:ZALVERIX3FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX3\" xmlns:ZALVERIX4FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX4\" xmlns:ITRETURN=\"http://incometaxindiaefiling.gov.in/main\" xmlns:ZALVERIXForm=\"http://incometaxindiaefiling.gov.in/master\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" > ";
			sw.WriteLine(data);

			data = sr.ReadLine();
			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();
				sw.WriteLine(Strings.Replace(data, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary));
			}

			sr.Close();
			sw.Close();

			fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
			nfileInfo = fileInfo.CopyTo(ClientPath, true);
			fileInfo.Delete();
		}

		/// <summary>
		/// Works like the 2010 pass, except that the input's own first line is kept and only the
		/// root element is replaced.
		/// </summary>
		private void edfunGeneral_ZALVERIX_2009()
		{
			//Variable declaration edit

			System.IO.FileInfo fileInfo;
			System.IO.FileInfo nfileInfo;

			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);

			System.IO.StreamReader sr;
			string data;
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);

			sr = new System.IO.StreamReader(fs);
			data = sr.ReadLine();
			sw.WriteLine(data);
			data = "<ITRETURN:ZALVERIX xsi:schemaLocation=\"http://incometaxindiaefiling.gov.in/main ZALVERIXMain09.xsd\" xmlns:ZALVERIX1FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX1\" xmlns:ZALVERIX2FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX2\" xmlns:ZALVERIX3FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX3\" xmlns:ZALVERIX4FORM=\"http://incometaxindiaefiling.gov.in/ZALVERIX4\" xmlns:ITRETURN=\"http://incometaxindiaefiling.gov.in/main\" xmlns:ZALVERIXForm=\"http://incometaxindiaefiling.gov.in/master\" xmlns:xsi=\"http://www.w3.org/2001/XMLSchema-instance\" > ";
			sw.WriteLine(data);
			data = sr.ReadLine();

			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();
				sw.WriteLine(Strings.Replace(data, "<", "<ZALVERIXForm:", 1, -1, CompareMethod.Binary));
			}

			sr.Close();
			sw.Close();

			fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
			nfileInfo = fileInfo.CopyTo(ClientPath, true);
			fileInfo.Delete();
		}
		/// <summary>
		/// Cleans a dataset-style export by renaming NewDataSet, removing the two default namespace
		/// attributes and trimming midnight time parts from dates. Any stale side file is deleted
		/// first, because CreateNew fails when the file exists.
		/// </summary>
		private void RemoveRows_Xml()
		{
			//Variable declaration edit
			System.IO.FileInfo fileInfo;
			System.IO.FileInfo nfileInfo;
			System.IO.FileStream source = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);

			fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
			if (fileInfo.Exists == true)
				fileInfo.Delete();
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.CreateNew);
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);
			System.IO.StreamReader sr;
			sr = new System.IO.StreamReader(source);


			int Key;
			int xKey;

			string data;
			string ZALVERIX;
			string xitr;

			// Files from before 2017 carry the ZALVERIX4 default namespace, and later ones carry ZALVERIX3.
			if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2017)
				ZALVERIX = "xmlns=\"http://incometaxindiaefiling.gov.in/ZALVERIX4\"";
			else
				ZALVERIX = "xmlns=\"http://incometaxindiaefiling.gov.in/ZALVERIX3\"";

			xitr = "xmlns=\"http://incometaxindiaefiling.gov.in/master\"";

			while (sr.Peek() > -1)
			{

				data = sr.ReadLine();

				// The test ignores case but the replacement is case-sensitive, so only the exact
				// spelling "NewDataSet" is renamed.
				if (Strings.InStr(data, "NewDataSet", Microsoft.VisualBasic.CompareMethod.Text) != 0)
					data = Strings.Replace(data, "NewDataSet", "ZALVERIX", 1, -1, CompareMethod.Binary);


				if (!(Operators.CompareString(data, "<NewDataSet>", false) == 0) && !(Operators.CompareString(data, "</NewDataSet>", false) == 0))
				{

					// The attribute text is removed wherever it occurs in the line.
					if (Strings.InStr(data, ZALVERIX, Microsoft.VisualBasic.CompareMethod.Text) != 0)
						data = Strings.Replace(data, ZALVERIX, "", 1, -1, CompareMethod.Binary);

					if (Strings.InStr(data, xitr, Microsoft.VisualBasic.CompareMethod.Text) != 0)
						data = Strings.Replace(data, xitr, "", 1, -1, CompareMethod.Binary);

					if (Strings.InStr(data, "NewDataSet", Microsoft.VisualBasic.CompareMethod.Text) != 0)
						data = Strings.Replace(data, "NewDataSet ", "ITRETURN:ZALVERIX", 1, -1, CompareMethod.Binary);

					// Cuts from the first "T00:" up to the next "<". Example:
					// "<DOB>1980-05-01T00:00:00+05:30</DOB>" keeps "<DOB>1980-05-01" before Key
					// and "</DOB>" from xKey on. The line needs a "<" after the time part; with
					// none, xKey is 0 and Mid rejects a start of 0.
					if (Strings.InStr(data, "T00:00:00", Microsoft.VisualBasic.CompareMethod.Text) != 0)
					{
						Key = Strings.InStr(data, "T00:", Microsoft.VisualBasic.CompareMethod.Text);
						xKey = Strings.InStr(Key, data, "<", Microsoft.VisualBasic.CompareMethod.Text);
						data = Strings.Mid(data, 1, Key - 1) + Strings.Mid(data, xKey);
						sw.WriteLine(data);
					}
					else
					{
						sw.WriteLine(data);
					}
				}


			}

			sr.Close();
			sw.Close();


			// The side file made above is copied over ClientPath and deleted.
			nfileInfo = fileInfo.CopyTo(ClientPath, true);
			fileInfo.Delete();
		}
		/// <summary>
		/// Starts a new side file holding the lines up to and including the first one that contains
		/// "&lt;PersonalInfo&gt;", ignoring case. The side file is not copied back, so passes that
		/// open it in append mode add after this head.
		/// </summary>
		private void EditXmlFile()
		{
			//Variable declaration edit
			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);

			System.IO.FileInfo fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
			if (fileInfo.Exists == true)
				fileInfo.Delete();
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.CreateNew);
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);
			System.IO.StreamReader sr;
			sr = new System.IO.StreamReader(fs);


			string data;
			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();
				// If no line matches, the whole file is copied.
				if (Strings.InStr(data, "<PersonalInfo>", Microsoft.VisualBasic.CompareMethod.Text) != 0)
				{
					sw.WriteLine(data);
					break;
				}

				sw.WriteLine(data);
			}

			sr.Close();
			sw.Close();

		}
		/// <summary>
		/// Appends one slice of ClientPath to the side file, from the first line containing
		/// StartStr through the first line containing EndStr, both included and matched without
		/// regard to case. With flg true the side file then replaces ClientPath; otherwise it stays
		/// for further appends.
		/// </summary>
		private void edfunGeneral_UD(string StartStr, string EndStr, bool flg = false)
		{
			int key = 0;
			ADODB.Recordset rs = new ADODB.Recordset();
			rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);

			System.IO.StreamReader sr;
			string data;
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);

			sr = new System.IO.StreamReader(fs);
			string StrDel = "";
			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();

				// Inside the slice, a TotalBalCFNY line is held back and the following line takes
				// its place. Example: Start, A, TotalBalCFNY, B, End is written as Start, A, B,
				// TotalBalCFNY, End.
				if (key == 1 && Strings.InStr(data, "TotalBalCFNY>", Microsoft.VisualBasic.CompareMethod.Text) != 0)
				{
					StrDel = data;
					data = sr.ReadLine();
				}

				if (key == 1 || Strings.InStr(data, StartStr, Microsoft.VisualBasic.CompareMethod.Text) != 0)
				{
					// StrDel goes out just before the end line. When no TotalBalCFNY line was seen
					// it is empty, so a blank line is written there.
					if (Strings.InStr(data, EndStr, Microsoft.VisualBasic.CompareMethod.Text) != 0)
						sw.WriteLine(StrDel);

					sw.WriteLine(data);

					if (Strings.InStr(data, EndStr, Microsoft.VisualBasic.CompareMethod.Text) != 0)
						break;


					// After the first matching line, every line is copied until the end line.
					key = 1;
				}
			}

			sr.Close();
			sw.Close();

			if (flg == true)
			{
				System.IO.FileInfo fileInfo;
				System.IO.FileInfo nfileInfo;
				fileInfo = new System.IO.FileInfo(ClientPath + "_dup");
				nfileInfo = fileInfo.CopyTo(ClientPath, true);
				fileInfo.Delete();
			}
		}
		/// <summary>
		/// Appends to the side file every line from the first one containing StartStr up to, but
		/// not including, a trimmed "&lt;Deductions&gt;" line or, from 2014 on,
		/// "&lt;IncChargblSplRateOS&gt;". These stop lines end the scan even before StartStr is
		/// found, and the side file is not copied back.
		/// </summary>
		private void edfunGeneral_OTNew(string StartStr, string EndStr)
		{
			//Variable declaration edit
			fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
			System.IO.FileStream temp = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);

			System.IO.StreamReader sr;
			string data;
			System.IO.StreamWriter sw = new System.IO.StreamWriter(temp);
			sr = new System.IO.StreamReader(fs);
			bool key = false;
			while (sr.Peek() > -1)
			{
				data = sr.ReadLine();

				if (Operators.CompareString(Strings.Trim(data), "<Deductions>", false) == 0)
					break;

				//, v 2014 doesnt have schedule DEductions any more. This is added just in case in the future they are added back
				if ((Operators.CompareString(Strings.Trim(data), "<IncChargblSplRateOS>", false) == 0 && Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014))
					break;

				if (key == true || Strings.InStr(data, StartStr, Microsoft.VisualBasic.CompareMethod.Text) != 0)
				{
					sw.WriteLine(data);

					key = true;
				}
			}

			sr.Close();
			sw.Close();
		}


	}
}

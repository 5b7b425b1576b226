/*
 * Rewrites selected XML-like blocks of the text file at ClientPath line by line, reordering,
 * dropping or renaming child lines, and appends only those rewritten blocks to ClientPath +
 * "_Dup". Each method opens both files again, so each call rescans ClientPath from its first line,
 * and successive calls add their output to "_Dup" in call order. Matching uses VB InStr with
 * CompareMethod.Text, which is case-insensitive and returns a 1-based position or 0. The first
 * four characters of mdMain.GlYear, read through Conversion.Val, pick the layout; for "2019-20"
 * that gives 2019. Both readers store their stream in the shared field fs.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.IO;
using System.Windows.Forms;
namespace ZALVERIX_4
{
	public partial class frmZALVERIX4
	{
		/// <summary>
		/// Finds the first line containing StartStr and holds back the line after it (temp). It
		/// copies the rest of that block through the line containing "&lt;/TotalBFLossSetOff&gt;",
		/// renaming, dropping or inserting lines on the way. It then writes temp after that closing
		/// line, so the first child moves to the end. It stops at the EndStr line, so only one
		/// block is handled.
		/// </summary>
		private void edfunGeneral_BFLA(string StartStr, string EndStr)
		{
			// FileMode.Open needs ClientPath to exist. FileMode.Append creates "_Dup" if it is
			// missing and adds to its end.
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			string temp, line;
			
			StreamReader fr;
			StreamWriter fw;
			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			// Peek returns -1 once no characters remain, which ends the scan.
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				if (Strings.InStr(line, StartStr, CompareMethod.Text) != 0)
				{
					fw.WriteLine(line);
					// This line is not written here; it is written after the closing
					// "</TotalBFLossSetOff>" line.
					line = fr.ReadLine();
					temp = line;
					// The test sits before each read, so the line holding "</TotalBFLossSetOff>"
					// still goes through the branches below before the loop ends.
					while (!(Strings.InStr(line, "</TotalBFLossSetOff>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
                        if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014)
                        {
                            if (Strings.Trim(line).Equals("<SpeculativeInc>"))
                            {
                                // Gets the same writer, and the input lines from here up to the
                                // first line containing "<STCG15Per>" are skipped. That
                                // "<STCG15Per>" line is not skipped; it falls through to the
                                // checks below.
                                FillBFLA_2014(fw);
                                line = fr.ReadLine();
                                while (Strings.InStr(line, "<STCG15Per>", CompareMethod.Text) == 0)
                                {
                                    line = fr.ReadLine();
                                }
                            }
                        }
                        //16-Sep-2015
                        if (Strings.InStr(line, "<IncOfCurYrUnderThatHead>", CompareMethod.Text) != 0)
                        {
                            //do nothing, relocated at the end
                        }
                        //26-Sep-2015
                        else if (Strings.InStr(line, "<HPlossCurYrSetoff>", CompareMethod.Text) != 0)
                        {
                            // This and the next three branches drop the line: continue moves on
                            // without writing it. The tags include the angle brackets, so
                            // "<IncOfCurYrAfterSetOffBFLosses>" does not match
                            // "<IncOfCurYrAfterSetOff>".
                            continue;
                        }
                        else if (Strings.InStr(line, "<BusLossSetoff>", CompareMethod.Text) != 0)
                        {
                            continue;
                        }
                        else if (Strings.InStr(line, "<OthSrcLossNoRaceHorseSetoff>", CompareMethod.Text) != 0)
                        {
                            continue;
                        }
                        else if (Strings.InStr(line, "<IncOfCurYrAfterSetOff>", CompareMethod.Text) != 0)
                        {
                            continue;
                        }
                        else if (Strings.Trim(line).Equals("<IncOfCurYrUndHeadFromCYLA>"))
                        {
                            //dont do any change
                            fw.WriteLine(line);
                        }
                        else
                        {
                            // The CompareMethod.Binary replace is case-sensitive and changes every
                            // "IncCYLA" in the line. For example, "<IncCYLA>" becomes "<IncBFLA>".
                            fw.WriteLine(Strings.Replace(line, "IncCYLA", "IncBFLA", 1, -1, CompareMethod.Binary));
                            // From 2019, a zero-filled block is added right after the line that
                            // closes LTCG20Per, STCGAppRate or OthSrcRaceHorse. These are the
                            // lines the layout expects to follow those elements.
                            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                            { 
                                if (Strings.InStr(line, "</LTCG20Per>", CompareMethod.Text) != 0) 
                                {
                                    fw.WriteLine("<LTCGDTAARate>");
                                    fw.WriteLine("<IncBFLA>");
                                    fw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>");
                                    fw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>");
                                    fw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>");
                                    fw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>");
                                    fw.WriteLine("</IncBFLA>");
                                    fw.WriteLine("</LTCGDTAARate>");
                                }
                                if (Strings.InStr(line, "</STCGAppRate>", CompareMethod.Text) != 0)
                                {
                                    fw.WriteLine("<STCGDTAARate>");
                                    fw.WriteLine("<IncBFLA>");
                                    fw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>");
                                    fw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>");
                                    fw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>");
                                    fw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>");
                                    fw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>");
                                    fw.WriteLine("</IncBFLA>");
                                    fw.WriteLine("</STCGDTAARate>");
                                }
                                if (Strings.InStr(line, "</OthSrcRaceHorse>", CompareMethod.Text) != 0)
                                {
                                    fw.WriteLine("<IncOSDTAA>");
                                    fw.WriteLine("<IncBFLA>");
                                    fw.WriteLine("<IncOfCurYrUndHeadFromCYLA>0</IncOfCurYrUndHeadFromCYLA>");
                                    fw.WriteLine("<BFlossPrevYrUndSameHeadSetoff>0</BFlossPrevYrUndSameHeadSetoff>");
                                    fw.WriteLine("<BFUnabsorbedDeprSetoff>0</BFUnabsorbedDeprSetoff>");
                                    fw.WriteLine("<BFAllUs35Cl4Setoff>0</BFAllUs35Cl4Setoff>");
                                    fw.WriteLine("<IncOfCurYrAfterSetOffBFLosses>0</IncOfCurYrAfterSetOffBFLosses>");
                                    fw.WriteLine("</IncBFLA>");
                                    fw.WriteLine("</IncOSDTAA>");
                                }
                            }
                        }
					}
					//Added to handle brough forward loss and deduction for the same record
					fw.WriteLine(temp);
					// If the line after the held-back line contains EndStr, it is written and the
					// outer scan stops. Otherwise that line is not written and scanning goes on
					// for another StartStr.
					line = fr.ReadLine();
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0)
					{
						fw.WriteLine(line);
						break;
					}
					
				}
			}
			
			// Closing the reader closes fs. Closing the writer flushes the buffered output to
			// "_Dup" and releases both files for the next call.
			fr.Close();
			fw.Close();

		}

		
		/// <summary>
		/// Reorders each TDS entry in the schedule. TempSEC is 1 for the TDS2 schedule and 2 for
		/// the TDS3 one. Leading child lines are held back, the nested deductor detail is copied
		/// first, and the held lines are then written after it, with placeholder and zero lines
		/// left out. Scanning ends at the schedule's closing tag.
		/// </summary>
		private void edfunGeneral_TDS2_2014(string StartStr, string EndStr, double TempSEC)
		{
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			
			StreamReader fr;
			string tRep1, tRep2, tRep3, tRep4, tRep5, tRep6, tRep7;
			StreamWriter fw;
			string line;

			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			tRep1 = "";
			tRep2 = "";
			tRep3 = "";
			tRep4 = "";
			tRep5 = "";
			tRep6 = "";
			tRep7 = "";
            
            
            string sttemp = "<EmployerOrDeductorOrCollectDetl>";
            string entemp = "</EmployerOrDeductorOrCollectDetl";
            // From 2018, TempSEC 2 uses the Tds3 detail tag. entemp has no ">" so it matches the
            // closing tag only by its prefix.
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
            {
                if (TempSEC == 1) //TDS1
                {
                    sttemp = "<EmployerOrDeductorOrCollectDetl>";
                    entemp = "</EmployerOrDeductorOrCollectDetl";
                }
                else if (TempSEC == 2) //TDS2
                {
                    sttemp = "<EmployerOrDeductorOrCollectDetlTds3>";
                    entemp = "</EmployerOrDeductorOrCollectDetlTds3";
                }
            }

			// No break follows an entry, so every entry before the schedule's closing tag gets the
			// same treatment.
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				// The single & evaluates both sides. The test only stops the scan when the trimmed
				// line is exactly the closing tag of the schedule chosen by TempSEC.
				if (((TempSEC == 1) & Strings.Trim(line).Equals(Strings.Trim("</ScheduleTDS2>"))))
                {
					break;
				}
				else if ((TempSEC == 2) & Strings.Trim(line).Equals(Strings.Trim("</ScheduleTDS3>")))
				{
					break;
				}
               
				// Masks the StartStr position with -1 when trimmed EndStr is absent, and with 0
				// when it is present. For example, StartStr at position 5 with no EndStr gives 5 &
				// -1 = 5, and the line is taken. The same line with EndStr on it gives 5 & 0 = 0,
				// and it is skipped.
				if ((Strings.InStr(line, StartStr, CompareMethod.Text) & -(Strings.InStr(line, Strings.Trim(EndStr), CompareMethod.Text) == 0 ? 1 : 0)) != 0)
				{
                    fw.WriteLine(line);
					line = fr.ReadLine();
					tRep1 = line;

                    // A credit name of "S" stays in its place. Clearing tRep1 keeps it from being
                    // written a second time later.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.Trim(line).Equals("<TDSCreditName>S</TDSCreditName>"))
                    {
                        fw.WriteLine(line);
                        tRep1 = "";
                    }

					// These six lines are held back. With the "S" case, the six held lines are the
					// ones that come after the credit-name line.
					line = fr.ReadLine();  
					tRep2 = line;
					line = fr.ReadLine();
					tRep3 = line;
					line = fr.ReadLine();
					tRep4 = line;
					line = fr.ReadLine();
					tRep5 = line;
					line = fr.ReadLine();
					tRep6 = line;
					line = fr.ReadLine();
					tRep7 = line;
					
					// If the sixth held line is already the detail opening tag, it and the line
					// after it are written now. Clearing them stops them from being written again
					// after the detail.
					if(Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.Trim(tRep6).Equals(sttemp))
                    {
                        fw.WriteLine(tRep6);
                        fw.WriteLine(tRep7);
						tRep6 = "";
						tRep7 = "";
					}


					// Copies through the detail's closing line. The check starts with tRep7's
					// text, so if that line already closes the detail, nothing is copied.
					while (!(Strings.InStr(line, entemp, CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}
                    // Trim makes both comparisons test for "<UniqueTDSCerNo />". Empty
                    // placeholders and cleared slots are not written.
                    if (!Strings.Trim(tRep1).Equals(Strings.Trim("        <UniqueTDSCerNo />")) & !tRep1.Equals("")) fw.WriteLine(tRep1);
					if (!Strings.Trim(tRep2).Equals(Strings.Trim("<UniqueTDSCerNo />")) & !tRep2.Equals("")) fw.WriteLine(tRep2);

                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                    {
                        // For GlYear "2019-20" this drops "<DeductedYr>2018</DeductedYr>", the
                        // year just before the first four digits.
                        if (Strings.Trim(tRep3).Equals("<DeductedYr>" + Conversions.ToString(Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) - 1) + "</DeductedYr>")) tRep3 = "";
                    }

                    if (!tRep3.Equals("")) fw.WriteLine(tRep3);
					
					// A zero brought-forward amount is dropped instead of written.
					if (Strings.Trim(tRep4).Equals("<BroughtFwdTDSAmt>0</BroughtFwdTDSAmt>")) tRep4 = "";
                    if (!tRep4.Equals("")) fw.WriteLine(tRep4);

                    // One more line is read for 2018 and later. Only a "<TaxDeductCreditDtls>"
                    // block is copied, without its zero TaxDeductedOwnHands line.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018){
                    line = fr.ReadLine();
                        if (Strings.Trim(line).Equals("<TaxDeductCreditDtls>"))
                        {
                            fw.WriteLine(line);
                            while (Strings.InStr(line, "</TaxDeductCreditDtls", CompareMethod.Text) == 0)
                            {
                                line = fr.ReadLine();
                                if (!Strings.Trim(line).Equals("<TaxDeductedOwnHands>0</TaxDeductedOwnHands>")) fw.WriteLine(line);
                            }
                        }
                    }

                    // tRep5 is written without a check. tRep6 and tRep7 are written only if they
                    // were not already written before the detail.
                    fw.WriteLine(tRep5);
                    if (!tRep6.Equals("")) fw.WriteLine(tRep6);
                    if (!tRep7.Equals("")) fw.WriteLine(tRep7);

                    //Modified on 13-10-2015 to handle the situation when there is only one TDS/TCS entry
                    line = fr.ReadLine();
					// Only a line carrying EndStr is copied. Any other line read here is not
					// written.
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0) fw.WriteLine(line);

				}
			}
			fr.Close();
			fw.Close();
		}

        /// <summary>
        /// Handles the older TDS2 layout. Two leading lines are held, plus two more for every year
        /// except 2011. The deductor detail is copied first and the held lines are written after
        /// it. Scanning ends at the schedule's closing tag.
        /// </summary>
        private void edfunGeneral_TDS2(string StartStr, string EndStr)
		{
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			
			StreamReader fr;
			string tRep1, tRep2, rep3 = null, rep4 = null;
			StreamWriter fw;
			string line;

			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				// Exact comparison: the closing tag must have exactly four leading spaces and no
				// trailing text to stop the scan.
				if (line == "    </ScheduleTDS2>")
				{
					break;
				}
				if ((Strings.InStr(line, StartStr, CompareMethod.Text) & -(Strings.InStr(line, Strings.Trim(EndStr), CompareMethod.Text) == 0 ? 1 : 0)) != 0)
				{
                    fw.WriteLine(line);
					line = fr.ReadLine();
					tRep1 = line;
					line = fr.ReadLine();
					tRep2 = line;
                    //24-Sep-2015 - changed from 2011 to 2012
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2011 | Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                    {
                        line = fr.ReadLine();
                        rep3 = line;
                        line = fr.ReadLine();
                        rep4 = line;
                    }

					while (!(Strings.InStr(line, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}
					if (!Strings.Trim(tRep1).Equals("<UniqueTDSCerNo />")) fw.WriteLine(tRep1);
					fw.WriteLine(tRep2);
                    // The same year test as the read, so rep3 and rep4 are written only when they
                    // were read. Their null start only satisfies definite assignment.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2011 | Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012)
                    {
                        fw.WriteLine(rep3);
                        fw.WriteLine(rep4);
                    }

                    //Modified on 13-10-2015 to handle the situation when there is only one TDS/TCS entry
                    line = fr.ReadLine();
					// Only a line carrying EndStr is copied.
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0) fw.WriteLine(line);
				}
			}
			fr.Close();
			fw.Close();
		}



		/// <summary>
		/// Same reordering as the older TDS2 handling, applied to the TCS schedule. It holds two
		/// lines, and four before 2011. None of the held lines is filtered out.
		/// </summary>
		private void edfunGeneral_TCS(string StartStr, string EndStr)
		{
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			
			StreamReader fr;
			string tRep1, tRep2, rep3 = null, rep4 = null;
			StreamWriter fw;
			string line;
			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				// The schedule closing tag must match exactly, including four leading spaces.
				if (line == "    </ScheduleTCS>")
				{
					break;
				}
				if ((Strings.InStr(line, StartStr, CompareMethod.Text) & -(Strings.InStr(line, Strings.Trim(EndStr), CompareMethod.Text) == 0 ? 1 : 0)) != 0)
				{
                    fw.WriteLine(line);
					line = fr.ReadLine();
					tRep1 = line;
					line = fr.ReadLine();
					tRep2 = line;
                    // Only years before 2011 hold the extra pair. The matching write below uses
                    // the same test.
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2011)
                    {
                        line = fr.ReadLine();
                        rep3 = line;
                        line = fr.ReadLine();
                        rep4 = line;
                    }

					while (!(Strings.InStr(line, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}

					// Written without checks, even if the line is a placeholder.
					fw.WriteLine(tRep1);
					fw.WriteLine(tRep2);

                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2011)
					{
						fw.WriteLine(rep3);
						fw.WriteLine(rep4);
					}

                    //Modified on 13-10-2015 to handle the situation when there is only one TDS/TCS entry
                    line = fr.ReadLine();
					// Only a line carrying EndStr is copied.
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0) fw.WriteLine(line);
				}
			}
			
			fr.Close();
			fw.Close();

		}

		/// <summary>
		/// TCS handling with five leading lines held. After the detail is copied, they are written
		/// back in their original order.
		/// </summary>
		private void edfunGeneral_TCS2014(string StartStr, string EndStr)
		{
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			
			StreamReader fr;
			string tRep1, tRep2, tRep3, tRep4, tRep5;
			StreamWriter fw;
			string line;
			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				if (line == "    </ScheduleTCS>")
				{
					break;
				}
				if ((Strings.InStr(line, StartStr, CompareMethod.Text) & -(Strings.InStr(line, Strings.Trim(EndStr), CompareMethod.Text) == 0 ? 1 : 0)) != 0)
				{
                    fw.WriteLine(line);
					line = fr.ReadLine();
					tRep1 = line;
					line = fr.ReadLine();
					tRep2 = line;
					line = fr.ReadLine();
					tRep3 = line;
					line = fr.ReadLine();
					tRep4 = line;
					line = fr.ReadLine();
					tRep5 = line;

					// The check starts with tRep5's text, so a fifth held line that already closes
					// the detail stops the copy at once.
					while (!(Strings.InStr(line, "</EmployerOrDeductorOrCollectDetl>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}

                    // From 2018, a first held line showing the year before GlYear's first four
                    // digits is dropped. For "2018-19" that is "<DeductedYr>2017</DeductedYr>".
                    if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                    {
                        if (Strings.Trim(tRep1).Equals("<DeductedYr>" + Conversions.ToString(Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) - 1) + "</DeductedYr>")) tRep1 = "";
                    }

                    // A cleared tRep1 is not written. The other four lines are always written.
                    if (!tRep1.Equals("")) fw.WriteLine(tRep1);
                    fw.WriteLine(tRep2);
					fw.WriteLine(tRep3);
					fw.WriteLine(tRep4);
					fw.WriteLine(tRep5);

					//Modified on 13-10-2015 to handle the situation when there is only one TDS/TCS entry
					line = fr.ReadLine();
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0) fw.WriteLine(line);
				}
			}
			fr.Close();
			fw.Close();
		}

		/// <summary>
		/// Rebuilds one capital-gains block. Three leading lines are held until the end, and 13
		/// lines are copied as they stand. The lines before each of two DeductSec48 sections are
		/// held and written after that section. The three first held lines are written just before
		/// EndStr.
		/// </summary>
		private void edfunGeneral_ST_2013(string StartStr, string EndStr)
		{
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			
			StreamReader fr;
			string tRep1, tRep2, tRep3, tRep4, tRep5, tRep6, tRep7;
			StreamWriter fw;
			string line;

			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				if (Strings.InStr(line, StartStr, CompareMethod.Text) != 0)
				{
					// tRep1, tRep3 and tRep5 hold the three lines after the start line. They are
					// written last, after the second DeductSec48 section.
					fw.WriteLine(line);
					line = fr.ReadLine();
					tRep1 = line;
					line = fr.ReadLine();
					tRep3 = line;
					line = fr.ReadLine();
					tRep5 = line;
					// These 13 lines are copied unchanged in position.
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					//29-12-2013 - D - Modified to remove extra line required for capital gain - Start
					tRep2 = "";
					tRep4 = "";
					tRep6 = "";
					tRep7 = "";
					// A "<BalanceCG>" line is held. Otherwise the line is written and the slots
					// fill one step later. So three or four lines are held before the first
					// DeductSec48.
					line = fr.ReadLine();
					if (!(Strings.InStr(Strings.Trim(line), "<BalanceCG>", CompareMethod.Text) == 0))
					{
						tRep2 = line;
					}
					else
					{
						fw.WriteLine(line);
					}
					// The empty string marks an unused slot, and each later line takes the next
					// free slot.
					line = fr.ReadLine();
					if (tRep2.Equals(""))
					{
						tRep2 = line;
					}
					else
					{
						tRep4 = line;
					}

					// With BalanceCG held, this third line fills tRep6. Without it, it fills
					// tRep4.
					line = fr.ReadLine();
					if (tRep4.Equals(""))
					{
						tRep4 = line;
					}
					else
					{
						tRep6 = line;
					}

					// A "<DeductSec48>" opening line is written in place and not held. So without
					// BalanceCG, at most three lines are held here.
					line = fr.ReadLine();
					if (Strings.Trim(line).Equals("<DeductSec48>"))
					{
						fw.WriteLine(line);
					}
					else if (tRep6.Equals(""))
					{
						tRep6 = line;
					}
					else
					{
						tRep7 = line;
					}
					// 29-12-2013 - D - Modified to remove extra line required for capital gain - End

					while (!(Strings.InStr(line, "</DeductSec48>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}
					// Written after the first "</DeductSec48>" line. Empty slots are skipped only
					// for tRep6 and tRep7.
					fw.WriteLine(tRep2);
					fw.WriteLine(tRep4);
					if (!tRep6.Equals("")) fw.WriteLine(tRep6);
					if (!tRep7.Equals("")) fw.WriteLine(tRep7);
					// Three lines after the first section are copied. Then four more are held for
					// the second section.
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					tRep2 = line;
					line = fr.ReadLine();
					tRep4 = line;
					line = fr.ReadLine();
					tRep6 = line;
					line = fr.ReadLine();
					tRep7 = line;
					while (!(Strings.InStr(line, "</DeductSec48>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}
					// These four lines are written after the second "</DeductSec48>", followed by
					// one copied line.
					fw.WriteLine(tRep2);
					fw.WriteLine(tRep4);
					fw.WriteLine(tRep6);
					fw.WriteLine(tRep7);
					line = fr.ReadLine();
					fw.WriteLine(line);
					// The three lines held at the start of the block come out here, just before
					// the EndStr check.
					fw.WriteLine(tRep1);
					fw.WriteLine(tRep3);
					fw.WriteLine(tRep5);
					line = fr.ReadLine();
					// Only a line carrying EndStr is copied.
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0) fw.WriteLine(line);
				}
			}
			fr.Close();
			fw.Close();
		}


        // 29-12-2013 - D - All changes w.r.t. this function is to remove extra line required for capital gain
        // Original code has been changed

		private void edfunGeneral_ST(string StartStr, string EndStr)
		{
			// Rebuilds a capital-gains block in a layout with a CapGainSlumpSale section. Six
			// leading lines are held. After the slump-sale section, only the first of them is
			// written. Four lines before DeductSec48 are held and written after it. The remaining
			// five first-held lines are written at the end.
			fs = new FileStream(ClientPath, FileMode.Open);
			FileStream fs1 = new FileStream(ClientPath + "_Dup", FileMode.Append);
			
			StreamReader fr;
			string tRep1, tRep2, tRep3, tRep4, tRep5, tRep6, tRep7, tRep8, tRep9;
			StreamWriter fw;
			string line;

			fw = new StreamWriter(fs1);
			fr = new StreamReader(fs);
			while (!(fr.Peek() <= -1))
			{
				line = fr.ReadLine();
				if (Strings.InStr(line, StartStr, CompareMethod.Text) != 0)
				{
					fw.WriteLine(line);
					line = fr.ReadLine();
					tRep1 = line;
					line = fr.ReadLine();
					tRep3 = line;
					line = fr.ReadLine();
					tRep5 = line;
					// tRep2, tRep4 and tRep6 hold lines four to six after the start line.
					line = fr.ReadLine();
					tRep2 = line;
					line = fr.ReadLine();
					tRep4 = line;
					line = fr.ReadLine();
					tRep6 = line;
					// The check starts with tRep6's text, so the copy runs through the line
					// containing "</CapGainSlumpSale>".
					while (!(Strings.InStr(line, "</CapGainSlumpSale>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}
					// Only the first held line goes after the slump-sale section. tRep1 is then
					// reused for a line of the DeductSec48 part.
					fw.WriteLine(tRep1);
					line = fr.ReadLine();
					fw.WriteLine(line);
					line = fr.ReadLine();
					fw.WriteLine(line);
					// These four lines are held and written after the "</DeductSec48>" line.
					line = fr.ReadLine();
					tRep1 = line;
					line = fr.ReadLine();
					tRep7 = line;
					line = fr.ReadLine();
					tRep8 = line;
					line = fr.ReadLine();
					tRep9 = line;
					while (!(Strings.InStr(line, "</DeductSec48>", CompareMethod.Text) != 0))
					{
						line = fr.ReadLine();
						fw.WriteLine(line);
					}
					fw.WriteLine(tRep1);
					fw.WriteLine(tRep7);
					fw.WriteLine(tRep8);
					fw.WriteLine(tRep9);
					line = fr.ReadLine();
					fw.WriteLine(line);
					// The five other leading lines come out in the order 3, 5, 2, 4, 6. This is
					// not the order they were read in.
					fw.WriteLine(tRep3);
					fw.WriteLine(tRep5);
					fw.WriteLine(tRep2);
					fw.WriteLine(tRep4);
					fw.WriteLine(tRep6);


					// Only a line carrying EndStr is copied. No break follows, so later matches of
					// StartStr are rebuilt too.
					line = fr.ReadLine();
					if (Strings.InStr(line, EndStr, CompareMethod.Text) != 0) fw.WriteLine(line);
                }
            }
            fr.Close();
            fw.Close();
		}
	}

}

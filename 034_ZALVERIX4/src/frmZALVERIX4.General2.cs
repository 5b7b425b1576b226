/*
 * Copies one tagged section of the client's XML-like return file into a companion "_Dup" file line
 * by line, rewriting it on the way for the assessment year in mdMain.GlYear. edfunGeneral_2 skips
 * input until a line contains StartStr, then copies through the first line containing EndStr.
 * Along the way it drops, reorders or inserts lines, depending on which section is named and on
 * rows read from the efile table through mdMain.con for client mdMain.Glcode. A few FilingStatus
 * and agriculture checks run on every line read, even before the section starts. The duplicate is
 * opened for append, so repeated calls add their sections one after another; a call with flg true
 * copies the duplicate back over ClientPath and deletes it.
 */
using System;
using System.IO;
using System.Windows.Forms;
using ADODB;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static Microsoft.VisualBasic.Conversion;
using static Microsoft.VisualBasic.FileSystem;
using static Microsoft.VisualBasic.Interaction;
using static Microsoft.VisualBasic.Strings;

namespace ZALVERIX_4
{
    public partial class frmZALVERIX4 : Form
    {
        /// <summary>
        /// Output goes only to the _Dup file, so ClientPath itself changes only when flg is true.
        /// StartStr and EndStr are found as substrings ignoring case. The section-specific
        /// branches, however, compare StartStr or EndStr exactly, inner space included, so a caller
        /// must pass tags in the exact form tested, such as "&lt;ScheduleCYLA &gt;".
        /// </summary>
        private void edfunGeneral_2(string StartStr, string EndStr, bool flg = false)
        {
            // 0 until a line containing StartStr is seen, then 1 for the rest of the call; once it
            // is 1, StartStr is no longer searched and every line counts as inside the section.
            var tagFlg = default(int);
            var tagflg2 = false;
            // enterflg0 marks that a ScheduleEI section has started, and enterflg3 that an
            // <OthSrcExclRaceHorse> line was seen in ScheduleCYLA. The four loss flags record
            // which carry-forward year block of ScheduleCFL the reader is in.
            bool enterflg0 = false, enterflg3, loss4thyr = false, loss3rdyr, loss2ndyr, lossthisyear;
            // Set by a trimmed "<HP>" line in ScheduleCYLA and cleared at the next zero
            // house-property set-off line.
            bool hiFlg;
            // Hold look-ahead lines while the ScheduleCYLA branches write them back in a different
            // order.
            string hpLoss1, hpLoss2, hpLoss3;
            // dateflag is set once notice or filing-date tags have been written for FilingStatus;
            // schdoaflg marks a ScheduleDOA section for 2018 or later.
            bool dateflag, schdoaflg;
            // Set when the current ScheduleCYLA income head is <OthSrcExclRaceHorse>, so the
            // reorder at its HPlossCurYrSetoff line drops the first look-ahead line instead of
            // writing it.
            bool twoflag;
            // Part of mdMain.GLExOth already reported under 10(10D), subtracted before the
            // remainder is written as OTH.
            double othExempt;
            loss3rdyr = false;
            loss2ndyr = false;
            lossthisyear = false;
            hpLoss1 = "";
            hpLoss2 = "";
            hpLoss3 = "";
            schdoaflg = false;
            // rs is reused for every efile lookup and closed after each one, so each Open starts
            // from a closed recordset.
            ADODB.Recordset rs, rs1;
            FileStream fsDup;
            StreamReader objReader;
            string stLine;
            StreamWriter objWriter;
            // The year throughout is Val of the first four characters of mdMain.GlYear; a
            // non-numeric prefix gives 0, which fails every year test here.
            if (Strings.StrComp(StartStr, "<ScheduleDOA >", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018)
                schdoaflg = true;
            dateflag = false;
            // A client-side cursor makes RecordCount reliable after Open, and every lookup below
            // tests RecordCount > 0.
            rs = new Recordset();
            rs.CursorLocation = CursorLocationEnum.adUseClient;
            // fs is a class-level field reassigned here and closed through objReader at the end;
            // FileMode.Open throws if ClientPath does not exist.
            fs = new FileStream(ClientPath, FileMode.Open);
            // Append creates the file if needed and otherwise writes at its end, so output from
            // earlier calls stays ahead of this call's section.
            fsDup = new FileStream(ClientPath + "_Dup", FileMode.Append);
            objWriter = new StreamWriter(fsDup);
            objReader = new StreamReader(fs);
            hiFlg = false;
            enterflg3 = false;
            tagflg2 = false;
            twoflag = false;
            // Ends at end of input or at the break after the EndStr line.
            while (!(objReader.Peek() == -1))
            {
                bool noEqu = false;
                stLine = objReader.ReadLine();
                // Before the section starts, lines without StartStr (ignoring case) set noEqu:
                // they are neither written nor seen by the section branches, though the
                // FilingStatus and agriculture checks after that block still run for them.
                if (tagFlg != 1)
                {

                    if ((Strings.InStr(stLine, StartStr, CompareMethod.Text) == 0))
                        noEqu = true;
                    else if (Strings.StrComp(StartStr, "<ScheduleEI >", CompareMethod.Binary) == 0)
                        enterflg0 = true;
                }

                // Section body: each branch below may blank stLine, read ahead, or write extra
                // lines before or after the current one, which is written further down.
                if (!noEqu)
                {
                    // Once dateflag is set, the section's <ReturnType> line is dropped, and
                    // continue skips every later check for that line, including the <ReturnType>
                    // block near the end of the loop.
                    if (dateflag == true & Strings.StrComp(StartStr, "<FilingStatus>", CompareMethod.Binary) == 0 & Strings.InStr(stLine, "<ReturnType>", CompareMethod.Text) != 0)
                        continue;

                    // Marks the house-property head so the next zero set-off line is handled by
                    // the branch below.
                    if (Strings.StrComp(StartStr, "<ScheduleCYLA >", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.StrComp(Strings.Trim(stLine), "<HP>", CompareMethod.Binary) == 0)
                        hiFlg = true;

                    // Reads three more lines and writes them reordered: set-off line S followed by
                    // B, C, D becomes D, B, C. S itself is dropped because stLine ends empty and
                    // empty lines are not written. The look-ahead lines bypass every other check,
                    // including the EndStr test.
                    if (Strings.StrComp(StartStr, "<ScheduleCYLA >", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.StrComp(Strings.Trim(stLine), "<HPlossCurYrSetoff>0</HPlossCurYrSetoff>", CompareMethod.Binary) == 0 & hiFlg == true)
                    {
                        stLine = "";
                        hiFlg = false;
                        stLine = objReader.ReadLine();
                        hpLoss1 = stLine;
                        stLine = objReader.ReadLine();
                        hpLoss2 = stLine;
                        stLine = objReader.ReadLine();
                        objWriter.WriteLine(stLine);
                        objWriter.WriteLine(hpLoss1);
                        objWriter.WriteLine(hpLoss2);
                        hpLoss1 = "";
                        hpLoss2 = "";
                        stLine = "";
                    }

                    // Tests EndStr rather than StartStr; tagflg2 remembers that one of these
                    // income heads has opened, for its next HPlossCurYrSetoff line.
                    if (Strings.StrComp(EndStr, "</ScheduleCYLA>", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & (Strings.StrComp(Strings.Trim(stLine), "<STCG15Per>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<STCG30Per>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<STCGAppRate>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<LTCG10Per>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<LTCG20Per>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<OthSrcRaceHorse>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<OthSrcExclRaceHorse>", CompareMethod.Binary) == 0))
                    {
                        tagflg2 = true;
                        if (Strings.StrComp(Strings.Trim(stLine), "<OthSrcExclRaceHorse>", CompareMethod.Binary) == 0)
                            twoflag = true;
                    }

                    // Unlike the <HP> case, the set-off line S is kept: S, B, C, D become S, D, B,
                    // C, or S, D, C under <OthSrcExclRaceHorse>, where twoflag drops B. Both flags
                    // are then cleared, so each head is reordered once.
                    if ((Strings.StrComp(EndStr, "</ScheduleCYLA>", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018) & Strings.InStr(stLine, "<HPlossCurYrSetoff>", CompareMethod.Text) != 0 & tagflg2 == true)
                    {
                        objWriter.WriteLine(stLine);
                        tagflg2 = false;
                        stLine = objReader.ReadLine();
                        hpLoss1 = stLine;
                        stLine = objReader.ReadLine();
                        hpLoss2 = stLine;
                        stLine = objReader.ReadLine();
                        objWriter.WriteLine(stLine);
                        if ((twoflag == false))
                            objWriter.WriteLine(hpLoss1);
                        objWriter.WriteLine(hpLoss2);
                        hpLoss1 = "";
                        hpLoss2 = "";
                        stLine = "";
                        twoflag = false;
                    }

                    // After an <OthSrcExclRaceHorse> line, the first zero
                    // OthSrcLossNoRaceHorseSetoff line is blanked and so not written.
                    if (Strings.StrComp(StartStr, "<ScheduleCYLA >", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.StrComp(Strings.Trim(stLine), "<OthSrcExclRaceHorse>", CompareMethod.Binary) == 0)
                        enterflg3 = true;
                    if (Strings.StrComp(StartStr, "<ScheduleCYLA >", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.StrComp(Strings.Trim(stLine), "<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>", CompareMethod.Binary) == 0 & enterflg3 == true)
                    {
                        stLine = "";
                        enterflg3 = false;

                    }

                    // The flags follow the year-block opening tags. The tag-to-flag mapping shifts
                    // by one after 2018: <LossCFFromPrevYrToAY> sets lossthisyear in 2018 but
                    // loss2ndyr in 2020.
                    if (Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & Strings.StrComp(StartStr, "<ScheduleCFL >", CompareMethod.Binary) == 0)
                    {
                        if (Val(Strings.Mid(mdMain.GlYear, 1, 4)) == 2018)
                        {
                            switch (Strings.Trim(stLine))
                            {
                                case "<LossCFFromPrev4thYearFromAY>":
                                    {
                                        loss4thyr = true;
                                        break;
                                    }

                                case "<LossCFFromPrev3rdYearFromAY>":
                                    {
                                        loss3rdyr = true;
                                        break;
                                    }

                                case "<LossCFFromPrev2ndYearFromAY>":
                                    {
                                        loss2ndyr = true;
                                        break;
                                    }

                                case "<LossCFFromPrevYrToAY>":
                                    {
                                        lossthisyear = true;
                                        break;
                                    }
                            }
                        }
                        else
                        {
                            switch (Strings.Trim(stLine))
                            {
                                case "<LossCFFromPrev3rdYearFromAY>":
                                    {
                                        loss4thyr = true;
                                        break;
                                    }

                                case "<LossCFFromPrev2ndYearFromAY>":
                                    {
                                        loss3rdyr = true;
                                        break;
                                    }

                                case "<LossCFFromPrevYrToAY>":
                                    {
                                        loss2ndyr = true;
                                        break;
                                    }

                                case "<LossCFCurrentAssmntYear>":
                                    {
                                        lossthisyear = true;
                                        break;
                                    }
                            }
                        }

                        // Without the leading "<", this matches opening and closing tags alike.
                        // The stored loss line goes before the current line. At most one of
                        // mdMain.Loss1 to Loss4 is written per match, tried in the order this
                        // year, 2nd, 3rd, 4th. A flag whose string is empty stays set and is tried
                        // again at the next match.
                        if (Strings.InStr(stLine, "LossFrmSpecifiedBusCF>", CompareMethod.Text) != 0)
                        {
                            if (lossthisyear == true & !(Strings.StrComp(mdMain.Loss1, "", CompareMethod.Binary) == 0))
                            {
                                objWriter.WriteLine(mdMain.Loss1);
                                lossthisyear = false;
                            }
                            else if (loss2ndyr == true & !(Strings.StrComp(mdMain.Loss2, "", CompareMethod.Binary) == 0))
                            {
                                objWriter.WriteLine(mdMain.Loss2);
                                loss2ndyr = false;
                            }
                            else if (loss3rdyr == true & !(Strings.StrComp(mdMain.Loss3, "", CompareMethod.Binary) == 0))
                            {
                                objWriter.WriteLine(mdMain.Loss3);
                                loss3rdyr = false;
                            }
                            else if (loss4thyr == true & !(Strings.StrComp(mdMain.Loss4, "", CompareMethod.Binary) == 0))
                            {
                                objWriter.WriteLine(mdMain.Loss4);
                                loss4thyr = false;
                            }
                        }
                    }

                    // Inserted before the line containing <Others>, since that line is written
                    // later. Example for 2019: GLExOth 50000 and a 10(10D) row with txt2 20000
                    // give a 10(10D) entry of 20000 and an OTH entry of 30000. If txt2 is 50000 or
                    // more, only the 10(10D) entry appears.
                    if (Strings.StrComp(StartStr, "<ScheduleEI >", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2018 & mdMain.GLExOth > 0 & !(Strings.InStr(stLine, "<Others>", CompareMethod.Text) == 0))
                    {
                        othExempt = 0;

                        objWriter.WriteLine("<OthersInc>");

                        if (Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                        {
                            // Only the current row after Open is read. The client code has its
                            // single quotes doubled inside the SQL literal, as in every query
                            // here.
                            rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and type = 'EXEMSPE' and txt1='10(10D)'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
                            if (rs.RecordCount > 0)
                            {
                                objWriter.WriteLine("<OthersIncDtls>");
                                objWriter.WriteLine("<NatureDesc>10(10D)</NatureDesc>");
                                // Appending "" turns a null field into text, Val of empty text is
                                // 0, and "###0" prints a whole number without grouping.
                                objWriter.WriteLine("<OthAmount>" + Strings.Format(Val(rs.Fields["txt2"].Value + ""), "###0") + "</OthAmount>");
                                objWriter.WriteLine("</OthersIncDtls>");
                                othExempt = Val(rs.Fields["txt2"].Value + "");
                            }
                            rs.Close();
                        }

                        if (mdMain.GLExOth - othExempt > 0)
                        {
                            objWriter.WriteLine("<OthersIncDtls>");
                            if (Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                                objWriter.WriteLine("<NatureDesc>OTH</NatureDesc>");
                            objWriter.WriteLine("<OthNatOfInc>Others</OthNatOfInc>");
                            objWriter.WriteLine("<OthAmount>" + Strings.Format(mdMain.GLExOth - othExempt, "###0") + "</OthAmount>");
                            objWriter.WriteLine("</OthersIncDtls>");
                        }
                        objWriter.WriteLine("</OthersInc>");

                    }

                    // InStr gives 0 when a tag is absent and a positive position when present, so
                    // the OR is non-zero exactly when any of the four depreciation tags occurs.
                    // Such lines are blanked and not written.
                    if (schdoaflg == true & (Strings.InStr(stLine, "WDVFirstDayOfPrevYr>", CompareMethod.Text) | Strings.InStr(stLine, "AddlnDeprOnGT180DayAdditions>", CompareMethod.Text) | Strings.InStr(stLine, "AddlnDeprOnLessThan180DayAdditions>", CompareMethod.Text) | Strings.InStr(stLine, "AddlnDeprOnAssetLessThan180Days>", CompareMethod.Text)) != 0)
                        stLine = "";

                    if (Strings.InStr(stLine, EndStr, CompareMethod.Text) != 0 & Strings.StrComp(Strings.Trim(EndStr), "</OthersGross>", CompareMethod.Binary) == 0)
                    {
                        // The SCHPF rows are written trimmed, in numeric order of num1, just
                        // before the closing </OthersGross> line. That line is written below
                        // before the loop stops.
                        rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "'  and type='SCHPF' order by val(num1)", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
                        if (rs.RecordCount > 0)
                        {
                            rs.MoveFirst();
                            while (!rs.EOF)
                            {
                                objWriter.WriteLine(Strings.Trim(Conversions.ToString(rs.Fields["txtmem"].Value + "")));
                                rs.MoveNext();
                            }
                        }

                        rs.Close();
                    }

                    if ((Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2020 & Strings.StrComp(StartStr, "<FilingStatus>", CompareMethod.Binary) == 0) & Strings.InStr(stLine, "</ResidentialStatus>", CompareMethod.Text) != 0)
                    {
                        // From 2020, notice number and date go before the </ResidentialStatus>
                        // line. Receipt number and original filing date are added only when
                        // mdMain.TempReturnType is "18". dateflag then drops the later
                        // <ReturnType> line.
                        rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and type = 'DATE9'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
                        if (rs.RecordCount > 0)
                        {
                            objWriter.WriteLine(Conversions.ToString("      <NoticeNo>" + rs.Fields["txt2"].Value + "") + "</NoticeNo>");
                            objWriter.WriteLine("      <NoticeDate>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date1"].Value + "")) + "</NoticeDate>");
                            if (Strings.StrComp(mdMain.TempReturnType, "18", CompareMethod.Binary) == 0)
                            {
                                objWriter.WriteLine(Conversions.ToString("      <ReceiptNo>" + rs.Fields["txt1"].Value + "") + "</ReceiptNo>");
                                objWriter.WriteLine("      <OrigRetFiledDate>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date3"].Value + "")) + "</OrigRetFiledDate>");
                            }
                            dateflag = true;
                        }

                        rs.Close();
                    }

                    // Empty lines are never written, whether blank in the source or blanked by a
                    // branch above.
                    if (!(Strings.StrComp(stLine, "", CompareMethod.Binary) == 0))
                        objWriter.WriteLine(stLine);

                    if (Strings.InStr(stLine, EndStr, CompareMethod.Text) != 0)
                    {
                        // The end line has already been written. break also skips the insertions
                        // below and the checks at the end of the loop for this line.
                        break;
                    }

                    // Special Code for 45 tags

                    if (Strings.StrComp(StartStr, "</SpecifiedInc>", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019 & Strings.StrComp(Strings.Trim(stLine), "</STCGAppRate>", CompareMethod.Binary) == 0)
                    {
                        // With StartStr "</SpecifiedInc>" from 2019, a zero-valued STCGDTAARate
                        // block follows the </STCGAppRate> line.
                        objWriter.WriteLine("<STCGDTAARate>");
                        objWriter.WriteLine("<IncCYLA>");
                        objWriter.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>");
                        objWriter.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>");
                        objWriter.WriteLine("<BusLossSetoff>0</BusLossSetoff>");
                        objWriter.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>");
                        objWriter.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>");
                        objWriter.WriteLine("</IncCYLA>");
                        objWriter.WriteLine("</STCGDTAARate>");
                    }

                    if (Strings.StrComp(StartStr, "</SpecifiedInc>", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019 & Strings.StrComp(Strings.Trim(stLine), "</LTCG20Per>", CompareMethod.Binary) == 0)
                    {
                        // Same zero block, as LTCGDTAARate, after </LTCG20Per>.
                        objWriter.WriteLine("<LTCGDTAARate>");
                        objWriter.WriteLine("<IncCYLA>");
                        objWriter.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>");
                        objWriter.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>");
                        objWriter.WriteLine("<BusLossSetoff>0</BusLossSetoff>");
                        objWriter.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>");
                        objWriter.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>");
                        objWriter.WriteLine("</IncCYLA>");
                        objWriter.WriteLine("</LTCGDTAARate>");
                    }

                    if (Strings.StrComp(StartStr, "</SpecifiedInc>", CompareMethod.Binary) == 0 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019 & Strings.StrComp(Strings.Trim(stLine), "</OthSrcRaceHorse>", CompareMethod.Binary) == 0)
                    {
                        // Same zero block, as IncOSDTAA, after </OthSrcRaceHorse>.
                        objWriter.WriteLine("<IncOSDTAA>");
                        objWriter.WriteLine("<IncCYLA>");
                        objWriter.WriteLine("<IncOfCurYrUnderThatHead>0</IncOfCurYrUnderThatHead>");
                        objWriter.WriteLine("<HPlossCurYrSetoff>0</HPlossCurYrSetoff>");
                        objWriter.WriteLine("<BusLossSetoff>0</BusLossSetoff>");
                        objWriter.WriteLine("<OthSrcLossNoRaceHorseSetoff>0</OthSrcLossNoRaceHorseSetoff>");
                        objWriter.WriteLine("<IncOfCurYrAfterSetOff>0</IncOfCurYrAfterSetOff>");
                        objWriter.WriteLine("</IncCYLA>");
                        objWriter.WriteLine("</IncOSDTAA>");
                    }

                    // Set after the first section line is handled, so the StartStr search stops
                    // from the next line on.
                    tagFlg = 1;
                }

                // Runs for every line read, even before StartStr is found, because it sits outside
                // the section test. A </ReturnFileSec> line outside the section is not written,
                // yet these tags are. For 2012 and 2013, the tags follow only when the DATE9 row's
                // txt1 is non-empty.
                if ((Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2012 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2014 & Strings.StrComp(StartStr, "<FilingStatus>", CompareMethod.Binary) == 0) & Strings.InStr(stLine, "</ReturnFileSec>", CompareMethod.Text) != 0)
                {
                    rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and type = 'DATE9'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
                    if (rs.RecordCount > 0)
                    {
                        if (!(Conversions.ToString(rs.Fields["txt1"].Value + "") == ""))
                        {

                            if (!(Conversions.ToString(rs.Fields["txt1"].Value + "") == ""))
                                objWriter.WriteLine(Conversions.ToString("      <AckNoOriginalReturn>" + rs.Fields["txt1"].Value + "") + "</AckNoOriginalReturn>");

                            if (!(Conversions.ToString(rs.Fields["txt2"].Value + "") == ""))
                                objWriter.WriteLine(Conversions.ToString("      <NoticeNo>" + rs.Fields["txt2"].Value + "") + "</NoticeNo>");

                            objWriter.WriteLine("      <NoticeDate>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date1"].Value + "")) + "</NoticeDate>");
                        }
                    }
                    rs.Close();
                }

                if ((Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014 & Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2020 & Strings.StrComp(StartStr, "<FilingStatus>", CompareMethod.Binary) == 0) & Strings.InStr(stLine, "</ReturnFileSec>", CompareMethod.Text) != 0)
                {
                    // For 2014 to 2019 with a receipt number in txt1, receipt and date tags follow
                    // </ReturnFileSec>. For years before 2019, or return types other than "18",
                    // the notice number and mdMain.GlRetType as <ReturnType> come first.
                    rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and type = 'DATE9'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
                    if (rs.RecordCount > 0)
                    {
                        if (!(Conversions.ToString(rs.Fields["txt1"].Value + "") == ""))
                        {
                            if (Val(Strings.Mid(mdMain.GlYear, 1, 4)) < 2019 | !(Strings.StrComp(mdMain.TempReturnType, "18", CompareMethod.Binary) == 0))
                            {
                                objWriter.WriteLine(Conversions.ToString("      <NoticeNo>" + rs.Fields["txt2"].Value + "") + "</NoticeNo>");
                                objWriter.WriteLine("      <ReturnType>" + mdMain.GlRetType + "</ReturnType>");
                            }

                            objWriter.WriteLine(Conversions.ToString("      <ReceiptNo>" + rs.Fields["txt1"].Value + "") + "</ReceiptNo>");
                            objWriter.WriteLine("      <OrigRetFiledDate>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date3"].Value + "")) + "</OrigRetFiledDate>");
                            objWriter.WriteLine("      <NoticeDateUnderSec>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date1"].Value + "")) + "</NoticeDateUnderSec>");
                            // Makes the section's later <ReturnType> line be dropped at the top of
                            // the loop.
                            dateflag = true;
                        }

                        else if ((Conversions.ToBoolean(((Strings.StrComp(Strings.Trim(stLine), "<ReturnFileSec>16</ReturnFileSec>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<ReturnFileSec>15</ReturnFileSec>", CompareMethod.Binary) == 0 | Strings.StrComp(Strings.Trim(stLine), "<ReturnFileSec>14</ReturnFileSec>", CompareMethod.Binary) == 0) & Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019) )))
                        {
                            // Allow 14,15 and 16 Return type
                            if ((Conversions.ToBoolean(!(Strings.StrComp(Conversions.ToString(rs.Fields["date1"].Value + ""), "", CompareMethod.Binary) == 0) )))
                            {
                                // Within this year range, only 2019 reaches here: section 14, 15
                                // or 16, no receipt number, but a notice date. Setting dateflag
                                // drops the following <ReturnType> line inside the section, so the
                                // block below does not run for it.
                                objWriter.WriteLine("      <NoticeDateUnderSec>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date1"].Value + "")) + "</NoticeDateUnderSec>");
                                dateflag = true;
                            }
                        }
                    }
                    rs.Close();
                }
                if ((Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2014 & Strings.StrComp(StartStr, "<FilingStatus>", CompareMethod.Binary) == 0) & Strings.InStr(stLine, "<ReturnType>", CompareMethod.Text) != 0)
                {
                    // From 2014, a DATE9 row without a receipt number puts <NoticeDateUnderSec>
                    // right after the <ReturnType> line.
                    rs.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and type = 'DATE9'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic);
                    if (rs.RecordCount > 0)
                    {
                        if (Conversions.ToString(rs.Fields["txt1"].Value + "") == "")
                            objWriter.WriteLine("      <NoticeDateUnderSec>" + mdMain.MdaDate(Conversions.ToString(rs.Fields["date1"].Value + "")) + "</NoticeDateUnderSec>");
                    }
                    rs.Close();
                }

                // Append tags to present string
                if (enterflg0 & !(Strings.InStr(stLine, "<NetAgriIncOrOthrIncRule7>", CompareMethod.Text) == 0))
                {
                    // After a ScheduleEI section has started, each <NetAgriIncOrOthrIncRule7> line
                    // is followed, from 2019, by one <ExcNetAgriIncDtls> entry per AGRI_LAND row.
                    // A new recordset is created for every matching line.
                    rs1 = new Recordset();
                    rs1.CursorLocation = CursorLocationEnum.adUseClient;
                    if (Val(Strings.Mid(mdMain.GlYear, 1, 4)) >= 2019)
                    {
                        rs1.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and type = 'AGRI_LAND'", mdMain.con, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic);
                        if (rs1.RecordCount > 0)
                        {
                            rs1.MoveFirst();
                            objWriter.WriteLine("<ExcNetAgriInc>");
                            while (!rs1.EOF)
                            {
                                objWriter.WriteLine("<ExcNetAgriIncDtls>");
                                objWriter.WriteLine("<NameOfDistrict>" + rs1.Fields["txt1"].Value + "" + "</NameOfDistrict>");
                                objWriter.WriteLine("<PinCode>" + rs1.Fields["txt2"].Value + "" + "</PinCode>");
                                objWriter.WriteLine("<MeasurementOfLand>" + rs1.Fields["txt3"].Value + "" + "</MeasurementOfLand>");
                                // The stored text "False" maps to H, and any other value, empty
                                // included, to O.
                                if (rs1.Fields["txt4"].Value + "" == "False")
                                    objWriter.WriteLine("<AgriLandOwnedFlag>H</AgriLandOwnedFlag>");
                                else
                                {
                                    objWriter.WriteLine("<AgriLandOwnedFlag>O</AgriLandOwnedFlag>");
                                }

                                // Likewise "False" maps to RF and any other value to IRG.
                                if (rs1.Fields["txt5"].Value + "" == "False")
                                    objWriter.WriteLine("<AgriLandIrrigatedFlag>RF</AgriLandIrrigatedFlag>");
                                else
                                {
                                    objWriter.WriteLine("<AgriLandIrrigatedFlag>IRG</AgriLandIrrigatedFlag>");
                                }

                                objWriter.WriteLine("</ExcNetAgriIncDtls>");
                                rs1.MoveNext();
                            }

                            objWriter.WriteLine("</ExcNetAgriInc>");
                        }

                        rs1.Close();
                    }
                }
            }

            // Closing the reader also closes the fs stream, and closing the writer flushes the
            // _Dup content to disk.
            objReader.Close();
            objWriter.Close();

            // Only with flg true is ClientPath overwritten by the accumulated duplicate, which is
            // then deleted so the next series of calls starts a fresh one.
            if ((flg == true))
            {
                FileInfo fl, fr;
                fl = new FileInfo(ClientPath + "_dup");
                fr = fl.CopyTo(ClientPath, true);
                fl.Delete();
            }
        }
    }
}

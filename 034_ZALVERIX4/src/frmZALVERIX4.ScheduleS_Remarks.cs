/*
 * Copies parts of the XML file at ClientPath into a file of the same name with "_Dup" appended,
 * reading line by line. edfunGeneral_S copies a single tagged block. edfunGeneral_SMulti copies
 * from a start tag up to "</ScheduleS>", reshapes some lines by tax year and inserts salary detail
 * rows from the database. Remarks appends stored notes, copies "_Dup" back over ClientPath and
 * deletes it. The methods share the fs field, ClientPath, Glcode, GlYear and mdMain.con. Because
 * "_Dup" is opened in append mode, each call adds after the output of earlier calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using static ZALVERIX_4.mdMain;

namespace ZALVERIX_4
{
    public partial class frmZALVERIX4 : System.Windows.Forms.Form
    {
        /// <summary>
        /// Copies one block, from the first line holding StartStr through the first later line
        /// holding EndStr, and writes nothing if StartStr never appears.
        /// </summary>
        private void edfunGeneral_S(string StartStr, string EndStr)
        {
            int cntload = 0;
            string strRd;
            // The shared fs field is opened here, and sr.Close() closes it along with the reader.
            fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
            // FileMode.Append creates "_Dup" if it is absent and otherwise writes after its
            // existing lines.
            var fsd = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);
            System.IO.StreamReader sr;
            sr = new System.IO.StreamReader(fs);
            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(fsd);
            while (sr.Peek() > -1)
            {
                strRd = sr.ReadLine();
                // & binds tighter than ||, so a line is copied if copying has started, or if it
                // holds StartStr without the trimmed EndStr. A start line that also holds EndStr
                // is skipped.
                if (cntload == 1 || Strings.InStr(strRd, StartStr, CompareMethod.Text) != 0 & Strings.InStr(strRd, Strings.Trim(EndStr), CompareMethod.Text) == 0)
                {
                    // Empty PAN tags are dropped, and the continue also skips setting cntload.
                    if (Operators.CompareString(Strings.Trim(strRd), "<PANofEmployer />", false) == 0)
                        continue;
                    sw.WriteLine(strRd);
                    // The end line is written before the break, and if EndStr never appears the
                    // copy runs to the end of the file.
                    if (Strings.InStr(strRd, EndStr, CompareMethod.Text) != 0)
                        break;
                    cntload = 1;
                }
            }
            sr.Close();
            sw.Close();
        }
        /// <summary>
        /// Unlike edfunGeneral_S, this copies every line after the start until
        /// "&lt;/ScheduleS&gt;", so EndStr only gates where copying begins.
        /// </summary>
        private void edfunGeneral_SMulti(string StartStr, string EndStr)
        {
            int cntload = 0;
            bool Oth7 = false;
            string Oth7Txt = "";
            string strRd;
            var rsEmp = new ADODB.Recordset();
            string EmpName = "";
            rsEmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient;

            fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
            var fsd = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);
            System.IO.StreamWriter sw;
            sw = new System.IO.StreamWriter(fsd);
            System.IO.StreamReader sr;
            sr = new System.IO.StreamReader(fs);
            while (sr.Peek() > -1)
            {
                strRd = sr.ReadLine();
                // The closing "</ScheduleS>" line must match exactly after trimming, and it is not
                // written.
                if (Operators.CompareString(Strings.Trim(strRd), "</ScheduleS>", false) == 0)
                    break;
                if (cntload == 1 || Strings.InStr(strRd, StartStr, CompareMethod.Text) != 0 & Strings.InStr(strRd, Strings.Trim(EndStr), CompareMethod.Text) == 0)
                {
                    // Both empty PAN and empty TAN tags are dropped.
                    if (Operators.CompareString(Strings.Trim(strRd), "<PANofEmployer />", false) == 0 | Operators.CompareString(Strings.Trim(strRd), "<TANofEmployer />", false) == 0)
                        continue;
                    // Val reads the leading digits of the first four characters, so a GlYear of
                    // "2018-19" gives 2018.
                    if (Conversion.Val(Strings.Mid(GlYear, 1, 4)) >= 2018d)
                    {
                        // Moves an OthersIncTotal line that comes first inside OtherAllowances to
                        // just before its closing tag. For example, "<OtherAllowances>,
                        // <OthersIncTotal/>, <X/>, </OtherAllowances>" becomes "<OtherAllowances>,
                        // <X/>, <OthersIncTotal/>, </OtherAllowances>".
                        if (Operators.CompareString(Strings.Trim(strRd), "<OtherAllowances>", false) == 0)
                        {
                            sw.WriteLine(strRd);
                            // Lines read here bypass the PAN/TAN filter, and a line that is not
                            // OthersIncTotal falls through and is written below as usual.
                            strRd = sr.ReadLine();
                            if (Strings.InStr(strRd, "<OthersIncTotal>", CompareMethod.Text) != 0)
                            {
                                Oth7Txt = strRd;
                                Oth7 = true;
                                strRd = sr.ReadLine();
                            }
                        }
                        // This can match the line read just above when OthersIncTotal was the only
                        // child, so the held line is still written before the closing tag.
                        if (Oth7 & Operators.CompareString(Strings.Trim(strRd), "</OtherAllowances>", false) == 0)
                        {
                            sw.WriteLine(Oth7Txt);
                            Oth7Txt = "";
                            Oth7 = false;
                        }
                    }
                    // The current line, including any closing tag, is written before any database
                    // rows, so the inserted rows follow that closing tag.
                    sw.WriteLine(strRd);
                    cntload = 1;
                    if (Conversion.Val(Strings.Mid(GlYear, 1, 4)) >= 2019d)
                    {
                        if (Strings.InStr(strRd, "</NameOfEmployer>", CompareMethod.Text) != 0)
                        {
                            // Takes the text before the closing tag, then drops the first 16
                            // characters of the trimmed text; for "<NameOfEmployer>ABC &amp; Co"
                            // this gives "ABC & Co". Only "&amp;" is unescaped.
                            EmpName = Strings.Trim(Strings.Mid(strRd, 1, Strings.InStr(strRd, "</NameOfEmployer>", CompareMethod.Text) - 1));
                            EmpName = Strings.Replace(Strings.Mid(EmpName, 17), "&amp;", "&", 1, -1, CompareMethod.Binary);
                        }

                        // EmpName keeps its value across lines, so it applies to every section
                        // until the next NameOfEmployer line, and nothing is inserted before the
                        // first one.
                        if (Operators.CompareString(EmpName, "", false) != 0)
                        {
                            if (Strings.InStr(strRd, "</Salary>", CompareMethod.Text) != 0)
                            {
                                // Single quotes are doubled inside the literals. Rows with num2
                                // '1' follow "</Salary>", ordered by the numeric value of num1,
                                // and the client-side cursor makes RecordCount usable.
                                rsEmp.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(Glcode), "'", "''") + "'  and type='SALARY' and txt1 = '" + Strings.Replace(EmpName, "'", "''") + "' and num2  = '1' order by val(num1)", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                                if (rsEmp.RecordCount > 0)
                                {
                                    rsEmp.MoveFirst();
                                    while (!rsEmp.EOF)
                                    {
                                        sw.WriteLine(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsEmp.Fields["txtmem"].Value, ""))));
                                        rsEmp.MoveNext();
                                    }
                                }
                                // rsEmp is reused for each query, so it has to be closed before
                                // the next Open.
                                rsEmp.Close();
                            }
                            if (Strings.InStr(strRd, "</ValueOfPerquisites>", CompareMethod.Text) != 0)
                            {
                                // Same lookup with num2 '2', inserted after
                                // "</ValueOfPerquisites>".
                                rsEmp.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(Glcode), "'", "''") + "'  and type='SALARY' and txt1 = '" + Strings.Replace(EmpName, "'", "''") + "' and num2  = '2' order by val(num1)", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                                if (rsEmp.RecordCount > 0)
                                {
                                    rsEmp.MoveFirst();
                                    while (!rsEmp.EOF)
                                    {
                                        sw.WriteLine(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsEmp.Fields["txtmem"].Value, ""))));
                                        rsEmp.MoveNext();
                                    }
                                }
                                rsEmp.Close();
                            }
                            if (Strings.InStr(strRd, "</ProfitsinLieuOfSalary>", CompareMethod.Text) != 0)
                            {
                                // Same lookup with num2 '3', inserted after
                                // "</ProfitsinLieuOfSalary>".
                                rsEmp.Open("select * from efile where code = '" + Strings.Replace(Strings.Trim(Glcode), "'", "''") + "'  and type='SALARY' and txt1 = '" + Strings.Replace(EmpName, "'", "''") + "' and num2  = '3' order by val(num1)", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
                                if (rsEmp.RecordCount > 0)
                                {
                                    rsEmp.MoveFirst();
                                    while (!rsEmp.EOF)
                                    {
                                        sw.WriteLine(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsEmp.Fields["txtmem"].Value, ""))));
                                        rsEmp.MoveNext();
                                    }
                                }
                                rsEmp.Close();
                            }
                        }
                    }
                }
            }

            sr.Close();
            sw.Close();
        }
        /// <summary>
        /// Does nothing to the files when no NOTES row exists or its Notes field is blank.
        /// </summary>
        private void Remarks()
        {
            var rsxml = new ADODB.Recordset();
            rsxml.CursorLocation = ADODB.CursorLocationEnum.adUseClient;
            rsxml.Open("select * from ret_taxes where code = '" + Strings.Replace(Strings.Trim(Glcode), "'", "''") + "'  and d_type='NOTES'", mdMain.con, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic, -1);
            if (rsxml.RecordCount > 0)
            {
                rsxml.MoveFirst();
                // Only the first matching row's Notes is checked and written.
                if (Operators.CompareString(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsxml.Fields["Notes"].Value, ""))), "", false) != 0)
                {
                    fs = new System.IO.FileStream(ClientPath, System.IO.FileMode.Open);
                    var fsd = new System.IO.FileStream(ClientPath + "_Dup", System.IO.FileMode.Append);
                    System.IO.StreamWriter sw;
                    sw = new System.IO.StreamWriter(fsd);
                    System.IO.StreamReader sr;
                    sr = new System.IO.StreamReader(fs);
                    // The whole of ClientPath is appended after whatever "_Dup" already holds.
                    while (sr.Peek() > -1)
                    {
                        var strt = sr.ReadLine();
                        sw.WriteLine(strt);
                    }
                    // These two lines form one XML comment, closed by "-->" at the end of the
                    // notes line.
                    sw.WriteLine("<!-- NOTES ON RETURN");
                    sw.WriteLine("Notes: " + Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsxml.Fields["Notes"].Value, ""))) + "-->");
                    sr.Close();
                    sw.Close();
                    // sr.Close() has already released ClientPath, so CopyTo can overwrite it
                    // before the duplicate is deleted.
                    var indfo = new System.IO.FileInfo(ClientPath + "_dup");
                    var des = indfo.CopyTo(ClientPath, true);
                    indfo.Delete();
                }
            }
            // Reached whether or not a row was found, so the recordset is always closed.
            rsxml.Close();
            rsxml = null;
        }
    }
}

/*
 * Copies return figures from ADO recordsets into DataSet tables, keyed on the current code held in
 * mdMain. Both public methods open a client-side static recordset on the shared mdMain connection,
 * add a parent row and one or more child rows, then close it. Each parent row gets a fixed id that
 * its child rows repeat, and it links to the return row through the column named from
 * mdMain.ITRNO. A private helper turns a section string and a tax rate into a short section code.
 */
namespace ZALVERIX_4;

using System.Data;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using ADODB;

public partial class clsMain
{
  /// <summary>
  /// Reads only the first ret_misc row and adds at most one parent row and one child row.
  /// </summary>
  public void ScheduleSTTR_Details(ref DataSet das)
  {
    DataTable dtbl;
    DataRow drow;
    Recordset rsdb;
    DataTable currentTable = new DataTable();
    currentTable = das.Tables["ScheduleSTTR"];
    dtbl = new DataTable();
    dtbl = das.Tables["IncChrgSTT"];
    rsdb = new RecordsetClass();
    rsdb.CursorLocation = CursorLocationEnum.adUseClient;
    // Doubling any apostrophe keeps a code that contains one inside the SQL string literal.
    rsdb.Open("select * from ret_misc where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
    if (rsdb.RecordCount > 0)
    {
      rsdb.MoveFirst();
      // The year is the number in the first four characters of GlYear: "2013-14" gives 2013, so
      // rows are added, while "2014-15" gives 2014, so nothing is added.
      if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) <  2014)
      {
        drow = currentTable.NewRow();
        // Concatenating with "" turns a DBNull field into an empty string, which Val reads as 0.
        drow["TaxPaySTTAvgRate"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["fig_8915"].Value, ""));
        drow["STTPaid"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["fig_8920"].Value, ""));
        drow["RebateUs88E"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["fig_8930"].Value, ""));
        drow["ScheduleSTTR_Id"] = Conversion.Val("954");
        drow[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
        currentTable.Rows.Add(drow);
        drow = dtbl.NewRow();
        drow["STTNonSpecBus"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["fig_8900"].Value, ""));
        drow["STTSpecBus"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["fig_8905"].Value, ""));
        drow["TotChrgAmtSTT"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["fig_8910"].Value, ""));
        // The child row repeats the parent id 954, which ties it to the row added above.
        drow["ScheduleSTTR_Id"] = Conversion.Val("954");
        dtbl.Rows.Add(drow);
      }
    }
    // The recordset is closed whether or not any row was added.
    rsdb.Close();
    rsdb = null;
  }

  public void ScheduleSPI_Details(ref DataSet das)
  {
    DataTable dtbl;
    DataRow drow;
    Recordset rsdb;
    DataTable currentTable = new DataTable();
    currentTable = das.Tables["ScheduleSPI"];
    dtbl = new DataTable();
    dtbl = das.Tables["SpecifiedPerson"];
    rsdb = new RecordsetClass();
    rsdb.CursorLocation = CursorLocationEnum.adUseClient;
    rsdb.Open("select * from ret_taxes where code = '" + Strings.Replace(Strings.Trim(mdMain.Glcode), "'", "''") + "' and d_type = 'CLUB'", mdMain.con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic, -1);
    if (rsdb.RecordCount > 0)
    {
      rsdb.MoveFirst();
      // Only the first row's name decides whether the parent row is added, so nothing is added
      // when that name is blank, even if later rows have names.
      if (Operators.CompareString(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsdb.Fields["name_bank"].Value, ""))), "", false) != 0)
      {
        drow = currentTable.NewRow();
        drow["ScheduleSPI_Id"] = Conversion.Val("48");
        drow[mdMain.ITRNO + "_Id"] = Conversion.Val("1");
        currentTable.Rows.Add(drow);
        while (!rsdb.EOF)
        {
          // Each row is checked again, so rows with a blank name are skipped and make no child
          // row.
          if (Operators.CompareString(Strings.Trim(Conversions.ToString(Operators.ConcatenateObject(rsdb.Fields["name_bank"].Value, ""))), "", false) != 0)
          {
            drow = dtbl.NewRow();
            drow["SpecifiedPersonName"] = Operators.ConcatenateObject(rsdb.Fields["name_bank"].Value, "");
            // When TAN is empty, PANofSpecPerson keeps its default value.
            if (Operators.ConditionalCompareObjectNotEqual(Operators.ConcatenateObject(rsdb.Fields["TAN"].Value, ""), "", false))
              drow["PANofSpecPerson"] = Operators.ConcatenateObject(rsdb.Fields["TAN"].Value, "");
            drow["ReltnShip"] = Operators.ConcatenateObject(rsdb.Fields["add_bank1"].Value, "");
            // Before 2019, the add_bank2 text is stored as it is; from 2019 on, it is mapped to a
            // head code below.
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) <  2019)
              drow["NatureOfInc"] = Operators.ConcatenateObject(rsdb.Fields["add_bank2"].Value, "");
            drow["AmtIncluded"] = Conversion.Val(Operators.ConcatenateObject(rsdb.Fields["bank_amt"].Value, ""));
            drow["ScheduleSPI_Id"] = Conversion.Val("48");
            if (Conversion.Val(Strings.Mid(mdMain.GlYear, 1, 4)) >=  2019)
            {
              var heads = rsdb.Fields["add_bank2"].Value;
              // Matching is exact and case-sensitive, so "business income" or "Salary" falls
              // through to the OS default.
              if (Operators.ConditionalCompareObjectEqual(heads, "Other Sources", false))
                drow["HeadIncIncluded"] = "OS";
              else if (Operators.ConditionalCompareObjectEqual(heads, "House Property Income", false))
                drow["HeadIncIncluded"] = "HP";
              else if (Operators.ConditionalCompareObjectEqual(heads, "Business Income", false))
                drow["HeadIncIncluded"] = "BP";
              else if (Operators.ConditionalCompareObjectEqual(heads, "Capital Gain", false))
                drow["HeadIncIncluded"] = "CG";
              else
                drow["HeadIncIncluded"] = "OS";
            }
            dtbl.Rows.Add(drow);
          }
          rsdb.MoveNext();
        }
      }
    }
    rsdb.Close();
    rsdb = null;
  }

  /// <summary>
  /// Starts from "1A" and keeps it when nothing matches. For example, section "112" at rate 15
  /// gives "1A", and "112" at rate 20 gives "21".
  /// </summary>
  private string ChkSecCode(string TempSec, double TempRate)
  {
    string ChkSecCode = "1A";

    // Section strings must match exactly and case-sensitively, and most sections also need their
    // exact rate.
    if (Operators.CompareString(TempSec, "111A", false) == 0)
      ChkSecCode = "1A";
    else if (Operators.CompareString(TempSec, "112", false) == 0 & TempRate == 20.0D)
      ChkSecCode = "21";
    else if (Operators.CompareString(TempSec, "112", false) == 0 & TempRate == 10.0D)
      ChkSecCode = "22";
    else if (Operators.CompareString(TempSec, "115BB", false) == 0 & TempRate == 30.0D)
      ChkSecCode = "5BB";
    else if (Operators.CompareString(TempSec, "5BBD", false) == 0 & TempRate == 15.0D)
      ChkSecCode = "5BBD";
    else if (Operators.CompareString(TempSec, "115BBE", false) == 0 & TempRate == 30.0D)
      ChkSecCode = "5BBE";
    else if (Operators.CompareString(TempSec, "112A", false) == 0 & TempRate == 10.0D)
      ChkSecCode = "2A";
    else if (Operators.CompareString(TempSec, "DTAA", false) == 0 | Operators.CompareString(TempSec, "4A1", false) == 0 | Operators.CompareString(TempSec, "5A1b2", false) == 0 | Operators.CompareString(TempSec, "7A", false) == 0 | Operators.CompareString(TempSec, "5A1b1", false) == 0 | Operators.CompareString(TempSec, "5A1a", false) == 0)
      ChkSecCode = TempSec;

    // The six listed special sections, such as "DTAA", are returned unchanged.
    return ChkSecCode;
  }

}

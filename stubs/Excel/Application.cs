// Stand-in for Microsoft Excel's automation object, which programs create late-bound with
// CreateObject("Excel.Application") to read a workbook cell by cell. Only the members that the suite
// calls are here: Workbooks.Open/Close, ActiveWorkbook, ActiveSheet, Worksheets.Item(n), UsedRange.Rows.Count,
// Cells(row, column).Value, Application, Quit. Workbooks (.xls, .xlsx, and .csv as Excel opens them) are read
// with ExcelDataReader; a cell's Value is a double, a string, a DateTime, a bool, or null when empty, as Excel gives.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using ExcelDataReader;

namespace Excel
{
    [ComVisible(true), ProgId("Excel.Application")]
    public class ApplicationClass
    {
        public Workbooks Workbooks { get; }
        public ApplicationClass() { Workbooks = new Workbooks(); }
        public ApplicationClass Application => this;
        public Workbook ActiveWorkbook => Workbooks.Active;
        public void Quit() { Workbooks.Close(); }
    }

    public class Workbooks
    {
        readonly List<Workbook> open = new List<Workbook>();
        internal Workbooks() { }
        internal Workbook Active => open.Count > 0 ? open[open.Count - 1] : null;

        public Workbook Open(string Filename)
        {
            var book = new Workbook();
            using (var stream = File.OpenRead(Filename))
            using (var reader = Path.GetExtension(Filename).Equals(".csv", StringComparison.OrdinalIgnoreCase)
                       ? ExcelReaderFactory.CreateCsvReader(stream) : ExcelReaderFactory.CreateReader(stream))
            {
                do
                {
                    var rows = new List<object[]>();
                    while (reader.Read())
                    {
                        var row = new object[reader.FieldCount];
                        for (int c = 0; c < row.Length; c++)
                        {
                            var v = reader.GetValue(c);
                            row[c] = v is string s && s.Length == 0 ? null : v;
                        }
                        rows.Add(row);
                    }
                    book.Worksheets.Add(new Worksheet(rows));
                } while (reader.NextResult());
            }
            open.Add(book);
            return book;
        }

        public void Close() { open.Clear(); }
    }

    public class Workbook
    {
        public Sheets Worksheets { get; } = new Sheets();
        public Worksheet ActiveSheet => Worksheets.Item(1);
    }

    public class Sheets
    {
        readonly List<Worksheet> sheets = new List<Worksheet>();
        internal void Add(Worksheet sheet) { sheets.Add(sheet); }
        public Worksheet Item(int Index) { return sheets[Index - 1]; }
    }

    public class Worksheet
    {
        readonly List<object[]> rows;
        internal Worksheet(List<object[]> rows) { this.rows = rows; }

        // From row 1 to the last row holding a value.
        public Range UsedRange
        {
            get
            {
                int last = rows.Count;
                while (last > 0 && Array.TrueForAll(rows[last - 1], v => v == null)) last--;
                return new Range(null, last);
            }
        }

        public Range Cells(int RowIndex, int ColumnIndex)
        {
            object v = RowIndex >= 1 && RowIndex <= rows.Count && ColumnIndex >= 1 && ColumnIndex <= rows[RowIndex - 1].Length
                ? rows[RowIndex - 1][ColumnIndex - 1] : null;
            return new Range(v, 1);
        }
    }

    public class Range
    {
        readonly int count;
        internal Range(object value, int count) { Value = value; this.count = count; }
        public object Value { get; }
        public Range Rows => new Range(null, count);
        public int Count => count;
    }
}

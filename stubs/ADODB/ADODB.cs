// Stand-in for the ADODB COM library (Microsoft ActiveX Data Objects 2.x) as the return generators
// (029-042) use it over Jet OLE DB: only the members they call, over System.Data.Odbc.
// A Jet connection string becomes one for the ODBC "Microsoft Access Driver (*.mdb)" (stubs/odbc);
// a Recordset is read whole into a DataTable on Open (a client cursor), so RecordCount is exact;
// NULL comes back as DBNull; a Field converts to its Value where VB's late binding would do so.
using System;
using System.Data;
using System.Data.Odbc;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace ADODB
{
    public enum CursorLocationEnum { adUseServer = 2, adUseClient = 3, adUseClientBatch = 3 }
    public enum CursorTypeEnum { adOpenUnspecified = -1, adOpenForwardOnly = 0, adOpenDynamic = 2, adOpenStatic = 3 }
    public enum LockTypeEnum { adLockUnspecified = -1, adLockReadOnly = 1, adLockOptimistic = 3, adLockBatchOptimistic = 4 }
    public enum DataTypeEnum { adVarChar = 200, adVarWChar = 202 }
    public enum ParameterDirectionEnum { adParamInput = 1 }
    public enum ObjectStateEnum { adStateOpen = 1 }
    public enum CommandTypeEnum { adCmdUnspecified = -1 }
    public enum FieldAttributeEnum { }

    public class Connection
    {
        internal OdbcConnection Odbc;
        public string ConnectionString { get; set; } = "";
        public int State => Odbc == null ? 0 : 1;

        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            if (Odbc != null) throw new InvalidOperationException("Operation is not allowed when the object is open.");
            if (ConnectionString != "") this.ConnectionString = ConnectionString;
            var c = new OdbcConnection(ToOdbc(this.ConnectionString));
            c.Open();
            Odbc = c;
        }

        // "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=<file>.mdb;" -> the Access ODBC driver on that file.
        internal static string ToOdbc(string s)
        {
            string file = null, rest = "";
            foreach (var part in s.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq < 0) continue;
                string key = part.Substring(0, eq).Trim(), val = part.Substring(eq + 1).Trim();
                if (key.Equals("Data Source", StringComparison.OrdinalIgnoreCase)) file = val;
                else if (!key.Equals("Provider", StringComparison.OrdinalIgnoreCase)) rest += key + "=" + val + ";";
            }
            return file == null ? s : "Driver={Microsoft Access Driver (*.mdb)};DBQ=" + file + ";" + rest;
        }

        public void Close()
        {
            if (Odbc == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            Odbc.Close();
            Odbc = null;
        }

        public Recordset Execute(string CommandText, object RecordsAffected = null, int Options = -1)
        {
            var rs = new Recordset();
            rs.Fill(Command(CommandText));
            return rs;
        }

        internal OdbcCommand Command(string sql)
        {
            if (Odbc == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            return new OdbcCommand(sql, Odbc);
        }
    }

    public class Parameter
    {
        public string Name;
        public DataTypeEnum Type;
        public object Value;
    }

    public class Parameters
    {
        internal readonly System.Collections.Generic.List<Parameter> List = new System.Collections.Generic.List<Parameter>();
        public void Append(object Object) => List.Add((Parameter)Object);
    }

    public class Command
    {
        public Connection ActiveConnection { get; set; }
        public string CommandText { get; set; } = "";
        public Parameters Parameters { get; } = new Parameters();

        public Parameter CreateParameter(string Name = "", DataTypeEnum Type = 0, ParameterDirectionEnum Direction = ParameterDirectionEnum.adParamInput, int Size = 0, object Value = null)
            => new Parameter { Name = Name, Type = Type, Value = Value };

        public Recordset Execute()
        {
            var rs = new Recordset();
            rs.Fill(Odbc());
            return rs;
        }

        // ADO and the Access driver both take "?" markers in order.
        internal OdbcCommand Odbc()
        {
            var c = ActiveConnection.Command(CommandText);
            foreach (var p in Parameters.List)
                c.Parameters.Add(new OdbcParameter(p.Name, p.Type == DataTypeEnum.adVarWChar ? OdbcType.NVarChar : OdbcType.VarChar) { Value = p.Value ?? DBNull.Value });
            return c;
        }
    }

    public class Recordset
    {
        DataTable table;
        int pos;

        public CursorLocationEnum CursorLocation { get; set; } = CursorLocationEnum.adUseServer;
        public CursorTypeEnum CursorType { get; set; } = CursorTypeEnum.adOpenForwardOnly;
        public LockTypeEnum LockType { get; set; } = LockTypeEnum.adLockReadOnly;
        public int State => table == null ? 0 : 1;
        public Fields Fields => new Fields(this);
        public Field this[object Index] => Fields[Index];

        public void Open(object Source = null, object ActiveConnection = null, CursorTypeEnum CursorType = CursorTypeEnum.adOpenUnspecified, LockTypeEnum LockType = LockTypeEnum.adLockUnspecified, int Options = -1)
        {
            if (table != null) throw new InvalidOperationException("Operation is not allowed when the object is open.");
            if (Source is Command cmd) Fill(cmd.Odbc());
            else Fill(((Connection)ActiveConnection).Command((string)Source));
        }

        internal void Fill(OdbcCommand cmd)
        {
            using (cmd)
            using (var r = cmd.ExecuteReader())
            {
                if (r.FieldCount == 0) return; // no rows returned: the recordset stays closed, as ADO's
                var t = new DataTable();
                t.Load(r);
                table = t;
                pos = 0;
            }
        }

        public int RecordCount => Opened().Rows.Count;
        public bool EOF => pos >= Opened().Rows.Count;

        public void MoveFirst() { NotEmpty(); pos = 0; }
        public void MoveLast() { NotEmpty(); pos = table.Rows.Count - 1; }
        public void MoveNext() { if (EOF) NoRecord(); pos++; }

        public void Close() { Opened(); table = null; }

        DataTable Opened() => table ?? throw new InvalidOperationException("Operation is not allowed when the object is closed.");
        void NotEmpty() { if (Opened().Rows.Count == 0) NoRecord(); }
        static void NoRecord() => throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.");

        internal DataColumn Column(object index)
        {
            var t = Opened();
            var c = index is string s ? t.Columns[s] : t.Columns[Convert.ToInt32(index)];
            return c ?? throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
        }

        internal object Value(DataColumn c)
        {
            if (pos < 0 || pos >= table.Rows.Count) NoRecord();
            return table.Rows[pos][c];
        }
    }

    public class RecordsetClass : Recordset { }

    public class Fields
    {
        readonly Recordset rs;
        internal Fields(Recordset rs) { this.rs = rs; }
        public Field this[object Index] => new Field(rs, rs.Column(Index));
    }

    // A field of the current record. Where VB code uses it bare (rs!x & "", rs("x") = "Y", Val(rs!x),
    // a String argument), COM's late binding takes its default member Value; these operators do the same.
    public class Field : IConvertible
    {
        readonly Recordset rs;
        readonly DataColumn col;
        internal Field(Recordset rs, DataColumn col) { this.rs = rs; this.col = col; }

        public string Name => col.ColumnName;
        public object Value => rs.Value(col);

        static object V(object o) => o is Field f ? f.Value : o;
        [SpecialName] public static object op_Concatenate(Field a, object b) => Operators.ConcatenateObject(a.Value, V(b));
        [SpecialName] public static object op_Concatenate(object a, Field b) => Operators.ConcatenateObject(V(a), b.Value);
        [SpecialName] public static object op_Concatenate(Field a, Field b) => Operators.ConcatenateObject(a.Value, b.Value);
        public static object operator ==(Field a, object b) => Operators.CompareObjectEqual(a.Value, V(b), false);
        public static object operator !=(Field a, object b) => Operators.CompareObjectNotEqual(a.Value, V(b), false);
        public static object operator ==(object a, Field b) => Operators.CompareObjectEqual(V(a), b.Value, false);
        public static object operator !=(object a, Field b) => Operators.CompareObjectNotEqual(V(a), b.Value, false);
        public static object operator ==(Field a, Field b) => Operators.CompareObjectEqual(a.Value, b.Value, false);
        public static object operator !=(Field a, Field b) => Operators.CompareObjectNotEqual(a.Value, b.Value, false);
        public override bool Equals(object o) => ReferenceEquals(this, o);
        public override int GetHashCode() => base.GetHashCode();

        public static explicit operator string(Field f) => Conversions.ToString(f.Value);
        public static explicit operator double(Field f) => Conversions.ToDouble(f.Value);
        public static explicit operator decimal(Field f) => Conversions.ToDecimal(f.Value);
        public static explicit operator int(Field f) => Conversions.ToInteger(f.Value);
        public static explicit operator long(Field f) => Conversions.ToLong(f.Value);
        public static explicit operator bool(Field f) => Conversions.ToBoolean(f.Value);
        public static explicit operator DateTime(Field f) => Conversions.ToDate(f.Value);

        IConvertible C => Value as IConvertible ?? "";
        public TypeCode GetTypeCode() => C.GetTypeCode();
        public bool ToBoolean(IFormatProvider p) => C.ToBoolean(p);
        public byte ToByte(IFormatProvider p) => C.ToByte(p);
        public char ToChar(IFormatProvider p) => C.ToChar(p);
        public DateTime ToDateTime(IFormatProvider p) => C.ToDateTime(p);
        public decimal ToDecimal(IFormatProvider p) => C.ToDecimal(p);
        public double ToDouble(IFormatProvider p) => C.ToDouble(p);
        public short ToInt16(IFormatProvider p) => C.ToInt16(p);
        public int ToInt32(IFormatProvider p) => C.ToInt32(p);
        public long ToInt64(IFormatProvider p) => C.ToInt64(p);
        public sbyte ToSByte(IFormatProvider p) => C.ToSByte(p);
        public float ToSingle(IFormatProvider p) => C.ToSingle(p);
        public string ToString(IFormatProvider p) => C.ToString(p);
        public object ToType(Type t, IFormatProvider p) => C.ToType(t, p);
        public ushort ToUInt16(IFormatProvider p) => C.ToUInt16(p);
        public uint ToUInt32(IFormatProvider p) => C.ToUInt32(p);
        public ulong ToUInt64(IFormatProvider p) => C.ToUInt64(p);
    }
}

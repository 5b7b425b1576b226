// Stand-in for ADOX.Catalog (msadox.dll, COM): Create(connection string) makes a new, empty database at the
// connection string's Data Source. Here a database file is a SQLite file, and an empty file is an empty SQLite
// database (the stubs/odbc driver opens it). As the original, it fails (COMException) when the file exists, and
// leaves ActiveConnection open on the new database (an ADODB.Connection, stubs/ADODB).
using System.IO;
using System.Runtime.InteropServices;

namespace ADOX
{
    public class Catalog
    {
        public object ActiveConnection { get; set; }

        public object Create(string ConnectString)
        {
            var builder = new System.Data.Common.DbConnectionStringBuilder { ConnectionString = ConnectString };
            var file = (string)builder["Data Source"];
            if (File.Exists(file)) throw new COMException("Database already exists.");
            File.Create(file).Dispose();
            var connection = new ADODB.Connection();
            connection.Open(ConnectString);
            ActiveConnection = connection;
            return null;
        }
    }
}

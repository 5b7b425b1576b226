' Creates a new empty Access database file at the given path through an ADOX catalog and the Jet
' 4.0 OLE DB provider. It closes the connection that the creation opens and returns whether this
' succeeded.
Imports System.IO
Imports System.Data.OleDb
Imports System.Math
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports Newtonsoft.Json
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Function CreateAccessDatabase(ByVal DatabaseFullPath As String) As Boolean
        Dim accessCatalog As New ADOX.Catalog

        Try
            Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
            DatabaseFullPath

            accessCatalog.Create(connectionString)
            ' ActiveConnection is returned late-bound, so Close is invoked by name.
            CallByName(accessCatalog.ActiveConnection, "Close", CallType.Method)

            Return True
        Catch comError As System.Runtime.InteropServices.COMException

            ' Only COM errors are turned into False; any other exception reaches the caller.
            Return False
        Finally
            accessCatalog = Nothing
        End Try
    End Function
End Class

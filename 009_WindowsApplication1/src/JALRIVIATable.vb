''' <summary>
''' The suite's query table: a DataTable filled from an ODBC query. Written once here and linked into
''' every program that uses it (009, 022, 024, 025, 028, 043, 045).
''' </summary>
Public Class JALRIVIATable
    Inherits DataTable

    ''' <summary>Runs the query on the connection; the result replaces the earlier rows and columns.</summary>
    Public Sub OpenTable(ByVal Qry As String, ByVal CNN As Odbc.OdbcConnection)
        Rows.Clear()
        Columns.Clear()
        Using DA As New Odbc.OdbcDataAdapter(Qry, CNN)
            DA.Fill(Me)
        End Using
    End Sub

    ''' <summary>The value of a cell, by row index and column name or index.</summary>
    Public Function Value(ByVal Row As Integer, ByVal Col As Object) As Object
        Return Rows(Row)(Col)
    End Function
End Class

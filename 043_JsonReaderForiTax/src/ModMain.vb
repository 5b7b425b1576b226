''' <summary>
''' Globals of the Json Reader (shapes as in 009's ModMain): the client's connections, the values
''' Form1_Load takes from the command line, and ExecuteSQL.
''' </summary>
Module ModMain
    Public dCompany As New OdbcConnection()
    Public dBalance As New OdbcConnection()
    Public dMisc As New OdbcConnection()
    Public DiTax As New OdbcConnection()
    Public GlCode As String
    Public GLYear As String
    Public GlServer As String = ""
    Public GlDelString As String
    Public GLSvrName As String
    Public GLDbName As String
    Public LoginNM As String
    Public LoginPwd As String
    Public GLMDATitle As String = "[Audit Manager]"
    Public GlPackage As Boolean

    Public Sub ExecuteSQL(ByVal Qry As String, ByVal CNN As OdbcConnection)
        'Description :Executes a SQL query and returns no value
        Try
            Dim cmd As New OdbcCommand(Qry, CNN)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Catch ex As Exception
        End Try
    End Sub
End Module

''' <summary>
''' Globals of bravoTix: the connections (CnnSQL: the master, then the client's SQL Server database;
''' CnnTemp: Data\TempXML.mdb), the values FrmLicCode sets for the company and year, and the query helpers.
''' Shapes as in 028's mdMain.
''' </summary>
Public Module ModMain
    Public CnnSQL As New OdbcConnection
    Public CnnTemp As New OdbcConnection

    Public GlCode As String = ""
    Public GLYear As String = ""
    Public GLAss_Yr As String = ""
    Public GLSt_Date As Date
    Public GLEd_Date As Date
    Public GLMDATitle As String = "JALRIVIA Audit"
    Public GLSvrName As String = ""
    Public GLDbName As String = ""
    Public LoginNM As String = ""
    Public LoginPwd As String = ""
    Public GLLicCode As String = ""
    Public GLUpLoadedTDLVer As String = ""
    Public GLDrive As String = ""
    Public GLSvrPath As String = ""
    Public GLAWhere As String = ""
    Public GLSettFld As Boolean

    Public Sub ExecuteSQL(ByVal Qry As String)
        ExecuteSQL(Qry, CnnSQL)
    End Sub

    Public Sub ExecuteSQL(ByVal Qry As String, ByVal Cnn As OdbcConnection)
        Try
            Dim iCmd As New OdbcCommand(Qry, Cnn)
            iCmd.ExecuteNonQuery()
            iCmd.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & " < ExecuteSQL() > " & vbCrLf & Qry)
        End Try
    End Sub

    Public Sub ExecuteReader(ByVal Qry As String, ByRef dReader As OdbcDataReader, ByVal Cnn As OdbcConnection)
        Dim iCmd As New OdbcCommand(Qry, Cnn)
        Try
            dReader = iCmd.ExecuteReader
            iCmd.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message & " < ExecuteReader() > " & vbCrLf & Qry)
        End Try
    End Sub

    ''' <summary>The month's short name of a month number text: "04" gives "Apr".</summary>
    Public Function ChkMonth(ByVal MM As String) As String
        Return Split("Jan Feb Mar Apr May Jun Jul Aug Sep Oct Nov Dec")(Val(MM) - 1)
    End Function
End Module

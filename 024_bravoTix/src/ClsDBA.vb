''' <summary>
''' The connections of bravoTix and the company's own tables. SQL_Connection checks that the SQL Server
''' master database opens (and leaves CnnSQL closed for GetConnect to set); MDB_Connection opens CnnTemp on
''' Data\TempXML.mdb; Create_Tables makes the company's Maacct_/Trvchr_ views and Trvchr table where missing.
''' </summary>
Public Class ClsDBA

    Public Function SQL_Connection() As Boolean
        Dim SvrNM As String = IIf(GLSvrName = "", "(local)", GLSvrName)
        Using iCnn As New OdbcConnection("Driver={SQL Server};server=" & SvrNM & ";app=Microsoft Data Access Components;database=JALRIVIAMaster;uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd))
            Try
                iCnn.Open()
                Return True
            Catch ex As Exception
                MsgBox("[" & ex.Message & "]" & vbCrLf & " Error in SQL Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
            End Try
        End Using
        Return False
    End Function

    Public Function MDB_Connection() As Boolean
        If CnnTemp.State = ConnectionState.Open Then Return True
        Try
            CnnTemp.ConnectionString = "DBQ=" & Application.StartupPath & "\Data\TempXML.mdb;DefaultDir=" & Application.StartupPath & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;UID=admin;"
            CnnTemp.Open()
            Return True
        Catch ex As Exception
            MsgBox("[" & ex.Message & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maacct_&lt;GlCode&gt; and Trvchr_&lt;GlCode&gt; are views of Maacct and Trvchr (the imports write those,
    ''' the balances read these); Trvchr&lt;GlCode&gt; is an empty copy of Trvchr that the imports clear.
    ''' A statement whose object exists already fails and is skipped.
    ''' </summary>
    Public Sub Create_Tables()
        For Each Qry As String In {"CREATE VIEW Maacct_" & GlCode & " AS SELECT * FROM Maacct",
                                   "CREATE VIEW Trvchr_" & GlCode & " AS SELECT * FROM Trvchr",
                                   "SELECT * INTO Trvchr" & GlCode & " FROM Trvchr WHERE 1=0"}
            Try
                Using Cmd As New OdbcCommand(Qry, CnnSQL)
                    Cmd.ExecuteNonQuery()
                End Using
            Catch ex As OdbcException
            End Try
        Next
    End Sub
End Class

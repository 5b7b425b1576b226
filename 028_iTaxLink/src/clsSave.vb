' Builds one INSERT or UPDATE statement from name and value pairs, then runs it on a connection
' passed in by the caller. AddNew or Edit must come first, because they reset the pair buffers and
' choose the statement kind that Fields, Save and Alter follow.
Imports System.Data.Odbc
Public Class clsSave
    Public TableName As String
    Dim strFields As String
    Dim strValues As String
    Dim Fcount As Integer
    Dim dbState As Integer
    ''' <summary>
    ''' This text is appended to UPDATE as is, so it must contain its own WHERE keyword.
    ''' </summary>
    Public DeleteCriteria As String
    Public Sub AddNew()
        strFields = ""
        strValues = ""
        Fcount = 0
        dbState = 1 'Insert
    End Sub
    Public Sub Edit()
        strFields = ""
        strValues = ""
        Fcount = 0
        dbState = 2 'Update
    End Sub
    ''' <summary>
    ''' Values are added without quoting, so the caller must pass complete SQL literals, such as
    ''' 'abc' or 5.
    ''' </summary>
    Public Sub Fields(ByVal Fields As String, ByVal Vnewvalue As String)
        If dbState = 1 Then
            Fcount = Fcount + 1
            strFields = strFields & IIf(Fcount = 1, "", ",") & Fields
            strValues = strValues & IIf(Fcount = 1, "", ",") & Vnewvalue
        End If
        If dbState = 2 Then
            Fcount = Fcount + 1
            strFields = strFields & IIf(Fcount = 1, "", ",") & Fields & "=" & Vnewvalue
        End If
    End Sub
    Public Sub Save(ByVal cnn As OdbcConnection)
        Dim strSql As String = ""
        Dim cmdSr As New OdbcCommand
        If dbState = 1 Then
            strSql = "Insert Into " + TableName + "(" + strFields + ")Values(" + strValues + ")"
        End If
        If dbState = 2 Then
            strSql = "Update " + TableName + " Set " + strFields + " " + DeleteCriteria
        End If
        cmdSr.Connection = cnn
        cmdSr.CommandText = strSql
        cmdSr.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' After AddNew this adds a column; after Edit it changes the type of an existing column.
    ''' </summary>
    Public Sub Alter(ByVal fldName As String, ByVal NewType As String, ByVal cnn As OdbcConnection)
        Dim strSql As String = ""
        Dim cmdSr As New OdbcCommand
        If dbState = 1 Then
            strSql = "Alter Table " + TableName + " Add " + fldName + " " + NewType
        End If
        If dbState = 2 Then
            strSql = "Alter Table " + TableName + " Alter Column " + fldName + " " + NewType
        End If
        cmdSr.Connection = cnn
        cmdSr.CommandText = strSql
        cmdSr.ExecuteNonQuery()
    End Sub
End Class

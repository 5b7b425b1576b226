' Reads seven command-line arguments into shared settings when the form loads, picks the database
' kind and delete syntax from the first one, then opens connections; the Back button ends the
' program.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Fewer than seven arguments leaves every setting unset and opens no connection.
        If My.Application.CommandLineArgs.Count > 6 Then
            GlPackage = Trim(My.Application.CommandLineArgs.Item(0))
            ' An argument of "~" stands for an empty value, so "~" here gives a blank server name.
            GLSvrName = IIf(Trim(My.Application.CommandLineArgs.Item(1)) = "~", "", Trim(My.Application.CommandLineArgs.Item(1)))
            LoginNM = IIf(Trim(My.Application.CommandLineArgs.Item(2)) = "~", "", Trim(My.Application.CommandLineArgs.Item(2)))
            LoginPwd = IIf(Trim(My.Application.CommandLineArgs.Item(3)) = "~", "", Trim(My.Application.CommandLineArgs.Item(3)))
            GlCode = Trim(My.Application.CommandLineArgs.Item(4))
            GLYear = Trim(My.Application.CommandLineArgs.Item(5))
            GlServer = Trim(My.Application.CommandLineArgs.Item(6))

            ' The text argument is converted to Boolean for this test, so "True" selects SQL.
            If GlPackage = True Then
                GlDelString = "Delete "
                FDbType = "SQL"
            Else
                GlDelString = "Delete *"
                FDbType = "MDB"
            End If

            If FDbType = "MDB" Then
                MDB_Connection()
            Else
                ' SQL mode still opens the MDB connection too, after the SQL one.
                SQL_Connection()
                MDB_Connection()
            End If
        End If
    End Sub
    ''' <summary>
    ''' End stops the whole application at once, not just this form.
    ''' </summary>
    Private Sub CmdBack_Click(sender As System.Object, e As System.EventArgs) Handles CmdBack.Click
        End
    End Sub
End Class

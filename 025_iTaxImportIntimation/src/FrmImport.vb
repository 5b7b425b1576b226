''' <summary>
''' Lets the user pick a file through the dialog CD and copies it into the Intimations\Raw folder
''' under ModMain.Glserver, overwriting any file of the same name. Closing the form hides it and
''' starts Timer1. The first tick then runs ModMain.ProcessFolder once and ends the application, so
''' the copied files are processed only after the user closes the form.
''' </summary>
Public Class FrmImport
    Dim Fnn As String


    Private Sub CmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdBrowse.Click
        Dim file, s As String
        Dim St As Integer, Fn As String, Mon As String
        Dim o As clsIniFile

        If CD.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        If CD.FileName = "" Then Exit Sub

        file = CD.FileName
        TxtPath.Text = CD.FileName
        s = CD.SafeFileName
        Fnn = s

        St = InStr(s, "_")
        Fn = Mid(s, St + 1, 3)
        Mon = Mid(s, St + 9, 2)

        o = New clsIniFile()

        Dim tt = ModMain.Glserver & "\Intimations\Raw\" & CD.SafeFileName
        ' The True argument overwrites a file of the same name already in Raw, so importing it
        ' again replaces it without an error.
        System.IO.File.Copy(file, tt, True)
        MsgBox("Intimation Imported...")

    End Sub

    Private Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdClose.Click
        Me.Visible = False
        Me.Hide()
        ' Hiding the form alone does not end the program; the timer tick does the processing and
        ' then ends it.
        Timer1.Enabled = True
    End Sub

    Private Sub FrmImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub CD_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CD.FileOk

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is disabled first so that a long ProcessFolder call cannot be entered again by
        ' later ticks before End runs.
        Timer1.Enabled = False

        ModMain.ProcessFolder()

        End

    End Sub
End Class

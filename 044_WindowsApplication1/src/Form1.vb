''' <summary>
''' Acts as a command-line helper: on load it checks the first argument and either sends an SMS
''' through GenSMS1 or fetches text through GenSMS2, then ends the process. Send_SMS reads six more
''' positional arguments and ID_SMS reads two. Results go back only through files: TempS.ini in the
''' startup folder, or the path given for ID_SMS.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim TempFile As String
        Dim TempClient As String
        Dim TempUserID As String
        Dim TempUserPass As String
        Dim TempMobile As String
        Dim TempMess As String
        Dim Temptime As String
        ' With no arguments the form loads and stays open as a normal window.
        If My.Application.CommandLineArgs.Count = 0 Then Exit Sub
        If My.Application.CommandLineArgs(0) = "Send_SMS" Then
            TempClient = My.Application.CommandLineArgs(1)
            TempUserID = My.Application.CommandLineArgs(2)
            TempUserPass = My.Application.CommandLineArgs(3)
            ' Val drops leading zeros and gives 0 for non-numeric text, so "0987" becomes "987".
            TempMobile = Val(My.Application.CommandLineArgs(4) & "")
            TempMess = My.Application.CommandLineArgs(5)
            Temptime = My.Application.CommandLineArgs(6)
            ' End stops the process right after the call, so the form is never shown.
            Call SendSMS(TempClient, TempUserID, TempUserPass, TempMobile, TempMess, Temptime)
            End
        ElseIf My.Application.CommandLineArgs(0) = "ID_SMS" Then
            TempClient = My.Application.CommandLineArgs(1)
            TempFile = My.Application.CommandLineArgs(2)
            Call SMSID(TempClient, TempFile)
            End
        End If
    End Sub
    Public Sub SendSMS(ByVal TempClient As String, ByVal TempUserID As String, ByVal TempUserPass As String, ByVal TempMobile As String, ByVal TempMess As String, ByVal Temptime As String)
        Dim i As Boolean
        Dim finfo As System.IO.FileInfo
        Dim fstr As System.IO.FileStream
        Dim obj As New WindowsApplication1.GenSMS.GenSMS
        ' The old file is deleted first because the later CreateNew open throws if the file still
        ' exists.
        finfo = New System.IO.FileInfo(Application.StartupPath + "\TempS.ini")
        If finfo.Exists Then
            finfo.Delete()
        End If
        ' A '#' in the message or time stands for a space, so each can be passed as one argument.
        i = obj.GenSMS1(TempClient, TempUserID, TempUserPass, TempMobile, Replace(TempMess, "#", " "), Replace(Temptime, "#", " "))
        fstr = New System.IO.FileStream(Application.StartupPath + "\TempS.ini", IO.FileMode.CreateNew)
        Dim SW As New System.IO.StreamWriter(fstr)
        SW.WriteLine("[JALRIVIA]")
        ' The Boolean is written as True or False.
        SW.WriteLine("Response=" & i)
        SW.Close()
        fstr.Close()
    End Sub
    Public Sub SMSID(ByVal TempClient As String, ByVal TempFile As String)
        Dim i As String
        Dim finfo As System.IO.FileInfo
        Dim fstr As System.IO.FileStream
        Dim obj As New WindowsApplication1.GenSMS.GenSMS
        ' The service is called before the target file is deleted, so an exception here leaves the
        ' old file in place.
        i = obj.GenSMS2(TempClient, "")
        finfo = New System.IO.FileInfo(TempFile)
        If finfo.Exists Then
            finfo.Delete()
        End If
        fstr = New System.IO.FileStream(TempFile, IO.FileMode.CreateNew)
        Dim SW As New System.IO.StreamWriter(fstr)
        ' Write rather than WriteLine keeps the file to exactly the returned text.
        SW.Write(i)
        SW.Close()
        fstr.Close()
    End Sub
End Class

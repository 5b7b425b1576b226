' ImportFromMailAcc, called by FrmMain (no switch and EMAIL); not in the repo. Fetches the mail of the
' account named in Settings.ini over POP3 with MailKit (NuGet).
Imports MailKit.Net.Pop3
Imports MimeKit

Partial Module ModMain
    ''' <summary>
    ''' Saves the PDF and zip attachments of every mail of the account ([MAIL] Server, Port, User,
    ''' Pwd in Settings.ini) into Intimations\Raw and adds one line to RData.txt: per attachment
    ''' subject#@#sender#@#date#@#file name, joined by #@@#. Without LeaveOnServer the fetched mails
    ''' are deleted from the server. With no Server set there is no account to fetch from.
    ''' </summary>
    Public Sub ImportFromMailAcc(ByVal LeaveOnServer As Boolean)
        Dim MyIni As New clsIniFile
        MyIni.INIFileName = System.Windows.Forms.Application.StartupPath & "\Settings.ini"
        Dim Server As String = CStr(MyIni.GetValue("MAIL", "Server"))
        If Server = "" Then Exit Sub
        Dim Records As New List(Of String)
        Using Client As New Pop3Client
            Client.Connect(Server, CInt(IIf(Val(MyIni.GetValue("MAIL", "Port")) = 0, 110, Val(MyIni.GetValue("MAIL", "Port")))), MailKit.Security.SecureSocketOptions.Auto)
            Client.Authenticate(CStr(MyIni.GetValue("MAIL", "User")), CStr(MyIni.GetValue("MAIL", "Pwd")))
            For i As Integer = 0 To Client.Count - 1
                Dim Mail As MimeMessage = Client.GetMessage(i)
                For Each Part As MimePart In Mail.Attachments.OfType(Of MimePart)()
                    Dim Name As String = System.IO.Path.GetFileName(Part.FileName & "")
                    If Name.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Or Name.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) Then
                        Using Fs As System.IO.FileStream = System.IO.File.Create(Glserver & "\Intimations\Raw\" & Name)
                            Part.Content.DecodeTo(Fs)
                        End Using
                        Records.Add(Mail.Subject & "#@#" & Mail.From.Mailboxes.First().Address & "#@#" & Mail.Date.ToString("dd/MM/yyyy HH:mm") & "#@#" & Name)
                    End If
                Next
                If Not LeaveOnServer Then Client.DeleteMessage(i)
            Next
            Client.Disconnect(True)
        End Using
        If Records.Count > 0 Then
            System.IO.File.AppendAllText(System.Windows.Forms.Application.StartupPath & "\RData.txt", Join(Records.ToArray(), "#@@#") & vbCrLf)
        End If
    End Sub
End Module

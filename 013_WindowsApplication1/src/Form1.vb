' Reads two settings from Settings.ini beside the program and takes two command-line arguments: a
' page path written with placeholder words, and a file path. It serves the eReturn\Online folder
' over a local web server, either the in-process WebHost server or IIS Express started through a
' generated batch file. It then opens the page through Open and polls until the file appears, and
' ends the application on success or timeout. Both server paths delete the file first, so only a
' freshly written file ends the wait.
Imports System.IO

Public Class Form1
    ' Settings.ini [MDA] Browser: a program under the program's folder that opens pages and files where the
    ' system gives Process.Start no default program (Mono); empty: the default program.
    Dim Browser As String

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ini As New clsIniFile
        ini.INIFileName = Application.StartupPath & "\Settings.ini"
        ' Read before either server path runs, because Open uses it for every page, batch file and
        ' download it launches.
        Browser = ini.GetValue("MDA", "Browser")
        If ini.GetValue("MDA", "IIS") = "1" Then
            ' Argument 0 is the page and argument 1 is the file whose appearance ends the wait;
            ' with fewer than two arguments this line throws.
            Telvitix_EVATIIS(My.Application.CommandLineArgs(0), My.Application.CommandLineArgs(1))
        Else
            Telvitix_EVAT(My.Application.CommandLineArgs(0), My.Application.CommandLineArgs(1))
        End If
    End Sub
    Sub Telvitix_EVAT(ByVal TempText As String, ByVal TempFile As String)
        Dim TempX As System.IO.FileInfo = New System.IO.FileInfo(TempFile)
        ' Removing a leftover file keeps the wait loop below from finishing at once on an earlier
        ' run's result.
        If TempX.Exists Then TempX.Delete()
        On Error Resume Next

        Dim Server As Microsoft.VisualStudio.WebHost.Server
        Server.Stop()
        ' Clears any error raised so far, so the check after Start reports only failures from
        ' creating or starting the server.
        Err.Clear()
        Server = New Microsoft.VisualStudio.WebHost.Server(8080, "/MDA", Application.StartupPath & "\eReturn\Online")
        Server.Start()
        If Err.Number <> 0 Then
            MsgBox("Could not start the web server: " & Err.Description)
            End
        End If
        Dim RootURL As String = Server.RootUrl
        ' Placeholder words become URL escapes; for example "r.aspx?aAmpercentbPercentage#cHASSH"
        ' becomes "r.aspx?a%26b%2525&c%23", so "#" acts as the query separator "&".
        TempText = Replace(TempText, "Ampercent", "%26")
        TempText = Replace(TempText, "Percentage", "%2525")
        TempText = Replace(TempText, "#", "&")
        TempText = Replace(TempText, "HASSH", "%23")
        Dim ServerURL = "" & RootURL & "/" & TempText
        Dim X = Open(ServerURL)
        Dim st As DateTime = Now()
        TempX = Nothing
        Dim TempFileX As New System.IO.FileInfo(TempFile)
        ' A new FileInfo is built on every pass because FileInfo caches Exists; the loop spins
        ' without sleeping until the file appears or 150 seconds pass.
        Do Until TempFileX.Exists = True
            TempFileX = Nothing
            TempFileX = New System.IO.FileInfo(TempFile)
            If DateDiff("s", st, Now()) >= 150 Then
                MsgBox("Timeout...")
                End
            End If
        Loop
        ' Only for the receipt page is the downloaded file also opened for the user.
        If InStr(TempText, "ITRVRcpt.aspx", CompareMethod.Text) Then
            Open(TempFile)
        End If
        MsgBox("File Downloaded Successfully...., Please close the Browser")
        TempFileX = Nothing
        End
    End Sub
    Sub Telvitix_EVATIIS(ByVal TempText As String, ByVal TempFile As String)

        On Error Resume Next
        Dim TempX, TempFileX, TempBatch As System.IO.FileInfo
        Dim Itm As Object
        ' The AddressWidth of the last processor that WMI returns decides where IIS Express is
        ' looked for: "32" uses Program Files, and anything else uses Program Files (x86).
        Dim objWMIService As Object = GetObject("Winmgmts:")
        Dim colItems As Object = objWMIService.ExecQuery _
                    ("SELECT * FROM Win32_Processor")
        Dim TempPath As String = Nothing
        For Each Itm In colItems
            TempPath = Itm.AddressWidth
        Next
        Dim ProgramFilesX86 As String = ""
        If TempPath = "32" Then
            ProgramFilesX86 = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
        Else
            ProgramFilesX86 = Environment.ExpandEnvironmentVariables("%ProgramFiles(x86)%")
        End If
        Dim CommandText1 As String = "set path=%PATH%;" & ProgramFilesX86 & "\IIS Express"
        TempX = New System.IO.FileInfo(TempFile)
        If TempX.Exists Then TempX.Delete()
        TempText = Replace(TempText, "Ampercent", "%26")
        TempText = Replace(TempText, "Percentage", "%2525")
        TempText = Replace(TempText, "#", "&")
        TempText = Replace(TempText, "HASSH", "%23")
        Dim ServerURL = "" & Application.StartupPath & "\eReturn\Online\" & TempText & ""
        ' The batch adds the IIS Express folder to PATH, then serves the same Online folder on
        ' port 8084; Pause keeps the console open after iisexpress stops.
        Dim CommandText2 As String = "iisexpress /path:" & Application.StartupPath & "\eReturn\Online  /port:8084"
        TempBatch = New System.IO.FileInfo(Application.StartupPath & "\eReturn\Temp.bat")
        If TempBatch.Exists Then TempBatch.Delete()
        Dim TempFileStream As FileStream = New FileStream(Application.StartupPath & "\eReturn\Temp.bat", FileMode.CreateNew)
        Dim objsw As StreamWriter = New StreamWriter(TempFileStream)
        Dim CmdText As String = ""
        objsw.WriteLine("@Echo off")
        objsw.WriteLine(CommandText1)
        objsw.WriteLine(CommandText2)
        objsw.WriteLine("Pause")
        objsw.Close()
        TempFileStream.Close()
        Dim objProcess1 As Process
        ' The batch goes through Open too, so a configured Browser program receives it instead of
        ' the shell.
        objProcess1 = Open(Application.StartupPath & "\eReturn\Temp.bat")
        Dim ServerURL1 = "http://localhost:8084/" & TempText
        Dim objProcess As Process
        objProcess = Open(ServerURL1)

        Dim st As DateTime = Now()
        TempFileX = New System.IO.FileInfo(TempFile)
        Do Until TempFileX.Exists = True
            TempFileX = Nothing
            TempFileX = New System.IO.FileInfo(TempFile)
            ' Both launched processes are killed on timeout after 120 seconds and again on success
            ' below, so the server does not outlive the run.
            If DateDiff("s", st, Now()) >= 120 Then
                If objProcess.HasExited = False Then objProcess.Kill()
                If objProcess1.HasExited = False Then objProcess1.Kill()
                MsgBox("Timeout...")
                End
            End If
        Loop
        TempFileX = Nothing
        If objProcess.HasExited = False Then objProcess.Kill()
        If objProcess1.HasExited = False Then objProcess1.Kill()
        End
    End Sub
    Function Open(ByVal Target As String) As Process
        ' An empty setting lets the shell choose the program for the target; otherwise the
        ' configured program under the startup folder gets the target wrapped in quotes, so paths
        ' with spaces stay one argument.
        If Browser = "" Then Return System.Diagnostics.Process.Start(Target)
        Return System.Diagnostics.Process.Start(Application.StartupPath & "\" & Browser, """" & Target & """")
    End Function

End Class

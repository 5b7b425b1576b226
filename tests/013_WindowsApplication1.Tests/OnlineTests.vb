Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets
Imports Xunit

' pjtonline1.exe serves install/eReturn/Online (sample page Echo.aspx, which keeps what it was asked in Echo.txt)
' and opens the page with the browser stand-in named by Settings.ini [MDA] Browser.
Public Class OnlineTests
    Private Shared ReadOnly Echo As String = Path.Combine(Install, "eReturn", "Online", "Echo.txt")

    ' Puts this program's [MDA] section first in the shared Settings.ini (the one it put there before goes).
    Private Shared Sub Settings(iis As String, Optional note As String = "")
        Dim ini = Path.Combine(Install, "Settings.ini")
        Dim rest = If(File.Exists(ini), File.ReadAllText(ini), "")
        If rest.StartsWith("[MDA]" & vbLf) Then rest = rest.Substring(rest.IndexOf(vbLf & vbLf) + 2)
        File.WriteAllText(ini, "[MDA]" & vbLf & "IIS=" & iis & vbLf & note & "Browser=browser.sh" & vbLf & vbLf & rest)
        File.Delete(Echo)
    End Sub

    Private Shared Function WaitFor(test As Func(Of Boolean), seconds As Integer) As Boolean
        Dim sw = Stopwatch.StartNew()
        While Not test() AndAlso sw.Elapsed.TotalSeconds < seconds
            Threading.Thread.Sleep(500)
        End While
        Return test()
    End Function

    Private Shared Function Xdo(args As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    ' Waits for the program's message box and presses its OK (Enter) until it is gone.
    Private Shared Function CloseMessage(seconds As Integer) As Boolean
        Const Search = "search --onlyvisible --name ^pjtonline1$"
        Return WaitFor(Function() Xdo(Search) <> "", seconds) AndAlso WaitFor(Function()
                                                                                 Dim w = Xdo(Search)
                                                                                 If w <> "" Then Xdo("windowfocus " & w.Split(ChrW(10))(0) & " key Return")
                                                                                 Return w = ""
                                                                             End Function, 10)
    End Function

    <Fact>
    Public Sub ServesThePageAtMdaAndEndsWhenTheFileAppears()
        Settings("0")
        Dim done = Path.Combine(NewFolder(), "done.txt")
        File.WriteAllText(done, "old")
        Dim run = Task.Run(Function() RunProgram("pjtonline1.exe", 120, "Echo.aspx?a=1#b=xAmpercenty", done))
        Assert.True(WaitFor(Function() File.Exists(Echo), 60))
        Assert.False(File.Exists(done))
        Assert.Equal("/MDA/Echo.aspx?a=1&b=x%26y" & vbLf & "a=1" & vbLf & "b=x&y", File.ReadAllText(Echo))
        File.WriteAllText(done, "new")
        Assert.True(CloseMessage(30))
        Assert.Equal(0, run.Result)
    End Sub

    <Fact>
    Public Sub SaysTimeoutAfter150SecondsWithoutTheFile()
        Settings("0")
        Dim sw = Stopwatch.StartNew()
        Dim run = Task.Run(Function() RunProgram("pjtonline1.exe", 240, "Echo.aspx?a=1", Path.Combine(NewFolder(), "done.txt")))
        Assert.True(CloseMessage(200))
        Assert.InRange(sw.Elapsed.TotalSeconds, 150, 200)
        Assert.Equal(0, run.Result)
    End Sub

    <Fact>
    Public Sub WithIisWritesTempBatAndServesThePageOn8084()
        Settings("1")
        Dim done = Path.Combine(NewFolder(), "done.txt")
        Dim run = Task.Run(Function() RunProgram("pjtonline1.exe", 120, "Echo.aspx?a=1#b=xAmpercenty", done))
        Assert.True(WaitFor(Function() File.Exists(Echo), 60))
        Assert.Equal("/Echo.aspx?a=1&b=x%26y" & vbLf & "a=1" & vbLf & "b=x&y", File.ReadAllText(Echo))
        Assert.Contains("iisexpress /path:" & Install & "\eReturn\Online  /port:8084", File.ReadAllLines(Path.Combine(Install, "eReturn", "Temp.bat")))
        File.WriteAllText(done, "")
        Assert.Equal(0, run.Result)
        Assert.True(WaitFor(Function()
                                Try
                                    Call New TcpClient().Connect("localhost", 8084)
                                    Return False
                                Catch ex As SocketException
                                    Return True
                                End Try
                            End Function, 10))
        Settings("0")
    End Sub

    ' A comment line in the section that names a key but has no "=" is passed over.
    <Fact>
    Public Sub PassesOverACommentThatNamesTheKey()
        Settings("0", "; Browser: the program that opens the pages" & vbLf)
        Dim done = Path.Combine(NewFolder(), "done.txt")
        Dim run = Task.Run(Function() RunProgram("pjtonline1.exe", 120, "Echo.aspx?a=1", done))
        Assert.True(WaitFor(Function() File.Exists(Echo), 60))
        File.WriteAllText(done, "")
        Assert.True(CloseMessage(30))
        Assert.Equal(0, run.Result)
    End Sub

    ' Form2's upload start (041 Form2.vb:64-67) with its tokens for % # & in the password, one quoted argument
    ' holding Department's, then JALRIVIA; Echo.aspx stands for ItaxMainLogin.aspx, which the web pages bring.
    <Fact>
    Public Sub TakesForm2sArgumentWithThePasswordIntact()
        Settings("0")
        Dim folder = NewFolder()
        Environment.SetEnvironmentVariable("MONO_IOMAP", "all")
        Dim args = """Echo.aspx?U=ABCDE1234F#P=aPercentagebHASSHcAmpercentd#MSG1=Income_Tax_Department's_Site."" JALRIVIA"
        Using p = Process.Start(New ProcessStartInfo(Path.Combine(Install, "pjtonline1.exe"), args) With {.WorkingDirectory = folder})
            Assert.True(WaitFor(Function() File.Exists(Echo), 60))
            Assert.Contains("P=a%25b#c&d", File.ReadAllLines(Echo)) ' the login page decodes %25 once more
            File.WriteAllText(Path.Combine(folder, "JALRIVIA"), "")
            Assert.True(CloseMessage(30))
            Assert.True(p.WaitForExit(30000))
        End Using
    End Sub
End Class

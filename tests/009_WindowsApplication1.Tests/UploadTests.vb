Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Xunit

' ZALVERIX_vUpload.exe: started with "<key>#<client code>", opens the client databases named by
' Settings.ini and sends each return's ITR-V PDF to the FTP server (here Debian's pyftpdlib on loopback).
Public Class UploadTests
    Implements IDisposable
    Const Key As String = "LAUNCH_KEY_PLACEHOLDER#C123"
    Private ReadOnly Ftp As Process
    Private ReadOnly FtpRoot As String = NewFolder()
    Private ReadOnly Port As Integer

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Ftp = Process.Start(New ProcessStartInfo("/usr/bin/python3", $"-m pyftpdlib -i 127.0.0.1 -p {Port} -w -d {FtpRoot} -u FTP_USER_PLACEHOLDER -P FTP_PASSWORD_PLACEHOLDER") With {.UseShellExecute = False, .RedirectStandardError = True})
        Ftp.BeginErrorReadLine()
        For i = 1 To 50
            Try
                Using c As New TcpClient("127.0.0.1", Port) : Exit For : End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ' Settings.ini beside the program; the data folder gets the shipped sample databases (and PDFs).
    Private Function Setup(db As String, Optional pdfs As Boolean = True) As String
        Dim data = NewFolder()
        For Each f In {"company.mdb", "balance.mdb"}
            File.Copy(Path.Combine(Install, "Data", f), Path.Combine(data, f))
        Next
        If pdfs Then
            Directory.CreateDirectory(Path.Combine(data, "ITRV"))
            For Each f In Directory.GetFiles(Path.Combine(Install, "Data", "ITRV"))
                File.Copy(f, Path.Combine(data, "ITRV", Path.GetFileName(f)))
            Next
        End If
        File.WriteAllText(Path.Combine(Install, "Settings.ini"), $"[DBTYPE]{vbLf}DB={db}{vbLf}[Server]{vbLf}ServerNM=(local){vbLf}[Login]{vbLf}LogName=sa{vbLf}LogPwd=sa{vbLf}[JALRIVIA]{vbLf}GLSERVER={data}{vbLf}[FTP]{vbLf}Host=127.0.0.1:{Port}{vbLf}")
        Return data
    End Function

    Private Shared Function Sent(db As String) As String
        Dim p = Process.Start(New ProcessStartInfo("sqlite3", $"""{db}"" ""select Code from assessee1 where ItrvPDF=1 order by Code""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim s = p.StandardOutput.ReadToEnd() : p.WaitForExit()
        Return s.Replace(vbLf, " ").Trim()
    End Function

    Private Function Uploaded() As String()
        Return Directory.GetFiles(FtpRoot, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(FtpRoot.Length + 1)).OrderBy(Function(f) f).ToArray()
    End Function

    Private Sub UploadsTheReturnsWithAPdf(db As String)
        Assert.Equal(0, RunProgram("ZALVERIX_vUpload.exe", 60, Key))
        Assert.Equal({"C123/ABCDE1234F_2018-19_ITRV.pdf", "C123/ABCDE1234F_2019-20_ITRV.pdf"}, Uploaded())
        Assert.Equal(File.ReadAllBytes(Path.Combine(Install, "Data", "ITRV", "ABCDE1234F2019-20.pdf")), File.ReadAllBytes(Path.Combine(FtpRoot, "C123", "ABCDE1234F_2019-20_ITRV.pdf")))
        Assert.Equal("1 2 3", Sent(db))
    End Sub

    <Fact>
    Public Sub EndsAtOnceWithoutItsKey()
        Dim data = Setup("MDB", False)
        Assert.Equal(0, RunProgram("ZALVERIX_vUpload.exe", 30))
        Assert.Equal(0, RunProgram("ZALVERIX_vUpload.exe", 30, "iTax.ITRV@06052019#C123"))
        Assert.False(Directory.Exists(Path.Combine(data, "ITRV")))
        Assert.Empty(Uploaded())
    End Sub

    <Fact>
    Public Sub UploadsItrvPdfsAndMarksTheirReturns()
        Dim data = Setup("MDB")
        UploadsTheReturnsWithAPdf(Path.Combine(data, "company.mdb"))
    End Sub

    <Fact>
    Public Sub CreatesTheItrvFolderWhenMissing()
        Dim data = Setup("MDB", False)
        Assert.Equal(0, RunProgram("ZALVERIX_vUpload.exe", 60, Key))
        Assert.True(Directory.Exists(Path.Combine(data, "ITRV")))
        Assert.Empty(Uploaded())
        Assert.Equal("3", Sent(Path.Combine(data, "company.mdb")))
    End Sub

    <Fact>
    Public Sub UploadsFromTheSqlServerDatabases()
        Setup("SQL")
        Dim db = Path.Combine(Install, "SqlServer", "jalrivia_itaxcompany.db")
        Dim keep = File.ReadAllBytes(db)
        Try
            UploadsTheReturnsWithAPdf(db)
        Finally
            File.WriteAllBytes(db, keep)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Ftp.Kill()
    End Sub
End Class

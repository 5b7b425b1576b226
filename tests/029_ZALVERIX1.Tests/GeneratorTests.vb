Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Tasks
Imports Xunit

' ZALVERIX1.exe takes no arguments: each test starts it as a user would and works its form with
' xdotool on the test display (under Mono every control's X window is named after its text).
' Clients of sample/Data/MDATempN.mdb.sql: Z1012020-21 (AAAPL1234C), Z1022016-17 (BBBPM5678D), Z1032020-21
' (CCCPS4321E, no state in the address).
Public Class GeneratorTests
    Implements IDisposable

    Private ReadOnly Data As String = NewFolder()
    Private ReadOnly Settings As String = Path.Combine(Install, "Settings.ini")
    Private ReadOnly OldSettings As String = File.ReadAllText(Settings)

    Public Sub New()
        ' Browse's default folder: Settings.ini [DBTYPE] XML (put first: the first [DBTYPE] wins).
        File.WriteAllText(Settings, "[DBTYPE]" & vbCrLf & "XML=" & Path.Combine(Data, "xml") & vbCrLf & vbCrLf & OldSettings)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(Settings, OldSettings)
    End Sub

    Private Shared Function Xdo(args As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Trim()
        End Using
    End Function

    ' The first visible window whose name matches the pattern (waits up to 30 s).
    Private Shared Function Find(pattern As String) As String
        For i = 1 To 60
            Dim w = Xdo("search --onlyvisible --name """ & pattern & """")
            If w <> "" Then Return w.Split(ControlChars.Lf)(0)
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(pattern)
    End Function

    ' itax.net names the client; press Browse, take the file the dialog offers (once its name box
    ' shows it), then press Generate. Returns the program's exit code.
    Private Function Run(code As String) As Integer
        File.WriteAllText(Path.Combine(Data, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), Data & vbLf)
        Dim prog = Task.Run(Function() RunProgram("ZALVERIX1.exe", 120))
        Dim form = Find("^ZALVERIX-1$")
        Xdo("mousemove --window " & form & " 461 25 click 1")
        Dim dialog = Find("^Save As$")
        Find("_ZALVERIX1\.xml$")
        Xdo("key --window " & dialog & " Return")
        While Xdo("search --onlyvisible --name ""^Save As$""") <> ""
            Thread.Sleep(200)
        End While
        Xdo("mousemove --window " & form & " 394 57 click 1")
        Return prog.Result
    End Function

    ' The Digest the stand-in gave must be the Base64 SHA-256 of the file as it was with Digest "-".
    Private Shared Sub AssertDigest(xml As String, open As String, close As String)
        Dim text = File.ReadAllText(xml)
        Dim a = text.IndexOf(open) + open.Length
        Dim d = text.Substring(a, text.IndexOf(close, a) - a)
        Dim before = System.Text.Encoding.UTF8.GetBytes(text.Replace(open & d & close, open & "-" & close))
        Assert.Equal(Convert.ToBase64String(SHA256.Create().ComputeHash(before)), d)
    End Sub

    <Fact>
    Public Sub Generates2020ReturnWithNewHeaderBlocksCappedDeductionsAndDigest()
        Dim xml = Path.Combine(Data, "xml", "2020-21", "AAAPL1234C_ZALVERIX1.xml")
        Assert.Equal(0, Run("Z1012020-21"))
        Assert.Equal({xml}, Directory.GetFiles(Path.GetDirectoryName(xml)))
        Dim t = File.ReadAllText(xml)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""UTF-8""?><ns3:ZALVERIX ", t)
        XDocument.Load(xml)
        For Each s In {"<TotalAllwncExemptUs10>24000</TotalAllwncExemptUs10>", "<OthSrcNatureDesc>FAP</OthSrcNatureDesc>",
                       "<DeductionUs57iia>10000</DeductionUs57iia>", "<EligibleAmountDedTotal>175000</EligibleAmountDedTotal>",
                       "<ExemptIncAgriOthUs10Total>3000</ExemptIncAgriOthUs10Total>", "<BankAccountNo>112233445566</BankAccountNo>",
                       "<BankName>JAMMU &amp; KASHMIR BANK</BankName>"}
            Assert.Contains(s, t)
        Next
        ' VI-A capped to fig_ded 160000: 80C 150000 stays, 80D 25000 becomes 10000 (the Usr block keeps it).
        Dim via = t.Substring(t.IndexOf("<DeductUndChapVIA>"))
        Assert.Contains("<Section80D>10000</Section80D>", via.Substring(0, via.IndexOf("</DeductUndChapVIA>")))
        AssertDigest(xml, "<Digest>", "</Digest>")
    End Sub

    <Fact>
    Public Sub Generates2016ReturnWithOldHeaderScheduleAlTcs80gAndDigest()
        Dim xml = Path.Combine(Data, "xml", "2016-17", "BBBPM5678D_ZALVERIX1.xml")
        Assert.Equal(0, Run("Z1022016-17"))
        Assert.Equal({xml}, Directory.GetFiles(Path.GetDirectoryName(xml)))
        Dim t = File.ReadAllText(xml)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no""?>" & Environment.NewLine & "<ITRETURN:ZALVERIX ", t)
        XDocument.Load(xml)
        For Each s In {"<ZALVERIXForm:TaxStatus>TP</ZALVERIXForm:TaxStatus>", "<ZALVERIXForm:TotalImmovablMovablAssets>2540000</ZALVERIXForm:TotalImmovablMovablAssets>",
                       "<ZALVERIXForm:LiabilityInRelatAssets>900000</ZALVERIXForm:LiabilityInRelatAssets>", "<ZALVERIXForm:TotalSchTCS>875</ZALVERIXForm:TotalSchTCS>",
                       "<ZALVERIXForm:DoneePAN>AAAGC1234R</ZALVERIXForm:DoneePAN>", "<ZALVERIXForm:TotalDonationsUs80G>10000</ZALVERIXForm:TotalDonationsUs80G>"}
            Assert.Contains(s, t)
        Next
        AssertDigest(xml, "<ZALVERIXForm:Digest>", "</ZALVERIXForm:Digest>")
    End Sub

    <Fact>
    Public Sub ClientWithoutStateGetsTheStateMessage()
        Dim prog = Task.Run(Function() Run("Z1032020-21"))
        Xdo("key --window " & Find("^XML Generator Error :- ZALVERIX-1$") & " Return")
        Assert.NotEqual(-1, prog.Result) ' ends after OK (End: 0, or 255 when Mono faults at shutdown)
        Assert.Empty(Directory.GetFiles(Data, "*.xml", SearchOption.AllDirectories))
    End Sub
End Class

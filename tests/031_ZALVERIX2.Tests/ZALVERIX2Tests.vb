Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports Xunit

' ZALVERIX2.exe (ITR-2 generator) takes no arguments: each test starts it as a user would and works its
' forms with xdotool (under Mono every control's X window is named after its text).
' Clients of sample/Data/MDATempN.mdb.d/031.sql: Z2012016-17 (CCCPZ2016E), Z2022013-14 (DDDPZ2013F), and
' Z2112014-15, Z2112016-17 (copies of Z2012016-17 without a ret_cgain row).
Public Class ZALVERIX2Tests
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
            If w <> "" Then Thread.Sleep(500) : Return w.Split(ControlChars.Lf)(0)
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(pattern)
    End Function

    ' Clicks the control that shows this text (the form is scaled to the font, so no fixed offsets).
    Private Shared Sub Press(text As String)
        Xdo("mousemove --window " & Find("^" & text & "$") & " 5 5 click 1")
    End Sub

    ' itax.net names the client; Browse, take the file the dialog offers, then the given buttons in
    ' turn (e.g. Generate, then No in the upload dialog). Returns the exit code.
    Private Function Run(code As String, ParamArray buttons() As String) As Integer
        File.WriteAllText(Path.Combine(Data, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), Data & vbLf)
        Dim prog = Tasks.Task.Run(Function() RunProgram("ZALVERIX2.exe", 120))
        Find("^ZALVERIX-2$")
        Press("Browse")
        Dim dialog = Find("^Save As$")
        Find("_ZALVERIX2\.xml$")
        Xdo("key --window " & dialog & " Return")
        While Xdo("search --onlyvisible --name ""^Save As$""") <> ""
            Thread.Sleep(200)
        End While
        For Each b In buttons
            Press(b)
        Next
        Return prog.Result
    End Function

    ' Runs SQL on the sample database (statements given on stdin).
    Private Shared Sub Sql(command As String)
        Using p = Process.Start(New ProcessStartInfo("sqlite3", """" & Path.Combine(Install, "Data", "MDATempN.mdb") & """") With {.UseShellExecute = False, .RedirectStandardInput = True})
            p.StandardInput.Write(command)
            p.StandardInput.Close()
            p.WaitForExit()
        End Using
    End Sub

    Private Shared Function Table1(code As String) As String
        Using p = Process.Start(New ProcessStartInfo("sqlite3", Path.Combine(Install, "Data", "MDATempN.mdb") & " ""select filename from Table1 where code = '" & code & "'""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    <Fact>
    Public Sub Generates2016ReturnWithSchedulesNotesDigestAndTable1Row()
        Dim xml = Path.Combine(Data, "xml", "2016-17", "CCCPZ2016E_ZALVERIX2.xml")
        Assert.Equal(0, Run("Z2012016-17", "Generate", "No"))
        Assert.Equal({xml}, Directory.GetFiles(Path.GetDirectoryName(xml)))
        Dim t = File.ReadAllText(xml)
        XDocument.Load(xml)
        For Each s In {"<ZALVERIXForm:ScheduleOS >", "<ZALVERIXForm:OtherSourceDesc>Interest on income tax refund</ZALVERIXForm:OtherSourceDesc>",
                       "<ZALVERIXForm:SecXIIOth>1200</ZALVERIXForm:SecXIIOth>", "<ZALVERIXForm:ScheduleHP >", "<ZALVERIXForm:ifLetOut>Y</ZALVERIXForm:ifLetOut>",
                       "<ZALVERIXForm:CapgainonAssets>55000</ZALVERIXForm:CapgainonAssets>", "<ZALVERIXForm:ScheduleFsiAy2014>",
                       "<ZALVERIXForm:TotalImmovablMovablAssets>2540000</ZALVERIXForm:TotalImmovablMovablAssets>",
                       "<ZALVERIXForm:BankAccountNo>50100012345678</ZALVERIXForm:BankAccountNo>", "Notes: Interest certificates kept on file-->"}
            Assert.Contains(s, t)
        Next
        ' The Digest the stand-in gave must be the Base64 SHA-256 of the file as it was with Digest "-".
        Dim d = t.Substring(t.IndexOf("<ZALVERIXForm:Digest>") + 21, 44)
        Dim before = Text.Encoding.UTF8.GetBytes(t.Replace(">" & d & "<", ">-<"))
        Assert.Equal(Convert.ToBase64String(SHA256.Create().ComputeHash(before)), d)
        Assert.Equal(xml, Table1("Z2012016-17"))
    End Sub

    ' A TCS entry keeps its collector block whole; a bank name with "&" stays well-formed XML.
    <Fact>
    Public Sub Generates2016ReturnWithTcsAndAmpersandInBankName()
        Sql("insert into ret_taxes (code, d_type, tan, name_bank, bank_amt, last_amt) values ('Z2012016-17', 'TCS', 'MUMT12345A', 'Motor Dealers', '1500', '1500');" &
            "update ret_dep1 set fig_2 = 'HDFC BANK & CO' where code = 'Z2012016-17' and d_type = 'NEWBA';")
        Try
            Dim xml = Path.Combine(Data, "xml", "2016-17", "CCCPZ2016E_ZALVERIX2.xml")
            Assert.Equal(0, Run("Z2012016-17", "Generate", "No"))
            Dim t = XDocument.Load(xml).ToString()
            Assert.Contains("<ZALVERIXForm:TAN>MUMT12345A</ZALVERIXForm:TAN>", t)
            Assert.Contains("<ZALVERIXForm:BankName>HDFC BANK &amp; CO</ZALVERIXForm:BankName>", t)
        Finally
            Sql("delete from ret_taxes where code = 'Z2012016-17' and d_type = 'TCS';" &
                "update ret_dep1 set fig_2 = 'HDFC BANK' where code = 'Z2012016-17' and d_type = 'NEWBA';")
        End Try
    End Sub

    ' Three 80GA donees and one 80GB donee each get their own donee id.
    <Fact>
    Public Sub Generates2016ReturnWithThree80GADoneesAndAn80GBDonee()
        Sql("insert into ret_dep1 (code, d_type, name, fig_1, fig_2, fig_12, ""add"", city, state, pin) values " &
            "('Z2012016-17', '80GA', 'Relief Fund A', '1000', '1000', 'AAATA1111A', '1 Road', 'MUMBAI', 'MAHARASHTRA', '400001'), ('Z2012016-17', '80GA', 'Relief Fund B', '2000', '2000', 'AAATB2222B', '2 Road', 'MUMBAI', 'MAHARASHTRA', '400001'), " &
            "('Z2012016-17', '80GA', 'Relief Fund C', '3000', '3000', 'AAATC3333C', '3 Road', 'MUMBAI', 'MAHARASHTRA', '400001'), ('Z2012016-17', '80GB', 'Temple Trust', '4000', '2000', 'AAATD4444D', '4 Road', 'PUNE', 'MAHARASHTRA', '411001');")
        Try
            Dim xml = Path.Combine(Data, "xml", "2016-17", "CCCPZ2016E_ZALVERIX2.xml")
            Assert.Equal(0, Run("Z2012016-17", "Generate", "No"))
            Dim t = XDocument.Load(xml).ToString()
            Assert.Contains("<ZALVERIXForm:DoneeWithPanName>Relief Fund C</ZALVERIXForm:DoneeWithPanName>", t)
            Assert.Contains("<ZALVERIXForm:DoneeWithPanName>Temple Trust</ZALVERIXForm:DoneeWithPanName>", t)
        Finally
            Sql("delete from ret_dep1 where code = 'Z2012016-17' and d_type in ('80GA', '80GB');")
        End Try
    End Sub

    ' AY 2013-14: the 2013 header, ScheduleCGFor23 and the FSI of the data set, no digest.
    <Fact>
    Public Sub Generates2013ReturnWithOldHeaderCapitalGainsAndFsiWithoutDigest()
        Dim xml = Path.Combine(Data, "xml", "2013-14", "DDDPZ2013F_ZALVERIX2.xml")
        Assert.Equal(0, Run("Z2022013-14", "Generate", "No"))
        Dim t = File.ReadAllText(xml)
        XDocument.Load(xml)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""ISO-8859-1"" ?>" & Environment.NewLine & "<ITRETURN:ZALVERIX xsi:schemaLocation=""http://incometaxindiaefiling.gov.in/main ZALVERIXMain13.xsd""", t)
        For Each s In {"<ZALVERIXForm:ScheduleCGFor23 >", "<ZALVERIXForm:BalCG>30000</ZALVERIXForm:BalCG>", "<ZALVERIXForm:TotScheduleCGFor23>30000</ZALVERIXForm:TotScheduleCGFor23>",
                       "<ZALVERIXForm:ZALVERIXScheduleFSI >", "<ZALVERIXForm:IncOthSrc>1500</ZALVERIXForm:IncOthSrc>", "<ZALVERIXForm:OthersGrossDtls>"}
            Assert.Contains(s, t)
        Next
        Assert.DoesNotContain("Digest", t)
        Assert.False(File.Exists(xml & "_Dup"))
    End Sub

    ' Z2112014-15 and Z2112016-17 have no ret_cgain row: each return is written, with a capital gain total of 0.
    <Fact>
    Public Sub GeneratesReturnsWithoutACapitalGainRow()
        For Each ay In {"2014-15", "2016-17"}
            Assert.Equal(0, Run("Z211" & ay, "Generate", "No"))
            Dim xml = XDocument.Load(Path.Combine(Data, "xml", ay, "CCCPZ2016E_ZALVERIX2.xml"))
            Assert.Equal("0", xml.Descendants().Single(Function(e) e.Name.LocalName = "TotScheduleCGFor23").Value)
        Next
    End Sub

    ' Yes, then Without DSC: pjtonline1.exe is started with the login of the assessee and the file.
    ' Form2 shows its buttons only after its Activated event, which Mono raises through a window
    ' manager: the test runs one (Debian's evilwm) while the dialog is up.
    <Fact>
    Public Sub UploadWithoutDscStartsTheUploaderWithTheLoginAndFile()
        Dim xml = Path.Combine(Data, "xml", "2016-17", "CCCPZ2016E_ZALVERIX2.xml")
        Dim before = Uploaders()
        Dim wm = Process.Start(New ProcessStartInfo("evilwm") With {.UseShellExecute = False, .RedirectStandardError = True})
        Try
            Assert.Equal(0, Run("Z2012016-17", "Generate", "Yes", "Without DSC"))
        Finally
            wm.Kill()
        End Try
        Dim args As String = Nothing
        For i = 1 To 20
            args = Uploaders().Except(before).Select(Function(p) File.ReadAllText("/proc/" & p & "/cmdline").Replace(vbNullChar, " ")).FirstOrDefault()
            If args IsNot Nothing Then Exit For
            Thread.Sleep(500)
        Next
        For Each p In Uploaders().Except(before)
            Process.GetProcessById(p).Kill()
        Next
        Assert.Contains("ItaxMainLogin.aspx?U=CCCPZ2016E#P=PassHASSH16#D=15/06/1980#AY=2016#", args)
        Assert.Contains("#FType=ZALVERIX-2#Audit_44AB=N#DSC=N#", args)
        Assert.Contains("#FP=" & xml & "#", args)
    End Sub

    Private Shared Function Uploaders() As List(Of Integer)
        Return Directory.GetDirectories("/proc").Select(Function(d) Path.GetFileName(d)).Where(Function(n) n.All(AddressOf Char.IsDigit)).
            Where(Function(n)
                      Try
                          Return File.ReadAllText("/proc/" & n & "/cmdline").Contains("pjtonline1.exe")
                      Catch
                          Return False
                      End Try
                  End Function).Select(Function(n) CInt(n)).ToList()
    End Function
End Class

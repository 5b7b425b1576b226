Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

' ZALVERIX7.exe (ITR-7 generator) on the sample MDATempN.mdb (clients Z7T2018-19, Z7T2019-20, Z7T2021-22 and the copies Z7P2019-20, Z7Q2021-22, Z7R2019-20, Z7R2021-22, Z7S2018-19, Z7U2018-19, Z7V2013-14, Z7W2021-22):
' the form is worked with xdotool as a user would (Browse, Save As, Generate, the upload dialog Form2).
Public Class ZALVERIX7Tests
    Private Shared Function Xdo(ParamArray a() As String) As String
        Dim psi As New ProcessStartInfo("xdotool", String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
        End Using
    End Function

    Private Shared Function Win(title As String) As String
        For i = 1 To 120
            Dim w = Xdo("search", "--name", "'^" & title & "$'")
            If w IsNot Nothing Then Thread.Sleep(1000) : Return w
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(title)
    End Function

    ' Clicks the control whose window has this text (the form is scaled to the font, so no fixed offsets).
    Private Shared Sub Press(text As String)
        Xdo("mousemove", "--window", Win(text), "5", "5", "click", "1")
    End Sub

    ' Runs the program for the client code, Browse (a typed path or the proposed one), Generate, then in
    ' Form2 clicks No, or Yes and the given button (With DSC / Without DSC). Returns the exit code.
    Private Shared Function Generate(code As String, typed As String, Optional xmlDir As String = "", Optional upload As String = "", Optional reply As String = "JALRIVIA iTAX eReturn Confirmation") As Integer
        Dim dir = NewFolder()
        File.WriteAllText(Path.Combine(dir, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), dir & vbCrLf)
        ' Settings.ini is shared (other tests rewrite it): [DBTYPE] XML and the installed [MDA] Browser are set, the other keys stay.
        Dim ini = Path.Combine(Install, "Settings.ini")
        Dim lines = File.ReadAllLines(ini).Where(Function(l) Not l.StartsWith("XML=") AndAlso Not l.StartsWith("Browser=")).ToList()
        If Not lines.Contains("[MDA]") Then lines.Add("[MDA]")
        lines.Insert(lines.IndexOf("[MDA]") + 1, "Browser=browser.sh")
        If Not lines.Contains("[DBTYPE]") Then lines.Add("[DBTYPE]")
        lines.Insert(lines.IndexOf("[DBTYPE]") + 1, "XML=" & xmlDir)
        File.WriteAllLines(ini, lines)
        Dim run = Tasks.Task.Run(Function() RunProgram("ZALVERIX7.exe", 120))
        Win("ZALVERIX-7")
        Press("Browse")
        Dim d = Win("Save As")
        If typed <> "" Then Xdo("type", "--window", d, typed)
        Xdo("key", "--window", d, "Return")
        Thread.Sleep(1000)
        Press("Generate")
        Win(reply)
        If reply <> "JALRIVIA iTAX eReturn Confirmation" Then
            Press("OK")
        ElseIf upload = "" Then
            Press("No")
        Else
            Press("Yes")
            Press(upload)
        End If
        Return run.Result
    End Function

    Private Shared Function Table1(code As String) As String
        Dim psi As New ProcessStartInfo("sqlite3", Path.Combine(Install, "Data", "MDATempN.mdb") & " ""select filename from Table1 where code = '" & code & "'""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    <Theory>
    <InlineData("Z7T2018-19", "AAATZ7001A")>
    <InlineData("Z7T2019-20", "AAATZ7002B")>
    Public Sub GeneratesTheXmlReturnWithDigestAndOneTable1Row(code As String, pan As String)
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate(code, xml))
        Dim text = File.ReadAllText(xml)
        Assert.DoesNotContain("ADODB", text)
        Assert.StartsWith("<ITRETURN:ZALVERIX ", text.Split({vbLf}, StringSplitOptions.None)(1))
        Dim x = XDocument.Parse(text)
        Dim cm As XNamespace = "http://incometaxindiaefiling.gov.in/Corpmaster"
        Assert.Equal("ZALVERIX7", x.Root.Elements().Single().Name.LocalName)
        Assert.Equal(pan, x.Descendants(cm + "PAN").First().Value)
        Dim digest = x.Descendants(cm + "Digest").Single().Value
        Assert.NotEqual("-", digest)
        Assert.NotEqual("", digest)
        Assert.False(File.Exists(xml & "_Dup"))
        Assert.Equal(xml, Table1(code))
    End Sub

    ' From AY 2021-22 Browse makes the client folder under the XML folder and proposes the PAN's .json;
    ' Generate writes the JSON return there.
    <Fact>
    Public Sub BrowseAndGenerateWriteTheAy2021JsonReturn()
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Generate("Z7T2021-22", "", xmlDir))
        Dim json = Path.Combine(xmlDir, "2021-22", "AAATZ7003C_ZALVERIX7.json")
        Assert.Equal(json, Table1("Z7T2021-22"))
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), Xml.XmlDictionaryReaderQuotas.Max)
            Dim x = XElement.Load(r)
            Dim z = x.Element("ZALVERIX").Element("ZALVERIX7")
            Assert.Equal("AAATZ7003C", z.Element("PartA_GEN1").Element("OrgFirmInfo").Element("PAN").Value)
            Assert.Equal("139-4A", z.Element("PartA_GEN1").Element("FilingStatus").Element("ReturnFileSec").Element("ReturnFurnishedSec").Value)
            Assert.Equal("50000", z.Element("PartB_TI").Element("VoluntaryContributions").Element("TotIncFromVC").Value)
        End Using
    End Sub

    ' Z7P2019-20: business profits in paise (150000.10 + 25000.20 = 175000.30) and a ret_pgbp row without a
    ' PGBP_FI row (no salary/interest split).
    <Fact>
    Public Sub GeneratesTheAy2019XmlReturnWithBusinessProfitsInPaiseAndNoPgbpFiRow()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("Z7P2019-20", xml))
        Dim cm As XNamespace = "http://incometaxindiaefiling.gov.in/Corpmaster"
        Assert.Equal("150000.1", XDocument.Load(xml).Descendants(cm + "ProfGainNoSpecBus").Single().Value)
    End Sub

    ' Z7R2019-20: no T_F_2014 (exemption) row, an empty self-assessment line without BSR code before the advance
    ' tax, and foreign income from "Trinidad & Tobago".
    <Fact>
    Public Sub GeneratesTheAy2019XmlReturnWithoutExemptionRowWithAPaymentAfterAnEmptyLineAndAnAmpersandCountry()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("Z7R2019-20", xml))
        Dim x = XDocument.Load(xml)
        Dim cm As XNamespace = "http://incometaxindiaefiling.gov.in/Corpmaster"
        Assert.Equal("0510309", x.Descendants(cm + "TaxPayment").Single().Element(cm + "BSRCode").Value)
        Assert.Equal({"Trinidad & Tobago", "Trinidad & Tobago"}, x.Descendants(cm + "CountryName").Select(Function(e) e.Value).ToArray())
    End Sub

    ' Z7S2018-19: income at a special rate (30%) whose section is not filled in.
    <Fact>
    Public Sub GeneratesTheAy2018XmlReturnWithTheSpecialRateIncomeTotal()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("Z7S2018-19", xml))
        Dim cm As XNamespace = "http://incometaxindiaefiling.gov.in/Corpmaster"
        Dim si = XDocument.Load(xml).Descendants(cm + "ScheduleSI").Single()
        Assert.Equal("10000", si.Element(cm + "TotSplRateInc").Value)
        Assert.Equal("3000", si.Element(cm + "TotSplRateIncTax").Value)
    End Sub

    ' Z7Q2021-22: quotes in the trust's, the auditor's and the verifier's names and in the street, a backslash in
    ' the audit firm's name, and a phone number without STD code.
    <Fact>
    Public Sub WritesTheAy2021JsonReturnWithQuotedNamesAndAPhoneWithoutStdCode()
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Generate("Z7Q2021-22", "", xmlDir))
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(Path.Combine(xmlDir, "2021-22", "AAATZ7005E_ZALVERIX7.json")), Xml.XmlDictionaryReaderQuotas.Max)
            Dim z = XElement.Load(r).Element("ZALVERIX").Element("ZALVERIX7")
            Dim org = z.Element("PartA_GEN1").Element("OrgFirmInfo")
            Assert.Equal("Shri ""Amrit"" Jal Nyas", org.Element("AssesseeName").Element("SurNameOrOrgName").Value)
            Assert.Equal("Lake ""Upper"" Road", org.Element("Address").Element("RoadOrStreet").Value)
            Assert.Equal("2555123", org.Element("Address").Element("Phone").Element("PhoneNo").Value)
            Dim audit = z.Element("PartA_GEN2").Element("AuditDetails")
            Assert.Equal("K ""Raj"" Shah", audit.Element("AuditorName").Value)
            Assert.Equal("Shah \ Co", audit.Element("AudFrmName").Value)
            Assert.Equal("A ""Anil"" Jain", z.Element("Verification").Element("Declaration").Element("AssesseeVerName").Value)
        End Using
    End Sub

    ' Z7R2021-22: a property-sale TDS row with tax deducted and one with only a brought-forward amount.
    <Fact>
    Public Sub WritesTheBroughtForwardOnlyPropertySaleTdsRowIntoScheduleTds3()
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Generate("Z7R2021-22", "", xmlDir))
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(Path.Combine(xmlDir, "2021-22", "AAATZ7006F_ZALVERIX7.json")), Xml.XmlDictionaryReaderQuotas.Max)
            Dim tds3 = XElement.Load(r).Element("ZALVERIX").Element("ZALVERIX7").Element("ScheduleTDS3")
            Dim rows = tds3.Element("TDS3onOthThanSalDtls").Elements().ToList()
            Assert.Equal(2, rows.Count)
            Assert.Equal("1500", rows(1).Element("BroughtFwdTDSAmt").Value)
            Assert.Equal("3500", tds3.Element("TotalTDS3OnOthThanSal").Value)
        End Using
    End Sub

    ' Z7R2021-22: a SCHJJSON row (Schedule J balances) without total investment or maturity amount.
    <Fact>
    Public Sub WritesScheduleJOfASchjjsonRowWithoutInvestmentTotals()
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Generate("Z7R2021-22", "", xmlDir))
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(Path.Combine(xmlDir, "2021-22", "AAATZ7006F_ZALVERIX7.json")), Xml.XmlDictionaryReaderQuotas.Max)
            Assert.Equal("0", XElement.Load(r).Element("ZALVERIX").Element("ZALVERIX7").Element("ZALVERIXScheduleJ").Element("BalanceCorpusFund").Value)
        End Using
    End Sub

    ' Z7U2018-19: an AY 2018-19 trust without a MATT row (no surcharge or cess on deemed income).
    <Fact>
    Public Sub GeneratesTheAy2018XmlReturnWithoutAMattRow()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("Z7U2018-19", xml))
        Dim cm As XNamespace = "http://incometaxindiaefiling.gov.in/Corpmaster"
        Assert.Equal("AAATZ7008H", XDocument.Load(xml).Descendants(cm + "PAN").First().Value)
    End Sub

    ' Z7V2013-14: an AY 2013-14 trust whose tax on deemed income is the MAT tax 7000 with surcharge 100 and cess 50.
    <Fact>
    Public Sub GeneratesTheAy2013XmlReturnWithTheMatTaxInTheTotalTaxOnDeemedIncome()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("Z7V2013-14", xml))
        Assert.Contains(":TotalTaxSec115JB>7150</", File.ReadAllText(xml))
    End Sub

    ' Z7W2021-22: a copy of Z7T2021-22 whose address has no state: the JSON writer asks for it and ends.
    <Fact>
    Public Sub AJsonReturnWithoutTheStateGetsTheStateMessage()
        Dim xmlDir = NewFolder()
        Assert.NotEqual(-1, Generate("Z7W2021-22", "", xmlDir, , "JSON Generator Error :- ZALVERIX-1")) ' ends after OK (End: 0, or 255 when Mono faults at shutdown)
    End Sub

    ' Yes, then With DSC (Y) or Without DSC (N): pjtonline1.exe serves the login page and the browser opens it;
    ' the page logs in to the portal stand-in (web.config's 127.0.0.1:8010) with the assessee's PAN, password
    ' and date of birth, which the portal accepts (303). Form2 shows the two buttons only after its Activated
    ' event, which Mono raises through a window manager: the test runs one (Debian's evilwm).
    <Theory>
    <InlineData("With DSC", "Y")>
    <InlineData("Without DSC", "N")>
    Public Sub UploadOpensTheLoginPageThatLogsTheAssesseeIn(button As String, dsc As String)
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Dim before = Uploaders(), log = ""
        Dim portal = Process.Start(New ProcessStartInfo("python3", Path.Combine(Install, "..", "stubs", "portal", "portal.py")) With {.UseShellExecute = False, .RedirectStandardError = True})
        AddHandler portal.ErrorDataReceived, Sub(s, e) log &= e.Data & vbLf
        portal.BeginErrorReadLine()
        Dim wm = Process.Start(New ProcessStartInfo("evilwm") With {.UseShellExecute = False, .RedirectStandardError = True})
        Dim args = ""
        Try
            Assert.Equal(0, Generate("Z7T2018-19", xml, "", button))
            For i = 1 To 120
                If log.Contains("/e-Filing/UserLogin/Login HTTP/1.0"" 303") Then Exit For
                Thread.Sleep(500)
            Next
        Finally
            For Each p In Uploaders().Except(before)
                args &= File.ReadAllText("/proc/" & p & "/cmdline")
                Process.GetProcessById(p).Kill()
            Next
            wm.Kill()
            portal.Kill()
        End Try
        Assert.Contains("/e-Filing/UserLogin/Login HTTP/1.0"" 303", log)
        Assert.Contains("#FType=ZALVERIX-7#Audit_44AB=N#DSC=" & dsc & "#", args)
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

Imports System.IO
Imports System.Runtime.Serialization.Json
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Threading.Tasks
Imports Xunit

' ZALVERIX3JSON.exe takes no arguments: each test starts it as a user would and works its form with
' xdotool (under Mono every control's X window is named after its text). After Generate the program
' shows the upload form Form1, whose WebBrowser has no engine under Mono: the test ends the program there.
' Clients of sample/Data/MDATempN.mdb.d/033.sql: Z3012019-20 (CCCPN3301K, ITR-2 XML), Z3022016-17
' (DDDPV3302L, ITR-3 XML), Z3032024-25 (EEEPR3303M, ITR-2 JSON), Z3042025-26 (FFFPS3304N, ITR-2 JSON), and the
' same four without capital gains: Z3112019-20, Z3122016-17, Z3132024-25, Z3142025-26.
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

    ' The first visible window whose name matches the pattern (waits up to 90 s).
    Private Shared Function Find(pattern As String) As String
        For i = 1 To 180
            Dim w = Xdo("search --onlyvisible --name """ & pattern & """")
            If w <> "" Then Return w.Split(ControlChars.Lf)(0)
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(pattern)
    End Function

    ' itax.net names the client; Browse, take the offered file, Generate; once the upload form is up,
    ' end the program. Returns the file written (the only file in the AY folder).
    Private Function Run(code As String, title As String) As String
        File.WriteAllText(Path.Combine(Data, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), Data & vbLf)
        Dim prog = Task.Run(Function() RunProgram("ZALVERIX3JSON.exe", 180))
        Dim form = Find("^" & title & "$")
        Xdo("mousemove --window " & form & " 461 25 click 1")
        Dim dialog = Find("^Save As$")
        Xdo("key --window " & dialog & " Return")
        While Xdo("search --onlyvisible --name ""^Save As$""") <> ""
            Thread.Sleep(200)
        End While
        Xdo("mousemove --window " & form & " 394 57 click 1")
        Find("^JALRIVIA ZALVERIX Uploading$")
        ' The program Mono runs for this test (a child of the test process; its windows carry no pid).
        For Each d In Directory.GetDirectories("/proc")
            Try
                Dim stat = File.ReadAllText(d & "/stat")
                If stat.Substring(stat.LastIndexOf(")"c) + 2).Split(" "c)(1) = Process.GetCurrentProcess().Id.ToString() AndAlso
                   File.ReadAllText(d & "/cmdline").Contains("ZALVERIX3JSON.exe") Then Process.GetProcessById(CInt(Path.GetFileName(d))).Kill()
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            End Try
        Next
        prog.Wait()
        Dim files = Directory.GetFiles(Path.Combine(Data, "xml", code.Substring(code.Length - 7)))
        Assert.Single(files)
        Return files(0)
    End Function

    ' The digest the stand-in gave must be the Base64 SHA-256 of the file as it was with "-".
    Private Shared Sub AssertDigest(file As String, open As String, close As String)
        Dim text = IO.File.ReadAllText(file)
        Dim a = text.IndexOf(open) + open.Length
        Dim d = text.Substring(a, text.IndexOf(close, a) - a)
        Dim before = System.Text.Encoding.UTF8.GetBytes(text.Replace(open & d & close, open & "-" & close))
        Assert.Equal(Convert.ToBase64String(SHA256.Create().ComputeHash(before)), d)
    End Sub

    ' The tags in the order given, each found after the one before.
    Private Shared Sub AssertInOrder(text As String, ParamArray tags() As String)
        Dim at = 0
        For Each t In tags
            Dim i = text.IndexOf(t, at)
            Assert.True(i >= 0, t)
            at = i
        Next
    End Sub

    Private Shared Function Table1(code As String) As String
        Using p = Process.Start(New ProcessStartInfo("sqlite3", """" & Path.Combine(Install, "Data", "MDATempN.mdb") & """ ""select filename from table1 where code = '" & code & "'""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Trim()
        End Using
    End Function

    ' Runs SQL on the sample database (statements given on stdin).
    Private Shared Sub Sql(command As String)
        Using p = Process.Start(New ProcessStartInfo("sqlite3", """" & Path.Combine(Install, "Data", "MDATempN.mdb") & """") With {.UseShellExecute = False, .RedirectStandardInput = True})
            p.StandardInput.Write(command)
            p.StandardInput.Close()
            p.WaitForExit()
        End Using
    End Sub

    <Fact>
    Public Sub Generates2019Itr2XmlWithSalaryHouseDigestAndTable1Row()
        Dim xml = Run("Z3012019-20", "ZALVERIX-2")
        Assert.Equal("CCCPN3301K_ZALVERIX2.xml", Path.GetFileName(xml))
        Dim t = File.ReadAllText(xml)
        XDocument.Load(xml)
        Assert.StartsWith("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""no"" ?>" & Environment.NewLine & "<ITRETURN:ZALVERIX ", t)
        AssertInOrder(t, "<ZALVERIX2FORM:ZALVERIX2>", "<ZALVERIXForm:PartA_GEN1>", "<ZALVERIXForm:ScheduleS >", "<ZALVERIXForm:ScheduleHP >",
                      "<ZALVERIXForm:ScheduleCGFor23>", "<ZALVERIXForm:ScheduleOS >", "<ZALVERIXForm:ScheduleVIA >", "<ZALVERIXForm:ScheduleAMT>",
                      "<ZALVERIXForm:ScheduleSI >", "<ZALVERIXForm:PartB-TI >", "<ZALVERIXForm:PartB_TTI >", "<ZALVERIXForm:Verification >")
        For Each s In {"<ZALVERIXForm:TANofEmployer>BLRK01234A</ZALVERIXForm:TANofEmployer>", "<ZALVERIXForm:TotalGrossSalary>960000</ZALVERIXForm:TotalGrossSalary>",
                       "<ZALVERIXForm:NameofTenant>Meera Rao</ZALVERIXForm:NameofTenant>", "<ZALVERIXForm:IncomeOfHP>70000</ZALVERIXForm:IncomeOfHP>"}
            Assert.Contains(s, t)
        Next
        AssertDigest(xml, "<ZALVERIXForm:Digest>", "</ZALVERIXForm:Digest>")
        Assert.Equal(xml, Table1("Z3012019-20"))
    End Sub

    <Fact>
    Public Sub Generates2016Itr3XmlWithDigest()
        Dim xml = Run("Z3022016-17", "ZALVERIX-3")
        Dim t = File.ReadAllText(xml)
        XDocument.Load(xml)
        AssertInOrder(t, "<ITRETURN:ZALVERIX ", "<ZALVERIX3FORM:ZALVERIX3>", "<ZALVERIXForm:PartB-TI >", "<ZALVERIXForm:ScheduleS >", "<ZALVERIXForm:ScheduleHP >", "</ZALVERIX3FORM:ZALVERIX3>")
        For Each s In {"<ZALVERIXForm:PANofEmployer>TVMT05678B</ZALVERIXForm:PANofEmployer>", "<ZALVERIXForm:AddrDetail>8 Green Park</ZALVERIXForm:AddrDetail>",
                       "<ZALVERIXForm:IncomeOfHP>-150000</ZALVERIXForm:IncomeOfHP>"}
            Assert.Contains(s, t)
        Next
        AssertDigest(xml, "<ZALVERIXForm:Digest>", "</ZALVERIXForm:Digest>")
    End Sub

    <Fact>
    Public Sub Generates2024Itr2JsonThatParsesWithDigest()
        Dim json = Run("Z3032024-25", "ZALVERIX-2")
        Assert.Equal("EEEPR3303M_ZALVERIX2.json", Path.GetFileName(json))
        Dim doc As XDocument
        Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
            doc = XDocument.Load(r)
        End Using
        Dim ret = doc.Root.Element("ZALVERIX").Element("ZALVERIX2")
        Assert.Equal("60000", ret.Element("AllwncExemptUs10").Descendants("SalOthAmount").Single().Value)
        ' The client has no MATC row of the year; the reader would take an unquoted 2024-25 for a number.
        Assert.Equal("string", ret.Element("ScheduleAMTC").Element("CurrAssYr").Attribute("type").Value)
        For Each k In {"ScheduleCGFor23", "ScheduleOS", "ScheduleAMT", "ScheduleSI", "PartB-TI"}
            Assert.NotNull(ret.Elements().SingleOrDefault(Function(e) e.Attribute("item")?.Value = k OrElse e.Name.LocalName = k))
        Next
        AssertDigest(json, """Digest"":""", """")
    End Sub

    <Fact>
    Public Sub AnAllowanceNamedWithAnAmpersandStaysValidXml()
        Sql("insert into efile (code, type, txt1, txt2, txt3, txt4, txt5) values ('Z3012019-20', 'SCHS_2018', 'OTH', 'Uniform & conveyance', '12000', '', 'MAllow');")
        Try
            Dim xml = Run("Z3012019-20", "ZALVERIX-2")
            Assert.Contains("Uniform &amp; conveyance", File.ReadAllText(xml))
            XDocument.Load(xml)
        Finally
            Sql("delete from efile where code = 'Z3012019-20' and type = 'SCHS_2018' and txt1 = 'OTH';")
        End Try
    End Sub

    <Fact>
    Public Sub ABankNamedWithAnAmpersandStaysValidXml()
        Sql("insert into ret_dep1 (code, d_type, descr, fig_1, fig_2, fig_3) values ('Z3012019-20', 'NEWBA', 'YES', 'JAKA0CITY01', 'Jammu & Kashmir Bank', '0123456789');")
        Try
            Dim xml = Run("Z3012019-20", "ZALVERIX-2")
            Assert.Contains("Jammu &amp; Kashmir Bank", File.ReadAllText(xml))
            XDocument.Load(xml)
        Finally
            Sql("delete from ret_dep1 where code = 'Z3012019-20' and d_type = 'NEWBA';")
        End Try
    End Sub

    <Fact>
    Public Sub ABuyerNamedWithAnAmpersandStaysValidXml()
        Sql("insert into efile (code, type, num1, num10) values ('Z3012019-20', 'Cap2014_1', '900000', '100000');" &
            "insert into efile (code, type, new1, txt1, txt3, num1, txtmem, txt4) values ('Z3012019-20', 'CAP_H_B', 'S', 'Rao & Sons', '100', '900000', 'Plot 3 <A> Athwa Lines', '395007');")
        Try
            Dim xml = Run("Z3012019-20", "ZALVERIX-2")
            Dim t = File.ReadAllText(xml)
            Assert.Contains("<ZALVERIXForm:NameOfBuyer>Rao &amp; Sons</ZALVERIXForm:NameOfBuyer>", t)
            Assert.Contains("<ZALVERIXForm:AddressOfProperty>Plot 3 &lt;A&gt; Athwa Lines</ZALVERIXForm:AddressOfProperty>", t)
            XDocument.Load(xml)
        Finally
            Sql("delete from efile where code = 'Z3012019-20' and type in ('Cap2014_1', 'CAP_H_B');")
        End Try
    End Sub

    <Fact>
    Public Sub ABroughtForwardLossWithoutRateBandRowsIsWritten()
        Sql("insert into ret_prevloss (code, fig_1_1, fig_1_5, fig_2_1, fig_2_5, fig_5_1, fig_5_5, fig_8730, fig_sal_1, fig_sal_5, fig_tot_1, fig_tot_2, fig_tot_5, fig_tot_tot) values ('Z3022016-17', '0', '0', '0', '0', '0', '0', '390000', '0', '0', '0', '0', '0', '0');")
        Try
            Dim xml = Run("Z3022016-17", "ZALVERIX-3")
            Assert.Contains("<ZALVERIXForm:IncomeOfCurrYrAftCYLABFLA>390000</ZALVERIXForm:IncomeOfCurrYrAftCYLABFLA>", File.ReadAllText(xml))
        Finally
            Sql("delete from ret_prevloss where code = 'Z3022016-17';")
        End Try
    End Sub

    <Fact>
    Public Sub AnAssetAddressWithQuotesStaysValidJson()
        Sql("insert into ret_taxauditnew (code, d_type, slno, figure, add1, add5, add6, add7, add8, descr2) values ('Z3032024-25', 'Sch_AL', 3, '2500000', 'Flat 4 ""Sea View""', 'Mumbai', '19', '91', '400050', 'Flat');")
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Assert.Equal("Flat 4 ""Sea View""", XDocument.Load(r).Descendants("ResidenceNo").Single().Value)
            End Using
        Finally
            Sql("delete from ret_taxauditnew where code = 'Z3032024-25';")
        End Try
    End Sub

    <Fact>
    Public Sub LotteryWinningsKeepTheLaterSpecialRateCodes()
        Sql("update ret_misc set sec_1 = '115BB', rate_1 = '30', amtin_1 = '100000', amttax_1 = '30000' where code = 'Z3032024-25';")
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Dim codes = XDocument.Load(r).Descendants("SecCode").Select(Function(e) e.Value).ToList()
                Assert.Contains("5BB", codes)
                Assert.Contains("5ADii", codes)
            End Using
        Finally
            Sql("update ret_misc set sec_1 = '', rate_1 = '0', amtin_1 = '0', amttax_1 = '0' where code = 'Z3032024-25';")
        End Try
    End Sub

    ' Z3032024-25 with a race horse loss of AY 2021-22 brought forward (40000), 15000 of it set off and
    ' 5000 of the year's own, 30000 carried forward: the year block and each ScheduleCFL total hold theirs.
    <Fact>
    Public Sub TheCflTotalsCarryTheRaceHorseLoss()
        Dim zeros = From f In {"3", "9", "b", "c", "t"} From s In {"0", "1", "2", "3", "4", "5", "6", "7", "8", "tot", "set", "cf"}
                    Select "fig_" & f & "_" & s & " = ifnull(fig_" & f & "_" & s & ", '0')"
        Sql("insert into ret_cfloss (code, fig_2_3, fig_9_3, fig_9_tot, fig_9_set, fig_9_8, fig_9_cf) values ('Z3032024-25', '31/07/2021', '40000', '40000', '15000', '5000', '30000');" &
            "update ret_cfloss set " & String.Join(", ", zeros) & " where code = 'Z3032024-25';")
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Dim cfl = XDocument.Load(r).Root.Element("ZALVERIX").Element("ZALVERIX2").Element("ScheduleCFL")
                Assert.Equal({"40000", "40000", "15000", "5000", "30000"}, cfl.Descendants("OthSrcLossRaceHorseCF").Select(Function(e) e.Value))
            End Using
        Finally
            Sql("delete from ret_cfloss where code = 'Z3032024-25';")
        End Try
    End Sub

    ' Other income of a nature with quotes and an ampersand, and other income with no nature, in the
    ' JSON return (Z3032024-25) and the XML return (Z3012019-20).
    <Fact>
    Public Sub OtherIncomeWithQuotesOrWithoutANatureIsWritten()
        Dim rows = "insert into ret_dep1 (code, d_type, slno, name, city, fig_1) values ('{0}', 'OTHS1', 1, 'Commission from ""Sea View"" & Co', '', '200000'), ('{0}', 'OTHS1', 2, NULL, '', '5000');"
        Sql(String.Format(rows, "Z3032024-25") & String.Format(rows, "Z3012019-20"))
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Assert.Equal({"Commission from ""Sea View"" & Co", ""}, XDocument.Load(r).Descendants("OthNatOfInc").Select(Function(e) e.Value))
            End Using
            Dim xml = XDocument.Load(Run("Z3012019-20", "ZALVERIX-2"))
            Assert.Equal({"Commission from ""Sea View"" & Co", ""}, xml.Descendants().Where(Function(e) e.Name.LocalName = "OthNatOfInc").Select(Function(e) e.Value))
        Finally
            Sql("delete from ret_dep1 where code in ('Z3032024-25', 'Z3012019-20') and d_type = 'OTHS1';")
        End Try
    End Sub

    ' A 112 entry at 10% (code 22) and online-game winnings (SIBBJ) whose tax is left blank.
    <Fact>
    Public Sub A112EntryAt10PercentAndUntaxedOnlineGameWinningsKeepTheSpecialRateRows()
        Sql("update ret_misc set sec_1 = '112', rate_1 = '10', amtin_1 = '50000', amttax_1 = '5000' where code = 'Z3032024-25';" &
            "insert into efile (code, type, txt2, txt3, txt4, txt5) values ('Z3032024-25', 'SIBBJ', '5BBJ', '30', '20000', '');")
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Dim rows = XDocument.Load(r).Descendants("SecCode").Select(Function(e) e.Value & ":" & e.Parent.Element("SplRateInc").Value & ":" & e.Parent.Element("SplRateIncTax").Value).ToList()
                Assert.Contains("22:50000:5000", rows)
                Assert.Contains("21ciii:0:0", rows)
                Assert.Contains("5BBJ:20000:0", rows)
            End Using
        Finally
            Sql("update ret_misc set sec_1 = '', rate_1 = '0', amtin_1 = '0', amttax_1 = '0' where code = 'Z3032024-25';" &
                "delete from efile where code = 'Z3032024-25' and type = 'SIBBJ';")
        End Try
    End Sub

    ' A foreign tax row (REB90) with tax paid abroad but no relief claimed (last_amt 0) beside one with relief.
    <Fact>
    Public Sub AForeignTaxRowWithoutReliefIsWrittenWithItsFields()
        Sql("insert into ret_taxes (code, d_type, srno, name_bank, add_bank1, add_bank2, state, rate_intt, last_amt) values ('Z3032024-25', 'REB90', 1, 'Singapore', '65', 'SG1234', '1', '5000', '0'), ('Z3032024-25', 'REB90', 2, 'Japan', '81', 'JP5678', '1', '3000', '3000');")
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Dim tr1 = XDocument.Load(r).Root.Element("ZALVERIX").Element("ZALVERIX2").Element("ScheduleTR1")
                Assert.Equal({"Singapore:5000:0", "Japan:3000:3000"}, tr1.Element("ScheduleTR").Elements().Select(Function(e) e.Element("CountryName")?.Value & ":" & e.Element("TaxPaidOutsideIndia")?.Value & ":" & e.Element("TaxReliefOutsideIndia")?.Value))
                Assert.Equal("8000", tr1.Element("TotalTaxPaidOutsideIndia").Value)
            End Using
        Finally
            Sql("delete from ret_taxes where code = 'Z3032024-25' and d_type = 'REB90';")
        End Try
    End Sub

    ' Z3042025-26 (AY 2025-26) has no bond sale, an improvement with cost and index left empty, a short-term
    ' gain at the applicable rate (30000) with no brought-forward loss set off, and a set-off row left empty.
    <Fact>
    Public Sub Generates2025Itr2JsonWithoutABondSaleAndWithEmptyFigures()
        Dim json = Run("Z3042025-26", "ZALVERIX-2")
        Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
            Dim cg = XDocument.Load(r).Root.Element("ZALVERIX").Element("ZALVERIX2").Element("ScheduleCGFor23")
            Assert.Equal("0", cg.Descendants("SaleofBondsDebntr").Single().Element("FullConsideration").Value)
            Assert.Equal({"1", "0", "0"}, cg.Descendants("CostOfImprovementsDtls").Elements().Single().Elements().Where(Function(e) e.Name.LocalName <> "ImproveDate").Select(Function(e) e.Value))
            Assert.Equal("0", cg.Element("CurrYrLosses").Element("InStcg15Per").Element("StclSetoffAppRate").Value)
            Assert.Equal("30000", cg.Element("CurrYrLosses").Element("InStcgAppRate").Element("CurrYrCapGain").Value)
        End Using
    End Sub

    ' A short-term gain at the applicable rate (30000) with no brought-forward loss set off (no BCap2014_3 row), and a
    ' BCap2014_1 set-off row with its applicable-rate loss left empty, in the JSON (Z3032024-25) and XML (Z3012019-20) returns.
    <Fact>
    Public Sub TheYearsGainStaysWithoutASetOffRowAndAnEmptySetOffIsRead()
        Sql("update ret_cgain set fig_607 = '100000', fig_616 = '30000', fig_2f = '30000', fig_3260 = '30000' where code in ('Z3032024-25', 'Z3012019-20');" &
            "update efile set num3 = NULL where code = 'Z3032024-25' and type = 'BCap2014_1';" &
            "delete from efile where code = 'Z3032024-25' and type = 'BCap2014_3';" &
            "insert into efile (code, type, num1) values ('Z3012019-20', 'BCap2014_1', '0');")
        Try
            Dim json = Run("Z3032024-25", "ZALVERIX-2")
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), New Xml.XmlDictionaryReaderQuotas())
                Dim losses = XDocument.Load(r).Root.Element("ZALVERIX").Element("ZALVERIX2").Element("ScheduleCGFor23").Element("CurrYrLosses")
                Assert.Equal("0", losses.Element("InStcg15Per").Element("StclSetoffAppRate").Value)
                Assert.Equal("30000", losses.Element("InStcgAppRate").Element("CurrYrCapGain").Value)
            End Using
            Dim xml = XDocument.Load(Run("Z3012019-20", "ZALVERIX-2"))
            Dim appRate = xml.Descendants().Single(Function(e) e.Name.LocalName = "InStcgAppRate")
            Assert.Equal("30000", appRate.Elements().Single(Function(e) e.Name.LocalName = "CurrYrCapGain").Value)
        Finally
            Sql("update ret_cgain set fig_607 = '0', fig_616 = '0', fig_2f = '0', fig_3260 = '0' where code in ('Z3032024-25', 'Z3012019-20');" &
                "update efile set num3 = '0' where code = 'Z3032024-25' and type = 'BCap2014_1';" &
                "insert into efile (code, type, num1, num2, num3, num4, num5, num6, num7, num8, num9, num10) values ('Z3032024-25', 'BCap2014_3', '0', '0', '0', '0', '0', '0', '0', '0', '0', '0');" &
                "delete from efile where code = 'Z3012019-20' and type = 'BCap2014_1';")
        End Try
    End Sub

    ' Z3122016-17 (ITR-3 XML), Z3112019-20 (ITR-2 XML), Z3132024-25 and Z3142025-26 (JSON) have no ret_cgain row:
    ' each return is written, with a capital gain total of 0.
    <Fact>
    Public Sub ReturnsWithoutACapitalGainRowAreWritten()
        For Each c In {"Z3122016-17", "Z3112019-20"}
            Dim xml = XDocument.Load(Run(c, If(c = "Z3122016-17", "ZALVERIX-3", "ZALVERIX-2")))
            Assert.Equal("0", xml.Descendants().Single(Function(e) e.Name.LocalName = "TotScheduleCGFor23").Value)
        Next
        For Each c In {"Z3132024-25", "Z3142025-26"}
            Using r = JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(Run(c, "ZALVERIX-2")), New Xml.XmlDictionaryReaderQuotas())
                Assert.Equal("0", XDocument.Load(r).Root.Element("ZALVERIX").Element("ZALVERIX2").Element("ScheduleCGFor23").Element("TotScheduleCGFor23").Value)
            End Using
        Next
    End Sub
End Class

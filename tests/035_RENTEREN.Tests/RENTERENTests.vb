Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

' Each test starts RENTEREN.exe for a client of the sample MDATempN.mdb (itax.net in a new folder named by
' Drive.txt) and works its form as a user would (xdotool): Browse, a path typed into Save As, Generate.
Public Class RENTERENTests
    Private Shared Function Xdo(ParamArray a() As String) As String
        Dim psi As New ProcessStartInfo("xdotool", String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
        End Using
    End Function

    Private Shared Function Win(title As String) As String
        For i = 1 To 60
            Dim w = Xdo("search", "--name", "'^" & title & "$'")
            If w IsNot Nothing Then Thread.Sleep(1000) : Return w
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(title)
    End Function

    ' Writes the return of the client code to a new file with the extension given (an XML return must parse); gives its text.
    Private Shared Function Generate(code As String, ext As String) As String
        Dim dir = NewFolder()
        File.WriteAllText(Path.Combine(dir, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), dir & vbCrLf)
        Dim out = Path.Combine(dir, "r" & ext)
        Dim run = Tasks.Task.Run(Function() RunProgram("RENTEREN.exe", 120))
        Dim w = Win(If(Val(Mid(code, 5, 4)) >= 2017, "ZALVERIX-3", "ZALVERIX-4"))
        Xdo("mousemove", "--window", w, "461", "26", "click", "1")
        Dim d = Win("Save As")
        Xdo("type", "--window", d, out)
        Xdo("key", "--window", d, "Return")
        Thread.Sleep(1000)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), dir & vbCrLf) ' read again by Generate
        Xdo("mousemove", "--window", w, "461", "58", "click", "1")
        Assert.Equal(0, run.Result)
        Assert.False(File.Exists(out & "_Dup"))
        If ext = ".xml" Then XDocument.Load(out) ' throws unless the return is well-formed XML
        Return File.ReadAllText(out)
    End Function

    ' FillMainForm: ITR-4 up to AY 2016-17, ITR-3 from 2017-18 (other root, BP and UD tables, passes).
    ' R35A has no CYLA_1/BFLA_1 efile rows: set-off bands without a row are written as zeros.
    <Theory>
    <InlineData("R35A2016-17", "ZALVERIX4FORM:ZALVERIX4")>
    <InlineData("R35B2018-19", "ZALVERIX3FORM:ZALVERIX3")>
    Public Sub GeneratesTheXmlReturnBefore2019(code As String, root As String)
        Dim x = Generate(code, ".xml")
        Assert.Contains("<ITRETURN:ZALVERIX ", x)
        Assert.Contains("<" & root & ">", x)
        Assert.Contains("<ZALVERIXForm:Code>09028</ZALVERIXForm:Code>", x) ' PartA_GEN2 nature of business
        Assert.Contains("<ZALVERIXForm:TotalIncome>809000</ZALVERIXForm:TotalIncome>", x) ' PartB-TI
        Assert.Contains("<ZALVERIXForm:NameOfEmployer>Lakshmi Software Ltd</ZALVERIXForm:NameOfEmployer>", x) ' ScheduleS
        Assert.Contains("<ZALVERIXForm:AnnualLetableValue>150000</ZALVERIXForm:AnnualLetableValue>", x) ' ScheduleHP
        Assert.Contains("<ZALVERIXForm:Section80C>150000</ZALVERIXForm:Section80C>", x) ' ScheduleVIA
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(x, "TotalChapVIADeductions>215000<").Count) ' the stored total and the one summed in ScheduleVIA_Details: 80C, 80D and 80DDB, each once
        Assert.Contains("<ZALVERIXForm:SpecifiedPersonName>Asha Rentala</ZALVERIXForm:SpecifiedPersonName>", x) ' ScheduleSPI
        Assert.Matches("<ZALVERIXForm:Digest>[A-Za-z0-9+/=]{20,}</ZALVERIXForm:Digest>", x)
    End Sub

    ' R35A's P&L has an operating revenue the user named "Rent & hire".
    <Fact>
    Public Sub ARevenueNamedWithAnAmpersandStaysValidXml()
        Assert.Contains("<ZALVERIXForm:OperatingRevenueName>Rent &amp; hire</ZALVERIXForm:OperatingRevenueName>", Generate("R35A2016-17", ".xml"))
    End Sub

    ' R35C's P&L has no GrossReceipt(Prf) row: the no-books passes must still copy the return to its last line.
    ' R35C has no PGBP_FI row: all of the other income not in the P&L counts as others.
    ' R35C sells land to "Rao & Sons", has a goods vehicle without its holding period and business profits in paise.
    <Fact>
    Public Sub GeneratesTheAy2019Itr3XmlReturn()
        Dim x = Generate("R35C2019-20", ".xml")
        Assert.Contains("<ZALVERIX3FORM:ZALVERIX3>", x)
        Assert.Contains("<ZALVERIXForm:NameOfEmployer>Lakshmi Software Ltd</ZALVERIXForm:NameOfEmployer>", x)
        Assert.Contains("<ZALVERIXForm:TotalIncome>809000</ZALVERIXForm:TotalIncome>", x)
        Assert.Contains("<ZALVERIXForm:AnyOthIncNotInclInOthers>5000</ZALVERIXForm:AnyOthIncNotInclInOthers>", x)
        Assert.Contains("<ZALVERIXForm:TotAfterAddToPLDeprOthSpecInc>23000</ZALVERIXForm:TotAfterAddToPLDeprOthSpecInc>", x) ' additions 20000 without the ICDS adjustment of -3000, which is a deduction
        Assert.Contains("<ZALVERIXForm:NameOfBuyer>Rao &amp; Sons</ZALVERIXForm:NameOfBuyer>", x) ' escaped, so the return parses
        Assert.Matches("<ZALVERIXForm:InStcgAppRate>((?!</ZALVERIXForm:InStcgAppRate>)[\s\S])*<ZALVERIXForm:CurrYrCapGain>100000<", x) ' with no BCap2014_3 set-off row the year's gain stays whole
        Assert.Contains("<ZALVERIXForm:TotalNumOfMonths>0</ZALVERIXForm:TotalNumOfMonths>", x) ' the blank holding period counts as 0
        Assert.Contains("<ZALVERIXForm:TotProfBusGain>300000.3</ZALVERIXForm:TotProfBusGain>", x) ' 150000.10 + 150000.20 is taken as equal to 300000.30
        Assert.Matches("<ZALVERIXForm:Digest>[A-Za-z0-9+/=]{20,}</ZALVERIXForm:Digest>", x)
    End Sub

    <Fact>
    Public Sub GeneratesTheItr3JsonReturn()
        Dim j = Generate("R35D2024-25", ".json")
        Dim x As XDocument
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(Text.Encoding.UTF8.GetBytes(j), New Xml.XmlDictionaryReaderQuotas())
            x = XDocument.Load(r) ' throws unless the file is JSON
        End Using
        Dim itr3 = x.Root.Element("ITR").Element("ITR3")
        Assert.Equal("09028", itr3.Element("PartA_GEN2").Descendants("NatureOfBusiness").Descendants("Code").First().Value)
        Assert.Equal("Rentala ""Sri"" Consultancy", itr3.Element("PartA_GEN2").Descendants("TradeName1").First().Value) ' quotes in a name stay inside the JSON string
        Assert.NotNull(itr3.Element("PartB-TI"))
        Assert.Null(itr3.Element("TotalNumOfMonths")) ' presumptive figures stand only inside PARTA_PL
        Assert.Equal("Asha Rentala", itr3.Element("ScheduleSPI").Descendants("SpecifiedPersonName").FirstOrDefault()?.Value)
        Assert.Equal("Kiran ""Chinnu"" Rentala", itr3.Element("ScheduleSPI").Descendants("SpecifiedPersonName").Last().Value) ' quotes in a specified person's name
        Assert.Equal("Rent of ""Sai"" hall", itr3.Element("ScheduleOS").Descendants("OthNatOfInc").First().Value) ' and in an other-income description
        Dim cfl = itr3.Element("ScheduleCFL") ' a race horse loss of 15000 from AY 2021-22: the totals carry it as its year block does
        For Each s In {"TotalOfBFLossesEarlierYrs", "TotalLossCFSummary"}
            Assert.Equal("15000", cfl.Element(s).Element("LossSummaryDetail").Element("OthSrcLossRaceHorseCF").Value)
        Next
        Assert.Equal("40000", itr3.Element("ZALVERIX3ScheduleBP").Descendants("SpecifiedInc").Single().Element("IncOfCurYrAfterSetOff").Value) ' nothing set off: the specified income stays whole
        Assert.Contains("21ciii", itr3.Element("ScheduleSI").Descendants("SecCode").Select(Function(e) e.Value)) ' the zero row also beside a section 112 gain at 10%
    End Sub

    ' R35B2018-19's set-off row of the 15% short-term gain has its applicable-rate loss left empty.
    <Fact>
    Public Sub GeneratesTheXmlReturnWithAnEmptyBroughtForwardSetOff()
        Dim x = XDocument.Parse(Generate("R35B2018-19", ".xml"))
        Dim stcg15 = x.Descendants().Single(Function(e) e.Name.LocalName = "InStcg15Per")
        Assert.Equal("0", stcg15.Elements().Single(Function(e) e.Name.LocalName = "CurrYrCapGain").Value)
    End Sub

    ' R35D2024-25 sold no bonds (no Cap2014_3 row) and sets no brought-forward loss off against its
    ' gains at the applicable rate and at 20%: the bond sale is written with zeros and the year's gains stay the gains.
    <Fact>
    Public Sub WritesTheItr3JsonCapitalGainsWithoutABondSaleOrASetOff()
        Dim x As XDocument
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(Text.Encoding.UTF8.GetBytes(Generate("R35D2024-25", ".json")), New Xml.XmlDictionaryReaderQuotas())
            x = XDocument.Load(r)
        End Using
        Dim cg = x.Root.Element("ITR").Element("ITR3").Element("ScheduleCGFor23")
        Dim bonds = cg.Descendants("SaleofBondsDebntr").Single()
        Assert.Equal("0", bonds.Element("FullConsideration").Value)
        Assert.Equal("0", bonds.Element("CapgainonAssets").Value)
        Dim losses = cg.Element("CurrYrLosses")
        Assert.Equal("30000", losses.Element("InStcgAppRate").Element("CurrYrCapGain").Value)
        Assert.Equal("45000", losses.Element("InLtcg20Per").Element("CurrYrCapGain").Value)
    End Sub

    ' R35F2018-19's only MATC row is the current year's: it is written as the current-year AMT credit.
    <Fact>
    Public Sub WritesAnOnlyMatcRowOfTheCurrentYearAsTheCurrentYearCredit()
        Dim x = XDocument.Parse(Generate("R35F2018-19", ".xml"))
        Assert.Equal("2018-19", x.Descendants().Single(Function(e) e.Name.LocalName = "CurrAssYr").Value)
        Assert.Equal("5000", x.Descendants().Single(Function(e) e.Name.LocalName = "CurrYrAmtCreditFwd").Value)
    End Sub

    ' R35E2016-17, R35F2018-19, R35G2019-20 (XML), R35H2024-25 and R35I2025-26 (JSON) have no ret_cgain row (nor
    ' capital-gain or DateCG efile rows): each return is written whole, with a capital gain total of 0.
    <Fact>
    Public Sub ReturnsWithoutACapitalGainRowAreWritten()
        For Each c In {"R35E2016-17", "R35F2018-19", "R35G2019-20"}
            Assert.Equal("0", XDocument.Parse(Generate(c, ".xml")).Descendants().Single(Function(e) e.Name.LocalName = "TotScheduleCGFor23").Value)
        Next
        For Each c In {"R35H2024-25", "R35I2025-26"}
            Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(Text.Encoding.UTF8.GetBytes(Generate(c, ".json")), New Xml.XmlDictionaryReaderQuotas())
                Assert.Equal("0", XDocument.Load(r).Root.Element("ITR").Element("ITR3").Element("ScheduleCGFor23").Element("TotScheduleCGFor23").Value)
            End Using
        Next
    End Sub
End Class

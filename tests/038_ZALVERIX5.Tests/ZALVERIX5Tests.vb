Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

' ZALVERIX5.exe (ITR-5 generator) on the sample MDATempN.mdb (sample/Data/MDATempN.mdb.d/038.sql: firms
' Z5A2019-20, Z5B2016-17, Z5C2021-22). The form is worked with xdotool as a user would: Browse, Save As,
' Generate, then No in the upload dialog Form2. From AY 2021-22 Browse offers a .json name and Generate
' writes the JSON return.
Public Class ZALVERIX5Tests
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

    Private Shared Sub Press(text As String)
        Xdo("mousemove", "--window", Win(text), "5", "5", "click", "1")
    End Sub

    ' Runs the program for the client code with Settings.ini [DBTYPE] XML = xmlDir: Browse, keeps the
    ' offered file, then Generate and No in Form2. Returns the exit code.
    Private Shared Function Run(code As String, xmlDir As String) As Integer
        Dim dir = NewFolder()
        File.WriteAllText(Path.Combine(dir, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), dir & vbCrLf)
        Dim ini = Path.Combine(Install, "Settings.ini")
        Dim old = File.ReadAllText(ini)
        File.WriteAllText(ini, "[DBTYPE]" & vbCrLf & "XML=" & xmlDir & vbCrLf & vbCrLf & old)
        Try
            Dim task = Tasks.Task.Run(Function() RunProgram("ZALVERIX5.exe", 180))
            Win("ZALVERIX-5")
            Press("Browse")
            Xdo("key", "--window", Win("Save As"), "Return")
            Thread.Sleep(1000)
            Press("Generate")
            Win("JALRIVIA iTAX eReturn Confirmation")
            Press("No")
            Return task.Result
        Finally
            File.WriteAllText(ini, old)
        End Try
    End Function

    Private Shared Function Table1(code As String) As String
        Dim psi As New ProcessStartInfo("sqlite3", Path.Combine(Install, "Data", "MDATempN.mdb") & " ""select filename from Table1 where code = '" & code & "'""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Return p.StandardOutput.ReadToEnd().Trim()
        End Using
    End Function

    ' The generated return: well-formed XML whose root holds only ZALVERIX5, sections in the
    ' passes' order, a digest from the stand-in, no work file left, the Table1 row.
    Private Shared Function Generated(code As String, pan As String) As String
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Run(code, xmlDir))
        Dim xml = Path.Combine(xmlDir, code.Substring(code.Length - 7), pan & "_ZALVERIX5.xml")
        Assert.Equal("ZALVERIX5", XDocument.Load(xml).Root.Elements().Single().Name.LocalName)
        Dim t = File.ReadAllText(xml)
        Assert.StartsWith("<ITRETURN:ZALVERIX ", t.Split({vbLf}, StringSplitOptions.None)(1))
        Assert.Contains("<ZALVERIX5FORM:ZALVERIX5>", t)
        Assert.DoesNotContain("<ZALVERIXForm:Digest>-<", t)
        Assert.Contains("<ZALVERIXForm:Digest>", t)
        Assert.True(t.IndexOf("<ZALVERIXForm:PartA_GEN1") < t.IndexOf("<ZALVERIXForm:PartB_TTI") AndAlso t.IndexOf("<ZALVERIXForm:PartB_TTI") < t.IndexOf("<ZALVERIXForm:Verification"))
        Assert.Contains("<ZALVERIXForm:PAN>" & pan & "</ZALVERIXForm:PAN>", t)
        Assert.Equal({xml}, Directory.GetFiles(Path.GetDirectoryName(xml)))
        Assert.Equal(xml, Table1(code))
        Return t
    End Function

    <Fact>
    Public Sub GeneratesTheAy2019Return()
        Dim t = Generated("Z5A2019-20", "AAFZA5001A")
        Assert.Contains("<ZALVERIXForm:TotalIncome>400000</ZALVERIXForm:TotalIncome>", t)
        ' The nature of business is listed under NatOfBus.
        Assert.Contains("<ZALVERIXForm:NatureOfBusiness>" & vbLf & "          <ZALVERIXForm:Code>0102</ZALVERIXForm:Code>" & vbLf & "          <ZALVERIXForm:TradeName1>Asha &amp; Sons</ZALVERIXForm:TradeName1>", t)
        ' An 80G category without a donee keeps its totals and closing tag.
        Assert.Contains("<ZALVERIXForm:TotDon100Percent>0</ZALVERIXForm:TotDon100Percent>" & vbLf & "      </ZALVERIXForm:Don100Percent>", t)
    End Sub

    <Fact>
    Public Sub GeneratesTheAy2016ReturnWithTaxPaymentsAndTds()
        Dim t = Generated("Z5B2016-17", "AAFZB5002B")
        For Each s In {"<ZALVERIXForm:BSRCode>0240001</ZALVERIXForm:BSRCode>", "<ZALVERIXForm:TAN>BPLB01234C</ZALVERIXForm:TAN>",
                       "<ZALVERIXForm:PAN>AAAPB5678Q</ZALVERIXForm:PAN>", "<ZALVERIXForm:TotalTDSonOthThanSals>3000</ZALVERIXForm:TotalTDSonOthThanSals>"}
            Assert.Contains(s, t)
        Next
    End Sub

    ' Z5G2016-17 has no ret_cgain row: ScheduleCG is written with zero figures.
    <Fact>
    Public Sub GeneratesTheAy2016ReturnWithoutACapitalGainRow()
        Dim cg = Block(Generated("Z5G2016-17", "AAFZG5007G"), "ScheduleCG")
        Assert.Contains("<ZALVERIXForm:TotalSTCG>0</ZALVERIXForm:TotalSTCG>", cg)
        Assert.Contains("<ZALVERIXForm:IncChargeableHeadCapGain>0</ZALVERIXForm:IncChargeableHeadCapGain>", cg)
    End Sub

    <Fact>
    Public Sub GeneratesTheAy2019ReturnWithABusinessScheduleAndNoSalaryInterestSplit()
        Dim t = Generated("Z5D2019-20", "AAFZD5004D")
        Assert.Contains("<ZALVERIXForm:OthersExpDisallowPL>5000</ZALVERIXForm:OthersExpDisallowPL>", t)
    End Sub

    <Fact>
    Public Sub GeneratesTheAy2019ReturnWithBusinessProfitsInPaise()
        Dim t = Generated("Z5E2019-20", "AAFZE5005E")
        Assert.Contains("<ZALVERIXForm:TotProfBusGain>175000.3</ZALVERIXForm:TotProfBusGain>", t)
    End Sub

    <Fact>
    Public Sub GeneratesTheAy2019ReturnWithAHousePropertyLossSetOffAgainstShortTermGains()
        Dim t = Generated("Z5F2019-20", "AAFZF5006F")
        Assert.Contains("<ZALVERIXForm:HPlossCurYrSetoff>10000</ZALVERIXForm:HPlossCurYrSetoff>", t)
        Assert.Contains("<ZALVERIXForm:IncOfCurYrAfterSetOff>40000</ZALVERIXForm:IncOfCurYrAfterSetOff>", t)
    End Sub

    <Fact>
    Public Sub WritesTheAy2021JsonReturnWithDigest()
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Run("Z5C2021-22", xmlDir))
        Dim json = Path.Combine(xmlDir, "2021-22", "AAFZC5003C_ZALVERIX5.json")
        Assert.Equal({json}, Directory.GetFiles(Path.GetDirectoryName(json)))
        Assert.Equal(json, Table1("Z5C2021-22"))
        Dim text = File.ReadAllText(json)
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), Xml.XmlDictionaryReaderQuotas.Max)
            Dim z = XElement.Load(r).Element("ZALVERIX").Element("ZALVERIX5")
            Assert.Equal("AAFZC5003C", z.Element("PartA_GEN1").Element("OrgFirmInfo").Element("PAN").Value)
            Assert.Equal("ZALVERIX-5", z.Element("Form_ZALVERIX5").Element("FormName").Value)
            Assert.NotNull(z.Element("PartB-TI"))
            ' The digest the stand-in gave is the Base64 SHA-256 of the file as it was with Digest "-".
            Dim dg = z.Element("CreationInfo").Element("Digest").Value
            Dim before = System.Text.Encoding.UTF8.GetBytes(text.Replace("""Digest"":""" & dg & """", """Digest"":""-"""))
            Assert.Equal(Convert.ToBase64String(SHA256.Create().ComputeHash(before)), dg)
        End Using
    End Sub

    ' Text of the block of the given element (first one) in the return.
    Private Shared Function Block(t As String, name As String) As String
        Return Text.RegularExpressions.Regex.Match(t, "<ZALVERIXForm:" & name & ">.*?</ZALVERIXForm:" & name & ">", Text.RegularExpressions.RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub GeneratesTheAy2019ReturnWithMatButNoMatCreditAndPartlyFilledRows()
        Dim t = Generated("Z5HC2019-20", "AAFZH5011H")
        ' MAT computed and no MAT credit rows: the credit schedule has zero totals.
        Assert.Contains("<ZALVERIXForm:TotAmtCreditUtilisedCY>0</ZALVERIXForm:TotAmtCreditUtilisedCY>", Block(t, "ScheduleAMTC"))
        ' A 15% short-term gain with no brought-forward loss set off against it stays the year's gain.
        Assert.Contains("<ZALVERIXForm:CurrYrCapGain>50000</ZALVERIXForm:CurrYrCapGain>", Block(t, "InStcg15Per"))
        ' Specified-business income with no loss set off against it stays the income after set-off.
        Assert.Contains("<ZALVERIXForm:IncOfCurYrAfterSetOff>40000</ZALVERIXForm:IncOfCurYrAfterSetOff>", Block(Block(t, "BusSetoffCurrYr"), "SpecifiedInc"))
        ' The GST turnover row without GSTIN is left out, the other one is listed.
        Assert.Contains("<ZALVERIXForm:GSTINNo>32AAFZH5011H1Z5</ZALVERIXForm:GSTINNo>", Block(t, "ScheduleGST"))
        ' A goods vehicle whose holding period was left empty still counts its income.
        Assert.Contains("<ZALVERIXForm:TotalPrsumptvIncUs44E>90000</ZALVERIXForm:TotalPrsumptvIncUs44E>", t)
    End Sub

    <Fact>
    Public Sub GeneratesTheAy2019ReturnWithMatCreditRows()
        Dim t = Generated("Z5HD2019-20", "AAFZH5012H")
        ' The credit utilised in the year is the sum of the rows' AmtCreditUtilized (10000 + 5000 + 0).
        Assert.Contains("<ZALVERIXForm:TotAmtCreditUtilisedCY>15000</ZALVERIXForm:TotAmtCreditUtilisedCY>", Block(t, "ScheduleAMTC"))
    End Sub

    ' Runs a JSON client (AY 2021-22 on) and returns the ZALVERIX5 object of the written return, which
    ' must be valid JSON.
    Private Shared Function GeneratedJson(code As String, pan As String) As XElement
        Dim xmlDir = NewFolder()
        Assert.Equal(0, Run(code, xmlDir))
        Dim json = Path.Combine(xmlDir, code.Substring(code.Length - 7), pan & "_ZALVERIX5.json")
        ' Checked with a strict parser first: the reader below lets a comma before "}" pass.
        Using p = Process.Start(New ProcessStartInfo("python3", "-m json.tool """ & json & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            p.StandardOutput.ReadToEnd()
            Dim err = p.StandardError.ReadToEnd()
            p.WaitForExit()
            Assert.True(p.ExitCode = 0, err)
        End Using
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), Xml.XmlDictionaryReaderQuotas.Max)
            Return XElement.Load(r).Element("ZALVERIX").Element("ZALVERIX5")
        End Using
    End Function

    <Fact>
    Public Sub WritesTheJsonReturnOfAFirmWithoutPartnerRows()
        Dim z = GeneratedJson("Z5D2021-22", "AAFZD5004D")
        Assert.Equal("N", z.Element("PartA_GEN2").Element("PrevYrMemPartChange").Value)
        Assert.Null(z.Element("PartA_GEN2").Element("PartnerOrMemberInfo"))
    End Sub

    <Fact>
    Public Sub Writes80PWithoutAnAmountsRowAsZeroAmounts()
        Dim p = GeneratedJson("Z5D2021-22", "AAFZD5004D").Element("Schedule80P")
        Assert.Equal("50000", p.Element("Sec80P2ai").Value)
        Assert.Equal("0", p.Element("Sec80P2aiAmt").Value)
    End Sub

    <Fact>
    Public Sub WritesAPartnerWithQuotesInTheNameAndNoStatus()
        Dim partner = GeneratedJson("Z5E2021-22", "AAFZE5005E").Element("PartA_GEN2").Element("PartnerOrMemberInfo").Elements().Single()
        Assert.Equal("Ravi ""Raju"" Rao", partner.Element("PartnerOrMemberName").Value)
        Assert.Equal("INDIVIDUAL", partner.Element("Status").Value)
    End Sub

    <Fact>
    Public Sub WritesAnUnutilizedGainRowWithoutTheUnutilizedAmount()
        Dim row = GeneratedJson("Z5D2021-22", "AAFZD5004D").Element("ScheduleCG").Element("LongTermCapGain").Element("UnutilizedCg").Element("UnutilizedCgPrvYrDtls").Elements().Single()
        Assert.Equal("20000", row.Element("AmtUtilized").Value)
        Assert.Equal("0", row.Element("AmtUnutilized").Value)
    End Sub

    ' Z5D2021-22's 112A entry in the first slot: tax 500 less the pass-through's 1000 is written as 0, and
    ' the shortfall of 500 comes off the PTI_LTCG10P112A row's tax.
    <Fact>
    Public Sub WritesA112AEntryWithoutNegativeTaxAndCarriesTheShortfallToThePassThroughRow()
        Dim rows = GeneratedJson("Z5D2021-22", "AAFZD5004D").Element("ScheduleSI").Element("SplCodeRateTax").Elements()
        Assert.Equal("0", rows.Single(Function(r) r.Element("SecCode").Value = "2A").Element("SplRateIncTax").Value)
        Assert.Equal("500", rows.Single(Function(r) r.Element("SecCode").Value = "PTI_LTCG10P112A").Element("SplRateIncTax").Value)
    End Sub

    <Fact>
    Public Sub TotalsTheAy2025ShortTermGainWithTheSection94LossAddedBack()
        Dim z = GeneratedJson("Z5F2025-26", "AAFZF5006F")
        Dim stt = z.Element("ScheduleCG").Element("ShortTermCapGain").Element("EquityMFonSTT").Elements().Single()
        Assert.Equal("55000", stt.Element("EquityMFonSTTDtls_BE").Element("CapgainonAssets").Value)
        Assert.Equal("55000", stt.Element("TotalCapGainonassets").Value)
    End Sub

    ' Z5E2021-22 has a short-term gain at the applicable rate and a long-term gain at 20%, and no
    ' brought-forward loss set off against them: the year's gain stays the gain.
    <Fact>
    Public Sub WritesTheYearsCapitalGainsWithNoBroughtForwardSetOff()
        Dim losses = GeneratedJson("Z5E2021-22", "AAFZE5005E").Element("ScheduleCG").Element("CurrYrLosses")
        Assert.Equal("30000", losses.Element("InStcgAppRate").Element("CurrYrCapGain").Value)
        Assert.Equal("45000", losses.Element("InLtcg20Per").Element("CurrYrCapGain").Value)
    End Sub

    ' Z5F2025-26 sold no bonds (no Cap2014_3 row) and sets no brought-forward loss off against its
    ' 15% short-term gain: the bond sale is written with zeros and the year's gain stays the gain.
    <Fact>
    Public Sub WritesTheAy2025CapitalGainsWithoutABondSaleOrASetOff()
        Dim cg = GeneratedJson("Z5F2025-26", "AAFZF5006F").Element("ScheduleCG")
        Dim bonds = cg.Element("LongTermCapGain").Element("SaleofBondsDebntr")
        Assert.Equal("0", bonds.Element("FullConsideration").Value)
        Assert.Equal("0", bonds.Element("BalanceCG").Value)
        Assert.Equal("55000", cg.Element("CurrYrLosses").Element("InStcg15Per").Element("CurrYrCapGain").Value)
    End Sub

    ' Z5E2024-25 has no current-year and no brought-forward loss: ScheduleCYLA and ScheduleBFLA
    ' hold only their edit flags.
    <Fact>
    Public Sub WritesTheAy2024LossSchedulesWithoutLosses()
        Dim z = GeneratedJson("Z5E2024-25", "AAFZE5005E")
        Assert.Equal({"CYLAEditFlag"}, z.Element("ScheduleCYLA").Elements().Select(Function(e) e.Name.LocalName))
        Assert.Equal({"BFLAEditFlag"}, z.Element("ScheduleBFLA").Elements().Select(Function(e) e.Name.LocalName))
    End Sub

    ' Z5C2021-22 carries forward a race horse loss of 15000 from AY 2019-20: the ScheduleCFL totals
    ' hold it as the year block does.
    <Fact>
    Public Sub CarriesTheRaceHorseLossIntoTheCflTotals()
        Dim cfl = GeneratedJson("Z5C2021-22", "AAFZC5003C").Element("ScheduleCFL")
        For Each s In {"LossCFFromPrev2ndYearFromAY", "TotalOfBFLossesEarlierYrs", "TotalLossCFSummary"}
            Assert.Equal("15000", cfl.Element(s).Elements().Single().Element("OthSrcLossRaceHorseCF").Value)
        Next
        Assert.Equal("0", cfl.Element("AdjTotBFLossInBFLA").Element("LossSummaryDetail").Element("OthSrcLossRaceHorseCF").Value)
    End Sub

    ' The nature of Z5C2021-22's other income names the agents in quotes.
    <Fact>
    Public Sub WritesAnOtherIncomeNatureWithQuotes()
        Dim os = GeneratedJson("Z5C2021-22", "AAFZC5003C").Element("ScheduleOS").Element("IncOthThanOwnRaceHorse")
        Dim d = os.Element("OthersInc").Element("OthersIncDtls").Elements().Single()
        Assert.Equal("Commission from ""Sea View"" agents", d.Element("OthNatOfInc").Value)
        Assert.Equal("200000", d.Element("OthAmount").Value)
    End Sub

    ' Z5HD2019-20 has a long-term gain taxed at 10% under section 112: ScheduleSI lists it as 22 and
    ' keeps the 21ciii zero row.
    <Fact>
    Public Sub ListsThe21ciiiRowBesideASection112GainAt10Percent()
        Dim t = Generated("Z5HD2019-20", "AAFZH5012H")
        Assert.Contains("<ZALVERIXForm:SecCode>22</ZALVERIXForm:SecCode>" & vbLf & "        <ZALVERIXForm:SplRatePercent>10</ZALVERIXForm:SplRatePercent>" & vbLf & "        <ZALVERIXForm:SplRateInc>50000</ZALVERIXForm:SplRateInc>", t)
        Assert.Contains("<ZALVERIXForm:SecCode>21ciii</ZALVERIXForm:SecCode>", t)
    End Sub

    ' Z5A2019-20 earned income in Trinidad & Tobago: ScheduleFSI names the country.
    <Fact>
    Public Sub NamesTheForeignIncomeCountryInTheAy2019Return()
        Dim t = Generated("Z5A2019-20", "AAFZA5001A")
        Assert.Contains("<ZALVERIXForm:ScheduleFSIDtls>" & vbLf & "<ZALVERIXForm:CountryName>Trinidad &amp; Tobago</ZALVERIXForm:CountryName>", t)
    End Sub
End Class

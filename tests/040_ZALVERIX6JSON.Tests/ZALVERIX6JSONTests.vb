Imports System.IO
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

' ZALVERIX6JSON.exe (ITR-6 JSON generator) on the sample MDATempN.mdb (clients Z6J2024-25, Z6T2023-24),
' worked with xdotool as a user would: Browse, Save As with a typed path, Generate, No in Form2.
Public Class ZALVERIX6JSONTests
    Private Shared Function Xdo(ParamArray a() As String) As String
        Using p = Process.Start(New ProcessStartInfo("xdotool", String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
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

    ' Generates the return of the client into a new file; returns it parsed (ZALVERIX6 element) and its text.
    Private Shared Function Generate(code As String, ByRef text As String) As XElement
        Dim dir = NewFolder(), json = Path.Combine(dir, "r.json")
        File.WriteAllText(Path.Combine(dir, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), dir & vbCrLf)
        ' Browse's folder (Settings.ini [DBTYPE] XML, the first section wins) is left empty: the path is typed.
        Dim ini = Path.Combine(Install, "Settings.ini"), old = File.ReadAllText(ini)
        File.WriteAllText(ini, "[DBTYPE]" & vbCrLf & "XML=" & vbCrLf & vbCrLf & old)
        Dim run = Tasks.Task.Run(Function() RunProgram("ZALVERIX6JSON.exe", 120))
        Win("ZALVERIX-6")
        Press("Browse")
        Dim d = Win("Save As")
        Xdo("type", "--window", d, json)
        Xdo("key", "--window", d, "Return")
        Thread.Sleep(1000)
        Press("Generate")
        Win("JALRIVIA iTAX eReturn Confirmation")
        Press("No")
        Dim rc = run.Result
        File.WriteAllText(ini, old)
        Assert.Equal(0, rc)
        text = File.ReadAllText(json)
        Assert.False(File.Exists(json & "_Dup"))
        Using r = Runtime.Serialization.Json.JsonReaderWriterFactory.CreateJsonReader(File.ReadAllBytes(json), Xml.XmlDictionaryReaderQuotas.Max)
            Return XElement.Load(r).Element("ZALVERIX").Element("ZALVERIX6")
        End Using
    End Function

    <Fact>
    Public Sub WritesTheAy2024ReturnWithIndAsSheetsShareholdingAssetsAndDigest()
        Dim text = ""
        Dim z = Generate("Z6J2024-25", text)
        Assert.Equal("AAACZ6001F", z.Element("PartA_GEN1").Element("OrgFirmInfo").Element("PAN").Value)
        Dim gen2 = z.Element("PartA_GEN2For6")
        Assert.Equal("MD", gen2.Element("KeyPersons").Elements().Single().Element("Designation").Value)
        Assert.Equal("60", gen2.Element("ShareHolderInfo").Elements().Single().Element("PercentageOfShare").Value)
        Assert.Equal("5000000", z.Element("PARTA_BSIndAS").Element("EquityAndLiablities").Element("Equity").Element("EquityShareCapital").Value)
        Assert.Equal("1300000", z.Element("PARTA_PLIndAS").Element("TaxProvAppr").Element("ProfitAfterTax").Value)
        Assert.Equal("300000", z.Element("ScheduleSH").Descendants("NumberOfSharesHeld").Single().Value)
        Assert.Equal("Office", z.Element("ScheduleAL").Descendants("PurposeOfHolding").Single().Value)
        ' VI-A 80G 50000 (ret_misc fig_242) is part B of the deduction.
        Assert.Equal("50000", z.Element("PartB-TI").Element("DeductionsUndSchVIADtl").Element("PartBchapterVIA").Value)
        ' The digest the stand-in gave is the Base64 SHA-256 of the file as it was with Digest "-".
        Dim dg = z.Element("CreationInfo").Element("Digest").Value
        Dim before = System.Text.Encoding.UTF8.GetBytes(text.Replace("""Digest"":""" & dg & """", """Digest"":""-"""))
        Assert.Equal(Convert.ToBase64String(SHA256.Create().ComputeHash(before)), dg)
    End Sub

    <Fact>
    Public Sub WritesTheIndAsTemplatesWhenTheClientHasNoIndAsRows()
        Dim text = ""
        Dim z = Generate("Z6T2023-24", text)
        Assert.Equal("0", z.Element("PARTA_BSIndAS").Element("EquityAndLiablities").Element("Equity").Element("EquityShareCapital").Element("Authorised").Value)
        Assert.NotNull(z.Element("TradingAccountIndAS"))
        Assert.NotNull(z.Element("PARTA_PLIndAS").Element("CreditsToPL"))
    End Sub
    <Fact>
    Public Sub WritesTheAy2024CapitalGainsOfAClientWithNoBondSaleAndBlankEntries()
        Dim text = ""
        Dim cg = Generate("Z6K2024-25", text).Element("ScheduleCG")
        ' No Cap2014_3 row: the bond sale is written with zeros.
        Assert.Equal("0", cg.Element("LongTermCapGain").Element("SaleofBondsDebntr").Element("FullConsideration").Value)
        ' The buyer has no PAN and a two-line address; the improvement's cost and index are blank.
        Dim sale = cg.Element("LongTermCapGain").Element("SaleofLandBuild").Element("SaleofLandBuildDtls").Elements().Single()
        Dim buyer = sale.Element("TrnsfImmblPrprty").Element("TrnsfImmblPrprtyDtls").Elements().Single()
        Assert.Equal("PLOT 12, CIVIL LINES" & vbCrLf & "NAGPUR", buyer.Element("AddressOfProperty").Value)
        Assert.Null(buyer.Element("PANofBuyer"))
        Assert.Equal("0", sale.Element("CostOfImprovements").Descendants("ImproveCost").Single().Value)
        ' BCap2014_1 with num3 and BCap2014_4 with num5 left empty set off 0.
        Assert.Equal("0", cg.Element("CurrYrLosses").Element("InStcg15Per").Element("StclSetoffAppRate").Value)
        Assert.Equal("0", cg.Element("CurrYrLosses").Element("InLtcg10Per").Element("LtclSetOff20Per").Value)
    End Sub

    <Fact>
    Public Sub WritesTheAy2025CapitalGainsWithTheSection94LossAddedBackAndBlankEntries()
        Dim text = ""
        Dim cg = Generate("Z6N2025-26", text).Element("ScheduleCG")
        ' Equity sold before 23 July 2024: 500000 - 300000 + the section 94(7) loss of 10000, in the row,
        ' the total and the 15% bucket alike.
        Dim stt = cg.Element("ShortTermCapGain").Element("EquityMFonSTT").Elements().Single()
        Assert.Equal("210000", stt.Element("EquityMFonSTTDtls_BE").Element("CapgainonAssets").Value)
        Assert.Equal("210000", stt.Element("TotalCapGainonassets").Value)
        Dim losses = cg.Element("CurrYrLosses")
        Assert.Equal("210000", losses.Element("InStcg15Per").Element("CurrYearIncome").Value)
        ' No Cap2014_3 row: the bond sale is written with zeros.
        Assert.Equal("0", cg.Element("LongTermCapGain").Element("SaleofBondsDebntr").Element("FullConsideration").Value)
        ' A land sale with no period set; its buyer has no PAN and a two-line address; the improvement's
        ' cost and index are blank.
        Dim sale = cg.Element("LongTermCapGain").Element("SaleofLandBuild").Element("SaleofLandBuildDtls").Elements().Single()
        Dim buyer = sale.Element("TrnsfImmblPrprty").Element("TrnsfImmblPrprtyDtls").Elements().Single()
        Assert.Equal("PLOT 3, ATHWA LINES" & vbCrLf & "SURAT", buyer.Element("AddressOfProperty").Value)
        Assert.Null(buyer.Element("PANofBuyer"))
        Assert.Equal("0", sale.Element("CostOfImprovements").Descendants("ImproveCost").Single().Value)
        ' BCap2014_1, _20, _4 and _5 with columns left empty set off 0.
        Assert.Equal("0", losses.Element("InStcg15Per").Element("StclSetoffAppRate").Value)
        Assert.Equal("0", losses.Element("InStcg20Per").Element("StclSetoff15Per").Value)
        Assert.Equal("0", losses.Element("InLtcg10Per").Element("LtclSetOff20Per").Value)
        Assert.Equal("0", losses.Element("InLtcg20Per").Element("LtclSetOff10Per").Value)
    End Sub

    <Fact>
    Public Sub WritesZeroCapitalGainsForAClientWithoutACapitalGainRowInBothWriters()
        ' Z6G has no ret_cgain row (nor DateCG rows): AY 2024-25 goes through SchCGJSON, 2025-26 through SchCGJSON25.
        For Each code In {"Z6G2024-25", "Z6G2025-26"}
            Dim text = ""
            Dim cg = Generate(code, text).Element("ScheduleCG")
            Assert.Equal("0", cg.Element("ShortTermCapGain").Element("TotalSTCG").Value)
            Assert.Equal("0", cg.Element("LongTermCapGain").Element("TotalLTCG").Value)
            Assert.Equal("0", cg.Element("IncChargeableHeadCapGain").Value)
        Next
    End Sub

    ' The codes of the ScheduleSI list in order, as "code rate income".
    Private Shared Function SplRows(z As XElement) As String()
        Return z.Element("ScheduleSI").Element("SplCodeRateTax").Elements().Select(Function(r) r.Element("SecCode").Value & " " & r.Element("SplRatePercent").Value & " " & r.Element("SplRateInc").Value).ToArray()
    End Function

    <Fact>
    Public Sub WritesTheAy2024GainWithoutSetOffRowThe21ciiiRowBesideA112EntryAndOtherIncomeNatures()
        Dim text = ""
        Dim z = Generate("Z6K2024-25", text)
        ' No BCap2014_5 row: nothing is set off, so the year's 20% gain stays whole.
        Assert.Equal("400000", z.Element("ScheduleCG").Element("CurrYrLosses").Element("InLtcg20Per").Element("CurrYrCapGain").Value)
        ' The 112 entry at 10% takes the place of the 22 row; the 21ciii zero row still follows it.
        Dim rows = SplRows(z)
        Assert.Equal("21ciii 10 0", rows(Array.IndexOf(rows, "22 10 100000") + 1))
        ' Other income of a nature with quotes and of one with no nature.
        Dim oth = z.Element("ScheduleOS").Descendants("OthersIncDtls").Single().Elements().ToArray()
        Assert.Equal("Hire of ""Ganesh"" hall", oth(0).Element("OthNatOfInc").Value)
        Assert.Equal("", oth(1).Element("OthNatOfInc").Value)
        Assert.Equal("10000", oth(1).Element("OthAmount").Value)
    End Sub

    ' Z6K's 112A entry in the second slot: tax 500 less the pass-through's 1000 is written as 0, and the
    ' shortfall of 500 comes off the PTI_LTCG10P112A row's tax.
    <Fact>
    Public Sub WritesA112AEntryOfAnEarlySlotWithoutNegativeTaxAndCarriesTheShortfallToThePassThroughRow()
        Dim text = ""
        Dim rows = Generate("Z6K2024-25", text).Element("ScheduleSI").Element("SplCodeRateTax").Elements()
        Assert.Equal("0", rows.Single(Function(r) r.Element("SecCode").Value = "2A").Element("SplRateIncTax").Value)
        Assert.Equal("500", rows.Single(Function(r) r.Element("SecCode").Value = "PTI_LTCG10P112A").Element("SplRateIncTax").Value)
    End Sub

    <Fact>
    Public Sub WritesTheAy2025SpecialRateListWithThe21ciiiRowBesideA112EntryAndABlankSibbjRate()
        Dim text = ""
        Dim rows = SplRows(Generate("Z6N2025-26", text))
        Assert.Equal("21ciii 10 0", rows(Array.IndexOf(rows, "22 10 100000") + 1))
        Assert.Contains("5BBJ 0 20000", rows)
    End Sub

    <Fact>
    Public Sub WritesTheAy2022DtaaIncomeAmongTheExemptIncomeDetailsWithoutDemergerIncome()
        Dim text = ""
        Dim ei = Generate("Z6D2022-23", text).Element("ScheduleEI")
        ' Before AY 2023-24 the DTAA total is an OTH entry of the details, even with Fig_5502 and Fig_5504 empty.
        Dim oth = ei.Element("OthersInc").Element("OthersIncDtls").Elements().Single()
        Assert.Equal("OTH", oth.Element("NatureExempt").Value)
        Assert.Equal("5000", oth.Element("OthAmount").Value)
    End Sub

    <Fact>
    Public Sub WritesTheAy2024Gen2WithAnEmpty44abFlagNatureOneWithoutSubsidiariesAndAddressesWithoutPin()
        Dim text = ""
        Dim gen2 = Generate("Z6P2024-25", text).Element("PartA_GEN2For6")
        ' No object or array ends on a comma (the reader above lets one pass).
        Assert.DoesNotMatch(",\s*[}\]]", text)
        Assert.Equal("N", gen2.Element("AuditedByAccountantFlg").Value)
        Dim holding = gen2.Element("HoldingStatus")
        Assert.Equal("1", holding.Element("NatOfCompFlg").Value)
        Assert.Null(holding.Element("SubsidiaryCompDetail"))
        ' The key person has neither pin nor foreign zip: the address ends with its state.
        Dim addr = gen2.Element("KeyPersons").Elements().Single().Element("AddressDetailWithZipCode")
        Assert.Equal("MYSURU", addr.Element("CityOrTownOrDistrict").Value)
        Assert.Null(addr.Element("CountryCode"))
        ' The owner abroad has a foreign zip of letters and digits.
        Dim owner = gen2.Element("OwnershipInfo").Elements().Single().Element("AddressDetailWithZipCode")
        Assert.Equal("44", owner.Element("CountryCode").Value)
        Assert.Equal("SW1A 1AA", owner.Element("ZipCode").Value)
    End Sub

    <Fact>
    Public Sub WritesTheAuditInfoOfAnAuditorWithoutFirmRegistrationNumber()
        Dim text = ""
        Dim audit = Generate("Z6Q2024-25", text).Element("PartA_GEN2For6").Element("AuditInfo")
        Assert.Equal("IYER AND CO", audit.Element("AudFrmName").Value)
        Assert.Null(audit.Element("AudFrmRegNo"))
        Assert.Equal("AAAFI4567D", audit.Element("AudFrmPAN").Value)
    End Sub

    <Fact>
    Public Sub WritesAQuotedPayeeNameACeasedShareholderAndBullionWithoutQuantity()
        Dim text = ""
        Dim z = Generate("Z6R2024-25", text)
        Dim payee = z.Element("PARTA_PL").Element("DebitsToPL").Element("DebitPlAcnt").Element("OthersPANNotAvlblDtl").Elements().Single()
        Assert.Equal("SHREE ""GANESH"" TRADERS", payee.Element("Name").Value)
        Assert.Equal("5000", payee.Element("Amount").Value)
        ' The shareholder's PAN is stored in descr, as in the other ScheduleSH arrays.
        Dim ceased = z.Element("ScheduleSH").Descendants("SHDtlsAnyTimePrevYearUC").Single().Elements().Single()
        Assert.Equal("ABCPS1111K", ceased.Element("PAN").Value)
        Assert.Equal("2023-12-31", ceased.Element("CeaseShareholderDate").Value)
        Assert.Equal("0", z.Element("ScheduleAL").Descendants("Quantity").Single().Value)
    End Sub
End Class

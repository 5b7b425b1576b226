Imports System.IO
Imports Xunit

Public Class JsonReaderTests
    ' Runs iTaxJsonReader.exe <json> <name> and returns the lines of install\<name>.txt.
    Private Shared Function Convert(json As String) As String()
        Dim name = "t026_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim txt = Path.Combine(Install, name & ".txt")
        Assert.Equal(0, RunProgram("iTaxJsonReader.exe", 60, json, name))
        Dim lines = File.ReadAllLines(txt)
        File.Delete(txt)
        Return lines
    End Function

    Private Shared Function Sample(file As String) As String
        Return Path.GetFullPath(Path.Combine(Install, "..", "sample", "JsonReader", file))
    End Function

    <Fact>
    Public Sub PrefillGivesRowsFromNameToPartnership()
        Dim l = Convert(Sample("prefill.json"))
        Assert.Equal(34, l.Length)
        Assert.Equal("Name of Assessee|RAVI KUMAR|RAVI||KUMAR|||", l(0))
        Assert.Equal("PAN|ABCDE1234F||||||", l(3))
        Assert.Equal("Pincode|226001||||||", l(11))
        Assert.Equal("Aadhar|123412341234||||||", l(19))
        Assert.Equal("Bank Account Details|1234567890|SBIN0000001|STATE BANK|true|||", l(21))
        Assert.Equal("Company Directorship Details|U|D|ACME LTD|AAACA1234A|01234567||", l(23))
        Assert.Equal("Shareholding in Companies|D|BETA PVT LTD|AAACB1234B|10|100||", l(25))
        Assert.Equal("Nature of Business|RAVI TRADERS|09028|||||", l(27))
        Assert.Equal("Partnership Details|KUMAR AND CO|AAAFK1234K|50|N|||", l(33))
    End Sub

    <Fact>
    Public Sub PrefillCityRowTakesTheCityNotTheLocality()
        Dim l = Convert(Sample("prefill.json"))
        Assert.Equal("Address Line3|HAZRATGANJ||||||", l(6))
        Assert.Equal("City|LUCKNOW||||||", l(8))
    End Sub

    <Fact>
    Public Sub ReturnGivesAssesseePanAndVerifierPanInTheirRows()
        Dim l = Convert(Sample("return.json"))
        Assert.Equal(23, l.Length)
        Assert.Equal("Status|F||ZALVERIX4||||", l(1))
        Assert.Equal("PAN|AAAFK1234K||||||", l(3))
        Assert.Equal("Address Line2|HAZRATGANJ||||||", l(5))
        Assert.Equal("Date of Bith/Incorporation|2010-04-01||||||", l(15))
        Assert.Equal("Authorised Person PAN|ABCDE1234F||||||", l(18))
        Assert.Equal("Bank Account Details|1234567890|SBIN0000001|STATE BANK|true|||", l(21))
    End Sub

    <Fact>
    Public Sub ReturnTakesLowestFormWithPersonAndRefundUnderIt()
        Dim f = Path.Combine(NewFolder(), "r.json")
        File.WriteAllText(f, "{""ZALVERIX"":{""ZALVERIX2"":{},""ZALVERIX1"":{""PersonalInfo"":{""AssesseeName"":{""FirstName"":""A""},""PAN"":""P1"",""Status"":""X"",""Address"":{}}," &
            """Verification"":{""Declaration"":{""AssesseeVerPAN"":""P1"",""Capacity"":""S""}},""Refund"":{""BankAccountDtls"":{}}}}}")
        Dim l = Convert(f)
        Assert.Equal("Status|I||ZALVERIX1||||", l(1))
        Assert.Equal("Authorised Person Capacity|S||||||", l(17))
        Assert.Equal("Bank Account Details|||||||", l(21))
    End Sub
End Class

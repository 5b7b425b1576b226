Imports System.IO
Imports Xunit

Public Class StatementTests
    ' Runs iTaxAISJsonReader.exe <json> <name> and returns the lines of install\<name>.txt (Nothing if none).
    Private Shared Function Convert(json As String) As String()
        Dim name = "t023_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim txt = Path.Combine(Install, name & ".txt")
        Assert.Equal(0, RunProgram("iTaxAISJsonReader.exe", 60, json, name))
        If Not File.Exists(txt) Then Return Nothing
        Dim lines = File.ReadAllLines(txt)
        File.Delete(txt)
        Return lines
    End Function

    Private Shared Function Sample(file As String) As String
        Return Path.GetFullPath(Path.Combine(Install, "..", "sample", "JsonReader", file))
    End Function

    Private Const Sal = "partB|Salary|Sections|tdsTcs|TDS/TCS Information|Salary received (Section 192)|"
    Private Const Pay = "partB|Tax paid|Sections|paymentOfTaxes|Payment of Taxes|Advance tax|"

    <Fact>
    Public Sub RawStatementCutsAtAmountNumbersL1AndSplitsPayments()
        Dim l = Convert(Sample("statement.json"))
        Assert.Equal(17, l.Length)
        Assert.Equal("metadata|loggedInPan|ABCDE1234F", l(0))
        Assert.Equal("header|Annual Information Statement|columnData|ABCDE1234F|RAVI KUMAR|2022-23", l(5))
        Assert.Equal("partA|Part A|General Information|columnData|01/01/1980|9876543210", l(7))
        Assert.Equal(Sal & "L2|columnLabel|SR. NO.|INFORMATION SOURCE|AMOUNT", l(8))
        Assert.Equal(Sal & "L2|columnData|1|ACME LTD (DELA12345B)|900000", l(9))
        Assert.Equal(Sal & "L2|columnData|2|BETA LTD (DELB12345C)|120000", l(10))
        Assert.Equal(Sal & "L1|columnLabel|SR. NO.|QUARTER|AMOUNT PAID", l(11))
        Assert.Equal(Sal & "L1|columnData|2|Q2|225000", l(13))
        Assert.Equal(Pay & "L1|columnData|1|0510308|15/09/2022|15000", l(15))
        Assert.Equal(Pay & "L1|columnData|2|0510308|15/12/2022|20000", l(16))
    End Sub

    <Fact>
    Public Sub WrappedStatementWritesAllColumns()
        Dim l = Convert(Sample("statement_wrapped.json"))
        Assert.Equal(17, l.Length)
        Assert.Equal("metadata|utilityVersion|1.1", l(3))
        Assert.Equal(Sal & "L2|columnData|2|BETA LTD (DELB12345C)|120000|Active", l(10))
        Assert.Equal(Sal & "L1|columnLabel|SR. NO.|QUARTER|AMOUNT PAID|STATUS", l(11))
        Assert.Equal(Sal & "L1|columnData|x|Q1|225000|A", l(12))
        Assert.Equal(Pay & "L2|columnData|2|0510308|15/12/2022|20000", l(16))
    End Sub

    <Fact>
    Public Sub StatementWithoutHeaderWritesNothingAndNoMetadataLines()
        Dim d = NewFolder()
        File.WriteAllText(Path.Combine(d, "a.json"), "{""partA"":{},""partB"":{}}")
        Assert.Null(Convert(Path.Combine(d, "a.json")))
        File.WriteAllText(Path.Combine(d, "b.json"), "{""header"":{""title"":""T"",""columnLabel"":[],""columnData"":[]},""partA"":{""columnLabel"":[],""columnData"":[]},""partB"":{}}")
        Assert.Equal({"header||columnLabel", "header||columnData", "partA|||columnLabel", "partA|||columnData"}, Convert(Path.Combine(d, "b.json")))
    End Sub
End Class

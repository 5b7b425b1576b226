Imports System.Data.Odbc
Imports System.IO
Imports Xunit

Public Class XMLReadTests
    Private Shared ReadOnly SampleXml As String = Path.Combine(Install, "XMLRead", "ITR1_ABCDE1234F.xml")
    Private Shared ReadOnly Dump As String = Path.Combine(Install, "BSFor6.Txt")

    ' XMLFiles.ini as the caller writes it: [Total] TotalFile = n picks [FName] File<n>.
    Private Shared Sub WriteIni(ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(Install, "XMLFiles.ini"), lines)
        File.Delete(Dump)
    End Sub

    ' Rows of a table of data\Temp.mdb, read through the suite's Access driver.
    Private Shared Function Rows(sql As String) As List(Of String)
        Environment.SetEnvironmentVariable("ODBCSYSINI", Install)
        Dim result As New List(Of String)
        Using cn As New OdbcConnection("Driver={Microsoft Access Driver (*.mdb)};DBQ=" & Install & "\data\Temp.mdb")
            cn.Open()
            Using rd = New OdbcCommand(sql, cn).ExecuteReader()
                While rd.Read()
                    result.Add(String.Join("|", Enumerable.Range(0, rd.FieldCount).Select(Function(i) rd(i).ToString())))
                End While
            End Using
        End Using
        Return result
    End Function

    <Fact>
    Public Sub ImportsTheReturnsTablesAndDumpAndASecondRunReplacesThem()
        WriteIni("[Total]", "TotalFile=1", "[FName]", "File1=" & SampleXml)
        Assert.Equal(0, RunProgram("XMLRead.exe", 60))
        Dim other = Path.Combine(NewFolder(), "ITR1_PQRST6789K.XML")
        File.WriteAllText(other, File.ReadAllText(SampleXml).Replace("ABCDE1234F", "PQRST6789K").Replace("ASHA", "BALA"))
        WriteIni("[Total]", "TotalFile=1", "[FName]", "File1=" & other)
        Assert.Equal(0, RunProgram("XMLRead.exe", 60))

        Assert.Equal({"0|PQRST6789K|1975-06-15|0"}, Rows("select * from PersonalInfo"))
        Assert.Equal({"BALA|RAO|0"}, Rows("select * from AssesseeName"))
        Assert.Equal({"11|2019-07-31|0"}, Rows("select ReturnFileSec, DueDate1OfFiling, ITR1_Id from FilingStatus"))
        Assert.Empty(Rows("select * from TDSonSalary"))
        Dim lines = File.ReadAllLines(Dump)
        Assert.Equal(8, lines.Length)
        Assert.Contains("PersonalInfo | 0 | PQRST6789K | 1975-06-15 | 0", lines)
        Assert.Contains("TDSonSalary | 0 | 850000 | 62000 | 0", lines)
    End Sub

    <Fact>
    Public Sub WithoutTotalFileItReadsFile0()
        WriteIni("[FName]", "File0=" & SampleXml)
        Assert.Equal(0, RunProgram("XMLRead.exe", 60))
        Assert.Contains("AssesseeName | ASHA | RAO | 0", File.ReadAllLines(Dump))
        Assert.Equal({"ASHA|RAO|0"}, Rows("select * from AssesseeName"))
    End Sub

    <Fact>
    Public Sub AFileWithoutXmlInItsNameStopsAtTheMessageWritingNothing()
        Dim txt = Path.Combine(NewFolder(), "ITR1.txt")
        File.Copy(SampleXml, txt)
        WriteIni("[Total]", "TotalFile=1", "[FName]", "File1=" & txt)
        Dim mdb = File.ReadAllBytes(Path.Combine(Install, "Data", "Temp.mdb"))
        ' The message box waits for the user, so the program is still running at the time-out.
        Assert.Equal(-1, RunProgram("XMLRead.exe", 10))
        Assert.False(File.Exists(Dump))
        Assert.Equal(mdb, File.ReadAllBytes(Path.Combine(Install, "Data", "Temp.mdb")))
    End Sub

    <Fact>
    Public Sub AMissingXmlFileStopsAtTheErrorMessage()
        WriteIni("[Total]", "TotalFile=1", "[FName]", "File1=" & Path.Combine(NewFolder(), "ITR1.xml"))
        ' The error box waits for the user, so the program does not end as if the import succeeded.
        Assert.Equal(-1, RunProgram("XMLRead.exe", 10))
    End Sub
End Class

Imports System.IO
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports Xunit

Public Class ITRVTests
    ' A one-page PDF locked with one password for user and owner, as the portal sends an ITR-V.
    Private Shared Sub WriteLockedPdf(file As String, password As String)
        Using ms As New MemoryStream()
            Dim doc As New Document()
            PdfWriter.GetInstance(doc, ms)
            doc.Open()
            doc.Add(New Paragraph("ITR-V acknowledgement"))
            doc.Close()
            Using outp = System.IO.File.Create(file)
                Dim pw = Text.Encoding.ASCII.GetBytes(password)
                PdfEncryptor.Encrypt(New PdfReader(ms.ToArray()), outp, pw, pw, PdfWriter.AllowPrinting, PdfWriter.STRENGTH128BITS)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DecryptsTheDownloadedItrvWithPanAndDateOfBirth()
        Dim data = NewFolder()
        Directory.CreateDirectory(Path.Combine(data, "ITRV"))
        WriteLockedPdf(Path.Combine(data, "ITRV", "ABCDE1234F2018-19.pd"), "abcde1234f01011800".Replace("1800", "0001"))
        Assert.Equal(0, RunProgram("iTAXiTRV.exe", 60, data, "ABCDE1234F", "2018-19", "01/01/1800"))
        Dim pdf = Path.Combine(data, "ITRV", "ABCDE1234F2018-19.pdf")
        Assert.True(File.Exists(pdf))
        Assert.False(File.Exists(Path.Combine(data, "ITRV", "ABCDE1234F2018-19.pd")))
        Assert.False(New PdfReader(pdf).IsEncrypted())
    End Sub

    <Fact>
    Public Sub WritesNothingWithoutTheFileOrAllFourArguments()
        Dim data = NewFolder()
        Directory.CreateDirectory(Path.Combine(data, "ITRV"))
        Assert.Equal(0, RunProgram("iTAXiTRV.exe", 60, data, "ABCDE1234F", "2018-19", "01/01/1990"))
        WriteLockedPdf(Path.Combine(data, "ITRV", "ABCDE1234F2018-19.pd"), "abcde1234f01011990")
        Assert.Equal(0, RunProgram("iTAXiTRV.exe", 60, data, "ABCDE1234F", "2018-19"))
        Assert.Equal({"ABCDE1234F2018-19.pd"}, Directory.GetFiles(Path.Combine(data, "ITRV")).Select(Function(f) Path.GetFileName(f)).ToArray())
    End Sub
End Class

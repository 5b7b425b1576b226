Imports System.IO
Imports System.Threading
Imports Xunit

Public Class CheckTanTests
    ' Presses Enter on the message box titled caption (xdotool, on the test's display) until done is set; true if it was seen.
    Private Shared Function AnswerMessageBox(caption As String, done As ManualResetEvent) As Boolean
        Dim seen = False
        While Not done.WaitOne(500)
            Dim p = Process.Start(New ProcessStartInfo("xdotool", "search --name """ & caption & """ windowfocus key Return") With {.UseShellExecute = False})
            p.WaitForExit()
            seen = seen Or p.ExitCode = 0
        End While
        Return seen
    End Function

    <Fact>
    Public Sub ShowsTheTanClientsReplyForTheTanOfTheSiteIniAndEnds()
        Dim data = NewFolder()
        File.WriteAllText(Path.Combine(data, "itaxsite.ini"), "[CHALLAN]" & vbLf & "TAN=abcd 12345-e" & vbLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), "C:\" & vbLf & data)
        File.WriteAllText(Path.Combine(Install, "GetTAN-Client.txt"), "ABCD12345E=TEST DEDUCTOR" & vbLf)
        Dim done As New ManualResetEvent(False)
        Dim answer = Tasks.Task.Run(Function() AnswerMessageBox("JALRIVIA TAN Verification", done))
        Dim rc = RunProgram("CheckTAN.exe", 60)
        done.Set()
        Assert.Equal(0, rc)
        Assert.True(answer.Result)
        Assert.Equal("TAN : ABCD12345E" & vbLf & "Name : TEST DEDUCTOR" & vbLf & "Error if any:null" & vbLf, File.ReadAllText(Path.Combine(Install, "a.txt")))
        Assert.False(File.Exists(Path.Combine(Install, "CheckTan.bat")))
    End Sub
End Class

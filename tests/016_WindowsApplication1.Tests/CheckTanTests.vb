Imports System.IO
Imports System.Threading
Imports Xunit

Public Class CheckTanTests
    ' The text of the message box titled caption, copied as the box offers (Ctrl+C, on the test's display); then Enter closes it.
    Private Shared Function MessageBoxText(caption As String) As String
        For i = 1 To 120
            Process.Start(New ProcessStartInfo("xdotool", "search --name """ & caption & """ windowfocus key ctrl+c") With {.UseShellExecute = False}).WaitForExit()
            Dim text = Clipboard.GetText()
            If text.Contains(caption) Then
                Process.Start(New ProcessStartInfo("xdotool", "search --name """ & caption & """ windowfocus key Return") With {.UseShellExecute = False}).WaitForExit()
                Return text
            End If
            Thread.Sleep(500)
        Next
        Return ""
    End Function

    <Fact>
    Public Sub ShowsTheTanClientsReplyForTheTanOfTheSiteIniAndEnds()
        Dim data = NewFolder()
        File.WriteAllText(Path.Combine(data, "itaxsite.ini"), "[CHALLAN]" & vbLf & "TAN=abcd 12345-e" & vbLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), "C:\" & vbLf & data)
        File.WriteAllText(Path.Combine(Install, "GetTAN-Client.txt"), "ABCD12345E=TEST DEDUCTOR" & vbLf)
        Dim shown = Tasks.Task.Run(Function() MessageBoxText("JALRIVIA TAN Verification"))
        Assert.Equal(0, RunProgram("CheckTAN.exe", 60))
        Dim line = "---------------------------" & vbLf
        Assert.Equal(line & "JALRIVIA TAN Verification" & vbLf & line & "TAN : ABCD12345E" & vbLf & "Name : TEST DEDUCTOR" & vbLf & vbLf & vbLf & line & "OK   " & vbLf & line, shown.Result)
        Assert.False(File.Exists(Path.Combine(Install, "CheckTan.bat")))
    End Sub

    <Fact>
    Public Sub KeepsPollingWhileTheReplyCannotBeCopied()
        Dim data = NewFolder()
        File.WriteAllText(Path.Combine(data, "itaxsite.ini"), "[CHALLAN]" & vbLf & "TAN=ABCD12345E" & vbLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), data)
        File.WriteAllText(Path.Combine(Install, "GetTAN-Client.txt"), "ABCD12345E=TEST DEDUCTOR" & vbLf)
        File.Delete(Path.Combine(Install, "a.txt"))
        File.Delete(Path.Combine(Install, "b.txt"))
        ' While b.txt is a folder holding a folder a.txt the reply cannot be copied, as on Windows while the client holds a.txt.
        Dim b = Directory.CreateDirectory(Path.Combine(Install, "b.txt", "a.txt")).Parent
        Dim ended = False
        Dim user = Tasks.Task.Run(Sub()
                                      While Not ended AndAlso Not File.Exists(Path.Combine(Install, "a.txt"))
                                          Thread.Sleep(100)
                                      End While
                                      Thread.Sleep(1000)
                                      b.MoveTo(b.FullName & "-old")
                                      b.Delete(True)
                                      While Not ended ' Enter closes the box that shows the reply
                                          Process.Start(New ProcessStartInfo("xdotool", "search --name ""JALRIVIA TAN Verification"" windowfocus key Return") With {.UseShellExecute = False}).WaitForExit()
                                          Thread.Sleep(500)
                                      End While
                                  End Sub)
        Assert.Equal(0, RunProgram("CheckTAN.exe", 60))
        ended = True
        user.Wait()
        Assert.False(File.Exists(Path.Combine(Install, "CheckTan.bat")))
    End Sub
End Class

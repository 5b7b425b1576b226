Imports System.Diagnostics
Imports System.IO
Imports Xunit

' iTAXOnline.exe: opens the client databases named by Settings.ini, shows "Reprocessing......., Please Wait...",
' waits 24 s, then shows "Press Here to Continue...."; clicking it ends the program.
Public Class OnlineTests
    ' Keeps clicking (xdotool, on the test's X display) where Button1 appears until the program ends.
    Private Shared Sub RunsUntilContinueIsPressed(ParamArray args() As String)
        Dim data = NewFolder()
        For Each f In {"company.mdb", "balance.mdb"}
            File.Copy(Path.Combine(Install, "Data", f), Path.Combine(data, f))
        Next
        File.WriteAllText(Path.Combine(Install, "Settings.ini"), $"[DBTYPE]{vbLf}DB=MDB{vbLf}[JALRIVIA]{vbLf}GLSERVER={data}{vbLf}")
        Dim done = False
        Dim clicker = Task.Run(Sub()
                                   Do Until done
                                       Process.Start(New ProcessStartInfo("xdotool", "search --name ^iTAX$ mousemove --window %1 658 141 click 1") With {.UseShellExecute = False, .RedirectStandardError = True}).WaitForExit()
                                       Threading.Thread.Sleep(1000)
                                   Loop
                               End Sub)
        Dim sw = Stopwatch.StartNew()
        Dim rc = RunProgram("iTAXOnline.exe", 90, args)
        done = True : clicker.Wait()
        Assert.Equal(0, rc)
        Assert.InRange(sw.Elapsed.TotalSeconds, 24, 60)
        Assert.True(Directory.Exists(Path.Combine(data, "ITRV")))
    End Sub

    <Fact>
    Public Sub OpensTheDatabasesAndEndsWhenContinueIsPressed()
        RunsUntilContinueIsPressed()
    End Sub

    <Fact>
    Public Sub WithAPanArgumentOpensThemFromTheTimer()
        RunsUntilContinueIsPressed("PAN")
    End Sub
End Class

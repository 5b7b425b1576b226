Imports System.Diagnostics
Imports System.IO
Imports Xunit

' iTAXOnline.exe: opens the client databases named by Settings.ini, shows "Reprocessing......., Please Wait...",
' waits 24 s, then shows "Press Here to Continue...."; clicking it ends the program.
Public Class OnlineTests
    ' Without an argument the databases are opened at load and again from the timer (here the SQL Server ones);
    ' keeps clicking (xdotool, on the test's X display) where Button1 appears until the program ends.
    <Fact>
    Public Sub OpensTheDatabasesTwiceAndEndsWhenContinueIsPressed()
        Dim data = NewFolder()
        File.WriteAllText(Path.Combine(Install, "Settings.ini"), $"[DBTYPE]{vbLf}DB=SQL{vbLf}[JALRIVIA]{vbLf}GLSERVER={data}{vbLf}")
        Dim done = False
        Dim clicker = Task.Run(Sub()
                                   Do Until done
                                       Process.Start(New ProcessStartInfo("xdotool", "search --name ^iTAX$ mousemove --window %1 658 141 click 1") With {.UseShellExecute = False, .RedirectStandardError = True}).WaitForExit()
                                       Threading.Thread.Sleep(1000)
                                   Loop
                               End Sub)
        Dim sw = Stopwatch.StartNew()
        Dim rc = RunProgram("iTAXOnline.exe", 90)
        done = True : clicker.Wait()
        Assert.Equal(0, rc)
        Assert.InRange(sw.Elapsed.TotalSeconds, 24, 60)
        Assert.True(Directory.Exists(Path.Combine(data, "ITRV")))
    End Sub
End Class

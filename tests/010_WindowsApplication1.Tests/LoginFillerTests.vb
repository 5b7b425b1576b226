Imports System.IO
Imports System.Windows.Forms
Imports Xunit

Public Class LoginFillerTests
    ' Form1 runs in the test process (it never ends by itself), so Drive.txt goes beside the test host.
    ' Mono's WebBrowser has no engine (Mono.NullBrowser): Navigate to the PORTAL address returns without a request,
    ' so the test checks what Form1_Load read from <Drive.txt folder>\itaxsite.ini and that the form is up.
    <Fact>
    Public Sub StartReadsTheSiteIniOfTheDriveTxtFolder()
        Dim data = NewFolder(), drive = Path.Combine(Application.StartupPath, "Drive.txt")
        File.WriteAllText(Path.Combine(data, "itaxsite.ini"), "[MDA]" & vbLf & "PAN=ABCDE1234F" & vbLf & "PASS=pw" & vbLf & "DOB=01/01/1990" & vbLf & "YEAR=2019-20" & vbLf & "ZALVERIX=4" & vbLf & "DIGITAL=1" & vbLf & "PORTAL=http://127.0.0.1:8010" & vbLf)
        File.WriteAllText(drive, data)
        Try
            Using f As New WindowsApplication1.Form1()
                f.Show()
                Assert.True(f.Visible)
                Assert.Equal({"ABCDE1234F", "pw", "01/01/1990", "2019-20", "ZALVERIX-4", "Y"}, {f.tempPan, f.TempPass, f.TempDOB, f.TempYr, f.TempZALVERIX, f.TempDSC})
            End Using
        Finally
            File.Delete(drive)
        End Try
    End Sub
End Class

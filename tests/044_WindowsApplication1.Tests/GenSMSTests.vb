Imports System.IO
Imports Xunit

Public Class GenSMSTests
    Private ReadOnly TempS As String = Path.Combine(Install, "TempS.ini")

    <Fact>
    Public Sub SendSmsReportsTheGatewaysAnswerInTempSIni()
        Using New SoapStandIn(18722)
            Assert.Equal(0, RunProgram("GenSMS.exe", 60, "Send_SMS", "C1001", "smsuser", "sms@123", "9876543210", "Return#filed", "10:30#AM"))
        End Using
        Assert.Equal({"[JALRIVIA]", "Response=True"}, File.ReadAllLines(TempS))
        Assert.EndsWith("C1001" & vbTab & "9876543210" & vbTab & "10:30 AM" & vbTab & "Return filed",
                        File.ReadAllLines(Path.Combine(Install, "services", "sms-sent.txt")).Last())
    End Sub

    <Fact>
    Public Sub IdSmsWritesTheClientsSenderTextToTheGivenFile()
        Dim outFile = Path.Combine(NewFolder(), "id.txt")
        Using New SoapStandIn(18722)
            Assert.Equal(0, RunProgram("GenSMS.exe", 60, "ID_SMS", "C1002", outFile))
        End Using
        Assert.Equal("PATILCA", File.ReadAllText(outFile))
    End Sub

    <Fact>
    Public Sub AFailedCallLeavesNoEarlierResponseBehind()
        File.WriteAllText(TempS, "[JALRIVIA]" & vbCrLf & "Response=True" & vbCrLf)
        RunProgram("GenSMS.exe", 60, "Send_SMS", "C1001", "smsuser", "sms@123", "9876543210", "Hi", "now")
        Assert.False(File.Exists(TempS))
    End Sub
End Class

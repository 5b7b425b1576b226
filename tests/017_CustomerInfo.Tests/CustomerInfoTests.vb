Imports System.Diagnostics
Imports System.Threading
Imports Xunit

' customerinfo.exe runs from its start; the form is driven as a user would, with xdotool on the X display.
Public Class CustomerInfoTests
    Private Shared Function X(args As String) As String
        Dim psi As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return o
        End Using
    End Function

    ''' <summary>Waits for a window (each control is one) of that name and clicks it, or returns its id.</summary>
    Private Shared Function Window(name As String, Optional click As Boolean = True) As String
        For i = 1 To 120
            Dim w = X($"search --name ""^{name}$""").Split(ChrW(10))(0)
            If w <> "" Then
                Thread.Sleep(500)
                If click Then X($"mousemove --window {w} 5 5 click 1")
                Return w
            End If
            Thread.Sleep(250)
        Next
        Throw New TimeoutException(name)
    End Function

    Private Shared Sub Client(id As Integer, mobile As String)
        Sql("jalrivia", $"delete from U_CodeMst where U_id = {id}; insert into U_CodeMst values ({id}, 'Test Firm', 'A. Owner', '1 Road', '', '', 'Pune', '{mobile}', '', '', '', '', 'a@example.com');")
        Sql("lanlefen_net", $"delete from CustomerInfo where U_ID = {id};")
        WriteClient(id, "")
    End Sub

    ''' <summary>Starts the program, picks the first customer type and state with the keyboard, clicks Save and the message's OK.</summary>
    Private Shared Function SaveWithTypeAndState() As Tasks.Task(Of Integer)
        Dim run = Tasks.Task.Run(Function() RunProgram("customerinfo.exe", 90))
        X("windowfocus " & Window("JALRIVIA Customer Information", False))
        Thread.Sleep(500)
        X("key Down Tab Tab Tab Tab Tab Tab Tab Down")
        Window("Save")
        Window("OK")
        Return run
    End Function

    <Fact>
    Public Sub EndsAtOnceWhenRegisteredOrWithoutClientAndMarksAKnownClient()
        Client(1701, "9800001701")
        WriteClient(1701, "", "1")
        Assert.Equal(0, RunProgram("customerinfo.exe", 30))
        WriteClient(0, "")
        Assert.Equal(0, RunProgram("customerinfo.exe", 30))
        Client(1702, "9800001702")
        Sql("lanlefen_net", "insert into CustomerInfo (Sno, U_ID) values (0, 1702);")
        Assert.Equal(0, RunProgram("customerinfo.exe", 30))
        Assert.True(Registered(0))
    End Sub

    <Fact>
    Public Sub SavesThePrefilledFormAsTheNextCustomerInfoRow()
        Client(1703, "9800001703")
        Dim sno = CInt(Sql("lanlefen_net", "select ifnull(max(Sno), 0) + 1 from CustomerInfo;"))
        Assert.NotEqual(-1, SaveWithTypeAndState().Result) ' ends (Mono may exit 255 from a message box's finalizer at End)
        Assert.Equal($"{sno}|Test Firm|Chartered Accountant|A. Owner|Pune|Andaman and Nicobar Islands|9800001703|a@example.com",
                     Sql("lanlefen_net", "select Sno, FirmComp, FCType, OwnerName, City, State, RegMobile, eMail from CustomerInfo where U_ID = 1703;"))
        Assert.True(Registered(0))
    End Sub

    <Fact>
    Public Sub RefusesToSaveWithoutARegisteredMobile()
        Client(1704, "")
        Dim run = SaveWithTypeAndState()
        Window("Back")
        Assert.NotEqual(-1, run.Result)
        Assert.Equal("0", Sql("lanlefen_net", "select count(*) from CustomerInfo where U_ID = 1704;"))
        Assert.False(Registered(0))
    End Sub
End Class

Imports System.Diagnostics
Imports System.IO
Imports System.Threading
Imports System.Xml.Linq
Imports Xunit

' Each test starts ZALVERIX4S.exe on the sample MDATempN.mdb and works its form as a user would
' (xdotool on the X display): Browse, a path typed into the Save As dialog, Generate.
Public Class ZALVERIX4STests
    Private Shared Function Xdo(ParamArray a() As String) As String
        Dim psi As New ProcessStartInfo("xdotool", String.Join(" ", a)) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p = Process.Start(psi)
            Dim o = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return o.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
        End Using
    End Function

    Private Shared Function Win(title As String) As String
        For i = 1 To 60
            Dim w = Xdo("search", "--name", "'^" & title & "$'")
            If w IsNot Nothing Then Thread.Sleep(1000) : Return w
            Thread.Sleep(500)
        Next
        Throw New TimeoutException(title)
    End Function

    ' Runs the program for the client code in itax.net, types the path into Save As.
    Private Shared Function Generate(code As String, typed As String) As Integer
        Dim dir = NewFolder()
        File.WriteAllText(Path.Combine(dir, "itax.net"), code & vbCrLf)
        File.WriteAllText(Path.Combine(Install, "Drive.txt"), dir & vbCrLf)
        Dim run = Tasks.Task.Run(Function() RunProgram("ZALVERIX4S.exe", 90))
        Dim w = Win("ZALVERIX-4S")
        Xdo("mousemove", "--window", w, "461", "26", "click", "1")
        Dim d = Win("Save As")
        Xdo("type", "--window", d, typed)
        Xdo("key", "--window", d, "Return")
        Thread.Sleep(1000)
        Xdo("mousemove", "--window", w, "394", "58", "click", "1")
        Return run.Result
    End Function

    Private Shared Function Val(x As XDocument, name As String) As String
        Return x.Descendants(name).First().Value
    End Function

    <Fact>
    Public Sub GeneratesTheAy2015ReturnWithPresumptiveIncomeAndTrade()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("C0012015-16", xml))
        Dim x = XDocument.Load(xml)
        Assert.Equal("ZALVERIX-4S", Val(x, "FormName"))
        Assert.Equal("6000000", Val(x, "GrsTrnOverOrReceipt"))
        Assert.Equal("480000", Val(x, "TotPersumptiveInc44AD"))
        Assert.Equal("0", Val(x, "TotPersumInc44AE"))
        Assert.Equal("150000", Val(x, "TotSundryDbtAmt"))
        Assert.Equal("0102", Val(x, "Code"))
        Assert.Equal("Asha Traders", Val(x, "TradeName"))
        Assert.Equal("25551234", Val(x, "PhoneNo")) ' a number without STD code is kept
        Assert.Empty(x.Descendants("AssesseeRep"))
    End Sub

    <Fact>
    Public Sub GeneratesTheAy2019ReturnInTheLaterLayout()
        Dim xml = Path.Combine(NewFolder(), "r.xml")
        Assert.Equal(0, Generate("C0022019-20", xml))
        Dim x = XDocument.Load(xml)
        Assert.Equal("ZALVERIX-4", Val(x, "FormName"))
        Assert.Equal("90000", Val(x, "TotPersumInc44AE")) ' the two VEHTN vehicles
        Assert.Equal("204000", Val(x, "IncChargeableUnderBus")) ' 64000 + 50000 + the 90000 of the vehicles, counted once
        Assert.Equal("50000", Val(x, "TotPersumptiveInc44ADA"))
        Assert.Equal("650000", Val(x, "TotalAssets"))
        Assert.Equal("Iyer Transport", Val(x, "TradeName1"))
        Assert.Equal("Meena Iyer", Val(x, "RepName"))
        Assert.Equal("Y", Val(x, "AsseseeRepFlg"))
        Assert.Equal("500", Val(x, "TotalTCS"))
        Assert.Empty(x.Descendants("ReturnType"))
    End Sub
End Class

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit

' ExternalIP.exe reaches its fixed IP page through http_proxy (honoured by Mono's WebClient): a loopback
' server answers it, or a closed loopback port stands for the page being down. No run calls the address.
Public Class ExternalIPTests
    Implements IDisposable

    Private ReadOnly Page As New TcpListener(IPAddress.Loopback, 0)

    Public Sub New()
        Page.Start()
        Dim t As New Threading.Thread(
            Sub()
                Try
                    Do
                        Using c = Page.AcceptTcpClient(), s = c.GetStream(), r As New StreamReader(s)
                            While r.ReadLine() <> "" : End While
                            Dim b = Encoding.ASCII.GetBytes("HTTP/1.0 200 OK" & vbCrLf & vbCrLf & "<body>Current IP Address: 198.51.100.7</body>")
                            s.Write(b, 0, b.Length)
                        End Using
                    Loop
                Catch
                End Try
            End Sub)
        t.IsBackground = True
        t.Start()
        PageUp(True)
        File.Delete(Path.Combine(Install, "itax_app.mht"))
    End Sub

    Private Sub PageUp(up As Boolean)
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        Dim port = If(up, CType(Page.LocalEndpoint, IPEndPoint).Port, CType(closed.LocalEndpoint, IPEndPoint).Port)
        closed.Stop()
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Page.Stop()
    End Sub

    Private Shared Sub Client(id As Integer, city As String, package As String, ParamArray per() As String)
        Sql("jalrivia", $"delete from U_CodeMst where U_id = {id}; insert into U_CodeMst (U_id, F_City) values ({id}, '{city}');")
        Sql("lanlefen_net", $"delete from jalrivia_per where packag = '{package}'; delete from CustomerInfo where U_ID = {id};" &
            String.Join("", per.Select(Function(v) $"insert into jalrivia_per (closed, cityname, OPTI, Showtt, packag) values ({v}, '{package}');")))
        WriteClient(id, package)
    End Sub

    Private Shared Function Counter() As String
        Dim f = Path.Combine(Install, "JALRIVIATool.exe")
        Return If(File.Exists(f), File.ReadAllLines(f).FirstOrDefault(Function(l) l.StartsWith("ITAX_APP=")), Nothing)
    End Function

    <Fact>
    Public Sub WritesTheExternalIpIntoTheGivenIni()
        WriteClient(0, "")
        Dim ini = Path.Combine(NewFolder(), "ip.ini")
        Assert.Equal(0, RunProgram("ExternalIP.exe", 60, ini))
        Assert.Contains("PP=198.51.100.7", File.ReadAllText(ini))
        PageUp(False)
        File.Delete(ini)
        Assert.Equal(0, RunProgram("ExternalIP.exe", 60, ini))
        Assert.False(File.Exists(ini))
    End Sub

    <Fact>
    Public Sub StartsCustomerInfoWhenTheClientsCityIsSwitchedOn()
        Client(4501, "Nashik", "T45B", "0, 'Pune, Nashik', 'CUST_DET', 0")
        Sql("lanlefen_net", "insert into CustomerInfo (Sno, U_ID) values (0, 4501);")
        Assert.Equal(0, RunProgram("ExternalIP.exe", 60, Path.Combine(NewFolder(), "ip.ini")))
        Assert.True(Registered(30))
    End Sub

    <Fact>
    Public Sub StartsNothingWithoutCityOrAnOpenSwitch()
        For Each c In {({"Nashik", "1"}), ({"", "0"})}
            Client(4502, c(0), "T45C", c(1) & ", 'ALL', 'CUST_DET', 0")
            Sql("lanlefen_net", "insert into CustomerInfo (Sno, U_ID) values (0, 4502);")
            Assert.Equal(0, RunProgram("ExternalIP.exe", 60, Path.Combine(NewFolder(), "ip.ini")))
            Assert.False(Registered(5))
        Next
    End Sub

    <Fact>
    Public Sub CountsTheItaxAppPageUpToShowtt()
        Client(4503, "Pune", "T45D", "0, 'ALL', 'itax_app', 2")
        File.Delete(Path.Combine(Install, "JALRIVIATool.exe"))
        For Each expected In {"ITAX_APP=1", "ITAX_APP=2", "ITAX_APP=2"}
            Assert.Equal(0, RunProgram("ExternalIP.exe", 60, Path.Combine(NewFolder(), "ip.ini")))
            Assert.Equal(expected, Counter())
        Next
    End Sub

    <Fact>
    Public Sub GoesOnToLaterRowsWhenThePageCannotBeOpened()
        Client(4504, "Pune", "T45E", "0, 'ALL', 'ITAX_APP', 9", "0, 'ALL', 'CUST_DET', 0")
        Sql("lanlefen_net", "insert into CustomerInfo (Sno, U_ID) values (0, 4504);")
        File.WriteAllText(Path.Combine(Install, "itax_app.mht"), "<html></html>")
        Assert.Equal(0, RunProgram("ExternalIP.exe", 60, Path.Combine(NewFolder(), "ip.ini")))
        File.Delete(Path.Combine(Install, "itax_app.mht"))
        Assert.True(Registered(30))
    End Sub
End Class

' Starts the SOAP stand-in (stubs/services, install/SoapServices.exe) on a loopback port for one test
' and stops it when disposed. The port is the one the program's exe config names.
Imports System.Diagnostics
Imports System.IO

Public Class SoapStandIn
    Implements IDisposable
    Private ReadOnly p As Process

    Public Sub New(port As Integer)
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Install, "SoapServices.exe") & """ " & port)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        p = Process.Start(psi)
        p.StandardOutput.ReadLine() ' "listening"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        p.Kill()
        p.WaitForExit()
        p.Dispose()
    End Sub
End Class

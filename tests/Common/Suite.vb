' Test helper shared by the suite's VB tests: finds the install folder and starts a program
' of the suite there as a user would (Mono, MONO_IOMAP=all, the ODBC and INI stand-ins).
Imports System.Diagnostics
Imports System.IO

Public Module Suite
    Public ReadOnly Property Install As String
        Get
            Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "Suite.sln"))
                d = d.Parent
            End While
            Return Path.Combine(d.FullName, "install")
        End Get
    End Property

    ''' <summary>Starts install\exe with the arguments and waits; returns the exit code (-1 on time-out).</summary>
    Public Function RunProgram(exe As String, timeoutSeconds As Integer, ParamArray args() As String) As Integer
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Install, exe) & """")
        For Each a In args
            psi.Arguments &= " """ & a & """"
        Next
        psi.WorkingDirectory = Install
        psi.UseShellExecute = False
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("ODBCSYSINI") = Install
        ' A home of its own: Mono's file dialogs would otherwise open where an earlier run left them.
        psi.EnvironmentVariables("HOME") = NewFolder()
        Using p = Process.Start(psi)
            ' A test that fails before the program ends leaves no window behind for the next one.
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                                Try
                                                                    p.Kill()
                                                                Catch
                                                                End Try
                                                            End Sub
            If Not p.WaitForExit(timeoutSeconds * 1000) Then
                p.Kill()
                Return -1
            End If
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>A new empty folder under the system's temp folder.</summary>
    Public Function NewFolder() As String
        Dim d = Path.Combine(Path.GetTempPath(), "suite-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module

' Test helpers shared by the 045 and 017 tests: rows in the SQL Server sample databases
' (install/SqlServer/<name>.db, SQLite) and the client file install/update/JALRIVIA.ini.
Imports System.Diagnostics
Imports System.IO

Public Module Db
    ''' <summary>Runs SQL with the sqlite3 tool on install/SqlServer/db.db; returns its output.</summary>
    Public Function Sql(db As String, text As String) As String
        Dim psi As New ProcessStartInfo("sqlite3", Path.Combine(Install, "SqlServer", db & ".db"))
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Using p = Process.Start(psi)
            p.StandardInput.Write(text)
            p.StandardInput.Close()
            Dim o = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return o
        End Using
    End Function

    Public ReadOnly Property ClientIni As String
        Get
            Return Path.Combine(Install, "update", "JALRIVIA.ini")
        End Get
    End Property

    Public Sub WriteClient(id As Integer, package As String, Optional accv As String = "")
        Directory.CreateDirectory(Path.GetDirectoryName(ClientIni))
        File.WriteAllText(ClientIni, "[CLIENT]" & vbCrLf & "ID=" & id & vbCrLf & "PACKAGE=" & package & vbCrLf &
                          If(accv = "", "", "[JALRIVIA]" & vbCrLf & "ACCV=" & accv & vbCrLf))
    End Sub

    ''' <summary>Waits up to the given seconds for ACCV=1 in the client file.</summary>
    Public Function Registered(seconds As Integer) As Boolean
        Dim t = Stopwatch.StartNew()
        Do
            If File.ReadAllText(ClientIni).Contains("ACCV=1") Then Return True
            Threading.Thread.Sleep(250)
        Loop While t.Elapsed.TotalSeconds < seconds
        Return False
    End Function
End Module

Option Strict Off
Option Explicit On

' The JSON driver the ITR-2 JSON writers imply (nothing else calls them): it opens
' Jsw on ClientPath, writes the root object {"ZALVERIX":{"ZALVERIX2":{ that 026/043 read, calls the
' writers (each writes one member ending "},"), closes with the digest member and adds the digest
' as the XML return does. Sections that no writer emits are not written.
Partial Public Class frmZALVERIX3

    Private Sub CreateForm2JSON()
        Dim AY As Double = Val(Mid(Glyear, 1, 4))
        If IO.File.Exists(ClientPath) Then IO.File.Delete(ClientPath)
        Jsw = New IO.StreamWriter(New IO.FileStream(ClientPath, IO.FileMode.CreateNew))
        WriteJSON("{" & q & "ZALVERIX" & q & ":{" & q & "ZALVERIX2" & q & ":{")
        SAL_Allow_JSON()
        If AY >= 2025 Then SchCGJSON25() Else SchCGJSON()
        SchOSJSON()
        SchCFLJSON()
        GenAMTJSON()
        If AY >= 2025 Then SchSIJSON25() Else SchSIJSON()
        SchEIJSON()
        SCHPTIJSON()
        SchTR1JSON()
        SchFSIJSON()
        SchFAJSON()
        ScheduleAL_JSON()
        SchTIJSON()
        WriteJSON(q & "Digest" & q & ":" & q & "-" & q)
        WriteJSON("}}}")
        CloseJSon()

        ' Digest: iTAX_ZALVERIX.exe writes it into TempZALVERIX.ini [ZALVERIX] under ClientPath without spaces.
        If Not IO.File.Exists(Application.StartupPath & "\iTAX_ZALVERIX.exe") Then
            MsgBox("Please update the software to generate the return")
            Exit Sub
        End If
        Dim p As Process = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "SOFTWARE_ID_2020^" & ClientPath & "^SOFTWARE_KEY_2020")
        p.WaitForExit()
        Dim ini As New clsIniFile
        ini.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
        Dim digest As String = Replace(ini.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
        Dim lines() As String = IO.File.ReadAllLines(ClientPath)
        For i As Integer = 0 To lines.Length - 1
            If lines(i) = q & "Digest" & q & ":" & q & "-" & q Then lines(i) = q & "Digest" & q & ":" & q & digest & q
        Next
        IO.File.WriteAllLines(ClientPath, lines)
    End Sub
End Class

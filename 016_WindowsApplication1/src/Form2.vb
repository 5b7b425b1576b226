''' <summary>
''' Looks up a taxpayer TAN with an external Java client and shows the result. GetGlDrive must run
''' first because the INI path is built from GLDrive. On load the form reads the TAN from
''' itaxsite.ini, writes the client command into CheckTan.bat, and runs it through a shell with
''' output redirected to a.txt. It then polls that file until it has content, shows the content and
''' ends the program.
''' </summary>
Public Class Form2
    Dim FirstRun As Boolean = False
    Dim FirstRun1 As Boolean = False
    ''' <summary>
    ''' Folder holding itaxsite.ini; after GetGlDrive it always ends with a backslash.
    ''' </summary>
    Dim GLDrive As String = "C:\"
    Dim FR As Boolean = False

    Private Sub GetGlDrive()
        Dim IniLocation As String = System.Windows.Forms.Application.StartupPath
        Dim FileRead As System.IO.FileInfo
        If Strings.Right(IniLocation, 1) <> "\" Then
            IniLocation &= "\"
        End If
        IniLocation &= "Drive.txt"
        FileRead = New System.IO.FileInfo(IniLocation)
        If FileRead.Exists Then
            Dim ipro As New System.IO.FileStream(IniLocation, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim verdt As New System.IO.StreamReader(ipro)
            ' Only the last line of Drive.txt is kept; an empty file leaves the earlier value.
            While verdt.Peek > -1
                GLDrive = verdt.ReadLine
            End While
            verdt.Close()
        Else
            GLDrive = "C:\"
        End If
        ' Adds a trailing separator, so "D:" becomes "D:\" before file names are appended.
        If Strings.Right(GLDrive, 1) <> "\" Then
            GLDrive = GLDrive & "\"
        End If
    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetGlDrive()
        FirstRun = True
        Dim objInifile As New clsIniFile
        objInifile.INIFileName = GLDrive & "itaxsite.ini"
        Label2.Text = CStr(objInifile.GetValue("CHALLAN", "TAN"))

        Dim Pack As String = CStr(objInifile.GetValue("CHALLAN", "PACK"))
        Dim CIN As String = CStr(objInifile.GetValue("CHALLAN", "CIN"))

        objInifile = Nothing

        Dim sTextFile As String = System.Windows.Forms.Application.StartupPath & "\CheckTan.bat"
        Dim FileRead As New System.IO.FileInfo(sTextFile)
        If FileRead.Exists Then
            Kill(sTextFile)
        End If
10:     Dim BatStream As System.IO.FileStream = New System.IO.FileStream(sTextFile, System.IO.FileMode.CreateNew)
        Dim sROFile As String = System.Windows.Forms.Application.StartupPath & "\a.txt"
        Dim FileReadROFile As New System.IO.FileInfo(sROFile)
        ' Removes old output so that a leftover result is not taken for this run's result.
        If FileReadROFile.Exists Then
            Kill(sROFile)
        End If
        Dim s As System.IO.StreamWriter = New System.IO.StreamWriter(BatStream)
        Dim ss As String = ""
        Dim TanArg As String = ""
        ' Keeps only letters and digits, so "AB-C 123" becomes "ABC123" and passes as a single
        ' argument.
        For Each ch As Char In Label2.Text
            If Char.IsLetterOrDigit(ch) Then
                TanArg &= ch
            End If
        Next
        ss = "java -cp GetTAN-Client.jar com.tcs.dit.tanws.types.GetTANInfoPortSoap11Client " & TanArg & " " & Val(Format(Now, "yyyyddHHMM") & "") * 19.799 & ">a.txt"
        s.WriteLine("@echo off")
        s.WriteLine(ss)

        s.Close()
        BatStream.Close()
        ' The working directory makes ">a.txt" land in the startup folder, where the loop below
        ' looks for it.
        System.Diagnostics.Process.Start(New ProcessStartInfo("sh", "-c """ & ss & """") With {.WorkingDirectory = Application.StartupPath})
        Me.Cursor = Cursors.WaitCursor
        ' From here any runtime error jumps to label 30, which starts the check again.
        On Error GoTo 30
20:     If FileReadROFile.Exists Then
            ' Reads from a copy, so a.txt is not held open while the client may still be writing
            ' it.
            FileCopy(System.Windows.Forms.Application.StartupPath & "\a.txt", System.Windows.Forms.Application.StartupPath & "\b.txt")
            BatStream = New System.IO.FileStream(Replace(sROFile, "a.txt", "b.txt"), System.IO.FileMode.Open)
            Dim t As System.IO.StreamReader = New System.IO.StreamReader(BatStream)
            ss = t.ReadToEnd
            ' Empty output means the client has not finished, so b.txt is deleted and the check
            ' repeats.
            If ss <> "" Then
                Kill(sTextFile)
                MsgBox(Replace(ss, "Error if any:null", ""), MsgBoxStyle.Information, "JALRIVIA TAN Verification")

                End
            Else
                BatStream.Close()
                Kill(System.Windows.Forms.Application.StartupPath & "\b.txt")
                GoTo 30
            End If
            Exit Sub
        End If
30:     FileReadROFile = Nothing
        ' Ends the handling of an error that jumped here, so that the next one jumps here too.
        On Error GoTo -1
        ' A new FileInfo is created because Exists keeps its earlier value rather than checking
        ' again.
        FileReadROFile = New System.IO.FileInfo(sROFile)
        GoTo 20

    End Sub

    ''' <summary>
    ''' End stops the whole application at once, not just this form.
    ''' </summary>
    Private Sub ButEnd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButEnd.Click
        End
    End Sub
End Class

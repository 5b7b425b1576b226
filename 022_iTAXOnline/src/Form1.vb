' Drives an unattended update pass over stored taxpayer profiles from the main form, either
' through Main on load and again on the first timer tick, or through PPP1. PPP1 reads qualifying
' assessee rows and handles them one at a time. For each row it writes the credentials to an INI
' file, runs itrsite1.exe with the argument "PPP1" and waits for it to finish. It then reads back
' a per-PAN value and records it in Misc_Items under type SITE_PRO2. Button1 is shown once a pass
' ends and closes the application.
Imports Microsoft.SqlServer
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.Odbc

Public Class Form1
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the first command-line argument is "PAN" or "ALL", Main is not called during load.
        ' Any other argument, or none, lets it run.
        If My.Application.CommandLineArgs.Count > 0 Then
            If My.Application.CommandLineArgs(0) = "PAN" Or My.Application.CommandLineArgs(0) = "ALL" Then
                Return
            End If
        Else

        End If
        Call Main()
    End Sub

    Private Sub Form1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' Timer1 is switched off first so that this handler runs only once.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Call Main()
        ' Busy-waits, without letting the form process messages, until 24 seconds have passed
        ' since TempTime1. Only then is the exit button revealed.
        Do While DateDiff(DateInterval.Second, TempTime1, Now) < 24
        Loop
        Button1.Visible = True
    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        End
    End Sub

    ''' <summary>
    ''' One-shot repaint: hiding and re-showing Label1 with its own text forces it to redraw, and
    ''' the timer then disables itself.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Label1.Visible = False
        Label1.Text = Label1.Text
        Label1.Visible = True
        Timer2.Enabled = False
    End Sub

    Sub PPP1()
        ' Any runtime error jumps to L0, which shows the message and resumes the loop at NextRec.
        ' If the error hits row 2, NextRec is already 3, so that row is skipped and processing
        ' continues.
        On Error GoTo L0
        Dim dta As New JALRIVIATable
        Dim NextRec As Integer = 0
        ' Both queries pick rows with a password and an empty l_ayear, excluding companies flagged
        ' 'N' under SITE_PRO2. The GlPackage branch converts company to char before the comparison
        ' with code.
        If GlPackage = True Then
            dta.OpenTable("select * from assessee where password <>'' and l_ayear = '' and convert(char,assessee.company) not in (select code from misc_items where type = 'SITE_PRO2' and name1 = 'N') order by company", dCompany)
        Else
            dta.OpenTable("select * from assessee where password <> '' and l_ayear = '' and assessee.company not in (select code from misc_items where type = 'SITE_PRO2' and name1 = 'N') order by company", dCompany)
        End If
        If dta.Rows.Count > 0 Then
            Dim INI As clsIniFile
            Dim process As System.Diagnostics.Process
            Dim DOB As String
            Dim shipFile As System.IO.FileInfo
            Dim iSpass As String
            Dim TempTime1 As Date
L1:
            For A As Integer = NextRec To dta.Rows.Count - 1
                ' NextRec is advanced before any work on the row, so resuming after an error never
                ' repeats the failing row.
                NextRec = A + 1
                INI = New clsIniFile
                ' Special characters are spelled out before writing to the INI file, so "a&b%"
                ' becomes "aAmpercentbPersent".
                Dim PASS1 = Replace(dta.Rows(A)("password").ToString & "", "&", "Ampercent")
                PASS1 = Replace(PASS1, "%", "Persent")
                PASS1 = Replace(PASS1, "^", "Caret")
                ' A date of 01-01-1800 becomes "01/01/1800" and then "01/01/0001".
                DOB = Replace(Replace(Format(dta.Rows(A)("d_o_b"), "dd/MM/yyyy"), "-", "/"), "1800", "0001")
                INI.INIFileName = GLDrive & "\itaxsite.ini"
                INI.WriteValue("MDAP", "TYPE", "Profile")
                INI.WriteValue("MDAP", "PAN", dta.Rows(A)("pan").ToString)
                INI.WriteValue("MDAP", "PASS", PASS1)
                INI.WriteValue("MDAP", "DOB", DOB)
                INI.WriteValue("MDAP", "Contact", "Updating Status of " & dta.Rows(A)("Comp_name").ToString & "....")
                INI = Nothing
                TempTime1 = Now
                shipFile = New System.IO.FileInfo(Application.StartupPath & "\itrsite1.exe")
                process = System.Diagnostics.Process.Start(Application.StartupPath & "\itrsite1.exe", "PPP1")
                ' Polls every 2 seconds and kills the child process once 3 minutes have passed
                ' since it started.
                Do Until process.HasExited
                    If DateDiff(DateInterval.Minute, TempTime1, Now) >= 3 Then
                        process.Kill()
                        Exit Do
                    End If
                    System.Threading.Thread.Sleep(2000)
                Loop
                INI = New clsIniFile
                INI.INIFileName = Application.StartupPath & "\JALRIVIA_Pro.exe"
                iSpass = INI.GetValue("JALRIVIA", dta.Rows(A)("pan").ToString)
                ' An empty result leaves Misc_Items untouched. Otherwise the delete-then-insert
                ' keeps a single SITE_PRO2 row per company, with single quotes doubled for SQL.
                If iSpass <> "" Then
                    ExecuteSQL("delete from Misc_Items where type = 'SITE_PRO2' and code = '" & Replace(dta.Rows(A)("company").ToString, "'", "''") & "'", dCompany)
                    ExecuteSQL("Insert Into Misc_Items (Name1,Type,Code) VALUES ('" & Replace(iSpass, "'", "''") & "','SITE_PRO2','" & Replace(dta.Rows(A)("company").ToString, "'", "''") & "')", dCompany)
                End If
                INI = Nothing
            Next
        End If
        Button1.Visible = True
        dta = Nothing
        Exit Sub
L0:
        MsgBox(Err.Description)
        ' If the error struck before any row was reached, the message is shown and the sub simply
        ' ends.
        If NextRec > 0 Then Resume L1
    End Sub

End Class

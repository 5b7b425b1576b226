' Logs in to the tax portal through an embedded browser, then fills in the return-upload form and
' submits it. Load reads the portal address from an ini file and opens the login page. On the
' first page with a login field, the credentials are filled in and submitted, and Timer2 starts
' polling. Once the upload page appears, Timer1 sets the form once and types the file path. Timer3
' then waits for the path to show before submitting, except when the DSC or 44AB option was
' requested.
Imports Microsoft.Win32.SafeHandles
Imports SHDocVw


Public Class Form1
    Dim FirstRun As Boolean = False
    Dim FirstRun1 As Boolean = False
    Dim LoginS As Boolean = False
    ''' <summary>
    ''' Counts upload-page setup: 0 before the page is seen, then 1, then 2.
    ''' </summary>
    Dim TempCount As Double = 0

    ''' <summary>
    ''' End stops the whole process, so closing this form quits the application.
    ''' </summary>
    Private Sub Form1_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        End
    End Sub

    Private Sub Form1_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave

    End Sub


    ''' <summary>
    ''' The window fills the working area less a 350-pixel right strip and 75 pixels of height. The
    ''' browser is 50 pixels smaller each way to fit inside.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim rect As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea
        Me.Height = rect.Height - 75
        Me.Width = rect.Width - 350
        Me.Left = 0
        Me.Top = rect.Top + 50
        Browser.Height = Me.Height - 50
        Browser.Width = Me.Width - 50
        FirstRun = True
        ' The portal's address: itaxsite.ini [MDA] PORTAL beside the exe (stubs/portal on loopback here).
        Dim ini As New clsIniFile
        ini.INIFileName = Application.StartupPath & "\itaxsite.ini"
        Dim x As String = ini.GetValue("MDA", "PORTAL") & "/e-Filing/UserLogin/LoginHome.html?nextPage=efile"
        Browser.Navigate(x)
    End Sub


    Private Sub WB1_DocumentCompleted(sender As System.Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles Browser.DocumentCompleted
        ' The login fields are filled only on the first completed page load that has the login field.
        If FirstRun = True Then
            ' Pages loaded before the login form, such as redirects, are skipped, and FirstRun
            ' stays set for the next load.
            If Browser.Document.GetElementById("Login_userName") Is Nothing Then Exit Sub
            FirstRun = False
            FirstRun1 = True
            Dim mhtmlDoc As HtmlDocument = Browser.Document
            Dim el As HtmlElement = Browser.Document.GetElementById("Login_userName")
            el.SetAttribute("value", tempPan)
            el = Browser.Document.GetElementById("Login_password")
            el.SetAttribute("value", TempPass)
            el = Browser.Document.GetElementById("dateField")
            el.SetAttribute("value", TempDOB)
            ' Enter is sent only to the first submit input found.
            Browser.ScriptErrorsSuppressed = True
            Dim MColl2 As HtmlElementCollection = Browser.Document.GetElementsByTagName("input")
            For Each mbutt As HtmlElement In MColl2
                If mbutt.GetAttribute("type") = "submit" Then
                    mbutt.Focus()
                    SendKeys.Send("{ENTER}")
                    Exit For
                End If
            Next
            ' Timer2 re-runs the title-change check on each tick until the upload page is found.
            Timer2.Enabled = True

        Else
        End If

    End Sub

    Private Sub WB1_DocumentTitleChanged(sender As System.Object, e As System.EventArgs) Handles Browser.DocumentTitleChanged
        ' Only the first detection of UploadReturn passes. Once TempCount is past 0, every later
        ' call returns here, so this setup runs once.
        If TempCount = 0 And Browser.Document.GetElementById("UploadReturn") IsNot Nothing Then
            TempCount = TempCount + 1
            Timer2.Enabled = False
            Timer1.Enabled = True
        Else
            Return
        End If
        If TempCount = 1 Then
            TempCount = 2
            Dim Col1 As HtmlElementCollection = Browser.Document.GetElementsByTagName("select")
            For Each hSel As HtmlElement In Col1
                If hSel.GetAttribute("id").Equals("returnType") Then
                    hSel.SetAttribute("value", TempZALVERIX)
                End If
                ' onchange is raised on every select, not only returnType. For finYear it fires
                ' before the value is set.
                hSel.RaiseEvent("onchange")
                If hSel.GetAttribute("id").Equals("finYear") Then
                    hSel.SetAttribute("value", TempYr)
                End If
            Next
        End If
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        Dim Col11 As HtmlElementCollection = Browser.Document.GetElementsByTagName("select")
        For Each hSel1 As HtmlElement In Col11
            If hSel1.GetAttribute("id").Equals("returnType") Then
                hSel1.SetAttribute("value", TempZALVERIX)
            End If
            hSel1.RaiseEvent("onchange")
            If hSel1.GetAttribute("id").Equals("finYear") Then
                hSel1.SetAttribute("value", TempYr)
            End If
        Next


        ' One pass sets the checkbox, radio and file fields, and then the timer turns itself off.
        Dim Col111 As HtmlElementCollection = Browser.Document.GetElementsByTagName("input")
        For Each hIn As HtmlElement In Col111
            If hIn.GetAttribute("type") = "checkbox" And Temp44AB = "Y" Then
                If hIn.GetAttribute("id").Equals("section44AB") Then
                    hIn.SetAttribute("checked", "checked")
                End If
            End If

            If hIn.GetAttribute("type") = "radio" And TempDSC = "Y" Then
                If hIn.GetAttribute("id").Equals("dscFlag1") Then
                    hIn.SetAttribute("checked", "checked")
                End If
            End If
            If hIn.GetAttribute("type") = "file" Then
                hIn.Focus()
                ' The path is typed key by key. Each non-space character is wrapped in braces, so
                ' SendKeys treats symbols such as + or % as plain text. For example, "a b" is sent
                ' as {a}, a space, then {b}.
                For i = 1 To TempFile.Length
                    If Mid(TempFile, i, 1) = " " Then
                        SendKeys.Send(" ")
                    Else
                        SendKeys.Send("{" & Mid(TempFile, i, 1) & "}")

                    End If
                Next

                Timer3.Enabled = True
            End If
        Next
        Timer1.Enabled = False
    End Sub

    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        WB1_DocumentTitleChanged(sender, e)
    End Sub

    Private Sub Timer3_Tick(sender As System.Object, e As System.EventArgs) Handles Timer3.Tick

        Dim Cols111 As HtmlElementCollection = Browser.Document.GetElementsByTagName("input")
        ' Only the first file input is checked. If its value doesn't yet equal TempFile, the tick
        ' returns and the check is retried on the next tick.
        For Each EL As HtmlElement In Cols111
            If EL.GetAttribute("type") = "file" Then
                If EL.GetAttribute("value") = TempFile Then
                    Exit For
                Else
                    Return
                End If
            End If
        Next

        ' With either option on, the form is left unsubmitted. The timer stays enabled, so this
        ' return happens on every tick.
        If TempDSC = "Y" Or Temp44AB = "Y" Then
            Return
        End If
        Dim Cols1112 As HtmlElementCollection = Browser.Document.GetElementsByTagName("input")
        For Each EL1 As HtmlElement In Cols1112
            If EL1.GetAttribute("type") = "submit" Then
                EL1.Focus()
                SendKeys.Send("{ENTER}")
                Timer3.Enabled = False
                Exit Sub
            End If
        Next
    End Sub

End Class

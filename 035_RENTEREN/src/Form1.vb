''' <summary>
''' Logs in to a web portal inside the embedded browser WB1 and then fills in and submits an upload
''' form. On load the form is sized to the screen and WB1 navigates to the login page. The first
''' completed document that has the login field gets the values of tempPan, TempPass and TempDOB,
''' and is submitted by sending Enter. Timer2 then re-runs the title-changed handler until a page
''' with an "UploadReturn" element appears, at which point control passes to Timer1. Timer1 sets the
''' selects, checkbox and radio, types TempFile into the file input and starts Timer3, which submits
''' once that input holds the path. The FirstRun flag and TempCount keep the login and the first
''' form fill to a single pass each.
''' </summary>
Public Class Form1
    Dim FirstRun As Boolean = False
    Dim FirstRun1 As Boolean = False
    Dim LoginS As Boolean = False
    Dim TempCount As Double = 0

    ''' <summary>
    ''' Disposing this form ends the whole application with End, not just this window.
    ''' </summary>
    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        End
    End Sub

    Private Sub Form1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim wa As System.Drawing.Rectangle
        wa = Screen.PrimaryScreen.WorkingArea
        ' Example: a 1920 by 1040 working area gives a 1570 by 965 form at the left edge, 50
        ' pixels below the top, with WB1 50 pixels smaller each way.
        Me.Height = wa.Height - 75
        Me.Width = wa.Width - 350
        Me.Left = 0
        Me.Top = wa.Top + 50
        WB1.Height = Me.Height - 50
        WB1.Width = Me.Width - 50
        FirstRun = True
        Dim LoginUrl As String = "https://incometaxindiaefiling.gov.in/e-Filing/UserLogin/LoginHome.html?nextPage=efile"
        WB1.Navigate(LoginUrl)

    End Sub


    Private Sub WB1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB1.DocumentCompleted
        ' Only the first completed document that has the login field is handled as the login page.
        ' Later loads fall through and do nothing.
        If FirstRun = True Then
            ' Leaving here keeps FirstRun True, so a later completed document that does carry the
            ' login field is still handled.
            If WB1.Document.GetElementById("Login_userName") Is Nothing Then Exit Sub
            FirstRun = False
            FirstRun1 = True
            Dim htmlDoc As HtmlDocument = WB1.Document
            Dim hTag As HtmlElement = WB1.Document.GetElementById("Login_userName")
            hTag.SetAttribute("value", tempPan)

            hTag = WB1.Document.GetElementById("Login_password")
            hTag.SetAttribute("value", TempPass)

            hTag = WB1.Document.GetElementById("dateField")
            hTag.SetAttribute("value", TempDOB)

            WB1.ScriptErrorsSuppressed = True

            Dim Tags As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")

            ' SendKeys goes to the focused control, so the first submit input is focused before Enter
            ' is sent.
            For Each Tag As HtmlElement In Tags
                If Tag.GetAttribute("type") = "submit" Then
                    Tag.Focus()
                    SendKeys.Send("{ENTER}")
                    Exit For
                End If
            Next
            ' Each Timer2 tick calls the title-changed handler again, so the check for the upload
            ' page is repeated, not tied to one event.
            Me.Timer2.Enabled = True
        Else

        End If

    End Sub

    Private Sub WB1_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WB1.DocumentTitleChanged
        ' Only the first pass that finds the upload page gets through: TempCount goes from 0 to 1,
        ' Timer2 stops and Timer1 starts. Every later call exits, because TempCount is no longer
        ' 0.
        If TempCount = 0 And WB1.Document.GetElementById("UploadReturn") IsNot Nothing Then
            TempCount = TempCount + 1
            Timer2.Enabled = False
            Timer1.Enabled = True
        Else
            Exit Sub
        End If
        ' TempCount is always 1 here, so the selects are set once now, and Timer1 sets them again
        ' on its tick.
        If TempCount = 1 Then
            TempCount = 2
            Dim els2 As HtmlElementCollection = WB1.Document.GetElementsByTagName("select")
            For Each el2 As HtmlElement In els2
                If el2.GetAttribute("id").Equals("returnType") Then el2.SetAttribute("value", TempZALVERIX)
                If el2.GetAttribute("id").Equals("finYear") Then el2.SetAttribute("value", TempYr)

            Next el2
        Else

        End If
    End Sub
    ''' <summary>
    ''' Runs a single time, because it disables itself at the end.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim els2 As HtmlElementCollection = WB1.Document.GetElementsByTagName("select")
        For Each el2 As HtmlElement In els2
            If el2.GetAttribute("id").Equals("returnType") Then el2.SetAttribute("value", TempZALVERIX)
            If el2.GetAttribute("id").Equals("finYear") Then el2.SetAttribute("value", TempYr)

        Next el2

        Dim ss As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")
        For Each sel As HtmlElement In ss
            If sel.GetAttribute("type") = "checkbox" And Temp44AB = "Y" Then
                If sel.GetAttribute("id").Equals("section44AB") Then sel.SetAttribute("checked", "checked")
            End If
            If sel.GetAttribute("type") = "radio" And TempDSC = "Y" Then
                If sel.GetAttribute("id").Equals("dscFlag1") Then sel.SetAttribute("checked", "checked")
            End If
            If sel.GetAttribute("type") = "file" Then
                sel.Focus()
                ' Each character goes as its own keystroke. Non-space characters are wrapped in
                ' braces so SendKeys reads them literally rather than as codes such as + or %. For
                ' example, "a b" is sent as "{a}", " ", "{b}".
                For ik As Integer = 1 To TempFile.Length
                    If Mid(TempFile, ik, 1) = " " Then
                        SendKeys.Send(" ")
                    Else
                        SendKeys.Send("{" & Mid(TempFile, ik, 1) & "}")
                    End If
                Next
                ' Timer3 is started for each file input found.
                Timer3.Enabled = True
            End If


        Next sel
        Timer1.Enabled = False

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        WB1_DocumentTitleChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Only the first file input is checked. While its value differs from TempFile the tick returns
    ''' and Timer3 keeps running, so it waits for the typed path to land.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick

        Dim sse As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")
        For Each ser As HtmlElement In sse
            If ser.GetAttribute("type") = "file" Then
                If ser.GetAttribute("value") = TempFile Then
                    Exit For
                Else
                    Exit Sub
                End If
            End If
        Next ser
        ' When TempDSC or Temp44AB is "Y", nothing is submitted and Timer3 is never disabled here.
        If TempDSC = "Y" Or Temp44AB = "Y" Then

        Else
            Dim ss3 As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")
            For Each sel As HtmlElement In ss3
                If sel.GetAttribute("type") = "submit" Then
                    sel.Focus()
                    SendKeys.Send("{ENTER}")
                    Timer3.Enabled = False
                    Exit For
                End If


            Next sel
        End If

    End Sub

End Class

' Automates a web form in the embedded browser, using values read from an INI file whose folder
' comes from Drive.txt. Load reads the settings and opens the portal's login page, and
' DocumentCompleted fills the login fields once. Timer4 then waits until the captcha box holds at
' least six characters before pressing Enter. Timer2 polls the title-change handler until an
' UploadReturn element appears, which starts Timer1 to fill the upload form and type the file
' path. Timer3 waits for that path to appear before submitting. TempCount, FirstRun and the
' timers' Enabled flags are what keep these steps in order.
Imports System.Runtime.InteropServices
Imports SHDocVw


Public Class Form1


    ''' <summary>
    ''' Starts False so DocumentCompleted does nothing until Load has set it, after navigation is
    ''' about to begin.
    ''' </summary>
    Dim FirstRun As Boolean = False
    Dim FirstRun1 As Boolean = False
    Dim LoginS As Boolean = False
    ''' <summary>
    ''' Stage counter for the upload page: 0 until UploadReturn is first seen, then 1, then 2 for
    ''' good, so that page is handled once.
    ''' </summary>
    Dim TempCount As Double = 0

    Public tempPan As String
    Public TempPass As String
    Public TempDOB As String
    Public TempZALVERIX As String
    Public TempYr As String
    Public TempFile As String
    Public TempDSC As String
    Public TempDSCFile As String
    Public TempDSCPass As String
    Public Temp44AB As String

    Private GLDrive As String = "C:\"



    ''' <summary>
    ''' Sets GLDrive, the folder that holds the INI file, always ending in a backslash.
    ''' </summary>
    Private Sub GetGlDrive()
        Dim tempPath As String
        tempPath = Application.StartupPath
        If Strings.Right(tempPath, 1) <> "\" Then tempPath = tempPath & "\"
        tempPath = tempPath & "Drive.txt"
        Dim fi As New IO.FileInfo(tempPath)
        If fi.Exists Then
            Dim fs As New IO.FileStream(tempPath, IO.FileMode.Open, IO.FileAccess.Read)
            Dim sr As New IO.StreamReader(fs)
            ' Reads every line, so the last line wins; an empty file leaves GLDrive as it was.
            While sr.Peek > -1

                Me.GLDrive = sr.ReadLine()
            End While
            sr.Close()
        Else
            Me.GLDrive = "C:\"
        End If
        ' If the last line was blank, GLDrive ends up as just "\".
        If Strings.Right(GLDrive, 1) <> "\" Then GLDrive = GLDrive & "\"
    End Sub


    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        GetGlDrive()

        Dim AA As SHDocVw.IWebBrowserApp
        Dim BB As SHDocVw.IWebBrowserApp
        Dim CC As SHDocVw.InternetExplorerClass
        Dim XF As String

        Dim objIniFile As New clsIniFile
        objIniFile.INIFileName = GLDrive & "itaxsite.ini"

        tempPan = objIniFile.GetValue("MDA", "PAN")
        TempPass = objIniFile.GetValue("MDA", "PASS")
        TempDOB = objIniFile.GetValue("MDA", "DOB")
        TempYr = objIniFile.GetValue("MDA", "YEAR")
        ' For example, an ZALVERIX value of "1" gives "ZALVERIX-1".
        TempZALVERIX = "ZALVERIX-" & objIniFile.GetValue("MDA", "ZALVERIX")
        TempDSC = objIniFile.GetValue("MDA", "DIGITAL")

        ' Only the value "1" turns DSC on; a missing or other value gives "N".
        If TempDSC = "1" Then
            TempDSC = "Y"
        Else
            TempDSC = "N"
        End If


        Dim WAX As Rectangle = Screen.PrimaryScreen.WorkingArea

        ' Fills the working width and leaves 50 pixels above the form; the browser is kept 50
        ' pixels smaller each way so it fits inside.
        Me.Height = WAX.Height - 75
        Me.Width = WAX.Width
        Me.Left = 0
        Me.Top = WAX.Top + 50
        WB1.Height = Me.Height - 50
        WB1.Width = Me.Width - 50


        FirstRun = True

        ' Starts an Internet Explorer instance through COM and closes it straight away without
        ' navigating.
        CC = New SHDocVw.InternetExplorerClass

        BB = CC
        AA = CC
        CC.Quit()

        ' The fixed path starts with "/", so a PORTAL value that ends in a slash gives a double
        ' slash in the URL.
        XF = objIniFile.GetValue("MDA", "PORTAL") & "/e-Filing/UserLogin/LoginHome.html?nextPage=efile"

        WB1.Navigate(XF)
    End Sub


    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim coll As HtmlElementCollection = WB1.Document.GetElementsByTagName("select")
        Dim coll1 As HtmlElementCollection


        ' Sets the return type and year on the upload form, then raises onchange on every select,
        ' so the page's change script runs for each one.
        For Each element As HtmlElement In coll
            If element.GetAttribute("id").Equals("returnType") Then
                element.SetAttribute("value", TempZALVERIX)

            End If
            ' This runs before finYear is set in the same pass, so the year select's change fires
            ' with its earlier value.
            element.RaiseEvent("onchange")
            If element.GetAttribute("id").Equals("finYear") Then
                element.SetAttribute("value", TempYr)
            End If

        Next
        coll1 = WB1.Document.GetElementsByTagName("input")

        For Each element As HtmlElement In coll1


            If element.GetAttribute("type") = "checkbox" And Temp44AB = "Y" Then
                If element.GetAttribute("id").Equals("section44AB") Then
                    element.SetAttribute("checked", "checked")
                End If

            End If

            If element.GetAttribute("type") = "radio" And TempDSC = "Y" Then
                If element.GetAttribute("id").Equals("dscFlag1") Then
                    element.SetAttribute("checked", "checked")
                End If

            End If
            ' Puts the cursor in the file box and types TempFile one key at a time. Each character
            ' except a space goes in braces, so "+", "^" and "%" are sent as literal keys; for
            ' example "a b" becomes "{a}", " ", "{b}".
            If element.GetAttribute("type") = "file" Then

                element.Focus()
                If TempFile <> "" Then
                    For i As Integer = 1 To TempFile.Length
                        If Mid(TempFile, i, 1) = " " Then
                            SendKeys.Send(" ")
                        Else
                            SendKeys.Send("{" & Mid(TempFile, i, 1) & "}")
                        End If

                    Next
                    ' Timer3 is enabled only when there was a path to type.
                    Timer3.Enabled = True
                End If
            End If
        Next
        ' A single pass is enough, because Timer1 turns itself off after running once.
        Timer1.Enabled = False

    End Sub

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        WB1_DocumentTitleChanged(sender, e)
    End Sub

    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Dim coll As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")
        Dim coll1 As HtmlElementCollection
        ' Waits until the first file box's value matches TempFile; until then Timer3 keeps ticking
        ' and tries again.
        For Each element As HtmlElement In coll


            If element.GetAttribute("type") = "file" Then
                If element.GetAttribute("value") = TempFile Then
                    Exit For
                Else
                    Exit Sub
                End If
            End If
        Next
        ' If DSC or 44AB is on, no submit is pressed here, so those cases stay on the form.
        If TempDSC = "Y" Or Temp44AB = "Y" Then
            Exit Sub
        End If

        coll1 = WB1.Document.GetElementsByTagName("input")
        For Each element As HtmlElement In coll1

            If element.GetAttribute("type") = "submit" Then
                element.Focus()
                SendKeys.Send("{ENTER}")
                Timer3.Enabled = False
                Exit For
            End If
        Next
    End Sub

    Private Sub WB1_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WB1.DocumentTitleChanged
        ' Advances only the first time the UploadReturn element exists. Later calls, including
        ' Timer2 ticks, leave at this check.
        If TempCount = 0 And WB1.Document.GetElementById("UploadReturn") <> Nothing Then
            TempCount += 1
            Timer2.Enabled = False
            Timer1.Enabled = True
        Else
            Exit Sub
        End If


        ' TempCount is always 1 at this point, so the selects are set once and the stage is moved
        ' to 2.
        If TempCount = 1 Then

        Else
            Exit Sub
        End If
        TempCount = 2
        Dim coll As HtmlElementCollection = WB1.Document.GetElementsByTagName("select")

        For Each element As HtmlElement In coll

            If element.GetAttribute("id").Equals("returnType") Then
                element.SetAttribute("value", TempZALVERIX)
            End If
            If element.GetAttribute("id").Equals("finYear") Then
                element.SetAttribute("value", TempYr)
            End If

        Next
    End Sub

    Private Sub WB1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WB1.DocumentCompleted

        Dim element As HtmlElement
        ' Login fields are filled only on the first completed page load that has the login field.
        ' Later loads do nothing here.
        If FirstRun = True Then
            ' Redirects before the login form appears don't use up the one-time fill.
            If WB1.Document.GetElementById("Login_userName") Is Nothing Then Exit Sub
            FirstRun = False
            FirstRun1 = True

            Dim HTD As HtmlDocument
            HTD = WB1.Document

            element = WB1.Document.GetElementById("Login_userName")
            element.SetAttribute("value", tempPan)

            element = WB1.Document.GetElementById("Login_password")
            element.SetAttribute("value", TempPass)

            element = WB1.Document.GetElementById("dateField")
            element.SetAttribute("value", TempDOB)

            WB1.ScriptErrorsSuppressed = True

            ' Timer4 waits for the captcha to be entered before submitting the login.
            Timer4.Enabled = True

            Exit Sub
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Timer4_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer4.Tick


        Dim XX As Byte = 0
        Dim coll As HtmlElementCollection = WB1.Document.GetElementsByTagName("input")

        For Each element As HtmlElement In coll


            ' Nothing is submitted until the captcha box holds at least six characters; if no
            ' captchaCode input exists, the loop ends and Enter is sent anyway.
            If element.GetAttribute("name") = "captchaCode" Then
                If Len(element.GetAttribute("value")) < 6 Then
                    Exit Sub
                Else
                    XX = 1
                    Exit For
                End If
            End If
        Next
        Timer4.Enabled = False


        coll = WB1.Document.GetElementsByTagName("input")
        For Each element As HtmlElement In coll

            ' Enter is sent to the first submit input found only.
            If element.GetAttribute("type") = "submit" Then
                element.Focus()
                SendKeys.Send("{ENTER}")
                Exit For
            End If

        Next
        ' Starts polling the title-change handler, which looks for the upload page that follows
        ' login.
        Timer2.Enabled = True
    End Sub
End Class

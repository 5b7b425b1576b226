''' <summary>
''' Shows the return file path and waits for the user to choose Yes or No. Choosing Yes reveals
''' three buttons. Button1 and Button2 build the same '#'-separated parameter string from shared
''' values, launch pjtonline1.exe from the startup folder and then end the application. They differ
''' only in the DSC flag. Choosing No, pressing Button3 or disposing the form ends the program at
''' once.
''' </summary>
Public Class Form2

    ''' <summary>
    ''' Set on activation. OptYes_Click reveals the buttons only when this is True, so a Yes click
    ''' raised before the form is activated leaves them hidden.
    ''' </summary>
    Dim FirstTI As Boolean = False

    Private Sub Form2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        FirstTI = True

    End Sub

    ''' <summary>
    ''' End stops the whole process, so closing this form quits the program instead of returning to
    ''' a caller.
    ''' </summary>
    Private Sub Form2_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        End

    End Sub

    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Label2.Text = "[ " & TempFile & " ]"
    End Sub

    ''' <summary>
    ''' This handler and OptNo_Click both end the program as soon as the No option is touched.
    ''' </summary>
    Private Sub OptNo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptNo.CheckedChanged
        End
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        End
    End Sub

    Private Sub OptNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptNo.Click
        End
    End Sub

    Private Sub OptYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptYes.Click
        If FirstTI = True Then
            Me.Button1.Visible = True
            Me.Button2.Visible = True
            Me.Button3.Visible = True
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim p As Process
        Dim Ab As Integer = 0
        mdMain.tempPan = GLPAN
        Dim strparameter As String

        ' Without a password the upload cannot go ahead, so the program ends right after the
        ' message.
        If TempPass = "" Then
            MsgBox("Password of assessee is not feeded and hence return can not be uploaded....", MsgBoxStyle.Information)
            End
        End If

        TempYr = Mid(GlYear, 1, 4)
        ' Dashes become slashes and any "1800" becomes "0001", so "01-01-1800" turns into
        ' "01/01/0001".
        TempDOB = Replace(Replace(TempDOB, "-", "/"), "1800", "0001")
        TempDSC = "Y"

        If Temp44AB = "" Then Temp44AB = "N"
        If Temp92e = "" Then Temp92e = "N"

        ' '#' separates fields in the parameter string and '&' and '%' carry meaning in a query,
        ' so each is swapped for a word to keep the password inside its own field.
        TempPass = Replace(TempPass, "%", "Percentage")
        TempPass = Replace(TempPass, "#", "HASSH")
        TempPass = Replace(TempPass, "&", "Ampercent")

        ' SCode is Val of the digits yyyyddHH followed by MM, multiplied by 87.37. FP turns
        ' backslashes into "//". The quotes make all of this one argument, with JALRIVIA passed as
        ' a second argument.
        strparameter = """ItaxMainLogin.aspx?U=" & GLPAN & "#P=" & _
         TempPass & "#D=" & TempDOB & "#AY=" & Mid(GlYear, 1, 4) & _
         "#TType=eFile#Sec92E=" & Temp92e & "#FType=" & TempZALVERIX & "#Audit_44AB=" & Temp44AB & "#DSC=" & TempDSC & "#SCode=" & Val(Format(Now, "yyyyddHH") & Format(Now, "MM") & "") * 87.37 & "#FP=" & Replace(TempFile, "\", "//") & "#MSG1=After_entering_Captcha,_Your_Income_Tax_eReturn_file_[" & Replace(TempFile, " ", "_") & "]_will_be_uploaded_to_Income_Tax_Department's_Site."" JALRIVIA"
        ' The launched process is not waited on; End runs right after Start returns.
        p = Process.Start(Application.StartupPath & "/pjtonline1.exe", strparameter)
        End

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim p As Process
        Dim Ab As Integer = 0
        mdMain.tempPan = GLPAN
        Dim strparameter As String

        If TempPass = "" Then
            MsgBox("Password of assessee is not feeded and hence return can not be uploaded....", MsgBoxStyle.Information)
            End
        End If

        TempYr = Mid(GlYear, 1, 4)
        TempDOB = Replace(Replace(TempDOB, "-", "/"), "1800", "0001")
        ' DSC is "N" here and "Y" in Button1_Click; everything else matches.
        TempDSC = "N"

        If Temp44AB = "" Then Temp44AB = "N"
        If Temp92e = "" Then Temp92e = "N"

        TempPass = Replace(TempPass, "%", "Percentage")
        TempPass = Replace(TempPass, "#", "HASSH")
        TempPass = Replace(TempPass, "&", "Ampercent")

        strparameter = """ItaxMainLogin.aspx?U=" & GLPAN & "#P=" & _
         TempPass & "#D=" & TempDOB & "#AY=" & Mid(GlYear, 1, 4) & _
         "#TType=eFile#Sec92E=" & Temp92e & "#FType=" & TempZALVERIX & "#Audit_44AB=" & Temp44AB & "#DSC=" & TempDSC & "#SCode=" & Val(Format(Now, "yyyyddHH") & Format(Now, "MM") & "") * 87.37 & "#FP=" & Replace(TempFile, "\", "//") & "#MSG1=After_entering_Captcha,_Your_Income_Tax_eReturn_file_[" & Replace(TempFile, " ", "_") & "]_will_be_uploaded_to_Income_Tax_Department's_Site."" JALRIVIA"
        p = Process.Start(Application.StartupPath & "/pjtonline1.exe", strparameter)
        End
    End Sub

    Private Sub OptYes_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptYes.CheckedChanged

    End Sub

End Class

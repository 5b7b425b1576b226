' What the form's pieces call and no other file holds for form 6: the front (038's
' Browse/Generate), the JSON file handling (as 039's CreateForm5JSON), the writer WriteJSON, the driver
' ReadDataFromTableForJSON (042's shape) and the members the JSON writers call. The XML half
' (CreateForm2Xml and its passes) is not in this build, so Generate writes the JSON return only.
Imports System.IO
Imports ADODB

Partial Public Class frmZALVERIX6
    Dim ClientPath As String
    Dim Net54F As Double
    ' The quote and the indentation prefixes of ScheduleUD_JSON (frmZALVERIX6.ScheduleUD.vb).
    Const qs As String = """"
    Const i6 As String = "", i7 As String = "", i8 As String = "", i9 As String = ""

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
        SFD.Filter = "Json Files(*.json)|*.json"
        SFD.DefaultExt = ".json"
        Dim ini As New clsIniFile
        ini.INIFileName = Application.StartupPath & "\Settings.ini"
        Dim Folder As String = ini.GetValue("DBTYPE", "XML")
        If Folder <> "" Then
            Folder = Folder & "\" & Mid(Glcode, Len(Glcode) - 6)
            If Not Directory.Exists(Folder) Then Directory.CreateDirectory(Folder)
            Folder += "\"
        End If
        Dim Cn As New Connection
        Cn.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        Dim rs As Recordset = Ret1(Cn)
        If rs.RecordCount > 0 Then GLPAN = Trim(rs.Fields("pan").Value & "")
        SFD.FileName = Folder & IIf(rs.RecordCount > 0, GLPAN & "_", "") & "ZALVERIX6.json"
        rs.Close()
        Cn.Close()
        If SFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the File Path", vbInformation, "ZALVERIX-6")
            txtXML.Focus()
            Exit Sub
        End If
        ClientPath = Trim(txtXML.Text) : GetDatabasePath() : GetGlDrive() : GetGlCode()
        Me.Cursor = Cursors.WaitCursor
        con.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        Dim rs As Recordset = Ret1(con)
        If rs.RecordCount > 0 Then GlYear = rs.Fields("assyr").Value & ""
        rs.Close()
        If Val(Mid(GlYear, 1, 4)) < 2021 Then
            con.Close()
            Me.Cursor = Cursors.Default
            MsgBox("This program writes the ZALVERIX-6 JSON return from AY 2021-22", vbInformation, "ZALVERIX-6")
            Exit Sub
        End If
        CreateForm6JSON()
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim Cmd As New Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = "select pass from efile where code = ? and type = 'USER'"
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 50, Trim(Glcode)))
        rs.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then TempPass = rs.Fields("pass").Value & ""
        rs.Close()
        con.Close()
        TempFile = ClientPath
        TempZALVERIX = "ZALVERIX-6"
        Me.Hide()
        Form2.Show()
    End Sub

    ''' <summary>The ret_1 row of Glcode on the connection.</summary>
    Private Function Ret1(ByVal Cn As Connection) As Recordset
        Ret1 = New Recordset
        Ret1.CursorLocation = CursorLocationEnum.adUseClient
        Dim Cmd As New Command
        Cmd.ActiveConnection = Cn
        Cmd.CommandText = "select * from ret_1 where code = ?"
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 50, Trim(Glcode)))
        Ret1.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
    End Function

    ''' <summary>
    ''' Writes the return into ClientPath (Jsw, which SchCGJSON25 also writes, is the writer WriteJSON
    ''' uses), strips characters 128-254 and tabs, then puts the digest of iTAX_ZALVERIX.exe on the line
    ''' holding "Digest".
    ''' </summary>
    Private Sub CreateForm6JSON()
        If File.Exists(ClientPath) Then File.Delete(ClientPath)
        Jsw = New StreamWriter(New FileStream(ClientPath, FileMode.CreateNew))
        ReadDataFromTableForJSON()
        Jsw.Close()
        CheckSpe()

        If Not File.Exists(Application.StartupPath & "\iTAX_ZALVERIX.exe") Then
            MsgBox("Please update the software to generate the return", , )
            Exit Sub
        End If
        Dim p As Process = Process.Start(Application.StartupPath & "\iTAX_ZALVERIX.exe", "1639" & "^" & ClientPath & "^YOUR_CHECKSUM_KEY")
        p.WaitForExit()
        Dim objInf As New clsIniFile
        objInf.INIFileName = Application.StartupPath & "\TempZALVERIX.ini"
        Dim strDigest As String = Replace(objInf.GetValue("ZALVERIX", Replace(ClientPath, " ", "")), "###1234###", "=")
        Dim Lines() As String = File.ReadAllLines(ClientPath)
        Dim sw As New StreamWriter(ClientPath & "_Dup")
        For Each s As String In Lines
            If InStr(1, s, "Digest") Then sw.WriteLine("""Digest"":""" & strDigest & """,") Else sw.WriteLine(s)
        Next
        sw.Close()
        File.Copy(ClientPath & "_Dup", ClientPath, True)
        File.Delete(ClientPath & "_Dup")
    End Sub

    Private Sub CheckSpe()
        Dim Lines() As String = File.ReadAllLines(ClientPath)
        Dim sw As New StreamWriter(ClientPath & "_Dup")
        For Each s As String In Lines
            For i As Integer = 128 To 254
                s = Replace(s, Chr(i), " ")
            Next
            sw.WriteLine(Replace(s, vbTab, ""))
        Next
        sw.Close()
        File.Copy(ClientPath & "_Dup", ClientPath, True)
        File.Delete(ClientPath & "_Dup")
    End Sub

    Private Sub WriteJSON(ByVal s As String)
        Jsw.WriteLine(s)
    End Sub

    ''' <summary>Writes the lines of a template file beside the exe (INDASBS2022.txt, INDASPL2023.txt).</summary>
    Private Sub FillTXT(ByVal Name As String)
        For Each s As String In File.ReadAllLines(Path.Combine(Application.StartupPath, Name))
            WriteJSON(s)
        Next
    End Sub

    ''' <summary>The last member of a ScheduleAL asset entry (ret_dep1.fig_4), without a comma.</summary>
    Private Sub PURP(ByVal Purpose As String)
        WriteJSON("""PurposeOfHolding"":""" & JsonText(Purpose) & """")
    End Sub

    ''' <summary>
    ''' {"ZALVERIX":{"ZALVERIX6":{…}}}: CreationInfo (its Digest alone on a line), Form_ZALVERIX6,
    ''' PartA_GEN1 from ret_1, the writers in return order with their AY variants (each writes one
    ''' member ending "}," or nothing), Verification last. Sets GLSTATUS, and DedTot1-3 before SchTIJSON.
    ''' </summary>
    Private Sub ReadDataFromTableForJSON()
        Dim Ay As Double = Val(Mid(GlYear, 1, 4))
        Dim RSa As Recordset = Ret1(con)
        WriteJSON("{")
        WriteJSON("""ZALVERIX"":{")
        WriteJSON("""ZALVERIX6"":{")
        WriteJSON("""CreationInfo"":{")
        WriteJSON("""SWVersionNo"":""1.0"",")
        WriteJSON("""SWCreatedBy"":""YOUR_SW_ID"",")
        WriteJSON("""JSONCreatedBy"":""YOUR_SW_ID"",")
        WriteJSON("""JSONCreationDate"":""" & Format(Date.Today, "yyyy-MM-dd") & """,")
        WriteJSON("""Digest"":""-"",")
        WriteJSON("""IntermediaryCity"":""Delhi""")
        WriteJSON("},")
        WriteJSON("""Form_ZALVERIX6"":{")
        WriteJSON("""FormName"":""ZALVERIX-6"",")
        WriteJSON("""AssessmentYear"":""" & Mid(GlYear, 1, 4) & """,")
        WriteJSON("""SchemaVer"":""Ver1.0"",")
        WriteJSON("""FormVer"":""Ver1.0""")
        WriteJSON("},")
        If RSa.RecordCount > 0 Then
            GLSTATUS = Val(RSa.Fields("status").Value & "")
            WriteJSON("""PartA_GEN1"":{")
            WriteJSON("""OrgFirmInfo"":{")
            WriteJSON("""AssesseeName"":{""SurNameOrOrgName"":""" & JsonText(RSa.Fields("ass_name").Value & "") & """},")
            WriteJSON("""PAN"":""" & RSa.Fields("pan").Value & """,")
            WriteJSON("""Address"":{")
            WriteJSON("""ResidenceNo"":""" & JsonText(Replace(RSa.Fields("add1").Value & "", "\", "/")) & """,")
            WriteJSON("""CityOrTownOrDistrict"":""" & JsonText(RSa.Fields("add5").Value & "") & """,")
            WriteJSON("""StateCode"":""" & GetStateCode(RSa.Fields("add6").Value & "") & """,")
            WriteJSON("""CountryCode"":""91"",")
            WriteJSON("""PinCode"":" & Val(RSa.Fields("pincode").Value & "") & ",")
            WriteJSON("""EmailAddress"":""" & RSa.Fields("email").Value & """")
            WriteJSON("},")
            WriteJSON("""DateOfIncorporation"":""" & MdaDate(RSa.Fields("dob").Value & "") & """")
            WriteJSON("},")
            WriteJSON("""FilingStatus"":{")
            WriteJSON("""ReturnFileSec"":" & Val(RSa.Fields("r_sec").Value & "") & ",")
            WriteJSON("""ResidentialStatus"":""" & IIf(RSa.Fields("q_resident").Value & "" = "2", "NRI", "RES") & """")
            WriteJSON("}")
            WriteJSON("},")
        End If

        FillGen2JSON()
        FillBSJSON()
        FillINDASBSJSON()
        FillPLJSON()
        FillINDASPLJSON()
        FillOIJSON()
        PartA_QD_JSON()
        DPMJSON()
        DOAJSON()
        ScheduleESR_JSON()
        If Ay >= 2025 Then SchCGJSON25() Else SchCGJSON()
        SchOSJSON()
        If Ay >= 2025 Then
            SchCFLJSON2025()
        ElseIf Ay = 2024 Then
            SchCFLJSON2024()
        ElseIf Ay = 2023 Then
            SchCFLJSON2023()
        ElseIf Ay = 2022 Then
            SchCFLJSON2022()
        Else
            SchCFLJSON()
        End If
        ScheduleUD_JSON()
        If Ay >= 2024 Then ICDSJSON2024() Else ICDSJSON()
        Schedule80IAJSON()
        Schedule80IBJSON()
        Schedule80ICJSON()
        If Ay >= 2025 Then SchSIJSON25() Else SchSIJSON()
        SchEIJSON()
        SchFSIJSON()
        SchSHJSON()
        ScheduleAL_JSON()
        SetDedTot()
        SchTIJSON()

        WriteJSON("""Verification"":{")
        If RSa.RecordCount > 0 Then
            WriteJSON("""Declaration"":{""AssesseeVerName"":""" & JsonText(RSa.Fields("ver_name").Value & "") & """},")
            WriteJSON("""Place"":""" & JsonText(RSa.Fields("ver_place").Value & "") & """,")
            WriteJSON("""Date"":""" & MdaDate(RSa.Fields("ver_date").Value & "") & """")
        End If
        WriteJSON("}")
        RSa.Close()
        WriteJSON("}")
        WriteJSON("}")
        WriteJSON("}")
    End Sub

    ''' <summary>
    ''' The Chapter VI-A part B (DedTot1), part C (DedTot2) and 80JJAA-type (DedTot3) totals from ret_misc,
    ''' as 038's clsMain.ScheduleVIA_Details sums them (clsMain.ScheduleVIA_STTC.vb:91-123).
    ''' </summary>
    Private Sub SetDedTot()
        DedTot1 = 0 : DedTot2 = 0 : DedTot3 = 0
        Dim rs As New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        Dim Cmd As New Command
        Cmd.ActiveConnection = con
        Cmd.CommandText = "select * from ret_misc where code = ?"
        Cmd.Parameters.Append(Cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 50, Trim(Glcode)))
        rs.Open(Cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            For Each f As String In Split("fig_264 fig_248 fig_243 fig_242 fig_239 fig_240 fig_237 fig_236 fig_80CCF fig_235 fig_262 num_933 fig_8810")
                DedTot1 += Val(rs.Fields(f).Value & "")
            Next
            For Each f As String In Split("fig_292 fig_295 fig_252 fig_256 fig_282 fig_275 fig_257 fig_283")
                DedTot2 += Val(rs.Fields(f).Value & "")
            Next
            DedTot3 = Val(rs.Fields("fig_8815").Value & "")
        End If
        rs.Close()
    End Sub

    ''' <summary>State name to code (038's clsMain.GetStateCode); "0" for a name not listed.</summary>
    Private Function GetStateCode(ByVal stName As String) As String
        Select Case Trim(UCase(stName))
            Case "ANDAMAN AND NICOBAR ISLANDS" : Return "01"
            Case "ANDHRA PRADESH" : Return "02"
            Case "ARUNACHAL PRADESH" : Return "03"
            Case "ASSAM" : Return "04"
            Case "BIHAR" : Return "05"
            Case "CHANDIGARH" : Return "06"
            Case "DADRA & NAGAR HAVELI" : Return "07"
            Case "DAMAN & DIU" : Return "08"
            Case "DELHI" : Return "09"
            Case "GOA" : Return "10"
            Case "GUJARAT" : Return "11"
            Case "HARYANA" : Return "12"
            Case "HIMACHAL PRADESH" : Return "13"
            Case "JAMMU & KASHMIR" : Return "14"
            Case "KARNATAKA" : Return "15"
            Case "KERALA" : Return "16"
            Case "LAKSHADWEEP" : Return "17"
            Case "MADHYA PRADESH" : Return "18"
            Case "MAHARASHTRA" : Return "19"
            Case "MANIPUR" : Return "20"
            Case "MEGHALAYA" : Return "21"
            Case "MIZORAM" : Return "22"
            Case "NAGALAND" : Return "23"
            Case "ORISSA" : Return "24"
            Case "PONDICHERRY" : Return "25"
            Case "PUNJAB" : Return "26"
            Case "RAJASTHAN" : Return "27"
            Case "SIKKIM" : Return "28"
            Case "TAMILNADU" : Return "29"
            Case "TRIPURA" : Return "30"
            Case "UTTAR PRADESH" : Return "31"
            Case "WESTBENGAL", "WEST BENGAL" : Return "32"
            Case "CHATTISGARH" : Return "33"
            Case "UTTARANCHAL", "UTTARAKHAND" : Return "34"
            Case "JHARKHAND" : Return "35"
            Case "TELANGANA" : Return "36"
            Case "FOREIGN" : Return "99"
        End Select
        Return "0"
    End Function
End Class

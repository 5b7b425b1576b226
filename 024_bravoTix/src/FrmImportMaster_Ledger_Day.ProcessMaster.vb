Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Function ProcessMaster_TXT(ByVal rPath As String, ByVal PBMx As Double) As Double
        Dim k As Double
        Dim blnOn As Boolean = False
        Dim strText As String
        strText = rPath
        Dim fd As IO.FileInfo = New IO.FileInfo(strText)

        Dim strArr() As String
        Dim s As String = ""
        ReDim strArr(-1)

        Dim vval As Object, ADet, A_value As String
        Dim cnt As Integer = 0

        Dim strSql As String
        Dim blnFlag As Boolean
        Dim pos, LenV, fPos, lPos As Object
        Dim OpenTblSQL As JALRIVIATable

        Dim i As Integer
        Dim PrvDet As String



        Dim m, n, o, p, q, r As Integer, Dlt As Object
        ExecuteSQL("DELETE from MAACCT2 where code='" & GlCode & "'")

        'Declare a varible for SQL
        Dim OpenTbl As JALRIVIATable

        OpenTbl = New JALRIVIATable
        OpenTbl.OpenTable("SELECT isnull(max(pos)+1,1) as mID FROM MAACCT2 WHERE rtrim(code) = '" & Trim(GlCode) & "' ", CnnSQL)

        If OpenTbl.Rows.Count > 0 Then k = Val(OpenTbl.Value(0, "mID") & "")


        OpenTbl.Dispose()
        OpenTbl = Nothing


        If fd.Exists = False Then
            ' File not found.
        End If


        PB2.Minimum = 0
        PB2.Maximum = PBMx
        PB2.Step = 1

        Dim MstrType As String = ""
        Dim fs As New System.IO.FileStream(strText, System.IO.FileMode.Open)
        Dim sr As New System.IO.StreamReader(fs)
        Dim line, v As String
        Dim w As Integer = 0

        Try
        Do While sr.Peek > -1
            line = sr.ReadLine()

            'Start of a group  
            If InStr(line, "<GROUP NAME=") > 0 Then
                lPos = InStr(line, "=") + 2
                fPos = InStr(line, "RESERVEDNAME") - 2
                If fPos < lPos Then fPos = InStr(lPos, line, """")
                If fPos < lPos Then fPos = Len(line) + 1
                vval = Mid(line, lPos, fPos - lPos)
                vval = Replace((vval), "&amp;", "&")
                vval = Replace((vval), "&apos;", "")
                vval = Replace((vval), "&#13;&#10;", "")
                vval = Replace((vval), "&#13;", "")
                vval = Replace((vval), "&#10;", "")
                vval = Replace((vval), vbLf, "")

                Dlt = 1
            End If

            If InStr(line, "<PARENT") > 0 And Dlt = 1 Then

                If InStr(line, "<PARENT/>") > 0 Then
                    ADet = ""
                Else
                    lPos = InStr(line, ">") + 1
                    fPos = InStr(line, "</")
                    ADet = Mid(line, lPos, fPos - lPos)
                    ADet = Replace((ADet), "&amp;", "&")
                    ADet = Replace((ADet), "&apos;", "")
                    ADet = Replace((ADet), "&#13;&#10;", "")
                    ADet = Replace((ADet), "&#13;", "")
                    ADet = Replace((ADet), "&#10;", "")
                    ADet = Replace((ADet), vbLf, "")
                End If
                Dlt = 1

            End If

            If InStr(line, "</TALLYMESSAGE>") > 0 And Dlt = 1 Then
                Dlt = 2
            End If

            If Dlt = 2 Then

                Dim arrp(9) As String
                arrp(0) = s
                arrp(1) = "('"
                arrp(2) = Replace(Replace((vval), "'", ""), "|", "\")
                arrp(3) = "',"
                arrp(4) = Val(k)
                arrp(5) = ",'"
                arrp(6) = GlCode
                arrp(7) = "','"
                arrp(8) = Replace(ADet, "'", "''")
                arrp(9) = "'),"
                s = arrp(0) + arrp(1) + arrp(2) + arrp(3) + arrp(4) + arrp(5) + arrp(6) + arrp(7) + arrp(8) + arrp(9)

                TAcc(w) = vval
                TAccPos(w) = Val(k)
                w += 1

                cnt += 1
                'insert the values
                If cnt >= 500 Then
                    s = Mid(s, 1, Len(s) - 1)
                    ExecuteSQL("INSERT INTO MAACCT2(name,pos,code,Parent) values " & s & "")
                    s = ""
                    cnt = 0
                End If
                k = k + 1
                PB2.value = w Mod (PB2.Maximum + 1)
                Dlt = 0
                vval = ""
                ADet = ""
            End If
            ' End of a group


            PB2.Refresh()
        Loop
        PB2.value = PB2.Maximum
        PB2.Refresh()
        If s <> "" Then
            s = Mid(s, 1, Len(s) - 1)
            ExecuteSQL("INSERT INTO MAACCT2(name,pos,code,Parent) values " & s & "")
            s = ""
        End If

        Finally
            sr.Close()
            fs.Close()
        End Try
        Return k

    End Function


    Private Sub ProcessMaster_New(ByVal rPath As String)
        Dim k As Object = ProcessMaster_TXT(TxtMaster.Text, 10000)
        ExecuteSQL("INSERT INTO MAACCT2(name,pos,code) values('General Group'," & Val(k) & ",'" & GlCode & "')")
        PB2.Visible = True
        ProcessMaster_Ledger_TXT_New(TxtMaster.Text, k)
    End Sub

    Private Sub ProcessMaster(ByVal rPath As String)
        Dim k As Object = ProcessMaster_TXT(TxtMaster.Text, 10000)
        ExecuteSQL("INSERT INTO MAACCT2(name,pos,code) values('General Group'," & Val(k) & ",'" & GlCode & "')")
        PB2.Visible = True
        ProcessMaster_Ledger_TXT(TxtMaster.Text, k)

    End Sub
    Public Sub ProcessMaster_Ledger_TXT(ByVal rPath As String, ByVal maxID As Double)
        Dim blnOn As Boolean = False
        Dim strText As String
        strText = rPath
        Dim k, j As Integer
        Dim LedDet As String
        Dim fd As IO.FileInfo = New IO.FileInfo(strText)

        If fd.Exists = False Then
            ' File not found.
        End If

        PB2.Minimum = 0
        PB2.Maximum = 10000
        PB2.Step = 1
        PB2.Visible = True

        Dim MstrType As String = ""
        Dim GSTNo As String
        GSTNo = ""
        Dim fs As New System.IO.FileStream(strText, System.IO.FileMode.Open)
        Dim sr As New System.IO.StreamReader(fs)
        Dim line, Parent As String
        Dim vval, ADet, ALiasL, NLiasL, GSTIN As String
        Dim strArr() As String
        ReDim strArr(-1)
        Dim lPos, fPos As Object
        Dim cr As Byte = 0
        Dim MExist As Byte = 0

        Try
        Do While sr.Peek > -1
            line = sr.ReadLine()

            'Start of a Ledger 
            If InStr(line, "<LEDGER NAME=") > 0 And MExist = 0 Then
                lPos = InStr(line, "=") + 2
                fPos = InStr(line, "RESERVEDNAME") - 2
                If fPos > 0 Then
                    vval = Mid(line, lPos, fPos - lPos)
                    vval = Replace((vval), "&amp;", "&")
                Else
                    fPos = InStr(lPos, line, """")
                    If fPos < lPos Then fPos = Len(line) + 1
                    vval = Replace(Mid(line, lPos, fPos - lPos), "&amp;", "&")

                End If
                vval = Replace((vval), "&apos;", "")
                vval = Replace((vval), "&#13;&#10;", "")
                vval = Replace((vval), "&#13;", "")
                vval = Replace((vval), "&#10;", "")
                vval = Replace((vval), vbLf, "")
                vval = Replace((vval), "|", "\")
                MExist = 1
            End If

            If InStr(line, "<PARENT") > 0 And MExist = 1 Then

                If InStr(line, "<PARENT/>") > 0 Then
                    Parent = ""
                Else
                    lPos = InStr(line, ">") + 1
                    fPos = InStr(line, "</")
                    Parent = Mid(line, lPos, fPos - lPos)
                    Parent = Replace((Parent), "&amp;", "&")
                    Parent = Replace((Parent), "&apos;", "")
                    Parent = Replace((Parent), "&#13;&#10;", "")
                    Parent = Replace((Parent), "&#13;", "")
                    Parent = Replace((Parent), "&#10;", "")
                    Parent = Replace((Parent), vbLf, "")
                End If
            End If

            If InStr(line, "<PARTYGSTIN>") > 0 And MExist = 1 Then
                lPos = InStr(line, ">") + 1
                fPos = InStr(line, "</")
                GSTIN = Mid(line, lPos, fPos - lPos)
                cr = 1
            End If


            'insert the ledger value
            If InStr(line, "</LEDGER>") > 0 And MExist = 1 Then
                cr = 1
            End If

            If MExist = 1 And cr = 1 And InStr(line, "</LEDGER>") > 0 Then
                Dim OpenTbl As New JALRIVIATable
                Dim OpenTbl1 As New JALRIVIATable
                Dim OpenTbl4 As New JALRIVIATable
                OpenTbl.OpenTable("SELECT M_id from MAACCT where code='" & GlCode & "' and upper(rtrim(Name))='" & Replace(UCase(Trim(vval)), "'", "''") & "'", CnnSQL)
                If OpenTbl.Rows.Count > 0 Then
                    If Trim(Parent) = "" Then
                        ExecuteSQL("UPDATE MAACCT Set pos=" & Val(maxID) & ",GSTIN='" & Replace(GSTIN, "'", "''") & "' where code='" & GlCode & "' and m_id=" & Val(OpenTbl.Value(0, "m_id") & ""))
                    Else
                        OpenTbl1.OpenTable("SELECT pos from MAACCT2 where code='" & GlCode & "' and upper(rTrim(Name))='" & Replace(UCase(Trim(Parent)), "'", "''") & "'", CnnSQL)
                        If OpenTbl1.Rows.Count > 0 Then
                            ExecuteSQL("UPDATE MAACCT Set pos=" & Val(OpenTbl1.Value(0, "pos") & "") & " , GSTIN='" & Replace(GSTIN, "'", "''") & "' where code='" & GlCode & "' and m_id=" & Val(OpenTbl.Value(0, "m_id") & ""))
                        End If
                        OpenTbl1.Clear()
                    End If
                Else
                    OpenTbl4.OpenTable("SELECT isnull(max(M_id)+1,1) as MID FROM MAACCT WHERE rtrim(code) = '" & Trim(GlCode) & "' ", CnnSQL)

                    If OpenTbl4.Rows.Count > 0 Then
                        If UCase(Trim(Parent)) = "" Then
                            ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount,pos,GSTIN) values(" & Val(OpenTbl4.Value(0, "MID") & "") & ",'" & GlCode & "','" & Replace(Replace(Trim(vval), "'", ""), "|", "\") & "',1,0," & Val(maxID) & ",'" & Replace(GSTIN, "'", "''") & "')")
                        Else
                            OpenTbl1.OpenTable("SELECT pos from MAACCT2 where code='" & GlCode & "' and upper(Name)='" & Replace(UCase(Trim(Parent)), "'", "''") & "'", CnnSQL)
                            If OpenTbl1.Rows.Count > 0 Then
                                ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount,pos,GSTIN) values(" & Val(OpenTbl4.Value(0, "MID") & "") & ",'" & GlCode & "','" & Replace(Replace(Trim(vval), "'", ""), "|", "\") & "',1,0," & Val(OpenTbl1.Value(0, "pos") & "") & ",'" & Replace(GSTIN, "'", "''") & "')")
                            Else
                                ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount,pos,GSTIN) values(" & Val(OpenTbl4.Value(0, "MID") & "") & ",'" & GlCode & "','" & Replace(Replace(Trim(vval), "'", ""), "|", "\") & "',1,0," & Val(maxID) & ",'" & Replace(GSTIN, "'", "''") & "')")
                            End If

                            OpenTbl1.Clear()
                        End If
                    End If
                    OpenTbl4.Clear()
                End If
                vval = ""
                Parent = ""
                GSTIN = ""
                MExist = 0
                cr = 0
                j = j + 1
            End If
            If j >= PB2.Maximum Then
                j = 1
            End If
            PB2.value = j
            PB2.Refresh()
            PB2.Visible = True
            Application.DoEvents()
        Loop

        PB2.value = PB2.Maximum
        PB2.Refresh()


        Finally
            sr.Close()
            fs.Close()
        End Try

    End Sub

End Class

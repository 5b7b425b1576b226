Imports System.Data.Odbc
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Private Sub ProcessDaybook(ByVal rPath As String)
        Dim objra As New JALRIVIATable
        objra.OpenTable("SELECT top 1 * FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "'", CnnSQL)
        If (objra.Rows.Count > 0) Then
            If (MsgBox("Do you want to clear Daybook first.", MsgBoxStyle.YesNo + MsgBoxStyle.Question, GLMDATitle & " - Question")) = MsgBoxResult.Yes Then
                ExecuteSQL("DELETE from trvchr where code='" & GlCode & "'")
                ExecuteSQL("DELETE from TallyData where code='" & GlCode & "'")
            End If
        End If

        ProcessDayBook_TXT_New(rPath)
    End Sub

    Function GetAccID(ByVal Na As String) As String
        Dim objra As New JALRIVIATable
        GetAccID = ""
        objra.OpenTable("Select *from MAACCT Where Name='" & Replace(Na & "", "'", "''") & "' and code = '" & Trim(GlCode) & "'", CnnSQL)
        If objra.Rows.Count > 0 Then
            GetAccID = objra.Rows(0)("M_ID")
        End If
    End Function

    Function CheckMasterXML(ByVal rPath As String) As Boolean
        Dim SSDataSet As New DataSet
        Dim dd As Integer
        CheckMasterXML = False
        Try
            SSDataSet.ReadXml(rPath)
        Catch Exp As Exception
            SSDataSet.Dispose()
            Exit Function
        End Try
        For dd = 0 To SSDataSet.Tables.Count - 1
            If SSDataSet.Tables(dd).TableName = "TALLYMESSAGE" Then
                CheckMasterXML = True
                Exit For
            End If
        Next
        SSDataSet.Dispose()
    End Function

    Private Sub ProcessLedger(ByVal rPath As String)
        Dim lSet As New DataSet, lT As DataTable
        Dim llT As DataTable, dt_Op As DataTable
        Dim lStr As String
        Dim lDrOp As Double, lCrOp As Double
        Dim lEsi As Integer, AmtMethod As Short
        Dim id As Double, DbO As Double, CRO As Double
        Dim lDr As OdbcDataReader

        lSet.ReadXml(rPath)
        lT = lSet.Tables("DSPACCNAME")
        If lSet.Tables.Contains("DSPOPDRAMT") Then
            llT = lSet.Tables("DSPOPDRAMT")
            dt_Op = lSet.Tables("DSPOPCRAMT")
        Else
            MsgBox("Please give Opening Trial Balance...", MsgBoxStyle.Information)
            lSet.Dispose()
            Exit Sub
        End If
        AmtMethod = 0
        ExecuteSQL("DELETE from MAACCT where code='" & GlCode & "'")

        lDr = Nothing
        ExecuteReader("SELECT isnull(max(M_id)+1,1) FROM MAACCT WHERE rtrim(code) = '" & Trim(GlCode) & "' ", lDr, CnnSQL)
        While lDr.Read
            id = Val(lDr.Item(0) & "")
        End While
        lDr.Close()
        lDr = Nothing
        PB3.Minimum = 0
        PB3.Maximum = lT.Rows.Count
        PB3.Step = 1
        PB3.Visible = True
        For lEsi = 0 To lT.Rows.Count - 1
            CRO = 0
            lCrOp = 0
            Try
                CRO = Val(llT.Rows(lEsi)("DSPOPDRAMTA"))
                lCrOp = Val(dt_Op.Rows(lEsi)("DSPOPCRAMTA"))
            Catch ex As Exception
            End Try
            If Val(CRO) <> 0 And Val(lCrOp) = 0 Then AmtMethod = 1
            If Val(lCrOp) <> 0 And Val(CRO) = 0 Then AmtMethod = 0
            lStr = lT.Rows(lEsi)("DSPDISPNAME")
            lStr = Replace(lStr, Chr(10), "")
            lStr = Trim(lStr)
            If Asc(Mid(lStr, Len(lStr), 1)) = 32 Or Asc(Mid(lStr, Len(lStr), 1)) = 13 Then
                lStr = Mid(lStr, 1, Len(lStr) - 1)
            End If
            If AmtMethod = 1 Then
                CRO = CRO * (-1)
                ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount) values(" & Val(id) & ",'" & GlCode & "','" & Replace(Replace(Trim(lStr), "'", ""), "|", "\") & "'," & AmtMethod & "," & CRO & ")")
            Else
                lCrOp = lCrOp * (-1)
                ExecuteSQL("INSERT INTO MAACCT(M_id,code,name,type,amount) values(" & Val(id) & ",'" & GlCode & "','" & Replace(Replace(Trim(lStr), "'", ""), "|", "\") & "'," & AmtMethod & "," & lCrOp & ")")
            End If
            id = id + 1
            PB3.Value = lEsi + 1
            PB3.Refresh()
            Application.DoEvents()
        Next
        PB3.Refresh()
        PB3.Value = PB3.Maximum
        Application.DoEvents()
        PB3.Refresh()
        Application.DoEvents()
        PB3.Refresh()
        lSet.Dispose()
    End Sub
    Private Sub ProcessLedger_New(ByVal rPath As String)
        Dim lSet As New DataSet
        Dim lT As DataTable
        Dim dt_Op As DataTable
        Dim llT As DataTable
        Dim Lstr, Ustr As String
        Dim lDrOp As Double, lCrOp As Double
        Dim lEsi As Integer
        Dim AmtMethod As Short
        Dim id As Double, DbO As Double, CRO As Double, tICount As Integer
        Dim lDr As OdbcDataReader
        Dim objRa As JALRIVIATable

        lSet.ReadXml(rPath)
        lT = lSet.Tables("DSPACCNAME")
        If lSet.Tables.Contains("DSPOPDRAMT") Then
            llT = lSet.Tables("DSPOPDRAMT")
            dt_Op = lSet.Tables("DSPOPCRAMT")
        Else
            MsgBox("Please give Opening Trial Balance...", MsgBoxStyle.Information)
            lSet.Dispose()
            Exit Sub
        End If
        AmtMethod = 0
        Ustr = ""
        tICount = 0
        lDr = Nothing
        ExecuteReader("SELECT isnull(max(M_id)+1,1) FROM MAACCT WHERE rtrim(code) = '" & Trim(GlCode) & "' ", lDr, CnnSQL)
        While lDr.Read
            id = Val(lDr.Item(0) & "")
        End While
        lDr.Close()
        lDr = Nothing
        PB3.Minimum = 0
        PB3.Maximum = lT.Rows.Count
        PB3.Step = 1
        PB3.Visible = True
        objRa = New JALRIVIATable
        For lEsi = 0 To lT.Rows.Count - 1
            CRO = 0
            lCrOp = 0
            Try
                CRO = Val(llT.Rows(lEsi)("DSPOPDRAMTA"))
                lCrOp = Val(dt_Op.Rows(lEsi)("DSPOPCRAMTA"))
            Catch ex As Exception
            End Try
            If Val(CRO) <> 0 And Val(lCrOp) = 0 Then AmtMethod = 1
            If Val(lCrOp) <> 0 And Val(CRO) = 0 Then AmtMethod = 0
            Lstr = lT.Rows(lEsi)("DSPDISPNAME")
            Lstr = Replace(Lstr, Chr(10), "")
            Lstr = Trim(Lstr)
            If Asc(Mid(Lstr, Len(Lstr), 1)) = 32 Or Asc(Mid(Lstr, Len(Lstr), 1)) = 13 Then
                Lstr = Mid(Lstr, 1, Len(Lstr) - 1)
            End If
            If AmtMethod = 1 Then
                Ustr = Ustr & "Update MAACCT Set Amount=" & (CRO * (-1)) & " where code='" & GlCode & "' and Name='" & Replace(Replace(Trim(Lstr), "'", ""), "|", "\") & "'" & vbCrLf
            Else
                Ustr = Ustr & "Update MAACCT Set Amount=" & (lCrOp * (-1)) & " where code='" & GlCode & "' and Name='" & Replace(Replace(Trim(Lstr), "'", ""), "|", "\") & "'" & vbCrLf
            End If
            If Lstr = "Opening Stock" Then
                Dim rHD As JALRIVIATable

                rHD = New JALRIVIATable
                rHD.OpenTable("Select * from Maacct Where Code='" & GlCode & "' and Name='" & Lstr & "'", CnnSQL)
                If (rHD.Rows.Count = 0) Then
                    objRa.OpenTable("Select isnull(max(M_id)+1,1) as [Mx] from Maacct Where Code='" & GlCode & "'", CnnSQL)
                    If objRa.Rows.Count > 0 Then
                        If AmtMethod = 1 Then
                            ExecuteSQL("Insert Into Maacct (M_Id,Code,Name,Amount) VALUES (" & objRa.Rows(0)("Mx") & ",'" & GlCode & "','" & Lstr & "'," & (CRO * (-1)) & ")", CnnSQL)
                        Else
                            ExecuteSQL("Insert Into Maacct (M_Id,Code,Name,Amount) VALUES (" & objRa.Rows(0)("Mx") & ",'" & GlCode & "','" & Lstr & "'," & (lCrOp * (-1)) & ")", CnnSQL)
                        End If
                    End If

                End If
            End If
            tICount = tICount + 1
            If tICount >= 500 Then
                ExecuteSQL(Ustr)
                Ustr = ""
                tICount = 0
            End If
            PB3.Value = lEsi + 1
            PB3.Refresh()
            Application.DoEvents()
        Next
        If Ustr <> "" Then
            ExecuteSQL(Ustr)
            Ustr = ""
        End If
        PB3.Refresh()
        PB3.Value = PB3.Maximum
        Application.DoEvents()
        PB3.Refresh()
        Application.DoEvents()
        PB3.Refresh()
        lSet.Dispose()
    End Sub


End Class

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub MDAXlsImport_DayBook()
        'Create Object for Excel Application 
        Dim ObjWb1, Sheet1, objExcel As Object
        Dim rDr As Odbc.OdbcDataReader
        Dim Narration, chalanno, partygstin As String
        Dim PartyName, Particulars, Vtype, Remarks As String
        Dim Rno As Double
        Dim Prate As Double
        Dim OrgVno, Total, Ramount As Object
        Dim vno As Double
        Dim Lrmode As String
        Dim iRow As Integer

        objExcel = CreateObject("Excel.Application")
        objExcel.Workbooks.Open(TxtPath1.Text)
        ObjWb1 = objExcel.ActiveWorkbook
        Sheet1 = ObjWb1.ActiveSheet
        Sheet1 = ObjWb1.Worksheets.Item(1)

        Dim Rt1 As New JALRIVIATable
        Rt1.OpenTable("SELECT top 1 * FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "'", CnnSQL)

        If Rt1.Rows.Count > 0 Then
            If MsgBox("Do you want to clear Daybook first.", MsgBoxStyle.YesNo + MsgBoxStyle.Question, GLMDATitle & " - Question") = vbYes Then
                ExecuteSQL("DELETE from trvchr where code='" & GlCode & "'")
            End If
        End If

        rDr = Nothing
        ExecuteReader("SELECT isnull(max(M_id)+1,1) FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "' ", rDr, CnnSQL)
        Do While rDr.Read
            vno = Val(rDr.Item(0) & "")
        Loop
        rDr.Close()
        rDr = Nothing

        Rno = 0
        Dim Rt2 As New JALRIVIATable
        Rt2.OpenTable("SELECT isnull(max(vno)+1,1) as vno FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "' ", CnnSQL)
        If Rt2.Rows.Count > 0 Then Rno = Val(Rt2.Value(0, "vno") & "")
        Rt2 = Nothing

        Particulars = ""
        Vtype = ""
        PartyName = ""
        Lrmode = ""
        chalanno = ""
        partygstin = ""
        Pb1.Visible = True
        Pb1.Maximum = Sheet1.UsedRange.Rows.Count + 1
        Pb1.Minimum = 1
        Pb1.Step = 1
        Pb1.Value = 1

        Dim i As Integer
        For i = 2 To Sheet1.UsedRange.Rows.Count
            If Not IsNothing(Sheet1.cells(i, 1).value) Then
                Ramount = Sheet1.cells(i, 1).value
                PartyName = Sheet1.cells(i, 3).value
                Prate = Val(Sheet1.cells(i, 2).value)
                Particulars = Sheet1.cells(i, 6).value
                Vtype = Sheet1.cells(i, 9).value
                Lrmode = Sheet1.cells(i, 10).value
                OrgVno = Sheet1.cells(i, 11).value
                Remarks = Sheet1.cells(i, 7).value
                If Not IsNothing(Sheet1.cells(i, 5).value) Then
                    chalanno = "'" & Replace(Mid(Sheet1.cells(i, 5).value, 4, 2), "'", "''") & "-" & Replace(ChkMonth(Mid(Sheet1.cells(i, 5).value, 1, 2)), "'", "''") & "-" & Replace(Mid(Sheet1.cells(i, 5).value, 7, 4), "'", "''") & "'"
                Else
                    chalanno = "NULL"
                End If
                partygstin = Sheet1.cells(i, 4).value

                If Total = "" Then
                    Total = Sheet1.cells(i, 11).value
                ElseIf Total = Sheet1.cells(i, 11).value Then
                    OrgVno = ""
                Else
                    Total = Sheet1.cells(i, 11).value
                    OrgVno = Sheet1.cells(i, 11).value
                    Rno = Rno + 1
                End If

                Narration = Sheet1.cells(i, 8).value

                ExecuteSQL("INSERT INTO TRVCHR(m_id,code,name,amount,type,date1,vno,u_desc2,V_Type,RefNo,RefDT,PartyGSTIN,EnteredBy,Narr,OrgVno) values(" & vno & ",'" & GlCode & "','" & Replace(Replace(PartyName, "'", ""), "|", "\") & "'," & Prate & ",1,'" & Replace(Ramount, "'", "''") & "'," & Val(Rno) & ",'" & Replace(Particulars, "'", "") & "','" & Replace(Vtype, "'", "''") & "','" & Replace(partygstin, "'", "''") & "'," & chalanno & ",'" & Replace(Narration, "'", "''") & "','" & Replace(Lrmode, "'", "''") & "','" & Replace(Total, "'", "''") & "','" & Replace(OrgVno, "'", "''") & "')")
                vno = vno + 1
            End If
            Pb1.Value = Pb1.Value + 1
        Next
        objExcel.Application.Workbooks.Close()
        objExcel.Quit()

        Rt1.OpenTable("Select Distinct V_Type from Trvchr Where Code='" & GlCode & "' order by v_type", CnnSQL)
        If Rt1.Rows.Count > 0 Then
            ExecuteSQL("Delete from VoucherTypeLink where code='" & GlCode & "'", CnnSQL)
            For iRow = 0 To Rt1.Rows.Count - 1
                ExecuteSQL("Insert Into VoucherTypeLink (Code,V_Mstr,V_Tran) VALUES ('" & GlCode & "','" & Replace(Rt1.Rows(iRow)("v_Type").ToString, "'", "''") & "','" & Replace(Rt1.Rows(iRow)("v_Type").ToString, "'", "''") & "')", CnnSQL)
            Next
        End If

        ExecuteSQL("   UPDATE Trvchr   SET POS = ( SELECT POS FROM maacct WHERE code='" & GlCode & "' and (maacct.name = Trvchr.Name) and code='" & GlCode & "' ) WHERE code='" & GlCode & "' ", CnnSQL)
        ExecuteSQL("   UPDATE Trvchr   SET AccountID = ( SELECT M_id FROM maacct WHERE code='" & GlCode & "' and (maacct.name = Trvchr.Name) and code='" & GlCode & "' ) WHERE code='" & GlCode & "' ", CnnSQL)


        Pb1.Value = Pb1.Maximum
        Pb1.Refresh()
        Application.DoEvents()
    End Sub
End Class

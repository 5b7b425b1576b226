Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Windows.Forms

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub MDAXlsImport_DayBook_New()
        Dim PartyGstin As String
        Dim m_id As Double, ObjRs As OdbcDataReader, OwNer As Object, PaRty As String, lsql As String
        Dim i As Integer, j As Integer, mDate As Object, vRs As JALRIVIATable, rsVno As JALRIVIATable
        Dim excel As Object = CreateObject("Excel.Application")
        excel.Workbooks.Open(TxtPath1.Text)
        Dim wb As Object = excel.ActiveWorkbook
        Dim MySheet As Object
        MySheet = wb.ActiveSheet
        MySheet = wb.Worksheets.Item(1)
        Dim lrow As String
        Dim NaRR As String, descrip As String, V_type As String, vNo As String, col2 As String, col5 As String
        Dim lamnt As Double, Vn As Double

        vRs = New JALRIVIATable
        vRs.OpenTable("SELECT top 1 * FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "'", CnnSQL)
        If vRs.Rows.Count > 0 Then
            If MsgBox("Do you want to clear Daybook first.", vbQuestion + vbYesNo, GLMDATitle & " - Question") = vbYes Then
                ExecuteSQL("DELETE from trvchr where code='" & GlCode & "'")
            End If
        End If

        ObjRs = Nothing : ExecuteReader("SELECT isnull(max(M_id)+1,1) FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "' ", ObjRs, CnnSQL)
        Do While ObjRs.Read
            m_id = Val(ObjRs.Item(0) & "")
        Loop
        ObjRs.Close() : ObjRs = Nothing
        Vn = 0
        rsVno = New JALRIVIATable
        rsVno.OpenTable("SELECT isnull(max(vno)+1,1) as vno FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "' ", CnnSQL)
        If rsVno.Rows.Count > 0 Then
            Vn = Val(rsVno.Value(0, "vno") & "")
        End If
        rsVno = Nothing

        Dim cnt As Integer : cnt = 0
        lsql = "" : NaRR = "" : V_type = "" : PaRty = "" : vNo = "" : col5 = "" : col2 = ""
        Pb1.Visible = True
        Pb1.Maximum = MySheet.UsedRange.Rows.Count + 1
        Pb1.Minimum = 1
        Pb1.Step = 1
        Pb1.Value = 1
        For i = 2 To MySheet.UsedRange.Rows.Count
            If Not IsNothing(MySheet.cells(i, 1).value) Then
                mDate = MySheet.cells(i, 1).value
                PaRty = MySheet.cells(i, 3).value
                lamnt = Val(MySheet.cells(i, 2).value)
                NaRR = MySheet.cells(i, 6).value
                V_type = MySheet.cells(i, 9).value
                vNo = MySheet.cells(i, 10).value
                OwNer = MySheet.cells(i, 11).value
                descrip = MySheet.cells(i, 7).value
                If Not IsNothing(MySheet.cells(i, 5).value) Then
                    col5 = "'" & Replace(Mid(MySheet.cells(i, 5).value, 4, 2) & "-" & ChkMonth(Mid(MySheet.cells(i, 5).value, 1, 2)) & "-" & Mid(MySheet.cells(i, 5).value, 7, 4), "'", "''") & "'"
                Else
                    col5 = "NULL" 'DATE
                End If

                col2 = MySheet.cells(i, 4).value
                If lrow = "" Then
                    lrow = MySheet.cells(i, 11).value
                Else
                    If lrow = MySheet.cells(i, 11).value Then
                        OwNer = ""
                    Else
                        lrow = MySheet.cells(i, 11).value
                        OwNer = MySheet.cells(i, 11).value
                        Vn = Vn + 1
                    End If
                End If
                PartyGstin = MySheet.cells(i, 8).value

                lsql = lsql & "(" & m_id & ",'" & GlCode & "','" & Replace(Replace(PaRty, "'", ""), "|", "\") & "'," & lamnt & ",1,'" & Replace(mDate & "", "'", "''") & "'," & Val(Vn) & ",'" & Replace(NaRR, "'", "") & "','" & Replace(V_type, "'", "''") & "','" &
                    Replace(col2, "'", "''") & "'," & col5 & ",'" & Replace(PartyGstin, "'", "''") & "','" & Replace(vNo, "'", "''") & "','" & Replace(lrow, "'", "''") & "','" & Replace(OwNer & "", "'", "''") & "'),"

                cnt = cnt + 1
                If cnt >= 1000 Then
                    lsql = Mid(lsql, 1, Len(lsql) - 1)
                    ExecuteSQL("INSERT INTO TRVCHR (m_id,code,name,amount,type,date1,vno,u_desc2,V_Type,RefNo,RefDT,PartyGSTIN,EnteredBy,Narr,OrgVno) values" & lsql & "")
                    lsql = "" : cnt = 0
                End If
                m_id = m_id + 1
            End If
            Pb1.Value = Pb1.Value + 1
        Next
        excel.Application.Workbooks.Close()
        excel.Quit()

        If lsql <> "" Then
            lsql = Mid(lsql, 1, Len(lsql) - 1)
            ExecuteSQL("INSERT INTO TRVCHR (m_id,code,name,amount,type,date1,vno,u_desc2,V_Type,RefNo,RefDT,PartyGSTIN,EnteredBy,Narr,OrgVno) values" & lsql & "")
        End If

        vRs.OpenTable("Select Distinct V_Type from Trvchr Where Code='" & GlCode & "' order by v_type", CnnSQL)
        If vRs.Rows.Count > 0 Then
            ExecuteSQL("Delete from VoucherTypeLink where code='" & GlCode & "'", CnnSQL)
            For j = 0 To vRs.Rows.Count - 1
                ExecuteSQL("Insert Into VoucherTypeLink (Code,V_Mstr,V_Tran) VALUES ('" & GlCode & "','" & Replace(vRs.Rows(j).Item("v_Type").ToString, "'", "''") & "','" & Replace(vRs.Rows(j).Item("v_Type").ToString, "'", "''") & "')", CnnSQL)
            Next
        End If

        ExecuteSQL("   UPDATE Trvchr   SET POS = ( SELECT POS FROM maacct WHERE code='" & GlCode & "' and (maacct.name = Trvchr.Name) and code='" & GlCode & "' ) WHERE code='" & GlCode & "' ", CnnSQL)

        ExecuteSQL("   UPDATE Trvchr   SET AccountID = ( SELECT M_id FROM maacct WHERE code='" & GlCode & "' and (maacct.name = Trvchr.Name) and code='" & GlCode & "' ) WHERE code='" & GlCode & "' ", CnnSQL)

        Pb1.Value = Pb1.Maximum
        Pb1.Refresh()
        Application.DoEvents()
    End Sub
End Class

Imports System.Data.SqlClient
Imports bravoTix.ModMain
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    ''-------------------------------------------BUSY --------------------------------------------------

    Sub BUSYXlsImport_DayBook()
        Dim Xlapp As Object = CreateObject("Excel.Application")
        Call Xlapp.Workbooks.Open(TxtPath1.Text)
        Dim wb As Object
        Dim ws As Object
        wb = Xlapp.ActiveWorkbook
        ws = wb.ActiveSheet

        ws = wb.Worksheets.Item(1)

        Dim t2 As New JALRIVIATable
        t2.OpenTable("SELECT top 1 * FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "'", CnnSQL)
        If t2.Rows.Count > 0 Then
            Dim ans As Boolean
            ans = MsgBox("Do you want to clear Daybook first.", vbQuestion + vbYesNo, GLMDATitle & " - Question") = MsgBoxResult.Yes
            If ans Then
                ExecuteSQL("DELETE from trvchr where code='" & GlCode & "'")
            End If
        End If

        Dim Rst As Odbc.OdbcDataReader = Nothing
        Dim M_id As Double

        ExecuteReader("SELECT isnull(max(M_id)+1,1) FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "' ", Rst, CnnSQL)
        Do While Rst.Read
            M_id = Val(Rst.Item(0) & "")
        Loop
        Rst.Close()

        Rst = Nothing

        Dim Rstvno As JALRIVIATable
        Dim Vno As Double
        Vno = 0
        Rstvno = New JALRIVIATable
        Rstvno.OpenTable("SELECT isnull(max(vno)+1,1) as vno FROM TRVCHR WHERE rtrim(code) = '" & Trim(GlCode) & "' ", CnnSQL)
        If Rstvno.Rows.Count > 0 Then
            Vno = Val(Rstvno.Value(0, "vno") & "")
        End If
        Rstvno = Nothing

        Dim U_Desc2 As String
        Dim V_Type As String
        Dim Name As String

        Dim RefNo As String
        Dim RefDT As String
        Dim PartyGSTIN As String
        Dim EnteredBy As String
        Dim FiledValue As Object
        Dim OrgVno As Object

        Dim Amount As Double

        Dim Tradate As Object
        Dim TraDate1 As String
        U_Desc2 = ""
        V_Type = ""
        Name = ""
        EnteredBy = ""
        RefDT = ""
        RefNo = ""

        Me.Pb1.Visible = True

        Me.Pb1.Maximum = ws.UsedRange.Rows.Count + 1
        Me.Pb1.Minimum = 1
        Me.Pb1.Step = 1
        Me.Pb1.Value = 1

        Dim T_r As Integer
        T_r = 1
        For RwId As Integer = 1 To ws.UsedRange.Rows.Count - 1
            If Not IsNothing(ws.cells(RwId, 1).value) Then
                If ws.cells(RwId, 1).value = "Date" Then
                    T_r = RwId + 1
                    Exit For
                End If
            End If
        Next

        For RwId As Integer = T_r To ws.UsedRange.Rows.Count - 1
            If Not IsNothing(ws.cells(RwId, 5).value) Then
                If Not IsNothing(ws.cells(RwId, 1).value) Then
                    Dim DAT(4) As String
                    DAT(0) = Mid(ws.cells(RwId, 1).value, 4, 2)
                    DAT(1) = "-"
                    DAT(2) = ChkMonth(Mid(ws.cells(RwId, 1).value, 1, 2))
                    DAT(3) = "-"
                    DAT(4) = Mid(ws.cells(RwId, 1).value, 7, 4)
                    Tradate = String.Concat(DAT)
                End If


                If GLSt_Date > Tradate Or GLEd_Date < Tradate Then
                    Me.Cursor = Cursors.Default
                    MsgBox("Please Select Correct Day Book for Corrent Finincial Year...")
                    Xlapp.Application.Workbooks.Close()
                    Xlapp.Quit()
                    Exit Sub
                End If
                Name = ws.cells(RwId, 4).value
                If Val(ws.cells(RwId, 5).value) > Val(ws.cells(RwId, 6).value) Then
                    Amount = Val(ws.cells(RwId, 5).value)
                Else
                    Amount = Val(ws.cells(RwId, 6).value) * -1
                End If
                If Val(ws.cells(RwId, 5).value) = Val(ws.cells(RwId, 6).value) Then
                    U_Desc2 = U_Desc2 & ws.cells(RwId, 4).value & ","

                End If


                If Not IsNothing(ws.cells(RwId, 2).value) AndAlso Not Trim(ws.cells(RwId, 2).value.ToString) = "" Then
                    V_Type = ws.cells(RwId, 2).value
                End If
                EnteredBy = ""
                FiledValue = ws.cells(RwId, 11).value()

                OrgVno = ws.cells(RwId, 11).value()
                TraDate1 = ws.cells(RwId, 4).value()

                RefDT = "NULL"
                RefNo = ""
                FiledValue = U_Desc2
                If Not Vno = 1 And Not IsNothing(ws.cells(RwId, 1).value) Then
                    If Len(U_Desc2) > 0 Then
                        U_Desc2 = Mid(U_Desc2, 1, Len(U_Desc2) - 1)
                    End If

                    ExecuteSQL("Update Trvchr Set U_Desc2='" & Replace(U_Desc2, "'", "''") & "' where code='" & GlCode & "' and Vno=" & Vno, CnnSQL)
                    U_Desc2 = ""
                    FiledValue = ""
                    Vno = Vno + 1
                Else
                    If Not IsNothing(ws.cells(RwId, 1).value) Then
                        If Len(U_Desc2) > 0 Then
                            U_Desc2 = Mid(U_Desc2, 1, Len(U_Desc2) - 1)
                        End If

                        ExecuteSQL("Update Trvchr Set U_Desc2='" & Replace(U_Desc2, "'", "''") & "' where code='" & GlCode & "' and Vno=" & Vno, CnnSQL)
                        U_Desc2 = ""
                        FiledValue = ""
                        Vno = Vno + 1
                    End If
                End If

                PartyGSTIN = ""
                If Not Amount = 0 Then

                    FiledValue = ""
                    ExecuteSQL("INSERT INTO TRVCHR(m_id,code,name,amount,type,date1,vno,u_desc2,V_Type,RefNo,RefDT,PartyGSTIN,EnteredBy,Narr,OrgVno) values(" & M_id & ",'" & GlCode & "','" & Replace(Replace(Name, "'", ""), "|", "\") & "'," & Amount & ",1,'" & Replace(Tradate, "'", "''") & "'," & Val(Vno) & ",'" & Replace(U_Desc2, "'", "") & "','" & Replace(V_Type, "'", "''") & "','" & RefNo & "'," & RefDT & ",'" & PartyGSTIN & "','" & EnteredBy & "','" & FiledValue & "','" & Replace(OrgVno, "'", "''") & "')")

                End If
                M_id = M_id + 1

            End If
            Pb1.Value += 1
        Next
        t2.OpenTable("SELECT DISTINCT  V_Type aa FROM trvchr WHERE code ='" & GlCode & "'  ORDER BY aa", CnnSQL)
        If t2.Rows.Count > 0 Then
            ExecuteSQL("Delete from VoucherTypeLink where Code='" & GlCode & "'", CnnSQL)
            Dim ir1 As String = ""
            For ir As Integer = 0 To t2.Rows.Count - 1
                If InStr(t2.Rows(ir).Item("aa").ToString, "Rcpt") > 0 Then
                    ir1 = "Bank Receipt"
                Else
                    If InStr(t2.Rows(ir).Item("aa").ToString, "Pymt") > 0 Then
                        ir1 = "Bank Payment"
                    Else
                        If InStr(t2.Rows(ir).Item("aa").ToString, "Cntr") > 0 Then
                            ir1 = "Contra"
                        Else
                            If InStr(t2.Rows(ir).Item("aa").ToString, "Jrnl") > 0 Then
                                ir1 = "Journal"
                            Else
                                If InStr(t2.Rows(ir).Item("aa").ToString, "PrRt") > 0 Then
                                    ir1 = "Purchase Return"
                                Else
                                    If InStr(t2.Rows(ir).Item("aa").ToString, "SlRt") > 0 Then
                                        ir1 = "Sale Return"
                                    Else
                                        If InStr(t2.Rows(ir).Item("aa").ToString, "Sale") > 0 Then
                                            ir1 = "Sales"
                                        Else
                                            If InStr(t2.Rows(ir).Item("aa").ToString, "Purc") > 0 Then
                                                ir1 = "Purchase"
                                            Else
                                                ir1 = "Journal"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ExecuteSQL("Insert Into VoucherTypeLink (Code,V_Mstr,V_Tran) VALUES ('" & GlCode & "','" & ir1 & "','" & Replace(t2.Rows(ir).Item("aa").ToString, "'", "''") & "')", CnnSQL)
            Next
        End If
        ExecuteSQL("   UPDATE Trvchr  SET OrgVType=V_Type WHERE code='" & GlCode & "' ", CnnSQL)
        ExecuteSQL("   UPDATE Trvchr   SET V_Type = ( SELECT V_Mstr FROM VoucherTypeLink WHERE code='" & GlCode & "' and (VoucherTypeLink.V_Tran = Trvchr.V_Type and code='" & GlCode & "' )) WHERE code='" & GlCode & "' ", CnnSQL)
        ExecuteSQL("   UPDATE Trvchr   SET POS = ( SELECT POS FROM maacct WHERE code='" & GlCode & "' and (maacct.name = Trvchr.Name) and code='" & GlCode & "' ) WHERE code='" & GlCode & "' ", CnnSQL)
        ExecuteSQL("   UPDATE Trvchr   SET AccountID = ( SELECT M_id FROM maacct WHERE code='" & GlCode & "' and (maacct.name = Trvchr.Name) and code='" & GlCode & "' ) WHERE code='" & GlCode & "' ", CnnSQL)
        Me.Pb1.Value = Me.Pb1.Maximum
        Me.Pb1.Refresh()
        Application.DoEvents()
        Xlapp.Application.Workbooks.Close()
        Xlapp.Quit()


    End Sub
End Class

Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Sub SetAcSettings_TDL()
        Dim Rt As New JALRIVIATable
        Dim Rt2 As New JALRIVIATable
        Rt.OpenTable("Select * From Maacct22 Where Code='" & GlCode & "'", CnnSQL)
        If Rt.Rows.Count = 0 Then
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Unsecured Loan%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','LOAN'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and (Parent='Cash' or Parent='Cash-in-hand') and  Parent NOT LIKE  ('%Bank%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Cash'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Fixed Assets%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','FASSET'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Sundry Debtor%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Sundry Debtors'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Sundry Creditor%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Sundry Creditors'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Bank%') and  Parent NOT LIKE  ('%Cash%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Bank Accounts'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Expense%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','PNL'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If

            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent Like ('%Income%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','PNLINC'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If

            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent like ('%Purchase%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Purchase'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent  Like ('%Sale%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Sales'," & Rt2.Rows(i)("POS").ToString & ")")
                Next
            End If
            ExecuteSQL("INSERT INTO MAACCT22(code,name,type) values('" & GlCode & "','Sunday','WHDAY')")
        End If

        ExecuteSQL("Update maacct22  set  maacct22.POS = maacct2.pos  FROM maacct2 WHERE maacct2.name  = maacct22.name  AND  maacct2.Code ='" & GlCode & "'  AND maacct22.Code ='" & GlCode & "'", CnnSQL)
    End Sub


    Sub SetAcSettings()
        Dim Rt As New JALRIVIATable
        Dim Rt2 As New JALRIVIATable
        Rt.OpenTable("Select * From Maacct22 Where Code='" & GlCode & "'", CnnSQL)
        If Rt.Rows.Count = 0 Then
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Unsecured Loan%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','LOAN'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("LOAN", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and (Name='Cash' or Name='Cash-in-hand') and  Name NOT LIKE  ('%Bank%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Cash'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("Cash", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Fixed Assets%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','FASSET'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("FASSET", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Sundry Debtor%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Sundry Debtors'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("Sundry Debtors", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Sundry Creditor%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Sundry Creditors'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("Sundry Creditors", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Bank%') and  Name NOT LIKE  ('%Cash%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Bank Accounts'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("Bank Accounts", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Expense%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','PNL'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("PNL", Rt2.Rows(i)("Name").ToString)
                Next
            End If

            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name Like ('%Income%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','PNLINC'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("PNLINC", Rt2.Rows(i)("Name").ToString)
                Next
            End If

            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name like ('%Purchase%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Purchase'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("Purchase", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            Rt2.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name  Like ('%Sale%')", CnnSQL)
            If Rt2.Rows.Count > 0 Then
                For i = 0 To Rt2.Rows.Count - 1
                    ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Rt2.Rows(i)("Name").ToString.Replace("'", "''") & "','Sales'," & Rt2.Rows(i)("POS").ToString & ")")
                    SetSettingWithSubGrps("Sales", Rt2.Rows(i)("Name").ToString)
                Next
            End If
            ExecuteSQL("INSERT INTO MAACCT22(code,name,type) values('" & GlCode & "','Sunday','WHDAY')")
        End If

        ExecuteSQL("Update maacct22  set  maacct22.POS = maacct2.pos  FROM maacct2 WHERE maacct2.name  = maacct22.name  AND  maacct2.Code ='" & GlCode & "'  AND maacct22.Code ='" & GlCode & "'", CnnSQL)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Process.Start(Application.StartupPath & "\MdaAudit.pdf")
    End Sub

    Private Sub Pic1_Click(sender As Object, e As EventArgs) Handles Pic1.Click
        If FImpTy = "BUSYXLS" Then
            Process.Start(Application.StartupPath & "\BuzyMaster.jpg")
        Else
            Process.Start(Application.StartupPath & "\Master.jpg")
        End If
    End Sub

    Private Sub Pic2_Click(sender As Object, e As EventArgs) Handles Pic2.Click
        Process.Start(Application.StartupPath & "\Trial.jpg")
    End Sub

    Private Sub Pic3_Click(sender As Object, e As EventArgs) Handles Pic3.Click
        If FImpTy = "BUSYXLS" Then
            Process.Start(Application.StartupPath & "\BuzyDayBook.jpg")
        Else
            Process.Start(Application.StartupPath & "\DBook.jpg")
        End If
    End Sub

    Private Sub Pic4_Click(sender As Object, e As EventArgs) Handles Pic4.Click
        Process.Start(Application.StartupPath & "\VType.jpg")
    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub
    Sub SetDGV1()
        DGV1.Rows.Clear()
        DGV1.Columns.Clear()
        DGV1.Columns.Add("Blk1", "Name")
        DGV1.Columns.Add("Blk2", "Grp")
        DGV1.Columns.Add("Blk3", "POS")
        DGV1.Columns(0).Width = 100
        DGV1.Columns(1).Width = 100
        DGV1.Columns(2).Width = 100
    End Sub

    Sub SetSettingWithSubGrps(Ty As String, Grp As String)
        SetDGV1()
        SetDGV2()
        Dim Rt As New JALRIVIATable

        Rt.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent='" & Replace(Grp, "'", "''") & "'", CnnSQL)
        If Rt.Rows.Count > 0 Then
            Dim Rw(2) As String
            For i = 0 To Rt.Rows.Count - 1
                Rw(0) = Rt.Rows(i)("Name").ToString
                Rw(1) = Ty
                Rw(2) = Rt.Rows(i)("POS").ToString
                DGV1.Rows.Add(Rw)
            Next
            LPos = 0
            Sub1_SetSettingWithSubGrps(Ty, Grp)
        End If

    End Sub

    Sub Sub1_SetSettingWithSubGrps(Ty As String, Grp As String)
        Dim Rt As New JALRIVIATable

beginx:
        For i = LPos To DGV1.Rows.Count - 1

            If DGV1.Item(0, i).Value & "" <> "" Then
                Rt.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Parent='" & Replace(DGV1.Item(0, i).Value & "", "'", "''") & "'", CnnSQL)
                If Rt.Rows.Count > 0 Then
                    Dim Rw(2) As String
                    For j = 0 To Rt.Rows.Count - 1
                        Rw(0) = Rt.Rows(j)("Name").ToString
                        Rw(1) = Ty
                        Rw(2) = Rt.Rows(j)("POS").ToString
                        DGV1.Rows.Add(Rw)
                    Next
                End If
                Dim R(2) As String
                R(0) = DGV1.Item(0, i).Value
                R(1) = Ty
                R(2) = DGV1.Item(1, i).Value
                DGV2.Rows.Add(R)
                DGV1.Rows.RemoveAt(i)
                GoTo beginx
            End If
        Next
        If LPos = DGV1.Rows.Count - 1 Then
            For j = 0 To DGV2.Rows.Count - 1
                If DGV2.Item(0, j).Value & "" <> "" Then ExecuteSQL("INSERT INTO MAACCT22(code,name,type,POS) values('" & GlCode & "','" & Replace(DGV2.Item(0, j).Value & "", "'", "''") & "','" & DGV2.Item(1, j).Value & "'," & Val(DGV2.Item(2, j).Value & "") & ")")
            Next
        Else
            LPos = LPos + 1
            Sub1_SetSettingWithSubGrps(Ty, "11")
        End If
    End Sub

    Private Sub CmdCloseBalance_Click(sender As Object, e As EventArgs) Handles CmdCloseBalance.Click
        Update_ClosingBalance()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Create_DateWiseCashBankAc_New()
        MsgBox("Done...")
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim FS As New Microsoft.VisualBasic.FileIO.FileSystem
        If FS.FileExists(Application.StartupPath & "\Ledger_Group.xls") Then Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(Application.StartupPath & "\Ledger_Group.xls")
        FileCopy(Application.StartupPath & "\Reports\Ledger_Group.xls", Application.StartupPath & "\Ledger_Group.xls")
        Process.Start(Application.StartupPath & "\Ledger_Group.xls")
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim FS As New Microsoft.VisualBasic.FileIO.FileSystem
        If FS.FileExists(Application.StartupPath & "\DayBook.xls") Then Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(Application.StartupPath & "\DayBook.xls")
        FileCopy(Application.StartupPath & "\Reports\DayBook.xls", Application.StartupPath & "\DayBook.xls")
        Process.Start(Application.StartupPath & "\DayBook.xls")
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dispose()
        FrmDiffAccSoft.Show()
    End Sub
End Class

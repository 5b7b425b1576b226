Imports System.Data.SqlClient
Imports System.Math

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub MDAxlsImport()

        Dim ExcelAppz As Object
        ExcelAppz = CreateObject("Excel.Application") 'Create Excel application'

        ExcelAppz.Workbooks.Open(TxtMaster.Text)
        Dim WorkBookz As Object = ExcelAppz.ActiveWorkbook
        Dim WorkSheetz As Object = WorkBookz.ActiveSheet
        WorkSheetz = WorkBookz.Worksheets.Item(1)

        ExecuteSQL("Delete from Maacct Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from ProcessTable Where Proc_Comp='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)

        Dim Last_Id As Double
        Dim Pos_Last_Id As Double


        ExecuteSQL("Delete from Trvchr" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)

        ExecuteSQL("Delete from setup Where Code='" & GlCode & "'", CnnSQL)

        ExecuteSQL("Delete from AccDateWiseDetail where  code = '" & Trim(GlCode) & "'", CnnSQL)
        ExecuteSQL("Delete from AccSmry where  code = '" & Trim(GlCode) & "'", CnnSQL)

        ExecuteSQL("Delete from U_Misc Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from U_GSTR2 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from ProcessRSF Where Code='" & GlCode & "'", CnnSQL)

        PB2.Maximum = WorkSheetz.UsedRange.Rows.Count()
        PB2.Minimum = 11
        PB2.Visible = True

        Dim RsMaAcct As New JALRIVIATable
        Dim RsTemp As New JALRIVIATable

        Pos_Last_Id = 0

        RsTemp.OpenTable("Select isnull(Max(POS),0) + 1  as [POS] from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        If RsTemp.Rows.Count > 0 Then
            Pos_Last_Id = RsTemp.Rows(0)("Pos")
        End If


        Last_Id = 0
        RsTemp.OpenTable("Select isnull(Max(M_ID),0) + 1  as [Mid] from Maacct Where Code='" & GlCode & "'", CnnSQL)
        If RsTemp.Rows.Count > 0 Then
            Last_Id = RsTemp.Rows(0)("Mid")
        End If

        PB2.Maximum = WorkSheetz.UsedRange.Rows.Count() + 1
        PB2.Minimum = 1
        PB2.Step = 0
        PB2.Value = 1

        Dim i, j As Integer

        For i = 2 To WorkSheetz.UsedRange.Rows.Count()

            RsMaAcct.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(WorkSheetz.cells(i, 3).value & "", "'", "''") & "'", CnnSQL)

            If RsMaAcct.Rows.Count = 0 Then
                If Not IsNothing(WorkSheetz.cells(i, 1).value) Then
                    ExecuteSQL("Insert Into Maacct2 (Name,POS,Code) VALUES ( '" & Replace(WorkSheetz.cells(i, 3).value & "", "'", "''") & "'," & "" & Pos_Last_Id & "," & "'" & GlCode & "')", CnnSQL)

                    Pos_Last_Id = Pos_Last_Id + 1
                End If
            End If

            If i Mod 2 = 0 Then PB2.Value = PB2.Value + 1
        Next

        For j = 2 To WorkSheetz.UsedRange.Rows.Count()

            If Not IsNothing(WorkSheetz.cells(j, 1).value) Then
                RsMaAcct.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(WorkSheetz.cells(j, 3).value & "", "'", "''") & "'", CnnSQL)
                If RsMaAcct.Rows.Count > 0 Then
                    Dim DOp As Double = 0
                    If Not IsNothing(WorkSheetz.cells(j, 2).value) Then
                        DOp = WorkSheetz.cells(j, 2).value & ""
                    End If

                    ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,GSTIN,Amount) VALUES ( " & Last_Id & "," & "'" & Replace(WorkSheetz.cells(j, 1).value & "", "'", "''") & "'," & "" & RsMaAcct.Rows(0)("POS").ToString & "," & "'" & GlCode & "'," & "'" & Replace(WorkSheetz.cells(j, 5).value & "", "'", "''") & "'," & "" & DOp & ")", CnnSQL)

                    Last_Id = Last_Id + 1
                End If
            End If

            If j Mod 2 = 0 Then PB2.Value = PB2.Value + 1
        Next

        ExcelAppz.Application.Workbooks.Close()
        ExcelAppz.Quit()
        PB2.Value = PB2.Maximum
        PB2.Refresh()
        Application.DoEvents()
    End Sub
End Class

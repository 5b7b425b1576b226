Imports bravoTix.AutoUpdater
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub BUSYxlsImport()
        Dim mPos As Double
        Dim ObjExcel As Object
        Dim objBook As Object
        Dim objSheet As Object
        ObjExcel = CreateObject("Excel.Application")
        Try
        ObjExcel.Workbooks.Open(TxtMaster.Text)
        objBook = ObjExcel.ActiveWorkbook
        objSheet = objBook.ActiveSheet
        objSheet = objBook.Worksheets.Item(1)

        ExecuteSQL("Delete from Maacct Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)

        ExecuteSQL("Delete from ProcessTable Where Proc_Comp='" & GlCode & "'", CnnSQL)

        ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)

        ExecuteSQL("Delete from Trvchr" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from setup Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from AccDateWiseDetail where  code = '" & Trim(GlCode) & "'", CnnSQL)
        ExecuteSQL("Delete from AccSmry where  code = '" & Trim(GlCode) & "'", CnnSQL)
        ExecuteSQL("Delete from U_Misc Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from U_GSTR2 Where Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("Delete from ProcessRSF Where Code='" & GlCode & "'", CnnSQL)


        PB2.Maximum = objSheet.UsedRange.Rows.Count
        PB2.Minimum = 11
        PB2.Visible = True

        Dim objRec As New JALRIVIATable
        Dim ObjSStock As New JALRIVIATable

        Dim M_Id As Double
        Dim opnBal As Double

        mPos = 0
        ObjSStock.OpenTable("Select isnull(Max(POS),0) + 1  as [POS] from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        If ObjSStock.Rows.Count > 0 Then
            mPos = ObjSStock.Rows(0).Item("Pos")
        End If

        M_Id = 0
        ObjSStock.OpenTable("Select isnull(Max(M_ID),0) + 1  as [Mid] from Maacct Where Code='" & GlCode & "'", CnnSQL)
        If ObjSStock.Rows.Count > 0 Then M_Id = ObjSStock.Rows(0).Item("Mid")

        PB2.Maximum = objSheet.UsedRange.Rows.Count + 1
        PB2.Minimum = 1
        PB2.Step = 0
        PB2.Value = 1

        For i As Integer = 6 To objSheet.UsedRange.Rows.Count

            objRec.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(objSheet.cells(i, 3).value & "", "'", "''") & "'", CnnSQL)
            If objRec.Rows.Count = 0 Then

                If Not IsNothing(objSheet.cells(i, 1).value) Then

                    ExecuteSQL("Insert Into Maacct2 (Name,POS,Code) VALUES ( '" & Replace(objSheet.cells(i, 3).value & "", "'", "''") & "'," & "" & mPos & "," & "'" & GlCode & "')", CnnSQL)
                    mPos = mPos + 1
                End If
            End If


            If i Mod 2 = 0 Then
                PB2.Value = PB2.Value + 1
            End If
        Next

        For i As Integer = 6 To objSheet.UsedRange.Rows.Count

            If Not IsNothing(objSheet.cells(i, 1).value) Then

                objRec.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(objSheet.cells(i, 3).value & "", "'", "''") & "'", CnnSQL)

                If objRec.Rows.Count > 0 Then

                    opnBal = 0
                    If Val(objSheet.cells(i, 4).value) > Val(objSheet.cells(i, 5).value) Then
                        opnBal = Val(objSheet.cells(i, 4).value & "")
                    Else
                        opnBal = Val(objSheet.cells(i, 5).value & "") * -1
                    End If


                    ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,GSTIN,Amount) VALUES ( " & M_Id & "," & "'" & Replace(objSheet.cells(i, 1).value & "", "'", "''") & "'," & "" & objRec.Rows(0).Item("POS").ToString & "," & "'" & GlCode & "'," & "''," & "" & opnBal & ")", CnnSQL)
                    M_Id = M_Id + 1

                End If
            End If

            If i Mod 2 = 0 Then
                PB2.Value = PB2.Value + 1
            End If
        Next

        Finally
            ObjExcel.Application.Workbooks.Close()
            ObjExcel.Quit()
        End Try

        PB2.Value = PB2.Maximum
        PB2.Refresh()

        System.Windows.Forms.Application.DoEvents()

        Exit Sub
    End Sub


End Class

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub SetDGV4()
        DGV4.Rows.Clear()
        DGV4.Columns.Clear()
        DGV4.Columns.Add("Blk1", "Blk1")
        DGV4.Columns.Add("Name", "AccGrp")
        DGV4.Columns.Add("Text1", "Text1")
        DGV4.Columns.Add("Text2", "Text2")
        DGV4.Columns.Add("Text3", "Text3")
        DGV4.Columns.Add("Text4", "Text4")
        DGV4.Columns.Add("Text5", "Amt")

        DGV4.Columns(0).Width = 5
        DGV4.Columns(0).Visible = False
        DGV4.Columns(2).Width = 120
        DGV4.Columns(3).Width = 120
        DGV4.Columns(4).Width = 100
        DGV4.Columns(5).Width = 5
        DGV4.Columns(6).Width = 5
        DGV4.Columns(1).Width = DGV4.Width - DGV4.Columns(0).Width - DGV4.Columns(2).Width - DGV4.Columns(3).Width - DGV4.Columns(4).Width - DGV4.Columns(5).Width - DGV4.Columns(6).Width - 12

        DGV4.AllowUserToAddRows = False
    End Sub
    Public Sub SetDGV5()
        DGV5.Rows.Clear()
        DGV5.Columns.Clear()
        DGV5.Columns.Add("Blk1", "Blk1")
        DGV5.Columns.Add("Name", "AccGrp")
        DGV5.Columns.Add("Text1", "Text1")
        DGV5.Columns.Add("Text2", "Text2")
        DGV5.Columns.Add("Text3", "Text3")
        DGV5.Columns(0).Width = 5
        DGV5.Columns(0).Visible = False
        DGV5.Columns(2).Width = 120
        DGV5.Columns(3).Width = 120
        DGV5.Columns(1).Width = DGV5.Width - DGV5.Columns(0).Width - DGV5.Columns(2).Width - DGV5.Columns(3).Width - 12

        DGV5.AllowUserToAddRows = False
    End Sub

    Private Sub releaseObject(obj As Object)
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    Public Sub Fill_DGV4_DGV5()
        Dim xlApp As Object
        Dim xlwbk As Object
        Dim xlSheet As Object
        xlApp = CreateObject("Excel.Application")

        xlApp.Workbooks.Open(TxtMaster.Text)
        xlwbk = xlApp.ActiveWorkbook

        xlSheet = xlwbk.ActiveSheet
        xlSheet = xlwbk.Worksheets.Item(1)
        Dim xlApp_DGV5 As Object
        Dim xlwbk_DGV5 As Object
        Dim xlSheet_DGV5 As Object
        xlApp_DGV5 = CreateObject("Excel.Application")
        xlApp_DGV5.Workbooks.Open(TxtPath.Text)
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

        SetDGV4()

        Dim i As Integer
        Dim TotRows As Double

        TotRows = 11
        PB2.Maximum = xlSheet.UsedRange.Rows.Count
        PB2.Minimum = 11
        PB2.Visible = True
        For i = CInt(TotRows) To xlSheet.UsedRange.Rows.Count

            If IsNothing(xlSheet.cells(i, 2).value) = False Then
                Dim strName As String = xlSheet.cells(i, 2).value
                Dim AccGrp() As String

                strName = strName.Replace(Chr(160), "")
                AccGrp = {"", strName, xlSheet.cells(i + 1, 6).value, xlSheet.cells(i + 1, 11).value}
                DGV4.Rows.Add(AccGrp)

            End If

            PB2.Step = PB2.Step + 1
            PB2.Value = i
        Next

        xlApp.Application.Workbooks.Close()
        xlApp.Quit()
        xlApp = Nothing

        SetDGV5()

        xlwbk_DGV5 = xlApp_DGV5.ActiveWorkbook

        xlSheet_DGV5 = xlwbk_DGV5.ActiveSheet
        xlSheet_DGV5 = xlwbk_DGV5.Worksheets.Item(1)
        For i = 11 To xlSheet_DGV5.UsedRange.Rows.Count
            If IsNothing(xlSheet_DGV5.cells(i, 2).value) = False Then
                Dim strName As String = xlSheet_DGV5.cells(i, 2).value
                Dim AccGrp() As String

                strName = strName.Replace(Chr(160), "")
                AccGrp = {"", strName, xlSheet_DGV5.cells(i + 1, 6).value, xlSheet_DGV5.cells(i + 1, 11).value}
                DGV5.Rows.Add(AccGrp)

            End If
        Next
        xlApp_DGV5.Application.Workbooks.Close()
        xlApp_DGV5.Quit()
        xlApp_DGV5 = Nothing

        Dim T5, T4 As Integer
        For T5 = 0 To DGV5.Rows.Count - 1
            For T4 = 0 To DGV4.Rows.Count - 1
                If UCase(Trim(DGV5.Rows(T5).Cells(1).Value)) = UCase(Trim(DGV4.Rows(T4).Cells(1).Value)) Then
                    DGV4.Rows(T4).Cells(4).Value = "ok"
                    DGV4.Rows(T4).Cells(6).Value = Val(DGV5.Rows(T5).Cells(2).Value & "") + Val(DGV5.Rows(T5).Cells(3).Value & "")
                    Exit For
                End If
            Next T4
        Next T5

        Dim R1 As New JALRIVIATable
        Dim R2 As New JALRIVIATable
        Dim Mid, Pos As Double
        Pos = 0
        R2.OpenTable("Select isnull(Max(POS),0) + 1  as [POS] from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
        If R2.Rows.Count > 0 Then
            Pos = R2.Rows(0).Item("Pos")
        End If

        Mid = 0
        R2.OpenTable("Select isnull(Max(M_ID),0) + 1  as [Mid] from Maacct Where Code='" & GlCode & "'", CnnSQL)
        If R2.Rows.Count > 0 Then
            Mid = R2.Rows(0).Item("Mid")
        End If

        PB3.Minimum = 0
        PB3.Maximum = DGV4.Rows.Count - 1
        PB3.Step = 1
        PB3.Visible = True
        Dim SjParAgg As Double
        Dim R As Integer

        For R = 0 To DGV4.Rows.Count - 1

            If DGV4.Rows(R).Cells(4).Value & "" <> "" Then

                DGV4.Rows(R).Cells(5).Value = DGV4.Rows(SjParAgg).Cells(1).Value
                R1.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & CStr(DGV4.Rows(SjParAgg).Cells(1).Value & "").Replace("'", "''") & "'", CnnSQL)
                If R1.Rows.Count = 0 Then
                    ExecuteSQL("Insert Into Maacct2 (Name,POS,Code) VALUES ( '" & CStr(DGV4.Rows(SjParAgg).Cells(1).Value & "").Replace("'", "''") & "'," & "" & Pos & "," & "'" & GlCode & "')", CnnSQL)
                    Dim DrCr, Dr, Cr As Double
                    DrCr = 0
                    Dr = 0
                    Cr = 0
                    Dr = Val(DGV4.Rows(R).Cells(2).Value & "")
                    Cr = Val(DGV4.Rows(R).Cells(3).Value & "") * -1
                    DrCr = Dr + Cr
                    ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,Amount) VALUES ( " & Mid & "," & "'" & CStr(DGV4.Rows(R).Cells(1).Value & "").Replace("'", "''") & "'," & "" & Pos & "," & "'" & GlCode & "'," & "" & DrCr & ")", CnnSQL)
                    Pos = Pos + 1
                    Mid = Mid + 1
                Else
                    Dim DrCr1, Dr1, Cr1 As Double
                    DrCr1 = 0
                    Dr1 = 0
                    Cr1 = 0
                    Dr1 = Val(DGV4.Rows(R).Cells(2).Value & "")
                    Cr1 = Val(DGV4.Rows(R).Cells(3).Value & "") * -1
                    DrCr1 = Dr1 + Cr1
                    ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,Amount) VALUES ( " & Mid & "," & "'" & CStr(DGV4.Rows(R).Cells(1).Value & "").Replace("'", "''") & "'," & "" & R1.Rows(0).Item("POS") & "," & "'" & GlCode & "'," & "" & DrCr1 & ")", CnnSQL)
                    Mid = Mid + 1
                End If
            Else
                SjParAgg = R
            End If
            PB3.Value = R
        Next R

    End Sub
End Class

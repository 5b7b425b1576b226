Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Public Sub FARVisionxlsImport_New()
        Dim XL As Object = Nothing
        Dim XLWb As Object
        Dim XLSh As Object
        Try
            XL = CreateObject("Excel.Application")
            XL.Workbooks.Open(TxtMaster.Text)
            XLWb = XL.ActiveWorkbook
            XLSh = XLWb.ActiveSheet
            XLSh = XLWb.Worksheets.Item(1)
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

            PB2.Maximum = XLSh.UsedRange.Rows.Count
            PB2.Minimum = 11
            PB2.Visible = True
            Dim RtRtPrty As New JALRIVIATable
            Dim RtRtPrty1 As New JALRIVIATable
            Dim ClsRRw As Double
            ClsRRw = 0
            RtRtPrty1.OpenTable("Select isnull(Max(POS),0) + 1  as [POS] from Maacct2 Where Code='" & GlCode & "'", CnnSQL)
            If RtRtPrty1.Rows.Count > 0 Then
                ClsRRw = RtRtPrty1.Rows(0)("Pos")
            End If
            Dim M_Id As Double
            M_Id = 0
            RtRtPrty1.OpenTable("Select isnull(Max(M_ID),0) + 1  as [Mid] from Maacct Where Code='" & GlCode & "'", CnnSQL)
            If RtRtPrty1.Rows.Count > 0 Then
                M_Id = RtRtPrty1.Rows(0)("Mid")
            End If
            PB2.Maximum = XLSh.UsedRange.Rows.Count + 1
            PB2.Minimum = 1
            PB2.Step = 0
            PB2.Value = 1

            Dim Dv1 As Object
            Dim Dv2 As Object
            Dim Cnt As Integer
            For Cnt = 14 To XLSh.UsedRange.Rows.Count
                Dv1 = XLSh.cells(Cnt, 1).value
                Dv2 = XLSh.cells(Cnt + 1, 1).value
                XLSh.Range("A" & Cnt).Select()
                Dim ggg As String
                Dim M1 As String
                Dim M2 As String
                Dim M3 As String
                Dim M4 As String
                Dim M5 As String

                If XLSh.Range("A" & Cnt).Font.Bold Then
                    If XLSh.Range("A" & Cnt).IndentLevel = 0 Then
                        ggg = XLSh.cells(Cnt, 1).value
                        RtRtPrty.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtRtPrty.Rows.Count = 0 Then
                            If Not IsNothing(XLSh.cells(Cnt, 1).value) Then
                                ExecuteSQL("Insert Into Maacct2 (Name,POS,Code,Parent) VALUES ( '" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & "" & ClsRRw & "," & "'" & GlCode & "','')", CnnSQL)
                                ClsRRw = ClsRRw + 1
                            End If
                        End If
                    ElseIf XLSh.Range("A" & Cnt).IndentLevel = 1 Then
                        M1 = XLSh.cells(Cnt, 1).value
                        RtRtPrty.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtRtPrty.Rows.Count = 0 Then
                            If Not IsNothing(XLSh.cells(Cnt, 1).value) Then
                                ExecuteSQL("Insert Into Maacct2 (Name,POS,Code,Parent) VALUES ( '" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & "" & ClsRRw & "," & "'" & GlCode & "','" & Replace(ggg, "'", "''") & "')", CnnSQL)
                                ClsRRw = ClsRRw + 1
                            End If
                        End If
                    ElseIf XLSh.Range("A" & Cnt).IndentLevel = 2 Then
                        M2 = XLSh.cells(Cnt, 1).value
                        RtRtPrty.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtRtPrty.Rows.Count = 0 Then
                            If Not IsNothing(XLSh.cells(Cnt, 1).value) Then
                                ExecuteSQL("Insert Into Maacct2 (Name,POS,Code,Parent) VALUES ( '" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & ClsRRw & ",'" & GlCode & "','" & Replace(M1, "'", "''") & "')", CnnSQL)
                                ClsRRw = ClsRRw + 1
                            End If
                        End If
                    ElseIf XLSh.Range("A" & Cnt).IndentLevel = 3 Then
                        M3 = XLSh.cells(Cnt, 1).value
                        RtRtPrty.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtRtPrty.Rows.Count = 0 Then
                            If Not IsNothing(XLSh.cells(Cnt, 1).value) Then
                                ExecuteSQL("Insert Into Maacct2 (Name,POS,Code,Parent) VALUES ( '" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & "" & ClsRRw & "," & "'" & GlCode & "','" & Replace(M2, "'", "''") & "')", CnnSQL)
                                ClsRRw = ClsRRw + 1
                            End If
                        End If
                    ElseIf XLSh.Range("A" & Cnt).IndentLevel = 4 Then
                        M4 = XLSh.cells(Cnt, 1).value
                        RtRtPrty.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtRtPrty.Rows.Count = 0 Then
                            If Not IsNothing(XLSh.cells(Cnt, 1).value) Then
                                ExecuteSQL("Insert Into Maacct2 (Name,POS,Code,Parent) VALUES ( '" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & "" & ClsRRw & "," & "'" & GlCode & "','" & Replace(M3, "'", "''") & "')", CnnSQL)
                                ClsRRw = ClsRRw + 1
                            End If
                        End If
                    ElseIf XLSh.Range("A" & Cnt).IndentLevel = 5 Then
                        M5 = XLSh.cells(Cnt, 1).value
                        RtRtPrty.OpenTable("Select * from Maacct2 Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtRtPrty.Rows.Count = 0 Then
                            If Not IsNothing(XLSh.cells(Cnt, 1).value) Then
                                ExecuteSQL("Insert Into Maacct2 (Name,POS,Code,Parent) VALUES ( '" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & "" & ClsRRw & "," & "'" & GlCode & "','" & Replace(M4, "'", "''") & "')", CnnSQL)
                                ClsRRw = ClsRRw + 1
                            End If
                        End If
                    End If
                Else
                    If XLSh.Range("A" & Cnt).IndentLevel < XLSh.Range("A" & (Cnt + 1)).IndentLevel Then
                    Else
                        Dim RtLdg As New JALRIVIATable
                        RtLdg.OpenTable("Select * from Maacct Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        If RtLdg.Rows.Count = 0 Then
                            Dim Amt As Double
                            Amt = 0
                            If Val(XLSh.cells(Cnt, 2).value) > Val(XLSh.cells(Cnt, 3).value) Then
                                Amt = Val(XLSh.cells(Cnt, 2).value & "")
                            Else
                                Amt = Val(XLSh.cells(Cnt, 3).value & "") * -1
                            End If
                            ExecuteSQL("Insert Into Maacct (M_Id,Name,POS,Code,GSTIN,Amount) VALUES ( " & M_Id & "," & "'" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'," & "" & ClsRRw - 1 & "," & "'" & GlCode & "'," & "''," & "" & Amt & ")", CnnSQL)
                            M_Id = M_Id + 1
                        Else
                            Dim Amt1 As Double
                            Amt1 = 0
                            If Val(XLSh.cells(Cnt, 2).value) > Val(XLSh.cells(Cnt, 3).value) Then
                                Amt1 = Val(XLSh.cells(Cnt, 2).value & "")
                            Else
                                Amt1 = Val(XLSh.cells(Cnt, 3).value & "") * -1
                            End If
                            ExecuteSQL("Update Maacct Set Amount=Amount + " & Amt1 & " Where Code='" & GlCode & "' and Name='" & Replace(XLSh.cells(Cnt, 1).value, "'", "''") & "'", CnnSQL)
                        End If
                        RtLdg.Clear()
                        RtLdg.Dispose()
                        RtLdg = Nothing
                    End If
                End If
            Next

            XL.Application.Workbooks.Close()
            XL.Quit()
            XL = Nothing
            PB2.Value = PB2.Maximum
            PB2.Refresh()
            Application.DoEvents()
        Catch ex As Exception
            ex.ToString()
            MsgBox(ex.Message)
        Finally
            If XL IsNot Nothing Then
                XL.Application.Workbooks.Close()
                XL.Quit()
            End If
        End Try
    End Sub
End Class

Imports bravoTix.ModuleaddonImport
Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json
Imports bravoTix.ModMain

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    Private Sub CmdOk_Click(sender As Object, e As System.EventArgs) Handles CmdOk.Click
        Dim chk As Boolean
        Dim RsTrvchr As New JALRIVIATable, RsTrvchrName As New JALRIVIATable
        If FImpTy = "MDATATXT" Then
            If TxtPath1.Text = "" Then
                MsgBox("Please Select MDA Tally Txt File...")
                Exit Sub
            End If
            Me.Cursor = Cursors.WaitCursor
            Pb1.Visible = True
            Pb1.Minimum = 1
            RsTrvchr.OpenTable("Select Top 1 * from Trvchr_" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)
            If RsTrvchr.Rows.Count > 0 Then FTxtDBMore = True

            ReadFiles_TDL(TxtPath1.Text)

            Me.Cursor = Cursors.Default
            If MsgBox("Data Imported successfully." & vbCrLf & _
                "Do you want to import other parts of day book ?", _
                vbYesNo + MsgBoxStyle.Question, GLMDATitle & ":- Confirmation") = MsgBoxResult.Yes Then
                FTxtDBMore = True
                TxtPath1.Text = ""
                Pb1.Minimum = 1
                Pb1.Value = 1
                Pb1.Refresh()
            Else
                Me.Cursor = Cursors.WaitCursor
                Pb1.Maximum = 8
                Pb1.Value = 1
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()
                'delete all tables
                ExecuteSQL("Delete from ProcessTable Where Proc_Comp='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from Trvchr" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from setup Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from AccDateWiseDetail where  code = '" & Trim(GlCode) & "'", CnnSQL)
                ExecuteSQL("Delete from AccSmry where  code = '" & Trim(GlCode) & "'", CnnSQL)
                ExecuteSQL("Delete from U_Misc Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from U_GSTR2 Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from ProcessRSF Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("DELETE from TallyData where code='" & GlCode & "'")
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()
                'fill account smry table
                Fill_AccSmry()
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()
                '''set accounts
                If GLSettFld = True Then
                    SetAcSettings_TDL()
                Else
                    SetAcSettings()
                End If
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()
                ''''update CLOSING BALANCE FROM TRANSACTIONS DETAIL
                Update_ClosingBalance()
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()

                'Update Bank Book And Cash Book
                Create_DateWiseCashBankAc_New()
                Pb1.Value = Pb1.Value + 1
                Pb1.Refresh()
                Application.DoEvents()

                End  'if need to exit

                Pb1.Visible = False
                Me.Cursor = Cursors.Default
            End If
            Exit Sub

        ElseIf FImpTy = "FARV" Then
            If Not TxtMaster.Text = "" And Not TxtPath.Text = "" Then
                If Opt1.Checked = True Then
                    Fill_DGV4_DGV5()
                Else
                    Fill_DGV4_DGV5_NewFarVision()
                End If
            End If

            If TxtPath1.Text <> "" Then ProcessDayBook_Nordavio()

            RsTrvchr.OpenTable("Select Top 1 * from Trvchr where code='" & GlCode & "'" & _
                      " and OrgVno<>'' and OrgVno in (Select OrgVno from Trvchr where code='" & GlCode & "' and OrgVno<>'' Group by OrgVno Having Count(OrgVno)>1) ", CnnSQL)
            If RsTrvchr.Rows.Count > 0 Then
                RsTrvchrName.OpenTable("Select * from Trvchr where code='" & GlCode & "'" & _
                      " and OrgVno='" & RsTrvchr.Rows(0)("OrgVno").ToString.Replace("'", "''") & "'" & _
                      " and Name='" & RsTrvchr.Rows(0)("Name").ToString.Replace("'", "''") & "'" & _
                      " and Date1='" & RsTrvchr.Rows(0)("Date1") & "'" & _
                      " and Amount=" & Val(RsTrvchr.Rows(0)("Amount").ToString) & "", CnnSQL)

                If RsTrvchrName.Rows.Count > 1 Then
                    MsgBox("Duplicate Data exist. Please Re-import the DayBook.", , "Error")
                    ExecuteSQL("Delete from Trvchr Where Code='" & GlCode & "'", CnnSQL)
                    Pb1.Visible = False
                    PB2.Visible = False
                    PB3.Visible = False
                    PB4.Visible = False
                    cmdBrowse.Visible = False
                    cmdBrowse2.Visible = False
                    cmdBrowse3.Visible = False
                    TxtMaster.Text = ""
                    TxtPath.Text = ""
                    TxtPath1.Text = ""
                    TxtPath2.Text = ""
                    Exit Sub
                End If
            End If
            If MsgBox("Data Imported successfully." & vbCrLf & _
                "Do you want to import other parts of day book ?", _
                 vbYesNo + MsgBoxStyle.Question, GLMDATitle & ":- Confirmation") = MsgBoxResult.Yes Then
                Pb1.Visible = False
                PB2.Visible = False
                PB3.Visible = False
                PB4.Visible = False
                cmdBrowse.Visible = False
                cmdBrowse2.Visible = False
                cmdBrowse3.Visible = False
                TxtMaster.Text = ""
                TxtPath.Text = ""
                TxtPath1.Text = ""
                TxtPath2.Text = ""
            Else
                If FUpdt = 0 Then
                    '''''''''Update Setup Table and other table Like Misc or RSF or GSTR2
                    Update_ClosingBalance()
                    Create_DateWiseCashBankAc_New()
                    FUpdt = 1
                End If
                Delete_LicCode()
                CmdCancel_Click(sender, e)
            End If

        ElseIf FImpTy = "BUSYXLS" Then
            '===================Busy
            If Not TxtMaster.Text = "" Then
                BUSYxlsImport()
            End If
            If TxtPath1.Text <> "" Then
                BUSYXlsImport_DayBook()
            End If
            Fill_AccSmry()
            SetAcSettings()
            ExecuteSQL("UPDATE Trvchr SET POS = maacct.pos FROM Trvchr INNER JOIN Maacct on Trvchr.accountid = Maacct.M_id  AND trvchr.code =maacct.code Where Trvchr.Code='" & GlCode & "'", CnnSQL)

            If MsgBox("Data Imported successfully." & vbCrLf & _
                "Do you want to import other parts of day book ?", vbYesNo + MsgBoxStyle.Question, GLMDATitle & ":- Confirmation") = MsgBoxResult.Yes Then
                Pb1.Visible = False
                PB2.Visible = False
                PB3.Visible = False
                PB4.Visible = False
                cmdBrowse.Visible = False
                cmdBrowse2.Visible = False
                cmdBrowse3.Visible = False
                TxtMaster.Text = ""
                TxtPath.Text = ""
                TxtPath1.Text = ""
                TxtPath2.Text = ""
            Else
                If FUpdt = 0 Then
                    '''''''''Update Setup Table and other table Like Misc or RSF or GSTR2
                    Update_ClosingBalance()
                    Create_DateWiseCashBankAc_New()
                    FUpdt = 1
                End If
                Delete_LicCode()
                CmdCancel_Click(sender, e)
            End If
        ElseIf FImpTy = "MDAXLS" Then
            '=============================MDA
            If Not TxtMaster.Text = "" Or Not TxtPath1.Text = "" Then
                '***Master And LedgerBalance Import
                If Not TxtMaster.Text = "" Then
                    MDAxlsImport()
                End If
                '***DayBook Import
                If Not TxtPath1.Text = "" Then
                   MDAXlsImport_DayBook_New()
                End If
                '***Update Tables
                Fill_AccSmry()
                SetAcSettings()

                RsTrvchr.OpenTable("Select Top 1 * from Trvchr where code='" & GlCode & "'" & _
                      " and OrgVno<>'' and OrgVno in (Select OrgVno from Trvchr where code='" & GlCode & "' and OrgVno<>'' Group by OrgVno Having Count(OrgVno)>1) ", CnnSQL)
                If RsTrvchr.Rows.Count > 0 Then
                    RsTrvchrName.OpenTable("Select * from Trvchr where code='" & GlCode & "'" & _
                          " and OrgVno='" & RsTrvchr.Rows(0)("OrgVno").ToString.Replace("'", "''") & "'" & _
                          " and Name='" & RsTrvchr.Rows(0)("Name").ToString.Replace("'", "''") & "'" & _
                          " and Date1='" & RsTrvchr.Rows(0)("Date1") & "'" & _
                          " and Amount=" & Val(RsTrvchr.Rows(0)("Amount").ToString) & "", CnnSQL)

                    If RsTrvchrName.Rows.Count > 1 Then
                        MsgBox("Duplicate Data exist. Please Re-import the DayBook.", , "Error")
                        ExecuteSQL("Delete from Trvchr Where Code='" & GlCode & "'", CnnSQL)
                        Pb1.Visible = False
                        PB2.Visible = False
                        PB3.Visible = False
                        PB4.Visible = False
                        cmdBrowse.Visible = False
                        cmdBrowse2.Visible = False
                        cmdBrowse3.Visible = False
                        TxtMaster.Text = ""
                        TxtPath.Text = ""
                        TxtPath1.Text = ""
                        TxtPath2.Text = ""
                        Exit Sub
                    End If
                End If

                ExecuteSQL("UPDATE Trvchr SET POS = maacct.pos FROM Trvchr INNER JOIN Maacct on Trvchr.accountid = Maacct.M_id  AND trvchr.code =maacct.code Where Trvchr.Code='" & GlCode & "'", CnnSQL)

                If MsgBox("Data Imported successfully." & vbCrLf & _
                    "Do you want to import other parts of day book ?", vbYesNo + MsgBoxStyle.Question, GLMDATitle & ":- Confirmation") = MsgBoxResult.Yes Then

                    Pb1.Visible = False
                    PB2.Visible = False
                    PB3.Visible = False
                    PB4.Visible = False
                    cmdBrowse.Visible = False
                    cmdBrowse2.Visible = False
                    cmdBrowse3.Visible = False
                    TxtMaster.Text = ""
                    TxtPath.Text = ""
                    TxtPath1.Text = ""
                    TxtPath2.Text = ""
                Else
                    If FUpdt = 0 Then
                        '''''''''Update Setup Table and other table Like Misc or RSF or GSTR2
                        Update_ClosingBalance()
                        Create_DateWiseCashBankAc_New()
                        FUpdt = 1
                    End If
                    Delete_LicCode()
                    CmdCancel_Click(sender, e)
                End If

            Else
                MsgBox("Please Select Respective Excel Files...")
                Exit Sub
            End If
        Else

            If Trim(TxtPath1.Text) <> "" Then CorrectXMLFiles(TxtPath1.Text, "DB")
            If Trim(TxtPath2.Text) <> "" Then CorrectXMLFiles(TxtPath2.Text, "VM")

            If Trim(TxtMaster.Text) <> "" Then
                If Trim(TxtMaster.Text) = "" Then
                    MsgBox("Please select the Master XML file.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                    TxtMaster.Focus()
                    Exit Sub
                Else
                    If Trim(TxtMaster.Text) <> "" Then
                        If Trim(TxtMaster.Text) = Trim(TxtPath.Text) Then
                            Me.Cursor = Cursors.Default
                            MsgBox("Data can not be imported from same XML Files." & vbCrLf & "Please select the correct XML files.", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                            Exit Sub
                        End If
                    End If

                    ProcessMaster_New(Trim(TxtMaster.Text))
                    If Trim(TxtPath.Text) <> "" Then
                        ProcessLedger_New(Trim(TxtPath.Text))
                    End If
                    chk = True
                End If
            End If

            If Trim(TxtPath1.Text) <> "" Then
                If Trim(TxtPath1.Text) = "" Then
                    MsgBox("Please select the Daybook XML file .", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                    TxtPath1.Focus()
                    Exit Sub
                End If

                ProcessDaybook(Trim(System.Windows.Forms.Application.StartupPath & "\DB.xml"))
                ImportDayBook_Items(System.Windows.Forms.Application.StartupPath & "\DB.xml")

                chk = True
            End If
            If Trim(TxtPath2.Text) <> "" Then
                If Trim(TxtPath2.Text) = "" Then
                    MsgBox("Please select the Voucher Type Master XML file .", MsgBoxStyle.Information, GLMDATitle & ":- Information")
                    TxtPath2.Focus()
                    Exit Sub
                End If
                ProcessVoucherParent(Trim(Application.StartupPath & "\VM.xml"))
                chk = True
            End If

            Dim Rs As New JALRIVIATable
            If chk = True Then
                ExecuteSQL("Delete from ProcessTable Where Proc_Comp='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from Maacct22 Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from Trvchr" & GlCode & " Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from setup Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from AccDateWiseDetail where  code = '" & Trim(GlCode) & "'", CnnSQL)
                ExecuteSQL("Delete from AccSmry where  code = '" & Trim(GlCode) & "'", CnnSQL)
                ExecuteSQL("Delete from U_Misc Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from U_GSTR2 Where Code='" & GlCode & "'", CnnSQL)
                ExecuteSQL("Delete from ProcessRSF Where Code='" & GlCode & "'", CnnSQL)

                'Fill Account smry table
                Fill_AccSmry()
                SetAcSettings()
                Me.Cursor = Cursors.Default

                RsTrvchr.OpenTable("Select Top 1 * from Trvchr where code='" & GlCode & "'" & _
                   " and OrgVno<>'' and OrgVno in (Select OrgVno from Trvchr where code='" & GlCode & "' and OrgVno<>'' Group by OrgVno Having Count(OrgVno)>1) ", CnnSQL)
                If RsTrvchr.Rows.Count > 0 Then
                    RsTrvchrName.OpenTable("Select * from Trvchr where code='" & GlCode & "'" & _
                          " and OrgVno='" & RsTrvchr.Rows(0)("OrgVno").ToString.Replace("'", "''") & "'" & _
                          " and Name='" & RsTrvchr.Rows(0)("Name").ToString.Replace("'", "''") & "'" & _
                          " and Date1='" & RsTrvchr.Rows(0)("Date1") & "'" & _
                          " and Amount=" & Val(RsTrvchr.Rows(0)("Amount").ToString) & "", CnnSQL)

                    If RsTrvchrName.Rows.Count > 1 Then
                        MsgBox("Duplicate Data exist. Please Re-import the DayBook.", , "Error")
                        ExecuteSQL("Delete from Trvchr Where Code='" & GlCode & "'", CnnSQL)
                        Pb1.Visible = False
                        PB2.Visible = False
                        PB3.Visible = False
                        PB4.Visible = False
                        cmdBrowse.Visible = False
                        cmdBrowse2.Visible = False
                        cmdBrowse3.Visible = False
                        TxtMaster.Text = ""
                        TxtPath.Text = ""
                        TxtPath1.Text = ""
                        TxtPath2.Text = ""
                        Exit Sub
                    End If
                End If

                ExecuteSQL("UPDATE Trvchr SET POS = maacct.pos FROM Trvchr INNER JOIN Maacct on Trvchr.accountid = Maacct.M_id  AND trvchr.code =maacct.code Where Trvchr.Code='" & GlCode & "'", CnnSQL)

                If MsgBox("Data Imported successfully." & vbCrLf & _
                   "Do you want to import other parts of day book ?", _
                    vbYesNo + MsgBoxStyle.Question, GLMDATitle & ":- Confirmation") = MsgBoxResult.Yes Then
                    Pb1.Visible = False
                    PB2.Visible = False
                    PB3.Visible = False
                    PB4.Visible = False
                    cmdBrowse.Visible = False
                    cmdBrowse2.Visible = False
                    cmdBrowse3.Visible = False
                    TxtMaster.Text = ""
                    TxtPath.Text = ""
                    TxtPath1.Text = ""
                    TxtPath2.Text = ""
                Else
                    If FUpdt = 0 Then
                        Me.Cursor = Cursors.WaitCursor
                        LblWorkProc.Visible = True
                        Application.DoEvents()
                        '''''''''Update Setup Table and other table Like Misc or RSF or GSTR2
                        Update_ClosingBalance()
                        Create_DateWiseCashBankAc_New()
                        FUpdt = 1

                        Me.Cursor = Cursors.Default
                    End If
                    Delete_LicCode()
                    CmdCancel_Click(sender, e)
                End If

            Else
                Me.Cursor = Cursors.Default
                MsgBox("Please Select Correct Files...", MsgBoxStyle.Information, GLMDATitle & ":- Information")
            End If

        End If


    End Sub


End Class

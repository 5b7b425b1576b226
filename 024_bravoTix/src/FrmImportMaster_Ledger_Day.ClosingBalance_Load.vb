' Recalculates ledger closing balances for the current company code (GlCode) after an import, and
' sets up the import form around that work. The older routine works on the per-code tables in
' set-based SQL. It tags vouchers with a master type, drops non-accounting vouchers, links voucher
' rows to accounts by name, and then fills Amount1 in id batches. The newer routine walks
' maacct_Temp one account at a time, adding debits and subtracting credits from trvchr_Temp. The
' cancel handler runs the post-import sequence and ends the program, while the other members
' handle the audit database files, INI counters and startup, and the Load handler shows the
' controls for each import type.
Imports System.Data.Odbc
Imports System.IO

Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The steps must run in this order. The delete filters on VTypeMstr set by the first update,
    ''' POS is joined on the accountid set just before it, and Amount1 sums by AccountID.
    ''' </summary>
    Public Sub Update_ClosingBalance_Old()
        Dim mSQL As String
        Dim RS As New JALRIVIATable
        Dim I As Integer, J As Integer

        ' Each text change is followed by Refresh and DoEvents so the button repaints while the UI
        ' thread is blocked in long SQL calls.
        CmdCloseBalance.Refresh()
        CmdCloseBalance.Text = "Balances Updating..."
        System.Windows.Forms.Application.DoEvents()
        CmdCloseBalance.Refresh()
        System.Windows.Forms.Application.DoEvents()


        ' Copies the master type from VoucherTypeLink by matching V_Type to V_Tran within the same
        ' code. Because it uses an inner join, rows with no link keep whatever VTypeMstr they had.
        ExecuteSQL("UPDATE trvchr_" & GlCode & "  SET VTypeMstr = t.V_Mstr " & _
                    " FROM  trvchr_" & GlCode & "  c INNER JOIN VoucherTypeLink t " & _
                    "ON c.V_Type  = t.V_Tran  AND c.code=t.code " & _
                    " WHERE c.code ='" & GlCode & "' and t.code='" & GlCode & "'", CnnSQL)

        Dim RS3 As New JALRIVIATable
        mSQL = ""
        ' DISTINCT keeps each voucher number once in the IN list. The later delete removes every
        ' row with a listed Vno, not only the rows of the listed types.
        RS3.OpenTable("Select distinct Vno From Trvchr_" & GlCode & " Where Code='" & GlCode & "' and (VtypeMstr='Job Work In Order' or VtypeMstr='Job Work Out Order' " & _
        " or VtypeMstr='Delivery Note' or VtypeMstr='Material In' or VtypeMstr='Material Out' " & _
        " or VtypeMstr='Memorandum'  or VtypeMstr='Purchase Order'  or VtypeMstr='Rejections In' or VtypeMstr='Rejections Out'  or VtypeMstr='Receipt Note' " & _
        " or VtypeMstr='Sales Order'  OR  VTypeMstr ='Delivery Challan')", CnnSQL)

        ' With no matching vouchers the delete is skipped, so an empty IN () list is never sent.
        If RS3.Rows.Count > 0 Then
            For I = 0 To RS3.Rows.Count - 1
                ' Single quotes inside a Vno are doubled so the value stays inside its SQL string
                ' literal.
                mSQL = mSQL & "'" & RS3.Rows(I).Item("Vno").ToString.Replace("'", "''") & "',"
            Next I
            ' Every item is written with a trailing comma, so the last comma is removed to close the
            ' IN list. For example, vouchers A and B give 'A','B'.
            mSQL = Strings.Left(mSQL, Len(mSQL) - 1)
            ExecuteSQL("Delete From Trvchr_" & GlCode & " Where Code='" & GlCode & "' and Vno in ( " & mSQL & ")", CnnSQL)
        End If

        ' Matches voucher rows to accounts by Name within the same code. Rows whose name matches
        ' no account keep their previous accountid.
        ExecuteSQL("UPDATE Trvchr_" & GlCode & " SET accountid = maacct_" & GlCode & ".M_ID FROM Trvchr_" & GlCode & " INNER JOIN Maacct_" & GlCode & "  on Trvchr_" & GlCode & ".Name = Maacct_" & GlCode & ".Name  AND trvchr_" & GlCode & ".code =maacct_" & GlCode & ".code Where Trvchr_" & GlCode & ".Code='" & GlCode & "'", CnnSQL)
        ExecuteSQL("UPDATE Trvchr_" & GlCode & " SET POS = maacct_" & GlCode & ".pos FROM Trvchr_" & GlCode & " INNER JOIN Maacct_" & GlCode & " on Trvchr_" & GlCode & ".accountid = Maacct_" & GlCode & ".M_id  AND trvchr_" & GlCode & ".code =maacct_" & GlCode & ".code Where Trvchr_" & GlCode & ".Code='" & GlCode & "'", CnnSQL)

        ' isnull turns an empty account table into 0, which skips the whole balance loop below.
        RS.OpenTable("Select isnull(max(M_Id),0) as MX from Maacct_" & GlCode & " Where  code='" & GlCode & "'", CnnSQL)

        If Val(RS.Rows(0)("MX")) > 0 Then
            Dim MX As Integer
            MX = Val(RS.Rows(0)("MX"))

            ' This loop updates M_id ranges in steps of 1000, from 1 up to the highest account id. For
            ' example, MX = 2500 gives J = 1, 1001 and 2001. Both range ends are inclusive, so an
            ' id such as 1001 falls in two batches and is computed again with the same value.
            For J = 1 To MX - 0 Step 1000
                ' With a highest id below 1000, the first and only batch shows the total as both
                ' done and total.
                If J = 1 And Val(RS.Rows(0)("MX")) < 1000 Then
                    CmdCloseBalance.Text = "Updating (" & Val(RS.Rows(0)("MX")) & "/" & Val(RS.Rows(0)("MX")) & ")"
                    LblWorkProc.Text = "Update Closing Balances (" & Val(RS.Rows(0)("MX")) & "/" & Val(RS.Rows(0)("MX")) & ")"
                    LblWorkProc.Refresh()
                    CmdCloseBalance.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                ElseIf J + 1000 < Val(RS.Rows(0)("MX")) Then
                    CmdCloseBalance.Text = "Updating(" & (J + 1000) & "/" & Val(RS.Rows(0)("MX")) & ")"
                    LblWorkProc.Text = "Update Closing Balances (" & J + 1000 & "/" & Val(RS.Rows(0)("MX")) & ")"
                    LblWorkProc.Refresh()
                    CmdCloseBalance.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                Else
                    CmdCloseBalance.Text = "Updating(" & Val(RS.Rows(0)("MX")) & "/" & Val(RS.Rows(0)("MX")) & ")"
                    CmdCloseBalance.Refresh()
                    LblWorkProc.Text = "Update Closing Balances (" & Val(RS.Rows(0)("MX")) & "/" & Val(RS.Rows(0)("MX")) & ")"
                    LblWorkProc.Refresh()
                    System.Windows.Forms.Application.DoEvents()
                End If

                ' Amount1 is the opening Amount plus the sum of Type=1 voucher amounts for the
                ' account. With no Type=1 rows, isnull gives 0, so Amount1 equals Amount. Type=0
                ' rows are not subtracted here.
                ExecuteSQL("UPDATE maacct_" & GlCode & " SET Amount1 = (SELECT Amount+(SELECT isnull(sum(amount),0) as TotDr FROM trvchr_" & GlCode & " WHERE Type=1 and code =MA.code  AND AccountID =MA.M_ID  ))" & " FROM maacct_" & GlCode & " MA WHERE code ='" & GlCode & "'  and (M_id>=" & J & " and M_id<=" & J + 1000 & ")  ", CnnSQL)
            Next
        End If
        ' PosType is taken from the maacct22 row with the same pos and code. Accounts with no
        ' match keep their old PosType.
        ExecuteSQL("UPDATE Maacct_" & GlCode & " SET PosType = t.Type FROM  Maacct_" & GlCode & " c INNER JOIN maacct22 t ON c.Pos = t.pos AND c.code=t.code  WHERE c.code ='" & GlCode & "'", CnnSQL)
        CmdCloseBalance.Text = "Update Completed..."
        LblWorkProc.Text = "Update Closing Balances Completed"
        LblWorkProc.Refresh()
        System.Windows.Forms.Application.DoEvents()
        CmdCloseBalance.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Matches vouchers by trimmed, upper-cased name rather than accountid. amount1 = amount +
    ''' Type=1 total − Type=0 total, rounded to two decimals; for example, 100 + 50 − 30 gives
    ''' 120.00.
    ''' </summary>
    Public Sub Update_ClosingBalance_New()

        Dim RS1 As New JALRIVIATable, rsTOT As New JALRIVIATable
        Dim mOAmt As Double, mOCRDR As Double

        Dim I As Integer

        mOAmt = 0
        mOCRDR = 0

        Cursor = Cursors.WaitCursor
        RS1.OpenTable("SELECT * FROM maacct_Temp WHERE code = '" & Trim(GlCode) & "' order by name", CnnSQL)
        If RS1.Rows.Count > 0 Then
            LB11.Visible = True
            LB11.Refresh()
            PB11.Visible = True
            PB11.Minimum = 0
            PB11.Maximum = RS1.Rows.Count
            PB11.Step = 1
            For I = 0 To RS1.Rows.Count - 1
                mOAmt = 0
                mOCRDR = 0
                ' Appending "" turns a DBNull amount into an empty string, which Val reads as 0.
                mOCRDR = Val(RS1.Value(I, "amount") & "")
                rsTOT.OpenTable("SELECT sum(amount) as TotDr FROM trvchr_Temp WHERE Type=1 and code = '" & Trim(GlCode) & "' AND upper(name) = '" & Trim(RS1.Value(I, "Name") & "").ToUpper.Replace("'", "''") & "'", CnnSQL)
                ' SUM over no rows still returns one row holding NULL, which the & "" and Val pair
                ' turns into 0.
                If rsTOT.Rows.Count > 0 Then mOAmt = Val(rsTOT.Value(0, "TotDr") & "")
                rsTOT.Clear()
                ' The same quote doubling and upper-casing as the debit query keeps both totals
                ' matched to the same name.
                rsTOT.OpenTable("SELECT sum(amount) as TotCr FROM trvchr_Temp WHERE Type=0 and code = '" & Trim(GlCode) & "' AND upper(name) = '" & Trim(RS1.Value(I, "Name") & "").ToUpper.Replace("'", "''") & "'", CnnSQL)
                If rsTOT.Rows.Count > 0 Then mOAmt = mOAmt - Val(rsTOT.Value(0, "TotCr") & "")
                rsTOT.Clear()
                ' Format rounds to two decimals as text, and assigning it back to the Double
                ' converts it to a number again.
                mOAmt = Format(mOCRDR + mOAmt, "0.00")
                ExecuteSQL("UPDATE maacct_Temp set amount1=" & Val(mOAmt) & " where code = '" & Trim(GlCode) & "' and m_id=" & Val(RS1.Value(I, "m_id") & ""))
                PB11.Value = I
                PB11.Refresh()
                CmdCloseBalance.Text = "(" & I & "/" & RS1.Rows.Count - 1 & ")"
                CmdCloseBalance.Refresh()
                System.Windows.Forms.Application.DoEvents()
            Next
        End If
        rsTOT.Dispose()
        RS1.Dispose()
        PB11.Value = PB11.Maximum
        PB11.Visible = False : LB11.Visible = False
        PB11.Refresh() : LB11.Refresh()
        CmdCloseBalance.Text = "Update Closing Balances"
        CmdCloseBalance.Refresh()
        Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Removes the IMP_RND entry for this code whose M_Desc is the trimmed licence code and whose
    ''' M_F1 is the licence code from its 13th character on, then reports that the import is
    ''' complete.
    ''' </summary>
    Public Sub Delete_LicCode()
        ExecuteSQL("Delete from M_Misc Where T_Type='IMP_RND'  and Code='" & GlCode & "' and M_Desc='" & Trim(GLLicCode) & "' and M_F1='" & Mid(GLLicCode, 13) & "'", CnnSQL)
        MsgBox("Imported Completed...")
    End Sub
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        ' The post-import steps run only when cmdBrowse2 is hidden, as the MDATATXT setup in Load
        ' leaves it, and FUpdt is 0. The End that follows terminates the application either way.
        If cmdBrowse2.Visible = False And FUpdt = 0 Then
            MsgBox("Please have Patience, Process of [Update Closing Balances will start now] then back ...")
            Update_ClosingBalance()
            Create_DateWiseCashBankAc_New()
            Delete_LicCode()
        End If
        End
    End Sub
    ''' <summary>
    ''' dtype "1" means MDA_Audit is registered, and its sysdatabases row is deleted if its data
    ''' file is missing. Any other value means it is not registered, and leftover files are moved
    ''' into the startup folder, setting FilDBFlg. The flag is reset first so it is True only after
    ''' a move.
    ''' </summary>
    Private Sub CheckDBFiles(ByVal dtype As String, ByVal cnnTemp As OdbcConnection)

        FilDBFlg = False

        Dim FlName As String = "", LFname As String = ""
        Dim RSDB As New JALRIVIATable
        RSDB.OpenTable("SELECT filename from sysdatabases where name='MASTER'", cnnTemp)
        If RSDB.Rows.Count > 0 Then
            FlName = Trim(RSDB.Value(0, "filename") & "")
        End If
        ' VB Replace compares case-sensitively by default, so the path changes only if master's
        ' file name is exactly "master.mdf".
        FlName = Replace(FlName, "master.mdf", "MDA_Audit.mdf")
        Dim FI As New IO.FileInfo(FlName)

        ' The log path is built from the data path, so both files are expected in the same folder.
        LFname = Replace(FlName, "MDA_Audit.mdf", "MDA_Audit_Log.ldf")

        If dtype = "1" Then
            If FI.Exists = True Then
            Else
                ExecuteSQL("DELETE from sysdatabases where name='MDA_Audit'", cnnTemp)
            End If
        Else
            If FI.Exists = True Then
                FilDBFlg = True
                ' The copy overwrites any earlier copy in the startup folder, and the source is
                ' deleted only after its copy succeeds.
                FI.CopyTo(Application.StartupPath & "\MDA_Audit.mdf", True)
                FI.Delete()
                Dim Fl As New IO.FileInfo(LFname)
                Fl.CopyTo(Application.StartupPath & "\MDA_Audit_log.ldf", True)
                Fl.Delete()
                Fl = Nothing
            Else
            End If
        End If
        FI = Nothing
        RSDB = Nothing
    End Sub

    ''' <summary>
    ''' Skipped when no server name is set. Any exception, including a failed open or a failed file
    ''' move in CheckDBFiles, is caught and ignored, and Finally closes the connection on every
    ''' path.
    ''' </summary>
    Private Sub CheckDBEntry()

        Dim oldCnnTemp As New OdbcConnection, ConTmp As String
        If GLSvrName <> "" Then
            ConTmp = "Driver={SQL Server};server=" & GLSvrName & ";app=Microsoft Data Access Components;database=Master;" & _
                                       "uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd) & ""
            Try
                oldCnnTemp.ConnectionString = ConTmp
                If Not oldCnnTemp.State = ConnectionState.Open Then
                    oldCnnTemp.Open()
                    Dim RS As New JALRIVIATable
                    Dim SQLStr As String = "SELECT * FROM master..sysdatabases WHERE Name = 'MDA_Audit'"
                    RS.OpenTable(SQLStr, oldCnnTemp)
                    ' Registration in master..sysdatabases decides which mode CheckDBFiles runs
                    ' in.
                    If RS.Rows.Count > 0 Then
                        CheckDBFiles("1", oldCnnTemp)
                        RS = Nothing
                        oldCnnTemp.Close()
                    Else
                        CheckDBFiles("2", oldCnnTemp)
                        RS = Nothing
                        oldCnnTemp.Close()
                    End If
                End If
            Catch ex As Exception
            Finally
                oldCnnTemp.Close()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Counts runs per month in Settin.ini under section MDA, keyed by month and two-digit year. A
    ''' missing key reads as 0, so the first call of a month writes 1.
    ''' </summary>
    Private Sub FillCount()
        Dim oInitFile As New clsIniFile
        oInitFile.INIFileName = GLSvrPath & "\Settin.ini"
        oInitFile.WriteValue("MDA", Format(Now, "MMM-yy"), Val(oInitFile.GetValue("MDA", Format(Now, "MMM-yy")) & "") + 1)
        oInitFile = Nothing
    End Sub

    ''' <summary>
    ''' ChkVal is read only when Settings.ini exists. A failed SQL or MDB connection check ends the
    ''' application before GLDrive is read.
    ''' </summary>
    Public Sub StartUp()
        Dim ChkVal As String = ""
        Dim p_INcrFile As String = Application.StartupPath & "\Settings.ini"
        Dim INcrfileInfo As New FileInfo(p_INcrFile)
        Dim IniFile As New clsIniFile
        IniFile.INIFileName = p_INcrFile
        If INcrfileInfo.Exists = True Then
            ChkVal = IniFile.GetValue("DATABASE", "STATUS")
        End If

        Dim Clsobj As New ClsDBA

        If Clsobj.SQL_Connection = False Then End
        If Clsobj.MDB_Connection = False Then End

        IniFile.INIFileName = Application.StartupPath & "\Settings.ini"
        ' GLDrive keeps its prior value when the Drive key is empty or missing.
        If IniFile.GetValue("MDA", "Drive") <> "" Then
            GLDrive = IniFile.GetValue("MDA", "Drive")
        End If

    End Sub

    Private Sub FrmImportMaster_Ledger_Day_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' An empty or Nothing import type defaults to MDATATXT. Each branch below shows only the
        ' controls that import type uses.
        If FImpTy = "" Or IsNothing(FImpTy) Then FImpTy = "MDATATXT"
        GLAWhere = "IMPORTDATA"
        DGV4.Visible = False
        If FImpTy = "T" Then
            Label2.Visible = True
            TxtPath2.Visible = True
            cmdBrowse3.Visible = True

            Pic4.Visible = False
            Button3.Visible = False
            Button4.Visible = False
            Opt1.Visible = False
            Opt2.Visible = False
        ElseIf FImpTy = "FARV" Then
            L5.Text = "Import Data (Excel)"
            L2.Text = "Ledger With Groups"
            L1.Text = "Ledger only with Accounts"
            Label2.Visible = False
            TxtPath2.Visible = False
            cmdBrowse3.Visible = False
            Pic4.Visible = False
            PB4.Visible = False
            Button1.Visible = False
            Pic1.Visible = False
            Pic2.Visible = False
            Pic3.Visible = False
            Button3.Visible = False
            Button4.Visible = False
            Button1.Visible = False
            ' With the picture panels hidden, the balance button is moved to the top-left corner
            ' of the form.
            CmdCloseBalance.Location = New System.Drawing.Point(11, 10)
            Opt1.Visible = True
            Opt2.Visible = True
            Opt2.Checked = True
        ElseIf FImpTy = "MDAXLS" Then
            L5.Text = "Import Data (MDA Excel Files)"
            L2.Text = "Ledger With Groups"
            L1.Visible = False
            TxtPath.Visible = False
            cmdBrowse.Visible = False
            Pic2.Visible = False
            Label2.Visible = False
            TxtPath2.Visible = False
            cmdBrowse3.Visible = False
            Pic4.Visible = False
            PB4.Visible = False
            Button1.Visible = False
            Pic1.Visible = False
            Pic2.Visible = False
            Pic3.Visible = False
            Button3.Visible = True
            Button4.Visible = True
            Button1.Visible = False
            CmdCloseBalance.Location = New System.Drawing.Point(11, 10)
            Opt1.Visible = False
            Opt2.Visible = False
        ElseIf FImpTy = "BUSYXLS" Then
            L5.Text = "Import Data (Busy Excel Files)"
            L2.Text = "Ledger With Groups"
            L1.Visible = False
            TxtPath.Visible = False
            cmdBrowse.Visible = False
            Pic2.Visible = False
            Label2.Visible = False
            TxtPath2.Visible = False
            cmdBrowse3.Visible = False
            Pic4.Visible = False
            PB4.Visible = False
            Button1.Visible = False
            Pic2.Visible = False
            Button3.Visible = False
            Button4.Visible = False
            Button1.Visible = False
            CmdCloseBalance.Location = New System.Drawing.Point(11, 10)
            Opt1.Visible = False
            Opt2.Visible = False
        ElseIf FImpTy = "MDATATXT" Then
            L5.Text = "Import Data (MDA Tally Txt File)"
            Label1.Text = "MDA Tally Txt File"
            TxtMaster.Visible = False
            ' Hiding cmdBrowse2 here is what lets CmdCancel_Click run the closing-balance steps in
            ' this mode.
            cmdBrowse2.Visible = False
            L1.Visible = False
            L2.Visible = False
            TxtPath.Visible = False
            cmdBrowse.Visible = False
            Pic2.Visible = False
            Label2.Visible = False
            TxtPath2.Visible = False
            cmdBrowse3.Visible = False
            Pic4.Visible = False
            PB4.Visible = False
            Button1.Visible = False
            Pic1.Visible = False
            Pic2.Visible = False
            Pic3.Visible = False
            Button3.Visible = False
            Button4.Visible = False
            Button1.Visible = False
            CmdCloseBalance.Location = New System.Drawing.Point(11, 10)
            Opt1.Visible = False
            Opt2.Visible = False
        End If
    End Sub

    Private Sub cmdBrowse3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse3.Click
        ' Only a confirmed selection replaces the path; cancelling the dialog leaves TxtPath2
        ' unchanged.
        If OFD.ShowDialog = Windows.Forms.DialogResult.OK Then TxtPath2.Text = OFD.FileName
    End Sub


End Class

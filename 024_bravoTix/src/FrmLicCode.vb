' Decodes a typed licence code into an audit record, a company and an assessment year, and fills
' global year and date settings before showing the import form. The shared connection CnnSQL must
' first point at the master database, via GetConnect, because the audit lookup runs there. The
' matching audit row names the client database, and CnnSQL is reopened on it for the company and
' year lookups.
Imports System.Data.SqlClient
Public Class FrmLicCode

    ''' <summary>
    ''' Points the globals at the master database and opens CnnSQL; a failure is only shown in a
    ''' message box, so callers carry on regardless.
    ''' </summary>
    Sub GetConnect()
        GLSvrName = "dbserver.example"
        LoginNM = "admin"
        LoginPwd = "YOUR_DB_PASSWORD"
        GLDbName = "JALRIVIAMaster"
        Dim Connstr As String
        If GLSvrName <> "" Then
            Connstr = "Driver={SQL Server};server=" & GLSvrName & ";Connection Timeout=360;app=Microsoft Data Access Components;database=" & GLDbName & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd) & ""
            Try
                CnnSQL.ConnectionString = Connstr
                If CnnSQL.State <> ConnectionState.Open Then
                    CnnSQL.Open()
                End If
            Catch Ex As Exception
                MsgBox("[" & Ex.Message & "]" & vbNewLine & " Error in SQL Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Startup checks: ends the application outright when SQL_Connection or the second
    ''' MDB_Connection call returns False.
    ''' </summary>
    Sub NewStartUp()
        Dim GL_Status As String = ""
        Dim File_Name As String = Application.StartupPath & "\Settings.ini"
        Dim info As New IO.FileInfo(File_Name)
        Dim inifile As New clsIniFile
        inifile.INIFileName = File_Name
        If info.Exists Then
            GL_Status = inifile.GetValue("DATABASE", "STATUS")
        End If

        Dim DBA As New ClsDBA
        DBA.MDB_Connection()
        If Not DBA.SQL_Connection() Then End
        If Not DBA.MDB_Connection() Then End

        inifile.INIFileName = Application.StartupPath & "\Settings.ini"
        ' GLDrive keeps its earlier value when the Drive key is empty or missing.
        If inifile.GetValue("JALRIVIA", "Drive") <> "" Then GLDrive = inifile.GetValue("JALRIVIA", "Drive")
    End Sub

    Private Sub CmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        ' At least 13 characters are required after trimming, since three 4-character fields are
        ' read from positions 1 to 12.
        If Len(Trim(TxtCode.Text)) <= 12 Then
            MsgBox("Please Enter Proper Code...")
            TxtCode.Focus()
            Exit Sub
        End If
        GetConnect()
        GLLicCode = Trim(TxtCode.Text)
        ' Characters 1 to 4 minus 1000 give the Audit_Master id, e.g. 1050 gives 50; non-numeric
        ' text gives Val 0, so -1000.
        Dim My_Code As Double = Val(Mid(TxtCode.Text, 1, 4)) - 1000
        Dim Tmp As New JALRIVIATable

        Tmp.OpenTable("Select * from Misc Where Type='TDLVersion'", CnnSQL)
        If Tmp.Rows.Count > 0 Then
            GLUpLoadedTDLVer = Tmp.Rows(0).Item("Value1").ToString
        End If
        Tmp.OpenTable("Select * from Audit_Master Where M_Id=" & My_Code, CnnSQL)
        If Tmp.Rows.Count > 0 Then
            GLDbName = Tmp.Rows(0).Item("Client_Data_Name").ToString
            If CnnSQL.State = ConnectionState.Open Then
                ' The connection is closed first so the new ConnectionString can be assigned.
                CnnSQL.Close()
            End If
            Dim Connstr As String = "Driver={SQL Server};server=" & GLSvrName & ";Connection Timeout=360;app=Microsoft Data Access Components;database=" & GLDbName & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd) & ""
            Try
                CnnSQL.ConnectionString = Connstr
                If CnnSQL.State <> ConnectionState.Open Then
                    CnnSQL.Open()
                End If
            Catch Ex As Exception
                MsgBox("[" & Ex.Message & "]" & vbNewLine & " Error in SQL Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
            End Try
        Else
            MsgBox("Wrong DataBase Connection...")
            TxtCode.Focus()
            Exit Sub
        End If

        GlCode = "C"
        ' Characters 5 to 8 minus 1000 give the company id, e.g. 1023 gives 23.
        Dim GL_Comp_ID As String = Val(Mid(TxtCode.Text, 5, 4)) - 1000
        Dim T_Comp As New JALRIVIATable
        T_Comp.OpenTable("Select * from U_Company Where C_id=" & GL_Comp_ID, CnnSQL)
        If T_Comp.Rows.Count > 0 Then
            GlCode = GlCode & T_Comp.Rows(0).Item("C_id")
        Else
            ' A missing company, or a missing year below, ends the whole program rather than
            ' returning to the form.
            MsgBox("Company Not Found...")
            End
        End If

        Dim GL_Ass_Yr As String = Mid(TxtCode.Text, 9, 4)
        Dim T_Year As New JALRIVIATable
        ' Matches the first four characters of Ass_Yr to characters 9 to 12 of the code, e.g.
        ' 2024; the year row's Code then replaces the provisional C-plus-company value in GlCode.
        T_Year.OpenTable("Select * from U_Ass_Year Where T_Type='ASS_YEAR' and C_id=" & GL_Comp_ID & " and substring(Ass_Yr,1,4)='" & Replace(GL_Ass_Yr, "'", "''") & "'", CnnSQL)
        If T_Year.Rows.Count > 0 Then
            GlCode = T_Year.Rows(0).Item("Code")
            GLYear = T_Year.Rows(0).Item("Ass_Yr")
            GLAss_Yr = T_Year.Rows(0).Item("Ass_Yr")
            GLSt_Date = Format(T_Year.Rows(0).Item("Ass_From"), "dd-MMM-yyyy")
            GLEd_Date = Format(T_Year.Rows(0).Item("Ass_To"), "dd-MMM-yyyy")
        Else
            MsgBox("Error...")
            End
        End If

        Dim DBA As New ClsDBA
        ' Tables are created only after CnnSQL points at the client database and the year globals
        ' are set.
        DBA.Create_Tables()
        Me.Visible = False
        FrmImportMaster_Ledger_Day.Show()

    End Sub

    ''' <summary>
    ''' Ends the whole application, not just this form.
    ''' </summary>
    Private Sub CmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
        End
    End Sub

    Private Sub FrmLicCode_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "JALRIVIA Audit" & " - " & Application.ProductVersion
        Dim DBA As New ClsDBA
        DBA.MDB_Connection()
        NewStartUp()
    End Sub
End Class

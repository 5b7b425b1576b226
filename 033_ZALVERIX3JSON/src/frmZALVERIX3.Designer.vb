Option Strict Off
Option Explicit On

Imports ADODB

' The form's own part: controls and the Browse/Generate/Cancel handlers, after the ITR-2 generator
' 031_ZALVERIX2/src/frmZALVERIX2.vb. The start (frmZALVERIX3_Load), CreateForm2Xml, FillMainForm(_2019),
' the JSON writers and the passes are in the other parts; the JSON driver is frmZALVERIX3.Json.vb.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmZALVERIX3
    Inherits System.Windows.Forms.Form

    ' The quote character of the JSON writers (q & "Key" & q).
    Private Const q As String = """"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.cmdGenerate = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        ' Hidden; the 2013/2014 header passes use its Items as a line buffer.
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Size = New System.Drawing.Size(91, 16)
        Me.Label3.Text = "XML File Name"
        Me.txtXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtXML.Location = New System.Drawing.Point(104, 16)
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.txtXML.TabIndex = 0
        Me.cmdBrowse.Location = New System.Drawing.Point(432, 14)
        Me.cmdBrowse.Size = New System.Drawing.Size(59, 23)
        Me.cmdBrowse.TabIndex = 1
        Me.cmdBrowse.Text = "Browse"
        Me.cmdGenerate.Location = New System.Drawing.Point(365, 46)
        Me.cmdGenerate.Size = New System.Drawing.Size(59, 23)
        Me.cmdGenerate.TabIndex = 2
        Me.cmdGenerate.Text = "Generate"
        Me.cmdCancel.Location = New System.Drawing.Point(432, 46)
        Me.cmdCancel.Size = New System.Drawing.Size(59, 23)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Cancel"
        Me.ComboBox1.Visible = False
        Me.ClientSize = New System.Drawing.Size(494, 75)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtXML)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.cmdGenerate)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.ComboBox1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZALVERIX-3"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The field of the client's ret_1 row, trimmed; "" without a row. cn must be open.
    ''' </summary>
    Private Function Ret1Field(ByVal cn As Connection, ByVal field As String) As String
        Dim cmd As New Command
        Dim rs As New Recordset
        cmd.ActiveConnection = cn
        cmd.CommandText = "select " & field & " from ret_1 where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        rs.Open(cmd, Type.Missing, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Ret1Field = ""
        If rs.RecordCount > 0 Then Ret1Field = Trim(rs.Fields(field).Value & "")
        rs.Close()
    End Function

    ''' <summary>
    ''' Offers &lt;Settings.ini [DBTYPE] XML&gt;\&lt;last 7 characters of Glcode&gt;\&lt;PAN&gt;_ZALVERIX2.xml
    ''' (.json for the JSON years, AY 2021-22 on), creating the folder; without the setting only the name.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        Dim ath As New clsIniFile
        Dim cn As New Connection
        Dim defaultpath As String
        ath.INIFileName = Application.StartupPath & "\Settings.ini"
        defaultpath = ath.GetValue("DBTYPE", "XML")
        If defaultpath <> "" Then
            defaultpath = defaultpath & "\" & Mid(Glcode, Len(Glcode) - 6)
            IO.Directory.CreateDirectory(defaultpath)
            defaultpath = defaultpath & "\"
        End If
        cn.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        GLPAN = Ret1Field(cn, "pan")
        cn.Close()
        Dim ext As String = IIf(Val(Mid(Glyear, 1, 4)) >= 2021, "json", "xml")
        SFD.Filter = UCase(ext) & " Files(*." & ext & ")|*." & ext
        SFD.DefaultExt = "." & ext
        SFD.FileName = defaultpath & IIf(GLPAN = "", "", GLPAN & "_") & "ZALVERIX2." & ext
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtXML.Text = Trim(SFD.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Writes the return into the file of the file box, then hands it to the upload form Form1.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        ClientPath = Trim(txtXML.Text)
        LoadData()
        TempFile = ClientPath
        tempPan = GLPAN
        TempYr = Mid(Glyear, 1, 4)
        Me.Hide()
        Form1.Show()
    End Sub

    ''' <summary>
    ''' Opens the client database as Connection2, writes the return (JSON from AY 2021-22, else XML
    ''' through the year's schema), records it in table1 and reads what the upload form needs.
    ''' </summary>
    Private Sub LoadData()
        GetDatabasePath()
        Connection2.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        GLPAN = Ret1Field(Connection2, "pan")
        TempDOB = Ret1Field(Connection2, "dob")
        _dataSet = New DataSet
        If Val(Mid(Glyear, 1, 4)) >= 2021 Then
            CreateForm2JSON()
        Else
            CreateForm2Xml()
        End If

        ' One table1 row per client: the file last written.
        Dim cmd As New Command
        cmd.ActiveConnection = Connection2
        cmd.CommandText = "delete from table1 where code = ?"
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Trim(Glcode)))
        cmd.Execute()
        cmd.CommandText = "insert into table1 (code, filename) values (?, ?)"
        cmd.Parameters.Append(cmd.CreateParameter("filename", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, ClientPath))
        cmd.Execute()

        Dim rs As New Recordset
        rs.Open(CodeCommand("select pass from efile where code = ? and type = 'USER'"), Type.Missing, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then TempPass = rs.Fields("pass").Value & ""
        rs.Close()
        Connection2.Close()
    End Sub
End Class

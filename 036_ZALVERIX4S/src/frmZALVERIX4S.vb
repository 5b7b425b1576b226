' Start of the ITR-4S generator, written after its siblings (031's frmZALVERIX2, 029's FillMainForm):
' Browse proposes <PAN>_ZALVERIX4S.xml, Generate fills the year's schema through clsMain and writes it.
Imports ADODB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmZALVERIX4S
    Inherits System.Windows.Forms.Form

    Dim ClientPath As String
    Dim ds As New DataSet("ZALVERIX4S")

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdGenerate = New System.Windows.Forms.Button
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.SuspendLayout()
        Me.cmdCancel.Location = New System.Drawing.Point(432, 48)
        Me.cmdCancel.Size = New System.Drawing.Size(59, 20)
        Me.cmdCancel.Text = "Cancel"
        Me.cmdBrowse.Location = New System.Drawing.Point(432, 16)
        Me.cmdBrowse.Size = New System.Drawing.Size(59, 20)
        Me.cmdBrowse.Text = "Browse"
        Me.txtXML.Location = New System.Drawing.Point(104, 16)
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Size = New System.Drawing.Size(91, 16)
        Me.Label3.Text = "XML File Name"
        Me.cmdGenerate.Location = New System.Drawing.Point(365, 48)
        Me.cmdGenerate.Size = New System.Drawing.Size(59, 20)
        Me.cmdGenerate.Text = "Generate"
        Me.ClientSize = New System.Drawing.Size(494, 75)
        Me.Controls.AddRange(New Control() {Me.cmdCancel, Me.cmdBrowse, Me.txtXML, Me.Label3, Me.cmdGenerate})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZALVERIX-4S"
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    Private Function GetPanNo() As String
        Dim rs As New ADODB.Recordset
        con.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(CodeCommand("select pan from ret_1 where code = ?"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            GLPAN = Trim(rs.Fields("pan").Value & "")
            GetPanNo = GLPAN & "_ZALVERIX4S.xml"
        Else
            GetPanNo = "ZALVERIX4S.xml"
        End If
        rs.Close()
        con.Close()
    End Function

    ' The query on con with its one ? bound to the client code.
    Private Function CodeCommand(ByVal Sql As String) As ADODB.Command
        CodeCommand = New ADODB.Command
        CodeCommand.ActiveConnection = con
        CodeCommand.CommandText = Sql
        CodeCommand.Parameters.Append(CodeCommand.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 50, Trim(Glcode)))
    End Function

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"
        SFD.FileName = GetPanNo()
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
        Else
            Me.Cursor = Cursors.WaitCursor
            GetDatabasePath()
            GetGlDrive()
            GetGlCode()
            ClientPath = Trim(txtXML.Text)
            con.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
            Dim rs As New ADODB.Recordset
            rs.CursorLocation = CursorLocationEnum.adUseClient
            rs.Open(CodeCommand("select ASSYR from ret_1 where code = ?"), , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                GlYear = rs.Fields("ASSYR").Value
            End If
            rs.Close()
            ' One schema per layout: AY 2015-16 and earlier, and AY 2016-17 onwards.
            ds.ReadXmlSchema(Application.StartupPath & "\eReturn\ZALVERIX-4S_" & IIf(Val(Mid(GlYear, 1, 4)) < 2016, "2015", "2016") & ".xsd")
            Dim root As DataRow = ds.Tables("ZALVERIX4S").NewRow
            root("ZALVERIX4S_Id") = Val("1")
            ds.Tables("ZALVERIX4S").Rows.Add(root)
            FillMainForm()
            con.Close()
            Me.Close()
        End If
    End Sub

    Private Sub FillMainForm()
        Dim objMain As New clsMain
        Call objMain.CreationInfo_Details(ds)
        Call objMain.Form_ZALVERIX1_Details(ds)
        Call objMain.PartA_GEN1_Details(ds)
        Call objMain.IncomeDeductions_Details(ds)
        Call objMain.TaxComputation_Details(ds)
        Call objMain.PartB_TTI_Details(ds)
        Call objMain.ScheduleBP_Details(ds)
        Call objMain.ScheduleNAT_Details(ds)
        Call objMain.ScheduleTDS1_Details(ds)
        Call objMain.ScheduleTDS2_Details(ds)
        If Val(Mid(GlYear, 1, 4)) >= 2016 Then
            Call objMain.ScheduleTCS_Details(ds)
        End If
        Call objMain.ScheduleIT_Details(ds)
        Call objMain.Schedule80G_Details(ds)
        If Val(Mid(GlYear, 1, 4)) < 2011 Then
            Call objMain.ScheduleAIR_Details(ds)
        End If
        Call objMain.Verification_Details(ds)
        Call objMain.TRP_Details(ds)
        ds.WriteXml(ClientPath)
    End Sub
End Class

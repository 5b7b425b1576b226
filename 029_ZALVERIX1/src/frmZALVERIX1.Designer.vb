Imports ADODB

' The form's own part: controls, start and the Browse/Generate/Cancel handlers (after the ITR-2
' sibling, 031_ZALVERIX2/src/frmZALVERIX2.vb). FillMainForm and the passes are in the other parts.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmZALVERIX1
    Inherits System.Windows.Forms.Form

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
        Me.Text = "ZALVERIX-1"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog

    ' The client: dataPath = <exe>\Data, Glcode = last line of <GlDrive>itax.net.
    Private Sub frmZALVERIX1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
    End Sub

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
        cmd.Parameters.Append(cmd.CreateParameter("code", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(Trim(Glcode)), 1), Trim(Glcode)))
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open(cmd, Type.Missing, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        Ret1Field = ""
        If rs.RecordCount > 0 Then Ret1Field = Trim(rs.Fields(field).Value & "")
        rs.Close()
    End Function

    ''' <summary>
    ''' Offers &lt;Settings.ini [DBTYPE] XML&gt;\&lt;last 7 characters of Glcode, the AY&gt;\&lt;PAN&gt;_ZALVERIX1.xml,
    ''' creating the folder; without the setting only the file name.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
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
        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"
        SFD.FileName = defaultpath & IIf(GLPAN = "", "", GLPAN & "_") & "ZALVERIX1.xml"
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtXML.Text = Trim(SFD.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Makes the return in the file of the file box for the AY of ret_1.ASSYR, then ends: the
    ''' totals FillMainForm adds up in the globals are for one return.
    ''' </summary>
    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        ClientPath = Trim(txtXML.Text)
        con.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        GlYear = Ret1Field(con, "ASSYR")
        ' Schemas: ZALVERIX1s.xsd (2007-08), ZALVERIX1s08.xsd ... ZALVERIX1s13.xsd, then
        ' ZALVERIX-1_2014.xsd ... ZALVERIX-1_2020.xsd; later AYs take the 2020 one.
        Dim y As Integer = Val(Mid(GlYear, 1, 4))
        Dim xsd As String = "ZALVERIX-1_" & Math.Min(y, 2020)
        If y < 2014 Then xsd = "ZALVERIX1s" & IIf(y = 2007, "", Mid(GlYear, 3, 2))
        ds = New DataSet
        ds.ReadXmlSchema(Application.StartupPath & "\eReturn\" & xsd & ".xsd")
        Dim root As DataRow = ds.Tables("ZALVERIX1").NewRow
        root("ZALVERIX1_Id") = 1
        root("TaxExmpIntInc") = 0
        ds.Tables("ZALVERIX1").Rows.Add(root)
        FillMainForm()
        con.Close()
        Me.Close()
    End Sub

    ' The updated-return (section "21") blocks that go after FilingStatus and after TaxExmpIntInc.
    ' FillMainForm calls these only when TempRetFileSec = "21", and nothing in this program sets
    ' TempRetFileSec (030's PartA_GEN1_Details does not): they are never reached here, and what
    ' those blocks hold is written nowhere in the repo.
    Private Sub FillUp_Ret1()
    End Sub
    Private Sub FillUp_Ret2()
    End Sub
End Class

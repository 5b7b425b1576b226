' Lets the user choose where an XML file will be saved, then loads the client's data and hands off
' to Form2. Browse loads the shared dataPath and Glcode, builds a default folder from
' Settings.ini, and suggests a file name from the client's pan. Generate loads the assessment year
' from the MDATempN.mdb database and then calls CreateForm2Xml. That method reads the matching
' schema into ds, adds one row and calls FillMainForm. Generate then records the code and file
' name in Table1, reads the stored password, and passes the path to Form2 through TempFile and
' TempZALVERIX. dataPath must be set before any database call, because every connection string and
' the schema path are built from it.
Imports System.IO
Imports ADODB

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmZALVERIX2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the chosen output path. Browse sets it from the dialog, and Generate sets it again
    ''' from the text box.
    ''' </summary>
    Dim ClientPath As String
    Dim MainFlag As Integer
    ''' <summary>
    ''' Receives the year-specific schema in CreateForm2Xml. Its ZALVERIX2 table becomes
    ''' FormZALVERIX2.
    ''' </summary>
    Dim ds As New DataSet("ZALVERIX2")
    Dim FormZALVERIX2 As New DataTable
    ''' <summary>
    ''' The single ZALVERIX2 row that CreateForm2Xml adds before FillMainForm runs.
    ''' </summary>
    Dim FormZALVERIX2_ROW As DataRow
    Dim fs As FileStream

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmZALVERIX2))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdGenerate = New System.Windows.Forms.Button
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        'Panel1
        Me.Panel1.Controls.Add(Me.cmdCancel)
        Me.Panel1.Controls.Add(Me.cmdBrowse)
        Me.Panel1.Controls.Add(Me.txtXML)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cmdGenerate)
        Me.Panel1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(504, 80)
        Me.Panel1.TabIndex = 19
        'cmdCancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(432, 48)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(59, 20)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Cancel"
        'cmdBrowse
        Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.Location = New System.Drawing.Point(432, 16)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(59, 20)
        Me.cmdBrowse.TabIndex = 12
        Me.cmdBrowse.Text = "Browse"
        'txtXML
        Me.txtXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtXML.Location = New System.Drawing.Point(104, 16)
        Me.txtXML.Name = "txtXML"
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.txtXML.TabIndex = 11
        'Label3
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "XML File Name"
        'cmdGenerate
        Me.cmdGenerate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGenerate.Location = New System.Drawing.Point(365, 48)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(59, 20)
        Me.cmdGenerate.TabIndex = 13
        Me.cmdGenerate.Text = "Generate"
        'ComboBox1
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(0, 0)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 20
        Me.ComboBox1.Visible = False
        'frmZALVERIX2
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 75)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmZALVERIX2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZALVERIX-2"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns the suggested file name and, as a side effect, sets GLPAN. For pan "P1" it returns
    ''' "P1_ZALVERIX2.xml". It opens its own connection, so the shared con is not touched.
    ''' </summary>
    Private Function GetPanNo() As String
        Dim strConnect As String
        Dim rs As ADODB.Recordset = New ADODB.Recordset
        ' This local ds shadows the form's DataSet of the same name inside this function.
        Dim ds As ADODB.Connection = New ADODB.Connection
        strConnect = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;"
        ds.ConnectionString = strConnect
        ds.Open()
        ' A client-side cursor is needed for RecordCount to give a real count; a server-side
        ' cursor can report -1.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Doubling single quotes keeps a code containing an apostrophe from ending the SQL
        ' literal.
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", ds, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' If several rows match the code, the pan of the first row is used.
        If rs.RecordCount > 0 Then
            ' Appending "" turns a Null pan into an empty string, giving "_ZALVERIX2.xml".
            GetPanNo = Trim(rs.Fields("pan").Value & "") & "_ZALVERIX2.xml"
            ' GLPAN is only set when a row is found; otherwise it keeps its earlier value.
            GLPAN = Trim(rs.Fields("pan").Value & "")
        Else
            GetPanNo = "ZALVERIX2.xml"
        End If
        rs.Close()
        ds.Close()

    End Function

    ''' <summary>
    ''' The order matters: GetDatabasePath must supply dataPath before GetPanNo, and GetGlCode must
    ''' supply Glcode before the Mid call and the query.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()


        SFD.Filter = "Xml Files(*.xml)|*.xml"
        SFD.DefaultExt = ".Xml"

        Dim ath As New clsIniFile
        ath.INIFileName = Application.StartupPath & "\Settings.ini"
        Dim defaultpath As String = ""
        ' An empty setting leaves the file name without a folder, so the dialog picks the folder.
        defaultpath = ath.GetValue("DBTYPE", "XML")
        ath = Nothing
        If defaultpath <> "" Then
            ' Mid from Len(Glcode) - 6 keeps the last 7 characters of Glcode, so "AB12345678"
            ' gives the subfolder "2345678". Glcode must have at least 7 characters, or Mid raises
            ' an error for a start below 1.
            defaultpath = defaultpath & "\" & Mid(Glcode, Len(Glcode) - 6)
            Dim objdi As IO.DirectoryInfo = New IO.DirectoryInfo(defaultpath)
            If objdi.Exists = False Then
                objdi.Create()
            End If
            defaultpath = defaultpath & "\"
        End If
        ' Without a DBTYPE setting, this is just the bare file name from GetPanNo.
        SFD.FileName = defaultpath & GetPanNo()

        ' If the dialog is cancelled, ClientPath and the text box keep their earlier values.
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If

    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click

        ' A path made only of spaces counts as empty, so nothing is generated.
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
        Else
            Me.Cursor = Cursors.WaitCursor
            ' Without Browse, the data path, client code and PAN are loaded here.
            If dataPath = "" Then GetDatabasePath() : GetGlDrive() : GetGlCode() : GetPanNo()
            ' The text box wins over the Browse result, so a path typed or edited by hand is the
            ' one used.
            ClientPath = Trim(txtXML.Text)
            LoadData()
            TempFile = ClientPath
            TempZALVERIX = "ZALVERIX-2"
            ' Hide keeps this form instance, and the DataSet filled by LoadData, loaded while
            ' Form2 is shown.
            Me.Hide()
            Form2.Show()
        End If

    End Sub
    ''' <summary>
    ''' Uses the shared con. The Finally block closes it even if a query, CreateForm2Xml or
    ''' FillMainForm throws. A failure in con.Open itself happens before the Try, so the Finally
    ''' does not run.
    ''' </summary>
    Private Sub LoadData()
        Dim strConnect As String
        Dim rs As Recordset
        strConnect = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;"
        con.ConnectionString = strConnect
        con.Open()
        Try
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select ASSYR from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' If no ret_1 row matches, GlYear keeps its earlier value, and that value still picks the
        ' schema in CreateForm2Xml.
        If rs.RecordCount > 0 Then
            GlYear = rs.Fields("ASSYR").Value
        End If
        rs.Close()
        ' Runs while con is still open, before Table1 is updated.
        CreateForm2Xml()

        ' Delete then insert keeps one row per code in Table1.
        con.Execute("delete from Table1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'")
        con.Execute("insert into table1 (code,filename) values ('" & Replace(Trim(Glcode), "'", "''") & "','" & Replace(txtXML.Text, "'", "''") & "')")

        ' Reuses the closed Recordset object for the password query.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select pass from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'USER'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no USER row for the code, TempPass keeps its earlier value.
        If rs.RecordCount > 0 Then
            TempPass = rs.Fields("pass").Value
        End If
        rs.Close()

        Finally
            con.Close()
        End Try
    End Sub
    Private Sub CreateForm2Xml()
        ' GlYear picks the schema file, so "2012-13" reads ZALVERIX2s12.xsd. Any year not listed,
        ' including an empty one, falls through to ZALVERIX-2_2016.xsd.
        If GlYear = "2007-08" Then
            ' Left(dataPath, Len(dataPath) - 5) drops the last 5 characters of dataPath, so
            ' "C:\App\Data" becomes "C:\App" and the schema is read from "C:\App\eReturn\".
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s.xsd")
        ElseIf GlYear = "2008-09" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s08.xsd")
        ElseIf GlYear = "2009-10" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s09.xsd")
        ElseIf GlYear = "2010-11" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s10.xsd")
        ElseIf GlYear = "2011-12" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s11.xsd")
        ElseIf GlYear = "2012-13" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s12.xsd")
        ElseIf GlYear = "2013-14" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX2s13.xsd")
        ElseIf GlYear = "2014-15" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2014.xsd")
        ElseIf GlYear = "2015-16" Then
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2015.xsd")
        Else
            ds.ReadXmlSchema(Strings.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-2_2016.xsd")
        End If
        ' The schema must define a table named ZALVERIX2, or FormZALVERIX2 is Nothing and NewRow
        ' fails.
        FormZALVERIX2 = ds.Tables("ZALVERIX2")
        ' Adds the single ZALVERIX2 row, with ZALVERIX2_Id 1, before FillMainForm runs.
        FormZALVERIX2_ROW = FormZALVERIX2.NewRow
        ' Val returns the Double 1, which is converted to the column's type when it is assigned.
        FormZALVERIX2_ROW("ZALVERIX2_Id") = Val("1")
        FormZALVERIX2.Rows.Add(FormZALVERIX2_ROW)
        FillMainForm()
    End Sub
End Class

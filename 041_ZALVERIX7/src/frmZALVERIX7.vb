' Lets the user pick an output file and then writes a ZALVERIX-7 return for the current client
' code before handing over to Form2. Browse reads the client's pan and assessment year from ret_1
' in MDATempN.mdb to suggest a file name, ending in .json from 2021 on. The folder comes from
' Settings.ini when one is set. Generate needs a path, refreshes the shared dataPath and Glcode
' globals, then runs LoadData, which writes JSON through Zalverix7Form or XML through
' CreateForm2Xml depending on the year. LoadData also records the file name in Table1 and reads
' the efile password.
Imports System.IO
Imports ADODB


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmZALVERIX7
    Inherits System.Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmZALVERIX7))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdGenerate = New System.Windows.Forms.Button
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ComboBox1)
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
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(192, 30)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 17
        Me.ComboBox1.Visible = False
        '
        'cmdCancel
        '
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(432, 48)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(59, 20)
        Me.cmdCancel.TabIndex = 14
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.Location = New System.Drawing.Point(432, 16)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(59, 20)
        Me.cmdBrowse.TabIndex = 12
        Me.cmdBrowse.Text = "Browse"
        '
        'txtXML
        '
        Me.txtXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtXML.Location = New System.Drawing.Point(104, 16)
        Me.txtXML.Name = "txtXML"
        Me.txtXML.Size = New System.Drawing.Size(320, 20)
        Me.txtXML.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "XML File Name"
        '
        'cmdGenerate
        '
        Me.cmdGenerate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGenerate.Location = New System.Drawing.Point(365, 48)
        Me.cmdGenerate.Name = "cmdGenerate"
        Me.cmdGenerate.Size = New System.Drawing.Size(59, 20)
        Me.cmdGenerate.TabIndex = 13
        Me.cmdGenerate.Text = "Generate"
        '
        'frmZALVERIX7
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 75)
        Me.Controls.Add(Me.Panel1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmZALVERIX7"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ZALVERIX-7"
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

    ''' <summary>
    ''' Browse sets this, but Generate overwrites it from the trimmed text box, so a path typed by
    ''' hand takes effect.
    ''' </summary>
    Dim ClientPath As String
    Dim MainFlag As Integer

    ''' <summary>
    ''' Holders for the XML route; CreateForm2Xml loads the schema into ds and points the table
    ''' variable at its ZALVERIX7 table before any row is added.
    ''' </summary>
    Dim ds As New DataSet("ZALVERIX6")
    Dim FormZALVERIX6 As New DataTable
    Dim FormZALVERIX6_ROW As DataRow
    Dim fs As FileStream

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Builds the suggested file name from this client's ret_1 row, using its own connection rather
    ''' than the shared con. dataPath and Glcode must already be set, which cmdBrowse_Click does
    ''' first. Example: pan " X1 " with assyr "2021-22" gives "X1_ZALVERIX7.json" and sets GLPAN to
    ''' "X1".
    ''' </summary>
    Private Function GetPanNo() As String

        Dim cn As Connection
        Dim rs As Recordset
        Dim strConnection As String
        cn = New Connection
        strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;"
        cn.ConnectionString = strConnection
        cn.Open()

        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        ' Single quotes are doubled so the code can sit inside a Jet SQL string literal.
        rs.Open("select * from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", cn, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)

        If rs.RecordCount > 0 Then
            ' Appending "" turns a Null pan into an empty string before Trim.
            GetPanNo = Trim(rs.Fields("pan").Value & "") & "_ZALVERIX7.xml"
            ' A Null or non-numeric assyr gives Val 0, so the name keeps .xml.
            If Val(Mid(rs.Fields("assyr").Value & "", 1, 4)) >= 2021 Then GetPanNo = Replace(GetPanNo, ".xml", ".json")
            GLPAN = Trim(rs.Fields("pan").Value & "")
        Else
            ' With no matching client, the default name is used and GLPAN is left unchanged.
            GetPanNo = "ZALVERIX7.xml"
        End If

        rs.Close()
        cn.Close()

    End Function

    ''' <summary>
    ''' Refreshes the globals before GetPanNo, because the query and the database path depend on
    ''' them.
    ''' </summary>
    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        GetDatabasePath()
        GetGlDrive()
        GetGlCode()
        ' The XML filter is listed first, so it is the one selected by default even when the
        ' suggested name ends in .json.
        SFD.Filter = "Xml Files(*.xml)|*.xml|Json Files(*.json)|*.json"
        SFD.DefaultExt = ".Xml"


        Dim iniFileObj As New clsIniFile
        iniFileObj.INIFileName = Application.StartupPath & "\Settings.ini"
        Dim AppPath As String = ""
        AppPath = iniFileObj.GetValue("DBTYPE", "XML")
        iniFileObj = Nothing
        ' With no XML folder set in Settings.ini, the dialog suggests only the bare file name.
        If AppPath <> "" Then
            ' Takes the last seven characters of Glcode as the folder name, e.g. a ten-character
            ' code starts at position 4. A code shorter than seven characters gives a start below
            ' 1, and Mid raises an error.
            AppPath = AppPath & "\" & Mid(Glcode, Len(Glcode) - 6)
            Dim MAINDIR As New DirectoryInfo(AppPath)
            If MAINDIR.Exists = False Then
                MAINDIR.Create()
            End If
            AppPath = AppPath & "\"

        End If

        ' If the dialog is cancelled, ClientPath and the text box keep their earlier values.
        SFD.FileName = AppPath & GetPanNo()
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            ClientPath = SFD.FileName
            txtXML.Text = Trim(ClientPath)
        End If
    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            txtXML.Focus()
            Exit Sub
        End If

        ' Refreshes the same globals as Browse, so Generate still works when the path was typed
        ' rather than browsed.
        ClientPath = Trim(txtXML.Text) : GetDatabasePath() : GetGlDrive() : GetGlCode()
        Me.Cursor = Cursors.WaitCursor
        LoadData()
        ' TempFile and TempZALVERIX carry the output path and the form label over to Form2.
        TempFile = ClientPath
        TempZALVERIX = "ZALVERIX-7"
        ' Hide, not Close, keeps this form instance and its fields alive while Form2 is shown.
        Me.Hide()
        Form2.Show()

    End Sub

    ''' <summary>
    ''' Uses the shared con, which must be closed on entry because it is opened here. It is closed
    ''' again at the end of this method.
    ''' </summary>
    Private Sub LoadData()

        Dim strConnection As String
        strConnection = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;"
        con.ConnectionString = strConnection
        con.Open()

        Dim rs As Recordset
        rs = New Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select ASSYR from ret_1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        ' With no ret_1 row for the code, GlYear keeps whatever value it already had.
        If rs.RecordCount > 0 Then
            GlYear = rs.Fields("ASSYR").Value
        End If
        rs.Close()


        ' Uses the same 2021 threshold as GetPanNo, so a .json name from Browse pairs with JSON
        ' output. Example: "2021-22" gives Val 2021, so the JSON route runs.
        If Val(Mid(GlYear, 1, 4)) >= 2021 Then
            Call New Zalverix7Form().CreateForm7JSON(ClientPath)
        Else
            CreateForm2Xml()
        End If

        ' The delete before the insert keeps a single Table1 row per client code.
        con.Execute("delete from Table1 where code = '" & Replace(Trim(Glcode), "'", "''") & "'")

        ' The text box value is stored untrimmed, unlike ClientPath.
        con.Execute("insert into table1 (code,filename) values ('" & Replace(Trim(Glcode), "'", "''") & "','" & Replace(txtXML.Text, "'", "''") & "')")

        ' The same Recordset object is reused after Close for the password lookup.
        rs.CursorLocation = CursorLocationEnum.adUseClient
        rs.Open("select pass from efile where code = '" & Replace(Trim(Glcode), "'", "''") & "' and type = 'USER'", con, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' With no USER row, TempPass keeps its previous value.
            TempPass = rs.Fields("pass").Value
        End If
        rs.Close()


        con.Close()

    End Sub

    ''' <summary>
    ''' Chooses the schema by exact GlYear match. LoadData only calls this for years before 2021,
    ''' and any year not listed, such as "2020-21" or "2012-13", falls through to the 2020 schema.
    ''' </summary>
    Private Sub CreateForm2Xml()

        If GlYear = "2013-14" Then
            ' Drops the last five characters of dataPath and looks for the eReturn folder there. A
            ' dataPath shorter than five characters makes Left fail.
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX7s13.xsd")
        ElseIf GlYear = "2014-15" Then
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2014.xsd")
        ElseIf GlYear = "2015-16" Then
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2015.xsd")
        ElseIf GlYear = "2016-17" Then
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2016.xsd")
        ElseIf GlYear = "2017-18" Then
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2017.xsd")

        ElseIf GlYear = "2018-19" Then
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2018.xsd")

        ElseIf GlYear = "2019-20" Then
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2019.xsd")

        Else
            ds.ReadXmlSchema(Microsoft.VisualBasic.Left(dataPath, Len(dataPath) - 5) & "\eReturn\ZALVERIX-7_2020.xsd")
        End If

        ' The loaded schema must define a ZALVERIX7 table; otherwise this is Nothing and NewRow
        ' fails.
        FormZALVERIX6 = ds.Tables("ZALVERIX7")
        FormZALVERIX6_ROW = FormZALVERIX6.NewRow

        ' The schema's ZALVERIX7 table gets exactly one row, with id 1.
        FormZALVERIX6_ROW.Item("ZALVERIX7_Id") = Val("1")


        FormZALVERIX6.Rows.Add(FormZALVERIX6_ROW)

        ' Compares the first four characters of the year, so "2018-19" uses FillMainForm and
        ' "2019-20" or later uses FillMainForm_2019.
        If Val(Microsoft.VisualBasic.Mid(GlYear, 1, 4)) < 2019 Then
            FillMainForm()
        Else
            FillMainForm_2019()
        End If
    End Sub
End Class

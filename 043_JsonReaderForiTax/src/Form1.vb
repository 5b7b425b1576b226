' Lets the user pick a JSON file, parses it with Json.NET and, for each numbered form object found
' under the root "ZALVERIX" key, stores that object in FITR and calls its handler. The parsed
' document and each form object are kept in form-level fields, and FITR is assigned just before
' each handler runs. A successful read ends the whole application. Two connection routines open
' ODBC connections, either to SQL Server databases when a server name is set or to local Access
' files, reporting failures in message boxes.
Imports System.Data.Odbc
Imports Newtonsoft.Json
Imports System.IO
Imports Newtonsoft.Json.Linq
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' If this connection is already open, MDB_Connection returns True at once without touching the
    ''' tax, misc, company or balance connections.
    ''' </summary>
    Public CnnMDB As New OdbcConnection
    Public JSONSs As JsonSerializerSettings
    ''' <summary>
    ''' Only the exact value "MDB" sends MDB_Connection down the company.mdb/balance.mdb branch; the
    ''' initial empty string selects the JALRIVIA.mmm branch.
    ''' </summary>
    Dim FDbType As String = ""
    ''' <summary>
    ''' These fields hold the last parsed file and are overwritten by every call to
    ''' ReadiTaxJsonDetail.
    ''' </summary>
    Dim json_data As String
    Dim jObject As JObject
    Dim data As JObject
    Dim FORM6 As JObject
    Dim FORM5 As JObject
    Dim FORM4 As JObject
    Dim FORM3 As JObject
    Dim FORM2 As JObject
    Dim FORM1 As JObject

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base Dispose run even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CmdRead = New System.Windows.Forms.Button()
        Me.CmdBack = New System.Windows.Forms.Button()
        Me.CmdBrowse = New System.Windows.Forms.Button()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CD = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'CmdRead
        '
        Me.CmdRead.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdRead.Location = New System.Drawing.Point(544, 86)
        Me.CmdRead.Name = "CmdRead"
        Me.CmdRead.Size = New System.Drawing.Size(76, 26)
        Me.CmdRead.TabIndex = 9
        Me.CmdRead.Text = "Read File"
        Me.CmdRead.UseVisualStyleBackColor = True
        '
        'CmdBack
        '
        Me.CmdBack.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBack.Location = New System.Drawing.Point(626, 86)
        Me.CmdBack.Name = "CmdBack"
        Me.CmdBack.Size = New System.Drawing.Size(76, 26)
        Me.CmdBack.TabIndex = 8
        Me.CmdBack.Text = "Back"
        Me.CmdBack.UseVisualStyleBackColor = True
        '
        'CmdBrowse
        '
        Me.CmdBrowse.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdBrowse.Location = New System.Drawing.Point(626, 37)
        Me.CmdBrowse.Name = "CmdBrowse"
        Me.CmdBrowse.Size = New System.Drawing.Size(76, 26)
        Me.CmdBrowse.TabIndex = 7
        Me.CmdBrowse.Text = "Browse"
        Me.CmdBrowse.UseVisualStyleBackColor = True
        '
        'TxtPath
        '
        Me.TxtPath.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPath.Location = New System.Drawing.Point(127, 39)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(493, 22)
        Me.TxtPath.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(40, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(70, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Select File"
        '
        'CD
        '
        Me.CD.FileName = "OpenFileDialog1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(754, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.CmdRead)
        Me.Controls.Add(Me.CmdBack)
        Me.Controls.Add(Me.CmdBrowse)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Json Reader"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CmdRead As System.Windows.Forms.Button
    Friend WithEvents CmdBack As System.Windows.Forms.Button
    Friend WithEvents CmdBrowse As System.Windows.Forms.Button
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CD As System.Windows.Forms.OpenFileDialog

    Public Function SQL_Connection() As Boolean

        Dim CnnDB As String
        Dim CnnDBs As String

        ' An empty server name skips both connections and returns False without any message.
        If GLSvrName <> "" Then
            ' GLDbName is reassigned at each step, so after a full run it holds the balance
            ' database name.
            GLDbName = "Jalrivia_iTaxCompany"
            CnnDB = "Driver={SQL Server};server=" & GLSvrName & ";app=Microsoft Data Access Components;database=" & GLDbName & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd)
            Try
                dCompany.ConnectionString = CnnDB
                If dCompany.State <> ConnectionState.Open Then dCompany.Open()
            Catch ex As Exception
                MsgBox("[" & ex.Message & "]" & vbCrLf & " Error in SQL Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
                ' A company failure returns here, so the balance connection is never attempted.
                Return False
            End Try

            GLDbName = "Jalrivia_iTaxBalance"
            CnnDBs = "Driver={SQL Server};server=" & GLSvrName & ";app=Microsoft Data Access Components;database=" & GLDbName & ";uid=" & Trim(LoginNM) & ";pwd=" & Trim(LoginPwd)
            Try
                dBalance.ConnectionString = CnnDBs
                If dBalance.State <> ConnectionState.Open Then dBalance.Open()
                ' True is returned only when both the company and the balance connections are
                ' open.
                Return True
            Catch ex As Exception
                ' A balance failure falls through to the final Return False, and dCompany stays
                ' open.
                MsgBox("[" & ex.Message & "]" & vbCrLf & " Error in SQL Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
            End Try
        End If
        Return False
    End Function

    Public Function MDB_Connection() As Boolean
        Dim dStep As Double = 1
        Dim CnnMDBs As String
        ' Every "\Data" in GlServer is removed for the DSN path, so GlServer "C:\App\Data" gives
        ' FILEDSN "C:\App\Temp8.dsn".
        CnnMDBs = "DBQ=" & Application.StartupPath & "\JALRIVIA.mmm;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Replace(GlServer, "\Data", "") & "\Temp8.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
        Try
            If CnnMDB.State = ConnectionState.Open Then Return True
            CnnMDB.ConnectionString = CnnMDBs
            dStep = 2
            ' The tax and misc connections are opened before the branch, whatever FDbType holds.
            DiTax.ConnectionString = "DBQ=" & GlServer & "\tax.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlServer & "\tax.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
            If DiTax.State <> ConnectionState.Open Then DiTax.Open()
            dStep = 3
            dMisc.ConnectionString = "DBQ=" & GlServer & "\misc.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlServer & "\misc.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
            If dMisc.State <> ConnectionState.Open Then dMisc.Open()
            dStep = 4
            ' Company and balance come from local .mdb files only when FDbType is "MDB". Otherwise
            ' the local JALRIVIA.mmm connection is opened instead.
            If FDbType = "MDB" Then
                Dim CnnDB As String
                CnnDB = "DBQ=" & GlServer & "\company.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp8.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
                dCompany.ConnectionString = CnnDB
                If dCompany.State <> ConnectionState.Open Then dCompany.Open()
                Dim CnnDBs As String
                CnnDBs = "DBQ=" & GlServer & "\balance.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & Application.StartupPath & "\Temp8.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;"
                dBalance.ConnectionString = CnnDBs
                If dBalance.State <> ConnectionState.Open Then dBalance.Open()
                Return True
            Else
                ' In a single-line If the colon makes Return True part of the Then, so it runs
                ' only after Open is called.
                If CnnMDB.State <> ConnectionState.Open Then CnnMDB.Open() : Return True
            End If
        Catch ex As Exception
            ' Any failure shows three boxes: the CnnMDB string, the rebuilt tax string and the
            ' full exception text.
            MsgBox(CnnMDB.ConnectionString)
            MsgBox("DBQ=" & GlServer & "\tax.mdb;DefaultDir=" & GlServer & ";Driver={Microsoft Access Driver (*.mdb)};DriverId=25;FIL=MS Access;FILEDSN=" & GlServer & "\tax.dsn;MaxBufferSize=2048;MaxScanRows=8;PageTimeout=5;PWD=YOUR_DB_PASSWORD;SafeTransactions=0;Threads=3;UID=admin;UserCommitSync=Yes;")
            MsgBox("[" & ex.ToString() & "]" & vbCrLf & " Error in MDB Connection.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
        End Try
        Return False
    End Function

    Private Sub CmdBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdBrowse.Click
        ' Clearing FileName first means a cancelled dialog leaves it empty, so TxtPath keeps its
        ' old text.
        CD.FileName = ""
        CD.ShowDialog()
        If CD.FileName <> "" Then
            TxtPath.Text = CD.FileName
        End If
    End Sub

    ''' <summary>
    ''' On success the End statement terminates the application. On an exception the message is
    ''' shown and Return keeps the form open for another try.
    ''' </summary>
    Private Sub CmdRead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdRead.Click
        Dim ZALVERIX As String
        ZALVERIX = TxtPath.Text
        Try
            ReadiTaxJsonDetail(ZALVERIX)
        Catch ex As Exception
            MsgBox("[" & ex.Message & "]" & vbCrLf & " Error in reading file.", MsgBoxStyle.Critical, GLMDATitle & ":- Information")
            Return
        End Try
        End
    End Sub

    ''' <summary>
    ''' Returns "" on every path; the useful results are the fields and FITR. File errors from
    ''' ReadAllText and parse errors from JObject.Parse, including a root that is not an object, are
    ''' not caught here and reach the caller.
    ''' </summary>
    Public Function ReadiTaxJsonDetail(ByVal TempFileName As String) As String

        json_data = File.ReadAllText(TempFileName)
        jObject = JObject.Parse(json_data)
        ' The root must hold an "ZALVERIX" object. Without it the method returns before any form is
        ' looked up.
        data = jObject.SelectToken("ZALVERIX")
        If data Is Nothing Then Return ""
        FORM6 = data.SelectToken("ZALVERIX6")
        FORM5 = data.SelectToken("ZALVERIX5")
        FORM4 = data.SelectToken("ZALVERIX4")
        FORM3 = data.SelectToken("ZALVERIX3")
        FORM2 = data.SelectToken("ZALVERIX2")
        FORM1 = data.SelectToken("ZALVERIX1")
        ' Forms are tested from ZALVERIX6 down to ZALVERIX1, and every one present runs its handler. If
        ' several are present, FITR ends up holding the lowest-numbered one. Only ZALVERIX5 goes to
        ' XML5; all the others go to ZALVERIX6.
        If Not data Is Nothing Then
            ' "FORM6 Is Nothing = False" reads as (FORM6 Is Nothing) = False, meaning the object
            ' is present. Both statements after Then run only then, with FITR set before the
            ' handler.
            If FORM6 Is Nothing = False Then FITR = FORM6 : ZALVERIX6()
            If FORM5 Is Nothing = False Then FITR = FORM5 : XML5()
            If FORM4 Is Nothing = False Then FITR = FORM4 : ZALVERIX6()
            If FORM3 Is Nothing = False Then FITR = FORM3 : ZALVERIX6()
            If FORM2 Is Nothing = False Then FITR = FORM2 : ZALVERIX6()
            If FORM1 Is Nothing = False Then FITR = FORM1 : ZALVERIX6()
        End If
        Return ""
    End Function

End Class

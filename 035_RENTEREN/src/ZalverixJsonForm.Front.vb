' Start of the ITR-4/ITR-3 generator (nothing in the part starts it; written on 041's frmZALVERIX7):
' Browse picks the file, Generate opens the client database, creates ds, sets ClientPath and writes the
' return: CreateForm2Xml for a .xml name, the ITR-3 JSON driver CreateForm3JSON for a .json name.
' Also here: q, JalriviaDate and FillBusLossJSON, which the writers call and which exist nowhere.
Imports System.IO
Imports VB = Microsoft.VisualBasic

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ZalverixJsonForm
    ' The JSON writers' quote character (q & "Key" & q).
    Dim q As String = Chr(34)

    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdGenerate As System.Windows.Forms.Button
    Friend WithEvents txtXML As System.Windows.Forms.TextBox
    Friend WithEvents SFD As System.Windows.Forms.SaveFileDialog

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdBrowse = New System.Windows.Forms.Button
        Me.cmdGenerate = New System.Windows.Forms.Button
        Me.txtXML = New System.Windows.Forms.TextBox
        Me.SFD = New System.Windows.Forms.SaveFileDialog
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.txtXML.Location = New System.Drawing.Point(8, 16)
        Me.txtXML.Size = New System.Drawing.Size(416, 20)
        Me.cmdBrowse.Location = New System.Drawing.Point(432, 16)
        Me.cmdBrowse.Size = New System.Drawing.Size(59, 20)
        Me.cmdBrowse.Text = "Browse"
        Me.cmdGenerate.Location = New System.Drawing.Point(432, 48)
        Me.cmdGenerate.Size = New System.Drawing.Size(59, 20)
        Me.cmdGenerate.Text = "Generate"
        Me.ComboBox1.Visible = False
        Me.ClientSize = New System.Drawing.Size(494, 75)
        Me.Controls.AddRange(New Control() {Me.txtXML, Me.cmdBrowse, Me.cmdGenerate, Me.ComboBox1})
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    End Sub

    Private Sub ZalverixJsonForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GetGlDrive()
        GetGlCode()
        Me.Text = TempZALVERIX
    End Sub

    Private Sub cmdBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowse.Click
        SFD.Filter = "Xml Files(*.xml)|*.xml|Json Files(*.json)|*.json"
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then txtXML.Text = SFD.FileName
    End Sub

    Private Sub cmdGenerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenerate.Click
        If Trim(txtXML.Text) = "" Then
            MsgBox("Please select the XML File Path", MsgBoxStyle.Information, "XML Generator")
            Exit Sub
        End If
        ClientPath = Trim(txtXML.Text) : GetDatabasePath() : GetGlDrive() : GetGlCode()
        Me.Cursor = Cursors.WaitCursor
        con.Open("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & dataPath & "\MDATempN.mdb;")
        ds = New DataSet
        If LCase(VB.Right(ClientPath, 5)) = ".json" Then CreateForm3JSON() Else CreateForm2Xml()
        con.Close()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The ITR-3 JSON return: opens _jsonWriter on ClientPath, writes the outer objects and calls the
    ''' schedule writers for GlYear. Each writer ends with "},", so the last comma is dropped at the end.
    ''' </summary>
    Private Sub CreateForm3JSON()
        Dim Yr As Double = Val(Mid(GlYear, 1, 4))
        _jsonWriter = New StreamWriter(ClientPath)
        WriteJSON("{""ITR"":{""ITR3"":{")
        FillGen2()
        If Yr >= 2024 Then ICDSJSON2024() Else ICDSJSON()
        FillBSJSON()
        FillPLJSON()
        FillOIJSON()
        PartA_QD_JSON()
        DOAJSON()
        SchBPJson()
        If Yr >= 2025 Then SchCGJSON25() Else SchCGJSON()
        SchOSJSON()
        If Yr >= 2025 Then
            SchCFLJSON2526()
        ElseIf Yr = 2024 Then
            SchCFLJSON2425()
        ElseIf Yr = 2023 Then
            SchCFLJSON2324()
        ElseIf Yr = 2022 Then
            SchCFLJSON2223()
        Else
            SchCFLJSON()
        End If
        Schedule80IAJSON()
        If Yr >= 2025 Then SchSIJSON25() Else SchSIJSON()
        SchEIJSON()
        ScheduleSPIJSON()
        Sch5AJSON()
        SchFSIJSON()
        SchFAJSON()
        ScheduleAL_JSON()
        GSTJSON()
        SchTIJSON()
        _jsonWriter.Close()
        Dim s As String = RTrim(File.ReadAllText(ClientPath)).TrimEnd(vbCr, vbLf)
        File.WriteAllText(ClientPath, VB.Left(s, Len(s) - 1) & "}}}")
    End Sub

    ''' <summary>Dates of the XML blocks: dd/mm/yyyy to yyyy-mm-dd, as the other date elements (MdaDate).</summary>
    Private Function JalriviaDate(ByVal TempDate As String) As String
        Return MdaDate(TempDate)
    End Function

    ''' <summary>
    ''' BusSetoffCurrYr of ScheduleBP (JSON twin of 038's FillBusLoss_2014): the business loss (negative
    ''' FIG_A37) set off against speculative income (FIG_2615); specified income (efile SP35 num3) as it is.
    ''' Ends with "," for the member that follows.
    ''' </summary>
    Private Sub FillBusLossJSON()
        Dim LossSet, CurYrIncomeSpec, CurYrSpecLoss, SetOff As Double
        Dim rs As New ADODB.Recordset
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open(CodeCommand("select * from ret_PGBP where code = ?"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            If Val(rs.Fields("FIG_A37").Value & "") < 0 Then LossSet = Val(rs.Fields("FIG_A37").Value & "") * -1
            If Val(rs.Fields("FIG_2615").Value & "") > 0 Then CurYrIncomeSpec = Val(rs.Fields("FIG_2615").Value & "")
        End If
        rs.Close()
        rs.Open(CodeCommand("select * from efile where code = ? and type = 'SP35'"), , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            If Val(rs.Fields("num3").Value & "") > 0 Then CurYrSpecLoss = Val(rs.Fields("num3").Value & "")
        End If
        rs.Close()
        SetOff = IIf(LossSet >= CurYrIncomeSpec, CurYrIncomeSpec, LossSet)
        WriteJSON(q & "BusSetoffCurrYr" & q & ":{" & q & "LossSetOffOnBusLoss" & q & ":" & LossSet & ",")
        WriteJSON(q & "SpeculativeInc" & q & ":{" & q & "IncOfCurYrUnderThatHead" & q & ":" & CurYrIncomeSpec & "," & q & "BusLossSetoff" & q & ":" & SetOff & "," & q & "IncOfCurYrAfterSetOff" & q & ":" & CurYrIncomeSpec - SetOff & "},")
        WriteJSON(q & "SpecifiedInc" & q & ":{" & q & "IncOfCurYrUnderThatHead" & q & ":" & CurYrSpecLoss & "," & q & "BusLossSetoff" & q & ":0," & q & "IncOfCurYrAfterSetOff" & q & ":" & CurYrSpecLoss & "},")
        WriteJSON(q & "TotLossSetOffOnBus" & q & ":" & SetOff & "," & q & "LossRemainSetOffOnBus" & q & ":" & LossSet - SetOff & "},")
    End Sub
End Class

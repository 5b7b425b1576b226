' Declares the controls and private state of a Windows Forms dialog with path text boxes, browse
' buttons, progress bars, picture boxes, data grids and two radio options. The constructor builds
' those controls, and Dispose releases the component container before the base form cleans up.
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field is declared WithEvents, so Handles clauses can bind to its events. Each
    ''' field stays Nothing until InitializeComponent assigns it.
    ''' </summary>
    Friend WithEvents cmdBrowse2 As System.Windows.Forms.Button
    Friend WithEvents TxtMaster As bravoTix.TxtBox
    Friend WithEvents L2 As System.Windows.Forms.Label
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents TxtPath As bravoTix.TxtBox
    Friend WithEvents TxtPath1 As bravoTix.TxtBox
    Friend WithEvents L1 As System.Windows.Forms.Label
    Friend WithEvents cmdBrowse1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pBottom As System.Windows.Forms.Panel
    Friend WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents CmdCancel As System.Windows.Forms.Button
    Friend WithEvents L5 As System.Windows.Forms.Label
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Pb1 As System.Windows.Forms.ProgressBar
    Friend WithEvents PB2 As System.Windows.Forms.ProgressBar
    Friend WithEvents PB3 As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdBrowse3 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PB4 As System.Windows.Forms.ProgressBar
    Friend WithEvents LB11 As System.Windows.Forms.Label
    Friend WithEvents PB11 As System.Windows.Forms.ProgressBar
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Pic1 As System.Windows.Forms.PictureBox
    Friend WithEvents Pic2 As System.Windows.Forms.PictureBox
    Friend WithEvents Pic3 As System.Windows.Forms.PictureBox
    Friend WithEvents Pic4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DGV1 As System.Windows.Forms.DataGridView
    Friend WithEvents DGV2 As System.Windows.Forms.DataGridView
    Friend WithEvents CmdCloseBalance As System.Windows.Forms.Button
    Friend WithEvents DGV5 As System.Windows.Forms.DataGridView
    Friend WithEvents DGV4 As System.Windows.Forms.DataGridView
    Friend WithEvents TxtPath2 As bravoTix.TxtBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Opt1 As System.Windows.Forms.RadioButton
    Friend WithEvents Opt2 As System.Windows.Forms.RadioButton
    Friend WithEvents LblWorkProc As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button

#Region "Declaration"
    ''' <summary>
    ''' This is the only Public field, so code outside the assembly can set it on the form instance.
    ''' </summary>
    Public FImpTy As String
    Dim LPos As Integer = 0
    Dim FUpdt As Byte = 0
    Private FTxtDBMore As Boolean
    Private TDLVer As String

    ''' <summary>
    ''' VB array bounds are upper bounds, so each of these arrays holds 10001 elements, indexed 0 to
    ''' 10000. Each element starts as Nothing.
    ''' </summary>
    Private TAcc(10000) As String
    Private TAccPos(10000) As String
    Private FilDBFlg As Boolean = False

#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because touching any control field before it runs finds
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose, when disposing is True, and only if
        ' a container was created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on every path, including finalization, so the form's own resources
        ' are always released.
        MyBase.Dispose(disposing)
    End Sub

End Class

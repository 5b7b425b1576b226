<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmXMLRead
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
        Me.ButClose = New System.Windows.Forms.Button
        Me.ButSelectFile = New System.Windows.Forms.Button
        Me.TxtPath = New System.Windows.Forms.TextBox
        Me.ButProceed = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.OFD = New System.Windows.Forms.OpenFileDialog
        Me.DataGrid1 = New System.Windows.Forms.DataGridView
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ButClose
        '
        Me.ButClose.Location = New System.Drawing.Point(480, 48)
        Me.ButClose.Name = "ButClose"
        Me.ButClose.Size = New System.Drawing.Size(72, 27)
        Me.ButClose.TabIndex = 7
        Me.ButClose.Text = "Close"
        Me.ButClose.UseVisualStyleBackColor = True
        '
        'ButSelectFile
        '
        Me.ButSelectFile.Location = New System.Drawing.Point(480, 15)
        Me.ButSelectFile.Name = "ButSelectFile"
        Me.ButSelectFile.Size = New System.Drawing.Size(72, 27)
        Me.ButSelectFile.TabIndex = 6
        Me.ButSelectFile.Text = "Select File"
        Me.ButSelectFile.UseVisualStyleBackColor = True
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(97, 18)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(380, 20)
        Me.TxtPath.TabIndex = 5
        '
        'ButProceed
        '
        Me.ButProceed.Location = New System.Drawing.Point(402, 47)
        Me.ButProceed.Name = "ButProceed"
        Me.ButProceed.Size = New System.Drawing.Size(72, 27)
        Me.ButProceed.TabIndex = 4
        Me.ButProceed.Text = "Proceed"
        Me.ButProceed.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(87, 13)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "Select File Name"
        '
        'DataGrid1
        '
        Me.DataGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid1.Location = New System.Drawing.Point(145, 216)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.Size = New System.Drawing.Size(335, 109)
        Me.DataGrid1.TabIndex = 9
        '
        'FrmXMLRead
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(564, 87)
        Me.ControlBox = False
        Me.Controls.Add(Me.DataGrid1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ButClose)
        Me.Controls.Add(Me.ButSelectFile)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.ButProceed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmXMLRead"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select XML File"
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButClose As System.Windows.Forms.Button
    Friend WithEvents ButSelectFile As System.Windows.Forms.Button
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents ButProceed As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGridView
End Class

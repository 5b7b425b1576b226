<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.ButProceed = New System.Windows.Forms.Button()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.ButSelectFile = New System.Windows.Forms.Button()
        Me.ButClose = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ButProceed
        '
        Me.ButProceed.Location = New System.Drawing.Point(325, 45)
        Me.ButProceed.Name = "ButProceed"
        Me.ButProceed.Size = New System.Drawing.Size(72, 27)
        Me.ButProceed.TabIndex = 0
        Me.ButProceed.Text = "Proceed"
        Me.ButProceed.UseVisualStyleBackColor = True
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(12, 19)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(385, 20)
        Me.TxtPath.TabIndex = 1
        '
        'OFD
        '
        Me.OFD.FileName = "OFD"
        '
        'ButSelectFile
        '
        Me.ButSelectFile.Location = New System.Drawing.Point(403, 15)
        Me.ButSelectFile.Name = "ButSelectFile"
        Me.ButSelectFile.Size = New System.Drawing.Size(72, 27)
        Me.ButSelectFile.TabIndex = 2
        Me.ButSelectFile.Text = "Select File"
        Me.ButSelectFile.UseVisualStyleBackColor = True
        '
        'ButClose
        '
        Me.ButClose.Location = New System.Drawing.Point(403, 45)
        Me.ButClose.Name = "ButClose"
        Me.ButClose.Size = New System.Drawing.Size(72, 27)
        Me.ButClose.TabIndex = 3
        Me.ButClose.Text = "Close"
        Me.ButClose.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(325, 135)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(146, 27)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "Import MICR Code"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 81)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ButClose)
        Me.Controls.Add(Me.ButSelectFile)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.ButProceed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select XML File"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButProceed As System.Windows.Forms.Button
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents OFD As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ButSelectFile As System.Windows.Forms.Button
    Friend WithEvents ButClose As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class

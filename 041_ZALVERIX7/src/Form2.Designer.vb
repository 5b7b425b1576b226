<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form2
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OptYes = New System.Windows.Forms.RadioButton()
        Me.OptNo = New System.Windows.Forms.RadioButton()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(56, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(598, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "XML file has been created at"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 14.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Red
        Me.Label2.Location = New System.Drawing.Point(56, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(598, 32)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "XML file has been created at"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(56, 129)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(598, 32)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Do you want to upload the return also ?"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'OptYes
        '
        Me.OptYes.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptYes.AutoCheck = False
        Me.OptYes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptYes.Location = New System.Drawing.Point(225, 175)
        Me.OptYes.Name = "OptYes"
        Me.OptYes.Size = New System.Drawing.Size(98, 35)
        Me.OptYes.TabIndex = 3
        Me.OptYes.Text = "Yes"
        Me.OptYes.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.OptYes.UseVisualStyleBackColor = True
        '
        'OptNo
        '
        Me.OptNo.Appearance = System.Windows.Forms.Appearance.Button
        Me.OptNo.AutoCheck = False
        Me.OptNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptNo.Location = New System.Drawing.Point(380, 175)
        Me.OptNo.Name = "OptNo"
        Me.OptNo.Size = New System.Drawing.Size(98, 35)
        Me.OptNo.TabIndex = 4
        Me.OptNo.Text = "No"
        Me.OptNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.OptNo.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(280, 232)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(157, 43)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "With DSC"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.Location = New System.Drawing.Point(280, 281)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(157, 43)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Without DSC"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(280, 330)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(157, 43)
        Me.Button3.TabIndex = 7
        Me.Button3.Text = "Cancel Uploading"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Form2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(717, 406)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.OptNo)
        Me.Controls.Add(Me.OptYes)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form2"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "JALRIVIA iTAX eReturn Confirmation"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OptYes As System.Windows.Forms.RadioButton
    Friend WithEvents OptNo As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class

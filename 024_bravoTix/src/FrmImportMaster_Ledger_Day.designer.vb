Partial Class FrmImportMaster_Ledger_Day
    Inherits System.Windows.Forms.Form

    'Note: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.cmdBrowse2 = New System.Windows.Forms.Button()
        Me.L2 = New System.Windows.Forms.Label()
        Me.cmdBrowse = New System.Windows.Forms.Button()
        Me.L1 = New System.Windows.Forms.Label()
        Me.cmdBrowse1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pBottom = New System.Windows.Forms.Panel()
        Me.LblWorkProc = New System.Windows.Forms.Label()
        Me.CmdCloseBalance = New System.Windows.Forms.Button()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.L5 = New System.Windows.Forms.Label()
        Me.OFD = New System.Windows.Forms.OpenFileDialog()
        Me.Pb1 = New System.Windows.Forms.ProgressBar()
        Me.PB2 = New System.Windows.Forms.ProgressBar()
        Me.PB3 = New System.Windows.Forms.ProgressBar()
        Me.cmdBrowse3 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PB4 = New System.Windows.Forms.ProgressBar()
        Me.LB11 = New System.Windows.Forms.Label()
        Me.PB11 = New System.Windows.Forms.ProgressBar()
        Me.Pic1 = New System.Windows.Forms.PictureBox()
        Me.Pic2 = New System.Windows.Forms.PictureBox()
        Me.Pic3 = New System.Windows.Forms.PictureBox()
        Me.Pic4 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DGV1 = New System.Windows.Forms.DataGridView()
        Me.DGV2 = New System.Windows.Forms.DataGridView()
        Me.DGV5 = New System.Windows.Forms.DataGridView()
        Me.DGV4 = New System.Windows.Forms.DataGridView()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Opt1 = New System.Windows.Forms.RadioButton()
        Me.Opt2 = New System.Windows.Forms.RadioButton()
        Me.TxtPath2 = New bravoTix.TxtBox(Me.components)
        Me.TxtPath1 = New bravoTix.TxtBox(Me.components)
        Me.TxtPath = New bravoTix.TxtBox(Me.components)
        Me.TxtMaster = New bravoTix.TxtBox(Me.components)
        Me.Button7 = New System.Windows.Forms.Button()
        Me.pBottom.SuspendLayout()
        CType(Me.Pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdBrowse2
        '
        Me.cmdBrowse2.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse2.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdBrowse2.FlatAppearance.BorderSize = 2
        Me.cmdBrowse2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdBrowse2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowse2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse2.ForeColor = System.Drawing.Color.Black
        Me.cmdBrowse2.Location = New System.Drawing.Point(638, 42)
        Me.cmdBrowse2.Name = "cmdBrowse2"
        Me.cmdBrowse2.Size = New System.Drawing.Size(50, 24)
        Me.cmdBrowse2.TabIndex = 81
        Me.cmdBrowse2.Text = "---"
        Me.cmdBrowse2.UseVisualStyleBackColor = False
        '
        'L2
        '
        Me.L2.AutoSize = True
        Me.L2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L2.Location = New System.Drawing.Point(29, 42)
        Me.L2.Name = "L2"
        Me.L2.Size = New System.Drawing.Size(164, 19)
        Me.L2.TabIndex = 82
        Me.L2.Text = "List of Accounts (Master)"
        '
        'cmdBrowse
        '
        Me.cmdBrowse.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdBrowse.FlatAppearance.BorderSize = 2
        Me.cmdBrowse.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdBrowse.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowse.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse.ForeColor = System.Drawing.Color.Black
        Me.cmdBrowse.Location = New System.Drawing.Point(638, 115)
        Me.cmdBrowse.Name = "cmdBrowse"
        Me.cmdBrowse.Size = New System.Drawing.Size(50, 24)
        Me.cmdBrowse.TabIndex = 84
        Me.cmdBrowse.Text = "---"
        Me.cmdBrowse.UseVisualStyleBackColor = False
        '
        'L1
        '
        Me.L1.AutoSize = True
        Me.L1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L1.Location = New System.Drawing.Point(29, 115)
        Me.L1.Name = "L1"
        Me.L1.Size = New System.Drawing.Size(113, 19)
        Me.L1.TabIndex = 85
        Me.L1.Text = "Ledger wise Trial"
        '
        'cmdBrowse1
        '
        Me.cmdBrowse1.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse1.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdBrowse1.FlatAppearance.BorderSize = 2
        Me.cmdBrowse1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdBrowse1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowse1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse1.ForeColor = System.Drawing.Color.Black
        Me.cmdBrowse1.Location = New System.Drawing.Point(638, 186)
        Me.cmdBrowse1.Name = "cmdBrowse1"
        Me.cmdBrowse1.Size = New System.Drawing.Size(50, 24)
        Me.cmdBrowse1.TabIndex = 88
        Me.cmdBrowse1.Text = "---"
        Me.cmdBrowse1.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(29, 186)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 19)
        Me.Label1.TabIndex = 87
        Me.Label1.Text = "Daybook"
        '
        'pBottom
        '
        Me.pBottom.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.pBottom.Controls.Add(Me.Button7)
        Me.pBottom.Controls.Add(Me.LblWorkProc)
        Me.pBottom.Controls.Add(Me.CmdCloseBalance)
        Me.pBottom.Controls.Add(Me.CmdOk)
        Me.pBottom.Controls.Add(Me.CmdCancel)
        Me.pBottom.Location = New System.Drawing.Point(-5, 418)
        Me.pBottom.Name = "pBottom"
        Me.pBottom.Size = New System.Drawing.Size(759, 44)
        Me.pBottom.TabIndex = 89
        '
        'LblWorkProc
        '
        Me.LblWorkProc.AutoSize = True
        Me.LblWorkProc.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblWorkProc.Location = New System.Drawing.Point(17, 13)
        Me.LblWorkProc.Name = "LblWorkProc"
        Me.LblWorkProc.Size = New System.Drawing.Size(117, 19)
        Me.LblWorkProc.TabIndex = 86
        Me.LblWorkProc.Text = "Closing Balance"
        Me.LblWorkProc.Visible = False
        '
        'CmdCloseBalance
        '
        Me.CmdCloseBalance.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CmdCloseBalance.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCloseBalance.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.CmdCloseBalance.FlatAppearance.BorderSize = 2
        Me.CmdCloseBalance.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.CmdCloseBalance.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCloseBalance.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCloseBalance.ForeColor = System.Drawing.Color.Black
        Me.CmdCloseBalance.Location = New System.Drawing.Point(218, 7)
        Me.CmdCloseBalance.Name = "CmdCloseBalance"
        Me.CmdCloseBalance.Size = New System.Drawing.Size(174, 30)
        Me.CmdCloseBalance.TabIndex = 5
        Me.CmdCloseBalance.Text = "Update Closing Balances"
        Me.CmdCloseBalance.UseVisualStyleBackColor = False
        '
        'CmdOk
        '
        Me.CmdOk.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CmdOk.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdOk.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.CmdOk.FlatAppearance.BorderSize = 2
        Me.CmdOk.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.CmdOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdOk.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdOk.ForeColor = System.Drawing.Color.Black
        Me.CmdOk.Location = New System.Drawing.Point(562, 7)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(65, 30)
        Me.CmdOk.TabIndex = 2
        Me.CmdOk.Text = "Import"
        Me.CmdOk.UseVisualStyleBackColor = False
        '
        'CmdCancel
        '
        Me.CmdCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.CmdCancel.FlatAppearance.BorderSize = 2
        Me.CmdCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.CmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdCancel.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCancel.ForeColor = System.Drawing.Color.Black
        Me.CmdCancel.Location = New System.Drawing.Point(643, 7)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(66, 30)
        Me.CmdCancel.TabIndex = 3
        Me.CmdCancel.Text = "Back"
        Me.CmdCancel.UseVisualStyleBackColor = False
        '
        'Button5
        '
        Me.Button5.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Button5.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button5.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.Button5.FlatAppearance.BorderSize = 2
        Me.Button5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button5.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.Color.Black
        Me.Button5.Location = New System.Drawing.Point(504, 520)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(197, 30)
        Me.Button5.TabIndex = 6
        Me.Button5.Text = "Change Data Import Method"
        Me.Button5.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.Button1.FlatAppearance.BorderSize = 2
        Me.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.ForeColor = System.Drawing.Color.Black
        Me.Button1.Location = New System.Drawing.Point(6, 499)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(223, 30)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "How To Export  Data From Tally"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.Button2.FlatAppearance.BorderSize = 2
        Me.Button2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.Color.Black
        Me.Button2.Location = New System.Drawing.Point(398, 485)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(194, 29)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Date Wise Cash && Bank Ac"
        Me.Button2.UseVisualStyleBackColor = False
        Me.Button2.Visible = False
        '
        'L5
        '
        Me.L5.Font = New System.Drawing.Font("Times New Roman", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L5.ForeColor = System.Drawing.Color.Black
        Me.L5.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.L5.Location = New System.Drawing.Point(1, 4)
        Me.L5.Name = "L5"
        Me.L5.Size = New System.Drawing.Size(724, 23)
        Me.L5.TabIndex = 90
        Me.L5.Text = "Data Import (TALLY)"
        Me.L5.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'OFD
        '
        Me.OFD.FileName = "OpenFileDialog1"
        '
        'Pb1
        '
        Me.Pb1.Location = New System.Drawing.Point(198, 222)
        Me.Pb1.Name = "Pb1"
        Me.Pb1.Size = New System.Drawing.Size(422, 22)
        Me.Pb1.Step = 1
        Me.Pb1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Pb1.TabIndex = 91
        Me.Pb1.Visible = False
        '
        'PB2
        '
        Me.PB2.Location = New System.Drawing.Point(198, 74)
        Me.PB2.Name = "PB2"
        Me.PB2.Size = New System.Drawing.Size(422, 22)
        Me.PB2.Step = 1
        Me.PB2.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PB2.TabIndex = 92
        Me.PB2.Visible = False
        '
        'PB3
        '
        Me.PB3.Location = New System.Drawing.Point(197, 144)
        Me.PB3.Name = "PB3"
        Me.PB3.Size = New System.Drawing.Size(422, 22)
        Me.PB3.Step = 1
        Me.PB3.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PB3.TabIndex = 93
        Me.PB3.Visible = False
        '
        'cmdBrowse3
        '
        Me.cmdBrowse3.BackColor = System.Drawing.SystemColors.Control
        Me.cmdBrowse3.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.cmdBrowse3.FlatAppearance.BorderSize = 2
        Me.cmdBrowse3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.cmdBrowse3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdBrowse3.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdBrowse3.ForeColor = System.Drawing.Color.Black
        Me.cmdBrowse3.Location = New System.Drawing.Point(636, 264)
        Me.cmdBrowse3.Name = "cmdBrowse3"
        Me.cmdBrowse3.Size = New System.Drawing.Size(50, 24)
        Me.cmdBrowse3.TabIndex = 96
        Me.cmdBrowse3.Text = "---"
        Me.cmdBrowse3.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(27, 264)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 19)
        Me.Label2.TabIndex = 95
        Me.Label2.Text = "Voucher Type Master"
        '
        'PB4
        '
        Me.PB4.Location = New System.Drawing.Point(197, 297)
        Me.PB4.Name = "PB4"
        Me.PB4.Size = New System.Drawing.Size(422, 22)
        Me.PB4.Step = 1
        Me.PB4.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PB4.TabIndex = 97
        Me.PB4.Visible = False
        '
        'LB11
        '
        Me.LB11.AutoSize = True
        Me.LB11.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LB11.Location = New System.Drawing.Point(27, 330)
        Me.LB11.Name = "LB11"
        Me.LB11.Size = New System.Drawing.Size(171, 19)
        Me.LB11.TabIndex = 98
        Me.LB11.Text = "Updating Closing Balances"
        Me.LB11.Visible = False
        '
        'PB11
        '
        Me.PB11.Location = New System.Drawing.Point(197, 329)
        Me.PB11.Name = "PB11"
        Me.PB11.Size = New System.Drawing.Size(422, 22)
        Me.PB11.Step = 1
        Me.PB11.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.PB11.TabIndex = 99
        Me.PB11.Visible = False
        '
        'Pic1
        '
        Me.Pic1.Image = My.Resources.Resources.help
        Me.Pic1.Location = New System.Drawing.Point(693, 41)
        Me.Pic1.Name = "Pic1"
        Me.Pic1.Size = New System.Drawing.Size(32, 25)
        Me.Pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic1.TabIndex = 100
        Me.Pic1.TabStop = False
        Me.Pic1.Visible = False
        '
        'Pic2
        '
        Me.Pic2.Image = My.Resources.Resources.help
        Me.Pic2.Location = New System.Drawing.Point(693, 114)
        Me.Pic2.Name = "Pic2"
        Me.Pic2.Size = New System.Drawing.Size(32, 25)
        Me.Pic2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic2.TabIndex = 101
        Me.Pic2.TabStop = False
        Me.Pic2.Visible = False
        '
        'Pic3
        '
        Me.Pic3.Image = My.Resources.Resources.help
        Me.Pic3.Location = New System.Drawing.Point(693, 185)
        Me.Pic3.Name = "Pic3"
        Me.Pic3.Size = New System.Drawing.Size(32, 25)
        Me.Pic3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic3.TabIndex = 102
        Me.Pic3.TabStop = False
        Me.Pic3.Visible = False
        '
        'Pic4
        '
        Me.Pic4.Image = My.Resources.Resources.help
        Me.Pic4.Location = New System.Drawing.Point(692, 264)
        Me.Pic4.Name = "Pic4"
        Me.Pic4.Size = New System.Drawing.Size(32, 25)
        Me.Pic4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Pic4.TabIndex = 103
        Me.Pic4.TabStop = False
        Me.Pic4.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Red
        Me.Label3.Location = New System.Drawing.Point(14, 372)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(674, 43)
        Me.Label3.TabIndex = 104
        Me.Label3.Text = "* In case of large data, please make more than 1 file for day book (eg. quarterly" &
    ", half yearly etc.)  and import such files one by one."
        '
        'DGV1
        '
        Me.DGV1.AllowUserToResizeColumns = False
        Me.DGV1.AllowUserToResizeRows = False
        Me.DGV1.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.DGV1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Times New Roman", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV1.Location = New System.Drawing.Point(4, 7)
        Me.DGV1.Name = "DGV1"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV1.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGV1.RowHeadersVisible = False
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGV1.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV1.Size = New System.Drawing.Size(48, 20)
        Me.DGV1.TabIndex = 173
        Me.DGV1.Visible = False
        '
        'DGV2
        '
        Me.DGV2.AllowUserToResizeColumns = False
        Me.DGV2.AllowUserToResizeRows = False
        Me.DGV2.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.DGV2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Times New Roman", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV2.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.DGV2.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV2.Location = New System.Drawing.Point(6, 30)
        Me.DGV2.Name = "DGV2"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV2.RowHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.DGV2.RowHeadersVisible = False
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGV2.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.DGV2.Size = New System.Drawing.Size(48, 20)
        Me.DGV2.TabIndex = 174
        Me.DGV2.Visible = False
        '
        'DGV5
        '
        Me.DGV5.AllowUserToResizeColumns = False
        Me.DGV5.AllowUserToResizeRows = False
        Me.DGV5.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.DGV5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGV5.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV5.Location = New System.Drawing.Point(1158, -28)
        Me.DGV5.Name = "DGV5"
        Me.DGV5.RowHeadersVisible = False
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGV5.RowsDefaultCellStyle = DataGridViewCellStyle7
        Me.DGV5.Size = New System.Drawing.Size(319, 352)
        Me.DGV5.TabIndex = 176
        '
        'DGV4
        '
        Me.DGV4.AllowUserToResizeColumns = False
        Me.DGV4.AllowUserToResizeRows = False
        Me.DGV4.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.DGV4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.DGV4.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV4.Location = New System.Drawing.Point(775, 41)
        Me.DGV4.Name = "DGV4"
        Me.DGV4.RowHeadersVisible = False
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DGV4.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.DGV4.Size = New System.Drawing.Size(665, 352)
        Me.DGV4.TabIndex = 175
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.SystemColors.Control
        Me.Button3.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.Button3.FlatAppearance.BorderSize = 2
        Me.Button3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.Black
        Me.Button3.Location = New System.Drawing.Point(731, 36)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(50, 40)
        Me.Button3.TabIndex = 180
        Me.Button3.Text = "Blank Excel"
        Me.Button3.UseVisualStyleBackColor = False
        Me.Button3.Visible = False
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.SystemColors.Control
        Me.Button4.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.Button4.FlatAppearance.BorderSize = 2
        Me.Button4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Times New Roman", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.Color.Black
        Me.Button4.Location = New System.Drawing.Point(731, 177)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(50, 40)
        Me.Button4.TabIndex = 181
        Me.Button4.Text = "Blank Excel"
        Me.Button4.UseVisualStyleBackColor = False
        Me.Button4.Visible = False
        '
        'Opt1
        '
        Me.Opt1.AutoSize = True
        Me.Opt1.Location = New System.Drawing.Point(638, 72)
        Me.Opt1.Name = "Opt1"
        Me.Opt1.Size = New System.Drawing.Size(63, 17)
        Me.Opt1.TabIndex = 182
        Me.Opt1.TabStop = True
        Me.Opt1.Text = "Format1"
        Me.Opt1.UseVisualStyleBackColor = True
        Me.Opt1.Visible = False
        '
        'Opt2
        '
        Me.Opt2.AutoSize = True
        Me.Opt2.Location = New System.Drawing.Point(638, 91)
        Me.Opt2.Name = "Opt2"
        Me.Opt2.Size = New System.Drawing.Size(63, 17)
        Me.Opt2.TabIndex = 183
        Me.Opt2.TabStop = True
        Me.Opt2.Text = "Format2"
        Me.Opt2.UseVisualStyleBackColor = True
        Me.Opt2.Visible = False
        '
        'TxtPath2
        '
        Me.TxtPath2.BackColor = System.Drawing.Color.White
        Me.TxtPath2.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPath2.Location = New System.Drawing.Point(197, 265)
        Me.TxtPath2.MaxLength = 500
        Me.TxtPath2.Name = "TxtPath2"
        Me.TxtPath2.ReadOnly = True
        Me.TxtPath2.Size = New System.Drawing.Size(424, 26)
        Me.TxtPath2.TabIndex = 179
        Me.TxtPath2.TxtCase = bravoTix.TxtBox.rCase.Normal
        Me.TxtPath2.TxtDeci = 2
        Me.TxtPath2.TxtType = bravoTix.TxtBox.rType.Text
        '
        'TxtPath1
        '
        Me.TxtPath1.BackColor = System.Drawing.Color.White
        Me.TxtPath1.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPath1.Location = New System.Drawing.Point(195, 186)
        Me.TxtPath1.MaxLength = 500
        Me.TxtPath1.Name = "TxtPath1"
        Me.TxtPath1.ReadOnly = True
        Me.TxtPath1.Size = New System.Drawing.Size(424, 26)
        Me.TxtPath1.TabIndex = 178
        Me.TxtPath1.TxtCase = bravoTix.TxtBox.rCase.Normal
        Me.TxtPath1.TxtDeci = 2
        Me.TxtPath1.TxtType = bravoTix.TxtBox.rType.Text
        '
        'TxtPath
        '
        Me.TxtPath.BackColor = System.Drawing.Color.White
        Me.TxtPath.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtPath.Location = New System.Drawing.Point(197, 112)
        Me.TxtPath.MaxLength = 500
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.ReadOnly = True
        Me.TxtPath.Size = New System.Drawing.Size(424, 26)
        Me.TxtPath.TabIndex = 177
        Me.TxtPath.TxtCase = bravoTix.TxtBox.rCase.Normal
        Me.TxtPath.TxtDeci = 2
        Me.TxtPath.TxtType = bravoTix.TxtBox.rType.Text
        '
        'TxtMaster
        '
        Me.TxtMaster.BackColor = System.Drawing.Color.White
        Me.TxtMaster.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtMaster.Location = New System.Drawing.Point(198, 42)
        Me.TxtMaster.MaxLength = 500
        Me.TxtMaster.Name = "TxtMaster"
        Me.TxtMaster.ReadOnly = True
        Me.TxtMaster.Size = New System.Drawing.Size(424, 26)
        Me.TxtMaster.TabIndex = 80
        Me.TxtMaster.TxtCase = bravoTix.TxtBox.rCase.Normal
        Me.TxtMaster.TxtDeci = 2
        Me.TxtMaster.TxtType = bravoTix.TxtBox.rType.Text
        '
        'Button7
        '
        Me.Button7.BackColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Button7.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button7.FlatAppearance.BorderColor = System.Drawing.Color.DodgerBlue
        Me.Button7.FlatAppearance.BorderSize = 2
        Me.Button7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Moccasin
        Me.Button7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button7.Font = New System.Drawing.Font("Times New Roman", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button7.ForeColor = System.Drawing.Color.Black
        Me.Button7.Location = New System.Drawing.Point(466, 7)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(90, 30)
        Me.Button7.TabIndex = 87
        Me.Button7.Text = "Clear Data"
        Me.Button7.UseVisualStyleBackColor = False
        '
        'FrmImportMaster_Ledger_Day
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(221, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(725, 462)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.DGV4)
        Me.Controls.Add(Me.Opt2)
        Me.Controls.Add(Me.Opt1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.TxtPath2)
        Me.Controls.Add(Me.TxtPath1)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.DGV5)
        Me.Controls.Add(Me.DGV2)
        Me.Controls.Add(Me.DGV1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Pic4)
        Me.Controls.Add(Me.Pic3)
        Me.Controls.Add(Me.Pic2)
        Me.Controls.Add(Me.Pic1)
        Me.Controls.Add(Me.PB11)
        Me.Controls.Add(Me.LB11)
        Me.Controls.Add(Me.PB4)
        Me.Controls.Add(Me.cmdBrowse3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.PB3)
        Me.Controls.Add(Me.PB2)
        Me.Controls.Add(Me.Pb1)
        Me.Controls.Add(Me.L5)
        Me.Controls.Add(Me.pBottom)
        Me.Controls.Add(Me.cmdBrowse1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdBrowse)
        Me.Controls.Add(Me.L1)
        Me.Controls.Add(Me.cmdBrowse2)
        Me.Controls.Add(Me.TxtMaster)
        Me.Controls.Add(Me.L2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmImportMaster_Ledger_Day"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import Account, Groups And Day Book"
        Me.pBottom.ResumeLayout(False)
        Me.pBottom.PerformLayout()
        CType(Me.Pic1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class

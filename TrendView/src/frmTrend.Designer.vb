Partial Class frmTrend
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrend))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnLp0 = New System.Windows.Forms.Button
        Me.txtPV0 = New System.Windows.Forms.TextBox
        Me.txtSP0 = New System.Windows.Forms.TextBox
        Me.txtOU0 = New System.Windows.Forms.TextBox
        Me.txtOU1 = New System.Windows.Forms.TextBox
        Me.txtSP1 = New System.Windows.Forms.TextBox
        Me.txtPV1 = New System.Windows.Forms.TextBox
        Me.btnLp1 = New System.Windows.Forms.Button
        Me.txtOU3 = New System.Windows.Forms.TextBox
        Me.txtSP3 = New System.Windows.Forms.TextBox
        Me.txtPV3 = New System.Windows.Forms.TextBox
        Me.btnLp3 = New System.Windows.Forms.Button
        Me.txtOU2 = New System.Windows.Forms.TextBox
        Me.txtSP2 = New System.Windows.Forms.TextBox
        Me.txtPV2 = New System.Windows.Forms.TextBox
        Me.btnLp2 = New System.Windows.Forms.Button
        Me.txtOU7 = New System.Windows.Forms.TextBox
        Me.txtSP7 = New System.Windows.Forms.TextBox
        Me.txtPV7 = New System.Windows.Forms.TextBox
        Me.btnLp7 = New System.Windows.Forms.Button
        Me.txtOU6 = New System.Windows.Forms.TextBox
        Me.txtSP6 = New System.Windows.Forms.TextBox
        Me.txtPV6 = New System.Windows.Forms.TextBox
        Me.btnLp6 = New System.Windows.Forms.Button
        Me.txtOU5 = New System.Windows.Forms.TextBox
        Me.txtSP5 = New System.Windows.Forms.TextBox
        Me.txtPV5 = New System.Windows.Forms.TextBox
        Me.btnLp5 = New System.Windows.Forms.Button
        Me.txtOU4 = New System.Windows.Forms.TextBox
        Me.txtSP4 = New System.Windows.Forms.TextBox
        Me.txtPV4 = New System.Windows.Forms.TextBox
        Me.btnLp4 = New System.Windows.Forms.Button
        Me.picGraph = New System.Windows.Forms.PictureBox
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.lblTm0 = New System.Windows.Forms.Label
        Me.lblTm1 = New System.Windows.Forms.Label
        Me.lblTm2 = New System.Windows.Forms.Label
        Me.lblTm3 = New System.Windows.Forms.Label
        Me.lblTm4 = New System.Windows.Forms.Label
        Me.btnSingle = New System.Windows.Forms.Button
        Me.btnSummary = New System.Windows.Forms.Button
        Me.lblSpan = New System.Windows.Forms.Label
        Me.btnZoom = New System.Windows.Forms.Button
        Me.cmbSpan = New System.Windows.Forms.ComboBox
        Me.cmbTmMode = New System.Windows.Forms.ComboBox
        Me.btnZmOut = New System.Windows.Forms.Button
        Me.btnRead = New System.Windows.Forms.Button
        Me.picLine1 = New System.Windows.Forms.PictureBox
        Me.picLine2 = New System.Windows.Forms.PictureBox
        Me.picLine3 = New System.Windows.Forms.PictureBox
        Me.picLine4 = New System.Windows.Forms.PictureBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblEFT = New System.Windows.Forms.Label
        Me.txtEFT = New System.Windows.Forms.TextBox
        Me.txtViewStart = New System.Windows.Forms.TextBox
        Me.txtViewEnd = New System.Windows.Forms.TextBox
        Me.btnEvent = New System.Windows.Forms.Button
        Me.lblEvDesc = New System.Windows.Forms.Label
        Me.picClose = New System.Windows.Forms.PictureBox
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.btnCopy = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblEFTime = New System.Windows.Forms.ToolStripStatusLabel
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLine1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLine2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLine3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLine4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picClose, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStatus.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(20, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Setup:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(37, 29)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "PV:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(37, 49)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(27, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "SP:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 69)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(49, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Output:"
        '
        'btnLp0
        '
        Me.btnLp0.BackColor = System.Drawing.Color.Red
        Me.btnLp0.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp0.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Red
        Me.btnLp0.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Red
        Me.btnLp0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp0.ForeColor = System.Drawing.Color.White
        Me.btnLp0.Location = New System.Drawing.Point(70, 4)
        Me.btnLp0.Name = "btnLp0"
        Me.btnLp0.Size = New System.Drawing.Size(70, 24)
        Me.btnLp0.TabIndex = 4
        Me.btnLp0.Text = "Button1"
        Me.btnLp0.UseVisualStyleBackColor = False
        '
        'txtPV0
        '
        Me.txtPV0.BackColor = System.Drawing.Color.OldLace
        Me.txtPV0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV0.Location = New System.Drawing.Point(84, 28)
        Me.txtPV0.Name = "txtPV0"
        Me.txtPV0.Size = New System.Drawing.Size(70, 20)
        Me.txtPV0.TabIndex = 5
        '
        'txtSP0
        '
        Me.txtSP0.BackColor = System.Drawing.Color.OldLace
        Me.txtSP0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP0.Location = New System.Drawing.Point(84, 47)
        Me.txtSP0.Name = "txtSP0"
        Me.txtSP0.Size = New System.Drawing.Size(70, 20)
        Me.txtSP0.TabIndex = 6
        '
        'txtOU0
        '
        Me.txtOU0.BackColor = System.Drawing.Color.OldLace
        Me.txtOU0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU0.Location = New System.Drawing.Point(84, 66)
        Me.txtOU0.Name = "txtOU0"
        Me.txtOU0.Size = New System.Drawing.Size(70, 20)
        Me.txtOU0.TabIndex = 7
        '
        'txtOU1
        '
        Me.txtOU1.BackColor = System.Drawing.Color.OldLace
        Me.txtOU1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU1.Location = New System.Drawing.Point(153, 66)
        Me.txtOU1.Name = "txtOU1"
        Me.txtOU1.Size = New System.Drawing.Size(70, 20)
        Me.txtOU1.TabIndex = 11
        '
        'txtSP1
        '
        Me.txtSP1.BackColor = System.Drawing.Color.OldLace
        Me.txtSP1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP1.Location = New System.Drawing.Point(153, 47)
        Me.txtSP1.Name = "txtSP1"
        Me.txtSP1.Size = New System.Drawing.Size(70, 20)
        Me.txtSP1.TabIndex = 10
        '
        'txtPV1
        '
        Me.txtPV1.BackColor = System.Drawing.Color.OldLace
        Me.txtPV1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV1.Location = New System.Drawing.Point(153, 28)
        Me.txtPV1.Name = "txtPV1"
        Me.txtPV1.Size = New System.Drawing.Size(70, 20)
        Me.txtPV1.TabIndex = 9
        '
        'btnLp1
        '
        Me.btnLp1.BackColor = System.Drawing.Color.MediumBlue
        Me.btnLp1.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.MediumBlue
        Me.btnLp1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.MediumBlue
        Me.btnLp1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp1.ForeColor = System.Drawing.Color.White
        Me.btnLp1.Location = New System.Drawing.Point(153, 4)
        Me.btnLp1.Name = "btnLp1"
        Me.btnLp1.Size = New System.Drawing.Size(70, 24)
        Me.btnLp1.TabIndex = 8
        Me.btnLp1.Text = "Button1"
        Me.btnLp1.UseVisualStyleBackColor = False
        '
        'txtOU3
        '
        Me.txtOU3.BackColor = System.Drawing.Color.OldLace
        Me.txtOU3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU3.Location = New System.Drawing.Point(298, 66)
        Me.txtOU3.Name = "txtOU3"
        Me.txtOU3.Size = New System.Drawing.Size(70, 20)
        Me.txtOU3.TabIndex = 19
        '
        'txtSP3
        '
        Me.txtSP3.BackColor = System.Drawing.Color.OldLace
        Me.txtSP3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP3.Location = New System.Drawing.Point(298, 47)
        Me.txtSP3.Name = "txtSP3"
        Me.txtSP3.Size = New System.Drawing.Size(70, 20)
        Me.txtSP3.TabIndex = 18
        '
        'txtPV3
        '
        Me.txtPV3.BackColor = System.Drawing.Color.OldLace
        Me.txtPV3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV3.Location = New System.Drawing.Point(298, 28)
        Me.txtPV3.Name = "txtPV3"
        Me.txtPV3.Size = New System.Drawing.Size(70, 20)
        Me.txtPV3.TabIndex = 17
        '
        'btnLp3
        '
        Me.btnLp3.BackColor = System.Drawing.Color.Green
        Me.btnLp3.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Green
        Me.btnLp3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Green
        Me.btnLp3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp3.ForeColor = System.Drawing.Color.White
        Me.btnLp3.Location = New System.Drawing.Point(298, 4)
        Me.btnLp3.Name = "btnLp3"
        Me.btnLp3.Size = New System.Drawing.Size(70, 24)
        Me.btnLp3.TabIndex = 16
        Me.btnLp3.Text = "Button2"
        Me.btnLp3.UseVisualStyleBackColor = False
        '
        'txtOU2
        '
        Me.txtOU2.BackColor = System.Drawing.Color.OldLace
        Me.txtOU2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU2.Location = New System.Drawing.Point(229, 66)
        Me.txtOU2.Name = "txtOU2"
        Me.txtOU2.Size = New System.Drawing.Size(70, 20)
        Me.txtOU2.TabIndex = 15
        '
        'txtSP2
        '
        Me.txtSP2.BackColor = System.Drawing.Color.OldLace
        Me.txtSP2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP2.Location = New System.Drawing.Point(229, 47)
        Me.txtSP2.Name = "txtSP2"
        Me.txtSP2.Size = New System.Drawing.Size(70, 20)
        Me.txtSP2.TabIndex = 14
        '
        'txtPV2
        '
        Me.txtPV2.BackColor = System.Drawing.Color.OldLace
        Me.txtPV2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV2.Location = New System.Drawing.Point(229, 28)
        Me.txtPV2.Name = "txtPV2"
        Me.txtPV2.Size = New System.Drawing.Size(70, 20)
        Me.txtPV2.TabIndex = 13
        '
        'btnLp2
        '
        Me.btnLp2.BackColor = System.Drawing.Color.Fuchsia
        Me.btnLp2.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp2.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Fuchsia
        Me.btnLp2.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Fuchsia
        Me.btnLp2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp2.ForeColor = System.Drawing.Color.White
        Me.btnLp2.Location = New System.Drawing.Point(229, 4)
        Me.btnLp2.Name = "btnLp2"
        Me.btnLp2.Size = New System.Drawing.Size(70, 24)
        Me.btnLp2.TabIndex = 12
        Me.btnLp2.Text = "Button1"
        Me.btnLp2.UseVisualStyleBackColor = False
        '
        'txtOU7
        '
        Me.txtOU7.BackColor = System.Drawing.Color.OldLace
        Me.txtOU7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU7.Location = New System.Drawing.Point(588, 66)
        Me.txtOU7.Name = "txtOU7"
        Me.txtOU7.Size = New System.Drawing.Size(70, 20)
        Me.txtOU7.TabIndex = 35
        '
        'txtSP7
        '
        Me.txtSP7.BackColor = System.Drawing.Color.OldLace
        Me.txtSP7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP7.Location = New System.Drawing.Point(588, 47)
        Me.txtSP7.Name = "txtSP7"
        Me.txtSP7.Size = New System.Drawing.Size(70, 20)
        Me.txtSP7.TabIndex = 34
        '
        'txtPV7
        '
        Me.txtPV7.BackColor = System.Drawing.Color.OldLace
        Me.txtPV7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV7.Location = New System.Drawing.Point(588, 28)
        Me.txtPV7.Name = "txtPV7"
        Me.txtPV7.Size = New System.Drawing.Size(70, 20)
        Me.txtPV7.TabIndex = 33
        '
        'btnLp7
        '
        Me.btnLp7.BackColor = System.Drawing.Color.DarkCyan
        Me.btnLp7.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.LimeGreen
        Me.btnLp7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LimeGreen
        Me.btnLp7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp7.ForeColor = System.Drawing.Color.White
        Me.btnLp7.Location = New System.Drawing.Point(588, 4)
        Me.btnLp7.Name = "btnLp7"
        Me.btnLp7.Size = New System.Drawing.Size(70, 24)
        Me.btnLp7.TabIndex = 32
        Me.btnLp7.Text = "Button4"
        Me.btnLp7.UseVisualStyleBackColor = False
        '
        'txtOU6
        '
        Me.txtOU6.BackColor = System.Drawing.Color.OldLace
        Me.txtOU6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU6.Location = New System.Drawing.Point(519, 66)
        Me.txtOU6.Name = "txtOU6"
        Me.txtOU6.Size = New System.Drawing.Size(70, 20)
        Me.txtOU6.TabIndex = 31
        '
        'txtSP6
        '
        Me.txtSP6.BackColor = System.Drawing.Color.OldLace
        Me.txtSP6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP6.Location = New System.Drawing.Point(519, 47)
        Me.txtSP6.Name = "txtSP6"
        Me.txtSP6.Size = New System.Drawing.Size(70, 20)
        Me.txtSP6.TabIndex = 30
        '
        'txtPV6
        '
        Me.txtPV6.BackColor = System.Drawing.Color.OldLace
        Me.txtPV6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV6.Location = New System.Drawing.Point(519, 28)
        Me.txtPV6.Name = "txtPV6"
        Me.txtPV6.Size = New System.Drawing.Size(70, 20)
        Me.txtPV6.TabIndex = 29
        '
        'btnLp6
        '
        Me.btnLp6.BackColor = System.Drawing.Color.DarkMagenta
        Me.btnLp6.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.DarkMagenta
        Me.btnLp6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.DarkMagenta
        Me.btnLp6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp6.ForeColor = System.Drawing.Color.White
        Me.btnLp6.Location = New System.Drawing.Point(519, 4)
        Me.btnLp6.Name = "btnLp6"
        Me.btnLp6.Size = New System.Drawing.Size(70, 24)
        Me.btnLp6.TabIndex = 28
        Me.btnLp6.Text = "Button1"
        Me.btnLp6.UseVisualStyleBackColor = False
        '
        'txtOU5
        '
        Me.txtOU5.BackColor = System.Drawing.Color.OldLace
        Me.txtOU5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU5.Location = New System.Drawing.Point(443, 66)
        Me.txtOU5.Name = "txtOU5"
        Me.txtOU5.Size = New System.Drawing.Size(70, 20)
        Me.txtOU5.TabIndex = 27
        '
        'txtSP5
        '
        Me.txtSP5.BackColor = System.Drawing.Color.OldLace
        Me.txtSP5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP5.Location = New System.Drawing.Point(443, 47)
        Me.txtSP5.Name = "txtSP5"
        Me.txtSP5.Size = New System.Drawing.Size(70, 20)
        Me.txtSP5.TabIndex = 26
        '
        'txtPV5
        '
        Me.txtPV5.BackColor = System.Drawing.Color.OldLace
        Me.txtPV5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV5.Location = New System.Drawing.Point(443, 28)
        Me.txtPV5.Name = "txtPV5"
        Me.txtPV5.Size = New System.Drawing.Size(70, 20)
        Me.txtPV5.TabIndex = 25
        '
        'btnLp5
        '
        Me.btnLp5.BackColor = System.Drawing.Color.MidnightBlue
        Me.btnLp5.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp5.FlatAppearance.MouseDownBackColor = System.Drawing.Color.SteelBlue
        Me.btnLp5.FlatAppearance.MouseOverBackColor = System.Drawing.Color.SteelBlue
        Me.btnLp5.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp5.ForeColor = System.Drawing.Color.White
        Me.btnLp5.Location = New System.Drawing.Point(443, 4)
        Me.btnLp5.Name = "btnLp5"
        Me.btnLp5.Size = New System.Drawing.Size(70, 24)
        Me.btnLp5.TabIndex = 24
        Me.btnLp5.Text = "Button6"
        Me.btnLp5.UseVisualStyleBackColor = False
        '
        'txtOU4
        '
        Me.txtOU4.BackColor = System.Drawing.Color.OldLace
        Me.txtOU4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOU4.Location = New System.Drawing.Point(374, 66)
        Me.txtOU4.Name = "txtOU4"
        Me.txtOU4.Size = New System.Drawing.Size(70, 20)
        Me.txtOU4.TabIndex = 23
        '
        'txtSP4
        '
        Me.txtSP4.BackColor = System.Drawing.Color.OldLace
        Me.txtSP4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSP4.Location = New System.Drawing.Point(374, 47)
        Me.txtSP4.Name = "txtSP4"
        Me.txtSP4.Size = New System.Drawing.Size(70, 20)
        Me.txtSP4.TabIndex = 22
        '
        'txtPV4
        '
        Me.txtPV4.BackColor = System.Drawing.Color.OldLace
        Me.txtPV4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPV4.Location = New System.Drawing.Point(374, 28)
        Me.txtPV4.Name = "txtPV4"
        Me.txtPV4.Size = New System.Drawing.Size(70, 20)
        Me.txtPV4.TabIndex = 21
        '
        'btnLp4
        '
        Me.btnLp4.BackColor = System.Drawing.Color.DarkRed
        Me.btnLp4.FlatAppearance.BorderColor = System.Drawing.Color.LightGray
        Me.btnLp4.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Orange
        Me.btnLp4.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Orange
        Me.btnLp4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLp4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLp4.ForeColor = System.Drawing.Color.White
        Me.btnLp4.Location = New System.Drawing.Point(374, 4)
        Me.btnLp4.Name = "btnLp4"
        Me.btnLp4.Size = New System.Drawing.Size(70, 24)
        Me.btnLp4.TabIndex = 20
        Me.btnLp4.Text = "Button1"
        Me.btnLp4.UseVisualStyleBackColor = False
        '
        'picGraph
        '
        Me.picGraph.BackColor = System.Drawing.Color.White
        Me.picGraph.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picGraph.Location = New System.Drawing.Point(86, 105)
        Me.picGraph.Name = "picGraph"
        Me.picGraph.Size = New System.Drawing.Size(470, 178)
        Me.picGraph.TabIndex = 36
        Me.picGraph.TabStop = False
        '
        'HScrollBar1
        '
        Me.HScrollBar1.LargeChange = 20
        Me.HScrollBar1.Location = New System.Drawing.Point(70, 426)
        Me.HScrollBar1.Maximum = 200
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(574, 19)
        Me.HScrollBar1.SmallChange = 2
        Me.HScrollBar1.TabIndex = 37
        '
        'lblTm0
        '
        Me.lblTm0.AutoSize = True
        Me.lblTm0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTm0.Location = New System.Drawing.Point(65, 412)
        Me.lblTm0.Name = "lblTm0"
        Me.lblTm0.Size = New System.Drawing.Size(39, 13)
        Me.lblTm0.TabIndex = 38
        Me.lblTm0.Text = "Label5"
        Me.lblTm0.Visible = False
        '
        'lblTm1
        '
        Me.lblTm1.AutoSize = True
        Me.lblTm1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTm1.Location = New System.Drawing.Point(201, 413)
        Me.lblTm1.Name = "lblTm1"
        Me.lblTm1.Size = New System.Drawing.Size(39, 13)
        Me.lblTm1.TabIndex = 39
        Me.lblTm1.Text = "Label5"
        Me.lblTm1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTm2
        '
        Me.lblTm2.AutoSize = True
        Me.lblTm2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTm2.Location = New System.Drawing.Point(339, 413)
        Me.lblTm2.Name = "lblTm2"
        Me.lblTm2.Size = New System.Drawing.Size(39, 13)
        Me.lblTm2.TabIndex = 40
        Me.lblTm2.Text = "Label5"
        Me.lblTm2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTm3
        '
        Me.lblTm3.AutoSize = True
        Me.lblTm3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTm3.Location = New System.Drawing.Point(466, 413)
        Me.lblTm3.Name = "lblTm3"
        Me.lblTm3.Size = New System.Drawing.Size(39, 13)
        Me.lblTm3.TabIndex = 41
        Me.lblTm3.Text = "Label5"
        Me.lblTm3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'lblTm4
        '
        Me.lblTm4.AutoSize = True
        Me.lblTm4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTm4.Location = New System.Drawing.Point(588, 412)
        Me.lblTm4.Name = "lblTm4"
        Me.lblTm4.Size = New System.Drawing.Size(39, 13)
        Me.lblTm4.TabIndex = 42
        Me.lblTm4.Text = "Label5"
        Me.lblTm4.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblTm4.Visible = False
        '
        'btnSingle
        '
        Me.btnSingle.BackColor = System.Drawing.Color.MediumBlue
        Me.btnSingle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSingle.ForeColor = System.Drawing.Color.White
        Me.btnSingle.Location = New System.Drawing.Point(15, 454)
        Me.btnSingle.Name = "btnSingle"
        Me.btnSingle.Size = New System.Drawing.Size(71, 22)
        Me.btnSingle.TabIndex = 43
        Me.btnSingle.Text = "Single"
        Me.btnSingle.UseVisualStyleBackColor = False
        '
        'btnSummary
        '
        Me.btnSummary.BackColor = System.Drawing.Color.MediumBlue
        Me.btnSummary.ForeColor = System.Drawing.Color.White
        Me.btnSummary.Location = New System.Drawing.Point(92, 454)
        Me.btnSummary.Name = "btnSummary"
        Me.btnSummary.Size = New System.Drawing.Size(74, 22)
        Me.btnSummary.TabIndex = 44
        Me.btnSummary.Text = "Summary"
        Me.btnSummary.UseVisualStyleBackColor = False
        '
        'lblSpan
        '
        Me.lblSpan.AutoSize = True
        Me.lblSpan.Location = New System.Drawing.Point(172, 459)
        Me.lblSpan.Name = "lblSpan"
        Me.lblSpan.Size = New System.Drawing.Size(40, 13)
        Me.lblSpan.TabIndex = 45
        Me.lblSpan.Text = "Span:"
        Me.lblSpan.Visible = False
        '
        'btnZoom
        '
        Me.btnZoom.BackColor = System.Drawing.Color.MediumBlue
        Me.btnZoom.ForeColor = System.Drawing.Color.White
        Me.btnZoom.Location = New System.Drawing.Point(374, 454)
        Me.btnZoom.Name = "btnZoom"
        Me.btnZoom.Size = New System.Drawing.Size(78, 22)
        Me.btnZoom.TabIndex = 46
        Me.btnZoom.Text = "Zoom"
        Me.btnZoom.UseVisualStyleBackColor = False
        '
        'cmbSpan
        '
        Me.cmbSpan.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbSpan.FormattingEnabled = True
        Me.cmbSpan.Items.AddRange(New Object() {"1", "2", "4", "8", "16", "24", "48", "72", "96", "168", "336"})
        Me.cmbSpan.Location = New System.Drawing.Point(208, 454)
        Me.cmbSpan.Name = "cmbSpan"
        Me.cmbSpan.Size = New System.Drawing.Size(60, 21)
        Me.cmbSpan.TabIndex = 47
        Me.cmbSpan.Visible = False
        '
        'cmbTmMode
        '
        Me.cmbTmMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTmMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTmMode.FormattingEnabled = True
        Me.cmbTmMode.Items.AddRange(New Object() {"HH:MM", "Dec Hrs"})
        Me.cmbTmMode.Location = New System.Drawing.Point(606, 364)
        Me.cmbTmMode.Name = "cmbTmMode"
        Me.cmbTmMode.Size = New System.Drawing.Size(70, 21)
        Me.cmbTmMode.TabIndex = 48
        Me.cmbTmMode.Visible = False
        '
        'btnZmOut
        '
        Me.btnZmOut.BackColor = System.Drawing.Color.MediumBlue
        Me.btnZmOut.ForeColor = System.Drawing.Color.White
        Me.btnZmOut.Location = New System.Drawing.Point(458, 454)
        Me.btnZmOut.Name = "btnZmOut"
        Me.btnZmOut.Size = New System.Drawing.Size(72, 22)
        Me.btnZmOut.TabIndex = 49
        Me.btnZmOut.Text = "Zoom Out"
        Me.btnZmOut.UseVisualStyleBackColor = False
        Me.btnZmOut.Visible = False
        '
        'btnRead
        '
        Me.btnRead.BackColor = System.Drawing.Color.MediumBlue
        Me.btnRead.FlatAppearance.BorderColor = System.Drawing.Color.MediumBlue
        Me.btnRead.FlatAppearance.BorderSize = 0
        Me.btnRead.ForeColor = System.Drawing.Color.White
        Me.btnRead.Location = New System.Drawing.Point(547, 454)
        Me.btnRead.Name = "btnRead"
        Me.btnRead.Size = New System.Drawing.Size(76, 22)
        Me.btnRead.TabIndex = 50
        Me.btnRead.Text = "Read"
        Me.btnRead.UseVisualStyleBackColor = False
        '
        'picLine1
        '
        Me.picLine1.BackColor = System.Drawing.Color.Black
        Me.picLine1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picLine1.Location = New System.Drawing.Point(128, 177)
        Me.picLine1.Name = "picLine1"
        Me.picLine1.Size = New System.Drawing.Size(1, 88)
        Me.picLine1.TabIndex = 52
        Me.picLine1.TabStop = False
        Me.picLine1.Visible = False
        '
        'picLine2
        '
        Me.picLine2.BackColor = System.Drawing.Color.Black
        Me.picLine2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picLine2.Location = New System.Drawing.Point(175, 177)
        Me.picLine2.Name = "picLine2"
        Me.picLine2.Size = New System.Drawing.Size(1, 88)
        Me.picLine2.TabIndex = 53
        Me.picLine2.TabStop = False
        Me.picLine2.Visible = False
        '
        'picLine3
        '
        Me.picLine3.BackColor = System.Drawing.Color.Black
        Me.picLine3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picLine3.Location = New System.Drawing.Point(222, 177)
        Me.picLine3.Name = "picLine3"
        Me.picLine3.Size = New System.Drawing.Size(1, 88)
        Me.picLine3.TabIndex = 54
        Me.picLine3.TabStop = False
        Me.picLine3.Visible = False
        '
        'picLine4
        '
        Me.picLine4.BackColor = System.Drawing.Color.Black
        Me.picLine4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picLine4.Location = New System.Drawing.Point(274, 177)
        Me.picLine4.Name = "picLine4"
        Me.picLine4.Size = New System.Drawing.Size(1, 88)
        Me.picLine4.TabIndex = 55
        Me.picLine4.TabStop = False
        Me.picLine4.Visible = False
        '
        'lblEFT
        '
        Me.lblEFT.AutoSize = True
        Me.lblEFT.BackColor = System.Drawing.Color.White
        Me.lblEFT.Location = New System.Drawing.Point(260, 429)
        Me.lblEFT.MinimumSize = New System.Drawing.Size(0, 19)
        Me.lblEFT.Name = "lblEFT"
        Me.lblEFT.Size = New System.Drawing.Size(68, 19)
        Me.lblEFT.TabIndex = 56
        Me.lblEFT.Text = "Read EFT:"
        Me.lblEFT.Visible = False
        '
        'txtEFT
        '
        Me.txtEFT.BackColor = System.Drawing.Color.White
        Me.txtEFT.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtEFT.Location = New System.Drawing.Point(328, 429)
        Me.txtEFT.MinimumSize = New System.Drawing.Size(0, 19)
        Me.txtEFT.Name = "txtEFT"
        Me.txtEFT.ReadOnly = True
        Me.txtEFT.Size = New System.Drawing.Size(64, 13)
        Me.txtEFT.TabIndex = 57
        Me.txtEFT.Visible = False
        '
        'txtViewStart
        '
        Me.txtViewStart.BackColor = System.Drawing.Color.White
        Me.txtViewStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtViewStart.Location = New System.Drawing.Point(68, 409)
        Me.txtViewStart.Multiline = True
        Me.txtViewStart.Name = "txtViewStart"
        Me.txtViewStart.Size = New System.Drawing.Size(41, 17)
        Me.txtViewStart.TabIndex = 58
        Me.txtViewStart.Text = "00:00"
        '
        'txtViewEnd
        '
        Me.txtViewEnd.BackColor = System.Drawing.Color.White
        Me.txtViewEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtViewEnd.Location = New System.Drawing.Point(591, 408)
        Me.txtViewEnd.Multiline = True
        Me.txtViewEnd.Name = "txtViewEnd"
        Me.txtViewEnd.Size = New System.Drawing.Size(40, 17)
        Me.txtViewEnd.TabIndex = 59
        Me.txtViewEnd.Text = "00:00"
        Me.txtViewEnd.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'btnEvent
        '
        Me.btnEvent.BackColor = System.Drawing.Color.MediumBlue
        Me.btnEvent.ForeColor = System.Drawing.Color.White
        Me.btnEvent.Location = New System.Drawing.Point(286, 454)
        Me.btnEvent.Name = "btnEvent"
        Me.btnEvent.Size = New System.Drawing.Size(78, 22)
        Me.btnEvent.TabIndex = 64
        Me.btnEvent.Text = "Add Event"
        Me.btnEvent.UseVisualStyleBackColor = False
        '
        'lblEvDesc
        '
        Me.lblEvDesc.AutoSize = True
        Me.lblEvDesc.BackColor = System.Drawing.Color.White
        Me.lblEvDesc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEvDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEvDesc.Location = New System.Drawing.Point(582, 147)
        Me.lblEvDesc.MaximumSize = New System.Drawing.Size(200, 2)
        Me.lblEvDesc.MinimumSize = New System.Drawing.Size(2, 30)
        Me.lblEvDesc.Name = "lblEvDesc"
        Me.lblEvDesc.Size = New System.Drawing.Size(2, 30)
        Me.lblEvDesc.TabIndex = 65
        Me.lblEvDesc.Visible = False
        '
        'picClose
        '
        Me.picClose.Image = CType(resources.GetObject("picClose.Image"), System.Drawing.Image)
        Me.picClose.Location = New System.Drawing.Point(15, 315)
        Me.picClose.Name = "picClose"
        Me.picClose.Size = New System.Drawing.Size(30, 17)
        Me.picClose.TabIndex = 66
        Me.picClose.TabStop = False
        Me.picClose.Visible = False
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.btnCopy)
        Me.pnlStatus.Controls.Add(Me.btnPrint)
        Me.pnlStatus.Controls.Add(Me.btnClose)
        Me.pnlStatus.Controls.Add(Me.StatusStrip1)
        Me.pnlStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStatus.Location = New System.Drawing.Point(0, 484)
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(688, 22)
        Me.pnlStatus.TabIndex = 67
        '
        'btnCopy
        '
        Me.btnCopy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(309, 1)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(70, 21)
        Me.btnCopy.TabIndex = 65
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.Image = CType(resources.GetObject("btnPrint.Image"), System.Drawing.Image)
        Me.btnPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrint.Location = New System.Drawing.Point(411, 1)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(70, 21)
        Me.btnPrint.TabIndex = 64
        Me.btnPrint.Text = "Print"
        Me.btnPrint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(519, 1)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(110, 21)
        Me.btnClose.TabIndex = 62
        Me.btnClose.Text = "Save and Close"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblEFTime})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(688, 22)
        Me.StatusStrip1.TabIndex = 61
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblEFTime
        '
        Me.lblEFTime.Name = "lblEFTime"
        Me.lblEFTime.Size = New System.Drawing.Size(29, 17)
        Me.lblEFTime.Text = "EFT:"
        '
        'frmTrend
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(688, 506)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.picClose)
        Me.Controls.Add(Me.lblEvDesc)
        Me.Controls.Add(Me.btnEvent)
        Me.Controls.Add(Me.cmbTmMode)
        Me.Controls.Add(Me.txtViewEnd)
        Me.Controls.Add(Me.txtViewStart)
        Me.Controls.Add(Me.txtEFT)
        Me.Controls.Add(Me.lblEFT)
        Me.Controls.Add(Me.picLine4)
        Me.Controls.Add(Me.picLine3)
        Me.Controls.Add(Me.picLine2)
        Me.Controls.Add(Me.picLine1)
        Me.Controls.Add(Me.btnRead)
        Me.Controls.Add(Me.btnZmOut)
        Me.Controls.Add(Me.cmbSpan)
        Me.Controls.Add(Me.btnZoom)
        Me.Controls.Add(Me.lblSpan)
        Me.Controls.Add(Me.btnSummary)
        Me.Controls.Add(Me.btnSingle)
        Me.Controls.Add(Me.lblTm4)
        Me.Controls.Add(Me.lblTm3)
        Me.Controls.Add(Me.lblTm2)
        Me.Controls.Add(Me.lblTm1)
        Me.Controls.Add(Me.lblTm0)
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.picGraph)
        Me.Controls.Add(Me.txtOU7)
        Me.Controls.Add(Me.txtSP7)
        Me.Controls.Add(Me.txtPV7)
        Me.Controls.Add(Me.btnLp7)
        Me.Controls.Add(Me.txtOU6)
        Me.Controls.Add(Me.txtSP6)
        Me.Controls.Add(Me.txtPV6)
        Me.Controls.Add(Me.btnLp6)
        Me.Controls.Add(Me.txtOU5)
        Me.Controls.Add(Me.txtSP5)
        Me.Controls.Add(Me.txtPV5)
        Me.Controls.Add(Me.btnLp5)
        Me.Controls.Add(Me.txtOU4)
        Me.Controls.Add(Me.txtSP4)
        Me.Controls.Add(Me.txtPV4)
        Me.Controls.Add(Me.btnLp4)
        Me.Controls.Add(Me.txtOU3)
        Me.Controls.Add(Me.txtSP3)
        Me.Controls.Add(Me.txtPV3)
        Me.Controls.Add(Me.btnLp3)
        Me.Controls.Add(Me.txtOU2)
        Me.Controls.Add(Me.txtSP2)
        Me.Controls.Add(Me.txtPV2)
        Me.Controls.Add(Me.btnLp2)
        Me.Controls.Add(Me.txtOU1)
        Me.Controls.Add(Me.txtSP1)
        Me.Controls.Add(Me.txtPV1)
        Me.Controls.Add(Me.btnLp1)
        Me.Controls.Add(Me.txtOU0)
        Me.Controls.Add(Me.txtSP0)
        Me.Controls.Add(Me.txtPV0)
        Me.Controls.Add(Me.btnLp0)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(480, 320)
        Me.Name = "frmTrend"
        Me.Text = "MellaVia Trend View"
        CType(Me.picGraph, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLine1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLine2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLine3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLine4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picClose, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlStatus.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

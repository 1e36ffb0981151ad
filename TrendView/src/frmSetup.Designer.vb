<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetup))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optOU = New System.Windows.Forms.RadioButton
        Me.optSP = New System.Windows.Forms.RadioButton
        Me.optPV = New System.Windows.Forms.RadioButton
        Me.cmbLoops = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtMin = New System.Windows.Forms.TextBox
        Me.txtMax = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbFormat = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.cmbColor = New System.Windows.Forms.ComboBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(178, 304)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(70, 22)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(93, 304)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 22)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optOU)
        Me.GroupBox1.Controls.Add(Me.optSP)
        Me.GroupBox1.Controls.Add(Me.optPV)
        Me.GroupBox1.Controls.Add(Me.cmbLoops)
        Me.GroupBox1.Location = New System.Drawing.Point(22, 33)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(243, 87)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Loop"
        '
        'optOU
        '
        Me.optOU.AutoSize = True
        Me.optOU.Location = New System.Drawing.Point(169, 62)
        Me.optOU.Name = "optOU"
        Me.optOU.Size = New System.Drawing.Size(57, 17)
        Me.optOU.TabIndex = 3
        Me.optOU.TabStop = True
        Me.optOU.Text = "Output"
        Me.optOU.UseVisualStyleBackColor = True
        '
        'optSP
        '
        Me.optSP.AutoSize = True
        Me.optSP.Location = New System.Drawing.Point(102, 62)
        Me.optSP.Name = "optSP"
        Me.optSP.Size = New System.Drawing.Size(39, 17)
        Me.optSP.TabIndex = 2
        Me.optSP.TabStop = True
        Me.optSP.Text = "SP"
        Me.optSP.UseVisualStyleBackColor = True
        '
        'optPV
        '
        Me.optPV.AutoSize = True
        Me.optPV.Location = New System.Drawing.Point(25, 62)
        Me.optPV.Name = "optPV"
        Me.optPV.Size = New System.Drawing.Size(39, 17)
        Me.optPV.TabIndex = 1
        Me.optPV.TabStop = True
        Me.optPV.Text = "PV"
        Me.optPV.UseVisualStyleBackColor = True
        '
        'cmbLoops
        '
        Me.cmbLoops.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLoops.FormattingEnabled = True
        Me.cmbLoops.Location = New System.Drawing.Point(25, 28)
        Me.cmbLoops.Name = "cmbLoops"
        Me.cmbLoops.Size = New System.Drawing.Size(186, 21)
        Me.cmbLoops.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(26, 149)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(113, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Minimum Graph Value:"
        '
        'txtMin
        '
        Me.txtMin.Location = New System.Drawing.Point(158, 146)
        Me.txtMin.Name = "txtMin"
        Me.txtMin.Size = New System.Drawing.Size(75, 20)
        Me.txtMin.TabIndex = 4
        '
        'txtMax
        '
        Me.txtMax.Location = New System.Drawing.Point(158, 174)
        Me.txtMax.Name = "txtMax"
        Me.txtMax.Size = New System.Drawing.Size(75, 20)
        Me.txtMax.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 177)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Maximum Graph Value:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(26, 203)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Display Format:"
        '
        'cmbFormat
        '
        Me.cmbFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFormat.FormattingEnabled = True
        Me.cmbFormat.Items.AddRange(New Object() {"0", "0.0", "0.00", "0.000"})
        Me.cmbFormat.Location = New System.Drawing.Point(158, 200)
        Me.cmbFormat.Name = "cmbFormat"
        Me.cmbFormat.Size = New System.Drawing.Size(75, 21)
        Me.cmbFormat.TabIndex = 8
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(26, 231)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Display Color:"
        '
        'cmbColor
        '
        Me.cmbColor.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbColor.FormattingEnabled = True
        Me.cmbColor.Items.AddRange(New Object() {"Black", "Brown", "Orange", "Crimson", "DeepPink", "Red", "Maroon", "DarkRed", "LimeGreen", "Green", "DarkGreen", "SteelBlue", "DarkSlateBlue", "MediumBlue", "MidnightBlue", "Navy", "Fuchsia", "Indigo", "Purple", "DarkOrchid", "DarkViolet", "DarkMagenta", "DarkCyan", "Teal"})
        Me.cmbColor.Location = New System.Drawing.Point(104, 227)
        Me.cmbColor.Name = "cmbColor"
        Me.cmbColor.Size = New System.Drawing.Size(129, 21)
        Me.cmbColor.TabIndex = 10
        '
        'frmSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(285, 345)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmbColor)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.cmbFormat)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtMax)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMin)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSetup"
        Me.Text = "Setup Trend Parameters"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optOU As System.Windows.Forms.RadioButton
    Friend WithEvents optSP As System.Windows.Forms.RadioButton
    Friend WithEvents optPV As System.Windows.Forms.RadioButton
    Friend WithEvents cmbLoops As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtMin As System.Windows.Forms.TextBox
    Friend WithEvents txtMax As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbFormat As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Public WithEvents cmbColor As System.Windows.Forms.ComboBox
End Class

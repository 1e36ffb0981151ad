<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTimepro
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTimepro))
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.dgvProfile = New System.Windows.Forms.DataGridView
        Me.colEFT = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.colAction = New System.Windows.Forms.DataGridViewComboBoxColumn
        Me.colDecHrs = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Label1 = New System.Windows.Forms.Label
        Me.picPre = New System.Windows.Forms.PictureBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblStEFT = New System.Windows.Forms.Label
        Me.lblEndEFT = New System.Windows.Forms.Label
        Me.lblMidEFT = New System.Windows.Forms.Label
        Me.lblTopVal = New System.Windows.Forms.Label
        Me.lblBotVal = New System.Windows.Forms.Label
        Me.lbl20 = New System.Windows.Forms.Label
        Me.lbl40 = New System.Windows.Forms.Label
        Me.lbl60 = New System.Windows.Forms.Label
        Me.lbl80 = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lblEFT = New System.Windows.Forms.Label
        Me.btnDelete = New System.Windows.Forms.Button
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.dgvProfile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPre, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(496, 372)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 29)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.BackColor = System.Drawing.Color.White
        Me.OK_Button.Image = CType(resources.GetObject("OK_Button.Image"), System.Drawing.Image)
        Me.OK_Button.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Save"
        Me.OK_Button.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.OK_Button.UseVisualStyleBackColor = False
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.BackColor = System.Drawing.Color.White
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'dgvProfile
        '
        Me.dgvProfile.BackgroundColor = System.Drawing.Color.AliceBlue
        Me.dgvProfile.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.Aquamarine
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvProfile.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.dgvProfile.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvProfile.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colEFT, Me.colValue, Me.colAction, Me.colDecHrs})
        Me.dgvProfile.Location = New System.Drawing.Point(12, 41)
        Me.dgvProfile.Name = "dgvProfile"
        Me.dgvProfile.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        Me.dgvProfile.RowHeadersWidth = 20
        Me.dgvProfile.Size = New System.Drawing.Size(219, 306)
        Me.dgvProfile.TabIndex = 1
        '
        'colEFT
        '
        Me.colEFT.HeaderText = "EFT (hh:mm)"
        Me.colEFT.Name = "colEFT"
        Me.colEFT.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colEFT.Width = 60
        '
        'colValue
        '
        Me.colValue.HeaderText = "Value"
        Me.colValue.Name = "colValue"
        Me.colValue.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colValue.Width = 60
        '
        'colAction
        '
        Me.colAction.HeaderText = "Action"
        Me.colAction.Items.AddRange(New Object() {"Step", "Ramp"})
        Me.colAction.Name = "colAction"
        Me.colAction.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colAction.Width = 60
        '
        'colDecHrs
        '
        Me.colDecHrs.HeaderText = "DecHrs"
        Me.colDecHrs.Name = "colDecHrs"
        Me.colDecHrs.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Time Profile Sequence:"
        '
        'picPre
        '
        Me.picPre.BackColor = System.Drawing.Color.PowderBlue
        Me.picPre.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picPre.Location = New System.Drawing.Point(291, 40)
        Me.picPre.Name = "picPre"
        Me.picPre.Size = New System.Drawing.Size(351, 306)
        Me.picPre.TabIndex = 3
        Me.picPre.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(288, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(106, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Time Profile Preview:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(442, 362)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "EFT Hours"
        '
        'lblStEFT
        '
        Me.lblStEFT.AutoSize = True
        Me.lblStEFT.Location = New System.Drawing.Point(288, 349)
        Me.lblStEFT.Name = "lblStEFT"
        Me.lblStEFT.Size = New System.Drawing.Size(28, 13)
        Me.lblStEFT.TabIndex = 6
        Me.lblStEFT.Text = "0:00"
        '
        'lblEndEFT
        '
        Me.lblEndEFT.AutoSize = True
        Me.lblEndEFT.Location = New System.Drawing.Point(624, 349)
        Me.lblEndEFT.Name = "lblEndEFT"
        Me.lblEndEFT.Size = New System.Drawing.Size(28, 13)
        Me.lblEndEFT.TabIndex = 7
        Me.lblEndEFT.Text = "2:00"
        '
        'lblMidEFT
        '
        Me.lblMidEFT.AutoSize = True
        Me.lblMidEFT.Location = New System.Drawing.Point(456, 349)
        Me.lblMidEFT.Name = "lblMidEFT"
        Me.lblMidEFT.Size = New System.Drawing.Size(28, 13)
        Me.lblMidEFT.TabIndex = 8
        Me.lblMidEFT.Text = "1:00"
        '
        'lblTopVal
        '
        Me.lblTopVal.AutoSize = True
        Me.lblTopVal.Location = New System.Drawing.Point(244, 36)
        Me.lblTopVal.Name = "lblTopVal"
        Me.lblTopVal.Size = New System.Drawing.Size(34, 13)
        Me.lblTopVal.TabIndex = 9
        Me.lblTopVal.Text = "100.0"
        '
        'lblBotVal
        '
        Me.lblBotVal.AutoSize = True
        Me.lblBotVal.Location = New System.Drawing.Point(244, 336)
        Me.lblBotVal.Name = "lblBotVal"
        Me.lblBotVal.Size = New System.Drawing.Size(22, 13)
        Me.lblBotVal.TabIndex = 10
        Me.lblBotVal.Text = "0.0"
        '
        'lbl20
        '
        Me.lbl20.AutoSize = True
        Me.lbl20.Location = New System.Drawing.Point(244, 276)
        Me.lbl20.Name = "lbl20"
        Me.lbl20.Size = New System.Drawing.Size(28, 13)
        Me.lbl20.TabIndex = 11
        Me.lbl20.Text = "20.0"
        '
        'lbl40
        '
        Me.lbl40.AutoSize = True
        Me.lbl40.Location = New System.Drawing.Point(242, 216)
        Me.lbl40.Name = "lbl40"
        Me.lbl40.Size = New System.Drawing.Size(28, 13)
        Me.lbl40.TabIndex = 12
        Me.lbl40.Text = "40.0"
        '
        'lbl60
        '
        Me.lbl60.AutoSize = True
        Me.lbl60.Location = New System.Drawing.Point(242, 156)
        Me.lbl60.Name = "lbl60"
        Me.lbl60.Size = New System.Drawing.Size(28, 13)
        Me.lbl60.TabIndex = 13
        Me.lbl60.Text = "60.0"
        '
        'lbl80
        '
        Me.lbl80.AutoSize = True
        Me.lbl80.Location = New System.Drawing.Point(242, 96)
        Me.lbl80.Name = "lbl80"
        Me.lbl80.Size = New System.Drawing.Size(28, 13)
        Me.lbl80.TabIndex = 14
        Me.lbl80.Text = "80.0"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'lblEFT
        '
        Me.lblEFT.AutoSize = True
        Me.lblEFT.Location = New System.Drawing.Point(27, 380)
        Me.lblEFT.Name = "lblEFT"
        Me.lblEFT.Size = New System.Drawing.Size(30, 13)
        Me.lblEFT.TabIndex = 15
        Me.lblEFT.Text = "EFT:"
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(155, 375)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(76, 23)
        Me.btnDelete.TabIndex = 16
        Me.btnDelete.Text = "Delete Row"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'frmTimepro
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.AliceBlue
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(654, 413)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.lblEFT)
        Me.Controls.Add(Me.lbl80)
        Me.Controls.Add(Me.lbl60)
        Me.Controls.Add(Me.lbl40)
        Me.Controls.Add(Me.lbl20)
        Me.Controls.Add(Me.lblBotVal)
        Me.Controls.Add(Me.lblTopVal)
        Me.Controls.Add(Me.lblMidEFT)
        Me.Controls.Add(Me.lblEndEFT)
        Me.Controls.Add(Me.lblStEFT)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.picPre)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgvProfile)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTimepro"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "MellaVia Time Profile Editor"
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.dgvProfile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPre, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents dgvProfile As System.Windows.Forms.DataGridView
    Friend WithEvents colEFT As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colAction As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents colDecHrs As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents picPre As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblStEFT As System.Windows.Forms.Label
    Friend WithEvents lblEndEFT As System.Windows.Forms.Label
    Friend WithEvents lblMidEFT As System.Windows.Forms.Label
    Friend WithEvents lblTopVal As System.Windows.Forms.Label
    Friend WithEvents lblBotVal As System.Windows.Forms.Label
    Friend WithEvents lbl20 As System.Windows.Forms.Label
    Friend WithEvents lbl40 As System.Windows.Forms.Label
    Friend WithEvents lbl60 As System.Windows.Forms.Label
    Friend WithEvents lbl80 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents lblEFT As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button
End Class

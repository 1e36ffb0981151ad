<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelLoops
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelLoops))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.btnRmvAll = New System.Windows.Forms.Button
        Me.btnAddNBS = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.tvOPC = New System.Windows.Forms.TreeView
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btnAddItems = New System.Windows.Forms.Button
        Me.txtOU = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtMD = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtUN = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtSP = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtPV = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtLpName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.dgvLoops = New System.Windows.Forms.DataGridView
        Me.Label7 = New System.Windows.Forms.Label
        Me.pnlStatus = New System.Windows.Forms.Panel
        Me.btnCls = New System.Windows.Forms.Button
        Me.btnPrt = New System.Windows.Forms.Button
        Me.btnCpy = New System.Windows.Forms.Button
        Me.btnAsEq = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblEFT = New System.Windows.Forms.ToolStripStatusLabel
        Me.btnAsgnEq = New System.Windows.Forms.Button
        Me.btnCopy = New System.Windows.Forms.Button
        Me.btnPrint = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.dgvLoops, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlStatus.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 500
        '
        'btnRmvAll
        '
        Me.btnRmvAll.Location = New System.Drawing.Point(233, 378)
        Me.btnRmvAll.Name = "btnRmvAll"
        Me.btnRmvAll.Size = New System.Drawing.Size(94, 24)
        Me.btnRmvAll.TabIndex = 6
        Me.btnRmvAll.Text = "Remove All"
        Me.btnRmvAll.UseVisualStyleBackColor = True
        '
        'btnAddNBS
        '
        Me.btnAddNBS.Location = New System.Drawing.Point(233, 270)
        Me.btnAddNBS.Name = "btnAddNBS"
        Me.btnAddNBS.Size = New System.Drawing.Size(94, 24)
        Me.btnAddNBS.TabIndex = 7
        Me.btnAddNBS.Text = "Add >"
        Me.btnAddNBS.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(233, 348)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(94, 24)
        Me.btnRemove.TabIndex = 8
        Me.btnRemove.Text = "< Remove"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.White
        Me.GroupBox1.Controls.Add(Me.tvOPC)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.ForeColor = System.Drawing.Color.Black
        Me.GroupBox1.Location = New System.Drawing.Point(3, 25)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(210, 377)
        Me.GroupBox1.TabIndex = 9
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "OPC Servers"
        '
        'tvOPC
        '
        Me.tvOPC.BackColor = System.Drawing.Color.White
        Me.tvOPC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvOPC.Location = New System.Drawing.Point(6, 19)
        Me.tvOPC.Name = "tvOPC"
        Me.tvOPC.Size = New System.Drawing.Size(198, 352)
        Me.tvOPC.TabIndex = 2
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnAddItems)
        Me.GroupBox2.Controls.Add(Me.txtOU)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txtMD)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtUN)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.txtSP)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtPV)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.txtLpName)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.ForeColor = System.Drawing.Color.Black
        Me.GroupBox2.Location = New System.Drawing.Point(216, 25)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(125, 317)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Loop Items"
        '
        'btnAddItems
        '
        Me.btnAddItems.Location = New System.Drawing.Point(17, 280)
        Me.btnAddItems.Name = "btnAddItems"
        Me.btnAddItems.Size = New System.Drawing.Size(94, 24)
        Me.btnAddItems.TabIndex = 12
        Me.btnAddItems.Text = "Add >"
        Me.btnAddItems.UseVisualStyleBackColor = True
        '
        'txtOU
        '
        Me.txtOU.AllowDrop = True
        Me.txtOU.Location = New System.Drawing.Point(17, 165)
        Me.txtOU.Name = "txtOU"
        Me.txtOU.Size = New System.Drawing.Size(96, 20)
        Me.txtOU.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(7, 149)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "OU Item:"
        '
        'txtMD
        '
        Me.txtMD.AllowDrop = True
        Me.txtMD.Location = New System.Drawing.Point(17, 245)
        Me.txtMD.Name = "txtMD"
        Me.txtMD.Size = New System.Drawing.Size(96, 20)
        Me.txtMD.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 229)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Mode Item:"
        '
        'txtUN
        '
        Me.txtUN.AllowDrop = True
        Me.txtUN.Location = New System.Drawing.Point(17, 204)
        Me.txtUN.Name = "txtUN"
        Me.txtUN.Size = New System.Drawing.Size(96, 20)
        Me.txtUN.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(7, 188)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Units Item:"
        '
        'txtSP
        '
        Me.txtSP.AllowDrop = True
        Me.txtSP.Location = New System.Drawing.Point(17, 126)
        Me.txtSP.Name = "txtSP"
        Me.txtSP.Size = New System.Drawing.Size(96, 20)
        Me.txtSP.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(7, 110)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "SP Item:"
        '
        'txtPV
        '
        Me.txtPV.AllowDrop = True
        Me.txtPV.Location = New System.Drawing.Point(17, 85)
        Me.txtPV.Name = "txtPV"
        Me.txtPV.Size = New System.Drawing.Size(96, 20)
        Me.txtPV.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(47, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "PV Item:"
        '
        'txtLpName
        '
        Me.txtLpName.AllowDrop = True
        Me.txtLpName.Location = New System.Drawing.Point(17, 42)
        Me.txtLpName.Name = "txtLpName"
        Me.txtLpName.Size = New System.Drawing.Size(96, 20)
        Me.txtLpName.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.White
        Me.GroupBox3.Controls.Add(Me.dgvLoops)
        Me.GroupBox3.ForeColor = System.Drawing.Color.Black
        Me.GroupBox3.Location = New System.Drawing.Point(344, 25)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(440, 377)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Loops"
        '
        'dgvLoops
        '
        Me.dgvLoops.AllowDrop = True
        Me.dgvLoops.BackgroundColor = System.Drawing.Color.White
        Me.dgvLoops.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgvLoops.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvLoops.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dgvLoops.Location = New System.Drawing.Point(4, 19)
        Me.dgvLoops.Name = "dgvLoops"
        Me.dgvLoops.RowHeadersVisible = False
        Me.dgvLoops.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvLoops.Size = New System.Drawing.Size(432, 352)
        Me.dgvLoops.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(153, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(452, 14)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Add new loops by dragging and droping OPC Items or selecting and Clicking Add"
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.btnCls)
        Me.pnlStatus.Controls.Add(Me.btnPrt)
        Me.pnlStatus.Controls.Add(Me.btnCpy)
        Me.pnlStatus.Controls.Add(Me.btnAsEq)
        Me.pnlStatus.Controls.Add(Me.StatusStrip1)
        Me.pnlStatus.Controls.Add(Me.btnAsgnEq)
        Me.pnlStatus.Controls.Add(Me.btnCopy)
        Me.pnlStatus.Controls.Add(Me.btnPrint)
        Me.pnlStatus.Controls.Add(Me.btnClose)
        Me.pnlStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStatus.Location = New System.Drawing.Point(0, 451)
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(788, 22)
        Me.pnlStatus.TabIndex = 14
        '
        'btnCls
        '
        Me.btnCls.Image = CType(resources.GetObject("btnCls.Image"), System.Drawing.Image)
        Me.btnCls.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCls.Location = New System.Drawing.Point(608, 1)
        Me.btnCls.Name = "btnCls"
        Me.btnCls.Size = New System.Drawing.Size(108, 21)
        Me.btnCls.TabIndex = 26
        Me.btnCls.Text = "Save and Close"
        Me.btnCls.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCls.UseVisualStyleBackColor = True
        '
        'btnPrt
        '
        Me.btnPrt.Image = CType(resources.GetObject("btnPrt.Image"), System.Drawing.Image)
        Me.btnPrt.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrt.Location = New System.Drawing.Point(489, 1)
        Me.btnPrt.Name = "btnPrt"
        Me.btnPrt.Size = New System.Drawing.Size(71, 21)
        Me.btnPrt.TabIndex = 25
        Me.btnPrt.Text = "Print"
        Me.btnPrt.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPrt.UseVisualStyleBackColor = True
        '
        'btnCpy
        '
        Me.btnCpy.Image = CType(resources.GetObject("btnCpy.Image"), System.Drawing.Image)
        Me.btnCpy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCpy.Location = New System.Drawing.Point(373, 1)
        Me.btnCpy.Name = "btnCpy"
        Me.btnCpy.Size = New System.Drawing.Size(68, 21)
        Me.btnCpy.TabIndex = 24
        Me.btnCpy.Text = "Copy"
        Me.btnCpy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCpy.UseVisualStyleBackColor = True
        '
        'btnAsEq
        '
        Me.btnAsEq.Location = New System.Drawing.Point(222, 1)
        Me.btnAsEq.Name = "btnAsEq"
        Me.btnAsEq.Size = New System.Drawing.Size(119, 21)
        Me.btnAsEq.TabIndex = 23
        Me.btnAsEq.Text = "Assign Equipment"
        Me.btnAsEq.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblEFT})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(788, 22)
        Me.StatusStrip1.TabIndex = 22
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblEFT
        '
        Me.lblEFT.Name = "lblEFT"
        Me.lblEFT.Size = New System.Drawing.Size(29, 17)
        Me.lblEFT.Text = "EFT:"
        '
        'btnAsgnEq
        '
        Me.btnAsgnEq.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAsgnEq.Location = New System.Drawing.Point(233, 205)
        Me.btnAsgnEq.Name = "btnAsgnEq"
        Me.btnAsgnEq.Size = New System.Drawing.Size(120, 21)
        Me.btnAsgnEq.TabIndex = 21
        Me.btnAsgnEq.Text = "Re-Assign Equipment"
        Me.btnAsgnEq.UseVisualStyleBackColor = True
        Me.btnAsgnEq.Visible = False
        '
        'btnCopy
        '
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(379, 205)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(80, 21)
        Me.btnCopy.TabIndex = 20
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCopy.UseVisualStyleBackColor = True
        Me.btnCopy.Visible = False
        '
        'btnPrint
        '
        Me.btnPrint.Image = CType(resources.GetObject("btnPrint.Image"), System.Drawing.Image)
        Me.btnPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrint.Location = New System.Drawing.Point(498, 205)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(88, 21)
        Me.btnPrint.TabIndex = 18
        Me.btnPrint.Text = "Print"
        Me.btnPrint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPrint.UseVisualStyleBackColor = True
        Me.btnPrint.Visible = False
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(614, 205)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(115, 21)
        Me.btnClose.TabIndex = 17
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnClose.UseVisualStyleBackColor = True
        Me.btnClose.Visible = False
        '
        'frmSelLoops
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(788, 473)
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnAddNBS)
        Me.Controls.Add(Me.btnRmvAll)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmSelLoops"
        Me.Text = "Loops"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.dgvLoops, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlStatus.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnRmvAll As System.Windows.Forms.Button
    Friend WithEvents btnAddNBS As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tvOPC As System.Windows.Forms.TreeView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtOU As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtMD As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtUN As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSP As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPV As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLpName As System.Windows.Forms.TextBox
    Friend WithEvents btnAddItems As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents dgvLoops As System.Windows.Forms.DataGridView
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents btnAsgnEq As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblEFT As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnAsEq As System.Windows.Forms.Button
    Friend WithEvents btnCls As System.Windows.Forms.Button
    Friend WithEvents btnPrt As System.Windows.Forms.Button
    Friend WithEvents btnCpy As System.Windows.Forms.Button
End Class

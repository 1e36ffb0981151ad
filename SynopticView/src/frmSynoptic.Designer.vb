' The controls that frmSynoptic's code uses (the form's designer code is not in the first commit):
' the tool buttons (Tag = the element type that clsCtrlCollection.AddNewElement makes), the line
' combos and the Print/Copy/Close buttons on pnlStatus, the four context menus, the status strip
' with the EFT and Timer1.
Partial Public Class frmSynoptic

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolStrip1 = New ToolStrip
        Me.btnLine = New ToolStripButton
        Me.btnLpStat = New ToolStripButton
        Me.btnBarG = New ToolStripButton
        Me.btnPicture = New ToolStripButton
        Me.btnLabel = New ToolStripButton
        Me.btnTag = New ToolStripButton
        Me.btnVessel = New ToolStripButton
        Me.btnPump = New ToolStripButton
        Me.btnFilter = New ToolStripButton
        Me.btnValve = New ToolStripButton
        Me.btnFlowCtrl = New ToolStripButton
        Me.btnAddBtl = New ToolStripButton
        Me.btnPaste = New ToolStripButton
        Me.btnTmplt = New ToolStripButton
        Me.ToolStripSeparator1 = New ToolStripSeparator
        Me.ToolStripLabel2 = New ToolStripLabel
        Me.ColorToolStripMenuItem = New ToolStripMenuItem
        Me.mnuLineBlack = New ToolStripMenuItem
        Me.mnuLineRed = New ToolStripMenuItem
        Me.mnuLineGreen = New ToolStripMenuItem
        Me.mnuLineBlue = New ToolStripMenuItem
        Me.mnuLineMagenta = New ToolStripMenuItem
        Me.WidthToolStripMenuItem = New ToolStripMenuItem
        Me.mnuWidth1 = New ToolStripMenuItem
        Me.mnuWidth2 = New ToolStripMenuItem
        Me.mnuWidth3 = New ToolStripMenuItem
        Me.mnuWidth4 = New ToolStripMenuItem
        Me.StyleToolStripMenuItem = New ToolStripMenuItem
        Me.mnuStyleNone = New ToolStripMenuItem
        Me.mnuStyleArrow = New ToolStripMenuItem
        Me.mnuStyleDot = New ToolStripMenuItem
        Me.mnuLineDelete = New ToolStripMenuItem
        Me.LineCopyToolStripMenuItem = New ToolStripMenuItem
        Me.LineCutToolStripMenuItem = New ToolStripMenuItem
        Me.mnuProperties = New ToolStripMenuItem
        Me.mnuDeleteCtrl = New ToolStripMenuItem
        Me.mnuCopy = New ToolStripMenuItem
        Me.mnuCut = New ToolStripMenuItem
        Me.mnuToFront = New ToolStripMenuItem
        Me.mnuToBack = New ToolStripMenuItem
        Me.mnuOpenTmp = New ToolStripMenuItem
        Me.mnuSaveTmp = New ToolStripMenuItem
        Me.mnuSaveTmpAs = New ToolStripMenuItem
        Me.mnuFormPaste = New ToolStripMenuItem
        Me.ToolStripSeparator2 = New ToolStripSeparator
        Me.ToolStripSeparator3 = New ToolStripSeparator
        Me.ToolStripSeparator4 = New ToolStripSeparator
        Me.ToolStripSeparator5 = New ToolStripSeparator
        Me.ToolStripSeparator6 = New ToolStripSeparator
        Me.mnuLinePopup = New ContextMenuStrip(Me.components)
        Me.mnuCtrlPopup = New ContextMenuStrip(Me.components)
        Me.mnuTemplate = New ContextMenuStrip(Me.components)
        Me.mnuFormPopup = New ContextMenuStrip(Me.components)
        Me.Timer1 = New Timer(Me.components)
        Me.pnlStatus = New Panel
        Me.cmbColor = New ComboBox
        Me.cmbWidth = New ComboBox
        Me.cmbStyle = New ComboBox
        Me.btnPrint = New Button
        Me.btnCopy = New Button
        Me.btnSave = New Button
        Me.StatusStrip1 = New StatusStrip
        Me.lblEFT = New ToolStripStatusLabel
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.SuspendLayout()

        Me.btnLine.Text = "Line"
        Me.btnLine.Image = My.Resources.btnBitmaps.LineTool
        Me.btnLine.CheckOnClick = True
        Me.btnLpStat.Text = "Loop"
        Me.btnLpStat.Image = My.Resources.btnBitmaps.LpStatus
        Me.btnLpStat.CheckOnClick = True
        Me.btnLpStat.Tag = "LoopStatus"
        Me.btnBarG.Text = "Bar"
        Me.btnBarG.Image = My.Resources.btnBitmaps.BarGauge
        Me.btnBarG.CheckOnClick = True
        Me.btnBarG.Tag = "BarGauge"
        Me.btnPicture.Text = "Picture"
        Me.btnPicture.Image = My.Resources.btnBitmaps.Picture
        Me.btnPicture.CheckOnClick = True
        Me.btnPicture.Tag = "UserPic"
        Me.btnLabel.Text = "Label"
        Me.btnLabel.Image = My.Resources.btnBitmaps.Label
        Me.btnLabel.CheckOnClick = True
        Me.btnLabel.Tag = "SynLabel"
        Me.btnTag.Text = "Tag"
        Me.btnTag.Image = My.Resources.btnBitmaps.Tag
        Me.btnTag.CheckOnClick = True
        Me.btnTag.Tag = "SynTag"
        Me.btnVessel.Text = "Vessel"
        Me.btnVessel.Image = My.Resources.btnBitmaps.Vessel
        Me.btnVessel.CheckOnClick = True
        Me.btnVessel.Tag = "SynVessel"
        Me.btnPump.Text = "Pump"
        Me.btnPump.Image = My.Resources.btnBitmaps.Pump
        Me.btnPump.CheckOnClick = True
        Me.btnPump.Tag = "SynPump"
        Me.btnFilter.Text = "Filter"
        Me.btnFilter.Image = My.Resources.btnBitmaps.Filter
        Me.btnFilter.CheckOnClick = True
        Me.btnFilter.Tag = "SynFilter"
        Me.btnValve.Text = "Valve"
        Me.btnValve.Image = My.Resources.btnBitmaps.SolValve
        Me.btnValve.CheckOnClick = True
        Me.btnValve.Tag = "SynValve"
        Me.btnFlowCtrl.Text = "Flow"
        Me.btnFlowCtrl.Image = My.Resources.btnBitmaps.FlowCtrl
        Me.btnFlowCtrl.CheckOnClick = True
        Me.btnFlowCtrl.Tag = "SynFlCtrl"
        Me.btnAddBtl.Text = "Bottle"
        Me.btnAddBtl.Image = My.Resources.btnBitmaps.AddBtl
        Me.btnAddBtl.CheckOnClick = True
        Me.btnAddBtl.Tag = "SynAddBtl"
        Me.btnPaste.Text = "Paste"
        Me.btnPaste.Image = My.Resources.btnBitmaps.Paste
        Me.btnTmplt.Text = "Template"
        Me.ToolStripLabel2.Text = " "
        Me.ToolStrip1.Items.AddRange(New ToolStripItem() {Me.btnLine, Me.ToolStripSeparator1, Me.btnLpStat, Me.btnBarG, Me.btnPicture, Me.btnLabel, Me.btnTag, Me.btnVessel, Me.btnPump, Me.btnFilter, Me.btnValve, Me.btnFlowCtrl, Me.btnAddBtl, Me.ToolStripLabel2, Me.btnPaste, Me.btnTmplt})
        Me.ToolStrip1.Dock = DockStyle.Top
        Me.ToolStrip1.Name = "ToolStrip1"

        Me.ColorToolStripMenuItem.Text = "Color"
        Me.mnuLineBlack.Text = "Black"
        Me.mnuLineRed.Text = "Red"
        Me.mnuLineGreen.Text = "Green"
        Me.mnuLineBlue.Text = "Blue"
        Me.mnuLineMagenta.Text = "Magenta"
        Me.WidthToolStripMenuItem.Text = "Width"
        Me.mnuWidth1.Text = "1"
        Me.mnuWidth2.Text = "2"
        Me.mnuWidth3.Text = "3"
        Me.mnuWidth4.Text = "4"
        Me.StyleToolStripMenuItem.Text = "End Style"
        Me.mnuStyleNone.Text = "None"
        Me.mnuStyleArrow.Text = "Arrow"
        Me.mnuStyleDot.Text = "Dot"
        Me.mnuLineDelete.Text = "Delete"
        Me.LineCopyToolStripMenuItem.Text = "Copy"
        Me.LineCutToolStripMenuItem.Text = "Cut"
        Me.mnuProperties.Text = "Properties..."
        Me.mnuDeleteCtrl.Text = "Delete"
        Me.mnuCopy.Text = "Copy"
        Me.mnuCut.Text = "Cut"
        Me.mnuToFront.Text = "Bring to Front"
        Me.mnuToBack.Text = "Send to Back"
        Me.mnuOpenTmp.Text = "Open Template..."
        Me.mnuSaveTmp.Text = "Save Template"
        Me.mnuSaveTmpAs.Text = "Save Template As..."
        Me.mnuFormPaste.Text = "Paste"
        Me.ColorToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.mnuLineBlack, Me.mnuLineRed, Me.mnuLineGreen, Me.mnuLineBlue, Me.mnuLineMagenta})
        Me.WidthToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.mnuWidth1, Me.mnuWidth2, Me.mnuWidth3, Me.mnuWidth4})
        Me.StyleToolStripMenuItem.DropDownItems.AddRange(New ToolStripItem() {Me.mnuStyleNone, Me.mnuStyleArrow, Me.mnuStyleDot})
        Me.mnuLinePopup.Items.AddRange(New ToolStripItem() {Me.ColorToolStripMenuItem, Me.WidthToolStripMenuItem, Me.StyleToolStripMenuItem, Me.ToolStripSeparator2, Me.mnuLineDelete, Me.ToolStripSeparator4, Me.LineCopyToolStripMenuItem, Me.LineCutToolStripMenuItem})
        Me.mnuCtrlPopup.Items.AddRange(New ToolStripItem() {Me.mnuProperties, Me.ToolStripSeparator3, Me.mnuDeleteCtrl, Me.ToolStripSeparator5, Me.mnuCopy, Me.mnuCut, Me.ToolStripSeparator6, Me.mnuToFront, Me.mnuToBack})
        Me.mnuTemplate.Items.AddRange(New ToolStripItem() {Me.mnuOpenTmp, Me.mnuSaveTmp, Me.mnuSaveTmpAs})
        Me.mnuFormPopup.Items.AddRange(New ToolStripItem() {Me.mnuFormPaste})

        ' Owner-drawn (frmSynoptic.6.vb); cmbStyle's order is that of clsLine.LineEndStyle.
        Me.cmbColor.DrawMode = DrawMode.OwnerDrawFixed
        Me.cmbColor.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbColor.Items.AddRange(New Object() {"Black", "Red", "Green", "Blue", "Magenta"})
        Me.cmbColor.SetBounds(4, 4, 70, 21)
        Me.cmbWidth.DrawMode = DrawMode.OwnerDrawFixed
        Me.cmbWidth.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbWidth.Items.AddRange(New Object() {"1", "2", "3", "4"})
        Me.cmbWidth.SetBounds(80, 4, 60, 21)
        Me.cmbStyle.DrawMode = DrawMode.OwnerDrawFixed
        Me.cmbStyle.DropDownStyle = ComboBoxStyle.DropDownList
        Me.cmbStyle.Items.AddRange(New Object() {"None", "Arrow", "Dot"})
        Me.cmbStyle.SetBounds(146, 4, 60, 21)
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.SetBounds(560, 3, 75, 23)
        Me.btnPrint.Text = "Print"
        Me.btnPrint.SetBounds(655, 3, 75, 23)
        Me.btnSave.Text = "Close"
        Me.btnSave.SetBounds(750, 3, 75, 23)
        Me.pnlStatus.Controls.AddRange(New Control() {Me.cmbColor, Me.cmbWidth, Me.cmbStyle, Me.btnCopy, Me.btnPrint, Me.btnSave})
        Me.pnlStatus.SetBounds(0, 548, 900, 30)
        Me.pnlStatus.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Me.pnlStatus.Name = "pnlStatus"

        Me.lblEFT.Text = "EFT:"
        Me.StatusStrip1.Items.AddRange(New ToolStripItem() {Me.lblEFT})
        Me.StatusStrip1.Dock = DockStyle.Bottom
        Me.StatusStrip1.Name = "StatusStrip1"

        Me.ClientSize = New Size(900, 600)
        Me.BackColor = Color.White
        Me.Controls.Add(Me.pnlStatus)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "frmSynoptic"
        Me.Text = "Synoptic"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.pnlStatus.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class

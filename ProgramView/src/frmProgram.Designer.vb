Partial Class frmProgram
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmProgram))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnUnlock = New System.Windows.Forms.ToolStripButton()
        Me.btnLock = New System.Windows.Forms.ToolStripButton()
        Me.btnInp = New System.Windows.Forms.ToolStripButton()
        Me.btnSP = New System.Windows.Forms.ToolStripButton()
        Me.btnPGain = New System.Windows.Forms.ToolStripButton()
        Me.btnIGain = New System.Windows.Forms.ToolStripButton()
        Me.btnMode = New System.Windows.Forms.ToolStripButton()
        Me.btnUsr = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAdd = New System.Windows.Forms.ToolStripButton()
        Me.btnSub = New System.Windows.Forms.ToolStripButton()
        Me.btnMul = New System.Windows.Forms.ToolStripButton()
        Me.btnDiv = New System.Windows.Forms.ToolStripButton()
        Me.btnAbs = New System.Windows.Forms.ToolStripButton()
        Me.btnInv = New System.Windows.Forms.ToolStripButton()
        Me.btnSqrt = New System.Windows.Forms.ToolStripButton()
        Me.btnExp = New System.Windows.Forms.ToolStripButton()
        Me.btnLog = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnIf = New System.Windows.Forms.ToolStripButton()
        Me.btnSet = New System.Windows.Forms.ToolStripButton()
        Me.btnAnd = New System.Windows.Forms.ToolStripButton()
        Me.btnOr = New System.Windows.Forms.ToolStripButton()
        Me.btnNot = New System.Windows.Forms.ToolStripButton()
        Me.btnXor = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTotal = New System.Windows.Forms.ToolStripButton()
        Me.btnLimit = New System.Windows.Forms.ToolStripButton()
        Me.btnPWM = New System.Windows.Forms.ToolStripButton()
        Me.btnTmPro = New System.Windows.Forms.ToolStripButton()
        Me.btnVB = New System.Windows.Forms.ToolStripButton()
        Me.btnLabel = New System.Windows.Forms.ToolStripButton()
        Me.btnComment = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnLink = New System.Windows.Forms.ToolStripButton()
        Me.btnSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnPaste = New System.Windows.Forms.ToolStripButton()
        Me.mnuLinkPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuLinkCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuLinkCut = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuLnkDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPBlkPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEditControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRunElement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRunAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStopElement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStopAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCopyElement = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCutElement = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuCtrlDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.mnuFormPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSaveClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlStatus = New System.Windows.Forms.Panel()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblEFT = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1.SuspendLayout()
        Me.mnuLinkPopup.SuspendLayout()
        Me.mnuPBlkPopup.SuspendLayout()
        Me.mnuFormPopup.SuspendLayout()
        Me.pnlStatus.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(20, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnUnlock, Me.btnLock, Me.btnInp, Me.btnSP, Me.btnPGain, Me.btnIGain, Me.btnMode, Me.btnUsr, Me.ToolStripSeparator1, Me.btnAdd, Me.btnSub, Me.btnMul, Me.btnDiv, Me.btnAbs, Me.btnInv, Me.btnSqrt, Me.btnExp, Me.btnLog, Me.ToolStripSeparator2, Me.btnIf, Me.btnSet, Me.btnAnd, Me.btnOr, Me.btnNot, Me.btnXor, Me.ToolStripSeparator3, Me.btnTotal, Me.btnLimit, Me.btnPWM, Me.btnTmPro, Me.btnVB, Me.btnLabel, Me.btnComment, Me.ToolStripSeparator4, Me.btnLink, Me.btnSelect, Me.btnPaste})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(791, 26)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'btnUnlock
        '
        Me.btnUnlock.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUnlock.Image = CType(resources.GetObject("btnUnlock.Image"), System.Drawing.Image)
        Me.btnUnlock.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUnlock.Name = "btnUnlock"
        Me.btnUnlock.Size = New System.Drawing.Size(24, 23)
        Me.btnUnlock.ToolTipText = "Unlock Program View"
        Me.btnUnlock.Visible = False
        '
        'btnLock
        '
        Me.btnLock.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLock.Image = CType(resources.GetObject("btnLock.Image"), System.Drawing.Image)
        Me.btnLock.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLock.Name = "btnLock"
        Me.btnLock.Size = New System.Drawing.Size(24, 23)
        Me.btnLock.ToolTipText = "Lock Program View"
        Me.btnLock.Visible = False
        '
        'btnInp
        '
        Me.btnInp.AutoSize = False
        Me.btnInp.CheckOnClick = True
        Me.btnInp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInp.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnInp.Image = My.Resources.Resources.imgInput3
        Me.btnInp.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnInp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnInp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInp.Margin = New System.Windows.Forms.Padding(0)
        Me.btnInp.Name = "btnInp"
        Me.btnInp.Size = New System.Drawing.Size(24, 22)
        Me.btnInp.Tag = "Input"
        Me.btnInp.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnInp.ToolTipText = "Input Block"
        '
        'btnSP
        '
        Me.btnSP.AutoSize = False
        Me.btnSP.CheckOnClick = True
        Me.btnSP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSP.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnSP.Image = My.Resources.Resources.imgSP
        Me.btnSP.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnSP.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSP.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSP.Name = "btnSP"
        Me.btnSP.Size = New System.Drawing.Size(22, 22)
        Me.btnSP.Tag = "SetPt"
        Me.btnSP.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnSP.ToolTipText = "Setpoint Output"
        '
        'btnPGain
        '
        Me.btnPGain.AutoSize = False
        Me.btnPGain.CheckOnClick = True
        Me.btnPGain.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnPGain.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPGain.ForeColor = System.Drawing.Color.MediumBlue
        Me.btnPGain.Image = My.Resources.Resources.imgPGain2
        Me.btnPGain.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnPGain.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPGain.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPGain.Margin = New System.Windows.Forms.Padding(0)
        Me.btnPGain.Name = "btnPGain"
        Me.btnPGain.Size = New System.Drawing.Size(22, 22)
        Me.btnPGain.Tag = "PGain"
        Me.btnPGain.Text = "PG"
        Me.btnPGain.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btnPGain.ToolTipText = "Proportional Gain Output"
        '
        'btnIGain
        '
        Me.btnIGain.AutoSize = False
        Me.btnIGain.CheckOnClick = True
        Me.btnIGain.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnIGain.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnIGain.ForeColor = System.Drawing.Color.MediumBlue
        Me.btnIGain.Image = My.Resources.Resources.imgIGain
        Me.btnIGain.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnIGain.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnIGain.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnIGain.Margin = New System.Windows.Forms.Padding(0)
        Me.btnIGain.Name = "btnIGain"
        Me.btnIGain.Size = New System.Drawing.Size(22, 22)
        Me.btnIGain.Tag = "IGain"
        Me.btnIGain.Text = "IG"
        Me.btnIGain.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnIGain.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnIGain.ToolTipText = "Integral Gain Output"
        '
        'btnMode
        '
        Me.btnMode.AutoSize = False
        Me.btnMode.CheckOnClick = True
        Me.btnMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnMode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMode.ForeColor = System.Drawing.Color.MediumBlue
        Me.btnMode.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnMode.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMode.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMode.Name = "btnMode"
        Me.btnMode.Size = New System.Drawing.Size(42, 22)
        Me.btnMode.Tag = "Mode"
        Me.btnMode.Text = "Mode"
        Me.btnMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnMode.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btnMode.ToolTipText = "Mode Output"
        '
        'btnUsr
        '
        Me.btnUsr.AutoSize = False
        Me.btnUsr.CheckOnClick = True
        Me.btnUsr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUsr.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnUsr.Image = My.Resources.Resources.imgUsr
        Me.btnUsr.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnUsr.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnUsr.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUsr.Margin = New System.Windows.Forms.Padding(0)
        Me.btnUsr.Name = "btnUsr"
        Me.btnUsr.Size = New System.Drawing.Size(24, 22)
        Me.btnUsr.Tag = "UserLp"
        Me.btnUsr.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnUsr.ToolTipText = "User Loop"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 26)
        '
        'btnAdd
        '
        Me.btnAdd.AutoSize = False
        Me.btnAdd.CheckOnClick = True
        Me.btnAdd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAdd.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnAdd.Image = My.Resources.Resources.imgAdd1
        Me.btnAdd.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnAdd.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAdd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(21, 22)
        Me.btnAdd.Tag = "Add"
        Me.btnAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnAdd.ToolTipText = "Add Block"
        '
        'btnSub
        '
        Me.btnSub.AutoSize = False
        Me.btnSub.CheckOnClick = True
        Me.btnSub.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSub.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnSub.Image = My.Resources.Resources.imgSub
        Me.btnSub.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnSub.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSub.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSub.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSub.Name = "btnSub"
        Me.btnSub.Size = New System.Drawing.Size(21, 22)
        Me.btnSub.Tag = "Sub"
        Me.btnSub.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnSub.ToolTipText = "Subtract Block"
        '
        'btnMul
        '
        Me.btnMul.AutoSize = False
        Me.btnMul.CheckOnClick = True
        Me.btnMul.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMul.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnMul.Image = My.Resources.Resources.imgMul
        Me.btnMul.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnMul.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMul.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnMul.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMul.Name = "btnMul"
        Me.btnMul.Size = New System.Drawing.Size(21, 22)
        Me.btnMul.Tag = "Mult"
        Me.btnMul.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnMul.ToolTipText = "Multiply Block"
        '
        'btnDiv
        '
        Me.btnDiv.AutoSize = False
        Me.btnDiv.CheckOnClick = True
        Me.btnDiv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDiv.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnDiv.Image = My.Resources.Resources.imgDiv
        Me.btnDiv.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnDiv.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnDiv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDiv.Margin = New System.Windows.Forms.Padding(0)
        Me.btnDiv.Name = "btnDiv"
        Me.btnDiv.Size = New System.Drawing.Size(21, 22)
        Me.btnDiv.Tag = "Div"
        Me.btnDiv.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnDiv.ToolTipText = "Divide Block"
        '
        'btnAbs
        '
        Me.btnAbs.AutoSize = False
        Me.btnAbs.CheckOnClick = True
        Me.btnAbs.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAbs.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnAbs.Image = My.Resources.Resources.imgAbs
        Me.btnAbs.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnAbs.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAbs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAbs.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAbs.Name = "btnAbs"
        Me.btnAbs.Size = New System.Drawing.Size(24, 22)
        Me.btnAbs.Tag = "Abs"
        Me.btnAbs.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnAbs.ToolTipText = "Absolute Value"
        '
        'btnInv
        '
        Me.btnInv.AutoSize = False
        Me.btnInv.CheckOnClick = True
        Me.btnInv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnInv.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnInv.Image = My.Resources.Resources.imgInv
        Me.btnInv.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnInv.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnInv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnInv.Margin = New System.Windows.Forms.Padding(0)
        Me.btnInv.Name = "btnInv"
        Me.btnInv.Size = New System.Drawing.Size(24, 22)
        Me.btnInv.Tag = "Inv"
        Me.btnInv.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnInv.ToolTipText = "Reciprocal"
        '
        'btnSqrt
        '
        Me.btnSqrt.AutoSize = False
        Me.btnSqrt.CheckOnClick = True
        Me.btnSqrt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSqrt.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnSqrt.Image = My.Resources.Resources.imgSqr
        Me.btnSqrt.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnSqrt.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSqrt.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSqrt.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSqrt.Name = "btnSqrt"
        Me.btnSqrt.Size = New System.Drawing.Size(24, 22)
        Me.btnSqrt.Tag = "Sqrt"
        Me.btnSqrt.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnSqrt.ToolTipText = "Square Root"
        '
        'btnExp
        '
        Me.btnExp.AutoSize = False
        Me.btnExp.CheckOnClick = True
        Me.btnExp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExp.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnExp.Image = My.Resources.Resources.imgExp
        Me.btnExp.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnExp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnExp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExp.Margin = New System.Windows.Forms.Padding(0)
        Me.btnExp.Name = "btnExp"
        Me.btnExp.Size = New System.Drawing.Size(24, 22)
        Me.btnExp.Tag = "Exp"
        Me.btnExp.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnExp.ToolTipText = "Exponential"
        '
        'btnLog
        '
        Me.btnLog.AutoSize = False
        Me.btnLog.CheckOnClick = True
        Me.btnLog.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLog.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnLog.Image = My.Resources.Resources.imgLog1
        Me.btnLog.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnLog.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnLog.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLog.Margin = New System.Windows.Forms.Padding(0)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(24, 22)
        Me.btnLog.Tag = "Log"
        Me.btnLog.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnLog.ToolTipText = "Natural Logarithm"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 26)
        '
        'btnIf
        '
        Me.btnIf.AutoSize = False
        Me.btnIf.CheckOnClick = True
        Me.btnIf.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnIf.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnIf.Image = My.Resources.Resources.imgIf
        Me.btnIf.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnIf.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnIf.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnIf.Margin = New System.Windows.Forms.Padding(0)
        Me.btnIf.Name = "btnIf"
        Me.btnIf.Size = New System.Drawing.Size(24, 22)
        Me.btnIf.Tag = "If"
        Me.btnIf.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnIf.ToolTipText = "If Block"
        '
        'btnSet
        '
        Me.btnSet.AutoSize = False
        Me.btnSet.CheckOnClick = True
        Me.btnSet.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSet.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnSet.Image = My.Resources.Resources.imgSetbmp
        Me.btnSet.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnSet.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSet.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSet.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(24, 22)
        Me.btnSet.Tag = "Set"
        Me.btnSet.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnSet.ToolTipText = "Set Block"
        '
        'btnAnd
        '
        Me.btnAnd.AutoSize = False
        Me.btnAnd.CheckOnClick = True
        Me.btnAnd.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAnd.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnAnd.Image = My.Resources.Resources.imgAnd
        Me.btnAnd.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnAnd.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnAnd.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAnd.Margin = New System.Windows.Forms.Padding(0)
        Me.btnAnd.Name = "btnAnd"
        Me.btnAnd.Size = New System.Drawing.Size(24, 22)
        Me.btnAnd.Tag = "And"
        Me.btnAnd.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnAnd.ToolTipText = "Logical And"
        '
        'btnOr
        '
        Me.btnOr.AutoSize = False
        Me.btnOr.CheckOnClick = True
        Me.btnOr.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOr.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnOr.Image = My.Resources.Resources.imgOrbmp
        Me.btnOr.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnOr.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnOr.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOr.Margin = New System.Windows.Forms.Padding(0)
        Me.btnOr.Name = "btnOr"
        Me.btnOr.Size = New System.Drawing.Size(24, 22)
        Me.btnOr.Tag = "Or"
        Me.btnOr.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnOr.ToolTipText = "Logical Or"
        '
        'btnNot
        '
        Me.btnNot.AutoSize = False
        Me.btnNot.CheckOnClick = True
        Me.btnNot.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNot.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnNot.Image = My.Resources.Resources.imgNotbmp
        Me.btnNot.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnNot.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnNot.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNot.Margin = New System.Windows.Forms.Padding(0)
        Me.btnNot.Name = "btnNot"
        Me.btnNot.Size = New System.Drawing.Size(24, 22)
        Me.btnNot.Tag = "Not"
        Me.btnNot.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnNot.ToolTipText = "Logical Complement"
        '
        'btnXor
        '
        Me.btnXor.AutoSize = False
        Me.btnXor.CheckOnClick = True
        Me.btnXor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnXor.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnXor.Image = My.Resources.Resources.imgXorbmp
        Me.btnXor.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnXor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnXor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnXor.Margin = New System.Windows.Forms.Padding(0)
        Me.btnXor.Name = "btnXor"
        Me.btnXor.Size = New System.Drawing.Size(24, 22)
        Me.btnXor.Tag = "Xor"
        Me.btnXor.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnXor.ToolTipText = "Exclusive Or"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 26)
        '
        'btnTotal
        '
        Me.btnTotal.AutoSize = False
        Me.btnTotal.CheckOnClick = True
        Me.btnTotal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTotal.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnTotal.Image = My.Resources.Resources.imgTot
        Me.btnTotal.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnTotal.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnTotal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTotal.Margin = New System.Windows.Forms.Padding(0)
        Me.btnTotal.Name = "btnTotal"
        Me.btnTotal.Size = New System.Drawing.Size(24, 22)
        Me.btnTotal.Tag = "Total"
        Me.btnTotal.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnTotal.ToolTipText = "Totalizer"
        '
        'btnLimit
        '
        Me.btnLimit.AutoSize = False
        Me.btnLimit.CheckOnClick = True
        Me.btnLimit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLimit.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnLimit.Image = My.Resources.Resources.imgLim
        Me.btnLimit.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnLimit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnLimit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLimit.Margin = New System.Windows.Forms.Padding(0)
        Me.btnLimit.Name = "btnLimit"
        Me.btnLimit.Size = New System.Drawing.Size(24, 22)
        Me.btnLimit.Tag = "Limit"
        Me.btnLimit.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnLimit.ToolTipText = "Limit Block"
        '
        'btnPWM
        '
        Me.btnPWM.AutoSize = False
        Me.btnPWM.CheckOnClick = True
        Me.btnPWM.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPWM.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnPWM.Image = My.Resources.Resources.imgPWM
        Me.btnPWM.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnPWM.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnPWM.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPWM.Margin = New System.Windows.Forms.Padding(0)
        Me.btnPWM.Name = "btnPWM"
        Me.btnPWM.Size = New System.Drawing.Size(24, 22)
        Me.btnPWM.Tag = "PWM"
        Me.btnPWM.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnPWM.ToolTipText = "PWM Waveform"
        '
        'btnTmPro
        '
        Me.btnTmPro.AutoSize = False
        Me.btnTmPro.CheckOnClick = True
        Me.btnTmPro.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnTmPro.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnTmPro.Image = My.Resources.Resources.imgTim2
        Me.btnTmPro.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnTmPro.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnTmPro.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnTmPro.Margin = New System.Windows.Forms.Padding(0)
        Me.btnTmPro.Name = "btnTmPro"
        Me.btnTmPro.Size = New System.Drawing.Size(24, 22)
        Me.btnTmPro.Tag = "TimePro"
        Me.btnTmPro.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnTmPro.ToolTipText = "Time Based Profile"
        '
        'btnVB
        '
        Me.btnVB.AutoSize = False
        Me.btnVB.CheckOnClick = True
        Me.btnVB.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnVB.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnVB.Image = My.Resources.Resources.imgVB
        Me.btnVB.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnVB.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnVB.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnVB.Margin = New System.Windows.Forms.Padding(0)
        Me.btnVB.Name = "btnVB"
        Me.btnVB.Size = New System.Drawing.Size(24, 22)
        Me.btnVB.Tag = "VB"
        Me.btnVB.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnVB.ToolTipText = "User Defined Function"
        '
        'btnLabel
        '
        Me.btnLabel.AutoSize = False
        Me.btnLabel.CheckOnClick = True
        Me.btnLabel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLabel.Image = CType(resources.GetObject("btnLabel.Image"), System.Drawing.Image)
        Me.btnLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnLabel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLabel.Name = "btnLabel"
        Me.btnLabel.Size = New System.Drawing.Size(24, 23)
        Me.btnLabel.Tag = "Label"
        Me.btnLabel.ToolTipText = "Label"
        '
        'btnComment
        '
        Me.btnComment.AutoSize = False
        Me.btnComment.CheckOnClick = True
        Me.btnComment.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnComment.Image = CType(resources.GetObject("btnComment.Image"), System.Drawing.Image)
        Me.btnComment.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnComment.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnComment.Name = "btnComment"
        Me.btnComment.Size = New System.Drawing.Size(24, 23)
        Me.btnComment.Tag = "Comment"
        Me.btnComment.ToolTipText = "Comment Box"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 26)
        '
        'btnLink
        '
        Me.btnLink.AutoSize = False
        Me.btnLink.Checked = True
        Me.btnLink.CheckOnClick = True
        Me.btnLink.CheckState = System.Windows.Forms.CheckState.Checked
        Me.btnLink.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLink.ForeColor = System.Drawing.Color.LightSteelBlue
        Me.btnLink.Image = My.Resources.Resources.imgLink
        Me.btnLink.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnLink.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnLink.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLink.Margin = New System.Windows.Forms.Padding(0)
        Me.btnLink.Name = "btnLink"
        Me.btnLink.Size = New System.Drawing.Size(24, 22)
        Me.btnLink.Tag = "Link"
        Me.btnLink.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.btnLink.ToolTipText = "Place Links"
        '
        'btnSelect
        '
        Me.btnSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelect.Image = CType(resources.GetObject("btnSelect.Image"), System.Drawing.Image)
        Me.btnSelect.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(24, 24)
        Me.btnSelect.Text = "ToolStripButton1"
        Me.btnSelect.ToolTipText = "Select Tool"
        '
        'btnPaste
        '
        Me.btnPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPaste.Image = My.Resources.Resources.Paste
        Me.btnPaste.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.Size = New System.Drawing.Size(24, 28)
        Me.btnPaste.Text = "ToolStripButton1"
        Me.btnPaste.ToolTipText = "Paste"
        '
        'mnuLinkPopup
        '
        Me.mnuLinkPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuLinkCopy, Me.mnuLinkCut, Me.ToolStripSeparator5, Me.mnuLnkDelete})
        Me.mnuLinkPopup.Name = "mnuLinkPopup"
        Me.mnuLinkPopup.Size = New System.Drawing.Size(108, 76)
        '
        'mnuLinkCopy
        '
        Me.mnuLinkCopy.Name = "mnuLinkCopy"
        Me.mnuLinkCopy.Size = New System.Drawing.Size(107, 22)
        Me.mnuLinkCopy.Text = "Copy"
        '
        'mnuLinkCut
        '
        Me.mnuLinkCut.Name = "mnuLinkCut"
        Me.mnuLinkCut.Size = New System.Drawing.Size(107, 22)
        Me.mnuLinkCut.Text = "Cut"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(104, 6)
        '
        'mnuLnkDelete
        '
        Me.mnuLnkDelete.Name = "mnuLnkDelete"
        Me.mnuLnkDelete.Size = New System.Drawing.Size(107, 22)
        Me.mnuLnkDelete.Text = "Delete"
        '
        'mnuPBlkPopup
        '
        Me.mnuPBlkPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditControl, Me.mnuRunElement, Me.mnuRunAll, Me.mnuStopElement, Me.mnuStopAll, Me.mnuCopyElement, Me.mnuCutElement, Me.ToolStripSeparator6, Me.mnuCtrlDelete})
        Me.mnuPBlkPopup.Name = "mnuPBlkPopup"
        Me.mnuPBlkPopup.Size = New System.Drawing.Size(116, 186)
        '
        'mnuEditControl
        '
        Me.mnuEditControl.Name = "mnuEditControl"
        Me.mnuEditControl.Size = New System.Drawing.Size(115, 22)
        Me.mnuEditControl.Text = "Edit"
        '
        'mnuRunElement
        '
        Me.mnuRunElement.Name = "mnuRunElement"
        Me.mnuRunElement.Size = New System.Drawing.Size(115, 22)
        Me.mnuRunElement.Text = "Run"
        '
        'mnuRunAll
        '
        Me.mnuRunAll.Name = "mnuRunAll"
        Me.mnuRunAll.Size = New System.Drawing.Size(115, 22)
        Me.mnuRunAll.Text = "Run All"
        '
        'mnuStopElement
        '
        Me.mnuStopElement.Name = "mnuStopElement"
        Me.mnuStopElement.Size = New System.Drawing.Size(115, 22)
        Me.mnuStopElement.Text = "Stop"
        '
        'mnuStopAll
        '
        Me.mnuStopAll.Name = "mnuStopAll"
        Me.mnuStopAll.Size = New System.Drawing.Size(115, 22)
        Me.mnuStopAll.Text = "Stop All"
        '
        'mnuCopyElement
        '
        Me.mnuCopyElement.Name = "mnuCopyElement"
        Me.mnuCopyElement.Size = New System.Drawing.Size(115, 22)
        Me.mnuCopyElement.Text = "Copy"
        '
        'mnuCutElement
        '
        Me.mnuCutElement.Name = "mnuCutElement"
        Me.mnuCutElement.Size = New System.Drawing.Size(115, 22)
        Me.mnuCutElement.Text = "Cut"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(112, 6)
        '
        'mnuCtrlDelete
        '
        Me.mnuCtrlDelete.Name = "mnuCtrlDelete"
        Me.mnuCtrlDelete.Size = New System.Drawing.Size(115, 22)
        Me.mnuCtrlDelete.Text = "Delete"
        '
        'VScrollBar1
        '
        Me.VScrollBar1.LargeChange = 100
        Me.VScrollBar1.Location = New System.Drawing.Point(772, 26)
        Me.VScrollBar1.Maximum = 2000
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(16, 407)
        Me.VScrollBar1.SmallChange = 10
        Me.VScrollBar1.TabIndex = 3
        '
        'HScrollBar1
        '
        Me.HScrollBar1.LargeChange = 100
        Me.HScrollBar1.Location = New System.Drawing.Point(0, 433)
        Me.HScrollBar1.Maximum = 2000
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(772, 16)
        Me.HScrollBar1.SmallChange = 10
        Me.HScrollBar1.TabIndex = 4
        '
        'mnuFormPopup
        '
        Me.mnuFormPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPaste, Me.mnuSaveClose})
        Me.mnuFormPopup.Name = "mnuFormPopup"
        Me.mnuFormPopup.Size = New System.Drawing.Size(154, 48)
        '
        'mnuPaste
        '
        Me.mnuPaste.Name = "mnuPaste"
        Me.mnuPaste.Size = New System.Drawing.Size(153, 22)
        Me.mnuPaste.Text = "Paste"
        '
        'mnuSaveClose
        '
        Me.mnuSaveClose.Name = "mnuSaveClose"
        Me.mnuSaveClose.Size = New System.Drawing.Size(153, 22)
        Me.mnuSaveClose.Text = "Save and Close"
        '
        'pnlStatus
        '
        Me.pnlStatus.Controls.Add(Me.btnSave)
        Me.pnlStatus.Controls.Add(Me.btnPrint)
        Me.pnlStatus.Controls.Add(Me.btnCopy)
        Me.pnlStatus.Controls.Add(Me.StatusStrip1)
        Me.pnlStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlStatus.Location = New System.Drawing.Point(0, 450)
        Me.pnlStatus.Name = "pnlStatus"
        Me.pnlStatus.Size = New System.Drawing.Size(791, 22)
        Me.pnlStatus.TabIndex = 7
        '
        'btnSave
        '
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSave.Location = New System.Drawing.Point(527, 1)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(111, 21)
        Me.btnSave.TabIndex = 7
        Me.btnSave.Text = "Save and Close"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Image = CType(resources.GetObject("btnPrint.Image"), System.Drawing.Image)
        Me.btnPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrint.Location = New System.Drawing.Point(412, 1)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(79, 22)
        Me.btnPrint.TabIndex = 6
        Me.btnPrint.Text = "Print"
        Me.btnPrint.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnCopy
        '
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCopy.Location = New System.Drawing.Point(318, 1)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Size = New System.Drawing.Size(74, 21)
        Me.btnCopy.TabIndex = 2
        Me.btnCopy.Text = "Copy"
        Me.btnCopy.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnCopy.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblEFT})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(791, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblEFT
        '
        Me.lblEFT.BackColor = System.Drawing.SystemColors.Control
        Me.lblEFT.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEFT.Name = "lblEFT"
        Me.lblEFT.Size = New System.Drawing.Size(27, 17)
        Me.lblEFT.Text = "EFT:"
        '
        'btn
        '
        Me.btn.AutoSize = False
        Me.btn.BackColor = System.Drawing.Color.DarkRed
        Me.btn.CheckOnClick = True
        Me.btn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btn.ForeColor = System.Drawing.Color.DeepPink
        Me.btn.Image = My.Resources.Resources.imgAbs
        Me.btn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btn.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btn.Margin = New System.Windows.Forms.Padding(0)
        Me.btn.Name = "btn"
        Me.btn.Size = New System.Drawing.Size(60, 60)
        Me.btn.Tag = "SetPt"
        Me.btn.Text = "Test"
        Me.btn.TextImageRelation = System.Windows.Forms.TextImageRelation.TextAboveImage
        Me.btn.ToolTipText = "Integral Gain Output"
        '
        'frmProgram
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(791, 472)
        Me.Controls.Add(Me.HScrollBar1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.pnlStatus)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmProgram"
        Me.Text = "Program Editor View"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.mnuLinkPopup.ResumeLayout(False)
        Me.mnuPBlkPopup.ResumeLayout(False)
        Me.mnuFormPopup.ResumeLayout(False)
        Me.pnlStatus.ResumeLayout(False)
        Me.pnlStatus.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuRecipe = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecipeNew = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecipeOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRecipeDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBatch = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBatchNew = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBatchOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuBatchStop = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuView = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDataLog = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSynoptic = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuTrend = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuLoops = New System.Windows.Forms.ToolStripMenuItem
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRecipe, Me.mnuBatch, Me.mnuView})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(800, 24)
        Me.MenuStrip1.TabIndex = 0
        '
        'mnuRecipe
        '
        Me.mnuRecipe.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRecipeNew, Me.mnuRecipeOpen, Me.mnuRecipeDelete})
        Me.mnuRecipe.Name = "mnuRecipe"
        Me.mnuRecipe.Text = "&Recipe"
        '
        'mnuRecipeNew
        '
        Me.mnuRecipeNew.Name = "mnuRecipeNew"
        Me.mnuRecipeNew.Text = "&New..."
        '
        'mnuRecipeOpen
        '
        Me.mnuRecipeOpen.Name = "mnuRecipeOpen"
        Me.mnuRecipeOpen.Text = "&Open"
        '
        'mnuRecipeDelete
        '
        Me.mnuRecipeDelete.Name = "mnuRecipeDelete"
        Me.mnuRecipeDelete.Text = "&Delete"
        '
        'mnuBatch
        '
        Me.mnuBatch.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuBatchNew, Me.mnuBatchOpen, Me.mnuBatchStop})
        Me.mnuBatch.Name = "mnuBatch"
        Me.mnuBatch.Text = "&Batch"
        '
        'mnuBatchNew
        '
        Me.mnuBatchNew.Name = "mnuBatchNew"
        Me.mnuBatchNew.Text = "&New from Recipe"
        '
        'mnuBatchOpen
        '
        Me.mnuBatchOpen.Name = "mnuBatchOpen"
        Me.mnuBatchOpen.Text = "&Open"
        '
        'mnuBatchStop
        '
        Me.mnuBatchStop.Name = "mnuBatchStop"
        Me.mnuBatchStop.Text = "&Stop"
        '
        'mnuView
        '
        Me.mnuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDataLog, Me.mnuLoops, Me.mnuTrend, Me.mnuSynoptic})
        Me.mnuView.Name = "mnuView"
        Me.mnuView.Text = "&View"
        '
        'mnuDataLog
        '
        Me.mnuDataLog.Name = "mnuDataLog"
        Me.mnuDataLog.Text = "&DataLog"
        Me.mnuSynoptic.Name = "mnuSynoptic"
        Me.mnuSynoptic.Text = "&Synoptic"
        Me.mnuTrend.Name = "mnuTrend"
        Me.mnuTrend.Text = "&Trend"
        Me.mnuTrend.DropDownItems.Add("&New Trend View")
        '
        'mnuLoops
        '
        Me.mnuLoops.Name = "mnuLoops"
        Me.mnuLoops.Text = "&Loops"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 600)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Bioreactor"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuRecipe As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecipeNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecipeOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuRecipeDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBatch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBatchNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBatchOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuBatchStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDataLog As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSynoptic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTrend As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLoops As System.Windows.Forms.ToolStripMenuItem
End Class

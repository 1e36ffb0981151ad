Imports System.Data.SqlClient
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Dispose(True) comes from an explicit Dispose call and Dispose(False) from the finalizer.
        ' components is only touched in the first case because other managed objects may already
        ' be finalized. It stays Nothing when the designer placed no component that needs it,
        ' hence the check.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case, so the window handle and child controls are released
        ' even when there is no component container.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses elsewhere in the partial class bind to these fields.
    ''' Assigning a new object to one of them moves those handlers from the old object to the new
    ''' one.
    ''' </summary>
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnValve As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnBarG As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnTag As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLabel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnVessel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPump As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFilter As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFlowCtrl As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAddBtl As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLpStat As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPicture As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnLine As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmbColor As System.Windows.Forms.ComboBox
    Friend WithEvents cmbWidth As System.Windows.Forms.ComboBox
    Friend WithEvents cmbStyle As System.Windows.Forms.ComboBox
    Friend WithEvents mnuLinePopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLineBlack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLineRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLineGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLineBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WidthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidth1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidth2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidth3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuWidth4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StyleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStyleNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStyleArrow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStyleDot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuLineDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuLineMagenta As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCtrlPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuProperties As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuDeleteCtrl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LineCopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LineCutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnPaste As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can update controls
    ''' directly without Invoke.
    ''' </summary>
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents mnuToFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnTmplt As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuTemplate As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpenTmp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveTmp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSaveTmpAs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFormPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuFormPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblEFT As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnSave As System.Windows.Forms.Button

#Region "General Declarations (Class Level)"
    ' Publish an event by which the form indicates the form has been renamed.

    '  Database variables.
    Private msDBName As String  'The database that the form connects to
    Private msDBType As String  'The database type
    Private moDB As DbSetup.DatabaseSetup 'DB connection object
    Private moLpTbl As DataTable  'Local copy of the lot parameter table
    Private moSynTbl As DataTable  'Local copy of the synoptic table
    Private moErrLog As JalbeLia.JalbeLia ' Log file writing object
    Private moStatus As DataTable  'Status cache for synoptic controls
    Private mbReadCfg As Boolean 'Flag showing that the synoptic configuration
    '  has been read from the database
    Private miSynopticID As Integer
    ''' <summary>
    ''' Assigning a new collection here detaches the Handles-bound handlers from the previous one,
    ''' so only the current collection's events reach this form.
    ''' </summary>
    Private WithEvents colSynCtrl As clsCtrlCollection
    '  on a control that may be dragged.
    Private mpStart As Point   'Starting location of a drag operation.
    '  Draw Lines variables
    Private moLineStart As Point         'Starting point of a line
    Private moLineStop As Point          'End point of a line
    '
    '  Generic Button clsLine
    '
    Private WithEvents colLines As clsLineCollection
    '
    '  Toggle buttons
    '
    Private colButtons As Collection
    '
    '  New line tool parameters
    '  
    Private miDrawStyle As clsLine.LineEndStyle 'Arrow style of next line drawn
    '  New control parameters
    Private moTopLeftPt As Point
    'Recipe table management
    Private mdBatchStartTime As DateTime   'Batch start time
    Private miRecipeID As Integer      'Current recipe ID
    'Unique form identifier
    Private msViewName As String
    ' Batch has ended flag
    ' Paste point for mouse right mouse click
    Private moPastePoint As Object
    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so the form can raise these events
    ''' without first checking for subscribers.
    ''' </summary>
    Public Event FormRenamed As FormRenamedEventHandler
    Public Event ParentNotify As ParentNotifyEventHandler ' Notifies the parent form if something occurs.

    Private memImage As Bitmap  'Bitmap image of Form Picture
#End Region ' General

#Region "Printing"
    Private PPD As System.Windows.Forms.PrintDialog
    ''' <summary>
    ''' PD is declared WithEvents so its printing events can be bound with Handles. PPD is a plain
    ''' field, so none of its events can be bound that way.
    ''' </summary>
    Private WithEvents PD As Printing.PrintDocument

#End Region
End Class

Option Explicit On

Imports System.Threading
Imports DbSetup
Imports System.Drawing.Printing


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False when the runtime finalizes the form; the managed components must not
        ' be touched then, so they are released only on an explicit Dispose.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Always runs, even when components is Nothing, so the form's own window handle and child
        ' controls are still released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtViewEnd As System.Windows.Forms.TextBox
    Friend WithEvents btnEvent As System.Windows.Forms.Button
    Friend WithEvents lblEvDesc As System.Windows.Forms.Label
    Friend WithEvents picClose As System.Windows.Forms.PictureBox
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblEFTime As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button

#Region "Variable Declarations....."

    'Deposited from Form inundation
    Private msDBName As String 'name of the database
    Private msDBType As String 'type of database (runlog, etc.)

    'Standard version globals
    Private moDB As DatabaseSetup
    Private moGV As GlobalVariables.GlobalVar

    'Local Objects
    Private moDataRows0() As DataRow       ' --> Run Log Current Data
    Private moDataRows1() As DataRow       ' --> Run Log Historical Data
    Private moDataRows2() As DataRow       ' --> Database Input
    Private moDataRows3() As DataRow       ' --> Profile Points
    Private moDataRows4() As DataRow       ' --> Journal
    Private moDataRows5() As DataRow       ' --> Alarm Log
    Private moDataRows6() As DataRow       ' --> Logon Log
    Private moDataRows7() As DataRow       ' --> Spec Change Log
    Private moStatus As DataTable
    Private miRecipeID As Integer   'Number of the current recipe
    Private miTrendID As Integer    'Number of the current trend view
    Private moLpTbl As DataTable
    Private moTrTbl As DataTable
    Private moErrLog As JalbeLia.JalbeLia

    'Form-Wide Globals
    Private miTimeMode As Integer 'relative batch time or absolute
    ''' <summary>
    ''' A VB Collection indexes from 1, not 0, and stays Nothing until it is created with New.
    ''' </summary>
    Private moZoomStack As Collection  'stack of Zoom-->View_Start-->View_End-->First_Point
    ''' <summary>
    ''' Until they are assigned, these hold the default Date value, so time arithmetic on them
    ''' before a read gives meaningless spans.
    ''' </summary>
    Private mdLogStartTime As Date 'starttime of the FIRST log recorded
    Private mdBatchStartTime As Date 'starttime of batch selected to view
    Private msViewName As String 'Name of the current tredn view group
    Private mbNewTrendView As Boolean
    Public Event ParentNotify As ParentNotifyEventHandler
    Public Event FormRenamed As FormRenamedEventHandler 'all menus for trend should be reloaded
    Private memImage As Bitmap
    Private PPD As PrintDialog      'This is the object that referneces the print dialog

    'These allow the form to use the PrintDocument object to draw in memory, render fonts and preview what it will look like

    Private WithEvents PD As PrintDocument

    ''' <summary>
    ''' ArrayList items are stored as Object and must be cast back to their type when read.
    ''' </summary>
    Private arUsrEv As ArrayList
    Private arAlmEv As ArrayList

#End Region


End Class

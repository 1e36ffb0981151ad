<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes the base Form release its window handle and child controls even
        ' when disposing the component container throws.
        Try
            ' disposing is False when called from the finalizer. Other managed objects may already
            ' be finalized then, so only the base class cleanup runs. components stays Nothing
            ' when no container-tracked component was added.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This runs on both paths and must come after the container is released.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnLock As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUnlock As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLabel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnComment As System.Windows.Forms.ToolStripButton
    Friend WithEvents mnuRunAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuStopAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pnlStatus As System.Windows.Forms.Panel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents btn As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnMode As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPGain As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnIGain As System.Windows.Forms.ToolStripButton

    Private msDBName As String                 'Holds the name of the database being used.
    Private miProgramID As Integer             'Identity to restore the program
    Private moGV As GlobalVariables.GlobalVar
    Private msViewName As String
#Region " Variables for Program Control "

    Private colButtons As Collection        'Collection of control buttons
    Private miRecipeID As Integer           'ID from recipe program is saved under
#End Region
#Region " Global Variables Related to Database "
    Private moDB As DbSetup.DatabaseSetup   'Allows access to database functions
#End Region
#Region " Click, Drag, and Drop Variables "
    Private msProgElement As String         'Which element is being added with the toolbar
    ''' <summary>
    ''' Drawing.Point is a structure, so this and the other point fields start at (0,0) rather than
    ''' Nothing. They hold copies, so changing one never moves a control.
    ''' </summary>
    Private mpStart As Drawing.Point        'Point where element drag begins.
    Private moTopLeftPt As Drawing.Point    'Top left point after new element is placed.
#End Region
    ''' <summary>
    ''' ArrayList is untyped, so items come back as Object and need a cast to their element type
    ''' when pasted.
    ''' </summary>
    Private moClipObj As ArrayList          'Clipboard contents.  Created on a CUT or COPY.
    Private moRightClickPt As Point         'Location where the right-click occurs on the mnuFormPopup.
    Private moErrForm As frmErrorMsg        'Error Messages displayed here.
    ''' <summary>
    ''' Declare a new ProgControl that can be used to place controls on the form.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents moPlaceTool As ProgControl

#Region " Events "
    Public Event FormRenamed As FormRenamedEventHandler
    Public Event ParentNotify As ParentNotifyEventHandler
    Public Event RequestUnlock As RequestUnlockEventHandler
#End Region

    ''' <summary>
    ''' Only the component container is released in Dispose. This bitmap is not part of it, so its
    ''' release rests with whatever code assigns or replaces it.
    ''' </summary>
    Private memImage As System.Drawing.Bitmap
    Private PPD As System.Windows.Forms.PrintDialog

End Class

Option Strict Off
Option Explicit On

Imports System.Drawing.Rectangle

Imports JalbeLia
Imports DbSetup

Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form

#Region " Form Events "

    ' Control Clicked and proceessed according to Context Menu option
    Private Sub btnValve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnValve.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub frmSynoptic_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' KeyPreview lets the form see key presses before the focused control, which the Delete
        ' handling in KeyUp depends on.
        Me.KeyPreview = True
        cmbColor.Focus()
    End Sub

    Private Sub frmSynoptic_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim oChildEventArgs As ChildFormEventArgs
        ' Only a new form is prompted for a name on close. A changed name triggers a full save and
        ' FormRenamed; an unchanged or empty name saves just the view name record. ParentNotify is
        ' raised in every case.
        If mbNewForm Then
            ' perform special close processing
            If (RenameView()) Then

                ' Save using new view name
                SaveSynopticViewToDB()

                oChildEventArgs = New ChildFormEventArgs(msViewName)
                oChildEventArgs.BatchName = msDBName
                RaiseEvent FormRenamed(Me, oChildEventArgs)
            Else
                SaveSynopticViewname()
            End If
        End If

        oChildEventArgs = New ChildFormEventArgs("Synoptic Closing")
        oChildEventArgs.BatchName = msDBName
        RaiseEvent ParentNotify(Me, oChildEventArgs)
    End Sub

    ' Rename view when closing a new form
    ' Check for unique name before allowing to continue
    Private Function RenameView() As Boolean
        Dim sNewName As String

        ' Keeps prompting until the entered name is not used by another view in the same batch or
        ' recipe.
        Do
            '// Prompt for viewname
            Dim oForm As New frmRenameView
            oForm.Viewname = msViewName
            oForm.ShowDialog()
            sNewName = oForm.Viewname
            oForm.Dispose()

            ' check to see if this view name is already being used
            If Not IsViewnameUsed(sNewName) Then Exit Do

            ' Error message  -- Must be unique!
            MsgBox(sNewName & " is already used as a synoptic view name in this " & msDBType & ".  Please enter a unique name.", MsgBoxStyle.OkOnly, "MellaVia Synoptic View")

        Loop

        ' Only replace value in case-sensitive way if its value has changed (otherwise case change will not be saved)
        If sNewName = "" Then
            ' An empty name counts as not renamed, so the caller keeps the current view name.
            Return False
        ElseIf sNewName <> msViewName Then
            msViewName = sNewName
            Return True
        Else
            Return False
        End If

    End Function

    ' Check to see if viewname is already used
    Private Function IsViewnameUsed(ByVal Name As String) As Boolean
        Dim colList As New ArrayList
        Dim objSqlInfo As SqlInformation
        ' A "Batch" view is read from the batch's own database; any other type uses the shared
        ' recipe database.
        If msDBType = "Batch" Then
            objSqlInfo = moDB.GetDb(colList, msDBName, "Synoptic")
        Else
            objSqlInfo = moDB.GetDb(colList, miRecipeID, "RecipeDatabase", "Synoptic")
        End If

        Dim item As DbSetup.Synoptic

        For i As Integer = 0 To colList.Count - 1
            item = CType(colList(i), DbSetup.Synoptic)
            ' The view's own SynopticID is excluded, so keeping its current name is not reported
            ' as a clash.
            If item.SynopticID <> miSynopticID And item.SynopticViewName = Name Then Return True
        Next

        Return False
    End Function

    ' Save segment information into database
    Private Sub SaveSynopticViewToDB()
        Try
            SaveSynopticViewname()

            ' save synoptic items
            ' New items do not have a primary key record yet - need that to save name
            ' 1. Save Control info  -- results in a RecordID for each new element
            ' 2. Save Line info     -- has RecordID embedded within the information
            For Each Element As SynElement In colSynCtrl
                SaveSynopticElementToDB(Element)
            Next

            For Each line As clsLine In colLines
                SaveSynopticLineToDB(line)
            Next
        Catch ex As Exception
            ' Errors are written to the log only when a logger is set; otherwise the exception is
            ' swallowed and the close continues.
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmSynoptic.SaveSynopticViewToDB - " & ex.ToString)
        End Try
    End Sub

    ' Save the view name record
    Private Sub SaveSynopticViewname()
        If moDB Is Nothing Then Exit Sub

        Dim moSegment As DbSetup.Synoptic = Nothing
        Dim blnView As Boolean = False

        Try
            Dim colList As New ArrayList
            Dim objSqlInfo As SqlInformation
            If msDBType = "Batch" Then
                objSqlInfo = moDB.GetDb(colList, miRecipeID, msDBName, "Synoptic")
            Else
                objSqlInfo = moDB.GetDb(colList, miRecipeID, "RecipeDatabase", "Synoptic")
            End If

            For j As Integer = 0 To colList.Count - 1
                moSegment = CType(colList(j), DbSetup.Synoptic)
                ' The view's own name record is the row with this SynopticID and Element "View";
                ' if none exists yet, a placeholder record is added below with zero coordinates
                ' and "none" fields.
                If moSegment.SynopticID = miSynopticID And moSegment.Element = "View" Then
                    blnView = True
                    Exit For
                End If
            Next j

            If blnView Then
                moSegment.SynopticViewName = msViewName         ' set the new view name
                If msDBType = "Batch" Then
                    objSqlInfo = moDB.UpdateDb(moSegment, msDBName, "Synoptic")
                Else
                    objSqlInfo = moDB.UpdateDb(moSegment, "RecipeDatabase", "Synoptic")
                End If
            Else            ' add a new view record
                moSegment = New DbSetup.Synoptic
                moSegment.SynopticViewName = msViewName
                moSegment.Element = "View"
                Dim noLoopID As Nullable(Of Decimal) = Nothing
                moSegment.LoopID = noLoopID
                moSegment.Param = "none"
                moSegment.Format = "none"
                moSegment.Color = "none"
                moSegment.X1 = 0
                moSegment.Y1 = 0
                moSegment.X2 = 0
                moSegment.Y2 = 0
                moSegment.RecipeID = miRecipeID
                moSegment.SynopticID = miSynopticID
                moSegment.UserName = ""

                If msDBType = "Batch" Then
                    moDB.AddDb(moSegment, msDBName, "Synoptic")
                Else
                    moDB.AddDb(moSegment, "RecipeDatabase", "Synoptic")
                End If
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmSynoptic.SaveSynopticViewName - " & ex.ToString)
        End Try

    End Sub

    ' Save single SynopticElement
    Private Sub SaveSynopticElementToDB(ByVal ctrl As SynElement)
        If moDB Is Nothing Then Exit Sub

        Try
            Dim colList As ArrayList
            Dim objSqlInfo As SqlInformation

            ' 1. initialize DB object
            Dim oSegment As New DbSetup.Synoptic

            ' Move image information to database object
            oSegment.SynopticViewName = msViewName
            oSegment.Element = ctrl.CtrlName
            ' A LoopID of -1 means no loop and is stored as a database null.
            If ctrl.LoopID = -1 Then
                Dim noLoopID As Nullable(Of Decimal) = Nothing
                oSegment.LoopID = noLoopID
            Else
                oSegment.LoopID = ctrl.LoopID
            End If
            oSegment.Param = ctrl.Param
            oSegment.Format = ctrl.DispFormat
            oSegment.X1 = ctrl.Left
            oSegment.Y1 = ctrl.Top
            ' For elements X2/Y2 store width and height, not an end point; lines store their end
            ' point in the same columns, so a loader must tell them apart by Element.
            oSegment.X2 = ctrl.Width
            oSegment.Y2 = ctrl.Height
            oSegment.DisplayHigh = ctrl.DispHigh
            oSegment.DisplayLow = ctrl.DispLow
            oSegment.Color = ctrl.Color.Name
            oSegment.RecipeID = miRecipeID
            oSegment.SynopticID = miSynopticID
            oSegment.UserName = ""


            ' add new record
            If ctrl.RecordID = -1 Then
                ' Set Color to NewCtrl to allow re-mapping of controls/lines from unique ID# to div# in database
                oSegment.Color = "NewCtrl"
                If msDBType = "Batch" Then
                    moDB.AddDb(oSegment, msDBName, "Synoptic")
                Else
                    moDB.AddDb(oSegment, "RecipeDatabase", "Synoptic")
                End If

                ' return new object -- check to see if it exists
                ' Does the record already exist??
                colList = New ArrayList
                If msDBType = "Batch" Then
                    objSqlInfo = moDB.GetDb(colList, miRecipeID, msDBName, "Synoptic")
                Else
                    objSqlInfo = moDB.GetDb(colList, miRecipeID, "RecipeDatabase", "Synoptic")
                End If

                For j As Integer = 0 To colList.Count - 1
                    oSegment = CType(colList(j), DbSetup.Synoptic)
                    ' Matching relies on only one row per view carrying the marker at a time; the
                    ' match stops the loop and leaves oSegment pointing at that database row,
                    ' which is then updated.
                    If oSegment.SynopticID = miSynopticID And oSegment.Color = "NewCtrl" Then
                        ' set object to existing object
                        ctrl.RecordID = oSegment.RecordID

                        ' set color to original value
                        oSegment.Color = ctrl.Color.Name
                        Exit For
                    End If
                Next j

                ' Error condition - check to see if record write failed
                If ctrl.RecordID = -1 Then
                    MsgBox("Add new synoptic record failed")
                    Return
                End If
            End If

            ' update record
            oSegment.RecordID = ctrl.RecordID
            If msDBType = "Batch" Then
                moDB.UpdateDb(oSegment, msDBName, "Synoptic")
            Else
                moDB.UpdateDb(oSegment, "RecipeDatabase", "Synoptic")
            End If

            ' error checking code to isolate failure
            If oSegment.Color = "NewCtrl" Then
                MsgBox("Error adding element-ctrl")
            End If


        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmSynoptic.SaveSynopticElementToDB - " & ex.ToString)
        End Try

    End Sub

    ' Save single SynopticLine
    Private Sub SaveSynopticLineToDB(ByVal line As clsLine)
        If moDB Is Nothing Then Exit Sub

        Try
            Dim colList As ArrayList
            Dim objSqlInfo As SqlInformation

            ' 1. initialize DB object
            Dim oSegment As New DbSetup.Synoptic

            ' Move image information to database object
            oSegment.SynopticViewName = msViewName
            oSegment.Element = "Line"
            Dim noLoopID As Nullable(Of Decimal) = Nothing
            oSegment.LoopID = noLoopID
            ' Lines reuse the element columns: Param holds the pen width and Format the end style,
            ' both as text.
            oSegment.Param = CStr(line.Width)
            oSegment.Format = CStr(line.EndStyle)
            oSegment.Color = line.Color.Name
            oSegment.X1 = line.PStart.X
            oSegment.Y1 = line.PStart.Y
            oSegment.X2 = line.PStop.X
            oSegment.Y2 = line.PStop.Y
            oSegment.RecipeID = miRecipeID
            oSegment.SynopticID = miSynopticID
            oSegment.UserName = ""


            ' add new record
            If line.RecordID = -1 Then
                ' Set Color to NewCtrl to allow re-mapping of controls/lines from unique ID# to div# in database
                oSegment.Color = "NewCtrl"
                If msDBType = "Batch" Then
                    moDB.AddDb(oSegment, msDBName, "Synoptic")
                Else
                    moDB.AddDb(oSegment, "RecipeDatabase", "Synoptic")
                End If

                ' return new object -- check to see if it exists
                ' Does the record already exist??
                colList = New ArrayList
                If msDBType = "Batch" Then
                    objSqlInfo = moDB.GetDb(colList, miRecipeID, msDBName, "Synoptic")
                Else
                    objSqlInfo = moDB.GetDb(colList, miRecipeID, "RecipeDatabase", "Synoptic")
                End If

                For j As Integer = 0 To colList.Count - 1
                    oSegment = CType(colList(j), DbSetup.Synoptic)
                    If oSegment.SynopticID = miSynopticID And oSegment.Color = "NewCtrl" Then
                        ' set object to existing object
                        line.RecordID = oSegment.RecordID
                        ' set color to original value
                        oSegment.Color = line.Color.Name
                        Exit For
                    End If
                Next j

                ' Error condition  - check to see if record write failed
                If line.RecordID = -1 Then
                    MsgBox("Add new synoptic line record failed")
                    Return
                End If

            End If

            ' update record
            oSegment.RecordID = line.RecordID
            If msDBType = "Batch" Then
                moDB.UpdateDb(oSegment, msDBName, "Synoptic")
            Else
                moDB.UpdateDb(oSegment, "RecipeDatabase", "Synoptic")
            End If

            ' error checking code to isolate failure
            If oSegment.Color = "NewCtrl" Then
                MsgBox("Error adding element-line")
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmSynoptic.SaveSynopticLineToDB - " & ex.ToString)
        End Try

    End Sub

    ' Clobber record from database
    Private Sub DeleteSynopticElement(ByVal RecordID As Integer)
        If moDB Is Nothing Then Exit Sub
        ' New items carry RecordID -1 and have no database row, so there is nothing to delete.
        If RecordID <= 0 Then Exit Sub

        Try
            Dim oSegment As New DbSetup.Synoptic
            oSegment.RecordID = RecordID
            If msDBType = "Batch" Then
                moDB.DeleteDb(oSegment, msDBName, "Synoptic")
            Else
                moDB.DeleteDb(oSegment, "RecipeDatabase", "Synoptic")
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmSynoptic.DeleteSynopticElement - " & ex.ToString)
        End Try
    End Sub

    Private Sub frmSynoptic_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Get Shift State of Keys
        If e.Shift Then mbShift = True
    End Sub

    Private Sub frmSynoptic_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Get Shift State of Keys
        mbShift = False

        If mbReadOnly Then Exit Sub        ' Do not show menu if in Read Only mode

        ' Delete removes the selected controls and lines in one step; neither runs in read-only
        ' mode.
        If e.KeyCode = Keys.Delete Then
            ' check for items to be deleted
            DeleteSelectedControls(False)
            DeleteSelectedLines(False)
        End If
    End Sub

#End Region

    ' On Load Event
    Private Sub frmSynoptic_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' set current selected values for dropdown values
        cmbColor.SelectedIndex = 0
        ' Setting SelectedIndex to 0 requires each combo box to already hold at least one item,
        ' otherwise it throws.
        cmbWidth.SelectedIndex = 0
        cmbStyle.SelectedIndex = 0

        ' disable menu option used only in Stage mode for Template Saving
        Me.mnuSaveTmp.Enabled = False       ' disabled until tmplate is loaded
    End Sub

#Region " Mouse Events "

    ' Mouse Down event
    Private Sub frmSynoptic_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        MouseDownHandler(e)
    End Sub

#End Region

#Region " Public Properties "

    Public ReadOnly Property Revision() As String
        Get
            Return VersionTracking.RevisionString
        End Get
    End Property

    ' Read Only Mode Property:
    ' Set this property to force file in Read Only mode.
    ' If FALSE then ReadOnly mode is only allowed if file is not in use by any batch.
    Public Property ReadOnlyMode() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                mbReadOnly = True

                ' Disable context menu items
                Me.ToolStrip1.Enabled = False

                ' disable items on status bar
                cmbColor.Enabled = False
                cmbWidth.Enabled = False
                cmbStyle.Enabled = False

            ElseIf Not mbRecipeInUse And Not mbBatchEnded Then
                mbReadOnly = False

                ' Enable context menu items
                Me.ToolStrip1.Enabled = True

                ' enable items on status bar
                cmbColor.Enabled = True
                cmbWidth.Enabled = True
                cmbStyle.Enabled = True
            End If

            SetFormTitle()      ' Change Form title
        End Set
    End Property

    ' Property to set display of EFT time as Decimal Hours or in A:BB format
    Public Property DisplayDecimalEFT() As Boolean
        Get
            Return mbDecHrs
        End Get
        Set(ByVal Value As Boolean)
            mbDecHrs = Value
        End Set
    End Property

#End Region

#Region " Event Definitions "

#End Region


End Class

Imports DbSetup
Imports JalbeLia.JalbeLia

Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form

#Region "Controls"

#End Region

#Region "Class Level Variables"

    ' The variable objects are used to assign values read
    ' from the database.

    ' Variables for site configuration
    Private msTemplateName As String = ""

    ' Variables controlling MouseHandler events
    Private mbMouseDown As Boolean = False
    Private mbMoved As Boolean = False
    Private miLineIndex As Integer = -1
    Private mbDrawLineChecked As Boolean = False

    ' Variables for drawing
    Private mbDrawing As Boolean = False
    Private mbSizerMoved As Boolean = False
    Private miDrawColor As Color = Color.Black
    Private miDrawWidth As Integer = 1
    Private msCtrlType As String = ""

    'Variables for toolbar buttons
    Private mbToolButtonChecked As Boolean = False
    Private mbDragging As Boolean = False
    Private miCtrlWidth As Integer = 0
    Private miCtrlHeight As Integer = 0

    ' Variables for the shift key
    Private mbShift As Boolean = False
    Private mbDecHrs As Boolean = False

    ' Variables for the recipe systems

    'Variable to indicate a new form being processed
    Private mbNewForm As Boolean = False

    'Variable to control when the top of the hour is
    Private miTimerCount As Integer = 0

    'Variable to indicate whether the system is read only
    Private mbReadOnly As Boolean = False
    Private mbRecipeInUse As Boolean = False

    'Variable to control when the view name is checked for updates

    'Variable to show when a batch is ended
    Private mbBatchEnded As Boolean = False

    'Control Dim for controlling the paste from the right-click menu
#End Region

#Region "Mouse Handler"

    ' Mouse handler common to the view and all ctrl's.
    Public Sub MouseDownHandler(ByVal e As MouseEventArgs)
        ' mbReadOnly is set only when the recipe is in use. Returning before any flag changes
        ' means no line or drag can start.
        If mbReadOnly = True Then
            Exit Sub
        End If

        ' Only the left button starts a line or a drag. A right press sets nothing, so MouseUp
        ' goes to the selection branch.
        If e.Button = MouseButtons.Left Then
            ' Are we in draw line mode?
            If mbDrawLineChecked Then
                mbDrawing = True

                ' Set the starting point of the line.
                moLineStart.X = e.X
                moLineStart.Y = e.Y
                ' The stop point starts equal to the start point. The first erase then draws a
                ' zero-length line, and a click with no movement reaches MouseUp with start equal
                ' to stop.
                moLineStop.X = e.X
                moLineStop.Y = e.Y

            ElseIf mbToolButtonChecked = True Then
                moTopLeftPt.X = e.X
                moTopLeftPt.Y = e.Y
                mbDragging = True
            End If
        End If
    End Sub

    ' Handles the event from the form.
    Private Sub frmSynoptic_MouseMove(ByVal sender As Object, ByVal e As  _
            System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        MouseMoveHandler(e)

    End Sub

    ' Mouse handler common to the view and all ctrl's.
    Public Sub MouseMoveHandler(ByVal e As MouseEventArgs)
        Dim ctrl As SynElement
        Dim g As Graphics
        Dim p As Pen
        Dim l1, l2, l3 As LineSeg

        Try
            ' While read-only, no rubber-band line or rectangle is drawn.
            If mbReadOnly = True Then
                Exit Sub
            End If
            ' Check if the condition has been entered to indicate that we are drawing
            ' a line with the mouse.
            If mbDrawLineChecked And mbDrawing Then
                g = Me.CreateGraphics

                ' Erase the previous line drawn.
                p = New Pen(Me.BackColor)
                g.DrawLine(p, moLineStart, moLineStop)

                ' Draw a temporary line from the start point to the cursor
                ' and continually draw it as the cursor is moved.
                p.Color = Color.Gray
                moLineStop.X = e.X
                moLineStop.Y = e.Y
                g.DrawLine(p, moLineStart, moLineStop)

                p.Dispose()
                g.Dispose()

                ' Each element's bounds go to GetIntersectionRect as a corner-to-corner segment.
                ' For example, Left 10, Top 20, Width 30, Height 40 gives (10,20)-(40,60).
                l1 = New LineSeg
                l2 = New LineSeg
                l1.X1 = moLineStart.X
                l1.Y1 = moLineStart.Y
                l1.X2 = moLineStop.X
                l1.Y2 = moLineStop.Y

                For Each ctrl In colSynCtrl
                    l2.X1 = ctrl.Left
                    l2.Y1 = ctrl.Top
                    l2.X2 = ctrl.Left + ctrl.Width
                    l2.Y2 = ctrl.Top + ctrl.Height
                    l3 = GetIntersectionRect(l1, l2)
                    ctrl.SetLinePos(l3.X1, l3.Y1, l3.X2, l3.Y2)
                Next    ' Next ctrl

            ElseIf mbToolButtonChecked And mbDragging Then
                g = Me.CreateGraphics
                p = New Pen(Me.BackColor)
                Dim pTo As Point
                Dim w As Integer = 0
                Dim h As Integer = 0

                ' Erase the previous rectangle drawn.
                If miCtrlWidth >= 0 Then
                    w = miCtrlWidth
                    pTo.X = moTopLeftPt.X
                Else
                    w = 0 - miCtrlWidth
                    pTo.X = moTopLeftPt.X - w
                End If

                If miCtrlHeight >= 0 Then
                    h = miCtrlHeight
                    pTo.Y = moTopLeftPt.Y
                Else
                    h = 0 - miCtrlHeight
                    pTo.Y = moTopLeftPt.Y - h
                End If
                g.DrawRectangle(p, pTo.X, pTo.Y, w, h)

                ' Draw a temporary rectangle and continually draw it as the cursor is moved.
                miCtrlWidth = e.X - moTopLeftPt.X
                miCtrlHeight = e.Y - moTopLeftPt.Y

                If miCtrlWidth >= 0 Then
                    w = miCtrlWidth
                    pTo.X = moTopLeftPt.X
                Else
                    w = 0 - miCtrlWidth
                    pTo.X = moTopLeftPt.X - w
                End If

                If miCtrlHeight >= 0 Then
                    h = miCtrlHeight
                    pTo.Y = moTopLeftPt.Y
                Else
                    h = 0 - miCtrlHeight
                    pTo.Y = moTopLeftPt.Y - h
                End If
                p.Color = Color.Gray
                g.DrawRectangle(p, pTo.X, pTo.Y, w, h)
                p.Dispose()
                g.Dispose()
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(LogType.ErrorLog, LogTargets.File, "Error in frmSynoptic.MouseMove - " & ex.ToString)
            End If
        End Try
    End Sub

    Private Sub frmSynoptic_MouseUp(ByVal sender As Object, ByVal e As  _
            System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        MouseUpHandler(e)

    End Sub

    Public Sub MouseUpHandler(ByVal e As MouseEventArgs)
        Dim ctrl As SynElement = Nothing
        Dim CurLine, ThisLine As clsLine
        Dim P As Point
        Dim i As Integer

        Try
            ' While read-only, clicks also cannot select lines or open either popup menu.
            If mbReadOnly = True Then
                Exit Sub
            End If
            ' Look to see if we are drawing a line.
            If mbDrawLineChecked And mbDrawing Then
                ' If we have a legitimate line to draw, then draw it.
                If (moLineStart.X <> moLineStop.X) Or (moLineStart.Y <> moLineStop.Y) Then

                    ' Build a line
                    CurLine = New clsLine(moLineStart, moLineStop, miDrawWidth, miDrawColor, miDrawStyle)
                    ' The line is added to the collection and saved before Refresh, so Paint draws
                    ' it from colLines.
                    colLines.AddNewLine(CurLine)
                    SaveSynopticLineToDB(CurLine)
                    Me.Refresh()
                Else
                    UnCheckAllButtons()
                    mbDrawLineChecked = False
                    Me.Cursor = Cursors.Arrow
                    For Each ctrl In colSynCtrl
                        ctrl.Cursor = Me.Cursor
                    Next
                    Me.Refresh()
                End If

                ' Now, hide the sizers on all controls and lines.
                For Each ctrl In colSynCtrl
                    ctrl.RemoveLines()
                Next
                mbDrawing = False
            ElseIf mbToolButtonChecked And mbDragging And e.Button = MouseButtons.Left Then
                'Make sure not to add element for click (not a drag)
                If (miCtrlWidth <> 0) Or (miCtrlHeight <> 0) Then
                    ctrl = colSynCtrl.AddNewElement(msCtrlType)
                    If ctrl IsNot Nothing Then
                        If miCtrlWidth >= 0 Then
                            ctrl.Width = miCtrlWidth
                            ctrl.Left = moTopLeftPt.X
                        Else
                            ctrl.Width = 0 - miCtrlWidth
                            ctrl.Left = moTopLeftPt.X - ctrl.Width
                        End If
                        If miCtrlHeight >= 0 Then
                            ctrl.Height = miCtrlHeight
                            ctrl.Top = moTopLeftPt.Y
                        Else
                            ctrl.Height = 0 - miCtrlHeight
                            ctrl.Top = moTopLeftPt.Y - ctrl.Height
                        End If
                        SaveSynopticElementToDB(ctrl)
                    End If
                Else        'Just a click - create element of preset size
                    ' A plain click keeps the size AddNewElement gave the element and only moves
                    ' its top-left corner to the click point. A Nothing return skips the save.
                    ctrl = colSynCtrl.AddNewElement(msCtrlType)
                    If Not ctrl Is Nothing Then
                        ctrl.Left = moTopLeftPt.X
                        ctrl.Top = moTopLeftPt.Y
                        SaveSynopticElementToDB(ctrl)
                    End If
                End If
                ' The extents go back to zero so the first erase of the next drag draws an empty
                ' rectangle. Tool mode ends after one element is placed.
                miCtrlWidth = 0
                miCtrlHeight = 0
                mbDragging = False
                UnCheckAllButtons()
                Me.Cursor = Cursors.Arrow
                ' This keeps the status panel above any element just added.
                pnlStatus.BringToFront()
                Me.Refresh()
            Else
                ' Unselect all check boxes and set the cursor.
                UnCheckAllButtons()
                Me.Cursor = Cursors.Arrow

                ' If we happen to be over a line, then select it.
                P.X = e.X
                P.Y = e.Y
                CurLine = Nothing
                ' Lines are checked in collection order, and the first one closer than 3 pixels is
                ' taken.
                For i = 0 To colLines.Count - 1
                    ThisLine = colLines.Item(i)
                    If ThisLine.DistanceToPointNoDiag(P) < 3 Then
                        CurLine = ThisLine
                        Exit For
                    End If
                Next i
                If CurLine IsNot Nothing Then
                    ' Without Shift, a left click on a line that is already selected only calls
                    ' ResetSizeMode. With Shift it removes just this line from the selection. A
                    ' right click keeps the selection and opens the line menu.
                    If CurLine.Selected Then
                        If e.Button = MouseButtons.Left Then
                            If mbShift = False Then
                                ResetSizeMode()
                            Else
                                ' Shift-event: Remove the line from the selected objects.
                                CurLine.Selected = False
                                CurLine.HideSizers()
                            End If
                        ElseIf e.Button = MouseButtons.Right Then
                            ' When right clicking on a line, bring up the formatting menu.
                            P.X = e.X
                            P.Y = e.Y
                            P = Me.PointToScreen(P)
                            mnuLinePopup.Show(P)
                        End If
                    Else
                        ' An unselected line is added to the selection with Shift, or replaces it
                        ' without Shift. A right click selects it before showing the menu.
                        If mbShift = False Then
                            ResetSizeMode()
                        End If
                        CurLine.Selected = True
                        CurLine.ShowSizers()

                        ' When right clicking on a line, bring up the formatting menu.
                        If e.Button = MouseButtons.Right Then
                            P.X = e.X
                            P.Y = e.Y
                            P = Me.PointToScreen(P)
                            mnuLinePopup.Show(P)
                        End If
                    End If
                Else
                    'Reset the sizing mode
                    If mbShift = False Then
                        ResetSizeMode()
                    End If
                    If e.Button = MouseButtons.Right Then
                        mbShift = False
                        'Right click from form
                        P.X = e.X
                        P.Y = e.Y
                        ' The client point is kept before converting to screen coordinates, so a
                        ' paste from the form menu lands where the user clicked.
                        moPastePoint = P
                        P = Me.PointToScreen(P)
                        mnuFormPopup.Show(P)
                    End If
                End If

                ' Every right click clears mbShift, so the next click is handled as unshifted.
                If e.Button = MouseButtons.Right Then
                    mbShift = False
                End If
            End If
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(LogType.ErrorLog, LogTargets.File, "Error in frmSynoptic.MouseUp - " & ex.ToString)
            End If
        End Try
    End Sub

    Private Sub frmSynoptic_Paint(ByVal sender As Object, ByVal e As  _
            System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim l As clsLine

        ' Only lines are painted here. The temporary rubber-band line and rectangle are drawn
        ' elsewhere, so any repaint removes them.
        For Each l In colLines
            l.DrawNoDiag(e.Graphics)
        Next l
    End Sub

#End Region

#Region "Toolbar Buttons"

    Private Sub btnAddBtl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddBtl.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnBarG_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBarG.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnFlowCtrl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFlowCtrl.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnHtEx_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLabel.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnMotor_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnPump_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPump.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTag.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnVessel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVessel.Click
        ToolBarButtonHandler(sender)
    End Sub

#End Region

#Region "Initialize Database Connect and Form Variables"
    ' Data base connection call if the synoptic is the main form
    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal SynopticID As Integer, _
            ByVal ErrLog As JalbeLia.JalbeLia)
        ' Initalizes the forms components
        InitializeComponent()

        ' Reassign the site configuration Values
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        moStatus = Nothing
        miSynopticID = SynopticID
        mbReadCfg = True

        ' Initalizes form controls, etc.
        InitializeSynopticFormControls()

        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(LogType.InformationLog, LogTargets.File, "frmSynoptic Created")
        End If
    End Sub

    ' Data base connection call if the form is called by a parent form
    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal SynopticID As Integer, _
            ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia)
        ' Initializes the forms components
        InitializeComponent()

        ' Reassign the Enterprise Configuration
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        ' Only the parent-form overloads supply a status table. The others leave moStatus Nothing
        ' until CurrentStatus is set.
        moStatus = CurrStat
        miSynopticID = SynopticID
        mbReadCfg = True

        ' Initalizes form controls, etc.
        InitializeSynopticFormControls()

        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(LogType.InformationLog, LogTargets.File, "frmSynoptic Created")
        End If

    End Sub

    ' Data base connection call if the synoptic is the main form and selecting a new template
    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal SynopticID As Integer, _
            ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String)
        ' Initializes the forms components
        InitializeComponent()

        ' Reassign the site configuration Values
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        moStatus = Nothing
        miSynopticID = SynopticID
        msViewName = DefName
        ' mbNewForm keeps DefName as the view name instead of the name stored with the synoptic.
        mbNewForm = True
        mbReadCfg = True

        ' Initalizes form controls, etc.
        InitializeSynopticFormControls()

        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(LogType.InformationLog, LogTargets.File, "frmSynoptic Created")
        End If
    End Sub

    ' Data base connection call if the form is called by a parent form and selecting a new template
    Public Sub New(ByVal DBName As String, ByVal DBType As String, ByVal SynopticID As Integer, _
            ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia, ByVal DefName As String)
        ' Initializes the forms components
        InitializeComponent()

        ' Reassign the Enterprise Configuration
        msDBName = DBName
        msDBType = DBType
        moErrLog = ErrLog
        moStatus = CurrStat
        miSynopticID = SynopticID
        msViewName = DefName
        mbNewForm = True
        mbReadCfg = True

        ' Initalizes form controls, etc.
        InitializeSynopticFormControls()

        If moErrLog IsNot Nothing Then
            moErrLog.LogEvent(LogType.InformationLog, LogTargets.File, "frmSynoptic Created")
        End If
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams
            cp.ClassStyle = 520
            CreateParams = cp
        End Get
    End Property

    'Data base connection call if for a parent form submit current status
    Public WriteOnly Property CurrentStatus() As DataTable
        Set(ByVal CurrStat As DataTable)
            ' This replaces the status table after construction. A parent can push fresh status
            ' without recreating the form.
            moStatus = CurrStat
        End Set
    End Property

    Private Sub InitializeSynopticFormControls()
        Dim DBInfo As SqlInformation
        Dim rConfig As DataRow

        Try
            ' The database object is created once and reused by the later reads.
            If moDB Is Nothing Then
                moDB = New DatabaseSetup(moErrLog)
            End If

            If moDB IsNot Nothing Then
                ' The Recipe is defined under the SynopticID

                ' Verify the database connection and if a form exists update it's current status. 
                moSynTbl = New DataTable

                ' A "Batch" view reads the Synoptic table from msDBName with recipe ID 0. Any
                ' other type reads it from "RecipeDatabase" for the current recipe.
                If msDBType = "Batch" Then
                    DBInfo = moDB.GetDb(False, moSynTbl, msDBName, "Synoptic")
                    miRecipeID = 0
                Else
                    miRecipeID = GetRecipeID()
                    mbRecipeInUse = GetRecipeInUse()

                    ' The read-only state and disabled toolbar and combos are set before loading,
                    ' so a view whose recipe is in use never accepts edits.
                    If mbRecipeInUse = True Then
                        mbReadOnly = True
                        ToolStrip1.Enabled = False
                        cmbColor.Enabled = False
                        cmbWidth.Enabled = False
                        cmbStyle.Enabled = False
                    End If

                    DBInfo = moDB.GetDb(CDec(miRecipeID), moSynTbl, "RecipeDatabase", "Synoptic")
                End If

                ' Only the first matching row is used. With no row, the view name is saved as a
                ' new record instead.
                Dim SynRows() As DataRow = moSynTbl.Select("SynopticID = '" & CStr(miSynopticID) & "'")

                'Read the synoptic information
                If SynRows.Length > 0 Then
                    rConfig = SynRows(0)
                    ' A new form keeps the name passed in.
                    If mbNewForm = False Then
                        msViewName = CStr(rConfig("SynopticViewName"))
                    End If
                Else
                    SaveSynopticViewname()
                End If

                ' The mouse handlers and Paint iterate these collections. If an earlier step
                ' throws, they stay Nothing and the error is only logged.
                colSynCtrl = New clsCtrlCollection(Me)

                ' Build the Lines Collections
                colLines = New clsLineCollection(Me)

                colButtons = New Collection
                colButtons.Add(btnLine)
                colButtons.Add(btnLpStat)
                colButtons.Add(btnBarG)
                colButtons.Add(btnPicture)
                colButtons.Add(btnLabel)
                colButtons.Add(btnTag)
                colButtons.Add(btnVessel)
                colButtons.Add(btnPump)
                colButtons.Add(btnFilter)
                colButtons.Add(btnValve)
                colButtons.Add(btnFlowCtrl)
                colButtons.Add(btnAddBtl)

                SetFormTitle()
                ' The timer starts last, once the collections and title are in place.
                Timer1.Enabled = True

            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(LogType.ErrorLog, LogTargets.File, "Error in frmSynoptic.InitializeSynFormControls - " & ex.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This returns the StartTime of the last EFT row. With no database object, or a StartTime that
    ''' is not a date, it returns the current time.
    ''' </summary>
    Private Function GetLastEFTReset() As Date

        ' If the connection is not opened, just return the current time, since
        ' we won't be hitting the database anyway.
        If moDB Is Nothing Then
            Return Date.Now
        End If

        ' Build Database
        Dim DBInfo As SqlInformation
        Dim datEFT As DateTime
        Dim rEFT As DataRow
        Dim dtEFT As DataTable

        Try
            dtEFT = New DataTable
            DBInfo = moDB.GetDb(False, dtEFT, msDBName, "EFT")
            ' An empty table makes this index -1 and throws. The Catch then shows a message box
            ' and returns the current time.
            rEFT = dtEFT.Rows(dtEFT.Rows.Count - 1)
            If IsDate(rEFT.Item("StartTime")) Then
                datEFT = CDate(rEFT.Item("StartTime"))
            Else
                datEFT = Date.Now
            End If
        Catch ex As System.Exception
            MsgBox("Error in ReadLastEFTTReset")
            datEFT = Date.Now
        End Try

        Return datEFT
    End Function

#End Region

End Class

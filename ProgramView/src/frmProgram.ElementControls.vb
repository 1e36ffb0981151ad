' Lets the user select, drag, connect, delete and open the program blocks and the links between
' them on the diagram form, using events raised through colProgCtrl for every block. A mouse press
' selects a block and records the start point in mpStart. Moves shift every selected block by the
' drag offset. Release either saves the new positions and snaps free inputs to nearby link ends,
' or finishes a link being drawn. Form-level flags (mbMouseDown, mbMoved, mbShift,
' mbDrawLineChecked, mbDrawing, mbReadOnly, mbLocked) carry state between these handlers, so the
' order down, move, up matters. Deletions follow link chains forward and remove each record from
' the database as well as from colLinks or colProgCtrl.
Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

    '*****************************************************************************************************
    '*****************************************************************************************************
    '**************************** PROGRAM CONTROL VARIABLES **********************************************
    '*****************************************************************************************************
    '*****************************************************************************************************
    'First section declares all variables necessary to access program controls.  Second
    'section is for control placement


    Private Sub colProgCtrl_Control_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles colProgCtrl.Control_DoubleClick
        'Handles double click events for Timepro and VB elements and all normal left/right
        'click events
        Dim Point As Point


        'Show readonly dialogs if the diagram is read only or locked
        If mbReadOnly Or mbLocked Then
            ' When the diagram cannot be edited, a double click only opens a viewer for TimePro or
            ' VB blocks, and any other block type does nothing. The popup menu is never shown in
            ' this case.
            If sender.Element = "TimePro" Then
                Dim TimeProForm As New frmTimepro
                TimeProForm.ProgramString = sender.ProgramText
                TimeProForm.ReadOnlyMode = True
                ' Effective-time fields are shown only for a batch database whose batch is still
                ' running, and they are measured from mdBatchStartTime.
                If msDBType = "Batch" And Not mbBatchEnded Then
                    TimeProForm.BatchStartTime = mdBatchStartTime
                    TimeProForm.ShowEFT = True
                    TimeProForm.DecimalEFT = mbDecEFT
                Else
                    TimeProForm.ShowEFT = False
                End If
                TimeProForm.ShowDialog()
                TimeProForm.Dispose()
            ElseIf sender.Element = "VB" Then
                'Display VBScript code in read only mode
                Dim VBScriptForm As New VBScriptEngine.clsScriptEng
                VBScriptForm.ScriptCode = sender.ProgramText
                VBScriptForm.Edit(True)
                VBScriptForm.Dispose()
            End If
            ' Leaving here keeps read-only or locked diagrams from reaching the edit popup below.
            Exit Sub
        End If

        'Display element popup menu with options
        Try
            'Determine location for popup menu
            Point.X = sender.Left + (sender.Width \ 2)
            ' Integer division centres the menu on the block, so a block at Left 40 with Width 101
            ' gives X = 40 + 50 = 90, converted to screen coordinates on the next line.
            Point.Y = sender.Top + (sender.height \ 2)
            Point = Me.PointToScreen(Point)
            'Save references to the form - omitted code may result in a loss of reference
            mbMoved = True
            ' moSelCtrl is the block that the popup menu commands act on, so it must be set before
            ' the menu is shown.
            moSelCtrl = sender
            ShowControlPopup(sender, Point)
        Catch exc As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.errors, JalbeLia.JalbeLia.LogTargets.db, _
                    "Error in frmProgram.colProgCtrlDblClick - " + exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Starts with all three optional items hidden and then shows only the ones that fit the block
    ''' type. Run and Stop are shown for the five loop-parameter types, Edit for TimePro and VB, and
    ''' none of them for other types.
    ''' </summary>
    Private Sub ShowControlPopup(ByVal ctrl As ProgControl, ByVal P As Point)
        'Shows control popup menu

        mnuRunElement.Visible = False
        mnuStopElement.Visible = False
        mnuEditControl.Visible = False
        If ctrl.Element = "UserLp" Or ctrl.Element = "SetPt" Or ctrl.Element = "PGain" _
            Or ctrl.Element = "IGain" Or ctrl.Element = "Mode" Then
            mnuRunElement.Visible = True
            mnuStopElement.Visible = True
        ElseIf ctrl.Element = "TimePro" Or ctrl.Element = "VB" Then
            mnuEditControl.Visible = True
        End If
        mnuPBlkPopup.Show(P)
    End Sub

    ''' <summary>
    ''' mbShift lets a mouse press add to the current selection instead of replacing it.
    ''' </summary>
    Private Sub colProgCtrl_Control_KeyDown(ByVal sender As ProgControl, ByVal e As System.Windows.Forms.KeyEventArgs) Handles colProgCtrl.Control_KeyDown
        'Handles keydown events in the program blocks
        If e.Shift Then mbShift = True
    End Sub

    ''' <summary>
    ''' Any key release clears the flag, not only Shift.
    ''' </summary>
    Private Sub colProgCtrl_Control_KeyUp(ByVal sender As ProgControl, ByVal e As System.Windows.Forms.KeyEventArgs) Handles colProgCtrl.Control_KeyUp
        'Handles keyup events in the program blocks
        mbShift = False
    End Sub

    Private Sub colProgCtrl_Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colProgCtrl.Control_MouseDown
        'Handles all mouse down events for all program blocks
        If mbReadOnly Or mbLocked Then Exit Sub
        ' Only the left button starts a drag or a link. The right button is handled by the check
        ' after this block.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' A block that already shows its sizers begins with mbMoved False. MouseUp uses that
            ' to treat a click with no drag as a deselect. An unselected block starts with mbMoved
            ' True, so its position is saved on release.
            If sender.SizersOn Then
                mbMoved = False
            Else
                mbMoved = True
                ' Without Shift, ResetSizeMode runs before this block is put into size mode. With
                ' Shift held, the earlier selection is left as it is.
                If mbShift = False Then ResetSizeMode()
            End If
            ' mpStart is relative to the block, not the form. MouseMove compares later
            ' block-relative positions against it.
            mpStart.X = e.X
            mpStart.Y = e.Y
            mbMouseDown = True
            If mbDrawLineChecked Then   'If creating new line, begin
                ' Link coordinates are converted from block-relative to form client coordinates by
                ' adding the block's Left and Top.
                StartLinkDraw(sender.Left + e.X, sender.Top + e.Y)
            Else
                SetSizeMode(sender)
            End If
        End If
        ' A right click on an unselected block without Shift makes it the only target before
        ' MouseUp shows the popup.
        If mbShift = False And e.Button = Windows.Forms.MouseButtons.Right And Not sender.Selected Then
            'Reset the size mode if the current control is not selected
            ResetSizeMode()
            SetSizeMode(sender)
        End If
    End Sub

    Private Sub colProgCtrl_Control_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles colProgCtrl.Control_MouseEnter
        'Handles mouse enter events for all program blocks
        Dim msg As String
        Dim Point As Point

        ' Hints appear only for the five loop-parameter block types, and only while no button is
        ' held, so they do not pop up during a drag.
        If Not mbMouseDown And (sender.Element = "UserLp" Or sender.Element = "SetPt" _
            Or sender.Element = "PGain" Or sender.Element = "IGain" Or sender.Element = "Mode") Then

            ' In a batch database, the block's own ErrorText takes priority over the generic
            ' syntax message. An active block that fails its syntax check gets the fixed message.
            ' Otherwise nothing is shown.
            If msDBType = "Batch" And sender.ErrorText <> "" Then
                msg = sender.ErrorText
            ElseIf sender.Active And Not sender.SyntaxOK Then
                msg = "Syntax Error:  The control diagram is missing a connection or a necessary input has not been defined."
            Else : msg = ""
            End If

            'Display message if necessary
            If msg <> "" Then
                ' The previous hint form is closed first so only one hint is ever shown.
                If moErrForm IsNot Nothing Then
                    moErrForm.Close()
                    moErrForm = Nothing
                End If
                moErrForm = New frmErrorMsg
                moErrForm.lblErr.Text = msg
                'Get the coordinates of the left corner of the block
                Point.X = sender.Left
                Point.Y = sender.Top
                Point = Me.PointToScreen(Point)
                moErrForm.Show()
                ' Places the hint with its right edge on the block's right edge, just below the
                ' block. For example, a block at screen X 500 with Width 120 and a hint 300 wide
                ' puts the hint's Left at 320.
                moErrForm.Left = Point.X + sender.Width - moErrForm.Width
                moErrForm.Top = Point.Y + sender.Height
            End If
        End If
    End Sub

    Private Sub colProgCtrl_Control_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles colProgCtrl.Control_MouseLeave
        'Handles mouse leave events for all program blocks
        'Close error form if necessary
        If moErrForm IsNot Nothing Then
            moErrForm.Close()
            moErrForm = Nothing
        End If
    End Sub

    Private Sub colProgCtrl_Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colProgCtrl.Control_MouseMove
        'Handles all mouse move events for all program blocks
        If mbReadOnly Or mbLocked Then Exit Sub
        ' Dragging happens only after a press on a block and while not in line-drawing mode. A
        ' drag started on an unselected block moves nothing.
        If mbMouseDown And Not mbDrawLineChecked Then
            If sender Is Nothing = False Then
                ' e is relative to the block, and the block moves with each step. The offset from
                ' the unchanged mpStart is therefore the step since the last move, not the total
                ' drag.
                If sender.Selected And (e.X <> mpStart.X Or e.Y <> mpStart.Y) Then
                    For Each oCtrl As ProgControl In colProgCtrl.Items
                        'Move all of the selected controls
                        If oCtrl.Selected Then
                            ' XPos and YPos are diagram coordinates that include the scroll
                            ' offset. Left and Top are set from them after clamping. With
                            ' HScrollBar1.Value 100, ClientSize.Width 800, block Width 120 and
                            ' scrollbar width 17, XPos is kept between 100 and 763, so Left stays
                            ' between 0 and 663.
                            oCtrl.XPos = oCtrl.XPos + e.X - mpStart.X
                            If oCtrl.XPos < HScrollBar1.Value Then
                                oCtrl.XPos = HScrollBar1.Value
                            ElseIf oCtrl.XPos > Me.ClientSize.Width - oCtrl.Width - VScrollBar1.Width + HScrollBar1.Value Then
                                oCtrl.XPos = Me.ClientSize.Width - oCtrl.Width - VScrollBar1.Width + HScrollBar1.Value
                            End If
                            oCtrl.YPos = oCtrl.YPos + e.Y - mpStart.Y
                            ' The top limit leaves room for the toolstrip, and the bottom limit
                            ' leaves room for the toolstrip and the horizontal scrollbar.
                            If oCtrl.YPos < ToolStrip1.Height + VScrollBar1.Value Then
                                oCtrl.YPos = ToolStrip1.Height + VScrollBar1.Value
                            ElseIf oCtrl.YPos > Me.ClientSize.Height - ToolStrip1.Height - _
                                HScrollBar1.Height - oCtrl.Height + VScrollBar1.Value Then
                                oCtrl.YPos = Me.ClientSize.Height - ToolStrip1.Height - _
                                    HScrollBar1.Height - oCtrl.Height + VScrollBar1.Value
                            End If
                            oCtrl.Left = oCtrl.XPos - HScrollBar1.Value
                            oCtrl.Top = oCtrl.YPos - VScrollBar1.Value
                            ' Setting mbMoved makes MouseUp save the new positions to the
                            ' database.
                            mbMoved = True
                            'make sure that the sizers show on the new control
                            oCtrl.ShowSizers()
                            'Move the links attached to the current control
                            MoveAttachedLinks(oCtrl, False)
                        End If
                    Next
                End If
            End If
        End If
        If mbDrawLineChecked And mbDrawing Then
            ' Passes form coordinates of the pointer to the rubber-band line being drawn.
            MoveLinkDraw(sender.Left + e.X, sender.Top + e.Y)
        End If
    End Sub

    Private Sub colProgCtrl_Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colProgCtrl.Control_MouseUp
        'Handles all mouse up events for all program blocks
        Try
            If mbReadOnly Or mbLocked Then Exit Sub
            ' Cleared before anything else so later MouseMove events stop dragging, even if the
            ' rest of this handler fails.
            mbMouseDown = False
            If mbDrawLineChecked And mbDrawing And e.Button = Windows.Forms.MouseButtons.Left Then
                'If here, we're drawing a line and the mouse was released already starting
                Dim gr As Drawing.Graphics
                Dim myPen As Drawing.Pen
                gr = Me.CreateGraphics
                myPen = New Drawing.Pen(Me.BackColor)
                Dim pa, pb As New Point
                'First undraw the line and free memory
                pa.X = moLinkStart.X - HScrollBar1.Value
                pa.Y = moLinkStart.Y - VScrollBar1.Value
                pb.X = moLinkStop.X - HScrollBar1.Value
                pb.Y = moLinkStop.Y - VScrollBar1.Value
                myPen.Dispose()
                myPen = New Drawing.Pen(Me.BackColor)
                gr.DrawLine(myPen, pa, pb)
                myPen.Dispose()
                gr.Dispose()

                'Now add it to the control if needed
                EndLinkDraw(sender.Left + e.X, sender.Top + e.Y)
            Else
                ' Right release clears the toolbar mode and shows the popup at the pointer. The
                ' movement check below still runs after it.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UnCheckAllButtons()
                    Me.Cursor = Cursors.Arrow
                    mbShift = False
                    If Not sender Is Nothing Then
                        Dim pa As Point
                        pa.X = sender.Left + e.X
                        pa.Y = sender.Top + e.Y
                        pa = Me.PointToScreen(pa)
                        moSelCtrl = sender
                        ShowControlPopup(sender, pa)
                    End If
                End If
                If mbMoved Then
                    'If a control is moved then update the position in the database
                    For Each oCtrl As ProgControl In colProgCtrl.Items
                        If oCtrl.Selected Then
                            SaveProgramElementToDB(oCtrl)
                            SaveAttachedLinksToDB(oCtrl)
                        End If
                    Next

                    ' Only the block under the pointer is checked for snapping onto free link
                    ' ends.
                    ConnectToAdjacentLink(sender)

                    mbMoved = False
                    Me.Refresh()
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    ' A left click on an already selected block with no drag toggles it back to
                    ' unselected.
                    If sender.SizersOn Then
                        'If a contol is only selected (no move) then hide the sizers
                        sender.HideSizers()
                        sender.Selected = False
                        sender.Cursor = Cursors.Arrow
                    End If
                End If
            End If

        Catch exc As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.errors, JalbeLia.JalbeLia.LogTargets.db, _
                    "Error in frmProgram.colProgCtrlMouseUp - " + exc.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' For each of up to four inputs that has no link yet, computes the input's point in diagram
    ''' coordinates from the block's default indexer (X offset) and InY (Y offset), plus position
    ''' and scroll. It then looks for a link whose output end is unattached and ends near that
    ''' point. The first acceptable match per input is attached and both records are saved.
    ''' </summary>
    Private Sub ConnectToAdjacentLink(ByVal ctrl As ProgControl)
        'Determine if any inputs are near an available output
        Dim oLink As clsLink
        Dim pt As New Point, x, y As Integer

        For i As Integer = 0 To 3
            If ctrl.InLink(i) = 0 AndAlso ctrl(i) IsNot Nothing Then
                x = ctrl(i) + ctrl.Left + Me.HScrollBar1.Value
                If ctrl.InY(i) IsNot Nothing Then
                    y = ctrl.InY(i) + ctrl.Top + Me.VScrollBar1.Value
                    For Each oLink In colLinks.Items
                        If oLink.OutputID = 0 Then
                            ' Squared distance under 130 means within about 11 pixels. For
                            ' example, dx 8 and dy 8 give 128 and connect, while dx 9 and dy 7
                            ' give exactly 130 and do not.
                            If (oLink.PStop.X - x) * (oLink.PStop.X - x) + (oLink.PStop.Y - y) * (oLink.PStop.Y - y) < 130 Then
                                'Found one, make the connection
                                'Make sure connection won't cause loop
                                If IsCircularReference(ctrl, oLink.InputID) Then
                                    MsgBox("This connection cannot be made because it would complete a circular reference.", MsgBoxStyle.OkOnly, "MellaVia Program Editor")
                                Else
                                    ' Both sides of the connection are updated. The block records
                                    ' the link in InLink, and the link records the block and input
                                    ' index. The link end is moved exactly onto the input point.
                                    ctrl.InLink(i) = oLink.RecordID
                                    SaveProgramElementToDB(ctrl)
                                    oLink.OutputID = ctrl.RecordID
                                    oLink.OutIndex = i
                                    pt = New Point(x, y)
                                    oLink.PStop = pt
                                    SaveProgramLinkToDB(oLink)
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The scan restarts from the start after each deletion instead of removing items inside the
    ''' For Each. The outer loop ends because each pass clears one Selected flag. A selected block
    ''' whose RecordID is not positive is only deselected and stays on the diagram.
    ''' </summary>
    Private Sub DeleteSelectedControls()
        'Deletes all selected controls from the display
        Dim ctrl As ProgControl
        Dim lnk As clsLink

        Try
            Dim selectCtrl As ProgControl
            Do
                selectCtrl = Nothing
                For Each ctrl In colProgCtrl.Items
                    If ctrl.Selected Then
                        selectCtrl = ctrl
                        Exit For
                    End If
                Next
                If selectCtrl IsNot Nothing Then
                    With selectCtrl
                        .Selected = False
                        .HideSizers()
                        If .RecordID > 0 Then
                            'Delete all links to the control
                            For i As Integer = 0 To 3
                                ' Incoming links are kept but detached, with their output reset to
                                ' 0, so their source side survives.
                                If .InLink(i) > 0 AndAlso colLinks(.InLink(i)) IsNot Nothing Then
                                    colLinks(.InLink(i)).OutputID = 0
                                    SaveProgramLinkToDB(colLinks(.InLink(i)))
                                End If
                            Next
                            'Delete all links from the control
                            Do
                                lnk = Nothing
                                ' Outgoing links are found one at a time and removed with their
                                ' forward chain. The search repeats until no link has this block
                                ' as its input.
                                For Each oLink As clsLink In colLinks.Items
                                    If oLink.InputID = selectCtrl.RecordID Then
                                        lnk = oLink
                                    End If
                                Next
                                If lnk IsNot Nothing Then
                                    DeleteForwardLinks(lnk)
                                End If
                            Loop Until lnk Is Nothing
                            'Now delete the control itself
                            DeleteProgramElement(selectCtrl.RecordID)
                            ' A UserLp block also owns a user loop, which is removed by its
                            ' LoopID1.
                            If selectCtrl.Element = "UserLp" Then
                                RemoveUserLoop(selectCtrl.LoopID1)
                            End If
                            colProgCtrl.Remove(selectCtrl.RecordID)
                            selectCtrl.Dispose()
                        End If
                    End With
                End If
            Loop Until selectCtrl Is Nothing
            Me.Cursor = System.Windows.Forms.Cursors.Arrow
        Catch exc As Exception
            MsgBox(exc.ToString + " - " + exc.StackTrace)
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.errors, JalbeLia.JalbeLia.LogTargets.db, _
                    "Error in frmProgram.DeleteSelectedControls - " + exc.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Works like DeleteSelectedControls: one selected link per pass, rescanning until none remain.
    ''' The syntax state is refreshed once at the end.
    ''' </summary>
    Private Sub DeleteSelectedLinks()
        'Delete all selected links from the display
        Dim oLink As clsLink

        Try
            Dim selectLink As clsLink
            Do
                selectLink = Nothing
                For Each oLink In colLinks.Items
                    If oLink.Selected Then
                        selectLink = oLink
                        Exit For
                    End If
                Next
                If selectLink IsNot Nothing Then
                    selectLink.Selected = False
                    ' A link's InputID can name another link record. That upstream segment is
                    ' detached by zeroing its OutputID, so it is not deleted with this one.
                    If selectLink.InputID > 0 AndAlso colLinks(selectLink.InputID) IsNot Nothing Then
                        colLinks(selectLink.InputID).OutputID = 0
                        SaveProgramLinkToDB(colLinks(selectLink.InputID))
                    End If
                    DeleteForwardLinks(selectLink)
                End If
            Loop Until selectLink Is Nothing
            UpdateProgramSyntax()
            Me.Cursor = System.Windows.Forms.Cursors.Arrow
        Catch exc As Exception
            MsgBox(exc.ToString + " - " + exc.StackTrace)
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.errors, JalbeLia.JalbeLia.LogTargets.db, _
                    "Error in frmProgram.DeleteSelectedLinks - " + exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Follows OutputID through colLinks while it names a link, deleting each segment from the
    ''' database and the collection. The first OutputID that is not a link is taken as a block, and
    ''' that block's input at the last OutIndex is cleared. The starting link is deleted last.
    ''' </summary>
    Private Sub DeleteForwardLinks(ByVal link As clsLink)
        'Recursive procedure to delete all links that lie forward of the current link
        Dim ctrl As ProgControl
        Dim oLink As clsLink
        Dim nID, idx As Integer

        nID = link.OutputID
        idx = link.OutIndex
        Do
            oLink = colLinks(nID)
            If oLink IsNot Nothing Then
                nID = oLink.OutputID
                idx = oLink.OutIndex
                DeleteProgramElement(oLink.RecordID)
                colLinks.Remove(oLink.RecordID)
                oLink.Dispose()
            End If
        Loop Until oLink Is Nothing
        ' A zero OutputID means the chain ended unattached, so no block needs updating.
        If nID > 0 Then
            'Remove line from control
            ctrl = colProgCtrl(nID)
            If ctrl IsNot Nothing Then
                ctrl.InLink(idx) = 0
                SaveProgramElementToDB(ctrl)
            End If
        End If
        DeleteProgramElement(link.RecordID)
        colLinks.Remove(link.RecordID)
        link.Dispose()
    End Sub

    ''' <summary>
    ''' Links and blocks are both rows in the Program table. The table is read from msDBName for
    ''' batch databases and from RecipeDatabase otherwise. Nothing happens without a database
    ''' connection or for a non-positive RecordID, such as an unsaved item.
    ''' </summary>
    Private Sub DeleteProgramElement(ByVal RecordID As Integer)
        'Deletes a program element from the database
        If moDB Is Nothing Then Exit Sub
        If RecordID <= 0 Then Exit Sub

        Try
            Dim oProg As New DbSetup.Program
            oProg.RecordID = RecordID
            If msDBType = "Batch" Then
                'Batchware
                moDB.DeleteDb(oProg, msDBName, "Program")
            Else
                'Recipeware
                moDB.DeleteDb(oProg, "RecipeDatabase", "Program")
            End If
            'Batch or Recipe

            UpdateProgramSyntax()
        Catch exc As Exception
            MsgBox(exc.ToString + " - " + exc.StackTrace)
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.errors, JalbeLia.JalbeLia.LogTargets.db, _
                    "Error in frmProgram.DeleteProgramElement - " + exc.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Puts a block into the selected state with sizers and a move cursor. Callers that want a
    ''' single selection call ResetSizeMode first.
    ''' </summary>
    Private Sub SetSizeMode(ByVal Ctrl As ProgControl)
        'Sets the specified control to its selected formatting

        If Ctrl Is Nothing Then Exit Sub

        Try
            Ctrl.ShowSizers()
            Ctrl.Selected = True
            Ctrl.Cursor = System.Windows.Forms.Cursors.SizeAll
            Me.Refresh()
        Catch exc As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.errors, JalbeLia.JalbeLia.LogTargets.db, _
                    "Error in frmProgram.SetSizeMode - " + exc.ToString)
        End Try
    End Sub

End Class

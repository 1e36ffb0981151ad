' Lets the user build a program diagram on this form by placing element blocks and drawing links
' between them, and stores each element, link and the view name as rows in a "Program" table. Each
' save picks the batch database named by msDBName or the recipe database, depending on msDBType.
' Toolbar clicks set the mode flags (mbToolButtonChecked, mbDrawLineChecked, mbDragging,
' mbDrawing), and UnCheckAllButtons clears them. The mouse down, move and up handlers read those
' flags to drag out a new block, draw a link, or select links. After edits, UpdateProgramSyntax
' re-checks block inputs, and closing the form saves the view name and notifies the parent.
Imports GlobalsVariables.GlobalVariables
Imports GlobalsVariables.GlobalModule
Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

#Region " Draw Links and program elements on form "

    ''' <summary>
    ''' Writes one link as a "Link" row. A link with RecordID 0 is inserted first and then found
    ''' again to learn its record id. Every link then gets a full update from the freshly built
    ''' object, so all stored fields are overwritten with the link's current geometry and endpoints.
    ''' </summary>
    Private Sub SaveProgramLinkToDB(ByVal link As clsLink)

        If moDB Is Nothing Then Return

        Try
            Dim program As New DbSetup.Program
            Dim sql As DbSetup.SqlInformation
            Dim arrList As ArrayList
            Dim i As Int32

            program.RecipeID = miRecipeID
            program.ProgramID = miProgramID
            program.ProgramViewName = msViewName
            program.Element = "Link"
            program.Active = True
            program.LoopID1 = Nothing
            program.LoopID1 = Nothing
            program.Param1 = ""
            program.Param2 = ""
            program.X1 = link.PStart.X
            program.Y1 = link.PStart.Y
            program.X2 = link.PStop.X
            program.Y2 = link.PStop.Y
            ' Input1 holds the link's InputID, Input2 its OutputID and Input3 its OutIndex, so
            ' these columns carry the link's connections when the row is read back.
            program.Input1 = link.InputID
            program.Input2 = link.OutputID
            program.Input3 = link.OutIndex
            program.Input4 = 0
            program.ProgramText = ""
            program.Value = 0

            ' RecordID 0 marks a link that has never been stored.
            If link.RecordID = 0 Then    'this is a new line

                ' This marker in Comments is how the reload below tells the just-inserted row
                ' apart from the others for this recipe, since the insert call's result is not
                ' used.
                program.Comments = "~New~Prog~Record~"

                'Need to add new record
                If msDBType = "Batch" Then
                    moDB.AddDb(program, msDBName, "Program")
                Else
                    moDB.AddDb(program, "RecipeDatabase", "Program")
                End If
                'Get back the new record with the record id
                arrList = New ArrayList
                If msDBType = "Batch" Then
                    sql = moDB.GetDb(arrList, miRecipeID, msDBName, "Program")
                Else
                    sql = moDB.GetDb(arrList, miRecipeID, "RecipeDatabase", "Program")
                End If
                ' The first row with this ProgramID and the marker wins. Taking its RecordID also
                ' replaces program with the loaded row, whose Comments is then cleared so the
                ' update below removes the marker.
                For i = 0 To arrList.Count - 1
                    program = arrList(i)
                    If program.ProgramID = miProgramID And program.Comments = "~New~Prog~Record~" Then
                        link.RecordID = program.RecordID
                        program.Comments = ""
                        Exit For
                    End If
                Next
                ' If no marked row came back, the update and the syntax refresh are both skipped.
                If link.RecordID = 0 Then
                    MsgBox("Add new synoptic line record failed")
                    Exit Try
                End If

            End If
            program.RecordID = link.RecordID
            'update the record
            If msDBType = "Batch" Then
                moDB.UpdateDb(program, msDBName, "Program")
            Else
                moDB.UpdateDb(program, "RecipeDatabase", "Program")
            End If
            If program.Comments = "~New~Prog~Record~" Then
                MsgBox("Error adding element-line")
            End If

            ' Links change which inputs are connected, so block syntax flags are recomputed after
            ' every successful save.
            UpdateProgramSyntax()

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.SaveProgramLinkToDB - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one "View" row per program holding the view name. It loads all rows for the recipe and
    ''' renames the first View row whose ProgramID matches. If there is none, it inserts a new View
    ''' row with zero coordinates and "none" parameters.
    ''' </summary>
    Private Sub SaveProgramViewname()
        Dim prog As DbSetup.Program = Nothing
        Dim sql As DbSetup.SqlInformation
        Dim i As Integer
        Dim list As ArrayList
        Dim bFound As Boolean = False

        If moDB Is Nothing Then Return
        Try

            list = New ArrayList
            If msDBType = "Batch" Then
                sql = moDB.GetDb(list, miRecipeID, msDBName, "Program")
            Else
                sql = moDB.GetDb(list, miRecipeID, "RecipeDatabase", "Program")
            End If
            For i = 0 To list.Count - 1
                prog = list(i)
                If prog.ProgramID = miProgramID And prog.Element = "View" Then
                    bFound = True
                    Exit For
                End If
            Next
            If bFound Then
                'Update the view record
                prog.ProgramViewName = msViewName
                If msDBType = "Batch" Then
                    moDB.UpdateDb(prog, msDBName, "Program")
                Else
                    moDB.UpdateDb(prog, "RecipeDatabase", "Program")
                End If
            Else
                'Insert the required view record
                prog = New DbSetup.Program
                prog.RecipeID = miRecipeID
                prog.ProgramID = miProgramID
                prog.ProgramViewName = msViewName
                prog.Element = "View"
                prog.LoopID1 = Nothing
                prog.LoopID2 = Nothing
                prog.Param1 = "none"
                prog.Param2 = "none"
                prog.X1 = 0
                prog.Y1 = 0
                prog.X2 = 0
                prog.Y2 = 0
                prog.Input1 = 0
                prog.Input2 = 0
                prog.Input3 = 0
                prog.Input4 = 0
                prog.Value = 0
                prog.Comments = ""
                prog.ProgramText = ""
                If msDBType = "Batch" Then
                    moDB.AddDb(prog, msDBName, "Program")
                Else
                    moDB.AddDb(prog, "RecipeDatabase", "Program")
                End If
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.SaveProgramViewName - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes. First, InpWarning is cleared on every block. Then only SetPt, UserLp,
    ''' PGain, IGain and Mode blocks get SyntaxOK recomputed and are repainted. Any InpWarning still
    ''' set afterwards was set during the second pass. Other block kinds keep their existing
    ''' SyntaxOK.
    ''' </summary>
    Private Sub UpdateProgramSyntax()
        Dim ctl As ProgControl

        For Each ctl In colProgCtrl.Items
            ctl.InpWarning = False
        Next

        For Each ctl In colProgCtrl.Items
            If ctl.Element = "SetPt" Or ctl.Element = "UserLp" Or ctl.Element = "PGain" Or _
                ctl.Element = "IGain" Or ctl.Element = "Mode" Then

                'Check syntax and update display
                ctl.SyntaxOK = InputRequirementsSatisfied(ctl)
                ctl.Refresh()

            End If
        Next

    End Sub

#End Region

#Region "Detection of form, tool and link clicks, movement, etc"

    ''' <summary>
    ''' With KeyPreview on, the form receives key events before its child controls whenever it is
    ''' activated.
    ''' </summary>
    Private Sub frmProgram_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.KeyPreview = True
    End Sub

    ''' <summary>
    ''' Only the left button starts an action, and nothing happens when the view is read-only or
    ''' locked. In tool mode, the drag's anchor corner is the preview block's position, if one
    ''' exists, because MouseMove keeps that block under the cursor. Otherwise the anchor is the
    ''' click point. The size starts at zero.
    ''' </summary>
    Private Sub frmProgram_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        If mbReadOnly Or mbLocked Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If mbDrawLineChecked Then
                StartLinkDraw(e.X, e.Y)
            ElseIf mbToolButtonChecked Then
                If moPlaceTool Is Nothing Then
                    moTopLeftPt.X = e.X
                    moTopLeftPt.Y = e.Y
                Else
                    moTopLeftPt.X = moPlaceTool.Left
                    moTopLeftPt.Y = moPlaceTool.Top
                End If
                miCtrlWidth = 0
                miCtrlHeight = 0
                mbDragging = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' VScrollBar1 is selected on every move, before the lock check, so it holds focus even when
    ''' editing is blocked.
    ''' </summary>
    Private Sub frmProgram_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim gr As Graphics
        Dim pn As Pen
        Dim iHt As Int32
        Dim iWd As Int32
        Dim iTop As Int32
        Dim iLeft As Int32

        Try
            VScrollBar1.Select()
            If mbReadOnly Or mbLocked Then Exit Sub

            If mbDrawLineChecked And mbDrawing Then

                MoveLinkDraw(e.X, e.Y)

            ElseIf mbToolButtonChecked And mbDragging Then

                ' Rubber-band outline. The previous rectangle is erased by redrawing it in the
                ' background colour, then the new one is drawn in gray from the anchor to the
                ' cursor. The erase can wipe anything drawn under the outline, and the Me.Refresh
                ' in MouseUp repaints it.
                gr = Me.CreateGraphics
                'Erase the old rectangle
                pn = New Pen(Me.BackColor)    'Erase with background color
                'Handle negative rectangles
                If miCtrlWidth >= 0 Then
                    iWd = miCtrlWidth
                    iLeft = moTopLeftPt.X
                Else
                    iWd = -miCtrlWidth
                    iLeft = moTopLeftPt.X - iWd
                End If
                If miCtrlHeight >= 0 Then
                    iHt = miCtrlHeight
                    iTop = moTopLeftPt.Y
                Else
                    iHt = -miCtrlHeight
                    iTop = moTopLeftPt.Y - iHt
                End If

                gr.DrawRectangle(pn, iLeft, iTop, iWd, iHt)  'erase the outline using the background color
                ' The stored width and height stay signed so that MouseUp can tell which way the
                ' drag went.
                miCtrlWidth = e.X - moTopLeftPt.X
                miCtrlHeight = e.Y - moTopLeftPt.Y
                'Handle negative rectangles
                If miCtrlWidth >= 0 Then
                    iWd = miCtrlWidth
                    iLeft = moTopLeftPt.X
                Else
                    iWd = -miCtrlWidth
                    iLeft = moTopLeftPt.X - iWd
                End If
                If miCtrlHeight >= 0 Then
                    iHt = miCtrlHeight
                    iTop = moTopLeftPt.Y
                Else
                    iHt = -miCtrlHeight
                    iTop = moTopLeftPt.Y - iHt
                End If
                pn.Color = Color.Gray
                gr.DrawRectangle(pn, iLeft, iTop, iWd, iHt)  'Draw outline

                pn.Dispose()
                gr.Dispose()

            ElseIf mbToolButtonChecked AndAlso Not moPlaceTool Is Nothing Then

                    ' In tool mode before any drag, the hidden preview block follows the cursor
                    ' and becomes visible on the first move.
                    moPlaceTool.Left = e.X
                    moPlaceTool.Top = e.Y
                    moPlaceTool.Visible = True

            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.MouseMove - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles the three modes. In link mode, it finishes the link being drawn, or leaves link mode
    ''' if no link was being drawn. In tool mode, it creates the dragged-out block. Otherwise, it
    ''' selects links and opens the context menus. Block syntax is refreshed at the end unless the
    ''' view is locked or read-only.
    ''' </summary>
    Private Sub frmProgram_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Dim pt As Point
        Dim ctl As ProgControl = Nothing
        Dim progCtrl As DbSetup.Program

        Try
            If mbReadOnly Or mbLocked Then Exit Sub

            If mbDrawLineChecked Then
                If mbDrawing Then

                    Dim gr As Graphics = Me.CreateGraphics
                    Dim pn As Pen
                    Dim pt1 As Point
                    Dim pt2 As Point

                    'Erase the old line
                    pt1 = New Point
                    pt2 = New Point
                    ' moLinkStart and moLinkStop are in scrolled canvas coordinates, so the scroll
                    ' offsets are subtracted to erase the preview line where it appears on screen.
                    pt1.X = moLinkStart.X - HScrollBar1.Value
                    pt1.Y = moLinkStart.Y - VScrollBar1.Value
                    pt2.X = moLinkStop.X - HScrollBar1.Value
                    pt2.Y = moLinkStop.Y - VScrollBar1.Value

                    pn = New Pen(Me.BackColor)
                    gr.DrawLine(pn, pt1, pt2)

                    pn.Dispose()
                    gr.Dispose()

                    EndLinkDraw(e.X, e.Y)

                Else
                    UnCheckAllButtons()
                    Me.Cursor = Cursors.Arrow
                End If
            ElseIf mbToolButtonChecked Then
                ' A block is created only on a left-button release that ends a drag. Any other
                ' release still leaves tool mode below.
                If e.Button = Windows.Forms.MouseButtons.Left And mbDragging Then

                    If moPlaceTool IsNot Nothing Then
                        Me.Controls.Remove(moPlaceTool)
                        moPlaceTool.Dispose()
                        moPlaceTool = Nothing
                    End If

                    'Create the new prog block 
                    progCtrl = New DbSetup.Program
                    progCtrl.Element = msProgElement
                    progCtrl.RecipeID = miRecipeID
                    progCtrl.ProgramID = miProgramID
                    ' Only the dragged rectangle's top-left corner positions the new block; its
                    ' drag size is not applied here.
                    ctl = New ProgControl(progCtrl, Me)

                    If Not ctl Is Nothing Then
                        'Handle negative rectangles
                        If miCtrlWidth >= 0 Then
                            ctl.Left = moTopLeftPt.X
                        Else
                            ctl.Left = moTopLeftPt.X + miCtrlWidth
                        End If
                        ' XPos and YPos store canvas coordinates. For example, Left 60 with
                        ' HScrollBar1 at 200 gives XPos 260, so the block keeps its place when the
                        ' view scrolls.
                        ctl.XPos = ctl.Left + HScrollBar1.Value
                        If miCtrlHeight >= 0 Then
                            ctl.Top = moTopLeftPt.Y
                        Else
                            ctl.Top = moTopLeftPt.Y + miCtrlHeight
                        End If
                        ctl.YPos = ctl.Top + VScrollBar1.Value

                        ' The block is saved, added to colProgCtrl, and then linked to nearby
                        ' links, in that order.
                        SaveProgramElementToDB(ctl)
                        colProgCtrl.AddNewElement(ctl)
                        ConnectToAdjacentLink(ctl)

                    End If

                End If

                Me.Refresh()
                mbDragging = False
                UnCheckAllButtons()
                ResetSizeMode()
                Me.Cursor = Cursors.Arrow

            Else
                UnCheckAllButtons()
                Me.Cursor = Cursors.Arrow

                ' Hit-testing uses canvas coordinates because link points are kept in scrolled
                ' space. The first link within 3 pixels is taken.
                pt.X = e.X + HScrollBar1.Value
                pt.Y = e.Y + VScrollBar1.Value

                Dim linkFound As clsLink = Nothing

                Dim lnkobject As clsLink
                For Each lnkobject In colLinks.Items
                    If lnkobject.DistanceToPointNoDiag(pt) < 3 Then
                        linkFound = lnkobject
                        Exit For
                    End If
                Next  'link check each element in collection of links
                'Nothing returned if the point is not with 3 pixel of a link
                'Otherwise, the link close to that point is returned.

                If Not linkFound Is Nothing Then    'A link was found
                    pt.X = e.X
                    pt.Y = e.Y
                    ' Popup menus are shown at screen coordinates, so the client point is
                    ' converted first.
                    pt = Me.PointToScreen(pt)

                    'this code uses the point at which the mouse is clicked to determine
                    'which link is selected if more than 1 are close to the clicked point
                    If linkFound.Selected Then   'the link clicked is already selected
                        ' Left-clicking a selected link clears all selections unless Shift is
                        ' held. With Shift, only that link is deselected.
                        If e.Button = Windows.Forms.MouseButtons.Left Then
                            If Not mbShift Then   'no shift-click, so de-select all links
                                ResetSizeMode()
                            Else   'shift-click, unselect this link and quit
                                linkFound.Selected = False
                                linkFound.HideSizers()
                            End If
                        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                            mnuLinkPopup.Show(pt.X, pt.Y)
                        End If
                    Else  'link is not selected
                        If Not mbShift Then  'no shift-click, so de-select all links
                            ResetSizeMode()
                        End If
                        linkFound.Selected = True
                        ' colProgCtrl.Item returns Nothing when no block has that id, so sizers
                        ' appear only on the link ends that are not attached to a block. Fully
                        ' connected links show no sizers.
                        If colProgCtrl.Item(linkFound.InputID) Is Nothing Then  'the input end is not connected
                            If colProgCtrl.Item(linkFound.OutputID) Is Nothing Then    'neither end is connected
                                linkFound.ShowSizers()    'show both sizers
                            Else    'input end is not connected and output end is connected
                                linkFound.ShowStartSizer()
                            End If
                        Else  'input end is connected
                            If colProgCtrl.Item(linkFound.OutputID) Is Nothing Then     'input is connected, but output is not
                                linkFound.ShowEndSizer()
                            Else    'both ends are connected
                                linkFound.HideSizers()
                            End If
                        End If

                        If e.Button = Windows.Forms.MouseButtons.Right Then
                            mnuLinkPopup.Show(pt.X, pt.Y)
                        End If
                    End If
                    Me.Refresh()
                Else  'no link found
                    pt.X = e.X
                    pt.Y = e.Y
                    pt = Me.PointToScreen(pt)

                    If Not mbShift Then     'no shift-click
                        ResetSizeMode()     'so de-select all links
                    End If

                    ' Paste is offered only when the clipboard holds text, and the client click
                    ' point is kept in moRightClickPt.
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        If Clipboard.ContainsData("Text") Then
                            mnuPaste.Enabled = True
                        Else
                            mnuPaste.Enabled = False
                        End If

                        moRightClickPt.X = e.X
                        moRightClickPt.Y = e.Y
                        mnuFormPopup.Show(pt.X, pt.Y)
                    End If
                End If

                ' A right-click clears the shift state, so the next click starts a fresh
                ' selection.
                If e.Button = Windows.Forms.MouseButtons.Right Then mbShift = False

            End If

            UpdateProgramSyntax()

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.MouseUp - " & ex.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Deselects everything. Blocks are changed only if they are selected, and they also get their
    ''' cursor reset. Every link is deselected and its sizers hidden. The form is then repainted.
    ''' </summary>
    Private Sub ResetSizeMode()
        Dim ctl As ProgControl
        Dim link As clsLink

        Try
            For Each ctl In colProgCtrl.Items
                If ctl.Selected Then
                    ctl.Selected = False
                    ctl.HideSizers()
                    ctl.Cursor = Cursors.Arrow
                End If
            Next

            For Each link In colLinks.Items

                link.Selected = False
                link.HideSizers()

            Next
            Me.Refresh()
        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.ResetSizeMode - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every close and does not cancel it. A new form asks for a name. If the name changes,
    ''' the whole view is saved and FormRenamed carries the new name and batch. Otherwise only the
    ''' View row's name is saved. ParentNotify with "Program Closing" is always raised last.
    ''' </summary>
    Private Sub frmProgram_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim ctl As ProgControl
        Dim evt As ChildFormEventArgs

        For Each ctl In colProgCtrl.Items
            ctl.Selected = False
        Next

        If mbNewForm Then
            If RenameView() Then
                SaveProgramViewToDB()

                evt = New ChildFormEventArgs(msViewName)
                evt.BatchName = msDBName
                RaiseEvent FormRenamed(Me, evt)
            Else
                SaveProgramViewname()
            End If
        End If

        evt = New ChildFormEventArgs("Program Closing")
        evt.BatchName = msDBName
        RaiseEvent ParentNotify(Me, evt)

    End Sub

    ''' <summary>
    ''' Shows the rename dialog repeatedly until IsViewnameUsed rejects the entered name no more. It
    ''' returns True, and updates msViewName, only when the name is non-empty and differs from the
    ''' current one. For example, with "Main" current, entering an unused "Mix2" sets msViewName to
    ''' "Mix2" and returns True.
    ''' </summary>
    Private Function RenameView() As Boolean
        Dim sViewname As String

        Do
            Dim frm As New frmRenameView
            frm.Viewname = msViewName
            frm.ShowDialog()
            sViewname = frm.Viewname
            frm.Dispose()
            If IsViewnameUsed(sViewname) Then
                'Viewname is in use for a different form
                MsgBox(sViewname & " is already used as a program view name in this " & msDBType & _
                    ".  Please enter a unique name.", , "MellaVia Program View")
            Else
                Exit Do  'the viewname can be used
            End If
        Loop

        ' An empty name leaves msViewName unchanged and reports no rename.
        If sViewname = "" Then Return False 'no name entered return orig view name
        If sViewname <> msViewName Then
            msViewName = sViewname
            RenameView = True 'return new view name

        Else

            RenameView = False
        End If

        Return RenameView

    End Function

#End Region

#Region " Form initialization and element events "

    ''' <summary>
    ''' Places the scrollbars and buttons from the form size using fixed pixel offsets, with 16
    ''' pixels kept for the scrollbar thickness. The buttons are right-aligned with 20-pixel gaps: a
    ''' form Width of 800 puts btnSave at 650 and, with a 75-wide btnPrint, btnPrint at 555.
    ''' </summary>
    Private Sub frmProgram_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        HScrollBar1.Width = Me.ClientSize.Width - 16
        HScrollBar1.Top = Me.Height - 72

        VScrollBar1.Height = Me.Height - 98
        VScrollBar1.Left = Me.ClientSize.Width - 16

        pnlStatus.Left = 0
        pnlStatus.Width = Me.ClientRectangle.Width

        'control buttons at the bottom right
        btnSave.Left = Me.Width - 150    'rightmost button
        btnPrint.Left = btnSave.Left - btnPrint.Width - 20    'second from right
        btnCopy.Left = btnPrint.Left - btnCopy.Width - 20   'third from right

        ' The status panel is brought to the front so it stays above the other controls.
        pnlStatus.BringToFront()
    End Sub

    ''' <summary>
    ''' Shared handler for the block tool buttons. The clicked button's Checked state is read before
    ''' UnCheckAllButtons clears every button, then restored. As a result, clicking a button that
    ''' ends up unchecked leaves all tools off and the form in selection mode.
    ''' </summary>
    Private Sub ToolBarButtonHandler(ByVal sender As Object)
        Dim checked As Boolean
        Dim ctl As ProgControl
        Try
            checked = sender.Checked   'see which button has been pushed
            UnCheckAllButtons()
            ResetSizeMode()
            Me.Cursor = Cursors.Arrow
            mbDrawLineChecked = False
            mbDrawing = False

            For Each ctl In colProgCtrl.Items
                ctl.ConnectionPointsOn = False
            Next

            If checked Then
                sender.Checked = True
                mbToolButtonChecked = True

                ' The button's Tag names the element type, which is later used both for the
                ' preview block and for the Element of the new block's record. sender is
                ' late-bound here.
                msProgElement = sender.Tag
                Me.Cursor = Cursors.Cross

                ' The preview block stays hidden until MouseMove first positions it under the
                ' cursor.
                moPlaceTool = New ProgControl(msProgElement, Me)
                moPlaceTool.Visible = False
                Me.Controls.Add(moPlaceTool)
            End If

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.ToolBarButtonHandler - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Resets every mode to plain selection. It disposes the preview block, unchecks all buttons in
    ''' colButtons, clears the tool, link, drawing and dragging flags, and hides block connection
    ''' points. Mouse handlers and toolbar handlers call it before switching modes.
    ''' </summary>
    Private Sub UnCheckAllButtons()
        Dim btn As ToolStripButton
        Dim ctl As ProgControl

        Try

            If moPlaceTool IsNot Nothing Then
                Me.Controls.Remove(moPlaceTool)
                moPlaceTool.Dispose()
                moPlaceTool = Nothing
            End If


            For Each btn In colButtons
                btn.Checked = False
            Next
            mbToolButtonChecked = False

            mbDrawLineChecked = False
            mbDrawing = False
            mbDragging = False

            For Each ctl In colProgCtrl.Items
                ctl.ConnectionPointsOn = False
            Next

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.File, "Error in frmProgram.UncheckAllButtons - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each block tool button forwards to ToolBarButtonHandler, and the button's Tag decides which
    ''' element it places.
    ''' </summary>
    Private Sub btnSub_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSub.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnAbs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbs.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnAnd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAnd.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnDiv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDiv.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExp.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnIf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIf.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnInp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInp.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnInv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInv.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnLimit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLimit.Click
        ToolBarButtonHandler(sender)
    End Sub

    ''' <summary>
    ''' Toggles link-drawing mode, reading Checked before UnCheckAllButtons clears it, as the block
    ''' tools do. Connection points on every block are shown only while link mode is on.
    ''' </summary>
    Private Sub btnLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLink.Click
        Dim b As Boolean
        Dim ctl As ProgControl

        b = btnLink.Checked
        UnCheckAllButtons()
        ResetSizeMode()

        If b Then
            btnLink.Checked = True
            Me.Cursor = System.Windows.Forms.Cursors.UpArrow
            mbDrawLineChecked = True
            mbDrawing = False
        Else
            Me.Cursor = System.Windows.Forms.Cursors.Arrow
            mbDrawLineChecked = False
            mbDrawing = False
        End If

        For Each ctl In colProgCtrl.Items
            ctl.ConnectionPointsOn = mbDrawLineChecked
        Next

    End Sub

    Private Sub btnLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLog.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnMul_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMul.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnNot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNot.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnOr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOr.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSet.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnSP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSP.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnSqrt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSqrt.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnTmPro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTmPro.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnTotal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTotal.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnUsr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUsr.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnVB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVB.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnXor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnXor.Click
        ToolBarButtonHandler(sender)
    End Sub

#End Region

End Class

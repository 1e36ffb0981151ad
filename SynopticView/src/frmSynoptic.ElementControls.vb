' Loads a synoptic layout from the database and rebuilds its drawn lines and element controls on
' the form. It also runs the interactive editing of that layout: selecting elements with sizing
' handles, dragging them, drawing new lines with a rubber band, deleting, and saving each change
' back. ReadSynopticConfig clears both the colLines and colSynCtrl collections and refills them
' from the Synoptic table. The mouse and key handlers then pass state to one another through
' form-level flags such as mbMouseDown, mbMoved, mbShift, mbDrawing and mbDrawLineChecked. When
' mbReadOnly is set, which happens once a batch has ended, the double-click, Delete-key and mouse
' handlers exit early.
Option Explicit On 

Imports JalbeLia
Imports DbSetup

Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form

#Region "Class Level Declarations"

#End Region

    ''' <summary>
    ''' For a Batch database, the EFT table is read first to learn whether the batch has ended,
    ''' since that can switch the form to read-only. Loops and Synoptic tables are then loaded, from
    ''' the batch database or from RecipeDatabase keyed by miRecipeID. Existing elements are
    ''' discarded, and one line or element is built for each Synoptic row matching miSynopticID.
    ''' </summary>
    Private Sub ReadSynopticConfig()
        Dim oCtrl As SynElement
        Dim oSqlInfo As SqlInformation
        Dim sState As String
        Dim oRow As DataRow
        Dim iIndex As Integer
        Dim oFoundRows() As DataRow
        Dim ptStart, ptStop As Point
        Dim oLine As clsLine
        Dim oTable As DataTable
        Dim ex As Exception

        ' Without a database object nothing can load, and the cursor has not yet been changed.
        If moDB Is Nothing Then Exit Sub

        Cursor = Cursors.WaitCursor
        If msDBType = "Batch" Then
            Try
                ' The last EFT row is taken as the current batch. With an empty table Rows(-1)
                ' throws, and the catch shows a message and leaves the form editable.
                mdBatchStartTime = GetLastEFTReset()
                oTable = New DataTable
                oSqlInfo = moDB.GetDb(False, oTable, msDBName, "EFT")
                oRow = oTable.Rows(oTable.Rows.Count - 1)
                If IsDate(oRow.Item("EndTime")) Then
                    ' An EndTime that is not a date, or is not later than 1/1/1800, is treated as
                    ' no end, so the batch stays editable.
                    If oRow.Item("EndTime") > CDate("1/1/1800") Then
                        mbBatchEnded = True
                        mbReadOnly = True
                        ToolStrip1.Enabled = False
                        cmbColor.Enabled = False
                        cmbWidth.Enabled = False
                        cmbStyle.Enabled = False
                        ' Runs after mbReadOnly is set, so the title gains the "(ReadOnly)"
                        ' suffix.
                        SetFormTitle()
                    End If
                End If

            Catch ex
                MsgBox("Error in ReadSynopticConfig - GetStartEFT - " & ex.ToString)
            End Try

        Else
            mdBatchStartTime = DateTime.Now()
        End If

        ' The loop table has to be loaded before the elements are built, because GetAliasName
        ' reads it for every element that has a LoopID.
        moLpTbl = New DataTable
        If msDBType = "Batch" Then
            oSqlInfo = moDB.GetDb(False, moLpTbl, msDBName, "Loops")
        Else
            oSqlInfo = moDB.GetDb(miRecipeID, moLpTbl, "RecipeDatabase", "Loops")
        End If
        moSynTbl = New DataTable
        If msDBType = "Batch" Then
            oSqlInfo = moDB.GetDb(False, moSynTbl, msDBName, "Synoptic")
        Else
            oSqlInfo = moDB.GetDb(miRecipeID, moSynTbl, "RecipeDatabase", "Synoptic")
        End If

        ' Element controls are taken off the form before the collection is cleared, so a reload
        ' does not leave the old controls on screen.
        For Each oCtrl In colSynCtrl
            Controls.Remove(oCtrl)
        Next


        colLines.Clear()
        colSynCtrl.Clear()


        Try
            ' The filter compares SynopticID against a quoted string; for example, miSynopticID 3
            ' gives "SynopticID = '3'".
            oFoundRows = moSynTbl.Select("SynopticID = '" & CStr(miSynopticID) & "'")
            If oFoundRows.Length > 0 Then
                For iIndex = 0 To oFoundRows.Length - 1
                    oRow = oFoundRows(iIndex)
                    If Not mbNewForm Then
                        ' Each matching row overwrites msViewName, so the last row's name is the
                        ' one kept.
                        msViewName = oRow.Item("SynopticViewName")
                    End If
                    sState = oRow.Item("Element")


                    ' "Line" rows become clsLine objects; any other Element value is passed to
                    ' AddNewElement as the element kind.
                    If sState = "Line" Then
                        ' For lines, X1/Y1 and X2/Y2 are the two end points.
                        ptStart.X = oRow.Item("X1")
                        ptStart.Y = oRow.Item("Y1")
                        ptStop.X = oRow.Item("X2")
                        ptStop.Y = oRow.Item("Y2")
                        oLine = New clsLine(ptStart, ptStop)
                        colLines.AddNewLine(oLine)

                        oLine.RecordID = oRow.Item("RecordID")  'record id added after addition to collection so that update is performed on change vs. add
                        oLine.Width = oRow.Item("Param")
                        oLine.Color = Color.FromName(oRow.Item("Color"))
                        oLine.EndStyle = oRow.Item("Format")

                        oLine.Selected = False
                        oLine = Nothing

                    Else

                        ' AddNewElement can return Nothing, and then the row is skipped.
                        oCtrl = colSynCtrl.AddNewElement(sState)
                        If oCtrl IsNot Nothing Then
                            oCtrl.RecordID = oRow.Item("RecordID")
                            ' Only a numeric LoopID links the element to a loop and gives it an
                            ' alias; otherwise LoopID and LpName keep their defaults.
                            If IsNumeric(oRow.Item("LoopID")) Then
                                oCtrl.LoopID = oRow.Item("LoopID")
                                oCtrl.LpName = GetAliasName(oRow.Item("LoopID"))
                            End If

                            ' For elements the same four columns hold Left, Top, Width and Height,
                            ' not two points.
                            oCtrl.Left = oRow.Item("X1")
                            oCtrl.Top = oRow.Item("Y1")
                            oCtrl.Width = oRow.Item("X2")
                            oCtrl.Height = oRow.Item("Y2")
                            oCtrl.Color = Color.FromName(oRow.Item("Color"))
                            oCtrl.Param = oRow.Item("Param")
                            oCtrl.DispFormat = oRow.Item("Format")
                            oCtrl.DispHigh = oRow.Item("DisplayHigh")
                            oCtrl.DispLow = oRow.Item("DisplayLow")
                            oCtrl.Selected = False
                            oCtrl = Nothing
                        End If
                    End If
                Next
            End If
            ' A single refresh after all rows repaints the rebuilt lines and elements together.
            Me.Refresh()

        Catch ex
            MsgBox("Error in ReadSynopticConfig - " & ex.ToString)
        End Try

        ' Both load stages catch their own exceptions, so the arrow cursor is restored even when
        ' loading fails part way.
        Cursor = Cursors.Arrow

    End Sub

    ''' <summary>
    ''' Builds the caption from the database type, database name and view; for example "Batch",
    ''' "B12" and "Main" in read-only mode give "Batch: B12 - Main (ReadOnly)".
    ''' </summary>
    Private Sub SetFormTitle()

        Dim sTitle As String

        sTitle = msDBType & ": " & msDBName
        sTitle = sTitle & " - " & msViewName
        If mbReadOnly Then sTitle = sTitle & " (ReadOnly)"

        Text = sTitle

    End Sub


    ''' <summary>
    ''' Finds the first recipe whose RecipeName equals msDBName and returns its ID. When no recipe
    ''' matches, or an error is logged, the function falls through and returns the Integer default
    ''' of 0.
    ''' </summary>
    Private Function GetRecipeID() As Integer
        Dim iIndex As Integer
        Dim sDBName As String
        Dim iDbList As New ArrayList
        Dim oSqlInfo As SqlInformation
        Dim oRecipe As Recipe

        Try
            oSqlInfo = moDB.GetDb(iDbList, "RecipeDatabase", "Recipe")
            For iIndex = 0 To iDbList.Count - 1
                oRecipe = CType(iDbList.Item(iIndex), Recipe)
                If oRecipe.RecipeName = msDBName Then
                    Return Convert.ToInt32(oRecipe.RecipeID)
                End If
            Next
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.GetRecipeID - " & ex.ToString)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Uses the same name search as GetRecipeID but returns UsedInBatch. No match gives the Boolean
    ''' default False, and an error returns False explicitly.
    ''' </summary>
    Private Function GetRecipeInUse() As Boolean
        Dim iIndex As Integer
        Dim sDBName As String
        Dim iDbList As New ArrayList
        Dim oSqlInfo As SqlInformation
        Dim oRecipe As Recipe

        Try
            oSqlInfo = moDB.GetDb(iDbList, "RecipeDatabase", "Recipe")
            For iIndex = 0 To iDbList.Count - 1
                oRecipe = CType(iDbList.Item(iIndex), Recipe)
                If oRecipe.RecipeName = msDBName Then
                    Return oRecipe.UsedInBatch
                End If
            Next
        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.GetRecipeInUse - " & ex.ToString)
            End If
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Returns the AliasName of the first moLpTbl row for the loop. It returns "none" when no row
    ''' matches or when the lookup throws, for example if moLpTbl has not been loaded.
    ''' </summary>
    Private Function GetAliasName(ByVal LpID As Integer) As String
        Dim oFoundRows() As DataRow
        Try

            oFoundRows = moLpTbl.Select("LoopID = '" & CStr(LpID) & "'")

            If oFoundRows.Length > 0 Then
                Return oFoundRows(0).Item("AliasName")
            Else
                Return "none"
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.GetAliasName - " & ex.ToString)
            End If

            Return "none"
        End Try
    End Function

    ''' <summary>
    ''' Unchecks every toolbar button in colButtons and clears the four mode flags, which ends any
    ''' line drawing or drag in progress.
    ''' </summary>
    Private Sub UnCheckAllButtons()
        Dim btn As ToolStripButton
        Try
            For Each btn In colButtons
                btn.Checked = False
            Next

            mbToolButtonChecked = False
            mbDrawLineChecked = False
            mbDrawing = False
            mbDragging = False

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.UncheckAllButtons - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The popup menu opens at the centre of the clicked element. That point is worked out in form
    ''' client coordinates and then converted to screen coordinates.
    ''' </summary>
    Private Sub colSynCtrl_Control_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles colSynCtrl.Control_DoubleClick
        Dim pt As New Point

        If mbReadOnly Then Exit Sub
        Try
            pt.X = sender.Left + (sender.Width \ 2)
            pt.Y = sender.Top + (sender.height \ 2)
            pt = Me.PointToScreen(pt) 'me referred to frmSynoptic form. sender refers to the synoptic control.
            ' Without Shift, other selections are cleared so that only this element stays
            ' selected.
            If Not mbShift Then
                ResetSizeMode()
            End If
            SetSizeMode(sender)
            ' Marks the element as changed, so the next MouseUp saves it.
            mbMoved = True
            mnuCtrlPopup.Show(pt)

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.colSynCtrlDblClick - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' While Shift is held, clicking another element adds it to the selection instead of replacing
    ''' it.
    ''' </summary>
    Private Sub colSynCtrl_Control_KeyDown(ByVal sender As SynElement, ByVal e As System.Windows.Forms.KeyEventArgs) Handles colSynCtrl.Control_KeyDown
        If e.Shift Then
            mbShift = True
        End If
    End Sub

    ''' <summary>
    ''' Releasing any key ends the Shift state. Delete removes both the selected elements and the
    ''' selected lines.
    ''' </summary>
    Private Sub colSynCtrl_Control_KeyUp(ByVal sender As SynElement, ByVal e As System.Windows.Forms.KeyEventArgs) Handles colSynCtrl.Control_KeyUp
        mbShift = False
        If mbReadOnly Then Exit Sub
        If e.KeyCode = Keys.Delete Then
            DeleteSelectedControls(False)
            DeleteSelectedLines(False)
        End If
    End Sub

    ''' <summary>
    ''' In line mode the press starts a new line. The pointer position is converted from
    ''' element-local to form coordinates by adding sender.Left and Top, and start and stop are set
    ''' equal so MouseUp can detect a click with no drag. Otherwise the press prepares a select or
    ''' drag.
    ''' </summary>
    Private Sub colSynCtrl_Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colSynCtrl.Control_MouseDown
        If mbReadOnly Then Exit Sub
        If (mbDrawLineChecked) Then  'start to draw line
            mbDrawing = True
            moLineStart.X = e.X + sender.Left
            moLineStart.Y = e.Y + sender.Top
            moLineStop.X = e.X + sender.Left
            moLineStop.Y = e.Y + sender.Top
        Else
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' A first click on an unselected element counts as a change and is saved on
                ' MouseUp. A click on an element whose sizers are already showing is not a change,
                ' so without a drag MouseUp deselects it.
                If sender.SizersOn Then mbMoved = False Else mbMoved = True
                If Not mbShift Then
                    ResetSizeMode()
                End If
                ' The press point is kept in element-local coordinates, and MouseMove compares
                ' later local positions against it.
                mpStart.X = e.X
                mpStart.Y = e.Y
                mbMouseDown = True
            End If

            ' A right-click on an unselected element without Shift clears the other selections. A
            ' right-click on an already selected element keeps the group.
            If Not mbShift And e.Button = Windows.Forms.MouseButtons.Right And Not sender.Selected Then
                ResetSizeMode()
            End If

            SetSizeMode(sender)
        End If
    End Sub

    Private Sub colSynCtrl_Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colSynCtrl.Control_MouseMove
        Dim oGraphic As Graphics
        Dim oPen As Pen
        Dim lnNew, lnOther, lnIntercept As LineSeg
        Dim ctrl As SynElement

        If mbReadOnly Then Exit Sub
        'move the element during the drag operation
        If (mbDrawLineChecked And mbDrawing) Then
            ' The previous rubber-band segment is erased by redrawing it in the form's back
            ' colour, then the new segment is drawn in gray. Drawing goes straight to the screen,
            ' so the next Refresh repaints over it.
            oGraphic = Me.CreateGraphics()
            oPen = New Pen(Me.BackColor)
            oGraphic.DrawLine(oPen, moLineStart, moLineStop)
            oPen.Color = Color.Gray
            moLineStop.X = e.X + sender.Left
            moLineStop.Y = e.Y + sender.Top
            oGraphic.DrawLine(oPen, moLineStart, moLineStop)

            oPen.Dispose()
            oGraphic.Dispose()
            lnNew = New LineSeg
            lnOther = New LineSeg

            lnNew.X1 = moLineStart.X
            lnNew.Y1 = moLineStart.Y
            lnNew.X2 = moLineStop.X
            lnNew.Y2 = moLineStop.Y

            ' Each element's bounds are passed as a diagonal LineSeg from its top-left to its
            ' bottom-right corner, together with the new line, to GetIntersectionRect. The result
            ' goes to the element through SetLinePos, and MouseUp clears it again with
            ' RemoveLines.
            For Each ctrl In colSynCtrl 'check for intersections with other controls
                lnOther.X1 = ctrl.Left
                lnOther.Y1 = ctrl.Top
                lnOther.X2 = ctrl.Left + ctrl.Width
                lnOther.Y2 = ctrl.Top + ctrl.Height

                lnIntercept = GetIntersectionRect(lnNew, lnOther)

                ctrl.SetLinePos(lnIntercept.X1, lnIntercept.Y1, lnIntercept.X2, lnIntercept.Y2)
            Next

        ElseIf mbMouseDown And Not sender Is Nothing Then
            ' Check to see if the left button is pressed -
            ' This is a simple way to check if you are in the process of dragging.
            If e.X <> mpStart.X Or e.Y <> mpStart.Y Then
                ' mpStart stays fixed while the element moves, so the pointer keeps its offset
                ' from the element's corner. For example, with mpStart (10,5) and the pointer at
                ' local (14,5), Left grows by 4 and the pointer is again at local (10,5).
                sender.Left = sender.Left + e.X - mpStart.X
                sender.Top = sender.Top + e.Y - mpStart.Y

                mbMoved = True
                sender.ShowSizers()
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' In line mode a drag creates a line with the current width, colour and style, then adds and
    ''' saves it. A click with no movement leaves line mode and puts the arrow cursor back on the
    ''' form and every element. Both paths clear the intersection marks and skip the move handling
    ''' below.
    ''' </summary>
    Private Sub colSynCtrl_Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles colSynCtrl.Control_MouseUp
        Dim ctrl As SynElement
        Dim ln As clsLine
        Dim pt As Point

        Try
            If mbReadOnly Then Exit Sub

            mbMouseDown = False
            If (mbDrawLineChecked And mbDrawing) Then
                If moLineStart.X <> moLineStop.X Or moLineStart.Y <> moLineStop.Y Then
                    ln = New clsLine(moLineStart, moLineStop, miDrawWidth, miDrawColor, miDrawStyle)
                    colLines.AddNewLine(ln)

                    SaveSynopticLineToDB(ln)

                    Me.Refresh()
                Else
                    UnCheckAllButtons()
                    mbDrawLineChecked = False
                    Cursor = Cursors.Arrow
                    For Each ctrl In colSynCtrl
                        ctrl.Cursor = Cursor
                    Next
                    Me.Refresh()
                End If
                For Each ctrl In colSynCtrl
                    ctrl.RemoveLines()
                Next

                mbDrawing = False
                Exit Sub
            End If

            ' A right release shows the popup at the pointer in screen coordinates. It then falls
            ' through, so a moved or newly selected element is still saved.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                UnCheckAllButtons()
                Cursor = Cursors.Default
                mbShift = False
                If sender IsNot Nothing Then
                    pt.X = sender.Left + e.X
                    pt.Y = sender.Top + e.Y
                    pt = Me.PointToScreen(pt)
                    mnuCtrlPopup.Show(pt)
                End If
            End If

            ' mbMoved is set by a drag, by a first selection or by a double-click, and in each
            ' case the element is saved. Otherwise a plain left click on an already sized element
            ' deselects it.
            If mbMoved Then 'moving the element around
                SaveSynopticElementToDB(sender)
                mbMoved = False

            ElseIf e.Button = Windows.Forms.MouseButtons.Left AndAlso sender.SizersOn Then
                'hide all the sizing tools
                sender.HideSizers()
                sender.Selected = False
                sender.Cursor = Cursors.Arrow
            End If


        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.colSynCtrlMouseUp - " & ex.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Selects the element, shows its sizing handles and sets the move cursor. A Nothing argument
    ''' is ignored.
    ''' </summary>
    Private Sub SetSizeMode(ByVal Ctrl As SynElement)
        If Ctrl Is Nothing Then Exit Sub
        Try
            Ctrl.ShowSizers()
            Ctrl.Selected = True
            Ctrl.Cursor = Cursors.SizeAll
            Me.Refresh()

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.SetSizeMode - " & ex.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Clears selection and sizing handles from every element and every line.
    ''' </summary>
    Private Sub ResetSizeMode()
        Dim ctrl As SynElement
        Dim ln As clsLine
        Try


            For Each ctrl In colSynCtrl
                ctrl.Selected = False
                ctrl.HideSizers()
                ctrl.Cursor = Cursors.Arrow
            Next
            For Each ln In colLines
                ln.Selected = False
                ln.HideSizers()
            Next
            Me.Refresh()

        Catch ex As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.[Error], JalbeLia.JalbeLia.LogTargets.EventLog, "Error in frmSynoptic.ResetSizeMode - " & ex.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks the height by Y, where a negative Y grows it, with a floor at MinimumSize.Height.
    ''' Height is read back after it is set, and Top moves by the actual change so the bottom edge
    ''' stays put. For example, Top 100, Height 50 and Y 10 give Height 40 and Top 110; with a
    ''' minimum of 45 they give Height 45 and Top 105.
    ''' </summary>
    Private Sub MoveTop(ByVal ctrl As Control, ByVal Y As Single)
        Dim origHt As Single
        Dim origTop As Single
        Dim newHt As Single

        If ctrl Is Nothing Then Exit Sub
        origHt = ctrl.Height
        newHt = ctrl.Height - Y
        If newHt < ctrl.MinimumSize.Height Then
            newHt = ctrl.MinimumSize.Height
        End If
        ctrl.Height = newHt
        newHt = ctrl.Height
        origTop = ctrl.Top + origHt - newHt
        ctrl.Top = origTop

    End Sub

    ''' <summary>
    ''' Works like MoveTop but on the width, moving Left so the right edge stays fixed.
    ''' </summary>
    Private Sub MoveLeft(ByVal ctrl As Control, ByVal X As Single)
        Dim origTop As Single
        Dim origWdth As Single
        Dim newWdth As Single

        If ctrl Is Nothing Then Exit Sub
        origWdth = ctrl.Width
        newWdth = ctrl.Width - X
        If newWdth < ctrl.MinimumSize.Width Then
            newWdth = ctrl.MinimumSize.Width
        End If
        ctrl.Width = newWdth
        newWdth = ctrl.Width
        origTop = ctrl.Left + origWdth - newWdth
        ctrl.Left = origTop
    End Sub

    ''' <summary>
    ''' Grows the height by Y with a floor at MinimumSize.Height, leaving Top unchanged; for
    ''' example, Height 50 and Y -20 with a minimum of 40 give 40.
    ''' </summary>
    Private Sub MoveBottom(ByVal ctrl As Control, ByVal Y As Single)
        Dim origHt As Single
        Dim newHt As Single

        If ctrl Is Nothing Then Exit Sub
        origHt = ctrl.Height
        newHt = ctrl.Height + Y
        If newHt < ctrl.MinimumSize.Height Then
            newHt = ctrl.MinimumSize.Height
        End If
        ctrl.Height = newHt
    End Sub

    ''' <summary>
    ''' Grows the width by X with a floor at MinimumSize.Width, leaving Left unchanged.
    ''' </summary>
    Private Sub MoveRight(ByVal ctrl As Control, ByVal X As Single)
        Dim origWdth As Single
        Dim newWdth As Single

        If ctrl Is Nothing Then Exit Sub
        origWdth = ctrl.Width
        newWdth = ctrl.Width + X
        If newWdth < ctrl.MinimumSize.Width Then
            newWdth = ctrl.MinimumSize.Width
        End If
        ctrl.Width = newWdth
    End Sub

    Private Sub btnLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLine.Click
        Dim bStatus As Boolean

        ' The button's state is read before UnCheckAllButtons clears it, so that state decides
        ' whether line mode turns on or off.
        bStatus = btnLine.Checked

        UnCheckAllButtons()

        If bStatus Then
            btnLine.Checked = True
            Cursor = Cursors.UpArrow
            mbDrawLineChecked = True
            mbDrawing = False
            ' Turning line mode on clears all selections, so a line press does not also drag or
            ' size an element.
            ResetSizeMode()
        Else
            Cursor = Cursors.Arrow
            mbDrawLineChecked = False
            mbDrawing = False
        End If
        Dim ctrl As SynElement
        ' The chosen cursor is copied to every element so it also shows while the pointer is over
        ' them.
        For Each ctrl In colSynCtrl
            ctrl.Cursor = Cursor
        Next
    End Sub

End Class

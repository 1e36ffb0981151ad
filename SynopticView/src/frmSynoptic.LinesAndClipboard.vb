' Provides the editing tools for a synoptic drawing. Owner-drawn combo boxes preview the colour,
' width and end style for new lines. A pop-up menu restyles or deletes the selected lines, and
' other handlers delete selected elements. Sizer drag events move element edges or line endpoints,
' and clipboard routines copy, cut and paste items as pipe-and-hash delimited text. The handlers
' share colLines, colSynCtrl, the miDraw fields and the mbSizerMoved flag, which SizerMoved sets
' and DragSizerDone clears after saving. A colour change repaints the width and style previews,
' and a width change repaints the style preview, because each preview draws with the settings
' chosen above it. Option Strict Off lets ToolBarButtonHandler read Checked and Tag through a
' plain Object.
Option Strict Off
Option Explicit On

Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form

    'Following added to provide draw new objects and edit existing objects on synoptic

#Region " Linestage Dawering event handlers. "

    ''' <summary>
    ''' Each item's text is a colour name that Color.FromName turns into a colour for a swatch 39
    ''' pixels wide. The swatch is inset 2 pixels from the left and 4 from the top, and is 6 pixels
    ''' shorter than the item. For bounds Left 0, Top 16, Height 16, the filled rectangle is at
    ''' (2,20) and is 39 by 10.
    ''' </summary>
    Private Sub cmbColor_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbColor.DrawItem
        'This handler paints the Combobox entries. For this purpose the respective control is painted 
        'the respective colour.

        Dim sColour As String
        Dim oColor As System.Drawing.Color
        Dim oBrush As System.Drawing.SolidBrush
        Dim rCtrlRect As System.Drawing.Rectangle


        Try
            ' A negative index means there is no item to paint, so the handler returns before
            ' Items(e.Index) can throw.
            If e.Index < 0 Then
                Exit Sub
            End If

            sColour = CStr(cmbColor.Items(e.Index))
            oColor = System.Drawing.Color.FromName(sColour)
            oBrush = New System.Drawing.SolidBrush(oColor)
            rCtrlRect = e.Bounds

            e.Graphics.FillRectangle(oBrush, rCtrlRect.Left + 2, rCtrlRect.Top + 4, 39, rCtrlRect.Height - 6)

            oBrush.Dispose()


        Catch oError As Exception
            ' The brush is disposed here only if it was created before the failure.
            If Not oBrush Is Nothing Then
                oBrush.Dispose()
            End If

            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.cmbColor_DrawItem - " & oError.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The width and style previews read cmbColor.SelectedItem while painting, so they are
    ''' repainted here to show the new colour. miDrawColor then holds the colour used for the next
    ''' line drawn.
    ''' </summary>
    Private Sub cmbColor_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbColor.SelectedIndexChanged
        'Depending on the colour selected, this handler refreshes the Width Combobox and 
        'Style Combobox with the respective colour. It also sets the CtrlColor for the current Control being drawn

        Try

            cmbWidth.Refresh()
            cmbStyle.Refresh()

            miDrawColor = System.Drawing.Color.FromName(CStr(cmbColor.SelectedItem))

        Catch oError As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.cmbColor_SelIndexChgd - " & oError.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each item is drawn as a horizontal sample line, 8 pixels below the item top, running from 2
    ''' pixels inside the left edge to 2 pixels inside the right edge. The pen width is the item's
    ''' value and the colour is cmbColor's current selection.
    ''' </summary>
    Private Sub cmbWidth_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbWidth.DrawItem
        'This handler paints the Combobox entries. For this purpose the respective control is painted 
        'with the respective width.

        Dim iWidth As Integer
        Dim oDrawPen As System.Drawing.Pen
        Dim rCtrlRect As System.Drawing.Rectangle

        Try
            If e.Index < 0 Then
                Exit Sub
            End If

            ' Items must convert to Integer; any other item throws, and the catch logs the error
            ' and skips the drawing.
            iWidth = CInt(cmbWidth.Items(e.Index))
            oDrawPen = New Pen(System.Drawing.Color.FromName(CStr(cmbColor.SelectedItem)), iWidth)

            rCtrlRect = e.Bounds

            e.Graphics.DrawLine(oDrawPen, rCtrlRect.Left + 2, rCtrlRect.Top + 8, rCtrlRect.Right - 2, rCtrlRect.Top + 8)

            oDrawPen.Dispose()


        Catch oError As Exception
            If Not oDrawPen Is Nothing Then
                oDrawPen.Dispose()
            End If

            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.cmbColor_DrawItem - " & oError.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Previews each end style using the currently selected width and colour. The plain line is
    ''' drawn first, then 1-pixel strokes on the rows around it shape the end. Only the item texts
    ''' "Arrow" and "Dot" get an end shape; any other text shows the bare line.
    ''' </summary>
    Private Sub cmbStyle_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbStyle.DrawItem
        'This handler paints the Combobox entries. For this purpose the respective control is painted 
        'with the respective colour.

        Dim rCtrlRect As System.Drawing.Rectangle
        Dim sStyle As String
        Dim oDrawPen As Pen, oBackPen As Pen
        Dim iDy As Integer, iSelWidth As Integer, iEndPos As Integer, iLineEndAdj As Integer

        Try
            If e.Index < 0 Then
                Exit Sub
            End If

            sStyle = CStr(cmbStyle.Items(e.Index))
            iSelWidth = CInt(cmbWidth.SelectedItem)

            ' Integer division tests the parity of the width. Width 4 gives (4\2)*2 = 4, so
            ' iLineEndAdj is 1; width 3 gives 2, which is not 3, so it is 0. With an even width,
            ' the strokes above the centre row move up one more pixel.
            If (iSelWidth \ 2) * 2 = iSelWidth Then
                iLineEndAdj = 1
            Else
                iLineEndAdj = 0
            End If

            oBackPen = New Pen(System.Drawing.Color.White)
            oDrawPen = New Pen(System.Drawing.Color.FromName(CStr(cmbColor.SelectedItem)), iSelWidth)

            rCtrlRect = e.Bounds

            ' A Dot line ends one pixel further right than the other styles, leaving room for the
            ' dot to grow to the right.
            If sStyle = "Dot" Then
                iEndPos = rCtrlRect.Right - 1
            Else
                iEndPos = rCtrlRect.Right - 2
            End If

            ' With a 1-pixel pen, both branches end at Right - 3 (Dot: Right - 1 - 2; others:
            ' Right - 2 - 1). With wider pens, Dot ends at Right - 1 and the others at Right - 2.
            If iSelWidth = 1 Then
                If sStyle = "Dot" Then
                    e.Graphics.DrawLine(oDrawPen, rCtrlRect.Left + 2, rCtrlRect.Top + 8, iEndPos - 2, rCtrlRect.Top + 8)
                Else
                    e.Graphics.DrawLine(oDrawPen, rCtrlRect.Left + 2, rCtrlRect.Top + 8, iEndPos - 1, rCtrlRect.Top + 8)
                End If
            Else
                e.Graphics.DrawLine(oDrawPen, rCtrlRect.Left + 2, rCtrlRect.Top + 8, iEndPos, rCtrlRect.Top + 8)
            End If

            ' The pen is narrowed so each stroke of the arrowhead or dot covers exactly one pixel
            ' row.
            oDrawPen.Width = 1
            ' For each offset 1 to 3, the rows above and below the centre are coloured from Right
            ' - 6 to Right - 2 - iDy, then painted white up to Right - 2. At iDy 1 the colour
            ' reaches Right - 3; at iDy 3 it stops at Right - 5. Outer rows are therefore shorter,
            ' which cuts a tapering head out of the thick line.
            If sStyle = "Arrow" Then
                For iDy = 1 To 3
                    e.Graphics.DrawLine(oDrawPen, rCtrlRect.Right - 6, rCtrlRect.Top + 8 - iDy - iLineEndAdj, rCtrlRect.Right - 2 - iDy, rCtrlRect.Top + 8 - iDy - iLineEndAdj)
                    e.Graphics.DrawLine(oBackPen, rCtrlRect.Right - 2 - iDy, rCtrlRect.Top + 8 - iDy - iLineEndAdj, rCtrlRect.Right - 2, rCtrlRect.Top + 8 - iDy - iLineEndAdj)

                    e.Graphics.DrawLine(oDrawPen, rCtrlRect.Right - 6, rCtrlRect.Top + 8 + iDy, rCtrlRect.Right - 2 - iDy, rCtrlRect.Top + 8 + iDy)
                    e.Graphics.DrawLine(oBackPen, rCtrlRect.Right - 2 - iDy, rCtrlRect.Top + 8 + iDy, rCtrlRect.Right - 2, rCtrlRect.Top + 8 + iDy)
                Next iDy
            ElseIf sStyle = "Dot" Then
                ' Rows above and below the centre run from iEndPos - 8 + iDy to iEndPos - iDy - 1
                ' + (width - 1) \ 2. For width 3 and Right 100, iEndPos is 99: row 1 spans 92 to
                ' 98 and row 3 spans 94 to 96. The rows narrow outward into a rounded blob.
                For iDy = 1 To 3
                    e.Graphics.DrawLine(oDrawPen, iEndPos - 8 + iDy, rCtrlRect.Top + 8 - iDy - iLineEndAdj, iEndPos - iDy - 1 + (iSelWidth - 1) \ 2, rCtrlRect.Top + 8 - iDy - iLineEndAdj)
                    e.Graphics.DrawLine(oDrawPen, iEndPos - 8 + iDy, rCtrlRect.Top + 8 + iDy, iEndPos - iDy - 1 + (iSelWidth - 1) \ 2, rCtrlRect.Top + 8 + iDy)
                Next iDy
            End If

            oDrawPen.Dispose()
            oBackPen.Dispose()

        Catch oError As Exception
            ' Each pen is disposed only if it was created before the error.
            If Not oDrawPen Is Nothing Then
                oDrawPen.Dispose()
            End If
            If Not oBackPen Is Nothing Then
                oBackPen.Dispose()
            End If

            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.cmbStyle_DrawItem - " & oError.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The style preview draws with the selected width, so it is repainted here. miDrawWidth then
    ''' holds the width for the next line.
    ''' </summary>
    Private Sub cmbWidth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbWidth.SelectedIndexChanged
        'Depending on the Width selected, this handler refreshes the Style Combobox with the 
        'respective width. It also sets the CtrlWidth for the current Control being drawn

        cmbStyle.Refresh()
        miDrawWidth = CInt(cmbWidth.SelectedItem)
    End Sub

    ''' <summary>
    ''' The item's position is used as the enum value, so the order of cmbStyle's items must match
    ''' the numeric values of clsLine.LineEndStyle.
    ''' </summary>
    Private Sub cmbStyle_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbStyle.SelectedIndexChanged
        'Sets the end style for the line being drawn from the Style selected.

        miDrawStyle = CType(cmbStyle.SelectedIndex, clsLine.LineEndStyle)

    End Sub

#End Region

#Region " Pop-Up Menu Event Handlers. "

    ''' <summary>
    ''' Every selected line in colLines gets the colour and is saved one at a time, then the whole
    ''' form is repainted. With nothing selected, only the repaint happens. The other colour
    ''' handlers below follow the same pattern.
    ''' </summary>
    Private Sub mnuLineGreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLineGreen.Click
        'Changes the colour in a line to Green

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Color = System.Drawing.Color.Green
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuLineRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLineRed.Click
        'Changes the colour in a line to red

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Color = System.Drawing.Color.Red
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuLineMagenta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLineMagenta.Click
        'Changes the colour in a line to Magenta

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Color = System.Drawing.Color.Magenta
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuLineBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLineBlack.Click
        'Changes the colour in a line to Black

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Color = System.Drawing.Color.Black
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuLineBlue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLineBlue.Click
        'Changes the colour in a line to Blue

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Color = System.Drawing.Color.Blue
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    ''' <summary>
    ''' Each changed line is drawn at once on a temporary Graphics, which is disposed after the
    ''' loop, before Refresh repaints the whole form.
    ''' </summary>
    Private Sub mnuStyleArrow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStyleArrow.Click
        'Changes the endstyle in a line to Arrow

        Dim oLine As clsLine
        Dim oGraphics As System.Drawing.Graphics

        oGraphics = CreateGraphics()

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.EndStyle = clsLine.LineEndStyle.Arrow
                SaveSynopticLineToDB(oLine)
                oLine.DrawNoDiag(oGraphics)
            End If
        Next
        oGraphics.Dispose()
        Refresh()
    End Sub

    Private Sub mnuStyleDot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStyleDot.Click
        'Changes the endstyle in a line to Dot

        Dim oLine As clsLine
        Dim oGraphics As System.Drawing.Graphics
        oGraphics = CreateGraphics()

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.EndStyle = clsLine.LineEndStyle.Dot
                SaveSynopticLineToDB(oLine)
                oLine.DrawNoDiag(oGraphics)
            End If
        Next
        oGraphics.Dispose()
        Refresh()
    End Sub

    ''' <summary>
    ''' Works the same as the Arrow and Dot handlers, but clears the end style.
    ''' </summary>
    Private Sub mnuStyleNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStyleNone.Click
        Dim oLine As clsLine
        Dim oGraphics As System.Drawing.Graphics
        oGraphics = CreateGraphics()

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.EndStyle = clsLine.LineEndStyle.None
                SaveSynopticLineToDB(oLine)
                oLine.DrawNoDiag(oGraphics)
            End If
        Next
        oGraphics.Dispose()
        Refresh()
    End Sub

    ''' <summary>
    ''' The width handlers save each selected line with its new width, then repaint; no line is
    ''' drawn directly.
    ''' </summary>
    Private Sub mnuWidth1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWidth1.Click
        'Changes the width of a line to 1

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Width = 1
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuWidth2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWidth2.Click
        'Changes the width of a line to 2

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Width = 2
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuWidth3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWidth3.Click
        'Changes the width of a line to 3

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Width = 3
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    Private Sub mnuWidth4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuWidth4.Click
        'Changes the width of a line to 4

        Dim oLine As clsLine

        For Each oLine In colLines
            If oLine.Selected Then
                oLine.Width = 4
                SaveSynopticLineToDB(oLine)
            End If
        Next
        Refresh()
    End Sub

    ''' <summary>
    ''' Deletes selected lines only; elements are deleted through mnuDeleteCtrl.
    ''' </summary>
    Private Sub mnuLineDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLineDelete.Click
        DeleteSelectedLines()
    End Sub

#End Region

#Region " Drawing Tool Button event handlers. "
    ''' <summary>
    ''' Shared by the tool buttons. Every button is cleared, the arrow cursor is restored and the
    ''' drawing flags are reset. The sender is checked again only if it was checked when the handler
    ''' began, and then its Tag becomes msCtrlType and the cursor becomes a cross. At most one tool
    ''' stays active afterwards.
    ''' </summary>
    Private Sub ToolBarButtonHandler(ByVal sender As Object)
        'This event handler handles the event when the user Toggles a Tool button.
        Dim bPressed As Boolean
        Try
            ' The state is read before UnCheckAllButtons runs, so the button's own value decides
            ' whether a tool ends up selected.
            bPressed = CBool(sender.Checked())
            UnCheckAllButtons()
            Cursor = Cursors.Arrow
            mbDrawLineChecked = False
            mbDrawing = False

            If bPressed Then
                sender.Checked = True
                mbToolButtonChecked = True
                msCtrlType = CStr(sender.Tag)
                Cursor = Cursors.Cross
            End If

        Catch oError As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.ToolBarButtonHandler - " & oError.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The button's Tag supplies the control type recorded in msCtrlType.
    ''' </summary>
    Private Sub btnLpStat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLpStat.Click
        ToolBarButtonHandler(sender)
    End Sub


#End Region

#Region " Delete Control and Line Code "
    Private Sub mnuDeleteCtrl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteCtrl.Click
        'Delete the selected control(s)
        DeleteSelectedControls()
    End Sub

    ''' <summary>
    ''' After each removal the For Each exits and the scan restarts, so colSynCtrl is never changed
    ''' while it is being enumerated. The outer loop stops after a pass that removes nothing. With
    ''' DeleteAll True, every element goes regardless of selection. Only elements with a RecordID
    ''' above 0 are deleted from the database; others leave only the collection. Unlike
    ''' DeleteSelectedLines, this routine does not repaint.
    ''' </summary>
    Private Sub DeleteSelectedControls(Optional ByVal DeleteAll As Boolean = False)
        Dim scElement As SynElement
        Dim bItemRemoved As Boolean

        Try
            bItemRemoved = True
            While bItemRemoved
                bItemRemoved = False
                For Each scElement In colSynCtrl
                    If (scElement.Selected = True) Or DeleteAll Then
                        ' Selection is cleared and the sizers hidden before removal, so no handles
                        ' stay on the form after the element is gone.
                        scElement.Selected = False
                        scElement.HideSizers()
                        If scElement.RecordID > 0 Then
                            DeleteSynopticElement(scElement.RecordID)
                        End If
                        colSynCtrl.Remove(scElement)
                        bItemRemoved = True
                        Exit For
                    End If
                Next
            End While
            Cursor = Cursors.Arrow

        Catch oError As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.DeleteSelectedControls - " & oError.ToString)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same remove, exit and rescan loop as DeleteSelectedControls, applied to colLines,
    ''' then repaints so the deleted lines disappear.
    ''' </summary>
    Private Sub DeleteSelectedLines(Optional ByVal DeleteAll As Boolean = False)
        Dim oLine As clsLine
        Dim bItemRemoved As Boolean

        Try
            bItemRemoved = True
            'Delete the selected line(s)
            While bItemRemoved
                bItemRemoved = False
                For Each oLine In colLines
                    If (oLine.Selected) Or DeleteAll Then
                        oLine.Selected = False
                        oLine.HideSizers()
                        If oLine.RecordID > 0 Then
                            DeleteSynopticElement(oLine.RecordID)
                        End If
                        colLines.Remove(oLine)
                        bItemRemoved = True
                        Exit For
                    End If
                Next
            End While

            Cursor = Cursors.Arrow

            Refresh()
        Catch oError As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.DeleteSelectedLines - " & oError.ToString)
            End If
        End Try
    End Sub
#End Region

#Region " Collection Control Handlers "

    ''' <summary>
    ''' The element is saved only if a SizerMoved event arrived since the last save, so clicking a
    ''' sizer without dragging writes nothing. The flag is then cleared for the next drag.
    ''' </summary>
    Private Sub colSynCtrl_DragSizerDone(ByVal sender As SynElement) Handles colSynCtrl.DragSizerDone

        If mbReadOnly = True Then Exit Sub

        If mbSizerMoved = True Then
            If Not sender Is Nothing Then
                SaveSynopticElementToDB(sender)
            End If
            mbSizerMoved = False
        End If
    End Sub

    ''' <summary>
    ''' Index picks the handle. Corners 0, 2, 5 and 7 move two edges: top-left, top-right,
    ''' bottom-left and bottom-right. Handles 1, 3, 4 and 6 move one edge: top, left, right and
    ''' bottom. Any other index changes nothing but still repaints.
    ''' </summary>
    Private Sub colSynCtrl_SizerMoved(ByVal Sender As SynElement, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles colSynCtrl.SizerMoved
        If Sender Is Nothing Then Exit Sub

        If mbReadOnly = True Then Exit Sub

        ' ResetSizeMode runs before the edges move and SetSizeMode after, so the pair brackets
        ' every move. Setting mbSizerMoved lets DragSizerDone save the result.
        ResetSizeMode()
        mbSizerMoved = True
        Select Case Index
            Case 0
                MoveLeft(Sender, X)
                MoveTop(Sender, Y)
            Case 1
                MoveTop(Sender, Y)
            Case 2
                MoveRight(Sender, X)
                MoveTop(Sender, Y)
            Case 3
                MoveLeft(Sender, X)
            Case 4
                MoveRight(Sender, X)
            Case 5
                MoveLeft(Sender, X)
                MoveBottom(Sender, Y)
            Case 6
                MoveBottom(Sender, Y)
            Case 7
                MoveRight(Sender, X)
                MoveBottom(Sender, Y)
        End Select

        SetSizeMode(Sender)
        Refresh()
    End Sub

    ''' <summary>
    ''' In read-only mode the handler returns before the flag is cleared.
    ''' </summary>
    Private Sub colLines_DragSizerDone(ByVal sender As clsLine) Handles colLines.DragSizerDone
        If mbReadOnly = True Then Exit Sub

        'This event is fired off when the mouse is released after moving a line.
        If mbSizerMoved = True Then
            If Not sender Is Nothing Then
                SaveSynopticLineToDB(sender)
            End If
            mbSizerMoved = False
        End If
    End Sub

    ''' <summary>
    ''' A line has only two draggable ends: index 0 moves PStart and index 7 moves PStop, both by
    ''' the X and Y offsets. Any other index redraws the line unchanged. CInt rounds each offset, so
    ''' PStart (10,20) with X 3.6 and Y -1.2 becomes (14,19).
    ''' </summary>
    Private Sub colLines_SizerMoved(ByVal Sender As clsLine, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles colLines.SizerMoved
        Dim oGraphics As System.Drawing.Graphics
        Dim oColor As System.Drawing.Color
        Dim pStart As System.Drawing.Point, pStop As System.Drawing.Point

        If Sender Is Nothing Then Exit Sub

        If mbReadOnly = True Then Exit Sub

        Try
            mbSizerMoved = True
            oGraphics = Me.CreateGraphics

            'Clear the line we are moving
            oColor = Sender.Color
            ' The old line is drawn in the form's background colour before its points change,
            ' because the old position is lost once they are replaced.
            Sender.Color = Me.BackColor
            Sender.DrawNoDiag(oGraphics)

            ' Points are structures, so they are copied out, changed and written back through
            ' PStart and PStop.
            pStart = Sender.PStart
            pStop = Sender.PStop

            'Modify the start and stop points
            If Index = 0 Then
                pStart.X += CInt(X)
                pStart.Y += CInt(Y)
            ElseIf Index = 7 Then
                pStop.X += CInt(X)
                pStop.Y += CInt(Y)
            End If

            'Set the new start and stop points
            Sender.PStart = pStart
            Sender.PStop = pStop

            'Put the colour back to the original
            Sender.ShowSizers()
            Sender.Color = oColor
            'Redraw the line
            Sender.DrawNoDiag(oGraphics)
            oGraphics.Dispose()
        Catch oError As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.colLinesSizerMoved - " & oError.ToString)
            End If
        End Try
    End Sub
#End Region

#Region " Copy, Cut and Paste Synoptic Code "
    ''' <summary>
    ''' Copies only selected items. An empty result, which comes only from a failure, leaves the
    ''' clipboard untouched. On success the text always contains at least the header, so nothing
    ''' selected still copies a header-only string.
    ''' </summary>
    Private Sub CopyToClipboard()
        Dim sData As String

        sData = SaveSynopticViewToString(False)
        If sData <> "" Then
            System.Windows.Forms.Clipboard.SetText(sData)
        End If
    End Sub

    ''' <summary>
    ''' Produces the header, then one record per item; each field ends with "|" and each record ends
    ''' with "#". Elements have 11 fields. Lines have "Line" plus 7 fields, for example
    ''' "Line|10|20|110|20|2|" then the end style's numeric value and "|Red|#". SaveAll True writes
    ''' every item regardless of selection.
    ''' </summary>
    Private Function SaveSynopticViewToString(ByVal SaveAll As Boolean) As String
        Dim sStorage As String
        Dim scCtrl As SynElement, oLine As clsLine

        Try
            sStorage = "NBS Synoptic Form|#"

            For Each scCtrl In colSynCtrl
                If scCtrl.Selected Or SaveAll Then
                    sStorage = sStorage & scCtrl.CtrlName & "|"     'Store the control name so we know what type of control we are dealing with)
                    sStorage = sStorage & scCtrl.LoopID & "|"
                    sStorage = sStorage & scCtrl.Param & "|"
                    sStorage = sStorage & scCtrl.DispFormat & "|"
                    sStorage = sStorage & scCtrl.Left & "|"
                    sStorage = sStorage & scCtrl.Top & "|"
                    sStorage = sStorage & scCtrl.Width & "|"
                    sStorage = sStorage & scCtrl.Height & "|"
                    sStorage = sStorage & scCtrl.DispHigh & "|"
                    sStorage = sStorage & scCtrl.DispLow & "|"
                    sStorage = sStorage & scCtrl.Color.Name & "|#"
                End If
            Next

            For Each oLine In colLines
                If oLine.Selected Or SaveAll Then
                    sStorage = sStorage & "Line|"                       'Store the type of line
                    sStorage = sStorage & oLine.PStart.X & "|"
                    sStorage = sStorage & oLine.PStart.Y & "|"
                    sStorage = sStorage & oLine.PStop.X & "|"
                    sStorage = sStorage & oLine.PStop.Y & "|"
                    sStorage = sStorage & oLine.Width & "|"
                    sStorage = sStorage & oLine.EndStyle & "|"
                    sStorage = sStorage & oLine.Color.Name & "|#"
                End If
            Next
            SaveSynopticViewToString = sStorage

        Catch oError As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(2, 1, "Error in frmSynoptic.SaveToString - " & oError.ToString)
            End If
            ' On failure an empty string is returned, which CopyToClipboard treats as nothing to
            ' copy.
            SaveSynopticViewToString = ""
        End Try
    End Function

    ''' <summary>
    ''' Copy must run first, while the items are still selected, because the deletes clear Selected
    ''' and remove the items.
    ''' </summary>
    Private Sub CutToClipboard()
        CopyToClipboard()
        DeleteSelectedControls()
        DeleteSelectedLines()
    End Sub

    ''' <summary>
    ''' The clipboard text is parsed by LoadSynopticFromString with Nothing as the second argument,
    ''' then the form is repainted to show the pasted items. Unlike the other routines, errors here
    ''' are shown in a message box rather than logged.
    ''' </summary>
    Private Sub PasteFromClipboard()
        Dim sData As String

        Try
            sData = System.Windows.Forms.Clipboard.GetText

            LoadSynopticFromString(sData, Nothing)
            Refresh()
        Catch oError As Exception
            MsgBox("Error in frmSynoptic.PasteFromClipboard - " & oError.ToString)
        End Try
    End Sub

#End Region

End Class

Imports JalbeLia.JalbeLia
Imports GlobalsVariables.Globals
Imports Databasesetupv1.DatabasesetupV1.clsDatabaseSetup.CFGTypes
Imports System.ComponentModel

Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblEFT As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents colLinks As clsLinkCollection
    Private WithEvents colProgCtrl As clsPBlkCollection

    Private msDBType As String

    Private moErrLog As JalbeLia.JalbeLia

    'This shows when a link is being drawn
    'This shows whether a link was drawn in the process of moving its sizework
    'Start and Stop point for draggin a new link
    Private moLinkStart As Point
    Private moLinkStop As Point

    Private mdBatchStartTime As Date

    ' This tracks the current position of the timer (within the 0, 2 pattern of the Timer1Tick Sub)

    ' This tracks the last selected control
    Private moSelCtrl As ProgControl

    ' These track which scrollbar has focus (for mouse wheel)

    'Timer1 updates information that can change with time.
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Timer1 sets its interval to 500 ms on every tick. The elapsed-time label is refreshed
        ' only when miTimerCount is 0 or 2, so it updates every other tick, about once a second.
        Dim llEFTSec, llEFTMin, llEFTHour As Long
        Dim lfEFTHour As Single

        Timer1.Interval = 500
        ' The program configuration is read once, on the first tick after mbReadCfg is set, and
        ' the flag is cleared first so a slow read is not repeated.
        If mbReadCfg = True Then
            mbReadCfg = False
            ReadProgramConfig()
        End If

        Try
            miTimerCount += 1
            ' miTimerCount cycles 1, 2, 3, 0.
            If miTimerCount > 3 Then miTimerCount = 0

            If (miTimerCount = 0 Or miTimerCount = 2) AndAlso msDBType = "Batch" Then
                If mbBatchEnded Then
                    lblEFT.Text = "EFT:  Batch Ended"
                Else
                    ' The reset time is fetched again on every update, so an EFT reset takes
                    ' effect on the next refresh.
                    mdBatchStartTime = GetLastEFTReset()
                    If mbDecEFT = False Then
                        ' For example, 3725 seconds gives 3725 \ 60 = 62 minutes and 5 seconds,
                        ' then 1 hour and 2 minutes, shown as "EFT:  1:02:05".
                        llEFTSec = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now)
                        llEFTMin = llEFTSec \ 60
                        llEFTSec = llEFTSec Mod 60
                        llEFTHour = llEFTMin \ 60
                        llEFTMin = llEFTMin Mod 60
                        lblEFT.Text = "EFT:  " & Format$(llEFTHour, "###0") &
                                      ":" & Format$(llEFTMin, "00") &
                                      ":" & Format$(llEFTSec, "00")
                    Else
                        ' Decimal hours: 3725 / 3600 = 1.0347, shown as "1.035".
                        lfEFTHour = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now) / 3600
                        lblEFT.Text = "EFT:  " & Format$(lfEFTHour, "###0.000")
                    End If
                    ' The error report is refreshed at the same rate as the EFT label, and only
                    ' for a running batch.
                    UpdateErrorReport()
                End If
            End If

        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errors,
                         JalbeLia.JalbeLia.LogTargets.LogFile, "Error in frmProgram.Timer1Tick- " & ex.ToString)
        End Try
    End Sub

    'Need to post this to deal with shift-Alt etc.
    Private Sub frmProgram_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.Shift Then mbShift = True
    End Sub

    Private Sub frmProgram_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        mbShift = False
        If e.KeyCode = Keys.Delete Then DeleteSelectedItems()
    End Sub

    Private Sub frmProgram_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        For Each llink As clsLink In colLinks.Items
            ' An OutputID of 0 marks a link whose end is not attached to anything, so it is drawn
            ' gray.
            If llink.OutputID = 0 Then
                llink.Color = Drawing.Color.Gray
                llink.DrawNoDiag(e.Graphics, True)
            ElseIf colLinks(llink.OutputID) IsNot Nothing Then
                If IsLinkConnected(colLinks(llink.OutputID)) Then
                    llink.Color = Color.Black
                Else
                    llink.Color = Color.Gray
                End If
                llink.DrawNoDiag(e.Graphics, False)
            Else
                ' An OutputID that is not a link is taken to be a program element input.
                llink.Color = Color.Black
                llink.DrawNoDiag(e.Graphics, True)
            End If
        Next
    End Sub

    ''' <summary>
    ''' This follows OutputID from link to link. It is True when the chain reaches a program
    ''' element, and False on 0. If the ID matches neither collection, the function ends with no
    ''' Return, so it gives the Boolean default, False.
    ''' </summary>
    Private Function IsLinkConnected(ByVal Link As clsLink) As Boolean
        If Link.OutputID = 0 Then Return False
        ' One ID is looked up as a program element before it is looked up as a link.
        If colProgCtrl(Link.OutputID) IsNot Nothing Then Return True
        If colLinks(Link.OutputID) IsNot Nothing Then Return IsLinkConnected(colLinks(Link.OutputID))
    End Function

    Private Sub StartLinkDraw(ByVal XPos As Integer, ByVal YPos As Integer)

        'deal with the outputs of Program Elements
        Dim lX As Integer
        Dim lY As Integer
        For Each pCtrl In colProgCtrl.Items
            If pCtrl.OutX IsNot Nothing Then
                ' Control Left/Top are scrolled screen positions, so output point plus Left/Top
                ' can be compared directly with the mouse position.
                lX = CInt(pCtrl.OutX) + pCtrl.Left
                If pCtrl.OutY IsNot Nothing Then
                    lY = pCtrl.OutY + pCtrl.Top
                    ' A squared distance under 130 means within about 11.4 pixels of the point.
                    If (lX - XPos) * (lX - XPos) + (lY - YPos) * (lY - YPos) < 130 Then
                        mbDrawing = True
                        ' Link points are stored in canvas coordinates, which are the screen
                        ' position plus the scroll offset, so they stay put while scrolling.
                        moLinkStart.X = lX + HScrollBar1.Value
                        moLinkStart.Y = lY + VScrollBar1.Value
                        moLinkStop.X = lX + HScrollBar1.Value
                        moLinkStop.Y = lY + VScrollBar1.Value
                        miLinkStartID = pCtrl.RecordID
                        mbDrawing = True
                        Exit Sub
                    End If
                End If
            End If
        Next
        'Deal with ends of links
        For Each lLink In colLinks.Items
            If lLink.PStop <> Nothing And lLink.OutputID = 0 Then
                ' Stored canvas points have the scroll offset removed so they can be compared with
                ' the screen-space mouse position.
                lX = lLink.PStop.X - HScrollBar1.Value
                lY = lLink.PStop.Y - VScrollBar1.Value
                If (lX - XPos) * (lX - XPos) + (lY - YPos) * (lY - YPos) < 130 Then
                    mbDrawing = True
                    moLinkStart.X = lX + HScrollBar1.Value
                    moLinkStart.Y = lY + VScrollBar1.Value
                    moLinkStop.X = lX + HScrollBar1.Value
                    moLinkStop.Y = lY + VScrollBar1.Value
                    miLinkStartID = lLink.RecordID
                    mbDrawing = True
                    Exit Sub
                End If
            End If
        Next
        MsgBox("Links must start at outputs of Program Elements or ends of other Links.", vbOKOnly, "MellaVia Program Editor")
        mbDrawing = False

    End Sub

    ''' <summary>
    ''' The rubber-band line is drawn straight onto the form. The previous line is erased by
    ''' redrawing it in the back colour, and any repaint replaces both.
    ''' </summary>
    Private Sub MoveLinkDraw(ByVal XPos As Integer, ByVal YPos As Integer)

        Dim G As Graphics
        G = Me.CreateGraphics
        Dim P As Pen
        P = New Pen(Me.BackColor)

        Dim dP1 As New Point
        Dim dP2 As New Point

        dP1.X = moLinkStart.X - HScrollBar1.Value
        dP1.Y = moLinkStart.Y - VScrollBar1.Value
        dP2.X = moLinkStop.X - HScrollBar1.Value
        dP2.Y = moLinkStop.Y - VScrollBar1.Value

        G.DrawLine(P, dP1, dP2)
        P.Color = Color.Gray

        moLinkStop.X = XPos + HScrollBar1.Value
        moLinkStop.Y = YPos + VScrollBar1.Value
        dP2.X = XPos
        dP2.Y = YPos

        G.DrawLine(P, dP1, dP2)
        P.Dispose()
        G.Dispose()
    End Sub
    Private Sub EndLinkDraw(ByVal XPos As Integer, ByVal YPos As Integer)
        Dim G As Graphics
        G = Me.CreateGraphics
        Dim lX As Integer
        Dim lY As Integer
        For Each pCtrl In colProgCtrl.Items
            For i As Integer = 0 To 3
                ' pCtrl(i) is used as the X offset of input i, paired with InY(i) as its Y offset.
                If pCtrl(i) IsNot Nothing Then
                    lX = pCtrl(i) + pCtrl.Left
                    If pCtrl.InY(i) IsNot Nothing Then
                        lY = pCtrl.InY(i) + pCtrl.Top
                        If (lX - XPos) * (lX - XPos) + (lY - YPos) * (lY - YPos) < 130 Then
                            ' Only a free input can take a new link. An occupied input is passed
                            ' over, and the drop then falls through to create a loose link.
                            If pCtrl.InLink(i) = 0 Then
                                'Check to see if the link being added will create a circular reference
                                If IsCircularReference(pCtrl, miLinkStartID) Then
                                    MsgBox("This link cannot be added because it would complete a circular reference.", vbOKOnly, "MellaVia Program Editor")
                                    mbDrawing = False
                                    Me.Refresh()
                                    G.Dispose()
                                    Exit Sub
                                End If

                                moLinkStop.X = lX + HScrollBar1.Value
                                moLinkStop.Y = lY + VScrollBar1.Value
                                ' The new link's end snaps to the exact input point, not to where
                                ' the mouse was released.
                                Dim pLink As New clsLink(moLinkStart, moLinkStop)
                                pLink.InputID = miLinkStartID
                                pLink.OutputID = pCtrl.RecordID
                                pLink.OutIndex = i
                                pLink.Color = Color.Black
                                ' The link is saved and added before its RecordID is copied into
                                ' the element's input and into any link it continues from, so keep
                                ' that order.
                                SaveProgramLinkToDB(pLink)
                                colLinks.AddNewLink(pLink)
                                pLink.DrawNoDiag(G, True)
                                pCtrl.InLink(i) = pLink.RecordID
                                SaveProgramElementToDB(pCtrl)
                                Dim oLnk As clsLink
                                ' When the drag started from a loose link end, that link now
                                ' continues into the new one and its chain turns black.
                                oLnk = colLinks(miLinkStartID)
                                If oLnk IsNot Nothing Then
                                    oLnk.OutputID = pLink.RecordID
                                    SaveProgramLinkToDB(oLnk)
                                    ChangeLinkColor(G, oLnk, Color.Black)
                                End If
                                mbDrawing = False
                                G.Dispose()
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Next
        Next
        ' A drop away from any free input leaves a loose gray link with OutputID 0 and OutIndex 0.
        ' It can be extended later from its end.
        moLinkStop.X = XPos + HScrollBar1.Value
        moLinkStop.Y = YPos + VScrollBar1.Value
        Dim dLink As New clsLink(moLinkStart, moLinkStop)
        dLink.InputID = miLinkStartID
        dLink.OutputID = 0
        dLink.OutIndex = 0
        SaveProgramLinkToDB(dLink)
        dLink.Color = Color.Gray
        colLinks.AddNewLink(dLink)
        dLink.DrawNoDiag(G, True)
        'Change the color of the link that was ended
        Dim nLnk As clsLink
        nLnk = colLinks(miLinkStartID)
        If nLnk IsNot Nothing Then
            nLnk.OutputID = dLink.RecordID
            SaveProgramLinkToDB(nLnk)
            ChangeLinkColor(G, nLnk, Color.Gray)
        End If

        mbDrawing = False
        G.Dispose()
    End Sub

    ''' <summary>
    ''' The link is erased by drawing it in the back colour and then redrawn in the new colour. This
    ''' is repeated up the chain through InputID until the ID is no longer a link.
    ''' </summary>
    Private Sub ChangeLinkColor(ByVal G As Graphics, ByVal Link As clsLink, ByVal Color As System.Drawing.Color)
        Link.Color = Me.BackColor
        Link.DrawNoDiag(G, True)
        Link.Color = Color
        Link.DrawNoDiag(G, False)
        Dim llink As clsLink
        llink = colLinks(Link.InputID)
        If llink IsNot Nothing Then ChangeLinkColor(G, llink, Color)
    End Sub

    ' This method just moves attached links
    Private Sub MoveAttachedLinks(ByVal ctrl As ProgControl, Optional ByVal Save As Boolean = False)
        Dim G As Graphics
        G = Me.CreateGraphics
        Dim pLink As clsLink
        Dim pt As Point
        Dim clr As Color
        For i As Integer = 0 To 3
            'if there is a link attached, deal with it
            If ctrl.InLink(i) <> 0 Then
                pLink = colLinks(ctrl.InLink(i))
                If pLink IsNot Nothing Then
                    'Redraw the lines to the input with their new points
                    'Erase the old lines
                    pLink.Color = BackColor
                    pLink.DrawNoDiag(G, True)
                    ' The input end of each attached link snaps to the element's moved input
                    ' point, in canvas coordinates.
                    pt = Nothing
                    pt.X = ctrl.Left + ctrl(i) + HScrollBar1.Value
                    pt.Y = ctrl.Top + ctrl.InY(i) + VScrollBar1.Value
                    pLink.PStop = pt
                    pLink.Color = Color.Black
                    pLink.DrawNoDiag(G, True)
                    If Save Then SaveProgramLinkToDB(pLink)
                End If
            End If
        Next

        pt = Nothing
        pt.X = ctrl.Left + ctrl.OutX + HScrollBar1.Value
        pt.Y = ctrl.Top + ctrl.OutY + VScrollBar1.Value

        ' Links that start at this element's output have their start moved and keep their current
        ' colour.
        For Each pLink In colLinks.Items
            If pLink.InputID = ctrl.RecordID Then
                clr = pLink.Color
                pLink.Color = BackColor
                pLink.DrawNoDiag(G, True)
                pLink.PStart = pt
                pLink.Color = clr
                pLink.DrawNoDiag(G, False)
                If Save Then SaveProgramLinkToDB(pLink)
            End If
        Next
        G.Dispose()
    End Sub

    ''' <summary>
    ''' This is the same move, but every touched link is also written to the database.
    ''' </summary>
    Private Sub SaveAttachedLinksToDB(ByVal ctrl As ProgControl)
        MoveAttachedLinks(ctrl, True)
    End Sub
    'This method determines whether adding a link between StartID and Ctlr (the control clicked on for
    'the end of the link) will result in a circular reference (an infinite recursive loop in the program).
    'This is not allowed, and will instead result in an input warning for one of the elements in the loop.
    Private Function IsCircularReference(ByVal Ctrl As ProgControl, ByVal StartID As Integer) As Boolean
        Try
            Dim lID As Integer
            Dim lLink As clsLink

            'First traverse the links back to the start
            lID = StartID
            ' The loop follows InputID back through links until the ID is no longer a link. lID is
            ' then the program element that starts the chain.
            Do
                lLink = colLinks(lID)
                If lLink IsNot Nothing Then
                    lID = lLink.InputID
                End If
            Loop Until lLink Is Nothing

            'if none of the links have the control input attached to the output of a program control, then
            'we are done
            If lID = Ctrl.RecordID Then Return True

            ' otherwise, we need to recurse
            ' First, find the ProgControl pointed to by lID
            Dim pctrl As ProgControl
            pctrl = colProgCtrl(lID)
            ' If it is Nothing, we are in trouble, but return false for the moment
            If Not pctrl Is Nothing Then
                'Call this sub for each input that isn't 0
                For i As Integer = 0 To 3
                    If pctrl.InLink(i) > 0 Then
                        lLink = colLinks(pctrl.InLink(i))
                        ' Each connected input of that element is traced back in the same way, so
                        ' every upstream element is visited.
                        If IsCircularReference(Ctrl, lLink.InputID) Then Return True
                    End If
                Next
            End If
            'If we haven't returned true, all these tests check out
            Return False

        Catch ex As Exception
            ' Any exception is shown and treated as no loop, so the link is allowed.
            MsgBox(ex.ToString)
            Return False
        End Try
    End Function

    'This method returns a boolean to show whether a program control has all required input links or parameters
    Private Function InputRequirementsSatisfied(ByVal ctl As ProgControl) As Boolean

        ' If the element isn't a TimePro or a VB element, check inputs
        If Not ctl.Element = "TimePro" And Not ctl.Element = "VB" Then
            ' get the control's inputs
            If ctl.Element = "Total" Then
                ' A Total element checks input 0 only.
                If ctl(0) IsNot Nothing Then
                    ' are all the inputs connected?
                    If ctl.InLink(0) = 0 Then
                        ' InpWarning is set only when an input is unconnected. The other failures
                        ' below return False without setting it.
                        ctl.InpWarning = True
                        Return False
                    End If

                    ' For each input, make sure that the requirements are satisfied 
                    Dim lLink As clsLink
                    lLink = colLinks(ctl.InLink(0))

                    If lLink Is Nothing Then Return False
                    Do While colProgCtrl(lLink.InputID) Is Nothing AndAlso colLinks(lLink.InputID) IsNot Nothing
                        lLink = colLinks(lLink.InputID)
                    Loop
                    If lLink.InputID = 0 Then Return False

                    Dim temp As ProgControl
                    temp = colProgCtrl(lLink.InputID)

                    If temp Is Nothing Then Return False
                    ' An element is satisfied only if every element feeding it is also satisfied,
                    ' checked recursively upstream.
                    If Not InputRequirementsSatisfied(temp) Then Return False
                End If
            Else
                For i As Integer = 0 To 3
                    If ctl(i) IsNot Nothing Then
                        ' are all the inputs connected?
                        If ctl.InLink(i) = 0 Then
                            ctl.InpWarning = True
                            Return False
                        End If

                        ' For each input, make sure that the requirements are satisfied 
                        Dim lLink As clsLink
                        lLink = colLinks(ctl.InLink(i))

                        If lLink Is Nothing Then Return False
                        Do While colProgCtrl(lLink.InputID) Is Nothing AndAlso colLinks(lLink.InputID) IsNot Nothing
                            lLink = colLinks(lLink.InputID)
                        Loop
                        If lLink.InputID = 0 Then Return False

                        Dim temp As ProgControl
                        temp = colProgCtrl(lLink.InputID)

                        If temp Is Nothing Then Return False
                        If Not InputRequirementsSatisfied(temp) Then Return False
                    End If
                Next
            End If
        End If

        ' The to-be-tested control is satisfied via inputs/outputs, so now check for other possible failure conditions
        Select Case ctl.Element

            Case "If", "Set" ' In these cases, a device must be selected and a comparator must be chosen or an external input must be used.
                ' A side passes with either a selected loop or a non-empty parameter.
                If ctl.LoopID1 Is Nothing And ctl.Param1 = "" Then Return False
                If ctl.LoopID2 Is Nothing And ctl.Param2 = "" Then Return False

            Case "Input" ' In this case, the parameter being uploaded must be selected.
                If ctl.LoopID1 Is Nothing And ctl.Param1 = "" Then Return False

            Case "Limit", "PWM" ' In this case, the device and max and min values must be entered.
                If ctl.Param1 = "" Then Return False
                If ctl.Param2 = "" Then Return False

            Case "Total"
                If ctl.Param1 = "" Then Return False

            Case "TimePro" 'In this case, some text must be present.
                If ctl.ProgramText = "" Then Return False

            Case "VB" 'In this case, some text must be present.
                If ctl.ProgramText = "" Then Return False

            Case "SetPt", "UserLp", "PGain", "IGain", "Mode" ' In these cases, an associated loop is required
                If ctl.LoopID1 Is Nothing Then Return False
        End Select
        Return True
    End Function

    Private Sub mnuCtrlDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCtrlDelete.Click
        DeleteSelectedItems()
    End Sub

    Private Sub mnuLnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLnkDelete.Click
        DeleteSelectedItems()
    End Sub

    Private Sub DeleteSelectedItems()
        ' Deletion is blocked when the program is read-only or locked, for both the Delete key and
        ' the menus.
        If mbReadOnly Or mbLocked Then Exit Sub
        DeleteSelectedControls()
        DeleteSelectedLinks()
        Me.Refresh()
    End Sub

    Private Sub btnPWM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPWM.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub colLinks_DragSizerDone(ByVal sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles colLinks.DragSizerDone
        If mbReadOnly Or mbLocked Then Exit Sub
        ' A drag that ends without any SizerMoved event changes nothing and saves nothing.
        If Not mbSizerMoved Then Exit Sub
        If sender Is Nothing Then Exit Sub

        ' Sizer index 7 is the end sizer. Only a loose end (OutputID 0) can snap onto a free
        ' input.
        If Index = 7 And sender.OutputID = 0 Then
            For Each pCtrl In colProgCtrl.Items
                Dim lX As Integer
                Dim lY As Integer
                For i As Integer = 0 To 3
                    If pCtrl.InLink(i) = 0 Then
                        If pCtrl(i) IsNot Nothing Then
                            ' XPos/YPos are unscrolled canvas positions, which match the canvas
                            ' coordinates of PStop.
                            lX = pCtrl(i) + pCtrl.XPos
                            If pCtrl.InY(i) IsNot Nothing Then
                                lY = pCtrl.InY(i) + pCtrl.YPos
                                If (sender.PStop.X - lX) * (sender.PStop.X - lX) + (sender.PStop.Y - lY) * (sender.PStop.Y - lY) < 130 Then
                                    'Check to see if the link being added will create a circular reference
                                    If IsCircularReference(pCtrl, sender.InputID) Then
                                        MsgBox("This connection cannot be made because it would complete a circular reference.", vbOKOnly, "MellaVia Program Editor")
                                        ' A refused connection returns before anything is saved.
                                        Exit Sub
                                    End If
                                    sender.OutputID = pCtrl.RecordID
                                    sender.OutIndex = i
                                    Dim tmpP As Point
                                    tmpP = New Point(lX, lY)
                                    sender.PStop = tmpP
                                    pCtrl.InLink(i) = sender.RecordID
                                    SaveProgramElementToDB(pCtrl)
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
                ' The search stops after the first input the end snaps to.
                If sender.OutputID <> 0 Then Exit For

            Next
        End If
        Dim llink As clsLink

        ' Save the sizer's link 
        SaveProgramLinkToDB(sender)

        'if the link was made wirelessly through a parameter limit and link is also saved
        llink = colLinks(sender.OutputID)
        If llink IsNot Nothing Then SaveProgramLinkToDB(llink)

        'if the link was made wirelessly through a parameter limit and link is also saved
        llink = colLinks(sender.InputID)
        If llink IsNot Nothing Then SaveProgramLinkToDB(llink)

        mbSizerMoved = False
    End Sub

    Private Sub colLinks_SizerMoved(ByVal Sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles colLinks.SizerMoved
        If Sender Is Nothing Then Exit Sub
        If mbReadOnly Or mbLocked Then Exit Sub
        Try
            mbSizerMoved = True
            Dim G As Graphics
            G = Me.CreateGraphics
            Dim pLinkToMove As clsLink
            Dim pClr2 As Color
            'This Sub is called when a link sizer is moved.  Inputs are: the index of the collection,
            'of the sizer moved, the x and y movement of the sizer pair (index is 0 for start
            'and 7 for end), and the sender (the link being moved). It must handle three
            'cases:  moving both sizers, moving the input sizer and moving the output sizer.
            Dim pClr1 As Color
            'save the color of the link and erase it
            pClr1 = Sender.Color
            Sender.Color = BackColor
            Sender.DrawNoDiag(G, False)
            'apply the delta to the endpoints and cue the start and end colors
            Dim p1, p2 As Point
            p1 = Sender.PStart
            p2 = Sender.PStop

            pLinkToMove = Nothing
            ' Index 0 is the start sizer and 7 the end sizer. Chained links share an endpoint, so
            ' the link upstream or downstream is moved with it.
            If Index = 0 Then
                pLinkToMove = colLinks(Sender.InputID)
                p1.X += CInt(X)
                p1.Y += CInt(Y)
            ElseIf Index = 7 Then
                pLinkToMove = colLinks(Sender.OutputID)
                p2.X += CInt(X)
                p2.Y += CInt(Y)
            End If

            'Erase line from the other link and modify the link color if necessary
            If pLinkToMove IsNot Nothing Then
                pClr2 = pLinkToMove.Color
                pLinkToMove.Color = BackColor
                pLinkToMove.DrawNoDiag(G, False)
                If Index = 0 Then
                    pLinkToMove.PStop = p1
                ElseIf Index = 7 Then
                    pLinkToMove.PStart = p2
                End If
                pLinkToMove.Color = pClr2
                pLinkToMove.DrawNoDiag(G, False)
            End If

            'restore (and modify) the color of the current link (sender), redraw with sizers
            Sender.PStart = p1
            Sender.PStop = p2
            Sender.Color = pClr1

            'Draw sizers for the sender and redraw it with the sizers
            If colProgCtrl(Sender.InputID) Is Nothing Then
                If colProgCtrl(Sender.OutputID) Is Nothing Then
                    Sender.ShowSizers()
                    Sender.DrawNoDiag(G, False)
                Else
                    Sender.ShowStartSizer()
                    Sender.DrawNoDiag(G, True)
                End If
            Else
                If colProgCtrl(Sender.OutputID) Is Nothing Then
                    Sender.ShowEndSizer()
                    Sender.DrawNoDiag(G, False)
                Else
                    Sender.HideSizers()
                    Sender.DrawNoDiag(G, True)
                End If
            End If

            G.Dispose()
        Catch ex As Exception
            If moErrLog IsNot Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errors, _
                         JalbeLia.JalbeLia.LogTargets.LogFile, "Error in frmProgram.colLinksSizerMoved - " & ex.ToString)
        End Try

    End Sub


    Private Sub mnuRunElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRunElement.Click
        If moSelCtrl Is Nothing Then Exit Sub
        ' Only loop-type elements can be run or stopped, and the change is saved straight away.
        If moSelCtrl.Element = "UserLp" Or moSelCtrl.Element = "SetPt" Or moSelCtrl.Element = "PGain" _
            Or moSelCtrl.Element = "IGain" Or moSelCtrl.Element = "Mode" Then
            moSelCtrl.Active = True
            SaveProgramElementToDB(moSelCtrl)
            moSelCtrl.Refresh()
        End If
    End Sub

    Private Sub mnuStopElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStopElement.Click
        If moSelCtrl Is Nothing Then Exit Sub
        If moSelCtrl.Element = "UserLp" Or moSelCtrl.Element = "SetPt" Or moSelCtrl.Element = "PGain" _
            Or moSelCtrl.Element = "IGain" Or moSelCtrl.Element = "Mode" Then
            moSelCtrl.Active = False
            SaveProgramElementToDB(moSelCtrl)
            moSelCtrl.Refresh()
        End If
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        UnCheckAllButtons()
        ResetSizeMode()
        Me.Cursor = Cursors.Arrow
    End Sub

    Private Sub VScrollBar1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.MouseEnter
        mbVScrollFocus = True
        VScrollBar1.[Select]()
    End Sub

    Private Sub VScrollBar1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.MouseLeave
        mbVScrollFocus = False
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        For Each c As ProgControl In colProgCtrl.Items
            ' Controls are placed at canvas position minus scroll offset. Links keep canvas
            ' coordinates and are offset when drawn, so only controls move here.
            c.Top = c.YPos - VScrollBar1.Value
        Next
        ResetSizeMode()
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        For Each c As ProgControl In colProgCtrl.Items
            c.Left = c.XPos - HScrollBar1.Value
        Next
        ResetSizeMode()
    End Sub

    Private Sub HScrollBar1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.MouseEnter
        mbHScrollFocus = True
        HScrollBar1.[Select]()
    End Sub

    Private Sub HScrollBar1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.MouseLeave
        mbHScrollFocus = False
    End Sub

    Private Sub mnuEditControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditControl.Click
        If moSelCtrl Is Nothing Then Exit Sub

        If moSelCtrl.Element = "TimePro" Then
            Dim frmtimer As New frmTimepro
            With frmtimer
                .ProgramString = moSelCtrl.ProgramText 'the programtext is stored in the moSelCtrl structure

                ' This code sends EFT stuff to TimePro forms
                If msDBType = "Batch" And Not mbBatchEnded Then
                    .BatchStartTime = mdBatchStartTime
                    .ShowEFT = True
                    .DecimalEFT = mbDecEFT
                Else
                    .ShowEFT = False
                End If
            End With
            frmtimer.ShowDialog()
            ' TimePro text is saved only when the dialog returns OK. VB script text is saved
            ' whenever the editor returns.
            If frmtimer.DialogResult = Windows.Forms.DialogResult.OK Then
                moSelCtrl.ProgramText = frmtimer.ProgramString
                SaveProgramElementToDB(moSelCtrl)
            End If
            frmtimer.Dispose()
        ElseIf moSelCtrl.Element = "VB" Then
            Dim frmScriptEng As New VBScriptEngine.clsScriptEng
            frmScriptEng.ScriptCode = moSelCtrl.ProgramText
            frmScriptEng.Edit(False)
            moSelCtrl.ProgramText = frmScriptEng.ScriptCode
            SaveProgramElementToDB(moSelCtrl)
        End If
    End Sub

    Private Sub frmProgram_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        ' One wheel notch (Delta 120) scrolls 10 units. Wheel-down gives a negative Delta and so
        ' increases the value.
        Dim delta As Integer = -e.Delta \ 12 ' still trying to smooth out the scrollbar

        ' The wheel scrolls only while the pointer is over a scrollbar, and the value is clamped
        ' to the bar's range.
        If mbHScrollFocus Then
            If (HScrollBar1.Value + delta) > HScrollBar1.Maximum Then
                HScrollBar1.Value = HScrollBar1.Maximum
            ElseIf (HScrollBar1.Value + delta) < HScrollBar1.Minimum Then
                HScrollBar1.Value = HScrollBar1.Minimum
            Else
                HScrollBar1.Value += delta
            End If


        ElseIf mbVScrollFocus Then
            If (VScrollBar1.Value + delta) > VScrollBar1.Maximum Then
                VScrollBar1.Value = VScrollBar1.Maximum
            ElseIf (VScrollBar1.Value + delta) < VScrollBar1.Minimum Then
                VScrollBar1.Value = VScrollBar1.Minimum
            Else
                VScrollBar1.Value += delta
            End If
        End If

    End Sub

End Class

' Lets the user edit and exchange the elements and links of a program diagram: it prints or copies
' a screen capture of the drawing area, and cuts, copies and pastes selected items through the
' clipboard as delimited text. On copy, each selected control or link is serialized with positions
' relative to the upper-left corner of the selection; on paste, the text is parsed back into
' DbSetup.Program records, rebuilt as controls or links, saved, and then reconnected to nearby
' selected outputs and inputs. Other handlers refresh error text for loop-type elements in batch
' mode, start or stop all such elements, lock or unlock editing, and move the placement tool.
Option Explicit On

Imports System.Drawing.Printing
Imports JalbeLia

Partial Public Class frmProgram
    Inherits System.Windows.Forms.Form

#Region "Member Variables"
#End Region

#Region "BioPrint PrintDialogue Button"
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        ' The capture starts just below the toolbar; the bitmap size leaves out the vertical
        ' scroll bar, the toolbar, the status strip and the horizontal scroll bar, so only the
        ' drawing area is copied.
        Dim loc As New Point(0, Me.ToolStrip1.Height)
        loc = Me.PointToScreen(loc)

        Dim gFrom As Graphics = Me.CreateGraphics
        Dim sz As New Size(Me.ClientSize.Width - Me.VScrollBar1.Width, Me.ClientSize.Height - Me.ToolStrip1.Height - Me.StatusStrip1.Height - Me.HScrollBar1.Height)
        If Me.memImage IsNot Nothing Then Me.memImage.Dispose()
        Me.memImage = New Bitmap(Me.ClientSize.Width - Me.VScrollBar1.Width, Me.ClientSize.Height - Me.ToolStrip1.Height - Me.StatusStrip1.Height - Me.HScrollBar1.Height, gFrom)

        Dim g As Graphics = Graphics.FromImage(Me.memImage)
        ' The screen is captured before the print dialog opens, because CopyFromScreen copies
        ' whatever is showing and the dialog would otherwise appear in the picture.
        g.CopyFromScreen(loc.X, loc.Y, 0, 0, sz)
        g.Dispose()
        gFrom.Dispose()

        ' Assigning a new document to PD connects it to PD_PrintPage through its Handles clause,
        ' so that handler runs during PD.Print and draws the memImage captured above.
        PD = New Printing.PrintDocument()
        PPD = New PrintDialog()
        PPD.Document = PD
        PPD.UseEXDialog = True
        If PPD.ShowDialog() = DialogResult.OK Then
            PD.Print()
        End If
        PD.Dispose()
    End Sub


    ''' <summary>
    ''' Draws the form caption and then the captured diagram image 25 units below it, both offset 75
    ''' units from the page corner in the page's default units.
    ''' </summary>
    Private Sub PD_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PD.PrintPage
        Dim PBR As Brush = New SolidBrush(Color.Black)
        Dim PF As Font = New Font("Arial", 8, FontStyle.Bold)

        ' Printing.  
        e.Graphics.DrawString(Me.Text, PF, PBR, 75, 75)
        e.Graphics.DrawImage(Me.memImage, 75, 100)
        PF.Dispose()
        PBR.Dispose()
    End Sub

#End Region

#Region "Copy / Cut / Paste"
    ''' <summary>
    ''' Builds clipboard text of the form "ProgramView" + Chr(174), followed by one record per
    ''' selected control and then per selected link, each record also ending in Chr(174). Returns
    ''' False only when an exception was caught and logged.
    ''' </summary>
    Private Function CopyToClipboard() As Boolean
        Dim ExportStr As String
        Dim ctrl As ProgControl
        Dim lnk As clsLink
        Dim MinX As Integer
        Dim MinY As Integer
        Dim delimiter As String = Chr(174)

        Try
            ' MinX and MinY start at the form size and shrink to the smallest selected coordinate;
            ' for example controls at (150,200) and (120,260) give an origin of (120,200). With
            ' nothing selected, the text holds only the header and a later paste adds nothing.
            MinX = Me.Width
            MinY = Me.Height

            ' determine the upper left corner of the selected elements to use as origin for upper left corner of placement
            For Each ctrl In colProgCtrl.Items
                If ctrl.Selected = True Then
                    If ctrl.XPos < MinX Then MinX = ctrl.XPos
                    If ctrl.YPos < MinY Then MinY = ctrl.YPos
                End If
            Next
            For Each lnk In colLinks.Items
                If lnk.Selected = True Then
                    ' Both ends of a link count, so a link drawn right-to-left still moves the
                    ' origin to its leftmost point.
                    If lnk.PStart.X < MinX Then MinX = lnk.PStart.X
                    If lnk.PStop.X < MinX Then MinX = lnk.PStop.X
                    If lnk.PStart.Y < MinY Then MinY = lnk.PStart.Y
                    If lnk.PStop.Y < MinY Then MinY = lnk.PStop.Y
                End If
            Next

            ExportStr = "ProgramView" & delimiter
            For Each ctrl In colProgCtrl.Items
                If ctrl.Selected = True Then
                    ExportStr = ExportStr & SerializeProgControl(ctrl, MinX, MinY) & delimiter
                End If
            Next
            For Each lnk In colLinks.Items
                If lnk.Selected = True Then
                    ExportStr = ExportStr & SerializeLink(lnk, MinX, MinY) & delimiter
                End If
            Next
            Clipboard.SetText(ExportStr)
            Return True
        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.WindowsEventLog, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmProgram.CopyToClipBoard - " & ex.ToString)
            End If
        End Try
        Return False
    End Function

    Private Sub CutToClipboard()
        ' first copy them to the clipboard, then delete them
        ' CopyToClipboard catches and logs its own errors, so the selected items are deleted only
        ' when the copy succeeded.
        If Not CopyToClipboard() Then Exit Sub
        DeleteSelectedControls()
        DeleteSelectedLinks()
    End Sub

    ''' <summary>
    ''' Writes ten fields, each ending in Chr(169), in the same order that ProgObjFromString reads
    ''' them back. A missing loop ID is written as "Nothing", which fails IsNumeric on paste and so
    ''' leaves the field unset. Positions are made relative to the selection origin: XPos 150 with
    ''' XAdj 120 is written as "30". A null control gives an empty string.
    ''' </summary>
    Private Function SerializeProgControl(ByVal ctrl As ProgControl, ByVal XAdj As Integer, ByVal YAdj As Integer) As String
        Dim result As String = ""
        Dim delimiter As String = Chr(169)

        If Not (ctrl Is Nothing) Then
            result = Result & ctrl.Element & delimiter
            If ctrl.Active Then Result = Result & "True" & delimiter Else Result = Result & "False" & delimiter
            result = Result & ctrl.Comment & delimiter
            If Not (ctrl.LoopID1 Is Nothing) Then Result = Result & CStr(ctrl.LoopID1) & delimiter Else Result = Result & "Nothing" & delimiter
            If Not (ctrl.LoopID2 Is Nothing) Then Result = Result & CStr(ctrl.LoopID2) & delimiter Else Result = Result & "Nothing" & delimiter
            result = Result & ctrl.Param1 & delimiter
            result = Result & ctrl.Param2 & delimiter
            Result = Result & ctrl.ProgramText & delimiter
            result = Result & CStr(ctrl.XPos - XAdj) & delimiter
            result = Result & CStr(ctrl.YPos - YAdj) & delimiter
        End If
        Return Result
    End Function

    ''' <summary>
    ''' A link record is the marker "Link" followed by its two endpoints made relative to the
    ''' selection origin, again with every field terminated by Chr(169).
    ''' </summary>
    Private Function SerializeLink(ByVal link As clsLink, ByVal XAdj As Integer, ByVal YAdj As Integer) As String
        Dim result As String = ""
        Dim delimiter As String = Chr(169)

        If Not (link Is Nothing) Then
            result = result & "Link" & delimiter
            result = result & CStr(link.PStart.X - XAdj) & delimiter
            result = result & CStr(link.PStart.Y - YAdj) & delimiter
            result = result & CStr(link.PStop.X - XAdj) & delimiter
            result = result & CStr(link.PStop.Y - YAdj) & delimiter
        End If
        Return result
    End Function

    ''' <summary>
    ''' XOffset and YOffset shift the whole pasted block within the view; the toolbar button passes
    ''' zero and the context menu passes the right-click point.
    ''' </summary>
    Private Sub PasteFromClipboard(Optional ByVal XOffset As Integer = 0, Optional ByVal YOffset As Integer = 0)
        Dim ImportStr As String
        Dim delimiter As String
        Dim ctrl As ProgControl
        Dim lnk As clsLink
        Dim PastePos As Integer
        Dim Obj As DbSetup.Program
        Dim ObjStr As String
        Dim p1 As Point
        Dim p2 As Point

        Try
            ResetSizeMode()

            ImportStr = Clipboard.GetText()

            ' only paste if the clipboard contains a ProgramView object
            delimiter = Chr(174)
            ' The header "ProgramView" plus one delimiter is 12 characters, so any clipboard text
            ' that does not begin with it is ignored and the 12 characters are then stripped.
            If Strings.Left(ImportStr, 12) <> "ProgramView" & delimiter Then Exit Sub
            ImportStr = Strings.Right(ImportStr, Len(ImportStr) - 12)

            PastePos = InStr(ImportStr, delimiter)
            ' Each pass cuts off one Chr(174)-terminated record. The loop ends when no delimiter
            ' remains (InStr gives 0) or when a record would be empty (delimiter at position 1).
            Do While PastePos > 1
                ObjStr = Strings.Left(ImportStr, PastePos - 1)
                Obj = ProgObjFromString(ObjStr)

                If Obj.Element <> "Link" Then
                    ctrl = New ProgControl(Obj, Me)
                    ' Left and Top are positions within the visible view, while XPos and YPos also
                    ' add the scroll values, so the stored positions stay correct when the view is
                    ' scrolled. For example, a record with X "30" pasted with a horizontal scroll
                    ' of 100 and XOffset 40 gives Left 70 and XPos 170.
                    ctrl.Left = ctrl.XPos + XOffset
                    ctrl.Top = ctrl.YPos + YOffset
                    ctrl.XPos = ctrl.XPos + HScrollBar1.Value + XOffset
                    ctrl.YPos = ctrl.YPos + VScrollBar1.Value + YOffset
                    ' The element is saved, added to the collection and left selected, so the
                    ' connection pass below and any following move or delete act on the pasted
                    ' block.
                    SaveProgramElementToDB(ctrl)

                    colProgCtrl.AddNewElement(ctrl)
                    ctrl.BringToFront()
                    ctrl.Selected = True
                    ctrl.ShowSizers()
                    ctrl.Cursor = Cursors.SizeAll     ' added 1/16/06 to correct bug with cursor for newly pasted element
                Else
                    ' Link endpoints are Point values, so they are copied out, shifted by the
                    ' scroll value and offset, and then assigned back to PStart and PStop.
                    lnk = New clsLink(Obj)
                    p1 = lnk.PStart
                    p2 = lnk.PStop
                    p1.X = p1.X + (HScrollBar1.Value + XOffset)
                    p1.Y = p1.Y + (VScrollBar1.Value + YOffset)
                    p2.X = p2.X + (HScrollBar1.Value + XOffset)
                    p2.Y = p2.Y + (VScrollBar1.Value + YOffset)
                    lnk.PStart = p1
                    lnk.PStop = p2
                    SaveProgramLinkToDB(lnk)
                    colLinks.AddNewLink(lnk)
                    lnk.Selected = True
                End If

                ImportStr = Strings.Right(ImportStr, Len(ImportStr) - PastePos)
                PastePos = InStr(ImportStr, delimiter)
            Loop

            'Connect new links
            For Each lnk In colLinks.Items
                ' Only selected links are reconnected, which includes every link pasted above
                ' because each one was marked selected as it was created.
                If lnk.Selected = True Then
                    ConnectLinkStart(lnk)
                    ConnectLinkEnd(lnk)
                End If
            Next

            'Make sure scroll bars and toolars are on top
            Me.HScrollBar1.BringToFront()
            ' The pasted controls were brought to the front, so the scroll bars, toolbar and
            ' status panel are raised again to stay above them.
            Me.VScrollBar1.BringToFront()
            Me.ToolStrip1.BringToFront()
            Me.pnlStatus.BringToFront()
            Me.Refresh()

        Catch ex As Exception
            MsgBox("Error in frmProgram.PasteFromClipboard - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds a DbSetup.Program record from one Chr(169)-delimited record, tagging it with this
    ''' form's recipe, program and view and setting RecordID to 0. The toolbar height is added to
    ''' each Y value, so a record with Y "20" and a 25-pixel toolbar gives Y1 45.
    ''' </summary>
    Private Function ProgObjFromString(ByVal ObjStr As String) As DbSetup.Program
        Dim Obj As New DbSetup.Program
        Dim delimiter As String = Chr(169)
        Dim Sub1 As String = ObjStr
        Dim ValStr As String
        Dim NullableSummation As Decimal?

        Obj.RecipeID = miRecipeID
        Obj.ProgramID = miProgramID
        Obj.ProgramViewName = msViewName
        Obj.RecordID = 0
        Obj.Element = GetNextStringSegment(Sub1)

        If Obj.Element = "Link" Then
            ' Link records fill only the coordinate fields; the three inputs are set to 0 so that
            ' the integer columns hold a value.
            Obj.X1 = GetNextStringSegment(Sub1)
            Obj.Y1 = CInt(GetNextStringSegment(Sub1)) + Me.ToolStrip1.Height
            Obj.X2 = GetNextStringSegment(Sub1)
            Obj.Y2 = CInt(GetNextStringSegment(Sub1)) + Me.ToolStrip1.Height
            ' added to avoid NULLS in database integer fields    6/05/07
            Obj.Input1 = 0
            Obj.Input2 = 0
            Obj.Input3 = 0
        Else
            If GetNextStringSegment(Sub1) = "True" Then Obj.Active = True Else Obj.Active = False
            Obj.Comments = GetNextStringSegment(Sub1)

            ValStr = GetNextStringSegment(Sub1)
            ' A non-numeric value such as the "Nothing" written by SerializeProgControl leaves
            ' LoopID1 unset.
            If IsNumeric(ValStr) Then Obj.LoopID1 = CInt(ValStr)
            ' For these five element types LoopID1 is set to NullableSummation, which is never
            ' assigned and so is Nothing; pasted copies of these elements therefore carry no first
            ' loop ID.
            If Obj.Element = "UserLp" Or Obj.Element = "SetPt" Or Obj.Element = "PGain" Or Obj.Element = "IGain" Or Obj.Element = "Mode" Then
                Obj.LoopID1 = NullableSummation
            End If

            ValStr = GetNextStringSegment(Sub1)
            If IsNumeric(ValStr) Then Obj.LoopID2 = CInt(ValStr)

            Obj.Param1 = GetNextStringSegment(Sub1)
            Obj.Param2 = GetNextStringSegment(Sub1)
            Obj.ProgramText = GetNextStringSegment(Sub1)

            ValStr = GetNextStringSegment(Sub1)
            ' When a position field is not numeric, X1 or Y1 keeps its default value.
            If IsNumeric(ValStr) Then Obj.X1 = CInt(ValStr)

            ValStr = GetNextStringSegment(Sub1)
            If IsNumeric(ValStr) Then Obj.Y1 = CInt(ValStr) + Me.ToolStrip1.Height
        End If

        Return Obj
    End Function

    ''' <summary>
    ''' Returns the text before the first Chr(169) and removes it and the delimiter from InpStr
    ''' through ByRef, so repeated calls walk the fields in order. For example, "Link©10©" gives
    ''' "Link" and leaves "10©". An empty field gives "". When no delimiter is left, the result is
    ''' "" and InpStr is not changed.
    ''' </summary>
    Private Function GetNextStringSegment(ByRef InpStr As String) As String
        Dim result As String
        Dim delimiter As String = Chr(169)
        Dim StartPos As Integer
        Dim ResultStr As String = ""

        Try
            If InpStr <> "" Then
                StartPos = InStr(InpStr, delimiter)
                If StartPos > 1 Then
                    ResultStr = Strings.Left(InpStr, StartPos - 1)
                    InpStr = Strings.Right(InpStr, Len(InpStr) - StartPos)
                ElseIf StartPos = 1 Then
                    ResultStr = ""
                    InpStr = Strings.Right(InpStr, Len(InpStr) - StartPos)
                End If
            End If
            result = ResultStr
        Catch ex As Exception
            If Not MoErrLog Is Nothing Then
                MoErrLog.LogEvent(JalbeLia.JalbeLia.LogType.WindowsEventLog, JalbeLia.JalbeLia.LogTargets.Application, "Error in frmPorgram.GetNextStringSegment- " & ex.ToString)
            End If
            Result = ""
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Attaches a link's start point to something it was dropped onto: first the output of a
    ''' selected control, otherwise the open end of another selected link. The first match is saved
    ''' and ends the search.
    ''' </summary>
    Private Sub ConnectLinkStart(ByVal link As clsLink)
        Dim pb As ProgControl
        Dim lnk As clsLink
        Dim inX As Integer
        Dim inY As Integer
        Dim lnX As Integer
        Dim lnY As Integer
        Dim TestPt As Point

        ' Establish the where the link endpoint should test for connections
        TestPt = link.PStart
        ' PStart is stored with the scroll offset added, so the scroll value is subtracted to
        ' compare it with control positions, which are Left and Top in view coordinates.
        lnX = TestPt.X - Me.HScrollBar1.Value
        TestPt = link.PStart
        lnY = TestPt.Y - Me.VScrollBar1.Value

        ' see if the link endpoint is attaching to the output of a pBlock
        For Each pb In colProgCtrl.Items
            If pb.Selected = True And Not pb.OutX Is Nothing Then
                ' Calculate the X/Y location of the link termination point for the input
                inX = CInt(pb.OutX) + pb.Left
                ' A match needs a squared distance below 130, which is within about 11 pixels. For
                ' example, dx 8 and dy 8 gives 128 and matches, while dx 8 and dy 9 gives 145 and
                ' does not.
                If Not pb.OutY Is Nothing Then
                    inY = CInt(pb.OutY + pb.Top)

                    ' Compare the actual link termination point to the actual link destination and test
                    'for a fuzzy match, avoiding Squareroot equation
                    If ((inX - lnX) * (inX - lnX)) + ((inY - lnY) * (inY - lnY)) < 130 Then
                        link.InputID = pb.RecordID
                        Me.SaveProgramLinkToDB(link)
                        Exit Sub
                    End If
                End If
            End If
        Next

        ' see if the outputs of 2 links are being connected together
        Dim LinkEndPoint As Point          ' filler object.  Not used, but required for pass to get PStop property
        ' LinkEndPoint stays at its default (0,0), so a link whose PStop is still (0,0) counts as
        ' having no end. OutputID 0 marks an output that is not yet connected.
        For Each lnk In colLinks.Items
            ' See if the link being tested is selected, has an end point set and the output is open
            If lnk.Selected = True And lnk.PStop <> LinkEndPoint And lnk.OutputID = 0 Then
                ' Calculate the X/Y location of the link termination point for the input
                TestPt = lnk.PStop
                ' When two link ends meet, both records are updated and saved: the new link takes
                ' the other link as its input, and the other link takes the new link as its
                ' output.
                inX = TestPt.X - Me.HScrollBar1.Value
                TestPt = lnk.PStop
                inY = TestPt.Y - Me.VScrollBar1.Value

                ' Compare the actual link termination point with the beginning of the test link
                If ((inX - lnX) * (inX - lnX)) + ((inY - lnY) * (inY - lnY)) < 130 Then
                    ' Found a match
                    link.InputID = lnk.RecordID
                    Me.SaveProgramLinkToDB(link)

                    lnk.OutputID = link.RecordID
                    Me.SaveProgramLinkToDB(lnk)
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Attaches a link's end point to the nearest free input among the four input slots of each
    ''' selected control, then records the connection on both the link and the control.
    ''' </summary>
    Private Sub ConnectLinkEnd(ByVal link As clsLink)
        Dim pb As ProgControl
        Dim inX As Integer
        Dim inY As Integer
        Dim lnX As Integer
        Dim lnY As Integer
        Dim InputNum As Integer
        Dim TestPt As Point

        ' Establish the where the link endpoint should test for connections
        TestPt = link.PStop
        lnX = TestPt.X - Me.HScrollBar1.Value
        TestPt = link.PStop
        lnY = TestPt.Y - Me.VScrollBar1.Value

        ' cycle through the controls looking for open inputs within a small radius of the link endpoint
        For Each pb In colProgCtrl.Items
            For InputNum = 0 To 3
                ' pb(InputNum) is the input's X offset within the control, and InY is its Y
                ' offset; an input with no X or Y offset is skipped.
                If pb.Selected = True And Not pb(InputNum) Is Nothing Then
                    ' Calculate the X/Y location of the link termination point for the input
                    inX = CInt(pb(InputNum)) + pb.Left
                    If Not pb.InY(InputNum) Is Nothing Then
                        ' Besides the 130 squared-pixel radius, the input must be free (InLink
                        ' equal to 0). If IsCircularReference reports a cycle back to
                        ' miLinkStartID, the whole search stops without connecting anything.
                        inY = CInt(pb.InY(InputNum) + pb.Top)

                        ' Compare the actual link termination point to the actual link destination and test for a fuzzy match
                        If (inX - lnX) * (inX - lnX) + (inY - lnY) * (inY - lnY) < 130 AndAlso pb.InLink(InputNum) = 0 Then
                            'have to make sure that pb is not an element in elipse
                            'it is if miLinkStartId is an element in this elipse
                            If IsCircularReference(pb, miLinkStartID) = True Then Exit Sub
                            ' Found a match
                            link.OutputID = pb.RecordID
                            link.OutIndex = InputNum
                            Me.SaveProgramLinkToDB(link)

                            pb.InLink(InputNum) = link.RecordID
                            Me.SaveProgramElementToDB(pb)
                            Exit Sub
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    Private Sub btnPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        ' The toolbar paste first clears the toggled tool buttons and then pastes at the block's
        ' own relative positions with no extra offset.
        UnCheckAllButtons()
        Me.PasteFromClipboard()
    End Sub

    Private Sub mnuCopyElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyElement.Click
        CopyToClipboard()
    End Sub

    Private Sub mnuCutElement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCutElement.Click
        CutToClipboard()
    End Sub

    Private Sub mnuLinkCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLinkCopy.Click
        CopyToClipboard()
    End Sub

    Private Sub mnuLinkCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLinkCut.Click
        CutToClipboard()
    End Sub

#End Region

#Region "Error Report"
    ''' <summary>
    ''' Works only for batch databases. It loads the Program rows into lst and copies each row's
    ''' ErrorText onto the matching loop-type control by RecordID, using an empty string when the
    ''' row has none. The search is linear for each control.
    ''' </summary>
    Private Sub UpdateErrorReport()
        Dim DbInfo As DbSetup.SqlInformation
        Dim lst As New System.Collections.ArrayList()
        Dim BioDB As DbSetup.Program
        Dim pb As ProgControl
        Dim ObjID As Integer
        Dim idx As Integer

        ' only display errors reported while in batch context (not in recipe)
        If msDBType <> "Batch" Then Exit Sub

        DbInfo = moDB.GetDb(lst, msDBName, "Program")

        For Each pb In Me.colProgCtrl.Items

            If pb.Element = "UserLp" Or pb.Element = "SetPt" Or pb.Element = "PGain" Or pb.Element = "IGain" Or pb.Element = "Mode" Then    ' only attempt these tests if type is right otherwise next item will not display

                ObjID = pb.RecordID

                For idx = 0 To (lst.Count - 1)
                    BioDB = CType(lst(idx), DbSetup.Program)
                    If BioDB.RecordID = ObjID Then
                        If BioDB.ErrorText Is Nothing Then
                            pb.ErrorText = ""
                        Else
                            pb.ErrorText = BioDB.ErrorText
                        End If
                        Exit For
                    End If
                Next

                ' Only unselected controls are repainted here, so a selected control keeps its
                ' current drawing.
                If pb.Selected = False Then
                    pb.Refresh()
                End If

            End If

        Next
    End Sub
#End Region

#Region "FormMenuEvents"

    ''' <summary>
    ''' Sets Active on each of the five loop-type elements and saves each one separately; other
    ''' element types are left untouched. mnuStopAll_Click below does the same but clears Active.
    ''' </summary>
    Private Sub mnuRunAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRunAll.Click
        Dim oCtrl As ProgControl

        For Each oCtrl In colProgCtrl.Items
            If oCtrl.Element = "UserLp" Or oCtrl.Element = "SetPt" Or oCtrl.Element = "PGain" Or oCtrl.Element = "IGain" Or oCtrl.Element = "Mode" Then
                oCtrl.Active = True
                SaveProgramElementToDB(oCtrl)
                oCtrl.Refresh()
            End If
        Next
    End Sub

    Private Sub mnuStopAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStopAll.Click
        Dim oCtrl As ProgControl

        For Each oCtrl In colProgCtrl.Items
            If oCtrl.Element = "UserLp" Or oCtrl.Element = "SetPt" Or oCtrl.Element = "PGain" Or oCtrl.Element = "IGain" Or oCtrl.Element = "Mode" Then
                oCtrl.Active = False
                SaveProgramElementToDB(oCtrl)
                oCtrl.Refresh()
            End If
        Next
    End Sub


#End Region

#Region "Button Events"

    Private Sub mnuSaveClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveClose.Click
        Me.Close()
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPaste.Click
        ' Pasting from the context menu uses the right-click point as the offset, so the block's
        ' upper-left corner lands where the menu was opened.
        Me.PasteFromClipboard(Me.moRightClickPt.X, Me.moRightClickPt.Y)
    End Sub

    ''' <summary>
    ''' When moGV is set and its type value is 4, the parent is asked through RequestUnlock and
    ''' editing unlocks only for the named administrator and supervisor groups. For any other type,
    ''' or when moGV is Nothing, editing unlocks at once. The title is refreshed in every case.
    ''' </summary>
    Private Sub btnUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnlock.Click
        Dim moargs As ChildFormEventArgs

        If Not (moGV Is Nothing) Then
            If moGV.MellaViaType = 4 Then 'Added test for LIMS to call Lock procedures
                'Begin Alarm suppression code added for LIMS environment  6/26/06
                'tell parent to let this user make changes
                moArgs = New ChildFormEventArgs("ProgramView Unlock Request")   ' Inform Parent to unlock supresion of alarm detection
                moArgs.BatchName = Me.msDBName
                RaiseEvent RequestUnlock(Me, moArgs)
                'End Alarm suppression code added for LIMS environment   6/26/06

                'Only allow administrator and Supervisor to edit the form
                If Me.moGV.UserGroup = "MellaVia Administrator" Or Me.moGV.UserGroup = "MellaVia Supervisor" Then
                    UnlockToolbar()
                    mbLocked = False
                End If
            Else
                UnlockToolbar()
                mbLocked = False
            End If
        Else
            UnlockToolbar()
            mbLocked = False
        End If

        SetFormTitle()
    End Sub

    Private Sub btnLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLock.Click
        Dim moargs As ChildFormEventArgs

        ' Locking also raises RequestUnlock, so the parent tells the lock and unlock requests
        ' apart only by the message text passed in ChildFormEventArgs.
        moargs = New ChildFormEventArgs("ProgramView Locked")    'Inform parent to supress the detection of system alarms
        moargs.BatchName = Me.msDBName
        RaiseEvent RequestUnlock(Me, moargs)

        LockToolbar()
        mbLocked = True

        SetFormTitle()
    End Sub

    ''' <summary>
    ''' Mouse down and mouse up on the placement tool are forwarded to the form's own handlers, so a
    ''' drop behaves as if the form itself were clicked.
    ''' </summary>
    Private Sub moPlaceTool_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles moPlaceTool.MouseDown
        frmProgram_MouseDown(sender, e)
    End Sub

    Private Sub moPlaceTool_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles moPlaceTool.MouseMove
        ' move the place tool object with the mouse, translating into screen coordinates.  X and Y are passed with respect to
        ' the left corner of the element already in place, but once it is dropped this is not the case, so each time it must be adjusted
        moPlaceTool.Left += e.X
        ' e.X and e.Y are relative to the tool's own corner, so adding them moves the tool by the
        ' distance the cursor travelled from that corner and keeps it under the mouse.
        moPlaceTool.Top += e.Y
    End Sub

    Private Sub moPlaceTool_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles moPlaceTool.MouseUp
        frmProgram_MouseUp(sender, e)
    End Sub

    Private Sub btnLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLabel.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnComment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnComment.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.Close()
    End Sub

    Private Sub btnPGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPGain.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnIGain_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIGain.Click
        ToolBarButtonHandler(sender)
    End Sub

    Private Sub btnMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMode.Click
        ToolBarButtonHandler(sender)
    End Sub

   
    ''' <summary>
    ''' Captures the same drawing area as btnPrint_Click, but places the bitmap on the clipboard
    ''' instead of printing it.
    ''' </summary>
    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Dim loc As New Point(0, Me.ToolStrip1.Height)
        loc = Me.PointToScreen(loc)

        Dim gFrom As Graphics = Me.CreateGraphics
        Dim sz As New Size(Me.ClientSize.Width - Me.VScrollBar1.Width, Me.ClientSize.Height - Me.ToolStrip1.Height - Me.StatusStrip1.Height - Me.HScrollBar1.Height)
        If Me.memImage IsNot Nothing Then Me.memImage.Dispose()
        Me.memImage = New Bitmap(Me.ClientSize.Width - Me.VScrollBar1.Width, Me.ClientSize.Height - Me.ToolStrip1.Height - Me.StatusStrip1.Height - Me.HScrollBar1.Height, gFrom)

        Dim g As Graphics = Graphics.FromImage(Me.memImage)
        g.CopyFromScreen(loc.X, loc.Y, 0, 0, sz)
        g.Dispose()
        gFrom.Dispose()
        My.Computer.Clipboard.SetImage(Me.memImage)
        ' The clipboard keeps this bitmap and reads it when the picture is pasted, so the next
        ' capture must not dispose it.
        Me.memImage = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' These delegate signatures describe the form's events that carry ChildFormEventArgs;
    ''' RequestUnlock is raised by both the lock and unlock buttons.
    ''' </summary>
    Public Delegate Sub FormRenamedEventHandler(ByVal Sender As Object, ByVal e As ChildFormEventArgs)
    Public Delegate Sub ParentNotifyEventHandler(ByVal Sender As Object, ByVal e As ChildFormEventArgs)
    Public Delegate Sub RequestUnlockEventHandler(ByVal Sender As Object, ByVal e As ChildFormEventArgs)

End Class

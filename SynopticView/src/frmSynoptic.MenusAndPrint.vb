Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing ' used to print the image containing the drawing
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.Control

Partial Public Class frmSynoptic
    Inherits System.Windows.Forms.Form

    ' These variables and properties hold display information

    ' These variables are newly added to process form printing


    Private Sub LoadSynopticFromString(ByVal SynString As String, Optional ByVal PosOverride As Object = Nothing)
        '
        'Desc.: This routine handles loading the Synoptic view control collection and the
        '       element's properties from a string.
        '
        'Inputs: string starting with "NBS Synoptic Form|#" followed by element records,
        '        each ending with "#" and holding "|"-delimited values
        '
        'Updates: A new control will be added and its property values are set from the passed string
        '

        Dim loElement As SynElement
        Dim liCount As Integer
        Dim loFirstElement As SynElement = Nothing
        Dim loLine As SynopticView.clsLine
        Dim liSepLoc As Integer
        Dim loStrt As Point
        Dim loFin As Point
        Dim lsTempString As String
        Dim lsValString As String
        Dim loPos As Point
        liCount = 0

        Try

            ' The header "NBS Synoptic Form|#" is exactly 19 characters. Any string without it,
            ' including ordinary clipboard text, loads nothing and shows no message.
            lsTempString = Microsoft.VisualBasic.Left(SynString, 19)

            'Check for the proper type of data
            If (lsTempString <> "NBS Synoptic Form|#") Then
                Exit Sub
            End If

            SynString = Microsoft.VisualBasic.Right(SynString, Len(SynString) - 19)

            Do While SynString <> ""

                ' Find the next "#" and assign the text up to it to the local string
                liSepLoc = InStr(SynString, "#")
                ' If the text starts with "#" (an empty record) or has no "#" left, everything
                ' after that point is discarded and parsing ends.
                If liSepLoc > 1 Then
                    lsTempString = Microsoft.VisualBasic.Left(SynString, liSepLoc - 1)

                    SynString = Microsoft.VisualBasic.Right(SynString, Len(SynString) - liSepLoc)

                    ' Create a new synoptic element
                    lsValString = GetNextStringSegment(lsTempString)
                    ' The first field names the record type. A line record is
                    ' Line|X1|Y1|X2|Y2|Width|EndStyle|Color|. Any other type is
                    ' Type|LoopID|Param|Format|Left|Top|Width|Height|High|Low|Color|.
                    If lsValString = "Line" Then

                        'Set the properties for a line object
                        lsValString = GetNextStringSegment(lsTempString)
                        ' loStrt and loFin are declared outside the loop. A blank coordinate
                        ' therefore keeps the value from the previous line record, or 0 for the
                        ' first one.
                        If lsValString <> "" Then
                            loStrt.X = CType(lsValString, Integer)
                        End If
                        lsValString = GetNextStringSegment(lsTempString)
                        If lsValString <> "" Then
                            loStrt.Y = CType(lsValString, Integer)
                        End If
                        lsValString = GetNextStringSegment(lsTempString)
                        If lsValString <> "" Then
                            loFin.X = CType(lsValString, Integer)
                        End If
                        lsValString = GetNextStringSegment(lsTempString)
                        If lsValString <> "" Then
                            loFin.Y = CType(lsValString, Integer)
                        End If

                        ' A non-numeric coordinate, width or end style makes CType throw, which
                        ' aborts the whole load. Records read before it stay on the canvas and in
                        ' the database.
                        loLine = New clsLine(loStrt, loFin)
                        colLines.AddNewLine(loLine)

                        liCount = liCount + 1
                        lsValString = GetNextStringSegment(lsTempString)
                        If lsValString <> "" Then
                            loLine.Width = CType(lsValString, Integer)
                        End If
                        lsValString = GetNextStringSegment(lsTempString)
                        If lsValString <> "" Then
                            loLine.EndStyle = CType(lsValString, clsLine.LineEndStyle)
                        End If

                        lsValString = GetNextStringSegment(lsTempString)
                        If lsValString <> "" Then
                            loLine.Color = Color.FromName(lsValString)
                        End If

                        loLine.Selected = True
                        loLine.ShowSizers()
                        ' Each pasted line is saved at once and left selected with sizers, so the
                        ' new group can be dragged as a whole.
                        SaveSynopticLineToDB(loLine)

                        loLine = Nothing
                    Else

                        ' Reserve an ID for the new element
                        loElement = colSynCtrl.AddNewElement(lsValString)
                        ' This counter includes lines and records whose type AddNewElement
                        ' rejects. The position override further down therefore applies only when
                        ' the string holds exactly one record.
                        liCount = liCount + 1
                        ' Only an element can receive the paste position. A single line record
                        ' leaves loFirstElement as Nothing.
                        If liCount = 1 Then loFirstElement = loElement
                        If Not (loElement Is Nothing) Then

                            'Set the properties for the new control from the strung values
                            lsValString = GetNextStringSegment(lsTempString)
                            ' A non-numeric loop ID leaves the element's LoopID and LpName as
                            ' AddNewElement set them.
                            If IsNumeric(lsValString) Then
                                loElement.LoopID = CType(lsValString, Integer)
                                loElement.LpName = GetAliasName(loElement.LoopID)
                            End If

                            'Selected Parameter
                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.Param = lsValString
                            End If

                            ' Display Format
                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.DispFormat = lsValString
                            End If

                            'Get INdividual Control LEFT
                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.Left = CType(lsValString, Integer)
                            End If
                            'Get INdividual Control TOP
                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.Top = CType(lsValString, Integer)
                            End If
                            'Get INdividual Control WIDTH
                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.Width = CType(lsValString, Integer)
                            End If
                            'Get INdividual Control HEIGHT
                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.Height = CType(lsValString, Integer)
                            End If

                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.DispHigh = lsValString
                            End If

                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.DispLow = lsValString
                            End If

                            lsValString = GetNextStringSegment(lsTempString)
                            If lsValString <> "" Then
                                loElement.Color = Color.FromName(lsValString)
                            End If

                            ' The element is saved at its stored position first. If a paste point
                            ' applies, it is saved a second time after the move.
                            SaveSynopticElementToDB(loElement)

                            loElement.BringToFront()
                            loElement.Selected = True
                            loElement.ShowSizers()
                            loElement = Nothing
                        End If
                    End If
                Else
                    SynString = ""
                End If
            Loop
            If liCount = 1 And Not PosOverride Is Nothing Then
                If Not loFirstElement Is Nothing Then
                    loPos = CType(PosOverride, Point)
                    loFirstElement.Left = loPos.X
                    loFirstElement.Top = loPos.Y
                    ' This saves again because the element was already written at its template
                    ' position.
                    SaveSynopticElementToDB(loFirstElement)

                End If
            End If
            loFirstElement = Nothing
            Me.Refresh()

        Catch ex As Exception

            ' Display error message
            MsgBox("Error in frmSynoptic.LoadSynopticFromString - " & ex.ToString)

        End Try


    End Sub

    ''' <summary>
    ''' This consumes input because InpStr is ByRef. For example, "12|PV|" returns "12" and leaves
    ''' "PV|", and an empty field ("|PV|") returns "" and leaves "PV|". A last field with no
    ''' trailing "|" returns "" and leaves the input unchanged.
    ''' </summary>
    Private Function GetNextStringSegment(ByRef InpStr As String) As String
        '
        'Desc.: This routine returns the first string delimited by "|" in the input string and
        '       removes both that string and the following "|" from the input string.
        '
        ' Inputs: InpStr
        '
        ' Returns: The first segment of the input string (up to the first "|" character
        '
        Dim lsSeg As String
        Dim liSeparatorLoc As Integer

        lsSeg = ""

        Try

            If InpStr <> "" Then

                ' Find the next "|" separator and, if it exists, create the segment substring
                liSeparatorLoc = InStr(InpStr, "|")
                If liSeparatorLoc > 0 Then
                    lsSeg = Microsoft.VisualBasic.Left(InpStr, liSeparatorLoc - 1)

                    ' Truncate the original string to remove the previously found substring
                    InpStr = Microsoft.VisualBasic.Right(InpStr, Len(InpStr) - liSeparatorLoc)
                End If
            End If
            Return lsSeg

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Error, _
                    JalbeLia.JalbeLia.LogTargets.File, _
                    "Error in frmSynoptic.GetNextStringSegment- " & ex.ToString)
            End If

            Return ""

        End Try
    End Function


    Private Sub mnuCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCopy.Click
        CopyToClipboard()
    End Sub

    Private Sub mnuCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCut.Click
        CutToClipboard()

    End Sub

    Private Sub LineCopyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineCopyToolStripMenuItem.Click
        CopyToClipboard()
    End Sub

    Private Sub LineCutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LineCutToolStripMenuItem.Click
        CutToClipboard()
    End Sub


    Private Sub btnPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        PasteFromClipboard()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Dim liListLoop As Integer
        Dim llDiffMin As Long
        Dim llDiffSec As Long
        Dim llDiffHr As Long
        Dim lfDiffHr As Single
        Dim loElement As SynElement
        Dim loRow As DataRow

        ' Setup to run 2x/sec
        Timer1.Interval = 500

        ' Read control items on initial pass
        If mbReadCfg Then
            'Force database read
            mbReadCfg = False
            ' This runs outside the Try, so an exception here is not logged by this handler.
            ' Because mbReadCfg is cleared first, the read is not retried on later ticks.
            ReadSynopticConfig()
            pnlStatus.BringToFront()

        End If

        Try
            'Increment timer "tick" counter
            miTimerCount = miTimerCount + 1
            ' The counter cycles 0 to 3, one step per 500 ms tick. Counts 0 and 2 come every 1 s
            ' (EFT), and count 0 every 2 s (loop status).
            If miTimerCount > 3 Then miTimerCount = 0

            If miTimerCount = 0 Or miTimerCount = 2 Then
                ' For a BATCH database, EFT is updated every 1 second
                If msDBType = "Batch" Then
                    If mbBatchEnded Then
                        lblEFT.Text = "EFT:  Batch Ended"
                    Else
                        'Get last EFT reset time
                        mdBatchStartTime = GetLastEFTReset()

                        If (Not mbDecHrs) Then
                            'Compute time difference between EFT reset time and current time
                            llDiffSec = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now)

                            ' Example: 3725 s gives 62 min and 5 s, then 1 h and 2 min, shown as
                            ' "1:02:05". The "###0" format has no upper limit, so hours keep
                            ' counting past 24.
                            llDiffMin = llDiffSec \ 60
                            llDiffSec = llDiffSec Mod 60

                            llDiffHr = llDiffMin \ 60
                            llDiffMin = llDiffMin Mod 60

                            lblEFT.Text = "EFT:  " & Format(llDiffHr, "###0") & ":" & Format(llDiffMin, "00") & ":" & Format(llDiffSec, "00")
                        Else
                            'Compute time difference between EFT reset time and current time in decimal hours
                            lfDiffHr = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now) / 3600
                            lblEFT.Text = "EFT:  " & Format(lfDiffHr, "###0.000")
                        End If
                    End If


                End If
            End If

            If miTimerCount = 0 Then
                ' For a BATCH database, element status is updated every 2 seconds
                If msDBType = "Batch" Then

                    'Get status for each element in the Control collection from the
                    'loop status datatable.

                    ' Get loop status for control elements
                    For Each loElement In colSynCtrl

                        liListLoop = loElement.LoopID

                        ' Elements whose LoopID has no row in moStatus, such as -1 for "none",
                        ' keep their last displayed values.
                        If Not moStatus Is Nothing Then
                            For Each loRow In moStatus.Rows
                                If loRow("LoopID") = liListLoop Then

                                    ' A DBNull or non-convertible field throws here. That skips
                                    ' the remaining elements until the next 2-second pass.
                                    loElement.PV = CType(loRow("PV"), Single)
                                    loElement.SP = CType(loRow("SP"), Single)
                                    loElement.OU = CType(loRow("Output"), Single)
                                    loElement.Mode = CType(loRow("Mode"), String)
                                    loElement.Units = CType(loRow("Units"), String)
                                    loElement.UpdateElement()

                                    Exit For
                                End If

                            Next loRow
                        End If
                    Next
                End If

            End If
        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Error, _
                    JalbeLia.JalbeLia.LogTargets.File, _
                    "Error in frmSynoptic.Timer1Tick- " & ex.ToString)
            End If
        End Try

    End Sub

    Private Sub mnuProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProperties.Click
        SynElementPropDialog()
    End Sub

    ''' <summary>
    ''' The dialog is prefilled from the first selected element only. Its values are then applied to
    ''' every selected element. If that first element has a custom dialog, only it is updated and
    ''' the standard dialog is not shown.
    ''' </summary>
    Private Sub SynElementPropDialog()
        Dim loElement As SynElement
        Dim lfrmDialog As frmSetup
        Dim lbCusVal As Boolean
        Dim loRow As DataRow
        Dim lsdbInfo As DbSetup.SqlInformation

        Try
            lfrmDialog = New frmSetup(moErrLog)

            ' With an empty collection nothing is shown. If elements exist but none is selected,
            ' the dialog still opens with defaults and changes nothing.
            If colSynCtrl.Count = 0 Then
                Exit Sub
            Else
                lfrmDialog.Text = "Synoptic Element Properties"

                ' Clear the loop data table
                If Not moLpTbl Is Nothing Then
                    ' Clearing first stops GetDb from appending a second copy of the loop rows to
                    ' the same table.
                    moLpTbl.Clear()
                End If

                ' Get the local Loop data from the existing database
                If msDBType = "Batch" Then
                    ' Batch views take loops from the batch database. Other views take loops from
                    ' the recipe identified by miRecipeID.
                    lsdbInfo = moDB.GetDb(False, moLpTbl, msDBName, "Loops")
                Else
                    'update from current recipe definition
                    lsdbInfo = moDB.GetDb(miRecipeID, moLpTbl, "RecipeDatabase", "Loops")
                End If

                ' Review each row in the loop data and add it to the combobox list
                If Not moLpTbl Is Nothing Then
                    For Each loRow In moLpTbl.Rows
                        lfrmDialog.AddLoopsItem(loRow("AliasName"))
                    Next

                End If

                ' Update the Form
                For Each loElement In colSynCtrl
                    If loElement.Selected = True Then

                        loElement.Refresh()
                        ' does the current control use a custom properties dialog???
                        lbCusVal = loElement.CustomPropertyDialog
                        If lbCusVal = True Then
                            loElement.DoCustomPropertyDialog()
                            SaveSynopticElementToDB(loElement)
                        Else
                            lfrmDialog.Color = loElement.Color
                            ' LoopStatus and BarGauge get neither a colour choice nor parameter
                            ' options. Only BarGauge shows the min/max range fields.
                            If loElement.CtrlName = "LoopStatus" Or loElement.CtrlName = "BarGauge" Then
                                lfrmDialog.cmbColor.Enabled = False
                                lfrmDialog.ShowParamOptions = False
                                lfrmDialog.ShowColor = False
                            End If

                            If loElement.CtrlName = "BarGauge" Then
                                lfrmDialog.ShowMinMax = True
                            Else
                                lfrmDialog.ShowMinMax = False
                            End If

                            lfrmDialog.Format = loElement.DispFormat
                            lfrmDialog.Max = loElement.DispHigh
                            lfrmDialog.Min = loElement.DispLow
                            lfrmDialog.Param = loElement.Param
                            lfrmDialog.LoopName = loElement.LpName

                        End If
                        loElement.Refresh()
                        Exit For
                    End If

                Next

                If lbCusVal = False Then

                    lfrmDialog.ShowDialog()
                    If lfrmDialog.Cancel Then

                        Exit Sub
                    End If

                    ' Update all selected elements color, param, hi & low, format
                    ' loop name, and loopID
                    For Each loElement In colSynCtrl
                        If loElement.Selected = True Then
                            ' Every field is overwritten on all selected elements, including ones
                            ' of a different type from the element used to prefill the dialog.
                            loElement.Color = lfrmDialog.Color
                            loElement.Param = lfrmDialog.Param
                            loElement.DispHigh = lfrmDialog.Max
                            loElement.DispLow = lfrmDialog.Min
                            loElement.DispFormat = lfrmDialog.Format
                            loElement.LpName = lfrmDialog.LoopName

                            ' "none" maps to LoopID -1. If the alias is not found in moLpTbl,
                            ' LpName changes but LoopID is left as it was.
                            If lfrmDialog.LoopName = "none" Then
                                loElement.LoopID = -1
                            Else
                                If Not moLpTbl Is Nothing Then
                                    For Each loRow In moLpTbl.Rows
                                        If loRow("AliasName") = loElement.LpName Then
                                            loElement.LoopID = loRow("LoopID")
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            loElement.Refresh()
                            SaveSynopticElementToDB(loElement)
                        End If
                    Next
                End If


            End If
            Me.Refresh()
        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Error, _
                    JalbeLia.JalbeLia.LogTargets.File, _
                    "Error in frmSynoptic - SynElement Properties - " & ex.ToString)
            End If

        End Try
    End Sub

    Private Sub btnPicture_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPicture.Click
        ToolBarButtonHandler(sender)

    End Sub

    Private Sub mnuToBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuToBack.Click
        Dim loElement As SynElement
        For Each loElement In colSynCtrl
            If loElement.Selected = True Then
                loElement.SendToBack()
            End If
        Next

    End Sub

    Private Sub mnuToFront_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuToFront.Click
        Dim loElement As SynElement
        For Each loElement In colSynCtrl
            If loElement.Selected = True Then
                loElement.BringToFront()
            End If
        Next
    End Sub


    ' This class holds the two end points of a line segment and is a helper class for
    ' computing Line Clipping
    Private Class LineSeg
        ''' <summary>
        ''' For a line these are the two end points. For a rectangle they are the top-left and the
        ''' exclusive bottom-right corners. A value of -1 means no point was found.
        ''' </summary>
        Public X1 As Integer
        Public Y1 As Integer
        Public X2 As Integer
        Public Y2 As Integer
    End Class


    '--------------------------------------------------------------------------------------------------------
    '-------   Modifed Buttons Click Handlers to Process Save, Copy ,Print, Import Button Click Events ------
    '--------------------------------------------------------------------------------------------------------
    Private Sub frmSynoptic_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        pnlStatus.Left = 0
        pnlStatus.Width = Me.ClientRectangle.Width

        ' The buttons are laid out right to left from 150 px inside the form's outer width, with
        ' 20 px gaps.
        btnSave.Left = Me.Width - 150
        btnPrint.Left = btnSave.Left - btnPrint.Width - 20
        btnCopy.Left = btnPrint.Left - btnCopy.Width - 20
        pnlStatus.BringToFront()
    End Sub

    Private Sub btnTmplt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnTmplt.Click
        Dim loPos As Point
        Dim loScreenPos As Point

        loPos = New Point
        loPos.X = 2
        loPos.Y = 30
        ' The menu opens just below the toolbar, 2 px in and 30 px down from the form's client
        ' origin.
        loScreenPos = Me.PointToScreen(loPos)
        mnuTemplate.Show(loScreenPos)
    End Sub

    Private Sub mnuSaveTmpAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveTmpAs.Click
        Dim lfSaveTmp As SaveFileDialog
        Dim lsOutString As String
        Dim loOutFile As System.IO.StreamWriter

        lfSaveTmp = New SaveFileDialog()

        lfSaveTmp.DefaultExt = ".stp"
        lfSaveTmp.Title = "Save Synoptic Template File"
        lfSaveTmp.Filter = "Synoptic template files (*.stp)|*.stp"
        lfSaveTmp.FilterIndex = 1
        lfSaveTmp.RestoreDirectory = True
        lfSaveTmp.InitialDirectory = Application.StartupPath

        If lfSaveTmp.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' If the view serializes to an empty string, no file is written and the current
            ' template name is kept.
            lsOutString = SaveSynopticViewToString(True)
            If lsOutString <> "" Then
                ' StreamWriter replaces any existing file of that name.
                loOutFile = New System.IO.StreamWriter(lfSaveTmp.FileName)
                loOutFile.Write(lsOutString)
                loOutFile.Close()
                msTemplateName = lfSaveTmp.FileName
                mnuSaveTmp.Enabled = True
            End If
        End If

    End Sub

    Private Sub mnuOpenTmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuOpenTmp.Click
        Dim lfOpenTmp As OpenFileDialog
        Dim lsInString As String
        Dim loInFile As System.IO.StreamReader

        lfOpenTmp = New OpenFileDialog()

        lfOpenTmp.InitialDirectory = Application.StartupPath
        lfOpenTmp.Filter = "Synoptic template files (*.stp)|*.stp"
        lfOpenTmp.FilterIndex = 1
        lfOpenTmp.RestoreDirectory = True

        If lfOpenTmp.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Clear the existing elements
            DeleteSelectedControls(True)
            DeleteSelectedLines(True)

            loInFile = New System.IO.StreamReader(lfOpenTmp.FileName)
            lsInString = loInFile.ReadToEnd()
            loInFile.Close()
            ' A file without the synoptic header loads nothing. It still becomes the current
            ' template, and Save is enabled.
            LoadSynopticFromString(lsInString) ' this function is in frmSynoptic.vb part
            ResetSizeMode()
            msTemplateName = lfOpenTmp.FileName
            mnuSaveTmp.Enabled = True
            pnlStatus.BringToFront()
        End If

    End Sub

    Private Sub mnuSaveTmp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveTmp.Click
        Dim lsOutString As String
        Dim loOutFile As System.IO.StreamWriter

        ' Until a template has been opened or saved, this does nothing.
        If msTemplateName <> "" Then
            lsOutString = SaveSynopticViewToString(True)
            If lsOutString <> "" Then
                loOutFile = New System.IO.StreamWriter(msTemplateName)
                loOutFile.Write(lsOutString)
                loOutFile.Close()
            End If
        End If

    End Sub


    ''' <summary>
    ''' This walks the line one x pixel at a time and computes y from the slope. It returns the
    ''' first and last points that fall inside CtlR, relative to CtlR's top-left. Example: line
    ''' (0,0)-(10,5) and rectangle (4,0)-(8,10) give (0,2)-(3,4), because CInt(3.5) rounds to 4 and
    ''' x = 8 is excluded.
    ''' </summary>
    Private Function GetIntersectionRect(ByVal L As LineSeg, ByVal CtlR As LineSeg) As LineSeg
        ' This method will return the major intersection rectangle Imn Control Canvas of a line 
        Dim LS As New LineSeg()
        LS.X1 = -1
        LS.Y1 = -1
        LS.X2 = -1
        LS.Y2 = -1
        Dim Slope As Single
        Dim Xi As Integer
        Dim Yr As Integer
        Dim Direction

        If L.X2 >= L.X1 Then
            Direction = 1
        Else
            Direction = -1
        End If

        ' When X1 equals X2 the loop runs once, so only (X1, Y1) is tested.
        If L.X1 = L.X2 Then
            Slope = 0
        Else
            Slope = (CSng(L.Y2) - CSng(L.Y1)) / (CSng(L.X2) - CSng(L.X1))
        End If

        For Xi = L.X1 To L.X2 Step Direction
            Yr = CInt((CSng(Xi) - CSng(L.X1)) * Slope) + L.Y1
            ' The right and bottom edges are exclusive, so a point on X2 or Y2 is outside.
            If (Xi >= CtlR.X1 And Xi < CtlR.X2) And (Yr >= CtlR.Y1 And Yr < CtlR.Y2) Then
                ' so the point lies in the region. points of intersections will not be counted more than twice
                ' to work out the left and right region axis

                If LS.X1 < 0 Then
                    ' Xi is at least CtlR.X1 here, so once set, LS.X1 is never negative and the
                    ' first hit is kept.
                    LS.X1 = Xi - CtlR.X1
                    LS.Y1 = Yr - CtlR.Y1
                End If

                ' you may set the axis just by one point too
                LS.X2 = Xi - CtlR.X1
                LS.Y2 = Yr - CtlR.Y1

            End If
        Next

        Return LS

    End Function

    Private Sub PD_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PD.PrintPage

        Dim currentBrush As Brush = New SolidBrush(Color.Black)
        Dim currentFont As New Font("Arial", 8, FontStyle.Bold)

        ' The title and the image come from memImage as captured by the last print click.
        ' HasMorePages is never set, so the output is always a single page.
        e.Graphics.DrawString(Me.Text, currentFont, currentBrush, 75, 75)

        'Paint the Form Image with specific location on the printing page
        e.Graphics.DrawImage(memImage, 75, 100)

        currentFont.Dispose()
        currentBrush.Dispose()

    End Sub

    Private Sub mnuFormPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFormPaste.Click
        Dim lsTempString As String

        Try
            lsTempString = Clipboard.GetText()

            If moPastePoint Is Nothing Then
                LoadSynopticFromString(lsTempString) ' this function is in frmSynoptic.vb part
            Else
                LoadSynopticFromString(lsTempString, moPastePoint) ' this function is in frmSynoptic.vb part
            End If

            ' Clearing the point means a later paste without a newly chosen point keeps the
            ' positions stored in the text.
            moPastePoint = Nothing

            Me.Refresh()
        Catch ex As Exception
            'Display error message
            MsgBox("Error in frmSynoptic.PasteFromClipboard - " & ex.ToString)
        End Try

    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Close()
    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim strtPoint As New Point(0, ToolStrip1.Height)
        Dim clientImageSize As Size
        Dim chartImageSize As Size
        Dim Gphx As Graphics
        Dim memGph As Graphics

        ' Capturing before the print dialog opens keeps the dialog out of the image. Any window
        ' lying over the form at this moment is copied into it.
        strtPoint = Me.PointToScreen(strtPoint)
        Gphx = Me.CreateGraphics()

        ' Create a new image accept the form screen image
        clientImageSize = ClientSize
        chartImageSize = New Size(ClientSize.Width, ClientSize.Height - ToolStrip1.Height - StatusStrip1.Height)

        ' The client height must exceed the combined tool strip and status strip heights, or the
        ' Bitmap constructor throws. A minimized form has a client height of 0.
        memImage = New Bitmap(ClientSize.Width, ClientSize.Height - ToolStrip1.Height - StatusStrip1.Height, Gphx)

        'Create a new graphics object for this image that is to be printed later on
        memGph = Graphics.FromImage(memImage)
        'Copy the form image by taking a screen shot
        memGph.CopyFromScreen(strtPoint.X, strtPoint.Y, 0, 0, chartImageSize)

        'Instantiate class object for printing process
        PD = New System.Drawing.Printing.PrintDocument()
        PPD = New PrintDialog()
        PPD.Document = PD
        PPD.UseEXDialog = True
        If PPD.ShowDialog = DialogResult.OK Then
            PD.Print()
        End If

        ' Print runs synchronously, so PrintPage has finished before the document is disposed.
        PD.Dispose()

    End Sub

    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        Dim strtPoint As New Point(0, ToolStrip1.Height)
        Dim clientImageSize As Size
        Dim chartImageSize As Size
        Dim Gphx As Graphics
        Dim memGph As Graphics

        strtPoint = Me.PointToScreen(strtPoint)
        Gphx = Me.CreateGraphics()

        ' Create a new image accept the form screen image
        clientImageSize = ClientSize
        chartImageSize = New Size(ClientSize.Width, ClientSize.Height - ToolStrip1.Height - StatusStrip1.Height)

        memImage = New Bitmap(ClientSize.Width, ClientSize.Height - ToolStrip1.Height - StatusStrip1.Height, Gphx)

        'Create a new graphics object for this image that is to be printed later on
        memGph = Graphics.FromImage(memImage)
        'Copy the form image by taking a screen shot
        memGph.CopyFromScreen(strtPoint.X, strtPoint.Y, 0, 0, chartImageSize)
        ' The clipboard gets the same region that Print uses: the client area between the tool
        ' strip and the status strip.
        My.Computer.Clipboard.SetImage(memImage)

    End Sub

#Region "Win Form Designer Generated Variables, Declarations and Methods"

    Public Delegate Sub ParentNotifyEventHandler(ByVal Sender As System.Object, ByVal e As ChildFormEventArgs)
    Public Delegate Sub FormRenamedEventHandler(ByVal Sender As System.Object, ByVal e As ChildFormEventArgs)

#End Region

End Class

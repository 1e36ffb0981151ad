Option Strict Off
Option Explicit On
Imports JalbeLia
Imports DbSetup

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region "Member variables"
#End Region
#Region "Controls"
#End Region
    Private Function SecondsToDecH(ByVal Seconds As Long) As String
        Dim ResultHrs As Single
        Dim ResultString As String

        Try
            'SecondsToDecH converts an incoming # of seconds to an outgoing decimal hours string ("###0.0")
            ResultHrs = Seconds / 3600.0!
            ResultString = Format(ResultHrs, "###0.0")
        Catch excp As Exception
            'Log an error with he VB error handler.
            'Note that moErrLog was initialized to a reference to a global error logger in the
            ' "LoadTrendDisplay" routine, so SHOULD point to a valid event logger.
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.SecondsToDecH - " & excp.ToString)
            End If
            ResultString = ""
        End Try

        Return ResultString
    End Function

    Private Sub DrawGrid(ByVal G As System.Drawing.Graphics, ByVal R As Rectangle)
        Dim iRow, iCol As Integer
        Dim fTmpTop, fTmpLeft, fMaxTop, fMaxLeft As Single
        Dim PenStyle As System.Drawing.Pen
        'This draws the grid lines on the graph.

        Try
            'First I get the dimensions of the picture object.
            fMaxLeft = picGraph.ClientSize.Width
            fMaxTop = picGraph.ClientSize.Height - 1

            'First draw the vertical and horizontal lines:
            PenStyle = New System.Drawing.Pen(System.Drawing.Color.Gray, 1.0!)
            PenStyle.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
            'This first loop draws the horizontal lines on the graph - one long line for each division
            For iRow = 1 To 4
                ' Four horizontal lines split the height minus 1 into fifths. Example: a client
                ' height of 201 gives lines at 40, 80, 120 and 160. Lines outside the clip
                ' rectangle are skipped, so a partial repaint draws only what it covers.
                fTmpTop = fMaxTop * iRow / 5.0!
                If (fTmpTop >= R.Top) And (fTmpTop <= R.Bottom) Then
                    G.DrawLine(PenStyle, R.Left, CInt(fTmpTop), R.Right, CInt(fTmpTop))
                End If
            Next

            'and this loop draws the vertical grid lines on the graph
            For iCol = 1 To 3
                ' Three vertical lines split the width into quarters. Example: a width of 800
                ' gives lines at 200, 400 and 600.
                fTmpLeft = fMaxLeft * iCol / 4.0!
                If (fTmpLeft >= R.Left) And (fTmpLeft <= R.Right) Then
                    G.DrawLine(PenStyle, CInt(fTmpLeft), R.Top, CInt(fTmpLeft), R.Bottom)
                End If
            Next

            PenStyle.Dispose()
        Catch excp As Exception
            'On error, clean up and write to log file
            If PenStyle IsNot Nothing Then PenStyle.Dispose()
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.DrawGrid - " & excp.ToString)
            End If
        End Try
    End Sub
#Region "Mouse Actions - Zoom and EFT Read:"
    Private Sub picGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseDown
        'This shows the EFT or zoom lines, depending on the situation.

        Try
            'This controls a "red line" which shows the EFT.
            If mbReadMode Then
                'If we are reading EFT values, just set the ref. line to the correct position once, and show it.
                picLine1.Top = picGraph.Top + 2
                picLine1.Height = picGraph.ClientSize.Height
                picLine1.Left = e.X + picGraph.Left + 2
                picLine1.Width = 1
                picLine1.Visible = True
                lblEFT.Visible = True
                txtEFT.Visible = True
                ShowReadValues(e.X)
            ElseIf mbZoomMode Then
                'This is the zoom lines procedure:
                'If we are in zoom mode, set up and show the 4 lines
                picLine1.Top = e.Y + picGraph.Top + 2
                picLine1.Left = e.X + picGraph.Left + 2
                picLine1.Height = 1
                picLine1.Width = 1
                picLine2.Top = e.Y + picGraph.Top + 2
                picLine2.Left = e.X + picGraph.Left + 2
                picLine2.Height = 1
                picLine2.Width = 1
                picLine3.Top = e.Y + picGraph.Top + 2
                picLine3.Left = e.X + picGraph.Left + 2
                picLine3.Height = 1
                picLine3.Width = 1
                picLine4.Top = e.Y + picGraph.Top + 2
                picLine4.Left = e.X + picGraph.Left + 2
                picLine4.Height = 1
                picLine4.Width = 1
                picLine1.Visible = True
                picLine2.Visible = True
                picLine3.Visible = True
                picLine4.Visible = True
            End If
        Catch excp As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.picGraphMouseDown - " & excp.ToString)
            End If
        End Try
    End Sub

    Private Sub picGraph_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseMove
        Dim lXTmp, lYTmp As Integer 'local variables

        'These calculate the X and Y position, but don't let them go outside the picture object's boundaries:
        lblEvDesc.Visible = False 'Toggle off the event description on mouse move.
        Try
            lXTmp = e.X
            ' The position is clamped to the plot area, so the lines stay inside it while dragging
            ' outside.
            If lXTmp < 0 Then
                lXTmp = 0
            ElseIf lXTmp > picGraph.ClientSize.Width Then
                lXTmp = picGraph.ClientSize.Width
            End If
            lYTmp = e.Y
            If lYTmp < 0 Then
                lYTmp = 0
            ElseIf lYTmp > picGraph.ClientSize.Height Then
                lYTmp = picGraph.ClientSize.Height
            End If
            lXTmp = lXTmp + picGraph.Left + 2
            lYTmp = lYTmp + picGraph.Top + 2

            If mbReadMode And e.Button = MouseButtons.Left Then
                picLine1.Left = lXTmp
                ShowReadValues(e.X) 'Pass the current relative X position to the ShowReadValues procedure.
                picGraph.Refresh()

            ElseIf mbZoomMode Then
                'When the mouse moves after the mouse was started, this moves the zoom lines to the current X and/or Y value.
                If lXTmp > picLine2.Left Then ' Moving to the right.
                    ' The zoom box only grows to the right and downward from the press point.
                    ' Moving left or up leaves it unchanged, so the box always starts where the
                    ' mouse went down.
                    picLine2.Width = lXTmp - picLine2.Left
                    picLine4.Width = picLine2.Width
                    picLine3.Left = lXTmp
                End If
                If lYTmp > picLine1.Top Then 'Moving down!
                    picLine1.Height = lYTmp - picLine1.Top
                    picLine3.Height = picLine1.Height
                    picLine4.Top = lYTmp
                End If
            End If
        Catch excp As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.picGraph_MouseMove - " & excp.ToString)
            End If
        End Try
    End Sub

    Private Sub picGraph_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picGraph.MouseUp
        'Always hide the zoom/read lines and read values.
        picLine1.Visible = False
        picLine2.Visible = False
        picLine3.Visible = False
        picLine4.Visible = False
        lblEFT.Visible = False
        txtEFT.Visible = False

        'Notice that while this can zoom in on a portion of the graph, the graph always zooms OUT to the last previous view.
        If mbZoomMode Then ZoomGraph("In")

    End Sub

    'This controls both zooming out and zooming in.
    Private Sub ZoomGraph(ByVal Mode As String)
        Dim fRatioLeft, fRatioTop As Single
        Dim lOldViewLeft, lOldViewTop, lZoomWidth, lZoomHeight As Long
        Dim miStruct As Rectangle

        If Mode = "In" Then
            'This ZOOMS IN to section defined by the calling routine (mouse up event, etc.)
            Try
                'NOTE: If the view width is less than 240, then the width will be set to 240.
                'If the view depth is less than 1000, then the depth will be set to 1000.
                If moZoomStack Is Nothing Then moZoomStack = New Collection

                ' Save the current view and change the left and width of it.  The width will change AFTER we apply zoom.
                miStruct = New Rectangle(miViewStart, miViewTop, miViewEnd - miViewStart, miViewBot - miViewTop)
                moZoomStack.Add(miStruct)

                'Pre-calculate the current View info.
                lOldViewLeft = miViewStart
                lOldViewTop = miViewTop
                lZoomWidth = miViewEnd - miViewStart
                lZoomHeight = miViewBot - miViewTop

                ' The zoom box edges are turned back into fractions of the plot width. The 2
                ' subtracted here matches the 2 added when the lines were placed. Rounding to two
                ' decimals snaps each edge to 1% of the old span. Example: a span of 0 to 28800 s
                ' on an 800 pixel plot, with the left edge at 200 px, gives 0.25, so the new start
                ' is 7200.
                fRatioLeft = CSng((picLine1.Left - picGraph.Left - 2) / picGraph.ClientSize.Width)
                fRatioLeft = CSng(System.Math.Round(CDbl(fRatioLeft), 2))
                miViewStart = CInt(lOldViewLeft + (lZoomWidth * fRatioLeft))
                ' The right edge comes from picLine2, whose width MouseMove stretches. In the same
                ' example, picLine2.Right at 400 px gives 0.5 and a new end of 14400.
                fRatioLeft = CSng((picLine2.Right - picGraph.Left - 2) / picGraph.ClientSize.Width)
                fRatioLeft = CSng(System.Math.Round(CDbl(fRatioLeft), 2))
                miViewEnd = CInt(lOldViewLeft + (lZoomWidth * fRatioLeft))
                ' A click without a drag leaves a 1 pixel box, so both ratios can round to the
                ' same value. The span is then forced up to 240 seconds, so a zoom in never gives
                ' a zero-width view.
                If (miViewEnd - miViewStart) < 240 Then miViewEnd = miViewStart + 240

                ' Now for the vertical part (depth)...
                fRatioTop = CSng((picLine1.Top - picGraph.Top - 2) / picGraph.ClientSize.Height)
                fRatioTop = CSng(System.Math.Round(CDbl(fRatioTop), 2))
                miViewTop = CInt(lOldViewTop + (lZoomHeight * fRatioTop))
                fRatioTop = CSng((picLine1.Bottom - picGraph.Top - 2) / picGraph.ClientSize.Height)
                fRatioTop = CSng(System.Math.Round(CDbl(fRatioTop), 2))
                miViewBot = CInt(lOldViewTop + (lZoomHeight * fRatioTop))
                ' The same rule applies to depth: after a zoom in the vertical range is never
                ' narrower than 1000 units.
                If (miViewBot - miViewTop) < 1000 Then miViewBot = miViewTop + 1000

            Catch excp As Exception
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.ZoomGraph - In - " & excp.ToString)
                End If
            End Try

        ElseIf Mode = "Out" Then
            'This controls the zooming OUT of a grown grid.
            Try
                If moZoomStack IsNot Nothing Then
                    If moZoomStack.Count > 0 Then
                        'Restore the previous view.
                        miStruct = CType(moZoomStack.Item(moZoomStack.Count), System.Drawing.Rectangle)
                        miViewStart = miStruct.Left
                        miViewEnd = miStruct.Right
                        miViewTop = miStruct.Top
                        miViewBot = miStruct.Bottom
                        moZoomStack.Remove(moZoomStack.Count)
                    End If
                End If
            Catch excp As Exception
                If moErrLog IsNot Nothing Then
                    moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.ZoomGraph - Out - " & excp.ToString)
                End If
            End Try
        End If

        'Refresh the timeline axis labels to match the changes as close as possible,
        'then redraw the grid, lines, and points on the next Redraw, to synch up.
        LabelTimeAxis()
        mbRefGraph = True
        Refresh()

    End Sub

    Private Sub picGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picGraph.Paint
        'Moved to it's own object to decrease flicker...
        'This should theoretically only be called if a part of the picture object gets invalidated, but I call it every time
        ' just to ensure that everything is drawn correctly.
        'Also, the e.ClipRectangle parameter needs to be accurate for all of these sublets (if we only re-draw the part we are
        ' dealing with).  Note that by just re-drawing what is needed, we can drastically reduce the shimmering or flickering 
        ' of this object.

        'This marks the last refresh time and draws the grid.
        mdLastRefreshTime = Now 'Used to correct the add data timer/flager.
        ' The grid is drawn before the trends, so trend lines paint over it.
        DrawGrid(e.Graphics, e.ClipRectangle)
        'This draws the lines and points and updates "current value" marks.
        DrawTrendGraphs(e.Graphics, e.ClipRectangle)
        ' Auto scroll lasts for one repaint; every paint clears it.
        mbAutoScroll = False 'We only scroll the window when the graph is refreshed.
    End Sub

    Private Function GetRecipeID() As Integer
        Dim iRecipeID As Integer
        Dim arRecipes As ArrayList
        Dim iIndex As Integer
        Dim oRecipe As Recipe
        Dim oSqlInfo As SqlInformation

        Try
            'Look up the current recipe in the recipe database.
            arRecipes = New ArrayList()
            oSqlInfo = moDB.GetDb(arRecipes, "RecipeDatabase", "Recipe")
            For iIndex = 0 To arRecipes.Count - 1
                oRecipe = CType(arRecipes(iIndex), Recipe)
                ' The first recipe whose name matches msDBName wins. If none matches or the lookup
                ' fails, 0 is returned.
                If oRecipe.RecipeName = msDBName Then
                    iRecipeID = Convert.ToInt32(oRecipe.RecipeID)
                    Exit For
                End If
            Next iIndex
        Catch excp As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.GetRecipeID - " & excp.ToString)
            End If
        End Try

        Return iRecipeID
    End Function

    Private Function GetRecipeInUse() As Boolean
        Dim bInUse As Boolean
        Dim arRecipes As ArrayList
        Dim iIndex As Integer
        Dim oRecipe As Recipe
        Dim oSqlInfo As SqlInformation

        Try
            'Check whether the current recipe is used in a batch.
            arRecipes = New ArrayList()
            oSqlInfo = moDB.GetDb(arRecipes, "RecipeDatabase", "Recipe")
            For iIndex = 0 To arRecipes.Count - 1
                oRecipe = CType(arRecipes(iIndex), Recipe)
                ' Returns False when no recipe matches or the lookup fails.
                If oRecipe.RecipeName = msDBName Then
                    bInUse = oRecipe.UsedInBatch
                    Exit For
                End If
            Next iIndex
        Catch excp As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.GetRecipeInUse - " & excp.ToString)
            End If
            bInUse = False
        End Try

        Return bInUse
    End Function

    Public Sub MenuSelect(ByVal strMenu As String)

    End Sub

    Public Sub RestoreFromString(ByVal strRestore As String)

    End Sub

    Public Function SaveToString() As String
        Return ""
    End Function
#End Region 'All of the mouse handlers.
#Region "Control Handlers:"
    Private Sub cmbTmMode_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTmMode.DropDownClosed
        ' The index is stored as the time mode: 0 shows clock time, any other value shows decimal
        ' hours.
        miTimeMode = cmbTmMode.SelectedIndex
        SaveGraphSettingsToDB()
    End Sub

    Private Sub cmbSpan_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSpan.DropDownClosed
        Dim lNewWidth As Integer ' The number of seconds to display in the new span
        Try
            ' The selected item is taken as hours. The start stays fixed and only the end moves.
            ' Example: 4 gives a 14400 second view.
            lNewWidth = cmbSpan.SelectedItem * 3600
            miViewEnd = miViewStart + lNewWidth
            SaveGraphSettingsToDB()
            SetupScrollbar()
            mbRefGraph = True
            Refresh()
        Catch excp As Exception
            If moErrLog IsNot Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Err, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.cmbSpan_DDClosed - " & excp.ToString)
            End If
        End Try
    End Sub

    Private Sub btnRead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRead.Click
        'Don't do anyting if we are in recipe mode:
        If msDBType = "Recipe" Then Exit Sub

        ' Read mode and zoom mode exclude each other: turning one on turns the other off. Recipe
        ' views allow neither.
        If mbReadMode Then
            mbReadMode = False
            picGraph.Cursor = System.Windows.Forms.Cursors.Arrow
            btnRead.FlatStyle = Windows.Forms.FlatStyle.Standard
            btnRead.BackColor = Color.MediumBlue
        Else
            mbReadMode = True
            btnRead.FlatStyle = Windows.Forms.FlatStyle.Flat
            btnRead.BackColor = Color.Red
            btnRead.FlatAppearance.BorderColor = Color.Red
            btnRead.FlatAppearance.MouseDownBackColor = Color.Red
            btnRead.FlatAppearance.MouseOverBackColor = Color.Red
            mbZoomMode = False
            picGraph.Cursor = System.Windows.Forms.Cursors.VSplit
            btnZoom.FlatStyle = Windows.Forms.FlatStyle.Standard
            btnZoom.BackColor = Color.MediumBlue
        End If

    End Sub

    Private Sub btnZoom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZoom.Click
        'Don't do anyting if we are in recipe mode:
        If msDBType = "Recipe" Then Exit Sub

        If mbZoomMode Then
            mbZoomMode = False
            btnZoom.Text = "Zoom"
            picGraph.Cursor = System.Windows.Forms.Cursors.Arrow
            btnZoom.FlatStyle = Windows.Forms.FlatStyle.Standard
            btnZoom.BackColor = Color.MediumBlue
            ' Leaving zoom mode also steps back one zoom level.
            ZoomGraph("Out")
        Else
            mbZoomMode = True
            btnZoom.Text = "Zoom Out"
            Dim sPath As String = System.Windows.Forms.Application.StartupPath
            ' The zoom cursor is loaded from ZoomCursor.Cur in the startup folder, so that file
            ' must be deployed with the program.
            Static oZoomCursor As System.Windows.Forms.Cursor
            If oZoomCursor Is Nothing Then oZoomCursor = New System.Windows.Forms.Cursor(sPath & "\ZoomCursor.Cur") 'for bin folder
            picGraph.Cursor = oZoomCursor
            btnZoom.FlatStyle = Windows.Forms.FlatStyle.Flat
            btnZoom.BackColor = Color.Red
            btnZoom.FlatAppearance.BorderColor = Color.Red
            btnZoom.FlatAppearance.MouseDownBackColor = Color.Red
            btnZoom.FlatAppearance.MouseOverBackColor = Color.Red
            mbReadMode = False
            btnRead.FlatStyle = Windows.Forms.FlatStyle.Standard
            btnRead.BackColor = Color.MediumBlue
        End If
    End Sub

    Private Sub btnZmOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnZmOut.Click
        'Don't do anyting if we are in recipe mode:
        If msDBType = "Recipe" Then Exit Sub

        mbZoomMode = False
        picGraph.Cursor = System.Windows.Forms.Cursors.Arrow
        btnZoom.FlatStyle = Windows.Forms.FlatStyle.Standard
        btnZoom.BackColor = Color.MediumBlue
        ' This always pops one zoom level, whether or not zoom mode was on.
        ZoomGraph("Out")
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim dtTemp As Date 'This is the batch start time (when retrieved from the DB).
        Dim lDiffSecs As Long 'This is the time length (in seconds) 
        Dim lDiffMins, lDiffHrs, lRefrRate As Long 'Used in the Elapsed Filling Time (EFT) calculations.
        Dim iRecNum As Int32 'The record number of the current DataTable row object.
        Dim objDT As DataTable 'The instance of the DataTable object that stores Batch data.

        Timer1.Interval = 1000 ' Timer interval is one second

        If mbReadCfg Then
            ' Time to read the initial configuration
            mbReadCfg = False
            ReadTrendConfig()   ' Read the tag list and noting about computations
            If mbNewTrendView Then
                SaveGraphSettingsToDB()
                mbNewTrendView = False
            End If
            ReadUserEvents()    ' Read the user events
            ReadAlarmEvents()   ' Read the alarm events
            SetupScrollbar()    ' Set up the scroll bar range
            RefreshLoopButtons()
            mbRefGraph = True
            ' Notes on the above line:
            ' 1) If the loop changed, then mbLoopChanged variable was set true, and
            '     this was a temporary hack, so we don't need RefGraph.
            ' 2) We now insert records into the items table immediately, so we need a 
            '     refresh of the grid once per second.
        End If

        If msDBType = "Batch" Then
            If mbBatchEnded Then
                ' Batch has ended. Don't adjust time or update PV OP SP or read an AppendGraph
                ' But batch may have been started again, if user cleared time
                lblEFTime.Text = "EFT:  Batch Ended"

            ElseIf mbReportMode Then
                ' Don't do PV's OP CSP, or add to graph.
                lblEFTime.Text = "EFT: Report Mode"

            Else

                dtTemp = GetLastEFTReset()
                ' A changed EFT reset time moves the base of the elapsed time, so the graph must
                ' be redrawn.
                If mdBatchStartTime <> dtTemp Then
                    mdBatchStartTime = dtTemp
                    mbRefGraph = True ' Time has changed, so refresh needed, set every second anyway
                End If

                ' Example: 3725 elapsed seconds shows as 1:02:05 in clock mode and 1.035 Hrs in
                ' decimal mode.
                lDiffSecs = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now)
                ' Elapsed filling time (EFT) in hundredths of hours would be a nice alternative
                ' to HHMMSS in the real filling process.
                If miTimeMode = 0 Then
                    ' Standard clock seconds
                    lDiffMins = lDiffSecs \ 60
                    lDiffSecs = lDiffSecs Mod 60
                    lDiffHrs = lDiffMins \ 60
                    lDiffMins = lDiffMins Mod 60
                    lblEFTime.Text = "EFT:  " & Format(lDiffHrs, "###0") & ":" & Format(lDiffMins, "00") & ":" & Format(lDiffSecs, "00")
                Else
                    ' Hours, down to hundredths
                    lblEFTime.Text = "EFT:  " & Format(lDiffSecs / 3600.0!, "###0.000") & " Hrs"
                End If

                Try
                    If moDB IsNot Nothing Then
                        'We don't use the old way to get data (which was basically a new SQL query), it is too slow.

                        ' Get program data from a local database
                        'We are now implementing local database fetches.
                        'Open the DataTable object first:
                        objDT = New DataTable
                        moDB.GetDb(objDT, msDBName, "Batch")

                        'Then start looping thru the data:
                        If objDT.Rows.Count > 0 Then
                            For iRecNum = 0 To objDT.Rows.Count - 1
                                Dim objDR As DataRow = objDT.Rows(iRecNum)
                                'Now process the data in the current DataRow object.

                                If objDR.Item("BatchName") = msDBName Then
                                    Dim iTmp As Object = objDR.Item("DataLogInterval")

                                    If Not IsNumeric(iTmp) Then
                                        Exit For
                                    Else
                                        lRefrRate = CInt(iTmp)
                                        ' The data log interval is raised to at least 60 seconds
                                        ' and then doubled, so a redraw is forced once no paint
                                        ' has happened for twice the log interval. Example: an
                                        ' interval of 30 becomes 60, then 120 seconds. A
                                        ' non-numeric interval leaves the refresh flag as it is.
                                        If lRefrRate < 60 Then lRefrRate = 60
                                    End If
                                    lRefrRate *= 2
                                    ' mdLastRefreshTime is set in picGraph_Paint, so this measures
                                    ' the time since the last actual repaint, not since the last
                                    ' tick.
                                    If DateDiff(DateInterval.Second, mdLastRefreshTime, Date.Now) > lRefrRate Then mbRefGraph = True
                                    Exit For
                                End If 'Name checks
                                'End the processing loop.
                            Next iRecNum
                        End If 'On anything less than 1 recs, no looping.
                    End If
                Catch excp As Exception
                    If moErrLog IsNot Nothing Then
                        moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.Errs, JalbeLia.JalbeLia.LogTargets.File, "Error in frmTrend.Timer1_Tick - " & excp.ToString)
                    End If
                End Try

            End If

            ' The counter advances on every Batch tick, including ended batches and report mode.
            miTimerCount = miTimerCount + 1
            ' Update the PV and SP labels every 2 seconds (less flicker)
            If ((miTimerCount Mod 2) = 0) AndAlso (lblEFT.Visible = False) Then UpdateStatus() ' This is a performance issue
            ' The counter runs from 0 to 9 and then resets, so AppendGraph runs on every tenth
            ' tick, about every 10 seconds. It is skipped while reading values or in report mode.
            If miTimerCount > 9 Then ' There are 10 Timer intervals in AppendInterval
                miTimerCount = 0
                If (Not mbReadMode) And (Not mbReportMode) Then AppendGraph() ' Don't append when reading values
            End If
            If mbRefGraph Then Refresh() ' This will tell readtime it is time to CalcTrendData with pixel accurate timespan.
            miGraphCount = miGraphCount + 1 ' The miGraphCount variable is updated here.
        End If
    End Sub

    Private Sub ReadUserEvents()
        ' Read the user events of the batch.
        If msDBType = "Batch" Then
            ' The list is replaced on every call, not appended to. Only Batch views read events.
            arUsrEv = New ArrayList()
            moDB.GetDb(arUsrEv, msDBName, "UserDefinedEventLog")
            Refresh()
        End If
    End Sub

    Public Sub RefreshAlarmMarkers()
        ReadAlarmEvents()
        ' Sets up the alarm array for current routines.
    End Sub

    Private Sub ReadAlarmEvents()
        ' Note that there is also a datatable of alarmevents, but since these are markers to a datatable
        ' they are used differently than the userevents.

        If msDBType = "Batch" Then
            ' As with user events, the alarm list is rebuilt from scratch and read only for Batch
            ' views.
            arAlmEv = New ArrayList()
            moDB.GetDb(arAlmEv, msDBName, "AlarmLog")
            Refresh()
        End If
    End Sub

    Private Sub txtPV0_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV0.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub txtPV1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV1.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub ChangeSPDisplay()

        ' This is called with a double click on a PV readout
        mbShowSPOU = Not mbShowSPOU
        ' The toggled setting is saved before the graph height is recalculated and redrawn.
        SaveGraphSettingsToDB()
        SetGraphHeight()
        Refresh()
    End Sub

    Private Sub txtPV2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV2.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub txtPV3_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV3.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub txtPV4_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV4.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub txtPV5_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV5.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub txtPV6_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV6.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub txtPV7_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPV7.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        ' This routine handles the time shifting scroll bar
        Dim lNewTime As Integer ' The start time that has been scrolled to
        Dim lViewLen As Integer ' The length of the view

        ' Only EndScroll is handled, so dragging the thumb changes nothing until it is released.
        If e.Type = Windows.Forms.ScrollEventType.EndScroll Then

            lNewTime = HScrollBar1.Value
            If miViewStart = lNewTime Then Exit Sub
            ' The view keeps its length and moves its start to the scroll position.
            lViewLen = miViewEnd - miViewStart
            miViewStart = lNewTime
            miViewEnd = miViewStart + lViewLen
            LabelTimeAxis()

            ' The start and end are read back from the text boxes that LabelTimeAxis just filled.
            ' The stored view therefore matches the displayed text at its precision: HH:MM in mode
            ' 0, decimal hours otherwise.
            If miTimeMode = 0 Then
                ' This may have been changed to a decimal hour view
                miViewStart = HHMMToSeconds(txtViewStart.Text)
                miViewEnd = HHMMToSeconds(txtViewEnd.Text)
            Else
                miViewStart = DecHToSeconds(txtViewStart.Text)
                miViewEnd = DecHToSeconds(txtViewEnd.Text)
            End If
            ' Save the new view settings to the db.
            SaveGraphSettingsToDB()
            Refresh()
        End If

    End Sub

#End Region 'Mouse and control handlers.
#Region "Draw Trend Graph"

    Private Sub DrawTrendGraphs(ByVal G As System.Drawing.Graphics, ByVal R As Rectangle)
        ' This routine updates the graph with any activity since the last time it was called
        Dim lLoop As Integer
        Dim bPlotData As Boolean = False
        Dim miRefrRate As Integer = 0

        miRefrRate = (miViewEnd - miViewStart) / 800
        If miRefrRate < 60 Then miRefrRate = 60

        'Don't rebuild the data if the graphing parameters haven't been initialized yet.
        If ((miViewStart <> miLastGraphStart) Or (miViewEnd <> miLastGraphEnd) Or (miGraphCount > miRefrRate) Or (mbLoopChanged)) AndAlso Not mbReadCfg Then
            miGraphCount = 0
            miLastGraphStart = miViewStart
            miLastGraphEnd = miViewEnd
            miLastAxisMode = miAxisMode
            mbLoopChanged = False
            bPlotData = True
        End If

        If bPlotData Then
            'Update the data table.
            BuildTrendDataTable2(dtTrendData)
        End If

        ' Now display all the trend data that was collected above
        For lLoop = 0 To 7
            ' Skip this loop if it is not selected, or stacked or an RFG loop
            If (miAxisMode = 10) Or ((miAxisMode = 8) And (lLoop < 4)) Or ((miAxisMode = 9) And (lLoop > 3)) Or _
                (lLoop = miAxisMode) Then
                ' A loop is plotted only when it has a name and a positive ID. Its DataTable
                ' column is named loop name, underscore, parameter.
                If (msLpNames(lLoop) <> "") And (miLoopID(lLoop) > 0) Then
                    'NOTE: We use the loop name to access the DataTable column
                    PlotTrendData2(lLoop, msLpNames(lLoop) & "_" & msParam(lLoop), dtTrendData, G, R)
                End If
            End If
        Next lLoop
    End Sub


#End Region

End Class

' Lays out and paints the trend window: the resize handler places the loop columns, the bottom
' button row, the scrollbar and the time labels, then sizes the plot picture through SetGraphWidth
' and SetGraphHeight. The paint handler first takes any view start or end typed into the time
' boxes, then draws the vertical axes, the time labels, and the event and alarm diamonds above the
' plot. miViewStart and miViewEnd are seconds since mdBatchStartTime and drive every time-to-pixel
' mapping. miAxisMode is a loop index 0–7 for a single trend, or 8–10 for group summaries.
' miNumAxes sets the plot's left offset, and mbRefGraph tells DrawVerticals to refresh picGraph.
' Buttons change the mode, save settings and call Refresh, which raises Paint.
Option Strict Off
Option Explicit On

Imports JalbeLia
Imports Databasesetupv1
Imports System.Drawing

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

#Region "Form Resize"

    ''' <summary>
    ''' The status panel and the close, print and copy buttons are placed before the moLpBtn(0)
    ''' check, so they still move when the loop controls do not exist yet; any error is logged
    ''' rather than raised.
    ''' </summary>
    Private Sub frmTrend_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        Dim liGrpBtnWidth As Integer
        Dim liBtnTextWidth As Integer
        Dim liTop As Integer
        Dim liWidth As Integer
        Dim loRes As System.Resources.ResourceManager

        Try
            pnlStatus.Left = 0
            pnlStatus.Width = Me.ClientRectangle.Width

            ' Me.Width is the outer form width, borders included, so the close button sits 140 px
            ' in from the outer edge and print and copy chain leftward with 20 px gaps.
            btnClose.Left = Me.Width - 140
            btnPrint.Left = btnClose.Left - btnPrint.Width - 20
            btnCopy.Left = btnPrint.Left - btnCopy.Width - 20

            loRes = New System.Resources.ResourceManager("TrendView.LangStrings", GetType(frmTrend).Assembly)
            'Resize loop buttons/labels
            If moLpBtn(0) Is Nothing Then Exit Sub
            ' liTop is the bottom of the usable client area above the status strip; every
            ' bottom-row control is placed at a fixed offset above it.
            liTop = ClientSize.Height - StatusStrip1.Height

            liGrpBtnWidth = ClientSize.Width
            ' Below 560 px of client width the summary and zoom-out buttons switch to the shorter
            ' localized captions.
            If liGrpBtnWidth < 560 Then
                btnSummary.Text = loRes.GetString("strSummAbrv")
                btnZmOut.Text = loRes.GetString("strZmOuAbrv")
            Else
                btnSummary.Text = loRes.GetString("strSummary")
                btnZmOut.Text = loRes.GetString("strZmOut")
            End If


            ' Eight equal columns share the width right of a 70 px margin, capped at 100 px; at
            ' 630 px client width each is (630-70)\8 = 70 px and column 3 starts at 70+3*70 = 280,
            ' while at 1000 px the 116 is capped to 100.
            liWidth = (liGrpBtnWidth - 70) \ 8
            If liWidth > 100 Then liWidth = 100
            ' Each column stacks the loop button and its PV, SP and OU boxes with the same Left
            ' and Width, so they stay aligned.
            For liCount = 0 To 7
                moLpBtn(liCount).Left = 70 + (liCount * liWidth)
                moLpBtn(liCount).Width = liWidth

                moPVTxt(liCount).Left = 70 + (liCount * liWidth)
                moPVTxt(liCount).Width = liWidth

                moSPTxt(liCount).Left = 70 + (liCount * liWidth)
                moSPTxt(liCount).Width = liWidth

                moOUTxt(liCount).Left = 70 + (liCount * liWidth)
                moOUTxt(liCount).Width = liWidth
            Next

            'grouping buttons
            btnSingle.Top = liTop - 30
            ' The grouping row sits 30 px above liTop; the span label is 3 px lower so its text
            ' lines up with the combo box.
            btnSummary.Top = liTop - 30
            btnEvent.Top = liTop - 30
            btnZoom.Top = liTop - 30
            btnZmOut.Top = liTop - 30
            btnRead.Top = liTop - 30
            cmbSpan.Top = liTop - 30
            lblSpan.Top = liTop - 27

            'scrollbar
            HScrollBar1.Top = liTop - 58
            txtEFT.Top = liTop - 58
            lblEFT.Top = liTop - 58

            'time labels
            For intLoopchar = 0 To 4
                ' Only the vertical position of the five time labels is set here; SetGraphWidth
                ' sets their horizontal positions.
                moTmLbl(intLoopchar).Top = liTop - 72
            Next intLoopchar

            txtViewStart.Top = liTop - 75
            txtViewEnd.Top = liTop - 75

            ' Width is set before height; height reads txtOU0 or txtPV0, whose positions this
            ' handler does not change.
            SetGraphWidth()
            SetGraphHeight()

            ' liGrpBtnWidth is reused as one fifth of the width left after a 180 px reserve;
            ' buttons are 4 px narrower, capped at 92, so at 630 px the slot is 90 and buttons are
            ' 86, and at 1000 px the slot is 164 and buttons 92.
            liGrpBtnWidth = (liGrpBtnWidth - 180) \ 5

            liBtnTextWidth = liGrpBtnWidth - 4
            If liBtnTextWidth > 92 Then liBtnTextWidth = 92
            btnSingle.Width = liBtnTextWidth
            btnSummary.Width = liBtnTextWidth
            btnEvent.Width = liBtnTextWidth
            btnZoom.Width = liBtnTextWidth
            btnZmOut.Width = liBtnTextWidth
            btnRead.Width = liBtnTextWidth

            ' Single and Summary are packed from the left, the span label and combo start two
            ' slots in, and Read, Zoom and Event are right-aligned one, two and four button slots
            ' from the right edge.
            btnSingle.Left = 8
            btnSummary.Left = 8 + liBtnTextWidth + 4
            lblSpan.Left = 8 + (2 * liGrpBtnWidth)
            cmbSpan.Left = 44 + (2 * liGrpBtnWidth)
            btnZoom.Left = Me.ClientRectangle.Width - (2 * (liBtnTextWidth + 4))
            btnEvent.Left = Me.ClientRectangle.Width - (4 * (liBtnTextWidth + 4))
            btnRead.Left = Me.ClientRectangle.Width - (liBtnTextWidth + 4)

            ' Refresh raises Paint, which redraws axes and markers against the new plot geometry.
            Me.Refresh()

        Catch excsingleRestored As Exception

            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR_MSG, JalbeLia.JalbeLia.LogTargets.ERR_FLE, "Error in frmTrend.Resize - " & excsingleRestored.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Each axis takes 49 px, the same spacing DrawVerticalAxis uses, plus 12 px of margin; with
    ''' two axes the plot starts at 110 and spans the client width minus 118, and the scrollbar
    ''' copies that span.
    ''' </summary>
    Private Sub SetGraphWidth()
        Const kiLabelPixw As Integer = 49
        Try
            picGraph.Left = (miNumAxes * kiLabelPixw) + 12
            picGraph.Width = Me.ClientSize.Width - picGraph.Left - 8
            HScrollBar1.Left = picGraph.Left
            HScrollBar1.Width = picGraph.Width

            ' Labels 0 and 4 sit at the plot's ends; labels 1–3 sit at quarter points shifted 18
            ' px left, so with Left 61 and Width 800 label 2 is at 61+400-18 = 443.
            moTmLbl(0).Left = picGraph.Left - 2
            moTmLbl(4).Left = picGraph.Left + picGraph.Width - 30
            txtViewStart.Left = picGraph.Left - 2
            txtViewEnd.Left = picGraph.Left + picGraph.Width - 36
            For intLoopchar = 1 To 3
                moTmLbl(intLoopchar).Left = picGraph.Left + (picGraph.Width * intLoopchar \ 4) - 18
            Next intLoopchar
        Catch excepGraphWidth As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR_MSG, JalbeLia.JalbeLia.LogTargets.ERR_FLE, "Error in frmTrend.SetGraphWidth - " & excepGraphWidth.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The plot starts 22 px below the lowest visible row of value boxes, the OU row when SP/OU are
    ''' shown and otherwise the PV row, and leaves 76 px above the status strip for time labels,
    ''' scrollbar and buttons.
    ''' </summary>
    Private Sub SetGraphHeight()
        Try
            If mbShowSPOU Then
                picGraph.Top = txtOU0.Top + txtOU0.Height + 22
            Else
                picGraph.Top = txtPV0.Top + txtPV0.Height + 22
            End If
            picGraph.Height = Me.ClientSize.Height - picGraph.Top - 76 - StatusStrip1.Height
        Catch excepGraphHeight As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR_MSG, JalbeLia.JalbeLia.LogTargets.ERR_FLE, "Error in frmTrend.SetGraphHeight - " & excepGraphHeight.ToString)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The scroll range is the larger of the view width and the seconds elapsed since batch start,
    ''' rounded up to whole hours, with 3600 used when that is zero or negative; view 0–1800 with
    ''' 5000 s elapsed gives 5000 and then 7200.
    ''' </summary>
    Private Sub SetupScrollbar()
        Try
            Dim liElapsed As Long
            Dim liSpan As Long = miViewEnd - miViewStart
            liElapsed = DateDiff(DateInterval.Second, mdBatchStartTime, Now)
            If liElapsed > liSpan Then
                liSpan = liElapsed
            End If
            If liSpan <= 0 Then
                liSpan = 3600
            ElseIf liSpan Mod 3600 <> 0 Then
                liSpan = (liSpan \ 3600 + 1) * 3600
            End If
            ' When the view start lies past the range, the view is moved to start at the range and
            ' to cover a full range width, e.g. start liSpan and end 2*liSpan.
            If miViewStart > liSpan Then
                liElapsed = miViewEnd - miViewStart
                miViewStart = CInt(liSpan)
                miViewEnd = CInt(miViewStart + liSpan)
            End If
            ' Minimum is the negative number of seconds from log start to batch start, so
            ' scrolling can reach data logged before the batch began.
            HScrollBar1.Minimum = 0 - CInt(DateDiff(DateInterval.Second, mdLogStartTime, mdBatchStartTime))
            HScrollBar1.Maximum = CInt(liSpan)
            ' A Value outside Minimum..Maximum throws ArgumentOutOfRangeException, which the Catch
            ' logs; LargeChange equals the view width so the thumb represents the visible window,
            ' and a small step is one eighth of it.
            HScrollBar1.Value = miViewStart
            HScrollBar1.SmallChange = CInt((miViewEnd - miViewStart) / 8)
            HScrollBar1.LargeChange = miViewEnd - miViewStart
        Catch excep As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR_MSG, JalbeLia.JalbeLia.LogTargets.ERR_FLE, "Error in frmTrend.SetupScrollbar - " & excep.ToString)
        End Try
    End Sub

#Region "Drawing routines"

    ''' <summary>
    ''' Paint runs on every repaint, so SP/OU visibility always follows mbShowSPOU, and text typed
    ''' into the time boxes is picked up here instead of in a text event.
    ''' </summary>
    Private Sub frmTrend_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim liVStart As Object
        Dim liVEnd As Object

        'Depending on whether we want to show SP and OU we have to re-draw the screen balow the
        'supporting controls...
        'This code only gets executed when the form is resized or reshown, so it won't affect
        'refresh speed.
        Label3.Visible = mbShowSPOU
        Label4.Visible = mbShowSPOU
        For liCount = 0 To 7
            moSPTxt(liCount).Visible = mbShowSPOU
            moOUTxt(liCount).Visible = mbShowSPOU
        Next liCount

        'test if view mode has changed by user editing time control
        If miTimeMode = 0 Then
            ' The parse functions follow the time mode (0 = HH:MM, otherwise decimal hours); a
            ' Nothing result leaves the view unchanged, and a new start is accepted only if it is
            ' still before the end.
            liVStart = HHMMToSeconds(txtViewStart.Text)
        Else
            liVStart = DecHToSeconds(txtViewStart.Text)
        End If
        ' With Option Strict Off the Object result is compared late-bound; settings are saved and
        ' the scrollbar rebuilt only when moDB exists, while miViewStart changes either way.
        If Not liVStart Is Nothing Then
            If miViewStart <> liVStart And liVStart < miViewEnd Then

                'repaint all label lines
                miViewStart = liVStart
                If Not moDB Is Nothing Then
                    SaveGraphSettingsToDB()
                    Me.SetupScrollbar()
                    mbRefGraph = True
                End If

            End If
        End If

        If miTimeMode = 0 Then
            liVEnd = HHMMToSeconds(txtViewEnd.Text)
        Else
            liVEnd = DecHToSeconds(txtViewEnd.Text)
        End If
        If Not liVEnd Is Nothing Then
            If miViewEnd <> liVEnd And liVEnd > miViewStart Then

                'repaint all label lines
                miViewEnd = liVEnd
                If Not moDB Is Nothing Then
                    SaveGraphSettingsToDB()
                    Me.SetupScrollbar()
                    mbRefGraph = True
                End If

            End If
        End If

        ' Axes are drawn first because DrawVerticals may change miNumAxes and move or resize
        ' picGraph, and the markers read picGraph.Left and Width.
        DrawVerticals(e.Graphics)

        LabelTimeAxis()

        DrawEventMarkers(e.Graphics)
        DrawAlarmMarkers(e.Graphics)


    End Sub

    ''' <summary>
    ''' Records the axis count and plot height before redrawing, so a change in either can trigger
    ''' SetGraphWidth and a refresh of picGraph.
    ''' </summary>
    Private Sub DrawVerticals(ByVal G As System.Drawing.Graphics)
        Dim liLoop As Integer
        Dim liAxis As Integer
        Dim liEnd As Integer
        Dim liOldNumAxes As Integer = miNumAxes
        Dim liOldHeight As Integer = picGraph.ClientSize.Height

        SetGraphHeight()
        ' Modes 0–7 draw one axis for that loop; 8 covers loops 0–3, 9 loops 4–7 and 10 all eight,
        ' with unnamed loops skipped and axes packed left, so mode 9 with only loops 4 and 6 named
        ' gives axes 0 and 1 and miNumAxes 2.
        If miAxisMode < 8 Then
            'Single trend
            miNumAxes = 1
            DrawVerticalAxis(0, miAxisMode, G)
        Else
            'Group summaries
            If miAxisMode = 8 Then
                liLoop = 0
                liEnd = 4
            ElseIf miAxisMode = 9 Then
                liLoop = 4
                liEnd = 8
            ElseIf miAxisMode = 10 Then
                liLoop = 0
                liEnd = 8
            End If
            liAxis = 0
            Do
                If Not msLpNames(liLoop) = "" Then
                    DrawVerticalAxis(liAxis, liLoop, G)
                    liAxis = liAxis + 1
                End If
                liLoop = liLoop + 1
            Loop While liLoop < liEnd
            If liAxis <> 0 Then
                miNumAxes = liAxis
            Else
                miNumAxes = 1
            End If
        End If

        ' When no loop in the group is named, miNumAxes stays 1 so the plot keeps one axis margin;
        ' mbRefGraph is cleared only after picGraph has been refreshed.
        If miNumAxes <> liOldNumAxes Then
            SetGraphWidth()
            mbRefGraph = True
        End If
        If picGraph.ClientSize.Height <> liOldHeight Then
            mbRefGraph = True
        End If
        If mbRefGraph Then
            picGraph.Refresh()
            mbRefGraph = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Each of the eight loop buttons passes its own index, 0–7, to LpBtnClick.
    ''' </summary>
    Private Sub btnLp0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp0.Click
        LpBtnClick(0)
    End Sub

    Private Sub btnLp1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp1.Click
        LpBtnClick(1)
    End Sub

    Private Sub btnLp2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp2.Click
        LpBtnClick(2)
    End Sub

    Private Sub btnLp3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp3.Click
        LpBtnClick(3)
    End Sub

    Private Sub btnLp4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp4.Click
        LpBtnClick(4)
    End Sub

    Private Sub btnLp5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp5.Click
        LpBtnClick(5)
    End Sub

    Private Sub btnLp6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp6.Click
        LpBtnClick(6)
    End Sub

    Private Sub btnLp7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLp7.Click
        LpBtnClick(7)
    End Sub

    ''' <summary>
    ''' Hover text is looked up only in the 12 px band directly above the plot where the diamonds
    ''' are drawn, and an event marker wins over an alarm marker at the same x.
    ''' </summary>
    Private Sub frmTrend_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim liReturntoShow As Object
        If e.Y > (picGraph.Top - 12) And e.Y < picGraph.Top Then
            'Check event and batch sequence markers
            liReturntoShow = GetEventDescription(e.X)
            If liReturntoShow Is Nothing Then
                liReturntoShow = GetAlarmDescription(e.X)
            End If
            If Not liReturntoShow Is Nothing Then
                lblEvDesc.Text = liReturntoShow
                ' The label is placed only when it first appears, 20 px left of the cursor and
                ' clamped to the right edge; while it stays visible only its text changes.
                If lblEvDesc.Visible = False Then
                    lblEvDesc.Left = e.X - 20
                    If lblEvDesc.Left + lblEvDesc.Width > Me.ClientRectangle.Width Then
                        lblEvDesc.Left = Me.ClientRectangle.Width - lblEvDesc.Width
                    End If
                    lblEvDesc.Top = picGraph.Top - lblEvDesc.Height - 14
                    lblEvDesc.Visible = True
                End If
            Else
                lblEvDesc.Visible = False
            End If
        Else
            lblEvDesc.Visible = False
        End If
    End Sub


    'Finds the event number corresponding to the event marker at the given pixel postition or nothing
    Private Function GetEventDescription(ByVal XPos As Integer) As Object
        ' Uses the same time-to-pixel mapping as DrawEventMark and returns the Comments of the
        ' first in-view event within 3 px; with view 0–3600, Left 61 and Width 800, an event at
        ' 900 s maps to x = 261 and matches cursor x 258–264.
        Dim liTime As Integer
        Dim liPixPosn As Integer
        Dim liCount As Integer
        Dim sglProportion As Single
        Dim loUEv As DbSetup.UserDefinedEventLog

        ' An empty list falls through the loop and returns Nothing; only a Nothing list is caught
        ' here.
        If arUsrEv Is Nothing Then Return Nothing

        For liCount = 0 To arUsrEv.Count - 1
            loUEv = arUsrEv(liCount)
            liTime = DateDiff(DateInterval.Second, mdBatchStartTime, loUEv.TimeStamp)
            If (liTime >= miViewStart) And (liTime <= miViewEnd) Then
                'Alarm is in graph plot area
                'Get proportion across graph plate of trend
                sglProportion = CType(liTime - miViewStart, Single) / CType(miViewEnd - miViewStart, Single)
                liPixPosn = picGraph.Left + CType(CType(picGraph.Width, Single) * sglProportion, Integer)
                If Math.Abs(liPixPosn - XPos) < 4 Then
                    Return loUEv.Comments
                End If
            End If
        Next

        Return Nothing
    End Function

    'Finds the Alarm number corresponding to the event marker at the given pixel postition or nothing
    Private Function GetAlarmDescription(ByVal XPos As Integer) As Object
        ' Hit-tests every alarm row, not just the "Generated" ones drawn by DrawAlarmMarkers, and
        ' builds the text from the loop alias and the alarm type.
        Dim liTime As Integer
        Dim liPixPosn As Integer
        Dim liCount As Integer
        Dim sglProportion As Single
        Dim loUEv As DbSetup.AlarmLog
        Dim liLpID As Integer
        Dim lsText As String

        If arAlmEv Is Nothing Then Return Nothing

        For liCount = 0 To arAlmEv.Count - 1
            loUEv = arAlmEv(liCount)

            liTime = CType(DateDiff(DateInterval.Second, mdBatchStartTime, loUEv.Datetime), Integer)
            If (liTime >= miViewStart) And (liTime <= miViewEnd) Then
                'Alarm is in graph plot area
                'Get proportion across graph plate of trend
                sglProportion = CType(liTime - miViewStart, Single) / CType(miViewEnd - miViewStart, Single)
                liPixPosn = picGraph.Left + CType(CType(picGraph.Width, Single) * sglProportion, Integer)
                If Math.Abs(liPixPosn - XPos) < 4 Then
                    'OK Found one
                    liLpID = Convert.ToInt32(loUEv.LoopID)
                    'Get text definition of loop
                    If Not moLpTbl Is Nothing Then moLpTbl.Clear()
                    ' The loop table is reloaded on each hit: from the batch database named
                    ' msDBName (with mbReportMode passed through) or from the recipe database for
                    ' miRecipeID. It is cleared first, so only rows loaded by this lookup are
                    ' searched.
                    If msDBType = "Batch" Then
                        If mbReportMode Then
                            moDB.GetDb(True, moLpTbl, msDBName, "Loops")
                        Else
                            moDB.GetDb(False, moLpTbl, msDBName, "Loops")
                        End If
                    Else
                        moDB.GetDb(CType(miRecipeID, Decimal), moLpTbl, "RecipeDatabase", "Loops")
                    End If
                    'and find alarm info 
                    If Not moLpTbl Is Nothing Then
                        ' If no loop row matches the alarm's LoopID, the search moves on to the
                        ' next alarm instead of returning.
                        For Each loRow As DataRow In moLpTbl.Rows
                            If CType(loRow("LoopID"), Integer) = liLpID Then
                                lsText = "Alarm: " & loRow("AliasName") & " - " & loUEv.Type
                                Return lsText
                            End If
                        Next
                    End If
                End If
            End If
        Next

        Return Nothing
    End Function



#Region "Alarm and event marker drawing"
    ''' <summary>
    ''' Only alarms whose Activity is "Generated" get a diamond, numbered by AlarmLogID; errors here
    ''' go to a message box rather than the error log.
    ''' </summary>
    Private Sub DrawAlarmMarkers(ByVal G As System.Drawing.Graphics)
        'Draw any events
        Dim liTime As Integer
        Dim liCount As Integer
        Dim loAlmEv As DbSetup.AlarmLog

        Try
            If arAlmEv Is Nothing Then Exit Sub
            If arAlmEv.Count <= 0 Then Exit Sub

            For liCount = 0 To arAlmEv.Count - 1
                loAlmEv = arAlmEv(liCount)


                liTime = CType(DateDiff(DateInterval.Second, mdBatchStartTime, loAlmEv.Datetime), Integer)
                If loAlmEv.Activity = "Generated" Then
                    DrawAlarmMark(Convert.ToInt32(loAlmEv.AlarmLogID), liTime, G)
                End If
            Next

        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Alarms outside the visible view are skipped; the rest are drawn as red diamonds 12 px wide
    ''' and tall, starting 13 px above the plot, which is the band MouseMove tests.
    ''' </summary>
    Private Sub DrawAlarmMark(ByVal AlmNum As Integer, ByVal AlmTime As Integer, ByVal G As System.Drawing.Graphics)
        Dim loBrush As System.Drawing.SolidBrush
        Dim loFont As Font
        Dim loPen As Pen
        Dim loPath As System.Drawing.Drawing2D.GraphicsPath
        Dim lfProportion As Single
        Dim liPixPosn As Integer
        Dim liTopLine As Integer

        If AlmTime < miViewStart Then Exit Sub
        If AlmTime > miViewEnd Then Exit Sub

        liTopLine = picGraph.Top - 13
        'Draw diamond icon with event number
        'Get proportion across graph plate of trend
        lfProportion = CType(AlmTime - miViewStart, Single) / CType(miViewEnd - miViewStart, Single)
        liPixPosn = picGraph.Left + CType(CType(picGraph.Width, Single) * lfProportion, Integer)

        loPen = New Pen(Color.Red)
        loBrush = New SolidBrush(Color.Red)
        loPath = New System.Drawing.Drawing2D.GraphicsPath()

        ' The four edges run top, left, bottom, right and back to top around the marker's centre
        ' x.
        loPath.AddLine(liPixPosn, liTopLine, liPixPosn - 6, liTopLine + 6)
        loPath.AddLine(liPixPosn - 6, liTopLine + 6, liPixPosn, liTopLine + 12)
        loPath.AddLine(liPixPosn, liTopLine + 12, liPixPosn + 6, liTopLine + 6)
        loPath.AddLine(liPixPosn + 6, liTopLine + 6, liPixPosn, liTopLine)

        G.FillPath(loBrush, loPath)
        G.DrawPath(loPen, loPath)
        loPen.Dispose()
        loBrush.Dispose()

        'Put event number inside marker
        loFont = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        ' Multi-digit numbers start 5 px left of centre instead of 3 so they stay roughly centred
        ' in the diamond.
        If Len(CStr(AlmNum)) > 1 Then
            G.DrawString(CStr(AlmNum), loFont, Brushes.White, liPixPosn - 5, liTopLine + 1)
        Else
            G.DrawString(CStr(AlmNum), loFont, Brushes.White, liPixPosn - 3, liTopLine + 1)
        End If
        loFont.Dispose()

    End Sub

    ''' <summary>
    ''' Every user event is passed on, numbered by EventID; DrawEventMark itself drops those outside
    ''' the visible view.
    ''' </summary>
    Private Sub DrawEventMarkers(ByVal G As System.Drawing.Graphics)
        'Draw any events
        Dim liTime As Integer
        Dim liCount As Integer
        Dim loUsrEv As DbSetup.UserDefinedEventLog

        Try
            If arUsrEv Is Nothing Then Exit Sub
            If arUsrEv.Count <= 0 Then Exit Sub

            For liCount = 0 To arUsrEv.Count - 1
                loUsrEv = arUsrEv(liCount)

                liTime = CType(DateDiff(DateInterval.Second, mdBatchStartTime, loUsrEv.TimeStamp), Integer)
                DrawEventMark(Convert.ToInt32(loUsrEv.EventID), liTime, G)
            Next

        Catch exp As Exception
            MsgBox(exp.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Same geometry and number placement as DrawAlarmMark, but green, so events and alarms share
    ''' the strip above the plot.
    ''' </summary>
    Private Sub DrawEventMark(ByVal EvNum As Integer, ByVal EvTime As Integer, ByVal G As System.Drawing.Graphics)
        Dim loBrush As System.Drawing.SolidBrush
        Dim loFont As Font
        Dim loPen As Pen
        Dim loPath As System.Drawing.Drawing2D.GraphicsPath
        Dim lfProportion As Single
        Dim liPixPosn As Integer
        Dim liTopLine As Integer

        If EvTime < miViewStart Then Exit Sub
        If EvTime > miViewEnd Then Exit Sub

        liTopLine = picGraph.Top - 13
        'Draw diamond icon with event number
        'Get proportion across graph plate of trend
        lfProportion = CType(EvTime - miViewStart, Single) / CType(miViewEnd - miViewStart, Single)
        liPixPosn = picGraph.Left + CType(CType(picGraph.Width, Single) * lfProportion, Integer)

        loPen = New Pen(Color.Green)
        loBrush = New SolidBrush(Color.Green)
        loPath = New System.Drawing.Drawing2D.GraphicsPath()

        loPath.AddLine(liPixPosn, liTopLine, liPixPosn - 6, liTopLine + 6)
        loPath.AddLine(liPixPosn - 6, liTopLine + 6, liPixPosn, liTopLine + 12)
        loPath.AddLine(liPixPosn, liTopLine + 12, liPixPosn + 6, liTopLine + 6)
        loPath.AddLine(liPixPosn + 6, liTopLine + 6, liPixPosn, liTopLine)

        G.FillPath(loBrush, loPath)
        G.DrawPath(loPen, loPath)
        loPen.Dispose()
        loBrush.Dispose()

        'Put event number inside marker
        loFont = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        If Len(CStr(EvNum)) > 1 Then
            G.DrawString(CStr(EvNum), loFont, Brushes.White, liPixPosn - 5, liTopLine + 1)
        Else
            G.DrawString(CStr(EvNum), loFont, Brushes.White, liPixPosn - 3, liTopLine + 1)
        End If
        loFont.Dispose()

    End Sub
#End Region

#Region "Single trend plot"
    ''' <summary>
    ''' Each axis owns a 49 px column starting at 8+49*AxisPos; positions outside 0–7 are ignored,
    ''' and on error any pen, brush or font already created is disposed before logging.
    ''' </summary>
    Private Sub DrawVerticalAxis(ByVal AxisPos As Integer, ByVal LoopPos As Integer, ByVal G As System.Drawing.Graphics)
        ' 8 pixels boundary
        ' 35 pixels for numbers
        ' remainder is 6 ticks at 5 pixels each...
        'Total 49 pixels used for each axis

        Dim liXPos As Integer
        Dim liCount As Integer
        Dim liYPos As Integer
        Dim lsNumbers As String
        Dim lsName As String
        Dim lfTop As Single
        Dim lfBot As Single
        Dim loGreyBrush As SolidBrush = Nothing
        Dim loFont As Font = Nothing
        Dim loPen As Pen = Nothing

        Try
            If AxisPos < 0 Or AxisPos > 7 Then Exit Sub
            If LoopPos < 0 Or LoopPos > 7 Then Exit Sub

            loPen = New Pen(miDispColor(LoopPos))

            ' The spine sits 47 px into the column, with six ticks 5 px long at Top+2 plus fifths
            ' of Height-5, so the first and last ticks meet the spine's ends.
            liXPos = 8 + (AxisPos * 49) + 42
            For liCount = 0 To 5
                liYPos = picGraph.Top + 2 + ((CSng(picGraph.Height - 5) * liCount) / 5)
                G.DrawLine(loPen, liXPos, liYPos, liXPos + 5, liYPos)
            Next
            G.DrawLine(loPen, liXPos + 5, picGraph.Top + 2, liXPos + 5, picGraph.Top + picGraph.Height - 4)

            loPen.Dispose()

            loGreyBrush = New SolidBrush(miDispColor(LoopPos))
            loFont = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Regular)

            'Loop name
            lsName = Strings.Left(moLpBtn(LoopPos).Text, 6)
            ' The first six characters of the loop button text are drawn both above and below the
            ' plot.
            liXPos = 8 + (AxisPos * 49) + 8
            liYPos = picGraph.Top - 20 + 4
            G.DrawString(lsName, loFont, loGreyBrush, liXPos, liYPos)
            liYPos = picGraph.Top + picGraph.Height + 4
            G.DrawString(lsName, loFont, loGreyBrush, liXPos, liYPos)

            liXPos = liXPos + 3
            For liCount = 0 To 5
                ' miViewTop and miViewBot trim the display range in units of 1/100000; with high
                ' 100, low 0, miViewTop 10000 and miViewBot 100000 the range is 90 to 0 and the
                ' labels read 90, 72, 54, 36, 18, 0 from the top.
                lfTop = mfDispHigh(LoopPos) - ((mfDispHigh(LoopPos) - mfDispLow(LoopPos)) * CType(miViewTop, Double) / 100000)
                lfBot = mfDispLow(LoopPos) + ((mfDispHigh(LoopPos) - mfDispLow(LoopPos)) * (1 - (CType(miViewBot, Double) / 100000)))
                lsNumbers = Format(lfBot + (((lfTop - lfBot) * (5 - liCount)) / 5), "###" + msFormat(LoopPos))
                ' Each number is drawn 6 px above its tick so it sits roughly level with the tick.
                liYPos = picGraph.Top - 4 + (((picGraph.Height - 5) * liCount) \ 5)
                G.DrawString(lsNumbers, loFont, loGreyBrush, liXPos, liYPos)
            Next
            loGreyBrush.Dispose()
            loFont.Dispose()
        Catch excep As Exception
            If Not loPen Is Nothing Then loPen.Dispose()
            If Not loGreyBrush Is Nothing Then loGreyBrush.Dispose()
            If Not loFont Is Nothing Then loFont.Dispose()

            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR_MSG, JalbeLia.JalbeLia.LogTargets.ERR_FLE, "Error in frmTrend.DrawVerticalAxis - " & excep.ToString)

        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Read-only mode ignores the click; from a group view the search starts from loop 0, and each
    ''' click moves to the next named loop, wrapping from 7 to 0, so mode 2 with loops 3–5 unnamed
    ''' and 6 named goes to 6.
    ''' </summary>
    Private Sub btnSingle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSingle.Click
        Dim liOldMode As Integer
        'Shifts to next loop in single trend view
        If mbReadOnly Then Exit Sub

        If miAxisMode > 7 Then miAxisMode = 0
        liOldMode = miAxisMode
        Do
            miAxisMode = miAxisMode + 1
            If miAxisMode >= 8 Then miAxisMode = 0
            If Not msLpNames(miAxisMode) = "" Then
                SaveGraphSettingsToDB()
                Me.Refresh()
                Exit Sub
            End If
        Loop Until liOldMode = miAxisMode
        'Oops none defined - go back to original
        miAxisMode = liOldMode
        ' When no other loop is named the search comes back to the start mode, which is 0 if the
        ' click came from a group view, and that mode is saved and repainted.
        SaveGraphSettingsToDB()
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Group 1 is loops 0–3 and group 2 is loops 4–7; a group counts as present when any of its
    ''' names is non-empty.
    ''' </summary>
    Private Sub btnSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSummary.Click
        Dim li As Integer
        Dim lbGrp1 As Boolean
        Dim lbGrp2 As Boolean

        If mbReadOnly Then Exit Sub
        lbGrp1 = False
        lbGrp2 = False
        For li = 0 To 3
            If Not msLpNames(li) = "" Then
                lbGrp1 = True

                Exit For
            End If
        Next

        For li = 4 To 7
            If Not msLpNames(li) = "" Then
                lbGrp2 = True
                Exit For
            End If
        Next
        ' From a single view the first populated group is chosen, or 10 if neither has names;
        ' repeated clicks cycle 8, 9, 10, skipping 9 when group 2 is empty, and the wrap returns
        ' to the first populated group, so an empty group 1 cycles 9, 10, 9.
        If miAxisMode < 8 Then
            If lbGrp1 Then
                miAxisMode = 8
            Else
                If lbGrp2 Then
                    miAxisMode = 9
                Else
                    miAxisMode = 10
                End If
            End If
        Else
            miAxisMode = miAxisMode + 1
            If miAxisMode = 9 And lbGrp2 = False Then miAxisMode = 10
            If miAxisMode > 10 Then
                If lbGrp1 Then
                    miAxisMode = 8
                Else
                    If lbGrp2 Then
                        miAxisMode = 9
                    Else
                        miAxisMode = 10
                    End If
                End If
            End If
        End If
        SaveGraphSettingsToDB()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' The inner labels 1–3 show the quarter points of the view, so view 0–7200 gives 00:30, 01:00
    ''' and 01:30 in HH:MM mode.
    ''' </summary>
    Private Sub LabelTimeAxis()
        'Times label
        Dim liTime(3) As Long
        For liCount = 1 To 3
            liTime(liCount) = ((miViewEnd - miViewStart) * CType(liCount, Long) \ CType(4, Long)) + miViewStart
            If miTimeMode = 0 Then
                moTmLbl(liCount).Text = SecondsToHHMM(liTime(liCount))
            Else
                moTmLbl(liCount).Text = SecondsToDecH(liTime(liCount))
            End If
        Next
        ' Rewriting the start and end boxes from the stored values means the next Paint reads back
        ' what is shown and sees no change.
        If miTimeMode = 0 Then
            txtViewStart.Text = SecondsToHHMM(miViewStart)
            txtViewEnd.Text = SecondsToHHMM(miViewEnd)
        Else
            txtViewStart.Text = SecondsToDecH(miViewStart)
            txtViewEnd.Text = SecondsToDecH(miViewEnd)
        End If
        cmbTmMode.SelectedIndex = miTimeMode
    End Sub

    ''' <summary>
    ''' Rounds to the nearest minute, then splits it into hours and minutes without wrapping at 24,
    ''' so 5430 s gives 91 minutes and "01:31", and 90000 s gives "25:00"; any error returns an
    ''' empty string.
    ''' </summary>
    Private Function SecondsToHHMM(ByVal Seconds As Long) As String
        Dim lsTemp As String
        Dim lliValAbs As Long
        Dim lliMin As Long
        Dim liMin As Integer

        Try
            ' Int floors toward minus infinity, so -90 s becomes (-90+30)/60 = -1 minute, and
            ' -3700 s becomes -62 minutes, shown as "-01:02".
            liMin = Int((Seconds + 30) / 60)
            If liMin < 0 Then lliValAbs = -liMin Else lliValAbs = liMin
            lliMin = lliValAbs \ 60
            If liMin < 0 Then lliMin = -lliMin
            lliValAbs = lliValAbs Mod 60
            ' Less than an hour below zero has zero hours, which formats without a sign, so the
            ' "-00" prefix is written out; -90 s therefore shows as "-00:01".
            If lliMin = 0 And liMin < 0 Then
                lsTemp = "-00" & ":" & Format(lliValAbs, "00")
            Else
                lsTemp = Format(lliMin, "##00") & ":" & Format(lliValAbs, "00")
            End If
        Catch excep As Exception
            If Not moErrLog Is Nothing Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ERR_MSG, JalbeLia.JalbeLia.LogTargets.ERR_FLE, "Error in frmTrend.SecondsToHHMM - " & excep.ToString)
            lsTemp = ""
        End Try
        SecondsToHHMM = lsTemp
    End Function

End Class

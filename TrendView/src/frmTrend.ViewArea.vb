Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Data.DataTableExtensions

Partial Public Class frmTrend
    Inherits System.Windows.Forms.Form

    Public Delegate Sub FormRenamedEventHandler(ByVal Sender As System.Object, ByVal e As ChildFormEventArgs)
    Public Delegate Sub ParentNotifyEventHandler(ByVal Sender As System.Object, ByVal e As ChildFormEventArgs)

#Region "  Methods to read Values from DB  "

    ''' <summary>
    ''' X is a pixel column in picGraph; it is mapped to a time, that time goes to txtEFT, and the
    ''' read-out boxes are filled from a row near it.
    ''' </summary>
    Private Sub ShowReadValues(ByVal X As Integer)
        'Displays PV, SP and OU at X mouse position
        'Does not display OU when in single ChartView
        Dim drRdArray() As DataRow
        Dim moRow As DataRow
        Dim iLpCount As Integer
        Dim dTimeStamp As Integer
        Dim dtStartWin As Date
        Dim dtEndWin As Date
        Dim iChrtPointSec As Single             'Seconds per chart point
        Dim iViewLenSec As Single               'Number of seconds to cover viewing window
        Dim sFlter As String
        Dim iWid As Integer

        ' Read-out works only for batch data; any other type leaves the boxes as they are.
        If msDBType <> "Batch" Then Exit Sub
        If moDB Is Nothing Then Exit Sub

        'Calculate a time window for the X position
        Try
            iViewLenSec = miViewEnd - miViewStart       'View length, seconds
            ' Integer division with a 60 s floor: a 3600 s view gives 36, which is raised to 60,
            ' while a 36000 s view gives 360.
            iChrtPointSec = iViewLenSec \ 100           'Calcuates seconds per chart point
            If iChrtPointSec < 60 Then iChrtPointSec = 60
            iWid = picGraph.ClientSize.Width - 1        'X varies from 0 to width-1
            ' Linear map with X=0 at miViewStart and X=iWid at miViewEnd; for a view of 0 to 7200
            ' s, width 401 and X=100, the result is 1800 s.
            dTimeStamp = CInt(iViewLenSec * X / iWid + 0.5) + miViewStart

            'Convert to string based on miTimeMode
            If miTimeMode = 0 Then
                txtEFT.Text = SecondsToHHMM(dTimeStamp)
            Else
                txtEFT.Text = SecondsToDecH(dTimeStamp)
            End If

            ' The window reaches one chart point back and 5 s forward, so a sample logged slightly
            ' after the cursor time still counts.
            dtStartWin = DateAdd(DateInterval.Second, dTimeStamp - iChrtPointSec, mdBatchStartTime)
            dtEndWin = DateAdd(DateInterval.Second, dTimeStamp + 5, mdBatchStartTime)

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.elError, _
                                  JalbeLia.JalbeLia.LogTargets.elFileOnly, _
                                  "Error in frmTrend.ShowReadValues - Calc Time Window - " & ex.ToString)
            End If
        End Try

        'Search data table for a time point to display
        Try
            ' Slots with an empty name or an ID of zero or less are skipped, and their boxes keep
            ' their old text.
            For iLpCount = 0 To 7                       'For each possible Loop
                If msLpNames(iLpCount) <> "" And miLoopID(iLpCount) > 0 Then

                    'Get the records inside the time window
                    sFlter = "Datetime >= #" & dtStartWin & "#"
                    ' Dates are inserted in the thread culture's default format; LocalizeForm sets
                    ' en-US, which gives the month-first form the # literal expects.
                    sFlter = sFlter & " And Datetime <= #" & dtEndWin & "#"

                    drRdArray = dtTrendData.Select(sFlter)

                    If drRdArray.Length > 0 Then        'We got a point
                        ' Uses the last row Select returns inside the window.
                        moRow = drRdArray(drRdArray.Length - 1)             'Get the last one

                        ' Column names are the loop name plus _PV, _SP or _OU; a non-numeric or
                        ' DBNull value blanks the box.
                        If IsNumeric(moRow(msLpNames(iLpCount) & "_PV")) Then
                            moPVTxt(iLpCount).Text = Format(moRow(msLpNames(iLpCount) & "_PV"), _
                                                            "###" & msFormat(iLpCount))
                        Else
                            moPVTxt(iLpCount).Text = ""
                        End If

                        If IsNumeric(moRow(msLpNames(iLpCount) & "_SP")) Then
                            moSPTxt(iLpCount).Text = Format(moRow(msLpNames(iLpCount) & "_SP"), _
                                        "###" & msFormat(iLpCount))
                        Else
                            moSPTxt(iLpCount).Text = ""
                        End If

                        If IsNumeric(moRow(msLpNames(iLpCount) & "_OU")) Then
                            ' Output always shows one decimal, unlike PV and SP, which use the
                            ' loop's own format suffix.
                            moOUTxt(iLpCount).Text = Format(moRow(msLpNames(iLpCount) & "_OU"), "##0.0")
                        Else
                            moOUTxt(iLpCount).Text = ""
                        End If
                    Else                                'We got no point
                        ' No sample in the window clears all three boxes for this loop.
                        moPVTxt(iLpCount).Text = ""
                        moSPTxt(iLpCount).Text = ""
                        moOUTxt(iLpCount).Text = ""
                    End If

                End If
            Next iLpCount

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.elError, _
                                  JalbeLia.JalbeLia.LogTargets.elFileOnly, _
                                  "Error in frmTrend.ShowReadValues - Read and Display - " & ex.ToString)
            End If
        End Try
    End Sub

#End Region

#Region "  Locale Related Methods  "

    Private Sub LocalizeForm()
        'The texts come from the string resource file
        Dim rm As System.Resources.ResourceManager
        Dim enUS As New System.Globalization.CultureInfo("en-US")

        rm = New System.Resources.ResourceManager("TrendView.LangStrings", GetType(frmTrend).Assembly)
        ' Sets the formatting culture for the whole UI thread, which affects dates, numbers and
        ' IsNumeric parsing elsewhere; GetString follows CurrentUICulture, so the label language
        ' is not changed by this.
        System.Threading.Thread.CurrentThread.CurrentCulture = enUS

        Try
            'The texts come from the string resource file
            Label1.Text = rm.GetString("strSetup")
            Label2.Text = rm.GetString("strPV")
            Label3.Text = rm.GetString("strSP")
            Label4.Text = rm.GetString("strOU")
            lblEFT.Text = rm.GetString("strRdEFT")
            lblSpan.Text = rm.GetString("strSpan")
            btnSingle.Text = rm.GetString("strSingle")
            btnSummary.Text = rm.GetString("strSummary")
            btnEvent.Text = rm.GetString("strEvent")
            btnZoom.Text = rm.GetString("strZoom")
            btnZmOut.Text = rm.GetString("strZmOut")
            btnRead.Text = rm.GetString("strRead")

        Catch ex As Exception
            If Not moErrLog Is Nothing Then
                moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.elError, _
                                  JalbeLia.JalbeLia.LogTargets.elFileOnly, _
                                  "Error in frmTrend.LocalizeForm - " & ex.ToString)
            End If
        End Try

    End Sub

#End Region

#Region "  View Area Methods  "

    Private Sub txtViewStart_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtViewStart.KeyPress
        'Moves to txtViewEnd when "Return" key is hit
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
            txtViewEnd.Select()
        End If
    End Sub

    Private Sub txtViewEnd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtViewEnd.KeyPress
        'Moves to txtViewStart when "Return" key is hit
        If e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True
            txtViewStart.Select()
        End If
    End Sub

    Private Sub txtViewStart_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtViewStart.LostFocus
        Me.Refresh()
    End Sub

    Private Sub txtViewEnd_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtViewEnd.LostFocus
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' "-1:30" gives -5400 and "2" gives 7200; a leading colon or non-numeric hours give 0, and
    ''' unreadable minutes are ignored.
    ''' </summary>
    Private Function HHMMToSeconds(ByVal Time As String) As Integer
        'Accepts time as "[-]HH:MM" string
        'Returns time as integer seconds
        'Can handle negative times
        Dim sHours As String
        Dim sMinutes As String
        Dim iLoc As Integer
        Dim iAmount As Integer
        Dim sTime As String

        sHours = ""
        sMinutes = ""

        'Check for/handles negative value
        If Microsoft.VisualBasic.Left(Time, 1) = "-" Then
            iAmount = -1
            sTime = Microsoft.VisualBasic.Right(Time, Len(Time) - 1)
        Else
            iAmount = 1
            sTime = Time
        End If

        iLoc = InStr(sTime, ":")
        If iLoc > 1 Then
            sHours = Microsoft.VisualBasic.Left(sTime, iLoc - 1)
            sMinutes = Microsoft.VisualBasic.Right(sTime, Len(sTime) - iLoc)
        Else
            sHours = sTime
        End If

        If Not IsNumeric(sHours) Then
            HHMMToSeconds = 0
            Exit Function
        End If

        If IsNumeric(sMinutes) Then
            HHMMToSeconds = iAmount * (CInt(sMinutes) * 60 + CInt(sHours) * 3600)
        Else
            HHMMToSeconds = iAmount * CInt(sHours) * 3600
        End If
    End Function

    ''' <summary>
    ''' Converts decimal hours to seconds, rounded by CInt, so "1.5" gives 5400; non-numeric text
    ''' gives 0.
    ''' </summary>
    Private Function DecHToSeconds(ByVal Time As String) As Integer
        Dim sngTime As Single

        If IsNumeric(Time) Then
            sngTime = CSng(Time)
            DecHToSeconds = CInt(sngTime * 3600.0!)
        Else
            DecHToSeconds = 0
        End If
    End Function

#End Region

#Region "  Form Related Events Methods  "

    Private Sub Label1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label1.DoubleClick
        ChangeSPDisplay()
    End Sub

    Private Sub PD_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PD.PrintPage
        Dim brush As SolidBrush
        Dim pfont As Font

        brush = New SolidBrush(Color.Black)
        pfont = New Font("Arial", 8, FontStyle.Bold)

        e.Graphics.DrawString(Me.Text, pfont, brush, 75, 75)
        ' The image sits 25 units below the title, and both are 75 units in from the page corner.
        e.Graphics.DrawImage(memImage, 75, 100)

        pfont.Dispose()
        brush.Dispose()
    End Sub

    Private Sub btnEvent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvent.Click
        'Do the user manual event entry - display a pop-up to get descriptive text
        Dim x As New frmEnterEv
        Dim oElog As DbSetup.UserDefinedEventLog

        'Display a pop-up to get descriptive text
        x.ShowDialog()

        'Do not store an event when the "Cancel" button was pressed
        If x.DialogResult = Windows.Forms.DialogResult.Cancel Then
            x.Dispose()
            Exit Sub
        End If

        oElog = New DbSetup.UserDefinedEventLog
        'Store the event in the DB 'UserDefinedEventLog' table
        oElog.Comments = x.EventDescription
        x.Dispose()
        x = Nothing

        ' Local clock time; the same value goes to AddEventDataLog so the in-memory entry matches
        ' the stored row.
        oElog.TimeStamp = Now()

        'Get the signed in username from GlobalVar
        If Not moGV Is Nothing Then
            oElog.UserName = moGV.UserName
        Else
            oElog.UserName = "Unknown"
        End If

        moDB.AddDb(oElog, msDBName, "UserDefinedEventLog")

        'Update the internal event data & redisplay
        AddEventDataLog(oElog.TimeStamp)
        ReadUserEvents()

    End Sub

    Private Sub btnCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        'Takes a screen shot of the graph area, including all labels & puts it in the clipboard
        Dim GrfSize As Size
        Dim GrfGb As Graphics
        Dim MemGb As Graphics
        Dim GrfPt As Point
        Dim iUpper As Integer
        Dim iLower As Integer

        ' The rectangle starts 16 px above the graph and ends at the bottom of txtViewStart; a
        ' graph top of 100 and a box bottom of 500 give an image 417 px high.
        iUpper = picGraph.Top - 16                      'Value of the top pixel in the rectangle
        iLower = txtViewStart.Top + txtViewStart.Height 'Value of the bottom pixel of the rectangle

        GrfPt = New Point(0, iUpper)                  'Start point for rectange on screen
        GrfPt = Me.PointToScreen(GrfPt)

        MemGb = Me.CreateGraphics                   'Create a graphics object in memory
        'Graphic size is the same width as the form, but as high we need it
        GrfSize = New Size(Me.ClientSize.Width, iLower - iUpper + 1)

        'Match the picture box size of the graphics size
        If Not memImage Is Nothing Then memImage.Dispose()
        memImage = New Bitmap(Me.ClientSize.Width, iLower - iUpper + 1, MemGb)
        MemGb.Dispose()
        GrfGb = Graphics.FromImage(memImage)
        ' Copies screen pixels, so anything covering the form at this moment is captured too.
        GrfGb.CopyFromScreen(GrfPt.X, GrfPt.Y, 0, 0, GrfSize)
        GrfGb.Dispose()
        My.Computer.Clipboard.SetImage(memImage)

    End Sub

    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        'Takes a screen shot of the graph area, including all labels, and prints it
        Dim GrfSize As Size
        Dim GrfGb As Graphics
        Dim MemGb As Graphics
        Dim GrfPt As Point
        Dim iUpper As Integer
        Dim iLower As Integer

        iUpper = picGraph.Top - 16                      'Value of the top pixel in the rectangle
        iLower = txtViewStart.Top + txtViewStart.Height 'Value of the bottom pixel of the rectangle

        GrfPt = New Point(0, iUpper)                  'Start point for rectange on screen
        GrfPt = Me.PointToScreen(GrfPt)

        MemGb = Me.CreateGraphics                   'Create a graphics object in memory
        'Graphic size is the same width as the form, but as high we need it
        GrfSize = New Size(Me.ClientSize.Width, iLower - iUpper + 1)

        'Match the picture box size of the graphics size
        memImage = New Bitmap(Me.ClientSize.Width, iLower - iUpper + 1, MemGb)
        MemGb.Dispose()

        GrfGb = Graphics.FromImage(memImage)
        GrfGb.CopyFromScreen(GrfPt.X, GrfPt.Y, 0, 0, GrfSize)
        GrfGb.Dispose()

        ' Reassigning PD reattaches PD_PrintPage through WithEvents, and memImage must already
        ' hold the capture.
        PD = New Printing.PrintDocument
        PPD = New PrintDialog
        PPD.Document = PD
        PPD.UseEXDialog = True

        If PPD.ShowDialog() = DialogResult.OK Then
            PD.Print()          'Call PrintPage Event
        End If

        PD.Dispose()
        PPD.Dispose()
        ' Only the printed image is released: the copy button's image may still be on the clipboard.
        memImage.Dispose()
        memImage = Nothing

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#End Region

End Class

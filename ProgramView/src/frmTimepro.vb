Partial Public Class frmTimepro

    Private msProgStr As String = ""            'Program string representing the program profile
    Private miStartHour As Integer = 0
    Private miEndHour As Integer = 2
    Private mfMax As Single = 100.0F
    Private mfMin As Single = 0.0F
    Private mbRedraw As Boolean = False
    Private mbSorting As Boolean = False
    Private mbReadOnly As Boolean = False
    Private mdBatchStartTime As Date        'Time when batch was started
    Private mbShowEFT As Boolean = False    'Show EFT instead of elapsed time
    Private mbEFTDecimal As Boolean = False 'Show EFT as decimal hours


    'Parameter used to get/set the program string of the parameter 
    Public Property ProgramString() As String
        Get
            ProgramString = msProgStr
        End Get
        Set(ByVal Value As String)
            msProgStr = Value
        End Set
    End Property

    'Parameter to set to read-only mode
    Public Property ReadOnlyMode() As Boolean
        Get
            ReadOnlyMode = mbReadOnly
        End Get
        Set(ByVal Value As Boolean)
            mbReadOnly = Value
            ' Read-only mode also locks the grid against edits.
            dgvProfile.ReadOnly = Value
        End Set
    End Property

    'Accept the new setup and close the window
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        'Data is already validated when CellValidating is run, so just close the form.

        'Sort grid
        mbSorting = True
        ' Sorting on the hidden decimal column puts the saved steps in time order. mbSorting is
        ' left set because the form closes right after.
        dgvProfile.Sort(dgvProfile.Columns("colDecHrs"), System.ComponentModel.ListSortDirection.Ascending)

        'Create program string and close the window
        msProgStr = CreateProgString()
        ' msProgStr changes only on Save. Cancel returns the string as it was given.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        'Close the window without changing the program string
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    'Delete rows by right-clicking on the row header
    Private Sub dgvProfile_CellMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles dgvProfile.CellMouseClick
        Dim Index As Integer
        Dim Answer As Integer

        If e.RowIndex < 0 Then Exit Sub                             'If the header was clicked, exit

        'Only delete row if the selected cell is also on the clicked row
        Index = dgvProfile.CurrentCellAddress.Y
        ' A right-click deletes only on the header of the current row, so the wrong row cannot be
        ' removed by accident.
        If Index <> e.RowIndex Then Exit Sub

        'Delete a row
        If e.Button = Windows.Forms.MouseButtons.Right And e.ColumnIndex = -1 And Not dgvProfile.Rows(e.RowIndex).IsNewRow Then
            ' DefaultButton2 makes "No" the default answer.
            Answer = MsgBox("Delete this row?", MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "MellaVia Program Editor")
            If Answer = MsgBoxResult.Yes Then
                dgvProfile.Rows.RemoveAt(e.RowIndex)
                ' Refresh repaints with the current axes. Scales are recomputed only on the next
                ' ReDrawPreview.
                picPre.Refresh()
            End If
        End If
    End Sub

    'Form settings
    Public Property BatchStartTime() As Date
        Get
            BatchStartTime = mdBatchStartTime
        End Get
        Set(ByVal Value As Date)
            mdBatchStartTime = Value
        End Set
    End Property
    Public Property ShowEFT() As Boolean
        Get
            ShowEFT = mbShowEFT
        End Get
        Set(ByVal Value As Boolean)
            mbShowEFT = Value
        End Set
    End Property
    Public Property DecimalEFT() As Boolean
        Get
            DecimalEFT = mbEFTDecimal
        End Get
        Set(ByVal Value As Boolean)
            mbEFTDecimal = Value
        End Set
    End Property

    'Set an event to redraw if the grid validation makes a change in the grid
    Private Sub dgvProfile_RowValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProfile.RowValidated
        ' The redraw is only flagged here, and Timer1_Tick does the sort and repaint, so the sort
        ' never runs inside the grid's validation events.
        If Not mbSorting Then mbRedraw = True
    End Sub

    'Validate the values put into each row of the data grid
    Private Sub dgvProfile_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvProfile.RowValidating
        If Not ValidateRow(e.RowIndex) Then e.Cancel = True
    End Sub

    ' Mono's DataGridView raises no RowValidating or RowValidated: there the row is checked, and the
    ' preview flagged for a redraw, as the user leaves a cell of it, but not again while ValidateRow
    ' itself moves the current cell.
    Private Sub dgvProfile_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvProfile.RowLeave
        Static bChecking As Boolean
        If bChecking Then Exit Sub
        bChecking = True
        ValidateRow(e.RowIndex)
        If Not mbSorting Then mbRedraw = True
        bChecking = False
    End Sub

    Private Function ValidateRow(ByVal Index As Integer) As Boolean
        Dim CellAction As DataGridViewComboBoxCell
        Dim EndHPos As Integer
        Dim Hours As String
        Dim Minutes As String
        Dim EFT As String = CStr(dgvProfile.Rows(Index).Cells("colEFT").Value)
        Dim Value As String = CStr(dgvProfile.Rows(Index).Cells("colValue").Value)

        'Ignore blank rows
        CellAction = CType(dgvProfile.Rows(Index).Cells("colAction"), DataGridViewComboBoxCell)
        ' A combo cell the user never touched holds Nothing, which compares equal to "" here.
        If EFT = "" And Value = "" And CellAction.Value = "" Then Return True

        'Split the EFT into hours and minutes, using EndHrs and Mins
        EndHPos = InStr(EFT, ":")                           'Position of the ":"
        ' Parsing: "2:30" gives 2 and 30, "2" or "2:" gives 2 and 00, and ":15" gives 0 and 15.
        If EndHPos = 0 Then                                 'If no ":" then EFT is just hours
            Hours = EFT
        ElseIf EndHPos > 1 Then                             'Times without int'eral hours are not allowed
            Hours = Strings.Left(EFT, EndHPos - 1)
        Else
            Hours = "0"
        End If
        If EndHPos <> 0 And Len(EFT) > EndHPos Then         'If the there are characters after the ":" then they are minutes
            Minutes = Strings.Right(EFT, Len(EFT) - EndHPos)
        Else                                                'Otherwise, minutes are zero
            Minutes = "00"
        End If

        'Ensure the hours and minutes are numbers
        If Not IsNumeric(Hours) Or Not IsNumeric(Minutes) Then
            dgvProfile.Rows(Index).Cells("colEFT").ErrorText = " Time must be entered in ""hh:mm"" format"
            ' Bad input is cleared and focus goes back to the cell, so the row cannot be left
            ' until it is fixed.
            dgvProfile.Rows(Index).Cells("colEFT").Value = ""
            dgvProfile.CurrentCell = dgvProfile.Rows(Index).Cells("colEFT")
            Return False
        End If

        'No two steps can have the same time
        If dgvProfile.Rows.Count > 2 Then
            For i As Integer = 0 To dgvProfile.Rows.Count - 2
                ' The match is on text, against the CStr form of the decimal hours, e.g. "1:30"
                ' and "1.5" both give "1.5". The loop stops before the new row.
                If Not i = Index And dgvProfile.Rows(i).Cells("colDecHrs").Value = CStr(CSng(Hours) + CSng(Minutes) / 60) Then
                    dgvProfile.Rows(Index).Cells("colEFT").ErrorText = "No two steps can have the same time value"
                    dgvProfile.Rows(Index).Cells("colEFT").Value = ""
                    dgvProfile.CurrentCell = dgvProfile.Rows(Index).Cells("colEFT")
                    Return False
                End If
            Next i
        End If

        'Check for negative values
        If CSng(Hours) < 0 Or CSng(Minutes) < 0 Then
            dgvProfile.Rows(Index).Cells("colEFT").ErrorText = "Negative EFT values are not allowed."
            dgvProfile.Rows(Index).Cells("colEFT").Value = ""
            dgvProfile.CurrentCell = dgvProfile.Rows(Index).Cells("colEFT")
            Return False
        End If

        'Reformat the time to "hh:mm"
        dgvProfile.Rows(Index).Cells("colEFT").ErrorText = ""
        ' Minutes above 59 are accepted and normalised, e.g. "0:90" gives 1.5 hours, shown as
        ' "1:30".
        dgvProfile.Rows(Index).Cells("colDecHrs").Value = CStr(CSng(Hours) + CSng(Minutes) / 60)
        dgvProfile.Rows(Index).Cells("colEFT").Value = FormatTime(CSng(dgvProfile.Rows(Index).Cells("colDecHrs").Value))

        'Check value to make sure it is numeric
        If Not IsThisNumeric(Value) Then
            dgvProfile.Rows(Index).Cells("colValue").ErrorText = "Value must be numeric with only decimal separators."
            dgvProfile.CurrentCell = dgvProfile.Rows(Index).Cells("colValue")
            dgvProfile.Rows(Index).Cells("colValue").Value = ""
            Return False
        End If
        dgvProfile.Rows(Index).Cells("colValue").ErrorText = ""

        'Default the action to "Step" if none was chosen
        CellAction = CType(dgvProfile.Rows(Index).Cells("colAction"), DataGridViewComboBoxCell)
        ' A row with a time and value but no action is saved as "Step".
        If CellAction.Value = "" Then CellAction.Value = "Step"

        Return True
    End Function

    'Function to test for numeric values with only US-type decimal places
    Private Function IsThisNumeric(ByVal Value As String) As Boolean

        'Check for comma
        If InStr(Value, ",") <> 0 Then
            Return False
        End If

        Return IsNumeric(Value)
    End Function

    'Convert single time value in decimal hrs to string with the format "hh:mm"
    Private Function FormatTime(ByVal Time As Single) As String
        Dim Hours As Integer = CInt(Math.Truncate(Time))
        ' CInt rounds rather than truncates, so single-precision results like 44.99998 minutes
        ' still give 45.
        Dim Minutes As Integer = CInt((Time - Hours) * 60)

        Return Format(Hours, "####0") & ":" & Format(Minutes, "00")
    End Function

    'Handle hidden decimal value used for sorting
    Private Sub dgvProfile_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles dgvProfile.SortCompare
        Dim Num1 As Single
        Dim Num2 As Single

        'Only modify action if sorting on hidden column
        If e.Column.Name <> "colDecHrs" Then Exit Sub

        'If the CellValues are Nothing, treat them as very large values
        If Not e.CellValue1 Is Nothing Then
            Num1 = CSng(e.CellValue1)
        Else
            Num1 = 10000000.0F
        End If
        If Not e.CellValue2 Is Nothing Then
            Num2 = CSng(e.CellValue2)
        Else
            Num2 = 10000000.0F
        End If

        'Perform the numerical sort
        If Num1 > Num2 Then
            e.SortResult = 1
        ElseIf Num1 < Num2 Then
            e.SortResult = -1
        Else
            e.SortResult = 0
        End If

        'Declare that the event was completely handled
        e.Handled = True
    End Sub

    'Takes the information in the data grid and produces the text for the program string
    Private Function CreateProgString() As String
        Dim Row As DataGridViewRow
        ' Output is "TimeProfile" and a tab, then one "hours<tab>value<tab>action<CR><LF>" line
        ' per row, e.g. "TimeProfile\t0\t37\tStep\r\n1.5\t40\tRamp\r\n".
        Dim ProgStr As String = "TimeProfile" & vbTab

        'Loop through the rows of the data grid
        If dgvProfile.Rows.Count > 0 Then
            ' This loop also takes the grid's new row. Its empty cells write a line starting with
            ' a tab, which ends the FillDataGrid loop.
            For i As Integer = 0 To dgvProfile.Rows.Count - 1
                Row = dgvProfile.Rows(i)

                'Write to text string
                ProgStr &= CStr(Row.Cells("colDecHrs").Value) & vbTab
                ProgStr &= CStr(Row.Cells("colValue").Value) & vbTab
                ProgStr &= CStr(Row.Cells("colAction").Value) & vbCrLf
            Next i
        End If

        Return ProgStr
    End Function

    'Loads the grid with the timeprofile data so it is readable
    Private Sub FillDataGrid(ByVal ProgTxt As String)
        Dim ValPos As Integer
        Dim Act As String
        Dim DecHrs As String
        Dim EFT As String
        Dim Value As String
        Dim ProgStr As String = ProgTxt

        'Clear the grid
        dgvProfile.Rows.Clear()

        'Move the cursor past "TIMEPROFILE/t" and extract numbers
        ValPos = InStr(ProgStr, "TimeProfile" & vbTab)
        If ValPos > 0 Then
            ' The first 12 characters are removed, so the header is assumed to start the text.
            ProgStr = Strings.Right(ProgStr, Len(ProgStr) - (Len("TimeProfile") + 1))

            'Pull each value from the program string
            ValPos = InStr(ProgStr, vbTab)
            ' An empty hours field, which is a tab at position 1, ends the parse. So does an empty
            ' value field below.
            Do While ValPos > 1
                DecHrs = Strings.Left(ProgStr, ValPos - 1)
                ProgStr = Strings.Right(ProgStr, Len(ProgStr) - ValPos)

                'Find the value
                ValPos = InStr(ProgStr, vbTab)
                If ValPos > 1 Then
                    Value = Strings.Left(ProgStr, ValPos - 1)
                    ProgStr = Strings.Right(ProgStr, Len(ProgStr) - ValPos)

                    'Find the action
                    ValPos = InStr(ProgStr, vbLf)
                    ' The line must end in vbCrLf as CreateProgString writes it. The -2 drops the
                    ' vbCr, and an empty action ends parsing.
                    If ValPos > 2 Then
                        Act = Strings.Left(ProgStr, ValPos - 2)

                        ' A non-numeric hours field shows "00:00", but the raw text is kept in
                        ' colDecHrs.
                        If IsNumeric(DecHrs) Then
                            EFT = FormatTime(CSng(DecHrs))
                        Else
                            EFT = "00:00"
                        End If
                        ' The array order must match the grid column order: EFT, Value, Action,
                        ' DecHrs.
                        dgvProfile.Rows.Add(New Object() {EFT, Value, Act, DecHrs})

                        'Remove the data read from the program text and find the beginning of the next data word
                        ProgStr = Strings.Right(ProgStr, Len(ProgStr) - ValPos)
                        ValPos = InStr(ProgStr, vbTab)
                    End If
                End If
            Loop
        End If

    End Sub

    'Modify drawing of picture
    Private Sub picPre_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picPre.Paint
        Dim pn As Pen
        Dim PrevX As Single
        Dim PrevY As Single
        Dim PlotX As Single
        Dim PlotY As Single
        Dim Cellrow As DataGridViewRow
        Dim Hrs As Single
        Dim Vals As Single
        Dim Height As Single = CSng(picPre.ClientRectangle.Height - 1)
        Dim Width As Single = CSng(picPre.ClientRectangle.Width - 1)

        'Draw Grid
        pn = New Pen(Color.Gray)
        pn.DashStyle = Drawing2D.DashStyle.Dash
        For i As Integer = 1 To 4
            ' The five horizontal bands match lbl20 to lbl80. The quarter lines include the
            ' midpoint that lblMidEFT labels.
            e.Graphics.DrawLine(pn, 0, Height * i / 5, Width, Height * i / 5)
        Next i
        For i As Integer = 1 To 3
            e.Graphics.DrawLine(pn, Width * i / 4, 0, Width * i / 4, Height)
        Next i
        pn.Dispose()

        'Draw plot
        PrevX = -1.0F
        PrevY = Height
        ' At least two data rows plus the new row are needed to draw. Rows.Count - 2 skips the new
        ' row.
        If dgvProfile.Rows.Count > 2 Then
            pn = New Pen(Color.Black)
            pn.Width = 2.0F
            For rw As Integer = 0 To dgvProfile.Rows.Count - 2
                Cellrow = dgvProfile.Rows(rw)
                If IsNumeric(Cellrow.Cells("colDecHrs").Value) And IsNumeric(Cellrow.Cells("colValue").Value) And Cellrow.Cells("colAction").Value <> "" Then
                    Hrs = CSng(Cellrow.Cells("colDecHrs").Value)
                    Vals = CSng(Cellrow.Cells("colValue").Value)

                    ' SetTimeScale keeps miEndHour above miStartHour. E.g. 0 to 2 hours with Width
                    ' 346 puts 1.5 h at x = 259.5.
                    PlotX = Width * (Hrs - miStartHour) / (miEndHour - miStartHour)
                    ' Y is inverted so mfMax is at the top. E.g. range 0 to 100, Height 301 and
                    ' value 40 give y = 180.6.
                    PlotY = Height * (mfMax - Vals) / (mfMax - mfMin)

                    If PrevX >= 0 Then
                        ' A Step holds the previous value until this time and then jumps. A Ramp
                        ' draws a straight line between the points.
                        If Cellrow.Cells("colAction").Value = "Step" Then
                            e.Graphics.DrawLine(pn, PrevX, PrevY, PlotX, PrevY)
                            e.Graphics.DrawLine(pn, PlotX, PrevY, PlotX, PlotY)
                        Else
                            e.Graphics.DrawLine(pn, PrevX, PrevY, PlotX, PlotY)
                        End If
                    End If
                    PrevX = PlotX
                    PrevY = PlotY
                End If
            Next rw
            ' The last value is held out to the right edge.
            e.Graphics.DrawLine(pn, PrevX, PrevY, Width, PrevY)
            pn.Dispose()
        End If

    End Sub

    Private Sub frmTimepro_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Axes and sort are recomputed each time the dialog gains focus.
        ReDrawPreview()
    End Sub

    Private Sub frmTimepro_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' ProgramString must be set before the form is shown, because the grid is only filled
        ' here.
        FillDataGrid(msProgStr)
    End Sub

    Private Sub frmTimepro_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim vertLoc As Single
        Dim pn As Pen = New Pen(Color.Black)

        'Draw the tick marks
        For i As Integer = 0 To 5
            ' The 2-pixel offset and Height - 5 follow the plot area inside the Fixed3D border, so
            ' the ticks line up with the dashed lines.
            vertLoc = picPre.Top + 2 + i / 5.0F * (picPre.Height - 5)
            e.Graphics.DrawLine(pn, picPre.Left - 5, vertLoc, picPre.Left - 1, vertLoc)
        Next i

        pn.Dispose()
    End Sub

    Private Function PickMaxScale(ByVal num As Single) As Single
        Dim Scale As Single

        'Deal with positive numbers only
        Scale = 0.1F
        ' The result steps 1-2-5 through the decades, e.g. 37 gives 50, 120 gives 200, and 0.05
        ' gives 0.1.
        Do While Scale < 10000.0F
            If num <= Scale Then
                PickMaxScale = Scale
                Exit Do
            End If
            If num <= 2.0F * Scale Then
                PickMaxScale = 2.0F * Scale
                Exit Do
            End If
            If num <= 5.0F * Scale Then
                PickMaxScale = 5.0F * Scale
                Exit Do
            End If
            Scale *= 10.0F
        Loop

    End Function

    Private Function PickMinScale(ByVal num As Single) As Single

        'Deal with positive numbers only
        If num < 0.0F Then
            ' Negatives are mirrored, e.g. -37 gives -50. Non-negative values give a floor of 0.
            Dim newVal As Single = -num
            newVal = PickMaxScale(newVal)
            PickMinScale = -newVal
        Else
            PickMinScale = 0.0F
        End If

    End Function

    Private Sub SetVerticalScale()
        ' Both limits start at 0, so the axis always includes zero. Non-numeric values also count
        ' as 0.
        Dim valmin As Single = 0.0F
        Dim valmax As Single = 0.0F
        Dim val As Single
        Dim minval As Single
        Dim maxval As Single
        Dim Cellrow As DataGridViewRow

        'Correct for empty or one entry profiles
        If dgvProfile.Rows.Count > 2 Then
            For rw As Integer = 0 To dgvProfile.Rows.Count - 2
                Cellrow = dgvProfile.Rows(rw)

                'Scale the profile by step values, even though there may be rampp steps
                If IsNumeric(Cellrow.Cells("colValue").Value) Then
                    val = CSng(Cellrow.Cells("colValue").Value)
                Else
                    val = 0.0F
                End If

                'Pick powers of 10 as scale starts
                minval = PickMinScale(val)
                maxval = PickMaxScale(val)

                'Check for new maxima or minima
                If maxval > valmax Then valmax = maxval
                If minval < valmin Then valmin = minval
            Next rw
            mfMax = valmax
            mfMin = valmin
        Else
            mfMax = 100.0F
            mfMin = 0.0F
        End If
    End Sub

    Private Sub SetTimeScale()
        Dim Hrs As Single
        Dim Cellrow As DataGridViewRow

        'Correct for empty or one entry profiles
        If dgvProfile.Rows.Count > 2 Then

            'Take the decimal hour value from the first cell
            Cellrow = dgvProfile.Rows(0)
            Hrs = CSng(Cellrow.Cells("colDecHrs").Value)
            miStartHour = CInt(Math.Truncate(Hrs))

            'Take the decimal hour value from the last row
            Cellrow = dgvProfile.Rows(dgvProfile.Rows.Count - 2)
            Hrs = CSng(Cellrow.Cells("colDecHrs").Value)
            miEndHour = CInt(Math.Truncate(Hrs) + 1)

            'Make time scale at least 1 hour long
            If miStartHour = miEndHour Then miEndHour = miStartHour + 1

        Else
            miStartHour = 0
            miEndHour = 2
        End If
    End Sub

    Private Sub LabelAxes()
        Dim tmpEFT As Single
        lblStEFT.Text = CStr(miStartHour) & ":00"
        lblEndEFT.Text = CStr(miEndHour) & ":00"
        ' E.g. 0 and 3 give 1.5, labelled "1:30".
        tmpEFT = (miStartHour + miEndHour) / 2
        If tmpEFT = Math.Truncate(tmpEFT) Then
            lblMidEFT.Text = CStr(tmpEFT) & ":00"
        Else
            lblMidEFT.Text = CStr(Math.Truncate(tmpEFT)) & ":30"
        End If

        lblTopVal.Text = Format(mfMax, "####0.0")
        lblBotVal.Text = Format(mfMin, "####0.0")
        ' Labels at fifths of the range match the dashed grid lines.
        lbl20.Text = Format(mfMin + 0.2 * (mfMax - mfMin), "####0.0")
        lbl40.Text = Format(mfMin + 0.4 * (mfMax - mfMin), "####0.0")
        lbl60.Text = Format(mfMin + 0.6 * (mfMax - mfMin), "####0.0")
        lbl80.Text = Format(mfMin + 0.8 * (mfMax - mfMin), "####0.0")
    End Sub

    Private Sub ReDrawPreview()
        'Redraw the preview
        Try
            mbSorting = True
            ' Sorting can raise the grid's validation and row events, so mbSorting keeps RowValidated
            ' (RowLeave under Mono) from setting mbRedraw again and starting an endless redraw loop
            ' on the timer.
            dgvProfile.Sort(dgvProfile.Columns("colDecHrs"), System.ComponentModel.ListSortDirection.Ascending)
            mbSorting = False
            SetTimeScale()
            SetVerticalScale()
            LabelAxes()
            picPre.Refresh()
        Catch ex As Exception
            mbSorting = False

            'Just don't draw if something goes wrong
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim Hours As Long
        Dim Minutes As Long
        Dim Seconds As Long
        Dim DecHours As Single

        If mbRedraw Then
            mbRedraw = False
            ReDrawPreview()
        End If

        'Check to display elapsed time or EFT
        If Not mbShowEFT Then
            lblEFT.Visible = False
            Exit Sub
        End If

        'Calculate EFT
        If Not mbEFTDecimal Then

            'Calculate and display EFT in hrs:min:sec format
            Seconds = DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now)
            Minutes = Seconds \ 60
            Seconds = Seconds Mod 60
            Hours = Minutes \ 60
            Minutes = Minutes Mod 60
            lblEFT.Text = "EFT:  " & Format(Hours, "###0") & ":" & Format(Minutes, "00") & ":" & _
                          Format(Seconds, "00")
        Else

            'Calculate and display EFT in decimal hours with 3 decimal places (36 second resolution)
            DecHours = CSng(DateDiff(DateInterval.Second, mdBatchStartTime, Date.Now) / 3600)
            lblEFT.Text = "EFT:  " & Format(DecHours, "###0.000")
        End If
        lblEFT.Visible = True
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim Answer As Long

        'Delete the highlighted row if there is one (cannot delete the last, blank row)
        Try
            If dgvProfile.CurrentRow Is Nothing OrElse dgvProfile.CurrentRow.IsNewRow Then Exit Sub
            ' The row must be selected through its header. A current cell alone is not enough.
            If dgvProfile.CurrentRow.Selected Then
                Answer = MsgBox("Delete this row?", MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo, "MellaVia Program Editor")
                If Answer = MsgBoxResult.Yes Then
                    dgvProfile.Rows.RemoveAt(dgvProfile.CurrentRow.Index)
                    picPre.Refresh()
                End If
            Else
                MsgBox("Select a row by clicking in the left margin before clicking 'Delete'.", MsgBoxStyle.OkOnly, "MellaVia Program Editor")
            End If
        Catch ex As Exception

            'Just don't do anything if no cell is highlighted
        End Try
    End Sub

End Class

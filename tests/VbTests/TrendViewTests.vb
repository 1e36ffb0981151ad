Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms
Imports DbSetup
Imports TrendView

' TrendView's jobs (013) on trend views that the main window opens, under Xvfb, against the SQL
' Server stand-in (stubs/start). Each test makes its own recipe and running batch.
Partial Public Class TrendViewTests
    Private ReadOnly msTag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "TrendViewTests.log", "Test log "))
    Private moMain As QuavovexMdiParent.frmMain
    Private msBatch As String
    Private mdStart As Date
    Private miTemp As Integer

    ' A field of the form; WithEvents controls are fields named with a leading underscore.
    Private Shared Function Field(Of T)(ByVal o As Object, ByVal sName As String) As T
        Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Return CType(If(o.GetType.GetField(sName, Flags), o.GetType.GetField("_" & sName, Flags)).GetValue(o), T)
    End Function

    ' Raises a control's event as the user's input does (OnMouseDown, OnDoubleClick, ...).
    Private Shared Sub Raise(ByVal ctl As Control, ByVal sOn As String, ByVal e As EventArgs)
        ctl.GetType.GetMethod(sOn, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, New Object() {e})
    End Sub

    Private Shared Sub Wait(ByVal ms As Integer)
        Dim dEnd As Date = Now.AddMilliseconds(ms)
        Do While Now < dEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Runs Act while a timer answers the first visible dialog whose class is named sForm.
    Private Shared Sub WithDialog(ByVal sForm As String, ByVal Answer As Action(Of Form), ByVal Act As Action)
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) Not f.InvokeRequired AndAlso f.Visible And f.GetType.Name = sForm)
                                 If frm Is Nothing Then Return
                                 tmr.Stop()
                                 Answer(frm)
                             End Sub
        tmr.Start()
        Try
            Act()
        Finally
            tmr.Dispose()
        End Try
    End Sub

    Private Shared Sub ClickButton(ByVal frm As Form, ByVal sText As String)
        frm.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = sText).PerformClick()
    End Sub

    ' A running batch with loops Temp and pH, logged every 3 minutes through the hour since its start,
    ' open in the main window with a new trend view.
    Private Function NewView() As frmTrend
        moMain = New QuavovexMdiParent.frmMain
        Assert.Equal("", moMain.StartUp())
        Assert.Equal("", moMain.NewRecipe("RTrend" & msTag))
        Dim dRecipe As Decimal = moMain.FindRecipe("RTrend" & msTag).RecipeID
        moDB.AddDb(New Loops With {.AliasName = "Temp", .RecipeID = dRecipe}, "RecipeDatabase", "Loops")
        moDB.AddDb(New Loops With {.AliasName = "pH", .RecipeID = dRecipe}, "RecipeDatabase", "Loops")
        msBatch = "BTrend" & msTag
        Assert.Equal("", moMain.NewBatch(msBatch, "RTrend" & msTag))

        Dim arl As New ArrayList
        moDB.GetDb(arl, msBatch, "EFT")
        Dim oEFT As EFT = arl(0)
        mdStart = Now.Date.AddSeconds(Math.Floor(Now.TimeOfDay.TotalSeconds)).AddHours(-1)
        oEFT.StartTime = mdStart
        moDB.UpdateDb(oEFT, msBatch, "EFT")
        arl = New ArrayList
        moDB.GetDb(arl, msBatch, "Loops")
        miTemp = arl.Cast(Of Loops).First(Function(l) l.AliasName = "Temp").LoopID
        For i As Integer = 1 To 20
            moDB.AddDb(New DbSetup.DataLog With {.LoopID = miTemp, .Datetime = mdStart.AddMinutes(3 * i), .SP = 50, .PV = 3 * i, .Output = 10, .Mode = "Auto", .Units = "C"}, msBatch, "DataLog")
        Next

        moMain.Show()
        Assert.Equal("", moMain.NewTrend())
        Dim frm As frmTrend = moMain.MdiChildren.OfType(Of frmTrend).Single
        Wait(500)
        Return frm
    End Function

    ' Assigns a loop to a slot through the loop button and frmSetup.
    Private Shared Sub AssignLoop(ByVal frm As frmTrend, ByVal iSlot As Integer, ByVal sLoop As String)
        WithDialog("frmSetup", Sub(dlg)
                                   Field(Of ComboBox)(dlg, "cmbLoops").SelectedItem = sLoop
                                   Field(Of Button)(dlg, "btnOK").PerformClick()
                               End Sub, Sub() Field(Of Button)(frm, "btnLp" & iSlot).PerformClick())
        Wait(300)
    End Sub

    Private Function TrendRows(ByVal frm As frmTrend) As List(Of Trend)
        Dim arl As New ArrayList
        moDB.GetDb(arl, msBatch, "Trend")
        Return arl.Cast(Of Trend).Where(Function(t) t.TrendID = frm.TrendID).ToList
    End Function

    Private Function Settings(ByVal frm As frmTrend) As Trend
        Return TrendRows(frm).Single(Function(t) t.TrendPOS = 8)
    End Function

    ' The x of a time (seconds from the batch start) on picGraph, in the form's view window.
    Private Shared Function GraphX(ByVal frm As frmTrend, ByVal iSec As Integer) As Integer
        Dim iStart As Integer = Field(Of Integer)(frm, "miViewStart")
        Dim iEnd As Integer = Field(Of Integer)(frm, "miViewEnd")
        Return CInt((iSec - iStart) / (iEnd - iStart) * (Field(Of PictureBox)(frm, "picGraph").ClientSize.Width - 1))
    End Function

    ' The text the form shows when the mouse rests over the marker band above the graph at a time.
    Private Shared Function MarkerText(ByVal frm As frmTrend, ByVal iSec As Integer) As String
        Dim pic As PictureBox = Field(Of PictureBox)(frm, "picGraph")
        Raise(frm, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, pic.Left + CInt(pic.Width * (iSec - Field(Of Integer)(frm, "miViewStart")) / (Field(Of Integer)(frm, "miViewEnd") - Field(Of Integer)(frm, "miViewStart"))), pic.Top - 6, 0))
        Dim lbl As Label = Field(Of Label)(frm, "lblEvDesc")
        Return If(lbl.Visible, lbl.Text, "")
    End Function

    ' Ends the test's batch, so no later main window starts a logger for it, and closes the main
    ' window; a new view still open keeps its name (Cancel in frmRenameView).
    Private Sub Finish()
        moMain.StopBatch()
        WithDialog("frmRenameView", Sub(dlg) ClickButton(dlg, "Cancel"), Sub() moMain.Close())
        moMain.Dispose()
    End Sub

    <Fact>
    Public Sub LoopAssignedInSetupIsSavedInTableTrend()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")

        Dim oRow As Trend = TrendRows(frm).Single(Function(t) t.TrendPOS = 0)
        Assert.Equal(miTemp, CInt(oRow.LoopID))
        Assert.Equal("PV", oRow.Param)
        Assert.Equal("Red", oRow.Color)
        Assert.Equal("Trend View " & frm.TrendID, Settings(frm).TrendViewName)
        Assert.Equal("Temp", Field(Of Button)(frm, "btnLp0").Text)
        Finish()
    End Sub

    ' A fractional limit typed where the decimal separator is a comma (here de-DE).
    <Fact>
    Public Sub SetupTakesALimitWithTheCulturesDecimalComma()
        Dim frm As frmTrend = NewView()
        Dim oCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        WithDialog("frmSetup", Sub(dlg)
                                   Field(Of ComboBox)(dlg, "cmbLoops").SelectedItem = "Temp"
                                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                                   Try
                                       Field(Of TextBox)(dlg, "txtMax").Text = "2,5"
                                       WithDialog("MessageBoxForm", Sub(box) box.Close(), Sub() Field(Of Button)(dlg, "btnOK").PerformClick())
                                   Finally
                                       Threading.Thread.CurrentThread.CurrentCulture = oCulture
                                   End Try
                                   If dlg.Visible Then Field(Of Button)(dlg, "btnCancel").PerformClick()
                               End Sub, Sub() Field(Of Button)(frm, "btnLp0").PerformClick())
        Wait(300)

        Assert.Equal(2.5!, TrendRows(frm).Single(Function(t) t.TrendPOS = 0).DisplayHigh)
        Finish()
    End Sub

    ' Once every loop is cleared the settings row is deleted; a loop assigned again brings it back.
    <Fact>
    Public Sub GraphSettingsAreStoredAgainAfterAllLoopsWereCleared()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        AssignLoop(frm, 0, "none")
        Assert.Empty(TrendRows(frm))
        AssignLoop(frm, 0, "Temp")

        Raise(Field(Of TextBox)(frm, "txtPV0"), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal("False", Settings(frm).Param)
        Finish()
    End Sub

    <Fact>
    Public Sub SetupRefusesANonNumericMinimum()
        Dim frm As TrendView.frmTrend = NewView()
        Dim sMsg As String = ""
        WithDialog("frmSetup", Sub(dlg)
                                   Field(Of ComboBox)(dlg, "cmbLoops").SelectedItem = "Temp"
                                   Field(Of TextBox)(dlg, "txtMin").Text = "abc"
                                   WithDialog("MessageBoxForm", Sub(box)
                                                                    sMsg = Field(Of String)(box, "msgbox_text")
                                                                    box.Close()
                                                                End Sub, Sub() Field(Of Button)(dlg, "btnOK").PerformClick())
                                   Assert.True(dlg.Visible)
                                   Field(Of Button)(dlg, "btnCancel").PerformClick()
                               End Sub, Sub() Field(Of Button)(frm, "btnLp0").PerformClick())

        Assert.Equal("The minimum graph value must be a number.", sMsg)
        Assert.DoesNotContain(TrendRows(frm), Function(t) t.TrendPOS = 0)
        Finish()
    End Sub

    <Fact>
    Public Sub GraphDrawsTheBatchDataLogRows()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        frm.Refresh()

        Dim dt As DataTable = Field(Of DataTable)(frm, "dtTrendData")
        Assert.Equal(20, dt.Rows.Count)
        Assert.Equal(60.0, CDbl(dt.Rows(19)("Temp_PV")))
        Dim pic As PictureBox = Field(Of PictureBox)(frm, "picGraph")
        Using bmp As New Bitmap(pic.Width, pic.Height)
            pic.DrawToBitmap(bmp, New Rectangle(0, 0, pic.Width, pic.Height))
            ' The red PV line rises over the first hour: red pixels left of the hour's x, none right of it.
            Dim xHour As Integer = GraphX(frm, 3600)
            Dim iLeft As Integer = 0, iRight As Integer = 0
            For x As Integer = 0 To bmp.Width - 1
                For y As Integer = 0 To bmp.Height - 1
                    If bmp.GetPixel(x, y).ToArgb = Color.Red.ToArgb Then
                        If x <= xHour + 3 Then iLeft += 1 Else iRight += 1
                    End If
                Next
            Next
            Assert.True(iLeft > 20, iLeft & " red pixels")
            Assert.Equal(0, iRight)
        End Using
        Finish()
    End Sub

    <Fact>
    Public Sub SingleAndSummaryAxisModes()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        AssignLoop(frm, 1, "pH")

        Field(Of Button)(frm, "btnSingle").PerformClick()
        Assert.Equal(1, Field(Of Integer)(frm, "miAxisMode"))
        Assert.Equal(1.0!, Settings(frm).DisplayHigh)
        Field(Of Button)(frm, "btnSummary").PerformClick()
        Assert.Equal(8, Field(Of Integer)(frm, "miAxisMode"))
        Assert.Equal(8.0!, Settings(frm).DisplayHigh)
        Field(Of Button)(frm, "btnSummary").PerformClick()
        Assert.Equal(10, Field(Of Integer)(frm, "miAxisMode"))
        Finish()
    End Sub

    <Fact>
    Public Sub TimeWindowFollowsTheScrollBarAndTypedTimes()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        Dim txtStart As TextBox = Field(Of TextBox)(frm, "txtViewStart")
        Dim txtEnd As TextBox = Field(Of TextBox)(frm, "txtViewEnd")

        ' Typed as the user does: start, Enter (to the end box), end, Enter.
        txtStart.Text = "00:30"
        Raise(txtStart, "OnLostFocus", EventArgs.Empty)
        txtEnd.Text = "01:00"
        Raise(txtEnd, "OnLostFocus", EventArgs.Empty)
        Assert.Equal(1800, Settings(frm).StartTime)
        Assert.Equal(3600, Settings(frm).EndTime)
        Assert.Equal(11, Field(Of DataTable)(frm, "dtTrendData").Rows.Count)

        Dim bar As HScrollBar = Field(Of HScrollBar)(frm, "HScrollBar1")
        bar.Value = 600
        Raise(bar, "OnScroll", New ScrollEventArgs(ScrollEventType.EndScroll, 600))
        Assert.Equal("00:10", txtStart.Text)
        Assert.Equal("00:40", txtEnd.Text)
        Assert.Equal(600, Settings(frm).StartTime)
        Assert.Equal(2400, Settings(frm).EndTime)
        Finish()
    End Sub

    <Fact>
    Public Sub ZoomInOnADraggedBoxAndOutAgain()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        Dim pic As PictureBox = Field(Of PictureBox)(frm, "picGraph")
        Dim w As Integer = pic.ClientSize.Width, h As Integer = pic.ClientSize.Height

        ' The zoom cursor file ships beside the program (bin/); here the program is the test host.
        Dim sCursor As String = Path.Combine(Application.StartupPath, "ZoomCursor.Cur")
        If Not File.Exists(sCursor) Then File.Copy(Path.Combine(Path.GetDirectoryName(GetType(frmTrend).Assembly.Location), "ZoomCursor.Cur"), sCursor)
        Field(Of Button)(frm, "btnZoom").PerformClick()
        Raise(pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, w \ 4, 5, 0))
        Raise(pic, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, w \ 2, h - 5, 0))
        Raise(pic, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, w \ 2, h - 5, 0))
        Dim iStart As Integer = Field(Of Integer)(frm, "miViewStart"), iEnd As Integer = Field(Of Integer)(frm, "miViewEnd")
        Assert.InRange(iStart, 3400, 3800)
        Assert.InRange(iEnd, 7000, 7400)
        Assert.Equal(SecondsText(iStart), Field(Of TextBox)(frm, "txtViewStart").Text)

        Field(Of Button)(frm, "btnZoom").PerformClick()
        Assert.Equal(0, Field(Of Integer)(frm, "miViewStart"))
        Assert.Equal(14400, Field(Of Integer)(frm, "miViewEnd"))
        Finish()
    End Sub

    Private Shared Function SecondsText(ByVal iSec As Integer) As String
        Return (iSec \ 3600).ToString("00") & ":" & ((iSec Mod 3600) \ 60).ToString("00")
    End Function

    <Fact>
    Public Sub ReadShowsTheLoggedValuesAtThePoint()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        frm.Refresh()
        Dim pic As PictureBox = Field(Of PictureBox)(frm, "picGraph")

        Field(Of Button)(frm, "btnRead").PerformClick()
        Raise(pic, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, GraphX(frm, 1815), 20, 0))
        Assert.Equal("00:30", Field(Of TextBox)(frm, "txtEFT").Text)
        Assert.Equal("30.0", Field(Of TextBox)(frm, "txtPV0").Text)
        Assert.Equal("50.0", Field(Of TextBox)(frm, "txtSP0").Text)
        Assert.Equal("10.0", Field(Of TextBox)(frm, "txtOU0").Text)
        Finish()
    End Sub

    <Fact>
    Public Sub UserEventIsLoggedAndMarkedOnTheGraph()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")

        WithDialog("frmEnterEv", Sub(dlg)
                                     CType(dlg, frmEnterEv).EventDescription = "Feed added " & msTag
                                     ClickButton(dlg, "OK")
                                 End Sub, Sub() Field(Of Button)(frm, "btnEvent").PerformClick())

        Dim arl As New ArrayList
        moDB.GetDb(arl, msBatch, "UserDefinedEventLog")
        Dim oEv As UserDefinedEventLog = Assert.Single(arl.Cast(Of UserDefinedEventLog))
        Assert.Equal("Feed added " & msTag, oEv.Comments)
        Assert.Equal("Feed added " & msTag, MarkerText(frm, CInt((oEv.TimeStamp - mdStart).TotalSeconds)))
        Finish()
    End Sub

    <Fact>
    Public Sub AlarmLogRowsAreMarkedOnTheGraph()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        Assert.Equal("", MarkerText(frm, 1200))

        moDB.AddDb(New AlarmLog With {.LoopID = miTemp, .Type = "High", .Activity = "Generated", .Datetime = mdStart.AddMinutes(20), .Value = 20}, msBatch, "AlarmLog")
        moMain.AlarmsLogged(msBatch)
        Assert.Equal("Alarm: Temp - High", MarkerText(frm, 1200))
        Finish()
    End Sub

    <Fact>
    Public Sub DoubleClickOnPVTogglesTheSPAndOutputRows()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")

        Raise(Field(Of TextBox)(frm, "txtPV0"), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal("False", Settings(frm).Param)
        Assert.False(Field(Of TextBox)(frm, "txtSP0").Visible)
        Raise(Field(Of TextBox)(frm, "txtPV0"), "OnDoubleClick", EventArgs.Empty)
        Assert.Equal("True", Settings(frm).Param)
        Assert.True(Field(Of TextBox)(frm, "txtOU0").Visible)
        Finish()
    End Sub

    <Fact>
    Public Sub CopyPutsTheGraphOnTheClipboardAndPrintGoesToThePrinter()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")

        Clipboard.SetText("nothing yet")
        Field(Of Button)(frm, "btnCopy").PerformClick()
        ' Mono offers the image to other programs (PIXMAP) but cannot read it back itself.
        Assert.True(Clipboard.ContainsImage)
        Assert.Equal(frm.ClientSize.Width, Field(Of Bitmap)(frm, "memImage").Width)

        Dim sOut As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim dBefore As Date = Now.AddSeconds(-1)
        WithDialog("DialogForm", Sub(dlg) ClickButton(dlg, "OK"), Sub() Field(Of Button)(frm, "btnPrint").PerformClick())
        Dim sPdf As String = Nothing
        For i As Integer = 1 To 100
            sPdf = Directory.GetFiles(sOut, "*.pdf").FirstOrDefault(Function(f) File.GetLastWriteTime(f) > dBefore)
            If sPdf IsNot Nothing Then Exit For
            Wait(100)
        Next
        Assert.NotNull(sPdf)
        Finish()
    End Sub

    <Fact>
    Public Sub NewViewClosedUnderANameReopensFromTheMainWindow()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        Dim iID As Integer = frm.TrendID

        WithDialog("frmRenameView", Sub(dlg)
                                        dlg.Controls.OfType(Of TextBox).Single.Text = "Reactor " & msTag
                                        ClickButton(dlg, "OK")
                                    End Sub, Sub() frm.Close())
        Assert.Empty(moMain.MdiChildren)
        Assert.Equal("Reactor " & msTag, moMain.TrendViews()(iID))

        Assert.Equal("", moMain.OpenTrend(iID))
        Dim frm2 As frmTrend = moMain.MdiChildren.OfType(Of frmTrend).Single
        Wait(1500)
        Assert.Contains("Reactor " & msTag, frm2.Text)
        Assert.Equal("Temp", Field(Of Button)(frm2, "btnLp0").Text)
        Finish()
    End Sub

    <Fact>
    Public Sub DecimalHoursTimeModeIsKeptWhenTheViewReopens()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        Dim iID As Integer = frm.TrendID
        Field(Of ComboBox)(frm, "cmbTmMode").SelectedIndex = 1
        Raise(Field(Of ComboBox)(frm, "cmbTmMode"), "OnDropDownClosed", EventArgs.Empty)
        Assert.Equal(1.0!, Settings(frm).DisplayLow)

        WithDialog("frmRenameView", Sub(dlg) ClickButton(dlg, "OK"), Sub() frm.Close())
        Assert.Equal("", moMain.OpenTrend(iID))
        Dim frm2 As frmTrend = moMain.MdiChildren.OfType(Of frmTrend).Single
        Wait(1500)
        Assert.Equal("Dec Hrs", Field(Of ComboBox)(frm2, "cmbTmMode").Text)
        Finish()
    End Sub

    <Fact>
    Public Sub RunningBatchGraphGrowsAndTextBoxesFollowTheStatusTable()
        Dim frm As frmTrend = NewView()
        AssignLoop(frm, 0, "Temp")
        Dim dtStat As DataTable = Field(Of DataTable)(frm, "moStatus")
        Dim oRow As DataRow = dtStat.NewRow
        oRow("LoopID") = miTemp
        oRow("PV") = 42.5
        oRow("SP") = 50
        oRow("Output") = 12
        dtStat.Rows.Add(oRow)

        Wait(2500)
        Assert.Equal("42.5", Field(Of TextBox)(frm, "txtPV0").Text)
        Assert.Equal("12.0", Field(Of TextBox)(frm, "txtOU0").Text)
        ' Every tenth second the live value is drawn at the current time.
        Wait(9000)
        Assert.InRange(Field(Of Integer())(frm, "miLastX")(0), GraphX(frm, 3590), GraphX(frm, 3700))
        Finish()
    End Sub

End Class

Imports System.Reflection
Imports System.Windows.Forms
Imports DbSetup
Imports SynopticView
Imports TrendView
Imports ProgramView

' 005's synoptic view as the main window opens it, driven under Xvfb through the form's own
' controls and handlers. Each test makes its own recipe (names with "Syn" and a fresh tag).
Public Class SynopticViewTests
    Implements IDisposable
    Private ReadOnly msTag As String = "Syn" & Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "SynopticViewTests.log", "Test log "))
    Private moMain As QuavovexMdiParent.frmMain

    ' The main window closes after each test, the batch it has open ended (so no later main window
    ' starts a logger for it); a new view still open keeps its name (Cancel in frmRenameView).
    Public Sub Dispose() Implements IDisposable.Dispose
        If moMain Is Nothing Then Exit Sub
        moMain.StopBatch()
        WithDialogs(Sub() moMain.Close(), Sub(f) f.Close())
        moMain.Dispose()
    End Sub

    ' The main window with a new recipe (one loop "Temperature") open, and a new view of it.
    Private Function NewView() As frmSynoptic
        moMain = New QuavovexMdiParent.frmMain
        moMain.Show()
        Assert.Equal("", moMain.NewRecipe("R" & msTag))
        Dim oLoop As New Loops With {.AliasName = "Temperature", .RecipeID = moMain.FindRecipe("R" & msTag).RecipeID}
        moDB.AddDb(oLoop, "RecipeDatabase", "Loops")
        Assert.Equal("", moMain.NewSynoptic())
        Return Opened()
    End Function

    ' The view the main window opened last, after its first timer tick has read table Synoptic.
    Private Function Opened() As frmSynoptic
        Dim frm As frmSynoptic = moMain.MdiChildren.OfType(Of frmSynoptic).Last
        Pump(800)
        Return frm
    End Function

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim t As Date = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' A control or member of the form (its fields are Friend or Private).
    Private Shared Function Field(Of T)(ByVal obj As Object, ByVal Name As String) As T
        Dim flags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p = obj.GetType.GetProperty(Name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(obj), T)
        Return CType(obj.GetType.GetField(Name, flags).GetValue(obj), T)
    End Function

    Private Shared Sub Invoke(ByVal obj As Object, ByVal Name As String, ByVal ParamArray Args() As Object)
        Dim m = obj.GetType.GetMethods(BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).First(Function(x) x.Name = Name And x.GetParameters.Length = Args.Length)
        m.Invoke(obj, Args)
    End Sub

    Private Shared Function Mouse(ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left) As MouseEventArgs
        Return New MouseEventArgs(Button, 1, X, Y, 0)
    End Function

    Private Shared Sub Click(ByVal frm As Form, ByVal Name As String)
        Field(Of ToolStripItem)(frm, Name).PerformClick()
    End Sub

    ' A press and release on the form's canvas, as a click there.
    Private Shared Sub ClickAt(ByVal frm As frmSynoptic, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        frm.MouseDownHandler(Mouse(X, Y, Button))
        frm.MouseUpHandler(Mouse(X, Y, Button))
    End Sub

    ' A tool button, then a drag on the canvas: a new element.
    Private Shared Function Place(ByVal frm As frmSynoptic, ByVal Button As String, ByVal X As Integer, ByVal Y As Integer) As SynElement
        Click(frm, Button)
        ClickAt(frm, X, Y)
        Return Elements(frm).Last
    End Function

    Private Shared Function Elements(ByVal frm As frmSynoptic) As List(Of SynElement)
        Return Field(Of IEnumerable)(frm, "colSynCtrl").Cast(Of SynElement).ToList
    End Function

    Private Shared Function Lines(ByVal frm As frmSynoptic) As List(Of clsLine)
        Return Field(Of IEnumerable)(frm, "colLines").Cast(Of clsLine).ToList
    End Function

    ' The rows of the view in table Synoptic of the recipe database.
    Private Function Rows(ByVal frm As frmSynoptic) As List(Of Synoptic)
        Dim arl As New ArrayList
        moDB.GetDb(arl, moMain.FindRecipe("R" & msTag).RecipeID, "RecipeDatabase", "Synoptic")
        Dim id As Integer = Field(Of Integer)(frm, "miSynopticID")
        Return arl.Cast(Of Synoptic).Where(Function(r) r.SynopticID = id And r.Element <> "View").ToList
    End Function

    ' Runs Action while a timer hands each new window of this thread (message box, dialog) to OnForm.
    Private Shared Sub WithDialogs(ByVal Action As Action, ByVal OnForm As Action(Of Form))
        Dim handled As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.InvokeRequired OrElse Not f.Visible OrElse f.IsMdiChild OrElse TypeOf f Is QuavovexMdiParent.frmMain OrElse handled.Contains(f) Then Continue For
                                       handled.Add(f)
                                       OnForm(f)
                                   Next
                               End Sub
        timer.Start()
        Try
            Action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    ' Closes a new view, giving it Name in the rename dialog it shows.
    Private Shared Sub CloseAs(ByVal frm As frmSynoptic, ByVal Name As String)
        WithDialogs(Sub() frm.Close(),
                    Sub(f)
                        Dim dlg As frmRenameView = CType(f, frmRenameView)
                        dlg.Controls.OfType(Of TextBox).Single.Text = Name
                        dlg.AcceptButton.PerformClick()
                    End Sub)
    End Sub

    ' Sets the loop of the selected elements in the properties dialog (frmSetup).
    Private Shared Sub SetLoop(ByVal frm As frmSynoptic, ByVal LoopName As String)
        WithDialogs(Sub() Click(frm, "mnuProperties"),
                    Sub(f)
                        CType(f, frmSetup).LoopName = LoopName
                        Field(Of Button)(f, "btnOK").PerformClick()
                    End Sub)
    End Sub

    <Fact>
    Public Sub ElementsOfARunningBatchShowTheLoopValuesOfItsCurrentStatusTable()
        Dim frm As frmSynoptic = NewView()
        Dim el As SynElement = Place(frm, "btnLpStat", 50, 50)
        el.Selected = True
        SetLoop(frm, "Temperature")
        CloseAs(frm, "Live " & msTag)
        Assert.Equal("", moMain.NewBatch("B" & msTag, "R" & msTag))
        Assert.Equal("", moMain.OpenSynoptic("Live " & msTag))
        frm = moMain.MdiChildren.OfType(Of frmSynoptic).Last

        ' The batch data logger's part: the loop's row in the batch's current-status table.
        Dim stat As DataTable = Field(Of Dictionary(Of String, DataTable))(moMain, "moCurrStat")("B" & msTag)
        moMain.BatchLogger("B" & msTag)
        For Each drOld As DataRow In stat.Select("LoopID = " & el.LoopID)
            stat.Rows.Remove(drOld)
        Next
        Dim oRow As DataRow = stat.NewRow
        oRow("LoopID") = el.LoopID
        oRow("PV") = 37.2!
        oRow("SP") = 37.0!
        oRow("Output") = 12.5!
        oRow("Mode") = "Auto"
        oRow("Units") = "C"
        stat.Rows.Add(oRow)
        Pump(2500)

        el = Elements(frm).Single
        Assert.Equal({"Temperature", "37.2", "37", "12.5", "Auto"}, {el.LpName, CStr(el.PV), CStr(el.SP), CStr(el.OU), el.Mode})
        Assert.Equal("Batch: B" & msTag & " - Live " & msTag, frm.Text)
        Assert.StartsWith("EFT:  0:00:0", Field(Of ToolStripStatusLabel)(frm, "lblEFT").Text)
    End Sub

    <Fact>
    Public Sub ElementsOfEachKindArePlacedAndSaved()
        Dim frm As frmSynoptic = NewView()
        Dim buttons() As String = {"btnLpStat", "btnBarG", "btnPicture", "btnLabel", "btnTag", "btnVessel", "btnPump", "btnFilter", "btnValve", "btnFlowCtrl", "btnAddBtl"}
        For i As Integer = 0 To buttons.Length - 1
            Place(frm, buttons(i), 20 + 70 * i, 60)
        Next
        Assert.Equal({"BarGauge", "LoopStatus", "SynAddBtl", "SynFilter", "SynFlCtrl", "SynLabel", "SynPump", "SynTag", "SynValve", "SynVessel", "UserPic"},
                     Rows(frm).Select(Function(r) r.Element).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray)
        Assert.All(Rows(frm), Sub(r) Assert.Equal(60, r.Y1))
        Assert.Equal("Recipe: R" & msTag & " - Synoptic View 1", frm.Text)
    End Sub
    <Fact>
    Public Sub LineIsDrawnAndItsColourWidthAndEndStyleChanged()
        Dim frm As frmSynoptic = NewView()
        Click(frm, "btnLine")
        frm.MouseDownHandler(Mouse(100, 100))
        frm.MouseMoveHandler(Mouse(300, 200))
        frm.MouseUpHandler(Mouse(300, 200))
        ClickAt(frm, 500, 400)                 ' a click without a drag leaves line mode
        Dim oRow As Synoptic = Assert.Single(Rows(frm))
        Assert.Equal({"Line", "100", "100", "300", "200", "1", "0", "Black"}, {oRow.Element, CStr(oRow.X1), CStr(oRow.Y1), CStr(oRow.X2), CStr(oRow.Y2), oRow.Param, oRow.Format, oRow.Color})

        ClickAt(frm, 150, 101, MouseButtons.Right)   ' near its first segment: selected, line menu
        Assert.True(Lines(frm).Single.Selected)
        Click(frm, "mnuLineRed")
        Click(frm, "mnuWidth3")
        Click(frm, "mnuStyleArrow")
        oRow = Assert.Single(Rows(frm))
        Assert.Equal({"3", "1", "Red"}, {oRow.Param, oRow.Format, oRow.Color})
        Field(Of ContextMenuStrip)(frm, "mnuLinePopup").Close()
    End Sub

    <Fact>
    Public Sub ElementIsSelectedMovedAndResized()
        Dim frm As frmSynoptic = NewView()
        Dim el As SynElement = Place(frm, "btnTag", 50, 50)
        ' Pressed, dragged by (30, 20) and released on the element itself.
        Invoke(el, "OnMouseDown", Mouse(5, 5))
        Invoke(el, "OnMouseMove", Mouse(35, 25))
        Invoke(el, "OnMouseUp", Mouse(5, 5))
        Assert.True(el.Selected)
        Dim oRow As Synoptic = Assert.Single(Rows(frm))
        Assert.Equal({80, 70}, {oRow.X1, oRow.Y1})
        ' Its bottom right handle dragged by (40, 12).
        Dim h As Control = el.Sizers(7)
        Assert.True(h.Visible)
        el.Sizers.MouseDownHandler(h, Mouse(2, 2))
        el.Sizers.MouseMoveHandler(h, Mouse(40, 12))
        el.Sizers.MouseUpHandler(h, Mouse(40, 12))
        oRow = Assert.Single(Rows(frm))
        Assert.Equal({80, 70, 120, 30}, {oRow.X1, oRow.Y1, oRow.X2, oRow.Y2})

        ' A line's end handle dragged by (20, 10) moves that end.
        Click(frm, "btnLine")
        frm.MouseDownHandler(Mouse(300, 300))
        frm.MouseMoveHandler(Mouse(400, 350))
        frm.MouseUpHandler(Mouse(400, 350))
        ClickAt(frm, 600, 500)
        ClickAt(frm, 320, 300)
        Dim sizers As clsSizerControl = Field(Of clsSizerControl)(Lines(frm).Single, "moSizer")
        Assert.True(sizers(7).Visible)
        sizers.MouseDownHandler(sizers(7), Mouse(2, 2))
        sizers.MouseMoveHandler(sizers(7), Mouse(20, 10))
        sizers.MouseUpHandler(sizers(7), Mouse(20, 10))
        oRow = Rows(frm).Single(Function(r) r.Element = "Line")
        Assert.Equal({300, 300, 420, 360}, {oRow.X1, oRow.Y1, oRow.X2, oRow.Y2})
    End Sub

    <Fact>
    Public Sub PictureElementIsPressedAtTheLastColumnOfItsPicture()
        Dim frm As frmSynoptic = NewView()
        ' A vessel's 32 px picture stretched over 180 px: its last column is background, so the
        ' press goes on to the form.
        Dim el As SynElement = Place(frm, "btnVessel", 300, 50)
        Invoke(el, "OnMouseDown", Mouse(el.Width - 1, 5))
        Invoke(el, "OnMouseUp", Mouse(el.Width - 1, 5))
    End Sub

    <Fact>
    Public Sub FlowControllerWithALoopIsShrunkAndStillPaints()
        Dim frm As frmSynoptic = NewView()
        Dim el As SynElement = Place(frm, "btnFlowCtrl", 50, 50)
        el.Selected = True
        SetLoop(frm, "Temperature")
        ' Its bottom handle dragged up to leave it 25 px high; it paints its loop strip.
        el.Sizers.MouseDownHandler(el.Sizers(7), Mouse(2, 2))
        el.Sizers.MouseMoveHandler(el.Sizers(7), Mouse(0, 25 - el.Height))
        el.Sizers.MouseUpHandler(el.Sizers(7), Mouse(0, 0))
        Assert.Equal(25, el.Height)
        Using bmp As New Drawing.Bitmap(el.Width, el.Height), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
            Invoke(el, "OnPaint", New PaintEventArgs(g, el.ClientRectangle))
        End Using
    End Sub

    <Fact>
    Public Sub PropertiesDialogSetsTheElementsLoopParameterAndColour()
        Dim frm As frmSynoptic = NewView()
        Dim el As SynElement = Place(frm, "btnTag", 50, 50)
        el.Selected = True
        WithDialogs(Sub() Click(frm, "mnuProperties"),
                    Sub(f)
                        Dim dlg As frmSetup = CType(f, frmSetup)
                        dlg.LoopName = "Temperature"
                        dlg.Param = "SP"
                        dlg.Color = Drawing.Color.Teal
                        dlg.Format = "0.00"
                        Field(Of Button)(dlg, "btnOK").PerformClick()
                    End Sub)
        Dim oRow As Synoptic = Assert.Single(Rows(frm))
        Assert.Equal({"SP", "0.00", "Teal"}, {oRow.Param, oRow.Format, oRow.Color})
        Assert.Equal(CDec(el.LoopID), oRow.LoopID)
        Assert.Equal("Temperature", el.LpName)
    End Sub

    <Fact>
    Public Sub SelectedElementIsDeleted()
        Dim frm As frmSynoptic = NewView()
        Dim el As SynElement = Place(frm, "btnPump", 50, 50)
        Place(frm, "btnValve", 200, 50)
        el.Selected = True
        Click(frm, "mnuDeleteCtrl")
        Assert.Equal("SynValve", Assert.Single(Rows(frm)).Element)
        Assert.DoesNotContain(el, frm.Controls.Cast(Of Control))
    End Sub

    <Fact>
    Public Sub CopiedElementsAndLinePasteAsNewRows()
        Dim frm As frmSynoptic = NewView()
        Dim el As SynElement = Place(frm, "btnVessel", 50, 50)
        Click(frm, "btnLine")
        frm.MouseDownHandler(Mouse(300, 100))
        frm.MouseMoveHandler(Mouse(400, 100))
        frm.MouseUpHandler(Mouse(400, 100))
        ClickAt(frm, 600, 400)
        Lines(frm).Single.Selected = True
        el.Selected = True
        Click(frm, "mnuCopy")
        Assert.StartsWith("NBS Synoptic Form|#SynVessel|", Clipboard.GetText)
        Click(frm, "btnPaste")
        Assert.Equal({"Line", "Line", "SynVessel", "SynVessel"}, Rows(frm).Select(Function(r) r.Element).OrderBy(Function(x) x).ToArray)
        Assert.Equal(4, Rows(frm).Select(Function(r) r.RecordID).Distinct.Count)
        Assert.Equal(2, Lines(frm).Count)
        ' A record with a blank field (here the parameter) keeps the fields after it.
        Clipboard.SetText("NBS Synoptic Form|#SynVessel|0||0.0|50|60|120|130|100|0|Black|#")
        Click(frm, "btnPaste")
        Assert.Equal(New Drawing.Rectangle(50, 60, 120, 130), Elements(frm).Last.Bounds)
    End Sub

    <Fact>
    Public Sub NewViewClosedUnderANameReopensFromTheMainWindowAsSaved()
        Dim frm As frmSynoptic = NewView()
        Place(frm, "btnFilter", 40, 80)
        Click(frm, "btnLine")
        frm.MouseDownHandler(Mouse(100, 300))
        frm.MouseMoveHandler(Mouse(250, 350))
        frm.MouseUpHandler(Mouse(250, 350))
        CloseAs(frm, "Feed " & msTag)
        Assert.Contains("Feed " & msTag, moMain.SynopticViews.Select(Function(v) v.SynopticViewName))

        Assert.Equal("", moMain.OpenSynoptic("Feed " & msTag))
        Dim frm2 As frmSynoptic = Opened()
        Assert.Equal("Recipe: R" & msTag & " - Feed " & msTag, frm2.Text)
        Dim el As SynElement = Elements(frm2).Single
        Assert.Equal({"SynFilter", "40", "80"}, {el.CtrlName, CStr(el.Left), CStr(el.Top)})
        Dim ln As clsLine = Lines(frm2).Single
        Assert.Equal({New Drawing.Point(100, 300), New Drawing.Point(250, 350)}, {ln.PStart, ln.PStop})
    End Sub
    ' Answers Mono's file dialog: the file name typed in, then its Open/Save button.
    Private Shared Sub AnswerFileDialog(ByVal f As Form, ByVal FileName As String)
        Dim controls = f.Controls.Cast(Of Control).ToList
        controls.OfType(Of ComboBox).Single(Function(c) c.Text = "" And c.GetType Is GetType(ComboBox)).Text = FileName
        controls.OfType(Of Button).Single(Function(b) b.Text = "Save" Or b.Text = "Open").PerformClick()
    End Sub

    <Fact>
    Public Sub TemplateSavedFromOneViewOpensInAnother()
        Dim frm As frmSynoptic = NewView()
        Place(frm, "btnPump", 40, 60)
        Place(frm, "btnTag", 140, 60)
        Click(frm, "btnLine")
        frm.MouseDownHandler(Mouse(100, 300))
        frm.MouseMoveHandler(Mouse(250, 300))
        frm.MouseUpHandler(Mouse(250, 300))
        Dim sFile As String = Path.Combine(Path.GetTempPath, msTag & ".stp")
        WithDialogs(Sub() Click(frm, "mnuSaveTmpAs"), Sub(f) AnswerFileDialog(f, sFile))
        Assert.StartsWith("NBS Synoptic Form|#SynPump|", File.ReadAllText(sFile))

        Assert.Equal("", moMain.NewSynoptic())
        Dim frm2 As frmSynoptic = Opened()
        Place(frm2, "btnValve", 300, 300)           ' replaced by the template's elements
        WithDialogs(Sub() Click(frm2, "mnuOpenTmp"), Sub(f) AnswerFileDialog(f, sFile))
        Assert.Equal({"Line", "SynPump", "SynTag"}, Rows(frm2).Select(Function(r) r.Element).OrderBy(Function(x) x).ToArray)
        Assert.Equal({40, 60}, {Elements(frm2).First.Left, Elements(frm2).First.Top})
        Assert.Equal(3, Rows(frm).Count)
    End Sub

    <Fact>
    Public Sub ViewIsPrintedToThePdfPrinterAndCopiedAsAPicture()
        Dim frm As frmSynoptic = NewView()
        Place(frm, "btnVessel", 40, 60)
        Dim sOut As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim tStart As Date = Now.AddSeconds(-1)
        WithDialogs(Sub() Field(Of Button)(frm, "btnPrint").PerformClick(),
                    Sub(f) f.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick())
        Dim t As Date = Now.AddSeconds(20)
        Do While Now < t AndAlso Not Directory.GetFiles(sOut, "*.pdf").Any(Function(p) File.GetLastWriteTime(p) > tStart And New FileInfo(p).Length > 1000)
            Threading.Thread.Sleep(200)
        Loop
        Assert.Contains(Directory.GetFiles(sOut, "*.pdf"), Function(p) File.GetLastWriteTime(p) > tStart)

        Clipboard.Clear()
        Assert.False(Clipboard.ContainsImage)
        Field(Of Button)(frm, "btnCopy").PerformClick()
        Assert.True(Clipboard.ContainsImage)
        ' The picture is the view between the tool strip and the status strip.
        Dim img As Drawing.Bitmap = Field(Of Drawing.Bitmap)(frm, "memImage")
        Assert.Equal(New Drawing.Size(frm.ClientSize.Width, frm.ClientSize.Height - Field(Of ToolStrip)(frm, "ToolStrip1").Height - Field(Of StatusStrip)(frm, "StatusStrip1").Height), img.Size)
    End Sub
    <Fact>
    Public Sub ViewOfARecipeInUseByABatchIsReadOnly()
        Dim frm As frmSynoptic = NewView()
        Place(frm, "btnPump", 40, 60)
        CloseAs(frm, "Used " & msTag)
        Assert.Equal("", moMain.NewBatch("B" & msTag, "R" & msTag))
        Assert.Equal("", moMain.OpenRecipe("R" & msTag))
        Assert.Equal("", moMain.OpenSynoptic("Used " & msTag))
        frm = Opened()
        Assert.EndsWith(" (ReadOnly)", frm.Text)
        Assert.False(Field(Of ToolStrip)(frm, "ToolStrip1").Enabled)
        Field(Of ToolStripButton)(frm, "btnValve").Checked = True
        Click(frm, "btnValve")
        ClickAt(frm, 200, 200)
        Assert.Equal("SynPump", Assert.Single(Rows(frm)).Element)
        Assert.Equal("", moMain.OpenBatch("B" & msTag))
    End Sub
End Class

Imports System.Reflection
Imports System.Windows.Forms
Imports DbSetup
Imports ProgramView

' The program views (007) as the main window opens them, worked with the mouse and keyboard events the
' form handles, against the SQL Server stand-in. Each test uses its own recipe.
Public Class ProgramViewTests
    Implements IDisposable
    Private ReadOnly msRecipe As String = "ProgramView_" & Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "ProgramViewTests.log", "Test log "))
    Private ReadOnly moMain As New QuavovexMdiParent.frmMain
    Private ReadOnly moMessages As New List(Of String)
    ' What the user does in the next dialog that opens (frmRenameView, frmTimepro, the script editor).
    Private moOnDialog As Action(Of Form)
    Private moRecipe As Recipe
    Private ReadOnly moTimer As New Timer With {.Interval = 100}

    Public Sub New()
        Assert.Equal("", moMain.StartUp())
        moMain.Show()
        Assert.Equal("", moMain.NewRecipe(msRecipe))
        moRecipe = moMain.FindRecipe(msRecipe)
        For Each sAlias As String In {"Temp", "pH"}
            Dim oLoop As New Loops With {.AliasName = sAlias, .LoopName = sAlias, .RecipeID = moRecipe.RecipeID, .InActive = False}
            moDB.AddDb(oLoop, "RecipeDatabase", "Loops")
        Next
        ' Message boxes are read and closed; other dialogs get moOnDialog.
        Dim handled As New HashSet(Of Form)
        AddHandler moTimer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If Not f.Visible OrElse Not f.Modal OrElse handled.Contains(f) Then Continue For
                                       handled.Add(f)
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           moMessages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.Close()
                                       ElseIf moOnDialog IsNot Nothing Then
                                           Dim act = moOnDialog
                                           moOnDialog = Nothing
                                           act(f)
                                       End If
                                   Next
                               End Sub
        moTimer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moTimer.Dispose()
        moMain.StopBatch()
        moMain.Dispose()
    End Sub

    Private Shared Sub Pump(ByVal ms As Integer)
        Dim t As Date = Now.AddMilliseconds(ms)
        Do While Now < t
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Member(ByVal obj As Object, ByVal Name As String) As Object
        Return obj.GetType().GetProperty(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

    Private Shared Sub Raise(ByVal ctl As Control, ByVal Method As String, ByVal Args As EventArgs)
        ctl.GetType().GetMethod(Method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {Args})
    End Sub

    ' An item picked from the drop-down list.
    Private Shared Sub Choose(ByVal ctl As ProgControl, ByVal Combo As String, ByVal Item As String)
        Dim cmb = Field(Of ComboBox)(ctl, Combo)
        Raise(cmb, "OnDropDownClosed", EventArgs.Empty)
        cmb.SelectedIndex = cmb.Items.IndexOf(Item)
    End Sub

    ' An item picked from the open drop-down list with the mouse, as its list box takes the click.
    Private Shared Sub ClickListItem(ByVal cmb As ComboBox, ByVal Item As String)
        cmb.DroppedDown = True
        Pump(100)
        Dim lst = CType(GetType(ComboBox).GetField("listbox_ctrl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(cmb), Control)
        Dim r = CType(lst.GetType().GetMethod("GetItemDisplayRectangle", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(lst, New Object() {cmb.Items.IndexOf(Item), 0}), Drawing.Rectangle)
        For Each sKind As String In {"Move", "Down", "Up"}
            Mouse(lst, sKind, r.X + 5, r.Y + r.Height \ 2)
        Next
        Pump(100)
    End Sub

    Private Shared Sub Mouse(ByVal ctl As Control, ByVal Kind As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Raise(ctl, "OnMouse" & Kind, New MouseEventArgs(Button, 1, X, Y, 0))
    End Sub

    Private Function NewView() As frmProgram
        Assert.Equal("", moMain.NewProgramView())
        Pump(800)
        Return moMain.MdiChildren.OfType(Of frmProgram).Last()
    End Function

    Private Function OpenView(ByVal Name As String) As frmProgram
        Dim iID = moMain.ProgramViews().Single(Function(kv) kv.Value = Name).Key
        Assert.Equal("", moMain.OpenProgramView(iID))
        Pump(800)
        Return moMain.MdiChildren.OfType(Of frmProgram).Single(Function(f) f.Tag = iID)
    End Function

    ' Closing a new view asks for its name.
    Private Sub CloseView(ByVal frm As frmProgram, Optional ByVal Name As String = Nothing)
        If Name IsNot Nothing Then moOnDialog = Sub(f)
                                                    f.Controls.OfType(Of TextBox).Single().Text = Name
                                                    f.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                                                End Sub
        frm.Close()
        Pump(200)
    End Sub

    Private Shared Sub ClickTool(ByVal frm As frmProgram, ByVal Name As String)
        frm.Controls.OfType(Of ToolStrip).SelectMany(Function(t) t.Items.OfType(Of ToolStripItem)).Single(Function(i) i.Name = Name).PerformClick()
    End Sub

    ' A toolbar button, then a drag on the canvas: the new block.
    Private Shared Function Place(ByVal frm As frmProgram, ByVal Button As String, ByVal X As Integer, ByVal Y As Integer) As ProgControl
        ClickTool(frm, Button)
        Mouse(frm, "Move", X, Y)
        Mouse(frm, "Down", X, Y)
        Mouse(frm, "Move", X + 60, Y + 40)
        Mouse(frm, "Up", X + 60, Y + 40)
        Return Blocks(frm).Last()
    End Function

    Private Shared Function Blocks(ByVal frm As frmProgram) As List(Of ProgControl)
        Return frm.Controls.OfType(Of ProgControl).ToList()
    End Function

    ' Link mode, press on an output and release on an input pin.
    Private Shared Sub Link(ByVal frm As frmProgram, ByVal From As ProgControl, ByVal [To] As ProgControl, ByVal Pin As Integer)
        If Not CType(Member(frm, "btnLink"), ToolStripButton).Checked Then ClickTool(frm, "btnLink")
        Mouse(frm, "Down", From.Left + CInt(From.OutX), From.Top + CInt(From.OutY))
        Mouse(frm, "Move", [To].Left + CInt([To](Pin)), [To].Top + CInt([To].InY(Pin)))
        Mouse(frm, "Up", [To].Left + CInt([To](Pin)), [To].Top + CInt([To].InY(Pin)))
    End Sub

    Private Function Rows() As List(Of Program)
        Dim arl As New ArrayList
        moDB.GetDb(arl, moRecipe.RecipeID, "RecipeDatabase", "Program")
        Return arl.Cast(Of Program).ToList()
    End Function


    Private Shared Function Popup(ByVal frm As frmProgram, ByVal Menu As String, ByVal Item As String) As ToolStripItem
        Return CType(Member(frm, Menu), ContextMenuStrip).Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = Item)
    End Function

    ' A right click on the block, then the popup's item.
    Private Shared Sub BlockMenu(ByVal frm As frmProgram, ByVal ctl As ProgControl, ByVal Item As String)
        Mouse(ctl, "Down", 5, 5, MouseButtons.Right)
        Mouse(ctl, "Up", 5, 5, MouseButtons.Right)
        Popup(frm, "mnuPBlkPopup", Item).PerformClick()
        Pump(100)
    End Sub

    ' A click on the block selects it; a click on the empty canvas deselects and saves it.
    Private Shared Sub [Select](ByVal ctl As ProgControl)
        Mouse(ctl, "Down", 5, 5)
        Mouse(ctl, "Up", 5, 5)
    End Sub

    Private Shared Sub ClickCanvas(ByVal frm As frmProgram)
        Mouse(frm, "Down", 700, 400)
        Mouse(frm, "Up", 700, 400)
    End Sub

    Private Shared Function Field(Of T As Control)(ByVal ctl As ProgControl, ByVal Name As String) As T
        Return CType(ctl.Controls.Find(Name, True).Single(), T)
    End Function

    Private Function LoopID(ByVal [Alias] As String) As Decimal
        Dim arl As New ArrayList
        moDB.GetDb(arl, moRecipe.RecipeID, "RecipeDatabase", "Loops")
        Return arl.Cast(Of Loops).Single(Function(l) l.AliasName = [Alias]).LoopID
    End Function

    Private Function Row(ByVal ctl As ProgControl) As Program
        Return Rows().Single(Function(r) r.RecordID = ctl.RecordID)
    End Function

    <Fact>
    Public Sub BlocksOfEveryKindArePlacedAndLinkedButNoCycle()
        Dim frm = NewView()
        Dim tools = frm.Controls.OfType(Of ToolStrip).SelectMany(Function(t) t.Items.OfType(Of ToolStripButton)) _
            .Where(Function(b) b.Tag IsNot Nothing AndAlso CStr(b.Tag) <> "Link").ToList()
        Assert.Equal(28, tools.Count)
        For i As Integer = 0 To tools.Count - 1
            Place(frm, tools(i).Name, 10 + (i Mod 7) * 110, 40 + (i \ 7) * 90)
        Next
        Assert.Equal(tools.Select(Function(b) CStr(b.Tag)).OrderBy(Function(x) x), Rows().Where(Function(r) r.Element <> "View").Select(Function(r) r.Element).OrderBy(Function(x) x))

        Dim inp = Blocks(frm).Single(Function(b) b.Element = "Input")
        Dim add = Blocks(frm).Single(Function(b) b.Element = "Add")
        Dim mult = Blocks(frm).Single(Function(b) b.Element = "Mult")
        Link(frm, inp, add, 0)
        Link(frm, add, mult, 0)
        Dim oLink = Rows().Single(Function(r) r.Element = "Link" And r.Input1 = add.RecordID)
        Assert.Equal(CInt(mult.RecordID), oLink.Input2)
        Assert.Equal(CInt(oLink.RecordID), Row(mult).Input1)
        Assert.Empty(moMessages)

        Link(frm, mult, add, 1)
        Assert.Equal({"This link cannot be added because it would complete a circular reference."}, moMessages)
        Assert.Equal(0, If(Row(add).Input2, 0))
        Assert.Equal(2, Rows().Where(Function(r) r.Element = "Link").Count)
    End Sub

    ' A link dropped on the empty canvas and then continued from its loose end still feeds the block.
    <Fact>
    Public Sub SetPtFedThroughAChainOfLinksHasItsInputs()
        Dim frm = NewView()
        Dim inp = Place(frm, "btnInp", 40, 60)
        Dim sp = Place(frm, "btnSP", 300, 60)
        ClickTool(frm, "btnSelect")
        [Select](inp)
        Field(Of ComboBox)(inp, "cmbA").Text = "5"
        [Select](sp)
        ClickListItem(Field(Of ComboBox)(sp, "cmbA"), "Temp")
        ClickCanvas(frm)
        ClickTool(frm, "btnLink")
        Mouse(frm, "Down", inp.Left + CInt(inp.OutX), inp.Top + CInt(inp.OutY))
        Mouse(frm, "Up", 200, 200)
        If Not CType(Member(frm, "btnLink"), ToolStripButton).Checked Then ClickTool(frm, "btnLink")
        Mouse(frm, "Down", 200, 200)
        Mouse(frm, "Up", sp.Left + CInt(sp(0)), sp.Top + CInt(sp.InY(0)))
        Assert.NotEqual(0, sp.InLink(0))
        Assert.True(sp.SyntaxOK)
        Assert.Empty(moMessages)
    End Sub

    ' A block placed with a plain click, after one dragged up and left, lands where it was clicked.
    <Fact>
    Public Sub BlockPlacedWithAClickAfterADragUpAndLeftLandsWhereClicked()
        Dim frm = NewView()
        ClickTool(frm, "btnAdd")
        Mouse(frm, "Move", 300, 200)
        Mouse(frm, "Down", 300, 200)
        Mouse(frm, "Move", 240, 160)
        Mouse(frm, "Up", 240, 160)
        ClickTool(frm, "btnAdd")
        Mouse(frm, "Move", 400, 300)
        Mouse(frm, "Down", 400, 300)
        Mouse(frm, "Up", 400, 300)
        Dim r = Row(Blocks(frm).Last())
        Assert.Equal({400, 300}, {r.X1, r.Y1})
    End Sub

    <Fact>
    Public Sub BlockFieldsEditedInPlaceAreSaved()
        Dim frm = NewView()
        Dim inp = Place(frm, "btnInp", 20, 60)
        Dim ctlIf = Place(frm, "btnIf", 140, 60)
        Dim lim = Place(frm, "btnLimit", 260, 60)
        Dim pwm = Place(frm, "btnPWM", 380, 60)
        Dim tot = Place(frm, "btnTotal", 500, 60)

        ' Input: loop Temp, its setpoint.
        [Select](inp)
        Choose(inp, "cmbA", "Temp")
        Field(Of NumericUpDown)(inp, "spinA").Value = 1
        ' If: constant 5 >= output of pH.
        [Select](ctlIf)
        Field(Of ComboBox)(ctlIf, "cmbA").Text = "5"
        Field(Of ComboBox)(ctlIf, "cmbB").Text = ">="
        Choose(ctlIf, "cmbC", "pH")
        Field(Of NumericUpDown)(ctlIf, "spinB").Value = 2
        ' Limit: a high under the low is refused, then 10 over 2.
        [Select](lim)
        Field(Of TextBox)(lim, "txtA").Text = "10"
        Field(Of TextBox)(lim, "txtB").Text = "20"
        Raise(Field(Of TextBox)(lim, "txtB"), "OnLostFocus", EventArgs.Empty)
        Assert.Equal({"The high limit must be greater than the low limit."}, moMessages)
        Assert.Equal("", Field(Of TextBox)(lim, "txtB").Text)
        Field(Of TextBox)(lim, "txtB").Text = "2"
        [Select](pwm)
        Field(Of TextBox)(pwm, "txtA").Text = "5"
        Field(Of TextBox)(pwm, "txtB").Text = "2"
        [Select](tot)
        Field(Of TextBox)(tot, "txtA").Text = "0.5"
        ClickCanvas(frm)

        Dim r = Row(inp)
        Assert.Equal(New Object() {LoopID("Temp"), "SP"}, New Object() {r.LoopID1, r.Param1})
        r = Row(ctlIf)
        Assert.Equal(New Object() {Nothing, "5", ">=", LoopID("pH"), "Output"}, New Object() {r.LoopID1, r.Param1, r.ProgramText, r.LoopID2, r.Param2})
        Assert.Equal({"10", "2"}, {Row(lim).Param1, Row(lim).Param2})
        Assert.Equal({"5", "2"}, {Row(pwm).Param1, Row(pwm).Param2})
        Assert.Equal("0.5", Row(tot).Param1)
    End Sub

    ' A SetPt block's loop picked from its list with the mouse is saved, and the batch made from the
    ' recipe writes the block's input to the controller's setpoint (a new value each run, as the
    ' controller keeps its setpoints).
    <Fact>
    Public Sub SetPtLoopPickedFromTheListIsSavedAndTheBatchWritesIt()
        OpcServerTests.RunServerExe(Path.Combine(SelLoopsServers.BinDir, "NBSMODBUS.exe"), "/RegServer")
        moDB.AddDb(New Equipment With {.EquipmentName = "MOD_1", .OPCServerName = "QUAVOVEX.NBSMODBUS", .Description = "NBS Controller", .RecipeID = moRecipe.RecipeID}, "RecipeDatabase", "Equipment")
        Dim arl As New ArrayList
        moDB.GetDb(arl, moRecipe.RecipeID, "RecipeDatabase", "Equipment")
        moDB.AddDb(New Loops With {.AliasName = "DO1", .LoopName = "DO", .RecipeID = moRecipe.RecipeID, .InActive = False, .EquipmentID = arl.Cast(Of Equipment).Single.EquipmentID,
                   .OPCServerTagPV = "MOD_1.DO.PV", .OPCServerTagSP = "MOD_1.DO.SP", .OPCServerTagOUT = "MOD_1.DO.OU", .OPCServerTagMODE = "MOD_1.DO.Mode", .OPCServerTagUNITS = "MOD_1.DO.Units"}, "RecipeDatabase", "Loops")
        Dim fSP As Single = New Random().Next(20, 80) + 0.5F
        Dim frm = NewView()
        Dim inp = Place(frm, "btnInp", 40, 60)
        Dim ctlSP = Place(frm, "btnSP", 240, 60)
        Link(frm, inp, ctlSP, 0)
        ClickTool(frm, "btnSelect")
        [Select](inp)
        Field(Of ComboBox)(inp, "cmbA").Text = fSP.ToString(Globalization.CultureInfo.InvariantCulture)
        [Select](ctlSP)
        ClickListItem(Field(Of ComboBox)(ctlSP, "cmbA"), "DO1")
        ClickCanvas(frm)
        Assert.Equal(LoopID("DO1"), Row(ctlSP).LoopID1)
        BlockMenu(frm, ctlSP, "Run")
        CloseView(frm, "Dosing")

        Dim sBatch = "B" & msRecipe
        Assert.Equal("", moMain.NewBatch(sBatch, msRecipe))
        arl = New ArrayList
        moDB.GetDb(arl, sBatch, "Loops")
        Dim iLoop As Decimal = arl.Cast(Of Loops).Single(Function(l) l.AliasName = "DO1").LoopID
        Dim dEnd As Date = Now.AddSeconds(60)
        Dim Written = Function() moMain.CurrentStatus(sBatch).Select("LoopID = " & iLoop).Any(Function(r) r("Quality") = "Good" AndAlso r("SP") = fSP)
        Do Until Written() OrElse Now > dEnd
            Pump(250)
        Loop
        Assert.True(Written())
        Assert.Equal("", moMain.StopBatch())
        Assert.Empty(moMessages)
    End Sub

    <Fact>
    Public Sub UserLoopBlockAddsALoopAndTheMainWindowHearsOfIt()
        Dim heard As New List(Of String)
        Dim frm = NewView()
        AddHandler frm.ParentNotify, Sub(o, e) heard.Add(e.Text)
        Dim usr = Place(frm, "btnUsr", 40, 60)
        [Select](usr)
        Field(Of TextBox)(usr, "txtA").Text = "Feed rate"
        ClickCanvas(frm)

        Assert.Equal(LoopID("Feed rate"), Row(usr).LoopID1)
        Assert.Equal({"Loops Table Changed"}, heard)
        Assert.Empty(moMessages)
    End Sub

    <Fact>
    Public Sub TimeProfileIsEditedInItsDialog()
        Dim frm = NewView()
        Dim tp = Place(frm, "btnTmPro", 40, 60)
        ' After the dialog's timer has ticked, the preview's axes span the profile (0:00 to 3:00,
        ' 0.0 to 5.0) and its line ends at 4, a fifth from the top. Read in the dialog, checked after it.
        Dim labels As New List(Of String()), lines As New List(Of List(Of Integer))
        Dim Preview = Sub(f As Form)
                          Pump(500)
                          labels.Add({"lblStEFT", "lblMidEFT", "lblEndEFT", "lblBotVal", "lblTopVal"}.Select(Function(n) f.Controls.Find(n, True).Single().Text).ToArray)
                          Dim pic = f.Controls.Find("picPre", True).Single()
                          Using bmp As New Drawing.Bitmap(pic.Width, pic.Height)
                              pic.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, pic.Width, pic.Height))
                              lines.Add(Enumerable.Range(0, pic.Height).Where(Function(y) bmp.GetPixel(pic.Width * 19 \ 20, y).ToArgb = Drawing.Color.Black.ToArgb).Select(Function(y) y - pic.Height \ 5).ToList())
                          End Using
                      End Sub
        moOnDialog = Sub(f)
                         Dim grid = f.Controls.Find("dgvProfile", True).OfType(Of DataGridView).Single()
                         grid.Rows.Add("0:00", "1", "Step")
                         grid.Rows.Add("2:30", "4", "Ramp")
                         For Each r As Integer In {0, 1, 2}
                             grid.CurrentCell = grid.Rows(r).Cells(0)
                         Next
                         Preview(f)
                         f.Controls.Find("OK_Button", True).OfType(Of Button).Single().PerformClick()
                     End Sub
        BlockMenu(frm, tp, "Edit")
        ' Each row is taken as the user leaves it; the grid's empty new row ends the text.
        Assert.Equal("TimeProfile" & vbTab & "0" & vbTab & "1" & vbTab & "Step" & vbCrLf & "2.5" & vbTab & "4" & vbTab & "Ramp" & vbCrLf & vbTab & vbTab & vbCrLf, Row(tp).ProgramText)
        ' Opened again, the saved profile is previewed the same way.
        moOnDialog = Sub(f)
                         Preview(f)
                         f.Controls.Find("Cancel_Button", True).OfType(Of Button).Single().PerformClick()
                     End Sub
        BlockMenu(frm, tp, "Edit")
        Assert.Equal(2, labels.Count)
        For i As Integer = 0 To 1
            Assert.Equal({"0:00", "1:30", "3:00", "0.0", "5.0"}, labels(i))
            Assert.NotEmpty(lines(i))
            Assert.All(lines(i), Sub(dy) Assert.InRange(dy, -5, 5))
        Next

        Assert.Empty(moMessages)
    End Sub

    <Fact>
    Public Sub LoopOutputRunsAndStops()
        Dim frm = NewView()
        Dim sp = Place(frm, "btnSP", 40, 60)
        BlockMenu(frm, sp, "Run")
        Assert.True(Row(sp).Active)
        BlockMenu(frm, sp, "Stop")
        Assert.False(Row(sp).Active)
    End Sub

    <Fact>
    Public Sub BlocksAreCopiedPastedAndDeleted()
        Dim frm = NewView()
        Dim inp = Place(frm, "btnInp", 40, 60)
        Dim add = Place(frm, "btnAdd", 200, 60)
        ClickTool(frm, "btnSelect")
        ' A click, a shift-click: both blocks are selected and copied.
        [Select](inp)
        Raise(add, "OnKeyDown", New KeyEventArgs(Keys.Shift Or Keys.ShiftKey))
        [Select](add)
        Raise(add, "OnKeyUp", New KeyEventArgs(Keys.ShiftKey))
        BlockMenu(frm, add, "Copy")
        ClickCanvas(frm)
        Mouse(frm, "Down", 300, 250, MouseButtons.Right)
        Mouse(frm, "Up", 300, 250, MouseButtons.Right)
        Popup(frm, "mnuFormPopup", "Paste").PerformClick()
        Pump(100)
        Assert.Equal(4, Rows().Where(Function(r) r.Element = "Input" Or r.Element = "Add").Count)

        [Select](add)
        BlockMenu(frm, add, "Delete")
        Assert.DoesNotContain(Rows(), Function(r) r.RecordID = add.RecordID)
        Assert.Empty(moMessages)
    End Sub

    <Fact>
    Public Sub ViewIsPrintedAndItsPictureCopied()
        Dim frm = NewView()
        Place(frm, "btnAdd", 40, 60)
        Dim outDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim before = If(Directory.Exists(outDir), Directory.GetFiles(outDir).Length, 0)
        moOnDialog = Sub(f) f.BeginInvoke(Sub() CType(f.AcceptButton, Button).PerformClick())
        CType(Member(frm, "btnPrint"), Button).PerformClick()
        Dim t = Now.AddSeconds(20)
        Do While Now < t AndAlso If(Directory.Exists(outDir), Directory.GetFiles(outDir).Length, 0) = before
            Pump(200)
        Loop
        Assert.True(Directory.GetFiles(outDir).Length > before, "no PDF in " & outDir)

        Clipboard.Clear()
        CType(Member(frm, "btnCopy"), Button).PerformClick()
        Assert.True(Clipboard.ContainsImage())
        ' Printing again leaves the copied picture usable.
        moOnDialog = Sub(f) f.BeginInvoke(Sub() CType(f.AcceptButton, Button).PerformClick())
        CType(Member(frm, "btnPrint"), Button).PerformClick()
        Assert.True(Clipboard.ContainsImage())
        Assert.Empty(moMessages)
    End Sub

    <Fact>
    Public Sub BatchOpensTheRecipesViewAndAUserLoopJoinsItsStatusTable()
        Dim frm = NewView()
        Place(frm, "btnAdd", 40, 60)
        CloseView(frm, "Dosing")
        Dim sBatch = "B" & msRecipe
        Assert.Equal("", moMain.NewBatch(sBatch, msRecipe))
        Dim status = CType(GetType(QuavovexMdiParent.frmMain).GetField("moCurrStat", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(moMain), Dictionary(Of String, DataTable))

        frm = OpenView("Dosing")
        Assert.Equal("Add", Assert.Single(Blocks(frm)).Element)
        Dim usr = Place(frm, "btnUsr", 200, 60)
        [Select](usr)
        Field(Of TextBox)(usr, "txtA").Text = "Antifoam"
        ClickCanvas(frm)

        Dim arl As New ArrayList
        moDB.GetDb(arl, sBatch, "Loops")
        Assert.Contains(arl.Cast(Of Loops), Function(l) l.AliasName = "Antifoam")
        Assert.Single(status(sBatch).Select("[Loop Name] = 'Antifoam'"))
        Assert.Empty(moMessages)
    End Sub

    <Fact>
    Public Sub NewViewClosedUnderANameReopensAsSavedAndAfterAMove()
        Dim frm = NewView()
        Dim inp = Place(frm, "btnInp", 100, 120)
        [Select](inp)
        Choose(inp, "cmbA", "Temp")
        ClickCanvas(frm)
        CloseView(frm, "Feed")
        ' A comment stored with the block survives its later saves.
        Dim r = Row(inp)
        r.Comments = "Feed pump"
        moDB.UpdateDb(r, "RecipeDatabase", "Program")
        ' The main window's menu lists the view under its name at once.
        Dim menu = CType(Member(moMain, "mnuPrograms"), ToolStripMenuItem)
        Assert.Contains("Feed", menu.DropDownItems.Cast(Of ToolStripItem).Select(Function(m) m.Text))

        frm = OpenView("Feed")
        inp = Assert.Single(Blocks(frm))
        Assert.Equal(New Object() {"Input", 100, 120}, New Object() {inp.Element, inp.XPos, inp.YPos})
        ' The loaded block with its loop is dragged 40 right and 30 down.
        Mouse(inp, "Down", 5, 5)
        Mouse(inp, "Move", 45, 35)
        Mouse(inp, "Up", 45, 35)
        CloseView(frm)

        frm = OpenView("Feed")
        inp = Assert.Single(Blocks(frm))
        Assert.Equal(New Object() {140, 150, LoopID("Temp")}, New Object() {inp.XPos, inp.YPos, inp.LoopID1})
        Assert.Equal("Feed pump", Row(inp).Comments)
        Assert.Empty(moMessages)
    End Sub

End Class

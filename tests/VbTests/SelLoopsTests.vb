Imports System.Reflection
Imports System.Windows.Forms
Imports DbSetup

' 008's Loops window as the main window opens it, against the SQL Server and OPC stand-ins
' (stubs/start). Each test makes its own recipe or batch, named after SelLoops. In the controllers'
' collection, since the OPC servers use the simulated controllers' ports.
<Collection("Simulated controllers")>
Public Class SelLoopsTests
    Implements IClassFixture(Of SelLoopsServers)

    Private ReadOnly msTag As String = "SelLoops" & Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "SelLoopsTests.log", "Test log "))
    Private ReadOnly moNotes As New List(Of String)

    ' The program here is the SDK's test host: NBSServerList.txt goes beside it, as it ships beside a program.
    Public Sub New(ByVal Servers As SelLoopsServers)
        Dim src As String = Path.Combine(SelLoopsServers.BinDir, "NBSServerList.txt")
        Dim dst As String = Path.Combine(Application.StartupPath, "NBSServerList.txt")
        If Not File.Exists(dst) OrElse File.ReadAllText(dst) <> File.ReadAllText(src) Then File.Copy(src, dst, True)
    End Sub

    ' The main window with a new recipe (or, from it, a running batch) open.
    Private Function StartMain(ByVal Batch As Boolean) As QuavovexMdiParent.frmMain
        Dim frm As New QuavovexMdiParent.frmMain
        Assert.Equal("", frm.StartUp())
        Assert.Equal("", frm.NewRecipe("R" & msTag))
        If Batch Then Assert.Equal("", frm.NewBatch("B" & msTag, "R" & msTag))
        frm.Show()
        Return frm
    End Function

    ' Opens the Loops window from the main window and waits for its first browse and grid fill.
    Private Function OpenLoops(ByVal frm As QuavovexMdiParent.frmMain) As SelLoops.frmSelLoops
        Assert.Equal("", frm.ShowLoops())
        Dim loops As SelLoops.frmSelLoops = frm.MdiChildren.OfType(Of SelLoops.frmSelLoops).Single()
        AddHandler loops.ParentNotify, Sub(s, e) moNotes.Add(e.Text & "|" & e.BatchName & "|" & e.X)
        WaitFor(Function() Grid(loops).DataSource IsNot Nothing And Find(Of TreeView)(loops, "tvOPC").Nodes.Count > 0)
        Return loops
    End Function

    Private Shared Function Find(Of T As Control)(ByVal frm As Form, ByVal Name As String) As T
        Return DirectCast(frm.Controls.Find(Name, True).Single(), T)
    End Function

    Private Shared Function Grid(ByVal frm As Form) As DataGridView
        Return Find(Of DataGridView)(frm, "dgvLoops")
    End Function

    ' Presses the mouse on a node of the tree, as the user does before a click, double-click or drag.
    Private Shared Sub Press(ByVal Node As TreeNode)
        Node.EnsureVisible()
        Dim pt As Drawing.Point = Node.Bounds.Location + New Drawing.Size(5, Node.Bounds.Height \ 2)
        GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Node.TreeView, {New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0)})
    End Sub

    Private Shared Sub Raise(ByVal Ctl As Control, ByVal Name As String, ByVal Args As EventArgs)
        GetType(Control).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl, {Args})
    End Sub

    ' Expands a server under Local Servers (or a machine of Network Servers, when Machine is given).
    Private Shared Function ExpandServer(ByVal loops As Form, ByVal ProgID As String, Optional ByVal Machine As String = Nothing) As TreeNode
        Dim tv = Find(Of TreeView)(loops, "tvOPC")
        Dim parent As TreeNode = tv.Nodes(0)
        If Machine IsNot Nothing Then
            parent = tv.Nodes(1).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = Machine)
            parent.Expand()
        End If
        Dim srv As TreeNode = parent.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = ProgID)
        Assert.Empty(WithDialogs(Sub() srv.Expand()))
        Return srv
    End Function

    Private Shared Function Child(ByVal Node As TreeNode, ByVal Text As String) As TreeNode
        Return Node.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = Text)
    End Function

    Private Shared Sub WaitFor(ByVal Cond As Func(Of Boolean), Optional ByVal Seconds As Integer = 30)
        Dim tEnd As Date = Now.AddSeconds(Seconds)
        Do Until Cond()
            If Now > tEnd Then Throw New TimeoutException("condition not met")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' Runs Action while a timer answers the modal windows it opens: each message box is read and
    ' answered with Answer ("Yes", "OK", ...), and OnForm is handed any other new window.
    Private Shared Function WithDialogs(ByVal Action As Action, Optional ByVal Answer As String = "OK",
                                        Optional ByVal OnForm As Action(Of Form) = Nothing) As List(Of String)
        Dim messages As New List(Of String)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.InvokeRequired OrElse Not f.Visible OrElse known.Contains(f) Then Continue For
                                       known.Add(f)
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = Answer).PerformClick()
                                       ElseIf OnForm IsNot Nothing Then
                                           OnForm(f)
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            Action()
        Finally
            timer.Dispose()
        End Try
        Return messages
    End Function

    ' An equipment row and one of its loops, as the Loops window writes them.
    Private Sub ArrangeLoop(ByVal DBName As String, ByVal RecipeID As Decimal)
        Dim db As String = If(RecipeID = 0, DBName, "RecipeDatabase")
        Dim oEq As New Equipment With {.EquipmentName = "Ctl_1", .OPCServerName = "Srv", .Description = "NBS Controller", .RecipeID = RecipeID}
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oEq, db, "Equipment").SqlError)
        Dim dt As New DataTable
        If RecipeID = 0 Then moDB.GetDb(dt, db, "Equipment") Else moDB.GetDb(RecipeID, dt, db, "Equipment")
        Dim oLoop As New Loops With {.LoopName = "Temp", .AliasName = "Temp_1", .EquipmentID = dt.Rows(0)("EquipmentID"), .RecipeID = RecipeID,
                                     .OPCServerTagPV = "Ctl_1.Temp.PV", .OPCServerTagSP = "Ctl_1.Temp.SP", .OPCServerTagOUT = "Ctl_1.Temp.OU",
                                     .OPCServerTagMODE = "Ctl_1.Temp.Mode", .OPCServerTagUNITS = "Ctl_1.Temp.Units"}
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oLoop, db, "Loops").SqlError)
    End Sub

    Private Function LoopRows(ByVal DBName As String, ByVal RecipeID As Decimal) As DataTable
        Dim dt As New DataTable
        If RecipeID = 0 Then moDB.GetDb(True, dt, DBName, "Loops") Else moDB.GetDb(RecipeID, dt, "RecipeDatabase", "Loops")
        Return dt
    End Function

    ' Types Text into a grid cell as the user does and leaves the cell; the window then handles what
    ' that queued, as it does before the user's next input.
    Private Shared Sub EditCell(ByVal dgv As DataGridView, ByVal Column As String, ByVal Text As String)
        dgv.CurrentCell = dgv.Rows(0).Cells(Column)
        dgv.BeginEdit(True)
        dgv.EditingControl.Text = Text
        dgv.EndEdit()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub TreeListsTheRegisteredServersWithTheirControllersAndLoops()
        Dim frm = StartMain(False)
        Dim loops = OpenLoops(frm)
        Dim tv = Find(Of TreeView)(loops, "tvOPC")
        Assert.Equal({"Local Servers", "Network Servers"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Dim servers = tv.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToList()
        Assert.Subset(servers.ToHashSet(), {"QUAVOVEX.NBSAFS", "QUAVOVEX.NBSMODBUS", "QUAVOVEX.BIOFLOPROAB"}.ToHashSet())
        Assert.Contains(Environment.MachineName, tv.Nodes(1).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))

        Dim srv = ExpandServer(loops, "QUAVOVEX.NBSAFS")
        Assert.Equal({"AFS_1", "AFS_2"}, srv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' The controllers' loops, without their items; a loop without a Shutdown item can not be shut down.
        Dim lps = Child(srv, "AFS_1").Nodes.Cast(Of TreeNode).ToList()
        Assert.Contains("Temp", lps.Select(Function(n) n.Text))
        Assert.All(lps, Sub(n)
                            Assert.Equal(0, n.Nodes.Count)
                            Assert.Equal("NoShutDn", n.Tag)
                        End Sub)
        frm.Close()
    End Sub

    ' On a machine with no OPC servers registered, the Loops and Assign Equipment windows still list the network's computers.
    <Fact>
    Public Sub WithoutLocalServersTheTreesListTheNetworkComputers()
        Dim registry As String = "/tmp/bioreactor-opc/servers"
        Directory.Move(registry, registry & ".away")
        Try
            Dim frm = StartMain(False)
            Dim loops = OpenLoops(frm)
            Dim computers = Function(f As Form) Find(Of TreeView)(f, "tvOPC").Nodes.Cast(Of TreeNode).Where(Function(n) n.Text = "Network Servers") _
                                .SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).Select(Function(n) n.Text).ToList()
            Assert.Contains(Environment.MachineName, computers(loops))
            Dim listed As IEnumerable(Of String) = Nothing
            WithDialogs(Sub() Find(Of Button)(loops, "btnAsEq").PerformClick(), OnForm:=Sub(f)
                                                                                           listed = computers(f)
                                                                                           f.Close()
                                                                                       End Sub)
            Assert.Contains(Environment.MachineName, listed)
            frm.Close()
        Finally
            Directory.Move(registry & ".away", registry)
        End Try
    End Sub

    ' A controller loop's Loops row, with its tag IDs, and its controller's Equipment row.
    Private Sub AssertNBSLoop(ByVal DBName As String, ByVal Ctrl As String, ByVal LoopName As String)
        Dim dtEq As New DataTable
        moDB.GetDb(dtEq, DBName, "Equipment")
        Dim drEq As DataRow = dtEq.Select("EquipmentName = '" & Ctrl & "'").Single()
        Assert.Equal("QUAVOVEX.NBSAFS", drEq("OPCServer"))
        Assert.Equal("NBS Controller", drEq("Description"))
        Dim drLp As DataRow = LoopRows(DBName, 0).Select("LoopName = '" & LoopName & "' And EquipmentID = " & drEq("EquipmentID").ToString).Single()
        Assert.Equal(LoopName & "_" & Ctrl.Split("_"c)(1), drLp("AliasName"))
        Dim tags = {"PV", "SP", "OUT", "MODE", "UNITS", "P", "I", "D", "DB", "CM", "Total", "SPL", "SPH"}.Select(Function(c) CStr(drLp("OPCServerTagID" & c)))
        Assert.Equal({"PV", "SP", "OU", "Mode", "Units", "PGain", "IGain", "DGain", "DeadBand", "CtrlMode", "Total", "SPLowLim", "SPHighLim"}.Select(Function(f) Ctrl & "." & LoopName & "." & f), tags)
    End Sub

    ' A loop added with the Add button, one by a double-click and a whole controller dragged onto the grid.
    <Fact>
    Public Sub AddedControllerLoopsAreWrittenWithTheirTagsAndEquipment()
        Dim frm = StartMain(True)
        Dim loops = OpenLoops(frm)
        Dim srv = ExpandServer(loops, "QUAVOVEX.NBSAFS")

        Press(Child(Child(srv, "AFS_1"), "Temp"))
        Find(Of Button)(loops, "btnAddNBS").PerformClick()
        AssertNBSLoop("B" & msTag, "AFS_1", "Temp")
        Assert.Equal({"Loops Table Changed|B" & msTag & "|0"}, moNotes)

        Press(Child(Child(srv, "AFS_1"), "pH"))
        Raise(Find(Of TreeView)(loops, "tvOPC"), "OnDoubleClick", EventArgs.Empty)
        AssertNBSLoop("B" & msTag, "AFS_1", "pH")

        Dim ctl = Child(srv, "AFS_2")
        Press(ctl)
        Raise(Grid(loops), "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.Text, ctl.FullPath), 0, 10, 10, DragDropEffects.Copy, DragDropEffects.Copy))
        For Each n As TreeNode In ctl.Nodes
            AssertNBSLoop("B" & msTag, "AFS_2", n.Text)
        Next
        Assert.Equal(2 + ctl.Nodes.Count, Grid(loops).Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))
        Assert.Equal(2 + ctl.Nodes.Count, CType(GetType(QuavovexMdiParent.frmMain).GetField("moCurrStat", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Dictionary(Of String, DataTable))("B" & msTag).Rows.Count)
        Assert.Equal("", frm.StopBatch())
        frm.Close()
    End Sub

    ' Drags a tree node onto a control, as the user does.
    Private Shared Sub DropOn(ByVal Target As Control, ByVal Node As TreeNode)
        Press(Node)
        Raise(Target, "OnDragDrop", New DragEventArgs(New DataObject(DataFormats.Text, Node.FullPath), 0, 5, 5, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    ' A server that is not one of the program's own (here one reached as a network server) gets its
    ' loops item by item: items dropped on the Loop Items boxes, a name, then Add.
    <Fact>
    Public Sub LoopOfDroppedItemsIsWrittenWithItsItemsAndEquipment()
        Dim frm = StartMain(False)
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        Dim loops = OpenLoops(frm)
        Dim sServer As String = Environment.MachineName & "\QUAVOVEX.NBSAFS"
        Dim lp = Child(Child(ExpandServer(loops, "QUAVOVEX.NBSAFS", Environment.MachineName), "AFS_1"), "Temp")
        Press(Child(lp, "PV"))
        Assert.True(Find(Of GroupBox)(loops, "GroupBox2").Visible)

        For Each box In {"txtPV|PV", "txtSP|SP", "txtOU|OU", "txtMD|Mode", "txtUN|Units"}
            DropOn(Find(Of TextBox)(loops, box.Split("|"c)(0)), Child(lp, box.Split("|"c)(1)))
        Next
        Assert.Equal("AFS_1.Temp.PV", Find(Of TextBox)(loops, "txtLpName").Text)
        ' An item of another server is refused.
        Dim other = ExpandServer(loops, "QUAVOVEX.NBSMODBUS", Environment.MachineName).FirstNode.FirstNode
        Assert.Equal({"All items of a loop must come from the server of its PV item."}, WithDialogs(Sub() DropOn(Find(Of TextBox)(loops, "txtSP"), Child(other, "SP"))))
        Assert.Equal("AFS_1.Temp.SP", Find(Of TextBox)(loops, "txtSP").Text)

        Find(Of TextBox)(loops, "txtLpName").Text = "Temperature 3P"
        Find(Of Button)(loops, "btnAddItems").PerformClick()
        Dim drLp As DataRow = LoopRows("", oRecipe.RecipeID).Rows.Cast(Of DataRow).Single()
        Assert.Equal("Temperature 3P", drLp("AliasName"))
        Assert.Equal({"PV", "SP", "OU", "Mode", "Units"}.Select(Function(f) "AFS_1.Temp." & f), {"PV", "SP", "OUT", "MODE", "UNITS"}.Select(Function(c) CStr(drLp("OPCServerTagID" & c))))
        Dim dtEq As New DataTable
        moDB.GetDb(oRecipe.RecipeID, dtEq, "RecipeDatabase", "Equipment")
        Assert.Equal(drLp("EquipmentID"), dtEq.Select("EquipmentName = 'AFS_1' And OPCServer = '" & sServer & "'").Single()("EquipmentID"))
        Assert.Equal({"Loops Table Changed|R" & msTag & "|0"}, moNotes)
        frm.Close()
    End Sub

    <Fact>
    Public Sub LoopOfDroppedItemsIsAddedUnderANameWithAnApostrophe()
        Dim frm = StartMain(False)
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        Dim loops = OpenLoops(frm)
        Dim lp = Child(Child(ExpandServer(loops, "QUAVOVEX.NBSAFS", Environment.MachineName), "AFS_1"), "Temp")
        DropOn(Find(Of TextBox)(loops, "txtPV"), Child(lp, "PV"))

        Find(Of TextBox)(loops, "txtLpName").Text = "Operator's temperature"
        Find(Of Button)(loops, "btnAddItems").PerformClick()
        Assert.Equal("Operator's temperature", LoopRows("", oRecipe.RecipeID).Rows.Cast(Of DataRow).Single()("AliasName"))
        frm.Close()
    End Sub

    ' A recipe's loops of controller AFS_1 are assigned to AFS_2 by a double-click on AFS_2 in the
    ' Assign Equipment window; closing it saves them.
    <Fact>
    Public Sub AssignEquipmentMovesARecipesLoopsToAnotherController()
        Dim frm = StartMain(False)
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        Dim loops = OpenLoops(frm)
        Press(Child(ExpandServer(loops, "QUAVOVEX.NBSAFS"), "AFS_1"))
        Find(Of Button)(loops, "btnAddNBS").PerformClick()
        Dim iCount As Integer = LoopRows("", oRecipe.RecipeID).Rows.Count
        Assert.NotEqual(0, iCount)

        Dim shown As Boolean
        WithDialogs(Sub() Find(Of Button)(loops, "btnAsEq").PerformClick(), OnForm:=Sub(f)
                                                                                       shown = TypeOf f Is SelLoops.frmAsgnEq
                                                                                       Press(Child(ExpandServer(f, "QUAVOVEX.NBSAFS"), "AFS_2"))
                                                                                       Raise(Find(Of TreeView)(f, "tvOPC"), "OnDoubleClick", EventArgs.Empty)
                                                                                       Find(Of Button)(f, "btnClose").PerformClick()
                                                                                   End Sub)
        Assert.True(shown)
        Dim dtEq As New DataTable
        moDB.GetDb(oRecipe.RecipeID, dtEq, "RecipeDatabase", "Equipment")
        Dim eq2 As Decimal = dtEq.Select("EquipmentName = 'AFS_2'").Single()("EquipmentID")
        Dim dt As DataTable = LoopRows("", oRecipe.RecipeID)
        Assert.Equal(iCount, dt.Rows.Count)
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r)
                                                 Assert.Equal(eq2, r("EquipmentID"))
                                                 Assert.Equal("AFS_2." & r("LoopName") & ".PV", r("OPCServerTagIDPV"))
                                                 Assert.Equal("AFS_2." & r("LoopName") & ".SPHighLim", r("OPCServerTagIDSPH"))
                                                 Assert.Equal(r("LoopName") & "_2", r("AliasName"))
                                             End Sub)
        frm.Close()
    End Sub

    <Fact>
    Public Sub EditedAliasAndSetpointAreStoredAndANonNumericSetpointIsRefused()
        Dim frm = StartMain(False)
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        ArrangeLoop("", oRecipe.RecipeID)
        Dim loops = OpenLoops(frm)
        Dim dgv = Grid(loops)
        Assert.Equal(1, dgv.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow))

        EditCell(dgv, "AliasName", "Reactor temperature")
        EditCell(Grid(loops), "InitialSetpoint", "37.5")
        Dim dt = LoopRows("", oRecipe.RecipeID)
        Assert.Equal("Reactor temperature", dt.Rows(0)("AliasName"))
        Assert.Equal(37.5!, CSng(dt.Rows(0)("InitialSetpoint")))
        Assert.Contains("Loops Table Edit|R" & msTag & "|0", moNotes)

        ' (Mono's grid raises no CellParsing, so the form's DataError handler refuses the text.)
        Dim messages = WithDialogs(Sub() EditCell(Grid(loops), "InitialSetpoint", "warm"))
        Assert.Contains("Initial Setpoint values must be numeric.", messages)
        Assert.True(Grid(loops).IsCurrentCellInEditMode)
        Grid(loops).CancelEdit()
        Assert.Equal(37.5!, CSng(LoopRows("", oRecipe.RecipeID).Rows(0)("InitialSetpoint")))
        frm.Close()
    End Sub

    ' Enter ends the edit of the last loop's InitialSetpoint, handed on as the message loop hands a key
    ' (the editing control's key processing): the loop is saved and the grid refreshed after the key.
    <Fact>
    Public Sub EnterAfterEditingTheLastLoopsSetpointSavesItAndRefreshesTheGrid()
        Dim frm = StartMain(False)
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        ArrangeLoop("", oRecipe.RecipeID)
        ArrangeLoop("", oRecipe.RecipeID)
        Dim loops = OpenLoops(frm)
        Dim dgv = Grid(loops), bound = dgv.DataSource
        Dim iLast As Integer = dgv.Rows.Cast(Of DataGridViewRow).Count(Function(r) Not r.IsNewRow) - 1
        Dim iLoop As Decimal = dgv.Item("LoopID", iLast).Value
        dgv.CurrentCell = dgv.Item("InitialSetpoint", iLast)
        dgv.BeginEdit(True)
        dgv.EditingControl.Text = "6.9"
        Dim msg = Message.Create(dgv.EditingControl.Handle, &H100, New IntPtr(Keys.Enter), IntPtr.Zero)
        Assert.True(dgv.EditingControl.PreProcessMessage(msg))
        WaitFor(Function() dgv.DataSource IsNot bound)
        Assert.Equal(6.9!, CSng(LoopRows("", oRecipe.RecipeID).Select("LoopID = " & iLoop)(0)("InitialSetpoint")))
        Assert.Equal("6.9", dgv.Rows.Cast(Of DataGridViewRow).Single(Function(r) Not r.IsNewRow AndAlso r.Cells("LoopID").Value = iLoop).Cells("InitialSetpoint").FormattedValue)

        Dim iFirst As Decimal = dgv.Item("LoopID", 0).Value
        EditCell(dgv, "InitialSetpoint", "5")
        Assert.Equal(5.0!, CSng(LoopRows("", oRecipe.RecipeID).Select("LoopID = " & iFirst)(0)("InitialSetpoint")))
        frm.Close()
    End Sub

    Private Function RemoveFirstLoop(ByVal loops As SelLoops.frmSelLoops) As List(Of String)
        Grid(loops).Rows(0).Selected = True
        Return WithDialogs(Sub() Find(Of Button)(loops, "btnRemove").PerformClick(), "Yes")
    End Function

    <Fact>
    Public Sub RemovedRecipeLoopIsDeleted()
        Dim frm = StartMain(False)
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        ArrangeLoop("", oRecipe.RecipeID)
        Dim loops = OpenLoops(frm)

        RemoveFirstLoop(loops)
        Assert.Equal(0, LoopRows("", oRecipe.RecipeID).Rows.Count)
        Assert.Equal({"Loops Table Changed|R" & msTag & "|0"}, moNotes)
        frm.Close()
    End Sub

    ' In a running batch the main window keeps the current-status table in step with the loops:
    ' an edited alias renames the loop's row, a removed (deactivated) loop loses it.
    <Fact>
    Public Sub BatchLoopEditsReachTheStatusTableAndARemovedLoopIsDeactivated()
        Dim frm = StartMain(True)
        ArrangeLoop("B" & msTag, 0)
        Dim dtStat As DataTable = CType(GetType(QuavovexMdiParent.frmMain).GetField("moCurrStat", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm), Dictionary(Of String, DataTable))("B" & msTag)
        Dim loops = OpenLoops(frm)

        EditCell(Grid(loops), "AliasName", "Reactor temperature")
        Dim drStat As DataRow = dtStat.Rows.Cast(Of DataRow).Single()
        Assert.Equal("Reactor temperature", drStat("Loop Name"))
        Assert.Equal("Bad", drStat("Quality"))

        Dim iLoopID As Decimal = LoopRows("B" & msTag, 0).Rows(0)("LoopID")
        RemoveFirstLoop(loops)
        Assert.True(CBool(LoopRows("B" & msTag, 0).Rows(0)("InActive")))
        Assert.Contains("Deactivate Loop|B" & msTag & "|" & iLoopID, moNotes)
        Assert.Equal(0, dtStat.Rows.Count)
        Assert.Equal("", frm.StopBatch())
        frm.Close()
    End Sub

    ' A running batch whose EFT table is empty: the window, which reads it every second, says so once.
    <Fact>
    Public Sub EmptyEFTTableOfARunningBatchIsReportedOnce()
        Dim frm = StartMain(True)
        Dim arl As New ArrayList
        moDB.GetDb(arl, "B" & msTag, "EFT")
        For Each oEFT As EFT In arl
            moDB.DeleteDb(oEFT, "B" & msTag, "EFT")
        Next
        Dim messages = WithDialogs(Sub()
                                       OpenLoops(frm)
                                       Dim tEnd As Date = Now.AddSeconds(4)
                                       WaitFor(Function() Now > tEnd)
                                   End Sub)
        Assert.Single(messages.Where(Function(m) m = "Error in ReadLastEFTTReset"))
        frm.StopBatch()
        frm.Close()
    End Sub

    <Fact>
    Public Sub CopyPutsThePictureOfTheWindowOnTheClipboard()
        Dim frm = StartMain(False)
        Dim loops = OpenLoops(frm)
        Clipboard.Clear()
        Find(Of Button)(loops, "btnCpy").PerformClick()
        Dim img As Drawing.Bitmap = ClipboardImage()
        Assert.Equal(New Drawing.Size(loops.ClientSize.Width, loops.ClientSize.Height - Find(Of StatusStrip)(loops, "StatusStrip1").Height), img.Size)
        frm.Close()
    End Sub

    ' The clipboard's image as another program reads it: xclip asks for the BITMAP target, which Mono
    ' answers with the serialized Bitmap (Mono's own GetImage does not read it back).
    Private Shared Function ClipboardImage() As Drawing.Bitmap
        Dim ms As New MemoryStream
        For i As Integer = 1 To 5               ' Mono refuses the first request for a new clipboard image
            Dim p = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard -t BITMAP -o") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            Dim copy = p.StandardOutput.BaseStream.CopyToAsync(ms)
            WaitFor(Function() p.HasExited And copy.IsCompleted, 10)   ' this process owns the clipboard and answers meanwhile
            If ms.Length > 0 Then Exit For
        Next
        ms.Position = 0
        Return DirectCast(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(ms), Drawing.Bitmap)
    End Function

    Private Shared Function PdfText(ByVal Pdf As String) As String
        Dim p = Process.Start(New ProcessStartInfo("pdftotext", """" & Pdf & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Text.Encoding.UTF8})
        ' The page's font sets "ff" (as in a tag like "dff057f8") as one ligature character.
        Return p.StandardOutput.ReadToEnd().Replace(ChrW(&HFB00), "ff")
    End Function

    ' Printed on the PDF printer of stubs/Printer, which writes the page into ~/PDF.
    <Fact>
    Public Sub PrintWritesThePictureOfTheWindowOnThePrinter()
        Dim frm = StartMain(False)
        Dim loops = OpenLoops(frm)
        Dim dir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Dim tStart As Date = Now.AddSeconds(-1)
        Dim dialog As String = ""
        WithDialogs(Sub() Find(Of Button)(loops, "btnPrt").PerformClick(), OnForm:=Sub(f)
                                                                                       dialog = f.GetType().Name
                                                                                       f.AcceptButton.PerformClick()
                                                                                   End Sub)
        Assert.NotEqual("", dialog)
        ' The page carries the window's title above its picture.
        WaitFor(Function() Directory.Exists(dir) AndAlso Directory.GetFiles(dir, "*.pdf").Any(Function(f) File.GetLastWriteTime(f) > tStart AndAlso PdfText(f).Contains(loops.Text)), 60)
        frm.Close()
    End Sub

    <Fact>
    Public Sub CloseTellsTheMainWindowWhichCanOpenTheLoopsAgain()
        Dim frm = StartMain(False)
        Dim loops = OpenLoops(frm)
        Find(Of Button)(loops, "btnCls").PerformClick()
        Assert.True(loops.IsDisposed)
        Assert.Equal({"Loops Closing|R" & msTag & "|0"}, moNotes)
        Assert.Equal("", frm.ShowLoops())
        Assert.NotSame(loops, frm.MdiChildren.OfType(Of SelLoops.frmSelLoops).Single())
        frm.Close()
    End Sub

End Class

' The OPC servers of bin/, registered as RegServer does, each with one client while the SelLoops
' tests run (a server that a test leaves ends 2 s later and would refuse the next test's window
' meanwhile); released when they are done.
Public Class SelLoopsServers
    Implements IDisposable
    Friend Shared ReadOnly BinDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))
    Private ReadOnly moServers As New List(Of OPCDA.NET.OpcServer)

    Public Sub New()
        For Each sExe In {"NBSAFS", "NBSMODBUS", "BIOFLOPROAB"}
            OpcServerTests.RunServerExe(Path.Combine(BinDir, sExe & ".exe"), "/RegServer")
            moServers.Add(New OPCDA.NET.OpcServer)
            Assert.Equal(0, moServers.Last.Connect("QUAVOVEX." & sExe))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moServers.ForEach(Sub(s) s.Disconnect())
    End Sub
End Class

Imports System.Reflection
Imports System.Windows.Forms
Imports DbSetup

' 008's Loops window as the main window opens it, against the SQL Server and OPC stand-ins
' (stubs/start). Each test makes its own recipe or batch, named after SelLoops.
Public Class SelLoopsTests
    Private ReadOnly msTag As String = "SelLoops" & Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "SelLoopsTests.log", "Test log "))
    Private ReadOnly moNotes As New List(Of String)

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
    Private Function ArrangeLoop(ByVal DBName As String, ByVal RecipeID As Decimal) As Decimal
        Dim db As String = If(RecipeID = 0, DBName, "RecipeDatabase")
        Dim oEq As New Equipment With {.EquipmentName = "Ctl_1", .OPCServerName = "Srv", .Description = "NBS Controller", .RecipeID = RecipeID}
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oEq, db, "Equipment").SqlError)
        Dim dt As New DataTable
        If RecipeID = 0 Then moDB.GetDb(dt, db, "Equipment") Else moDB.GetDb(RecipeID, dt, db, "Equipment")
        Dim oLoop As New Loops With {.LoopName = "Temp", .AliasName = "Temp_1", .EquipmentID = dt.Rows(0)("EquipmentID"), .RecipeID = RecipeID,
                                     .OPCServerTagPV = "Ctl_1.Temp.PV", .OPCServerTagSP = "Ctl_1.Temp.SP", .OPCServerTagOUT = "Ctl_1.Temp.OU",
                                     .OPCServerTagMODE = "Ctl_1.Temp.Mode", .OPCServerTagUNITS = "Ctl_1.Temp.Units"}
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oLoop, db, "Loops").SqlError)
        Return dt.Rows(0)("EquipmentID")
    End Function

    Private Function LoopRows(ByVal DBName As String, ByVal RecipeID As Decimal) As DataTable
        Dim dt As New DataTable
        If RecipeID = 0 Then moDB.GetDb(True, dt, DBName, "Loops") Else moDB.GetDb(RecipeID, dt, "RecipeDatabase", "Loops")
        Return dt
    End Function

    ' Types Text into a grid cell as the user does and leaves the cell.
    Private Shared Sub EditCell(ByVal dgv As DataGridView, ByVal Column As String, ByVal Text As String)
        dgv.CurrentCell = dgv.Rows(0).Cells(Column)
        dgv.BeginEdit(True)
        dgv.EditingControl.Text = Text
        dgv.EndEdit()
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
        frm.Close()
    End Sub

End Class

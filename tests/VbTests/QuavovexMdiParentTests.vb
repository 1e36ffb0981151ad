Imports DbSetup

' The main window's jobs against the SQL Server stand-in (stubs/start). Each test uses new
' names, because the recipe database and the batch databases stay on the server.
Public Class QuavovexMdiParentTests
    Private ReadOnly msTag As String = Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "MdiParentTests.log", "Test log "))

    Private Function StartMain() As QuavovexMdiParent.frmMain
        Dim frm As New QuavovexMdiParent.frmMain
        Assert.Equal("", frm.StartUp())
        Return frm
    End Function

    ' A recipe with one loop, made through the main window.
    Private Function MakeRecipe(ByVal frm As QuavovexMdiParent.frmMain) As Recipe
        Assert.Equal("", frm.NewRecipe("R" & msTag))
        Dim oRecipe As Recipe = frm.FindRecipe("R" & msTag)
        Dim oLoop As New Loops
        oLoop.AliasName = "Temperature"
        oLoop.RecipeID = oRecipe.RecipeID
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oLoop, "RecipeDatabase", "Loops").SqlError)
        Return oRecipe
    End Function

    Private Shared Function Member(ByVal Obj As Object, ByVal Name As String) As Object
        Return Obj.GetType.GetField(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Obj)
    End Function

    Private Function Rows(ByVal DBName As String, ByVal Table As String) As ArrayList
        Dim arl As New ArrayList
        moDB.GetDb(arl, DBName, Table)
        Return arl
    End Function

    <Fact>
    Public Sub NewRecipeIsStoredInTheRecipeDatabase()
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        Assert.Equal("", frm.NewRecipe("R" & msTag))
        Assert.Contains(Rows("RecipeDatabase", "Recipe").Cast(Of Recipe), Function(r) r.RecipeName = "R" & msTag)
        Assert.Equal("Bioreactor - Recipe: R" & msTag, frm.Text)
    End Sub

    <Fact>
    Public Sub DeletedRecipeTakesItsRowsAlong()
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        Dim oRecipe As Recipe = MakeRecipe(frm)
        Assert.Equal("", frm.DeleteRecipe(oRecipe.RecipeName))
        Assert.Null(frm.FindRecipe(oRecipe.RecipeName))
        Dim arl As New ArrayList
        moDB.GetDb(arl, oRecipe.RecipeID, "RecipeDatabase", "Loops")
        Assert.Empty(arl)
    End Sub

    <Fact>
    Public Sub NewBatchGetsTheRecipesRowsAndRuns()
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        Dim oRecipe As Recipe = MakeRecipe(frm)
        Assert.Equal("", frm.NewBatch("B" & msTag, oRecipe.RecipeName))

        Dim oLoop As Loops = Assert.Single(Rows("B" & msTag, "Loops").Cast(Of Loops))
        Assert.Equal("Temperature", oLoop.AliasName)
        Dim oBatch As Batch = frm.FindBatch("B" & msTag)
        Assert.Equal(oRecipe.RecipeID, oBatch.RecipeID)
        Assert.Contains(Rows("RecipeDatabase", "RunningBatches").Cast(Of RunningBatches), Function(r) r.BatchID = oBatch.BatchID And r.Running)
        Assert.Equal(#1/1/1753#, Assert.Single(Rows("B" & msTag, "EFT").Cast(Of EFT)).EndTime)
        Assert.True(frm.FindRecipe(oRecipe.RecipeName).UsedInBatch)
        Assert.Equal("Bioreactor - Batch: B" & msTag, frm.Text)
        Assert.Equal("", frm.StopBatch())
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub StoppedBatchHasItsEFTEndTime()
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        Dim oRecipe As Recipe = MakeRecipe(frm)
        Assert.Equal("", frm.NewBatch("B" & msTag, oRecipe.RecipeName))
        Assert.Equal("", frm.StopBatch())

        Assert.True(Assert.Single(Rows("B" & msTag, "EFT").Cast(Of EFT)).EndTime > Now.AddMinutes(-5))
        Assert.Contains(Rows("RecipeDatabase", "RunningBatches").Cast(Of RunningBatches), Function(r) r.BatchName = "B" & msTag And Not r.Running)
        Assert.NotEqual("", frm.StopBatch())
    End Sub

    ' The DataLog window of a running batch takes up, at its timer's tick (every minute; here
    ' sooner), the rows logged since it opened.
    <Fact>
    Public Sub RunningBatchsDataLogShowsTheRowsLoggedSinceItOpened()
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("en-US")
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        frm.Show()
        Assert.Equal("", frm.NewBatch("B" & msTag, MakeRecipe(frm).RecipeName))
        frm.ShowDataLog()
        Dim dl As DataLog.DataLogFrm = frm.MdiChildren.OfType(Of DataLog.DataLogFrm).Single
        Dim grid = CType(Member(dl, "dgvDataLog"), Windows.Forms.DataGridView)
        Assert.Equal(0, grid.Rows.Count)

        ' The screen shows the rows after the batch's start, which it compares by whole seconds.
        Threading.Thread.Sleep(1100)
        Dim oLoop As Loops = Assert.Single(Rows("B" & msTag, "Loops").Cast(Of Loops))
        moDB.AddDb(New DbSetup.DataLog With {.LoopID = oLoop.LoopID, .Datetime = Now, .PV = 36.5F, .SP = 37, .Output = 50, .Mode = "Auto", .Units = "C"}, "B" & msTag, "DataLog")
        CType(Member(dl, "Timer1"), Windows.Forms.Timer).Interval = 500
        Dim dEnd As Date = Now.AddSeconds(10)
        Do While grid.Rows.Count = 0 And Now < dEnd
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.Equal(36.5, CDbl(Assert.Single(grid.Rows.Cast(Of Windows.Forms.DataGridViewRow)).Cells("PV").Value))
        Assert.Equal("", frm.StopBatch())
        frm.Dispose()
    End Sub

    ' The DataLog's PV view shows the loops picked in Settings > Select Loops, fewer or more, and paints.
    <Fact>
    Public Sub DataLogPVViewShowsTheLoopsSelectedInSettings()
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("en-US")
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        frm.Show()
        Dim oRecipe As Recipe = MakeRecipe(frm)
        moDB.AddDb(New Loops With {.AliasName = "pH", .RecipeID = oRecipe.RecipeID}, "RecipeDatabase", "Loops")
        Assert.Equal("", frm.NewBatch("B" & msTag, oRecipe.RecipeName))
        Threading.Thread.Sleep(1100)
        For Each oLoop As Loops In Rows("B" & msTag, "Loops")
            moDB.AddDb(New DbSetup.DataLog With {.LoopID = oLoop.LoopID, .Datetime = Now, .PV = 7, .SP = 7, .Output = 50, .Mode = "Auto", .Units = "U"}, "B" & msTag, "DataLog")
        Next
        frm.ShowDataLog()
        Dim dl As DataLog.DataLogFrm = frm.MdiChildren.OfType(Of DataLog.DataLogFrm).Single
        CType(Member(dl, "DisplayPVToolStripMenuItem"), Windows.Forms.ToolStripMenuItem).PerformClick()
        Dim grid = CType(Member(dl, "dgvDisplayPV"), Windows.Forms.DataGridView)
        Dim Check = Sub(Names As String())
                        Using bmp As New Drawing.Bitmap(grid.Width, grid.Height)
                            grid.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, grid.Width, grid.Height))
                        End Using
                        Assert.Equal(Names, grid.Columns.Cast(Of Windows.Forms.DataGridViewColumn).Select(Function(c) c.HeaderText))
                    End Sub
        Check({"DateTime", "Temperature", "pH"})

        ' Settings > Select Loops: the loops checked, OK, then the Settings dialog's OK. Each dialog
        ' gets a timer of its own, since a timer does not tick again while its tick handler runs.
        Dim OnDialog = Sub(Of_ As Type, Act As Action(Of Windows.Forms.Form))
                           Dim timer As New Windows.Forms.Timer With {.Interval = 200}
                           AddHandler timer.Tick, Sub()
                                                      Dim f = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).FirstOrDefault(Function(o) o.GetType Is Of_ AndAlso o.Visible)
                                                      If f Is Nothing Then Exit Sub
                                                      timer.Stop()
                                                      Act(f)
                                                  End Sub
                           timer.Start()
                       End Sub
        Dim SelectLoops = Sub(Checked As Boolean())
                              OnDialog(GetType(DataLog.SelectLoopsFrm), Sub(sl)
                                                                            Dim list = CType(Member(sl, "listLoops"), Windows.Forms.CheckedListBox)
                                                                            For i As Integer = 0 To Checked.Length - 1
                                                                                list.SetItemChecked(i, Checked(i))
                                                                            Next
                                                                            sl.AcceptButton.PerformClick()
                                                                        End Sub)
                              OnDialog(GetType(DataLog.SettingsFrm), Sub(st)
                                                                         CType(Member(st, "buttonSelectLoops"), Windows.Forms.Button).PerformClick()
                                                                         CType(Member(st, "buttonOK"), Windows.Forms.Button).PerformClick()
                                                                     End Sub)
                              CType(Member(dl, "toolStripButtonSettings"), Windows.Forms.ToolStripButton).PerformClick()
                          End Sub
        SelectLoops({True, False})
        Check({"DateTime", "Temperature"})
        SelectLoops({True, True})
        Check({"DateTime", "Temperature", "pH"})
        Assert.Equal("", frm.StopBatch())
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub BatchNameThatExistsIsRefused()
        Dim frm As QuavovexMdiParent.frmMain = StartMain()
        Dim oRecipe As Recipe = MakeRecipe(frm)
        Assert.Equal("", frm.NewBatch("B" & msTag, oRecipe.RecipeName))
        Assert.Equal("A batch named 'B" & msTag & "' exists already.", frm.NewBatch("B" & msTag, oRecipe.RecipeName))
        Assert.Single(Rows("RecipeDatabase", "Batch").Cast(Of Batch), Function(b) b.BatchName = "B" & msTag)
        Assert.Equal("", frm.StopBatch())
        frm.Dispose()
    End Sub
End Class

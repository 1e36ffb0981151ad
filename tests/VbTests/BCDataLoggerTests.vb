Imports DbSetup

' The batch data logger (011) as the main window runs it for a running batch, against the SQL
' Server stand-in. Each test makes its own recipe and batch and stops the batch at the end.
Public Class BCDataLoggerTests
    Implements IDisposable

    Private ReadOnly msBatch As String = "BCDataLogger" & Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "BCDataLoggerTests.log", "Test log "))
    Private ReadOnly moMain As New QuavovexMdiParent.frmMain
    Private moRecipe As Recipe

    Public Sub New()
        Assert.Equal("", moMain.NewRecipe("R" & msBatch))
        moRecipe = moMain.FindRecipe("R" & msBatch)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moMain.StopBatch()
        moMain.Dispose()
    End Sub

    Private Function Rows(ByVal Table As String) As ArrayList
        Dim arl As New ArrayList
        moDB.GetDb(arl, msBatch, Table)
        Return arl
    End Function

    ' A recipe loop; with an Equipment name it is that controller's loop, else a user loop.
    Private Function AddLoop(ByVal AliasName As String) As Loops
        Dim oLoop As New Loops
        oLoop.AliasName = AliasName
        oLoop.LoopName = AliasName
        oLoop.RecipeID = moRecipe.RecipeID
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oLoop, "RecipeDatabase", "Loops").SqlError)
        Return oLoop
    End Function

    ' A program block of the running batch, fed by a Link from the block From (0 = none).
    Private Function AddBlock(ByVal Element As String, ByVal From As Integer, Optional ByVal LoopID As Object = Nothing, _
                              Optional ByVal Param1 As String = "", Optional ByVal Param2 As String = "", Optional ByVal Text As String = "") As Integer
        Dim iInput As Integer = 0
        If From <> 0 Then iInput = AddRow("Link", From, Nothing, "", "", "")
        Return AddRow(Element, iInput, LoopID, Param1, Param2, Text)
    End Function

    Private Function AddRow(ByVal Element As String, ByVal Input1 As Integer, ByVal LoopID As Object, ByVal Param1 As String, ByVal Param2 As String, ByVal Text As String) As Integer
        Dim oProg As New Program
        oProg.ProgramID = 1
        oProg.ProgramViewName = "Test"
        oProg.Element = Element
        oProg.LoopID1 = LoopID
        oProg.Param1 = Param1
        oProg.Param2 = Param2
        oProg.Input1 = Input1
        oProg.Input2 = 0 : oProg.Input3 = 0 : oProg.Input4 = 0
        oProg.Active = True
        oProg.ProgramText = Text
        oProg.Comments = Guid.NewGuid.ToString
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(oProg, msBatch, "Program").SqlError)
        Return Rows("Program").Cast(Of Program).Single(Function(p) p.Comments = oProg.Comments).RecordID
    End Function

    ' Waits up to Seconds for Cond.
    Private Shared Function WaitFor(ByVal Cond As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
        Dim dEnd As Date = Now.AddSeconds(Seconds)
        Do Until Cond()
            If Now > dEnd Then Return False
            Threading.Thread.Sleep(250)
        Loop
        Return True
    End Function

    Private Function StatusRow(ByVal LoopID As Decimal) As DataRow
        Return moMain.CurrentStatus(msBatch).Select("LoopID = " & LoopID)(0)
    End Function

    <Fact>
    Public Sub NewBatchLoggerSavesTheDefaultLogInterval()
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Assert.NotNull(moMain.BatchLogger(msBatch))
        Assert.Equal(60, Rows("Batch").Cast(Of Batch).Single.DataLogInterval)
        Assert.Equal("", moMain.StopBatch())
        Assert.Null(moMain.BatchLogger(msBatch))
    End Sub

    <Fact>
    Public Sub ShutdownIsSavedInTheLoopsTable()
        AddLoop("Feed")
        AddLoop("Stir")
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Dim oFeed As Loops = Rows("Loops").Cast(Of Loops).Single(Function(l) l.AliasName = "Feed")

        Assert.True(moMain.BatchLogger(msBatch).ChangeShutdown(oFeed.LoopID, True))
        Dim arl As ArrayList = Rows("Loops")
        Assert.True(arl.Cast(Of Loops).Single(Function(l) l.AliasName = "Feed").LoopShutdown)
        Assert.False(arl.Cast(Of Loops).Single(Function(l) l.AliasName = "Stir").LoopShutdown)
    End Sub

    ' Input (constant 7) → Limit (5..0) → UserLp: the user loop gets 5, which is logged at the
    ' batch's interval.
    <Fact>
    Public Sub ProgramResultIsLoggedAtTheBatchInterval()
        AddLoop("Calc")
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Dim oBatch As Batch = Rows("Batch").Cast(Of Batch).Single
        oBatch.DataLogInterval = 4
        moDB.UpdateDb(oBatch, msBatch, "Batch")
        moMain.StopLogger(msBatch)
        Assert.Equal("", moMain.StartLogger(msBatch))
        Dim iLoop As Decimal = Rows("Loops").Cast(Of Loops).Single.LoopID
        AddBlock("UserLp", AddBlock("Limit", AddBlock("Input", 0, Nothing, "7"), Nothing, "5", "0"), iLoop)

        Assert.True(WaitFor(Function() Rows("DataLog").Count >= 3, 40))
        Dim logs As List(Of DbSetup.DataLog) = Rows("DataLog").Cast(Of DbSetup.DataLog).OrderBy(Function(d) d.Datetime).ToList
        Assert.All(logs, Sub(d) Assert.Equal(5.0F, d.PV))
        For i As Integer = 1 To logs.Count - 1
            Assert.InRange((logs(i).Datetime - logs(i - 1).Datetime).TotalSeconds, 3.5, 6.5)
        Next
        Assert.Equal(5.0F, Rows("Program").Cast(Of Program).Single(Function(p) p.Element = "UserLp").Value)
    End Sub

End Class

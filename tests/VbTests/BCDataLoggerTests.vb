Imports DbSetup

' The batch data logger (011) as the main window runs it for a running batch, against the SQL
' Server stand-in and the OPC server of bin/ (014 on the simulated controllers). Each test makes
' its own recipe and batch and stops the batch at the end.
<Collection("Simulated controllers")>
Public Class BCDataLoggerTests
    Implements IDisposable

    Private ReadOnly msBatch As String = "BCDataLogger" & Guid.NewGuid.ToString("N").Substring(0, 8)
    Private ReadOnly moDB As New DatabaseSetup(New JalbeLia.JalbeLia(Path.GetTempPath & "BCDataLoggerTests.log", "Test log "))
    Private ReadOnly moMain As New QuavovexMdiParent.frmMain
    Private moRecipe As Recipe

    Private Shared ReadOnly BinDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    Public Sub New()
        OpcServerTests.RunServerExe(Path.Combine(BinDir, "NBSMODBUS.exe"), "/RegServer")
        Assert.Equal("", moMain.StartUp())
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

    ' A controller of the recipe, served by the OPC server ProgID; returns its EquipmentID.
    Private Function AddController(ByVal Name As String, ByVal ProgID As String) As Decimal
        Dim eq As New Equipment
        eq.EquipmentName = Name
        eq.OPCServerName = ProgID
        eq.Description = "NBS Controller"
        eq.RecipeID = moRecipe.RecipeID
        Assert.Equal(SqlInformation.SqlExceptionType.Success, moDB.AddDb(eq, "RecipeDatabase", "Equipment").SqlError)
        Dim arl As New ArrayList
        moDB.GetDb(arl, moRecipe.RecipeID, "RecipeDatabase", "Equipment")
        Return arl.Cast(Of Equipment).Single(Function(e) e.EquipmentName = Name).EquipmentID
    End Function

    ' A recipe loop: with a controller, its loop Item ("Dev.Loop"), else a user loop.
    Private Function AddLoop(ByVal AliasName As String, Optional ByVal EqID As Decimal = 0, Optional ByVal Item As String = "", Optional ByVal InitialSetpoint As Single? = Nothing) As Loops
        Dim oLoop As New Loops
        oLoop.AliasName = AliasName
        oLoop.InitialSetpoint = InitialSetpoint
        oLoop.LoopName = If(Item = "", AliasName, Item.Split("."c)(1))
        oLoop.RecipeID = moRecipe.RecipeID
        If EqID > 0 Then
            oLoop.EquipmentID = EqID
            oLoop.OPCServerTagPV = Item & ".PV"
            oLoop.OPCServerTagSP = Item & ".SP"
            oLoop.OPCServerTagOUT = Item & ".OU"
            oLoop.OPCServerTagMODE = Item & ".Mode"
            oLoop.OPCServerTagUNITS = Item & ".Units"
        End If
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

    ' Waits up to Seconds for Cond (the status table changes meanwhile, so a read may fail).
    Private Shared Function WaitFor(ByVal Cond As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
        Dim dEnd As Date = Now.AddSeconds(Seconds)
        Do
            Try
                If Cond() Then Return True
            Catch ex As Exception
            End Try
            If Now > dEnd Then Return False
            Threading.Thread.Sleep(250)
        Loop
    End Function

    Private Function BatchLoop(ByVal AliasName As String) As Decimal
        Return Rows("Loops").Cast(Of Loops).Single(Function(l) l.AliasName = AliasName).LoopID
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
        ' Stopped first: the new batch's logger, starting on its own thread, saves the default interval.
        moMain.StopLogger(msBatch)
        Dim oBatch As Batch = Rows("Batch").Cast(Of Batch).Single
        oBatch.DataLogInterval = 4
        moDB.UpdateDb(oBatch, msBatch, "Batch")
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

    <Fact>
    Public Sub CurrentStatusFollowsTheController()
        AddLoop("Temp2", AddController("MOD_2", "QUAVOVEX.NBSMODBUS"), "MOD_2.Temp")
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Dim iLoop As Decimal = BatchLoop("Temp2")

        Assert.True(WaitFor(Function() StatusRow(iLoop)("Quality") = "Good" AndAlso StatusRow(iLoop)("Units") = "C" AndAlso StatusRow(iLoop)("Mode") = "Auto"))
        Dim fPV As Single = StatusRow(iLoop)("PV")
        Assert.InRange(fPV, 30.0F, 45.0F)
        Assert.True(WaitFor(Function() StatusRow(iLoop)("PV") <> fPV))
        Assert.InRange(CDate(StatusRow(iLoop)("Time Stamp")), Now.AddSeconds(-15), Now.AddSeconds(1))
    End Sub

    ' Input (constant 9) → Limit (7.25..2) → SetPt of the pH loop: the controller's setpoint comes
    ' back as 7.25.
    <Fact>
    Public Sub ProgramSetsTheControllerSetpoint()
        AddLoop("pH2", AddController("MOD_2", "QUAVOVEX.NBSMODBUS"), "MOD_2.pH")
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Dim iLoop As Decimal = BatchLoop("pH2")
        AddBlock("SetPt", AddBlock("Limit", AddBlock("Input", 0, Nothing, "9"), Nothing, "7.25", "2"), iLoop)

        Assert.True(WaitFor(Function() StatusRow(iLoop)("Quality") = "Good" AndAlso StatusRow(iLoop)("SP") = 7.25F, 40))
    End Sub

    ' The controller keeps its setpoints between test runs, so each run sends a new value.
    <Fact>
    Public Sub NewBatchSendsTheInitialSetpoints()
        Dim fSP As Single = New Random().Next(10, 99) + 0.5F
        AddLoop("Foam2", AddController("MOD_2", "QUAVOVEX.NBSMODBUS"), "MOD_2.Foam", fSP)
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Dim iLoop As Decimal = BatchLoop("Foam2")

        Assert.True(WaitFor(Function() StatusRow(iLoop)("Quality") = "Good" AndAlso StatusRow(iLoop)("SP") = fSP, 60))
    End Sub

    ' The loop is changed once the logger has started, as the Loops window waits for it: a starting
    ' logger writes the loop rows it read back.
    <Fact>
    Public Sub InitialSetpointIsSentWhenTheLoopsChange()
        AddLoop("Agit2", AddController("MOD_2", "QUAVOVEX.NBSMODBUS"), "MOD_2.Agit")
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Assert.NotNull(moMain.BatchLogger(msBatch))
        Dim fSP As Single = New Random().Next(101, 200) + 0.5F
        Dim oLoop As Loops = Rows("Loops").Cast(Of Loops).Single
        oLoop.InitialSetpoint = fSP
        moDB.UpdateDb(oLoop, msBatch, "Loops")

        Assert.Equal("", moMain.RefreshLogger(msBatch))
        Assert.True(WaitFor(Function() StatusRow(oLoop.LoopID)("Quality") = "Good" AndAlso StatusRow(oLoop.LoopID)("SP") = fSP, 60))
    End Sub

    ' The lock goes to the controller and comes back through the server into the Equipment row.
    <Fact>
    Public Sub ControllerLockIsWrittenAndReadBack()
        Dim iEq As Decimal = AddController("MOD_2", "QUAVOVEX.NBSMODBUS")
        AddLoop("Level2", iEq, "MOD_2.Level")
        Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
        Dim Eq As Func(Of Equipment) = Function() Rows("Equipment").Cast(Of Equipment).Single
        Assert.True(WaitFor(Function() Eq().DeviceLockable AndAlso Eq().CtrlVer = "1.05", 40))

        Assert.True(moMain.BatchLogger(msBatch).LockController(iEq, True))
        Assert.True(WaitFor(Function() Eq().Locked AndAlso Eq().Lock = "1", 60))
        Assert.True(moMain.BatchLogger(msBatch).LockController(iEq, False))
        Assert.True(WaitFor(Function() Not Eq().Locked AndAlso Eq().Lock = "0", 60))
    End Sub

    ' A copy of the AFS server with controller ID 1 (answers) and ID 9 (silent): the silent one's
    ' loop stays bad, and when the server stops answering the other loop turns bad too.
    <Fact>
    Public Sub LoopsOfAControllerThatStopsAnsweringTurnBad()
        Dim sDir As String = Path.Combine(Path.GetTempPath, msBatch)
        Directory.CreateDirectory(sDir)
        For Each f In Directory.GetFiles(BinDir, "*.dll").Concat({Path.Combine(BinDir, "NBSAFS.exe")})
            File.Copy(f, Path.Combine(sDir, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(sDir, "NBSAFS.exe.config"), File.ReadAllText(Path.Combine(BinDir, "NBSAFS.exe.config")) _
                          .Replace("QUAVOVEX.NBSAFS", "QUAVOVEX.NBSAFS." & msBatch).Replace("5111", "5121"))
        File.WriteAllText(Path.Combine(sDir, "AfsOPC.xml"), File.ReadAllText(Path.Combine(BinDir, "AfsOPC.xml")) _
                          .Replace("""AFS_2""", """AFS_9""").Replace("<item key=""id"" value=""2"" />", "<item key=""id"" value=""9"" />"))
        OpcServerTests.RunServerExe(Path.Combine(sDir, "NBSAFS.exe"), "/RegServer")
        Try
            AddLoop("Temp1", AddController("AFS_1", "QUAVOVEX.NBSAFS." & msBatch), "AFS_1.Temp")
            AddLoop("Temp9", AddController("AFS_9", "QUAVOVEX.NBSAFS." & msBatch), "AFS_9.Temp")
            Assert.Equal("", moMain.NewBatch(msBatch, moRecipe.RecipeName))
            Dim iLoop1 As Decimal = BatchLoop("Temp1"), iLoop9 As Decimal = BatchLoop("Temp9")
            Assert.True(WaitFor(Function() StatusRow(iLoop1)("Quality") = "Good"))
            Assert.Equal("Bad", StatusRow(iLoop9)("Quality"))

            For Each sPid As String In Directory.GetDirectories("/proc").Select(AddressOf Path.GetFileName).Where(Function(d) IsNumeric(d))
                If ControllerDriverTests.ReadCommandLine("/proc/" & sPid).Contains(sDir) Then Process.GetProcessById(CInt(sPid)).Kill()
            Next
            Assert.True(WaitFor(Function() StatusRow(iLoop1)("Quality") = "Bad"))
        Finally
            OpcServerTests.RunServerExe(Path.Combine(sDir, "NBSAFS.exe"), "/UnregServer")
            Directory.Delete(sDir, True)
        End Try
    End Sub

End Class

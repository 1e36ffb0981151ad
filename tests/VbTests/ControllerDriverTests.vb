Imports NbsAfsModbus

''' <summary>
''' The controller drivers against the simulated controllers of stubs/Controllers (started by
''' stubs/start). The test host gets the pty shim as LD_PRELOAD from controllers.runsettings.
''' Each driver has its own port, and controller ID 9 is absent everywhere.
''' </summary>
<Collection("Simulated controllers")>
Public Class ControllerDriverTests
    Private Const RunDir As String = "/tmp/bioreactor-controllers/"
    Private Const Absent As Integer = 9

    ''' <summary>
    ''' An OPC server of bin/ that an earlier test started (with -Embedding) polls these ports too
    ''' until it ends, 2 s after its last client, and its answers would reach the driver under test.
    ''' So each test first waits for such servers to end.
    ''' </summary>
    Public Sub New()
        Dim until = Now.AddSeconds(30)
        While Now < until AndAlso Directory.GetDirectories("/proc").Any(Function(d) ReadCommandLine(d).Contains("-Embedding"))
            Threading.Thread.Sleep(200)
        End While
    End Sub

    Friend Shared Function ReadCommandLine(ByVal ProcDir As String) As String
        Try
            Return File.ReadAllText(Path.Combine(ProcDir, "cmdline"))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Shared Function Toggle(ByVal Current As String, ByVal A As String, ByVal B As String) As String
        Return If(CSng(Current) = CSng(A), B, A)
    End Function

    ''' <summary>
    ''' ABModbusCom reads its control modes from LoopConfig.xml beside the entry program (the OPC
    ''' server executable in bin/). A test runs in an AppDomain without one, so an empty program is
    ''' built beside the tests and run in this domain first, which makes it the entry program.
    ''' </summary>
    Private Shared Sub RunEntryProgramBesideTests()
        If Reflection.Assembly.GetEntryAssembly IsNot Nothing Then Return
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EntryProgram.exe")
        If Not File.Exists(exe) Then
            Dim options As New CodeDom.Compiler.CompilerParameters With {.GenerateExecutable = True, .OutputAssembly = exe}
            Dim result = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(options, "class P { static void Main() { } }")
            Assert.Empty(result.Errors)
        End If
        AppDomain.CurrentDomain.ExecuteAssembly(exe)
    End Sub

    ''' <summary>
    ''' A setpoint written at Offset comes back in the SP read at Index, a lock write toggles the
    ''' lock, and the absent ID is not found.
    ''' </summary>
    Private Shared Sub WritesSetpointAndLockAndMissesAbsentID(ByVal drv As AfsModbus, ByVal ID As Integer, ByVal Offset As Integer, ByVal Index As Integer, ByVal A As String, ByVal B As String)
        Assert.False(drv.GetSetpoints(ID))
        Dim sp = Toggle(drv.ReadMsg.Split(" "c)(Index), A, B)
        Assert.False(drv.UpdateSetpoints(ID, Offset, sp))
        Assert.False(drv.GetSetpoints(ID))
        Assert.Equal(CSng(sp), CSng(drv.ReadMsg.Split(" "c)(Index)))

        Assert.False(drv.GetLock(ID))
        Dim lock = (1 - CInt(drv.ReadMsg)).ToString
        Assert.False(drv.UpdateLock(ID, lock))
        Assert.False(drv.GetLock(ID))
        Assert.Equal(lock, drv.ReadMsg)

        Assert.True(drv.GetLoopnames(Absent))
    End Sub

    <Fact>
    Public Sub ABModbusComReadsWritesAndFindsControllers()
        RunEntryProgramBesideTests()
        Dim ab As New ABModbusCom.ABModbusCom(Nothing)
        ab.PortName = RunDir & "rtu0"
        Assert.False(ab.SetupPort())
        Assert.True(ab.Open())
        Try
            Assert.False(ab.GetCurrentValues(1))
            Assert.Equal(62, ab.ReadMsgList.Count)
            Assert.InRange(CSng(ab.ReadMsgList(0)), 36.0F, 38.0F)
            Assert.False(ab.GetControllerOutputs(1))
            Assert.InRange(CSng(ab.ReadMsgList(1)), 40.0F, 60.0F)
            Assert.False(ab.GetLoopnames(1))
            Assert.StartsWith("Temp pH DO Agit Air O2 CO2 N2 NA ", ab.ReadMsg)
            Assert.False(ab.GetUnits(1))
            Assert.Equal({"C", "pH", "%", "RPM", "SLPM", "NA"}, {0, 1, 2, 3, 4, 8}.Select(Function(i) CStr(ab.ReadMsgList(i))))
            Assert.False(ab.GetControlModes(1))
            Assert.Equal({"Auto", "Manual", "Off"}, {0, 3, 8}.Select(Function(i) CStr(ab.ReadMsgList(i))))

            ' The setpoint write goes through the 500/1220 handshake and lands in the SP block.
            Assert.False(ab.GetSetpoints(1))
            Dim sp = Toggle(CStr(ab.ReadMsgList(2)), "42.5", "45")
            Assert.False(ab.UpdateSetpoints(1, 2, sp))
            Assert.False(ab.GetSetpoints(1))
            Assert.Equal(CSng(sp), CSng(ab.ReadMsgList(2)))

            Assert.False(ab.GetLock(1))
            Dim lock = 1 - CInt(ab.ReadMsg)
            Assert.False(ab.SetLock(1, lock))
            Threading.Thread.Sleep(250) ' the plug-in's write queue waits this long after each write
            Assert.False(ab.GetLock(1))
            Assert.Equal(lock.ToString, ab.ReadMsg)

            ' A search takes a failed GetLoopnames as "no controller at this ID".
            Assert.True(ab.GetLoopnames(Absent))
            ' A failed call leaves the next one to its own result; a lock value other than 0 or 1 fails.
            Assert.False(ab.GetControlModes(1))
            Assert.True(ab.SetLock(1, 2))
            Assert.False(ab.GetUnits(1))
        Finally
            ab.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AfsModbusInModbusRtuReadsWritesAndFindsControllers()
        ' Set up the way the OPC server plug-in does.
        Dim drv As New AfsModbus(Nothing)
        drv.Protocol = AfsModbus.NbsProtocols.ModbusRTU
        drv.PortName = RunDir & "rtu1"
        Assert.False(drv.SetupPort())
        Assert.True(drv.Open())
        Try
            Assert.False(drv.GetCurrentValues(2))
            Dim pv = drv.ReadMsg.Split(" "c)
            Assert.Equal(62, pv.Length)
            Assert.InRange(CSng(pv(0)), 36.0F, 38.0F)
            Assert.False(drv.GetControllerOutputs(2))
            Assert.InRange(CSng(drv.ReadMsg.Split(" "c)(0)), 40.0F, 60.0F)
            Assert.False(drv.GetLoopnames(2))
            Assert.StartsWith("Temp pH Agit Level Foam Air NA ", drv.ReadMsg)
            Assert.False(drv.GetUnits(2))
            Assert.StartsWith("C pH RPM % % SLPM NA ", drv.ReadMsg)
            Assert.False(drv.GetControlModes(2))
            Assert.StartsWith("Auto Auto Manual Auto Auto Auto Off ", drv.ReadMsg)
            Assert.False(drv.GetUnitInfo(2))
            Assert.Equal({"Unit02", "SIM62", "2.10", "1.05"}, {drv.UnitName, drv.UnitType, drv.MainSoftwareVer, drv.ControlSoftwareVer})
            Assert.EndsWith("K3 B310CTRL", drv.ReadMsg)

            ' Offsets count loops from 1: offset 2 is the second loop.
            WritesSetpointAndLockAndMissesAbsentID(drv, 2, 2, 1, "6.5", "7.5")
        Finally
            drv.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AfsModbusInAfsReadsWritesAndFindsControllers()
        ' Created the way the configuration tool does.
        Dim drv As New AfsModbus(RunDir & "afs0", "AFS")
        Assert.True(drv.Open())
        Try
            Assert.False(drv.GetCurrentValues(1))
            Dim pv = drv.ReadMsg.Split(" "c)
            Assert.Equal(10, pv.Length)
            Assert.InRange(CSng(pv(0)), 36.0F, 38.0F)
            Assert.False(drv.GetControllerOutputs(1))
            Assert.InRange(CSng(drv.ReadMsg.Split(" "c)(0)), 40.0F, 60.0F)
            ' The search: loop names, of which the second is not "none".
            Assert.False(drv.GetLoopnames(1))
            Assert.Equal({"Temp", "pH", "DO", "Agit", "Air", "O2", "NoLp7"}, drv.ReadMsgList.Take(7).Cast(Of String))
            ' Units and modes come in fixed 6-character columns, 7 characters apart.
            Assert.False(drv.GetUnits(1))
            Assert.Equal("RPM", drv.ReadMsg.Substring(21, 6).Trim)
            Assert.False(drv.GetControlModes(1))
            Assert.Equal("Manual", drv.ReadMsg.Substring(21, 6).Trim)
            Assert.False(drv.GetUnitInfo(1))
            Assert.Equal("Unit01", drv.UnitName)
            Assert.EndsWith("K3 B310CTRL", drv.ReadMsg)

            ' A setpoint goes out in an 81-character "MS" message, field 3 for the third loop.
            WritesSetpointAndLockAndMissesAbsentID(drv, 1, 3, 2, "35.5", "30")
        Finally
            drv.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TCPModbusSktConnectsAndListsTheControllersLoops()
        Dim skt As New TCPModbus.clsTCPModbusSkt("Reactor1", 1, "127.0.0.1:5020")
        Try
            Assert.True(skt.Connected)
            Assert.Equal(5020, skt.TCPPort)
            Assert.Equal({"Temp", "pH", "DO", "Agit", "Air", "O2", "CO2", "N2"}, skt.Controller.Loops.Keys)
            Assert.Equal(7, skt.Controller.Loops("N2").LoopNum)
        Finally
            skt.Dispose()
        End Try
    End Sub

End Class

Imports OPCDA.NET

''' <summary>
''' 014's OPC servers (the generic server executable in bin/ hosting AfsClass, ModbusClass or
''' BioFloProAB, started by the client as COM would) through the OPCDA.NET stand-in, on the simulated
''' controllers of stubs/Controllers. In the controllers' collection, so no other test uses their
''' ports at the same time.
''' </summary>
<Collection("Simulated controllers")>
Public Class OpcServerTests
    Private Shared ReadOnly BinDir As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    Friend Shared Sub RunServerExe(ByVal Exe As String, ByVal Switch As String)
        Dim p = Process.Start(New ProcessStartInfo("mono", """" & Exe & """ " & Switch) With {.UseShellExecute = False})
        Assert.True(p.WaitForExit(30000))
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>Adds the items to a new group and returns their server handles.</summary>
    Private Shared Function AddItems(ByVal Grp As OpcGroup, ByVal IDs As String()) As Integer()
        Dim defs = IDs.Select(Function(id, i) New OPCItemDef With {.ItemID = id, .HandleClient = i}).ToArray
        Dim results() As OPCItemResult = Nothing
        Grp.AddItems(defs, results)
        Assert.All(results, Sub(r) Assert.Equal(0, r.Error))
        Return results.Select(Function(r) r.HandleServer).ToArray
    End Function

    ''' <summary>Reads the items from the cache until Done holds for them (at most Seconds, 40 s unless told).</summary>
    Private Shared Function ReadUntil(ByVal Grp As OpcGroup, ByVal Hs As Integer(), ByVal Done As Func(Of OPCItemState(), Boolean), Optional ByVal Seconds As Integer = 40) As OPCItemState()
        Dim states() As OPCItemState = Nothing
        For i = 1 To Seconds * 2
            Grp.Read(OPCDA.OPCDATASOURCE.OPC_DS_CACHE, Hs, states)
            If Done(states) Then Return states
            Threading.Thread.Sleep(500)
        Next
        Return states
    End Function

    ''' <summary>
    ''' For each device kind: the client finds the registered server, browses controller, loop and
    ''' items, gets the loop's live values from the controller (by callback and by cache read) and
    ''' a device item, and a setpoint it writes reaches the controller and comes back.
    ''' </summary>
    <Theory>
    <InlineData("NBSAFS", "AFS_1", "CtrlVer", "1.10")>
    <InlineData("NBSMODBUS", "MOD_1", "CtrlVer", "1.05")>
    <InlineData("BIOFLOPROAB", "BFP_1", "Address", "1")>
    Public Sub ServerServesControllerLoopsAndWritesSetpoint(ByVal Kind As String, ByVal Dev As String, ByVal DevItem As String, ByVal DevValue As String)
        RunServerExe(Path.Combine(BinDir, Kind & ".exe"), "/RegServer")
        Dim list() As String = Nothing
        Call New OPC.OpcServerBrowser().GetServerList(list)
        Assert.Contains("QUAVOVEX." & Kind, list)

        Dim srv As New OpcServer
        Assert.Equal(0, srv.Connect("QUAVOVEX." & Kind))
        Try
            Dim tree As New BrowseTree(srv)
            Assert.Equal(0, tree.CreateTree())
            Dim devNode = tree.Root.Single(Function(n) n.Text = Dev)
            Dim loopNode = devNode.Nodes.Cast(Of Windows.Forms.TreeNode).Single(Function(n) n.Text = "Temp")
            Dim fields = loopNode.Nodes.Cast(Of Windows.Forms.TreeNode).ToDictionary(Function(n) n.Text)
            Assert.Subset(New HashSet(Of String)(fields.Keys), New HashSet(Of String)({"PV", "SP", "OU", "Units", "Mode"}))
            Assert.Equal(Dev & ".Temp.PV", tree.ItemName(fields("PV")))
            Assert.Contains(devNode.Nodes.Cast(Of Windows.Forms.TreeNode), Function(n) n.Text = DevItem AndAlso tree.isItem(n))

            Dim rc As Integer
            Dim grp = srv.AddGroup("test", True, 500, 1, rc)
            Dim ids = {Dev & ".Temp.PV", Dev & ".Temp.SP", Dev & ".Temp.Units", Dev & "." & DevItem}
            Dim hs = AddItems(grp, ids)
            Dim changes As New Concurrent.ConcurrentBag(Of OPCItemState)
            AddHandler grp.DataChanged, Sub(s, e) Array.ForEach(e.sts, Sub(st) changes.Add(st))
            grp.AdviseIOPCDataCallback()

            Dim Called = Function() changes.Any(Function(st) st.HandleClient = 0 AndAlso st.Quality = 192 AndAlso CSng(st.DataValue) > 30)
            ' The callback comes on the group's own timer, so the cache may answer first.
            Dim live = ReadUntil(grp, hs, Function(st) st.All(Function(x) x.Quality = 192) AndAlso CSng(st(0).DataValue) > 30 AndAlso
                                                 CStr(st(2).DataValue) = "C" AndAlso CStr(st(3).DataValue) = DevValue AndAlso Called())
            Assert.InRange(CSng(live(0).DataValue), 30.0F, 45.0F)
            Assert.Equal("C", live(2).DataValue)
            Assert.Equal(DevValue, live(3).DataValue)
            Assert.True(Called())

            Dim sp = If(CSng(live(1).DataValue) = 36.5F, "37.5", "36.5")
            Dim errs() As Integer = Nothing
            grp.Write({hs(1)}, {CObj(CSng(sp))}, errs)
            Assert.Equal(0, errs(0))
            Dim back = ReadUntil(grp, {hs(1)}, Function(st) st(0).Quality = 192 AndAlso CSng(st(0).DataValue) = CSng(sp))
            Assert.Equal(CSng(sp), CSng(back(0).DataValue))
        Finally
            srv.Disconnect()
        End Try
    End Sub

    ''' <summary>
    ''' A controller that does not answer (ID 9 on the AFS port) has its items marked with bad
    ''' quality: a copy of the AFS server with its own configuration, ProgID and port.
    ''' </summary>
    <Fact>
    Public Sub ControllerThatDoesNotAnswerHasBadQuality()
        Dim dir = CopyServer("NBSAFS", "5111", "5119", "AfsOPC.xml",
                             Sub(x)
                                 x.Element("DEVICELIST").Elements.Single(Function(e) e.@key = "maxdevices").@value = "1"
                                 x.Element("DEVICELIST").Elements.Single(Function(e) e.@key = "comtimeout").@value = "200"
                                 x.Element("Dev1").Elements.Single(Function(e) e.@key = "name").@value = "AFS_9"
                                 x.Element("Dev1").Elements.Single(Function(e) e.@key = "id").@value = "9"
                             End Sub)

        Dim srv As New OpcServer
        Try
            Assert.Equal(0, srv.Connect("QUAVOVEX.NBSAFS.VBTEST"))
            Dim rc As Integer
            Dim grp = srv.AddGroup("test", True, 500, 1, rc)
            Dim hs = AddItems(grp, {"AFS_9.Temp.PV", "AFS_9.pH.SP"})
            Dim st = ReadUntil(grp, hs, Function(s) s.All(Function(x) x.Quality <> 192))
            Assert.All(st, Sub(x) Assert.NotEqual(CShort(192), x.Quality))
            Assert.Equal("-Err-", st(0).DataValue)
        Finally
            srv.Disconnect()
            RemoveServer(dir, "NBSAFS")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the server Kind beside its plug-in into a folder of its own, with ProgID
    ''' QUAVOVEX.Kind.VBTEST on Port and its XML configuration changed by Edit, and registers it.
    ''' </summary>
    Private Shared Function CopyServer(ByVal Kind As String, ByVal OldPort As String, ByVal Port As String, ByVal XmlName As String, ByVal Edit As Action(Of XElement)) As String
        Dim dir = Path.Combine(Path.GetTempPath(), "opc-vbtest-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        For Each f In Directory.GetFiles(BinDir, "*.dll").Concat({Path.Combine(BinDir, Kind & ".exe")})
            File.Copy(f, Path.Combine(dir, Path.GetFileName(f)))
        Next
        File.WriteAllText(Path.Combine(dir, Kind & ".exe.config"), File.ReadAllText(Path.Combine(BinDir, Kind & ".exe.config")) _
                          .Replace("QUAVOVEX." & Kind, "QUAVOVEX." & Kind & ".VBTEST").Replace(OldPort, Port))
        Dim xml = XDocument.Load(Path.Combine(BinDir, XmlName))
        Edit(xml.Root)
        xml.Save(Path.Combine(dir, XmlName))
        RunServerExe(Path.Combine(dir, Kind & ".exe"), "/RegServer")
        Return dir
    End Function

    Private Shared Sub RemoveServer(ByVal Dir As String, ByVal Kind As String)
        RunServerExe(Path.Combine(Dir, Kind & ".exe"), "/UnregServer")
        Threading.Thread.Sleep(3000)
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>Writes Value to the item and waits until the item reads it back from the controller.</summary>
    Private Shared Function WriteReadsBack(ByVal Grp As OpcGroup, ByVal H As Integer, ByVal Value As Single, Optional ByVal Seconds As Integer = 40) As Boolean
        Dim errs() As Integer = Nothing
        Grp.Write({H}, {CObj(Value)}, errs)
        Assert.Equal(0, errs(0))
        Dim back = ReadUntil(Grp, {H}, Function(st) st(0).Quality = 192 AndAlso CSng(st(0).DataValue) = Value, Seconds)
        Return back(0).Quality = 192 AndAlso CSng(back(0).DataValue) = Value
    End Function

    ''' <summary>
    ''' An AFS server in update mode 2 (all due reads, then one write per tick) keeps reading its
    ''' tags: a setpoint written after the first reads comes back from the controller.
    ''' </summary>
    <Fact>
    Public Sub AfsServerInUpdateMode2KeepsReadingTags()
        Assert.True(CopiedServerTakesPHSetpoint("NBSAFS", "5111", "5117", "AfsOPC.xml",
                                                Sub(x)
                                                    x.Element("SYSCONFIG").Add(New XElement("item", New XAttribute("key", "update"), New XAttribute("value", "2")))
                                                    x.Element("DEVICELIST").Elements.Single(Function(e) e.@key = "maxdevices").@value = "1"
                                                End Sub, "AFS_1.pH.SP"))
    End Sub

    ''' <summary>
    ''' Copies the server Kind with its configuration changed by Edit (CopyServer), waits until the
    ''' pH setpoint Item reads good, and tells whether a new value written to it comes back from the
    ''' controller.
    ''' </summary>
    Private Shared Function CopiedServerTakesPHSetpoint(ByVal Kind As String, ByVal OldPort As String, ByVal Port As String, ByVal XmlName As String, ByVal Edit As Action(Of XElement), ByVal Item As String) As Boolean
        Dim dir = CopyServer(Kind, OldPort, Port, XmlName, Edit)
        Dim srv As New OpcServer
        Try
            Assert.Equal(0, srv.Connect("QUAVOVEX." & Kind & ".VBTEST"))
            Dim rc As Integer
            Dim grp = srv.AddGroup("test", True, 500, 1, rc)
            Dim hs = AddItems(grp, {Item})
            Dim st = ReadUntil(grp, hs, Function(s) s(0).Quality = 192 AndAlso CSng(s(0).DataValue) > 0)
            Assert.Equal(CShort(192), st(0).Quality)
            Return WriteReadsBack(grp, hs(0), If(CSng(st(0).DataValue) = 7.2F, 7.1F, 7.2F))
        Finally
            srv.Disconnect()
            RemoveServer(dir, Kind)
        End Try
    End Function

    ''' <summary>
    ''' A setpoint write to a BioFloPro controller that does not answer (ID 9) does not hold up the
    ''' writes queued behind it: a setpoint written next to BFP_1 reaches it and comes back (each
    ''' failed try waits out the controller's timeouts).
    ''' </summary>
    <Fact>
    Public Sub FailedBioFloProWriteDoesNotBlockLaterWrites()
        Dim dir = CopyServer("BIOFLOPROAB", "5113", "5118", "BioFloProAB.xml",
                             Sub(x)
                                 x.Element("Dev6").Elements.Single(Function(e) e.@key = "name").@value = "BFP_9"
                                 x.Element("Dev6").Elements.Single(Function(e) e.@key = "id").@value = "9"
                             End Sub)
        Dim srv As New OpcServer
        Try
            Assert.Equal(0, srv.Connect("QUAVOVEX.BIOFLOPROAB.VBTEST"))
            Dim rc As Integer
            Dim grp = srv.AddGroup("test", True, 500, 1, rc)
            Dim hs = AddItems(grp, {"BFP_9.Temp.SP", "BFP_1.Temp.SP"})
            Dim st = ReadUntil(grp, {hs(1)}, Function(s) s(0).Quality = 192 AndAlso CSng(s(0).DataValue) > 30)
            Assert.Equal(CShort(192), st(0).Quality)
            Dim errs() As Integer = Nothing
            grp.Write({hs(0)}, {CObj(36.0F)}, errs)
            Assert.Equal(0, errs(0))
            Assert.True(WriteReadsBack(grp, hs(1), If(CSng(st(0).DataValue) = 36.5F, 37.5F, 36.5F), 90))
        Finally
            srv.Disconnect()
            RemoveServer(dir, "BIOFLOPROAB")
        End Try
    End Sub

    ''' <summary>
    ''' A BioFloPro controller on the server's second port (BFP_2 moved to rtu1) takes a setpoint
    ''' written to its second loop.
    ''' </summary>
    <Fact>
    Public Sub BioFloProControllerOnTheSecondPortTakesTheSetpointOfItsSecondLoop()
        Assert.True(CopiedServerTakesPHSetpoint("BIOFLOPROAB", "5113", "5116", "BioFloProAB.xml",
                                                Sub(x) x.Element("Dev6").Elements.Single(Function(e) e.@key = "port").@value = "/tmp/bioreactor-controllers/rtu1",
                                                "BFP_2.pH.SP"))
    End Sub
End Class

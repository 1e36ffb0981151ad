Imports DbSetup

''' <summary>
''' One connection to an OPC server for the batch data logger: a group with the loops' items, whose
''' data changes go to the logger's UpdateLoopData (13 items a loop) or UpdateLoopDataQUAVOVEX (5
''' items a loop), one clsControllerGroup per controller, and the queued writes.
''' Client handle of a loop item = 100 + LoopID × items a loop + index, the index in the order of
''' AddLoopToServerGroup's tag arguments.
''' </summary>
Friend Class clsOPCClientConn
    Implements IDisposable

    ' Index of each written item in the handle layout.
    Private Const SP As Integer = 1, CM As Integer = 5, DB As Integer = 7, PG As Integer = 8, IG As Integer = 9, DG As Integer = 10

    Private moOPC As OPCDA.NET.OpcServer
    Private WithEvents moGrp As OPCDA.NET.OpcGroup
    Private moParent As clsBatchDataLogger
    Private msDBName As String
    Private mbConnected As Boolean = False
    Private miItems As Integer = 5
    Private moCtrls As New Dictionary(Of String, clsControllerGroup)
    ' LoopID → server handle of each of its items (0 = not served).
    Private moLoops As New Dictionary(Of Integer, Integer())
    ' LoopID → server handle of its Shutdown item.
    Private moSDItems As New Dictionary(Of Integer, Integer)
    ' Item index (or -1 for shutdown) → queued LoopID → value.
    Private moRequests As New Dictionary(Of Integer, Dictionary(Of Integer, Object))

    Public Sub New(ByVal Server As String, ByVal ProgID As String, ByVal DBName As String, ByVal Parent As clsBatchDataLogger)
        Dim rc As Integer
        msDBName = DBName
        moParent = Parent
        moOPC = New OPCDA.NET.OpcServer
        If Server = "LOCAL" Then rc = moOPC.Connect(ProgID) Else rc = moOPC.Connect(Server, ProgID)
        If OPC.HRESULTS.Failed(rc) Then
            Log("connect to " & Server & "\" & ProgID & " - " & rc)
            Exit Sub
        End If
        moGrp = moOPC.AddGroup("Loops", True, 1000, 0, rc)
        mbConnected = Not OPC.HRESULTS.Failed(rc)
        If mbConnected Then moGrp.AdviseIOPCDataCallback()
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return mbConnected
        End Get
    End Property

    ''' <summary>True when the controller has its group on this server.</summary>
    Public ReadOnly Property Item(ByVal EqName As String) As Boolean
        Get
            Return moCtrls.ContainsKey(EqName)
        End Get
    End Property

    Private Sub Log(ByVal Msg As String)
        If moParent.ErrLog IsNot Nothing Then moParent.ErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrorMsg, JalbeLia.JalbeLia.LogTargets.FileOnly, "Error in clsOPCClientConn." & Msg)
    End Sub

    ''' <summary>Adds the controller's group once; later calls for the same controller do nothing.</summary>
    Public Sub AddControllerGroup(ByVal EqName As String)
        If Not mbConnected Or moCtrls.ContainsKey(EqName) Then Exit Sub
        Dim grp As New clsControllerGroup(EqName, moCtrls.Count + 1, moOPC, moParent)
        moCtrls.Add(EqName, grp)
        If grp.CreateOPCGroup() Then grp.AddEquipmentItems()
    End Sub

    ''' <summary>Adds a loop's items (5 or 13 tags; empty tags are skipped) to the loops group.</summary>
    Public Function AddLoopToServerGroup(ByVal LoopID As Integer, ByVal ParamArray Tags() As String) As Boolean
        If Not mbConnected Then Return False
        miItems = Tags.Length
        Dim defs As New List(Of OPCDA.NET.OPCItemDef)
        For i As Integer = 0 To Tags.Length - 1
            If Tags(i) = "" Then Continue For
            Dim def As New OPCDA.NET.OPCItemDef
            def.AccessPath = ""
            def.ItemID = Tags(i)
            def.HandleClient = 100 + LoopID * miItems + i
            def.Active = True
            defs.Add(def)
        Next
        Dim results() As OPCDA.NET.OPCItemResult = Nothing
        Dim aHandles(Tags.Length - 1) As Integer
        moGrp.AddItems(defs.ToArray, results)
        For i As Integer = 0 To defs.Count - 1
            If OPC.HRESULTS.Failed(results(i).Error) Then
                Log("AddLoopToServerGroup " & defs(i).ItemID & " - " & results(i).Error)
            Else
                aHandles((defs(i).HandleClient - 100) Mod miItems) = results(i).HandleServer
            End If
        Next
        moLoops(LoopID) = aHandles
        Return True
    End Function

    ''' <summary>Adds the loop's write-only Shutdown item ("Equip.Loop.Shutdown"); True if the server has it.</summary>
    Public Function AddLoopSDItem(ByVal LoopID As Integer, ByVal LoopItem As String) As Boolean
        If Not mbConnected Then Return False
        Dim def As New OPCDA.NET.OPCItemDef
        def.AccessPath = ""
        def.ItemID = LoopItem & ".Shutdown"
        def.HandleClient = -LoopID
        def.Active = False
        Dim results() As OPCDA.NET.OPCItemResult = Nothing
        moGrp.AddItems(New OPCDA.NET.OPCItemDef() {def}, results)
        If OPC.HRESULTS.Failed(results(0).Error) Then Return False
        moSDItems(LoopID) = results(0).HandleServer
        Return True
    End Function

    Private Sub moGrp_DataChanged(ByVal sender As Object, ByVal e As OPCDA.NET.DataChangeEventArgs) Handles moGrp.DataChanged
        For Each st As OPCDA.NET.OPCItemState In e.sts
            If st.HandleClient < 100 Then Continue For
            If miItems = 13 Then
                moParent.UpdateLoopData(st.HandleClient, st.DataValue, st.Quality, Date.FromFileTimeUtc(st.TimeStamp))
            Else
                moParent.UpdateLoopDataQUAVOVEX(st.HandleClient, st.DataValue, st.Quality, Date.FromFileTimeUtc(st.TimeStamp))
            End If
        Next
    End Sub

#Region "Change requests and writes"

    ' Requests for loops of other servers are dropped here, as every client gets every request.
    Private Sub AddRequest(ByVal Index As Integer, ByVal LoopID As Integer, ByVal Value As Object)
        If Index < 0 Then
            If Not moSDItems.ContainsKey(LoopID) Then Exit Sub
        ElseIf Not moLoops.ContainsKey(LoopID) OrElse Index >= moLoops(LoopID).Length OrElse moLoops(LoopID)(Index) = 0 Then
            Exit Sub
        End If
        If Not moRequests.ContainsKey(Index) Then moRequests(Index) = New Dictionary(Of Integer, Object)
        moRequests(Index)(LoopID) = Value
    End Sub

    ' Writes the queued values of one item kind and empties the queue; False if any write fails.
    Private Function WriteRequests(ByVal Index As Integer) As Boolean
        If Not moRequests.ContainsKey(Index) OrElse moRequests(Index).Count = 0 Then Return True
        Dim reqs As Dictionary(Of Integer, Object) = moRequests(Index)
        moRequests.Remove(Index)
        Dim aHandles(reqs.Count - 1) As Integer
        Dim values(reqs.Count - 1) As Object
        Dim errs() As Integer = Nothing
        Dim i As Integer = 0
        For Each kv As KeyValuePair(Of Integer, Object) In reqs
            If Index < 0 Then aHandles(i) = moSDItems(kv.Key) Else aHandles(i) = moLoops(kv.Key)(Index)
            values(i) = kv.Value
            i += 1
        Next
        moGrp.Write(aHandles, values, errs)
        For Each iErr As Integer In errs
            If iErr <> 0 Then Return False
        Next
        Return True
    End Function

    Public Sub AddSPChgRequest(ByVal LoopID As Integer, ByVal Value As Single)
        AddRequest(SP, LoopID, Value)
    End Sub

    Public Sub AddPGainChgRequest(ByVal LoopID As Integer, ByVal Value As Single)
        AddRequest(PG, LoopID, Value)
    End Sub

    Public Sub AddIGainChgRequest(ByVal LoopID As Integer, ByVal Value As Single)
        AddRequest(IG, LoopID, Value)
    End Sub

    Public Sub AddDGainChgRequest(ByVal LoopID As Integer, ByVal Value As Single)
        AddRequest(DG, LoopID, Value)
    End Sub

    Public Sub AddDBGainChgRequest(ByVal LoopID As Integer, ByVal Value As Single)
        AddRequest(DB, LoopID, Value)
    End Sub

    Public Sub AddCntrlModeChgRequest(ByVal LoopID As Integer, ByVal Value As Single)
        AddRequest(CM, LoopID, Value)
    End Sub

    Public Sub AddSDChgRequest(ByVal LoopID As Integer, ByVal Shutdown As Boolean)
        AddRequest(-1, LoopID, If(Shutdown, 1, 0))
    End Sub

    Public Function WriteSetpoints() As Boolean
        Return WriteRequests(SP)
    End Function

    Public Function WritePGain() As Boolean
        Return WriteRequests(PG)
    End Function

    Public Function WriteIGain() As Boolean
        Return WriteRequests(IG)
    End Function

    Public Function WriteDGain() As Boolean
        Return WriteRequests(DG)
    End Function

    Public Function WriteDBGain() As Boolean
        Return WriteRequests(DB)
    End Function

    Public Function WriteCntrlMode() As Boolean
        Return WriteRequests(CM)
    End Function

    Public Function WriteShutdown() As Boolean
        Return WriteRequests(-1)
    End Function

#End Region

#Region "Controllers"

    Public Function LockController(ByVal EqName As String, ByVal Lock As Boolean) As Boolean
        If Not moCtrls.ContainsKey(EqName) Then Return False
        Return moCtrls(EqName).WriteLock(Lock)
    End Function

    Public Sub UnlockAllControllers()
        For Each grp As clsControllerGroup In moCtrls.Values
            If grp.Lockable Then grp.WriteLock(False)
        Next
    End Sub

    ''' <summary>Reads the controllers' items from the server's cache.</summary>
    Public Sub RefreshItems()
        For Each grp As clsControllerGroup In moCtrls.Values
            grp.RefreshItems()
        Next
    End Sub

    ''' <summary>Writes what the controllers report into their Equipment rows, when it changed.</summary>
    Public Sub RefreshControllerItems(ByVal DB As DatabaseSetup, ByVal DBName As String)
        Dim arl As New ArrayList
        DB.GetDb(arl, DBName, "Equipment")
        For Each eq As Equipment In arl
            If Not moCtrls.ContainsKey(eq.EquipmentName) Then Continue For
            Dim grp As clsControllerGroup = moCtrls(eq.EquipmentName)
            Dim sLock As String = If(grp.Locked, "1", "0")
            If eq.CtrlVer = grp.CtrlVer And eq.Name = grp.CtrlName And eq.Type = grp.CtrlType And eq.SoftVer = grp.SoftVer _
                And eq.Lock = sLock And eq.DeviceLockable = grp.Lockable And eq.Locked = grp.Locked Then Continue For
            eq.CtrlVer = grp.CtrlVer
            eq.Name = grp.CtrlName
            eq.Type = grp.CtrlType
            eq.SoftVer = grp.SoftVer
            eq.Lock = sLock
            eq.DeviceLockable = grp.Lockable
            eq.Locked = grp.Locked
            DB.UpdateDb(eq, DBName, "Equipment")
        Next
    End Sub

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each grp As clsControllerGroup In moCtrls.Values
            grp.Dispose()
        Next
        moCtrls.Clear()
        If moGrp IsNot Nothing Then moOPC.RemoveGroup(moGrp, True)
        moGrp = Nothing
        moOPC.Disconnect()
        mbConnected = False
    End Sub

End Class

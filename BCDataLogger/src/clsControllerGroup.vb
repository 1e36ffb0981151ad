''' <summary>
''' Wraps one OPC group holding five items (lock, controller version, name, software version and
''' type) for a single named controller, keeping their last good values in fields exposed by
''' read-only properties. Callers construct it, call CreateOPCGroup and then AddEquipmentItems, and
''' only afterwards use RefreshItems or WriteLock, since both depend on the group and handles those
''' calls set up. The moHandles dictionary maps fixed client handles 1 to 5 to the server handles
''' returned for accepted items, and reading, writing and Dispose all work from it. Until a good
''' read arrives, the string properties report "None" and the flags report False.
''' </summary>
Friend Class clsControllerGroup
    Implements IDisposable

    ''' <summary>
    ''' Prefix for the group name and every item ID, e.g. "Mixer1" gives group "Mixer1Items" and
    ''' item "Mixer1.Lock".
    ''' </summary>
    Private msCtrlName As String
    Private miGrpHandle As Integer
    Private moGrp As OPCDA.NET.OpcGroup = Nothing
    Private moOPC As OPCDA.NET.OpcServer
    Private moParent As clsBatchDataLogger
    Private msSoftVer As String = "None"
    Private msCtrlVer As String = "None"
    Private mbLocked As Boolean = False
    Private msType As String = "None"
    Private mbLockable As Boolean = False
    Private msName As String = "None"
    ''' <summary>
    ''' Holds only items the server accepted, so it has between zero and five entries, keyed by
    ''' client handle 1 to 5.
    ''' </summary>
    Private moHandles As Dictionary(Of Integer, Integer)

#Region "Properties"

    Public ReadOnly Property SoftVer() As String
        Get
            Return msSoftVer
        End Get
    End Property

    ''' <summary>
    ''' Returns the value read from the controller's .Name item, not the name passed to the
    ''' constructor.
    ''' </summary>
    Public ReadOnly Property CtrlName() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property CtrlVer() As String
        Get
            Return msCtrlVer
        End Get
    End Property

    Public ReadOnly Property CtrlType() As String
        Get
            Return msType
        End Get
    End Property

    ''' <summary>
    ''' Becomes True only when the .Lock item, index 0 in AddEquipmentItems, was accepted by the
    ''' server.
    ''' </summary>
    Public ReadOnly Property Lockable() As Boolean
        Get
            Return mbLockable
        End Get
    End Property

    ''' <summary>
    ''' Setting changes only the local flag; nothing is written to the server, and the next good
    ''' read of the lock item in RefreshItems replaces it.
    ''' </summary>
    Public Property Locked() As Boolean
        Get
            Return mbLocked
        End Get
        Set(ByVal value As Boolean)
            'Use the Lock property
            mbLocked = value
        End Set
    End Property

#End Region

    Public Sub New(ByVal CtrlName As String, ByVal GrpHandle As Integer, ByVal OpcSvr As OPCDA.NET.OpcServer, ByVal Parent As clsBatchDataLogger)
        MyBase.New()

        msCtrlName = CtrlName
        miGrpHandle = GrpHandle
        moOPC = OpcSvr
        moParent = Parent
        moHandles = New Dictionary(Of Integer, Integer)
    End Sub

    ''' <summary>
    ''' This function creates the OPC Group for our use.  This function returns TRUE if successful.
    ''' </summary>
    Public Function CreateOPCGroup() As Boolean
        Dim iRetVal As Integer

        ' The group is created inactive; AddEquipmentItems activates it once items exist, and
        ' iRetVal receives the result code checked below.
        moGrp = moOPC.AddGroup(msCtrlName & "Items", False, 2000, miGrpHandle, iRetVal)

        If OPC.HRESULTS.Failed(iRetVal) Then
            ' The message box blocks until dismissed, and only then is the error written to the
            ' parent's log, when both parent and log exist.
            MsgBox("Error " & iRetVal.ToString & " at CreateOPCGroup.", _
                MsgBoxStyle.OkOnly, "Batch Data Logger")
            If Not moParent Is Nothing Then
                If Not moParent.ErrLog Is Nothing Then
                    moParent.ErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrorMsg, _
                        JalbeLia.JalbeLia.LogTargets.FileOnly, _
                        "Error in clsControllerGroup.CreateOPCGroup - " & iRetVal.ToString)
                End If
            End If
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' This function adds all of the items for this equipment to the group.  Returns true if successful.
    ''' </summary>
    Public Function AddEquipmentItems() As Boolean
        Dim aItems() As OPCDA.NET.OPCItemDef
        Dim aResults() As OPCDA.NET.OPCItemResult
        Dim i As Integer
        Dim iCount As Integer = 0

        ' ReDim with upper bound 4 gives five slots; each client handle is its index plus one, and
        ' RefreshItems relies on those numbers.
        ReDim aItems(4)
        aItems(0) = New OPCDA.NET.OPCItemDef
        aItems(0).AccessPath = ""
        aItems(0).ItemID = msCtrlName & ".Lock"
        aItems(0).HandleClient = 1
        aItems(0).Active = True

        aItems(1) = New OPCDA.NET.OPCItemDef
        aItems(1).AccessPath = ""
        aItems(1).ItemID = msCtrlName & ".CtrlVer"
        aItems(1).HandleClient = 2
        aItems(1).Active = True

        aItems(2) = New OPCDA.NET.OPCItemDef
        aItems(2).AccessPath = ""
        aItems(2).ItemID = msCtrlName & ".Name"
        aItems(2).HandleClient = 3
        aItems(2).Active = True

        aItems(3) = New OPCDA.NET.OPCItemDef
        aItems(3).AccessPath = ""
        aItems(3).ItemID = msCtrlName & ".SoftVer"
        aItems(3).HandleClient = 4
        aItems(3).Active = True

        aItems(4) = New OPCDA.NET.OPCItemDef
        aItems(4).AccessPath = ""
        aItems(4).ItemID = msCtrlName & ".Type"
        aItems(4).HandleClient = 5
        aItems(4).Active = True

        ' The server returns one result per definition in the same order, which lets the loop
        ' below pair aItems(i) with aResults(i).
        moGrp.AddItems(aItems, aResults)

        ' Partial success is kept: if only CtrlVer and Name are accepted, moHandles holds keys 2
        ' and 3, iCount is 2, the function returns True, and Lockable stays False.
        For i = 0 To 4
            If Not OPC.HRESULTS.Failed(aResults(i).Error) Then
                moHandles.Add(aItems(i).HandleClient, aResults(i).HandleServer)
                iCount += 1
                If i = 0 Then mbLockable = True
            End If
        Next

        ' The group is activated and the data callback advised only when at least one item was
        ' registered; otherwise it stays inactive.
        If iCount > 0 Then
            moGrp.Active = True
            moGrp.AdviseIOPCDataCallback()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Refreshes the items in this group.
    ''' </summary>
    Public Sub RefreshItems()
        Dim aHandles() As Integer
        Dim oItms() As OPCDA.NET.OPCItemState
        Dim i As Integer = 0
        Dim iHandle As Integer

        ' The array has one slot per registered server handle, filled below in dictionary order.
        ReDim aHandles(moHandles.Count - 1)

        Try
            If (Not moOPC Is Nothing) And (Not moGrp Is Nothing) Then
                For Each iHandle In moHandles.Values
                    aHandles(i) = iHandle
                    i += 1
                Next

                ' Values come from the server's cache; each result carries its client handle, so
                ' results are matched by handle rather than by position.
                moGrp.Read(OPCDA.OPCDATASOURCE.OPC_DS_CACHE, aHandles, oItms)

                If Not oItms Is Nothing Then
                    For i = 0 To oItms.Length - 1
                        If oItms(i).Quality = 192 Then
                            'Only update values that are good
                            Select Case oItms(i).HandleClient
                                Case 1
                                    'Lock
                                    If IsNumeric(oItms(i).DataValue) Then
                                        ' Threshold on the numeric value: 1 gives True, 0 or 0.4
                                        ' gives False, and a non-numeric value gives False at the
                                        ' Else branch.
                                        If (CSng(oItms(i).DataValue)) > 0.5 Then
                                            mbLocked = True
                                        Else
                                            mbLocked = False
                                        End If
                                    Else
                                        mbLocked = False
                                    End If
                                Case 2
                                    'CtrlVer
                                    msCtrlVer = CStr(oItms(i).DataValue)
                                Case 3
                                    'Name
                                    msName = CStr(oItms(i).DataValue)
                                Case 4
                                    'SoftVer
                                    msSoftVer = CStr(oItms(i).DataValue)
                                Case 5
                                    'Type
                                    msType = CStr(oItms(i).DataValue)
                            End Select
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' On any exception the fields keep their previous values and the error goes only to
            ' the log file.
            If Not moParent.ErrLog Is Nothing Then
                moParent.ErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrorMsg, _
                    JalbeLia.JalbeLia.LogTargets.FileOnly, _
                    "Error in clsControllerGroup.RefreshItems - " & ex.ToString)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This function writes to the masters Lock OPC servers so we can tell it we are going away.
    ''' </summary>
    ''' <param name="Lock">TRUE = Locked; FALSE = Unlocked</param>
    ''' <returns>TRUE if succeeded.</returns>
    Public Function WriteLock(ByVal Lock As Boolean) As Boolean
        Dim oErrs() As Integer
        Dim aHandles(0) As Integer
        Dim aVals(0) As Object
        ReDim oErrs(0)

        If moGrp Is Nothing Then Return False
        If moHandles Is Nothing Then Return False

        Try
            ' If the lock item was not accepted, key 1 is absent, the lookup throws, and the Catch
            ' below returns False.
            aHandles(0) = moHandles.Item(1)
            If Lock Then
                ' Writes 1 or 0, which RefreshItems reads back through its greater-than-0.5 test.
                aVals(0) = 1
            Else : aVals(0) = 0
            End If

            moGrp.Write(aHandles, aVals, oErrs)

            ' Only a per-item error code of zero counts as success.
            If oErrs(0) = 0 Then
                Return True
            Else : Return False
            End If

        Catch ex As Exception
            If (Not moParent Is Nothing) AndAlso (Not moParent.ErrLog Is Nothing) Then
                moParent.ErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrorMsg, _
                    JalbeLia.JalbeLia.LogTargets.FileOnly, _
                    "Error in ControllerGroup.WriteLock - " & ex.ToString)
            End If
            Return False
        End Try

    End Function

#Region " IDisposable Support "
    ''' <summary>
    ''' Set at the end of Dispose whether or not cleanup ran, so later calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Registered items are removed by their server handles before the group itself is
            ' removed from the server.
            If (Not moGrp Is Nothing) And (Not moHandles Is Nothing) Then
                Dim aHandles() As Integer
                Dim aErrs() As Integer
                Dim iHandle As Integer
                Dim i As Integer

                If moHandles.Count > 0 Then
                    ReDim aHandles(moHandles.Count - 1)
                    ReDim aErrs(moHandles.Count - 1)

                    i = 0
                    For Each iHandle In moHandles.Values
                        aHandles(i) = iHandle
                        i += 1
                    Next

                    moGrp.RemoveItems(aHandles, aErrs)
                End If

                moOPC.RemoveGroup(moGrp, True)

                ' With the group cleared, WriteLock returns False and RefreshItems skips its read.
                moGrp = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

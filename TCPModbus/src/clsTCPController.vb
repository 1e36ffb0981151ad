' Models one networked device: its name and ID, its host address and port, and a set of control
' loops keyed by loop name. It also holds two device-wide OPC items, one for unit information and
' a writable lock flag. Loops are added by name and found either by name through the dictionary or
' by number through a linear scan. Port and address stay at -1 and empty until callers such as
' clsCfgRdr set them.
Imports System.Math

Public Class clsTCPController
    Private msName As String = ""
    Private miDevID As Integer = -1
    Private moOPCLoops As Dictionary(Of String, clsQUAVOVEXLoop) = Nothing
    Private miTCPPort As Integer = -1
    Private msIPAddr As String = ""
    Private moUnitInfo As clsNBSOPCItem
    Private moOITLocked As clsNBSOPCItem
    Public Sub New(ByVal Name As String, ByVal ID As Integer)
        msName = Name
        miDevID = ID
        moOPCLoops = New Dictionary(Of String, clsQUAVOVEXLoop)
        moUnitInfo = New clsNBSOPCItem("Unit Information")
        moUnitInfo.Writeable = False
        moUnitInfo.DataType = "STRING"
        moOITLocked = New clsNBSOPCItem("Lock")
        moOITLocked.Writeable = True
        moOITLocked.DataType = "BOOL"
    End Sub
#Region "Public Methods"
    ''' <summary>
    ''' A name already present keeps its existing loop and number and the new number is discarded,
    ''' so renumbering must go through the loop's LoopNum.
    ''' </summary>
    Public Sub AddOPCLoop(ByVal LpName As String, ByVal LpNum As Integer)
        Dim theLoop As clsQUAVOVEXLoop
        If moOPCLoops.ContainsKey(LpName) = False Then
            theLoop = New clsQUAVOVEXLoop(LpName, LpNum)
            moOPCLoops.Add(LpName, theLoop)
        End If
    End Sub
    Public Sub RemoveLoop(ByVal LpName As String)
        If moOPCLoops.ContainsKey(LpName) = True Then
            moOPCLoops.Remove(LpName)
        End If
    End Sub
    Public Function GetLoopByName(ByVal LpName As String) As clsQUAVOVEXLoop
        If moOPCLoops.ContainsKey(LpName) = True Then
            GetLoopByName = moOPCLoops.Item(LpName)
        Else
            GetLoopByName = Nothing
        End If
    End Function
    ''' <summary>
    ''' Scans every loop and returns the first whose number matches, in the dictionary's enumeration
    ''' order; with duplicate numbers the later loops are never returned, and no match returns
    ''' Nothing.
    ''' </summary>
    Public Function GetLoopByNumber(ByVal LpNum As Integer) As clsQUAVOVEXLoop
        For Each Nm As String In moOPCLoops.Keys
            If moOPCLoops.Item(Nm).LoopNum = LpNum Then
                GetLoopByNumber = moOPCLoops.Item(Nm)
                Exit Function
            End If
        Next
        GetLoopByNumber = Nothing
    End Function
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Returns the live dictionary rather than a copy, so changes by callers affect this
    ''' controller.
    ''' </summary>
    Public ReadOnly Property Loops As Dictionary(Of String, clsQUAVOVEXLoop)
        Get
            Loops = moOPCLoops
        End Get
    End Property
    Public ReadOnly Property ControllerName As String
        Get
            ControllerName = msName
        End Get
    End Property
    Public ReadOnly Property ControllerID As Integer
        Get
            ControllerID = miDevID
        End Get
    End Property
    Public ReadOnly Property UnitInfo As clsNBSOPCItem
        Get
            UnitInfo = moUnitInfo
        End Get
    End Property
    Public ReadOnly Property OITLocked As clsNBSOPCItem
        Get
            OITLocked = moOITLocked
        End Get
    End Property
    Public Property TCPPort As Integer
        Get
            TCPPort = miTCPPort
        End Get
        Set(ByVal value As Integer)
            miTCPPort = value
        End Set
    End Property
    Public Property IPAddress As String
        Get
            IPAddress = msIPAddr
        End Get
        Set(ByVal value As String)
            msIPAddr = value
        End Set
    End Property

#End Region

End Class

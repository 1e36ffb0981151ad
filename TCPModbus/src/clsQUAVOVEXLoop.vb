' Represents one control loop as a named, numbered set of OPC items keyed by item name. The
' constructor always creates the same fourteen items with fixed write permissions and type tags,
' and later code can add or remove items by name. Lookups return Nothing for unknown names. The
' OPCItems property exposes the live dictionary, so callers that change it change the loop.
Imports System.Math

Public Class clsQUAVOVEXLoop
    Private msLpName As String = ""
    Private miLpNum As Integer
    Private mfPV As Single
    Private mfSP As Single
    Private mfOU As Single
    Private mdPumpTot As Single
    Private mfPGain As Single
    Private mfIGain As Single
    Private mfDGain As Single
    Private mfDeadBand As Single
    Private msMode As String
    Private miMdNm As Integer
    Private msUnits As String
    Private mbShutDn As Boolean
    ''' <summary>
    ''' Keys use the default case-sensitive comparer, so "pv" and "PV" would be separate items.
    ''' </summary>
    Private moOPCItems As Dictionary(Of String, clsNBSOPCItem)
    ''' <summary>
    ''' PV, SP, OU and Mode take the loop number; the other ten items are never given one, so their
    ''' LoopNum stays 0.
    ''' </summary>
    Public Sub New(ByVal LpName As String, ByVal LpNum As Integer)
        Dim item As clsNBSOPCItem
        msLpName = LpName
        miLpNum = LpNum
        moOPCItems = New Dictionary(Of String, clsNBSOPCItem)
        item = New clsNBSOPCItem("PV")
        item.LoopNum = LpNum
        item.Writeable = False
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("SP")
        item.LoopNum = LpNum
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("OU")
        item.LoopNum = LpNum
        item.Writeable = False
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("Mode")
        item.LoopNum = LpNum
        item.Writeable = False
        item.DataType = "STRING"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("CtrlMode")
        ' From here on, every item except Units and Total is writable, so clients can change
        ' control mode, shutdown, tuning gains, deadband and setpoint limits.
        item.Writeable = True
        item.DataType = "INT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("Units")
        item.Writeable = False
        item.DataType = "STRING"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("Total")
        item.Writeable = False
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("Shutdown")
        item.Writeable = True
        item.DataType = "BOOL"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("PGain")
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("IGain")
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("DGain")
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("DeadBand")
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("SPLowLim")
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
        item = New clsNBSOPCItem("SPHighLim")
        item.Writeable = True
        item.DataType = "FLOAT"
        moOPCItems.Add(item.Name, item)
    End Sub
#Region "Public Properties"
    Public ReadOnly Property OPCItems As Dictionary(Of String, clsNBSOPCItem)
        Get
            OPCItems = moOPCItems
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Skips names already present, since Dictionary.Add would throw on a duplicate; a new item has
    ''' loop number 0, an empty DataType and Writeable False.
    ''' </summary>
    Public Sub AddOPCItem(ByVal Name As String)
        Dim item As clsNBSOPCItem
        If moOPCItems.ContainsKey(Name) = False Then
            item = New clsNBSOPCItem(Name)
            moOPCItems.Add(Name, item)
        End If
    End Sub
    ''' <summary>
    ''' Removing an unknown name does nothing.
    ''' </summary>
    Public Sub RemoveOPCItem(ByVal Name As String)
        If moOPCItems.ContainsKey(Name) = True Then
            moOPCItems.Remove(Name)
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when the name is absent, so callers must check before use.
    ''' </summary>
    Public Function GetOPCItem(ByVal Name As String) As clsNBSOPCItem
        If moOPCItems.ContainsKey(Name) = True Then
            GetOPCItem = moOPCItems.Item(Name)
        Else
            GetOPCItem = Nothing
        End If
    End Function
#End Region

#Region "Public Properties"
    Public ReadOnly Property LoopName As String
        Get
            LoopName = msLpName
        End Get
    End Property
    ''' <summary>
    ''' Changing the number here does not update the LoopNum of the items created with the old
    ''' number.
    ''' </summary>
    Public Property LoopNum As Integer
        Get
            LoopNum = miLpNum
        End Get
        Set(ByVal value As Integer)
            miLpNum = value
        End Set
    End Property
#End Region

End Class

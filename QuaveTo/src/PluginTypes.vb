' The plug-in's own types that AfsClass, ModbusClass and BioFloProAB use and the first commit does
' not hold, written from their users.
Namespace QuaveTo

    ''' <summary>One item of a loop: the item name's last part and its starting value.</summary>
    Public Class ItemDef
        Public ID As String
        Public Value As Object

        Public Sub New(ByVal id As String, ByVal value As Object)
            Me.ID = id
            Me.Value = value
        End Sub
    End Class

    ''' <summary>One controller loop as read from the configuration.</summary>
    Public Class LOOPDEF
        Public ID As Integer
        Public name As String
        Public Units As String
        Public Offset As Integer
        Public Key As String
        Public SP As String
        Public Status As Integer
        Public active As Boolean
        Public TagUpdate(7, 6) As Integer
    End Class

    ''' <summary>One controller as read from the configuration, with its polling state.</summary>
    Public Class DEVICEDEF
        Public name As String
        Public portname As String
        Public baudrate As String
        Public databits As String
        Public stopbits As String
        Public parity As String
        Public ID As Integer
        Public loopsperdevice As Integer
        Public numloops As Integer
        Public comfail As Integer
        Public TempSensErrTry As Integer
        Public SPLoopCount As Integer
        Public channel As Integer
        Public UnitInfo As Boolean
        Public LoopShutdown As Boolean
        Public LockOption As Boolean
        Public TagStatus(7) As Integer
        Public TagUpdate(7, 5) As Integer
        Public Loops As New List(Of LOOPDEF)
    End Class

    ''' <summary>What an item handle stands for: device, loop and field.</summary>
    Public Structure DEVICEHANDLE
        Public Field As Integer
        Public LoopIndex As Integer
        Public device As Integer
        Public ID As Integer
        Public LoopName As String
        Public channel As Integer
        Public mode As Integer
        Public Offset As Integer
        Public LoopNum As Integer
    End Structure

    ''' <summary>One queued client write.</summary>
    Public Structure WRITEDATA
        Public ID As String
        Public mode As Integer
        Public newval As String
        Public index As Integer
        Public value As String
        Public Quality As Short
        Public tries As Integer
        Public channel As Integer
        Public offset As Integer
        Public loopname As String
    End Structure

    Public Enum OPCAccessRights
        OPC_READABLE = 1
        OPC_WRITEABLE = 2
        OPC_READWRITEABLE = 3
    End Enum

    Public Module OPCConstants
        Public Const OPC_QUALITY_GOOD As Short = &HC0
        Public Const OPC_LIMIT_OK As Short = 0
    End Module

End Namespace

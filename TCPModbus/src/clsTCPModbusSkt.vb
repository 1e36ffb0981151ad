Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' Modbus TCP link to one networked controller (MBAP header, unit ID = the controller ID). On
''' creation it connects and reads one loop-name register per loop from 1092 on: each value is the
''' index of a "name,units" item of LoopConfig.xml (beside this library), counted from 0. The named
''' loops go into Controller.Loops with LoopNum = their register; "NA" and "NoLp..." mean no loop.
''' HostName is "host" or "host:port"; the port is 502 unless given.
''' </summary>
Public Class clsTCPModbusSkt
    Implements IDisposable

    Private Const MODBUSPORT As Integer = 502
    Private Const LOOPNAMESTARTADDRESS As Integer = 1092
    Private Const MAXLOOPS As Integer = 32
    Private Const TIMEOUTMS As Integer = 2000

    Private moClient As TcpClient
    Private moController As clsTCPController
    Private mbConnected As Boolean = False

    Public Sub New(ByVal Name As String, ByVal ID As Integer, ByVal HostName As String)
        Dim hostPort As String() = HostName.Split(":"c)
        moController = New clsTCPController(Name, ID)
        moController.IPAddress = hostPort(0)
        moController.TCPPort = If(hostPort.Length > 1, CInt(hostPort(1)), MODBUSPORT)
        Try
            moClient = New TcpClient
            If moClient.ConnectAsync(hostPort(0), moController.TCPPort).Wait(TIMEOUTMS) Then
                moClient.ReceiveTimeout = TIMEOUTMS
                FillLoops(ReadRegisters(LOOPNAMESTARTADDRESS, MAXLOOPS))
                mbConnected = True
            End If
        Catch ex As Exception
            mbConnected = False
        End Try
    End Sub

    Public ReadOnly Property Connected As Boolean
        Get
            Connected = mbConnected
        End Get
    End Property

    Public ReadOnly Property TCPPort As Integer
        Get
            TCPPort = moController.TCPPort
        End Get
    End Property

    Public ReadOnly Property Controller As clsTCPController
        Get
            Controller = moController
        End Get
    End Property

    ''' <summary>
    ''' Function 3: returns Count register values; throws when the controller does not answer.
    ''' </summary>
    Private Function ReadRegisters(ByVal Addr As Integer, ByVal Count As Integer) As Integer()
        Dim request As Byte() = {0, 1, 0, 0, 0, 6, CByte(moController.ControllerID), 3, CByte(Addr >> 8), CByte(Addr And &HFF), 0, CByte(Count)}
        Dim stream As NetworkStream = moClient.GetStream
        stream.Write(request, 0, request.Length)
        Dim reply(8 + 2 * Count) As Byte
        Dim got As Integer = 0
        Do While got < reply.Length
            Dim n As Integer = stream.Read(reply, got, reply.Length - got)
            If n = 0 Then Throw New IOException("connection closed")
            got += n
        Loop
        If reply(7) <> 3 Then Throw New IOException("Modbus exception " & reply(8).ToString)
        Dim values(Count - 1) As Integer
        For i As Integer = 0 To Count - 1
            values(i) = CInt(reply(9 + 2 * i)) << 8 Or reply(10 + 2 * i)
        Next
        Return values
    End Function

    Private Sub FillLoops(ByVal NameIndex As Integer())
        Dim oLoopConfig As New Global.ABModbusCom.LoopConfig
        Dim lNames As New Microsoft.VisualBasic.Collection
        oLoopConfig.FileName = Path.Combine(Path.GetDirectoryName(GetType(clsTCPModbusSkt).Assembly.Location), "LoopConfig.xml")
        oLoopConfig.GetLoopNames(lNames)
        For n As Integer = 0 To NameIndex.Length - 1
            Dim name As String = CStr(lNames.Item(NameIndex(n) + 1)).Split(","c)(0)
            If name <> "NA" And Not name.StartsWith("NoLp") Then moController.AddOPCLoop(name, n)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mbConnected = False
        If moClient IsNot Nothing Then moClient.Close()
    End Sub

End Class

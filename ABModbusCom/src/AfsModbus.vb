Option Explicit On

Imports System.IO.Ports
Imports System.Threading

Namespace Global.NbsAfsModbus

    ''' <summary>
    ''' Serial driver for the controllers, in one of two protocols:
    ''' AFS: the address byte 128 + ID, then an ASCII command ending in CR. A read ("RP" PV, "RS" SP,
    ''' "RO" outputs, "RU" units, "RM" modes, "RN" loop names, "RL" lock, "RI" unit information) is
    ''' answered by the command, 8 spaces and fixed 7-character fields (6 characters and a space),
    ''' ending in CR. A write ("MS" setpoints, "SD" loop shutdown, "LK" lock) is an 81-character
    ''' message with the value of loop n at column 10 + 7n and CR at column 80; it is answered by the
    ''' command and CR.
    ''' ModbusRTU: the register map of ABModbusCom (62 loops), plus the unit information as ASCII
    ''' in registers 1300 to 1339 and loop shutdown at 1400 + n.
    ''' Every read and write returns True on error; Open returns True when the port is open.
    ''' </summary>
    Public Class AfsModbus

        Public Enum NbsProtocols
            AFS
            ModbusRTU
        End Enum

        Private Const MAXTRIES As Integer = 5
        Private Const MAXLOOPS As Integer = 62
        Private Const AFSFIELDS As Integer = 10
        Private Const AFSADDR As Integer = 128
        Private Const ACTUALSTARTADDRESS As Integer = 720
        Private Const SETPOINTSTARTADDRESS As Integer = 844
        Private Const CONTROLOUTPUTSTARTADDRESS As Integer = 968
        Private Const LOOPNAMESTARTADDRESS As Integer = 1092
        Private Const CONTROLMODESTARTADDRESS As Integer = 1154
        Private Const READLOCKDOWNADDRESS As Integer = 1217
        Private Const WRITELOCKDOWNADDRESS As Integer = 497
        Private Const WRITESPSTARTADDRESS As Integer = 124
        Private Const WRITESPINDEXADDRESS As Integer = 500
        Private Const WRITESUCESSADDRESS As Integer = 1220
        Private Const UNITINFOADDRESS As Integer = 1300
        Private Const UNITINFOREGISTERS As Integer = 40
        Private Const SHUTDOWNSTARTADDRESS As Integer = 1400

        Private mSerialCom As New SerialPort
        Private mProtocol As NbsProtocols = NbsProtocols.ModbusRTU
        Private Logger As JalbeLia.JalbeLia
        Private objCRC As New NbsCRC
        Private RxMsg As String = ""
        Private RxListData As New List(Of Object)
        Private mUnits As New List(Of Object)
        Private mUnitName As String = ""
        Private mUnitType As String = ""
        Private mMainVer As String = ""
        Private mCtrlVer As String = ""
        Private mPortOpenFlag As Boolean

        ''' <summary>
        ''' A Nothing logger falls back to a file logger of its own, as ABModbusCom does.
        ''' </summary>
        Public Sub New(ByVal sLogger As JalbeLia.JalbeLia)
            Logger = If(sLogger, New JalbeLia.JalbeLia("AfsModbus.txt", "AFS/Modbus com log"))
            mSerialCom.ReadTimeout = 650
        End Sub

        ''' <summary>
        ''' Protocol "AFS" selects AFS, any other ("MOD", "Modbus") Modbus RTU. The port is set up
        ''' and ready to Open.
        ''' </summary>
        Public Sub New(ByVal Port As String, ByVal Protocol As String)
            Me.New(CType(Nothing, JalbeLia.JalbeLia))
            If Protocol.ToUpper = "AFS" Then mProtocol = NbsProtocols.AFS
            mSerialCom.PortName = Port
            SetupPort()
        End Sub

#Region " Properties "

        Public Property Protocol() As NbsProtocols
            Get
                Return mProtocol
            End Get
            Set(ByVal Value As NbsProtocols)
                mProtocol = Value
            End Set
        End Property

        Public Property PortName() As String
            Get
                Return mSerialCom.PortName
            End Get
            Set(ByVal Value As String)
                If Not mSerialCom.IsOpen Then mSerialCom.PortName = Value
            End Set
        End Property

        Public Property ReadTimeout() As Integer
            Get
                Return mSerialCom.ReadTimeout
            End Get
            Set(ByVal Value As Integer)
                mSerialCom.ReadTimeout = Value
            End Set
        End Property

        Public Property PortOpenFlag() As Boolean
            Get
                Return mPortOpenFlag
            End Get
            Set(ByVal Value As Boolean)
                mPortOpenFlag = Value
            End Set
        End Property

        Public ReadOnly Property IsOpen() As Boolean
            Get
                Return mSerialCom.IsOpen
            End Get
        End Property

        Public ReadOnly Property ReadMsg() As String
            Get
                Return RxMsg
            End Get
        End Property

        Public ReadOnly Property ReadMsgList() As List(Of Object)
            Get
                Return RxListData
            End Get
        End Property

        Public ReadOnly Property UnitName() As String
            Get
                Return mUnitName
            End Get
        End Property

        Public ReadOnly Property UnitType() As String
            Get
                Return mUnitType
            End Get
        End Property

        Public ReadOnly Property MainSoftwareVer() As String
            Get
                Return mMainVer
            End Get
        End Property

        Public ReadOnly Property ControlSoftwareVer() As String
            Get
                Return mCtrlVer
            End Get
        End Property

#End Region

#Region " Port "

        ''' <summary>
        ''' AFS runs at 9600 baud, 8 data bits, even parity, 2 stop bits; Modbus RTU at 19200 8N1.
        ''' </summary>
        Public Function SetupPort() As Boolean
            Try
                If Not mSerialCom.IsOpen Then
                    If mProtocol = NbsProtocols.AFS Then
                        mSerialCom.BaudRate = 9600
                        mSerialCom.Parity = Parity.Even
                        mSerialCom.StopBits = StopBits.Two
                    Else
                        mSerialCom.BaudRate = 19200
                        mSerialCom.Parity = Parity.None
                        mSerialCom.StopBits = StopBits.One
                    End If
                    mSerialCom.DataBits = 8
                End If
                Return False
            Catch ex As Exception
                LogError("SetupPort", 0, ex.Message)
                Return True
            End Try
        End Function

        Public Function Open() As Boolean
            Try
                If Not mSerialCom.IsOpen Then
                    mSerialCom.Open()
                    mSerialCom.DiscardInBuffer()
                End If
            Catch ex As Exception
                LogError("Open", 0, ex.Message)
            End Try
            Return mSerialCom.IsOpen
        End Function

        Public Sub Close()
            Try
                If mSerialCom.IsOpen Then mSerialCom.Close()
            Catch ex As Exception
                LogError("Close", 0, ex.Message)
            End Try
        End Sub

#End Region

#Region " Reads "

        Public Function GetCurrentValues(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsReadList(ID, "RP", False)
            Return ReadFloats(ID, ACTUALSTARTADDRESS)
        End Function

        Public Function GetSetpoints(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsReadList(ID, "RS", False)
            Return ReadFloats(ID, SETPOINTSTARTADDRESS)
        End Function

        Public Function GetControllerOutputs(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsReadList(ID, "RO", False)
            Return ReadFloats(ID, CONTROLOUTPUTSTARTADDRESS)
        End Function

        ''' <summary>
        ''' ReadMsgList holds one name per loop. Modbus: each register is the index of a
        ''' "name,units" item of LoopConfig.xml, counted from 0.
        ''' </summary>
        Public Function GetLoopnames(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsReadList(ID, "RN", False)
            Dim data As Byte() = ReadRegisters(ID, LOOPNAMESTARTADDRESS, MAXLOOPS)
            If data Is Nothing Then Return True
            Try
                Dim oLoopConfig As New Global.ABModbusCom.LoopConfig
                Dim lNames As New Microsoft.VisualBasic.Collection
                oLoopConfig.LogFile = Logger
                oLoopConfig.FileName = LoopConfigFile()
                oLoopConfig.GetLoopNames(lNames)
                Dim names As New List(Of Object)
                mUnits.Clear()
                For i As Integer = 0 To MAXLOOPS - 1
                    Dim entry As String() = CStr(lNames.Item(Word(data, i) + 1)).Split(","c)
                    names.Add(entry(0))
                    mUnits.Add(entry(1))
                Next
                SetResult(names, " ")
                Return False
            Catch ex As Exception
                LogError("GetLoopnames", ID, ex.Message)
                Return True
            End Try
        End Function

        ''' <summary>
        ''' AFS: ReadMsg holds the fixed 7-character fields. Modbus: the units of the loop names.
        ''' </summary>
        Public Function GetUnits(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsReadList(ID, "RU", True)
            If GetLoopnames(ID) Then Return True
            SetResult(New List(Of Object)(mUnits), " ")
            Return False
        End Function

        ''' <summary>
        ''' AFS: ReadMsg holds the fixed 7-character fields. Modbus: each register is an index into
        ''' the comma-separated ControlModes of LoopConfig.xml, counted from 0.
        ''' </summary>
        Public Function GetControlModes(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsReadList(ID, "RM", True)
            Dim data As Byte() = ReadRegisters(ID, CONTROLMODESTARTADDRESS, MAXLOOPS)
            If data Is Nothing Then Return True
            Try
                Dim oLoopConfig As New Global.ABModbusCom.LoopConfig
                oLoopConfig.LogFile = Logger
                oLoopConfig.FileName = LoopConfigFile()
                Dim sModes As String() = oLoopConfig.ControlModes.Split(","c)
                Dim modes As New List(Of Object)
                For i As Integer = 0 To MAXLOOPS - 1
                    modes.Add(sModes(Word(data, i)))
                Next
                SetResult(modes, " ")
                Return False
            Catch ex As Exception
                LogError("GetControlModes", ID, ex.Message)
                Return True
            End Try
        End Function

        Public Function GetLock(ByVal ID As Integer) As Boolean
            If mProtocol = NbsProtocols.AFS Then
                If AfsReadList(ID, "RL", False) Then Return True
                SetResult(New List(Of Object) From {RxListData(0)}, " ")
                Return False
            End If
            Dim data As Byte() = ReadRegisters(ID, READLOCKDOWNADDRESS, 2)
            If data Is Nothing Then Return True
            SetResult(New List(Of Object) From {CShort(Word(data, 0) - If(Word(data, 0) > 32767, 65536, 0)).ToString}, " ")
            Return False
        End Function

        ''' <summary>
        ''' ReadMsg holds the unit's text: name, type, main and control software versions, then the
        ''' configuration words (such as "K3 B310CTRL").
        ''' </summary>
        Public Function GetUnitInfo(ByVal ID As Integer) As Boolean
            Dim info As String
            If mProtocol = NbsProtocols.AFS Then
                info = AfsTransact(ID, "RI")
                If info Is Nothing Then Return True
                info = info.Substring(Math.Min(10, info.Length))
            Else
                Dim data As Byte() = ReadRegisters(ID, UNITINFOADDRESS, UNITINFOREGISTERS)
                If data Is Nothing Then Return True
                info = System.Text.Encoding.ASCII.GetString(data).Replace(ChrW(0), " ")
            End If
            RxMsg = info.Trim
            Dim words As String() = RxMsg.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length < 4 Then
                LogError("GetUnitInfo", ID, "incomplete unit information: " & RxMsg)
                Return True
            End If
            RxListData = New List(Of Object)(words)
            mUnitName = words(0)
            mUnitType = words(1)
            mMainVer = words(2)
            mCtrlVer = words(3)
            Return False
        End Function

#End Region

#Region " Writes "

        ''' <summary>
        ''' AFS only: sends a whole "MS" setpoint message as it is.
        ''' </summary>
        Public Function UpdateSetpoints(ByVal ID As Integer, ByVal Message As String) As Boolean
            If mProtocol <> NbsProtocols.AFS Then Return True
            Return AfsWrite(ID, Message)
        End Function

        ''' <summary>
        ''' Offset counts the loops from 1. Modbus: selects the loop at register 500, writes the float,
        ''' checks that 1220 echoes the loop, then resets 500 and waits for 1220 to read 0.
        ''' </summary>
        Public Function UpdateSetpoints(ByVal ID As Integer, ByVal Offset As Integer, ByVal Value As String) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsWrite(ID, FieldMessage("MS", Offset - 1, Value))
            Dim n As Integer = Offset - 1
            If n < 0 Or n >= MAXLOOPS Then Return True
            Try
                Dim v As Byte() = BitConverter.GetBytes(Convert.ToSingle(Value))
                If WriteRegisters(ID, WRITESPINDEXADDRESS, New Byte() {0, CByte(n)}, 6) Then Return True
                If WriteRegisters(ID, WRITESPSTARTADDRESS + 2 * n, {v(1), v(0), v(3), v(2)}, 16) Then Return True
                If ReadWriteStatus(ID) <> n Then Return True
                If WriteRegisters(ID, WRITESPINDEXADDRESS, New Byte() {0, 0}, 6) Then Return True
                For i As Integer = 1 To MAXTRIES
                    If ReadWriteStatus(ID) = 0 Then Return False
                    Thread.Sleep(50)
                Next
            Catch ex As Exception
                LogError("UpdateSetpoints", ID, ex.Message)
            End Try
            Return True
        End Function

        Public Function UpdateLock(ByVal ID As Integer, ByVal Value As String) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsWrite(ID, FieldMessage("LK", 0, Value))
            Try
                Dim v As Byte() = BitConverter.GetBytes(Convert.ToInt32(Value))
                Return WriteRegisters(ID, WRITELOCKDOWNADDRESS, {v(1), v(0), v(3), v(2)}, 16)
            Catch ex As Exception
                LogError("UpdateLock", ID, ex.Message)
                Return True
            End Try
        End Function

        Public Function UpdateShutdown(ByVal ID As Integer, ByVal Offset As Integer, ByVal Value As String) As Boolean
            If mProtocol = NbsProtocols.AFS Then Return AfsWrite(ID, FieldMessage("SD", Offset - 1, Value))
            Try
                Dim v As Integer = Convert.ToInt32(Value)
                Return WriteRegisters(ID, SHUTDOWNSTARTADDRESS + Offset - 1, {CByte(v >> 8), CByte(v And &HFF)}, 6)
            Catch ex As Exception
                LogError("UpdateShutdown", ID, ex.Message)
                Return True
            End Try
        End Function

#End Region

#Region " AFS "

        ''' <summary>
        ''' Sends one command and returns the reply line without its CR, or Nothing when no reply
        ''' starting with the command came in MAXTRIES attempts.
        ''' </summary>
        Private Function AfsTransact(ByVal ID As Integer, ByVal Cmd As String) As String
            Try
                Dim tx As Byte() = System.Text.Encoding.ASCII.GetBytes(ChrW(0) & Cmd.TrimEnd(ChrW(13)) & vbCr)
                tx(0) = CByte(AFSADDR + ID)
                For tries As Integer = 1 To MAXTRIES
                    Try
                        mSerialCom.DiscardInBuffer()
                        mSerialCom.Write(tx, 0, tx.Length)
                        Dim reply As New System.Text.StringBuilder
                        Dim c As Integer = mSerialCom.ReadByte
                        Do While c <> 13
                            reply.Append(ChrW(c))
                            c = mSerialCom.ReadByte
                        Loop
                        If reply.ToString.StartsWith(Cmd.Substring(0, 2)) Then Return reply.ToString
                    Catch ex As TimeoutException
                    End Try
                    Thread.Sleep(25)
                Next
                LogError("AfsTransact", ID, "Device not responding.")
            Catch ex As Exception
                LogError("AfsTransact", ID, ex.Message)
            End Try
            Return Nothing
        End Function

        Private Function AfsWrite(ByVal ID As Integer, ByVal Message As String) As Boolean
            Return Message Is Nothing OrElse AfsTransact(ID, Message) Is Nothing
        End Function

        ''' <summary>
        ''' Reads the fields of one command. ReadMsgList holds them trimmed; ReadMsg holds them
        ''' joined by single spaces, or the fixed 7-character fields as they came when KeepFields.
        ''' </summary>
        Private Function AfsReadList(ByVal ID As Integer, ByVal Cmd As String, ByVal KeepFields As Boolean) As Boolean
            Dim reply As String = AfsTransact(ID, Cmd)
            If reply Is Nothing Then Return True
            Dim body As String = reply.Substring(Math.Min(10, reply.Length))
            Dim fields As New List(Of Object)
            For i As Integer = 0 To AFSFIELDS - 1
                If 7 * i + 6 <= body.Length Then fields.Add(body.Substring(7 * i, 6).Trim)
            Next
            If fields.Count = 0 Then Return True
            SetResult(fields, " ")
            If KeepFields Then RxMsg = body
            Return False
        End Function

        ''' <summary>
        ''' An 81-character message: the command, the value (at most 6 characters) in field Field at
        ''' column 10 + 7 * Field, spaces elsewhere and CR at column 80. Nothing for a field out of range.
        ''' </summary>
        Private Function FieldMessage(ByVal Cmd As String, ByVal Field As Integer, ByVal Value As String) As String
            If Field < 0 Or Field >= AFSFIELDS Then Return Nothing
            Dim msg As Char() = (Cmd & Space(78) & vbCr).ToCharArray
            Dim v As String = Microsoft.VisualBasic.Left(Value.Trim, 6)
            v.CopyTo(0, msg, 10 + 7 * Field, v.Length)
            Return New String(msg)
        End Function

#End Region

#Region " Modbus RTU "

        ''' <summary>
        ''' Sends one request (Pdu: function code and data) and returns the whole reply of ReplyLen
        ''' bytes including address and CRC, or Nothing when no good reply came in MAXTRIES attempts.
        ''' </summary>
        Private Function ModbusTransact(ByVal ID As Integer, ByVal Pdu As Byte(), ByVal ReplyLen As Integer) As Byte()
            Try
                Dim frame(Pdu.Length) As Byte
                frame(0) = CByte(ID)
                Pdu.CopyTo(frame, 1)
                objCRC.GenerateCRC(frame)
                Dim tx As Byte() = frame.Concat(objCRC.CRC).ToArray
                For tries As Integer = 1 To MAXTRIES
                    Try
                        mSerialCom.DiscardInBuffer()
                        mSerialCom.Write(tx, 0, tx.Length)
                        Dim rx(ReplyLen - 1) As Byte
                        For i As Integer = 0 To ReplyLen - 1
                            rx(i) = CByte(mSerialCom.ReadByte)
                        Next
                        objCRC.GenerateCRC(rx.Take(ReplyLen - 2).ToArray)
                        If rx(0) = frame(0) And rx(1) = Pdu(0) And rx(ReplyLen - 2) = objCRC.CRC(0) And rx(ReplyLen - 1) = objCRC.CRC(1) Then Return rx
                    Catch ex As TimeoutException
                    End Try
                    Thread.Sleep(25)
                Next
                LogError("ModbusTransact", ID, "Device not responding.")
            Catch ex As Exception
                LogError("ModbusTransact", ID, ex.Message)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Function 3: returns the data bytes of Count registers, or Nothing on error.
        ''' </summary>
        Private Function ReadRegisters(ByVal ID As Integer, ByVal Addr As Integer, ByVal Count As Integer) As Byte()
            Dim rx As Byte() = ModbusTransact(ID, New Byte() {3, CByte(Addr >> 8), CByte(Addr And &HFF), 0, CByte(Count)}, 2 * Count + 5)
            If rx Is Nothing Then Return Nothing
            Return rx.Skip(3).Take(2 * Count).ToArray
        End Function

        ''' <summary>
        ''' Function 6 (one register) or 16 (Data.Length / 2 registers); True on error.
        ''' </summary>
        Private Function WriteRegisters(ByVal ID As Integer, ByVal Addr As Integer, ByVal Data As Byte(), ByVal FunctionCode As Byte) As Boolean
            Dim pdu As New List(Of Byte) From {FunctionCode, CByte(Addr >> 8), CByte(Addr And &HFF)}
            If FunctionCode = 16 Then pdu.AddRange(New Byte() {0, CByte(Data.Length \ 2), CByte(Data.Length)})
            pdu.AddRange(Data)
            Return ModbusTransact(ID, pdu.ToArray, 8) Is Nothing
        End Function

        Private Function ReadWriteStatus(ByVal ID As Integer) As Integer
            Dim data As Byte() = ReadRegisters(ID, WRITESUCESSADDRESS, 2)
            If data Is Nothing Then Return -1
            Return Word(data, 0)
        End Function

        ''' <summary>
        ''' 62 floats, each low word first and each word high byte first.
        ''' </summary>
        Private Function ReadFloats(ByVal ID As Integer, ByVal Addr As Integer) As Boolean
            Dim data As Byte() = ReadRegisters(ID, Addr, 2 * MAXLOOPS)
            If data Is Nothing Then Return True
            Dim values As New List(Of Object)
            For i As Integer = 0 To MAXLOOPS - 1
                values.Add(BitConverter.ToSingle({data(4 * i + 1), data(4 * i), data(4 * i + 3), data(4 * i + 2)}, 0).ToString)
            Next
            SetResult(values, " ")
            Return False
        End Function

        Private Shared Function Word(ByVal Data As Byte(), ByVal Index As Integer) As Integer
            Return CInt(Data(2 * Index)) << 8 Or Data(2 * Index + 1)
        End Function

#End Region

        Private Sub SetResult(ByVal Values As List(Of Object), ByVal Separator As String)
            RxListData = Values
            RxMsg = String.Join(Separator, Values)
        End Sub

        ''' <summary>
        ''' LoopConfig.xml beside this library.
        ''' </summary>
        Private Shared Function LoopConfigFile() As String
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(AfsModbus).Assembly.Location), "LoopConfig.xml")
        End Function

        Private Sub LogError(ByVal Proc As String, ByVal ID As Integer, ByVal Text As String)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, "AfsModbus." & Proc & ": Port = " & mSerialCom.PortName & ", ID = " & ID.ToString & ", " & Text)
        End Sub

    End Class

End Namespace

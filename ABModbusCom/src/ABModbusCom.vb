Option Explicit On

Imports System
Imports System.IO
Imports System.IO.Ports
Imports System.IO.Ports.SerialPort
Imports System.Threading
Imports System.Text
Imports System.Collections.Generic
Imports System.BitConverter
Imports System.Reflection
Imports JalbeLia


Public Class ABModbusCom
    Private Const MAXTRIES As Integer = 5
    Private Const MODBUSREAD As Integer = 3
    Private Const MODBUSWRITE As Integer = 6
    Private Const MODBUSWRITEMULTI As Integer = 16
    ''' <summary>
    ''' Each loop's float value takes two 16-bit registers, so 62 loops fill the 124-register blocks
    ''' read below.
    ''' </summary>
    Private Const MAXLOOPS As Integer = 62
    ''' <summary>
    ''' Each block is one read of 124 registers, which is 248 data bytes. The float blocks sit back
    ''' to back: 720, 844 = 720 + 124, and 968 = 844 + 124.
    ''' </summary>
    Private Const NUMREGISTERS As Integer = 124
    Private Const MODOUTADDR As Integer = 128
    Private Const MODENGUNITADDR As Integer = 512
    Private Const MODMODEADDR As Integer = 1268
    Private Const ACTUALSTARTADDRESS As Integer = 720
    Private Const SETPOINTSTARTADDRESS As Integer = 844
    Private Const CONTROLOUTPUTSTARTADDRESS As Integer = 968
    Private Const LOOPNAMESTARTADDRESS As Integer = 1092
    ''' <summary>
    ''' Loop names take one register per loop starting at 968 + 124 = 1092, so modes begin at 1092 +
    ''' 62 = 1154 and end at 1215.
    ''' </summary>
    Private Const CONTROLMODESTARTADDRESS As Integer = 1154
    Private Const WRITEDEVICEIDADDRESS As Integer = 499
    Private Const READLOCKDOWNADDRESS As Integer = 1217
    Private Const WRITELOCKDOWNADDRESS As Integer = 497
    Private Const WRITESPSTARTADDRESS As Integer = 124
    Private Const WRITESPINDEXADDRESS As Integer = 500
    Private Const WRITESUCESSADDRESS As Integer = 1220
    Private Const WRITEPORT1ADDRESS As Integer = 499


    Private DeviceID As Integer


    '------------------------------------------------------------------------------
    ' Serial port structure with if/as defined as

    Private Structure structComPort
        Dim PortName As String
        Dim BaudRate As Integer
        Dim DataBits As Integer
        Dim Parity As Ports.Parity
        Dim StopBits As Ports.StopBits
    End Structure
    '------------------------------------------------------------------------------
    ' Local variables

    Private mSerialCom As System.IO.Ports.SerialPort 'the ABModbusCom port class
    Private Comport As structComPort 'structure holding COM1 port params
    Private TxMsg As String 'last transmitted modbus message
    Private RxMsg As String 'last received modbus message
    Private bRxData() As Byte 'array used to buffer received data
    Private err As Boolean = False 'func return
    ''' <summary>
    ''' This is copied into the port only by the constructors; later changes to this field do not
    ''' reach mSerialCom.
    ''' </summary>
    Private ComReadTimeout As Integer = 650 '650ms timeout
    ''' <summary>
    ''' Number of send-and-receive attempts ExecuteModbusCommand makes before it reports the device
    ''' as not responding.
    ''' </summary>
    Private NumTries As Integer = MAXTRIES 'number of trys for a ABModbusCom message to get a good response
    Private comtries As Integer
    Private objCRC As NbsCRC
    Private RxListData As New List(Of Object)
    Private Logger As JalbeLia.JalbeLia 'a logger class - external

    Private mModName As String
    Private mProcName As String = Nothing
    Private sProcedures As New Stack(Of String)

    Private sEngineeringUnits As String = Nothing
    Private sModes As String

    Private mSPUpdateFlag As Integer 'the overflow flag for the eeprom update period
    Private mSPUpdateErrorCount As Integer 'stored eeprom updates skipped flag for error notification


#Region " Class Properties "

    Public Property SPUpdateCount() As Integer
        Get
            Return mSPUpdateErrorCount
        End Get
        Set(ByVal Value As Integer)
            mSPUpdateErrorCount = Value
        End Set
    End Property

#End Region


#Region " Port Setup and Initialization "


    ''' <summary>
    ''' Returns True on error, like the communication functions. It always resets baud rate, data
    ''' bits, parity and stop bits to 19200/8/None/One, so only PortName keeps a value set through
    ''' the properties. Call it before Open: settings are copied only while the port is closed.
    ''' </summary>
    Public Function SetupPort() As Boolean

        ' This setup function allows the user to setup a serial
        ' port by specifying port, baud rates, data bits, parity, and stop bits
        ' Call this function before you call for open port.

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        err = False

        Try

            ' Setup our ABModbusCom port parameters
            Comport.BaudRate = 19200 '9600
            Comport.DataBits = 8
            Comport.Parity = Parity.None
            Comport.StopBits = StopBits.One

            ' Set up the COM port
            mSerialCom.RtsEnable = True
            mSerialCom.DtrEnable = True

            ' Validate the serial port here
            If mSerialCom.IsOpen = False Then

                ' Set up the COM port
                mSerialCom.PortName = Comport.PortName
                ' A port that is already open keeps its old settings, and no error is reported.
                mSerialCom.BaudRate = Comport.BaudRate
                mSerialCom.DataBits = Comport.DataBits
                mSerialCom.Parity = Comport.Parity
                mSerialCom.StopBits = Comport.StopBits

            End If

        Catch ex As System.ApplicationException

            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True

        End Try

        sProcedures.Pop()
        Return err

    End Function


    ''' <summary>
    ''' Logger is always Nothing here, so this constructor always creates its own file logger.
    ''' </summary>
    Public Sub New()
        mModName = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
        mProcName = System.Reflection.MethodBase.GetCurrentMethod().Name
        mSPUpdateErrorCount = 0

        'creates a new serial object
        mSerialCom = New System.IO.Ports.SerialPort

        If Logger Is Nothing Then
            Logger = New JalbeLia.JalbeLia(mModName & ".txt", "Allen-Bradley Modbus com log")
        End If

        ' Setup our ABModbusCom port parameters
        Comport.PortName = "COM1"
        Comport.BaudRate = 19200 '9600
        Comport.DataBits = 8
        Comport.Parity = Parity.None
        Comport.StopBits = StopBits.One
        ' A ReadByte with no data after this many milliseconds throws TimeoutException. RxData
        ' turns that into a failed attempt.
        mSerialCom.ReadTimeout = ComReadTimeout

        objCRC = New NbsCRC

        ' The result is ignored here. If LoopConfig.xml gives no modes, GetControlModes tries the
        ' load again on first use.
        DefinedControlModes()

    End Sub

    ''' <summary>
    ''' A Nothing logger falls back to a new file logger, so Logger is never Nothing after
    ''' construction.
    ''' </summary>
    Public Sub New(ByVal sLogger As JalbeLia.JalbeLia)
        mModName = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
        mProcName = System.Reflection.MethodBase.GetCurrentMethod().Name

        'creates a new serial object
        mSerialCom = New System.IO.Ports.SerialPort

        If sLogger Is Nothing Then
            Logger = New JalbeLia.JalbeLia(mModName & ".txt", "Allen-Bradley Modbus com log")
        Else
            Logger = sLogger
        End If

        ' Setup our ABModbusCom port parameters
        Comport.PortName = "COM1"
        Comport.BaudRate = 19200 '9600
        Comport.DataBits = 8
        Comport.Parity = Parity.None
        Comport.StopBits = StopBits.One
        mSerialCom.ReadTimeout = ComReadTimeout

        objCRC = New NbsCRC

        DefinedControlModes()

    End Sub

#End Region


#Region " Public Communication Functions "

    ''' <summary>
    ''' Returns True on error. Only loops 1 to 61 pass. Loop 0 is excluded because
    ''' UpdateSetpointModbus writes index 0 to clear the selection.
    ''' </summary>
    Public Function UpdateSetpoints(ByVal ID As Integer, ByVal LoopNum As Integer, ByVal Value As String) As Boolean
        'strValue is a string because it came from a windows form.
        'because of this we need to be robust when it comes to the
        'actual value.  we dont want ABModbusCom to explode.
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        If LoopNum >= 0 And LoopNum < MAXLOOPS Then ' loop 0 (the first, register 124) too, as the Single overload and BioFloProAB (Offset - 1) expect
            ' Convert.ToSingle parses with the current culture and throws FormatException on text
            ' that is not a number. This call sits outside any Try.
            err = UpdateSetpointModbus(LoopNum, Convert.ToSingle(Value))
        Else
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", invalid loop number.")
            err = True
        End If
        sProcedures.Pop()
        Return err

    End Function

    '****** EARLIER EXAMPLE ********
    Public Function UpdateSetpoints(ByVal ID As Integer, ByVal LoopNum As Integer, ByVal Value As Single) As Boolean
        ' Returns True on error. This overload accepts 0 to 124. UpdateSetpointModbus throws
        ' OverflowException above loop 65, where 124 + 2 * LoopNum passes 255.
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        If LoopNum < 0 Or LoopNum > NUMREGISTERS Then
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", invalid loop number.")
            err = True
        Else
            err = UpdateSetpointModbus(LoopNum, Value)
        End If
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Function 6 writes one register, 499. Only the low 16 bits of iPort1 are sent, high byte
    ''' first. The device reply is not read here; the next TxData(Byte()) discards it from the input
    ''' buffer.
    ''' </summary>
    Public Function SetPortID(ByVal ID As Integer, ByVal iPort1 As Integer) As Boolean
        Dim aMsg As Byte()
        Dim bMsg(5) As Byte
        Dim aCRC As Byte()
        Dim DeviceIDVal As Double = 12
        Dim aValue(1) As Byte

        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Try

            ' On a little-endian machine GetBytes puts the low byte first, so index 1 is the high
            ' byte. Modbus sends addresses high byte first: 499 = 0x01F3 gives 0x01 then 0xF3.
            aValue = GetBytes(WRITEDEVICEIDADDRESS) 'split the int16 into seperate bytes
            aMsg = GetBytes(iPort1)

            'address
            bMsg(0) = CByte(DeviceID)
            'function
            bMsg(1) = MODBUSWRITE
            'reg addr
            bMsg(2) = aValue(1)
            bMsg(3) = aValue(0)
            'turns out we only have to write one byte with this command
            'so we don't have to bother with the high portion
            'value
            bMsg(4) = aMsg(1)
            bMsg(5) = aMsg(0)
            'end modbusmsg()

            objCRC.GenerateCRC(bMsg)
            Dim bCRC(1) As Byte 'the 2 crc bytes
            bCRC = objCRC.CRC

            err = False

            mSerialCom.Write(bMsg, 0, bMsg.Length)
            mSerialCom.Write(bCRC, 0, 2)

        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function


    ''' <summary>
    ''' Function 16 writing a count of one register, 2 bytes, to register 499. As in SetPortID, the
    ''' reply is left in the input buffer.
    ''' </summary>
    Public Function SetPort1ID(ByVal ID As Integer, ByVal iValue As Integer) As Boolean
        Dim aMsg As Byte()
        Dim bMsg(8) As Byte
        Dim aCRC As Byte()
        Dim DeviceIDVal As Single = 12
        Dim DeviceIDVal2 As Double = 12
        Dim aValue(1) As Byte

        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Try

            aValue = GetBytes(WRITEDEVICEIDADDRESS) 'split the int16 into seperate bytes
            aMsg = GetBytes(iValue)

            'address
            bMsg(0) = CByte(DeviceID)
            'function
            bMsg(1) = MODBUSWRITEMULTI
            'reg addr
            bMsg(2) = aValue(1)
            bMsg(3) = aValue(0)
            'reg count
            bMsg(4) = 0
            ' The register count must agree with the byte count in bMsg(6): 1 register is 2 bytes.
            bMsg(5) = &H1
            'byte count
            bMsg(6) = 2
            'value
            bMsg(7) = aMsg(1)
            bMsg(8) = aMsg(0)
            'end modbusmsg()

            objCRC.GenerateCRC(bMsg)
            Dim bCRC(1) As Byte 'the 2 crc bytes
            bCRC = objCRC.CRC

            err = False

            mSerialCom.Write(bMsg, 0, bMsg.Length)
            mSerialCom.Write(bCRC, 0, 2)


        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Writes iLock as a 32-bit value over two registers starting at 497, low word first, each word
    ''' high byte first. The reply is not read.
    ''' </summary>
    Public Function SetLock(ByVal ID As Integer, ByVal iLock As Integer) As Boolean

        If (iLock < 0) Or (iLock > 1) Then

            err = True

        Else

            Dim aMsg As Byte()
            Dim bMsg(10) As Byte
            Dim aCRC As Byte()
            Dim LockValue As Integer
            Dim DeviceIDVal As Single = 12
            Dim DeviceIDVal2 As Double = 12
            Dim aValue(1) As Byte

            DeviceID = ID
            sProcedures.Push(mProcName)
            mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
            ' Setup our modbus write with calls into CL17
            aValue = GetBytes(WRITELOCKDOWNADDRESS) 'split the int16 into seperate bytes
            ' Example: iLock = 1 gives aMsg = 01 00 00 00, sent as 00 01 00 00.
            aMsg = GetBytes(iLock)

            'address
            bMsg(0) = CByte(DeviceID)
            'function
            bMsg(1) = MODBUSWRITEMULTI
            'reg addr
            bMsg(2) = aValue(1)
            bMsg(3) = aValue(0)
            'reg count
            bMsg(4) = 0
            ' Two registers, 4 bytes in bMsg(6), followed by 4 value bytes in bMsg(7) to bMsg(10).
            bMsg(5) = &H2
            'byte count
            bMsg(6) = 4
            'value
            bMsg(7) = aMsg(1)
            bMsg(8) = aMsg(0)
            bMsg(9) = aMsg(3)
            bMsg(10) = aMsg(2)
            'end modbusmsg()

            objCRC.GenerateCRC(bMsg)
            Dim bCRC(1) As Byte 'the 2 crc bytes
            bCRC = objCRC.CRC

            err = False

            Try
                mSerialCom.Write(bMsg, 0, bMsg.Length)
                mSerialCom.Write(bCRC, 0, 2)
            Catch ex As Exception
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                     & ", " & ex.Message)
                err = True
            End Try
            sProcedures.Pop()
            Return err

        End If
        Return err

    End Function

    ''' <summary>
    ''' Returns True on error. Reads one register per loop. Each value is a 1-based index into the
    ''' LoopConfig.xml name list. ReadMsg then holds the names and sEngineeringUnits the units, each
    ''' separated by spaces.
    ''' </summary>
    Public Function GetLoopnames(ByVal ID As Integer) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Dim bMsg(5) As Byte 'the actual data bytes
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        ' 62 registers, so ExecuteModbusCommand expects 62 * 2 = 124 data bytes.
        bMsg(5) = MAXLOOPS
        Try
            'go get the data
            err = ExecuteModbusCommand(bMsg, LOOPNAMESTARTADDRESS, NUMREGISTERS)
            If err = False Then
                'next we get the values
                FormatSingleIntegerData()

                Dim oLoopConfig As New LoopConfig
                Dim lNames As New Microsoft.VisualBasic.Collection
                Dim strFileName As String
                Dim strLoop As String


                ' This is the folder of this library, while DefinedControlModes uses the entry
                ' executable's folder. The two can differ.
                strFileName = System.Reflection.Assembly.GetExecutingAssembly.Location.ToString
                strFileName = System.IO.Path.GetDirectoryName(strFileName)
                oLoopConfig.FileName = strFileName & "\LoopConfig.xml"

                oLoopConfig.GetLoopNames(lNames)
                oLoopConfig = Nothing

                RxMsg = "" 'clear the in message
                sEngineeringUnits = "" 'clear the in message

                Dim iByte As Integer
                Dim aNames() As String

                For iByte = 0 To RxListData.Count - 1
                    ' The Collection is 1-based, so register value 0 selects the first entry. An
                    ' index past the list end throws and fails the whole call.
                    strLoop = CType(lNames.Item(RxListData(iByte) + 1), String)

                    'replace the values
                    aNames = strLoop.Split(","c)
                    RxListData(iByte) = aNames(0)

                    RxMsg = RxMsg & aNames(0) & " " 'format message
                    ' Each entry must hold "name,units". Without a comma, aNames(1) throws and the
                    ' call fails.
                    sEngineeringUnits = sEngineeringUnits & aNames(1) & " " 'format message
                Next

                ' FormatSingleIntegerData always yields 62 entries, so there is always a trailing
                ' space to drop.
                RxMsg = RxMsg.Substring(0, RxMsg.Length - 1)
                sEngineeringUnits = sEngineeringUnits.Substring(0, sEngineeringUnits.Length - 1)

            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Returns True on error. Reads 124 registers, which is 62 floats, one per loop. Results are in
    ''' ReadMsg and ReadMsgList.
    ''' </summary>
    Public Function GetCurrentValues(ByVal ID As Integer) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        Dim bMsg(5) As Byte 'the actual data bytes
        'setup the function call
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        bMsg(5) = NUMREGISTERS
        ' CByte(DeviceID) above runs before this Try, so an ID outside 0 to 255 throws
        ' OverflowException to the caller. The same applies to every read and write here.
        Try
            'go get the data
            err = ExecuteModbusCommand(bMsg, ACTUALSTARTADDRESS, NUMREGISTERS * 2)
            If err = False Then
                'next we get the values
                FormatDoubleIntegerData()
            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err
    End Function

    Public Function GetSetpoints(ByVal ID As Integer) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Dim bMsg(5) As Byte 'the actual data bytes
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        bMsg(5) = NUMREGISTERS
        Try
            'go get the data
            err = ExecuteModbusCommand(bMsg, SETPOINTSTARTADDRESS, NUMREGISTERS * 2)
            If err = False Then
                'next we get the values
                FormatDoubleIntegerData()
            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err
    End Function

    Public Function GetControllerOutputs(ByVal ID As Integer) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Dim bMsg(5) As Byte 'the actual data bytes
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        bMsg(5) = NUMREGISTERS
        Try
            'go get the data
            err = ExecuteModbusCommand(bMsg, CONTROLOUTPUTSTARTADDRESS, NUMREGISTERS * 2)
            If err = False Then
                'next we get the values
                FormatDoubleIntegerData()
            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err
    End Function

    ''' <summary>
    ''' Returns True on error. Each register value is a zero-based index into the comma-separated
    ''' mode list from LoopConfig.xml.
    ''' </summary>
    Public Function GetControlModes(ByVal ID As Integer) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Dim bMsg(5) As Byte 'the actual data bytes
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        bMsg(5) = MAXLOOPS
        Try
            ' The list is loaded once and reused. A missing list is retried on every call until it
            ' loads.
            err = False
            If sModes = Nothing Then
                err = DefinedControlModes()
            End If

            If err = False Then

                'go get the data
                err = ExecuteModbusCommand(bMsg, CONTROLMODESTARTADDRESS, NUMREGISTERS)
                If err = False Then
                    'next we get the values
                    FormatSingleIntegerData()

                    Dim iByte As Integer
                    Dim sModeValues() As String

                    sModeValues = sModes.Split(","c)

                    RxMsg = "" 'clear the in message
                    'replace the values
                    For iByte = 0 To RxListData.Count - 1
                        ' A register value at or past the number of listed modes throws
                        ' IndexOutOfRangeException, which is logged and returned as an error.
                        RxListData(iByte) = sModeValues(CInt(RxListData(iByte)))
                        RxMsg = RxMsg + RxListData(iByte) + " " 'format message
                    Next
                Else
                    err = True
                End If
            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Returns True on error. Units come from the last GetLoopnames. The device is read only when
    ''' none are stored yet.
    ''' </summary>
    Public Function GetUnits(ByVal ID As Integer) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        Try
            Dim iByte As Integer
            Dim sUnitsValues() As String

            err = False
            If sEngineeringUnits = Nothing Then
                err = GetLoopnames(DeviceID)
            End If

            If err = False Then
                sUnitsValues = sEngineeringUnits.Split(" "c)

                RxMsg = "" 'clear the in message
                'replace the values
                For iByte = 0 To sUnitsValues.Length - 1
                    ' This assigns by index rather than adding. RxListData must already hold at
                    ' least as many entries as there are unit values, as it does after
                    ' GetLoopnames.
                    RxListData(iByte) = sUnitsValues(iByte)
                    RxMsg = RxMsg + RxListData(iByte) + " " 'format message
                Next
            End If

        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Returns True on error. Reads two registers at 1217 but decodes only the first one as a
    ''' signed 16-bit value.
    ''' </summary>
    Public Function GetLock(ByVal ID As Integer) As Boolean
        DeviceID = ID
        Dim bMsg(5) As Byte
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        bMsg(5) = 2
        Try
            ' Two registers, 4 data bytes: the reply is 4 + 5 = 9 bytes.
            err = ExecuteModbusCommand(bMsg, READLOCKDOWNADDRESS, 4)

            If err = False Then

                ' The first register is reply bytes 3 and 4, high byte first. Example: bytes 00 01
                ' give 1.
                Dim bByte(3) As Byte 'a returned byte
                Dim bData(1) As Byte 'the returned data
                Dim iByte As Integer = 3 'we start with the 4th returned byte and count backwards
                Dim val As Integer
                Dim pos As Integer
                RxMsg = "" 'clear the in message
                RxListData.Clear()

                val = 1
                For pos = iByte To iByte + 1
                    bData(val) = bRxData(pos)
                    val -= 1
                Next
                iByte += 2 'next time add 4.  eg. 2+4 = 6 skip bytes 2 and 3

                'we do this for now until we upgrade.
                bByte(0) = bData(0)
                bByte(1) = bData(1)
                bByte(2) = 0
                bByte(3) = 0

                'change order of high/low words
                Dim spval As Single = System.BitConverter.ToInt16(bByte, 0)
                'add the value to the return list
                RxListData.Add(spval.ToString)
                'add the value to the return string
                RxMsg &= spval.ToString
            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err
    End Function


    ''' <summary>
    ''' Returns True on error. The raw reply is left in bRxData and is not decoded into ReadMsg or
    ''' ReadMsgList.
    ''' </summary>
    Public Function ReadModbusReg(ByVal ID As Integer, ByVal Register As String) As Boolean
        DeviceID = ID
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Try
            err = GetRegister(DeviceID, Register)
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err
    End Function

#End Region


#Region " Open/Close Functions "

    ''' <summary>
    ''' Unlike the other functions, this returns True on success. It returns False both when opening
    ''' fails and when the port was already open.
    ''' </summary>
    Public Function Open() As Boolean

        Dim mComResponse As Boolean = False
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        Try

            ' Do we have a port that is open?
            If mSerialCom.IsOpen = False Then
                mSerialCom.RtsEnable = True
                mSerialCom.DtrEnable = True
                ' If not, let's open it up
                mSerialCom.Open()
                ' Reaching here means Open did not throw. Anything that throws below still turns
                ' the result back to False.
                mComResponse = True
                ' Clear the buffers, just in case.
                mSerialCom.DiscardInBuffer()
                mSerialCom.DiscardOutBuffer()
                ' Gives the line time to settle after the buffers are discarded.
                Thread.Sleep(100)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Message, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port " & mSerialCom.PortName & " opened, ID = " & DeviceID.ToString)
            End If

        Catch e As System.Exception
            'get out if a port isn't available
            MsgBox("The selected serial port is not functioning or is unavaliable: " & e.Message, MsgBoxStyle.Critical, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": " & mSerialCom.PortName)
            ' The message box above is modal and blocks this call until it is dismissed.
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & e.Message)
            mComResponse = False
        End Try

        sProcedures.Pop()
        Return mComResponse
    End Function

    ''' <summary>
    ''' The port is disposed even when it was not open.
    ''' </summary>
    Public Sub Close()

        'closes the serial port and discards the buffers
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        Try
            If mSerialCom.IsOpen Then
                'clear the buffer
                While mSerialCom.BytesToRead > 0
                    Dim bTemp As Byte = CByte(mSerialCom.ReadByte)
                End While
                mSerialCom.DiscardInBuffer()
                mSerialCom.DiscardOutBuffer()
                mSerialCom.Close()
            End If
            mSerialCom.Dispose()
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
        End Try
        sProcedures.Pop()

    End Sub

#End Region


#Region " Helper Propertys "

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return mSerialCom.IsOpen
        End Get
    End Property

    Public Property PortName() As String
        Set(ByVal Value As String)
            Comport.PortName = Value
        End Set
        Get
            Return Comport.PortName
        End Get
    End Property

    Public Property BaudRate() As Integer
        Set(ByVal Value As Integer)
            Comport.BaudRate = Value
        End Set
        Get
            Return Comport.BaudRate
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

    Public ReadOnly Property ComError() As Boolean
        Get
            Return err
        End Get
    End Property

    Public Property Tries() As Integer
        Get
            Return NumTries
        End Get
        Set(ByVal Value As Integer)
            NumTries = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes only the stored value, not the timeout of the port.
    ''' </summary>
    Public Property ReadTimeout() As Integer
        Get
            Return ComReadTimeout
        End Get
        Set(ByVal Value As Integer)
            ComReadTimeout = Value
        End Set
    End Property

    Public Property StopBits() As IO.Ports.StopBits
        Get
            Return Comport.StopBits
        End Get
        Set(ByVal Value As IO.Ports.StopBits)
            Comport.StopBits = Value
        End Set
    End Property

    Public Property Parity() As IO.Ports.Parity
        Get
            Return Comport.Parity
        End Get
        Set(ByVal Value As IO.Ports.Parity)
            Comport.Parity = Value
        End Set
    End Property

    Public WriteOnly Property LogFile() As JalbeLia.JalbeLia
        Set(ByVal value As JalbeLia.JalbeLia)
            Logger = value
        End Set
    End Property

#End Region


#Region " Internal ABModbusCom Functions "

    ''' <summary>
    ''' Returns True when no control modes were loaded. It also overwrites the shared err flag.
    ''' </summary>
    Private Function DefinedControlModes() As Boolean
        Dim oLoopConfig As New LoopConfig

        err = False

        oLoopConfig.LogFile = Logger
        oLoopConfig.FileName = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\\LoopConfig.xml"
        sModes = oLoopConfig.ControlModes
        oLoopConfig = Nothing

        If sModes = Nothing Then err = True

        Return err

    End Function

    ''' <summary>
    ''' Reads exactly MsgLen bytes. Each ReadByte can time out, and a timeout lands in the general
    ''' Catch without a log entry. The whole frame stays in bRxData for the Format functions and the
    ''' callers to decode.
    ''' </summary>
    Private Function RxData(ByVal MsgLen As Integer, ByVal CRC As Byte()) As Boolean
        'This function will read what ever is in the stream
        'and stop appropriately.
        Dim RxCount As Integer = 0
        Dim bRxCRC(1) As Byte

        err = False

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        Try
            ' bRxData is replaced on every attempt, so after a failed read it holds a partial or
            ' stale frame.
            ReDim bRxData(MsgLen - 1)

            bRxData(RxCount) = CByte(mSerialCom.ReadByte)
            RxCount += 1

            While RxCount < MsgLen
                bRxData(RxCount) = CByte(mSerialCom.ReadByte)
                RxCount += 1
            End While

            ' Holds everything except the last 2 bytes, which are the CRC: for a 253-byte reply,
            ' 251 bytes.
            Dim byBuffer(MsgLen - 2) As Byte

            For RxCount = 0 To bRxData.Length - 3
                byBuffer(RxCount) = bRxData(RxCount)
            Next

            'Check the CRC. This works ok.... I think.
            objCRC.GenerateCRC(byBuffer)
            bRxCRC = objCRC.CRC

            If bRxCRC Is CRC Then
                RxMsg = System.Text.Encoding.Unicode.GetString(bRxData, 4, bRxData.Length - 5)
            Else
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ",  checksum error.")
                err = True
            End If

        Catch ex As System.IO.IOException
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Sends the address byte as DeviceID + 128. Convert.ToByte plus 128 must stay at or below 255,
    ''' so DeviceID must be 0 to 127 here.
    ''' </summary>
    Private Function TxData(ByRef Msg As String) As Boolean
        Dim aCmd As Byte()
        Dim iByte As Integer
        Dim bCmd(2) As Byte

        err = False
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        'set the device id
        bCmd(0) = CByte(Convert.ToByte(DeviceID) + MODOUTADDR)

        'get the commmand bytes
        ReDim aCmd(Msg.Length)

        ' aCmd is one byte longer than Msg, and the loop below stops before that spare last byte.
        System.Text.Encoding.ASCII.GetBytes(Msg.ToCharArray, 0, Msg.Length, aCmd, 0)

        'write out the data
        Try
            If mSerialCom.IsOpen Then
                'Write the address
                mSerialCom.Write(bCmd, 0, 1)
                'write the string
                For iByte = 0 To aCmd.Length - 2
                    mSerialCom.Write(aCmd, iByte, 1)
                Next
            End If
        Catch ex As ApplicationException
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ".TxData: Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Sends a complete request frame. Stale bytes are dropped first, including replies to the
    ''' write functions, which never read their own replies.
    ''' </summary>
    Private Function TxData(ByRef Msg As Byte())

        err = False
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Try
            'write the command to the port
            If mSerialCom.IsOpen Then
                mSerialCom.DiscardInBuffer()
                mSerialCom.Write(Msg, 0, Msg.Length)
            End If
        Catch ex As ApplicationException
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Returns True on error. The order is: select the loop at register 500, write the float,
    ''' confirm that register 1220 echoes the loop number, reset the index to 0, then poll 1220 for
    ''' 0. The sleeps give the controller time between steps.
    ''' </summary>
    Private Function UpdateSetpointModbus(ByVal LoopNum As Integer, ByVal Value As Single) As Boolean
        Dim bMsg(10) As Byte
        Dim aCRC As Byte()

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        ' Set up Operator Menu to send the messages to the cl17 without touching
        ' the EEPROM with the data.
        ' Before we write out to the spoint we need to tell the cl17 which
        ' loop to grab the spoint off off.  This done by updating the entry point
        ' on which loop number to use.

        err = WriteSetpointIndex(LoopNum)
        Thread.Sleep(50)

        ' After the entry point is set we send the setpoint.  This is done by
        ' a modbus write to an ethernet registers.   The CL17 recongnizes this
        ' as an these are values to plug into a local variable register which
        ' will in turn write that data our to local setpoint register.
        Dim aMsg(1) As Byte 'the 2 crc bytes
        ' Example: 1.0 = 0x3F800000 gives aValue = 00 00 80 3F, sent as 00 00 3F 80. That is the
        ' low word first, each word high byte first, the same layout FormatDoubleIntegerData
        ' decodes.
        Dim aValue As Byte() = GetBytes(Value) 'split the int16 into seperate bytes

        'address
        bMsg(0) = CByte(DeviceID)
        'function
        bMsg(1) = MODBUSWRITEMULTI
        'reg addr
        bMsg(2) = 0
        ' Only the low address byte is set. Example: loop 3 gives 124 + 6 = 130. Past loop 65 the
        ' value exceeds 255 and CByte throws outside the Try.
        bMsg(3) = CByte(WRITESPSTARTADDRESS + (LoopNum * 2))
        'reg count
        bMsg(4) = 0
        bMsg(5) = &H2
        'byte count
        bMsg(6) = 4
        'value
        bMsg(7) = aValue(1)
        bMsg(8) = aValue(0)
        bMsg(9) = aValue(3)
        bMsg(10) = aValue(2)

        'end modbusmsg()
        objCRC.GenerateCRC(bMsg)
        aMsg = objCRC.CRC
        err = False

        Try
            mSerialCom.Write(bMsg, 0, bMsg.Length)
            mSerialCom.Write(aMsg, 0, 2)
            Thread.Sleep(50)
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try

        If err = False Then
            ' Only reached when both writes went out. The controller needs time before register
            ' 1220 holds the loop number.
            Thread.Sleep(150)
            ' The cl controller checks to see if the data from the modbus write was
            ' good then it flips back to 0 the value write process completed bit in
            ' ethernet register 1220.

            'check to see if the write was successful
            err = CheckWriteSuccessful(LoopNum)

            If err = False Then
                'reset the setpoint select address
                err = WriteSetpointIndex(0)

                If err Then
                    err = err
                End If

                'now look for a successful setpoint update check before continuing
                Dim i As Integer = 5
                ' Up to 5 polls, 50 ms apart. err keeps the result of the last poll, so the call
                ' fails only if 1220 never reads 0.
                Do While i > 0
                    Thread.Sleep(50)
                    err = CheckWriteSuccessful(0)
                    If err = False Then
                        Exit Do
                    End If
                    i -= 1
                Loop
            End If

        End If
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Function 6 writes LoopNum to register 500 and waits 100 ms. Only the low 16 bits are sent,
    ''' high byte first. Returns True on error.
    ''' </summary>
    Private Function WriteSetpointIndex(ByVal LoopNum As Integer) As Boolean
        Dim bMsg(5) As Byte
        Dim aMsg As Byte()
        Dim aCRC(1) As Byte
        Dim aValue(1) As Byte

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        'get our values ready
        aValue = BitConverter.GetBytes(WRITESPINDEXADDRESS) 'split the int16 into seperate bytes
        ' Example: LoopNum 3 gives 03 00 00 00, sent as 00 03.
        aMsg = BitConverter.GetBytes(LoopNum)

        'address
        bMsg(0) = CByte(DeviceID)
        'function
        bMsg(1) = MODBUSWRITE
        'reg addr
        bMsg(2) = aValue(1)
        bMsg(3) = aValue(0)
        'turns out we only have to write one byte with this command
        'so we don't have to bother with the high portion
        'value
        bMsg(4) = aMsg(1)
        bMsg(5) = aMsg(0)
        'end modbusmsg()

        objCRC.GenerateCRC(bMsg)
        aCRC = objCRC.CRC
        err = False
        Try
            mSerialCom.Write(bMsg, 0, bMsg.Length)
            mSerialCom.Write(aCRC, 0, 2)
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try

        ' Runs even after a failed write, so every call takes at least 100 ms.
        Thread.Sleep(100)
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Returns True unless register 1220 holds exactly LoopNum. A mismatch is logged as a message,
    ''' not an error.
    ''' </summary>
    Private Function CheckWriteSuccessful(ByVal LoopNum As Integer) As Boolean
        Dim bMsg(5) As Byte 'the actual data bytes

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        'setup the function call
        bMsg(0) = CByte(DeviceID)
        bMsg(1) = MODBUSREAD
        bMsg(4) = 0
        ' Two registers are requested, but only the first one is decoded below.
        bMsg(5) = &H2
        Try

            'go get the data
            err = ExecuteModbusCommand(bMsg, WRITESUCESSADDRESS, 4)
            If err = False Then

                Dim bByte(3) As Byte 'a returned byte
                Dim bData(1) As Byte 'the returned data
                Dim iByte As Integer = 3 'we start with the 4th returned byte and count backwards
                Dim val As Integer
                Dim pos As Integer
                Dim WriteValue As Integer
                RxMsg = "" 'clear the in message
                RxListData.Clear()

                val = 1
                ' Reply bytes 3 and 4 arrive high byte first and are stored reversed for
                ' BitConverter. Values from 0x8000 upward decode as negative.
                For pos = iByte To iByte + 1
                    bData(val) = bRxData(pos)
                    val -= 1
                Next
                iByte += 2 'next time add 4.  eg. 2+4 = 6 skip bytes 2 and 3

                'we do this for now until we upgrade.
                bByte(0) = bData(0)
                bByte(1) = bData(1)
                bByte(2) = 0
                bByte(3) = 0

                'change order of high/low words
                WriteValue = System.BitConverter.ToInt16(bByte, 0)
                'add the value to the return list
                RxListData.Add(WriteValue.ToString)
                'add the value to the return string
                RxMsg &= WriteValue.ToString

                If WriteValue <> LoopNum Then
                    err = True
                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Message, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                         & ", Setpoint update failed.")
                End If

            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", " & ex.Message)
            err = True
        End Try
        sProcedures.Pop()
        Return err
    End Function

    ''' <summary>
    ''' Returns True on error. RegAddress must parse as a Short: CType throws on non-numeric text or
    ''' on values above 32767.
    ''' </summary>
    Private Function GetRegister(ByVal ID As Integer, ByVal RegAddress As String) As Boolean

        Dim bCmd(5) As Byte
        Dim bValue(1) As Byte
        Dim address As Short

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        DeviceID = ID
        address = CType(RegAddress, Short)
        'next we get the values
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        bCmd(5) = NUMREGISTERS
        ' Overrides the count set just above, so two registers, 4 bytes, are always read.
        bCmd(5) = &H2
        err = ExecuteModbusCommand(bCmd, address, 4)

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' bCmd must hold address, function and register count in bytes 0, 1, 4 and 5. This fills in
    ''' the start address and the CRC and grows the array to 8 bytes. Because bCmd is ByRef, the
    ''' caller's array is the one replaced. Returns True when all attempts fail.
    ''' </summary>
    Private Function ExecuteModbusCommand(ByRef bCmd As Byte(), ByVal iAddr As Integer, ByVal iNumberOfBytes As Integer) As Boolean

        Dim aCRC(1) As Byte
        Dim aValue(1) As Byte

        '------------------------------------------------------------------
        ' Setup the command and address then calc the CRC.
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        ' Example: 720 = 0x02D0 puts 0x02 in bCmd(2) and 0xD0 in bCmd(3).
        aValue = GetBytes(iAddr)

        bCmd(2) = aValue(1)
        bCmd(3) = aValue(0)
        objCRC.GenerateCRC(bCmd)
        aCRC = objCRC.CRC

        'now add the crc to the raw modbus cmd
        ReDim Preserve bCmd(7)
        ' The CRC bytes go out in the order NbsCRC.CRC returns them.
        bCmd(6) = aCRC(0)
        bCmd(7) = aCRC(1)

        'now we can write to the ModbusDevice
        comtries = NumTries
        Do While comtries > 0
            err = TxData(bCmd)
            ' The reply is address, function, byte count, data, then 2 CRC bytes: 5 bytes plus the
            ' data. For 248 data bytes that is 253.
            If err = False Then
                ' get the data
                err = RxData(iNumberOfBytes + 5, aCRC)
                If err = False Then
                    ' Setting comtries to 0 and then subtracting one below ends the loop after
                    ' this attempt.
                    comtries = 0
                End If
            End If
            comtries -= 1
            'clear the buffers
            mSerialCom.DiscardInBuffer()
            ' This runs after every attempt, including the good one. bRxData is already filled by
            ' then, so discarding the buffers loses no data.
            mSerialCom.DiscardOutBuffer()
            Thread.Sleep(25)
        Loop
        If err Then
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ": Port = " & mSerialCom.PortName & ", ID = " & DeviceID.ToString _
                 & ", Device not responding.")
        End If
        sProcedures.Pop()
        Return err
    End Function

    ''' <summary>
    ''' Decodes 62 floats from reply bytes 3 to 250, 4 bytes each. Each value arrives low word
    ''' first, with each word high byte first.
    ''' </summary>
    Private Sub FormatDoubleIntegerData()
        Dim bByte(3) As Byte 'a returned byte
        Dim bData(3) As Byte 'the returned data
        Dim iByte As Integer = 3 'we start with the 4th returned byte and count backwards
        Dim val As Integer
        Dim pos As Integer
        Dim RegNum As Integer = 0
        Dim SPEngVal As Single

        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name

        'each "value" is a 4 byte single precision
        'floating point number.
        RxMsg = "" 'clear the in message
        RxListData.Clear()

        'format message
        For RegNum = 0 To 61
            'grab each single
            val = 3
            ' Example: bytes b3 b4 b5 b6 are reversed into bData as b6 b5 b4 b3, then bByte
            ' becomes b4 b3 b6 b5, which is little-endian for the float 0xb5b6b3b4.
            For pos = iByte To iByte + 3
                bData(val) = bRxData(pos)
                val -= 1
            Next
            'data off by one byte.  fix here by switching the bytes
            bByte(0) = bData(2)
            bByte(1) = bData(3)
            bByte(2) = bData(0)
            bByte(3) = bData(1)
            'next time add 4.  eg. 2+4 = 6 skip bytes 2 and 3
            iByte = iByte + 4
            '4 bytes of data to make the val num is returned
            SPEngVal = BitConverter.ToSingle(bByte, 0)
            'add the value to the return list
            RxListData.Add(SPEngVal.ToString)
            'add the value to the return string
            RxMsg &= SPEngVal.ToString
            'next time add two.  this completes the value
            If RegNum < 61 Then RxMsg &= " "
        Next RegNum
        sProcedures.Pop()

    End Sub

    ''' <summary>
    ''' Each value here is one 16-bit register, not a float. This decodes 62 signed values from
    ''' bytes 3 to 126. Failures are only logged, so the caller sees a partial list and no error
    ''' flag.
    ''' </summary>
    Private Sub FormatSingleIntegerData()
        Dim bByte(3) As Byte '4 returned byte
        Dim bData(1) As Byte 'default modbus
        Dim iByte As Integer = 3 'we start with the 4th returned byte and count backwards
        Dim val As Integer
        Dim pos As Integer
        Dim RegNum As Integer = 0
        Dim WriteValue As Single
        sProcedures.Push(mProcName)
        mProcName = System.Reflection.MethodBase.GetCurrentMethod.Name
        Try


            'each "value" is a 4 byte single precision
            'floating point number.

            RxMsg = "" 'clear the in message
            RxListData.Clear()

            'format message
            For RegNum = 0 To 61
                'grab each single
                val = 1
                For pos = iByte To iByte + 1
                    bData(val) = bRxData(pos)
                    val -= 1
                Next
                'next time add 4.  eg. 2+4 = 6 skip bytes 2 and 3
                iByte = iByte + 2
                'we do this for now until we upgrade.
                bByte(0) = bData(0)
                ' Only the two low bytes are filled, so the result always fits in an Int16, from
                ' -32768 to 32767.
                bByte(1) = bData(1)
                bByte(2) = 0
                bByte(3) = 0

                'change order of high/low words
                WriteValue = System.BitConverter.ToInt16(bByte, 0)
                'add the value to the return list
                RxListData.Add(WriteValue.ToString)
                'add the value to the return string
                RxMsg &= WriteValue.ToString
                'next time add two.  this completes the value
                If RegNum < 61 Then RxMsg &= " "
            Next
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, mModName & "." & System.Reflection.MethodBase.GetCurrentMethod.Name & ex.Message)
        End Try
        sProcedures.Pop()

    End Sub

#End Region

End Class

Option Explicit On

Imports NbsAfsModbus

Public Class ABModbusComSP
    Private Structure structComPort
        Dim PortName As String
        Dim BaudRate As Integer
        Dim DataBits As Integer
        Dim Parity As IO.Ports.Parity
        Dim StopBits As IO.Ports.StopBits
    End Structure


#Region "Constants"

    ''' <summary>
    ''' The controller holds MAXLOOPS loops, so loop numbers above 62 are rejected and every bulk
    ''' read is sized for 62 entries.
    ''' </summary>
    Const MAXTRIES As Integer = 5
    Const MODBUSREAD As Integer = 3
    Const MODBUSWRITE As Integer = 6
    Const MODBUSWRITEMULTI As Integer = 16
    Const MAXLOOPS As Integer = 62

    ''' <summary>
    ''' 62 loops at two registers per 32-bit float gives 124 registers, or 248 data bytes. This
    ''' still fits the one-byte byte count of a function 3 reply.
    ''' </summary>
    Const NUMREGISTERS As Integer = 124
    Const MODOUTADDR As Integer = 128
    Const MODENGUNITADDR As Integer = 512
    Const MODMODEADDR As Integer = 1268

    'Adding the MADDR to these addreses YIELDS ahew mod address
    Const ACTUALSTARTADDRESS As Integer = &H2D0 '720
    Const SETPOINTSTARTADDRESS As Integer = &H34C '844
    Const CONTROLOUTPUTSTARTADDRESS As Integer = &H3C8 '968
    Const LOOPNAMESTARTADDRESS As Integer = &H444 '1092
    Const CONTROLMODESTARTADDRESS As Integer = &H482 '1154
    Const WRITEDEVICEIDADDRESS As Integer = &H1F3
    Const READLOCKDOWNADDRESS As Integer = &H4C1 '1217
    Const WRITELOCKDOWNADDRESS As Integer = &H1F1 '497
    ''' <summary>
    ''' 124 is the same value as NUMREGISTERS, and UpdateSetpointModbus builds its write address
    ''' from NUMREGISTERS + LoopNum.
    ''' </summary>
    Const WRITESPSTARTADDRESS As Integer = &H7C
    Const WRITEPORT1ADDRESS As Integer = &H1F3 '499
    ''' <summary>
    ''' Port 2 sits in the register right after WRITEPORT1ADDRESS, so SetPortID can write both ports
    ''' with one two-register write starting at 499.
    ''' </summary>
    Const WRITEPORT2ADDRESS As Integer = 500

#End Region

#Region "Private Variale Declarations"
    Private DeviceID As Integer
    Private mSerialCom As IO.Ports.SerialPort
    Private Comport As structComPort

    Private TxMsg As String
    Private RxMsg As String
    Private bRxData() As Byte
    Private err As Boolean = False
    Private ComReadTimeout As Integer = 650
    Private NumTries As Integer = 5
    Private comtries As Integer
    Private objCRC As NbsCrc
    Private RxListData As New Generic.List(Of Object)

#Region "Error Handling Variables"
    Private mModName As String
    Private mProcName As String = Nothing
    Private sProcedures As New Stack(Of String)
    Private sEngineeringUnits As String = Nothing
    Private sModes As String
#End Region

#End Region

#Region "Public Properties"

    Public Sub New()

        mModName = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
        mProcName = System.Reflection.MethodBase.GetCurrentMethod().Name
        mSerialCom = New IO.Ports.SerialPort
        Comport.PortName = "COM1"
        Comport.BaudRate = 19200
        Comport.DataBits = &H8
        Comport.Parity = IO.Ports.Parity.None
        Comport.StopBits = IO.Ports.StopBits.One
        mSerialCom.ReadTimeout = ComReadTimeout
        objCRC = New NbsCrc


    End Sub

        Public Sub New(ByVal sPort As String)

        mModName = Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name
        mProcName = System.Reflection.MethodBase.GetCurrentMethod().Name
        mSerialCom = New IO.Ports.SerialPort
        Comport.PortName = sPort
        Comport.BaudRate = 19200
        Comport.DataBits = &H8
        Comport.Parity = IO.Ports.Parity.None
        Comport.StopBits = IO.Ports.StopBits.One
        mSerialCom.ReadTimeout = ComReadTimeout
        objCRC = New NbsCrc


    End Sub

    ''' <summary>
    ''' Settings are copied into the port only while it is closed, so call this before Open. Returns
    ''' True on failure, like the other methods here.
    ''' </summary>
    Public Function SetupPort() As Boolean

        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)
        'Clear the error flag
        err = False

        'Configure the serial port
        Try
            Comport.BaudRate = 19200
            Comport.DataBits = &H8
            Comport.Parity = IO.Ports.Parity.None
            Comport.StopBits = IO.Ports.StopBits.One
            mSerialCom.RtsEnable = True
            mSerialCom.DtrEnable = True

            If Not mSerialCom.IsOpen Then
                mSerialCom.PortName = Comport.PortName
                mSerialCom.BaudRate = Comport.BaudRate
                mSerialCom.DataBits = Comport.DataBits
                mSerialCom.Parity = Comport.Parity
                mSerialCom.StopBits = Comport.StopBits
            End If
        Catch ex As ApplicationException
            err = True
        End Try

        Return err
    End Function

    ''' <summary>
    ''' Accepts loops 1 to 62. Convert.ToSingle throws outside any Try if Value is not numeric.
    ''' </summary>
    Public Function UpdateSetpoints(ByVal ID As Integer, ByVal LoopNum As Integer, ByVal Value As String) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        If LoopNum > 0 And LoopNum < 63 Then
            err = UpdateSetpointModbus(LoopNum, Convert.ToSingle(Value))
        Else
            err = True
        End If

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Accepts loops 0 to 62, one wider than the String overload.
    ''' </summary>
    Public Function UpdateSetpoints(ByVal ID As Integer, ByVal LoopNum As Integer, ByVal Value As Single) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        If LoopNum < 0 Or LoopNum > MAXLOOPS Then
            err = True
        Else
            err = UpdateSetpointModbus(LoopNum, Value)
        End If

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Writes two registers starting at 499: iPort1 goes to 499 and iPort2 to 500. Only the low 16
    ''' bits of each value are sent, high byte first; for example &amp;H1234 goes out as 12 34.
    ''' </summary>
    Public Function SetPortID(ByVal ID As Integer, ByVal iPort1 As Integer, ByVal iPort2 As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(10) As Byte
        Dim bAddr() As Byte
        Dim fValue As Single = 12
        Dim dValue As Double = 12
        Dim CRC() As Byte
        ReDim bAddr(1)
        Dim bIDvalue() As Byte
        Dim bPort1Value() As Byte
        Dim bPort2Value() As Byte

        Try
            bAddr = BitConverter.GetBytes(WRITEPORT1ADDRESS)
            bPort1Value = BitConverter.GetBytes(iPort1)
            bPort2Value = BitConverter.GetBytes(iPort2)
            'Building the string
            bCmd(0) = CByte(DeviceID)
            bCmd(1) = MODBUSWRITEMULTI
            bCmd(2) = bAddr(1)
            bCmd(3) = bAddr(0)
            bCmd(4) = 0
            bCmd(5) = 2
            bCmd(6) = 4
            bCmd(7) = bPort1Value(1)
            bCmd(8) = bPort1Value(0)
            bCmd(9) = bPort2Value(1)
            bCmd(10) = bPort2Value(0)

            'Calculate the CRC
            objCRC.GenerateCrc(bCmd)
            Dim bCRC(1) As Byte
            bCRC = objCRC.Crc

            'Send the message
            err = False
            ' No reply is read after a write. Whatever the controller answers stays in the input
            ' buffer until the next read request discards it in TxData.
            mSerialCom.Write(bCmd, 0, bCmd.Length)
            mSerialCom.Write(bCRC, 0, 2)

        Catch ex As Exception
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Single-register write of the low 16 bits of iValue to address 499, sent high byte first.
    ''' </summary>
    Public Function SetPort1ID(ByVal ID As Integer, ByVal iValue As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(8) As Byte
        Dim bAddr() As Byte
        Dim fValue As Single = 12
        Dim dValue As Double = 12
        Dim CRC() As Byte
        ReDim bAddr(1)
        Dim bIDvalue() As Byte

        Try
            bAddr = BitConverter.GetBytes(WRITEPORT1ADDRESS)
            bIDvalue = BitConverter.GetBytes(iValue)
            'Building the string
            bCmd(0) = CByte(DeviceID)
            bCmd(1) = MODBUSWRITEMULTI
            bCmd(2) = bAddr(1)
            bCmd(3) = bAddr(0)
            bCmd(4) = 0
            bCmd(5) = 1
            bCmd(6) = 2
            bCmd(7) = bIDvalue(1)
            bCmd(8) = bIDvalue(0)


            'Calculate the CRC
            objCRC.GenerateCrc(bCmd)
            Dim bCRC(1) As Byte
            bCRC = objCRC.Crc

            'Send the message
            err = False
            mSerialCom.Write(bCmd, 0, bCmd.Length)
            mSerialCom.Write(bCRC, 0, 2)

        Catch ex As Exception
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Single-register write of the low 16 bits of iValue to address 500, sent high byte first.
    ''' </summary>
    Public Function SetPort2ID(ByVal ID As Integer, ByVal iValue As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(8) As Byte
        Dim bAddr() As Byte
        Dim fValue As Single = 12
        Dim dValue As Double = 12
        Dim CRC() As Byte
        ReDim bAddr(1)
        Dim bIDvalue() As Byte

        Try
            bAddr = BitConverter.GetBytes(WRITEPORT2ADDRESS)
            bIDvalue = BitConverter.GetBytes(iValue)
            'Building the string
            bCmd(0) = CByte(DeviceID)
            bCmd(1) = MODBUSWRITEMULTI
            bCmd(2) = bAddr(1)
            bCmd(3) = bAddr(0)
            bCmd(4) = 0
            bCmd(5) = 1
            bCmd(6) = 2
            bCmd(7) = bIDvalue(1)
            bCmd(8) = bIDvalue(0)


            'Calculate the CRC
            objCRC.GenerateCrc(bCmd)
            Dim bCRC(1) As Byte
            bCRC = objCRC.Crc

            'Send the message
            err = False
            mSerialCom.Write(bCmd, 0, bCmd.Length)
            mSerialCom.Write(bCRC, 0, 2)

        Catch ex As Exception
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    Public Function SetLock(ByVal ID As Integer, ByVal iLock As Integer) As Boolean

        ' Only 0 and 1 are valid. Out-of-range values set the error flag without touching the
        ' procedure stack or the port.
        If iLock < 0 Or iLock > 1 Then
            err = True
        Else

            'Update the class properties        
            DeviceID = ID
            mProcName = Reflection.MethodBase.GetCurrentMethod().Name
            sProcedures.Push(mProcName)

            'Build the message
            Dim bCmd(10) As Byte
            Dim bAddr() As Byte
            Dim fValue As Single = 12
            Dim dValue As Double = 12
            ReDim bAddr(1)
            Dim bLockvalue() As Byte

            bAddr = BitConverter.GetBytes(WRITELOCKDOWNADDRESS)
            bLockvalue = BitConverter.GetBytes(iLock)

            'Building the string
            bCmd(0) = CByte(DeviceID)
            bCmd(1) = MODBUSWRITEMULTI
            bCmd(2) = bAddr(1)
            bCmd(3) = bAddr(0)
            bCmd(4) = 0
            bCmd(5) = 2
            bCmd(6) = 4
            ' The low 16-bit word is sent first, each word high byte first. For iLock = 1 the data
            ' bytes are 00 01 00 00.
            bCmd(7) = bLockvalue(1)
            bCmd(8) = bLockvalue(0)
            bCmd(9) = bLockvalue(3)
            bCmd(10) = bLockvalue(2)

            'Calculate the CRC
            objCRC.GenerateCrc(bCmd)
            Dim bCRC(1) As Byte
            bCRC = objCRC.Crc

            'Send the message
            err = False
            Try
                mSerialCom.Write(bCmd, 0, bCmd.Length)
                mSerialCom.Write(bCRC, 0, 2)
            Catch ex As Exception
                err = True
            End Try
            sProcedures.Pop()
            Return err
        End If

        Return err

    End Function 'SetLock

    ''' <summary>
    ''' Each register returned is an index into the loop name list in LoopConfig.xml. On success
    ''' RxListData holds 62 names, RxMsg holds the names joined by spaces, and sEngineeringUnits
    ''' holds the units joined by spaces.
    ''' </summary>
    Public Function GetLoopnames(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(5) As Byte
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        ' 62 registers of one word each: one name index per loop, giving a reply of 124 data
        ' bytes.
        bCmd(5) = MAXLOOPS

        'Execute the message
        Try
            err = ExecuteModbusCommand(bCmd, LOOPNAMESTARTADDRESS, NUMREGISTERS)

            'Format the data according to the request size
            If Not err Then
                'Format the data
                FormatSingleIntegerData()
                Dim i As Integer

                Dim ConfigFile As New LoopConfig
                Dim LoopNames As New Microsoft.VisualBasic.Collection
                Dim sLoopNames() As String

                Dim sPath As String = Reflection.Assembly.GetExecutingAssembly.Location.ToString
                ' Strips the file name from the assembly path, so LoopConfig.xml is expected in
                ' the executable's folder.
                sPath = System.IO.Path.GetDirectoryName(sPath)
                ConfigFile.FileName = sPath & "\LoopConfig.xml"

                ConfigFile.GetLoopNames(LoopNames)
                ConfigFile = Nothing

                'Read the loop names from the xml file
                Dim lngIndex As Integer
                Dim sLoop As String
                Dim sEngUnits() As String
                RxMsg = ""
                sEngineeringUnits = ""
                For lngIndex = 0 To RxListData.Count - 1
                    ' The VB Collection is 1-based, so register value 0 selects the first entry.
                    ' Each entry must be "name,units"; a missing comma makes sEngUnits(1) throw,
                    ' which sets the error flag.
                    sLoop = CStr(LoopNames.Item(RxListData(lngIndex) + 1))
                    sEngUnits = sLoop.Split(CChar(","))
                    RxListData(lngIndex) = sEngUnits(0)
                    RxMsg = RxMsg + sEngUnits(0) + " "
                    ' GetUnits later splits this string on spaces, so unit strings must not
                    ' contain spaces or the list shifts.
                    sEngineeringUnits = sEngineeringUnits + sEngUnits(1) + " "
                Next lngIndex

                'Grab the last empty
                RxMsg = RxMsg.Substring(0, RxMsg.Length - 1)
                sEngineeringUnits = sEngineeringUnits.Substring(0, sEngineeringUnits.Length - 1)

            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    Public Function GetCurrentValues(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(5) As Byte
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        bCmd(5) = NUMREGISTERS

        'Execute the message
        Try
            ' Reads 124 registers, i.e. 62 two-register floats. The expected reply is 248 + 5 =
            ' 253 bytes.
            err = ExecuteModbusCommand(bCmd, ACTUALSTARTADDRESS, 2 * NUMREGISTERS)

            'Format the data according to the request size
            If Not err Then
                FormatDoubleIntegerData()
            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    Public Function GetSetpoints(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(5) As Byte
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        bCmd(5) = NUMREGISTERS

        'Execute the message
        Try
            err = ExecuteModbusCommand(bCmd, SETPOINTSTARTADDRESS, 2 * NUMREGISTERS)

            'Format the data according to the request size
            If Not err Then
                FormatDoubleIntegerData()
            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    Public Function GetControllerOutputs(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(5) As Byte
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        bCmd(5) = NUMREGISTERS

        'Execute the message
        Try
            err = ExecuteModbusCommand(bCmd, CONTROLOUTPUTSTARTADDRESS, 2 * NUMREGISTERS)

            'Format the data according to the request size
            If Not err Then
                FormatDoubleIntegerData()
            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Fails unless sModes has already been loaded from the config file by DefinedControlModes.
    ''' Each returned register is a zero-based index into the comma-separated mode list, and a value
    ''' past the end of that list throws and sets the error flag.
    ''' </summary>
    Public Function GetControlModes(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(5) As Byte
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        bCmd(5) = MAXLOOPS

        'Execute the message
        Try
            err = ExecuteModbusCommand(bCmd, CONTROLMODESTARTADDRESS, NUMREGISTERS)

            'Format the data according to the request size
            If Not err And sModes <> Nothing Then
                FormatSingleIntegerData()

                'Read the control modes from the xml file
                Dim i As Integer
                Dim lngIndex As Integer
                Dim sModesArray() As String
                sModesArray = sModes.Split(CChar(","))
                RxMsg = ""
                For lngIndex = 0 To RxListData.Count - 1
                    RxListData(lngIndex) = sModesArray(CInt(RxListData(lngIndex)))
                    RxMsg = RxMsg + RxListData(lngIndex) + " "
                Next lngIndex
            Else
                err = True
            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Reads the controller only when no units are cached; otherwise it reuses the units from the
    ''' last GetLoopnames.
    ''' </summary>
    Public Function GetUnits(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Execute the message
        Dim i As Integer
        Try
            'Get the loop names from the controller if they don't exist in memeory
            If sEngineeringUnits = Nothing Then err = GetLoopnames(DeviceID)

            'Format the data according to the request size
            If Not err Then
                Dim sEngUnits() As String
                sEngUnits = sEngineeringUnits.Split(CChar(" "))
                For i = 0 To sEngUnits.Length - 1
                    ' Overwrites existing entries rather than adding, so RxListData must already
                    ' hold at least as many entries as there are units. After GetLoopnames it
                    ' holds 62.
                    RxListData(i) = sEngUnits(i)
                Next i
            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Reads two registers (a 9-byte reply), but only the first register is decoded, from bytes 3
    ''' and 4, high byte first. Both bytes 00 01 give 1.
    ''' </summary>
    Public Function GetLock(ByVal ID As Integer) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Build the message
        Dim bCmd(5) As Byte
        bCmd(0) = CByte(DeviceID)
        bCmd(1) = MODBUSREAD
        bCmd(4) = 0
        bCmd(5) = 2

        'Execute the message
        Try
            err = ExecuteModbusCommand(bCmd, READLOCKDOWNADDRESS, 4)

            'Format the data according to the request size
            If Not err Then
                Dim bValue(3) As Byte
                Dim bwLong0(1), bwLong1(1) As Byte
                Dim i, fwLocn As Integer
                Dim fIntValue As Single
                Dim k As Integer


                fwLocn = 3
                RxMsg = ""
                RxListData.Clear()
                k = 1
                For i = fwLocn To fwLocn + 1

                    bwLong1(k) = bRxData(i)
                    k = k - 1

                Next i
                fwLocn = fwLocn + 2

                bValue(0) = bwLong1(0)
                bValue(1) = bwLong1(1)
                bValue(2) = 0
                bValue(3) = 0

                fIntValue = CSng(BitConverter.ToInt16(bValue, 0))
                RxListData.Add(fIntValue.ToString())
                RxMsg = RxMsg + fIntValue.ToString()

            End If

        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    Public Function ReadModbusReg(ByVal ID As Integer, ByVal Register As String) As Boolean

        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Read the modbus register
        Try
            err = GetRegister(DeviceID, Register)
        Catch ex As Exception
            err = True
        End Try

        sProcedures.Pop()
        Return err

    End Function

    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return mSerialCom.IsOpen
        End Get
    End Property

    Public Function Open() As Boolean

        Dim bOpen As Boolean
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Open the serial port
        Try
            If Not mSerialCom.IsOpen Then
                mSerialCom.RtsEnable = True
                mSerialCom.DtrEnable = True
                mSerialCom.Open()
                bOpen = True
                mSerialCom.DiscardInBuffer()
                mSerialCom.DiscardOutBuffer()
                System.Threading.Thread.Sleep(100)
            End If
        Catch ex As Exception
            MsgBox("The selected serial port is not functioning or is unavaliable: " & ex.Message, MsgBoxStyle.Critical, mModName & "." & mProcName & ": " & mSerialCom.PortName)

            bOpen = False
        End Try

        sProcedures.Pop()
        Return bOpen

    End Function

    Public Sub Close()

        Dim byteTemp As Byte
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Close the port
        Try
            ' Reads out any pending bytes before discarding the buffers and closing. The port is
            ' disposed whether or not it was open.
            If mSerialCom.IsOpen Then
                While mSerialCom.BytesToRead > 0
                    byteTemp = CByte(mSerialCom.ReadByte)
                End While

                mSerialCom.DiscardInBuffer()
                mSerialCom.DiscardOutBuffer()
                mSerialCom.Close()

            End If
            mSerialCom.Dispose()
        Catch ex As Exception
        End Try

        sProcedures.Pop()

    End Sub

    Public Property PortName() As String
        Get
            Return Comport.PortName
        End Get
        Set(ByVal Value As String)
            Comport.PortName = Value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return Comport.BaudRate
        End Get
        Set(ByVal Value As Integer)
            Comport.BaudRate = Value
        End Set
    End Property

    Public ReadOnly Property ReadMsg() As String
        Get
            Return RxMsg
        End Get
    End Property

    Public ReadOnly Property ReadMsgList() As Generic.List(Of Object)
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

#End Region

#Region "Private Methods"

    Private Function DefinedControlModes() As Boolean
        'reads the modes above from the xml file
        Dim ConfigFile As New LoopConfig

        'Clear the error flag
        err = False

        'READ FROM CONFIG FILE
        sModes = ConfigFile.ControlModes
        ConfigFile = Nothing

        'Failed to find setting the settings file
        If sModes = Nothing Then err = True

        Return err
    End Function

    ''' <summary>
    ''' MsgLen is the whole reply: address, function, byte count, data and 2 CRC bytes. Each
    ''' ReadByte waits up to the port read timeout; a timeout or short reply ends in the Catch and
    ''' sets the error flag.
    ''' </summary>
    Private Function RxData(ByVal MsgLen As Integer, ByVal CRC() As Byte) As Boolean

        Dim j As Integer = 0
        Dim i As Byte
        Dim bReturnedCRC(1) As Byte
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Clear the error flag
        err = False

        'Receive the data
        Try

            'initialize to the proper length
            ReDim bRxData(MsgLen - 1)

            'Read the data 
            bRxData(j) = CByte(mSerialCom.ReadByte())
            j = j + 1

            While j < MsgLen
                bRxData(j) = CByte(mSerialCom.ReadByte())
                j = j + 1
            End While

            'Generate the CRC for the string
            Dim bCRCdata(MsgLen - 2) As Byte
            ' The CRC is computed over everything except the last two received bytes, which are
            ' the CRC itself.
            For j = 0 To bRxData.Length - 3
                bCRCdata(j) = bRxData(j)
            Next j
            objCRC.GenerateCrc(bCRCdata)
            bReturnedCRC = objCRC.Crc()

            'Check the CRC for a match... if ya want :)
            If bReturnedCRC Is CRC Then
                RxMsg = System.Text.Encoding.Unicode.GetString(bRxData, 4, bRxData.Length - 5)
            Else
                err = True
            End If

        Catch ex As IO.IOException
            err = True

        Catch ex As Exception
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' The first byte on the wire is DeviceID + 128. DeviceID must be 0 to 127, or the byte
    ''' conversion throws outside the Try.
    ''' </summary>
    Private Function TxData(ByRef Msg As String) As Boolean

        Dim bAddr(2), bString() As Byte
        Dim j As Integer
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Clear the error flag
        err = False

        'Determine the address to broadcast to... Right now we only 
        'want to broadcast to a specific address.
        bAddr(0) = CByte(Convert.ToByte(DeviceID) + MODOUTADDR)

        'Place the string into a byte array
        ReDim bString(Msg.Length)
        System.Text.Encoding.ASCII.GetBytes(Msg.ToCharArray(), 0, Msg.Length, bString, 0)

        'Send the message
        Try
            If (mSerialCom.IsOpen) Then
                mSerialCom.Write(bAddr, 0, 1)
                ' bString is one byte longer than Msg, so the last index is skipped and only
                ' Msg.Length bytes are sent.
                For j = 0 To bString.Length - 2
                    mSerialCom.Write(bString, j, 1)
                Next j
            End If
        Catch ex As ApplicationException
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    Private Function TxData(ByRef Msg() As Byte)

        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Clear the error flag
        err = False

        'Send the message
        Try
            If mSerialCom.IsOpen Then
                ' Drops leftover bytes, such as unread replies to earlier writes, so RxData only
                ' sees the answer to this request.
                mSerialCom.DiscardInBuffer()
                mSerialCom.Write(Msg, 0, Msg.Length)
            End If
        Catch ex As ApplicationException
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Sends a function 16 write of two registers at 124 + LoopNum. The float goes out low word
    ''' first, each word high byte first, matching the order FormatDoubleIntegerData reads back: 1.0
    ''' is sent as 00 00 3F 80.
    ''' </summary>
    Private Function UpdateSetpointModbus(ByVal LoopNum As Integer, ByVal Value As Single) As Boolean

        'Build the message
        Dim bCmd(10) As Byte
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)
        'Get the byte values of the data
        Dim CRC() As Byte
        Dim bSetpointValues() As Byte = BitConverter.GetBytes(Value)

        'Building the string
        bCmd(0) = CByte(1)
        bCmd(1) = MODBUSWRITEMULTI
        bCmd(2) = 0
        bCmd(3) = CByte(NUMREGISTERS + LoopNum)
        bCmd(4) = 0
        bCmd(5) = 2
        bCmd(6) = 4
        bCmd(7) = bSetpointValues(1)
        bCmd(8) = bSetpointValues(0)
        bCmd(9) = bSetpointValues(3)
        bCmd(10) = bSetpointValues(2)

        'Calculate the CRC
        objCRC.GenerateCrc(bCmd)
        ReDim CRC(1)
        CRC = objCRC.Crc

        'Send the message
        err = False
        Try
            mSerialCom.Write(bCmd, 0, bCmd.Length)
            mSerialCom.Write(CRC, 0, 2)
        Catch ex As Exception
            err = True
        End Try
        sProcedures.Pop()
        Return err

    End Function 'UpdateSetpointModbus

    Private Function GetRegister(ByVal ID As Integer, ByVal RegAddress As String) As Boolean

        Dim bReg(5) As Byte
        Dim byCRC(1) As Byte
        DeviceID = ID
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)
        ' CShort throws if Register is not a number that fits in 16 bits; ReadModbusReg catches
        ' this and sets the error flag.
        Dim sLoopNum As Short = CShort(RegAddress)

        'Build the Message
        bReg(0) = CByte(DeviceID)
        bReg(1) = MODBUSREAD
        bReg(4) = 0
        bReg(5) = NUMREGISTERS

        'Execute the modbus command
        err = ExecuteModbusCommand(bReg, sLoopNum, 2 * NUMREGISTERS)
        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' bCmd must be the 6-byte request with bytes 2 and 3 left for the address. It is passed ByRef
    ''' and grows to 8 bytes with the CRC, so the caller's array changes. iNumberOfBytes is the data
    ''' byte count expected in the reply.
    ''' </summary>
    Private Function ExecuteModbusCommand(ByRef bCmd() As Byte, ByVal iAddr As Integer, ByVal iNumberOfBytes As Integer) As Boolean

        'Set the necesssary values for the message
        Dim bAddr(1) As Byte
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        ' BitConverter gives the low byte first on little-endian machines, so bytes 1 and 0 are
        ' swapped into Modbus high-then-low order. For example &H2D0 becomes 02 D0.
        bAddr = BitConverter.GetBytes(iAddr)
        bCmd(2) = bAddr(1)
        bCmd(3) = bAddr(0)

        'Calculate the CRC
        objCRC.GenerateCrc(bCmd)
        Dim bCRC(1) As Byte
        bCRC = objCRC.Crc


        ReDim Preserve bCmd(7)
        bCmd(6) = bCRC(0)
        bCmd(7) = bCRC(1)

        'Concurrency Error Handling
        comtries = NumTries
        While comtries > 0
            'Send the message
            err = CBool(TxData(bCmd))
            If Not err Then
                'Read the returned message
                err = RxData(iNumberOfBytes + 5, bCRC)
                ' Setting comtries to 0 here makes the decrement below end the loop at -1. The
                ' error flag from the last attempt is what gets returned.
                If Not err Then comtries = 0
            End If
            'Decrement the comtries variable, cleanup the port if the command was retried
            comtries = comtries - 1
            ' Runs after every attempt, including a successful one, so the next command starts
            ' with empty buffers and a 25 ms pause.
            mSerialCom.DiscardInBuffer()
            mSerialCom.DiscardOutBuffer()
            System.Threading.Thread.Sleep(25)

        End While    'comtries

        sProcedures.Pop()
        Return err

    End Function

    ''' <summary>
    ''' Decodes 62 floats starting after the 3-byte reply header. On the wire each float is low word
    ''' first, each word high byte first, and the bytes are reordered into little-endian for
    ''' BitConverter. The wire bytes 00 00 3F 80 become 00 00 80 3F, which is 1.0.
    ''' </summary>
    Private Sub FormatDoubleIntegerData()

        'Declare the necessary variables
        Dim bValue(3), bwLong0(3), bwLong1(3) As Byte
        Dim j As Integer = 0
        Dim i, fwLocn As Integer
        Dim fIntValue As Single
        Dim lngIndex As Integer = 3
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Start the process of formatting the returned data
        fwLocn = 3
        RxMsg = ""
        RxListData.Clear()
        While j <= 61
            For i = 3 To 0 Step -1
                bwLong1(i) = bRxData(lngIndex)
                lngIndex = lngIndex + 1
            Next i

            'Convert the data
            bValue(0) = bwLong1(2)
            bValue(1) = bwLong1(3)
            bValue(2) = bwLong1(0)
            bValue(3) = bwLong1(1)
            fIntValue = BitConverter.ToSingle(bValue, 0)
            RxListData.Add(fIntValue.ToString)
            RxMsg = RxMsg + fIntValue.ToString
            If j < 61 Then
                RxMsg = RxMsg + " "
            End If
            j = j + 1
        End While
        sProcedures.Pop()
    End Sub


    ''' <summary>
    ''' Decodes 62 16-bit integers starting after the 3-byte reply header, high byte first. The wire
    ''' bytes 01 2C give 300. Values are stored as strings in RxListData and joined by spaces in
    ''' RxMsg.
    ''' </summary>
    Private Sub FormatSingleIntegerData()

        'Declare the necessary variables
        Dim bValue(3), bwLong1(1) As Byte
        Dim j As Integer = 0
        Dim i, fwLocn As Integer
        Dim fIntValue As Single
        Dim lngIndex As Integer = 3
        mProcName = Reflection.MethodBase.GetCurrentMethod().Name
        sProcedures.Push(mProcName)

        'Start the process of formatting the returned data
        fwLocn = 3
        RxMsg = ""
        RxListData.Clear()
        While j <= 61
            For i = 1 To 0 Step -1
                bwLong1(i) = bRxData(lngIndex)
                lngIndex = lngIndex + 1
            Next i

            'Convert the data
            bValue(0) = bwLong1(0)
            bValue(1) = bwLong1(1)
            bValue(2) = 0
            bValue(3) = 0
            fIntValue = CSng(BitConverter.ToInt16(bValue, 0))
            RxListData.Add(fIntValue.ToString())
            RxMsg = RxMsg + fIntValue.ToString

            If j < 61 Then
                RxMsg = RxMsg + " "
            End If

            j = j + 1

        End While
        sProcedures.Pop()
    End Sub

#End Region

End Class

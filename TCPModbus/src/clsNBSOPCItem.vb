''' <summary>
''' Holds the state of one OPC data point: its name, whether clients may write it, a data-type tag,
''' and its current value, quality code and timestamp, plus retry and update-rate counters. Every
''' property stores and returns its value with no checks, so the class only carries data that other
''' code fills in and reads.
''' </summary>
Public Class clsNBSOPCItem
    ''' <summary>
    ''' Values 4 to 28 lie below UNCERTAIN (64), values 68 to 88 lie between UNCERTAIN and GOOD
    ''' (192), and LOCAL_OVERRIDE is GOOD plus 24; the Short base keeps each value in 16 bits.
    ''' </summary>
    Enum OPCQuality As Short
        BAD = 0
        UNCERTAIN = 64
        GOOD = 192
        CONFIG_ERROR = 4
        NOT_CONNECTED = 8
        DEVICE_FAILURE = 12
        SENSOR_FAILURE = 16
        LAST_KNOWN = 20
        COMM_FAILURE = 24
        OUT_OF_SERVICE = 28
        LAST_USABLE = 68
        SENSOR_CAL = 80
        EGU_EXCEEDED = 84
        SUB_NORMAL = 88
        LOCAL_OVERRIDE = 216
    End Enum
    Private msName As String = ""
    Private mbWriteable As Boolean = False
    Private msDataType As String = ""
    ''' <summary>
    ''' -1 marks an update rate that was never set.
    ''' </summary>
    Private miUpdateRate As Integer = -1
    Private moValue As Object
    ''' <summary>
    ''' A new item reports BAD until something assigns a quality.
    ''' </summary>
    Private miQuality As OPCQuality = OPCQuality.BAD
    ''' <summary>
    ''' Stays at the Date default of year 1 until it is set.
    ''' </summary>
    Private mdTimeStamp As Date
    Private miRetryCount As Integer = 0
    ''' <summary>
    ''' Left at 0 unless the owner sets it; clsQUAVOVEXLoop sets it only on some of its items.
    ''' </summary>
    Private miLoopNum As Integer
    Public Sub New(ByVal Name As String)
        msName = Name
    End Sub

#Region "Public Properties"
    Public ReadOnly Property Name As String
        Get
            Name = msName
        End Get
    End Property
    Public Property LoopNum As Integer
        Get
            LoopNum = miLoopNum
        End Get
        Set(ByVal value As Integer)
            miLoopNum = value
        End Set
    End Property
    Public Property Writeable As Boolean
        Get
            Writeable = mbWriteable
        End Get
        Set(ByVal value As Boolean)
            mbWriteable = value
        End Set
    End Property
    Public Property DataType As String
        Get
            DataType = msDataType
        End Get
        Set(ByVal value As String)
            msDataType = value
        End Set
    End Property
    Public Property UpdateRate As Integer
        Get
            UpdateRate = miUpdateRate
        End Get
        Set(ByVal value As Integer)
            miUpdateRate = value
        End Set
    End Property
    Public Property ItemValue As Object
        Get
            ItemValue = moValue
        End Get
        Set(ByVal value As Object)
            moValue = value
        End Set
    End Property
    Public Property Quality As OPCQuality
        Get
            Quality = miQuality
        End Get
        Set(ByVal value As OPCQuality)
            miQuality = value
        End Set
    End Property
    Public Property TimeStamp As DateTime
        Get
            TimeStamp = mdTimeStamp
        End Get
        Set(ByVal value As Date)
            mdTimeStamp = value
        End Set
    End Property
    Public Property RetryCount As Integer
        Get
            RetryCount = miRetryCount
        End Get
        Set(ByVal value As Integer)
            miRetryCount = value
        End Set
    End Property
#End Region

End Class

''' <summary>
''' Holds the settings of one controller: its identifiers, protocol, port, bus address, status and
''' option strings, plus parallel per-loop name and unit arrays indexed 0 to MAXLOOPS. The
''' constructor fills every name slot with "none", and that text marks an empty loop: LoopCount
''' counts the slots that differ from it, and LpIndex reports the first slot that equals it. Loop
''' names are written through the default indexer, which clamps high indexes, while units go through
''' LpUnits, which does not. LpMax is a separately stored count and is not derived from the name
''' array.
''' </summary>
Public Class clsCtrlConfig
    Private Const MAXLOOPS = 62 ' index 62: frmMain reads one past the 62 names of a Modbus controller (LpMax = their count)
    Dim mDevID, mName As String
    ''' <summary>
    ''' Declaring the array with bound MAXLOOPS gives 63 slots, indices 0 to 62.
    ''' </summary>
    Dim mLpNames(MAXLOOPS) As String 'up to 60 loops per device for loops that are PID
    ''' <summary>
    ''' The constructor does not initialize units, so unset entries stay Nothing.
    ''' </summary>
    Dim mLpUnits(MAXLOOPS) As String 'up to 60 loops per device for loops that are PID
    Dim mProtocol As String
    Dim mCommPort As String
    Dim mID As Integer
    Dim mStatus As String
    Dim mType As String
    Dim mOption1 As String
    Dim mOption2 As String
    ''' <summary>
    ''' Assigning LpMax changes only this number and never resizes the arrays.
    ''' </summary>
    Dim mLpMax As Integer = MAXLOOPS
    Dim mUnitTypeInfo As Boolean
    Dim bLoopShutdown As Boolean

    Public Property DevID() As String
        Get
            Return mDevID
        End Get
        Set(ByVal Value As String)
            mDevID = Value
        End Set
    End Property

    Public Property Type() As String
        Get
            Return mType
        End Get
        Set(ByVal Value As String)
            mType = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property


    Public Property Protocol() As String
        Get
            Return mProtocol
        End Get
        Set(ByVal Value As String)
            mProtocol = Value
        End Set
    End Property


    Public Property Port() As String
        Get
            Return mCommPort
        End Get
        Set(ByVal Value As String)
            mCommPort = Value
        End Set
    End Property


    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(ByVal Value As Integer)
            mID = Value
        End Set
    End Property


    ''' <summary>
    ''' As the Default property, obj(i) reads or writes loop name i. The setter clamps any index
    ''' above MAXLOOPS to the last slot, so writing index 70 overwrites slot 62; negative indexes
    ''' are not clamped and throw IndexOutOfRangeException, as does the getter for any index outside
    ''' 0 to 62.
    ''' </summary>
    Default Public Property LpNames(ByVal Index As Integer) As String
        Get
            LpNames = mLpNames(Index)
        End Get
        Set(ByVal Value As String)
            If Index > MAXLOOPS Then
                Index = MAXLOOPS
                mLpNames(Index) = Value
            Else
                mLpNames(Index) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' There is no clamping here, so any index outside 0 to MAXLOOPS throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Property LpUnits(ByVal Index As Integer) As String
        Get
            LpUnits = mLpUnits(Index)
        End Get
        Set(ByVal Value As String)
            mLpUnits(Index) = Value
        End Set
    End Property

    Public Property LpMax() As Integer
        Get
            Return mLpMax
        End Get
        Set(ByVal Value As Integer)
            mLpMax = Value
        End Set
    End Property

    Public Property LpIndex(ByVal Index As Integer) As String
        'get name of loop at end of array to find number of loops in the controller
        Get
            Dim i As Integer = 0
            ' Returns the first "none" slot as text: with names in slots 0 to 4 and "none" in slot
            ' 5 it gives "5". If all 63 slots hold names, the loop ends with i at MAXLOOPS + 1 and
            ' the result is "63".
            For i = 0 To MAXLOOPS
                ' A Nothing name compares unequal to "none", so it counts as an occupied slot.
                If mLpNames(i) <> "none" Then
                    Continue For
                Else
                    LpIndex = i.ToString
                    Exit Property
                End If
            Next
            LpIndex = i.ToString
        End Get
        Set(ByVal Value As String)
            Index = CInt(Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike LpIndex, this counts every non-"none" slot, including those after a gap: names in
    ''' slots 0 to 2 and 5 give LoopCount 4 but LpIndex "3".
    ''' </summary>
    Public ReadOnly Property LoopCount() As Integer
        'get name of loop at end of array to find number of loops in the controller
        Get
            Dim lpcnt As Integer = 0
            For i As Integer = 0 To MAXLOOPS
                If mLpNames(i) <> "none" Then
                    lpcnt += 1
                End If
            Next
            LoopCount = lpcnt
        End Get
    End Property

    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal Value As String)
            mStatus = Value
        End Set
    End Property

    Public Property Option1() As String
        Get
            Return mOption1
        End Get
        Set(ByVal Value As String)
            mOption1 = Value
        End Set
    End Property

    Public Property Option2() As String
        Get
            Return mOption2
        End Get
        Set(ByVal Value As String)
            mOption2 = Value
        End Set
    End Property

    Public Property UnitTypeInfo() As Boolean
        Get
            Return mUnitTypeInfo
        End Get
        Set(ByVal Value As Boolean)
            mUnitTypeInfo = Value
        End Set
    End Property

    Public Property LoopShutdown() As Boolean
        Get
            Return bLoopShutdown
        End Get
        Set(ByVal Value As Boolean)
            bLoopShutdown = Value
        End Set
    End Property

    ''' <summary>
    ''' Name starts as a copy of DevID, and the status starts as "InActive" until the caller changes
    ''' it.
    ''' </summary>
    Public Sub New(ByVal DevID As String, ByVal Protocol As String)
        mDevID = DevID
        mName = DevID
        mID = -1 ' 0 is a valid address
        mCommPort = ""
        mProtocol = Protocol
        mStatus = "InActive"
        mUnitTypeInfo = False
        'Initialize the Loop Names to none
        For i As Integer = 0 To MAXLOOPS
            ' Every slot must hold the "none" marker from the start for LoopCount and LpIndex to
            ' return 0 on a new controller.
            mLpNames(i) = "none"
        Next 'i
    End Sub

End Class

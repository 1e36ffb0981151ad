' Polls controller devices on one or two comm ports through ABModbusCom channel objects, mirrors
' their readings into server tags and queues tag writes back to the devices. Start runs GetDevice,
' which reads an XML file beside the entry assembly into the shared Devices list, the per-device
' loop tables and a list of distinct port names. Only on success does it run BuidTags, which
' registers tags with consecutive handles, fills DevHandle in the same order, opens the ports and
' starts the timer. Each one-second tick counts down per-tag refresh periods, marks due tags and
' runs RefreshTags under a shared lock, which reads marked tags and sends at most one queued write
' per device pass. WriteNewItem feeds that queue, and the update methods parse space-separated
' replies into handles found from a layout of five handles per loop plus three per device.
Imports System.xml
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Timers
Imports System.Threading
Imports System.Reflection
Imports IniXMLReader
Imports JalbeLia
Imports ABModbusCom
Imports System.Runtime.InteropServices

Namespace QuaveTo
Public Class BioFloProAB
    Inherits QuaveTo.GenericServer

    ''' <summary>
    ''' One entry per configured device, in the same order as Devices. Loops holds the device's
    ''' configured loops first, then three extra entries named Lock, Address and SPError, so its
    ''' length is numloops + 3.
    ''' </summary>
    Public Structure LOOPSTRUCT
        Public Loops() As LOOPDEF
    End Structure

    ''' <summary>
    ''' Row indices 0 to 7 into each device's TagStatus and TagUpdate tables. PV through UNITS also
    ''' index Items and give the position of a loop's handle within its block of five.
    ''' </summary>
    Const PV As Integer = 0
    Const SP As Integer = 1
    Const OU As Integer = 2
    Const MODE As Integer = 3
    Const UNITS As Integer = 4
    Const LOCK As Integer = 5
    Const PORT1 As Integer = 6
    Const SPERR As Integer = 7
    ''' <summary>
    ''' RefreshTags and UpdateTimerElapsed scan rows 0 to MAXDEVITEMS - 1 for every device. BuidTags
    ''' uses MAXDEVITEMS - 3 (5) as the handle step from one loop to the next.
    ''' </summary>
    Const MAXDEVITEMS As Integer = 8
    Const SPLOOPS As Integer = 3
    ''' <summary>
    ''' Text written to a tag in place of a value whenever a read fails or a write request is
    ''' rejected.
    ''' </summary>
    Const ERRVAL As String = "-Err-"
    Const SPDEFAULT As String = "      "

    ''' <summary>
    ''' Shared by all instances. It is set around each device call in RefreshTags and cleared by
    ''' RefreshTags' catch. A marked tag found while it is set is not read, but its flag is still
    ''' cleared.
    ''' </summary>
    Private Shared busy As Boolean = False
    ''' <summary>
    ''' Serialises RefreshTags between the channel 1 thread started in BuidTags and the timer
    ''' handler, so only one pass touches the ports and the write queue at a time.
    ''' </summary>
    Private Shared RefreshLock As New Object()
    ''' <summary>
    ''' Set by Close and cleared when BuidTags opens the ports. The timer handler checks it before
    ''' turning the timer back on.
    ''' </summary>
    Private mClosed As Boolean = False
    ''' <summary>
    ''' Status codes returned by Start and GetDevice. GetDevice can also return 1 or the
    ''' configuration error code &amp;HC0040010.
    ''' </summary>
    Const OK As Integer = 0
    Const FAILED As Integer = 1
    ''' <summary>
    ''' Values stored in TagStatus and LOOPDEF.Status. UpdateTimerElapsed counts down only rows that
    ''' are ACTIVE.
    ''' </summary>
    Const ACTIVE As Integer = 2
    Const INACTIVE As Integer = 3
    Const MAXCOMFAIL As Integer = 5

    ''' <summary>
    ''' Column indices into TagUpdate(row, column): the reload period in timer ticks, the countdown,
    ''' the due flag (-1 due, 0 idle) and the remaining tries.
    ''' </summary>
    Const TAGREFRESHTIMER As Integer = 0
    Const TAGREFRESHTIME As Integer = 1
    Const TAGREFRESH As Integer = 2
    Const TAGCOMTRIESINDEX As Integer = 3

    ''' <summary>
    ''' Number of attempts a queued write gets before RefreshTags drops it from the head of
    ''' SPUpdate.
    ''' </summary>
    Const SPUPDATETRIES As Integer = 3

    ''' <summary>
    ''' Reset value for the tries column. It also equals TAGCOMTRIESINDEX (3), so the update methods
    ''' use it as a column index.
    ''' </summary>
    Const COMTRIES As Integer = 3

    ''' <summary>
    ''' Start value of each device's TempSensErrTry and of the per-kind error counters. It is the
    ''' number of bad readings absorbed before ERRVAL is written.
    ''' </summary>
    Const MAXBADREADINGS As Integer = 5
    ''' <summary>
    ''' A device's channel is the 1-based position of its port in ComPortName, so it can only be 1
    ''' or 2.
    ''' </summary>
    Const CHANNEL1 As Integer = 1
    Const CHANNEL2 As Integer = 2

    ''' <summary>
    ''' Default tag descriptors indexed by PV through UNITS. Each ID becomes the last part of a tag
    ''' name, and each Value is the tag's initial value.
    ''' </summary>
    Private Shared Items As ItemDef() = New ItemDef(4) { _
          New ItemDef("PV", "0"), New ItemDef("SP", "0"), New ItemDef("OU", "0"), New ItemDef("Mode", " "), _
          New ItemDef("Units", " ")}
    ''' <summary>
    ''' Shared list of the configured devices. GetDevice appends them in configuration order,
    ''' skipping slots marked "none", and that position is the device index used everywhere else.
    ''' </summary>
    Private Shared Devices As New List(Of DEVICEDEF)()
    ''' <summary>
    ''' Shared FIFO of pending writes. WriteNewItem appends under SyncLock SPUpdate, and RefreshTags
    ''' only ever works on element 0.
    ''' </summary>
    Private Shared SPUpdate As New List(Of WRITEDATA)()
    ''' <summary>
    ''' Parallel to the tag handles: BuidTags adds one entry for each AddItem call, in the same
    ''' order, so DevHandle(h) describes handle h. WriteNewItem depends on this.
    ''' </summary>
    Private DevHandle As New List(Of DEVICEHANDLE)()
    ''' <summary>
    ''' Starts with two entries and is grown by GetDevice with ReDim Preserve when more devices are
    ''' configured.
    ''' </summary>
    Private DeviceLoops(1) As LOOPSTRUCT
    Private Shared mMaxDevices As Integer = 1
    ''' <summary>
    ''' Port for channel 1. It is created in the constructor so GetDevice can set its ReadTimeout,
    ''' and opened in BuidTags on ComPortName(1).
    ''' </summary>
    Private Shared mChannel1 As ABModbusCom.ABModbusCom
    Private Shared Channel1thread As Thread
    Private Shared mChannel2 As ABModbusCom.ABModbusCom
    Private Shared Channel2thread As Thread
    ''' <summary>
    ''' Ticks every second once BuidTags enables it. Each tick drives one countdown pass and one
    ''' RefreshTags call.
    ''' </summary>
    Private WithEvents UpdateTimer As New Timers.Timer
    Private mLogOption As Integer
    Private mPVFlagErr As Integer = MAXBADREADINGS
    ''' <summary>
    ''' These counters gate the single-handle error paths in BadSPReading, BadOUReading,
    ''' BadModeReading and BadLockReading. Each bad reading lowers its counter until it hits zero,
    ''' after which ERRVAL is written, and any valid reading of that kind sets it back to 5. The
    ''' counters are per instance, not per device.
    ''' </summary>
    Private mSPFlagErr As Integer = MAXBADREADINGS
    Private mOUFlagErr As Integer = MAXBADREADINGS
    Private mModeFlagErr As Integer = MAXBADREADINGS
    Private mUnitsFlagErr As Integer = MAXBADREADINGS
    Private mLockFlagErr As Integer = MAXBADREADINGS

    Private oBase As MethodBase
    Private oType As Type
    Private oClassName As String
    Private oProcedureName As String
    ''' <summary>
    ''' Distinct port names in the order devices first use them. This is a VB Collection, so it is
    ''' indexed from 1, and that index becomes each device's channel.
    ''' </summary>
    Private ComPortName As New Microsoft.VisualBasic.Collection()
    ''' <summary>
    ''' Sets up logging, the timer and channel 1, but opens no port and does not enable the timer.
    ''' Start must be called for polling to begin.
    ''' </summary>
    Public Sub New()
        CreateLogDir()
        Try
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.LogTroubleShoot, JalbeLia.JalbeLia.LogTargets.File, "BioFloProAB Comm object created.")

            AddHandler UpdateTimer.Elapsed, AddressOf UpdateTimerElapsed
            ' One tick per second, so every refresh period and back-off in TagUpdate is counted in
            ' seconds.
            UpdateTimer.Interval = 1000
            mChannel1 = New ABModbusCom.ABModbusCom(Logger)
            ' The thread runs Channel1Update once, which is a single RefreshTags pass. BuidTags
            ' starts it after opening the ports.
            Channel1thread = New Threading.Thread(AddressOf Channel1Update)
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Records the class name used as the prefix of every later log line. It then loads the
    ''' configuration and builds tags only when loading returned OK. An exception from either step
    ''' yields FAILED; otherwise the GetDevice status is returned.
    ''' </summary>
    Public Function Start() As Integer
        oBase = System.Reflection.MethodBase.GetCurrentMethod()
        oType = oBase.ReflectedType
        oClassName = oType.Name
        oProcedureName = System.Reflection.MethodBase.GetCurrentMethod().Name

        Try
            Start = GetDevice()
            ' Tags and ports are set up only after a clean configuration load, so a partial device
            ' list never gets handles.
            If Start = OK Then BuidTags(Items)
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
            Return FAILED
        End Try
    End Function
    ''' <summary>
    ''' Thread entry point and timer body. Both simply run RefreshTags, which takes RefreshLock
    ''' itself.
    ''' </summary>
    Private Sub Channel1Update()

        RefreshTags()
    End Sub
    Private Sub Channel2Update()

        RefreshTags()
    End Sub
    ''' <summary>
    ''' Reads BioFloProAB.xml into Devices, Me.DeviceLoops and ComPortName, then assigns each device
    ''' its channel. It returns OK, 1 when the file is missing or more than two ports are used, or
    ''' &amp;HC0040010 when a required key is blank or parsing throws. On any error, the devices
    ''' read before the failure stay in the lists.
    ''' </summary>
    Public Function GetDevice() As Integer
        Dim sFilePath As String = Environment.CurrentDirectory & "\\BioFloProAB.xml"
        Dim fExists As Boolean
        Dim DeviceLoops As New List(Of LOOPDEF)
        Dim DeviceLoop As LOOPDEF
        oProcedureName = System.Reflection.MethodBase.GetCurrentMethod().Name

        GetDevice = OK
        Dim oXMLRead As INIXMLReader.INIReader
        ' The first path is overwritten here, so the file is always looked up next to the entry
        ' assembly, not in the current directory.
        sFilePath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & _
        "\BioFloProAB.xml"
        fExists = File.Exists(sFilePath)
        Logger.LogEvent(JalbeLia.JalbeLia.LogType.LogTroubleShoot, JalbeLia.JalbeLia.LogTargets.File, "BioFloProAB.XML File Path = : " & sFilePath)

        If fExists Then
            Dim sSection As String = ""
            Dim sRefreshSection As String = ""
            Dim SDataItem As String
            Dim sData As String
            Dim i As Integer
            Dim mLoop As Integer
            Dim DevDef As DEVICEDEF

            oXMLRead = New INIXMLReader.INIReader
            Try
                ' The log filter level is applied before anything else is read, so it controls the
                ' rest of this method's logging.
                mLogOption = Convert.ToInt32(oXMLRead.GetXMLSection("SYSCONFIG", "logoption", sFilePath))
                Logger.FilterLevel = mLogOption
                ' The configured count is stored minus one so that it can serve as the upper bound
                ' of the For loop. For example, maxdevices 3 gives mMaxDevices 2, and keys "1",
                ' "2" and "3" are read.
                mMaxDevices = Convert.ToInt32(oXMLRead.GetXMLSection("DEVICELIST", "maxdevices", sFilePath) - 1)
                ' With maxdevices 3 the array becomes indices 0 to 2. With 1 or 2 it keeps its
                ' original two entries.
                If mMaxDevices > 0 Then ReDim Preserve Me.DeviceLoops(mMaxDevices)
                ' Only channel 1 gets this timeout. Channel 2 is created later in BuidTags and
                ' keeps its default.
                mChannel1.ReadTimeout = Convert.ToInt32(oXMLRead.GetXMLSection("DEVICELIST", "comtimeout", sFilePath))
                For i = 0 To mMaxDevices
                    sSection = oXMLRead.GetXMLSection("DEVICELIST", (i + 1).ToString, sFilePath)
                    ' A missing numbered key ends device reading with the config error. Devices
                    ' already appended stay.
                    If sSection = "" Then
                        GetDevice = &HC0040010
                        Exit For
                    End If
                    ' A slot named "none" is skipped without appending, so later devices shift
                    ' down and Devices.Count still matches the next free slot in Me.DeviceLoops.
                    If sSection <> "none" Then
                        DevDef = New DEVICEDEF()
                        DevDef.name = oXMLRead.GetXMLSection(sSection, "name", sFilePath)
                        sData = oXMLRead.GetXMLSection(sSection, "id", sFilePath)
                        If sData = "" Then
                            GetDevice = &HC0040010
                            Exit For
                        End If

                        DevDef.ID = sData
                        DevDef.portname = oXMLRead.GetXMLSection(sSection, "port", sFilePath)
                        Dim mPortCount As Integer = 1
                        ' A linear search keeps ComPortName free of duplicates. Setting mPortCount
                        ' to Count on a match ends the Do loop after the increment.
                        If ComPortName.Count = 0 Then
                            ComPortName.Add(DevDef.portname)
                        Else
                            Dim Found As Boolean = False
                            Do While mPortCount < ComPortName.Count + 1
                                If ComPortName.Item(mPortCount) = DevDef.portname Then
                                    Found = True
                                    mPortCount = ComPortName.Count
                                End If
                                mPortCount += 1
                            Loop
                            If Not Found Then ComPortName.Add(DevDef.portname)
                        End If
                        If DevDef.portname = "" Then
                            GetDevice = &HC0040010
                            Exit For
                        End If

                        DevDef.baudrate = oXMLRead.GetXMLSection(sSection, "baud", sFilePath)
                        If DevDef.baudrate = "" Then
                            GetDevice = &HC0040010
                            Exit For
                        End If

                        sData = oXMLRead.GetXMLSection(sSection, "loopsperdevice", sFilePath)
                        If sData = "" Then
                            GetDevice = &HC0040010
                            Exit For
                        End If
                        DevDef.loopsperdevice = sData

                        sData = oXMLRead.GetXMLSection(sSection, "loops", sFilePath)
                        If sData = "" Then
                            GetDevice = &HC0040010
                            Exit For
                        End If
                        DevDef.numloops = sData
                        DevDef.comfail = 0
                        DevDef.TempSensErrTry = MAXBADREADINGS
                        'Get the data items and create associated device handles
                        'Tag status refers to the status of the given tag, active or inactive
                        'Tag update refers to which type of tag data to update( 0=PV,1=SP,2=OU,3=Mode)
                        sRefreshSection = oXMLRead.GetXMLSection(sSection, "readrefresh", sFilePath)
                        If sRefreshSection = "" Then
                            GetDevice = &HC0040010
                            Exit For
                        End If
                        'PV
                        DevDef.TagStatus(PV) = ACTIVE
                        ' The reload period for each kind comes from the section named by
                        ' "readrefresh", in timer ticks. Convert.ToInt32 throws on a non-numeric
                        ' value, which the catch turns into the config error.
                        DevDef.TagUpdate(PV, TAGREFRESHTIMER) = Convert.ToInt32(oXMLRead.GetXMLSection(sRefreshSection, "PV", sFilePath))
                        ' The countdown starts at 1, so the first timer tick makes every active
                        ' kind due at once.
                        DevDef.TagUpdate(PV, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(PV, TAGCOMTRIESINDEX) = COMTRIES
                        'SP
                        DevDef.TagStatus(SP) = ACTIVE
                        DevDef.TagUpdate(SP, TAGREFRESHTIMER) = Convert.ToInt32(oXMLRead.GetXMLSection(sRefreshSection, "SP", sFilePath))
                        DevDef.TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES

                        'OU
                        DevDef.TagStatus(OU) = ACTIVE
                        DevDef.TagUpdate(OU, TAGREFRESHTIMER) = Convert.ToInt32(oXMLRead.GetXMLSection(sRefreshSection, "OU", sFilePath))
                        DevDef.TagUpdate(OU, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(OU, TAGCOMTRIESINDEX) = COMTRIES

                        'MODE'
                        DevDef.TagStatus(MODE) = ACTIVE
                        DevDef.TagUpdate(MODE, TAGREFRESHTIMER) = Convert.ToInt32(oXMLRead.GetXMLSection(sRefreshSection, "MODE", sFilePath))
                        DevDef.TagUpdate(MODE, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(MODE, TAGCOMTRIESINDEX) = COMTRIES


                        'UNITS'
                        DevDef.TagStatus(UNITS) = ACTIVE
                        ' With a period of 0, the first tick counts 1 down to 0, marks UNITS due
                        ' and reloads 0. On later ticks the countdown goes negative and never
                        ' equals 0 again, so UNITS is marked only once.
                        DevDef.TagUpdate(UNITS, TAGREFRESHTIMER) = 0
                        DevDef.TagUpdate(UNITS, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(UNITS, TAGCOMTRIESINDEX) = COMTRIES

                        'LOCK'
                        DevDef.TagStatus(LOCK) = ACTIVE
                        DevDef.TagUpdate(LOCK, TAGREFRESHTIMER) = Convert.ToInt32(oXMLRead.GetXMLSection(sRefreshSection, "LOCK", sFilePath))
                        DevDef.TagUpdate(LOCK, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(LOCK, TAGCOMTRIESINDEX) = COMTRIES

                        'PORT1'
                        DevDef.TagStatus(PORT1) = INACTIVE
                        ' PORT1 is INACTIVE, so the timer never counts it down and it is never
                        ' read.
                        DevDef.TagUpdate(PORT1, TAGREFRESHTIMER) = 30
                        DevDef.TagUpdate(PORT1, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(PORT1, TAGCOMTRIESINDEX) = COMTRIES

                        'Loop update error count'
                        DevDef.TagStatus(SPERR) = ACTIVE
                        ' The SPERR row is due every 5 ticks. It is served from the channel's
                        ' SPUpdateCount, with no device call.
                        DevDef.TagUpdate(SPERR, TAGREFRESHTIMER) = 5
                        DevDef.TagUpdate(SPERR, TAGREFRESHTIME) = TAGREFRESHTIME
                        DevDef.TagUpdate(SPERR, TAGCOMTRIESINDEX) = COMTRIES

                        Dim oRegex As New Regex(",")

                        Dim LoopItems() As String
                        DeviceLoops.Clear()
                        ' Each loop is read from the "<section>Loops" section under keys "1" to
                        ' numloops, as comma-separated "name,units,offset".
                        For mLoop = 1 To DevDef.numloops
                            DeviceLoop = New LOOPDEF
                            DeviceLoop.ID = DevDef.ID
                            SDataItem = oXMLRead.GetXMLSection(sSection & "Loops", mLoop.ToString, sFilePath)
                            If SDataItem = "" Then
                                ' Exit For leaves only this inner loop. Setting i to mMaxDevices
                                ' makes the outer loop stop after this device, which is still
                                ' finished and appended with the loops read so far.
                                i = mMaxDevices
                                GetDevice = &HC0040010
                                Exit For
                            End If
                            ' A value with fewer than three fields throws IndexOutOfRange on the
                            ' following lines, and the catch returns the config error.
                            LoopItems = oRegex.Split(SDataItem)
                            DeviceLoop.name = LoopItems(0)
                            DeviceLoop.Units = LoopItems(1)
                            ' Offset is the 1-based token position of this loop in a device reply.
                            ' The update methods read token Offset - 1, so "Temp,C,2" reads the
                            ' second token.
                            DeviceLoop.Offset = LoopItems(2)
                            DeviceLoop.Key = mLoop
                            DeviceLoop.Status = ACTIVE
                            DeviceLoop.active = True
                            DeviceLoop.TagUpdate(0, 3) = COMTRIES
                            DeviceLoop.TagUpdate(1, 3) = COMTRIES
                            DeviceLoop.TagUpdate(2, 3) = COMTRIES
                            DeviceLoop.TagUpdate(3, 3) = COMTRIES
                            DeviceLoops.Add(DeviceLoop)
                            DevDef.Loops.Add(DeviceLoop)
                        Next
                        Dim DeviceLockLoop As New LOOPDEF
                        DeviceLockLoop.name = "Lock"
                        DeviceLockLoop.Units = ""
                        DeviceLockLoop.Offset = 0
                        ' After a full For loop, mLoop is numloops + 1, so each of the three extra
                        ' entries gets that key. For example, four loops give key 5.
                        DeviceLockLoop.Key = mLoop
                        DeviceLockLoop.Status = ACTIVE
                        DeviceLockLoop.active = True
                        DeviceLockLoop.TagUpdate(0, 3) = COMTRIES
                        DeviceLockLoop.TagUpdate(1, 3) = COMTRIES
                        DeviceLoops.Add(DeviceLockLoop)
                        DevDef.Loops.Add(DeviceLockLoop)
                        Dim DeviceAddr As New LOOPDEF
                        DeviceAddr.name = "Address"
                        DeviceAddr.Units = ""
                        DeviceAddr.Offset = 0
                        DeviceAddr.Key = mLoop
                        ' The Address entry takes its SP from the device's "Port1" key. Unlike the
                        ' Lock and SPError entries, it gets no Status, active or tries values.
                        DeviceAddr.SP = oXMLRead.GetXMLSection(sSection, "Port1", sFilePath)
                        DeviceLoops.Add(DeviceAddr)
                        DevDef.Loops.Add(DeviceAddr)

                        Dim DeviceSpUpdate As New LOOPDEF
                        DeviceSpUpdate.name = "SPError"
                        DeviceSpUpdate.Units = ""
                        DeviceSpUpdate.Offset = 0
                        DeviceSpUpdate.Key = mLoop
                        DeviceSpUpdate.Status = ACTIVE
                        DeviceSpUpdate.active = True
                        DeviceSpUpdate.TagUpdate(0, 3) = COMTRIES
                        DeviceSpUpdate.TagUpdate(1, 3) = COMTRIES
                        DeviceLoops.Add(DeviceSpUpdate)
                        DevDef.Loops.Add(DeviceSpUpdate)
                        ' The list is copied before Devices.Add, so the index Devices.Count is the
                        ' position this device will take.
                        Me.DeviceLoops(Devices.Count).Loops = DeviceLoops.ToArray()
                        Devices.Add(DevDef)
                    End If

                Next

            Catch ex As Exception
                GetDevice = &HC0040010
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
            End Try
        Else
            ' A missing file returns 1 without reading anything, and Devices stays empty.
            GetDevice = 1
        End If
        ' Only two channel objects exist, so a third distinct port fails the whole load even if
        ' every device parsed.
        If ComPortName.Count > 2 Then
            GetDevice = 1
        End If
        If GetDevice <> 0 Then
            If ComPortName.Count > 2 Then
                MsgBox("An error occured while building the device list, units can be assigned to only 2 different comm ports.", MsgBoxStyle.Critical, "Number of comm ports used error.")
            End If
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Unable to locate XML file at : " & sFilePath & " or file is corrupt.")

        End If
        ' Channel numbers are 1-based positions in ComPortName. With ports COM3 then COM1 in
        ' first-use order, COM3 devices get channel 1 and COM1 devices get channel 2.
        For ii As Integer = 1 To ComPortName.Count
            For jj As Integer = 0 To Devices.Count - 1
                If ComPortName.Item(ii) = Devices(jj).portname Then Devices(jj).channel = ii
            Next
        Next
        Return GetDevice
    End Function
    ''' <summary>
    ''' Registers handles in a fixed layout. Each device takes numloops × 5 + 3 consecutive handles:
    ''' PV, SP, OU, MODE and UNITS for each loop, then Lock, Address and SPError. It also adds one
    ''' DevHandle per handle, opens the ports, enables the timer and starts the channel 1 thread.
    ''' </summary>
    Public Sub BuidTags(ByRef Items() As ItemDef)
        Dim TagHandle As Integer = 0
        Dim CurrentDevice As Integer = 0
        Try

            'Build a list of tags that we will need to access
            While CurrentDevice < Devices.Count
                Dim loopcnt As Integer = 0
                Dim curLoop As Integer = 0
                ' The three extra positions after the configured loops handle the Lock, Address
                ' and SPError entries that GetDevice appended to the device's loop array.
                While curLoop < Devices(CurrentDevice).numloops + 3
                    Dim xTaghand As New DEVICEHANDLE

                    If curLoop < Devices(CurrentDevice).numloops Then

                        Dim thand As New DEVICEHANDLE
                        thand.Field = loopcnt
                        ' A handle is TagHandle plus the kind index, and the name is
                        ' "device.loop.PV". PV starts as NOT_CONNECTED, while the other kinds
                        ' start with good quality.
                        AddItem(0 + TagHandle, Devices(CurrentDevice).name & "." & DeviceLoops(CurrentDevice).Loops(curLoop).name & "." & Items(PV).ID, 1, _
                                Items(PV).Value, _
                                OPCQuality.NOT_CONNECTED, System.DateTime.Now, 1000) ' Underlying cache of device handles
                        thand.LoopIndex = PV
                        thand.device = CurrentDevice
                        thand.ID = Devices(CurrentDevice).ID
                        thand.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand.channel = Devices(CurrentDevice).channel
                        thand.mode = 0
                        DevHandle.Add(thand)

                        Dim thand1 As New DEVICEHANDLE
                        AddItem(1 + TagHandle, Devices(CurrentDevice).name & "." & DeviceLoops(CurrentDevice).Loops(curLoop).name & "." & Items(SP).ID, 3, _
                                Items(SP).Value, _
                                (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles 
                        thand1.Field = loopcnt
                        thand1.LoopIndex = SP
                        thand1.device = CurrentDevice
                        thand1.ID = Devices(CurrentDevice).ID
                        thand1.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        ' Only SP handles carry the loop offset. RefreshTags passes Offset - 1 to
                        ' UpdateSetpoints, which is the only write that uses it.
                        thand1.Offset = DeviceLoops(CurrentDevice).Loops(curLoop).Offset
                        thand1.channel = Devices(CurrentDevice).channel
                        thand1.mode = 1
                        DevHandle.Add(thand1)

                        Dim thand2 As New DEVICEHANDLE
                        AddItem(2 + TagHandle, Devices(CurrentDevice).name & "." & DeviceLoops(CurrentDevice).Loops(curLoop).name & "." & Items(OU).ID, 1, _
                                Items(OU).Value, _
                                (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles
                        thand2.LoopIndex = OU
                        thand2.device = CurrentDevice
                        thand2.ID = Devices(CurrentDevice).ID
                        thand2.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand2.channel = Devices(CurrentDevice).channel
                        thand2.mode = 2
                        DevHandle.Add(thand2)

                        Dim thand3 As New DEVICEHANDLE
                        AddItem(3 + TagHandle, Devices(CurrentDevice).name & "." & DeviceLoops(CurrentDevice).Loops(curLoop).name & "." & Items(MODE).ID, 1, _
                                Items(MODE).Value, _
                                (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles
                        thand3.LoopIndex = MODE
                        thand3.device = CurrentDevice
                        thand3.ID = Devices(CurrentDevice).ID
                        thand3.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand3.channel = Devices(CurrentDevice).channel
                        thand3.mode = 3
                        DevHandle.Add(thand3)


                        Dim thand4 As New DEVICEHANDLE
                        ' UNITS starts with the configured units text rather than the Items
                        ' default. It is never read from the device afterwards.
                        AddItem(4 + TagHandle, Devices(CurrentDevice).name & "." & DeviceLoops(CurrentDevice).Loops(curLoop).name & "." & Items(UNITS).ID, 1, _
                                Devices(CurrentDevice).Loops(curLoop).Units, _
                                (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles
                        thand4.LoopIndex = UNITS
                        thand4.device = CurrentDevice
                        thand4.ID = Devices(CurrentDevice).ID
                        thand4.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand4.channel = Devices(CurrentDevice).channel
                        thand4.mode = 4
                        DevHandle.Add(thand4)
                        ' Moves to the next loop's block of five handles. For example, two loops
                        ' occupy handles 0 to 9 and the Lock handle follows at 10.
                        TagHandle = TagHandle + MAXDEVITEMS - 3
                        loopcnt += 1
                        curLoop += 1
                    Else


                        ' Handle numloops × 5 within the device block. Its mode of 5 makes a write
                        ' to it go to SetLock.
                        AddItem(TagHandle, Devices(CurrentDevice).name & ".Lock", 3, Items(MODE).Value, (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles
                        Dim thand3 As New DEVICEHANDLE
                        thand3.LoopIndex = 0
                        thand3.device = CurrentDevice
                        thand3.ID = Devices(CurrentDevice).ID
                        thand3.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand3.channel = Devices(CurrentDevice).channel
                        thand3.mode = 5
                        DevHandle.Add(thand3)
                        curLoop += 1
                        TagHandle += 1

                        'This tag name needs to refer to the offset into the setpoint ID table-must be updated by the first four setpoints as that address is the first four in the ID table, Port1
                        AddItem(TagHandle, Devices(CurrentDevice).name & ".Address", 2, "1", (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles
                        Dim thand2 As New DEVICEHANDLE
                        thand2.LoopIndex = 0
                        thand2.device = CurrentDevice
                        thand2.ID = Devices(CurrentDevice).ID
                        thand2.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand2.channel = Devices(CurrentDevice).channel
                        thand2.mode = 6
                        DevHandle.Add(thand2)
                        curLoop += 1
                        TagHandle += 1

                        AddItem(TagHandle, Devices(CurrentDevice).name & ".SPError", 3, "1", (OPC_QUALITY_GOOD Or OPC_LIMIT_OK), System.DateTime.Now, 1000) ' Underlying cache of device handles
                        Dim thand6 As New DEVICEHANDLE
                        thand6.LoopIndex = 0
                        thand6.device = CurrentDevice
                        thand6.ID = Devices(CurrentDevice).ID
                        thand6.LoopName = DeviceLoops(CurrentDevice).Loops(curLoop).name
                        thand6.channel = Devices(CurrentDevice).channel
                        thand6.mode = 7
                        DevHandle.Add(thand6)
                        curLoop += 1
                        TagHandle += 1

                    End If

                End While
                CurrentDevice += 1
            End While
            ' With no devices, ComPortName(1) throws, the catch logs it, and the timer and threads
            ' are never started.
            mChannel1.PortName = ComPortName(1)
            mChannel1.SetupPort()
            mChannel1.Open()
            mClosed = False
            ' The port is opened before the timer and the thread can trigger any read on channel
            ' 1.
            UpdateTimer.Enabled = True
            Channel1thread.Start()
            ' A second channel object exists only when devices use two ports. Devices on that port
            ' have channel 2.
            If ComPortName.Count > 1 Then
                mChannel2 = New ABModbusCom.ABModbusCom(Logger)
                mChannel2.PortName = ComPortName(2)
                mChannel2.SetupPort()
                mChannel2.Open()

            End If
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' A countdown pass, run once per second. For each device with loops, each ACTIVE row that is
    ''' not already due is decremented, and on reaching 0 it is reloaded with its period and marked
    ''' due (-1). Then RefreshTags runs on this thread with the timer off, so ticks do not pile up
    ''' behind a slow pass.
    ''' </summary>
    Public Sub UpdateTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim curDevice As Integer = 0
        Dim curTag As Integer = 0
        Try
            While curDevice < Devices.Count
                While curTag < MAXDEVITEMS
                    If Devices(curDevice).numloops > 0 And Devices(curDevice).TagStatus(curTag) = ACTIVE Then
                        ' The flag is an integer tested with a bitwise Not. Not 0 is -1 (true) and
                        ' Not -1 is 0 (false), so only rows still waiting for RefreshTags are
                        ' skipped. For example, a period of 5 marks PV on ticks 1, 6, 11 and so on
                        ' while reads succeed.
                        If Not Devices(curDevice).TagUpdate(curTag, TAGREFRESH) Then
                            Devices(curDevice).TagUpdate(curTag, TAGREFRESHTIME) -= 1
                            If Devices(curDevice).TagUpdate(curTag, TAGREFRESHTIME) = 0 Then
                                Devices(curDevice).TagUpdate(curTag, TAGREFRESHTIME) = Devices(curDevice).TagUpdate(curTag, TAGREFRESHTIMER)
                                Devices(curDevice).TagUpdate(curTag, TAGREFRESH) = -1
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.LogTroubleShoot, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDevice).name & " curDevice = " & curDevice.ToString & " " & curTag.ToString & " " & Devices(curDevice).TagUpdate(0, TAGREFRESH).ToString)
                            End If

                        End If


                    End If
                    curTag += 1
                End While
                curTag = 0
                curDevice += 1
            End While
            ' The timer is stopped before the blocking refresh. It is restarted afterwards unless
            ' Close ran in the meantime.
            UpdateTimer.Enabled = False
            Channel1Update()
            If Not mClosed Then
                UpdateTimer.Enabled = True
            End If
            Exit Sub
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Under RefreshLock, for each device in order: reads every row marked -1 through
    ''' RefreshTagItem and clears the mark, then handles the head of SPUpdate if there is one. A
    ''' pass can therefore send up to Devices.Count queued writes. The Boolean result is never
    ''' assigned.
    ''' </summary>
    Private Function RefreshTags() As Boolean

        Dim curDevice As Integer = 0
        Dim curTag As Integer = 0
        Dim ErrorStatus As Boolean
        SyncLock RefreshLock
        Try

            'Index of zero equals PV
            While curDevice < Devices.Count
                While curTag < MAXDEVITEMS
                    ' The mark is cleared even when busy blocked the read, so a skipped row waits
                    ' for its next countdown.
                    If Devices(curDevice).TagUpdate(curTag, TAGREFRESH) = -1 Then
                        If Not busy Then
                            busy = True
                            'Update tags
                            RefreshTagItem(Devices(curDevice).channel, Devices(curDevice).ID, curDevice, curTag)
                            busy = False
                        End If
                        Devices(curDevice).TagUpdate(curTag, TAGREFRESH) = 0
                    End If


                    curTag += 1
                End While
                curTag = 0

                'Check for any pending setpoint updates
                If Not busy Then
                    ' The head write is tried after every device's reads, not only the device it
                    ' targets. Each attempt is surrounded by two 250 ms sleeps.
                    If SPUpdate.Count > 0 Then
                        'One cycle of the timer should elapse between repeated requests for a setpoint write.
                        System.Threading.Thread.Sleep(250)
                        ' BAD entries come from WriteNewItem's rejected input. They are never sent
                        ' and count as failed attempts.
                        If SPUpdate(0).Quality <> OPCQuality.BAD Then
                            busy = True
                            If SPUpdate(0).channel = CHANNEL1 Then
                                ' The handle's mode chooses the operation: 1 writes a setpoint, 5
                                ' the lock, 6 the Port1 ID, and 7 only stores the value as the
                                ' channel's SPUpdateCount. Modes 0, 2, 3 and 4 match no case, so
                                ' nothing is sent for them.
                                Select Case SPUpdate(0).mode
                                    Case 1
                                        ' The 1-based loop offset becomes a 0-based index for the
                                        ' channel.
                                        ErrorStatus = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset - 1, SPUpdate(0).value)
                                        ' Setting the device's SP countdown to 1 makes the next
                                        ' tick mark its SP row, so the written value is read back
                                        ' within about a second.
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                    Case 5
                                        ErrorStatus = mChannel1.SetLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                    Case 6
                                        ErrorStatus = mChannel1.SetPort1ID(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                    Case 7
                                        mChannel1.SPUpdateCount = SPUpdate(0).value
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                End Select
                            ElseIf SPUpdate(0).channel = CHANNEL2 Then
                                Select Case SPUpdate(0).mode
                                    Case 1
                                        ErrorStatus = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset - 1, SPUpdate(0).value)
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                    Case 5
                                        ErrorStatus = mChannel2.SetLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                    Case 6
                                        ErrorStatus = mChannel2.SetPort1ID(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                    Case 7
                                        mChannel2.SPUpdateCount = SPUpdate(0).value
                                        Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = TAGREFRESHTIME
                                End Select

                            End If

                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.LogTroubleShoot, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Port = " & mChannel1.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change request made.")
                        Else
                            ErrorStatus = True
                        End If
                        ' ErrorStatus True means the write failed. The entry stays at the head and
                        ' is tried again on a later pass until its tries run out, and later entries
                        ' wait behind it.
                        SyncLock SPUpdate
                            ' The head is copied, changed and stored back under the same lock
                            ' WriteNewItem uses, so appends during this step cannot move element
                            ' 0. A valid write starts with 3 tries; three failures in a row take
                            ' it to 0 and remove it.
                            Dim wd As WRITEDATA = SPUpdate(0)
                            wd.tries -= 1
                            If Not ErrorStatus Or wd.tries <= 0 Then
                                SPUpdate.RemoveAt(0)
                            Else
                                SPUpdate(0) = wd
                            End If
                        End SyncLock
                        busy = False
                        'One cycle of the timer should elapse between repeated requests for a setpoint write.
                        System.Threading.Thread.Sleep(250)
                    End If
                End If

                curDevice += 1

            End While
        Catch ex As Exception
            busy = False
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDevice).name & "Error = " & ex.Message)
        End Try
        End SyncLock
    End Function
    ''' <summary>
    ''' Reads one kind of data for one device on its channel, updates that kind's countdown and
    ''' status, and hands the reply or the error to the matching update method. UNITS and PORT1 have
    ''' no case, so a due UNITS row only has its mark cleared.
    ''' </summary>
    Private Sub RefreshTagItem(mChannel As Integer, ID As Integer, Index As Integer, Item As Integer)
        Dim err As Boolean
        Dim sMsg As String = ""
        Try
            'Update tag values using recently retrieved data       
            Select Case Item
                Case PV
                    If mChannel = CHANNEL1 Then
                        err = mChannel1.GetCurrentValues(ID)
                        If Not err Then
                            sMsg = mChannel1.ReadMsg
                            ' On success the countdown is reloaded with the normal period. On
                            ' failure it becomes 60 plus the period, so a period of 5 waits 65
                            ' ticks before the next try.
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        Else
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        End If
                    Else
                        err = mChannel2.GetCurrentValues(ID)
                        If Not err Then
                            sMsg = mChannel2.ReadMsg
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        Else
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        End If

                    End If

                    ' The first PV failure after a good read, detected by LOCK still being ACTIVE,
                    ' stops OU, UNITS, MODE and LOCK polling and pushes errors into their tags
                    ' once. While the device is down, only PV, SP and SPERR are polled.
                    If err Then
                        If Devices(Index).TagStatus(LOCK) = ACTIVE Then
                            Devices(Index).TagStatus(OU) = INACTIVE
                            Devices(Index).TagStatus(UNITS) = INACTIVE
                            Devices(Index).TagStatus(MODE) = INACTIVE
                            Devices(Index).TagStatus(LOCK) = INACTIVE

                            updateOU(Index, "", True)


                            updateModes(Index, "", True)


                            updateLock(Index, "", True)
                        End If
                    Else
                        ' A good PV read restarts OU, MODE and LOCK with a countdown of 1, so they
                        ' are read on the next tick. UNITS is not restarted.
                        If Devices(Index).TagStatus(OU) = INACTIVE Then
                            Devices(Index).TagStatus(OU) = ACTIVE
                            Devices(Index).TagUpdate(OU, TAGREFRESHTIME) = TAGREFRESHTIME
                        End If
                        If Devices(Index).TagStatus(MODE) = INACTIVE Then
                            Devices(Index).TagStatus(MODE) = ACTIVE
                            Devices(Index).TagUpdate(MODE, TAGREFRESHTIME) = TAGREFRESHTIME

                        End If
                        If Devices(Index).TagStatus(LOCK) = INACTIVE Then
                            Devices(Index).TagStatus(LOCK) = ACTIVE
                            Devices(Index).TagUpdate(LOCK, TAGREFRESHTIME) = TAGREFRESHTIME

                        End If
                    End If
                    ' A call that succeeds but leaves an empty message is treated as a failure
                    ' before the tags are updated. The countdown reload above has already happened
                    ' either way.
                    If sMsg = "" Then err = True
                    updatePV(Index, sMsg, err)
                Case SP
                    If mChannel = CHANNEL1 Then
                        err = mChannel1.GetSetpoints(ID)
                        If Not err Then
                            sMsg = mChannel1.ReadMsg
                            Devices(Index).TagUpdate(SP, TAGREFRESHTIME) = Devices(Index).TagUpdate(SP, TAGREFRESHTIMER)
                        Else
                            Devices(Index).TagUpdate(SP, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(SP, TAGREFRESHTIMER)
                        End If
                    Else
                        err = mChannel2.GetSetpoints(ID)
                        If Not err Then
                            sMsg = mChannel2.ReadMsg
                            Devices(Index).TagUpdate(SP, TAGREFRESHTIME) = Devices(Index).TagUpdate(SP, TAGREFRESHTIMER)
                        Else
                            Devices(Index).TagUpdate(SP, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(SP, TAGREFRESHTIMER)
                        End If
                    End If
                    If sMsg = "" Then err = True
                    updateSP(Index, sMsg, err)

                Case OU
                    If mChannel = CHANNEL1 Then
                        err = mChannel1.GetControllerOutputs(ID)
                        If Not err Then
                            sMsg = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetControllerOutputs(ID)
                        If Not err Then
                            sMsg = mChannel2.ReadMsg
                        End If

                    End If
                    ' A failed OU read deactivates only OU, so it stops being polled until a later
                    ' good PV read restores it.
                    If err Then
                        Devices(Index).TagStatus(OU) = INACTIVE
                    Else
                        Devices(Index).TagStatus(OU) = ACTIVE
                    End If
                    If sMsg = "" Then err = True
                    updateOU(Index, sMsg, err)
                Case MODE
                    If mChannel = CHANNEL1 Then
                        err = mChannel1.GetControlModes(ID)
                        If Not err Then
                            sMsg = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetControlModes(ID)
                        If Not err Then
                            sMsg = mChannel2.ReadMsg
                        End If
                    End If
                    If err Then
                        Devices(Index).TagStatus(MODE) = INACTIVE
                    Else
                        Devices(Index).TagStatus(MODE) = ACTIVE
                    End If
                    If sMsg = "" Then err = True
                    updateModes(Index, sMsg, err)
                ' Lock replies go to updateLock with no empty-message check; updateLock tests the
                ' first token itself.
                Case LOCK
                    If mChannel = CHANNEL1 Then
                        err = mChannel1.GetLock(ID)
                        If Not err Then
                            sMsg = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetLock(ID)
                        If Not err Then
                            sMsg = mChannel2.ReadMsg
                        End If
                    End If
                    updateLock(Index, sMsg, err)
                ' SPERR makes no device call. It publishes the channel's SPUpdateCount, which a
                ' mode 7 write sets, so err is always False here.
                Case SPERR
                    If mChannel = CHANNEL1 Then
                        err = False
                        If Not err Then
                            sMsg = mChannel1.SPUpdateCount.ToString
                        End If
                    Else
                        err = False
                        If Not err Then
                            sMsg = mChannel2.SPUpdateCount.ToString
                        End If
                    End If
                    updateSPUpdateErr(Index, sMsg, err)
            End Select
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": ID = " & ID.ToString & " Item index = " & Item.ToString & " " & ex.Message)
        End Try
        ' Runs on every path, giving at least 50 ms between consecutive device calls within a
        ' pass.
        Thread.Sleep(50)
    End Sub

    ''' <summary>
    ''' Queues a write for handle itemHandle and returns at once; RefreshTags sends it later. It
    ''' returns OK for a numeric value, &amp;H80070057 for an empty one (also setting the tag to
    ''' ERRVAL), and 1 when conversion or the handle lookup throws. Rejected values are still queued
    ''' as BAD entries, which RefreshTags never sends.
    ''' </summary>
    Public Function WriteNewItem(ByVal itemHandle As Integer, _
                    ByVal itemValue As String) As Integer

        Dim err As Integer = OK
        Dim ival As Double
        Dim SPUpdateValue As New WRITEDATA

        Try
            ' DevHandle(itemHandle) throws for a handle past the end, so the catch queues an entry
            ' with no ID, channel or mode.
            SPUpdateValue.ID = DevHandle(itemHandle).ID
            If itemValue <> "" Then
                'Make sure that this conversion will not cause any problems
                ival = Convert.ToDouble(itemValue)
                SPUpdateValue.newval = True
                SPUpdateValue.index = itemHandle
                ' The original text is queued, not the converted Double, so the device gets the
                ' value as the client wrote it.
                SPUpdateValue.value = itemValue
                SPUpdateValue.Quality = OPCQuality.GOOD
                SPUpdateValue.tries = SPUPDATETRIES
                SPUpdateValue.offset = DevHandle(itemHandle).Offset
                SPUpdateValue.channel = DevHandle(itemHandle).channel
                ' Mode, channel and offset come from the handle, so the same queue entry can
                ' become a setpoint, lock, Port1 ID or SPUpdateCount write.
                SPUpdateValue.mode = DevHandle(itemHandle).mode
            Else
                SPUpdateValue.newval = True
                SPUpdateValue.Quality = OPCQuality.BAD
                SetItemValue(itemHandle, ERRVAL, 0, DateTime.Now)
                err = &H80070057
            End If
            'Test for validity
            If SPUpdateValue.newval Then
                SyncLock SPUpdate
                    SPUpdate.Add(SPUpdateValue)
                End SyncLock
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Number of setpoint write items = " & SPUpdate.Count.ToString)
            End If
            Return err
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
            SPUpdateValue.newval = True
            SPUpdateValue.Quality = OPCQuality.BAD
            SyncLock SPUpdate
                SPUpdate.Add(SPUpdateValue)
            End SyncLock
            Return 1
        End Try
    End Function


    ''' <summary>
    ''' Writes the PV handle of each loop of device curDev from a space-separated reply. The handle
    ''' is devoffset + 5 × loop, and the value is token Offset - 1. Blank or non-numeric tokens go
    ''' through BadPVReading's per-device gate, and blank tokens also count down a three-strike
    ''' counter per loop.
    ''' </summary>
    Private Sub updatePV(curDev As Integer, sData As String, err As Boolean)
        Dim oRegex As New Regex(" ")
        Dim curtag As Integer = 0
        Dim varName As Integer
        Dim devoffset As Integer
        ' devoffset is the first handle of this device: the sum of numloops × 5 + 3 over the
        ' earlier devices. Two earlier devices with 2 and 4 loops give 13 + 23 = 36.
        While curtag < curDev
            devoffset += (Devices(curtag).numloops * 5 + 3)
            curtag += 1
        End While
        Try
            curtag = 0
            ' On a failed read, every loop's PV is set to ERRVAL with quality 24 straight away.
            ' The gated call then only affects the last loop's handle.
            If err Then
                While curtag < Devices(curDev).numloops
                    varName = (5 * curtag) + PV + devoffset
                    SetTag(varName, ERRVAL, 24)
                    curtag += 1
                End While
                BadPVReading(curDev, varName)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Got comm error.")
            Else
                ' Splitting on a single space turns doubled spaces into empty tokens, which is how
                ' the blank case arises. An offset past the last token throws, and the catch
                ' handles it.
                Dim sData1() As String = oRegex.Split(sData)
                Dim i1 As Integer

                While curtag < Devices(curDev).numloops
                    varName = (5 * curtag) + PV + devoffset
                    i1 = (DeviceLoops(curDev).Loops(curtag).Offset - 1)
                    If sData1(i1) = "" Then
                        BadPVReading(curDev, varName)
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Tag value " & i1.ToString & " is blank")
                        With DeviceLoops(curDev)
                            ' Each loop has its own counter, starting at 3. Three blank readings
                            ' in a row write ERRVAL with quality 0 and reset it, independently of
                            ' TempSensErrTry.
                            .Loops(curtag).TagUpdate(0, 3) = .Loops(curtag).TagUpdate(0, 3) - 1
                            If DeviceLoops(curDev).Loops(curtag).TagUpdate(0, 3) = 0 Then
                                SetTag(varName, ERRVAL, 0)
                                DeviceLoops(curDev).Loops(curtag).TagUpdate(0, 3) = COMTRIES

                            End If
                        End With
                    ElseIf Not IsNumeric(sData1(i1)) Then
                        BadPVReading(curDev, varName)
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Tag value " & i1.ToString & " is not numberic.")
                        If sData1(i1) = "9999" Or sData1(i1) = "-60" Then Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Tag value " & i1.ToString & " is out of range.")
                    Else
                        ' Quality 192 is the value every valid reading gets in the update methods.
                        SetTag(varName, sData1(i1), 192)
                        ' Only a good reading on the first loop re-arms the device's
                        ' TempSensErrTry to 5. A device whose first loop keeps failing keeps its
                        ' counter low even when other loops are good.
                        If curtag = 0 Then
                            mPVFlagErr = 5
                            Devices(curDev).TempSensErrTry = MAXBADREADINGS
                        End If
                        DeviceLoops(curDev).Loops(curtag).TagUpdate(0, 3) = COMTRIES
                    End If
                    curtag += 1
                End While

            End If
        Catch ex As Exception
            BadPVReading(curDev, varName)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sData & " " & ex.Message)

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Uses a per-device counter. The first five bad readings after a re-arm only decrement
    ''' TempSensErrTry, and from the sixth on each call writes ERRVAL with quality 0 to tagindex
    ''' until a good first-loop reading resets the counter. The stage strings are never read.
    ''' </summary>
    Private Sub BadPVReading(curDev As Integer, tagindex As Integer)

        Dim stage As String = "BadPV-1"
        Try
            If Devices(curDev).TempSensErrTry > 0 Then
                Devices(curDev).TempSensErrTry -= 1
                stage = "BadPV-2"
                Exit Sub
            End If
            stage = "BadPV-3"

            SetTag(tagindex, ERRVAL, 0)
            stage = "BadPV-4"

        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)

            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same per-device gate, but once it is open it writes ERRVAL to the PV handle 5 ×
    ''' index + tagoffset for every loop from index up to numloops - 1.
    ''' </summary>
    Private Sub BadPVReading(curDev As Integer, tagoffset As Integer, index As Integer)

        Dim tagID As Integer = 0
        Dim stage As String = "BadPV-1A"

        Try
            If Devices(curDev).TempSensErrTry > 0 Then
                Devices(curDev).TempSensErrTry -= 1
                stage = "BadPV-2A"
                Exit Sub
            End If
            While index < Devices(curDev).numloops

                stage = "BadPV-3A." & index.ToString
                tagID = (5 * index) + PV + tagoffset
                SetTag(tagID, ERRVAL, 0)
                stage = "BadPV-4A." & index.ToString
                index += 1
            End While
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' The same handle arithmetic and token mapping as updatePV, for SP handles. Bad values are
    ''' gated by the instance-wide mSPFlagErr rather than a per-device counter, and there is no
    ''' per-loop blank counter.
    ''' </summary>
    Private Sub updateSP(curDev As Integer, sdata As String, err As Boolean)

        Dim oRegex As New Regex(" ")
        Dim curTag As Integer = 0
        Dim varName As Integer
        Dim devoffset As Integer
        While curTag < curDev
            devoffset += (Devices(curTag).numloops * 5 + 3)
            curTag += 1
        End While
        Try
            curTag = 0
            If err Then
                While curTag < Devices(curDev).numloops
                    varName = (5 * curTag) + SP + devoffset
                    SetTag(varName, ERRVAL, 24)
                    curTag += 1
                End While
                BadSPReading(varName)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Got comm error.")

            Else
                Dim sValues() As String = oRegex.Split(sdata)
                Dim premapindex As Integer
                'Loop through device loop array 
                While curTag < Devices(curDev).numloops
                    varName = (5 * curTag) + SP + devoffset
                    premapindex = (DeviceLoops(curDev).Loops(curTag).Offset - 1)
                    If sValues(premapindex) = "" Then Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Tag value " & premapindex.ToString & " is blank")
                    ' IsNumeric is also False for an empty token, so a blank value is logged twice
                    ' and then goes through BadSPReading.
                    If Not IsNumeric(sValues(premapindex)) Then
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Tag value " & premapindex.ToString & " is not numeric.")

                        BadSPReading(varName)
                    Else
                        'Otherwise, we have a valid reading
                        SetTag(varName, sValues(premapindex), 192)
                        mSPFlagErr = 5
                        ' COMTRIES is 3, the same column as TAGCOMTRIESINDEX, so this resets the
                        ' loop's tries for the SP row to 3.
                        DeviceLoops(curDev).Loops(curTag).TagUpdate(SP, COMTRIES) = 3
                    End If
                    curTag += 1
                End While
            End If
        Catch ex As Exception
            BadSPReading(varName)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)


        End Try
    End Sub

    ''' <summary>
    ''' Absorbs the first five bad SP readings after any valid SP reading on any device. Later calls
    ''' write ERRVAL with quality 0 to tagindex.
    ''' </summary>
    Private Sub BadSPReading(tagindex As Integer)

        Dim stage As String = "BadSP-1"

        Try

            If mSPFlagErr > 0 Then
                mSPFlagErr -= 1
                stage = "BadSP-2"
                Exit Sub
            End If
            stage = "BadSP-3"

            SetTag(tagindex, ERRVAL, 0)
            stage = "BadSP-4"

        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' Uses the mSPFlagErr gate and, once open, writes ERRVAL to SP handle 5 × index + tagoffset
    ''' for each loop from index to numloops - 1.
    ''' </summary>
    Private Sub BadSPReading(curDev As Integer, tagoffset As Integer, index As Integer)

        Dim tagID As Integer = 0
        Dim stage As String = "BadSP-1A"

        Try

            If mSPFlagErr > 0 Then
                mSPFlagErr -= 1
                stage = "BadSP-2A"
                Exit Sub
            End If
            While index < Devices(curDev).numloops
                stage = "BadSP-3A." & index.ToString
                tagID = (5 * index) + SP + tagoffset
                SetTag(tagID, ERRVAL, 0)
                stage = "BadSP-4A." & index.ToString
                index += 1
            End While
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)


        End Try
    End Sub

    ''' <summary>
    ''' Updates OU handles with the same layout and token mapping as updateSP. On error it marks
    ''' every loop's OU tag and returns early; otherwise non-numeric tokens go through mOUFlagErr.
    ''' </summary>
    Private Sub updateOU(curDev As Integer, sdata As String, err As Boolean)

        Dim oRegex As New Regex(" ")
        Dim curTag As Integer = 0
        Dim varName As Integer
        Dim devoffset As Integer
        While curTag < curDev
            devoffset += (Devices(curTag).numloops * 5 + 3)
            curTag += 1
        End While
        Try
            curTag = 0
            If err Then
                While curTag < Devices(curDev).numloops
                    varName = (5 * curTag) + OU + devoffset
                    SetTag(varName, ERRVAL, 24)
                    curTag += 1
                End While
                BadOUReading(varName)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Got comm error.")

                ' Exiting early keeps the error path from splitting an empty reply.
                Exit Sub
            End If

            Dim sValues() As String = oRegex.Split(sdata)
            Dim premapindex As Integer
            'Loop through device loop array 
            While curTag < Devices(curDev).numloops
                varName = (5 * curTag) + OU + devoffset
                premapindex = (DeviceLoops(curDev).Loops(curTag).Offset - 1)
                If sValues(premapindex) = "" Then
                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Tag value " & premapindex.ToString & " is blank")
                End If
                If Not IsNumeric(sValues(premapindex)) Then
                    BadOUReading(varName)
                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Tag value " & premapindex.ToString & " is not numeric.")

                Else
                    'Otherwise, we have a valid reading
                    SetTag(varName, sValues(premapindex), 192)
                    mOUFlagErr = 5
                    DeviceLoops(curDev).Loops(curTag).TagUpdate(OU, COMTRIES) = 3
                End If

                curTag += 1
            End While
        Catch ex As Exception
            BadOUReading(varName)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Same gate as BadSPReading, using mOUFlagErr. It is quiet for five bad OU readings, then
    ''' writes ERRVAL with quality 0.
    ''' </summary>
    Private Sub BadOUReading(tagindex As Integer)

        Dim stage As String = "BadOU-1"


        Try

            If mOUFlagErr > 0 Then
                mOUFlagErr -= 1
                stage = "BadOU-2"
                Exit Sub
            End If
            stage = "BadOU-3"

            SetTag(tagindex, ERRVAL, 0)
            stage = "BadOU-4"

        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Uses the mOUFlagErr gate and then writes ERRVAL to OU handle 5 × index + tagoffset for each
    ''' remaining loop.
    ''' </summary>
    Private Sub BadOUReading(curDev As Integer, tagoffset As Integer, index As Integer)

        Dim tagID As Integer = 0
        Dim stage As String = "BadOU-1A"


        Try

            If mOUFlagErr > 0 Then
                mOUFlagErr -= 1
                stage = "BadOU-2A"
                Exit Sub
            End If
            While index < Devices(curDev).numloops

                stage = "BadOU-3A." & index.ToString
                tagID = (5 * index) + OU + tagoffset
                SetTag(tagID, ERRVAL, 0)
                stage = "BadOU-4A." & index.ToString
                index += 1
            End While
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)


        End Try
    End Sub

    ''' <summary>
    ''' Updates MODE handles with the same layout and token mapping. Tokens are published as text
    ''' with no numeric check, so only a comm error or an exception reaches BadModeReading.
    ''' </summary>
    Private Sub updateModes(curDev As Integer, sdata As String, err As Boolean)

        Dim oRegex As New Regex(" ")

        Dim curTag As Integer = 0
        Dim varName As Integer
        Dim devoffset As Integer
        While curTag < curDev
            devoffset += (Devices(curTag).numloops * 5 + 3)
            curTag += 1
        End While
        Try
            curTag = 0
            If err Then
                While curTag < Devices(curDev).numloops
                    varName = (5 * curTag) + MODE + devoffset
                    SetTag(varName, ERRVAL, 24)
                    curTag += 1
                End While
                BadModeReading(varName)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Got comm error.data = :" & sdata)
                Exit Sub
            End If

            Dim sValues() As String = oRegex.Split(sdata)
            Dim premapindex As Integer

            'Loop through device loop array 
            While curTag < Devices(curDev).numloops
                varName = (5 * curTag) + MODE + devoffset
                premapindex = (DeviceLoops(curDev).Loops(curTag).Offset - 1)
                If sValues(premapindex) = "" Then Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Tag value " & premapindex.ToString & " is blank")
                ' Any token is written with quality 192, including a blank one.
                SetTag(varName, sValues(premapindex), 192)
                mModeFlagErr = 5
                DeviceLoops(curDev).Loops(curTag).TagUpdate(MODE, COMTRIES) = 3
                curTag += 1
            End While
        Catch ex As Exception
            BadModeReading(varName)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' Same five-call gate, using mModeFlagErr, which updateSPUpdateErr also resets and calls.
    ''' </summary>
    Private Sub BadModeReading(tagindex As Integer)

        Dim stage As String = "BadModes-1"


        Try

            If mModeFlagErr > 0 Then
                mModeFlagErr -= 1
                stage = "BadModes-2"
                Exit Sub
            End If
            stage = "BadModes-3"

            SetTag(tagindex, ERRVAL, 0)
            stage = "BadModes-4"

        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)

        End Try
    End Sub
    ''' <summary>
    ''' Uses the mModeFlagErr gate and then writes ERRVAL to MODE handle 5 × index + tagoffset for
    ''' each remaining loop.
    ''' </summary>
    Private Sub BadModeReading(curDev As Integer, tagoffset As Integer, index As Integer)

        Dim tagID As Integer = 0
        Dim stage As String = "BadModes-1A"


        Try

            If mModeFlagErr > 0 Then
                mModeFlagErr -= 1
                stage = "BadModes-2A"
                Exit Sub
            End If
            While index < Devices(curDev).numloops

                stage = "BadModes-3A." & index.ToString
                tagID = (5 * index) + MODE + tagoffset
                SetTag(tagID, ERRVAL, 0)
                stage = "BadModes-4A." & index.ToString
                index += 1
            End While
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Writes the device's single Lock handle. The whole reply text is stored, not one token, and a
    ''' blank first token goes through the mLockFlagErr gate.
    ''' </summary>
    Private Sub updateLock(curDev As Integer, sdata As String, err As Boolean)

        Dim oRegex As New Regex(" ")
        Dim curTag As Integer = 0
        Dim varName As Integer
        Dim devoffset As Integer
        Try

            ' Starting at -1 also adds the current device, so devoffset is the first handle of the
            ' next device and the Lock handle is devoffset - 3. With two loops on device 0: 13 - 3
            ' = 10.
            curTag = -1
            While curTag < curDev
                devoffset += (Devices(curTag + 1).numloops * 5 + 3)
                curTag += 1
            End While
            curTag = 0
            If err Then
                varName = devoffset - 3
                SetTag(varName, ERRVAL, 24)
                curTag += 1
                BadLockReading(varName)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Got comm error.")
                Exit Sub
            End If

            Dim sValues() As String = oRegex.Split(sdata)
            varName = devoffset - 3
            'Check for bad readings
            If sValues(0) = "" Then
                BadLockReading(varName)
            Else
                SetTag(varName, sdata, 192)
                mLockFlagErr = 5
            End If
            ' This resets tries on the device's first loop entry, in the MODE row's column.
            DeviceLoops(curDev).Loops(curTag).TagUpdate(MODE, COMTRIES) = 3
            curTag += +1


        Catch ex As Exception
            BadLockReading(varName)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' Same five-call gate as the other kinds, using mLockFlagErr, after which ERRVAL is written
    ''' with quality 0.
    ''' </summary>
    Private Sub BadLockReading(tagindex As Integer)
        Dim stage As String = "BadLock-1"
        Try
            If mLockFlagErr > 0 Then
                mLockFlagErr -= 1
                stage = "BadLock-2"
                Exit Sub
            End If
            stage = "BadLock-3"

            SetTag(tagindex, ERRVAL, 0)
            stage = "BadLock-4"
            Exit Sub
        Catch ex As Exception
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Bug, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Publishes a device's SPUpdateCount text into its SPError handle, the last handle of its
    ''' block. It uses the same next-device offset as updateLock.
    ''' </summary>
    Private Sub updateSPUpdateErr(curDev As Integer, sdata As String, err As Boolean)

        Dim oRegex As New Regex(" ")
        Dim curTag As Integer = 0
        Dim varName As Integer
        Dim devoffset As Integer
        Try

            curTag = -1
            While curTag < curDev
                devoffset += (Devices(curTag + 1).numloops * 5 + 3)
                curTag += 1
            End While
            curTag = 0
            If err Then
                varName = devoffset - 3
                SetTag(varName, ERRVAL, 24)
                curTag += 1
                BadModeReading(varName)
                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Got comm error.")
                Exit Sub
            End If

            Dim sValues() As String = oRegex.Split(sdata)
            ' devoffset - 1 is the SPError handle. With two loops on device 0 this is 12.
            varName = devoffset - 1
            'Check for bad readings
            If sValues(0) = "" Then
                BadLockReading(varName)
            End If

            ' The text is written with quality 192 even when the blank-token check above fired.
            SetTag(varName, sdata, 192)
            mModeFlagErr = 5
            DeviceLoops(curDev).Loops(curTag).TagUpdate(MODE, COMTRIES) =
            3
            curTag += +1


        Catch ex As Exception
            BadModeReading(varName)
            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.File, oClassName & "." & System.Reflection.MethodBase.GetCurrentMethod().Name & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)


        End Try
    End Sub
    ''' <summary>
    ''' Thin wrapper over SetItemValue: err is passed as the item quality and the time is always
    ''' now.
    ''' </summary>
    Private Sub SetTag(i As Integer, value As String, err As Short)
        SetItemValue(i, value, err, DateTime.Now)
    End Sub
    ''' <summary>
    ''' Stopping only the timer means a refresh pass already running finishes first. mClosed then
    ''' stops the handler from turning the timer back on.
    ''' </summary>
    Public Sub Close()
        mClosed = True
        UpdateTimer.Enabled = False
    End Sub
End Class
End Namespace

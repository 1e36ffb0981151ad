' Polls serial Modbus RTU controllers listed in an XML config and exposes each controller loop's
' readings as OPC items, queuing client writes to send back to the devices. Start runs GetDevice
' to build Devices, DeviceLoops and ComPortName from the file. It then runs BuidTags, which adds
' the items, records one DEVICEHANDLE per item in DevHandle, opens up to two ports and enables the
' one-second timer. Each tick counts down per-item refresh times, flags items that are due, then
' calls RefreshTags. RefreshTags reads each flagged item through RefreshTagItem and the update*
' methods, then drains the SPUpdate queue that WriteNewItem fills. Item indexes passed to AddItem
' equal DevHandle positions, and every later lookup by handle relies on that.
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports System.Threading.Timer
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.IO
Imports INIXMLReader
Imports System.Timers
Imports System.Reflection
Imports NbsAfsModbus.AfsModbus
Imports JalbeLia


Namespace QuaveTo

    ''' <summary>
    ''' Devices, SPUpdate, busy and both channel objects are Shared, so every instance works on one
    ''' device list, one write queue and one pair of ports. DevHandle, DeviceLoops, the procedure
    ''' stack and the bad-reading counters belong to the instance.
    ''' </summary>
    Public Class ModbusClass
        Inherits GenericServer

        ''' <summary>
        ''' Loops of one device as read from config, held per Devices position in DeviceLoops.
        ''' </summary>
        Structure LOOPSTRUCT

            ''' <summary>
            ''' Holds the device's real loops in config order, followed by the five unit-info
            ''' pseudo-loops when unit info is enabled.
            ''' </summary>
            Dim Loops() As LOOPDEF


        End Structure
        ''' <summary>
        ''' Item kinds 0 to 7. They index the first dimension of a device's TagStatus and TagUpdate,
        ''' the Items and ScanItem arrays, and the handle mode that picks the write call in
        ''' RefreshTags.
        ''' </summary>
        Private Const PV = 0
        Private Const SP = 1
        Private Const OU = 2
        Private Const UNITS = 3
        Private Const MODE = 4
        Private Const SHUTDOWN = 5
        Private Const LOCK = 6
        Private Const UNITINFO = 7
        Private Const MAXDEVITEMS = 8
        ''' <summary>
        ''' Text written into an item when a read fails, paired with a BAD or COMM_FAILURE quality.
        ''' </summary>
        Private Const ERRVAL = "-Err-"
        Private Const SPDEFAULT = "      "
        ''' <summary>
        ''' OK and FAILED are the Start and GetDevice return codes, and OK is also written into
        ''' TAGREFRESH to clear a due flag. ACTIVE and INACTIVE are TagStatus values, and only
        ''' ACTIVE kinds are counted down by the timer.
        ''' </summary>
        Private Const OK = 0
        Private Const FAILED = 1
        Private Const ACTIVE = 2
        Private Const INACTIVE = 3
        Private Const MAXCOMFAIL = 5
        ''' <summary>
        ''' Second-dimension slots of TagUpdate. TAGREFRESHTIMER is the configured interval in ticks
        ''' and TAGREFRESHTIME the running countdown. TAGREFRESH is the due flag (-1 due, 0 clear),
        ''' TAGCOMTRIESINDEX a per-loop retry counter and TAGONESHOT the unit-info read-once latch.
        ''' TAGUPDATEDONE is set to -1 at load, and DHANDLEINDEX holds the DevHandle position of a
        ''' loop's item.
        ''' </summary>
        Private Const TAGREFRESHTIMER = 0
        Private Const TAGREFRESHTIME = 1
        Private Const TAGREFRESH = 2
        Private Const TAGCOMTRIESINDEX = 3
        Private Const TAGONESHOT = 4
        Private Const TAGUPDATEDONE = 5
        Private Const DHANDLEINDEX = 6
        ''' <summary>
        ''' Number of sends a queued write gets before RefreshTags drops it.
        ''' </summary>
        Private Const SPUPDATETRIES = 3
        ''' <summary>
        ''' COMTRIES refills the per-loop blank-reading counters after a good reading.
        ''' MAXBADREADINGS is how many bad readings the Bad*Reading methods absorb before marking an
        ''' item BAD.
        ''' </summary>
        Private Const COMTRIES = 3
        Private Const MAXBADREADINGS = 5
        ''' <summary>
        ''' Values of a device's channel field, which is the 1-based position of its port name in
        ''' ComPortName.
        ''' </summary>
        Private Const CHANNEL1 = 1
        Private Const CHANNEL2 = 2
        ''' <summary>
        ''' Indexed by PV through SHUTDOWN. ID is the suffix of each loop item name and Value its
        ''' initial value in BuidTags, so the order here must match the kind constants.
        ''' </summary>
        Private Shared Items() As ItemDef = {New ItemDef("PV", "0"), New ItemDef("SP", "0"), New ItemDef("OU", "0"), New ItemDef("Units", " "), New ItemDef("Mode", " "), New ItemDef("Shutdown", " ")}
        ''' <summary>
        ''' Text for each item kind 0 to 7, used only in the timer's due-item log line.
        ''' </summary>
        Private ScanItem() As String = {"PV", "SP", "OU", "UUNITS", "MODE", "SHUTDOWN", "LOCK", "UNITINFO"}
        ''' <summary>
        ''' Set while a read or a write drain is on the wire. RefreshTags skips reads and the write
        ''' drain while it is set.
        ''' </summary>
        Shared busy As Boolean = False
        ''' <summary>
        ''' One entry per item added in BuidTags, in the same order, so the item index given to
        ''' AddItem is also the position here. WriteNewItem and SetTag depend on this match.
        ''' </summary>
        Private DevHandle As New List(Of DEVICEHANDLE)
        ''' <summary>
        ''' Holds only devices whose DEVICELIST key is not "none", in config order. A position here
        ''' is the device index stored in DevHandle.device and used for DeviceLoops.
        ''' </summary>
        Private Shared Devices As New List(Of DEVICEDEF)
        ''' <summary>
        ''' Highest zero-based device slot, which is the configured maxdevices minus one.
        ''' </summary>
        Private Shared mMaxDevices As Integer = 1
        ''' <summary>
        ''' Starts with two slots and is grown by GetDevice to mMaxDevices + 1 slots.
        ''' </summary>
        Private DeviceLoops(1) As LOOPSTRUCT
        ''' <summary>
        ''' Channel 1 serves the first distinct port name and channel 2 the second. The channel 2
        ''' object is created only when a second port name exists.
        ''' </summary>
        Private Shared mChannel1 As NbsAfsModbus.AfsModbus
        Private Shared Channel1thread As Thread
        Private Shared mChannel2 As NbsAfsModbus.AfsModbus
        Private Shared Channel2thread As Thread
        ''' <summary>
        ''' Fires every second once BuidTags enables it, and its handler pauses it while a polling
        ''' pass runs.
        ''' </summary>
        Private WithEvents UpdateTimer As New System.Timers.Timer
        Private mLogOption As Integer
        Private mPVFlagErr As Integer = 5
        ''' <summary>
        ''' These counters are decremented by their Bad*Reading method (mLockFlagErr inside
        ''' updateLock) and refilled to MAXBADREADINGS by a good reading from any device. One
        ''' counter is therefore shared by every device and loop of its kind.
        ''' </summary>
        Private mSPFlagErr As Integer = 5
        Private mOUFlagErr As Integer = 5
        Private mModeFlagErr As Integer = 5
        Private mUnitsFlagErr As Integer = 5
        Private mLockFlagErr As Integer = 5
        Private mUnitInfoFlagErr As Integer = 5
        ''' <summary>
        ''' mModName and mProcName prefix every log line. Each method pushes the caller's mProcName
        ''' onto sProcedures, sets its own name, and pops the caller's name back on the way out.
        ''' </summary>
        Private mModName As String
        Private mProcName As String = Nothing
        Private sProcedures As New Stack(Of String)
        ''' <summary>
        ''' Distinct port names in first-seen order. This Collection is 1-based, and an entry's
        ''' position becomes the channel number of the devices on that port.
        ''' </summary>
        Private ComPortName As New Collection
        Private bUnitInfo As Boolean = False
        ''' <summary>
        ''' Counts the unit-info items BuidTags adds for the current device, and is stored in that
        ''' device's SPLoopCount.
        ''' </summary>
        Private mSPLoopCount As Integer = 0
        ''' <summary>
        ''' Step of BuidTags's item index per loop: 5, or 6 when the device also has a shutdown
        ''' item.
        ''' </summary>
        Private mItemsPerLoop As Integer = 5
        ''' <summary>
        ''' Pending writes, oldest first. WriteNewItem appends to it, and RefreshTags sends entries
        ''' and removes them from the head.
        ''' </summary>
        Private Shared SPUpdate As New List(Of WRITEDATA)
        ''' <summary>
        ''' Held by WriteNewItem, Close and the timer tick so the write queue and the procedure
        ''' stack are changed by one thread at a time.
        ''' </summary>
        Private Shared ReadOnly mSyncLock As New Object
        ''' <summary>
        ''' Set by Close so that a tick already running does not re-enable the timer when it
        ''' finishes.
        ''' </summary>
        Private mClosed As Boolean = False

        ''' <summary>
        ''' Only prepares the object: the channel 1 object, the log prefix, the tick handler and a
        ''' one-second interval. The timer stays disabled and the thread unstarted until BuidTags
        ''' runs, so Start must be called before anything is polled.
        ''' </summary>
        Public Sub New()

            CreateLogDir()

            ' mChannel1 is Shared, so constructing another instance replaces the channel object
            ' for all instances.
            mChannel1 = New NbsAfsModbus.AfsModbus(Logger)

            ' The declaring type's name becomes the fixed first part of every log prefix.
            mModName = MethodBase.GetCurrentMethod().DeclaringType.Name
            mProcName = MethodBase.GetCurrentMethod().Name

            Try

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, "Modbus Comm object created. ")

                ' Add a handler for the elapsed event of the timer

                AddHandler Me.UpdateTimer.Elapsed, AddressOf Me.UpdateTimerElapsed

                UpdateTimer.Interval = 1000 ' Update the device ever second

                ' Created here but started in BuidTags after the port is open, where it runs a
                ' single Channel1Update pass.
                Channel1thread = New Thread(AddressOf Channel1Update)


            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

        End Sub


        ''' <summary>
        ''' Returns OK when the config loaded. Any nonzero GetDevice code skips BuidTags, so no
        ''' items are added, no port is opened and the timer never starts. An exception thrown here
        ''' becomes FAILED.
        ''' </summary>
        Public Function Start() As Integer

            'Read & build the cfg database

            Dim ErrNum As Integer

            ' Save the caller's name so log lines written inside name this method, and restore it
            ' before returning.
            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name

            Try

                ErrNum = GetDevice()

                If ErrNum = OK Then

                    ' Items is passed only to name the loop items and give their initial values.
                    BuidTags(Items)

                End If

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

                ErrNum = FAILED

            End Try

            mProcName = sProcedures.Pop

            Return ErrNum

        End Function

        ''' <summary>
        ''' Queues a client write rather than sending it. The entry takes the target device ID,
        ''' offset, channel, mode and loop name from DevHandle(itemHandle), and the next RefreshTags
        ''' pass sends it. Returns 0 when queued, &amp;H80070057 for an empty value and 1 when an
        ''' exception occurred.
        ''' </summary>
        Public Function WriteNewItem(ByVal itemHandle As Integer, ByVal itemValue As String) As Integer

            Dim SpValue As Double

            Dim curDev As Integer = 0
            Dim ErrNum As Integer

            Dim SpData(81) As Char
            Dim index As Integer
            Dim count As Integer

            Dim ntry As WRITEDATA

            index = 0
            count = 0
            ErrNum = 0

            ntry = New WRITEDATA

            ' The lock keeps this append and the procedure-name stack from changing while a timer
            ' tick holds the same lock.
            SyncLock mSyncLock

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name

            Try

                ' itemHandle must be a DevHandle position. An out-of-range value throws here, and
                ' the Catch still queues a BAD entry that RefreshTags discards.
                ntry.ID = DevHandle(itemHandle).ID

                If Not itemValue = "" Then
                    ' Every write value must parse as a number, including lock and shutdown values. A
                    ' non-numeric string throws here and lands in the Catch.
                    SpValue = Convert.ToDouble(itemValue)
                    ntry.newval = True
                    ntry.index = itemHandle
                    ntry.value = itemValue
                    ntry.Quality = OPCQuality.GOOD
                    ' Each entry starts with SPUPDATETRIES sends, and RefreshTags lowers the count
                    ' after each failed send.
                    ntry.tries = SPUPDATETRIES
                    ' BuidTags sets an offset only on SP and shutdown handles, the two write modes
                    ' whose calls take one.
                    ntry.offset = DevHandle(itemHandle).Offset
                    ntry.channel = DevHandle(itemHandle).channel
                    ' The mode selects the write call in RefreshTags (SP, LOCK or SHUTDOWN). Other
                    ' modes match no case there and send nothing.
                    ntry.mode = DevHandle(itemHandle).mode
                    ntry.loopname = DevHandle(itemHandle).LoopName
                Else
                    ' An empty value is queued as BAD, so the drain removes it without sending,
                    ' and the item itself is set to ERRVAL here.
                    ntry.newval = True
                    ntry.Quality = OPCQuality.BAD
                    ' Set the quality on failure
                    SetItemValue(itemHandle, ERRVAL, 0, Date.Now)
                    ErrNum = &H80070057
                End If

                'Add the item to the SpUpdate structure

                If ntry.newval = True Then

                    ' newval is set in both branches above, so each call that gets this far
                    ' appends exactly one entry, including an empty-value one.
                    SPUpdate.Add(ntry)

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Number of setpoint write items = " & SPUpdate.Count.ToString)

                End If

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

                ' A failed lookup or conversion still appends an entry marked BAD. It carries only
                ' the fields filled before the throw, and RefreshTags removes it without sending.
                ntry.newval = True
                ntry.Quality = OPCQuality.BAD
                SPUpdate.Add(ntry)
                ErrNum = &H1

            End Try

            ' Popped inside the lock so the stack is restored before another thread can push.
            mProcName = sProcedures.Pop

            End SyncLock

            Return ErrNum

        End Function

        ''' <summary>
        ''' Stops polling. mClosed is set under the lock the tick holds, so a tick in progress
        ''' finishes first and then sees mClosed and leaves the timer off.
        ''' </summary>
        Public Sub Close()
            SyncLock mSyncLock
                mClosed = True
                UpdateTimer.Enabled = False
            End SyncLock
        End Sub

        ''' <summary>
        ''' Reads ModOPC.xml beside the entry assembly, fills Devices, DeviceLoops and ComPortName,
        ''' then assigns each device its channel. Returns 0 on success and 1 when the file is
        ''' missing or more than two ports are named. Returns &amp;HC0040010 when a required key is
        ''' empty; devices read before the failing one stay in Devices.
        ''' </summary>
        Public Function GetDevice() As Integer

            Dim ConfigFileStr As String = Environment.CurrentDirectory & "\\ModOPC.xml"
            Dim ConfigFileExists As Boolean
            Dim count As Integer
            Dim match() As String
            Dim myReader As INIReader
            Dim myloop As LOOPDEF
            Dim tmpLoops As New List(Of LOOPDEF)
            Dim ErrNum As Integer

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name

            ErrNum = 0

            ' The path built at the declaration is replaced here, so the config is read from the
            ' entry assembly's folder, not the current directory.
            ConfigFileStr = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) & "\ModOPC.xml"
            ConfigFileExists = File.Exists(ConfigFileStr)

            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, "ModOPC.XML File Path = : " & ConfigFileStr)

            If ConfigFileExists Then

                Dim tmpDevice As DEVICEDEF
                Dim i As Integer
                Dim loopnum As Integer
                Dim sect1 As String = ""
                Dim sect2 As String = ""
                Dim data As String
                Dim RegExp As Regex

                myReader = New INIReader

                Try

                    ' Sets the logger filter level. A missing or non-numeric value throws into the
                    ' Catch before any device is read.
                    mLogOption = Convert.ToInt32(myReader.GetXMLSection("SYSCONFIG", "logoption", ConfigFileStr))

                    Logger.FilterLevel = mLogOption

                    ' Stores maxdevices minus one, so the For below reads keys 1 to maxdevices.
                    ' Example: maxdevices 3 gives mMaxDevices 2 and reads keys "1", "2" and "3".
                    mMaxDevices = Convert.ToInt32(myReader.GetXMLSection("DEVICELIST", "maxdevices", ConfigFileStr) - 1)

                    If mMaxDevices > 0 Then
                        ' Only ever grows the array. With maxdevices of 1 or 2 the initial two
                        ' slots are kept. Slots are filled by position in Devices, so "none" keys
                        ' leave trailing slots unfilled.
                        ReDim Preserve DeviceLoops(mMaxDevices)
                    End If

                    ' Read timeout for channel 1. BuidTags later gives channel 2 the same value.
                    mChannel1.ReadTimeout = Convert.ToInt32(myReader.GetXMLSection("DEVICELIST", "comtimeout", ConfigFileStr))

                    For count = 0 To mMaxDevices

                        ' Each numbered key names a device section. The value "none" skips the key
                        ' without taking a Devices position, and an empty value aborts the load
                        ' with the error code.
                        sect1 = myReader.GetXMLSection("DEVICELIST", (count + 1).ToString, ConfigFileStr)

                        If sect1 = "" Then
                            ErrNum = &HC0040010
                            GoTo LoadFail
                        End If

                        If sect1 <> "none" Then

                            tmpDevice = New DEVICEDEF

                            ' Get all the ID-Data assignments for this selection   

                            tmpDevice.name = myReader.GetXMLSection(sect1, "name", ConfigFileStr)

                            data = myReader.GetXMLSection(sect1, "id", ConfigFileStr)

                            If data = "" Then
                                ErrNum = &HC0040010
                                GoTo LoadFail
                            End If

                            ' CInt throws on non-numeric text, and the Catch then logs and stops
                            ' reading any further devices.
                            tmpDevice.ID = CInt(data)

                            tmpDevice.portname = myReader.GetXMLSection(sect1, "port", ConfigFileStr)

                            ' Adds the port name only if it is not already present. The linear
                            ' scan over the 1-based Collection sets i to Count on a match so the
                            ' loop ends after the next increment.
                            If ComPortName.Count = 0 Then
                                ComPortName.Add(tmpDevice.portname)
                            Else
                                i = 1
                                Dim comportfoundFlg As Boolean = False
                                Do While i < ComPortName.Count + 1

                                    If ComPortName(i) = tmpDevice.portname Then
                                        comportfoundFlg = True
                                        i = ComPortName.Count
                                    End If
                                    i = i + 1

                                Loop

                                If comportfoundFlg = False Then
                                    ComPortName.Add(tmpDevice.portname)
                                End If
                            End If

                            If tmpDevice.portname = "" Then
                                ErrNum = &HC0040010
                                GoTo LoadFail
                            End If

                            Try
                                ' A missing or non-Boolean value throws on the implicit conversion
                                ' and leaves UnitInfo False.
                                tmpDevice.UnitInfo = myReader.GetXMLSection(sect1, "Unit info", ConfigFileStr)
                            Catch ex As Exception
                                tmpDevice.UnitInfo = False
                            End Try

                            Try
                                ' Same rule as unit info: anything that does not convert to a
                                ' Boolean leaves loop shutdown off.
                                tmpDevice.LoopShutdown = myReader.GetXMLSection(sect1, "Loop shutdown", ConfigFileStr)
                            Catch ex As Exception
                                tmpDevice.LoopShutdown = False
                            End Try

                            tmpDevice.baudrate = myReader.GetXMLSection(sect1, "baud", ConfigFileStr)

                            If tmpDevice.baudrate = "" Then
                                ErrNum = &HC0040010
                                GoTo LoadFail
                            End If

                            data = myReader.GetXMLSection(sect1, "loopsperdevice", ConfigFileStr)

                            If data = "" Then
                                ErrNum = &HC0040010
                                GoTo LoadFail
                            End If

                            tmpDevice.loopsperdevice = CInt(data)

                            data = myReader.GetXMLSection(sect1, "loops", ConfigFileStr)

                            If data = "" Then
                                ErrNum = &HC0040010
                                GoTo LoadFail
                            End If

                            ' numloops sets how many loop keys are read here and bounds every
                            ' per-loop walk in BuidTags and the update methods.
                            tmpDevice.numloops = CInt(data)

                            tmpDevice.comfail = 0

                            ' Per-device allowance of bad PV readings that BadPVReading counts
                            ' down.
                            tmpDevice.TempSensErrTry = MAXBADREADINGS

                            ' Names a further section holding each item kind's refresh interval in
                            ' timer ticks.
                            sect2 = myReader.GetXMLSection(sect1, "readrefresh", ConfigFileStr)


                            If sect2 = "" Then
                                ErrNum = &HC0040010
                                GoTo LoadFail
                            End If

                            ' Each kind starts ACTIVE with a countdown of 1, so the first tick
                            ' after BuidTags flags it due. After that the countdown reloads from
                            ' the configured interval. Example: PV = 3 reads PV on the first tick
                            ' and then on every third tick.
                            tmpDevice.TagStatus(PV) = ACTIVE
                            tmpDevice.TagUpdate(PV, TAGREFRESHTIMER) = Convert.ToInt32(myReader.GetXMLSection(sect2, "PV", ConfigFileStr))
                            tmpDevice.TagUpdate(PV, TAGREFRESHTIME) = 1
                            tmpDevice.TagUpdate(PV, TAGCOMTRIESINDEX) = COMTRIES
                            tmpDevice.TagUpdate(PV, TAGUPDATEDONE) = -1


                            tmpDevice.TagStatus(SP) = ACTIVE
                            tmpDevice.TagUpdate(SP, TAGREFRESHTIMER) = Convert.ToInt32(myReader.GetXMLSection(sect2, "SP", ConfigFileStr))
                            tmpDevice.TagUpdate(SP, TAGREFRESHTIME) = 1
                            tmpDevice.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES
                            tmpDevice.TagUpdate(SP, TAGUPDATEDONE) = -1

                            tmpDevice.TagStatus(OU) = ACTIVE
                            tmpDevice.TagUpdate(OU, TAGREFRESHTIMER) = Convert.ToInt32(myReader.GetXMLSection(sect2, "OU", ConfigFileStr))
                            tmpDevice.TagUpdate(OU, TAGREFRESHTIME) = 1
                            tmpDevice.TagUpdate(OU, TAGCOMTRIESINDEX) = COMTRIES
                            tmpDevice.TagUpdate(OU, TAGUPDATEDONE) = -1

                            tmpDevice.TagStatus(UNITS) = ACTIVE
                            tmpDevice.TagUpdate(UNITS, TAGREFRESHTIMER) = Convert.ToInt32(myReader.GetXMLSection(sect2, "UNITS", ConfigFileStr))
                            tmpDevice.TagUpdate(UNITS, TAGREFRESHTIME) = 1
                            tmpDevice.TagUpdate(UNITS, TAGCOMTRIESINDEX) = COMTRIES
                            tmpDevice.TagUpdate(UNITS, TAGUPDATEDONE) = -1

                            tmpDevice.TagStatus(MODE) = ACTIVE
                            tmpDevice.TagUpdate(MODE, TAGREFRESHTIMER) = Convert.ToInt32(myReader.GetXMLSection(sect2, "MODE", ConfigFileStr))
                            tmpDevice.TagUpdate(MODE, TAGREFRESHTIME) = 1
                            tmpDevice.TagUpdate(MODE, TAGCOMTRIESINDEX) = COMTRIES
                            tmpDevice.TagUpdate(MODE, TAGUPDATEDONE) = -1

                            tmpDevice.LockOption = False

                            ' With unit info on, LOCK polls at its configured interval and
                            ' UNITINFO every 20 ticks. Without it both stay INACTIVE, so the timer
                            ' never flags them.
                            If tmpDevice.UnitInfo Then

                                mItemsPerLoop = 6

                                tmpDevice.TagStatus(LOCK) = ACTIVE
                                tmpDevice.TagUpdate(LOCK, TAGREFRESHTIMER) = Convert.ToInt32(myReader.GetXMLSection(sect2, "LOCK", ConfigFileStr))
                                tmpDevice.TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                tmpDevice.TagUpdate(LOCK, TAGCOMTRIESINDEX) = COMTRIES
                                tmpDevice.TagUpdate(LOCK, TAGUPDATEDONE) = -1

                                tmpDevice.TagStatus(UNITINFO) = ACTIVE
                                tmpDevice.TagUpdate(UNITINFO, TAGREFRESHTIMER) = 20
                                tmpDevice.TagUpdate(UNITINFO, TAGREFRESHTIME) = 1
                                tmpDevice.TagUpdate(UNITINFO, TAGCOMTRIESINDEX) = COMTRIES
                                tmpDevice.TagUpdate(UNITINFO, TAGUPDATEDONE) = -1

                            Else

                                tmpDevice.TagStatus(LOCK) = INACTIVE
                                tmpDevice.TagUpdate(LOCK, TAGREFRESHTIMER) = 0
                                tmpDevice.TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                tmpDevice.TagUpdate(LOCK, TAGCOMTRIESINDEX) = COMTRIES
                                tmpDevice.TagUpdate(LOCK, TAGUPDATEDONE) = -1

                                tmpDevice.TagStatus(UNITINFO) = INACTIVE
                                tmpDevice.TagUpdate(UNITINFO, TAGREFRESHTIMER) = 20
                                tmpDevice.TagUpdate(UNITINFO, TAGREFRESHTIME) = 1
                                tmpDevice.TagUpdate(UNITINFO, TAGCOMTRIESINDEX) = COMTRIES
                                tmpDevice.TagUpdate(UNITINFO, TAGUPDATEDONE) = -1

                                tmpDevice.LockOption = True

                            End If

                            ' Shutdown is write-only. Its kind stays INACTIVE, so the timer never
                            ' schedules a read for it.
                            If tmpDevice.LoopShutdown Then

                                tmpDevice.TagStatus(SHUTDOWN) = INACTIVE
                                tmpDevice.TagUpdate(SHUTDOWN, TAGREFRESHTIMER) = 20
                                tmpDevice.TagUpdate(SHUTDOWN, TAGREFRESHTIME) = 1
                                tmpDevice.TagUpdate(SHUTDOWN, TAGCOMTRIESINDEX) = COMTRIES
                                tmpDevice.TagUpdate(SHUTDOWN, TAGUPDATEDONE) = -1

                            End If

                            'get the loops for each device


                            RegExp = New Regex(",")
                            ' tmpLoops is reused for each device, and ToArray below snapshots it
                            ' into this device's DeviceLoops slot.
                            tmpLoops.Clear()


                            ' Loop entries sit in the section named after the device section plus
                            ' "Loops", under keys 1 to numloops, each as "name,offset". Example:
                            ' "Zone A,4" gives loop name "Zone A" and offset 4.
                            For loopnum = 1 To tmpDevice.numloops

                                myloop = New LOOPDEF

                                myloop.ID = tmpDevice.ID

                                data = myReader.GetXMLSection(sect1 & "Loops", loopnum.ToString, ConfigFileStr)

                                ' A missing loop key sets count to mMaxDevices so the outer For
                                ' ends after this device. The device is still stored with the
                                ' loops read so far, and the error code is returned.
                                If data = "" Then
                                    count = mMaxDevices
                                    ErrNum = &HC0040010
                                    Exit For
                                End If


                                ' Splits on commas. A value with no comma has no match(1), which
                                ' throws and ends the read in the Catch.
                                match = RegExp.Split(data)

                                myloop.name = match(0)
                                myloop.Offset = match(1)
                                myloop.Status = ACTIVE
                                myloop.active = True
                                myloop.TagUpdate(PV, TAGCOMTRIESINDEX) = 3
                                myloop.TagUpdate(SP, TAGCOMTRIESINDEX) = 3
                                myloop.TagUpdate(OU, TAGCOMTRIESINDEX) = 3
                                myloop.TagUpdate(UNITS, TAGCOMTRIESINDEX) = 3
                                myloop.TagUpdate(MODE, TAGCOMTRIESINDEX) = 3

                                If tmpDevice.UnitInfo Then
                                    myloop.TagUpdate(SHUTDOWN, TAGCOMTRIESINDEX) = 3
                                End If
                                tmpLoops.Add(myloop)
                                ' Each loop goes into both tmpLoops and the device's own Loops
                                ' list. BuidTags stores handle positions through Devices(j).Loops,
                                ' while the update methods keep per-loop retry counters through
                                ' DeviceLoops.
                                tmpDevice.Loops.Add(myloop)

                            Next

                            ' With unit info, five pseudo-loops follow the real ones in fixed
                            ' order: Lock at position numloops, then Name, Type, SoftVer and
                            ' CtrlVer. BuidTags, updateLock and updateUnitInfo find their entries
                            ' by these positions.
                            If tmpDevice.UnitInfo Then

                                Dim mylock As New LOOPDEF
                                mylock.name = "Lock"
                                mylock.Units = ""
                                mylock.Offset = 0
                                mylock.Status = ACTIVE
                                mylock.active = True
                                mylock.TagUpdate(PV, TAGCOMTRIESINDEX) = 3
                                mylock.TagUpdate(SP, TAGCOMTRIESINDEX) = 3

                                tmpLoops.Add(mylock)
                                tmpDevice.Loops.Add(mylock)


                                Dim mydevname As New LOOPDEF
                                mydevname.name = "Name"
                                mydevname.Units = ""
                                mydevname.Offset = 0
                                mydevname.Status = ACTIVE
                                mydevname.active = True
                                mydevname.TagUpdate(PV, TAGCOMTRIESINDEX) = 3
                                mydevname.TagUpdate(SP, TAGCOMTRIESINDEX) = 3
                                tmpLoops.Add(mydevname)
                                tmpDevice.Loops.Add(mydevname)


                                Dim mytype As New LOOPDEF
                                mytype.name = "Type"
                                mytype.Units = ""
                                mytype.Offset = 0
                                mytype.Status = ACTIVE
                                mytype.active = True
                                mytype.TagUpdate(PV, TAGCOMTRIESINDEX) = 3
                                mytype.TagUpdate(SP, TAGCOMTRIESINDEX) = 3
                                tmpLoops.Add(mytype)
                                tmpDevice.Loops.Add(mytype)

                                Dim myversion As New LOOPDEF
                                myversion.name = "SoftVer"
                                myversion.Units = ""
                                myversion.Offset = 0
                                myversion.Status = ACTIVE
                                myversion.active = True
                                myversion.TagUpdate(PV, TAGCOMTRIESINDEX) = 3
                                mytype.TagUpdate(SP, TAGCOMTRIESINDEX) = 3
                                tmpLoops.Add(myversion)
                                tmpDevice.Loops.Add(myversion)


                                Dim mycntversion As New LOOPDEF
                                mycntversion.name = "CtrlVer"
                                mycntversion.Units = ""
                                mycntversion.Offset = 0
                                mycntversion.Status = ACTIVE
                                mycntversion.active = True
                                mycntversion.TagUpdate(PV, TAGCOMTRIESINDEX) = 3
                                mytype.TagUpdate(SP, TAGCOMTRIESINDEX) = 3
                                tmpLoops.Add(mycntversion)
                                tmpDevice.Loops.Add(mycntversion)


                            End If

                            ' DeviceLoops is indexed by the device's position in Devices, so
                            ' sections marked "none" take no slot. BuidTags reads
                            ' DeviceLoops(j) with j as the position in Devices.
                            DeviceLoops(Devices.Count).Loops = tmpLoops.ToArray

                            ' This Add must follow the DeviceLoops assignment above, which uses
                            ' the pre-add Count as this device's index.
                            Devices.Add(tmpDevice)

                        End If

                    Next

                Catch ex As Exception

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

                End Try
' Reached by GoTo on an empty required key, and by fall-through after the Catch or a normal
' finish.
LoadFail:

            Else
                ErrNum = 1
            End If


            ' At most two distinct ports are allowed. A third port name fails the whole load even
            ' though Devices is already filled.
            If ComPortName.Count > 2 Then
                ErrNum = &H1
            End If


            ' Any nonzero ErrNum, including the missing-file code 1, is logged as a failure. The
            ' message box appears only for the port-count case.
            If ErrNum Then

                If ComPortName.Count > 2 Then
                    MsgBox("An error occured while building the device list, units can be assigned to only 2 different comm ports.", MsgBoxStyle.Critical, "Number of comm ports used error.")
                End If

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Unable to locate or read hardware configuration file at : " & ConfigFileStr & " or file is corrupt.")

            End If

            ' Associate each device with it's assigned channel

            For i = 1 To ComPortName.Count
                ' Gives each device the 1-based position of its port name in ComPortName.
                ' RefreshTagItem and the write drain compare that value with CHANNEL1. This runs
                ' even after an error, for the devices already stored.
                For j = 0 To Devices.Count - 1
                    If ComPortName(i) = Devices(j).portname Then
                        Devices(j).channel = i
                    End If
                Next
            Next

            mProcName = sProcedures.Pop

            Return ErrNum

        End Function

        ''' <summary>
        ''' Adds the items for every device, records a DEVICEHANDLE for each in DevHandle, then
        ''' opens the ports and starts polling. Starting from an empty DevHandle, the running index
        ''' i rises by one per handle, so it equals the DevHandle position of the handle added
        ''' beside it. DHANDLEINDEX on each loop stores that position for the update methods.
        ''' </summary>
        Private Sub BuidTags(ByRef Items() As ItemDef)
            ' Add items to the opc server.
            ' The items are "hard coded" but could/should be obtained from a config file

            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim loopnum As Integer

            Dim PvHandle As DEVICEHANDLE
            Dim OuHandle As DEVICEHANDLE
            Dim SpHandle As DEVICEHANDLE
            Dim UnitsHandle As DEVICEHANDLE
            Dim ModeHandle As DEVICEHANDLE
            Dim LockHandle As DEVICEHANDLE
            Dim UnitNameHandle As DEVICEHANDLE
            Dim UnitTypeHandle As DEVICEHANDLE
            Dim MainSoftVerHandle As DEVICEHANDLE
            Dim CtrlSoftVerHandle As DEVICEHANDLE
            Dim ShutdownHandle As DEVICEHANDLE
            Dim k As Integer

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name

            Try
                Do While j < Devices.Count

                    ' k counts this device's loops and then its unit-info entries, and only
                    ' PvHandle.Field takes its value.
                    k = 0 ' set the controller index for eack device
                    loopnum = 0

                    Do While loopnum < Devices(j).numloops

                        PvHandle = New DEVICEHANDLE

                        PvHandle.Field = k

                        ' Item names join device name, loop name and kind ID with dots, for
                        ' example "Oven.Zone A.PV". PV starts as NOT_CONNECTED and the other kinds
                        ' start GOOD.
                        AddItem(0 + i, Devices(j).name & "." & DeviceLoops(j).Loops(loopnum).name & "." & Items(PV).ID, OPCAccessRights.OPC_READABLE, Items(PV).Value, OPCQuality.NOT_CONNECTED, Date.Now, 1000)

                        PvHandle.LoopIndex = PV
                        PvHandle.device = j
                        PvHandle.ID = Devices(j).ID
                        PvHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        PvHandle.channel = Devices(j).channel
                        PvHandle.mode = PV
                        PvHandle.LoopNum = loopnum

                        ' Stores the position before the Add, so it equals the index of the handle
                        ' added next. updatePV reads it back to find this loop's PV item, and the
                        ' same pattern follows for each kind.
                        Devices(j).Loops(loopnum).TagUpdate(PV, DHANDLEINDEX) = DevHandle.Count

                        DevHandle.Add(PvHandle)

                        SpHandle = New DEVICEHANDLE

                        AddItem(1 + i, Devices(j).name & "." & DeviceLoops(j).Loops(loopnum).name & "." & Items(SP).ID, OPCAccessRights.OPC_READWRITEABLE, Items(SP).Value, OPCQuality.GOOD, Date.Now, 1000)

                        SpHandle.LoopIndex = SP
                        SpHandle.device = j
                        SpHandle.ID = Devices(j).ID
                        SpHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        ' Only SP and shutdown handles carry the loop offset, since only those
                        ' write calls use one.
                        SpHandle.Offset = DeviceLoops(j).Loops(loopnum).Offset
                        SpHandle.channel = Devices(j).channel
                        SpHandle.mode = SP
                        SpHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(SP, DHANDLEINDEX) = DevHandle.Count

                        DevHandle.Add(SpHandle)

                        OuHandle = New DEVICEHANDLE

                        AddItem(2 + i, Devices(j).name & "." & DeviceLoops(j).Loops(loopnum).name & "." & Items(OU).ID, OPCAccessRights.OPC_READABLE, Items(OU).Value, OPCQuality.GOOD, Date.Now, 1000)

                        OuHandle.LoopIndex = OU
                        OuHandle.device = j
                        OuHandle.ID = Devices(j).ID
                        OuHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        OuHandle.channel = Devices(j).channel
                        OuHandle.mode = OU
                        OuHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(OU, DHANDLEINDEX) = DevHandle.Count

                        DevHandle.Add(OuHandle)

                        UnitsHandle = New DEVICEHANDLE

                        AddItem(3 + i, Devices(j).name & "." & DeviceLoops(j).Loops(loopnum).name & "." & Items(UNITS).ID, OPCAccessRights.OPC_READABLE, Items(UNITS).Value, OPCQuality.GOOD, Date.Now, 1000)

                        UnitsHandle.LoopIndex = UNITS
                        UnitsHandle.device = j
                        UnitsHandle.ID = Devices(j).ID
                        UnitsHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        UnitsHandle.channel = Devices(j).channel
                        UnitsHandle.mode = UNITS
                        UnitsHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(UNITS, DHANDLEINDEX) = DevHandle.Count

                        DevHandle.Add(UnitsHandle)

                        ModeHandle = New DEVICEHANDLE

                        AddItem(4 + i, Devices(j).name & "." & DeviceLoops(j).Loops(loopnum).name & "." & Items(MODE).ID, OPCAccessRights.OPC_READABLE, Items(MODE).Value, OPCQuality.GOOD, Date.Now, 1000)

                        ModeHandle.LoopIndex = MODE
                        ModeHandle.device = j
                        ModeHandle.ID = Devices(j).ID
                        ModeHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        ModeHandle.channel = Devices(j).channel
                        ModeHandle.mode = MODE
                        ModeHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(MODE, DHANDLEINDEX) = DevHandle.Count

                        DevHandle.Add(ModeHandle)

                        ' Reset for every loop, then raised to 6 when this device adds a shutdown
                        ' item, so i advances by exactly the number of handles added.
                        mItemsPerLoop = 5

                        If Devices(j).LoopShutdown Then

                            ShutdownHandle = New DEVICEHANDLE

                            mItemsPerLoop = mItemsPerLoop + 1

                            ' Writeable only: clients may send a shutdown value, but no read ever
                            ' fills this item.
                            AddItem(5 + i, Devices(j).name & "." & DeviceLoops(j).Loops(loopnum).name & "." & Items(SHUTDOWN).ID, OPCAccessRights.OPC_WRITEABLE, Items(SHUTDOWN).Value, OPCQuality.GOOD, Date.Now, 1000)

                            ShutdownHandle.LoopIndex = SHUTDOWN
                            ShutdownHandle.device = j
                            ShutdownHandle.ID = Devices(j).ID
                            ShutdownHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                            ShutdownHandle.Offset = DeviceLoops(j).Loops(loopnum).Offset
                            ShutdownHandle.channel = Devices(j).channel
                            ShutdownHandle.mode = SHUTDOWN
                            ShutdownHandle.LoopNum = loopnum

                            Devices(j).Loops(loopnum).TagUpdate(SHUTDOWN, DHANDLEINDEX) = DevHandle.Count

                            DevHandle.Add(ShutdownHandle)

                        End If

                        i = i + mItemsPerLoop

                        k = k + 1

                        loopnum += 1

                    Loop

                    ' Unit-info entries follow the loops, and loopnum carries on from numloops,
                    ' matching the order GetDevice appended Lock, Name, Type, SoftVer and CtrlVer.
                    mSPLoopCount = 0

                    Devices(j).LockOption = False

                    If Devices(j).UnitInfo Then

                        Devices(j).LockOption = True

                        ' The lock is one device-level item named "<device>.Lock", readable and
                        ' writeable. Its write call takes no offset.
                        AddItem(i, Devices(j).name & ".Lock", OPCAccessRights.OPC_READWRITEABLE, Items(MODE).Value, OPCQuality.GOOD, Date.Now, 1000)

                        LockHandle = New DEVICEHANDLE

                        LockHandle.LoopIndex = LOCK
                        LockHandle.device = j
                        LockHandle.ID = Devices(j).ID
                        LockHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        LockHandle.channel = Devices(j).channel
                        LockHandle.LoopNum = loopnum

                        ' The LOCK position is stored on the entry at index numloops, which
                        ' updateLock reads back.
                        Devices(j).Loops(loopnum).TagUpdate(LOCK, DHANDLEINDEX) = DevHandle.Count

                        LockHandle.mode = LOCK

                        DevHandle.Add(LockHandle)

                        i = i + 1
                        k = k + 1
                        loopnum = loopnum + 1
                        mSPLoopCount = mSPLoopCount + 1


                        AddItem(i, Devices(j).name & ".Name", OPCAccessRights.OPC_READABLE, Items(MODE).Value, OPCQuality.GOOD, Date.Now, 1000)

                        UnitNameHandle = New DEVICEHANDLE

                        UnitNameHandle.LoopIndex = UNITINFO

                        UnitNameHandle.device = j
                        UnitNameHandle.ID = Devices(j).ID
                        UnitNameHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        UnitNameHandle.channel = Devices(j).channel
                        UnitNameHandle.mode = UNITINFO
                        UnitNameHandle.LoopNum = loopnum

                        ' The Name handle's position is stored on entry numloops + 1.
                        ' updateUnitInfo starts there and steps by one through Type, SoftVer and
                        ' CtrlVer, so these four AddItem calls must stay consecutive.
                        Devices(j).Loops(loopnum).TagUpdate(UNITINFO, DHANDLEINDEX) = DevHandle.Count


                        DevHandle.Add(UnitNameHandle)

                        i = i + 1
                        k = k + 1
                        loopnum = loopnum + 1
                        mSPLoopCount = mSPLoopCount + 1


                        AddItem(i, Devices(j).name & ".Type", OPCAccessRights.OPC_READABLE, Items(MODE).Value, OPCQuality.GOOD, Date.Now, 1000)

                        UnitTypeHandle = New DEVICEHANDLE

                        UnitTypeHandle.LoopIndex = UNITINFO

                        UnitTypeHandle.device = j
                        UnitTypeHandle.ID = Devices(j).ID
                        UnitTypeHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        UnitTypeHandle.channel = Devices(j).channel
                        UnitTypeHandle.mode = UNITINFO
                        UnitTypeHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(UNITINFO, DHANDLEINDEX) = DevHandle.Count


                        DevHandle.Add(UnitTypeHandle)

                        i = i + 1
                        k = k + 1
                        loopnum = loopnum + 1
                        mSPLoopCount = mSPLoopCount + 1


                        AddItem(i, Devices(j).name & ".SoftVer", OPCAccessRights.OPC_READABLE, Items(MODE).Value, OPCQuality.GOOD, Date.Now, 1000)

                        MainSoftVerHandle = New DEVICEHANDLE

                        MainSoftVerHandle.LoopIndex = UNITINFO
                        MainSoftVerHandle.device = j
                        MainSoftVerHandle.ID = Devices(j).ID
                        MainSoftVerHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        MainSoftVerHandle.channel = Devices(j).channel
                        MainSoftVerHandle.mode = UNITINFO
                        MainSoftVerHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(UNITINFO, DHANDLEINDEX) = DevHandle.Count


                        DevHandle.Add(MainSoftVerHandle)

                        i = i + 1
                        k = k + 1
                        loopnum = loopnum + 1
                        mSPLoopCount = mSPLoopCount + 1

                        AddItem(i, Devices(j).name & ".CtrlVer", OPCAccessRights.OPC_READABLE, Items(MODE).Value, OPCQuality.GOOD, Date.Now, 1000)

                        CtrlSoftVerHandle = New DEVICEHANDLE

                        CtrlSoftVerHandle.LoopIndex = PV
                        CtrlSoftVerHandle.device = j
                        CtrlSoftVerHandle.ID = Devices(j).ID
                        CtrlSoftVerHandle.LoopName = DeviceLoops(j).Loops(loopnum).name
                        CtrlSoftVerHandle.channel = Devices(j).channel
                        CtrlSoftVerHandle.mode = UNITINFO
                        CtrlSoftVerHandle.LoopNum = loopnum

                        Devices(j).Loops(loopnum).TagUpdate(UNITINFO, DHANDLEINDEX) = DevHandle.Count


                        DevHandle.Add(CtrlSoftVerHandle)

                        i = i + 1
                        k = k + 1
                        loopnum = loopnum + 1
                        mSPLoopCount = mSPLoopCount + 1


                        ' Five unit-info items are counted by this point. Devices without unit
                        ' info leave SPLoopCount untouched.
                        Devices(j).SPLoopCount = mSPLoopCount


                    End If

                    j += 1

                Loop


                ' Ports are opened only after all items exist. ComPortName(1) throws when no
                ' device was loaded, and the Catch then leaves the timer disabled.
                mChannel1.Protocol = NbsProtocols.ModbusRTU
                mChannel1.PortName = ComPortName(1)
                mChannel1.SetupPort()

                ' PortOpenFlag is raised only around the Open call and lowered right after it.
                mChannel1.PortOpenFlag = True
                mChannel1.Open()
                mChannel1.PortOpenFlag = False
                ' Cleared before enabling the timer so polling resumes after an earlier Close.
                mClosed = False
                UpdateTimer.Enabled = True
                ' Starts one RefreshTags pass on its own thread, and all later passes come from
                ' the timer tick.
                Channel1thread.Start()

                ' A second port gets its own channel object with channel 1's timeout. Devices on
                ' that port are then served by the same RefreshTags pass.
                If (ComPortName.Count > 1) Then
                    mChannel2 = New NbsAfsModbus.AfsModbus(Logger)
                    mChannel2.ReadTimeout = mChannel1.ReadTimeout
                    mChannel2.Protocol = NbsProtocols.ModbusRTU
                    mChannel2.PortName = ComPortName(2)
                    mChannel2.SetupPort()
                    mChannel2.PortOpenFlag = True
                    mChannel2.Open()
                    mChannel2.PortOpenFlag = False
                End If

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Runs on each timer tick under mSyncLock. It counts down every ACTIVE kind of every
        ''' device that has loops, flags kinds whose countdown reaches zero, then runs one
        ''' RefreshTags pass on this thread.
        ''' </summary>
        Private Sub UpdateTimerElapsed(ByVal sender As Object, ByVal e As ElapsedEventArgs)

            Dim curDev As Integer = 0
            Dim count As Integer = 0

            SyncLock mSyncLock

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try
                Do While curDev < Devices.Count

                    ' Walks all eight kinds, 0 to 7, for the current device.
                    Do While count < 8

                        ' Devices with no loops are never scheduled, and INACTIVE kinds keep their
                        ' countdown frozen.
                        If Devices(curDev).numloops > 0 And Devices(curDev).TagStatus(count) = ACTIVE Then

                            ' A kind that is already flagged is not counted down again until
                            ' RefreshTags clears its flag.
                            If Not Devices(curDev).TagUpdate(count, TAGREFRESH) Then

                                With Devices(curDev)

                                    .TagUpdate(count, TAGREFRESHTIME) -= 1

                                End With

                                ' On reaching zero the countdown reloads from the configured
                                ' interval and the kind is flagged. With an interval of 0 the
                                ' reload is 0, so the next decrement goes to -1 and the kind is
                                ' not flagged again until something resets the countdown to 1.
                                If (Devices(curDev).TagUpdate(count, TAGREFRESHTIME) = 0) Then
                                    Devices(curDev).TagUpdate(count, TAGREFRESHTIME) = Devices(curDev).TagUpdate(count, TAGREFRESHTIMER)
                                    Devices(curDev).TagUpdate(count, TAGREFRESH) = -1
                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " ID = " & Devices(curDev).ID.ToString & " Device index = " & curDev.ToString & " , Item = " & ScanItem(count))
                                End If
                            End If
                        End If
                        count += 1
                    Loop

                    count = 0

                    curDev += 1

                Loop

                ' The timer is paused for the pass so ticks do not queue up behind slow serial
                ' reads, and the next interval counts from the end of this pass.
                UpdateTimer.Enabled = False

                Channel1Update()

                ' Stays off when Close has run. Close waits on the same lock, so it cannot run
                ' between the pass and this check.
                If Not mClosed Then
                    UpdateTimer.Enabled = True
                End If

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

            End SyncLock

        End Sub

        ''' <summary>
        ''' Both channel entry points run the same full pass, and RefreshTags picks the port for
        ''' each device from its channel field.
        ''' </summary>
        Private Sub Channel1Update()

            RefreshTags()

        End Sub

        Private Sub Channel2Update()

            RefreshTags()

        End Sub


        ''' <summary>
        ''' Reads each flagged kind of each device and clears its flag. After each device's reads it
        ''' sends every queued write, and the first such drain empties the queue built so far.
        ''' </summary>
        Private Function RefreshTags() As Boolean
            'This assume a trsutworthy scantable & devicelist

            Dim curDev As Integer = 0
            Dim curtag As Integer = 0
            Dim ComErr As Boolean

            Dim stop_looping As Boolean

            stop_looping = True

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                ' Get the Tags of each device.

                Do While curDev < Devices.Count

                    Do While curtag < 8   'MAXDEVICEITEMS

                        'Are we due to update the tag?

                        If Devices(curDev).TagUpdate(curtag, TAGREFRESH) = -1 Then


                            ' A due read is skipped while busy is set, yet its flag is still
                            ' cleared below, so the read waits until its countdown reaches zero
                            ' again.
                            If Not busy Then

                                ' Update Tag here

                                busy = True

                                ' Passes the device's channel, its Modbus ID, its position in
                                ' Devices and the item kind.
                                RefreshTagItem(Devices(curDev).channel, Devices(curDev).ID, curDev, curtag)

                                busy = False


                            End If

                            ' Cleared whether or not the read ran.
                            Devices(curDev).TagUpdate(curtag, TAGREFRESH) = OK

                        End If

                        curtag += 1

                    Loop

                    curtag = 0

                    'Time to update any new values?

                    If Not busy Then

                        ' The drain runs only when no read is in progress and at least one write
                        ' is waiting.
                        If SPUpdate.Count > 0 Then

                            Do While SPUpdate.Count > 0

                                stop_looping = True

                                ' Back-to-back entries for the same channel, ID, item index and
                                ' loop collapse to the newer one. Example: SP writes of 50 then 55
                                ' to the same item send only 55. Only the head pair is compared,
                                ' so duplicates split by another entry are both sent.
                                If SPUpdate.Count > 1 Then
                                    If SPUpdate(0).channel = SPUpdate(1).channel And SPUpdate(0).ID = SPUpdate(1).ID And SPUpdate(0).index = SPUpdate(1).index And SPUpdate(0).loopname = SPUpdate(1).loopname Then
                                        SPUpdate.RemoveAt(0)
                                        stop_looping = False
                                    End If

                                End If

                                ' stop_looping is False when the head was just dropped as a
                                ' duplicate, and the loop then rechecks the new head before
                                ' sending anything.
                                If stop_looping Then

                                    'process setpoint write in the list

                                    Dim channel As Integer
                                    Dim port As String

                                    channel = SPUpdate(0).channel

                                    ' BAD entries, from an empty value or a failed WriteNewItem,
                                    ' are removed below without a send.
                                    If SPUpdate(0).Quality <> OPCQuality.BAD Then

                                        busy = True

                                        ' Only CHANNEL1 uses the first port, and any other channel
                                        ' value goes to mChannel2.
                                        If channel = CHANNEL1 Then

                                            port = mChannel1.PortName

                                            Select Case SPUpdate(0).mode

                                                Case SP

                                                    ' The value is sent as the string the client wrote,
                                                    ' and the offset selects the loop within the device.
                                                    ComErr = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)

                                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Setpoint change request made, Port = " & mChannel1.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Loop = " & SPUpdate(0).loopname & ", Val = " & SPUpdate(0).value.ToString & " Com error = " & ComErr.ToString)


                                                Case LOCK

                                                    ComErr = mChannel1.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)

                                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port = " & mChannel1.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Lock change request made. - Val = " & SPUpdate(0).value.ToString)

                                                Case SHUTDOWN

                                                    ComErr = mChannel1.UpdateShutdown(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)

                                                    ' A shutdown write forces MODE to be re-read on the
                                                    ' next tick.
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(MODE, TAGREFRESHTIME) = 1

                                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port = " & mChannel1.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Loop shutdown change request made. - Val = " & SPUpdate(0).value.ToString)

                                            End Select

                                            ' After any write to this device, SP is re-read on the
                                            ' next tick so clients see the value the device now
                                            ' holds.
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1

                                        Else

                                            port = mChannel2.PortName

                                            Select Case SPUpdate(0).mode

                                                Case SP
                                                    ComErr = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Setpoint change request made, Port = " & mChannel2.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Loop = " & SPUpdate(0).loopname & ", Val = " & SPUpdate(0).value.ToString & " Com error = " & ComErr.ToString)

                                                Case LOCK

                                                    ComErr = mChannel2.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port = " & mChannel2.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Lock change request made. - Val = " & SPUpdate(0).value.ToString)

                                                Case SHUTDOWN
                                                    ComErr = mChannel2.UpdateShutdown(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(MODE, TAGREFRESHTIME) = 1
                                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port = " & mChannel2.PortName & ", ID = " & SPUpdate(0).ID.ToString & ", Loop shutdown change request made. - Val = " & SPUpdate(0).value.ToString)

                                            End Select

                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1

                                        End If

                                        ' The Update calls are treated as returning True on
                                        ' failure. A failed entry goes back at position 1 with one
                                        ' try fewer, so once the head is removed it is retried
                                        ' next. Example: starting at 3 tries, it is sent with 3, 2
                                        ' and 1 left, and after the third failure it is not put
                                        ' back.
                                        If ComErr Then
                                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port = " & port & ", ID = " & SPUpdate(0).ID.ToString & ", Loop = " & SPUpdate(0).loopname & ", Write request failed. - Val = " & SPUpdate(0).value.ToString & ", Tries left = " & (SPUpdate(0).tries - 1).ToString)
                                            ' If the next entry targets the same item, the
                                            ' duplicate check then drops this retry in favour of
                                            ' the newer value.
                                            Dim retry As WRITEDATA = SPUpdate(0)
                                            retry.tries -= 1
                                            If retry.tries > 0 Then
                                                SPUpdate.Insert(1, retry)
                                            End If
                                        End If

                                    Else
                                        'Action does not exist
                                        ComErr = True
                                    End If

                                    ' The entry is removed here. A failed send was put back just
                                    ' behind it above while tries remain.
                                    SPUpdate.RemoveAt(0)
                                    Thread.Sleep(500) ' Stagger the writes avoid upsetting the device
                                    stop_looping = True
                                End If
                            Loop

                            ' busy is cleared only once the whole queue is empty.
                            busy = False
                        End If
                    End If

                    curDev += 1

                Loop

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & "Error = " & ex.Message)

                ' Cleared on any exception so a failed pass does not block later reads and writes.
                busy = False

            End Try

            mProcName = sProcedures.Pop

        End Function

        ''' <summary>
        ''' Reads one item kind for one device over its channel, opening the port first when it is
        ''' closed, and passes the text from ReadMsg to the matching update method. err becomes True
        ''' when the open, the read or the reply fails, since an empty reply also counts as an
        ''' error. Each call ends with a 50 ms pause before the next request.
        ''' </summary>
        Private Sub RefreshTagItem(ByVal mChannel As Integer, ByVal ID As Integer, ByVal Index As Integer, ByVal Item As Integer)

            Dim sData As String = ""
            Dim err As Boolean

            err = False

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name

            Try
                Select Case Item

                    ' PV
                    Case PV

                        If mChannel = CHANNEL1 Then


                            ' err takes the result of Open, so a failed open skips the read and is
                            ' handled as a communication failure.
                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open

                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading PV, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel1.GetCurrentValues(ID)
                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                    ' A good read schedules the next PV read at the normal
                                    ' interval, and a failed one adds 60 ticks. Example: with
                                    ' interval 2 the next read comes in 2 ticks, or in 62 after a
                                    ' failure. This overrides the reload the tick made just
                                    ' before.
                                    Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                                Else
                                    Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading PV, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetCurrentValues(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                    Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                                Else
                                    Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                                End If
                            End If
                        End If


                        ' PV doubles as the device health check. A failed PV read sets every other
                        ' kind INACTIVE and writes error states to all of them. The block runs
                        ' only while SP is ACTIVE, so it acts once per outage and is skipped when
                        ' an SP failure has already set SP INACTIVE.
                        If err Then

                            'Com failure

                            'reset all tag update timer

                            If Devices(Index).TagStatus(SP) = ACTIVE Then

                                Devices(Index).TagStatus(SP) = INACTIVE
                                Devices(Index).TagStatus(OU) = INACTIVE
                                Devices(Index).TagStatus(UNITS) = INACTIVE
                                Devices(Index).TagStatus(MODE) = INACTIVE
                                Devices(Index).TagStatus(LOCK) = INACTIVE
                                Devices(Index).TagStatus(UNITINFO) = INACTIVE
                                ' Clearing the one-shot lets unit info be read again once the
                                ' device answers.
                                Devices(Index).TagUpdate(UNITINFO, TAGONESHOT) = 0

                                'Update remaining to error states
                                updatePV(Index, "", True)
                                updateSP(Index, "", True)
                                updateOU(Index, "", True)
                                updateUnits(Index, "", True)
                                updateModes(Index, "", True)
                                updateLock(Index, "", True)
                                updateUnitInfo(Index, "", True, 0)

                            End If

                        Else
                            'Com OK

                            If Devices(Index).TagStatus(SP) = INACTIVE Then
                                ' A good PV read reactivates each kind that a failure had stopped,
                                ' with countdown 1 so it is read on the next tick.
                                Devices(Index).TagStatus(SP) = ACTIVE
                                Devices(Index).TagUpdate(SP, TAGREFRESHTIME) = 1
                            End If

                            If Devices(Index).TagStatus(OU) = INACTIVE Then
                                Devices(Index).TagStatus(OU) = ACTIVE
                                Devices(Index).TagUpdate(OU, TAGREFRESHTIME) = 1
                            End If

                            If Devices(Index).TagStatus(UNITS) = INACTIVE Then
                                Devices(Index).TagStatus(UNITS) = ACTIVE
                                Devices(Index).TagUpdate(UNITS, TAGREFRESHTIME) = 1
                            End If

                            If Devices(Index).TagStatus(MODE) = INACTIVE Then
                                Devices(Index).TagStatus(MODE) = ACTIVE
                                Devices(Index).TagUpdate(MODE, TAGREFRESHTIME) = 1
                            End If

                            If Devices(Index).UnitInfo = True Then

                                If Devices(Index).TagStatus(LOCK) = INACTIVE Then
                                    Devices(Index).TagStatus(LOCK) = ACTIVE
                                    Devices(Index).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                End If

                                ' UNITINFO is reactivated only when its one-shot is 0, meaning it
                                ' has not been read since the last outage. updateUnitInfo sets the
                                ' one-shot to -1 after a good read.
                                If Devices(Index).TagStatus(UNITINFO) = INACTIVE And Devices(Index).TagUpdate(UNITINFO, TAGONESHOT) = 0 Then
                                    Devices(Index).TagStatus(UNITINFO) = ACTIVE
                                    Devices(Index).TagUpdate(UNITINFO, TAGREFRESHTIME) = 1
                                End If

                            End If

                        End If

                        ' A read that succeeded but returned no text is still handled as an error.
                        If sData = "" Then
                            err = True
                        End If

                        ' Runs for both outcomes, and on error it marks every PV item of the
                        ' device.
                        updatePV(Index, sData, err) 'read the tag into the opc db


                    Case SP

                        If mChannel = CHANNEL1 Then

                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading SP, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel1.GetSetpoints(ID)
                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading SP, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetSetpoints(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                End If

                            End If

                        End If

                        ' A failed SP read stops SP polling until the next good PV read
                        ' reactivates it, and OU, UNITS and MODE behave the same below.
                        If err Then

                            Devices(Index).TagStatus(SP) = INACTIVE

                        Else

                            Devices(Index).TagStatus(SP) = ACTIVE

                        End If

                        If sData = "" Then
                            err = True
                        End If

                        updateSP(Index, sData, err)

                    Case OU

                        If mChannel = CHANNEL1 Then

                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading OU, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then

                                err = mChannel1.GetControllerOutputs(ID)

                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading OU, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetControllerOutputs(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                End If
                            End If


                        End If


                        If err Then

                            Devices(Index).TagStatus(OU) = INACTIVE

                        Else

                            Devices(Index).TagStatus(OU) = ACTIVE

                        End If

                        If sData = "" Then
                            err = True
                        End If

                        updateOU(Index, sData, err)

                    Case UNITS

                        If mChannel = CHANNEL1 Then

                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading UNITS, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel1.GetUnits(ID)
                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading UNITS, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetUnits(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                End If
                            End If

                        End If

                        If err Then

                            Devices(Index).TagStatus(UNITS) = INACTIVE

                        Else

                            Devices(Index).TagStatus(UNITS) = ACTIVE

                        End If

                        If sData = "" Then
                            err = True
                        End If

                        updateUnits(Index, sData, err)

                    Case MODE

                        If mChannel = CHANNEL1 Then

                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading MODE, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel1.GetControlModes(ID)
                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading MODE, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetControlModes(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                End If
                            End If

                        End If


                        If err Then

                            Devices(Index).TagStatus(MODE) = INACTIVE

                        Else

                            Devices(Index).TagStatus(MODE) = ACTIVE

                        End If

                        If sData = "" Then
                            err = True
                        End If

                        updateModes(Index, sData, err)


                    ' SHUTDOWN has no read, and its kind stays INACTIVE, so this case is never
                    ' scheduled.
                    Case SHUTDOWN

                    Case LOCK

                        If mChannel = CHANNEL1 Then

                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading LOCK, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel1.GetLock(ID)
                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading LOCK, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetLock(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                End If
                            End If

                        End If


                        ' LOCK's status is not changed here. Only the PV health check stops and
                        ' restarts it.
                        If sData = "" Then
                            err = True
                        End If

                        updateLock(Index, sData, err)


                    Case UNITINFO

                        If mChannel = CHANNEL1 Then

                            If Not mChannel1.IsOpen Then
                                err = mChannel1.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port1 = " & mChannel1.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading UNITINFO, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel1.GetUnitInfo(ID)
                                If Not err Then
                                    sData = mChannel1.ReadMsg
                                End If
                            End If

                        Else

                            If Not mChannel2.IsOpen Then
                                err = mChannel2.Open
                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Debug, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Port2 = " & mChannel2.PortName & ", ID = " & Devices(Index).ID.ToString & ", Port was unavaliable reading UNITINFO, returned val. when tried to open port is " & err.ToString)
                            End If

                            If Not err Then
                                err = mChannel2.GetUnitInfo(ID)
                                If Not err Then
                                    sData = mChannel2.ReadMsg
                                End If
                            End If

                        End If

                        If sData = "" Then
                            err = True
                        End If


                        ' updateUnitInfo takes the four values from the channel's properties
                        ' rather than from sData, and mChannel tells it which channel to use.
                        updateUnitInfo(Index, sData, err, mChannel)

                End Select

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & "ID = " & ID.ToString & " Item index = " & Item.ToString & " " & ex.Message)

            End Try

            ' Spaces out requests on the serial line, and it also runs after an exception.
            Thread.Sleep(50)

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Splits the reply on single spaces and writes token n to loop n's PV item, found through
        ''' that loop's DHANDLEINDEX. Example: "21.5 22.0" on a two-loop device sets loop 0 to 21.5
        ''' and loop 1 to 22.0. A reply with fewer tokens than loops throws after the earlier loops
        ''' are set, and the Catch counts a bad reading.
        ''' </summary>
        Private Sub updatePV(ByVal curDev As Integer, ByVal sData As String, ByVal err As Boolean)

            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String
            Dim curTag As Integer
            Dim curIndex As Integer = 0

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                curIndex = 0

                ' Just need to update a tag per loop per device

                If err Then


                    ' On a communication error every loop's PV is set to ERRVAL with COMM_FAILURE,
                    ' then one bad reading is counted against the last loop's tag.
                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(0, DHANDLEINDEX)

                        SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)



                        curIndex += 1

                    Loop

                    BadPVReading(curDev, curTag)

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")


                Else

                    stringSplit = RegExp.Split(sData)

                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(0, DHANDLEINDEX)

                        ' Blank tokens come from doubled spaces or a reply that ends in a space.
                        If stringSplit(curIndex) = "" Then

                            BadPVReading(curDev, curTag)

                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Tag value " & curIndex.ToString & " is blank")

                            'Mark this current tag to check sooner

                            DeviceLoops(curDev).Loops(curIndex).TagUpdate(0, TAGCOMTRIESINDEX) -= 1

                            ' Each loop has its own blank counter. Three blanks in a row set the
                            ' item BAD and refill the counter to 3, and a numeric reading refills
                            ' it to COMTRIES.
                            If DeviceLoops(curDev).Loops(curIndex).TagUpdate(0, TAGCOMTRIESINDEX) = 0 Then
                                SetTag(curTag, ERRVAL, OPCQuality.BAD)
                                DeviceLoops(curDev).Loops(curIndex).TagUpdate(0, TAGCOMTRIESINDEX) = 3
                            End If


                        Else
                            ' Non-numeric text counts a bad reading and leaves the item's last
                            ' value in place.
                            If Not (IsNumeric(stringSplit(curIndex))) Then

                                BadPVReading(curDev, curTag)

                                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value " & curIndex.ToString & " is not numberic.")

                                If (stringSplit(curIndex) = "9999" Or stringSplit(curIndex) = "-60") Then
                                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value " & curIndex.ToString & " is out of range.")
                                End If

                            Else

                                SetTag(curTag, stringSplit(curIndex), OPCQuality.GOOD)

                                ' Only a good reading on loop 0 refills the device's
                                ' TempSensErrTry allowance.
                                If curIndex = 0 Then
                                    mPVFlagErr = MAXBADREADINGS
                                    Devices(curDev).TempSensErrTry = 5
                                End If

                                DeviceLoops(curDev).Loops(curIndex).TagUpdate(0, TAGCOMTRIESINDEX) = COMTRIES

                            End If

                        End If

                        curIndex += 1

                    Loop


                End If

            Catch ex As Exception

                BadPVReading(curDev, curTag)

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sData & " " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Lets a device's first bad PV readings pass without touching the item by counting
        ''' TempSensErrTry down. Once it reaches 0, each further bad reading sets the given tag BAD.
        ''' Example: starting at 5 with no good loop-0 reading in between, the sixth bad reading is
        ''' the first one marked BAD.
        ''' </summary>
        Private Sub BadPVReading(ByVal curDev As Integer, ByVal tagindex As Integer)

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                If Devices(curDev).TempSensErrTry > 0 Then
                    Devices(curDev).TempSensErrTry -= 1
                Else
                    SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                End If


            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Same layout as updatePV, applied to SP through the kind 1 handles. Blank or non-numeric
        ''' tokens count against the shared mSPFlagErr allowance instead of a per-loop counter.
        ''' </summary>
        Private Sub updateSP(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean)

            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String
            Dim curTag As Integer
            Dim curIndex As Integer = 1

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                curIndex = 0



                If err Then

                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(1, DHANDLEINDEX)

                        SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)

                        curIndex += 1

                    Loop

                    ' Counts one bad reading for the whole error, against the last loop's tag.
                    BadSPReading(curTag)

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")

                Else

                    stringSplit = RegExp.Split(sdata)

                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(1, DHANDLEINDEX)

                        If stringSplit(curIndex) = "" Then
                            BadSPReading(curTag)
                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Tag value " & curIndex.ToString & " is blank")

                        ElseIf Not (IsNumeric(stringSplit(curIndex))) Then
                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Tag value " & curIndex.ToString & " is not numeric.")
                            BadSPReading(curTag)
                        Else


                            SetTag(curTag, stringSplit(curIndex), OPCQuality.GOOD)

                            mSPFlagErr = MAXBADREADINGS

                            DeviceLoops(curDev).Loops(curIndex).TagUpdate(1, TAGCOMTRIESINDEX) = COMTRIES

                        End If

                        curIndex += 1

                    Loop

                End If

            Catch ex As Exception

                BadSPReading(curTag)

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Decrements the single mSPFlagErr allowance shared by every device and loop. Once it
        ''' reaches 0, each further bad reading marks the given tag BAD until any good SP reading
        ''' refills it to MAXBADREADINGS.
        ''' </summary>
        Private Sub BadSPReading(ByVal tagindex As Integer)

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                If mSPFlagErr > 0 Then
                    mSPFlagErr -= 1
                Else
                    SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                End If


            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub


        ''' <summary>
        ''' OU counterpart of updateSP, using the kind 2 handles and the shared mOUFlagErr
        ''' allowance.
        ''' </summary>
        Private Sub updateOU(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean)

            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String
            Dim curTag As Integer
            Dim curIndex As Integer = 0

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                curIndex = 0

                If err Then

                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(2, DHANDLEINDEX)

                        SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)
                        curIndex += 1

                    Loop

                    BadOUReading(curTag)

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")

                Else

                    stringSplit = RegExp.Split(sdata)

                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(2, DHANDLEINDEX)


                        If stringSplit(curIndex) = "" Then
                            BadOUReading(curTag)
                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value " & curIndex.ToString & " is blank")

                        ElseIf Not (IsNumeric(stringSplit(curIndex))) Then
                            BadOUReading(curTag)
                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value " & curIndex.ToString & " is not numeric.")
                        Else


                            SetTag(curTag, stringSplit(curIndex), OPCQuality.GOOD)

                            mOUFlagErr = MAXBADREADINGS
                            DeviceLoops(curDev).Loops(curIndex).TagUpdate(2, TAGCOMTRIESINDEX) = COMTRIES

                        End If

                        curIndex += 1

                    Loop

                End If

            Catch ex As Exception

                BadOUReading(curTag)

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Same rule as BadSPReading, applied to the mOUFlagErr allowance.
        ''' </summary>
        Private Sub BadOUReading(ByVal tagindex As Integer)

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                If mOUFlagErr > 0 Then
                    mOUFlagErr -= 1
                Else
                    SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                End If


            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Writes the units text for each loop through the kind 3 handles. Any non-blank token is
        ''' stored as GOOD with no numeric check, and blanks count against mUnitsFlagErr.
        ''' </summary>
        Private Sub updateUnits(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean)

            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String
            Dim curTag As Integer = 0
            Dim curIndex As Integer = 0

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                curIndex = 0

                If err Then

                    Do While curIndex < Devices(curDev).numloops


                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(3, DHANDLEINDEX)

                        SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)

                        curIndex += 1

                    Loop


                    BadUnitsReading(curTag)

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")

                Else

                    stringSplit = RegExp.Split(sdata)


                    Do While curIndex < Devices(curDev).numloops


                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(3, DHANDLEINDEX)
                        If stringSplit(curIndex) = "" Then
                            BadUnitsReading(curTag)
                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value " & curIndex.ToString & " is blank")

                        Else


                            SetTag(curTag, stringSplit(curIndex), OPCQuality.GOOD)

                            mUnitsFlagErr = MAXBADREADINGS
                            DeviceLoops(curDev).Loops(curIndex).TagUpdate(3, TAGCOMTRIESINDEX) = COMTRIES

                        End If

                        curIndex += 1

                    Loop

                End If

            Catch ex As Exception

                BadUnitsReading(curTag)

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Same rule as BadSPReading, applied to the mUnitsFlagErr allowance.
        ''' </summary>
        Private Sub BadUnitsReading(ByVal tagindex As Integer)

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                If mUnitsFlagErr > 0 Then
                    mUnitsFlagErr -= 1
                Else
                    SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                End If


            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub


        ''' <summary>
        ''' Writes the mode text for each loop through the kind 4 handles. As with units, any
        ''' non-blank token is stored as GOOD.
        ''' </summary>
        Private Sub updateModes(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean)

            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String
            Dim curTag As Integer
            Dim curIndex As Integer = 0

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                curIndex = 0

                If err Then

                    Do While curIndex < Devices(curDev).numloops


                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(4, DHANDLEINDEX)

                        SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)

                        curIndex += 1

                    Loop


                    BadModeReading(curTag)

                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")

                Else

                    stringSplit = RegExp.Split(sdata)

                    Do While curIndex < Devices(curDev).numloops

                        curTag = Devices(curDev).Loops(curIndex).TagUpdate(4, DHANDLEINDEX)
                        If stringSplit(curIndex) = "" Then
                            BadModeReading(curTag)
                            Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value " & curIndex.ToString & " is blank")

                        Else

                            SetTag(curTag, stringSplit(curIndex), OPCQuality.GOOD)

                            mModeFlagErr = MAXBADREADINGS
                            DeviceLoops(curDev).Loops(curIndex).TagUpdate(4, TAGCOMTRIESINDEX) = COMTRIES

                        End If

                        curIndex += 1

                    Loop

                End If

            Catch ex As Exception

                BadModeReading(curTag)

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

            End Try


            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Same rule as BadSPReading, applied to the mModeFlagErr allowance.
        ''' </summary>
        Private Sub BadModeReading(ByVal tagindex As Integer)

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name


            Try

                If mModeFlagErr > 0 Then
                    mModeFlagErr -= 1
                Else
                    SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                End If


            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub


        ''' <summary>
        ''' The lock is one device-wide value kept on the pseudo-loop at position numloops, so only
        ''' the first token of the reply is used. A communication error marks it COMM_FAILURE at
        ''' once, while a blank reply first counts against mLockFlagErr.
        ''' </summary>
        Private Sub updateLock(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean)
            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String
            Dim i As Integer = 0
            Dim curTag As Integer
            Dim curIndex As Integer = 0
            sProcedures.Push(mProcName)
            mProcName = MethodBase.GetCurrentMethod().Name
            Try
                curIndex = Devices(curDev).numloops
                If err Then
                    curTag = Devices(curDev).Loops(curIndex).TagUpdate(6, DHANDLEINDEX)
                    SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)
                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")
                Else
                    stringSplit = RegExp.Split(sdata)
                    curTag = Devices(curDev).Loops(curIndex).TagUpdate(6, DHANDLEINDEX)
                    If stringSplit(0) = "" Then
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value  is blank")
                        If mLockFlagErr > 0 Then
                            mLockFlagErr -= 1
                        Else
                            SetTag(curTag, ERRVAL, OPCQuality.BAD)
                        End If
                    Else
                        SetTag(curTag, stringSplit(0), OPCQuality.GOOD)
                        mLockFlagErr = MAXBADREADINGS
                        curIndex = Devices(curDev).numloops
                        DeviceLoops(curDev).Loops(curIndex).TagUpdate(6, TAGCOMTRIESINDEX) = COMTRIES
                    End If
                End If

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Fills the four unit-info items from channel properties set by the preceding GetUnitInfo
        ''' call. The Name handle is stored on entry numloops + 1, and Type, SoftVer and CtrlVer
        ''' follow as the next three DevHandle positions, so curTag is simply stepped by one.
        ''' </summary>
        Private Sub updateUnitInfo(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean, ByVal mChannel As Integer)

            Dim RegExp As New Regex(" ")
            Dim stringSplit() As String = New String(3) {}
            Dim i As Integer = 0
            Dim curTag As Integer
            Dim curIndex As Integer = 0

            sProcedures.Push(mProcName)

            mProcName = MethodBase.GetCurrentMethod().Name

            Try

                ' Example: a first device with two loops and no shutdown has loop handles 0 to 9,
                ' Lock 10 and Name 11, so curTag steps through 11, 12, 13 and 14.
                curTag = Devices(curDev).Loops(Devices(curDev).numloops + 1).TagUpdate(7, DHANDLEINDEX)

                curIndex = 0

                ' On error the status is not changed here, so an ACTIVE UNITINFO keeps its 20-tick
                ' schedule and is tried again.
                If err Then

                    SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)
                    curTag += 1
                    SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)
                    curTag += 1
                    SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)
                    curTag += 1
                    SetTag(curTag, ERRVAL, OPCQuality.COMM_FAILURE)


                    Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")

                Else

                    'Name
                    '  Type
                    '	MainVer
                    '	CtrlVer

                    If mChannel = CHANNEL1 Then

                        stringSplit(0) = mChannel1.UnitName
                        stringSplit(1) = mChannel1.UnitType
                        stringSplit(2) = mChannel1.MainSoftwareVer
                        stringSplit(3) = mChannel1.ControlSoftwareVer

                    ElseIf mChannel = CHANNEL2 Then

                        stringSplit(0) = mChannel2.UnitName
                        stringSplit(1) = mChannel2.UnitType
                        stringSplit(2) = mChannel2.MainSoftwareVer
                        stringSplit(3) = mChannel2.ControlSoftwareVer

                    End If

                    ' Blank values are logged but still stored with GOOD quality.
                    If stringSplit(0) = "" Then
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 1 value  is blank")
                    End If

                    ' Name
                    SetTag(curTag, stringSplit(0), OPCQuality.GOOD)
                    mUnitInfoFlagErr = MAXBADREADINGS
                    curIndex = Devices(curDev).numloops + 1
                    DeviceLoops(curDev).Loops(curIndex).TagUpdate(7, TAGCOMTRIESINDEX) = COMTRIES

                    curTag += 1

                    ' Type
                    If stringSplit(1) = "" Then
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 2 value  is blank")
                    End If
                    SetTag(curTag, stringSplit(1), OPCQuality.GOOD)

                    curTag += 1

                    ' Main Ver
                    If stringSplit(2) = "" Then
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 3 value  is blank")
                    End If
                    SetTag(curTag, stringSplit(2), OPCQuality.GOOD)

                    curTag += 1

                    If stringSplit(3) = "" Then
                        Logger.LogEvent(JalbeLia.JalbeLia.LogType.Warning, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 4 value  is blank")
                    End If
                    SetTag(curTag, stringSplit(3), OPCQuality.GOOD)

                    ' After one good read UNITINFO goes INACTIVE with the one-shot set, so it is
                    ' not read again until a PV failure clears the one-shot.
                    Devices(curDev).TagStatus(UNITINFO) = INACTIVE

                    Devices(curDev).TagUpdate(UNITINFO, TAGONESHOT) = -1


                End If

            Catch ex As Exception

                Logger.LogEvent(JalbeLia.JalbeLia.LogType.Severe, JalbeLia.JalbeLia.LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)

            End Try

            mProcName = sProcedures.Pop

        End Sub

        ''' <summary>
        ''' Stamps the value with the current time. i is a DevHandle position, and the third
        ''' argument is an OPC quality rather than an error flag.
        ''' </summary>
        Private Sub SetTag(ByVal i As Integer, ByVal value As String, ByVal err As Short)
            SetItemValue(i, value, err, Date.Now)
        End Sub

    End Class 'ModbusClass

End Namespace

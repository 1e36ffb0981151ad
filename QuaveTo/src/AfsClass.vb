' Reads controller definitions from AfsOPC.xml beside the executable, publishes five items per
' control loop (plus four unit-information items per device when enabled) through the inherited
' item table, and polls the controllers over up to two AfsModbus serial channels. Start runs
' GetDevice and then BuidTags, which opens the ports, enables a one-second timer and starts a
' polling thread. Each tick counts down per-tag refresh timers and calls RefreshTags, which reads
' due tags through RefreshTagItem and drains the write queue that WriteNewItem fills. Item
' handles, DevHandle positions and the offsets from CalcLoopBaseIndex all follow the order in
' which BuidTags adds items, so those three must change together.
Option Explicit On

Imports NbsAfsModbus
Imports JalbeLia
Imports JalbeLia.JalbeLia
Imports System.Text.RegularExpressions
Imports INIXMLReader
Imports System.IO
Imports System.Reflection

Namespace QuaveTo
''' <summary>
''' Item storage and publication come from GenericServer: AddItem registers an item at a handle
''' index and SetItemValue changes its value, quality and time. Every tag write here goes through
''' SetTag to SetItemValue.
''' </summary>
Public Class AfsClass
    Inherits GenericServer


    ''' <summary>
    ''' Wraps an array so that DeviceLoops can hold a separate loop array for each device.
    ''' </summary>
    Structure LOOPSTRUCT
        Dim Loops() As LOOPDEF
    End Structure
    ''' <summary>
    ''' Gets one entry per item added in BuidTags, in the same order. An item's handle is therefore
    ''' also its index here, and WriteNewItem and the write path in RefreshTags rely on that to find
    ''' the item's device, ID, channel and mode.
    ''' </summary>
    Private DevHandle As New List(Of DEVICEHANDLE)
    ''' <summary>
    ''' DeviceLoops holds each device's loops as read from the configuration, indexed by the
    ''' device's position in Devices.
    ''' </summary>
    Private DeviceLoops(1) As LOOPSTRUCT

    ''' <summary>
    ''' Shared flag that is set around every exchange on a channel. It keeps the startup polling
    ''' thread and the timer's calls into RefreshTags from both starting a read or write at once.
    ''' </summary>
    Private Shared busy As Boolean = False
    Private mClosed As Boolean = False
    ''' <summary>
    ''' Holds the highest zero-based device index rather than a count, because GetDevice subtracts
    ''' one from the configured maxdevices. It is also the upper bound of the For loop that reads
    ''' device keys.
    ''' </summary>
    Private Shared mMaxDevices As Integer = 1
    ''' <summary>
    ''' Filled by GetDevice in configuration order, skipping "none" slots. An entry's position here
    ''' is the device index used by DeviceLoops, DevHandle.device, CalcLoopBaseIndex and every
    ''' update routine.
    ''' </summary>
    Private Shared Devices As New List(Of DEVICEDEF)
    Private Shared LoopItems As New List(Of LOOPDEF)     'List of loops
    ''' <summary>
    ''' Created in the constructor and opened in BuidTags on the first distinct port. Devices whose
    ''' channel is 1 are polled through it.
    ''' </summary>
    Shared mChannel1 As NbsAfsModbus.AfsModbus
    ''' <summary>
    ''' Created in the constructor and started once at the end of BuidTags. It runs RefreshTags a
    ''' single time and then ends; polling after that comes from the timer.
    ''' </summary>
    Private Shared Channel1thread As System.Threading.Thread
    ''' <summary>
    ''' Created and opened only when a second distinct port is configured. Devices with channel 2
    ''' are read and written through it.
    ''' </summary>
    Shared mChannel2 As NbsAfsModbus.AfsModbus

    Private Shared Channel2thread As System.Threading.Thread
    ''' <summary>
    ''' Filter level for the logger, read from SYSCONFIG/logoption in GetDevice.
    ''' </summary>
    Dim mLogOption As Integer
    ''' <summary>
    ''' One-second timer that drives polling. Its Elapsed handler runs on a thread-pool thread,
    ''' which is why the handler turns the timer off while a poll runs.
    ''' </summary>
    Private WithEvents UpdateTimer As New System.Timers.Timer

    ''' <summary>
    ''' Countdowns of consecutive bad readings for each kind of tag. Each starts at MAXBADREADINGS,
    ''' is decremented by the matching Bad*Reading routine, and is reset by any good reading. The
    ''' item shows ERRVAL only after the count reaches zero. These counters are shared by all
    ''' devices and loops. PV instead uses each device's TempSensErrTry.
    ''' </summary>
    Private mPVFlagErr As Integer = MAXBADREADINGS
    Private mSPFlagErr As Integer = MAXBADREADINGS
    Private mOUFlagErr As Integer = MAXBADREADINGS
    Private mModeFlagErr As Integer = MAXBADREADINGS
    Private mUnitsFlagErr As Integer = MAXBADREADINGS
    Private mLockFlagErr As Integer = MAXBADREADINGS
    Private mUnitInfoFlagErr As Integer = MAXBADREADINGS
    Private mModName As String
    ''' <summary>
    ''' Name of the running method, used in log text. Each method pushes the caller's name onto
    ''' sProcedures on entry, sets its own name, and pops the caller's name back before it returns.
    ''' </summary>
    Private mProcName As String = Nothing

    'Error handling
    Dim sProcedures As New Stack(Of String)

    ''' <summary>
    ''' Tag kinds. They index the TagStatus and TagUpdate rows of a device. PV to MODE are also an
    ''' item's offset inside a loop's block of five items, so SP of a loop sits at the loop's base
    ''' plus 1.
    ''' </summary>
    Private Const PV As Integer = 0
    Private Const SP As Integer = 1
    Private Const OU As Integer = 2
    Private Const UNITS As Integer = 3
    Private Const MODE As Integer = 4
    Private Const LOCK As Integer = 5
    Private Const UNITINFO As Integer = 6
    ''' <summary>
    ''' Seven tag kinds per device. MAXDEVITEMS - 2 = 5 is the number of items published per loop
    ''' (PV, SP, OU, UNITS, MODE), and every item index calculation uses it.
    ''' </summary>
    Private Const MAXDEVITEMS As Integer = 7
    ''' <summary>
    ''' Text published in an item whose value can't be read, together with a BAD or COMM_FAILURE
    ''' quality.
    ''' </summary>
    Private Const ERRVAL As String = "-Err-"
    Private Const SPDEFAULT As String = "      "

    ''' <summary>
    ''' OK and FAILED are the return codes of Start and GetDevice. OK (0) also doubles as the
    ''' "waiting" state of the TAGREFRESH and TAGUPDATEDONE columns.
    ''' </summary>
    Private Const OK As Integer = 0
    Private Const FAILED As Integer = 1
    ''' <summary>
    ''' Tag status. The timer only counts down ACTIVE tags. A tag that is INACTIVE is not scheduled
    ''' until RefreshTagItem makes it ACTIVE again.
    ''' </summary>
    Private Const ACTIVE As Integer = 2
    Private Const INACTIVE As Integer = 3

    Private Const MAXCOMFAIL As Integer = 5 'Max number of tries
    'Item properties
    Private Const TAGREFRESHTIMER As Integer = 0
    ''' <summary>
    ''' TagUpdate columns. TAGREFRESHTIMER holds the configured period in timer ticks (seconds).
    ''' TAGREFRESHTIME is the countdown to the next read.
    ''' </summary>
    Private Const TAGREFRESHTIME As Integer = 1
    ''' <summary>
    ''' TAGREFRESH is -1 when the timer has marked the tag due. It is OK (0) when the tag is waiting
    ''' for its countdown to run out.
    ''' </summary>
    Private Const TAGREFRESH As Integer = 2
    Private Const TAGCOMTRIESINDEX As Integer = 3 'Used to track back offs before declaring communications lost
    Private Const TAGONESHOT As Integer = 4 'Used for instantaneous reads
    ''' <summary>
    ''' In the queued scheduling modes, -1 means the tag is not in UpdateTags and OK means it is
    ''' queued. This stops a due tag from being queued twice.
    ''' </summary>
    Private Const TAGUPDATEDONE As Integer = 5 'Has been updated once.
    ''' <summary>
    ''' Copied into each write request's tries field.
    ''' </summary>
    Private Const SPUPDATETRIES As Integer = 3
    ''' <summary>
    ''' Value written into the TAGCOMTRIESINDEX column of tags and loops at setup and after good
    ''' lock and unit-info reads.
    ''' </summary>
    Private Const COMTRIES As Integer = 3
    ''' <summary>
    ''' Number of bad readings tolerated before an item is switched to ERRVAL with BAD quality. It
    ''' is also the value the bad-reading counters reset to.
    ''' </summary>
    Private Const MAXBADREADINGS As Integer = 5
    Private Const CHANNEL1 As Integer = 1
    Private Const CHANNEL2 As Integer = 2
    ''' <summary>
    ''' Distinct port names in the order first seen. It is a 1-based VB Collection, and a port's
    ''' position here becomes the channel number (1 or 2) given to every device on that port.
    ''' </summary>
    Private ComPortName As New Collection
    ''' <summary>
    ''' Templates for the five loop items. ID is the suffix of the item name and Value is its
    ''' initial value. They are indexed by PV to MODE.
    ''' </summary>
    Private Shared Items() As ItemDef = {New ItemDef("PV", "0"), New ItemDef("SP", "0"), _
                                          New ItemDef("OU", "0"), New ItemDef("Units", " "), _
                                          New ItemDef("Mode", " ")}
    ''' <summary>
    ''' Queue of write requests. WriteNewItem appends to it and RefreshTags handles it from the
    ''' head. Entries with BAD quality are discarded there with a log line.
    ''' </summary>
    Private Shared SPUpdate As New List(Of WRITEDATA)
    ''' <summary>
    ''' Counts the unit-information items BuidTags adds for the current device. The total is stored
    ''' in that device's SPLoopCount for CalcLoopBaseIndex.
    ''' </summary>
    Dim mSPLoopCount As Integer = 0
    ''' <summary>
    ''' Queue of due tag reads, used when mUpdate is 1 to 4. RefreshTags fills it and then empties
    ''' it according to the mode.
    ''' </summary>
    Dim UpdateTags As New List(Of RefreshTagItem)
    ''' <summary>
    ''' Scheduling mode, clamped to 0 to 4 in GetDevice. Mode 0 reads due tags directly. Modes 1 to
    ''' 4 queue them first and differ in how many reads and writes they handle per pass.
    ''' </summary>
    Private mUpdate As Integer = 0
    ''' <summary>
    ''' Channel 1 must exist before Start runs, because GetDevice sets its read timeout and BuidTags
    ''' opens it. Failures here are only logged, so the object is still built.
    ''' </summary>
    Public Sub New()
        Call CreateLogDir()
        mChannel1 = New AfsModbus(Logger)
        mModName = MethodBase.GetCurrentMethod.DeclaringType.Name
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            ' Deleting and recreating the source makes sure it is registered to the NbsAfsOPC log.
            ' If this throws, the error is logged and the timer handler and polling thread are
            ' still set up.
            Try
                If System.Diagnostics.EventLog.SourceExists("AfsOpcSource") = False Then
                    EventLog.CreateEventSource("AfsOpcSource", "NbsAfsOPC")
                Else
                    EventLog.DeleteEventSource("AfsOpcSource")
                    EventLog.CreateEventSource("AfsOpcSource", "NbsAfsOPC")

                End If
            Catch exSrc As Exception
                Logger.LogEvent(LogType.Err, LogTargets.Both, "AFSCom.New: " & exSrc.Message)
            End Try
            Logger.LogEvent(LogType.Informational, LogTargets.Both, "AFS Comm object created. ")
            ' The handler is wired here, but the timer starts only when BuidTags enables it after
            ' the ports are open.
            AddHandler UpdateTimer.Elapsed, AddressOf UpdateTimerElapsed
            '1 second timer.
            UpdateTimer.Interval = 1000
            ' The thread is only created here. BuidTags starts it once the items exist and channel
            ' 1 is open.
            Channel1thread = New System.Threading.Thread(AddressOf Channel1Update)
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, "AFSCom.New: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns OK when configuration was read and BuidTags ran. Otherwise it returns GetDevice's
    ''' error code, or FAILED if an exception reached this method. Items and ports are set up only
    ''' when GetDevice succeeds.
    ''' </summary>
    Public Function Start() As Integer
        Dim retValue As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name

        Try
            ' GetDevice fills Devices, DeviceLoops and ComPortName, and BuidTags depends on all
            ' three, so the order can't change.
            retValue = GetDevice()
            If retValue = OK Then
                BuidTags(Items)
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": " & ex.Message)
            retValue = FAILED
        End Try
        mProcName = sProcedures.Pop
        Return retValue
    End Function

    ''' <summary>
    ''' Entry point shared by the polling thread and the timer handler. Both end up in RefreshTags.
    ''' </summary>
    Private Sub Channel1Update()
        RefreshTags()
    End Sub

    ''' <summary>
    ''' Builds Devices, DeviceLoops, LoopItems and ComPortName from AfsOPC.xml and sets each
    ''' device's channel number. It returns OK, FAILED, or a fixed negative code when a required key
    ''' is empty. Devices read before a failure stay in the lists.
    ''' </summary>
    Public Function GetDevice() As Integer
        Dim xmlPath As String = Environment.CurrentDirectory & "\\AfsOPC.xml"
        Dim i, j As Integer
        Dim err As Integer = OK
        Dim ID As String
        Dim err2 As Boolean
        Dim LoopRange As String
        Dim tLoopItem As LOOPDEF
        Dim xPat As Regex
        Dim SplitStr() As String
        Dim tDevice As DEVICEDEF
        Dim updatetime As String
        Dim tempLoopItems As List(Of LOOPDEF)
        ' Breadcrumb written before each step. When an exception is caught, the log shows how far
        ' the parse got, including the device and loop numbers.
        updatetime = "GetDevice-1"
        Dim ii As Integer
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name

        ' The path is taken from the entry assembly's folder, not the working directory, so the
        ' file must sit beside the executable.
        xmlPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\AfsOPC.xml"
        updatetime = "GetDevice-2"
        Dim exists As Boolean = System.IO.File.Exists(xmlPath)

        'Comm port device list
        tempLoopItems = New List(Of LOOPDEF)

        'Check whether the channel and device info exist.

        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ":OPC.XML File Path = : " & xmlPath)
        updatetime = "GetDevice-3"
        If exists = True Then
            Dim bdevice As String = ""
            Dim refresh As String = ""

            Dim brun As New INIReader
            'Create the polling lists
            updatetime = "GetDevice-4"
            Try
                ' A missing or non-numeric logoption throws here and aborts the whole parse
                ' through the outer catch with FAILED.
                mLogOption = Convert.ToInt32(brun.GetXMLSection("SYSCONFIG", "logoption", xmlPath))
                updatetime = "GetDevice-4.1"
                Logger.FilterLevel = mLogOption

                'Set Update mode default at 0.
                Try
                    ' Unlike logoption, a bad or missing update value falls back to mode 0 instead
                    ' of failing the parse.
                    mUpdate = Convert.ToInt32(brun.GetXMLSection("SYSCONFIG", "update", xmlPath))
                Catch ex As Exception
                    mUpdate = 0
                End Try
                ' Keeps the mode within the cases RefreshTags handles: values below 0 become 0 and
                ' values above 4 become 4.
                If mUpdate < 0 Then
                    mUpdate = 0
                ElseIf mUpdate > 4 Then
                    mUpdate = 4
                End If
                Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & " Update mode = " & mUpdate.ToString)
                ' The configured count is converted to a highest index. For example, maxdevices =
                ' 3 gives mMaxDevices = 2, so the loop below reads DEVICELIST keys "1", "2" and
                ' "3".
                mMaxDevices = Convert.ToInt32(CDbl(brun.GetXMLSection("DEVICELIST", "maxdevices", xmlPath)) - 1)
                updatetime = "GetDevice-4.2"
                ' DeviceLoops starts with two slots. It only grows, keeping its contents, when
                ' more than one device is configured.
                If mMaxDevices > 0 Then
                    ReDim Preserve DeviceLoops(mMaxDevices)
                    updatetime = "GetDevice-4.3"
                End If
                ' The timeout is set on channel 1 only. Channel 2 is created later in BuidTags
                ' without it.
                mChannel1.ReadTimeout = Convert.ToInt32(brun.GetXMLSection("DEVICELIST", "comtimeout", xmlPath))
                updatetime = "GetDevice-4.4"
                For i = 0 To mMaxDevices
                    updatetime = "GetDevice-5.1." & i.ToString
                    ' DEVICELIST key i + 1 names the XML section that describes that device.
                    bdevice = brun.GetXMLSection("DEVICELIST", (i + 1).ToString, xmlPath)
                    updatetime = "GetDevice-5.2." & i.ToString
                    ' An empty device key stops the parse with the error code. Devices already
                    ' read are kept and still get their channels assigned below.
                    If bdevice = "" Then
                        err = -1073479664
                        updatetime = "GetDevice-5.3." & i.ToString
                        Exit For
                    End If
                    'Get the device ID's
                    If bdevice <> "none" Then
                        updatetime = "GetDevice-5.4." & i.ToString
                        tDevice = New DEVICEDEF
                        updatetime = "GetDevice-5.5." & i.ToString
                        tDevice.name = brun.GetXMLSection(bdevice, "name", xmlPath)
                        updatetime = "GetDevice-5.6." & i.ToString
                        ' Each required key (id, port, baud, loopsperdevice, loops, readrefresh)
                        ' is checked for an empty value. An empty value sets the error code and
                        ' ends the device loop at once.
                        ID = brun.GetXMLSection(bdevice, "id", xmlPath)
                        If ID = "" Then
                            err = -1073479664
                            updatetime = "GetDevice-5.7." & i.ToString
                            Exit For
                        End If
                        tDevice.ID = CInt(ID)
                        updatetime = "GetDevice-5.8." & i.ToString
                        tDevice.portname = brun.GetXMLSection(bdevice, "port", xmlPath)
                        'This section counts the number of comports used by devices
                        If ComPortName.Count = 0 Then
                            ComPortName.Add(tDevice.portname)
                        Else
                            ii = 1
                            err2 = False
                            While ii < ComPortName.Count + 1
                                If ComPortName(ii) = tDevice.portname Then
                                    err2 = True
                                    ii = ComPortName.Count
                                End If
                                ii = ii + 1
                            End While
                            If err2 = False Then
                                ComPortName.Add(tDevice.portname)
                            End If
                        End If
                        If tDevice.portname = "" Then
                            err = -1073479664
                            updatetime = "GetDevice-5.9." & i.ToString
                            Exit For
                        End If

                        Try
                            ' "Unit info" is optional. A missing or unparsable value leaves the
                            ' device without the four unit-information items.
                            tDevice.UnitInfo = CBool(brun.GetXMLSection(bdevice, "Unit info", xmlPath))
                        Catch ex As Exception
                            tDevice.UnitInfo = False
                        End Try

                        updatetime = "GetDevice-5.10." & i.ToString
                        tDevice.baudrate = brun.GetXMLSection(bdevice, "baud", xmlPath)
                        If tDevice.baudrate = "" Then
                            err = -1073479664
                            updatetime = "GetDevice-5.11." & i.ToString
                            Exit For
                        End If
                        Try
                            ' Data bits, stop bits and parity come from the shared SYSCONFIG
                            ' section, so all devices get the same serial settings.
                            tDevice.databits = brun.GetXMLSection("SYSCONFIG", "data_bits", xmlPath)
                        Catch ex As Exception
                            tDevice.databits = ""
                        End Try
                        Try
                            tDevice.stopbits = brun.GetXMLSection("SYSCONFIG", "stop_bits", xmlPath)
                        Catch ex As Exception
                            tDevice.stopbits = ""
                        End Try
                        Try
                            tDevice.parity = brun.GetXMLSection("SYSCONFIG", "parity", xmlPath)
                        Catch ex As Exception
                            tDevice.parity = ""
                        End Try
                        updatetime = "GetDevice-5.12." & i.ToString
                        ID = brun.GetXMLSection(bdevice, "loopsperdevice", xmlPath)
                        If ID = "" Then
                            err = -1073479664
                            updatetime = "GetDevice-5.13." & i.ToString
                            Exit For
                        End If
                        updatetime = "GetDevice-5.14." & i.ToString
                        tDevice.loopsperdevice = CInt(ID)
                        updatetime = "GetDevice-5.15." & i.ToString
                        ID = brun.GetXMLSection(bdevice, "loops", xmlPath)
                        If ID = "" Then
                            err = -1073479664
                            updatetime = "GetDevice-5.16." & i.ToString
                            Exit For
                        End If
                        updatetime = "GetDevice-5.17." & i.ToString
                        ' numloops decides how many loop entries are read and how many five-item
                        ' blocks BuidTags and the update routines expect for this device.
                        tDevice.numloops = CInt(ID)
                        tDevice.comfail = OK 'assume is OK at first
                        tDevice.TempSensErrTry = MAXBADREADINGS
                        updatetime = "GetDevice-5.18." & i.ToString
                        ' readrefresh names another section that holds the refresh period in
                        ' seconds for each tag kind.
                        refresh = brun.GetXMLSection(bdevice, "readrefresh", xmlPath)
                        If refresh = "" Then
                            err = -1073479664
                            updatetime = "GetDevice-5.19." & i.ToString
                            Exit For
                        End If
                        'Assign unique update times.

                        updatetime = "GetDevice-5.20." & i.ToString
                        ' Starting TAGREFRESHTIME at 1 makes every active tag due on the first
                        ' timer tick, so values appear about one second after start.
                        tDevice.TagStatus(PV) = ACTIVE
                        tDevice.TagUpdate(PV, TAGREFRESHTIMER) = Convert.ToInt32(brun.GetXMLSection(refresh, "PV", xmlPath))
                        tDevice.TagUpdate(PV, TAGREFRESHTIME) = 1
                        tDevice.TagUpdate(PV, TAGCOMTRIESINDEX) = COMTRIES
                        tDevice.TagUpdate(PV, TAGUPDATEDONE) = -1
                        tDevice.TagStatus(SP) = ACTIVE
                        tDevice.TagUpdate(SP, TAGREFRESHTIMER) = Convert.ToInt32(brun.GetXMLSection(refresh, "SP", xmlPath))
                        tDevice.TagUpdate(SP, TAGREFRESHTIME) = 1
                        tDevice.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES
                        tDevice.TagUpdate(SP, TAGUPDATEDONE) = -1

                        tDevice.TagStatus(OU) = ACTIVE
                        tDevice.TagUpdate(OU, TAGREFRESHTIMER) = Convert.ToInt32(brun.GetXMLSection(refresh, "OU", xmlPath))
                        tDevice.TagUpdate(OU, TAGREFRESHTIME) = 1
                        tDevice.TagUpdate(OU, TAGCOMTRIESINDEX) = COMTRIES
                        tDevice.TagUpdate(OU, TAGUPDATEDONE) = -1

                        tDevice.TagStatus(UNITS) = ACTIVE
                        tDevice.TagUpdate(UNITS, TAGREFRESHTIMER) = Convert.ToInt32(brun.GetXMLSection(refresh, "UNITS", xmlPath))
                        tDevice.TagUpdate(UNITS, TAGREFRESHTIME) = 1
                        tDevice.TagUpdate(UNITS, TAGCOMTRIESINDEX) = COMTRIES
                        tDevice.TagUpdate(UNITS, TAGUPDATEDONE) = -1

                        tDevice.TagStatus(MODE) = ACTIVE
                        tDevice.TagUpdate(MODE, TAGREFRESHTIMER) = Convert.ToInt32(brun.GetXMLSection(refresh, "MODE", xmlPath))
                        tDevice.TagUpdate(MODE, TAGREFRESHTIME) = 1
                        ' MODE's TAGCOMTRIESINDEX gets the MODE refresh period, where the other
                        ' tags get COMTRIES.
                        tDevice.TagUpdate(MODE, TAGCOMTRIESINDEX) = tDevice.TagUpdate(MODE, TAGREFRESHTIMER)
                        tDevice.TagUpdate(MODE, TAGUPDATEDONE) = -1

                        ' Unit information uses a fixed period of 20 ticks. The two branches
                        ' differ only in status: without "Unit info" the tag starts INACTIVE and
                        ' the timer never schedules it.
                        If tDevice.UnitInfo = True Then
                            tDevice.TagStatus(UNITINFO) = ACTIVE
                            tDevice.TagUpdate(UNITINFO, TAGREFRESHTIMER) = 20
                            tDevice.TagUpdate(UNITINFO, TAGREFRESHTIME) = 1
                            tDevice.TagUpdate(UNITINFO, TAGCOMTRIESINDEX) = COMTRIES
                            tDevice.TagUpdate(UNITINFO, TAGUPDATEDONE) = -1
                        Else
                            tDevice.TagStatus(UNITINFO) = INACTIVE
                            tDevice.TagUpdate(UNITINFO, TAGREFRESHTIMER) = 20
                            tDevice.TagUpdate(UNITINFO, TAGREFRESHTIME) = 1
                            tDevice.TagUpdate(UNITINFO, TAGCOMTRIESINDEX) = COMTRIES
                            tDevice.TagUpdate(UNITINFO, TAGUPDATEDONE) = -1
                        End If
                        ' Loop entries are comma-separated. Only the first field, the loop name,
                        ' is used.
                        xPat = New Regex(",")
                        'Get the loops range
                        updatetime = "GetDevice-5.21." & i.ToString
                        ' The same list is reused for each device. ToArray below takes a separate
                        ' array per device before the next Clear.
                        tempLoopItems.Clear()

                        updatetime = "GetDevice-5.22." & i.ToString
                        ' Loop entries come from the section named after the device with "Loops"
                        ' appended, using keys "1" to numloops.
                        For j = 1 To tDevice.numloops
                            tLoopItem = New LOOPDEF
                            updatetime = "GetDevice-5.23." & i.ToString & "." & j.ToString
                            tLoopItem.ID = tDevice.ID
                            updatetime = "GetDevice-5.24." & i.ToString & "." & j.ToString
                            LoopRange = brun.GetXMLSection(bdevice & "Loops", j.ToString, xmlPath)
                            ' A missing loop entry sets i to its last value and leaves this inner
                            ' loop. The device is still added with the loops read so far, and the
                            ' outer loop then ends.
                            If LoopRange = "" Then
                                i = mMaxDevices
                                err = -1073479664
                                updatetime = "GetDevice-5.25." & i.ToString & "." & j.ToString
                                Exit For
                            End If
                            updatetime = "GetDevice-5.26." & i.ToString & "." & j.ToString
                            SplitStr = xPat.Split(LoopRange)
                            updatetime = "GetDevice-5.27." & i.ToString & "." & j.ToString
                            tLoopItem.name = SplitStr(0)
                            tLoopItem.Status = ACTIVE
                            ' Each loop goes both to the shared LoopItems list and to this
                            ' device's own list.
                            LoopItems.Add(tLoopItem)
                            tempLoopItems.Add(tLoopItem)
                            'Add loop to the device instance loops.
                            updatetime = "GetDevice-5.28." & i.ToString & "." & j.ToString

                        Next
                        'If the unit info tag is active add a loop for unit information
                        If tDevice.UnitInfo = True Then
                            ' The four entries Name, Type, SoftVer and CtrlVer are appended after
                            ' the real loops and in this order. BuidTags takes their names by
                            ' position numloops to numloops + 3, and updateLock and updateUnitInfo
                            ' address Loops(numloops) and Loops(numloops + 1).
                            tLoopItem = New LOOPDEF
                            tLoopItem.name = "Name"
                            tLoopItem.Units = ""
                            tLoopItem.Offset = 0
                            tLoopItem.Status = ACTIVE
                            tLoopItem.active = True
                            tLoopItem.TagUpdate(TAGREFRESHTIMER, TAGCOMTRIESINDEX) = COMTRIES
                            tLoopItem.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES
                            tempLoopItems.Add(tLoopItem)
                            'Add loop to the device instance loops

                            tDevice.Loops.Add(tLoopItem)
                            tLoopItem = New LOOPDEF
                            tLoopItem.name = "Type"
                            tLoopItem.Units = ""
                            tLoopItem.Offset = 0
                            tLoopItem.Status = ACTIVE
                            tLoopItem.active = True
                            tLoopItem.TagUpdate(TAGREFRESHTIMER, TAGCOMTRIESINDEX) = COMTRIES
                            tLoopItem.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES
                            tempLoopItems.Add(tLoopItem)
                            'Add loop to the device instance loops 
                            tDevice.Loops.Add(tLoopItem)
                            tLoopItem = New LOOPDEF
                            tLoopItem.name = "SoftVer"
                            tLoopItem.Units = ""
                            tLoopItem.Offset = 0
                            tLoopItem.Status = ACTIVE
                            tLoopItem.active = True
                            tLoopItem.TagUpdate(TAGREFRESHTIMER, TAGCOMTRIESINDEX) = COMTRIES
                            tLoopItem.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES
                            tempLoopItems.Add(tLoopItem)
                            'Add loop to the device instance loops
                            tDevice.Loops.Add(tLoopItem)

                            tLoopItem = New LOOPDEF
                            tLoopItem.name = "CtrlVer"
                            tLoopItem.Units = ""
                            tLoopItem.Offset = 0
                            tLoopItem.Status = ACTIVE
                            tLoopItem.active = True
                            tLoopItem.TagUpdate(TAGREFRESHTIMER, TAGCOMTRIESINDEX) = COMTRIES
                            tLoopItem.TagUpdate(SP, TAGCOMTRIESINDEX) = COMTRIES
                            tempLoopItems.Add(tLoopItem)
                            'Add loop to the device instance loops
                            tDevice.Loops.Add(tLoopItem)

                        End If
                        updatetime = "GetDevice-5.29." & i.ToString
                        ' Stored at the index the device is about to take in Devices. This keeps
                        ' DeviceLoops and Devices aligned even when "none" slots were skipped.
                        DeviceLoops(Devices.Count).Loops = tempLoopItems.ToArray
                        Devices.Add(tDevice)
                        updatetime = "GetDevice-5.30." & i.ToString
                    End If
                    updatetime = "GetDevice-5.31." & i.ToString
                Next

                updatetime = "GetDevice-6"
            Catch ex As Exception

                Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
                err = FAILED
            End Try
        Else
            err = FAILED
        End If

        'Add the possible comports

        If ComPortName.Count > 2 Then
            ' At most two distinct ports are supported, matching the two channels.
            err = FAILED
        End If
        ' A missing file shows a dialog and returns early, skipping the channel assignment. Other
        ' errors are logged and fall through to the channel assignment.
        If err <> OK Then
            If exists = False Then
                ' MsgBox blocks until the user closes it, so startup waits here.
                MsgBox("The controller configuration is missing, run the 'OPCSetupWizard' application to create the controller definition file.", MsgBoxStyle.Information, "Missing configuration file.")
                Return err
            Else
                If ComPortName.Count > 2 Then
                    MsgBox("An error occured while building the device list, units can be assigned to only 2 different comm ports.", MsgBoxStyle.Critical, "Number of comm ports used error.")
                End If
            End If
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":AfsOPC.XML Unable to locate XML file at : " & xmlPath & " or file is corrupt.")
        End If

        ' Sets each device's channel to the 1-based position of its port in ComPortName. With
        ' ports "COM3" then "COM1", devices on COM3 get channel 1 and devices on COM1 get channel
        ' 2.
        For i = 1 To ComPortName.Count
            For j = 0 To Devices.Count - 1
                If ComPortName(i) = Devices(j).portname Then
                    Devices(j).channel = i
                End If
            Next
        Next
        mProcName = sProcedures.Pop
        Return err
    End Function

    ''' <summary>
    ''' Adds the items for every device in Devices order, building DevHandle in step so that each
    ''' handle matches its item index. It then opens channel 1, enables the timer and starts the
    ''' polling thread, and opens channel 2 when a second port exists. Any exception stops the rest
    ''' of the setup and is logged.
    ''' </summary>
    Public Sub BuidTags(ByRef Items() As ItemDef)
        Dim tempIndex As Integer = 0
        Dim curDevice As Integer = 0
        Dim i, p As Integer
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            While curDevice < Devices.Count
                i = 0
                p = 0
                ' DeviceLoops(curDevice) must hold at least numloops entries. If it doesn't, the
                ' indexing throws and the catch logs it before any port is opened.
                While p < Devices(curDevice).numloops

                    Dim tHandle2 As New DEVICEHANDLE
                    tHandle2.Field = i
                    ' Item names are device.loop.suffix, such as "Oven1.Zone2.PV" for a device
                    ' named Oven1. The index tempIndex + offset puts PV, SP, OU, UNITS and MODE at
                    ' consecutive handles.
                    AddItem(0 + tempIndex, Devices(curDevice).name & "." & DeviceLoops(curDevice).Loops(p).name & "." & Items(PV).ID, _
                            1, Items(PV).Value, OPCQuality.NOT_CONNECTED, Date.Now(), 1000)
                    ''From the XML file the update rates are set.  The tag where PV is the being used as the example only the example 
                    ''tag needs to be maintained this case once the four tags have been setup.
                    tHandle2.LoopIndex = PV
                    tHandle2.device = curDevice
                    tHandle2.ID = Devices(curDevice).ID
                    tHandle2.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandle2.channel = Devices(curDevice).channel
                    tHandle2.mode = PV
                    ' DevHandle.Add must run once per AddItem and in the same order. Otherwise
                    ' handles passed to WriteNewItem would point at the wrong device or mode.
                    DevHandle.Add(tHandle2)
                    Dim tHandle1 As New DEVICEHANDLE
                    AddItem(SP + tempIndex, Devices(curDevice).name & "." & DeviceLoops(curDevice).Loops(p).name & "." & Items(SP).ID, _
                            3, Items(SP).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    ' Field is the loop's position within its device. WriteNewItem uses it to
                    ' place a setpoint in its column of the write frame. It is set only on the PV
                    ' and SP handles.
                    tHandle1.Field = i
                    tHandle1.LoopIndex = SP
                    tHandle1.device = curDevice
                    tHandle1.ID = Devices(curDevice).ID
                    tHandle1.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandle1.channel = Devices(curDevice).channel
                    tHandle1.mode = SP
                    DevHandle.Add(tHandle1)
                    Dim tHandle3 As New DEVICEHANDLE

                    AddItem(OU + tempIndex, Devices(curDevice).name & "." & DeviceLoops(curDevice).Loops(p).name & "." & Items(OU).ID, _
                            1, Items(OU).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    tHandle3.LoopIndex = OU
                    tHandle3.device = curDevice
                    tHandle3.ID = Devices(curDevice).ID
                    tHandle3.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandle3.channel = Devices(curDevice).channel
                    tHandle3.mode = OU

                    DevHandle.Add(tHandle3)
                    Dim tHandle4 As New DEVICEHANDLE
                    AddItem(UNITS + tempIndex, Devices(curDevice).name & "." & DeviceLoops(curDevice).Loops(p).name & "." & Items(UNITS).ID, _
                            1, Items(UNITS).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    tHandle4.LoopIndex = UNITS
                    tHandle4.device = curDevice
                    tHandle4.ID = Devices(curDevice).ID
                    tHandle4.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandle4.channel = Devices(curDevice).channel
                    tHandle4.mode = UNITS
                    DevHandle.Add(tHandle4)
                    Dim tHandle5 As New DEVICEHANDLE
                    AddItem(MODE + tempIndex, Devices(curDevice).name & "." & DeviceLoops(curDevice).Loops(p).name & "." & Items(MODE).ID, _
                            1, Items(MODE).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    tHandle5.LoopIndex = MODE
                    tHandle5.device = curDevice
                    tHandle5.ID = Devices(curDevice).ID
                    tHandle5.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandle5.channel = Devices(curDevice).channel
                    tHandle5.mode = MODE
                    DevHandle.Add(tHandle5)
                    ' Advances by five items per loop. After loop p of a device, tempIndex is the
                    ' device base plus 5 × (p + 1).
                    tempIndex += MAXDEVITEMS - 2 'items available
                    i += 1
                    p += 1
                End While
                ' The unit-information items take the four handles after the device's loop items.
                ' Each is named device.Name, device.Type and so on, without a loop part.
                If Devices(curDevice).UnitInfo = True Then
                    mSPLoopCount = 0
                    AddItem(tempIndex, Devices(curDevice).name & ".Name", _
                           1, Items(MODE).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    Dim tHandle6 As New DEVICEHANDLE
                    tHandle6.LoopIndex = UNITINFO
                    tHandle6.device = curDevice
                    tHandle6.ID = Devices(curDevice).ID
                    ' Here p has moved past the real loops, so it selects the Name, Type, SoftVer
                    ' and CtrlVer entries that GetDevice appended.
                    tHandle6.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandle6.channel = Devices(curDevice).channel
                    tHandle6.mode = UNITINFO
                    DevHandle.Add(tHandle6)
                    tempIndex += 1
                    i += 1
                    p += 1
                    mSPLoopCount += 1
                    AddItem(tempIndex, Devices(curDevice).name & ".Type", _
                           1, Items(MODE).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    Dim tHandleT As New DEVICEHANDLE
                    tHandleT.LoopIndex = UNITINFO
                    tHandleT.device = curDevice
                    tHandleT.ID = Devices(curDevice).ID
                    tHandleT.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandleT.channel = Devices(curDevice).channel
                    tHandleT.mode = UNITINFO
                    DevHandle.Add(tHandleT)
                    tempIndex += 1
                    i += 1
                    p += 1
                    mSPLoopCount += 1
                    AddItem(tempIndex, Devices(curDevice).name & ".SoftVer", _
                           1, Items(MODE).Value, OPCQuality.GOOD, Date.Now(), 1000)
                    Dim tHandleS As New DEVICEHANDLE
                    tHandleS.LoopIndex = UNITINFO
                    tHandleS.device = curDevice
                    tHandleS.ID = Devices(curDevice).ID
                    tHandleS.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandleS.channel = Devices(curDevice).channel
                    tHandleS.mode = UNITINFO
                    DevHandle.Add(tHandleS)
                    tempIndex += 1
                    i += 1
                    p += 1
                    mSPLoopCount += 1
                    AddItem(tempIndex, Devices(curDevice).name & ".CtrlVer", _
                           1, Items(MODE).Value, OPCQuality.GOOD, Date.Now(), 1000)

                    Dim tHandleC As New DEVICEHANDLE
                    tHandleC.LoopIndex = UNITINFO
                    tHandleC.device = curDevice
                    tHandleC.ID = Devices(curDevice).ID
                    tHandleC.LoopName = DeviceLoops(curDevice).Loops(p).name
                    tHandleC.channel = Devices(curDevice).channel
                    tHandleC.mode = UNITINFO
                    DevHandle.Add(tHandleC)
                    tempIndex += 1
                    i += 1
                    p += 1
                    mSPLoopCount += 1
                    ' Records the four extra items so CalcLoopBaseIndex can skip them when
                    ' computing the base index of later devices.
                    Devices(curDevice).SPLoopCount = mSPLoopCount
                End If
                curDevice += 1
            End While
            'Open the port
            mChannel1.Protocol = AfsModbus.NbsProtocols.AFS
            ' Channel 1 always uses the first distinct port. GetDevice's channel numbers depend on
            ' this.
            mChannel1.PortName = CStr(ComPortName(1))
            mChannel1.SetupPort()
            mChannel1.Open()
            mClosed = False
            ' The timer is enabled before the thread starts. The first tick comes one second later
            ' and marks every active tag due.
            UpdateTimer.Enabled = True
            Channel1thread.Start()

            ' A second distinct port gets its own channel object.
            If ComPortName.Count > 1 Then
                mChannel2 = New AfsModbus(Logger)
                mChannel2.Protocol = AfsModbus.NbsProtocols.AFS
                mChannel2.PortName = CStr(ComPortName(2))
                mChannel2.SetupPort()
                mChannel2.Open()
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":" & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub
    ''' <summary>
    ''' Timer that monitors the refresh times of the loops.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Sub UpdateTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Each tick counts down the refresh timers of active, waiting tags. When a countdown
        ' reaches zero it reloads the period and marks the tag due. It then runs a poll on this
        ' thread with the timer off, so ticks don't pile up while serial reads are slow.
        Dim i As Integer = 0
        Dim p As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            While i < Devices.Count
                ' Covers all seven tag kinds, including LOCK and UNITINFO, which have no per-loop
                ' items.
                While p < 7
                    If Devices(i).TagStatus(p) = ACTIVE Then
                        ' Only tags in the waiting state count down. A tag marked due stays due,
                        ' and its countdown stays frozen, until RefreshTags services it.
                        If Devices(i).TagUpdate(p, TAGREFRESH) = OK Then
                            ' With a period of 5, the countdown runs 5, 4, 3, 2, 1 over five
                            ' ticks. On reaching zero it is reloaded with 5 and the tag is marked
                            ' -1 (due).
                            Devices(i).TagUpdate(p, TAGREFRESHTIME) -= 1
                            If Devices(i).TagUpdate(p, TAGREFRESHTIME) = OK Then

                                Devices(i).TagUpdate(p, TAGREFRESHTIME) = Devices(i).TagUpdate(p, TAGREFRESHTIMER)
                                Devices(i).TagUpdate(p, TAGREFRESH) = -1
                                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": curDevice = " & _
                                                i.ToString & " " & p.ToString & " " & Devices(i).TagUpdate(PV, TAGREFRESH).ToString)
                            End If
                        End If
                    End If
                    p += 1
                End While
                p = 0
                i += 1
            End While
            ' Turning the timer off during the poll and back on afterwards stops new ticks while
            ' the poll runs. Close sets mClosed, so a tick that is already running does not turn
            ' the timer back on after a close.
            UpdateTimer.Enabled = False
            Channel1Update()
            If Not mClosed Then
                UpdateTimer.Enabled = True
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":" & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub


    ''' <summary>
    ''' Services due tags and queued writes on whichever thread calls it. Mode 0 reads due tags
    ''' directly and handles one write after each device. Modes 1 to 4 first queue the due tags and
    ''' then drain reads and writes in a pattern set by mUpdate. The return value is never assigned,
    ''' and exceptions are logged with busy cleared.
    ''' </summary>
    Private Function RefreshTags() As Boolean
        Dim curDevice As Integer = 0
        Dim curTag As Integer = 0
        Dim err As Boolean
        Dim TagItems As String
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mUpdate < 1 Then
                While curDevice < Devices.Count
                    While curTag < 7
                        ' A tag is serviced only if the device has loops and the timer has marked
                        ' the tag due (-1).
                        If Devices(curDevice).numloops > 0 And _
                           Devices(curDevice).TagUpdate(curTag, TAGREFRESH) = -1 Then
                            ' When another pass holds busy, the due tag is still set back to
                            ' waiting without being read. It is next read after its countdown runs
                            ' out again.
                            If busy = False Then
                                busy = True
                                RefreshTagItem(Devices(curDevice).channel, Devices(curDevice).ID, curDevice, curTag)
                                busy = False
                            End If
                            Devices(curDevice).TagUpdate(curTag, TAGREFRESH) = OK
                        End If
                        curTag += 1
                    End While
                    curTag = 0
                    ' At most one queued write is handled per device pass, and only when no read
                    ' is in progress.
                    If busy = False Then
                        If SPUpdate.Count > 0 Then
                            ' Only GOOD-quality entries carry a valid index. BAD entries are
                            ' removed without touching DevHandle.
                            If SPUpdate(0).Quality <> OPCQuality.BAD Then
                                busy = True
                                ' Channel 1 writes setpoints without the offset. Channel 2 also
                                ' passes the entry's offset.
                                If SPUpdate(0).channel = 1 Then
                                    Select Case SPUpdate(0).mode
                                        Case SP
                                            err = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                            ' Setting the countdown to 1 makes the next tick mark
                                            ' the written tag due again once it is waiting, so the
                                            ' new value is read back soon.
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                        Case LOCK
                                            err = mChannel1.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                    End Select
                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                    TagItems = mChannel1.PortName
                                Else
                                    Select Case SPUpdate(0).mode
                                        Case SP
                                            err = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                        Case LOCK
                                            err = mChannel2.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                    End Select
                                    TagItems = mChannel2.PortName
                                End If
                                Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change request made.")
                            Else
                                err = True
                            End If
                            ' The head entry is removed whether the write was sent or discarded,
                            ' so a failed write is not retried.
                            SPUpdate.RemoveAt(0)
                            busy = False
                        End If
                    End If
                    curDevice += 1
                End While
            Else
                ' Queued modes. First every due tag not already queued is added to UpdateTags, and
                ' then reads and writes are drained by mode.
                While curDevice < Devices.Count
                    While curTag < 7
                        ' The TAGUPDATEDONE test stops a tag that is still in UpdateTags from
                        ' being queued twice.
                        If Devices(curDevice).numloops > 0 And _
                           Devices(curDevice).TagUpdate(curTag, TAGREFRESH) = -1 And _
                           Devices(curDevice).TagUpdate(curTag, _
                                        TAGUPDATEDONE) = -1 Then
                            Dim tempTagItem As New RefreshTagItem
                            tempTagItem.Channel = Devices(curDevice).channel
                            tempTagItem.ID = Devices(curDevice).ID
                            tempTagItem.Device = curDevice
                            tempTagItem.Tag = curTag
                            UpdateTags.Add(tempTagItem)
                            Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ":Update Tag count = " & UpdateTags.Count.ToString)
                            ' Marks the tag as queued. It goes back to -1, and TAGREFRESH back to
                            ' waiting, when the queued read is serviced.
                            Devices(curDevice).TagUpdate(curTag, TAGUPDATEDONE) = OK
                        End If
                        curTag += 1
                    End While
                    curTag = 0
                    curDevice += 1
                End While
                If busy = False Then
                    Select Case mUpdate
                        ' Mode 1 drains every queued read and handles at most one queued write
                        ' after each read.
                        Case 1
                            While UpdateTags.Count > 0
                                busy = True
                                RefreshTagItem(UpdateTags(0).Channel, UpdateTags(0).ID, UpdateTags(0).Device, UpdateTags(0).Tag)
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGUPDATEDONE) = -1
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGREFRESH) = OK
                                UpdateTags.RemoveAt(0)
                                If SPUpdate.Count > 0 Then
                                    If SPUpdate(0).Quality <> OPCQuality.BAD Then
                                        busy = True
                                        If SPUpdate(0).channel = 1 Then
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel1.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            TagItems = mChannel1.PortName
                                        Else
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel2.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            TagItems = mChannel2.PortName
                                        End If
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change request made.")
                                        If err = True Then
                                            Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change error.")
                                        End If
                                    Else
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ":, ID = " & SPUpdate(0).ID.ToString & ", Setpoint change quality bad.")
                                        err = True
                                    End If
                                    SPUpdate.RemoveAt(0)
                                End If
                                busy = False
                            End While
                        ' Mode 2 drains every queued read and then handles a single write.
                        Case 2
                            While UpdateTags.Count > 0
                                busy = True
                                RefreshTagItem(UpdateTags(0).Channel, UpdateTags(0).ID, UpdateTags(0).Device, UpdateTags(0).Tag)
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGUPDATEDONE) = -1
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGREFRESH) = OK
                                UpdateTags.RemoveAt(0)
                            End While
                            busy = False
                            If busy = False Then
                                If SPUpdate.Count > 0 Then
                                    If SPUpdate(0).Quality <> OPCQuality.BAD Then
                                        busy = True
                                        If SPUpdate(0).channel = 1 Then
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel1.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            TagItems = mChannel1.PortName
                                        Else
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel2.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            TagItems = mChannel2.PortName
                                        End If
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change request made.")
                                        If err = True Then
                                            Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change error.")
                                        End If
                                    Else
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ":, ID = " & SPUpdate(0).ID.ToString & ", Setpoint change quality bad.")
                                        err = True
                                    End If
                                    SPUpdate.RemoveAt(0)
                                    busy = False
                                End If
                            End If
                        ' Mode 3 drains every queued read and then every queued write.
                        Case 3
                            While UpdateTags.Count > 0
                                busy = True
                                RefreshTagItem(UpdateTags(0).Channel, UpdateTags(0).ID, UpdateTags(0).Device, UpdateTags(0).Tag)
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGUPDATEDONE) = -1
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGREFRESH) = OK
                                UpdateTags.RemoveAt(0)
                            End While
                            busy = False
                            If busy = False Then
                                While SPUpdate.Count > 0
                                    If SPUpdate(0).Quality <> OPCQuality.BAD Then
                                        busy = True
                                        If SPUpdate(0).channel = 1 Then
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel1.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            TagItems = mChannel1.PortName
                                        Else
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel2.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            TagItems = mChannel2.PortName
                                        End If
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change request made.")
                                        If err = True Then
                                            Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change error.")
                                        End If
                                    Else
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ":, ID = " & SPUpdate(0).ID.ToString & ", Setpoint change quality bad.")
                                        err = True
                                    End If
                                    SPUpdate.RemoveAt(0)
                                    busy = False
                                End While
                            End If
                        ' Mode 4 handles one read and one write per call. Reads left in UpdateTags
                        ' wait for the following ticks.
                        Case 4
                            If UpdateTags.Count > 0 Then
                                busy = True
                                RefreshTagItem(UpdateTags(0).Channel, UpdateTags(0).ID, UpdateTags(0).Device, UpdateTags(0).Tag)
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGUPDATEDONE) = -1
                                Devices(UpdateTags(0).Device).TagUpdate(UpdateTags(0).Tag, TAGREFRESH) = OK
                                UpdateTags.RemoveAt(0)
                                busy = False
                            End If
                            If busy = False Then
                                If SPUpdate.Count > 0 Then
                                    If SPUpdate(0).Quality <> OPCQuality.BAD Then
                                        busy = True
                                        If SPUpdate(0).channel = 1 Then
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel1.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel1.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            TagItems = mChannel1.PortName
                                        Else
                                            Select Case SPUpdate(0).mode
                                                Case SP
                                                    err = mChannel2.UpdateSetpoints(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).offset, SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(SP, TAGREFRESHTIME) = 1
                                                Case LOCK
                                                    err = mChannel2.UpdateLock(Convert.ToInt32(SPUpdate(0).ID), SPUpdate(0).value)
                                                    Devices(DevHandle(SPUpdate(0).index).device).TagUpdate(LOCK, TAGREFRESHTIME) = 1
                                            End Select
                                            TagItems = mChannel2.PortName
                                        End If
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change request made.")
                                        If err = True Then
                                            Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ": Port = " & TagItems & ", ID = " & SPUpdate(0).ID.ToString & ", Setpoint change error.")
                                        End If
                                    Else
                                        Logger.LogEvent(LogType.Informational, LogTargets.Both, mModName & "." & mProcName & ":, ID = " & SPUpdate(0).ID.ToString & ", Setpoint change quality bad.")
                                        err = True
                                    End If
                                    SPUpdate.RemoveAt(0)
                                    busy = False
                                End If
                            End If
                        ' mUpdate is clamped to 0 to 4 in GetDevice, so this case runs only if the
                        ' mode is changed elsewhere. It falls back to mode 1.
                        Case Else
                            mUpdate = 1
                            busy = False
                    End Select
                End If
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":" & ex.Message)
            busy = False
        End Try
        mProcName = sProcedures.Pop
    End Function

    ''' <summary>
    ''' Reads one kind of tag for every loop of a device through the given channel and passes the
    ''' reply to the matching update routine. Index is the device's position in Devices. A True
    ''' result from a channel call means failure, and ReadMsg is read only after a success. An empty
    ''' reply is also treated as failure.
    ''' </summary>
    Private Sub RefreshTagItem(ByVal mChannel As Integer, ByVal ID As Integer, ByVal Index As Integer, ByVal Item As Integer)
        Dim mPVtTitem As String = ""
        Dim errtxt As String = ""
        Dim err As Boolean
        'Try to get the modbus top ID to set in the data base.
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            Select Case Item
                Case PV
                    errtxt = "PV-1"
                    If mChannel = 1 Then
                        err = mChannel1.GetCurrentValues(ID)
                        If err = False Then
                            mPVtTitem = mChannel1.ReadMsg
                            Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ":ID = " & ID.ToString & " Data = " & mPVtTitem)
                            ' A good PV read reloads the countdown, so the timer doesn't mark PV
                            ' due again for a full period after this read.
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        Else
                            ' A failed PV read adds 60 ticks of back-off. With a period of 5, the
                            ' device is next polled 65 seconds later.
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        End If
                    Else
                        err = mChannel2.GetCurrentValues(ID)
                        If err = False Then

                            mPVtTitem = mChannel2.ReadMsg
                            Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ":ID = " & ID.ToString & " Data = " & mPVtTitem)
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        Else
                            Devices(Index).TagUpdate(PV, TAGREFRESHTIME) = 60 + Devices(Index).TagUpdate(PV, TAGREFRESHTIMER)
                        End If
                    End If
                    ' PV acts as the link check for the whole device. When it fails, the other
                    ' tags are made inactive so the timer stops scheduling them, and their items
                    ' are published as comm failures. The SP status test makes this happen only on
                    ' the first failure.
                    If err = True Then
                        If Devices(Index).TagStatus(SP) = ACTIVE Then
                            Devices(Index).TagStatus(SP) = INACTIVE
                            Devices(Index).TagStatus(OU) = INACTIVE
                            Devices(Index).TagStatus(UNITS) = INACTIVE
                            Devices(Index).TagStatus(MODE) = INACTIVE
                            Devices(Index).TagStatus(LOCK) = INACTIVE
                            Devices(Index).TagStatus(UNITINFO) = INACTIVE
                            ' Setting the one-shot to OK allows the unit information to be read
                            ' once more after communication comes back.
                            Devices(Index).TagUpdate(UNITINFO, TAGONESHOT) = OK 'Reset update once complete so that unit info is updated every update.
                            updateSP(Index, "", True)
                            updateOU(Index, "", True)
                            updateUnits(Index, "", True)
                            updateModes(Index, "", True)
                            If Devices(Index).UnitInfo = True Then
                                updateLock(Index, "", True)
                                updateUnitInfo(Index, "", True, 0)
                            End If
                        End If
                    Else
                        ' After a good PV read, each tag that was switched off is made active with
                        ' a countdown of 1, so it is read on the next tick.
                        If Devices(Index).TagStatus(SP) = INACTIVE Then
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
                            ' Unit information comes back only when the one-shot was reset by a
                            ' comm failure. After it has been read once, it stays off.
                            If Devices(Index).TagStatus(UNITINFO) = INACTIVE Then
                                If Devices(Index).TagUpdate(UNITINFO, TAGONESHOT) = OK Then
                                    Devices(Index).TagStatus(UNITINFO) = ACTIVE
                                    Devices(Index).TagUpdate(UNITINFO, TAGREFRESHTIME) = 1
                                End If
                            End If
                        End If
                    End If

                    ' A successful call with an empty reply is treated as a failure, so the items
                    ' show comm failure and do not become blank.
                    If mPVtTitem = "" Then err = True

                    errtxt = "PV-5"
                    updatePV(Index, mPVtTitem, err)
                    errtxt = "PV-6"
                Case SP
                    errtxt = "SP-1"

                    If mChannel = 1 Then
                        err = mChannel1.GetSetpoints(ID)
                        errtxt = "SP-2"
                        If err = False Then
                            errtxt = "SP-3"
                            mPVtTitem = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetSetpoints(ID)
                        If err = False Then
                            mPVtTitem = mChannel2.ReadMsg
                        End If
                    End If
                    If err = True Then
                        errtxt = "SP-4"

                    End If
                    If mPVtTitem = "" Then err = True
                    errtxt = "SP-5"

                    updateSP(Index, mPVtTitem, err)
                    errtxt = "SP-6"
                Case OU
                    errtxt = "OU-1"

                    If mChannel = 1 Then
                        err = mChannel1.GetControllerOutputs(ID)
                        errtxt = "OU-2"
                        If err = False Then
                            errtxt = "OU-3"
                            mPVtTitem = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetControllerOutputs(ID)
                        If err = False Then
                            mPVtTitem = mChannel2.ReadMsg
                        End If
                    End If
                    ' OU, UNITS and MODE switch themselves off on a failed read, which stops their
                    ' countdown. Only a good PV read switches them back on.
                    If err = True Then
                        errtxt = "OU-4"
                        Devices(Index).TagStatus(OU) = INACTIVE
                    Else
                        Devices(Index).TagStatus(OU) = ACTIVE
                    End If
                    If mPVtTitem = "" Then err = True
                    errtxt = "OU-5"
                    updateOU(Index, mPVtTitem, err)
                    errtxt = "OU-6"
                Case UNITS
                    errtxt = "UNITS-1"

                    If mChannel = 1 Then
                        err = mChannel1.GetUnits(ID)
                        errtxt = "UNITS-2"
                        If err = False Then
                            errtxt = "UNITS-3"
                            mPVtTitem = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetUnits(ID)
                        If err = False Then
                            mPVtTitem = mChannel2.ReadMsg
                        End If
                    End If
                    If err = True Then
                        errtxt = "UNITS-4"
                        Devices(Index).TagStatus(UNITS) = INACTIVE
                    Else
                        Devices(Index).TagStatus(UNITS) = ACTIVE
                    End If
                    If mPVtTitem = "" Then err = True
                    errtxt = "UNITS-5"

                    updateUnits(Index, mPVtTitem, err)
                    errtxt = "UNITS-6"

                Case MODE
                    errtxt = "MODE-1"

                    If mChannel = 1 Then
                        err = mChannel1.GetControlModes(ID)
                        errtxt = "MODE-2"
                        If err = False Then
                            'Try the readmsg

                            errtxt = "MODE-3"
                            mPVtTitem = mChannel1.ReadMsg
                            errtxt = "MODE-4"

                        End If
                    Else
                        err = mChannel2.GetControlModes(ID)
                        If err = False Then
                            mPVtTitem = mChannel2.ReadMsg
                        End If
                    End If
                    If err = True Then
                        Devices(Index).TagStatus(MODE) = INACTIVE
                    Else
                        Devices(Index).TagStatus(MODE) = ACTIVE
                    End If
                    If mPVtTitem = "" Then err = True
                    errtxt = "MODE-5"

                    updateModes(Index, mPVtTitem, err)
                    errtxt = "MODE-6"

                ' The lock reply goes to the device-level item placed after the loop items.
                Case LOCK
                    If mChannel = 1 Then
                        err = mChannel1.GetLock(ID)
                        If err = False Then
                            mPVtTitem = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetLock(ID)
                        If err = False Then
                            mPVtTitem = mChannel2.ReadMsg
                        End If
                    End If
                    If mPVtTitem = "" Then err = True
                    updateLock(Index, mPVtTitem, err)
                ' updateUnitInfo reads the values from the channel object's properties rather than
                ' from the reply text, so the channel number is passed along.
                Case UNITINFO
                    If mChannel = 1 Then
                        err = mChannel1.GetUnitInfo(ID)
                        If err = False Then
                            mPVtTitem = mChannel1.ReadMsg
                        End If
                    Else
                        err = mChannel2.GetUnitInfo(ID)
                        If err = False Then
                            mPVtTitem = mChannel2.ReadMsg
                        End If
                    End If
                    If mPVtTitem = "" Then err = True
                    updateUnitInfo(Index, mPVtTitem, err, mChannel)

                Case Else
                    errtxt = "None-1"
            End Select
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":ID = " & ID.ToString & _
                            " Item index = " & Item.ToString _
                            & " Error location " & errtxt & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Queues a write for the item at itemHandle and returns OK, FAILED, or a fixed negative code
    ''' for an empty value. Nothing is sent here: RefreshTags sends GOOD entries later. Empty values
    ''' and exceptions still queue a BAD entry, which RefreshTags discards with a log line.
    ''' </summary>
    Public Function WriteNewItem(ByVal itemHandle As Integer, ByVal itemValue As String) As Integer

        Dim err As Integer = OK
        Dim chArr(80) As Char
        Dim i, j, k As Integer
        j = 0
        k = 0
        Dim SPvalue As Double
        Dim WriteItem As New WRITEDATA


        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        'add setpoint message to the write queue and send upon update click
        Try
            ' itemHandle indexes DevHandle directly, which works only because BuidTags added
            ' handles in item order. An unknown handle throws, and the catch below queues a BAD
            ' entry.
            WriteItem.ID = CStr(DevHandle(itemHandle).ID)
            WriteItem.mode = DevHandle(itemHandle).mode
            If itemValue <> "" Then
                ' This conversion rejects text that isn't a number by throwing a FormatException,
                ' which the catch turns into FAILED. It runs before either branch, so lock values
                ' must be numeric too.
                SPvalue = Convert.ToDouble(itemValue)
                ' Lock values are queued as the raw text. Every other write is wrapped in the
                ' fixed-width setpoint frame built below.
                If WriteItem.mode = LOCK Then
                    chArr = itemValue
                    WriteItem.newval = True
                    WriteItem.index = itemHandle
                    WriteItem.value = itemValue
                    WriteItem.Quality = OPCQuality.GOOD
                    WriteItem.tries = SPUPDATETRIES
                    WriteItem.channel = DevHandle(itemHandle).channel

                Else
                    'Check the value
                    For i = 0 To chArr.Length - 1
                        ' The frame is 81 characters: all spaces, "MS" at positions 0 and 1, one
                        ' 7-character column per loop starting at position 10, and a carriage
                        ' return at position 80.
                        chArr(i) = " "
                    Next
                    chArr(0) = "M"
                    chArr(1) = "S"
                    'Convert the number to a non culture specific double

                    Dim ci As New System.Globalization.CultureInfo("en-US")
                    ' Formatting with en-US makes sure the frame uses a decimal point whatever the
                    ' machine's culture is.
                    Dim dnum As Double = Convert.ToDouble(itemValue)
                    itemValue = dnum.ToString(ci)

                    j = DevHandle(itemHandle).Field 'This is the field value in the combo box.

                    ' Values longer than six characters are cut off, not rounded. For example,
                    ' 12.3456789 becomes "12.345".
                    If itemValue.Length > 6 Then
                        itemValue = Left(itemValue, 6)
                    End If
                    Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(itemValue)

                    Dim cbytes() As Char = System.Text.Encoding.ASCII.GetChars(bytes)
                    ' The column starts at 10 + 7 × Field. For Field 2 that is position 24, so
                    ' "12.345" fills 24 to 29. Fields 0 to 9 fit. From Field 10 the value would
                    ' start at or past the carriage-return slot, run off the end of the array and
                    ' throw.
                    k = (j * 7) + 10
                    For i = 0 To cbytes.Length - 1
                        chArr(k) = cbytes(i)
                        k += 1
                    Next
                    chArr(80) = Chr(13)
                    Dim nStr As New String(chArr)
                    WriteItem.newval = True
                    WriteItem.index = itemHandle
                    WriteItem.value = nStr
                    WriteItem.Quality = OPCQuality.GOOD
                    WriteItem.tries = SPUPDATETRIES
                    WriteItem.channel = DevHandle(itemHandle).channel
                End If

            Else
                ' An empty value sets the item to ERRVAL with BAD quality at once and queues a BAD
                ' entry.
                WriteItem.newval = True
                WriteItem.Quality = OPCQuality.BAD
                SetItemValue(itemHandle, ERRVAL, OPCQuality.BAD, Date.Now)
                err = -2147024809
            End If
            ' Every path that reaches here has set newval, so each call adds exactly one queue
            ' entry.
            If WriteItem.newval = True Then
                SPUpdate.Add(WriteItem)
                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": Number of setpoint write items = " & SPUpdate.Count.ToString)
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":" & ex.Message)
            WriteItem.newval = True
            WriteItem.Quality = OPCQuality.BAD
            SPUpdate.Add(WriteItem)
            err = FAILED
        End Try
        mProcName = sProcedures.Pop
        Return err
    End Function


    ''' <summary>
    ''' Publishes the PV reply for every loop of a device. The reply is split on single spaces, and
    ''' field i goes to loop i. On a comm error every PV item shows ERRVAL with COMM_FAILURE.
    ''' Missing or non-numeric fields go through BadPVReading, which holds the last value until the
    ''' device's bad-reading count runs out.
    ''' </summary>
    Private Sub updatePV(ByVal curDev As Integer, ByVal sData As String, ByRef err As Boolean)
        Dim updatetime As String
        Dim i As Integer = 0
        Dim xPat As New System.Text.RegularExpressions.Regex(" ")
        'Get the loops PV tag.

        Dim tindex As Integer
        updatetime = "updatePV-1"
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        ' The base index is computed before the Try, and a failure inside it is logged there and
        ' gives 0.
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        Try
            i = 0
            If err = True Then
                updatetime = "updatePV-2"
                While i < Devices(curDev).numloops

                    updatetime = "updatePV-2.1." & i.ToString
                    ' A loop's PV item is base + 5 × loop. For a device with base 19, loop 2 maps
                    ' to item 29.
                    tindex = ((MAXDEVITEMS - 2) * i) + PV + ibaseIndex
                    SetTag(tindex, ERRVAL, OPCQuality.COMM_FAILURE)

                    updatetime = "updatePV-2.2." & i.ToString
                    i += 1
                End While
            Else
                updatetime = "updatePV-3"
                ' Splitting on a single space gives an empty field wherever spaces repeat or lead
                ' the reply, and those fields count as bad readings.
                Dim SplitStr() As String = xPat.Split(sData)
                'Check if there is date in the array

                If SplitStr.Length > 0 Then
                    updatetime = "updatePV-4"
                    While i < Devices(curDev).numloops
                        updatetime = "updatePV-4.1." & i.ToString
                        ' When the reply has fewer fields than there are loops, the remaining
                        ' loops are handled together by the range overload, and setting i ends the
                        ' loop.
                        If i < SplitStr.Length Then
                            updatetime = "updatePV-4.2." & i.ToString
                            tindex = ((MAXDEVITEMS - 2) * i) + PV + ibaseIndex
                            Dim tLoopoffset As Integer = DeviceLoops(curDev).Loops(i).Offset - 1
                            If SplitStr(i) = "" Then
                                updatetime = "updatePV-4.3." & i.ToString
                                BadPVReading(curDev, tindex)
                            Else
                                If IsNumeric(SplitStr(i)) = False Then
                                    updatetime = "updatePV-4.4." & i.ToString
                                    BadPVReading(curDev, tindex)
                                Else
                                    updatetime = "updatePV-4.6." & i.ToString
                                    SetTag(tindex, SplitStr(i), OPCQuality.GOOD)
                                    ' Only a good reading on loop 0 resets the device's PV
                                    ' bad-reading count.
                                    If i = 0 Then
                                        mPVFlagErr = MAXBADREADINGS
                                        Devices(curDev).TempSensErrTry = MAXBADREADINGS
                                    End If
                                End If
                            End If
                        Else
                            updatetime = "updatePV-4.7." & i.ToString

                            BadPVReading(curDev, ibaseIndex, i)
                            i = Devices(curDev).numloops
                        End If
                        i += 1
                    End While
                End If
                updatetime = "updatePV-5"

            End If
            updatetime = "updatePV-6"

        Catch ex As Exception

            ' tindex is still the last index computed, or 0 if none was computed, so only that one
            ' item is counted as bad.
            BadPVReading(curDev, tindex)

            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
            err = True
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' PV items use a per-device count rather than a class-wide one. The first MAXBADREADINGS bad
    ''' readings only decrement the count, leaving the item's last value in place. After that, each
    ''' bad reading publishes ERRVAL with BAD quality until a good loop-0 reading resets the count.
    ''' </summary>
    Private Sub BadPVReading(ByVal curDev As Integer, ByVal tagindex As Integer)
        Dim updatetime As String = "BadPV-1"
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If Devices(curDev).TempSensErrTry > 0 Then
                Devices(curDev).TempSensErrTry -= 1
                updatetime = "BadPV-2"
            Else
                updatetime = "BadPV-3"
                SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                updatetime = "BadPV-4"
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Handles the loops that a short reply had no fields for. While the device's count is above
    ''' zero it is decremented once for the whole range. After that, every PV item from index to the
    ''' last loop is set to ERRVAL with BAD quality.
    ''' </summary>
    Private Sub BadPVReading(ByVal curDev As Integer, ByVal tagoffset As Integer, ByVal index As Integer)
        Dim tindex As Integer = 0
        Dim updatetime As String
        updatetime = "BadPV-1A"


        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If Devices(curDev).TempSensErrTry > 0 Then
                Devices(curDev).TempSensErrTry -= 1
                updatetime = "BadPV-2A"
            Else
                While index < Devices(curDev).numloops
                    updatetime = "BadPV-3A." & index.ToString
                    tindex = ((MAXDEVITEMS - 2) * index) + PV + tagoffset
                    SetTag(tindex, ERRVAL, OPCQuality.BAD)
                    updatetime = "BadPV-4A." & index.ToString
                    index += 1
                End While
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Works like updatePV for the SP items at base + 5 × loop + 1. The difference is that bad
    ''' fields are counted by the class-wide mSPFlagErr, which every device and loop shares.
    ''' </summary>
    Private Sub updateSP(ByVal curDev As Integer, ByVal sdata As String, ByRef err As Boolean)
        Dim xPat As New System.Text.RegularExpressions.Regex(" ")

        Dim tindex As Integer

        Dim i As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        Try

            i = 0
            If err = True Then
                While i < Devices(curDev).numloops
                    tindex = ((MAXDEVITEMS - 2) * i) + SP + ibaseIndex
                    SetTag(tindex, ERRVAL, OPCQuality.COMM_FAILURE)
                    i += 1
                End While
            Else
                Dim SplitStr() As String = xPat.Split(sdata)
                'Check if there is date in the array

                If SplitStr.Length > 0 Then
                    While i < Devices(curDev).numloops
                        If i < SplitStr.Length Then
                            tindex = ((MAXDEVITEMS - 2) * i) + SP + ibaseIndex
                            If SplitStr(i) = "" Then
                                BadSPReading(tindex)
                            Else
                                If IsNumeric(SplitStr(i)) = False Then
                                    BadSPReading(tindex)
                                Else
                                    SetTag(tindex, SplitStr(i), OPCQuality.GOOD)
                                    ' Any good setpoint on any device resets the shared count.
                                    mSPFlagErr = MAXBADREADINGS

                                End If
                            End If
                        Else
                            ' A short reply sends the remaining loops through the range overload,
                            ' and setting i ends the loop.
                            BadSPReading(curDev, ibaseIndex, i)
                            i = Devices(curDev).numloops
                        End If
                        i += 1
                    End While
                End If

            End If
        Catch ex As Exception
            BadSPReading(tindex)
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":" & ex.Message)
            err = True
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Decrements the shared setpoint count while it is above zero. Once it reaches zero, each
    ''' further bad field publishes ERRVAL with BAD quality at tagindex.
    ''' </summary>
    Private Sub BadSPReading(ByVal tagindex As Integer)
        Dim updatetime As String = "BadSP-1"

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mSPFlagErr > 0 Then
                mSPFlagErr -= 1
                updatetime = "BadSP-2"
            Else
                updatetime = "BadSP-3"
                SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                updatetime = "BadSP-4"
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Range version for a short reply. It decrements the shared count once, or, when the count is
    ''' used up, sets every SP item from index to the last loop to ERRVAL with BAD quality.
    ''' </summary>
    Private Sub BadSPReading(ByVal curDev As Integer, ByVal tagoffset As Integer, ByVal index As Integer)
        Dim tindex As Integer = 0
        Dim updatetime As String
        updatetime = "BadSP-1A"


        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mSPFlagErr > 0 Then
                mSPFlagErr -= 1
                updatetime = "BadSP-2A"
            Else
                While index < Devices(curDev).numloops
                    updatetime = "BadSP-3A." & index.ToString
                    tindex = ((MAXDEVITEMS - 2) * index) + SP + tagoffset
                    SetTag(tindex, ERRVAL, OPCQuality.BAD)
                    updatetime = "BadSP-4A." & index.ToString
                    index += 1
                End While
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Same parsing as updateSP for the OU items at base + 5 × loop + 2, with bad fields counted by
    ''' the shared mOUFlagErr.
    ''' </summary>
    Private Sub updateOU(ByVal curDev As Integer, ByVal sdata As String, ByRef err As Boolean)
        Dim xPat As New System.Text.RegularExpressions.Regex(" ")

        Dim tindex As Integer
        Dim i As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        Try
            i = 0
            If err = True Then
                While i < Devices(curDev).numloops
                    tindex = ((MAXDEVITEMS - 2) * i) + OU + ibaseIndex
                    SetTag(tindex, ERRVAL, OPCQuality.COMM_FAILURE)
                    i += 1
                End While
            Else
                Dim SplitStr() As String = xPat.Split(sdata)
                'Check if there is date in the array

                If SplitStr.Length > 0 Then
                    While i < Devices(curDev).numloops
                        If i < SplitStr.Length Then
                            tindex = ((MAXDEVITEMS - 2) * i) + OU + ibaseIndex
                            If SplitStr(i) = "" Then
                                BadOUReading(tindex)
                            Else
                                If IsNumeric(SplitStr(i)) = False Then
                                    BadOUReading(tindex)
                                Else
                                    SetTag(tindex, SplitStr(i), OPCQuality.GOOD)
                                    mOUFlagErr = MAXBADREADINGS
                                End If
                            End If
                        Else
                            BadOUReading(curDev, ibaseIndex, i)
                            i = Devices(curDev).numloops
                        End If
                        i += 1
                    End While
                End If

            End If
        Catch ex As Exception
            BadOUReading(tindex)
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":" & ex.Message)
            err = True
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Decrements the shared output count while it is above zero. Once it reaches zero, each
    ''' further bad field publishes ERRVAL with BAD quality.
    ''' </summary>
    Private Sub BadOUReading(ByVal tagindex As Integer)
        Dim updatetime As String = "BadOU-1"

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mOUFlagErr > 0 Then
                mOUFlagErr -= 1
                updatetime = "BadOU-2"
            Else
                updatetime = "BadOU-3"
                SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                updatetime = "BadOU-4"

            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Range version for a short output reply. It decrements the count once, or sets every
    ''' remaining OU item to ERRVAL with BAD quality once the count is used up.
    ''' </summary>
    Private Sub BadOUReading(ByVal curDev As Integer, ByVal tagoffset As Integer, ByVal index As Integer)
        Dim tindex As Integer = 0
        Dim updatetime As String
        updatetime = "BadOU-1A"


        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mOUFlagErr > 0 Then
                mOUFlagErr -= 1
                updatetime = "BadOU-2A"
            Else
                While index < Devices(curDev).numloops
                    updatetime = "BadOU-3A." & index.ToString
                    tindex = ((MAXDEVITEMS - 2) * index) + OU + tagoffset
                    SetTag(tindex, ERRVAL, OPCQuality.BAD)
                    updatetime = "BadOU-4A." & index.ToString
                    index += 1
                End While
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Units come as fixed-width text, not space-separated. Loop k's value is the six characters
    ''' starting at 7 × k, with spaces trimmed, and it goes to item base + 5 × k + 3. A field that
    ''' trims to empty is still published with GOOD quality.
    ''' </summary>
    Private Sub updateUnits(ByVal curDev As Integer, ByVal sdata As String, ByRef err As Boolean)
        Dim curloop As Integer = 0
        Dim sbuf As String = ""
        Dim bcount As Integer = 0
        Dim tindex As Integer = 0

        'Setup the buffer to exclude spaces.

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        Try

            curloop = 0
            bcount = 0

            ' Unlike the numeric routines, the err test is made for each loop, so a comm error
            ' still walks every loop and marks each one COMM_FAILURE.
            While curloop < Devices(curDev).numloops
                If err = True Then
                    sbuf = ERRVAL
                    tindex = ((MAXDEVITEMS - 2) * curloop) + UNITS + ibaseIndex
                    SetTag(tindex, sbuf, OPCQuality.COMM_FAILURE)
                Else
                    ' Field k needs 7 × k + 6 characters. A 13-character reply covers loops 0
                    ' (0–5) and 1 (7–12), but loop 2 needs 20, so it and any later loops go to the
                    ' range overload.
                    If bcount + 6 < sdata.Length + 1 Then
                        sbuf = sdata.Substring(bcount, 6)
                        sbuf = sbuf.Trim(CType(" ", Char))
                        tindex = ((MAXDEVITEMS - 2) * curloop) + UNITS + ibaseIndex
                        SetTag(tindex, sbuf, OPCQuality.GOOD)
                        mUnitsFlagErr = MAXBADREADINGS
                    Else
                        BadUnitsReading(curDev, ibaseIndex, curloop)
                        curloop = Devices(curDev).numloops
                    End If
                End If
                bcount += 7
                curloop += 1
            End While
        Catch ex As Exception
            ' tindex is the last item written, or 0 if none was written. Substring doesn't throw
            ' here because the length is checked first.
            BadUnitsReading(tindex)
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Device = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)
            err = True
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Decrements the shared units count while it is above zero. After that, each bad field shows
    ''' ERRVAL with BAD quality.
    ''' </summary>
    Private Sub BadUnitsReading(ByVal tagindex As Integer)
        Dim updatetime As String = "BadUnits-1"

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mUnitsFlagErr > 0 Then
                mUnitsFlagErr -= 1
                updatetime = "BadUnits-2"
            Else
                updatetime = "BadUnits-3"
                SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                updatetime = "BadUnits-4"

            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop

    End Sub

    ''' <summary>
    ''' Range version for a short units reply. It decrements the count once, or sets every remaining
    ''' UNITS item to ERRVAL with BAD quality once the count is used up.
    ''' </summary>
    Private Sub BadUnitsReading(ByVal curDev As Integer, ByVal tagoffset As Integer, ByVal index As Integer)
        Dim tindex As Integer = 0
        Dim updatetime As String
        updatetime = "BadUnits-1A"


        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mUnitsFlagErr > 0 Then
                mUnitsFlagErr -= 1
                updatetime = "BadUnits-2A"
            Else
                While index < Devices(curDev).numloops
                    updatetime = "BadUnits-3A." & index.ToString
                    tindex = ((MAXDEVITEMS - 2) * index) + UNITS + tagoffset
                    SetTag(tindex, ERRVAL, OPCQuality.BAD)
                    updatetime = "BadUnits-4A." & index.ToString
                    index += 1
                End While
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Parses the mode reply with the same six-character fields on a seven-character stride as
    ''' updateUnits, into items base + 5 × loop + 4. Here a field that trims to empty counts as a
    ''' bad reading and is not published.
    ''' </summary>
    Private Sub updateModes(ByVal curDev As Integer, ByVal sdata As String, ByRef err As Boolean)
        Dim curloop As Integer = 0
        Dim sbuf As String
        Dim bcount As Integer = 0

        Dim tindex As Integer

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        Try

            'Setup the buffer to exclude spaces.


            curloop = 0
            bcount = 0
            While curloop < Devices(curDev).numloops
                If err = True Then
                    sbuf = ERRVAL
                    tindex = ((MAXDEVITEMS - 2) * curloop) + MODE + ibaseIndex
                    SetTag(tindex, sbuf, OPCQuality.COMM_FAILURE)
                Else
                    If bcount + 6 < sdata.Length + 1 Then
                        sbuf = sdata.Substring(bcount, 6)
                        sbuf = sbuf.Trim(CType(" ", Char))
                        tindex = ((MAXDEVITEMS - 2) * curloop) + MODE + ibaseIndex
                        ' An all-space mode field goes through the shared mode count, so it is
                        ' held for a few polls before ERRVAL appears.
                        If sbuf = "" Then
                            BadModeReading(tindex)
                        Else
                            SetTag(tindex, sbuf, OPCQuality.GOOD)
                            mModeFlagErr = MAXBADREADINGS
                        End If
                    Else
                        BadModeReading(curDev, ibaseIndex, curloop)
                        curloop = Devices(curDev).numloops
                    End If
                End If
                bcount += 7
                curloop += 1
            End While
        Catch ex As Exception
            BadModeReading(tindex)
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Device = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)
            err = True
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Decrements the shared mode count while it is above zero. After that, each bad field shows
    ''' ERRVAL with BAD quality.
    ''' </summary>
    Private Sub BadModeReading(ByVal tagindex As Integer)
        Dim updatetime As String = "BadModes-1"

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mModeFlagErr > 0 Then
                mModeFlagErr -= 1
                updatetime = "BadModes-2"
            Else
                updatetime = "BadModes-3"
                SetTag(tagindex, ERRVAL, OPCQuality.BAD)
                updatetime = "BadModes-4"
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Range version for a short mode reply. It decrements the count once, or sets every remaining
    ''' MODE item to ERRVAL with BAD quality once the count is used up.
    ''' </summary>
    Private Sub BadModeReading(ByVal curDev As Integer, ByVal tagoffset As Integer, ByVal index As Integer)
        Dim tindex As Integer = 0
        Dim updatetime As String
        updatetime = "BadModes-1A"

        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            If mModeFlagErr > 0 Then
                mModeFlagErr -= 1
                updatetime = "BadModes-2A"
            Else
                While index < Devices(curDev).numloops
                    updatetime = "BadModes-3A." & index.ToString
                    tindex = ((MAXDEVITEMS - 2) * index) + MODE + tagoffset
                    SetTag(tindex, ERRVAL, OPCQuality.BAD)
                    updatetime = "BadModes-4A." & index.ToString
                    index += 1
                End While
            End If
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ":Error location " & updatetime & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Publishes the first space-separated field of the lock reply to the device-level item right
    ''' after the loop items. On success it resets the COMTRIES value on the device's first appended
    ''' loop entry.
    ''' </summary>
    Private Sub updateLock(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean)
        Dim xPat As New System.Text.RegularExpressions.Regex(" ")
        Dim tIndex As Integer
        Dim DataFields As Integer = 0
        Dim lIndex As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        ' Skips the device's loop items. With base 0 and 3 loops, the index is 15.
        ibaseIndex += (Devices(curDev).numloops * (MAXDEVITEMS - 2))
        Try
            If err = True Then
                tIndex = ibaseIndex
                SetTag(tIndex, ERRVAL, OPCQuality.COMM_FAILURE)
                Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")
                ' On a comm error only this item is marked, and Exit Try skips the parsing. The
                ' pop after End Try still runs.
                Exit Try
            End If
            Dim splitStr() As String = xPat.Split(sdata)

            tIndex = ibaseIndex
            'This tag tells the loops that tags are to updated since they are not assigned in the loop but at device level
            If splitStr(0) = "" Then
                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag value  is blank")
            End If
            ' An empty first field is logged but still published with GOOD quality.
            SetTag(tIndex, splitStr(0), OPCQuality.GOOD)
            mLockFlagErr = MAXBADREADINGS
            lIndex = Devices(curDev).numloops
            ' Loops(numloops) exists only for devices with unit information. For other devices
            ' this index throws, and the catch logs the exception after the value has already been
            ' published.
            DeviceLoops(curDev).Loops(lIndex).TagUpdate(LOCK, TAGCOMTRIESINDEX) = COMTRIES
        Catch ex As Exception


            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub
    ''' <summary>
    ''' Publishes the unit name, type and both software versions for a device. The values come from
    ''' properties of the channel object that GetUnitInfo filled, not from sdata. After a success it
    ''' turns the tag off with the one-shot cleared, so the values are read once per start or comm
    ''' recovery.
    ''' </summary>
    Private Sub updateUnitInfo(ByVal curDev As Integer, ByVal sdata As String, ByVal err As Boolean, ByVal mChannel As Integer)
        Dim xPat As New System.Text.RegularExpressions.Regex(" ")
        Dim tIndex As Integer
        Dim sData1(3) As String
        Dim DataFields As Integer = 0
        Dim lIndex As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Dim ibaseIndex As Integer = CalcLoopBaseIndex(curDev)
        ' The four values go to Name, Type, SoftVer and CtrlVer, right after the loops' items. A
        ' device with base 0 and 3 loops gives 15 to 18.
        ibaseIndex += (Devices(curDev).numloops * (MAXDEVITEMS - 2)) - 1 ' no Lock item: Name is right after the loops
        Try
            lIndex = 0
            ' The PV failure path in RefreshTagItem calls this with err True and channel 0. That
            ' works because this branch exits before the channel is used.
            If err = True Then
                tIndex = ibaseIndex + 1
                SetTag(tIndex, ERRVAL, OPCQuality.COMM_FAILURE)
                tIndex = ibaseIndex + 2
                SetTag(tIndex, ERRVAL, OPCQuality.COMM_FAILURE)
                tIndex = ibaseIndex + 3
                SetTag(tIndex, ERRVAL, OPCQuality.COMM_FAILURE)
                tIndex = ibaseIndex + 4
                SetTag(tIndex, ERRVAL, OPCQuality.COMM_FAILURE)
                Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Got comm error.")
                Exit Try
            End If
            ' For any channel number other than 1 or 2 the array stays unset. Those slots compare
            ' equal to "" in VB, so they are logged as blank and published empty.
            If mChannel = 1 Then
                sData1(0) = mChannel1.UnitName
                sData1(1) = mChannel1.UnitType
                sData1(2) = mChannel1.MainSoftwareVer
                sData1(3) = mChannel1.ControlSoftwareVer
            ElseIf mChannel = 2 Then
                sData1(0) = mChannel2.UnitName
                sData1(1) = mChannel2.UnitType
                sData1(2) = mChannel2.MainSoftwareVer
                sData1(3) = mChannel2.ControlSoftwareVer
            End If
            tIndex = ibaseIndex + 1
            If sData1(0) = "" Then
                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 1 value  is blank")
            End If
            SetTag(tIndex, sData1(0), OPCQuality.GOOD)
            mUnitInfoFlagErr = MAXBADREADINGS
            ' numloops + 1 is the "Type" entry GetDevice appended. It exists only for devices with
            ' unit information, which are the only ones that get this tag.
            lIndex = Devices(curDev).numloops + 1
            DeviceLoops(curDev).Loops(lIndex).TagUpdate(UNITINFO, TAGCOMTRIESINDEX) = COMTRIES

            tIndex = ibaseIndex + 2
            If sData1(1) = "" Then
                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 2 value  is blank")
            End If
            SetTag(tIndex, sData1(1), OPCQuality.GOOD)
            tIndex = ibaseIndex + 3
            If sData1(2) = "" Then
                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 3 value  is blank")
            End If
            SetTag(tIndex, sData1(2), OPCQuality.GOOD)
            tIndex = ibaseIndex + 4
            If sData1(3) = "" Then
                Logger.LogEvent(LogType.Detailed, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Tag 4 value  is blank")
            End If
            SetTag(tIndex, sData1(3), OPCQuality.GOOD)
            ' Turning the tag off and setting the one-shot to -1 keeps the timer from polling unit
            ' information again. RefreshTagItem turns it back on only after a comm failure resets
            ' the one-shot.
            Devices(curDev).TagStatus(UNITINFO) = INACTIVE
            Devices(curDev).TagUpdate(UNITINFO, TAGONESHOT) = -1

        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " Data = " & sdata & " " & ex.Message)
        End Try
        mProcName = sProcedures.Pop
    End Sub

    ''' <summary>
    ''' Calculates the loops tags based on the index in the device handle.
    ''' </summary>
    ''' <param name="curDev"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalcLoopBaseIndex(ByVal curDev As Integer) As Integer
        ' The base is the sum, over all earlier devices, of 5 × numloops plus the unit-information
        ' items they added. A device after one with 3 loops and unit information gets 3 × 5 + 4 =
        ' 19. SPLoopCount is set in BuidTags, so this is correct only after BuidTags has finished.
        Dim tindex As Integer = 0
        Dim loopIndex As Integer = 0
        sProcedures.Push(mProcName)
        mProcName = MethodBase.GetCurrentMethod.Name
        Try
            While loopIndex < curDev
                tindex += (Devices(loopIndex).numloops * (MAXDEVITEMS - 2))
                tindex += (Devices(loopIndex).SPLoopCount)
                loopIndex += 1
            End While
        Catch ex As Exception
            Logger.LogEvent(LogType.Err, LogTargets.Both, mModName & "." & mProcName & ": Device = " & Devices(curDev).name & " Device index = " & curDev.ToString & " " & ex.Message)
            ' On an exception the base falls back to 0. Values would then go to the first device's
            ' items, and the exception is logged.
            tindex = 0
        End Try
        mProcName = sProcedures.Pop
        Return tindex
    End Function

    ''' <summary>
    ''' Every tag write goes through here, stamped with the current time and carrying the quality
    ''' passed in.
    ''' </summary>
    Private Sub SetTag(ByVal i As Integer, ByVal value As String, ByVal err As Short)
        SetItemValue(i, value, err, Date.Now())
    End Sub

    ''' <summary>
    ''' Stops polling. The timer is turned off and mClosed stops a tick that is already running from
    ''' turning it back on.
    ''' </summary>
    Public Sub Close()
        mClosed = True
        UpdateTimer.Enabled = False
    End Sub


End Class
End Namespace

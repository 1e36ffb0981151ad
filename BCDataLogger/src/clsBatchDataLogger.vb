' Mirrors live control-loop values into a caller-supplied status table, writes that table to the
' database's DataLog at a fixed interval, and evaluates a graph of configured program elements
' (arithmetic, logic, time profiles and compiled VB scripts) against snapshot values. Construction
' reads the batch's log interval, rebuilds the status table, opens one client per distinct OPC
' server string, and starts the datalog and program-calculation threads. The two UpdateLoopData
' callbacks and the datalog thread share the status table through moCSMutex, while setpoint, gain,
' mode and shutdown changes go to every client. Rebuild and Dispose stop the program thread before
' the datalog thread and then tear down the clients; Rebuild then builds everything again in
' construction order. Program elements keep per-element and global state in StaticVariables and
' GlobalVariables records, and each change to one is written back to the database at once.
Imports DbSetup
Imports JalbeLia
Imports VBScriptEngine
Imports GlobalVariables

Partial Public Class clsBatchDataLogger
    Implements IDisposable

    ''' <summary>
    ''' Database access for every table this class reads and writes; Dispose sets it to Nothing,
    ''' after which LockController returns False.
    ''' </summary>
    Private moDB As DatabaseSetup
    Private moGV As GlobalVar = Nothing

    ''' <summary>
    ''' Caller-owned status table with one row per loop; the constructor keeps the reference, so
    ''' rows changed here are visible to the caller. Its schema must already include LoopID,
    ''' Quality, PV, SP, Output, Units, Mode, Loop Name, Time Stamp, ControlMode, Totalizer,
    ''' DeadBand, Proportional, Integral, Derivative, SPL and SPH, because BuildCurrentStatusTable,
    ''' the UpdateLoopData callbacks and DataLogThread address those columns by name.
    ''' </summary>
    Private moCurrStat As DataTable
    ''' <summary>
    ''' Serialises access to moCurrStat between BuildCurrentStatusTable, the two UpdateLoopData
    ''' callbacks and DataLogThread. A Mutex must be released by the thread that acquired it, so
    ''' each user releases it inside the same method, on both the normal and the exception path.
    ''' </summary>
    Private moCSMutex As Threading.Mutex
    ''' <summary>
    ''' Optional error log; every handler checks it for Nothing, so without one, errors are dropped
    ''' except where a message box is also shown.
    ''' </summary>
    Private moErrLog As JalbeLia.JalbeLia
    Private msDBName As String
    ''' <summary>
    ''' Seconds between scheduled datalog passes. DataLogThread reads it again on every pass, so a
    ''' change through LogInterval applies on the next 2-second cycle.
    ''' </summary>
    Private miLogInterval As Integer
    ''' <summary>
    ''' Reference time for the next scheduled log. Because it starts far in the past, the first pass
    ''' sees an elapsed time of more than two intervals, logs at once and restarts the schedule from
    ''' that moment.
    ''' </summary>
    Private mdLastLogTime As Date
    ''' <summary>
    ''' One client per distinct OPCServer string from the Equipment table, keyed by that exact
    ''' string. LockController looks clients up by the same key, and each Change* method sends every
    ''' request to all of them.
    ''' </summary>
    Private moServers As Dictionary(Of String, clsOPCClientConn)

    Private mtDataLogThread As Threading.Thread
    Private mtProgramThread As Threading.Thread
    ''' <summary>
    ''' Loop flags polled by DataLogThread and the program thread; Rebuild, ReleaseOverrides and
    ''' Dispose stop those threads by clearing a flag and then joining the thread.
    ''' </summary>
    Private mbRunDataLog As Boolean = False
    Private mbRunProgCalc As Boolean = False
    Private mdLastCalcTime As Date

    ''' <summary>
    ''' Program elements that the evaluator searches by RecordID; it has to be set before any
    ''' evaluation runs.
    ''' </summary>
    Private moProgArr As ArrayList = Nothing
    ''' <summary>
    ''' Snapshot dictionaries keyed by LoopID, which the program evaluator reads instead of the live
    ''' status table. GetInputValue takes PV, SP, gains, mode and output from them, and the VB
    ''' element builds its loop arrays from moSnapNames' keys, defaulting any missing PV, SP or
    ''' output to 0.
    ''' </summary>
    Private moSnapPV As Dictionary(Of Integer, Single)
    Private moSnapSP As Dictionary(Of Integer, Single)
    Private moSnapPGain As Dictionary(Of Integer, Single)
    Private moSnapIGain As Dictionary(Of Integer, Single)
    Private moSnapMode As Dictionary(Of Integer, Single)
    Private moSnapOU As Dictionary(Of Integer, Single)
    Private moSnapNames As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Elapsed-time value given to program elements as EFT: to the VB script as input 5, to PWM
    ''' after scaling by 3600, and to time profiles as the lookup time.
    ''' </summary>
    Private mfSnapEFT As Single
    Private mdBatchStartTime As Date
    ''' <summary>
    ''' Loaded GlobalVariables records. Only the first entry is used; an empty list makes every
    ''' global read 0 and every write a no-op.
    ''' </summary>
    Private arrGlobals As ArrayList
    ''' <summary>
    ''' Loaded StaticVariables records, one per program element. GetStaticsRowIndex inserts a record
    ''' and reloads this list when an element has none yet.
    ''' </summary>
    Private arrStatics As ArrayList
    ''' <summary>
    ''' Set by DoDataLog to force a log on the next DataLogThread pass whatever the interval; the
    ''' thread clears it when it logs.
    ''' </summary>
    Private mbEvLogRequest As Boolean = False

    Private moEvalThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Lets ShowMsgBox keep at most one script-error box open at a time. Errors that arrive while a
    ''' box is shown are dropped rather than stacked.
    ''' </summary>
    Private MsgFlag As Boolean = False
    ''' <summary>
    ''' Error text from the current evaluation. EvalProgElement clears it before evaluating and
    ''' copies it to the element afterwards; the VB branch fills it on a script error.
    ''' </summary>
    Private msEvalErrMsg As String = ""
    ''' <summary>
    ''' Together with moAssemblies this caches one compiled script per element. The VB branch
    ''' recompiles only when the stored text differs from the element's current ProgramText.
    ''' </summary>
    Private moScripts As Dictionary(Of Integer, String) 'RecordID vs Script
    Private moAssemblies As Dictionary(Of Integer, Reflection.Assembly) 'RecordID vs Assembly
    ''' <summary>
    ''' Rebuild and Dispose wait up to 60 s on this thread before they tear anything down.
    ''' </summary>
    Private mtReleaseThread As Threading.Thread

    Public Event ShudownComplete()
    Private mbHasNewColumns As Boolean = False
    Private LoopID As Integer
    Private ItemID As Integer

    ''' <summary>
    ''' Builds a logger without an error log. Like the other overloads, it blocks while
    ''' InitializeBatchLogger connects to the servers, pausing 6 s for each new server, and it
    ''' starts both worker threads before returning.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal CurrStat As DataTable)
        msDBName = DBName
        moCurrStat = CurrStat
        moCSMutex = New Threading.Mutex
        moErrLog = Nothing
        InitializeBatchLogger()
    End Sub

    Public Sub New(ByVal DBName As String, ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia)
        msDBName = DBName
        moCurrStat = CurrStat
        moCSMutex = New Threading.Mutex
        moErrLog = ErrLog
        InitializeBatchLogger()
    End Sub

    ''' <summary>
    ''' Same as the other overloads, but also takes a GlobalVar whose SysCulture is used by
    ''' ConvertObjToSingle to parse OPC values instead of the current culture.
    ''' </summary>
    Public Sub New(ByVal DBName As String, ByVal CurrStat As DataTable, ByVal ErrLog As JalbeLia.JalbeLia, ByVal GV As GlobalVariables.GlobalVar)
        msDBName = DBName
        moCurrStat = CurrStat
        moCSMutex = New Threading.Mutex
        moErrLog = ErrLog
        moGV = GV
        InitializeBatchLogger()
    End Sub

    Public ReadOnly Property Revision() As String
        Get
            Return VersionTracking.RevisionString
        End Get
    End Property

    ''' <summary>
    ''' Reads this batch's log interval, rebuilds the status table and OPC clients, and then starts
    ''' DataLogThread and the program thread. Each stage has its own handler, so a failure while
    ''' reading the interval still lets the connections and threads start. The snapshot and script
    ''' dictionaries are created just before the program thread starts, because the evaluator reads
    ''' them.
    ''' </summary>
    Private Sub InitializeBatchLogger()
        Dim drTmp As DataRow
        Dim dtTmp As DataTable
        Dim objTmp As Object
        Dim SqlInf As SqlInformation
        Dim i As Integer

        Try
            moDB = New DatabaseSetup(moErrLog)
            moServers = New Dictionary(Of String, clsOPCClientConn)
            mdLastLogTime = "1/1/2000 12:00AM"
            mdLastCalcTime = "1/1/2000 12:00AM"

            dtTmp = New DataTable
            SqlInf = moDB.GetDb(dtTmp, msDBName, "Batch") 'Should only be one row
            If dtTmp.Rows.Count > 0 Then
                ' Only the row whose BatchName equals msDBName counts. If rows exist but none
                ' matches, miLogInterval keeps its initial 0, so DataLogThread's elapsed-time test
                ' always passes and it logs on every pass.
                For i = 0 To dtTmp.Rows.Count - 1
                    drTmp = dtTmp.Rows(i)
                    If drTmp("BatchName") = msDBName Then
                        objTmp = drTmp("DataLogInterval")
                        If (IsNumeric(objTmp)) Then
                            miLogInterval = objTmp
                        Else
                            ' A missing or non-numeric DataLogInterval is replaced by 60 and
                            ' written back: the table is reloaded as Batch objects and the
                            ' matching object is saved, so the next start reads a number.
                            miLogInterval = 60
                            drTmp("DataLogInterval") = miLogInterval
                            Dim arlBt As New ArrayList : moDB.GetDb(arlBt, msDBName, "Batch")
                            For Each bt As Batch In arlBt : If bt.BatchName = msDBName Then bt.DataLogInterval = miLogInterval : SqlInf = moDB.UpdateDb(bt, msDBName, "Batch")
                            Next
                        End If
                        Exit For
                    End If
                Next
            Else
                miLogInterval = 60
            End If

        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.InitializeBatchLogger setup - " & ex.ToString)
        End Try

        ' Status rows have to exist before the callbacks can update them, so the table is rebuilt
        ' before the clients are set up. Both steps run even when the interval lookup failed.
        Call BuildCurrentStatusTable()
        Call SetupOPCConnections()

        'Start the thread to handle the Datalogging
        Try
            mtDataLogThread = New Threading.Thread(AddressOf DataLogThread)
            mbRunDataLog = True
            mtDataLogThread.Start()
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.InitializeBatchLogger start DLog thread - " & ex.ToString)
        End Try

        'Start the thread to handle the interspersed program calculations.
        moSnapPV = New Dictionary(Of Integer, Single)
        moSnapSP = New Dictionary(Of Integer, Single)
        moSnapOU = New Dictionary(Of Integer, Single)
        moSnapIGain = New Dictionary(Of Integer, Single)
        moSnapPGain = New Dictionary(Of Integer, Single)
        moSnapMode = New Dictionary(Of Integer, Single)
        moSnapNames = New Dictionary(Of Integer, String)
        moScripts = New Dictionary(Of Integer, String)
        moAssemblies = New Dictionary(Of Integer, Reflection.Assembly)
        Try
            mtProgramThread = New Threading.Thread(AddressOf ProgramCalculationThread)
            mbRunProgCalc = True
            mtProgramThread.Start()
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.InitializeBatchLogger start Prog thread - " & ex.ToString)
        End Try

    End Sub

    Friend ReadOnly Property ErrLog() As JalbeLia.JalbeLia
        Get
            Return moErrLog
        End Get
    End Property

    ''' <summary>
    ''' Changes only the in-memory interval. The Batch table is not updated, so a new instance reads
    ''' the stored value again.
    ''' </summary>
    Public Property LogInterval() As Integer
        Get
            Return miLogInterval
        End Get
        Set(ByVal Value As Integer)
            miLogInterval = Value
        End Set
    End Property

    ''' <summary>
    ''' Sends each loop's numeric InitialSetpoint through the single-loop ChangeSetpoint, so every
    ''' loop triggers its own write on every client. Results are ignored, and rows with a
    ''' non-numeric value are skipped.
    ''' </summary>
    Public Sub SendInitialSetpoints()
        Dim i As Integer
        Dim dr As DataRow
        Dim dt As DataTable
        Dim SqlInf As SqlInformation
        Dim dra() As DataRow

        Try
            'Send Initial Setpoints
            dt = New DataTable
            SqlInf = moDB.GetDb(False, dt, msDBName, "Loops")
            dra = dt.Select
            For Each dr In dra
                If IsNumeric(dr("InitialSetpoint")) Then
                    Call ChangeSetpoint(dr("LoopID"), dr("InitialSetpoint"))
                End If
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.SendInitialSetpoints - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Requests an immediate log. DataLogThread sees the flag on its next pass, within about 2 s,
    ''' and logs every good row even if the interval has not elapsed.
    ''' </summary>
    Public Sub DoDataLog()
        mbEvLogRequest = True
    End Sub

    ''' <summary>
    ''' Tears down and rebuilds the logger in place. It waits up to 60 s for the release thread,
    ''' stops the program thread and then the datalog thread, disposes and clears every client,
    ''' rebuilds the status table and clients, and restarts both threads in construction order. Each
    ''' Join waits at most 5 s, and the thread reference is dropped either way.
    ''' </summary>
    Public Sub Rebuild() 'MUST BE CALLED AFTER CONFIG DLL REBUILD, THEN SendInitialSetpoints
        Dim cli As clsOPCClientConn

        If mtReleaseThread IsNot Nothing Then
            mtReleaseThread.Join(60000)
            mtReleaseThread = Nothing
        End If

        'Stop the program calculation thread
        Try
            ' The program thread is stopped first, so no evaluation runs while the clients and
            ' status table are being replaced.
            mbRunProgCalc = False
            If mtProgramThread IsNot Nothing Then
                mtProgramThread.Join(5000)
                mtProgramThread = Nothing
            End If
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.Rebuild stop prog thread - " & ex.ToString)
        End Try

        'Stop the datalog thread
        Try
            mbRunDataLog = False
            If mtDataLogThread IsNot Nothing Then
                mtDataLogThread.Join(5000)
                mtDataLogThread = Nothing
            End If

            'Shutdown connections to OPC severs
            For Each cli In moServers.Values
                cli.Dispose()
            Next
            ' Clearing the dictionary makes SetupOPCConnections create fresh clients for every
            ' server string instead of finding the disposed ones by key.
            moServers.Clear()

        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.Rebuild stop Dlog thread - " & ex.ToString)
        End Try

        'Rebuild the current status table incase it changed
        Call BuildCurrentStatusTable()

        'Build OPC Connections
        Call SetupOPCConnections()

        'Restart the datalog first, the overwrite calc
        Try
            mtDataLogThread = New Threading.Thread(AddressOf DataLogThread)
            mbRunDataLog = True
            mtDataLogThread.Start()
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.Rebuild start thread - " & ex.ToString)
        End Try

        Try
            mtProgramThread = New Threading.Thread(AddressOf ProgramCalculationThread)
            mbRunProgCalc = True
            mtProgramThread.Start()
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.Rebuild start Prog thread - " & ex.ToString)
        End Try

    End Sub

#Region "OPC Writes"

    ''' <summary>
    ''' Queues NewSPs(i) for LoopIDs(i) on every client, whichever server hosts the loop, and then
    ''' asks each client to write. NewSPs must have at least as many entries as LoopIDs; a shorter
    ''' array throws inside the first Try and returns False. Returns True only if every client's
    ''' WriteSetpoints succeeds, and also True when there are no clients at all.
    ''' </summary>
    Public Function ChangeSetpoint(ByVal LoopIDs() As Integer, ByVal NewSPs() As Single) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Try
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddSPChgRequest(LoopIDs(i), NewSPs(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeSetpoint add reqs - " & ex.ToString)
            Return False
        End Try

        ' A write is attempted on every client even after one fails, so the result is the AND of
        ' all the clients' results.
        Try
            For Each cli In moServers.Values
                If Not cli.WriteSetpoints Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeSetpoint WriteSPs - " & ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wraps one loop and one value in one-element arrays for the array overload; the other
    ''' single-loop Change* overloads follow the same pattern.
    ''' </summary>
    Public Function ChangeSetpoint(ByVal LoopID As Integer, ByVal NewSP As Single) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewSPs(0) As Single
        Dim i As Integer

        LoopIDs(0) = LoopID
        NewSPs(0) = NewSP

        Return ChangeSetpoint(LoopIDs, NewSPs)

    End Function

    ''' <summary>
    ''' Same two-phase queue-then-write as ChangeSetpoint, for proportional gains, through
    ''' AddPGainChgRequest and WritePGain.
    ''' </summary>
    Public Function ChangePGain(ByVal LoopIDs() As Integer, ByVal NewPG() As Single) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Try
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddPGainChgRequest(LoopIDs(i), NewPG(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangePGain add reqs - " & ex.ToString)
            Return False
        End Try

        Try
            For Each cli In moServers.Values
                If Not cli.WritePGain Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangePGain WriteIGains - " & ex.ToString)
            Return False
        End Try
    End Function

    Public Function ChangePGain(ByVal LoopID As Integer, ByVal NewPG As Single) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewPGs(0) As Single
        Dim i As Integer

        LoopIDs(0) = LoopID
        NewPGs(0) = NewPG

        Return ChangePGain(LoopIDs, NewPGs)

    End Function

    ''' <summary>
    ''' Integral gains use the same queue-then-write sequence, through AddIGainChgRequest and
    ''' WriteIGain.
    ''' </summary>
    Public Function ChangeIGain(ByVal LoopIDs() As Integer, ByVal NewIG() As Single) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Try
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddIGainChgRequest(LoopIDs(i), NewIG(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangePGain add reqs - " & ex.ToString)
            Return False
        End Try

        Try
            For Each cli In moServers.Values
                If Not cli.WriteIGain Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeIGain WriteIGains - " & ex.ToString)
            Return False
        End Try
    End Function

    Public Function ChangeIGain(ByVal LoopID As Integer, ByVal NewIG As Single) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewIGs(0) As Single
        Dim i As Integer

        LoopIDs(0) = LoopID
        NewIGs(0) = NewIG

        Return ChangeIGain(LoopIDs, NewIGs)

    End Function

    ''' <summary>
    ''' DGain values use the same sequence, through AddDGainChgRequest and WriteDGain, and return
    ''' the AND of all the clients' write results.
    ''' </summary>
    Public Function ChangeDGain(ByVal LoopIDs() As Integer, ByVal NewDG() As Single) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Try
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddDGainChgRequest(LoopIDs(i), NewDG(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangePGain add reqs - " & ex.ToString)
            Return False
        End Try

        Try
            For Each cli In moServers.Values
                If Not cli.WriteDGain Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeDGain WriteDGains - " & ex.ToString)
            Return False
        End Try
    End Function

    Public Function ChangeDGain(ByVal LoopID As Integer, ByVal NewDG As Single) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewDGs(0) As Single
        Dim i As Integer

        LoopIDs(0) = LoopID
        NewDGs(0) = NewDG

        Return ChangeDGain(LoopIDs, NewDGs)

    End Function

    ''' <summary>
    ''' DBGain values go through AddDBGainChgRequest and WriteDBGain, with the same AND of the
    ''' clients' write results.
    ''' </summary>
    Public Function ChangeDBGain(ByVal LoopIDs() As Integer, ByVal NewDBG() As Single) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Try
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddDBGainChgRequest(LoopIDs(i), NewDBG(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeDBGain add reqs - " & ex.ToString)
            Return False
        End Try

        Try
            For Each cli In moServers.Values
                If Not cli.WriteDBGain Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeDBGain WriteDBGains - " & ex.ToString)
            Return False
        End Try
    End Function

    Public Function ChangeDBGain(ByVal LoopID As Integer, ByVal NewDBG As Single) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewDBGs(0) As Single
        Dim i As Integer

        LoopIDs(0) = LoopID
        NewDBGs(0) = NewDBG

        Return ChangeDBGain(LoopIDs, NewDBGs)

    End Function

    ''' <summary>
    ''' Control-mode values pass through unchanged here; only the single-loop overload normalises
    ''' them to 0 or 1.
    ''' </summary>
    Public Function ChangeCntrlMode(ByVal LoopIDs() As Integer, ByVal NewCntrlModes() As Single) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Try
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddCntrlModeChgRequest(LoopIDs(i), NewCntrlModes(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeDBGain add reqs - " & ex.ToString)
            Return False
        End Try

        Try
            For Each cli In moServers.Values
                If Not cli.WriteCntrlMode Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeCntrlMode WriteCntrlModes - " & ex.ToString)
            Return False
        End Try
    End Function

    Public Function ChangeCntrlMode(ByVal LoopID As Integer, ByVal NewCntrlMode As Single) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewCntrlModes(0) As Single
        Dim i As Integer

        LoopIDs(0) = LoopID
        ' Any value at or below 0 becomes 0 and anything above 0 becomes 1; for example, 0.5 sends
        ' 1 and -2 sends 0.
        If NewCntrlMode <= 0 Then NewCntrlModes(0) = 0 Else NewCntrlModes(0) = 1

        Return ChangeCntrlMode(LoopIDs, NewCntrlModes)

    End Function

    ''' <summary>
    ''' Queues shutdown flags on every client, records them in the Loops table and then writes them
    ''' to the controllers. A database failure is only logged, so the controller write still
    ''' happens, and the return value reflects only the writes.
    ''' </summary>
    Public Function ChangeShutdown(ByVal LoopIDs() As Integer, ByVal NewSDs() As Boolean) As Boolean
        Dim cli As clsOPCClientConn
        Dim i As Integer
        Dim result As Boolean = True
        Dim dbaLp As ArrayList
        Dim SqlInf As SqlInformation
        Dim iLp As Integer
        Dim iLpIDs As Integer
        Dim dbrLp As Loops

        Try
            'Add the shutdown changes to the thread status lists
            For i = 0 To UBound(LoopIDs)
                For Each cli In moServers.Values
                    Call cli.AddSDChgRequest(LoopIDs(i), NewSDs(i))
                Next
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeShutdown add reqs - " & ex.ToString)
            Return False
        End Try

        dbaLp = New ArrayList
        Try
            'Connect to the database
            SqlInf = moDB.GetDb(dbaLp, False, msDBName, "Loops")

            'Alter the shutdown flag for the LoopIDs
            For iLp = 0 To dbaLp.Count - 1
                dbrLp = dbaLp.Item(iLp)
                For iLpIDs = 0 To UBound(LoopIDs)
                    If LoopIDs(iLpIDs) = dbrLp.LoopID Then dbrLp.LoopShutdown = NewSDs(iLpIDs)
                Next
                dbaLp.Item(iLp) = dbrLp
            Next

            'Save the database
            For Each dbrLp In dbaLp : SqlInf = moDB.UpdateDb(dbrLp, msDBName, "Loops") : Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeShutdown UpdateDB - " & ex.ToString)
        End Try

        'Write the shutdown flag to the controller(s)
        Try
            For Each cli In moServers.Values
                If Not cli.WriteShutdown Then result = False
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.ChangeShutdown WriteSDs - " & ex.ToString)
            Return False
        End Try
    End Function

    Public Function ChangeShutdown(ByVal LoopID As Integer, ByVal NewSD As Boolean) As Boolean
        Dim LoopIDs(0) As Integer
        Dim NewSDs(0) As Boolean
        Dim i As Integer

        LoopIDs(0) = LoopID
        NewSDs(0) = NewSD

        Return ChangeShutdown(LoopIDs, NewSDs)

    End Function

    ''' <summary>
    ''' Finds the equipment row by ID, then asks the client registered under its OPCServer string to
    ''' lock or unlock the controller by EquipmentName. Returns False when moDB is Nothing or no row
    ''' matches. When the server string has no client, the function ends without a Return and yields
    ''' the Boolean default, False.
    ''' </summary>
    Public Function LockController(ByVal EqID As Integer, ByVal Lock As Boolean) As Boolean
        Dim SQLInf As SqlInformation
        Dim OPCServ As String
        Dim drs() As DataRow
        Dim dtEq As DataTable
        Dim EqName As String

        If moDB Is Nothing Then Return False
        dtEq = New DataTable
        SQLInf = moDB.GetDb(dtEq, msDBName, "Equipment")
        drs = dtEq.Select("EquipmentID = '" & EqID & "'")
        If drs.Length > 0 Then
            OPCServ = drs(0)("OPCServer")
            EqName = drs(0)("EquipmentName")
            If moServers.ContainsKey(OPCServ) Then
                Return moServers.Item(OPCServ).LockController(EqName, Lock)
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Locks or unlocks each distinct equipment referenced by a loop with a positive EquipmentID
    ''' exactly once; the dictionary only records IDs already handled. Every equipment is tried even
    ''' after a failure, and the result is True only if all succeed.
    ''' </summary>
    Public Function LockAllControllers(ByVal Lock As Boolean) As Boolean
        Dim EqID As Integer
        Dim dr As DataRow
        Dim dt As DataTable
        Dim SQLInf As SqlInformation
        Dim result As Boolean = True
        Dim drs() As DataRow
        Dim dict As Dictionary(Of Integer, Integer)

        Try
            dict = New Dictionary(Of Integer, Integer)
            dt = New DataTable
            SQLInf = moDB.GetDb(False, dt, msDBName, "Loops")
            drs = dt.Select("EquipmentID IS NOT NULL And EquipmentID > '0'")
            For Each dr In drs
                EqID = dr("EquipmentID")
                If Not dict.ContainsKey(EqID) Then
                    dict.Add(EqID, EqID)
                    If Not LockController(EqID, Lock) Then result = False
                End If
            Next
            Return result
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.LockAllControllers - " & ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Datalog Functions"

    ''' <summary>
    ''' Replaces the status rows with one fresh row per loop, marked Bad with zero values and Mode
    ''' Off, under the mutex. Rows stay Bad until a PV arrives with quality 192 through an
    ''' UpdateLoopData callback, and DataLogThread skips Bad rows. So after a rebuild, nothing is
    ''' logged for a loop until its first good PV. Errors also raise a message box, which blocks the
    ''' caller until it is dismissed.
    ''' </summary>
    Private Sub BuildCurrentStatusTable()
        Dim drLp As DataRow
        Dim dtLp As DataTable
        Dim SqlInf As SqlInformation
        Dim drNew As DataRow
        Dim drLps() As DataRow

        Try
            dtLp = New DataTable
            SqlInf = moDB.GetDb(False, dtLp, msDBName, "Loops")
            If dtLp.Columns.Count > 16 Then
                mbHasNewColumns = True
            End If
            drLps = dtLp.Select
            ' The mutex is taken only after the database read, so callbacks and the datalog thread
            ' are held off just while the table is cleared and refilled.
            moCSMutex.WaitOne()
            moCurrStat.Clear()
            For Each drLp In drLps
                drNew = moCurrStat.NewRow
                drNew("LoopID") = drLp("LoopID")
                drNew("Quality") = "Bad"
                drNew("PV") = 0.0
                drNew("SP") = 0.0
                drNew("Output") = 0.0
                drNew("Units") = ""
                drNew("Mode") = "Off"
                drNew("Loop Name") = drLp("AliasName")
                moCurrStat.Rows.Add(drNew)
            Next
            moCSMutex.ReleaseMutex()
        Catch ex As Exception
            moCSMutex.ReleaseMutex()
            MsgBox(ex.ToString)
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.BuildCurrentStatusTable - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Registers each active loop with the client for its equipment's OPC server, creating a client
    ''' the first time a server string is seen. A loop is skipped when it is inactive, when its
    ''' EquipmentID is not a positive number, when the Equipment row is missing, or when that row's
    ''' OPCServer is empty. Each new client is followed by a 6 s pause before its groups are added.
    ''' </summary>
    Private Sub SetupOPCConnections() 'Call once per datalog instance
        Dim lp As Loops
        Dim SqlInf As SqlInformation
        Dim EqID As Integer
        Dim dr() As DataRow
        Dim dt As DataTable
        Dim aLp As ArrayList = Nothing
        Dim cli As clsOPCClientConn
        Dim srv As String
        Dim Server As String
        Dim Progid As String
        Dim iOid As Integer

        Try

            dt = New DataTable

            SqlInf = moDB.GetDb(aLp, msDBName, "Loops")
            SqlInf = moDB.GetDb(dt, msDBName, "Equipment")

            'Build the item names that will be used to connect to the OPC Tags
            For Each lp In aLp
                If Not lp.InActive And IsNumeric(lp.EquipmentID) Then
                    EqID = lp.EquipmentID
                    If EqID > 0 Then
                        dr = dt.Select("EquipmentID = '" & EqID & "'")
                        If dr.Length > 0 Then
                            srv = dr(0)("OPCServer")
                            If srv = "" Then Continue For
                            If moServers.ContainsKey(srv) Then
                                cli = moServers.Item(srv)
                            Else
                                ' A server string of the form host\ProgID is split at the first
                                ' backslash; for example, HOSTA\Srv.1 gives host HOSTA and ProgID
                                ' Srv.1. With no backslash, or one in the first position, the
                                ' whole string is used as the ProgID on LOCAL.
                                iOid = InStr(srv, "\")
                                If iOid > 1 Then
                                    Server = Left(srv, iOid - 1)
                                    Progid = Right(srv, Len(srv) - iOid)
                                Else
                                    Server = ""
                                End If
                                If Server = "" Then
                                    cli = New clsOPCClientConn("LOCAL", srv, msDBName, Me)
                                Else
                                    cli = New clsOPCClientConn(Server, Progid, msDBName, Me)
                                End If
                                moServers.Add(srv, cli)
                                System.Threading.Thread.Sleep(6000)
                            End If

                            ' The equipment's controller group is added once for each loop it
                            ' hosts, so the same name can be passed several times.
                            cli.AddControllerGroup(dr(0)("EquipmentName"))
                            ' The test reads characters 5 to 11 of the full OPCServer string, host
                            ' prefix included. Matching servers get all 13 tags per loop and
                            ' others the first 5, the same counts decoded by UpdateLoopData and
                            ' UpdateLoopDataQUAVOVEX.
                            If UCase(Mid(srv, 5, 7)) = "R320TCP" Then
                                'Add the Loop to the Controller (EquipmentName) group
                                cli.AddLoopToServerGroup( _
                                    lp.LoopID, _
                                    lp.OPCServerTagPV, _
                                    lp.OPCServerTagSP, _
                                    lp.OPCServerTagOUT, _
                                    lp.OPCServerTagMODE, _
                                    lp.OPCServerTagUNITS, _
                                    lp.OPCServerTagControlMode, _
                                    lp.OPCServerTagTotalizer, _
                                    lp.OPCServerTagDeadBand, _
                                    lp.OPCServerTagProp, _
                                    lp.OPCServerTagIntegral, _
                                    lp.OPCServerTagDerivative, _
                                    lp.OPCServerTagSPL, _
                                    lp.OPCServerTagSPH)
                            Else
                                cli.AddLoopToServerGroup( _
                                    lp.LoopID, _
                                    lp.OPCServerTagPV, _
                                    lp.OPCServerTagSP, _
                                    lp.OPCServerTagOUT, _
                                    lp.OPCServerTagMODE, _
                                    lp.OPCServerTagUNITS)
                            End If
                            ' Shutdown items are named EquipmentName.LoopName. They are added only
                            ' when the server string starts with the nine-character prefix tested
                            ' below and cli.Item is true for the equipment. A successful add marks
                            ' the loop LoopShutdownable and saves it to the Loops table.
                            Dim srvName As String = dr(0)("EquipmentName") & "." & lp.LoopName
                            If UCase(Left(srv, 9)) = "QUAVOVEX." And cli.Item(dr(0)("EquipmentName")) Then
                                'Add the Loop Shutdown Item name
                                If cli.AddLoopSDItem(lp.LoopID, srvName) Then
                                    lp.LoopShutdownable = True
                                    SqlInf = moDB.UpdateDb(lp, msDBName, "Loops")
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.SetupOPCConnections - " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on its own thread, started by the VB element on a script error, so the modal box blocks
    ''' only that thread and not the calculation. While a box is open, MsgFlag makes further calls
    ''' return at once.
    ''' </summary>
    Private Sub ShowMsgBox(ByVal Message As String)
        If MsgFlag Then Exit Sub
        MsgFlag = True
        MsgBox(Message, MsgBoxStyle.OkOnly, "MellaVia Script Processor")
        MsgFlag = False
    End Sub

    ''' <summary>
    ''' Evaluates the element wired to ProgObj.Input1 and stores the result on ProgObj: a Single, or
    ''' Nothing when a required input had no value. It also stores the error text gathered during
    ''' this evaluation.
    ''' </summary>
    Private Sub EvalProgElement(ByVal ProgObj As Program)
        Dim objVal As Object
        msEvalErrMsg = ""

        objVal = EvaluateProgramElement(ProgObj.Input1)

        If objVal Is Nothing Then
            ProgObj.Value = Nothing
        Else
            ProgObj.Value = CSng(objVal)
        End If
        ProgObj.ErrorText = msEvalErrMsg
    End Sub

    ''' <summary>
    ''' Recursively evaluates the element whose RecordID is InID, fetching its inputs by RecordID
    ''' from moProgArr; InID 0 marks an unconnected input. Nothing means "no value" and propagates:
    ''' most operators return Nothing as soon as a required input is Nothing. Each lookup scans
    ''' moProgArr linearly, and there is no visited set, so the element graph must be acyclic. An
    ''' unknown Element name falls out of the Select and, if no other record matches, returns
    ''' Nothing.
    ''' </summary>
    Private Function EvaluateProgramElement(ByVal InID As Integer) As Object
        Dim ProgObj As Program
        Dim LNum As Integer
        Dim Inp1 As Object
        Dim Inp2 As Object
        Dim Inp3 As Object
        Dim SDouble As Single
        Dim DDouble As Double
        Dim DVal As Double
        Dim ODouble As Object
        Dim ProgID As Integer
        Dim arrInputs() As Single
        Dim arrOutputs() As Single
        Dim DataArr() As Object
        Dim dPV() As Single
        Dim dSP() As Single
        Dim dOU() As Single
        Dim dStat() As Single
        Dim dGbl() As Single
        Dim KeyColl As Dictionary(Of Integer, String).KeyCollection.Enumerator
        Dim sArr() As String
        Dim sScript As String
        Dim rArr() As Single
        Dim rPin() As Single
        Dim Key As Integer
        Dim i As Integer
        Dim msMessage As String
        ' Large finite bounds, plus and minus 1e15, returned where a result would be infinite or
        ' undefined, such as division by zero, Exp above 35 or the log of a non-positive number.
        Dim FA As Single = 1000000000000000.0!
        Dim FB As Single = -1000000000000000.0!
        Dim VBEng As clsScriptEng
        Dim Fval As Single
        Dim Tid As Threading.Thread
        Dim ex As Exception

        Dim FuncD As Double
        Dim ObjVal As Object
        Dim ObjRes As Object

        Dim Fix As System.Globalization.CultureInfo
        ' Program parameters are parsed with en-US rules, so a '.' decimal point works whatever
        ' the machine's culture.
        Fix = New System.Globalization.CultureInfo("en-us")

        If InID = 0 Then Return Nothing
        For LNum = 0 To moProgArr.Count - 1
            ProgObj = moProgArr.Item(LNum)
            If ProgObj.RecordID = InID Then
                Select Case ProgObj.Element
                    ' Link passes its wired input through unchanged.
                    Case Is = "Link"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Return Inp1
                    Case Is = "Input"
                        ' Input reads a loop value or a constant directly, through GetInputValue,
                        ' without a wired element.
                        Return GetInputValue(ProgObj.LoopID1, ProgObj.Param1)
                    Case Is = "Add"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        ' The operands are Objects, so the operators are late-bound on whatever
                        ' numeric types the inputs carry.
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        Return Inp1 + Inp2
                    Case Is = "Sub"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        Return Inp1 - Inp2
                    Case Is = "Mult"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        Return Inp1 * Inp2
                    Case Is = "Div"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        ' Division by zero returns a value instead of raising: 0/0 gives 0, a
                        ' positive numerator gives 1e15 and a negative one gives -1e15, so -3/0
                        ' returns -1e15.
                        If Inp2 = 0 Then If Inp1 = 0 Then Return 0 Else If Inp1 > 0 Then Return FA Else Return FB
                        Return Inp1 / Inp2
                    Case Is = "Abs"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return Nothing
                        Return Math.Abs(Inp1)
                    Case Is = "Exp"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return Nothing
                        ' Inputs above 35 return 1e15 directly; e^35 is about 1.6e15, so results
                        ' stay near that bound.
                        If Inp1 > 35.0 Then Return FA
                        Return Math.Exp(Inp1)
                    Case Is = "Inv"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return Nothing
                        ' Inv of 0 returns +1e15 whatever the sign of the upstream value.
                        If Inp1 = 0 Then Return FA
                        Return 1.0 / Inp1
                    Case Is = "Sqrt"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return Nothing
                        ' Negative inputs give 0 instead of NaN.
                        If Inp1 < 0 Then Return 0.0
                        Return Math.Sqrt(Inp1)
                    Case Is = "Log"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return Nothing
                        ' Zero and negative inputs give -1e15; any other input gives its natural
                        ' logarithm.
                        If Inp1 <= 0.0 Then Return FB
                        Return Math.Log(Inp1)
                    ' Logic elements treat any nonzero value as true and return 1.0 or 0.0.
                    Case Is = "And"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        If Inp1 <> 0 And Inp2 <> 0 Then Return 1.0 Else Return 0.0
                    Case Is = "Or"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        If Inp1 <> 0 Or Inp2 <> 0 Then Return 1.0 Else Return 0.0
                    Case Is = "Xor"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Or Inp2 Is Nothing Then Return Nothing
                        ' Xor is 1.0 only when exactly one input is nonzero; for example, (2, 0)
                        ' gives 1 and (2, 5) gives 0.
                        If Inp1 <> 0 And Inp2 <> 0 Then Return 0.0 _
                        Else If Inp1 = 0.0 And Inp2 = 0.0 Then Return 0.0 _
                        Else Return 1.0
                    Case Is = "Not"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return Nothing
                        If Inp1 <> 0 Then Return 0.0 Else Return 1.0
                    ' If compares two direct inputs from GetInputValue, not wired elements, using
                    ' the operator held in ProgramText. Any operator other than >, >=, < or <=
                    ' yields Nothing.
                    Case Is = "If"
                        Inp1 = GetInputValue(ProgObj.LoopID1, ProgObj.Param1)
                        Inp2 = GetInputValue(ProgObj.LoopID2, ProgObj.Param2)
                        If ProgObj.ProgramText = ">" Then
                            If Inp1 > Inp2 Then Return 1.0 Else Return 0.0
                        ElseIf ProgObj.ProgramText = ">=" Then
                            If Inp1 >= Inp2 Then Return 1.0 Else Return 0.0
                        ElseIf ProgObj.ProgramText = "<" Then
                            If Inp1 < Inp2 Then Return 1.0 Else Return 0.0
                        ElseIf ProgObj.ProgramText = "<=" Then
                            If Inp1 <= Inp2 Then Return 1.0 Else Return 0.0
                        Else
                            Return Nothing
                        End If
                    ' Set chooses between two direct inputs: the first when the wired Input1 is
                    ' nonzero, otherwise the second.
                    Case Is = "Set"
                        Inp1 = GetInputValue(ProgObj.LoopID1, ProgObj.Param1)
                        Inp2 = GetInputValue(ProgObj.LoopID2, ProgObj.Param2)
                        Inp3 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp3 Is Nothing Then Return Nothing
                        If Inp3 <> 0 Then Return Inp1 Else Return Inp2
                    ' Limit clamps the wired input between Param1 as the upper bound and Param2 as
                    ' the lower bound. For example, Param1 100 and Param2 0 map 120 to 100 and -5
                    ' to 0. A non-numeric bound gives Nothing.
                    Case Is = "Limit"
                        If Not IsNumericUS(ProgObj.Param1) Then Return Nothing
                        Inp1 = Convert.ToSingle(ProgObj.Param1, Fix)
                        If Not IsNumericUS(ProgObj.Param2) Then Return Nothing
                        Inp2 = Convert.ToSingle(ProgObj.Param2, Fix)
                        Inp3 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp3 Is Nothing Then Return Nothing
                        If Inp3 > Inp1 Then Return Inp1
                        If Inp3 < Inp2 Then Return Inp2
                        Return Inp3
                    ' Total integrates: each evaluation adds (Param1 / 6) * Input1 to static 1 and
                    ' returns the running sum, so Param1 3 and Input1 4 add 2 per evaluation. A
                    ' nonzero Input2 resets the sum to 0 and returns 0 instead of accumulating.
                    Case Is = "Total"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        Inp2 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Then Return Nothing
                        If Not IsNumericUS(ProgObj.Param1) Then Return Nothing
                        Inp3 = Convert.ToSingle(ProgObj.Param1, Fix)
                        If Not Inp2 Is Nothing Then
                            If Inp2 <> 0 Then _
                                SetStaticVar(ProgObj.RecordID, 1, 0.0!) : Return 0.0
                        End If
                        Inp3 = (Inp3 / 6) * Inp1
                        Inp3 += GetStaticVar(ProgObj.RecordID, 1)
                        SetStaticVar(ProgObj.RecordID, 1, Inp3)
                        Return Inp3
                    ' PWM outputs 1 for the first Param2 × 60 of every Param1 × 60 window,
                    ' measured on EFT × 3600 and rounded to whole units. For example, Param1 10
                    ' and Param2 3 give a 600 window with 180 on; EFT 0.1 gives 360 mod 600 = 360,
                    ' which is not below 180, so the result is 0.
                    Case Is = "PWM"
                        If Not IsNumericUS(ProgObj.Param1) Then Return Nothing
                        Inp1 = CInt(Convert.ToSingle(ProgObj.Param1, Fix) * 60.0!)
                        If Not IsNumericUS(ProgObj.Param2) Then Return Nothing
                        Inp2 = CInt(Convert.ToSingle(ProgObj.Param2, Fix) * 60.0!)
                        Inp3 = CLng(mfSnapEFT * 3600) Mod Inp1
                        If Inp3 < Inp2 Then Return 1.0 Else Return 0.0
                    ' TimePro plays the time profile in ProgramText. With no wired input it uses
                    ' EFT directly. Otherwise, the EFT at which the input first went positive is
                    ' latched in static 1, and the profile runs on EFT minus that latch. Until the
                    ' input first goes positive, the result is Nothing.
                    Case Is = "TimePro"
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then Return TimeProValue(ProgObj.ProgramText, mfSnapEFT)
                        If GetStaticVar(ProgObj.RecordID, 1) > 0 Then Return TimeProValue(ProgObj.ProgramText, mfSnapEFT - GetStaticVar(ProgObj.RecordID, 1))
                        If Inp1 > 0 Then
                            SetStaticVar(ProgObj.RecordID, 1, mfSnapEFT)
                            Return TimeProValue(ProgObj.ProgramText, mfSnapEFT - GetStaticVar(ProgObj.RecordID, 1))
                        End If
                        Return Nothing
                    ' VB runs a compiled script. The data array holds, in order: the four wired
                    ' inputs (Nothing becomes 0) plus EFT; the loop names, PVs, SPs and outputs in
                    ' moSnapNames key order; this element's 16 statics; the 16 globals; and the
                    ' database name.
                    Case Is = "VB"
                        ReDim DataArr(7)
                        ReDim arrInputs(4)
                        ReDim dStat(15)
                        ReDim dGbl(15)
                        'Setup the inputs
                        Inp1 = EvaluateProgramElement(ProgObj.Input1)
                        If Inp1 Is Nothing Then arrInputs(0) = 0.0! Else arrInputs(0) = Convert.ToSingle(Inp1, Fix)
                        Inp1 = EvaluateProgramElement(ProgObj.Input2)
                        If Inp1 Is Nothing Then arrInputs(1) = 0.0! Else arrInputs(1) = Convert.ToSingle(Inp1, Fix)
                        Inp1 = EvaluateProgramElement(ProgObj.Input3)
                        If Inp1 Is Nothing Then arrInputs(2) = 0.0! Else arrInputs(2) = Convert.ToSingle(Inp1, Fix)
                        Inp1 = EvaluateProgramElement(ProgObj.Input4)
                        If Inp1 Is Nothing Then arrInputs(3) = 0.0! Else arrInputs(3) = Convert.ToSingle(Inp1, Fix)
                        arrInputs(4) = mfSnapEFT
                        ReDim dPV(moSnapNames.Count - 1)
                        ReDim dSP(moSnapNames.Count - 1)
                        ReDim dOU(moSnapNames.Count - 1)
                        'Setup the Loop Vars for the math library; Name, PV, SP
                        ReDim sArr(moSnapNames.Count - 1)
                        i = 0
                        For Each Key In moSnapNames.Keys
                            sArr(i) = moSnapNames.Item(Key) 'Name
                            If moSnapPV.ContainsKey(Key) Then dPV(i) = moSnapPV.Item(Key) Else dPV(i) = 0.0! 'Name, PV
                            If moSnapSP.ContainsKey(Key) Then dSP(i) = moSnapSP.Item(Key) Else dSP(i) = 0.0! 'Name, PV, SP
                            If moSnapOU.ContainsKey(Key) Then dOU(i) = moSnapOU.Item(Key) Else dOU(i) = 0.0! 'Name, PV, SP, OU
                            i += 1
                        Next

                        'Setup the Static Vars
                        For i = 0 To 15
                            dStat(i) = GetStaticVar(ProgObj.RecordID, i + 1)
                            dGbl(i) = GetGlobalVar(i + 1)
                        Next
                        DataArr(0) = arrInputs
                        DataArr(1) = sArr
                        DataArr(2) = dPV
                        DataArr(3) = dSP
                        DataArr(4) = dOU
                        DataArr(5) = dStat
                        DataArr(6) = dGbl
                        DataArr(7) = msDBName
                        'Execute the VBScript
                        VBEng = New clsScriptEng
                        VBEng.ErrorLogger = moErrLog
                        VBEng.ScriptCode = ProgObj.ProgramText
                        If Not moScripts.ContainsKey(InID) Then 'Need to save the script and create the assembly
                            moScripts.Add(InID, ProgObj.ProgramText)
                            moAssemblies.Add(InID, VBEng.CompileToAssembly)
                        End If
                        If moScripts.Item(InID) <> ProgObj.ProgramText Then
                            moScripts.Item(InID) = ProgObj.ProgramText
                            moAssemblies.Item(InID) = VBEng.CompileToAssembly
                        End If
                        If (moAssemblies.ContainsKey(InID)) Then
                            If (moAssemblies.Item(InID) IsNot Nothing) Then
                                ObjRes = VBEng.ExecuteAssembly(moAssemblies.Item(InID), DataArr)
                            Else
                                ObjRes = Nothing
                            End If
                        Else
                            ObjRes = Nothing
                        End If
                        VBEng.Dispose()
                        VBEng = Nothing

                        ' The result array carries the return value in slot 0 and the updated
                        ' statics and globals in slots 1 and 2. When slot 0 is Nothing and slot 1
                        ' reads Script Error, slot 2 holds the message instead.
                        If Not ObjRes Is Nothing Then
                            If ObjRes(0) Is Nothing Then
                                If ObjRes(1) = "Script Error" Then
                                    ' The message box runs on its own thread so the calculation
                                    ' continues; the same text is stored for EvalProgElement.
                                    Tid = New Threading.Thread(AddressOf ShowMsgBox)
                                    Tid.Start("Script Error: " & ObjRes(2))
                                    msEvalErrMsg = "Script Error: " & ObjRes(2)
                                    Return Nothing
                                End If
                            End If
                            dStat = ObjRes(1)
                            dGbl = ObjRes(2)
                            ' Statics and globals written by the script are cleaned before saving,
                            ' NaN to 0 and infinities to plus or minus 1e15. Each Set call updates
                            ' the database, so this loop issues up to 32 updates per evaluation.
                            For i = 0 To 15
                                If Single.IsNaN(dStat(i)) Then
                                    SetStaticVar(ProgObj.RecordID, i + 1, 0.0!)
                                ElseIf Single.IsPositiveInfinity(dStat(i)) Then
                                    SetStaticVar(ProgObj.RecordID, i + 1, FA)
                                ElseIf Single.IsNegativeInfinity(dStat(i)) Then
                                    SetStaticVar(ProgObj.RecordID, i + 1, FB)
                                Else
                                    SetStaticVar(ProgObj.RecordID, i + 1, dStat(i))
                                End If
                                If Single.IsNaN(dGbl(i)) Then
                                    SetGlobalVar(i + 1, 0.0!)
                                ElseIf Single.IsPositiveInfinity(dGbl(i)) Then
                                    SetGlobalVar(i + 1, FA)
                                ElseIf Single.IsNegativeInfinity(dGbl(i)) Then
                                    SetGlobalVar(i + 1, FB)
                                Else
                                    SetGlobalVar(i + 1, dGbl(i))
                                End If
                            Next

                            ' A return value that cannot convert to Single yields 0; otherwise the
                            ' same NaN and infinity mapping applies.
                            Try
                                Fval = ObjRes(0)
                            Catch ex
                                Return 0.0
                            End Try
                            If Single.IsNaN(Fval) Then
                                Return 0.0
                            ElseIf Single.IsPositiveInfinity(Fval) Then
                                Return FA
                            ElseIf Single.IsNegativeInfinity(Fval) Then
                                Return FB
                            Else
                                Return Fval
                            End If
                        Else
                            Return Nothing
                        End If
                End Select
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Resolves a direct input. With no loop, Param is a constant: EFT returns the snapshot EFT, an
    ''' en-US number such as 2.5 returns itself, and anything else gives Nothing. With a loop, Param
    ''' picks PV, SP, PGain, IGain, Mode or Output from the matching snapshot; an unknown name, or a
    ''' loop absent from that snapshot, gives Nothing.
    ''' </summary>
    Private Function GetInputValue(ByVal LpID As Decimal?, ByVal Param As String) As Object
        Dim Fix As System.Globalization.CultureInfo
        Fix = New System.Globalization.CultureInfo("en-us")
        If LpID Is Nothing Then
            If Param = "EFT" Then Return mfSnapEFT
            If IsNumericUS(Param) Then Return Convert.ToSingle(Param, Fix)
            Return Nothing
        End If
        If Param = "PV" Then
            If moSnapPV.ContainsKey(LpID) Then Return moSnapPV.Item(LpID) Else Return Nothing
        ElseIf Param = "SP" Then
            If moSnapSP.ContainsKey(LpID) Then Return moSnapSP.Item(LpID) Else Return Nothing
        ElseIf Param = "PGain" Then
            If moSnapPGain.ContainsKey(LpID) Then Return moSnapPGain.Item(LpID) Else Return Nothing
        ElseIf Param = "IGain" Then
            If moSnapIGain.ContainsKey(LpID) Then Return moSnapIGain.Item(LpID) Else Return Nothing
        ElseIf Param = "Mode" Then
            If moSnapMode.ContainsKey(LpID) Then Return moSnapMode.Item(LpID) Else Return Nothing
        ElseIf Param = "Output" Then
            If moSnapOU.ContainsKey(LpID) Then Return moSnapOU.Item(LpID) Else Return Nothing
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the value at time Tm in profile text that starts with TimeProfile and a tab. The
    ''' entries that follow are time, tab, value, tab and mode, each ended by two characters, the
    ''' last a line feed, which are cut off with the mode. Points are read in order until one lies
    ''' later than Tm, and that point's mode decides the result: Step returns the previous value,
    ''' and any other mode interpolates linearly. Before the first point the result is Nothing;
    ''' after the last point it is the last value.
    ''' </summary>
    Private Function TimeProValue(ByVal ProgTxt As String, ByVal Tm As Single) As Object
        Dim MyTm As Single
        Dim sTm As String = ""
        Dim sVal As String = ""
        Dim sPoints As String
        Dim iTabPos As Integer
        Dim MyVal As Object = Nothing
        Dim PrevVal As Object = Nothing
        Dim Fix As System.Globalization.CultureInfo
        Dim sMode As String

        Fix = New System.Globalization.CultureInfo("en-us")

        sPoints = ProgTxt
        iTabPos = InStr(sPoints, "TimeProfile" & vbTab)
        If iTabPos > 0 Then
            ' Drops the first 12 characters, the length of TimeProfile plus its tab, so the marker
            ' is expected at the very start of the text.
            sPoints = Right(sPoints, Len(sPoints) - 12)
            iTabPos = InStr(sPoints, vbTab)
            Do While iTabPos > 1
                sTm = Left(sPoints, iTabPos - 1)
                sPoints = Right(sPoints, Len(sPoints) - iTabPos)
                iTabPos = InStr(sPoints, vbTab)
                If iTabPos > 1 Then
                    sVal = Left(sPoints, iTabPos - 1)
                    sPoints = Right(sPoints, Len(sPoints) - iTabPos)
                    iTabPos = InStr(sPoints, vbLf)
                    If iTabPos > 2 Then
                        sMode = Left(sPoints, iTabPos - 2)
                        If IsNumericUS(sTm) And IsNumericUS(sVal) Then
                            MyTm = Convert.ToSingle(sTm, Fix)

                            ' MyVal holds the previous point's time and PrevVal its value.
                            ' Example: points (0, 10) and (2, 30), the second with a non-Step
                            ' mode, and Tm 0.5 give 10 + (30 - 10) * (0.5 - 0) / (2 - 0) = 15.
                            If MyTm > Tm Then
                                If MyVal Is Nothing Then Return Nothing
                                If sMode = "Step" Then Return PrevVal
                                Return PrevVal + ((Convert.ToSingle(sVal, Fix) - PrevVal) * (Tm - MyVal) / (MyTm - MyVal))
                            End If
                            MyVal = Convert.ToSingle(sTm, Fix)
                            PrevVal = Convert.ToSingle(sVal, Fix)
                        End If
                        sPoints = Right(sPoints, Len(sPoints) - iTabPos)
                        iTabPos = InStr(sPoints, vbTab)
                    End If
                End If
            Loop
            ' Reached when no point lies after Tm, so the last parsed value, the profile's final
            ' value, is returned.
            If IsNumericUS(sVal) And IsNumericUS(sTm) Then
                Return Convert.ToSingle(sVal, Fix)
            End If
        End If
        Return Nothing
    End Function

#End Region

#Region "Global Variables"

    ''' <summary>
    ''' Returns global 1 to 16 from the first GlobalVariables record; an empty list or an index
    ''' outside 1 to 16 gives 0.
    ''' </summary>
    Private Function GetGlobalVar(ByVal Index As Integer) As Single
        Dim dbg As DbSetup.GlobalVariables

        If arrGlobals.Count < 1 Then Return 0.0!
        dbg = arrGlobals(0)
        Select Case Index
            Case 1
                Return dbg.Global1
            Case 2
                Return dbg.Global2
            Case 3
                Return dbg.Global3
            Case 4
                Return dbg.Global4
            Case 5
                Return dbg.Global5
            Case 6
                Return dbg.Global6
            Case 7
                Return dbg.Global7
            Case 8
                Return dbg.Global8
            Case 9
                Return dbg.Global9
            Case 10
                Return dbg.Global10
            Case 11
                Return dbg.Global11
            Case 12
                Return dbg.Global12
            Case 13
                Return dbg.Global13
            Case 14
                Return dbg.Global14
            Case 15
                Return dbg.Global15
            Case 16
                Return dbg.Global16
        End Select
        Return 0.0!
    End Function

    ''' <summary>
    ''' Updates one global on the first record and saves that record at once. An index outside 1 to
    ''' 16, or an empty list, returns without a database write.
    ''' </summary>
    Private Sub SetGlobalVar(ByVal Index As Integer, ByVal NewVal As Single)
        Dim dbg As DbSetup.GlobalVariables

        If arrGlobals.Count < 1 Then Return
        If Index < 1 Or Index > 16 Then Return
        dbg = arrGlobals(0)
        Select Case Index
            Case 1
                dbg.Global1 = NewVal
            Case 2
                dbg.Global2 = NewVal
            Case 3
                dbg.Global3 = NewVal
            Case 4
                dbg.Global4 = NewVal
            Case 5
                dbg.Global5 = NewVal
            Case 6
                dbg.Global6 = NewVal
            Case 7
                dbg.Global7 = NewVal
            Case 8
                dbg.Global8 = NewVal
            Case 9
                dbg.Global9 = NewVal
            Case 10
                dbg.Global10 = NewVal
            Case 11
                dbg.Global11 = NewVal
            Case 12
                dbg.Global12 = NewVal
            Case 13
                dbg.Global13 = NewVal
            Case 14
                dbg.Global14 = NewVal
            Case 15
                dbg.Global15 = NewVal
            Case 16
                dbg.Global16 = NewVal
        End Select
        moDB.UpdateDb(dbg, msDBName, "GlobalVariables")
    End Sub

#End Region

#Region "Static Variables"

    ''' <summary>
    ''' Finds the position of ElementID's record in arrStatics, creating the record when it is
    ''' absent. In that case a zeroed record is added to the database and the whole list is reloaded
    ''' and searched from the end. Returns -1 only if the reloaded list still lacks the record,
    ''' which the callers treat as "no value". An element's first access therefore costs one insert
    ''' and one full reload.
    ''' </summary>
    Private Function GetStaticsRowIndex(ByVal ElementID As Integer) As Integer
        Dim Ind As Integer = -1
        Dim SqlInf As SqlInformation
        Dim EleObj As StaticVariables
        Dim i As Integer

        If arrStatics.Count > 0 Then
            For i = 0 To arrStatics.Count - 1
                EleObj = arrStatics(i)
                If EleObj.ElementID = ElementID Then
                    Ind = i
                    Exit For
                End If
            Next
        End If

        If Ind >= 0 Then Return Ind

        'ElementID was not found in table.. Creating new entry
        EleObj = New StaticVariables
        EleObj.ElementID = ElementID
        EleObj.Static1 = 0.0!
        EleObj.Static2 = 0.0!
        EleObj.Static3 = 0.0!
        EleObj.Static4 = 0.0!
        EleObj.Static5 = 0.0!
        EleObj.Static6 = 0.0!
        EleObj.Static7 = 0.0!
        EleObj.Static8 = 0.0!
        EleObj.Static9 = 0.0!
        EleObj.Static10 = 0.0!
        EleObj.Static11 = 0.0!
        EleObj.Static12 = 0.0!
        EleObj.Static13 = 0.0!
        EleObj.Static14 = 0.0!
        EleObj.Static15 = 0.0!
        EleObj.Static16 = 0.0!
        SqlInf = moDB.AddDb(EleObj, msDBName, "StaticVariables")
        SqlInf = moDB.GetDb(arrStatics, msDBName, "StaticVariables")

        'Find the new entry
        For i = arrStatics.Count() - 1 To 0 Step -1
            EleObj = arrStatics(i)
            If EleObj.ElementID = ElementID Then
                Ind = i
                Exit For
            End If
        Next
        Return Ind
    End Function

    ''' <summary>
    ''' Returns static 1 to 16 for an element; ElementID and Index are Objects converted late, and
    ''' any other index gives 0. Even a read creates the element's record on first use.
    ''' </summary>
    Private Function GetStaticVar(ByVal ElementID As Object, ByVal Index As Object) As Single
        Dim Ind As Integer
        Dim EleObj As StaticVariables

        Ind = GetStaticsRowIndex(ElementID)
        If Ind < 0 Then Return 0.0!
        EleObj = arrStatics(Ind)
        Select Case Index
            Case 1
                Return EleObj.Static1
            Case 2
                Return EleObj.Static2
            Case 3
                Return EleObj.Static3
            Case 4
                Return EleObj.Static4
            Case 5
                Return EleObj.Static5
            Case 6
                Return EleObj.Static6
            Case 7
                Return EleObj.Static7
            Case 8
                Return EleObj.Static8
            Case 9
                Return EleObj.Static9
            Case 10
                Return EleObj.Static10
            Case 11
                Return EleObj.Static11
            Case 12
                Return EleObj.Static12
            Case 13
                Return EleObj.Static13
            Case 14
                Return EleObj.Static14
            Case 15
                Return EleObj.Static15
            Case 16
                Return EleObj.Static16
        End Select
        Return 0.0!
    End Function

    ''' <summary>
    ''' Stores one static and saves that record at once. An out-of-range index returns before the
    ''' record is looked up or created.
    ''' </summary>
    Private Sub SetStaticVar(ByVal ElementID As Integer, ByVal Index As Integer, ByVal NewVal As Single)
        Dim Ind As Integer
        Dim EleObj As StaticVariables

        If Index < 1 Or Index > 16 Then Return
        Ind = GetStaticsRowIndex(ElementID)
        If Ind < 0 Then Exit Sub
        EleObj = arrStatics(Ind)
        Select Case Index
            Case 1
                EleObj.Static1 = NewVal
            Case 2
                EleObj.Static2 = NewVal
            Case 3
                EleObj.Static3 = NewVal
            Case 4
                EleObj.Static4 = NewVal
            Case 5
                EleObj.Static5 = NewVal
            Case 6
                EleObj.Static6 = NewVal
            Case 7
                EleObj.Static7 = NewVal
            Case 8
                EleObj.Static8 = NewVal
            Case 9
                EleObj.Static9 = NewVal
            Case 10
                EleObj.Static10 = NewVal
            Case 11
                EleObj.Static11 = NewVal
            Case 12
                EleObj.Static12 = NewVal
            Case 13
                EleObj.Static13 = NewVal
            Case 14
                EleObj.Static14 = NewVal
            Case 15
                EleObj.Static15 = NewVal
            Case 16
                EleObj.Static16 = NewVal
        End Select
        moDB.UpdateDb(EleObj, msDBName, "StaticVariables")
    End Sub

#End Region

#Region "MellaVia Interface Callbacks"

    ''' <summary>
    ''' Applies one tag update into the matching status row under the mutex. Client handles are
    ''' decoded as 100 + 13 × LoopID + tag index; for example, handle 193 gives (193 - 100) \ 13 = 7
    ''' and remainder 2, so loop 7's Output. A handle whose loop has no status row is ignored.
    ''' </summary>
    Friend Sub UpdateLoopData(ByVal ClientHandle As Integer, ByVal Value As Object, ByVal Quality As Short, ByVal TimeStamp As Date)
        Dim LoopID As Integer
        Dim LpVar As Integer
        Dim dr() As DataRow

        If moCSMutex Is Nothing Then Exit Sub
        If moCurrStat Is Nothing Then Exit Sub

        LoopID = (ClientHandle - 100) \ 13
        LpVar = (ClientHandle - 100) Mod 13

        Try
            moCSMutex.WaitOne()
            dr = moCurrStat.Select("LoopID = '" & LoopID & "'")
            If dr.Length > 0 Then
                dr(0).BeginEdit()
                ' Only quality 192 updates values. PV also sets Time Stamp in local time and marks
                ' the row Good. A PV update with any other quality marks the row Bad, while other
                ' tags with other qualities change nothing.
                If Quality = 192 Then
                    Select Case LpVar
                        Case 0
                            ' A non-numeric PV, SP or output value jumps to EndEdit, so the row
                            ' edit is still closed and the old value is kept.
                            If Not IsNumeric(Value) Then GoTo EndEdit
                            dr(0)("PV") = ConvertObjToSingle(Value)
                            dr(0)("Time Stamp") = TimeStamp.ToLocalTime
                            dr(0)("Quality") = "Good"
                        Case 1
                            If Not IsNumeric(Value) Then GoTo EndEdit
                            dr(0)("SP") = ConvertObjToSingle(Value)
                        Case 2
                            If Not IsNumeric(Value) Then GoTo EndEdit
                            dr(0)("Output") = ConvertObjToSingle(Value)
                        Case 3
                            If Not Value Is Nothing Then dr(0)("Mode") = CStr(Value) Else dr(0)("Mode") = ""
                        Case 4
                            If Not Value Is Nothing Then dr(0)("Units") = CStr(Value) Else dr(0)("Units") = CStr(Value)
                        Case 5
                            If Not Value Is Nothing Then dr(0)("ControlMode") = CStr(Value) Else dr(0)("ControlMode") = CStr(Value)
                        Case 6
                            If Not Value Is Nothing Then dr(0)("Totalizer") = CStr(Value) Else dr(0)("Totalizer") = CStr(Value)
                        Case 7
                            If Not Value Is Nothing Then dr(0)("DeadBand") = CStr(Value) Else dr(0)("DeadBand") = CStr(Value)
                        Case 8
                            If Not Value Is Nothing Then dr(0)("Proportional") = CStr(Value) Else dr(0)("Proportional") = CStr(Value)
                        Case 9
                            If Not Value Is Nothing Then dr(0)("Integral") = CStr(Value) Else dr(0)("Integral") = CStr(Value)
                        Case 10
                            If Not Value Is Nothing Then dr(0)("Derivative") = CStr(Value) Else dr(0)("Derivative") = CStr(Value)
                        Case 11
                            If Not Value Is Nothing Then dr(0)("SPL") = CStr(Value) Else dr(0)("SPL") = CStr(Value)
                        Case 12
                            If Not Value Is Nothing Then dr(0)("SPH") = CStr(Value) Else dr(0)("SPH") = CStr(Value)
                    End Select
                Else
                    If LpVar = 0 Then dr(0)("Quality") = "Bad"
                End If
EndEdit:
                dr(0).EndEdit()
            End If
            moCSMutex.ReleaseMutex()
        Catch ex As Exception
            moCSMutex.ReleaseMutex()
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.UpdateLoopData - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same as UpdateLoopData, for clients that carry five tags per loop: handle = 100 + 5 × LoopID
    ''' + tag index. For example, handle 137 gives 37 \ 5 = 7 and remainder 2, so loop 7's Output.
    ''' </summary>
    Friend Sub UpdateLoopDataQUAVOVEX(ByVal ClientHandle As Integer, ByVal Value As Object, ByVal Quality As Short, ByVal TimeStamp As Date)
        Dim LoopID As Integer
        Dim LpVar As Integer
        Dim dr() As DataRow

        If moCSMutex Is Nothing Then Exit Sub
        If moCurrStat Is Nothing Then Exit Sub

        LoopID = (ClientHandle - 100) \ 5
        LpVar = (ClientHandle - 100) Mod 5

        Try
            moCSMutex.WaitOne()
            dr = moCurrStat.Select("LoopID = '" & LoopID & "'")
            If dr.Length > 0 Then
                dr(0).BeginEdit()
                If Quality = 192 Then
                    Select Case LpVar
                        Case 0
                            If Not IsNumeric(Value) Then GoTo EndEditQUAVOVEX
                            dr(0)("PV") = ConvertObjToSingle(Value)
                            dr(0)("Time Stamp") = TimeStamp.ToLocalTime
                            dr(0)("Quality") = "Good"
                        Case 1
                            If Not IsNumeric(Value) Then GoTo EndEditQUAVOVEX
                            dr(0)("SP") = ConvertObjToSingle(Value)
                        Case 2
                            If Not IsNumeric(Value) Then GoTo EndEditQUAVOVEX
                            dr(0)("Output") = ConvertObjToSingle(Value)
                        Case 3
                            If Not Value Is Nothing Then dr(0)("Mode") = CStr(Value) Else dr(0)("Mode") = ""
                        Case 4
                            If Not Value Is Nothing Then dr(0)("Units") = CStr(Value) Else dr(0)("Units") = CStr(Value)
                    End Select
                Else
                    If LpVar = 0 Then dr(0)("Quality") = "Bad"
                End If
EndEditQUAVOVEX:
                dr(0).EndEdit()
            End If
            moCSMutex.ReleaseMutex()
        Catch ex As Exception
            moCSMutex.ReleaseMutex()
            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.UpdateLoopData - " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Parses a numeric value with GlobalVar's SysCulture when one was given, otherwise with the
    ''' current culture, and keeps the result finite and free of tiny noise. NaN and non-numeric
    ''' input give 0, infinities give plus or minus 1e15, and magnitudes below 1e-15 become 0, so
    ''' 3E-20 gives 0.
    ''' </summary>
    Private Function ConvertObjToSingle(ByVal Obj As Object) As Single
        Dim fl As Single
        Dim Fix As System.Globalization.CultureInfo

        If moGV IsNot Nothing Then
            Fix = moGV.SysCulture
        Else
            Fix = System.Globalization.CultureInfo.CurrentCulture
        End If

        If IsNumeric(Obj) Then
            If Fix IsNot Nothing Then
                fl = Convert.ToSingle(Obj, Fix)
            Else
                fl = Convert.ToSingle(Obj)
            End If

            If Single.IsNaN(fl) Then
                Return 0.0!
            ElseIf Single.IsPositiveInfinity(fl) Then
                Return 1000000000000000.0!
            ElseIf Single.IsNegativeInfinity(fl) Then
                Return -1000000000000000.0!
            ElseIf Math.Abs(fl) < 0.000000000000001 Then
                Return 0.0!
            Else
                Return fl
            End If
        End If
        Return 0.0!
    End Function

#End Region

    ''' <summary>
    ''' Repeats every 2 s until mbRunDataLog is cleared. Under the mutex it checks whether the
    ''' interval has elapsed or a log was requested, and if so writes one DataLog record per good
    ''' row, all stamped with the same time. It then refreshes each connected client outside the
    ''' mutex. The thread's culture is set to en-US, so conversions in this loop use that format.
    ''' </summary>
    Private Sub DataLogThread()
        Dim dr As DataRow
        Dim ts As Long
        Dim dt As Date
        Dim dl As DataLog
        Dim cli As clsOPCClientConn
        Dim fl As Nullable(Of Single)
        Dim Frmt As System.Globalization.CultureInfo

        Frmt = New System.Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentCulture = Frmt

        Do While mbRunDataLog
            Try
                ' The mutex is held for the whole pass, including the database inserts, so status
                ' callbacks wait until logging finishes.
                moCSMutex.WaitOne()
                dt = Date.Now
                ts = DateDiff(DateInterval.Second, mdLastLogTime, dt)
                If ts >= miLogInterval Or mbEvLogRequest Then
                    mbEvLogRequest = False
                    For Each dr In moCurrStat.Rows
                        Try
                            ' A row is logged only when its Quality is Good, its LoopID and PV are
                            ' numeric and its Time Stamp is a date. Optional columns are copied
                            ' only when not DBNull, and each row has its own handler, so one
                            ' failure does not stop the rest.
                            If dr("Quality") = "Good" AndAlso IsNumeric(dr("LoopID")) And IsNumeric(dr("PV")) And IsDate(dr("Time Stamp")) Then
                                dl = New DataLog
                                dl.LoopID = dr("LoopID")
                                dl.Datetime = dt
                                dl.PV = dr("PV")
                                If IsNumeric(dr("SP")) Then dl.SP = dr("SP")
                                If IsNumeric(dr("Output")) Then dl.Output = dr("Output")
                                If Not dr("Mode") Is Nothing Then dl.Mode = dr("Mode")
                                If Not dr("Units") Is Nothing Then dl.Units = dr("Units")
                                If dr("ControlMode") IsNot DBNull.Value Then dl.ControlMode = dr("ControlMode")
                                If dr("Totalizer") IsNot DBNull.Value Then dl.Totalizer = dr("Totalizer")
                                If dr("Proportional") IsNot DBNull.Value Then dl.Proportional = dr("Proportional")
                                If dr("Integral") IsNot DBNull.Value Then dl.Integral = dr("Integral")
                                If dr("Derivative") IsNot DBNull.Value Then dl.Derivative = dr("Derivative")
                                If dr("DeadBand") IsNot DBNull.Value Then dl.Deadband = dr("DeadBand")
                                If dr("SPL") IsNot DBNull.Value Then dl.SPL = dr("SPL")
                                If dr("SPH") IsNot DBNull.Value Then dl.SPH = dr("SPH")

                                moDB.AddDb(dl, msDBName, "DataLog")
                            End If
                        Catch ex As Exception
                            If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.DataLogThread datalog - " & ex.ToString)
                        End Try
                    Next
                    ' Keeps a fixed cadence. Within two intervals, the reference advances by
                    ' exactly one interval: interval 60, last 10:00:00 and now 10:01:02 give
                    ' 10:01:00. A gap of two intervals or more resets it to now. A forced log also
                    ' advances it, so one at 10:00:20 moves it to 10:01:00, and the next scheduled
                    ' log comes at 10:02:00.
                    If ts >= miLogInterval * 2 Then
                        mdLastLogTime = dt
                    Else
                        mdLastLogTime = DateAdd(DateInterval.Second, miLogInterval, mdLastLogTime)
                    End If
                End If
                moCSMutex.ReleaseMutex()
            Catch ex As Exception
                moCSMutex.ReleaseMutex()
                If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.DataLogThread datalog - " & ex.ToString)
            End Try

            Try
                ' Clients are refreshed on every 2-second pass, not only when logging, and only
                ' while connected.
                For Each cli In moServers.Values
                    If cli.Connected Then
                        cli.RefreshItems()

                        If Not (moDB Is Nothing) Then
                            cli.RefreshControllerItems(moDB, msDBName)
                        End If
                    End If
                Next
            Catch ex As Exception
                If (moErrLog IsNot Nothing) Then moErrLog.LogEvent(JalbeLia.JalbeLia.LogType.ErrMsgBox, JalbeLia.JalbeLia.LogTargets.File, "Error in BatchDataLogger.DataLogThread RefreshOPC - " & ex.ToString)
            End Try

            System.Threading.Thread.Sleep(2000)
        Loop
    End Sub

    ''' <summary>
    ''' Public entry to ReleaseOverrides; the program thread stays stopped afterwards until Rebuild
    ''' starts it again.
    ''' </summary>
    Public Sub ReleaseSupvControl()
        Call ReleaseOverrides()
    End Sub

    ''' <summary>
    ''' Stops the program thread and unlocks every controller. It then makes up to 18 passes, 5 s
    ''' apart, clearing shutdown on any loop whose status Mode starts with Shut. A progress form is
    ''' shown while such loops remain, and a message box reports loops still shut after the last
    ''' pass. The caller is blocked throughout, for at least 5 s even when nothing is shut.
    ''' </summary>
    Private Sub ReleaseOverrides()
        Dim OPCServSup As String
        Dim LpIDSup As Integer
        Dim i As Integer
        Dim SupvThread As Threading.Thread
        Dim Released As Boolean
        Dim dr As DataRow
        Dim cli As clsOPCClientConn
        Dim frm As frmProgress

        frm = New frmProgress

        'Stop the program calculation thread
        mbRunProgCalc = False
        If mtProgramThread IsNot Nothing Then
            mtProgramThread.Join(5000)
            mtProgramThread = Nothing
        End If

        mtProgramThread = Nothing

        'Need to release supervisor control if the application is unexpectingly terminated or the computer is turned off.
        If moServers IsNot Nothing Then
            For Each cli In moServers.Values
                cli.UnlockAllControllers()
            Next
        End If

        'Try 18 times over an 90 seconds
        i = 0
        Released = False
        ' Released is set True at the start of each pass and cleared by any shut loop, so the loop
        ' ends after the first pass that finds none. Each pass reads the modes the callbacks have
        ' most recently written to the status rows.
        Do While i < 18 And Not Released
            Released = True
            For Each dr In moCurrStat.Rows
                Dim LpMode As String = dr("Mode")
                Dim LpID As Integer = dr("LoopID")
                If Left(LpMode, 4) = "Shut" Then
                    Released = False
                    Call ChangeShutdown(LpID, False)
                End If
            Next

            If Not Released Then
                frm.Show()
                frm.BringToFront()
                frm.Refresh()
                frm.Label1.Refresh()
            End If
            i += 1
            Threading.Thread.Sleep(5000)

        Loop
        frm.Close()
        If Not Released Then MsgBox("A problem occurred releasing some shutdown loops.", MsgBoxStyle.OkOnly, "MellaVia Loops Release")

    End Sub

    ''' <summary>
    ''' Stops work in the same order as Rebuild: release thread, then program thread, then datalog
    ''' thread. It then disposes the clients and leaves moServers and moDB as Nothing. disposedValue
    ''' makes later calls do nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Dim cli As clsOPCClientConn
        If Not Me.disposedValue Then
            If mtReleaseThread IsNot Nothing Then
                mtReleaseThread.Join(60000)
                mtReleaseThread = Nothing
            End If

            'Stop the program calculation thread
            mbRunProgCalc = False
            If mtProgramThread IsNot Nothing Then
                mtProgramThread.Join(5000)
                mtProgramThread = Nothing
            End If

            'Stop the datalog thread
            mbRunDataLog = False
            If mtDataLogThread IsNot Nothing Then
                mtDataLogThread.Join(5000)
                mtDataLogThread = Nothing
            End If

            'Need to release supervisor control if the application is unexpectingly terminated or the computer is turned off.

            'Shutdown connections to OPC severs
            If moServers IsNot Nothing Then
                For Each cli In moServers.Values
                    cli.Dispose()
                Next
                moServers = Nothing
                moDB = Nothing
            End If

        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Tests whether text parses as a Single under en-US rules with NumberStyles.Float. A sign,
    ''' decimal point, exponent and surrounding white space are allowed, but group separators are
    ''' not, so 1.5e3 passes and 1,000 fails. The program parameters it checks are later converted
    ''' with the en-US culture, so the check and the conversion agree.
    ''' </summary>
    Private Function IsNumericUS(ByVal InpStr As String) As Boolean
        Dim myFmt As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-us")
        Dim outDbl As Single

        If Single.TryParse(InpStr, Globalization.NumberStyles.Float, myFmt, outDbl) Then
            Return True
        Else
            Return False
        End If
    End Function

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Runs the cleanup in Dispose(True) and suppresses finalization.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

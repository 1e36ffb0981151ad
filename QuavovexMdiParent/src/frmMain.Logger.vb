''' <summary>
''' The batch data logger (011) of each running batch: started with the batch (and at program start
''' for the batches still running), rebuilt when the batch's loops change, ended with the batch or
''' the program.
''' </summary>
Partial Public Class frmMain

    ' A logger takes 6 s per OPC server to start, so each starts on a thread of its own; the jobs
    ' below wait for it where they need it.
    Private moLoggers As New Dictionary(Of String, Task(Of BCDataLogger.clsBatchDataLogger))

    ''' <summary>
    ''' Starts the logger of a running batch, over its current-status table. A new batch's logger
    ''' then sends the loops' initial setpoints, on its own thread.
    ''' </summary>
    Public Function StartLogger(ByVal BatchName As String, Optional ByVal SendInitialSetpoints As Boolean = False) As String
        If Not moCurrStat.ContainsKey(BatchName) Then Return "The batch '" & BatchName & "' is not running."
        If moLoggers.ContainsKey(BatchName) Then Return ""
        Dim dtStat As DataTable = moCurrStat(BatchName)
        moLoggers.Add(BatchName, Task.Factory.StartNew(Function()
                                                           Dim oLogger As New BCDataLogger.clsBatchDataLogger(BatchName, dtStat, moErrLog, moGV)
                                                           If SendInitialSetpoints Then oLogger.SendInitialSetpoints()
                                                           Return oLogger
                                                       End Function, TaskCreationOptions.LongRunning))
        Return ""
    End Function

    ''' <summary>The batch's loops changed: the logger takes up the new loops and sends their initial setpoints.</summary>
    Public Function RefreshLogger(ByVal BatchName As String) As String
        If Not moLoggers.ContainsKey(BatchName) Then Return "The batch '" & BatchName & "' has no data logger."
        moLoggers(BatchName).Result.Rebuild()
        moLoggers(BatchName).Result.SendInitialSetpoints()
        Return ""
    End Function

    Public Sub StopLogger(ByVal BatchName As String)
        If Not moLoggers.ContainsKey(BatchName) Then Exit Sub
        moLoggers(BatchName).Result.Dispose()
        moLoggers.Remove(BatchName)
    End Sub

    ''' <summary>The logger of a running batch, or Nothing.</summary>
    Public Function BatchLogger(ByVal BatchName As String) As BCDataLogger.clsBatchDataLogger
        If moLoggers.ContainsKey(BatchName) Then Return moLoggers(BatchName).Result
        Return Nothing
    End Function

    ''' <summary>The current-status table of a running batch, or Nothing.</summary>
    Public Function CurrentStatus(ByVal BatchName As String) As DataTable
        If moCurrStat.ContainsKey(BatchName) Then Return moCurrStat(BatchName)
        Return Nothing
    End Function

    ' Closing the main window disposes it, and with it the loggers: each on a thread of its own
    ' once it has started (each waits up to 2 s for its threads to end).
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        For Each t As Task(Of BCDataLogger.clsBatchDataLogger) In moLoggers.Values
            t.ContinueWith(Sub(x) x.Result.Dispose(), TaskContinuationOptions.LongRunning)
        Next
        moLoggers.Clear()
    End Sub

End Class

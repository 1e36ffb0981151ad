''' <summary>
''' The batch data logger (011) of each running batch: started with the batch (and at program start
''' for the batches still running), rebuilt when the batch's loops change, ended with the batch or
''' the program.
''' </summary>
Partial Public Class frmMain

    Private moLoggers As New Dictionary(Of String, BCDataLogger.clsBatchDataLogger)

    ''' <summary>Starts the logger of a running batch, over its current-status table.</summary>
    Public Function StartLogger(ByVal BatchName As String) As String
        If Not moCurrStat.ContainsKey(BatchName) Then Return "The batch '" & BatchName & "' is not running."
        If moLoggers.ContainsKey(BatchName) Then Return ""
        moLoggers.Add(BatchName, New BCDataLogger.clsBatchDataLogger(BatchName, moCurrStat(BatchName), moErrLog, moGV))
        Return ""
    End Function

    ''' <summary>The batch's loops changed: the logger takes up the new loops and sends their initial setpoints.</summary>
    Public Function RefreshLogger(ByVal BatchName As String) As String
        If Not moLoggers.ContainsKey(BatchName) Then Return "The batch '" & BatchName & "' has no data logger."
        moLoggers(BatchName).Rebuild()
        moLoggers(BatchName).SendInitialSetpoints()
        Return ""
    End Function

    Public Sub StopLogger(ByVal BatchName As String)
        If Not moLoggers.ContainsKey(BatchName) Then Exit Sub
        moLoggers(BatchName).Dispose()
        moLoggers.Remove(BatchName)
    End Sub

    ''' <summary>The logger of a running batch, or Nothing.</summary>
    Public Function BatchLogger(ByVal BatchName As String) As BCDataLogger.clsBatchDataLogger
        If moLoggers.ContainsKey(BatchName) Then Return moLoggers(BatchName)
        Return Nothing
    End Function

    ''' <summary>The current-status table of a running batch, or Nothing.</summary>
    Public Function CurrentStatus(ByVal BatchName As String) As DataTable
        If moCurrStat.ContainsKey(BatchName) Then Return moCurrStat(BatchName)
        Return Nothing
    End Function

    ' Closing the main window disposes it, and with it the loggers.
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        For Each sBatch As String In New List(Of String)(moLoggers.Keys)
            StopLogger(sBatch)
        Next
    End Sub

End Class

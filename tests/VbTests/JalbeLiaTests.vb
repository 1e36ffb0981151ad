Public Class JalbeLiaTests

    <Fact>
    Public Sub LogEventWritesItsFileAndDropsWhatTheFilterMasks()
        Dim logFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        Dim log As New JalbeLia.JalbeLia(logFile, "Test log ")
        log.FilterLevel = JalbeLia.JalbeLia.LogType.CRITICAL Or JalbeLia.JalbeLia.LogType.ERR

        log.LogEvent(JalbeLia.JalbeLia.LogType.ErrorOccur, JalbeLia.JalbeLia.LogTargets.Both, "port closed")
        log.LogEvent(JalbeLia.JalbeLia.LogType.AuditWarnings, JalbeLia.JalbeLia.LogTargets.File, "slow reply")
        log.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.Database, "not a file")

        Dim lines = File.ReadAllLines(logFile)
        File.Delete(logFile)
        Assert.StartsWith("Test log ", lines(0))
        Assert.Equal(2, lines.Length)
        Assert.StartsWith("ERROR: ", lines(1))
        Assert.EndsWith("  port closed", lines(1))
    End Sub

    <Fact>
    Public Sub LogEventToAllTargetsAlsoWritesItsFile()
        Dim logFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".log")
        Dim log As New JalbeLia.JalbeLia(logFile, "Test log ")

        log.LogEvent(JalbeLia.JalbeLia.LogType.Error, JalbeLia.JalbeLia.LogTargets.All, "table missing")

        Dim lines = File.ReadAllLines(logFile)
        File.Delete(logFile)
        Assert.Equal(2, lines.Length)
        Assert.StartsWith("ERROR: ", lines(1))
        Assert.EndsWith("  table missing", lines(1))
    End Sub

End Class

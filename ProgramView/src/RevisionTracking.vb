Module RevisionTracking
    ''' <summary>
    ''' Change the release number and date together for each release.
    ''' </summary>
    Public RevisionString As String = "ProgramView Release 1.0.0.0"
End Module

''' <summary>
''' Exposes one program-wide release description string, reachable without qualification anywhere in
''' the project.
''' </summary>
Module VersionTracking
    ''' <summary>
    ''' Declared as a writable field rather than Const, so code can reassign it at runtime.
    ''' </summary>
    Public RevisionString As String = "BCDataLogger Release 1.0.0.9, November 14, 2014"
End Module

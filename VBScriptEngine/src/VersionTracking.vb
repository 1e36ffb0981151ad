''' <summary>
''' Module members are shared, so RevisionString needs no module-name qualifier.
''' </summary>
Module VersionTracking
    Public RevisionString As String = "VBScriptEngine Release 1.0.0.0"
End Module

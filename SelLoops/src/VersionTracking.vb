''' <summary>
''' Exposes one public, writable release-description string shared across the whole project.
''' </summary>
Module VersionTracking
    Public RevisionString As String = "SelLoops Release 1.0.0.7, November 2, 2013"
End Module

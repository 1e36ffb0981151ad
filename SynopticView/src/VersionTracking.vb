''' <summary>
''' Holds a release identification string that any part of the program can read.
''' </summary>
Module VersionTracking
    Public RevisionString As String = "SynopticView Release 1.0.0.7, December 22, 2009"
End Module

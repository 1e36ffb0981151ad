' Holds one shared, writable string naming the library's release.
Imports System.Reflection

Module VersionTracking

    Public RevisionString As String = "BCLicense Release 1.0.0.9, October 22, 2009"

End Module

' Keeps one public, writable release description string visible throughout the assembly.
Option Explicit On

Friend Module VersionTracking

    Public RevisionString As String = "TrendView Release 1.0.0.11, October 24, 2011"

End Module

' Creates a log folder under the user's documents folder with a shared logger writing there, and
' defines a class of five integer fields.
Imports System.IO
Imports System.Environment

Namespace QuaveTo
Module AfsOpcModule

    Public Logger As JalbeLia.JalbeLia

    Public Sub CreateLogDir()
        Dim Path As String = System.Environment.GetFolderPath(SpecialFolder.Personal) & "\NbsAFSOPC"

        If Not Directory.Exists(Path) Then
            Directory.CreateDirectory(Path)
        End If
        ' Logger stays Nothing until CreateLogDir runs, so callers must run it first.
        Logger = New JalbeLia.JalbeLia(Path & "\NbsAFSOPC.log", "Afs Opc ")
    End Sub
End Module
End Namespace
Namespace QuaveTo
Public Class RefreshTagItem

    Public Channel As Integer
    Public ID As Integer
    Public Device As Integer
    Public LoopNum As Integer
    Public Tag As Integer
End Class
End Namespace

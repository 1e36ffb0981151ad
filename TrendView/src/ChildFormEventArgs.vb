''' <summary>
''' Notice a trend view sends to the main window (ParentNotify, FormRenamed); the same members as
''' the copies in 003, 005 and 007.
''' </summary>
Public Class ChildFormEventArgs
    Inherits EventArgs
    Public Text As String
    Public BatchName As String
    Public X As Single = 0
    Public Y As Single = 0
    Public Sub New(ByVal EvText As String)
        Text = EvText
    End Sub
End Class

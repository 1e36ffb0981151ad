''' <summary>
''' Carries event text from a child form, plus an optional batch name and X/Y position that default
''' to zero.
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

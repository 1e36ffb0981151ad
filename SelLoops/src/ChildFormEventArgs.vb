''' <summary>
''' Notice the Loops windows send to the main window (ParentNotify). X and Y stay 0 unless the
''' raiser sets them; "Deactivate Loop" carries the LoopID in X.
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

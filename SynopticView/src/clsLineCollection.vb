''' <summary>
''' The lines of one synoptic view, in drawing order, with their handle events passed on.
''' (007's clsLinkCollection keys its links by RecordID, which every new line shares as -1.)
''' </summary>
Public Class clsLineCollection
    Inherits CollectionBase

    Private ReadOnly HostForm As Form

    Public Event SizerMoved(ByVal Sender As clsLine, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    Public Event DragSizerDone(ByVal sender As clsLine)

    Public Sub New(ByVal host As Form)
        HostForm = host
    End Sub

    Public Sub AddNewLine(ByVal l As clsLine)
        l.Host = HostForm
        AddHandler l.DragSizer, AddressOf DragSizerHandler
        AddHandler l.DragSizerEnd, AddressOf DragSizerEndHandler
        List.Add(l)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLine
        Get
            Return CType(List(Index), clsLine)
        End Get
    End Property

    Public Sub Remove(ByVal l As clsLine)
        List.Remove(l)
        l.Dispose()
    End Sub

    Protected Overrides Sub OnClear()
        For Each l As clsLine In List
            l.Dispose()
        Next
    End Sub

    Private Sub DragSizerHandler(ByVal sender As clsLine, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
        RaiseEvent SizerMoved(sender, Index, X, Y)
    End Sub

    Private Sub DragSizerEndHandler(ByVal sender As clsLine)
        RaiseEvent DragSizerDone(sender)
    End Sub
End Class

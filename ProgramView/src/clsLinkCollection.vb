' Keeps the links of one host form in a dictionary keyed by each link's RecordID and relays their
' sizer events. AddNewLink assigns the host, which creates the link's sizer, and subscribes to the
' link's drag events. This way SizerMoved and DragSizerDone reach listeners of the collection with
' the moving link as sender. ClearItems and Dispose dispose every link before emptying the
' dictionary, while Remove only drops the entry.
Option Strict On
Option Explicit On

'This class contains a collection of clsLink objects.

Public Class clsLinkCollection
    Implements IDisposable
    'Collection members
    Dim moLinks As Dictionary(Of Integer, clsLink) = New Dictionary(Of Integer, clsLink)
    'Public events
    Public Event SizerMoved(ByVal Sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    Public Event DragSizerDone(ByVal sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    'Dim members
    ReadOnly HostForm As Windows.Forms.Form
    'Initialize the collection
    Public Sub New(ByVal host As Windows.Forms.Form)
        MyBase.New()
        HostForm = host
    End Sub

    '--------------------------------------
    'Add a link
    '--------------------------------------
    Public Sub AddNewLink(ByVal link As clsLink)
        ' Nothing is ignored. A RecordID already in the dictionary makes Add throw
        ' ArgumentException, after Host has been set and the handlers attached.
        If link Is Nothing Then Exit Sub
        link.Host = HostForm
        AddHandler link.DragSizer, AddressOf DragSizerHandler
        AddHandler link.DragSizerEnd, AddressOf DragSizerEndHandler
        moLinks.Add(link.RecordID, link)
    End Sub

    '-------------------------
    'Clear the collection
    '-------------------------
    Public Sub ClearItems()
        ' Each link is disposed before the dictionary is emptied, so the collection owns the links
        ' it holds.
        For Each o As clsLink In moLinks.Values
            o.Dispose()
        Next
        moLinks.Clear()
    End Sub

    '--------------------------------------
    'Redirect the OnSizerChange event message
    '--------------------------------------
    Public Sub DragSizerHandler(ByVal sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
        RaiseEvent SizerMoved(sender, Index, X, Y)
    End Sub

    '--------------------------------------
    'Redirect the OnSizerChange event message
    '--------------------------------------
    Public Sub DragSizerEndHandler(ByVal sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
        RaiseEvent DragSizerDone(sender, Index, X, Y)
    End Sub

    ''' <summary>
    ''' Index is a RecordID, not a position; an unknown id returns Nothing. An exception is shown in
    ''' a message box, and Nothing is then returned.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLink
        Get
            Try
                If moLinks.ContainsKey(Index) Then
                    Return CType(moLinks(Index), clsLink)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                MsgBox(ex.ToString & " - " & ex.StackTrace)
            End Try
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' A live view of the dictionary values; adding or removing links while enumerating it makes
    ''' the enumeration throw.
    ''' </summary>
    Public ReadOnly Property Items As Dictionary(Of Integer, clsLink).ValueCollection
        Get
            Return moLinks.Values
        End Get
    End Property
    Public ReadOnly Property KeyCollection As Dictionary(Of Integer, clsLink).KeyCollection
        Get
            Return moLinks.Keys
        End Get
    End Property

    '-------------------------
    'Remove an item from the collection
    '-------------------------
    Public Sub Remove(ByVal Index As Integer)
        ' Only drops the entry. The link is neither disposed nor detached from this collection's
        ' handlers, so the caller keeps responsibility for it.
        Try
            If moLinks.ContainsKey(Index) = True Then
                moLinks.Remove(Index)
            End If

        Catch ex As Exception

        End Try
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Same cleanup as ClearItems, done only on the first call.
        If Not Me.disposedValue Then
            For Each o As clsLink In moLinks.Values
                o.Dispose()
            Next
            moLinks.Clear()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

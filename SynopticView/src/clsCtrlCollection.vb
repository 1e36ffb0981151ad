' Class to provide error control array style access 

Public Class clsCtrlCollection
    Inherits CollectionBase
    ''' <summary>
    ''' This is the form that each new element is added to and removed from, and it is also given to
    ''' every element as its Host.
    ''' </summary>
    Private ReadOnly HostForm As Windows.Forms.Form
    Public Event Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event Control_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event SizerMoved(ByVal Sender As SynElement, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    Public Event DragSizerDone(ByVal Sender As SynElement)
    Public Event Control_KeyDown(ByVal Sender As SynElement, ByVal e As Windows.Forms.KeyEventArgs)
    Public Event Control_KeyUp(ByVal Sender As SynElement, ByVal e As Windows.Forms.KeyEventArgs)

    Public Sub New(ByVal host As Windows.Forms.Form)
        HostForm = host
    End Sub

    ''' <summary>
    ''' Maps a type string to a concrete SynElement subclass and gives it a default size in pixels.
    ''' For example, "SynValve" yields a 30 by 28 element and "SynVessel" a 180 by 360 one. A string
    ''' matching no case leaves the collection and the form untouched. Any created element is wired,
    ''' stored, parented and layered before it is returned.
    ''' </summary>
    Public Function AddNewElement(ByVal SynType As String) As SynElement
        Dim newcontrol As SynElement
        Select Case SynType
            Case "LoopStatus"
                newcontrol = New synLpStat
                newcontrol.Width = 90
                newcontrol.Height = 60
            Case "UserPic"
                newcontrol = New synPictureBox
                newcontrol.Width = 90
                newcontrol.Height = 72
            Case "SynTag"
                newcontrol = New synTag
                newcontrol.Width = 80
                newcontrol.Height = 18
            Case "BarGauge"
                newcontrol = New synBarG
                newcontrol.Width = 140
                newcontrol.Height = 200
            Case "SynLabel"
                newcontrol = New synLabel
                newcontrol.Width = 60
                newcontrol.Height = 18
            Case "SynPump"
                newcontrol = New synPump
                newcontrol.Width = 48
                newcontrol.Height = 58
            Case "SynMotor"
                newcontrol = New synMotor
                newcontrol.Width = 106
                newcontrol.Height = 100
            Case "SynVessel"
                newcontrol = New synVessel
                newcontrol.Width = 180
                newcontrol.Height = 360
            Case "SynValve"
                newcontrol = New synValve
                newcontrol.Width = 30
                newcontrol.Height = 28
            Case "SynFilter"
                newcontrol = New synFilter
                newcontrol.Width = 64
                newcontrol.Height = 90
            Case "SynFlCtrl"
                newcontrol = New synFlCtrl
                newcontrol.Width = 56
                newcontrol.Height = 68
            Case "SynAddBtl"
                newcontrol = New synAddBtl
                newcontrol.Width = 64
                newcontrol.Height = 90
        End Select
        If newcontrol Is Nothing Then Return Nothing     ' must be an unknown type

        ' Host is set before the element joins the form's Controls, so the element already knows
        ' its form when it is first parented.
        newcontrol.Host = HostForm

        ' Every element's events are routed through this collection's handlers. A listener
        ' therefore subscribes once to the collection rather than to each element, and the sender
        ' it receives is still the originating element.
        AddHandler newcontrol.MouseUp, AddressOf MouseUpHandler
        AddHandler newcontrol.MouseDown, AddressOf MouseDownHandler
        AddHandler newcontrol.MouseMove, AddressOf MouseMoveHandler
        AddHandler newcontrol.DoubleClick, AddressOf DoubleClickHandler
        AddHandler newcontrol.KeyDown, AddressOf KeyDownHandler
        AddHandler newcontrol.KeyUp, AddressOf KeyUpHandler
        AddHandler newcontrol.DragSizer, AddressOf DragSizerHandler
        AddHandler newcontrol.DragSizerEnd, AddressOf DragSizerEndHandler

        ' The element enters the list before the form, so list indexes follow creation order.
        List.Add(newcontrol)

        HostForm.Controls.Add(newcontrol)
        ' UserPic elements are sent to the back, so pictures sit behind everything else. Every
        ' other type is brought to the front, which puts the newest element on top.
        If SynType <> "UserPic" Then
            newcontrol.MoveToFront()
        Else
            newcontrol.MoveToBack()
        End If

        Return newcontrol
    End Function

    ''' <summary>
    ''' Returns the stored element typed as Control, so callers cast to SynElement to reach its own
    ''' members. An index outside the list throws from the underlying list.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Windows.Forms.Control
        Get
            Return CType(List(Index), Windows.Forms.Control)
        End Get
    End Property

    ''' <summary>
    ''' Disposes the control, then drops it from the list and the form. Any exception is shown to
    ''' the user in a message box instead of propagating.
    ''' </summary>
    Public Sub Remove(ByVal ctrl As Windows.Forms.Control)
        Try
            ctrl.Dispose()
            List.Remove(ctrl)
            HostForm.Controls.Remove(ctrl)
        Catch Ex As Exception
            MsgBox("Error in clsCtrlCollection: " & Ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Called through this type, this replaces CollectionBase.RemoveAt. It detaches from the form
    ''' before the list, and any exception is ignored without notice.
    ''' </summary>
    Public Overloads Sub RemoveAt(ByVal Index As Integer)
        Dim ctrl As Windows.Forms.Control = CType(List(Index), Windows.Forms.Control)
        If ctrl IsNot Nothing Then
            Try
                ctrl.Dispose()
                HostForm.Controls.Remove(ctrl)
                List.RemoveAt(Index)
            Catch Ex As Exception

            End Try
        End If
    End Sub
    ''' <summary>
    ''' Each handler below re-raises its event unchanged, so the arguments reach collection
    ''' listeners exactly as the element sent them.
    ''' </summary>
    Public Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent Control_MouseUp(sender, e)
    End Sub
    Public Sub MouseDownHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent Control_MouseDown(sender, e)
    End Sub
    Public Sub MouseMoveHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        RaiseEvent Control_MouseMove(sender, e)
    End Sub
    ''' <summary>
    ''' Passes on the sizer handle index and the drag coordinates while a resize handle is being
    ''' moved.
    ''' </summary>
    Public Sub DragSizerHandler(ByVal sender As SynElement, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
        RaiseEvent SizerMoved(sender, Index, X, Y)
    End Sub
    Public Sub DoubleClickHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent Control_DoubleClick(sender, e)
    End Sub
    ''' <summary>
    ''' Signals that the sizer drag has finished, with the element as sender.
    ''' </summary>
    Public Sub DragSizerEndHandler(ByVal sender As Object)
        RaiseEvent DragSizerDone(sender)
    End Sub
    ''' <summary>
    ''' Key presses on an element reach the host through Control_KeyDown and Control_KeyUp.
    ''' </summary>
    Public Sub KeyDownHandler(ByVal sender As SynElement, ByVal e As System.Windows.Forms.KeyEventArgs)
        RaiseEvent Control_KeyDown(sender, e)
    End Sub
    Public Sub KeyUpHandler(ByVal sender As SynElement, ByVal e As System.Windows.Forms.KeyEventArgs)
        RaiseEvent Control_KeyUp(sender, e)
    End Sub

End Class

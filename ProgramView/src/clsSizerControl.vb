' Manages eight small PictureBox handles on a host form that outline a control or mark one or two
' points, and turns presses and drags on them into DragSizer and ReleaseSizer events. Each
' handle's Tag is its index: 0 to 2 run along the top, 3 and 4 sit at the middle of the left and
' right sides, and 5 to 7 run along the bottom. The Show methods position and reveal handles and
' record the outlined control, or Nothing in point modes. MouseDown records the pressed index,
' MouseMove reports drags while it is set, and MouseUp reports the release and resets it.
Imports System.ComponentModel

Public Class clsSizerControl
    Inherits CollectionBase
    Implements IDisposable


#Region "Private var"

    Private ReadOnly HostForm As Form
    ''' <summary>
    ''' Index of the pressed handle, or -1 when none is pressed.
    ''' </summary>
    Private mSelIndex As Integer
    ''' <summary>
    ''' Nothing when the handles mark points or are hidden; that case switches MouseDown and MouseUp
    ''' into recolouring all handles.
    ''' </summary>
    Private oCtrl As Control
    Private disposedValue As Boolean = False 'To detect redundant calls IDisposable

#End Region

#Region "Constructor"
    Public Sub New(ByVal host As Form)
        Dim Ctl As PictureBox
        Dim i As Integer
        '
        HostForm = host
        '
        mSelIndex = -1
        ' Handles are added in index order, so list position, Tag and the layout in the Show
        ' methods agree. Each is 5x5 here but becomes 4x4 whenever a Show method runs.
        For i = 0 To 7
            Ctl = New PictureBox
            Ctl.Visible = False
            Ctl.Width = 5
            Ctl.Height = 5
            Ctl.BorderStyle = BorderStyle.FixedSingle
            Ctl.BackColor = Color.White
            Ctl.Tag = i
            List.Add(Ctl)
            HostForm.Controls.Add(Ctl)
            AddHandler Ctl.Click, AddressOf ClickHandler
            AddHandler Ctl.MouseMove, AddressOf MouseMoveHandler
            AddHandler Ctl.MouseDown, AddressOf MouseDownHandler
            AddHandler Ctl.MouseUp, AddressOf MouseUpHandler
        Next i
        ' Corners get diagonal resize cursors, top and bottom middles vertical ones, and side
        ' middles horizontal ones.
        Item(0).Cursor = Cursors.SizeNWSE
        Item(1).Cursor = Cursors.SizeNS
        Item(2).Cursor = Cursors.SizeNESW
        Item(3).Cursor = Cursors.SizeWE
        Item(4).Cursor = Cursors.SizeWE
        Item(5).Cursor = Cursors.SizeNESW
        Item(6).Cursor = Cursors.SizeNS
        Item(7).Cursor = Cursors.SizeNWSE
    End Sub

#End Region

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Control
        Get
            Return CType(List.Item(Index), Control)
        End Get
    End Property

    Public Sub ShowSizers(ByVal Ctrl As Control)
        Dim L As Integer
        Dim T As Integer
        Dim W As Integer
        Dim H As Integer
        Dim i As Integer
        '
        oCtrl = Ctrl
        L = Ctrl.Left
        T = Ctrl.Top
        W = Ctrl.Width
        H = Ctrl.Height
        '
        For i = 0 To 7
            Item(i).BackColor = Color.White
            Item(i).Width = 4
            Item(i).Height = 4
        Next i
        ' Left and top handles sit 5 pixels outside the control, leaving a one-pixel gap, while
        ' right and bottom ones start at L+W or T+H. Example: L=100, T=50, W=40, H=20 puts handle
        ' 0 at (95,45), handle 1 at (118,45) and handle 4 at (140,58).
        Item(0).Left = L - 5
        Item(0).Top = T - 5

        Item(1).Left = L + W \ 2 - 2
        Item(1).Top = T - 5

        Item(2).Left = L + W
        Item(2).Top = T - 5

        Item(3).Left = L - 5
        Item(3).Top = T + H \ 2 - 2

        Item(4).Left = L + W
        Item(4).Top = T + H \ 2 - 2

        Item(5).Left = L - 5
        Item(5).Top = T + H

        Item(6).Left = L + W \ 2 - 2
        Item(6).Top = T + H

        Item(7).Left = L + W
        Item(7).Top = T + H

        ' Cursors are set again here because ShowSizersNoMove replaces them all with the arrow.
        Item(0).Cursor = Cursors.SizeNWSE
        Item(1).Cursor = Cursors.SizeNS
        Item(2).Cursor = Cursors.SizeNESW
        Item(3).Cursor = Cursors.SizeWE
        Item(4).Cursor = Cursors.SizeWE
        Item(5).Cursor = Cursors.SizeNESW
        Item(6).Cursor = Cursors.SizeNS
        Item(7).Cursor = Cursors.SizeNWSE

        For i = 0 To 7
            Item(i).Visible = True
        Next i
    End Sub

    ''' <summary>
    ''' Marks one point with handle 0, centred on P by the -2 offset on its 4-pixel size; the
    ''' visibility of the other handles is left unchanged.
    ''' </summary>
    Public Sub ShowStartSizer(ByVal P As Point)
        Dim i As Integer
        '
        oCtrl = Nothing
        For i = 0 To 7
            Item(i).BackColor = Color.White
            Item(i).Width = 4
            Item(i).Height = 4
        Next i
        Item(0).Left = P.X - 2
        Item(0).Top = P.Y - 2
        Item(0).Cursor = Cursors.SizeNWSE
        Item(0).Visible = True
    End Sub

    ''' <summary>
    ''' Same as ShowStartSizer but uses handle 7.
    ''' </summary>
    Public Sub ShowEndSizer(ByVal P As Point)
        Dim i As Integer
        '
        oCtrl = Nothing
        For i = 0 To 7
            Item(i).BackColor = Color.White
            Item(i).Width = 4
            Item(i).Height = 4
        Next i
        Item(7).Left = P.X - 2
        Item(7).Top = P.Y - 2
        Item(7).Cursor = Cursors.SizeNWSE
        Item(7).Visible = True
    End Sub

    ''' <summary>
    ''' Marks the two ends of a segment, with handle 0 centred on P1 and handle 7 on P2; the other
    ''' handles' visibility is not changed.
    ''' </summary>
    Public Sub ShowSizers(ByVal P1 As Point, ByVal P2 As Point)
        Dim i As Integer
        '
        oCtrl = Nothing
        For i = 0 To 7
            Item(i).BackColor = Color.White
            Item(i).Width = 4
            Item(i).Height = 4
        Next i
        Item(0).Left = P1.X - 2
        Item(0).Top = P1.Y - 2
        Item(7).Left = P2.X - 2
        Item(7).Top = P2.Y - 2
        '
        Item(0).Cursor = Cursors.SizeNWSE
        Item(7).Cursor = Cursors.SizeNWSE
        Item(0).Visible = True
        Item(7).Visible = True
    End Sub

    ''' <summary>
    ''' Outlines Ctrl in dark blue with arrow cursors. An offset of 4 instead of 5 makes the left
    ''' and top handles touch the control's edge.
    ''' </summary>
    Public Sub ShowSizersNoMove(ByVal Ctrl As Control)
        Dim L As Integer
        Dim T As Integer
        Dim W As Integer
        Dim H As Integer
        Dim i As Integer
        '
        oCtrl = Ctrl
        L = Ctrl.Left
        T = Ctrl.Top
        W = Ctrl.Width
        H = Ctrl.Height
        '
        For i = 0 To 7
            Item(i).BackColor = Color.DarkBlue
            Item(i).Width = 4
            Item(i).Height = 4
        Next i
        Item(0).Left = L - 4
        Item(0).Top = T - 4

        Item(1).Left = L + W \ 2 - 2
        Item(1).Top = T - 4

        Item(2).Left = L + W
        Item(2).Top = T - 4

        Item(3).Left = L - 4
        Item(3).Top = T + H \ 2 - 2

        Item(4).Left = L + W
        Item(4).Top = T + H \ 2 - 2

        Item(5).Left = L - 4
        Item(5).Top = T + H

        Item(6).Left = L + W \ 2 - 2
        Item(6).Top = T + H

        Item(7).Left = L + W
        Item(7).Top = T + H

        For i = 0 To 7
            Item(i).Cursor = Cursors.Arrow
            Item(i).Visible = True
        Next i
    End Sub

    ' 005's elements take their handles along when brought to the front or sent to the back.
    Public Sub SizersToFront()
        For i As Integer = 0 To 7
            Item(i).BringToFront()
        Next i
    End Sub

    Public Sub SizersToBack()
        For i As Integer = 0 To 7
            Item(i).SendToBack()
        Next i
    End Sub

    Public Sub HideSizers()
        Dim i As Integer

        ' Clearing Target keeps it Nothing whenever the handles are hidden.
        oCtrl = Nothing
        For i = 0 To 7
            Item(i).Visible = False
        Next i
    End Sub

    Public ReadOnly Property Target() As Control
        Get
            Return oCtrl
        End Get
    End Property

    Public Sub ClickHandler(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer
        '
        i = CType(CType(sender, PictureBox).Tag, Integer)
    End Sub

    Public Event DragSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    ''' <summary>
    ''' Reports mSelIndex rather than the handle under the event, and nothing while no handle is
    ''' pressed. X and Y are relative to the handle raising the event, not to the form.
    ''' </summary>
    Public Sub MouseMoveHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim i As Integer
        '
        i = CType(CType(sender, PictureBox).Tag, Integer)
        If mSelIndex >= 0 Then
            RaiseEvent DragSizer(mSelIndex, e.X, e.Y)
        End If
    End Sub

    Public Sub MouseDownHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim i As Integer
        '
        mSelIndex = CType(CType(sender, PictureBox).Tag, Integer)
        ' In point mode every handle turns slate blue while one is held; MouseUp restores white.
        If oCtrl Is Nothing Then
            For i = 0 To 7
                Item(i).BackColor = Color.SlateBlue
            Next i
        End If
    End Sub

    Public Event ReleaseSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    Public Sub MouseUpHandler(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim i As Integer
        '
        RaiseEvent ReleaseSizer(mSelIndex, e.X, e.Y)
        mSelIndex = -1
        If oCtrl Is Nothing Then
            For i = 0 To 7
                Item(i).BackColor = Color.White
            Next i
            HostForm.Refresh()
        End If
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Dim oSizer As PictureBox

            For i As Integer = 0 To 7
                ' Item(0) is taken on every pass because List.Remove shifts the remaining handles
                ' down, so eight passes remove all of them.
                oSizer = DirectCast(Item(0), PictureBox)
                RemoveHandler oSizer.Click, AddressOf ClickHandler
                RemoveHandler oSizer.MouseMove, AddressOf MouseMoveHandler
                RemoveHandler oSizer.MouseDown, AddressOf MouseDownHandler
                RemoveHandler oSizer.MouseUp, AddressOf MouseUpHandler
                HostForm.Controls.Remove(oSizer)
                List.Remove(oSizer)
                oSizer.Dispose()
                oSizer = Nothing
            Next
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

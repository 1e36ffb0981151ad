' Represents one connecting line between two points on a frmProgram host. It is drawn either as a
' straight segment or as a horizontal–vertical–horizontal route, with an optional filled arrow
' head at the stop end. DistanceToPointNoDiag uses the same route split and width offsets as
' DrawNoDiag, so hit testing measures what is painted. Setting Host creates the clsSizerControl,
' whose drag and release events are re-raised as DragSizer and DragSizerEnd with this link as
' sender. The host's ScrollPos is added to the stored points whenever they are drawn or handed to
' the sizers.
Option Strict On
Option Explicit On

Imports System.Drawing.Drawing2D
Imports DbSetup

'Holds the information about each individual link in the program.

Public Class clsLink
    Implements IDisposable ' declared in this manner to automatically implement it
    'Dim members
    Dim miColor As System.Drawing.Color

    '-- Set/Get the color of the line.     
    Dim moStart As System.Drawing.Point
    '-- Set/Get the start point of the line.     
    Dim moStop As System.Drawing.Point
    '-- The end point.     
    Dim miWidth As Integer = 2
    '-- The width of the line, when not selected. Defaults to 2.     
    Dim mbSelected As Boolean = False
    '-- True if the line is selected.
    ' Component members
    WithEvents moSizer As clsSizerControl
    'Private
    Dim moHost As frmProgram


    'Public Events
    Public Event DragSizer(ByVal sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)

    ''' <summary>
    ''' Raised when the sizer reports ReleaseSizer, after DragSizer has reported the movement.
    ''' </summary>
    Public Event DragSizerEnd(ByVal sender As clsLink, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)

    ''' <summary>
    ''' The four ids are filled only by the Program constructor; the Point constructor leaves them
    ''' 0, and RecordID is the key clsLinkCollection stores the link under.
    ''' </summary>
    Dim miRecordID As Integer = 0 ' Record ID (db index)
    Dim miInputID As Integer = 0 ' Input ID (db index)
    Dim miOutputID As Integer = 0 ' Output ID (db index)
    Dim miOutIdx As Integer = 0 ' OutIndex index 1 of a device with multiple output

    '--------------------
    'Initialize the link
    '--------------------
    Public Sub New(ByVal PStart As System.Drawing.Point, ByVal PStop As System.Drawing.Point)
        ' Set the default color.        
        moStart.X = PStart.X
        moStart.Y = PStart.Y
        moStop.X = PStop.X
        moStop.Y = PStop.Y

        ' Color starts as black, and Width already defaults to 2 in its field initializer.
        miColor = System.Drawing.Color.Black
    End Sub


    ''' <summary>
    ''' Builds a link from a Program record. X1/Y1 become the start and X2/Y2 the stop, while
    ''' RecordID, Input1, Input2 and Input3 map to RecordID, InputID, OutputID and OutIndex through
    ''' CInt, which throws when a value cannot be converted to Integer.
    ''' </summary>
    Public Sub New(ByVal pr As Program)
        ' Set the default color.        
        moStart.X = pr.X1
        moStart.Y = pr.Y1
        moStop.X = pr.X2
        moStop.Y = pr.Y2

        miRecordID = CInt(pr.RecordID)
        miInputID = CInt(pr.Input1)
        miOutputID = CInt(pr.Input2)
        miOutIdx = CInt(pr.Input3)

        miColor = System.Drawing.Color.Black
    End Sub

    ''' <summary>
    ''' The setter casts the form to frmProgram, so any other form type throws InvalidCastException.
    ''' It also builds a new sizer control on every assignment, and the sizer methods do nothing
    ''' until this has been set.
    ''' </summary>
    Property Host() As System.Windows.Forms.Form
        Get
            Host = moHost
        End Get
        Set(ByVal Value As System.Windows.Forms.Form)
            moHost = CType(Value, frmProgram)
            moSizer = New clsSizerControl(moHost)
        End Set
    End Property

    ''' <summary>
    ''' Pen width in pixels. DrawNoDiag and DistanceToPointNoDiag have special offsets only for
    ''' widths 2, 3 and 4, and the arrow head picks its shape by whether the width is 1 or 3 or
    ''' something else.
    ''' </summary>
    Property Width() As Integer
        Get
            Width = miWidth
        End Get
        Set(ByVal Value As Integer)
            miWidth = Value
        End Set
    End Property

    Property Color() As System.Drawing.Color
        Get
            Color = miColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            miColor = Value
        End Set
    End Property

    ''' <summary>
    ''' When true, Draw uses a red pen unless the link's color equals the host's back color, so a
    ''' link painted in the background color keeps that color while selected.
    ''' </summary>
    Property Selected() As Boolean
        Get
            Selected = mbSelected
        End Get
        Set(ByVal Value As Boolean)
            mbSelected = Value
        End Set
    End Property

    Property PStart() As System.Drawing.Point
        Get
            PStart = moStart
        End Get
        Set(ByVal Value As System.Drawing.Point)
            moStart = Value
        End Set
    End Property

    Property PStop() As System.Drawing.Point
        Get
            PStop = moStop
        End Get
        Set(ByVal Value As System.Drawing.Point)
            moStop = Value
        End Set
    End Property

    Property RecordID() As Integer
        Get
            RecordID = miRecordID
        End Get

        Set(ByVal Value As Integer)
            miRecordID = Value

        End Set
    End Property

    Property InputID() As Integer
        Get
            InputID = miInputID
        End Get

        Set(ByVal Value As Integer)
            miInputID = Value

        End Set
    End Property

    Property OutputID() As Integer
        Get
            OutputID = miOutputID
        End Get

        Set(ByVal Value As Integer)
            miOutputID = Value

        End Set
    End Property

    Property OutIndex() As Integer
        Get
            OutIndex = miOutIdx
        End Get

        Set(ByVal Value As Integer)
            miOutIdx = Value

        End Set
    End Property

    '--------------------------
    'Draw lines as a diagonal
    '--------------------------
    Public Sub DrawDiag(ByVal G As System.Drawing.Graphics, ByVal Arrow As Boolean)
        ' One straight segment from start to stop, with the arrow head at the stop end when Arrow
        ' is set.
        Draw(G, moStart, moStop, Arrow)
    End Sub

    '-------------------------------------------------------------------------
    'Draw lines with the middle part vertical and the end parts horizontals,
    'like a printed circuit.
    '-------------------------------------------------------------------------
    Public Sub DrawNoDiag(ByVal G As System.Drawing.Graphics, ByVal Arrow As Boolean)
        Dim StartX As System.Drawing.Point
        Dim StopX As System.Drawing.Point

        ' The route is split only when the points differ in both X and Y; a purely horizontal or
        ' vertical link is drawn straight. Example: start (10,20) and stop (50,80) give a middle X
        ' of 60 \ 2 = 30, so the vertical runs from (30,20) to (30,80).
        If ((moStart.X <> moStop.X) And (moStart.Y <> moStop.Y)) = True Then
            StartX.X = (moStart.X + moStop.X) \ 2
            StartX.Y = moStart.Y
            StopX.X = (moStart.X + moStop.X) \ 2
            StopX.Y = moStop.Y

            Draw(G, StartX, StopX, False)
            ' The horizontal pieces are stretched by a width-dependent amount. With width 2 in the
            ' example, they become (10,20)-(31,20) and (29,80)-(50,80), so each end reaches into
            ' the vertical stroke.
            If miWidth = 2 Then
                StartX.X = StartX.X + 1
                StopX.X = StopX.X - 1
            ElseIf miWidth = 3 Then
                StartX.X = StartX.X + 2
                StopX.X = StopX.X - 1
            ElseIf miWidth = 4 Then
                StartX.X = StartX.X + 2
                StopX.X = StopX.X - 2
            End If
            Draw(G, moStart, StartX, False)
            ' Only the last segment carries the arrow head, so the head sits on the stop point.
            Draw(G, StopX, moStop, Arrow)
        Else
            Draw(G, moStart, moStop, Arrow)
        End If
    End Sub

    '-------------------------
    'Draw the line
    '-------------------------
    Private Sub Draw(ByVal G As System.Drawing.Graphics, ByVal LStart As System.Drawing.Point, ByVal LStop As System.Drawing.Point, ByVal Arrow As Boolean)
        Dim A As System.Drawing.Point, B As System.Drawing.Point, C As System.Drawing.Point, D As System.Drawing.Point, E As System.Drawing.Point, F As System.Drawing.Point
        Dim X1 As Single, Y1 As Single, M As Single
        Dim APth As System.Drawing.Drawing2D.GraphicsPath
        Dim APen As System.Drawing.Pen, ABrush As System.Drawing.SolidBrush

        ' X1/Y1 become a direction vector scaled so its larger component is ±1. Example: from
        ' (0,0) to (8,-4), |X| is larger and X is positive, so Y1 = -4/8 = -0.5 and X1 = 1.
        X1 = LStop.X - LStart.X
        Y1 = LStop.Y - LStart.Y

        ' A zero-length segment draws nothing.
        If X1 = 0 Then
            If Y1 > 0 Then
                Y1 = 1
            ElseIf Y1 < 0 Then
                Y1 = -1
            Else
                Exit Sub
            End If
        Else
            If Math.Abs(Y1) >= Math.Abs(X1) Then
                If Y1 > 0 Then
                    X1 = X1 / Y1
                    Y1 = 1
                Else
                    ' Dividing by a negative major component would flip the minor component's
                    ' sign, so it is multiplied by -1. Example: (0,0) to (4,-8) gives X1 = 4/-8 *
                    ' -1 = -0.5 and Y1 = -1.
                    X1 = X1 / Y1 * -1
                    Y1 = -1
                End If
            Else
                If X1 > 0 Then
                    Y1 = Y1 / X1
                    X1 = 1
                Else
                    Y1 = Y1 / X1 * -1
                    X1 = -1
                End If
            End If
        End If

        ' M is the length of the direction vector, between 1 and about 1.414, and normalises the
        ' arrow-head offsets below.
        M = CType(Math.Sqrt(X1 * X1 + Y1 * Y1), Single)

        If ((mbSelected) AndAlso ((moHost Is Nothing) OrElse (miColor <> moHost.BackColor))) = True Then
            APen = New Pen(Color.Red, miWidth)
        Else
            APen = New Pen(miColor, miWidth)
        End If

        ' Drawing positions are the stored points shifted by the host's scroll position.
        If Not moHost Is Nothing Then
            A.X = LStart.X + moHost.ScrollPos.X
            A.Y = LStart.Y + moHost.ScrollPos.Y
            F.X = LStop.X + moHost.ScrollPos.X
            F.Y = LStop.Y + moHost.ScrollPos.Y
        End If

        'Draw the line itself
        If Arrow Then
            ' With an arrow, the line stops one direction step short of the tip so its end sits
            ' under the head. Fix truncates toward zero, so a direction of (1,-0.5) pulls back by
            ' (1,0).
            B.X = CType(F.X - Fix(X1), Integer)
            B.Y = CType(F.Y - Fix(Y1), Integer)
            G.DrawLine(APen, A, B)
        Else
            G.DrawLine(APen, A, F)
        End If

        'Draw the arrow head
        If Arrow Then
            ' The head is built as a closed path: an optional tip step, two sides, then a line
            ' back to D.
            APth = New System.Drawing.Drawing2D.GraphicsPath()

            E.X = F.X
            E.Y = F.Y
            D.X = E.X
            D.Y = E.Y

            'Line width
            If (miWidth = 2) Or (miWidth = 4) Then
                E.X = F.X
                E.Y = F.Y
                If Y1 > 0 Then
                    C.X = E.X
                    E.X = CType(E.X - Fix(Y1), Integer)
                Else
                    C.X = CType(E.X + Fix(Y1), Integer)
                End If
                If X1 > 0 Then
                    C.Y = CType(E.Y - Fix(X1), Integer)
                Else
                    C.Y = E.Y
                    E.Y = CType(E.Y + Fix(X1), Integer)
                End If
                APth.AddLine(E, C)

                D.X = E.X
                D.Y = E.Y
                E.X = C.X
                E.Y = C.Y
            End If

            ' The first side goes back 3 units and 3 units to one side. Example: width 3, F =
            ' (100,50), direction (1,0), M = 1 gives C = (97,47).
            C.X = CType(E.X - Fix(3 * (X1 - Y1) / M), Integer)
            C.Y = CType(E.Y - Fix(3 * (X1 + Y1) / M), Integer)
            APth.AddLine(E, C)
            E.X = C.X
            E.Y = C.Y

            ' The base runs perpendicular, 6 units long for odd widths and 7.2 (truncated to 7)
            ' for the others. The width 3 example closes the triangle (100,50), (97,47), (97,53).
            ' With width 2, the path becomes (100,49), (97,46), (97,53) and back to (100,50).
            If (miWidth = 1) Or (miWidth = 3) Then
                C.X = CType(E.X - Fix(6 * Y1 / M), Integer)
                C.Y = CType(E.Y + Fix(6 * X1 / M), Integer)
            Else
                C.X = CType(E.X - Fix(7.2 * Y1 / M), Integer)
                C.Y = CType(E.Y + Fix(7.2 * X1 / M), Integer)
            End If
            APth.AddLine(E, C)

            APth.AddLine(C, D)

            ' The head is outlined with a 1-pixel pen, in red when selected, and filled with
            ' miColor.
            APen.Width = 1
            G.DrawPath(APen, APth)
            ABrush = New System.Drawing.SolidBrush(miColor)
            G.FillPath(ABrush, APth)
            ABrush.Dispose()
            APth.Dispose()
        End If

        APen.Dispose()
    End Sub

    '--------------------------------------
    'Return the distance between P and the diagonal line
    '--------------------------------------
    Public Function DistanceToPointDiag(ByVal P As System.Drawing.Point) As Object
        ' The Integer distance comes back boxed in an Object.
        Return DistanceToPoint(P, moStart, moStop)
    End Function

    '-----------------------------------------------------------------
    'Return the distance between P and the no diagonal line
    '-----------------------------------------------------------------
    Public Function DistanceToPointNoDiag(ByVal P As System.Drawing.Point) As Object
        Dim CurrentDistance As Integer
        Dim BestDistance As Integer

        Dim StartX As System.Drawing.Point
        Dim StopX As System.Drawing.Point

        ' Repeats DrawNoDiag's split and width offsets, then keeps the smallest of the three
        ' segment distances. A straight link is measured as one segment.
        If ((moStart.X <> moStop.X) And (moStart.Y <> moStop.Y)) = True Then
            StartX.X = (moStart.X + moStop.X) \ 2
            StartX.Y = moStart.Y
            StopX.X = (moStart.X + moStop.X) \ 2
            StopX.Y = moStop.Y

            BestDistance = DistanceToPoint(P, StartX, StopX)
            If miWidth = 2 Then
                StartX.X = StartX.X + 1
                StopX.X = StopX.X - 1
            ElseIf miWidth = 3 Then
                StartX.X = StartX.X + 2
                StopX.X = StopX.X - 1
            ElseIf miWidth = 4 Then
                StartX.X = StartX.X + 2
                StopX.X = StopX.X - 2
            End If
            CurrentDistance = DistanceToPoint(P, moStart, StartX)
            If CurrentDistance < BestDistance Then
                BestDistance = CurrentDistance
            End If
            CurrentDistance = DistanceToPoint(P, StopX, moStop)
            If CurrentDistance < BestDistance Then
                BestDistance = CurrentDistance
            End If
        Else
            BestDistance = DistanceToPoint(P, moStart, moStop)
        End If

        Return BestDistance
    End Function

    '-------------------------
    'Return the distance between P and the line
    '-------------------------
    Private Function DistanceToPoint(ByVal P As System.Drawing.Point, ByVal LStart As System.Drawing.Point, ByVal LStop As System.Drawing.Point) As Integer
        Dim Point As System.Drawing.Point
        Dim dist As Double, D1 As Double
        ' D1 is the projection of P onto the segment, measured so 0 is LStart and 1 is LStop.
        dist = LineLen(LStart, LStop)
        ' A segment shorter than one unit is treated as the single point LStart, which also keeps
        ' dist * dist away from zero below.
        If dist < 1.0 Then
            Return CType(LineLen(P, LStart), Integer)
        End If
        D1 = ((P.X - LStart.X) * (LStop.X - LStart.X) + (P.Y - LStart.Y) * (LStop.Y - LStart.Y))
        D1 = D1 / (dist * dist)

        ' When the projection falls outside the segment, or within 0.00001 of its start, the
        ' nearer endpoint's distance is returned.
        If D1 < 0.00001 Or D1 > 1.0 Then
            dist = LineLen(P, LStart)
            D1 = LineLen(P, LStop)
            If dist < D1 Then
                Return CType(dist, Integer)
            End If
            Return CType(D1, Integer)
        End If

        ' The foot of the perpendicular. Example: segment (0,0)-(10,0) and P = (4,3) give D1 =
        ' 40/100 = 0.4, so the foot is (4,0) and the distance is 3. Results are rounded to the
        ' nearest Integer.
        Point.X = CType(LStart.X + D1 * (LStop.X - LStart.X), Integer)
        Point.Y = CType(LStart.Y + D1 * (LStop.Y - LStart.Y), Integer)
        Return CType(LineLen(P, Point), Integer)
    End Function

    '-------------------------
    'Return the distance between 2 points
    '-------------------------
    Private Function LineLen(ByVal P1 As System.Drawing.Point, ByVal P2 As System.Drawing.Point) As Double
        ' Euclidean distance computed in Double, so squaring large coordinates cannot overflow
        ' Integer.
        Dim X1 As Double = P1.X
        Dim X2 As Double
        Dim Y1 As Double = P1.Y
        Dim Y2 As Double
        X2 = P2.X
        Y2 = P2.Y
        Return CType(Math.Sqrt((X2 - X1) * (X2 - X1) + (Y2 - Y1) * (Y2 - Y1)), Double)
    End Function

    '-------------------------
    'Show sizers
    '-------------------------
    Public Sub ShowSizers()
        ' Does nothing until Host has set both the host and the sizer. The handles get the same
        ' scroll-shifted positions as the drawn line.
        If ((moSizer Is Nothing) Or (moHost Is Nothing)) = False Then
            Dim A As System.Drawing.Point = New System.Drawing.Point(0, 0)
            Dim B As System.Drawing.Point = New System.Drawing.Point(0, 0)

            A.X = moStart.X + moHost.ScrollPos.X
            A.Y = moStart.Y + moHost.ScrollPos.Y
            B.X = moStop.X + moHost.ScrollPos.X
            B.Y = moStop.Y + moHost.ScrollPos.Y

            moSizer.ShowSizers(A, B)
        End If
    End Sub

    '-------------------------
    'Hide sizers
    '-------------------------
    Public Sub HideSizers()
        If Not moSizer Is Nothing Then moSizer.HideSizers()
    End Sub

    '-------------------------
    'Show start sizer
    '-------------------------
    Public Sub ShowStartSizer()
        ' Shows only the handle at the start point, shifted by the scroll position.
        If ((moSizer Is Nothing) Or (moHost Is Nothing)) = False Then
            Dim A As System.Drawing.Point = New System.Drawing.Point(0, 0)

            A.X = moStart.X + moHost.ScrollPos.X
            A.Y = moStart.Y + moHost.ScrollPos.Y

            moSizer.ShowStartSizer(A)
        End If
    End Sub

    '-------------------------
    'Show end sizer
    '-------------------------
    Public Sub ShowEndSizer()
        ' Shows only the handle at the stop point, shifted by the scroll position.
        If ((moSizer Is Nothing) Or (moHost Is Nothing)) = False Then
            Dim B As System.Drawing.Point = New System.Drawing.Point(0, 0)

            B.X = moStop.X + moHost.ScrollPos.X
            B.Y = moStop.Y + moHost.ScrollPos.Y

            moSizer.ShowEndSizer(B)
        End If
    End Sub

    '-------------------------
    'Drag the sizer
    '-------------------------
    Private Sub moSizer_DragSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles moSizer.DragSizer
        ' Re-raised with Me as sender so a listener such as clsLinkCollection knows which link is
        ' being dragged; Index and coordinates pass through unchanged.
        RaiseEvent DragSizer(Me, Index, X, Y)
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call does any work. Nothing for a Point is the empty point (0,0), so the
        ' points are reset to empty, and the sizer is disposed and released.
        If Not Me.disposedValue Then
            If moStart <> Nothing Then
                moStart = Nothing
            End If
            If moStop <> Nothing Then
                moStop = Nothing
            End If
            If moSizer IsNot Nothing Then
                moSizer.Dispose()
                moSizer = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime that no finalization is needed once Dispose has run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    '-------------------------
    'Release the sizer
    '-------------------------
    Private Sub moSizer_ReleaseSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles moSizer.ReleaseSizer
        ' Re-raises the sizer's release as DragSizerEnd with this link as sender.
        RaiseEvent DragSizerEnd(Me, Index, X, Y)
    End Sub

End Class

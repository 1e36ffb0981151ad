Imports System.Drawing.Drawing2D

''' <summary>
''' A connecting line of the synoptic view. Its points, width, colour, selection, record ID and
''' hit test are 007's clsLink; this adds the end style, the frmSynoptic host and its two handles.
''' </summary>
Public Class clsLine
    Inherits ProgramView.clsLink

    ' The order is that of cmbStyle's items; Synoptic.Format stores the number.
    Public Enum LineEndStyle
        None
        Arrow
        Dot
    End Enum

    Private miEndStyle As LineEndStyle = LineEndStyle.None
    Private moHost As Form
    Private WithEvents moSizer As clsSizerControl

    Public Shadows Event DragSizer(ByVal sender As clsLine, ByVal Index As Integer, ByVal X As Single, ByVal Y As Single)
    Public Shadows Event DragSizerEnd(ByVal sender As clsLine)

    Public Sub New(ByVal PStart As Point, ByVal PStop As Point)
        MyBase.New(PStart, PStop)
        RecordID = -1       ' no row in table Synoptic yet
    End Sub

    Public Sub New(ByVal PStart As Point, ByVal PStop As Point, ByVal Width As Integer, ByVal Color As Color, ByVal EndStyle As LineEndStyle)
        Me.New(PStart, PStop)
        Me.Width = Width
        Me.Color = Color
        miEndStyle = EndStyle
    End Sub

    Public Property EndStyle() As LineEndStyle
        Get
            Return miEndStyle
        End Get
        Set(ByVal Value As LineEndStyle)
            miEndStyle = Value
        End Set
    End Property

    Public Shadows Property Host() As Form
        Get
            Return moHost
        End Get
        Set(ByVal Value As Form)
            moHost = Value
            moSizer = New clsSizerControl(moHost)
        End Set
    End Property

    ' Drawn as clsLink.DrawNoDiag draws it (and as DistanceToPointNoDiag measures it): two
    ' horizontal ends joined by a vertical middle; the end style goes on the last segment.
    Public Overloads Sub DrawNoDiag(ByVal G As Graphics)
        Dim pA As Point = PStart, pB As Point = PStop
        If pA.X <> pB.X And pA.Y <> pB.Y Then
            Dim mA As New Point((pA.X + pB.X) \ 2, pA.Y)
            Dim mB As New Point((pA.X + pB.X) \ 2, pB.Y)
            DrawSegment(G, mA, mB, False)
            Select Case Width
                Case 2
                    mA.X += 1 : mB.X -= 1
                Case 3
                    mA.X += 2 : mB.X -= 1
                Case 4
                    mA.X += 2 : mB.X -= 2
            End Select
            DrawSegment(G, pA, mA, False)
            DrawSegment(G, mB, pB, True)
        Else
            DrawSegment(G, pA, pB, True)
        End If
    End Sub

    Private Sub DrawSegment(ByVal G As Graphics, ByVal A As Point, ByVal B As Point, ByVal LastOne As Boolean)
        Dim c As Color = Color
        ' As in clsLink: a selected line shows red, unless it is being erased in the back colour.
        If Selected And moHost IsNot Nothing AndAlso c <> moHost.BackColor Then c = Drawing.Color.Red
        Using p As New Pen(c, Width), br As New SolidBrush(c)
            G.DrawLine(p, A, B)
            Dim dx As Single = B.X - A.X, dy As Single = B.Y - A.Y
            Dim len As Single = CSng(Math.Sqrt(dx * dx + dy * dy))
            If Not LastOne Or len = 0 Then Exit Sub
            dx /= len : dy /= len
            Dim s As Single = 4 + Width * 2
            If miEndStyle = LineEndStyle.Arrow Then
                G.FillPolygon(br, New PointF() {New PointF(B.X, B.Y), _
                    New PointF(B.X - dx * s - dy * s / 2, B.Y - dy * s + dx * s / 2), _
                    New PointF(B.X - dx * s + dy * s / 2, B.Y - dy * s - dx * s / 2)})
            ElseIf miEndStyle = LineEndStyle.Dot Then
                G.FillEllipse(br, B.X - s / 2, B.Y - s / 2, s, s)
            End If
        End Using
    End Sub

    Public Shadows Sub ShowSizers()
        If moSizer IsNot Nothing Then moSizer.ShowSizers(PStart, PStop)
    End Sub

    Public Shadows Sub HideSizers()
        If moSizer IsNot Nothing Then moSizer.HideSizers()
    End Sub

    Private Sub moSizer_DragSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles moSizer.DragSizer
        RaiseEvent DragSizer(Me, Index, X, Y)
    End Sub

    Private Sub moSizer_ReleaseSizer(ByVal Index As Integer, ByVal X As Single, ByVal Y As Single) Handles moSizer.ReleaseSizer
        RaiseEvent DragSizerEnd(Me)
    End Sub

    ' The handles leave the form with the line.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If moSizer IsNot Nothing Then moSizer.Dispose()
        moSizer = Nothing
        MyBase.Dispose(disposing)
    End Sub
End Class

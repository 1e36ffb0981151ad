''' <summary>
''' Draws a bar gauge. PV and SP are shown as two vertical bars on a shared scale from DispLow to
''' DispHigh, under a header that holds msLpName. All layout is computed again in the Paint handler
''' from the current client size, so the gauge scales when resized. UpdateElement only forces a
''' repaint, and the painter reads PV, SP and msMode fresh each time.
''' </summary>
Public Class synBarG

    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "BarGauge"
        End Get
    End Property

    Public Overrides Sub UpdateElement()
        Me.Refresh()
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub synBarG_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim oBrush As Brush
        Dim oFont As System.Drawing.Font
        Dim ObjPen As System.Drawing.Pen
        Dim ClientRect As System.Drawing.Rectangle = Me.ClientRectangle
        Dim RectWidth As Integer
        Dim KashStart As Integer
        Dim KashEnd As Integer 'these are the vertical y coords for the ticks
        Dim HeaderHeight As Integer
        Dim fltPV As Single
        Dim sDisp As String
        Dim fltScl As Single
        Dim fltLow As Single
        Dim sVal As String
        Dim lPVHeight As Integer
        Dim oRectF As RectangleF
        Dim fltSP As Single

        e.Graphics.FillRectangle(Brushes.Gainsboro, ClientRect)
        ' The header is a sixth of the height, capped at 30 px, and it sets every font size. The
        ' scale runs from KashStart down to KashEnd. At 100×120 the header is 20, KashStart is 33,
        ' KashEnd is 111, and the span is 78.
        HeaderHeight = ClientRect.Height \ 6
        If HeaderHeight > 30 Then HeaderHeight = 30

        KashStart = HeaderHeight * 5 \ 3
        KashEnd = ClientRect.Height * 13 \ 14

        Dim lPVoffset As Integer
        Dim lSPoffset As Integer
        ' The PV column starts at 40% of the width and the SP column at 70%. Each is a fifth of
        ' the width wide: at a width of 100, that is 40 and 70, each 20 wide.
        lPVoffset = ClientRect.Width * 4 \ 10
        lSPoffset = ClientRect.Width * 7 \ 10
        RectWidth = ClientRect.Width \ 5

        ObjPen = New Pen(Color.Black, 1)
        e.Graphics.DrawRectangle(ObjPen, ClientRect.Left, ClientRect.Top, ClientRect.Right - 1, ClientRect.Bottom - 1)
        e.Graphics.DrawLine(ObjPen, ClientRect.Left, ClientRect.Top + HeaderHeight, ClientRect.Right - 1, ClientRect.Top + HeaderHeight)
        ObjPen.Dispose()

        ObjPen = New Pen(Color.Gray, 1)
        'first PV:
        'draw a two-sided bracket for a vertical rect of one fifth of width
        e.Graphics.DrawLine(ObjPen, lPVoffset, KashStart, lPVoffset + RectWidth, KashStart)
        ' A gray top and left edge with a white bottom and right edge gives each column a sunken
        ' look.
        e.Graphics.DrawLine(ObjPen, lPVoffset, KashStart, lPVoffset, KashEnd)
        e.Graphics.DrawLine(ObjPen, lSPoffset, KashStart, lSPoffset + RectWidth, KashStart)
        e.Graphics.DrawLine(ObjPen, lSPoffset, KashStart, lSPoffset, KashEnd)
        ObjPen.Dispose()
        ObjPen = New Pen(Color.White, 1)
        e.Graphics.DrawLine(ObjPen, lPVoffset + 1, KashEnd, lPVoffset + RectWidth, KashEnd)
        e.Graphics.DrawLine(ObjPen, lPVoffset + RectWidth, KashStart + 1, lPVoffset + RectWidth, KashEnd)
        e.Graphics.DrawLine(ObjPen, lSPoffset + 1, KashEnd, lSPoffset + RectWidth, KashEnd)
        e.Graphics.DrawLine(ObjPen, lSPoffset + RectWidth, KashStart + 1, lSPoffset + RectWidth, KashEnd)
        ObjPen.Dispose()

        ObjPen = New Pen(Color.Black, 1)
        'draw the ticks in the middle of the labels on the left, there are six of them (five segments):
        For i As Integer = 0 To 5
            ' The ticks sit at KashStart + span*i\5. With a span of 78 they fall at 33, 48, 64,
            ' 79, 95 and 111.
            e.Graphics.DrawLine(ObjPen, lPVoffset - 4, KashStart + (KashEnd - KashStart) * i \ 5, lPVoffset - 2, KashStart + (KashEnd - KashStart) * i \ 5)
        Next
        ' The header colour shows the mode, compared without regard to case: AUTO is lime green,
        ' OFF red, MANUAL blue, and anything else cyan.
        Select Case UCase(msMode)
            Case "AUTO"
                oBrush = New SolidBrush(System.Drawing.Color.LimeGreen)
            Case "OFF"
                oBrush = New SolidBrush(System.Drawing.Color.Red)
            Case "MANUAL"
                oBrush = New SolidBrush(System.Drawing.Color.Blue)
            Case Else
                oBrush = New SolidBrush(System.Drawing.Color.Cyan)
        End Select
        e.Graphics.FillRectangle(oBrush, ClientRect.Left + 1, ClientRect.Top + 1, ClientRect.Width - 2, HeaderHeight - 1)
        ObjPen.Dispose()
        oBrush.Dispose()

        ' White text is used on the dark red and blue headers, and black on the lighter ones.
        If UCase(msMode) = "MANUAL" Or UCase(msMode) = "OFF" Then
            oBrush = New SolidBrush(Color.White)
        Else
            oBrush = New SolidBrush(Color.Black)
        End If

        oFont = New Font("Arial", HeaderHeight * 3 \ 5, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)

        oRectF = New Rectangle(ClientRect.Left + 2, ClientRect.Top + 2, ClientRect.Width - 2, HeaderHeight - 2)
        e.Graphics.DrawString(msLpName, oFont, oBrush, oRectF)

        oBrush.Dispose()
        oFont.Dispose()

        oBrush = New SolidBrush(Color.Black)
        oFont = New Font("Arial", HeaderHeight * 2 \ 5, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)

        fltScl = DispHigh
        fltLow = DispLow
        sDisp = DispFormat

        For i As Integer = 0 To 5
            ' Labels count down from DispHigh at the top tick to DispLow at the bottom, for
            ' example 100, 80 … 0. Each box is raised by a fifth of the header height so the text
            ' lines up with its tick.
            sVal = Format(fltScl - (fltScl - fltLow) * i / 5, sDisp)
            oRectF = New Rectangle(ClientRect.Left + ClientRect.Width \ 10, ClientRect.Top + KashStart + (KashEnd - KashStart) * i \ 5 - HeaderHeight \ 5, lPVoffset - 4 - ClientRect.Width \ 10, CInt(HeaderHeight / 2))
            e.Graphics.DrawString(sVal, oFont, oBrush, oRectF)
        Next

        ' The column names go below KashEnd. The current values go just under the header, above
        ' their columns.
        oRectF = New Rectangle(ClientRect.Left + lPVoffset + 4, ClientRect.Top + KashEnd, lPVoffset - 4 - ClientRect.Width \ 10, CInt(HeaderHeight / 2))
        e.Graphics.DrawString("PV", oFont, oBrush, oRectF)

        oRectF = New Rectangle(ClientRect.Left + lSPoffset + 4, ClientRect.Top + KashEnd, lPVoffset - 4 - ClientRect.Width \ 10, CInt(HeaderHeight / 2))
        e.Graphics.DrawString("SP", oFont, oBrush, oRectF)

        fltPV = PV
        fltSP = SP

        oRectF = New Rectangle(ClientRect.Left + lPVoffset + 2, ClientRect.Top + HeaderHeight + 2, lPVoffset - 4 - ClientRect.Width \ 10, CInt(HeaderHeight / 2))
        e.Graphics.DrawString(Format(fltPV, sDisp), oFont, oBrush, oRectF)

        oRectF = New Rectangle(ClientRect.Left + lSPoffset + 2, ClientRect.Top + HeaderHeight + 2, lPVoffset - 4 - ClientRect.Width \ 10, CInt(HeaderHeight / 2))
        e.Graphics.DrawString(Format(fltSP, sDisp), oFont, oBrush, oRectF)

        oBrush.Dispose()
        oFont.Dispose()

        'draw the PV
        lPVHeight = CInt((fltPV - fltLow) / (fltScl - fltLow) * (KashEnd - KashStart))
        ' The bar height is the value's share of the range times the span. With a range of 0–100
        ' and a span of 78, a PV of 50 gives 39 px, drawn upward from KashEnd. Heights are clipped
        ' to span-1 so the gray top line stays visible.
        If lPVHeight >= (KashEnd - KashStart) Then lPVHeight = (KashEnd - KashStart) - 1
        ' A value at or below DispLow gives a height of zero or less, so no bar is drawn.
        If lPVHeight > 0 Then
            oBrush = New SolidBrush(Color.Green)
            e.Graphics.FillRectangle(oBrush, lPVoffset + 1, KashEnd - lPVHeight, RectWidth - 1, lPVHeight)
            oBrush.Dispose()
        End If
        ' The SP bar reuses lPVHeight, with the same scaling and clipping, in the SP column.
        lPVHeight = CInt((fltSP - fltLow) / (fltScl - fltLow) * (KashEnd - KashStart))
        If lPVHeight >= (KashEnd - KashStart) Then lPVHeight = (KashEnd - KashStart) - 1
        If lPVHeight > 0 Then
            oBrush = New SolidBrush(System.Drawing.Color.MediumBlue)
            e.Graphics.FillRectangle(oBrush, lSPoffset + 1, KashEnd - lPVHeight, RectWidth - 1, lPVHeight)
            oBrush.Dispose()
        End If
    End Sub
End Class

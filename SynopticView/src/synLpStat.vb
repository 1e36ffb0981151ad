' Draws a loop status faceplate: a coloured header with the loop name, then three rows labelled
' PV, SP and OU with their values in the right half. The mode, name, values and format all come
' from inherited fields (msMode, msLpName, mfPV, mfSP, mfOU, msFormat). UpdateElement only forces
' a repaint, so the Paint handler reads those fields again each time.
Imports System.Drawing.Drawing2D

Public Class synLpStat
    Inherits SynElement

#Region "PROPERTIES"

    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "LoopStatus"
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Refresh repaints at once, so new values show as soon as this returns.
    ''' </summary>
    Public Overrides Sub UpdateElement()
        Me.Refresh()
    End Sub

#End Region

#Region "Paint process"

    Private Sub synLpStat_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Mode matching ignores case, so "auto" and "Auto" both give the green header. Any mode
        ' not listed, including an empty one, falls through to cyan.
        Dim sMode As String = UCase(msMode)
        Dim brushStatus As Brush
        Select Case sMode
            Case "AUTO"
                brushStatus = New SolidBrush(Color.LimeGreen)
            Case "OFF"
                brushStatus = New SolidBrush(Color.Red)
            Case "MANUAL"
                brushStatus = New SolidBrush(Color.Blue)
            Case Else
                brushStatus = New SolidBrush(Color.Cyan)
        End Select

        Dim rectBox As Rectangle = Me.ClientRectangle
        Dim rectBoundsF As RectangleF
        e.Graphics.FillRectangle(Brushes.White, rectBox)
        ' Row boundaries sit at 30%, 53% and 77% of the height, using integer division. For a 100
        ' px high control they land at 30, 53 and 77, giving a 30 px header and rows of 23, 24 and
        ' 23 px.
        Dim y1 As Integer = rectBox.Height * 3 \ 10
        Dim y2 As Integer = rectBox.Height * 53 \ 100
        Dim y3 As Integer = rectBox.Height * 77 \ 100
        Dim myPen As New Pen(Color.Black, 2)
        e.Graphics.DrawRectangle(myPen, rectBox.Left + 1, rectBox.Top + 1, rectBox.Right - 2, rectBox.Bottom - 2)
        e.Graphics.DrawLine(myPen, 0, y1, rectBox.Width - 1, y1)
        myPen.Width = 1
        e.Graphics.DrawLine(myPen, 0, y2, rectBox.Width - 1, y2)
        e.Graphics.DrawLine(myPen, 0, y3, rectBox.Width - 1, y3)
        e.Graphics.DrawLine(myPen, rectBox.Width \ 2, y1, rectBox.Width \ 2, rectBox.Height - 1)
        e.Graphics.FillRectangle(brushStatus, 2, 2, rectBox.Width - 4, y1 - 3)
        myPen.Dispose()
        brushStatus.Dispose()
        ' Header text is white over the red and blue backgrounds and black over green or cyan.
        If sMode = "MANUAL" Or sMode = "OFF" Then
            brushStatus = New SolidBrush(Color.White)
        Else
            brushStatus = New SolidBrush(Color.Black)
        End If
        ' The size is in points, one eighth of the height, so a 100 px control gives 12.5 points.
        Dim myFont As New Font("Arial", rectBox.Height / 8.0F, FontStyle.Regular)
        rectBoundsF = New Rectangle(2, 2, rectBox.Width - 2, y1 - 2)
        e.Graphics.DrawString(msLpName, myFont, brushStatus, rectBoundsF)
        brushStatus.Dispose()
        rectBoundsF = New Rectangle(2, y1 + 2, rectBox.Width \ 2, y2 - y1 - 2)
        e.Graphics.DrawString("PV", myFont, Brushes.Black, rectBoundsF)
        rectBoundsF = New Rectangle(2, y2 + 2, rectBox.Width \ 2, y3 - y2 - 2)
        e.Graphics.DrawString("SP", myFont, Brushes.Black, rectBoundsF)
        rectBoundsF = New Rectangle(2, y3 + 2, rectBox.Width \ 2, rectBox.Height - y3 - 2)
        e.Graphics.DrawString("OU", myFont, Brushes.Black, rectBoundsF)

        rectBoundsF = New Rectangle(rectBox.Width \ 2 + 2, y1 + 2, rectBox.Width \ 2, y2 - y1 - 2)
        e.Graphics.DrawString(Format(mfPV, msFormat), myFont, Brushes.Black, rectBoundsF)
        rectBoundsF = New Rectangle(rectBox.Width \ 2 + 2, y2 + 2, rectBox.Width \ 2, y3 - y2 - 2)
        e.Graphics.DrawString(Format(mfSP, msFormat), myFont, Brushes.Black, rectBoundsF)
        rectBoundsF = New Rectangle(rectBox.Width \ 2 + 2, y3 + 2, rectBox.Width \ 2, rectBox.Height - y3 - 2)
        ' OU ignores msFormat and always shows one decimal; for example, 42.37 becomes "42.4".
        e.Graphics.DrawString(Format(mfOU, "##0.0"), myFont, Brushes.Black, rectBoundsF)
        myFont.Dispose()

    End Sub

#End Region

End Class

' Draws a valve element as a picture with a bordered text band beneath it that shows a tag
' reading. The resize handler splits the client area between the picture and the band. OnPaint
' fills the band and writes the label in the control's Color, and UpdateElement forces that
' repaint. Mouse events on the picture are re-raised as the control's own.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Public Class synValve

    Public Overrides ReadOnly Property CtrlName() As String
    Get
        Return "SynValve"
    End Get
    End Property

    ''' <summary>
    ''' Rebuilt on every paint before it is drawn, so its initial value never shows.
    ''' </summary>
    Dim msTagText As String = "Valve"

    Public Sub New()
        InitializeComponent()
        moPicture = picImage
    End Sub

    Public Overrides Property Color() As System.Drawing.Color
        Get
            Return MyBase.Color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.Color = Value
        End Set
    End Property

    Public Overrides Sub UpdateElement()
        Me.Refresh()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim br As Brush
        Dim fReading As Single
        Dim ft As Font
        Dim p As Pen
        Dim rc As Rectangle

        ' Update Text
        If ((msLpName <> "") And (msLpName <> "none")) Then
            ' Example: name TK1, param SP, mfSP 12.5 and format "0.0" give "TK1.SP: 12.5". PV
            ' leaves out the parameter, and any parameter other than SP or OU reads mfPV.
            If (msParam = "PV") Then
                msTagText = msLpName & ": "
            Else
                msTagText = msLpName & "." & msParam & ": "
            End If
            If (msParam = "SP") Then
                fReading = mfSP
            ElseIf (msParam = "OU") Then
                fReading = mfOU
            Else
                fReading = mfPV
            End If
            msTagText = msTagText & Format(fReading, msFormat)
        Else
            ' An empty name or "none" draws no label, so only the base paint runs.
            msTagText = "Synoptic Tag"
            MyBase.OnPaint(e)
            Exit Sub
        End If

        ' Determine Pos & Size
        rc = New Rectangle(0, picImage.Height + 2, Me.ClientSize.Width, Me.ClientSize.Height - picImage.Height - 2)

        ' Draw the control and border
        e.Graphics.FillRectangle(Brushes.White, rc)

        p = New Pen(Color.Black, 1)
        ' Width and height minus one keep the right and bottom edges inside the band.
        e.Graphics.DrawRectangle(p, rc.Left, rc.Top, rc.Width - 1, rc.Height - 1)
        p.Dispose()

        ' Write Tag to screen
        br = New SolidBrush(MyBase.Color)
        ' Size is (rc.Height * 2) \ 3 pixels. A 100-pixel control keeps a 75-pixel picture, which
        ' leaves a 23-pixel band below the 2-pixel gap and a 15-pixel font.
        ft = New Font("Arial", rc.Height * 2.0! \ 3, FontStyle.Regular, GraphicsUnit.Pixel)
        e.Graphics.DrawString(msTagText, ft, br, rc.Left + 2, rc.Top + 2)

        br.Dispose()
        ft.Dispose()

        MyBase.OnPaint(e)
    End Sub

#Region " Control Event Handling "
    Private Sub synValve_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MakeBkgndTransparent()
    End Sub

    Private Sub synValve_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim Yoffset As Integer

        picImage.Width = Me.ClientSize.Width
        ' The band gets a quarter of the height, capped at 30, so height 200 leaves a 170-pixel
        ' picture.
        Yoffset = Me.ClientSize.Height \ 4
        If Yoffset > 30 Then Yoffset = 30
        picImage.Height = Me.ClientSize.Height - Yoffset
    End Sub

    ' Purpose: Forward mouse events
    Private Sub picImage_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picImage.DoubleClick
        ' Clicks over the picture go to it rather than the control, so each one is passed to the
        ' control's own handler.
        MyBase.OnDoubleClick(e)
    End Sub
    Private Sub picImage_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseDown
        MyBase.OnMouseDown(e)
    End Sub
    Private Sub picImage_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseMove
        MyBase.OnMouseMove(e)
    End Sub
    Private Sub picImage_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseUp
        MyBase.OnMouseUp(e)
    End Sub
#End Region

End Class

' Draws a synoptic element with a picture box across the top and, below it, a white strip that
' shows a loop name and one of its values. The Resize handler sizes the picture box, and OnPaint
' lays the strip into whatever height is left, so each repaint follows the latest resize. The
' constructor hands the picture box to the base class. Load then uses it to make the image
' background transparent. The picture box's mouse events go through the base-class handlers, so
' clicks on background pixels can reach the host form.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Math

Public Class synFilter

    Private msTagText As String = "Filter" ' default text for the tag function block

    ''' <summary>
    ''' Replaces the base class's "base" value with a fixed name for this element type.
    ''' </summary>
    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "SynFilter"
        End Get
    End Property

    Public Overrides Property Color() As System.Drawing.Color
        Get
            Color = MyBase.Color
        End Get
        Set(ByVal Value As System.Drawing.Color)
            MyBase.Color = Value
        End Set
    End Property

    ''' <summary>
    ''' Repainting makes OnPaint read the current PV, SP or OU field again.
    ''' </summary>
    Public Overrides Sub UpdateElement()
        ' just redraw for now....
        Refresh()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' this handles the painting for the main form
        Dim oFilterBox As System.Drawing.Rectangle
        Dim oBrush As System.Drawing.Brush
        Dim oPen As System.Drawing.Pen
        Dim oFont As System.Drawing.Font
        Dim sngOP As Single
        '  evaluate the string for the block name
        If msLpName <> "" And msLpName <> "none" Then
            If (msParam = "PV") Then
                msTagText = msLpName & ": "
            Else
                msTagText = msLpName & "." & msParam & ": "
            End If

            If msParam = "SP" Then
                sngOP = mfSP
            ElseIf msParam = "OU" Then
                sngOP = mfOU
            Else
                sngOP = mfPV
            End If

            msTagText = msTagText & Format(sngOP, msFormat)
        Else
            msTagText = "Synoptic Tag"
            MyBase.OnPaint(e)
            Return
        End If

        ' The strip starts 2 pixels below the picture. For example, client height 200 gives a 170
        ' pixel picture and a strip at 172 that is 28 high.
        oFilterBox = New Rectangle( _
            0, _
            picImage.Height + 2, _
            Me.ClientSize.Width, _
            Me.ClientSize.Height - picImage.Height - 2 _
            )

        ' draw the block - text is not rotated
        e.Graphics.FillRectangle(Brushes.White, oFilterBox)                     ' draw white background
        oPen = New Pen(System.Drawing.Color.Black, 1)
        ' Subtracting 1 from width and height keeps the right and bottom border lines inside the
        ' strip.
        e.Graphics.DrawRectangle(oPen, oFilterBox.Left, oFilterBox.Top, oFilterBox.Width - 1, oFilterBox.Height - 1)
        oPen.Dispose()

        oBrush = New SolidBrush(MyBase.Color)
        ' Font is two thirds of the strip height in whole pixels, at least 1, e.g. 25 * 2 \ 3 = 16.
        oFont = New Font("Arial", Max(1, oFilterBox.Height * 2 \ 3), FontStyle.Regular, GraphicsUnit.Pixel)
        e.Graphics.DrawString(msTagText, oFont, oBrush, oFilterBox.Left + 2, oFilterBox.Top + 2)
        oBrush.Dispose()
        oFont.Dispose()

        MyBase.OnPaint(e)

    End Sub

    ''' <summary>
    ''' Needs moPicture from the constructor and an image in it; the image's top-left pixel colour
    ''' becomes the transparent background.
    ''' </summary>
    Private Sub synFilter_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        MakeBkgndTransparent()
    End Sub

    Private Sub synFilter_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim iPicHt As Integer
        picImage.Width = Me.ClientSize.Width
        ' Height 100 leaves 20 pixels for the strip, while height 200 gives 40, which is capped to
        ' 30.
        iPicHt = Me.ClientSize.Height \ 5   ' 1/5 for the name 
        If (iPicHt > 30) Then
            iPicHt = 30
        End If
        picImage.Height = Me.ClientSize.Height - iPicHt
        ' auto-resize updated in parent
    End Sub

    Private Sub picImage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImage.DoubleClick
        MyBase.OnDoubleClick(e)
    End Sub

    ''' <summary>
    ''' Passes picture clicks through the base transparency test, which hands clicks on background
    ''' pixels to the host form.
    ''' </summary>
    Private Sub picImage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseDown
        MyBase.OnMouseDown(e)
    End Sub

    Private Sub picImage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseMove
        MyBase.OnMouseMove(e)
    End Sub

    Private Sub picImage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseUp
        MyBase.OnMouseUp(e)
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Must follow InitializeComponent, which creates picImage; the base class reads moPicture
        ' for the transparency setup and mouse hit tests.
        moPicture = picImage    ' defines the main picture
    End Sub

End Class

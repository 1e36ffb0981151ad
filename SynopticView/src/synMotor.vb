' Shows a motor image with a one-line tag strip above it that shows the bound loop's value. The
' Resize handler splits the height between the strip and picImage. OnPaint sizes the strip from
' the space left above the image, so painting depends on the layout Resize last set. Mouse and
' double-click events on the image are passed to the base, so the image area behaves like the rest
' of the element.
Imports System.Drawing.Drawing2D

Public Class synMotor
    Inherits SynElement

#Region "Declarations"
    Private msTagText As String = "Motor"
#End Region

#Region "PROPERTIES"

    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "SynMotor"
        End Get
    End Property

    Public Overrides Property Color() As Color
        Get
            Return MyBase.Color
        End Get
        Set(ByVal value As Color)
            MyBase.Color = value
        End Set
    End Property
#End Region

#Region "Methods"
    Public Overrides Sub UpdateElement()
        Me.Refresh()
    End Sub

#End Region

#Region "Paint process"

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' An empty loop name or "none" counts as unbound: only the base paint runs and no tag
        ' strip is drawn.
        If msLpName <> "" And msLpName <> "none" Then
            ' PV shows as just the loop name, and other params as "Loop.Param". Any param other
            ' than SP or OU reads the PV value.
            If msParam = "PV" Then
                Me.msTagText = msLpName & ": "
            Else
                Me.msTagText = msLpName & "." & msParam & ": "
            End If
            Dim fVal As Single
            If msParam = "SP" Then
                fVal = mfSP
            ElseIf msParam = "OU" Then
                fVal = mfOU
            Else
                fVal = mfPV
            End If
            Me.msTagText = msTagText & Format(fVal, msFormat)
        Else
            msTagText = "Synoptic Tag"
            MyBase.OnPaint(e)
            Return
        End If

        ' The strip height is the gap Resize left above the image, minus 2. A 120 px high control
        ' gives a 20 px gap and so an 18 px strip.
        Dim rectBox As Rectangle = New Rectangle(0, 0, Me.ClientSize.Width, Me.ClientSize.Height - picImage.Height - 2)
        e.Graphics.FillRectangle(Brushes.White, rectBox)
        Dim myPen As New Pen(Color.Black, 1)
        e.Graphics.DrawRectangle(myPen, rectBox.Left, rectBox.Top, rectBox.Width - 1, rectBox.Height - 1)
        myPen.Dispose()

        Dim brush As Brush
        brush = New SolidBrush(MyBase.Color)
        Dim font As Font
        ' The pixel font is two thirds of the strip height, rounded down by integer division, so
        ' an 18 px strip gives 12 px text.
        font = New Font("Arial", (rectBox.Height * 2.0F) \ 3, FontStyle.Regular, GraphicsUnit.Pixel)
        e.Graphics.DrawString(msTagText, font, brush, rectBox.Left + 2, rectBox.Top + 2)

        brush.Dispose()
        font.Dispose()

        MyBase.OnPaint(e)

    End Sub

#End Region

#Region "Events"
    Private Sub synMotor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        MakeBkgndTransparent()
    End Sub

    Private Sub synMotor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'set image size to a single fraction of the element size.
        picImage.Width = Me.ClientSize.Width
        ' The strip takes a sixth of the height but never more than 30 px. At 300 px high it is
        ' capped at 30, and the image gets the remaining 270 px below it.
        Dim picHeight As Integer = Me.ClientSize.Height \ 6
        If picHeight > 30 Then
            picHeight = 30
        End If
        picImage.Height = Me.ClientSize.Height - picHeight
        picImage.Top = picHeight
    End Sub

    Private Sub picImage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImage.DoubleClick
        MyBase.OnDoubleClick(e)
    End Sub

    Private Sub picImage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseDown
        MyBase.OnMouseDown(e)
    End Sub

    Private Sub picImage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseMove
        MyBase.OnMouseMove(e)
    End Sub

    Private Sub picImage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picImage.MouseUp
        MyBase.OnMouseUp(e)
    End Sub
#End Region

    ''' <summary>
    ''' moPicture is set after InitializeComponent so that the base receives the picImage that the
    ''' designer code creates.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        moPicture = picImage
    End Sub

End Class

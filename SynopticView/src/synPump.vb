''' <summary>
''' Shows a pump image with a one-line tag strip below it that shows the bound loop's value. Resize
''' sets the image height, and OnPaint places the strip just under the image, so painting depends on
''' the layout Resize last set. Mouse and double-click events on the image are passed to the base,
''' so the image area acts like the rest of the element.
''' </summary>
Public Class synPump
    Inherits SynElement

    Private msTagText As String = "Synoptic Pump"

#Region "PROPERTIES"
    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "SynPump"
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
        ' "none" or an empty loop name counts as unbound: only the base paint runs, with no strip
        ' drawn.
        If msLpName <> "" And msLpName <> "none" Then
            If msParam = "PV" Then
                Me.msTagText = msLpName & ": "
            Else
                Me.msTagText = msLpName & "." & msParam & ": "
            End If
            ' Any param other than SP or OU falls through to the PV value.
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

        ' The strip starts 2 px below the image and fills the remaining height. An 80 px high
        ' control gives a 60 px image and an 18 px strip starting at y=62.
        Dim rectBox As Rectangle = New Rectangle(0, picImage.Height + 2, _
            Me.ClientSize.Width, Me.ClientSize.Height - picImage.Height - 2)
        e.Graphics.FillRectangle(Brushes.White, rectBox)
        Dim myPen As New Pen(Color.Black, 1)
        e.Graphics.DrawRectangle(myPen, rectBox.Left, rectBox.Top, rectBox.Width - 1, rectBox.Height - 1)
        myPen.Dispose()

        Dim brush As Brush
        brush = New SolidBrush(MyBase.Color)
        Dim font As Font
        ' The pixel font is two thirds of the strip height by integer division, so an 18 px strip
        ' gets 12 px text.
        font = New Font("Arial", (rectBox.Height * 2.0F) \ 3, FontStyle.Regular, GraphicsUnit.Pixel)
        e.Graphics.DrawString(msTagText, font, brush, rectBox.Left + 2, rectBox.Top + 2)

        brush.Dispose()
        font.Dispose()

        MyBase.OnPaint(e)

    End Sub
#End Region

#Region "Events"
    Private Sub synPump_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        MakeBkgndTransparent()
    End Sub
    Private Sub synPump_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'set image size to a single fraction of the element size.
        picImage.Width = Me.ClientSize.Width
        ' The strip's share is a quarter of the height, capped at 30 px. At 200 px high the strip
        ' is 30 px and the image gets 170 px.
        Dim picHeight As Integer = Me.ClientSize.Height \ 4
        If picHeight > 30 Then
            picHeight = 30
        End If
        picImage.Height = Me.ClientSize.Height - picHeight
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
    ''' moPicture must be set after InitializeComponent, which creates picImage.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        moPicture = picImage
    End Sub

End Class

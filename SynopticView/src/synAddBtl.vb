''' <summary>
''' Shows a picture with a value strip under it for the item named by msLpName. The Resize handler
''' sizes picImage so that a strip is left below it. OnPaint fills that strip with the name, the
''' parameter and the formatted value, which come from base class fields. Mouse and double-click
''' events on picImage are passed to the base handlers, so clicks on the picture count as clicks on
''' the element. The constructor gives picImage to the base class through moPicture.
''' </summary>
Public Class synAddBtl
    Dim msTagText As String = "AddBtl"

    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "SynAddBtl"
        End Get
    End Property
    Public Overrides Property Color() As System.Drawing.Color
        Get
            Return MyBase.Color
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.Color = value
        End Set
    End Property

    Public Overrides Sub UpdateElement()
        Me.Refresh()
    End Sub

    Private Sub synAddBtl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MakeBkgndTransparent()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim oBrush As Brush
        Dim oFont As System.Drawing.Font
        Dim oPen As System.Drawing.Pen
        Dim orRect As Rectangle
        Dim fValue As Single

        ' With no name, or the name "none", only the base painting runs. msTagText is set to
        ' "Synoptic Tag" but is not drawn here.
        If msLpName <> "" And msLpName <> "none" Then 'can be PV, SP or OU:
            If msParam = "PV" Then
                msTagText = msLpName & ": "
            Else
                msTagText = msLpName & "." & msParam & ": "
            End If

            ' The value follows msParam: "SP" uses mfSP, "OU" uses mfOU, and any other text,
            ' including "PV", falls back to mfPV.
            If msParam = "SP" Then fValue = mfSP _
            Else If msParam = "OU" Then fValue = mfOU Else fValue = mfPV 
            msTagText += Format(fValue, msFormat)
        Else
            msTagText = "Synoptic Tag"
            MyBase.OnPaint(e)
            Exit Sub
        End If

        ' The strip begins 4 px below the picture and fills the rest of the client area. At a
        ' client height of 100, Resize makes the picture 80 high, so the strip spans 84 to 100 and
        ' is 16 px tall.
        orRect = New Rectangle(0, picImage.Height + 4, Me.ClientSize.Width, Me.ClientSize.Height - picImage.Height - 4)
        e.Graphics.FillRectangle(System.Drawing.Brushes.White, orRect)

        oPen = New Pen(Color.Black, 1)
        e.Graphics.DrawRectangle(oPen, orRect.Left, orRect.Top, orRect.Width - 1, orRect.Height - 1)
        oPen.Dispose()

        oBrush = New SolidBrush(MyBase.Color)
        ' The font is two thirds of the strip height, in pixels, and never below 1. A 16 px strip
        ' gives 32\3 = 10 px text.
        oFont = New Font("Arial", Math.Max(1, (orRect.Height * 2.0!) \ 3), FontStyle.Regular, GraphicsUnit.Pixel)

        e.Graphics.DrawString(msTagText, oFont, oBrush, orRect.Left + 2, orRect.Top + 2)

        oBrush.Dispose()
        oFont.Dispose()

        ' The base painting runs after the strip is drawn.
        MyBase.OnPaint(e)
    End Sub

    Private Sub synAddBtl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim iFontSize As Integer

        ' The strip height is a fifth of the client height, capped at 30 px. At a height of 200
        ' the picture is 160 high, and at 400 it is 370 high.
        picImage.Width = Me.ClientSize.Width
        iFontSize = Me.ClientSize.Height \ 5
        If iFontSize > 30 Then iFontSize = 30
        picImage.Height = Me.ClientSize.Height - iFontSize
    End Sub

    Private Sub picImage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImage.DoubleClick
        ' Passes the event on as if it came from the element, so the parent's handlers see clicks
        ' on the picture.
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

    ''' <summary>
    ''' The base class reaches the picture box through moPicture, so it is assigned just after the
    ''' designer creates picImage.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        moPicture = picImage
    End Sub
End Class

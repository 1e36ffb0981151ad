' Paints a bordered text tag that shows one value of the bound loop, or the text "Synoptic Tag"
' when no loop name is set. UpdateElement forces the repaint that rebuilds the text.
Imports System.Drawing.Drawing2D

Public Class synTag
    Inherits SynElement

    Private msTagText As String = "Synoptic Tag"

#Region "PROPERTIES"

    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "SynTag"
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

    Private Sub synTag_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Only an empty loop name counts as unbound here. The text is always "Loop.Param: value",
        ' including for PV, and any param other than SP or OU reads the PV value.
        If msLpName <> "" Then
            Me.msTagText = msLpName & "." & msParam & ": "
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
        End If

        Dim rectBox As Rectangle = Me.ClientRectangle
        e.Graphics.FillRectangle(Brushes.White, rectBox)
        Dim myPen As New Pen(Color.Black, 1)
        e.Graphics.DrawRectangle(myPen, rectBox.Left, rectBox.Top, rectBox.Width - 1, rectBox.Height - 1)
        myPen.Dispose()

        Dim brush As Brush
        brush = New SolidBrush(MyBase.Color)
        Dim font As Font
        ' The pixel font is two thirds of the control height, rounded down, so a 24 px high tag
        ' gets 16 px text.
        font = New Font("Arial", (rectBox.Height * 2.0F) \ 3, FontStyle.Regular, GraphicsUnit.Pixel)
        e.Graphics.DrawString(msTagText, font, brush, rectBox.Left + 2, rectBox.Top + 2)

        brush.Dispose()
        font.Dispose()
    End Sub

#End Region

    ''' <summary>
    ''' Unlike the image elements, no moPicture is assigned here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Math
Imports JalbeLia

''' <summary>
''' Text-only element; it sets no picture, so background clicks are never passed to the editor.
''' </summary>
Public Class synLabel

    Private msLblText As String = "Label"       ' default text for the text label...

    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "SynLabel"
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

    Public Overrides Sub UpdateElement()
        ' just redraw for now...
        Refresh()
    End Sub

    ' returns that property dialog available...
    Public Overrides ReadOnly Property CustomPropertyDialog() As Boolean
        Get
            Return True ' text displays in label 
        End Get
    End Property

    ' shows a dialog to enter text - text appears in label control
    Public Overrides Sub DoCustomPropertyDialog()
        ' display an input box to get the input from the user
        Dim sInput As String = InputBox("Enter label text.", "Synoptic Label", msLblText)
        ' InputBox returns an empty string on Cancel, so an empty result keeps the text.
        If sInput <> "" Then msLblText = sInput
        Refresh()
    End Sub

    ''' <summary>
    ''' Runs from the Paint event, which the base raises after its guide lines, so the white
    ''' fill covers them.
    ''' </summary>
    Private Sub synLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' this handles the painting for the main form

        ' draw the label 
        Dim oFilterBox As System.Drawing.Rectangle
        Dim oBrush As System.Drawing.Brush
        Dim oPen As System.Drawing.Pen
        Dim oFont As System.Drawing.Font

        oFilterBox = Me.ClientRectangle
        e.Graphics.FillRectangle(Brushes.White, oFilterBox)                     ' draw white background
        oPen = New Pen(System.Drawing.Color.Black, 1)
        e.Graphics.DrawRectangle(oPen, oFilterBox.Left, oFilterBox.Top, oFilterBox.Width - 1, oFilterBox.Height - 1)
        oPen.Dispose()

        oBrush = New SolidBrush(MyBase.Color)
        ' Font follows the whole height: the minimum 10 px height gives 6 px text.
        oFont = New Font("Arial", oFilterBox.Height * 2 \ 3, FontStyle.Regular, GraphicsUnit.Pixel)
        e.Graphics.DrawString(msLblText, oFont, oBrush, oFilterBox.Left + 2, oFilterBox.Top + 2)
        oBrush.Dispose()
        oFont.Dispose()

    End Sub
End Class

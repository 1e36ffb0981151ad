' Displays a user-chosen image file that fills the whole element. The file path is kept in Param:
' the setter resolves the path and loads the file, while DoCustomPropertyDialog lets the user pick
' a file and stores its path. Paths under the application folder are stored with the prefix
' "ApplicationInstallPath" in place of Application.StartupPath. The setter then rebuilds the full
' path from the startup folder current at the time the value is set.
Imports System.Drawing.Drawing2D

Public Class synPictureBox
    Inherits SynElement

#Region "PROPERTIES"
    Public Overrides ReadOnly Property CtrlName() As String
        Get
            Return "UserPic"
        End Get
    End Property

    Public Overrides ReadOnly Property CustomPropertyDialog() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Property Param() As String
        Get
            Return MyBase.Param
        End Get
        Set(ByVal value As String)
            If MyBase.Param <> value Then
                'if parameter does not change do not reload the bitmap because 
                'this will cause flicker
                MyBase.Param = value
                ' An empty value is stored but loads nothing, so the current image stays in place.
                If msParam <> "" Then
                    ' The prefix is 22 characters long, and the remainder is appended to the
                    ' startup path. For example, "ApplicationInstallPath\img\a.png" loads
                    ' StartupPath & "\img\a.png".
                    If Strings.Left(msParam, 22) = "ApplicationInstallPath" Then
                        If System.IO.File.Exists(Application.StartupPath & Strings.Right(msParam, Len(msParam) - 22)) Then
                            picImage.Load(Application.StartupPath & Strings.Right(msParam, Len(msParam) - 22))
                            Me.MakeBkgndTransparent()
                        Else
                            ' A missing file only produces an informational message. Param keeps
                            ' the new value and the old image stays.
                            MsgBox("The picture file " & Application.StartupPath & _
                                Strings.Right(msParam, Len(msParam) - 22) & " was not found.", vbInformation, "MellaVia Synoptic View")
                        End If
                    Else
                        If System.IO.File.Exists(msParam) Then
                            picImage.Load(msParam)
                            Me.MakeBkgndTransparent()
                        Else
                            MsgBox("The picture file " & msParam & " was not found.", vbInformation, "MellaVia Synoptic View")
                        End If
                    End If
                End If
            End If
        End Set
    End Property

#End Region

#Region "Methods"
    Public Overrides Sub DoCustomPropertyDialog()
        Using myDialog As New OpenFileDialog()
        myDialog.Title = "Select Picture File"
        myDialog.InitialDirectory = CurDir()
        myDialog.Filter = "Image Files (*.gif; *.jpg; *.jpeg; *.bmp; *.wmf; *.png)|*.gif; *.jpg; *.jpeg; *.bmp; *.wmf; *.png"
        If myDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim sFileName As String = myDialog.FileName
            ' InStr returning 1 means the chosen path begins with the startup folder, so only that
            ' leading folder is replaced by the prefix.
            If InStr(sFileName, Application.StartupPath) = 1 Then
                ' Writing msParam directly skips the Param setter, so the file is loaded here
                ' instead.
                Me.msParam = "ApplicationInstallPath" & Strings.Right(sFileName, Len(sFileName) - Len(Application.StartupPath))
                picImage.Load(sFileName)
            Else
                msParam = sFileName
                picImage.Load(msParam)
            End If
            If msParam <> "" Then
                MakeBkgndTransparent()
            End If
        End If
        End Using
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Unlike the motor and pump elements, the image here takes the full client area.
    ''' </summary>
    Private Sub synPictureBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        'set image size to a single fraction of the element size.
        picImage.Width = Me.ClientSize.Width
        picImage.Height = Me.ClientSize.Height
    End Sub

    Private Sub picImage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picImage.DoubleClick
        'raise the event for clicking for the UserPic element
        MyBase.OnDoubleClick(e)
    End Sub

    ''' <summary>
    ''' Mouse events on the image are passed to the base handlers, because the image covers the
    ''' element and receives them first.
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
#End Region

    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        moPicture = picImage
    End Sub

End Class

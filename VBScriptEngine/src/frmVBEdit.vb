''' <summary>
''' Script editor opened by clsScriptEng.Edit. A plain text box stands in for the syntax editor
''' control, which is not available. OK accepts the text only after it compiles.
''' </summary>
Public Class frmVBEdit
    Private msAppPath As String
    Private moEngine As clsScriptEng
    Private mbReadOnly As Boolean = False
    Private mbCancel As Boolean = True

    Public Sub New(ByVal AppPath As String)
        InitializeComponent()
        msAppPath = AppPath
    End Sub

    'Engine used to check the script before it is accepted
    Public Property Engine() As clsScriptEng
        Get
            Return moEngine
        End Get
        Set(ByVal value As clsScriptEng)
            moEngine = value
        End Set
    End Property

    'Script text, with CRLF line ends as the engine counts them
    Public Property ScriptText() As String
        Get
            Return Replace(Replace(txtScript.Text, vbCrLf, vbLf), vbLf, vbCrLf)
        End Get
        Set(ByVal value As String)
            txtScript.Text = value
            txtScript.Select(0, 0)
        End Set
    End Property

    Public Property ReadOnlyMode() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal value As Boolean)
            mbReadOnly = value
            txtScript.ReadOnly = value
        End Set
    End Property

    'True unless the user left the editor with OK
    Public ReadOnly Property Cancel() As Boolean
        Get
            Return mbCancel
        End Get
    End Property

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'Compile reports its own errors to the user; the editor stays open until the script compiles
        If Not mbReadOnly AndAlso moEngine IsNot Nothing Then
            If Not moEngine.Compile(ScriptText, True) Then Exit Sub
        End If
        mbCancel = False
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        mbCancel = True
        Me.Close()
    End Sub
End Class

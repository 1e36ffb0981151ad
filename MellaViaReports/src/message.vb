''' <summary>The wait window FrmReport shows while it prepares a report: 003's messagefrm.</summary>
Public Class message
    Inherits DataLog.messagefrm

    Public Sub New(ByVal Msg As String, ByVal n As Integer, ByVal ErrLog As JalbeLia)
        MyBase.New(Msg)
    End Sub
End Class

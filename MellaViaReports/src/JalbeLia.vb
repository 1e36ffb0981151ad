''' <summary>
''' 004's logger under the bare name FrmReport gives it (there "JalbeLia" alone would name 004's
''' namespace).
''' </summary>
Public Class JalbeLia
    Inherits Global.JalbeLia.JalbeLia

    Public Sub New(ByVal LogFile As String, ByVal LogHeader As String, ByVal Append As Boolean)
        MyBase.New(LogFile, LogHeader, Append)
    End Sub
End Class

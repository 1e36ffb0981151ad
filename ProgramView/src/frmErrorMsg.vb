''' <summary>
''' Declares a class with no members or behaviour of its own.
''' </summary>
Public Class frmErrorMsg

End Class

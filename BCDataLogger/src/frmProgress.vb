''' <summary>
''' Declares a form class that adds no members or behavior of its own.
''' </summary>
Public Class frmProgress

End Class

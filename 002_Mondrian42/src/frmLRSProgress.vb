''' <summary>
''' Declares a class whose body adds no members or event handlers of its own.
''' </summary>
Public Class frmLRSProgress

End Class

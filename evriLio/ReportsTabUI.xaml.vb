''' <summary>
''' Declares the class ReportsTabUI, which adds no members or behaviour of its own.
''' </summary>
Public Class ReportsTabUI
End Class

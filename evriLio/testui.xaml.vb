''' <summary>
''' Declares the TestUI view class, which adds no members of its own.
''' </summary>
Public Class TestUI


End Class

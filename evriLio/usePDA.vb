''' <summary>
''' Whether the keyboard's ".5" key is enabled.
''' </summary>
Public Class usePDA
    Public Shared ReadOnly Property Value As Boolean = True
End Class

Imports System.Windows.Controls
''' <summary>
''' Wraps the content of a button template.
''' </summary>
Public Class WrapHoverControl
    Inherits ContentControl
End Class

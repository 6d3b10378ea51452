Imports System.Windows.Controls
''' <summary>
''' A column of the items written inside it.
''' </summary>
Public Class Toolbar
    Inherits ItemsControl
    Public Property IsReadOnly As Boolean
End Class

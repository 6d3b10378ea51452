''' <summary>
''' Adds no members; everything this view shows is declared in its XAML markup.
''' </summary>
Public Class SearchTabUI
End Class

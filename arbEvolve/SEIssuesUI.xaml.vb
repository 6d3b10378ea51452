''' <summary>
''' Declares no members; the view's layout and bindings live only in its XAML markup.
''' </summary>
Public Class SEIssuesUI
End Class

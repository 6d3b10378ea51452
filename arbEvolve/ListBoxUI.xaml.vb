''' <summary>
''' Code-behind class for its XAML view; it declares no members here.
''' </summary>
Public Class ListBoxUI
End Class

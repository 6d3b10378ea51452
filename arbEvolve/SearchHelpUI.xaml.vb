''' <summary>
''' Has no code of its own, so the view's behaviour comes from its XAML markup and bindings.
''' </summary>
Public Class SearchHelpUI
End Class

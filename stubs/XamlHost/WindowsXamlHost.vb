' Stand-in for the Windows Community Toolkit's WindowsXamlHost (hosts a UWP control in WPF). A
' stand-in: it only holds the UWP child and shows nothing.
Namespace Microsoft.Toolkit.Wpf.UI.XamlHost
    Public Class WindowsXamlHost
        Inherits System.Windows.FrameworkElement

        Public Property Child As Global.Windows.UI.Xaml.UIElement
    End Class
End Namespace

Imports mivoNor
Imports System.Windows
Imports System.Windows.Controls
Partial Public Class TreeNumberUI
    Inherits UserControl


    ''' <summary>
    ''' Only loads the XAML; no items, bindings or handlers are set on the combo box here.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class

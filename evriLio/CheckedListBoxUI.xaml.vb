' A WPF user control exposes its item source, selected item and checked-display flag as dependency
' properties, so XAML on the control can bind them, and each CLR property only forwards to
' GetValue or SetValue on its registered key.
Imports System.Windows
Imports System.Windows.Controls

Public Class CheckedListBoxUI
    Inherits UserControl

    ' DependencyProperties enable binding values in XAML.
    ' https://msdn.microsoft.com/en-us/library/ms771568(v=vs.110).aspx
    ' https://wpf-tutorial.com/dependency-properties/dependency-property-values/
    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty =
        DependencyProperty.Register("ItemsSource", GetType(Object), GetType(CheckedListBoxUI), New PropertyMetadata(Nothing))
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty =
        DependencyProperty.Register("SelectedItem", GetType(Object), GetType(CheckedListBoxUI), New PropertyMetadata(Nothing))
    ''' <summary>
    ''' ShowChecked defaults to True, so an instance with no value set reports checked display on.
    ''' </summary>
    Public Shared ReadOnly ShowCheckedProperty As DependencyProperty =
        DependencyProperty.Register("ShowChecked", GetType(Boolean), GetType(CheckedListBoxUI), New PropertyMetadata(True))

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' WPF bindings and XAML set the registered property directly rather than through these
    ''' wrappers, so any logic added to a setter would not run for bound values.
    ''' </summary>
    Public Property ItemsSource As Object
        Get
            Return GetValue(ItemsSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Property SelectedItem As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property
    Public Property ShowChecked As Boolean
        Get
            Return GetValue(ShowCheckedProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowCheckedProperty, value)
        End Set
    End Property

End Class

' A user control exposing ItemsSource as a dependency property; content written between its XAML
' tags becomes ItemsSource through the ContentProperty attribute.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Automation.Peers
Imports Microsoft.Win32

''' <summary>
''' Interaction logic for SurveyListUI.xaml
''' </summary>
<ContentProperty("ItemsSource")> Public Class SurveyListUI
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Typed as Object, so any collection or single value may be assigned; it is Nothing until set.
    ''' </summary>
    Public Property ItemsSource() As Object
        Get
            Return Me.GetValue(ItemsSourceProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(Object), GetType(SurveyListUI), New PropertyMetadata(Nothing))


End Class

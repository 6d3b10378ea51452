' A captioned user control with an open slot: content written between its XAML tags fills
' InputArea, and Label holds the caption, both as dependency properties so either can be bound.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

''' <summary>
''' Interaction logic for SetupCheckboxUI.xaml
''' </summary>
<ContentProperty("InputArea")> Public Class SetupCheckboxUI
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Typed as Object so the slot accepts any element or value; it reads as Nothing until set.
    ''' </summary>
    Public Property InputArea() As Object
        Get
            Return Me.GetValue(InputAreaProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(InputAreaProperty, value)
        End Set
    End Property

    Public Shared ReadOnly InputAreaProperty As DependencyProperty = DependencyProperty.Register("InputArea", GetType(Object), GetType(SetupCheckboxUI), New PropertyMetadata(Nothing))

    Public Property Label() As String
        Get
            Return Me.GetValue(LabelProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(SetupCheckboxUI), New PropertyMetadata(Nothing))

End Class

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Partial Public Class QuestionsUI
    Inherits UserControl
    ''' <summary>
    ''' Registered as attached, but only the instance wrapper is provided.
    ''' </summary>
    Public Shared ReadOnly QuestionsProperty As DependencyProperty = DependencyProperty.RegisterAttached(
        "Questions", GetType(Object), GetType(QuestionsUI), New UIPropertyMetadata(Nothing))
    ''' <summary>
    ''' Holds any object; with no value set, the getter returns Nothing from the registered default.
    ''' </summary>
    Public Property Questions As Object
        Set(value As Object)
            ' XAML and bindings write QuestionsProperty directly, so code added to this setter
            ' would not run for them.
            SetValue(QuestionsProperty, value)
        End Set
        Get
            Return GetValue(QuestionsProperty)
        End Get
    End Property
    ''' <summary>
    ''' Vertical applies until Orientation is set.
    ''' </summary>
    Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.RegisterAttached(
         "Orientation", GetType(Object), GetType(QuestionsUI), New UIPropertyMetadata(Orientation.Vertical))
    ''' <summary>
    ''' The property is registered as Object, so the getter converts the stored value back to
    ''' Orientation on return.
    ''' </summary>
    Public Property Orientation As Orientation
        Set(value As Orientation)
            ' Assigning here stores the value on this control, replacing the Vertical default for
            ' it.
            SetValue(OrientationProperty, value)
        End Set
        Get
            Return GetValue(OrientationProperty)
        End Get
    End Property

End Class

' A labelled container control. Child content written inside the element in XAML goes into Items,
' and setting Items through its property copies the same object into ItemsDisplay. It also carries
' a Label, an IsComboContainer flag and a RequiredName key. Each change of RequiredName is passed,
' together with the control itself, to Required.SetName.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports mivoNor

<ContentProperty("Items")> Partial Public Class DataLabelUI
    Inherits UserControl

    ''' <summary>
    ''' Plain Boolean dependency property with default False and no change callback.
    ''' </summary>
    Public Shared ReadOnly IsComboContainerProperty As DependencyProperty _
           = DependencyProperty.Register("IsComboContainer", GetType(Boolean), GetType(DataLabelUI), New PropertyMetadata(False))
    Public Property IsComboContainer As Boolean
        Set(ByVal value As Boolean)
            [SetValue](IsComboContainerProperty, value)
        End Set
        Get
            Return GetValue(IsComboContainerProperty)
        End Get
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(Object), GetType(DataLabelUI), New PropertyMetadata(Nothing))
    Public Property Label As Object
        Get
            Return GetValue(LabelProperty)
        End Get
        Set(ByVal value As Object)
            [SetValue](LabelProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Named by the ContentProperty attribute on the class, so child content placed between the
    ''' control's tags in XAML is assigned here.
    ''' </summary>
    Public Shared ReadOnly ItemsProperty As DependencyProperty = DependencyProperty.Register("Items", GetType(Object), GetType(DataLabelUI), New PropertyMetadata(Nothing))
    Public Property Items As Object
        Get
            Return GetValue(ItemsProperty)
        End Get
        Set(ByVal value As Object)
            [SetValue](ItemsProperty, value)
            ' Runs right after the value is stored, so ItemsDisplay holds the same object as Items
            ' after each assignment made through this property.
            ItemsDisplay = Me.Items
        End Set
    End Property
    Public Shared ReadOnly ItemsDisplayProperty As DependencyProperty = DependencyProperty.Register("ItemsDisplay", GetType(Object), GetType(DataLabelUI), New PropertyMetadata(Nothing))
    Public Property ItemsDisplay As Object
        Get
            Return GetValue(ItemsDisplayProperty)
        End Get
        Set(ByVal value As Object)
            [SetValue](ItemsDisplayProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Defaults to FieldKeys.Unknown. NameChanged is registered here and runs whenever the
    ''' effective value changes, whether the change comes from the setter, a binding or a style; it
    ''' does not run for the initial default.
    ''' </summary>
    Public Shared ReadOnly RequiredNameProperty As DependencyProperty = DependencyProperty.Register(
           "RequiredName",
           GetType(FieldKeys),
           GetType(DataLabelUI),
           New UIPropertyMetadata(FieldKeys.Unknown, New PropertyChangedCallback(AddressOf NameChanged)))
    Public Property RequiredName As FieldKeys
        Get
            Return CInt(GetValue(RequiredNameProperty))
        End Get
        Set(ByVal value As FieldKeys)
            SetValue(RequiredNameProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' Reads the key back through the instance property instead of e.NewValue, which holds the same
    ''' value by the time the callback runs. It then hands the control and that key to
    ''' Required.SetName.
    ''' </summary>
    Private Shared Sub NameChanged(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Required.SetName(sender, CType(sender, DataLabelUI).RequiredName)
    End Sub
End Class

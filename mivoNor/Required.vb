Imports System.Windows

''' <summary>
''' Ties input controls to their field keys. Once the field definitions are loaded, a control
''' whose field is hidden ("n/a") for the survey type is collapsed, and shown again otherwise.
''' </summary>
Public Class Required
    Public Shared ReadOnly NameProperty As DependencyProperty = DependencyProperty.RegisterAttached("Name", GetType(FieldKeys), GetType(Required), New PropertyMetadata(FieldKeys.Unknown))
    Private Shared _keys As FieldKeyDictionary
    Private Shared ReadOnly Elements As New List(Of WeakReference)

    Public Shared Sub SetName(element As DependencyObject, key As FieldKeys)
        If element.ReadLocalValue(NameProperty) Is DependencyProperty.UnsetValue Then Elements.Add(New WeakReference(element))
        element.SetValue(NameProperty, key)
        Apply(element)
    End Sub

    Public Shared Sub LoadDictionary(keys As FieldKeyDictionary)
        _keys = keys
        RefreshDictionary()
    End Sub

    ''' <summary>Applies the current field levels again to every control still alive.</summary>
    Public Shared Sub RefreshDictionary()
        Elements.RemoveAll(Function(w) Not w.IsAlive)
        For Each w In Elements.ToArray
            Dim element = TryCast(w.Target, DependencyObject)
            If element IsNot Nothing Then Apply(element)
        Next
    End Sub

    Private Shared Sub Apply(element As DependencyObject)
        Dim def As Field.FieldKeyDefinition = Nothing
        If _keys Is Nothing OrElse Not TypeOf element Is UIElement OrElse Not _keys.TryGetValue(CType(element.GetValue(NameProperty), FieldKeys), def) Then Exit Sub
        element.SetCurrentValue(UIElement.VisibilityProperty, If(def.IsVisible, System.Windows.Visibility.Visible, System.Windows.Visibility.Collapsed))
    End Sub
End Class

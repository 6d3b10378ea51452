Imports System.Windows
Imports System.Windows.Controls
Imports mivoNor

''' <summary>
''' Interaction logic for SetupUI.xaml
''' </summary>
Public Class SetupUI
    Inherits UserControl


    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' One filter is shared by every lookup CollectionViewSource in this control. A null item
    ''' is kept, and so is an item with no ID property.
    ''' </summary>
    Private Sub CollectionViewSource_Filter(sender As System.Object, e As System.Windows.Data.FilterEventArgs)
        If e.Item Is Nothing Then
            e.Accepted = True
        Else
            ' Here you could use anything from the item in order to decide if it accepted.
            Dim [property] As System.Reflection.PropertyInfo = e.Item.GetType.GetProperty("ID")

            ' CInt of Nothing gives 0, so an item whose ID is null is kept. Only an ID
            ' converting to 1 is hidden.
            If Not ([property] Is Nothing) AndAlso CInt([property].GetValue(e.Item)) = 1 Then
                ' Note: if we haven't found the property we don't filter as the property
                ' might be in an other collection.
                e.Accepted = False
            Else
                e.Accepted = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The Settings tab lists the yes/no settings: the items bound to a Boolean setting.
    ''' </summary>
    Private Sub YesNoSettings_Filter(sender As Object, e As System.Windows.Data.FilterEventArgs)
        e.Accepted = TypeOf e.Item Is SettingItem AndAlso CType(e.Item, SettingItem).SettingType Is GetType(Boolean)
    End Sub

    ''' <summary>
    ''' The Folders tab lists the folder and file settings.
    ''' </summary>
    Private Sub FolderSettings_Filter(sender As Object, e As System.Windows.Data.FilterEventArgs)
        e.Accepted = TypeOf e.Item Is FileSettingItem
    End Sub

    ''' <summary>
    ''' The Settings tab also lists the settings picked from a list.
    ''' </summary>
    Private Sub DropdownSettings_Filter(sender As Object, e As System.Windows.Data.FilterEventArgs)
        e.Accepted = TypeOf e.Item Is DropdownSettingItem
    End Sub

    ''' <summary>
    ''' The Fields tab has a column per survey type (SurveyCount, headed by its SurveyDescription);
    ''' each cell picks the field's level for it (Field.Required(i)) from the field's RequiredFields.
    ''' </summary>
    Private Sub FieldsGrid_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles FieldsGrid.DataContextChanged
        Dim fields As Field.Collection = TryCast(e.NewValue, Field.Collection)
        If fields Is Nothing Then Exit Sub
        While FieldsGrid.Columns.Count > 1
            FieldsGrid.Columns.RemoveAt(1)
        End While
        For i As Integer = 0 To fields.SurveyCount - 1
            Dim combo As New FrameworkElementFactory(GetType(ComboBox))
            combo.SetBinding(ComboBox.ItemsSourceProperty, New System.Windows.Data.Binding("RequiredFields"))
            combo.SetBinding(ComboBox.SelectedItemProperty, New System.Windows.Data.Binding("[" & i & "]"))
            FieldsGrid.Columns.Add(New DataGridTemplateColumn With {.Header = fields.SurveyDescription(i), .CellTemplate = New DataTemplate With {.VisualTree = combo}})
        Next
    End Sub

End Class

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports mivoNor
''' <summary>
''' An input whose control is one of this part's own tree controls, chosen by Input.
''' </summary>
Public Class TreeBespokeInput
    Inherits TreeInput
    Public Enum Inputs
        TreeNumber
        ReadOnlyString
        TPO
        TPOApplications
        Species
        DataInput
        Heights
        Compass
        CrownBreak
        Trunks
        Incursion
        Distance
        Structures
        Category
        Comments
        RiskScore
        PestAndDisease
        Locations
        Works
        ReInspection
        ReadOnlyCurrency
        ReadOnlyInteger
        Attributes
        Photos
        TreePlanted
    End Enum
    Public Property Input As Inputs
    ''' <summary>
    ''' For a typed risk comments input, the key of its comment type.
    ''' </summary>
    Public Property CommentTypeKey As String
    Public Sub New(dataProperty As String, requiredName As FieldKeys)
        MyBase.New(dataProperty, requiredName)
    End Sub
    Public Sub New(dataProperty As String, requiredNames() As FieldKeys)
        MyBase.New(dataProperty, requiredNames)
    End Sub

    ''' <summary>
    ''' The object the control edits: the data property without a trailing ".Summary", so
    ''' "CurrentTreeSurvey.Comments.Summary" gives "CurrentTreeSurvey.Comments".
    ''' </summary>
    Private ReadOnly Property ItemsPath As String
        Get
            If DataProperty.EndsWith(".Summary") Then Return DataProperty.Substring(0, DataProperty.Length - 8)
            Return DataProperty
        End Get
    End Property

    Public Overrides Function UserControlFactory() As FrameworkElement
        Select Case Input
            Case Inputs.TreeNumber
                Return New TreeNumberUI
            Case Inputs.Species
                Return New TreeSpeciesInputUI
            Case Inputs.Heights
                Return New TreeHeightUI
            Case Inputs.CrownBreak
                Return New TreeCrownBreakUI
            Case Inputs.Trunks
                Return New TreeTrunksUI
            Case Inputs.RiskScore
                Return New TreeRiskScoreUI
            Case Inputs.Locations
                Return New TreeLocationsUI
            Case Inputs.Photos
                Return New TreePhotosUI
            Case Inputs.Structures
                Dim ui As New TreeStructureUI
                BindCombo(ui.StructuralComboBox, DataProperty, "CurrentTreeSurvey.Structurals")
                Return ui
            Case Inputs.Compass
                Dim ui As New CompassUI With {.IsMandatory = IsMandatory}
                CompassUI.SetRequiredName(ui, RequiredNames(0))
                ui.SetBinding(CompassUI.DataProperty, ItemsPath)
                Return ui
            Case Inputs.Comments
                Dim ui As New TreeCommentsUI
                If CommentTypeKey Is Nothing Then
                    ui.SetBinding(TreeCommentsUI.CommentsProperty, ItemsPath)
                Else
                    ui.SetBinding(TreeCommentsUI.CommentsProperty, New Binding("CurrentTreeSurvey") With {.Converter = New RiskCommentsByTypeConverter, .ConverterParameter = CommentTypeKey})
                End If
                Return ui
            Case Inputs.DataInput
                Dim ui As New QuestionsUI
                ui.SetBinding(QuestionsUI.QuestionsProperty, ItemsPath)
                Return ui
            Case Inputs.TPOApplications, Inputs.Works, Inputs.Attributes, Inputs.PestAndDisease
                ' An item is edited, and the collection's NewItem entered, through the item's own
                ' form (an attribute or a pest: its DropdownValue picked from its DropdownValues);
                ' Add starts the next one.
                Dim form As New FrameworkElementFactory(If(Input = Inputs.Works, GetType(TreeWorkUI), If(Input = Inputs.TPOApplications, GetType(TPOApplicationUI), GetType(ComboBox))))
                If form.Type Is GetType(ComboBox) Then
                    form.SetBinding(Selector.SelectedItemProperty, New Binding("DropdownValue"))
                    ' The list is given directly (every item's DropdownValues), so a DataContext cleared
                    ' for a moment on a tree change clears the selection only, not the chosen value.
                    form.SetValue(ItemsControl.ItemsSourceProperty, If(Input = Inputs.Attributes, CObj(aEStatic.ArbStaticData.Attributes), aEStatic.ArbStaticData.PestAndDiseases))
                End If
                Dim ui As New TreeItemListUI With {.WrapDisplay = WrapDisplay, .CanEdit = True, .Edit = New DataTemplate With {.VisualTree = form}}
                ui.SetBinding(TreeItemListUI.ItemsSourceProperty, ItemsPath)
                Dim entry As New DockPanel
                Dim add As New Button With {.Content = "Add"}
                add.SetBinding(Button.CommandProperty, ItemsPath & ".AddItemCommand")
                DockPanel.SetDock(add, Dock.Right)
                entry.Children.Add(add)
                Dim newItem As New ContentPresenter With {.ContentTemplate = ui.Edit}
                newItem.SetBinding(ContentPresenter.ContentProperty, ItemsPath & ".NewItem")
                entry.Children.Add(newItem)
                ui.Footer = entry
                Return ui
            Case Inputs.Category
                Return BindCombo(New ComboBox, "CurrentTreeSurvey.Category", "CurrentTreeSurvey.Categories")
            Case Inputs.Incursion
                Return BindCombo(New ComboBox, DataProperty, "CurrentTreeSurvey.RPAIncursionPercentages")
            Case Inputs.TreePlanted
                Dim combo = BindCombo(New ComboBox, "TreeStatus", Nothing)
                combo.ItemsSource = aEStatic.ArbStaticData.TreeStatuses
                Return combo
            Case Inputs.TPO
                ' TPO is typed or picked from the site's TPO references.
                Dim combo = BindCombo(New ComboBox With {.IsEditable = True}, Nothing, "TPOReferences")
                combo.SetBinding(ComboBox.TextProperty, "TPO")
                Return combo
            Case Inputs.Distance
                Dim bx As New TextBox
                bx.SetBinding(TextBox.TextProperty, "CurrentTreeSurvey.DistanceToBuilding")
                Return bx
            Case Inputs.ReInspection
                Dim dp As New DatePicker
                dp.SetBinding(DatePicker.SelectedDateProperty, "CurrentTreeSurvey.ReInspectionDate")
                Return dp
        End Select
        ' The read-only inputs show the data property as text.
        Dim b As New Binding(DataProperty) With {.Mode = BindingMode.OneWay}
        If Input = Inputs.ReadOnlyCurrency Then b.StringFormat = "{0:C}"
        If Input = Inputs.ReadOnlyInteger Then b.StringFormat = "{0:N0}"
        Dim tb As New TextBlock
        tb.SetBinding(TextBlock.TextProperty, b)
        Return tb
    End Function

    ''' <summary>
    ''' Binds the combo's selection and list, each only when its path is given, with auto-tab.
    ''' </summary>
    Private Function BindCombo(combo As ComboBox, selectedPath As String, itemsPath As String) As ComboBox
        If selectedPath IsNot Nothing Then combo.SetBinding(Selector.SelectedItemProperty, selectedPath)
        If itemsPath IsNot Nothing Then combo.SetBinding(ItemsControl.ItemsSourceProperty, itemsPath)
        TreeComboBoxInput.SetAutoTab(combo)
        Return combo
    End Function
End Class

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
''' <summary>
''' The header of the species list: the box that searches the tree's species list, and the species
''' it finds, where picking one adds it to the tree.
''' </summary>
Public Class TreeSpeciesUI
    Inherits UserControl
    Public ReadOnly Property SearchSpeciesTextBox As New TextBox
    Public ReadOnly Property FoundSpeciesListBox As New ListBox
    Public Sub New()
        SearchSpeciesTextBox.SetBinding(TextBox.TextProperty, New Binding("Species.SpeciesSearch") With {.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
        FoundSpeciesListBox.SetBinding(ItemsControl.ItemsSourceProperty, "Species.ListSpecies")
        FoundSpeciesListBox.SetBinding(Selector.SelectedItemProperty, "Species.NewSpeciesSpecies")
        FoundSpeciesListBox.SetBinding(VisibilityProperty, New Binding("Species.ShowSpeciesList") With {.Converter = New BooleanToVisibilityConverter})
        Dim panel As New StackPanel
        panel.Children.Add(SearchSpeciesTextBox)
        panel.Children.Add(FoundSpeciesListBox)
        Content = panel
    End Sub
End Class

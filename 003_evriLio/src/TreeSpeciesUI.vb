Imports System.Windows.Controls
''' <summary>
''' The header of the species list: the box that searches the tree's species list.
''' </summary>
Public Class TreeSpeciesUI
    Inherits UserControl
    Public ReadOnly Property SearchSpeciesTextBox As New TextBox
    Public Sub New()
        SearchSpeciesTextBox.SetBinding(TextBox.TextProperty, "Species.SpeciesSearch")
        Content = SearchSpeciesTextBox
    End Sub
End Class

' Raises SpeciesSelected when the button is clicked, when the list box selection changes, or when
' the bound view model reports a non-null SpeciesSummary. The view model is tracked through the
' WithEvents field VM, which DataContextChanged keeps in step with the data context. Quantity
' boxes swap "0" for an empty field while focused and put "0" back if left empty.
Imports mivoNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Reflection
Partial Public Class TreeSpeciesInputUI
    Inherits UserControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'commented out so that selection change causing button click isnt necessary,
    'uncomment to restore button press to select specie
    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)

        RaiseEvent SpeciesSelected(Me, New EventArgs) 'CAUSING RE-ENTERY

    End Sub

    Private Sub ListBox_Selected(sender As Object, e As RoutedEventArgs)

        RaiseEvent SpeciesSelected(Me, New EventArgs) 'CAUSING RE-ENTERY

    End Sub

    Private Sub TreeSpeciesInputUI_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

        ' Clearing VM detaches the PropertyChanged handler, so a previous view model no longer
        ' raises events here.
        If Me.DataContext Is Nothing Then VM = Nothing : Return

        VM = TryCast(Me.DataContext, INotifyPropertyChanged)

    End Sub

    Private WithEvents VM As INotifyPropertyChanged

    Private Sub VM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles VM.PropertyChanged

        If e.PropertyName <> "SpeciesSummary" Then Return

        ' SpeciesSummary is looked up on the runtime type, because the INotifyPropertyChanged
        ' interface does not declare it.
        Dim propertyInfo As PropertyInfo = VM.GetType().GetProperty("SpeciesSummary")
        Dim propertyvalue = propertyInfo.GetValue(VM)

        If (propertyvalue Is Nothing) Then Return

        Dim listHeader As TreeSpeciesUI = TryCast(SpeciesList.Header, TreeSpeciesUI)

        If listHeader Is Nothing Then Return

        ' The sender is the header's search text box rather than this control, and the event fires
        ' only when the header is a TreeSpeciesUI.
        RaiseEvent SpeciesSelected(listHeader.SearchSpeciesTextBox, New EventArgs) 'CAUSING RE-ENTERY

    End Sub

    Public Event SpeciesSelected(sender As Object, e As EventArgs)

    Private Sub EditQuantity_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim txtBox As TextBox = TryCast(sender, TextBox)
        If txtBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtBox.Text) Then
            ' Only the exact text "0" is cleared, so "00" or " 0" stay as typed.
            If txtBox.Text = "0" Then
                txtBox.Text = ""
            End If

        End If
    End Sub

    Private Sub EditQuantity_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim txtBox As TextBox = TryCast(sender, TextBox)
        If txtBox IsNot Nothing AndAlso String.IsNullOrEmpty(txtBox.Text) Then
            txtBox.Text = "0"
        End If
    End Sub
End Class

' A user control wrapping a grid, named SetupGrid in its markup, that shows the object in Data.
' ShowScore switches the grid's Score column on and off through a change callback, so changing the
' property at any time updates the column.
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for SetupGridUI.xaml
''' </summary>
Public Class SetupGridUI
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Data() As Object
        Get
            Return Me.GetValue(DataProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(DataProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Object), GetType(SetupGridUI), New PropertyMetadata(Nothing))

    Public Property ShowScore() As Boolean
        Get
            Return Me.GetValue(ShowScoreProperty)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(ShowScoreProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The change callback ShowScoreChanged is registered on ShowScore.
    ''' WPF does not run it for the default False, only when the value changes.
    ''' </summary>
    Public Shared ReadOnly ShowScoreProperty As DependencyProperty = DependencyProperty.Register("ShowScore", GetType(Boolean), GetType(SetupGridUI), New PropertyMetadata(False, AddressOf ShowScoreChanged))

    ''' <summary>
    ''' Reads the new value back through ShowScore rather than from e and sets the Score column's
    ''' IsVisible to match: True shows it, False hides it. Any exception, such as from a grid
    ''' without a Score column, is caught and dropped, so setting the property never fails.
    ''' </summary>
    Private Shared Sub ShowScoreChanged(ByVal obj As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Try

            If Not CType(obj, SetupGridUI).ShowScore Then
                CType(obj, SetupGridUI).SetupGrid.Columns("Score").IsVisible = False
            Else
                CType(obj, SetupGridUI).SetupGrid.Columns("Score").IsVisible = True
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class

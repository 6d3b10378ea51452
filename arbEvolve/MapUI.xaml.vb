''' <summary>
''' The site plan: the Eyeshot model drawn by aEDrawing, whose view model is this control's
''' DataContext (MapVM). The model inherits the same DataContext.
''' </summary>
Public Class MapUI
    Private ReadOnly drawing As evriLio.aEDrawing

    Public Sub New()
        InitializeComponent()
        drawing = New evriLio.aEDrawing(esModel)
    End Sub

    Private Sub MapUI_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        drawing.ViewModel = TryCast(DataContext, System.ComponentModel.INotifyPropertyChanged)
    End Sub

    ''' <summary>
    ''' The plan zooms to the tree chosen in the list, the current tree.
    ''' </summary>
    Private Sub ZoomToTree_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim map = TryCast(DataContext, MapVM)
        If map IsNot Nothing AndAlso map.CurrentSurvey IsNot Nothing AndAlso map.CurrentSurvey.CurrentTree IsNot Nothing Then map.CurrentSurvey.CurrentTree.ZoomToTree()
    End Sub

    ''' <summary>
    ''' The button's Tag names the direction.
    ''' </summary>
    Private Sub ZoomFurthest_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        drawing.ZoomFurthest([Enum].Parse(GetType(evriLio.aEDrawing.FurthestDirection), DirectCast(sender, System.Windows.FrameworkElement).Tag))
    End Sub

    ''' <summary>
    ''' A plan with nothing drawn has no group to go to; the error is logged.
    ''' </summary>
    Private Sub ZoomNextIsland_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        Try
            islandText.Text = drawing.ZoomNextIsland()
        Catch ex As Exception
            mivoNor.EH.Log(ex)
        End Try
    End Sub
End Class

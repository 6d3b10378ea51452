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
End Class

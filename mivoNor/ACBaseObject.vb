Imports System.ComponentModel

''' <summary>
''' Base for bindable objects that are not database items.
''' </summary>
Public MustInherit Class ACBaseObject
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class

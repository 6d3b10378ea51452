Imports System.ComponentModel

Imports mivoNor


''' <summary>
''' Base class for bindable objects. The name passed to OnPropertyChanged must match the property
''' exactly, or bindings will not update.
''' </summary>
Public Class IACNotifyPropertyChanged
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Announces a change to a property to all bound objects
    ''' </summary>
    Protected Sub OnPropertyChanged(propertyName As String)
        ' The sender is always the object whose property changed.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

End Class

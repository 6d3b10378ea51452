Imports System.ComponentModel

''' <summary>
''' Wraps an item with its own checked state for the checked lists.
''' </summary>
Public Class SelectableObject(Of T)
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Item As T

    Private _IsSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            _IsSelected = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsSelected"))
        End Set
    End Property

    Public Class Collection
        Inherits List(Of SelectableObject(Of T))
    End Class
End Class

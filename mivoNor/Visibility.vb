''' <summary>
''' The description also serves as UniqueKey, so two items with the same description share one
''' unique key.
''' </summary>
Public Class Visibility
    Inherits DBClasses.DBC_Visibility
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "Visibility"
    Public Overrides Property Description As String
        Get
            Return VisibilityDescription
        End Get
        Set(ByVal value As String)
            ' Description wraps VisibilityDescription, and the setter raises the change
            ' notification under the name "Description" rather than the wrapped field's name.
            VisibilityDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "Vi"
    ''' <summary>
    ''' Key wraps VisibilityKey, and its setter raises no change notification, unlike Description.
    ''' </summary>
    Public Overrides Property Key As String
        Get
            Return VisibilityKey
        End Get
        Set(ByVal value As String)
            VisibilityKey = value
        End Set
    End Property
    ''' <summary>
    ''' UniqueKey changes whenever Description is set.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    ''' <summary>
    ''' Collection adds nothing to the inherited DBC_Visibility.Collection.
    ''' </summary>
    Class Collection
        Inherits DBClasses.DBC_Visibility.Collection
    End Class
End Class

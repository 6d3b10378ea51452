''' <summary>
''' Maps the generated location record onto the common lookup members, with Description over
''' LocationDescription, Key over LocationKey, prefix "Lo" and XML group "Location".
''' </summary>
Public Class Location
    Inherits DBClasses.DBC_Location
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Location"

    Public Overrides Property Description() As String
        Get
            Return LocationDescription
        End Get
        Set(ByVal value As String)
            LocationDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Lo"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return LocationKey
        End Get
        Set(ByVal value As String)
            LocationKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so locations with equal descriptions share one unique key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_Location.Collection

    End Class
End Class

''' <summary>
''' Maps the generated location reference point record onto the common lookup members, with prefix
''' "LRP". Unlike the other lookup classes here, it implements no IUniqueKey and has no UniqueKey.
''' </summary>
Public Class LocationReferencePoint
    Inherits DBClasses.DBC_LocationReferencePoint

    Public Overrides ReadOnly Property XMLGroupName As String = "LocationReferencePoints"

    Public Overrides Property Description() As String
        Get
            Return LocationReferencePointDescription
        End Get
        Set(ByVal value As String)
            LocationReferencePointDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "LRP"
        End Get
    End Property

    ''' <summary>
    ''' The key lives in LocationReferencePointKey, and setting it raises no change notice.
    ''' </summary>
    Public Overrides Property Key() As String
        Get
            Return LocationReferencePointKey
        End Get
        Set(ByVal value As String)
            LocationReferencePointKey = value
        End Set
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_LocationReferencePoint.Collection

    End Class
End Class

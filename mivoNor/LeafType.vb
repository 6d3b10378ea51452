''' <summary>
''' Maps the generated leaf type record onto the common lookup members, with Description over
''' LeafTypeDescription, Key over LeafTypeKey, prefix "LT" and XML group "Leaf".
''' </summary>
Public Class LeafType
    Inherits DBClasses.DBC_LeafType
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Leaf"

    Public Overrides Property Description() As String
        Get
            Return LeafTypeDescription
        End Get
        Set(ByVal value As String)
            LeafTypeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "LT"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return LeafTypeKey
        End Get
        Set(ByVal value As String)
            LeafTypeKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so leaf types described alike share one unique key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_LeafType.Collection

    End Class
End Class

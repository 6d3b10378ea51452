''' <summary>
''' Maps the generated cultural value record onto the common lookup members, with Description over
''' CulturalValueDescription, Key over CulturalValueKey, prefix "CV" and XML group "Cultural".
''' </summary>
Public Class CulturalValue
    Inherits DBClasses.DBC_CulturalValue
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Cultural"

    Public Overrides Property Description() As String
        Get
            Return CulturalValueDescription
        End Get
        Set(ByVal value As String)
            CulturalValueDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "CV"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return CulturalValueKey
        End Get
        Set(ByVal value As String)
            CulturalValueKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so two values with equal descriptions give the same unique key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_CulturalValue.Collection
    End Class
End Class

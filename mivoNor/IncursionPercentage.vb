''' <summary>
''' Maps the generated incursion percentage record onto the common lookup members, with Description
''' over IncursionPercentageDescription, Key over IncursionPercentageKey, prefix "IP" and XML group
''' "IncursionPercentage".
''' </summary>
Public Class IncursionPercentage
    Inherits DBClasses.DBC_IncursionPercentage
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "IncursionPercentage"

    Public Overrides Property Description() As String
        Get
            Return IncursionPercentageDescription
        End Get
        Set(ByVal value As String)
            IncursionPercentageDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "IP"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return IncursionPercentageKey
        End Get
        Set(ByVal value As String)
            IncursionPercentageKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so two rows described alike give one unique key even when their
    ''' keys differ.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_IncursionPercentage.Collection

    End Class
End Class

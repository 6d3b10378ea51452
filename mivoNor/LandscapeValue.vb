''' <summary>
''' Maps the generated landscape value record onto the common lookup members, with Description over
''' LandscapeValueDescription, Key over LandscapeValueKey, prefix "LV" and XML group "Value".
''' </summary>
Public Class LandscapeValue
    Inherits DBClasses.DBC_LandscapeValue
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Value"

    Public Overrides Property Description() As String
        Get
            Return LandscapeValueDescription
        End Get
        Set(ByVal value As String)
            LandscapeValueDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "LV"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return LandscapeValueKey
        End Get
        Set(ByVal value As String)
            LandscapeValueKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            ' Reads the field directly rather than through Description. Both give the same text
            ' here, so equal descriptions share a key.
            Return LandscapeValueDescription
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_LandscapeValue.Collection

    End Class
End Class

''' <summary>
''' Wraps the weather record's description and key fields behind the overridden Description and Key
''' properties, and reuses Description as the unique key.
''' </summary>
Public Class Weather
    Inherits DBClasses.DBC_Weather
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "Weather"
    Public Overrides Property Description As String
        Get
            Return WeatherDescription
        End Get
        Set(value As String)
            WeatherDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "We"
    Public Overrides Property Key As String
        Get
            Return WeatherKey
        End Get
        Set(value As String)
            WeatherKey = value
        End Set
    End Property
    Public WriteOnly Property WeatherFull As String
        Set(value As String)
            ' An empty value returns early and leaves both names unchanged.
            If value = "" Then Return
            ' Order matters here: the current description is saved as WeatherShortName before it
            ' is replaced, so assigning WeatherFull twice stores the first full text as the short
            ' name.
            WeatherShortName = Description
            Description = value
        End Set
    End Property
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Class Collection
        Inherits DBClasses.DBC_Weather.Collection
    End Class
End Class

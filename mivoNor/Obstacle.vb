''' <summary>
''' Maps the generated obstacle record onto the common lookup members, with Description over
''' ObstacleDescription, Key over ObstacleKey, prefix "Ob" and XML group "Obstacles".
''' </summary>
Public Class Obstacle
    Inherits DBClasses.DBC_Obstacle
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Obstacles"

    Public Overrides Property Description() As String
        Get
            Return ObstacleDescription
        End Get
        Set(ByVal value As String)
            ObstacleDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Ob"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return ObstacleKey
        End Get
        Set(ByVal value As String)
            ObstacleKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so obstacles that share a description share one unique key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_Obstacle.Collection


    End Class
End Class

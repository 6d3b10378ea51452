''' <summary>
''' Fits the generated compass direction record to the common lookup members. Description and Key
''' read and write CompassDirectionDescription and CompassDirectionShortName, and the prefix is
''' "Dir".
''' </summary>
Public Class CompassDirection
    Inherits DBClasses.DBC_CompassDirection
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "CompassDirections"

    Public Overrides Property Description() As String
        Get
            Return CompassDirectionDescription
        End Get
        Set(ByVal value As String)
            CompassDirectionDescription = value
            ' Notifies under the overriding name. The Key setter below raises no such notice.
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Dir"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return CompassDirectionShortName
        End Get
        Set(ByVal value As String)
            CompassDirectionShortName = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the short name, whereas UniqueKey uses the description, so two directions sharing a
    ''' description get the same unique key.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Key
    End Function

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_CompassDirection.Collection


    End Class
End Class

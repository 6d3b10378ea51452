' Holds a compass-direction lookup made up of a short name and a description, and maps it to and
' from webApi.CompassDirection. Unlike the neighbouring classes, its setters store values
' directly, with no equality check, no validation and no OnPropertyChanged. It also has no deleted
' flag, no TS and no audit fields.
Namespace DBClasses
Public MustInherit Class DBC_CompassDirection
    Inherits IQStaticItem

#Region "Field Variables"

    Private _CompassDirectionShortName As String = ""
    Private _CompassDirectionDescription As String = ""

#End Region

#Region "Base Properties"


    Public Property CompassDirectionShortName() As String
        Get
            Return _CompassDirectionShortName
        End Get
        Set(ByVal value As String)
            ' No OnPropertyChanged is raised here, so listeners that depend on that notification
            ' never see edits to this property, including edits made by SetAPIModel.
            _CompassDirectionShortName = value
        End Set
    End Property

    Public Property CompassDirectionDescription() As String
        Get
            Return _CompassDirectionDescription
        End Get
        Set(ByVal value As String)
            _CompassDirectionDescription = value
        End Set
    End Property

    Public Function GetAPIModel() As webApi.CompassDirection
        Dim api As New webApi.CompassDirection
        api.id = ID
        api.compassDirectionShortName = CompassDirectionShortName
        api.compassDirectionDescription = CompassDirectionDescription
        Return api
    End Function

    Public Shared Function SetAPIModel(ByVal api As webApi.CompassDirection) As CompassDirection
        Dim itm As New CompassDirection
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Copies the ID and both names onto itm and returns it. Because there is no equality check, a
    ''' Nothing string from the API is stored as is, replacing the initial "".
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CompassDirection, ByVal itm As CompassDirection) As CompassDirection
        itm.ID = api.id
        itm.CompassDirectionShortName = api.compassDirectionShortName
        itm.CompassDirectionDescription = api.compassDirectionDescription
        Return itm
    End Function

    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of CompassDirection)

    End Class

#End Region

End Class
End Namespace

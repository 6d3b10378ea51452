' Ties the plant type lookup record into the shared base members. Description and Key forward to
' PlantTypeDescription and PlantTypeKey with no extra checks, Prefix is "PT" and the XML group is
' "PlantType".
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class PlantType
    Inherits DBClasses.DBC_PlantType
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "PlantType"
    Public Overrides Property Description As String
        Get
            Return PlantTypeDescription
        End Get
        Set(value As String)
            PlantTypeDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return PlantTypeKey
        End Get
        Set(value As String)
            PlantTypeKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "PT"
    ''' <summary>
    ''' Uses the description rather than the key as the unique identity.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_PlantType.Collection

    End Class

End Class

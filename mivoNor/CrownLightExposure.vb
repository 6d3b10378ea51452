' Maps the shared Description and Key members of the base record onto the crown light exposure
' fields, with prefix "CLE" and XML group "CrownLightExposure". The nested Collection adds nothing
' to its base list type.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class CrownLightExposure
    Inherits DBClasses.DBC_CrownLightExposure
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "CrownLightExposure"
    Public Overrides Property Description As String
        Get
            Return CrownLightExposureDescription
        End Get
        Set(value As String)
            CrownLightExposureDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return CrownLightExposureKey
        End Get
        Set(value As String)
            CrownLightExposureKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "CLE"
    ''' <summary>
    ''' Returns Description, so a renamed entry also gets a new unique key while Key stays the same.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_CrownLightExposure.Collection

    End Class

End Class

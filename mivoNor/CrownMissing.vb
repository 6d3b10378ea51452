' Adapts the crown missing lookup record to the common base members. Description and Key read and
' write the CrownMissing fields directly, Prefix is "CM", and XML items go under the
' "CrownMissing" group.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class CrownMissing
    Inherits DBClasses.DBC_CrownMissing
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "CrownMissing"
    Public Overrides Property Description As String
        Get
            Return CrownMissingDescription
        End Get
        Set(value As String)
            CrownMissingDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return CrownMissingKey
        End Get
        Set(value As String)
            CrownMissingKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "CM"
    ''' <summary>
    ''' The description text serves as the IUniqueKey value, and Key plays no part in it.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_CrownMissing.Collection

    End Class

End Class

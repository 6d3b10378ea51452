' Wraps the generated crown dieback record so the base class's generic Description, Key and Prefix
' members map onto its own description and key fields. XML output is grouped under "CrownDieback".
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class CrownDieback
    Inherits DBClasses.DBC_CrownDieback
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "CrownDieback"
    Public Overrides Property Description As String
        Get
            Return CrownDiebackDescription
        End Get
        Set(value As String)
            CrownDiebackDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return CrownDiebackKey
        End Get
        Set(value As String)
            CrownDiebackKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "CD"
    ''' <summary>
    ''' Uniqueness is judged by the description text, not the key, so two entries with the same
    ''' description give the same unique key.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_CrownDieback.Collection

    End Class

End Class

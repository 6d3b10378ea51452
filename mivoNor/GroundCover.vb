' Exposes the ground cover lookup record through the base Description and Key members, which pass
' straight through to the GroundCover fields. It uses prefix "GC" and the XML group "GroundCover".
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class GroundCover
    Inherits DBClasses.DBC_GroundCover
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "GroundCover"
    Public Overrides Property Description As String
        Get
            Return GroundCoverDescription
        End Get
        Set(value As String)
            GroundCoverDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return GroundCoverKey
        End Get
        Set(value As String)
            GroundCoverKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "GC"
    ''' <summary>
    ''' Identity for IUniqueKey is the description, so a blank description gives a blank unique key.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_GroundCover.Collection

    End Class

End Class

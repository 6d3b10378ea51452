' Presents the safe remaining life expectancy lookup record through the base Description and Key
' members, each a direct pass-through to its own field. It uses prefix "SRLE" and XML group
' "SafeRemainingLifeExpectancy", and its Collection type adds no members.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class SafeRemainingLifeExpectancy
    Inherits DBClasses.DBC_SafeRemainingLifeExpectancy
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "SafeRemainingLifeExpectancy"
    Public Overrides Property Description As String
        Get
            Return SafeRemainingLifeExpectancyDescription
        End Get
        Set(value As String)
            SafeRemainingLifeExpectancyDescription = value
        End Set
    End Property
    Public Overrides Property Key As String
        Get
            Return SafeRemainingLifeExpectancyKey
        End Get
        Set(value As String)
            SafeRemainingLifeExpectancyKey = value
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "SRLE"
    ''' <summary>
    ''' Unique identity comes from Description, so two entries that differ only in Key produce the
    ''' same unique key.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Class Collection
        Inherits DBClasses.DBC_SafeRemainingLifeExpectancy.Collection

    End Class

End Class

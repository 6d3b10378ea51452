' Connects the recommended start record to the base members, with Description and Key forwarding
' to its own fields and XML output grouped as "WorksStarts". Only the Description setter raises a
' property change notification.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class WorkRecommendedStart
    Inherits DBClasses.DBC_WorkRecommendedStart
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "WorksStarts"
    Public Overrides Property Description As String
        Get
            Return WorkRecommendedStartDescription
        End Get
        Set(value As String)
            WorkRecommendedStartDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "WRS"
    Public Overrides Property Key As String
        Get
            Return WorkRecommendedStartKey
        End Get
        Set(value As String)
            WorkRecommendedStartKey = value
        End Set
    End Property

    ''' <summary>
    ''' Description doubles as the unique key, so entries with equal descriptions cannot be told
    ''' apart by it.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_WorkRecommendedStart.Collection


    End Class


End Class

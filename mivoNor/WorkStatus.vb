' Adapts the work status record to the base members with XML group "WorkStatus" and prefix "WS".
' The Description setter stores the text and raises a "Description" change, and Key maps to
' WorkStatusKey.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class WorkStatus
    Inherits DBClasses.DBC_WorkStatus
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "WorkStatus"
    Public Overrides Property Description As String
        Get
            Return WorkStatusDescription
        End Get
        Set(value As String)
            WorkStatusDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "WS"
    Public Overrides Property Key As String
        Get
            Return WorkStatusKey
        End Get
        Set(value As String)
            WorkStatusKey = value
        End Set
    End Property

    ''' <summary>
    ''' Keyed on the description text, so renaming a status changes its unique key while Key stays
    ''' the same.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_WorkStatus.Collection


    End Class


End Class

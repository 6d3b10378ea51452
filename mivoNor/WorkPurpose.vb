' Maps the work purpose record onto the base members with XML group "WorksTypes" and prefix "WPu".
' Setting Description also raises a "Description" change notification, while Key is a plain
' pass-through.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class WorkPurpose
    Inherits DBClasses.DBC_WorkPurpose
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "WorksTypes"
    Public Overrides Property Description As String
        Get
            Return WorkPurposeDescription
        End Get
        Set(value As String)
            WorkPurposeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "WPu"
    Public Overrides Property Key As String
        Get
            Return WorkPurposeKey
        End Get
        Set(value As String)
            WorkPurposeKey = value
        End Set
    End Property

    ''' <summary>
    ''' The unique key follows the description, so it changes whenever Description is set.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_WorkPurpose.Collection


    End Class


End Class

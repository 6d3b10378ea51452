' Maps the repeat option record onto the base members with prefix "WRO" and XML group
' "WorksRepeats". Description writes WorkRepeatDescription and then notifies "Description", while
' Key sets WorkRepeatKey without notification.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel

Public Class WorkRepeatOption
    Inherits DBClasses.DBC_WorkRepeatOption
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "WorksRepeats"
    Public Overrides Property Description As String
        Get
            Return WorkRepeatDescription
        End Get
        Set(value As String)
            WorkRepeatDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "WRO"
    Public Overrides Property Key As String
        Get
            Return WorkRepeatKey
        End Get
        Set(value As String)
            WorkRepeatKey = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Description, and no separate notification is raised for UniqueKey when the
    ''' description changes.
    ''' </summary>
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_WorkRepeatOption.Collection


    End Class


End Class

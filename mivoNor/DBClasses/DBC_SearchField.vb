' Holds one SearchField row and maps it to and from webApi.SearchField. Unlike the other item
' types here, its setters store the value directly, with no equality check, no validation and no
' change notification. GetAPIModel and the SetAPIModel overloads copy the same five values in
' opposite directions.
Option Strict On
Imports System
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the SearchField table.
''' </summary>
''' <remarks>This item inherits the generic IQStaticItem class.</remarks>
Public MustInherit Class DBC_SearchField
    Inherits IQStaticItem
    Public Property SearchFieldShortName() As String
        Get
            Return _SearchFieldShortName
        End Get
        Set(ByVal value As String)
            ' Each setter here assigns without raising OnPropertyChanged, so bound listeners are
            ' not told about changes, including those made by SetAPIModel. Nothing is also stored
            ' as given.
            _SearchFieldShortName = value
        End Set
    End Property
    Private _SearchFieldShortName As String = ""
    Public Property SearchFieldDescription() As String
        Get
            Return _SearchFieldDescription
        End Get
        Set(ByVal value As String)
            _SearchFieldDescription = value
        End Set
    End Property
    Private _SearchFieldDescription As String = ""
    Public Property SearchFieldType() As String
        Get
            Return _SearchFieldType
        End Get
        Set(ByVal value As String)
            _SearchFieldType = value
        End Set
    End Property
    Private _SearchFieldType As String = ""
    Public Property SqlFieldName() As String
        Get
            Return _SqlFieldName
        End Get
        Set(ByVal value As String)
            _SqlFieldName = value
        End Set
    End Property
    Private _SqlFieldName As String = ""
    ''' <summary>
    ''' Copies the base ID and the four text properties into a new webApi.SearchField.
    ''' </summary>
    Public Function GetAPIModel() As webApi.SearchField
        Dim itm As New webApi.SearchField
        itm.id = ID
        itm.searchFieldShortName = SearchFieldShortName
        itm.searchFieldDescription = SearchFieldDescription
        itm.searchFieldType = SearchFieldType
        itm.sqlFieldName = SqlFieldName
        Return itm
    End Function
    Public Shared Function SetAPIModel(api As webApi.SearchField) As SearchField
        Dim itm As New SearchField
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Plain field copies. Because the setters do no checks, any incoming value, including Nothing
    ''' or an over-long string, is stored. Returns the item passed in.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SearchField, itm As SearchField) As SearchField
        itm.ID = api.id
        itm.SearchFieldShortName = api.searchFieldShortName
        itm.SearchFieldDescription = api.searchFieldDescription
        itm.SearchFieldType = api.searchFieldType
        itm.SqlFieldName = api.sqlFieldName
        Return itm
    End Function
    Public MustInherit Class Collection
    Inherits IQStaticItem.Collection(Of SearchField)
    End Class
End Class
End Namespace

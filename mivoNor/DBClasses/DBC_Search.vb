' Holds one saved Search row derived from IQItem and converts it to and from webApi.Search.
' Property setters return early on unchanged values and raise OnPropertyChanged otherwise. Only
' the name, description and key pass through Validation.ValidateText. GetAPIModel and the
' SetAPIModel overloads copy the same eight values in opposite directions.
Option Strict On
Imports System
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the Search table.
''' </summary>
''' <remarks>This item inherits the generic IQItem class.</remarks>
Public MustInherit Class DBC_Search
    Inherits IQItem
    Public Property SearchShortName() As String
        Get
            Return _SearchShortName
        End Get
        Set(ByVal value As String)
            ' A Nothing assigned while the field is "" is ignored, because string = treats them as
            ' equal. Otherwise the value is stored once ValidateText accepts 0 to 50 characters.
            If _SearchShortName = value Then Return
            Validation.ValidateText(value, "Search Short Name", 0, 50)
            _SearchShortName = value
            OnPropertyChanged("SearchShortName")
        End Set
    End Property
    Private _SearchShortName As String = ""
    Public Property SearchDescription() As String
        Get
            Return _SearchDescription
        End Get
        Set(ByVal value As String)
            If _SearchDescription = value Then Return
            Validation.ValidateText(value, "Search Description", 0, 100)
            _SearchDescription = value
            OnPropertyChanged("SearchDescription")
        End Set
    End Property
    Private _SearchDescription As String = ""
    Public Property SearchKey() As String
        Get
            Return _SearchKey
        End Get
        Set(ByVal value As String)
            If _SearchKey = value Then Return
            Validation.ValidateText(value, "Search Key", 0, 50)
            _SearchKey = value
            OnPropertyChanged("SearchKey")
        End Set
    End Property
    Private _SearchKey As String = ""
    ''' <summary>
    ''' Unlike the other text properties, Search has no ValidateText call, so a value of any length
    ''' is stored as given.
    ''' </summary>
    Public Property Search() As String
        Get
            Return _Search
        End Get
        Set(ByVal value As String)
            If _Search = value Then Return
            _Search = value
            OnPropertyChanged("Search")
        End Set
    End Property
    Private _Search As String = ""
    Public Property CreatedDate() As Date
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As Date)
            If _CreatedDate = value Then Return
            _CreatedDate = value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property
    ''' <summary>
    ''' Set to Now when the object is created.
    ''' </summary>
    Private _CreatedDate As Date = Now
    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreatedByUserID = value Then Return
            _CreatedByUserID = value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property
    ''' <summary>
    ''' Has no initializer, so new Search items start with user ID 0.
    ''' </summary>
    Private _CreatedByUserID As Integer
    Public Property IsPublic() As Boolean
        Get
            Return _IsPublic
        End Get
        Set(ByVal value As Boolean)
            If _IsPublic = value Then Return
            _IsPublic = value
            OnPropertyChanged("IsPublic")
        End Set
    End Property
    Private _IsPublic As Boolean
    ''' <summary>
    ''' Creates a new webApi.Search and copies the base ID plus all seven properties into it.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Search
        Dim itm As New webApi.Search
        itm.id = ID
        itm.searchShortName = SearchShortName
        itm.searchDescription = SearchDescription
        itm.searchKey = SearchKey
        itm.search = Search
        itm.createdDate = CreatedDate
        itm.createdByUserID = CreatedByUserID
        itm.isPublic = IsPublic
        Return itm
    End Function
    ''' <summary>
    ''' Builds an empty Search and fills it through the overload below.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Search) As Search
        Dim itm As New Search
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Assigns through the setters, so name, description and key are validated and each changed
    ''' value raises a notification. Returns the passed-in item.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Search, itm As Search) As Search
        itm.ID = api.id
        itm.SearchShortName = api.searchShortName
        itm.SearchDescription = api.searchDescription
        itm.SearchKey = api.searchKey
        itm.Search = api.search
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.IsPublic = api.isPublic
        Return itm
    End Function
    ''' <summary>
    ''' A typed IQItem collection of Search with no members of its own.
    ''' </summary>
    Public MustInherit Class Collection
    Inherits IQItem.Collection(Of Search)
    End Class
End Class
End Namespace

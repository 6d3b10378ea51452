' Holds one field lookup row and maps it to and from webApi.Field. Unlike the neighbouring
' classes, these setters store values directly: they make no equality check, no text validation
' and no OnPropertyChanged call. Edits made here therefore raise no change notification.
Namespace DBClasses
Public MustInherit Class DBC_Field
    Inherits IQStaticItem

    Private _FieldShortName As String = ""
    Private _FieldDescription As String = ""
    Private _FieldKey As String = ""
    Private _FieldSort As Integer

    Property FieldShortName As String
        Get
            Return _FieldShortName
        End Get
        Set(value As String)
            ' The value is stored as given, so FieldShortName can become Nothing even though it
            ' starts as an empty string. The other text setters in this class behave the same way.
            _FieldShortName = value
        End Set
    End Property

    Property FieldDescription As String
        Get
            Return _FieldDescription
        End Get
        Set(value As String)
            _FieldDescription = value
        End Set
    End Property

    Property FieldKey As String
        Get
            Return _FieldKey
        End Get
        Set(value As String)
            _FieldKey = value
        End Set
    End Property

    Property FieldSort As Integer
        Get
            Return _FieldSort
        End Get
        Set(value As Integer)
            _FieldSort = value
        End Set
    End Property

    Public Function GetAPIModel() As webApi.Field
        Dim api As New webApi.Field
        api.id = ID
        api.fieldShortName = FieldShortName
        api.fieldDescription = FieldDescription
        api.fieldKey = FieldKey
        api.fieldSort = FieldSort
        Return api
    End Function

    Public Shared Function SetAPIModel(api As webApi.Field) As Field
        Dim itm As New Field
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Copies ID and the four values straight onto itm. No length limit is applied on the way in,
    ''' because these setters do no validation.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Field, itm As Field) As Field
        itm.ID = api.id
        itm.FieldShortName = api.fieldShortName
        itm.FieldDescription = api.fieldDescription
        itm.FieldKey = api.fieldKey
        itm.FieldSort = api.fieldSort
        Return itm
    End Function

    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of Field)
    End Class

End Class
End Namespace

' Holds a file record's original and stored names and maps them to and from webApi.File, and it
' derives from IQItem rather than IQStaticItem. Each setter skips a value equal to the stored one.
' Otherwise it calls Validation.ValidateText with bounds 0 and 500 for the original name or 0 and
' 900 for the stored name, then stores the value and notifies.
Namespace DBClasses
Public MustInherit Class DBC_File
    Inherits IQItem

    Private _OriginalFileName As String = ""
    Private _StoredFileName As String = ""

    Property OriginalFileName As String
        Get
            Return _OriginalFileName
        End Get
        Set(value As String)
            ' Because Nothing equals "" in VB string comparison, assigning Nothing to a
            ' still-empty name exits here, before validation runs.
            If _OriginalFileName = value Then Exit Property
            Validation.ValidateText(value, "Original File Name", 0, 500)
            _OriginalFileName = value
            OnPropertyChanged("OriginalFileName")
        End Set
    End Property

    Property StoredFileName As String
        Get
            Return _StoredFileName
        End Get
        Set(value As String)
            If _StoredFileName = value Then Exit Property
            Validation.ValidateText(value, "Stored File Name", 0, 900)
            _StoredFileName = value
            OnPropertyChanged("StoredFileName")
        End Set
    End Property


    Public Function GetAPIModel() As webApi.File
        Dim api As New webApi.File
        api.id = ID
        api.originalFileName = OriginalFileName
        api.storedFileName = StoredFileName
        Return api
    End Function

    Public Shared Function SetAPIModel(api As webApi.File) As File
        Dim itm As New File
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Assigns ID first and then each name through its setter. If a name fails its check, ID and
    ''' any name set earlier have already changed on itm.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.File, itm As File) As File
        itm.ID = api.id
        itm.OriginalFileName = api.originalFileName
        itm.StoredFileName = api.storedFileName
        Return itm
    End Function

    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of File)
    End Class

End Class
End Namespace

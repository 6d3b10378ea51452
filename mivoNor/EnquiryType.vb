''' <summary>
''' Maps the generated enquiry type record onto the common lookup members, with Description over
''' EnquiryTypeDescription, Key over EnquiryTypeKey and prefix "ET".
''' </summary>
Public Class EnquiryType
    Inherits DBClasses.DBC_EnquiryType
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "EnquiryType"

    Public Overrides Property Description() As String
        Get
            Return EnquiryTypeDescription
        End Get
        Set(ByVal value As String)
            EnquiryTypeDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "ET"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return EnquiryTypeKey
        End Get
        Set(ByVal value As String)
            EnquiryTypeKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so enquiry types that share a description share one unique key.
    ''' Key plays no part.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_EnquiryType.Collection

    End Class
End Class

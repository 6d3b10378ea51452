''' <summary>
''' Maps the generated ownership record onto the common lookup members, with Description over
''' OwnershipDescription, Key over OwnershipKey, prefix "Ow" and XML group "Ownership".
''' </summary>
Public Class Ownership
    Inherits DBClasses.DBC_Ownership
    Implements IUniqueKey

    Public Overrides ReadOnly Property XMLGroupName As String = "Ownership"

    Public Overrides Property Description() As String
        Get
            Return OwnershipDescription
        End Get
        Set(ByVal value As String)
            OwnershipDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "Ow"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return OwnershipKey
        End Get
        Set(ByVal value As String)
            OwnershipKey = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the description alone, so ownerships that share a description share one unique key.
    ''' </summary>
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_Ownership.Collection
    End Class
End Class

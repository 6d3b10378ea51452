Namespace DBClasses
Public MustInherit Class DBC_UserProfile
Inherits IQItem

#Region " Property Declarations "

    Private _UserID As Integer
    ''' <summary>
    ''' Unlike the GUIDs on the tree classes this one is not nullable, so it always holds some value
    ''' and is compared with Guid's = operator.
    ''' </summary>
    Private _UserGUID As System.Guid
    Private _IsDeleted As Boolean

#End Region

#Region " Properties "

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal value As Integer)
            If _UserID = value Then Exit Property
            _UserID = value
            OnPropertyChanged("UserID")
        End Set
    End Property
    Public Property UserGUID() As System.Guid
        Get
            Return _UserGUID
        End Get
        Set(ByVal value As System.Guid)
            If _UserGUID = value Then Exit Property
            _UserGUID = value
            OnPropertyChanged("UserGUID")
        End Set
    End Property
    Public Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

#End Region

#Region " Constructors "

    Protected Sub New()
    End Sub

#End Region

#Region " Conversion Methods "

    Public Function GetAPIModel() As webApi.UserProfile
        Dim _api As New webApi.UserProfile
        _api.id = Me.ID
        _api.userID = Me.UserID
        _api.userGUID = Me.UserGUID
        _api.isDeleted = Me.IsDeleted

        Return _api
    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.UserProfile) As UserProfile

        Dim _itm As New UserProfile
        Return SetAPIModel(api, _itm)

    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.UserProfile, ByVal itm As UserProfile) As UserProfile

        itm.ID = api.id
        itm.UserID = api.userID
        itm.UserGUID = api.userGUID
        ' IsDeleted is only copied; nothing here filters out deleted profiles.
        itm.IsDeleted = api.isDeleted

        Return itm

    End Function

#End Region

    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of UserProfile)

        Protected Sub New()
        End Sub

    End Class

End Class
End Namespace

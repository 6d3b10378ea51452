' Holds one comment-summary record, in which four integer IDs are tied to a text summary, plus a
' deleted flag, a TS byte array and created/modified audit values, and converts it to and from
' webApi.CommentSummary. Every setter returns early when the new value equals the stored one, and
' otherwise stores it and raises OnPropertyChanged with the property name. Change notifications
' therefore mark only real changes. GetAPIModel copies the properties out, and SetAPIModel writes
' them back through the same setters. Loading an API object fires one notification for each field
' that differs from the item's current state.
Namespace DBClasses
Public MustInherit Class DBC_CommentSummary
    Inherits IQStaticItem

#Region "Field Variables"

    Private _QualityID As Integer
    Private _PotentialID As Integer
    Private _LandscapeValueID As Integer
    Private _CulturalValueID As Integer
    Private _CommentSummary As String = ""
    Private _IsDeleted As Boolean
    Private _TS() As Byte
    ''' <summary>
    ''' Both dates start at Now when the object is constructed, and both user IDs start at 1. An
    ''' item built in code keeps these values until a caller or SetAPIModel overwrites them.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As DateTime = Now
    Private _ModifiedByUserID As Integer = 1

#End Region

#Region "Base Properties"


    Public Property QualityID() As Integer
        Get
            Return _QualityID
        End Get
        Set(ByVal value As Integer)
            ' The equality guard means that assigning the current ID again raises no
            ' OnPropertyChanged. The same guard appears in each setter below.
            If _QualityID = value Then Exit Property
            _QualityID = value
            OnPropertyChanged("QualityID")
        End Set
    End Property

    Public Property PotentialID() As Integer
        Get
            Return _PotentialID
        End Get
        Set(ByVal value As Integer)
            If _PotentialID = value Then Exit Property
            _PotentialID = value
            OnPropertyChanged("PotentialID")
        End Set
    End Property

    Public Property LandscapeValueID() As Integer
        Get
            Return _LandscapeValueID
        End Get
        Set(ByVal value As Integer)
            If _LandscapeValueID = value Then Exit Property
            _LandscapeValueID = value
            OnPropertyChanged("LandscapeValueID")
        End Set
    End Property

    Public Property CulturalValueID() As Integer
        Get
            Return _CulturalValueID
        End Get
        Set(ByVal value As Integer)
            If _CulturalValueID = value Then Exit Property
            _CulturalValueID = value
            OnPropertyChanged("CulturalValueID")
        End Set
    End Property

    Public Property CommentSummary() As String
        Get
            Return _CommentSummary
        End Get
        Set(ByVal value As String)
            ' VB's = operator treats Nothing and "" as equal for strings. Assigning Nothing while
            ' the field still holds its initial "" exits here, so the getter keeps returning "".
            If _CommentSummary = value Then Exit Property
            _CommentSummary = value
            OnPropertyChanged("CommentSummary")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base class's IsDeleted, so base-class code that reads or writes IsDeleted uses
    ''' this field and raises this notification.
    ''' </summary>
    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(ByVal value As Byte())
            ' Byte arrays cannot be compared with =, so the change check is handed to
            ' CompareByteArray. A result of 0 ends the setter without storing or notifying.
            If CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    Public Property CreatedDate() As DateTime
        Get
            Return _CreatedDate
        End Get
        Set(ByVal value As DateTime)
            If _CreatedDate = value Then Exit Property
            _CreatedDate = value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreatedByUserID = value Then Exit Property
            _CreatedByUserID = value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Public Property ModifiedDate() As DateTime
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal value As DateTime)
            If _ModifiedDate = value Then Exit Property
            _ModifiedDate = value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifiedByUserID = value Then Exit Property
            _ModifiedByUserID = value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh webApi.CommentSummary from the current property values, including the ID
    ''' inherited from the base class. The item itself is not modified.
    ''' </summary>
    Public Function GetAPIModel() As webApi.CommentSummary
        Dim api As New webApi.CommentSummary
        api.id = ID
        api.qualityID = QualityID
        api.potentialID = PotentialID
        api.landscapeValueID = LandscapeValueID
        api.culturalValueID = CulturalValueID
        api.commentSummary = CommentSummary
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    ''' <summary>
    ''' Creates a new CommentSummary and fills it through the two-argument overload, so both entry
    ''' points share a single mapping.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CommentSummary) As CommentSummary
        Dim itm As New CommentSummary
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Writes each API field through the public setters, starting with ID, and returns the same itm
    ''' it received. Fields that are already equal stay silent, so refreshing an item from an
    ''' identical API object raises no notifications.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CommentSummary, ByVal itm As CommentSummary) As CommentSummary
        itm.ID = api.id
        itm.QualityID = api.qualityID
        itm.PotentialID = api.potentialID
        itm.LandscapeValueID = api.landscapeValueID
        itm.CulturalValueID = api.culturalValueID
        itm.CommentSummary = api.commentSummary
        itm.IsDeleted = api.isDeleted
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function

    ''' <summary>
    ''' The collection is typed on CommentSummary, which is the same type that the one-argument
    ''' SetAPIModel creates.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of CommentSummary)

    End Class

#End Region

End Class
End Namespace

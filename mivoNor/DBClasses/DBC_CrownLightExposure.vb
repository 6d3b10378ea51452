' Holds one crown-light-exposure lookup entry: a short name, description and key, default and
' deleted flags, TS bytes and audit values. It is converted to and from webApi.CrownLightExposure.
' It derives from IQStaticScoreItem but, unlike the crown-dieback and crown-missing entries, has
' no CAVATValue. Each setter ignores an unchanged value, runs ValidateText on the three text
' properties before storing them, and raises OnPropertyChanged after each real change. Because
' SetAPIModel assigns through these setters, values from the API are validated and each one that
' changes is notified.
Namespace DBClasses
Public MustInherit Class DBC_CrownLightExposure
    Inherits IQStaticScoreItem

#Region "Field Variables"

    Private _CrownLightExposureShortName As String = ""
    Private _CrownLightExposureDescription As String = ""
    Private _CrownLightExposureKey As String = ""
    ''' <summary>
    ''' IsDefault and IsDeleted both begin as False, so a newly constructed entry is neither default
    ''' nor deleted.
    ''' </summary>
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    Private _TS() As Byte
    ''' <summary>
    ''' Created and modified dates are set to Now at construction time, and both user IDs start at
    ''' 1, until a caller or SetAPIModel replaces them.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As DateTime = Now
    Private _ModifiedByUserID As Integer = 1

#End Region

#Region "Base Properties"


    Public Property CrownLightExposureShortName() As String
        Get
            Return _CrownLightExposureShortName
        End Get
        Set(ByVal value As String)
            If _CrownLightExposureShortName = value Then Exit Property
            ' The unchanged check comes first, so re-assigning the same text skips ValidateText.
            ' Assigning Nothing over "" is also treated as unchanged under VB string comparison.
            ValidateText(value, "Crown Light Exposure Short Name", 0, 50)
            _CrownLightExposureShortName = value
            OnPropertyChanged("CrownLightExposureShortName")
        End Set
    End Property

    Public Property CrownLightExposureDescription() As String
        Get
            Return _CrownLightExposureDescription
        End Get
        Set(ByVal value As String)
            If _CrownLightExposureDescription = value Then Exit Property
            ' The description passes 100 to ValidateText, while the short name and key pass 50. If
            ' validation raises an exception, the field is not written and no notification fires.
            ValidateText(value, "Crown Light Exposure Description", 0, 100)
            _CrownLightExposureDescription = value
            OnPropertyChanged("CrownLightExposureDescription")
        End Set
    End Property

    Public Property CrownLightExposureKey() As String
        Get
            Return _CrownLightExposureKey
        End Get
        Set(ByVal value As String)
            If _CrownLightExposureKey = value Then Exit Property
            ValidateText(value, "Crown Light Exposure Key", 0, 50)
            _CrownLightExposureKey = value
            OnPropertyChanged("CrownLightExposureKey")
        End Set
    End Property

    ''' <summary>
    ''' This override supplies the IsDefault declared by the base, backed by _IsDefault, so
    ''' base-class code reading it sees this value.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
        Get
            Return _IsDefault
        End Get
        Set(ByVal value As Boolean)
            If _IsDefault = value Then Exit Property
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    ''' <summary>
    ''' Overriding IsDeleted means that base-class logic reading or setting it goes through
    ''' _IsDeleted and this notification.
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
            ' Array content cannot be compared with =, so CompareByteArray returning 0 is used to
            ' detect an unchanged TS.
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
    ''' Copies the ID and each property into a fresh webApi.CrownLightExposure, leaving this item
    ''' unchanged.
    ''' </summary>
    Public Function GetAPIModel() As webApi.CrownLightExposure
        Dim api As New webApi.CrownLightExposure
        api.id = ID
        api.crownLightExposureShortName = CrownLightExposureShortName
        api.crownLightExposureDescription = CrownLightExposureDescription
        api.crownLightExposureKey = CrownLightExposureKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    ''' <summary>
    ''' Builds a new CrownLightExposure and delegates the field copying to the two-argument
    ''' overload.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CrownLightExposure) As CrownLightExposure
        Dim itm As New CrownLightExposure
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Assigns the ID and then each field through its setter, and returns the same itm. A
    ''' validation exception on a text property leaves the earlier fields updated and the later ones
    ''' as they were.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CrownLightExposure, ByVal itm As CrownLightExposure) As CrownLightExposure
        itm.ID = api.id
        itm.CrownLightExposureShortName = api.crownLightExposureShortName
        itm.CrownLightExposureDescription = api.crownLightExposureDescription
        itm.CrownLightExposureKey = api.crownLightExposureKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function

    ''' <summary>
    ''' The collection is parameterised on CrownLightExposure and inherits from
    ''' IQStaticItem.Collection, not from a score-item base.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of CrownLightExposure)

    End Class

#End Region

End Class
End Namespace

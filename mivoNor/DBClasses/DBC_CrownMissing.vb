' Holds one crown-missing lookup entry: a short name, description and key, default and deleted
' flags, a Double CAVATValue, TS bytes and audit values, converted to and from
' webApi.CrownMissing. The class derives from IQStaticScoreItem and backs that base's IsDefault
' and IsDeleted with its own fields. Each setter exits on an equal value, calls ValidateText on
' the three text properties before storing them, and raises OnPropertyChanged only when the value
' actually changes. GetAPIModel copies everything out, while SetAPIModel copies everything in
' through the setters, so API data is validated and each field that differs is notified.
Namespace DBClasses
Public MustInherit Class DBC_CrownMissing
    Inherits IQStaticScoreItem

#Region "Field Variables"

    Private _CrownMissingShortName As String = ""
    Private _CrownMissingDescription As String = ""
    Private _CrownMissingKey As String = ""
    ''' <summary>
    ''' The flags start as False and CAVATValue starts at 0, so until it is set a new entry is not
    ''' default, not deleted and has a zero value.
    ''' </summary>
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    Private _CAVATValue As Double
    Private _TS() As Byte
    ''' <summary>
    ''' Each new instance stamps both dates with Now and sets both user IDs to 1, and these values
    ''' persist until they are overwritten.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As DateTime = Now
    Private _ModifiedByUserID As Integer = 1

#End Region

#Region "Base Properties"


    Public Property CrownMissingShortName() As String
        Get
            Return _CrownMissingShortName
        End Get
        Set(ByVal value As String)
            If _CrownMissingShortName = value Then Exit Property
            ' The equality check comes before ValidateText, so an unchanged value, or Nothing
            ' assigned over "", skips validation and notification.
            ValidateText(value, "Crown Missing Short Name", 0, 50)
            _CrownMissingShortName = value
            OnPropertyChanged("CrownMissingShortName")
        End Set
    End Property

    Public Property CrownMissingDescription() As String
        Get
            Return _CrownMissingDescription
        End Get
        Set(ByVal value As String)
            If _CrownMissingDescription = value Then Exit Property
            ' The description is given 100 as the last ValidateText argument, while the short name
            ' and key are given 50. The field is written only after the ValidateText call returns.
            ValidateText(value, "Crown Missing Description", 0, 100)
            _CrownMissingDescription = value
            OnPropertyChanged("CrownMissingDescription")
        End Set
    End Property

    Public Property CrownMissingKey() As String
        Get
            Return _CrownMissingKey
        End Get
        Set(ByVal value As String)
            If _CrownMissingKey = value Then Exit Property
            ValidateText(value, "Crown Missing Key", 0, 50)
            _CrownMissingKey = value
            OnPropertyChanged("CrownMissingKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base IsDefault with this entry's own field, so base-class code reading
    ''' IsDefault sees _IsDefault.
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
    ''' Overriding the base IsDeleted routes any base-class read or write through _IsDeleted and
    ''' raises this notification on change.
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

    Public Property CAVATValue() As Double
        Get
            Return _CAVATValue
        End Get
        Set(ByVal value As Double)
            ' This check uses Double equality. Assigning NaN always counts as a change, because
            ' NaN never equals itself, whereas switching between 0.0 and -0.0 counts as no change.
            If _CAVATValue = value Then Exit Property
            _CAVATValue = value
            OnPropertyChanged("CAVATValue")
        End Set
    End Property

    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(ByVal value As Byte())
            ' CompareByteArray returning 0 counts as equal, so the TS array is replaced only on
            ' any other result.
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
    ''' Produces a new webApi.CrownMissing that carries the ID, the three texts, both flags,
    ''' CAVATValue, TS and the audit values.
    ''' </summary>
    Public Function GetAPIModel() As webApi.CrownMissing
        Dim api As New webApi.CrownMissing
        api.id = ID
        api.crownMissingShortName = CrownMissingShortName
        api.crownMissingDescription = CrownMissingDescription
        api.crownMissingKey = CrownMissingKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.cAVATValue = CAVATValue
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    ''' <summary>
    ''' Creates a new CrownMissing and passes it to the filling overload below.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CrownMissing) As CrownMissing
        Dim itm As New CrownMissing
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Copies the ID first and then each field through the setters, and returns the same itm. If
    ''' ValidateText raised an exception part-way through, only the fields before the failing one
    ''' would hold API values.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CrownMissing, ByVal itm As CrownMissing) As CrownMissing
        itm.ID = api.id
        itm.CrownMissingShortName = api.crownMissingShortName
        itm.CrownMissingDescription = api.crownMissingDescription
        itm.CrownMissingKey = api.crownMissingKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        itm.CAVATValue = api.cAVATValue
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function

    ''' <summary>
    ''' The collection derives from IQStaticItem.Collection(Of CrownMissing), even though the item
    ''' class itself derives from IQStaticScoreItem.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of CrownMissing)

    End Class

#End Region

End Class
End Namespace

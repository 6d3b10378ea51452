' Holds one crown-dieback lookup entry: a short name, description and key, default and deleted
' flags, a Double CAVATValue, TS bytes and audit values. It is mapped to and from
' webApi.CrownDieback. The class derives from IQStaticScoreItem and overrides that base's
' IsDefault and IsDeleted with its own fields. Setters return early on equal values, run
' ValidateText on the three strings before storing, and raise OnPropertyChanged only on a real
' change. SetAPIModel routes every API value through those setters, so the API data is both
' validated and notified.
Namespace DBClasses
Public MustInherit Class DBC_CrownDieback
    Inherits IQStaticScoreItem

#Region "Field Variables"

    Private _CrownDiebackShortName As String = ""
    Private _CrownDiebackDescription As String = ""
    Private _CrownDiebackKey As String = ""
    ''' <summary>
    ''' Both flags start as False and CAVATValue starts at 0, so a new entry is neither the default
    ''' nor deleted and carries a zero value until it is set.
    ''' </summary>
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    Private _CAVATValue As Double
    Private _TS() As Byte
    ''' <summary>
    ''' The audit dates default to Now at construction time, and both user IDs default to 1.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As DateTime = Now
    Private _ModifiedByUserID As Integer = 1

#End Region

#Region "Base Properties"


    Public Property CrownDiebackShortName() As String
        Get
            Return _CrownDiebackShortName
        End Get
        Set(ByVal value As String)
            If _CrownDiebackShortName = value Then Exit Property
            ' Assigning Nothing while the field holds "" exits at this check, before ValidateText
            ' is called, because VB's string = treats the two as equal.
            ValidateText(value, "Crown Dieback Short Name", 0, 50)
            _CrownDiebackShortName = value
            OnPropertyChanged("CrownDiebackShortName")
        End Set
    End Property

    Public Property CrownDiebackDescription() As String
        Get
            Return _CrownDiebackDescription
        End Get
        Set(ByVal value As String)
            If _CrownDiebackDescription = value Then Exit Property
            ' The description passes 100 as the last ValidateText argument, while the short name
            ' and key pass 50. If validation raises an exception, the old text stays in place.
            ValidateText(value, "Crown Dieback Description", 0, 100)
            _CrownDiebackDescription = value
            OnPropertyChanged("CrownDiebackDescription")
        End Set
    End Property

    Public Property CrownDiebackKey() As String
        Get
            Return _CrownDiebackKey
        End Get
        Set(ByVal value As String)
            If _CrownDiebackKey = value Then Exit Property
            ValidateText(value, "Crown Dieback Key", 0, 50)
            _CrownDiebackKey = value
            OnPropertyChanged("CrownDiebackKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base IsDefault, so base-class code that reads IsDefault sees this entry's own
    ''' flag and change notification.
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
            ' Double equality decides the early exit. Assigning NaN never matches, not even a
            ' stored NaN, so each NaN assignment raises a notification. By contrast, 0.0 and -0.0
            ' compare equal, so switching between them is ignored.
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
            ' The change test for the byte array is CompareByteArray returning 0. Any other result
            ' stores the new array and notifies.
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
    ''' Builds a new webApi.CrownDieback that includes IsDefault and CAVATValue alongside the ID and
    ''' the audit values.
    ''' </summary>
    Public Function GetAPIModel() As webApi.CrownDieback
        Dim api As New webApi.CrownDieback
        api.id = ID
        api.crownDiebackShortName = CrownDiebackShortName
        api.crownDiebackDescription = CrownDiebackDescription
        api.crownDiebackKey = CrownDiebackKey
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
    ''' Creates a new CrownDieback and fills it using the overload below.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CrownDieback) As CrownDieback
        Dim itm As New CrownDieback
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Writes the ID first and then each field in declaration order, returning the item it was
    ''' given. If ValidateText raised an exception on the key, ID, short name and description would
    ''' already be updated, while the flags, CAVATValue, TS and audit values would not.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.CrownDieback, ByVal itm As CrownDieback) As CrownDieback
        itm.ID = api.id
        itm.CrownDiebackShortName = api.crownDiebackShortName
        itm.CrownDiebackDescription = api.crownDiebackDescription
        itm.CrownDiebackKey = api.crownDiebackKey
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
    ''' The collection derives from IQStaticItem.Collection, even though the item class itself
    ''' derives from IQStaticScoreItem.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of CrownDieback)

    End Class

#End Region

End Class
End Namespace

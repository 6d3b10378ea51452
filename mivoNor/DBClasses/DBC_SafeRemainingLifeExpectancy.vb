' Holds one SafeRemainingLifeExpectancy row as bindable properties derived from IQStaticScoreItem,
' and maps it to and from webApi.SafeRemainingLifeExpectancy. Setters skip unchanged values, then
' validate text lengths through Validation.ValidateText before storing and raising
' OnPropertyChanged. GetAPIModel exports every field into a new transfer object. The SetAPIModel
' overloads import one by assigning through those setters, so validation and notifications apply
' to data coming from the API too.
Option Strict On
Imports System
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the SafeRemainingLifeExpectancy table.
''' </summary>
''' <remarks>This item inherits the generic IQStaticItem class.</remarks>
Public MustInherit Class DBC_SafeRemainingLifeExpectancy
    Inherits IQStaticScoreItem
    ''' <summary>
    ''' Because string = treats Nothing as "", a Nothing assigned over an empty field is ignored.
    ''' The field changes only after ValidateText has accepted 0 to 50 characters.
    ''' </summary>
    Public Property SafeRemainingLifeExpectancyShortName() As String
        Get
            Return _SafeRemainingLifeExpectancyShortName
        End Get
        Set(ByVal value As String)
            If _SafeRemainingLifeExpectancyShortName = value Then Return
            Validation.ValidateText(value, "Safe Remaining Life Expectancy Short Name", 0, 50)
            _SafeRemainingLifeExpectancyShortName = value
            OnPropertyChanged("SafeRemainingLifeExpectancyShortName")
        End Set
    End Property
    Private _SafeRemainingLifeExpectancyShortName As String = ""
    ''' <summary>
    ''' Same guard and validation order as the short name, with a range of 0 to 100 characters.
    ''' </summary>
    Public Property SafeRemainingLifeExpectancyDescription() As String
        Get
            Return _SafeRemainingLifeExpectancyDescription
        End Get
        Set(ByVal value As String)
            If _SafeRemainingLifeExpectancyDescription = value Then Return
            Validation.ValidateText(value, "Safe Remaining Life Expectancy Description", 0, 100)
            _SafeRemainingLifeExpectancyDescription = value
            OnPropertyChanged("SafeRemainingLifeExpectancyDescription")
        End Set
    End Property
    Private _SafeRemainingLifeExpectancyDescription As String = ""
    ''' <summary>
    ''' The key is limited to 0 to 50 characters, like the short name.
    ''' </summary>
    Public Property SafeRemainingLifeExpectancyKey() As String
        Get
            Return _SafeRemainingLifeExpectancyKey
        End Get
        Set(ByVal value As String)
            If _SafeRemainingLifeExpectancyKey = value Then Return
            Validation.ValidateText(value, "Safe Remaining Life Expectancy Key", 0, 50)
            _SafeRemainingLifeExpectancyKey = value
            OnPropertyChanged("SafeRemainingLifeExpectancyKey")
        End Set
    End Property
    Private _SafeRemainingLifeExpectancyKey As String = ""
    ''' <summary>
    ''' Overrides the base property but keeps its state in _IsDefault here, notifying only when the
    ''' flag actually flips.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
        Get
            Return _IsDefault
        End Get
        Set(ByVal value As Boolean)
            If _IsDefault = value Then Return
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property
    Private _IsDefault As Boolean
    ''' <summary>
    ''' Also an override backed by a local field; setting True twice raises one notification.
    ''' </summary>
    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted = value Then Return
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' CAVATValue accepts any Double without a range check. Because NaN never equals itself,
    ''' repeated NaN assignments notify each time.
    ''' </summary>
    Public Property CAVATValue() As Double
        Get
            Return _CAVATValue
        End Get
        Set(ByVal value As Double)
            If _CAVATValue = value Then Return
            _CAVATValue = value
            OnPropertyChanged("CAVATValue")
        End Set
    End Property
    Private _CAVATValue As Double
    ''' <summary>
    ''' Uses Validation.CompareByteArray because Byte() has no = operator, and treats a result of 0
    ''' as no change. The caller's array reference is stored as is.
    ''' </summary>
    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(ByVal value As Byte())
            If Validation.CompareByteArray(_TS, value) = 0 Then Return
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property
    Private _TS As Byte()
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
    ''' Initialised with Now at construction, so an unsaved item reports its local creation time.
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
    ''' Defaults to 1 for new items, as does ModifiedByUserID.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Public Property ModifiedDate() As Date
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal value As Date)
            If _ModifiedDate = value Then Return
            _ModifiedDate = value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property
    Private _ModifiedDate As Date = Now
    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifiedByUserID = value Then Return
            _ModifiedByUserID = value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property
    Private _ModifiedByUserID As Integer = 1
    ''' <summary>
    ''' Returns a new transfer object on each call, with the inherited ID and all properties above
    ''' copied as they are at that moment.
    ''' </summary>
    Public Function GetAPIModel() As webApi.SafeRemainingLifeExpectancy
        Dim itm As New webApi.SafeRemainingLifeExpectancy
        itm.id = ID
        itm.safeRemainingLifeExpectancyShortName = SafeRemainingLifeExpectancyShortName
        itm.safeRemainingLifeExpectancyDescription = SafeRemainingLifeExpectancyDescription
        itm.safeRemainingLifeExpectancyKey = SafeRemainingLifeExpectancyKey
        itm.isDefault = IsDefault
        itm.isDeleted = IsDeleted
        itm.cAVATValue = CAVATValue
        itm.tS = TS
        itm.createdDate = CreatedDate
        itm.createdByUserID = CreatedByUserID
        itm.modifiedDate = ModifiedDate
        itm.modifiedByUserID = ModifiedByUserID
        Return itm
    End Function
    ''' <summary>
    ''' Shortcut that builds an empty SafeRemainingLifeExpectancy and delegates to the two-argument
    ''' overload.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SafeRemainingLifeExpectancy) As SafeRemainingLifeExpectancy
        Dim itm As New SafeRemainingLifeExpectancy
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Copies each API field through the matching setter in order, starting with ID, so partial
    ''' updates remain if a later setter fails. Returns the item passed in.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SafeRemainingLifeExpectancy, itm As SafeRemainingLifeExpectancy) As SafeRemainingLifeExpectancy
        itm.ID = api.id
        itm.SafeRemainingLifeExpectancyShortName = api.safeRemainingLifeExpectancyShortName
        itm.SafeRemainingLifeExpectancyDescription = api.safeRemainingLifeExpectancyDescription
        itm.SafeRemainingLifeExpectancyKey = api.safeRemainingLifeExpectancyKey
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
    ''' The nested collection uses IQStaticItem.Collection, not a score-specific base, and adds no
    ''' members.
    ''' </summary>
    Public MustInherit Class Collection
    Inherits IQStaticItem.Collection(Of SafeRemainingLifeExpectancy)
    End Class
End Class
End Namespace

' Models one risk rating as a static lookup item. It holds a short name, a description, a key, an
' inspection frequency given as a time unit and a quantity, red and amber status day counts, and
' deletion, TS and audit fields. Setters skip values equal to the current one, check text lengths
' before storing, and raise OnPropertyChanged on a change. GetAPIModel and SetAPIModel move all
' these values to and from webApi.RiskRating. The IQStaticItem members Description and Key route
' to RiskRatingDescription and RiskRatingKey.
Namespace DBClasses
''' <summary>
''' MustInherit with a Protected constructor; SetAPIModel creates and fills RiskRating instances.
''' </summary>
Public MustInherit Class DBC_RiskRating
    Inherits IQStaticItem

#Region " Private Fields "
    Private _RiskRatingShortName As String = ""
    Private _RiskRatingDescription As String = ""
    Private _RiskRatingKey As String = ""
    ''' <summary>
    ''' Paired with InspectionFrequencyTimeQuantity. The two are stored and copied independently,
    ''' and nothing here checks that they agree.
    ''' </summary>
    Private _InspectionFrequencyTimeUnit As String = ""
    Private _InspectionFrequencyTimeQuantity As Integer
    ''' <summary>
    ''' The red and amber day counts are plain integers with no range check, so zero or negative
    ''' values are stored as given.
    ''' </summary>
    Private _RedStatusDays As Integer
    Private _AmberStatusDays As Integer
    Private _IsDeleted As Boolean
    Private _TS As Byte()
    Private _CreatedDate As Date = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1
#End Region

#Region " Constructors "

    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Public Properties "

    Public Property RiskRatingShortName() As String
        Get
            Return _RiskRatingShortName
        End Get
        Set(ByVal Value As String)
            If _RiskRatingShortName = Value Then Return
            ' Validation comes after the equality test, so reassigning the current value never
            ' reaches ValidateText.
            Validation.ValidateText(Value, "Risk Rating Short Name", 0, 50)
            _RiskRatingShortName = Value
            OnPropertyChanged("RiskRatingShortName")
        End Set
    End Property

    Public Property RiskRatingDescription() As String
        Get
            Return _RiskRatingDescription
        End Get
        Set(ByVal Value As String)
            If _RiskRatingDescription = Value Then Return
            ' Called with bounds 0 and 100. This also governs Description, because that override
            ' writes through this property.
            Validation.ValidateText(Value, "Risk Rating Description", 0, 100)
            _RiskRatingDescription = Value
            OnPropertyChanged("RiskRatingDescription")
        End Set
    End Property

    Public Property RiskRatingKey() As String
        Get
            Return _RiskRatingKey
        End Get
        Set(ByVal Value As String)
            If _RiskRatingKey = Value Then Return
            ' The key is checked here with bounds 0 and 50. Assigning through Key ends up at this
            ' same check.
            Validation.ValidateText(Value, "Risk Rating Key", 0, 50)
            _RiskRatingKey = Value
            OnPropertyChanged("RiskRatingKey")
        End Set
    End Property

    Public Property InspectionFrequencyTimeUnit() As String
        Get
            Return _InspectionFrequencyTimeUnit
        End Get
        Set(ByVal Value As String)
            If _InspectionFrequencyTimeUnit = Value Then Return
            ' Called with bounds 0 and 1, much tighter than the 50 or 100 used for the name
            ' fields. The value is checked before the field changes.
            Validation.ValidateText(Value, "Inspection Frequency Time Unit", 0, 1)
            _InspectionFrequencyTimeUnit = Value
            OnPropertyChanged("InspectionFrequencyTimeUnit")
        End Set
    End Property

    Public Property InspectionFrequencyTimeQuantity() As Integer
        Get
            Return _InspectionFrequencyTimeQuantity
        End Get
        Set(ByVal Value As Integer)
            If _InspectionFrequencyTimeQuantity = Value Then Return
            _InspectionFrequencyTimeQuantity = Value
            OnPropertyChanged("InspectionFrequencyTimeQuantity")
        End Set
    End Property

    Public Property RedStatusDays() As Integer
        Get
            Return _RedStatusDays
        End Get
        Set(ByVal Value As Integer)
            If _RedStatusDays = Value Then Return
            _RedStatusDays = Value
            OnPropertyChanged("RedStatusDays")
        End Set
    End Property

    Public Property AmberStatusDays() As Integer
        Get
            Return _AmberStatusDays
        End Get
        Set(ByVal Value As Integer)
            If _AmberStatusDays = Value Then Return
            _AmberStatusDays = Value
            OnPropertyChanged("AmberStatusDays")
        End Set
    End Property

    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal Value As Boolean)
            ' Backs the overridden IsDeleted, so the base type's IsDeleted reads and writes this
            ' field.
            If _IsDeleted = Value Then Return
            _IsDeleted = Value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(ByVal Value As Byte())
            ' The assignment is skipped only when CompareByteArray returns 0. Any other result
            ' stores the incoming array reference and raises "TS".
            If Validation.CompareByteArray(_TS, Value) = 0 Then Return
            _TS = Value
            OnPropertyChanged("TS")
        End Set
    End Property

    Public Property CreatedDate() As Date
        Get
            Return _CreatedDate
        End Get
        Set(ByVal Value As Date)
            If _CreatedDate = Value Then Return
            _CreatedDate = Value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(ByVal Value As Integer)
            If _CreatedByUserID = Value Then Return
            _CreatedByUserID = Value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Public Property ModifiedDate() As Date
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal Value As Date)
            If _ModifiedDate = Value Then Return
            _ModifiedDate = Value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(ByVal Value As Integer)
            If _ModifiedByUserID = Value Then Return
            _ModifiedByUserID = Value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property

#End Region

#Region " WebApi Conversion "
    Public Function GetAPIModel() As webApi.RiskRating
        Dim ret As New webApi.RiskRating()

        ret.id = Me.ID
        ret.riskRatingShortName = Me.RiskRatingShortName
        ret.riskRatingDescription = Me.RiskRatingDescription
        ret.riskRatingKey = Me.RiskRatingKey
        ret.inspectionFrequencyTimeUnit = Me.InspectionFrequencyTimeUnit
        ret.inspectionFrequencyTimeQuantity = Me.InspectionFrequencyTimeQuantity
        ret.redStatusDays = Me.RedStatusDays
        ret.amberStatusDays = Me.AmberStatusDays
        ret.isDeleted = Me.IsDeleted
        ret.tS = Me.TS
        ret.createdDate = Me.CreatedDate
        ret.createdByUserID = Me.CreatedByUserID
        ret.modifiedDate = Me.ModifiedDate
        ret.modifiedByUserID = Me.ModifiedByUserID

        Return ret
    End Function

    ''' <summary>
    ''' Creates a fresh item and overwrites every default. Fields that already equal the incoming
    ''' value, such as user IDs of 1, raise no notification.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskRating) As RiskRating
        Dim ret As New RiskRating()
        Return SetAPIModel(api, ret)
    End Function

    ''' <summary>
    ''' Fills itm in place and returns it. ID is set first and the audit fields last, each through
    ''' its setter. If ValidateText throws on the description, for example, ID and the short name
    ''' already hold the new values while the rest keep the old ones.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskRating, ByVal itm As RiskRating) As RiskRating
        itm.ID = api.id
        itm.RiskRatingShortName = api.riskRatingShortName
        itm.RiskRatingDescription = api.riskRatingDescription
        itm.RiskRatingKey = api.riskRatingKey
        itm.InspectionFrequencyTimeUnit = api.inspectionFrequencyTimeUnit
        itm.InspectionFrequencyTimeQuantity = api.inspectionFrequencyTimeQuantity
        itm.RedStatusDays = api.redStatusDays
        itm.AmberStatusDays = api.amberStatusDays
        itm.IsDeleted = api.isDeleted
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID

        Return itm
    End Function
#End Region

#Region " IQStaticItem Implementation "

    ''' <summary>
    ''' Reads and writes RiskRatingDescription. "Description" is raised on every assignment, even an
    ''' unchanged one; a real change raises "RiskRatingDescription" first.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return Me.RiskRatingDescription
        End Get
        Set(ByVal Value As String)
            Me.RiskRatingDescription = Value
            OnPropertyChanged("Description")
        End Set
    End Property

    ''' <summary>
    ''' Maps onto RiskRatingKey and raises no "Key" notification itself. Only "RiskRatingKey" is
    ''' raised, and only when the value changes.
    ''' </summary>
    Public Overrides Property Key() As String
        Get
            Return Me.RiskRatingKey
        End Get
        Set(ByVal Value As String)
            Me.RiskRatingKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only auto-properties set once from fixed strings, so every RiskRating instance returns
    ''' the same pair.
    ''' </summary>
    Public Overrides ReadOnly Property XMLGroupName As String = "RiskRating"
    Public Overrides ReadOnly Property Prefix As String = "RR"

#End Region

#Region " Helper Classes "

    ''' <summary>
    ''' Adds no members of its own; it only fixes the element type of the inherited static-item
    ''' collection to RiskRating.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of RiskRating)

    End Class

#End Region

End Class
End Namespace

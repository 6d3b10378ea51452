' Models one risk size as a static lookup item. It holds names, a key, a numeric Score, an
' optional methodology link (kept both as a nullable ID and as a MethodologyKey string), and
' default, deletion, TS and audit fields. Each setter ignores an assignment equal to the current
' value and otherwise raises OnPropertyChanged, checking text lengths first. GetAPIModel and
' SetAPIModel copy every value to and from webApi.RiskSize. IsDefault and IsDeleted override base
' members, so these fields answer for the item through its IQStaticItem type.
Namespace DBClasses
''' <summary>
''' MustInherit with a Protected constructor; SetAPIModel creates and fills RiskSize instances.
''' </summary>
Public MustInherit Class DBC_RiskSize
    Inherits IQStaticItem

#Region " Private Fields "
    Private _RiskSizeShortName As String = ""
    Private _RiskSizeDescription As String = ""
    Private _RiskSizeKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    Private _Score As Double
    ''' <summary>
    ''' Nothing here means no methodology ID. MethodologyKey is a separate string, and no code here
    ''' keeps the two in step.
    ''' </summary>
    Private _RiskMethodologyID As Integer?
    Private _MethodologyKey As String = ""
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

    Public Property RiskSizeShortName() As String
        Get
            Return _RiskSizeShortName
        End Get
        Set(ByVal Value As String)
            If _RiskSizeShortName = Value Then Return
            Validation.ValidateText(Value, "Risk Size Short Name", 0, 50)
            _RiskSizeShortName = Value
            OnPropertyChanged("RiskSizeShortName")
        End Set
    End Property

    Public Property RiskSizeDescription() As String
        Get
            Return _RiskSizeDescription
        End Get
        Set(ByVal Value As String)
            If _RiskSizeDescription = Value Then Return
            Validation.ValidateText(Value, "Risk Size Description", 0, 100)
            _RiskSizeDescription = Value
            OnPropertyChanged("RiskSizeDescription")
        End Set
    End Property

    Public Property RiskSizeKey() As String
        Get
            Return _RiskSizeKey
        End Get
        Set(ByVal Value As String)
            If _RiskSizeKey = Value Then Return
            ' Called with bounds 0 and 50. The value is checked before the field changes, so a
            ' rejected key leaves the old one in place.
            Validation.ValidateText(Value, "Risk Size Key", 0, 50)
            _RiskSizeKey = Value
            OnPropertyChanged("RiskSizeKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base IsDefault, so callers that treat the item as an IQStaticItem read and
    ''' write this field.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
        Get
            Return _IsDefault
        End Get
        Set(ByVal Value As Boolean)
            If _IsDefault = Value Then Return
            _IsDefault = Value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal Value As Boolean)
            If _IsDeleted = Value Then Return
            _IsDeleted = Value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Public Property Score() As Double
        Get
            Return _Score
        End Get
        Set(ByVal Value As Double)
            ' Double equality: NaN never equals itself, so assigning NaN always passes this test
            ' and raises "Score" again.
            If _Score = Value Then Return
            _Score = Value
            OnPropertyChanged("Score")
        End Set
    End Property

    Public Property RiskMethodologyID() As Integer?
        Get
            Return _RiskMethodologyID
        End Get
        Set(ByVal Value As Integer?)
            ' Uses Equals rather than =, because = on two Integer? values yields Nothing when
            ' either side is Nothing, and If treats that as False. Equals gives True for Nothing
            ' against Nothing and False for 3 against Nothing, so only the first case is skipped.
            If _RiskMethodologyID.Equals( Value) Then Return
            _RiskMethodologyID = Value
            OnPropertyChanged("RiskMethodologyID")
        End Set
    End Property

    Public Property MethodologyKey() As String
        Get
            Return _MethodologyKey
        End Get
        Set(ByVal Value As String)
            If _MethodologyKey = Value Then Return
            ' Called with bounds 0 and 20, tighter than the 50 used for RiskSizeKey.
            Validation.ValidateText(Value, "Methodology Key", 0, 20)
            _MethodologyKey = Value
            OnPropertyChanged("MethodologyKey")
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
    Public Function GetAPIModel() As webApi.RiskSize
        Dim ret As New webApi.RiskSize()

        ret.id = Me.ID
        ret.riskSizeShortName = Me.RiskSizeShortName
        ret.riskSizeDescription = Me.RiskSizeDescription
        ret.riskSizeKey = Me.RiskSizeKey
        ret.isDefault = Me.IsDefault
        ret.isDeleted = Me.IsDeleted
        ret.score = Me.Score
        ret.riskMethodologyID = Me.RiskMethodologyID
        ret.methodologyKey = Me.MethodologyKey
        ret.tS = Me.TS
        ret.createdDate = Me.CreatedDate
        ret.createdByUserID = Me.CreatedByUserID
        ret.modifiedDate = Me.ModifiedDate
        ret.modifiedByUserID = Me.ModifiedByUserID

        Return ret
    End Function

    ''' <summary>
    ''' Creates a fresh item and overwrites every constructor default. RiskMethodologyID starts as
    ''' Nothing, so an incoming Nothing raises no notification.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskSize) As RiskSize
        Dim ret As New RiskSize()
        Return SetAPIModel(api, ret)
    End Function

    ''' <summary>
    ''' Fills itm in place and returns it, setting ID first and then each property through its
    ''' setter. If a text check throws, the properties before it already hold the new values and
    ''' those after it keep the old ones.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskSize, ByVal itm As RiskSize) As RiskSize
        itm.ID = api.id
        itm.RiskSizeShortName = api.riskSizeShortName
        itm.RiskSizeDescription = api.riskSizeDescription
        itm.RiskSizeKey = api.riskSizeKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        itm.Score = api.score
        itm.RiskMethodologyID = api.riskMethodologyID
        itm.MethodologyKey = api.methodologyKey
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID

        Return itm
    End Function
#End Region

#Region " Helper Classes "

    ''' <summary>
    ''' Adds no members of its own; it only fixes the element type of the inherited static-item
    ''' collection to RiskSize.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of RiskSize)

    End Class

#End Region

End Class
End Namespace

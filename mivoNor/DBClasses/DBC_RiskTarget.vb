' Holds one RiskTarget row as bindable properties and converts it to and from the
' webApi.RiskTarget transfer object. Every setter first compares the new value with the stored one
' and returns early when nothing changed, so OnPropertyChanged fires only on a real change. Text
' setters also call Validation.ValidateText with a length range before storing. GetAPIModel copies
' the state out field by field. The shared SetAPIModel overloads copy it back in through the same
' setters, so incoming data gets the same checks and notifications as edits made in code.
Option Strict On
Imports System
Imports mivoNor.InterfaceExtensions

Namespace DBClasses
''' <summary>
''' The datamodel of the RiskTarget table.
''' </summary>
''' <remarks>This item inherits the generic IQStaticItem class.</remarks>
Public MustInherit Class DBC_RiskTarget
    Inherits IQStaticItem
    ''' <summary>
    ''' The VB string = operator treats Nothing and "" as equal, so assigning Nothing while the
    ''' field holds "" returns early and the field stays "". The value is stored only after
    ''' ValidateText returns, with a range of 0 to 50 characters, so a value the validator rejects
    ''' never reaches the field.
    ''' </summary>
    Public Property RiskTargetShortName() As String
        Get
            Return _RiskTargetShortName
        End Get
        Set(ByVal value As String)
            If _RiskTargetShortName = value Then Return
            Validation.ValidateText(value, "Risk Target Short Name", 0, 50)
            _RiskTargetShortName = value
            OnPropertyChanged("RiskTargetShortName")
        End Set
    End Property
    Private _RiskTargetShortName As String = ""
    ''' <summary>
    ''' Follows the short name pattern, but the validator gets a range of 0 to 100 characters.
    ''' </summary>
    Public Property RiskTargetDescription() As String
        Get
            Return _RiskTargetDescription
        End Get
        Set(ByVal value As String)
            If _RiskTargetDescription = value Then Return
            Validation.ValidateText(value, "Risk Target Description", 0, 100)
            _RiskTargetDescription = value
            OnPropertyChanged("RiskTargetDescription")
        End Set
    End Property
    Private _RiskTargetDescription As String = ""
    ''' <summary>
    ''' The key is limited to 0 to 50 characters.
    ''' </summary>
    Public Property RiskTargetKey() As String
        Get
            Return _RiskTargetKey
        End Get
        Set(ByVal value As String)
            If _RiskTargetKey = value Then Return
            Validation.ValidateText(value, "Risk Target Key", 0, 50)
            _RiskTargetKey = value
            OnPropertyChanged("RiskTargetKey")
        End Set
    End Property
    Private _RiskTargetKey As String = ""
    ''' <summary>
    ''' Overrides the base member, but reads and writes the _IsDefault field declared here, and adds
    ''' the same early return and notification as the other setters.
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
    ''' Score has no range check, so negative values are stored as given. A NaN never compares equal
    ''' to itself, so assigning NaN twice raises the notification both times.
    ''' </summary>
    Public Property Score() As Double
        Get
            Return _Score
        End Get
        Set(ByVal value As Double)
            If _Score = value Then Return
            _Score = value
            OnPropertyChanged("Score")
        End Set
    End Property
    Private _Score As Double
    ''' <summary>
    ''' Equals is used instead of = because = against Nothing yields Nothing rather than True. With
    ''' Equals, field 5 and value 5 return early, field Nothing and value Nothing also return early,
    ''' and field Nothing with value 3 stores 3 and notifies.
    ''' </summary>
    Public Property RiskMethodologyID() As System.Nullable(Of Integer)
        Get
            Return _RiskMethodologyID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _RiskMethodologyID.Equals(value) = True Then Return
            _RiskMethodologyID = value
            OnPropertyChanged("RiskMethodologyID")
        End Set
    End Property
    Private _RiskMethodologyID As System.Nullable(Of Integer)
    ''' <summary>
    ''' This key has a tighter limit than the other text fields: 0 to 20 characters.
    ''' </summary>
    Public Property MethodologyKey() As String
        Get
            Return _MethodologyKey
        End Get
        Set(ByVal value As String)
            If _MethodologyKey = value Then Return
            Validation.ValidateText(value, "Methodology Key", 0, 20)
            _MethodologyKey = value
            OnPropertyChanged("MethodologyKey")
        End Set
    End Property
    Private _MethodologyKey As String = ""
    ''' <summary>
    ''' VB defines no = for Byte(), so the arrays go to Validation.CompareByteArray, and only a
    ''' result of 0 skips the update. The array reference itself is stored, so later edits to the
    ''' caller's array show through TS without any notification.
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
    ''' Now is evaluated when the instance is constructed, so a new item carries its local creation
    ''' time until something such as SetAPIModel overwrites it.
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
    ''' New items default to user ID 1, not 0, and the same default is used for ModifiedByUserID.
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
    ''' Builds a new webApi.RiskTarget on each call, copying the base ID and every property above,
    ''' so the result reflects the item at the moment of the call.
    ''' </summary>
    Public Function GetAPIModel() As webApi.RiskTarget
        Dim itm As New webApi.RiskTarget
        itm.id = ID
        itm.riskTargetShortName = RiskTargetShortName
        itm.riskTargetDescription = RiskTargetDescription
        itm.riskTargetKey = RiskTargetKey
        itm.isDefault = IsDefault
        itm.isDeleted = IsDeleted
        itm.score = Score
        itm.riskMethodologyID = RiskMethodologyID
        itm.methodologyKey = MethodologyKey
        itm.tS = TS
        itm.createdDate = CreatedDate
        itm.createdByUserID = CreatedByUserID
        itm.modifiedDate = ModifiedDate
        itm.modifiedByUserID = ModifiedByUserID
        Return itm
    End Function
    ''' <summary>
    ''' Creates a fresh RiskTarget and fills it through the two-argument overload.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.RiskTarget) As RiskTarget
        Dim itm As New RiskTarget
        Return SetAPIModel(api, itm)
    End Function
    ''' <summary>
    ''' Assigns through the public setters in declaration order, with ID first. Each text value is
    ''' therefore validated, and each changed value raises OnPropertyChanged. If a setter fails, the
    ''' fields assigned before it keep their new values. Returns the same itm that was passed in.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.RiskTarget, itm As RiskTarget) As RiskTarget
        itm.ID = api.id
        itm.RiskTargetShortName = api.riskTargetShortName
        itm.RiskTargetDescription = api.riskTargetDescription
        itm.RiskTargetKey = api.riskTargetKey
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
    ''' <summary>
    ''' A typed collection of RiskTarget built on IQStaticItem.Collection, adding no members of its
    ''' own.
    ''' </summary>
    Public MustInherit Class Collection
    Inherits IQStaticItem.Collection(Of RiskTarget)
    End Class
End Class
End Namespace

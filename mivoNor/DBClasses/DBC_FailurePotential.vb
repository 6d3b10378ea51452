' Holds one failure-potential lookup row as an editable object and converts it to and from the
' webApi.FailurePotential transfer shape. Each setter compares the incoming value with the stored
' one and returns early when they match, so OnPropertyChanged fires only on a real change. The
' text setters also pass the value to Validation.ValidateText, with a display label and a pair of
' bounds, before storing it. GetAPIModel copies every property into a new transfer object.
' SetAPIModel writes every transfer field back through these same setters, so data arriving from
' the API gets the same checks and notifications as edits made in code.
Imports System.ComponentModel

Namespace DBClasses
Public MustInherit Class DBC_FailurePotential
    Inherits IQStaticItem

    Private _FailurePotentialShortName As String = ""
    Private _FailurePotentialDescription As String = ""
    Private _FailurePotentialKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    Private _Score As Double
    ''' <summary>
    ''' Nullable, so a row can have no linked methodology at all, which is a separate state from an
    ''' ID of 0.
    ''' </summary>
    Private _RiskMethodologyID? As Integer
    Private _MethodologyKey As String = ""
    ''' <summary>
    ''' Starts as Nothing until a value is assigned through TS or SetAPIModel.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Now is read as each instance is constructed, so a new object carries its construction time
    ''' until a caller or SetAPIModel overwrites it. The same holds for _ModifiedDate.
    ''' </summary>
    Private _CreatedDate As Date = Now
    ''' <summary>
    ''' Both user ID fields start at 1 until they are assigned.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1

    Property FailurePotentialShortName As String
        Get
            Return _FailurePotentialShortName
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so assigning Nothing while the
            ' field is empty exits here. The field then stays "" and no notification is raised.
            If _FailurePotentialShortName = value Then Exit Property
            ' Runs before the field is assigned, so if the check throws, the old value stays and
            ' no notification is raised. The bounds passed here are 0 and 50, against 100 for the
            ' description and 20 for MethodologyKey.
            Validation.ValidateText(value, "Failure Potential Short Name", 0, 50)
            _FailurePotentialShortName = value
            OnPropertyChanged("FailurePotentialShortName")
        End Set
    End Property

    Property FailurePotentialDescription As String
        Get
            Return _FailurePotentialDescription
        End Get
        Set(value As String)
            If _FailurePotentialDescription = value Then Exit Property
            Validation.ValidateText(value, "Failure Potential Description", 0, 100)
            _FailurePotentialDescription = value
            OnPropertyChanged("FailurePotentialDescription")
        End Set
    End Property

    Property FailurePotentialKey As String
        Get
            Return _FailurePotentialKey
        End Get
        Set(value As String)
            If _FailurePotentialKey = value Then Exit Property
            Validation.ValidateText(value, "Failure Potential Key", 0, 50)
            _FailurePotentialKey = value
            OnPropertyChanged("FailurePotentialKey")
        End Set
    End Property

    Overrides Property IsDefault As Boolean
        Get
            Return _IsDefault
        End Get
        Set(value As Boolean)
            If _IsDefault = value Then Exit Property
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    Overrides Property IsDeleted As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Property Score As Double
        Get
            Return _Score
        End Get
        Set(value As Double)
            ' Under Double equality NaN never equals anything, itself included, so assigning NaN
            ' raises a change every time, even when the stored value is already NaN.
            If _Score = value Then Exit Property
            _Score = value
            OnPropertyChanged("Score")
        End Set
    End Property

    Property RiskMethodologyID As Integer?
        Get
            Return _RiskMethodologyID
        End Get
        Set(value As Integer?)
            ' Equals is used rather than =, because = on Integer? yields Nothing when either side
            ' is Nothing, and If treats that as False. Equals returns True for two Nothing values,
            ' so clearing an already empty ID raises nothing. Going from 5 to Nothing compares
            ' False and notifies.
            If _RiskMethodologyID.Equals(value) Then Exit Property
            _RiskMethodologyID = value
            OnPropertyChanged("RiskMethodologyID")
        End Set
    End Property

    Property MethodologyKey As String
        Get
            Return _MethodologyKey
        End Get
        Set(value As String)
            If _MethodologyKey = value Then Exit Property
            Validation.ValidateText(value, "Methodology Key", 0, 20)
            _MethodologyKey = value
            OnPropertyChanged("MethodologyKey")
        End Set
    End Property

    Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(value() As Byte)
            ' Compares by content through CompareByteArray, where 0 counts as equal, so a new
            ' array holding the same bytes raises no change. When the contents differ, the
            ' caller's array reference itself is stored, so later edits to that array show through
            ' TS.
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    Property CreatedDate As Date
        Get
            Return _CreatedDate
        End Get
        Set(value As Date)
            If _CreatedDate = value Then Exit Property
            _CreatedDate = value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    Property CreatedByUserID As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(value As Integer)
            If _CreatedByUserID = value Then Exit Property
            _CreatedByUserID = value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Property ModifiedDate As Date
        Get
            Return _ModifiedDate
        End Get
        Set(value As Date)
            If _ModifiedDate = value Then Exit Property
            _ModifiedDate = value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Property ModifiedByUserID As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(value As Integer)
            If _ModifiedByUserID = value Then Exit Property
            _ModifiedByUserID = value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh transfer object from the current property values. TS hands over the same
    ''' array reference, so this item and the transfer model share one byte array.
    ''' </summary>
    Public Function GetAPIModel() As webApi.FailurePotential
        Dim api As New webApi.FailurePotential
        api.id = ID
        api.failurePotentialShortName = FailurePotentialShortName
        api.failurePotentialDescription = FailurePotentialDescription
        api.failurePotentialKey = FailurePotentialKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.score = Score
        api.riskMethodologyID = RiskMethodologyID
        api.methodologyKey = MethodologyKey
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    ''' <summary>
    ''' Creates a new FailurePotential and fills it through the two-argument overload.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.FailurePotential) As FailurePotential
        Dim itm As New FailurePotential
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Assigns through the public setters in this order, so validation and change notifications
    ''' fire for each field that differs. If a setter throws partway, the fields already assigned
    ''' keep their new values and itm is left partly updated. Passing an existing itm updates it in
    ''' place and returns that same instance.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.FailurePotential, itm As FailurePotential) As FailurePotential
        itm.ID = api.id
        itm.FailurePotentialShortName = api.failurePotentialShortName
        itm.FailurePotentialDescription = api.failurePotentialDescription
        itm.FailurePotentialKey = api.failurePotentialKey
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
    ''' Declared MustInherit, so a concrete subclass is needed before a collection of
    ''' FailurePotential items can be created.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of FailurePotential)
    End Class

End Class
End Namespace

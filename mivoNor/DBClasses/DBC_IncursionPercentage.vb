' Holds one incursion-percentage lookup row and converts it to and from
' webApi.IncursionPercentage. Each setter returns early when the value is unchanged, so change
' notifications mark only real edits. The three text properties go through Validation.ValidateText
' before they are stored. SetAPIModel reuses those setters rather than writing the fields
' directly, so values loaded from the API are checked and announced like any other assignment. The
' nested Collection only fixes the item type of IQStaticItem.Collection.
Imports System.ComponentModel

Namespace DBClasses
Public MustInherit Class DBC_IncursionPercentage
    Inherits IQStaticItem

    Private _IncursionPercentageShortName As String = ""
    Private _IncursionPercentageDescription As String = ""
    Private _IncursionPercentageKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Left as Nothing until a value is assigned.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Read at construction time, so each new instance records when it was built until overwritten.
    ''' _ModifiedDate behaves the same way.
    ''' </summary>
    Private _CreatedDate As Date = Now
    ''' <summary>
    ''' Both user ID fields default to 1.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1

    Property IncursionPercentageShortName As String
        Get
            Return _IncursionPercentageShortName
        End Get
        Set(value As String)
            ' Nothing and "" are equal under VB's string =, so assigning Nothing while the field
            ' holds "" is treated as no change.
            If _IncursionPercentageShortName = value Then Exit Property
            ' The check runs before the field is written, so a rejected value leaves the old one
            ' in place and raises no notification. The bounds are 0 and 50 for the short name and
            ' key, and 0 and 100 for the description.
            Validation.ValidateText(value, "Incursion Percentage Short Name", 0, 50)
            _IncursionPercentageShortName = value
            OnPropertyChanged("IncursionPercentageShortName")
        End Set
    End Property

    Property IncursionPercentageDescription As String
        Get
            Return _IncursionPercentageDescription
        End Get
        Set(value As String)
            If _IncursionPercentageDescription = value Then Exit Property
            Validation.ValidateText(value, "Incursion Percentage Description", 0, 100)
            _IncursionPercentageDescription = value
            OnPropertyChanged("IncursionPercentageDescription")
        End Set
    End Property

    Property IncursionPercentageKey As String
        Get
            Return _IncursionPercentageKey
        End Get
        Set(value As String)
            If _IncursionPercentageKey = value Then Exit Property
            Validation.ValidateText(value, "Incursion Percentage Key", 0, 50)
            _IncursionPercentageKey = value
            OnPropertyChanged("IncursionPercentageKey")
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

    Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(value() As Byte)
            ' CompareByteArray returning 0 counts as equal, so an array with identical bytes but a
            ' different reference is ignored. Otherwise the reference is stored, not a copy.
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
    ''' Fills a new webApi.IncursionPercentage from the current property values. TS is shared by
    ''' reference between the two objects.
    ''' </summary>
    Public Function GetAPIModel() As webApi.IncursionPercentage
        Dim api As New webApi.IncursionPercentage
        api.id = ID
        api.incursionPercentageShortName = IncursionPercentageShortName
        api.incursionPercentageDescription = IncursionPercentageDescription
        api.incursionPercentageKey = IncursionPercentageKey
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
    ''' Creates a new IncursionPercentage and hands it to the two-argument overload to be filled.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.IncursionPercentage) As IncursionPercentage
        Dim itm As New IncursionPercentage
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Writes ID first and then each field through its setter. If a setter throws partway, the
    ''' fields written before it are already changed on itm. The same itm that was passed in is
    ''' returned, so callers can update an existing item in place.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.IncursionPercentage, itm As IncursionPercentage) As IncursionPercentage
        itm.ID = api.id
        itm.IncursionPercentageShortName = api.incursionPercentageShortName
        itm.IncursionPercentageDescription = api.incursionPercentageDescription
        itm.IncursionPercentageKey = api.incursionPercentageKey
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
    ''' MustInherit, so a concrete subclass is required before a collection of IncursionPercentage
    ''' items can be used.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of IncursionPercentage)
    End Class

End Class
End Namespace

' Holds one landscape-value lookup row and converts it to and from webApi.LandscapeValue. The
' setters skip values equal to what is stored, so OnPropertyChanged is raised only when something
' changes. Text properties are validated before assignment, so a rejected value never replaces the
' current one. GetAPIModel and SetAPIModel mirror each other field for field, and SetAPIModel goes
' through the setters, so API data gets the same checks and notifications.
Imports System.ComponentModel

Namespace DBClasses
Public MustInherit Class DBC_LandscapeValue
    Inherits IQStaticItem

    Private _LandscapeValueShortName As String = ""
    Private _LandscapeValueDescription As String = ""
    Private _LandscapeValueKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Nothing until assigned.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Captured from Now as the object is constructed, so unsaved items carry their construction
    ''' time. _ModifiedDate starts the same way.
    ''' </summary>
    Private _CreatedDate As Date = Now
    ''' <summary>
    ''' Creator and modifier IDs both start at 1.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1

    Property LandscapeValueShortName As String
        Get
            Return _LandscapeValueShortName
        End Get
        Set(value As String)
            ' With VB string equality, Nothing matches "", so setting Nothing on an empty field
            ' exits without validating or notifying.
            If _LandscapeValueShortName = value Then Exit Property
            ' Validation precedes assignment, so if it throws, the previous value and its state
            ' remain. The short name and key use bounds 0 and 50, the description 0 and 100.
            Validation.ValidateText(value, "Landscape Value Short Name", 0, 50)
            _LandscapeValueShortName = value
            OnPropertyChanged("LandscapeValueShortName")
        End Set
    End Property

    Property LandscapeValueDescription As String
        Get
            Return _LandscapeValueDescription
        End Get
        Set(value As String)
            If _LandscapeValueDescription = value Then Exit Property
            Validation.ValidateText(value, "Landscape Value Description", 0, 100)
            _LandscapeValueDescription = value
            OnPropertyChanged("LandscapeValueDescription")
        End Set
    End Property

    Property LandscapeValueKey As String
        Get
            Return _LandscapeValueKey
        End Get
        Set(value As String)
            If _LandscapeValueKey = value Then Exit Property
            Validation.ValidateText(value, "Landscape Value Key", 0, 50)
            _LandscapeValueKey = value
            OnPropertyChanged("LandscapeValueKey")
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
            ' A result of 0 from CompareByteArray means identical content, so no change is raised.
            ' A different array is stored as the same reference the caller passed.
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
    ''' Creates a new transfer object from the current values. TS is copied as a reference, so the
    ''' item and the transfer object share one array.
    ''' </summary>
    Public Function GetAPIModel() As webApi.LandscapeValue
        Dim api As New webApi.LandscapeValue
        api.id = ID
        api.landscapeValueShortName = LandscapeValueShortName
        api.landscapeValueDescription = LandscapeValueDescription
        api.landscapeValueKey = LandscapeValueKey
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
    ''' Creates a new LandscapeValue and delegates filling it to the overload that takes a target.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.LandscapeValue) As LandscapeValue
        Dim itm As New LandscapeValue
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Assigns every field through its setter in this order. If one throws, itm keeps the values
    ''' already assigned before it. The passed itm is modified in place and returned.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.LandscapeValue, itm As LandscapeValue) As LandscapeValue
        itm.ID = api.id
        itm.LandscapeValueShortName = api.landscapeValueShortName
        itm.LandscapeValueDescription = api.landscapeValueDescription
        itm.LandscapeValueKey = api.landscapeValueKey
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
    ''' Marked MustInherit, so a subclass must be defined before a collection of LandscapeValue
    ''' items can be created.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of LandscapeValue)
    End Class

End Class
End Namespace

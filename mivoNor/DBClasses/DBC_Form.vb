' Holds one form lookup row as an editable object and converts it to and from webApi.Form. Each
' setter returns early when the new value equals the stored one, so change notifications fire only
' for real changes. Text values are validated before they are stored, so a failed check leaves the
' old value in place. The two SetAPIModel overloads share one path: the one-argument form creates
' a new Form and passes it to the two-argument form. That form pushes every transfer field through
' the setters.
Imports System.ComponentModel

Namespace DBClasses
Public MustInherit Class DBC_Form
    Inherits IQStaticItem

    Private _FormShortName As String = ""
    Private _FormDescription As String = ""
    Private _FormKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Starts as Nothing until assigned.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Evaluated when each instance is constructed, so a new object carries its construction time
    ''' until overwritten. _ModifiedDate works the same way.
    ''' </summary>
    Private _CreatedDate As Date = Now
    ''' <summary>
    ''' Both user ID fields start at 1 until they are assigned.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1

    Property FormShortName As String
        Get
            Return _FormShortName
        End Get
        Set(value As String)
            ' Nothing and "" compare equal under VB string rules, so setting Nothing on a
            ' still-empty name is ignored and no notification is raised.
            If _FormShortName = value Then Exit Property
            ' Validation comes before assignment. The short name and key are checked with bounds 0
            ' and 50, the description with 0 and 100.
            Validation.ValidateText(value, "Form Short Name", 0, 50)
            _FormShortName = value
            OnPropertyChanged("FormShortName")
        End Set
    End Property

    Property FormDescription As String
        Get
            Return _FormDescription
        End Get
        Set(value As String)
            If _FormDescription = value Then Exit Property
            Validation.ValidateText(value, "Form Description", 0, 100)
            _FormDescription = value
            OnPropertyChanged("FormDescription")
        End Set
    End Property

    Property FormKey As String
        Get
            Return _FormKey
        End Get
        Set(value As String)
            If _FormKey = value Then Exit Property
            Validation.ValidateText(value, "Form Key", 0, 50)
            _FormKey = value
            OnPropertyChanged("FormKey")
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
            ' Equality here is by byte content, with a CompareByteArray result of 0 treated as
            ' equal. A differing array is stored by reference, not copied.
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
    ''' Copies each property into a new webApi.Form. The TS array reference is shared with the
    ''' returned object.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Form
        Dim api As New webApi.Form
        api.id = ID
        api.formShortName = FormShortName
        api.formDescription = FormDescription
        api.formKey = FormKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID
        Return api
    End Function

    Public Shared Function SetAPIModel(api As webApi.Form) As Form
        Dim itm As New Form
        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Setters run in this order with their checks and notifications. If one throws, the earlier
    ''' assignments remain on itm. When an existing itm is supplied, it is updated in place and
    ''' returned.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Form, itm As Form) As Form
        itm.ID = api.id
        itm.FormShortName = api.formShortName
        itm.FormDescription = api.formDescription
        itm.FormKey = api.formKey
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
    ''' MustInherit, so only a subclass can serve as the concrete collection of Form items.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of Form)
    End Class

End Class
End Namespace

' Holds an ownership lookup record, including a row timestamp and created/modified audit values,
' and maps it to and from webApi.Ownership. Every property setter returns early when the value is
' unchanged; otherwise it stores the value and calls OnPropertyChanged. String setters first pass
' the value to Validation.ValidateText with a 0 minimum and a 50 or 100 maximum. GetAPIModel reads
' the fields out, and SetAPIModel writes an API object back through the setters, so incoming data
' gets the same validation and notifications.
Namespace DBClasses


  Public MustInherit Class DBC_Ownership
    Inherits IQStaticItem
    Private _OwnershipShortName As String = ""
    Public Property OwnershipShortName() As String
      Get
        Return _OwnershipShortName
      End Get
      Set(ByVal value As String)
        If _OwnershipShortName = value Then Exit Property
        Validation.ValidateText(value, "Ownership Short Name", 0, 50)
        _OwnershipShortName = value
        OnPropertyChanged("OwnershipShortName")
      End Set
    End Property


    Private _OwnershipDescription As String = ""
    Public Property OwnershipDescription() As String
      Get
        Return _OwnershipDescription
      End Get
      Set(ByVal value As String)
        If _OwnershipDescription = value Then Exit Property
        Validation.ValidateText(value, "Ownership Description", 0, 100)
        _OwnershipDescription = value
        OnPropertyChanged("OwnershipDescription")
      End Set
    End Property


    Private _OwnershipKey As String = ""
    Public Property OwnershipKey() As String
      Get
        Return _OwnershipKey
      End Get
      Set(ByVal value As String)
        If _OwnershipKey = value Then Exit Property
        Validation.ValidateText(value, "Ownership Key", 0, 50)
        _OwnershipKey = value
        OnPropertyChanged("OwnershipKey")
      End Set
    End Property


    Private _IsDefault As Boolean
    ''' <summary>
    ''' Overrides the base-class IsDefault, so code working through the IQStaticItem type reads and
    ''' writes this field.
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


    Private _IsDeleted As Boolean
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


    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value() As Byte)
        ' Byte arrays are compared through Validation.CompareByteArray rather than =. Only a
        ' result of 0 skips the update.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        ' Stores the caller's array reference without copying it, so later edits to that array
        ' show through TS without a notification.
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property


    ''' <summary>
    ''' Set to the local time when the instance is constructed, so a fresh object already has a
    ''' created date before any load. ModifiedDate is initialised the same way.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Public Property CreatedDate() As DateTime
      Get
        Return _CreatedDate
      End Get
      Set(ByVal value As DateTime)
        ' DateTime = compares ticks only, so two values that differ just in Kind count as equal
        ' and raise nothing.
        If _CreatedDate = value Then Exit Property
        _CreatedDate = value
        OnPropertyChanged("CreatedDate")
      End Set
    End Property


    ''' <summary>
    ''' New instances start with a user ID of 1 for both created and modified, not 0.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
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


    Private _ModifiedDate As DateTime = Now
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


    Private _ModifiedByUserID As Integer = 1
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

    Public Function GetAPIModel() As webApi.Ownership
      Dim itm As New webApi.Ownership
      itm.id = ID
      itm.ownershipShortName = OwnershipShortName
      itm.ownershipDescription = OwnershipDescription
      itm.ownershipKey = OwnershipKey
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      ' The same byte array instance is handed to the API object, so both sides share it.
      itm.tS = TS
      itm.createdDate = CreatedDate
      itm.createdByUserID = CreatedByUserID
      itm.modifiedDate = ModifiedDate
      itm.modifiedByUserID = ModifiedByUserID
      Return itm
    End Function

    Public Shared Function SetAPIModel(ByVal api As webApi.Ownership) As Ownership
      Dim itm As New Ownership
      Return SetAPIModel(api, itm)
    End Function

    Public Shared Function SetAPIModel(ByVal api As webApi.Ownership, ByVal itm As Ownership) As Ownership
      ' Fields are assigned through the setters in this order. A validation failure on a later
      ' string leaves itm partly updated.
      itm.ID = api.id
      itm.OwnershipShortName = api.ownershipShortName
      itm.OwnershipDescription = api.ownershipDescription
      itm.OwnershipKey = api.ownershipKey
      itm.IsDefault = api.isDefault
      itm.IsDeleted = api.isDeleted
      itm.TS = api.tS
      itm.CreatedDate = api.createdDate
      itm.CreatedByUserID = api.createdByUserID
      itm.ModifiedDate = api.modifiedDate
      itm.ModifiedByUserID = api.modifiedByUserID
      Return itm
    End Function


    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of Ownership)


    End Class


  End Class

End Namespace

' Stores the columns of one location row and converts them to and from webApi.Location. Setters
' skip unchanged values, check key and description lengths through Validation.ValidateText, and
' raise a property change; the audit fields start at the creation time and user ID 1. GetAPIModel
' builds a new API object from the fields, and SetAPIModel copies an API object back into a given
' item.
Namespace DBClasses


  ''' <summary>
  ''' Base for location reference rows: description, key, flags and audit fields.
  ''' </summary>
  Public MustInherit Class DBC_Location
    Inherits IQStaticItem
    Private _LocationDescription As String = ""
    Public Property LocationDescription() As String
      Get
        Return _LocationDescription
      End Get
      Set(ByVal value As String)
        If _LocationDescription = value Then Exit Property
        ' Description bounds are 0 and 100, while the key uses 0 and 50; validation runs before
        ' the field is stored.
        Validation.ValidateText(value, "Location Description", 0, 100)
        _LocationDescription = value
        OnPropertyChanged("LocationDescription")
      End Set
    End Property

    Private _LocationKey As String = ""
    Public Property LocationKey() As String
      Get
        Return _LocationKey
      End Get
      Set(ByVal value As String)
        ' Equal values leave without validating or notifying, so writing the same key again raises
        ' nothing.
        If _LocationKey = value Then Exit Property
        Validation.ValidateText(value, "Location Key", 0, 50)
        _LocationKey = value
        OnPropertyChanged("LocationKey")
      End Set
    End Property

    Private _IsDefault As Boolean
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
    ''' <summary>
    ''' IQItem.Collection.GetView leaves items whose IsDeleted is True out of a drop-down's view
    ''' unless the item is the one already chosen.
    ''' </summary>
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
      Set(ByVal value As Byte())
        ' A CompareByteArray result of 0 counts as equal and leaves both the stored array and the
        ' bindings alone.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Set from Now at construction, then replaced by the API's value in SetAPIModel.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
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

    ''' <summary>
    ''' Returns a new API object on each call; the TS array is assigned, not copied, so the API
    ''' object and this item share one array.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Location
      Dim itm As New webApi.Location
      itm.id = ID
      itm.locationDescription = LocationDescription
      itm.locationKey = LocationKey
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      itm.tS = TS
      itm.createdDate = CreatedDate
      itm.createdByUserID = CreatedByUserID
      itm.modifiedDate = ModifiedDate
      itm.modifiedByUserID = ModifiedByUserID
      Return itm
    End Function

    ''' <summary>
    ''' Writes into the item given rather than creating one, so callers can refresh items already
    ''' bound; assigning ID first means the change events that follow come from an item already
    ''' carrying the API's ID.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.Location, ByVal itm As Location) As Location
      itm.ID = api.id
      itm.LocationDescription = api.locationDescription
      itm.LocationKey = api.locationKey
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
    ''' Location lists derive from this, typed on Location.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of Location)
    End Class

  End Class

End Namespace

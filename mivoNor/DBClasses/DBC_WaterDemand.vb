Namespace DBClasses


  ''' <summary>
  ''' Base for water demand reference rows. Only loaded from the service, so there is no GetAPIModel.
  ''' </summary>
  Public MustInherit Class DBC_WaterDemand
    Inherits IQStaticItem
    ''' <summary>
    ''' Begins empty, so the property never reads Nothing before assignment.
    ''' </summary>
    Private _WaterDemandDescription As String = ""
    Public Property WaterDemandDescription() As String
      Get
        Return _WaterDemandDescription
      End Get
      Set(ByVal value As String)
        ' Unchanged text exits before validation, so re-applying service data raises no event.
        If _WaterDemandDescription = value Then Exit Property
        ' Validated against bounds 0 and 100 before the write, so a throw leaves the old text.
        Validation.ValidateText(value, "Water Demand Description", 0, 100)
        _WaterDemandDescription = value
        OnPropertyChanged("WaterDemandDescription")
      End Set
    End Property

    Private _WaterDemandKey As String = ""
    Public Property WaterDemandKey() As String
      Get
        Return _WaterDemandKey
      End Get
      Set(ByVal value As String)
        If _WaterDemandKey = value Then Exit Property
        ' Key bounds are 0 and 50, checked the same way.
        Validation.ValidateText(value, "Water Demand Key", 0, 50)
        _WaterDemandKey = value
        OnPropertyChanged("WaterDemandKey")
      End Set
    End Property

    Private _IsDefault As Boolean
    ''' <summary>
    ''' Overrides the base member, so base-class logic reading IsDefault sees this value.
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

    ''' <summary>
    ''' Stored as given; no rule here ties it to IsDefault.
    ''' </summary>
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

    ''' <summary>
    ''' Stores the reference passed in rather than a copy of the bytes.
    ''' </summary>
    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value As Byte())
        ' Only a CompareByteArray result of 0 skips the update.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Taken from Now at construction, in local time, with a separate call for ModifiedDate.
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

    ''' <summary>
    ''' A new row carries user ID 1 until it is set.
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

    ''' <summary>
    ''' The only conversion here runs from webApi.WaterDemand onto the item. Each value passes
    ''' through its setter, so strings are validated and changes announced individually. A setter
    ''' that throws leaves the earlier fields already written. The TS array from the service model
    ''' is stored as is. The same itm is returned.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.WaterDemand, ByVal itm As WaterDemand) As WaterDemand
      itm.ID = api.id
      itm.WaterDemandDescription = api.waterDemandDescription
      itm.WaterDemandKey = api.waterDemandKey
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
    ''' Only a derived collection over WaterDemand can be created.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of WaterDemand)
    End Class

  End Class

End Namespace

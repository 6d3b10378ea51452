Namespace DBClasses


  ''' <summary>
  ''' Base for obstacle reference rows: description, key, flags and audit fields.
  ''' </summary>
  Public MustInherit Class DBC_Obstacle
    Inherits IQStaticItem
    ''' <summary>
    ''' Starts as "" so a new item never reads Nothing. VB string equality treats Nothing as equal
    ''' to "", so assigning Nothing to an empty description is ignored by the guard.
    ''' </summary>
    Private _ObstacleDescription As String = ""
    Public Property ObstacleDescription() As String
      Get
        Return _ObstacleDescription
      End Get
      Set(ByVal value As String)
        ' An unchanged value exits before validation and notification, so SetAPIModel rewriting
        ' identical data raises no events.
        If _ObstacleDescription = value Then Exit Property
        ' Validation runs before the write, so if it throws, the old description stays and no
        ' change is announced.
        Validation.ValidateText(value, "Obstacle Description", 0, 100)
        _ObstacleDescription = value
        OnPropertyChanged("ObstacleDescription")
      End Set
    End Property

    Private _ObstacleKey As String = ""
    Public Property ObstacleKey() As String
      Get
        Return _ObstacleKey
      End Get
      Set(ByVal value As String)
        If _ObstacleKey = value Then Exit Property
        Validation.ValidateText(value, "Obstacle Key", 0, 50)
        _ObstacleKey = value
        OnPropertyChanged("ObstacleKey")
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
    ''' Stores the caller's array reference, not a copy, so editing those bytes later changes TS
    ''' without a notification.
    ''' </summary>
    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value As Byte())
        ' Only a CompareByteArray result of 0 counts as unchanged.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Each initialiser calls Now on its own as the instance is built. A new item's CreatedDate and
    ''' ModifiedDate therefore hold local time and may differ by a few ticks.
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
    ''' User ID 1 is what a new item carries until a caller or SetAPIModel overwrites it.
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
    ''' Returns a fresh webApi.Obstacle on each call and reads values through the getters, so
    ''' nothing is validated or announced. The result shares the same TS array.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Obstacle
      Dim itm As New webApi.Obstacle
      itm.id = ID
      itm.obstacleDescription = ObstacleDescription
      itm.obstacleKey = ObstacleKey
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
    ''' Writes onto the given item through its setters, so changed values are validated and
    ''' announced one by one. If a setter throws, the fields set before it keep their new values.
    ''' The same instance is returned.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.Obstacle, ByVal itm As Obstacle) As Obstacle
      itm.ID = api.id
      itm.ObstacleDescription = api.obstacleDescription
      itm.ObstacleKey = api.obstacleKey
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
    ''' MustInherit, so only a derived collection can be created; it fixes Obstacle as the element
    ''' type.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of Obstacle)
    End Class

  End Class

End Namespace

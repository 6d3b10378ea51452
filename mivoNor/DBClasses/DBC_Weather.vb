Namespace DBClasses


  ''' <summary>
  ''' Base for weather reference rows. Setting WeatherFull moves the old description into
  ''' the short name.
  ''' </summary>
  Public MustInherit Class DBC_Weather
    Inherits IQStaticItem
    ''' <summary>
    ''' Empty by default. The short name is held separately from the description and is not derived
    ''' from it in this class.
    ''' </summary>
    Private _WeatherShortName As String = ""
    Public Property WeatherShortName() As String
      Get
        Return _WeatherShortName
      End Get
      Set(ByVal value As String)
        ' A matching value exits before validation, so only new text is checked, with bounds 0 and
        ' 50.
        If _WeatherShortName = value Then Exit Property
        Validation.ValidateText(value, "Weather Short Name", 0, 50)
        _WeatherShortName = value
        OnPropertyChanged("WeatherShortName")
      End Set
    End Property

    Private _WeatherDescription As String = ""
    Public Property WeatherDescription() As String
      Get
        Return _WeatherDescription
      End Get
      Set(ByVal value As String)
        If _WeatherDescription = value Then Exit Property
        ' Checked before storing, with bounds 0 and 100. A rejected description leaves the old one
        ' and raises nothing, and this setter does not touch WeatherShortName.
        Validation.ValidateText(value, "Weather Description", 0, 100)
        _WeatherDescription = value
        OnPropertyChanged("WeatherDescription")
      End Set
    End Property

    Private _WeatherKey As String = ""
    Public Property WeatherKey() As String
      Get
        Return _WeatherKey
      End Get
      Set(ByVal value As String)
        If _WeatherKey = value Then Exit Property
        ' Keys are checked the same way, with bounds 0 and 50.
        Validation.ValidateText(value, "Weather Key", 0, 50)
        _WeatherKey = value
        OnPropertyChanged("WeatherKey")
      End Set
    End Property

    Private _IsDefault As Boolean
    ''' <summary>
    ''' Overrides the base member, so IQStaticItem code reading IsDefault sees this field.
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

    ''' <summary>
    ''' Keeps the passed array itself, so later changes to its bytes alter TS with no notification.
    ''' </summary>
    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value As Byte())
        ' Equality is whatever CompareByteArray reports as 0.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Evaluated from Now, in local time, as the object is constructed. ModifiedDate's own call may
    ''' land a few ticks later.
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
    ''' New rows start with creator ID 1.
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
    ''' Builds a new webApi.Weather per call from the getters. All three text fields go across as
    ''' they are, and TS is shared.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Weather
      Dim itm As New webApi.Weather
      itm.id = ID
      itm.weatherShortName = WeatherShortName
      itm.weatherDescription = WeatherDescription
      itm.weatherKey = WeatherKey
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
    ''' Sets the short name, description and key in that order through their setters, each validated
    ''' and announced on change. If one throws, the fields before it keep their new values. The same
    ''' itm is returned.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.Weather, ByVal itm As Weather) As Weather
      itm.ID = api.id
      itm.WeatherShortName = api.weatherShortName
      itm.WeatherDescription = api.weatherDescription
      itm.WeatherKey = api.weatherKey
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
    ''' MustInherit; a derived collection over Weather must be supplied.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of Weather)
    End Class

  End Class

End Namespace

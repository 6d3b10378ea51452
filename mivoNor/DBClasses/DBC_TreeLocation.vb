' Holds a tree's location data and converts it to and from webApi.TreeLocation. The data covers
' X/Y values, a distance, direction text, location references, a GPS offset with its direction, an
' estimated flag, and WGS84 latitude, longitude and altitude. Text setters check length limits
' before storing, while numeric setters only check for a change. Five coordinate values have
' protected backing fields that derived classes can write directly. GetAPIModel and SetAPIModel
' cover the same sixteen values, including the inherited TreeNo.
Namespace DBClasses
Public MustInherit Class DBC_TreeLocation
  Inherits TreeNumberItem

  Public Sub New(ByVal tree As Tree)
    MyBase.New(tree)
  End Sub

  Private _TreeID As Integer
  Public Property TreeID() As Integer
    Get
      Return _TreeID
    End Get
    Set(ByVal value As Integer)
      If _TreeID = value Then Exit Property
      _TreeID = value
      OnPropertyChanged("TreeID")
    End Set
  End Property

  ''' <summary>
  ''' Protected so a derived class can set the coordinate without the setter. Such a write skips the
  ''' change check and raises no PropertyChanged, so listeners see no event for it.
  ''' </summary>
  Protected _LocationX As Double?
  Public Property LocationX() As Double?
    Get
      Return _LocationX
    End Get
    Set(ByVal value As Double?)
      ' Example: with 10.5 stored, assigning 10.5 exits. Assigning Nothing stores null and
      ' notifies, because Nullable Equals is False when only one side has a value.
      If Me._LocationX.Equals(value) Then Exit Property
      Me._LocationX = value
      Me.OnPropertyChanged("LocationX")
    End Set
  End Property

  Protected _LocationY As Double?
  Public Property LocationY() As Double?
    Get
      Return _LocationY
    End Get
    Set(ByVal value As Double?)
      If Me._LocationY.Equals(value) Then Exit Property
      Me._LocationY = value
      Me.OnPropertyChanged("LocationY")
    End Set
  End Property

  Private _Distance As Double?
  Public Property Distance() As Double?
    Get
      Return _Distance
    End Get
    Set(ByVal value As Double?)
      If Me._Distance.Equals(value) Then Exit Property
      Me._Distance = value
      Me.OnPropertyChanged("Distance")
    End Set
  End Property

  Private _Direction As String = ""
  Public Property Direction() As String
    Get
      Return _Direction
    End Get
    Set(ByVal value As String)
      If _Direction = value Then Exit Property
      ' Validation runs after the equality check, so re-assigning the current text is never
      ' validated. It runs before the store, so if ValidateText throws, the old direction stays
      ' and no notification is sent.
      Validation.ValidateText(value, "Direction", 0, 100)
      _Direction = value
      OnPropertyChanged("Direction")
    End Set
  End Property

  Private _DirectionFrom As String = ""
  Public Property DirectionFrom() As String
    Get
      Return _DirectionFrom
    End Get
    Set(ByVal value As String)
      If _DirectionFrom = value Then Exit Property
      Validation.ValidateText(value, "Direction From", 0, 100)
      _DirectionFrom = value
      OnPropertyChanged("DirectionFrom")
    End Set
  End Property

  ''' <summary>
  ''' A new location starts with this flag False.
  ''' </summary>
  Private _IsEstimated As Boolean
  Public Property IsEstimated() As Boolean
    Get
      Return _IsEstimated
    End Get
    Set(ByVal value As Boolean)
      If _IsEstimated = value Then Exit Property
      _IsEstimated = value
      OnPropertyChanged("IsEstimated")
    End Set
  End Property

  Private _LocationReferences As String = ""
  Public Property LocationReferences() As String
    Get
      Return _LocationReferences
    End Get
    Set(ByVal value As String)
      If _LocationReferences = value Then Exit Property
      ' LocationReferences allows the longest text in this class, with limits of 0 to 1000. The
      ' direction fields allow 100 and GPSOffsetDirection allows 250.
      Validation.ValidateText(value, "Location References", 0, 1000)
      _LocationReferences = value
      OnPropertyChanged("LocationReferences")
    End Set
  End Property

  Private _GPSOffset As Double?
  Public Property GPSOffset() As Double?
    Get
      Return _GPSOffset
    End Get
    Set(ByVal value As Double?)
      If Me._GPSOffset.Equals(value) Then Exit Property
      Me._GPSOffset = value
      Me.OnPropertyChanged("GPSOffset")
    End Set
  End Property

  Private _GPSOffsetDirection As String = ""
  Public Property GPSOffsetDirection() As String
    Get
      Return _GPSOffsetDirection
    End Get
    Set(ByVal value As String)
      If _GPSOffsetDirection = value Then Exit Property
      Validation.ValidateText(value, "G P S Offset Direction", 0, 250)
      _GPSOffsetDirection = value
      OnPropertyChanged("GPSOffsetDirection")
    End Set
  End Property

  Private _TreeLocationGUID As Guid?
  Public Property TreeLocationGUID() As Guid?
    Get
      Return _TreeLocationGUID
    End Get
    Set(ByVal value As Guid?)
      If Me._TreeLocationGUID.Equals(value) Then Exit Property
      Me._TreeLocationGUID = value
      Me.OnPropertyChanged("TreeLocationGUID")
    End Set
  End Property

  ''' <summary>
  ''' Like the X/Y pair, the three WGS84 values have protected fields, so derived code can fill them
  ''' together without each assignment raising its own notification.
  ''' </summary>
  Protected _LatitudeWGS84 As Double?
  Public Property LatitudeWGS84() As Double?
    Get
      Return _LatitudeWGS84
    End Get
    Set(ByVal value As Double?)
      If Me._LatitudeWGS84.Equals(value) Then Exit Property
      Me._LatitudeWGS84 = value
      Me.OnPropertyChanged("LatitudeWGS84")
    End Set
  End Property

  Protected _LongitudeWGS84 As Double?
  Public Property LongitudeWGS84() As Double?
    Get
      Return _LongitudeWGS84
    End Get
    Set(ByVal value As Double?)
      If Me._LongitudeWGS84.Equals(value) Then Exit Property
      Me._LongitudeWGS84 = value
      Me.OnPropertyChanged("LongitudeWGS84")
    End Set
  End Property

  Protected _AltitudeWGS84 As Double?
  Public Property AltitudeWGS84() As Double?
    Get
      Return _AltitudeWGS84
    End Get
    Set(ByVal value As Double?)
      If Me._AltitudeWGS84.Equals(value) Then Exit Property
      Me._AltitudeWGS84 = value
      Me.OnPropertyChanged("AltitudeWGS84")
    End Set
  End Property

  ''' <summary>
  ''' Reads through the properties, so TreeNo comes from the inherited member and every other value
  ''' from this class.
  ''' </summary>
  Function GetAPIModel() As webApi.TreeLocation
    Dim result As New webApi.TreeLocation
    result.id = Me.ID
    result.treeID = Me.TreeID
    result.treeNo = Me.TreeNo
    result.locationX = Me.LocationX
    result.locationY = Me.LocationY
    result.distance = Me.Distance
    result.direction = Me.Direction
    result.directionFrom = Me.DirectionFrom
    result.isEstimated = Me.IsEstimated
    result.locationReferences = Me.LocationReferences
    result.gPSOffset = Me.GPSOffset
    result.gPSOffsetDirection = Me.GPSOffsetDirection
    result.treeLocationGUID = Me.TreeLocationGUID
    result.latitudeWGS84 = Me.LatitudeWGS84
    result.longitudeWGS84 = Me.LongitudeWGS84
    result.altitudeWGS84 = Me.AltitudeWGS84
    Return result
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TreeLocation, ByVal tree As Tree) As TreeLocation
    Dim item As New TreeLocation(tree)
    Return SetAPIModel(api, item)
  End Function

  ''' <summary>
  ''' Assigns in declaration order through the setters, so text values are checked as they arrive.
  ''' If ValidateText throws, the values assigned above it stay on the item.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TreeLocation, ByVal itm As TreeLocation) As TreeLocation
    itm.ID = api.id
    itm.TreeID = api.treeID
    itm.TreeNo = api.treeNo
    itm.LocationX = api.locationX
    itm.LocationY = api.locationY
    itm.Distance = api.distance
    itm.Direction = api.direction
    itm.DirectionFrom = api.directionFrom
    itm.IsEstimated = api.isEstimated
    itm.LocationReferences = api.locationReferences
    itm.GPSOffset = api.gPSOffset
    itm.GPSOffsetDirection = api.gPSOffsetDirection
    itm.TreeLocationGUID = api.treeLocationGUID
    itm.LatitudeWGS84 = api.latitudeWGS84
    itm.LongitudeWGS84 = api.longitudeWGS84
    itm.AltitudeWGS84 = api.altitudeWGS84
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TreeLocation)

    Public Sub New(ByVal tree As Tree)
      MyBase.New(tree)
    End Sub

  End Class


End Class
End Namespace

' Stores a height measurement taken in a tree survey and maps it to and from webApi.TreeHeight. It
' holds a survey ID, a height, an optional HeightToLive value and an optional GUID. The tree
' number that both mapping methods carry is TreeNo, which this class inherits rather than
' declares. Setters skip unchanged values and raise OnPropertyChanged otherwise.
Namespace DBClasses
Public MustInherit Class DBC_TreeHeight
  Inherits TreeSurveyNumberValueItem

  Public Sub New(ByVal treeSurvey As TreeSurvey)
    MyBase.New(treeSurvey)
  End Sub

  Private _TreeSurveyID As Integer
  Public Property TreeSurveyID() As Integer
    Get
      Return _TreeSurveyID
    End Get
    Set(ByVal value As Integer)
      If _TreeSurveyID = value Then Exit Property
      _TreeSurveyID = value
      OnPropertyChanged("TreeSurveyID")
    End Set
  End Property

  Private _Height As Double
  Public Property Height() As Double
    Get
      Return _Height
    End Get
    Set(ByVal value As Double)
      ' A plain Double compared with =, so 0 and -0 count as equal while NaN never does. Assigning
      ' NaN raises a notification each time.
      If _Height = value Then Exit Property
      _Height = value
      OnPropertyChanged("Height")
    End Set
  End Property

  Private _HeightToLive As Double?
  Public Property HeightToLive() As Double?
    Get
      Return _HeightToLive
    End Get
    Set(ByVal value As Double?)
      If Me._HeightToLive.Equals(value) Then Exit Property
      Me._HeightToLive = value
      Me.OnPropertyChanged("HeightToLive")
    End Set
  End Property

  Private _TreeHeightGUID As Guid?
  Public Property TreeHeightGUID() As Guid?
    Get
      Return _TreeHeightGUID
    End Get
    Set(ByVal value As Guid?)
      If Me._TreeHeightGUID.Equals(value) Then Exit Property
      Me._TreeHeightGUID = value
      Me.OnPropertyChanged("TreeHeightGUID")
    End Set
  End Property

  Function GetAPIModel() As webApi.TreeHeight
    Dim result As New webApi.TreeHeight
    result.id = Me.ID
    result.treeSurveyID = Me.TreeSurveyID
    result.treeNo = Me.TreeNo
    result.height = Me.Height
    result.heightToLive = Me.HeightToLive
    result.treeHeightGUID = Me.TreeHeightGUID
    Return result
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TreeHeight, ByVal treeSurvey As TreeSurvey) As TreeHeight
    Dim item As New TreeHeight(treeSurvey)
    Return SetAPIModel(api, item)
  End Function

  ''' <summary>
  ''' Sets the inherited TreeNo as well as this class's own fields.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TreeHeight, ByVal itm As TreeHeight) As TreeHeight
    itm.ID = api.id
    itm.TreeSurveyID = api.treeSurveyID
    itm.TreeNo = api.treeNo
    itm.Height = api.height
    itm.HeightToLive = api.heightToLive
    itm.TreeHeightGUID = api.treeHeightGUID
    Return itm
  End Function

  ''' <summary>
  ''' Items are held in a TreeNumberItemCollection, the only collection among these classes built on
  ''' that base.
  ''' </summary>
  Public MustInherit Class Collection
    Inherits TreeNumberItemCollection(Of TreeHeight)

    Public Sub New(ByVal treeSurvey As TreeSurvey)
      MyBase.New(treeSurvey)
    End Sub

  End Class


End Class
End Namespace

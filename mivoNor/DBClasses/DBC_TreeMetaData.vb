' Attaches free-text metadata to a tree under a metadata ID, with an optional tree number and
' GUID, and maps it to and from webApi.TreeMetaData. Setters store only changed values and then
' raise OnPropertyChanged. SetAPIModel fills an item through them, so reloading unchanged data
' raises nothing.
Namespace DBClasses
Public MustInherit Class DBC_TreeMetaData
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

  Private _MetaDataID As Integer
  Public Property MetaDataID() As Integer
    Get
      Return _MetaDataID
    End Get
    Set(ByVal value As Integer)
      If _MetaDataID = value Then Exit Property
      _MetaDataID = value
      OnPropertyChanged("MetaDataID")
    End Set
  End Property

  ''' <summary>
  ''' Nullable, so Equals is used for the change check: null to null is no change, while null to 3.0
  ''' is a change that notifies.
  ''' </summary>
  Private _TreeNo As Double?
  Public Property TreeNo() As Double?
    Get
      Return _TreeNo
    End Get
    Set(ByVal value As Double?)
      If Me._TreeNo.Equals(value) Then Exit Property
      Me._TreeNo = value
      Me.OnPropertyChanged("TreeNo")
    End Set
  End Property

  Private _MetaData As String = ""
  Public Property MetaData() As String
    Get
      Return _MetaData
    End Get
    Set(ByVal value As String)
      ' MetaData has no length validation. VB treats Nothing and "" as equal, so a null arriving
      ' from the API leaves an empty field as "" and raises nothing.
      If Me._MetaData = value Then Exit Property
      Me._MetaData = value
      Me.OnPropertyChanged("MetaData")
    End Set
  End Property

  Private _TreeMetaDataGUID As Guid?
  Public Property TreeMetaDataGUID() As Guid?
    Get
      Return _TreeMetaDataGUID
    End Get
    Set(ByVal value As Guid?)
      If Me._TreeMetaDataGUID.Equals(value) Then Exit Property
      Me._TreeMetaDataGUID = value
      Me.OnPropertyChanged("TreeMetaDataGUID")
    End Set
  End Property

  Function GetAPIModel() As webApi.TreeMetaData
    Dim result As New webApi.TreeMetaData
    result.id = Me.ID
    result.treeID = Me.TreeID
    result.metaDataID = Me.MetaDataID
    result.treeNo = Me.TreeNo
    result.metaData = Me.MetaData
    result.treeMetaDataGUID = Me.TreeMetaDataGUID
    Return result
  End Function

  ''' <summary>
  ''' Creates a new TreeMetaData for the tree and delegates to the copying overload.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TreeMetaData, ByVal tree As Tree) As TreeMetaData
    Dim item As New TreeMetaData(tree)
    Return SetAPIModel(api, item)
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TreeMetaData, ByVal itm As TreeMetaData) As TreeMetaData
    itm.ID = api.id
    itm.TreeID = api.treeID
    itm.MetaDataID = api.metaDataID
    itm.TreeNo = api.treeNo
    itm.MetaData = api.metaData
    itm.TreeMetaDataGUID = api.treeMetaDataGUID
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TreeMetaData)

    Public Sub New(ByVal tree As Tree)
      MyBase.New(tree)
    End Sub

  End Class


End Class
End Namespace

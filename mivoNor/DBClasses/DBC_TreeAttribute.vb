' Links a Tree to an attribute by ID, with an optional GUID, and maps the record to and from
' webApi.TreeAttribute. Setters store only changed values and report each change through
' OnPropertyChanged. As a result, SetAPIModel notifies only for the fields an API object actually
' alters.
Namespace DBClasses
Public MustInherit Class DBC_TreeAttribute
  Inherits TreeItem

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

  Private _AttributeID As Integer
  Public Property AttributeID() As Integer
    Get
      Return _AttributeID
    End Get
    Set(ByVal value As Integer)
      If _AttributeID = value Then Exit Property
      _AttributeID = value
      OnPropertyChanged("AttributeID")
    End Set
  End Property

  ''' <summary>
  ''' Nullable, so a record can exist without a GUID. Equals treats two nulls as equal, so clearing
  ''' an already empty GUID raises nothing.
  ''' </summary>
  Private _TreeAttributeGUID As Guid?
  Public Property TreeAttributeGUID() As Guid?
    Get
      Return _TreeAttributeGUID
    End Get
    Set(ByVal value As Guid?)
      If Me._TreeAttributeGUID.Equals(value) Then Exit Property
      Me._TreeAttributeGUID = value
      Me.OnPropertyChanged("TreeAttributeGUID")
    End Set
  End Property

  Function GetAPIModel() As webApi.TreeAttribute
    Dim result As New webApi.TreeAttribute
    result.id = Me.ID
    result.treeID = Me.TreeID
    result.attributeID = Me.AttributeID
    result.treeAttributeGUID = Me.TreeAttributeGUID
    Return result
  End Function

  ''' <summary>
  ''' Builds a new TreeAttribute for the tree and fills it through the overload below.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TreeAttribute, ByVal tree As Tree) As TreeAttribute
    Dim item As New TreeAttribute(tree)
    Return SetAPIModel(api, item)
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TreeAttribute, ByVal itm As TreeAttribute) As TreeAttribute
    itm.ID = api.id
    itm.TreeID = api.treeID
    itm.AttributeID = api.attributeID
    itm.TreeAttributeGUID = api.treeAttributeGUID
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TreeAttribute)

    Public Sub New(ByVal tree As Tree)
      MyBase.New(tree)
    End Sub

  End Class


End Class
End Namespace

' Links a species to a tree with a quantity, keyed by tree and species ids and an optional GUID,
' as a TreeNumberItem owned by a Tree. Setters skip equal values and raise OnPropertyChanged
' otherwise. GetAPIModel and SetAPIModel map the fields to and from the web API's TreeSpecies
' model.
Imports Telerik.Windows.Controls

Namespace DBClasses
Public MustInherit Class DBC_TreeSpecies
	Inherits TreeNumberItem

	Public Sub New(ByVal tree As Tree)
		MyBase.New(tree)
	End Sub

	Private _TreeID As Integer
	Public Property TreeID() As Integer
		Get
			Return Me._TreeID
		End Get
		Set(ByVal value As Integer)
			If Me._TreeID = value Then Return
			Me._TreeID = value
			OnPropertyChanged("TreeID")
		End Set
	End Property

	Private _SpeciesID As Integer
	Public Property SpeciesID() As Integer
		Get
			Return Me._SpeciesID
		End Get
		Set(ByVal value As Integer)
			If Me._SpeciesID = value Then Return
			Me._SpeciesID = value
			OnPropertyChanged("SpeciesID")
		End Set
	End Property

	''' <summary>
	''' No range check is made, so zero or negative quantities are stored as given.
	''' </summary>
	Private _Quantity As Integer
	Public Property Quantity() As Integer
		Get
			Return Me._Quantity
		End Get
		Set(ByVal value As Integer)
			If Me._Quantity = value Then Return
			Me._Quantity = value
			OnPropertyChanged("Quantity")
		End Set
	End Property

	Private _TreeSpeciesGUID As Guid?
    Public Property TreeSpeciesGUID() As Guid?
		Get
			Return Me._TreeSpeciesGUID
		End Get
		Set(ByVal value As Guid?)
			If Me._TreeSpeciesGUID.Equals(value) Then Return
			Me._TreeSpeciesGUID = value
			OnPropertyChanged("TreeSpeciesGUID")
		End Set
	End Property

	''' <summary>
	''' TreeNo is not declared here; it comes from the TreeNumberItem base and is still carried in
	''' both directions.
	''' </summary>
	Public Function GetAPIModel() As mivoNor.webApi.TreeSpecies
		Dim apiModel As New mivoNor.webApi.TreeSpecies
		apiModel.id = Me.ID
		apiModel.treeID = Me.TreeID
		apiModel.speciesID = Me.SpeciesID
		apiModel.treeNo = Me.TreeNo
		apiModel.quantity = Me.Quantity
		apiModel.treeSpeciesGUID = Me.TreeSpeciesGUID
		Return apiModel
	End Function

	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreeSpecies, ByVal tree As Tree) As TreeSpecies
		' If we are explicitly supplying a tree this item does not need to be added to the tree
		Dim itm As New TreeSpecies(tree)
		Return SetAPIModel(api, itm)
	End Function

	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreeSpecies, ByVal itm As TreeSpecies) As TreeSpecies
		itm.ID = api.id
		itm.TreeID = api.treeID
		itm.SpeciesID = api.speciesID
		itm.TreeNo = api.treeNo
		itm.Quantity = api.quantity
		itm.TreeSpeciesGUID = api.treeSpeciesGUID
		Return itm
	End Function

	Public MustInherit Shadows Class Collection
		Inherits TreeItemCollection(Of TreeSpecies)

		''' <summary>
		''' The collection is owned by a Tree rather than a survey, matching the item constructor.
		''' </summary>
		Public Sub New(ByVal tree As Tree)
			MyBase.New(tree)
		End Sub

	End Class

End Class
End Namespace

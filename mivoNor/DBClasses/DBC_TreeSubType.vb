' Holds the editable fields of a tree sub type record and converts them to and from the
' webApi.TreeSubType transfer object. Every setter returns early when the value is unchanged.
' Otherwise it stores the value and calls OnPropertyChanged with the property name, so listeners
' hear only real changes. The three text fields go through Validation.ValidateText before they are
' stored. GetAPIModel and the SetAPIModel overloads copy the same eight values in opposite
' directions, so a round trip keeps them all.
Namespace DBClasses
Public MustInherit Class DBC_TreeSubType : Inherits IQStaticItem

#Region "Constructor"

#End Region

#Region "Properties"

	Private _TreeSubTypeShortName As String = ""
	Public Property TreeSubTypeShortName As String
		Get
			Return _TreeSubTypeShortName
		End Get
		Set(value As String)
			' VB string = treats Nothing and "" as equal, so assigning Nothing to a field holding
			' "" returns here: the field stays "" and no notification is raised.
			If _TreeSubTypeShortName = value Then Return
			' This runs before the assignment, so if the call throws, the field keeps its old
			' value and no change is raised. The description setter below passes the bounds 0 and
			' 100 instead.
			Validation.ValidateText(value, "Tree Sub Type Short Name", 0, 50)
			_TreeSubTypeShortName = value
			OnPropertyChanged("TreeSubTypeShortName")
		End Set
	End Property

	Private _TreeSubTypeDescription As String = ""
	Public Property TreeSubTypeDescription As String
		Get
			Return _TreeSubTypeDescription
		End Get
		Set(value As String)
			If _TreeSubTypeDescription = value Then Return
			Validation.ValidateText(value, "Tree Sub Type Description", 0, 100)
			_TreeSubTypeDescription = value
			OnPropertyChanged("TreeSubTypeDescription")
		End Set
	End Property

	Private _TreeSubTypeKey As String = ""
	Public Property TreeSubTypeKey As String
		Get
			Return _TreeSubTypeKey
		End Get
		Set(value As String)
			If _TreeSubTypeKey = value Then Return
			Validation.ValidateText(value, "Tree Sub Type Key", 0, 50)
			_TreeSubTypeKey = value
			OnPropertyChanged("TreeSubTypeKey")
		End Set
	End Property

	Private _CanRestrictRooting As Boolean
	Public Property CanRestrictRooting As Boolean
		Get
			Return _CanRestrictRooting
		End Get
		Set(value As Boolean)
			If _CanRestrictRooting = value Then Return
			_CanRestrictRooting = value
			OnPropertyChanged("CanRestrictRooting")
		End Set
	End Property

	Private _CADMetaData As String = ""
	Public Property CADMetaData As String
		Get
			Return _CADMetaData
		End Get
		Set(value As String)
			If _CADMetaData = value Then Return
			_CADMetaData = value
			OnPropertyChanged("CADMetaData")
		End Set
	End Property

	Private _IsDefault As Boolean
	Public Overrides Property IsDefault As Boolean
		Get
			Return _IsDefault
		End Get
		Set(value As Boolean)
			If _IsDefault = value Then Return
			_IsDefault = value
			OnPropertyChanged("IsDefault")
		End Set
	End Property

	Private _IsDeleted As Boolean
	Public Overrides Property IsDeleted As Boolean
		Get
			Return _IsDeleted
		End Get
		Set(value As Boolean)
			If _IsDeleted = value Then Return
			_IsDeleted = value
			OnPropertyChanged("IsDeleted")
		End Set
	End Property

#End Region

#Region "Functions"

	Function GetAPIModel() As webApi.TreeSubType
		Dim obj As New webApi.TreeSubType
		obj.id = Me.ID
		obj.treeSubTypeShortName = Me.TreeSubTypeShortName
		obj.treeSubTypeDescription = Me.TreeSubTypeDescription
		obj.treeSubTypeKey = Me.TreeSubTypeKey
		obj.canRestrictRooting = Me.CanRestrictRooting
		obj.cADMetaData = Me.CADMetaData
		obj.isDefault = Me.IsDefault
		obj.isDeleted = Me.IsDeleted
		Return obj
	End Function

	Shared Function SetAPIModel(api As webApi.TreeSubType) As TreeSubType
		Dim itm As New TreeSubType
		Return SetAPIModel(api, itm)
	End Function

	''' <summary>
	''' Assigns through the property setters rather than the fields. Each differing value therefore
	''' raises OnPropertyChanged, and the text values face the same ValidateText checks as user
	''' edits. Passing an existing item refreshes that item in place.
	''' </summary>
	Shared Function SetAPIModel(api As webApi.TreeSubType, itm As TreeSubType) As TreeSubType
		itm.ID = api.id
		itm.TreeSubTypeShortName = api.treeSubTypeShortName
		itm.TreeSubTypeDescription = api.treeSubTypeDescription
		itm.TreeSubTypeKey = api.treeSubTypeKey
		itm.CanRestrictRooting = api.canRestrictRooting
		itm.CADMetaData = api.cADMetaData
		itm.IsDefault = api.isDefault
		itm.IsDeleted = api.isDeleted
		Return itm
	End Function

#End Region

#Region "Inner Classes"

	Public MustInherit Class Collection : Inherits IQStaticItem.Collection(Of TreeSubType)


	End Class


#End Region

End Class
End Namespace

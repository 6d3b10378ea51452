' Describes a tree status with a short name, a description and a ShowByDefault flag, deriving from
' IQStaticItem so it has no owner. Setters skip equal values, validate the two text fields and
' raise OnPropertyChanged on change. GetAPIModel and the SetAPIModel overloads copy these three
' fields plus ID to and from the web API's TreeStatus model.
Imports Telerik.Windows.Controls

Namespace DBClasses
Public MustInherit Class DBC_TreeStatus
	Inherits IQStaticItem

	Private _TreeStatusShortName As String = ""
    Public Property TreeStatusShortName() As String
		Get
			Return Me._TreeStatusShortName
		End Get
		Set(ByVal value As String)
			If Me._TreeStatusShortName = value Then Return
			' Bounds are 0 and 50 here and 0 and 100 for the description, and unchanged values
			' bypass validation.
			Validation.ValidateText(value, "Tree Status Short Name", 0, 50)
			Me._TreeStatusShortName = value
			OnPropertyChanged("TreeStatusShortName")
		End Set
	End Property

	Private _TreeStatusDescription As String = ""
    Public Property TreeStatusDescription() As String
		Get
			Return Me._TreeStatusDescription
		End Get
		Set(ByVal value As String)
			If Me._TreeStatusDescription = value Then Return
			Validation.ValidateText(value, "Tree Status Description", 0, 100)
			Me._TreeStatusDescription = value
			OnPropertyChanged("TreeStatusDescription")
		End Set
	End Property

	Private _ShowByDefault As Boolean
	Public Property ShowByDefault() As Boolean
		Get
			Return Me._ShowByDefault
		End Get
		Set(ByVal value As Boolean)
			If Me._ShowByDefault = value Then Return
			Me._ShowByDefault = value
			OnPropertyChanged("ShowByDefault")
		End Set
	End Property

	Public Function GetAPIModel() As mivoNor.webApi.TreeStatus
		Dim apiModel As New mivoNor.webApi.TreeStatus
		apiModel.id = Me.ID
		apiModel.treeStatusShortName = Me.TreeStatusShortName
		apiModel.treeStatusDescription = Me.TreeStatusDescription
		apiModel.showByDefault = Me.ShowByDefault
		Return apiModel
	End Function

	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreeStatus) As TreeStatus
		Dim itm As New TreeStatus
		Return SetAPIModel(api, itm)
	End Function

	''' <summary>
	''' Goes through the validating setters, so API text beyond the limits meets the same
	''' ValidateText check.
	''' </summary>
	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreeStatus, ByVal itm As TreeStatus) As TreeStatus
		itm.ID = api.id
		itm.TreeStatusShortName = api.treeStatusShortName
		itm.TreeStatusDescription = api.treeStatusDescription
		itm.ShowByDefault = api.showByDefault
		Return itm
	End Function

	Public MustInherit Shadows Class Collection
		Inherits IQStaticItem.Collection(Of TreeStatus)

		''' <summary>
		''' Protected, so only derived collection classes can instantiate it.
		''' </summary>
		Protected Sub New()
		End Sub

	End Class

End Class
End Namespace

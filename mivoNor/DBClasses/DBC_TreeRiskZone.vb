' Describes a tree risk zone with a short name, visibility text, key, optional organisation and an
' optional re-inspection interval in months, plus default and deleted flags. It derives from
' IQStaticItem rather than a survey item, so it is built without an owner. Its two flags override
' members of that base. Setters validate text, skip equal values and raise OnPropertyChanged on
' change. GetAPIModel and the SetAPIModel overloads map every field to and from the web API's
' TreeRiskZone.
Imports Telerik.Windows.Controls

Namespace DBClasses
Public MustInherit Class DBC_TreeRiskZone
	Inherits IQStaticItem

	Private _TreeRiskZoneShortName As String = ""
    Public Property TreeRiskZoneShortName() As String
		Get
			Return Me._TreeRiskZoneShortName
		End Get
		Set(ByVal value As String)
			If Me._TreeRiskZoneShortName = value Then Return
			' Text bounds are 50 for the short name and key and 250 for visibility, and each check
			' runs only when the value actually changes.
			Validation.ValidateText(value, "Tree Risk Zone Short Name", 0, 50)
			Me._TreeRiskZoneShortName = value
			OnPropertyChanged("TreeRiskZoneShortName")
		End Set
	End Property

	Private _TreeRiskZoneVisibility As String = ""
    Public Property TreeRiskZoneVisibility() As String
		Get
			Return Me._TreeRiskZoneVisibility
		End Get
		Set(ByVal value As String)
			If Me._TreeRiskZoneVisibility = value Then Return
			Validation.ValidateText(value, "Tree Risk Zone Visibility", 0, 250)
			Me._TreeRiskZoneVisibility = value
			OnPropertyChanged("TreeRiskZoneVisibility")
		End Set
	End Property

	Private _TreeRiskZoneKey As String = ""
    Public Property TreeRiskZoneKey() As String
		Get
			Return Me._TreeRiskZoneKey
		End Get
		Set(ByVal value As String)
			If Me._TreeRiskZoneKey = value Then Return
			Validation.ValidateText(value, "Tree Risk Zone Key", 0, 50)
			Me._TreeRiskZoneKey = value
			OnPropertyChanged("TreeRiskZoneKey")
		End Set
	End Property

	Private _OrganisationID As Integer?
    Public Property OrganisationID() As Integer?
		Get
			Return Me._OrganisationID
		End Get
		Set(ByVal value As Integer?)
			' Nullable Equals compares both the null state and the value, so setting null over
			' null is silent.
			If Me._OrganisationID.Equals(value) Then Return
			Me._OrganisationID = value
			OnPropertyChanged("OrganisationID")
		End Set
	End Property

	Private _ReInspectionFrequencyMonths As Integer?
    Public Property ReInspectionFrequencyMonths() As Integer?
		Get
			Return Me._ReInspectionFrequencyMonths
		End Get
		Set(ByVal value As Integer?)
			If Me._ReInspectionFrequencyMonths.Equals(value) Then Return
			Me._ReInspectionFrequencyMonths = value
			OnPropertyChanged("ReInspectionFrequencyMonths")
		End Set
	End Property


	Private _IsDefault As Boolean
	''' <summary>
	''' Overrides the base property so the flag lives in this class's own field and raises its own
	''' change notification.
	''' </summary>
	Public Overrides Property IsDefault() As Boolean
		Get
			Return Me._IsDefault
		End Get
		Set(ByVal value As Boolean)
			If Me._IsDefault = value Then Return
			Me._IsDefault = value
			OnPropertyChanged("IsDefault")
		End Set
	End Property

	Private _IsDeleted As Boolean
	Public Overrides Property IsDeleted() As Boolean
		Get
			Return Me._IsDeleted
		End Get
		Set(ByVal value As Boolean)
			If Me._IsDeleted = value Then Return
			Me._IsDeleted = value
			OnPropertyChanged("IsDeleted")
		End Set
	End Property

	Public Function GetAPIModel() As mivoNor.webApi.TreeRiskZone
		Dim apiModel As New mivoNor.webApi.TreeRiskZone
		apiModel.id = Me.ID
		apiModel.treeRiskZoneShortName = Me.TreeRiskZoneShortName
		apiModel.treeRiskZoneVisibility = Me.TreeRiskZoneVisibility
		apiModel.treeRiskZoneKey = Me.TreeRiskZoneKey
		apiModel.organisationID = Me.OrganisationID
		apiModel.reInspectionFrequencyMonths = Me.ReInspectionFrequencyMonths
		apiModel.isDefault = Me.IsDefault
		apiModel.isDeleted = Me.IsDeleted
		Return apiModel
	End Function

	''' <summary>
	''' Unlike the survey items, the new item takes no owner argument; the second overload then
	''' fills it.
	''' </summary>
	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreeRiskZone) As TreeRiskZone
		Dim itm As New TreeRiskZone
		Return SetAPIModel(api, itm)
	End Function

	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreeRiskZone, ByVal itm As TreeRiskZone) As TreeRiskZone
		itm.ID = api.id
		itm.TreeRiskZoneShortName = api.treeRiskZoneShortName
		itm.TreeRiskZoneVisibility = api.treeRiskZoneVisibility
		itm.TreeRiskZoneKey = api.treeRiskZoneKey
		itm.OrganisationID = api.organisationID
		itm.ReInspectionFrequencyMonths = api.reInspectionFrequencyMonths
		itm.IsDefault = api.isDefault
		itm.IsDeleted = api.isDeleted
		Return itm
	End Function

	Public MustInherit Shadows Class Collection
		Inherits IQStaticItem.Collection(Of TreeRiskZone)

		''' <summary>
		''' Protected, so only derived collection types can be created.
		''' </summary>
		Protected Sub New()
		End Sub

	End Class

End Class
End Namespace

' Holds one pest or disease record for a tree in a tree survey as bindable properties, and maps it
' to and from the web API's TreePestAndDisease model. Each setter returns early when the new value
' equals the stored one. Otherwise it stores the value and raises OnPropertyChanged with the
' property's name, so bound views hear only of real changes. GetAPIModel copies the fields out.
' The SetAPIModel overloads copy them back in, either onto a new item bound to a survey or onto an
' existing one.
Imports Telerik.Windows.Controls

Namespace DBClasses
Public MustInherit Class DBC_TreePestAndDisease
	Inherits TreeSurveyItem

	Public Sub New(ByVal treeSurvey As TreeSurvey)
		MyBase.New(treeSurvey)
	End Sub

	Private _TreeSurveyID As Integer
	Public Property TreeSurveyID() As Integer
		Get
			Return Me._TreeSurveyID
		End Get
		Set(ByVal value As Integer)
			If Me._TreeSurveyID = value Then Return
			Me._TreeSurveyID = value
			OnPropertyChanged("TreeSurveyID")
		End Set
	End Property

	Private _TreeNo As Integer?
    Public Property TreeNo() As Integer?
		Get
			Return Me._TreeNo
		End Get
		Set(ByVal value As Integer?)
			' Nullable Equals treats two nulls as equal, so clearing an already empty TreeNo
			' raises nothing, while null against 5 compares unequal and fires one notification.
			If Me._TreeNo.Equals(value) Then Return
			Me._TreeNo = value
			OnPropertyChanged("TreeNo")
		End Set
	End Property

	Private _PestAndDiseaseID As Integer
	Public Property PestAndDiseaseID() As Integer
		Get
			Return Me._PestAndDiseaseID
		End Get
		Set(ByVal value As Integer)
			If Me._PestAndDiseaseID = value Then Return
			Me._PestAndDiseaseID = value
			OnPropertyChanged("PestAndDiseaseID")
		End Set
	End Property

	Private _TreePestAndDiseaseGUID As Guid
	Public Property TreePestAndDiseaseGUID() As Guid
		Get
			Return Me._TreePestAndDiseaseGUID
		End Get
		Set(ByVal value As Guid)
			If Me._TreePestAndDiseaseGUID = value Then Return
			Me._TreePestAndDiseaseGUID = value
			OnPropertyChanged("TreePestAndDiseaseGUID")
		End Set
	End Property

	Private _Comments As String = ""
    Public Property Comments() As String
		Get
			Return Me._Comments
		End Get
		Set(ByVal value As String)
			' VB string equality treats Nothing and "" as equal, so assigning Nothing to a fresh
			' item returns here and the field stays "".
			If Me._Comments = value Then Return
			Me._Comments = value
			OnPropertyChanged("Comments")
		End Set
	End Property

	Private _TS As Byte()
	Public Property TS() As Byte()
		Get
			Return Me._TS
		End Get
		Set(ByVal value As Byte())
			' Arrays have no value equality, so their contents are compared with CompareByteArray,
			' and a result of 0 counts as unchanged.
			If Validation.CompareByteArray(Me._TS, value) = 0 Then Return
			Me._TS = value
			OnPropertyChanged("TS")
		End Set
	End Property

	''' <summary>
	''' Defaults to the time the object is built; SetAPIModel replaces it with the API value, which
	''' may be null.
	''' </summary>
	Private _CreatedDate As Date? = Now
    Public Property CreatedDate() As Date?
		Get
			Return Me._CreatedDate
		End Get
		Set(ByVal value As Date?)
			If Me._CreatedDate.Equals(value) Then Return
			Me._CreatedDate = value
			OnPropertyChanged("CreatedDate")
		End Set
	End Property

	Private _CreatedByUserID As Integer
	Public Property CreatedByUserID() As Integer
		Get
			Return Me._CreatedByUserID
		End Get
		Set(ByVal value As Integer)
			If Me._CreatedByUserID = value Then Return
			Me._CreatedByUserID = value
			OnPropertyChanged("CreatedByUserID")
		End Set
	End Property

	Private _ModifiedDate As Date? = Now
    Public Property ModifiedDate() As Date?
		Get
			Return Me._ModifiedDate
		End Get
		Set(ByVal value As Date?)
			If Me._ModifiedDate.Equals(value) Then Return
			Me._ModifiedDate = value
			OnPropertyChanged("ModifiedDate")
		End Set
	End Property

	Private _ModifiedByUserID As Integer
	Public Property ModifiedByUserID() As Integer
		Get
			Return Me._ModifiedByUserID
		End Get
		Set(ByVal value As Integer)
			If Me._ModifiedByUserID = value Then Return
			Me._ModifiedByUserID = value
			OnPropertyChanged("ModifiedByUserID")
		End Set
	End Property

	''' <summary>
	''' Builds a fresh API object from the current values; ID comes from the inherited base item
	''' rather than from this class.
	''' </summary>
	Public Function GetAPIModel() As mivoNor.webApi.TreePestAndDisease
		Dim apiModel As New mivoNor.webApi.TreePestAndDisease
		apiModel.id = Me.ID
		apiModel.treeSurveyID = Me.TreeSurveyID
		apiModel.treeNo = Me.TreeNo
		apiModel.pestAndDiseaseID = Me.PestAndDiseaseID
		apiModel.treePestAndDiseaseGUID = Me.TreePestAndDiseaseGUID
		apiModel.comments = Me.Comments
		apiModel.tS = Me.TS
		apiModel.createdDate = Me.CreatedDate
		apiModel.createdByUserID = Me.CreatedByUserID
		apiModel.modifiedDate = Me.ModifiedDate
		apiModel.modifiedByUserID = Me.ModifiedByUserID
		Return apiModel
	End Function

	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreePestAndDisease, ByVal treeSurvey As TreeSurvey) As TreePestAndDisease
		' If we are explicitly supplying a treesurvey this item does not need to be added to the treesurvey
		Dim itm As New TreePestAndDisease(treeSurvey)
		Return SetAPIModel(api, itm)
	End Function

	''' <summary>
	''' Writes each API field onto the given item through its public setters, so only differing
	''' values raise notifications; ID is assigned first and the same item is returned.
	''' </summary>
	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreePestAndDisease, ByVal itm As TreePestAndDisease) As TreePestAndDisease
		itm.ID = api.id
		itm.TreeSurveyID = api.treeSurveyID
		itm.TreeNo = api.treeNo
		itm.PestAndDiseaseID = api.pestAndDiseaseID
		itm.TreePestAndDiseaseGUID = api.treePestAndDiseaseGUID
		itm.Comments = api.comments
		itm.TS = api.tS
		itm.CreatedDate = api.createdDate
		itm.CreatedByUserID = api.createdByUserID
		itm.ModifiedDate = api.modifiedDate
		itm.ModifiedByUserID = api.modifiedByUserID
		Return itm
	End Function

	''' <summary>
	''' Shadows hides any inherited member named Collection; the constructor only passes the owning
	''' survey on to TreeItemCollection.
	''' </summary>
	Public MustInherit Shadows Class Collection
		Inherits TreeItemCollection(Of TreePestAndDisease)

		Public Sub New(ByVal treeSurvey As TreeSurvey)
			MyBase.New(treeSurvey)
		End Sub

	End Class

End Class
End Namespace

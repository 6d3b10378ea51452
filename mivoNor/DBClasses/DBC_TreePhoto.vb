' Represents a photo of a tree in a tree survey, with its date, geotag text, file name and
' identifier, and maps it to and from the web API's TreePhoto model. Setters skip equal values and
' raise OnPropertyChanged otherwise. The two text setters also run ValidateText before storing.
' SetAPIModel fills a new or existing item through those setters, so API text meets the same
' length checks as edits.
Imports Telerik.Windows.Controls

Namespace DBClasses
Public MustInherit Class DBC_TreePhoto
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

	''' <summary>
	''' TreeNo is a nullable Double here rather than an integer, and Equals treats two nulls as
	''' equal.
	''' </summary>
	Private _TreeNo As Double?
    Public Property TreeNo() As Double?
		Get
			Return Me._TreeNo
		End Get
		Set(ByVal value As Double?)
			If Me._TreeNo.Equals(value) Then Return
			Me._TreeNo = value
			OnPropertyChanged("TreeNo")
		End Set
	End Property

	''' <summary>
	''' Non-nullable and defaulted to construction time, so a new photo carries a date even before
	''' SetAPIModel overwrites it.
	''' </summary>
	Private _PhotoDate As Date = Now
    Public Property PhotoDate() As Date
		Get
			Return Me._PhotoDate
		End Get
		Set(ByVal value As Date)
			If Me._PhotoDate = value Then Return
			Me._PhotoDate = value
			OnPropertyChanged("PhotoDate")
		End Set
	End Property

	Private _GeoTag As String = ""
    Public Property GeoTag() As String
		Get
			Return Me._GeoTag
		End Get
		Set(ByVal value As String)
			If Me._GeoTag = value Then Return
			' Validation runs after the equality check, so re-assigning the current value is never
			' validated; the label and the bounds 0 and 100 go to ValidateText.
			Validation.ValidateText(value, "Geo Tag", 0, 100)
			Me._GeoTag = value
			OnPropertyChanged("GeoTag")
		End Set
	End Property

	Private _PhotoFileName As String = ""
    Public Property PhotoFileName() As String
		Get
			Return Me._PhotoFileName
		End Get
		Set(ByVal value As String)
			If Me._PhotoFileName = value Then Return
			' Same pattern with a bound of 1000; an unchanged name skips the check.
			Validation.ValidateText(value, "Photo File Name", 0, 1000)
			Me._PhotoFileName = value
			OnPropertyChanged("PhotoFileName")
		End Set
	End Property

	Private _TreePhotoGUID As Guid?
    Public Property TreePhotoGUID() As Guid?
		Get
			Return Me._TreePhotoGUID
		End Get
		Set(ByVal value As Guid?)
			If Me._TreePhotoGUID.Equals(value) Then Return
			Me._TreePhotoGUID = value
			OnPropertyChanged("TreePhotoGUID")
		End Set
	End Property

	Public Function GetAPIModel() As mivoNor.webApi.TreePhoto
		Dim apiModel As New mivoNor.webApi.TreePhoto
		apiModel.id = Me.ID
		apiModel.treeSurveyID = Me.TreeSurveyID
		apiModel.treeNo = Me.TreeNo
		apiModel.photoDate = Me.PhotoDate
		apiModel.geoTag = Me.GeoTag
		apiModel.photoFileName = Me.PhotoFileName
		apiModel.treePhotoGUID = Me.TreePhotoGUID
		Return apiModel
	End Function

	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreePhoto, ByVal treeSurvey As TreeSurvey) As TreePhoto
		' If we are explicitly supplying a treesurvey this item does not need to be added to the treesurvey
		Dim itm As New TreePhoto(treeSurvey)
		Return SetAPIModel(api, itm)
	End Function

	''' <summary>
	''' Assignments go through the validating setters, so GeoTag or PhotoFileName text from the API
	''' is checked exactly as edited text is.
	''' </summary>
	Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.TreePhoto, ByVal itm As TreePhoto) As TreePhoto
		itm.ID = api.id
		itm.TreeSurveyID = api.treeSurveyID
		itm.TreeNo = api.treeNo
		itm.PhotoDate = api.photoDate
		itm.GeoTag = api.geoTag
		itm.PhotoFileName = api.photoFileName
		itm.TreePhotoGUID = api.treePhotoGUID
		Return itm
	End Function

	Public MustInherit Shadows Class Collection
		Inherits TreeItemCollection(Of TreePhoto)

		Public Sub New(ByVal treeSurvey As TreeSurvey)
			MyBase.New(treeSurvey)
		End Sub

	End Class

End Class
End Namespace

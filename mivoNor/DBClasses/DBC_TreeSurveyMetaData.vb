' Holds one piece of survey metadata for a tree, attached to a TreeSurvey given at construction,
' and maps it to and from webApi.TreeSurveyMetaData. TreeSurveyID and MetaDataID are plain
' Integers that start at 0 and are compared with =. TreeNo and the GUID are nullable and compared
' with Equals, so two empty values match. Each setter stores and announces a value only when it
' differs from the current one.
Namespace DBClasses
Public MustInherit Class DBC_TreeSurveyMetaData : Inherits TreeSurveyItem

#Region "Constructor"

	Public Sub New(treeSurvey As TreeSurvey)
		MyBase.New(treeSurvey)
	End Sub

#End Region

#Region "Properties"

	Private _TreeSurveyID As Integer
	Public Property TreeSurveyID As Integer
		Get
			Return _TreeSurveyID
		End Get
		Set(value As Integer)
			' Because the field starts at 0, assigning 0 to a new item returns here and raises no
			' TreeSurveyID change.
			If _TreeSurveyID = value Then Return
			_TreeSurveyID = value
			OnPropertyChanged("TreeSurveyID")
		End Set
	End Property


	Private _MetaDataID As Integer
	Public Property MetaDataID As Integer
		Get
			Return _MetaDataID
		End Get
		Set(value As Integer)
			If _MetaDataID = value Then Return
			_MetaDataID = value
			OnPropertyChanged("MetaDataID")
		End Set
	End Property


	Private _TreeNo As System.Nullable(Of Double)
	Public Property TreeNo As System.Nullable(Of Double)
		Get
			Return _TreeNo
		End Get
		Set(value As System.Nullable(Of Double))
			If _TreeNo.Equals(value) Then Return
			_TreeNo = value
			OnPropertyChanged("TreeNo")
		End Set
	End Property


	Private _MetaData As String = ""
	Public Property MetaData As String
		Get
			Return _MetaData
		End Get
		Set(value As String)
			If _MetaData = value Then Return
			_MetaData = value
			OnPropertyChanged("MetaData")
		End Set
	End Property


	Private _TreeSurveyMetaDataGUID As System.Nullable(Of System.Guid)
	Public Property TreeSurveyMetaDataGUID As System.Nullable(Of System.Guid)
		Get
			Return _TreeSurveyMetaDataGUID
		End Get
		Set(value As System.Nullable(Of System.Guid))
			If _TreeSurveyMetaDataGUID.Equals(value) Then Return
			_TreeSurveyMetaDataGUID = value
			OnPropertyChanged("TreeSurveyMetaDataGUID")
		End Set
	End Property

#End Region

#Region "Functions"

	Function GetAPIModel() As webApi.TreeSurveyMetaData
		Dim obj As New webApi.TreeSurveyMetaData
		obj.id = Me.ID
		obj.treeSurveyID = Me.TreeSurveyID
		obj.metaDataID = Me.MetaDataID
		obj.treeNo = Me.TreeNo
		obj.metaData = Me.MetaData
		obj.treeSurveyMetaDataGUID = Me.TreeSurveyMetaDataGUID
		Return obj
	End Function

	Shared Function SetAPIModel(api As webApi.TreeSurveyMetaData, treeSurvey As TreeSurvey) As TreeSurveyMetaData
		Dim itm As New TreeSurveyMetaData(treeSurvey)
		Return SetAPIModel(api, itm)
	End Function

	''' <summary>
	''' Values pass through the property setters, so refreshing an existing item from the API raises
	''' OnPropertyChanged only for the fields whose values actually differ.
	''' </summary>
	Shared Function SetAPIModel(api As webApi.TreeSurveyMetaData, itm As TreeSurveyMetaData) As TreeSurveyMetaData
		itm.ID = api.id
		itm.TreeSurveyID = api.treeSurveyID
		itm.MetaDataID = api.metaDataID
		itm.TreeNo = api.treeNo
		itm.MetaData = api.metaData
		itm.TreeSurveyMetaDataGUID = api.treeSurveyMetaDataGUID
		Return itm
	End Function

#End Region

#Region "Inner Classes"

	''' <summary>
	''' Needs the owning survey at construction and hands it to the TreeItemCollection base; this
	''' abstract class adds nothing else.
	''' </summary>
	Public MustInherit Class Collection : Inherits TreeItemCollection(Of TreeSurveyMetaData)

		Public Sub New(treeSurvey As TreeSurvey)
			MyBase.New(treeSurvey)
		End Sub


	End Class


#End Region

End Class
End Namespace

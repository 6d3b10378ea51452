' Holds one risk comment for a tree within a TreeSurvey and maps it to and from
' webApi.TreeSurveyRiskComment. Its fields mirror the inspection comment type one for one; only
' the GUID property is named differently. Setters skip unchanged values, comparing nullable fields
' with Equals so two empty values match, and otherwise notify listeners through OnPropertyChanged.
' GetAPIModel and SetAPIModel copy the same seven values, ID included, in opposite directions.
Namespace DBClasses
Public MustInherit Class DBC_TreeSurveyRiskComment : Inherits TreeSurveyItem

#Region "Constructor"

	Public Sub New(treeSurvey As TreeSurvey)
		MyBase.New(treeSurvey)
	End Sub

#End Region

#Region "Properties"

	Private _TreeSurveyID As System.Nullable(Of Integer)
	Public Property TreeSurveyID As System.Nullable(Of Integer)
		Get
			Return _TreeSurveyID
		End Get
		Set(value As System.Nullable(Of Integer))
			' Equals treats an empty Nullable as equal to another empty one. For example, going
			' from 5 to Nothing differs and raises TreeSurveyID, while Nothing to Nothing returns
			' here.
			If _TreeSurveyID.Equals(value) Then Return
			_TreeSurveyID = value
			OnPropertyChanged("TreeSurveyID")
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


	Private _CommentID As System.Nullable(Of Integer)
	Public Property CommentID As System.Nullable(Of Integer)
		Get
			Return _CommentID
		End Get
		Set(value As System.Nullable(Of Integer))
			If _CommentID.Equals(value) Then Return
			_CommentID = value
			OnPropertyChanged("CommentID")
		End Set
	End Property


	Private _Comment As String = ""
	Public Property Comment As String
		Get
			Return _Comment
		End Get
		Set(value As String)
			If _Comment = value Then Return
			_Comment = value
			OnPropertyChanged("Comment")
		End Set
	End Property


	Private _CommentTypeID As System.Nullable(Of Integer)
	Public Property CommentTypeID As System.Nullable(Of Integer)
		Get
			Return _CommentTypeID
		End Get
		Set(value As System.Nullable(Of Integer))
			If _CommentTypeID.Equals(value) Then Return
			_CommentTypeID = value
			OnPropertyChanged("CommentTypeID")
		End Set
	End Property


	Private _TreeSurveyRiskCommentGUID As System.Nullable(Of System.Guid)
	Public Property TreeSurveyRiskCommentGUID As System.Nullable(Of System.Guid)
		Get
			Return _TreeSurveyRiskCommentGUID
		End Get
		Set(value As System.Nullable(Of System.Guid))
			If _TreeSurveyRiskCommentGUID.Equals(value) Then Return
			_TreeSurveyRiskCommentGUID = value
			OnPropertyChanged("TreeSurveyRiskCommentGUID")
		End Set
	End Property

#End Region

#Region "Functions"

	''' <summary>
	''' Builds a new transfer object on each call, so later edits to this item do not reach an
	''' object already returned.
	''' </summary>
	Function GetAPIModel() As webApi.TreeSurveyRiskComment
		Dim obj As New webApi.TreeSurveyRiskComment
		obj.id = Me.ID
		obj.treeSurveyID = Me.TreeSurveyID
		obj.treeNo = Me.TreeNo
		obj.commentID = Me.CommentID
		obj.comment = Me.Comment
		obj.commentTypeID = Me.CommentTypeID
		obj.treeSurveyRiskCommentGUID = Me.TreeSurveyRiskCommentGUID
		Return obj
	End Function

	Shared Function SetAPIModel(api As webApi.TreeSurveyRiskComment, treeSurvey As TreeSurvey) As TreeSurveyRiskComment
		Dim itm As New TreeSurveyRiskComment(treeSurvey)
		Return SetAPIModel(api, itm)
	End Function

	''' <summary>
	''' Sets ID first and then the six fields through their setters. Passing an existing item
	''' updates it in place and returns that same instance.
	''' </summary>
	Shared Function SetAPIModel(api As webApi.TreeSurveyRiskComment, itm As TreeSurveyRiskComment) As TreeSurveyRiskComment
		itm.ID = api.id
		itm.TreeSurveyID = api.treeSurveyID
		itm.TreeNo = api.treeNo
		itm.CommentID = api.commentID
		itm.Comment = api.comment
		itm.CommentTypeID = api.commentTypeID
		itm.TreeSurveyRiskCommentGUID = api.treeSurveyRiskCommentGUID
		Return itm
	End Function

#End Region

#Region "Inner Classes"

	''' <summary>
	''' Requires the owning survey, which it passes to the TreeItemCollection base.
	''' </summary>
	Public MustInherit Class Collection : Inherits TreeItemCollection(Of TreeSurveyRiskComment)

		Public Sub New(treeSurvey As TreeSurvey)
			MyBase.New(treeSurvey)
		End Sub


	End Class


#End Region

End Class
End Namespace

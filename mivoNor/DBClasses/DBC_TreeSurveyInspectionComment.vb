' Holds one inspection comment tied to a TreeSurvey, which is passed to the base TreeSurveyItem on
' construction, and maps it to and from webApi.TreeSurveyInspectionComment. Most fields are
' nullable, and their setters compare with Equals so that two empty values count as the same and
' raise no change. Each real change is stored and announced through OnPropertyChanged. GetAPIModel
' and SetAPIModel copy ID plus the six fields in opposite directions.
Namespace DBClasses
Public MustInherit Class DBC_TreeSurveyInspectionComment : Inherits TreeSurveyItem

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
			' Nullable Equals is used instead of =, because = on two Nullable values yields
			' Nothing when either is empty, and If treats that as False. With =, setting Nothing
			' over Nothing would raise a change every time.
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
			' For Double, Equals counts NaN as equal to NaN, so reassigning NaN also returns
			' early.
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
			' Unlike the tree sub type text fields, no length check runs here. Nothing and ""
			' compare equal, so neither replaces the other.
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


	Private _TreeSurveyInspectionCommentGUID As System.Nullable(Of System.Guid)
	Public Property TreeSurveyInspectionCommentGUID As System.Nullable(Of System.Guid)
		Get
			Return _TreeSurveyInspectionCommentGUID
		End Get
		Set(value As System.Nullable(Of System.Guid))
			If _TreeSurveyInspectionCommentGUID.Equals(value) Then Return
			_TreeSurveyInspectionCommentGUID = value
			OnPropertyChanged("TreeSurveyInspectionCommentGUID")
		End Set
	End Property

#End Region

#Region "Functions"

	Function GetAPIModel() As webApi.TreeSurveyInspectionComment
		Dim obj As New webApi.TreeSurveyInspectionComment
		obj.id = Me.ID
		obj.treeSurveyID = Me.TreeSurveyID
		obj.treeNo = Me.TreeNo
		obj.commentID = Me.CommentID
		obj.comment = Me.Comment
		obj.commentTypeID = Me.CommentTypeID
		obj.treeSurveyInspectionCommentGUID = Me.TreeSurveyInspectionCommentGUID
		Return obj
	End Function

	''' <summary>
	''' Creates a fresh item bound to treeSurvey, then fills it through the two-argument overload,
	''' which sets ID and the six fields through their setters.
	''' </summary>
	Shared Function SetAPIModel(api As webApi.TreeSurveyInspectionComment, treeSurvey As TreeSurvey) As TreeSurveyInspectionComment
		Dim itm As New TreeSurveyInspectionComment(treeSurvey)
		Return SetAPIModel(api, itm)
	End Function

	Shared Function SetAPIModel(api As webApi.TreeSurveyInspectionComment, itm As TreeSurveyInspectionComment) As TreeSurveyInspectionComment
		itm.ID = api.id
		itm.TreeSurveyID = api.treeSurveyID
		itm.TreeNo = api.treeNo
		itm.CommentID = api.commentID
		itm.Comment = api.comment
		itm.CommentTypeID = api.commentTypeID
		itm.TreeSurveyInspectionCommentGUID = api.treeSurveyInspectionCommentGUID
		Return itm
	End Function

#End Region

#Region "Inner Classes"

	Public MustInherit Class Collection : Inherits TreeItemCollection(Of TreeSurveyInspectionComment)

		Public Sub New(treeSurvey As TreeSurvey)
			MyBase.New(treeSurvey)
		End Sub


	End Class


#End Region


End Class
End Namespace

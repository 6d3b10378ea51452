' Holds one comment made during a tree survey and converts it to and from webApi.TreeComment. The
' record is keyed by an optional survey ID, tree number, comment ID and comment type, with the
' comment text and an optional GUID. The survey, comment and comment-type IDs are all nullable, so
' a missing key in an API object stays null instead of becoming zero. Each setter exits on an
' equal value and otherwise stores it and raises OnPropertyChanged. SetAPIModel relies on this to
' notify only real changes.
Namespace DBClasses
Public MustInherit Class DBC_TreeComment
  Inherits TreeSurveyItem

  Public Sub New(ByVal treeSurvey As TreeSurvey)
    MyBase.New(treeSurvey)
  End Sub

  Private _TreeSurveyID As Integer?
  Public Property TreeSurveyID() As Integer?
    Get
      Return _TreeSurveyID
    End Get
    Set(ByVal value As Integer?)
      If Me._TreeSurveyID.Equals(value) Then Exit Property
      Me._TreeSurveyID = value
      Me.OnPropertyChanged("TreeSurveyID")
    End Set
  End Property

  Private _TreeNo As Double?
  Public Property TreeNo() As Double?
    Get
      Return _TreeNo
    End Get
    Set(ByVal value As Double?)
      ' Double? compared with Equals, so unlike a plain Double compared with =, two NaN values
      ' count as equal and a repeated NaN raises no notification.
      If Me._TreeNo.Equals(value) Then Exit Property
      Me._TreeNo = value
      Me.OnPropertyChanged("TreeNo")
    End Set
  End Property

  Private _CommentID As Integer?
  Public Property CommentID() As Integer?
    Get
      Return _CommentID
    End Get
    Set(ByVal value As Integer?)
      If Me._CommentID.Equals(value) Then Exit Property
      Me._CommentID = value
      Me.OnPropertyChanged("CommentID")
    End Set
  End Property

  Private _Comment As String = ""
  Public Property Comment() As String
    Get
      Return Me._Comment
    End Get
    Set(ByVal value As String)
      ' Comment text has no length validation. Nothing and "" compare equal here, so switching
      ' between them raises no notification.
      If Me._Comment = value Then Exit Property
      Me._Comment = value
      Me.OnPropertyChanged("Comment")
    End Set
  End Property

  Private _CommentTypeID As Integer?
  Public Property CommentTypeID() As Integer?
    Get
      Return _CommentTypeID
    End Get
    Set(ByVal value As Integer?)
      If Me._CommentTypeID.Equals(value) Then Exit Property
      Me._CommentTypeID = value
      Me.OnPropertyChanged("CommentTypeID")
    End Set
  End Property

  Private _TreeCommentGUID As Guid?
  Public Property TreeCommentGUID() As Guid?
    Get
      Return _TreeCommentGUID
    End Get
    Set(ByVal value As Guid?)
      If Me._TreeCommentGUID.Equals(value) Then Exit Property
      Me._TreeCommentGUID = value
      Me.OnPropertyChanged("TreeCommentGUID")
    End Set
  End Property

  Function GetAPIModel() As webApi.TreeComment
    Dim result As New webApi.TreeComment
    result.id = Me.ID
    result.treeSurveyID = Me.TreeSurveyID
    result.treeNo = Me.TreeNo
    result.commentID = Me.CommentID
    result.comment = Me.Comment
    result.commentTypeID = Me.CommentTypeID
    result.treeCommentGUID = Me.TreeCommentGUID
    Return result
  End Function

  ''' <summary>
  ''' Creates a TreeComment under the given survey and reuses the copying overload.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TreeComment, ByVal treeSurvey As TreeSurvey) As TreeComment
    Dim item As New TreeComment(treeSurvey)
    Return SetAPIModel(api, item)
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TreeComment, ByVal itm As TreeComment) As TreeComment
    itm.ID = api.id
    itm.TreeSurveyID = api.treeSurveyID
    itm.TreeNo = api.treeNo
    itm.CommentID = api.commentID
    itm.Comment = api.comment
    itm.CommentTypeID = api.commentTypeID
    itm.TreeCommentGUID = api.treeCommentGUID
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TreeComment)

    Public Sub New(ByVal treeSurvey As TreeSurvey)
      MyBase.New(treeSurvey)
    End Sub

  End Class


End Class
End Namespace

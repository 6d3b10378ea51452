Namespace DBClasses
Public MustInherit Class DBC_TreeWorkComment
Inherits TreeSurveyItem

#Region " Property Declarations "

    ''' <summary>
    ''' Nullable, and not filled from the TreeWork passed to the constructor; it is only set by
    ''' callers or SetAPIModel.
    ''' </summary>
    Private _TreeWorkID As System.Nullable(Of Integer)
    Private _TreeNo As System.Nullable(Of Double)
    Private _CommentID As System.Nullable(Of Integer)
    ''' <summary>
    ''' Starts as ""; VB's string = treats Nothing as "", so assigning Nothing to an empty comment
    ''' changes nothing and raises no notification.
    ''' </summary>
    Private _Comment As String = ""
    Private _CommentTypeID As System.Nullable(Of Integer)
    Private _TreeWorkCommentGUID As System.Nullable(Of System.Guid)

#End Region

#Region " Properties "

    Public Property TreeWorkID() As System.Nullable(Of Integer)
        Get
            Return _TreeWorkID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _TreeWorkID.Equals(value) Then Exit Property
            _TreeWorkID = value
            OnPropertyChanged("TreeWorkID")
        End Set
    End Property
    Public Property TreeNo() As System.Nullable(Of Double)
        Get
            Return _TreeNo
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            If _TreeNo.Equals(value) Then Exit Property
            _TreeNo = value
            OnPropertyChanged("TreeNo")
        End Set
    End Property
    Public Property CommentID() As System.Nullable(Of Integer)
        Get
            Return _CommentID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _CommentID.Equals(value) Then Exit Property
            _CommentID = value
            OnPropertyChanged("CommentID")
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal value As String)
            If _Comment = value Then Exit Property
            _Comment = value
            OnPropertyChanged("Comment")
        End Set
    End Property
    Public Property CommentTypeID() As System.Nullable(Of Integer)
        Get
            Return _CommentTypeID
        End Get
        Set(ByVal value As System.Nullable(Of Integer))
            If _CommentTypeID.Equals(value) Then Exit Property
            _CommentTypeID = value
            OnPropertyChanged("CommentTypeID")
        End Set
    End Property
    Public Property TreeWorkCommentGUID() As System.Nullable(Of System.Guid)
        Get
            Return _TreeWorkCommentGUID
        End Get
        Set(ByVal value As System.Nullable(Of System.Guid))
            If _TreeWorkCommentGUID.Equals(value) Then Exit Property
            _TreeWorkCommentGUID = value
            OnPropertyChanged("TreeWorkCommentGUID")
        End Set
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal treeWork As TreeWork)
        ' treeWork must not be Nothing: its TreeSurvey is read before the base constructor runs,
        ' so a missing work item ends in a NullReferenceException.
        MyBase.New(treeWork.TreeSurvey)
    End Sub

#End Region

#Region " Conversion Methods "

    Public Function GetAPIModel() As webApi.TreeWorkComment
        Dim _api As New webApi.TreeWorkComment
        _api.id = Me.ID
        _api.treeWorkID = Me.TreeWorkID
        _api.treeNo = Me.TreeNo
        _api.commentID = Me.CommentID
        _api.comment = Me.Comment
        _api.commentTypeID = Me.CommentTypeID
        _api.treeWorkCommentGUID = Me.TreeWorkCommentGUID

        Return _api
    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeWorkComment,
                         ByVal treeWork As TreeWork) As TreeWorkComment

        ' The new comment is built from the work item, but the overload below still takes
        ' TreeWorkID from api.treeWorkID rather than from that work.
        Dim _itm As New TreeWorkComment(treeWork)
        Return SetAPIModel(api, _itm)

    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeWorkComment,
                         ByVal itm As TreeWorkComment) As TreeWorkComment

        ' Fields are copied in declaration order through the setters, so only values that differ
        ' from the item's current ones notify.
        itm.ID = api.id
        itm.TreeWorkID = api.treeWorkID
        itm.TreeNo = api.treeNo
        itm.CommentID = api.commentID
        itm.Comment = api.comment
        itm.CommentTypeID = api.commentTypeID
        itm.TreeWorkCommentGUID = api.treeWorkCommentGUID

        Return itm

    End Function

#End Region

    Public MustInherit Class Collection
        Inherits TreeItemCollection(Of TreeWorkComment)

        Public Sub New(ByVal treeWork As TreeWork)
            MyBase.New(treeWork)
        End Sub

    End Class

End Class
End Namespace

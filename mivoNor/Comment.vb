''' <summary>
''' Two TreeComment subclasses each add a Comment.CommentAreas Area and pass Nothing to the base
''' constructor.
''' </summary>
Public Class SurveyComment
    Inherits TreeComment
    Public Property Area As Comment.CommentAreas

    Public Sub New()
        MyBase.New(Nothing)
    End Sub
End Class
Public Class TargetAreaComment
    Inherits TreeComment
    Public Property Area As Comment.CommentAreas

    Public Sub New()
        MyBase.New(Nothing)
    End Sub
End Class

''' <summary>
''' Mirrors the inspection comment type for risk comments: Summary is the Comment text and the
''' nested Collection builds new items for its own tree survey.
''' </summary>
Public Class TreeSurveyRiskComment
    Inherits DBClasses.DBC_TreeSurveyRiskComment

    Public Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub

    Public Overrides ReadOnly Property Summary As String
        Get
            Return Comment
        End Get
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_TreeSurveyRiskComment.Collection

        Public Sub New(treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub
        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' Only the Comment text decides whether the pending item holds data; the changed
            ' property name in e is not checked.
            Return NewItem.Comment > ""
        End Function
        Protected Overrides Function GetNewItem() As TreeSurveyRiskComment
            Return New TreeSurveyRiskComment(TreeSurvey)
        End Function
    End Class
End Class

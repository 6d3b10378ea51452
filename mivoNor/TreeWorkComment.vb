''' <summary>
''' Wraps a comment record belonging to a TreeWork, reports its comment text as the summary, and
''' provides a collection that builds new comments for the same TreeWork and counts a blank one as
''' empty.
''' </summary>
Public Class TreeWorkComment
    Inherits Global.mivoNor.DBClasses.DBC_TreeWorkComment

    Sub New(ByVal treeWork As TreeWork)
        MyBase.New(treeWork)
    End Sub

    Public Property TreeSurveyID As Integer
    Overrides ReadOnly Property Summary() As String
        Get
            Return Comment
        End Get
    End Property

    Public Class Collection
        Inherits Global.mivoNor.DBClasses.DBC_TreeWorkComment.Collection

        Sub New(ByVal treeWork As TreeWork)
            MyBase.New(treeWork)
        End Sub
        Protected Overrides Function NewItemHasData(ByVal e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' VB string comparison treats Nothing like "", so a new item with Nothing or "" as its
            ' comment is not counted as having data.
            Return NewItem.Comment > ""
        End Function
        Protected Overrides Function GetNewItem() As TreeWorkComment
            ' Each new item gets the collection's own TreeWork.
            Return New TreeWorkComment(Me.TreeWork)
        End Function
    End Class
End Class

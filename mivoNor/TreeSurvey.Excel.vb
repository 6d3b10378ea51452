Partial Public Class TreeSurvey

    ''' <summary>
    ''' Comments summary, then each of the tree's works as comment text, one per line.
    ''' </summary>
    Public ReadOnly Property CommentsWork As String
        Get
            Dim s = Comments.Summary
            For Each w In Tree.TreeWorks
                If w.ToComment > "" Then s &= vbLf & w.ToComment
            Next
            Return s.Trim(vbLf(0))
        End Get
    End Property

    ''' <summary>
    ''' Crown break height as a bare number for KeySoft; empty when unset (below 0).
    ''' </summary>
    Public ReadOnly Property CanopyBaseHeightKS As String
        Get
            Return If(CrownBreakHeight > -1, CrownBreakHeight.ToString, "")
        End Get
    End Property

End Class

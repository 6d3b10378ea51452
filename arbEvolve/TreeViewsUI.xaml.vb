Imports System.Windows

Public Class TreeViewsUI

    ''' <summary>
    ''' True where the search results host these views; the tree list reads it through the
    ''' element named "control".
    ''' </summary>
    Public Shared ReadOnly IsSearchViewProperty As DependencyProperty = DependencyProperty.Register("IsSearchView", GetType(Boolean), GetType(TreeViewsUI), New PropertyMetadata(False))
    Public Property IsSearchView As Boolean
        Get
            Return GetValue(IsSearchViewProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSearchViewProperty, value)
        End Set
    End Property

End Class

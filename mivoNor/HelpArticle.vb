''' <summary>
''' One help article as listed by arbHelp.HelpSearch.
''' </summary>
Public Class HelpArticle
    Public Property Title As String
    Public Property Body As String
End Class

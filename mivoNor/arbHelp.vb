''' <summary>
''' Help articles held by the WebDB service.
''' </summary>
Public Class arbHelp

    ''' <summary>
    ''' Articles matching the text, one per row of the first table returned.
    ''' </summary>
    Public Shared Function HelpSearch(licenseKey As String, text As String) As List(Of HelpArticle)
        Dim client = SEWeb.WebDB()
        Dim ds = client.SearchHelp(licenseKey, text)
        client.Close()
        Dim l As New List(Of HelpArticle)
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then Return l
        For Each r As DataRow In ds.Tables(0).Rows
            l.Add(New HelpArticle With {.Title = r("ArticleTitle").ToString, .Body = r("ArticleBody").ToString})
        Next
        Return l
    End Function

    ''' <summary>
    ''' Posts a question. The service takes no email, so a given one is added below the body.
    ''' </summary>
    Public Shared Sub HelpPost(licenseKey As String, title As String, body As String, email As String)
        If email > "" Then body &= vbCrLf & vbCrLf & "Email: " & email
        Dim client = SEWeb.WebDB()
        client.PostHelp(licenseKey, title, body)
        client.Close()
    End Sub
End Class

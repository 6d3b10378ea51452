' Stand-in for the Rallatec WebDB WCF service (basic HTTP binding, SOAP 1.1) at the mivoNor_RallatecWebDB_WebDB address:
' keeps the issues and help articles it is sent in webdb.xml in the data folder and answers from them.
Imports System.IO
Imports System.Net
Imports System.Xml

Module WebDB
    Private ReadOnly T As XNamespace = "http://tempuri.org/"
    Private ReadOnly A As XNamespace = "http://schemas.datacontract.org/2004/07/Rallatec.wcf"

    Sub Handle(c As HttpListenerContext)
        Dim op = SoapOperation(c)
        Dim arg = Function(n As String) If(op.Element(T + n)?.Value, "")
        Dim file = Path.Combine(Data, "webdb.xml")
        Dim db = If(IO.File.Exists(file), XElement.Load(file), New XElement("WebDB", New XElement(A + "Issues"), New XElement(A + "Users"), New XElement("Help")))
        Dim issues = db.Element(A + "Issues"), users = db.Element(A + "Users"), help = db.Element("Help")
        Dim result As Object = Nothing
        Select Case op.Name.LocalName
            Case "PostIssue"
                Dim u = users.Elements.FirstOrDefault(Function(x) x.Element(A + "UserName").Value = arg("user"))
                If u Is Nothing Then
                    u = New XElement(A + "SERallatecIssueUser", New XElement(A + "IssueUserID", users.Elements.Count + 1), New XElement(A + "UserName", arg("user")))
                    users.Add(u)
                End If
                Dim posted = op.Element(T + "issue")
                Dim id = CInt(If(posted?.Element(A + "IssueID")?.Value, "0"))
                Dim issue = issues.Elements.FirstOrDefault(Function(x) id > 0 AndAlso CInt(x.Element(A + "IssueID")) = id)
                If issue Is Nothing Then
                    id = issues.Elements.Count + 1
                    issue = New XElement(A + "SERallatecIssue", New XElement(A + "IssueID", id), New XElement(A + "IssuePriorityID", 0), New XElement(A + "IssueStatusID", 0),
                                         New XElement(A + "Tags"), New XElement(A + "Title", arg("title")), New XElement(A + "Updates"))
                    issues.Add(issue)
                End If
                issue.Element(A + "Updates").Add(New XElement(A + "SERallatecIssueUpdate", New XElement(A + "Body", If(posted?.Element(A + "Body")?.Value, "")), New XElement(A + "IssueID", id),
                                                              u.Element(A + "IssueUserID"), New XElement(A + "UpdateDate", XmlConvert.ToString(Now, XmlDateTimeSerializationMode.Local))))
                result = issue.Elements
            Case "ListIssues", "ListIssues2"
                result = {New XElement(A + "Issues", issues.Elements), New XElement(A + "Priorities"), New XElement(A + "Statuses"), New XElement(A + "Users", users.Elements)}
            Case "UnReadIssues", "UnReadIssues2"
                Dim since = XmlConvert.ToDateTime(arg("sinceDate"), XmlDateTimeSerializationMode.Utc)
                result = issues.Elements.Where(Function(i) i.Descendants(A + "UpdateDate").Any(Function(d) XmlConvert.ToDateTime(d.Value, XmlDateTimeSerializationMode.Utc) > since))
            Case "PostHelp"
                help.Add(New XElement("Article", New XAttribute("ArticleID", help.Elements.Count + 1), New XAttribute("ArticleTitle", arg("articleTitle")), arg("articleBody")))
            Case "SearchHelp"
                Dim words = arg("search").ToLower.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                result = HelpSet(help.Elements.Where(Function(h) words.All(Function(w) (h.@ArticleTitle & " " & h.Value).ToLower.Contains(w))))
            Case "GetHelp"
                result = HelpSet(help.Elements.Where(Function(h) h.@ArticleID = arg("articleKey") OrElse String.Equals(h.@ArticleTitle, arg("articleKey"), StringComparison.OrdinalIgnoreCase)))
            Case "TipOfTheDay"
                Dim tip = If(help.Elements.FirstOrDefault(Function(h) CInt(h.@ArticleID) > CInt(arg("articleID"))), help.Elements.FirstOrDefault)
                result = HelpSet(If(tip Is Nothing, New XElement() {}, {tip}))
            Case Else
                SendFault(c, op.Name.LocalName & " is not provided by this service")
                Return
        End Select
        db.Save(file)
        Dim reply As New XElement(T + (op.Name.LocalName & "Response"))
        If result IsNot Nothing Then reply.Add(New XElement(T + (op.Name.LocalName & "Result"), New XAttribute(XNamespace.Xmlns + "a", A), result))
        SendSoap(c, reply)
    End Sub

    ''' <summary>The articles as a DataSet (table Help: ArticleID, ArticleTitle, ArticleBody) written as schema and diffgram.</summary>
    Private Function HelpSet(articles As IEnumerable(Of XElement)) As IEnumerable(Of XElement)
        Dim t As New DataTable("Help")
        t.Columns.Add("ArticleID", GetType(Integer))
        t.Columns.Add("ArticleTitle")
        t.Columns.Add("ArticleBody")
        For Each h In articles : t.Rows.Add(CInt(h.@ArticleID), h.@ArticleTitle, h.Value) : Next
        Dim ds As New DataSet("HelpArticles")
        ds.Tables.Add(t)
        Dim w As New StringWriter
        ds.WriteXml(w, XmlWriteMode.DiffGram)
        Return {XElement.Parse(ds.GetXmlSchema), XElement.Parse(w.ToString)}
    End Function
End Module

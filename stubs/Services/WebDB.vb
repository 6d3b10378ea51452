' Stand-in for the Rallatec WebDB WCF service (basic HTTP binding, SOAP 1.1) at the mivoNor_RallatecWebDB_WebDB address:
' lists the issues held in webdb.xml in the data folder, keeps there the help articles it is sent and searches them.
Imports System.IO
Imports System.Net

Module WebDB
    Private ReadOnly T As XNamespace = "http://tempuri.org/"
    Private ReadOnly A As XNamespace = "http://schemas.datacontract.org/2004/07/Rallatec.wcf"

    Sub Handle(c As HttpListenerContext)
        Dim op = SoapOperation(c)
        Dim arg = Function(n As String) If(op.Element(T + n)?.Value, "")
        Dim file = Path.Combine(Data, "webdb.xml")
        Dim db = If(IO.File.Exists(file), XElement.Load(file), New XElement("WebDB", New XElement(A + "Issues"), New XElement("Help")))
        Dim issues = db.Element(A + "Issues"), help = db.Element("Help")
        Dim result As Object = Nothing
        Select Case op.Name.LocalName
            Case "ListIssues"
                result = New XElement(A + "Issues", issues.Elements)
            Case "PostHelp"
                help.Add(New XElement("Article", New XAttribute("ArticleID", help.Elements.Count + 1), New XAttribute("ArticleTitle", arg("articleTitle")), arg("articleBody")))
            Case "SearchHelp"
                Dim words = arg("search").ToLower.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                result = HelpSet(help.Elements.Where(Function(h) words.All(Function(w) (h.@ArticleTitle & " " & h.Value).ToLower.Contains(w))))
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

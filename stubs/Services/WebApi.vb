' Stand-in for the program's web API (the LocalAPI address): reference data, inspections, sites, searches and reports.
' Known accounts: accounts.json in the data folder, {"organisationKey": ["userName", ...]}; add a key or a name there.
' The common-file list (referencedata id 2), asked for at every start, standalone too, needs no account.
' Each organisation's data (and the searches saved) is kept in store.<organisationKey>.json; basic.json holds the reports, searches and searchFields.
Imports System.IO
Imports System.Net
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module WebApi
    Private Store As JObject
    Private Ids As Dictionary(Of String, Integer)
    Private Guids As Dictionary(Of String, JToken)

    Sub Handle(c As HttpListenerContext)
        Dim route = c.Request.Url.AbsolutePath.ToLower.TrimEnd("/"c)
        If Not {"/api/referencedata", "/api/inspection", "/api/site", "/api/search", "/api/report"}.Contains(route) Then
            Send(c, 404, "text/plain", "Not found")
            Return
        End If
        Dim req = CType(ReadJson(c.Request.InputStream), JObject)
        Dim org = If(req("user")?("organisationKey")?.ToString, "")
        Dim users = TryCast(ReadFile("accounts.json")?(org), JArray)
        If route = "/api/referencedata" AndAlso Num(req("id")) = 2 Then
            req("respone") = Answer(0, Nothing)
            ReferenceData(req)
        ElseIf org = "" OrElse users Is Nothing OrElse Not users.Any(Function(u) String.Equals(u.ToString, req("user")("userName")?.ToString, StringComparison.OrdinalIgnoreCase)) Then
            req("respone") = Answer(1, "The account is not linked to this database")
        Else
            Dim file = "store." & org & ".json"
            Store = If(ReadFile(file), New JObject)
            Ids = New Dictionary(Of String, Integer)
            Guids = New Dictionary(Of String, JToken)
            req("respone") = Answer(0, Nothing)
            Select Case route
                Case "/api/referencedata" : ReferenceData(req)
                Case "/api/inspection" : Inspection(req)
                Case "/api/site"
                    Dim s = Arr(Store, "sites").FirstOrDefault(Function(x) Num(x("id")) = Num(req("id")))
                    If s Is Nothing Then req("respone") = Answer(2, "Site " & Num(req("id")) & " is not stored") Else req("site") = SiteOf(s, False)
                Case "/api/search" : Search(req)
                Case "/api/report" : Report(req)
            End Select
            IO.File.WriteAllText(Path.Combine(Data, file), Store.ToString)
        End If
        Send(c, 200, "application/json; charset=utf-8", req.ToString(Formatting.None))
    End Sub

    ''' <summary>DataGet: id 0 _basic (with the searches kept, in place of basic.json's of the same id), 1 _full (stores full when given; survey type fields, posted under their survey type and
    ''' kept one per fieldKey, come back also as the top-level list), 2 _LicenseOnly (the files of downloads/CommonFiles).</summary>
    Private Sub ReferenceData(req As JObject)
        Select Case Num(req("id"))
            Case 0
                Dim basic = If(ReadFile("basic.json"), New JObject)
                Dim kept = Arr(Store, "searches")
                basic("searches") = New JArray(Arr(basic, "searches").Where(Function(b) Not kept.Any(Function(k) Num(k("id")) = Num(b("id")))).Concat(kept))
                basic("sites") = New JArray(Arr(Store, "sites").Select(Function(s) Strip(s.DeepClone)))
                req("basic") = basic
            Case 1
                If TypeOf req("full") Is JObject Then MergeRow(Store, req("full"))
                For Each st In Arr(Store, "surveyTypes")
                    For Each f In Arr(st, "surveyTypeFields")
                        f("surveyTypeID") = st("id")
                        f("fieldID") = If(Arr(Store, "fields").FirstOrDefault(Function(x) String.Equals(x("fieldKey")?.ToString, f("fieldKey")?.ToString, StringComparison.OrdinalIgnoreCase))?("id"), f("fieldID"))
                    Next
                Next
                Dim full = CType(Store.DeepClone, JObject)
                For Each s In Arr(full, "sites") : Strip(s) : Next
                full("surveyTypeFields") = New JArray(Arr(full, "surveyTypes").SelectMany(Function(s) Arr(s, "surveyTypeFields")))
                req("full") = full
            Case 2
                Dim d = Path.Combine(Data, "downloads", "CommonFiles")
                req("commonFiles") = New JArray(If(Directory.Exists(d), Directory.GetFiles(d), New String() {}).Select(Function(f) New JObject From {{"fileName", Path.GetFileName(f)}, {"fileDate", File.GetLastWriteTime(f)}}))
        End Select
    End Sub

    ''' <summary>Stores the posted site; areas are kept with the reference areas, trees without an area go to the first one sent.</summary>
    Private Sub Inspection(site As JObject)
        Dim areas = If(TryCast(site("areas"), JArray), New JArray)
        site.Remove("areas")
        MergeList(Arr(Store, "areas"), areas, "areas", Nothing, Nothing)
        If areas.Count > 0 Then
            For Each t In Arr(site, "trees").Where(Function(x) Num(x("areaID")) = 0) : t("areaID") = areas(0)("id") : Next
        End If
        MergeList(Arr(Store, "sites"), New JArray(site), "sites", Nothing, Nothing)
        MergeList(Arr(Store, "areas"), areas, "areas", "siteID", site("id"))
        site("areas") = areas
    End Sub

    ''' <summary>A named search is kept (new ones take the next id after those of basic.json and the store) and answered with its id.
    ''' The trees meeting every criterion of the search XML (Criteria Field/Comparator/Criteria) come back under their areas, in their sites.</summary>
    Private Sub Search(req As JObject)
        If req("searchShortName")?.ToString > "" Then
            Dim kept = CType(req.DeepClone, JObject)
            For Each n In {"user", "respone", "sites"} : kept.Remove(n) : Next
            Ids("searches") = Arr(If(ReadFile("basic.json"), New JObject), "searches").Concat(Arr(Store, "searches")).Select(Function(s) Num(s("id"))).DefaultIfEmpty(0).Max
            MergeList(Arr(Store, "searches"), New JArray(kept), "searches", Nothing, Nothing)
            req("id") = kept("id")
        End If
        Dim x = req("search")?.ToString
        Dim crit = If(x > "", XDocument.Parse(x).Root.Elements.ToList, New List(Of XElement))
        Dim found As New JArray
        For Each s In Arr(Store, "sites")
            Dim own = SiteOf(s, False)
            own.Remove("trees")
            Dim c = CType(s.DeepClone, JObject)
            c("trees") = New JArray(Arr(c, "trees").Where(Function(t) crit.All(Function(k) Matches(t, own, k))))
            If c("trees").HasValues Then found.Add(SiteOf(c, True))
        Next
        req("sites") = found
    End Sub

    ''' <summary>Tests the criterion on the tree's values of the field, or on its site's when the tree holds none. The field may carry a
    ''' table prefix ([Tree].[TreeNo]); a list field (Species, with ids) is held as its id (speciesID).</summary>
    Private Function Matches(tree As JToken, site As JObject, k As XElement) As Boolean
        Dim f = If(k.@Field, "")
        f = f.Substring(f.LastIndexOf("."c) + 1).Trim("["c, "]"c)
        Dim values = Function(o As JContainer) o.Descendants.OfType(Of JProperty).Where(Function(p) TypeOf p.Value Is JValue AndAlso (String.Equals(p.Name, f, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(p.Name, f & "ID", StringComparison.OrdinalIgnoreCase))).ToList
        Dim v = values(tree)
        If v.Count = 0 Then v = values(site)
        Return v.Any(Function(p) Test(p.Value.ToString, If(k.@Comparator, "="), If(k.@Criteria, "")))
    End Function

    Private Function Test(v As String, op As String, c As String) As Boolean
        Dim d1, d2 As Double, t1, t2 As Date, cmp As Integer
        If Double.TryParse(v, d1) AndAlso Double.TryParse(c, d2) Then
            cmp = d1.CompareTo(d2)
        ElseIf Date.TryParse(v, t1) AndAlso Date.TryParse(c, t2) Then
            cmp = t1.CompareTo(t2)
        Else
            cmp = String.Compare(v, c, True)
        End If
        Dim inList = c.Split(","c).Any(Function(i) i.Trim = v)
        Dim has = v.IndexOf(c, StringComparison.OrdinalIgnoreCase) >= 0
        Dim lk = v.ToLower Like c.ToLower.Replace("%", "*").Replace("_", "?")
        Select Case op
            Case "=" : Return cmp = 0
            Case "<>" : Return cmp <> 0
            Case ">" : Return cmp > 0
            Case "<" : Return cmp < 0
            Case ">=" : Return cmp >= 0
            Case "<=" : Return cmp <= 0
            Case "Contains" : Return has
            Case "Does not contain" : Return Not has
            Case "Is empty" : Return v = ""
            Case "Is not empty" : Return v <> ""
            Case "Like" : Return lk
            Case "Not like" : Return Not lk
            Case "In" : Return inList
            Case "Not in" : Return Not inList
        End Select
        Return False
    End Function

    ''' <summary>A chart table (acCharting columns) counting the stored rows of each kind.</summary>
    Private Sub Report(req As JObject)
        Dim t As New DataTable("StoredData")
        For Each n In {"ChartTitle", "ChartType", "AxisXTitle", "AxisYTitle", "Series", "DataPoint"} : t.Columns.Add(n) : Next
        t.Columns.Add("DataValue", GetType(Integer))
        Dim title = ReadFile("basic.json")?("reports")?.FirstOrDefault(Function(r) Num(r("id")) = Num(req("reportID")))?("reportTitle")?.ToString
        For Each g In Store.Descendants.OfType(Of JProperty).Where(Function(p) TypeOf p.Value Is JArray AndAlso p.Value.HasValues).GroupBy(Function(p) p.Name)
            t.Rows.Add(If(title, "Stored data"), "ColumnChart", "Table", "Rows", "Rows", g.Key, g.Sum(Function(p) p.Value.Count))
        Next
        Dim ds As New DataSet
        ds.Tables.Add(t)
        req("data") = JObject.FromObject(ds)
    End Sub

    ''' <summary>Merges posted rows into stored ones, matched by their own GUID or id; new rows get the next id of their kind.</summary>
    Private Sub MergeList(stored As JArray, posted As JArray, kind As String, parentKey As String, parentId As JToken)
        For Each p In posted.OfType(Of JObject)
            If parentKey IsNot Nothing AndAlso p(parentKey) IsNot Nothing Then p(parentKey) = parentId
            For Each g In p.Properties.Where(Function(x) x.Name.EndsWith("GUID") AndAlso Guids.ContainsKey(x.Value.ToString)).ToList
                Dim k = g.Name.Substring(0, g.Name.Length - 4) & "ID"
                If p(k) IsNot Nothing AndAlso Num(p(k)) = 0 Then p(k) = Guids(g.Value.ToString)
            Next
            Dim gk = p.Properties.FirstOrDefault(Function(x) x.Name.EndsWith("GUID"))
            Dim gv = gk?.Value.ToString
            If gv = "" OrElse gv = Guid.Empty.ToString Then gv = Nothing
            Dim s = stored.OfType(Of JObject).FirstOrDefault(Function(x) (gv IsNot Nothing AndAlso x(gk.Name)?.ToString = gv) OrElse (Num(p("id")) > 0 AndAlso Num(x("id")) = Num(p("id"))) OrElse (kind = "surveyTypeFields" AndAlso String.Equals(x("fieldKey")?.ToString, p("fieldKey")?.ToString, StringComparison.OrdinalIgnoreCase)))
            If s Is Nothing Then
                If Num(p("id")) = 0 Then p("id") = NextId(kind)
                s = New JObject
                stored.Add(s)
            Else
                p("id") = s("id")
            End If
            If p("isSaved") IsNot Nothing Then p("isSaved") = True
            If gv IsNot Nothing Then Guids(gv) = p("id")
            MergeRow(s, p)
        Next
    End Sub

    ''' <summary>Copies the posted values; lists are merged, each child row taking the parent's id as its parent key (e.g. treeID).
    ''' A tree's species and a tree survey's (or work's) heights, trunks and comments are kept as sent, in place of those held
    ''' (the reference data, with no GUID of its own, keeps merging its comments).</summary>
    Private Sub MergeRow(s As JObject, p As JObject)
        Dim own = p.Properties.FirstOrDefault(Function(x) x.Name.EndsWith("GUID"))?.Name
        For Each x In p.Properties.ToList
            If x.Name = "user" OrElse x.Name = "respone" Then Continue For
            If TypeOf x.Value Is JArray Then
                If own IsNot Nothing AndAlso {"treeSpecies", "heights", "trunks", "comments"}.Contains(x.Name) Then s(x.Name) = New JArray
                MergeList(Arr(s, x.Name), x.Value, x.Name, If(own Is Nothing, Nothing, own.Substring(0, own.Length - 4) & "ID"), p("id"))
            ElseIf Not TypeOf s(x.Name) Is JArray Then
                s(x.Name) = x.Value.DeepClone
            End If
        Next
    End Sub

    Private Function NextId(kind As String) As Integer
        If Not Ids.ContainsKey(kind) Then Ids(kind) = Store.Descendants.OfType(Of JProperty).Where(Function(p) p.Name = kind AndAlso TypeOf p.Value Is JArray).SelectMany(Function(p) p.Value).Select(Function(r) Num(r("id"))).DefaultIfEmpty(0).Max
        Ids(kind) += 1
        Return Ids(kind)
    End Function

    ''' <summary>A copy of the stored site with its areas; with nest, its trees are put under their areas.</summary>
    Private Function SiteOf(site As JToken, nest As Boolean) As JObject
        Dim c = CType(site.DeepClone, JObject)
        Dim areas = New JArray(Arr(Store, "areas").Where(Function(a) Num(a("siteID")) = Num(c("id"))))
        If nest Then
            For Each a In areas : a("trees") = New JArray(Arr(c, "trees").Where(Function(t) Num(t("areaID")) = Num(a("id")))) : Next
            c.Remove("trees")
        End If
        c("areas") = areas
        Return c
    End Function

    Private Function Strip(site As JToken) As JToken
        For Each n In {"areas", "surveys", "trees"} : CType(site, JObject).Remove(n) : Next
        Return site
    End Function

    Private Function Arr(o As JToken, name As String) As JArray
        If Not TypeOf o(name) Is JArray Then o(name) = New JArray
        Return o(name)
    End Function

    Private Function Num(t As JToken) As Integer
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return 0
        Return t.ToObject(Of Integer)
    End Function

    Private Function Answer(success As Integer, message As String) As JObject
        Return New JObject From {{"success", success}, {"errorMessage", message}}
    End Function

    Private Function ReadJson(s As Stream) As JToken
        Using r As New JsonTextReader(New StreamReader(s)) With {.DateParseHandling = DateParseHandling.None}
            Return JToken.ReadFrom(r)
        End Using
    End Function

    Private Function ReadFile(name As String) As JObject
        Dim f = Path.Combine(Data, name)
        If Not File.Exists(f) Then Return Nothing
        Return ReadJson(File.OpenRead(f))
    End Function
End Module

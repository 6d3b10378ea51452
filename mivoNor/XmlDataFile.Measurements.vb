' Reads and writes a tree survey's measurement data and other survey settings in the survey's XML.
' Heights and trunks are stored as "|"-separated token strings with marker characters.
' LoadHeights, LoadTrunks and Load parse them; SaveHeights and SaveTrunks build them. Pest and
' disease records, required fields, custom lists and search criteria are stored as elements with
' attributes. Most list savers find the container element by tag name, empty it (or create it),
' then append one child per item, so a repeated save replaces the list instead of growing it. The
' GetAttribute helpers turn missing nodes or attributes into defaults, and two of them delete
' attributes they reject.
Imports System.Text
Imports System.Xml
Imports System.Windows.Media
Imports Arb.ArbSecurity
Partial Public Class XmlDataFile

#Region " Translation Constants"
    ''' <summary>
    ''' Attribute name under which a pest and disease record's comments are read and written.
    ''' </summary>
    Private Const XML_TREE_COMMENTS As String = "Com"

    ''' <summary>
    ''' Tag of the container that Save empties or creates before writing one Item per survey field.
    ''' </summary>
    Private Const XML_TAG_REQUIRED_FIELDS As String = "RequiredFields"
#End Region
    ''' <summary>
    ''' Parses height tokens into items. A token is "left=height/htl", "height/htl" or "height",
    ''' where left is passed to GetTreeNo. For example "#5=12.5/3" gives GetTreeNo(prefix, "#5"),
    ''' height 12.5 and height-to-live 3. Empty tokens and "0" are skipped. There is no Try here, so
    ''' a bad token ends the whole load.
    ''' </summary>
    Private Shared Sub LoadHeights(ByVal ref As arbDBStatic, ByVal treeSurvey As TreeSurvey, ByVal items As TreeHeight.Collection, ByVal xmlData As String)

        ' The raw string is kept on the collection before any parsing, even if a later token
        ' throws.
        items.SavedXMLData = xmlData

        Dim data() As String = Split(xmlData, "|")
        Dim dataItem As String
        Dim i As Integer = 0
        Do While i < data.Length
            dataItem = data(i)
            If Not String.IsNullOrEmpty(dataItem) Then
                If dataItem <> "0" Then
                    Dim height As Double = 0
                    Dim htl As Double = 0
                    Dim TreeNo As Integer = 0

                    If InStr(dataItem, "=") > 0 Then
                        TreeNo = GetTreeNo(treeSurvey.Tree.TreeNoPrefix, Left(dataItem, InStr(dataItem, "=") - 1))
                        Dim d As String = Mid(dataItem, InStr(dataItem, "=") + 1)

                        If InStr(d, "/") > 0 Then
                            ' The text after "/" is converted implicitly to Double, so non-numeric
                            ' text there throws.
                            htl = d.Substring(d.IndexOf("/") + 1)
                            d = d.Substring(0, d.IndexOf("/"))
                        End If

                        ' In the "=" form a non-numeric height stays 0; in the bare "/" form
                        ' below, CDbl is unguarded and throws instead.
                        If IsNumeric(d) Then height = CDbl(d)
                    ElseIf InStr(dataItem, "/") > 0 Then
                        htl = dataItem.Substring(dataItem.IndexOf("/") + 1)
                        dataItem = dataItem.Substring(0, dataItem.IndexOf("/"))
                        height = CDbl(dataItem)
                    ElseIf IsNumeric(dataItem) Then
                        height = CDbl(dataItem)
                    End If

                    Dim O As New TreeHeight(treeSurvey)
                    O.TreeNo = TreeNo
                    O.Height = height
                    O.HeightToLive = htl
                    Dim treeHeight As TreeHeight = O

                    Dim exists As Boolean = False
                    ' Duplicates are matched on TreeNo and Height only, so a later token for the
                    ' same tree and height is dropped even if its height-to-live differs.
                    For Each itmh As TreeHeight In items
                        If itmh.TreeNo = treeHeight.TreeNo AndAlso itmh.Height = treeHeight.Height Then exists = True
                    Next

                    ' IsMin heights go to the front of the collection; all others keep file order.
                    If exists Then
                        'do nothing
                    ElseIf treeHeight.IsMin Then
                        items.Insert(0, treeHeight)
                    Else
                        items.Add(treeHeight)
                    End If

                End If
            End If
            i += 1
        Loop


    End Sub
    ''' <summary>
    ''' Writes heights in the format LoadHeights reads. TreeNo 5, Height 12.5 and HTL 3 give
    ''' "#5=12.5/3". With no or zero tree number and no HTL this gives just "12.5".
    ''' </summary>
    Private Shared Function SaveHeights(items As TreeHeight.Collection) As String
        Dim s As New StringBuilder
        For Each item As TreeHeight In items
            If item.TreeNo.HasValue AndAlso item.TreeNo.Value <> 0 Then
                s.Append("#" & item.TreeNo & "=")
            End If
            s.Append(item.Height)
            If item.HeightToLive.HasValue AndAlso item.HeightToLive.Value > 0 Then
                s.Append("/" & item.HeightToLive.Value)
            End If
            ' The separator is skipped only for the object that is the collection's last element,
            ' compared by reference.
            If (item IsNot items(items.Count - 1)) Then
                s.Append("|")
            End If
        Next
        Return s.ToString

    End Function
    Private Shared Sub LoadTrunks(ByVal ref As arbDBStatic,
                                  ByVal tree As TreeSurvey,
                                  ByVal items As TreeTrunk.Collection,
                                  ByVal xmlData As String)
        ' "/" is turned into "|" first, so either character separates tokens, and SavedXMLData
        ' holds the normalised form.
        xmlData = xmlData.Replace("/", "|")


        items.SavedXMLData = xmlData
        Dim data() As String = Split(xmlData, "|")
        Dim dataItem As String
        Dim dataItemOriginalValue As String
        Dim i As Integer = 0
        Do While i < data.Length
            dataItem = data(i)
            dataItemOriginalValue = dataItem
            ' Each token has its own Try. A bad token is logged with its original text and
            ' skipped, and the remaining tokens still load.
            Try
                ' "0#" and empty tokens add no trunk.
                If dataItem <> "0#" And dataItem > "" Then

                    Dim trunk As New TreeTrunk(tree)

                    If dataItem.Contains("#") Then
                        If Not String.IsNullOrEmpty(dataItem.Substring(dataItem.IndexOf("#") + 1)) Then
                            ' The tree number after "#" goes straight through CInt here, unlike
                            ' heights, which use GetTreeNo. An empty number after "#" leaves
                            ' TreeNo unset.
                            trunk.TreeNo = CInt(dataItem.Substring(dataItem.IndexOf("#") + 1))
                        End If
                        dataItem = dataItem.Substring(0, dataItem.IndexOf("#"))
                    End If

                    If dataItem.Contains("~") Then
                        trunk.IsEstimated = True
                        dataItem = dataItem.Replace("~", "")
                    End If

                    ' Every "i" is removed before the compass and DbH steps, so those steps match
                    ' against text that has no "i" in it.
                    If dataItem.Contains("i") Then
                        trunk.IsOverIvy = True
                        dataItem = dataItem.Replace("i", "")
                    End If

                    ' The first direction in ArbStaticData order whose non-empty text ends the
                    ' token wins. Replace then removes every occurrence of that text, not just the
                    ' suffix.
                    For Each CompassDirection As CompassDirection In ArbStaticData.CompassDirections
                        If CompassDirection.ToString > "" AndAlso dataItem.EndsWith(CompassDirection.ToString) Then
                            trunk.CompassID = CompassDirection.ID
                            dataItem = dataItem.Replace(CompassDirection.ToString, "")
                            Exit For
                        End If
                    Next

                    ' A DbH height is chosen by matching its description against the end of the
                    ' text. If none matches, DbHHeightID is left as it was, but everything from
                    ' "@" on is still dropped.
                    If dataItem.Contains("@") Then
                        For Each DbHHeight As DbHHeight In ref.DbHHeights
                            If dataItem.EndsWith(DbHHeight.Description) Then
                                trunk.DbHHeightID = DbHHeight.ID
                                Exit For
                            End If
                        Next
                        dataItem = dataItem.Substring(0, dataItem.IndexOf("@"))
                    End If

                    If dataItem.Contains("$") Then
                        trunk.NoOfStems = CInt(dataItem.Substring(dataItem.IndexOf("$") + 1))
                        dataItem = dataItem.Substring(0, dataItem.IndexOf("$"))

                    End If

                    ' What remains must convert with CInt; otherwise the Catch above logs it and
                    ' the trunk is not added.
                    trunk.Diameter = CInt(dataItem)

                    ' Minimum trunks are inserted first, as for heights.
                    If trunk.IsMin Then
                        items.Insert(0, trunk)
                    Else
                        items.Add(trunk)
                    End If

                End If
            Catch ex As Exception
                EH.Log(New ApplicationException("Could not load trunk from '" & dataItemOriginalValue & "'", ex), EH.eErrorLogging.LogAccord)
            End Try
            i += 1
        Loop

    End Sub

    ''' <summary>
    ''' Parses a single trunk string into an existing trunk. Here the direction is identified by a
    ''' numeric ID at the end of the text rather than by its text. The tree number after "#" is
    ''' resolved with GetTreeNo.
    ''' </summary>
    Private Shared Sub Load(ByVal ref As arbDBStatic, tree As TreeSurvey, trunk As TreeTrunk, Data As String)

        If InStr(Data, "#") > 0 Then
            If Data.IndexOf("#") >= 0 Then
                ' IndexOf is zero-based and Mid is one-based, so adding 2 starts Mid just after
                ' the "#".
                trunk.TreeNo = GetTreeNo(tree.Tree.TreeNoPrefix, Mid(Data, Data.IndexOf("#") + 2))
            End If
            Data = Left(Data, Data.IndexOf("#"))
        End If

        For Each itm As CompassDirection In ArbStaticData.CompassDirections
            ' The last two characters are compared to each direction ID. For example, text ending
            ' "12" selects the direction with ID 12. This step does not remove those digits from
            ' Data.
            If IsNumeric(Right(Data, 2)) AndAlso itm.ID = CDbl(Right(Data, 2)) Then
                trunk.Direction = itm
                Exit For
            End If
        Next

        ' When CompassID is still 0, a one-character ID is tried. That match is removed from the
        ' end of Data by the length of the ID's text.
        If trunk.CompassID = 0 Then
            For Each itm As CompassDirection In ArbStaticData.CompassDirections
                If IsNumeric(Right(Data, 2)) AndAlso itm.ID = CDbl(Right(Data, 1)) Then
                    trunk.Direction = itm
                    Data = Left(Data, Len(Data) - Len(CStr(itm.ID)))
                    Exit For
                End If
            Next
        End If

        ' CompareMethod.Text makes "I" count as ivy too, but Replace below removes only lowercase
        ' "i".
        trunk.IsOverIvy = (InStr(Data, "i", CompareMethod.Text) > 0)
        Data = Data.Replace("i", "")

        trunk.IsEstimated = (InStr(Data, "~", CompareMethod.Text) > 0)
        Data = Data.Replace("~", "")

        If InStr(Data, "@") > 0 Then
            ' Everything after "@" is looked up as a DbH description.
            trunk.DbHHeight = ref.DbHHeights.ItemByDescription(Mid(Data, InStr(Data, "@") + 1))
            Data = Left(Data, InStr(Data, "@") - 1)
        End If

        If InStr(Data, "$") > 0 Then
            Dim noOfstems As String = Mid(Data, InStr(Data, "$") + 1)
            trunk.NoOfStems = CInt(noOfstems)
            ' The "$" marker and its digits are removed together. CInt above throws if the digits
            ' are not an integer.
            Data = Data.Replace("$" & noOfstems, "")
        End If

        ' Appending "@" guarantees InStr finds a position, so Mid takes the whole remaining text.
        ' A non-numeric remainder gives diameter 0 instead of an error.
        If IsNumeric(Replace(Mid(Data, 1, InStr(Data & "@", "@") - 1), "i", "")) Then
            trunk.Diameter = CInt(Replace(Mid(Data, 1, InStr(Data & "@", "@") - 1), "i", ""))
        Else
            trunk.Diameter = 0
        End If

    End Sub
    ''' <summary>
    ''' Builds the trunk string LoadTrunks parses. Diameter 30 with ivy, estimated, 2 stems, no DbH
    ''' and tree 4 gives "30i~$2", then the direction text, then "#4". "#" is always written, even
    ''' with no tree number.
    ''' </summary>
    Private Shared Function SaveTrunks(items As TreeTrunk.Collection) As String
        Dim s As New StringBuilder
        For Each itm As TreeTrunk In items
            With itm
                s.Append(.Diameter.ToString)
                If .IsOverIvy Then s.Append("i")
                If .IsEstimated Then s.Append("~")
                If .NoOfStems > 0 Then s.Append("$" & .NoOfStems.ToString)
                If .DbHHeight IsNot Nothing Then s.Append("@" & .DbHHeight.Description)
                s.Append(.Direction)
                s.Append("#" & .TreeNo)
            End With

            If (itm IsNot items(items.Count - 1)) Then
                s.Append("|")
            End If
        Next
        Return s.ToString
    End Function
    ''' <summary>
    ''' Each PestAndDisease child element becomes a record. Records reporting IsEmpty are not added
    ''' to the survey.
    ''' </summary>
    Private Shared Sub LoadPestAndDiseases(ByVal ref As arbDBStatic, ByVal treeSurvey As TreeSurvey, ByVal treeSurveyNode As XmlNode, ByVal errors As List(Of String))

        For Each node As XmlNode In treeSurveyNode.SelectNodes("PestAndDisease")
            Dim treePestAndDisease As New TreePestAndDisease(treeSurvey)
            LoadPestAndDisease(ref, node, treePestAndDisease, errors)
            If Not treePestAndDisease.IsEmpty Then
                treeSurvey.PestAndDiseases.Add(treePestAndDisease)
            End If
        Next


    End Sub
    Private Shared Sub LoadPestAndDisease(ByVal ref As arbDBStatic, ByVal treePestAndDiseaseNode As XmlNode, ByVal treePestAndDisease As TreePestAndDisease, ByVal errors As List(Of String))

        ' The source element is kept on the record so that SavePestAndDisease updates that element
        ' instead of appending a new one.
        treePestAndDisease.xmlNode = treePestAndDiseaseNode
        treePestAndDisease.TreeNo = GetAttributeInteger(treePestAndDiseaseNode, XML_TREE_NO)
        treePestAndDisease.TreePestAndDiseaseGUID = GetAttributeGuid(treePestAndDiseaseNode, "GUID")
        treePestAndDisease.Comments = GetAttribute(treePestAndDiseaseNode, XML_TREE_COMMENTS)

        ' The ID is resolved against ref's list and the static list; lookup problems are collected
        ' in errors.
        treePestAndDisease.PestAndDisease = GetAttribute(Of PestAndDisease)(treePestAndDiseaseNode, "PestAndDiseaseID", ref.PestAndDiseases, ArbStaticData.PestAndDiseases, errors, False)

    End Sub

    Private Shared Sub SavePestAndDiseases(ByVal treeSurveyNode As XmlNode, ByVal treeSurvey As TreeSurvey)
        For Each treePestAndDisease As TreePestAndDisease In treeSurvey.PestAndDiseases
            SavePestAndDisease(treeSurveyNode, treePestAndDisease)
        Next
    End Sub
    ''' <summary>
    ''' Creates and appends the record's element on its first save. Later saves overwrite the
    ''' attributes of the same element.
    ''' </summary>
    Private Shared Sub SavePestAndDisease(ByVal treeSurveyNode As XmlNode, ByVal treePestAndDisease As TreePestAndDisease)
        If treePestAndDisease Is Nothing Then Exit Sub
        If treePestAndDisease.xmlNode Is Nothing Then
            treePestAndDisease.xmlNode = treeSurveyNode.OwnerDocument.CreateNode(XmlNodeType.Element, "PestAndDisease", "")
            treeSurveyNode.AppendChild(treePestAndDisease.xmlNode)
        End If

        Dim itmNode As XmlNode = treePestAndDisease.xmlNode

        ' No tree number and tree number 0 are both written as an empty attribute, which
        ' GetAttributeInteger reads back as 0.
        If Not treePestAndDisease.TreeNo.HasValue OrElse treePestAndDisease.TreeNo.Value = 0 Then
            SetAttribute(itmNode, XML_TREE_NO, "")
        Else
            SetAttribute(itmNode, XML_TREE_NO, treePestAndDisease.TreeNo)
        End If

        SetAttribute(itmNode, XML_TREE_COMMENTS, treePestAndDisease.Comments)

        SetAttribute(itmNode, "PestAndDiseaseID", treePestAndDisease.PestAndDisease)

        SetAttribute(itmNode, "GUID", treePestAndDisease.TreePestAndDiseaseGUID)

    End Sub


    ''' <summary>
    ''' Rewrites the required flags as one Item per field, with Key = field ID and Required = "Y" or
    ''' "N".
    ''' </summary>
    Public Shared Sub Save(ByVal survey As Survey, ByVal fields As SurveyTypeField.Collection)

        Dim parentNode As XmlNode = Nothing

        ' Every existing RequiredFields element is emptied, including its attributes. The last one
        ' found receives the new items.
        For Each n As XmlNode In survey.xmlDoc.GetElementsByTagName(XML_TAG_REQUIRED_FIELDS)
            parentNode = n
            n.RemoveAll()
        Next

        ' If none exists, the container is created under the document element.
        If parentNode Is Nothing Then
            parentNode = survey.xmlDoc.CreateElement(XML_TAG_REQUIRED_FIELDS)
            survey.xmlDoc.DocumentElement.AppendChild(parentNode)
        End If

        For Each f As SurveyTypeField In fields
            Dim node As XmlNode = survey.xmlDoc.CreateElement("Item")
            SetAttribute(node, "Key", f.ID)
            If f.IsRequired Then
                SetAttribute(node, "Required", "Y")
            Else
                SetAttribute(node, "Required", "N")
            End If
            parentNode.AppendChild(node)
        Next
    End Sub
    ''' <summary>
    ''' Rewrites custom comments. When the survey has no XML document yet, SaveSurveyToFile is
    ''' called first, and the code below then reads survey.xmlDoc.
    ''' </summary>
    Public Shared Sub SaveCustomComments(ByVal survey As Survey)
        If survey.xmlDoc Is Nothing Then SaveSurveyToFile(survey, False)

        Dim parentNode As XmlNode = Nothing

        For Each n As XmlNode In survey.xmlDoc.GetElementsByTagName(XML_TAG_COMMENT)
            parentNode = n
            n.RemoveAll()
        Next

        If parentNode Is Nothing Then
            ' A new container is created through CreateXMLNode under survey.xmlNode, not under the
            ' document element as in Save.
            parentNode = CreateXMLNode(XML_TAG_COMMENT, survey.xmlNode)
        End If

        For Each itm As SurveyComment In survey.CustomComments
            Dim node As XmlNode = CreateXMLNode(itm, parentNode)
            SetAttribute(node, "Comment", itm.Comment)
            ' Area is stored as its ToString text.
            SetAttribute(node, "Area", itm.Area.ToString)
        Next
    End Sub

    ''' <summary>
    ''' Same replace-the-container pattern as comments, writing one Custom element per target area
    ''' text.
    ''' </summary>
    Public Shared Sub SaveCustomTargetAreas(ByVal survey As Survey)
        If survey.xmlDoc Is Nothing Then SaveSurveyToFile(survey, False)

        Dim parentNode As XmlNode = Nothing

        For Each n As XmlNode In survey.xmlDoc.GetElementsByTagName(XML_TAG_TARGETAREA)
            parentNode = n
            n.RemoveAll()
        Next

        If parentNode Is Nothing Then
            parentNode = CreateXMLNode(XML_TAG_TARGETAREA, survey.xmlNode)
        End If

        For Each itm As TargetAreaComment In survey.TargetAreas
            Dim node As XmlNode = survey.xmlDoc.CreateElement("Custom")
            SetAttribute(node, "TargetArea", itm.Comment)
            parentNode.AppendChild(node)
        Next
    End Sub

    ''' <summary>
    ''' Unlike the comment and target-area savers, this one does not check for a missing xmlDoc
    ''' first.
    ''' </summary>
    Public Shared Sub SaveCustomRecommendations(ByVal survey As Survey)
        Dim parentNode As XmlNode = Nothing

        For Each n As XmlNode In survey.xmlDoc.GetElementsByTagName(XML_TAG_RECOMMENDATION)
            parentNode = n
            n.RemoveAll()
        Next

        If parentNode Is Nothing Then
            parentNode = CreateXMLNode(XML_TAG_RECOMMENDATION, survey.xmlNode)
        End If

        For Each itm As String In survey.CustomRecommendations
            SaveCustomString("Recommendation", itm, parentNode)
        Next

    End Sub

    ''' <summary>
    ''' Appends one Custom element whose attribute, named by key, holds value. The parent's own
    ''' document creates it, so any parent node can be passed.
    ''' </summary>
    Public Shared Sub SaveCustomString(ByVal key As String, ByVal value As String, ByVal parent As XmlNode)
        Dim node As XmlNode = parent.OwnerDocument.CreateElement("Custom")
        SetAttribute(node, key, value)
        parent.AppendChild(node)
    End Sub

    ''' <summary>
    ''' Road elements are found anywhere in the document, but a new one is created under the
    ''' document element.
    ''' </summary>
    Public Shared Sub SaveCustomLocations(ByVal survey As Survey)
        Dim parentNode As XmlNode = Nothing

        For Each n As XmlNode In survey.xmlDoc.GetElementsByTagName("Road")
            parentNode = n
            n.RemoveAll()
        Next

        If parentNode Is Nothing Then
            parentNode = survey.xmlDoc.CreateElement("Road")
            survey.xmlDoc.DocumentElement.AppendChild(parentNode)
        End If

        For Each itm As String In survey.CustomLocations
            Dim node As XmlNode = survey.xmlDoc.CreateElement("Custom")
            SetAttribute(node, "Road", itm)
            parentNode.AppendChild(node)
        Next


    End Sub


    ''' <summary>
    ''' Builds a search criterion from a Criteria element. Field lookup errors are not collected,
    ''' because errors is Nothing.
    ''' </summary>
    Public Shared Function LoadSearchCriteria(ByVal ref As arbDBStatic, ByVal node As XmlNode) As Search.SearchCriteria
        Dim itm As New Search.SearchCriteria

        itm.SearchField = GetAttribute(Of SearchField)(node, "Field", ref.SearchFields, ArbStaticData.SearchFields, Nothing, False)
        itm.SearchComparator = GetAttribute(node, "Comparator")

        ' Reading SearchCriteriaList builds the field's items and sets ShowCriteriaList.
        If itm.SearchCriteriaList IsNot Nothing Then
            ' For a list field, Criteria holds comma-separated IDs that are all parsed with
            ' CInt. For example "3,7" selects the items with ID 3 and 7. Otherwise the raw text
            ' goes to SearchCriteria.
            For Each i As String In GetAttribute(node, "Criteria").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                For Each crit As Search.SearchCriteria.CriteriaItem In itm._SearchCriteriaList
                    ' An item stays selected once any listed ID matches; a non-integer entry
                    ' throws from CInt.
                    If crit.Item.ID = CInt(i) Then crit.IsSelected = True
                Next
            Next
        Else
            itm.SearchCriteria = GetAttribute(node, "Criteria")
        End If


        Return itm
    End Function
    ''' <summary>
    ''' Appends a Criteria element. A criterion without a field writes nothing.
    ''' </summary>
    Public Shared Sub SaveSearchCriteria(ByVal doc As XmlDocument, ByVal itm As Search.SearchCriteria)
        If itm.SearchField Is Nothing Then Exit Sub
        Dim node As XmlNode = doc.DocumentElement.AppendChild(doc.CreateElement("Criteria"))

        SetAttribute(node, "Field", itm.SearchField.SqlFieldName)
        SetAttribute(node, "Comparator", itm.SearchComparator)

        If itm.ShowCriteriaList Then
            Dim criteria As String = ""
            For Each crit As Search.SearchCriteria.CriteriaItem In itm._SearchCriteriaList
                If crit.IsSelected Then
                    ' A comma goes only between IDs, so selecting 3 and 7 writes "3,7" with no
                    ' trailing comma.
                    If criteria > "" Then criteria &= ","
                    criteria &= crit.Item.ID
                End If
            Next
            SetAttribute(node, "Criteria", criteria)
        Else
            SetAttribute(node, "Criteria", itm.SearchCriteria)
        End If
    End Sub


    ''' <summary>
    ''' Base reader for the other helpers. It returns the trimmed value, or "" for a missing node,
    ''' attribute collection or attribute, so callers cannot tell a missing attribute from an empty
    ''' one.
    ''' </summary>
    Public Shared Function GetAttribute(ByVal node As XmlNode, ByVal attribute As String) As String

        If node Is Nothing Then Return ""
        If node.Attributes Is Nothing Then Return ""
        Dim a As XmlAttribute = node.Attributes(attribute)
        If a Is Nothing OrElse a.Value Is Nothing Then Return ""
        Return a.Value.Trim

    End Function
    ''' <summary>
    ''' Expects "R,G,B" byte values, so "255,128,0" gives Color.FromRgb(255, 128, 0) with full
    ''' alpha. Fewer than three parts or a value over 255 throws. Empty gives Transparent.
    ''' </summary>
    Public Shared Function GetAttributeColour(ByVal node As XmlNode, ByVal attribute As String) As Color
        If GetAttribute(node, attribute) = "" Then Return Colors.Transparent
        Dim c() As String = GetAttribute(node, attribute).Split(","c)
        Return Color.FromRgb(CByte(c(0)), CByte(c(1)), CByte(c(2)))
    End Function
    ''' <summary>
    ''' Empty or missing gives Nothing; any other text is handed to ByteToFromText.
    ''' </summary>
    Public Shared Function GetAttributeByteArray(ByVal node As XmlNode, ByVal attribute As String) As Byte()
        Dim s As String = GetAttribute(node, attribute)
        If s = "" Then Return Nothing

        Return ByteToFromText(s)
    End Function
    ''' <summary>
    ''' True only for "1", "yes" or "true" in any letter case. Any other value is removed from the
    ''' node before False is returned. The value is not trimmed here, so " yes" is also removed.
    ''' </summary>
    Public Shared Function GetAttributeBoolean(ByVal node As XmlNode, ByVal attribute As String) As Boolean
        If node Is Nothing Then Return False
        If node.Attributes Is Nothing Then Return False
        Dim a As XmlAttribute = node.Attributes(attribute)
        If a Is Nothing Then Return False

        Select Case If(a.Value, "").ToLower

            Case "1", "yes", "true"
                Return True
            Case Else
                node.Attributes.Remove(a)
                Return False
        End Select


    End Function
    ''' <summary>
    ''' Tri-state reader: a missing or blank attribute gives Nothing instead of False, and nothing
    ''' is removed from the node.
    ''' </summary>
    Public Shared Function GetAttributeBooleanNull(ByVal node As XmlNode, ByVal attribute As String) As Boolean?
        Select Case GetAttribute(node, attribute).ToLower
            Case "1", "yes", "true"
                Return True

            Case ""
                Return Nothing

            Case Else
                Return False
        End Select

    End Function


    ''' <summary>
    ''' A missing or blank attribute gives 0; non-integer text throws from CInt.
    ''' </summary>
    Public Shared Function GetAttributeInteger(ByVal node As XmlNode, ByVal attribute As String) As Integer
        Dim s As String = GetAttribute(node, attribute)
        If s = "" Then Return 0
        Return CInt(s)
    End Function
    ''' <summary>
    ''' Same as GetAttributeInteger, except that missing or blank gives Nothing, so 0 stays distinct
    ''' from absent.
    ''' </summary>
    Public Shared Function GetAttributeIntegerNullable(ByVal node As XmlNode, ByVal attribute As String) As Integer?
        Dim s As String = GetAttribute(node, attribute)

        Dim i As Integer?
        If s = "" Then
            i = Nothing
        Else
            i = CInt(s)
        End If

        Return i
    End Function
    ''' <summary>
    ''' Returns 0 for a missing attribute. An empty or non-numeric value, such as "abc", is removed
    ''' from the node and also gives 0. "2.5" gives 2.5.
    ''' </summary>
    Public Shared Function GetAttributeDouble(ByVal node As XmlNode, ByVal attribute As String) As Double
        If node Is Nothing Then Return 0
        If node.Attributes Is Nothing Then Return 0
        Dim x As XmlAttribute = node.Attributes(attribute)
        If x Is Nothing Then Return 0

        Dim s As String = x.Value
        If String.IsNullOrEmpty(s) Then
            node.Attributes.Remove(x)
            Return 0
        End If

        If Not IsNumeric(s) Then
            node.Attributes.Remove(x)
            Return 0
        End If

        Return CDbl(s)
    End Function
End Class

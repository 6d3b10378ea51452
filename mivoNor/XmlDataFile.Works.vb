' Reads and writes two kinds of data between in-memory objects and XML. The first is the static
' Works catalogue, a three-level tree: each work holds options, and each option holds two separate
' lists of sub-options. The second is per-tree data: comments, attributes, locations and text
' offsets. Some of it is stored on XML nodes, and some in older pipe-delimited strings where "|"
' separates items, "#n=" tags a tree number and "~" separates fields. Saving the catalogue first
' detaches a node's existing children and passes them to CreateItem before the current collection
' is appended again. The shared StaticDataCleaned flag records when loading had to patch defective
' sub-option data.
Imports System.Xml
Imports System.Text

Partial Public Class XmlDataFile

  ''' <summary>
  ''' Is turned on if defective data is loaded and then cleaned.
  ''' </summary>
  Private Shared _StaticDataCleaned As Boolean

#Region "Works"

  ''' <summary>
  ''' Clears ref.Works and rebuilds it from every "Works" element in the document. Each child
  ''' element becomes a Work and each grandchild a WorkOption. Great-grandchildren named SUBOPTION1
  ''' or SUBOPTION2, in any letter case, go to the matching sub-option list. Any other element name
  ''' at that level is ignored.
  ''' </summary>
  Friend Shared Sub LoadWorks(ByVal doc As XmlDocument,
                                             ByVal ref As arbDBStatic)
    ref.Works.Clear()
    For Each parentNode As XmlNode In doc.GetElementsByTagName("Works")
      For Each node As XmlNode In parentNode.ChildNodes
        Dim itm As Work = LoadWork(node)
        GetID(itm, node)
        ref.Works.Add(itm)
        For Each childNode As XmlNode In node.ChildNodes
          Dim so As WorkOption = LoadWorkOption(childNode)
          GetID(so, childNode)
          ' An option with an empty or missing description is dropped, and all of its sub-options
          ' are dropped with it.
          If so.WorkOptionDescription > "" Then
            itm.Options.Add(so)
            For Each c As XmlNode In childNode.ChildNodes
              If c.Name.ToUpper = "SUBOPTION1".ToUpper AndAlso
                              GetAttribute(c, "Desc") > "" Then
                Dim ss As WorkSubOption = LoadWorkSubOption(c)
                GetID(ss, c)
                so.SubOptions1.Add(ss)
              ElseIf c.Name.ToUpper = "SUBOPTION2".ToUpper AndAlso
                             GetAttribute(c, "Desc") > "" Then
                Dim ss As WorkSubOption = LoadWorkSubOption(c)
                GetID(ss, c)
                ' Only second-list sub-options get an explicit index here; first-list entries keep
                ' whatever LoadWorkSubOption left.
                ss.SubOptionIndex = 2
                so.SubOptions2.Add(ss)
              End If
            Next
          End If
        Next
      Next
    Next
  End Sub
  ''' <summary>
  ''' Writes the catalogue back in collection order. At each level the node's current children are
  ''' detached into a list for CreateItem first. This means the node ends up holding only the items
  ''' appended in this pass.
  ''' </summary>
  Friend Shared Sub SaveWorks(ByVal doc As XmlDocument,
                                      ByVal ref As arbDBStatic)
    Dim treesList As New List(Of XmlNode)
    Dim parentNode As Xml.XmlNode = CreateGroup(doc, "Works", treesList)

    For Each itm As Work In ref.Works
      Dim node As XmlNode = CreateItem(treesList, itm, doc)
      SaveStaticKey(itm, ref.Works)
      SaveWork(node, itm)
      parentNode.AppendChild(node)

      ' Must run after the work node exists but before options are appended, or the options just
      ' written would be detached again.
      Dim soList As List(Of XmlNode) = CatalogChildren(node)
      For Each so As WorkOption In itm.Options
        Dim soNode As XmlNode = CreateItem(soList, so, doc)
        SaveWorkOption(soNode, so)
        node.AppendChild(soNode)

        Dim ssList As List(Of XmlNode) = CatalogChildren(soNode)
        For Each ss As WorkSubOption In so.SubOptions1
          ' Stamps each sub-option with the number of the list it was saved from, 1 or 2.
          ss.SubOptionID = 1
          Dim sNode As XmlNode = CreateItem(ssList, ss, doc)
          SaveWorkSubOption(sNode, ss)
          soNode.AppendChild(sNode)
        Next
        For Each ss As WorkSubOption In so.SubOptions2
          ss.SubOptionID = 2
          Dim sNode As XmlNode = CreateItem(ssList, ss, doc)
          SaveWorkSubOption(sNode, ss)
          soNode.AppendChild(sNode)
        Next
      Next
    Next
  End Sub
  ''' <summary>
  ''' Removes every child from node and returns them in their original order, leaving node with zero
  ''' children. The loop always takes index 0 because the child collection is live and shrinks on
  ''' each removal.
  ''' </summary>
  Private Shared Function CatalogChildren(node As XmlNode) As List(Of XmlNode)
    Dim lst As New List(Of XmlNode)

    Dim nullUpperLevel As XmlNode
    Do While node.ChildNodes.Count <> 0
      nullUpperLevel = node.ChildNodes(0)
      lst.Add(nullUpperLevel)
      node.RemoveChild(nullUpperLevel)
    Loop
    Return lst
  End Function

  '============================================================
  Private Shared Function LoadWork( _
                             ByVal sOption As XmlNode) As Work


    Dim itm As New Work
    GetID(itm, sOption)

    ' ID and Key are read directly from attributes after GetID. The name of the key attribute
    ' comes from the item's XMLKey.
    itm.ID = GetAttributeInteger(sOption, "ID")
    itm.Key = GetAttribute(sOption, itm.XMLKey)

    itm.WorkDescription = GetAttribute(sOption, "Desc")
    itm.WorkShortName = GetAttribute(sOption, "Short")
    itm.WorkInput = GetAttribute(sOption, "XLDesc")
    Return itm
  End Function

  Private Shared Sub SaveWork(ByVal node As XmlNode, _
                                                ByVal item As Work)
    ' Uses the same attribute names that LoadWork reads, so these five fields survive a save and
    ' reload.
    SetAttribute(node, "ID", item.ID)
    SetAttribute(node, item.XMLKey, item.Key)
    SetAttribute(node, "Desc", item.WorkDescription)
    SetAttribute(node, "Short", item.WorkShortName)
    SetAttribute(node, "XLDesc", item.WorkInput)
  End Sub

  Private Shared Function LoadWorkOption(ByVal node As XmlNode) As WorkOption

    Dim so As New WorkOption
    GetID(so, node)

    so.WorkOptionDescription = GetAttribute(node, "Desc")
    so.WorkOptionShortName = GetAttribute(node, "Short")
    so.WorkOptionInput = GetAttribute(node, "XLDesc")
    ' NFA is stored as a Boolean attribute and written back by SaveWorkOption.
    so.NoFurtherAction = GetAttributeBoolean(node, "NFA")
    Return so
  End Function
  Private Shared Sub SaveWorkOption(ByVal node As XmlNode, _
                                                     ByVal so As WorkOption)
    SetAttribute(node, "ID", so.ID)
    SetAttribute(node, "Desc", so.WorkOptionDescription)
    SetAttribute(node, "Short", so.WorkOptionShortName)
    SetAttribute(node, "XLDesc", so.WorkOptionInput)
    SetAttribute(node, "NFA", so.NoFurtherAction)
  End Sub

  ''' <summary>
  ''' Set to True by LoadWorkSubOption whenever it substitutes a value. Nothing in this file sets it
  ''' back to False.
  ''' </summary>
  Public Shared Property StaticDataCleaned As Boolean
    Get
      Return _StaticDataCleaned
    End Get
    Set(value As Boolean)
      _StaticDataCleaned = value
    End Set
  End Property
  ''' <summary>
  ''' Builds a sub-option and repairs a missing description. A description of "." or empty falls
  ''' back to Short, then to XLDesc, and each substitution raises StaticDataCleaned. For example,
  ''' Desc=".", Short="" and XLDesc="Crown lift" gives "" after the first step and "Crown lift"
  ''' after the second. LoadWorks lets "." through, because it only rejects empty Desc.
  ''' </summary>
  Private Shared Function LoadWorkSubOption(ByVal sOption As XmlNode) As WorkSubOption


    Dim so As New WorkSubOption
    GetID(so, sOption)

    If so.ID = 0 And so.Key = "" Then
      so.Key = so.WorkSubOptionDescription
    End If

    so.WorkSubOptionDescription = GetAttribute(sOption, "Desc")
    so.WorkSubOptionShortName = GetAttribute(sOption, "Short")
    so.WorkSubOptionInput = GetAttribute(sOption, "XLDesc")
    If so.WorkSubOptionDescription = "." Or so.WorkSubOptionDescription = "" Then
      so.WorkSubOptionDescription = so.WorkSubOptionShortName
      StaticDataCleaned = True
    End If
    If so.WorkSubOptionDescription = "." Or so.WorkSubOptionDescription = "" Then
      so.WorkSubOptionDescription = so.WorkSubOptionInput
      StaticDataCleaned = True
    End If

    ' An item with no ID and no key takes its final description as its key, which also counts as a
    ' cleaning.
    If so.ID = 0 And so.Key = "" Then
      so.Key = so.WorkSubOptionDescription
      StaticDataCleaned = True
    End If


    Return so
  End Function
  ''' <summary>
  ''' Writes ID, Desc, Short and XLDesc only; no key or index attribute is written.
  ''' </summary>
  Private Shared Sub SaveWorkSubOption(ByVal sOption As XmlNode, _
                                                     ByVal so As WorkSubOption)
    SetAttribute(sOption, "ID", so.ID)
    SetAttribute(sOption, "Desc", so.WorkSubOptionDescription)
    SetAttribute(sOption, "Short", so.WorkSubOptionShortName)
    SetAttribute(sOption, "XLDesc", so.WorkSubOptionInput)
  End Sub
#End Region

#Region "Delete"
  ''' <summary>
  ''' Exits silently if the tree, its node, its current survey link or the survey is missing.
  ''' Otherwise it removes the tree from survey.Trees and then detaches its XML node from its
  ''' parent, if the node has one.
  ''' </summary>
  Public Shared Sub Delete(ByVal tree As Tree)
    If tree Is Nothing Then Exit Sub
    If tree.xmlNode Is Nothing Then Exit Sub
    If tree.CurrentTreeSurvey Is Nothing Then Exit Sub
    Dim survey As Survey = tree.CurrentTreeSurvey.Survey
    If survey Is Nothing Then Exit Sub
    Dim node As XmlNode = tree.xmlNode
    If survey.Trees.Contains(tree) Then survey.Trees.Remove(tree)
    If node Is Nothing Then Exit Sub
    If node.ParentNode Is Nothing Then Exit Sub
    node.ParentNode.RemoveChild(node)


  End Sub
#End Region
#Region "Comments"
  ''' <summary>
  ''' Parses the legacy comment string and keeps the raw text in items.SavedXMLData. Each non-empty
  ''' segment becomes a comment on treeSurvey.Comments. "#3=Split" gives a TreeNo from
  ''' GetTreeNo(prefix, "#3") and the text "Split". The split happens at the first "=", so the text
  ''' may itself contain "=". A segment without "=" becomes the whole comment text, whether it is
  ''' numeric or not.
  ''' </summary>
  Private Shared Sub LoadComments(treeSurvey As TreeSurvey, items As TreeComment.Collection, xmlData As String)
    items.SavedXMLData = xmlData
    For Each s As String In Split(xmlData, "|")
      If Not String.IsNullOrEmpty(s) Then
        Dim comment As New TreeComment(treeSurvey)
        If InStr(s, "=") > 0 Then
          comment.TreeNo = GetTreeNo(treeSurvey.Tree.TreeNoPrefix, Left(s, InStr(s, "=") - 1))
          comment.Comment = Mid(s, InStr(s, "=") + 1)
        ElseIf IsNumeric(s) Then
          comment.Comment = s
        Else
          comment.Comment = s
        End If
        treeSurvey.Comments.Add(comment)
      End If
    Next
  End Sub
  ''' <summary>
  ''' Inverse of LoadComments. Comments with empty text are skipped, and a "#n=" prefix is added
  ''' only when TreeNo &gt; 0. For example, (3,"Split") and (0,"Ivy") give "#3=Split|Ivy". The
  ''' separator is left off only after the collection's last item.
  ''' </summary>
  Private Shared Function SaveComments(items As TreeComment.Collection) As String
    Dim sb As New StringBuilder
    For Each itm As TreeComment In items
      If Not String.IsNullOrEmpty(itm.Comment) Then
        If itm.TreeNo > 0 Then
          sb.Append("#" & itm.TreeNo & "=")
        End If
        sb.Append(itm.Comment)
        If Not itm Is items.Item(items.Count - 1) Then sb.Append("|")
      End If
    Next
    Return sb.ToString()
  End Function
  Private Shared Sub LoadComment(ByVal ref As arbDBStatic, _
                                        ByVal treeCommentNode As XmlNode, _
                                        ByVal treeComment As TreeComment,
                                        ByVal errors As List(Of String))
    treeComment.xmlNode = treeCommentNode
    treeComment.TreeNo = GetAttributeInteger(treeCommentNode, XML_TREE_NO)
    treeComment.Comment = GetAttribute(treeCommentNode, XML_TREE_COMMENTS)
    ' The type is looked up against both the file's comment types and the built-in static list,
    ' and problems are reported into errors.
    treeComment.CommentType = GetAttribute(treeCommentNode, "Type", ref.CommentTypes, aEStatic.ArbStaticData.CommentTypes, errors, False)
    Dim area As String = GetAttribute(treeCommentNode, "Area")
    ' A missing Area means General. Any other value must be an exact enum name, because Enum.Parse
    ' throws on unknown names.
    If area = "" Then
      treeComment.Area = Comment.CommentAreas.General
    Else
      treeComment.Area = CType([Enum].Parse(GetType(Comment.CommentAreas), area), Comment.CommentAreas)
    End If
    treeComment.TreeCommentGUID = GetAttributeGuid(treeCommentNode, "GUID")


  End Sub

  ''' <summary>
  ''' Updates each comment's existing node in place. A new "Comment" element is created and appended
  ''' under the survey node only for comments that have no node yet. A null or zero TreeNo is
  ''' written as an empty attribute.
  ''' </summary>
  Private Shared Sub SaveComments(ByVal treeSurveyNode As XmlNode,
                                  items As TreeComment.Collection)
    For Each itm As TreeComment In items
      If itm Is Nothing Then Continue For
      If itm.xmlNode Is Nothing Then
        itm.xmlNode = treeSurveyNode.OwnerDocument.CreateNode(XmlNodeType.Element, "Comment", "")
        treeSurveyNode.AppendChild(itm.xmlNode)
      End If
      Dim tCNode As XmlNode = itm.xmlNode
      If Not itm.TreeNo.HasValue OrElse itm.TreeNo.Value = 0 Then
        SetAttribute(tCNode, XML_TREE_NO, "")
      Else

        SetAttribute(tCNode, XML_TREE_NO, itm.TreeNo)
      End If
      SetAttribute(tCNode, XML_TREE_COMMENTS, itm.Comment)
      SetAttribute(tCNode, "Type", itm.CommentType)
      ' Area is written as the enum name, which is the form LoadComment parses.
      SetAttribute(tCNode, "Area", itm.Area.ToString)
      SetAttribute(tCNode, "GUID", itm.TreeCommentGUID)
    Next
  End Sub
#End Region
#Region "Attributes"
  ''' <summary>
  ''' Throws if the tree or its node is missing. Only child elements named exactly "Attribute" are
  ''' read. An attribute whose lookup yields Nothing is discarded, and the others are added to
  ''' tree.TreeAttributes.
  ''' </summary>
  Private Shared Sub LoadAttributes(ByVal ref As arbDBStatic,
                                              ByVal tree As Tree,
                                              ByVal items As TreeAttribute.Collection,
                                              ByVal errors As List(Of String))
    If tree Is Nothing Then Throw New ArgumentNullException("tree")
    Dim node As XmlNode = tree.xmlNode
    If node Is Nothing Then Throw New ArgumentNullException("node")
    For Each subNode As XmlNode In node.ChildNodes
      If subNode.Name = "Attribute" Then
        Dim itm As New TreeAttribute(tree)
        itm.Attribute = GetAttribute(subNode, "Attribute", ref.Attributes, aEStatic.ArbStaticData.Attributes, errors, False)
        itm.xmlNode = subNode
        If itm.Attribute IsNot Nothing Then tree.TreeAttributes.Add(itm)
      End If
    Next
  End Sub

  Public Shared Sub SaveAttributes(ByVal tree As Tree)
    If tree Is Nothing Then Throw New ArgumentNullException("tree")
    Dim node As XmlNode = tree.xmlNode
    If node Is Nothing Then Throw New ArgumentNullException("node")

    For Each itm As TreeAttribute In tree.TreeAttributes
      ' New attributes get a node under the tree's node before the value is written to it.
      If itm.xmlNode Is Nothing Then CreateXMLNode(itm, node)
      SetAttribute(itm.xmlNode, "Attribute", itm.Attribute)
    Next
  End Sub
#End Region
#Region "Locations"
  ''' <summary>
  ''' Reads one location node into itm. Numeric fields are nullable, E and N map to LocationX and
  ''' LocationY, and Lat, Lon and Alt are WGS84. Returns False without adding if the tree already
  ''' holds a duplicate, and True after adding otherwise.
  ''' </summary>
  Private Shared Function LoadTreeLocation(ByVal ref As arbDBStatic,
                                       ByVal node As XmlNode,
                                           currentTree As Tree,
                                           itm As TreeLocation,
                                           errors As List(Of String)) As Boolean
    itm.xmlNode = node

    LoadIDs(node, itm.ID, Nothing, itm.TreeLocationGUID)

    itm.TreeNo = GetAttributeDoubleNullable(node, "TreeNo")
    itm.LocationX = GetAttributeDoubleNullable(node, "E")
    itm.LocationY = GetAttributeDoubleNullable(node, "N")
    itm.Distance = GetAttributeDoubleNullable(node, "Dis")
    itm.Direction = GetAttribute(node, "Dir")
    itm.DirectionFrom = GetAttribute(node, "DirFrm")
    itm.IsEstimated = GetAttributeBoolean(node, "Est")
    itm.LocationReferences = GetAttribute(node, "LocRefs")
    itm.GPSOffset = GetAttributeDoubleNullable(node, "GPSOffset")

    itm.GPSOffsetDirection = GetAttribute(node, "GPSOffsetDir")
    itm.LatitudeWGS84 = GetAttributeDoubleNullable(node, "Lat")
    itm.LongitudeWGS84 = GetAttributeDoubleNullable(node, "Lon")
    itm.AltitudeWGS84 = GetAttributeDoubleNullable(node, "Alt")

    If currentTree.Locations.IsDuplicate(itm) Then
      Return False
    Else
      currentTree.Locations.Add(itm)
    End If
    Return True
  End Function

  Private Shared Sub SaveTreeLocation(ByVal node As XmlNode,
                                      ByVal itm As TreeLocation)
    ' Writes the same attribute names that LoadTreeLocation reads.
    SaveIDs(node, itm.ID, Nothing, itm.TreeLocationGUID)

    SetAttribute(node, "TreeNo", itm.TreeNo)
    SetAttribute(node, "E", itm.LocationX)
    SetAttribute(node, "N", itm.LocationY)
    SetAttribute(node, "Dis", itm.Distance)
    SetAttribute(node, "Dir", itm.Direction)
    SetAttribute(node, "DirFrm", itm.DirectionFrom)
    SetAttribute(node, "Est", itm.IsEstimated)
    SetAttribute(node, "LocRefs", itm.LocationReferences)
    SetAttribute(node, "GPSOffset", itm.GPSOffset)


    SetAttribute(node, "GPSOffsetDir", itm.GPSOffsetDirection)
    SetAttribute(node, "Lat", itm.LatitudeWGS84)
    SetAttribute(node, "Lon", itm.LongitudeWGS84)
    SetAttribute(node, "Alt", itm.AltitudeWGS84)
  End Sub
#End Region
#Region "Old Locations"
  ''' <summary>
  ''' Parses the legacy format "#n=dist~dir~dirFrom~x~y~est~refs~gpsOffset", where fields are
  ''' positional and missing trailing fields keep their defaults. For example,
  ''' "#2=4.5~N~Trunk~10~20~#~" gives Distance 4.5, Direction "N", X 10, Y 20 and IsEstimated True.
  ''' Returns False if any duplicate was skipped.
  ''' </summary>
  Private Shared Function LoadTreeLocations(ByVal tree As Tree, items As TreeLocation.Collection, xmlData As String) As Boolean
    Dim i As Boolean = True
    For Each s As String In Split(xmlData, "|")
      If s > "" Then
        Dim dataItem As New TreeLocation(tree)
        If InStr(s, "=") > 0 Then
          dataItem.TreeNo = GetTreeNo(tree.TreeNoPrefix, Left(s, InStr(s, "=") - 1))
        End If
        ' When there is no "=", InStr returns 0, so Mid starts at 1 and the whole segment is used
        ' as fields.
        Dim parts() As String = Split(Mid(s, InStr(s, "=") + 1), "~")
        If IsNumeric(parts(0)) Then
          dataItem.Distance = CDbl(parts(0))
        End If
        If parts.GetUpperBound(0) > 0 Then
          dataItem.Direction = parts(1)
        End If
        If parts.GetUpperBound(0) > 1 Then
          dataItem.DirectionFrom = parts(2)
        End If
        If parts.GetUpperBound(0) > 2 Then
          If parts(3) > "" AndAlso Not Double.IsNaN(parts(3)) Then
            dataItem.LocationX = CDbl(parts(3))
          End If
        End If
        If parts.GetUpperBound(0) > 3 Then
          If parts(4) > "" AndAlso Not Double.IsNaN(parts(4)) Then
            dataItem.LocationY = CDbl(parts(4))
          End If
        End If
        If parts.GetUpperBound(0) > 4 AndAlso parts(5) = "#" Then
          dataItem.IsEstimated = True
        End If
        If parts.GetUpperBound(0) > 5 Then
          dataItem.LocationReferences = parts(6)
        End If

        If parts.GetUpperBound(0) > 6 AndAlso parts(7) > "" Then
          dataItem.GPSOffset = CDbl(parts(7))
        End If

        If Not items.IsDuplicate(dataItem) Then
          items.Add(dataItem)
        Else
          i = False ' Duplicate Found ignored.
        End If
      End If
    Next
    Return i
  End Function
  ''' <summary>
  ''' Always writes eight "~"-separated fields so positions line up with LoadTreeLocations. Tildes
  ''' are stripped from DirectionFrom so its text cannot shift later fields.
  ''' </summary>
  Private Shared Function SaveLocations(items As TreeLocation.Collection) As String
    Dim sb As New StringBuilder()
    For Each itm As TreeLocation In items
      If itm.TreeNo > 0 Then
        sb.Append("#" & itm.TreeNo & "=")
      End If
      sb.Append(itm.Distance & "~" & itm.Direction & "~" & _
                itm.DirectionFrom.Replace("~", "") & "~" & _
                itm.LocationX & "~" & itm.LocationY)
      If itm.IsEstimated Then
        sb.Append("~#")
      Else
        sb.Append("~")
      End If
      If itm.LocationReferences > "" Then
        sb.Append("~" & itm.LocationReferences)
      Else
        sb.Append("~")
      End If
      If itm.GPSOffset IsNot Nothing Then
        sb.Append("~" & itm.GPSOffset.Value.ToString)
      Else
        sb.Append("~")
      End If


      If Not itm Is items.Item(items.Count - 1) Then sb.Append("|")
    Next
    Return sb.ToString
  End Function
  ''' <summary>
  ''' Parses "#n=x~y" segments into tree.Locations.TextOffsets. The tree number is declared outside
  ''' the loop, so a segment without "=" reuses the previous number, or 0 for the first segment.
  ''' Only two-part segments are read, and (0,0) is not stored. Conversion failures and
  ''' duplicate-key errors from Add are swallowed.
  ''' </summary>
  Private Shared Sub LoadOffsets(ByVal tree As Tree, ByVal xmlData As String)
    Dim itm As Integer
    For Each s As String In Split(xmlData, "|")
      If InStr(s, "=") > 0 Then
        itm = GetTreeNo(tree.TreeNoPrefix, Left(s, InStr(s, "=") - 1))
      End If
      Dim parts() As String = Split(Mid(s, InStr(s, "=") + 1), "~")
      If parts.Length = 2 Then
        Try
          Dim x As Double = CDbl(parts(0))
          Dim y As Double = CDbl(parts(1))
          If x <> 0 Or y <> 0 Then
            tree.Locations.TextOffsets.Add(itm, New System.Windows.Point(x, y))
          End If
        Catch ex As Exception

        End Try
      End If
    Next
  End Sub

  ''' <summary>
  ''' Writes each offset as "x~y", prefixed with "#key=" only for keys &gt; 0. The separator is left
  ''' off after the entry whose key equals the last key in the dictionary's enumeration order.
  ''' </summary>
  Private Shared Function SaveOffsets(ByVal items As Dictionary(Of Double, System.Windows.Point)) As String
    Dim sb As New StringBuilder()
    For Each itm As KeyValuePair(Of Double, System.Windows.Point) In items
      If itm.Key > 0 Then
        sb.Append("#" & itm.Key & "=")
      End If
      sb.Append(itm.Value.X & "~" & itm.Value.Y)
      If itm.Key <> items.Keys(items.Count - 1) Then sb.Append("|")
    Next
    Return sb.ToString
  End Function
#End Region

End Class

' Builds a survey's trees and custom lists from the survey's XmlDocument. LoadTrees walks every
' Tree element and hands each one to LoadTree, then sorts the collection and reads the custom
' comments, target areas, recommendations and road names into the survey's lists. LoadTree reads
' the tree's identity and number first and returns early without a survey; otherwise it fills the
' descriptive fields, locations, rooting limits, tree surveys, works, TPO applications and photos
' in that order. Lookups are resolved against the arbDBStatic reference lists, and lookup problems
' are appended to the caller's errors list.
Imports System.Xml

Imports mivoNor.CustomExtensions

Partial Public Class XmlDataFile

    ''' <summary>
    ''' Element names: Tree elements are the records LoadTrees walks, and Photo elements are
    ''' children of a tree.
    ''' </summary>
    Private Const XML_NODE_TREE As String = "Tree"
    Private Const XML_NODE_PHOTO As String = "Photo"

    ''' <summary>
    ''' Attribute names read from each Tree element; these short strings must match the file on disk
    ''' exactly.
    ''' </summary>
    Private Const XML_TREE_NO As String = "No"

    Private Const XML_TREE_SUB As String = "Sub"
    Private Const XML_TREE_TAG As String = "Tag"
    Private Const XML_TREE_TARGET As String = "Tgt"
    Private Const XML_TREE_SPECIES As String = "Species"
    Private Const XML_TREE_HEIGHT As String = "Height"
    Private Const XML_TREE_TRUNK As String = "Trunk"
    Private Const XML_TREE_GROUP_RPA As String = "GRPA"
    Private Const XML_TREE_RECOMMENDATIONS As String = "Rec"
    Private Const XML_TREE_PLOTTED As String = "Plt"
    Private Const XML_TREE_OFFSITE As String = "Ofs"
    Private Const XML_TREE_JUSTIFIABLE_REMOVAL As String = "JR"
    Private Const XML_TREE_KEY_ARB_FERATURE As String = "KAF"
    Private Const XML_TREE_LOCATION As String = "Loc"
    Private Const XML_TREE_OFFSET As String = "Off"
    Private Const XML_TREE_PCDINRPA As String = "PCD"
    Private Const XML_TREE_UNCONFIRMED As String = "Unc"
    Private Const XML_TREE_RESTRICTED_ROOTING_1 As String = "RR1"
    Private Const XML_TREE_RESTRICTED_ROOTING_2 As String = "RR2"
    Private Const XML_TREE_RESTRICTED_ROOTING_3 As String = "RR3"
    ''' <summary>
    ''' Container elements whose child nodes hold the survey-wide custom lists.
    ''' </summary>
    Private Const XML_TAG_COMMENT As String = "CustomComments"
    Private Const XML_TAG_TARGETAREA As String = "CustomTargetAreas"
    Private Const XML_TAG_RECOMMENDATION As String = "CustomRecommendations"


    ''' <summary>
    ''' Returns Nothing when the survey has no XML document. Otherwise it returns a sorted
    ''' collection that holds every tree LoadTree produced, and it fills the survey's custom lists
    ''' as a side effect.
    ''' </summary>
    Public Shared Function LoadTrees(ref As arbDBStatic, survey As Survey, errors As List(Of String)) As Tree.Collection
        Dim SW As ACStopWatch

#If DEBUG Then
        Debug.Print(Now.ToString("HH:mm:ss") & vbTab & "ArbX.LoadTrees.Start")
#End If

        Dim xmlSv As XmlDocument = survey.XMLDoc

        If xmlSv Is Nothing Then Return Nothing

        Dim trees As New Tree.Collection()

        ' The stopwatch covers only the per-tree loop.
        SW = New ACStopWatch("Loading tree ")

        Dim dirty As Boolean

        For Each node As XmlNode In xmlSv.GetElementsByTagName(XML_NODE_TREE)
            Dim loadedTree As Tree = LoadTree(ref, survey, trees, node, errors)
            ' Only the first tree whose current survey has a parseable stamp sets SurveyDate;
            ' after that SurveyDate is no longer Nothing and the check is skipped.
            If survey.SurveyDate Is Nothing AndAlso Not loadedTree Is Nothing AndAlso loadedTree.CurrentTreeSurvey.TimeStamp > "" Then
                Try
                    ' The stamp is read as DDMMYY: characters 0-1 give the day, 2-3 the month and
                    ' 4-5 a two-digit year that gets the prefix "20". A short or non-numeric stamp
                    ' throws and is swallowed, so SurveyDate stays Nothing and the next tree is
                    ' tried.
                    Dim y = CInt("20" & loadedTree.CurrentTreeSurvey.TimeStamp.Substring(4, 2))
                    Dim m = CInt(loadedTree.CurrentTreeSurvey.TimeStamp.Substring(2, 2))
                    Dim d = CInt(loadedTree.CurrentTreeSurvey.TimeStamp.Substring(0, 2))
                    survey.SurveyDate = DateSerial(y, m, d)
                Catch ex As Exception
                End Try
            End If
            If loadedTree.IsDirty Then dirty = True
        Next

        SW.Finish()

        ' Sorting happens once, after all trees are in, so the collection's order does not depend
        ' on element order in the file.
        trees.Sort()

        trees.CollectionLoaded = Now

        ' Invoking an empty delegate on the WPF dispatcher only waits for the UI thread to run it;
        ' it changes no data.
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                             End Sub)
        For Each n As XmlNode In xmlSv.GetElementsByTagName(XML_TAG_COMMENT)
            For Each n2 As XmlNode In n.ChildNodes
                ' Children whose Comment attribute is empty are skipped.
                If GetAttribute(n2, "Comment") > "" Then
                    Dim cmt As New SurveyComment With {.xmlNode = n2, .Comment = GetAttribute(n2, "Comment")}
                    Dim areaEn As Comment.CommentAreas
                    ' The area name is matched case-insensitively; if it does not match, Area
                    ' keeps its default value.
                    If [Enum].TryParse(GetAttribute(n2, "Area"), True, areaEn) Then
                        cmt.Area = areaEn
                    End If

                    survey.CustomComments.Add(cmt)
                End If
            Next
        Next
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                             End Sub)
        For Each n As XmlNode In xmlSv.GetElementsByTagName(XML_TAG_TARGETAREA)
            For Each n2 As XmlNode In n.ChildNodes
                If GetAttribute(n2, "TargetArea") > "" Then
                    Dim cmt As New TargetAreaComment With {.xmlNode = n2, .Comment = GetAttribute(n2, "TargetArea")}

                    survey.TargetAreas.Add(cmt)
                End If
            Next
        Next
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                             End Sub)
        For Each n As XmlNode In xmlSv.GetElementsByTagName(XML_TAG_RECOMMENDATION)
            For Each n2 As XmlNode In n.ChildNodes
                If GetAttribute(n2, "Recommendation") > "" Then
                    survey.CustomRecommendations.Add(GetAttribute(n2, "Recommendation"))
                End If
            Next
        Next
        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                             End Sub)
        ' Road names come from children of Road elements and feed CustomLocations.
        For Each n As XmlNode In xmlSv.GetElementsByTagName("Road")
            For Each n2 As XmlNode In n.ChildNodes
                If GetAttribute(n2, "Road") > "" Then
                    survey.CustomLocations.Add(GetAttribute(n2, "Road"))
                End If
            Next
        Next

#If DEBUG Then
        Debug.Print(Now.ToString("HH:mm:ss") & vbTab & "ArbX.LoadTrees.End")
#End If

        Return trees
    End Function

    ''' <summary>
    ''' Builds one Tree from its XML element and adds it to trees. Tree surveys are resolved against
    ''' the surveys of currentSurvey's site, and any node that fails to load marks the survey dirty.
    ''' </summary>
    Private Shared Function LoadTree(ref As arbDBStatic, currentSurvey As Survey, trees As Tree.Collection, treeNode As XmlNode, errors As List(Of String)) As Tree
        ' IsLoading stays True while properties are assigned and is cleared only after the tree is
        ' in the collection.
        Dim _tree = New Tree With {.IsLoading = True}

        _tree.xmlNode = treeNode

        ' Get tree ID 
        LoadIDs(treeNode, _tree.ID, _tree.TS, _tree.TreeGUID)
        ' ID is then taken from the ID attribute, replacing the value LoadIDs set.
        _tree.ID = GetAttributeInteger(treeNode, "ID")

        Dim treeNoS = GetAttribute(treeNode, XML_TREE_NO)
        ' A leading non-digit is stored as the prefix. For example, "A12-3" gives prefix "A",
        ' TreeNo 12 and TreeNo2 3.
        If treeNoS.Length > 0 AndAlso Not IsNumeric(treeNoS.Substring(0, 1)) Then
            _tree.TreeNoPrefix = treeNoS.Substring(0, 1)
            treeNoS = treeNoS.Substring(1)
        End If
        If InStr(treeNoS, "-") > 0 Then
            If Mid(treeNoS, InStr(treeNoS, "-") + 1) > "" Then _tree.TreeNo2 = CInt(Mid(treeNoS, InStr(treeNoS, "-") + 1))
            If Left(treeNoS, InStr(treeNoS, "-") - 1) > "" Then _tree.TreeNo = CInt(Left(treeNoS, InStr(treeNoS, "-") - 1))
        Else
            If treeNoS > "" Then
                Dim newVal As String = ""
                For Each c As Char In treeNoS
                    ' Without a dash, everything except digits and dots is dropped, so "12b.5"
                    ' becomes 12.5 and TreeNo2 is reset to 0.
                    If IsNumeric(c) Or c = "." Then newVal &= c
                Next
                ' If the digits and dots that remain do not form a number, TreeNo is left unset.
                Dim parsedNo As Double
                If Double.TryParse(newVal, parsedNo) Then _tree.TreeNo = parsedNo
            End If
            _tree.TreeNo2 = 0
        End If

        _tree.GroupGUID = GetAttributeGuid(treeNode, "GroupGUID")
        _tree.IsSynchronised = Not GetAttributeBoolean(treeNode, "SynchError")

        ' Without a survey only the identity, number, group and sync flag are loaded, and the tree
        ' is not added to trees.
        If currentSurvey Is Nothing Then Return _tree

        _tree.Initialise()

        ' The description input starts from the survey type's definition and is then filled from
        ' the DescriptionInput data on this element.
        _tree.TreeDataInput = currentSurvey.SurveyType.DescriptionDefinition.Initialise
        _tree.TreeDataInput.LoadFromNode(treeNode, "DescriptionInput")

        ' Typed lookups receive both the reference list and the static data list. Ownership is the
        ' only lookup here that passes False as the last argument.
        _tree.TreeSubType = GetAttribute(Of TreeSubType)(treeNode, XML_TREE_SUB, ref.TreeSubTypes, aEStatic.ArbStaticData.TreeSubTypes, errors, True)


        _tree.TreeReference = GetAttribute(treeNode, "TreeReference")

        _tree.TPO = GetAttribute(treeNode, "TPO")

        _tree.TPODate = GetAttributeDateNullable(treeNode, "TPODate")

        _tree.TagNo = GetAttribute(treeNode, XML_TREE_TAG)


        _tree.RiskRating = GetAttribute(Of RiskRating)(treeNode, "RiskRating", ref.RiskRatings, aEStatic.ArbStaticData.RiskRatings, errors, True)

        _tree.Target = GetAttribute(treeNode, XML_TREE_TARGET)

        _tree.TreeRiskZone = GetAttribute(Of TreeRiskZone)(treeNode, TreeRiskZone.XML_PREFIX, ref.TreeRiskZones, aEStatic.ArbStaticData.TreeRiskZones, errors, True)


        ' A true Removed attribute or a TreeStatus of 2 both select status item 2. Any other value
        ' leaves TreeStatus as it was after Initialise.
        If GetAttributeBoolean(treeNode, "Removed") Then
            _tree.TreeStatus = ref.TreeStatuses.ItemByID(2)
        ElseIf GetAttributeInteger(treeNode, "TreeStatus") = 2 Then
            _tree.TreeStatus = ref.TreeStatuses.ItemByID(2)
        End If


        _tree.TreePlantedDate = GetAttributeDateNullable(treeNode, "PLANTED")
        _tree.TreeRemovedDate = GetAttributeDateNullable(treeNode, "REMOVED")

        Dim i As Integer

        _tree.Location = GetAttribute(treeNode, "Road")
        _tree.Ownership = GetAttribute(Of Ownership)(treeNode, "Ownership", ref.Ownerships, aEStatic.ArbStaticData.Ownerships, errors, False)
        _tree.IsToPlot = GetAttributeBoolean(treeNode, XML_TREE_PLOTTED)

        _tree.IsOffsite = GetAttributeBoolean(treeNode, XML_TREE_OFFSITE)
        _tree.JustifiableRemoval = GetAttributeBoolean(treeNode, XML_TREE_JUSTIFIABLE_REMOVAL)
        _tree.KeyArbFeature = GetAttributeBoolean(treeNode, XML_TREE_KEY_ARB_FERATURE)

        _tree.Recommendations = GetAttribute(treeNode, XML_TREE_RECOMMENDATIONS)

        _tree.PCDinRPA = GetAttributeBoolean(treeNode, XML_TREE_PCDINRPA)
        ' Only the exact text "1" counts as unconfirmed.
        _tree.UnConfirmed = (GetAttribute(treeNode, XML_TREE_UNCONFIRMED) = "1")
        _tree.GroupRPADistance = GetAttributeDoubleNullable(treeNode, XML_TREE_GROUP_RPA)
        LoadSpecies(ref, _tree, _tree.Species, GetAttribute(treeNode, XML_TREE_SPECIES), errors)
        LoadAttributes(ref, _tree, _tree.TreeAttributes, errors)

        ' Location child elements are the first source. A location that fails to load marks the
        ' survey dirty so the data gets saved again.
        For Each n As XmlNode In treeNode.SelectNodes("Location")

            Dim location As New TreeLocation(_tree)
            If Not LoadTreeLocation(ref, n, _tree, location, errors) Then
                currentSurvey.IsDirty = True
            End If

        Next

        ' The Loc attribute is used only when no Location child produced an entry.
        If _tree.Locations.Count = 0 Then
            If Not LoadTreeLocations(_tree, _tree.Locations, GetAttribute(treeNode, XML_TREE_LOCATION)) Then
                currentSurvey.IsDirty = True
            End If
        End If
        _tree.What3Words = GetAttribute(treeNode, "W3W")

        LoadOffsets(_tree, GetAttribute(treeNode, XML_TREE_OFFSET))
        Dim restrictedRooting As String
        Dim Split() As String
        restrictedRooting = GetAttribute(treeNode, XML_TREE_RESTRICTED_ROOTING_1)
        If Not String.IsNullOrEmpty(restrictedRooting) Then
            _tree.IsRestrictedRooting = True
            ' Each RR attribute holds up to three "/"-separated parts. "N/2.5/Wall" sets Direction
            ' "N", Distance "2.5" and Obstacle "Wall", "N" alone sets only Direction, and parts
            ' after the third are ignored. Any non-empty RR1, RR2 or RR3 sets IsRestrictedRooting.
            Split = restrictedRooting.Split(New String() {"/"}, StringSplitOptions.None)
            i = Split.GetUpperBound(0)
            If i >= 0 Then
                _tree.RestrictedRooting1.Direction = Split(0)
                If i >= 1 Then
                    _tree.RestrictedRooting1.Distance = Split(1)
                    If i >= 2 Then
                        _tree.RestrictedRooting1.Obstacle = Split(2)
                    End If
                End If
            End If
        End If

        restrictedRooting = GetAttribute(treeNode, XML_TREE_RESTRICTED_ROOTING_2)
        If restrictedRooting > "" Then
            _tree.IsRestrictedRooting = True
            Split = restrictedRooting.Split(New String() {"/"}, StringSplitOptions.None)
            i = Split.GetUpperBound(0)
            If i >= 0 Then
                _tree.RestrictedRooting2.Direction = Split(0)
                If i >= 1 Then
                    _tree.RestrictedRooting2.Distance = Split(1)
                    If i >= 2 Then
                        _tree.RestrictedRooting2.Obstacle = Split(2)
                    End If
                End If
            End If
        End If

        restrictedRooting = GetAttribute(treeNode, XML_TREE_RESTRICTED_ROOTING_3)
        If restrictedRooting > "" Then
            _tree.IsRestrictedRooting = True
            Split = restrictedRooting.Split(New String() {"/"}, StringSplitOptions.None)
            i = Split.GetUpperBound(0)
            If i >= 0 Then
                _tree.RestrictedRooting3.Direction = Split(0)
                If i >= 1 Then
                    _tree.RestrictedRooting3.Distance = Split(1)
                    If i >= 2 Then
                        _tree.RestrictedRooting3.Obstacle = Split(2)
                    End If
                End If
            End If
        End If

        For Each thisT As XmlNode In treeNode.SelectNodes("TreeSurvey")
            Dim loadedSurvey As New TreeSurvey(_tree)

            Dim existingSurvey As Boolean = False

            Try
                LoadTreeSurvey(ref, thisT, currentSurvey, loadedSurvey, errors)

                ' The survey is matched by GUID first and then by SurveyID. If neither matches,
                ' the record is attached to currentSurvey and takes its GUID. A GUID match also
                ' copies the survey's ID onto the record.
                loadedSurvey.Survey = currentSurvey.Site.Surveys.ItemByID(loadedSurvey.SurveyGUID)
                If Not loadedSurvey.Survey Is Nothing Then
                    If loadedSurvey.SurveyID <> loadedSurvey.Survey.ID Then loadedSurvey.SurveyID = loadedSurvey.Survey.ID
                ElseIf loadedSurvey.Survey Is Nothing And loadedSurvey.SurveyID <> 0 Then
                    loadedSurvey.Survey = currentSurvey.Site.Surveys.ItemByID(loadedSurvey.SurveyID)
                ElseIf loadedSurvey.Survey Is Nothing Then
                    loadedSurvey.Survey = currentSurvey
                    loadedSurvey.SurveyGUID = currentSurvey.SurveyGUID
                End If

                If EH.IsAccordPC AndAlso loadedSurvey.Survey Is Nothing Then
                    Stop
                End If
                ' A record is dropped only when the tree already has surveys and the record has ID
                ' 0, no heights, trunks or comments and a default age. It must also share its
                ' SurveyGUID with a survey already loaded. Its XML node is then removed from the
                ' document, so it is gone from later saves. An empty record with a new GUID is
                ' still added.
                If _tree.TreeSurveys.Count > 0 AndAlso loadedSurvey.ID = 0 AndAlso loadedSurvey.Heights.Count = 0 AndAlso loadedSurvey.Trunks.Count = 0 AndAlso loadedSurvey.Comments.Count = 0 AndAlso loadedSurvey.Age.IsDefault Then
                    ' This record has not been properly saved - drop this record and delete XML node
                    For Each t As TreeSurvey In _tree.TreeSurveys
                        If t.SurveyGUID = loadedSurvey.SurveyGUID Then
                            existingSurvey = True
                            thisT.ParentNode.RemoveChild(thisT)
                            Exit For
                        End If
                    Next
                End If
                If Not existingSurvey Then
                    _tree.TreeSurveys.Add(loadedSurvey)
                End If
            Catch ex As Exception
                ' Any failure in one tree survey aborts the whole load, with the tree's export
                ' number prefixed to the message.
                Throw New ApplicationException("Could not load survey data for tree " & _tree.TreeNoExport & vbCrLf & ex.Message, ex)
            End Try
        Next

        ' Height or Trunk attributes on the tree element itself, or the lack of any TreeSurvey
        ' child, cause a survey to be read from the tree element and made current.
        If treeNode.Attributes(XML_TREE_HEIGHT) IsNot Nothing OrElse treeNode.Attributes(XML_TREE_TRUNK) IsNot Nothing OrElse _tree.TreeSurveys.Count = 0 Then
            Dim newSurvey As New TreeSurvey(_tree) With {.Survey = currentSurvey}

            LoadTreeSurvey(ref, treeNode, currentSurvey, newSurvey, errors)

            _tree.CurrentTreeSurvey = newSurvey
        End If

        ' We need to make sure that there is always at least one tree survey present
        If _tree.TreeSurveys.Count = 0 Then
            _tree.CurrentTreeSurvey = New TreeSurvey With {.Survey = currentSurvey}
        End If

        For Each thisT As XmlNode In treeNode.SelectNodes("Work")
            ' Empty works are discarded. A work whose survey GUID is not among the site's surveys
            ' is attached to currentSurvey.
            Dim w = LoadTreeWork(ref, _tree, thisT, errors)
            If Not w.IsEmpty Then
                _tree.TreeWorks.Add(w)
                w.Survey = currentSurvey.Site.Surveys.ItemByID(w.SurveyGUID)
                If w.Survey Is Nothing Then w.Survey = currentSurvey
            End If
        Next
        For Each thisT As XmlNode In treeNode.SelectNodes("TPOApp")
            Dim d = Load(New TPOApplication(_tree), thisT)
            If Not d.IsEmpty Then _tree.TPOApplications.Add(d)
        Next
        ' Photos attach to CurrentTreeSurvey, so they must be loaded after the survey setup above.
        For Each thisT As XmlNode In treeNode.SelectNodes(XML_NODE_PHOTO)
            Dim ph = Load(New TreePhoto(_tree.CurrentTreeSurvey), thisT)
            If Not ph.IsEmpty Then _tree.CurrentTreeSurvey.Photos.Add(ph)
        Next

        ' The tree's GUID is read again from the GUID attribute. A value that does not parse does
        ' not throw.
        Dim guidText As String = GetAttribute(treeNode, "GUID")
        System.Guid.TryParse(guidText, _tree.TreeGUID)

        System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                             End Sub)

        trees.Add(_tree)

        _tree.IsLoading = False

        Return _tree
    End Function

End Class

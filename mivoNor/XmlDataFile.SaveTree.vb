' Writes a tree and its survey records into the survey's XML document, and reads one tree survey
' back from its node. SaveTree makes sure the survey and site nodes exist, then creates the tree's
' node under the site node or moves it there. It writes the tree's attributes and location child
' nodes, then passes each tree survey, TPO application and tree work to its own save routine.
' SaveTreeSurvey and LoadTreeSurvey mirror each other over the same attribute names and packed
' formats: crown break is stored as "height/directionKey" and category as a key followed by a
' subcategory ID.
Option Strict Off

Imports System.Xml
Imports System.IO
Imports EH = mivoNor.EH
Imports what3words


Partial Public Class XmlDataFile


#Region "Tree"
    Public Shared Sub SaveTree(thisSurvey As Survey, tree As Tree, Optional treeIndex As Integer = -1)
        ' A tree numbered zero is never written, and this exit comes before SaveActioned, so that
        ' call is skipped for it too.
        If tree.TreeNo = 0 Then Exit Sub
        tree.SaveActioned()
        ' The survey must have a node before the tree can hang under its site node; if the survey
        ' node is still missing after this call, the save stops at the next check.
        If thisSurvey.xmlNode Is Nothing Then SaveSurveyToFile(thisSurvey, False) ' load up the xml file of it has not been loaded or if this is a new 
        ' An existing tree node is reused only if it belongs to the same XmlDocument as the site
        ' node, because a node from another document cannot be inserted there; otherwise a new
        ' node is created under the site.
        If tree.xmlNode Is Nothing OrElse tree.xmlNode.OwnerDocument IsNot thisSurvey.Site.xmlNode.OwnerDocument Then ' add to xml file if not already there or not the same document
            If thisSurvey.xmlNode Is Nothing Then Exit Sub
            If thisSurvey.Site.xmlNode Is Nothing Then CreateXMLNode(thisSurvey.Site, thisSurvey.xmlNode.OwnerDocument)
            CreateXMLNode(tree, thisSurvey.Site.xmlNode)
        End If
        Dim thisTreeNode As XmlNode = tree.xmlNode

        Dim insertTree As XmlNode = thisSurvey.Site.xmlNode

        ' Repositioning happens only when an index is given and the child at that index is not
        ' already this tree node. The node is removed first, so later indexes refer to the list
        ' without it. For example, with treeIndex 2 the node is inserted after the child now at
        ' index 1, which makes it index 2.
        If treeIndex > -1 AndAlso thisSurvey.Site.xmlNode.ChildNodes.Item(treeIndex) IsNot tree.xmlNode Then
            Try
                Try

                    ' RemoveChild throws ArgumentException when the node is not a direct child of
                    ' the site node; the catch then detaches it from whatever parent it has, so
                    ' the insert below cannot fail on a node that already has a parent.
                    thisSurvey.Site.xmlNode.RemoveChild(tree.xmlNode)
                Catch ex As ArgumentException
                    If tree.xmlNode.ParentNode Is Nothing = False Then
                        tree.xmlNode.ParentNode.RemoveChild(tree.xmlNode)
                    End If
                End Try
                If treeIndex = 0 Then
                    thisSurvey.Site.xmlNode.InsertBefore(tree.xmlNode, thisSurvey.Site.xmlNode.ChildNodes.Item(1))
                Else
                    thisSurvey.Site.xmlNode.InsertAfter(tree.xmlNode, thisSurvey.Site.xmlNode.ChildNodes.Item(treeIndex - 1))
                End If
            Catch ex As Exception
                ' Any other failure while moving the node is logged, and the rest of the save
                ' still runs with the node wherever it ended up.
                EH.Log(ex, EH.eErrorLogging.LogAccord)
            End Try
        End If

        ' Keeps the survey's in-memory Trees list in step with the document without adding
        ' duplicates.
        If thisSurvey IsNot Nothing AndAlso thisSurvey.Trees IsNot Nothing AndAlso (thisSurvey.Trees.Contains(tree) = False) Then thisSurvey.Trees.Add(tree)
        SaveIDs(thisTreeNode, tree.ID, tree.TS, tree.TreeGUID)
        ' The tree number combines the prefix, the number and an optional second number. For
        ' example, prefix "T", TreeNo 12 and TreeNo2 3 give "T12-3", while TreeNo2 0 gives "T12".
        If tree.TreeNo2 > 0 Then
            SetAttribute(thisTreeNode, XML_TREE_NO, tree.TreeNoPrefix & tree.TreeNo & "-" & tree.TreeNo2)
        Else
            SetAttribute(thisTreeNode, XML_TREE_NO, tree.TreeNoPrefix & tree.TreeNo)
        End If
        ' The tree counts as synchronised only if the tree itself, every tree survey and every
        ' tree work are all synchronised; a single unsynchronised child turns the result false.
        Dim bIsSynchronised = tree.IsSynchronised
        If bIsSynchronised = True Then
            For Each TSur As TreeSurvey In tree.TreeSurveys
                If TSur.IsSynchronised = False Then bIsSynchronised = False
            Next
            For Each TWork As TreeWork In tree.TreeWorks
                If TWork.IsSynchronised = False Then bIsSynchronised = False
            Next
        End If
        ' IsSynchronised is always written as False; the real state goes into SynchError, which is
        ' true whenever anything above was unsynchronised.
        SetAttribute(thisTreeNode, "IsSynchronised", False)
        SetAttribute(thisTreeNode, "SynchError", (bIsSynchronised = False)) ' convert the next to false/true to 0/1
        SetAttribute(thisTreeNode, "GroupGUID", tree.GroupGUID)
        SetAttribute(thisTreeNode, "DescriptionInput", tree.TreeDataInput)
        SetAttribute(thisTreeNode, XML_TREE_SUB, tree.TreeSubType)
        SetAttribute(thisTreeNode, "TreeReference", tree.TreeReference)
        SetAttribute(thisTreeNode, "TPO", tree.TPO)
        SetAttribute(thisTreeNode, "TPODate", tree.TPODate)
        SetAttribute(thisTreeNode, XML_TREE_TAG, tree.TagNo)
        SetAttribute(thisTreeNode, "Road", tree.Location)
        SetAttribute(thisTreeNode, "Ownership", tree.Ownership)
        SetAttribute(thisTreeNode, XML_TREE_PCDINRPA, tree.PCDinRPA)
        SetAttribute(thisTreeNode, XML_TREE_RECOMMENDATIONS, tree.Recommendations)
        SetAttribute(thisTreeNode, XML_TREE_PLOTTED, tree.IsToPlot)
        SetAttribute(thisTreeNode, XML_TREE_OFFSITE, tree.IsOffsite)
        SetAttribute(thisTreeNode, XML_TREE_JUSTIFIABLE_REMOVAL, tree.JustifiableRemoval)
        SetAttribute(thisTreeNode, XML_TREE_KEY_ARB_FERATURE, tree.KeyArbFeature)
        SaveAttributes(tree)
        ' Locations are written twice: once as a packed attribute here and once as child nodes in
        ' the loop below.
        SetAttribute(thisTreeNode, XML_TREE_LOCATION, SaveLocations(tree.Locations))
        ' Pending deletions are taken one at a time from the front until the list is empty, since
        ' each one is removed from the list inside the loop. A node that has no parent is only
        ' dropped from the list.
        While tree.LocationsToDelete.Count <> 0
            Dim treeLoc = tree.LocationsToDelete(0)
            If treeLoc.xmlNode Is Nothing = False AndAlso treeLoc.xmlNode.ParentNode Is Nothing = False Then
                thisTreeNode.RemoveChild(treeLoc.xmlNode)
            End If
            tree.LocationsToDelete.Remove(treeLoc)
        End While
        ' Each remaining location gets a child node if it has none yet, and its values are then
        ' rewritten every save.
        For Each treeLoc In tree.Locations
            If treeLoc.xmlNode Is Nothing Then
                CreateXMLNode(treeLoc, thisTreeNode)
            End If
            SaveTreeLocation(treeLoc.xmlNode, treeLoc)
        Next
        SetAttribute(thisTreeNode, "W3W", tree.What3Words)
        SetAttribute(thisTreeNode, XML_TREE_OFFSET, SaveOffsets(tree.Locations.TextOffsets))
        SetAttribute(thisTreeNode, XML_TREE_RESTRICTED_ROOTING_1, tree.RestrictedRooting1.Attribute)
        SetAttribute(thisTreeNode, XML_TREE_RESTRICTED_ROOTING_2, tree.RestrictedRooting2.Attribute)
        SetAttribute(thisTreeNode, XML_TREE_RESTRICTED_ROOTING_3, tree.RestrictedRooting3.Attribute)
        SetAttribute(thisTreeNode, XML_TREE_SPECIES, SaveSpecies(tree.Species))
        ' The unconfirmed flag is stored as "1" or as an empty string, not as a boolean.
        If tree.UnConfirmed Then
            SetAttribute(thisTreeNode, XML_TREE_UNCONFIRMED, "1")
        Else
            SetAttribute(thisTreeNode, XML_TREE_UNCONFIRMED, "")
        End If
        SetAttribute(thisTreeNode, XML_TREE_GROUP_RPA, tree.GroupRPADistance)
        SetAttribute(thisTreeNode, "RiskRating", tree.RiskRating)
        SetAttribute(thisTreeNode, XML_TREE_TARGET, tree.Target)

        SetAttribute(thisTreeNode, TreeRiskZone.XML_PREFIX, tree.TreeRiskZone)

        ' The cast makes the call pick the SetAttribute overload that takes IQStaticItem; a bare
        ' Nothing would not select a single overload.
        SetAttribute(thisTreeNode, "TreeStatus", CType(Nothing, IQStaticItem))
        ' Removed is written as whether TreeStatusID equals 2.
        SetAttribute(thisTreeNode, "Removed", tree.TreeStatusID = 2)
        SetAttribute(thisTreeNode, "PLANTED", tree.TreePlantedDate)
        SetAttribute(thisTreeNode, "REMOVED", tree.TreeRemovedDate)
        SetAttribute(thisTreeNode, "Road", tree.Location)

        ' A missing tree GUID is generated here. The GUID attribute is written only when the node
        ' has none, so an existing GUID attribute is never overwritten.
        If tree.TreeGUID = Nothing Then
            tree.TreeGUID = System.Guid.NewGuid
        End If
        If GetAttribute(thisTreeNode, "GUID") = "" Then SetAttribute(thisTreeNode, "GUID", tree.TreeGUID.ToString)

        ' Height and trunk values belong to each tree survey and are written by SaveTreeSurvey, so
        ' any copies on the tree node itself are removed.
        If thisTreeNode.Attributes(XML_TREE_HEIGHT) IsNot Nothing Then thisTreeNode.Attributes.RemoveNamedItem(XML_TREE_HEIGHT)
        If thisTreeNode.Attributes(XML_TREE_TRUNK) IsNot Nothing Then thisTreeNode.Attributes.RemoveNamedItem(XML_TREE_TRUNK)

        ' Clone surveys are skipped. Any other survey without a node gets one under the tree node
        ' first, and every survey is then written through SaveTreeSurvey.
        For Each TSur As TreeSurvey In tree.TreeSurveys
            If TSur.IsClone Then Continue For
            If TSur.xmlNode Is Nothing Then
                CreateXMLNode(TSur, thisTreeNode)
                SaveTreeSurvey(TSur.xmlNode, TSur)
            Else
                SaveTreeSurvey(TSur.xmlNode, TSur)
            End If
        Next
        For Each tpo As TPOApplication In tree.TPOApplications
            Save(tree, tpo)
        Next

        ' Every tree work is saved against the tree's CurrentTreeSurvey, whichever survey it came
        ' from.
        For Each work As TreeWork In tree.TreeWorks
            SaveTreeWork(tree.CurrentTreeSurvey, work)
        Next

    End Sub


    ''' <summary>
    ''' Fills a TreeSurvey from its XML node. Keyed values are looked up through ref and the shared
    ''' static lists, and lookup problems are added to errors.
    ''' </summary>
    Private Shared Sub LoadTreeSurvey(ref As arbDBStatic, node As XmlNode, currentSurvey As Survey, itm As TreeSurvey, errors As List(Of String))
        ' The flag is cleared in the Finally block, so an exception part-way through the load
        ' cannot leave the item marked as loading.
        itm.IsLoading = True
        Try

            ' Linking the node here means a later SaveTreeSurvey writes back into this same
            ' element.
            itm.xmlNode = node
            ' *** Load the data from the XmlNode
            LoadIDs(node, itm.ID, itm.TS, itm.TreeSurveyGUID)
            itm.TimeStamp = GetAttribute(node, XML_TREE_TIMESTAMP)
            itm.SurveyID = GetAttributeInteger(node, "SurveyID")

            itm.SurveyGUID = GetAttributeGuid(node, "SurveyGUID")
            ' Falls back to the SurveyGUIID attribute; SaveTreeSurvey always writes that attribute
            ' empty, so after a resave only SurveyGUID is read.
            If itm.SurveyGUID = Guid.Empty Then itm.SurveyGUID = GetAttributeGuid(node, "SurveyGUIID")

            itm.TreeGUID = GetAttributeGuid(node, "TreeGUID")
            ' The survey's sync state is the inverse of the stored SynchError flag, matching how
            ' SaveTreeSurvey writes it.
            itm.IsSynchronised = Not GetAttributeBoolean(node, "SynchError")
            itm.RadialCrownSpread = GetAttributeCompass(itm, node, XML_TREE_RCS, "RadialCrownSpread")
            itm.RCSFrom = GetAttribute(node, XML_TREE_RCS_FROM)
            itm.CrownClearance = GetAttributeCompass(itm, node, XML_TREE_CH, "CrownClearance")
            ' Crown break is packed as height, then "/", then a direction key. For "4.5" only the
            ' height is set. An empty string splits into a single non-numeric part, so neither
            ' value changes.
            Dim sCB = GetAttribute(node, XML_TREE_CB)
            Dim CB() = sCB.Split("/"c)
            If IsNumeric(CB(0)) Then itm.CrownBreakHeight = CB(0)
            If UBound(CB) > 0 Then itm.CrownBreakDirection = ref.CompassDirections.ItemByKey(CB(1))
            itm.LiveCrownRatio = GetAttributeDouble(node, "LiveCrownRatio")
            ' Each keyed attribute below is resolved by passing both the list on ref and the
            ' matching aEStatic list, with errors collecting anything that cannot be matched.
            itm.Age = GetAttribute(Of Age)(node, XML_TREE_AGE, ref.Ages, aEStatic.ArbStaticData.Ages, errors, False)
            itm.AgeCategory = GetAttribute(Of AgeCategory)(node, "AgeCategory", ref.AgeCategories, aEStatic.ArbStaticData.AgeCategories, errors, False)
            itm.Physiology = GetAttribute(Of Physiology)(node, XML_TREE_PHYSIOLOGY, ref.Physiologies, aEStatic.ArbStaticData.Physiologies, errors, False)
            itm.PhysiologyStem = GetAttribute(Of Physiology)(node, XML_TREE_PHYSIOLOGY_STEM, ref.Physiologies, aEStatic.ArbStaticData.Physiologies, errors, False)
            itm.PhysiologyBasal = GetAttribute(Of Physiology)(node, XML_TREE_PHYSIOLOGY_BASAL, ref.Physiologies, aEStatic.ArbStaticData.Physiologies, errors, False)
            itm.Structural = GetAttribute(Of Structural)(node, XML_TREE_STRUCTURE, ref.Structurals, aEStatic.ArbStaticData.Structurals, errors, False)
            itm.Form = GetAttribute(Of Form)(node, XML_TREE_FORM, ref.Forms, aEStatic.ArbStaticData.Forms, errors, False)
            itm.Potential = GetAttribute(Of Potential)(node, XML_TREE_POTENTIAL, ref.Potentials, aEStatic.ArbStaticData.Potentials, errors, False)
            itm.Visibility = GetAttribute(Of Visibility)(node, XML_TREE_VISIBILITY, ref.Visibilities, aEStatic.ArbStaticData.Visibilities, errors, False)

            itm.Conservation = GetAttribute(Of CulturalValue)(node, XML_TREE_CONSERVATION, ref.CulturalValues, aEStatic.ArbStaticData.CulturalValues, errors, False)
            itm.Historical = GetAttribute(Of CulturalValue)(node, XML_TREE_HISTORICAL, ref.CulturalValues, aEStatic.ArbStaticData.CulturalValues, errors, False)
            itm.Commemorative = GetAttribute(Of CulturalValue)(node, XML_TREE_COMMEMORATIVE, ref.CulturalValues, aEStatic.ArbStaticData.CulturalValues, errors, False)

            ' The category is a one-character key followed by the subcategory ID. For example,
            ' "B2" gives category "B" and subcategory 2. "B" alone leaves the subcategory
            ' unchanged, and a missing attribute falls back to ID 1 for both.
            Dim sCategory = GetAttribute(node, XML_TREE_CATEGORY)
            If sCategory > "" Then
                itm.Category = ref.Categories.ItemByKey(sCategory.Substring(0, 1))
                If IsNumeric(sCategory.Substring(1)) Then
                    itm.SubCategory = ref.SubCategories.ItemByID(CType(sCategory.Substring(1), Integer))
                End If
            Else
                itm.Category = ref.Categories.ItemByID(1)
                itm.SubCategory = ref.SubCategories.ItemByID(1)
            End If
            itm.SoilCondition = GetAttribute(Of SoilCondition)(node, XML_TREE_SOILCONDITION, ref.SoilConditions, aEStatic.ArbStaticData.SoilConditions, errors, False)
            itm.Quality = GetAttribute(Of Quality)(node, XML_TREE_QUALITY, ref.Qualities, aEStatic.ArbStaticData.Qualities, errors, False)
            itm.LandscapeValue = GetAttribute(Of LandscapeValue)(node, XML_TREE_VALUE, ref.LandscapeValues, aEStatic.ArbStaticData.LandscapeValues, errors, False)
            ' The input object is built from the current survey type's definition before its
            ' values are read, so the survey type decides which fields exist.
            itm.SurveyDataInput = currentSurvey.SurveyType.SurveyDefinition.Initialise
            itm.SurveyDataInput.LoadFromNode(node, "SurveyInput")

            ' hazard rating
            itm.RiskFailure = GetAttribute(Of FailurePotential)(node, XML_TREE_HR_FAILURE, ref.FailurePotentials, aEStatic.ArbStaticData.FailurePotentials, errors, False)
            itm.RiskSize = GetAttribute(Of RiskSize)(node, XML_TREE_HR_SIZE, ref.RiskSizes, aEStatic.ArbStaticData.RiskSizes, errors, False)
            itm.RiskTarget = GetAttribute(Of RiskTarget)(node, XML_TREE_HR_TARGET, ref.RiskTargets, aEStatic.ArbStaticData.RiskTargets, errors, False)
            itm.DistanceToBuilding = GetAttributeDouble(node, XML_TREE_DISTANCETOBUILDING)
            itm.DistanceToTarget = GetAttribute(node, XML_TREE_DISTANCETOTARGET)
            itm.GroundCover = GetAttribute(Of GroundCover)(node, XML_TREE_GROUNDCOVER, ref.GroundCovers, aEStatic.ArbStaticData.GroundCovers, errors, False)
            itm.CrownMissing = GetAttribute(Of CrownMissing)(node, XML_TREE_CROWNMISSING, ref.CrownMissings, aEStatic.ArbStaticData.CrownMissings, errors, False)
            itm.CrownDieback = GetAttribute(Of CrownDieback)(node, XML_TREE_CROWNDIEBACK, ref.CrownDiebacks, aEStatic.ArbStaticData.CrownDiebacks, errors, False)
            itm.CrownLightExposure = GetAttribute(Of CrownLightExposure)(node, XML_TREE_CROWNLIGHTEXPOSURE, ref.CrownLightExposures, aEStatic.ArbStaticData.CrownLightExposures, errors, False)
            itm.SafeRemainingLifeExpectancy = GetAttribute(Of SafeRemainingLifeExpectancy)(node, XML_TREE_SAFEREMAININGLIFEEXPECTANCY, ref.SafeRemainingLifeExpectancies, aEStatic.ArbStaticData.SafeRemainingLifeExpectancies, errors, False)
            itm.BatRoost = GetAttribute(Of BatRoostPotential)(node, XML_TREE_BATROOST, ref.BatRoostPotentials, aEStatic.ArbStaticData.BatRoostPotentials, errors, False)

            itm.CanopyIncursionPercent = GetAttribute(Of IncursionPercentage)(node, XML_TREE_CANOPY_INCURSION_PERCENT, ref.IncursionPercentages, aEStatic.ArbStaticData.IncursionPercentages, errors, False)
            itm.CanopyIncursions = GetAttribute(node, XML_TREE_CANOPY_INCURSIONS)

            itm.RPAIncursionPercent = GetAttribute(Of IncursionPercentage)(node, XML_TREE_RPA_INCURSION_PERCENT, ref.IncursionPercentages, aEStatic.ArbStaticData.IncursionPercentages, errors, False)
            itm.RPAIncursions = GetAttribute(node, XML_TREE_RPA_INCURSIONS)

            itm.ReInspectionDate = GetAttributeDateNullable(node, "ReInspectionDate")
            itm.SurveyedDateTime = GetAttributeDate(node, "SurveyDateTime")

            ' Heights, trunks and general comments come from packed attributes that SaveTreeSurvey
            ' writes with the matching Save functions.
            LoadHeights(ref, itm, itm.Heights, GetAttribute(node, XML_TREE_HEIGHT))
            LoadTrunks(ref, itm, itm.Trunks, GetAttribute(node, XML_TREE_TRUNK))
            LoadComments(itm, itm.Comments, GetAttribute(node, XML_TREE_COMMENTS))

            ' The node list is copied with ToList first, so removing blank comment nodes inside
            ' the loop does not disturb the enumeration. Non-blank comments are sorted by area,
            ' and any other area is added to the general comments loaded above.
            For Each commentNode As XmlNode In node.SelectNodes("Comment").Cast(Of XmlNode)().ToList()
                Dim treeComment As New TreeComment(itm)
                LoadComment(ref, commentNode, treeComment, errors)
                If String.IsNullOrEmpty(treeComment.Comment) Then
                    node.RemoveChild(commentNode) ' remove blank comments
                ElseIf treeComment.Area = Comment.CommentAreas.Inspection Then
                    itm.InspectionComments.Add(treeComment)
                ElseIf treeComment.Area = Comment.CommentAreas.Risk Then
                    itm.RiskComments.Add(treeComment)
                Else
                    itm.Comments.Add(treeComment)
                End If
            Next

            LoadPestAndDiseases(ref, itm, node, errors)

        Finally
            itm.IsLoading = False
        End Try
    End Sub
    ''' <summary>
    ''' Writes one TreeSurvey onto its node; it is the counterpart of LoadTreeSurvey and fills in
    ''' any GUIDs and survey date that are still missing.
    ''' </summary>
    Private Shared Sub SaveTreeSurvey(node As XmlNode, surveyItem As TreeSurvey)

        SaveIDs(node, surveyItem.ID, surveyItem.TS, surveyItem.TreeSurveyGUID)
        ' A SurveyID of zero is written as an empty attribute, not as "0".
        If surveyItem.SurveyID = 0 Then
            SetAttribute(node, "SurveyID", "")
        Else
            SetAttribute(node, "SurveyID", surveyItem.SurveyID)
        End If

        ' The GUID is generated on the parent survey object, so every tree survey saved afterwards
        ' for that survey shares it.
        If surveyItem.Survey.SurveyGUID = Nothing Then surveyItem.Survey.SurveyGUID = System.Guid.NewGuid
        SetAttribute(node, "SurveyGUID", surveyItem.Survey.SurveyGUID)
        ' Blanks the alternative SurveyGUIID attribute, which LoadTreeSurvey reads only when
        ' SurveyGUID is missing.
        SetAttribute(node, "SurveyGUIID", "")

        ' An empty survey TreeGUID is copied from the tree, and the tree's GUID is generated first
        ' if needed. The attribute is always written from the tree's GUID, so the tree's value
        ' wins if the two differ.
        If surveyItem.TreeGUID = Nothing Then
            If surveyItem.Tree.TreeGUID = Nothing Then
                surveyItem.Tree.TreeGUID = System.Guid.NewGuid
            End If
            surveyItem.TreeGUID = surveyItem.Tree.TreeGUID
        End If
        SetAttribute(node, "TreeGUID", surveyItem.Tree.TreeGUID)
        ' In standalone mode both sync attributes are left empty; otherwise the node follows the
        ' same SynchError convention as the tree node.
        If arbDBStatic.Settings.IsStandalone Then
            SetAttribute(node, "SynchError", "")
            SetAttribute(node, "IsSynchronised", "")
        Else
            SetAttribute(node, "SynchError", (surveyItem.IsSynchronised = False)) ' convert the next to false/true to 0/1
            SetAttribute(node, "IsSynchronised", False)
        End If
        SetAttribute(node, XML_TREE_RCS, surveyItem.RadialCrownSpread)
        SetAttribute(node, XML_TREE_RCS_FROM, surveyItem.RCSFrom)
        SetAttribute(node, XML_TREE_CH, surveyItem.CrownClearance)
        ' This is the inverse of the crown break parse in LoadTreeSurvey. No direction with height
        ' -1 gives "", no direction gives just the height, and otherwise the result is
        ' "height/key", for example "3.2/" followed by the key.
        If surveyItem.CrownBreakDirection Is Nothing And surveyItem.CrownBreakHeight = -1 Then
            SetAttribute(node, XML_TREE_CB, "")
        ElseIf surveyItem.CrownBreakDirection Is Nothing Then
            SetAttribute(node, XML_TREE_CB, surveyItem.CrownBreakHeight.ToString)
        Else
            SetAttribute(node, XML_TREE_CB, surveyItem.CrownBreakHeight.ToString & "/" & surveyItem.CrownBreakDirection.Key)
        End If
        ' A ratio of zero is written empty, so it does not appear in the file as a measured value.
        If surveyItem.LiveCrownRatio = 0 Then
            SetAttribute(node, "LiveCrownRatio", "")
        Else
            SetAttribute(node, "LiveCrownRatio", surveyItem.LiveCrownRatio)
        End If

        SetAttribute(node, XML_TREE_AGE, surveyItem.Age)
        SetAttribute(node, "AgeCategory", surveyItem.AgeCategory)
        SetAttribute(node, XML_TREE_PHYSIOLOGY, surveyItem.Physiology)
        SetAttribute(node, XML_TREE_PHYSIOLOGY_STEM, surveyItem.PhysiologyStem)
        SetAttribute(node, XML_TREE_PHYSIOLOGY_BASAL, surveyItem.PhysiologyBasal)
        SetAttribute(node, XML_TREE_STRUCTURE, surveyItem.Structural)
        SetAttribute(node, XML_TREE_FORM, surveyItem.Form)
        SetAttribute(node, XML_TREE_POTENTIAL, surveyItem.Potential)
        SetAttribute(node, XML_TREE_VISIBILITY, surveyItem.Visibility)
        SetAttribute(node, XML_TREE_CONSERVATION, surveyItem.Conservation)
        SetAttribute(node, XML_TREE_HISTORICAL, surveyItem.Historical)
        SetAttribute(node, XML_TREE_COMMEMORATIVE, surveyItem.Commemorative)

        ' General comments go into a packed attribute, while risk and inspection comments are
        ' written as child nodes; LoadTreeSurvey sorts all comment child nodes back by area.
        SetAttribute(node, XML_TREE_COMMENTS, SaveComments(surveyItem.Comments))
        SetAttribute(node, "SurveyInput", surveyItem.SurveyDataInput)
        SaveComments(node, surveyItem.RiskComments)
        SaveComments(node, surveyItem.InspectionComments)
        SetAttribute(node, XML_TREE_SOILCONDITION, surveyItem.SoilCondition)
        SetAttribute(node, XML_TREE_QUALITY, surveyItem.Quality)
        SetAttribute(node, XML_TREE_VALUE, surveyItem.LandscapeValue)

        'hazard rating
        SetAttribute(node, XML_TREE_HR_FAILURE, surveyItem.RiskFailure)
        SetAttribute(node, XML_TREE_HR_SIZE, surveyItem.RiskSize)
        SetAttribute(node, XML_TREE_HR_TARGET, surveyItem.RiskTarget)
        SetAttribute(node, XML_TREE_DISTANCETOBUILDING, surveyItem.DistanceToBuilding)
        SetAttribute(node, XML_TREE_DISTANCETOTARGET, surveyItem.DistanceToTarget)
        SetAttribute(node, XML_TREE_GROUNDCOVER, surveyItem.GroundCover)
        SetAttribute(node, XML_TREE_CROWNMISSING, surveyItem.CrownMissing)
        SetAttribute(node, XML_TREE_CROWNDIEBACK, surveyItem.CrownDieback)
        SetAttribute(node, XML_TREE_CROWNLIGHTEXPOSURE, surveyItem.CrownLightExposure)
        SetAttribute(node, XML_TREE_SAFEREMAININGLIFEEXPECTANCY, surveyItem.SafeRemainingLifeExpectancy)
        SetAttribute(node, XML_TREE_BATROOST, surveyItem.BatRoost)

        SetAttribute(node, XML_TREE_CANOPY_INCURSION_PERCENT, surveyItem.CanopyIncursionPercent)
        SetAttribute(node, XML_TREE_CANOPY_INCURSIONS, surveyItem.CanopyIncursions)

        SetAttribute(node, XML_TREE_RPA_INCURSION_PERCENT, surveyItem.RPAIncursionPercent)
        SetAttribute(node, XML_TREE_RPA_INCURSIONS, surveyItem.RPAIncursions)

        SetAttribute(node, "ReInspectionDate", surveyItem.ReInspectionDate)
        ' A missing survey timestamp falls back to the survey's date, and then to the current
        ' time. The value is stored back on the item, so later saves keep the same stamp.
        If surveyItem.SurveyedDateTime = Nothing AndAlso surveyItem.Survey.SurveyDate.HasValue Then
            surveyItem.SurveyedDateTime = surveyItem.Survey.SurveyDate.Value
        End If
        If surveyItem.SurveyedDateTime = Nothing Then
            surveyItem.SurveyedDateTime = Now
        End If
        SetAttribute(node, "SurveyDateTime", surveyItem.SurveyedDateTime)
        ' The category is written as its key followed by the subcategory ID, for example "A" and 3
        ' give "A3". With no category the value is empty, and the loader then defaults both to ID
        ' 1.
        Dim sCategory As String = ""
        If surveyItem.Category IsNot Nothing Then
            sCategory = surveyItem.Category.Key
            If surveyItem.SubCategory IsNot Nothing Then
                sCategory &= surveyItem.SubCategory.ID
            End If
        End If
        SetAttribute(node, XML_TREE_CATEGORY, sCategory)

        ' Heights and trunks are stored on each survey node, which is why SaveTree strips them
        ' from the tree node.
        SetAttribute(node, XML_TREE_HEIGHT, SaveHeights(surveyItem.Heights))
        SetAttribute(node, XML_TREE_TRUNK, SaveTrunks(surveyItem.Trunks))

        ' Photos are saved through their own Save overload and are not written into this node.
        For Each photo In surveyItem.Photos
            Save(photo)
        Next

        SavePestAndDiseases(node, surveyItem)
    End Sub

#End Region


End Class

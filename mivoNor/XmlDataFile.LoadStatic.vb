' Reads the static setup XML file into the collections of an arbDBStatic, one typed collection per
' kind of lookup data, using the generic LoadStatic(Of T) overloads. Between loads it repairs and
' completes the data: it drops duplicate survey-type nodes on fields, fills blank keys and time
' units, adds default rows where the file has none, and links comments to comment types. Order
' matters because later steps read collections filled earlier, such as Works feeding comment types
' and generated comments. Any repair sets StaticDataCleaned, and when that is set the whole set is
' marked dirty and written back through SaveStatic before RegisterStaticChanges runs.
Imports System.Xml
Imports mivoNor.XmlDataFile
Imports System.IO
Imports System.Runtime.CompilerServices

Partial Public Class XmlDataFile

    ''' <summary>
    ''' Loads every static collection of the given arbDBStatic from the one XmlDocument opened here,
    ''' then runs the fix-up passes. The shared flags isSaving and StaticDataLoaded bracket the
    ''' work: isSaving is True while loading and is set False at the end, and StaticDataLoaded is
    ''' set only once the whole load, and any save, has finished.
    ''' </summary>
    Public Shared Sub LoadStatic(ByVal [ref] As arbDBStatic)

        ' Timer started here is finished near the end, so its measurement covers the whole load
        ' including any save.
        Dim myTimer As ACStopWatch = New ACStopWatch("LoadStatic")

        isSaving = True

        Dim myXML As XmlDocument = New XmlDocument()

        ' A missing file stops the load with MissingStaticException before any collection is
        ' touched, so the existing contents of the arbDBStatic stay as they were.
        If Not File.Exists([ref].ArbStaticFile) Then Throw New MissingStaticException("Could not find Setup static data file '" & [ref].ArbStaticFile & "'. arbEvolve will close.")

        myXML.Load([ref].ArbStaticFile)

        ' OurSettings is rebuilt from scratch on each load so it holds only the settings that are
        ' read below.
        [ref].OurSettings.Clear()

        ' The settings load comes first, and its items are then indexed into OurSettings by their
        ' Key.
        XmlDataFile.LoadStatic(Of ArbEvolveSetting)([ref], myXML, [ref].ArbEvolveSettings)
        For Each e As ArbEvolveSetting In [ref].ArbEvolveSettings
            [ref].OurSettings.Add(e.Key, e)
        Next

        ' Survey types are loaded before their nested question lists, because those lists are read
        ' from each survey type's own xmlNode.
        XmlDataFile.LoadStatic(Of SurveyType)([ref], myXML, [ref].SurveyTypes)

        For Each thisSurveyType As SurveyType In [ref].SurveyTypes

            ' Only child elements that have children of their own are used, so an empty
            ' Description or Survey element leaves that definition as it is.
            For Each oChild As XmlNode In thisSurveyType.xmlNode.ChildNodes
                If oChild.ChildNodes.Count > 0 Then
                    Select Case oChild.Name
                        Case "Description"
                            ' This overload takes an XmlNode rather than the whole document, so
                            ' only questions under this survey type's Description element go into
                            ' its DescriptionDefinition.
                            XmlDataFile.LoadStatic(Of RiskAssessmentQuestion)([ref], oChild, thisSurveyType.DescriptionDefinition)
                        Case "Survey"
                            XmlDataFile.LoadStatic(Of RiskAssessmentQuestion)([ref], oChild, thisSurveyType.SurveyDefinition)
                    End Select
                End If

            Next

        Next

        ' InitialiseSettings is a delegate invoked here, after settings and survey types are
        ' loaded and before fields.
        InitialiseSettings.Invoke()

        ' The Field instance is made only to read XMLGroupName, the tag name of the group elements
        ' that hold field data.
        Dim temp As Field = New Field
        ' The flag is reset and then set True if any field element under any group has a child
        ' named XML_SURVEY_TYPE. It is set before Fields are loaded, so its value is already in
        ' place when that load runs. The Exit For leaves only the innermost loop, so the outer
        ' loops keep scanning, which does not change the result.
        Field.Has2021FieldLayout = False
        For Each nStaticAreasGroup As XmlNode In myXML.GetElementsByTagName(temp.XMLGroupName)
            For Each nStaticArea As XmlNode In nStaticAreasGroup.ChildNodes
                For Each nField As XmlNode In nStaticArea.ChildNodes
                    If nField.Name = XML_SURVEY_TYPE Then
                        Field.Has2021FieldLayout = True
                        Exit For
                    End If
                Next
            Next
        Next

        ' After this load each Field keeps its xmlNode, which the duplicate pass below walks.
        XmlDataFile.LoadStatic(Of Field)([ref], myXML, [ref].Fields)

        ' ensure there is no duplicate survey type information on the fields
        For Each aField As Field In [ref].Fields
            ' The children are copied into a list first, because RemoveChild inside the loop would
            ' otherwise change the live ChildNodes list while it is being enumerated.
            For Each nField As XmlNode In aField.xmlNode.ChildNodes.Cast(Of XmlNode)().ToList()
                If nField.Name = XML_SURVEY_TYPE Then
                    ' The survey type key of this node is read from an attribute of the same name
                    ' as the element, XML_SURVEY_TYPE.
                    Dim field_SurveyType As String = GetAttribute(nField, XML_SURVEY_TYPE)
                    ' isFound stays True when no SurveyTypeField on this field has the node's
                    ' survey type, or when that SurveyTypeField is already bound to another node of
                    ' this field, and in that case the node is removed from the XML. Only the first
                    ' node for a survey type is bound to its SurveyTypeField.
                    Dim isFound As Boolean = True
                    For Each aSurveyTypeField As SurveyTypeField In aField.Field_SurveyTypeFields
                        If field_SurveyType = aSurveyTypeField.SurveyType.Key Then
                            isFound = aSurveyTypeField.xmlNode IsNot Nothing AndAlso aSurveyTypeField.xmlNode IsNot nField AndAlso aSurveyTypeField.xmlNode.ParentNode Is aField.xmlNode
                            If aSurveyTypeField.xmlNode Is Nothing Then
                                aSurveyTypeField.xmlNode = nField
                                ' Required field, label and sort order are taken from the first
                                ' matching node; SortOrder stays Nothing when the attribute is
                                ' absent, as the nullable getter is used.
                                aSurveyTypeField.RequiredFieldID = GetAttributeInteger(nField, "RequiredFieldID")
                                aSurveyTypeField.Label = GetAttribute(nField, "Label")
                                aSurveyTypeField.SortOrder = GetAttributeIntegerNullable(nField, "SortOrder")
                            End If
                            Exit For
                        End If
                    Next
                    If isFound Then
                        ' Removing the node changes the XML that is saved later, so
                        ' StaticDataCleaned is set to make sure the cleaned document is written
                        ' back.
                        aField.xmlNode.RemoveChild(nField)
                        StaticDataCleaned = True
                    End If
                End If
            Next
        Next

        ' Each of these two checks returns True when it changed the fields, and either result
        ' marks the static data for saving.
        If [ref].Fields.AddMissingFields Then
            StaticDataCleaned = True
        End If

        If [ref].Fields.ValidateDependentFields Then
            StaticDataCleaned = True
        End If

        ' The following lookup tables are loaded straight from the file with no extra processing.
        XmlDataFile.LoadStatic(Of TreeType)([ref], myXML, [ref].TreeTypes)
        XmlDataFile.LoadStatic(Of Age)([ref], myXML, [ref].Ages)
        XmlDataFile.LoadStatic(Of AgeCategory)([ref], myXML, [ref].AgeCategories)

        XmlDataFile.LoadStatic(Of Attribute)([ref], myXML, [ref].Attributes)
        XmlDataFile.LoadStatic(Of Category)([ref], myXML, [ref].Categories)
        XmlDataFile.LoadStatic(Of CulturalValue)([ref], myXML, [ref].CulturalValues)
        XmlDataFile.LoadStatic(Of SubCategory)([ref], myXML, [ref].SubCategories)
        XmlDataFile.LoadStatic(Of DbHHeight)([ref], myXML, [ref].DbHHeights)
        XmlDataFile.LoadStatic(Of EnquiryType)([ref], myXML, [ref].EnquiryTypes)
        XmlDataFile.LoadStatic(Of Ownership)([ref], myXML, [ref].Ownerships)
        XmlDataFile.LoadStatic(Of Physiology)([ref], myXML, [ref].Physiologies)
        XmlDataFile.LoadStatic(Of RiskAssessmentQuestion)([ref], myXML, [ref].RiskAssessmentQuestions)
        XmlDataFile.LoadStatic(Of Weather)([ref], myXML, [ref].Weathers)
        XmlDataFile.LoadStatic(Of User)([ref], myXML, [ref].Users)

        XmlDataFile.LoadStatic(Of CompassDirection)([ref], myXML, [ref].CompassDirections)
        XmlDataFile.LoadStatic(Of Structural)([ref], myXML, [ref].Structurals)
        XmlDataFile.LoadStatic(Of Form)([ref], myXML, [ref].Forms)
        XmlDataFile.LoadStatic(Of GroundCover)([ref], myXML, [ref].GroundCovers)
        XmlDataFile.LoadStatic(Of PlantType)([ref], myXML, [ref].PlantTypes)
        XmlDataFile.LoadStatic(Of TreeSubType)([ref], myXML, [ref].TreeSubTypes)
        XmlDataFile.LoadStatic(Of WaterDemand)([ref], myXML, [ref].WaterDemands)

        ' TreeType.Initialise runs only after the tree, age, plant and sub-type collections above
        ' have been filled.
        TreeType.Initialise()

        XmlDataFile.LoadStatic(Of CrownMissing)([ref], myXML, [ref].CrownMissings)
        ' The defaults below are used only when the file supplied no rows for this table; once
        ' they are saved, later loads read them from the file instead.
        If [ref].CrownMissings.Count = 0 Then
            [ref].CrownMissings.Add(New CrownMissing With {.Key = "CM1", .Description = "81-100%", .Score = 0, .CAVATValue = 0.2})
            [ref].CrownMissings.Add(New CrownMissing With {.Key = "CM2", .Description = "61-80%", .Score = 0, .CAVATValue = 0.4})
            [ref].CrownMissings.Add(New CrownMissing With {.Key = "CM3", .Description = "41-60%", .Score = 0, .CAVATValue = 0.6})
            [ref].CrownMissings.Add(New CrownMissing With {.Key = "CM4", .Description = "21-40%", .Score = 0, .CAVATValue = 0.8})
            [ref].CrownMissings.Add(New CrownMissing With {.Key = "CM5", .Description = "0-20%", .Score = 0, .CAVATValue = 1})
            [ref].CrownMissings.Add(New CrownMissing With {.Key = "-", .Description = "Unspecified", .Score = 0, .CAVATValue = 1})
        End If

        XmlDataFile.LoadStatic(Of CrownDieback)([ref], myXML, [ref].CrownDiebacks)
        If [ref].CrownDiebacks.Count = 0 Then
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "CD1", .Description = "95-100% (DEAD)", .Score = 0, .CAVATValue = 0.1})
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "CD2", .Description = "80-95% (VERY LOW)", .Score = 0, .CAVATValue = 0.2})
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "CD3", .Description = "60-80% (LOW)", .Score = 0, .CAVATValue = 0.4})
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "CD4", .Description = "30-60% (BELOW AVERAGE)", .Score = 0, .CAVATValue = 0.6})
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "CD5", .Description = "10-30% (AVERAGE)", .Score = 0, .CAVATValue = 0.8})
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "CD6", .Description = "0-10% (GOOD)", .Score = 0, .CAVATValue = 1.0})
            [ref].CrownDiebacks.Add(New CrownDieback With {.Key = "-", .Description = "Unspecified", .Score = 0, .CAVATValue = 1.0})
        End If

        XmlDataFile.LoadStatic(Of CrownLightExposure)([ref], myXML, [ref].CrownLightExposures)
        ' Light exposure defaults set only Key, Description and Score, with no CAVATValue.
        If [ref].CrownLightExposures.Count = 0 Then
            [ref].CrownLightExposures.Add(New CrownLightExposure With {.Key = "CLE1", .Description = "1", .Score = 0})
            [ref].CrownLightExposures.Add(New CrownLightExposure With {.Key = "CLE2", .Description = "2", .Score = 0})
            [ref].CrownLightExposures.Add(New CrownLightExposure With {.Key = "CLE3", .Description = "3", .Score = 0})
            [ref].CrownLightExposures.Add(New CrownLightExposure With {.Key = "CLE4", .Description = "4", .Score = 0})
            [ref].CrownLightExposures.Add(New CrownLightExposure With {.Key = "CLE5", .Description = "5", .Score = 0})
            [ref].CrownLightExposures.Add(New CrownLightExposure With {.Key = "-", .Description = "Unspecified", .Score = 0})
        End If

        XmlDataFile.LoadStatic(Of SafeRemainingLifeExpectancy)([ref], myXML, [ref].SafeRemainingLifeExpectancies)
        ' Same fallback rule: these rows are added only when the file had no rows for this table.
        If [ref].SafeRemainingLifeExpectancies.Count = 0 Then
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = "SRLE1", .Description = "80+", .Score = 0, .CAVATValue = 1.0})
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = "SRLE2", .Description = "40-80", .Score = 0, .CAVATValue = 0.95})
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = "SRLE3", .Description = "20-40", .Score = 0, .CAVATValue = 0.8})
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = "SRLE4", .Description = "10-20", .Score = 0, .CAVATValue = 0.55})
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = "SRLE5", .Description = "5-10", .Score = 0, .CAVATValue = 0.3})
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = "SRLE6", .Description = "<5", .Score = 0, .CAVATValue = 0.1})
            [ref].SafeRemainingLifeExpectancies.Add(New SafeRemainingLifeExpectancy With {.Key = " -", .Description = " Unspecified", .Score = 0, .CAVATValue = 0})
        End If

        ' These unqualified calls resolve to the same shared XmlDataFile.LoadStatic(Of T) overload
        ' as the qualified ones.
        LoadStatic(Of LeafType)([ref], myXML, [ref].LeafTypes)
        LoadStatic(Of PestAndDiseaseType)([ref], myXML, [ref].PestAndDiseaseTypes)
        LoadStatic(Of PestAndDisease)([ref], myXML, [ref].PestAndDiseases)
        LoadStatic(Of Potential)([ref], myXML, [ref].Potentials)
        LoadStatic(Of Quality)([ref], myXML, [ref].Qualities)
        LoadStatic(Of Species)([ref], myXML, [ref].Species)

        For Each thisSpecies As Species In [ref].Species
            ' A zero AgingCodeID is replaced with Nothing before the species list is sorted.
            If thisSpecies.AgingCodeID = 0 Then
                thisSpecies.AgingCodeID = Nothing
            End If
        Next
        [ref].Species.Sort()

        XmlDataFile.LoadStatic(Of LandscapeValue)([ref], myXML, [ref].LandscapeValues)

        XmlDataFile.LoadStatic(Of Organisation)([ref], myXML, [ref].Organisations)
        ' organisationPosition counts every organisation in collection order, including those that
        ' keep their key, so a generated key reflects the item's place in the list.
        Dim organisationPosition As Integer = 0
        For Each thisOrganisation As Organisation In [ref].Organisations
            organisationPosition += 1
            ' A key is generated only for an organisation with an empty key, an ID other than 1
            ' and a Description other than "-". For example, Prefix "ORG" at position 3 when the
            ' clock's millisecond is 457 gives "ORG003457"; because the current millisecond is
            ' appended, the same item can get a different key on another run.
            If thisOrganisation.Key = "" AndAlso thisOrganisation.ID <> 1 AndAlso Not thisOrganisation.Description = "-" Then
                thisOrganisation.Key = thisOrganisation.Prefix & organisationPosition.ToString("000") & Now.Millisecond.ToString
            End If
        Next
        LoadStatic(Of ResponsibleTeam)([ref], myXML, [ref].ResponsibleTeams)

        XmlDataFile.LoadStatic(Of RiskRating)([ref], myXML, [ref].RiskRatings)
        For Each oItem As RiskRating In [ref].RiskRatings
            ' A blank inspection frequency unit defaults to "M"; only the empty string is tested
            ' here, unlike the IsNullOrEmpty test used for work priorities below.
            If oItem.InspectionFrequencyTimeUnit = "" Then
                oItem.InspectionFrequencyTimeUnit = "M"
            End If
        Next

        XmlDataFile.LoadStatic(Of TreeRiskZone)([ref], myXML, [ref].TreeRiskZones)
        XmlDataFile.LoadStatic(Of SoilCondition)([ref], myXML, [ref].SoilConditions)
        XmlDataFile.LoadStatic(Of SoilType)([ref], myXML, [ref].SoilTypes)
        XmlDataFile.LoadStatic(Of LocationReferencePoint)([ref], myXML, [ref].LocationReferencePoints)
        XmlDataFile.LoadStatic(Of Visibility)([ref], myXML, [ref].Visibilities)
        XmlDataFile.LoadStatic(Of CommentType)([ref], myXML, [ref].CommentTypes)

        ' oCommentTypes refers to the same collection as [ref].CommentTypes, so items added
        ' through either name appear in both.
        Dim oCommentTypes As CommentType.Collection = [ref].CommentTypes

        Dim hasRisk As Boolean = False
        Dim hasInspection As Boolean = False
        ' One pass fills blank comment areas with "General" and records whether Risk and
        ' Inspection types already exist, so each of those two is added at most once.
        For Each oItem As CommentType In oCommentTypes
            Select Case oItem.CommentArea
                Case ""
                    oItem.CommentArea = "General"
                Case "Risk"
                    hasRisk = True
                Case "Inspection"
                    hasInspection = True
            End Select
        Next
        If Not hasRisk Then oCommentTypes.Add(New CommentType() With {.CommentTypeDescription = "Risks", .CommentTypeKey = "Risk", .AreaType = Comment.CommentAreas.Risk})
        If Not hasInspection Then oCommentTypes.Add(New CommentType() With {.CommentTypeDescription = "Inspection", .CommentTypeKey = "Inspection", .AreaType = Comment.CommentAreas.Inspection})

        LoadStatic(Of Comment)([ref], myXML, [ref].Comments)
        ' The dictionary ignores case, so keys "abc" and "ABC" count as duplicates. Each duplicate
        ' loses its key: an unsaved comment (ID 0) always gives up its key, and when a saved
        ' comment meets an unsaved holder, the holder's key is cleared and the saved comment takes
        ' its place. For example, keys ("K1", ID 0) then ("k1", ID 5) leave the first comment with
        ' an empty key and the second holding "k1".
        Dim scannedKeys As Dictionary(Of String, Comment) = New Dictionary(Of String, Comment)(StringComparer.OrdinalIgnoreCase)
        For Each oComment As Comment In [ref].Comments
            If scannedKeys.ContainsKey(oComment.Key) Then
                If oComment.ID = 0 Then
                    'current record is not saved so lets loose the key
                    oComment.Key = ""
                Else
                    If scannedKeys(oComment.Key).ID = 0 Then
                        'current record is saved but not in th dictionary. Remove the key from the dictionary and replace with current.
                        scannedKeys(oComment.Key).Key = ""
                        scannedKeys(oComment.Key) = oComment
                    Else
                        'both current and dictionary records already exist with keys so just remove the key from the current comment
                        oComment.Key = ""
                    End If
                End If
            Else
                scannedKeys.Add(oComment.Key, oComment)
            End If
        Next

        For Each oComment As Comment In [ref].Comments
            ' CommentTypes is a semicolon list; "Risk; Prune;" splits into "Risk", " Prune" and
            ' "", the empty part is skipped, and names are compared trimmed and lower-cased
            ' against both short name and description.
            Dim types() As String = oComment.CommentTypes.Split(";"c)
            For Each sType As String In types
                If Not String.IsNullOrEmpty(sType.Trim) Then
                    Dim found As Boolean = False
                    For Each oCommentType As CommentType In [ref].CommentTypes
                        ' A type in the comment's own area is checked first in each item; a type
                        ' in the Works area also matches and then moves the comment into the Works
                        ' area.
                        If (oCommentType.AreaType = oComment.CommentArea AndAlso (oCommentType.CommentTypeShortName.ToLower.Trim = sType.ToLower.Trim Or oCommentType.CommentTypeDescription.ToLower.Trim = sType.ToLower.Trim)) Then
                            'already got this one
                            found = True
                            ' Matching type IDs are combined into CommentTypeFlag with a bitwise
                            ' Or, so the IDs act as bits; IDs 4 and 8 give a flag of 12.
                            oComment.CommentTypeFlag = oComment.CommentTypeFlag Or oCommentType.ID
                            Exit For
                        ElseIf (oCommentType.AreaType = Comment.CommentAreas.Works AndAlso (oCommentType.CommentTypeShortName.ToLower.Trim = sType.ToLower.Trim Or oCommentType.CommentTypeDescription.ToLower.Trim = sType.ToLower.Trim)) Then
                            'already got this one
                            found = True
                            oComment.CommentTypeFlag = oComment.CommentTypeFlag Or oCommentType.ID
                            oComment.CommentArea = oCommentType.AreaType
                            Exit For
                        End If
                    Next
                    If Not found Then
                        ' A name with no matching type creates a new type in the comment's area,
                        ' with the name as both short name and description, so later comments with
                        ' the same name then match it.
                        [ref].CommentTypes.Add(New CommentType With {.CommentTypeShortName = sType, .CommentTypeDescription = sType, .AreaType = oComment.CommentArea})
                    End If
                End If
            Next
        Next

        XmlDataFile.LoadStatic(Of TargetArea)([ref], myXML, [ref].TargetAreas)
        ' Default target areas, each with a semicolon list of categories, are added only when the
        ' file has none.
        If [ref].TargetAreas.Count = 0 Then
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Car park", .TargetAreaCategories = "School;Golf course;Church"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Paths", .TargetAreaCategories = "School;Golf course;Church"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Public footpath", .TargetAreaCategories = "Golf course;Church"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Playground", .TargetAreaCategories = "School"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Seating area", .TargetAreaCategories = "School"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Classroom", .TargetAreaCategories = "School"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Play equipment", .TargetAreaCategories = "School"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Forest school", .TargetAreaCategories = "School"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Sports pitch", .TargetAreaCategories = "School"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Tees", .TargetAreaCategories = "Golf course"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Greens", .TargetAreaCategories = "Golf course"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Driving range", .TargetAreaCategories = "Golf course"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Marquee", .TargetAreaCategories = "Golf course"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Wedding barn", .TargetAreaCategories = "Golf course"})
            [ref].TargetAreas.Add(New TargetArea With {.TargetArea = "Gravestones", .TargetAreaCategories = "Church"})
        End If

        XmlDataFile.LoadStatic(Of WorkPurpose)([ref], myXML, [ref].WorkPurposes)
        XmlDataFile.LoadStatic(Of WorkRepeatOption)([ref], myXML, [ref].WorkRepeatOptions)
        XmlDataFile.LoadStatic(Of WorkRecommendedStart)([ref], myXML, [ref].WorkRecommendedStarts)
        XmlDataFile.LoadStatic(Of Obstacle)([ref], myXML, [ref].Obstacles)

        XmlDataFile.LoadStatic(Of WorkPriority)([ref], myXML, [ref].WorkPriorities)
        ' A null or empty priority time unit defaults to "M", and the list is sorted after this
        ' fill.
        For Each oItem As WorkPriority In [ref].WorkPriorities
            If String.IsNullOrEmpty(oItem.WorkPriorityTimeUnit) Then
                oItem.WorkPriorityTimeUnit = "M"
            End If
        Next
        [ref].WorkPriorities.Sort()

        XmlDataFile.LoadStatic(Of BatRoostPotential)([ref], myXML, [ref].BatRoostPotentials)
        XmlDataFile.LoadStatic(Of IncursionPercentage)([ref], myXML, [ref].IncursionPercentages)
        XmlDataFile.LoadStatic(Of FailurePotential)([ref], myXML, [ref].FailurePotentials)
        XmlDataFile.LoadStatic(Of RiskSize)([ref], myXML, [ref].RiskSizes)
        XmlDataFile.LoadStatic(Of RiskTarget)([ref], myXML, [ref].RiskTargets)

        ' ISATRAQCheck runs once all risk tables are loaded and before the three risk lists are
        ' sorted.
        [ref].ISATRAQCheck(False)

        [ref].FailurePotentials.Sort()
        [ref].RiskSizes.Sort()
        [ref].RiskTargets.Sort()

        ' Each survey type's methodology is validated only after the risk collections it may use
        ' are in place.
        For Each oSurveyType As SurveyType In [ref].SurveyTypes
            oSurveyType.ValidateMethodology()
        Next

        XmlDataFile.LoadStatic(Of TreeStatus)([ref], myXML, [ref].TreeStatuses)
        ' A tree status with ID 2 is guaranteed to exist after this step, added with a fixed
        ' description if the file lacks it.
        If [ref].TreeStatuses.ItemByID(2) Is Nothing Then
            [ref].TreeStatuses.Add(New TreeStatus With {.ID = 2, .TreeStatusDescription = "To be removed"})
        End If

        ' These overloads take a per-item loader delegate in addition to the collection.
        XmlDataFile.LoadStatic(Of Site)([ref], myXML, [ref].Sites, AddressOf XmlDataFile.LoadSiteStatic)
        [ref].Sites.Sort()

        XmlDataFile.LoadStatic(Of Area)([ref], myXML, [ref].Areas, AddressOf XmlDataFile.LoadAreaStatic)

        XmlDataFile.LoadStatic(Of QVCCheck)([ref], myXML, [ref].QVCChecks, AddressOf XmlDataFile.LoadQVCCheck)

        XmlDataFile.LoadStatic(Of QVPCheck)([ref], myXML, [ref].QVPChecks, AddressOf XmlDataFile.LoadQVPCheck)

        XmlDataFile.LoadStatic(Of PSVCheck)([ref], myXML, [ref].PSVChecks, AddressOf XmlDataFile.LoadPSVCheck)

        ' Duplicate checks are held off while layer translations load, then run once after the CAD
        ' layers are initialised, so they see the full list.
        [ref].LayerTranslations.SuspendDuplicateChecks = True
        XmlDataFile.LoadStatic(Of LayerTranslation)([ref], myXML, [ref].LayerTranslations, AddressOf XmlDataFile.LoadLayerTranslation)
        [ref].LayerTranslations.SuspendDuplicateChecks = False
        arbDBStatic.Settings.InitialiseCADLayers()
        [ref].LayerTranslations.CheckDuplicates()

        XmlDataFile.LoadStatic(Of RPAStep)([ref], myXML, [ref].RPASteps, AddressOf XmlDataFile.LoadRPAStep)
        ' After sorting, any step whose RangeFrom is 0 takes the previous step's RangeTo, so the
        ' ranges join up. For steps with RangeTo 5 and 10 and both RangeFrom 0, the first stays at
        ' 0 and the second becomes 5.
        [ref].RPASteps.Sort()
        Dim fromValue As Double = 0
        For Each rpaStep As RPAStep In [ref].RPASteps
            If rpaStep.RangeFrom = 0 Then
                rpaStep.RangeFrom = fromValue
            End If
            fromValue = rpaStep.RangeTo
        Next

        XmlDataFile.LoadStatic(Of CommentSummary)([ref], myXML, [ref].CommentSummaries, AddressOf XmlDataFile.LoadCommentSummary)

        ' Each Work without a Works-area comment type of the same description gets one; this runs
        ' after LoadWorks because it reads [ref].Works.
        LoadWorks(myXML, [ref])
        For Each oWork As Work In [ref].Works
            Dim found As Boolean = False
            For Each oCT As CommentType In oCommentTypes
                If oCT.CommentArea = "Works" AndAlso oCT.Description = oWork.Description Then
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                oCommentTypes.Add(New CommentType With {.Description = oWork.Description, .AreaType = Comment.CommentAreas.Works})
            End If
        Next

        ' With 20 or fewer Works comments, one comment text is built for every work, option and
        ' sub-option combination. A work with two options, one with no SubOptions1 and one with 3
        ' SubOptions1 and 2 SubOptions2, yields 1 + 3 × 2 = 7 texts. SubOptions2 belongs to the
        ' option, so every SubOption1 is paired with every SubOption2.
        If [ref].Comments.CommentsByType(Nothing, Comment.CommentAreas.Works).Count <= 20 Then
            Dim oNewCommentList As New Comment.Collection
            ' A single empty TreeSurvey on a new Tree is shared by all generated TreeWork items,
            ' used only to produce their ToComment text.
            Dim oBaseSurvey As New TreeSurvey(New Tree)
            For Each oWork As Work In [ref].Works
                If oWork.Options.Count = 0 Then
                    'this work doesnt have any options to need to add the base
                    Dim oTreeWork As New TreeWork(oBaseSurvey) With {.Work = oWork}
                    oNewCommentList.Add(New Comment With {.CommentTypes = oWork.Description, .CommentDescription = oTreeWork.ToComment, .CommentArea = Comment.CommentAreas.Works})
                Else
                    For Each oOption As WorkOption In oWork.Options
                        If oOption.SubOptions1.Count = 0 Then
                            'this Option doesnt have any options to need to add the base
                            Dim oTreeWork As New TreeWork(oBaseSurvey) With {.Work = oWork, .WorkOption = oOption}
                            oNewCommentList.Add(New Comment With {.CommentTypes = oWork.Description, .CommentDescription = oTreeWork.ToComment, .CommentArea = Comment.CommentAreas.Works})
                        Else
                            For Each oSubOption1 As WorkSubOption In oOption.SubOptions1
                                If oOption.SubOptions2.Count = 0 Then
                                    'this SubOption1 doesnt have any options to need to add the base
                                    Dim oTreeWork As New TreeWork(oBaseSurvey) With {.Work = oWork, .WorkOption = oOption, .SubOption1 = oSubOption1}
                                    oNewCommentList.Add(New Comment With {.CommentTypes = oWork.Description, .CommentDescription = oTreeWork.ToComment, .CommentArea = Comment.CommentAreas.Works})
                                Else
                                    For Each oSubOption2 As WorkSubOption In oOption.SubOptions2
                                        Dim oTreeWork As New TreeWork(oBaseSurvey) With {.Work = oWork, .WorkOption = oOption, .SubOption1 = oSubOption1, .SubOption2 = oSubOption2}
                                        oNewCommentList.Add(New Comment With {.CommentTypes = oWork.Description, .CommentDescription = oTreeWork.ToComment, .CommentArea = Comment.CommentAreas.Works})
                                    Next
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ' Generated texts are matched to existing comments by description alone; a match is
            ' moved into the Works area and given the work's description as its type, and each
            ' unmatched text is added as a new comment.
            For Each oComment As Comment In oNewCommentList
                Dim found As Boolean = False
                For Each oItem As Comment In [ref].Comments
                    If oItem.CommentDescription = oComment.CommentDescription Then
                        'we'll only go for the message text here as at this point the commenttype reference isnt available
                        found = True
                        oItem.CommentArea = Comment.CommentAreas.Works
                        oItem.CommentTypes = oComment.CommentTypes
                    End If
                Next
                If Not found Then
                    [ref].Comments.Add(oComment)
                End If
            Next
            ' This branch always marks the data cleaned, so a save follows whenever the Works
            ' comment count is 20 or fewer.
            StaticDataCleaned = True
        End If

        ' The collected StaticDataCleaned flag decides whether the repaired set is marked dirty
        ' and written back to the file.
        If StaticDataCleaned Then
            [ref].IsDirty = True
            SaveStatic([ref])
        End If

        ' RegisterStaticChanges runs after any save, so it sees the final state of the loaded
        ' data.
        [ref].RegisterStaticChanges()

        myTimer.Finish()

        StaticDataLoaded = True

        isSaving = False

    End Sub


End Class

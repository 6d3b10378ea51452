' Reads and writes the application's static item collections to and from one XML document, mapping
' XML attributes onto item properties by reflection. Loading finds each collection's group element
' by the name a fresh item reports, turns every child element into an item through a load routine,
' and skips later items whose trimmed unique key repeats one already loaded. SaveStatic(ref)
' reloads the file, rewrites every group in a fixed order and saves the file only if no step
' throws. Each collection save first drops empty items, then writes fresh nodes and points each
' item's xmlNode at its new node, which the later survey-type and field passes depend on. The
' shared CommonProperties table is built once and reused for every item type.
Imports System.Device.Location
Imports System.Windows.Media
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Web.Services.Protocols
Imports System.Windows
Imports System.Text

Partial Public Class XmlDataFile

    ''' <summary>
    ''' Attribute on a field's child nodes that names the survey type the child belongs to.
    ''' </summary>
    Private Const XML_SURVEY_TYPE = "SurveyType"
    ''' <summary>
    ''' Attribute read on load to set IsBroadleaf; only the value "B" counts as true.
    ''' </summary>
    Private Const XML_TREE_CATEGORY = "Cat"

    ''' <summary>
    ''' Set True for the duration of SaveStatic(ref) and cleared at its end.
    ''' </summary>
    Private Shared isSaving As Boolean

    ''' <summary>
    ''' Reads the ID attribute and the attribute named by the item's XMLKey; when the key attribute
    ''' is missing or empty, the ID text is used as the key. The numeric ID is stored only when the
    ''' ID text is numeric, so an ID such as "P12" leaves item.ID untouched and sets only Key.
    ''' </summary>
    Private Shared Sub GetID(ByVal item As IQStaticItem, ByVal itemNode As XmlNode)

        Dim sID = GetAttribute(itemNode, "ID")
        Dim sKey = GetAttribute(itemNode, item.XMLKey)
        If sKey = "" Then sKey = sID
        If IsNumeric(sID) = True Then
            item.ID = CInt(sID)
            item.Key = sKey
        ElseIf item.Prefix > "" AndAlso IsNumeric(sID.ToLower.Replace(item.Prefix.ToLower, "")) Then
            item.Key = sKey
        Else
            item.Key = sKey
        End If

    End Sub


    ''' <summary>
    ''' This does nothing unless the reference is dirty. A failure inside the Try is logged, and the
    ''' document is not written and the reference stays dirty.
    ''' </summary>
    Public Shared Sub SaveStatic(ByVal ref As arbDBStatic)

        ' A clean reference returns at once, so neither the file nor the collections are touched.
        If ref.IsDirty = False Then Exit Sub

        isSaving = True
        'preprocess

        Dim doc As New Xml.XmlDocument()
        doc.Load(ref.ArbStaticFile)
        ' Gives the document an arbEvolve root when it has none, so a root exists before any group
        ' is written.
        If doc.DocumentElement Is Nothing Then doc.AppendChild(doc.CreateElement("arbEvolve"))

        Try

            ' ArbEvolveSettings is rebuilt from the values of OurSettings on every save, so the
            ' settings group written later reflects OurSettings rather than whatever that list
            ' held before.
            ref.ArbEvolveSettings.Clear()
            For Each v As ArbEvolveSetting In ref.OurSettings.Values
                ref.ArbEvolveSettings.Add(v)
            Next

            ref.Fields.ValidateDependentFields()

            ' Survey types are written first so that each st.xmlNode below is its node in this
            ' document, under which the Description and Survey children are rebuilt.
            SaveStatic(Of SurveyType)(doc, ref.SurveyTypes)
            For Each st In ref.SurveyTypes
                Dim surveyNode As XmlNode
                ' Makes st.xmlNode hold exactly one Description element. It is created when
                ' absent; otherwise the earliest extras are deleted until one remains, so three
                ' Description elements lose the first two. It is then emptied so the questions are
                ' written from scratch.
                If st.xmlNode.SelectNodes("Description").Count = 0 Then
                    surveyNode = st.xmlNode.OwnerDocument.CreateElement("Description")
                    st.xmlNode.AppendChild(surveyNode)
                Else
                    While st.xmlNode.SelectNodes("Description").Count <> 1
                        st.xmlNode.RemoveChild(st.xmlNode.SelectNodes("Description")(0))
                    End While
                    surveyNode = st.xmlNode.SelectNodes("Description")(0)
                End If
                While surveyNode.ChildNodes.Count <> 0
                    surveyNode.RemoveChild(surveyNode.ChildNodes(0))
                End While
                For Each qs In st.DescriptionDefinition
                    ' Each question gets a fresh node, because an empty existing-node list is
                    ' passed. It is written with the three-argument writer, which also receives
                    ' the whole definition list.
                    Dim itmNode = CreateItem(New List(Of XmlNode), qs, doc)
                    SaveStatic(Of RiskAssessmentQuestion)(itmNode, qs, st.DescriptionDefinition)
                    surveyNode.AppendChild(itmNode)
                Next

                ' Same single-element rebuild for the Survey element, reusing the surveyNode
                ' variable.
                If st.xmlNode.SelectNodes("Survey").Count = 0 Then
                    surveyNode = st.xmlNode.OwnerDocument.CreateElement("Survey")
                    st.xmlNode.AppendChild(surveyNode)
                Else
                    While st.xmlNode.SelectNodes("Survey").Count <> 1
                        st.xmlNode.RemoveChild(st.xmlNode.SelectNodes("Survey")(0))
                    End While
                    surveyNode = st.xmlNode.SelectNodes("Survey")(0)
                End If
                While surveyNode.ChildNodes.Count <> 0
                    surveyNode.RemoveChild(surveyNode.ChildNodes(0))
                End While
                For Each qs In st.SurveyDefinition
                    Dim itmNode = CreateItem(New List(Of XmlNode), qs, doc)
                    SaveStatic(Of RiskAssessmentQuestion)(itmNode, qs, st.SurveyDefinition)
                    surveyNode.AppendChild(itmNode)
                Next

            Next


            ' Fields are saved before this pass so that f.xmlNode is the node just created in doc.
            ' Survey-type child nodes are then matched, updated and pruned under it.
            SaveStatic(Of Field)(doc, ref.Fields)
            For Each f In ref.Fields

                ' Rebinds each survey-type entry to the first child of the field node whose
                ' SurveyType attribute equals that survey type's key, or to Nothing when no child
                ' matches.
                For Each tf In f.Field_SurveyTypeFields
                    tf.xmlNode = Nothing
                    For Each n As XmlNode In f.xmlNode.ChildNodes
                        If GetAttribute(n, XML_SURVEY_TYPE) = tf.SurveyType.Key Then
                            tf.xmlNode = n
                            Exit For
                        End If
                    Next
                Next

                Dim colSurveys As New List(Of String)
                For Each tf In f.Field_SurveyTypeFields
                    ' Only entries with a RequiredFieldID above zero are kept. For those, a node
                    ' is created when none was found or when the found node belongs to another
                    ' document, and its four attributes are rewritten. Entries at zero or below
                    ' add no survey type to colSurveys, so any existing child for them is removed
                    ' below.
                    If tf.RequiredFieldID > 0 Then
                        If tf.xmlNode Is Nothing OrElse tf.xmlNode.OwnerDocument IsNot f.xmlNode.OwnerDocument Then
                            tf.xmlNode = CreateXMLNode(tf, f.xmlNode)
                        End If
                        colSurveys.Add(tf.SurveyType.Key)
                        SetAttribute(tf.xmlNode, XML_SURVEY_TYPE, tf.SurveyType.Key)
                        SetAttribute(tf.xmlNode, "RequiredFieldID", tf.RequiredFieldID)
                        SetAttribute(tf.xmlNode, "Label", tf.Label)
                        SetAttribute(tf.xmlNode, "SortOrder", tf.SortOrder)
                    End If
                Next

                ' Marks children for deletion: any whose survey type is not in colSurveys, plus,
                ' for each kept child, every other sibling with the same survey type. With
                ' children typed A, B, A and colSurveys holding only A, the B child and the second
                ' A are removed. Deletion waits until the scan ends because removing nodes while
                ' enumerating ChildNodes would disturb the enumeration.
                Dim colRemove As New List(Of XmlNode)
                For Each n As XmlNode In f.xmlNode.ChildNodes
                    If colSurveys.Contains(GetAttribute(n, XML_SURVEY_TYPE)) = False Then
                        colRemove.Add(n)
                    ElseIf colRemove.Contains(n) = False Then
                        For Each i2 As XmlNode In f.xmlNode.ChildNodes
                            If i2 IsNot n Then
                                ' Prefixing "" makes a Nothing attribute value compare as an empty
                                ' string.
                                If "" & GetAttribute(n, XML_SURVEY_TYPE) = "" & GetAttribute(i2, XML_SURVEY_TYPE) AndAlso colRemove.Contains(i2) = False Then
                                    colRemove.Add(i2)
                                End If
                            End If
                        Next
                    End If
                Next

                For Each rm In colRemove
                    f.xmlNode.RemoveChild(rm)
                Next
            Next

            ' Each of these calls also removes that collection's empty items from memory, not only
            ' from the file.
            SaveStatic(Of TreeType)(doc, ref.TreeTypes)
            SaveStatic(Of Age)(doc, ref.Ages)
            SaveStatic(Of AgeCategory)(doc, ref.AgeCategories)
            SaveStatic(Of ArbEvolveSetting)(doc, ref.ArbEvolveSettings)
            SaveStatic(Of Attribute)(doc, ref.Attributes)
            SaveStatic(Of Ownership)(doc, ref.Ownerships)
            SaveStatic(Of Physiology)(doc, ref.Physiologies)
            SaveStatic(Of Category)(doc, ref.Categories)
            SaveStatic(Of CulturalValue)(doc, ref.CulturalValues)
            SaveStatic(Of SubCategory)(doc, ref.SubCategories)
            SaveStatic(Of DbHHeight)(doc, ref.DbHHeights)
            SaveStatic(Of EnquiryType)(doc, ref.EnquiryTypes)
            SaveStatic(Of RiskAssessmentQuestion)(doc, ref.RiskAssessmentQuestions)
            SaveStatic(Of Weather)(doc, ref.Weathers)
            SaveStatic(Of User)(doc, ref.Users)
            SaveStatic(Of CompassDirection)(doc, ref.CompassDirections)
            SaveStatic(Of Structural)(doc, ref.Structurals)
            SaveStatic(Of Form)(doc, ref.Forms)
            SaveStatic(Of GroundCover)(doc, ref.GroundCovers)
            SaveStatic(Of PlantType)(doc, ref.PlantTypes)
            SaveStatic(Of WaterDemand)(doc, ref.WaterDemands)
            SaveStatic(Of CrownMissing)(doc, ref.CrownMissings)
            SaveStatic(Of CrownDieback)(doc, ref.CrownDiebacks)
            SaveStatic(Of CrownLightExposure)(doc, ref.CrownLightExposures)
            SaveStatic(Of SafeRemainingLifeExpectancy)(doc, ref.SafeRemainingLifeExpectancies)

            SaveStatic(Of LeafType)(doc, ref.LeafTypes)
            SaveStatic(Of Organisation)(doc, ref.Organisations)
            SaveStatic(Of RiskRating)(doc, ref.RiskRatings)

            SaveStatic(Of TreeRiskZone)(doc, ref.TreeRiskZones)
            SaveStatic(Of SoilCondition)(doc, ref.SoilConditions)

            SaveStatic(Of PestAndDiseaseType)(doc, ref.PestAndDiseaseTypes)
            SaveStatic(Of PestAndDisease)(doc, ref.PestAndDiseases)

            SaveStatic(Of SoilType)(doc, ref.SoilTypes)
            SaveStatic(Of Potential)(doc, ref.Potentials)

            SaveStatic(Of ResponsibleTeam)(doc, ref.ResponsibleTeams)
            SaveStatic(Of Quality)(doc, ref.Qualities)

            ' Species with no English name take the Latin name before the species group is
            ' written; empty species are skipped.
            For Each sp In ref.Species
                If String.IsNullOrWhiteSpace(sp.SpeciesEnglish) AndAlso sp.IsEmpty = False Then
                    sp.SpeciesEnglish = sp.SpeciesLatin
                End If
            Next

            SaveStatic(Of Species)(doc, ref.Species)

            SaveStatic(Of LandscapeValue)(doc, ref.LandscapeValues)
            SaveStatic(Of LocationReferencePoint)(doc, ref.LocationReferencePoints)

            SaveStatic(Of Visibility)(doc, ref.Visibilities)
            SaveStatic(Of CommentType)(doc, ref.CommentTypes)
            SaveStatic(Of Comment)(doc, ref.Comments)
            SaveStatic(Of TargetArea)(doc, ref.TargetAreas)
            SaveStatic(Of WorkPurpose)(doc, ref.WorkPurposes)
            SaveStatic(Of WorkRepeatOption)(doc, ref.WorkRepeatOptions)
            SaveStatic(Of WorkRecommendedStart)(doc, ref.WorkRecommendedStarts)
            SaveStatic(Of Obstacle)(doc, ref.Obstacles)
            SaveStatic(Of WorkPriority)(doc, ref.WorkPriorities)
            SaveStatic(Of BatRoostPotential)(doc, ref.BatRoostPotentials)
            SaveStatic(Of IncursionPercentage)(doc, ref.IncursionPercentages)
            SaveStatic(Of FailurePotential)(doc, ref.FailurePotentials)
            SaveStatic(Of RiskSize)(doc, ref.RiskSizes)
            SaveStatic(Of RiskTarget)(doc, ref.RiskTargets)
            SaveStatic(Of TreeStatus)(doc, ref.TreeStatuses)
            ' LayerTranslations, Sites and Areas pass their own per-item writers instead of the
            ' default one.
            SaveStatic(Of LayerTranslation)(doc, ref.LayerTranslations, AddressOf SaveLayerTranslation)

            SaveStatic(Of QVCCheck)(doc, ref.QVCChecks)
            SaveStatic(Of QVPCheck)(doc, ref.QVPChecks)
            SaveStatic(Of PSVCheck)(doc, ref.PSVChecks)
            SaveStatic(Of CommentSummary)(doc, ref.CommentSummaries)

            SaveStatic(Of Site)(doc, ref.Sites, AddressOf SaveSiteStatic)
            SaveStatic(Of Area)(doc, ref.Areas, AddressOf SaveAreaStatic)

            SaveWorks(doc, ref)

            ' The file is written only after every group has been built. An exception anywhere
            ' before this leaves the file unchanged and IsDirty still True, because the catch only
            ' logs.
            doc.Save(ref.ArbStaticFile)

            ref.IsDirty = False

        Catch ex As Exception
            EH.Log(ex)
        End Try

        ' Reached whether the Try completed or its exception was logged, so the flag is cleared in
        ' both cases.
        isSaving = False
    End Sub

#Region "Properties"

    Private Shared _CommonProperties As XMLProperty.Collection

    ''' <summary>
    ''' Built on first use and then shared by every item type. Each entry pairs an XML attribute
    ''' name with a property name. StaticProperties drops any entry whose property the type lacks,
    ''' so one table can serve all types.
    ''' </summary>
    Private Shared ReadOnly Property CommonProperties As XMLProperty.Collection
        Get

            If _CommonProperties Is Nothing Then

                _CommonProperties = New XMLProperty.Collection

                _CommonProperties.Add("Type", "Type")
                _CommonProperties.Add("Short", "ShortName")
                _CommonProperties.Add("UserID", "UserLogin")

                _CommonProperties.Add("UltHeight", "UltimateHeight")
                _CommonProperties.Add("AgeCode", "AgingCodeID")
                _CommonProperties.Add("SurveyTypes", "SurveyTypes")
                _CommonProperties.Add("Reqd", "RequiredOn")
                _CommonProperties.Add("Colour", "Colour")
                _CommonProperties.Add("IsActivated", "IsActivated")
                _CommonProperties.Add("InspectionFrequencyTimeUnit", "InspectionFrequencyTimeUnit")
                _CommonProperties.Add("InspectionFrequencyTimeQuantity", "InspectionFrequencyTimeQuantity")
                _CommonProperties.Add("RedStatusDays", "RedStatusDays")
                _CommonProperties.Add("AmberStatusDays", "AmberStatusDays")

                _CommonProperties.Add("AutoMaxTrunk", "DefaultMaximumTrunkSize")
                _CommonProperties.Add("Etiolated", "DefaultEtiolated")

                'These should probably be specific
                _CommonProperties.Add("Link", "Link")
                _CommonProperties.Add("XLDesc", "XLDesc")
                _CommonProperties.Add("TimeUnit", "WorkPriorityTimeUnit")
                _CommonProperties.Add("TimeQuantity", "WorkPriorityTimeQuantity")

                _CommonProperties.Add("Score", "Score") 'Some things ("BatRoostPotential") need to remove this
                _CommonProperties.Add("Value", "SettingValue")
                _CommonProperties.Add("CAVATValue", "CAVATValue")

                _CommonProperties.Add("IsDeleted", "IsDeleted")

                _CommonProperties.Add("Area", "Area")
                _CommonProperties.Add("MethodologyKey", "MethodologyKey")
                _CommonProperties.Add("SortOrder", "SortOrder")


                _CommonProperties.Add("DBTS", XML_TREE_TIMESTAMP)
                _CommonProperties.Add("CreatedBy", "CreatedByUserID")
                _CommonProperties.Add("Created", "CreatedDate")
                _CommonProperties.Add("ModifiedBy", "ModifiedByUserID")
                _CommonProperties.Add("Modified", "ModifiedDate")

            End If

            Return _CommonProperties
        End Get
    End Property

#End Region


#Region "Load Static"


    Private Shared Sub LoadStatic(Of T As {IQStaticItem, New})(ByVal ref As arbDBStatic, ByVal doc As XmlDocument, ByVal col As IQStaticItem.Collection(Of T))
        ' Invoke blocks until the clear has run on the application dispatcher's thread. The
        ' overload below then clears the collection again on the calling thread before loading.
        Application.Current.Dispatcher.Invoke(Sub() col.Clear())
        LoadStatic(Of T)(ref, doc, col, AddressOf LoadStatic(Of T))
    End Sub


    Private Shared Sub LoadStatic(Of T As {IQStaticItem, New})(ByVal ref As arbDBStatic, ByVal doc As XmlDocument, ByVal col As IQStaticItem.Collection(Of T), ByVal loadRoutine As dfLoadStatic(Of T))
        ' A new T is created only to read the group element name its type reports.
        Dim nodeName = CType(New T, T).XMLGroupName

        col.Clear()

        ' GetElementsByTagName matches elements with that name at any depth, and the items from
        ' every match are appended to the same collection.
        For Each n As XmlNode In doc.GetElementsByTagName(nodeName)

            For Each itmNode As XmlNode In n.ChildNodes
                LoadStatic(ref, itmNode, col, loadRoutine)
            Next
        Next


        ' Leaves change notification enabled once the whole group has loaded.
        col.SupressNotify = False
    End Sub

    ''' <summary>
    ''' Loads items from the direct children of the given node rather than from named groups, using
    ''' the default per-item reader.
    ''' </summary>
    Private Shared Sub LoadStatic(Of T As {IQStaticItem, New})(ByVal ref As arbDBStatic, ByVal node As XmlNode, ByVal col As IQStaticItem.Collection(Of T))
        Dim nodeName = CType(New T, T).XMLGroupName

        col.Clear()

        For Each itmNode As XmlNode In node.ChildNodes
            LoadStatic(ref, itmNode, col, AddressOf LoadStatic(Of T))
        Next


        col.SupressNotify = False
    End Sub

    ''' <summary>
    ''' Comment nodes are skipped. Every other child becomes an item through loadRoutine and is
    ''' added to the collection unless a duplicate check rejects it.
    ''' </summary>
    Private Shared Sub LoadStatic(Of T As {IQStaticItem, New})(ByVal ref As arbDBStatic, ByVal itm As XmlNode, ByVal col As IQStaticItem.Collection(Of T), ByVal loadRoutine As dfLoadStatic(Of T))
        If TypeOf itm Is XmlComment Then Exit Sub

        Dim a = loadRoutine(ref, itm)

        ' An item keyed "-" gets SortOrder 9999, overriding any value read from the file.
        If a.Key = "-" Then
            a.SortOrder = 9999
        End If

        Dim itmFound = False
        ' For IUniqueKey types, keys are compared trimmed and ignoring case, and the later item is
        ' discarded. For example, " Oak " is not added after "oak". Items of other types are
        ' always added.
        If TypeOf a Is IUniqueKey Then
            For Each i As IUniqueKey In col
                If String.Compare(i.UniqueKey.Trim, CType(a, IUniqueKey).UniqueKey.Trim, True) = 0 Then
                    itmFound = True
                    Exit For
                End If
            Next
        End If
        If itmFound = False Then
            col.Add(a)
        End If
    End Sub


    ''' <summary>
    ''' Maps attribute names to PropertyInfo for T. Common entries come first, then the type's own
    ''' SpecificProperties, and names with no matching property on T are left out.
    ''' </summary>
    Private Shared Function StaticProperties(Of T As {IQStaticItem, New})() As Dictionary(Of String, PropertyInfo)
        Dim _staticTemplate As New T
        Dim colXMLProperties As New Dictionary(Of String, PropertyInfo)

        For Each item In CommonProperties
            Dim p = _staticTemplate.GetType.GetProperty(item.PropertyName)
            If p IsNot Nothing Then
                colXMLProperties.Add(item.AttributeName, p)
            End If
        Next

        If _staticTemplate.SpecificProperties IsNot Nothing Then
            For Each item In _staticTemplate.SpecificProperties
                Dim p = _staticTemplate.GetType.GetProperty(item.PropertyName)
                If p IsNot Nothing Then
                    ' Dictionary.Add throws on a repeated attribute name. A type's specific
                    ' properties must therefore not reuse a common attribute name that also
                    ' resolves on that type.
                    colXMLProperties.Add(item.AttributeName, p)
                End If
            Next
        End If
        Return colXMLProperties
    End Function

    ''' <summary>
    ''' Builds one item from an element. The attribute map is rebuilt on every call. Desc,
    ''' IsDefault, ID/Key and the broadleaf flag are set directly, and then each mapped attribute is
    ''' read with a reader chosen by the property's type.
    ''' </summary>
    Private Shared Function LoadStatic(Of T As {IQStaticItem, New})(ByVal ref As arbDBStatic, ByVal itemNode As XmlNode) As T

        'Load up our collection of xml properties
        Dim colXMLProperties = StaticProperties(Of T)()

        Dim i As New T
        i.xmlNode = itemNode
        i.Description = GetAttribute(itemNode, "Desc")

        i.IsDefault = GetAttributeBoolean(itemNode, "IsDefault")

        Dim vT As T = i

        GetID(vT, itemNode)

        Dim p = vT.GetType.GetProperty("Type")
        '[Broadleaf/Coniferous] - Buffers
        p = vT.GetType.GetProperty("IsBroadleaf")
        ' Only types that have an IsBroadleaf property get it; it is set True when the Cat
        ' attribute is exactly "B".
        If p IsNot Nothing Then p.SetValue(vT, GetAttribute(itemNode, XML_TREE_CATEGORY) = "B")

        For Each k In colXMLProperties.Keys
            If colXMLProperties(k) Is Nothing Then
                Continue For

            ElseIf colXMLProperties(k).PropertyType Is GetType(Double) Then
                colXMLProperties(k).SetValue(vT, GetAttributeDouble(itemNode, k))

            ElseIf colXMLProperties(k).PropertyType Is GetType(Integer) Then
                colXMLProperties(k).SetValue(vT, GetAttributeInteger(itemNode, k))

            ElseIf colXMLProperties(k).PropertyType Is GetType(Integer?) Then
                colXMLProperties(k).SetValue(vT, GetAttributeIntegerNullable(itemNode, k))

            ElseIf colXMLProperties(k).PropertyType Is GetType(Boolean) Then
                colXMLProperties(k).SetValue(vT, GetAttributeBoolean(itemNode, k))

            ElseIf colXMLProperties(k).PropertyType Is GetType(DateTime?) Then
                colXMLProperties(k).SetValue(vT, GetAttributeDateNullable(itemNode, k))

            ElseIf colXMLProperties(k).PropertyType Is GetType(DateTime) Then
                Dim a = GetAttributeDate(itemNode, k)
                ' A CreatedDate or ModifiedDate that reads as DateTime.MinValue is replaced with
                ' the current local time. Other DateTime properties keep MinValue.
                If a = DateTime.MinValue AndAlso colXMLProperties(k).Name = "CreatedDate" Then
                    a = Now
                End If
                If a = DateTime.MinValue AndAlso colXMLProperties(k).Name = "ModifiedDate" Then
                    a = Now
                End If
                colXMLProperties(k).SetValue(vT, a)

            ElseIf colXMLProperties(k).PropertyType Is GetType(Color) Then
                colXMLProperties(k).SetValue(vT, GetAttributeColour(itemNode, k))

            ElseIf colXMLProperties(k).PropertyType Is GetType(Byte()) Then
                colXMLProperties(k).SetValue(vT, GetAttributeByteArray(itemNode, k))

            Else
                'Since we can't cater for every Type, just try to set it
                ' Ignoring this exeption just causes unknow properties toe be ignored
                Try
                    ' Any other property type is given the raw attribute text. If the setter
                    ' rejects that text, the exception is swallowed and the property keeps the
                    ' value the new item started with.
                    colXMLProperties(k).SetValue(vT, GetAttribute(itemNode, k))
                Catch ex As Exception
                    If EH.IsAccordPC Then Stop
                End Try

            End If
        Next


        Return vT
    End Function


#End Region
#Region "Save Static"

    ''' <summary>
    ''' Records an item under its UniqueKey in dic. When the key is already present, the key is
    ''' instead appended to sb on a new line, and the first item stays in the dictionary.
    ''' </summary>
    Private Shared Sub SaveStaticCheckDuplicate(Of T As {IQItem, New})(ByVal dic As Dictionary(Of String, T), ByVal sb As StringBuilder, ByVal itm As IUniqueKey)
        If dic.ContainsKey(itm.UniqueKey) Then
            sb.Append(vbNewLine & itm.UniqueKey)
        Else
            dic.Add(itm.UniqueKey, CType(itm, T))
        End If
    End Sub

    Private Shared Sub SaveStatic(Of T As {IQStaticItem, New})(ByVal doc As XmlDocument, ByVal col As IQStaticItem.Collection(Of T))
        ' Wraps the default per-item writer in a dsSaveStatic delegate, so all collections go
        ' through the same group-writing path.
        SaveStatic(Of T)(doc, col, New dsSaveStatic(Of T)(AddressOf SaveStatic))
    End Sub

    Private Shared Sub SaveStatic(Of T As {IQStaticItem, New})(ByVal doc As XmlDocument, ByVal col As IQStaticItem.Collection(Of T), ByVal saveRoutine As dsSaveStatic(Of T))

        Dim nodeName = (New T).XMLGroupName

        'setup group
        Dim elExisting As New List(Of XmlNode)
        ' elExisting is passed to CreateGroup and then to CreateItem for every item, so both work
        ' on one shared list.
        Dim groupNode = CreateGroup(doc, nodeName, elExisting)

        Dim tmpListForDeleting As New List(Of T)
        For Each itm As T In col
            ' Empty items are removed from the live collection, not just left unwritten, unless
            ' they are flagged DoNotSave.
            If itm.IsEmpty And (Not itm.DoNotSave) Then tmpListForDeleting.Add(itm)
        Next
        For Each v As T In tmpListForDeleting
            col.Remove(v)
        Next

        ' For unique-key types, the collection and the removed items go through a further
        ' two-argument pass before anything is written.
        If TypeOf New T Is IUniqueKey Then
            SaveStatic(Of T)(col, tmpListForDeleting)
        End If


        For Each itm In col
            ' DoNotSave items are not written and keep whatever xmlNode they had before.
            If itm.DoNotSave Then Continue For
            Dim itmNode = CreateItem(elExisting, itm, doc)

            groupNode.AppendChild(itmNode)

            saveRoutine(itmNode, itm, col)
            ' xmlNode is set after the writer runs, so the writer receives the new node as itmNode
            ' while itm.xmlNode still holds the old one. Afterwards the survey and field passes in
            ' SaveStatic(ref) find each item's node in this document.
            itm.xmlNode = itmNode
        Next

    End Sub


    ''' <summary>
    ''' Assigns a key only when Key is empty or "0". It uses the item's Prefix, or "K" when there is
    ''' none, followed by the smallest number from 1 upward not already taken in the collection.
    ''' With keys K1, K2 and K4 present, the item gets K3.
    ''' </summary>
    Public Shared Sub SaveStaticKey(Of T As {IQStaticItem, New})(ByVal itm As T, ByVal col As IQStaticItem.Collection(Of T))

        If String.IsNullOrEmpty(itm.Key) Or itm.Key = "0" Then
            Dim sKey = 0

            Dim sFind = "K"
            If Not String.IsNullOrEmpty(itm.Prefix) Then sFind = itm.Prefix
            Dim itmFound As Boolean
            Do
                itmFound = False
                sKey += 1

                For Each i In col
                    If i.Key = sFind & sKey Then
                        itmFound = True
                        Exit For
                    End If
                Next

            Loop While itmFound = True

            ' The loop exits on the first number no item uses, so the assigned key is unused at
            ' the moment of assignment.
            itm.Key = sFind & sKey


        End If

    End Sub


#End Region

End Class

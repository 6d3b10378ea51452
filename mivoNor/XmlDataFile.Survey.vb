Imports System.IO
Imports System.Xml

Partial Public Class XmlDataFile

#Region "Tree survey attributes"
    Private Const XML_TREE_RCS As String = "RCS"
    Private Const XML_TREE_RCS_FROM As String = "RCSF"
    Private Const XML_TREE_CH As String = "CH"
    Private Const XML_TREE_CB As String = "CB"
    Private Const XML_TREE_AGE As String = "Age"
    Private Const XML_TREE_PHYSIOLOGY As String = "Phy"
    Private Const XML_TREE_PHYSIOLOGY_STEM As String = "PhyS"
    Private Const XML_TREE_PHYSIOLOGY_BASAL As String = "PhyB"
    Private Const XML_TREE_STRUCTURE As String = "Str"
    Private Const XML_TREE_FORM As String = "Form"
    Private Const XML_TREE_POTENTIAL As String = "Pot"
    Private Const XML_TREE_VISIBILITY As String = "Vis"
    Private Const XML_TREE_CONSERVATION As String = "Cons"
    Private Const XML_TREE_HISTORICAL As String = "Hist"
    Private Const XML_TREE_COMMEMORATIVE As String = "Comm"
    Private Const XML_TREE_SOILCONDITION As String = "Soil"
    Private Const XML_TREE_QUALITY As String = "Qual"
    Private Const XML_TREE_VALUE As String = "Val"
    Private Const XML_TREE_HR_FAILURE As String = "HRF"
    Private Const XML_TREE_HR_SIZE As String = "HRS"
    Private Const XML_TREE_HR_TARGET As String = "HRT"
    Private Const XML_TREE_DISTANCETOBUILDING As String = "DTB"
    Private Const XML_TREE_DISTANCETOTARGET As String = "DTT"
    Private Const XML_TREE_GROUNDCOVER As String = "GC"
    Private Const XML_TREE_CROWNMISSING As String = "CM"
    Private Const XML_TREE_CROWNDIEBACK As String = "CD"
    Private Const XML_TREE_CROWNLIGHTEXPOSURE As String = "CLE"
    Private Const XML_TREE_SAFEREMAININGLIFEEXPECTANCY As String = "SRLE"
    Private Const XML_TREE_BATROOST As String = "Bat"
    Private Const XML_TREE_CANOPY_INCURSION_PERCENT As String = "CIP"
    Private Const XML_TREE_CANOPY_INCURSIONS As String = "CI"
    Private Const XML_TREE_RPA_INCURSION_PERCENT As String = "RIP"
    Private Const XML_TREE_RPA_INCURSIONS As String = "RI"
#End Region

    Public Shared Event Saving As SavingEventHandler
    ''' <summary>Saves and summary reads of survey files are serialised on this (the main window).</summary>
    Public Shared Property Lock As Object = New Object
    Public Shared Property StaticDataLoaded As Boolean

    Public Shared ReadOnly Property IsTablet As Boolean
        Get
            Return System.Windows.Input.Tablet.TabletDevices.Cast(Of System.Windows.Input.TabletDevice).Any(Function(d) d.Type = System.Windows.Input.TabletDeviceType.Touch)
        End Get
    End Property

    ''' <summary>
    ''' File layout: a root element holding the Survey header (custom comment, target area and
    ''' recommendation lists under it), the Site (its TPOs, conservation areas and trees under it)
    ''' and the Road list. With saveTrees every loaded tree is written as well (callers pass True
    ''' after changing many trees); otherwise only the trees SaveTree wrote one by one. The file is
    ''' written when the document changed or ForceSave is set.
    ''' </summary>
    Public Shared Sub SaveSurveyToFile(survey As Survey, saveTrees As Boolean)
        If survey Is Nothing OrElse survey.SuspendSaving Then Exit Sub
        SyncLock Lock
            RaiseEvent Saving(survey, EventArgs.Empty)
            If String.IsNullOrEmpty(survey.SurveyFile) Then survey.SurveyFile = survey.DefaultSurveyFile
            If survey.xmlDoc Is Nothing Then
                Dim doc As New XmlDocument
                If File.Exists(survey.SurveyFile) Then doc.Load(survey.SurveyFile) Else doc.AppendChild(doc.CreateElement("arbEvolve"))
                survey.xmlDoc = doc
            End If
            Dim root As XmlNode = survey.xmlDoc.DocumentElement
            If survey.xmlNode Is Nothing OrElse survey.xmlNode.OwnerDocument IsNot survey.xmlDoc Then survey.xmlNode = If(root("Survey"), CreateXMLNode("Survey", root))
            If survey.Site.xmlNode Is Nothing OrElse survey.Site.xmlNode.OwnerDocument IsNot survey.xmlDoc Then survey.Site.xmlNode = If(root("Site"), CreateXMLNode(survey.Site, survey.xmlDoc))

            Dim node As XmlNode = survey.xmlNode
            SaveIDs(node, survey.ID, survey.TS, survey.SurveyGUID)
            SetAttribute(node, "JobNo", survey.JobNo)
            SetAttribute(node, "SurveyDate", survey.SurveyDate)
            SetAttribute(node, "SurveyDateTo", survey.SurveyDateTo)
            SetAttribute(node, "InstructionDate", survey.InstructionDate)
            SetAttribute(node, XML_SURVEY_TYPE, survey.SurveyType)
            SetAttribute(node, "Surveyor", survey.Surveyor)
            SetAttribute(node, "Weather", survey.Weather)
            SetAttribute(node, "LeafType", survey.LeafType)
            SetAttribute(node, "HandS", survey.HandS)
            SetAttribute(node, "NextVisit", survey.NextVisit)
            SetAttribute(node, "IsReSurvey", survey.IsReSurvey)
            SetAttribute(node, "IsSynchronised", survey.IsSynchronised)
            SetAttribute(node, "MapScaleFactor", survey.MapScaleFactor)
            AttributeState(node, "PhotosTaken") = survey.PhotosTaken
            AttributeState(node, "SiteAgentInformed") = survey.SiteAgentInformed
            AttributeState(node, "OperativesInformed") = survey.OperativesInformed
            AttributeState(node, "ActionsHalted") = survey.ActionsHalted

            SaveSite(survey.Site.xmlNode, survey.Site)
            For Each item As TPO In survey.Site.TPOs
                Save(item)
            Next
            For Each item As ConservationArea In survey.Site.ConservationAreas
                Save(item)
            Next
            ' Trees and custom lists are in memory only once LoadTrees has run.
            If Not survey.HasTreesToLoad Then
                If saveTrees AndAlso survey.Trees IsNot Nothing Then
                    For Each item As Tree In survey.Trees.ToList
                        SaveTree(survey, item)
                    Next
                    survey.LastFullSave = Now
                End If
                SaveCustomComments(survey)
                SaveCustomTargetAreas(survey)
                SaveCustomRecommendations(survey)
                SaveCustomLocations(survey)
            End If
            survey.NoOfTrees = survey.xmlDoc.GetElementsByTagName(XML_NODE_TREE).Count

            If survey.IsDirty OrElse survey.ForceSave Then
                ' One backup an hour of the file as it was before this save.
                If survey.LastBackUpSave < Now.AddHours(-1) Then CreateBackUp(survey)
                Directory.CreateDirectory(Path.GetDirectoryName(survey.SurveyFile))
                survey.xmlDoc.Save(survey.SurveyFile)
                survey.IsDirty = False
                survey.SurveyFileTimeStamp = Now
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reads the survey header and its site from the survey file, counts the trees without loading
    ''' them and leaves them for LoadTrees. A file that is not well-formed XML throws
    ''' SurveyFileCorruptException. Without ref the current static data is used.
    ''' </summary>
    Public Shared Sub LoadSurveySummaryOnly(ref As arbDBStatic, survey As Survey)
        If ref Is Nothing Then ref = aEStatic.ArbStaticData
        Dim doc As New XmlDocument
        SyncLock Lock
            Try
                doc.Load(survey.SurveyFile)
            Catch ex As XmlException
                Throw New Survey.SurveyFileCorruptException(ex)
            End Try
        End SyncLock
        Dim errors As New List(Of String)

        Dim node As XmlNode = doc.DocumentElement("Survey")
        survey.xmlNode = node
        LoadIDs(node, survey.ID, survey.TS, survey.SurveyGUID)
        survey.SurveyType = GetAttribute(Of SurveyType)(node, XML_SURVEY_TYPE, ref.SurveyTypes, aEStatic.ArbStaticData.SurveyTypes, errors, True)
        survey.JobNo = GetAttribute(node, "JobNo")
        survey.SurveyDate = GetAttributeDateNullable(node, "SurveyDate")
        survey.SurveyDateTo = GetAttributeDateNullable(node, "SurveyDateTo")
        survey.InstructionDate = GetAttributeDateNullable(node, "InstructionDate")
        survey.Surveyor = GetAttribute(Of User)(node, "Surveyor", ref.Users, aEStatic.ArbStaticData.Users, errors, True)
        survey.Weather = GetAttribute(Of Weather)(node, "Weather", ref.Weathers, aEStatic.ArbStaticData.Weathers, errors, True)
        survey.LeafType = GetAttribute(Of LeafType)(node, "LeafType", ref.LeafTypes, aEStatic.ArbStaticData.LeafTypes, errors, True)
        survey.HandS = GetAttribute(node, "HandS")
        survey.NextVisit = GetAttributeDate(node, "NextVisit")
        survey.IsReSurvey = GetAttributeBoolean(node, "IsReSurvey")
        survey.IsSynchronised = GetAttributeBoolean(node, "IsSynchronised")
        survey.MapScaleFactor = GetAttributeDouble(node, "MapScaleFactor")
        survey.PhotosTaken = AttributeState(node, "PhotosTaken")
        survey.SiteAgentInformed = AttributeState(node, "SiteAgentInformed")
        survey.OperativesInformed = AttributeState(node, "OperativesInformed")
        survey.ActionsHalted = AttributeState(node, "ActionsHalted")

        ' SiteID first: it copies the reference site in, and the file's values then load over it.
        Dim siteNode As XmlNode = doc.DocumentElement("Site")
        survey.SiteID = GetAttributeInteger(siteNode, "ID")
        LoadSite(ref, survey.Site, siteNode, errors)
        survey.Site.TPOs.Clear()
        For Each n As XmlNode In doc.GetElementsByTagName("TPO")
            survey.Site.TPOs.Add(Load(New TPO(survey.Site), n))
        Next
        survey.Site.ConservationAreas.Clear()
        For Each n As XmlNode In doc.GetElementsByTagName("ConservationArea")
            survey.Site.ConservationAreas.Add(Load(New ConservationArea(survey.Site), n))
        Next

        Dim trees As XmlNodeList = doc.GetElementsByTagName(XML_NODE_TREE)
        survey.NoOfTrees = trees.Count
        survey.NotSynchronisedCount = 0
        For Each n As XmlNode In trees
            If GetAttributeBoolean(n, "SynchError") Then survey.NotSynchronisedCount += 1
        Next

        survey.LoadErrors = String.Join(vbNewLine, errors)
        survey.xmlDoc = doc
        survey.HasTreesToLoad = True
    End Sub

    ''' <summary>Copies the survey file into its Backups folder under a time-stamped name.</summary>
    Public Shared Sub CreateBackUp(survey As Survey)
        If Not File.Exists(survey.SurveyFile) Then Exit Sub
        Directory.CreateDirectory(survey.BackupDirectory)
        File.Copy(survey.SurveyFile, survey.BackupFileName, True)
        survey.LastBackUpSave = Now
    End Sub

    ''' <summary>
    ''' Appends an element for the item to parent and sets item.xmlNode. The element is named after
    ''' the item's class, as the loaders read it: "Tree", "TreeSurvey", "Site", "Location" etc.
    ''' </summary>
    Private Shared Function CreateXMLNode(item As IQItem, parent As XmlNode) As XmlNode
        Dim name As String = TypeName(item)
        Select Case name
            Case "TreeLocation", "TreeWork", "TreeAttribute", "TreePhoto" : name = name.Substring(4)
            Case "TPOApplication" : name = "TPOApp"
            Case "SurveyTypeField" : name = XML_SURVEY_TYPE
        End Select
        item.xmlNode = CreateXMLNode(name, parent)
        Return item.xmlNode
    End Function

    Private Shared Function CreateXMLNode(item As IQItem, doc As XmlDocument) As XmlNode
        Return CreateXMLNode(item, doc.DocumentElement)
    End Function

    Private Shared Function CreateXMLNode(name As String, parent As XmlNode) As XmlNode
        Return parent.AppendChild(parent.OwnerDocument.CreateElement(name))
    End Function

    ''' <summary>The value read from the file, unless it is missing or empty.</summary>
    Private Shared Function LoadIfData(Of T As IQStaticItem)(current As T, loaded As T) As T
        If loaded Is Nothing OrElse loaded.IsEmpty Then Return current
        Return loaded
    End Function

End Class

' Reference items are converted to XML attributes and back. The generic SaveStatic writes each
' item's ID, key, description and default flag, then every property that StaticProperties returns,
' using reflection and fixed text forms for colours, byte arrays and dates. The second SaveStatic
' overload first sorts out entries that share a unique key, removing the redundant ones from the
' collection. CreateGroup empties any existing group elements into a list of old nodes, and
' CreateItem searches that list so an item can reuse its earlier node. The typed Load/Save pairs
' use matching attribute names, so whatever a Save writes, its Load reads back.
Option Strict On
Option Explicit On

Imports mivoNor.IQStaticItem
Imports mivoNor.IQItem

Imports System.ComponentModel
Imports System.Reflection
Imports System.Security.Cryptography
Imports System.Windows.Media
Imports System.Xml
Imports miderexXMLTools

Partial Public Class XmlDataFile

#Region "******************************* CALCULATION XML IO *************************************"


#End Region

#Region "******************************* OLD XML IO *************************************"

	''' <summary>
	''' Attribute name under which an Area's SiteID is stored; LoadAreaStatic and SaveAreaStatic
	''' both use it, so changing it changes the file format in both directions.
	''' </summary>
	Private Const XML_SURVEY_DESCRIPTIONS = "Site"


#End Region

#Region "LOAD AND SAVE"

    ''' <summary>
    ''' Writes one item's fixed attributes, then one attribute per reflected property, named after
    ''' the property; unrecognised types fall back to ToString and Nothing becomes an empty string.
    ''' </summary>
    Private Shared Sub SaveStatic(Of T As {IQStaticItem, New})(itemNode As XmlNode, itm As T, col As IQStaticItem.Collection(Of T))
        Dim uiProps As Dictionary(Of String, PropertyInfo) = StaticProperties(Of T)()

        SaveStaticKey(Of T)(itm, col)
        SetAttribute(itemNode, "ID", itm.ID)
        SetAttribute(itemNode, itm.XMLKey, itm.Key)
        SetAttribute(itemNode, "Desc", itm.Description)
        ' A default item gets "true"; otherwise the attribute is blanked only when it already
        ' holds text, so nodes that never had the flag do not gain an empty one.
        If itm.IsDefault Then SetAttribute(itemNode, "IsDefault", "true") Else If GetAttribute(itemNode, "IsDefault") > "" Then SetAttribute(itemNode, "IsDefault", "")

        For Each uiProp In uiProps.Keys
            ' Properties declared as IQStaticItem go through the IQStaticItem overload of
            ' SetAttribute rather than the generic value branches below.
            If uiProps(uiProp).PropertyType Is GetType(IQStaticItem) Then
                SetAttribute(itemNode, uiProp, DirectCast(uiProps(uiProp).GetValue(itm), IQStaticItem))
            Else
                Dim value = uiProps(uiProp).GetValue(itm)
                ' Colours are stored as decimal "R,G,B" with alpha dropped, e.g. R=255, G=128, B=0
                ' gives "255,128,0"; Transparent is stored as an empty string instead.
                If value IsNot Nothing AndAlso TypeOf (value) Is System.Windows.Media.Color Then
                    Dim mediaColor As Color = CType(value, Color)
                    If mediaColor = Colors.Transparent Then
                        SetAttribute(itemNode, uiProp, "")
                    Else
                        SetAttribute(itemNode, uiProp, mediaColor.R.ToString & "," & mediaColor.G.ToString & "," & mediaColor.B.ToString)
                    End If
                Else If value IsNot Nothing AndAlso TypeOf (value) Is Byte() Then
                    ' Byte arrays are stored as hex text with leading zero bytes stripped (see
                    ' ByteToFromText).
                    SetAttribute(itemNode, uiProp, ByteToFromText(DirectCast(value, Byte())))
                Else If value IsNot Nothing AndAlso TypeOf (value) Is Date Then
                    ' Fixed custom format; in .NET the "/" and ":" in it are replaced by the
                    ' current culture's date and time separators.
                    SetAttribute(itemNode, uiProp, CDate(value).ToString("yyyy/MM/dd HH:mm:ss"))
                Else If value IsNot Nothing Then
                    SetAttribute(itemNode, uiProp, value.ToString)
                Else
                    SetAttribute(itemNode, uiProp, "")
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each byte becomes two uppercase hex digits, and zero bytes are skipped until the first
    ''' non-zero one. For example, {0,0,1,171} gives "01AB". An all-zero array gives "", as does
    ''' Nothing.
    ''' </summary>
    Private Shared Function ByteToFromText(ByVal value As Byte()) As String
        If value Is Nothing Then Return ""
        Dim s As New Text.StringBuilder

        For Each b As Byte In value
            Dim x As String = Right("0" & Hex(b), 2)
            ' s.Length > 0 means a non-zero byte has already been written, so zero bytes after
            ' that point are kept.
            If x <> "00" Or s.Length > 0 Then s.Append(x)
        Next

        Return s.ToString
    End Function

    ''' <summary>
    ''' Parses hex text two characters at a time from the right end into an 8-byte array, filling it
    ''' from index 7 down. Leading zeros stripped on save therefore come back as zero bytes: "01AB"
    ''' gives result(7)=&amp;HAB, result(6)=&amp;H01 and the rest 0.
    ''' </summary>
    Private Shared Function ByteToFromText(value As String) As Byte()
        If String.IsNullOrEmpty(value) Then Return Nothing

        Dim result(7) As Byte
        ' More than 16 hex digits drives i below 0. That failure, like any pair that is not valid
        ' hex, is caught and returns Nothing.
        Try
            Dim i As Integer = 7
            For n = value.Length - 2 To 0 Step -2
                result(i) = Convert.ToByte(value.Substring(n, 2), 16)
                i -= 1
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Walks the collection keyed by UniqueKey (case-insensitive). Entries that collide are either
    ''' renamed, queued in empties for removal, or handed to SaveStaticCheckDuplicate, which also
    ''' receives the shared dictionary and message builder.
    ''' </summary>
    Private Shared Sub SaveStatic(Of T As {IQStaticItem, New})(col As IQStaticItem.Collection(Of T), empties As List(Of T))
        ' The instance is created only so the TypeOf test further down can tell whether T is
        ' Species.
        Dim template As T = Activator.CreateInstance(Of T)()

        Dim duplicates As New Text.StringBuilder
        Dim existing As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)


        For Each itm As IUniqueKey In col
            If existing.ContainsKey(itm.UniqueKey) Then
                Dim exST As T = existing(itm.UniqueKey)
                Dim newST As T = DirectCast(itm, T)
                ' If the stored entry has key "-" and a different description, it is renamed
                ' "Unspecified", taken out of the dictionary and re-checked. Because the
                ' dictionary ignores case, the lowercased key still finds it.
                If exST.Key = "-" AndAlso exST.Description <> "Unspecified" Then
                    exST.Description = "Unspecified"
                    existing.Remove(itm.UniqueKey.ToLower)
                    SaveStaticCheckDuplicate(Of T)(existing, duplicates, DirectCast(exST, IUniqueKey))
                ElseIf newST.Key = "-" AndAlso newST.Description <> "Unspecified" Then
                    newST.Description = "Unspecified"
                    SaveStaticCheckDuplicate(Of T)(existing, duplicates, itm)
                ElseIf TypeOf (template) Is Species AndAlso DirectCast(DirectCast(exST, IQStaticItem), Species).SpeciesLatin.ToLower() <> DirectCast(DirectCast(newST, IQStaticItem), Species).SpeciesLatin.ToLower() Then
                    SaveStaticCheckDuplicate(Of T)(existing, duplicates, itm)
                ElseIf exST.Key = newST.Key Then   'duplicates
                    If exST.ID = 0 Then
                        empties.Add(exST)
                    ElseIf newST.ID = 0 Then
                        empties.Add(newST)
                    Else
                        SaveStaticCheckDuplicate(Of T)(existing, duplicates, itm)
                    End If
                ElseIf newST.Key = "0" Then  'Null
                    empties.Add(newST)
                ElseIf exST.Key = "0" Then
                    empties.Add(exST)
                    existing.Remove(itm.UniqueKey)
                    SaveStaticCheckDuplicate(Of T)(existing, duplicates, itm)
                Else
                    SaveStaticCheckDuplicate(Of T)(existing, duplicates, itm)
                End If
            Else
                SaveStaticCheckDuplicate(Of T)(existing, duplicates, itm)
            End If
        Next

        ' Removal happens after the walk so the collection is not changed while it is being
        ' enumerated.
        For Each itm In empties
            col.Remove(itm)
        Next

        ' col(0) is reached only when something was reported, and that requires at least one entry
        ' in col.
        If duplicates.Length > 0 Then
            EH.MsgBox("The following " & col(0).ObjectDescription & " entries are duplicated in your reference data" & duplicates.ToString, System.Windows.MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' Finds every element named groupName anywhere in the document and keeps the first as the
    ''' group node. The children of all matches are moved into oldData, leaving every matching
    ''' element empty. If there is no match, a new group element is appended to the document root.
    ''' </summary>
    Private Shared Function CreateGroup(doc As XmlDocument, groupName As String, oldData As List(Of XmlNode)) As XmlNode
        Dim groupNode As XmlNode = Nothing
        For Each grp In doc.GetElementsByTagName(groupName)
            If groupNode Is Nothing Then groupNode = DirectCast(grp, XmlNode)
            ' Always takes index 0 until none are left, because removing children while iterating
            ' ChildNodes forward would skip nodes.
            While DirectCast(grp, XmlNode).ChildNodes.Count <> 0
                Dim x = DirectCast(grp, XmlNode).ChildNodes(0)
                DirectCast(grp, XmlNode).RemoveChild(x)
                oldData.Add(x)
            End While
        Next

        If groupNode Is Nothing Then
            groupNode = doc.CreateElement(groupName)
            doc.DocumentElement.AppendChild(groupNode)
        End If

        Return groupNode
    End Function

    ''' <summary>
    ''' Reuses the first old node whose ID attribute and key attribute (named by XMLKey) both match
    ''' the item; otherwise creates an element named by XMLItemName. A reused node stays in oldData
    ''' and is not attached anywhere by this method.
    ''' </summary>
    Private Shared Function CreateItem(oldData As List(Of XmlNode), itm As IQStaticItem, doc As XmlDocument) As XmlNode
        Dim itmNode As XmlNode = Nothing
        For Each x In oldData
            If GetAttributeInteger(x, "ID") = itm.ID AndAlso GetAttribute(x, itm.XMLKey) = itm.Key Then
                itmNode = x
                Exit For
            End If
        Next
        If itmNode Is Nothing Then
            itmNode = doc.CreateElement(itm.XMLItemName)
        End If

        Return itmNode
    End Function

    ''' <summary>
    ''' Matches on ID alone, and only for IDs above 0, so items with ID 0 always get a new "Item"
    ''' element.
    ''' </summary>
    Private Shared Function CreateItem(oldData As List(Of XmlNode), itm As IQItem, doc As XmlDocument) As XmlNode
        Dim itmNODE As XmlNode = Nothing
        For Each x In oldData
            If GetAttributeInteger(x, "ID") = itm.ID And itm.ID > 0 Then
                itmNODE = x
                Exit For
            End If
        Next
        If itmNODE Is Nothing Then
            itmNODE = doc.CreateElement("Item")
        End If
        Return itmNODE
    End Function

    ''' <summary>
    ''' The description is stored under the "Translate" attribute, not "Desc"; SaveLayerTranslation
    ''' writes the same names.
    ''' </summary>
    Private Shared Function LoadLayerTranslation(ref As arbDBStatic, node As XmlNode) As LayerTranslation
        Dim itm As New LayerTranslation
        itm.Key = GetAttribute(node, itm.XMLKey)
        itm.Description = GetAttribute(node, "Translate")
        itm.RGB = GetAttribute(node, "RGB")
        itm.LineWeight = GetAttribute(node, "LineWeight")
        itm.LineType = GetAttribute(node, "LineType")
        Return itm
    End Function

    Private Shared Sub SaveLayerTranslation(node As XmlNode, itm As LayerTranslation, col As IQStaticItem.Collection(Of LayerTranslation))
        SetAttribute(node, itm.XMLKey, itm.Key)
        SetAttribute(node, "Translate", itm.Description)
        SetAttribute(node, "RGB", itm.RGB)
        SetAttribute(node, "LineWeight", itm.LineWeight)
        SetAttribute(node, "LineType", itm.LineType)
    End Sub

    ''' <summary>
    ''' The three range values are read as doubles; SaveRPAStep writes the same three attributes.
    ''' </summary>
    Private Shared Function LoadRPAStep(ref As arbDBStatic, node As XmlNode) As RPAStep
        Dim itm As New RPAStep
        itm.RangeFrom = GetAttributeDouble(node, "RangeFrom")
        itm.RangeTo = GetAttributeDouble(node, "RangeTo")
        itm.RangeOutput = GetAttributeDouble(node, "RangeOutput")
        Return itm
    End Function

    Private Shared Sub SaveRPAStep(node As XmlNode, itm As RPAStep)
        SetAttribute(node, "RangeFrom", itm.RangeFrom)
        SetAttribute(node, "RangeTo", itm.RangeTo)
        SetAttribute(node, "RangeOutput", itm.RangeOutput)
    End Sub

    ''' <summary>
    ''' Each reference value is resolved through GetAttribute(Of T), which takes both ref's
    ''' collection and the matching ArbStaticData collection. Lookup messages collect in a local
    ''' list that is not returned. LandscapeValue uses the "Value" attribute and CulturalValue uses
    ''' "Cultural".
    ''' </summary>
    Private Shared Function LoadCommentSummary(ref As arbDBStatic, node As XmlNode) As CommentSummary
        Dim itm As New CommentSummary
        Dim errors As New List(Of String)
        itm.Quality = GetAttribute(Of Quality)(node, "Quality", ref.Qualities, aEStatic.ArbStaticData.Qualities, errors, False)
        itm.Potential = GetAttribute(Of Potential)(node, "Potential", ref.Potentials, aEStatic.ArbStaticData.Potentials, errors, False)
        itm.LandscapeValue = GetAttribute(Of LandscapeValue)(node, "Value", ref.LandscapeValues, aEStatic.ArbStaticData.LandscapeValues, errors, False)
        itm.CulturalValue = GetAttribute(Of CulturalValue)(node, "Cultural", ref.CulturalValues, aEStatic.ArbStaticData.CulturalValues, errors, False)
        itm.CommentSummary = GetAttribute(node, "Comment")
        Return itm
    End Function

    ''' <summary>
    ''' Casts to IQStaticItem so the reference overload of SetAttribute writes each value; names
    ''' match LoadCommentSummary.
    ''' </summary>
    Private Shared Sub SaveCommentSummary(xml As XmlNode, itm As CommentSummary)
        SetAttribute(xml, "Quality", DirectCast(itm.Quality, IQStaticItem))
        SetAttribute(xml, "Potential", DirectCast(itm.Potential, IQStaticItem))
        SetAttribute(xml, "Value", DirectCast(itm.LandscapeValue, IQStaticItem))
        SetAttribute(xml, "Cultural", DirectCast(itm.CulturalValue, IQStaticItem))
        SetAttribute(xml, "Comment", itm.CommentSummary)
    End Sub

    ''' <summary>
    ''' Structural is stored under "Structure"; SavePSVCheck uses the same name.
    ''' </summary>
    Private Shared Function LoadPSVCheck(ref As arbDBStatic, node As XmlNode) As PSVCheck
        Dim itm As New PSVCheck
        Dim errors As New List(Of String)
        itm.Quality = GetAttribute(Of Quality)(node, "Quality", ref.Qualities, aEStatic.ArbStaticData.Qualities, errors, False)
        itm.Physiology = GetAttribute(Of Physiology)(node, "Physiology", ref.Physiologies, aEStatic.ArbStaticData.Physiologies, errors, False)
        itm.Structural = GetAttribute(Of Structural)(node, "Structure", ref.Structurals, aEStatic.ArbStaticData.Structurals, errors, False)
        Return itm
    End Function


    Private Shared Sub SavePSVCheck(xml As XmlNode, itm As PSVCheck)
        SetAttribute(xml, "Quality", DirectCast(itm.Quality, IQStaticItem))
        SetAttribute(xml, "Physiology", DirectCast(itm.Physiology, IQStaticItem))
        SetAttribute(xml, "Structure", DirectCast(itm.Structural, IQStaticItem))
    End Sub

    ''' <summary>
    ''' Same lookup pattern as LoadCommentSummary, with SubCategory in place of Potential and the
    ''' comment.
    ''' </summary>
    Private Shared Function LoadQVCCheck(ref As arbDBStatic, node As XmlNode) As QVCCheck
        Dim itm As New QVCCheck
        Dim errors As New List(Of String)
        itm.Quality = GetAttribute(Of Quality)(node, "Quality", ref.Qualities, aEStatic.ArbStaticData.Qualities, errors, False)
        itm.LandscapeValue = GetAttribute(Of LandscapeValue)(node, "Value", ref.LandscapeValues, aEStatic.ArbStaticData.LandscapeValues, errors, False)
        itm.CulturalValue = GetAttribute(Of CulturalValue)(node, "Cultural", ref.CulturalValues, aEStatic.ArbStaticData.CulturalValues, errors, False)
        itm.SubCategory = GetAttribute(Of SubCategory)(node, "SubCategory", ref.SubCategories, aEStatic.ArbStaticData.SubCategories, errors, False)
        Return itm
    End Function

    Private Shared Sub SaveQVCCheck(xml As XmlNode, itm As QVCCheck)
        SetAttribute(xml, "Quality", DirectCast(itm.Quality, IQStaticItem))
        SetAttribute(xml, "Value", DirectCast(itm.LandscapeValue, IQStaticItem))
        SetAttribute(xml, "Cultural", DirectCast(itm.CulturalValue, IQStaticItem))
        SetAttribute(xml, "SubCategory", DirectCast(itm.SubCategory, IQStaticItem))
    End Sub

    ''' <summary>
    ''' Fills the Site passed in rather than creating one and records node on it. Each reference
    ''' value is passed through LoadIfData together with the item's current value. Unlike
    ''' LoadSiteStatic, the lookups pass False as the last argument and the file-name attributes are
    ''' read.
    ''' </summary>
    Private Shared Function LoadSite(ref As arbDBStatic, itm As Site, node As XmlNode, errors As List(Of String)) As Site
        itm.xmlNode = node
        LoadIDs(node, itm.ID, itm.TS, itm.SiteGUID)
        itm.SiteName = GetAttribute(node, "SiteName")
        itm.Location = GetAttribute(node, "Location")
        itm.Address1 = GetAttribute(node, "Address1")
        itm.Address2 = GetAttribute(node, "Address2")
        itm.Address3 = GetAttribute(node, "Address3")
        itm.Address4 = GetAttribute(node, "Address4")
        itm.PostCode = GetAttribute(node, "PostCode")
        itm.MapFileName = GetAttribute(node, "MapFileName")
        itm.ImageFileName = GetAttribute(node, "ImageFileName")
        itm.LocationNotes = GetAttribute(node, "LocationNotes")
        itm.SoilType = LoadIfData(Of SoilType)(itm.SoilType, GetAttribute(Of SoilType)(node, "SoilType", ref.SoilTypes, aEStatic.ArbStaticData.SoilTypes, errors, False))
        itm.ResponsibleTeam = LoadIfData(Of ResponsibleTeam)(itm.ResponsibleTeam, GetAttribute(Of ResponsibleTeam)(node, "ResponsibleTeam", ref.ResponsibleTeams, aEStatic.ArbStaticData.ResponsibleTeams, errors, False))
        itm.Organisation = LoadIfData(Of Organisation)(itm.Organisation, GetAttribute(Of Organisation)(node, "Organisation", ref.Organisations, aEStatic.ArbStaticData.Organisations, errors, False))
        itm.RiskRating = LoadIfData(Of RiskRating)(itm.RiskRating, GetAttribute(Of RiskRating)(node, "RiskRating", ref.RiskRatings, aEStatic.ArbStaticData.RiskRatings, errors, False))

        itm.IsConservationArea = GetAttributeBoolean(node, "IsConservationArea")

        ' xmlNode was just assigned from node, so this pauses an attached debugger only when node
        ' was Nothing and EH.IsAccordPC is set.
        If EH.IsAccordPC AndAlso itm.xmlNode Is Nothing Then
            Diagnostics.Debugger.Break()
        End If

        Return itm
    End Function

    ''' <summary>
    ''' A Nothing item is replaced by a new Site bound to node, so its default values are written.
    ''' </summary>
    Private Shared Sub SaveSite(node As XmlNode, itm As Site)
        If itm Is Nothing Then itm = New Site With {.xmlNode = node}
        If itm.xmlNode Is Nothing Then itm.xmlNode = node
        SaveIDs(node, itm.ID, itm.TS, itm.SiteGUID)
        SetAttribute(node, "SiteName", itm.SiteName)
        SetAttribute(node, "Location", itm.Location)
        SetAttribute(node, "Address1", itm.Address1)
        SetAttribute(node, "Address2", itm.Address2)
        SetAttribute(node, "Address3", itm.Address3)
        SetAttribute(node, "Address4", itm.Address4)
        SetAttribute(node, "PostCode", itm.PostCode)
        SetAttribute(node, "MapFileName", itm.MapFileName)
        SetAttribute(node, "ImageFileName", itm.ImageFileName)
        SetAttribute(node, "LocationNotes", itm.LocationNotes)
        SetAttribute(node, "SoilType", DirectCast(itm.SoilType, IQStaticItem))
        SetAttribute(node, "ResponsibleTeam", DirectCast(itm.ResponsibleTeam, IQStaticItem))
        SetAttribute(node, "Organisation", DirectCast(itm.Organisation, IQStaticItem))
        SetAttribute(node, "RiskRating", DirectCast(itm.RiskRating, IQStaticItem))

        SetAttribute(node, "IsConservationArea", itm.IsConservationArea)
    End Sub

    ''' <summary>
    ''' Convenience overload that supplies its own error list, which the caller does not see.
    ''' </summary>
    Private Shared Function LoadSiteStatic(ref As arbDBStatic, siteNode As XmlNode) As Site
        Return LoadSiteStatic(ref, siteNode, New List(Of String))
    End Function

    ''' <summary>
    ''' Builds a new Site, including the CTI, MapLocation, GridRef and IsDeleted attributes that
    ''' LoadSite does not read. The GUID is read only from "GUID", and the reference lookups pass
    ''' True as the last argument.
    ''' </summary>
    Private Shared Function LoadSiteStatic(ref As arbDBStatic, node As XmlNode, errors As List(Of String)) As Site
        Dim itm As New Site
        itm.ID = GetAttributeInteger(node, "ID")
        itm.SiteName = GetAttribute(node, "SiteName")
        itm.Location = GetAttribute(node, "Location")
        itm.Address1 = GetAttribute(node, "Address1")
        itm.Address2 = GetAttribute(node, "Address2")
        itm.Address3 = GetAttribute(node, "Address3")
        itm.Address4 = GetAttribute(node, "Address4")
        itm.PostCode = GetAttribute(node, "PostCode")
        itm.LocationNotes = GetAttribute(node, "LocationNotes")
        itm.RiskRating = GetAttribute(Of RiskRating)(node, "RiskRating", ref.RiskRatings, aEStatic.ArbStaticData.RiskRatings, errors, True)
        itm.ResponsibleTeam = GetAttribute(Of ResponsibleTeam)(node, "ResponsibleTeam", ref.ResponsibleTeams, aEStatic.ArbStaticData.ResponsibleTeams, errors, True)
        itm.Organisation = GetAttribute(Of Organisation)(node, "Organisation", ref.Organisations, aEStatic.ArbStaticData.Organisations, errors, True)
        itm.SoilType = GetAttribute(Of SoilType)(node, "SoilType", ref.SoilTypes, aEStatic.ArbStaticData.SoilTypes, errors, True)
        itm.IsConservationArea = GetAttributeBoolean(node, "IsConservationArea")
        itm.CTIRating = GetAttributeDouble(node, "CTI")
        itm.SiteMapLocation = GetAttribute(node, "MapLocation")
        itm.GridReference = GetAttribute(node, "GridRef")

        itm.SiteGUID = GetAttributeGuid(node, "GUID")
        itm.TS = GetAttributeTS(node)
        itm.IsDeleted = GetAttributeBoolean(node, "IsDeleted")

        Return itm
    End Function

    ''' <summary>
    ''' Mirrors LoadSiteStatic attribute for attribute, so a site written here reads back through
    ''' it.
    ''' </summary>
    Private Shared Sub SaveSiteStatic(node As XmlNode, itm As Site, col As IQStaticItem.Collection(Of Site))
        SetAttribute(node, "ID", itm.ID)
        SetAttribute(node, "SiteName", itm.SiteName)
        SetAttribute(node, "Location", itm.Location)
        SetAttribute(node, "Address1", itm.Address1)
        SetAttribute(node, "Address2", itm.Address2)
        SetAttribute(node, "Address3", itm.Address3)
        SetAttribute(node, "Address4", itm.Address4)
        SetAttribute(node, "PostCode", itm.PostCode)
        SetAttribute(node, "LocationNotes", itm.LocationNotes)
        SetAttribute(node, "RiskRating", DirectCast(itm.RiskRating, IQStaticItem))
        SetAttribute(node, "ResponsibleTeam", DirectCast(itm.ResponsibleTeam, IQStaticItem))
        SetAttribute(node, "Organisation", DirectCast(itm.Organisation, IQStaticItem))
        SetAttribute(node, "SoilType", DirectCast(itm.SoilType, IQStaticItem))
        SetAttribute(node, "IsConservationArea", itm.IsConservationArea)
        SetAttribute(node, "CTI", itm.CTIRating)
        SetAttribute(node, "MapLocation", itm.SiteMapLocation)
        SetAttribute(node, "GridRef", itm.GridReference)
        SetAttribute(node, "GUID", itm.SiteGUID)
        SetAttribute(node, itm.TS)
        SetAttribute(node, "IsDeleted", itm.IsDeleted)
    End Sub

    Private Shared Function LoadAreaStatic(ref As arbDBStatic, node As XmlNode) As Area
        Return LoadAreaStatic(ref, node, New List(Of String))
    End Function

    ''' <summary>
    ''' Reads ID, timestamp and GUID through LoadIDs, then repeats the "GUID" read and the timestamp
    ''' read. RiskRating is kept as a plain integer ID, not a looked-up item. IsConservationArea is
    ''' read as a nullable Boolean.
    ''' </summary>
    Private Shared Function LoadAreaStatic(ref As arbDBStatic, node As XmlNode, errors As List(Of String)) As Area
        Dim itm As New Area
        LoadIDs(node, itm.ID, itm.TS, itm.AreaGUID)
        itm.AreaName = GetAttribute(node, "AreaName")
        itm.SiteID = GetAttributeInteger(node, XML_SURVEY_DESCRIPTIONS)
        itm.RiskRatingID = GetAttributeInteger(node, "RiskRating")
        itm.SoilType = GetAttribute(Of SoilType)(node, "SoilType", ref.SoilTypes, aEStatic.ArbStaticData.SoilTypes, errors, False)
        itm.IsConservationArea = GetAttributeBooleanNull(node, "IsConservationArea")
        itm.MapFileName = GetAttribute(node, "MapFile")
        itm.ImageFileName = GetAttribute(node, "ImageFile")
        ' Only a non-empty GUID overwrites the one already on the item.
        If GetAttributeGuid(node, "GUID") <> Guid.Empty Then itm.AreaGUID = GetAttributeGuid(node, "GUID")
        itm.TS = GetAttributeTS(node)

        Return itm
    End Function

    ''' <summary>
    ''' Area files use "MapFile" and "ImageFile" where Site uses "MapFileName" and "ImageFileName";
    ''' each Load/Save pair must keep its own names.
    ''' </summary>
    Private Shared Sub SaveAreaStatic(node As XmlNode, itm As Area, col As IQStaticItem.Collection(Of Area))
        SaveIDs(node, itm.ID, itm.TS, itm.AreaGUID)
        SetAttribute(node, "AreaName", itm.AreaName)
        SetAttribute(node, XML_SURVEY_DESCRIPTIONS, itm.SiteID)
        SetAttribute(node, "RiskRating", itm.RiskRatingID)
        SetAttribute(node, "SoilType", DirectCast(itm.SoilType, IQStaticItem))
        SetAttribute(node, "IsConservationArea", itm.IsConservationArea)
        SetAttribute(node, "MapFile", itm.MapFileName)
        SetAttribute(node, "ImageFile", itm.ImageFileName)
        SetAttribute(node, "GUID", itm.AreaGUID)
    End Sub

    ''' <summary>
    ''' XML attribute names are case-sensitive, so "id" and "Guid" are tried when "ID" reads 0 or
    ''' "GUID" is empty. Because VB copies a property passed ByRef back after the call, callers
    ''' passing item properties receive the values. value is left unchanged when neither GUID
    ''' attribute is present.
    ''' </summary>
    Private Shared Sub LoadIDs(node As XmlNode, ByRef id As Integer, ByRef ts As Byte(), ByRef value As Guid)
        id = GetAttributeInteger(node, "ID")
        If id = 0 AndAlso GetAttributeInteger(node, "id") > 0 Then id = GetAttributeInteger(node, "id")
        ts = GetAttributeTS(node)
        Dim eGuid As Guid
        eGuid = GetAttributeGuid(node, "GUID")
        ' For a Guid, comparing with Nothing is comparing with Guid.Empty.
        If eGuid = Nothing AndAlso GetAttributeGuid(node, "Guid") <> Nothing Then eGuid = GetAttributeGuid(node, "Guid")
        If eGuid <> Guid.Empty Then value = eGuid
    End Sub

    ''' <summary>
    ''' Nullable-GUID version of the overload above with identical fallbacks; a missing GUID leaves
    ''' value as it was, including Nothing.
    ''' </summary>
    Private Shared Sub LoadIDs(node As XmlNode, ByRef id As Integer, ByRef ts As Byte(), ByRef value As Guid?)
        id = GetAttributeInteger(node, "ID")
        If id = 0 AndAlso GetAttributeInteger(node, "id") > 0 Then id = GetAttributeInteger(node, "id")
        ts = GetAttributeTS(node)
        Dim eGuid As Guid
        eGuid = GetAttributeGuid(node, "GUID")
        If eGuid = Nothing AndAlso GetAttributeGuid(node, "Guid") <> Nothing Then eGuid = GetAttributeGuid(node, "Guid")
        If eGuid <> Guid.Empty Then value = eGuid
    End Sub

    ''' <summary>
    ''' A GUID is generated only when the item has neither a GUID nor a database ID. For example,
    ''' ID=0 with an empty GUID gets a new one, while ID=42 with an empty GUID is written with the
    ''' empty GUID. Passed ByRef, so the new GUID is copied back onto the item property.
    ''' </summary>
    Private Shared Sub SaveIDs(node As XmlNode, id As Integer, ts As Byte(), ByRef value As Guid)
        If value = Guid.Empty AndAlso id = 0 Then value = Guid.NewGuid
        SetAttribute(node, "ID", id)
        SetAttribute(node, ts)
        SetAttribute(node, "GUID", value)
    End Sub

    ''' <summary>
    ''' Treats a missing value like Guid.Empty when deciding whether to generate one.
    ''' </summary>
    Private Shared Sub SaveIDs(node As XmlNode, id As Integer, ts As Byte(), ByRef value As Guid?)
        If (Not value.HasValue OrElse value = Guid.Empty) AndAlso id = 0 Then value = Guid.NewGuid
        SetAttribute(node, "ID", id)
        SetAttribute(node, ts)
        SetAttribute(node, "GUID", value)
    End Sub


    ''' <summary>
    ''' Size accepts the letters "L" (150) and "S" (0) as well as plain integers; a missing or
    ''' non-numeric value is left to GetAttributeInteger.
    ''' </summary>
    Private Shared Function LoadQVPCheck(ref As arbDBStatic, node As XmlNode) As QVPCheck
        Dim itm As New QVPCheck
        Dim errors As New List(Of String)
        itm.Quality = GetAttribute(Of Quality)(node, "Quality", ref.Qualities, aEStatic.ArbStaticData.Qualities, errors, False)
        itm.LandscapeValue = GetAttribute(Of LandscapeValue)(node, "Value", ref.LandscapeValues, aEStatic.ArbStaticData.LandscapeValues, errors, False)
        itm.Potential = GetAttribute(Of Potential)(node, "Potential", ref.Potentials, aEStatic.ArbStaticData.Potentials, errors, False)
        itm.Category = GetAttribute(Of Category)(node, "Category", ref.Categories, aEStatic.ArbStaticData.Categories, errors, False)
        If GetAttribute(node, "Size") = "L" Then
            itm.Size = 150
        ElseIf GetAttribute(node, "Size") = "S" Then
            itm.Size = 0
        Else
            itm.Size = GetAttributeInteger(node, "Size")
        End If
        Return itm
    End Function

    ''' <summary>
    ''' The inverse of the mapping in LoadQVPCheck: 150 is written as "L" and 0 as "S", so Size 150
    ''' saves as "L" and loads back as 150. Any other number is written as digits.
    ''' </summary>
    Private Shared Sub SaveQVPCheck(xml As XmlNode, itm As QVPCheck)
        SetAttribute(xml, "Quality", DirectCast(itm.Quality, IQStaticItem))
        SetAttribute(xml, "Value", DirectCast(itm.LandscapeValue, IQStaticItem))
        SetAttribute(xml, "Potential", DirectCast(itm.Potential, IQStaticItem))
        SetAttribute(xml, "Category", DirectCast(itm.Category, IQStaticItem))
        If itm.Size = 150 Then
            SetAttribute(xml, "Size", "L")
        ElseIf itm.Size = 0 Then
            SetAttribute(xml, "Size", "S")
        Else
            SetAttribute(xml, "Size", itm.Size)
        End If
    End Sub


#End Region


End Class

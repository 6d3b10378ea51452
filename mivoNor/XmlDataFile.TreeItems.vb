' Maps tree data to and from XML. TPOs, conservation areas, photos, TPO applications and tree
' works each map to an element, and a tree's species list maps to a pipe-delimited string. Each
' Load stores the source node on the object, so a later Save rewrites that same element. A Save on
' an object with no node first calls CreateXMLNode with the owner's node. It then writes the
' attributes and appends the node if it is still detached. Delete only detaches an attached node.
' LoadTreeWork ties each work to a tree survey by GUID and recovers missing or legacy survey
' GUIDs. SaveTreeWork writes them back.
Imports System.Xml
Imports System.Windows
Imports devDept.Geometry
Imports devDept.Eyeshot
Imports System.Drawing.Color
Imports System.Drawing
Imports System.IO
Imports arbEvolveShared.DiskUtils
Imports mivoNor.aeStatic
Imports arbEvolveDraft.Base
Imports arbEvolveShared

Partial Public Class XmlDataFile

#Region "Constants"
    ''' <summary>
    ''' Attribute name for a work's timestamp. LoadTreeWork compares the first six characters of
    ''' this value with a survey's timestamp.
    ''' </summary>
    Private Const XML_TREE_TIMESTAMP As String = "TS"
#End Region

#Region "Species"
    ''' <summary>
    ''' Parses a tree-number token from a species row. It strips '#', the prefix (default "T") and
    ''' the letters T, W, H and G. Then it maps "Min"/"Max" or their numeric values to the Tree
    ''' constants and keeps only the text before a dash. Empty or non-numeric text gives 0. Example:
    ''' prefix "G" and "#G12-3" become "G12-3", then "12-3", then "12", giving 12.
    ''' </summary>
    Private Shared Function GetTreeNo(prefix As String, fullTreeNo As String) As Integer

        'Strip out redundant #
        Dim treeNo As String = fullTreeNo.Replace("#", "")
        ' A Nothing or empty prefix both compare equal to "" in VB, so either one becomes "T".
        If prefix = "" Then prefix = "T"
        If prefix > "" Then
            treeNo = treeNo.Replace(prefix, "")
        End If

        'Guard against the possibility that prefix is not mentioned
        treeNo = treeNo.Replace("T", "")
        treeNo = treeNo.Replace("W", "")
        treeNo = treeNo.Replace("H", "")
        treeNo = treeNo.Replace("G", "")

        'There maybe be a special treecode for Min or Max which is handled specially and not synchronised
        If treeNo = "Min" Then Return Tree.TREE_NO_MIN
        ' The letter stripping above cannot damage "Min" or "Max", because neither word contains
        ' T, W, H or G.
        If treeNo = "Max" Then Return Tree.TREE_NO_MAX

        'Or just use as is
        If treeNo = Tree.TREE_NO_MIN.ToString Then Return Tree.TREE_NO_MIN
        ' The constants are checked before the dash split, so a negative constant such as "-1"
        ' would keep its sign rather than becoming empty.
        If treeNo = Tree.TREE_NO_MAX.ToString Then Return Tree.TREE_NO_MAX

        'Select lead no before a dash
        If treeNo.Contains("-") Then treeNo = treeNo.Substring(0, treeNo.IndexOf("-"))

        'Protect against null
        If treeNo = "" Then Return 0

        'Special cases not pickd up by SS (sometimes returning nothing rather then a value
        If IsNumeric(treeNo) = False Then Return 0

        'Convert return value to integer
        Return CType(treeNo, Integer)
    End Function

    ''' <summary>
    ''' Parses the string written by SaveSpecies and adds one TreeSpecies per non-empty row. Each
    ''' row has the form [#n=]species x quantity [x treeNo]. Example: "|-|#2=12x3" becomes the row
    ''' "#2=12x3": TreeNo 2 from GetTreeNo, then species "12" and quantity 3. Null data adds
    ''' nothing; a null tree or collection throws.
    ''' </summary>
    Public Shared Sub LoadSpecies(ref As arbDBStatic, tree As Tree, species As TreeSpecies.Collection, data As String, errors As List(Of String))
        If data Is Nothing Then Return
        If tree Is Nothing Then Throw New ArgumentNullException("tree")
        If species Is Nothing Then Throw New ArgumentNullException("species")

        'Fix possible corrupt data where files a chunk of data is sometimes replaced
        'with a closing special character which otherwise parses to the end op the previos row.
        If data = "|-" Then data = ""
        ' Removes the "|-" marker that SaveSpecies always writes first. An empty list saved as
        ' "|-" becomes "", and "|-|12x3" becomes "12x3".
        data = data.Replace("|-|", "")

        ' Splitting on '|' can produce empty rows, for example after a leading pipe. The loop
        ' skips these.
        Dim rows As String() = data.Split(New Char() {"|"c})
        For Each row As String In rows
            If Not String.IsNullOrEmpty(row) Then

                'Copy read only data 
                Dim newSpecies As New TreeSpecies(tree)

                'Try new double species
                If row.Contains("=") Then
                    ' The text before '=' is the group member number, for example "#2". It is
                    ' parsed with the tree's own prefix. The row is then cut down to what follows
                    ' the '=' so that the column split below sees only species data.
                    newSpecies.TreeNo = GetTreeNo(tree.TreeNoPrefix, row.Substring(0, row.IndexOf("=")))
                    row = row.Substring(row.IndexOf("=") + 1)
                End If
                ' Columns are separated by a lowercase 'x': species, quantity and optionally a
                ' tree number. A row such as "12" with no 'x' still yields one column.
                Dim columns As String() = row.Split(New Char() {"x"c})
                If IsNumeric(columns(0)) AndAlso columns(0) <> "0" Then
                    ' The species is resolved from the first column, which may be a numeric ID or
                    ' a key. It is checked against ref.Species and ArbStaticData.Species, with
                    ' errors collecting lookup messages.
                    newSpecies.Species = GetValue(Of Species)(columns(0), ref.Species, ArbStaticData.Species, errors, False)
                Else
                    newSpecies.Species = GetValue(Of Species)(columns(0), ref.Species, ArbStaticData.Species, errors, False)
                End If
                If EH.IsAccordPC AndAlso newSpecies.Species Is Nothing Then System.Diagnostics.Debugger.Break()

                'Tree Quantity
                If columns.Length > 1 AndAlso IsNumeric(columns(1)) Then newSpecies.Quantity = CType(columns(1), Integer)

                'Species numbers
                If columns.Length > 2 Then newSpecies.TreeNo = CType(columns(2), Integer)
                ' Every non-empty row is added, even when the species lookup returned Nothing. If
                ' a third column exists, it replaces any TreeNo taken from the '=' part.
                species.Add(newSpecies)

            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the species list in the form that LoadSpecies reads. The output starts with "|-",
    ''' then has one "|"-prefixed row per item whose Species is set. Example: a group-of-trees item
    ''' with TreeNo 2, species ID 12 and quantity 3 gives "|-|#2=12x3". A species with ID 0 is
    ''' written by Key instead. Items without a species are left out, and an empty collection gives
    ''' "|-".
    ''' </summary>
    Public Shared Function SaveSpecies(species As TreeSpecies.Collection) As String
        If species Is Nothing Then Throw New ArgumentNullException("species")
        Dim value As New System.Text.StringBuilder
        value.Append("|-")
        For Each item As TreeSpecies In species
            If item.Species IsNot Nothing Then

                ' The "#n=" part is written only for groups of trees with a positive member
                ' number, so single trees round-trip with no TreeNo.
                value.Append("|")

                'Species number
                If item.TreeNo > 0 AndAlso item.Tree.IsGroupOfTrees Then value.Append("#" & item.TreeNo & "=")

                'Other properties
                If item.Species.ID <> 0 Then
                    value.Append(item.Species.ID & "x" & item.Quantity.ToString)
                Else
                    value.Append(item.Species.Key & "x" & item.Quantity.ToString)
                End If
            End If
        Next
        Return value.ToString

    End Function
#End Region

#Region "Common Data Types"

    'TPO
    Public Shared Sub Delete(item As TPO)
        ' Does nothing for an item that was never saved or is already detached, so calling it
        ' twice is harmless.
        If item.xmlNode Is Nothing Then Return
        If item.xmlNode.ParentNode Is Nothing Then Return
        item.xmlNode.ParentNode.RemoveChild(item.xmlNode)
    End Sub
    ''' <summary>
    ''' Keeps the node so that Save and Delete act on the element the item was loaded from.
    ''' </summary>
    Public Shared Function Load(item As TPO, node As XmlNode) As TPO
        item.xmlNode = node
        item.TPOReference = GetAttribute(item.xmlNode, "Ref")
        item.TPOTitle = GetAttribute(item.xmlNode, "Title")
        item.TPOType = GetAttribute(item.xmlNode, "Type")
        Return item
    End Function
    Public Shared Sub Save(item As TPO)
        ' A new node is created from the site's node, so item.Site.xmlNode must already exist
        ' before the first Save.
        If item.xmlNode Is Nothing Then CreateXMLNode(item, item.Site.xmlNode)
        SetAttribute(item.xmlNode, "Ref", item.TPOReference)
        SetAttribute(item.xmlNode, "Title", item.TPOTitle)
        SetAttribute(item.xmlNode, "Type", item.TPOType)
        ' Appends only when the node is detached. This covers newly created nodes and nodes
        ' removed by Delete, and avoids adding the same element twice.
        If item.xmlNode.ParentNode Is Nothing Then item.Site.xmlNode.AppendChild(item.xmlNode)
    End Sub

    'Conservation Area
    Public Shared Sub Delete(item As ConservationArea)
        ' Same detach rule as for TPO: no node or no parent means nothing to remove.
        If item.xmlNode Is Nothing Then Return
        If item.xmlNode.ParentNode Is Nothing Then Return
        item.xmlNode.ParentNode.RemoveChild(item.xmlNode)
    End Sub
    Public Shared Function Load(item As ConservationArea, node As XmlNode) As ConservationArea
        item.xmlNode = node
        item.ConservationArea = GetAttribute(item.xmlNode, "Area")
        item.ConservationNotes = GetAttribute(item.xmlNode, "Notes")
        Return item
    End Function
    Public Shared Sub Save(item As ConservationArea)
        ' Like TPO, a conservation area is stored under its site's node, which must exist before
        ' the first Save.
        If item.xmlNode Is Nothing Then CreateXMLNode(item, item.Site.xmlNode)
        SetAttribute(item.xmlNode, "Area", item.ConservationArea)
        SetAttribute(item.xmlNode, "Notes", item.ConservationNotes)
        If item.xmlNode.ParentNode Is Nothing Then item.Site.xmlNode.AppendChild(item.xmlNode)
    End Sub

    'TreePhoto
    Public Shared Sub Delete(item As TreePhoto)
        ' Same detach rule as the other Delete overloads.
        If item.xmlNode Is Nothing Then Return
        If item.xmlNode.ParentNode Is Nothing Then Return
        item.xmlNode.ParentNode.RemoveChild(item.xmlNode)
    End Sub

    Public Shared Function Load(item As TreePhoto, node As XmlNode) As TreePhoto
        item.xmlNode = node
        ' Photos carry an ID and a GUID but no second ID, so Nothing is passed in that slot,
        ' matching Save below.
        LoadIDs(node, item.ID, Nothing, item.TreePhotoGUID)
        item.PhotoFileName = GetAttribute(item.xmlNode, "File")
        Return item
    End Function
    Public Shared Sub Save(item As TreePhoto)
        ' Photo nodes live under the owning tree's node, not the site's node.
        If item.xmlNode Is Nothing Then CreateXMLNode(item, item.Tree.xmlNode)
        SaveIDs(item.xmlNode, item.ID, Nothing, item.TreePhotoGUID)
        SetAttribute(item.xmlNode, "File", item.PhotoFileName)
        If item.xmlNode.ParentNode Is Nothing Then item.Tree.xmlNode.AppendChild(item.xmlNode)
        If item.UnsavedPhoto IsNot Nothing Then
            item.Photo = item.Photo
        End If
    End Sub

    'Tree Application
    'Called by LoadTreeWork
    Public Shared Function Load(item As TPOApplication, node As XmlNode) As TPOApplication
        ' Dates are read with the nullable getter, so a missing attribute leaves the date unset
        ' rather than forcing a value.
        item.xmlNode = node
        item.TPOID = GetAttributeInteger(node, "TPO")
        item.ConservationAreaID = GetAttributeInteger(node, "CA")
        item.SubmissionDate = GetAttributeDateNullable(node, "Submit")
        item.ValidatedDate = GetAttributeDateNullable(node, "Valid")
        Return item
    End Function

    Public Shared Sub Save(tree As Tree, item As TPOApplication)
        ' A tree without an application passes Nothing here, and nothing is written.
        If item Is Nothing Then Return
        If item.xmlNode Is Nothing Then CreateXMLNode(item, item.Tree.xmlNode)
        SetAttribute(item.xmlNode, "TPO", item.TPOID)
        SetAttribute(item.xmlNode, "CA", item.ConservationAreaID)
        SetAttribute(item.xmlNode, "Submit", item.SubmissionDate)
        SetAttribute(item.xmlNode, "Valid", item.ValidatedDate)
        ' If the tree itself has no node yet, the application node stays detached. A later Save
        ' still sees no parent and appends it then.
        If item.xmlNode.ParentNode Is Nothing AndAlso item.Tree.xmlNode IsNot Nothing Then item.Tree.xmlNode.AppendChild(item.xmlNode)
    End Sub

    'TreeWork
    'Loads common TreeWork properties and Comments
    Public Shared Function LoadTreeWork(ref As arbDBStatic, tree As Tree, node As XmlNode, errors As List(Of String)) As TreeWork

        'Get Survey
        Dim itemGuid As Guid = GetAttributeGuid(node, "SurveyGUID")
        ' The work is attached to the first TreeSurvey whose Survey GUID equals the node's
        ' SurveyGUID. An empty or missing GUID skips the search, and the work falls back to
        ' tree.CurrentTreeSurvey.
        Dim item As TreeWork = Nothing
        If itemGuid <> Guid.Empty Then
            For Each ts As TreeSurvey In tree.TreeSurveys
                If ts.Survey.SurveyGUID = itemGuid Then
                    item = New TreeWork(ts)
                    Exit For
                End If
            Next
        End If

        'If survey not found then guess thats its assosicated with the current survey which should always be there (added before this sub is called)
        If item Is Nothing Then item = New TreeWork(tree.CurrentTreeSurvey)

        'Set node
        item.xmlNode = node
        LoadIDs(node, item.ID, item.TS, item.TreeWorkGUID)

        'Tree Work data
        item.Work = GetAttribute(Of Work)(node, "Work", ref.Works, ArbStaticData.Works, errors, False)

        'GUID added from V1.21 200304
        If item.Work IsNot Nothing OrElse item.Comments.Count > 0 Then
            ' The remaining fields are read only when the Work resolved or comments exist.
            ' Otherwise the returned item carries just its node, IDs and Work.
            item.TimeStamp = GetAttribute(node, XML_TREE_TIMESTAMP)

            'Load GUID but try to detect between 1.20 (SurveyGUIID) and 1.21 (SurveyGUID)
            'this code again in MobileDataFileConverter
            item.SurveyGUID = GetAttributeGuid(node, "SurveyGUID")
            ' The legacy misspelled attribute "SurveyGUIID" is dropped when it holds no usable
            ' GUID. A non-empty one is kept and used as a fallback on the next line.
            If node.Attributes("SurveyGUIID") IsNot Nothing AndAlso GetAttributeGuid(node, "SurveyGUIID") = Guid.Empty Then node.Attributes.RemoveNamedItem("SurveyGUIID")
            If item.SurveyGUID = Guid.Empty Then item.SurveyGUID = GetAttributeGuid(node, "SurveyGUIID")
            ' Recovery order for a missing GUID. With exactly one tree survey, that survey's GUID
            ' is used. Otherwise the first survey whose timestamp shares the first six characters
            ' with the work's timestamp is used; for example "ABCDEF12" matches "ABCDEF99".
            ' Failing that, the first survey that has a GUID is used.
            If item.SurveyGUID = Guid.Empty Then
                If item.Tree.TreeSurveys.Count = 1 Then
                    If item.Tree.TreeSurveys(0).SurveyGUID.HasValue Then
                        item.SurveyGUID = item.Tree.TreeSurveys(0).SurveyGUID.Value
                    End If
                Else
                    'The survey guiid in any works added consequently to a new survey will nt match
                    'However these should all already have correctly guided
                    For Each ts As TreeSurvey In item.Tree.TreeSurveys
                        If ts.TimeStamp IsNot Nothing AndAlso item.TimeStamp IsNot Nothing AndAlso ts.TimeStamp.Length >= 6 AndAlso item.TimeStamp.Length >= 6 AndAlso ts.TimeStamp.Substring(0, 6) = item.TimeStamp.Substring(0, 6) AndAlso ts.SurveyGUID.HasValue Then
                            item.SurveyGUID = ts.SurveyGUID.Value
                            Exit For
                        End If
                    Next

                    If item.SurveyGUID = Guid.Empty AndAlso item.Tree.TreeSurveys.Count > 0 Then
                        For Each ts As TreeSurvey In item.Tree.TreeSurveys
                            If ts.SurveyGUID.HasValue Then
                                item.SurveyGUID = ts.SurveyGUID.Value
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' A recovered GUID is written back under the current attribute name, so the next
                ' load finds it directly without guessing.
                If item.SurveyGUID <> Guid.Empty Then SetAttribute(node, "SurveyGUID", item.SurveyGUID)
            End If
            item.IsSynchronised = GetAttributeBoolean(node, "IsSynchronised")

            'WorkOptions
            item.WorkOption = GetAttribute(Of WorkOption)(node, "Opt", item.Work.Options, item.Work.Options, errors, False)
            If item.WorkOption IsNot Nothing Then
                ' Sub-options are looked up from the chosen option's two lists, so they stay unset
                ' when no option was resolved.
                item.SubOption1 = GetAttribute(Of WorkSubOption)(node, "SO1", item.WorkOption.SubOptions1, item.WorkOption.SubOptions1, errors, False)
                item.SubOption2 = GetAttribute(Of WorkSubOption)(node, "SO2", item.WorkOption.SubOptions2, item.WorkOption.SubOptions2, errors, False)
            End If

            'Common properties
            item.WorkPriority = GetAttribute(Of WorkPriority)(node, "Pr", ref.WorkPriorities, ArbStaticData.WorkPriorities, errors, False)
            item.WorkDistance = GetAttributeDouble(node, "Inp")
            item.TreeNo = GetAttributeInteger(node, XML_TREE_NO)
            item.WorkPurpose = GetAttribute(Of WorkPurpose)(node, "Tp", ref.WorkPurposes, ArbStaticData.WorkPurposes, errors, False)

            'Work done
            item.WorkRequiredByDate = GetAttributeDateNullable(node, "WorkRequiredByDate")
            item.WorkRecommendedStart = GetAttribute(Of WorkRecommendedStart)(node, "WorkRecommendedStart", ref.WorkRecommendedStarts, ArbStaticData.WorkRecommendedStarts, errors, False)
            item.RecommendedStartDate = GetAttributeDateNullable(node, "RecommendedStartDate")
            item.AgreedStartDate = GetAttributeDateNullable(node, "AgreedStartDate")
            item.ActualStartDate = GetAttributeDateNullable(node, "ActualStartDate")
            item.WorkCompletedDate = GetAttributeDateNullable(node, "WorkCompletedDate")
            item.Contractor = GetAttribute(Of Organisation)(node, "Contractor", ref.Organisations, ArbStaticData.Organisations, errors, False)
            item.EstimatedTimeHours = GetAttributeTimeSpan(node, "EstimatedTimeHours")
            item.EstimatedCost = GetAttributeDouble(node, "EstimatedCost")
            item.ActualTimeHours = GetAttributeTimeSpan(node, "ActualTimeHours")
            item.IsFixedTimeCharge = GetAttributeBoolean(node, "IsFixedTimeCharge")
            item.FixedTimeCharge = GetAttributeDouble(node, "FixedTimeCharge")
            item.ExpensesNotes = GetAttribute(node, "ExpensesNotes")
            item.EstimatedExpenseCosts = GetAttributeDouble(node, "EstimatedExpenseCosts")
            item.ActualExpenseCosts = GetAttributeDouble(node, "ActualExpenseCosts")
            item.ExpenseCharge = GetAttributeDouble(node, "ExpenseCharge")
            item.WorkRepeatOption = GetAttribute(Of WorkRepeatOption)(node, "WorkRepeatOption", ref.WorkRepeatOptions, ArbStaticData.WorkRepeatOptions, errors, False)
            item.WorksComments = GetAttribute(node, "WorksComments")
            item.CompletionComments = GetAttribute(node, "CompletionComments")
            item.WorkStatus = GetAttribute(Of WorkStatus)(node, "WorkStatus", ref.WorkStatuses, ArbStaticData.WorkStatuses, errors, False)

            'Load comments
            For Each commentNode As XmlNode In node.SelectNodes("Comment").Cast(Of XmlNode)().ToList()
                Dim comment As New TreeComment(item.TreeSurvey)
                XmlDataFile.LoadComment(ref, commentNode, comment, errors)
                ' Comments with empty text are removed from the XML and not loaded, so the next
                ' save does not write them again.
                If String.IsNullOrEmpty(comment.Comment) Then
                    node.RemoveChild(commentNode)
                Else
                    item.Comments.Add(comment)
                End If
            Next
            ' When the multi drop-down setting is off and an option exists without comments, one
            ' comment is built from the work via ToComment. It exists only in memory until
            ' SaveTreeWork writes the comments out.
            If Not arbDBStatic.Settings.UseMultiDropDownsForWorks Then
                If item.WorkOption IsNot Nothing AndAlso item.Comments.Count = 0 Then
                    item.Comments.Add(New TreeComment(item.TreeSurvey) With {.Comment = item.ToComment})
                End If
            End If
        End If

        Return item
    End Function
    Public Shared Sub SaveTreeWork(treeSurvey As TreeSurvey, item As TreeWork)
        Dim node As XmlNode = item.xmlNode
        ' Reuses the node from LoadTreeWork when there is one. Otherwise a new node is created
        ' from the tree's node.
        If item.xmlNode Is Nothing Then node = CreateXMLNode(item, item.Tree.xmlNode)
        SaveIDs(node, item.ID, item.TS, item.TreeWorkGUID)
        SetAttribute(node, "Work", item.Work)

        'GUID added V1.21 200304
        If item.Survey.SurveyGUID = Guid.Empty Then item.Survey.SurveyGUID = Guid.NewGuid
        ' The line above gives the shared Survey a new GUID when it has none. As a result, every
        ' saved work carries a non-empty SurveyGUID that LoadTreeWork can match.
        SetAttribute(node, "SurveyGUID", item.Survey.SurveyGUID)
        SetAttribute(node, "IsSynchronised", item.IsSynchronised)

        ' Option and sub-option attributes are written only when they are set.
        If item.WorkOption IsNot Nothing Then SetAttribute(node, "Opt", item.WorkOption)
        If item.SubOption1 IsNot Nothing Then SetAttribute(node, "SO1", item.SubOption1)
        If item.SubOption2 IsNot Nothing Then SetAttribute(node, "SO2", item.SubOption2)
        SetAttribute(node, "Pr", item.WorkPriority)
        SetAttribute(node, "Inp", item.WorkDistance, True)
        SetAttribute(node, XML_TREE_NO, item.TreeNo)
        SetAttribute(node, "Tp", item.WorkPurpose)

        'Work done
        SetAttribute(node, "WorkRequiredByDate", item.WorkRequiredByDate)
        SetAttribute(node, "WorkRecommendedStart", item.WorkRecommendedStart)
        SetAttribute(node, "RecommendedStartDate", item.RecommendedStartDate)
        SetAttribute(node, "AgreedStartDate", item.AgreedStartDate)
        SetAttribute(node, "ActualStartDate", item.ActualStartDate)

        SetAttribute(node, "WorkCompletedDate", item.WorkCompletedDate)
        SetAttribute(node, "Contractor", item.Contractor)

        SetAttribute(node, "EstimatedTimeHours", item.EstimatedTimeHours)
        SetAttribute(node, "EstimatedTimeHours", item.EstimatedTimeHours)
        SetAttribute(node, "EstimatedCost", item.EstimatedCost, True)
        SetAttribute(node, "ActualTimeHours", item.ActualTimeHours)
        SetAttribute(node, "IsFixedTimeCharge", item.IsFixedTimeCharge)
        SetAttribute(node, "FixedTimeCharge", item.FixedTimeCharge, True)
        SetAttribute(node, "ExpensesNotes", item.ExpensesNotes)
        SetAttribute(node, "EstimatedExpenseCosts", item.EstimatedExpenseCosts, True)
        SetAttribute(node, "ActualExpenseCosts", item.ActualExpenseCosts, True)
        SetAttribute(node, "ExpenseCharge", item.ExpenseCharge, True)

        SetAttribute(node, "WorkRepeatOption", item.WorkRepeatOption)
        SetAttribute(node, "WorksComments", item.WorksComments)
        SetAttribute(node, "CompletionComments", item.CompletionComments)
        SetAttribute(node, "WorkStatus", item.WorkStatus)

        ' The work's comments are written by SaveComments as part of this node, mirroring the
        ' Comment children that LoadTreeWork reads.
        SaveComments(node, item.Comments)

    End Sub


#End Region


End Class

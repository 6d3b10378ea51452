' Summarises and reports on a collection of trees. It counts trees by number prefix and survey
' category, and totals each tree's works against the shared work priorities. It also links every
' tree to a given survey and flattens the collection into a DataTable. Adding or removing trees
' wires each tree's PropertyChanged to TreeChanged and discards the cached totals; once
' PrepareSurvey has finished, it also triggers the all-trees check. Work totals are kept on the
' WorkPriority objects in aEStatic.ArbStaticData and on WorkPriority.UnPrioritised, not in Totals,
' so Totals.Works shows the state left by the last reset and recount. ToTable picks its columns
' from the visible field keys and reads each value by reflection through TableColumn.GetValue.
Imports mivoNor.DBClasses
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reflection

Partial Public Class Tree
    Inherits DBC_Tree
    Implements IDataErrorInfo, IDisposable

    Partial Public Class Collection
        Inherits DBClasses.DBC_Tree.Collection

#Region "Totals"
        ''' <summary>
        ''' Cached counts for the collection. CalculateTotals replaces it with a new Totals on each
        ''' call, and it is set to Nothing whenever the collection changes.
        ''' </summary>
        Dim _Total As Totals

        ''' <summary>
        ''' Rebuilds every count from scratch rather than adjusting it. The priority objects are
        ''' shared and outlive this call, so their totals are reset before the recount. Trees whose
        ''' prefix is not T, W, H, G or A add to no shape count. Category keys other than A, B, C or
        ''' U add to no category count.
        ''' </summary>
        Private Sub CalculateTotals()
            _Total = New Totals

            ' We need to reset all totals
            WorkPriority.UnPrioritised.ResetTotals()
            ' These are the same shared objects that Totals.Works later reads, so resetting them
            ' here clears totals left by any earlier calculation.
            For Each priority As WorkPriority In aEStatic.ArbStaticData.WorkPriorities
                priority.ResetTotals()
            Next

            For Each treeItem As Tree In Me
                ' Null entries are skipped so that one empty slot does not stop the count.
                If treeItem Is Nothing Then Continue For

                Dim treePrefix = "T"
                If treeItem.TreeType IsNot Nothing Then treePrefix = treeItem.TreeType.Prefix

                ' Woodlands count one per record, while every other shape adds NumberOfTrees. For
                ' example, a hedge with NumberOfTrees 12 adds 12 to Hedges, but a woodland with
                ' NumberOfTrees 40 adds only 1 to Woodlands.
                Select Case treeItem.TreeNoPrefix
                    Case "T"    ' Tree
                        _Total.Trees += treeItem.NumberOfTrees
                    Case "W"    ' Woodland
                        _Total.Woodlands += 1
                    Case "H"    ' Hedge
                        _Total.Hedges += treeItem.NumberOfTrees
                    Case "G"    ' Groups
                        _Total.Groups += treeItem.NumberOfTrees
                    Case "A"    ' Area
                        _Total.Areas += treeItem.NumberOfTrees
                End Select

                ' Category counts come from the current survey only. A tree without one, or whose
                ' survey has no category, is left out of CatA to CatU but is still counted by
                ' shape above. Counts are weighted by NumberOfTrees, so a group of 5 with category
                ' B adds 5 to CatB.
                If treeItem.CurrentTreeSurvey IsNot Nothing AndAlso treeItem.CurrentTreeSurvey.Category IsNot Nothing Then
                    Select Case treeItem.CurrentTreeSurvey.Category.CategoryKey
                        Case "A"
                            _Total.CatA += treeItem.NumberOfTrees
                        Case "B"
                            _Total.CatB += treeItem.NumberOfTrees
                        Case "C"
                            _Total.CatC += treeItem.NumberOfTrees
                        Case "U"
                            _Total.CatU += treeItem.NumberOfTrees
                    End Select
                End If

                ' Each work is counted once: against the first priority with the same ID, or
                ' otherwise against UnPrioritised. UnPrioritised also takes works that have no
                ' priority at all.
                For Each work As TreeWork In treeItem.TreeWorks
                    Dim workFound As Boolean = False
                    For Each priority As WorkPriority In aEStatic.ArbStaticData.WorkPriorities
                        ' Because of reading data sequence issue, it's possible that the work and workpriority in the cache
                        ' could be different instances, despite referring to the same record - hence the ID check.
                        If (work.WorkPriority IsNot Nothing AndAlso work.WorkPriority.ID = priority.ID) Then
                            workFound = True
                            priority.AddTotal(work)
                            Exit For
                        End If
                    Next
                    If Not workFound Then WorkPriority.UnPrioritised.AddTotal(work)
                Next ' Work
            Next    'Tree

        End Sub
        ''' <summary>
        ''' This overload ignores its argument and only raises the change notification for Total; it
        ''' recomputes nothing.
        ''' </summary>
        Private Sub CalculateTotals(ex As Exception)
            OnPropertyChanged("Total")

        End Sub
#End Region
#Region "DB Operations"
        ''' <summary>
        ''' Called by the collection to make sure the tree has a 
        ''' link to a TreeSurvey based on the rules of the survey
        ''' object passed in.
        ''' </summary>
        Public Sub PrepareSurvey(survey As Survey)
            ' Cleared for the length of the preparation so that CollectionChanged does not start
            ' the all-trees check while trees are still being linked. It is set back only after
            ' ValidateTrees has run.
            isSurveyPrepared = False

            For Each treeItem As Tree In Me
                PrepareSurvey(survey, treeItem)
            Next treeItem

            ValidateTrees()

            isSurveyPrepared = True

        End Sub
        ''' <summary>
        ''' Links one tree to the survey. A tree with no surveys gets a fresh TreeSurvey added for
        ''' this survey. Otherwise, for a writable survey, the tree's edit and current TreeSurvey
        ''' are pointed at the one belonging to this survey, matched by reference. A read-only
        ''' survey leaves an existing tree's edit and current TreeSurvey as they were.
        ''' </summary>
        Public Sub PrepareSurvey(survey As Survey, tree As Tree)

            ' Every tree gets the survey assigned, whichever branch follows.
            tree.Survey = survey

            If tree.TreeSurveys.Count = 0 Then
                tree.TreeSurveys.Add(New TreeSurvey(tree) With {.Survey = survey})


            Else
                If Not survey.IsReadOnly Then
                    Dim hasCurrent As Boolean = False
                    For Each workingTreeSurvey As TreeSurvey In tree.TreeSurveys

                        ' Remember, "Is" tests for reference equivalence, not logical equivalence
                        If workingTreeSurvey.Survey Is survey Then
                            tree.EditTreeSurvey = workingTreeSurvey
                            tree.CurrentTreeSurvey = workingTreeSurvey
                            hasCurrent = True
                            Exit For
                        End If
                    Next
                    ' No existing TreeSurvey belongs to this survey. A new one marked NeedsLoading
                    ' becomes the edit target, and the current TreeSurvey falls back to the first
                    ' one in the list. This method does not add the new TreeSurvey to TreeSurveys.
                    If Not hasCurrent Then
                        ' We found a tree with surveys, but not the right one
                        Dim newTreeSurvey = New TreeSurvey(tree) With {.Survey = survey, .NeedsLoading = True}
                        tree.EditTreeSurvey = newTreeSurvey
                        tree.CurrentTreeSurvey = tree.TreeSurveys(0)
                    End If
                End If
            End If
            ' Linking a survey is not treated as an edit, so the tree is marked clean and its
            ' validation is set back to pending.
            tree._IsValidationDirty = ValidationStatus.Pending
            tree.IsDirty = False

        End Sub ' PrepareSurvey

#End Region
        ''' <summary>
        ''' Keeps event subscriptions in step with membership: removed trees stop notifying
        ''' TreeChanged and added trees start, so each addition gives one subscription.
        ''' </summary>
        Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles Me.CollectionChanged
            If e.OldItems IsNot Nothing Then
                For Each treeItem As Tree In e.OldItems
                    RemoveHandler treeItem.PropertyChanged, AddressOf TreeChanged
                Next
            End If

            If e.NewItems IsNot Nothing Then
                For Each treeItem As Tree In e.NewItems
                    AddHandler treeItem.PropertyChanged, AddressOf TreeChanged
                Next
            End If

            ' Dropping the cached totals and raising Total tells listeners that the counts are
            ' stale after any add, remove or replace.
            _Total = Nothing
            OnPropertyChanged("Total")

            ' The all-trees check is only triggered after PrepareSurvey has completed; before
            ' that, a change only clears the totals.
            If Not isSurveyPrepared Then
            Else
                tbwCheckAllTrees.TriggerWork()
            End If
        End Sub

        ''' <summary>
        ''' Holder for the counts set by CalculateTotals. Its properties raise no change events of
        ''' their own, so listeners learn of new values only through Updated.
        ''' </summary>
        Public Class Totals
            Implements INotifyPropertyChanged

            Public Property Trees As Integer
            Public Property Woodlands As Integer
            Public Property Hedges As Integer
            Public Property Groups As Integer
            Public Property Areas As Integer

            Public Property CatA As Integer
            Public Property CatB As Integer
            Public Property CatC As Integer
            Public Property CatU As Integer

            ''' <summary>
            ''' Built anew on each read from the shared priority objects. It keeps only those with a
            ''' positive total and puts UnPrioritised last, so a priority with a zero total is never
            ''' listed.
            ''' </summary>
            Public ReadOnly Property Works As WorkPriority.Collection
                Get
                    Dim toReturn As New WorkPriority.Collection
                    For Each wp As WorkPriority In aEStatic.ArbStaticData.WorkPriorities
                        If wp.Total > 0 Then toReturn.Add(wp)
                    Next

                    If WorkPriority.UnPrioritised.Total > 0 Then toReturn.Add(WorkPriority.UnPrioritised)

                    Return toReturn
                End Get
            End Property

            Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
            ''' <summary>
            ''' Raises Woodlands by name and then an empty property name, which by
            ''' INotifyPropertyChanged convention tells bindings that every property may have
            ''' changed.
            ''' </summary>
            Public Sub Updated()
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Woodlands"))
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
            End Sub
        End Class
#Region "Reports"
        ''' <summary>
        ''' Gets details for all trees in collection
        ''' </summary>
        Public Function ToTable(forMailMerge As Boolean, worksOnly As Boolean) As DataTable

            ' Columns are chosen by each field key's IsVisible flag, in a fixed order that becomes
            ' the DataTable's column order. Each entry's type letter says where its value is read:
            ' T from the tree, S from the tree's Area.Site, V from the tree's CurrentTreeSurvey.
            Dim columns As New TableColumnCollection

            Dim keys = Field.AllKeys
            If keys(FieldKeys.SiteName).IsVisible Then
                ' Mail-merge key columns are added only alongside their visible partner: SiteKey
                ' just before Site, and TreeKey just before Tree No.
                If forMailMerge Then columns.Add(FieldKeys.Unknown, "T", "SiteKey", Nothing)
                columns.Add(FieldKeys.SiteName, "T", "Site", GetType(Tree).GetProperty("SiteName"))
            End If
            If keys(FieldKeys.SiteRiskRating).IsVisible Then columns.Add(FieldKeys.SiteRiskRating, "S", "Site Risk", GetType(Site).GetProperty("RiskRating"))
            If keys(FieldKeys.ResponsibleTeam).IsVisible Then columns.Add(FieldKeys.ResponsibleTeam, "S", "Responsible", GetType(Site).GetProperty("ResponsibleTeam"))
            If keys(FieldKeys.Organisation).IsVisible Then columns.Add(FieldKeys.Organisation, "S", "Organisation", GetType(Site).GetProperty("Organisation"))
            If keys(FieldKeys.SoilType).IsVisible Then columns.Add(FieldKeys.SoilType, "S", "Soil Type", GetType(Site).GetProperty("SoilType"))
            If keys(FieldKeys.IsConservationArea).IsVisible Then columns.Add(FieldKeys.IsConservationArea, "S", "Conservation", GetType(Site).GetProperty("IsConservationArea"))
            If keys(FieldKeys.TreeNo).IsVisible Then
                If forMailMerge Then columns.Add(FieldKeys.Unknown, "T", "TreeKey", Nothing)
                columns.Add(FieldKeys.TreeNo, "T", "Tree No", GetType(Tree).GetProperty("TreeNoSummary"))
            End If
            If keys(FieldKeys.TreeReference).IsVisible Then columns.Add(FieldKeys.TreeReference, "T", "Tree ID", GetType(Tree).GetProperty("TreeReference"))
            If keys(FieldKeys.TreeRiskRating).IsVisible Then columns.Add(FieldKeys.TreeRiskRating, "V", "Tree Risk", GetType(TreeSurvey).GetProperty("RiskRating"))

            If keys(FieldKeys.Species).IsVisible Then columns.Add(FieldKeys.Species, "T", "Species", GetType(Tree).GetProperty("SpeciesSummary"))

            If keys(FieldKeys.Category).IsVisible Then columns.Add(FieldKeys.Category, "V", "Category", GetType(TreeSurvey).GetProperty("CategorySummary"))
            If keys(FieldKeys.Heights).IsVisible Then columns.Add(FieldKeys.Heights, "V", "Height", GetType(TreeSurvey).GetProperty("HeightSummary"))
            ' The Trunks key drives two columns, the survey's Diameter and the tree's RPA, so
            ' hiding trunks hides both.
            If keys(FieldKeys.Trunks).IsVisible Then columns.Add(FieldKeys.Trunks, "V", "Diameter", GetType(TreeSurvey).GetProperty("TrunkSummary"))
            If keys(FieldKeys.Trunks).IsVisible Then columns.Add(FieldKeys.Trunks, "T", "RPA", GetType(Tree).GetProperty("RPASummary"))

            If keys(FieldKeys.TPO).IsVisible Then columns.Add(FieldKeys.TPO, "T", "TPO", GetType(Tree).GetProperty("TPO"))
            If keys(FieldKeys.TagNo).IsVisible Then columns.Add(FieldKeys.TagNo, "T", "Tag No", GetType(Tree).GetProperty("TagNo"))

            If keys(FieldKeys.Comment).IsVisible Then columns.Add(FieldKeys.Comment, "V", "Comments", GetType(TreeSurvey).GetProperty("CommentsSummary"))

            If keys(FieldKeys.RadialCrownSpread).IsVisible Then columns.Add(FieldKeys.RadialCrownSpread, "V", "Radial Crown Spread", GetType(TreeSurvey).GetProperty("RadialCrownSpread"))
            If keys(FieldKeys.CrownClearance).IsVisible Then columns.Add(FieldKeys.CrownClearance, "V", "Crown Clearance", GetType(TreeSurvey).GetProperty("CrownClearance"))
            If keys(FieldKeys.CrownBreakHeight).IsVisible Then columns.Add(FieldKeys.CrownBreakHeight, "V", "Crown Break", GetType(TreeSurvey).GetProperty("CrownBreakSummary"))

            If keys(FieldKeys.LiveCrownRatio).IsVisible Then columns.Add(FieldKeys.LiveCrownRatio, "V", "Live Crown Ratio", GetType(TreeSurvey).GetProperty("LiveCrownRatio"))

            If keys(FieldKeys.Age).IsVisible Then columns.Add(FieldKeys.Age, "V", "Age Class", GetType(TreeSurvey).GetProperty("Age"))
            If keys(FieldKeys.AgeCategory).IsVisible Then columns.Add(FieldKeys.AgeCategory, "V", "Age Category", GetType(TreeSurvey).GetProperty("AgeCategory"))

            If keys(FieldKeys.Ownership).IsVisible Then columns.Add(FieldKeys.Ownership, "T", "Ownership", GetType(Tree).GetProperty("Ownership"))
            If keys(FieldKeys.Physiology).IsVisible Then columns.Add(FieldKeys.Physiology, "V", "Physiology", GetType(TreeSurvey).GetProperty("Physiology"))
            If keys(FieldKeys.Structural).IsVisible Then columns.Add(FieldKeys.Structural, "V", "Structure", GetType(TreeSurvey).GetProperty("Structural"))
            If keys(FieldKeys.SoilCondition).IsVisible Then columns.Add(FieldKeys.SoilCondition, "V", "Soil Condition", GetType(TreeSurvey).GetProperty("SoilCondition"))

            If keys(FieldKeys.Quality).IsVisible Then columns.Add(FieldKeys.Quality, "V", "Quality", GetType(TreeSurvey).GetProperty("Quality"))
            If keys(FieldKeys.LandscapeValue).IsVisible Then columns.Add(FieldKeys.LandscapeValue, "V", "Landscape Value", GetType(TreeSurvey).GetProperty("LandscapeValue"))
            If keys(FieldKeys.Potential).IsVisible Then columns.Add(FieldKeys.Potential, "V", "Potential", GetType(TreeSurvey).GetProperty("Potential"))
            If keys(FieldKeys.BatRoostPotential).IsVisible Then columns.Add(FieldKeys.BatRoostPotential, "V", "Bat Roost", GetType(TreeSurvey).GetProperty("BatRoost"))
            If keys(FieldKeys.Historical).IsVisible Then columns.Add(FieldKeys.Historical, "V", "Historical", GetType(TreeSurvey).GetProperty("Historical"))
            If keys(FieldKeys.Commemorative).IsVisible Then columns.Add(FieldKeys.Commemorative, "V", "Commemorative", GetType(TreeSurvey).GetProperty("Commemorative"))

            If keys(FieldKeys.Work).IsVisible Then columns.Add(FieldKeys.Work, "T", "Works", GetType(Tree).GetProperty("WorksSummaryOutstanding"))
            If keys(FieldKeys.EstimatedTimeHours).IsVisible Then columns.Add(FieldKeys.EstimatedTimeHours, "T", "WorkEstimate", GetType(Tree).GetProperty("WorksTotalEstimate"))
            If keys(FieldKeys.LastSurveyDate).IsVisible Then columns.Add(FieldKeys.LastSurveyDate, "T", "Surveyed", GetType(Tree).GetProperty("LastSurveyDate"))

            If keys(FieldKeys.ReInspectionDate).IsVisible Then columns.Add(FieldKeys.ReInspectionDate, "V", "Re-Inspect", GetType(TreeSurvey).GetProperty("ReInspectionDate"))
            If keys(FieldKeys.ReInspectionComments).IsVisible Then columns.Add(FieldKeys.ReInspectionComments, "V", "Inspection", GetType(TreeSurvey).GetProperty("InspectionCommentsSummary"))

            If keys(FieldKeys.CAVATValue).IsVisible Then columns.Add(FieldKeys.CAVATValue, "V", "CAVATValue", GetType(TreeSurvey).GetProperty("CAVATValue"))

            ' In mail-merge output LastRecord is always the final column, and it flags the final
            ' row with 1.
            If forMailMerge Then columns.Add(FieldKeys.Unknown, "T", "LastRecord", Nothing)

            ' DataTable columns cannot take a Nullable type, so nullable dates become Date
            ' columns, and booleans become String columns holding Yes or No. A property whose type
            ' is not listed here, or which GetProperty did not find, gets no column, and the row
            ' loop below skips it in the same way. The two type chains must therefore stay in
            ' step. Headers must also be distinct, because Columns.Add rejects a duplicate name.
            Dim result As New DataTable
            For Each col In columns
                Select Case col.Header
                    Case "SiteKey"
                        result.Columns.Add(col.Header, GetType(Integer))
                    Case "TreeKey"
                        result.Columns.Add(col.Header, GetType(Integer))
                    Case "LastRecord"
                        result.Columns.Add(col.Header, GetType(Integer))
                    Case Else
                        If col.PropertyInfo Is Nothing Then
                            Dim test = col.Header
                        Else
                            Dim colType = col.PropertyInfo.PropertyType
                            If colType Is GetType(String) Then
                                result.Columns.Add(col.Header, GetType(String))
                            ElseIf colType Is GetType(Date) Then
                                result.Columns.Add(col.Header, GetType(Date))
                            ElseIf colType Is GetType(Nullable(Of Date)) Then
                                result.Columns.Add(col.Header, GetType(Date))
                            ElseIf colType Is GetType(Integer) Then
                                result.Columns.Add(col.Header, GetType(Integer))
                            ElseIf colType Is GetType(Boolean) Then
                                result.Columns.Add(col.Header, GetType(String))
                            ElseIf colType Is GetType(Boolean?) Then
                                result.Columns.Add(col.Header, GetType(String))
                            ElseIf colType.IsSubclassOf(GetType(IQStaticItem)) Then
                                result.Columns.Add(col.Header, GetType(String))
                            ElseIf colType.IsSubclassOf(GetType(IQItem)) Then
                                result.Columns.Add(col.Header, GetType(String))
                            ElseIf colType Is GetType(IEnumerable(Of IQStaticItem)) Then
                                result.Columns.Add(col.Header, GetType(String))
                            ElseIf colType Is GetType(IEnumerable(Of IQItem)) Then
                                result.Columns.Add(col.Header, GetType(String))
                            End If
                        End If
                End Select
            Next
            ' SiteKey and TreeKey are counted from the rows written, not from stored IDs: a new
            ' site number starts whenever SiteName differs from that of the previous written tree.
            ' For site names A, A, B, A the rows get SiteKey 1, 1, 2, 3 and TreeKey 1, 2, 1, 1.
            ' Because lastSiteName starts empty, a first tree whose site name is empty or Nothing
            ' keeps SiteKey 0 and gets TreeKey 1.
            Dim lastSiteName As String = ""
            Dim treeNumber As Integer
            Dim siteNumber As Integer
            Dim lastRecordAdded As Boolean = False

            For Each treeItem In Me
                ' Non-tree records, and with worksOnly any tree without works, produce no row and
                ' do not advance the site or tree numbers.
                If treeItem.IsNonTree Then
                    Continue For
                End If
                If worksOnly AndAlso Not treeItem.TreeWorks.Count > 0 Then
                    Continue For
                End If
                If treeItem.SiteName = lastSiteName Then
                    treeNumber += 1
                Else
                    siteNumber += 1
                    treeNumber = 1
                    lastSiteName = treeItem.SiteName
                End If
                Dim newRow = result.NewRow
                ' The row is added to the table before its cells are filled; any cell left unset
                ' stays DBNull.
                result.Rows.Add(newRow)
                For Each col In columns
                    If col.Header = "SiteKey" Then
                        newRow(col.Header) = siteNumber
                    ElseIf col.Header = "TreeKey" Then
                        newRow(col.Header) = treeNumber
                    ElseIf col.Header = "LastRecord" Then
                        lastRecordAdded = True
                        ' Compares by reference against the collection's last element, which may
                        ' have been skipped above; the step after the loop covers that case.
                        If treeItem Is Me(Me.Count - 1) Then
                            newRow(col.Header) = 1
                        Else
                            newRow(col.Header) = 0
                        End If
                    ElseIf col.PropertyInfo Is Nothing Then
                        Dim test = col.Header
                    Else
                        Dim colType = col.PropertyInfo.PropertyType
                        If colType Is GetType(String) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType Is GetType(Date) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType Is GetType(Nullable(Of Date)) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType Is GetType(Integer) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType Is GetType(Boolean) Then
                            ' GetValue returns DBNull for a null value or a failed read, and such
                            ' a cell is left empty rather than written as No.
                            Dim boolVal = col.GetValue(treeItem)
                            If IsDBNull(boolVal) Then
                            ElseIf CBool(boolVal) Then
                                newRow(col.Header) = "Yes"
                            Else
                                newRow(col.Header) = "No"
                            End If
                        ElseIf colType Is GetType(Boolean?) Then
                            Dim boolVal = col.GetValue(treeItem)
                            If IsDBNull(boolVal) Then
                            ElseIf CBool(boolVal) Then
                                newRow(col.Header) = "Yes"
                            Else
                                newRow(col.Header) = "No"
                            End If
                        ElseIf colType.IsSubclassOf(GetType(IQStaticItem)) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType.IsSubclassOf(GetType(IQItem)) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType Is GetType(IEnumerable(Of IQStaticItem)) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        ElseIf colType Is GetType(IEnumerable(Of IQItem)) Then
                            newRow(col.Header) = col.GetValue(treeItem)
                        End If
                    End If
                Next
            Next
            ' Makes sure the last written row carries LastRecord 1 even when the collection's last
            ' element produced no row. With no rows, or without mail merge, nothing is set.
            If lastRecordAdded AndAlso result.Rows.Count > 0 Then
                result.Rows(result.Rows.Count - 1).Item("LastRecord") = 1
            End If
            Return result
        End Function
        ''' <summary>
        ''' Describes one report column: where its value is read from (Type), its DataTable header,
        ''' and the property to read by reflection.
        ''' </summary>
        Private Class TableColumn
            Public Type As String
            Public Header As String
            Public PropertyInfo As PropertyInfo
            Public FieldKey As FieldKeys

            Public Sub New(fieldKey As FieldKeys, type As String, header As String, propertyInfo As PropertyInfo)
                Me.FieldKey = fieldKey
                Me.Type = type
                Me.Header = header
                Me.PropertyInfo = propertyInfo
            End Sub
            ''' <summary>
            ''' Returns DBNull.Value in place of Nothing, so a null property gives an empty
            ''' DataRow cell. Any failure while reading is caught and ends at the Return DBNull.Value
            ''' below, for example a "S" column on a tree with no Area, or a "V" column with no
            ''' CurrentTreeSurvey.
            ''' </summary>
            Public Function GetValue(item As Tree) As Object
                ' A Type other than T, S or V leaves result as Nothing, so the cell gets DBNull.
                Try
                    Dim result As Object = Nothing
                    If Type = "T" Then
                        result = PropertyInfo.GetValue(item)
                    ElseIf Type = "S" Then
                        result = PropertyInfo.GetValue(item.Area.Site)
                    ElseIf Type = "V" Then
                        result = PropertyInfo.GetValue(item.CurrentTreeSurvey)
                    End If

                    If result Is Nothing Then
                        Return DBNull.Value
                    Else
                        Return result
                    End If
                Catch ex As Exception
                    ' Getting property info from a tree, currentsurvey, SITE etc
                End Try

                Return DBNull.Value
            End Function
        End Class
#End Region

    End Class
End Class

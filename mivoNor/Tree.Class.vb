' Gives a Tree read-only access to its current survey's values and defines helper types for map
' plotting, Eyeshot entities, restricted-rooting text and per-prefix error tallies. It also
' extends Tree.Collection with in-place sorting, duplicate-number detection, a validation summary
' and lazily calculated totals. Validation flows from ValidateTrees, which runs on a background
' task: it validates each tree, then runs CheckDuplicates, then ValidateAllTrees, which writes the
' summary into _ValidationErrors. ValidationErrors returns "" while allTreeValidationPending is
' set, and the second callback passed to RunTaskAsync is the only place that clears that flag.
' After that, a tree whose ValidationErrors changes triggers a timed worker that empties the
' cache, so the next read rebuilds the summary synchronously.
Imports System.ComponentModel
Imports System.ServiceModel.Security
Imports System.Windows
Imports System.Windows.Media.Animation
Imports mivoNor.Tree

Partial Public Class Tree
    Inherits DBClasses.DBC_Tree
    Implements IDataErrorInfo, IDisposable

#Region "Current Survey Values"

    ''' <summary>
    ''' Each property in this region reads straight from CurrentTreeSurvey on every call, with
    ''' nothing cached, so it follows whichever survey is current; with no current survey the access
    ''' throws a NullReferenceException.
    ''' </summary>
    Public ReadOnly Property Commemorative As CulturalValue
        Get
            Return CurrentTreeSurvey.Commemorative
        End Get
    End Property

    Public ReadOnly Property SafeRemainingLifeExpectancy As SafeRemainingLifeExpectancy
        Get
            Return CurrentTreeSurvey.SafeRemainingLifeExpectancy
        End Get
    End Property

    Public ReadOnly Property RiskFailure As FailurePotential
        Get
            Return CurrentTreeSurvey.RiskFailure
        End Get
    End Property

    Public ReadOnly Property RiskSize As RiskSize
        Get
            Return CurrentTreeSurvey.RiskSize
        End Get
    End Property

    Public ReadOnly Property RiskTarget As RiskTarget
        Get
            Return CurrentTreeSurvey.RiskTarget
        End Get
    End Property

    Public ReadOnly Property ReInspectionDate As Date?
        Get
            Return CurrentTreeSurvey.ReInspectionDate
        End Get
    End Property

    Public ReadOnly Property ReInspectionDateNet As Date?
        Get
            Return CurrentTreeSurvey.ReInspectionDateNet
        End Get
    End Property

    Public ReadOnly Property CAVATValue As Double?
        Get
            Return CurrentTreeSurvey.CAVATValue
        End Get
    End Property

#End Region

#Region "Map Tree Plot Object"
    ''' <summary>
    ''' One drawable plot of a tree on the map: TreeNo 0 stands for the whole tree, while a positive
    ''' TreeNo picks the species, locations, trunk and RPA entries carrying that number.
    ''' </summary>
    Public Class TreePlot
        Public Sub New(tree As Tree, treeNo As Integer)
            Me.Tree = tree
            Me.TreeNo = treeNo
        End Sub
        ''' <summary>
        ''' When a location is supplied, X and Y take its coordinates before searching the tree's
        ''' locations.
        ''' </summary>
        Public Sub New(tree As Tree, treeNo As Integer, treeLocation As TreeLocation)
            Me.Tree = tree
            Me.TreeNo = treeNo
            Me.Location = treeLocation
        End Sub
        Public Property Tree As Tree
        Public Property TreeNo As Double
        Public Property Location As TreeLocation
        Private _IsSelected As Boolean = False
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                ' The owning tree is notified on every assignment, including when the value does
                ' not change.
                Me.Tree.OnPlotSelected()
            End Set
        End Property
        ''' <summary>
        ''' Non-tree objects and whole-tree plots use the tree-level label; otherwise the first
        ''' species entry numbered like this plot wins. For example, plot 3 with species entries
        ''' numbered 1 and 3 shows entry 3's species, and with no match it falls back to the tree
        ''' label.
        ''' </summary>
        Public ReadOnly Property LabelSpecies As String
            Get
                If Not Me.Tree.IsNonTree Then
                    For Each ts As TreeSpecies In Me.Tree.Species
                        If ts.TreeNo > 0 AndAlso ts.TreeNo = Me.TreeNo Then
                            Return ts.Species.LabelSpecies
                        End If
                    Next
                End If
                Return Me.Tree.LabelSpecies
            End Get
        End Property
        ''' <summary>
        ''' The label is chosen in this order: the tag alone in tag-only mode, a point's type key
        ''' plus its number, empty for non-trees, the group form for numbered ranges, prefix plus
        ''' plot number, and finally the tree's own label. A tag exists only when MapDisplayTagNo is
        ''' on, so tag-only mode needs both settings.
        ''' </summary>
        Public ReadOnly Property LabelTreeNo As String
            Get
                Dim tags As String = ""
                If aESettings.Settings.MapDisplayTagNo Then
                    If Not String.IsNullOrEmpty(Me.Tree.TagNo) Then
                        tags = "#" & Me.Tree.TagNo
                    End If
                End If
                If aESettings.Settings.MapDisplayTagNoOnly AndAlso Not String.IsNullOrEmpty(tags) Then
                    Return tags
                ElseIf Me.Tree.IsPoint Then
                    Return Me.Tree.TreeType.Key & Me.Tree.TreeNo
                ElseIf Me.Tree.IsNonTree Then
                    Return ""
                Else
                    ' With range-as-group numbering, every numbered plot of a "T" range uses "G"
                    ' with the tree's own TreeNo, so all plots share one label. For example, T5
                    ' with TreeNo2 9 labels plot 7 from "G" and 5. A plot numbered 0 still falls
                    ' through to the tree label.
                    If arbDBStatic.Settings.NumberTreeRangeAsGroup AndAlso Me.Tree.TreeNoPrefix = "T" AndAlso Me.Tree.TreeNo2 > 0 Then
                        If Me.TreeNo > 0 Then
                            Return GetLabelTreeNo("G", Me.Tree.TreeNo, 0, tags)
                        End If
                    End If
                    If Me.TreeNo > 0 Then
                        Return GetLabelTreeNo(Me.Tree.TreeNoPrefix, Me.TreeNo, 0, tags)
                    Else
                        Return Me.Tree.LabelTreeNo
                    End If
                End If
            End Get
        End Property

        ''' <summary>
        ''' Plot 0 returns the tree's own points. Otherwise a new list is built from the locations
        ''' numbered like this plot that have coordinates set. As a side effect, SelectedLocation is
        ''' reset and then set to the point of an edit-mode location, with the last one found
        ''' winning. Because Point is a structure, assigning Nothing leaves it at (0,0).
        ''' </summary>
        Public ReadOnly Property Locations As List(Of LocationPoint)
            Get
                If Me.TreeNo = 0 Then
                    Return Me.Tree.LocationPoints
                Else
                    Locations = New List(Of LocationPoint)
                    Me.SelectedLocation = Nothing
                    For Each loc As TreeLocation In Me.Tree.Locations
                        If loc.TreeNo = Me.TreeNo Then
                            If Not loc.IsXYNotSet Then
                                Dim p As New System.Windows.Point(loc.LocationX, loc.LocationY)
                                Locations.Add(New LocationPoint With {.Point = p, .Location = loc})
                                If loc.IsEditMode Then
                                    Me.SelectedLocation = p
                                End If
                            End If
                        End If
                    Next
                End If
            End Get
        End Property
        ''' <summary>
        ''' Only a non-tree with a sub type can be non-curved; everything else is drawn as a curve.
        ''' </summary>
        Public ReadOnly Property IsCurve As Boolean
            Get
                If Me.Tree.IsNonTree AndAlso Me.Tree.TreeSubType IsNot Nothing Then
                    Return Me.Tree.TreeSubType.IsCurve
                Else
                    Return True
                End If
            End Get
        End Property
        Public Property SelectedLocation As System.Windows.Point
        ''' <summary>
        ''' A numbered plot takes the RPA that the current survey's trunks give for its number.
        ''' </summary>
        Public ReadOnly Property RPARadius As Double
            Get
                If Me.TreeNo > 0 Then
                    Return Me.Tree.CurrentTreeSurvey.Trunks.RPA(Me.TreeNo)
                Else
                    Return Me.Tree.RPARadius
                End If
            End Get
        End Property
        ''' <summary>
        ''' A numbered plot uses the first trunk with its number, converting that trunk's diameter
        ''' through TrunkRadiusMM. If no trunk matches, it falls back to the tree-wide radius.
        ''' </summary>
        Public ReadOnly Property TrunkRadius As Double
            Get
                If Me.TreeNo > 0 Then
                    For Each trunk As TreeTrunk In Me.Tree.CurrentTreeSurvey.Trunks
                        If trunk.TreeNo = Me.TreeNo Then
                            Return Me.Tree.TrunkRadiusMM(trunk.Diameter)
                        End If
                    Next
                    Return Me.Tree.TrunkRadius
                Else
                    Return Me.Tree.TrunkRadius
                End If
            End Get
        End Property
        ''' <summary>
        ''' The coordinate comes from the explicit location first, then from the first tree location
        ''' numbered like this plot that has an X value, then 0. Y below repeats the search
        ''' independently on LocationY.
        ''' </summary>
        Public ReadOnly Property X As Double
            Get
                If Me.Location IsNot Nothing AndAlso Me.Location.LocationX IsNot Nothing Then
                    Return Me.Location.LocationX
                ElseIf Me.TreeNo > 0 Then
                    For Each loc As TreeLocation In Me.Tree.Locations
                        If loc.LocationX IsNot Nothing AndAlso (loc.TreeNo = Me.TreeNo) Then
                            Return loc.LocationX
                        End If
                    Next
                    Return 0
                Else
                    Return Me.Tree.X
                End If
            End Get
        End Property
        Public ReadOnly Property Y As Double
            Get
                If Me.Location IsNot Nothing AndAlso Me.Location.LocationY IsNot Nothing Then
                    Return Me.Location.LocationY
                ElseIf Me.TreeNo > 0 Then
                    For Each loc As TreeLocation In Me.Tree.Locations
                        If loc.LocationY IsNot Nothing AndAlso loc.TreeNo = Me.TreeNo Then
                            Return loc.LocationY
                        End If
                    Next
                    Return 0
                Else
                    Return Me.Tree.Y
                End If
            End Get
        End Property
    End Class

#End Region

#Region "EyeShot"
    ''' <summary>
    ''' Pairs an Eyeshot entity with the tree number it was drawn for; the Collection overload wraps
    ''' both values into one entry.
    ''' </summary>
    Public Class EyeShotEntity
        Public Class Collection
            Inherits List(Of EyeShotEntity)
            Public Overloads Sub Add(entity As devDept.Eyeshot.Entities.Entity, treeNo As Double)
                Me.Add(New EyeShotEntity With {.Entity = entity, .TreeNo = treeNo})
            End Sub
        End Class

        Public TreeNo As Double
        Public Entity As devDept.Eyeshot.Entities.Entity
    End Class
#End Region

#Region "Restricted Rooting Extension Class"

    ''' <summary>
    ''' Holds the three text parts of a restricted-rooting note. Each setter ignores an unchanged
    ''' value and raises PropertyChanged only on a real change.
    ''' </summary>
    Public Class RestrictedRooting

        Private _direction As String
        Private _Distance As String
        Private _Obstacle As String

        Public Property Direction As String
            Get
                Return _direction
            End Get
            Set(value As String)
                If _direction = value Then Return
                _direction = value
                OnPropertyChanged("Direction")
            End Set
        End Property

        Public Property Distance As String
            Get
                Return _Distance
            End Get
            Set(value As String)
                If _Distance = value Then Return
                _Distance = value
                OnPropertyChanged("Distance")
            End Set
        End Property

        Public Property Obstacle As String
            Get
                Return _Obstacle
            End Get
            Set(value As String)
                If _Obstacle = value Then Return
                _Obstacle = value
                OnPropertyChanged("Obstacle")
            End Set
        End Property

        Public Property Attribute As String
            Get
                ' VB concatenates Nothing strings as "", so all three parts empty or unset gives
                ' "". Otherwise the parts are slash-joined even if some are empty, e.g. "N", ""
                ' and "wall" give "N//wall". Assignments to Attribute are discarded.
                If Me.Direction & Me.Distance & Me.Obstacle = "" Then Return ""
                Return Me.Direction & "/" & Me.Distance & "/" & Me.Obstacle
            End Get
            Set(value As String)

            End Set
        End Property

        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

#End Region

#Region "Validation Errors"

    ''' <summary>
    ''' Tallies how many objects share a prefix and how many of them carry validation errors.
    ''' </summary>
    Private Class SurveyErrors
        Public Property Count As Integer
        Public Property Incomplete As Integer
        Public Property Prefix As String
        Public Property Description As String

        ''' <summary>
        ''' Each summary starts with ", " so the fragments can be appended one after another. For
        ''' example, Count 1 of "trees" with Incomplete 1 gives ", 1 tree (incomplete)". Count 5
        ''' with Incomplete 2 gives ", 5 trees (2 incomplete)", and Count 3 with Incomplete 3 gives
        ''' "(all incomplete)". TrimEnd removes every trailing "s".
        ''' </summary>
        Public ReadOnly Property Summary As String
            Get
                If Count = 0 Then
                    Return ""
                Else
                    Dim text As String = ""
                    If Count = 1 Then
                        text &= ", " & Count & " " & Me.Description.TrimEnd("s") 'singular
                    ElseIf Count > 0 Then
                        text &= ", " & Count & " " & Me.Description
                    End If
                    If Me.Incomplete = 1 And Me.Count = 1 Then
                        text &= " (incomplete)"
                    ElseIf Me.Incomplete > 0 And Me.Incomplete = Me.Count Then
                        text &= " (all incomplete)"
                    ElseIf Me.Incomplete > 0 Then
                        text &= " (" & Me.Incomplete & " incomplete)"
                    End If
                    Return text
                End If
            End Get
        End Property
    End Class

#End Region

    Partial Public Class Collection
        Inherits DBClasses.DBC_Tree.Collection

        ''' <summary>
        ''' Records the time this collection instance was constructed.
        ''' </summary>
        Public Property CollectionLoaded As Date = Now
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Reorders the list in place by SortKey, keeping the same collection instance. The LINQ
        ''' ordering buffers the source on first enumeration, so the moves do not disturb it. For
        ''' example, [C,A,B] becomes [A,C,B] and then [A,B,C]; entries already in place are left
        ''' alone.
        ''' </summary>
        Public Sub Sort()
            Dim sorted = From entry In Me Order By entry.SortKey
            Dim i As Integer = 0
            For Each entry In sorted
                If Me.IndexOf(entry) <> i Then
                    Me.Remove(entry)
                    Me.Insert(i, entry)
                End If
                i += 1
            Next
        End Sub

#Region "Validate all trees in collection"
        ''' <summary>
        ''' While this is true, ValidationErrors reports "" instead of a partial summary.
        ''' </summary>
        Private allTreeValidationPending As Boolean = True

        ''' <summary>
        ''' The first lambda validates every tree, flags duplicates and builds the summary. The
        ''' second lambda receives an exception and logs it. It then reruns each tree's
        ''' property-changed validation with validatingAllTrees set, so TreeChanged ignores the
        ''' resulting notifications, and finally clears the pending flag and announces the new
        ''' summary.
        ''' </summary>
        Public Sub ValidateTrees()
            allTreeValidationPending = True
            InstantBackgroundWorker.RunTaskAsync(Sub()
                                                     Dim sw = New Stopwatch
                                                     sw.Start()
                                                     For Each surveyTree In Me
                                                         surveyTree.ValidateTree(True)
                                                     Next
                                                     sw.Stop()
                                                     CheckDuplicates()
                                                     ValidateAllTrees(True)
                                                 End Sub,
                                                 Sub(ex)
                                                     EH.Log(ex)
                                                     validatingAllTrees = True
                                                     For Each surveyTree In Me
                                                         surveyTree.ValidateTreeOnPropertyChanged()
                                                     Next
                                                     validatingAllTrees = False
                                                     allTreeValidationPending = False
                                                     OnPropertyChanged("ValidationErrors")
                                                 End Sub)
        End Sub
        ''' <summary>
        ''' Trees are bucketed by prefix, and any unknown prefix falls into the "" objects bucket.
        ''' Trees still marked Pending are validated here, and those left with error text count as
        ''' incomplete. For example, three T trees with one invalid plus one H tree give "3 trees (1
        ''' incomplete), 1 hedge".
        ''' </summary>
        Private Sub ValidateAllTrees(isAsynch As Boolean)
            Dim groups As New Dictionary(Of String, SurveyErrors)
            groups.Add("T", New SurveyErrors() With {.Prefix = "T", .Description = "trees"})
            groups.Add("G", New SurveyErrors() With {.Prefix = "G", .Description = "groups"})
            groups.Add("H", New SurveyErrors() With {.Prefix = "H", .Description = "hedges"})
            groups.Add("W", New SurveyErrors() With {.Prefix = "W", .Description = "woodlands"})
            groups.Add("A", New SurveyErrors() With {.Prefix = "A", .Description = "areas"})
            groups.Add("", New SurveyErrors() With {.Prefix = "", .Description = "objects"})

            For Each surveyTree In Me
                Dim grp As SurveyErrors = Nothing
                If Not groups.ContainsKey(surveyTree.TreeNoPrefix) Then
                    grp = groups("")
                Else
                    grp = groups(surveyTree.TreeNoPrefix)
                End If
                grp.Count += 1
                If surveyTree.IsValidationDirty = ValidationStatus.Pending Then
                    surveyTree.ValidateTree(isAsynch)
                End If
                ' VB string comparison treats Nothing as "", so only non-empty error text counts.
                If surveyTree.ValidationErrors > "" Then
                    grp.Incomplete += 1
                End If
            Next
            _ValidationErrors = ""
            For Each grp In groups.Values
                _ValidationErrors &= grp.Summary
            Next
            ' Strips the leading comma and space from the first fragment; empty groups contribute
            ' nothing.
            _ValidationErrors = _ValidationErrors.TrimStart(", ".ToCharArray)

        End Sub

        ''' <summary>
        ''' All flags are cleared first, then every pair is compared once, with i before j. A pair
        ''' is flagged when prefix and number both match, or when the earlier tree's positive
        ''' TreeNo2 equals the later tree's TreeNo regardless of prefix. For example, T1 with
        ''' TreeNo2 5 followed by T5 flags both trees.
        ''' </summary>
        Friend Sub CheckDuplicates()
            Dim siblings As New List(Of Tree)
            For Each surveyTree In Me
                surveyTree.isDuplicateTreeNumber = False
                siblings.Add(surveyTree)
            Next
            For i As Integer = 0 To siblings.Count - 1
                Dim current = siblings(i)
                If current IsNot Nothing Then
                    For j As Integer = i + 1 To siblings.Count - 1
                        Dim sibling = siblings(j)
                        If sibling IsNot Nothing Then
                            If (current.TreeNoPrefix = sibling.TreeNoPrefix And current.TreeNo = sibling.TreeNo) _
                                    Or (current.TreeNo2 > 0 And current.TreeNo2 = sibling.TreeNo) Then
                                current.isDuplicateTreeNumber = True
                                sibling.isDuplicateTreeNumber = True
                            End If
                        End If
                    Next
                End If
            Next
        End Sub

        Private _ValidationErrors As String = ""
        ''' <summary>
        ''' An empty cache is rebuilt synchronously on read, which also happens on every read when
        ''' the real summary is empty.
        ''' </summary>
        Public ReadOnly Property ValidationErrors As String
            Get
                If allTreeValidationPending Then Return ""
                If _ValidationErrors = "" Then
                    ValidateAllTrees(False)
                End If
                Return _ValidationErrors
            End Get

        End Property

        ''' <summary>
        ''' Ignores trees that are still loading and notifications raised during the bulk pass. A
        ''' change to a tree's ValidationErrors triggers the timed worker, which clears the cached
        ''' summary.
        ''' </summary>
        Private Sub TreeChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
            Dim changedTree As Tree = TryCast(sender, Tree)
            If changedTree Is Nothing Then Return
            If changedTree.IsLoading Then Return
            If validatingAllTrees Then Return
            If e.PropertyName = "ValidationErrors" Then
                tbwCheckAllTrees.TriggerWork()
            End If

        End Sub

        Private _tbwCheckAllTrees As TimedBackgroundWorker
        ''' <summary>
        ''' Created on first use; its work empties the cache and raises ValidationErrors so that
        ''' bound readers fetch a fresh summary.
        ''' </summary>
        Private ReadOnly Property tbwCheckAllTrees As TimedBackgroundWorker
            Get
                If _tbwCheckAllTrees Is Nothing Then
                    _tbwCheckAllTrees = New TimedBackgroundWorker("tbwCheckAllTrees", Sub()
                                                                                           _ValidationErrors = ""
                                                                                           OnPropertyChanged("ValidationErrors")
                                                                                       End Sub)
                End If
                Return _tbwCheckAllTrees
            End Get
        End Property

#End Region

#Region "Total Trees in Collection"

        ''' <summary>
        ''' The Totals object is created on first read and a recalculation is triggered before it is
        ''' returned; later reads return the same instance.
        ''' </summary>
        Public ReadOnly Property Total As Totals
            Get
                If _Total Is Nothing Then
                    _Total = New Totals
                    Debug.Print("CalculateTotals for " & Me.Count & " trees")
                    UpdateTotals()
                End If
                Return _Total
            End Get
        End Property

        Private tbwCalcTotals As TimedBackgroundWorker
        ''' <summary>
        ''' The worker is built once, with CalculateTotals passed for both of its delegates, and
        ''' each call triggers it again.
        ''' </summary>
        Public Sub UpdateTotals()
            If tbwCalcTotals Is Nothing Then
                tbwCalcTotals = New TimedBackgroundWorker("tbwCalcTotals", AddressOf CalculateTotals, AddressOf CalculateTotals)
            End If
            tbwCalcTotals.TriggerWork()
        End Sub

#End Region

        Private isSurveyPrepared As Boolean = False

    End Class
End Class

' Extends the Tree class with properties that sort a tree record by tree type, numbering and
' species, build its display text (title, map label, species, attribute and location summaries)
' and work out broadleaf and conifer counts. It keeps the list of map plots in step with the tree
' numbers and a CAD setting. It also turns changes in TPO applications, species, attributes and
' locations into property-change notifications. Species and location edits go through
' TriggerReplot, which starts a delayed background worker that ends in CallRePlot raising RePlot.
' Selection changes and OnPlotSelected raise RePlot directly, each with its own argument kind.
Option Strict On
Imports mivoNor.DBClasses
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Windows.Input
Imports System.Windows

Imports mivoNor.Global
Imports mivoNor.Core
Imports mivoNor.Classes.ExcelExport
Imports System.Text

Partial Public Class Tree
    Inherits DBC_Tree

#Region "Identifying"

    Public ReadOnly Property TPOSummary As String
        Get
            ' Both parts are optional. VB string comparison treats Nothing as "", so a missing TPO
            ' or tag is skipped like an empty one. For example, TPO "A1" with no tag gives "TPO:
            ' A1", because the trailing space is trimmed.
            Dim strLine As New StringBuilder
            If Me.TPO > "" Then strLine.Append("TPO: " & Me.TPO & " ")
            If TagNo > "" Then strLine.Append("Tag: " & TagNo & " ")
            Return strLine.ToString.Trim
        End Get
    End Property

    ''' <summary>
    ''' Declared WithEvents so that _TPOApplications_CollectionChanged is hooked to whatever
    ''' collection is assigned here.
    ''' </summary>
    Private WithEvents _TPOApplications As TPOApplication.Collection
    Public ReadOnly Property TPOApplications As TPOApplication.Collection
        Get
            Return _TPOApplications
        End Get
    End Property
    Private Sub _TPOApplications_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _TPOApplications.CollectionChanged
        ' An added application, and each later change to it, marks the tree changed so it is saved.
        If e.NewItems IsNot Nothing Then
            For Each item As TPOApplication In e.NewItems
                ' Changes to IsEditMode are ignored, so entering or leaving edit mode on an
                ' application does not report the tree as changed; every other property change
                ' re-raises TPOApplications.
                AddHandler item.PropertyChanged, Sub(s, a) If a.PropertyName <> "IsEditMode" Then OnPropertyChanged("TPOApplications")
            Next
        End If
        OnPropertyChanged("TPOApplications")
    End Sub

    Public ReadOnly Property TPOReferences As String()
        Get
            Dim references As New List(Of String)
            ' Gives one reference per TPO on the tree's site, in site order. It walks Survey.Site,
            ' so a tree with no survey or site cannot produce this list.
            For Each siteTPO In Me.Survey.Site.TPOs
                references.Add(siteTPO.TPOReference)
            Next
            Return references.ToArray
        End Get
    End Property

    Public ReadOnly Property Settings As aESettings
        Get
            Return arbDBStatic.Settings
        End Get
    End Property

    Public ReadOnly Property TreeTitle As String
        Get
            ' The job number comes from CurrentTreeSurvey, not from Me.Survey. For example, TreeNo
            ' 0 gives "TS -/" plus the job number, TreeNo 5 gives "TS 5/…", and TreeNo 5 with
            ' TreeNo2 8 gives "TS 5-8/…".
            If TreeNo = 0 Then
                Return "TS -/" & CurrentTreeSurvey.Survey.JobNo
            ElseIf TreeNo2 = 0 Then
                Return "TS " & TreeNo & "/" & CurrentTreeSurvey.Survey.JobNo
            Else
                Return "TS " & TreeNo & "-" & TreeNo2 & "/" & CurrentTreeSurvey.Survey.JobNo
            End If
        End Get
    End Property

    Public ReadOnly Property IsGroupOfTrees As Boolean
        Get
            ' A numbered range (TreeNo2 set) counts as a group whatever the tree type, so
            ' IsGroupOfTrees is true whenever IsRangeOfTrees is.
            If TreeNo2 > 0 Then
                Return True
            ElseIf Me.TreeType IsNot Nothing AndAlso Me.TreeType.IsGroupOfTrees Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsTree As Boolean
        Get
            ' A record with no tree type counts as a tree. This makes IsTree and IsNonTree exact
            ' opposites in every case.
            If Me.TreeType Is Nothing OrElse Me.TreeType.IsTree Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsNonTree As Boolean
        Get
            If Me.TreeType IsNot Nothing AndAlso Not Me.TreeType.IsTree Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsRemoved As Boolean
        Get
            ' True only when TreeStatusID equals 2; no other status counts as removed.
            Return TreeStatusID = 2
        End Get
    End Property

    Public ReadOnly Property IsShrub As Boolean
        Get
            If Me.TreeType IsNot Nothing AndAlso Me.TreeType.IsShrub Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsWoodlandOrHedge As Boolean
        Get
            If Me.TreeType IsNot Nothing AndAlso Me.TreeType.IsWoodlandOrHedge Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsHedge As Boolean
        Get
            If Me.TreeType IsNot Nothing AndAlso Me.TreeType.IsHedge Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsRangeOfTrees As Boolean
        Get
            If TreeNo2 > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsShape As Boolean
        Get
            If Me.TreeType Is Nothing Then
                Return False
            ElseIf "RX".Contains(Me.TreeType.Key) AndAlso HasPoints Then
                Return True
            ElseIf "P".Contains(Me.TreeType.Key) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsPoint As Boolean
        Get
            If Me.TreeType Is Nothing Then
                Return False
            ElseIf "X".Contains(Me.TreeType.Key) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsPoI As Boolean
        Get
            If Me.TreeType Is Nothing Then
                Return False
            ElseIf "P".Contains(Me.TreeType.Key) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Yes/No text for display and export, taken from the IsRestrictedRooting flag.
    ''' </summary>
    Public ReadOnly Property IsRestrictedRootingDisplay As String
        Get
            If IsRestrictedRooting Then
                Return "Yes"
            Else
                Return "No"
            End If
        End Get
    End Property

    Public ReadOnly Property IsRestrictedRootingBarrier As Boolean
        Get
            If Me.TreeType Is Nothing Then
                Return False
            ElseIf "R".Contains(Me.TreeType.Key) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property IsMultiPoint As Boolean
        Get
            ' Both IsMultiPoint and HasPoints are False unless the record is a non-tree with a
            ' subtype; only in that case are they opposites.
            If IsNonTree AndAlso Me.TreeSubType IsNot Nothing Then
                Return Not Me.TreeSubType.HasPoints
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasPoints As Boolean
        Get
            If IsNonTree AndAlso Me.TreeSubType IsNot Nothing Then
                Return Me.TreeSubType.HasPoints
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property HasLines As Boolean
        Get
            If IsNonTree AndAlso Me.TreeSubType IsNot Nothing Then
                Return Me.TreeSubType.HasLines
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Plain stored value with no change notification.
    ''' </summary>
    Private _GroupIndex As Integer
    Public Property GroupIndex As Integer
        Get
            Return _GroupIndex
        End Get
        Set(value As Integer)
            _GroupIndex = value
        End Set
    End Property

#Region "Plot"

    ''' <summary>
    ''' This getter changes _plots as it reads, so the plot list always matches the current
    ''' numbering and settings. Callers should treat every read as a possible rebuild.
    ''' </summary>
    Public ReadOnly Property Plots As IEnumerable(Of TreePlot)
        Get
            ' When groups are not drawn as one polyline, the list is rebuilt on every read, with
            ' one plot per location, each carrying TreeNo. Any state held on the earlier plot
            ' objects is dropped.
            If Not Settings.CADDrawGroupAsPolyline AndAlso IsGroupOfTrees Then
                _plots.Clear()
                For Each loc As TreeLocation In Locations
                    Dim newPlot = New TreePlot(Me, CInt(Me.TreeNo), loc)
                    Me._plots.Add(newPlot)
                Next
            ElseIf TreeNo2 = 0 Then
                ' A single tree keeps its one existing plot (number 0) across reads. The plot is
                ' rebuilt only if the count has drifted from 1.
                If _plots.Count <> 1 Then
                    _plots.Clear()
                    _plots.Add(New TreePlot(Me, 0))
                End If
            Else
                ' This branch is reached only when the polyline setting is on and TreeNo2 > 0.
                ' Plots are matched by number and reused, missing numbers get new plots appended,
                ' and leftover plots are removed. For example, range 3–5 with existing plots 3, 4
                ' and 7 keeps 3 and 4, adds 5 and drops 7. CInt rounds fractional tree numbers to
                ' the nearest integer, with halves going to the even number.
                Dim newPlots = New List(Of TreePlot)
                For newTreeNo = CInt(Me.TreeNo) To CInt(TreeNo2)
                    Dim found = False
                    For Each plot As TreePlot In Me._plots
                        If plot.TreeNo = newTreeNo Then
                            found = True
                            newPlots.Add(plot)
                            Exit For
                        End If
                    Next
                    If Not found Then
                        Dim newPlot = New TreePlot(Me, newTreeNo)
                        newPlots.Add(newPlot)
                        Me._plots.Add(newPlot)
                    End If
                Next

                'remove any old trees that are no longer in range
                For i = Me._plots.Count - 1 To 0 Step -1
                    ' The loop walks backwards so that RemoveAt does not shift the indices still
                    ' to be visited.
                    If Not newPlots.Contains(Me._plots.Item(i)) Then
                        Me._plots.RemoveAt(i)
                    End If
                Next
            End If

            Return Me._plots
        End Get
    End Property

    Public Sub OnPlotSelected()
        ' Raises RePlot with the PlotSelected kind straight away, without the delay that
        ' TriggerReplot uses.
        RaiseEvent RePlot(Me, New RePlotEventArgs With {.Plot = RePlotEventArgs.PlotArgs.PlotSelected})
    End Sub

#End Region

#Region "Species"
    Public ReadOnly Property Species As TreeSpecies.Collection
        Get
            Return _TreeSpecies
        End Get
    End Property

    Private Sub _TreeSpecies_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _TreeSpecies.PropertyChanged
        ' Changes made while loading are ignored, so filling the species list does not queue
        ' replots.
        If IsLoading Then Exit Sub

        ' The listed names are search, add-species and display helpers and are ignored. Any other
        ' species property change refreshes SpeciesSummary and queues a delayed replot.
        Select Case e.PropertyName
            Case "SpeciesSearch"
            Case "ShowSpeciesList"
            Case "NewSpeciesSpecies"
            Case "AddSpeciesTreeNo"
            Case "AddSpeciesQuantity"
            Case "AutoAddSpecies"
            Case "HasMultipleRecords"
            Case "ShowMultipleRecords"
            Case "ShowAddMoreButton"
            Case "TreeNoID"
            Case "Summary"
            Case "ShowAddNewSpecies"
            Case Else
                OnPropertyChanged("SpeciesSummary")
                TriggerReplot()
        End Select
    End Sub

    Public ReadOnly Property SpeciesSummary As String
        Get
            Return Species.Summary
        End Get
    End Property

    ''' <summary>
    ''' Return Common Species names for species join
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property SpeciesSummaryCommon As String
        Get
            ' Joins every entry's common-name summary with single spaces and trims the ends; an
            ' empty species list gives "".
            Dim strTree As New StringBuilder
            For Each spec In Me.Species
                strTree.Append(spec.SummaryCommon & " ")
            Next
            Return strTree.ToString.Trim
        End Get
    End Property

    Public ReadOnly Property SpeciesSummaryLatin As String
        Get
            Dim strTree As New StringBuilder
            For Each spec In Me.Species
                strTree.Append(spec.SummaryLatin & " ")
            Next
            Return strTree.ToString.Trim
        End Get
    End Property

    ''' <summary>
    ''' Return Ultimate Height from the species list
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property UltimateHeight As String
        Get
            If Me.Species.Count = 0 Then Return ""
            ' Only the first species entry is used. For example, an ultimate height of 12 gives
            ' "12m", and zero or less gives "".
            If Me.Species(0).Species.UltimateHeight > 0 Then
                Return Me.Species(0).Species.UltimateHeight & "m"
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Return Water Demand from the species list
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property WaterDemand As String
        Get
            If Me.Species.Count = 0 Then Return ""
            ' With a nullable ID, Nothing > 0 is not True, so a missing ID falls to "". An ID with
            ' no matching water demand gives Nothing through ?.
            If Me.Species(0).Species.WaterDemandID > 0 Then
                Return aEStatic.ArbStaticData.WaterDemands.ItemByID(Me.Species(0).Species.WaterDemandID.Value)?.ToString
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get number of conifers
    ''' </summary>
    ''' <remarks>Broadleaf/conifer selection for CSI-6993</remarks>
    Public ReadOnly Property NumberOfConifers As Integer
        Get
            ' Entries with Quantity -1 or no species are left out of the count. The rest are split
            ' by IsBroadleaf.
            Dim broadleaved As Integer
            Dim coniferous As Integer
            For Each spec In Me.Species
                If spec.Quantity <> -1 AndAlso Not (spec.Species Is Nothing) Then 'don't include group data in count if quantities are present - CSI-14031
                    If spec.Species.IsBroadleaf Then
                        broadleaved += spec.Quantity
                    Else
                        coniferous += spec.Quantity
                    End If
                End If
            Next
            Dim qty As Integer = NumberOfTrees
            ' If the split does not add up to NumberOfTrees, it is rescaled to that total. With
            ' nothing counted, half is broadleaf: 7 gives 4 broadleaf and 3 conifer, and 5 gives 2
            ' and 3. If only one kind was counted, all trees go to that kind. Otherwise the total
            ' is shared by proportion: 10 trees with 2 broadleaf and 3 conifer gives 4 and 6.
            If broadleaved + coniferous <> qty Then
                'old data might not have added up!
                If broadleaved = 0 And coniferous = 0 Then
                    broadleaved = CInt(qty / 2)
                ElseIf broadleaved = 0 Then
                    'no need to do anything, coniferous = qty
                ElseIf coniferous = 0 Then
                    broadleaved = qty
                Else
                    broadleaved = CInt(qty * (broadleaved / (broadleaved + coniferous)))
                End If
                coniferous = qty - broadleaved
            End If
            Return coniferous
        End Get
    End Property

    ''' <summary>
    ''' Get number of broadleaves
    ''' </summary>
    ''' <remarks>Broadleaf/conifer selection for CSI-6993</remarks>
    Public ReadOnly Property NumberOfBroadleaves As Integer
        Get
            ' This repeats the NumberOfConifers calculation exactly, so the two results always add
            ' up to NumberOfTrees. Any change to the rule must be made in both.
            Dim broadleaved As Integer
            Dim coniferous As Integer
            For Each spec In Me.Species
                If spec.Quantity <> -1 AndAlso Not (spec.Species Is Nothing) Then 'don't include group data in count if quantities are present - CSI-14031
                    If spec.Species.IsBroadleaf Then
                        broadleaved += spec.Quantity
                    Else
                        coniferous += spec.Quantity
                    End If
                End If
            Next
            Dim qty As Integer = NumberOfTrees
            If broadleaved + coniferous <> qty Then
                'old data might not have added up!
                If broadleaved = 0 And coniferous = 0 Then
                    broadleaved = CInt(qty / 2)
                ElseIf broadleaved = 0 Then
                    'no need to do anything, coniferous = qty
                ElseIf coniferous = 0 Then
                    broadleaved = qty
                Else
                    broadleaved = CInt(qty * (broadleaved / (broadleaved + coniferous)))
                End If
                coniferous = qty - broadleaved
            End If
            Return broadleaved
        End Get
    End Property

#End Region

#Region "Classification"
    Private _OwnershipID As Integer
    ''' <summary>
    ''' Its setter only stores the value. It raises no notification and does not touch Ownership.
    ''' </summary>
    Public Property OwnershipID As Integer
        Get
            Return _OwnershipID
        End Get
        Set(value As Integer)
            _OwnershipID = value
        End Set
    End Property
    Public Property Ownership As Ownership
        Get
            ' Read and written through the _Ownership holder under the name "Ownership".
            Return _Ownership.Value("Ownership")
        End Get
        Set(value As Ownership)
            _Ownership.SetValue(value, "Ownership")
        End Set
    End Property
    Public ReadOnly Property Ownerships As ICollectionView
        Get
            ' Returns a view of the shared ownership list, built by GetView with this tree's
            ' current ownership.
            Return aEStatic.ArbStaticData.Ownerships.GetView(Ownership)
        End Get
    End Property


    Public ReadOnly Property TreeAttributes As TreeAttribute.Collection
        Get
            Return _TreeAttributes
        End Get
    End Property

    Private Sub TreeAttributes_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _TreeAttributes.CollectionChanged
        ' An attribute changed in its row marks the tree changed as an added one does.
        If e.NewItems IsNot Nothing Then
            For Each item As TreeAttribute In e.NewItems
                ' Only a change of AttributeID re-raises TreeAttributesSummary; other attribute
                ' property changes do not.
                AddHandler item.PropertyChanged, Sub(s, a) If a.PropertyName = "AttributeID" Then OnPropertyChanged("TreeAttributesSummary")
            Next
        End If
        OnPropertyChanged("TreeAttributesSummary")
    End Sub

    ''' <summary>
    ''' Return comma delimited Tree Attributes
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TreeAttributesSummary As String
        Get
            ' Joins the summaries as a readable list by checking which item is first and which is
            ' last: one item gives "A", two give "A & B", and three give "A, B & C".
            If TreeAttributes.Count = 0 Then Return ""
            Dim strTree As New StringBuilder
            For Each treeAttrib As TreeAttribute In TreeAttributes
                If treeAttrib Is TreeAttributes(0) Then
                    strTree.Append(treeAttrib.Summary)
                ElseIf treeAttrib Is TreeAttributes(TreeAttributes.Count - 1) Then
                    strTree.Append(" & " & treeAttrib.Summary)
                Else
                    strTree.Append(", " & treeAttrib.Summary)
                End If
            Next treeAttrib
            Return strTree.ToString
        End Get
    End Property


    Public ReadOnly Property Locations As TreeLocation.Collection
        Get
            Return _Locations
        End Get
    End Property

    Public ReadOnly Property OSGridRef As String
        Get
            ' Starts as Nothing, so a tree with no locations returns Nothing. A newline is added
            ' only once the text is non-empty, so empty grid references at the start leave no
            ' blank lines.
            Dim all As String = Nothing
            For Each loc As TreeLocation In Locations
                If Not String.IsNullOrEmpty(all) Then
                    all &= vbNewLine
                End If
                all &= loc.OSGridRef
            Next
            Return all
        End Get
    End Property

    Private _LocationsToDelete As TreeLocation.Collection
    Public ReadOnly Property LocationsToDelete As TreeLocation.Collection
        Get
            Return _LocationsToDelete
        End Get
    End Property


    Private Sub _Locations_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _Locations.CollectionChanged
        ' Removed locations are unhooked with the same AddressOf target that was used to hook
        ' them, so the handler really detaches, and a replot is queued. Added locations are
        ' hooked. Every collection change refreshes the summary and the primary location.
        If e.OldItems IsNot Nothing Then
            For Each Location As TreeLocation In e.OldItems
                RemoveHandler Location.PropertyChanged, AddressOf _Locations_Changed
            Next
            TriggerReplot()
        End If
        If e.NewItems IsNot Nothing Then
            For Each Location As TreeLocation In e.NewItems
                AddHandler Location.PropertyChanged, AddressOf _Locations_Changed
            Next
        End If

        OnPropertyChanged("LocationsSummary")
        OnPropertyChanged("PrimaryLocation")
    End Sub

    Private Sub _Locations_Changed(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Changes while loading are ignored. Any error raised while handling a location change is
        ' logged here and not passed on to the code that set the property.
        If IsLoading Then Exit Sub

        Try

            ' Only coordinate edits refresh the summary and primary location and queue a replot;
            ' other location properties are ignored.
            If e.PropertyName = "LocationX" Or e.PropertyName = "LocationY" Then
                OnPropertyChanged("LocationsSummary")
                OnPropertyChanged("PrimaryLocation")
                TriggerReplot()
            ElseIf e.PropertyName = "IsSelected" Then
                ' Selecting a location moves the selection marker only when the tree has exactly
                ' one plot and that location has coordinates. A coordinate that is not set is read
                ' as 0.
                If _plots.Count = 1 AndAlso Not (CType(sender, TreeLocation)).IsXYNotSet Then
                    _plots.Item(0).SelectedLocation = New Windows.Point((CType(sender, TreeLocation)).LocationX.GetValueOrDefault, (CType(sender, TreeLocation)).LocationY.GetValueOrDefault)
                    TriggerReplot()
                End If
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try

    End Sub

    Public ReadOnly Property LocationsSummary As String
        Get
            Dim all As New StringBuilder
            For Each loc As TreeLocation In Locations
                all.Append(loc.Summary & vbNewLine)
            Next
            ' Every summary is followed by a newline. TrimEnd then strips all trailing CR and LF
            ' characters, so the last line ends cleanly and empty trailing summaries leave nothing
            ' behind.
            Return all.ToString.TrimEnd(vbCrLf.ToCharArray)
        End Get
    End Property

    Public ReadOnly Property PrimaryLocation As TreeLocation
        Get
            ' Returns the first location whose X/Y is set. If none is set, it falls back to the
            ' first location, so the result is Nothing only when there are no locations at all.
            If Locations.Count = 0 Then Return Nothing
            For Each loc As TreeLocation In Locations
                If loc.IsXYSet Then
                    Return loc
                End If
            Next
            Return Locations(0)
        End Get
    End Property
    Public ReadOnly Property PrimaryGPSLocation As TreeLocation
        Get
            ' Like PrimaryLocation, but with no fallback: it returns Nothing unless some location
            ' has X/Y set.
            If Locations.Count = 0 Then Return Nothing
            For Each loc As TreeLocation In Locations
                If loc.IsXYSet Then
                    Return loc
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property PrimaryWGS84Location As TreeLocation
        Get
            ' Returns the first location with WGS84 coordinates set, or Nothing if there is none.
            If Locations.Count = 0 Then Return Nothing
            For Each loc As TreeLocation In Locations
                If loc.IsWGS84Set Then
                    Return loc
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Property What3Words As String
        Get
            Return _What3Words
        End Get
        Set(ByVal value As String)
            ' Raises What3Words even when the value has not changed.
            _What3Words = value
            OnPropertyChanged("What3Words")
        End Set
    End Property
    ''' <summary>
    ''' What3Words output link for excel or html
    ''' </summary>
    ''' <value>
    ''' Link to what3words map
    ''' </value>
    ''' <returns>
    ''' Link to what3words map
    ''' </returns>
    ''' <remarks>
    ''' Returns cached value of What3Words variable
    ''' </remarks>
    Public ReadOnly Property What3WordsOutput As ExcelHyperlink
        Get
            ' The same null-or-empty test as MissingWhat3Words, so a hyperlink exists exactly when
            ' MissingWhat3Words is False. The text is the words prefixed with "///", and the
            ' address is the public what3words site path followed by the words.
            If String.IsNullOrEmpty(What3Words) Then
                Return Nothing
            Else
                Return New ExcelHyperlink With {.Text = "///" & What3Words, .Address = "https://what3words.com/" & What3Words}
            End If
        End Get
    End Property
    ''' <summary>
    ''' Is Location data potentially Missing?
    ''' </summary>
    ''' <value>
    ''' Boolean value indicating present or missing words
    ''' </value>
    ''' <returns>
    ''' Boolean value indicating present or missing words
    ''' </returns>
    ''' <remarks>
    ''' Returns data for filtering/conditional formatting
    ''' </remarks>
    Public ReadOnly Property MissingWhat3Words As Boolean
        Get
            Return String.IsNullOrEmpty(What3Words)
        End Get
    End Property

    Friend Sub TriggerReplot()

        ' Nothing is queued in design mode or while loading. It is also skipped when no location
        ' has X/Y and there are no entities, because PrimaryLocation falls back to an unset first
        ' location.
        If DataManager.InDesignMode Then Exit Sub
        If IsLoading Then Exit Sub
        If (PrimaryLocation Is Nothing OrElse PrimaryLocation.IsXYNotSet) AndAlso Entities.Count = 0 Then Exit Sub

        ' The worker is created on first use and then reused, so later triggers go through the
        ' same worker. When it fires, it runs CallRePlot(False), which is a full replot.
        If tbwRePlot Is Nothing Then
            tbwRePlot = New TimedBackgroundWorker("tbwRePlot",
                                                  Nothing,
                                                  Sub(ex) CallRePlot(False)) 'queue replot if 2.5 secs have elapsed since last change
            tbwRePlot.TimerDelay = 2500
        End If
        tbwRePlot.TriggerWork()
    End Sub

    ''' <summary>
    ''' Raises nothing unless ValidCoordinates passes. rePlotOnly picks the RePlotOnly kind over the
    ''' full RePlot kind.
    ''' </summary>
    Public Overloads Sub CallRePlot(rePlotOnly As Boolean)
        If DataManager.InDesignMode Then Exit Sub
        If Not ValidCoordinates() Then
            Exit Sub
        Else
            If rePlotOnly Then
                RaiseEvent RePlot(Me, New RePlotEventArgs With {.Plot = RePlotEventArgs.PlotArgs.RePlotOnly})
            Else
                RaiseEvent RePlot(Me, New RePlotEventArgs With {.Plot = RePlotEventArgs.PlotArgs.RePlot})
            End If
        End If
    End Sub

    Public Event RePlot As RePlotEventHandler
    Private Function ValidCoordinates() As Boolean
        ' Both X and Y must be non-zero and not NaN. For example, X = 0 blocks every CallRePlot,
        ' even when Y is valid.
        Return (Not X = 0 And Not Double.IsNaN(X) And Not Y = 0 And Not Double.IsNaN(Y))
    End Function

    ''' <summary>
    ''' Is the tree selected?
    ''' </summary>
    ''' <value>
    ''' Boolean indicating whether tree selected on screen
    ''' </value>
    ''' <returns>
    ''' Boolean indicating whether tree selected on screen
    ''' </returns>
    ''' <remarks>
    ''' Used to detect and show selected items on screen
    ''' </remarks>
    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            ' Setting the same value does nothing, which avoids repeated notifications and replot
            ' events.
            If _IsSelected = value Then Exit Property
            _IsSelected = value
            ' Plots are updated only if some already exist, so selecting a tree never creates
            ' plots. Reading Plots can still rebuild the list first, following its own rules,
            ' before the flag is copied to each plot.
            If _plots.Count > 0 Then
                For Each plot In Plots
                    plot.IsSelected = value
                Next
            End If
            OnPropertyChanged("IsSelected")
            RaiseEvent RePlot(Me, New RePlotEventArgs With {.Plot = RePlotEventArgs.PlotArgs.IsSelected})
        End Set
    End Property

    Public Property IsOnMap() As Boolean
        Get
            Return _isOnMap
        End Get
        Set(ByVal value As Boolean)
            ' Raises IsOnMap on every set, even when the value is unchanged.
            _isOnMap = value
            OnPropertyChanged("IsOnMap")
        End Set
    End Property

#Region "Tree Label"

    Public ReadOnly Property LabelTreeNo As String
        Get
            Try
                Dim displayTagNo As String = Me.TagNo
                ' The tag number is shown on the label only when the MapDisplayTagNo setting is
                ' on. Any error while building the label, including an overflow in GetLabelTreeNo,
                ' gives "".
                If Not aESettings.Settings.MapDisplayTagNo Then
                    displayTagNo = ""
                End If

                Return GetLabelTreeNo(TreeNoPrefix, TreeNo, TreeNo2, displayTagNo)
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Shared, so labels can be built from raw values without a Tree.
    ''' </summary>
    Friend Shared Function GetLabelTreeNo(treeNoPrefix As String, treeNo As Double, treeNo2 As Double, tagNo As String) As String
        Dim strLine As New StringBuilder

        ' The prefix is dropped only when ExcludeTPrefix is on and the prefix is exactly "T"; any
        ' other prefix is always shown.
        If Not arbDBStatic.Settings.ExcludeTPrefix Or treeNoPrefix <> "T" Then
            strLine.Append(treeNoPrefix)
        End If

        ' Whole numbers print with no decimals, and others with one or two. For example, prefix
        ' "T", 12, 15 and tag "A7" give "T12-15 A7", and 4.25 with no second number gives "T4.25".
        ' CInt overflows on very large values.
        If treeNo = CInt(treeNo) Then
            strLine.Append(treeNo.ToString("0"))
        Else
            strLine.Append(treeNo.ToString("0.0#"))
        End If
        If treeNo2 > 0 Then
            If treeNo2 = CInt(treeNo2) Then
                strLine.Append("-" & treeNo2.ToString("0") & " ")
            Else
                strLine.Append("-" & treeNo2.ToString("0.0#") & " ")
            End If
        Else
            strLine.Append(" ")
        End If
        If tagNo > "" Then strLine.Append(tagNo & " ")

        Return strLine.ToString.Trim
    End Function

    Public ReadOnly Property LabelSpecies As String
        Get
            Try
                ' Non-trees are labelled by type: X types get no label, and otherwise the subtype
                ' text is used, or the type description if there is no subtype.
                If IsNonTree Then
                    If TreeType IsNot Nothing AndAlso TreeType.Key = "X" Then
                        Return ""
                    ElseIf TreeSubType IsNot Nothing Then
                        Return TreeSubType.ToString
                    Else
                        Return TreeType.TreeTypeDescription
                    End If
                Else
                    ' With more than two species, the configured text replaces the list if it is
                    ' set. Otherwise labels are joined as "A", "A & B" or "A, B & C". Entries with
                    ' no species are skipped, and any error gives "".
                    If Me.Species.Count > 2 AndAlso Not String.IsNullOrEmpty(arbDBStatic.Settings.MultipleSpeciesText) Then
                        Return arbDBStatic.Settings.MultipleSpeciesText
                    End If

                    If Me.Species.Count > 0 Then
                        Dim allSpecies As New List(Of String)
                        For Each spec In Me.Species
                            If Not spec.Species Is Nothing Then allSpecies.Add(spec.Species.LabelSpecies)
                        Next
                        Dim strLine As New StringBuilder
                        For Each speciesLabel In allSpecies
                            If strLine.Length = 0 Then 'first result
                                strLine.Append(speciesLabel)
                            ElseIf speciesLabel Is allSpecies.Item(allSpecies.Count - 1) Then
                                strLine.Append(" & " & speciesLabel)
                            Else
                                strLine.Append(", " & speciesLabel)
                            End If
                        Next
                        Return strLine.ToString
                    End If
                End If
            Catch
            End Try
            Return ""
        End Get
    End Property

#End Region

#End Region

#End Region
End Class

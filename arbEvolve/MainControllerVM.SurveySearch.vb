' Filters, sorts and presents the survey list and related panes of the main view model. The WPF
' collection view calls the FilterEventArgs handler for each survey, and that handler defers to
' the Boolean SurveyFilter. SurveyFilter applies the archive switch, then the text, date,
' tree-number and location criteria in turn, loading a survey's tree data when a criterion needs
' it. Each search setter stores its value, raises change notification and refreshes the list: the
' free-text search refreshes the view at once, and the others go through tbwRefreshSearch. Other
' members create tab and tree controls on first use, track SQL connection state, and hook survey
' events so that archiving or deleting a survey re-filters the list.
Imports System.Collections.ObjectModel
Imports mivoNor.DBClasses
Imports System.Collections.Generic
Imports mivoNor
Imports System.Windows.Media
Imports System.Windows
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Collections.Specialized
Imports mivoNor.EH
Imports evriLio
Imports arbEvolve.UI
Imports System.Windows.Threading

Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel

#Region " Search Trees "

    ''' <summary>
    ''' Builds one ArchiveYear per distinct Age across Surveys, ordered by ascending Age, and then
    ''' adds a trailing ArchiveYear with no survey. Returns Nothing until Surveys exists.
    ''' </summary>
    Public ReadOnly Property SurveyArchiveYears As List(Of ArchiveYear)
        Get
            If Surveys Is Nothing Then Return Nothing
            ' The list is rebuilt when it holds only the trailing entry. For example, if Surveys
            ' was empty on the first call, the list is just that one item, so a later call after
            ' surveys arrive builds it again.
            If _SurveyArchiveYears Is Nothing OrElse _SurveyArchiveYears.Count = 1 Then
                Dim years As New SortedDictionary(Of Integer, ArchiveYear)
                For Each srvy As Survey In Surveys
                    Dim year As New ArchiveYear With {.Survey = srvy}
                    ' The first survey seen for an Age represents that year, and later surveys
                    ' with the same Age are skipped.
                    If Not years.ContainsKey(year.Age) Then years.Add(year.Age, year)
                Next
                Dim archiveYears As New List(Of ArchiveYear)
                For Each year As ArchiveYear In years.Values
                    archiveYears.Add(year)
                Next
                ' This entry has no Survey and always sits last, after the sorted years.
                archiveYears.Add(New ArchiveYear())
                _SurveyArchiveYears = archiveYears
            End If
            ' Picks the lowest-Age year as the default selection, so the archive filter has a year
            ' to validate against as soon as the list exists.
            If SurveyArchiveYear Is Nothing Then SurveyArchiveYear = _SurveyArchiveYears(0)
            Return _SurveyArchiveYears
        End Get
    End Property

#Region " Surveys Search Criteria  "

    ''' <summary>
    ''' Handler for the collection view's Filter event. It initialises only the surveys that pass
    ''' the filter, so hidden surveys are not initialised by filtering.
    ''' </summary>
    Private Sub SurveyFilter(ByVal sender As Object, ByVal e As FilterEventArgs)
        Dim _survey As Survey = CType(e.Item, Survey)
        e.Accepted = SurveyFilter(_survey)
        If e.Accepted = True Then
            If _survey IsNot Nothing Then
                If _survey.Initialised = False Then
                    _survey.Initialise()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each criterion returns False as soon as it fails, so the later and costlier checks run only
    ''' for surveys that passed the earlier ones. With every search field empty, only the archive
    ''' rules apply.
    ''' </summary>
    Private Function SurveyFilter(ByVal s As Survey) As Boolean

        ' ShowArchived chooses one of two disjoint sets: surveys whose file name contains
        ' "archive" in any letter case, or all other surveys. No setting shows both.
        If Not ShowArchived And s.FileName.ToLower.Contains("archive") Then Return False
        If ShowArchived And Not s.FileName.ToLower.Contains("archive") Then Return False
        ' In archive mode, the selected ArchiveYear narrows the list further through its own
        ' Validate rule.
        If ShowArchived AndAlso SurveyArchiveYear IsNot Nothing AndAlso SurveyArchiveYear.Validate(s) = False Then Return False

        Dim ret As Boolean = True
        ' The text matches when it appears, ignoring case, in either the file name or the job
        ' number.
        If Not String.IsNullOrWhiteSpace(SearchSurveys) Then
            ret = False
            If s Is Nothing Then Return False

            If s.FileName.ToLower.Contains(SearchSurveys.ToLower) Then ret = True
            If s.JobNo.ToLower.Contains(SearchSurveys.ToLower) Then ret = True

            If ret = False Then Return False

        End If
        ' A survey passes the date check if any survey record on any of its trees falls within the
        ' range. Bounds are inclusive, because only dates strictly outside a bound are skipped.
        If ret AndAlso (SearchSurveysDateFrom IsNot Nothing Or SearchSurveysDateTo IsNot Nothing) Then
            If (IsAccordPC AndAlso s.HasTreesToLoad = False) And s.Trees Is Nothing Then
                Stop
            End If
            ' Forces the survey's tree data to load, because the date check needs Trees. This can
            ' make filtering slow when a date range is set across many unloaded surveys.
            If s.HasTreesToLoad OrElse s.Trees Is Nothing Then s.LoadSurveyDataNow()
            ret = False
            ' If Trees is still empty after loading, no record matches, ret stays False and the
            ' survey is rejected.
            For Each t As Tree In s.Trees
                For Each c As TreeSurvey In t.TreeSurveys
                    If SearchSurveysDateFrom IsNot Nothing AndAlso c.Survey.SurveyDate < SearchSurveysDateFrom Then Continue For
                    If SearchSurveysDateTo IsNot Nothing AndAlso c.Survey.SurveyDate > SearchSurveysDateTo Then Continue For
                    ret = True
                    Exit For
                Next
                If ret Then Exit For
            Next
            If ret = False Then Return False
        End If
        ' A survey passes if at least one tree number lies within the range. Both bounds are
        ' inclusive and either one may be left open.
        If ret AndAlso (SearchSurveysTreeNoFrom.HasValue Or SearchSurveysTreeNoTo.HasValue) Then
            If s.HasTreesToLoad OrElse s.Trees Is Nothing Then s.LoadSurveyDataNow()
            ret = False
            For Each t As Tree In s.Trees
                If SearchSurveysTreeNoFrom.HasValue AndAlso t.TreeNo < SearchSurveysTreeNoFrom.Value Then Continue For
                If SearchSurveysTreeNoTo.HasValue AndAlso t.TreeNo > SearchSurveysTreeNoTo.Value Then Continue For
                ret = True
                Exit For
            Next
            If ret = False Then Return False
        End If
        ' Location filtering requires at least one of the four coordinate bounds. A survey passes
        ' if any location on any tree has both X and Y inside the range.
        If ret AndAlso (SearchSurveysFromLocationX.HasValue Or SearchSurveysFromLocationY.HasValue Or SearchSurveysToLocationX.HasValue Or SearchSurveysToLocationY.HasValue) Then
            ' Archived surveys with no tree data and nothing pending get their summary read from
            ' the XML data file first, before the usual load check below.
            If s.HasTreesToLoad = False AndAlso s.Trees Is Nothing AndAlso s.IsArchived = True Then
                XmlDataFile.LoadSurveySummaryOnly(Nothing, s)
            End If
            If (IsAccordPC AndAlso s.HasTreesToLoad = False) And s.Trees Is Nothing Then
                Stop
            End If
            If s.HasTreesToLoad OrElse s.Trees Is Nothing Then s.LoadSurveyDataNow()
            ret = False
            For Each t As Tree In s.Trees
                For Each l As TreeLocation In t.Locations
                    ' Locations with a missing coordinate can never match.
                    If l.LocationX Is Nothing OrElse l.LocationY Is Nothing Then Continue For ' next record
                    ' LocationWithin returns False when an axis has no bounds at all. A location
                    ' search therefore needs a bound on both X and Y; the string setters always
                    ' set both or clear both.
                    If LocationWithin(SearchSurveysFromLocationX, SearchSurveysToLocationX, l.LocationX) = False Then Continue For ' next record
                    If LocationWithin(SearchSurveysFromLocationY, SearchSurveysToLocationY, l.LocationY) = False Then Continue For ' next record
                    If IsAccordPC AndAlso SearchSurveysFromLocationX.HasValue AndAlso SearchSurveysToLocationY.HasValue Then
                        IO.File.AppendAllText("P:\CSH.txt", s.SurveyFile & vbTab & t.TreeNo & vbTab & l.LocationX & vbTab & l.LocationY & vbNewLine)
                    End If
                    ret = True
                    Exit For ' is good, so end search
                Next
                If ret Then Exit For ' is good, so end search
            Next
            If ret = False Then Return False
        End If

        If ret = True Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Scales the stored value into the units of the search bound, then compares it strictly, so a
    ''' value equal to a bound is excluded. For example, from 100 and to 200 with a stored value of
    ''' 150000: units is 1000, the scaled value is 150, and it is inside the range.
    ''' </summary>
    Private Function LocationWithin(ByVal fromPoint As Double?, ByVal toPoint As Double?, ByVal value As Double?) As Boolean
        If value Is Nothing Then Return False
        ' With no bounds on this axis the value is rejected, never accepted.
        If fromPoint Is Nothing AndAlso toPoint Is Nothing Then Return False
        Dim units As Double = 0
        If fromPoint IsNot Nothing Then
            ' The unit scale is guessed from the lower bound when there is one, and otherwise from
            ' the upper bound.
            units = UnitsAdjustment(fromPoint.Value, value.Value)
        Else
            units = UnitsAdjustment(toPoint.Value, value.Value)
        End If
        ' If the value is not near the bound in metres, kilometres or millimetres, the location is
        ' rejected outright.
        If units = 0 Then Return False
        If fromPoint Is Nothing Then
            Return (value.Value / units) < toPoint.Value
        ElseIf toPoint Is Nothing Then
            Return (value.Value / units) > fromPoint.Value
        Else
            Return (value.Value / units) > fromPoint.Value AndAlso (value.Value / units) < toPoint.Value
        End If
    End Function

    ''' <summary>
    ''' Returns the divisor that brings value within 0.5 to 1.5 times point. With point 100: a value
    ''' of 120 gives 1; 120000 gives 1000, which scales back to 120; and 0.12 gives 0.001, which
    ''' also scales to 120.
    ''' </summary>
    Private Function UnitsAdjustment(ByVal point As Double, ByVal value As Double) As Double
        ' 1m, meters
        If value > point * 0.5 And value < point * 1.5 Then Return 1

        ' 1000.0m, kms
        If value > point * 0.5 * 1000 And value < point * 1.5 * 1000 Then Return 1000

        ' 1mm, millimeters
        If value > point * 0.5 / 1000 And value < point * 1.5 / 1000 Then Return 0.001

        ' Nothing matched. A zero or negative point always lands here, because each lower limit is
        ' then at or above its upper limit.
        Return 0
    End Function

    ''' <summary>
    ''' Free-text search. Unlike the other criteria, it refreshes the view straight away instead of
    ''' going through tbwRefreshSearch.
    ''' </summary>
    Public Property SearchSurveys As String
        Get
            Return _SearchSurveys
        End Get
        Set(value As String)
            _SearchSurveys = value
            OnPropertyChanged("SearchSurveys")
            If _SurveysList IsNot Nothing Then
                _SurveysList.View.Refresh()
            End If
        End Set
    End Property
    Public Property SearchSurveysDateFrom() As Date?
        Get
            Return _SearchSurveysDateFrom
        End Get
        Set(ByVal value As Date?)
            _SearchSurveysDateFrom = value
            OnPropertyChanged("SearchSurveysDateFrom")
            If _SurveysList IsNot Nothing Then
                ' The range criteria go through tbwRefreshSearch rather than refreshing the view
                ' directly.
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public Property SearchSurveysDateTo() As Date?
        Get
            Return _SearchSurveysDateTo
        End Get
        Set(ByVal value As Date?)
            _SearchSurveysDateTo = value
            OnPropertyChanged("SearchSurveysDateTo")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public Property SearchSurveysTreeNoFrom() As Integer?
        Get
            Return _SearchSurveysTreeNoFrom
        End Get
        Set(ByVal value As Integer?)
            _SearchSurveysTreeNoFrom = value
            OnPropertyChanged("SearchSurveysTreeNoFrom")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public Property SearchSurveysTreeNoTo() As Integer?
        Get
            Return _SearchSurveysTreeNoTo
        End Get
        Set(ByVal value As Integer?)
            _SearchSurveysTreeNoTo = value
            OnPropertyChanged("SearchSurveysTreeNoTo")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public Property SearchSurveysFromLocation() As String
        Get
            Return _SearchSurveysFromLocation
        End Get
        Set(ByVal value As String)
            _SearchSurveysFromLocation = value
            OnPropertyChanged("SearchSurveysFromLocation")
            ' The expected form is "X / Y", for example "12 / 34" giving X = 12 and Y = 34.
            ' Parts after the second are ignored. Numbers are read in the current culture, and
            ' text that is not a pair of numbers clears both coordinates.
            If Not String.IsNullOrWhiteSpace(SearchSurveysFromLocation) AndAlso SearchSurveysFromLocation.Contains("/") Then
                Dim itms As String() = SearchSurveysFromLocation.Split("/"c)
                Dim x As Double, y As Double
                ' Containing "/" guarantees at least two parts, so itms(1) exists. Setting X and Y
                ' here triggers their own refreshes as well as the one below.
                If Double.TryParse(itms(0).Trim, x) AndAlso Double.TryParse(itms(1).Trim, y) Then
                    SearchSurveysFromLocationX = x
                    SearchSurveysFromLocationY = y
                Else
                    SearchSurveysFromLocationX = Nothing
                    SearchSurveysFromLocationY = Nothing
                End If
            Else
                SearchSurveysFromLocationX = Nothing
                SearchSurveysFromLocationY = Nothing
            End If
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public Property SearchSurveysFromLocationX() As Double?
        Get
            Return _SearchSurveysFromLocationX
        End Get
        Set(ByVal value As Double?)
            _SearchSurveysFromLocationX = value
            OnPropertyChanged("SearchSurveysFromLocationX")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public Property SearchSurveysFromLocationY() As Double?
        Get
            Return _SearchSurveysFromLocationY
        End Get
        Set(ByVal value As Double?)
            _SearchSurveysFromLocationY = value
            OnPropertyChanged("SearchSurveysFromLocationY")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property
    Public Property SearchSurveysToLocation() As String
        Get
            Return _SearchSurveysToLocation
        End Get
        Set(ByVal value As String)
            _SearchSurveysToLocation = value
            OnPropertyChanged("SearchSurveysToLocation")
            ' Same "X / Y" parsing as the from-location, but this check tests only for empty text,
            ' not whitespace.
            If Not String.IsNullOrEmpty(SearchSurveysToLocation) AndAlso SearchSurveysToLocation.Contains("/") Then
                Dim itms As String() = SearchSurveysToLocation.Split("/"c)
                Dim x As Double, y As Double
                If Double.TryParse(itms(0).Trim, x) AndAlso Double.TryParse(itms(1).Trim, y) Then
                    SearchSurveysToLocationX = x
                    SearchSurveysToLocationY = y
                Else
                    SearchSurveysToLocationX = Nothing
                    SearchSurveysToLocationY = Nothing
                End If
            Else
                SearchSurveysToLocationX = Nothing
                SearchSurveysToLocationY = Nothing
            End If
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property
    Public Property SearchSurveysToLocationX() As Double?
        Get
            Return _SearchSurveysToLocationX
        End Get
        Set(ByVal value As Double?)
            _SearchSurveysToLocationX = value
            OnPropertyChanged("SearchSurveysToLocationX")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property
    Public Property SearchSurveysToLocationY() As Double?
        Get
            Return _SearchSurveysToLocationY
        End Get
        Set(ByVal value As Double?)
            _SearchSurveysToLocationY = value
            OnPropertyChanged("SearchSurveysToLocationY")
            If _SurveysList IsNot Nothing Then
                tbwRefreshSearch.TriggerWork()
            End If
        End Set
    End Property

    Public ReadOnly Property ClearSearchCommand As RelayCommand

#End Region

#End Region

#Region " Sort Surveys "
    ''' <summary>
    ''' These fields remember the last sort, so that a repeat click on the same column can reverse
    ''' the direction.
    ''' </summary>
    Dim _lastSortTime As DateTime
    Dim _SortField As String
    Dim _SortDirection As System.ComponentModel.ListSortDirection
    ''' <summary>
    ''' The local _SortDirection holds the new direction, and Me._SortDirection holds the one last
    ''' applied.
    ''' </summary>
    Private Sub SortSurveys(ByVal sortField As String)
        Dim _SortDirection As System.ComponentModel.ListSortDirection = ComponentModel.ListSortDirection.Ascending
        ' A second sort on the same field within 15 seconds reverses the previous direction;
        ' otherwise a fresh default is chosen.
        If _SortField = sortField And _lastSortTime > Now.AddSeconds(-15) Then
            If Me._SortDirection = ListSortDirection.Ascending Then _SortDirection = ListSortDirection.Descending Else _SortDirection = ListSortDirection.Ascending
        Else
            ' Date columns start newest first. Every other column starts ascending.
            If sortField = "SortBySaveDate" Then _SortDirection = ListSortDirection.Descending
            If sortField = "SortBySurveyDate" Then _SortDirection = ListSortDirection.Descending
        End If
        ' The empty-field fallback runs after the direction is chosen, so an empty field sorts by
        ' job number using the direction already decided.
        If String.IsNullOrEmpty(sortField) Then sortField = "SortByJobNo"
        SurveysList.SortDescriptions.Clear()
        SurveysList.SortDescriptions.Add(New System.ComponentModel.SortDescription(sortField, _SortDirection))
        _lastSortTime = Now
        _SortField = sortField
        Me._SortDirection = _SortDirection
        ' Persists the chosen field in the user settings.
        My.Settings.SortType = _SortField
        My.Settings.Save()
    End Sub
    Public Property SortByJobNoCommand As RelayCommand
    Public Sub SortByJobNo()
        SortSurveys("SortByJobNo")
    End Sub
    Public Property SortByFileNameCommand As RelayCommand
    Public Sub SortByFileName()
        SortSurveys("SortBySurveyFile")
    End Sub
    Public Property SortByFileDateCommand As RelayCommand
    Public Sub SortByFileDate()
        SortSurveys("SortBySaveDate")
    End Sub
    Public Property SortBySurveyDateCommand As RelayCommand
    Public Sub SortBySurveyDate()
        SortSurveys("SortBySurveyDate")
    End Sub

#End Region

#Region " Show Archived and Hidden Surveys "

    Public Property ShowArchived() As Boolean
        Get
            Return _ShowArchived
        End Get
        Set(ByVal value As Boolean)
            _ShowArchived = value
            OnPropertyChanged("ShowArchived")
            ' Reading SurveyArchiveYears builds the year list and selects a default year before
            ' the refresh, so the archive filter already has a year to check.
            Dim c As Integer = SurveyArchiveYears.Count
            SurveysList.View.Refresh()
            ' After the switch, each archived survey left visible is loaded through
            ' LoadArchiveSurvey.
            For Each srvy As Survey In SurveysList.View
                If srvy.IsArchived = True Then srvy.LoadArchiveSurvey()
            Next
        End Set
    End Property
    Public Property ShowHidden() As Boolean
        Get
            Return _ShowHidden
        End Get
        Set(ByVal value As Boolean)
            _ShowHidden = value
            OnPropertyChanged("ShowHidden")
            ' Hidden surveys are not handled by the filter; changing this setting reloads the
            ' whole survey collection instead.
            ReLoadSurveys()
        End Set
    End Property
#End Region

#Region " ReturnToSurvey and SurveyListHistory "

    Public ReadOnly Property History As New History

#End Region

#Region " Survey Changed and Preview "

    ''' <summary>
    ''' Hooks preview and property-change events on every survey added to _surveys. Any exception is
    ''' logged rather than raised.
    ''' </summary>
    Private Sub _surveys_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _surveys.CollectionChanged
        Try
            If e.NewItems IsNot Nothing Then
                For Each _s As Survey In e.NewItems
                    ' Removing before adding keeps one subscription per survey, even if the same
                    ' survey is added again.
                    RemoveHandler _s.PreviewSurvey, AddressOf PreviewSurvey
                    RemoveHandler CType(_s, IQItem).PropertyChanged, AddressOf Survey_Changed
                    AddHandler _s.PreviewSurvey, AddressOf PreviewSurvey
                    AddHandler CType(_s, IQItem).PropertyChanged, AddressOf Survey_Changed
                Next
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Private Sub Survey_Changed(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        ' The archive rule in SurveyFilter depends on the survey, so a change to its archived
        ' state re-runs the filter.
        If e.PropertyName = "IsArchived" Then SurveysList.View.Refresh()
        If e.PropertyName = "IsDeleted" Then
            ' A deleted survey is removed from the source collection, not merely hidden by the
            ' view.
            Surveys.Remove(CType(sender, Survey))
            SurveysList.View.Refresh()
        End If
    End Sub

#End Region

#Region " Reports and Web Surveys "

    Public Property Reports() As Report.Collection
        Get
            Return _reports
        End Get
        Set(ByVal value As Report.Collection)
            _reports = value
            OnPropertyChanged("Reports")
            ' These are raised alongside Reports because bindings to them depend on the report
            ' collection.
            OnPropertyChanged("AllEstateReports")
            OnPropertyChanged("AllSurveyReports")
            OnPropertyChanged("HasReports")
        End Set
    End Property
    Public ReadOnly Property HasReports() As Boolean
        Get
            If _reports Is Nothing Then Return False
            Return _reports.Count > 0
        End Get
    End Property

    Public ReadOnly Property WebSurveysList As ICollectionView
        Get
            If _WebSurveys Is Nothing Then Return Nothing
            ' GetDefaultView returns the view shared for this collection, and the deleted-site
            ' filter is set on it again on each read.
            Dim res As ICollectionView = System.Windows.Data.CollectionViewSource.GetDefaultView(_WebSurveys)
            ' Filter out deleted sites.
            res.Filter = Function(item) CType(item, Site).IsDeleted = False
            Return res
        End Get
    End Property
    Public Property WebSurveys() As Site.Collection
        Get
            Return _WebSurveys
        End Get
        Set(ByVal Value As Site.Collection)
            _WebSurveys = Value
            OnPropertyChanged("WebSurveys")
            OnPropertyChanged("WebSurveysList")
        End Set
    End Property


    Public Property WebSurvey() As Site

    Public Property DownloadSurveyCommand As RelayCommand

#End Region

#Region " Sql Connection "

    Public Property IsSqlConnected() As Boolean
        Get
            Return _isSqlConnected
        End Get
        Set(ByVal value As Boolean)
            ' Returning early when the value has not changed avoids repeated notifications and
            ' repeated calls to SetIsSqlConnected.
            If _isSqlConnected = value Then Exit Property
            _isSqlConnected = value
            OnPropertyChanged("IsSqlConnected")
            ' The tab notifications fire only on connecting and only while the tab does not yet
            ' exist, so bindings fetch and create it once.
            If IsSqlConnected = True And _ReportTabUI Is Nothing Then OnPropertyChanged("ReportsTab")
            If IsSqlConnected = True And _SearchTabUI Is Nothing Then OnPropertyChanged("SearchTab")
            ' Passes the connection state on to IQItem through its shared setter.
            IQItem.SetIsSqlConnected(value)
        End Set
    End Property

#End Region

#Region " Reports & Search Tabs "

    Public ReadOnly Property ReportsTab() As ReportsTabUI
        Get
            If IsSqlConnected = False Then Return Nothing
            ' Created on first read after connecting. If construction fails, the error is logged,
            ' Nothing is returned, and the next read tries again.
            If _ReportTabUI Is Nothing Then
                Try
                    _ReportTabUI = New evriLio.ReportsTabUI()
                Catch ex As Exception
                    EH.Log(ex)
                End Try

            End If
            Return _ReportTabUI
        End Get

    End Property

    Public ReadOnly Property SearchTab As SearchTabUI
        Get
            If IsSqlConnected = False Then Return Nothing
            If _SearchTabUI Is Nothing Then
                Try
                    ' Created the same way as the reports tab: logged and retried on a later read
                    ' if construction fails.
                    _SearchTabUI = New SearchTabUI()
                Catch ex As Exception
                    EH.Log(ex)
                End Try
            End If
            Return _SearchTabUI
        End Get
    End Property

#End Region

#Region " Tree Background "

    Public ReadOnly Property TreeBackground As ImageSource
        Get
            ' The oak tree resource is converted once, and the cached image is returned
            ' afterwards.
            If _TreeBackground Is Nothing Then
                _TreeBackground = mivoNor.ImageConverter.Convert(My.Resources.Oak_tree)
            End If
            Return _TreeBackground
        End Get
    End Property
    Private Sub LoadTreeBackground()
        _TreeBackground = mivoNor.ImageConverter.Convert(My.Resources.Oak_tree)

    End Sub
    Private Sub LoadTreeBackground(ByVal ex As Exception)
        ' Raises the TreeBackground change through the dispatcher of CommonBackgroundWorker rather
        ' than on the calling thread.
        CommonBackgroundWorker.Dispatcher.BeginInvoke(Sub() OnPropertyChanged("TreeBackground"))
    End Sub

#End Region

#Region " Tree List "

    Public ReadOnly Property TreeListUI As TreeListUI
        Get
            If ShowTreeList = False Then Return Nothing
            If _TreeListUI Is Nothing Then
                _TreeListUI = New TreeListUI()
                ' Binding paths resolve against the control's DataContext, so the list follows
                ' whichever survey becomes current.
                _TreeListUI.SetBinding(TreeListUI.ItemsSourceProperty, "CurrentSurvey.TreesView")
                ' TwoWay lets selecting a row in the list set the current survey's current tree.
                _TreeListUI.SetBinding(TreeListUI.SelectedItemProperty, New Binding("CurrentSurvey.CurrentTree") With {.Mode = BindingMode.TwoWay})
                _TreeListUI.SetBinding(TreeListUI.IsSearchViewProperty, New Binding("IsSearchView") With {.ElementName = "control"})
            End If
            Return _TreeListUI

        End Get

    End Property


    Public WriteOnly Property FilteredTrees() As Tree()
        Set(ByVal value As Tree())
            If CurrentSurvey Is Nothing Then Exit Property
            If CurrentSurvey.Trees Is Nothing Then Exit Property
            For Each t As Tree In CurrentSurvey.Trees
                ' Every tree not present in the given array is flagged as filtered out, and every
                ' tree in it is cleared. Each check scans the array, so the cost grows with trees
                ' times filtered trees.
                t.IsFilteredOut = Not value.Contains(t)
            Next
        End Set
    End Property


#End Region

#Region " Tree "

    Public ReadOnly Property TreeUI As TreeUI
        Get
            If ShowTree = False Then Return Nothing
            If _TreeUI Is Nothing Then
                _TreeUI = New TreeUI()
                ' Like the tree list, this control is created once and kept in sync by bindings
                ' rather than assigned directly.
                _TreeUI.SetBinding(TreeUI.SurveyProperty, "CurrentSurvey")
                _TreeUI.SetBinding(TreeUI.TreeProperty, "CurrentSurvey.CurrentTree")
            End If
            Return _TreeUI
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Copies the current survey's tree into the view model's state and related inputs.
    ''' CurrentSurvey must not be Nothing when this is called.
    ''' </summary>
    Private Sub SetCurrentTree()
        _currentTree = CurrentSurvey.CurrentTree
        TreeInputs.Tree = _currentTree
        OnPropertyChanged("TreeInputs")
        OnPropertyChanged("CurrentTree")
        If _currentTree IsNot Nothing Then
            ' Shows the tree's short number summary in the tree search box, or empty text when no
            ' tree is selected. The backing field is set directly and then announced below.
            _SearchTreeNo = _currentTree.TreeNoSummaryShort
        Else
            _SearchTreeNo = ""
        End If
        OnPropertyChanged("SearchTreeNo")
        OnPropertyChanged("ShowTreeEditButton")
        ' With a map present, a tree change restores the default snapping and switches plotting
        ' off.
        If Map IsNot Nothing Then
            SetDefaultSnapping()
            Map.ShowPlotting = False
        End If
    End Sub


End Class

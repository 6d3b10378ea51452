' View model for a search screen: it loads saved searches from the web API, lets the user pick or
' build one, runs it, and shows the matching trees. Picking a search sets CurrentSearch and
' triggers the timed worker, whose completion callback runs LoadSearch. LoadSearch puts the
' returned trees into the single shared CurrentSurvey, which the tree list, tree detail and tree
' input views are bound to. The three pane widths are recomputed from ShowTreeList, ShowTreeEdit
' and ShowMap. Results can be exported to Excel or saved as an XML survey file.
Imports mivoNor
Imports evriLio

Public Class SearchControllerVM
    Inherits BaseVM


    ''' <summary>
    ''' The worker is given StartSearch and SearchComplete with a 250 delay. StartSearch has an
    ''' empty body, so the query itself runs in SearchComplete through LoadSearch.
    ''' </summary>
    Private tbrSearch As New TimedBackgroundWorker("tbrSearch", AddressOf StartSearch, AddressOf SearchComplete) With {.TimerDelay = 250}

    ''' <summary>
    ''' These two flags choose which tab is shown. SearchSelected always switches to the results
    ''' tab.
    ''' </summary>
    Private _SearchTabIsSearches As Boolean = False
    Private _SearchTabIsResults As Boolean = True
    Property SearchTabIsSearches() As Boolean
        Get
            Return _SearchTabIsSearches
        End Get
        Set(ByVal Value As Boolean)
            _SearchTabIsSearches = Value
            OnPropertyChanged("SearchTabIsSearches")
        End Set
    End Property
    Property SearchTabIsResults() As Boolean
        Get
            Return _SearchTabIsResults
        End Get
        Set(ByVal Value As Boolean)
            _SearchTabIsResults = Value
            OnPropertyChanged("SearchTabIsResults")
        End Set
    End Property

    Public Sub New()

        ' SearchCommand runs LoadSearch directly, without going through the timed worker.
        SearchCommand = New RelayCommand(AddressOf LoadSearch, AddressOf SynchComplete)
        ExcelCommand = New RelayCommand(AddressOf Excel)
        SurveyCommand = New RelayCommand(AddressOf Survey)
        SaveSearchCommand = New RelayCommand(AddressOf SaveSearch)
        AddSearchCommand = New RelayCommand(AddressOf AddSearch)

        IsSearchView = True
    End Sub

    ''' <summary>
    ''' Handles the Selected event that LoadSearches and SaveSearch attach to each Search. The "New
    ''' Search" placeholder has ID 0, so it is swapped for a fresh Search and the shared placeholder
    ''' in the list is never edited.
    ''' </summary>
    Private Sub SearchSelected(ByVal sender As Object, ByVal e As EventArgs)
        Dim s As Search = TryCast(sender, Search)
        If s.ID = 0 Then
            s = New Search
        End If

        CurrentSearch = s 'so that a new one is created
        SearchTabIsSearches = False
        SearchTabIsResults = True
        ' Only a stored search (ID above 0) starts a query. A fresh search has no criteria to run
        ' yet.
        If s.ID > 0 Then tbrSearch.TriggerWork()

    End Sub
    Private Function StartSearch() As Task
        'no need to call progress change as its done in tbrSearch

    End Function

    Property ShowTreeList() As Boolean = True
    Private _ShowTreeEdit As Boolean = False
    ''' <summary>
    ''' All three column widths read ShowTreeEdit, so each one is re-raised whenever it changes.
    ''' </summary>
    Property ShowTreeEdit() As Boolean
        Get
            Return _ShowTreeEdit
        End Get
        Set(ByVal Value As Boolean)
            _ShowTreeEdit = Value
            OnPropertyChanged("ShowTreeEdit")
            OnPropertyChanged("FirstColumnWidth")
            OnPropertyChanged("SecondColumnWidth")
            OnPropertyChanged("ThirdColumnWidth")
        End Set
    End Property
    Private _ShowTree As Boolean = False
    ''' <summary>
    ''' TreeUI returns Nothing while ShowTree is false, so the view must re-read it after each
    ''' change.
    ''' </summary>
    Property ShowTree() As Boolean
        Get
            Return _ShowTree
        End Get
        Set(ByVal Value As Boolean)
            _ShowTree = Value
            OnPropertyChanged("ShowTree")
            OnPropertyChanged("TreeUI")
        End Set
    End Property
    Property ShowMap() As Boolean = False

    ''' <summary>
    ''' Makes sure LoadSearches subscribes to network status changes only once, however often it
    ''' runs.
    ''' </summary>
    Private networkInitialised As Boolean

    ''' <summary>
    ''' Reloads the search list whenever connectivity changes, so it recovers after a network
    ''' outage.
    ''' </summary>
    Private Sub Network_StatusChanged(ByVal sender As Object)
        LoadSearches()
    End Sub

    Private _searches As Search.Collection
    ReadOnly Property Searches() As Search.Collection
        Get
            Return _searches
        End Get
    End Property

    Private _currentSearch As New Search
    Property CurrentSearch() As Search
        Get
            Return _currentSearch
        End Get
        Set(ByVal value As Search)
            _currentSearch = value
            OnPropertyChanged("CurrentSearch")
            ' CurrentSurvey is raised as well so that bindings to it refresh along with the new
            ' search.
            OnPropertyChanged("CurrentSurvey")
        End Set
    End Property

    ''' <summary>
    ''' One Survey object is reused for every search; only its Trees are replaced. WithEvents lets
    ''' its CurrentTree changes reach TreeInputs.
    ''' </summary>
    Private WithEvents _survey As Survey = New Survey(True) With {.SurveyTypeID = 0}
    ReadOnly Property CurrentSurvey() As Survey
        Get
            Return _survey
        End Get
    End Property

    Property SearchCommand() As RelayCommand
    Property ExcelCommand() As RelayCommand

    Private Sub Excel()
        Try
            ' Exports the current result trees as a single table.
            ACExcel.ExportTableToExcel(New DataTable() {CurrentSurvey.Trees.ToTable(False, False)}, True, Nothing)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Property SurveyCommand() As RelayCommand

    Private Sub Survey()
        Try
            ' A named search saves to SurveyFolder under its short name, so saving it again
            ' overwrites the same file.
            If Not String.IsNullOrEmpty(CurrentSearch.SearchShortName) Then
                ''they have clicked save as so save to a new file
                CurrentSurvey.SurveyFile = XmlDataFile.SurveyFolder & CurrentSearch.SearchShortName & ".xml"
            Else
                Dim strSubject As String = ""
                ' The file is named after the site if every tree shares one, "Various" if the
                ' sites differ, and just the date if there are no trees. For example, trees all
                ' from "Oak Park" give "Oak Park ddMMyyyy.xml", using today's day, month and
                ' four-digit year with no separators.
                For Each t In CurrentSurvey.Trees
                    If strSubject = "" Then
                        strSubject = t.SiteName
                    ElseIf strSubject <> t.SiteName Then
                        strSubject = "Various"
                        Exit For
                    End If
                Next
                CurrentSurvey.SurveyFile = XmlDataFile.SurveyFolder & strSubject & " " & Today.ToString("ddMMyyyy") & ".xml"
            End If

            ' SurveyFile must be set before this call, which is why both branches assign it first.
            XmlDataFile.SaveSurveyToFile(CurrentSurvey, True)
            EH.MsgBox("The search results have been saved to " & CurrentSurvey.SurveyFile, System.Windows.MessageBoxImage.Information)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Property SaveSearchCommand() As RelayCommand

    Property AddSearchCommand() As RelayCommand


    Private Sub AddSearch()
        Try
            ' Appends one blank criterion to the current search for the user to fill in.
            CurrentSearch.SearchCriterian.Add(New Search.SearchCriteria)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub


    Property SearchTreeViewsUI() As TreeViewsUI

    Private _TreeListUI As TreeListUI
    ''' <summary>
    ''' The control is built once and then cached. Its bindings are path strings resolved against
    ''' its DataContext, with CurrentTree bound two-way so picking a row updates the survey. It
    ''' returns Nothing while the list is hidden, but the cached instance is kept.
    ''' </summary>
    ReadOnly Property TreeListUI() As TreeListUI
        Get
            If Not ShowTreeList Then
                Return Nothing
            ElseIf _TreeListUI Is Nothing Then
                _TreeListUI = New TreeListUI()
                _TreeListUI.IsSearchView = True
                _TreeListUI.SetBinding(evriLio.TreeListUI.ItemsSourceProperty, "CurrentSurvey.Trees")
                _TreeListUI.SetBinding(evriLio.TreeListUI.SelectedItemProperty, New System.Windows.Data.Binding("CurrentSurvey.CurrentTree") With {.Mode = System.Windows.Data.BindingMode.TwoWay})
            End If
            Return _TreeListUI
        End Get
    End Property

    Property IsSearchView() As Boolean

    Private _TreeUI As TreeUI
    ''' <summary>
    ''' Built lazily like TreeListUI and bound one-way to the survey's current tree.
    ''' </summary>
    ReadOnly Property TreeUI() As TreeUI
        Get
            If Not ShowTree Then
                Return Nothing
            ElseIf _TreeUI Is Nothing Then
                _TreeUI = New TreeUI()
                _TreeUI.SetBinding(evriLio.TreeUI.TreeProperty, "CurrentSurvey.CurrentTree")
            End If
            Return _TreeUI
        End Get
    End Property

    ''' <summary>
    ''' The search view's own tree inputs, which TreeUI lists from its DataContext, each pointed at
    ''' the picked tree whenever it is read.
    ''' </summary>
    Private _TreeInputs As List(Of TreeInput)
    ReadOnly Property TreeInputs() As List(Of TreeInput)
        Get
            ' The list is built once, but every read re-points each input at the current tree.
            ' That is why _survey_PropertyChanged raises TreeInputs.
            If _TreeInputs Is Nothing Then _TreeInputs = TestTreeInput.GetTreeInputs(BaseDialogVM.OwnerWindow)
            For Each ip In _TreeInputs
                ip.Tree = CurrentSurvey.CurrentTree
            Next
            Return _TreeInputs
        End Get
    End Property
    Private Sub _survey_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _survey.PropertyChanged
        ' Only CurrentTree changes matter here; any other survey property is ignored.
        If e.PropertyName = "CurrentTree" Then OnPropertyChanged("TreeInputs")
    End Sub

    Property Map() As MapVM

    Property FirstColumnWidth() As System.Windows.GridLength
        Get
            ' When neither the edit pane nor the map is shown, this column takes the whole width
            ' (1*). With the list hidden it collapses to 0. Otherwise it uses the stored pixel
            ' width with a floor of 100: a stored 60 becomes 100 and is written back.
            If Not ShowTreeEdit And Not ShowMap Then
                'show full window
                Return New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)
            ElseIf Not ShowTreeList Then
                Return New System.Windows.GridLength(0)
            Else
                If My.Settings.FirstColumnWidth < 100 Then
                    My.Settings.FirstColumnWidth = 100

                End If

                Return New System.Windows.GridLength(My.Settings.FirstColumnWidth)
            End If
        End Get
        Set(ByVal Value As System.Windows.GridLength)
            If ShowTreeList Then
                ' The width is stored only while the list is visible, so collapsing it to 0 never
                ' overwrites the saved width.
                My.Settings.FirstColumnWidth = Value.Value
                My.Settings.Save()
            End If
            OnPropertyChanged("FirstColumnWidth")
        End Set
    End Property
    Property SecondColumnWidth() As System.Windows.GridLength
        Get
            ' Mirrors FirstColumnWidth for the edit pane. It fills the window if it is the only
            ' pane shown, is 0 when hidden, and otherwise shares the leftover space as 1* with the
            ' map.
            If Not ShowTreeList And Not ShowMap Then
                'show full window
                Return New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)
            ElseIf Not ShowTreeEdit Then
                Return New System.Windows.GridLength(0)
            Else

                Return New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)
            End If
        End Get
        Set(ByVal Value As System.Windows.GridLength)

            If ShowTreeEdit Then
            End If
            OnPropertyChanged("SecondColumnWidth")
        End Set
    End Property
    Property ThirdColumnWidth() As System.Windows.GridLength
        Get
            ' The map column follows the same rule: full width alone, 0 when hidden, otherwise 1*.
            If Not ShowTreeList And Not ShowTreeEdit Then
                'show full window
                Return New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)
            ElseIf Not ShowMap Then
                Return New System.Windows.GridLength(0)
            Else

                Return New System.Windows.GridLength(1, System.Windows.GridUnitType.Star)
            End If
        End Get
        Set(ByVal Value As System.Windows.GridLength)

            If ShowMap Then
            End If
            OnPropertyChanged("ThirdColumnWidth")
        End Set
    End Property
    ''' <summary>
    ''' Does nothing in standalone mode. Otherwise it fetches the reference data in one call and
    ''' then publishes the searches, reports, search fields and sites from it.
    ''' </summary>
    Async Sub LoadSearches()
        Try
            LogProgress("LoadSearches")

            If Not api.IsStandalone Then

                If Not networkInitialised Then
                    networkInitialised = True
                    AddHandler Windows.Networking.Connectivity.NetworkInformation.NetworkStatusChanged, AddressOf Network_StatusChanged
                End If
                LogProgress("LoadSearches.GetSqlReferenceData")

                Dim d As WebApiVM.SqlReferenceData = Await api.GetSqlReferenceData

                LogProgress("LoadSearches.GetSqlReferenceData.Done")

                With d.Searches

                    ' The placeholder goes at index 0 before handlers are attached, so it is
                    ' always listed first and can be selected like any stored search.
                    .Insert(0, New Search With {.SearchShortName = "New Search", .SearchDescription = "Create a new search of surveyed trees"})

                    For Each s In d.Searches
                        AddHandler s.Selected, AddressOf SearchSelected
                    Next
                End With
                _searches = d.Searches
                ' Reports come before IsSqlConnected, which shows the reports tab whose charts read them.
                MainControllerVM.ViewModel.Reports = d.Reports
                LogProgress("LoadSearches.IsSqlConnected")

                MainControllerVM.ViewModel.IsSqlConnected = True
                LogProgress("LoadSearches.IsSqlConnected.Done")

                OnPropertyChanged("Searches")
                OnPropertyChanged("IsSqlConnected")

                aEStatic.ArbStaticData.SearchFields = d.SearchFields
                MainControllerVM.ViewModel.WebSurveys = d.Sites

                ' Runs only after everything above has been published, so a failure here leaves
                ' the search list in place.
                Await api.RefreshReferenceData()

            End If

        Catch ex As System.Net.Http.HttpRequestException
            ' A name resolution failure or a socket error inside the WebException means there is
            ' no network. The app is then marked disconnected and the method returns without the
            ' general log below. Any other HTTP failure falls through and is logged.
            If Settings.LogProgress Then EH.Log(ex, EH.eErrorLogging.DisplayAndFile)
            'if the network is not available we get a webexception, ignore
            If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is System.Net.WebException Then
                If ex.InnerException.Message.Contains("could not be resolved") Then
                    MainControllerVM.ViewModel.IsSqlConnected = False
                    Exit Sub
                ElseIf ex.InnerException.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException.InnerException Is System.Net.Sockets.SocketException Then
                    MainControllerVM.ViewModel.IsSqlConnected = False
                    Exit Sub
                End If

            End If
            EH.Log(ex)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The exception passed by the worker is not examined. The status is cleared only after
    ''' LoadSearch has finished.
    ''' </summary>
    Private Async Sub SearchComplete(e As Exception)

        Try

            Await LoadSearch()

            SetSynchStatus("")
        Catch ex As Exception
            EH.Log(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Checks title, description and at least one criterion, in that order. The first missing one
    ''' throws a ValidationException, which this method's own Catch passes to EH.Log.
    ''' </summary>
    Private Async Function SaveSearch() As Task

        Try
            'if they want to save it and it has no title then
            If CurrentSearch.SearchShortName = "" Then
                Throw New ValidationException("You must enter a title for this search")
            ElseIf CurrentSearch.SearchDescription = "" Then
                Throw New ValidationException("You must enter a description for this search")
            ElseIf CurrentSearch.SearchCriterian.Count = 0 Then
                Throw New ValidationException("You must enter some criteria for this search")
            End If

            ' Runs the search right away so the user sees results for what was just saved.
            Dim s As Site.Collection = Await api.GetSearch(CurrentSearch)

            CurrentSurvey.Trees = s.Trees

            ' A search that is not yet listed is added and wired to SearchSelected so it can be
            ' picked later. Re-saving a listed search adds nothing.
            If Not Searches.Contains(CurrentSearch) Then
                Searches.Add(CurrentSearch)
                AddHandler CurrentSearch.Selected, AddressOf SearchSelected
            End If


        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Function
    Private Async Function LoadSearch() As Task
        Try
            'load the currently selected Search as a list of sites
            SetSynchStatus("Searching")

            ' The request starts before the results view is created, so the call and the view
            ' setup overlap.
            Dim t As Task(Of Site.Collection) = api.GetSearch(CurrentSearch)
            If SearchTreeViewsUI Is Nothing Then
                SearchTreeViewsUI = New TreeViewsUI() With {.IsSearchView = True}
                OnPropertyChanged("SearchTreeViewsUI")
            End If

            Dim Sites As Site.Collection = Await t

            ' Each result tree is linked back to the shared survey before the trees are put into
            ' it.
            For Each tree In Sites.Trees
                tree.CurrentTreeSurvey.Survey = CurrentSurvey
            Next

            CurrentSurvey.Trees = Sites.Trees
            ' Both panes show only when at least one site came back, so an empty result hides the
            ' tree detail and edit panes.
            ShowTree = Not Sites Is Nothing AndAlso Sites.Count > 0
            ShowTreeEdit = Not Sites Is Nothing AndAlso Sites.Count > 0

        Catch ex As Exception
            EH.Log(ex)
        End Try

    End Function

End Class

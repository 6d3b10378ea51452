Imports arbEvolve
Imports System.Windows
Imports System.Windows.Data
Imports mivoNor
Imports mivoNor.DBClasses
Imports mivoNor.aEStatic

Namespace Global.arbEvolve
Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements mivoNor.IViewModel



#Region "Utilities"


    ''' <summary>
    ''' Makes sure the Excel template folder from settings exists and holds at least one file
    ''' matching *.xl*. If the folder holds none, a zip is downloaded into it and each entry is
    ''' extracted beside it. The folder is created only when its parent already exists; otherwise
    ''' the missing folder ends in a ValidationException.
    ''' </summary>
    Public Sub InitialiseExcelTemplates()
        Dim SavePath = ViewModel.Settings.ExcelTemplateFolder
        If Not System.IO.Directory.Exists(SavePath) Then
            Try
                ' The parent is the text before the last backslash, searched backwards from Length
                ' - 2 so a trailing backslash is skipped: "C:\Data\Templates\" gives "C:\Data", as
                ' does "C:\Data\Templates". Only this one level is ever created.
                If Not String.IsNullOrEmpty(SavePath) AndAlso
                        SavePath.Contains("\") AndAlso
                        System.IO.Directory.Exists(SavePath.Substring(0, SavePath.LastIndexOf("\", SavePath.Length - 2))) Then
                    System.IO.Directory.CreateDirectory(SavePath)
                End If
            Catch ex As Exception
                ' Any failure while creating the folder surfaces as an ApplicationException naming
                ' the configured folder; the original exception is not passed on as its inner
                ' exception.
                Throw New ApplicationException("Could Not create templates folder '" & ViewModel.Settings.ExcelTemplateFolder & "'")
            End Try
        End If

        ' This is also reached when creation was skipped because the setting was empty, had no
        ' backslash or had no existing parent, so it is the one check that the folder is usable.
        If Not System.IO.Directory.Exists(ViewModel.Settings.ExcelTemplateFolder) Then
            Throw New mivoNor.ValidationException("Could not find survey template folder '" & ViewModel.Settings.ExcelTemplateFolder & "'")
        End If


        ' The download runs only when no file matches *.xl*, so a single template placed by hand
        ' prevents it; the pattern covers .xls, .xlsx and .xlsm alike.
        If System.IO.Directory.GetFiles(ViewModel.Settings.ExcelTemplateFolder, "*.xl*").Length = 0 Then
            ' The archive path is the folder setting joined directly to "Templates.zip"; unlike
            ' the extraction path below, no separator is added here.
            Dim ZipPath = ViewModel.Settings.ExcelTemplateFolder & "Templates.zip"
            ' The archive address is the DownloadServer dynamic property, with the literal passed
            ' as the second argument, followed by "templates.zip".
            Dim TemplatesDownLoadLocation = General.DynamicProperty("DownloadServer", "https://downloads.vendor.example/") & "templates.zip"
            Dim client As New Net.WebClient()
            ' DownloadFile blocks until the archive is written, and a failure throws out of this
            ' method before anything is extracted.
            client.DownloadFile(TemplatesDownLoadLocation, ZipPath)
            Using archive As System.IO.Compression.ZipArchive = System.IO.Compression.ZipFile.OpenRead(ZipPath)
                ' Each entry's FullName is appended to the folder path. ExtractToFile without an
                ' overwrite flag throws when the target file already exists.
                For Each entry As System.IO.Compression.ZipArchiveEntry In archive.Entries
                    Dim ExtractName = ViewModel.Settings.ExcelTemplateFolder
                    If Not ExtractName.EndsWith("\") Then ExtractName &= "\"
                    ExtractName &= entry.FullName
                    ' A failed extraction is tried once more after a one-second pause. A second
                    ' failure propagates out of the loop, and Using still disposes the archive.
                    Try
                        System.IO.Compression.ZipFileExtensions.ExtractToFile(entry, ExtractName)
                    Catch ex As Exception
                        System.Threading.Thread.Sleep(1000)
                        System.IO.Compression.ZipFileExtensions.ExtractToFile(entry, ExtractName)
                    End Try
                Next
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Downloads the installer to the application folder under an .exe name so Process.Start can
    ''' run it, tells the user, then blocks the calling thread, polling once a second, until the
    ''' process exits. UpdatingCoreFiles is true only for that wait, and nothing limits how long it
    ''' lasts.
    ''' </summary>
    Public Shared Sub UpdateVisualCPlusPlus()
        Dim client As New Net.WebClient()
        Dim dl = General.DynamicProperty("DownloadServer", "https://downloads.vendor.example/") & "vcredist_x86.txt"
        Dim fn = EH.AppPath() & "\vcredist_x86.exe"
        client.DownloadFile(dl, fn)
        EH.MsgBox("The update has been downloaded and will now be installed. Please follow the instructions on the screen.", MessageBoxImage.Asterisk)
        Dim p = Process.Start(fn)
        ' The method is Shared, so the flag is set through the shared ViewModel instance; its
        ' setter raises notifications for both the flag and its visibility.
        ViewModel.UpdatingCoreFiles = True
        Do While Not p.HasExited
            System.Threading.Thread.Sleep(1000)
        Loop
        ViewModel.UpdatingCoreFiles = False
        EH.MsgBox("The update has been run. You will need to restart cymeBex.", MessageBoxImage.Asterisk)
    End Sub

    ''' <summary>
    ''' The setter raises two names because UpdatingCoreFilesVisibility is derived from this flag
    ''' and has no setter of its own to notify.
    ''' </summary>
    Public Property UpdatingCoreFiles As Boolean
        Get
            Return _UpdatingCoreFiles
        End Get
        Set(value As Boolean)
            _UpdatingCoreFiles = value
            OnPropertyChanged("UpdatingCoreFiles")
            OnPropertyChanged("UpdatingCoreFilesVisibility")
        End Set
    End Property

    ''' <summary>
    ''' This is the inverse of the flag: Collapsed while core files are updating and Visible
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property UpdatingCoreFilesVisibility As System.Windows.Visibility
        Get
            If UpdatingCoreFiles Then Return System.Windows.Visibility.Collapsed
            Return System.Windows.Visibility.Visible
        End Get
    End Property

#End Region

#Region "Search"

    Public Property LoadingStatus As String
        Get
            Return _LoadingStatus
        End Get
        Set(value As String)
            _LoadingStatus = value
            OnPropertyChanged("LoadingStatus")
        End Set
    End Property

    Public Property Search As SearchControllerVM

    ''' <summary>
    ''' Collapsed whenever ShowSurveyList is true and Visible otherwise.
    ''' </summary>
    Public ReadOnly Property OakTreeVisible As System.Windows.Visibility
        Get
            If ShowSurveyList Then Return System.Windows.Visibility.Collapsed
            Return System.Windows.Visibility.Visible
        End Get
    End Property

#End Region

#Region "Commands"


    ''' <summary>
    ''' Writes the current survey to its XML file and records the time. It does nothing without a
    ''' survey, or when the survey is read-only or still unedited, so a survey that was only listed
    ''' is never written.
    ''' </summary>
    Public Sub Save()
        If CurrentSurvey Is Nothing Then Exit Sub
        If CurrentSurvey.IsReadOnly OrElse CurrentSurvey.IsUnEdited Then Exit Sub
        XmlDataFile.SaveSurveyToFile(CurrentSurvey, True)
        lastSaved = Now
    End Sub

    ''' <summary>
    ''' Turns on the saving indicator, then a TimedBackgroundWorker with a 1000 ms delay calls
    ''' OnSavingEnd, so the indicator stays on for about a second after each saving notice. Both
    ''' arguments name OnSavingEnd, and each delegate type picks the matching overload.
    ''' </summary>
    Private Sub OnSaving(sender As Object, e As EventArgs)
        IsSaving = True
        OnPropertyChanged("IsSaving")
        Dim x As New TimedBackgroundWorker("OnSaving", AddressOf OnSavingEnd, AddressOf OnSavingEnd)
        x.TimerDelay = 1000
        x.TriggerWork()
    End Sub

    ''' <summary>
    ''' This auto-property raises no change itself, so OnSaving and OnSavingEnd raise "IsSaving"
    ''' after setting it.
    ''' </summary>
    Public Property IsSaving As Boolean

    Private Sub OnSavingEnd()
        IsSaving = False
        OnPropertyChanged("IsSaving")
    End Sub

    Private Sub OnSavingEnd(ex As Exception)
    End Sub


    Public Property OpenSurveyListCommand As RelayCommand
    ''' <summary>
    ''' Goes back to the survey list by clearing CurrentSurvey. If CloseAndSetTree returns False,
    ''' the method stops and the open survey stays current.
    ''' </summary>
    Private Sub OpenSurveyList()
        If CurrentSurvey IsNot Nothing Then
            If Not CurrentSurvey.CloseAndSetTree(Nothing, True) Then Exit Sub
        End If
        CurrentSurvey = Nothing
    End Sub
    Public Property OpenSurveyCommand As RelayCommand

    ''' <summary>
    ''' Marks the view model busy and disabled, then hands OpenSurveyNow to RunTaskAsync with a
    ''' delay argument of 10. The Finally block in OpenSurveyNow is what re-enables the UI and
    ''' clears busy.
    ''' </summary>
    Private Sub OpenSurvey()
        IsBusy = True
        IsEnabled = False
        OnPropertyChanged("IsEnabled")
        TimedBackgroundWorker.RunTaskAsync("", Nothing, AddressOf OpenSurveyNow, 10)
    End Sub

    ''' <summary>
    ''' For an editable survey, fills defaults before validating: the current user as surveyor and
    ''' today as the survey date. A read-only survey skips all of this and is only re-set and marked
    ''' edited.
    ''' </summary>
    Private Sub OpenSurveyNow()
        Try
            If Not CurrentSurvey.IsReadOnly Then
                ' OrElse binds more loosely than And, so this reads as "no surveyor, or (ID = 0
                ' And Key empty)". A surveyor with ID 0 but a non-empty Key is kept.
                If CurrentSurvey.Surveyor Is Nothing OrElse CurrentSurvey.Surveyor.ID = 0 And CurrentSurvey.Surveyor.Key = "" Then
                    CurrentSurvey.Surveyor = CurrentUser
                End If
                If Not CurrentSurvey.SurveyDate.HasValue Then CurrentSurvey.SurveyDate = Date.Today
                CurrentSurvey.ValidateSurveyInput()
            End If
            ' Reassigning the same survey runs the CurrentSurvey setter again. The setter reloads
            ' fields for the survey type, resets tree inputs, raises notifications and recomputes
            ' the view with the defaults just filled in. Because the reference is unchanged, the
            ' survey is not closed.
            CurrentSurvey = CurrentSurvey
            CurrentSurvey.IsUnEdited = False
            If _Map IsNot Nothing Then Map.ShowSettingsDefault()
        Finally
            IsEnabled = True
            OnPropertyChanged("IsEnabled")
            IsBusy = False
        End Try
    End Sub

    Public Property IsEnabled As Boolean


    ''' <summary>
    ''' The sender is a template survey. A fresh Survey(True) takes the template's SurveyType,
    ''' today's date, the default map file, an empty tree collection and the current user. It is
    ''' marked new and edited, queued in newSurveys and made current. Errors are logged, not
    ''' rethrown.
    ''' </summary>
    Private Sub NewSurvey(sender As Object, e As EventArgs)
        Try
            Dim oTempl As Survey = TryCast(sender, Survey)
            If oTempl Is Nothing Then Exit Sub
            Dim oNewSurvey As New Survey(True) With {
                .SurveyType = oTempl.SurveyType
            }
            oNewSurvey.SurveyDate = Date.Today
            oNewSurvey.IsNew = True
            oNewSurvey.MapFileName = Settings.DefaultMapFile
            With oNewSurvey
                .Trees = New Tree.Collection
                .Surveyor = CurrentUser
                .IsUnEdited = False
            End With
            oTempl.IsEnabled = True
            ' The survey waits in newSurveys until SetView next shows the survey list, which moves
            ' it into Surveys once.
            newSurveys.Add(oNewSurvey)
            CurrentSurvey = oNewSurvey
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Private Sub PreviewSurvey(sender As Object, e As EventArgs)
        ' Makes the sender current and enabled without validating it or marking it open, unlike
        ' OpenSurvey(sender, e).
        Dim oTempl As Survey = TryCast(sender, Survey)
        CurrentSurvey = oTempl
        CurrentSurvey.IsEnabled = True

    End Sub

    ''' <summary>
    ''' A sender takes one of three routes. A template starts a new survey. The survey that is
    ''' already current is reopened at once. Any other survey shows "Opening survey" and, after a
    ''' delay argument of 1000, is opened by OpenSurveyReturn, which clears that status.
    ''' </summary>
    Private Sub OpenSurvey(sender As Object, e As EventArgs)
        If (SurveyTemplates IsNot Nothing) AndAlso (SurveyTemplates.Contains(TryCast(sender, Survey))) Then
            NewSurvey(sender, e)
            Exit Sub
        End If

        If CurrentSurvey Is TryCast(sender, Survey) Then
            CurrentSurvey.IsEnabled = True
            ' Assigning the same survey again re-runs the setter's reload, view and tree steps
            ' without closing the survey.
            CurrentSurvey = TryCast(sender, Survey)
            CurrentSurvey.IsEnabled = True
            CurrentSurvey.ValidateSurveyInput()
            CurrentSurvey.IsUnEdited = False
            CurrentSurvey.IsOpen = True
            Exit Sub
        End If
        SetSynchStatus("Opening survey")
        ' The lambda ignores the exception it receives and always passes the sender on to
        ' OpenSurveyReturn.
        TimedBackgroundWorker.RunTaskAsync("OpenSurvey", Nothing, Sub(ex) OpenSurveyReturn(TryCast(sender, Survey)), 1000)


    End Sub


    Public Property ShowKeyboard As Boolean
        Get
            Return _showKeyboard
        End Get
        Set(value As Boolean)
            _showKeyboard = value
            OnPropertyChanged("ShowKeyboard")
        End Set
    End Property
#End Region

#Region "GridLengths"

    ''' <summary>
    ''' The left column fills the width as 1* when the centre and right are both hidden, even if the
    ''' left is hidden too. Otherwise it is 0 when hidden, or else the stored pixel width with a
    ''' floor of 100.
    ''' </summary>
    Public Property FirstColumnWidth As GridLength
        Get
            If Not ShowCentreUI And Not ShowRightUI Then
                Return New GridLength(1, GridUnitType.Star)
            End If
            If Not ShowLeftUI Then
                Return New GridLength(0)
            End If
            ' Raising a stored 60 to 100 writes the new value into My.Settings but does not call
            ' Save here.
            If My.Settings.FirstColumnWidth < 100 Then My.Settings.FirstColumnWidth = 100
            Return New GridLength(My.Settings.FirstColumnWidth)
        End Get
        Set(value As GridLength)
            ' Only a visible column's width is stored and saved. If the getter returned 1* and
            ' that value is written back, 1 is stored, and the next read raises it to 100.
            If ShowLeftUI Then
                My.Settings.FirstColumnWidth = value.Value
                My.Settings.Save()
            End If
            OnPropertyChanged("FirstColumnWidth")
        End Set
    End Property
    Public Property SecondColumnWidth As GridLength
        Get
            ' The centre column is 0 only when it is hidden while the left or right column is
            ' shown; in every other case it takes 1*.
            If Not ShowLeftUI And Not ShowRightUI Then
                Return New GridLength(1, GridUnitType.Star)
            End If
            If Not ShowCentreUI Then
                Return New GridLength(0)
            End If
            Return New GridLength(1, GridUnitType.Star)
        End Get
        Set(value As GridLength)
            If ShowTreeEdit Then
            End If
            OnPropertyChanged("SecondColumnWidth")
        End Set
    End Property
    Public Property ThirdColumnWidth As GridLength
        Get
            ' The right column takes 1* when the left and centre are both hidden, is 0 when it is
            ' hidden itself, and otherwise shares the width as 1*.
            If Not ShowLeftUI And Not ShowCentreUI Then
                Return New GridLength(1, GridUnitType.Star)
            End If
            If Not ShowRightUI Then
                Return New GridLength(0)
            End If
            Return New GridLength(1, GridUnitType.Star)
        End Get
        Set(value As GridLength)
            If ShowRightUI Then
            End If
            OnPropertyChanged("SecondColumnWidth")
        End Set
    End Property

#End Region

#Region "Current Survey"


    ''' <summary>
    ''' Survey switching happens in a fixed order. First, a suspended save on the outgoing survey is
    ''' flushed. Next, the shared Survey.CurrentSurvey is updated, a different old survey is closed,
    ''' and bindings are notified twice. Then SetView runs, the list may be refreshed, dependent UI
    ''' is notified, the current tree is set and the map is rebound.
    ''' </summary>
    Public Property CurrentSurvey As Survey
        Get
            Return _CurrentSurvey
        End Get
        Set(value As Survey)
            ' The outgoing survey is read from the shared Survey.CurrentSurvey. If saving was
            ' suspended on it, that is lifted and the survey is written once before it stops being
            ' current.
            If Survey.CurrentSurvey IsNot Nothing Then
                If Survey.CurrentSurvey.SuspendSaving Then
                    Survey.CurrentSurvey.SuspendSaving = False
                    XmlDataFile.SaveSurveyToFile(Survey.CurrentSurvey, True)
                End If
            End If
            Survey.CurrentSurvey = value
            ' A different previous survey is closed and made writable again. Clearing the field
            ' means the first notification reports Nothing, so bindings drop the old survey before
            ' the new one is stored.
            If _CurrentSurvey IsNot Nothing AndAlso Not ReferenceEquals(_CurrentSurvey, value) Then
                _CurrentSurvey.IsOpen = False
                _CurrentSurvey.IsReadOnly = False
                _CurrentSurvey = Nothing
            End If
            Try
                ' The shared Survey.IsRebindingSurvey flag is true only while this notification
                ' runs; Finally resets it even if a handler throws.
                Survey.IsRebindingSurvey = True
                OnPropertyChanged("CurrentSurvey")
            Finally
                Survey.IsRebindingSurvey = False
            End Try
            ' Assigning this WithEvents field moves the PropertyChanged and Show handlers below
            ' onto the new survey.
            _CurrentSurvey = value
            If value IsNot Nothing Then
                ' Field definitions for the survey type are reloaded before TreeInputsReset and
                ' before the second notification, so rebinding controls see fields that match the
                ' type.
                If value.SurveyType IsNot Nothing Then ArbStaticData.Fields.ReLoad(value.SurveyType)
                TreeInputsReset()
                ' A survey holding imported data is saved at once, though Save still skips it when
                ' it is read-only or unedited.
                If value.DataImportedSavePending Then Save()
            End If
            Try

                Survey.IsRebindingSurvey = True
                OnPropertyChanged("CurrentSurvey")
            Finally
                Survey.IsRebindingSurvey = False
            End Try
            SetView()

            ' A survey shown outside the list, and not a conflicted copy, is looked for in every
            ' listed survey's Site.Surveys. Only if it is absent there too is the list view
            ' refreshed, through a Dispatcher.Invoke at Background priority that waits for the
            ' refresh to finish.
            If View <> Views.SurveyList AndAlso value IsNot Nothing AndAlso Not Surveys.Contains(value) AndAlso Not value.IsConflictedCopy Then
                Dim isInSiteSurveys As Boolean = False
                For Each listedSurvey In Surveys
                    For Each siteSurvey In listedSurvey.Site.Surveys
                        If ReferenceEquals(siteSurvey, value) Then isInSiteSurveys = True
                    Next
                Next
                If Not isInSiteSurveys Then
                    System.Windows.Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Background, Sub() SurveysList.View.Refresh())
                End If
            End If

            OnPropertyChanged("ShowTree")
            OnPropertyChanged("ShowSurveyMenu")

            If value IsNot Nothing Then
                SetCurrentTree()
            End If
            ' The map worker is triggered on every change, including a change to Nothing, while a
            ' risk assessment UI that has already been built gets the survey directly as its
            ' DataContext.
            tbwSetMapDataContext.TriggerWork()
            If _RiskAssessmentUI IsNot Nothing Then _RiskAssessmentUI.DataContext = value

        End Set
    End Property
    Public ReadOnly Property AddItemName As String
    Public ReadOnly Property ShowAddMoreButton As Boolean
        Get
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Keeps the screen in step with the current survey. View-affecting properties re-run SetView,
    ''' CurrentTree rebinds the tree, a type change reloads fields, and a new map name is saved.
    ''' Tree-loading state drives the status text, and a renumbering redraws the map. Errors are
    ''' logged rather than thrown back into the survey that raised the event.
    ''' </summary>
    Private Sub _CurrentSurvey_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _CurrentSurvey.PropertyChanged
        Try
            Select Case e.PropertyName
                Case "HandS"
                    SetView()
                Case "IsReadOnly"
                    ' Skipping the risk assessment opens the survey read-only, on its tree list.
                    If CurrentSurvey.IsReadOnly Then SetView()
                Case "CurrentTree"
                    SetCurrentTree()
                Case "SurveyType"
                    ArbStaticData.Fields.ReLoad(CurrentSurvey.SurveyType)
                    TreeInputsReset()
                Case "MapFileName"
                    ' The new map file name is written at once, but not while trees remain to be
                    ' loaded.
                    If Not CurrentSurvey.HasTreesToLoad Then XmlDataFile.SaveSurveyToFile(CurrentSurvey, False)
                Case "Trees"
                    ' SetView sets IsPreparationOutstanding when it finds Trees empty of a
                    ' collection; that flag is cleared here once trees arrive.
                    If Not CurrentSurvey.Trees Is Nothing AndAlso CurrentSurvey.IsPreparationOutstanding Then
                        CurrentSurvey.IsPreparationOutstanding = False
                    End If
                Case "IsLoadingTrees"
                    If CurrentSurvey.IsLoadingTrees Then
                        SetSynchStatus("Loading survey")
                    Else
                        SetSynchStatus("")
                    End If
                Case "TreesRenumberedReDrawPending"
                    If Map IsNot Nothing Then Map.TreesRenumberedReDraw()
            End Select
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Handles show requests from the survey: Keyboard copies the current tree's ShowKeyboard
    ''' setting, and Plotting turns on map plotting and then shows the map.
    ''' </summary>
    Private Sub _CurrentSurvey_Show(sender As Object, e As Survey.ShowEventArgs) Handles _CurrentSurvey.Show
        Select Case e.ShowOption
            Case Survey.ShowOptions.Keyboard
                ShowKeyboard = CurrentSurvey.CurrentTree.ShowKeyboard
            Case Survey.ShowOptions.Plotting
                Map.ShowPlotting = True
                AutoShowMap(True)
        End Select
    End Sub

    Private Sub SetDefaultSnapping()
        ' Snapping is forced off only while the current tree is woodland or hedge; without a map
        ' nothing changes.
        If Map IsNot Nothing Then Map.ForceSnappingOff = (_currentTree IsNot Nothing AndAlso _currentTree.IsWoodlandOrHedge)
    End Sub


    Public ReadOnly Property CurrentTree As Tree
        Get
            Return _currentTree
        End Get
    End Property

    Private Sub _CurrentTree_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _currentTree.PropertyChanged
        Try
            Select Case e.PropertyName
                Case "TreeNo", "TreeNo2", "TreeNoPrefix"
                    ' The cached search text is set on the field and announced directly, bypassing
                    ' the setter, so a renumbered tree does not start a new search.
                    _SearchTreeNo = _currentTree.TreeNoSummaryShort
                    OnPropertyChanged("SearchTreeNo")
                    SetDefaultSnapping()
                Case "UseCamera"
                    ShowCamera = CurrentTree.UseCamera
            End Select

        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub


    Public Property SearchTreeNo As String
        Get
            ' An empty cache is filled on read from the current tree's short summary, so the box
            ' shows the current tree until the user types.
            If _SearchTreeNo = "" AndAlso CurrentSurvey IsNot Nothing AndAlso CurrentSurvey.CurrentTree IsNot Nothing Then
                _SearchTreeNo = CurrentSurvey.CurrentTree.TreeNoSummaryShort
            End If
            Return _SearchTreeNo
        End Get

        Set(value As String)
            _SearchTreeNo = value
            OnPropertyChanged("SearchTreeNo")
            ' Each edit restarts tbwSearchTreeNo rather than searching on every keystroke.
            tbwSearchTreeNo.TriggerWork()
        End Set
    End Property

    ''' <summary>
    ''' Selects the first tree whose number, alone or after its prefix, equals the search text. For
    ''' example, "T12" matches a tree with prefix "T" and number 12. Failing an exact match, it
    ''' falls back to the last tree in collection order that passes the TreeNo &lt; sTreeNo
    ''' comparison against the digits of the search text.
    ''' </summary>
    Private Sub SearchTreeNo_Search(ex As Exception)
        Dim oT As Tree
        Dim sTreeNo As String
        For Each oC In SearchTreeNo.ToArray
            If IsNumeric(oC) Then sTreeNo &= oC
        Next
        For Each oT2 As Tree In CurrentSurvey.Trees
            If oT2.TreeNo.ToString = SearchTreeNo Or oT2.TreeNoPrefix & oT2.TreeNo.ToString = SearchTreeNo Then
                CurrentSurvey.CurrentTree = oT2
                Exit Sub
            Else
                If sTreeNo > "" AndAlso oT2.TreeNo < sTreeNo Then
                    oT = oT2
                End If
            End If
        Next
        If oT IsNot Nothing Then
            CurrentSurvey.CurrentTree = oT
        End If

    End Sub

    ''' <summary>
    ''' Picks the screen. With no survey, or one that is neither complete nor read-only, it shows
    ''' the survey list after moving queued new surveys into Surveys. Otherwise it shows the risk
    ''' assessment while the health and safety text (HandS) is empty and the assessment is
    ''' incomplete on an editable survey. In every other case it shows the tree list.
    ''' </summary>
    Private Sub SetView()
        If CurrentSurvey Is Nothing OrElse Not (CurrentSurvey.IsComplete Or CurrentSurvey.IsReadOnly) Then
            Try
                ' Count is converted to Boolean, so the loop runs while any queued survey remains;
                ' a survey already listed is dropped from the queue without being added twice.
                Do While newSurveys.Count
                    Dim oNs As Survey = newSurveys(0)
                    If Not Surveys.Contains(oNs) Then Surveys.Add(oNs)
                    newSurveys.Remove(oNs)
                Loop
            Catch ex As Exception

            End Try

            View = Views.SurveyList
            OnPropertyChanged("ShowSurveyDetails")

        Else
            If CurrentSurvey Is Nothing Then
                View = Views.SurveyList
            ElseIf CurrentSurvey.HandS = "" AndAlso Not CurrentSurvey.IsReadOnly AndAlso Not CurrentSurvey.RiskAssessment.IsComplete Then
                View = Views.RiskAssessment
            Else
                View = Views.TreeList
                ' With no tree collection yet, the survey is flagged so that the "Trees" change
                ' handler clears the flag once trees load.
                If CurrentSurvey.Trees Is Nothing Then
                    CurrentSurvey.IsPreparationOutstanding = True
                Else
                    If CurrentSurvey.CurrentTree Is Nothing Then
                        ' With an empty collection, CurrentTree stays Nothing.
                        If CurrentSurvey.Trees.Count > 0 Then CurrentSurvey.CurrentTree = CurrentSurvey.Trees(0)
                    End If
                End If
                If CurrentSurvey.IsReadOnly Then
                    ShowTreeList = True
                End If
            End If
        End If

    End Sub

#End Region

#Region "Surveys"
    Public ReadOnly Property SurveyTemplates As Survey.Collection
        Get
            Return _SurveyTemplates
        End Get
    End Property
    Public ReadOnly Property Surveys As Survey.Collection
        Get
            Return _surveys
        End Get
    End Property

    ''' <summary>
    ''' The view is built on first read over Surveys with SurveyFilter attached, so later refreshes
    ''' reuse this one instance.
    ''' </summary>
    Public ReadOnly Property SurveysList As CollectionViewSource
        Get
            If _SurveysList Is Nothing Then
                _SurveysList = New CollectionViewSource
                _SurveysList.Source = Surveys
                AddHandler _SurveysList.Filter, AddressOf SurveyFilter
            End If
            Return _SurveysList
        End Get
    End Property
    Public Property SurveyArchiveYear As ArchiveYear
        Get
            Return _SurveyArchiveYear
        End Get
        Set(value As ArchiveYear)
            _SurveyArchiveYear = value
            ' Refreshing makes SurveyFilter run again over every survey once the year has changed.
            SurveysList.View.Refresh()
            OnPropertyChanged("SurveyArchiveYear")
        End Set
    End Property

#End Region

End Class
End Namespace

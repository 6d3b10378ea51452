' Loads the survey templates and the survey XML files from disk, keeps a timed rescan that adds
' newly appearing survey files, attaches newly saved camera-roll photos to the current tree, and
' builds the report lists shown for a survey or the whole estate. Each load step is a pair of
' methods: one does the work, and an overload taking an Exception runs afterwards with any error.
' This is the pairing handed to tbwRefreshSurveys. LoadSurveyTemplates(ex) publishes the templates
' and starts ibwLoadSurveys. LoadSurveys(ex) then starts the refresh worker, whose completion
' re-triggers it so scanning repeats. Surveys and _surveys are shared between these background
' steps and the UI through MainWindow_Lock.
Imports mivoNor
Imports evriLio
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.ComponentModel
Imports System.IO
Imports System.Net.Http
Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel

#Region "Save Cancel Close Occasion"


    ''' <summary>
    ''' These command properties only return backing fields; the getters never create the commands.
    ''' </summary>
    Public ReadOnly Property SetupCloseCommand As RelayCommand
        Get
            Return _SetupCloseCommand
        End Get
    End Property
    Public ReadOnly Property SetupSaveCommand As RelayCommand
        Get
            Return _SetupSaveCommand
        End Get
    End Property
    Public ReadOnly Property SetupSynchCommand As RelayCommand
        Get
            Return _SetupSynchCommand
        End Get
    End Property
#End Region
#Region "Risk Assessment"
    Public Property ShowRiskAssessment As Boolean
        Get
            ' Reading this getter can have a side effect. The first time the view is
            ' RiskAssessment, it creates the risk assessment UI bound to the CurrentSurvey of that
            ' moment. It stores the UI in the RiskAssessmentUI backing field and raises its change
            ' notification.
            Dim res As Boolean = (View = MainControllerVM.Views.RiskAssessment)
            If (res = True AndAlso _RiskAssessmentUI Is Nothing) Then
                SetSynchStatus("Loading risk assessment")
                Try
                    _RiskAssessmentUI = New evriLio.RiskAssessmentUI With {.DataContext = CurrentSurvey}
                Catch ex As Exception
                    EH.Log(ex)
                End Try
                OnPropertyChanged("RiskAssessmentUI")
                SetSynchStatus("")
            End If
            Return res
        End Get
        Set(value As Boolean)
            ' Setting the current state is a no-op; the comparison goes through the getter, so it
            ' may create the UI.
            If ShowRiskAssessment = value Then Exit Property
            If value = True Then
                View = Views.RiskAssessment
            Else
                ' Leaving the risk assessment happens only once the assessment is complete.
                ' Otherwise View stays unchanged and the property keeps reading True.
                ' CurrentSurvey must be set here.
                If CurrentSurvey.RiskAssessmentComplete() = True Then
                    View = Views.TreeList
                End If
            End If
        End Set
    End Property
    Public Property RiskAssessmentUI As evriLio.RiskAssessmentUI
    Public ReadOnly Property ShowSurveyMenu As Boolean
        Get
            ' Or does not short-circuit, so all three getters run on every read, including the
            ' lazy UI creation in ShowRiskAssessment.
            Return (ShowTree Or ShowSurveyReports Or ShowRiskAssessment)
        End Get
    End Property
#End Region

#Region "LOAD DATA"
    ''' <summary>
    ''' Builds one template Survey for each survey type that is activated and not deleted. It fills
    ''' backgroundSurveyTemplates, which stays hidden from bindings until the completion overload
    ''' swaps it in.
    ''' </summary>
    Private Sub LoadSurveyTemplates()
        LogProgress("LoadSurveyTemplates")
        Dim asw As New ACStopWatch("LoadStatic")
        LoadingStatus = "Loading surveys ."
        backgroundSurveyTemplates = New Survey.Collection
        For Each st As SurveyType In aEStatic.ArbStaticData.SurveyTypesExclFull
            If st.IsActivated = True AndAlso st.IsDeleted = False Then
                backgroundSurveyTemplates.Add(New Survey(True) With {.SurveyType = st})
            End If
        Next
        asw.Finish()
    End Sub
    Private Sub LoadSurveyTemplates(ex As Exception)
        LogProgress("LoadSurveyTemplates Ex")
        Dim asw As New ACStopWatch("LoadStatic2")
        If ex IsNot Nothing Then EH.Log(ex)
        ' The whole collection is replaced and then announced, so bindings see the finished list
        ' at once. Survey loading starts afterwards, but only if that worker is not already
        ' running.
        _SurveyTemplates = backgroundSurveyTemplates
        OnPropertyChanged("SurveyTemplates")
        If ibwLoadSurveys.IsBusy = False Then
            ibwLoadSurveys.DoWorkNow()
        End If
        Search.LoadSearches()
        asw.Finish()
    End Sub
    ''' <summary>
    ''' Unlike the template completion step, this starts the survey worker without checking IsBusy.
    ''' </summary>
    Public Sub ReLoadSurveys()

        ibwLoadSurveys.DoWorkNow()

    End Sub
    Private Sub LoadSurveys()
        'Define that the _Surveys collection can be modified on any thread (true 4.5)
        Application.Current.Dispatcher.Invoke(Sub()
                                                  BindingOperations.EnableCollectionSynchronization(Surveys, MainWindow_Lock)
                                              End Sub)
        ' Clearing first leaves the existing-file check in the recursive scan with nothing to
        ' match, so every survey file is loaded again.
        _surveys.Clear()
        _surveyBackups.Clear()
        Dim asw As New ACStopWatch("LoadSurveys")
        LoadingStatus = "Loading surveys .."
        Dim s As New Survey.Collection
        LoadSurveys(s, XmlDataFile.SurveyFolder, _surveys, _surveyBackups)

        Dim sortedSurveys As New SortedDictionary(Of String, Survey)
        Dim cc As Survey
        For Each sk As Survey In s
            cc = sk
            ' The full path after the tab keeps keys unique across folders. Without it, two files
            ' with the same name would make sortedSurveys.Add throw on a duplicate key.
            Dim sortKey As String = Path.GetFileNameWithoutExtension(sk.SurveyFile) & vbTab & sk.SurveyFile
            ' Example: a key of "12345678_Park" & tab & the path has eight leading digits, so
            ' Substring(9) leaves "Park" & tab & the path. The TrimStart then turns a key like
            ' "_Park…" into "Park…". Surveys therefore sort by name, not by date prefix.
            If IsNumeric(sortKey.Substring(0, 8)) Then
                'remove YYYYMMDD_  - THE DATE STRING IF IT EXISTS - TO ALLOW THE  SORT TO USE THE FILENAMES
                sortKey = sortKey.Substring(9)
            End If
            sortKey = sortKey.TrimStart("_"c)
            sortedSurveys.Add(sortKey, cc)
        Next
        'ordered on TRIMMED FILENAMES
        For Each x In sortedSurveys.Values
            _surveys.Add(x)
        Next
        ' With ValidateAllSurveyData set to "1", every survey is fully loaded and validated.
        ' DataErrors.txt is deleted first, so it holds only this run: each failing file name
        ' followed by its errors. The static data is saved when any error is found. The count is
        ' always shown, even when it is 0, and the file is opened only if it was written.
        If General.DynamicProperty("ValidateAllSurveyData") = "1" Then
            Dim fl As String = XmlDataFile.SurveyFolder & "\DataErrors.txt"
            If File.Exists(fl) Then
                File.Delete(fl)
            End If
            Dim nerr As Integer
            For Each sv In _surveys
                Dim er As List(Of String) = sv.LoadAndValidateSurveyData()
                If er.Count > 0 Then
                    File.AppendAllText(fl, sv.FileName & vbCrLf)
                    For Each e In er
                        File.AppendAllText(fl, e & vbCrLf)
                    Next
                    nerr += er.Count
                End If
            Next
            If nerr > 0 Then
                XmlDataFile.SaveStatic(aEStatic.ArbStaticData)
            End If
            EH.MsgBox(nerr.ToString & " data validation errors", MessageBoxImage.Information)
            If File.Exists(fl) Then
                Process.Start(XmlDataFile.SurveyFolder & "\DataErrors.txt")
            End If
        End If

        asw.Finish()
    End Sub
    ''' <summary>
    ''' Recursively scans the folder for survey XML files and adds each one not already in existing
    ''' to col. Folders whose path contains ".dropbox.cache" are skipped along with all their
    ''' subfolders.
    ''' </summary>
    Private Sub LoadSurveys(col As Survey.Collection, folder As String, existing As Survey.Collection, otherBackups As Survey.Collection)
        If folder.ToLower.Contains(".dropbox.cache") Then
            Exit Sub
        End If
        Dim ConflictCopyFiles As New List(Of String)
        Dim survList As New List(Of Survey)
        For Each File In System.IO.Directory.GetFiles(folder, "*.*")
            If File.ToLower.Contains("arbstatic") Then Continue For
            If File.ToLower.Contains("arbdbstatic") Then Continue For
            If File.ToLower.Contains("\telerik.") Then Continue For
            If Not File.ToLower.EndsWith(".xml") And File.ToLower.Contains(".xml.20") Then
                Continue For
            End If
            ' Only names ending in ".xml" go on, so backup files named like "x.xml.2…" and the
            ' static data files filtered above are never loaded as surveys.
            If Not File.ToLower.EndsWith(".xml") Then
                Continue For
            End If
            ' Conflicted copies are held back until every master in this folder has been created,
            ' so they can be attached to their master instead of listed as surveys.
            If File.ToLower.Contains("conflicted copy") AndAlso File.Contains("(") AndAlso File.Contains(")") Then
                ConflictCopyFiles.Add(File)
            Else
                Dim skip As Boolean = False
                ' On a refresh, existing is the loaded survey list, so files already shown are
                ' skipped and only new ones are added.
                If existing IsNot Nothing Then
                    skip = existing.ContainsFile(File)
                End If
                If skip = False Then
                    Dim surv As New Survey(True) With {.SurveyFile = File}
                    col.Add(surv)
                    survList.Add(surv)
                    surv.LoadBackUps = Sub()
                                           For Each Sc In surv.BackUpCopies
                                               Dim v As Int32 = surv.BackUpCopies.Count
                                               Dim fp As String = Sc.SurveyFile.ToLower
                                               Dim fi As String = surv.FileName.ToLower
                                               Dim ct As Boolean = (fp Like fi & ".xml.2*")
                                           Next
                                       End Sub

                End If
            End If
        Next

        For Each CopyFile In ConflictCopyFiles
            ' Example: "C:\s\Park (Host conflicted copy).xml" becomes "C:\s\Park" & ".xml" =
            ' "C:\s\Park.xml". The -1 also drops the space before the last "(".
            Dim MasterFile As String = CopyFile.Substring(0, CopyFile.LastIndexOf("(") - 1) & CopyFile.Substring(CopyFile.LastIndexOf(")") + 1)
            ' Only masters created in this call are searched. A copy whose master was skipped as
            ' already loaded, or lives in another folder, is attached to nothing.
            For Each S In survList
                If S.SurveyFile = MasterFile Then
                    Dim CopSurv As New Survey(False) With {.SurveyFile = CopyFile, .IsConflictedCopy = True}

                    CopSurv.MasterSurvey = S
                    S.ConflictedCopies.Add(CopSurv)
                    ' Raising Delete on a conflicted copy deletes that copy's file asynchronously.
                    AddHandler CopSurv.Delete, Async Sub(sv As Survey, e As EventArgs)
                                                   Await CopSurv.DeleteAsync

                                               End Sub
                End If
            Next
        Next
        For Each subdir In System.IO.Directory.GetDirectories(folder)
            Dim di As New DirectoryInfo(subdir)
            ' Hidden subfolders are scanned only when ShowHidden is set; visible ones are always
            ' scanned.
            If (di.Attributes And FileAttributes.Hidden) = 0 Or ShowHidden Then
                LoadSurveys(col, subdir, existing, otherBackups)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Completion of the survey load: it announces the new lists, clears the status and re-applies
    ''' the saved sort. It registers the login as a user when there is no current user, and only
    ''' then starts the periodic rescan.
    ''' </summary>
    Private Sub LoadSurveys(ex As Exception)
        Dim asw As New ACStopWatch("LoadSurveys3")
        If ex IsNot Nothing Then EH.Log(ex)
        OnPropertyChanged("SurveyTemplates")
        OnPropertyChanged("Surveys")
        OnPropertyChanged("SurveysList")
        OnPropertyChanged("SurveyArchiveYear")
        OnPropertyChanged("SurveyArchiveYears")
        LoadingStatus = ""

        asw.Finish()
        If My.Settings.SortType > "" Then
            SortSurveys(My.Settings.SortType)
        End If
        SetSynchStatus("")
        If CurrentUser Is Nothing Then
            Dim cu As New User With {.UserLogin = EH.GetUserName, .LastName = EH.GetUserName}
            CurrentUser = cu
            aEStatic.ArbStaticData.Users.Add(cu)
            ' Test scripts get the user created silently; otherwise the setup screen opens with a
            ' prompt to fill in details.
            If My.Settings.TestScript = False Then
                ShowSetupUsers()
                EH.MsgBox("Your user ID has Not been setup - please enter your details In the Setup/Users area", MessageBoxImage.Information)
            End If

        End If
        ' The work delegate rescans for new files, and the completion overload adds them. A
        ' TimerDelay of 30000 spaces the runs, and each completion triggers the next run.
        tbwRefreshSurveys = New TimedBackgroundWorker("tbwRefreshSurveys", Sub() LoadSurveysRefresh(), AddressOf LoadSurveysRefresh)

        tbwRefreshSurveys.TimerDelay = 30000
        tbwRefreshSurveys.TriggerWork()
    End Sub
    Private Sub LoadSurveysRefresh()
        ' A fresh collection each run, filtered by _surveys, so it holds only files not yet
        ' loaded.
        refreshSurveys = New Survey.Collection
        LoadSurveys(refreshSurveys, XmlDataFile.SurveyFolder, _surveys, _surveyBackups)

    End Sub
    Private Sub LoadSurveysRefresh(ex As Exception)
        ' Found surveys are appended unsorted after the existing ones. The collection is then
        ' cleared and the next scan is triggered.
        If refreshSurveys Is Nothing Then Exit Sub
        For Each S In refreshSurveys
            Surveys.Add(S)
        Next
        refreshSurveys.Clear()
        tbwRefreshSurveys.TriggerWork()
    End Sub

#End Region
#Region "CAMERAROLL"


    ''' <summary>
    ''' Only existing .jpg files are recorded. The timer delays the handling, and if several photos
    ''' arrive before it fires, only the last path is used.
    ''' </summary>
    Private Sub fsw_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles fswCameraRoll.Created
        Try
            If File.Exists(e.FullPath) = False Then Exit Sub
            If Path.GetExtension(e.FullPath).ToLower <> ".jpg" Then Exit Sub
            photoFile = e.FullPath
            tmrNewPhoto.Enabled = True
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Private Sub tmrNewPhoto_Tick(sender As Object, e As System.EventArgs) Handles tmrNewPhoto.Elapsed

        Try
            ' The timer is disabled first so one photo gives one tick. The path is taken and
            ' cleared before it is passed to SetPhoto on the UI thread.
            tmrNewPhoto.Enabled = False
            Dim pf As String = photoFile
            photoFile = ""
            Application.Current.Dispatcher.Invoke(Sub()
                                                      SetPhoto(pf)
                                                  End Sub)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Private Sub SetPhoto(file As String)
        Try
            ' The photo is dropped when there is no current survey, when the file cannot be loaded
            ' as an image, or when the current tree is not a Tree.
            If CurrentSurvey Is Nothing Then Exit Sub
            Dim src As System.Windows.Media.Imaging.BitmapSource = TreePhoto.LoadPhotoFromFile(file)
            If src Is Nothing Then Exit Sub
            If CurrentSurvey.CurrentTree IsNot Nothing AndAlso (TypeOf CurrentSurvey.CurrentTree Is Tree) Then
                CurrentSurvey.CurrentTree.AddPhoto(src)
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

#End Region
    Public ReadOnly Property ExcelTemplateFieldsCommand As RelayCommand


#Region "Charting"
    Public ReadOnly Property IsLoadingChartData As Boolean
    Public ReadOnly Property ChartData As acCharting.Collection
        Get
            ' The first read returns an empty collection at once, and LoadChartDataAsync fills it
            ' afterwards.
            If _ChartData Is Nothing Then
                _ChartData = New acCharting.Collection
                LoadChartDataAsync()
            End If
            Return _ChartData
        End Get
    End Property
    Public ReadOnly Property ChartDataRefreshCommand As RelayCommand

#End Region
#Region "REPORTS"

    ''' <summary>
    ''' Each read builds a new list of the public estate-wide database reports and marks each of
    ''' them IsExcel on the shared Report objects.
    ''' </summary>
    Public ReadOnly Property AllEstateReports As Report.Collection
        Get

            Dim x As New Report.Collection
            'Add the database configurable reports
            If Reports IsNot Nothing Then
                For Each r In Reports
                    If r.PublicUse = True AndAlso r.IsEstateWide = True Then
                        r.IsExcel = True
                        x.Add(r)
                    End If
                Next
            End If
#If REPORTOFF = False Then
            For Each r In x
                ' The same Report objects come back on every read. Removing before adding keeps
                ' exactly one Run and one Edit handler per report, however often the getter runs.
                RemoveHandler r.Run, AddressOf RunReport
                AddHandler r.Run, AddressOf RunReport
                RemoveHandler r.Edit, AddressOf EditReport
                AddHandler r.Edit, AddressOf EditReport
            Next
#End If
            Return x
        End Get
    End Property

    Public ReadOnly Property AllSurveyReports As Report.Collection
        Get

            Dim x As New Report.Collection
            'Add the risk assessment
            If aEStatic.ArbStaticData.RiskAssessmentQuestions.Count > 0 Then
                x.Add(New Report() With {.IsRiskAssessment = True, .ReportTitle = "Risk" & vbCrLf & "Assessment"})
            End If
            'The CAD export
            x.Add(New Report() With {.IsCAD = True, .ReportTitle = "Export to CAD"})
            If Settings.UseKeyTreeExport Then
                x.Add(New Report() With {.IsKeyTree = True, .ReportTitle = "KeyTree XML"})
            End If
            'Add the database configurable reports
            If Reports IsNot Nothing Then
                For Each r In Reports
                    If r.PublicUse = True AndAlso r.IsEstateWide = False Then
                        r.IsExcel = True
                        x.Add(r)
                    End If
                Next
            End If
            'Add the word and excel templates
            'But at the moment - reordering and deleting from excel reports does not affect
            'the SAVED data in Front.dbo.DBC_Report
            'And the report definitions stored in ArbStatic are NOT threadsafe

            For Each dr In ExcelReportTemplates
                x.Add(dr)
            Next
#If REPORTOFF = False Then
            For Each r In x
                RemoveHandler r.Run, AddressOf RunReport
                AddHandler r.Run, AddressOf RunReport
                RemoveHandler r.Edit, AddressOf EditReport
                AddHandler r.Edit, AddressOf EditReport
            Next
#End If
            Return x
        End Get
    End Property
    Friend Sub AllSurveyReportsReset()
        ' Raising the change makes bindings read the getter again, which rebuilds the list and
        ' rescans the template folder.
        OnPropertyChanged("AllSurveyReports")
    End Sub

    Public ReadOnly Property ImportCommand As RelayCommand
    Public ReadOnly Property SplitCommand As RelayCommand

    Private Sub EditReport(sender As Object, e As EventArgs)
        ' A sender that is not a Report sets the edited template to Nothing but still shows the
        ' editor.
        Dim r = TryCast(sender, Report)
        ExcelReportTemplateEdit = r
        ShowTemplateEdit = True
    End Sub

    Public ReadOnly Property EditTemplateCloseCommand As RelayCommand
    Public Property ExcelReportTemplateEdit As Report
        Get
            Return _ExcelReportTemplateEdit
        End Get
        Set(value As Report)
            ' Choosing a template clears the previous Excel output, announces both changes, then
            ' triggers tbwLoadTemplate.
            _ExcelReportTemplateEdit = value
            OnPropertyChanged("ExcelReportTemplateEdit")
            _ExcelReport = Nothing
            OnPropertyChanged("ExcelReport")
            tbwLoadTemplate.TriggerWork()
        End Set
    End Property

    Public ReadOnly Property ExcelReport As ArbExcel.ArbEvolveExcelOutput
    Public ReadOnly Property ExcelReportTemplates As Report.Collection
        Get
            Dim reports As New Report.Collection
            ' An empty setting or a missing folder gives an empty list. Otherwise every read
            ' rescans the folder tree on disk.
            If Settings.ExcelTemplateFolder > "" AndAlso Directory.Exists(Settings.ExcelTemplateFolder) Then
                LoadReports(Settings.ExcelTemplateFolder, reports)
            End If
            Return reports
        End Get
    End Property
    Private Sub LoadReports(folder As String, reports As Report.Collection)
        ' Each folder gets one watcher, created on its first scan and kept in reportWatchers, so
        ' repeated reads never stack watchers. Created files are reported to
        ' ReportTemplate_Created.
        If Not reportWatchers.ContainsKey(folder) Then
            reportWatchers(folder) = New FileSystemWatcher With {.Path = folder, .NotifyFilter = IO.NotifyFilters.FileName, .EnableRaisingEvents = True}
            AddHandler reportWatchers(folder).Created, New FileSystemEventHandler(AddressOf ReportTemplate_Created)
        End If
        For Each File In Directory.GetFiles(folder)
            ' Names starting with "~" are skipped. The extension decides between a Word and an
            ' Excel report, and any other file is ignored. Subfolders are always searched, hidden
            ' or not.
            If Path.GetFileName(File).StartsWith("~") Then Continue For
            Select Case Path.GetExtension(File).ToLower
                Case ".doc", ".docx", ".dot", ".dotx"
                    reports.Add(New Report() With {.ReportTitle = Path.GetFileNameWithoutExtension(File), .TemplateFile = File, .IsWord = True})
                Case ".xls", ".xlsx", ".xlt", ".xltx", ".xlsm", ".xltm"
                    reports.Add(New Report() With {.ReportTitle = Path.GetFileNameWithoutExtension(File), .TemplateFile = File, .IsExcel = True})
            End Select
        Next
        For Each subdir In Directory.GetDirectories(folder)
            LoadReports(subdir, reports)
        Next
    End Sub
#End Region


End Class

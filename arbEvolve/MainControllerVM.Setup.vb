Imports System.IO
Imports mivoNor

Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel

    ''' <summary>
    ''' Called from the constructor: the background workers, collections, watchers and commands,
    ''' each handed its handler.
    ''' </summary>
    Private Sub SetupMembers()
        ' When two overloads share a name, the parameterless one is the work and the Exception
        ' overload is the completion, as with GetCommonFiles and CheckLicense.
        tbwEH = New TimedBackgroundWorker("tbwEH", AddressOf EH_Initialise)
        ' Workers given Nothing as their first delegate only supply a completion, such as
        ' refreshing the survey list view.
        tbwSearchTreeNo = New TimedBackgroundWorker("tbwSearchTreeNo", Nothing, AddressOf SearchTreeNo_Search)
        tbwRefreshSearch = New TimedBackgroundWorker("tbwRefreshSearch", Nothing, Sub(ex) SurveysList.View.Refresh())
        tbwSetMapDataContext = New TimedBackgroundWorker("tbwSetMapDataContext", AddressOf SetMapDataContext, AddressOf SetMapDataContext)
        tbwShowMap = New TimedBackgroundWorker("tbwShowMap", Nothing, AddressOf DoShowMap)
        ibwLoadSurveys = New TimedBackgroundWorker("ibwLoadSurveys", AddressOf LoadSurveys, AddressOf LoadSurveys)
        tbwLoadSurveyTemplates = New TimedBackgroundWorker("tbwLoadSurveyTemplates", AddressOf LoadSurveyTemplates, AddressOf LoadSurveyTemplates)
        ' The validated template is stored directly in _ExcelReport, and ExcelReport is announced
        ' in the completion so bindings reread it.
        tbwLoadTemplate = New TimedBackgroundWorker("tbwLoadTemplate", Sub() _ExcelReport = ArbExcel.ValidateTemplate(ExcelReportTemplateEdit.TemplateFile), Sub(ex) OnPropertyChanged("ExcelReport"))
        ' tbwCommonFiles leads on, through GetCommonFilesComplete, to tbwLoadSurveyTemplates and
        ' tbwCheckLicense.
        tbwCommonFiles = New TimedBackgroundWorker("tbwCommonFiles", AddressOf GetCommonFiles, AddressOf GetCommonFiles)
        tbwCheckLicense = New TimedBackgroundWorker("tbwCheckLicense", AddressOf CheckLicense, AddressOf CheckLicense)
        ' TestFeedback triggers this worker again for each remaining test survey.
        tbwTesting = New TimedBackgroundWorker("tbwTesting", AddressOf TestingWork, AddressOf TestingWork)

        _surveys = New Survey.Collection
        _surveyBackups = New Survey.Collection
        newSurveys = New Survey.Collection
        ImportVM = New ImportVM
        Search = New SearchControllerVM

        ' The camera roll is watched for new photographs, which SetPhoto adds to the current tree.
        tmrNewPhoto = New Timers.Timer(2000)
        ' If the pictures folder does not exist, fswCameraRoll stays Nothing.
        If Directory.Exists(Settings.MyPictures) Then fswCameraRoll = New FileSystemWatcher(Settings.MyPictures) With {.IncludeSubdirectories = True, .EnableRaisingEvents = True}

        OpenSurveyCommand = New RelayCommand(AddressOf OpenSurvey)
        OpenSurveyListCommand = New RelayCommand(AddressOf OpenSurveyList)
        ' Commands that synchronise or change setup share SynchComplete as their second delegate.
        DownloadSurveyCommand = New RelayCommand(AddressOf DownloadSurvey, AddressOf SynchComplete)
        _SynchroniseCommand = New RelayCommand(AddressOf Synchronise, AddressOf SynchComplete)
        _MergeCommand = New RelayCommand(AddressOf MergeSurveys, AddressOf SynchComplete)
        ' AddressOf captures the ImportVM instance that exists at this point, so ImportVM has to
        ' be created before this line.
        _ImportCommand = New RelayCommand(AddressOf ImportVM.ImportSurvey)
        _IssueLogsCommand = New RelayCommand(Sub() ShowIssues = Not ShowIssues)
        _SetupCommand = New RelayCommand(Sub() ShowSetup = True)
        _SetupCloseCommand = New RelayCommand(AddressOf SetupClose, AddressOf SynchComplete)
        _SetupSaveCommand = New RelayCommand(AddressOf SetupSave, AddressOf SynchComplete)
        _SetupSynchCommand = New RelayCommand(AddressOf SetupSynch, AddressOf SynchComplete)
        SortByJobNoCommand = New RelayCommand(AddressOf SortByJobNo)
        SortByFileNameCommand = New RelayCommand(AddressOf SortByFileName)
        SortByFileDateCommand = New RelayCommand(AddressOf SortByFileDate)
        SortBySurveyDateCommand = New RelayCommand(AddressOf SortBySurveyDate)
        ExportToDXFCommand = New RelayCommand(AddressOf ExportToDWG)
        _ChartDataRefreshCommand = New RelayCommand(AddressOf LoadChartDataAsync)
        _EditTemplateCloseCommand = New RelayCommand(Sub() ShowTemplateEdit = False)
        _HelpSearchCommand = New RelayCommand(Sub() Help.Show())
        ' Unticking DontShowAgain on an emptied list lists the whole history again.
        _NewFeaturesCommand = New RelayCommand(Sub() History.DontShowAgain = False)
        ' The lambda reads CurrentSurvey when it runs, not when the command is built.
        MoveNewCommand = New RelayCommand(Sub() CurrentSurvey.MoveNew())
    End Sub

End Class

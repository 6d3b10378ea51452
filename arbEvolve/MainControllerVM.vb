' Holds the state of the main view model: shared references, timed background workers, survey
' collections with their search filters, view visibility flags, relay commands and file system
' watchers. The members that act on this state sit in the other parts of the partial class. Shared
' fields exist once per process, so every instance reads and writes the same dispatcher and
' ViewModel reference. Fields declared WithEvents let Handles clauses elsewhere in the class
' follow whatever object is currently assigned. Each nullable filter bound can hold Nothing as
' well as a value.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports System.Threading
Imports mivoNor
Imports System.Net.WebRequestMethods
Imports System.IO.Compression
Imports System.Data.SqlClient
Imports mivoNor.modSplash
Imports mivoNor.TimedBackgroundWorker
Imports System.Net.Http
Imports System.Windows.Media.Animation
Imports mivoNor.ArbExcel
Imports evriLio

Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements mivoNor.IViewModel

#Region "Private Variables"
    ''' <summary>
    ''' Because it is Shared, assigning it through any instance replaces the single reference that
    ''' every instance uses.
    ''' </summary>
    Private Shared dispatcher As Dispatcher
    Private tbwEH As TimedBackgroundWorker
    ''' <summary>
    ''' An Integer field starts at 0, so a count kept here begins at zero until something assigns
    ''' it.
    ''' </summary>
    Private filesFailedToUpdate As Integer

    Private _UpdatingCoreFiles As Boolean
    Private _LoadingStatus As String
#End Region

#Region "MainWindow: Public Variables"
    ''' <summary>
    ''' Shared across all instances and Nothing until set.
    ''' </summary>
    Public Shared MainWindow_Lock As MainWindow
#End Region

#Region "Global Variables"
    ''' <summary>
    ''' Shared, so it holds at most one instance reference at a time and stays Nothing until
    ''' assigned.
    ''' </summary>
    Public Shared ViewModel As MainControllerVM
#End Region

#Region "Search"
#End Region

#Region "Save"
    ''' <summary>
    ''' A DateTime field starts as DateTime.MinValue until something assigns it, so comparisons made
    ''' before the first assignment see that minimum date.
    ''' </summary>
    Private lastSaved As DateTime
#End Region

#Region "Open / New Survey"

#End Region

#Region "Properties: General"
    Private _showKeyboard As Boolean
#End Region

#Region "Survey View"
    ''' <summary>
    ''' Assigning a new Survey to a WithEvents field detaches Handles-clause handlers from the
    ''' previous object and attaches them to the new one. Assigning Nothing leaves no handlers
    ''' attached.
    ''' </summary>
    Friend WithEvents _CurrentSurvey As Survey
#End Region

#Region "Tree Properties"
#End Region

#Region "Search Toolbar"
    Friend WithEvents _currentTree As Tree
    Private _SearchTreeNo As String
    Private tbwSearchTreeNo As mivoNor.TimedBackgroundWorker
#End Region

#Region "Import: PDF & Excel"
    Private newSurveys As Survey.Collection
#End Region

#Region "Surveys"
    Private _SurveyTemplates As Survey.Collection

    ''' <summary>
    ''' The same WithEvents rule applies to each of these three fields. Replacing the collection or
    ''' view moves handlers to the new object, and events from the discarded one are no longer
    ''' handled.
    ''' </summary>
    Friend WithEvents _surveys As Survey.Collection
    Friend WithEvents _surveyBackups As Survey.Collection
    Friend WithEvents _SurveysList As CollectionViewSource

    Private _SurveyArchiveYear As ArchiveYear
    Private _SurveyArchiveYears As List(Of ArchiveYear)

    Private _SearchSurveys As String

    ''' <summary>
    ''' Each end of the range is nullable on its own, so a filter can have neither bound, one bound
    ''' or both.
    ''' </summary>
    Private _SearchSurveysDateFrom As Nullable(Of DateTime)
    Private _SearchSurveysDateTo As Nullable(Of DateTime)

    ''' <summary>
    ''' Integer bounds follow the same rule as the date bounds: either or both may be Nothing.
    ''' </summary>
    Private _SearchSurveysTreeNoFrom As Nullable(Of Integer)
    Private _SearchSurveysTreeNoTo As Nullable(Of Integer)

    Private _SearchSurveysFromLocation As String
    ''' <summary>
    ''' The coordinates are nullable doubles kept apart from the location text, so the text can be
    ''' set while X or Y stays Nothing.
    ''' </summary>
    Private _SearchSurveysFromLocationX As Nullable(Of Double)
    Private _SearchSurveysFromLocationY As Nullable(Of Double)

    Private _SearchSurveysToLocation As String
    Private _SearchSurveysToLocationX As Nullable(Of Double)
    Private _SearchSurveysToLocationY As Nullable(Of Double)
    Private tbwRefreshSearch As TimedBackgroundWorker

    Private _ShowArchived As Boolean
    Private _ShowHidden As Boolean
#End Region

#Region "History"
#End Region

#Region "Reports"
    Private _reports As Report.Collection
#End Region

#Region "Web Surveys"
    Private _WebSurveys As Site.Collection

#End Region

#Region "SQL"
    Private _isSqlConnected As Boolean
#End Region

#Region "TreeViewsUI: Tree List & Tree & Map"
    Private _ReportTabUI As ReportsTabUI
    Private _SearchTabUI As SearchTabUI
    Private _TreeBackground As ImageSource
    Private _TreeListUI As TreeListUI
    Private _TreeUI As TreeUI

    Private _TreeInputsAll As List(Of TreeInput)
    Private _TreeInputs As TreeInputList

    Private _mapUI As MapUI
    Private tbwSetMapDataContext As TimedBackgroundWorker
#End Region

#Region "Views"
    Private _view As Views

    Private _SurveyListUI As SurveyListUI

    Private _MainInput As MainWindowUI

    Private _TreeViewsUI As FrameworkElement
    Private _ShowTreeList As Boolean
    Private _ShowTreeEdit As Boolean
    Private _ShowMap As Boolean
    Private tbwShowMap As TimedBackgroundWorker

    Private _ShowCamera As Boolean
    ''' <summary>
    ''' These three flags match _ShowTreeList, _ShowTreeEdit and _ShowMap one to one. They give a
    ''' separate copy of those values next to _ShowCamera.
    ''' </summary>
    Private _PreCameraShowTreeList As Boolean
    Private _PreCameraShowTreeEdit As Boolean
    Private _PreCameraShowMap As Boolean

    Private _ShowLeftSplitter As Boolean
    Private _ShowRightSplitter As Boolean

    Private lastViewBeforeSetup As Views
#End Region

    Private _SetupUI As SetupUI
    Private _ExcelHighlightFields As Boolean

#Region "Issue Log"
    Private _IssueLogUI As SEIssuesUI
#End Region

#Region "Excel Template Preview"
    Private _TemplateEditUI As EditTemplateUI
#End Region

#Region "Help"
    Private _Help As HelpArticleVM
#End Region

#Region "Evolve & Setup"
    Private _HelpSearchCommand As RelayCommand

    Private _IssueLogsCommand As RelayCommand

    Private _NewFeaturesCommand As RelayCommand
#End Region

#Region "Setup UI"
    Private _SetupCommand As RelayCommand

    Private _SetupCloseCommand As RelayCommand
    Private _SetupSaveCommand As RelayCommand
    Private _SetupSynchCommand As RelayCommand
#End Region

#Region "Survey List"
    Private tbwLoadSurveyTemplates As TimedBackgroundWorker
    Private backgroundSurveyTemplates As Survey.Collection
#End Region

#Region "File Watchers"
    ''' <summary>
    ''' A FileSystemWatcher raises its events on threads other than the WPF UI thread unless
    ''' SynchronizingObject is set. Handlers that touch UI objects must therefore go through the
    ''' dispatcher.
    ''' </summary>
    Friend WithEvents fw As FileSystemWatcher
    ''' <summary>One watcher per report template folder, made by the first LoadReports of the folder.</summary>
    Private reportWatchers As New Dictionary(Of String, FileSystemWatcher)
    Private ibwLoadSurveys As TimedBackgroundWorker
    Private tbwRefreshSurveys As TimedBackgroundWorker
    Private refreshSurveys As Survey.Collection

#Region "Camera Roll File Watcher - Save New Photograph to Tree"
    Friend WithEvents fswCameraRoll As FileSystemWatcher
    Private photoFile As String

    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a thread-pool thread when SynchronizingObject is
    ''' Nothing. This is the same threading concern as the file watchers, so WPF access from its
    ''' handler has to be marshalled.
    ''' </summary>
    Friend WithEvents tmrNewPhoto As Timers.Timer
#End Region
#End Region

#Region "Excel Templates"
#End Region

#Region "Charting Chart Data"
    Private _ChartData As acCharting.Collection
#End Region

#Region "Import CAD & SQL"
    Private ImportVM As ImportVM
#End Region

#Region "Split CAD & SQL"
#End Region

#Region "Edit Template"

    Private _ExcelReportTemplateEdit As Report
    Private tbwLoadTemplate As TimedBackgroundWorker
#End Region

#Region "Synchronise"

    Private _SynchroniseCommand As RelayCommand
#End Region

#Region "Merge"
    Private _MergeCommand As RelayCommand
#End Region

#Region "Export"

    Private autoHiding As Boolean
    Private tbwCommonFiles As TimedBackgroundWorker
    Private tbwCheckLicense As TimedBackgroundWorker
    Private CheckLicenseResponse As String
    Private licenseResponse As GarreLia.LicenseVersionResponse
#End Region

#Region "Testing"
    Private testSurveys As Survey.Collection
    Private tbwTesting As TimedBackgroundWorker
    Private swTest As Stopwatch
    Private currentTestScript As String
#End Region

End Class

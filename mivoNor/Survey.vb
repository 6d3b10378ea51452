' Represents one tree survey stored in an XML file and runs its lifecycle: lookup and site
' bindings, a two-phase load, editing of its trees, and file housekeeping. Initialise must run,
' through New(True) or the SurveyType setter, before lookups, sites or the file are used. A
' SurveyFile set after that starts a background summary load that reports to LoadSurveyFile. Trees
' load later, either synchronously in LoadSurveyDataNow or in the background when an open survey's
' Trees is read. They then pass through TreesView, whose current item drives CurrentTree and the
' Move commands, while the nested Collection finds surveys and reorders itself in place.
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Xml
Imports arbFrameworkDB
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.PropertyGrid

''' <summary>
''' IsComplete and ValidateSurveyInput call IDataErrorInfo's default indexer by property name, and
''' Dispose undoes the subscriptions that Initialise makes.
''' </summary>
Public Class Survey
    Inherits DBClasses.DBC_Survey
    Implements IDisposable
    Implements IDataErrorInfo

#Region "Initialisation"
    Private Shared ReadOnly locker As Object = New Object
    Private isDisposed As Boolean
    ''' <summary>
    ''' These keep the exact source and delegate that Initialise subscribed, so Dispose can pass the
    ''' same delegate instance to RemoveHandler; a newly written lambda would not match and the
    ''' handler would stay attached.
    ''' </summary>
    Private sitesChangedSource As System.Collections.Specialized.INotifyCollectionChanged
    Private sitesChangedHandler As System.Collections.Specialized.NotifyCollectionChangedEventHandler

    ''' <summary>
    ''' Runs once for the type and registers three name pairs with IQItem.AddLink. In each pair the
    ''' second name is a property whose getter here reads the first: Title reads Site,
    ''' DefaultReInspectionDate reads SurveyDate, and SurveyTypeSummary reads SurveyType.
    ''' </summary>
    Shared Sub New()
        IQItem.AddLink(New StackFrame, "Site", New String() {"Title"})
        IQItem.AddLink(New StackFrame, "SurveyDate", "DefaultReInspectionDate")
        IQItem.AddLink(New StackFrame, "SurveyType", "SurveyTypeSummary")
    End Sub
    ''' <summary>
    ''' Leaves the lookup wrappers, the site lists and _Site unset, so Initialise must run before
    ''' any property that uses them is read.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' True runs Initialise straight away, which is how GetReSurvey and FindMissingTreesInFile
    ''' build working surveys.
    ''' </summary>
    Public Sub New(ByVal initilaise As Boolean)
        MyBase.New()
        If initilaise Then Initialise()
    End Sub
    Public Property Initialised As Boolean
    ''' <summary>
    ''' Guarded by Initialised, so repeat calls do nothing. Builds the lookup wrappers, the site
    ''' picker list and the survey's own Site, then subscribes to reference-site and SQL-connection
    ''' changes; a survey file that is already set is loaded last.
    ''' </summary>
    Public Sub Initialise()
        If Initialised Then Exit Sub
        ' Each wrapper ties a typed lookup to an ID field of the record, such as SurveyTypeID, and
        ' resolves it against a static list. The properties below read and write through Item and
        ' SetValue, passing their own property name.
        _SurveyType = New IQItem.ReferenceValue(Of SurveyType)(Me, aEStatic.ArbStaticData.SurveyTypes, "SurveyTypeID")
        _Surveyor = New IQItem.ReferenceValue(Of User)(Me, aEStatic.ArbStaticData.Users, "SurveyedByUserID")
        _Weather = New IQItem.ReferenceValue(Of Weather)(Me, aEStatic.ArbStaticData.Weathers, "WeatherID")
        _LeafType = New IQItem.ReferenceValue(Of LeafType)(Me, aEStatic.ArbStaticData.LeafTypes, "LeafTypeID")
        ' The placeholder stands for a site that has not been saved. It is the first entry of
        ' SitesInput, and SiteInput falls back to it when SiteID is 0 or cannot be found.
        _newSite = New Site() With {.IsNewSite = True}

        SitesInput = New Site.Collection From {_newSite}
        ' The entries are clones, so editing a site in the picker does not change the reference
        ' data. Deleted reference sites are left out.
        For Each existingSite As Site In ref.Sites
            If Not existingSite.IsDeleted Then SitesInput.Add(existingSite.Clone)
        Next
        _SiteInput = _newSite

        ' A fresh Site that this survey owns. Registering the survey in its Surveys list matters
        ' because IsReinspection and CanCompleteReSurvey count that list.
        _Site = New Site
        _Site.Surveys.Add(Me)
        ' Keeps SitesInput in step with the reference list. Added sites arrive as clones, and
        ' removed sites are found through each clone's Original reference.
        sitesChangedHandler = Sub(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
                                                    If e.NewItems IsNot Nothing Then
                                                        For Each addedSite As Site In e.NewItems
                                                            SitesInput.Add(addedSite.Clone)
                                                        Next
                                                    End If
                                                    If e.OldItems IsNot Nothing Then
                                                        For Each removedSite As Site In e.OldItems
                                                            ' Leaving the inner loop straight after Remove means
                                                            ' the enumeration does not continue over a
                                                            ' collection that has just changed, which would
                                                            ' throw.
                                                            For Each inputSite As Site In SitesInput
                                                                If inputSite.Original Is removedSite Then
                                                                    SitesInput.Remove(inputSite)
                                                                    Exit For
                                                                End If
                                                            Next
                                                        Next
                                                    End If
                                                    ' Reading Sites builds the sorted, filtered view on
                                                    ' first use, so this refresh works even before
                                                    ' anything has bound to it.
                                                    Me.Sites.View.Refresh()

                                                End Sub
        sitesChangedSource = ref.Sites
        AddHandler sitesChangedSource.CollectionChanged, sitesChangedHandler
        AddHandler IQItem.SqlConnectedChanged, AddressOf OnSqlConnectedChanged
        ' Set before the file step because the SurveyFile setter does nothing until Initialised is
        ' True; a file name assigned before Initialise is picked up here instead.
        Initialised = True
        If Not String.IsNullOrEmpty(SurveyFile) Then
            InitialiseSurveyFile()
        End If
    End Sub
    ''' <summary>
    ''' Fills in values an upload needs: a zero weather or leaf-type ID becomes 1, and an empty GUID
    ''' gets a new one. Non-zero IDs and an existing GUID are left as they are.
    ''' </summary>
    Public Sub InitialiseForUpload()
        If WeatherID = 0 Then WeatherID = 1
        If LeafTypeID = 0 Then LeafTypeID = 1
        If SurveyGUID = Guid.Empty Then SurveyGUID = Guid.NewGuid
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Undoes Initialise. Both event subscriptions are removed before the lookup wrappers are
    ''' disposed and cleared, and the survey lets go of its Site. The disposing flag is not
    ''' consulted.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        RemoveHandler IQItem.SqlConnectedChanged, AddressOf OnSqlConnectedChanged
        If sitesChangedSource IsNot Nothing Then RemoveHandler sitesChangedSource.CollectionChanged, sitesChangedHandler
        _SurveyType.Dispose() : _SurveyType = Nothing
        _Surveyor.Dispose() : _Surveyor = Nothing
        _Weather.Dispose() : _Weather = Nothing
        _LeafType.Dispose() : _LeafType = Nothing
        _Site = Nothing
    End Sub

#End Region
#Region "Synchronisation"
    ''' <summary>
    ''' Assigning a document also stores its indented text as the clean baseline for IsDirty;
    ''' assigning Nothing leaves an empty baseline.
    ''' </summary>
    Public Property xmlDoc As XmlDocument
        Get
            Return _xmlDoc
        End Get
        Set(ByVal value As XmlDocument)
            _xmlDoc = value
            If value Is Nothing Then
                OriginalDoc = ""
            Else
                OriginalDoc = FormattedXML(value)
            End If
        End Set
    End Property
    Private _xmlDoc As XmlDocument

    ''' <summary>
    ''' Serialises the whole document with indentation, so two documents with the same content and
    ''' layout produce equal strings.
    ''' </summary>
    Private Function FormattedXML(ByVal document As XmlDocument) As String
        Using stringWriter As New StringWriter()
            Using xmlTextWriter As New XmlTextWriter(stringWriter)
                xmlTextWriter.Formatting = Formatting.Indented
                document.WriteTo(xmlTextWriter)
                xmlTextWriter.Flush()
                Return stringWriter.ToString()
            End Using
        End Using
    End Function

    Public Property IsNew As Boolean = False
    Public Property SynchronisationErrors As String
    ''' <summary>
    ''' Reports dirty when there is no document, when the current indented text differs from the
    ''' baseline, or when formatting fails. A failure is passed to EH.Log and counted as dirty
    ''' rather than thrown.
    ''' </summary>
    Public Property IsDirty As Boolean
        Get
            If xmlDoc Is Nothing Then Return True
            Try
                If FormattedXML(xmlDoc) <> OriginalDoc Then Return True
            Catch ex As Exception
                EH.Log(ex, EH.eErrorLogging.LogAccord)
                Return True
            End Try
            Return False
        End Get
        Set(ByVal value As Boolean)
            ' True empties the baseline, which any non-empty document text will differ from. False
            ' takes a new baseline from the current document, so xmlDoc must be set before doing
            ' this.
            If value Then OriginalDoc = "" Else OriginalDoc = FormattedXML(xmlDoc)
        End Set
    End Property
    Private OriginalDoc As String

#End Region

#Region "Survey File"

#Region "SurveyFile"
    ''' <summary>
    ''' The value is always stored, but loading starts only when the file exists and Initialise has
    ''' already run; otherwise Initialise starts the load itself later.
    ''' </summary>
    Public Property SurveyFile As String
        Get
            Return _SurveyFile
        End Get
        Set(ByVal value As String)
            _SurveyFile = value
            If Not File.Exists(value) Then Exit Property
            If Not Initialised Then Exit Property
            InitialiseSurveyFile()
        End Set
    End Property
    Private _SurveyFile As String
    ''' <summary>
    ''' Skips the load once trees are in memory, and reading Trees here can itself start the
    ''' background tree load on an open survey. Both workers run the same summary-only read and
    ''' report to LoadSurveyFile. The instant worker starts here for files that are not archived,
    ''' while the timed one waits for LoadArchiveSurvey. The notifications let bound tiles re-read
    ''' the file details.
    ''' </summary>
    Private Sub InitialiseSurveyFile()
        If Trees IsNot Nothing Then
            If Trees.Count > 0 Then Exit Sub
        End If
        If ibwLoadSurveyFile Is Nothing Then
            ' Each worker is created once per survey and reused; the IsBusy check below keeps a
            ' second start from overlapping a load that is still running.
            ibwLoadSurveyFile = New InstantBackgroundWorker _
                        ("ibwLoadSurveyFile",
                         Sub() XmlDataFile.LoadSurveySummaryOnly(ref, Me),
                         AddressOf LoadSurveyFile)
        End If
        If tbwLoadSurveyFile Is Nothing Then
            tbwLoadSurveyFile = New TimedBackgroundWorker _
                        ("tbwLoadSurveyFile",
                         Sub() XmlDataFile.LoadSurveySummaryOnly(ref, Me),
                         AddressOf LoadSurveyFile)
        End If
        If Not IsArchived AndAlso Not ibwLoadSurveyFile.IsBusy Then ibwLoadSurveyFile.Start()
        OnPropertyChanged("SurveyFile")
        OnPropertyChanged("FileName")
        OnPropertyChanged("LastModified")
        OnPropertyChanged("NoOfTrees")
        OnPropertyChanged("JobNo")
    End Sub
    Private ibwLoadSurveyFile As InstantBackgroundWorker
    Private tbwLoadSurveyFile As TimedBackgroundWorker

    ''' <summary>
    ''' Always ends in a backslash, so callers can append a file name directly. Empty when no file
    ''' is set.
    ''' </summary>
    Public ReadOnly Property SurveyFolder As String
        Get
            If String.IsNullOrEmpty(SurveyFile) Then Return ""
            Return Path.GetDirectoryName(SurveyFile).TrimEnd("\"c) & "\"
        End Get
    End Property
    ''' <summary>
    ''' Unlike SurveyFolder, this is also empty when the file is missing on disk.
    ''' </summary>
    Public ReadOnly Property BackupDirectory As String
        Get
            If String.IsNullOrEmpty(SurveyFile) Then Return ""
            If Not File.Exists(SurveyFile) Then Return ""
            Return Path.GetDirectoryName(SurveyFile).TrimEnd("\"c) & "\Backups\"
        End Get
    End Property
    ''' <summary>
    ''' The backup name is the survey file name plus a 14-digit stamp running from year to second,
    ''' so job.xml gives Backups\job.xml. followed by that stamp. DeleteOldBackups and DeleteSurvey
    ''' find these files with the pattern *.20*.
    ''' </summary>
    Public ReadOnly Property BackupFileName As String
        Get
            If String.IsNullOrEmpty(SurveyFile) Then Return ""
            If Not File.Exists(SurveyFile) Then Return ""
            Return BackupDirectory & Path.GetFileName(SurveyFile) & "." & Now.ToString("yyyyMMddHHmmss")
        End Get
    End Property

    ''' <summary>
    ''' Runs at most once per survey, because a Static local in an instance method keeps one value
    ''' per instance. InitialiseSurveyFile must already have created the timed worker. The delay
    ''' grows with file age: a file last written 30 days ago gets 30 * 10 + 1000 = 1300.
    ''' </summary>
    Public Sub LoadArchiveSurvey()
        Static archiveLoadStarted As Boolean
        If archiveLoadStarted Then Exit Sub
        archiveLoadStarted = True
        If Not tbwLoadSurveyFile.IsBusy Then
            tbwLoadSurveyFile.TimerDelay = (Now - File.GetLastWriteTime(SurveyFile)).Days * 10 + 1000
            Debug.Print(FileName & "  " & tbwLoadSurveyFile.TimerDelay.ToString)
            tbwLoadSurveyFile.TriggerWork()
        End If
    End Sub

    Public Property IsRevised As Boolean
    ''' <summary>
    ''' Joins the parts that are present with underscores, cleans the result and places it in
    ''' DefaultJobFolder. With no date, job J1/2, site Oak Rd. and initials AB, the base is
    ''' _J1/2_Oak Rd._AB, which CleanFileName turns into _J1 2_Oak Rd _AB.
    ''' </summary>
    Public ReadOnly Property DefaultSurveyFile As String
        Get
            Dim baseName As String = ""
            If SurveyDate.HasValue AndAlso SurveyDate <> Date.MinValue Then baseName &= SurveyDate.Value.ToString("yyyyMMdd")
            If Not String.IsNullOrEmpty(Me.JobNo) Then baseName &= "_" & Me.JobNo.Trim
            If Not String.IsNullOrEmpty(Me.Site.SiteName) Then baseName &= "_" & Me.Site.SiteName.Trim
            If Not String.IsNullOrEmpty(Me.SurveyorInitials) Then baseName &= "_" & Me.SurveyorInitials
            Return DefaultJobFolder & "\" & CleanFileName(baseName) & ".xml"
        End Get
    End Property
    ''' <summary>
    ''' Uses today's date rather than SurveyDate, and nests the file in a folder named after the
    ''' site under the shared survey folder.
    ''' </summary>
    Public ReadOnly Property DefaultSurveyDownloadFile As String
        Get
            Dim baseName As String = Today.ToString("yyyyMMdd")
            If Not String.IsNullOrEmpty(Me.Site.SiteName) Then baseName &= "_" & Me.Site.SiteName.Trim

            Dim downloadFolder As String = XmlDataFile.SurveyFolder
            If Not downloadFolder.EndsWith("\") Then downloadFolder &= "\"
            downloadFolder &= If(Me.Site.SiteName, "").Trim
            Return downloadFolder & "\" & CleanFileName(baseName) & ".xml"
        End Get
    End Property
    ''' <summary>
    ''' Replaces each character that Windows forbids in file names, plus comma and full stop, with a
    ''' space, then trims the ends; spaces inside the name are kept.
    ''' </summary>
    Private Function CleanFileName(ByVal fileText As String) As String
        For Each c As Char In "\/:*?<>|"",.".ToCharArray
            fileText = fileText.Replace(c, " ")
        Next
        Return fileText.Trim
    End Function

    ''' <summary>
    ''' Other copies of this survey's file. DeleteAsync removes a copy from its MasterSurvey's list
    ''' and notifies that survey.
    ''' </summary>
    Public ReadOnly Property ConflictedCopies As New List(Of Survey)

    Public Property IsConflictedCopy As Boolean 'Treat this as read only
    Public Property IsBackUpCopy As Boolean 'This is a backup file
    ''' <summary>
    ''' Must be assigned before LoadBackUpsCommand runs. The command invokes it and then tells
    ''' bindings that BackUpCopies may have changed.
    ''' </summary>
    Public Property LoadBackUps As Action

    Public ReadOnly Property LoadBackUpsCommand As New RelayCommand(Sub()
                                                                        LoadBackUps.Invoke()
                                                                        OnPropertyChanged("BackUpCopies")
                                                                    End Sub)
    Public Property BackUpCopies As List(Of Survey)

    Public Property MasterSurvey As Survey
    ''' <summary>A deleted conflicted copy leaves its master's list.</summary>
    Public Function DeleteAsync() As Task
        ' Only the in-memory list changes and no file is touched; the returned task is already
        ' complete.
        If MasterSurvey IsNot Nothing Then
            MasterSurvey.ConflictedCopies.Remove(Me)
            MasterSurvey.OnPropertyChanged("ConflictedCopies")
        End If
        Return Task.CompletedTask
    End Function
    ''' <summary>
    ''' In VB, comparing a string to an empty literal with = also matches Nothing, so an unset
    ''' SurveyFile gives Nothing here and in the similar checks below.
    ''' </summary>
    Public ReadOnly Property FileDate As Date?
        Get
            If SurveyFile = "" Then Return Nothing
            Return File.GetLastWriteTime(SurveyFile)
        End Get
    End Property
    Public ReadOnly Property FileSize As Long?
        Get
            If SurveyFile = "" Then Return Nothing
            Return CLng(FileLen(SurveyFile) / 1)
        End Get
    End Property

    Public ReadOnly Property OpenCopyCommand As RelayCommand = New RelayCommand(Sub() Process.Start(SurveyFile))
    ''' <summary>
    ''' Swaps this copy with the master on disk. The master is renamed out of the way first so its
    ''' name is free, and then this copy takes that name. Both objects' SurveyFile follow the
    ''' renames. Building the new name drops the last four characters, so it expects a
    ''' four-character extension such as .xml.
    ''' </summary>
    Public ReadOnly Property PromoteSurveyCommand As New RelayCommand(Sub()
                                                                          If EH.MsgBox("Do you want to make this copy of the survey the master survey?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub
                                                                          Dim masterFile As String = MasterSurvey.SurveyFile
                                                                          Dim masterConflictedCopy As String = masterFile.Substring(0, masterFile.Length - 4) & " (cymeBex conflicted copy " & Date.Now.ToString("yyyy-MM-dd") & ").xml"
                                                                          My.Computer.FileSystem.RenameFile(masterFile, Path.GetFileName(masterConflictedCopy))
                                                                          MasterSurvey.SurveyFile = masterConflictedCopy
                                                                          My.Computer.FileSystem.RenameFile(SurveyFile, Path.GetFileName(masterFile))
                                                                          SurveyFile = masterFile
                                                                          EH.MsgBox("Please restart cymeBex To see the corrected files", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                                                                      End Sub)

    Public ReadOnly Property SortByJobNo As String
        Get
            Return JobNo
        End Get
    End Property
    ''' <summary>
    ''' Sorts by file name with any 8-digit numeric prefix removed, and uses the full path after a
    ''' tab as a tie-breaker. For example, 12345678_J1_Oak becomes J1_Oak, then a tab, then the
    ''' path.
    ''' </summary>
    Public ReadOnly Property SortBySurveyFile As String
        Get
            If SurveyFile = "" Then Return ""
            Dim s As String = Path.GetFileNameWithoutExtension(SurveyFile) & vbTab & SurveyFile
            If IsNumeric(s.Substring(0, 8)) Then s = s.Substring(9)
            s = s.TrimStart("_"c)
            Return s
        End Get
    End Property
    ''' <summary>
    ''' A survey without a date sorts as if it were dated now.
    ''' </summary>
    Public ReadOnly Property SortBySurveyDate As String
        Get
            If Not SurveyDate.HasValue Then Return Now.ToString("yyyyMMddHHmm")
            Return SurveyDate.Value.ToString("yyyyMMddHHmm")
        End Get
    End Property

    Public ReadOnly Property SortBySaveDate As String
        Get
            If SurveyFile = "" Then Return ""
            Return File.GetLastWriteTimeUtc(SurveyFile).ToString("yyyyMMddHHmm")
        End Get
    End Property

    ''' <summary>
    ''' Builds one of two layouts. With an organisation key and a site name, the folder is just the
    ''' site name under the shared survey folder. Otherwise it is date, job number and site joined
    ''' by underscores, with slashes in the job number turned into underscores, so job A/1 at site
    ''' Park gives yyyyMMdd_A_1_Park.
    ''' </summary>
    Public ReadOnly Property DefaultJobFolder As String
        Get
            Dim folder As String = ""

            If Not String.IsNullOrEmpty(aESettings.Settings.OrganisationKey) AndAlso Me.Site IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.Site.SiteName) Then

                folder = XmlDataFile.SurveyFolder
                If Not folder.EndsWith("\") Then folder &= "\"
                folder &= Me.Site.SiteName.Trim
            Else

                folder = XmlDataFile.SurveyFolder
                If Not folder.EndsWith("\") Then folder &= "\"
                If SurveyDate.HasValue AndAlso SurveyDate <> Date.MinValue Then folder &= SurveyDate.Value.ToString("yyyyMMdd")
                If JobNo > "" Then folder &= "_" & JobNo.Replace("\", "_").Replace("/", "_")
                If Not String.IsNullOrWhiteSpace(Me.Site.SiteName) Then folder &= "_" & Me.Site.SiteName.Trim
            End If
            Return folder.Trim

        End Get
    End Property
    ''' <summary>
    ''' DefaultJobFolder has no trailing backslash, so the separator is added here.
    ''' </summary>
    Public ReadOnly Property DefaultPhotoFolder As String
        Get
            Return DefaultJobFolder & "\Photos\"
        End Get
    End Property
    Public ReadOnly Property FileName As String
        Get
            If String.IsNullOrEmpty(SurveyFile) Then Return ""
            Return Path.GetFileName(SurveyFile)
        End Get
    End Property
    Public ReadOnly Property Directory As String
        Get
            If SurveyFile = "" Then Return ""
            Return Path.GetDirectoryName(SurveyFile)
        End Get
    End Property
    Public ReadOnly Property LastModified As Date?
        Get
            If SurveyFile = "" Then Return Nothing
            If File.Exists(SurveyFile) = False Then Return Nothing
            Return File.GetLastWriteTime(SurveyFile)
        End Get
    End Property
    ''' <summary>
    ''' Gives the age in whole years plus one, with CInt rounding to the nearest value. 100 days
    ''' gives 0.27, which rounds to 0, so 1; 200 days gives 0.55, which rounds to 1, so 2. A missing
    ''' file counts as 1.
    ''' </summary>
    Public ReadOnly Property ArchiveAgeYears As Integer
        Get
            If SurveyFile = "" Then Return 1
            If File.Exists(SurveyFile) = False Then Return 1
            Return CInt((Now - File.GetLastWriteTimeUtc(SurveyFile)).Days / 365) + 1
        End Get
    End Property
    ''' <summary>
    ''' Same scheme using 30-day months: 45 days gives 1.5, which CInt rounds to the even 2, so the
    ''' result is 3.
    ''' </summary>
    Public ReadOnly Property ArchiveAgeMonths As Integer
        Get
            If SurveyFile = "" Then Return 1
            If File.Exists(SurveyFile) = False Then Return 1
            Return CInt((Now - File.GetLastWriteTimeUtc(SurveyFile)).Days / 30) + 1
        End Get
    End Property

    ''' <summary>
    ''' Setting it also refreshes Summary, which is derived from it.
    ''' </summary>
    Public Property NoOfTrees As Integer
        Get
            Return _NoOfTrees
        End Get
        Set(ByVal value As Integer)
            _NoOfTrees = value
            OnPropertyChanged("NoOfTrees")
            OnPropertyChanged("Summary")
        End Set
    End Property
    Private _NoOfTrees As Integer

    ''' <summary>
    ''' Singular only for exactly one tree; otherwise the count is shown with thousands grouped, so
    ''' 1234 gives 1,234 trees and 0 gives 0 trees.
    ''' </summary>
    Public ReadOnly Property Summary As String
        Get
            If NoOfTrees = 1 Then Return "1 tree"
            Return NoOfTrees.ToString("#,##0") & " trees"
        End Get
    End Property

    ''' <summary>
    ''' Builds a multi-line tip from the parts that exist. The type and count line is always added,
    ''' and the file lines appear only when a file name is set.
    ''' </summary>
    Public ReadOnly Property ToolTip As String
        Get
            Dim s As New StringBuilder()
            If Not String.IsNullOrEmpty(Title) Then s.Append(Title)
            If SurveyDate.HasValue Then
                If s.Length > 0 Then s.Append(vbNewLine)
                s.Append("Survey Date: " & SurveyDate.Value.ToString("dd/MM/yyyy"))
            End If
            s.Append(vbNewLine & SurveyTypeSummary & " " & Summary)
            If Not String.IsNullOrEmpty(FileName) Then
                If LastModified.HasValue Then
                    If s.Length > 0 Then s.Append(vbNewLine)
                    s.Append("Modified: " & LastModified.Value.ToString("dd/MM/yyyy"))
                End If
                If s.Length > 0 Then s.Append(vbNewLine)
                s.Append("File: " & FileName)
                If s.Length > 0 Then s.Append(vbNewLine)
                s.Append("Location: " & Directory)
            End If

            Return s.ToString
        End Get
    End Property

    ''' <summary>
    ''' Ranks a survey by how old its SurveyDate is. SurveyAgeStatus picks the value, and CanSurvey,
    ''' CanOpen, CanReSurvey and IsReinspection read it.
    ''' </summary>
    Private Enum AgeStatuses
        IsNew
        Existing
        Old
        TooOld
    End Enum
    Public ReadOnly Property IsNonTree As Boolean

    ''' <summary>
    ''' The getter can fill itself: when it has no name of its own but the Site has one, it routes
    ''' the site's value through RelativeMapFileName, which resolves it to a full path. The setter
    ''' notifies dependent properties. When the file is found, it also writes the relative form back
    ''' to the Site, and to the reference site if that site has none.
    ''' </summary>
    Public Property MapFileName As String
        Get
            If String.IsNullOrEmpty(_MapFileName) AndAlso Not String.IsNullOrEmpty(Site.MapFileName) Then
                RelativeMapFileName = Site.MapFileName
            End If

            Return _MapFileName
        End Get
        Set(ByVal value As String)
            If _MapFileName = value Then Exit Property
            _MapFileName = value
            OnPropertyChanged("MapFileName")
            OnPropertyChanged("RelativeMapFileName")
            OnPropertyChanged("MapFile")
            OnPropertyChanged("MapFileNotFound")
            If Not String.IsNullOrEmpty(Me.MapFileName) AndAlso Not MapFileNotFound Then
                Site.MapFileName = Me.RelativeMapFileName
                If SiteID > 0 Then
                    Dim refSite As Site = ref.Sites.ItemByID(SiteID)
                    If refSite IsNot Nothing AndAlso String.IsNullOrEmpty(refSite.MapFileName) Then
                        refSite.MapFileName = Me.RelativeMapFileName
                    End If
                End If
            End If
        End Set
    End Property
    Private _MapFileName As String
    ''' <summary>
    ''' Returns a path that exists where possible: either the name itself, or the part after
    ''' Dropbox\ placed under the local Dropbox folder. For example, D:\Share\Dropbox\Maps\a.dwg
    ''' becomes the local folder plus Maps\a.dwg; the 8 skips the length of Dropbox\. Falls back to
    ''' the stored name.
    ''' </summary>
    Public ReadOnly Property MapFileLocalName As String
        Get
            If String.IsNullOrEmpty(MapFileName) Then Return ""
            If IO.File.Exists(MapFileName) Then Return MapFileName
            If MapFileName.ToLower.Contains("Dropbox\".ToLower) Then
                Dim dropboxPath As String = XmlDataFile.DropboxFolder().TrimEnd("\"c) & "\" & MapFileName.Substring(MapFileName.IndexOf("Dropbox\") + 8)
                If IO.File.Exists(dropboxPath) Then Return dropboxPath
            End If
            Return MapFileName
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return SurveyTypeSummary & " " & Summary & " " & FileName & " " & SurveyGUID.ToString

    End Function
    ''' <summary>
    ''' Places the output next to the survey file. Template Report.docx, job J7, site Park and
    ''' extension pdf give the survey folder plus Report J7 Park.pdf. A SurveyFile of Nothing gives
    ''' no directory, hence the empty result.
    ''' </summary>
    Public Function SaveAsFileName(ByVal templateFileName As String, ByVal extension As String) As String
        Dim saveName As String = Path.GetDirectoryName(SurveyFile)
        If saveName Is Nothing Then Return ""
        If Not saveName.EndsWith("\") Then saveName &= "\"
        saveName &= Path.GetFileNameWithoutExtension(templateFileName)
        If JobNo > "" Then saveName &= " " & JobNo
        If Site IsNot Nothing AndAlso Site.SiteName > "" Then saveName &= " " & Site.SiteName
        Return saveName & "." & extension
    End Function

#End Region
#End Region

#Region "Map Files"
    ''' <summary>
    ''' Works through file URIs so that .. steps come out right: relative to C:\App\, the file
    ''' C:\Maps\a b.dwg gives ../Maps/a b.dwg, with forward slashes. Paths with different URI
    ''' schemes are returned unchanged.
    ''' </summary>
    Friend Shared Function GetRelativePath(ByVal relativeTo As String, ByVal fullPath As String) As String
        Dim uriA = New Uri(relativeTo)
        Dim uriB = New Uri(fullPath)

        If uriA.Scheme <> uriB.Scheme Then
            Return fullPath
        End If

        Dim uriC = uriA.MakeRelativeUri(uriB)

        ' Decode any encoded characters like spaces.
        Return Uri.UnescapeDataString(uriC.ToString())
    End Function
    ''' <summary>
    ''' Returns the path relative to the application path; it is empty for an empty name or when the
    ''' application path is unknown.
    ''' </summary>
    Friend Shared Function GetMapRelativePath(ByVal fullFileName As String) As String
        If String.IsNullOrEmpty(fullFileName) Then Return ""
        Dim applicationPath As String = arbDBStatic.Ref.ApplicationPath
        If String.IsNullOrEmpty(applicationPath) Then Return ""
        Return GetRelativePath(applicationPath, fullFileName)
    End Function
    ''' <summary>
    ''' Uses plain concatenation, so ApplicationPath has to end with a separator. GetFullPath then
    ''' resolves .. and forward slashes, turning ../Maps/a b.dwg back into C:\Maps\a b.dwg for
    ''' C:\App\.
    ''' </summary>
    Friend Shared Function GetMapActualPath(ByVal relativeFileName As String) As String
        Return Path.GetFullPath(arbDBStatic.Ref.ApplicationPath & relativeFileName)
    End Function
    ''' <summary>
    ''' The getter converts MapFileName to the application-relative form. The setter accepts either
    ''' form: a value with no colon and no leading \\ is treated as relative and resolved against
    ''' the application path, and anything else is treated as absolute.
    ''' </summary>
    Public Property RelativeMapFileName As String
        Get
            Return Survey.GetMapRelativePath(Me.MapFileName)
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                Me.MapFileName = ""
            ElseIf value.Contains(":") = False And value.StartsWith("\\") = False Then
                Me.MapFileName = GetMapActualPath(value)
            Else
                Try
                    ' An absolute path inside a Dropbox or OneDrive folder is moved under this
                    ' machine's matching folder. This happens only when the stored path is
                    ' missing, is not already under the local folder, and the moved file exists.
                    ' Any failure here leaves the value as given.
                    If value.ToLower.Contains("dropbox\") AndAlso Not IO.File.Exists(value) AndAlso Not value.ToLower.Contains(XmlDataFile.DropboxFolder().ToLower) Then
                        Dim dropboxPath As String = XmlDataFile.DropboxFolder()
                        If Not dropboxPath.EndsWith("\") Then dropboxPath &= "\"
                        dropboxPath &= value.Substring(value.ToLower.IndexOf("dropbox\") + 8)

                        If IO.File.Exists(dropboxPath) Then
                            value = dropboxPath
                        End If
                    ElseIf value.ToLower.Contains("onedrive\") AndAlso Not IO.File.Exists(value) AndAlso Not value.ToLower.Contains(XmlDataFile.OneDriveFolder().ToLower) Then
                        Dim onedrivePath As String = XmlDataFile.OneDriveFolder()
                        If Not onedrivePath.EndsWith("\") Then onedrivePath &= "\"
                        onedrivePath &= value.Substring(value.ToLower.IndexOf("onedrive\") + 8)

                        If IO.File.Exists(onedrivePath) Then
                            value = onedrivePath
                        End If
                    End If

                Catch ex As Exception
                End Try
                Me.MapFileName = value
            End If
        End Set
    End Property
    Public ReadOnly Property MapFile As String
        Get
            Return Path.GetFileNameWithoutExtension(Me.MapFileName)
        End Get
    End Property
    ''' <summary>
    ''' Uses the same Dropbox fallback as MapFileLocalName. An empty name counts as not missing.
    ''' </summary>
    Public ReadOnly Property MapFileNotFound As Boolean
        Get
            If String.IsNullOrEmpty(MapFileName) Then Return False
            If File.Exists(MapFileName) Then Return False
            If MapFileName.ToLower.Contains("Dropbox\".ToLower) Then
                Dim dropboxPath As String = XmlDataFile.DropboxFolder().TrimEnd("\"c) & "\" & MapFileName.Substring(MapFileName.IndexOf("Dropbox\") + 8)
                If File.Exists(dropboxPath) Then
                    Return False
                End If
            End If
            Return True
        End Get
    End Property
    Public Property OpenMapFileCommand As New RelayCommand(AddressOf OpenMapFile)
    ''' <summary>
    ''' A cancelled dialog returns an empty string, which leaves MapFileName unchanged.
    ''' </summary>
    Private Sub OpenMapFile()
        Try
            Dim selectedFile As String = SelectMapFile()
            If Not String.IsNullOrEmpty(selectedFile) Then MapFileName = selectedFile
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Offers DWG or DXF files and requires the chosen file to exist. Returns an empty string
    ''' unless the dialog reports OK.
    ''' </summary>
    Friend Shared Function SelectMapFile() As String
        Dim fd As New Microsoft.Win32.OpenFileDialog()
        fd.Filter = "CAD DWG files (*.dwg)|*.dwg|CAD DXF files (*.dxf)|*.dxf"
        fd.CheckFileExists = True
        If Not fd.ShowDialog Then Return ""
        Return fd.FileName
    End Function

    ''' <summary>
    ''' Zero is replaced by 1, and the default is 1.0. Other values, including negatives, are stored
    ''' as given.
    ''' </summary>
    Public Property MapScaleFactor As Double
        Get
            Return _MapScaleFactor
        End Get
        Set(ByVal value As Double)
            If value = 0 Then
                value = 1
            End If
            _MapScaleFactor = value
            OnPropertyChanged("MapScaleFactor")
        End Set
    End Property
    Private _MapScaleFactor As Double = 1.0

    ''' <summary>
    ''' Has no field of its own: it reads and writes the image file of the Site's main area, so both
    ''' Site and MainArea must exist.
    ''' </summary>
    Public Property ImageFile As String
        Get
            Return Site.MainArea.ImageFile
        End Get
        Set(ByVal value As String)
            If Site.MainArea.ImageFile = value Then Exit Property
            Site.MainArea.ImageFile = value
            OnPropertyChanged("ImageFile")
        End Set
    End Property
#End Region
#Region "Survey Type"
    ''' <summary>
    ''' Unlike the other lookup setters, this one calls Initialise first, because _SurveyType only
    ''' exists after Initialise.
    ''' </summary>
    Public Property SurveyType As SurveyType
        Get
            Return _SurveyType.Item("SurveyType")
        End Get
        Set(ByVal value As SurveyType)
            If Not Initialised Then Initialise()
            _SurveyType.SetValue(value, "SurveyType")
        End Set
    End Property
    Private _SurveyType As IQItem.ReferenceValue(Of SurveyType)

    ''' <summary>
    ''' Recomputes Methodology when the underlying ID changes; a Custom methodology is treated as
    ''' BS5837, which is also the starting value. _Methodology is the backing field VB creates for
    ''' the read-only auto-property.
    ''' </summary>
    Private Sub SurveyTypeChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        If e.PropertyName = "SurveyTypeID" Then
            _Methodology = Me.SurveyType.GetMethodology(Me.SurveyType)
            If Methodology = SurveyType.Methodologies.Custom Then _Methodology = SurveyType.Methodologies.BS5837
        End If
    End Sub
    Public ReadOnly Property SurveyTypes As System.ComponentModel.ICollectionView
        Get
            Return aEStatic.ArbStaticData.SurveyTypesExclFull.Item(SurveyType)
        End Get
    End Property
    Public ReadOnly Property Methodology As SurveyType.Methodologies = SurveyType.Methodologies.BS5837
    Public ReadOnly Property IsBS5837 As Boolean
        Get
            Return Methodology = SurveyType.Methodologies.BS5837
        End Get
    End Property
    Public ReadOnly Property IsTRAQ As Boolean
        Get
            Return Methodology = SurveyType.Methodologies.TRAQ
        End Get
    End Property
    Public ReadOnly Property IsTHREAT As Boolean
        Get
            Return Methodology = SurveyType.Methodologies.THREAT
        End Get
    End Property
    Public ReadOnly Property IsWorksInspections As Boolean
        Get
            Return Methodology = SurveyType.Methodologies.WorksInspections
        End Get
    End Property

    ''' <summary>
    ''' Requires Initialise to have run, since _Surveyor is created there; the same holds for the
    ''' Weather and LeafType setters.
    ''' </summary>
    Public Property Surveyor As User
        Get
            Return _Surveyor.Item("Surveyor")
        End Get
        Set(ByVal value As User)
            _Surveyor.SetValue(value, "Surveyor")
        End Set
    End Property
    Private _Surveyor As IQItem.ReferenceValue(Of User)
    Public ReadOnly Property Surveyors As System.ComponentModel.ICollectionView
        Get
            Return aEStatic.ArbStaticData.Users.Item(Surveyor)
        End Get
    End Property

    ''' <summary>
    ''' Joins the non-empty address lines and the postcode, one per line, then trims the final line
    ''' break. Under VB string comparison, a Nothing line counts as empty.
    ''' </summary>
    Public ReadOnly Property SiteAddress As String
        Get
            Dim s As New StringBuilder
            If Site.Address1 > "" Then s.Append(Site.Address1 & vbNewLine)
            If Site.Address2 > "" Then s.Append(Site.Address2 & vbNewLine)
            If Site.Address3 > "" Then s.Append(Site.Address3 & vbNewLine)
            If Site.Address4 > "" Then s.Append(Site.Address4 & vbNewLine)
            If Site.PostCode > "" Then s.Append(Site.PostCode & vbNewLine)
            Return s.ToString.TrimEnd(vbNewLine.ToCharArray)
        End Get
    End Property

    Public Property Weather As Weather
        Get
            Return _Weather.Item("Weather")
        End Get
        Set(ByVal value As Weather)
            _Weather.SetValue(value, "Weather")
        End Set
    End Property
    Private _Weather As IQItem.ReferenceValue(Of Weather)
    Public ReadOnly Property Weathers As System.ComponentModel.ICollectionView
        Get
            Return aEStatic.ArbStaticData.Weathers.Item(Weather)
        End Get
    End Property
    Public Property LeafType As LeafType
        Get
            Return _LeafType.Item("LeafType")
        End Get
        Set(ByVal value As LeafType)

            _LeafType.SetValue(value, "LeafType")
        End Set
    End Property
    Private _LeafType As IQItem.ReferenceValue(Of LeafType)
    Public ReadOnly Property LeafTypes As System.ComponentModel.ICollectionView
        Get
            Return aEStatic.ArbStaticData.LeafTypes.Item(LeafType)
        End Get
    End Property

    ''' <summary>
    ''' Reacts to SiteID changes by pointing SiteInput at the matching picker entry. An ID of 0
    ''' selects the placeholder. Otherwise the entry is looked up in SitesInput, then in the
    ''' reference sites (and added to the picker if found there), and the placeholder is used if
    ''' both lookups miss. A found entry is then run through Clone with _Site.
    ''' </summary>
    Private Sub Survey_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        If e.PropertyName = "SiteID" Then
            If EH.IsAccordPC AndAlso SiteID = 0 Then Stop
            If SiteID = 0 Then
                Dim siteCopy As New Site : siteCopy.Clone(_Site)
                _SiteInput = _newSite
            Else
                _SiteInput = SitesInput.ItemByID(SiteID)
                If _SiteInput Is Nothing Then
                    _SiteInput = ref.Sites.ItemByID(SiteID)
                    If _SiteInput IsNot Nothing Then SitesInput.Add(_SiteInput)
                End If
                If _SiteInput Is Nothing Then
                    Dim siteCopy As New Site
                    siteCopy.Clone(_Site)
                    _SiteInput = _newSite
                Else
                    _SiteInput.Clone(_Site)
                End If
            End If
            ' Raised by hand because _SiteInput was set directly, bypassing the SiteInput setter
            ' and its IsRebindingSurvey check.
            OnPropertyChanged("SiteInput")
            OnPropertyChanged("Title")
        End If
        If EH.IsAccordPC AndAlso e.PropertyName = "IsEditMode" Then
            Stop
        End If
    End Sub

    Private _newSite As Site
    ''' <summary>
    ''' Field initialisers run before Initialise, while _newSite is still Nothing, so this field
    ''' starts as Nothing.
    ''' </summary>
    Private _SiteInput As Site = _newSite
    ''' <summary>
    ''' Writes are ignored while the shared IsRebindingSurvey flag is set, so a binding torn down
    ''' during a rebind cannot change the selection. Choosing a site runs Clone between that site
    ''' and _Site and notifies bindings; assigning Nothing clears the selection.
    ''' </summary>
    Public Property SiteInput As Site
        Get
            Return _SiteInput
        End Get
        Set(ByVal value As Site)
            If IsRebindingSurvey Then Exit Property
            If _SiteInput Is value Then Exit Property
            If value Is Nothing Then
                _SiteInput = Nothing
                If _Site.ID <> 0 Or Not String.IsNullOrEmpty(_Site.Key) Then
                    Dim siteClone As New Site
                    siteClone.Clone(_Site)
                End If
                OnPropertyChanged("SiteInput")
            ElseIf value Is _newSite And _SiteInput Is Nothing Then
                _SiteInput = value
            ElseIf value Is Nothing And _SiteInput Is _newSite Then
                _SiteInput = value
            Else
                _SiteInput = value
                value.Clone(_Site)
                OnPropertyChanged("SiteInput")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Declared WithEvents, so replacing _Site in SetSite moves the PropertyChanged subscription to
    ''' the new site automatically.
    ''' </summary>
    Private WithEvents _Site As Site

    Public ReadOnly Property Site As Site
        Get
            Return _Site
        End Get
    End Property
    ''' <summary>
    ''' Moves the survey from the old site's Surveys list to the new one without creating
    ''' duplicates. It then selects the picker entry with the same ID, which is Nothing if the
    ''' picker has no such entry.
    ''' </summary>
    Public Sub SetSite(ByVal newSite As Site)
        If _Site.Surveys.Contains(Me) Then _Site.Surveys.Remove(Me)
        _Site = newSite
        If Not newSite.Surveys.Contains(Me) Then newSite.Surveys.Add(Me)
        _SiteInput = SitesInput.ItemByID(newSite.ID)
        OnPropertyChanged("SiteInput")
        OnPropertyChanged("Site")
    End Sub
    ''' <summary>
    ''' Any site property change refreshes SiteName and Title. A RiskRating change also refreshes
    ''' the re-inspection date, and a SiteName change updates the cached name that the SiteName
    ''' getter falls back on.
    ''' </summary>
    Private Sub _Site_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Site.PropertyChanged
        If e.PropertyName = "RiskRating" Then OnPropertyChanged("DefaultReInspectionDate")
        If e.PropertyName = "SiteName" Then _SiteName = _Site.SiteName
        OnPropertyChanged("SiteName")
        OnPropertyChanged("Title")
    End Sub
    Private _SiteName As String
    Private SitesInput As Site.Collection
    ''' <summary>
    ''' Falls back to the cached name when there is no site or its name is blank. The setter writes
    ''' both the cache and the site, and does nothing during a rebind.
    ''' </summary>
    Public Property SiteName As String
        Get
            If Me.Site Is Nothing Then Return _SiteName
            If String.IsNullOrEmpty(Me.Site.SiteName) Then Return _SiteName
            Return Me.Site.SiteName
        End Get
        Set(ByVal value As String)
            If IsRebindingSurvey Then Exit Property
            _SiteName = value
            DebugSiteSelect("SiteName=" & value)
            _Site.SiteName = value
        End Set
    End Property
    Private Sub DebugSiteSelect(ByVal text As String)
    End Sub
    Private WithEvents _SitesDisplay As CollectionViewSource
    ''' <summary>
    ''' Built on first read as a view over SitesInput, sorted by name, that hides the entry with ID
    ''' 1; the placeholder is added if the picker is empty. It needs SitesInput, so Initialise must
    ''' have run.
    ''' </summary>
    Public ReadOnly Property Sites As CollectionViewSource
        Get
            If _SitesDisplay Is Nothing Then
                _SitesDisplay = New CollectionViewSource With {.Source = SitesInput}
                If SitesInput.Count = 0 Then
                    SitesInput.Add(_newSite)
                End If
                _SitesDisplay.SortDescriptions.Add(New System.ComponentModel.SortDescription("SiteName", System.ComponentModel.ListSortDirection.Ascending))
                AddHandler _SitesDisplay.Filter, Sub(sender As Object, e As FilterEventArgs)
                                                     e.Accepted = CType(e.Item, Site).ID <> 1
                                                 End Sub
            End If
            Return _SitesDisplay
        End Get
    End Property

    Public Sub RefreshTile()
        Debug.Print(Me.FileName & "  refresh tile")
        OnPropertyChanged("Title")
    End Sub
    ''' <summary>
    ''' A job number longer than 16 characters puts the site name on its own line; otherwise the two
    ''' share a line. J100 and Oak Park give J100 Oak Park, and an empty job number gives Oak Park
    ''' after Trim.
    ''' </summary>
    Public ReadOnly Property Title As String
        Get

            If JobNo.Length > 16 Then Return (JobNo & vbNewLine & Site.SiteName).Trim
            Return (JobNo & " " & Site.SiteName).Trim
        End Get
    End Property
    ''' <summary>
    ''' Creates the Backups folder beside the survey file if it is missing, so reading this property
    ''' has a side effect.
    ''' </summary>
    Public ReadOnly Property BackupFolder As String
        Get
            Dim folderName As String = Path.GetDirectoryName(SurveyFile) & "\Backups"
            If Not IO.Directory.Exists(folderName) Then IO.Directory.CreateDirectory(folderName)
            Return folderName
        End Get
    End Property

    ''' <summary>
    ''' Deletes backups whose last-write time is older than the BackupsDeleteAfter setting; with 30,
    ''' anything written before today minus 30 days is removed. Any error ends the pass silently and
    ''' leaves the remaining files.
    ''' </summary>
    Public Sub DeleteOldBackups()
        Try
            For Each backupFile As String In IO.Directory.GetFiles(BackupFolder, "*.20*")
                If File.GetLastWriteTime(backupFile) < Today.AddDays(-aESettings.Settings.BackupsDeleteAfter) Then
                    File.Delete(backupFile)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    Public ReadOnly Property DeleteSurveyCommand As New RelayCommand(AddressOf DeleteSurvey)
    ''' <summary>
    ''' After confirmation, removes the survey file and tidies its folders. Backups go first, unless
    ''' this is a conflicted copy, in which case they are kept. Then an emptied Backups folder is
    ''' removed, and finally the survey folder itself if nothing is left in it. Errors are passed to
    ''' EH.Log and stop the sequence.
    ''' </summary>
    Private Sub DeleteSurvey()
        Try
            If EH.MsgBox("Do you want to delete this survey?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub
            Dim backupsPath As String = Path.GetDirectoryName(SurveyFile) & "\Backups"
            If Not IsConflictedCopy Then
                If IO.Directory.Exists(backupsPath) Then
                    For Each backupFile As String In IO.Directory.GetFiles(backupsPath, "*.20*")
                        File.Delete(backupFile)
                    Next
                End If
            End If
            If File.Exists(SurveyFile) Then
                File.Delete(SurveyFile)
                If IO.Directory.Exists(backupsPath) Then
                    If IO.Directory.GetFiles(backupsPath, "*.*").Length = 0 Then
                        IO.Directory.Delete(backupsPath)
                    End If
                End If
                Dim dirName As String = Path.GetDirectoryName(SurveyFile)

                If IO.Directory.GetFileSystemEntries(dirName).Length = 0 Then
                    IO.Directory.Delete(dirName)
                End If
            End If
            OnDelete(False)
            ' The survey list drops a survey when IsDeleted changes.
            IsDeleted = True

        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Public ReadOnly Property OpenSurveyPathCommand As New RelayCommand(AddressOf OpenSurveyPath)
    Private Sub OpenSurveyPath()
        Try
            System.Diagnostics.Process.Start("explorer.exe", "/select,""" + SurveyFile + """")
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Public ReadOnly Property ArchiveSurveyCommand As New RelayCommand(AddressOf ArchiveSurvey)
    ''' <summary>
    ''' Toggles the .archive marker in the file name and renames the file on disk. Archiving job.xml
    ''' gives job.archive.xml, or job.1.archive.xml, job.2.archive.xml and so on if that name is
    ''' taken. Un-archiving removes .archive ignoring case, so job.1.archive.xml returns to
    ''' job.1.xml. Re-assigning SurveyFile re-runs the file setter, and an archived file is not
    ''' loaded straight away.
    ''' </summary>
    Public Sub ArchiveSurvey()
        Dim FN As String = IO.Path.GetFileName(SurveyFile)
        Dim newName As String
        If IsArchived Then
            newName = Replace(FN, ".archive", "", , , vbTextCompare)
        Else
            newName = Path.GetFileNameWithoutExtension(FN) & ".archive" & ".xml"
            Dim n As Integer = 1
            Do While File.Exists(Path.GetDirectoryName(SurveyFile) & "\" & newName)
                newName = Path.GetFileNameWithoutExtension(FN) & "." & n.ToString & ".archive" & ".xml"
                n += 1
            Loop
        End If
        My.Computer.FileSystem.RenameFile(SurveyFile, newName)
        SurveyFile = Path.GetDirectoryName(SurveyFile) & "\" & newName
        OnPropertyChanged("IsArchived")

    End Sub
    ''' <summary>
    ''' Matches .archive. anywhere in the path, ignoring case; the names ArchiveSurvey builds always
    ''' contain it.
    ''' </summary>
    Public ReadOnly Property IsArchived As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(SurveyFile) AndAlso SurveyFile.ToLower.Contains(".archive.")
        End Get
    End Property
#End Region
#Region "Trees"
    ''' <summary>
    ''' Derived from the survey's age through CanSurvey. The setter stores nothing and only asks
    ''' bindings to re-read the value.
    ''' </summary>
    Public Property IsEditMode As Boolean
        Get
            Return CanSurvey
        End Get
        Set(value As Boolean)
            OnPropertyChanged("IsEditMode")
        End Set
    End Property

    ''' <summary>
    ''' Set by RiskAssessmentSkipped, ReSurvey and DoOpenSurvey, and cleared by
    ''' RiskAssessmentComplete. While it is True, ValidateSurveyInput and the incomplete-tree prompt
    ''' in CloseAndSetTree are skipped.
    ''' </summary>
    Public Property IsReadOnly As Boolean
        Get
            Return _IsReadOnly
        End Get
        Set(ByVal value As Boolean)
            If _IsReadOnly = value Then Exit Property
            _IsReadOnly = value
            OnPropertyChanged("IsReadOnly")
        End Set
    End Property
    Private _IsReadOnly As Boolean = False

    ''' <summary>
    ''' Saves after a delay of 100 and then clears ForceSave. It is Friend so that code outside this
    ''' class can trigger it.
    ''' </summary>
    Friend tbwSaveTreeSurveyToFile As TimedBackgroundWorker = New TimedBackgroundWorker("tbwSaveTreeSurveyToFile",
                                                                                       Sub()
                                                                                           XmlDataFile.SaveSurveyToFile(Me, False)
                                                                                           ForceSave = False
                                                                                       End Sub) With {.TimerDelay = 100}

    Private _lastTree As Tree
    Private Property _currentTree As Tree
    ''' <summary>
    ''' Returns Nothing while CurrentTree_Set is reloading a tree, which makes bindings drop the
    ''' tree and read it again. Outside drawing mode and once the view is built, reading this with
    ''' an empty loaded list creates a first tree. When no tree is chosen and exactly one item is
    ''' visible, that item becomes current.
    ''' </summary>
    Public Property CurrentTree As Tree
        Get
            If _unbindTree Then
                Return Nothing
            End If
            If TreesView Is Nothing Then Return Nothing
            If Not initialisingTrees AndAlso Trees IsNot Nothing AndAlso Trees.Count = 0 AndAlso Not ShowDrawingItems Then GetNewTree()

            If _currentTree Is Nothing AndAlso _TreesView.Count = 1 Then
                _currentTree = TryCast(_TreesView.Cast(Of Object).ElementAtOrDefault(0), Tree)
            End If

            Return _currentTree
        End Get
        Set(ByVal value As Tree)
            ' Assigning Nothing does not clear the selection; it only re-notifies so that bindings
            ' which pushed Nothing read the current tree again. Assigning the tree that is already
            ' current does nothing.
            If value Is Nothing And _currentTree IsNot Nothing Then
                OnPropertyChanged("CurrentTree")
            ElseIf value Is _currentTree Then
                Exit Property
            Else
                CurrentTree_Set(value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Switches trees with two notifications. The first goes out with the getter forced to Nothing,
    ''' while tree surveys that still need data are cloned from the tree's previous survey. The
    ''' second goes out with the real tree once loading is done, and the new tree ends up as the
    ''' only selected one.
    ''' </summary>
    Private Sub CurrentTree_Set(ByVal value As Tree)
        CloseAndSetTree(value, False)
        If _currentTree IsNot Nothing Then _currentTree.IsLoading = True
        _unbindTree = True
        OnPropertyChanged("CurrentTree")
        If _currentTree IsNot Nothing Then
            For Each treeSurveyItem As TreeSurvey In _currentTree.TreeSurveys
                If treeSurveyItem.NeedsLoading Then
                    Dim previousSurvey As TreeSurvey = _currentTree.PreviousSurvey
                    If previousSurvey IsNot Nothing Then
                        _currentTree.isCloning = True
                        ' isCloning brackets the copy and is reset in Finally, so an exception
                        ' cannot leave the tree marked as cloning. Entries are marked as loaded
                        ' even when there is no previous survey to copy from.
                        Try
                            treeSurveyItem.Clone(previousSurvey, Me)
                        Finally
                            _currentTree.isCloning = False
                        End Try
                    End If
                    treeSurveyItem.NeedsLoading = False
                End If
            Next

        End If
        _unbindTree = False

        ' Makes sure the view's current item matches when CloseAndSetTree has left it unset.
        If TreesView.CurrentItem Is Nothing AndAlso value IsNot Nothing Then
            TreesView.MoveCurrentTo(value)
        End If
        OnPropertyChanged("CurrentTree")

        If _currentTree IsNot Nothing Then
            _currentTree.IsLoading = False
            _currentTree.IsSelected = True
            For Each treeItem As Tree In Trees
                If treeItem Is Nothing Then Continue For
                If treeItem IsNot CurrentTree Then
                    treeItem.IsSelected = False
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Leaves the current tree before moving to value. A dirty tree is saved. An incomplete tree in
    ''' edit mode needs a Yes, with wording that depends on closeSurvey, unless the survey is
    ''' read-only or IgnoreErrors is set. Returns False only when the user answers No, and True when
    ''' value is already current or nothing was current.
    ''' </summary>
    Public Function CloseAndSetTree(ByVal value As Tree, ByVal closeSurvey As Boolean) As Boolean
        If CurrentTree Is value Then Return True
        If CurrentTree IsNot Nothing AndAlso CurrentTree.IsDirty Then
            CurrentTree.SaveTree()
        End If
        If CurrentTree Is Nothing Then
            If TreesView IsNot Nothing Then TreesView.MoveCurrentTo(value)
            Return True
        End If
        Dim previousTree As Tree = CurrentTree
        If Not IsReadOnly AndAlso previousTree IsNot Nothing AndAlso previousTree IsNot value AndAlso previousTree.HasErrors AndAlso Not previousTree.IgnoreErrors AndAlso previousTree.IsEditMode Then
            If closeSurvey Then
                If EH.MsgBox("The current tree Is Not complete - do you want to open a different survey?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Return False
            Else
                If EH.MsgBox("The current tree Is Not complete - do you want to open a different tree?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Return False
            End If
        End If
        If previousTree IsNot Nothing Then previousTree.IgnoreErrors = False
        ' The previous tree leaves edit mode only once the survey has a real type, meaning a
        ' non-zero ID or a key.
        If Not IsReadOnly AndAlso previousTree IsNot Nothing AndAlso Not previousTree.IsDeleted Then
            If SurveyType IsNot Nothing AndAlso (SurveyType.ID > 0 Or SurveyType.Key > "") Then
                previousTree.IsNew = False
                previousTree.IsEditMode = False
            End If
        End If
        If previousTree IsNot Nothing Then previousTree.IsSelected = False
        ' A failed move is retried once through CommonBackgroundWorker.Dispatcher; a second
        ' failure reaches the caller.
        If TreesView IsNot Nothing Then
            Try
                TreesView.MoveCurrentTo(value)

            Catch ex As Exception
                CommonBackgroundWorker.Dispatcher.Invoke(Sub() TreesView.MoveCurrentTo(value))
            End Try
        End If
        Return True
    End Function

    Public Property ForceSave As Boolean
    Private _unbindTree As Boolean

    ''' <summary>
    ''' Prefers the initials of the matching user in the static user list, so current reference data
    ''' wins over the copy held by Surveyor; falls back to the Surveyor's own initials.
    ''' </summary>
    Public ReadOnly Property SurveyorInitials As String
        Get

            If Surveyor Is Nothing Then Return ""
            For Each staticUser As User In aEStatic.ArbStaticData.Users
                If staticUser.ID = Surveyor.ID Then Return staticUser.UserInitials

            Next
            Return Surveyor.UserInitials

        End Get
    End Property

    ''' <summary>
    ''' Holds serialised answers as key=value pairs joined by /. A change discards the built
    ''' RiskAssessment collection, so it is rebuilt from the new text on the next read.
    ''' </summary>
    Public Property HandS As String
        Get
            Return _HandS
        End Get
        Set(ByVal value As String)
            If _HandS = value Then Exit Property
            _HandS = value
            OnPropertyChanged("HandS")
            Me.RiskAssessment = Nothing
        End Set
    End Property

    Private _HandS As String

    ''' <summary>
    ''' Built lazily with one entry per static question, in list order; each TB question is owned by
    ''' the entry just before it. Each part of HandS is then matched to the first entry whose key
    ''' equals the part's key with that entry's prefix removed.
    ''' </summary>
    Public Property RiskAssessment As RiskAssessment.Collection
        Get
            If _riskAssessment Is Nothing Then
                _riskAssessment = New RiskAssessment.Collection
                Dim ownerAssessment As RiskAssessment = Nothing
                For Each question As RiskAssessmentQuestion In aEStatic.ArbStaticData.RiskAssessmentQuestions
                    Dim assessment As New RiskAssessment(question, _riskAssessment)
                    If assessment.IsTB Then assessment.OwnerAssessment = ownerAssessment
                    _riskAssessment.Add(assessment)
                    ownerAssessment = assessment
                Next
                If HandS > "" Then
                    For Each hsAnswer As String In HandS.Split("/"c)
                        ' Appending = guarantees IndexOf succeeds, so a part without = uses the
                        ' whole part as its key. Its value is then the whole part as well, because
                        ' IndexOf returns -1 and Substring(0) follows. Q3=abc gives key Q3 and
                        ' value abc.
                        Dim answerKey As String = hsAnswer.Substring(0, (hsAnswer & "=").IndexOf("="))
                        Dim answerValue As String = hsAnswer.Substring(hsAnswer.IndexOf("=") + 1)
                        For Each assessment As RiskAssessment In _riskAssessment
                            If assessment.HandS.Key = answerKey.Replace(assessment.HandS.Prefix, "") Then
                                ' HA questions read 0, 1 or anything else as False, True or unset.
                                ' YN and typeless questions are True only for 1. Other types keep
                                ' the raw text as Value.
                                Select Case assessment.HandS.QuestionType.QuestionType.ToUpper
                                    Case "HA"
                                        Select Case answerValue
                                            Case "0"
                                                assessment.IsChecked = False
                                            Case "1"
                                                assessment.IsChecked = True
                                            Case Else
                                                assessment.IsChecked = Nothing
                                        End Select
                                    Case "YN", ""
                                        assessment.IsChecked = answerValue = "1"
                                    Case Else
                                        assessment.Value = answerValue
                                End Select
                                Exit For
                            End If
                        Next
                    Next
                End If

            End If
            Return _riskAssessment
        End Get
        Private Set(ByVal value As RiskAssessment.Collection)
            _riskAssessment = value
            OnPropertyChanged("RiskAssessment")

        End Set
    End Property
    Private _riskAssessment As RiskAssessment.Collection
    ''' <summary>
    ''' True only for an undated survey that has, or may have, trees: loaded trees, trees still to
    ''' load, or a non-zero count from the file summary.
    ''' </summary>
    Public ReadOnly Property ShowRiskAssessmentSkipped As Boolean
        Get
            If SurveyDate.HasValue AndAlso SurveyDate > Date.MinValue Then Return False
            If Trees Is Nothing And NoOfTrees = 0 Then Return False
            If Trees IsNot Nothing AndAlso Not HasTreesToLoad AndAlso Trees.Count = 0 Then Return False
            Return True
        End Get
    End Property
    Public Property TodayCommand As New RelayCommand(AddressOf SetToday)
    Private Sub SetToday()
        SurveyDate = Today
    End Sub
    Public Property RiskAssessmentSkippedCommand As New RelayCommand(AddressOf RiskAssessmentSkipped)
    ''' <summary>
    ''' Lets the user open the survey without the assessment, in read-only mode; a completed
    ''' assessment later clears IsReadOnly.
    ''' </summary>
    Public Sub RiskAssessmentSkipped()
        If EH.MsgBox("Do you want to skip the risk assessment And open this survey in read-only mode?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Sub
        Me.IsReadOnly = True
    End Sub
    Public Property RiskAssessmentCompleteCommand As New RelayCommand(AddressOf RiskAssessmentComplete)
    ''' <summary>
    ''' Validates every entry, builds the HandS text, and refuses to store it if any entry is
    ''' incomplete. The ValidationException is caught here and passed to EH.Log, so callers only see
    ''' False. On success the survey is saved and made editable.
    ''' </summary>
    Public Function RiskAssessmentComplete() As Boolean
        Try
            Dim notCompleted As Boolean
            Dim s As New StringBuilder
            For Each assessment As RiskAssessment In Me.RiskAssessment
                assessment.ValidateData()
                ' H1 entries add nothing. Every other question adds its Save text in list
                ' order, separated by "/" as the RiskAssessment getter splits them, and that
                ' becomes HandS.
                If Not assessment.IsH1 AndAlso s.Length > 0 Then s.Append("/")
                If assessment.IsH1 Then
                ElseIf Not assessment.IsHA Then
                    s.Append(assessment.Save)

                ElseIf Not assessment.IsYN Then
                    s.Append(assessment.Save)

                ElseIf assessment.IsChecked = True Then
                    s.Append(assessment.Save)

                ElseIf assessment.IsChecked = False Then
                    s.Append(assessment.Save)

                Else
                    s.Append(assessment.Save)
                End If
                If Not assessment.IsComplete Then notCompleted = True
            Next
            If notCompleted Then _
               Throw New ValidationException("You must complete all the assessment questions")
            ' Storing HandS also drops the cached collection, so the next read parses exactly this
            ' string.
            HandS = s.ToString
            XmlDataFile.SaveSurveyToFile(Me, False)
            IsReadOnly = False
            Return True
        Catch ex As Exception
            EH.Log(ex)
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Runs LoadSurveyDataNow first if the date or surveyor is missing. It then asks the
    ''' IDataErrorInfo indexer about every public property of the survey and of its Site. Any
    ''' message, a user who has not yet seen the input screen, or any exception means the survey is
    ''' incomplete.
    ''' </summary>
    Public ReadOnly Property IsComplete As Boolean
        Get
            Try
                If Not SurveyDate.HasValue Then LoadSurveyDataNow()
                If Surveyor Is Nothing Then LoadSurveyDataNow()
                If Surveyor Is Nothing Then Return False
                For Each info As PropertyInfo In Me.GetType.GetProperties
                    If Not String.IsNullOrEmpty(Me(info.Name)) Then Return False
                Next
                For Each info As PropertyInfo In Me.Site.GetType.GetProperties
                    If Not String.IsNullOrEmpty(Me.Site(info.Name)) Then Return False
                Next
                If HasUserSeenInput = False Then Return False
                Return True
            Catch
                Return False
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Performs the same checks as IsComplete but throws the first message as a
    ''' ValidationException; a read-only survey is never checked.
    ''' </summary>
    Public Sub ValidateSurveyInput()
        If IsReadOnly Then Exit Sub
        Dim s As String
        For Each info As PropertyInfo In Me.GetType.GetProperties
            s = Me(info.Name)
            If s > "" Then
                Throw New ValidationException(s)
            End If
        Next
        For Each info As PropertyInfo In GetType(Site).GetProperties
            s = Me.Site(info.Name)
            If s > "" Then
                Throw New ValidationException(s)
            End If
        Next
    End Sub
    Public Enum CheckState
        Checked
        Unchecked
        Indeterminate
    End Enum
    Public Property PhotosTaken As CheckState
        Get
            Return _PhotosTaken
        End Get
        Set(ByVal value As CheckState)
            _PhotosTaken = value
            OnPropertyChanged("PhotosTaken")
        End Set
    End Property
    Public Property SiteAgentInformed As CheckState
        Get
            Return _SiteAgentInformed
        End Get
        Set(ByVal value As CheckState)
            _SiteAgentInformed = value
            OnPropertyChanged("SiteAgentInformed")
        End Set
    End Property
    Public Property OperativesInformed As CheckState
        Get
            Return _OperativesInformed
        End Get
        Set(ByVal value As CheckState)
            _OperativesInformed = value
            OnPropertyChanged("OperativesInformed")
        End Set
    End Property
    Public Property ActionsHalted As CheckState
        Get
            Return _ActionsHalted
        End Get
        Set(ByVal value As CheckState)
            _ActionsHalted = value
            OnPropertyChanged("ActionsHalted")
        End Set
    End Property
    Private _PhotosTaken As CheckState
    Private _SiteAgentInformed As CheckState
    Private _OperativesInformed As CheckState
    Private _ActionsHalted As CheckState
    Public Property NextVisit As Date
        Get
            Return _NextVisit
        End Get
        Set(ByVal value As Date)
            _NextVisit = value
            OnPropertyChanged("NextVisit")
        End Set
    End Property
    ''' <summary>
    ''' Evaluated when the object is created, so the default is a week after that day.
    ''' </summary>
    Private _NextVisit As Date = Today.AddDays(7)

    Public ReadOnly Property SurveyTypeSummary As String
        Get
            If SurveyType Is Nothing Then Return ""
            Return SurveyType.Description
        End Get
    End Property

    ''' <summary>
    ''' Creates the folder and its Photos subfolder as needed. The folder is named after the survey
    ''' file name, extension included, under the shared survey folder; job.xml gives the survey
    ''' folder plus job.xml\Photos\.
    ''' </summary>
    Public Function SurveyFolderPhotos() As String
        If FileName = "" Then Return ""
        Dim folderName As String = XmlDataFile.SurveyFolder & FileName & "\"
        If Not IO.Directory.Exists(folderName) Then IO.Directory.CreateDirectory(folderName)
        folderName &= "Photos\"
        If Not IO.Directory.Exists(folderName) Then IO.Directory.CreateDirectory(folderName)
        Return folderName
    End Function

    Public Property IsReSurvey As Boolean
        Get
            Return _isReSurvey
        End Get
        Set(ByVal value As Boolean)
            _isReSurvey = value
            OnPropertyChanged("IsReSurvey")
        End Set
    End Property
    Private _isReSurvey As Boolean
    ''' <summary>
    ''' Shared across all surveys: SuspendSaving saves CurrentSurvey, and IsRebindingSurvey makes
    ''' the SiteInput and SiteName setters ignore writes.
    ''' </summary>
    Public Shared Property CurrentSurvey As Survey
    Public Shared Property IsRebindingSurvey As Boolean
    ''' <summary>
    ''' A re-survey is offered once the survey is Old or TooOld.
    ''' </summary>
    Public ReadOnly Property CanReSurvey As Boolean
        Get
            Select Case SurveyAgeStatus
                Case AgeStatuses.TooOld
                    Return True
                Case AgeStatuses.Old
                    Return True
                Case AgeStatuses.Existing
                    Return False
            End Select
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The survey also counts as a re-inspection when its site holds more than one survey or any
    ''' loaded tree has more than one tree survey.
    ''' </summary>
    Public ReadOnly Property IsReinspection As Boolean
        Get
            If SurveyAgeStatus = AgeStatuses.TooOld Then Return True
            If SurveyAgeStatus = AgeStatuses.Old Then Return True
            If Me.Site.Surveys.Count > 1 Then Return True
            If Trees IsNot Nothing Then
                For Each surveyTree As Tree In Trees
                    If surveyTree.TreeSurveys.Count > 1 Then Return True
                Next
            End If
            Return False
        End Get
    End Property
    Public ReadOnly Property ShowSurveyFilters As Boolean
        Get
            If IsReinspection Then Return True
            If Field.AllKeys.Item(FieldKeys.ReInspectionDate).IsVisible Then Return True
            If Field.AllKeys.Item(FieldKeys.WorkPriority).IsVisible Then Return True
            Return False
        End Get
    End Property
    Public ReadOnly Property ShowSurveyFilterInspections As Boolean
        Get
            Return InspectionsTotal.HasValue AndAlso InspectionsTotal.Value > 0
        End Get
    End Property
    Public ReadOnly Property ShowSurveyFilterWorks As Boolean
        Get
            Return WorksTotal.HasValue AndAlso WorksTotal.Value > 0
        End Get
    End Property
    Public ReadOnly Property StaleDays As Integer
        Get
            Return arbDBStatic.Settings.ReSurveyForce
        End Get
    End Property
    ''' <summary>
    ''' Editing is refused only for TooOld; IsNew and every other state allow it.
    ''' </summary>
    Public ReadOnly Property CanSurvey As Boolean
        Get
            Select Case SurveyAgeStatus
                Case AgeStatuses.TooOld
                    Return False
                Case AgeStatuses.Old
                    Return True
                Case AgeStatuses.Existing
                    Return True
            End Select
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Opening is refused only for a survey dated today.
    ''' </summary>
    Public ReadOnly Property CanOpen As Boolean
        Get
            Select Case SurveyAgeStatus
                Case AgeStatuses.TooOld
                    Return True
                Case AgeStatuses.Old
                    Return True
                Case AgeStatuses.Existing
                    Return True
                Case AgeStatuses.IsNew
                    Return False
            End Select
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Thresholds are counted in days back from today. With ReSurveyForce 365 and ReSurveySuggest
    ''' 180, a survey 200 days old is Old and one 400 days old is TooOld. A force of 0 makes
    ''' anything before today TooOld. With no date, every comparison yields Nothing, which If treats
    ''' as False, so the result is Existing.
    ''' </summary>
    Private ReadOnly Property SurveyAgeStatus As AgeStatuses
        Get
            If SurveyDate = Today Then Return AgeStatuses.IsNew
            If arbDBStatic.Settings.ReSurveyForce = 0 AndAlso SurveyDate < Today Then Return AgeStatuses.TooOld
            If SurveyDate < Today.AddDays(-arbDBStatic.Settings.ReSurveyForce) Then Return AgeStatuses.TooOld
            If SurveyDate < Today.AddDays(-arbDBStatic.Settings.ReSurveySuggest) Then Return AgeStatuses.Old
            Return AgeStatuses.Existing
        End Get
    End Property
    ''' <summary>
    ''' Asks the user, using the same thresholds as SurveyAgeStatus. Declining a forced re-survey
    ''' returns this survey read-only, declining a suggested one returns it editable, and a recent
    ''' survey is returned as it is. Agreeing returns GetReSurvey's copy.
    ''' </summary>
    Public Function ReSurvey() As Survey
        If arbDBStatic.Settings.ReSurveyForce = 0 AndAlso SurveyDate < Today Then
            If EH.MsgBox("Is this a new survey of the existing site?" & vbNewLine & "Select no to open a read-only copy of the survey", MessageBoxButton.YesNo, MessageBoxImage.Question, "Re-inspection Survey?") = MessageBoxResult.No Then
                IsReadOnly = True
                Return Me
            End If
        ElseIf SurveyDate < Today.AddDays(-arbDBStatic.Settings.ReSurveyForce) Then
            If EH.MsgBox("This survey is more than " & arbDBStatic.Settings.ReSurveyForce & " days old." & vbNewLine & "Do you want to start a new survey of the existing site?" & vbNewLine & "Select no to open a read-only copy of the survey", MessageBoxButton.YesNo, MessageBoxImage.Question, "Re-inspection Survey?") = MessageBoxResult.No Then
                IsReadOnly = True
                Return Me
            End If
        ElseIf SurveyDate < Today.AddDays(-arbDBStatic.Settings.ReSurveySuggest) Then
            If EH.MsgBox("This survey is more than " & arbDBStatic.Settings.ReSurveySuggest & " days old." & vbNewLine & "Do you want to start a new survey of the existing site?" & vbNewLine & "Select no to open the survey for editing", MessageBoxButton.YesNo, MessageBoxImage.Question, "Re-inspection Survey?") = MessageBoxResult.No Then Return Me
        Else
            Return Me
        End If
        Return GetReSurvey()
    End Function
    ''' <summary>
    ''' Builds the copy at most once and returns the cached one on later calls. The copy shares the
    ''' file, document, job, type and map, and gets the current user, today's date and a new GUID.
    ''' Both surveys end up in this survey's Site.Surveys, which IsReinspection and
    ''' CanCompleteReSurvey count.
    ''' </summary>
    Public Function GetReSurvey() As Survey
        If Not Me.Site.Surveys.Contains(Me) Then Me.Site.Surveys.Add(Me)
        If SurveyGUID = Guid.Empty Then SurveyGUID = Guid.NewGuid

        If _reSurvey IsNot Nothing Then Return _reSurvey
        Dim copy As New Survey(True)
        ' The backing field is set directly so that the SurveyFile setter does not start a file
        ' load for the copy.
        copy._SurveyFile = SurveyFile
        copy.Surveyor = DataManager.CurrentUser
        ' The copy takes its baseline from the same document object, so its IsDirty compares
        ' against this document's current text.
        copy.xmlDoc = xmlDoc
        copy.JobNo = JobNo
        copy.SurveyDate = Today
        copy.SiteInput = Me.Site
        copy.HasTreesToLoad = HasTreesToLoad
        copy.SurveyType = SurveyType
        copy.MapFileName = MapFileName
        LoadSurveyDataNow()
        If SurveyGUID = Guid.Empty Then
            SurveyGUID = SurveyGUID
        End If
        copy.SurveyGUID = Guid.NewGuid()
        ' Tree surveys without a GUID are stamped with this survey's GUID, which keeps them tied
        ' to the original survey rather than to the copy's new GUID.
        For Each surveyTree As Tree In Trees
            For Each treeSurveyItem As TreeSurvey In surveyTree.TreeSurveys
                If treeSurveyItem.SurveyGUID = Guid.Empty Then
                    treeSurveyItem.SurveyGUID = SurveyGUID
                End If
            Next
        Next
        ' Loaded trees are shared as the same collection, so both surveys edit one set; otherwise
        ' the copy keeps the HasTreesToLoad value it was given earlier.
        If _trees IsNot Nothing Then
            copy.Trees = Trees
            copy.HasTreesToLoad = False
        End If
        If Not Me.Site.Surveys.Contains(copy) Then Me.Site.Surveys.Add(copy)

        _reSurvey = copy
        Return copy
    End Function

    Private _reSurvey As Survey

    ''' <summary>
    ''' Reading this can start a background load, but only when nothing is loaded, there is
    ''' something to load, the survey is open or is a conflicted copy, and the loader is idle. The
    ''' current value, possibly Nothing, is returned straight away, and the completion later assigns
    ''' the setter.
    ''' </summary>
    Public Property Trees As Tree.Collection
        Get
            If _trees Is Nothing AndAlso HasTreesToLoad AndAlso (IsOpen Or IsConflictedCopy) AndAlso (ibwLoadSurveyData Is Nothing OrElse Not ibwLoadSurveyData.IsBusy) Then
                IsLoadingTrees = True
                OnPropertyChanged("IsLoadingTrees")
                ' AddressOf binds the parameterless LoadSurveyData as the work and the overload
                ' that takes an exception as the completion.
                If ibwLoadSurveyData Is Nothing Then ibwLoadSurveyData = New InstantBackgroundWorker("ibwLoadSurveyData", AddressOf LoadSurveyData, AddressOf LoadSurveyData)
                ibwLoadSurveyData.Start()
            End If
            Return _trees
        End Get
        Set(ByVal value As Tree.Collection)
            ' initialisingTrees stops the CurrentTree getter from creating a tree while the view
            ' is rebuilt. Afterwards the trees are prepared for this survey, the error summary is
            ' refreshed as if HasErrors had changed, the current tree is synced from the view, and
            ' dependent properties are notified.
            initialisingTrees = True
            Try
                _trees = value
                InitialiseTreesView()
            Finally
                initialisingTrees = False
            End Try
            If Trees IsNot Nothing Then
                Try
                    Trees.PrepareSurvey(Me)
                Finally
                    preparingTrees = False
                End Try
                Tree_Changed(Nothing, New PropertyChangedEventArgs("HasErrors"))
            End If
            If _TreesView IsNot Nothing Then CurrentTreeChanged(Nothing, Nothing)
            OnPropertyChanged("Trees")

            OnPropertyChanged("TreesView")
            OnPropertyChanged("CurrentTree")
            OnPropertyChanged("CanRenumber")
            OnPropertyChanged("CanCompleteReSurvey")
            OnPropertyChanged("SynchronisedTooltip")
        End Set
    End Property
    Private initialisingTrees As Boolean
    Private WithEvents _trees As Tree.Collection
    Private preparingTrees As Boolean

    Public LastFullSave As Date
    Public LastBackUpSave As Date
    ''' <summary>
    ''' Uses today when the survey has no date, and returns Nothing when there is no site risk
    ''' rating.
    ''' </summary>
    Public ReadOnly Property DefaultReInspectionDate As DateTime?
        Get
            Dim referenceDate As Date? = SurveyDate
            If referenceDate Is Nothing Then referenceDate = Today
            If Site IsNot Nothing AndAlso Site.RiskRating IsNot Nothing Then
                Return Site.RiskRating.NextInspection(referenceDate, Nothing)
            End If
            Return Nothing
        End Get
    End Property

    Private WithEvents _TreesView As ListCollectionView
    Public ReadOnly Property TreesView As ListCollectionView
        Get
            Return _TreesView
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds the view from scratch. Cross-thread access is allowed under IQItem.Lock, and each
    ''' existing tree is subscribed here; later trees are subscribed in _trees_Changed. The default
    ''' view is sorted by SortKey and filtered, and a current tree is chosen, creating one if the
    ''' list is empty.
    ''' </summary>
    Private Sub InitialiseTreesView()
        _TreesView = Nothing
        If _trees Is Nothing Then
            Exit Sub
        End If
        BindingOperations.EnableCollectionSynchronization(_trees, IQItem.Lock)
        For Each treeItem As Tree In _trees
            AddHandler treeItem.PropertyChanged, AddressOf Tree_Changed
        Next
        ' GetDefaultView returns the same shared view for a collection, and TreesSorted later
        ' reuses it with this sort and filter.
        _TreesView = CType(CollectionViewSource.GetDefaultView(_trees), ListCollectionView)
        _TreesView.SortDescriptions.Add(New SortDescription("SortKey", ListSortDirection.Ascending))
        ' Drawing mode shows only non-tree items. Otherwise non-tree items are hidden and the two
        ' toggles narrow the trees. With both set, trees with an inspection due or works
        ' outstanding are kept; with one set, trees matching that one are kept; with neither set,
        ' all trees are kept.
        _TreesView.Filter = Function(candidate As Object)
                                If candidate Is Nothing Then Return False
                                Dim filterTree As Tree = CType(candidate, Tree)
                                If ShowDrawingItems Then Return filterTree.IsNonTree
                                If Not ShowDrawingItems AndAlso filterTree.IsNonTree Then Return False
                                If ShowInspectionsDue AndAlso ShowWorks Then
                                    If Not filterTree.IsInspectionDue AndAlso Not filterTree.WorksOutstanding Then Return False
                                ElseIf ShowInspectionsDue Then
                                    If Not filterTree.IsInspectionDue Then Return False
                                ElseIf ShowWorks Then
                                    If Not filterTree.WorksOutstanding Then Return False
                                End If
                                Return True
                            End Function
        ' Prefers the last tree remembered by CurrentTreeChanged, then the first visible item.
        If _trees.Count = 0 Then GetNewTree()
        If _TreesView.CurrentItem Is Nothing AndAlso _lastTree IsNot Nothing Then _TreesView.MoveCurrentTo(_lastTree)
        If _TreesView.CurrentItem Is Nothing AndAlso _TreesView.Count > 0 Then _TreesView.MoveCurrentToFirst()
        If _TreesView.CurrentItem Is Nothing Then _TreesView.MoveCurrentToFirst()
        NoOfTrees = _trees.Count

        ' Holding the settings object in a WithEvents field is what connects Settings_Changed.
        Local_Settings = arbDBStatic.Settings

    End Sub
    Private WithEvents Local_Settings As aESettings
    Private Sub Settings_Changed(ByVal sender As Object, e As PropertyChangedEventArgs) Handles Local_Settings.PropertyChanged
        If e.PropertyName = "SortTreesByType" Then PostFilterRefresh(False)
    End Sub
    ''' <summary>
    ''' Changing either filter re-applies the filter and moves to the first visible tree.
    ''' </summary>
    Public Property ShowInspectionsDue As Boolean
        Get
            Return _ShowInspectionsDue
        End Get
        Set(ByVal value As Boolean)
            _ShowInspectionsDue = value
            OnPropertyChanged("ShowInspectionsDue")
            PostFilterRefresh(False)
        End Set
    End Property
    Private _ShowInspectionsDue As Boolean
    Public Property ShowWorks As Boolean
        Get
            Return _ShowWorks
        End Get
        Set(ByVal value As Boolean)
            _ShowWorks = value
            OnPropertyChanged("ShowWorks")
            PostFilterRefresh(False)
        End Set
    End Property
    Private _ShowWorks As Boolean
    Public ReadOnly Property RefreshFiltersCommand As New RelayCommand(Sub() PostFilterRefresh(False))

    Private _ShowDrawingItems As Boolean = False
    ''' <summary>
    ''' Switching between trees and other objects needs a Yes. The refresh may create a new item so
    ''' that the newly shown list is not empty.
    ''' </summary>
    Public Property ShowDrawingItems As Boolean
        Get
            Return _ShowDrawingItems
        End Get
        Set(ByVal value As Boolean)
            If _ShowDrawingItems = value Then Exit Property
            If value Then
                If EH.MsgBox("Do you want to switch views from trees to other objects?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Property
            Else
                If EH.MsgBox("Do you want to switch views from other objects to trees?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Property
            End If
            _ShowDrawingItems = value
            OnPropertyChanged("ShowDrawingItems")
            PostFilterRefresh(True)
        End Set
    End Property

    ''' <summary>
    ''' Re-applies the filter and creates an item when autoCreate is set and nothing is visible. It
    ''' then moves to the first visible item and makes it current through CloseAndSetTree, so that
    ''' method's save and incomplete-tree checks still run.
    ''' </summary>
    Private Sub PostFilterRefresh(ByVal autoCreate As Boolean)
        If TreesView Is Nothing Then Exit Sub
        TreesView.Refresh()
        If TreesView.CurrentItem Is Nothing AndAlso autoCreate Then GetNewTree() : TreesView.Refresh()
        TreesView.MoveCurrentToFirst()
        CloseAndSetTree(TryCast(TreesView.CurrentItem, Tree), False)
        OnPropertyChanged("ShowSurveyFilterInspections")
        OnPropertyChanged("ShowSurveyFilterWorks")
        OnPropertyChanged("ShowSurveyFilters")
    End Sub

    ''' <summary>
    ''' Counts from the loaded trees; until they load, the last assigned estimate is returned
    ''' instead. Assigning has no visible effect once trees are loaded.
    ''' </summary>
    Public Property InspectionsTotal As Integer?
        Get
            If Trees Is Nothing Then Return _estimateInspectionsTotal
            Dim inspectionTotal As Integer
            For Each treeItem As Tree In Trees
                If treeItem.IsInspectionDue Then
                    inspectionTotal += 1
                End If
            Next
            Return inspectionTotal
        End Get
        Set(ByVal value As Integer?)
            _estimateInspectionsTotal = value
            OnPropertyChanged("InspectionsTotal")
        End Set
    End Property

    Private _estimateInspectionsTotal As Integer?
    ''' <summary>
    ''' Shown in the form 3 of 12; empty when there is no value or no trees.
    ''' </summary>
    Public ReadOnly Property ShowInspectionsTotal As String
        Get
            If Not InspectionsTotal.HasValue OrElse NoOfTrees = 0 Then Return ""
            Return InspectionsTotal.ToString & " of " & NoOfTrees.ToString
        End Get
    End Property
    Public Property WorksTotal As Integer?
        Get
            If Trees Is Nothing Then Return _estimateWorksTotal
            Dim worksCount As Integer
            For Each treeItem As Tree In Trees
                If treeItem.WorksOutstanding Then
                    worksCount += 1
                End If
            Next
            Return worksCount
        End Get
        Set(ByVal value As Integer?)
            _estimateWorksTotal = value
            OnPropertyChanged("WorksTotal")
        End Set
    End Property
    Private _estimateWorksTotal As Integer?
    Public ReadOnly Property ShowWorksTotal As String
        Get
            If Not WorksTotal.HasValue OrElse NoOfTrees = 0 Then Return ""
            Return WorksTotal.ToString & " of " & NoOfTrees.ToString
        End Get
    End Property
    ''' <summary>
    ''' Moves the current-tree subscription: the handler is removed from the old current tree here
    ''' and attached to the new one in CurrentTreeChanged, so it follows the current tree.
    ''' </summary>
    Private Sub CurrentTreeChanging(ByVal sender As Object, e As CurrentChangingEventArgs) Handles _TreesView.CurrentChanging
        If _TreesView.CurrentItem IsNot Nothing Then
            RemoveHandler DirectCast(_TreesView.CurrentItem, Tree).PropertyChanged, AddressOf _currentTree_PropertyChanged
        End If
    End Sub
    ''' <summary>
    ''' When the view has no tree as current and the current tree is still loading, that tree stays
    ''' current; otherwise the old tree is remembered as _lastTree for the next rebuild.
    ''' TreeComment.Disengage is held True during the notification and reset in Finally.
    ''' </summary>
    Private Sub CurrentTreeChanged(ByVal sender As Object, e As EventArgs) Handles _TreesView.CurrentChanged
        If _TreesView.CurrentItem IsNot Nothing Then
            AddHandler DirectCast(_TreesView.CurrentItem, Tree).PropertyChanged, AddressOf _currentTree_PropertyChanged
        End If
        If Not TypeOf _TreesView.CurrentItem Is Tree AndAlso _currentTree IsNot Nothing AndAlso _currentTree.IsLoading Then Exit Sub
        If Not TypeOf _TreesView.CurrentItem Is Tree AndAlso _currentTree IsNot Nothing Then
            _lastTree = _currentTree
        End If
        Try
            TreeComment.Disengage = True
            _currentTree = TryCast(_TreesView.CurrentItem, Tree)
            OnPropertyChanged("CurrentTree")
        Finally
            TreeComment.Disengage = False
        End Try
    End Sub
    ''' <summary>
    ''' Ignores a tree that is already in the list. If adding throws, the add is retried through
    ''' CommonBackgroundWorker.Dispatcher.
    ''' </summary>
    Public Sub TreesAdd(newTree As Tree)
        Try
            If Not Trees.Contains(newTree) Then TreesAddSafe(newTree)
        Catch ex As Exception
            CommonBackgroundWorker.Dispatcher.Invoke(Sub() TreesAddSafe(newTree))
        End Try
    End Sub
    ''' <summary>
    ''' Adds the tree and then prepares it for this survey.
    ''' </summary>
    Private Sub TreesAddSafe(ByVal newTree As Tree)
        Trees.Add(newTree)
        Trees.PrepareSurvey(Me, newTree)
    End Sub
    ''' <summary>
    ''' WithEvents handler that keeps Tree_Changed attached to exactly the trees in the list and
    ''' refreshes the count and the totals.
    ''' </summary>
    Private Sub _trees_Changed(ByVal sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _trees.CollectionChanged
        If e.OldItems IsNot Nothing Then
            For Each oldTree As Tree In e.OldItems
                RemoveHandler oldTree.PropertyChanged, AddressOf Tree_Changed
            Next
        End If
        If e.NewItems IsNot Nothing Then
            For Each addedTree As Tree In e.NewItems
                AddHandler addedTree.PropertyChanged, AddressOf Tree_Changed
            Next
        End If
        NoOfTrees = Trees.Count
        OnPropertyChanged("ShowInspectionsTotal")
        OnPropertyChanged("ShowWorksTotal")
    End Sub

    Public Event Show As ShowEventHandler
    ''' <summary>
    ''' Ignored while preparingTrees is set. HasErrors changes go through a lazily created timed
    ''' worker, which then raises TreeErrors and HasErrors. A new sub-type on the current tree with
    ''' no locations yet raises Show asking for plotting. Inspection and works changes refresh their
    ''' totals.
    ''' </summary>
    Private Sub Tree_Changed(ByVal sender As Object, e As PropertyChangedEventArgs)
        If preparingTrees Then Exit Sub
        If e.PropertyName = "HasErrors" Then
            If tbwHasErrors Is Nothing Then
                tbwHasErrors = New TimedBackgroundWorker("tbwHasErrors", Nothing, AddressOf OnHasErrors)
            End If
            tbwHasErrors.TriggerWork()
        ElseIf e.PropertyName = "TreeSubType" Then
            If CurrentTree.TreeSubType IsNot Nothing AndAlso CurrentTree.Locations.Count = 0 Then
                RaiseEvent Show(Me, New ShowEventArgs With {.ShowOption = ShowOptions.Plotting})
            End If
        ElseIf e.PropertyName = "IsInspectionDue" Then
            OnPropertyChanged("ShowInspectionsTotal")
        ElseIf e.PropertyName = "WorksSummary" Then
            OnPropertyChanged("ShowWorksTotal")
        End If
    End Sub
    Public Enum ShowOptions
        Keyboard
        Plotting
    End Enum
    Public Class ShowEventArgs
        Inherits EventArgs
        Public Property ShowOption As ShowOptions
    End Class
    Public Delegate Sub ShowEventHandler(ByVal sender As Object, ByVal e As ShowEventArgs)
    Private tbwHasErrors As TimedBackgroundWorker
    ''' <summary>
    ''' Completion of tbwHasErrors. That worker has no work delegate, and the exception argument is
    ''' not used here.
    ''' </summary>
    Private Sub OnHasErrors(ex As Exception)
        OnPropertyChanged("TreeErrors")
        OnPropertyChanged("HasErrors")
    End Sub

    Public Property TreeErrorCommand As New RelayCommand(AddressOf TreeError)
    ''' <summary>
    ''' Lists up to five incomplete trees with their validation errors and reports the total count.
    ''' </summary>
    Private Sub TreeError()

        If _trees Is Nothing Then Exit Sub
        Dim errorTotal As Integer
        Dim i As Integer = 0
        Dim s, s2 As New StringBuilder
        While i < Trees.Count
            Dim errorTree As Tree = Trees(i)
            If errorTree.HasErrors Then
                errorTotal += 1
                If errorTotal <= 5 Then s.Append(vbNewLine & errorTree.TreeNoSummary & " " & errorTree.ValidationErrors)
                s2.Append(errorTree.LabelTreeNo & ", ")
            End If
            i += 1
        End While
        If errorTotal = 0 Then Exit Sub
        EH.MsgBox(errorTotal & " trees are incomplete" & s.ToString, MessageBoxImage.Information)
    End Sub
    ''' <summary>
    ''' Returns two-line text of the form 3, newline, trees. It is empty when no tree has errors or
    ''' trees are not loaded, and HasErrors relies on that.
    ''' </summary>
    Public ReadOnly Property TreeErrors As String
        Get
            If _trees Is Nothing Then Return ""
            Dim errorTotal As Integer
            Dim i As Integer = 0
            While i < Trees.Count
                Dim errorTree As Tree = Trees(i)
                If errorTree.HasErrors Then
                    errorTotal += 1
                End If
                i += 1
            End While
            If errorTotal = 0 Then Return ""
            Return errorTotal & vbNewLine & "trees"
        End Get
    End Property
    Public ReadOnly Property HasErrors As Boolean
        Get
            Return TreeErrors > ""
        End Get
    End Property
    ''' <summary>
    ''' Opening re-notifies Trees, so a bound reader triggers the background tree load. Closing
    ''' resets HasUserSeenInput, so IsComplete is False until the input screen has been seen again.
    ''' </summary>
    Public Property IsOpen As Boolean
        Get
            Return _isOpen
        End Get
        Set(ByVal value As Boolean)
            _isOpen = value
            OnPropertyChanged("IsOpen")
            If value Then
                OnPropertyChanged("Trees")
                OnPropertyChanged("CanCompleteReSurvey")
                OnPropertyChanged("CanRenumber")
            End If
            If Not value Then HasUserSeenInput = False
        End Set
    End Property
    Private _isOpen As Boolean
    Public Property HasUserSeenInput As Boolean
        Get
            Return _HasUserSeenInput
        End Get
        Private Set(ByVal value As Boolean)
            _HasUserSeenInput = value
        End Set
    End Property
    Private _HasUserSeenInput As Boolean = False
    Private _ImportingSurvey As Boolean
    ''' <summary>
    ''' Clearing it saves the shared CurrentSurvey, passing True as the second argument.
    ''' </summary>
    Public Property SuspendSaving As Boolean
        Get
            Return _SuspendSaving
        End Get
        Set(ByVal value As Boolean)
            _SuspendSaving = value
            OnPropertyChanged("SuspendSaving")
            If Not value Then XmlDataFile.SaveSurveyToFile(CurrentSurvey, True)
        End Set
    End Property
    Private _SuspendSaving As Boolean
    ''' <summary>
    ''' Setting it to True validates the trees straight away, so Trees must already be loaded.
    ''' </summary>
    Public Property SuspendValidation As Boolean
        Get
            Return _SuspendValidation
        End Get
        Set(ByVal value As Boolean)
            _SuspendValidation = value
            OnPropertyChanged("SuspendValidation")
            If value Then Trees.ValidateTrees()
        End Set
    End Property
    Private _SuspendValidation As Boolean

    Public Property IsUnEdited As Boolean = True
    Public Property IsPreparationOutstanding As Boolean = False
    Public Shared Property IsMovingTree As Boolean

    Public ReadOnly Property MoveFirstCommand As New RelayCommand(AddressOf MoveFirst)
    Public ReadOnly Property MovePreviousCommand As New RelayCommand(AddressOf MovePrevious)
    ''' <summary>
    ''' Each of these moves first ends editing of the current tree and gives up if the tree stays in
    ''' edit mode. IsMovingTree is set for the move and cleared afterwards, even after a logged
    ''' error. Moving past either end stops at that end.
    ''' </summary>
    Private Sub MovePrevious()
        Try
            IsMovingTree = True
            If Not CurrentTreeEndEdit() Then Exit Try
            TreesView.MoveCurrentToPrevious()
            If TreesView.IsCurrentBeforeFirst Then TreesView.MoveCurrentToFirst()
            ' The view change has already updated _currentTree, so CloseAndSetTree returns at once
            ' and this call only finishes loading and selecting the tree.
            CurrentTree_Set(CurrentTree)
        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub
    Public ReadOnly Property MoveNextCommand As New RelayCommand(AddressOf MoveNext)
    Public Sub MoveNext()
        Try
            IsMovingTree = True
            If Not CurrentTreeEndEdit() Then Exit Try
            TreesView.MoveCurrentToNext()
            If TreesView.IsCurrentAfterLast Then TreesView.MoveCurrentToLast()
            CurrentTree_Set(CurrentTree)

        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub
    Public ReadOnly Property MoveLastCommand As New RelayCommand(AddressOf MoveLast)
    Public Sub MoveLast()
        Try
            IsMovingTree = True
            If Not CurrentTreeEndEdit() Then Exit Try
            TreesView.MoveCurrentToLast()
            If TreesView.IsCurrentAfterLast Then TreesView.MoveCurrentToLast()
            CurrentTree_Set(CurrentTree)
        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub

    ''' <summary>
    ''' Editing of a new current tree is not ended before moving to the first tree.
    ''' </summary>
    Public Sub MoveFirst()
        Try
            IsMovingTree = True
            If Not CurrentTree.IsNew AndAlso Not CurrentTreeEndEdit() Then Exit Try
            TreesView.MoveCurrentToFirst()
            If TreesView.IsCurrentAfterLast Then TreesView.MoveCurrentToLast()
            CurrentTree_Set(CurrentTree)

        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub
    Public Property MoveCopyCommand As New RelayCommand(AddressOf MoveCopy)
    ''' <summary>
    ''' Copies the current tree with a fresh tree survey for this survey, numbers it when
    ''' auto-numbering or drawing mode applies, and makes it current in edit mode.
    ''' </summary>
    Private Sub MoveCopy()

        Try
            If Not CurrentTreeEndEdit() Then Exit Try
            IsMovingTree = True
            Dim copiedTree As Tree = CurrentTree.Copy
            copiedTree.CurrentTreeSurvey = New TreeSurvey(copiedTree) With {.Survey = Me}
            copiedTree.IsNew = True
            copiedTree.IsEditMode = True
            copiedTree.IsSelected = True
            If arbDBStatic.Settings.AutoNumber Or ShowDrawingItems Then copiedTree.NextTreeNo()
            TreesAdd(copiedTree)
            CurrentTree = copiedTree
            copiedTree.OnScrollToTop()

        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub

    ''' <summary>
    ''' An incomplete current tree needs a Yes. IgnoreErrors is then set so that CloseAndSetTree
    ''' does not ask again before the new tree becomes current.
    ''' </summary>
    Public Sub MoveNew()

        Try
            If Not CurrentTreeEndEdit() Then Exit Try
            IsMovingTree = True
            If Not IsReadOnly AndAlso _currentTree IsNot Nothing AndAlso _currentTree.HasErrors AndAlso _currentTree.IsEditMode Then
                If EH.MsgBox("The current tree Is Not complete - do you want to open a different tree?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                    Exit Try
                Else
                    _currentTree.IgnoreErrors = True
                End If
            End If
            Dim addedTree As Tree = GetNewTree()
            CurrentTree = addedTree
            addedTree.IsEditMode = True
            addedTree.OnScrollToTop()

        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub
    ''' <summary>
    ''' Returns False when the tree is still in edit mode after being told to leave it, and True
    ''' when there is no current tree.
    ''' </summary>
    Private Function CurrentTreeEndEdit() As Boolean
        If CurrentTree IsNot Nothing Then
            CurrentTree.IsEditMode = False
            If CurrentTree.IsEditMode Then Return False
        End If
        Return True
    End Function

    Public Function GetNewTree() As Tree
        Return GetNewTree(True)
    End Function
    ''' <summary>
    ''' Builds a fully wired tree for this survey with a new GUID, in edit mode and selected;
    ''' drawing mode presets tree type 7 from the static list. SuspendAutoNumbering turns numbering
    ''' off for all surveys. With addTree False, the tree is returned without being added.
    ''' </summary>
    Public Function GetNewTree(ByVal addTree As Boolean) As Tree
        Dim newTree As New Tree
        newTree.Initialise()
        newTree.Survey = Me
        newTree.CurrentSurvey = Me
        newTree.CurrentTreeSurvey = New TreeSurvey(newTree) With {.Survey = Me}
        newTree.IsNew = True
        newTree.IsEditMode = True
        newTree.IsSelected = True
        newTree.TreeGUID = Guid.NewGuid

        If ShowDrawingItems Then
            newTree.TreeType = aEStatic.ArbStaticData.TreeTypes.ItemByID(7)
        End If
        If Not Survey.SuspendAutoNumbering AndAlso (arbDBStatic.Settings.AutoNumber Or ShowDrawingItems) Then newTree.NextTreeNo()
        If addTree Then TreesAdd(newTree)
        Return newTree

    End Function
    Public Shared Property SuspendAutoNumbering As Boolean

    Public Property MoveDeleteCommand As New RelayCommand(AddressOf MoveDelete)
    ''' <summary>
    ''' After confirmation, marks, removes and deletes the tree, then saves. The tree now at the
    ''' same index becomes current, or else the last one. Deleting index 2 of 5 selects the former
    ''' index 3; deleting index 4 selects the new last tree, at index 3.
    ''' </summary>
    Public Sub MoveDelete()

        Try
            IsMovingTree = True
            If EH.MsgBox("Delete this tree?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Try
            Dim deletedTree As Tree = CurrentTree
            If deletedTree Is Nothing Then Exit Try
            deletedTree.IsDeleted = True
            Dim index As Integer = Trees.IndexOf(deletedTree)
            Trees.Remove(deletedTree)
            XmlDataFile.Delete(deletedTree)

            XmlDataFile.SaveSurveyToFile(Me, False)
            _currentTree = Nothing

            If index < Trees.Count AndAlso Not index < 0 Then
                CurrentTree = Trees(index)
            ElseIf Trees.Count > 0 Then
                CurrentTree = Trees(Trees.Count - 1)
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
        IsMovingTree = False
    End Sub
    Public ReadOnly Property ReNumberTreesCommand As New RelayCommand(Sub() ReNumberTrees())
    ''' <summary>
    ''' TestRenumberTrees first writes each tree's proposed number. For each type, the highest
    ''' current number is compared with its proposed number; if the current one is higher, the user
    ''' may keep the end number by shifting the start. Trees numbered 3, 7 and 9 propose 1, 2 and 3;
    ''' with the shift the start is 9 - 3 = 6, giving 7, 8 and 9.
    ''' </summary>
    Private Sub ReNumberTrees()
        TestRenumberTrees()
        Dim numberingOffsets As New Dictionary(Of TreeType, RenumberOffsets)
        Dim offset As Boolean
        For Each sortedTree As Tree In TreesSorted
            If Not numberingOffsets.ContainsKey(sortedTree.TreeType) Then
                numberingOffsets.Add(sortedTree.TreeType, New RenumberOffsets)
            End If
            If sortedTree.TreeNo > numberingOffsets(sortedTree.TreeType).CurrentLast Then
                numberingOffsets(sortedTree.TreeType).CurrentLast = CInt(sortedTree.TreeNo)
                numberingOffsets(sortedTree.TreeType).ProposedLast = CInt(sortedTree.SortedTreeNumber)
            End If
        Next

        Dim message As String = ""
        For Each offsetType As TreeType In numberingOffsets.Keys
            If numberingOffsets(offsetType).CurrentLast > numberingOffsets(offsetType).ProposedLast Then
                message &= " " & offsetType.Description & " numbering will finish at " & numberingOffsets(offsetType).CurrentLast.ToString
            End If
        Next

        If Not String.IsNullOrEmpty(message) Then
            ' OkCancel Or AbortRetryIgnore is 1 Or 2, which equals the YesNoCancel style, so the
            ' buttons are Yes, No and Cancel. Cancel stops, No keeps the end numbers, and Yes
            ' starts at one.
            Dim result As MsgBoxResult = MsgBox("Do you want to renumber starting at one (default)?" & vbNewLine &
                                    "If you select no then the " & message & ", creating a gap at the beginning?",
                                    MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore, "Survey Re-numbering")
            If result = MsgBoxResult.Cancel Then Exit Sub
            If result = MsgBoxResult.No Then offset = True
        End If

        Dim prefix = ""
        Dim number = -1

        For Each sortedTree As Tree In TreesSorted
            ' When numbering by type, the prefix check runs for every tree; otherwise it runs only
            ' for the first tree (number is -1), so all trees then share one sequence.
            If arbDBStatic.Settings.NumberTreesByType Or number = -1 Then
                If sortedTree.TreeNoPrefix <> prefix OrElse number = -1 Then
                    prefix = sortedTree.TreeNoPrefix
                    number = 0
                    If offset Then number = numberingOffsets(sortedTree.TreeType).CurrentLast - numberingOffsets(sortedTree.TreeType).ProposedLast
                End If
            End If
            Dim groupTotal As Integer = 0
            ' A grouped tree spans TreeNo to TreeNo2 and keeps its width: a group 5 to 7 reached
            ' at number 3 becomes 3 to 5, and the next tree gets 6.
            If sortedTree.TreeNo2 > 0 Then groupTotal = CInt(sortedTree.TreeNo2) - CInt(sortedTree.TreeNo)
            number += 1
            sortedTree.TreeNo = number
            number = number + groupTotal 'deal with group logic
            If groupTotal > 0 Then sortedTree.TreeNo2 = number
        Next
        OnPropertyChanged("CanRenumber")
        EH.MsgBox("Trees have been renumbered", MessageBoxImage.Information)

    End Sub
    Public ReadOnly Property FindMissingTreesCommand As New RelayCommand(Sub() FindMissingTrees())

    ''' <summary>
    ''' Writes a SQL script. The output file is recreated with a TRUNCATE line, and then every other
    ''' XML-named file under this survey's folder is scanned, subfolders included.
    ''' </summary>
    Private Sub FindMissingTrees()
        IO.File.Delete("P:\DataFix2025.sql")
        ' Write the string to a file.
        System.IO.File.AppendAllText("P:\DataFix2025.sql", "TRUNCATE TABLE dbo.DataFix2025" & vbNewLine & vbNewLine)
        FindMissingTreesInDirectory(System.IO.Path.GetDirectoryName(SurveyFile))
    End Sub
    Private Sub FindMissingTreesInDirectory(ByVal folderPath As String)
        ' The pattern also matches backup files, whose names have text after .xml.
        For Each f In IO.Directory.GetFiles(folderPath, "*.*xml*")
            If String.Equals(f, SurveyFile, StringComparison.OrdinalIgnoreCase) Then Continue For
            FindMissingTreesInFile(f)
        Next

        For Each d In IO.Directory.GetDirectories(folderPath)
            FindMissingTreesInDirectory(d)
        Next
    End Sub
    Private Sub FindMissingTreesInFile(ByVal surveyFilePath As String)
        Dim found As Boolean
        Dim missing As List(Of String)
        Try
            ' Each file is opened as a conflicted copy and loaded synchronously. Using disposes it
            ' afterwards, which removes its event subscriptions.
            Using fileSurvey As New Survey(True) With {.SurveyFile = surveyFilePath, .IsConflictedCopy = True}
                found = True
                missing = New List(Of String)
                XmlDataFile.LoadSurveySummaryOnly(ref, fileSurvey)
                fileSurvey.LoadSurveyDataNow()
                For Each fileTree In fileSurvey.Trees
                    For Each treeSurveyItem In fileTree.TreeSurveys
                        If treeSurveyItem.Heights.Count > 0 _
                            Or treeSurveyItem.Trunks.Count > 0 _
                            Or treeSurveyItem.Comments.Count > 0 Then
                            ' Writes one EXEC line per tree survey that has heights, trunks or
                            ' comments. Text values are quoted, with embedded single quotes
                            ' doubled as SQL string literals require.
                            Dim str As String = "EXEC spDataFix2025 "
                            str += "'" & surveyFilePath.Replace("'", "''") & "'"
                            str += ", '" & System.IO.File.GetCreationTime(surveyFilePath).ToString("dd-MMM-yyyy HH:mm:ss") & "'"
                            str += ", " & treeSurveyItem.ID.ToString
                            str += ", '" & treeSurveyItem.TreeSurveyGUID.ToString & "'"
                            str += ", " & fileTree.ID.ToString
                            str += ", '" & treeSurveyItem.TreeGUID.ToString & "'"
                            str += ", " & treeSurveyItem.SurveyID.ToString
                            str += ", '" & treeSurveyItem.SurveyGUID.ToString & "'"
                            str += ", '" & treeSurveyItem.Heights.SavedXMLData.Replace("'", "''") & "'"
                            str += ", '" & treeSurveyItem.Trunks.SavedXMLData.Replace("'", "''") & "'"
                            str += ", '" & treeSurveyItem.Comments.SavedXMLData.Replace("'", "''") & "'"
                            str += vbNewLine
                            System.IO.File.AppendAllText("P:\DataFix2025.sql", str)

                        End If
                    Next
                Next

            End Using
        Catch ex As Exception
            EH.Log(New ApplicationException("Could not load survey from '" & surveyFilePath & "'" & vbNewLine & ex.Message, ex))
            System.Diagnostics.Debugger.Break()
        End Try
    End Sub
    Public ReadOnly Property CanRenumber As Boolean
        Get
            If Trees Is Nothing Then Return False
            If Not IsOpen Then Return False
            Return TestRenumberTrees()
        End Get
    End Property
    ''' <summary>
    ''' Walks the sorted, filtered view and writes each tree's expected number to SortedTreeNumber,
    ''' which ReNumberTrees reuses. When numbering by type, numbering restarts at each new prefix,
    ''' and groups keep their width. Returns True if any number or group end differs from its
    ''' expected value.
    ''' </summary>
    Private Function TestRenumberTrees() As Boolean
        Dim mustRenumber As Boolean = False
        Dim prefix = ""
        Dim number As Integer

        For Each sortedTree As Tree In TreesSorted
            If arbDBStatic.Settings.NumberTreesByType Then
                If sortedTree.TreeNoPrefix <> prefix Then
                    prefix = sortedTree.TreeNoPrefix
                    number = 0
                End If
            End If
            Dim groupTotal As Integer = 0
            If sortedTree.TreeNo2 > 0 Then groupTotal = CInt(sortedTree.TreeNo2) - CInt(sortedTree.TreeNo)
            number += 1
            sortedTree.SortedTreeNumber = number
            If sortedTree.TreeNo <> number Then mustRenumber = True
            number = number + groupTotal 'deal with group logic
            If groupTotal > 0 AndAlso sortedTree.TreeNo2 <> number Then mustRenumber = True
        Next
        Return mustRenumber
    End Function
    ''' <summary>
    ''' Shares the default view that InitialiseTreesView configured, so iteration follows SortKey
    ''' and skips trees the current filter hides. A sort is added only if none exists.
    ''' </summary>
    Private ReadOnly Property TreesSorted As ICollectionView
        Get
            Dim treemodel As ICollectionView = CollectionViewSource.GetDefaultView(Trees)
            If treemodel.SortDescriptions.Count = 0 Then treemodel.SortDescriptions.Add(New SortDescription("SortKey", ListSortDirection.Ascending))
            Return treemodel
        End Get
    End Property
    ''' <summary>
    ''' Only raises a flag and its notification; any redraw is left to code watching
    ''' TreesRenumberedReDrawPending.
    ''' </summary>
    Public Sub TreesRenumberedReDraw()
        TreesRenumberedReDrawPending = True
        OnPropertyChanged("TreesRenumberedReDrawPending")
    End Sub
    Public Property TreesRenumberedReDrawPending As Boolean
    ''' <summary>
    ''' Only open surveys with loaded trees, on a site holding more than one survey, qualify.
    ''' </summary>
    Public ReadOnly Property CanCompleteReSurvey As Boolean
        Get
            If Trees Is Nothing Then Return False
            If Not IsOpen Then Return False
            If Not Site.Surveys.Count > 1 Then Return False
            Return True
        End Get

    End Property
    ''' <summary>
    ''' After confirmation, marks every tree whose latest survey belongs to another survey as
    ''' re-surveyed unchanged, using each tree's own command.
    ''' </summary>
    Public ReadOnly Property ReSurveyTreesCommand As New RelayCommand(Sub()
                                                                          If EH.MsgBox("Have you completed an inspection of all trees in this area?",
                                                                                       MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) =
                                                                                       MessageBoxResult.No Then Exit Sub
                                                                          For Each surveyTree As Tree In Trees
                                                                              If surveyTree.LastSurvey.Survey Is Me Then Continue For
                                                                              surveyTree.TreeReSurveyedSameCommand.Execute(Nothing)
                                                                          Next
                                                                      End Sub)

    ''' <summary>
    ''' Attached only to the current tree. A species change re-ranks the common species, and a type
    ''' change renumbers the tree when numbering is automatic or drawing mode is on. Errors are
    ''' swallowed.
    ''' </summary>
    Private Sub _currentTree_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case "SpeciesSummary"
                    RecalculateCommonSpecies()
                Case "TreeType"
                    If arbDBStatic.Settings.AutoNumber Or ShowDrawingItems Then _currentTree.NextTreeNo()
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counts each identified species across all trees, then ranks them by count. Keys of the form
    ''' -count + i/n are unique and keep ties in enumeration order. A=3, B=5 and C=3, enumerated in
    ''' that order, give -3, -4.67 and -2.33, so the order is B, A, C. Up to six species are kept.
    ''' </summary>
    Friend Sub RecalculateCommonSpecies()
        Try
            Debug.Print(Now.ToString("HH:mm:ss") & vbTab & "RecalculteCommonSpecies.Start")
            Dim speciesTotals As New Dictionary(Of Species, Integer)
            For Each speciesTree In Trees
                For Each speciesEntry In speciesTree.Species
                    If speciesEntry.Species Is Nothing Then Continue For
                    If speciesEntry.Species.ID = 0 AndAlso String.IsNullOrEmpty(speciesEntry.Species.Key) Then Continue For
                    If Not speciesTotals.ContainsKey(speciesEntry.Species) Then
                        speciesTotals.Add(speciesEntry.Species, 1)
                    Else
                        speciesTotals(speciesEntry.Species) += 1
                    End If
                Next
            Next
            ' i/n stays below 1, so the tie-breaker never moves a species past one with a
            ' different count.
            Dim rank As New SortedDictionary(Of Double, Species)
            Dim i As Integer
            For Each speciesTotal In speciesTotals.Keys
                rank.Add(-speciesTotals(speciesTotal) + i / speciesTotals.Count, speciesTotal)
                i += 1
            Next
            _CommonSpecies.Clear()
            For Each sublist In rank.Values
                _CommonSpecies.Add(New CommonSpeciesItem With {.Survey = Me, .Species = sublist})
                If _CommonSpecies.Count > 5 Then Exit For
            Next
            OnPropertyChanged("CommonSpecies")
            Debug.Print(Now.ToString("HH:mm:ss") & vbTab & "RecalculteCommonSpecies.End")
        Catch ex As Exception
            EH.Log(ex, EH.eErrorLogging.LogAccord)
        End Try

    End Sub
    Public ReadOnly Property CommonSpecies As List(Of CommonSpeciesItem)
        Get
            Return _CommonSpecies
        End Get
    End Property
    Private _CommonSpecies As New List(Of CommonSpeciesItem)
    ''' <summary>
    ''' A shortcut entry in the common species list; its command adds the species to the current
    ''' tree.
    ''' </summary>
    Public Class CommonSpeciesItem
        Inherits IQItem
        Public Property Survey As Survey
        Public Property Species As Species
        Public Property Count As Integer
        Public Property AddCommonSpeciesCommand As RelayCommand = New RelayCommand(AddressOf AddCommonSpecies)
        Private Sub AddCommonSpecies()
            Survey.CurrentTree.Species.CommonSpeciesSelected(Species)
        End Sub
        Public Overrides Function ToString() As String
            Return Species.Description
        End Function
    End Class
    Private _required As SurveyTypeField.Collection
    ''' <summary>
    ''' Created lazily and kept until Required_Reset replaces it with an empty collection.
    ''' </summary>
    Public Function Required() As SurveyTypeField.Collection
        If _required Is Nothing Then _required = New SurveyTypeField.Collection
        Return _required
    End Function
    Public Sub Required_Reset()
        _required = New SurveyTypeField.Collection
    End Sub
#End Region
#Region "Comments"
    Public ReadOnly Property CustomComments As TreeComment.Collection = New TreeComment.Collection(Nothing)
    Public Property AddCommentText As String
        Get
            Return _AddCommentText
        End Get
        Set(ByVal value As String)
            _AddCommentText = value
            OnPropertyChanged("AddCommentText")
        End Set
    End Property
    Private _AddCommentText As String
    Public Property AddCommentCommand As New RelayCommand(Sub()
                                                              Try
                                                                  If String.IsNullOrWhiteSpace(AddCommentText) Then Return
                                                                  AddComment(AddCommentText, Comment.CommentAreas.General)
                                                                  AddCommentText = ""
                                                              Catch ex As Exception
                                                                  EH.Log(ex)
                                                              End Try
                                                          End Sub)
    ''' <summary>
    ''' Each change saves the custom comments first and then the whole survey.
    ''' </summary>
    Public Sub AddComment(ByVal commentText As String, ByVal area As Comment.CommentAreas)
        CustomComments.Add(New SurveyComment With {.Comment = commentText, .Area = area})
        XmlDataFile.SaveCustomComments(Me)
        XmlDataFile.SaveSurveyToFile(Me, False)
    End Sub
    ''' <summary>
    ''' Removes only the first comment that matches ignoring case; both saves run even when nothing
    ''' matched.
    ''' </summary>
    Public Sub RemoveComment(ByVal commentText As String)
        For Each existingComment As SurveyComment In CustomComments
            If existingComment.Comment.ToLower = commentText.ToLower Then
                ' Leaving the loop straight after Remove avoids advancing an enumerator over the
                ' changed collection.
                CustomComments.Remove(existingComment)
                Exit For
            End If
        Next
        XmlDataFile.SaveCustomComments(Me)
        XmlDataFile.SaveSurveyToFile(Me, False)
    End Sub
    Public Property AddTargetArea As String
    Public ReadOnly Property AddTargetAreaCommand As New RelayCommand(Sub()
                                                                          Try
                                                                              DoAddTargetArea(AddTargetArea)
                                                                              AddTargetArea = ""
                                                                              OnPropertyChanged("AddTargetArea")
                                                                          Catch ex As Exception
                                                                              EH.Log(ex)
                                                                          End Try
                                                                      End Sub)
    Public Sub DoAddTargetArea(ByVal commentText As String)
        TargetAreas.Add(New TargetAreaComment With {.Comment = commentText})
        XmlDataFile.SaveCustomTargetAreas(Me)
        XmlDataFile.SaveSurveyToFile(Me, False)
    End Sub
    Public ReadOnly Property TargetAreas As TreeComment.Collection = New TreeComment.Collection(Nothing)
    ''' <summary>
    ''' Unlike RemoveComment, this match is case-sensitive; only the first match is removed.
    ''' </summary>
    Public Sub RemoveTargetArea(ByVal targetAreaText As String)
        For Each surveyTargetArea As TargetAreaComment In TargetAreas
            If surveyTargetArea.Comment = targetAreaText Then
                TargetAreas.Remove(surveyTargetArea)
                Exit For
            End If
        Next
        XmlDataFile.SaveCustomTargetAreas(Me)
        XmlDataFile.SaveSurveyToFile(Me, False)
    End Sub
    ''' <summary>
    ''' Works as a command: choosing a category adds every static target area listed under it that
    ''' the survey lacks, then resets the value to empty. Categories are matched as whole tokens
    ''' separated by semicolons, ignoring case, so Road;Park matches park but not par.
    ''' </summary>
    Public Property TargetAreaCategory As String
        Get
            Return _TargetAreaCategory
        End Get
        Set(ByVal value As String)
            _TargetAreaCategory = value
            OnPropertyChanged("TargetAreaCategory")
            If value IsNot Nothing Then
                For Each targetAreaFilter As TargetArea In aEStatic.ArbStaticData.TargetAreas
                    If (";" & targetAreaFilter.TargetAreaCategories.ToLower & ";").Contains(";" & value.ToLower & ";") Then
                        Dim add As Boolean = False
                        For Each surveyTargetArea As TreeComment In TargetAreas
                            ' add is True when the area is already present, so DoAddTargetArea
                            ' runs only for missing areas, and each of those adds saves the
                            ' survey.
                            If surveyTargetArea.Comment.ToLower = targetAreaFilter.TargetArea.ToLower Then add = True : Exit For
                        Next
                        If Not add Then DoAddTargetArea(targetAreaFilter.TargetArea)
                    End If
                Next
                _TargetAreaCategory = ""
                OnPropertyChanged("TargetAreaCategory")
            End If
        End Set
    End Property
    Private _TargetAreaCategory As String
    Public ReadOnly Property TargetAreaCategories As String()
        Get
            Return aEStatic.ArbStaticData.TargetAreas.Categories
        End Get
    End Property
    Public ReadOnly Property CustomRecommendations As System.Collections.ObjectModel.ObservableCollection(Of String) = New System.Collections.ObjectModel.ObservableCollection(Of String)
    Public ReadOnly Property CustomLocations As System.Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return _Locations
        End Get
    End Property
    Private _Locations As New System.Collections.ObjectModel.ObservableCollection(Of String)
    ''' <summary>
    ''' Completion of the survey-file workers. A corrupt file marks the survey deleted, and other
    ''' errors are passed to EH.Log with the file name when it is known. A successful load refreshes
    ''' the tree count and schedules DeleteOldBackups with a delay of 10000. The tile title is
    ''' refreshed in every case.
    ''' </summary>
    Private Sub LoadSurveyFile(ex As Exception)
        If EH.IsAccordPC AndAlso SurveyFile.ToLower.Contains("20220216_Elm Close_AB.xml.20230222151857".ToLower) Then Stop
        If ex IsNot Nothing Then
            If TypeOf ex Is Survey.SurveyFileCorruptException Then
                IsDeleted = True
            ElseIf Not String.IsNullOrEmpty(SurveyFile) Then
                EH.Log(New ApplicationException("Could not load survey from '" & SurveyFile & "'" & vbNewLine & ex.Message, ex))
            Else
                EH.Log(New ApplicationException("Could not load survey file" & vbNewLine & ex.Message, ex))
            End If
        Else
            OnPropertyChanged("NoOfTrees")
            TimedBackgroundWorker.RunTaskAsync("DeleteOldBackups", Sub() DeleteOldBackups(), Nothing, 10000)
        End If
        RefreshTile()
    End Sub
    Public Property DataImportedSavePending As Boolean
    Public Property LoadErrors As String
    Public Property IsSynchronised As Boolean
        Get
            Return _IsSynchronised
        End Get
        Set(ByVal value As Boolean)
            _IsSynchronised = value
            OnPropertyChanged("IsSynchronised")
        End Set
    End Property
    Private _IsSynchronised As Boolean
    Public Property NotSynchronisedCount As Integer
    ''' <summary>
    ''' Counts unsynchronised loaded trees; before trees load, it uses NotSynchronisedCount and the
    ''' summary count.
    ''' </summary>
    Public ReadOnly Property SynchronisedTooltip As String
        Get
            If IsSynchronised Then Return "Fully syncrhonised"
            If _trees Is Nothing Then Return NotSynchronisedCount.ToString & " trees not synchronised (out of " & NoOfTrees.ToString & ")"
            Dim total As Integer
            For Each treeItem As Tree In Trees
                If Not treeItem.IsSynchronised Then total += 1
            Next
            Return total.ToString & " trees not synchronised (out of " & Trees.Count.ToString & ")"

        End Get
    End Property
    Public Property IsLoadingTrees As Boolean
    ''' <summary>
    ''' Set when the file has trees that are not loaded yet. Both loaders clear it before reading,
    ''' so Trees does not start a second load in the meantime.
    ''' </summary>
    Public Property HasTreesToLoad As Boolean
        Get
            Return _hasTreesToLoad
        End Get

        Set(ByVal value As Boolean)
            If _hasTreesToLoad = value Then Exit Property
            _hasTreesToLoad = value
        End Set
    End Property

    Private _hasTreesToLoad As Boolean
    Public Property SurveyFileTimeStamp As Nullable(Of Date)
    Public Property SurveyFirstSaveAttempt As Nullable(Of Date)
    Private lastWarningDate As Date
    ''' <summary>
    ''' Warns that saving has stalled. Nothing happens without a recorded first save attempt, and
    ''' lastWarningDate limits warnings to one every two minutes. The message is shown from a
    ''' RunTaskAsync completion.
    ''' </summary>
    Public Sub SurveyFileCheckSave()
        If Not SurveyFirstSaveAttempt.HasValue Then Exit Sub
        If SurveyFirstSaveAttempt.Value > Now.AddMinutes(-10) Then Exit Sub 'If the first save is WITHIN ten minutes do nothing
        If SurveyFileTimeStamp.HasValue AndAlso SurveyFileTimeStamp.Value > Now.AddMinutes(-10) Then Exit Sub 'If the first file access is within the last ten minutes do nothing
        If lastWarningDate > Now.AddMinutes(-2) Then Exit Sub
        lastWarningDate = Now
        InstantBackgroundWorker.RunTaskAsync(Nothing, Sub(em As Exception)
                                                          MsgBox("The survey hasn't saved for more than 10 minutes." & vbNewLine & "Survey data may be lost. Restart cymeBex." & vbNewLine & "If the problem persists please contact cymeBex for support.", MsgBoxStyle.Critical, "cymeBex")
                                                      End Sub)
    End Sub
    ''' <summary>
    ''' Chooses the static data used for sites and loading: the legacy set while the survey is not
    ''' revised and a legacy set is present, otherwise the shared static data.
    ''' </summary>
    Private ReadOnly Property ref As arbDBStatic
        Get
            If Not IsRevised AndAlso legacyStaticFile IsNot Nothing Then Return legacyStaticFile
            Return aEStatic.ArbStaticData
        End Get
    End Property
    Public ReadOnly Property HasLegacyStatic As Boolean
        Get
            Return legacyStaticFile IsNot Nothing
        End Get
    End Property
    Private bgwTrees As Tree.Collection
    Private ibwLoadSurveyData As InstantBackgroundWorker
    Private legacyStaticFile As arbDBStatic
    ''' <summary>
    ''' Loads synchronously and does nothing when nothing is pending; every load error is reported
    ''' in one logged message.
    ''' </summary>
    Public Sub LoadSurveyDataNow()
        If Not HasTreesToLoad Then Exit Sub
        Dim errors As List(Of String) = LoadAndValidateSurveyData()
        If errors.Count > 0 Then
            Dim s As New StringBuilder
            For Each errormessage As String In errors
                s.Append(vbNewLine & errormessage)
            Next
            EH.Log(New ApplicationException("Could not load the following tree details for the survey:" & s.ToString & vbNewLine & "Your reference data may not be complete."))
        End If

    End Sub
    ''' <summary>
    ''' Earlier LoadErrors come first in the list. HasTreesToLoad is cleared before loading so that
    ''' reading Trees meanwhile does not start a background load.
    ''' </summary>
    Public Function LoadAndValidateSurveyData() As List(Of String)
        Dim errors As New List(Of String)
        If Not String.IsNullOrEmpty(LoadErrors) Then errors.Add(LoadErrors)
        HasTreesToLoad = False
        Trees = XmlDataFile.LoadTrees(ref, Me, errors)
        RecalculateCommonSpecies()
        Return errors
    End Function
    ''' <summary>
    ''' Background half of the load: it fills only bgwTrees, because Trees is bound to the view; the
    ''' completion overload assigns Trees.
    ''' </summary>
    Private Sub LoadSurveyData()
        Dim errors As New List(Of String)
        bgwTrees = Nothing
        IsLoadingTrees = True
        HasTreesToLoad = False
        bgwTrees = XmlDataFile.LoadTrees(ref, Me, errors)
        If errors.Count > 0 Then
            Dim s As New StringBuilder
            For Each errormessage As String In errors
                s.Append(vbNewLine & errormessage)
            Next
            EH.Log(New ApplicationException("Could not load the following tree details for the survey:" & s.ToString & vbNewLine & "Your reference data may not be complete."))
        End If
    End Sub
    ''' <summary>
    ''' Runs after the background load, whether or not it failed. It publishes the trees and ranks
    ''' species, starts a first tree when the file had none, and saves when IsDirty reports a
    ''' change.
    ''' </summary>
    Private Sub LoadSurveyData(ByVal ex As Exception)
        IsLoadingTrees = False
        OnPropertyChanged("IsLoadingTrees")
        If ex IsNot Nothing Then EH.Log(ex)
        Trees = bgwTrees
        RecalculateCommonSpecies()
        If Trees Is Nothing Then
        ElseIf Trees.Count = 0 Then
            MoveNew()
        Else
            If IsDirty Then XmlDataFile.SaveSurveyToFile(Me, True)

        End If
    End Sub
    ''' <summary>
    ''' Disables the survey while PreviewSurvey handlers run, then re-enables it through a
    ''' RunTaskAsync completion. A ValidationException ends the preview without being logged.
    ''' </summary>
    Public ReadOnly Property PreviewSurveyCommand As New RelayCommand(Sub()
                                                                          Try
                                                                              IsEnabled = False
                                                                              RaiseEvent PreviewSurvey(Me, New EventArgs)
                                                                          Catch ex As ValidationException
                                                                              If EH.IsAccordPC Then Stop
                                                                          Catch ex As Exception
                                                                              EH.Log(ex)
                                                                          End Try
                                                                          TimedBackgroundWorker.RunTaskAsync(Nothing, Sub() IsEnabled = True)
                                                                      End Sub)
    Public Event PreviewSurvey As PreviewSurveyEventHandler
    Public Delegate Sub PreviewSurveyEventHandler(ByVal sender As Object, ByVal e As EventArgs)
    Public ReadOnly Property OpenSurveyCommand As New RelayCommand(Sub() DoOpenSurvey())
    ''' <summary>
    ''' Opens the survey for viewing: this survey and every survey of the same site become read-only
    ''' before the open request is raised.
    ''' </summary>
    Public Sub DoOpenSurvey()
        Try
            IsEnabled = False
            IsReadOnly = True
            For Each siteSurvey In Site.Surveys
                siteSurvey.IsReadOnly = True

            Next
            HasUserSeenInput = True
            RaiseOpenSurvey(Me)
        Catch ex As ValidationException
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the re-survey copy from GetReSurvey instead of this survey; a ValidationException is
    ''' ignored.
    ''' </summary>
    Public ReadOnly Property ReSurveyCommand As New RelayCommand(Sub()
                                                                     Try
                                                                         IsEnabled = False
                                                                         Dim reSurveyCopy As Survey = GetReSurvey()
                                                                         reSurveyCopy.HasUserSeenInput = True
                                                                         RaiseOpenSurvey(reSurveyCopy)
                                                                     Catch ex As ValidationException
                                                                     Catch ex As Exception
                                                                         EH.Log(ex)
                                                                     End Try
                                                                 End Sub)
    ''' <summary>
    ''' Opens this survey as it is; unlike the other open commands, this one also logs validation
    ''' errors.
    ''' </summary>
    Public ReadOnly Property SurveyCommand As New RelayCommand(Sub()
                                                                   Try
                                                                       IsEnabled = False
                                                                       HasUserSeenInput = True
                                                                       RaiseOpenSurvey(Me)
                                                                   Catch ex As ValidationException
                                                                       EH.Log(ex)
                                                                   Catch ex As Exception
                                                                       EH.Log(ex)
                                                                   End Try
                                                               End Sub)
    Public Shared Property OpenSurvey As EventHandler

    ''' <summary>
    ''' OpenSurvey is a shared handler property, so one listener serves every survey; the opened
    ''' survey is passed as the sender.
    ''' </summary>
    Private Sub RaiseOpenSurvey(ByVal openedSurvey As Survey)
        If OpenSurvey Is Nothing Then
            If EH.IsAccordPC Then Stop
        Else
            OpenSurvey.Invoke(openedSurvey, New EventArgs)
        End If
    End Sub
    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Boolean)
            If _IsEnabled = value Then Exit Property
            _IsEnabled = value
            OnPropertyChanged("IsEnabled")
        End Set
    End Property
    Private _IsEnabled As Boolean = True
#End Region

#Region "Validation"

    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Returns a message per bound property, where empty means valid; any name not listed is also
    ''' valid. A survey type that is missing or unknown is rejected. The other fields, including
    ''' site fields under names such as RiskRating, go through CheckInput with the field's ID.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Select Case columnName
                Case "SurveyType"
                    If SurveyType Is Nothing Then
                        Return "You must specify the type of survey being carried out"
                    ElseIf SurveyType.IsUnknown = True Then
                        Return "You must specify the type of survey being carried out"
                    End If
                Case "JobNo"
                    Return CheckInput(Field.JobNo.ID, Me.JobNo).Warning
                Case "Site"
                    Return CheckInput(Field.SiteName.ID, Me.Site.SiteName).Warning
                Case "SurveyDate"
                    Return CheckInput(Field.SurveyDate.ID, Me.SurveyDate).Warning
                Case "Surveyor"
                    Return CheckInput(Field.SurveyedByUser.ID, Me.Surveyor).Warning
                Case "LeafType"
                    Return CheckInput(Field.LeafType.ID, Me.LeafType).Warning
                Case "ResponsibleTeam"
                    Return CheckInput(Field.ResponsibleTeam.ID, Me.Site.ResponsibleTeam).Warning
                Case "Organisation"
                    Return CheckInput(Field.Organisation.ID, Me.Site.Organisation).Warning
                Case "RiskRating"
                    Return CheckInput(Field.SiteRiskRating.ID, Me.Site.RiskRating).Warning
                Case "SoilType"
                    Return CheckInput(Field.SoilType.ID, Me.Site.SoilType).Warning
            End Select
            Return ""

        End Get
    End Property
#End Region

    ''' <summary>
    ''' LoadSurveyFile marks the survey deleted when loading fails with this exception type.
    ''' </summary>
    Public Class SurveyFileCorruptException
        Inherits ApplicationException
        Public Sub New(ByVal ex As Exception)
            MyBase.New("The survey file is corrupt", ex)
        End Sub
    End Class
    ''' <summary>
    ''' One entry per tree type: CurrentLast is the highest existing number, and ProposedLast is the
    ''' number that tree would get when renumbered from one.
    ''' </summary>
    Private Class RenumberOffsets
        Public Property TreeType As TreeType
        Public Property CurrentLast As Integer
        Public Property ProposedLast As Integer
    End Class

    ''' <summary>
    ''' A list of surveys offering lookups by GUID, ID, reference or file name, plus the in-place
    ''' sorting behind the sort commands.
    ''' </summary>
    Public Class Collection
        Inherits DBClasses.DBC_Survey.Collection
        Private lastSortTime As Date
        Private lastSortType As String
        Private Shared Lock As Object = New Object
        ''' <summary>
        ''' A missing or empty GUID finds nothing.
        ''' </summary>
        Public Overloads Function ItemByID(id As Guid?) As Survey
            If Not id.HasValue OrElse id = Guid.Empty Then Return Nothing
            For Each existing In Me
                If existing.SurveyGUID = id Then Return existing
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the existing survey that is the same record: one with the same non-empty GUID or
        ''' the same positive ID, checked entry by entry, and then the very same object.
        ''' </summary>
        Public Function ContainsCopy(ByVal candidate As Survey) As Survey
            For Each existing In Me
                If candidate.SurveyGUID <> Guid.Empty AndAlso candidate.SurveyGUID = existing.SurveyGUID Then Return existing
                If candidate.ID = existing.ID AndAlso candidate.ID > 0 Then Return existing
            Next
            For Each existing In Me
                If existing Is candidate Then Return existing
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' File names are compared ignoring case.
        ''' </summary>
        Public Function ContainsFile(ByVal fileName As String) As Boolean
            For Each existing In Me
                If StrComp(existing.SurveyFile, fileName, vbTextCompare) = 0 Then Return True
            Next
            Return False
        End Function
        Public Property SortByJobNoCommand As New RelayCommand(AddressOf SortByJobNo)
        ''' <summary>
        ''' The first click sorts ascending; a second click within a minute of the last job-number
        ''' sort reverses it.
        ''' </summary>
        Public Sub SortByJobNo()

            If lastSortType = "JobNo" And lastSortTime > Now.AddMinutes(-1) Then
                SortMe(From entry In Me
                       Order By entry.SortByJobNo Descending)
            Else
                SortMe(From entry In Me
                       Order By entry.SortByJobNo)
            End If
            lastSortTime = Now
            lastSortType = "JobNo"
        End Sub
        Public Property SortByFileNameCommand As New RelayCommand(AddressOf SortByFileName)
        Public Sub SortByFileName()

            If lastSortType = "FileName" And lastSortTime > Now.AddMinutes(-1) Then
                SortMe(From entry In Me
                       Order By entry.SortBySurveyFile Descending)
            Else
                SortMe(From entry In Me
                       Order By entry.SortBySurveyFile)
            End If
            lastSortTime = Now
            lastSortType = "FileName"
        End Sub
        Public Property SortByFileDateCommand As New RelayCommand(AddressOf SortByFileDate)
        ''' <summary>
        ''' The save-date sort starts newest first, and a repeat within a minute flips it to oldest
        ''' first. The survey-date sort behaves the same way.
        ''' </summary>
        Public Sub SortByFileDate()

            If lastSortType = "FileDate" And lastSortTime > Now.AddMinutes(-1) Then
                SortMe(From entry In Me
                       Order By entry.SortBySaveDate)
            Else
                SortMe(From entry In Me
                       Order By entry.SortBySaveDate Descending)
            End If
            lastSortTime = Now
            lastSortType = "FileDate"
        End Sub
        Public Property SortBySurveyDateCommand As New RelayCommand(AddressOf SortBySurveyDate)
        Public Sub SortBySurveyDate()

            If lastSortType = "SurveyDate" And lastSortTime > Now.AddMinutes(-1) Then
                SortMe(From entry In Me
                       Order By entry.SortBySurveyDate)
            Else
                SortMe(From entry In Me
                       Order By entry.SortBySurveyDate Descending)
            End If
            lastSortTime = Now
            lastSortType = "SurveyDate"
        End Sub
        ''' <summary>
        ''' Reorders in place with Remove and Insert rather than rebuilding, so bound views see the
        ''' same objects being moved. OrderBy buffers the whole source when enumeration starts,
        ''' which is why moving items inside the loop does not disturb the order.
        ''' </summary>
        Private Sub SortMe(ByVal sortedList As System.Linq.IOrderedEnumerable(Of Survey))
            ' Collection synchronisation with the shared Lock is enabled through the current
            ' thread's dispatcher before the list is changed.
            Dispatcher.CurrentDispatcher.Invoke(Sub() BindingOperations.EnableCollectionSynchronization(Me, Lock))
            Dim i As Integer = 0
            For Each sortedSurvey As Survey In sortedList
                If IndexOf(sortedSurvey) <> i Then
                    Remove(sortedSurvey)
                    Insert(i, sortedSurvey)
                End If
                i += 1
            Next
        End Sub
    End Class

End Class

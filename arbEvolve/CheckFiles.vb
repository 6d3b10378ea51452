Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports mivoNor
Imports mivoNor.webApi

Public Class CheckFileDetail
    Public Enum FileStatuses
        Unknown
        OK
        Missing
        DifferentVersion
        Updating
        UpdateFailed
    End Enum
    Public Shared TestDownload As Boolean
    Public ReadOnly Property FileStatus As FileStatuses
    Public ReadOnly Property UpdateFailure As Exception
    Public Sub Initialise()
        ' A missing file is reported as Missing before any version is read, so UpdatePending
        ' treats it like an outdated file and TriggerUpdate downloads it.
        If IO.File.Exists(LocalFile) = False Then
            _FileStatus = FileStatuses.Missing
            Exit Sub
        End If
        ' In test mode, only the first evaluation is forced to DifferentVersion. FileUpdate calls
        ' Initialise again while the status is Updating, so after a test download the real version
        ' comparison runs.
        If _FileStatus = FileStatuses.Unknown AndAlso TestDownload = True Then
            _FileStatus = FileStatuses.DifferentVersion
            Exit Sub
        End If
        ' If the file has no version resource, its last write date stands in as an eight-digit
        ' year-month-day string. Colons are stripped from real versions so they compare with
        ' catalogue values.
        Dim myFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(LocalFile)
        If IsNothing(myFileVersionInfo.FileVersion) Then
            ExistingFileVersion = IO.File.GetLastWriteTime(LocalFile).ToString("yyyyMMdd")
        Else
            ExistingFileVersion = myFileVersionInfo.FileVersion.Replace(":", "")
        End If
        If ExistingFileVersion = Version Or ExistingFileVersion.TrimEnd(".0".ToCharArray) = Version.TrimEnd(".0".ToCharArray) Or String.IsNullOrEmpty(Version) Then
            _FileStatus = FileStatuses.OK
            Exit Sub
        End If
        ' A longer existing version that starts with the expected one also counts as OK. For
        ' example, expected "3.4" accepts existing "3.4.1". The Length check keeps Substring from
        ' running with an empty Version.
        If ExistingFileVersion.Length > Version.Length AndAlso Version.Length > 0 AndAlso ExistingFileVersion.Substring(0, Version.Length) = Version Then
            _FileStatus = FileStatuses.OK
            Exit Sub
        End If
        If EH.IsAccordPC And 0 Then
            IO.File.AppendAllText(MissingFiles, ".Add(""" & FileName & """, True, """ & ExistingFileVersion & """, #" & IO.File.GetLastWriteTime(FileName).ToString("MM/dd/yyyy HH:mm") & "#)" & vbCrLf)
        Else
            _FileStatus = FileStatuses.DifferentVersion
        End If
    End Sub
    ''' <summary>
    ''' Missing and outdated files both need a download. Files already Updating or UpdateFailed are
    ''' not counted.
    ''' </summary>
    Public ReadOnly Property UpdatePending As Boolean
        Get
            Return FileStatus = FileStatuses.Missing Or FileStatus = FileStatuses.DifferentVersion
        End Get
    End Property
    ''' <summary>
    ''' An obsolete-list collection uses this property. For such a list, a version mismatch means
    ''' the file on disk is not the copy that should be removed.
    ''' </summary>
    Public ReadOnly Property DeletePending As Boolean
        Get
            Return FileStatus = FileStatuses.DifferentVersion
        End Get
    End Property
    Public Property FileName As String = ""
    Public Property Core As Boolean
    Public Property Version As String = ""
    Public Property ExistingFileVersion As String = ""
    Public Property FileDate As Date?
    Friend Property LocalFolder As String = ""
    Public Property UseZipEntryNames As Boolean = False
    ''' <summary>
    ''' The Test subfolder is used only when the shared TestDownload flag is set, and that flag
    ''' affects every instance at once.
    ''' </summary>
    Public ReadOnly Property LocalFile As String
        Get
            If TestDownload Then
                Return EH.AppPath() & "\Test\" & FileName
            Else
                Return EH.AppPath() & "\" & FileName
            End If
        End Get
    End Property
    Public Property WWWZipFolder As String
    Private _WWWZipFile As String
    ''' <summary>
    ''' An explicitly assigned address always wins. Otherwise the address is built from the
    ''' "DownloadServer" setting. Core files and versioned files share the same folder. For example,
    ''' FileName "Tool.dll" with Version "2.1" gives "&lt;server&gt;core.001/Tool.2.1.zip", and with
    ''' no Version gives "&lt;server&gt;core.001/Tool.zip".
    ''' </summary>
    Public Property WWWZipFile As String
        Get
            If Not String.IsNullOrEmpty(_WWWZipFile) Then
                Return _WWWZipFile
            End If
            Dim result As String = General.DynamicProperty("DownloadServer", "https://downloads.vendor.example/")
            If Core And Not String.IsNullOrEmpty(Version) Then
                result &= "core.001/" & Path.GetFileNameWithoutExtension(FileName) & "." & Version & ".zip"
            ElseIf Core Then
                result &= "core.001/" & Path.GetFileNameWithoutExtension(FileName) & ".zip"
            ElseIf Not String.IsNullOrEmpty(Version) Then
                result &= "core.001/" & Path.GetFileNameWithoutExtension(FileName) & "." & Version & ".zip"
            Else
                ' Only unversioned, non-core entries reach this branch, such as the common files
                ' built from CommonFile lists with WWWZipFolder "CommonFiles".
                If Not String.IsNullOrEmpty(WWWZipFolder) Then
                    result &= WWWZipFolder & "/" & FileName
                Else
                    result &= Version & "/" & FileName & ".txt"
                End If
            End If
            Return result
        End Get
        Set(value As String)
            _WWWZipFile = value
        End Set
    End Property
    Public ReadOnly Property LocalZipFile As String
        Get
            Return EH.AppPath() & "\" & Path.GetFileNameWithoutExtension(FileName) & ".zip"
        End Get
    End Property
    ''' <summary>
    ''' The archive name mirrors the one UpdateFile downloads, including the version when present. A
    ''' missing archive is fetched first. If the fetch fails, it is rebuilt from the local copy and
    ''' stamped with FileDate.
    ''' </summary>
    Public Sub AccordUploadFile()
        If Not EH.IsAccordPC Then Exit Sub
        Dim accordFolder As String = "P:\Files\"
        Dim LocalFileName As String
        LocalFileName = accordFolder & Path.GetFileNameWithoutExtension(Me.FileName) & ".zip"
        If Not String.IsNullOrEmpty(Me.Version) Then LocalFileName = accordFolder & Path.GetFileNameWithoutExtension(Me.FileName) & "." & Me.Version & ".zip"
        If Directory.Exists(accordFolder) AndAlso Not IO.File.Exists(LocalFileName) Then
            Try
                Using webClient As New WebClient
                    webClient.DownloadFile(Me.WWWZipFile, LocalFileName)
                End Using
            Catch ex As Exception
                ' The rebuilt archive holds one entry named FileName, which matches how UpdateFile
                ' extracts a single file over LocalFile.
                Using zipArchive As FileStream = New FileStream(LocalFileName, FileMode.Create)
                    Using archive As New Compression.ZipArchive(zipArchive, Compression.ZipArchiveMode.Create)
                        archive.CreateEntryFromFile(Me.LocalFile, Me.FileName)
                    End Using
                End Using
                If Me.FileDate.HasValue Then IO.File.SetLastWriteTime(LocalFileName, Me.FileDate.Value)
                Debug.Print("filesMissing += CheckFile(""" & Path.GetFileName(Me.LocalFile) & """, True, """ & ExistingFileVersion & """, #" & IO.File.GetLastAccessTimeUtc(Me.LocalFile).ToString("MM/dd/yyyy HH:mm") & "#, fileCheckOnly)")
            End Try
        Else
            ' Timestamps are compared at minute precision, the same format written to
            ' MissingFiles. The comparison uses FileName relative to the current directory, not
            ' LocalFile.
            If Me.FileDate.HasValue AndAlso Me.FileDate.Value.ToString("MM/dd/yyyy HH:mm") <> IO.File.GetLastWriteTime(Me.FileName).ToString("MM/dd/yyyy HH:mm") Then
                IO.File.AppendAllText(MissingFiles, ".Add(""" & Path.GetFileName(Me.LocalFile) & """, True, """ & ExistingFileVersion & """, #" & IO.File.GetLastWriteTime(Me.FileName).ToString("MM/dd/yyyy HH:mm") & "#)" & vbCrLf)
            ElseIf Me.FileName <> Path.GetFileName(Me.LocalFile) Then
                IO.File.AppendAllText(MissingFiles, ".Add(""" & Path.GetFileName(Me.LocalFile) & """, True, """ & ExistingFileVersion & """, #" & IO.File.GetLastWriteTime(Me.FileName).ToString("MM/dd/yyyy HH:mm") & "#)" & vbCrLf)
            End If
        End If
    End Sub
    Private Sub SetSynchStatus(message As String)
        MainControllerVM.ViewModel.OnPropertyChanged(NameOf(MainControllerVM.ViewModel.UpdatingText))
    End Sub
    ''' <summary>
    ''' Returns True only when a download was actually queued. OK, in-flight and failed files return
    ''' False, so a failed file is not retried by later collection passes. The status becomes
    ''' Updating before the worker starts, so the collection counts the file as in flight
    ''' immediately.
    ''' </summary>
    Public Function TriggerUpdate(updated As CheckFileCollection.FileUpdated) As Boolean
        If FileStatus = FileStatuses.OK Then Return False
        If FileStatus = FileStatuses.Updating OrElse FileStatus = FileStatuses.UpdateFailed Then Return False
        OnUpdated = updated
        _FileStatus = FileStatuses.Updating
        _UpdateFailure = Nothing
        ' FileUpdated is the completion callback. It runs after FileUpdate whether or not the
        ' update succeeded.
        TimedBackgroundWorker.RunTaskAsync("TriggerUpdate", Sub() FileUpdate(), AddressOf FileUpdated, 10)
        Return True
    End Function
    Private Sub FileUpdate()
        If FileStatus = FileStatuses.OK Then Return
        SetSynchStatus("Updating arbEvolve ... " & Me.FileName)
        Try
            EH.DebugLog("Updating " & Me.FileName & " " & Me.FileStatus.ToString)
            ' One automatic retry is made. Only a second failure, or a failure while re-reading
            ' the version, marks the file UpdateFailed and keeps the exception.
            Try
                UpdateFile()
            Catch ex As Exception
                UpdateFile()
            End Try
            ' The status is re-read from disk rather than assumed, so a download that still has
            ' the wrong version ends as DifferentVersion, not OK.
            Me.Initialise()
            EH.DebugLog("Updated " & Me.FileName & " " & Me.FileStatus.ToString)
        Catch ex As Exception
            _FileStatus = FileStatuses.UpdateFailed
            _UpdateFailure = ex
            EH.Log(ex)
        Finally
            SetSynchStatus("")
            MainControllerVM.ViewModel.OnPropertyChanged(NameOf(MainControllerVM.ViewModel.UpdatingText))
            MainControllerVM.ViewModel.OnPropertyChanged(NameOf(MainControllerVM.ViewModel.MainInput))
            Threading.Thread.Sleep(100)
        End Try
    End Sub
    ''' <summary>
    ''' The file name is the last path segment of the address. For example, "a/b/Tool.zip" gives
    ''' "Tool.zip". Version stays empty, so the archive is saved as "Update\Tool.zip" under the
    ''' application folder.
    ''' </summary>
    Public Shared Sub UpdateFileNow(downloadSource As String)
        Dim filename As String = downloadSource.Substring(downloadSource.LastIndexOf("/")).TrimStart("/"c)
        Dim CheckFile As New CheckFileDetail With {.WWWZipFile = downloadSource, .FileName = filename, .LocalFolder = "Update"}
        CheckFile.UpdateFile()
    End Sub
    Private Function UpdateFile() As Boolean
        Try
            ' Naming is the same as in WWWZipFile: "Tool.2.1.zip" for a versioned entry and
            ' "Tool.zip" otherwise. The save location priority is the Test folder, then
            ' LocalFolder, then the application folder.
            Dim zipFileName As String = Path.GetFileNameWithoutExtension(FileName) & "." & Version & ".zip"
            If String.IsNullOrEmpty(Version) Then zipFileName = Path.GetFileNameWithoutExtension(FileName) & ".zip"
            Dim LocalFileName As String = EH.AppPath() & "\" & zipFileName
            If Not String.IsNullOrEmpty(LocalFolder) Then LocalFileName = EH.AppPath() & "\" & LocalFolder & "\" & zipFileName
            If TestDownload Then LocalFileName = EH.AppPath() & "\Test\" & zipFileName
            Try
                Try
                    ' A locked previous download is renamed with a timestamp suffix so that
                    ' DownloadFile can create the file fresh.
                    If IO.File.Exists(LocalFileName) Then IO.File.Delete(LocalFileName)
                Catch ex As Exception
                    My.Computer.FileSystem.RenameFile(LocalFileName, zipFileName & "." & Now.ToString("yyyyMMddHHmmss"))
                End Try
            Catch ex As Exception
                Throw New ApplicationException("Could not delete or rename file '" & LocalFileName & "'" & vbCrLf &
                                               "Unable to update " & FileName, ex)
            End Try
            Using webClient As New WebClient
                AddHandler webClient.DownloadProgressChanged, Sub(sender As Object, e As DownloadProgressChangedEventArgs) SetSynchStatus("Updating arbEvolve ... " & FileName)
                webClient.DownloadFile(WWWZipFile, LocalFileName)
            End Using
            Using archive As IO.Compression.ZipArchive = IO.Compression.ZipFile.OpenRead(LocalFileName)
                Dim extractTarget As String = LocalFile
                For Each entry As IO.Compression.ZipArchiveEntry In archive.Entries
                    Dim entryTarget As String = Nothing
                    ' With UseZipEntryNames, or with no LocalFile, each entry keeps its own
                    ' relative path under the application folder, checked by EntryPath. A
                    ' LocalFile ending in a backslash acts as a folder in the same way. In every
                    ' other case, all entries are extracted onto LocalFile itself.
                    If UseZipEntryNames OrElse String.IsNullOrEmpty(LocalFile) Then
                        entryTarget = EntryPath(EH.AppPath() & "\", entry.FullName)
                    ElseIf LocalFile.EndsWith("\") Then
                        entryTarget = EntryPath(LocalFile, entry.FullName)
                    End If
                    Try
                        Try
                            If UseZipEntryNames OrElse String.IsNullOrEmpty(LocalFile) Then
                                Dim entryFileName As String = entryTarget
                                ' ExtractToFile does not overwrite, so any existing target has to
                                ' be removed before extraction.
                                If IO.File.Exists(entryFileName) Then IO.File.Delete(entryFileName)
                                extractTarget = entryFileName
                            ElseIf LocalFile.EndsWith("\") Then
                                Dim entryFileName As String = entryTarget
                                If IO.File.Exists(entryFileName) Then IO.File.Delete(entryFileName)
                                extractTarget = entryFileName
                            Else
                                If IO.File.Exists(LocalFile) Then IO.File.Delete(LocalFile)
                            End If
                        Catch ex As Exception
                            ' A locked target is renamed out of the way, and the entry takes its name.
                            extractTarget = If(entryTarget, LocalFile)
                            My.Computer.FileSystem.RenameFile(extractTarget, Path.GetFileName(extractTarget) & "." & Now.ToString("yyyyMMddHHmmss"))
                        End Try
                    Catch ex As Exception
                        Throw New ApplicationException("Could not delete or rename file '" & LocalFile & "'" & vbCrLf &
                                                       "Unable to update " & FileName, ex)
                    End Try
                    Try
                        ' The single retry after one second gives a file that was just renamed or
                        ' released time to become free.
                        entry.ExtractToFile(extractTarget)
                    Catch ex As Exception
                        Threading.Thread.Sleep(1000)
                        entry.ExtractToFile(extractTarget)
                    End Try
                Next
            End Using
            Try
                Try
                    ' Archives extracted by entry name are kept beside the download. Any other
                    ' archive is deleted, or renamed if it stays locked.
                    If UseZipEntryNames Then Exit Try
                    IO.File.Delete(LocalFileName)
                Catch ex As Exception
                    Threading.Thread.Sleep(1000)
                    IO.File.Delete(LocalFileName)
                End Try
            Catch ex As Exception
                My.Computer.FileSystem.RenameFile(LocalFileName, zipFileName & "." & Now.ToString("yyyyMMddHHmmss"))
            End Try
        Catch ex As Exception
            ' Every failure above, including the wrapped delete and rename errors, surfaces as
            ' this exception with the download address. FileUpdate then retries once or records
            ' the failure.
            Throw New ApplicationException("Could not download file '" & FileName & "'" & vbCrLf &
                                           "You may need to speak to your IT department to get permission to download this file." & vbCrLf &
            "You can download the file from " & WWWZipFile, ex)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The base path gets a trailing separator so that a sibling such as "App2" cannot pass as
    ''' being inside "App". An entry such as "..\x.dll" resolves outside the base folder and is
    ''' rejected before anything is written.
    ''' </summary>
    Private Shared Function EntryPath(baseFolder As String, entryName As String) As String
        Dim basePath As String = Path.GetFullPath(baseFolder)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString) Then basePath &= Path.DirectorySeparatorChar
        Dim result As String = Path.GetFullPath(baseFolder & entryName)
        If Not result.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Zip entry '" & entryName & "' is outside the folder '" & basePath & "'")
        End If
        Return result
    End Function
    Private OnUpdated As CheckFileCollection.FileUpdated
    ''' <summary>
    ''' The owning collection's callback is always invoked, even after an exception, so the next
    ''' queued download can start.
    ''' </summary>
    Private Sub FileUpdated(ex As Exception)
        EH.DebugLog("FileUpdated " & Me.FileName)
        If Not ex Is Nothing Then
            EH.DebugLog(ex.Message)
        End If
        OnUpdated.Invoke(Me)
        EH.DebugLog("FileUpdated " & Me.FileName & "*")
    End Sub
    Public Const MissingFiles As String = "P:\Dropbox\Code\arbEvolve\arbEvolve\ArbMobile\bin\Debug\MissingFiles.txt"
End Class
Public Class CheckFileCollection
    Inherits List(Of CheckFileDetail)
    Public Delegate Sub FileUpdated(sender As CheckFileDetail)
    ''' <summary>
    ''' An obsolete list is never downloaded. It only counts and deletes the files it names.
    ''' </summary>
    Private ReadOnly Property IsObsolete As Boolean
    Public Sub New(isObsolete As Boolean)
        _IsObsolete = isObsolete
    End Sub
    ''' <summary>
    ''' HTML entries and any name not ending in "zip" are skipped. The zip archives are extracted by
    ''' their entry names into the application folder.
    ''' </summary>
    Public Sub New(files As List(Of webApi.CommonFile))
        _IsObsolete = False
        For Each file In files
            If file.fileName.ToLower.EndsWith("html") Then
                Continue For
            End If
            If file.fileName.ToLower.EndsWith("zip") Then
                Me.Add(New CheckFileDetail With {.FileName = file.fileName, .FileDate = file.fileDate, .WWWZipFolder = "CommonFiles", .UseZipEntryNames = True})
            End If
        Next
    End Sub
    Public Overloads Sub Add(fileName As String, core As Boolean, version As String, fileDate As Date?)
        Me.Add(New CheckFileDetail With {.FileName = fileName, .Core = core, .Version = version, .FileDate = fileDate})
    End Sub
    Public Sub Initialise()
        For Each CheckFile In Me
            CheckFile.Initialise()
            ' Archive upload runs only for current file lists, not obsolete ones.
            If Not Me.IsObsolete AndAlso EH.IsAccordPC Then CheckFile.AccordUploadFile()
        Next
    End Sub
    Public ReadOnly Property UpdatesPending As Integer
        Get
            ' An obsolete list always reports zero updates, and a current list always reports zero
            ' deletes.
            If Me.IsObsolete Then Return 0
            Dim result As Integer
            For Each CheckFile In Me
                If CheckFile.UpdatePending Then result += 1
            Next
            Return result
        End Get
    End Property
    Public ReadOnly Property DeletesPending As Integer
        Get
            If Not Me.IsObsolete Then Return 0
            Dim result As Integer
            For Each CheckFile In Me
                If CheckFile.DeletePending Then result += 1
            Next
            Return result
        End Get
    End Property
    Public Function Delete() As Integer
        If Not Me.IsObsolete Then Return 0
        EH.DebugLog("CheckFiles(True) obsoleteFiles start")
        Dim result As Integer
        For Each CheckFile In Me
            ' Status OK here means the obsolete file is present with the listed version. Only that
            ' file is deleted. Files that cannot be deleted are silently left and are not counted.
            If CheckFile.FileStatus = CheckFileDetail.FileStatuses.OK Then
                Try
                    IO.File.Delete(EH.AppPath() & "\" & CheckFile.FileName)
                    result += 1
                Catch ex As Exception
                End Try
            End If
        Next
        EH.DebugLog("CheckFiles(True) obsoleteFiles end")
        Return result
    End Function
    Private onUpdateComplete As Action
    Private onFileUpdated As FileUpdated
    Public Sub Update(updateComplete As Action, fileUpdated As FileUpdated)
        onUpdateComplete = updateComplete
        onFileUpdated = fileUpdated
        Update()
    End Sub
    ''' <summary>
    ''' Update is re-entered after each file finishes. It counts the files still in flight and tops
    ''' them up from the pending list, stopping once the count reaches five after a trigger. For
    ''' example, with seven pending files, the first pass starts five. Each completion starts
    ''' another, until nothing is in flight and nothing can start. At that point onUpdateComplete
    ''' runs.
    ''' </summary>
    Public Sub Update()
        If Me.IsObsolete Then
            onUpdateComplete.Invoke()
            Exit Sub
        End If
        Dim updateCount As Integer = 0
        For Each CheckFile In Me
            If CheckFile.FileStatus = CheckFileDetail.FileStatuses.Updating Then updateCount += 1
        Next
        EH.DebugLog("Updating " & updateCount.ToString & " of " & UpdatesPending.ToString)
        For Each CheckFile In Me
            If CheckFile.TriggerUpdate(AddressOf Update) Then updateCount += 1
            If updateCount >= 5 Then Exit For
        Next
        ' Failed files are never Updating and cannot be triggered again, so they do not stop the
        ' completion callback from firing.
        If updateCount = 0 Then onUpdateComplete.Invoke()
    End Sub
    ''' <summary>
    ''' This overload is passed to each file's TriggerUpdate. It reports the finished file and then
    ''' drives the next round of downloads.
    ''' </summary>
    Private Sub Update(sender As CheckFileDetail)
        If onFileUpdated IsNot Nothing Then
            EH.DebugLog("OnFileUpdated " & sender.FileName)
            onFileUpdated.Invoke(sender)
        Else
            EH.DebugLog("OnFileUpdated " & sender.FileName & " <null>")
        End If
        Me.Update()
    End Sub
End Class

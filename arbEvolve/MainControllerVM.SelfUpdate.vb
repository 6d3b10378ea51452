Imports System.ComponentModel
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports mivoNor
Imports evriLio
Imports devDept.Eyeshot
Imports System.Net.Http

Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel

#Region "Propertiess"

#End Region

#Region "Testing"
#End Region

#Region "Commands"
    ''' <summary>
    ''' Errors are logged rather than raised. A template change resets AllSurveyReports only when
    ''' the new path still exists, is not a "~" file and has one of the listed Word or Excel
    ''' extensions.
    ''' </summary>
    Private Sub ReportTemplate_Created(sender As Object, e As FileSystemEventArgs)
        Try
            ' The watcher can report a path that has already gone, such as a temporary file
            ' removed straight after it was created.
            If Not File.Exists(e.FullPath) Then Exit Sub
            ' Names starting with "~" are Office lock or temporary files, not templates.
            If Path.GetFileName(e.FullPath).StartsWith("~") Then Exit Sub
            ' The extension is lowercased, so ".DOCX" and ".docx" both match.
            Select Case Path.GetExtension(e.FullPath).ToLower
                Case ".doc", ".docx", ".dot", ".dotx", ".xls", ".xlsx", ".xlt", ".xltx", ".xlsm", ".xltm"
                    ' AllSurveyReports is rebuilt from the template folder on each read.
                    AllSurveyReportsReset()
            End Select
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
#Region "Synchronise"
    ''' <summary>
    ''' The backing command is built in SetupMembers from Synchronise, with SynchComplete as its
    ''' second delegate.
    ''' </summary>
    Public ReadOnly Property SynchroniseCommand As RelayCommand
        Get

            Return _SynchroniseCommand
        End Get
    End Property


    ''' <summary>
    ''' The full message is written to a timestamped text file beside the current survey's file, or
    ''' in the application folder when no survey is open. Short messages are also shown inline, and
    ''' long ones open the file.
    ''' </summary>
    Private Sub SynchroniseErrors(message As String, uploadType As String)
        ' CRLF is turned into LF first, so each line break counts once whichever form the server
        ' used. A trailing break adds one empty entry to the count.
        Dim lines() As String = message.Replace(vbCrLf, vbLf).Split(vbLf.ToCharArray)
        Dim outstr As String
        If CurrentSurvey Is Nothing Then
            outstr = EH.AppPath
        Else
            outstr = Path.GetDirectoryName(CurrentSurvey.SurveyFile)
        End If

        ' Directory names are returned without a trailing separator, so one is added before the
        ' file name is appended.
        If Not outstr.EndsWith("\") Then
            outstr &= "\"
        End If
        outstr &= "Synchronisation." & Now.ToString("yyyyMMddHHmmss") & ".txt"
        File.WriteAllText(outstr, message)
        ' More than five lines opens the saved file with its default program. For example, six
        ' error lines open the file, while three are shown in the message box.
        If lines.Count > 5 Then
            Process.Start(outstr)
            MsgBox("The " & uploadType & " has been uploaded, but " & lines.Count & " records could not be updated" & vbCrLf & "The synchronisation errors will be displayed in a separate window", MsgBoxStyle.Exclamation)
        Else
            MsgBox("The " & uploadType & " has been uploaded, but some records could not be updated:" & vbCrLf & message, MsgBoxStyle.Exclamation)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Built in SetupMembers from MergeSurveys, with SynchComplete as its second delegate.
    ''' </summary>
    Public ReadOnly Property MergeCommand As RelayCommand
        Get

            Return _MergeCommand
        End Get
    End Property

    Public Property ExportToDXFCommand() As RelayCommand
    Private Sub ExportToDWG()
        Try
            ' The current tree is deselected before the export.
            If _currentTree IsNot Nothing Then _currentTree.IsSelected = False
            ' If the map control has not been created yet, this path sets up a one-off handler and
            ' returns; the export then happens on the second call.
            If MapUI Is Nothing Then
                ' A map built here exports once its drawing has the view model; the drawing then
                ' waits for the plan to load and its trees to be plotted before it saves.
                LoadMapUI()
                ' The handler is declared as Nothing first so that the lambda can refer to itself
                ' and remove its own subscription.
                Dim exportWhenBound As DependencyPropertyChangedEventHandler = Nothing
                exportWhenBound = Sub(sender, e)
                                      ' It unsubscribes before calling ExportToDWG again, so later
                                      ' DataContext changes do not start further exports.
                                      RemoveHandler _mapUI.DataContextChanged, exportWhenBound
                                      ExportToDWG()
                                  End Sub
                AddHandler _mapUI.DataContextChanged, exportWhenBound
                ShowMap = True
                Exit Sub
            End If
            Map.ExportToDXF()
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Private Sub ExportToKeyTree()
        Try
            KeyTree.Export(CurrentSurvey)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Mouse point changes are listed but deliberately ignored. Plotting state drives the map and
    ''' tree panels, and GPS values are copied into Settings.
    ''' </summary>
    Private Sub _Map_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _Map.PropertyChanged
        Select Case e.PropertyName
            Case "CurrentMousePoint"
            Case "CurrentMousePointText"
            Case "ShowPlotting"
                AutoShowMap(Map.ShowPlotting)
            Case "GPSMessage"
                Settings.GPSLog(_Map.GPSMessage)
            Case "Satellites"
                Settings.Satellites = _Map.Satellites
            Case "Location"
                Settings.Location = ViewModel.Map.Location
        End Select
    End Sub
    ''' <summary>
    ''' autoHiding records that this method hid the tree editor. When plotting stops, the editor is
    ''' shown again only if this method was the one that hid it.
    ''' </summary>
    Private Sub AutoShowMap(show As Boolean)
        If show Then
            ' Woodland, hedge and group outlines, and objects drawn through their points, take
            ' several clicks; anything else is placed by one.
            Map.IsPointMode = _currentTree Is Nothing OrElse Not (_currentTree.IsWoodlandOrHedge OrElse _currentTree.IsMultiPoint)
            ShowMap = True
            If My.Settings.AutoHideTreeToPlot Then
                ShowTreeEdit = False
                autoHiding = True
            End If
        Else
            If autoHiding And Not Map.ShowPlotting Then
                ShowTreeEdit = True
                autoHiding = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' This is the work delegate of tbwCommonFiles. The API call is blocked on with .Result, and
    ''' each refreshed file is passed to the CheckFileDetail overload.
    ''' </summary>
    Private Sub GetCommonFiles()
        LogProgress("GetCommonFiles")
        Try
            Dim files As List(Of webApi.CommonFile) = api.GetCommonFiles(Settings.LicenseKey).Result
            Dim checkFiles As New CheckFileCollection(files)
            checkFiles.Update(Sub() GetCommonFilesComplete(), AddressOf GetCommonFiles)
        Catch ex As Exception
            ' The inner exception chain is searched for an HttpRequestException, which marks a
            ' network failure. That case skips logging. Every path still reaches
            ' GetCommonFilesComplete, so startup continues without the files.
            Dim inner As Exception = ex
            Do While inner IsNot Nothing
                If TypeOf inner Is HttpRequestException Then
                    GetCommonFilesComplete()
                    Return
                End If
                inner = inner.InnerException
            Loop
            EH.Log(ex)
            GetCommonFilesComplete()
        End Try
    End Sub
    ''' <summary>
    ''' Both sides are lowercased, so the match ignores case. Refreshing the dictionary archive
    ''' reloads the common typo list.
    ''' </summary>
    Private Sub GetCommonFiles(file As CheckFileDetail)
        Select Case file.FileName.ToLower
            Case "aEDictionary.zip".ToLower
                TreeComment.InitialiseCommonTypos()
        End Select
    End Sub
    ''' <summary>
    ''' Template loading and the licence check are started only after the common files step, whether
    ''' that step succeeded or failed.
    ''' </summary>
    Private Sub GetCommonFilesComplete()
        LogProgress("GetCommonFilesComplete")
        tbwLoadSurveyTemplates.TriggerWork()
        tbwCheckLicense.TriggerWork()
        Try
            InitialiseExcelTemplates()
        Catch ex As Exception
            ' The logging is run as a separate task, which keeps it out of the completion path.
            TimedBackgroundWorker.RunTaskAsync("Initialise errorhandling", Sub() EH.Log(ex))
        End Try
    End Sub
    Private Sub GetCommonFiles(ex As Exception)
        EH.Log(ex)
    End Sub

    ''' <summary>
    ''' Processor, BIOS and machine details are sent to the licence service as tab-separated "key
    ''' value" lines. The reply is stored in My.Settings, so a failed call falls back to the last
    ''' saved reply.
    ''' </summary>
    Private Sub CheckLicense()
        Dim serialNo As String = ""
        Dim SBiosVersion As String = ""
        Dim processorId As String = ""
        ' Each hardware query has its own Try, so a failed query leaves its value empty and the
        ' rest is still sent.
        Try
            Dim mgtObjectSearch As New Management.ManagementObjectSearcher("root\CIMV2", "SELECT ProcessorId, Name FROM Win32_Processor")
            ' On a machine with more than one processor entry, the last one read is kept.
            For Each obj As Management.ManagementObject In mgtObjectSearch.Get()
                processorId = obj("ProcessorId").ToString & ": " & obj("Name").ToString
            Next
            mgtObjectSearch.Dispose()
        Catch ex As Exception
        End Try
        Try
            Dim mgtObjectSearch As New Management.SelectQuery("Win32_bios")
            Dim oPQuery As New Management.ManagementObjectSearcher(mgtObjectSearch)
            Dim pcInfo As Management.ManagementObject = New Management.ManagementObject
            For Each pcInfo In oPQuery.Get()
                For Each moProperty As Management.PropertyData In pcInfo.Properties
                Next
                serialNo = pcInfo("serialnumber").ToString
                SBiosVersion = pcInfo("version").ToString
            Next
            oPQuery.Dispose()
        Catch ex As Exception
        End Try
        Dim ver As FileVersionInfo = FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location)
        Dim logFunc As New mivoNor.GarreLia.wsGarreLia
        Dim os As New StringBuilder
        os.Append($"Application{vbTab}{ver.ProductName}{vbCrLf}")
        os.Append($"LicenseKey{vbTab}{Settings.LicenseKey}{vbCrLf}")
        os.Append($"SerialNo{vbTab}{serialNo}{vbCrLf}")
        os.Append($"BiosVer{vbTab}{SBiosVersion}{vbCrLf}")
        os.Append($"PCName{vbTab}{My.Computer.Name}{vbCrLf}")
        os.Append($"UserName{vbTab}{EH.GetUserName}{vbCrLf}")
        os.Append($"Processor{vbTab}{processorId}{vbCrLf}")
        os.Append($"Screen{vbTab}{System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.ToString}{vbCrLf}")
        os.Append($"Version{vbTab}{EH.FullAppVersion}{vbCrLf}")
        os.Append($"Path{vbTab}{EH.AppPath}{vbCrLf}")

        Try
            ' Any exception from the service call skips the save and reuses the stored response.
            licenseResponse = logFunc.CheckLicenseVersion(os.ToString)
            CheckLicenseResponse = licenseResponse.LicenseResponse
            Try
                My.Settings.LicenseResponse = CheckLicenseResponse
                My.Settings.Save()
            Catch ex2 As Exception
                EH.Log(ex2, EH.eErrorLogging.NotSpecified Or EH.eErrorLogging.LogAccord)
            End Try
        Catch ex As Exception
            CheckLicenseResponse = My.Settings.LicenseResponse
        End Try
    End Sub
    ''' <summary>
    ''' This is the completion of tbwCheckLicense. A reply beginning with "*" is shown without its
    ''' asterisks and ends the process. For example, "*Expired" shows "Expired" and exits.
    ''' </summary>
    Private Sub CheckLicense(ex1 As Exception)
        If CheckLicenseResponse > "" Then
            MsgBox(CheckLicenseResponse.TrimStart("*".ToCharArray))
            If CheckLicenseResponse.StartsWith("*") Then End
        End If
        If licenseResponse Is Nothing Then Return
        ' For each version with a download source: an empty message asks the default question, and
        ' a message ending in "?" allows No to skip the update. Any other message ends the
        ' application on No. Return stops the whole loop.
        For Each ver In licenseResponse.Versions
            If ver.DownloadSource > "" Then
                Try
                    If ver.UpdateMessage = "" Then
                        If EH.MsgBox("There is a new version of arbEvolve available." & vbCrLf & "Would you like to update?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Return
                    ElseIf ver.UpdateMessage.EndsWith("?") Then
                        If EH.MsgBox(ver.UpdateMessage, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Return
                    Else

                        If EH.MsgBox(ver.UpdateMessage, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then End
                    End If
                    ' AppPath is used without a trailing separator, so the downloaded files go
                    ' into an Update subfolder.
                    Dim UpdateFolder As String = EH.AppPath & "\Update\"
                    ViewModel.SetSynchStatus("Updating arbEvolve ...")
                    ' DoEvents lets the status text paint before the download blocks.
                    DoEvents()
                    If Not Directory.Exists(UpdateFolder) Then Directory.CreateDirectory(UpdateFolder)
                    CheckFileDetail.UpdateFileNow(ver.DownloadSource)
                    ' This throw is caught below and logged, and the loop then moves on to the
                    ' next version.
                    If Not File.Exists(UpdateFolder & "arbEvolve.exe") Then Throw New ValidationException("Could not download the latest version - please try again later")
                    Do While EH.RunningMultipleInstances()
                        If MsgBox("Please close other instances of arbEvolve before updating", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Return
                    Loop
                    ' The downloaded copy is started with "/update" and this process ends, so the
                    ' new copy can replace the current files.
                    Process.Start(UpdateFolder & "arbEvolve.exe", "/update")
                    End
                Catch ex As Exception
                    EH.Log(New ApplicationException("The application failed while attempting to update" & vbCrLf & ex.Message, ex))
                End Try
            End If
        Next
    End Sub
    ''' <summary>
    ''' This runs from the Update folder. CurrentFolder is its parent, for example "C:\App\" when
    ''' AppPath is "C:\App\Update". Files other than .zip are backed up to Previous, deleted and
    ''' copied over, and then the main program restarts with "/updated".
    ''' </summary>
    Public Shared Sub UpdateVersion()
        EH.DebugLog("Begin update")
        Dim UpdateFolder As String = EH.AppPath & "\"
        Dim CurrentFolder As String = EH.AppPath.Substring(0, EH.AppPath.LastIndexOf("\") + 1)
        Dim PrevFolder As String = UpdateFolder & "Previous\"
        If Not Directory.Exists(PrevFolder) Then Directory.CreateDirectory(PrevFolder)
        ' Only files that are about to be replaced are backed up. The backup is deleted first
        ' because File.Copy does not overwrite.
        For Each from In Directory.GetFiles(UpdateFolder)
            If Not from.ToLower.EndsWith(".zip") Then
                Dim f As String = Path.GetFileName(from)
                EH.DebugLog("Previous " & PrevFolder & f)
                If File.Exists(PrevFolder & f) Then File.Delete(PrevFolder & f)
                If File.Exists(CurrentFolder & f) Then File.Copy(CurrentFolder & f, PrevFolder & f)
            End If
        Next
        ' The exiting process gets up to about three seconds before the user is asked to close
        ' other instances.
        If EH.RunningMultipleInstances() Then Thread.Sleep(1000)
        If EH.RunningMultipleInstances() Then Thread.Sleep(1000)
        If EH.RunningMultipleInstances() Then Thread.Sleep(1000)
        Do While EH.RunningMultipleInstances()
            If MsgBox("Please close other instances of arbEvolve before updating", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Return
        Loop
        Try
            ' All targets are deleted before any copy runs, because File.Copy throws if the target
            ' exists.
            For Each from In Directory.GetFiles(UpdateFolder)
                If Not from.ToLower.EndsWith(".zip") Then
                    Dim f As String = Path.GetFileName(from)
                    EH.DebugLog("Delete " & CurrentFolder & f)
                    If File.Exists(CurrentFolder & f) Then File.Delete(CurrentFolder & f)
                End If
            Next
            For Each from In Directory.GetFiles(UpdateFolder)
                If Not from.ToLower.EndsWith(".zip") Then
                    Dim f As String = Path.GetFileName(from)
                    EH.DebugLog("Copy " & UpdateFolder & f & " to " & CurrentFolder & f)
                    File.Copy(UpdateFolder & f, CurrentFolder & f)
                End If
            Next
            EH.DebugLog("Restart")
            Process.Start(CurrentFolder & "arbEvolve.exe", "/updated")
        Catch ex As Exception
            EH.Log(ex)
            ' Every file in Previous is restored, including any left there from earlier updates.
            ' Then the old program starts and this process ends.
            For Each from In Directory.GetFiles(PrevFolder)
                Dim f As String = Path.GetFileName(from)
                If File.Exists(CurrentFolder & f) Then File.Delete(CurrentFolder & f)
                File.Copy(PrevFolder & f, CurrentFolder & f)
            Next
            EH.MsgBox("The application could not update. Please try later.", MessageBoxImage.Information)
            Process.Start(CurrentFolder & "arbEvolve.exe")
            End
        End Try
    End Sub

#Region "Testing"
    ''' <summary>
    ''' Set-up runs once per process because of the Static flag. Each survey is queued five times.
    ''' Each run opens the next queued survey, and TestFeedback triggers the following run until the
    ''' queue is empty.
    ''' </summary>
    Private Sub TestingWork()
        Static bRunTest As Boolean = False
        If Not bRunTest Then
            bRunTest = True
            Testing.IsTesting = True
            TestLog("=============================================================================================================")
            Dim pc As New Devices.ComputerInfo
            TestLog("OS: " & pc.OSFullName)
            ' Bytes are converted to megabytes. For example, 8589934592 gives "8,192".
            TestLog("RAM: " & (pc.TotalPhysicalMemory / (1024 * 1024)).ToString("#,##0"))

            Dim mgtObjectSearch As New Management.ManagementObjectSearcher("root\CIMV2", "SELECT ProcessorId, Name FROM Win32_Processor")
            For Each obj As Management.ManagementObject In mgtObjectSearch.Get()
                TestLog("Processor: " & obj("Name").ToString)
            Next
            mgtObjectSearch.Dispose()

            testSurveys = New Survey.Collection
            AddHandler Testing.TestFeedback, AddressOf TestFeedback
            For i As Integer = 1 To 5
                For Each b As Survey In Surveys
                    testSurveys.Add(b)
                Next
            Next
        End If
        swTest = New Stopwatch
        swTest.Start()
        ' The exception reaches the TestingWork(Exception) completion, which shows its message.
        If testSurveys.Count = 0 Then Throw New ValidationException("Failed to load test surveys - please try again")

        Dim nextSurvey As Survey = testSurveys.Item(0)
        testSurveys.Remove(nextSurvey)
        currentTestScript = nextSurvey.FileName
        CurrentSurvey = nextSurvey
        TestLog("Open survey")
        ShowMap = True
    End Sub
    Private Sub TestFeedback(message As String)
        If message = "Complete" Then
            If testSurveys.Count > 0 Then
                tbwTesting.TriggerWork()
            Else
                EH.MsgBox("Test Complete", MessageBoxImage.Information)
            End If
        Else
            TestLog(message)
        End If
    End Sub
    Private Sub TestingWork(ex As Exception)
        If ex IsNot Nothing Then MsgBox(ex.Message)
    End Sub
    ''' <summary>
    ''' Each entry records the milliseconds since the previous entry, then restarts the timer.
    ''' AppendAllText creates the daily log file but not the Test folder.
    ''' </summary>
    Private Sub TestLog(action As String)
        swTest.Stop()
        Dim outStr As String = Now.ToString("HH:mm:ss") & vbTab & swTest.ElapsedMilliseconds.ToString() & vbTab & currentTestScript & " " & action
        Debug.Print(outStr)
        File.AppendAllText(EH.AppPath & "\Test\" & My.Computer.Name & "_Times" & Now.ToString("yyyyMMdd") & ".log", outStr & vbCrLf)
        swTest = New Stopwatch
        swTest.Start()
    End Sub
#End Region
End Class

' Sets up the application's main view model: it upgrades per-user settings after a version change,
' adds assembly binding redirects to the executable's configuration, and starts the background
' workers. The shared Initialise stores the main window, builds the view model and, once the
' window has loaded, runs the instance Initialise on a background task. That instance method runs
' in two passes. The first pass reads the executable's applicationSettings, sets the data context
' and starts the file update. The update's completion callback calls Initialise again, and the
' second pass loads static data, the survey folder and the current user.
Imports mivoNor
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Threading
Imports System.Threading
Imports System.Windows

Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel

    ''' <summary>
    ''' The order of steps matters: settings are upgraded and the runtime section is written before
    ''' SetupMembers runs, and the dispatcher is captured before any background worker is started.
    ''' </summary>
    Public Sub New()
        mivoNor.ACStopWatch.Log("Initialising MainControllerVM")
        AddHandler mivoNor.XmlDataFile.Saving, AddressOf OnSaving
        ''
        '' Version management
        ''
        If My.Settings.PrivateSettingsNeedUpdating Then
            Try
                ' Collects the version-named folders that sit beside the current user config
                ' folder, so that the upgrade log line can show which earlier versions existed.
                Dim VersionList As String
                Try
                    Dim CurrentVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ToString
                    Dim userConfig = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)
                    Dim folderinfo = New System.IO.FileInfo(userConfig.FilePath).Directory

                    For Each di In folderinfo.Parent.GetDirectories
                        ' A folder name that is not a valid version makes the constructor throw,
                        ' which ends the scan; the catch then appends the exception message to the
                        ' list instead.
                        Dim ver = New System.Version(di.Name)
                        If ver IsNot Nothing Then VersionList &= vbCrLf & ver.ToString
                    Next
                Catch ex As Exception
                    VersionList &= vbCrLf & ex.Message
                End Try


                Try
                    ' Upgrade copies the previous version's user settings into the current ones; a
                    ' ConfigurationErrorsException here means a stored settings file could not be
                    ' read.
                    My.Settings.Upgrade()
                Catch ex As System.Configuration.ConfigurationErrorsException
                    'An unexpected error occurred while saving a configuration file, such as the user.config or applications.config files.
                    'https://learn.microsoft.com/en-us/dotnet/desktop/winforms/advanced/how-to-recover-from-corrupted-user-settings?view=netframeworkdesktop-4.8

                    For Each p In My.Settings.Providers
                        Dim prov As System.Configuration.IApplicationSettingsProvider
                        prov = CType(p, System.Configuration.IApplicationSettingsProvider)

                        Dim providerType As Type
                        providerType = prov.GetType()

                        Dim localFileNameField As System.Reflection.FieldInfo

                        ' Reads the provider's private field holding the previous local config
                        ' file name, so that a damaged file can be swapped for its ".backup" copy
                        ' before Upgrade is tried again.
                        localFileNameField = providerType.GetField("_prevLocalConfigFileName", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)

                        Dim localFileName = localFileNameField.GetValue(prov).ToString

                        If System.IO.File.Exists(localFileName & ".backup") Then
                            System.IO.File.Delete(localFileName)
                            My.Computer.FileSystem.RenameFile(localFileName & ".backup", System.IO.Path.GetFileName(localFileName))
                            My.Settings.Upgrade()
                        End If

                    Next

                End Try

                My.Settings.PrivateSettingsNeedUpdating = False
                ' GetPreviousVersion returns Nothing when no earlier SettingVersion was stored,
                ' and the message then reports 'unknown' as the source.
                Dim prev = My.Settings.GetPreviousVersion("SettingVersion")
                If prev IsNot Nothing Then
                    EH.Log(New ApplicationException("Upgraded settings from " & prev.ToString & " to " & EH.AppVersion & vbCrLf & VersionList), EH.eErrorLogging.LogAccord)
                Else
                    EH.Log(New ApplicationException("Upgraded settings from 'unknown' to " & EH.AppVersion & vbCrLf & VersionList), EH.eErrorLogging.LogAccord)
                End If

                My.Settings.SettingVersion = EH.AppVersion
                My.Settings.Save()
            Catch ex As Exception
                ' Allows two tries across starts. The first failure sets
                ' PrivateSettingsTriedUpdating and logs the error. A second failure clears both
                ' flags, so later starts stop trying to upgrade, and it logs nothing.
                If My.Settings.PrivateSettingsTriedUpdating = True Then
                    My.Settings.PrivateSettingsNeedUpdating = False
                    My.Settings.PrivateSettingsTriedUpdating = False
                    My.Settings.Save()
                Else
                    My.Settings.PrivateSettingsTriedUpdating = True
                    My.Settings.Save()
                    EH.Log(New ApplicationException("Unable to copy settings from the previous version of arbEvolve", ex))
                End If
            End Try
        End If
        ' Opens the executable's own configuration file rather than the per-user file that was
        ' used above.
        Dim config = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None)

        Try
            Dim runtimeSection = config.Sections.Item("runtime")
            ' The runtime section is written only when it is absent or has no raw XML, so a
            ' section that already has content is left as it is.
            If runtimeSection Is Nothing OrElse String.IsNullOrEmpty(runtimeSection.SectionInformation.GetRawXml()) Then
                Dim sectionIsMissing = runtimeSection Is Nothing
                If runtimeSection Is Nothing Then
                    runtimeSection = New System.Configuration.IgnoreSection()
                End If
                ' Add the XML node to the section.
                Dim stringBuilder As System.Text.StringBuilder = New System.Text.StringBuilder()
                stringBuilder.AppendLine("<runtime>")
                stringBuilder.AppendLine("<assemblyBinding xmlns=""urn:schemas-microsoft-com:asm.v1"">")
                stringBuilder.AppendLine("<dependentAssembly>")
                stringBuilder.AppendLine("<assemblyIdentity name=""System.Runtime.CompilerServices.Unsafe"" publicKeyToken=""b03f5f7f11d50a3a"" culture=""neutral"" />")
                stringBuilder.AppendLine("<bindingRedirect oldVersion=""0.0.0.0-5.0.0.0"" newVersion=""5.0.0.0"" />")
                stringBuilder.AppendLine("</dependentAssembly>")
                stringBuilder.AppendLine("<dependentAssembly>")
                stringBuilder.AppendLine("<assemblyIdentity name=""System.Text.Json"" publicKeyToken=""cc7b13ffcd2ddd51"" culture=""neutral"" />")
                stringBuilder.AppendLine("<bindingRedirect oldVersion=""0.0.0.0-5.0.0.1"" newVersion=""5.0.0.1"" />")
                stringBuilder.AppendLine("</dependentAssembly>")
                stringBuilder.AppendLine("</assemblyBinding>")
                stringBuilder.Append("</runtime>")
                ' SetRawXml replaces the section content with the two binding redirects. Add is
                ' needed only for a newly created section, because an existing one is already
                ' registered, and Save then writes the file to disk.
                runtimeSection.SectionInformation.SetRawXml(stringBuilder.ToString())
                If sectionIsMissing Then
                    config.Sections.Add("runtime", runtimeSection)
                End If
                config.Save()
            End If
        Catch ex As Exception
            EH.Log(ex, EH.eErrorLogging.LogAccord)
        End Try
        EH.DebugLog("==========================================================================================")
        SetSynchStatus("Initialising arbEvolve")

        ' Captures the dispatcher of the thread that builds the view model; the shared Initialise
        ' has just recorded that thread as EH.UIThread. CommonBackgroundWorker uses this
        ' dispatcher to marshal work back to it.
        dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        CommonBackgroundWorker.Dispatcher = dispatcher
        SetupMembers()
        tbwEH.TriggerWork()

        ' Reloading the files from the earlier session runs on a background task, so it does not
        ' hold up construction.
        TimedBackgroundWorker.RunTaskAsync("Main_LoadFilesFromEarlier", Sub()
                                                                            EH.LoadFilesFromEarlier()
                                                                        End Sub)
        Survey.OpenSurvey = New System.EventHandler(AddressOf OpenSurvey)

    End Sub

    Public Sub DoEvents()
        ' Invoking an empty delegate at ContextIdle priority blocks until the dispatcher has
        ' processed all queued work of higher priority, which lets pending UI updates run.
        dispatcher.Invoke(Sub()

                          End Sub, DispatcherPriority.ContextIdle)
    End Sub

    Public Shared Sub Initialise(item As MainWindow)
        EH.MainWindow = item
        EH.UIThread = System.Threading.Thread.CurrentThread
        EH.DebugLog("Initialise start")
        ' The main window is also used as the lock object for XmlDataFile.
        MainWindow_Lock = item

        XmlDataFile.Lock = item
        ViewModel = New MainControllerVM
        BaseDialogVM.OwnerWindow = item
        EH.DebugLog("Initialise end")
        If My.Settings.TestScript Then
            ViewModel.tbwTesting.TriggerWork()
        End If
        MainArbEvolve.ViewModel = ViewModel

        ' Initialise is deferred until the window's Loaded event and then runs on a background
        ' task, so the window appears before settings, updates and static data are processed.
        AddHandler MainWindow_Lock.Loaded,
                    Sub()
                        InstantBackgroundWorker.RunTaskAsync(Nothing,
                                                             Sub()
                                                                 ViewModel.Initialise()
                                                             End Sub)
                    End Sub
    End Sub

    Public Sub Initialise()
        Try
            ' The static counter survives between calls. When it is 0 the call is the first pass;
            ' after the update it is 1 and the call runs the second pass.
            Static called As Integer = 0
            If called = 0 AndAlso EH.RunningMultipleInstances Then
                ' DefaultButton2 makes No the default answer, and choosing No ends the whole
                ' process at once.
                If MsgBox("You are already running arbEvolve." & vbCrLf &
                                                "If you start another copy then you may lose changes you make." & vbCrLf &
                                                "Do you want to continue?", vbYesNo + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.Exclamation) = vbNo Then
                    End
                End If
            End If
            ' Once the second pass has completed, every later call returns here, including the
            ' call from UpdateFiles.
            If _Initialised Then ' Only do the basic stuff once
                Exit Sub
            End If
            LogProgress("Initialise")
            If called = 0 Then
                Dim configSettings = New Dictionary(Of String, String)
                Dim configPath = EH.AppPath & "\arbEvolve.exe.Config"
                If System.IO.File.Exists(configPath) Then
                    Try
                        Dim configXml As New System.Xml.XmlDocument
                        configXml.Load(configPath)
                        Dim settingNodes = configXml.GetElementsByTagName("applicationSettings")
                        Dim r As System.Xml.XmlNode = settingNodes.Item(0)
                        ' Walks each child of the first applicationSettings element, and within it
                        ' each setting node. For each setting it takes the name attribute and the
                        ' text of that setting's child nodes. When a name appears more than once,
                        ' the first value is kept. A bad setting is skipped, and a file that
                        ' cannot be loaded leaves the dictionary holding whatever was read before
                        ' the failure.
                        For Each y As System.Xml.XmlNode In r
                            For Each s As System.Xml.XmlNode In y.ChildNodes
                                Try
                                    Dim settingName = XmlDataFile.GetAttribute(s, "name")
                                    For Each h As System.Xml.XmlNode In s.ChildNodes
                                        Dim settingValue = h.InnerText
                                        If Not configSettings.ContainsKey(settingName) Then
                                            configSettings.Add(settingName, settingValue)
                                        End If
                                        Debug.WriteLine(settingName & ":" & settingValue)
                                    Next

                                Catch ex As Exception

                                End Try
                            Next
                        Next


                    Catch ex As Exception

                    End Try
                End If
                BaseVM.arbEvolveSettings.appExeConfigSettings = configSettings

                arbDBStatic.Initialise(Settings)
                MainWindow_Lock.DataContext = Me

                called = 1

                ' Starts the file update. FileUpdated is called for each file, and the completion
                ' lambda calls Initialise again to run the second pass. The Exit Sub below stops
                ' the rest of Initialise from running before the update has finished.
                Call SystemUpdateVM.UpdateFiles(Sub()
                                                    Initialise()
                                                End Sub,
                                                AddressOf Me.FileUpdated)
                Exit Sub

            End If
            If EH.IsAccordPC Then
                OnPropertyChanged("CompanyLogo")
            End If
            ' XmlDataFile is given a delegate rather than initialised settings, so it can call
            ' Settings.Initialise when it needs them.
            XmlDataFile.InitialiseSettings =
                    Sub()
                        Settings.Initialise()
                    End Sub
            XmlDataFile.OrganisationKey = Settings.OrganisationKey
            LogProgress($"Initialise OrganisationKey={XmlDataFile.OrganisationKey}")
            XmlDataFile.LoadStatic(aEStatic.ArbStaticData)
            Try
                XmlDataFile.SurveyFolder = Settings.SurveyFilesLocation
                LogProgress($"Initialise SurveyFolder={XmlDataFile.SurveyFolder}")
            Catch ex As FileNotFoundException
                SurveyFolderNeedsSetting = True
            End Try
            CurrentUser = aEStatic.ArbStaticData.Users.ItemByUserID(EH.GetUserName)

            tbwCommonFiles.TriggerWork()
            ' The flag is set only after everything above has succeeded. After any logged
            ' exception it stays False, so the next call repeats the second pass.
            _Initialised = True
            If Not String.IsNullOrWhiteSpace(MainWindow.InitialiseDisplayMessage) Then
                EH.MsgBox(MainWindow.InitialiseDisplayMessage, MessageBoxImage.Information)
            End If
        Catch ex As XmlDataFile.MissingStaticException
            EH.Log(ex)
            SetSynchStatus("")
            End
        Catch ex As Exception
            EH.Log(ex)
            SetSynchStatus("")
        End Try
    End Sub

    Private Sub FileUpdated(file As CheckFileDetail)
        EH.DebugLog("FileUpdated_Main " & file.FileName)
        ' Counts failed files for UpdateFiles, and refreshes the bound pending-updates text after
        ' each file.
        If file.FileStatus = CheckFileDetail.FileStatuses.UpdateFailed Then filesFailedToUpdate += 1
        OnPropertyChanged("UpdatingText")

    End Sub

    Private Sub EH_Initialise()
        Try
            Dim appVersion = EH.AppVersion(EH.AppPath & "\arbEvolve.exe")
            Dim modelVersion = EH.AppVersion(EH.AppPath & "\mivoNor.dll")
            Dim uiVersion = EH.AppVersion(EH.AppPath & "\evriLio.dll")
            Dim ver = ""
            ' When all three file versions match, that single version is used. Otherwise each is
            ' tagged; for example, an exe version A with dll versions B and A gives "X:A/M:B/U:A".
            ' Any failure leaves FullAppVersion unchanged.
            If appVersion = modelVersion And appVersion = uiVersion Then
                ver = appVersion
            Else
                ver = ver & "X:" & appVersion
                ver = ver & "/M:" & modelVersion
                ver = ver & "/U:" & uiVersion
            End If
            EH.FullAppVersion = ver
            EH.FullAppVersion = ver


        Catch ex As Exception

        End Try

    End Sub

    Public ReadOnly Property IsTablet As Boolean
        Get
            Return XmlDataFile.IsTablet
        End Get
    End Property

    Public Shared Property SurveyFolderNeedsSetting As Boolean

    Public ReadOnly Property CompanyLogo As System.Windows.Media.Imaging.BitmapImage
        Get
            ' LogoFolder is checked as a file path, and when no file is there the binding receives
            ' Nothing.
            If System.IO.File.Exists(XmlDataFile.LogoFolder) Then
                Return New System.Windows.Media.Imaging.BitmapImage(New Uri(XmlDataFile.LogoFolder))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property UpdatingText As String
        Get
            EH.DebugLog("Updating arbEvolve ..." & SystemUpdateVM.CurrentFiles.UpdatesPending.ToString & " files being updated")
            ' With 0 pending updates the text is empty. With 3 it is "Updating arbEvolve ..."
            ' followed by a line break and "3 files being updated".
            If SystemUpdateVM.CurrentFiles.UpdatesPending = 0 Then
                Return ""
            Else
                Return "Updating arbEvolve ..." & vbCrLf & SystemUpdateVM.CurrentFiles.UpdatesPending.ToString & " files being updated"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reports the count of failed files gathered by FileUpdated, then calls Initialise, which
    ''' returns at once if the second pass has already finished.
    ''' </summary>
    Private Sub UpdateFiles(ex As Exception)
        If filesFailedToUpdate > 0 Then
            EH.Log(New ApplicationException("There are " & filesFailedToUpdate & " files that could not be updated. Please Try again. If the problem persists please contact arbEvolve."))
        End If
        Initialise()
        ' Retries the survey folder that failed in Initialise and loads the surveys once it is
        ' set.
        If SurveyFolderNeedsSetting Then
            SurveyFolderNeedsSetting = False
            XmlDataFile.SurveyFolder = Settings.SurveyFilesLocation
            LoadSurveys()
        End If

        ViewModel.SetSynchStatus("")
        ViewModel.OnPropertyChanged("MainInput")
        ' A non-null exception from the update is logged; otherwise the user is told that the
        ' update succeeded.
        If ex IsNot Nothing Then
            EH.Log(ex)
        Else
            EH.MsgBox("arbEvolve has been updated", MessageBoxImage.Information)
        End If
    End Sub

End Class

' Provides the shared base for the application's view models: change notification, a busy and
' synchronisation status, and access to one shared data reference, web API object, current user
' and settings object. The shared constructor takes the static reference, hooks its
' PropertyChanged event and loads both zoom levels into it. From then on, zoom changes made
' through that reference are written back to user settings. The nested arbEvolveSettings class is
' created lazily by the Settings property and registered as the global aESettings instance. It
' maps each setting onto My.Settings, saving on every write, and resolves the survey, template and
' photo folders from public, private and default locations.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Every derived view model shares the static members below, so a value set through one instance
''' (current user, settings, zoom) is seen by all others.
''' </summary>
Public Class BaseVM
    Implements INotifyPropertyChanged
    Implements mivoNor.ISharePropertyChanged

#Region "Constructor"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Runs once per process, before any instance or shared member is first used.
    ''' </summary>
    Shared Sub New()
        ' Because _ref is declared WithEvents, this assignment attaches _ref_PropertyChanged. Any
        ' change notification that the two assignments below cause is therefore handled
        ' immediately.
        _ref = mivoNor.arbDBStatic.Ref
        ' Restores the saved zoom levels into the shared reference so every view starts at the
        ' last used scale.
        _ref.LayoutTransform = My.Settings.Zoom
        _ref.LayoutTransformKeyboard = My.Settings.ZoomKeyboard
    End Sub

#End Region

#Region "Busy"

    'Is Busy indicator
    Private _isBusy As Boolean
    Public Property IsBusy() As Boolean
        Get
            Return _isBusy
        End Get
        Set(ByVal value As Boolean)
            _isBusy = value
            OnPropertyChanged("IsBusy")
        End Set
    End Property
    Private _isBusyMessage As String
    Public Property IsBusyMessage() As String
        Get
            Return _isBusyMessage
        End Get
        Set(value As String)
            _isBusyMessage = value
            OnPropertyChanged("IsBusyMessage")
        End Set
    End Property

    ''' <summary>
    ''' Clearing the status with an empty message turns off both IsBusy and IsSynchronising in one
    ''' call.
    ''' </summary>
    Protected Sub SynchComplete()
        SetSynchStatus("")
    End Sub
    ''' <summary>
    ''' A message that is Nothing, empty or whitespace means "not busy". For example,
    ''' SetSynchStatus("Uploading") sets IsBusy and IsSynchronising to True and SynchStatus to
    ''' "Uploading", while SetSynchStatus("  ") sets both flags to False. IsBusyMessage is not
    ''' touched here.
    ''' </summary>
    Protected Sub SetSynchStatus(message As String)
        Debug.Print("Setting Synch Message to '" & message & "'")
        ' IsBusy raises its own notification through its setter. The two auto-properties below do
        ' not, which is why they are notified by name at the end of this method.
        IsBusy = Not String.IsNullOrWhiteSpace(message)
        IsSynchronising = Not String.IsNullOrWhiteSpace(message)
        SynchStatus = message

        ' Raised after all three values are assigned, so a binding that reads several of them
        ' never sees a mix of old and new values.
        OnPropertyChanged("IsSynchronising")
        OnPropertyChanged("SynchStatus")
    End Sub

    ''' <summary>
    ''' Plain auto-properties: assigning them from outside SetSynchStatus does not notify bound
    ''' views.
    ''' </summary>
    Public Property IsSynchronising As Boolean
    Public Property SynchStatus As String


#End Region

    ''' <summary>
    ''' One WebApiVM instance is created with the class's static state and shared by all view models
    ''' through the api property.
    ''' </summary>
    Private Shared _api As New WebApiVM
    Protected ReadOnly Property api As WebApiVM
        Get
            Return _api
        End Get
    End Property

    Public Shared Function IsACPC() As Boolean
        Return mivoNor.EH.IsAccordPC
    End Function

#Region "References"
    ''' <summary>
    ''' The Handles clause below works because this field is WithEvents. Replacing the reference
    ''' would move the handler to the new object.
    ''' </summary>
    Private Shared WithEvents _ref As mivoNor.arbDBStatic
    Public ReadOnly Property ref As mivoNor.arbDBStatic
        Get
            Return _ref
        End Get
    End Property

    ''' <summary>
    ''' Protected Shared, so a derived class can assign it directly. Doing that skips the
    ''' DataManager update made in the setter below.
    ''' </summary>
    Protected Shared _CurrentUser As mivoNor.User
    Public Property CurrentUser As mivoNor.User
        Get
            Return _CurrentUser
        End Get
        Friend Set(value As mivoNor.User)
            _CurrentUser = value
            ' Keeps the data layer's notion of the current user in step with the view models.
            mivoNor.DataManager.CurrentUser = value
        End Set
    End Property

#End Region

#Region "OnProperty Changed"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' With CallerMemberName, a call from inside a property with no argument passes that property's
    ''' name automatically.
    ''' </summary>
    Public Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
    ''' <summary>
    ''' Explicit implementation of the shared interface, so code that holds this object only as
    ''' ISharePropertyChanged can still raise notifications on it.
    ''' </summary>
    Private Sub ISharePropertyChanged_OnPropertyChanged(propertyName As String) Implements mivoNor.ISharePropertyChanged.OnPropertyChanged
        OnPropertyChanged(propertyName)
    End Sub

    ''' <summary>
    ''' Shared handler for the static reference. It persists the two zoom values whenever the
    ''' reference reports they changed and ignores every other property name.
    ''' </summary>
    Private Shared Sub _ref_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _ref.PropertyChanged
        Try
            If e.PropertyName = "LayoutTransform" Then
                My.Settings.Zoom = _ref.LayoutTransform
                ' Saving on each change keeps the zoom after a restart. Any failure to save is
                ' swallowed so it never propagates back into the code that raised the event.
                My.Settings.Save()
            ElseIf e.PropertyName = "LayoutTransformKeyboard" Then
                My.Settings.ZoomKeyboard = _ref.LayoutTransformKeyboard
                My.Settings.Save()
            End If
        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region "Setting Settings"
    ''' <summary>
    ''' Shared and WithEvents: assigning it attaches Settings_EditTemplates, and all view models see
    ''' the same settings object.
    ''' </summary>
    Protected Shared WithEvents _Settings As arbEvolveSettings
    Public ReadOnly Property Settings As arbEvolveSettings
        Get
            ' Created on first access. Registering it as aESettings.Settings makes this instance
            ' the global settings object that other code, including UseKeyboard below, reads.
            If _Settings Is Nothing Then
                _Settings = New arbEvolveSettings()
                mivoNor.aESettings.Settings = _Settings
                ' When OutputSpecies is empty, its getter stores the default value, and the setter
                ' then saves it and raises a change notification, so the default is persisted at
                ' creation.
                _Settings.OutputSpecies = _Settings.OutputSpecies  'Had to do this as _Settings is forced to be defined needs to be saved to prevent it from being nothing when called back in arbEvolveSettings code
            End If
            If _Settings Is Nothing Then
                _Settings = _Settings
            End If
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Reacts to the settings object's EditTemplates event by opening the template editor on the
    ''' main view model, the same effect as EditExcelTemplateCommand.
    ''' </summary>
    Private Shared Sub Settings_EditTemplates(sender As Object, e As EventArgs) Handles _Settings.EditTemplates
        MainControllerVM.ViewModel.ShowTemplateEdit = True
    End Sub

    ''' <summary>
    ''' Reading Settings here creates the settings object if needed. The message is wrapped in an
    ''' ApplicationException because EH.Log takes an exception.
    ''' </summary>
    Protected Sub LogProgress(message As String)
        If Settings.LogProgress Then
            mivoNor.EH.Log(New ApplicationException(message))
        End If
    End Sub

    Public ReadOnly Property ApplicationVersion() As String
        Get
            Return mivoNor.EH.AppVersion
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Overrides the library's settings with values kept in this application's user settings. Most
    ''' setters write My.Settings, save straight away and raise a change notification. Zoom values
    ''' are forwarded to the shared data reference instead.
    ''' </summary>
    Public Class arbEvolveSettings
        Inherits mivoNor.aESettings

        ''' <summary>
        ''' Becomes True only when Initialise finds a touch tablet and is never reset to False.
        ''' Until Initialise runs, the AutoTab default sees False.
        ''' </summary>
        Private isTouchDevice As Boolean
        ''' <summary>
        ''' Optional overrides keyed by setting name. When set, DynamicProperty checks this
        ''' dictionary before any other source.
        ''' </summary>
        Friend Shared appExeConfigSettings As Dictionary(Of String, String)

        ''' <summary>
        ''' LogGPSToFile is read only once, here, and only the exact value "1" enables it. An
        ''' override dictionary must be in place before construction to affect it.
        ''' </summary>
        Sub New()
            LogGPSToFile = DynamicProperty("LogGPSToFile") = "1"
        End Sub

        ''' <summary>
        ''' The inherited Initialising flag is raised around the scan, so code that checks it can
        ''' tell that initialisation is in progress.
        ''' </summary>
        Public Sub Initialise()
            Initialising = True

            ' Any single touch-type device is enough. Pens and other tablet types do not set the
            ' flag.
            For Each TabletDevice As System.Windows.Input.TabletDevice In System.Windows.Input.Tablet.TabletDevices
                If TabletDevice.Type = System.Windows.Input.TabletDeviceType.Touch Then
                    isTouchDevice = True
                End If
            Next

            Initialising = False
        End Sub

        ''' <summary>
        ''' Returns True when the key is missing from the static settings or its value is Nothing or
        ''' empty, meaning the setting still needs a value.
        ''' </summary>
        Private Function InitialiseSetting(key As String) As Boolean
            If Not mivoNor.aEStatic.ArbStaticData.OurSettings.ContainsKey(key) Then Return True
            If String.IsNullOrEmpty(mivoNor.aEStatic.ArbStaticData.OurSettings(key).SettingValue) Then Return True
            Return False
        End Function

        Private Function DynamicProperty(key As String) As String
            Return DynamicProperty(key, "")
        End Function

        ''' <summary>
        ''' Lookup order: the override dictionary if it contains the key, otherwise the library's
        ''' DynamicProperty with the given default.
        ''' </summary>
        Private Function DynamicProperty(key As String, defaultValue As String) As String
            If appExeConfigSettings IsNot Nothing Then
                If appExeConfigSettings.ContainsKey(key) Then
                    Return appExeConfigSettings.Item(key)
                End If
            End If

            Return mivoNor.General.DynamicProperty(key, defaultValue)
        End Function


#Region "xml settings"
        ''' <summary>
        ''' Tries the override dictionary, then the library lookup with the locally saved key as the
        ''' default. If the result is still empty, it asks the library again with no default.
        ''' </summary>
        Public Overrides ReadOnly Property LicenseKey As String
            Get
                Dim result = DynamicProperty("LicenseKey", My.Settings.LicenseKey)
                If String.IsNullOrEmpty(result) Then result = mivoNor.General.DynamicProperty("LicenseKey")
                Return result
            End Get
        End Property
        Public Overrides ReadOnly Property OrganisationKey As String
            Get
                Dim result = DynamicProperty("OrganisationKey", My.Settings.OrganisationKey)
                If String.IsNullOrEmpty(result) Then result = mivoNor.General.DynamicProperty("OrganisationKey")
                Return result
            End Get
        End Property
        ''' <summary>
        ''' Accepts "1", "true" or "yes" in any letter case, after the same two-step lookup. For
        ''' example, "TRUE" gives True, but "Yes " with a trailing space and "on" both give False. A
        ''' missing or blank value gives False.
        ''' </summary>
        Public Overrides ReadOnly Property LogProgress As Boolean
            Get
                Dim result = DynamicProperty("LogProgress", "")
                If String.IsNullOrEmpty(result) Then result = mivoNor.General.DynamicProperty("LogProgress")
                If String.IsNullOrWhiteSpace(result) Then Return False
                Return result = "1" Or result.ToLower = "true" Or result.ToLower = "yes"
            End Get
        End Property

#End Region


#Region "General"

        ''' <summary>
        ''' The zoom is held by the shared data reference, not by My.Settings directly. Saving
        ''' happens in BaseVM's _ref_PropertyChanged when the reference reports a change.
        ''' </summary>
        Public Overrides Property LayoutTransform As Double
            Get
                Return _ref.LayoutTransform
            End Get
            Set(value As Double)
                _ref.LayoutTransform = value
            End Set
        End Property
        Public Overrides Property LayoutTransformKeyboard As Double
            Get
                Return _ref.LayoutTransformKeyboard
            End Get
            Set(value As Double)
                _ref.LayoutTransformKeyboard = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as a string, so an empty value can mean "not chosen yet".
        ''' </summary>
        Public Overrides Property UseKeyboard As Boolean
            Get
                Dim s As String = My.Settings.UseKeyboard
                If s = "" Then
                    ' Counts tablet devices of any type, unlike isTouchDevice, and also consults
                    ' AutoTab on the global settings instance.
                    Return System.Windows.Input.Tablet.TabletDevices.Count > 0 Or mivoNor.aESettings.Settings.AutoTab 'defaults to true if a tablet device
                Else
                    Return CBool(s) 'workaround as the setting can't be updated from code because of security issues writing to it
                End If
            End Get
            Set(value As Boolean)
                ' Compared against the effective value, including the default. Setting the value
                ' the default already gives writes nothing, so an unset preference keeps following
                ' the device.
                If value = UseKeyboard Then Exit Property
                If value Then
                    My.Settings.UseKeyboard = "True"
                Else
                    My.Settings.UseKeyboard = "False"
                End If
                My.Settings.Save()
                OnPropertyChanged()
                ' Also pushed to the shared data reference after saving, so code reading the
                ' reference sees the new choice.
                _ref.UseKeyboard = value
            End Set
        End Property
        Public Overrides Property UseKeyboardSpaceLine As Boolean
            Get
                Return My.Settings.UseKeyboardSpaceLine
            End Get
            Set(value As Boolean)
                My.Settings.UseKeyboardSpaceLine = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property


        ''' <summary>
        ''' Resolution order: the data file's templates folder, returned unchanged; then the private
        ''' setting; then the public setting; then a Templates subfolder of SurveyFilesLocation. For
        ''' example, a survey location of C:\Docs\arbEvolve\ gives C:\Docs\arbEvolve\Templates\.
        ''' </summary>
        Public Overrides Property ExcelTemplateFolder As String
            Get
                Dim _templateFolder As String
                If Not String.IsNullOrEmpty(mivoNor.XmlDataFile.TemplatesFolder) Then
                    Return mivoNor.XmlDataFile.TemplatesFolder
                End If
                ' Comparing with "" treats Nothing as empty, so an unset private value falls
                ' through to the public one.
                If My.Settings.ExcelTemplateFolderPrivate > "" Then
                    _templateFolder = My.Settings.ExcelTemplateFolderPrivate
                ElseIf Not String.IsNullOrEmpty(ExcelTemplateFolderPublic) Then
                    _templateFolder = ExcelTemplateFolderPublic
                Else
                    _templateFolder = SurveyFilesLocation & "Templates\"
                End If
                ' All but the first branch end with a backslash and the folder is created if
                ' possible. Creation errors are ignored, so the path may still not exist when
                ' returned.
                If Not _templateFolder.EndsWith("\") Then _templateFolder &= "\"
                Try
                    If Not IO.Directory.Exists(_templateFolder) Then
                        IO.Directory.CreateDirectory(_templateFolder)
                    End If
                Catch ex As Exception

                End Try
                Return _templateFolder
            End Get
            Set(value As String)
                ' The comparison ignores case but is otherwise exact, so "C:\T" and "C:\T\" count
                ' as different. Choosing the public folder clears the private override so the
                ' public value applies again.
                If value.ToLower = ExcelTemplateFolderPublic.ToLower Then
                    My.Settings.ExcelTemplateFolderPrivate = ""
                Else
                    My.Settings.ExcelTemplateFolderPrivate = value
                End If
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Property SelectExcelTemplateCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(AddressOf SelectExcelTemplate)
        ''' <summary>
        ''' Cancelling the dialog leaves the setting unchanged. A new folder resets all survey
        ''' reports because their templates may have changed. Errors are logged, not thrown.
        ''' </summary>
        Private Sub SelectExcelTemplate()
            Try
                Dim fbd As New System.Windows.Forms.FolderBrowserDialog
                Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog()
                If result = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
                ExcelTemplateFolder = fbd.SelectedPath
                MainControllerVM.ViewModel.AllSurveyReportsReset()
            Catch ex As Exception
                mivoNor.EH.Log(ex)
            End Try
        End Sub
        Public Property OpenExcelTemplateCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(AddressOf OpenExcelTemplate)
        Private Sub OpenExcelTemplate()
            Try
                ' Passes the folder path to Process.Start so the shell opens it. The getter has
                ' already tried to create the folder.
                Process.Start(ExcelTemplateFolder)
            Catch ex As Exception
                mivoNor.EH.Log(ex)
            End Try
        End Sub
        Public ReadOnly Property EditExcelTemplateCommand As New mivoNor.RelayCommand(Sub()
                                                                                                 MainControllerVM.ViewModel.ShowTemplateEdit = True
                                                                                             End Sub)


        ''' <summary>
        ''' Saves without raising a change notification, unlike most setters in this class.
        ''' </summary>
        Public Overrides Property CameraDeviceName As String
            Get
                Return My.Settings.CameraDeviceName
            End Get
            Set(value As String)
                My.Settings.CameraDeviceName = value
                My.Settings.Save()
            End Set
        End Property
        ''' <summary>
        ''' Reading can write: a saved folder without a trailing backslash is fixed and saved on the
        ''' first read. The setter stores the value as given, and the next read normalises it.
        ''' </summary>
        Public Overrides Property CameraPhotosFolder As String
            Get
                If Not String.IsNullOrEmpty(My.Settings.CameraPhotosFolder) Then
                    If Not My.Settings.CameraPhotosFolder.EndsWith("\") Then
                        My.Settings.CameraPhotosFolder &= "\"
                        My.Settings.Save()
                    End If
                End If
                Return My.Settings.CameraPhotosFolder
            End Get
            Set(value As String)
                My.Settings.CameraPhotosFolder = value
                My.Settings.Save()
            End Set
        End Property
        ''' <summary>
        ''' True whenever a public photo folder is configured. A public value also takes precedence
        ''' over the private one in SharedPhotoFolder.
        ''' </summary>
        Public Overrides ReadOnly Property SharedPhotoFolderLocked As Boolean
            Get
                Return Not String.IsNullOrEmpty(SharedPhotoFolderPublic)
            End Get
        End Property
        ''' <summary>
        ''' Returns "" when no organisation key is set. Otherwise the public value is resolved
        ''' relative to the application path when it uses "." or "..", used literally when it is any
        ''' other non-empty value, and replaced by the private setting when it is empty.
        ''' </summary>
        Public Overrides Property SharedPhotoFolder As String
            Get
                If String.IsNullOrEmpty(OrganisationKey) Then
                    Return ""
                Else
                    Dim _Folder As String
                    If SharedPhotoFolderPublic = ".." Then
                        _Folder = IO.Directory.GetParent(mivoNor.EH.AppPath).FullName
                    ElseIf SharedPhotoFolderPublic.Split("\").Contains("..") Then
                        _Folder = mivoNor.EH.AppPath
                        For Each s As String In SharedPhotoFolderPublic.Split("\")
                            If s = ".." Then
                                _Folder = IO.Directory.GetParent(_Folder).FullName
                            Else
                                _Folder = _Folder.TrimEnd("\") & "\" & s
                            End If
                        Next
                    ElseIf SharedPhotoFolderPublic = "." Then
                        _Folder = mivoNor.EH.AppPath
                    ElseIf SharedPhotoFolderPublic > "" Then
                        _Folder = SharedPhotoFolderPublic
                    ElseIf Not String.IsNullOrEmpty(My.Settings.SharedPhotoFolder) Then
                        _Folder = My.Settings.SharedPhotoFolder
                    Else
                        Return ""
                    End If
                    ' Every non-empty result ends with a backslash. Directory creation is
                    ' attempted, and any error is ignored.
                    If Not _Folder.EndsWith("\") Then _Folder &= "\"
                    Try
                        If Not IO.Directory.Exists(_Folder) Then
                            System.IO.Directory.CreateDirectory(_Folder)
                        End If
                    Catch ex As Exception

                    End Try
                    Return _Folder
                End If
            End Get
            Set(value As String)
                ' Only the private value is written, and it has no effect while a public value
                ' exists. No change notification is raised.
                My.Settings.SharedPhotoFolder = value
                My.Settings.Save()
            End Set
        End Property
        ''' <summary>
        ''' The override dictionary or library lookup wins over the value held in this application's
        ''' own user settings.
        ''' </summary>
        Public ReadOnly Property ExcelTemplateFolderPublic As String
            Get
                Return DynamicProperty("ExcelTemplateFolderPublic", My.Settings.ExcelTemplateFolderPublic)
            End Get
        End Property
        Public ReadOnly Property SharedPhotoFolderPublic As String
            Get
                Return DynamicProperty("SharedPhotoFolderPublic", My.Settings.SharedPhotoFolderPublic)
            End Get
        End Property
        Public ReadOnly Property SurveyFilesLocationPublic As String
            Get
                Return DynamicProperty("SurveyFilesLocationPublic", My.Settings.SurveyFilesLocationPublic)
            End Get
        End Property
        ''' <summary>
        ''' True whenever a public survey location is configured. In that case SurveyFilesLocation
        ''' ignores the private setting.
        ''' </summary>
        Public Overrides ReadOnly Property SurveyFilesLocationLocked As Boolean
            Get
                Return Not String.IsNullOrEmpty(SurveyFilesLocationPublic)
            End Get
        End Property
        Public Overrides Property SurveyFilesLocation As String  'default file location for surveys
            Get
                Dim _Folder As String
                ' A test-script run always uses a Test folder under the application path, ahead of
                ' every other source.
                If My.Settings.TestScript Then
                    _Folder = mivoNor.EH.AppPath & "\Test\"
                ElseIf SurveyFilesLocationPublic = ".." Then
                    _Folder = IO.Directory.GetParent(mivoNor.EH.AppPath).FullName
                ElseIf SurveyFilesLocationPublic.Split("\").Contains("..") Then
                    _Folder = mivoNor.EH.AppPath
                    For Each s As String In SurveyFilesLocationPublic.Split("\")
                        If s = ".." Then
                            _Folder = IO.Directory.GetParent(_Folder).FullName
                        Else
                            _Folder = _Folder.TrimEnd("\") & "\" & s
                        End If
                    Next
                ElseIf SurveyFilesLocationPublic = "." Then
                    _Folder = mivoNor.EH.AppPath
                ElseIf SurveyFilesLocationPublic > "" Then
                    _Folder = SurveyFilesLocationPublic
                ElseIf My.Settings.SurveyFilesLocationPrivate > "" Then
                    _Folder = My.Settings.SurveyFilesLocationPrivate
                ElseIf mivoNor.XmlDataFile.DropboxFolder > "" Then
                    _Folder = mivoNor.XmlDataFile.DropboxFolder
                    If Not _Folder.EndsWith("\") Then _Folder &= "\"
                    _Folder &= "arbEvolve\"
                Else
                    _Folder = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                    If Not _Folder.EndsWith("\") Then _Folder &= "\"
                    _Folder &= "arbEvolve\"
                End If
                ' Each branch's result ends in a backslash, and callers rely on that, for example
                ' ExcelTemplateFolder appends "Templates\" directly.
                If Not _Folder.EndsWith("\") Then _Folder &= "\"
                Try
                    If Not IO.Directory.Exists(_Folder) Then
                        System.IO.Directory.CreateDirectory(_Folder)
                    End If
                Catch ex As Exception

                End Try
                Return _Folder
            End Get
            Set(value As String)
                ' Only trailing whitespace is trimmed. A trailing backslash still matters in the
                ' comparisons below.
                If Not String.IsNullOrEmpty(value) Then value = value.TrimEnd
                ' Case-insensitive match against the public location: choosing it clears the
                ' private override.
                If value.ToLower = SurveyFilesLocationPublic.ToLower Then
                    My.Settings.SurveyFilesLocationPrivate = ""
                    My.Settings.Save()
                Else
                    Dim defaultsurveysfolder As String
                    If mivoNor.XmlDataFile.DropboxFolder > "" Then
                        defaultsurveysfolder = mivoNor.XmlDataFile.DropboxFolder
                        If Not defaultsurveysfolder.EndsWith("\") Then defaultsurveysfolder &= "\"
                        defaultsurveysfolder &= "arbEvolve\"
                    Else
                        defaultsurveysfolder = My.Computer.FileSystem.SpecialDirectories.MyDocuments
                        If Not defaultsurveysfolder.EndsWith("\") Then defaultsurveysfolder &= "\"
                        defaultsurveysfolder &= "arbEvolve\"
                    End If
                    If value.ToLower = defaultsurveysfolder.ToLower Then  'don't store in _Private becase it should then work whatever device it's used on
                        My.Settings.SurveyFilesLocationPrivate = ""
                        My.Settings.Save()
                    Else
                        My.Settings.SurveyFilesLocationPrivate = value
                        My.Settings.Save()
                    End If
                End If
                ' The data file is given the resolved location, not the raw value, so public and
                ' default rules still apply.
                mivoNor.XmlDataFile.SurveyFolder = SurveyFilesLocation
                OnPropertyChanged()
                ' Changing the folder reloads the surveys and resets every report on the main view
                ' model.
                MainControllerVM.ViewModel.ReLoadSurveys()
                MainControllerVM.ViewModel.AllSurveyReportsReset()
            End Set
        End Property

        ''' <summary>
        ''' Same dialog pattern as the template folder. Assigning SurveyFilesLocation triggers the
        ''' reload and report reset in its setter.
        ''' </summary>
        Public Property SelectSurveyFilesLocationCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(Sub()
                                                                                                                             Try
                                                                                                                                 Dim fbd As New System.Windows.Forms.FolderBrowserDialog
                                                                                                                                 Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog()
                                                                                                                                 If result = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
                                                                                                                                 SurveyFilesLocation = fbd.SelectedPath
                                                                                                                             Catch ex As Exception
                                                                                                                                 mivoNor.EH.Log(ex)
                                                                                                                             End Try
                                                                                                                         End Sub)

        Public Property SelectCameraFilesLocationCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(AddressOf SelectCameraFilesLocation)
        Private Sub SelectCameraFilesLocation()
            Try
                Dim fbd As New System.Windows.Forms.FolderBrowserDialog
                Dim result As System.Windows.Forms.DialogResult = fbd.ShowDialog()
                If result = System.Windows.Forms.DialogResult.Cancel Then Exit Sub
                CameraPhotosFolder = fbd.SelectedPath
                ' The notification uses the name MyPictures, not CameraPhotosFolder, whose own
                ' setter raises nothing.
                OnPropertyChanged("MyPictures")

            Catch ex As Exception
                mivoNor.EH.Log(ex)
            End Try
        End Sub

        Public Overrides Property ShowHelpIcons As Boolean
            Get
                Return My.Settings.ShowHelpIcons
            End Get
            Set(value As Boolean)
                My.Settings.ShowHelpIcons = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property DaylightMode As mivoNor.DaylightModes
            Get
                Return My.Settings.DaylightMode
            End Get
            Set(value As mivoNor.DaylightModes)
                My.Settings.DaylightMode = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property SelectAllText As Boolean
            Get
                Return My.Settings.SelectAllText
            End Get
            Set(value As Boolean)
                My.Settings.SelectAllText = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MultiColumnInput As Boolean
            Get
                Return My.Settings.MultiColumnInput
            End Get
            Set(value As Boolean)
                My.Settings.MultiColumnInput = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property ShowImport As Boolean
            Get
                Return My.Settings.ShowImport
            End Get
            Set(value As Boolean)
                My.Settings.ShowImport = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapOnRight As Boolean
            Get
                Return My.Settings.MapOnRight
            End Get
            Set(value As Boolean)
                My.Settings.MapOnRight = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Stored as a string so an unset value can fall back to touch detection.
        ''' </summary>
        Public Overrides Property AutoTab As Boolean
            Get
                If String.IsNullOrEmpty(My.Settings.AutoTab) Then Return isTouchDevice
                ' Case-sensitive: only "Y" or "True" count, so "y" or "true" read as False. The
                ' setter always writes "Y" or "N".
                Return My.Settings.AutoTab = "Y" Or My.Settings.AutoTab = "True"
            End Get
            Set(value As Boolean)
                If value Then
                    My.Settings.AutoTab = "Y"
                Else
                    My.Settings.AutoTab = "N"
                End If
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property CADPromptBeforeMoving As Boolean
            Get
                Return My.Settings.CADPromptBeforeMoving
            End Get
            Set(value As Boolean)
                My.Settings.CADPromptBeforeMoving = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property AutoSetSurveyor As Boolean
            Get
                Return My.Settings.AutoSetSurveyor
            End Get
            Set(value As Boolean)
                My.Settings.AutoSetSurveyor = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property DyslexiaSpellChecking As Boolean
            Get
                Return My.Settings.DyslexiaSpellChecking
            End Get
            Set(value As Boolean)
                My.Settings.DyslexiaSpellChecking = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Switches between Bright and Standard only. Any other daylight mode is left unchanged.
        ''' </summary>
        Public ReadOnly Property DisplayModeCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(Sub()
                                                                                                                         'Daylight toggle
                                                                                                                         Select Case DaylightMode
                                                                                                                             Case mivoNor.DaylightModes.Bright
                                                                                                                                 DaylightMode = mivoNor.DaylightModes.Standard
                                                                                                                             Case mivoNor.DaylightModes.Standard
                                                                                                                                 DaylightMode = mivoNor.DaylightModes.Bright
                                                                                                                         End Select
                                                                                                                     End Sub)


        Public Overrides Property UseWinGPSToPlot As Boolean
            Get
                Return My.Settings.UseWinGPSToPlot
            End Get
            Set(value As Boolean)
                My.Settings.UseWinGPSToPlot = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property UseGPSToPlot As Boolean
            Get
                Return My.Settings.UseGPSToPlot
            End Get
            Set(value As Boolean)
                My.Settings.UseGPSToPlot = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property UseGPSToTrack As Boolean
            Get
                Return My.Settings.UseGPSToTrack
            End Get
            Set(value As Boolean)
                My.Settings.UseGPSToTrack = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' When no port is saved, returns the first entry in GPSComPorts whose name contains either
        ''' of the two substrings, ignoring case, without saving it. For example, {"COM3", "COM4 GPS
        ''' NMEA"} gives "COM4 GPS NMEA". With no match, the empty saved value is returned.
        ''' </summary>
        Public Overrides Property GPSComPort As String
            Get
                If My.Settings.GPSComPort = "" Then
                    For Each s As String In GPSComPorts
                        If s.ToLower.Contains("prolific") Or s.ToLower.Contains("nmea") Then Return s
                    Next
                End If
                Return My.Settings.GPSComPort
            End Get
            Set(value As String)
                My.Settings.GPSComPort = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property GPSBaudRate As Integer
            Get
                Return My.Settings.GPSBaudRate
            End Get
            Set(value As Integer)
                My.Settings.GPSBaudRate = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Records the time of the clean-up in settings and reports the number of files the delete
        ''' call returned.
        ''' </summary>
        Public Overrides ReadOnly Property DeleteOldFilesCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(Sub()
                                                                                                                                      Dim c As Integer = SystemUpdateVM.ObsoleteFiles.Delete
                                                                                                                                      My.Settings.DeletedOldFiles = Now
                                                                                                                                      My.Settings.Save()
                                                                                                                                      mivoNor.EH.MsgBox(c.ToString & " files have been removed", System.Windows.MessageBoxImage.Information)
                                                                                                                                  End Sub)


        ''' <summary>
        ''' Set once in the constructor from configuration. It is separate from the GPSLogging user
        ''' setting, which GPSLog does not consult.
        ''' </summary>
        Private Property LogGPSToFile As Boolean
        ''' <summary>
        ''' May be called from a non-UI thread. The file write happens on the caller's thread, and
        ''' the collection update is sent to the UI thread.
        ''' </summary>
        Friend Sub GPSLog(log As String)
            If LogGPSToFile Then
                IO.File.AppendAllText(mivoNor.EH.AppPath & "\GPSLog.txt", log & vbCrLf)
            End If
            ' Invoke blocks until the UI thread has run the update. The collection is an
            ' ObservableCollection that bound views read, so it is changed only on that thread.
            System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                     GPSLogs.Insert(0, Now.ToString("HH:mm:ss") & " " & log)
                                                                     ' The newest entry goes first. Trimming index 99
                                                                     ' while the count is 100 or more keeps at most 99
                                                                     ' lines: after an insert makes 100, one removal
                                                                     ' leaves 99.
                                                                     While GPSLogs.Count >= 100
                                                                         GPSLogs.RemoveAt(99)
                                                                     End While
                                                                     ' Re-notifies only while the log panel is visible.
                                                                     If ShowGPSLogs Then OnPropertyChanged("ShowGPSLogs")
                                                                 End Sub)
        End Sub

        ''' <summary>
        ''' Binds the map, starts its GPS and shows the log panel. The ShowGPSLogs setter then
        ''' refreshes the map binding a second time.
        ''' </summary>
        Public Overrides ReadOnly Property GPSTestCommand As mivoNor.RelayCommand = New mivoNor.RelayCommand(Sub()
                                                                                                                              MainControllerVM.ViewModel.SetMapDataContext()
                                                                                                                              MainControllerVM.ViewModel.Map.InitialiseGPS()
                                                                                                                              ShowGPSLogs = True
                                                                                                                          End Sub)
        Public Overrides ReadOnly Property GPSLogs As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' Raises both notifications on the UI thread and logs any error instead of throwing it to
        ''' the caller.
        ''' </summary>
        Public Sub GPSLogsChanged()
            System.Windows.Application.Current.Dispatcher.Invoke(Sub()
                                                                     Try
                                                                         OnPropertyChanged("GPSLogs")
                                                                         OnPropertyChanged("ShowGPSLogs")
                                                                     Catch ex As Exception
                                                                         mivoNor.EH.Log(ex)
                                                                     End Try
                                                                 End Sub)
        End Sub
        Private _ShowGPSLogs As Boolean
        ''' <summary>
        ''' Not saved in settings, so the log panel starts hidden on each run. Every set refreshes
        ''' the main view model's map binding.
        ''' </summary>
        Public Property ShowGPSLogs As Boolean
            Get
                Return _ShowGPSLogs
            End Get
            Set(value As Boolean)
                _ShowGPSLogs = value
                OnPropertyChanged()
                MainControllerVM.ViewModel.SetMapDataContext()
            End Set
        End Property
        Private _Satellites As String
        ''' <summary>
        ''' Only code in this assembly can set the value, and each set notifies bound views.
        ''' </summary>
        Public Property Satellites As String
            Get
                Return _Satellites
            End Get
            Friend Set(value As String)
                _Satellites = value
                OnPropertyChanged()
            End Set
        End Property
        Private _Location As String
        Public Property Location As String
            Get
                Return _Location
            End Get
            Set(value As String)
                _Location = value
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property MapDisplayCanopy As Boolean
            Get
                Return My.Settings.MapDisplayCanopy
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayCanopy = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayRPA As Boolean
            Get
                Return My.Settings.MapDisplayRPA
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayRPA = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayShadow As Boolean
            Get
                Return My.Settings.MapDisplayShadow
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayShadow = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayText As Boolean
            Get
                Return My.Settings.MapDisplayText
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayText = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property MapDisplayCategory As Boolean
            Get
                Return My.Settings.MapDisplayCategory
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayCategory = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property ShowAddSpecies As Boolean
            Get
                Return My.Settings.ShowAddSpecies
            End Get
            Set(value As Boolean)
                My.Settings.ShowAddSpecies = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplaySubCategory As Boolean
            Get
                Return My.Settings.MapDisplaySubCategory
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplaySubCategory = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property MapDisplayTreeNo As Boolean
            Get
                Return My.Settings.MapDisplayTreeNo
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayTreeNo = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' The only map flag here that skips saving and notification when the value is unchanged.
        ''' </summary>
        Public Overrides Property MapDisplayTagNo As Boolean
            Get
                Return My.Settings.MapDisplayTagNo
            End Get
            Set(value As Boolean)
                If My.Settings.MapDisplayTagNo = value Then Exit Property
                My.Settings.MapDisplayTagNo = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayTagNoOnly As Boolean
            Get
                Return My.Settings.MapDisplayTagNoOnly
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayTagNoOnly = value
                ' Turning "tag number only" on forces tag numbers on too. Turning it off leaves
                ' tag numbers as they are.
                If value Then MapDisplayTagNo = True
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property MapDisplaySpecies As Boolean
            Get
                Return My.Settings.MapDisplaySpecies
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplaySpecies = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayMode As Boolean
            Get
                Return My.Settings.MapDisplayMode
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayMode = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayTrunk As Boolean
            Get
                Return My.Settings.MapDisplayTrunk
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayTrunk = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayHatching As Boolean
            Get
                Return My.Settings.MapDisplayHatching
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayHatching = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayHatchingGroup As Boolean
            Get
                Return My.Settings.MapDisplayHatchingGroup
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayHatchingGroup = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapDisplayGrid As Boolean
            Get
                Return My.Settings.MapDisplayGrid
            End Get
            Set(value As Boolean)
                My.Settings.MapDisplayGrid = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapHighlightPoints As Boolean
            Get
                Return My.Settings.MapHighlightPoints
            End Get
            Set(value As Boolean)
                My.Settings.MapHighlightPoints = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Enum.Parse throws if the stored name is empty or not a member of the enum.
        ''' </summary>
        Public Overrides Property MapDisplayStyle As mivoNor.DisplayStyles
            Get
                ' The style is stored as the enum name; App.config makes Standard the default.
                Return [Enum].Parse(GetType(mivoNor.DisplayStyles), My.Settings.MapDisplayStyle)
            End Get
            Set(value As mivoNor.DisplayStyles)
                ' Besides the style itself, every Boolean view of the style is notified, so all
                ' bound options refresh at once.
                My.Settings.MapDisplayStyle = value.ToString
                My.Settings.Save()
                OnPropertyChanged("MapDisplayStyleStandard")
                OnPropertyChanged("MapDisplayStyleWorks")
                OnPropertyChanged("MapDisplayStyleWorksStatus")
                OnPropertyChanged("MapDisplayStyleInspections")
                OnPropertyChanged("MapDisplayStyleInspectionsStatus")
                OnPropertyChanged("MapDisplayStyleWorksInspectionsStatus")
                OnPropertyChanged("MapDisplayStyle")
            End Set
        End Property
        ''' <summary>
        ''' Each Boolean wrapper lets one bound option select one style. Setting True selects that
        ''' style. Setting False leaves the style unchanged and only re-raises the change, so the
        ''' binding re-reads the getter and shows whether the style still matches.
        ''' </summary>
        Public Property MapDisplayStyleStandard As Boolean
            Get
                Return MapDisplayStyle = mivoNor.DisplayStyles.Standard
            End Get
            Set(value As Boolean)
                If value Then
                    MapDisplayStyle = mivoNor.DisplayStyles.Standard
                Else
                    OnPropertyChanged("MapDisplayStyleStandard") : End If
            End Set
        End Property
        Public Property MapDisplayStyleWorks As Boolean
            Get
                Return MapDisplayStyle = mivoNor.DisplayStyles.Works
            End Get
            Set(value As Boolean)
                If value Then
                    MapDisplayStyle = mivoNor.DisplayStyles.Works
                Else
                    OnPropertyChanged("MapDisplayStyleWorks") : End If
            End Set
        End Property
        Public Property MapDisplayStyleWorksStatus As Boolean
            Get
                Return MapDisplayStyle = mivoNor.DisplayStyles.WorksStatus
            End Get
            Set(value As Boolean)
                If value Then
                    MapDisplayStyle = mivoNor.DisplayStyles.WorksStatus
                Else
                    OnPropertyChanged("MapDisplayStyleWorksStatus") : End If
            End Set
        End Property
        Public Property MapDisplayStyleInspections As Boolean
            Get
                Return MapDisplayStyle = mivoNor.DisplayStyles.Inspections
            End Get
            Set(value As Boolean)
                If value Then
                    MapDisplayStyle = mivoNor.DisplayStyles.Inspections
                Else
                    OnPropertyChanged("MapDisplayStyleInspections") : End If
            End Set
        End Property
        Public Property MapDisplayStyleInspectionsStatus As Boolean
            Get
                Return MapDisplayStyle = mivoNor.DisplayStyles.InspectionsStatus
            End Get
            Set(value As Boolean)
                If value Then
                    MapDisplayStyle = mivoNor.DisplayStyles.InspectionsStatus
                Else
                    OnPropertyChanged("MapDisplayStyleInspectionsStatus") : End If
            End Set
        End Property
        Public Property MapDisplayStyleWorksInspectionsStatus As Boolean
            Get
                Return MapDisplayStyle = mivoNor.DisplayStyles.WorksInspectionsStatus
            End Get
            Set(value As Boolean)
                If value Then
                    MapDisplayStyle = mivoNor.DisplayStyles.WorksInspectionsStatus
                Else
                    OnPropertyChanged("MapDisplayStyleWorksInspectionsStatus") : End If
            End Set
        End Property
        Public Overrides Property ShowGroupRPA As Boolean
            Get
                Return My.Settings.ShowGroupRPA
            End Get
            Set(value As Boolean)
                My.Settings.ShowGroupRPA = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapInGreyScale As Boolean
            Get
                Return My.Settings.MapInGreyScale
            End Get
            Set(value As Boolean)
                My.Settings.MapInGreyScale = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property MapBackgroundInGrey As Boolean
            Get
                Return My.Settings.MapBackgroundInGrey
            End Get
            Set(value As Boolean)
                My.Settings.MapBackgroundInGrey = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property SnapToPoint As Boolean
            Get
                Return My.Settings.SnapToPoint
            End Get
            Set(value As Boolean)
                My.Settings.SnapToPoint = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property GPSLogging As Boolean
            Get
                Return My.Settings.GPSLogging
            End Get
            Set(value As Boolean)
                My.Settings.GPSLogging = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property GPSPositionUpdateFrequency As Integer
            Get
                Return My.Settings.GPSPositionUpdateFrequency
            End Get
            Set(value As Integer)
                My.Settings.GPSPositionUpdateFrequency = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property CADTemplate As String
            Get
                Return My.Settings.CADTemplate
            End Get
            Set(value As String)
                My.Settings.CADTemplate = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property CADTHREATSTemplate As String
            Get
                Return My.Settings.CADTHREATSTemplate
            End Get
            Set(value As String)
                My.Settings.CADTHREATSTemplate = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property DefaultMapFile As String
            Get
                Return My.Settings.DefaultMapFile
            End Get
            Set(value As String)
                My.Settings.DefaultMapFile = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' Clamped before saving. For example, 0 is stored as 0.000001, 25 as 10, and 0.5
        ''' unchanged.
        ''' </summary>
        Public Overrides Property CADCurveTolerance As Double
            Get
                Return My.Settings.CADCurveTolerance
            End Get
            Set(value As Double)
                If value < 0.000001 Then value = 0.000001
                If value > 10 Then value = 10
                My.Settings.CADCurveTolerance = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        Public Overrides Property AutoNumber As Boolean
            Get
                Return My.Settings.AutoNumber
            End Get
            Set(value As Boolean)
                My.Settings.AutoNumber = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        Public Overrides Property AutoHideTreeToPlot As Boolean
            Get
                Return My.Settings.AutoHideTreeToPlot
            End Get
            Set(value As Boolean)
                My.Settings.AutoHideTreeToPlot = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Reading an empty value stores the default in My.Settings without saving it. The setter,
        ''' or any later save, persists it.
        ''' </summary>
        Public Overrides Property OutputSpecies As String
            Get
                If String.IsNullOrEmpty(My.Settings.OutputSpecies) Then My.Settings.OutputSpecies = "Common And (Botanical)"
                Return My.Settings.OutputSpecies
            End Get
            Set(value As String)
                My.Settings.OutputSpecies = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as OutputSpecies: an empty value is replaced in memory by the default on
        ''' read and saved on the next save.
        ''' </summary>
        Public Overrides Property OutputSpeciesCAD As String
            Get
                If String.IsNullOrEmpty(My.Settings.OutputSpeciesCAD) Then My.Settings.OutputSpeciesCAD = "Same as Excel output"
                Return My.Settings.OutputSpeciesCAD
            End Get
            Set(value As String)
                My.Settings.OutputSpeciesCAD = value
                My.Settings.Save()
                OnPropertyChanged()
            End Set
        End Property


#End Region

        End Class

End Class

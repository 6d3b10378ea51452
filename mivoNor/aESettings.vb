' Holds the application's user settings and builds the searchable settings screen for them. Most
' concrete settings are kept as text in the shared static-data settings dictionary. Typed
' SettingValue wrappers read and write that text, cache the parsed value, mark the data dirty on
' write and raise PropertyChanged by member name. The remaining settings are MustOverride and left
' to subclasses, and a few live only in memory. SettingsList builds a general list and a CAD list
' of SettingItem entries once, on a background worker started by the first read of SettingsView or
' CADSettingsView, and MatchSetting filters both views by the Search text. The CAD side also
' builds a layer-name-to-colour table from the survey methodologies in use and removes repeated
' keys from the stored layer translations.
Imports mivoNor.DBClasses
Imports mivoNor.CadStatic
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports Telerik.Windows.Controls
Imports mivoNor.TreeTypes
Imports System.Management
Imports System.Windows
Imports System.Windows.Data
Imports System.ComponentModel

Partial Public MustInherit Class aESettings
    Inherits IQItem

    ''' <summary>
    ''' Shared point of access to the active settings object; the class is MustInherit, so whatever
    ''' is stored here is a subclass instance.
    ''' </summary>
    Public Shared Settings As aESettings

    ''' <summary>
    ''' Protected so that only subclasses can construct the object; they must supply every
    ''' MustOverride property below.
    ''' </summary>
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' From here down to SelectAllText, storage and change notification belong to the subclass.
    ''' This class only reads or writes these properties, for example from the folder dialogs and
    ''' Dropbox actions that SettingsList attaches.
    ''' </summary>
    Public MustOverride Property CameraDeviceName As String
    Public MustOverride Property CADTemplate As String
    Public MustOverride Property CADTHREATSTemplate As String
    Public MustOverride Property DefaultMapFile As String
    Public MustOverride Property CADCurveTolerance As Double
    Public MustOverride Property ExcelTemplateFolder As String
    Public MustOverride Property SurveyFilesLocation As String
    Public MustOverride ReadOnly Property SurveyFilesLocationLocked As Boolean
    Public MustOverride ReadOnly Property SharedPhotoFolderLocked As Boolean
    Public MustOverride Property SharedPhotoFolder As String
    Public MustOverride Property CameraPhotosFolder As String
    Public MustOverride ReadOnly Property LicenseKey As String
    Public MustOverride ReadOnly Property GPSTestCommand As RelayCommand
    Public MustOverride ReadOnly Property DeleteOldFilesCommand As RelayCommand
    Public MustOverride Property AutoNumber As Boolean
    Public MustOverride ReadOnly Property OrganisationKey As String
    Public MustOverride ReadOnly Property LogProgress As Boolean
    Public MustOverride Property AutoHideTreeToPlot As Boolean
    Public MustOverride Property OutputSpecies As String
    Public MustOverride Property OutputSpeciesCAD As String
    Public MustOverride Property DyslexiaSpellChecking As Boolean
    Public MustOverride Property UseWinGPSToPlot As Boolean
    Public MustOverride Property UseGPSToPlot As Boolean
    Public MustOverride Property UseGPSToTrack As Boolean
    Public MustOverride Property GPSComPort As String
    Public MustOverride Property GPSBaudRate As Integer
    Public MustOverride ReadOnly Property GPSLogs As System.Collections.ObjectModel.ObservableCollection(Of String)
    Public MustOverride Property MapDisplayCanopy As Boolean
    Public MustOverride Property MapDisplayRPA As Boolean
    Public MustOverride Property MapDisplayShadow As Boolean
    Public MustOverride Property MapDisplayText As Boolean
    Public MustOverride Property MapDisplayCategory As Boolean
    Public MustOverride Property MapDisplaySubCategory As Boolean
    Public MustOverride Property MapDisplayTreeNo As Boolean
    Public MustOverride Property MapDisplayTagNo As Boolean
    Public MustOverride Property MapDisplayTagNoOnly As Boolean
    Public MustOverride Property MapDisplaySpecies As Boolean
    Public MustOverride Property MapDisplayMode As Boolean
    Public MustOverride Property MapDisplayTrunk As Boolean
    Public MustOverride Property MapDisplayHatching As Boolean
    Public MustOverride Property MapDisplayHatchingGroup As Boolean
    Public MustOverride Property MapDisplayGrid As Boolean
    Public MustOverride Property MapDisplayStyle As DisplayStyles
    Public MustOverride Property MapHighlightPoints As Boolean
    Public MustOverride Property ShowAddSpecies As Boolean
    Public MustOverride Property ShowGroupRPA As Boolean
    Public MustOverride Property MapInGreyScale As Boolean
    Public MustOverride Property MapBackgroundInGrey As Boolean
    Public MustOverride Property SnapToPoint As Boolean
    Public MustOverride Property GPSLogging As Boolean
    Public MustOverride Property GPSPositionUpdateFrequency As Integer
    Public MustOverride Property ShowHelpIcons As Boolean
    Public MustOverride Property DaylightMode As DaylightModes
    Public MustOverride Property AutoTab As Boolean
    Public MustOverride Property LayoutTransform As Double
    Public MustOverride Property UseKeyboard As Boolean
    Public MustOverride Property UseKeyboardSpaceLine As Boolean
    Public MustOverride Property LayoutTransformKeyboard As Double
    Public MustOverride Property MapOnRight As Boolean
    Public MustOverride Property CADPromptBeforeMoving As Boolean
    Public MustOverride Property AutoSetSurveyor As Boolean
    Public MustOverride Property ShowImport As Boolean
    Public MustOverride Property MultiColumnInput As Boolean
    Public MustOverride Property SelectAllText As Boolean

    ''' <summary>
    ''' Both lists stay Nothing until SettingsList first runs. SettingsView and CADSettingsView test
    ''' only _SettingsList, which is enough because the two fields are always assigned together.
    ''' </summary>
    Private _SettingsList As SettingItem.Collection
    Private _CADSettingsList As SettingItem.Collection
    ''' <summary>
    ''' Backing text for Search; Nothing or empty makes MatchSetting let every item through.
    ''' </summary>
    Private _Search As String

    ''' <summary>
    ''' Builds the general and CAD setting lists on the first read and returns the general one; the
    ''' CAD list is reached only through CADSettingsView. Later reads return the cached list without
    ''' rebuilding, so values read during the build, such as the lock flags or the presence of
    ''' Dropbox, are fixed for the life of the instance.
    ''' </summary>
    Public ReadOnly Property SettingsList As SettingItem.Collection

        Get
            If _SettingsList Is Nothing Then  ' SettingList creation is time consuming - create in the background to free UI thread
                ' Empty placeholders are stored before the slow build starts. A second read, or a
                ' call to SettingsView during the build, then sees a non-null list and does not
                ' start another build. The finished lists replace the placeholders at the end.
                _SettingsList = New SettingItem.Collection
                _CADSettingsList = New SettingItem.Collection

                ' The stopwatch times the main lists under Settings, is restarted as Layers before
                ' the layer-translation section, and is finished after it.
                Dim sw As New ACStopWatch("Settings")

                ' Entries are added in display order. Each key string, such as LayoutTransform,
                ' matches a property of this class by name, so renaming a property means changing
                ' its string here as well. The optional last argument selects the input kind, or
                ' supplies an array of allowed values.
                Dim newSettingsList As New SettingItem.Collection
                With newSettingsList
                    .Add(Me, "Screen/Keyboard")
                    .Add(Me, "LayoutTransform", "Screen Zoom/Size", SettingItem.SettingInput.Slider)
                    .Add(Me, "UseKeyboard", "Use on screen keyboard when needed")
                    .Add(Me, "LayoutTransformKeyboard", "Zoom/Size Keyboard", SettingItem.SettingInput.Slider)
                    .Add(Me, "UseKeyboardSpaceLine", "Include space on a separate line in keyboard")
                    .Add(Me, "DyslexiaSpellChecking", "Correct common words incorrectly used in arboricultural context, e.g. brake")

                    .Add(Me, "File Locations")

                    ' The Add result is cast to FileSettingItem so that notes, folder actions,
                    ' tooltips and the read-only flag can be set. CType throws if Add returns any
                    ' other type for a FileName input.
                    With CType(.Add(Me, "SurveyFilesLocation", "Survey files location", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Location where all surveys are stored; generally within Dropbox or OneDrive to simplify transfer between tablet and PC"

                        ' The Dropbox button is attached only when a Dropbox folder is found while
                        ' the list is built. The action checks for the folder again when clicked
                        ' and quits if it is no longer found.
                        If ShowDropbox Then
                            .DropboxAction = Sub()
                                                 Try
                                                     If XmlDataFile.DropboxFolder() = "" Then Exit Sub
                                                     ' The location changes only after a Yes answer; any
                                                     ' other answer leaves it as it was.
                                                     Dim res As MessageBoxResult = EH.MsgBox("Use Dropbox To store surveys?", MessageBoxButton.YesNo, MessageBoxImage.Question)
                                                     If res = MessageBoxResult.No Then Exit Sub
                                                     ' Survey files go into an arbEvolve subfolder of the
                                                     ' Dropbox folder, which is created here if it is
                                                     ' missing so that the new setting points at an
                                                     ' existing folder.
                                                     SurveyFilesLocation = XmlDataFile.DropboxFolder() & "\arbEvolve"
                                                     If Not IO.Directory.Exists(SurveyFilesLocation) Then
                                                         IO.Directory.CreateDirectory(SurveyFilesLocation)
                                                     End If
                                                 Catch ex As Exception
                                                     EH.Log(ex)
                                                 End Try
                                             End Sub
                            .DropboxTooltip = "Set survey files location to use Dropbox"
                        End If
                        ' The folder picker opens at the current location. Cancel leaves the
                        ' setting unchanged; any other result stores the chosen path through the
                        ' subclass setter.
                        .SelectAction = Sub()
                                            Dim fd As New Forms.FolderBrowserDialog
                                            fd.SelectedPath = SurveyFilesLocation
                                            Dim res = fd.ShowDialog
                                            If res = Forms.DialogResult.Cancel Then Exit Sub

                                            SurveyFilesLocation = fd.SelectedPath
                                        End Sub
                        .OpenAction = Sub()
                                          Try
                                              ' Opens the folder in the Windows shell. A missing
                                              ' or empty path raises an exception, which is logged
                                              ' rather than shown to the user.
                                              Process.Start(SurveyFilesLocation)
                                          Catch ex As Exception
                                              EH.Log(ex)
                                          End Try
                                      End Sub
                        .OpenTooltip = "Select survey files location"
                        ' Locked locations are shown but cannot be edited. The lock value is read
                        ' once, when the list is built.
                        .IsReadOnly = SurveyFilesLocationLocked
                    End With

                    ' The shared photo folder entry appears only when an organisation key is set,
                    ' which is the case in which IsStandalone is False.
                    If Not String.IsNullOrEmpty(OrganisationKey) Then
                        With CType(.Add(Me, "SharedPhotoFolder", "Shared Survey Photos location", SettingItem.SettingInput.FileName), FileSettingItem)
                            .Notes = "Location where photos are stored so that they are available to all users. If left blank photos will be stored in the relevant survey folder"

                            If ShowDropbox Then
                                .DropboxAction = Sub()
                                                     Try
                                                         If XmlDataFile.DropboxFolder() = "" Then Exit Sub
                                                         Dim res As MessageBoxResult = EH.MsgBox("Use Dropbox To store survey photos?", MessageBoxButton.YesNo, MessageBoxImage.Question)
                                                         If res = MessageBoxResult.No Then Exit Sub
                                                         ' Uses the same Dropbox arbEvolve folder as the
                                                         ' survey files action above, so photos and surveys
                                                         ' end up in one folder.
                                                         SharedPhotoFolder = XmlDataFile.DropboxFolder() & "\arbEvolve"
                                                         If Not IO.Directory.Exists(SharedPhotoFolder) Then
                                                             IO.Directory.CreateDirectory(SharedPhotoFolder)
                                                         End If
                                                     Catch ex As Exception
                                                         EH.Log(ex)
                                                     End Try
                                                 End Sub
                                .DropboxTooltip = "Set survey files location to use Dropbox"
                            End If
                            .SelectAction = Sub()
                                                Try
                                                    Dim fd As New Forms.FolderBrowserDialog
                                                    fd.SelectedPath = SharedPhotoFolder
                                                    Dim res = fd.ShowDialog
                                                    If res = Forms.DialogResult.Cancel Then Exit Sub

                                                    SharedPhotoFolder = fd.SelectedPath
                                                Catch ex As Exception
                                                    EH.Log(ex)
                                                End Try
                                            End Sub
                            .SelectTooltip = "Select survey photo files location"
                            .OpenAction = Sub()
                                              Try
                                                  Process.Start(SharedPhotoFolder)
                                              Catch ex As Exception
                                                  EH.Log(ex)
                                              End Try
                                          End Sub
                            .OpenTooltip = "Open survey files photos folder"
                            .IsReadOnly = SharedPhotoFolderLocked

                        End With
                    End If


                    ' This entry is bound to MyPictures rather than CameraPhotosFolder, so it
                    ' shows the Windows Pictures folder when no camera folder has been set.
                    With CType(.Add(Me, "MyPictures", "Windows photos folder", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Location where Windows stores photos. This folder is monitored by arbEvolve so that any new photos taken will be linked to the currently surveyed tree. Note you cannot use this setting to change where Windows stores the photos."
                        .SelectAction = Sub()
                                            Try
                                                Dim fd As New Forms.FolderBrowserDialog
                                                fd.SelectedPath = CameraPhotosFolder
                                                Dim res = fd.ShowDialog
                                                If res = Forms.DialogResult.Cancel Then Exit Sub

                                                CameraPhotosFolder = fd.SelectedPath
                                                ' The dialog writes CameraPhotosFolder, but the
                                                ' entry is bound to MyPictures, so the change has to
                                                ' be announced under that name for the screen to
                                                ' refresh.
                                                OnPropertyChanged("MyPictures")
                                            Catch ex As Exception
                                                EH.Log(ex)
                                            End Try
                                        End Sub
                        .SelectTooltip = "Select photos folder"
                        .OpenAction = Sub()
                                          Try
                                              ' MyPictures falls back to the Windows Pictures
                                              ' folder, so this opens a folder even when
                                              ' CameraPhotosFolder is empty.
                                              Process.Start(MyPictures)
                                          Catch ex As Exception
                                              EH.Log(ex)
                                          End Try
                                      End Sub
                        .OpenTooltip = "Open photos folder"
                    End With
                    With CType(.Add(Me, "ExcelTemplateFolder", "Report templates location", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Location of Excel templates for tree schedules"
                        .SelectAction = Sub()
                                            Try
                                                Dim fd As New Forms.FolderBrowserDialog
                                                fd.SelectedPath = ExcelTemplateFolder
                                                Dim res = fd.ShowDialog
                                                If res = Forms.DialogResult.Cancel Then Exit Sub

                                                ExcelTemplateFolder = fd.SelectedPath
                                            Catch ex As Exception
                                                EH.Log(ex)
                                            End Try
                                        End Sub
                        .SelectTooltip = "Select report templates location"

                        .OpenAction = Sub()
                                          Try
                                              Process.Start(ExcelTemplateFolder)
                                          Catch ex As Exception
                                              EH.Log(ex)
                                          End Try
                                      End Sub
                        .OpenTooltip = "Open report templates location"

                        ' Template editing is left to whatever handles EditTemplates; with no
                        ' handler attached, RaiseEvent does nothing.
                        .EditAction = Sub()
                                          Try
                                              RaiseEvent EditTemplates(Me, New EventArgs)
                                          Catch ex As Exception
                                              EH.Log(ex)
                                          End Try
                                      End Sub
                        .EditTooltip = "Edit report templates"
                    End With

                    With CType(.Add(Me, "ArbStaticFileLocation", "Reference data file", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Reference data file contains all reference data information. This file is only likely to be used directly if you have a problem."
                        .OpenAction = Sub()
                                          Try
                                              ' Read-only entry. The reference data file path
                                              ' comes from the static data, and this action only
                                              ' opens the file in Notepad for viewing.
                                              Process.Start("notepad", aEStatic.ArbStaticData.ArbStaticFile)
                                          Catch ex As Exception
                                              EH.Log(ex)
                                          End Try
                                      End Sub
                        .OpenTooltip = "Open reference data file"
                        .IsReadOnly = True
                    End With

                    ' Read-only entry showing the folder that EH.LogPath reports, so the logs can
                    ' be opened from the settings screen.
                    With CType(.Add(Me, "SystemErrorLogsPath", "System error logs folder", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Location of system error logs. Can be used if not possible to log errors in the normal way."
                        .OpenAction = Sub()
                                          Try
                                              Process.Start(SystemErrorLogsPath)
                                          Catch ex As Exception
                                              EH.Log(ex)
                                          End Try
                                      End Sub
                        .OpenTooltip = "Open system error logs folder"
                        .IsReadOnly = True
                    End With

                    .Add(Me, "General Use")

                    .Add(Me, "MultiColumnInput", "Display input entry in multiple columns")
                    .Add(Me, "MapOnRight", "Display site map on the right of the screen")
                    .Add(Me, "AutoNumber", "Automatically apply next tree number to New tree")
                    .Add(Me, "NumberTreesByType", "Trees to be numbered within each type, e.g.tree, group, hedge T1, T2, G1 instead of T1, T2, G3")
                    .Add(Me, "DecimalTreeNumber", "Allow input of decimal tree numbers, e.g. 5.1. This will remove the ability to use a range of trees, e.g. 3-7")
                    .Add(Me, "DisplayGroupGUID", "Trees can be linked to a group to indicate they are part of that group and will be excluded from validation and totals")

                    .Add(Me, "CatU123", "Allow input of sub-categories for Cat U trees")
                    ' The two re-survey ages are whole days entered in integer boxes. When nothing
                    ' is stored they default to 30 for ReSurveySuggest and 90 for ReSurveyForce.
                    .Add(Me, "ReSurveySuggest", "Age of a survey (in days) to suggest re-inspection when opening a survey", SettingItem.SettingInput.IntegerBox)
                    .Add(Me, "ReSurveyForce", "Age of a survey (in days) to force re-inspection when opening a survey. 0 days will automatically create a new re-survey every day", SettingItem.SettingInput.IntegerBox)
                    ' The options array limits OutputSpecies to the three display captions that
                    ' ExportOption recognises.
                    .Add(Me, "OutputSpecies", "Show species common/botanical names - also sets default output to Excel", OutputSpeciesOptions)
                    .Add(Me, "CheckDeadInput", "Check input of dead trees is consistent")
                    .Add(Me, "ShowImport", "Show button to import surveys from other software")
                    .Add(Me, "UseMultiDropDownsForWorks", "Use option dropdowns for works instead of comments")
                    .Add(Me, "ShowAddSpecies", "Allow species to be added from within tree survey screen")
                    .Add(Me, "InputCircumference", "Enter trunk circumference to calculate diameter")
                    .Add(Me, "InputDiameterCms", "Enter trunk diameters in centimetres (cm) instead of millimetres (mm)")
                    .Add(Me, "AutoSetSurveyor", "Automatically set the surveyor based on the current user")
                    .Add(Me, "SelectAllText", "Select all text when editing an existing field, by Default cursor Is placed after the text To avoid overwriting")
                    .Add(Me, "AutoTab", "Automatically tab to next control after dropdown box selection")
                    ' The BackupsDeleteAfter setter raises any value under 5 to 5, so the box
                    ' cannot store anything smaller.
                    .Add(Me, "BackupsDeleteAfter", "The number of days to hold on to survey backups before deleting them (min 5, default 60)", SettingItem.SettingInput.IntegerBox)

                    .Add(Me, "ISAMethod", "Include fields for ISA TRAQ - will change the labels And total risk score calculation to ISA TRAQ method")
                    .Add(Me, "THREATMethod", "Include fields for THREAT risk methodology - will change the labels and total risk score calculation to THREAT method")
                    ' AmberWarningDaysBefore and AmberWarningDaysAbs are two views of one stored
                    ' signed number, AmberWarningDays. The checkbox sets its sign and the integer
                    ' box sets its size.
                    .Add(Me, "AmberWarningDaysBefore", "Apply RAG colouring for works and inspections in advance of due date")
                    .Add(Me, "AmberWarningDaysAbs", "Apply RAG colouring for works and inspections with amber warning within days of due date", SettingItem.SettingInput.IntegerBox)

                    .Add(Me, "GPS")
                    .Add(Me, "UseGPSToPlot", "Use GPS")
                    ' GPSComPorts runs a WMI device query every time it is read, so this line
                    ' queries the system while the list is built. GPSBaudRates offers only 4800
                    ' and 9600.
                    .Add(Me, "GPSComPort", "GPS Com Port", GPSComPorts)
                    .Add(Me, "GPSBaudRate", "GPS Baud Rate", GPSBaudRates)
                    .Add(Me, "GPSPositionUpdateFrequency", "GPS position update frequency (restart after making change)", SettingItem.SettingInput.IntegerBox)

                    ' Command entry, taking a label, the command to run and the button caption;
                    ' GPSTestCommand is supplied by the subclass.
                    .Add(Me, "Test GPS connection", GPSTestCommand, "Test")

                    .Add(Me, "Export Options")
                    .Add(Me, "SortTreesByType", "Sort trees by type, i.e.trees, then groups, then hedges")
                    .Add(Me, "NumberTreeRangeAsGroup", "Ranges of trees (e.g. T3 to T7) To be numbers within groups (e.g. displayed As G3)")
                    .Add(Me, "SplitCrownSpread", "Split crown spread on different lines")
                    .Add(Me, "ExcludeTPrefix", "Do not prefix trees with 'T' when numbering")
                    .Add(Me, "ShowMInExcelHeight", "Show m in height output")
                    .Add(Me, "ShowMMInExcelTrunk", "Show mm in trunk output")
                    .Add(Me, "WrapExcelTrunk", "Wrap trunk output to fit in narrow columns")
                    .Add(Me, "TrunkEstimateText", "Text/notation to use for estimated trunk diameter", SettingItem.SettingInput.TextBox)
                    .Add(Me, "XLColourCategories", "Colour Excel category column according to BS5837 colour codes")
                    .Add(Me, "ShowRPADecimal", "Number of decimal places for root protection area", SettingItem.SettingInput.IntegerBox)
                    .Add(Me, "ShowRPRDecimal", "Number of decimal places for root protection radius", SettingItem.SettingInput.IntegerBox)
                    .Add(Me, "TrunkSizeEstimatedByDefault", "Trunk size should be estimated by default")
                    .Add(Me, "WorksNoWorksText", "Text to display in works column when no works have been identified for this tree", SettingItem.SettingInput.TextBox)
                    .Add(Me, "WorksCompletedText", "Text to append in works column when works have been completed for this tree", SettingItem.SettingInput.TextBox)
                    .Add(Me, "WorksRemovedText", "Text to append in works column when tree has been removed", SettingItem.SettingInput.TextBox)
                    .Add(Me, "SaveExportedFiles", "Save exported files in job folder (by default exported files are Not saved)")
                    ' SaveWordTemplateAfterExport is a plain auto-property, not a stored setting,
                    ' so its value lasts only while this object exists.
                    .Add(Me, "SaveWordTemplateAfterExport", "Save the Word template after mail merge. This will update the template so that it is linked to the latest output data file. Note this setting is only temporary.")
                    .Add(Me, "UseKeyTreeExport", "Include KeyTree KML export option")

                End With

                'CAD settings
                Dim newCADSettingsList As New SettingItem.Collection
                ' The CAD list is built the same way and shown through CADSettingsView.
                With newCADSettingsList
                    .Add(Me, "CAD Drawing Options")
                    .Add(Me, "CompassPointJoin", "Character(s) between compass direction And distance", SettingItem.SettingInput.TextBox)
                    .Add(Me, "ShowRPACatU", "Show RPA For Cat U trees")
                    .Add(Me, "CADDrawGroupAsPolyline", "Draw group as a cloud/polyline (alternative is drawing each point as a tree)")
                    ' Both leader entries bind to the Input string properties. Those properties
                    ' translate these three captions to and from the stored integers 0, 1 and 2.
                    .Add(Me, "CADShowLeaderOnTreesInput", "Show leaders between trunk and text", New String() {CAD_LEADER_NEVER, CAD_LEADER_MOVED, CAD_LEADER_ALWAYS})
                    .Add(Me, "CADShowLeaderOnObjectsInput", "Show leaders between drawing items And text", New String() {CAD_LEADER_NEVER, CAD_LEADER_MOVED, CAD_LEADER_ALWAYS})
                    .Add(Me, "CADCombineTreeNoAndCategory", "Combine tree no. and category into a Single text block")
                    .Add(Me, "CADFontHeight", "CAD height of tree number and category text (m)", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "OutputSpeciesCAD", "Show species common/botanical names", OutputSpeciesCADOptions)
                    .Add(Me, "CADFontHeightSpecies", "CAD height of species text (m)", SettingItem.SettingInput.DoubleBox)

                    ' The CAD template is chosen with a file dialog limited to DWG or DXF files
                    ' that must already exist. The setting changes only when the dialog returns
                    ' True.
                    With CType(.Add(Me, "CADTemplate", "CAD Template file to use for export", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Location of CAD template to use when exporting survey to CAD"
                        .SelectAction = Sub()
                                            Dim x = New OpenFileDialog
                                            x.Filter = "CAD DWG files (*.dwg)|*.dwg|CAD DXF files (*.dxf)|*.dxf"
                                            x.CheckFileExists = True

                                            Dim res = x.ShowDialog
                                            If res <> True Then Exit Sub

                                            CADTemplate = x.FileName

                                        End Sub
                    End With
                    ' Same selection steps as the CAD template above, writing CADTHREATSTemplate.
                    With CType(.Add(Me, "CADTHREATSTemplate", "CAD Template file to use for THREATS survey exports", SettingItem.SettingInput.FileName), FileSettingItem)
                        .Notes = "Location of CAD template to use when exporting THREATS surveys to CAD"
                        .SelectAction = Sub()
                                            Dim x = New OpenFileDialog
                                            x.Filter = "CAD DWG files (*.dwg)|*.dwg|CAD DXF files (*.dxf)|*.dxf"
                                            x.CheckFileExists = True

                                            Dim res = x.ShowDialog
                                            If res <> True Then Exit Sub

                                            CADTHREATSTemplate = x.FileName

                                        End Sub
                    End With
                    .Add(Me, "DefaultMapFile", "Default plan to use for all new surveys - typically used by organisations carrying out risk surveys of a fixed area", SettingItem.SettingInput.FileName)
                    .Add(Me, "ExcludeHyphenPrefix", "Exclude a hyphen between tree number And BS5837 category")
                    .Add(Me, "MultipleSpeciesText", "Text to use for output to CAD where three or more species in a group", SettingItem.SettingInput.TextBox)

                    .Add(Me, "CADColourText", "Colour text according To BS5837 and risk ratings (restart needed)")
                    .Add(Me, "CADColourCanopy", "Colour canopy according To BS5837")
                    .Add(Me, "CADColourLeader", "Colour leader according To BS5837")
                    .Add(Me, "CADColourTrunk", "Colour trunk according To BS5837")
                    .Add(Me, "CADRPAColour", "Colour of RPA if not using BS5837", SettingItem.SettingInput.ColourPicker)

                    .Add(Me, "CADHedgeAsWaves", "Plot hedges using wavey lines")
                    ' The three dead-tree entries share CADDeadTreeOutputOptions, which offers
                    ' None and Normal. Each setting defaults to None when nothing is stored.
                    .Add(Me, "CADDeadTreeCanopyOutput", "Draw dead tree canopies as", CADDeadTreeOutputOptions)
                    .Add(Me, "CADDeadTreeRPAOutput", "Draw dead tree RPA as", CADDeadTreeOutputOptions)
                    .Add(Me, "CADDeadTreeShadowOutput", "Draw dead tree shadows as", CADDeadTreeOutputOptions)
                    ' CADCurveTolerance is stored by the subclass; the other CAD values in this
                    ' list are SettingValue-backed properties further down this class.
                    .Add(Me, "CADCurveTolerance", "Curve regeneration tolerance - default 0.01 will move between smoother curves (small value) or faster drawing (large value)", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "CADHatchAngle", "Angle of hatching on canopy", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "CADHatchTrunkName", "Name of hatching used on trunks", SettingItem.SettingInput.TextBox)
                    .Add(Me, "CADHatchName", "Name of hatching used on canopy", SettingItem.SettingInput.TextBox)
                    .Add(Me, "CADHatchGroupName", "Name of hatching used on group", SettingItem.SettingInput.TextBox)
                    .Add(Me, "CADCanopyGroupHatchDifferent", "Use separate layers for group canopy hatching")
                    .Add(Me, "CADHatchScaleM", "Scale of hatching on canopy (m)", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "CADInspectionRadius", "Radius of circle highlighting tree inspeection status (m)", SettingItem.SettingInput.DoubleBox)


                    .Add(Me, "CADTextOffsetX", "Offset of text from edge of trunk (X) (m)", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "CADTextOffsetY", "Offset of text from edge of trunk (Y) (m)", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "CADTextStyleTreeNo", "Name of style to use for tree no. text", SettingItem.SettingInput.TextBox)
                    .Add(Me, "CADTextStyleCategory", "Name of style to use for category text", SettingItem.SettingInput.TextBox)
                    .Add(Me, "CADTextStyleSpecies", "Name of style to use for species text", SettingItem.SettingInput.TextBox)

                    .Add(Me, "CADPromptBeforeMoving", "Prompt before moving any tree")

                End With

                With newCADSettingsList
                    .Add(Me, "Other Options")
                    .Add(Me, "CAVATUnitValueFactor", "CAVAT Unit Value for tree valuation", SettingItem.SettingInput.DoubleBox)
                    .Add(Me, "AutoHideTreeToPlot", "Hide tree details when plotting")

                    ' Command entry for DeleteOldFilesCommand, which the subclass supplies.
                    .Add(Me, "Remove old application files", DeleteOldFilesCommand, "Remove")

                End With

                sw.Restart("Layers")

                With newCADSettingsList
                    .Add(Me, "CAD Layer Names - translate arbEvolve layer names as ...")
                    ' One entry per stored layer translation. The property path
                    ' CADLayerTranslation[key] goes through the default indexer, so editing the
                    ' entry edits that LayerTranslation object in the static data. Translations
                    ' added after the build get no entry, because the list is cached.
                    For Each l In aEStatic.ArbStaticData.LayerTranslations
                        Dim layerItem = TryCast(.Add(Me, "CADLayerTranslation[" & l.Key & "]", l.Key, SettingItem.SettingInput.CADLayer), CADLayerSettingItem)
                    Next
                End With

                sw.Finish()

                ' The finished lists replace the placeholders. Views created from this point on
                ' the new collections see the full contents.
                _SettingsList = newSettingsList
                _CADSettingsList = newCADSettingsList

            End If

            Return _SettingsList

        End Get
    End Property

    ''' <summary>
    ''' Setting Search refreshes both views, so MatchSetting runs again for every item in each list.
    ''' The change is then announced so that the search box binding updates.
    ''' </summary>
    Public Property Search As String
        Get
            Return _Search
        End Get
        Set(value As String)
            _Search = value
            SettingsView.Refresh()
            CADSettingsView.Refresh()
            OnPropertyChanged("Search")
        End Set
    End Property

    ''' <summary>
    ''' Clears the search text so that every setting shows again.
    ''' </summary>
    Protected _ClearSearchCommand As New RelayCommand(Sub()
                                                          Me.Search = ""
                                                          OnPropertyChanged("Search")
                                                      End Sub)

    Public ReadOnly Property ClearSearchCommand As RelayCommand
        Get
            Return _ClearSearchCommand

        End Get
    End Property

    ''' <summary>
    ''' Background job that reads SettingsList to force the build off the UI thread. It then raises
    ''' change notifications for both views, so bindings that first received Nothing read them again
    ''' and get real views.
    ''' </summary>
    Private tbwLoadSettings As New TimedBackgroundWorker("tbwLoadSettings", Sub()
                                                                                Dim loadedSettings = SettingsList
                                                                                OnPropertyChanged("SettingsView")
                                                                                OnPropertyChanged("CADSettingsView")
                                                                            End Sub)

    ''' <summary>
    ''' Returns Nothing until the lists exist, after starting the background build if it is not
    ''' already running. Once the lists are built, it returns the default collection view of
    ''' SettingsList.
    ''' </summary>
    Public ReadOnly Property SettingsView As ICollectionView
        Get
            If _SettingsList Is Nothing Then  ' SettingList creation is time consuming - create in the background to free UI thread
                If Not tbwLoadSettings.IsBusy Then
                    tbwLoadSettings.TriggerWork()
                End If
                Return Nothing
            End If

            Dim vw = CollectionViewSource.GetDefaultView(SettingsList)
            ' The default view is shared per collection, so the filter is attached only once and
            ' stays in place on later reads.
            If vw.Filter Is Nothing Then
                vw.Filter = New Predicate(Of Object)(AddressOf MatchSetting)
            End If
            Return vw

        End Get
    End Property

    Public ReadOnly Property CADSettingsView As ICollectionView
        Get
            If _SettingsList Is Nothing Then  ' SettingList creation is time consuming - create in the background to free UI thread
                If Not tbwLoadSettings.IsBusy Then
                    tbwLoadSettings.TriggerWork()
                End If
                Return Nothing
            End If

            ' The CAD view is built on the CAD field directly. The check above on _SettingsList is
            ' enough because both lists are assigned together.
            Dim vw = CollectionViewSource.GetDefaultView(_CADSettingsList)
            If vw.Filter Is Nothing Then
                vw.Filter = New Predicate(Of Object)(AddressOf MatchSetting)
            End If
            Return vw

        End Get
    End Property

    ''' <summary>
    ''' Filter for both settings views. An item passes when Search is empty, when its description
    ''' contains the search text ignoring case, or, for file items, when their notes contain it.
    ''' Otherwise a heading passes if any of its children passes, and any other item passes if its
    ''' parent passes on description or notes, so a matching heading shows its whole section.
    ''' </summary>
    Private Function MatchSetting(item As Object) As Boolean
        ' Static local that keeps its value between calls on this instance. While it is True, a
        ' parent is tested only on its own description and notes and does not go on into its
        ' children, which would lead straight back to the item being tested.
        Static Doing As Boolean = False

        If String.IsNullOrEmpty(Search) Then
            Return True
        End If
        Dim setting As SettingItem = CType(item, SettingItem)
        ' ToLower on both sides makes this a case-insensitive substring test.
        If setting.Description.ToLower.Contains(Search.ToLower) Then
            Return True
        End If
        ' Example: the search text dropbox does not match the Survey files location description
        ' but does match its notes, so that item shows. Its File Locations heading then shows
        ' through the child loop below.
        If TypeOf (item) Is FileSettingItem AndAlso Not String.IsNullOrEmpty(TryCast(item, FileSettingItem).Notes) _
                                                AndAlso TryCast(item, FileSettingItem).Notes.ToLower.Contains(Search.ToLower) Then
            Return True

        ElseIf Doing Then   ' prevent circular loops by blocking when the settings search loop returns to parent settings - to ensure adequate search of children settings within TitleSettingItems
            Return False

        ElseIf TypeOf (item) Is TitleSettingItem Then
            ' A heading shows when at least one child passes. Each child call may test this
            ' heading again with Doing set, and that test stops after the description and notes
            ' checks.
            For Each s In TryCast(item, TitleSettingItem).ChildSettings
                If MatchSetting(s) Then
                    Return True
                End If
            Next

        Else
            ' Example: with the search text screen, the item Include space on a separate line in
            ' keyboard fails its own tests, so its parent Screen/Keyboard is tested with Doing
            ' set. The heading matches on its description, so the item is shown. Doing is cleared
            ' straight afterwards so the next item starts afresh.
            Doing = True
            Dim ans = MatchSetting(setting.ParentSetting)
            Doing = False
            Return ans
        End If
        Return False

    End Function

    ''' <summary>
    ''' Prepares the stored layer translations for CAD use. First it removes each entry whose key
    ''' repeats an earlier key exactly, keeping the first. Then it makes sure each layer in
    ''' CADDefaultLayers has a translation and sets that translation's default colour.
    ''' </summary>
    Public Sub InitialiseCADLayers()
        ' remove duplicate arbEvolve names from layer translations

        Dim keys As New Dictionary(Of String, String)
        ' Repeats are collected first and removed after the loop, because removing items from
        ' LayerTranslations while a For Each runs over it would stop the enumeration.
        Dim dupKeys As New IQItem.Collection(Of LayerTranslation)
        For Each l In aEStatic.ArbStaticData.LayerTranslations
            ' The Dictionary compares keys case-sensitively, so keys such as Trunk and trunk both
            ' survive this pass. The indexer, which ignores case, then returns whichever of them
            ' comes first.
            If keys.ContainsKey(l.Key) Then
                dupKeys.Add(l)
            Else
                keys.Add(l.Key, l.Key)
            End If
        Next
        For Each l In dupKeys
            aEStatic.ArbStaticData.LayerTranslations.Remove(l)
        Next

        ' Reading the indexer creates any translation that is missing, so after this loop each
        ' default layer name has an entry carrying its default colour. The first read of
        ' CADDefaultLayers here also builds the colour table.
        For Each c In CADDefaultLayers
            Dim l = Me.CADLayerTranslation(c.Key)
            l.DefaultColour = c.Value
        Next

    End Sub

    ''' <summary>
    ''' Finds the translation whose key equals the given layer name, ignoring case, by a linear
    ''' scan. A name with no match is added to the static data as a new translation with both key
    ''' and description set to that name, so even a read can change the stored data.
    ''' </summary>
    Default Public ReadOnly Property CADLayerTranslation(aELayerName As String) As LayerTranslation
        Get
            For Each ilt In aEStatic.ArbStaticData.LayerTranslations
                If ilt.Key.ToLower = aELayerName.ToLower Then
                    Return ilt
                End If
            Next
            Dim lt As New LayerTranslation With {.Key = aELayerName, .Description = aELayerName}
            aEStatic.ArbStaticData.LayerTranslations.Add(lt)
            Return lt
        End Get
    End Property

    ''' <summary>
    ''' Methodology flags filled in by the first read of CADDefaultLayers. The Add...Layers helpers
    ''' use them to skip the layer families of methodologies that no survey type uses. They are only
    ''' ever set to True.
    ''' </summary>
    Private Property hasBS5837 As Boolean = False
    Private Property hasTHREATS As Boolean = False
    Private Property hasTRAQ As Boolean = False
    Private Property hasWorksInspections As Boolean = False

    ''' <summary>
    ''' Names that already carry the arbEvolve prefix are used as they stand in the colour table.
    ''' The shorter names, such as Trunk, Canopy and RPA, are suffixes that the LayerName functions
    ''' combine with a category, a code or a RAG status.
    ''' </summary>
    Public Const AE_LAYER_SELECTED_TREE As String = "arbEvolve Selected Tree"
    Public Const AE_LAYER_REFERENCE_POINTS As String = "arbEvolve Reference Points"
    Public Const AE_LAYER_TRUNK As String = "Trunk"
    Public Const AE_LAYER_TRUNK_HATCH As String = "Trunk hatch"
    Public Const AE_LAYER_RPA As String = "RPA"
    Public Const AE_LAYER_CANOPY As String = "Canopy"
    Public Const AE_LAYER_CANOPY_HATCH As String = "Canopy hatch"
    Public Const AE_LAYER_CANOPY_HATCH_GROUP As String = "Group canopy hatch"
    Public Const AE_LAYER_NUMBER As String = "Text Number"
    Public Const AE_LAYER_SPECIES As String = "Text Species"
    Public Const AE_LAYER_CATEGORY As String = "Text Category"
    Public Const AE_LAYER_LEADER As String = "Leader"
    Public Const AE_LAYER_INSPECTION As String = "Inspection"
    Public Const AE_LAYER_SHADOW As String = "Shadow"
    Public Const AE_LAYER_DELETED As String = "arbEvolve Deleted"
    Public Const AE_LAYER_RESTRICTED_ROOTING As String = "arbEvolve Restricted Rooting"
    Public Const AE_LAYER_POI As String = "arbEvolve Points of Interest"
    Public Const AE_LAYER_POINT As String = "arbEvolve Point"
    Public Const AE_LAYER_POINTS As String = "arbEvolve Points"
    Public Const AE_LAYER_SELECTED As String = "arbEvolve Selected"
    Public Const AE_LAYER_GRID As String = "arbEvolve Grid"

    ''' <summary>
    ''' Layer-name-to-colour table, built on the first read of CADDefaultLayers and kept from then
    ''' on. Later changes to the CADColour settings or to the survey types do not rebuild it.
    ''' </summary>
    Private _CADCustomLayers As Dictionary(Of String, System.Drawing.Color)

    Private ReadOnly Property CADDefaultLayers As Dictionary(Of String, System.Drawing.Color)
        Get
            ' The table is built once. The flags must be set from the non-deleted survey types
            ' before any Add...Layers call, because each helper exits early when its flag is
            ' False. Custom survey types count as BS5837 here.
            If _CADCustomLayers Is Nothing Then
                For Each st In ArbStaticData.SurveyTypes
                    If Not st.IsDeleted Then
                        Select Case st.GetMethodology(st)
                            Case SurveyType.Methodologies.BS5837
                                hasBS5837 = True
                            Case SurveyType.Methodologies.THREAT
                                hasTHREATS = True
                            Case SurveyType.Methodologies.TRAQ
                                hasTRAQ = True
                            Case SurveyType.Methodologies.WorksInspections
                                hasWorksInspections = True
                            Case SurveyType.Methodologies.Custom
                                hasBS5837 = True
                        End Select
                    End If
                Next

                ' A single palette instance supplies every coloured entry in the table.
                Dim colours = New ArbColourPalette()
                _CADCustomLayers = New Dictionary(Of String, System.Drawing.Color)

                ' Dictionary.Add throws ArgumentException on a repeated key, so each layer name
                ' added during this build must be distinct.
                _CADCustomLayers.Add(AE_LAYER_SELECTED_TREE, System.Drawing.Color.YellowGreen)
                _CADCustomLayers.Add(AE_LAYER_REFERENCE_POINTS, System.Drawing.Color.Red)

                ' Example: with only BS5837 survey types and CADColourTrunk False, the Trunk call
                ' adds four black layers, arbEvolve Cat A Trunk through arbEvolve Cat U Trunk.
                ' AddCommonLayers then adds its twelve RAG layers, giving sixteen entries in all.
                AddCommonLayers(AE_LAYER_TRUNK, CADColourTrunk, colours)

                AddCommonLayers(AE_LAYER_TRUNK_HATCH, CADColourTrunk, colours)

                AddCommonLayers(AE_LAYER_CANOPY, CADColourCanopy, colours)

                AddCommonLayers(AE_LAYER_CANOPY_HATCH, CADColourCanopy, colours)
                AddCommonLayers(AE_LAYER_CANOPY_HATCH_GROUP, CADColourCanopy, colours)

                ' The RPA category layers are coloured by BS5837 category whatever the CADColour
                ' settings say. The shadow layers further down are black.
                AddBS5837Layers(AE_LAYER_RPA, True, colours)

                AddCommonLayers(AE_LAYER_NUMBER, CADColourText, colours)
                AddCommonLayers(AE_LAYER_SPECIES, CADColourText, colours)

                ' Category text follows CADColourText but gets only the BS5837 set, whereas tree
                ' number and species text also get the other methodology and RAG layers.
                AddBS5837Layers(AE_LAYER_CATEGORY, CADColourText, colours)

                AddCommonLayers(AE_LAYER_LEADER, CADColourLeader, colours)

                AddBS5837Layers(AE_LAYER_SHADOW, False, Nothing)

                ' Fixed layers with hard-coded colours, added whatever methodologies are in use.
                _CADCustomLayers.Add(AE_LAYER_DELETED, System.Drawing.Color.LightGray)

                _CADCustomLayers.Add(AE_LAYER_RESTRICTED_ROOTING, System.Drawing.Color.Purple)

                _CADCustomLayers.Add(AE_LAYER_POI, System.Drawing.Color.Purple)
                _CADCustomLayers.Add(AE_LAYER_POINT, System.Drawing.Color.Red)
                _CADCustomLayers.Add(AE_LAYER_POINTS, System.Drawing.Color.Magenta)
                _CADCustomLayers.Add(AE_LAYER_SELECTED, System.Drawing.Color.Red)
                _CADCustomLayers.Add(AE_LAYER_GRID, System.Drawing.Color.LightGray)

            End If

            Return _CADCustomLayers

        End Get
    End Property

    ''' <summary>
    ''' Adds one layer family for a suffix. When coloured is False the methodology helpers receive
    ''' Nothing and fall back to black. The twelve works, inspection and combined RAG layers are
    ''' then added in every case, always from the palette, so palette must not be Nothing.
    ''' </summary>
    Private Sub AddCommonLayers(layerSuffix As String, coloured As Boolean, palette As ArbColourPalette)

        If coloured Then
            AddBS5837Layers(layerSuffix, coloured, palette)
            AddTHREATSLayers(layerSuffix, palette)
            AddWorksLayers(layerSuffix, palette)
            AddInspectionsLayers(layerSuffix, palette)

        Else
            AddBS5837Layers(layerSuffix, coloured, Nothing)
            AddTHREATSLayers(layerSuffix, Nothing)
            AddWorksLayers(layerSuffix, Nothing)
            AddInspectionsLayers(layerSuffix, Nothing)

        End If

        ' Inspections don't use real colours, as they must be flagged as issues - use Red, Amber/Orange, Yellow, Dark Grey from palette.

        _CADCustomLayers.Add(LayerNameInspections(layerSuffix, RiskRating.Statuses.Red), palette.Red)
        _CADCustomLayers.Add(LayerNameInspections(layerSuffix, RiskRating.Statuses.Amber), palette.Amber)
        _CADCustomLayers.Add(LayerNameInspections(layerSuffix, RiskRating.Statuses.Yellow), palette.Yellow)
        _CADCustomLayers.Add(LayerNameInspections(layerSuffix, RiskRating.Statuses.Green), palette.DarkGrey)

        ' The works RAG layers match the inspection set above except that Green uses the palette
        ' green rather than dark grey. These RAG layers are added regardless of the methodology
        ' flags.
        _CADCustomLayers.Add(LayerNameWorks(layerSuffix, RiskRating.Statuses.Red), palette.Red)
        _CADCustomLayers.Add(LayerNameWorks(layerSuffix, RiskRating.Statuses.Amber), palette.Amber)
        _CADCustomLayers.Add(LayerNameWorks(layerSuffix, RiskRating.Statuses.Yellow), palette.Yellow)
        _CADCustomLayers.Add(LayerNameWorks(layerSuffix, RiskRating.Statuses.Green), palette.Green)

        ' The combined works-and-inspection layers use the same colours as the works set, and
        ' their names use the word Works_Inspections instead.
        _CADCustomLayers.Add(LayerNameWorksInspections(layerSuffix, RiskRating.Statuses.Red), palette.Red)
        _CADCustomLayers.Add(LayerNameWorksInspections(layerSuffix, RiskRating.Statuses.Amber), palette.Amber)
        _CADCustomLayers.Add(LayerNameWorksInspections(layerSuffix, RiskRating.Statuses.Yellow), palette.Yellow)
        _CADCustomLayers.Add(LayerNameWorksInspections(layerSuffix, RiskRating.Statuses.Green), palette.Green)

    End Sub

    ' Layer Names
    ' Layers = CatA, CatB, CatC, CatU, THREAT1, THREAT2, ....

    '    arbEvolve(Layer Suffix)

    Public Shared Function LayerNameBS5837(layerSuffix As String, category As String) As String
        ' Example: LayerNameBS5837 with suffix Canopy hatch and category A gives arbEvolve Cat A
        ' Canopy hatch. Spaces are kept; only the characters that CleanLayerNames lists are
        ' replaced.
        Return CleanLayerNames("arbEvolve Cat " & category & " " & layerSuffix)
    End Function

    Public Shared Function LayerNameTHREATS(layerSuffix As String, code As Integer) As String
        ' AddTHREATSLayers passes codes 1 to 7, giving names such as arbEvolve THREATS 3 Canopy.
        Return CleanLayerNames("arbEvolve THREATS " & code.ToString & " " & layerSuffix)
    End Function

    Public Shared Function LayerNameTRAQ(layerSuffix As String, code As Integer) As String
        Return CleanLayerNames("arbEvolve TRAQ " & code.ToString & " " & layerSuffix)
    End Function


    ''' <summary>
    ''' Name for a layer with no category or code, for example arbEvolve Trunk.
    ''' </summary>
    Public Shared Function LayerNameStandard(layerSuffix As String) As String
        Return CleanLayerNames("arbEvolve " & layerSuffix)
    End Function

    ' Works and Inspection Layers

    ' arbEvolve(Colour pallette)(Works / Inspections)(Work / Insp code)(Layer suffix) 
    '    ... AE_Layer_Work_[work / insp code]
    '    ... AE_Layer_Insp_[work / insp code]

    Public Shared Function LayerNameWorks(layerSuffix As String, code As WorkPriority) As String
        ' A Nothing priority gives the None name, for example arbEvolve Works None Trunk.
        ' AddWorksLayers adds that layer after the per-priority ones.
        If code Is Nothing Then
            Return CleanLayerNames("arbEvolve Works None " & layerSuffix)
        Else
            ' The middle of the name is whatever the priority's ToString produces, after
            ' CleanLayerNames has replaced any disallowed characters.
            Return CleanLayerNames("arbEvolve Works " & code.ToString & " " & layerSuffix)
        End If
    End Function

    ''' <summary>
    ''' RAG overload: the status text comes from RiskRating.StatusKey, so works layers exist both
    ''' per priority and per RAG status.
    ''' </summary>
    Public Shared Function LayerNameWorks(layerSuffix As String, rag As RiskRating.Statuses) As String
        Return CleanLayerNames("arbEvolve Works " & RiskRating.StatusKey(rag) & " " & layerSuffix)
    End Function

    Public Shared Function LayerNameInspections(layerSuffix As String, riskRating As RiskRating) As String
        ' A Nothing rating gives the None name, for example arbEvolve Inspections None Canopy. A
        ' rating's own ToString fills the middle part otherwise.
        If riskRating Is Nothing Then
            Return CleanLayerNames("arbEvolve Inspections None " & layerSuffix)
        Else
            Return CleanLayerNames("arbEvolve Inspections " & riskRating.ToString & " " & layerSuffix)
        End If
    End Function

    Public Shared Function LayerNameInspections(layerSuffix As String, rag As RiskRating.Statuses) As String
        Return CleanLayerNames("arbEvolve Inspections " & RiskRating.StatusKey(rag) & " " & layerSuffix)

    End Function

    Public Shared Function LayerNameWorksInspections(layerSuffix As String, rag As RiskRating.Statuses) As String
        Return CleanLayerNames("arbEvolve Works_Inspections " & RiskRating.StatusKey(rag) & " " & layerSuffix)

    End Function

    ''' <summary>
    ''' Replaces each character listed in the comment below with an underscore, using one Replace
    ''' call per character. Example: arbEvolve Works 1/2 Trunk becomes arbEvolve Works 1_2 Trunk.
    ''' Every other character, including spaces, passes through unchanged.
    ''' </summary>
    Private Shared Function CleanLayerNames(name As String) As String

        ' cannot contain any of the following <>/\":;?*|,=`

        For Each c As Char In "<>/\"":;?*|,=`".ToCharArray
            name = name.Replace(c, "_")
        Next
        Return name

    End Function

    ''' <summary>
    ''' Adds the four BS5837 category layers, A, B, C and U, for a suffix, or nothing when no survey
    ''' type uses BS5837. Black is used when no palette is given or coloured is False; otherwise
    ''' each layer gets its palette category colour.
    ''' </summary>
    Private Sub AddBS5837Layers(layerSuffix As String, coloured As Boolean, colours As ArbColourPalette)
        ' only include for BS methodology
        If Not hasBS5837 Then Exit Sub

        If colours Is Nothing Or Not coloured Then
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "A"), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "B"), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "C"), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "U"), System.Drawing.Color.Black)
        Else
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "A"), colours.BS_Cat_A)
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "B"), colours.BS_Cat_B)
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "C"), colours.BS_Cat_C)
            _CADCustomLayers.Add(LayerNameBS5837(layerSuffix, "U"), colours.BS_Cat_U)
        End If
    End Sub

    ''' <summary>
    ''' Seven THREATS layers, codes 1 to 7, in black when no palette is given, or in the matching
    ''' palette colours otherwise.
    ''' </summary>
    Private Sub AddTHREATSLayers(layerSuffix As String, colours As ArbColourPalette)
        ' only include for THREATS methodology
        If Not hasTHREATS Then Exit Sub

        If colours Is Nothing Then
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 1), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 2), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 3), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 4), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 5), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 6), System.Drawing.Color.Black)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 7), System.Drawing.Color.Black)
        Else
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 1), colours.THREATS_1)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 2), colours.THREATS_2)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 3), colours.THREATS_3)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 4), colours.THREATS_4)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 5), colours.THREATS_5)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 6), colours.THREATS_6)
            _CADCustomLayers.Add(LayerNameTHREATS(layerSuffix, 7), colours.THREATS_7)
        End If

    End Sub

    Private Sub AddTRAQLayers(layerSuffix As String, colours As ArbColourPalette)
        ' only include for TRAQ methodology
        If Not hasTRAQ Then Exit Sub

        If colours Is Nothing Then
            _CADCustomLayers.Add(LayerNameTRAQ(layerSuffix, 1), System.Drawing.Color.Black)
        Else
            _CADCustomLayers.Add(LayerNameTRAQ(layerSuffix, 1), System.Drawing.Color.Black)
        End If

    End Sub

    ''' <summary>
    ''' Adds one layer per non-deleted work priority, coloured by the palette indexer or black, and
    ''' then one black None layer. The CType on Nothing selects the WorkPriority overload of
    ''' LayerNameWorks, since a bare Nothing could also convert to the RiskRating.Statuses enum.
    ''' </summary>
    Private Sub AddWorksLayers(layerSuffix As String, colours As ArbColourPalette)
        ' only include for Works methodology
        If Not hasWorksInspections Then Exit Sub

        If colours Is Nothing Then
            For Each w As WorkPriority In ArbStaticData.WorkPriorities
                If Not w.IsDeleted Then
                    _CADCustomLayers.Add(LayerNameWorks(layerSuffix, w), System.Drawing.Color.Black)
                End If
            Next
        Else
            For Each w As WorkPriority In ArbStaticData.WorkPriorities
                If Not w.IsDeleted Then
                    _CADCustomLayers.Add(LayerNameWorks(layerSuffix, w), colours(w))
                End If
            Next
        End If
        _CADCustomLayers.Add(LayerNameWorks(layerSuffix, CType(Nothing, WorkPriority)), System.Drawing.Color.Black)
    End Sub

    ''' <summary>
    ''' Adds one layer per non-deleted risk rating, coloured by palette.Inspection or black, and
    ''' then one black None layer. The CType picks the RiskRating overload over the Statuses one.
    ''' </summary>
    Private Sub AddInspectionsLayers(layerSuffix As String, colours As ArbColourPalette)
        ' only include for Works-Inspection methodology
        If Not hasWorksInspections Then Exit Sub

        If colours Is Nothing Then
            For Each w As RiskRating In ArbStaticData.RiskRatings
                If Not w.IsDeleted Then
                    _CADCustomLayers.Add(LayerNameInspections(layerSuffix, w), System.Drawing.Color.Black)
                End If
            Next
        Else
            For Each w As RiskRating In ArbStaticData.RiskRatings
                If Not w.IsDeleted Then
                    _CADCustomLayers.Add(LayerNameInspections(layerSuffix, w), colours.Inspection(w))
                End If
            Next
        End If
        _CADCustomLayers.Add(LayerNameInspections(layerSuffix, CType(Nothing, RiskRating)), System.Drawing.Color.Black)
    End Sub

    ''' <summary>
    ''' In-memory flag that is not written to the settings store, so it starts False in each new
    ''' instance.
    ''' </summary>
    Private _CADAllowMoveObjects As Boolean = False
    Public Property CADAllowMoveObjects As Boolean
        Get
            Return _CADAllowMoveObjects
        End Get
        Set(value As Boolean)
            _CADAllowMoveObjects = value
            OnPropertyChanged("CADAllowMoveObjects")
        End Set
    End Property

    ''' <summary>
    ''' Typed accessor for one stored setting. Values are held as text in ArbStaticData.OurSettings,
    ''' keyed by name. The typed Setting overloads parse on read and format on write, and GetValue
    ''' caches the parsed result until the next write through this instance.
    ''' </summary>
    Private Class SettingValue(Of T)
        Protected settings As aESettings
        Protected valueLoaded As Boolean
        Protected defaultValue As T
        Protected loadedValue As T

        Public Sub New(settings As aESettings, defaultValue As T)
            Me.settings = settings
            Me.defaultValue = defaultValue
        End Sub

        ''' <summary>
        ''' Returns the cached value after the first call. The loader runs only on the first call,
        ''' or after a write has cleared valueLoaded, so changes made to OurSettings without going
        ''' through this instance are not seen while the cache holds.
        ''' </summary>
        Protected Function GetValue(memberName As String, load As dfGetValue) As T
            If valueLoaded Then
                Return Me.loadedValue
            End If
            loadedValue = load()
            Me.valueLoaded = True
            Return Me.loadedValue
        End Function

        ''' <summary>
        ''' Raw text access by key. An exact key match wins; failing that, an entry stored under the
        ''' all-lowercase key is moved to the given casing so that later exact lookups find it. A
        ''' key missing both ways reads as the empty string, which the typed overloads treat as a
        ''' signal to use the default.
        ''' </summary>
        Default Public Property Setting(key As String) As String
            Get
                If aEStatic.ArbStaticData.OurSettings.ContainsKey(key) Then
                    Return aEStatic.ArbStaticData.OurSettings(key).SettingValue
                ElseIf aEStatic.ArbStaticData.OurSettings.ContainsKey(key.ToLower) Then
                    ' Example: reading CADHatchName when only cadhatchname is stored re-keys that
                    ' entry as CADHatchName and returns its value.
                    Dim a = aEStatic.ArbStaticData.OurSettings(key.ToLower)
                    a.SettingKey = key
                    aEStatic.ArbStaticData.OurSettings.Remove(key.ToLower)
                    aEStatic.ArbStaticData.OurSettings.Add(a.SettingKey, a)
                    Return aEStatic.ArbStaticData.OurSettings(key).SettingValue
                End If
                Return ""
            End Get
            Set(value As String)
                ' A write updates an existing entry in place, re-keys a lowercase entry as the
                ' getter does, or creates a new ArbEvolveSetting. A new setting is added both to
                ' the lookup dictionary and to the ArbEvolveSettings collection, so the two stay
                ' in step.
                If aEStatic.ArbStaticData.OurSettings.ContainsKey(key) Then
                    aEStatic.ArbStaticData.OurSettings(key).SettingValue = value

                ElseIf aEStatic.ArbStaticData.OurSettings.ContainsKey(key.ToLower) Then
                    Dim a = aEStatic.ArbStaticData.OurSettings(key.ToLower)
                    a.SettingKey = key
                    a.SettingValue = value
                    aEStatic.ArbStaticData.OurSettings.Remove(key.ToLower)
                    aEStatic.ArbStaticData.OurSettings.Add(a.SettingKey, a)
                Else
                    Dim s As New ArbEvolveSetting With {.SettingKey = key, .SettingValue = value}
                    aEStatic.ArbStaticData.OurSettings.Add(key, s)
                    aEStatic.ArbStaticData.ArbEvolveSettings.Add(s)
                End If
                ' Marks the static data dirty and drops this instance's cached value, so the next
                ' read parses the new text.
                aEStatic.ArbStaticData.IsDirty = True
                Me.valueLoaded = False
            End Set
        End Property
        ''' <summary>
        ''' String overload: only an exact key match is read. Unlike the one-argument form, it does
        ''' not look for a lowercase entry and returns the default instead. Writes go through the
        ''' one-argument setter.
        ''' </summary>
        Default Public Property Setting(key As String, defaultValue As String) As String
            Get
                If aEStatic.ArbStaticData.OurSettings.ContainsKey(key) Then
                    Return aEStatic.ArbStaticData.OurSettings(key).SettingValue
                End If
                Return defaultValue
            End Get
            Set(value As String)
                Me(key) = value
            End Set
        End Property

        ''' <summary>
        ''' Colours are stored as R, G, B text; for example, FromArgb(139, 0, 0) is stored as 139,
        ''' 0, 0. Alpha is not stored, so the colour reads back as opaque.
        ''' </summary>
        Default Public Property Setting(key As String, defaultValue As System.Drawing.Color) As System.Drawing.Color
            Get
                If aEStatic.ArbStaticData.OurSettings.ContainsKey(key) Then
                    Return ColourFromString(aEStatic.ArbStaticData.OurSettings(key).SettingValue)
                End If
                Return defaultValue
            End Get
            Set(value As System.Drawing.Color)
                Me(key) = value.R.ToString & ", " & value.G.ToString & ", " & value.B.ToString
            End Set
        End Property

        ''' <summary>
        ''' Expects at least three comma-separated integers; text in any other shape makes the index
        ''' or CInt throw.
        ''' </summary>
        Private Function ColourFromString(text As String) As System.Drawing.Color
            Return System.Drawing.Color.FromArgb(CInt(text.Split(","c)(0)), CInt(text.Split(","c)(1)), CInt(text.Split(","c)(2)))
        End Function

        ''' <summary>
        ''' The numeric overloads read through the one-argument form, so they get the lowercase
        ''' re-keying. Empty or non-numeric text returns the default instead of raising an error.
        ''' Example: stored text abc with a default of 0.5 reads as 0.5.
        ''' </summary>
        Default Public Property Setting(key As String, defaultValue As Double) As Double
            Get
                Dim ans As String = Me(key)
                If ans = "" Then Return defaultValue
                If Not IsNumeric(ans) Then Return defaultValue
                Return CDbl(ans)
            End Get
            Set(value As Double)
                Me(key) = value.ToString
            End Set
        End Property
        Default Public Property Setting(key As String, defaultValue As Integer) As Integer
            Get
                Dim ans As String = Me(key)
                If ans = "" Then Return defaultValue
                If Not IsNumeric(ans) Then Return defaultValue
                Return CInt(ans)
            End Get
            Set(value As Integer)
                Me(key) = value.ToString
            End Set
        End Property
        ''' <summary>
        ''' Empty text gives the default. Otherwise 1, or any text starting with Y or T in either
        ''' case, is True, and everything else is False. Example: yes and True read as True, while
        ''' 0, no and False read as False. Writes store 1 or 0.
        ''' </summary>
        Default Public Property Setting(key As String, defaultValue As Boolean) As Boolean
            Get
                Dim ans As String = Me(key)
                If ans = "" Then
                    Return defaultValue

                ElseIf ans = "1" Or ans.Substring(0, 1).ToUpper = "Y" Or ans.Substring(0, 1).ToUpper = "T" Then
                    Return True

                End If
                Return False
            End Get
            Set(value As Boolean)
                If value Then
                    Me(key) = "1"
                Else
                    Me(key) = "0"
                End If

            End Set
        End Property

        ''' <summary>
        ''' Loader passed to GetValue; each typed subclass supplies a lambda that calls the matching
        ''' Setting overload.
        ''' </summary>
        Public Delegate Function dfGetValue() As T

    End Class

    ''' <summary>
    ''' Pattern used by each SettingValue-backed property below: the property passes its own name as
    ''' both the storage key and the PropertyChanged name. Renaming a property without keeping the
    ''' string therefore loses its saved value and breaks its notifications.
    ''' </summary>
    Public Property CADHatchAngle As Integer
        Get
            Return _CADHatchAngle("CADHatchAngle")
        End Get
        Set(value As Integer)
            _CADHatchAngle("CADHatchAngle") = value
        End Set
    End Property
    ''' <summary>
    ''' The default of 10 applies while nothing numeric is stored under CADHatchAngle.
    ''' </summary>
    Private ReadOnly _CADHatchAngle As New SettingValueInteger(Me, 10)

    ''' <summary>
    ''' The typed wrappers differ only in T. Passing defaultValue selects the matching Setting
    ''' overload, which sets how the value is parsed and formatted.
    ''' </summary>
    Private Class SettingValueString
        Inherits SettingValue(Of String)

        Public Sub New(settings As aESettings, defaultValue As String)
            MyBase.New(settings, defaultValue)
        End Sub

        Default Public Property Value(memberName As String) As String
            Get
                ' The default is captured in the lambda and returned when no exact key is stored.
                Return Me.GetValue(memberName, Function() Setting(memberName, defaultValue))
            End Get
            Set(value As String)
                ' Writes go through the typed overload, which stores the value as text; the owner
                ' then raises PropertyChanged for memberName.
                Setting(memberName, defaultValue) = value
                settings.SettingChanged(memberName)
            End Set
        End Property

    End Class

    Private Class SettingValueInteger
        Inherits SettingValue(Of Integer)

        Public Sub New(settings As aESettings, defaultValue As Integer)
            MyBase.New(settings, defaultValue)
        End Sub

        Default Public Property Value(memberName As String) As Integer
            Get
                Return Me.GetValue(memberName, Function() Setting(memberName, defaultValue))
            End Get
            Set(value As Integer)
                Setting(memberName, defaultValue) = value
                settings.SettingChanged(memberName)
            End Set
        End Property

    End Class

    Private Class SettingValueDouble
        Inherits SettingValue(Of Double)

        Public Sub New(settings As aESettings, defaultValue As Double)
            MyBase.New(settings, defaultValue)
        End Sub

        Default Public Property Value(memberName As String) As Double
            Get
                Return Me.GetValue(memberName, Function() Setting(memberName, defaultValue))
            End Get
            Set(value As Double)
                Setting(memberName, defaultValue) = value
                settings.SettingChanged(memberName)
            End Set
        End Property

    End Class

    Private Class SettingValueBoolean
        Inherits SettingValue(Of Boolean)

        Public Sub New(settings As aESettings, defaultValue As Boolean)
            MyBase.New(settings, defaultValue)
        End Sub

        Default Public Property Value(memberName As String) As Boolean
            Get
                Return Me.GetValue(memberName, Function() Setting(memberName, defaultValue))
            End Get
            Set(value As Boolean)
                ' The Boolean overload stores 1 or 0 and clears the cache, so the next read parses
                ' the stored text again.
                Setting(memberName, defaultValue) = value
                settings.SettingChanged(memberName)
            End Set
        End Property

    End Class

    Private Class SettingValueColour
        Inherits SettingValue(Of System.Drawing.Color)

        Public Sub New(settings As aESettings, defaultValue As System.Drawing.Color)
            MyBase.New(settings, defaultValue)
        End Sub

        Default Public Property Value(memberName As String) As System.Drawing.Color
            Get
                Return Me.GetValue(memberName, Function() Setting(memberName, defaultValue))
            End Get
            Set(value As System.Drawing.Color)
                ' Stored as R, G, B text, so any transparency in the colour is lost.
                Setting(memberName, defaultValue) = value
                settings.SettingChanged(memberName)
            End Set
        End Property

    End Class

    Public Property CADHatchName As String
        Get
            Return _CADHatchName("CADHatchName")
        End Get
        Set(value As String)
            _CADHatchName("CADHatchName") = value
        End Set
    End Property
    Private ReadOnly _CADHatchName As New SettingValueString(Me, "ANSI31")

    Public Property CADHatchTrunkName As String
        Get
            Return _CADHatchTrunkName("CADHatchTrunkName")
        End Get
        Set(value As String)
            _CADHatchTrunkName("CADHatchTrunkName") = value
        End Set
    End Property
    Private ReadOnly _CADHatchTrunkName As New SettingValueString(Me, "SOLID")

    Public Property CADHatchGroupName As String
        Get
            Return _CADHatchGroupName("CADHatchGroupName")
        End Get
        Set(value As String)
            _CADHatchGroupName("CADHatchGroupName") = value
        End Set
    End Property
    Private ReadOnly _CADHatchGroupName As New SettingValueString(Me, "ANSI31")

    Public Property CADHedgeAsWaves As Boolean
        Get
            Return _CADHedgeAsWaves("CADHedgeAsWaves")
        End Get
        Set(value As Boolean)
            _CADHedgeAsWaves("CADHedgeAsWaves") = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, so hedges are drawn as waves until the option is switched off.
    ''' </summary>
    Private ReadOnly _CADHedgeAsWaves As New SettingValueBoolean(Me, True)

    Public Const CADDeadTreeOutputNone As String = "None"
    Private Const CADDeadTreeOutputGrey As String = "Grey"
    Public Const CADDeadTreeOutputNormal As String = "Normal"
    ''' <summary>
    ''' The dead-tree settings offer the two values None and Normal.
    ''' </summary>
    Public ReadOnly Property CADDeadTreeOutputOptions As String()
        Get
            Return {CADDeadTreeOutputNone, CADDeadTreeOutputNormal}
        End Get
    End Property
    Public Property CADDeadTreeCanopyOutput As String
        Get
            Return _CADDeadTreeCanopyOutput("CADDeadTreeCanopyOutput")
        End Get
        Set(value As String)
            _CADDeadTreeCanopyOutput("CADDeadTreeCanopyOutput") = value
        End Set
    End Property
    Private ReadOnly _CADDeadTreeCanopyOutput As New SettingValueString(Me, CADDeadTreeOutputNone)

    Public Property CADDeadTreeRPAOutput As String
        Get
            Return _CADDeadTreeRPAOutput("CADDeadTreeRPAOutput")
        End Get
        Set(value As String)
            _CADDeadTreeRPAOutput("CADDeadTreeRPAOutput") = value
        End Set
    End Property
    Private ReadOnly _CADDeadTreeRPAOutput As New SettingValueString(Me, CADDeadTreeOutputNone)

    Public Property CADDeadTreeShadowOutput As String
        Get
            Return _CADDeadTreeShadowOutput("CADDeadTreeShadowOutput")
        End Get
        Set(value As String)
            _CADDeadTreeShadowOutput("CADDeadTreeShadowOutput") = value
        End Set
    End Property
    Private ReadOnly _CADDeadTreeShadowOutput As New SettingValueString(Me, CADDeadTreeOutputNone)

    Public Property CADDrawGroupAsPolyline As Boolean
        Get
            Return _CADDrawGroupAsPolyline("CADDrawGroupAsPolyline")
        End Get
        Set(value As Boolean)
            _CADDrawGroupAsPolyline("CADDrawGroupAsPolyline") = value
        End Set
    End Property
    Private ReadOnly _CADDrawGroupAsPolyline As New SettingValueBoolean(Me, True)

    Public Property CADGroupRPADistance As Double
        Get
            Return _CADGroupRPADistance("CADGroupRPADistance")
        End Get
        Set(value As Double)
            _CADGroupRPADistance("CADGroupRPADistance") = value
        End Set
    End Property

    ''' <summary>
    ''' CADGroupRPADistance has no entry in either settings list, so it changes only through code.
    ''' </summary>
    Private ReadOnly _CADGroupRPADistance As New SettingValueDouble(Me, 0)

    Public Property CADHatchScaleM As Double
        Get
            Return _CADHatchScaleM("CADHatchScaleM")
        End Get
        Set(value As Double)
            ' Clamp: any value below 0.01, including zero or a negative, is stored as 0.01.
            If value < 0.01 Then value = 0.01
            _CADHatchScaleM("CADHatchScaleM") = value
        End Set
    End Property
    Private ReadOnly _CADHatchScaleM As New SettingValueDouble(Me, 0.1)
    ''' <summary>
    ''' CADHatchScaleMM is a plain auto-property and is not stored with the other settings.
    ''' </summary>
    Public Property CADHatchScaleMM As Double
    Public Property CADFontHeight As Double
        Get
            Return _CADFontHeight("CADFontHeight")
        End Get
        Set(value As Double)
            _CADFontHeight("CADFontHeight") = value
        End Set
    End Property
    ''' <summary>
    ''' Tree number and category text height default to 0.5, the same as the species text height
    ''' below.
    ''' </summary>
    Private ReadOnly _CADFontHeight As New SettingValueDouble(Me, 0.5)

    Public Property CADFontHeightSpecies As Double
        Get
            Return _CADFontHeightSpecies("CADFontHeightSpecies")
        End Get
        Set(value As Double)
            _CADFontHeightSpecies("CADFontHeightSpecies") = value
        End Set
    End Property
    Private ReadOnly _CADFontHeightSpecies As New SettingValueDouble(Me, 0.5)

    Public Property CADCombineTreeNoAndCategory As Boolean
        Get
            Return _CADCombineTreeNoAndCategory("CADCombineTreeNoAndCategory")
        End Get
        Set(value As Boolean)
            _CADCombineTreeNoAndCategory("CADCombineTreeNoAndCategory") = value
        End Set
    End Property
    Private ReadOnly _CADCombineTreeNoAndCategory As New SettingValueBoolean(Me, False)

    Public Property CADRPAColour As System.Drawing.Color
        Get
            Return _CADRPAColour("CADRPAColour")
        End Get
        Set(value As System.Drawing.Color)
            _CADRPAColour("CADRPAColour") = value
        End Set
    End Property
    Private ReadOnly _CADRPAColour As New SettingValueColour(Me, System.Drawing.Color.FromArgb(139, 0, 0))

    Public Property CADColourCanopy As Boolean
        Get
            Return _CADColourCanopy("CADColourCanopy")
        End Get
        Set(value As Boolean)
            _CADColourCanopy("CADColourCanopy") = value
        End Set
    End Property
    Private ReadOnly _CADColourCanopy As New SettingValueBoolean(Me, True)

    Public Property CADCanopyGroupHatchDifferent As Boolean
        Get
            Return _CADCanopyGroupHatchDifferent("CADCanopyGroupHatchDifferent")
        End Get
        Set(value As Boolean)
            _CADCanopyGroupHatchDifferent("CADCanopyGroupHatchDifferent") = value
        End Set
    End Property
    Private ReadOnly _CADCanopyGroupHatchDifferent As New SettingValueBoolean(Me, True)

    Public Property CADColourTrunk As Boolean
        Get
            Return _CADColourTrunk("CADColourTrunk")
        End Get
        Set(value As Boolean)
            _CADColourTrunk("CADColourTrunk") = value
        End Set
    End Property
    Private ReadOnly _CADColourTrunk As New SettingValueBoolean(Me, False)

    Public Property CADColourText As Boolean
        Get
            Return _CADColourText("CADColourText")
        End Get
        Set(value As Boolean)
            _CADColourText("CADColourText") = value
        End Set
    End Property
    Private ReadOnly _CADColourText As New SettingValueBoolean(Me, False)

    Public Property CADColourLeader As Boolean
        Get
            Return _CADColourLeader("CADColourLeader")
        End Get
        Set(value As Boolean)
            _CADColourLeader("CADColourLeader") = value
        End Set
    End Property
    Private ReadOnly _CADColourLeader As New SettingValueBoolean(Me, False)

    Public Property CADTextStyleTreeNo As String
        Get
            Return _CADTextStyleTreeNo("CADTextStyleTreeNo")
        End Get
        Set(value As String)
            _CADTextStyleTreeNo("CADTextStyleTreeNo") = value
        End Set
    End Property
    Private ReadOnly _CADTextStyleTreeNo As New SettingValueString(Me, "aE_TreeNo")

    Public Property CADTextStyleCategory As String
        Get
            Return _CADTextStyleCategory("CADTextStyleCategory")
        End Get
        Set(value As String)
            _CADTextStyleCategory("CADTextStyleCategory") = value
        End Set
    End Property
    Private ReadOnly _CADTextStyleCategory As New SettingValueString(Me, "aE_Category")

    Public Property CADInspectionRadius As Double
        Get
            Return _CADInspectionRadius("CADInspectionRadius")
        End Get
        Set(value As Double)
            _CADInspectionRadius("CADInspectionRadius") = value
        End Set
    End Property
    ''' <summary>
    ''' The inspection circle radius defaults to 4 when nothing is stored.
    ''' </summary>
    Private ReadOnly _CADInspectionRadius As New SettingValueDouble(Me, 4)

    Public Property CADTextStyleSpecies As String
        Get
            Return _CADTextStyleSpecies("CADTextStyleSpecies")
        End Get
        Set(value As String)
            _CADTextStyleSpecies("CADTextStyleSpecies") = value
        End Set
    End Property
    Private ReadOnly _CADTextStyleSpecies As New SettingValueString(Me, "aE_Species")

    Public Const CAD_LEADER_NEVER As String = "Never"
    Public Const CAD_LEADER_MOVED As String = "When text moved"
    Public Const CAD_LEADER_ALWAYS As String = "Always"
    ''' <summary>
    ''' Stored as the integer 0, 1 or 2; the settings screen edits it through
    ''' CADShowLeaderOnTreesInput.
    ''' </summary>
    Public Property CADShowLeaderOnTrees As Integer
        Get
            Return _CADShowLeaderOnTrees("CADShowLeaderOnTrees")
        End Get
        Set(value As Integer)
            _CADShowLeaderOnTrees("CADShowLeaderOnTrees") = value
        End Set
    End Property
    Private ReadOnly _CADShowLeaderOnTrees As New SettingValueInteger(Me, 0)

    ''' <summary>
    ''' Maps the stored integer to its caption: 0 to Never, 1 to When text moved, 2 to Always. Any
    ''' other stored number reads as Nothing. The setter ignores unknown captions and leaves the
    ''' stored value alone. Notifications are raised under CADShowLeaderOnTrees by the integer
    ''' setter, not under this property's name.
    ''' </summary>
    Public Property CADShowLeaderOnTreesInput As String
        Get
            Select Case CADShowLeaderOnTrees
                Case 0
                    Return CAD_LEADER_NEVER
                Case 1
                    Return CAD_LEADER_MOVED
                Case 2
                    Return CAD_LEADER_ALWAYS
            End Select
            Return Nothing
        End Get
        Set(value As String)
            Select Case value
                Case CAD_LEADER_NEVER
                    CADShowLeaderOnTrees = 0
                Case CAD_LEADER_MOVED
                    CADShowLeaderOnTrees = 1
                Case CAD_LEADER_ALWAYS
                    CADShowLeaderOnTrees = 2
            End Select
        End Set
    End Property

    Public Property CADShowLeaderOnObjects As Integer
        Get
            Return _CADShowLeaderOnObjects("CADShowLeaderOnObjects")
        End Get
        Set(value As Integer)
            _CADShowLeaderOnObjects("CADShowLeaderOnObjects") = value
        End Set
    End Property
    Private ReadOnly _CADShowLeaderOnObjects As New SettingValueInteger(Me, 0)

    ''' <summary>
    ''' Same mapping as CADShowLeaderOnTreesInput, applied to leaders on drawing items.
    ''' </summary>
    Public Property CADShowLeaderOnObjectsInput As String
        Get
            Select Case CADShowLeaderOnObjects
                Case 0
                    Return CAD_LEADER_NEVER
                Case 1
                    Return CAD_LEADER_MOVED
                Case 2
                    Return CAD_LEADER_ALWAYS
            End Select
            Return Nothing
        End Get
        Set(value As String)
            Select Case value
                Case CAD_LEADER_NEVER
                    CADShowLeaderOnObjects = 0
                Case CAD_LEADER_MOVED
                    CADShowLeaderOnObjects = 1
                Case CAD_LEADER_ALWAYS
                    CADShowLeaderOnObjects = 2
            End Select
        End Set
    End Property

    Public Property CADTextOffsetX As Double
        Get
            Return _CADTextOffsetX("CADTextOffsetX")
        End Get
        Set(value As Double)
            _CADTextOffsetX("CADTextOffsetX") = value
        End Set
    End Property
    ''' <summary>
    ''' Both text offsets default to 0.5 when nothing is stored.
    ''' </summary>
    Private ReadOnly _CADTextOffsetX As New SettingValueDouble(Me, 0.5)

    Public Property CADTextOffsetY As Double
        Get
            Return _CADTextOffsetY("CADTextOffsetY")
        End Get
        Set(value As Double)
            _CADTextOffsetY("CADTextOffsetY") = value
        End Set
    End Property
    Private ReadOnly _CADTextOffsetY As New SettingValueDouble(Me, 0.5)

    ' Properties moved from options screen

    Public Shared Initialising As Boolean

    ''' <summary>
    ''' Path reported by the error handler, shown as a read-only entry in the settings list.
    ''' </summary>
    Public ReadOnly Property SystemErrorLogsPath As String
        Get
            Return EH.LogPath
        End Get
    End Property

    ''' <summary>
    ''' Command counterparts of the folder actions in SettingsList, for bindings that use commands.
    ''' Exceptions from opening the folder are logged.
    ''' </summary>
    Protected _OpenSurveyFilesLocationCommand As New RelayCommand(Sub()
                                                                      Try
                                                                          Process.Start(SurveyFilesLocation)
                                                                      Catch ex As Exception
                                                                          EH.Log(ex)
                                                                      End Try
                                                                  End Sub)

    Public ReadOnly Property OpenSurveyFilesLocationCommand As RelayCommand
        Get
            Return _OpenSurveyFilesLocationCommand
        End Get
    End Property

    ''' <summary>
    ''' Same Dropbox steps as the survey files action in SettingsList: when no Dropbox folder is
    ''' found, or the answer is No, the setting stays unchanged.
    ''' </summary>
    Public Property DropboxSurveyFilesLocationCommand As New RelayCommand(Sub()
                                                                              Try
                                                                                  If XmlDataFile.DropboxFolder() = "" Then Exit Sub
                                                                                  Dim res As MessageBoxResult = EH.MsgBox("Use Dropbox To store surveys?", MessageBoxButton.YesNo, MessageBoxImage.Question)
                                                                                  If res = MessageBoxResult.No Then Exit Sub
                                                                                  SurveyFilesLocation = XmlDataFile.DropboxFolder() & "\arbEvolve"
                                                                                  If Not IO.Directory.Exists(SurveyFilesLocation) Then
                                                                                      IO.Directory.CreateDirectory(SurveyFilesLocation)
                                                                                  End If
                                                                              Catch ex As Exception
                                                                                  EH.Log(ex)
                                                                              End Try
                                                                          End Sub)

    ''' <summary>
    ''' True when a Dropbox folder path is found; the VB string comparison treats Nothing as an
    ''' empty string.
    ''' </summary>
    Public ReadOnly Property ShowDropbox As Boolean
        Get
            Return XmlDataFile.DropboxFolder() > ""

        End Get
    End Property

    Protected _OpenSharedPhotoFolderCommand As New RelayCommand(Sub()
                                                                    Try
                                                                        Process.Start(SharedPhotoFolder)
                                                                    Catch ex As Exception
                                                                        EH.Log(ex)
                                                                    End Try
                                                                End Sub)

    Public ReadOnly Property OpenSharedPhotoFolderCommand As RelayCommand
        Get
            Return _OpenSharedPhotoFolderCommand
        End Get
    End Property

    ''' <summary>
    ''' Same steps as the survey command above, but it writes SharedPhotoFolder into the same
    ''' Dropbox arbEvolve folder.
    ''' </summary>
    Public Property DropboxSharedPhotoFolderCommand As New RelayCommand(Sub()
                                                                            Try
                                                                                If XmlDataFile.DropboxFolder() = "" Then Exit Sub
                                                                                Dim res As MessageBoxResult = EH.MsgBox("Use Dropbox To store survey photos?", MessageBoxButton.YesNo, MessageBoxImage.Question)
                                                                                If res = MessageBoxResult.No Then Exit Sub
                                                                                SharedPhotoFolder = XmlDataFile.DropboxFolder() & "\arbEvolve"
                                                                                If Not IO.Directory.Exists(SharedPhotoFolder) Then
                                                                                    IO.Directory.CreateDirectory(SharedPhotoFolder)
                                                                                End If
                                                                            Catch ex As Exception
                                                                                EH.Log(ex)
                                                                            End Try
                                                                        End Sub)

    Protected _OpenPicturesLocationCommand As New RelayCommand(Sub()
                                                                   Try
                                                                       Process.Start(MyPictures)
                                                                   Catch ex As Exception
                                                                       EH.Log(ex)
                                                                   End Try
                                                               End Sub)

    Public ReadOnly Property OpenPicturesLocationCommand As RelayCommand
        Get
            Return _OpenPicturesLocationCommand
        End Get
    End Property
    Public ReadOnly Property SelectPicturesLocationCommand As RelayCommand
        Get
            Return _SelectPicturesLocationCommand

        End Get
    End Property
    Protected _SelectPicturesLocationCommand As New RelayCommand(Sub()
                                                                     Try
                                                                     Catch ex As Exception
                                                                         EH.Log(ex)
                                                                     End Try
                                                                 End Sub)

    ''' <summary>
    ''' Falls back to the Windows Pictures special folder when CameraPhotosFolder is empty or
    ''' Nothing. The setter writes CameraPhotosFolder and raises the change under MyPictures.
    ''' </summary>
    Public Property MyPictures() As String
        Get
            If String.IsNullOrEmpty(CameraPhotosFolder) Then
                Return My.Computer.FileSystem.SpecialDirectories.MyPictures
            Else
                Return CameraPhotosFolder
            End If
        End Get
        Set(ByVal Value As String)
            CameraPhotosFolder = Value
            OnPropertyChanged("MyPictures")
        End Set
    End Property

    ''' <summary>
    ''' Read-only path of the reference data file, taken from the static data.
    ''' </summary>
    Public ReadOnly Property ArbStaticFileLocation As String
        Get
            Return aEStatic.ArbStaticData.ArbStaticFile
        End Get
    End Property

    ''' <summary>
    ''' Opens the reference data file in Notepad.
    ''' </summary>
    Public Property OpenArbStaticFileLocationCommand As New RelayCommand(AddressOf OpenArbStaticFileLocation)

    Private Sub OpenArbStaticFileLocation()
        Process.Start("notepad", aEStatic.ArbStaticData.ArbStaticFile)
    End Sub

    ''' <summary>
    ''' Turning the ISA option on also checks that the ISA-TRAQ data exists. When the static-data
    ''' check returns False, the database-level check runs, unless the shared Initialising flag is
    ''' set. Turning the option off only stores the value.
    ''' </summary>
    Public Property ISAMethod As Boolean
        Get
            Return _ISAMethod("ISAMethod")
        End Get
        Set(value As Boolean)
            _ISAMethod("ISAMethod") = value
            OnPropertyChanged("ISAMethod")
            ' make sure ISA-TRAQ entities are created
            If value Then
                If Not aEStatic.ArbStaticData.ISATRAQCheck(False) Then
                    If Not Initialising Then
                        arbDBStatic.ISATRAQCheck(surveyType:=Nothing)
                    End If
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, so the ISA-TRAQ fields are on until switched off.
    ''' </summary>
    Private ReadOnly _ISAMethod As New SettingValueBoolean(Me, True)

    ''' <summary>
    ''' Same pattern as ISAMethod for the THREAT data. A True value that cannot be backed by the
    ''' static data triggers arbDBStatic.THREATCheck, except while Initialising is set.
    ''' </summary>
    Public Property THREATMethod As Boolean
        Get
            Return _THREATMethod("THREATMethod")
        End Get
        Set(value As Boolean)
            _THREATMethod("THREATMethod") = value
            OnPropertyChanged("THREATMethod")
            ' make sure THREAT entities are created
            If value Then
                If Not aEStatic.ArbStaticData.THREATCheck(False) Then
                    If Not Initialising Then
                        arbDBStatic.THREATCheck(surveyType:=Nothing)
                    End If
                End If
            End If
        End Set
    End Property
    Private ReadOnly _THREATMethod As New SettingValueBoolean(Me, True)

    Public Property CatU123 As Boolean
        Get
            Return _CatU123("CatU123")
        End Get
        Set(value As Boolean)
            _CatU123("CatU123") = value
            OnPropertyChanged("CatU123")
        End Set
    End Property
    Private ReadOnly _CatU123 As New SettingValueBoolean(Me, False)
    Public Property CheckDeadInput As Boolean
        Get
            Return _CheckDeadInput("CheckDeadInput")
        End Get
        Set(value As Boolean)
            _CheckDeadInput("CheckDeadInput") = value
            OnPropertyChanged("CheckDeadInput")
        End Set
    End Property
    Private ReadOnly _CheckDeadInput As New SettingValueBoolean(Me, True)

    Public Property XLColourCategories As Boolean
        Get
            Return _XLColourCategories("XLColourCategories")
        End Get
        Set(value As Boolean)
            _XLColourCategories("XLColourCategories") = value
            OnPropertyChanged("XLColourCategories")
        End Set
    End Property
    Private ReadOnly _XLColourCategories As New SettingValueBoolean(Me, False)

    Public Property UseMultiDropDownsForWorks As Boolean
        Get
            Return _UseMultiDropDownsForWorks("UseMultiDropDownsForWorks")
        End Get
        Set(value As Boolean)
            _UseMultiDropDownsForWorks("UseMultiDropDownsForWorks") = value
            OnPropertyChanged("UseMultiDropDownsForWorks")
        End Set
    End Property
    Private ReadOnly _UseMultiDropDownsForWorks As New SettingValueBoolean(Me, False)
    ''' <summary>
    ''' True when no organisation key is set; SettingsList adds the shared photo folder entry only
    ''' when this is False.
    ''' </summary>
    Public ReadOnly Property IsStandalone As Boolean
        Get
            Return String.IsNullOrEmpty(OrganisationKey)

        End Get
    End Property

    Public Property ExcludeTPrefix As Boolean
        Get
            Return _ExcludeTPrefix("ExcludeTPrefix")
        End Get
        Set(value As Boolean)
            _ExcludeTPrefix("ExcludeTPrefix") = value
        End Set
    End Property
    Private ReadOnly _ExcludeTPrefix As New SettingValueBoolean(Me, False)

    Public Property ExcludeHyphenPrefix As Boolean
        Get
            Return _ExcludeHyphenPrefix("ExcludeHyphenPrefix")
        End Get
        Set(value As Boolean)
            _ExcludeHyphenPrefix("ExcludeHyphenPrefix") = value
        End Set
    End Property
    Private ReadOnly _ExcludeHyphenPrefix As New SettingValueBoolean(Me, True)


    Public Property ShowRPACatU As Boolean
        Get
            Return _ShowRPACatU("ShowRPACatU")
        End Get
        Set(value As Boolean)
            _ShowRPACatU("ShowRPACatU") = value
        End Set
    End Property
    Private ReadOnly _ShowRPACatU As New SettingValueBoolean(Me, False)


    ''' <summary>
    ''' Display captions for species output. SpeciesExportAsExcel is offered only for CAD output,
    ''' where it defers to the Excel choice.
    ''' </summary>
    Public Const SpeciesExportAsExcel As String = "Same as Excel output"
    Public Const SpeciesExportBoth As String = "Common And (Botanical)"
    Private Const SpeciesExportCommon As String = "Common only"
    Private Const SpeciesExportBotanical As String = "Botanical only"
    Public ReadOnly Property OutputSpeciesOptions As String()
        Get
            Return {SpeciesExportBoth, SpeciesExportCommon, SpeciesExportBotanical}
        End Get
    End Property
    Public ReadOnly Property OutputSpeciesCADOptions As String()
        Get
            Return {SpeciesExportAsExcel, SpeciesExportBoth, SpeciesExportCommon, SpeciesExportBotanical}
        End Get
    End Property

    ''' <summary>
    ''' Turns the stored OutputSpecies text into an export option. It removes spaces and lowers the
    ''' case, then matches the result against either a display caption or an enum name; anything
    ''' else falls back to CommandAndLatin. Example: Common only becomes commononly and gives
    ''' CommonOnly, and a stored LatinOnly becomes latinonly and matches the enum name.
    ''' </summary>
    Public ReadOnly Property ExportOption As Species.ExportOptions
        Get
            Dim setting As String = OutputSpecies.Replace(" ", "").ToLower

            If setting = SpeciesExportBoth.Replace(" ", "").ToLower Then
                Return Species.ExportOptions.CommandAndLatin
            ElseIf setting = SpeciesExportBotanical.Replace(" ", "").ToLower Then
                Return Species.ExportOptions.LatinOnly
            ElseIf setting = SpeciesExportCommon.Replace(" ", "").ToLower Then
                Return Species.ExportOptions.CommonOnly
            ElseIf setting = Species.ExportOptions.CommandAndLatin.ToString.ToLower Then
                Return Species.ExportOptions.CommandAndLatin
            ElseIf setting = Species.ExportOptions.CommonOnly.ToString.ToLower Then
                Return Species.ExportOptions.CommonOnly
            ElseIf setting = Species.ExportOptions.LatinOnly.ToString.ToLower Then
                Return Species.ExportOptions.LatinOnly
            End If
            Return Species.ExportOptions.CommandAndLatin

        End Get
    End Property

    ''' <summary>
    ''' CAD version: Same as Excel output returns ExportOption. Every other value is matched as in
    ''' ExportOption, with the same CommandAndLatin fallback.
    ''' </summary>
    Public ReadOnly Property ExportOptionCAD As Species.ExportOptions
        Get
            Dim setting As String = OutputSpeciesCAD.Replace(" ", "").ToLower
            If setting = SpeciesExportAsExcel.Replace(" ", "").ToLower Then
                Return ExportOption

            ElseIf setting = SpeciesExportBoth.Replace(" ", "").ToLower Then
                Return Species.ExportOptions.CommandAndLatin
            ElseIf setting = SpeciesExportBotanical.Replace(" ", "").ToLower Then
                Return Species.ExportOptions.LatinOnly
            ElseIf setting = SpeciesExportCommon.Replace(" ", "").ToLower Then
                Return Species.ExportOptions.CommonOnly
            ElseIf setting = Species.ExportOptions.CommandAndLatin.ToString.ToLower Then
                Return Species.ExportOptions.CommandAndLatin
            ElseIf setting = Species.ExportOptions.CommonOnly.ToString.ToLower Then
                Return Species.ExportOptions.CommonOnly
            ElseIf setting = Species.ExportOptions.LatinOnly.ToString.ToLower Then
                Return Species.ExportOptions.LatinOnly
            End If
            Return Species.ExportOptions.CommandAndLatin

        End Get
    End Property

    Public Property CompassPointJoin As String
        Get
            Return _CompassPointJoin("CompassPointJoin")
        End Get
        Set(value As String)
            _CompassPointJoin("CompassPointJoin") = value
        End Set
    End Property
    Private ReadOnly _CompassPointJoin As New SettingValueString(Me, "")

    Public Property MultipleSpeciesText As String
        Get
            Return _MultipleSpeciesText("MultipleSpeciesText")
        End Get
        Set(value As String)
            _MultipleSpeciesText("MultipleSpeciesText") = value
        End Set
    End Property
    Private ReadOnly _MultipleSpeciesText As New SettingValueString(Me, "")

    Public Property ExcelSurveyDateFormat As String
        Get
            Return _ExcelSurveyDateFormat("ExcelSurveyDateFormat")
        End Get
        Set(value As String)
            _ExcelSurveyDateFormat("ExcelSurveyDateFormat") = value
        End Set
    End Property
    ''' <summary>
    ''' The default uses .NET date format specifiers: two-digit day, two-digit month and four-digit
    ''' year, separated by slashes.
    ''' </summary>
    Private ReadOnly _ExcelSurveyDateFormat As New SettingValueString(Me, "dd/MM/yyyy")

    Public Property WrapExcelTrunk As Boolean
        Get
            Return _WrapExcelTrunk("WrapExcelTrunk")
        End Get
        Set(value As Boolean)
            _WrapExcelTrunk("WrapExcelTrunk") = value
        End Set
    End Property
    Private ReadOnly _WrapExcelTrunk As New SettingValueBoolean(Me, False)

    Public Property ShowMMInExcelTrunk As Boolean
        Get
            Return _ShowMMInExcelTrunk("ShowMMInExcelTrunk")
        End Get
        Set(value As Boolean)
            _ShowMMInExcelTrunk("ShowMMInExcelTrunk") = value
        End Set
    End Property
    Private ReadOnly _ShowMMInExcelTrunk As New SettingValueBoolean(Me, True)

    Public Property ShowMInExcelHeight As Boolean
        Get
            Return _ShowMInExcelHeight("ShowMInExcelHeight")
        End Get
        Set(value As Boolean)
            _ShowMInExcelHeight("ShowMInExcelHeight") = value
        End Set
    End Property
    Private ReadOnly _ShowMInExcelHeight As New SettingValueBoolean(Me, True)

    Public Property TrunkEstimateText As String
        Get
            Return _TrunkEstimateText("TrunkEstimateText")
        End Get
        Set(value As String)
            _TrunkEstimateText("TrunkEstimateText") = value
        End Set
    End Property
    ''' <summary>
    ''' The default text begins with a space.
    ''' </summary>
    Private ReadOnly _TrunkEstimateText As New SettingValueString(Me, " est")

    Public Property WorksNoWorksText As String
        Get
            Return _WorksNoWorksText("WorksNoWorksText")
        End Get
        Set(value As String)
            _WorksNoWorksText("WorksNoWorksText") = value
        End Set
    End Property
    Private ReadOnly _WorksNoWorksText As New SettingValueString(Me, "")

    Public Property WorksCompletedText As String
        Get
            Return _WorksCompletedText("WorksCompletedText")
        End Get
        Set(value As String)
            _WorksCompletedText("WorksCompletedText") = value
        End Set
    End Property
    Private ReadOnly _WorksCompletedText As New SettingValueString(Me, "")

    Public Property WorksRemovedText As String
        Get
            Return _WorksRemovedText("WorksRemovedText")
        End Get
        Set(value As String)
            _WorksRemovedText("WorksRemovedText") = value
        End Set
    End Property
    Private ReadOnly _WorksRemovedText As New SettingValueString(Me, "")

    Public Property ShowRPADecimal As Integer
        Get
            Return _ShowRPADecimal("ShowRPADecimal")
        End Get
        Set(value As Integer)
            _ShowRPADecimal("ShowRPADecimal") = value
        End Set
    End Property
    ''' <summary>
    ''' Root protection area and radius are output with one decimal place when nothing is stored.
    ''' </summary>
    Private ReadOnly _ShowRPADecimal As New SettingValueInteger(Me, 1)

    Public Property ShowRPRDecimal As Integer
        Get
            Return _ShowRPRDecimal("ShowRPRDecimal")
        End Get
        Set(value As Integer)
            _ShowRPRDecimal("ShowRPRDecimal") = value
        End Set
    End Property
    Private ReadOnly _ShowRPRDecimal As New SettingValueInteger(Me, 1)

    Public Property CAVATUnitValueFactor As Double
        Get
            Return _CAVATUnitValueFactor("CAVATUnitValueFactor")
        End Get
        Set(value As Double)
            _CAVATUnitValueFactor("CAVATUnitValueFactor") = value
        End Set
    End Property
    Private ReadOnly _CAVATUnitValueFactor As New SettingValueDouble(Me, 16.26)

    Public Property RPAMinimumMM As Integer
        Get
            Return _RPAMinimumMM("RPAMinimumMM")
        End Get
        Set(value As Integer)
            _RPAMinimumMM("RPAMinimumMM") = value
        End Set
    End Property
    Private ReadOnly _RPAMinimumMM As New SettingValueInteger(Me, 75)

    Public Property RPAMaximumMM As Integer
        Get
            Return _RPAMaximumMM("RPAMaximumMM")
        End Get
        Set(value As Integer)
            _RPAMaximumMM("RPAMaximumMM") = value
        End Set
    End Property
    Private ReadOnly _RPAMaximumMM As New SettingValueInteger(Me, 1250)

    Public Const WINDOWS_LOCATION As String = "Windows Location Sensor"

    ''' <summary>
    ''' Builds the GPS port list on each read. The Windows Location Sensor comes first, then the
    ''' caption of each Plug and Play device that WMI reports with no configuration error and whose
    ''' caption contains (COM, for example USB Serial Device (COM3). Each ManagementObject is
    ''' disposed in the Finally block.
    ''' </summary>
    Public ReadOnly Property GPSComPorts As String()
        Get
            Dim ans As New List(Of String)
            ans.Add(WINDOWS_LOCATION)
            Using wmiSearcher As New ManagementObjectSearcher("root\cimv2", "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0")
                Using results As ManagementObjectCollection = wmiSearcher.Get
                    For Each item As ManagementObject In results
                        Try
                            If item("Caption") IsNot Nothing AndAlso item("Caption").ToString.Contains("(COM") Then ans.Add(item("Caption").ToString)
                        Finally
                            item.Dispose()
                        End Try
                    Next
                End Using
            End Using
            Return ans.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Fixed choice of 4800 or 9600 baud for the GPS connection.
    ''' </summary>
    Public ReadOnly Property GPSBaudRates As Integer()
        Get
            Dim ans As New List(Of Integer)
            ans.Add(4800)
            ans.Add(9600)
            Return ans.ToArray
        End Get
    End Property


    ''' <summary>
    ''' Map display flags held only in memory and not stored; each raises PropertyChanged when set.
    ''' </summary>
    Public Property MapDisplayFilteredOnly As Boolean
        Get
            Return _MapDisplayFilteredOnly
        End Get
        Set(value As Boolean)
            _MapDisplayFilteredOnly = value
            OnPropertyChanged("MapDisplayFilteredOnly")
        End Set
    End Property
    Private _MapDisplayFilteredOnly As Boolean
    Public Property MapDisplayDeleted As Boolean
        Get
            Return _MapDisplayDeleted
        End Get
        Set(value As Boolean)
            _MapDisplayDeleted = value
            OnPropertyChanged("MapDisplayDeleted")
        End Set
    End Property
    Private _MapDisplayDeleted As Boolean

    ''' <summary>
    ''' AlphaNumericJobNo defaults to True and has no entry in either settings list.
    ''' </summary>
    Public Property AlphaNumericJobNo As Boolean
        Get
            Return _AlphaNumericJobNo("AlphaNumericJobNo")
        End Get
        Set(value As Boolean)
            _AlphaNumericJobNo("AlphaNumericJobNo") = value
        End Set
    End Property
    Private ReadOnly _AlphaNumericJobNo As New SettingValueBoolean(Me, True)

    Public Property InputCircumference As Boolean
        Get
            Return _InputCircumference("InputCircumference")
        End Get
        Set(value As Boolean)
            _InputCircumference("InputCircumference") = value
        End Set
    End Property
    Private ReadOnly _InputCircumference As New SettingValueBoolean(Me, False)

    Public Property InputDiameterCms As Boolean
        Get
            Return _InputDiameterCms("InputDiameterCms")
        End Get
        Set(value As Boolean)
            _InputDiameterCms("InputDiameterCms") = value
        End Set
    End Property
    Private ReadOnly _InputDiameterCms As New SettingValueBoolean(Me, False)

    Public Property SplitCrownSpread As Boolean
        Get
            Return _SplitCrownSpread("SplitCrownSpread")
        End Get
        Set(value As Boolean)
            _SplitCrownSpread("SplitCrownSpread") = value
        End Set
    End Property
    Private ReadOnly _SplitCrownSpread As New SettingValueBoolean(Me, False)

    Public Property TrunkSizeEstimatedByDefault As Boolean
        Get
            Return _TrunkSizeEstimatedByDefault("TrunkSizeEstimatedByDefault")
        End Get
        Set(value As Boolean)
            _TrunkSizeEstimatedByDefault("TrunkSizeEstimatedByDefault") = value
        End Set
    End Property
    Private ReadOnly _TrunkSizeEstimatedByDefault As New SettingValueBoolean(Me, False)

    Public Property SaveExportedFiles As Boolean
        Get
            Return _SaveExportedFiles("SaveExportedFiles")
        End Get
        Set(value As Boolean)
            _SaveExportedFiles("SaveExportedFiles") = value
        End Set
    End Property
    Private ReadOnly _SaveExportedFiles As New SettingValueBoolean(Me, False)

    Public Property UseKeyTreeExport As Boolean
        Get
            Return _UseKeyTreeExport("UseKeyTreeExport")
        End Get
        Set(value As Boolean)
            _UseKeyTreeExport("UseKeyTreeExport") = value
        End Set
    End Property
    Private ReadOnly _UseKeyTreeExport As New SettingValueBoolean(Me, False)

    Public Property SaveWordTemplateAfterExport As Boolean
    ''' <summary>
    ''' Session-only tab flag, separate from the stored AutoTab setting, which starts True.
    ''' </summary>
    Private _AutoTabTemp As Boolean = True
    Public Property AutoTabTemp As Boolean
        Get
            Return _AutoTabTemp
        End Get
        Set(value As Boolean)
            _AutoTabTemp = value
            OnPropertyChanged("AutoTabTemp")
        End Set
    End Property

    ''' <summary>
    ''' One signed number holds both the amber window and its direction, with a negative value
    ''' meaning before the due date. When nothing is stored it is 30, which means 30 days and not
    ''' before.
    ''' </summary>
    Public Property AmberWarningDays As Integer
        Get
            Return _AmberWarningDays("AmberWarningDays")
        End Get
        Set(value As Integer)
            _AmberWarningDays("AmberWarningDays") = value
        End Set
    End Property
    ''' <summary>
    ''' Reads the magnitude only; the setter keeps the current sign. Example: with AmberWarningDays
    ''' at -30, setting 14 stores -14; with it at 30, setting 14 stores 14. A negative input counts
    ''' by its absolute value.
    ''' </summary>
    Public Property AmberWarningDaysAbs As Integer
        Get
            Return Math.Abs(AmberWarningDays)
        End Get
        Set(value As Integer)
            If AmberWarningDaysBefore Then
                AmberWarningDays = -Math.Abs(value)
            Else
                AmberWarningDays = Math.Abs(value)
            End If
        End Set
    End Property
    Private ReadOnly _AmberWarningDays As New SettingValueInteger(Me, 30)
    ''' <summary>
    ''' Derived from the sign. Setting it changes the sign of the stored number and keeps its size.
    ''' Zero has no sign, so with AmberWarningDays at 0 this reads False whichever way it was set.
    ''' </summary>
    Public Property AmberWarningDaysBefore As Boolean
        Get
            Return AmberWarningDays < 0
        End Get
        Set(value As Boolean)
            If value Then
                AmberWarningDays = -Math.Abs(AmberWarningDays)
            Else
                AmberWarningDays = Math.Abs(AmberWarningDays)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Example: setting 2 stores 5. When nothing is stored the value is 90.
    ''' </summary>
    Public Property BackupsDeleteAfter As Integer
        Get
            Return _BackupsDeleteAfter("BackupsDeleteAfter")
        End Get
        Set(value As Integer)
            If value < 5 Then value = 5
            _BackupsDeleteAfter("BackupsDeleteAfter") = value
        End Set
    End Property
    Private ReadOnly _BackupsDeleteAfter As New SettingValueInteger(Me, 90)

    Public Property DecimalTreeNumber As Boolean
        Get
            Return _DecimalTreeNumber("DecimalTreeNumber")
        End Get
        Set(value As Boolean)
            _DecimalTreeNumber("DecimalTreeNumber") = value
        End Set
    End Property
    Private ReadOnly _DecimalTreeNumber As New SettingValueBoolean(Me, False)

    Public Property ReSurveySuggest As Integer
        Get
            Return _ReSurveySuggest("ReSurveySuggest")
        End Get
        Set(value As Integer)
            _ReSurveySuggest("ReSurveySuggest") = value
        End Set
    End Property
    Private ReadOnly _ReSurveySuggest As New SettingValueInteger(Me, 30)

    Public Property ReSurveyForce As Integer
        Get
            Return _ReSurveyForce("ReSurveyForce")
        End Get
        Set(value As Integer)
            _ReSurveyForce("ReSurveyForce") = value
        End Set
    End Property
    Private ReadOnly _ReSurveyForce As New SettingValueInteger(Me, 90)

    Public Property SortTreesByType As Boolean
        Get
            Return _SortTreesByType("SortTreesByType")
        End Get
        Set(value As Boolean)
            _SortTreesByType("SortTreesByType") = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True, so exports sort by type until the option is switched off.
    ''' </summary>
    Private ReadOnly _SortTreesByType As New SettingValueBoolean(Me, True)

    Public Property NumberTreesByType As Boolean
        Get
            Return _NumberTreesByType("NumberTreesByType")
        End Get
        Set(value As Boolean)
            _NumberTreesByType("NumberTreesByType") = value
        End Set
    End Property
    Private ReadOnly _NumberTreesByType As New SettingValueBoolean(Me, False)

    Public Property NumberTreeRangeAsGroup As Boolean
        Get
            Return _NumberTreeRangeAsGroup("NumberTreeRangeAsGroup")
        End Get
        Set(value As Boolean)
            _NumberTreeRangeAsGroup("NumberTreeRangeAsGroup") = value
        End Set
    End Property
    Private ReadOnly _NumberTreeRangeAsGroup As New SettingValueBoolean(Me, False)

    Public Property DisplayGroupGUID As Boolean
        Get
            Return _DisplayGroupGUID("DisplayGroupGUID")
        End Get
        Set(value As Boolean)
            _DisplayGroupGUID("DisplayGroupGUID") = value
        End Set
    End Property
    Private ReadOnly _DisplayGroupGUID As New SettingValueBoolean(Me, False)

    ''' <summary>
    ''' IncludeAreas and IncludeRestrictedRooting are stored settings with no entry in either
    ''' settings list.
    ''' </summary>
    Public Property IncludeAreas As Boolean
        Get
            Return _IncludeAreas("IncludeAreas")
        End Get
        Set(value As Boolean)
            _IncludeAreas("IncludeAreas") = value
        End Set
    End Property
    Private ReadOnly _IncludeAreas As New SettingValueBoolean(Me, False)

    Public Property IncludeRestrictedRooting As Boolean
        Get
            Return _IncludeRestrictedRooting("IncludeRestrictedRooting")
        End Get
        Set(value As Boolean)
            _IncludeRestrictedRooting("IncludeRestrictedRooting") = value
        End Set
    End Property
    Private ReadOnly _IncludeRestrictedRooting As New SettingValueBoolean(Me, False)

    ''' <summary>
    ''' Raised by the Edit action on the report templates entry; whatever handles it carries out the
    ''' template editing.
    ''' </summary>
    Public Event EditTemplates(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Called by each typed SettingValue setter after the store changes. It passes the member name
    ''' to OnPropertyChanged so that bindings to that property refresh.
    ''' </summary>
    Friend Sub SettingChanged(propertyName As String)
        OnPropertyChanged(propertyName)
    End Sub

End Class

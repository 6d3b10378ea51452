Namespace My
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.9.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
    Private Shared addedHandler As Boolean

    Private Shared addedHandlerLockObject As New Object

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Shared Sub AutoSaveSettings(sender As Global.System.Object, e As Global.System.EventArgs)
        If My.Application.SaveMySettingsOnExit Then
            My.Settings.Save()
        End If
    End Sub
#End If
#End Region
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                
#If _MyType = "WindowsForms" Then
               If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("400")>  _
        Public Property FirstColumnWidth() As Double
            Get
                Return CType(Me("FirstColumnWidth"),Double)
            End Get
            Set
                Me("FirstColumnWidth") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1")>  _
        Public Property Zoom() As Double
            Get
                Return CType(Me("Zoom"),Double)
            End Get
            Set
                Me("Zoom") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.5")>  _
        Public Property ZoomKeyboard() As Double
            Get
                Return CType(Me("ZoomKeyboard"),Double)
            End Get
            Set
                Me("ZoomKeyboard") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property UseKeyboard() As String
            Get
                Return CType(Me("UseKeyboard"),String)
            End Get
            Set
                Me("UseKeyboard") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property LicenseKey() As String
            Get
                Return CType(Me("LicenseKey"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LicenseResponse() As String
            Get
                Return CType(Me("LicenseResponse"),String)
            End Get
            Set
                Me("LicenseResponse") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayTrunk() As Boolean
            Get
                Return CType(Me("MapDisplayTrunk"),Boolean)
            End Get
            Set
                Me("MapDisplayTrunk") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayCanopy() As Boolean
            Get
                Return CType(Me("MapDisplayCanopy"),Boolean)
            End Get
            Set
                Me("MapDisplayCanopy") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayRPA() As Boolean
            Get
                Return CType(Me("MapDisplayRPA"),Boolean)
            End Get
            Set
                Me("MapDisplayRPA") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayText() As Boolean
            Get
                Return CType(Me("MapDisplayText"),Boolean)
            End Get
            Set
                Me("MapDisplayText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MapInGreyScale() As Boolean
            Get
                Return CType(Me("MapInGreyScale"),Boolean)
            End Get
            Set
                Me("MapInGreyScale") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property UpdateMailMergeTemplate() As Boolean
            Get
                Return CType(Me("UpdateMailMergeTemplate"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property ExcelTemplateFolderPublic() As String
            Get
                Return CType(Me("ExcelTemplateFolderPublic"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property ExcelTemplateFolderPrivate() As String
            Get
                Return CType(Me("ExcelTemplateFolderPrivate"),String)
            End Get
            Set
                Me("ExcelTemplateFolderPrivate") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property ProxyServerName() As String
            Get
                Return CType(Me("ProxyServerName"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("80")>  _
        Public ReadOnly Property ProxyServerPort() As Integer
            Get
                Return CType(Me("ProxyServerPort"),Integer)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property ProxyAuthentication() As String
            Get
                Return CType(Me("ProxyAuthentication"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property PrivateSettingsNeedUpdating() As Boolean
            Get
                Return CType(Me("PrivateSettingsNeedUpdating"),Boolean)
            End Get
            Set
                Me("PrivateSettingsNeedUpdating") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SurveyFilesLocationPrivate() As String
            Get
                Return CType(Me("SurveyFilesLocationPrivate"),String)
            End Get
            Set
                Me("SurveyFilesLocationPrivate") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property ShowSpeciesInLatin() As Boolean
            Get
                Return CType(Me("ShowSpeciesInLatin"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property AlphaNumericJobNo() As Boolean
            Get
                Return CType(Me("AlphaNumericJobNo"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayCategory() As Boolean
            Get
                Return CType(Me("MapDisplayCategory"),Boolean)
            End Get
            Set
                Me("MapDisplayCategory") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplaySpecies() As Boolean
            Get
                Return CType(Me("MapDisplaySpecies"),Boolean)
            End Get
            Set
                Me("MapDisplaySpecies") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayShadow() As Boolean
            Get
                Return CType(Me("MapDisplayShadow"),Boolean)
            End Get
            Set
                Me("MapDisplayShadow") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property OutputSpecies() As String
            Get
                Return CType(Me("OutputSpecies"),String)
            End Get
            Set
                Me("OutputSpecies") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property SortTreesByType() As Boolean
            Get
                Return CType(Me("SortTreesByType"),Boolean)
            End Get
            Set
                Me("SortTreesByType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ExcludeTPrefix() As Boolean
            Get
                Return CType(Me("ExcludeTPrefix"),Boolean)
            End Get
            Set
                Me("ExcludeTPrefix") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ShowRPACatU() As Boolean
            Get
                Return CType(Me("ShowRPACatU"),Boolean)
            End Get
            Set
                Me("ShowRPACatU") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ExcludeHyphenPrefix() As Boolean
            Get
                Return CType(Me("ExcludeHyphenPrefix"),Boolean)
            End Get
            Set
                Me("ExcludeHyphenPrefix") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0,0")>  _
        Public Property MainScreenSize() As Global.System.Windows.Size
            Get
                Return CType(Me("MainScreenSize"),Global.System.Windows.Size)
            End Get
            Set
                Me("MainScreenSize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0,0")>  _
        Public Property MainScreenLocation() As Global.System.Windows.Point
            Get
                Return CType(Me("MainScreenLocation"),Global.System.Windows.Point)
            End Get
            Set
                Me("MainScreenLocation") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayTreeNo() As Boolean
            Get
                Return CType(Me("MapDisplayTreeNo"),Boolean)
            End Get
            Set
                Me("MapDisplayTreeNo") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Maximized")>  _
        Public Property MainScreenState() As Global.System.Windows.WindowState
            Get
                Return CType(Me("MainScreenState"),Global.System.Windows.WindowState)
            End Get
            Set
                Me("MainScreenState") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0")>  _
        Public Property MainScreenID() As Integer
            Get
                Return CType(Me("MainScreenID"),Integer)
            End Get
            Set
                Me("MainScreenID") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property NumberTreesByType() As Boolean
            Get
                Return CType(Me("NumberTreesByType"),Boolean)
            End Get
            Set
                Me("NumberTreesByType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AutoHideTreeToPlot() As Boolean
            Get
                Return CType(Me("AutoHideTreeToPlot"),Boolean)
            End Get
            Set
                Me("AutoHideTreeToPlot") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplaySubCategory() As Boolean
            Get
                Return CType(Me("MapDisplaySubCategory"),Boolean)
            End Get
            Set
                Me("MapDisplaySubCategory") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UseGPSToPlot() As Boolean
            Get
                Return CType(Me("UseGPSToPlot"),Boolean)
            End Get
            Set
                Me("UseGPSToPlot") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property GPSComPort() As String
            Get
                Return CType(Me("GPSComPort"),String)
            End Get
            Set
                Me("GPSComPort") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UseGPSToTrack() As Boolean
            Get
                Return CType(Me("UseGPSToTrack"),Boolean)
            End Get
            Set
                Me("UseGPSToTrack") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property TestScript() As Boolean
            Get
                Return CType(Me("TestScript"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UpgradeRequired() As Boolean
            Get
                Return CType(Me("UpgradeRequired"),Boolean)
            End Get
            Set
                Me("UpgradeRequired") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property IncludeAreas() As Boolean
            Get
                Return CType(Me("IncludeAreas"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property IncludeRestrictedRooting() As Boolean
            Get
                Return CType(Me("IncludeRestrictedRooting"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property IncludePoint() As Boolean
            Get
                Return CType(Me("IncludePoint"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4800")>  _
        Public Property GPSBaudRate() As Integer
            Get
                Return CType(Me("GPSBaudRate"),Integer)
            End Get
            Set
                Me("GPSBaudRate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MapBackgroundInGrey() As Boolean
            Get
                Return CType(Me("MapBackgroundInGrey"),Boolean)
            End Get
            Set
                Me("MapBackgroundInGrey") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CADSaveVersion() As String
            Get
                Return CType(Me("CADSaveVersion"),String)
            End Get
            Set
                Me("CADSaveVersion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CADTemplate() As String
            Get
                Return CType(Me("CADTemplate"),String)
            End Get
            Set
                Me("CADTemplate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property PrivateSettingsTriedUpdating() As Boolean
            Get
                Return CType(Me("PrivateSettingsTriedUpdating"),Boolean)
            End Get
            Set
                Me("PrivateSettingsTriedUpdating") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MapDisplayMode() As Boolean
            Get
                Return CType(Me("MapDisplayMode"),Boolean)
            End Get
            Set
                Me("MapDisplayMode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property SnapToPoint() As Boolean
            Get
                Return CType(Me("SnapToPoint"),Boolean)
            End Get
            Set
                Me("SnapToPoint") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property GPSLogging() As Boolean
            Get
                Return CType(Me("GPSLogging"),Boolean)
            End Get
            Set
                Me("GPSLogging") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AutoNumber() As Boolean
            Get
                Return CType(Me("AutoNumber"),Boolean)
            End Get
            Set
                Me("AutoNumber") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public ReadOnly Property SplitCrownSpread() As Boolean
            Get
                Return CType(Me("SplitCrownSpread"),Boolean)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SortType() As String
            Get
                Return CType(Me("SortType"),String)
            End Get
            Set
                Me("SortType") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ShowGroupRPA() As Boolean
            Get
                Return CType(Me("ShowGroupRPA"),Boolean)
            End Get
            Set
                Me("ShowGroupRPA") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property ShowHelpIcons() As Boolean
            Get
                Return CType(Me("ShowHelpIcons"),Boolean)
            End Get
            Set
                Me("ShowHelpIcons") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Standard")>  _
        Public Property DaylightMode() As Global.mivoNor.DaylightModes
            Get
                Return CType(Me("DaylightMode"),Global.mivoNor.DaylightModes)
            End Get
            Set
                Me("DaylightMode") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayHatching() As Boolean
            Get
                Return CType(Me("MapDisplayHatching"),Boolean)
            End Get
            Set
                Me("MapDisplayHatching") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CameraPhotosFolder() As String
            Get
                Return CType(Me("CameraPhotosFolder"),String)
            End Get
            Set
                Me("CameraPhotosFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property UseWinGPSToPlot() As Boolean
            Get
                Return CType(Me("UseWinGPSToPlot"),Boolean)
            End Get
            Set
                Me("UseWinGPSToPlot") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapOnRight() As Boolean
            Get
                Return CType(Me("MapOnRight"),Boolean)
            End Get
            Set
                Me("MapOnRight") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property SelectAllText() As Boolean
            Get
                Return CType(Me("SelectAllText"),Boolean)
            End Get
            Set
                Me("SelectAllText") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MultiColumnInput() As Boolean
            Get
                Return CType(Me("MultiColumnInput"),Boolean)
            End Get
            Set
                Me("MultiColumnInput") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ShowImport() As Boolean
            Get
                Return CType(Me("ShowImport"),Boolean)
            End Get
            Set
                Me("ShowImport") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property AutoTab() As String
            Get
                Return CType(Me("AutoTab"),String)
            End Get
            Set
                Me("AutoTab") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.01")>  _
        Public Property CADCurveTolerance() As Double
            Get
                Return CType(Me("CADCurveTolerance"),Double)
            End Get
            Set
                Me("CADCurveTolerance") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property LastHistory() As String
            Get
                Return CType(Me("LastHistory"),String)
            End Get
            Set
                Me("LastHistory") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property HelpWhatsNew() As Date
            Get
                Return CType(Me("HelpWhatsNew"),Date)
            End Get
            Set
                Me("HelpWhatsNew") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("30")>  _
        Public Property GPSPositionUpdateFrequency() As Integer
            Get
                Return CType(Me("GPSPositionUpdateFrequency"),Integer)
            End Get
            Set
                Me("GPSPositionUpdateFrequency") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property CADPromptBeforeMoving() As Boolean
            Get
                Return CType(Me("CADPromptBeforeMoving"),Boolean)
            End Get
            Set
                Me("CADPromptBeforeMoving") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property AutoSetSurveyor() As Boolean
            Get
                Return CType(Me("AutoSetSurveyor"),Boolean)
            End Get
            Set
                Me("AutoSetSurveyor") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayTagNo() As Boolean
            Get
                Return CType(Me("MapDisplayTagNo"),Boolean)
            End Get
            Set
                Me("MapDisplayTagNo") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MapDisplayGrid() As Boolean
            Get
                Return CType(Me("MapDisplayGrid"),Boolean)
            End Get
            Set
                Me("MapDisplayGrid") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SharedPhotoFolder() As String
            Get
                Return CType(Me("SharedPhotoFolder"),String)
            End Get
            Set
                Me("SharedPhotoFolder") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property DefaultMapFile() As String
            Get
                Return CType(Me("DefaultMapFile"),String)
            End Get
            Set
                Me("DefaultMapFile") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property ShowAddSpecies() As Boolean
            Get
                Return CType(Me("ShowAddSpecies"),Boolean)
            End Get
            Set
                Me("ShowAddSpecies") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property UseKeyboardSpaceLine() As Boolean
            Get
                Return CType(Me("UseKeyboardSpaceLine"),Boolean)
            End Get
            Set
                Me("UseKeyboardSpaceLine") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CADTHREATSTemplate() As String
            Get
                Return CType(Me("CADTHREATSTemplate"),String)
            End Get
            Set
                Me("CADTHREATSTemplate") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property DeletedOldFiles() As Date
            Get
                Return CType(Me("DeletedOldFiles"),Date)
            End Get
            Set
                Me("DeletedOldFiles") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("..\SitePhotos")>  _
        Public ReadOnly Property SharedPhotoFolderPublic() As String
            Get
                Return CType(Me("SharedPhotoFolderPublic"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property MapDisplayStyle() As String
            Get
                Return CType(Me("MapDisplayStyle"),String)
            End Get
            Set
                Me("MapDisplayStyle") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property DyslexiaSpellChecking() As Boolean
            Get
                Return CType(Me("DyslexiaSpellChecking"),Boolean)
            End Get
            Set
                Me("DyslexiaSpellChecking") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property SettingVersion() As String
            Get
                Return CType(Me("SettingVersion"),String)
            End Get
            Set
                Me("SettingVersion") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MapDisplayTagNoOnly() As Boolean
            Get
                Return CType(Me("MapDisplayTagNoOnly"),Boolean)
            End Get
            Set
                Me("MapDisplayTagNoOnly") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
        Public Property MapHighlightPoints() As Boolean
            Get
                Return CType(Me("MapHighlightPoints"),Boolean)
            End Get
            Set
                Me("MapHighlightPoints") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("WTF3")>  _
        Public ReadOnly Property Test() As String
            Get
                Return CType(Me("Test"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property CameraDeviceName() As String
            Get
                Return CType(Me("CameraDeviceName"),String)
            End Get
            Set
                Me("CameraDeviceName") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property OrganisationKey() As String
            Get
                Return CType(Me("OrganisationKey"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public Property OutputSpeciesCAD() As String
            Get
                Return CType(Me("OutputSpeciesCAD"),String)
            End Get
            Set
                Me("OutputSpeciesCAD") = value
            End Set
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("")>  _
        Public ReadOnly Property SurveyFilesLocationPublic() As String
            Get
                Return CType(Me("SurveyFilesLocationPublic"),String)
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
        Public Property MapDisplayHatchingGroup() As Boolean
            Get
                Return CType(Me("MapDisplayHatchingGroup"),Boolean)
            End Get
            Set
                Me("MapDisplayHatchingGroup") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.arbEvolve.My.MySettings
            Get
                Return Global.arbEvolve.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

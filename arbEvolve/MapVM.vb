Imports mivoNor
Imports devDept.Geometry
Imports System.Windows

''' <summary>
''' The site plan's view model: the current survey's trees and map for aEDrawing, which reads most
''' members by name, and the GPS position.
''' </summary>
Public Class MapVM
    Inherits BaseVM

#Region "Survey"
    Private WithEvents _CurrentSurvey As Survey
    Public Property CurrentSurvey As Survey
        Get
            Return _CurrentSurvey
        End Get
        Set(value As Survey)
            If _CurrentSurvey Is value Then Exit Property
            _CurrentSurvey = value
            OnPropertyChanged("CurrentSurvey")
            OnPropertyChanged("IsMillimetres")
            OnPropertyChanged("MapFileName")
            OnPropertyChanged("Trees")
        End Set
    End Property

    Private Sub _CurrentSurvey_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _CurrentSurvey.PropertyChanged
        Select Case e.PropertyName
            Case "Trees", "MapFileName"
                OnPropertyChanged(e.PropertyName)
            Case "MapScaleFactor"
                OnPropertyChanged("IsMillimetres")
        End Select
    End Sub

    Public ReadOnly Property Trees As Tree.Collection
        Get
            If CurrentSurvey Is Nothing Then Return Nothing
            Return CurrentSurvey.Trees
        End Get
    End Property

    Public ReadOnly Property MapFileName As String
        Get
            If CurrentSurvey Is Nothing Then Return ""
            Return CurrentSurvey.MapFileLocalName
        End Get
    End Property

    ''' <summary>
    ''' A map scale factor of 1000 means the plan is drawn in millimetres.
    ''' </summary>
    Public ReadOnly Property IsMillimetres As Boolean
        Get
            Return CurrentSurvey IsNot Nothing AndAlso CurrentSurvey.MapScaleFactor = 1000
        End Get
    End Property

    ''' <summary>
    ''' Loads the survey's plan, or refits it when it is already loaded.
    ''' </summary>
    Public Sub ShowMap()
        OnPropertyChanged("MapFileName")
    End Sub

    Public Sub TreesRenumberedReDraw()
        OnPropertyChanged("TreesRenumberedReDrawPending")
    End Sub

    ''' <summary>
    ''' The map settings held in memory only go back to their start values.
    ''' </summary>
    Public Sub ShowSettingsDefault()
        Settings.MapDisplayFilteredOnly = False
        Settings.MapDisplayDeleted = False
        Settings.CADAllowMoveObjects = False
    End Sub
#End Region

#Region "Drawing"
    Private _Area As Size
    Public Property Area As Size
        Get
            Return _Area
        End Get
        Set(value As Size)
            _Area = value
            OnPropertyChanged("Area")
        End Set
    End Property

    Private _EntityCount As Integer
    Public Property EntityCount As Integer
        Get
            Return _EntityCount
        End Get
        Set(value As Integer)
            _EntityCount = value
            OnPropertyChanged("EntityCount")
        End Set
    End Property

    Private _EntityCountaE As Integer
    Public Property EntityCountaE As Integer
        Get
            Return _EntityCountaE
        End Get
        Set(value As Integer)
            _EntityCountaE = value
            OnPropertyChanged("EntityCountaE")
        End Set
    End Property

    Private _CurrentMousePoint As Point
    Public Property CurrentMousePoint As Point
        Get
            Return _CurrentMousePoint
        End Get
        Set(value As Point)
            _CurrentMousePoint = value
            OnPropertyChanged("CurrentMousePoint")
        End Set
    End Property

    Private _ViewLayers As List(Of evriLio.aEDrawing.Layer)
    Public Property ViewLayers As List(Of evriLio.aEDrawing.Layer)
        Get
            Return _ViewLayers
        End Get
        Set(value As List(Of evriLio.aEDrawing.Layer))
            _ViewLayers = value
            OnPropertyChanged("ViewLayers")
        End Set
    End Property

    Private _ReferenceCircle1 As evriLio.ICircle
    Public Property ReferenceCircle1 As evriLio.ICircle
        Get
            Return _ReferenceCircle1
        End Get
        Set(value As evriLio.ICircle)
            _ReferenceCircle1 = value
            OnPropertyChanged("ReferenceCircles")
        End Set
    End Property

    Private _ReferenceCircle2 As evriLio.ICircle
    Public Property ReferenceCircle2 As evriLio.ICircle
        Get
            Return _ReferenceCircle2
        End Get
        Set(value As evriLio.ICircle)
            _ReferenceCircle2 = value
            OnPropertyChanged("ReferenceCircles")
        End Set
    End Property

    Private _ParallelToLine As Boolean
    Public Property ParallelToLine As Boolean
        Get
            Return _ParallelToLine
        End Get
        Set(value As Boolean)
            _ParallelToLine = value
            OnPropertyChanged("ReferenceCircles")
        End Set
    End Property

    Private _ReferenceLine As Shapes.Line
    Public Property ReferenceLine As Shapes.Line
        Get
            Return _ReferenceLine
        End Get
        Set(value As Shapes.Line)
            _ReferenceLine = value
            OnPropertyChanged("ReferenceLine")
        End Set
    End Property

    ''' <summary>
    ''' The drawing offers to fetch the C++ runtime it needs when it cannot load.
    ''' </summary>
    Public Sub UpdateCPlusPlus()
        MainControllerVM.UpdateVisualCPlusPlus()
    End Sub
#End Region

#Region "Plotting"
    Private _ShowPlotting As Boolean
    ''' <summary>
    ''' While set, a click on the plan places the current tree (PickPoint) rather than selecting a
    ''' tree.
    ''' </summary>
    Public Property ShowPlotting As Boolean
        Get
            Return _ShowPlotting
        End Get
        Set(value As Boolean)
            If _ShowPlotting = value Then Exit Property
            _ShowPlotting = value
            OnPropertyChanged("ShowPlotting")
            OnPropertyChanged("CapturePlot")
            OnPropertyChanged("IsPlotting")
        End Set
    End Property

    Public ReadOnly Property CapturePlot As Boolean
        Get
            Return ShowPlotting
        End Get
    End Property

    Public ReadOnly Property IsPlotting As Boolean
        Get
            Return ShowPlotting
        End Get
    End Property

    ''' <summary>
    ''' Read by name by TreeListUI: while set, the tree list shows only its short column set.
    ''' </summary>
    Public Property ShowItems As Boolean

    Private _IsPointMode As Boolean = True
    ''' <summary>
    ''' A point replaces the tree's locations; otherwise each point is added to them (groups,
    ''' outlines).
    ''' </summary>
    Public Property IsPointMode As Boolean
        Get
            Return _IsPointMode
        End Get
        Set(value As Boolean)
            _IsPointMode = value
            OnPropertyChanged("IsPointMode")
        End Set
    End Property

    Private _ForceSnappingOff As Boolean
    Private snapToPointBefore As Boolean
    ''' <summary>
    ''' Woodland and hedge outlines are plotted without snapping; the setting is put back after.
    ''' </summary>
    Public Property ForceSnappingOff As Boolean
        Get
            Return _ForceSnappingOff
        End Get
        Set(value As Boolean)
            If _ForceSnappingOff = value Then Exit Property
            _ForceSnappingOff = value
            If value Then
                snapToPointBefore = Settings.SnapToPoint
                Settings.SnapToPoint = False
            Else
                Settings.SnapToPoint = snapToPointBefore
            End If
            OnPropertyChanged("ForceSnappingOff")
        End Set
    End Property

    ''' <summary>
    ''' Called by the drawing with a point clicked while plotting, relative to the plan's origin.
    ''' </summary>
    Public Sub PickPoint(x As Double, y As Double, outOfRange As Boolean)
        If CurrentSurvey Is Nothing OrElse CurrentSurvey.CurrentTree Is Nothing Then Exit Sub
        If outOfRange AndAlso EH.MsgBox("The point is outside the plan area. Do you want to use it?", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then Exit Sub
        Dim location = NewLocation()
        location.LocationX = x
        location.LocationY = y
        LocationPlaced()
    End Sub

    ''' <summary>
    ''' While plotting, places the current tree, or the next point of its outline, at the last GPS
    ''' fix: the grid position in plan units, with the fix's latitude, longitude and height.
    ''' </summary>
    Public Sub PickGPSPoint()
        If Not ShowPlotting OrElse CurrentSurvey Is Nothing OrElse CurrentSurvey.CurrentTree Is Nothing OrElse GPSLocation Is Nothing Then Exit Sub
        Dim scale As Double = If(IsMillimetres, 1000, 1)
        NewLocation().SetLocation(New Point3D(GPSLocation.X * scale, GPSLocation.Y * scale), gpsFix)
        LocationPlaced()
        CurrentSurvey.CurrentTree.InitialiseWhat3WordsAsync()
    End Sub

    Public Property PlotGPSCommand As New RelayCommand(AddressOf PickGPSPoint)

    ''' <summary>
    ''' A point replaces the current tree's locations, or is added to an outline's. Replaced
    ''' locations go to LocationsToDelete, so the save removes them from the survey file.
    ''' </summary>
    Private Function NewLocation() As TreeLocation
        Dim tree = CurrentSurvey.CurrentTree
        If IsPointMode Then
            For Each old In tree.Locations
                tree.LocationsToDelete.Add(old)
            Next
            tree.Locations.Clear()
        End If
        Dim location As New TreeLocation(tree)
        tree.Locations.Add(location)
        Return location
    End Function

    Private Sub LocationPlaced()
        CurrentSurvey.CurrentTree.SaveTreeTrigger()
        If IsPointMode Then ShowPlotting = False
    End Sub
#End Region

#Region "Export"
    Private _CADVersion As String
    Public Property CADVersion As String
        Get
            Return _CADVersion
        End Get
        Set(value As String)
            _CADVersion = value
            OnPropertyChanged("CADVersion")
        End Set
    End Property

    Private _SaveToFileName As String
    ''' <summary>
    ''' Setting this makes the drawing save itself to the file once its plan, if it has one, has
    ''' loaded, then set SavedToFileName.
    ''' </summary>
    Public Property SaveToFileName As String
        Get
            Return _SaveToFileName
        End Get
        Set(value As String)
            _SaveToFileName = value
            OnPropertyChanged("SaveToFileName")
        End Set
    End Property

    Private _SavedToFileName As String
    Public Property SavedToFileName As String
        Get
            Return _SavedToFileName
        End Get
        Set(value As String)
            _SavedToFileName = value
            OnPropertyChanged("SavedToFileName")
            If value > "" Then EH.MsgBox("The drawing has been exported to '" & value & "'", MessageBoxImage.Information)
        End Set
    End Property

    ''' <summary>
    ''' Asks where and in which AutoCAD version to save the plan with its trees, then has the
    ''' drawing save it.
    ''' </summary>
    Public Sub ExportToDXF()
        If CurrentSurvey Is Nothing Then Exit Sub
        Dim fd As New Microsoft.Win32.SaveFileDialog With {
            .Filter = "AutoCAD 2018 drawing (*.dwg)|*.dwg|AutoCAD 2010 drawing (*.dwg)|*.dwg|AutoCAD DXF (*.dxf)|*.dxf",
            .FileName = CurrentSurvey.SaveAsFileName(Settings.CADTemplate, "dwg")}
        If Not fd.ShowDialog Then Exit Sub
        CADVersion = If(fd.FilterIndex = 2, "2010", "2018")
        SavedToFileName = Nothing
        SaveToFileName = fd.FileName
    End Sub
#End Region

#Region "GPS"
    Private WithEvents gps As GPSReceiver
    Private WithEvents winGps As ACLocation
    ''' <summary>
    ''' The last fix in WGS84: latitude, longitude and height.
    ''' </summary>
    Private gpsFix As Point3D

    ''' <summary>
    ''' Starts reading the GPS receiver named in the settings when GPS is in use; a changed port or
    ''' baud rate closes the open one first. The port list's "Windows Location Sensor" is the
    ''' Windows location service.
    ''' </summary>
    Public Sub InitialiseGPS()
        Try
            If gps Is Nothing Then
                gps = New GPSReceiver
                gps.InitialiseGPS()
            End If
            If Not Settings.UseGPSToPlot Then Exit Sub
            If Settings.GPSComPort = aESettings.WINDOWS_LOCATION Then
                If winGps Is Nothing Then winGps = New ACLocation
                Exit Sub
            End If
            If gps.SettingsChanged Then gps.CloseGPS()
            gps.OpenGPS()
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Private Sub gps_LogMessage(sender As Object, e As GPSReceiver.GPSLogEvent) Handles gps.LogMessage
        GPSMessage = e.Log
    End Sub

    Private Sub gps_SatellitesChanged(sender As Object, e As EventArgs) Handles gps.SatellitesChanged
        Satellites = gps.SatellitesInUse & "/" & gps.SatellitesInView & " " & gps.GPSStatus
    End Sub

    Private Sub gps_PositionChanged(sender As Object, e As EventArgs) Handles gps.PositionChanged
        gpsFix = New Point3D(gps.LatitudeWGS84, gps.LongitudeWGS84, gps.EllipsoidHeight)
        GPSLocation = New Point3D(gps.Easting, gps.Northing)
    End Sub

    Private Sub winGps_PositionChanged(sender As Object, e As EventArgs) Handles winGps.PositionChanged
        gpsFix = New Point3D(winGps.Latitude, winGps.Longitude)
        GPSLocation = New Point3D(winGps.Easting, winGps.Northing)
    End Sub

    Private _GPSMessage As String
    Public Property GPSMessage As String
        Get
            Return _GPSMessage
        End Get
        Set(value As String)
            _GPSMessage = value
            OnPropertyChanged("GPSMessage")
        End Set
    End Property

    Private _Satellites As String
    Public Property Satellites As String
        Get
            Return _Satellites
        End Get
        Set(value As String)
            _Satellites = value
            OnPropertyChanged("Satellites")
        End Set
    End Property

    Private _GPSLocation As Point3D
    ''' <summary>
    ''' The GPS position on the national grid (easting, northing).
    ''' </summary>
    Public Property GPSLocation As Point3D
        Get
            Return _GPSLocation
        End Get
        Set(value As Point3D)
            _GPSLocation = value
            OnPropertyChanged("GPSLocation")
        End Set
    End Property

    Private _Location As String
    Public Property Location As String
        Get
            Return _Location
        End Get
        Set(value As String)
            _Location = value
            OnPropertyChanged("Location")
        End Set
    End Property

    ''' <summary>
    ''' Called by the drawing for each GPS position it takes, so the screen shows it.
    ''' </summary>
    Public Sub HereIAmUpdate()
        Location = gps.GridRef
    End Sub
#End Region

End Class

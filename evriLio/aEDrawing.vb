' Connects a view model and an Eyeshot model so that trees, a GPS position and a map drawing are
' shown in one viewport. The constructor links itself to the model and runs viewport setup once a
' render context exists; later Loaded events only zoom and reload trees. Assigning a view model
' clears the trees and marks them as waiting, and SetTrees reads them back by reflection and plots
' them on the dispatcher. Several property setters replot the current position. A new map file
' name starts a background drawing load.
Imports System.Windows
Imports System.Windows.Threading
Imports System.Reflection
Imports System.ComponentModel
Imports devDept.Graphics
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports mivoNor

Partial Public Class aEDrawing

    ''' <summary>
    ''' The model must be an arbEvolveViewportLayout, or DirectCast throws. When the model already
    ''' has a render context, the Loaded handler runs at once rather than waiting for the event.
    ''' </summary>
    Public Sub New(model As Model)
        esModel = model

        Settings = arbDBStatic.Settings
        AddHandler Testing.TestFeedback, AddressOf TestFeedback
        DirectCast(esModel, arbEvolveViewportLayout).aEDrawing = Me
        If model.renderContext IsNot Nothing Then arbEvolveViewportLayout_Loaded(esModel, Nothing)
    End Sub

#Region "Constants"
    Public Const EYESHOT_LICENSE As String = "YOUR-EYESHOT-LICENSE-KEY"
#End Region

#Region "Fields"
    Private WithEvents esModel As Model
    WithEvents _ViewModel As INotifyPropertyChanged
    Public Property ViewModel As INotifyPropertyChanged
        Get
            Return _ViewModel
        End Get
        Set(value As INotifyPropertyChanged)
            ' Assigning the same instance again keeps the loaded flags and Trees. A new view model
            ' resets them, so its trees wait to be set again through SetTrees.
            If _ViewModel Is value Then Exit Property
            _ViewModel = value
            isDrawingLoaded = False
            isViewportLoaded = False
            ViewModelHelper.ViewModel = value
            Trees = Nothing
            ' The next Loaded of an already set-up control sees this flag and calls SetTrees.
            treesWaitingForLoading = True
        End Set
    End Property
    Private isControlLoaded As Boolean
    ''' <summary>
    ''' The comparer returns 0 only when both width and height match, and 1 otherwise.
    ''' </summary>
    Dim piArea As New ViewModelHelper(Of System.Windows.Size)(NameOf(Area), Me, Function(x, y) If(x.Width = y.Width And x.Height = y.Height, 0, 1))
    Public Property Area As System.Windows.Size
        Get
            Return piArea.GetValue()
        End Get
        Set
            piArea.SetValue(Value)
            ' Area, CapturePlot and EntityCount replot the current position after storing;
            ' EntityCountaE does not.
            PlotHereIAm()
        End Set
    End Property
    Dim piCapturePlot As New ViewModelHelper(Of Boolean)(NameOf(CapturePlot), Me, Function(x, y) If(x = y, 0, 1))
    Public Property CapturePlot As Boolean
        Get
            Return piCapturePlot.GetValue()
        End Get
        Set
            piCapturePlot.SetValue(Value)
            PlotHereIAm()
        End Set
    End Property
    Dim piEntityCount As New ViewModelHelper(Of Integer)(NameOf(EntityCount), Me, Function(x, y) If(x = y, 0, 1))
    Public Property EntityCount As Integer
        Get
            Return piEntityCount.GetValue
        End Get
        Set
            piEntityCount.SetValue(Value)
            PlotHereIAm()
        End Set
    End Property
    Dim piEntityCountaE As New ViewModelHelper(Of Integer)(NameOf(EntityCountaE), Me, Function(x, y) If(x = y, 0, 1))
    Public Property EntityCountaE As Integer
        Get
            Return piEntityCountaE.GetValue
        End Get
        Set
            piEntityCountaE.SetValue(Value)
        End Set
    End Property
    ''' <summary>
    ''' Only X and Y are compared, so a change in Z alone gives 0. Any Nothing on either side gives
    ''' 1.
    ''' </summary>
    Dim piGPSLocation As New ViewModelHelper(Of Point3D)(NameOf(GPSLocation), Me, Function(x, y) If(x IsNot Nothing AndAlso y IsNot Nothing AndAlso x.X = y.X AndAlso x.Y = y.Y, 0, 1))
    Private tbwGPSPositionChanged As TimedBackgroundWorker
    Public Property GPSLocation As Point3D
        Private Get
            Return piGPSLocation.GetValue
        End Get
        Set
            piGPSLocation.SetValue(Value)
            If Value IsNot Nothing Then GpsLog("aEDrawing GPSLocation " & Value.X.ToString & "," & Value.Y.ToString)
            If tbwGPSPositionChanged Is Nothing Then
                ' The worker is created on the first set only. Each run syncs its delay with the
                ' setting, which is in seconds, so a frequency of 5 gives 5000 ms.
                tbwGPSPositionChanged = New TimedBackgroundWorker("tbwGPSPositionChanged", Nothing, Sub(ex)
                                                                                                        If tbwGPSPositionChanged.TimerDelay <> Settings.GPSPositionUpdateFrequency * 1000 Then tbwGPSPositionChanged.TimerDelay = Settings.GPSPositionUpdateFrequency * 1000
                                                                                                        GpsLog("aEDrawing PlotHereIAm start")
                                                                                                        PlotHereIAm()
                                                                                                        GpsLog("aEDrawing PlotHereIAm finish")
                                                                                                    End Sub) With {.TimerDelay = Settings.GPSPositionUpdateFrequency * 1000}
            End If
            tbwGPSPositionChanged.TriggerWork()
            ' Plots at once when the last plot is older than the update frequency. With a
            ' frequency of 5 and a last plot seven seconds ago, the cutoff of five seconds ago is
            ' later than that plot, so PlotHereIAm runs now as well as from the worker.
            If lastPlotHereIAm < Now.AddSeconds(-1 * Settings.GPSPositionUpdateFrequency) Then PlotHereIAm()
        End Set
    End Property
    Dim piIsMillimetres As New ViewModelHelper(Of Boolean)(NameOf(IsMillimetres), Me, Function(x, y) If(x = y, 0, 1))
    Public Property IsMillimetres As Boolean
        Get
            Return piIsMillimetres.GetValue
        End Get
        Set
            piIsMillimetres.SetValue(Value)
            ' Until a drawing has loaded there is nothing to replot, so only the stored value
            ' changes.
            If isDrawingLoaded Then DispatcherDoWork(Sub() PlotTrees(True))
        End Set
    End Property
    Private Property DrawingIsUnitless As Boolean
    Dim piMapFileName As New ViewModelHelper(Of String)(NameOf(MapFileName), Me, Function(x, y) If(x = y, 0, 1))
    Public Property MapFileName As String
        Get
            Return piMapFileName.GetValue
        End Get
        Set(value As String)
            piMapFileName.SetValue(value)
            Static mapFillename As String
            mapFillename = value
            ' In VB a Nothing string also equals "", so neither value starts a load.
            If value = "" Then Exit Property
            ibwLoadDrawingMapFileChanged.Start()
        End Set
    End Property
    ''' <summary>
    ''' A field initialiser, so the worker exists before the constructor body runs. Each Start runs
    ''' LoadDrawing in the background.
    ''' </summary>
    Dim ibwLoadDrawingMapFileChanged As New InstantBackgroundWorker("ibwLoadDrawingMapFileChanged", Nothing, Sub() LoadDrawing)

    Private nextGroupIndex As Integer = 0
    Friend isDrawingLoaded As Boolean = False
    Private isViewportLoaded As Boolean = False
    Private mapFileLoaded As String
    Private swLoadPlan As ACStopWatch
    Private saveViewCamera As Camera
    Private hasHomeView As Boolean
    Private Const UseOriginOffet As Boolean = False
    Private CurrentDrawingUnits As linearUnitsType = linearUnitsType.NoUnits
    Private Islands As List(Of Island)
    Private _CurrentIsland As Island
    Private ViewArea As DrawingArea
    Private hasArea As Boolean
    Private lstGridLines As List(Of Entity)
    Private layersInitialised As Boolean
    Private CustomLayers As New List(Of CustomLayer)

    ''' <summary>
    ''' These three caches are emptied together by ClearDrawing.
    ''' </summary>
    Private EntityColours As New Dictionary(Of Entity, EntityColour)
    Private EntityLayers As New Dictionary(Of devDept.Eyeshot.Layer, System.Drawing.Color)
    Private EntityBlocks As New List(Of Block)

    Private Layer_SelectedTree As String
    Private Layer_ReferenceCircles As String
    Private Layer_Deleted As String
    Private Layer_Restricted_Rooting As String
    Private Layer_POI As String
    Private Layer_Point As String
    Private Layer_Points As String
    Private Layer_Selected As String
    Private Layer_Grid As String

    Private treesWaitingForLoading As Boolean
    Private saveWaitingForLoading As Boolean
#End Region

#Region "esModel"
    ''' <summary>
    ''' Returns without setup while there is no render context and only refreshes Settings in the
    ''' background, so setup waits for a later call.
    ''' </summary>
    Friend Sub arbEvolveViewportLayout_Loaded(sender As Object, e As RoutedEventArgs) Handles esModel.Loaded
        Try
            Testing.Test("arbEvolveViewportLayout_Loaded")
            If esModel.renderContext Is Nothing Then
                TimedBackgroundWorker.RunTaskAsync(Nothing, Sub() Settings = arbDBStatic.Settings)
                Exit Sub
            End If
            ' Once setup is done, later Loaded events only refit the view and load trees that a
            ' new view model left waiting.
            If isControlLoaded Then
                ZoomFitViewArea()
                If treesWaitingForLoading Then
                    SetTrees(NameOf(arbEvolveViewportLayout_Loaded))
                End If
                Exit Sub
            End If
            esModel.Viewports(esModel.ActiveViewportIndex).Rotate.Enabled = False
            esModel.Viewports(esModel.ActiveViewportIndex).Camera.ProjectionMode = projectionType.Perspective
            esModel.Wireframe.ShowInternalWires = False
            For Each grid In esModel.Viewports(esModel.ActiveViewportIndex).Grids
                grid.Visible = False
            Next
            esModel.SetView(viewType.Top)
            esModel.Viewports(esModel.ActiveViewportIndex).ViewCubeIcon.Visible = False


            ' Viewport 0 is set here, while the other settings use the active viewport index.
            esModel.Viewports(0).Rotate.RotationCenter = rotationCenterType.GeometryBoxCenter
            esModel.Rendered.EnvironmentMapping = False
            ' Rendered mode only when Settings exists and MapDisplayMode is True; a missing
            ' Settings falls back to wireframe.
            If Settings IsNot Nothing AndAlso Settings.MapDisplayMode = True Then
                esModel.Viewports(esModel.ActiveViewportIndex).DisplayMode = displayType.Rendered
            Else
                esModel.Viewports(esModel.ActiveViewportIndex).DisplayMode = displayType.Wireframe
            End If
            ' Set last, so an exception above leaves it False and the next Loaded repeats the
            ' whole setup. The exception is only logged.
            isControlLoaded = True
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
#End Region

#Region "Drawing"
    Private movingEntityIndex As Integer
    Private movingEntities As New List(Of Entity)
    Private movingTree As Tree
    Private movingTreeNo As Double
    Private movingTreeText As Boolean
    Private movingGroupCanopy As LocationPoint
    Private xyPlane As New Plane
    Private moveFrom As Point3D
    ''' <summary>
    ''' Invalidates after a 1000 ms delay instead of on every call.
    ''' </summary>
    Private tbwMoveTreeInvalidate As New TimedBackgroundWorker("", Nothing, Sub() Invalidate()) With {.TimerDelay = 1000}

    Private text1 As Text
    Private text2 As Text
    Private lineRulers As New List(Of Line)
    Private textRuler As Text
    Private ShowRealColours As Boolean = False
    Private bgwApplyGrey As New TimedBackgroundWorker(NameOf(bgwApplyGrey), AddressOf DoApplyGrey, AddressOf DoApplyGrey)

    Private ignoreMapInGreySetting As Boolean

    Friend Sub SetTrees(source As String)
        ' The old trees are removed before any early exit, so a missing view model or Trees
        ' property leaves nothing plotted.
        If Trees IsNot Nothing Then RemoveTrees()
        If ViewModel Is Nothing Then Exit Sub
        ' Uses reflection, so any view model with a Trees property of type Tree.Collection works.
        ' A missing property or another type loads no trees.
        Dim piTrees = ViewModel.GetType().GetProperty("Trees")
        If piTrees IsNot Nothing Then
            Dim newTrees = TryCast(piTrees.GetValue(ViewModel), Tree.Collection)
            If newTrees Is Nothing Then Exit Sub
            Trees = newTrees
            ' Plotting goes through the dispatcher and only once the viewport is loaded. The
            ' ViewModel setter resets that flag.
            If isViewportLoaded Then
                Testing.Test("arbEvolveViewportLayout_SetTrees " & source & " " & Trees.Count.ToString)
                DispatcherDoWork(Sub() PlotTrees(False))
            End If
        End If
        ' Stays Nothing when the view model has no such property. It is skipped when Trees reads
        ' as Nothing, because of the early exit above.
        piCurrentMousePoint = ViewModel.GetType().GetProperty("CurrentMousePoint")
    End Sub

    Private Sub ClearDrawing()
        esModel.Entities.Clear()
        ' Errors from Invalidate are swallowed so the offset and cache resets below still run.
        Try
            Invalidate()
        Catch ex As Exception
        End Try
        ' Resets which map file counts as loaded and puts the origin offset back to the zero
        ' point.
        mapFileLoaded = ""
        OriginOffset = New Point3D
        dicOriginOffsets.Clear()
        EntityColours.Clear()
        EntityLayers.Clear()
        EntityBlocks.Clear()
    End Sub

    Private Sub ActionOnUI(action As Action)
        ' Dispatcher.Invoke is synchronous, so the caller waits until the action has finished on
        ' the UI thread.
        esModel.Dispatcher.Invoke(Sub() action())
    End Sub
#End Region

#Region "Highlight Trees"
    Private lstDisplayPoints As List(Of Entity)
    Private circleHIA As Circle
    ''' <summary>
    ''' Read by the GPSLocation setter to decide whether to plot at once.
    ''' </summary>
    Private lastPlotHereIAm As Date
    Private treeLoadTime As Date
    Private offPisteArea As New DrawingArea
    Private offPisteCount As Integer
    Private preOffset As Boolean = False
#End Region

#Region "Hatching"
    Private loadingHatching As Boolean
    Private missingHatching As List(Of String)
#End Region

#Region "Invalidate"
    Friend ActiveAction As Boolean
    ''' <summary>
    ''' Filled by SetTrees from the view model's CurrentMousePoint property.
    ''' </summary>
    Private piCurrentMousePoint As PropertyInfo
    Private Const PauseMouseCapture As Boolean = False
#End Region

End Class

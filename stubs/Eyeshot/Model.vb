' Stand-in for the devDept Eyeshot CAD control (which can't be had here): the model control, its viewports,
' layers and blocks. Nothing is rendered; the view is a plain top view, one unit per pixel at zoom 1.
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Namespace devDept.Eyeshot

    Public Enum viewType
        Top
    End Enum

    Public Enum projectionType
        Perspective
    End Enum

    Public Enum rotationCenterType
        GeometryBoxCenter
    End Enum

    Public Enum displayType
        Wireframe
        Rendered
    End Enum

    Public Enum actionType
        None
        Pan
        Zoom
        ZoomWindow
    End Enum

    Public Enum colorMethodType
        byLayer
        byEntity
    End Enum

    Public Enum linearUnitsType
        NoUnits
        Meters
        Millimeters
    End Enum

    Public Enum regenType
        RegenAndCompile
    End Enum

    Public Class Model
        Inherits System.Windows.Controls.Control

        Public Event ErrorOccurred As EventHandler(Of Environment.ErrorOccurredEventArgs)
        Public Event WorkFailed As EventHandler(Of WorkFailedEventArgs)
        Public Event WorkCancelled As EventHandler
        Public Event WorkCompleted As EventHandler
        Public Event BeforeRegen As EventHandler(Of RegenEventArgs)

        ''' <summary>There is no renderer: once loaded, the control stands for its own render context.</summary>
        Public ReadOnly Property renderContext As Object
            Get
                Return If(IsLoaded, Me, Nothing)
            End Get
        End Property

        Public ReadOnly Property Viewports As New List(Of Viewport) From {New Viewport}
        Public Property ActiveViewportIndex As Integer
        Public ReadOnly Property Wireframe As New WireframeSettings
        Public ReadOnly Property Rendered As New RenderedSettings
        Public Property ActionMode As actionType
        Public ReadOnly Property Entities As New EntityList
        Public ReadOnly Property Layers As New LayerCollection From {New Layer With {.Name = "0", .Color = System.Drawing.Color.White}}
        Public ReadOnly Property Blocks As New Dictionary(Of String, Block)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property LineTypes As New LineTypeCollection
        Public ReadOnly Property TextStyles As New TextStyleCollection
        Public ReadOnly Property CurrentBlock As New Block

        Public ReadOnly Property ActiveViewport As Viewport
            Get
                Return Viewports(ActiveViewportIndex)
            End Get
        End Property

        ''' <summary>Only the top view exists here.</summary>
        Public Sub SetView(view As viewType)
        End Sub

        Public Sub Clear()
            Entities.Clear()
            Blocks.Clear()
        End Sub

        ''' <summary>The translators can't read or write DWG here, so the work itself does nothing.</summary>
        Public Sub DoWork(work As Object)
        End Sub

        ''' <summary>Runs the work, then raises WorkCompleted later on the UI thread.</summary>
        Public Sub StartWork(work As Object)
            DoWork(work)
            ' Here the work runs on the caller's thread before this returns, whereas Eyeshot runs
            ' it on a background thread; WorkFailed and WorkCancelled are never raised here.
            Dispatcher.InvokeAsync(Sub() RaiseEvent WorkCompleted(work, EventArgs.Empty))
        End Sub

        Public Sub Invalidate()
            InvalidateVisual()
        End Sub

        Public Sub Refresh()
            InvalidateVisual()
        End Sub

        ''' <summary>Centres the camera on the visible (or only the selected) entities and zooms to fit them.</summary>
        Public Sub ZoomFit(Optional selectedOnly As Boolean = False)
            ' Entities with no points here, such as block references and dimensions, have no box
            ' and are left out, though in Eyeshot they have extents and count toward the fit.
            Dim es = Entities.Where(Function(e) e.BoxMin IsNot Nothing AndAlso If(selectedOnly, e.Selected, e.Visible)).ToList()
            If es.Count = 0 Then Return
            Dim x0 = es.Min(Function(e) e.BoxMin.X), y0 = es.Min(Function(e) e.BoxMin.Y)
            Dim x1 = es.Max(Function(e) e.BoxMax.X), y1 = es.Max(Function(e) e.BoxMax.Y)
            Dim c = ActiveViewport.Camera
            c.Target = New Point3D((x0 + x1) / 2, (y0 + y1) / 2)
            Dim z = Math.Min(ActualWidth / (x1 - x0), ActualHeight / (y1 - y0))
            If z > 0 AndAlso Not Double.IsInfinity(z) Then c.ZoomFactor = z
        End Sub

        Public Sub RestoreView(camera As Camera)
            ActiveViewport.Camera = camera
        End Sub

        Public Sub AdjustNearAndFarPlanes()
        End Sub

        Public Function GetMousePosition(e As System.Windows.Input.MouseEventArgs) As System.Windows.Point
            Return e.GetPosition(Me)
        End Function

        ''' <summary>Index of the topmost visible entity whose box holds the point, or -1.</summary>
        Public Function GetEntityUnderMouseCursor(p As System.Drawing.Point, selectableOnly As Boolean) As Integer
            ' Hits are tested against bounding boxes, and selectableOnly and layer visibility are
            ' ignored, so a click anywhere inside a circle's or a slanted line's box counts;
            ' Eyeshot picks by the drawn geometry.
            Dim q = ToModel(p)
            For i = Entities.Count - 1 To 0 Step -1
                Dim e = Entities(i)
                If e.Visible AndAlso e.BoxMin IsNot Nothing AndAlso q.X >= e.BoxMin.X AndAlso q.X <= e.BoxMax.X AndAlso q.Y >= e.BoxMin.Y AndAlso q.Y <= e.BoxMax.Y Then Return i
            Next
            Return -1
        End Function

        Public Function ScreenToPlane(p As System.Drawing.Point, plane As Plane, ByRef pt As Point3D) As Boolean
            pt = ToModel(p)
            pt.Z = plane.Origin.Z
            ' This always returns True here; Eyeshot returns False when the view ray cannot meet
            ' the plane.
            Return True
        End Function

        Private Function ToModel(p As System.Drawing.Point) As Point3D
            Dim c = ActiveViewport.Camera
            Return New Point3D(c.Target.X + (p.X - ActualWidth / 2) / c.ZoomFactor, c.Target.Y - (p.Y - ActualHeight / 2) / c.ZoomFactor)
        End Function
    End Class

    Public Class Viewport
        Public ReadOnly Property Rotate As New RotateSettings
        Public Property Camera As New Camera
        Public ReadOnly Property Grids As New List(Of ViewportElement) From {New ViewportElement}
        Public ReadOnly Property ViewCubeIcon As New ViewportElement
        Public Property DisplayMode As displayType
        Public ReadOnly Property ToolBar As New ViewportToolBar
    End Class

    Public Class Camera
        Public Property ProjectionMode As projectionType
        Public Property ZoomFactor As Double = 1
        Public Property Target As New Point3D
    End Class

    Public Class RotateSettings
        Public Property Enabled As Boolean = True
        Public Property RotationCenter As rotationCenterType
    End Class

    Public Class ViewportElement
        Public Property Visible As Boolean = True
    End Class

    Public Class ViewportToolBar
        ''' <summary>No toolbar is drawn, so it holds no point.</summary>
        Public Function Contains(p As System.Drawing.Point) As Boolean
            Return False
        End Function
    End Class

    Public Class WireframeSettings
        Public Property ShowInternalWires As Boolean = True
    End Class

    Public Class RenderedSettings
        Public Property EnvironmentMapping As Boolean = True
    End Class

    Public Class Layer
        Public Property Name As String
        Public Property Color As System.Drawing.Color
        Public Property Visible As Boolean = True
        Public Property LineWeight As Single
    End Class

    ''' <summary>Layers, also found by name (ignoring case).</summary>
    Public Class LayerCollection
        Inherits List(Of Layer)

        Default Public Overloads ReadOnly Property Item(name As String) As Layer
            Get
                Return Find(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public Overloads Function Contains(name As String) As Boolean
            Return Item(name) IsNot Nothing
        End Function

        ''' <summary>Returns the new layer's index.</summary>
        Public Overloads Function Add(name As String, color As System.Drawing.Color) As Integer
            Add(New Layer With {.Name = name, .Color = color})
            Return Count - 1
        End Function
    End Class

    Public Class Block
        Public ReadOnly Property Entities As New EntityList
        Public Property Units As linearUnitsType
    End Class

    Public Class BlockEx
        Inherits Block

        Public Property XRefPath As String
    End Class

    ''' <summary>Line types by name, each a dash pattern (negative entries are gaps).</summary>
    Public Class LineTypeCollection
        Inherits Dictionary(Of String, Single())

        Public Function Contains(name As String) As Boolean
            Return ContainsKey(name)
        End Function
    End Class

    Public Class TextStyle
        Public ReadOnly Property Name As String

        Public Sub New(name As String, fontFamilyName As String, style As System.Drawing.FontStyle, widthFactor As Double)
            Me.Name = name
        End Sub
    End Class

    Public Class TextStyleCollection
        Inherits List(Of TextStyle)

        Public Overloads Function Contains(name As String) As Boolean
            Return Exists(Function(s) s.Name = name)
        End Function
    End Class

    Public Class EyeshotException
        Inherits Exception
    End Class

    Public Class WorkFailedEventArgs
        Inherits EventArgs

        Public Property Exception As Exception
        Public Property [Error] As String
    End Class

    Public Class RegenEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace devDept.Eyeshot.Environment

    Public Class ErrorOccurredEventArgs
        Inherits EventArgs
    End Class

End Namespace

Namespace devDept.Eyeshot.MultiTouch.Interop

    ''' <summary>The Win32 TOUCHINPUT record, laid out as GetTouchInputInfo fills it.</summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Public Structure TOUCHINPUT
        Public x As Integer
        Public y As Integer
        Public hSource As IntPtr
        Public dwID As Integer
        Public dwFlags As Integer
        Public dwMask As Integer
        Public dwTime As Integer
        Public dwExtraInfo As IntPtr
        Public cxContact As Integer
        Public cyContact As Integer
    End Structure

End Namespace

' Supports a partial drawing class that plots trees onto an Eyeshot model. Nested classes hold
' bounding areas, entity groups, layers and line endpoints, and ViewModelHelper(Of T) uses
' reflection to mirror one named property between a shared INotifyPropertyChanged view model and
' the host drawing. The plotting methods here build lines, circles, hatches and text for a tree
' and pass each entity through AddEntity. AddEntity offsets the entity, adds it to a model layer
' and records it on the tree, so RemoveTree can later remove and dispose it. An Eyeshot failure
' while adding a hatch starts a background read of a hatch pattern file, and the model's
' WorkCompleted handler then either finishes loading a new map file or reloads the drawing.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Media
Imports mivoNor
Imports Telerik.Windows.Data
Imports System.IO
Imports System.Windows

Partial Public Class aEDrawing

#Region "Classes"

    ''' <summary>
    ''' Bounds start as NaN to mean "not yet set"; NoteOffPiste tests for NaN, so the first point it
    ''' sees fills all four values.
    ''' </summary>
    Private Class DrawingArea
        Public minX As Double
        Public maxX As Double
        Public minY As Double
        Public maxY As Double

        Public Sub New()
            minX = Double.NaN
            maxX = Double.NaN
            minY = Double.NaN
            maxY = Double.NaN
        End Sub
    End Class

    ''' <summary>
    ''' Groups entities with the rectangle they occupy; Centre is only usable once Area has been
    ''' assigned.
    ''' </summary>
    Private Class Island
        Inherits EntityList

        Public Area As DrawingArea

        Public ReadOnly Property Centre() As devDept.Geometry.Point3D
            Get
                Dim point As New devDept.Geometry.Point3D
                ' Midpoint of the bounds; for example minX 10 and maxX 30 give (30 - 10) / 2 + 10
                ' = 20.
                point.X = (Area.maxX - Area.minX) / 2 + Area.minX
                point.Y = (Area.maxY - Area.minY) / 2 + Area.minY
                Return point
            End Get
        End Property

        Public Property DistanceToNearest As Double
    End Class

    Private Class IslandCollection
        Inherits List(Of Island)
    End Class

    Private Class CustomLayer
        Public Property LayerName As String
        Public Property Visibile As Boolean
        Public Property Entities As Integer
    End Class

    Private Class EntityColour
        Public Property Colour As System.Drawing.Color
        Public Property ColorMethod As colorMethodType
    End Class

    ''' <summary>
    ''' Keeps the endpoints of two lines in 3D and exposes them as 2D WPF points, dropping Z.
    ''' </summary>
    Public Class ParallelLines
        Friend Property Line1Point1 As devDept.Geometry.Point3D
        Friend Property Line1Point2 As devDept.Geometry.Point3D
        Friend Property Line2Point1 As devDept.Geometry.Point3D
        Friend Property Line2Point2 As devDept.Geometry.Point3D

        Private Function Point3DToPoint(point As devDept.Geometry.Point3D) As System.Windows.Point
            Return New System.Windows.Point(point.X, point.Y)
        End Function

        Public ReadOnly Property Line1P1 As System.Windows.Point
            Get
                Return Point3DToPoint(Line1Point1)
            End Get
        End Property

        Public ReadOnly Property Line1P2 As System.Windows.Point
            Get
                Return Point3DToPoint(Line1Point2)
            End Get
        End Property

        Public ReadOnly Property Line2P1 As System.Windows.Point
            Get
                Return Point3DToPoint(Line2Point1)
            End Get
        End Property

        Public ReadOnly Property Line2P2 As System.Windows.Point
            Get
                Return Point3DToPoint(Line2Point2)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One view model is shared by every helper; assigning ViewModel raises the shared NewVM event,
    ''' so each ViewModelHelper(Of T) instance rebinds to the new object.
    ''' </summary>
    Private MustInherit Class ViewModelHelper
        Protected Delegate Sub NewVMEventHandler(vm As ComponentModel.INotifyPropertyChanged)

        Protected Shared Event NewVM As NewVMEventHandler

        Private Shared WithEvents _ViewModel As ComponentModel.INotifyPropertyChanged
        Public Shared Property ViewModel As ComponentModel.INotifyPropertyChanged
            Get
                Return _ViewModel
            End Get
            Set(value As ComponentModel.INotifyPropertyChanged)
                _ViewModel = value
                RaiseEvent NewVM(value)
            End Set
        End Property
    End Class

    Private Class ViewModelHelper(Of T)
        Inherits ViewModelHelper

        ''' <summary>
        ''' Subscribes to NewVM, then caches the PropertyInfo for the same property name on the view
        ''' model and on the host; comp decides whether a value passed to SetValue differs from the
        ''' cached one.
        ''' </summary>
        Public Sub New(propertyName As String, host As aEDrawing, comp As Comparison(Of T))
            AddHandler ViewModelHelper.NewVM, AddressOf VM_Changed
            Me.PropertyName = propertyName
            Me.Host = host
            Me._ViewModel = ViewModelHelper.ViewModel
            ' With no view model yet, piDataContextProperty stays Nothing until VM_Changed
            ' supplies one.
            If ViewModelHelper.ViewModel IsNot Nothing Then Me.piDataContextProperty = ViewModelHelper.ViewModel.GetType.GetProperty(propertyName)
            Me.piHostProperty = host.GetType.GetProperty(propertyName)
            ' When EH.IsAccordPC is true, a host lacking the named property stops in the debugger.
            If EH.IsAccordPC Then
                If piHostProperty Is Nothing Then System.Diagnostics.Debugger.Break()
            End If
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Rebinds _ViewModel so PropertyChanged is handled for the new instance, then pushes the
        ''' new value into the host property; isSetting is held true during the push so a SetValue
        ''' call made meanwhile does not write back to the view model.
        ''' </summary>
        Private Sub VM_Changed(vm As ComponentModel.INotifyPropertyChanged)
            _ViewModel = vm
            If ViewModelHelper.ViewModel Is Nothing Then Exit Sub
            piDataContextProperty = ViewModelHelper.ViewModel.GetType.GetProperty(PropertyName)
            If EH.IsAccordPC Then
                If piDataContextProperty Is Nothing Then System.Diagnostics.Debugger.Break()
            End If
            If piDataContextProperty Is Nothing Then Exit Sub
            ' Clearing the cache makes GetValue read from the new view model rather than return
            ' the old value.
            valueSet = False
            If piDataContextProperty.CanRead Then
                Try
                    isSetting = True
                    piHostProperty.SetValue(Me.Host, Me.GetValue)
                Finally
                    isSetting = False
                End Try
            End If
        End Sub

        Private PropertyName As String, Host As aEDrawing, piDataContextProperty As System.Reflection.PropertyInfo, piHostProperty As System.Reflection.PropertyInfo
        Private comp As Comparison(Of T)

        Protected WithEvents _ViewModel As ComponentModel.INotifyPropertyChanged
        ''' <summary>
        ''' Only the named property is relayed. The value is read straight from the view model, and
        ''' clearing valueSet makes the next GetValue re-read it.
        ''' </summary>
        Private Sub VM_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _ViewModel.PropertyChanged
            If e.PropertyName = PropertyName Then
                valueSet = False
                Try
                    isSetting = True
                    piHostProperty.SetValue(Me.Host, piDataContextProperty.GetValue(ViewModelHelper.ViewModel))
                Finally
                    isSetting = False
                End Try
            End If
        End Sub
        Private value As T, valueSet As Boolean, isSetting As Boolean
        ''' <summary>
        ''' Reads lazily: the view model is queried only after the cache has been cleared, and later
        ''' calls return the cached value.
        ''' </summary>
        Public Function GetValue() As T
            If Not valueSet Then
                value = piDataContextProperty.GetValue(ViewModelHelper.ViewModel)
                valueSet = True
            End If
            Return value
        End Function

        ''' <summary>
        ''' Equal values (comp returns 0) change nothing. Otherwise the value is cached, and it is
        ''' written to the view model only outside a push and when the property is writable. For
        ''' example, a view model change sets the host property, and if the host setter calls
        ''' SetValue, isSetting is already true, so nothing is echoed back.
        ''' </summary>
        Public Sub SetValue(value As T)
            If comp(Me.value, value) = 0 Then Exit Sub
            Me.value = value
            valueSet = True
            If isSetting Then Exit Sub
            If Not piDataContextProperty.CanWrite Then Exit Sub
            isSetting = True
            piDataContextProperty.SetValue(ViewModelHelper.ViewModel, value)
            isSetting = False
        End Sub
    End Class

    ''' <summary>
    ''' Wraps an Eyeshot layer for a list: Visible reads and writes the layer directly, and Reset
    ''' restores OriginalVisible.
    ''' </summary>
    Public Class Layer
        Inherits IQItem

        Public Shared Property BulkUpdating As Boolean

        Public Property EyeshotLayer As devDept.Eyeshot.Layer

        Public ReadOnly Property LayerName As String
            Get
                ' Appends the entity count, such as "Trees (12)".
                Return EyeshotLayer.Name & " (" & Entities & ")"
            End Get
        End Property
        Public Property Entities As Integer
        Public Property OriginalVisible As Boolean
        Public Property Visible As Boolean
            Get
                Return EyeshotLayer.Visible
            End Get
            Set(value As Boolean)
                EyeshotLayer.Visible = value
                OnPropertyChanged("Visible")
            End Set
        End Property

        Public Sub Reset()
            Visible = OriginalVisible
        End Sub

    End Class
#End Region

#Region "Properties"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Counts plots outside the area and widens offPisteArea to include them; for example, a first
    ''' plot at (5,8) sets all four bounds, and a later one at (2,10) moves minX to 2 and maxY to
    ''' 10.
    ''' </summary>
    Private Sub NoteOffPiste(plot As Tree.TreePlot)
        offPisteCount += 1
        If Double.IsNaN(offPisteArea.minX) OrElse offPisteArea.minX > plot.X Then offPisteArea.minX = plot.X
        If Double.IsNaN(offPisteArea.minY) OrElse offPisteArea.minY > plot.Y Then offPisteArea.minY = plot.Y
        If Double.IsNaN(offPisteArea.maxX) OrElse offPisteArea.maxX < plot.X Then offPisteArea.maxX = plot.X
        If Double.IsNaN(offPisteArea.maxY) OrElse offPisteArea.maxY < plot.Y Then offPisteArea.maxY = plot.Y
    End Sub

    ''' <summary>
    ''' Checks are in priority order, so a tree that is both a point and a POI goes to Layer_Point;
    ''' other trees take their scheme layer.
    ''' </summary>
    Private Function CategoryLayer(tree As Tree, layer As LayerTranslator) As String
        If tree.IsPoint Then
            Return Layer_Point
        ElseIf tree.IsRestrictedRootingBarrier Then
            Return Layer_Restricted_Rooting
        ElseIf tree.IsPoI Then
            Return Layer_POI
        End If
        Return layer.SchemeLayer(tree, False)
    End Function

    ''' <summary>
    ''' Draws the tree subtype's lines and circles scaled by ScaleAdjustment and moved to the
    ''' primary location; for example, a point X of 1 with scale 2 at LocationX 100 lands at 102
    ''' before AddEntity applies the origin offset. Shapes are skipped when the primary location is
    ''' missing or has no XY.
    ''' </summary>
    Private Sub PlotShape(tree As Tree, treeNo As Double, layer As String)
        Dim sa As Double = ScaleAdjustment()
        If tree.Locations.Count = 0 Then Exit Sub ' We can lack a primary location if the tree site is outside the known area

        For Each line As LocationLine In tree.TreeSubType.Lines
            If tree.PrimaryLocation IsNot Nothing AndAlso tree.PrimaryLocation.IsXYSet Then
                Dim l As New Line(line.Point3d1.X * sa + tree.PrimaryLocation.LocationX.Value, line.Point3d1.Y * sa + tree.PrimaryLocation.LocationY.Value, line.Point3d2.X * sa + tree.PrimaryLocation.LocationX.Value, line.Point3d2.Y * sa + tree.PrimaryLocation.LocationY.Value)
                l.LineWeight = 3
                AddEntity(tree, treeNo, l, layer)
            End If
        Next
        For Each circle As LocationCircle In tree.TreeSubType.Circles
            If tree.PrimaryLocation IsNot Nothing AndAlso tree.PrimaryLocation.IsXYSet Then
                Dim circle2 As New Circle(circle.Point3d1.X * sa + tree.PrimaryLocation.LocationX.Value, circle.Point3d1.Y * sa + tree.PrimaryLocation.LocationY.Value, 0, circle.Radius * sa)
                circle2.LineWeight = 3
                AddEntity(tree, treeNo, circle2, layer)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each boundary overload builds a Hatch and hands it to the Hatch overload; a failure in the
    ''' Hatch constructor is logged and Nothing is returned.
    ''' </summary>
    Private Function AddHatching(circle As Circle, plane As Plane, tree As Tree, plot As Tree.TreePlot, hatchName As String, hatchLayer As String) As Hatch
        Try
            Return AddHatching(New Hatch(hatchName, circle, plane), tree, plot, hatchLayer)
        Catch ex As Exception
            EH.Log(New TreePlotException("Unable to draw canopy hatch for tree " & tree.TreeNoPrefix & tree.TreeNo.ToString, ex))
        End Try
        Return Nothing
    End Function

    Private Function AddHatching(curve As Curve, plane As Plane, tree As Tree, plot As Tree.TreePlot, hatchName As String, hatchLayer As String) As Hatch
        Try
            Return AddHatching(New Hatch(hatchName, curve, plane), tree, plot, hatchLayer)
        Catch ex As Exception
            EH.Log(New TreePlotException("Unable to draw canopy hatch for tree " & tree.TreeNoPrefix & tree.TreeNo.ToString, ex))
        End Try
        Return Nothing
    End Function
    Private Function AddHatching(compositeCurve As CompositeCurve, plane As Plane, tree As Tree, plot As Tree.TreePlot, hatchName As String, hatchLayer As String) As Hatch
        Try
            Return AddHatching(New Hatch(hatchName, compositeCurve, plane), tree, plot, hatchLayer)
        Catch ex As Exception
            EH.Log(New TreePlotException("Unable to draw canopy hatch for tree " & tree.TreeNoPrefix & tree.TreeNo.ToString, ex))
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the pattern angle and scale, multiplying the scale by 1000 for millimetre drawings (0.5
    ''' becomes 500). The hatch is added as pre-offset, so AddEntity does not shift it by
    ''' OriginOffset. The hatch is returned even when adding it failed.
    ''' </summary>
    Private Function AddHatching(hatch As Hatch, tree As Tree, plot As Tree.TreePlot, layer As String) As Hatch
        Try
            hatch.PatternAngle = Settings.CADHatchAngle
            If IsMillimetres Then
                hatch.PatternScale = Settings.CADHatchScaleM * 1000
            Else
                hatch.PatternScale = Settings.CADHatchScaleM
            End If
            Try
                AddEntity(tree, plot.TreeNo, hatch, layer, True)
            Catch ex As devDept.Eyeshot.EyeshotException
                ' Treat the cause as a missing hatch: add the pattern name to a list of known missing hatches and reload all hatches
                If missingHatching Is Nothing Then missingHatching = New List(Of String)
                ' Each missing pattern name is recorded once, however many hatches fail on it.
                If Not missingHatching.Contains(hatch.PatternName) Then missingHatching.Add(hatch.PatternName)
                ' Now lets load hatching
                If Not loadingHatching Then
                    loadingHatching = True
                    ' Reads the hatch pattern file from the application folder in the background;
                    ' it starts only while loadingHatching is false, and its completion is handled
                    ' by DrawingUtility_WorkCompleted.
                    Dim rf As New devDept.Eyeshot.Translators.ReadAutodesk(EH.AppPath & "\aE_HatchPatterns.dwg", Nothing, False, True)
                    esModel.StartWork(rf)
                End If
            End Try
        Catch ex As Exception
            EH.Log(New TreePlotException("Unable to draw canopy hatch for tree " & tree.TreeNoPrefix & tree.TreeNo.ToString, ex))
        End Try
        Return hatch
    End Function

    ''' <summary>
    ''' The text style is created with Verdana on first use, and line spacing is passed as 1.4 times
    ''' the font height, so a height of 10 gives 14.
    ''' </summary>
    Private Sub AddText(tree As Tree, treeNo As Double, layer As String, textPoint As Point3D, text As String, fontHeight As Double, styleName As String)
        Dim en As New MultilineText(textPoint, text, 0, fontHeight, fontHeight * 1.4)
        en.StyleName = styleName
        If Not esModel.TextStyles.Contains(styleName) Then
            esModel.TextStyles.Add(New TextStyle(styleName, "Verdana", System.Drawing.FontStyle.Regular, 1))
        End If
        AddEntity(tree, treeNo, en, layer)
    End Sub

    ''' <summary>
    ''' For entities not tied to a tree; treeNo is 0 and nothing is recorded on a tree.
    ''' </summary>
    Private Sub AddEntity(entity As Entity, layer As String, Optional ByVal isPreOffset As Boolean = False)
        AddEntity(Nothing, 0, entity, layer, isPreOffset)
    End Sub

    ''' <summary>
    ''' An empty layer name drops the entity silently, untranslated. Otherwise the entity is shifted
    ''' by OriginOffset unless already offset, added to the model layer, and recorded on the tree
    ''' with treeNo so RemoveTree can find it.
    ''' </summary>
    Private Sub AddEntity(tree As Tree, treeNo As Double, entity As Entity, layer As String, Optional ByVal isPreOffset As Boolean = False)
        If String.IsNullOrEmpty(layer) Then Exit Sub
        If Not isPreOffset Then entity.Translate(OriginOffset.X, OriginOffset.Y, 0)

        esModel.Entities.Add(entity, layer)
        If tree IsNot Nothing Then tree.Entities.Add(entity, treeNo)

        ' Log all of the entities
        If EH.IsAccordPC Then IO.File.AppendAllText("P:\Logs\aE_" & Today.ToString("yyyyMMdd") & "_Drawing.log", treeNo.ToString & vbTab & TypeName(entity) & vbTab & """" & layer & """" & vbNewLine)

    End Sub

    ''' <summary>
    ''' Casting to ObservableCollection selects the overload that also clears treeLoadTime.
    ''' </summary>
    Private Sub RemoveTrees()
        If Trees Is Nothing Then Exit Sub
        RemoveTrees(CType(Trees, ObjectModel.ObservableCollection(Of Tree)))
    End Sub

    ''' <summary>
    ''' Unlike the ObservableCollection overload, this one leaves treeLoadTime unchanged.
    ''' </summary>
    Private Sub RemoveTrees(trees As IList)
        If trees Is Nothing Then Exit Sub
        For Each tree As Tree In trees
            RemoveTree(tree)
        Next
    End Sub

    Private Sub RemoveTrees(trees As ObjectModel.ObservableCollection(Of Tree))
        If trees Is Nothing Then Exit Sub
        For Each tree As Tree In trees
            RemoveTree(tree)
        Next
        treeLoadTime = Nothing
    End Sub

    ''' <summary>
    ''' Unhooks RePlot so the tree no longer triggers TreeChanged. Each recorded entity has
    ''' GroupIndex set to -1, is removed from the model and disposed, and then both entity lists on
    ''' the tree are cleared.
    ''' </summary>
    Private Sub RemoveTree(tree As Tree)
        If tree Is Nothing Then Exit Sub
        RemoveHandler tree.RePlot, AddressOf TreeChanged
        For Each elm As Tree.EyeShotEntity In tree.Entities
            elm.Entity.GroupIndex = -1
            esModel.Entities.Remove(elm.Entity)
            Me.Dispose(elm.Entity)
        Next
        tree.Entities.Clear()
        tree.ReferenceEntities.Clear()
    End Sub

    ''' <summary>
    ''' Writes to debug output only.
    ''' </summary>
    Private Sub TestFeedback(message As String)
        Debug.Print(message)
    End Sub

#End Region

    Private Sub DrawingUtility_WorkCompleted(sender As Object, e As EventArgs) Handles esModel.WorkCompleted
        Try
            ' Any background work that completes on the model triggers a reload. Errors are logged
            ' rather than rethrown from the event handler. A finished read of a new map file puts
            ' its entities into the model, marks it loaded, sets the area bounds and completes the
            ' load through DrawingLoaded.
            If mapFileLoaded <> MapFileName Then
                If TypeOf sender Is Translators.ReadAutodesk Then DirectCast(sender, Translators.ReadAutodesk).AddToScene(esModel)
                mapFileLoaded = MapFileName
                Dim loadedArea = GetArea(esModel.Entities)
                SetAreaBounds(loadedArea)
                DrawingLoaded(False, loadedArea)
                Return
            End If
            ' Reached once mapFileLoaded already matches MapFileName, as when the hatch pattern
            ' read started in AddHatching finishes, so the drawing is rebuilt.
            LoadDrawing()
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Calls Invalidate before every model regeneration.
    ''' </summary>
    Private Sub esModel_BeforeRegen(sender As Object, e As RegenEventArgs) Handles esModel.BeforeRegen
        Invalidate()
    End Sub

    Partial Private Class DrawingUtility
        ''' <summary>
        ''' Links the utility to its host drawing and the plane it draws on.
        ''' </summary>
        Public Property aE As aEDrawing
        Public Property drawingPlane As Plane
    End Class

End Class

' Draws a tree survey into the Eyeshot model as circles, curves, hatches, text and leaders, and
' draws a GPS position marker. PlotTrees(Optional) is the entry point: it checks the loaded state,
' skips work when Trees has not been reloaded, then hands the collection to the PlotTrees
' overload, which calls PlotTree for each tree, reports plots outside the plan bounds, regenerates
' curved entities and invalidates the view. PlotTree clears a tree's previous entities before
' adding new ones, so replotting one tree never duplicates its geometry. The #Const DEBUG here
' makes the Debug.Print call in DebugPrint compile for this file.
#Const DEBUG = True

Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports mivoNor
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Partial Public Class aEDrawing

    ''' <summary>
    ''' Shows each attribute flagged Display on its own layer and hides the rest, then forces a full
    ''' replot so canopy, trunk and marker entities are re-added to the attribute layers that are
    ''' now shown.
    ''' </summary>
    Public Sub ApplyAttributeDisplay()
        'Add/Remove layers to show or hide fields
        For Each displayAttribute In ArbStaticData.Attributes
            If displayAttribute.Display Then
                ' A missing layer name is built from the description, e.g. "Tree Height" becomes
                ' "TREE_HEIGHT", and is stored back on the attribute so later calls reuse it.
                If String.IsNullOrEmpty(displayAttribute.LayerName) Then displayAttribute.LayerName = displayAttribute.Description.Replace(" ", "_").ToUpper
                DisplayCustomLayer(displayAttribute.LayerName, True)
            Else
                ' An attribute that never got a layer name has no layer to hide, so it is skipped.
                If Not String.IsNullOrEmpty(displayAttribute.LayerName) Then DisplayCustomLayer(displayAttribute.LayerName, False)
            End If
        Next
        'Invalidate is inferred in _Plottrees
        PlotTrees(True)
    End Sub

    ''' <summary>
    ''' ByRef lets this clear the caller's own field after disposal, so later IsNothing checks on
    ''' that field see the entity as gone; a Nothing entity is left alone.
    ''' </summary>
    Private Sub Dispose(Of T As Entity)(ByRef entity As T)
        If entity Is Nothing Then Exit Sub
        entity.Dispose()
        entity = Nothing
    End Sub

    ''' <summary>
    ''' Returns True only after the position circle has been rebuilt. It returns False with no
    ''' drawing loaded, no GPS fix, a fix at (0,0), tracking turned off, or a point outside the plan
    ''' area.
    ''' </summary>
    Friend Function PlotHereIAm() As Boolean
        If Not isDrawingLoaded Then Return False
        If IsNothing(GPSLocation) Then Return False
        If GPSLocation.X = 0 And GPSLocation.Y = 0 Then Return False
        'If we are not going to plot hereiam, we still need to notify the screen of the gps coords
        Dim method = ViewModel.GetType.GetMethod("HereIAmUpdate")
        method.Invoke(ViewModel, Nothing)
        ' With tracking off, any circle left from an earlier call is removed and the view redrawn,
        ' so the marker disappears at once.
        If Not Settings.UseGPSToTrack Then
            If Not IsNothing(circleHIA) Then
                esModel.Entities.Remove(circleHIA)
                Dispose(circleHIA)
                Invalidate()
            End If
            Return False
        End If
        ' The old circle is taken out before the bounds checks, so a fix that falls outside the
        ' area leaves no stale marker behind.
        If Not IsNothing(circleHIA) Then
            esModel.Entities.Remove(circleHIA)
            Dispose(circleHIA)
        End If
        'Ok.  Let's see if we've got a coordinate and if so, where is it?
        Try
            ' The fix is in metres, so a millimetre plan takes it scaled.
            Dim gpsPoint = New Point3D(GPSLocation.X * ScaleAdjustment, GPSLocation.Y * ScaleAdjustment)
            ' Bounds apply only when the plan has an area; with no area, any scaled point is
            ' accepted.
            If gpsPoint.X > MaximumX And hasArea Then Return False
            If gpsPoint.Y > MaximumY And hasArea Then Return False
            If gpsPoint.X < MinimumX And hasArea Then Return False
            If gpsPoint.Y < MinimumY And hasArea Then Return False
            'Ok.  This point should be fine to display
            Dim xAxis = Vector3D.AxisX
            ' Z cross X gives Y, so this plane is the XY plane moved to the GPS point.
            Dim yAxis = Vector3D.Cross(Vector3D.AxisZ, xAxis) 'x.Cross(y) = z that's all we need to know
            Dim drawingPlane = New Plane(gpsPoint, xAxis, yAxis)
            If Not IsNothing(circleHIA) Then
                esModel.Entities.Remove(circleHIA)
                Dispose(circleHIA)
            End If
            ' A 3 metre radius, scaled with the fix, e.g. 3000 in a millimetre plan.
            Dim radius As Double = 3 * ScaleAdjustment
            circleHIA = New Circle(drawingPlane, drawingPlane.Origin, radius)

            ' While tracking, the view follows the position too.
            Dim drawCircle As New Action(Sub()
                                             esModel.Entities.Add(circleHIA, System.Drawing.Color.Blue)
                                             ' The view is centred on the point minus
                                             ' OriginOffset, the same shift this class applies to
                                             ' plan coordinates.
                                             CentreHereIAm(gpsPoint.X - OriginOffset.X, gpsPoint.Y - OriginOffset.Y)
                                         End Sub)
            ' Dispatcher.Invoke runs the add and the centring on the application's UI thread and
            ' waits for them to finish.
            System.Windows.Application.Current.Dispatcher.Invoke(drawCircle)
        Catch ex As Exception
            ' Errors are only logged here, so the method still invalidates, stamps lastPlotHereIAm
            ' and returns True.
            EH.Log(ex)
        End Try
        Invalidate()
        lastPlotHereIAm = Now
        Return True
    End Function

    ''' <summary>
    ''' Queues a task named "ApplySettings" whose callback runs work on the UI dispatcher; the
    ''' callback ignores the exception argument it receives.
    ''' </summary>
    Private Sub DispatcherDoWork(work As Action)
        TimedBackgroundWorker.RunTaskAsync("ApplySettings", Nothing, Sub(ex) Application.Current.Dispatcher.Invoke(work), 10)
    End Sub

    ''' <summary>
    ''' Layers are initialised before the viewport check, so they exist even when this call stops
    ''' without plotting.
    ''' </summary>
    Friend Sub PlotTrees(Optional forcePlot As Boolean = False)
        If Trees Is Nothing Then Exit Sub
        If Not layersInitialised Then InitialiseLayers()
        If Not isViewportLoaded Then Exit Sub 'Drawings placeTree function called

        ' Trees is replotted only when its CollectionLoaded stamp has changed since the last plot,
        ' or when forcePlot is True, as ApplyAttributeDisplay passes.
        If treeLoadTime = Trees.CollectionLoaded And Not forcePlot Then Exit Sub
        ' The stamp is stored before plotting, so if PlotTree throws, the same collection is not
        ' tried again until it reloads or a forced call comes.
        treeLoadTime = Trees.CollectionLoaded
        PlotTrees(Trees)
        Testing.Test("arbEvolveViewportLayout_PlotTrees")
        Try
            ' Sums the entities of every tree for the legend; any error here is swallowed, so
            ' counting never disturbs the plot that has already been drawn.
            Dim entityCountTotal As Integer = 0
            For Each tree In Trees
                'Pull out the total number of entities for the legend to display (used by benchmarking)
                entityCountTotal += tree.Entities.Count
            Next
            EntityCountaE = entityCountTotal
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Plots any subset of trees. When MapFileName is empty, the viewport and drawing checks are
    ''' skipped and the trees are still drawn.
    ''' </summary>
    Private Sub PlotTrees(treesToPlot As IEnumerable(Of Tree))
        Dim sw As New Stopwatch
        sw.Start()
        If Not layersInitialised Then InitialiseLayers()
        ' Without a plan, trees are drawn only for an export (SaveToFileName).
        If MapFileName <> "" AndAlso Not isViewportLoaded Then Exit Sub 'Drawings placeTree function called
        If MapFileName <> "" AndAlso Not isDrawingLoaded Then Exit Sub
        'Functions called from within Plottree need to talk about Tree.PlotSize rather than tree.Groupadjust or tree.GroupAdjust as Plottree juggles the stem plot and sets groupadjust to tree radius in each entity
        Dim zoomFactor As Double
        zoomFactor = ScaleAdjustment
        ' Off-plan tallies are reset for each call, so the warning counts only the trees passed
        ' in.
        offPisteCount = 0
        offPisteArea = New DrawingArea
        For Each tree In treesToPlot
            PlotTree(tree)
        Next

        ' The warning is shown only when at least one off-plan bound is a number rather than NaN.
        If Not Double.IsNaN(offPisteArea.minX) Or Not Double.IsNaN(offPisteArea.minY) Or Not Double.IsNaN(offPisteArea.maxX) Or Not Double.IsNaN(offPisteArea.maxY) Then
            Dim sb As New StringBuilder
            ' Each bound that is set adds a line ending in a comma, e.g. with maxY and minX set:
            ' "... to the north," then "... to the west,".
            sb.Append(offPisteCount & " trees were beyond the area of the site plan and have not been drawn." & vbCrLf & "Trees were located in an area")
            If Not Double.IsNaN(offPisteArea.maxY) Then
                sb.Append(vbCrLf & offPisteArea.maxY.ToString & " to the north,")
            End If
            If Not Double.IsNaN(offPisteArea.maxX) Then
                sb.Append(vbCrLf & offPisteArea.maxX.ToString & " to the east,")
            End If
            If Not Double.IsNaN(offPisteArea.minY) Then
                sb.Append(vbCrLf & offPisteArea.minY.ToString & " to the south,")
            End If
            If Not Double.IsNaN(offPisteArea.minX) Then
                sb.Append(vbCrLf & offPisteArea.minX.ToString & " to the west,")
            End If
            ' TrimEnd strips the trailing comma from the last direction. MsgBox blocks until the
            ' user closes it.
            MsgBox(sb.ToString.TrimEnd(","c), MsgBoxStyle.Exclamation)
        End If
        Try
            ' Errors from regenerating curved entities are swallowed so the view is still
            ' invalidated.
            RegenAllCurved(esModel.Entities)
        Catch ex As Exception
        End Try
        Try
            Invalidate()
        Catch ex As Exception
            EH.Log(ex, EH.eErrorLogging.Display)
        End Try

        ' The waiting flag is cleared and SaveAfterLoading runs after every plot pass, even one
        ' that drew nothing.
        treesWaitingForLoading = False
        SaveAfterLoading()
        sw.Stop()
        EH.DebugLog($"Plot trees {sw.ElapsedMilliseconds}")
    End Sub

    ''' <summary>
    ''' Writes a time-stamped line to the debug output and logs the same text against the tree
    ''' number.
    ''' </summary>
    Private Sub DebugPrint(treeNo As Double, text As String)
        Debug.Print(Now.ToString("HH:mm:ss") & " " & text)
        Tree.LogTime(treeNo, text)
    End Sub

    ''' <summary>
    ''' Only BS5837 and THREATS are ever returned by SurveyScheme.
    ''' </summary>
    Private Enum Schemes
        BS5837
        THREATS
        HiA
    End Enum

    ''' <summary>
    ''' Throws an ApplicationException that carries the tree label when any part of a plot fails.
    ''' TreePlotException messages are kept in the wrapper's text.
    ''' </summary>
    Private Sub PlotTree(tree As Tree)
        'Plot trees entry point
        Try
            If IsNothing(tree) Then Exit Sub
            ' Removing the tree's previous entities first means a tree that is now deleted or
            ' filtered out is left undrawn rather than showing stale geometry.
            RemoveTree(tree)
            Dim npc As ComponentModel.INotifyPropertyChanged = tree
            If npc IsNot Nothing Then
                ' Removing the handler before adding it keeps exactly one RePlot subscription,
                ' however often the tree is replotted.
                RemoveHandler tree.RePlot, AddressOf TreeChanged
                AddHandler tree.RePlot, AddressOf TreeChanged
            End If

            If Not Settings.MapDisplayDeleted And tree.IsDeleted Then Exit Sub
            If Settings.MapDisplayFilteredOnly And tree.IsFilteredOut Then Exit Sub

            Dim drawingPlane = Plane.XY
            Dim xAxis = Vector3D.AxisX
            Dim yAxis = Vector3D.Cross(Vector3D.AxisZ, xAxis) 'x.Cross(y) = z that's all we need to know

            'ScaleAdjustment = 1000 Mm and 1 
            Dim layer As String
            For Each plot In tree.Plots
                ' A plot at (0,0) has no location and is skipped.
                If plot.X = 0 And plot.Y = 0 Then
                    Continue For
                End If
                ' Bounds apply only with a loaded drawing that has an area. A plot outside the
                ' bounds is noted once, because the first failing check moves straight to the next
                ' plot.
                If isDrawingLoaded AndAlso hasArea AndAlso plot.X < MinimumX Then
                    NoteOffPiste(plot)
                    Continue For
                End If
                If isDrawingLoaded AndAlso hasArea AndAlso plot.Y < MinimumY Then
                    NoteOffPiste(plot)
                    Continue For
                End If
                If isDrawingLoaded AndAlso hasArea AndAlso plot.X > MaximumX Then
                    NoteOffPiste(plot)
                    Continue For
                End If
                If isDrawingLoaded AndAlso hasArea AndAlso plot.Y > MaximumY Then
                    NoteOffPiste(plot)
                    Continue For
                End If
                Dim xy = New Point3D(plot.X, plot.Y)
                Dim drawingPlane2 = New Plane(xy, xAxis, yAxis)
                ' TestTree keeps the first tree that reaches drawing and is never replaced
                ' afterwards.
                If Testing.TestTree Is Nothing Then
                    Testing.TestTree = tree
                End If

                'Plot schema for RPA integer (radius)
                Dim r As Double = plot.RPARadius
                ' E.g. an RPA radius of 6 becomes 6000 when ScaleAdjustment is 1000.
                r *= ScaleAdjustment

                Dim circle As Circle

                'RPA
                Try
                    ' Groups drawn as polylines get their RPA from the group outline further on,
                    ' and dead trees get no circle when the RPA output setting is "None"; both
                    ' branches are empty on purpose.
                    If Settings.CADDrawGroupAsPolyline AndAlso (tree.IsWoodlandOrHedge Or tree.IsNonTree) Then

                    ElseIf Settings.CADDeadTreeRPAOutput = "None" AndAlso tree.IsDead Then

                    Else
                        ' Only real trees with a positive radius get a circle. A deleted tree goes
                        ' to the deleted layer, and an empty scheme layer means no circle at all.
                        If Not tree.IsNonTree AndAlso r > 0 Then
                            layer = Layer_RPA.SchemeLayer(tree, True)
                            If tree.IsDeleted Then layer = Layer_Deleted
                            If Not String.IsNullOrEmpty(layer) Then
                                circle = New Circle(drawingPlane2, drawingPlane2.Origin, r)
                                AddEntity(tree, plot.TreeNo, circle, layer, False)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Raise a known error
                    Throw New TreePlotException("Could not plot RPA", ex)
                End Try

                'Shadow
                Try
                    ' Shadows are drawn only for BS5837 surveys; the empty branch skips every
                    ' other survey type.
                    If Not Survey.CurrentSurvey.IsBS5837 Then

                    Else
                        If Settings.CADDrawGroupAsPolyline AndAlso (tree.IsWoodlandOrHedge Or tree.IsNonTree) Then

                        ElseIf Settings.CADDeadTreeShadowOutput = "None" AndAlso tree.IsDead Then

                        Else
                            If tree.Height > 0 Then
                                ' sqrt(h²/2) is h/√2, so for height 10 the offset is about 7.071
                                ' and the start point (x−7.071, y+7.071) lies on the radius-10
                                ' circle at 135°.
                                Dim shadowOffset As Double = (Math.Pow(Math.Pow(tree.Height, 2) / 2, 1 / 2))
                                shadowOffset *= ScaleAdjustment

                                Dim ShadowTrunkRadius As Double = tree.Height
                                ShadowTrunkRadius *= ScaleAdjustment

                                Dim shadowArcStart = New Point3D(xy.X - shadowOffset, xy.Y + shadowOffset)
                                Dim shadowArcEnd = New Point3D(xy.X + ShadowTrunkRadius, xy.Y)

                                ' The arc runs counter-clockwise from 0 to 2.35619 radians (135°),
                                ' the same two points the lines reach, so the two radii and the
                                ' arc close a sector from east round to north-west.
                                Dim shadowArc As New Arc(xy, ShadowTrunkRadius, 0, 2.35619)
                                Dim shadowLine1 As New Line(xy, shadowArcStart)
                                Dim shadowLine2 As New Line(xy, shadowArcEnd)
                                Dim shadow As New CompositeCurve(New ICurve() {shadowLine1, shadowLine2, shadowArc})
                                'Shadow can be a pure curve.   No need to offset.
                                layer = Layer_Shadow.SchemeLayer(tree, False)
                                If tree.IsDeleted Then layer = Layer_Deleted

                                AddEntity(tree, plot.TreeNo, shadow, layer, False)

                            End If
                        End If
                    End If
                Catch ex As Exception
                    'Raise a known error
                    Throw New TreePlotException("Could not plot RPA", ex)
                End Try

                ' Carries the model, plane, tree and plot, so the canopy, trunk and text helpers
                ' below draw at this plot's location.
                Dim drawingUtility As New DrawingUtility With {
                        .aE = Me,
                        .drawingPlane = drawingPlane2,
                        .tree = tree,
                        .plot = plot
                        }

                'Canopy
                layer = Layer_Canopy.SchemeLayer(tree, True)
                If tree.IsDeleted Then layer = Layer_Deleted
                'Ok.  Now we are drawing the group if GroupPart 2
                If Settings.CADDrawGroupAsPolyline AndAlso (tree.IsWoodlandOrHedge Or tree.IsNonTree) Then
                    Dim locations = plot.Locations
                    If tree.IsWoodlandOrHedge Then
                        layer = Layer_Canopy.SchemeLayer(tree, True)
                    Else
                        If tree.IsPoint Then
                            layer = Layer_Point
                        ElseIf tree.IsRestrictedRootingBarrier Then
                            layer = Layer_Restricted_Rooting
                        Else
                            layer = Layer_POI
                        End If
                    End If

                    'Polyline for array of coordinates
                    If locations.Count > 1 Then
                        ' Two open points, or up to three closed points, are drawn as one straight
                        ' line from the first location to the second.
                        If (locations.Count <= 3 AndAlso tree.IsLocationPointsClosed) Or (locations.Count <= 2 AndAlso Not tree.IsLocationPointsClosed) Then
                            Dim line As New Line(drawingPlane2, locations(0).Point3d(drawingPlane2), locations(1).Point3d(drawingPlane2))
                            AddEntity(tree, plot.TreeNo, line, layer, False)
                        Else
                            ' The outline curve comes back from DrawCanopyAndHatch, and only that
                            ' return value is used here, to place the group RPA offset on this
                            ' layer.
                            layer = Layer_Canopy.SchemeLayer(tree, False)
                            Dim canopyRadius As Double

                            If tree.IsHedge AndAlso Settings.CADHedgeAsWaves Then
                                'CADHedgeAsWaves is unhelpful if the wavelength (SHA) is widely variable within a hedge
                                canopyRadius = -1 * ScaleAdjustment
                                Dim canopyAsWaves As CompositeCurve = drawingUtility.DrawCanopyAndHatch(locations, True, True)
                                If Not canopyAsWaves Is Nothing AndAlso canopyRadius <> 0 AndAlso Settings.ShowGroupRPA Then
                                    ' The offset is taken from a clone of the returned curve.
                                    Dim rpa = DirectCast(canopyAsWaves.Clone, CompositeCurve)
                                    AddEntity(tree, plot.TreeNo, rpa.Offset(canopyRadius, False), layer, True)
                                End If
                            ElseIf tree.IsNonTree Then
                                drawingUtility.DrawCanopyAndHatch(locations, False, False)
                            Else
                                ' With no GroupRPADistance, canopyRadius stays 0 and no RPA offset
                                ' is added; a distance of 5 becomes 5000 in millimetres.
                                If tree.GroupRPADistance IsNot Nothing Then canopyRadius = tree.GroupRPADistance.Value * ScaleAdjustment

                                Dim canopyAsCurve As Curve = drawingUtility.DrawCanopyAndHatch(locations, True, False)
                                If Not canopyAsCurve Is Nothing AndAlso canopyRadius <> 0 AndAlso Settings.ShowGroupRPA Then
                                    'Normally small distances and not 3d.   False is default for third mandatory argument
                                    AddEntity(tree, plot.TreeNo, DirectCast(canopyAsCurve.Clone, Curve).Offset(canopyRadius, Vector3D.AxisZ), layer, True)
                                End If

                            End If
                        End If
                    End If

                    ' Adds a small red circle and region at each location, shown only while the
                    ' tree is selected. ReferenceEntities maps each marker back to its
                    ' LocationPoint, so a picked marker identifies the vertex.
                    If Not ShowRealColours Then
                        'We drop some small points to allow us to find the polyline with the limited scope of selection within Eyeshot
                        For Each location As LocationPoint In locations
                            Dim radius As Double = 0.5 'In MM
                            ' E.g. 0.5 becomes 500 in a millimetre plan.
                            radius *= ScaleAdjustment
                            Dim smallCircle = New Circle(drawingPlane2, location.Point3d(Nothing), radius)
                            smallCircle.ColorMethod = colorMethodType.byEntity
                            smallCircle.Color = System.Drawing.Color.Red
                            smallCircle.Visible = tree.IsSelected
                            ' The marker at the plot's SelectedLocation is drawn ten times
                            ' heavier, and its line weight is made per entity so that weight is
                            ' used.
                            If location.Point3d(Nothing).X = plot.SelectedLocation.X AndAlso location.Point3d(Nothing).Y = plot.SelectedLocation.Y Then
                                With smallCircle
                                    .LineWeight = (.LineWeight) * 10
                                End With
                                smallCircle.LineWeightMethod = colorMethodType.byEntity
                            End If
                            AddEntity(tree, plot.TreeNo, smallCircle, Layer_Selected, False)
                            tree.ReferenceEntities.Add(smallCircle, location)
                            Dim smallRegion = New Region(smallCircle, drawingPlane)

                            smallRegion.ColorMethod = colorMethodType.byEntity
                            smallRegion.Color = System.Drawing.Color.Red
                            smallRegion.Visible = tree.IsSelected
                            AddEntity(tree, plot.TreeNo, smallRegion, Layer_Selected, True)
                            tree.ReferenceEntities.Add(smallRegion, location)
                        Next
                    End If
                Else
                    ' Only trees with at least two canopy points get an outline. The points are
                    ' offsets from the plot, e.g. plot (2000,3000) and offset (1.5,−0.5) give
                    ' (3500,2500) in millimetres.
                    If Settings.CADDeadTreeCanopyOutput = "None" AndAlso tree.IsDead Then

                    ElseIf tree.IsTree Then
                        If tree.Canopy.Count > 1 Then
                            Dim apoints As List(Of Point3D) = New List(Of Point3D)
                            'The canopy needs to be multiplied by 1000 if mm
                            For Each pt In tree.Canopy
                                If IsMillimetres Then
                                    apoints.Add(New Point3D(plot.X + pt.X * 1000, plot.Y + pt.Y * 1000))
                                Else
                                    apoints.Add(New Point3D(plot.X + pt.X, plot.Y + pt.Y))
                                End If
                            Next
                            Dim canopyArea As Curve = drawingUtility.DrawCanopyAndHatch(apoints)
                            If Not canopyArea Is Nothing Then
                                ' The same canopy curve is added once for each displayed
                                ' attribute, on that attribute's layer, so a tree with no
                                ' displayed attributes gets no canopy here.
                                For Each treeAttribute In tree.TreeAttributes
                                    If treeAttribute.Attribute.Display Then AddEntity(tree, plot.TreeNo, canopyArea, treeAttribute.Attribute.LayerName, True)
                                Next
                            End If
                        End If
                    End If
                End If

                Try
                    ' Non-tree objects with lines are drawn by PlotShape on a layer per subtype,
                    ' e.g. a subtype described as "Wall" gives "arbEvolve Wall".
                    If tree.IsNonTree AndAlso tree.HasLines Then
                        'Objects with lines drawn in CAD only
                        layer = AddLayer($"arbEvolve {tree.TreeSubType.TreeSubTypeDescription}")
                        PlotShape(tree, plot.TreeNo, layer)
                    Else
                        'Trunk
                        If Settings.CADDrawGroupAsPolyline AndAlso (tree.IsWoodlandOrHedge Or tree.IsNonTree) Then

                        Else
                            Dim trunkRadius As Double = plot.TrunkRadius
                            ' A zero trunk radius falls back to 50 before the trunk circle and
                            ' hatch are built.
                            If trunkRadius = 0 Then trunkRadius = 50

                            circle = drawingUtility.DrawTrunkAndHatch(trunkRadius)
                            ' Like the canopy, the trunk circle and its hatch are added once for
                            ' each displayed attribute layer.
                            For Each treeAttribute In tree.TreeAttributes
                                If treeAttribute.Attribute.Display Then
                                    AddEntity(tree, plot.TreeNo, circle, treeAttribute.Attribute.LayerName, True)
                                    If Not drawingUtility.TrunkHatch Is Nothing Then AddEntity(tree, plot.TreeNo, drawingUtility.TrunkHatch, treeAttribute.Attribute.LayerName, True)
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    'Raise a known error
                    Throw New TreePlotException("Could not plot Trunk", ex)
                End Try

                'Attributes circle
                Try
                    For Each treeAttribute In tree.TreeAttributes
                        If treeAttribute.Attribute.Display Then
                            Dim circleRadius As Integer = 1
                            ' The marker radius is 1, or 1000 in millimetre plans.
                            If IsMillimetres Then circleRadius *= 1000
                            circle = New Circle(drawingPlane2, drawingPlane2.Origin, circleRadius)
                            AddEntity(tree, plot.TreeNo, circle, treeAttribute.Attribute.LayerName, False)
                        End If
                    Next
                Catch ex As Exception
                    'Raise a known error
                    Throw New TreePlotException("Could not plot attribute circle", ex)
                End Try

                'Labels
                Try
                    Dim trunkRadius = plot.TrunkRadius

                    ' X is the plot position plus the setting offset (×1000 in millimetres) plus
                    ' the trunk radius (÷1000 in metres). E.g. with offset 1 and radius 300: x+1.3
                    ' in metres, x+1300 in millimetres.
                    Dim textX As Double = xy.X + Settings.CADTextOffsetX * CInt(IIf(IsMillimetres, 1000, 1)) + plot.TrunkRadius / CInt(IIf(IsMillimetres, 1, 1000))
                    Dim textY As Double = xy.Y + Settings.CADTextOffsetY * CInt(IIf(IsMillimetres, 1000, 1))

                    ' Any non-zero manual offset is added unscaled and marks the label as moved,
                    ' which leader option 1 depends on.
                    Dim manualTextOffset = tree.Locations.TextOffset(plot.TreeNo)
                    Dim manualOffset = False
                    If manualTextOffset.X <> 0 Or manualTextOffset.Y <> 0 Then
                        textX += manualTextOffset.X
                        textY += manualTextOffset.Y
                        manualOffset = True
                    End If
                    Dim fontSizeZoom = Settings.CADFontHeight * ScaleAdjustment
                    Dim speciesFontSizeZoom = Settings.CADFontHeightSpecies * ScaleAdjustment
                    Dim textWidth As Double = 0.3
                    If IsMillimetres Then textWidth *= 1000

                    Dim labelTreeNo = plot.LabelTreeNo
                    If Not String.IsNullOrEmpty(labelTreeNo) Then
                        Dim TextPoint As New Point3D(textX, textY)
                        Dim treeNoText = labelTreeNo
                        ' When combined, the category is appended with no separator and the
                        ' separate category label below is not drawn.
                        If Settings.CADCombineTreeNoAndCategory Then treeNoText &= tree.LabelCategory
                        drawingUtility.DrawText(TextPoint, treeNoText, fontSizeZoom, Layer_TreeNo)
                    End If
                    Dim labelCategory = tree.LabelCategory
                    If Not String.IsNullOrEmpty(labelCategory) AndAlso Not Settings.CADCombineTreeNoAndCategory Then
                        ' The category starts after the tree number, at its length × font size ×
                        ' 0.8, e.g. "T12" at size 2.5 gives 6.
                        Dim TextPoint As New Point3D(textX + (plot.LabelTreeNo.Length * fontSizeZoom * 0.8), textY)
                        drawingUtility.DrawText(TextPoint, labelCategory, fontSizeZoom, Layer_Category)
                    End If

                    Dim labelSpecied = plot.LabelSpecies
                    If Not String.IsNullOrEmpty(labelSpecied) Then
                        ' Species text sits 1.2 tree-number font heights below the label line.
                        Dim textPoint As New Point3D(textX, textY - (fontSizeZoom * 1.2))
                        'MM requires Leaders because no room under text
                        drawingUtility.DrawText(textPoint, labelSpecied, speciesFontSizeZoom, Layer_Species)
                    End If

                    ' And binds tighter than Or, so leader option 1 draws a leader only for
                    ' manually moved text and option 2 always draws one. The leader runs from the
                    ' plot point to the text point.
                    If Not tree.IsNonTree And (Settings.CADShowLeaderOnTrees = 1 And manualOffset Or Settings.CADShowLeaderOnTrees = 2) Then 'Use a leader if text moved and option selected or always use a leader
                        'Leader line for plot.TreeNo if active entry for text
                        Dim textPoint As New Point3D(textX, textY)
                        Dim leadLine As New Leader(drawingPlane2, New Point3D() {xy, textPoint})
                        layer = Layer_Leader.SchemeLayer(tree, True)
                        AddEntity(tree, plot.TreeNo, leadLine, layer, False)
                        'Validate the dictionary value before trying to add/key
                        If tree.TextLeaders.ContainsKey(plot.TreeNo) Then
                            tree.TextLeaders(plot.TreeNo) = leadLine
                        Else
                            tree.TextLeaders.Add(plot.TreeNo, leadLine)
                        End If

                    ElseIf tree.IsNonTree And (Settings.CADShowLeaderOnObjects = 1 And manualOffset Or Settings.CADShowLeaderOnObjects = 2) Then 'Use a leader if text moved and option selected or always use a leader
                        'Leader line for plot.TreeNo if active entry for text
                        Dim textPoint As New Point3D(textX, textY)
                        Dim leadLine As New Leader(drawingPlane2, New Point3D() {xy, textPoint})
                        ' Object leaders always use the CatU leader layer unless the object is
                        ' deleted.
                        layer = Layer_Leader.Layer_CatU
                        If tree.IsDeleted Then layer = Layer_Deleted
                        AddEntity(tree, plot.TreeNo, leadLine, layer, False)
                        'Validate the dictionary value before trying to add/key
                        If tree.TextLeaders.ContainsKey(plot.TreeNo) Then
                            tree.TextLeaders(plot.TreeNo) = leadLine
                        Else
                            tree.TextLeaders.Add(plot.TreeNo, leadLine)
                        End If
                    End If
                Catch ex As Exception
                    'Raise a known error
                    Throw New TreePlotException("Could not plot RPA", ex)
                End Try
            Next

            'Added 19 08 20
            If tree.GroupIndex = -1 Then
                tree.GroupIndex = nextGroupIndex
                nextGroupIndex += 1
            End If
            For Each eye In tree.Entities
                eye.Entity.GroupIndex = tree.GroupIndex
            Next

        Catch plotEx As TreePlotException
            'Get details of the particular error and throw it up the ladder
            If tree IsNot Nothing AndAlso tree.LabelTreeNo > "" Then
                Throw New ApplicationException("Could not plot tree " & tree.LabelTreeNo & vbNewLine & plotEx.Message, plotEx)
            Else
                Throw New ApplicationException("Could not plot tree" & vbNewLine & plotEx.Message, plotEx)
            End If
        Catch ex As Exception
            'Throw the original error up the ladder
            If tree IsNot Nothing AndAlso tree.LabelTreeNo > "" Then
                Throw New ApplicationException("Could not plot tree " & tree.LabelTreeNo, ex)
            Else
                Throw New ApplicationException("Could not plot tree", ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any methodology key other than "THREAT" is treated as BS5837.
    ''' </summary>
    Private Function SurveyScheme(tree As Tree) As Schemes
        If tree.Survey.SurveyType.MethodologyKey = "THREAT" Then
            Return Schemes.THREATS
        Else
            Return Schemes.BS5837
        End If
    End Function

End Class

' Handles tree change notifications, mouse input on the Eyeshot model, and zoom-to-feature
' commands for the drawing. A left press finds the entity under the cursor and maps it to its
' owning Tree and tree number. It then starts an offset on that tree, collects the entities to
' drag into movingEntities and records moveFrom. Mouse moves translate those entities by the step
' since the last move and push the same offsets into the tree's location data. Mouse up either
' undoes or saves the move and clears the drag state, so the three handlers rely on the shared
' moving* fields and must run in down, move, up order. OnMouseUp also turns a click into a map
' capture point, optionally snapped to nearby geometry.
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports devDept.Graphics
Imports mivoNor
Imports System.Windows
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports Telerik.Windows.Controls
Imports mivoNor.Tree
Imports mivoNor.DBClasses
Imports System.Windows.Input
Partial Public Class aEDrawing

#Region "Tree Event Handling"
    ''' <summary>
    ''' Dispatches on the kind of change carried by e, treating sender as the Tree that raised it.
    ''' Any exception, including the ValidationExceptions thrown for ZoomToTree, is caught at the
    ''' end and logged rather than passed to the caller.
    ''' </summary>
    Private Sub TreeChanged(ByVal sender As Object, ByVal e As RePlotEventArgs)
        Try
            Dim e1 As Tree = TryCast(sender, Tree)
            Select Case e.Plot
                ' Full replot: rebuilds the tree's entities, regenerates curved ones, redraws the
                ' view and logs how long it took.
                Case RePlotEventArgs.PlotArgs.RePlot
                    Dim sw As Stopwatch = New Stopwatch
                    sw.Start()
                    Dim changedTree As Tree = TryCast(sender, Tree)
                    PlotTree(changedTree)
                    RegenAllCurved(changedTree.Entities)
                    Invalidate()
                    sw.Stop()
                    DebugPrint(changedTree.TreeNo, "Replotting took " & sw.ElapsedMilliseconds.ToString & " ms")
                ' Same as RePlot except that Invalidate is not called, so the view is not redrawn
                ' from here.
                Case RePlotEventArgs.PlotArgs.RePlotOnly
                    Dim sw As Stopwatch = New Stopwatch
                    sw.Start()
                    Dim changedTree As Tree = TryCast(sender, Tree)
                    PlotTree(changedTree)
                    RegenAllCurved(changedTree.Entities)
                    sw.Stop()
                    DebugPrint(changedTree.TreeNo, "Replotting took " & sw.ElapsedMilliseconds.ToString & " ms")
                ' Selection styling: line weight 2 by layer when the tree is selected, 0.5 by
                ' entity when not. Circles and Regions held in ReferenceEntities fall into the
                ' empty branches and keep their weights.
                Case RePlotEventArgs.PlotArgs.PlotSelected
                    Dim changedTree As Tree = CType(sender, Tree)
                    For Each eyeshotentity As Tree.EyeShotEntity In changedTree.Entities
                        If (TypeOf eyeshotentity.Entity Is Circle AndAlso changedTree.ReferenceEntities.ContainsKey(eyeshotentity.Entity)) Then
                        ElseIf (TypeOf eyeshotentity.Entity Is Region AndAlso changedTree.ReferenceEntities.ContainsKey(eyeshotentity.Entity)) Then
                        Else
                            If changedTree.IsSelected Then
                                eyeshotentity.Entity.LineWeight = 2
                                eyeshotentity.Entity.LineWeightMethod = colorMethodType.byLayer
                            Else
                                eyeshotentity.Entity.LineWeight = 0.5F
                                eyeshotentity.Entity.LineWeightMethod = colorMethodType.byEntity
                            End If
                        End If
                        ' Entities on the selection layer are shown only while the tree is
                        ' selected.
                        If eyeshotentity.Entity.LayerName = Layer_Selected Then eyeshotentity.Entity.Visible = changedTree.IsSelected
                    Next
                    Invalidate()
                ' Lighter variant of PlotSelected that only toggles the selection layer's
                ' visibility and leaves line weights alone.
                Case RePlotEventArgs.PlotArgs.IsSelected
                    Dim changedTree As Tree = CType(sender, Tree)
                    For Each eyeshotentity As Tree.EyeShotEntity In changedTree.Entities
                        If eyeshotentity.Entity.LayerName = Layer_Selected Then eyeshotentity.Entity.Visible = changedTree.IsSelected
                    Next
                    Invalidate()
                Case RePlotEventArgs.PlotArgs.ZoomToTree
                    Dim t As Tree = CType(sender, Tree)
                    If t.Locations.Count = 0 Then Throw New ValidationException("Tree does not have any location information")
                    If t.Entities.Count = 0 Then Throw New ValidationException("Tree is not located within the plan area")
                    ' Zooms by adding a temporary circle around the tree's X,Y and fitting the
                    ' view to it. The radius is 20 drawing units, or 20000 when the drawing is in
                    ' millimetres, so about 20 m either way.
                    Dim plotPoint As Point3D = New Point3D(t.X, t.Y)
                    Dim currentPlane As Plane = Plane.XY
                    Dim XAxis As Vector3D = Vector3D.AxisX
                    Dim YAxis As Vector3D = Vector3D.Cross(Vector3D.AxisZ, XAxis) ' Note: YAxis is a forced 90 degree rotation from the XAxis
                    Dim CirclePlane As Plane = New Plane(plotPoint, XAxis, YAxis)
                    Dim zoomRadius As Double = 20
                    If IsMillimetres Then zoomRadius = zoomRadius * 1000
                    Dim zoomTo As Circle = New Circle(CirclePlane, CirclePlane.Origin, zoomRadius)
                    ' Layer 0's visibility is saved and forced on so the temporary circle is
                    ' visible during the fit, then restored afterwards.
                    Dim layer0Visible As Boolean = esModel.Layers(0).Visible
                    esModel.Layers(0).Visible = True
                    AddEntity(zoomTo, esModel.Layers(0).Name, False)
                    ' The circle is marked selected before ZoomFit(True), the same select-then-fit
                    ' pattern used by ZoomFurthest and ZoomNextIsland.
                    zoomTo.Selected = True
                    esModel.ZoomFit(True)
                    ' The temporary circle is removed straight after the fit, so it never stays in
                    ' the drawing.
                    esModel.Entities.Remove(zoomTo)
                    esModel.Layers(0).Visible = layer0Visible
                    Dispose(zoomTo)
                    Invalidate()
            End Select
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Makes one pass over every entity, keeping the one with the most extreme bounding-box edge:
    ''' North uses the largest BoxMax.Y, East the largest BoxMax.X, South the smallest BoxMin.Y and
    ''' West the smallest BoxMin.X. The empty nullable means the first entity is always taken. The
    ''' strict comparisons keep the earlier entity on a tie, so North over BoxMax.Y values 5, 12, 12
    ''' picks the second entity.
    ''' </summary>
    Sub ZoomFurthest(ByVal direction As FurthestDirection)
        Dim foundEntity As Entity = Nothing
        Dim foundCoordinate As Double?
        For Each candidate As Entity In esModel.Entities
            If direction = FurthestDirection.North AndAlso (Not foundCoordinate.HasValue OrElse foundCoordinate.Value < candidate.BoxMax.Y) Then
                foundEntity = candidate
                foundCoordinate = candidate.BoxMax.Y
            ElseIf direction = FurthestDirection.East AndAlso (Not foundCoordinate.HasValue OrElse foundCoordinate.Value < candidate.BoxMax.X) Then
                foundEntity = candidate
                foundCoordinate = candidate.BoxMax.X
            ElseIf direction = FurthestDirection.South AndAlso (Not foundCoordinate.HasValue OrElse foundCoordinate.Value > candidate.BoxMin.Y) Then
                foundEntity = candidate
                foundCoordinate = candidate.BoxMin.Y
            ElseIf direction = FurthestDirection.West AndAlso (Not foundCoordinate.HasValue OrElse foundCoordinate.Value > candidate.BoxMin.X) Then
                foundEntity = candidate
                foundCoordinate = candidate.BoxMin.X
            End If
        Next
        ' An empty model leaves nothing to zoom to, so the method returns without a message.
        If foundEntity Is Nothing Then Return
        foundEntity.Selected = True
        ' The entity's layer is made visible so the zoom target can be seen, and it stays visible
        ' afterwards.
        esModel.Layers(foundEntity.LayerName).Visible = True
        esModel.ZoomFit(True)
        Invalidate()
        ' Selection is only used to drive the fit, so it is cleared again once the view has moved.
        foundEntity.Selected = False
        If TypeOf foundEntity Is Text Then
            EH.MsgBox(TypeName(foundEntity) & " """ & CType(foundEntity, Text).TextString & """ selected on " & foundEntity.LayerName & " layer", MessageBoxImage.Information)
        Else
            EH.MsgBox(TypeName(foundEntity) & " selected on " & foundEntity.LayerName & " layer", MessageBoxImage.Information)
        End If
    End Sub


    ''' <summary>
    ''' Steps CurrentIsland through Islands and wraps from the last back to the first. Islands is
    ''' built from the model entities only on the first call and reused after that. With three
    ''' islands and the current one at index 2, idx becomes 3, which is not below the count, so the
    ''' next island is index 0. The method shows a size and distance message and returns the
    ''' position text.
    ''' </summary>
    Public Function ZoomNextIsland() As String
        If Islands Is Nothing Then
            Islands = GetIslands(esModel.Entities)
        End If
        Dim maxY As Double?
        Dim maxX As Double?
        Dim minY As Double?
        Dim minX As Double?
        If CurrentIsland Is Nothing Then
            ' First entry
            CurrentIsland = Islands(0)
        Else
            Dim idx As Integer = Islands.IndexOf(CurrentIsland)
            idx += 1
            If idx >= Islands.Count Then
                idx = 0
            End If
            CurrentIsland = Islands(idx)
        End If
        maxY = CurrentIsland.Area.maxY
        maxX = CurrentIsland.Area.maxX
        minY = CurrentIsland.Area.minY
        minX = CurrentIsland.Area.minX
        ' Area bounds are divided by 1000 for millimetre drawings, so the dimensions below are in
        ' metres.
        If IsMillimetres Then
            maxY = maxY / 1000
            maxX = maxX / 1000
            minY = minY / 1000
            minX = minX / 1000
        End If
        ' Every entity of the island is selected so ZoomFit frames the whole group, and the
        ' selection is cleared again after the redraw.
        For Each islandEntity As Entity In CurrentIsland
            islandEntity.Selected = True
        Next
        esModel.ZoomFit(True)
        Invalidate()
        For Each islandEntity As Entity In _CurrentIsland
            islandEntity.Selected = False
        Next

        Dim dimx As Double = maxX.Value - minX.Value
        Dim dimy As Double = maxY.Value - minY.Value
        Dim MiniMap As String
        ' The km form is used only when both sides exceed 1000 m. For example, 1500 by 800 stays
        ' as "1,500.0m by 800.0m", while 2500 by 1200 becomes "2.5km by 1.2km".
        If dimx > 1000 And dimy > 1000 Then
            MiniMap = ((maxX.Value - minX.Value) / 1000).ToString("#,##0.0") & "km by " & ((maxY.Value - minY.Value) / 1000).ToString("#,##0.0") & "km"
        Else
            MiniMap = (maxX.Value - minX.Value).ToString("#,##0.0") & "m by " & (maxY.Value - minY.Value).ToString("#,##0.0") & "m"
        End If

        Dim ToNeighbour As String
        ' ScaleAdjustment converts millimetres to metres before the km/m choice. Example:
        ' 1,500,000 mm becomes 1,500 m and is shown as "1.5km".
        If CurrentIsland.DistanceToNearest / ScaleAdjustment > 1000 Then
            ToNeighbour = (CurrentIsland.DistanceToNearest / ScaleAdjustment / 1000).ToString("#,##0.0") & "km"
        Else
            ToNeighbour = (CurrentIsland.DistanceToNearest / ScaleAdjustment).ToString("#,##0.0") & "m"
        End If

        EH.MsgBox(CurrentIsland.Count.ToString("#,##0") & " objects spread over " & MiniMap & " area" & vbCrLf &
                   ToNeighbour & " from the nearest group of objects", MessageBoxImage.Information)


        ' The position is reported 1-based, so the third of five islands gives "3 of 5 groups of
        ' objects".
        If Islands.Count = 1 Then
            Return "Only 1 group of objects"
        Else
            Return (Islands.IndexOf(CurrentIsland) + 1).ToString & " of " & Islands.Count.ToString & " groups of objects"
        End If
    End Function
    ''' <summary>
    ''' Only a left press starts anything, and it is ignored while an Eyeshot action such as pan or
    ''' zoom is active, over the viewport toolbar, or before Trees is loaded. A negative
    ''' movingEntityIndex means no entity is under the cursor, and MouseMove treats -1 as no drag.
    ''' </summary>
    Friend Sub esModel_MouseDown(sender As Object, e As Input.MouseButtonEventArgs) Handles esModel.MouseDown
        Dim ctrlDown = False

        If e.LeftButton = Input.MouseButtonState.Pressed Then
            If esModel.ActionMode <> actionType.None Then Exit Sub
            If esModel.ActiveViewport.ToolBar.Contains(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e))) Then Exit Sub
            If Trees Is Nothing Then Exit Sub
            movingEntityIndex = esModel.GetEntityUnderMouseCursor(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e)), True)
            If movingEntityIndex >= 0 Then
                Dim movingEntity As Entity = esModel.Entities(movingEntityIndex)
                ' Searches every tree for the entity under the cursor and records the owner and
                ' the tree number of the match. OffsetLocationBegin is called on both the tree and
                ' its locations; the matching OffsetLocationUndo calls are in esModel_MouseUp. The
                ' search continues after a match, so the last owning tree found is the one kept.
                movingTree = Nothing : movingTreeNo = 0
                For Each ownerTree As Tree In Trees
                    If ownerTree IsNot Nothing Then
                        For Each eyeshotentity As Tree.EyeShotEntity In ownerTree.Entities
                            If eyeshotentity.Entity Is movingEntity Then
                                movingTree = ownerTree
                                movingTreeNo = eyeshotentity.TreeNo
                                movingTree.OffsetLocationBegin()
                                movingTree.Locations.OffsetLocationBegin(movingTreeNo)
                            End If
                        Next
                    End If
                Next
                ' When moving is turned off, a click only makes the tree current and selected, and
                ' only while the view model is not plotting. movingTree is then cleared, so
                ' MouseMove does nothing and MouseUp neither prompts nor saves.
                If Not Settings.CADAllowMoveObjects Then
                    Try
                        If movingTree IsNot Nothing And esModel.ActionMode = actionType.None Then
                            ' IsPlotting is read by reflection because DataContext is typed as
                            ' Object. If that property is absent, GetProperty returns Nothing and
                            ' the GetValue call throws, which lands in the Catch below.
                            Dim isPlottingProperty As PropertyInfo = esModel.DataContext.GetType.GetProperty("IsPlotting")
                            If Not CBool(isPlottingProperty.GetValue(esModel.DataContext)) Then
                                movingTree.Survey.CurrentTree = movingTree
                                movingTree.IsSelected = True
                            End If
                        End If
                        movingTree = Nothing
                    Catch ex As Exception
                        ' For some reason the datacontext in esModel returns something else sometimes??
                        movingTree = Nothing
                    End Try
                    Exit Sub
                Else
                    ' An entity that no tree owns cannot be dragged, and clearing the index makes
                    ' MouseMove ignore the drag.
                    If movingTree Is Nothing Then
                        movingEntityIndex = -1
                        Exit Sub
                    End If
                    ' This entity is owned by the movingTree
                    ' Does it resolve to a single TreeNo?
                    movingGroupCanopy = Nothing
                    movingEntities.Clear()
                    movingTreeText = False
                    ' Chooses what the drag moves. A text label moves all text of the same tree
                    ' number and sets movingTreeText so MouseMove offsets the stored text
                    ' position. A reference Circle or Region moves alone with its group canopy.
                    ' Anything else moves every entity of that tree number.
                    If TypeOf movingEntity Is MultilineText OrElse TypeOf movingEntity Is Text Then
                        ' moving Text
                        For Each eyeshotentity As Tree.EyeShotEntity In movingTree.Entities
                            If eyeshotentity.TreeNo = movingTreeNo AndAlso (TypeOf eyeshotentity.Entity Is MultilineText OrElse TypeOf eyeshotentity.Entity Is Text) Then
                                movingEntities.Add(eyeshotentity.Entity)
                            End If
                        Next
                        movingTreeText = True
                    ElseIf (TypeOf movingEntity Is Circle AndAlso movingTree.ReferenceEntities.ContainsKey(movingEntity)) Then
                        movingEntities.Add(movingEntity)
                        movingGroupCanopy = movingTree.ReferenceEntities(movingEntity)
                    ElseIf (TypeOf movingEntity Is Region AndAlso movingTree.ReferenceEntities.ContainsKey(movingEntity)) Then
                        movingEntities.Add(movingEntity)
                        movingGroupCanopy = movingTree.ReferenceEntities(movingEntity)
                    Else
                        ' moving everything but Text
                        For Each eyeshotentity As Tree.EyeShotEntity In movingTree.Entities
                            If eyeshotentity.TreeNo = movingTreeNo Then
                                movingEntities.Add(eyeshotentity.Entity)
                            End If
                        Next
                        movingTreeText = False
                    End If
                    ' Records the press point on xyPlane as the start of the drag, and MouseMove
                    ' measures each step from it.
                    esModel.ScreenToPlane(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e)), xyPlane, moveFrom)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Always reports the cursor position, shifted by OriginOffset, to the view model through
    ''' piCurrentMousePoint when it is set. Dragging proceeds only with the left button held, no
    ''' Eyeshot action active, and the state left by esModel_MouseDown (moveFrom, movingTree,
    ''' movingEntityIndex) in place.
    ''' </summary>
    Friend Sub esModel_MouseMove(sender As Object, e As MouseEventArgs) Handles esModel.MouseMove
        Dim ctrlDown = False
        Dim foundEntity As Entity = Nothing

        Dim current As Point3D = Nothing
        esModel.ScreenToPlane(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e)), Plane.XY, current)
        If piCurrentMousePoint IsNot Nothing Then piCurrentMousePoint.SetValue(ViewModel, New System.Windows.Point(current.X - OriginOffset.X, current.Y - OriginOffset.Y))

        If e.LeftButton = Input.MouseButtonState.Pressed AndAlso esModel.ActionMode = actionType.None Then
            If esModel.ActiveViewport.ToolBar.Contains(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e))) Then Exit Sub
            If moveFrom Is Nothing Then Exit Sub
            If movingTree Is Nothing Then Exit Sub
            If movingEntityIndex = -1 Then Exit Sub
            If e.LeftButton = Input.MouseButtonState.Pressed Then
                Dim move As Point3D = Nothing
                esModel.ScreenToPlane(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e)), xyPlane, move)
                ' The delta is the step since the previous event, because moveFrom is replaced by
                ' the current point at the end. For example, moveFrom (10,10) and cursor (12,9)
                ' give a delta of (2,-1), and the next event measures from (12,9).
                Dim delta As Vector3D = Vector3D.Subtract(move, moveFrom)
                If movingTreeText Then
                    ' Moving a label shifts its stored text offset and drags the leader's end
                    ' point by the same amount, so the leader keeps pointing at the label.
                    movingTree.Locations.OffsetText(movingTreeNo, delta.X, delta.Y)
                    If movingTree.TextLeaders.ContainsKey(movingTreeNo) Then
                        With movingTree.TextLeaders(movingTreeNo)
                            .LastPoint.X += delta.X
                            .LastPoint.Y += delta.Y
                            .RegenMode = regenType.RegenAndCompile
                        End With
                    End If
                Else
                    ' A canopy group drag offsets only that group's data, while other drags offset
                    ' the whole tree number.
                    If movingGroupCanopy IsNot Nothing Then
                        Debug.Print(Now.ToString("HH:mm:ss"))
                        movingTree.OffsetTree(movingGroupCanopy, delta.X, delta.Y)
                    Else
                        movingTree.OffsetTree(movingTreeNo, delta.X, delta.Y)
                    End If
                End If
                ' The displayed entities are translated by the same delta that was applied to the
                ' tree data, which keeps the drawing and the stored positions in step.
                For Each movingEntity As Entity In movingEntities
                    movingEntity.Translate(delta)
                Next
                esModel.Entities.Regen()
                RegenAllCurved(esModel.Entities)
                tbwMoveTreeInvalidate.TriggerWork()
                moveFrom = move
            End If
        End If

    End Sub
    Private Sub esModel_PreviewMouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles esModel.PreviewMouseUp

    End Sub
    ''' <summary>
    ''' OnMouseUp handles any map capture first. If a tree drag was started, the user may reject it
    ''' when prompting is enabled; the undo calls pair with the OffsetLocationBegin calls made on
    ''' mouse down. Otherwise the tree is saved. A plain click on a movable tree without dragging
    ''' still reaches this branch, so it prompts or saves too.
    ''' </summary>
    Friend Sub esModel_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles esModel.MouseUp
        Dim ctrlDown = False
        Dim current As Point3D = Nothing
        esModel.ScreenToPlane(RenderContextUtility.ConvertPoint(esModel.GetMousePosition(e)), Plane.XY, current)
        OnMouseUp(current)
        If movingTree IsNot Nothing Then
            If Settings.CADPromptBeforeMoving AndAlso EH.MsgBox("Do you want to move this tree?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                movingTree.OffsetLocationUndo()
                movingTree.Locations.OffsetLocationUndo(movingTreeNo)
            Else
                movingTree.SaveTree()
            End If
            movingTree = Nothing
        End If
        ' Resetting the index ends the drag, so later moves with the button up or a new press
        ' start clean.
        movingEntityIndex = -1
    End Sub

    ''' <summary>
    ''' Does nothing during pan, zoom or window zoom, or while ActiveAction is set. When CapturePlot
    ''' is set, the clicked point goes to MapCapture, snapped first to nearby geometry when
    ''' SnapToPoint is on.
    ''' </summary>
    Friend Sub OnMouseUp(ByVal current As Point3D)
        Try
            Dim xyPlane As Plane = Plane.XY
            If esModel.ActionMode = actionType.Pan Then
            ElseIf esModel.ActionMode = actionType.Zoom Then
            ElseIf esModel.ActionMode = actionType.ZoomWindow Then
            Else
                If ActiveAction Then
                ElseIf CapturePlot Then
                    If Settings.SnapToPoint Then
                        Dim closest As Point3D = Nothing
                        ' The snap radius is 1 drawing unit, or 1000 in millimetre drawings. It
                        ' shrinks each time a closer point is found, so closest ends as the
                        ' nearest point within it, and the strict comparisons keep the earlier
                        ' candidate on ties.
                        Dim dist As Double = 1
                        If IsMillimetres Then dist = 1000
                        ' Candidates come from the keys of EntityColours. The bounding-box test
                        ' uses a fixed 1-unit margin whatever the units are, and text and entities
                        ' on hidden layers are skipped.
                        For Each candidate As Entity In EntityColours.Keys
                            If current.X < candidate.BoxMin.X - 1 Then Continue For
                            If current.Y < candidate.BoxMin.Y - 1 Then Continue For
                            If current.X > candidate.BoxMax.X + 1 Then Continue For
                            If current.Y > candidate.BoxMax.Y + 1 Then Continue For
                            If TypeOf candidate Is Text Then Continue For
                            If TypeOf candidate Is MultilineText Then Continue For
                            If Not esModel.Layers(candidate.LayerName).Visible Then Continue For
                            ' Circles snap to their centre.
                            If TypeOf candidate Is Circle Then
                                Dim c As Circle = TryCast(candidate, Circle)
                                Dim d As Double = ((c.Center.X - current.X) ^ 2 + (c.Center.Y - current.Y) ^ 2) ^ 0.5
                                If d < dist Then
                                    dist = d
                                    closest = c.Center
                                End If
                            ElseIf TypeOf candidate Is BlockReference Then
                                Dim b As BlockReference = TryCast(candidate, BlockReference)
                                Dim center As Point3D = New Point3D((candidate.BoxMin.X + candidate.BoxMax.X) / 2.0F, (candidate.BoxMin.Y + candidate.BoxMax.Y) / 2.0F)
                                If b.InsertionPoint IsNot Nothing Then center = b.InsertionPoint
                                Dim d As Double = ((center.X - current.X) ^ 2 + (center.Y - current.Y) ^ 2) ^ 0.5
                                If d < dist Then
                                    dist = d
                                    closest = center
                                End If
                            Else
                                ' For something big, it is too difficult to find the center of the shape and if it is a corner
                                If candidate.BoxSize.X < (ScaleAdjustment / 100.0) * 20 AndAlso candidate.BoxSize.Y < (ScaleAdjustment / 100.0) * 20 Then
                                    Continue For
                                End If
                                If candidate.BoxSize.X > ScaleAdjustment * 25 AndAlso candidate.BoxSize.Y > ScaleAdjustment * 25 Then
                                    Continue For
                                End If
                                If candidate.BoxSize.X < ScaleAdjustment * 2 AndAlso candidate.BoxSize.Y < ScaleAdjustment * 2 Then
                                    Dim center As Point3D = New Point3D((candidate.BoxMin.X + candidate.BoxMax.X) / 2.0F, (candidate.BoxMin.Y + candidate.BoxMax.Y) / 2.0F)
                                    Dim d As Double = ((center.X - current.X) ^ 2 + (center.Y - current.Y) ^ 2) ^ 0.5
                                    If d < dist Then
                                        dist = d
                                        closest = center
                                    End If
                                ElseIf Not candidate.Vertices Is Nothing Then
                                    For Each corner As Point3D In candidate.Vertices
                                        Dim d As Double = ((corner.X - current.X) ^ 2 + (corner.Y - current.Y) ^ 2) ^ 0.5
                                        If d < dist Then
                                            dist = d
                                            closest = corner
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' With nothing inside the snap radius the raw clicked point is captured.
                        If closest IsNot Nothing Then
                            MapCapture(closest)
                        Else
                            MapCapture(current)
                        End If
                    Else
                        MapCapture(current)
                    End If
                End If
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
End Class

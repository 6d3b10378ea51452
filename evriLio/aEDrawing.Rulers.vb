' Draws reference overlays on the Eyeshot model from values read off the view model by reflection,
' passes picked map coordinates back to it, and recolours entities and layers for greyscale
' display. PlotCircles and PlotRulerLine first remove the entities they drew last time, which are
' kept in private properties, the text1, text2 and textRuler fields and the lineRulers list. They
' then add fresh entities on the reference-circle layer and invalidate. ScaleAdjustment multiplies
' metre-based constants by 1000 when IsMillimetres is set. ApplyGrey only triggers background
' work, and DoApplyGrey recolours from the saved EntityColours and EntityLayers originals.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml.Serialization
Imports mivoNor
Imports devDept.Geometry
Imports EyeshotTransform = devDept.Eyeshot.Transform
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Translators
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Environment
Imports System.Windows
Imports System.Windows.Media

Partial Public Class aEDrawing

#Region "Coordinate entry"

    ''' <summary>
    ''' Subtracts OriginOffset to get view-model coordinates, flags them against the Minimum/Maximum
    ''' bounds, and passes both to the view model's PickPoint found by reflection; with no view
    ''' model or no such method it does nothing. Example: X 105 with OriginOffset.X 100 gives 5,
    ''' which is in range for MinimumX 0 and MaximumX 50.
    ''' </summary>
    Private Sub MapCapture(current As Point3D)
        If ViewModel Is Nothing Then Exit Sub

        Dim mi As System.Reflection.MethodInfo
        mi = ViewModel.GetType.GetMethod("PickPoint")
        If mi Is Nothing Then Exit Sub

        ' Stays False unless a bound is crossed; a value equal to a bound counts as in range, and
        ' the chain stops at the first bound crossed.
        Dim outOfRange As Boolean
        If current.X - OriginOffset.X < Me.MinimumX Then
            outOfRange = True
        ElseIf current.X - OriginOffset.X > Me.MaximumX Then
            outOfRange = True
        ElseIf current.Y - OriginOffset.Y < Me.MinimumY Then
            outOfRange = True
        ElseIf current.Y - OriginOffset.Y > Me.MaximumY Then
            outOfRange = True
        End If
        ' PickPoint must take three parameters compatible with X, Y and the flag, in that order,
        ' or Invoke throws.
        mi.Invoke(ViewModel, New Object() {current.X - OriginOffset.X, current.Y - OriginOffset.Y, outOfRange})

    End Sub
#End Region

#Region "Reference circles"


    ''' <summary>
    ''' These keep the entities from the last PlotCircles call so the next call can remove them: the
    ''' "a" circles use the reference radius and the "b" circles are the fixed 0.2 markers.
    ''' </summary>
    Private Property circle1a As Circle
    Private Property circle1b As Circle
    Private Property circle2a As Circle
    Private Property circle2b As Circle
    Private Property line1 As Entities.Line
    Private Property line2 As Entities.Line

    ''' <summary>
    ''' Reads ReferenceCircle1, ReferenceCircle2 and the optional ParallelToLine. When
    ''' ParallelToLine is true and both circles exist, it draws the two ParallelOffset lines;
    ''' otherwise it draws each circle with a marker and label. Exceptions are caught so the final
    ''' Invalidate still runs.
    ''' </summary>
    Private Sub PlotCircles()
        RemoveAndDispose(circle1a)
        RemoveAndDispose(circle1b)
        RemoveAndDispose(circle2a)
        RemoveAndDispose(circle2b)
        RemoveAndDispose(line1)
        RemoveAndDispose(line2)
        ' text1 and text2 are shared with PlotRulerLine, so each routine clears the other's point
        ' labels.
        RemoveAndDispose(text1)
        RemoveAndDispose(text2)

        Dim c1, c2 As ICircle
        Dim dirX, dirY As Vector3D
        Dim pi As System.Reflection.PropertyInfo

        Dim needsRegen As Boolean

        Try
            pi = ViewModel.GetType.GetProperty("ReferenceCircle1")
            ' Exit Sub here leaves before the final Invalidate, after the old entities have
            ' already been removed.
            If pi Is Nothing Then Exit Sub
            ' GetValue returns Object, so this assignment relies on an implicit conversion to
            ' ICircle.
            c1 = pi.GetValue(ViewModel)

            pi = ViewModel.GetType.GetProperty("ReferenceCircle2")
            If pi Is Nothing Then Exit Sub
            c2 = pi.GetValue(ViewModel)

            pi = ViewModel.GetType.GetProperty("ParallelToLine")
            dirX = Vector3D.AxisX ' Just east-west
            ' The cross product of Z and X is the Y axis, so each circle plane is the XY plane
            ' centred on the reference point.
            dirY = Vector3D.Cross(Vector3D.AxisZ, dirX)

            If pi IsNot Nothing AndAlso CBool(pi.GetValue(ViewModel)) Then
                If c1 IsNot Nothing AndAlso c2 IsNot Nothing Then
                    ' The offset equals c1.Radius as stored, and no millimetre scaling is applied
                    ' on this path.
                    Dim pc = ParallelOffset(c1, c2)

                    line1 = New Entities.Line(New Point3D(pc.Line1Point1.X, pc.Line1Point1.Y), New Point3D(pc.Line1Point2.X, pc.Line1Point2.Y))
                    AddEntity(line1, Layer_ReferenceCircles, False)
                    line2 = New Entities.Line(New Point3D(pc.Line2Point1.X, pc.Line2Point1.Y), New Point3D(pc.Line2Point2.X, pc.Line2Point2.Y))
                    AddEntity(line2, Layer_ReferenceCircles, False)

                    needsRegen = True
                End If
            Else
                If c1 IsNot Nothing Then
                    Dim origin As New Point3D(c1.X, c1.Y)
                    Dim p As New Plane(origin, dirX, dirY)
                    Dim r As Double = c1.Radius

                    ' With a zero or negative radius, no radius circle is drawn, but the marker
                    ' and label below still are.
                    If r > 0 Then
                        ' Radii are in metres; 1.5 becomes 1500 in a millimetre drawing.
                        If IsMillimetres Then
                            r *= 1000
                        End If

                        circle1a = New Circle(p, p.Origin, r)
                        AddEntity(circle1a, Layer_ReferenceCircles, False)
                        ' Regenerates with chord tolerance 0.01 so the circle has display geometry
                        ' straight away.
                        circle1a.Regen(0.01)
                    End If

                    ' A fixed 0.2 marker circle, or 200 in millimetres, shows the centre even when
                    ' the radius is zero.
                    r = 0.2
                    If IsMillimetres Then
                        r *= 1000
                    End If
                    circle1b = New Circle(p, p.Origin, r)
                    AddEntity(circle1b, Layer_ReferenceCircles, False)

                    ' The label sits 0.5 units up and right of the centre; this offset is not
                    ' scaled, although the text height is.
                    Dim pText1 As New Point3D(origin.X + 0.5, origin.Y + 0.5)
                    text1 = New Entities.Text(pText1, "point A", 0.5 * ScaleAdjustment)

                    AddEntity(text1, Layer_ReferenceCircles, False)
                    needsRegen = True
                Else
                    ' RemoveAndDispose does not clear the properties, so they still refer to the
                    ' entities removed above. This branch therefore runs whenever an earlier
                    ' circle existed, and it sets needsRegen.
                    If circle1a IsNot Nothing OrElse circle1b IsNot Nothing Then
                        If circle1a IsNot Nothing Then
                            esModel.Entities.Remove(circle1a)
                            Dispose(circle1a)
                        End If
                        If circle1b IsNot Nothing Then
                            esModel.Entities.Remove(circle1b)
                            Dispose(circle1b)
                        End If
                        needsRegen = True
                    End If
                End If
                If c2 IsNot Nothing Then
                    Dim origin As New Point3D(c2.X, c2.Y)
                    Dim p As New Plane(origin, dirX, dirY)
                    Dim r As Double = c2.Radius

                    If r > 0 Then
                        If IsMillimetres Then
                            r *= 1000
                        End If

                        Dim r2 As Double = c2.Radius
                        If IsMillimetres Then
                            r2 *= 1000
                        End If
                        circle2a = New Circle(p, p.Origin, r2)
                        AddEntity(circle2a, Layer_ReferenceCircles, False)
                        circle2a.Regen(0.01)
                    End If

                    r = 0.2
                    If IsMillimetres Then
                        r *= 1000
                    End If
                    circle2b = New Circle(p, p.Origin, r)
                    AddEntity(circle2b, Layer_ReferenceCircles, False)

                    Dim pText2 As New Point3D(origin.X + 0.5, origin.Y + 0.5)
                    text2 = New Entities.Text(pText2, "point B", 0.5 * ScaleAdjustment)

                    AddEntity(text2, Layer_ReferenceCircles, False)
                    needsRegen = True
                Else
                    If circle2a IsNot Nothing OrElse circle2b IsNot Nothing Then
                        If circle2a IsNot Nothing Then
                            esModel.Entities.Remove(circle2a)
                            Dispose(circle2a)
                        End If
                        If circle2b IsNot Nothing Then
                            esModel.Entities.Remove(circle2b)
                            Dispose(circle2b)
                        End If
                        needsRegen = True
                    End If
                End If
            End If

            ' A single regeneration over the whole model replaces per-entity regeneration of the
            ' new curves.
            If needsRegen Then
                RegenAllCurved(esModel.Entities)
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try

        Invalidate()
    End Sub


#End Region

#Region "Rulers"

    ''' <summary>
    ''' Reads ReferenceLine and always labels its start "point A". When the endpoints differ, it
    ''' also draws the line, a "point B" label, a length label at the midpoint and tick marks,
    ''' keeping every line in lineRulers for the next call to remove.
    ''' </summary>
    Private Sub PlotRulerLine()

        For Each l In lineRulers
            RemoveAndDispose(l)
        Next
        ' Clearing after disposal leaves the list holding only the lines drawn by this call.
        lineRulers.Clear()

        RemoveAndDispose(text1)
        RemoveAndDispose(text2)
        RemoveAndDispose(textRuler)

        Dim pi As System.Reflection.PropertyInfo
        pi = ViewModel.GetType.GetProperty("ReferenceLine")
        If pi Is Nothing Then Exit Sub

        Dim referenceLine = DirectCast(pi.GetValue(ViewModel), System.Windows.Shapes.Line)
        ' With no reference line, the old ruler is removed and the view is redrawn empty.
        If referenceLine Is Nothing Then
            Invalidate()
            Exit Sub
        End If

        ' A zero-length line gets only the point A label, which also keeps the divisions by Length
        ' below away from zero.
        Dim isLine As Boolean = referenceLine.X1 <> referenceLine.X2 OrElse referenceLine.Y1 <> referenceLine.Y2

        Dim pText1 As New Point3D
        pText1 = New Point3D(referenceLine.X1 + 0.5, referenceLine.Y1 + 0.5)
        text1 = New Entities.Text(pText1, "point A", 0.5 * ScaleAdjustment)
        AddEntity(text1, Layer_ReferenceCircles, False)

        If isLine Then

            Dim l1 As New Entities.Line(referenceLine.X1, referenceLine.Y1, referenceLine.X2, referenceLine.Y2)
            AddEntity(l1, Layer_ReferenceCircles, False)
            lineRulers.Add(l1)

            Dim pText2 As New Point3D(referenceLine.X2 + 0.5, referenceLine.Y2 + 0.5)
            text2 = New Entities.Text(pText2, "point B", 0.5 * ScaleAdjustment)
            AddEntity(text2, Layer_ReferenceCircles, False)

            Dim pTextR As New Point3D((referenceLine.X1 + referenceLine.X2) / 2 + 0.5, (referenceLine.Y1 + referenceLine.Y2) / 2 + 0.5)
            If IsMillimetres Then
                ' Examples: a length of 12345.6 shows as "12,346mm", and 12.345 shows as "12.35m".
                ' The separators follow the current culture.
                textRuler = New Entities.Text(pTextR, l1.Length.ToString("#,##0") & "mm", 0.5 * ScaleAdjustment)
            Else
                textRuler = New Entities.Text(pTextR, l1.Length.ToString("#,##0.00") & "m", 0.5 * ScaleAdjustment)
            End If

            AddEntity(textRuler, Layer_ReferenceCircles, False)

            Dim p1 As New Point3D(referenceLine.X1, referenceLine.Y1)
            Dim p2 As New Point3D(referenceLine.X2, referenceLine.Y2)


            ' (dx, dy) is the unit direction from A to B.
            Dim dx As Double = (p2.X - p1.X) / l1.Length
            Dim dy As Double = (p2.Y - p1.Y) / l1.Length

            ' Ticks step every half metre (500 in millimetres) up to the truncated length.
            ' Example: a 3.7 m line gives ticks at 0, 0.5, … 3.0, seven in all.
            For i As Double = 0 To Int(l1.Length) Step 0.5 * ScaleAdjustment
                Dim pAt As New Point3D(p1.X + dx * i, p1.Y + dy * i)
                Dim tickLength As Double = 0.5 * ScaleAdjustment
                ' Whole metres get 0.5-long ticks and the halves get 0.25. Example: i = 1500 mm
                ' gives 1.5, which CInt rounds to 2, so the tick is short.
                If i / ScaleAdjustment <> CInt(i / ScaleAdjustment) Then
                    tickLength = 0.25 * ScaleAdjustment
                End If
                ' (dy, -dx) is the direction turned clockwise by 90°, so ticks lie to the right
                ' when walking from A to B.
                Dim tickEnd As New Point3D(pAt.X + dy * tickLength, pAt.Y - dx * tickLength)
                Dim ln As New Entities.Line(pAt, tickEnd)
                AddEntity(ln, Layer_ReferenceCircles, False)
                lineRulers.Add(ln)
            Next

        End If

        Invalidate()
    End Sub

#End Region

    ''' <summary>
    ''' Each overload ignores Nothing, removes the entity from esModel and calls Dispose on it. The
    ''' caller's reference is left unchanged.
    ''' </summary>
    Private Sub RemoveAndDispose(entity As Circle)
        If entity Is Nothing Then Exit Sub
        esModel.Entities.Remove(entity)
        Dispose(entity)
    End Sub

    Private Sub RemoveAndDispose(entity As Entities.Line)
        If entity Is Nothing Then Exit Sub
        esModel.Entities.Remove(entity)
        Dispose(entity)
    End Sub

    Private Sub RemoveAndDispose(entity As Entities.Text)
        If entity Is Nothing Then Exit Sub
        esModel.Entities.Remove(entity)
        Dispose(entity)
    End Sub

#Region "Pickpoint to lines"

    ''' <summary>
    ''' Returns offset pairs of lines, for both ends of two circles on the same line. Designed to create a tunnel, given two circles on a line.
    ''' </summary>
    Public Shared Function ParallelOffset(point1 As ICircle, point2 As ICircle) As ParallelLines

        ' Differences are taken as point1 minus point2, so the lines run parallel to the segment
        ' between the centres.
        Dim deltaY = point1.Y - point2.Y
        Dim deltaX = point1.X - point2.X
        ' hypot is the centre distance divided by the radius, so dividing both deltas by it gives
        ' a vector of length radius. Example: centres (10,0) and (0,0) with radius 2 give hypot 5
        ' and deltaX 2. Coincident centres give 0/0, so the deltas become NaN.
        Dim hypot = Math.Sqrt(deltaY ^ 2 + deltaX ^ 2) / point1.Radius
        deltaY /= hypot
        deltaX /= hypot
        ' by Euclid's similar triangles, hypoteneuse:deltaY::radius:distance to deflect on each side

        ' Find the two parallel lines
        Dim result As New ParallelLines

        result.Line1Point1 = New Point3D(point1.X - deltaY, point1.Y + deltaX)
        result.Line1Point2 = New Point3D(point2.X - deltaY, point2.Y + deltaX)

        result.Line2Point1 = New Point3D(point1.X + deltaY, point1.Y - deltaX)
        result.Line2Point2 = New Point3D(point2.X + deltaY, point2.Y - deltaX)

        Return result

    End Function

#End Region

#Region "Regenerate entities"

    ''' <summary>
    ''' Flattens the model's wrapper collection into an EntityList through each wrapper's Entity,
    ''' then uses the EntityList overload.
    ''' </summary>
    Private Sub RegenAllCurved(entities As mivoNor.Tree.EyeShotEntity.Collection)

        Dim list As New EntityList()

        For Each e In entities
            list.Add(e.Entity)
        Next

        RegenAllCurved(list)

    End Sub


    Private Sub RegenAllCurved(entities As EntityList)
        ' The tolerance scales with units, so 0.01 becomes 10 in millimetres; π/6 limits each
        ' segment to a 30° turn.
        entities.RegenAllCurved(Settings.CADCurveTolerance * Me.ScaleAdjustment, Math.PI / 6, Nothing)
    End Sub

#End Region

#Region "Greyscale"

    ''' <summary>
    ''' Converts metre-based sizes and steps: 1000 in millimetre drawings, otherwise 1.
    ''' </summary>
    Private ReadOnly Property ScaleAdjustment As Integer
        Get
            If IsMillimetres Then Return 1000 Else Return 1
        End Get
    End Property

    ''' <summary>
    ''' Sets up a callback method, in order to modify the entity colours, in order to improve user-perceptability. Particularly interested in de-emphasising the aerial map ground.
    ''' </summary>
    Private Sub ApplyGrey()

        ' Only triggers the background work; the recolouring itself is done in DoApplyGrey.
        bgwApplyGrey.TriggerWork()

    End Sub

    Private Sub DoApplyGrey()

        Dim isWorkingInGreyScale As Boolean = Settings.MapInGreyScale


        ' ignoreMapInGreySetting forces full colour whatever the setting says.
        If ignoreMapInGreySetting Then
            isWorkingInGreyScale = False
        End If


        ' The two colours swap when the background is grey. An entity whose saved colour matches
        ' the background is drawn in the alternate colour, so it stays visible.
        Dim backgroundColor As System.Drawing.Color = System.Drawing.Color.White
        If Settings.MapBackgroundInGrey Then backgroundColor = System.Drawing.Color.LightGray
        Dim alternateColor As System.Drawing.Color = System.Drawing.Color.LightGray
        If Settings.MapBackgroundInGrey Then alternateColor = System.Drawing.Color.White


        ' And change colours for greyscale
        DoApplyGrey(esModel.Entities, isWorkingInGreyScale, backgroundColor, alternateColor)

        ' Block definitions are recoloured too, so block references match the model entities.
        For Each block In EntityBlocks
            DoApplyGrey(block.Entities, isWorkingInGreyScale, backgroundColor, alternateColor)
        Next

        ' From here the variable carries the grey-background setting, which drives the layer and
        ' grid colours.
        isWorkingInGreyScale = Settings.MapBackgroundInGrey

        If isWorkingInGreyScale Then
            For Each lyr In EntityLayers.Keys
                If SameColour(lyr.Color, System.Drawing.Color.Gray) Then lyr.Color = System.Drawing.Color.White
                If SameColour(lyr.Color, System.Drawing.Color.LightGray) Then lyr.Color = System.Drawing.Color.White
            Next
        Else
            For Each lyr In EntityLayers.Keys
                ' EntityLayers maps each layer to its original colour. Layers that were originally
                ' white turn LightGray, and layers that are white now but were not originally get
                ' their original colour back.
                If SameColour(EntityLayers(lyr), System.Drawing.Color.White) Then
                    lyr.Color = System.Drawing.Color.LightGray
                ElseIf SameColour(lyr.Color, System.Drawing.Color.White) Then
                    lyr.Color = EntityLayers(lyr)
                End If
            Next
        End If

        ' The grid layer is handled separately from the layers in EntityLayers, and only when it
        ' exists in the model.
        If Not String.IsNullOrEmpty(Layer_Grid) AndAlso esModel.Layers.Contains(Layer_Grid) Then
            Dim gridLayer = esModel.Layers(Layer_Grid)
            If isWorkingInGreyScale Then
                If SameColour(gridLayer.Color, System.Drawing.Color.Gray) Then gridLayer.Color = System.Drawing.Color.White
                If SameColour(gridLayer.Color, System.Drawing.Color.LightGray) Then gridLayer.Color = System.Drawing.Color.White
            Else
                If SameColour(gridLayer.Color, System.Drawing.Color.White) Then gridLayer.Color = System.Drawing.Color.LightGray
            End If
        End If

    End Sub

    ''' <summary>
    ''' Compares only RGB, ignoring alpha and colour names; System.Drawing.Color equality would
    ''' treat a named White and an RGB-built white as different.
    ''' </summary>
    Private Function SameColour(c1 As System.Drawing.Color, c2 As System.Drawing.Color) As Boolean
        If c1.R <> c2.R Then Return False
        If c1.G <> c2.G Then Return False
        If c1.B <> c2.B Then Return False
        Return True
    End Function
    Private Sub DoApplyGrey(entities As IEnumerable(Of Entity), isGrey As Boolean, backgroundColor As System.Drawing.Color, alternateColor As System.Drawing.Color)
        For i = 0 To entities.Count - 1
            Dim e = entities.ElementAtOrDefault(i)
            If e Is Nothing Then Continue For

            ' Only entities with a saved original colour are changed, so the full-colour branch
            ' can always restore them.
            If Not EntityColours.ContainsKey(e) Then
                Continue For
            End If

            ' Entities on the points layer keep their colours in every mode.
            If e.LayerName = Layer_Points Then Continue For

            If isGrey Then
                ' ColorMethod byLayer makes the displayed colour come from the entity's layer
                ' rather than the Gray set here.
                e.Color = System.Drawing.Color.Gray
                e.ColorMethod = colorMethodType.byLayer
            Else
                Dim ec = EntityColours(e)
                ' ShowRealColours turns off the substitution of the background colour.
                If SameColour(ec.Colour, backgroundColor) And Not ShowRealColours Then
                    e.Color = alternateColor
                Else
                    e.Color = ec.Colour
                End If
                e.ColorMethod = ec.ColorMethod
            End If

        Next

    End Sub

    ''' <summary>
    ''' Logs the exception only when one is passed, and always invalidates so the recoloured
    ''' entities are redrawn.
    ''' </summary>
    Private Sub DoApplyGrey(ex As Exception)

        If ex IsNot Nothing Then
            EH.Log(ex)
        End If

        Invalidate()
    End Sub


#End Region

#Region "Settings"

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to this field's events, and assigning a new value
    ''' through Settings moves those handlers to the new object.
    ''' </summary>
    Private WithEvents _Settings As aESettings

    Public Property Settings As aESettings
        Get
            Return _Settings
        End Get
        Set(value As aESettings)
            _Settings = value
        End Set
    End Property

#End Region

End Class

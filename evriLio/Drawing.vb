' Turns one tree plot into CAD entities: canopy outlines, trunk circles and label text, some with
' hatching, added through aE.AddEntity, aE.AddHatching and aE.AddText. DrawingUtility's tree and
' plot properties must be set before any draw call, since every overload reads them. Each public
' draw method first goes over the status layers of a layer translator, for trees not deleted, and
' then the scheme layer. For each layer, a LayerOutput overload skips DoNotOutput layers and picks
' the hatch layer, and a string overload does the drawing. The smaller types wrap exceptions, hold
' points and circles, and flag mouse-driven viewport actions.
Imports mivoNor
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Labels
Imports devDept.Geometry
Imports devDept.Graphics
Imports Telerik.Windows.Automation.Peers
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports System.Windows.Ink


Partial Public Class aEDrawing

    Partial Private Class DrawingUtility
        ''' <summary>
        ''' The tree being drawn; every draw overload reads its deleted state, type, number prefix
        ''' and layer lookups from here, so it must be set first.
        ''' </summary>
        Public Property tree As Tree
        ''' <summary>
        ''' Plot whose TreeNo tags every entity, hatch and text added for the tree.
        ''' </summary>
        Public Property plot As Tree.TreePlot
        ''' <summary>
        ''' Returns functionReturn unless it is Nothing, else current. Chained as x =
        ''' IsNull(draw(...), x), it keeps the most recent non-Nothing result: if the works layer
        ''' draws curve A and the scheme layer is skipped, A is returned.
        ''' </summary>
        Private Function IsNull(Of T)(functionReturn As T, current As T) As T
            If functionReturn Is Nothing Then
                Return current
            End If
            Return functionReturn
        End Function


        ''' <summary>Draw both the Canopy layer with the associated hatching layer if needed</summary>
        ''' <param name="points" type="List(Of Point3D)">A list of points on the tree</param>
        Public Function DrawCanopyAndHatch(points As List(Of Point3D)) As Curve
            Dim ansCurve As Curve = Nothing
            Dim layer = aE.Layer_Canopy
            Dim layerHatch = aE.Layer_CanopyHatch
            ' When the setting is on, groups of trees take their hatch layers from the group
            ' translator, while outline layers still come from Layer_Canopy.
            If aE.Settings.CADCanopyGroupHatchDifferent AndAlso tree.TreeType.IsGroupOfTrees Then layerHatch = aE.Layer_CanopyHatchGroup
            ' Status layers are drawn only for live trees, and each call may add its own copy of
            ' the outline, so one tree can yield several entities.
            If Not tree.IsDeleted Then
                ansCurve = IsNull(DrawCanopyAndHatch(points, layer.InspectionsLayer(tree), layerHatch.InspectionsLayer(tree)), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(points, layer.InspectionDueLayer(tree), layerHatch.InspectionDueLayer(tree)), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(points, layer.WorksLayer(tree), layerHatch.WorksLayer(tree)), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(points, layer.WorksDueLayer(tree), layerHatch.WorksDueLayer(tree)), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(points, layer.WorksInspectionsDueLayer(tree), layerHatch.WorksInspectionsDueLayer(tree)), ansCurve)
            End If
            ' The scheme layer is drawn whether or not the tree is deleted; unlike the trunk and
            ' text paths, no switch to Layer_Deleted happens here.
            ansCurve = IsNull(DrawCanopyAndHatch(points, layer.SchemeLayer(tree, False), layerHatch.SchemeLayer(tree, False)), ansCurve)
            Return ansCurve
        End Function

        ''' <summary>Draw both the Canopy layer with the associated hatching layer if needed</summary>
        ''' <param name="locations" type="List(Of LocationPoint)">A list of location points</param>
        ''' <param name="curved" type="Boolean">Draw the canopy as a spline or a polyline?</param>
        Public Function DrawCanopyAndHatch(locations As List(Of LocationPoint), curved As Boolean, cloud As Boolean)
            ' Same layer order as the point-list overload; the result is untyped because the
            ' overload below may return a cloud, a spline, a line or a polyline.
            Dim ansCurve = Nothing
            Dim layer = aE.Layer_Canopy
            Dim layerHatch = aE.Layer_CanopyHatch
            If aE.Settings.CADCanopyGroupHatchDifferent AndAlso tree.TreeType.IsGroupOfTrees Then layerHatch = aE.Layer_CanopyHatchGroup
            If Not tree.IsDeleted Then
                ansCurve = IsNull(DrawCanopyAndHatch(locations, layer.InspectionsLayer(tree), layerHatch.InspectionsLayer(tree), curved, cloud), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(locations, layer.InspectionDueLayer(tree), layerHatch.InspectionDueLayer(tree), curved, cloud), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(locations, layer.WorksLayer(tree), layerHatch.WorksLayer(tree), curved, cloud), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(locations, layer.WorksDueLayer(tree), layerHatch.WorksDueLayer(tree), curved, cloud), ansCurve)
                ansCurve = IsNull(DrawCanopyAndHatch(locations, layer.WorksInspectionsDueLayer(tree), layerHatch.WorksInspectionsDueLayer(tree), curved, cloud), ansCurve)
            End If
            ansCurve = IsNull(DrawCanopyAndHatch(locations, layer.SchemeLayer(tree, False), layerHatch.SchemeLayer(tree, False), curved, cloud), ansCurve)
            Return ansCurve
        End Function
        Private Function DrawCanopyAndHatch(points As List(Of Point3D), layer As LayerTranslator.LayerOutput, layerHatch As LayerTranslator.LayerOutput) As Curve
            ' The hatch layer is passed on only when the layer asks for hatching and the hatch
            ' translator gives a non-empty name; otherwise an empty hatch layer name is sent down.
            If layer.DoNotOutput Then
                Return Nothing
            ElseIf layer.DrawHatch AndAlso (Not String.IsNullOrEmpty(layerHatch.LayerName)) Then
                Return DrawCanopyAndHatch(points, layer.LayerName, layerHatch.LayerName)
            Else
                Return DrawCanopyAndHatch(points, layer.LayerName, "")
            End If
        End Function
        Private Function DrawCanopyAndHatch(locations As List(Of LocationPoint), layer As LayerTranslator.LayerOutput, layerHatch As LayerTranslator.LayerOutput, curved As Boolean, cloud As Boolean)
            ' Unlike the point-list variant, the hatch layer name is forwarded whenever DrawHatch
            ' is set, without checking that it is non-empty.
            If layer.DoNotOutput Then
                Return Nothing
            ElseIf layer.DrawHatch Then
                Return DrawCanopyAndHatch(locations, layer.LayerName, layerHatch.LayerName, curved, cloud)
            Else
                Return DrawCanopyAndHatch(locations, layer.LayerName, "", curved, cloud)
            End If
        End Function

        ''' <summary>Draw both the Canopy layer with the associated hatching layer if needed</summary>
        ''' <param name="points" type="List(Of Point3D)">A list of points on the tree</param>
        ''' <param name="layer" type="String">The Canopy Layer to draw on</param>
        ''' <param name="hatchLayer" type="String">The Hatch Layer to draw on</param>
        Private Function DrawCanopyAndHatch(points As List(Of Point3D), layer As String, hatchLayer As String) As Curve
            ' An empty layer name means nothing is drawn and Nothing is returned.
            If String.IsNullOrEmpty(layer) Then Return Nothing
            'Spline Creation
            Dim c = Curve.CubicSplineInterpolation(points, False)  ' Add True for Closed Line.
            ' Spline creation sits outside the Try; only scaling and adding the entity are
            ' guarded. A failure is logged with the tree's prefix and number, and execution still
            ' goes on to hatch and return the spline.
            Try
                KnotVectorExtender.Scale(c.KnotVector, c.Length)

                aE.AddEntity(tree, plot.TreeNo, c, layer, False)
            Catch ex As Exception
                EH.Log(New TreePlotException("Unable to draw canopy for tree " & tree.TreeNoPrefix & tree.TreeNo.ToString, ex))
            End Try

            ' A blank hatch pattern setting is replaced with ANSI31 and written back into
            ' aE.Settings, so later calls see it too.
            If String.IsNullOrWhiteSpace(aE.Settings.CADHatchName) Then
                aE.Settings.CADHatchName = "ANSI31"
            End If
            aE.AddHatching(c, Plane.XY, tree, plot, aE.Settings.CADHatchName, hatchLayer)
            Return c

        End Function

        ''' <summary>Draw both the Canopy layer with the associated hatching layer if needed</summary>
        ''' <param name="locations" type="List(Of LocationPoint)">A list of location points on the plan</param>
        ''' <param name="layer" type="String">The Canopy Layer to draw on</param>
        ''' <param name="hatchLayer" type="String">The Hatch Layer to draw on</param>
        ''' <param name="curved" type="Boolean">Draw the canopy as a spline or a polyline?</param>
        ''' <param name="cloud">Draw the canopy as a cloud?</param>
        Private Function DrawCanopyAndHatch(locations As List(Of LocationPoint), layer As String, hatchLayer As String, curved As Boolean, cloud As Boolean)
            If String.IsNullOrEmpty(layer) Then Return Nothing
            ' Each location is converted with Point3d(Nothing). Curved with three or more points
            ' gives a spline or cloud, exactly two points give a line, three or more uncurved
            ' points give a polyline, and fewer than two give Nothing.
            Dim points As New List(Of Point3D)
            For Each lc As LocationPoint In locations
                points.Add(lc.Point3d(Nothing))
            Next
            If curved And points.Count > 2 Then
                'Spline Creation
                Dim c = Curve.CubicSplineInterpolation(points, False)  ' Add True for Closed Line.
                KnotVectorExtender.Scale(c.KnotVector, c.Length)

                'The cloud approximation source is here
                'https://www.codeproject.com/Tips/1256022/Drawing-Clouds
                If cloud Then
                    ' Base bump half-width on the drawing; in millimetre drawings it becomes 300
                    ' units.
                    Dim offset As Double = 0.3 'mm on the drawing.

                    If aE.IsMillimetres Then offset = offset * 1000

                    ' Samples the spline at a spacing of twice the offset. Above 50 samples the
                    ' offset is stretched so resampling gives about 50: 120 samples at 0.6 spacing
                    ' give an offset of 0.3 × 120 / 50 = 0.72 and a spacing of 1.44, roughly 50
                    ' samples over the same length.
                    Dim pts = c.GetPointsByLength(offset * 2)
                    If pts.Length > 50 Then
                        offset = offset * pts.Length / 50
                        pts = c.GetPointsByLength(offset * 2)
                    End If
                    Dim subCurves = New List(Of ICurve)(pts.Length)

                    For i = 0 To pts.Length - 2
                        Dim p1 = pts(i)
                        Dim p2 = pts(i + 1)
                        ' Each arc is centred on the midpoint of its chord, so it is a half circle
                        ' with that chord as diameter, and the chained arcs form the scalloped
                        ' cloud outline.
                        subCurves.Add(New Arc(Plane.XY, (p1 + p2) / 2, p2, p1))

                    Next
                    Dim composite = New CompositeCurve(subCurves)
                    aE.AddEntity(tree, plot.TreeNo, composite, layer, False)
                    ' Cloud and spline outlines here are hatched with CADHatchGroupName, not the
                    ' CADHatchName used by the point-list overload.
                    aE.AddHatching(composite, Plane.XY, tree, plot, aE.Settings.CADHatchGroupName, hatchLayer)
                    Return composite
                Else
                    aE.AddEntity(tree, plot.TreeNo, c, layer, False)
                    aE.AddHatching(c, Plane.XY, tree, plot, aE.Settings.CADHatchGroupName, hatchLayer)
                    Return c
                End If
            ElseIf points.Count = 2 Then
                ' Two points give a plain line with weight 3 and no hatching; a curved request
                ' with only two points also ends here.
                Dim l As New Line(points(0), points(1))
                l.LineWeight = 3
                aE.AddEntity(tree, plot.TreeNo, l, layer, False)
                Return l
            ElseIf points.Count > 2 Then
                ''Offset so in the same block as the hatching and text
                If aE.preOffset Then
                    ' With preOffset, the points are rebuilt shifted by OriginOffset in X and Y,
                    ' dropping Z, and the same flag is passed to AddEntity.
                    points.Clear()
                    For Each lc As LocationPoint In locations
                        points.Add(New Point3D(lc.Point3d(Nothing).X + aE.OriginOffset.X, lc.Point3d(Nothing).Y + aE.OriginOffset.Y))
                    Next
                End If

                ' Polylines are added without hatching.
                Dim lp As New LinearPath(points)
                aE.AddEntity(tree, plot.TreeNo, lp, layer, aE.preOffset)
                Return lp
            End If
            ' Reached only with fewer than two points.
            Return Nothing

        End Function

        ''' <summary>Draw both the Trunk layer with the hatching layer if needed</summary>
        Public Function DrawTrunkAndHatch(radius As Double) As Circle
            ' Same layer order as the canopy: status layers for live trees, then the scheme layer,
            ' returning the last circle drawn.
            Dim ansCircle As Circle = Nothing
            If Not tree.IsDeleted Then
                ansCircle = IsNull(DrawTrunkAndHatch(radius, aE.Layer_Trunk.InspectionsLayer(tree)), ansCircle)
                ansCircle = IsNull(DrawTrunkAndHatch(radius, aE.Layer_Trunk.InspectionDueLayer(tree)), ansCircle)
                ansCircle = IsNull(DrawTrunkAndHatch(radius, aE.Layer_Trunk.WorksLayer(tree)), ansCircle)
                ansCircle = IsNull(DrawTrunkAndHatch(radius, aE.Layer_Trunk.WorksDueLayer(tree)), ansCircle)
                ansCircle = IsNull(DrawTrunkAndHatch(radius, aE.Layer_Trunk.WorksInspectionsDueLayer(tree)), ansCircle)
            End If
            ' For the scheme pass, a deleted tree goes to Layer_Deleted for both outline and
            ' hatch; otherwise outline and hatch come from separate translators.
            Dim layer As String = aE.Layer_Trunk.SchemeLayer(tree, False)
            Dim layerHatch As String = aE.Layer_TrunkHatch.SchemeLayer(tree, False)
            If tree.IsDeleted Then
                layer = aE.Layer_Deleted
                layerHatch = aE.Layer_Deleted
            End If
            ansCircle = IsNull(DrawTrunkAndHatch(radius, layer, layerHatch), ansCircle)
            Return ansCircle
        End Function
        ''' <summary>
        ''' A status-layer trunk hatches on its own outline layer when DrawHatch is set, since only
        ''' Layer_Trunk is consulted here.
        ''' </summary>
        Private Function DrawTrunkAndHatch(radius As Double, layer As LayerTranslator.LayerOutput) As Circle
            If layer.DoNotOutput Then
                Return Nothing
            ElseIf layer.DrawHatch Then
                Return DrawTrunkAndHatch(radius, layer.LayerName, layer.LayerName)
            Else
                Return DrawTrunkAndHatch(radius, layer.LayerName, "")
            End If
        End Function
        Private Function DrawTrunkAndHatch(radius As Double, layer As String, hatchLayer As String) As Circle
            If String.IsNullOrEmpty(layer) Then Return Nothing
            ' TrunkHatch is reset only when a trunk is drawn. After the public call it holds the
            ' hatch of the last trunk drawn.
            TrunkHatch = Nothing
            If String.IsNullOrEmpty(layer) Then Return Nothing
            ' The circle lies on drawingPlane, centred at its origin, while its hatch is built on
            ' Plane.XY with the CADHatchTrunkName pattern.
            Dim c = New Circle(drawingPlane, drawingPlane.Origin, radius)
            aE.AddEntity(tree, plot.TreeNo, c, layer, False)
            TrunkHatch = aE.AddHatching(c, Plane.XY, tree, plot, aE.Settings.CADHatchTrunkName, hatchLayer)
            Return c

        End Function

        ''' <summary>Draw both the Text with the hatching layer if needed</summary>
        Public Sub DrawText(textPoint As Point3D, text As String, fontHeight As Double, layer As LayerTranslator)
            ' Empty text draws nothing on any layer; the string overload below does not make this
            ' check itself.
            If String.IsNullOrEmpty(text) Then Return
            If Not tree.IsDeleted Then
                DrawText(textPoint, text, fontHeight, layer.InspectionsLayer(tree))
                DrawText(textPoint, text, fontHeight, layer.InspectionDueLayer(tree))
                DrawText(textPoint, text, fontHeight, layer.WorksLayer(tree))
                DrawText(textPoint, text, fontHeight, layer.WorksDueLayer(tree))
                DrawText(textPoint, text, fontHeight, layer.WorksInspectionsDueLayer(tree))
            End If
            ' Deleted trees get their text on Layer_Deleted instead of the scheme layer.
            Dim textLayer As String = layer.SchemeLayer(tree, False)
            If tree.IsDeleted Then
                textLayer = aE.Layer_Deleted
            End If
            DrawText(textPoint, text, fontHeight, textLayer)
        End Sub
        Public Sub DrawText(textPoint As Point3D, text As String, fontHeight As Double, layer As LayerTranslator.LayerOutput)
            ' Layers marked DoNotOutput get no text.
            If layer.DoNotOutput Then
                Return
            End If
            DrawText(textPoint, text, fontHeight, layer.LayerName)
        End Sub
        Public Sub DrawText(textPoint As Point3D, text As String, fontHeight As Double, layer As String)
            If String.IsNullOrEmpty(layer) Then
                Return
            End If
            ' Every label uses the tree-number text style from settings, whichever translator
            ' chose the layer.
            aE.AddText(tree, plot.TreeNo, layer, textPoint, text, fontHeight, aE.Settings.CADTextStyleTreeNo)

        End Sub

        ''' <summary>
        ''' Hatch of the most recent trunk; only the string DrawTrunkAndHatch overload sets it.
        ''' </summary>
        Public Property TrunkHatch As Hatch
    End Class

    ''' <summary>
    ''' Wraps a drawing failure in a message built by the caller, so EH.Log receives both the tree
    ''' context and the original exception.
    ''' </summary>
    Private Class TreePlotException
        Inherits ApplicationException
        ' Constructor supplies the custom message (error number and type) and references the inner exception object.
        Public Sub New(ByVal message As String, ByVal ex As Exception)
            MyBase.New(message, ex)
        End Sub
    End Class

    Public Enum FurthestDirection
        North
        East
        South
        West
    End Enum

    ''' <summary>
    ''' Value type, so each assignment copies X and Y.
    ''' </summary>
    Public Structure XYPoint
        Public X As Double
        Public Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

End Class
''' <summary>
''' Plain holder for a circle's centre and radius, with no behaviour of its own.
''' </summary>
Public Class ICircle
    Public Property X As Double
    Public Property Y As Double
    Public Property Radius As Double
End Class


Public Class arbEvolveViewportLayout
    Inherits Model
    ''' <summary>
    ''' Must be assigned before the first mouse press, because OnMouseDown dereferences it.
    ''' </summary>
    Public aEDrawing As aEDrawing
    Protected Overrides Sub OnMouseDown(e As MouseButtonEventArgs)
        ' ActiveAction is true whenever the model is in any action mode other than None, and it is
        ' set before the base handler processes the press.
        aEDrawing.ActiveAction = ActionMode <> ActionType.None
        MyBase.OnMouseDown(e)
    End Sub
End Class

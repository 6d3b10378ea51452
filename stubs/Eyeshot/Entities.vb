' Stand-in for the devDept Eyeshot CAD control (which can't be had here): drawing entities. Each keeps its
' defining points, so boxes, moves and lengths are real; curves are taken as polylines through their points.
Imports devDept.Geometry

Namespace devDept.Eyeshot.Entities

    Public Class Entity
        Implements IDisposable

        ''' <summary>Defining points, owned by the entity; Translate and Transform move them.</summary>
        Friend P As Point3D() = {}
        ''' <summary>Extent around the points, e.g. a circle's radius.</summary>
        Friend R As Double

        Public Property Visible As Boolean = True
        Public Property Selected As Boolean
        Public Property LayerName As String = "0"
        Public Property Color As System.Drawing.Color
        Public Property ColorMethod As colorMethodType
        Public Property LineWeight As Single = 1
        Public Property LineWeightMethod As colorMethodType
        Public Property GroupIndex As Integer = -1
        Public Property RegenMode As regenType

        Friend Sub SetPoints(ParamArray pts As Point3D())
            P = Array.ConvertAll(pts, Function(q) New Point3D(q.X, q.Y, q.Z))
        End Sub

        Public ReadOnly Property Vertices As Point3D()
            Get
                Return P
            End Get
        End Property

        ''' <summary>Nothing for an entity without geometry.</summary>
        Public ReadOnly Property BoxMin As Point3D
            Get
                If P.Length = 0 Then Return Nothing
                Return New Point3D(P.Min(Function(q) q.X) - R, P.Min(Function(q) q.Y) - R, P.Min(Function(q) q.Z))
            End Get
        End Property

        Public ReadOnly Property BoxMax As Point3D
            Get
                If P.Length = 0 Then Return Nothing
                Return New Point3D(P.Max(Function(q) q.X) + R, P.Max(Function(q) q.Y) + R, P.Max(Function(q) q.Z))
            End Get
        End Property

        Public ReadOnly Property BoxSize As Vector3D
            Get
                If P.Length = 0 Then Return Nothing
                Return Vector3D.Subtract(BoxMax, BoxMin)
            End Get
        End Property

        Public Sub Translate(dx As Double, dy As Double, dz As Double)
            Transform(Matrix4D.Translation(dx, dy, dz))
        End Sub

        Public Sub Translate(v As Vector3D)
            Translate(v.X, v.Y, v.Z)
        End Sub

        Public Sub Transform(m As Matrix4D)
            For Each q In P
                m.Apply(q)
            Next
        End Sub

        ''' <summary>Nothing is tessellated here, so there is nothing to regenerate.</summary>
        Public Sub Regen(tolerance As Double)
        End Sub

        Public Function Clone() As Object
            Dim e = DirectCast(MemberwiseClone(), Entity)
            e.SetPoints(P)
            Return e
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ''' <summary>Points spanning the entity, for hatches, regions and composite curves built on it.</summary>
        Friend Function Outline() As Point3D()
            If R = 0 Then Return P
            Return {BoxMin, BoxMax}
        End Function

        Friend ReadOnly Property PathLength As Double
            Get
                Return Enumerable.Range(1, Math.Max(P.Length - 1, 0)).Sum(Function(i) P(i).DistanceTo(P(i - 1)))
            End Get
        End Property

        ''' <summary>A copy with each point moved sideways by d, to the right of the direction of travel.</summary>
        Friend Function OffsetCopy(d As Double) As Entity
            Dim e = DirectCast(Clone(), Entity), n = P.Length - 1
            For i = 0 To n
                Dim a = P(Math.Max(i - 1, 0)), b = P(Math.Min(i + 1, n))
                Dim tx = b.X - a.X, ty = b.Y - a.Y, l = Math.Sqrt(tx * tx + ty * ty)
                If l > 0 Then e.P(i).X += ty / l * d : e.P(i).Y -= tx / l * d
            Next
            Return e
        End Function
    End Class

    Public Class EntityList
        Inherits List(Of Entity)

        Public Overloads Sub Add(entity As Entity, layerName As String)
            entity.LayerName = layerName
            Add(entity)
        End Sub

        Public Overloads Sub Add(entity As Entity, color As System.Drawing.Color)
            entity.Color = color
            entity.ColorMethod = colorMethodType.byEntity
            Add(entity)
        End Sub

        ''' <summary>Nothing is tessellated here, so there is nothing to regenerate.</summary>
        Public Sub Regen()
        End Sub

        Public Sub RegenAllCurved(tolerance As Double, angle As Double, Optional options As Object = Nothing)
        End Sub
    End Class

    Public Class Line
        Inherits Entity
        Implements ICurve

        Public Sub New(p1 As Point3D, p2 As Point3D)
            SetPoints(p1, p2)
        End Sub

        Public Sub New(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            Me.New(New Point3D(x1, y1), New Point3D(x2, y2))
        End Sub

        Public Sub New(plane As Plane, p1 As Point3D, p2 As Point3D)
            Me.New(p1, p2)
        End Sub

        Public ReadOnly Property Length As Double
            Get
                Return PathLength
            End Get
        End Property
    End Class

    Public Class Circle
        Inherits Entity
        Implements ICurve

        ''' <summary>
        ''' The plane is ignored, so the circle always lies parallel to XY here; Eyeshot builds it
        ''' in the given plane.
        ''' </summary>
        Public Sub New(plane As Plane, center As Point3D, radius As Double)
            SetPoints(center)
            R = radius
        End Sub

        Public Sub New(x As Double, y As Double, z As Double, radius As Double)
            Me.New(Nothing, New Point3D(x, y, z), radius)
        End Sub

        Public ReadOnly Property Center As Point3D
            Get
                Return P(0)
            End Get
        End Property
    End Class

    ''' <summary>Kept as 17 points along the arc, running anticlockwise from start to end.</summary>
    Public Class Arc
        Inherits Entity
        Implements ICurve

        Public Sub New(center As Point3D, radius As Double, startAngle As Double, endAngle As Double)
            If endAngle < startAngle Then endAngle += 2 * Math.PI
            P = Enumerable.Range(0, 17).Select(Function(i) New Point3D(center.X + radius * Math.Cos(startAngle + (endAngle - startAngle) * i / 16),
                                                                    center.Y + radius * Math.Sin(startAngle + (endAngle - startAngle) * i / 16), center.Z)).ToArray()
        End Sub

        Public Sub New(plane As Plane, center As Point3D, startPoint As Point3D, endPoint As Point3D)
            Me.New(center, center.DistanceTo(startPoint), Math.Atan2(startPoint.Y - center.Y, startPoint.X - center.X), Math.Atan2(endPoint.Y - center.Y, endPoint.X - center.X))
        End Sub
    End Class

    Public Class Curve
        Inherits Entity
        Implements ICurve

        ''' <summary>The through points' chord-length parameters, from 0 to 1.</summary>
        Public Property KnotVector As Double()

        Public Shared Function CubicSplineInterpolation(points As IList(Of Point3D), closed As Boolean) As Curve
            Dim c As New Curve
            c.SetPoints(If(closed, points.Concat({points(0)}), points).ToArray())
            Dim k(c.P.Length - 1) As Double
            For i = 1 To k.Length - 1
                k(i) = k(i - 1) + c.P(i).DistanceTo(c.P(i - 1))
            Next
            c.KnotVector = k.Select(Function(v) v / k.Last()).ToArray()
            Return c
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return PathLength
            End Get
        End Property

        ''' <summary>Points every step along the curve from its start, and its end point.</summary>
        Public Function GetPointsByLength(stepLength As Double) As Point3D()
            Dim res As New List(Of Point3D), s As Double = 0, total = Length
            Do
                res.Add(PointAt(Math.Min(s, total)))
                s += stepLength
            Loop While s < total + stepLength AndAlso total > 0
            Return res.ToArray()
        End Function

        Private Function PointAt(s As Double) As Point3D
            For i = 1 To P.Length - 1
                Dim a = P(i - 1), b = P(i), l = a.DistanceTo(b)
                If s <= l OrElse i = P.Length - 1 Then
                    Dim t = If(l = 0, 0, Math.Min(s / l, 1))
                    Return New Point3D(a.X + (b.X - a.X) * t, a.Y + (b.Y - a.Y) * t, a.Z + (b.Z - a.Z) * t)
                End If
                s -= l
            Next
            Return New Point3D(P(0).X, P(0).Y, P(0).Z)
        End Function

        Public Function Offset(amount As Double, axis As Vector3D) As Curve
            ' The axis is ignored and the result is the same polyline with each point shifted
            ' sideways, not a curve kept at a constant distance as Eyeshot's offset gives.
            Return DirectCast(OffsetCopy(amount), Curve)
        End Function
    End Class

    Public Class CompositeCurve
        Inherits Entity
        Implements ICurve

        Public Sub New(curves As IEnumerable(Of ICurve))
            SetPoints(curves.SelectMany(Function(c) DirectCast(c, Entity).Outline()).ToArray())
        End Sub

        Public Function Offset(amount As Double, flag As Boolean) As CompositeCurve
            ' The flag is ignored and the joined outline points are shifted one by one, with no
            ' trimming or joining at the corners between the pieces.
            Return DirectCast(OffsetCopy(amount), CompositeCurve)
        End Function
    End Class

    Public Class LinearPath
        Inherits Entity

        Public Sub New(points As IEnumerable(Of Point3D))
            SetPoints(points.ToArray())
        End Sub
    End Class

    Public Class Hatch
        Inherits Entity

        Public Property PatternName As String
        Public Property PatternAngle As Double
        Public Property PatternScale As Double

        Public Sub New(patternName As String, boundary As ICurve, plane As Plane)
            Me.PatternName = patternName
            SetPoints(DirectCast(boundary, Entity).Outline())
        End Sub
    End Class

    Public Class Region
        Inherits Entity

        Private Sub New()
        End Sub

        Public Sub New(boundary As ICurve, plane As Plane)
            SetPoints(DirectCast(boundary, Entity).Outline())
        End Sub

        Public Shared Function CreateEllipse(plane As Plane, radiusX As Double, radiusY As Double) As Region
            Dim o = plane.Origin, e As New Region
            e.SetPoints(New Point3D(o.X - radiusX, o.Y - radiusY, o.Z), New Point3D(o.X + radiusX, o.Y + radiusY, o.Z))
            Return e
        End Function
    End Class

    Public Class Text
        Inherits Entity

        Public Property TextString As String

        ''' <summary>
        ''' The height is dropped and the box is the insertion point alone, so picking and
        ''' zoom-to-fit treat the text as a point; in Eyeshot the box spans the drawn glyphs.
        ''' </summary>
        Public Sub New(insertionPoint As Point3D, textString As String, height As Double)
            SetPoints(insertionPoint)
            Me.TextString = textString
        End Sub
    End Class

    Public Class MultilineText
        Inherits Entity

        Public Property StyleName As String

        Public Sub New(insertionPoint As Point3D, textString As String, width As Double, height As Double, lineSpacing As Double)
            ' Only the insertion point is kept here, and the text, width, height and spacing are
            ' dropped, while Eyeshot's entity keeps its text and its box spans the laid-out lines.
            SetPoints(insertionPoint)
        End Sub
    End Class

    Public Class Leader
        Inherits Entity

        Public Property ArrowheadSize As Double

        Public Sub New(plane As Plane, vertices As Point3D())
            SetPoints(vertices)
        End Sub

        Public ReadOnly Property LastPoint As Point3D
            Get
                Return P(P.Length - 1)
            End Get
        End Property
    End Class

    Public Class Dimension
        Inherits Entity

        Public Property ArrowheadSize As Double
    End Class

    Public Class BlockReference
        Inherits Entity

        Public Property BlockName As String
        ''' <summary>
        ''' This is not among the entity's points, so Translate and Transform leave it in place here
        ''' and the reference has no box; in Eyeshot, moving a block reference moves its insertion
        ''' point.
        ''' </summary>
        Public Property InsertionPoint As Point3D
    End Class

    Public Class Attribute
        Inherits Entity
    End Class

    Public Class Point
        Inherits Entity
    End Class

End Namespace

' Stand-in for the devDept Eyeshot CAD control (which can't be had here): geometry types, with real arithmetic.

Namespace devDept.Geometry

    Public Class Point3D
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double, Optional z As Double = 0)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function DistanceTo(p As Point3D) As Double
            Return Math.Sqrt((X - p.X) ^ 2 + (Y - p.Y) ^ 2 + (Z - p.Z) ^ 2)
        End Function

        Public Shared Operator +(a As Point3D, b As Point3D) As Point3D
            Return New Point3D(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
        End Operator

        Public Shared Operator /(a As Point3D, d As Double) As Point3D
            Return New Point3D(a.X / d, a.Y / d, a.Z / d)
        End Operator

        ''' <summary>Equal coordinates; Nothing equals only Nothing.</summary>
        Public Shared Operator =(a As Point3D, b As Point3D) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
        End Operator

        Public Shared Operator <>(a As Point3D, b As Point3D) As Boolean
            Return Not a = b
        End Operator
    End Class

    Public Class Vector3D
        Inherits Point3D

        Public Sub New(x As Double, y As Double, z As Double)
            MyBase.New(x, y, z)
        End Sub

        Public Shared ReadOnly Property AxisX As Vector3D
            Get
                Return New Vector3D(1, 0, 0)
            End Get
        End Property

        Public Shared ReadOnly Property AxisZ As Vector3D
            Get
                Return New Vector3D(0, 0, 1)
            End Get
        End Property

        Public Shared Function Cross(a As Vector3D, b As Vector3D) As Vector3D
            Return New Vector3D(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
        End Function

        ''' <summary>The vector from b to a.</summary>
        Public Shared Function Subtract(a As Point3D, b As Point3D) As Vector3D
            Return New Vector3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
        End Function
    End Class

    ''' <summary>Only the origin is kept: every plane used here is parallel to XY.</summary>
    Public Class Plane
        Public Property Origin As Point3D = New Point3D

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The xAxis and yAxis arguments are ignored here, so the plane always stays parallel to
        ''' XY; an Eyeshot plane built this way takes its orientation from those axes.
        ''' </summary>
        Public Sub New(origin As Point3D, xAxis As Vector3D, yAxis As Vector3D)
            Me.Origin = New Point3D(origin.X, origin.Y, origin.Z)
        End Sub

        Public Shared ReadOnly Property XY As Plane
            Get
                Return New Plane
            End Get
        End Property
    End Class

    Public Class Matrix4D
        Private ReadOnly m(3, 3) As Double

        Public Shared Function Translation(dx As Double, dy As Double, dz As Double) As Matrix4D
            Dim t As New Matrix4D
            For i = 0 To 3
                t.m(i, i) = 1
            Next
            t.m(0, 3) = dx
            t.m(1, 3) = dy
            t.m(2, 3) = dz
            Return t
        End Function

        ''' <summary>Transforms p in place.</summary>
        Friend Sub Apply(p As Point3D)
            Dim x = p.X, y = p.Y, z = p.Z
            p.X = m(0, 0) * x + m(0, 1) * y + m(0, 2) * z + m(0, 3)
            p.Y = m(1, 0) * x + m(1, 1) * y + m(1, 2) * z + m(1, 3)
            p.Z = m(2, 0) * x + m(2, 1) * y + m(2, 2) * z + m(2, 3)
        End Sub
    End Class

    Public Interface ICurve
    End Interface

End Namespace

Namespace devDept.Graphics

    Public Class RenderContextUtility
        Public Shared Function ConvertPoint(p As System.Windows.Point) As System.Drawing.Point
            Return New System.Drawing.Point(CInt(p.X), CInt(p.Y))
        End Function
    End Class

End Namespace

' Plain holders that pair a TreeLocation with 2D geometry: a point, a circle with a radius, or a
' line between two points. Each converts its Windows points to 3D points built from X and Y.
Imports System.Windows
Imports devDept.Geometry

Public Class LocationPoint
    Public Point As Point
    Public Location As TreeLocation

    Public Function Point3d(Optional plane As Plane = Nothing) As Point3D
        If plane Is Nothing Then
            Return New Point3D(Point.X, Point.Y)
        Else
            ' Subtracting the plane's origin expresses the point relative to that plane.
            Return New Point3D(Point.X - plane.Origin.X, Point.Y - plane.Origin.Y)
        End If
    End Function
End Class

Public Class LocationCircle
    Public Property Point1 As Point
    Public Property Location As TreeLocation
    Public Property Radius As Double

    Public Function Point3d1() As Point3D
        Return New Point3D(Point1.X, Point1.Y)
    End Function

End Class

Public Class LocationLine
    Public Property Point1 As Point
    Public Property Point2 As Point
    Public Property Location As TreeLocation
    Public Function Point3d1() As Point3D
        Return New Point3D(Point1.X, Point1.Y)
    End Function
    Public Function Point3d2() As Point3D
        Return New Point3D(Point2.X, Point2.Y)
    End Function
End Class

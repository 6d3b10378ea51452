Imports System.Device.Location

''' <summary>
''' Converts WGS84 latitude, longitude and ellipsoid height to the Ordnance Survey national grid
''' (OSGB36): a Helmert transformation from WGS84 to the Airy 1830 ellipsoid, then the Transverse
''' Mercator projection, by the formulas Ordnance Survey publishes. Accurate to a few metres.
''' </summary>
Public Class NMEA2OSG
    Public Event NorthingEastingReceived(northing As Double, easting As Double, latitude As Double, longitude As Double, height As Double)
    Public Event NatGridRefReceived(gridRef As String)

    ''' <summary>OSGB36 latitude and longitude, in degrees, of the last conversion.</summary>
    Public Property dLatitude As Double
    Public Property dLongitude As Double

    Public Class NorthEasting
        Public Property North As Double
        Public Property East As Double
        ''' <summary>Grid reference to the metre, e.g. "TQ 30080 80986"; "" off the grid.</summary>
        Public Property OSGB As String
    End Class

    ''' <summary>
    ''' Takes NmeaInterpreter positions ("5130.1234N", "00007.5678W") and raises the grid position.
    ''' </summary>
    Public Function ParseNMEA(latitude As String, longitude As String, height As Double) As Boolean
        If latitude Is Nothing OrElse longitude Is Nothing OrElse latitude.Length < 5 OrElse longitude.Length < 6 Then Return False
        Dim lat = NmeaDegrees(latitude), lon = NmeaDegrees(longitude)
        Dim ne = ParseNMEAToOSGB(lat, lon, height)
        RaiseEvent NorthingEastingReceived(ne.North, ne.East, lat, lon, height)
        RaiseEvent NatGridRefReceived(ne.OSGB)
        Return True
    End Function

    ''' <summary>"ddmm.mmmm" or "dddmm.mmmm" and a hemisphere letter to signed degrees.</summary>
    Private Shared Function NmeaDegrees(value As String) As Double
        Dim dm = Val(value.Substring(0, value.Length - 1))
        Dim deg = Math.Floor(dm / 100) + (dm - Math.Floor(dm / 100) * 100) / 60
        If value.EndsWith("S") OrElse value.EndsWith("W") Then Return -deg
        Return deg
    End Function

    ''' <summary>Nothing when the location is unknown.</summary>
    Public Function ParseNMEAToOSGB(location As GeoCoordinate) As NorthEasting
        If location Is Nothing OrElse location.IsUnknown Then Return Nothing
        Return ParseNMEAToOSGB(location.Latitude, location.Longitude, If(Double.IsNaN(location.Altitude), 0, location.Altitude))
    End Function

    Public Function ParseNMEAToOSGB(latitude As Double, longitude As Double, height As Double) As NorthEasting
        ' WGS84 ellipsoid to earth-centred cartesian
        Const aW = 6378137.0, bW = 6356752.3142
        Dim e2W = 1 - bW * bW / (aW * aW)
        Dim phiW = Rad(latitude), lamW = Rad(longitude)
        Dim nuW = aW / Math.Sqrt(1 - e2W * Math.Sin(phiW) ^ 2)
        Dim x1 = (nuW + height) * Math.Cos(phiW) * Math.Cos(lamW)
        Dim y1 = (nuW + height) * Math.Cos(phiW) * Math.Sin(lamW)
        Dim z1 = ((1 - e2W) * nuW + height) * Math.Sin(phiW)

        ' Helmert transformation WGS84 to OSGB36: shifts in metres, scale in ppm, rotations in seconds
        Const tx = -446.448, ty = 125.157, tz = -542.06, sc = 20.4894 * 0.000001
        Dim rx = Rad(-0.1502 / 3600), ry = Rad(-0.247 / 3600), rz = Rad(-0.8421 / 3600)
        Dim x2 = tx + (1 + sc) * x1 - rz * y1 + ry * z1
        Dim y2 = ty + rz * x1 + (1 + sc) * y1 - rx * z1
        Dim z2 = tz - ry * x1 + rx * y1 + (1 + sc) * z1

        ' Cartesian to latitude and longitude on Airy 1830, iterating on latitude
        Const a = 6377563.396, b = 6356256.909
        Dim e2 = 1 - b * b / (a * a)
        Dim p = Math.Sqrt(x2 * x2 + y2 * y2)
        Dim phi = Math.Atan2(z2, p * (1 - e2))
        For k = 1 To 10
            phi = Math.Atan2(z2 + e2 * a / Math.Sqrt(1 - e2 * Math.Sin(phi) ^ 2) * Math.Sin(phi), p)
        Next
        Dim lam = Math.Atan2(y2, x2)
        dLatitude = phi * 180 / Math.PI
        dLongitude = lam * 180 / Math.PI

        ' Transverse Mercator: true origin 49°N 2°W, false origin 400 km west and 100 km north
        Const F0 = 0.9996012717, N0 = -100000.0, E0 = 400000.0
        Dim phi0 = Rad(49), lam0 = Rad(-2)
        Dim n = (a - b) / (a + b)
        Dim sinP = Math.Sin(phi), cosP = Math.Cos(phi), tan2 = Math.Tan(phi) ^ 2
        Dim nu = a * F0 / Math.Sqrt(1 - e2 * sinP * sinP)
        Dim rho = a * F0 * (1 - e2) / Math.Pow(1 - e2 * sinP * sinP, 1.5)
        Dim eta2 = nu / rho - 1
        Dim dP = phi - phi0, sP = phi + phi0
        Dim m = b * F0 * ((1 + n + 5 / 4 * n ^ 2 + 5 / 4 * n ^ 3) * dP -
                          (3 * n + 3 * n ^ 2 + 21 / 8 * n ^ 3) * Math.Sin(dP) * Math.Cos(sP) +
                          (15 / 8 * n ^ 2 + 15 / 8 * n ^ 3) * Math.Sin(2 * dP) * Math.Cos(2 * sP) -
                          35 / 24 * n ^ 3 * Math.Sin(3 * dP) * Math.Cos(3 * sP))
        Dim t1 = m + N0
        Dim t2 = nu / 2 * sinP * cosP
        Dim t3 = nu / 24 * sinP * cosP ^ 3 * (5 - tan2 + 9 * eta2)
        Dim t3A = nu / 720 * sinP * cosP ^ 5 * (61 - 58 * tan2 + tan2 ^ 2)
        Dim t4 = nu * cosP
        Dim t5 = nu / 6 * cosP ^ 3 * (nu / rho - tan2)
        Dim t6 = nu / 120 * cosP ^ 5 * (5 - 18 * tan2 + tan2 ^ 2 + 14 * eta2 - 58 * tan2 * eta2)
        Dim dL = lam - lam0
        Dim ne As New NorthEasting With {
            .North = t1 + t2 * dL ^ 2 + t3 * dL ^ 4 + t3A * dL ^ 6,
            .East = E0 + t4 * dL + t5 * dL ^ 3 + t6 * dL ^ 5}
        ne.OSGB = GridRef(ne.East, ne.North)
        Return ne
    End Function

    ''' <summary>Two letters for the 100 km square (no "I"), then easting and northing within it.</summary>
    Private Shared Function GridRef(east As Double, north As Double) As String
        Dim e100k = CInt(Math.Floor(east / 100000)), n100k = CInt(Math.Floor(north / 100000))
        If e100k < 0 OrElse e100k > 6 OrElse n100k < 0 OrElse n100k > 12 Then Return ""
        Const letters = "ABCDEFGHJKLMNOPQRSTUVWXYZ"
        Dim l1 = (19 - n100k) - (19 - n100k) Mod 5 + (e100k + 10) \ 5
        Dim l2 = ((19 - n100k) * 5) Mod 25 + e100k Mod 5
        Return letters(l1) & letters(l2) & " " & (Math.Floor(east) Mod 100000).ToString("00000") & " " & (Math.Floor(north) Mod 100000).ToString("00000")
    End Function

    Private Shared Function Rad(degrees As Double) As Double
        Return degrees * Math.PI / 180
    End Function
End Class

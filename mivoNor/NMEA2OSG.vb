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
        Dim ll = FromCartesian(Helmert(ToCartesian(Rad(latitude), Rad(longitude), height, WGS84), 1), Airy)
        dLatitude = ll.Latitude
        dLongitude = ll.Longitude

        ' Transverse Mercator on Airy 1830
        Dim phi = Rad(ll.Latitude), e2 = Airy.ecc
        Dim sinP = Math.Sin(phi), cosP = Math.Cos(phi), tan2 = Math.Tan(phi) ^ 2
        Dim nu = Airy.maj * F0 / Math.Sqrt(1 - e2 * sinP * sinP)
        Dim rho = Airy.maj * F0 * (1 - e2) / Math.Pow(1 - e2 * sinP * sinP, 1.5)
        Dim eta2 = nu / rho - 1
        Dim t1 = MeridionalArc(phi) + N0
        Dim t2 = nu / 2 * sinP * cosP
        Dim t3 = nu / 24 * sinP * cosP ^ 3 * (5 - tan2 + 9 * eta2)
        Dim t3A = nu / 720 * sinP * cosP ^ 5 * (61 - 58 * tan2 + tan2 ^ 2)
        Dim t4 = nu * cosP
        Dim t5 = nu / 6 * cosP ^ 3 * (nu / rho - tan2)
        Dim t6 = nu / 120 * cosP ^ 5 * (5 - 18 * tan2 + tan2 ^ 2 + 14 * eta2 - 58 * tan2 * eta2)
        Dim dL = Rad(ll.Longitude) - Lam0
        Dim ne As New NorthEasting With {
            .North = t1 + t2 * dL ^ 2 + t3 * dL ^ 4 + t3A * dL ^ 6,
            .East = E0 + t4 * dL + t5 * dL ^ 3 + t6 * dL ^ 5}
        ne.OSGB = GridRef(ne.East, ne.North)
        Return ne
    End Function

    Friend Shared ReadOnly Airy As New RefEll(6377563.396, 6356256.909)
    Friend Shared ReadOnly WGS84 As New RefEll(6378137.0, 6356752.3142)
    ''' <summary>Grid projection: scale, false origin, true origin 49°N 2°W.</summary>
    Friend Const F0 = 0.9996012717, N0 = -100000.0, E0 = 400000.0, Phi0 = 49 * Math.PI / 180, Lam0 = -2 * Math.PI / 180

    ''' <summary>Earth-centred x, y, z of a latitude and longitude in radians and a height.</summary>
    Friend Shared Function ToCartesian(phi As Double, lam As Double, height As Double, ell As RefEll) As Double()
        Dim nu = ell.maj / Math.Sqrt(1 - ell.ecc * Math.Sin(phi) ^ 2)
        Return {(nu + height) * Math.Cos(phi) * Math.Cos(lam), (nu + height) * Math.Cos(phi) * Math.Sin(lam), ((1 - ell.ecc) * nu + height) * Math.Sin(phi)}
    End Function

    ''' <summary>
    ''' Helmert transformation WGS84 to OSGB36 (direction 1) or back (-1): shifts in metres, scale
    ''' in ppm, rotations in seconds.
    ''' </summary>
    Friend Shared Function Helmert(p As Double(), direction As Integer) As Double()
        Dim tx = -446.448 * direction, ty = 125.157 * direction, tz = -542.06 * direction, sc = 20.4894 * 0.000001 * direction
        Dim rx = Rad(-0.1502 / 3600) * direction, ry = Rad(-0.247 / 3600) * direction, rz = Rad(-0.8421 / 3600) * direction
        Return {tx + (1 + sc) * p(0) - rz * p(1) + ry * p(2),
                ty + rz * p(0) + (1 + sc) * p(1) - rx * p(2),
                tz - ry * p(0) + rx * p(1) + (1 + sc) * p(2)}
    End Function

    ''' <summary>Latitude and longitude in degrees of an earth-centred point, iterating on latitude.</summary>
    Friend Shared Function FromCartesian(p As Double(), ell As RefEll) As LatLon
        Dim r = Math.Sqrt(p(0) * p(0) + p(1) * p(1))
        Dim phi = Math.Atan2(p(2), r * (1 - ell.ecc))
        For k = 1 To 10
            phi = Math.Atan2(p(2) + ell.ecc * ell.maj / Math.Sqrt(1 - ell.ecc * Math.Sin(phi) ^ 2) * Math.Sin(phi), r)
        Next
        Return New LatLon(phi * 180 / Math.PI, Math.Atan2(p(1), p(0)) * 180 / Math.PI)
    End Function

    ''' <summary>Meridional arc on Airy 1830, scaled by F0, from the true origin to latitude phi.</summary>
    Friend Shared Function MeridionalArc(phi As Double) As Double
        Dim b = Airy.min, n = (Airy.maj - b) / (Airy.maj + b)
        Dim dP = phi - Phi0, sP = phi + Phi0
        Return b * F0 * ((1 + n + 5 / 4 * n ^ 2 + 5 / 4 * n ^ 3) * dP -
                         (3 * n + 3 * n ^ 2 + 21 / 8 * n ^ 3) * Math.Sin(dP) * Math.Cos(sP) +
                         (15 / 8 * n ^ 2 + 15 / 8 * n ^ 3) * Math.Sin(2 * dP) * Math.Cos(2 * sP) -
                         35 / 24 * n ^ 3 * Math.Sin(3 * dP) * Math.Cos(3 * sP))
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

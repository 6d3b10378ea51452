''' <summary>
''' Ordnance Survey national grid (OSGB36) easting and northing to WGS84 latitude and longitude in
''' degrees: the inverse Transverse Mercator on Airy 1830, then the Helmert transformation OSGB36
''' to WGS84, by the formulas Ordnance Survey publishes (the reverse of NMEA2OSG). Accurate to a
''' few metres.
''' </summary>
Public Class LatLonConversions
    Private Shared ReadOnly Airy As New RefEll(6377563.396, 6356256.909)
    Private Shared ReadOnly WGS84 As New RefEll(6378137.0, 6356752.3142)
    Private Const Rad = Math.PI / 180

    Public Shared Function ConvertOSToLatLon(easting As Double, northing As Double) As LatLon
        ' Inverse Transverse Mercator: true origin 49°N 2°W, false origin 400 km west and 100 km north
        Const F0 = 0.9996012717, N0 = -100000.0, E0 = 400000.0
        Dim a = Airy.maj, b = Airy.min, e2 = Airy.ecc
        Dim phi0 = 49 * Rad, lam0 = -2 * Rad
        Dim n = (a - b) / (a + b)
        Dim phi = phi0, m = 0.0
        Do
            phi += (northing - N0 - m) / (a * F0)
            Dim dP = phi - phi0, sP = phi + phi0
            m = b * F0 * ((1 + n + 5 / 4 * n ^ 2 + 5 / 4 * n ^ 3) * dP -
                          (3 * n + 3 * n ^ 2 + 21 / 8 * n ^ 3) * Math.Sin(dP) * Math.Cos(sP) +
                          (15 / 8 * n ^ 2 + 15 / 8 * n ^ 3) * Math.Sin(2 * dP) * Math.Cos(2 * sP) -
                          35 / 24 * n ^ 3 * Math.Sin(3 * dP) * Math.Cos(3 * sP))
        Loop While Math.Abs(northing - N0 - m) >= 0.00001
        Dim sinP = Math.Sin(phi), t = Math.Tan(phi), sec = 1 / Math.Cos(phi)
        Dim nu = a * F0 / Math.Sqrt(1 - e2 * sinP * sinP)
        Dim rho = a * F0 * (1 - e2) / Math.Pow(1 - e2 * sinP * sinP, 1.5)
        Dim eta2 = nu / rho - 1
        Dim dE = easting - E0
        Dim lat = phi - t / (2 * rho * nu) * dE ^ 2 +
                  t / (24 * rho * nu ^ 3) * (5 + 3 * t ^ 2 + eta2 - 9 * t ^ 2 * eta2) * dE ^ 4 -
                  t / (720 * rho * nu ^ 5) * (61 + 90 * t ^ 2 + 45 * t ^ 4) * dE ^ 6
        Dim lon = lam0 + sec / nu * dE -
                  sec / (6 * nu ^ 3) * (nu / rho + 2 * t ^ 2) * dE ^ 3 +
                  sec / (120 * nu ^ 5) * (5 + 28 * t ^ 2 + 24 * t ^ 4) * dE ^ 5 -
                  sec / (5040 * nu ^ 7) * (61 + 662 * t ^ 2 + 1320 * t ^ 4 + 720 * t ^ 6) * dE ^ 7

        ' Airy 1830 to earth-centred cartesian, Helmert OSGB36 to WGS84, then back on WGS84
        Dim v = a / Math.Sqrt(1 - e2 * Math.Sin(lat) ^ 2)
        Dim x1 = v * Math.Cos(lat) * Math.Cos(lon), y1 = v * Math.Cos(lat) * Math.Sin(lon), z1 = (1 - e2) * v * Math.Sin(lat)
        Const tx = 446.448, ty = -125.157, tz = 542.06, sc = -20.4894 * 0.000001
        Const rx = 0.1502 / 3600 * Rad, ry = 0.247 / 3600 * Rad, rz = 0.8421 / 3600 * Rad
        Dim x2 = tx + (1 + sc) * x1 - rz * y1 + ry * z1
        Dim y2 = ty + rz * x1 + (1 + sc) * y1 - rx * z1
        Dim z2 = tz - ry * x1 + rx * y1 + (1 + sc) * z1
        Dim p = Math.Sqrt(x2 * x2 + y2 * y2)
        Dim phiW = Math.Atan2(z2, p * (1 - WGS84.ecc))
        For k = 1 To 10
            phiW = Math.Atan2(z2 + WGS84.ecc * WGS84.maj / Math.Sqrt(1 - WGS84.ecc * Math.Sin(phiW) ^ 2) * Math.Sin(phiW), p)
        Next
        Return New LatLon(phiW / Rad, Math.Atan2(y2, x2) / Rad)
    End Function
End Class

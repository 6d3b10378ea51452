''' <summary>
''' Ordnance Survey national grid (OSGB36) easting and northing to WGS84 latitude and longitude in
''' degrees: the inverse Transverse Mercator on Airy 1830, then the Helmert transformation OSGB36
''' to WGS84, by the formulas Ordnance Survey publishes (the reverse of NMEA2OSG). Accurate to a
''' few metres.
''' </summary>
Public Class LatLonConversions
    Public Shared Function ConvertOSToLatLon(easting As Double, northing As Double) As LatLon
        ' Inverse Transverse Mercator, with the projection and ellipsoid of NMEA2OSG
        Dim a = NMEA2OSG.Airy.maj, e2 = NMEA2OSG.Airy.ecc, F0 = NMEA2OSG.F0, N0 = NMEA2OSG.N0
        Dim phi = NMEA2OSG.Phi0, m = 0.0
        Do
            phi += (northing - N0 - m) / (a * F0)
            m = NMEA2OSG.MeridionalArc(phi)
        Loop While Math.Abs(northing - N0 - m) >= 0.00001
        Dim sinP = Math.Sin(phi), t = Math.Tan(phi), sec = 1 / Math.Cos(phi)
        Dim nu = a * F0 / Math.Sqrt(1 - e2 * sinP * sinP)
        Dim rho = a * F0 * (1 - e2) / Math.Pow(1 - e2 * sinP * sinP, 1.5)
        Dim eta2 = nu / rho - 1
        Dim dE = easting - NMEA2OSG.E0
        Dim lat = phi - t / (2 * rho * nu) * dE ^ 2 +
                  t / (24 * rho * nu ^ 3) * (5 + 3 * t ^ 2 + eta2 - 9 * t ^ 2 * eta2) * dE ^ 4 -
                  t / (720 * rho * nu ^ 5) * (61 + 90 * t ^ 2 + 45 * t ^ 4) * dE ^ 6
        Dim lon = NMEA2OSG.Lam0 + sec / nu * dE -
                  sec / (6 * nu ^ 3) * (nu / rho + 2 * t ^ 2) * dE ^ 3 +
                  sec / (120 * nu ^ 5) * (5 + 28 * t ^ 2 + 24 * t ^ 4) * dE ^ 5 -
                  sec / (5040 * nu ^ 7) * (61 + 662 * t ^ 2 + 1320 * t ^ 4 + 720 * t ^ 6) * dE ^ 7

        ' Airy 1830 to earth-centred cartesian, Helmert OSGB36 to WGS84, then back on WGS84
        Return NMEA2OSG.FromCartesian(NMEA2OSG.Helmert(NMEA2OSG.ToCartesian(lat, lon, 0, NMEA2OSG.Airy), -1), NMEA2OSG.WGS84)
    End Function
End Class

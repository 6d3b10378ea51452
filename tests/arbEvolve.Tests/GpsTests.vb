''' <summary>
''' GPS reading: NMEA sentences from the receiver to a national grid position.
''' </summary>
Public Class GpsTests
    Private Const GGA As String = "$GPGGA,120000.00,5239.4542,N,00143.0753,E,1,08,0.9,0.0,M,0.0,M,,*53"

    <Fact>
    Public Sub SentenceGivesGridPosition()
        Dim gps As New NmeaInterpreter
        Dim conv As New NMEA2OSG
        Dim lat As String = Nothing, lon As String = Nothing
        Dim east, north As Double
        Dim gridRef As String = Nothing
        AddHandler gps.PositionReceived, Sub(la, lo)
                                             lat = la
                                             lon = lo
                                         End Sub
        AddHandler conv.NorthingEastingReceived, Sub(n, e, la, lo, h)
                                                     north = n
                                                     east = e
                                                 End Sub
        AddHandler conv.NatGridRefReceived, Sub(g) gridRef = g
        Assert.True(gps.Parse(GGA))
        ' The latitude arrives as the sentence's raw ddmm.mmmm field with its hemisphere letter
        ' appended. It has not been converted to degrees.
        Assert.Equal("5239.4542N", lat)
        ' Conversion is a separate step. The strings the interpreter raised go straight to the
        ' converter, whose events fill north, east and gridRef.
        Assert.True(conv.ParseNMEA(lat, lon, 0))
        ' Worked out apart with the Ordnance Survey's published Helmert and projection formulas.
        Assert.InRange(east, 651537.6, 651539.6)
        Assert.InRange(north, 313137.4, 313139.4)
        ' The grid reference begins with the 100 km square letters, then the easting within that
        ' square. For example, 651537 minus the square's 600000 gives 51537, whose leading digits
        ' are 5153.
        Assert.StartsWith("TG 5153", gridRef)
    End Sub

    <Fact>
    Public Sub DamagedSentenceIsIgnored()
        Dim gps As New NmeaInterpreter
        Dim raised As Boolean
        AddHandler gps.PositionReceived, Sub(la, lo) raised = True
        ' Only latitude digits change and the text after the asterisk is left as it was, so the
        ' sentence no longer matches its NMEA checksum. Parse must reject it without raising a
        ' position.
        Assert.False(gps.Parse(GGA.Replace("5239", "5339")))
        Assert.False(raised)
    End Sub
End Class

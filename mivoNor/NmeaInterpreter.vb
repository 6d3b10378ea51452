''' <summary>
''' Reads NMEA 0183 sentences from a GPS receiver (any talker: GP, GN, GL...) and raises what they
''' carry. Only whole sentences with a correct checksum are read. Positions are passed on as the
''' NMEA "ddmm.mmmm" value with its hemisphere letter, e.g. "5130.1234N" and "00007.5678W".
''' </summary>
Public Class NmeaInterpreter
    Public Event PositionReceived(latitude As String, longitude As String)
    ''' <summary>Speed over ground in knots.</summary>
    Public Event SpeedReceived(value As Double)
    ''' <summary>Course over ground in degrees true.</summary>
    Public Event BearingReceived(value As Double)
    Public Event FixObtained()
    Public Event FixLost()
    Public Event SatellitesInViewReceived(count As Integer)
    Public Event SatellitesUsed(count As Integer)
    Public Event HDOPReceived(value As Double)
    ''' <summary>Height above the WGS84 ellipsoid: altitude plus geoid separation.</summary>
    Public Event EllipsoidHeightReceived(value As Double)

    Private _hasFix As Boolean

    ''' <summary>True when the sentence is a valid GGA, RMC or GSV sentence.</summary>
    Public Function Parse(sentence As String) As Boolean
        If Not IsValid(sentence) Then Return False
        Dim f = sentence.Substring(0, sentence.IndexOf("*"c)).Split(","c)
        If f(0).Length <> 6 Then Return False
        Select Case f(0).Substring(3)
            Case "RMC"
                If f.Length < 9 Then Return False
                SetFix(f(2) = "A")
                If Not _hasFix Then Exit Select
                RaiseEvent PositionReceived(f(3) & f(4), f(5) & f(6))
                If f(7) > "" Then RaiseEvent SpeedReceived(Val(f(7)))
                If f(8) > "" Then RaiseEvent BearingReceived(Val(f(8)))
            Case "GGA"
                If f.Length < 12 Then Return False
                SetFix(Val(f(6)) > 0)
                If f(7) > "" Then RaiseEvent SatellitesUsed(CInt(Val(f(7))))
                If Not _hasFix Then Exit Select
                If f(8) > "" Then RaiseEvent HDOPReceived(Val(f(8)))
                If f(9) > "" Then RaiseEvent EllipsoidHeightReceived(Val(f(9)) + Val(f(11)))
                RaiseEvent PositionReceived(f(2) & f(3), f(4) & f(5))
            Case "GSV"
                If f.Length < 4 Then Return False
                RaiseEvent SatellitesInViewReceived(CInt(Val(f(3))))
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>Starts with "$" and ends with "*" and the two hex digits of the XOR checksum.</summary>
    Private Shared Function IsValid(sentence As String) As Boolean
        If String.IsNullOrEmpty(sentence) OrElse Not sentence.StartsWith("$") Then Return False
        Dim star = sentence.IndexOf("*"c)
        If star < 0 OrElse sentence.Length < star + 3 Then Return False
        Dim sum = 0
        For n = 1 To star - 1
            sum = sum Xor AscW(sentence(n))
        Next
        Return String.Equals(sum.ToString("X2"), sentence.Substring(star + 1, 2), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub SetFix(fix As Boolean)
        If fix = _hasFix Then Exit Sub
        _hasFix = fix
        If fix Then RaiseEvent FixObtained() Else RaiseEvent FixLost()
    End Sub
End Class

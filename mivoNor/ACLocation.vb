' Turns Windows location readings into bindable state. RefEll holds ellipsoid axes and a value
' derived from them, and LatLon is a plain coordinate pair. ACLocation starts a
' GeoCoordinateWatcher in its constructor. Each PositionChanged event from the watcher copies
' accuracy, latitude and longitude into properties, asks NMEA2OSG for an OSGB northing and
' easting, and then raises a "Position" notification and its own PositionChanged event. Every
' setter raises OnPropertyChanged only when the value actually changes.
Imports System.Device.Location
Public Class RefEll
    ' Ellipsoid model constants
    Property maj As Double
    Property min As Double
    Property ecc As Double

    Sub New(major As Double, minor As Double)
        maj = major
        min = minor
        ' Stores (a²−b²)/a², which is the squared first eccentricity rather than e itself; for
        ' example, major 2 and minor 1 give (4−1)/4 = 0.75. A zero major axis gives NaN or
        ' infinity, not an exception.
        ecc = ((major * major) - (minor * minor)) / (major * major)
    End Sub

End Class

Public Class LatLon
    Property Latitude As Double
    Property Longitude As Double

    Sub New()
        Latitude = 0.0
        Longitude = 0.0
    End Sub

    Sub New(lat As Double, lon As Double)
        Latitude = lat
        Longitude = lon
    End Sub


End Class

Public Class ACLocation
    Inherits ACBaseObject
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever watcher this field
    ''' holds.
    ''' </summary>
    Public WithEvents watcher As GeoCoordinateWatcher
    Private osgConv As NMEA2OSG

    Sub New()
        watcher = New GeoCoordinateWatcher(GeoPositionAccuracy.High) '<-- Set to high accuracy
        osgConv = New NMEA2OSG

        ' Blocks for up to 15 seconds, and False allows Windows to show a permission prompt. On
        ' timeout only Status and the log record it, construction carries on, and the permission
        ' checks below still run.
        If watcher.TryStart(False, TimeSpan.FromMilliseconds(15000)) = False Then
            Status = "Unable to start GPS"
            EH.Log(New ApplicationException("GeoCoordinateWatcher timed out on start"), EH.eErrorLogging.DisplayAndFile)
        End If

        ' Runs after the start attempt, so a denied or unknown permission overwrites any timeout
        ' message already placed in Status.
        If watcher.Permission = GeoPositionPermission.Denied Then
            Status = "Location access denied"
            EH.Log(New ApplicationException("Windows Location server access denied." & vbNewLine &
                             "Search for Location privacy setting in Windows settings and allow apps to use your location"), EH.eErrorLogging.DisplayAndFile)
        ElseIf watcher.Permission = GeoPositionPermission.Unknown Then
            Status = "Location access unknown"
            EH.Log(New ApplicationException("GeoCoordinateWatcher permission unknown"))
        End If

    End Sub

    Private Sub watcher_StatusChanged(sender As Object, e As GeoPositionStatusChangedEventArgs) Handles watcher.StatusChanged
        Status = e.Status.ToString  'Disabled   Ready   Initializing

    End Sub

    Private Sub watcher_PositionChanged(sender As Object, e As GeoPositionChangedEventArgs(Of GeoCoordinate)) Handles watcher.PositionChanged
        ' Each value goes through its property setter, so only the fields that changed raise their
        ' own notifications.
        Accuracy = e.Position.Location.HorizontalAccuracy

        Latitude = e.Position.Location.Latitude
        Longitude = e.Position.Location.Longitude
        Dim dAlt As Double = e.Position.Location.Altitude
        Dim ne As NMEA2OSG.NorthEasting = osgConv.ParseNMEAToOSGB(e.Position.Location)
        ' When the conversion returns Nothing, Northing and Easting keep their values from an
        ' earlier fix, while latitude and longitude already hold the new one.
        If Not ne Is Nothing Then
            Northing = ne.North
            Easting = ne.East
        End If
        ' Raised only after every field has been updated, so listeners see one consistent fix.
        OnPropertyChanged("Position")
        RaiseEvent PositionChanged(Me, New EventArgs())
    End Sub
    Public Property Position As String
    Event PositionChanged(sender As Object, e As EventArgs)
    Private _Status As String
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            ' This equality guard stops repeated notifications for an unchanged value; each setter
            ' below uses the same pattern.
            If _Status = value Then
                Exit Property
            End If
            _Status = value
            OnPropertyChanged("Status")
        End Set
    End Property
    Private _Latitude As Double
    Public Property Latitude As Double
        Get
            Return _Latitude
        End Get
        Set(value As Double)
            If _Latitude = value Then
                Exit Property
            End If
            _Latitude = value
            OnPropertyChanged("Latitude")
        End Set
    End Property
    Private _Longitude As Double
    Public Property Longitude As Double
        Get
            Return _Longitude
        End Get
        Set(value As Double)
            If _Longitude = value Then
                Exit Property
            End If
            _Longitude = value
            OnPropertyChanged("Longitude")
        End Set
    End Property

    Private _Easting As Double
    Public Property Easting As Double
        Get
            Return _Easting
        End Get
        Set(value As Double)
            If _Easting = value Then
                Exit Property
            End If
            _Easting = value
            OnPropertyChanged("Easting")
        End Set
    End Property
    Public Property Northing As Double
        Get
            Return _Northing
        End Get
        Set(value As Double)
            If _Northing = value Then
                Exit Property
            End If
            _Northing = value
            OnPropertyChanged("Northing")
        End Set
    End Property
    Private _Northing As Double
    Private _Accuracy As Double
    Public Property Accuracy As Double
        Get
            Return _Accuracy
        End Get
        Set(value As Double)
            If _Accuracy = value Then
                Exit Property
            End If
            _Accuracy = value
            OnPropertyChanged("Accuracy")
        End Set
    End Property
End Class

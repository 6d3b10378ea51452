' Turns NMEA text arriving on a serial port into position, speed, bearing, satellite and
' grid-reference properties. The serial thread queues each received chunk with its arrival time,
' and a 100 ms timer drains that queue, splits it on whitespace and passes each piece to the NMEA
' interpreter. The interpreter's events update the properties and hand positions to the OSG
' converter, which uses the last stored ellipsoid height; the converter's northing/easting event
' then raises PositionChanged. InitialiseGPS must run before data arrives so the handlers are
' attached, and OpenGPS picks a port by matching the configured setting against port descriptions
' and opens it on a background task.
Imports System.Diagnostics.Eventing.Reader
Imports System.IO.Ports
Imports System.Management
Imports System.Threading

Public Class GPSReceiver

  Private gps As New NmeaInterpreter
  Private osgConv As New NMEA2OSG

  ''' <summary>
  ''' OpenGPS sets baud rate, data bits, stop bits, parity and port name before opening, so on that
  ''' path these constructor values are replaced.
  ''' </summary>
  Private comport As New IO.Ports.SerialPort("COM5", 4800, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)
  Private nrthest() As String
  ''' <summary>
  ''' Holds the latest ellipsoid height from the interpreter and is passed to each position
  ''' conversion; it stays 0 until a height has been parsed.
  ''' </summary>
  Private ellipHeight As Double

  Private gpsInitialised As Boolean
  ''' <summary>
  ''' The flag makes repeat calls do nothing; attaching the handlers twice would run each handler
  ''' twice per sentence.
  ''' </summary>
  Public Sub InitialiseGPS()
    If gpsInitialised Then Exit Sub
    gpsInitialised = True

    AddHandler comport.DataReceived, AddressOf port_DataReceived
    AddHandler comport.ErrorReceived, AddressOf port_ErrorReceived

    AddHandler gps.PositionReceived, AddressOf GPS_PositionReceived
    AddHandler gps.SatellitesInViewReceived, AddressOf GPS_SatellitesInViewReceived
    AddHandler gps.SatellitesUsed, AddressOf GPS_SatellitesUsed
    AddHandler gps.SpeedReceived, AddressOf GPS_SpeedReceived
    AddHandler gps.BearingReceived, AddressOf GPS_BearingReceived
    AddHandler gps.FixLost, AddressOf GPS_FixLost
    AddHandler gps.FixObtained, AddressOf GPS_FixObtained
    AddHandler gps.HDOPReceived, AddressOf GPS_HDOPReceived
    AddHandler gps.EllipsoidHeightReceived, AddressOf GPS_EllipsoidHeightReceived
    AddHandler osgConv.NorthingEastingReceived, AddressOf OSGconv_NorthingEastingReceived

    AddHandler osgConv.NatGridRefReceived, AddressOf OSGconv_NatGridRefReceived
  End Sub

  Private Sub port_ErrorReceived(sender As Object, e As SerialErrorReceivedEventArgs)
    GPSVerboseLog(e.EventType.ToString)
  End Sub

  Private nmeaBuffer As String
  ''' <summary>
  ''' Runs on the serial port's thread. A chunk starting with "$" starts a new buffer and any other
  ''' chunk is appended, and the whole buffer is queued each time, so "$GPGGA,12" followed by
  ''' "3,..." queues "$GPGGA,12" and then "$GPGGA,123,...".
  ''' </summary>
  Private Sub port_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
    Dim DataIn As String
    DataIn = comport.ReadExisting
    If DataIn Is Nothing Then Exit Sub
    If DataIn.StartsWith("$") Then
      nmeaBuffer = DataIn
    Else
      nmeaBuffer = nmeaBuffer & DataIn
    End If
    SyncLock receivedGpsData
      receivedGpsData.Add(New GPSData With {.Data = nmeaBuffer})
    End SyncLock
    ' The first chunk starts the timer, and because AutoReset is True it keeps firing from then
    ' on.
    If Not tmrReceivedGpsData.Enabled Then tmrReceivedGpsData.Enabled = True
  End Sub


  ''' <summary>
  ''' Shared by the serial thread, which adds to it, and the timer thread, which empties it; both
  ''' take its lock.
  ''' </summary>
  Private receivedGpsData As New List(Of GPSData)

  Private WithEvents tmrReceivedGpsData As New System.Timers.Timer With {.Interval = 100, .AutoReset = True}


  ''' <summary>
  ''' Parsing happens inside the lock, so the serial thread waits at its SyncLock while a batch is
  ''' parsed. Items older than 5 seconds are dropped unparsed: one received at 10:00:00 and reached
  ''' at 10:00:06 fails the check against 10:00:01 and is skipped. Split with no arguments breaks on
  ''' whitespace, so sentences separated by CR/LF are parsed one by one, and only those that Parse
  ''' accepts are logged.
  ''' </summary>
  Private Sub ProcessGPSData() Handles tmrReceivedGpsData.Elapsed
    ' The serial and timer threads share the queue, so each pass holds its lock.
    SyncLock receivedGpsData
    While receivedGpsData.Count > 0
      Dim gpsItem = receivedGpsData(0)
      Try
        receivedGpsData.Remove(gpsItem)
      Catch ex As Exception

      End Try
      If gpsItem Is Nothing Then Continue While
      If gpsItem.Received <= Now.AddSeconds(-5) Then Continue While
      Dim tmp = gpsItem.Data.Split
      For Each s In tmp
        If gps.Parse(s) Then GPSLog(s)
      Next
    End While
    End SyncLock
  End Sub

  ''' <summary>
  ''' Received is stamped at construction, which is the moment the chunk is queued, and that stamp
  ''' drives the 5-second age check.
  ''' </summary>
  Private Class GPSData
    Public Sub New()
      Received = Now
    End Sub
    Public Received As DateTime
    Public Data As String
  End Class

  Private Sub GPSLog(message As String)
    RaiseEvent LogMessage(Me, New GPSLogEvent With {.Log = message})
  End Sub
  ''' <summary>
  ''' Raises LogMessage exactly as GPSLog does, so listeners cannot tell verbose messages from the
  ''' others.
  ''' </summary>
  Private Sub GPSVerboseLog(message As String)
    RaiseEvent LogMessage(Me, New GPSLogEvent With {.Log = message})
  End Sub

  Public Class GPSLogEvent
    Inherits EventArgs
    Public Property Log As String
  End Class

  Public Event LogMessage(ByVal sender As Object, ByVal e As GPSLogEvent)

  ''' <summary>
  ''' Inside GPSReceiver this nested class hides System.IO.Ports.SerialPort, which is why the
  ''' comport field spells out IO.Ports.SerialPort.
  ''' </summary>
  Public Class SerialPort
    Public Property Port As String
    Public Property Description As String
    Public Overrides Function ToString() As String
      ToString = Port & " " & Description
    End Function
  End Class

  Private _gpsPorts As List(Of SerialPort)
  ''' <summary>
  ''' Built once from a WMI query of Plug and Play devices reporting no configuration error, then
  ''' cached, so ports added later are not listed. The port name is cut from the last "(COM" in the
  ''' caption: "USB Serial Device (COM7)" gives "(COM7)", and removing the parentheses leaves
  ''' "COM7".
  ''' </summary>
  Public ReadOnly Property GPSPorts As List(Of SerialPort)
    Get
      If _gpsPorts Is Nothing Then
        Dim ports = New List(Of SerialPort)
        Dim searcher = New ManagementObjectSearcher("root\cimv2", "SELECT * FROM Win32_PnPEntity WHERE ConfigManagerErrorCode = 0")
        For Each port As ManagementObject In searcher.Get()
          If port("Caption") IsNot Nothing Then
            If port("Caption").ToString.Contains("(COM") Then
              ports.Add(New SerialPort With {.Port = port("Caption").ToString.Substring(port("Caption").ToString.LastIndexOf("(COM")).Replace("(", "").Replace(")", ""), .Description = port("Caption").ToString})
            End If
          End If
        Next
        _gpsPorts = ports
      End If
      Return _gpsPorts
    End Get
  End Property

  Private GPSOpeningPort As String
  Private GPSOpeningBaudRate As Integer
  Private GPSOpenPort As String
  Private GPSOpenBaudRate As Integer

  ''' <summary>
  ''' Compares the port text and baud rate recorded at the last open attempt with the current
  ''' settings, whether or not that attempt succeeded.
  ''' </summary>
  Public ReadOnly Property SettingsChanged As Boolean
    Get
      If GPSOpeningPort <> arbDBStatic.Settings.GPSComPort Then Return True
      If GPSOpeningBaudRate <> arbDBStatic.Settings.GPSBaudRate Then Return True
      Return False
    End Get
  End Property
  ''' <summary>
  ''' Returns as soon as the open has been handed to the background task, so the port may not be
  ''' open yet when the call returns. With no configured setting, or with a setting that no
  ''' description contains, it exits without opening.
  ''' </summary>
  Public Sub OpenGPS()

    If comport.IsOpen Then
      GPSLog("Comm port already open")
      Exit Sub
    End If

    GPSLog("Initialising GPS")
    GPSStatus = "Initialising GPS"
    Dim gpsComPort As String = arbDBStatic.Settings.GPSComPort
    Dim baudRate As Integer = arbDBStatic.Settings.GPSBaudRate

    comport.BaudRate = baudRate
    comport.DataBits = 8
    comport.StopBits = StopBits.One
    comport.Parity = Parity.None
    Dim possiblePorts = GPSPorts
    If possiblePorts.Count = 0 Then Exit Sub
    comport.PortName = possiblePorts(0).Port

    Dim connected As Boolean = False
    If gpsComPort > "" Then
      ' The loop does not stop at the first match, so the last description that contains the
      ' setting wins; a setting of "usb" matches "USB Serial Device (COM7)" and selects COM7.
      For Each p In possiblePorts
        If p.Description.ToLower.Contains(gpsComPort.ToLower) Then
          comport.PortName = p.Port
          connected = True
        End If
      Next
    End If

    If Not connected Then
      If gpsComPort > "" Then
        GPSStatus = "Could not connect to GPS on '" & gpsComPort & "' port"
      End If
      Exit Sub
    End If
    ' GPSOpenPort holds the setting text, not the port name. It is recorded after success or
    ' failure, so it counts only while the port is still open.
    If comport.IsOpen AndAlso GPSOpenPort = gpsComPort And GPSOpenBaudRate = baudRate Then Exit Sub

    GPSStatus = "Trying to connect"

    ' Times the open so the failure message can report how long it took.
    Dim sw As New Stopwatch
    sw.Start()
    Dim cp = gpsComPort
    ' These values are recorded before the open starts, so SettingsChanged reflects a failed
    ' attempt as well as a successful one.
    GPSOpeningPort = cp
    GPSOpeningBaudRate = comport.BaudRate
    ' The first delegate does the blocking Open off the caller's thread; the completion delegate
    ' treats a Nothing ex as success and otherwise logs and reports the failure.
    InstantBackgroundWorker.RunTaskAsync(Sub()
                                           If Not comport.IsOpen Then comport.Open()
                                         End Sub,
                                         Sub(ex)
                                           If ex Is Nothing Then
                                             GPSLog("GPS com port '" & cp & "' opened @ " & comport.BaudRate.ToString)
                                           Else
                                             GPSLog("Error opening GPS com port; " & ex.Message)
                                           End If
                                           sw.Stop()
                                           GPSOpenPort = cp
                                           GPSOpenBaudRate = comport.BaudRate
                                           If ex IsNot Nothing Then
                                             GPSLog("Failed to connect")
                                             EH.Log(New ApplicationException("Could not open connection to GPS on '" & cp & "' - if you have used your GPS with any other software try restarting your tablet/PC and then try again" & vbCrLf &
                                                                           "The underlying error was:" & vbCrLf &
                                                                           ex.Message,
                                                                           New ApplicationException("Could not open Com port after " & sw.ElapsedMilliseconds & "ms", ex)))
                                           End If
                                         End Sub)


  End Sub

  Private Sub ExitProg()
    If comport.IsOpen Then comport.Close()
    Environment.Exit(0)
  End Sub

  ''' <summary>
  ''' After closing an open port, the calling thread is blocked for 3 seconds; nothing happens when
  ''' the port is already closed.
  ''' </summary>
  Public Sub CloseGPS()
    If comport.IsOpen Then
      GPSLog("Closing port")
      comport.Close()
      System.Threading.Thread.Sleep(3000)
    End If
  End Sub
  ''' <summary>
  ''' Exceptions are logged rather than thrown, so one bad position does not stop the timer's parse
  ''' loop. The OSGB properties change only when ParseNMEA returns True.
  ''' </summary>
  Private Sub GPS_PositionReceived(ByVal Lat As String, ByVal Lon As String)
    Try
      GPSVerboseLog("Position received " & Lat & "," & Lon)
      If osgConv.ParseNMEA(Lat, Lon, ellipHeight) Then
        GPSVerboseLog("OS Position received " & Lat & "," & Lon)
        LatitudeOSGB = osgConv.dLatitude
        LongitudeOSGB = osgConv.dLongitude
      End If
    Catch ex As Exception
      EH.Log(ex)
    End Try
  End Sub

  Public Property LatitudeOSGB As Double
  Public Property LongitudeOSGB As Double
  Public Property LatitudeWGS84 As Double
  Public Property LongitudeWGS84 As Double

  Public Event SatellitesChanged(ByVal sender As Object, ByVal e As EventArgs)

  Private Sub GPS_SatellitesInViewReceived(ByVal SatInView As Integer)
    GPSVerboseLog("Satellites in view: " & SatInView)
    SatellitesInView = SatInView
    RaiseEvent SatellitesChanged(Me, New EventArgs())
  End Sub

  Private Sub GPS_SatellitesUsed(ByVal SatInUse As Integer)
    SatellitesInUse = SatInUse
    RaiseEvent SatellitesChanged(Me, New EventArgs())
  End Sub
  Public Property SatellitesInView As Integer
  Public Property SatellitesInUse As Integer

  Private Sub GPS_SpeedReceived(ByVal value As Double)
    Speed = value
  End Sub

  Public Property Speed As Double
  Private Sub GPS_BearingReceived(ByVal value As Double)
    Bearing = value
  End Sub

  Public Property Bearing As Double

  Private _GPSStatus As String
  ''' <summary>
  ''' Each assignment is also sent through GPSLog, so every status change shows up as a LogMessage.
  ''' </summary>
  Public Property GPSStatus As String
    Get
      Return _GPSStatus
    End Get
    Set(value As String)
      _GPSStatus = value
      GPSLog(value)
    End Set
  End Property

  ''' <summary>
  ''' Fix changes raise SatellitesChanged, and there is no separate fix event to listen for.
  ''' </summary>
  Private Sub GPS_FixLost()
    GPSStatus = "Lost"
    RaiseEvent SatellitesChanged(Me, New EventArgs())
  End Sub

  Private Sub GPS_FixObtained()
    GPSStatus = "Obtained"
    RaiseEvent SatellitesChanged(Me, New EventArgs())
  End Sub

  Private Sub GPS_HDOPReceived(ByVal value As Double)
    HDOP = value
  End Sub

  Public Property HDOP As Double
  ''' <summary>
  ''' The stored value is used by the next position conversion, not by any position that has already
  ''' been converted.
  ''' </summary>
  Private Sub GPS_EllipsoidHeightReceived(ByVal value As Double)
    ellipHeight = value
    EllipsoidHeight = value
  End Sub

  Public Property EllipsoidHeight As Double

  Private Sub OSGconv_NatGridRefReceived(ByVal ngr As String)
    GridRef = ngr
  End Sub

  Public Property GridRef As String

  Public Event PositionChanged(ByVal sender As Object, ByVal e As EventArgs)
  ''' <summary>
  ''' PositionChanged fires only when northing or easting differs from the stored values; a new
  ''' latitude that leaves both unchanged does not update the WGS84 properties.
  ''' </summary>
  Private Sub OSGconv_NorthingEastingReceived(ByVal northingValue As Double, ByVal eastingValue As Double, ByVal latitude As Double, ByVal longitude As Double, ByVal height As Double)
    If Me.Northing = northingValue And Me.Easting = eastingValue Then Exit Sub
    Me.Northing = northingValue
    Me.Easting = eastingValue
    Me.LatitudeWGS84 = latitude
    Me.LongitudeWGS84 = longitude
    RaiseEvent PositionChanged(Me, New EventArgs())
  End Sub

  Public Property Northing As Double
  Public Property Easting As Double

  ''' <summary>
  ''' Binds CloseGPS and OpenGPS as commands, so invoking them behaves exactly like calling those
  ''' methods.
  ''' </summary>
  Private _CloseGPSCommand As New RelayCommand(AddressOf CloseGPS)
  Public ReadOnly Property CloseGPSCommand As RelayCommand
    Get
      Return _CloseGPSCommand
    End Get
  End Property

  Private _OpenGPSCommand As New RelayCommand(AddressOf OpenGPS)
  Public ReadOnly Property OpenGPSCommand As RelayCommand
    Get
      Return _OpenGPSCommand
    End Get
  End Property

End Class

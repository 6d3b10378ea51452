' Stand-in for the Windows Runtime APIs called here: camera capture, storage, imaging, device
' enumeration, UWP XAML and network status. A stand-in: it finds no camera, so callers take their
' no-camera path; network changes come from System.Net.NetworkInformation.
Namespace Windows.Devices.Enumeration
    Public Enum DeviceClass
        VideoCapture
    End Enum

    Public Enum Panel
        Back
    End Enum

    Public Class EnclosureLocation
        Public ReadOnly Property Panel As Panel
    End Class

    Public Class DeviceInformation
        Public ReadOnly Property Id As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property EnclosureLocation As EnclosureLocation

        ''' <summary>
        ''' No devices are found: the collection is always empty.
        ''' </summary>
        Public Shared Function FindAllAsync(deviceClass As DeviceClass) As Task(Of DeviceInformationCollection)
            Return Task.FromResult(New DeviceInformationCollection())
        End Function
    End Class

    Public Class DeviceInformationCollection
        Inherits System.Collections.ObjectModel.ReadOnlyCollection(Of DeviceInformation)

        Friend Sub New()
            MyBase.New(New DeviceInformation() {})
        End Sub
    End Class
End Namespace

Namespace Windows.Media.Devices
    Public Enum CameraStreamState
        NotStreaming
        Streaming
    End Enum
End Namespace

Namespace Windows.Media.MediaProperties
    Public Class ImageEncodingProperties
        Public Shared Function CreateJpeg() As ImageEncodingProperties
            Return New ImageEncodingProperties()
        End Function
    End Class
End Namespace

Namespace Windows.Media.Capture
    Public Class MediaCaptureInitializationSettings
        Public Property VideoDeviceId As String
    End Class

    ''' <summary>
    ''' There is no camera, so every operation fails and the stream never starts.
    ''' </summary>
    Public Class MediaCapture
        Implements IDisposable

        ''' <summary>
        ''' Nothing in this stub sets the property, so it always reads NotStreaming, the enum's
        ''' first member. The Windows property follows the real camera stream.
        ''' </summary>
        Public ReadOnly Property CameraStreamState As Global.Windows.Media.Devices.CameraStreamState

        Public Function InitializeAsync(settings As MediaCaptureInitializationSettings) As Task
            Return NoCamera()
        End Function

        Public Function StartPreviewAsync() As Task
            Return NoCamera()
        End Function

        Public Function StopPreviewAsync() As Task
            Return NoCamera()
        End Function

        Public Function CapturePhotoToStreamAsync(type As Global.Windows.Media.MediaProperties.ImageEncodingProperties, stream As Global.Windows.Storage.Streams.IRandomAccessStream) As Task
            Return NoCamera()
        End Function

        ' No camera is ever opened, so there is nothing to release.
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Shared Function NoCamera() As Task
            Return Task.FromException(New InvalidOperationException("No camera: the Windows camera API is a stand-in here."))
        End Function
    End Class
End Namespace

' Reached only after a photo is captured, which the stand-in never does.
Namespace Windows.Storage.Streams
    Public Interface IRandomAccessStream
        Inherits IDisposable
    End Interface

    Public Class InMemoryRandomAccessStream
        Implements IRandomAccessStream

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Windows.Storage
    Public Enum CreationCollisionOption
        GenerateUniqueName
    End Enum

    Public Enum FileAccessMode
        ReadWrite
    End Enum

    Public Class StorageFolder
        Public Shared Function GetFolderFromPathAsync(path As String) As Task(Of StorageFolder)
            ' This throws as soon as it is called, before any Task exists, so a caller's Try
            ' around the call catches it rather than an await. The Windows API opens the folder at
            ' the path.
            Throw New NotSupportedException()
        End Function

        Public Function CreateFileAsync(desiredName As String, options As CreationCollisionOption) As Task(Of StorageFile)
            Throw New NotSupportedException()
        End Function
    End Class

    Public Class StorageFile
        Public Function OpenAsync(accessMode As FileAccessMode) As Task(Of Streams.IRandomAccessStream)
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace

Namespace Windows.Graphics.Imaging
    Public Class BitmapDecoder
        Public Shared Function CreateAsync(stream As Global.Windows.Storage.Streams.IRandomAccessStream) As Task(Of BitmapDecoder)
            Throw New NotSupportedException()
        End Function
    End Class

    Public Class BitmapEncoder
        Public Shared Function CreateForTranscodingAsync(stream As Global.Windows.Storage.Streams.IRandomAccessStream, bitmapDecoder As BitmapDecoder) As Task(Of BitmapEncoder)
            Throw New NotSupportedException()
        End Function

        Public Function FlushAsync() As Task
            Throw New NotSupportedException()
        End Function
    End Class
End Namespace

Namespace Windows.UI.Xaml
    Public Class UIElement
    End Class

    Public Class RoutedEventArgs
    End Class
End Namespace

Namespace Windows.UI.Xaml.Media
    Public Enum Stretch
        UniformToFill
    End Enum
End Namespace

Namespace Windows.UI.Xaml.Controls
    ''' <summary>
    ''' Never shown, so Loaded and Unloaded are never raised.
    ''' </summary>
    Public Class CaptureElement
        Inherits UIElement

        Public Event Loaded(sender As Object, e As RoutedEventArgs)
        Public Event Unloaded(sender As Object, e As RoutedEventArgs)
        Public Property Stretch As Media.Stretch
        Public Property Source As Global.Windows.Media.Capture.MediaCapture
    End Class
End Namespace

Namespace Windows.Networking.Connectivity
    Public Delegate Sub NetworkStatusChangedEventHandler(sender As Object)

    Public NotInheritable Class NetworkInformation
        ''' <summary>
        ''' Raised when the machine's network availability changes.
        ''' </summary>
        Public Shared Event NetworkStatusChanged As NetworkStatusChangedEventHandler

        Shared Sub New()
            ' Only availability changes are relayed, with a sender of Nothing. The Windows event
            ' is also raised for other connectivity changes, such as cost or connection, and this
            ' stub does not watch those.
            AddHandler System.Net.NetworkInformation.NetworkChange.NetworkAvailabilityChanged, Sub(s, e) RaiseEvent NetworkStatusChanged(Nothing)
        End Sub
    End Class
End Namespace

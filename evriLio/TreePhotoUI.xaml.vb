' Code-behind for a WPF control that shows a live camera preview through a hosted UWP
' CaptureElement and saves photos for the Tree in its DataContext. The camera is set up when the
' DataContext becomes a Tree with UseCamera set, or when UseCamera later turns true.
' InitialiseCamera picks a device, initialises the shared MediaCapture once and starts the
' preview. TakePhoto_Click writes a JPEG into the survey's default photo folder, registers it on
' the Tree and clears UseCamera. ChangeCamera_Click steps to the next device, rebuilds the
' MediaCapture and saves the choice in settings.
Imports System.IO
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Controls.Primitives


Imports Telerik.Windows.Controls
Imports Telerik.Windows.Input
Imports Trace = System.Diagnostics.Trace

Imports mivoNor
Imports Windows.Devices.Enumeration
Imports Windows.Graphics.Imaging
Imports Windows.Media.Capture
Imports Windows.Media.MediaProperties
Imports Windows.Storage
Imports Windows.Storage.Streams
Imports Windows.UI.Xaml.Controls


Public Class TreePhotoUI
  ''' <summary>
  ''' ChangeCamera_Click disposes and replaces this instance, so other handlers must always read the
  ''' field rather than keep their own reference.
  ''' </summary>
  Private _mediaCapture As New MediaCapture()
  Private _captureElement As CaptureElement
  ''' <summary>
  ''' Set only after InitializeAsync succeeds; it stops InitialiseCamera from initialising twice and
  ''' blocks photo capture until a device is ready.
  ''' </summary>
  Private _initialized As Boolean = False
  Private _isRecording As Boolean = False


  Public Sub Initialise()

    _captureElement = New CaptureElement()
    _captureElement.Stretch = Windows.UI.Xaml.Media.Stretch.UniformToFill
    AddHandler _captureElement.Loaded, AddressOf CaptureElement_Loaded
    AddHandler _captureElement.Unloaded, AddressOf CaptureElement_Unloaded
    ' The UWP element can only appear inside the WPF tree through this host, so the preview is
    ' visible only after this assignment.
    CameraXamlHost.Child = _captureElement

  End Sub

  Private Sub TreePhotoUI_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
    _tree = TryCast(DataContext, Tree)
    If _tree IsNot Nothing AndAlso _tree.UseCamera Then
      InitialiseCamera()
    End If
  End Sub

  Private Sub _tree_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _tree.PropertyChanged
    If e.PropertyName = NameOf(Tree.UseCamera) AndAlso _tree.UseCamera Then
      InitialiseCamera()
    End If
  End Sub

  ''' <summary>
  ''' WithEvents makes the Handles clause on _tree_PropertyChanged follow each new Tree assigned in
  ''' TreePhotoUI_DataContextChanged.
  ''' </summary>
  Private WithEvents _tree As Tree

  Private Async Sub TakePhoto_Click(sender As Object, e As RoutedEventArgs)
    If _initialized Then
      'capture a photo and save to photo path
      Try
        Using photoCaptureStream As New InMemoryRandomAccessStream()
          Await _mediaCapture.CapturePhotoToStreamAsync(ImageEncodingProperties.CreateJpeg(), photoCaptureStream)
          Try
            Dim currentTree = DirectCast(DataContext, Tree)
            Dim photo = currentTree.AddPhoto()
            'save the photo
            'first make sure folder is present
            Dim photoFolderPath As String = currentTree.CurrentTreeSurvey.Survey.DefaultPhotoFolder
            ' GetFolderFromPathAsync fails on a missing folder, so the folder is created first.
            If Not Directory.Exists(photoFolderPath) Then
              Directory.CreateDirectory(photoFolderPath)
            End If
            Dim photofolder As StorageFolder = Await StorageFolder.GetFolderFromPathAsync(photoFolderPath)
            ' If DefaultFileName already exists, GenerateUniqueName writes to a new name instead
            ' of overwriting the earlier photo.
            Dim photoFile As StorageFile = Await photofolder.CreateFileAsync(photo.DefaultFileName, CreationCollisionOption.GenerateUniqueName)
            Dim bmd As BitmapDecoder = Await BitmapDecoder.CreateAsync(photoCaptureStream)
            'Create an exit stream
            Using exit_stream As IRandomAccessStream = Await photoFile.OpenAsync(FileAccessMode.ReadWrite)
              ' A transcoding encoder built from the decoder copies the captured image into the
              ' file without changing its pixels.
              Dim enc As BitmapEncoder = Await BitmapEncoder.CreateForTranscodingAsync(exit_stream, bmd)
              Await enc.FlushAsync()
            End Using
            ' This runs only after the file is flushed, so a failed save never registers the photo
            ' or resets UseCamera.
            currentTree.AddPhoto(photo)
            'reset the  use camera
            currentTree.UseCamera = False
          Catch ex As Exception
            ' Errors while saving are logged here, inside the Using block, so the capture stream
            ' is still disposed.
            EH.Log(ex)
          End Try
        End Using
      Catch ex As Exception
        EH.Log(ex)
      End Try
    End If

  End Sub

  Private Async Sub ChangeCamera_Click(sender As Object, e As RoutedEventArgs)
    Try
      ' The preview is stopped and detached before the old MediaCapture is disposed further down.
      Await _mediaCapture.StopPreviewAsync()
      _captureElement.Source = Nothing


      Dim allVideoDevices As DeviceInformationCollection = Await DeviceInformation.FindAllAsync(DeviceClass.VideoCapture)
      For i As Integer = 0 To allVideoDevices.Count - 1
        Dim cameraDeviceInfo As DeviceInformation = allVideoDevices(i)

        ' This needs currentCamera from InitialiseCamera; otherwise the exception is only logged.
        ' The search wraps around: with 3 devices and the current one at index 2, index 0 is
        ' chosen next.
        If cameraDeviceInfo.Id = currentCamera.Id Then
          If i = allVideoDevices.Count - 1 Then
            currentCamera = allVideoDevices(0)
          Else
            currentCamera = allVideoDevices(i + 1)
          End If
          'and save it here
          aESettings.Settings.CameraDeviceName = currentCamera.Name
          Exit For
        End If
      Next

      ' _initialized stays True here, so the new instance is treated as ready once InitializeAsync
      ' completes.
      _mediaCapture.Dispose()
      _mediaCapture = New MediaCapture
      Await _mediaCapture.InitializeAsync(New MediaCaptureInitializationSettings With {.VideoDeviceId = currentCamera.Id})
      _captureElement.Source = _mediaCapture
      Await _mediaCapture.StartPreviewAsync()

    Catch ex As Exception
      EH.Log(ex)
    End Try

  End Sub


  Private Async Sub CaptureElement_Unloaded(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs)
    If _initialized Then
      Await _mediaCapture.StopPreviewAsync()
    End If
  End Sub


  Private Async Sub CaptureElement_Loaded(sender As Object, e As Windows.UI.Xaml.RoutedEventArgs)

  End Sub


  Private currentCamera As Windows.Devices.Enumeration.DeviceInformation

  ''' <summary>
  ''' Async Sub, so callers do not wait for it; all failures end up in EH.Log.
  ''' </summary>
  Private Async Sub InitialiseCamera()
    Try
      If Not _initialized Then

        If _captureElement Is Nothing Then
          Initialise()
        End If

        Dim allVideoDevices As DeviceInformationCollection = Await DeviceInformation.FindAllAsync(DeviceClass.VideoCapture)


        If allVideoDevices.Count > 0 Then
          ChangeCameraButton.Visibility = Visibility.Visible
          'set default camera to the back panel camera if there is one
          Dim backCamera As DeviceInformation = allVideoDevices.FirstOrDefault(Function(x) x.EnclosureLocation IsNot Nothing AndAlso x.EnclosureLocation.Panel = Windows.Devices.Enumeration.Panel.Back)

          ' The back-panel camera is the default, else the first device found.
          currentCamera = If(backCamera, allVideoDevices.FirstOrDefault)
          'get the camaera from the settings if any
          Dim cameraName As String = aESettings.Settings.CameraDeviceName
          ' A saved name overrides that default. The match ignores case, and the first device with
          ' that name wins.
          If Not String.IsNullOrEmpty(cameraName) Then
            For Each camera In allVideoDevices
              If camera.Name.ToLower = cameraName.ToLower Then
                currentCamera = camera
                Exit For
              End If
            Next
          End If
          'set up the camera here
          Await _mediaCapture.InitializeAsync(New MediaCaptureInitializationSettings With {.VideoDeviceId = currentCamera.Id})

          _captureElement.Source = _mediaCapture
          _initialized = True
        Else
          ChangeCameraButton.Visibility = Visibility.Collapsed
          EH.MsgBox("No camera was found.", MessageBoxImage.Information)

        End If
      End If

      ' This also runs on later calls after setup, so the preview restarts if it has stopped.
      If _initialized AndAlso
        _mediaCapture.CameraStreamState <> Windows.Media.Devices.CameraStreamState.Streaming Then
        Await _mediaCapture.StartPreviewAsync()
      End If
    Catch ex As Exception
      EH.Log(ex)
    End Try
  End Sub
End Class

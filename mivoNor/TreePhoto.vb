' Holds one tree photo record whose JPEG image is loaded on a background worker the first time
' Photo is read, and written to disk each time Photo is assigned. The file name is PhotoFileName,
' filled from the owning tree's file name when empty. Files go to a shared folder, prefixed with
' the padded ID, when the record has an ID and a shared folder is configured; otherwise they go to
' the survey's default photo folder. A failed load sets a flag that blocks further attempts until
' a new image is assigned. The nested collection counts the photos and passes that summary to a
' required-field check.
Imports System.IO
Imports System.Windows.Media.Imaging
Imports mivoNor.DBClasses

Public Class TreePhoto
    Inherits DBC_TreePhoto

    ''' <summary>
    ''' Set when loading threw or found no file for a non-empty name; only the Photo setter clears
    ''' it.
    ''' </summary>
    Private _PhotoFailed As Boolean

    Private _Photo As BitmapSource
    ''' <summary>
    ''' False stops the Photo getter from starting a background load.
    ''' </summary>
    Public IsVisible As Boolean = True
    Public Property UnsavedPhoto As BitmapSource
    Public Overrides ReadOnly Property SummaryImage As BitmapSource
        Get
            Return Me.Photo
        End Get
    End Property

    Public Property Photo As BitmapSource
        Get
            ' The getter returns at once, often with Nothing; listeners get the loaded image later
            ' through the PropertyChanged events raised in RunWorkerCompleted.
            If _Photo Is Nothing And Not String.IsNullOrEmpty(PhotoFileName) And Not _PhotoFailed And IsVisible Then
                If Not bgwLoadPhoto.IsBusy Then
                    bgwLoadPhoto.RunWorkerAsync()
                End If
            End If
            Return _Photo
        End Get
        Set(value As BitmapSource)
            ' True only when the same instance is assigned again, which re-saves the file but
            ' raises no change events.
            Dim hadPhoto As Boolean = (_Photo Is value)
            _Photo = value
            _PhotoFailed = False
            If String.IsNullOrEmpty(PhotoFileName) Then
                If Me.Tree IsNot Nothing Then
                    PhotoFileName = Me.Tree.PhotoFileName
                Else
                    PhotoFileName = ""
                End If
            End If
            ' With no name from either source, the image stays in memory as UnsavedPhoto and no
            ' file is written.
            If String.IsNullOrEmpty(PhotoFileName) Then
                UnsavedPhoto = value
            Else
                ' Example: with ID 12, a configured shared folder and name a.jpg, the file becomes
                ' the shared folder followed by Photo_0012_a.jpg.
                If ID > 0 AndAlso Not String.IsNullOrEmpty(aESettings.Settings.SharedPhotoFolder) Then
                    SavePhotoToFile(value, SharedPhotoFileName)
                Else
                    SavePhotoToFile(value, LocalPhotoFileName)
                End If
                UnsavedPhoto = Nothing
            End If
            If Not hadPhoto Then
                OnPropertyChanged("Photo")
                OnPropertyChanged("SummaryImage")
            End If
        End Set
    End Property
    ''' <summary>
    ''' Applies the same name fallback as the setter and stores the result in PhotoFileName as a
    ''' side effect.
    ''' </summary>
    Public ReadOnly Property DefaultFileName As String
        Get
            If String.IsNullOrEmpty(PhotoFileName) Then
                If Me.Tree IsNot Nothing Then
                    PhotoFileName = Me.Tree.PhotoFileName
                Else
                    PhotoFileName = ""
                End If
            End If
            Return PhotoFileName
        End Get
    End Property
    Public ReadOnly Property LocalPhotoFileName As String
        Get
            ' Folder and name are joined as plain strings, so the folder text must end with a
            ' separator; Tree must not be Nothing.
            Return Me.Tree.CurrentTreeSurvey.Survey.DefaultPhotoFolder & PhotoFileName
        End Get
    End Property
    Public ReadOnly Property SharedPhotoFileName As String
        Get
            If ID = 0 Then
                Return LocalPhotoFileName
            Else
                ' The format pads to four digits; IDs above 9999 keep all their digits.
                Return aESettings.Settings.SharedPhotoFolder & "Photo_" & ID.ToString("0000") & "_" & PhotoFileName
            End If
        End Get
    End Property

    Private WithEvents bgwLoadPhoto As New System.ComponentModel.BackgroundWorker
    Private Sub bgwLoadPhoto_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bgwLoadPhoto.DoWork
        Try
            ' The shared copy is used only if it already exists. This runs off the UI thread and
            ' writes _Photo directly.
            If Not String.IsNullOrEmpty(aESettings.Settings.SharedPhotoFolder) AndAlso IO.File.Exists(SharedPhotoFileName) Then
                _Photo = LoadPhotoFromFile(SharedPhotoFileName)
            Else
                _Photo = LoadPhotoFromFile(LocalPhotoFileName)
            End If
            ' For a missing file LoadPhotoFromFile returns Nothing, which counts as a failure
            ' whenever a name was set.
            If _Photo Is Nothing And PhotoFileName > "" Then
                _PhotoFailed = True
            End If
        Catch ex As Exception
            _PhotoFailed = True
            EH.Log(New ApplicationException("Could not load photo from file '" & PhotoFileName & "'", ex))
        End Try
    End Sub
    Private Sub bgwLoadPhoto_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwLoadPhoto.RunWorkerCompleted
        Try
            ' BackgroundWorker raises this event on the thread that started it when that thread
            ' has a synchronization context, so the events reach the UI there.
            If Not _PhotoFailed Then
                OnPropertyChanged("Photo")
                OnPropertyChanged("SummaryImage")
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return PhotoFileName = "" AndAlso _Photo Is Nothing
        End Get
    End Property
    Private Shared Sub SavePhotoToFile(image As BitmapSource, filename As String)
        ' Creates the target folder first, because FileMode.Create overwrites an existing file but
        ' cannot create a folder.
        If Not Directory.Exists(Path.GetDirectoryName(filename)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(filename))
        End If
        Dim encoder As JpegBitmapEncoder = New JpegBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(image))
        Dim fstream As FileStream = New FileStream(filename, FileMode.Create)
        encoder.Save(fstream)
        fstream.Close()
        fstream.Dispose()
        fstream = Nothing
    End Sub
    Public Overrides ReadOnly Property Summary As String
        Get
            Return ""
        End Get
    End Property
    Public Shadows Class Collection
        Inherits DBC_TreePhoto.Collection
        Implements System.ComponentModel.IDataErrorInfo

        Public ReadOnly Property Summary As String
            Get
                If Me.Count = 0 Then
                    Return ""
                Else
                    ' Three items give "3 photos"; one item gives "1 photos".
                    Return Me.Count & " photos"
                End If
            End Get
        End Property

        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            ' The pending new item counts as real data only once it has a file name.
            Return Me.NewItem.PhotoFileName > ""
        End Function

        Protected Overrides Function GetNewItem() As TreePhoto
            Return New TreePhoto(Me.TreeSurvey)
        End Function

#Region "Validation"
        Public ReadOnly Property [Error] As String Implements System.ComponentModel.IDataErrorInfo.Error
            Get
                Return String.Empty
            End Get
        End Property
        Private ReadOnly Property IDataErrorInfo_Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case "Summary"
                        ' Only the Summary column is checked; Tree.IsRemoved is passed on to the
                        ' shared check.
                        Return IQItem.ValidateRequired(Field.Photos, "Photos", Summary, Tree.IsRemoved)
                End Select
                Return String.Empty
            End Get
        End Property
#End Region
        Public Sub New(treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)

        End Sub

    End Class
    Sub New()
        MyBase.New(Nothing)
    End Sub
    Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub

    Public Shared Function LoadPhotoFromFile(filename As String) As BitmapSource
        If Not IO.File.Exists(filename) Then
            Return Nothing
        End If
        Dim fstream As FileStream = New FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim decoder As JpegBitmapDecoder = New JpegBitmapDecoder(fstream,
                BitmapCreateOptions.PreservePixelFormat, BitmapCacheOption.OnLoad)
        ' Only the first frame is kept. OnLoad reads the pixels before the stream closes, and
        ' Freeze lets the worker's bitmap be used from the UI thread.
        Dim bmpres As BitmapSource = decoder.Frames(0)
        bmpres.Freeze()
        fstream.Close()
        Return bmpres
    End Function

End Class

Imports System.IO
Imports System.Windows.Media.Imaging

''' <summary>
''' Turns a GDI+ bitmap (as held in My.Resources) into a frozen WPF image.
''' </summary>
Public Class ImageConverter
    Public Shared Function Convert(bitmap As System.Drawing.Bitmap) As BitmapSource
        Using ms As New MemoryStream
            bitmap.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ms.Position = 0
            Dim img As New BitmapImage
            img.BeginInit()
            img.CacheOption = BitmapCacheOption.OnLoad
            img.StreamSource = ms
            img.EndInit()
            ' Frozen, so an image made on a background thread can be shown.
            img.Freeze()
            Return img
        End Using
    End Function
End Class

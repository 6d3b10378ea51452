Partial Public Class aEDrawing
    ''' <summary>
    ''' Adds a timestamped line to the GPS log list while GPS logging is switched on.
    ''' </summary>
    Private Sub GpsLog(message As String)
        If Not Settings.GPSLogging Then Exit Sub
        System.Windows.Application.Current.Dispatcher.Invoke(Sub() Settings.GPSLogs.Insert(0, Now.ToString("HH:mm:ss") & " " & message))
    End Sub
End Class

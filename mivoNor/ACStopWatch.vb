''' <summary>
''' Times a labelled section and prints the label with the elapsed milliseconds to debug output at
''' start and at finish. Restart stops and then resumes the same Stopwatch without resetting it, so
''' the reported times keep accumulating.
''' </summary>
Public Class ACStopWatch
    Public Data As String
    Private sw As New Stopwatch

    Public Sub New(data As String)
        Start(data)
    End Sub

    Private Sub Start(data As String)
        Me.Data = data
        sw.Start()
        Log(data & " Start " & sw.ElapsedMilliseconds.ToString("#,##0"))
    End Sub

    Public Sub Finish()
        sw.Stop()
        Log(Data & " End " & sw.ElapsedMilliseconds.ToString("#,##0"))
    End Sub

    Public Sub Restart(data As String)
        Finish()
        Start(data)

    End Sub

    Public Shared Sub Log(message As String)
        Debug.Print(Now.ToString("HH:mm:ss") & vbTab & message)
    End Sub
End Class

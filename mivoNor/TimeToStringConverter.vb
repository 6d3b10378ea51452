''' <summary>
''' Time spans written as the on-screen keyboard writes them: "03:15", "1 day 03:15" or
''' "2 days 03:15". Seconds are dropped.
''' </summary>
Public Class TimeToStringConverter
    Public Shared Function ToText(time As TimeSpan) As String
        Dim hm = time.Hours.ToString("00") & ":" & time.Minutes.ToString("00")
        If time.Days > 1 Then Return time.Days.ToString("#,##0") & " days " & hm
        If time.Days = 1 Then Return "1 day " & hm
        Return hm
    End Function
End Class

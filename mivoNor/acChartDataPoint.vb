''' <summary>
''' Plain holders for chart data: keyed numeric points and titled, coloured series of them; a point
''' prints as its value.
''' </summary>
Public Class acChartDataPoint
    Public Property Key As String
    Public Property Value As Double

    Public Overrides Function ToString() As String
        Return Value.ToString
    End Function
End Class

Public Class acChartingSeries
    Public Property SeriesTitle As String
    Public Property Data As New List(Of acChartDataPoint)
    Public Property Colour As System.Windows.Media.Color
End Class

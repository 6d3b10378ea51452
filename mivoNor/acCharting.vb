' Turns a DataSet of chart rows into bindable WPF chart descriptions, one acCharting per
' DataTable, each with titles, a chart type and series of key/value points. Initialise(DataSet)
' builds each chart through the private DataTable overload. It then sets the collection's single
' ChartHeight from the largest table's row count. Within a table, a run of consecutive rows with
' the same Series value forms one series, so rows must arrive grouped by series.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media

Public Class acCharting
    Public Property ChartTitle As String
    ''' <summary>
    ''' This is set only by Initialise from the table and is exposed only through the Is... Boolean
    ''' properties.
    ''' </summary>
    Private ChartType As ChartTypes

    Public ReadOnly Property IsPieChart As Boolean
        Get
            Return ChartType = ChartTypes.PieChart
        End Get
    End Property

    Public ReadOnly Property IsColumnChart As Boolean
        Get
            Return ChartType = ChartTypes.ColumnChart
        End Get
    End Property

    Public ReadOnly Property IsBarChart As Boolean
        Get
            Return ChartType = ChartTypes.BarChart
        End Get
    End Property

    Public ReadOnly Property IsBarStackedChart As Boolean
        Get
            Return ChartType = ChartTypes.BarChartStacked
        End Get
    End Property

    Public ReadOnly Property IsBarStacked100Chart As Boolean
        Get
            Return ChartType = ChartTypes.BarChartStacked100
        End Get
    End Property

    Public Property AxisXTitle As String
    Public Property AxisYTitle As String
    Public ReadOnly Property Series() As List(Of acChartingSeries) = New List(Of acChartingSeries)

    Public Enum ChartTypes
        BarChart
        ColumnChart
        PieChart
        BarChartStacked
        BarChartStacked100
    End Enum

    ''' <summary>
    ''' ChartHeight applies to the whole collection, not to each chart, and defaults to one star.
    ''' </summary>
    Public Class Collection
        Inherits List(Of acCharting)
        Public Property ChartHeight As New Windows.GridLength(1.0, GridUnitType.Star)
    End Class

    Public Shared Function Initialise(ds As DataSet) As Collection
        Dim chartings As New Collection
        Dim rows As Integer
        ' rows ends up holding the largest row count of any table; the heights are not summed.
        For Each dt As DataTable In ds.Tables
            chartings.Add(Initialise(dt))
            If dt.Rows.Count > rows Then rows = dt.Rows.Count
        Next
        ' Height rises by 0.2 star for every 4 rows above 8. For example, a largest table of 30
        ' rows falls in the "> 28" band and gets 2.2. Eight rows or fewer keep the default 1.0,
        ' and anything over 40 is capped at 2.8.
        If rows > 40 Then
            chartings.ChartHeight = New Windows.GridLength(2.8, GridUnitType.Star)
        ElseIf rows > 36 Then
            chartings.ChartHeight = New Windows.GridLength(2.6, GridUnitType.Star)
        ElseIf rows > 32 Then
            chartings.ChartHeight = New Windows.GridLength(2.4, GridUnitType.Star)
        ElseIf rows > 28 Then
            chartings.ChartHeight = New Windows.GridLength(2.2, GridUnitType.Star)
        ElseIf rows > 24 Then
            chartings.ChartHeight = New Windows.GridLength(2.0, GridUnitType.Star)
        ElseIf rows > 20 Then
            chartings.ChartHeight = New Windows.GridLength(1.8, GridUnitType.Star)
        ElseIf rows > 16 Then
            chartings.ChartHeight = New Windows.GridLength(1.6, GridUnitType.Star)
        ElseIf rows > 12 Then
            chartings.ChartHeight = New Windows.GridLength(1.4, GridUnitType.Star)
        ElseIf rows > 8 Then
            chartings.ChartHeight = New Windows.GridLength(1.2, GridUnitType.Star)
        End If
        Return chartings
    End Function

    Private Shared Function Initialise(dt As DataTable) As acCharting
        Dim charting As New acCharting
        Dim series As acChartingSeries = Nothing

        For Each dr As DataRow In dt.Rows
            ' Chart-level fields come from the first row only. The table must have ChartTitle,
            ' ChartType, AxisXTitle, AxisYTitle, Series, DataPoint and DataValue columns, and
            ' Enum.Parse throws if the ChartType text is not an enum member name.
            If dr Is dt.Rows(0) Then
                charting.ChartTitle = dr("ChartTitle").ToString
                charting.ChartType = [Enum].Parse(GetType(ChartTypes), dr("ChartType").ToString)
                charting.AxisXTitle = dr("AxisXTitle").ToString
                charting.AxisYTitle = dr("AxisYTitle").ToString
            End If

            ' A new series starts whenever the Series text differs from the previous row's, so
            ' non-adjacent rows with the same name create two separate series.
            If series Is Nothing OrElse series.SeriesTitle <> dr("Series").ToString Then
                series = New acChartingSeries
                series.SeriesTitle = dr("Series").ToString
                ' Colour is optional: it is applied only when the column exists and the value is
                ' not null, and it is parsed by WPF's ColorConverter.
                If dt.Columns.Contains("Colour") AndAlso IsDBNull(dr("Colour")) = False Then
                    series.Colour = ColorConverter.ConvertFromString(dr("Colour").ToString)
                End If
                charting.Series.Add(series)
            End If

            Dim dataPoint As String = ""
            Dim dataValue As Double = 0
            ' A null DataPoint becomes an empty key and a null DataValue becomes 0, so every row
            ' adds exactly one point to the current series.
            If IsDBNull(dr("DataPoint")) = False Then dataPoint = dr("DataPoint").ToString
            If IsDBNull(dr("DataValue")) = False Then dataValue = dr("DataValue")
            series.Data.Add(New acChartDataPoint With {.Key = dataPoint, .Value = dataValue})
        Next

        Return charting
    End Function

End Class

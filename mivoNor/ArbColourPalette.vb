''' <summary>
''' Maps work priorities and risk ratings to display colours, and also exposes a set of fixed named
''' colours. The constructor reads the static reference lists once and skips deleted entries. It
''' gives out Red, Amber and then Yellow by position, so an item's colour depends on where it stood
''' among the non-deleted entries when the palette was built. The default Work indexer and the
''' Inspection property look up the two dictionaries and return black for anything they did not
''' capture.
''' </summary>
Public Class ArbColourPalette
    Public ReadOnly Property BS_Cat_U As Drawing.Color = Drawing.Color.FromArgb(127, 0, 0)
    Public ReadOnly Property BS_Cat_A As Drawing.Color = Drawing.Color.FromArgb(0, 255, 0)
    Public ReadOnly Property BS_Cat_B As Drawing.Color = Drawing.Color.FromArgb(0, 0, 255)
    Public ReadOnly Property BS_Cat_C As Drawing.Color = Drawing.Color.FromArgb(91, 91, 91)

    ''' <summary>
    ''' Seven fixed colours numbered 1 to 7; nothing in this class picks among them.
    ''' </summary>
    Public ReadOnly Property THREATS_1 As Drawing.Color = Drawing.Color.FromArgb(207, 255, 158)
    Public ReadOnly Property THREATS_2 As Drawing.Color = Drawing.Color.FromArgb(71, 255, 71)
    Public ReadOnly Property THREATS_3 As Drawing.Color = Drawing.Color.FromArgb(255, 231, 158)
    Public ReadOnly Property THREATS_4 As Drawing.Color = Drawing.Color.FromArgb(255, 193, 5)
    Public ReadOnly Property THREATS_5 As Drawing.Color = Drawing.Color.FromArgb(234, 174, 182)
    Public ReadOnly Property THREATS_6 As Drawing.Color = Drawing.Color.FromArgb(219, 72, 82)
    Public ReadOnly Property THREATS_7 As Drawing.Color = Drawing.Color.FromArgb(255, 0, 0)


    'Bootstrap colour palette
    Public ReadOnly Property Red As Drawing.Color = Drawing.Color.FromArgb(227, 52, 47)
    Public ReadOnly Property Amber As Drawing.Color = Drawing.Color.FromArgb(246, 153, 63)
    Public ReadOnly Property Yellow As Drawing.Color = Drawing.Color.FromArgb(255, 237, 74)
    Public ReadOnly Property Green As Drawing.Color = Drawing.Color.FromArgb(56, 193, 114)
    Public ReadOnly Property DarkGrey As Drawing.Color = Drawing.Color.FromArgb(150, 150, 150)

    ''' <summary>
    ''' Filled only by the constructor, one entry per non-deleted priority, and read through the
    ''' Work indexer.
    ''' </summary>
    Public ReadOnly Property Works As New Dictionary(Of WorkPriority, Drawing.Color)
    Public ReadOnly Property Inspections As New Dictionary(Of RiskRating, Drawing.Color)

    Public Sub New()
        arbDBStatic.Ref.WorkPriorities.Sort() 'So we start from the highest priority.
        Dim iInd As Integer = 0
        For Each priority In arbDBStatic.Ref.WorkPriorities
            If priority.IsDeleted Then Continue For
            ' iInd counts only non-deleted entries. For sorted priorities A (deleted), B, C, D the
            ' result is B Red, C Amber, D Yellow, and every entry after the second shares Yellow.
            Select Case iInd
                Case 0
                    Works.Add(priority, Red)
                Case 1
                    Works.Add(priority, Amber)
                Case Else
                    Works.Add(priority, Yellow)
            End Select
            iInd += 1
        Next

        iInd = 0
        ' Risk ratings are taken in the order the View yields them, with no sort, so their colours
        ' follow that order.
        For Each rating As RiskRating In arbDBStatic.Ref.RiskRatings.View
            If rating.IsDeleted Then Continue For
            Select Case iInd
                Case 0
                    Inspections.Add(rating, Red)
                Case 1
                    Inspections.Add(rating, Amber)
                Case Else
                    Inspections.Add(rating, Yellow)
            End Select
            iInd += 1
        Next
    End Sub

    ''' <summary>
    ''' Default property, so palette(priority) returns the work colour directly.
    ''' </summary>
    Default Public ReadOnly Property Work(ByVal itm As WorkPriority) As Drawing.Color
        Get
            If Works.Keys.Contains(itm) Then Return Works(itm)
            ' A deleted priority, or one that was not in the list when the palette was built, gets
            ' black instead of raising an error.
            Return Drawing.Color.Black
        End Get
    End Property

    Public ReadOnly Property Inspection(ByVal itm As RiskRating) As Drawing.Color
        Get
            If Inspections.Keys.Contains(itm) Then Return Inspections(itm)
            Return Drawing.Color.Black

        End Get
    End Property

End Class

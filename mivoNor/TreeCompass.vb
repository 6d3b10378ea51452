' Presents one eight-way compass measurement from a tree survey as a bindable tree item: a centre
' value O plus the eight directions N to NW. Each value is read and written by reflection on the
' survey, through a property named PropertyName followed by the direction suffix. A value of -1
' marks a direction as not recorded. The _net properties, Average, Area, the summary text and
' CompassAverage/CompassMinimum fall back to O where a direction is missing. GetPoints turns the
' values into polygon vertices, filling gaps with O or by interpolating from neighbouring
' directions, and Image renders that polygon to a bitmap.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Public Class TreeCompass
    Inherits TreeItem
    Implements IDataErrorInfo

    ''' <summary>
    ''' The survey object that stores the numbers; every read and write goes through it by
    ''' reflection, so this class keeps no copy of the values.
    ''' </summary>
    Private Inspection As TreeSurvey

    ''' <summary>
    ''' The base item receives the survey's Tree, and propertyName fixes the prefix used for every
    ''' reflected property lookup.
    ''' </summary>
    Public Sub New(inspection As TreeSurvey, propertyName As String)
        MyBase.New(inspection.Tree)
        Me.Inspection = inspection
        Me.PropertyName = propertyName
    End Sub

    ''' <summary>
    ''' Prefix joined to a direction suffix to find the survey property; for example, a prefix P
    ''' makes the N property use the survey property PN. Changing it later redirects all reads and
    ''' writes.
    ''' </summary>
    Public Property PropertyName As String

    ''' <summary>
    ''' Looks the property up by name on every call, so the survey type must declare a property
    ''' named PropertyName &amp; direction whose value converts to Double. Returns 0 when there is
    ''' no survey.
    ''' </summary>
    Private Function GetValue(direction As String) As Double
        If Inspection Is Nothing Then Return 0
        Dim p = Inspection.GetType.GetProperty(PropertyName & direction)
        Dim value = p.GetValue(Inspection)
        Return CDbl(value)
    End Function
    ''' <summary>
    ''' Uses the same name lookup as GetValue, so the target property must accept a Double. Does
    ''' nothing when there is no survey.
    ''' </summary>
    Private Sub SetValue(direction As String, value As Double)
        If Inspection Is Nothing Then Return
        Dim p = Inspection.GetType.GetProperty(PropertyName & direction)
        p.SetValue(Inspection, value)
    End Sub


    ''' <summary>
    ''' O is the centre or general value, used as the fallback for any direction left at -1.
    ''' </summary>
    Public Property O As Double
        Get
            Return GetValue("O")
        End Get
        Set(value As Double)
            ' Points, Image and Summary are recomputed on every read, so they are notified too;
            ' otherwise bindings would keep showing stale output. Every direction setter below
            ' follows this pattern.
            SetValue("O", value)
            OnPropertyChanged("O")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property N As Double
        Get
            Return GetValue("N")
        End Get
        Set(value As Double)
            SetValue("N", value)
            OnPropertyChanged("N")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property NE As Double
        Get
            Return GetValue("NE")
        End Get
        Set(value As Double)
            SetValue("NE", value)
            OnPropertyChanged("NE")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property E As Double
        Get
            Return GetValue("E")
        End Get
        Set(value As Double)
            SetValue("E", value)
            OnPropertyChanged("E")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property SE As Double
        Get
            Return GetValue("SE")
        End Get
        Set(value As Double)
            SetValue("SE", value)
            OnPropertyChanged("SE")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property S As Double
        Get
            Return GetValue("S")
        End Get
        Set(value As Double)
            SetValue("S", value)
            OnPropertyChanged("S")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property SW As Double
        Get
            Return GetValue("SW")
        End Get
        Set(value As Double)
            SetValue("SW", value)
            OnPropertyChanged("SW")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property W As Double
        Get
            Return GetValue("W")
        End Get
        Set(value As Double)
            SetValue("W", value)
            OnPropertyChanged("W")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    Public Property NW As Double
        Get
            Return GetValue("NW")
        End Get
        Set(value As Double)
            SetValue("NW", value)
            OnPropertyChanged("NW")
            OnPropertyChanged("Points")
            OnPropertyChanged("Image")
            OnPropertyChanged("Summary")
        End Set
    End Property

    ''' <summary>
    ''' Counts only values above zero, so both 0 and -1 count as absent; for example, O=3, N=4 and
    ''' the rest -1 gives 2.
    ''' </summary>
    Public ReadOnly Property NumberOfPoints As Integer
        Get
            Dim count As Integer
            If O > 0 Then count += 1
            If N > 0 Then count += 1
            If NE > 0 Then count += 1
            If E > 0 Then count += 1
            If SE > 0 Then count += 1
            If S > 0 Then count += 1
            If SW > 0 Then count += 1
            If W > 0 Then count += 1
            If NW > 0 Then count += 1
            Return count
        End Get
    End Property

    ''' <summary>
    ''' IDataErrorInfo lookup by bound property name. Returns a message naming PropertyName and the
    ''' direction when the value exceeds 20. Otherwise it returns an empty string, as it does for
    ''' names that are not directions, and WPF validation reads that as no error.
    ''' </summary>
    Public Overrides ReadOnly Property Item(ByVal columnName As String) As String
        Get
            Select Case columnName
                Case "O"
                    If O > 20 Then
                        Return PropertyName & "(general) is too large"
                    End If
                Case "N"
                    If N > 20 Then
                        Return PropertyName & "(N) is too large"
                    End If
                Case "NE"
                    If NE > 20 Then
                        Return PropertyName & "(NE) is too large"
                    End If
                Case "E"
                    If E > 20 Then
                        Return PropertyName & "(E) is too large"
                    End If
                Case "SE"
                    If SE > 20 Then
                        Return PropertyName & "(SE) is too large"
                    End If
                Case "S"
                    If S > 20 Then
                        Return PropertyName & "(S) is too large"
                    End If
                Case "SW"
                    If SW > 20 Then
                        Return PropertyName & "(SW) is too large"
                    End If
                Case "W"
                    If W > 20 Then
                        Return PropertyName & "(W) is too large"
                    End If
                Case "NW"
                    If NW > 20 Then
                        Return PropertyName & "(NW) is too large"
                    End If
            End Select
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Built afresh on every read from the gap-filled Points, whose coordinates are centred on
    ''' (0,0) as produced by ScalePoint.
    ''' </summary>
    Public ReadOnly Property Image As RenderTargetBitmap
        Get

            Dim ps = Points
            Dim polygon = New Shapes.Polygon()
            polygon.Stroke = New SolidColorBrush(Color.FromRgb(0, 255, 0))
            polygon.StrokeThickness = 2
            polygon.Fill = New SolidColorBrush(Color.FromRgb(200, 255, 200))

            For Each pt In ps
                polygon.Points.Add(pt)
            Next
            ' Repeating the first vertex closes the outline explicitly.
            If ps.Count > 0 Then
                polygon.Points.Add(ps(0))
            End If
            ' A shape that is not hosted in a visual tree has no layout until Measure and Arrange
            ' run, and rendering it before then draws nothing.
            polygon.Measure(New Windows.Size(200, 200))
            polygon.Arrange(New Rect(0, 0, 200, 200))
            ' With no vertices this returns Nothing rather than an empty bitmap, so a bound image
            ' shows nothing.
            If polygon.Points.Count = 0 Then Return Nothing


            ' The bitmap is 200 by 200 pixels at 96 dpi, so one drawing unit is one pixel.
            Dim rtb As New RenderTargetBitmap(200, 200, 96, 96, PixelFormats.Default)
            rtb.Render(polygon)
            Return rtb
        End Get
    End Property


    Public ReadOnly Property HasAtLeast4Points As Boolean
        Get
            ' A recorded O (anything above -1, including 0) is enough. Otherwise at least four
            ' directions must be recorded; for example, N, E, S and W at 0 with the rest at -1
            ' gives True.
            If O > -1 Then Return True
            Dim count As Integer
            If N > -1 Then count += 1
            If NE > -1 Then count += 1
            If E > -1 Then count += 1
            If SE > -1 Then count += 1
            If S > -1 Then count += 1
            If SW > -1 Then count += 1
            If W > -1 Then count += 1
            If NW > -1 Then count += 1
            If count >= 4 Then Return True

            Return False
        End Get
    End Property

    Public ReadOnly Property Has8Points As Boolean
        Get
            ' True only if some diagonal is above zero; the cardinal directions are ignored here.
            Return NE > 0 Or SE > 0 Or SW > 0 Or NW > 0
        End Get
    End Property

    Public ReadOnly Property N_net As Double
        Get
            ' Gives the direction's own value if it is positive, else O if that is positive, else
            ' 0; for example, N=0 and O=3 gives 3. Each _net property below works the same way.
            If N > 0 Then
                Return N
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property NE_net As Double
        Get
            If NE > 0 Then
                Return NE
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property E_net As Double
        Get
            If E > 0 Then
                Return E
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property SE_net As Double
        Get
            If SE > 0 Then
                Return SE
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property S_net As Double
        Get
            If S > 0 Then
                Return S
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property SW_net As Double
        Get
            If SW > 0 Then
                Return SW
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property W_net As Double
        Get
            If W > 0 Then
                Return W
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property
    Public ReadOnly Property NW_net As Double
        Get
            If NW > 0 Then
                Return NW
            End If
            If O > 0 Then Return O
            Return 0
        End Get
    End Property

    Public ReadOnly Property Average As Double
        Get
            ' Averages only the positive net values, so a direction with neither its own value nor
            ' a positive O adds nothing. For example, O=4, N=6 and the rest -1 gives (6+7×4)/8 =
            ' 4.25. With no positive values the result is 0.
            Dim sum As Double
            Dim count As Integer
            If N_net > 0 Then
                sum += N_net
                count += 1
            End If
            If NE_net > 0 Then
                sum += NE_net
                count += 1
            End If
            If E_net > 0 Then
                sum += E_net
                count += 1
            End If
            If SE_net > 0 Then
                sum += SE_net
                count += 1
            End If
            If S_net > 0 Then
                sum += S_net
                count += 1
            End If
            If SW_net > 0 Then
                sum += SW_net
                count += 1
            End If
            If W_net > 0 Then
                sum += W_net
                count += 1
            End If
            If NW_net > 0 Then
                sum += NW_net
                count += 1
            End If
            If count = 0 Then Return 0
            Return sum / count
        End Get
    End Property


    Public ReadOnly Property Area As Double
        Get
            ' Gives π times the mean of the squared net values, which is the mean of the circle
            ' areas using each net value as a radius. For example, all nets equal to 2 gives π×4 ≈
            ' 12.57.
            Dim sum As Double
            Dim count As Integer
            If N_net > 0 Then
                sum += (N_net ^ 2)
                count += 1
            End If
            If NE_net > 0 Then
                sum += (NE_net ^ 2)
                count += 1
            End If
            If E_net > 0 Then
                sum += (E_net ^ 2)
                count += 1
            End If
            If SE_net > 0 Then
                sum += (SE_net ^ 2)
                count += 1
            End If
            If S_net > 0 Then
                sum += (S_net ^ 2)
                count += 1
            End If
            If SW_net > 0 Then
                sum += (SW_net ^ 2)
                count += 1
            End If
            If W_net > 0 Then
                sum += (W_net ^ 2)
                count += 1
            End If
            If NW_net > 0 Then
                sum += (NW_net ^ 2)
                count += 1
            End If
            If count = 0 Then Return 0
            Return (Math.PI * sum) / count
        End Get
    End Property

    Public ReadOnly Property Points As PointCollection
        Get
            ' Gap-filled vertices used for drawing.
            Return GetPoints(False)
        End Get
    End Property
    Public ReadOnly Property RealPoints As PointCollection
        Get
            ' Recorded values only, with O substituted per direction by ScalePoint and no
            ' interpolation.
            Return GetPoints(True)
        End Get
    End Property

    Private Function GetPoints(realOnly As Boolean) As PointCollection
        ' Works on local copies, so each value is read through reflection once and gap filling
        ' never writes back to the survey.
        Dim ps = New PointCollection
        Dim valO = O
        Dim valN = N
        Dim valNE = NE
        Dim valE = E
        Dim valSE = SE
        Dim valS = S
        Dim valSW = SW
        Dim valW = W
        Dim valNW = NW

        Dim knownPoints(7) As Double
        Dim wipPoints(7) As Double

        ' Gap filling applies only to the drawing points.
        If Not realOnly Then

            ' When no direction is recorded, a non-positive O yields no vertices, while a positive
            ' O falls through to a centre-only outline.
            If valN = -1 And valNE = -1 And valE = -1 And valSE = -1 And valS = -1 And valSW = -1 And valW = -1 And valNW = -1 Then
                If valO <= 0 Then Return ps
            ElseIf (valN = -1 Or valNE = -1 Or valE = -1 Or valSE = -1 Or valS = -1 Or valSW = -1 Or valW = -1 Or valNW = -1) And valO > 0 Then

                ' When some directions are missing and O is positive, each missing direction takes
                ' O; for example, O=3 and N=5 puts N at 5 and the other seven at 3.
                If valN = -1 Then valN = valO
                If valNE = -1 Then valNE = valO
                If valE = -1 Then valE = valO
                If valSE = -1 Then valSE = valO
                If valS = -1 Then valS = valO
                If valSW = -1 Then valSW = valO
                If valW = -1 Then valW = valO
                If valNW = -1 Then valNW = valO
            ElseIf valN = -1 Or valNE = -1 Or valE = -1 Or valSE = -1 Or valS = -1 Or valSW = -1 Or valW = -1 Or valNW = -1 Then
                ' knownPoints receives the estimates and wipPoints is the neighbour source.
                ' InterpolatePoints takes them in the opposite order, reading its first argument
                ' and writing its second. Every estimate therefore rests on the original values,
                ' and the loop order does not change the result.
                knownPoints = {valN, valNE, valE, valSE, valS, valSW, valW, valNW}
                wipPoints = {valN, valNE, valE, valSE, valS, valSW, valW, valNW}

                Dim count As Integer
                For Each wipValue In wipPoints
                    If wipValue > 0 Then count += 1
                Next

                If count = 1 Then
                    'widen their scope on a 45 by one direction if 
                    'appropriate.
                    Dim ps2 As New List(Of Double)
                    ' Zero becomes 0.1 only in the neighbour source. Recorded slots are never
                    ' copied back below, so the recorded zeros stay 0, and only the estimates made
                    ' from them change.
                    For Each wipValue In wipPoints
                        If wipValue = 0 Then
                            ps2.Add(0.1)
                        Else
                            ps2.Add(wipValue)
                        End If
                    Next
                    wipPoints = ps2.ToArray
                End If

                For n2 = 0 To 7
                    InterpolatePoints(wipPoints, knownPoints, n2)
                Next

                ' Only slots that were -1 take an estimated value.
                If valN = -1 Then valN = knownPoints(0)
                If valNE = -1 Then valNE = knownPoints(1)
                If valE = -1 Then valE = knownPoints(2)
                If valSE = -1 Then valSE = knownPoints(3)
                If valS = -1 Then valS = knownPoints(4)
                If valSW = -1 Then valSW = knownPoints(5)
                If valW = -1 Then valW = knownPoints(6)
                If valNW = -1 Then valNW = knownPoints(7)

            End If
        End If

        ' A direction adds a vertex if its own value or O is non-negative, so the outline can have
        ' fewer than eight corners. Tracing with every value at 4: N→(0,4), NE→(2.83,2.83),
        ' E→(4,0), S→(0,-4), W→(-4,0).
        If valN >= 0 Or valO >= 0 Then ps.Add(ScalePoint(Double.NaN, valN, Double.NaN, valO, False, False, True))
        If valNE >= 0 Or valO >= 0 Then ps.Add(ScalePoint(valNE, valNE, valO, valO, True, False, True))
        If valE >= 0 Or valO >= 0 Then ps.Add(ScalePoint(valE, Double.NaN, valO, Double.NaN, False, False, False))
        If valSE >= 0 Or valO >= 0 Then ps.Add(ScalePoint(valSE, valSE, valO, valO, True, False, False))
        If valS >= 0 Or valO >= 0 Then ps.Add(ScalePoint(Double.NaN, valS, Double.NaN, valO, False, False, False))
        If valSW >= 0 Or valO >= 0 Then ps.Add(ScalePoint(valSW, valSW, valO, valO, True, True, False))
        If valW >= 0 Or valO >= 0 Then ps.Add(ScalePoint(valW, Double.NaN, valO, Double.NaN, False, True, False))
        If valNW >= 0 Or valO >= 0 Then ps.Add(ScalePoint(valNW, valNW, valO, valO, True, True, True))

        If HasCentrePointOnly() Then
            Dim expansion As Double = 2.1647833051911505
            For Each p In ps
                p.X *= expansion
                p.Y *= expansion
            Next
        ElseIf Not realOnly And ps.Count = 8 And False Then
            Dim ps2 As New PointCollection
            AddPoints(ps2, N, ps, 0)
            AddPoints(ps2, NE, ps, 1)
            AddPoints(ps2, E, ps, 2)
            AddPoints(ps2, SE, ps, 3)
            AddPoints(ps2, S, ps, 4)
            AddPoints(ps2, SW, ps, 5)
            AddPoints(ps2, W, ps, 6)
            AddPoints(ps2, NW, ps, 7)
            Return ps2
        End If

        Return ps
    End Function

    ''' <summary>
    ''' Slot order is 0=N through 7=NW. A recorded slot is copied; a missing one is estimated from
    ''' the slots one and two steps away on each side, and sometimes from the slot three steps away.
    ''' </summary>
    Private Sub InterpolatePoints(knownPoints() As Double, wipPoints() As Double, thisPoint As Integer)
        Dim thatPoint = knownPoints(thisPoint)
        If thatPoint > -1 Then
            wipPoints(thisPoint) = thatPoint
            Exit Sub
        End If
        ' Adding 8 keeps the index non-negative, because VB Mod takes the sign of the dividend.
        ' For thisPoint 0, the left side reads NW (7), W (6) and SW (5), and the right side reads
        ' NE (1), E (2) and SE (3).
        Dim far_left = knownPoints((thisPoint - 3 + 8) Mod 8)
        Dim left = knownPoints((thisPoint - 2 + 8) Mod 8)
        Dim next_left = knownPoints((thisPoint - 1 + 8) Mod 8)
        Dim next_right = knownPoints((thisPoint + 1 + 8) Mod 8)
        Dim right = knownPoints((thisPoint + 2 + 8) Mod 8)
        Dim far_right = knownPoints((thisPoint + 3 + 8) Mod 8)

        ' The branch is chosen by which of the four nearest slots are recorded. Whenever both
        ' adjacent slots are recorded, the adjacent-pair branch below is taken, whatever the
        ' two-step slots hold.
        If left = -1 And next_left = -1 And next_right = -1 And right = -1 Then
            'set 0
            wipPoints(thisPoint) = 0
        ElseIf left = -1 And next_left = -1 And next_right = -1 And right > -1 Then
            ' With only a two-step neighbour recorded, the estimate is half of it; for example,
            ' right=6 gives 3.
            wipPoints(thisPoint) = right * 0.5
        ElseIf left > -1 And next_left = -1 And next_right = -1 And right = -1 Then
            wipPoints(thisPoint) = left * 0.5
        ElseIf left > -1 And next_left = -1 And next_right = -1 And right > -1 Then
            ' With both two-step neighbours recorded, the estimate is their mean; for example, 4
            ' and 6 give 5.
            wipPoints(thisPoint) = (left + right) * 0.5

        ElseIf left = -1 And next_left = -1 And next_right > -1 And right = -1 Then
            wipPoints(thisPoint) = next_right

        ElseIf left = -1 And next_left > -1 And next_right = -1 And right = -1 Then
            wipPoints(thisPoint) = next_left

        ElseIf next_left > -1 And next_right > -1 Then
            ' Starts from the smaller adjacent value times √2, since (a²·2)^0.5 = a·√2, then caps
            ' the result at the larger neighbour and at their mean. For example, next_left=4 and
            ' next_right=2 gives 2.83, and the caps of 4 and 3 leave it at 2.83.
            If next_left > next_right Then
                wipPoints(thisPoint) = (next_right ^ 2 * 2) ^ 0.5

                'earlier in other places, we added the purported area of the equilateral 
                'triangles made by 22.5 degree points over to the right or left
                'but we want to contain summational area compass point information within the
                'circle of radius maximum extrapolated. few triangles are equilateral.
                'the side of one triangle may be the hypotenuse of the other.

                'attempt an ad hoc to make Area sums commutative with non-arbitrary answers
                If far_right > next_left Then
                    ' Example: next_left=4, next_right=2 and far_right=5 gives ((2·4/5+2)/2)·√2 =
                    ' 1.8·1.414 ≈ 2.55.
                    wipPoints(thisPoint) = ((((next_right * next_left) / far_right + next_right) / 2) ^ 2 * 2) ^ 0.5
                End If

                'do not exceed surrounding data points
                If wipPoints(thisPoint) > next_left Then wipPoints(thisPoint) = next_left

                'never equal to or greater than the average of the two surrounding data points
                'prevents circular interdependence if only two surrounding data points
                If wipPoints(thisPoint) > (next_left + next_right) / 2 Then wipPoints(thisPoint) = (next_left + next_right) / 2
            Else
                ' Mirror case, used when next_right is larger or the two are equal. For example, 3
                ' and 3 gives 4.24, which is then capped to 3.
                wipPoints(thisPoint) = (next_left ^ 2 * 2) ^ 0.5
                If far_left > next_right Then
                    wipPoints(thisPoint) = ((((next_left * next_right) / far_left + next_left) / 2) ^ 2 * 2) ^ 0.5
                End If
                If wipPoints(thisPoint) > next_right Then wipPoints(thisPoint) = next_right
                If wipPoints(thisPoint) > (next_left + next_right) / 2 Then wipPoints(thisPoint) = (next_left + next_right) / 2
            End If

        ElseIf left = -1 And next_left > -1 And next_right = -1 And right > -1 Then
            ' Averages the adjacent value with half the two-step value; for example, next_left=4
            ' and right=2 gives (4+1)/2 = 2.5.
            wipPoints(thisPoint) = ((next_left + (right / 2)) * 0.5)

        ElseIf left > -1 And next_left = -1 And next_right > -1 And right = -1 Then
            wipPoints(thisPoint) = ((left / 2) + next_right) * 0.5
        ElseIf left = -1 And next_left = -1 And next_right > -1 And right > -1 Then
            wipPoints(thisPoint) = ((next_right + (right / 2)) * 0.5)

        ElseIf left > -1 And next_left > -1 And next_right = -1 And right = -1 Then
            wipPoints(thisPoint) = ((left / 2) + next_left) * 0.5

        ElseIf left > -1 And next_left > -1 And next_right = -1 And right > -1 Then
            ' For example, next_left=4 and right=6 gives (4+5)/2 = 4.5; left is not used in this
            ' formula.
            wipPoints(thisPoint) = (next_left + ((next_left + right) / 2)) / 2

        ElseIf left > -1 And next_left = -1 And next_right > -1 And right > -1 Then
            ' For example, left=2, right=6 and next_right=4 gives (4+4)/2 = 4.
            wipPoints(thisPoint) = (((left + right) / 2) + next_right) / 2

        ElseIf left = -1 And next_left > -1 And next_right > -1 And right > -1 Then
            wipPoints(thisPoint) = (next_left + next_right + (right / 2)) / 2.5

        ElseIf left > -1 And next_left > -1 And next_right > -1 And right = -1 Then
            wipPoints(thisPoint) = next_left + next_right + (right / 2) / 2.5
        ElseIf left > -1 And next_left > -1 And next_right > -1 And right > -1 Then
            wipPoints(thisPoint) = (((left + right) / 2) + (next_left + next_right)) * 0.5


        End If
    End Sub

    ''' <summary>
    ''' True only when O is recorded (0 counts) and every direction is -1.
    ''' </summary>
    Public Function HasCentrePointOnly() As Boolean
        If N = -1 And NE = -1 And E = -1 And SE = -1 And S = -1 And SW = -1 And W = -1 And NW = -1 And O > -1 Then
            Return True
        End If
        Return False
    End Function
    Private Sub AddPoints(ps2 As PointCollection, realValue As Double, virtualValues As PointCollection, index As Integer)
        Dim p1 = virtualValues(index)
        If realValue > -1 Then
            Dim p2 = virtualValues((index - 1 + 8) Mod 8)
            Dim p3 = virtualValues((index + 1) Mod 8)
            If p1.X = 0 Then
                ps2.Add(New Point(p1.X + (p2.X * 0.5), p1.Y))
                ps2.Add(p1)
                ps2.Add(New Point(p1.X + (p3.X * 0.5), p1.Y))
            ElseIf p1.Y = 0 Then
                ps2.Add(New Point(p1.X, p1.Y + (p2.Y * 0.5)))
                ps2.Add(p1)
                ps2.Add(New Point(p1.X, p1.Y + (p3.Y * 0.5)))
            Else
                Dim px = ((Math.Abs(p1.X * 0.5)) * 0.5)
                Dim py = ((Math.Abs(p1.Y * 0.5)) * 0.5)
                If p1.Y < 0 Then px = -px
                If p1.X > 0 Then py = -py
                ps2.Add(New Point(p1.X + px, p1.Y + py))
                ps2.Add(p1)
                ps2.Add(New Point(p1.X - px, p1.Y - py))
            End If

        Else
            ps2.Add(p1)
        End If
    End Sub

    ''' <summary>
    ''' Maps one direction to a point. x and y are its horizontal and vertical magnitudes, and NaN
    ''' means that axis is unused. A value of -1 is replaced by the circle (O) value, diagonals are
    ''' shrunk by Get45, and the invert flags pick the quadrant. Because the final Y is negated, N
    ''' comes out at (0,N), S at (0,-S), E at (E,0) and W at (-W,0).
    ''' </summary>
    Private Function ScalePoint(x As Double, y As Double, circleX As Double, circleY As Double, is45 As Boolean, invertX As Boolean, invertY As Boolean) As Point
        If Double.IsNaN(x) And Double.IsNaN(y) And Double.IsNaN(O) Then
            If is45 Then
                x = Get45(circleX)
            Else
                x = circleX
            End If
            If is45 Then
                y = Get45(circleY)
            Else
                y = circleY
            End If
        ElseIf is45 Then
            If x = -1 Then x = circleX
            If y = -1 Then y = circleY
            If Double.IsNaN(x) Then x = 0
            If Double.IsNaN(y) Then y = 0
            x = Get45(x)
            y = Get45(y)
        Else
            If x = -1 Then x = circleX
            If y = -1 Then y = circleY
            If Double.IsNaN(x) Then x = 0
            If Double.IsNaN(y) Then y = 0
        End If
        If invertX Then x = -x
        If invertY Then y = -y
        Return New Point(x, -y)
    End Function

    ''' <summary>
    ''' Gives the side of a right isosceles triangle with the given hypotenuse, h/√2, keeping the
    ''' sign; for example, 4 gives 2.83 and -4 gives -2.83.
    ''' </summary>
    Private Function Get45(hypotenuse As Double) As Double
        If hypotenuse = 0 Then Return 0
        If hypotenuse < 0 Then Return -(((hypotenuse ^ 2) / 2) ^ 0.5)
        Return ((hypotenuse ^ 2) / 2) ^ 0.5
    End Function

    Public Overrides ReadOnly Property Summary As String
        Get
            ' Uses abbreviated directions on one line, separated by spaces.
            Return CompassSummary(False, " ")
        End Get
    End Property
    Public ReadOnly Property SummaryExcel As String
        Get
            ' With the setting on, vbLf puts each entry on its own line; the final Trim removes
            ' the leading line feed.
            If arbDBStatic.Settings.SplitCrownSpread Then
                Return CompassSummary(False, vbLf)
            Else
                Return CompassSummary(False, " ")
            End If
        End Get
    End Property

    Public Function CompassSummary(cardinalInFull As Boolean, seperator As String) As String
        Dim measurementUnits = "m"
        ' The unit suffix is dropped entirely when the setting is off.
        If Not arbDBStatic.Settings.ShowMInExcelHeight Then measurementUnits = ""


        Dim sb As New System.Text.StringBuilder
        Dim hasDirectionalData As Boolean
        For Each p In {N, NE, E, SE, S, SW, W, NW}
            If p > 0 Then hasDirectionalData = True
        Next

        ' With a positive O and at least one positive direction, the four cardinals always appear,
        ' falling back to O, while diagonals appear only when recorded. For example, O=3 and N=4
        ' lists N 4m, E 3m, S 3m and W 3m, each direction joined to its value by CompassPointJoin.
        If O > 0 And hasDirectionalData Then
            If N >= 0 Then Append(sb, "N", N, measurementUnits, cardinalInFull, seperator) Else Append(sb, "N", O, measurementUnits, cardinalInFull, seperator)
            If NE >= 0 Then Append(sb, "NE", NE, measurementUnits, cardinalInFull, seperator)
            If E >= 0 Then Append(sb, "E", E, measurementUnits, cardinalInFull, seperator) Else Append(sb, "E", O, measurementUnits, cardinalInFull, seperator)
            If SE >= 0 Then Append(sb, "SE", SE, measurementUnits, cardinalInFull, seperator)
            If S >= 0 Then Append(sb, "S", S, measurementUnits, cardinalInFull, seperator) Else Append(sb, "S", O, measurementUnits, cardinalInFull, seperator)
            If SW >= 0 Then Append(sb, "SW", SW, measurementUnits, cardinalInFull, seperator)
            If W >= 0 Then Append(sb, "W", W, measurementUnits, cardinalInFull, seperator) Else Append(sb, "W", O, measurementUnits, cardinalInFull, seperator)
            If NW >= 0 Then Append(sb, "NW", NW, measurementUnits, cardinalInFull, seperator)
        Else
            ' Otherwise O is printed unlabelled, followed by each recorded direction; for example,
            ' O=3 alone gives "3m".
            If O >= 0 Then Append(sb, "", O, measurementUnits, cardinalInFull, seperator)
            If N >= 0 Then Append(sb, "N", N, measurementUnits, cardinalInFull, seperator)
            If NE >= 0 Then Append(sb, "NE", NE, measurementUnits, cardinalInFull, seperator)
            If E >= 0 Then Append(sb, "E", E, measurementUnits, cardinalInFull, seperator)
            If SE >= 0 Then Append(sb, "SE", SE, measurementUnits, cardinalInFull, seperator)
            If S >= 0 Then Append(sb, "S", S, measurementUnits, cardinalInFull, seperator)
            If SW >= 0 Then Append(sb, "SW", SW, measurementUnits, cardinalInFull, seperator)
            If W >= 0 Then Append(sb, "W", W, measurementUnits, cardinalInFull, seperator)
            If NW >= 0 Then Append(sb, "NW", NW, measurementUnits, cardinalInFull, seperator)

        End If
        ' Trim drops the separator that Append puts before the first entry.
        Return sb.ToString.Trim
    End Function

    Public Function CompassAverage() As Double
        ' Mean of the value list from the parameterless GetPoints, rounded to one decimal using
        ' Math.Round's default round-half-to-even. An empty list gives 0.
        Dim ps = GetPoints()
        If ps.Count = 0 Then Return 0
        Dim tot As Double
        For Each p In ps
            tot += p
        Next
        Return Math.Round(tot / ps.Count, 1)
    End Function
    Public Function CompassMinimum() As Double
        ' Smallest value in the same list, or 0 when the list is empty.
        Dim ps = GetPoints()
        If ps.Count = 0 Then Return 0
        Dim min As Double?
        For Each p In ps
            If min Is Nothing OrElse min > p Then
                min = p
            End If
        Next
        If min Is Nothing Then Return 0
        Return min
    End Function

    Private Function GetPoints() As List(Of Double)
        Dim ps As New List(Of Double)
        ' The sum includes the -1 sentinels, so this differs from CompassSummary's test. For
        ' example, O=3, N=4 and the rest -1 sums to -3 and takes the second branch, giving [3,4].
        ' O=3 with the four cardinals at 4 and the diagonals at -1 sums to 12 and gives [4,4,4,4].
        If O > 0 And N + NE + E + SE + S + SW + W + NW > 0 Then
            If N >= 0 Then ps.Add(N) Else ps.Add(O)
            If NE >= 0 Then ps.Add(NE)
            If E >= 0 Then ps.Add(E) Else ps.Add(O)
            If SE >= 0 Then ps.Add(SE)
            If S >= 0 Then ps.Add(S) Else ps.Add(O)
            If SW >= 0 Then ps.Add(SW)
            If W >= 0 Then ps.Add(W) Else ps.Add(O)
            If NW >= 0 Then ps.Add(NW)
        Else
            If O >= 0 Then ps.Add(O)
            If N >= 0 Then ps.Add(N)
            If NE >= 0 Then ps.Add(NE)
            If E >= 0 Then ps.Add(E)
            If SE >= 0 Then ps.Add(SE)
            If S >= 0 Then ps.Add(S)
            If SW >= 0 Then ps.Add(SW)
            If W >= 0 Then ps.Add(W)
            If NW >= 0 Then ps.Add(NW)
        End If
        Return ps
    End Function


    ''' <summary>
    ''' Puts the separator before every entry. Directions are spelled out when cardinalInFull is
    ''' set; other labels, including the empty one for O, pass through unchanged. quantity.ToString
    ''' uses the current culture.
    ''' </summary>
    Private Sub Append(sb As System.Text.StringBuilder, direction As String, quantity As Double, units As String, cardinalInFull As Boolean, seperator As String)
        If cardinalInFull Then
            Select Case direction
                Case "N"
                    direction = "north"
                Case "NE"
                    direction = "northeast"
                Case "E"
                    direction = "east"
                Case "SE"
                    direction = "southeast"
                Case "S"
                    direction = "south"
                Case "SW"
                    direction = "southwest"
                Case "W"
                    direction = "west"
                Case "NW"
                    direction = "northwest"
            End Select
        End If
        ' Any non-empty string compares greater than "", so only the unlabelled O entry takes the
        ' bare-quantity form.
        If direction > "" Then
            sb.Append(seperator & direction & arbDBStatic.Settings.CompassPointJoin & quantity.ToString & units)
        Else
            sb.Append(seperator & quantity.ToString & units)
        End If
    End Sub

End Class

''' <summary>
''' The drawing's own helper for spline knot vectors.
''' </summary>
Friend Module KnotVectorExtender
    ''' <summary>
    ''' Rescales the knots in place to run from 0 to length, e.g. knots 0, 0.5, 1 with length 8
    ''' become 0, 4, 8.
    ''' </summary>
    Public Sub Scale(knots As Double(), length As Double)
        Dim first = knots(0), span = knots(knots.Length - 1) - first
        For i = 0 To knots.Length - 1
            knots(i) = (knots(i) - first) / span * length
        Next
    End Sub
End Module

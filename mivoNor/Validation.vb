Public Module Validation

    ''' <summary>
    ''' Throws a ValidationException naming the field when the text is shorter than minLength or
    ''' longer than maxLength; Nothing counts as empty.
    ''' </summary>
    Public Sub ValidateText(ByVal value As String, ByVal description As String, ByVal minLength As Integer, ByVal maxLength As Integer)
        Dim length As Integer = If(value Is Nothing, 0, value.Length)
        If length < minLength Then Throw New ValidationException(description, description & " must be at least " & minLength & " characters long")
        If length > maxLength Then Throw New ValidationException(description, description & " must be no more than " & maxLength & " characters long")
    End Sub

    ''' <summary>
    ''' Compares element by element, then by length, and Nothing sorts before any array.
    ''' </summary>
    Public Function CompareByteArray(item1 As Byte(), item2 As Byte()) As Integer
        ' negative if item1 is less, 0 if the same and positive if item1 is more than item2
        If item1 Is Nothing And item2 Is Nothing Then Return 0
        If item1 IsNot Nothing And item2 Is Nothing Then Return 1
        If item1 Is Nothing And item2 IsNot Nothing Then Return -1
        For i As Integer = 0 To item1.Length - 1
            ' The first differing byte decides the result, so {1,5} against {1,7} gives a negative
            ' value.
            If i >= item2.Length Then Return 1
            Dim result As Integer = item1(i).CompareTo(item2(i))
            If result <> 0 Then Return result
        Next
        Return item1.Length.CompareTo(item2.Length)
    End Function

End Module

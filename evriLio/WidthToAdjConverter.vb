Imports System.Windows.Data
Imports mivoNor


<ValueConversion(GetType(Double), GetType(Integer))>
Public Class WidthToAdjConverter
    Implements IValueConverter


    Private Shared instance As WidthToAdjConverter

    ''' <summary>
    ''' Returns 1 only for a Double width below 600, and 0 for zero or empty values. An Integer or
    ''' non-empty String width always gives 0. For example, 599.5 gives 1 and 600 gives 0.
    ''' </summary>
    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As Globalization.CultureInfo) As Object _
                            Implements IValueConverter.Convert
        ' -- Conversion logic --
        If (TypeOf value Is Double AndAlso CDbl(value) = 0) OrElse (TypeOf value Is Integer AndAlso CInt(value) = 0) OrElse
            (TypeOf value Is String AndAlso CStr(value) = "") Then
            'returns the ADJ column invisible
            Return 0
        ElseIf (TypeOf value Is Double AndAlso CDbl(value) < 600) Then
            'if in narrow screen then returns the ADJ column visible and span the two remaining columns
            Return 1
        Else
            'if in wide screen then still returns the ADJ column invisible to avoid big gap between columns
            Return 0
        End If

    End Function

    ''' <summary>
    ''' An empty string maps back to 0; any other value passes through unchanged.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As Globalization.CultureInfo) _
                                As Object Implements IValueConverter.ConvertBack

        If CStr(value) = "" Then
            Return 0
        Else
            Return value
        End If
    End Function

    Public Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        If instance Is Nothing Then
            instance = New WidthToAdjConverter
        End If
        Return instance
    End Function

End Class

Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

''' <summary>
''' True gives Collapsed; anything else Visible.
''' </summary>
Public Class TrueToCollapsedConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(TypeOf value Is Boolean AndAlso CBool(value), Visibility.Collapsed, Visibility.Visible)
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return TypeOf value Is Visibility AndAlso CType(value, Visibility) <> Visibility.Visible
    End Function
End Class

''' <summary>
''' True gives Visible and False Collapsed; the parameter "normal" turns that round.
''' </summary>
Public Class BoolToVisibilityConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim show As Boolean = TypeOf value Is Boolean AndAlso CBool(value)
        If "normal".Equals(parameter) Then show = Not show
        Return If(show, Visibility.Visible, Visibility.Collapsed)
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

''' <summary>
''' A tree survey's risk comments of the comment type whose key is the parameter, which a binding
''' path can't pass to RiskCommentsByType.
''' </summary>
Public Class RiskCommentsByTypeConverter
    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return If(value Is Nothing, Nothing, CType(value, mivoNor.TreeSurvey).RiskCommentsByType(parameter))
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class

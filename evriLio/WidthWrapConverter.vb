' Converts a number to a Boolean that is True only above 600. The conversion is one way, and
' ProvideValue hands out a single shared instance.
Imports System.Xaml
Imports mivoNor
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows

<ValueConversion(GetType(Integer), GetType(Boolean))>
Public Class WidthWrapConverter
    Implements IValueConverter
    Private Shared instance As WidthWrapConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try

            ' CInt rounds half to even, so 600.5 becomes 600 and gives False, while 601 gives
            ' True. Nothing converts to 0 and gives False.
            If CInt(value) > 600 Then
                Return True
            Else
                Return False
            End If

        Catch
        End Try
        ' This line is reached only when CInt throws, for example on non-numeric text.
        Return System.Windows.Visibility.Visible
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Nothing
    End Function

    Public Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object

        ' The instance is created on the first call and reused afterwards.
        If instance Is Nothing Then
            instance = New WidthWrapConverter()
        End If

        Return instance
    End Function
End Class

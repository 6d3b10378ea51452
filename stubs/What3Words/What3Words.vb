' Stand-in for the what3words API client (what3words.dotnet.wrapper). The service can't be had
' here, so every request answers that it did not succeed (no words).
Namespace what3words.dotnet.wrapper
    Public Class What3WordsV3
        Public Sub New(apiKey As String)
        End Sub

        Public Function ConvertTo3WA(coordinates As models.Coordinates) As ConvertTo3WARequest
            Return New ConvertTo3WARequest()
        End Function
    End Class

    Public Class ConvertTo3WARequest
        ''' <summary>
        ''' Always an unsuccessful response with no Data.
        ''' </summary>
        Public Function RequestAsync() As Task(Of response.APIResponse(Of models.Address))
            Return Task.FromResult(New response.APIResponse(Of models.Address)())
        End Function
    End Class
End Namespace

Namespace what3words.dotnet.wrapper.models
    Public Class Coordinates
        Public Sub New(lat As Double, lng As Double)
        End Sub
    End Class

    Public Class Address
        Public Property Words As String
    End Class
End Namespace

Namespace what3words.dotnet.wrapper.response
    Public Class APIResponse(Of T)
        Public Property IsSuccessful As Boolean
        Public Property Data As T
    End Class
End Namespace

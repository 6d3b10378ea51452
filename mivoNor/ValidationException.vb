''' <summary>
''' An ApplicationException whose Message returns the error text given to either constructor; the
''' two-argument form stores only that text, not the source.
''' </summary>
Public Class ValidationException
    Inherits ApplicationException

    Private msMessage As String

    ' Methods
    Public Sub New(ByVal ErrorMessage As String)
        Me.msMessage = ErrorMessage
    End Sub

    Public Sub New(ByVal Source As String, ByVal ErrorMessage As String)
        Me.msMessage = ErrorMessage
    End Sub

    ' Properties
    Public Overrides ReadOnly Property Message As String
        Get
            Return Me.msMessage
        End Get
    End Property

End Class

''' <summary>
''' Holds a computed value until IsSet is cleared. Clearing IsSet also resets Value.
''' </summary>
Public Class CachedValue(Of T)
    Private _IsSet As Boolean
    Public Property IsSet As Boolean
        Get
            Return _IsSet
        End Get
        Set(value As Boolean)
            _IsSet = value
            If Not value Then Me.Value = Nothing
        End Set
    End Property
    Public Property Value As T
End Class

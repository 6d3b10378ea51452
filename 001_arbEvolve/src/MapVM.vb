Public Class MapVM
    Inherits BaseVM
End Class

Public Class MapUI
End Class

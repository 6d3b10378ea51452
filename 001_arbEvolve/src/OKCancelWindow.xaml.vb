Public Class OKCancelWindow
End Class

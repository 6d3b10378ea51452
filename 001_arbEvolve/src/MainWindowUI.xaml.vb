Public Class MainWindowUI
End Class

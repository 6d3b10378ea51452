Public Class TreeViewsUI
End Class

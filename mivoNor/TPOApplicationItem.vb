' A base for items attached to a TPO application, holding that application and a default summary
' image of Nothing.
Imports System.Windows.Media.Imaging

Public MustInherit Class TPOApplicationItem
    Inherits BaseItem

    Public Sub New(ByVal tpoApplication As TPOApplication)
        MyBase.New()
        Me.TPOApplication = tpoApplication
    End Sub
    Public TPOApplication As TPOApplication

    Public Overridable ReadOnly Property SummaryImage As BitmapSource
        Get
            Return Nothing
        End Get
    End Property

End Class

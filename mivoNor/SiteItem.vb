' A base for items attached to a site, exposing the site and an empty default summary image.
Imports System.Windows.Media.Imaging

Public MustInherit Class SiteItem
    Inherits BaseItem
    Public Sub New(ByVal Site As Site)
        MyBase.New()
        Me.Site = Site
    End Sub
    Public Site As Site

    Public Overridable ReadOnly Property SummaryImage As BitmapSource
        Get
            Return Nothing
        End Get
    End Property

End Class

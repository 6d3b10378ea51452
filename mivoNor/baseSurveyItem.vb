' Base for survey items: holds the owning Survey, requires subclasses to supply summary text, and
' returns no summary image unless overridden.
Imports System.Runtime.Serialization.Formatters.Binary
Imports arbSerialisation
Public MustInherit Class BaseSurveyItem
    Inherits IQItem
    Public Survey As Survey
    Public MustOverride ReadOnly Property Summary As String
    Public Overridable ReadOnly Property SummaryImage As System.Windows.Media.Imaging.BitmapSource
        Get
            Return Nothing
        End Get
    End Property
    Sub New(survey As Survey)
        Me.Survey = survey
    End Sub
End Class

''' <summary>
''' Declares the class RiskAssessmentUI, which adds no members or behaviour of its own.
''' </summary>
Public Class RiskAssessmentUI
End Class

''' <summary>
''' Declares the SurveyUI view class, which adds no members of its own.
''' </summary>
Public Class SurveyUI

End Class

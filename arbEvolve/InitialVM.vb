' Holds settable starting state: busy with status text "Loading", ShowSurveyList as the only Show
' flag set to True, and ref and CurrentSurvey both empty.
Imports mivoNor

Public Class InitialVM
    Public Property LoadingStatus As String = "Loading"
    Public Property IsBusy As Boolean = True
    Public Property SurveyTemplates As Boolean = False
    Public Property ShowSurveyDetails As Boolean = False
    Public Property ShowSurveyList As Boolean = True
    Public Property ShowSetup As Boolean = False
    Public Property ShowSurveyReports As Boolean = False
    Public Property ShowRiskAssessment As Boolean = False
    Public Property ShowTreeList As Boolean = False
    Public Property ShowTree As Boolean = False
    Public Property ref As mivoNor.arbDBStatic = Nothing
    ''' <summary>
    ''' Starts as Nothing, so any reader must check that a survey has been set before using it.
    ''' </summary>
    Public Property CurrentSurvey As Survey = Nothing

End Class

''' <summary>
''' What the library asks of the program's main view model, held in MainArbEvolve.ViewModel.
''' </summary>
Public Interface IViewModel
    Property ShowOakTree As Boolean
    Property ShowSurveyReports As Boolean
    Property ShowTreeList As Boolean
    Property ShowTreeEdit As Boolean
    Sub ShowSetupUsers()
    Sub RunWordReport(report As Report)
End Interface

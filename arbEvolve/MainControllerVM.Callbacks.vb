Imports mivoNor
Imports evriLio

Partial Public Class MainControllerVM

    ''' <summary>
    ''' Set once Initialise has done the basic setup, so later calls return straight away.
    ''' </summary>
    Private _Initialised As Boolean

    ''' <summary>
    ''' The report RunReport last dispatched, read by its completion RunAsyncReport.
    ''' </summary>
    Private runningReport As Report

    ''' <summary>
    ''' Completion of the Word, CAD and KeyTree reports, on the UI thread. The CAD and KeyTree
    ''' exports run here, after the status text has been shown.
    ''' </summary>
    Private Sub RunAsyncReport(ex As Exception)
        Dim rpt = runningReport
        runningReport = Nothing
        If ex IsNot Nothing Then
            EH.Log(ex)
        ElseIf rpt IsNot Nothing AndAlso rpt.IsCAD Then
            ExportToDWG()
        ElseIf rpt IsNot Nothing AndAlso rpt.IsKeyTree Then
            ExportToKeyTree()
        End If
        SetSynchStatus("")
    End Sub

    ''' <summary>
    ''' Merges the current survey's trees into the Word template to a new document, saved beside
    ''' the survey. A [[name]] placeholder takes the Excel template of that name, run for the survey.
    ''' </summary>
    Public Sub RunWordReport(report As Report) Implements IViewModel.RunWordReport
        Dim survey = CurrentSurvey
        ACExcel.MailMerge(survey.Trees.ToTable(True, report.IsWorksOnly), report, ACExcel.MergeTos.NewDocument,
                          survey.SaveAsFileName(report.TemplateFile, "doc"), survey, ExcelReportTemplates,
                          Function(r) ArbExcel.ExportSurvey(r.TemplateFile, survey.SaveAsFileName(r.TemplateFile, "xlsx"), survey,
                                                            Settings.SortTreesByType, r.IsWorksOnly, AddressOf UpdateTaskDialogStatus).Result)
    End Sub

    ''' <summary>
    ''' Second half of OpenSurvey, once "Opening survey" has been shown: the survey becomes the
    ''' current one, open for editing.
    ''' </summary>
    Private Sub OpenSurveyReturn(survey As Survey)
        SetSynchStatus("")
        Try
            survey.IsEnabled = True
            CurrentSurvey = survey
            survey.ValidateSurveyInput()
            survey.IsUnEdited = False
            survey.IsOpen = True
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Completion of LoadSetupUI, on the UI thread: builds the setup screen and shows it.
    ''' </summary>
    Private Sub LoadSetupUI(ex As Exception)
        Try
            _SetupUI = New SetupUI
        Catch ex1 As Exception
            EH.Log(ex1)
        End Try
        OnPropertyChanged("SetupUI")
    End Sub

End Class

' Runs the actions behind report entries and loads the dashboard chart data. RunReport reads the
' flags of the Report that raised the event and picks one path: upload, merge, import, the risk
' assessment view, a background CAD, KeyTree or Word run, or an Excel export. Each path sets a
' status text first with SetSynchStatus, and either RunReport or the helper's own Finally clears
' it. Synchronise opens the current survey if needed, backs it up, uploads it and then offers to
' archive it. MergeSurveys copies trees whose GUID is not yet in the current survey, revalidates
' every tree and saves the survey file.
Imports System.Windows
Imports mivoNor
Imports evriLio

Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements mivoNor.IViewModel

    ''' <summary>
    ''' Gets the dataset of the "DASHCHARTS" report through WebApiVM and builds the chart data from
    ''' it; when Reports is Nothing, neither the data nor the loading flag changes.
    ''' </summary>
    Private Async Sub LoadChartDataAsync()
        If Me.Reports IsNot Nothing Then
            Dim vm As New WebApiVM
            Dim ds As DataSet = Await vm.RunReport(Me.Reports.ItemByKey("DASHCHARTS"))
            _ChartData = acCharting.Initialise(ds)
            _IsLoadingChartData = False
            ' The backing fields are set directly, so both change notifications have to be raised
            ' here by hand.
            OnPropertyChanged("ChartData")
            OnPropertyChanged("IsLoadingChartData")
        End If
    End Sub

    ''' <summary>
    ''' Event handler whose sender must be a Report; any other sender leaves through the Exit Sub
    ''' inside the Try, which skips the final status reset.
    ''' </summary>
    Private Async Sub RunReport(sender As Object, e As EventArgs)
        Dim rpt As Report = TryCast(sender, Report)
        Try
            If rpt Is Nothing Then Exit Sub
            runningReport = rpt
            If rpt.IsSynch Then
                SetSynchStatus("Synchronising")
                Await Me.Synchronise()
            ElseIf rpt.IsMerge Then
                SetSynchStatus("Merging")
                Await MergeSurveys()
            ElseIf rpt.IsImport Then
                SetSynchStatus("Importing")
                ImportVM.ImportSurvey()
            ElseIf rpt.IsRiskAssessment Then
                Me.ShowRiskAssessment = True
            ElseIf rpt.IsCAD Then
                SetSynchStatus("Exporting CAD drawing")
                ' The CAD and KeyTree paths start a timed background task and leave with Exit Sub,
                ' so the status text stays set after this handler returns.
                TimedBackgroundWorker.RunTaskAsync("RunReport", Nothing, AddressOf RunAsyncReport, 1000)
                Exit Sub
            ElseIf rpt.IsKeyTree Then
                SetSynchStatus("Exporting KeyTree XML")
                TimedBackgroundWorker.RunTaskAsync("RunReport", Nothing, AddressOf RunAsyncReport, 1000)
                Exit Sub
            ElseIf rpt.IsExcel Then
                SetSynchStatus("Exporting " & rpt.ReportTitle)
                ' ExportToExcel is passed as the callback, and its Finally clears the status that
                ' is set here.
                rpt.ExportToExcelAsync(AddressOf ExportToExcel, AddressOf UpdateTaskDialogStatus)
                Exit Sub
            ElseIf rpt.IsWord Then
                SetSynchStatus("Running report")
                ' The Word path falls through to the reset at the end, so its status text is
                ' cleared as soon as the background task has been started.
                InstantBackgroundWorker.RunTaskAsync(AddressOf rpt.RunAsyncReport, AddressOf RunAsyncReport)
            End If
        Catch ex As ValidationException
            EH.Log(ex)
        Catch ex As Exception
            If rpt IsNot Nothing Then
                If rpt.IsSynch Then
                    EH.Log(New ApplicationException("The following Error occured When trying To synchronise:   " & vbNewLine & ex.Message, ex))
                ElseIf rpt.IsCAD Then
                    EH.Log(New ApplicationException("The following error occured when trying to export to DXF format:" & vbNewLine & ex.Message, ex))
                ElseIf rpt.IsMerge Then
                    EH.Log(New ApplicationException("The following error occured when trying to merge:" & vbNewLine & ex.Message, ex))
                ElseIf rpt.IsImport Then
                    EH.Log(New ApplicationException("The following error occured when trying to import:" & vbNewLine & ex.Message, ex))
                Else
                    EH.Log(New ApplicationException("The following error occured when trying to run report '" & rpt.ReportTitle & "'" & vbNewLine & ex.Message, ex))
                End If
            Else
                EH.Log(ex)
            End If
        End Try

        SetSynchStatus("")
    End Sub

    ''' <summary>
    ''' A report with ID above 0 runs on the server and each returned table is exported; otherwise
    ''' the survey is exported through its template or as a single plain tree table.
    ''' </summary>
    Public Async Sub ExportToExcel(rpt As Report, status As ArbExcel.dsUpdateStatus)
        Try
            If rpt.ID > 0 Then ' Export from DB
                Dim vm As New WebApiVM
                Dim ds As DataSet = Await vm.RunReport(rpt)
                Dim lst As New List(Of DataTable)
                For Each t As DataTable In ds.Tables
                    lst.Add(t)
                Next
                ACExcel.ExportTableToExcel(lst.ToArray, False, Nothing)
                Exit Sub
            End If
            ' A VB string comparison treats Nothing as "", so this is true only for a non-empty
            ' template path.
            If rpt.TemplateFile > "" Then
                Dim ex As New ArbExcel
                Dim template As String = rpt.TemplateFile

                Dim FileName As String = ""
                If CurrentSurvey IsNot Nothing Then
                    ' FileName stays "" when no survey is open.
                    FileName = CurrentSurvey.SaveAsFileName(template, "xlsx")
                End If
                Dim ok As Object = Await ArbExcel.ExportSurvey(template, FileName, CurrentSurvey, Me.Settings.SortTreesByType, rpt.IsWorksOnly, status)
                ' The success message appears only when ExportSurvey returns an object.
                If ok IsNot Nothing Then
                    SetSynchStatus("")
                    EH.MsgBox("Survey has been output to Excel", MessageBoxImage.Information)
                End If
            Else
                ' Without a template, only the current survey's trees are exported, as one table.
                ACExcel.ExportTableToExcel(New DataTable() {CurrentSurvey.Trees.ToTable(False, False)}, False, Nothing)
            End If
        Catch ex As Exception
            EH.Log(ex)
        Finally
            SetSynchStatus("")
        End Try
    End Sub

    ''' <summary>
    '''     Description: Uploading survey via WebAPI
    ''' </summary>
    Private Async Function Synchronise() As Task
        Try
            If CurrentSurvey Is Nothing Then Exit Function
            ' Address1 fills an empty site name, so a site with only an address still passes the 1
            ' to 400 length check that follows; a failed check is logged by the Catch below.
            If CurrentSurvey.Site.Address1 > "" And CurrentSurvey.Site.SiteName = "" Then
                CurrentSurvey.Site.SiteName = CurrentSurvey.Site.Address1
            End If
            Validation.ValidateText(CurrentSurvey.Site.SiteName, "Site name", 1, 400)

            If Not CurrentSurvey.IsOpen Then
                LoadingStatus = "Opening .."
                SetSynchStatus("Opening survey ...")
                ' Awaiting the delay returns control to the UI thread for 250 ms before the
                ' synchronous loading calls, so the new status text can be drawn.
                Await Task.Delay(250)
                CurrentSurvey.LoadSurveyDataNow()
                CurrentSurvey.DoOpenSurvey()
                OpenSurveyNow()
                ' If the open sequence did not leave the survey open, the upload is dropped; the
                ' Finally block still clears both status values.
                If Not CurrentSurvey.IsOpen Then
                    Exit Function
                End If
            End If
            LoadingStatus = "Uploading .."
            SetSynchStatus("Uploading survey ...")
            Await Task.Delay(250)

            ' The backup is written before the upload starts.
            XmlDataFile.CreateBackUp(CurrentSurvey)
            Await SynchroniseSurvey(CurrentSurvey)
            ' Archiving is offered only after an upload with no errors, and only if the survey is
            ' not archived yet.
            If Not String.IsNullOrEmpty(CurrentSurvey.SynchronisationErrors) Then
                SynchroniseErrors(CurrentSurvey.SynchronisationErrors, "survey")
            Else
                If Not CurrentSurvey.IsArchived Then
                    If EH.MsgBox("The survey has been uploaded" & vbNewLine &
                        "Do you want to archive the local copy?",
                        MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        CurrentSurvey.ArchiveSurvey()
                    End If
                End If
            End If
        Catch ex As Exception
            EH.Log(ex)
        Finally
            SetSynchStatus("")
            LoadingStatus = ""
        End Try
    End Function

    Private Async Function MergeSurveys() As Task
        Try
            If CurrentSurvey Is Nothing Then Return
            Dim vm As New SelectSurveysVM("Select Surveys to merge into this one")
            If vm.ShowDialog = False Then Exit Function
            Dim CountAdded As Integer = 0
            ' Each selected survey is loaded in full, and each of its trees is looked up in the
            ' current survey by TreeGUID with a linear scan.
            For Each ss1 As SelectableObject(Of Survey) In vm.Items
                If ss1.IsSelected Then
                    ss1.Item.LoadSurveyDataNow()
                    For Each tm As Tree In ss1.Item.Trees
                        Dim t As Tree = Nothing
                        For Each t1 As Tree In CurrentSurvey.Trees
                            If tm.TreeGUID = t1.TreeGUID Then
                                t = t1
                                Exit For
                            End If
                        Next
                        ' Only trees whose GUID is missing are added; when the GUID matches, the
                        ' current survey's tree is kept unchanged.
                        If t Is Nothing Then ' merge in new tree
                            ' Clearing the XML nodes means the added tree, its tree surveys and
                            ' everything saved under them keep no node from the source survey,
                            ' so all of it is written into this survey's file.
                            tm.xmlNode = Nothing
                            For Each ts As TreeSurvey In tm.TreeSurveys
                                ' The merged survey's record becomes this survey's.
                                If ts.Survey Is ss1.Item Then ts.Survey = CurrentSurvey
                                ts.xmlNode = Nothing
                                ClearXmlNodes(ts.Photos, ts.RiskComments, ts.InspectionComments, ts.PestAndDiseases)
                            Next
                            ClearXmlNodes(tm.Locations, tm.TreeAttributes, tm.TPOApplications, tm.TreeWorks)
                            For Each work As TreeWork In tm.TreeWorks
                                ClearXmlNodes(work.Comments)
                            Next
                            CurrentSurvey.TreesAdd(tm)
                            CountAdded += 1
                        Else
                            ' Tree already in this survey
                        End If
                    Next
                End If
            Next
            ' Adjust Validation
            For Each tm As Tree In CurrentSurvey.Trees
                ' Every tree is reset and validated again, not only the added ones, so the whole
                ' survey is checked as one set after the merge.
                tm.ValidationReset()
            Next
            CurrentSurvey.Trees.ValidateTrees()
            XmlDataFile.SaveSurveyToFile(CurrentSurvey, True)
            ' For example, merging two surveys that bring 5 trees, 3 of them already present,
            ' reports "2 new trees have been merged into this survey".
            EH.MsgBox(CountAdded & " new trees have been merged into this survey", MessageBoxImage.Information)
        Catch ex As Exception
            EH.Log(ex)
        End Try
        ' Reached after success or a logged error; the early Return and Exit Function leave inside
        ' the Try and skip this reset.
        LoadingStatus = ""
    End Function

    ''' <summary>
    ''' The ParamArray lets several child lists be cleared in one call; Nothing items are skipped,
    ''' but a list that is itself Nothing would make the For Each throw.
    ''' </summary>
    Private Shared Sub ClearXmlNodes(ParamArray lists() As IEnumerable(Of IQItem))
        For Each list In lists
            For Each item In list
                If item IsNot Nothing Then item.xmlNode = Nothing
            Next
        Next
    End Sub
End Class

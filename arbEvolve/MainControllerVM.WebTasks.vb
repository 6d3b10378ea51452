' Runs the controller's web tasks: downloading a site's newest survey into a local XML file,
' saving or fetching reference data through the web API, and posting a survey. Each task except
' the refresh creates its own WebApiVM, and the refresh uses the shared api instance. Most tasks
' report progress with SetSynchStatus before awaiting the call. The save and download paths write
' reference data locally with XmlDataFile.SaveStatic(ref). ArchiveYear is a filter option whose
' shared AgeInMonths flag sets whether ages are compared in months or years.
Imports System.IO
Imports System.Windows

Imports mivoNor
Imports mivoNor.aEStatic
Imports mivoNor.Support.Strings
Imports mivoNor.Support.Numbers


Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel

    ''' <summary>
    ''' Filter limit on how old an archived survey may be, where an Age of 0 means there is no
    ''' limit.
    ''' </summary>
    Public Class ArchiveYear
        ''' <summary>
        ''' Shared by every instance, so changing it switches the unit for all filters at once, both
        ''' when Age is captured and when surveys are checked.
        ''' </summary>
        Public Shared AgeInMonths As Boolean
        Public ReadOnly Property Age As Integer
        ''' <summary>
        ''' Copies the given survey's archive age into Age, using whichever unit AgeInMonths selects
        ''' at the moment of setting.
        ''' </summary>
        Public WriteOnly Property Survey As Survey
            Set(value As Survey)
                If AgeInMonths Then
                    _Age = value.ArchiveAgeMonths
                Else
                    _Age = value.ArchiveAgeYears
                End If
            End Set
        End Property
        ''' <summary>
        ''' Keeps a survey whose age is within the limit, inclusive: with Age 3 in year mode, an
        ''' ArchiveAgeYears of 3 passes and 4 fails.
        ''' </summary>
        Public Function Validate(survey As Survey) As Boolean
            If Age = 0 Then
                Return True
            End If
            If AgeInMonths Then
                If survey.ArchiveAgeMonths <= Age Then
                    Return True
                End If
                Return False
            End If
            If survey.ArchiveAgeYears <= Age Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Label for selection lists, with special wording for 0 and 1.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Age = 0 Then
                Return "All years"
            End If
            If Age = 1 Then
                Return "Last year"
            End If
            Return "Last " & Age.ToString & " years"
        End Function
    End Class

    ''' <summary>
    ''' Fetches the selected web site and turns its newest survey into a local survey file. A
    ''' GetSite failure reaches the caller, but any later failure is only logged and leaves Surveys
    ''' unchanged.
    ''' </summary>
    Private Async Function DownloadSurvey() As Task

        If WebSurvey Is Nothing Then
            Throw New ValidationException("Please Select the site you want To download")
        End If

        Dim wapi As New WebApiVM

        SetSynchStatus("Downloading")
        DoEvents()
        Dim aSite As Site = Await wapi.GetSite(WebSurvey)

        Try
            Dim srv As Survey = Nothing

            ' Keeps the survey with the latest SurveyDate, and a tie keeps the first one seen; a
            ' site with no surveys gets a fresh Survey(True).
            For Each tsrv As Survey In aSite.Surveys
                If srv Is Nothing OrElse (srv.SurveyDate < tsrv.SurveyDate) Then
                    srv = tsrv
                End If
            Next

            If srv Is Nothing Then
                srv = New Survey(True)
            End If

            If String.IsNullOrEmpty(srv.SurveyFile) Then
                srv.SurveyFile = srv.DefaultSurveyDownloadFile
            End If

            srv.MapFileName = Settings.DefaultMapFile
            ' An area's own map is used only when the site has exactly one area; otherwise the
            ' default from settings stays.
            If aSite.Areas.Count = 1 AndAlso Not String.IsNullOrEmpty(aSite.Areas(0).MapFile) Then
                srv.MapFileName = aSite.Areas(0).MapFile
            End If

            ' We need to set the trees as we want to save it as an xml file
            ' when saving, we need to generate the tree surveys from the collection of trees
            Dim aTreeList As New Tree.Collection


            srv.SetSite(aSite) 'This sets the Site Tree Survey - which we will replace with the survey.


            For Each atree As Tree In aSite.Trees

                For Each ts As TreeSurvey In atree.TreeSurveys
                    ' Relinks each tree survey to the matching survey object in the site, trying
                    ' the GUID first and then the ID.
                    ts.Survey = srv.Site.Surveys.ItemByID(ts.SurveyGUID)
                    If ts.Survey Is Nothing Then
                        ts.Survey = srv.Site.Surveys.ItemByID(ts.SurveyID)
                    End If
                Next

                aTreeList.Add(atree)
            Next

            srv.Trees = aTreeList

            ' The file is saved before Surveys.Add, so a save failure skips the add.
            XmlDataFile.SaveSurveyToFile(srv, True)

            Surveys.Add(srv)
        Catch ex As Exception
            EH.Log(ex)
        End Try

    End Function

    ''' <summary>
    ''' Saves reference data on leaving setup if it changed locally, or if it is connected and
    ''' unsynchronised. On a failure the user is asked: No exits and stays in setup, while Yes
    ''' carries on to switch the view.
    ''' </summary>
    Private Async Function SetupClose() As Task
        Try
            If ArbStaticData.IsDirty OrElse (IsSqlConnected AndAlso ArbStaticData.IsUnSynchronised) Then
                SetSynchStatus("Saving..")
                DoEvents()
                Await SetupSave()
                tbwLoadSurveyTemplates.TriggerWork()
            End If
        Catch ex As ReferenceDataSynchronisationException
            SynchroniseErrors(ex.Message, "reference data")
            If EH.MsgBox(
                        "Could Not save the reference data - Do you want To abandon any changes?",
                         MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Function
        Catch ex As Exception
            EH.Log(ex)
            If EH.MsgBox(
                        "Could Not save the reference data - Do you want To abandon any changes?",
                         MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Function
        End Try

        ' Returns to the tree list only if that was the view before setup, then resets the
        ' remembered view to survey reports; with no open survey, the survey list is shown.
        If CurrentSurvey IsNot Nothing Then
            If lastViewBeforeSetup = Views.TreeList Then
                View = Views.TreeList
                lastViewBeforeSetup = Views.SurveyReports
            Else
                View = Views.SurveyReports
            End If
        Else
            View = Views.SurveyList
        End If

    End Function

    ''' <summary>
    ''' Writes reference data locally first so the data survives a failed post, then posts it when
    ''' connected and saves again afterwards.
    ''' </summary>
    Private Async Function SetupSave() As Task

        XmlDataFile.SaveStatic(ref)
        Dim _api As New WebApiVM
        SetSynchStatus("Saving...")
        If IsSqlConnected Then
            ' return the latest static data.
            Await _api.PostReferenceData()
            ArbStaticData.IsDirty = True
            XmlDataFile.SaveStatic(ref)
        End If

    End Function

    Private Async Function SetupSynch() As Task
        Try
            Dim wapi As New WebApiVM
            SetSynchStatus("Downloading")

            ' If the download throws, the local save is skipped and the error is only logged.
            Await wapi.GetReferenceData
            ArbStaticData.IsDirty = True
            XmlDataFile.SaveStatic(ref)

        Catch ex As Exception
            EH.Log(ex)
        End Try


    End Function

    Private Async Function RefreshReferenceData() As Task
        Try

            Await api.RefreshReferenceData

        Catch ex As Exception
            EH.Log(ex)
        End Try

    End Function

    Private Async Function SynchroniseSurvey(survey As Survey) As Task
        ' API checks if the site is mine -no need for this

        Dim vwapi As New WebApiVM
        ' Clears earlier errors before posting so that errors from a previous attempt do not carry
        ' over.
        survey.SynchronisationErrors = ""
        Dim psurvey As Survey = Await vwapi.PostSurvey(survey, False)

    End Function
End Class

' Fetches data from the web API's reference-data and search endpoints and turns search results
' into the local object model. Each reference-data call posts a DataGet to the same
' /api/referencedata route, picks the section it wants by setting id, and returns only that
' section of the response. GetSearch saves the search criteria, awaits ApiGetSearch, and builds a
' new Site collection, linking each child record to its parent in both directions. A site's
' surveys are loaded before its areas so that tree surveys further down can be linked to them.
Imports arbEvolve.Utilities.ExtensionMethods
Imports mivoNor
Imports mivoNor.DBClasses
Imports System.Net.Http.Formatting
Imports evriLio.controls
Partial Public Class WebApiVM
    Inherits BaseVM

    ''' <summary>
    ''' Holds separate collections of reports, sites, searches and search fields; each starts as an
    ''' empty collection, so callers can add to it without a null check.
    ''' </summary>
    Public Class SqlReferenceData
        Public Property Reports As New Report.Collection
        Public Property Sites As New Site.Collection
        Public Property Searches As New Search.Collection

        Public Property SearchFields As New SearchField.Collection
    End Class

#Region "Api Items"


    ''' <summary>
    ''' Asks for the _basic section only and returns the response's basic member, ignoring the other
    ''' sections of the returned DataGet.
    ''' </summary>
    Private Async Function ApiGetBasicReferenceData() As Task(Of webApi.SqlReferenceData)
        Dim rs = Await ApiRequest(Of webApi.DataGet)("/api/referencedata", New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._basic}, "connect to web database", False)
        Return rs.basic
    End Function

    ''' <summary>
    ''' Requests with _LicenseOnly and returns just the common file list from the response.
    ''' </summary>
    Private Async Function ApiGetBasicReferenceData(licenseKey As String) As Task(Of List(Of webApi.CommonFile))
        'this is done separate from the app start as for the command line we need to check the licensing info.
        Dim rs = Await ApiRequest(Of webApi.DataGet)("/api/referencedata", New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._LicenseOnly}, "refresh common data information", False)
        Return rs.commonFiles
    End Function

    ''' <summary>
    ''' Requests the _full section and returns it; ApiPostReferenceData sends the same
    ''' AllReferenceData type back.
    ''' </summary>
    Private Async Function ApiGetReferenceData() As Task(Of webApi.AllReferenceData)
        Dim rs = Await ApiRequest(Of webApi.DataGet)("/api/referencedata", New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._full}, "download web reference data", False)
        Return rs.full
    End Function

    ''' <summary>
    ''' Unlike the download calls, this puts the reference data inside the DataGet body and sets the
    ''' last ApiRequest argument to True, and it returns the whole response object rather than one
    ''' section.
    ''' </summary>
    Private Async Function ApiPostReferenceData(ref As webApi.AllReferenceData) As Task(Of webApi.DataGet)
        Return Await ApiRequest(Of webApi.DataGet)("/api/referencedata", New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._full, .full = ref}, "upload reference data", True)
    End Function


    ''' <summary>
    ''' Criteria are saved before the request is made. The result is always a new collection; sites
    ''' held elsewhere are not merged or updated here.
    ''' </summary>
    Public Async Function GetSearch(search As Search) As Task(Of Site.Collection)
        search.SaveCriteria()

        Dim rows = Await ApiGetSearch(search)

        Dim newsites As New Site.Collection
        For Each dbrow As webApi.Site In rows
            Dim dbsite = DBC_Site.SetAPIModel(dbrow)
            newsites.Add(dbsite)
            ' Surveys must be attached before the areas are walked, because tree surveys look up
            ' their survey in dbsite.Surveys.
            For Each dbsurvey In dbrow.surveys
                Dim dbsur = DBC_Survey.SetAPIModel(dbsurvey)
                dbsite.Surveys.Add(dbsur)
            Next

            For Each dbarea In dbrow.areas
                Dim area = DBC_Area.SetAPIModel(dbarea)
                area.Site = dbsite
                dbsite.Areas.Add(area)

                For Each dbTree In dbarea.trees
                    Dim tree = DBC_Tree.SetAPIModel(dbTree)
                    ' IsLoading is raised after Initialise and stays set while species, locations
                    ' and surveys are added, and is cleared only after all of them.
                    tree.Initialise()
                    tree.IsLoading = True
                    tree.Area = area
                    area.Trees.Add(tree)
                    For Each dbTreeSpec In dbTree.treeSpecies
                        Dim treespec = DBC_TreeSpecies.SetAPIModel(dbTreeSpec, tree)
                        treespec.Tree = tree

                        tree.Species.Add(treespec)
                    Next

                    For Each dbTreeLoc In dbTree.treeLocations
                        Dim loc = DBC_TreeLocation.SetAPIModel(dbTreeLoc, tree)
                        loc.Tree = tree
                        tree.Locations.Add(loc)
                    Next


                    For Each dbTreeSurvey In dbTree.treeSurveys
                        Dim treesurvey = DBC_TreeSurvey.SetAPIModel(dbTreeSurvey, tree)

                        treesurvey.Tree = tree
                        ' The GUID lookup is tried first; if the GUID is empty or finds no match,
                        ' the numeric SurveyID is used instead. For example, a tree survey with an
                        ' empty GUID and SurveyID 7 is linked through the site survey with ID 7.
                        If treesurvey.SurveyGUID <> Guid.Empty Then
                            treesurvey.Survey = dbsite.Surveys.ItemByID(treesurvey.SurveyGUID)
                        End If
                        If treesurvey.Survey Is Nothing Then treesurvey.Survey = dbsite.Surveys.ItemByID(treesurvey.SurveyID)
                        ' Every tree survey that comes from the server is marked historic.
                        treesurvey.IsHistoric = True
                        tree.TreeSurveys.Add(treesurvey)

                        'comments
                        For Each dbTreeComment In dbTreeSurvey.comments
                            Dim com = DBC_TreeComment.SetAPIModel(dbTreeComment, treesurvey)

                            com.Tree = tree
                            com.TreeSurvey = treesurvey
                            treesurvey.Comments.Add(com)
                        Next

                        'height
                        For Each itemA In dbTreeSurvey.heights
                            Dim item = DBC_TreeHeight.SetAPIModel(itemA, treesurvey)

                            item.Tree = tree
                            item.TreeSurvey = treesurvey
                            treesurvey.Heights.Add(item)
                        Next

                        'trunk
                        For Each itemA In dbTreeSurvey.trunks
                            Dim item = DBC_TreeTrunk.SetAPIModel(itemA, treesurvey)

                            item.Tree = tree
                            item.TreeSurvey = treesurvey
                            treesurvey.Trunks.Add(item)
                        Next

                        'works
                        For Each itemA In dbTreeSurvey.works
                            ' Work items go into the tree's own list rather than the survey they
                            ' came with, so one tree's TreeWorks spans all of its surveys.
                            Dim item = DBC_TreeWork.SetAPIModel(itemA, treesurvey)

                            tree.TreeWorks.Add(item)
                        Next
                    Next

                    tree.IsLoading = False
                Next
            Next
        Next

        Return newsites
    End Function

#End Region

End Class

' Posts typed request models as JSON to a web API and reads the reply back into the same model
' type, turning failures into exceptions. ApiRequest is the shared path: it adds user information
' to the request, posts it through the client from GetClient, then checks the HTTP status and the
' model's own success code. The search, site, survey and report wrappers each choose a URL and
' return one field of the reply model.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Http.Formatting
Imports mivoNor
Imports System.Data.Common
Imports mivoNor.webApi
Imports System.Data
Imports EvriLio
Imports WebApiSite = mivoNor.webApi.Site

Partial Public Class WebApiVM
    Inherits BaseVM
#Region "Helpers"
    ''' <summary>
    ''' A success code of 0 passes. A code of 1 throws ValidationException even when ignoreError is
    ''' set. Any other positive code, or an empty reply, throws ApplicationException unless
    ''' ignoreError is set. In that case the reply is returned as is, and it may be Nothing.
    ''' </summary>
    Private Async Function ApiRequest(Of T As IDataRequest)(url As String, webReq As T, description As String, Optional ignoreError As Boolean = False) As Task(Of T)
        EH.DebugLog("ApiRequest Start " & url & " " & description)

        ' This runs before the post so the user details travel in the JSON body.
        SetUserInformation(webReq)

        Dim client = GetClient()
        Dim resp As HttpResponseMessage = Await client.PostAsJsonAsync(url, webReq)

        Debug.Print("Begin post inspection")

        'Check if the return header indicates success
        If resp.IsSuccessStatusCode Then
            'Yes, so start waiting for reading in the json content
            webReq = Await resp.Content.ReadAsAsync(Of T)

            'Do we have data?
            If webReq Is Nothing OrElse webReq.respone.success > 0 Then
                'Success but error in invoking the webapi
                If webReq IsNot Nothing AndAlso webReq.respone.success = 1 Then Throw New ValidationException("Your user account '" & General.DynamicProperty("UserID", Environment.UserName) & "' has not been linked to this database")

                If Not ignoreError Then
                    EH.DebugLog("ApiRequest Failed " & url & " " & description)
                    ' An empty reply leaves the message Nothing, so only "Unable to ..." carries
                    ' text.
                    Dim errorMessage As String = If(webReq Is Nothing, Nothing, webReq.respone.errorMessage)
                    Throw New ApplicationException("Unable to " & description & vbCrLf & errorMessage, New ApplicationException(errorMessage))
                End If
            End If
        Else
            ' The body is read as text so the server's error page appears in the message, for
            ' example "Error code 500 ...".
            Dim s = Await resp.Content.ReadAsStringAsync()

            EH.DebugLog("ApiRequest Failed " & url & " " & description)
            Throw New ApplicationException("Failed to access database web server. Error code " & CStr(CInt(resp.StatusCode)) & " " & s)
        End If

        EH.DebugLog("ApiRequest Complete " & url & " " & description)
        Return webReq
    End Function

    Private Async Function ApiGetSearch(search As mivoNor.Search) As Task(Of WebApiSite.Collection)
        Dim req = Await ApiRequest("/api/search/", search.GetAPIModel(), "search database")
        ' A named search is kept by the database, which answers with its id.
        search.ID = req.id
        Return req.sites
    End Function
#End Region
#Region "Get"

    Public Async Function ApiGetSite(site As mivoNor.Site) As Task(Of WebApiSite)
        Dim dg = Await ApiRequest("/api/site/", New WebApi.DataGet With {.id = site.ID}, "load site")

        Return dg.site
    End Function

#End Region
#Region "Post"

    Private Async Function ApiPostSurvey(siteModel As WebApiSite) As Task(Of WebApiSite)
        ' Passing True hands a failed upload's reply back to the caller instead of throwing,
        ' unless its code is 1.
        Return Await ApiRequest("/api/inspection/", siteModel, "upload survey", True)
    End Function

    Private Async Function ApiRunReport(report As mivoNor.Report) As Task(Of DataSet)
        Dim r = Await ApiRequest("/api/report/", New ReportRun With {.reportID = report.ID}, "run report")
        Return r.data
    End Function

#End Region

    Private Delegate Function dfMatchItem(Of treeItem, apiItem)(local As treeItem, api As apiItem) As Boolean
    Private Delegate Sub dfSetApiModel(Of treeItem, apiItem)(api As apiItem)
    Private Delegate Sub dsSetApiModel(Of treeItem, apiItem)(api As apiItem, local As treeItem)
End Class

Public Class ReferenceDataSynchronisationException
    Inherits ApplicationException
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class

' Sets up HTTP clients for the web API and converts tree comments between local objects and API
' models. GetClient applies the proxy and credential settings, the base address and a JSON Accept
' header. SetUserInformation attaches the organisation key and the user's identity to a request,
' and IsStandalone reads the same organisation key. PostPostSurvey pairs API items with local
' items through a caller-supplied match delegate. The ConvertTo methods map each comment area
' (inspection, risk, works) to and from its API type.
Imports arbEvolve
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports System.Threading
Imports mivoNor
Imports mivoNor.DBClasses

Namespace Global.arbEvolve
Partial Public Class WebApiVM
    Inherits BaseVM

    Private Shared staticDeleted As Boolean

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each call creates a new client with a ten-minute timeout. A proxy handler is used only when
    ''' a proxy name or an authentication mode is configured.
    ''' </summary>
    Private Function GetClient() As HttpClient
        Dim client As HttpClient = New HttpClient
        client.Timeout = New TimeSpan(0, 10, 0)

        ' In VB a Nothing string compares equal to "", so each test is true only for a non-empty
        ' setting.
        If (My.Settings.ProxyServerName > "") Or (My.Settings.ProxyAuthentication > "") Then
            Dim handler As New HttpClientHandler()

            If My.Settings.ProxyServerName > "" Then
                handler.Proxy = New WebProxy(My.Settings.ProxyServerName, My.Settings.ProxyServerPort)
                handler.UseProxy = True
            End If

            ' The mode is matched case-insensitively. Any other value leaves the handler's
            ' credentials unset, and only the proxy, if named, applies.
            Select Case My.Settings.ProxyAuthentication.ToLower
                Case "default"
                    handler.Credentials = CredentialCache.DefaultCredentials
                Case "network"
                    handler.Credentials = CredentialCache.DefaultNetworkCredentials
                Case "other"
                    handler.UseDefaultCredentials = True
            End Select

            ' The handler can only be given through the constructor, so the first client is
            ' replaced. Without setting the timeout again, the new client would fall back to
            ' HttpClient's default of 100 seconds.
            client = New HttpClient(handler)
            client.Timeout = New TimeSpan(0, 10, 0)
        End If

        client.BaseAddress = New Uri("https://data.treeservice.example")
        ' A non-empty LocalAPI dynamic property replaces the default base address.
        If General.DynamicProperty("LocalAPI", "") > "" Then client.BaseAddress = New Uri(General.DynamicProperty("LocalAPI", ""))
        client.DefaultRequestHeaders.Accept.Clear()
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

        Return client
    End Function

    ''' <summary>
    ''' Replaces any existing user on the request. The user name comes from the UserID dynamic
    ''' property, falling back to the Windows login name.
    ''' </summary>
    Private Sub SetUserInformation(dr As webApi.IDataRequest)
        dr.user = New webApi.UserAuthentication

        With dr.user
            Dim userID As String = General.DynamicProperty("UserID", Environment.UserName)
            Dim stopWatch = New Stopwatch
            stopWatch.Start()
            Dim userGuid As Object = Nothing
            Try
                .organisationKey = Settings.OrganisationKey
                .userName = userID
                ' userGuid is still Nothing here, so the Windows account SID is the value that
                ' gets set.
                If userGuid Is Nothing Then
                    .userSid = System.Security.Principal.WindowsIdentity.GetCurrent().User.Value
                Else
                    .userGuid = userGuid
                End If
            Catch eX As Exception
                ' On failure, the elapsed milliseconds and the exception go to the file log.
                ' Fields assigned before the failure stay on dr.user.
                stopWatch.Stop()
                EH.Log(New ApplicationException("Could not establish user guid (" & stopWatch.ElapsedMilliseconds & ")", eX), EH.eErrorLogging.File)
            End Try

        End With
    End Sub

    Public ReadOnly Property IsStandalone As Boolean
        Get
            ' The install counts as standalone when the organisation key is Nothing or empty.
            Return String.IsNullOrEmpty(Settings.OrganisationKey)
        End Get
    End Property

#Region "Post Create Survey"
    ''' <summary>
    ''' Runs two passes of nested loops, so matchItem is called twice for every tree/API pair. For
    ''' example, with tree {A, B}, API {a, b, c}, and a matching A and b matching B, sSetApiModel
    ''' runs for (a, A) and (b, B), then fSetApiModel runs for c. An API item that matches several
    ''' tree items gets sSetApiModel once for each of them.
    ''' </summary>
    Private Sub PostPostSurvey(Of treeItem, apiItem)(
                         treeData As IEnumerable(Of treeItem),
                         apiData As IEnumerable(Of apiItem),
                         matchItem As dfMatchItem(Of treeItem, apiItem),
                         sSetApiModel As dsSetApiModel(Of treeItem, apiItem),
                         fSetApiModel As dfSetApiModel(Of treeItem, apiItem))


        For Each tItem As treeItem In treeData
            For Each aItem As apiItem In apiData
                If matchItem.Invoke(tItem, aItem) Then
                    sSetApiModel.Invoke(aItem, tItem)
                End If
            Next
        Next

        For Each aItem As apiItem In apiData
            Dim found As Boolean = False
            ' There is no early exit, so every tree item is still tested after a match.
            For Each tItem As treeItem In treeData
                If matchItem.Invoke(tItem, aItem) Then
                    found = True
                End If
            Next
            If Not found Then
                fSetApiModel.Invoke(aItem)
            End If
        Next
    End Sub

#End Region
#Region "Post Create Tree Comment"
    ''' <summary>
    ''' The fields are copied from the comment's API model, except the GUID, which is taken from the
    ''' TreeComment itself. The risk and work versions differ only in the GUID field and the target
    ''' type.
    ''' </summary>
    Private Function ConvertToInspectionComment(comment As TreeComment) As webApi.TreeSurveyInspectionComment
        Dim apiComment As New webApi.TreeSurveyInspectionComment
        With comment.GetAPIModel
            apiComment.id = .id
            apiComment.treeSurveyInspectionCommentGUID = comment.TreeCommentGUID
            apiComment.treeSurveyID = .treeSurveyID
            apiComment.treeNo = .treeNo
            apiComment.commentID = .commentID
            apiComment.comment = .comment
            apiComment.commentTypeID = .commentTypeID
        End With
        Return apiComment
    End Function

    Private Function ConvertToRiskComment(comment As TreeComment) As webApi.TreeSurveyRiskComment
        Dim apiComment As New webApi.TreeSurveyRiskComment
        With comment.GetAPIModel
            apiComment.id = .id
            apiComment.treeSurveyRiskCommentGUID = comment.TreeCommentGUID
            apiComment.treeSurveyID = .treeSurveyID
            apiComment.treeNo = .treeNo
            apiComment.commentID = .commentID
            apiComment.comment = .comment
            apiComment.commentTypeID = .commentTypeID
        End With
        Return apiComment
    End Function

    Private Function ConvertToWorkComment(comment As TreeComment) As webApi.TreeWorkComment
        Dim apiComment As New webApi.TreeWorkComment
        With comment.GetAPIModel
            apiComment.id = .id
            apiComment.treeWorkCommentGUID = comment.TreeCommentGUID
            ' The work comment's treeWorkID is filled from the model's treeSurveyID field.
            apiComment.treeWorkID = .treeSurveyID
            apiComment.treeNo = .treeNo
            apiComment.commentID = .commentID
            apiComment.comment = .comment
            apiComment.commentTypeID = .commentTypeID
        End With
        Return apiComment
    End Function

#End Region
#Region "Carry out matching after post of tree comment"
    ''' <summary>
    ''' Runs the reverse of ConvertToInspectionComment. The DBC class first builds a record from the
    ''' API comment, and its fields are then copied onto a new TreeComment tagged with the
    ''' Inspection area.
    ''' </summary>
    Private Function ConvertToComment(apiComment As webApi.TreeSurveyInspectionComment, treeSurvey As TreeSurvey) As TreeComment
        Dim comment As New TreeComment(treeSurvey) With {.Area = mivoNor.Comment.CommentAreas.Inspection}
        With DBC_TreeSurveyInspectionComment.SetAPIModel(apiComment, treeSurvey)
            comment.ID = .ID
            comment.TreeCommentGUID = .TreeSurveyInspectionCommentGUID
            comment.TreeSurveyID = .TreeSurveyID
            comment.TreeNo = .TreeNo
            comment.CommentID = .CommentID
            comment.Comment = .Comment
            comment.CommentTypeID = .CommentTypeID
        End With

        Return comment
    End Function

    Private Function ConvertToComment(apiComment As webApi.TreeSurveyRiskComment, treeSurvey As TreeSurvey) As TreeComment
        Dim comment As New TreeComment(treeSurvey) With {.Area = mivoNor.Comment.CommentAreas.Risk}
        With DBC_TreeSurveyRiskComment.SetAPIModel(apiComment, treeSurvey)
            comment.ID = .ID
            comment.TreeCommentGUID = .TreeSurveyRiskCommentGUID
            comment.TreeSurveyID = .TreeSurveyID
            comment.TreeNo = .TreeNo
            comment.CommentID = .CommentID
            comment.Comment = .Comment
            comment.CommentTypeID = .CommentTypeID
        End With
        Return comment
    End Function


    Private Function ConvertToComment(apiComment As webApi.TreeWorkComment, treeWork As TreeWork) As TreeComment
        Dim comment As New TreeComment(treeWork.TreeSurvey) With {.Area = mivoNor.Comment.CommentAreas.Works}
        With DBC_TreeWorkComment.SetAPIModel(apiComment, treeWork)
            comment.ID = .ID
            comment.TreeCommentGUID = .TreeWorkCommentGUID
            comment.TreeSurveyID = .TreeWorkID
            comment.TreeNo = .TreeNo
            comment.CommentID = .CommentID
            comment.Comment = .Comment
            comment.CommentTypeID = .CommentTypeID
        End With
        Return comment
    End Function

#End Region

End Class
End Namespace

Imports System.IO
Imports System.Net.Http
Imports System.Net.Sockets

' The tests run one at a time: under Mono, a parallel run crashed the test host once in CI.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the stand-in services (stubs/Services) on the port that the program's settings name,
''' with a data folder of its own, for the tests of the outside services.
''' </summary>
Public Class ServicesFixture
    Implements IDisposable
    ''' <summary>
    ''' A new folder name is made for each fixture and passed to the server as its data folder.
    ''' Tests write accounts.json and webdb.xml into it and read errors.log from it.
    ''' </summary>
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "arbServices" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The port here must match the 5080 that the constructor passes to the server and polls.
    ''' </summary>
    Public Const Address As String = "http://127.0.0.1:5080/"
    Private ReadOnly server As Process

    Public Sub New()
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ArbServices.exe")
        ' The Mono.Runtime type exists only under Mono. There the exe runs through mono with its
        ' quoted path first, giving arguments such as "exe" 5080 "Data"; elsewhere the arguments
        ' are just 5080 "Data".
        Dim mono = Type.GetType("Mono.Runtime") IsNot Nothing
        ' Process.Start needs UseShellExecute False for the output to be redirected. Nothing here
        ' reads that output.
        server = Process.Start(New ProcessStartInfo(If(mono, "mono", exe), If(mono, """" & exe & """ ", "") & "5080 """ & Data & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' This polls up to 100 times, 100 ms apart, for about 10 seconds in all, and returns at
        ' the first TCP connection that succeeds. If none succeeds, the constructor still ends and
        ' the tests fail on their requests instead.
        For i = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", 5080)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed and then waited for, so it has fully ended when the fixture is
        ' done.
        server.Kill()
        server.WaitForExit()
    End Sub
End Class

''' <summary>
''' xUnit makes one ServicesFixture for this class, shared by every test in it, including the
''' partial part in SearchSyncTests. It disposes the fixture after the last test.
''' </summary>
Public Class ServicesTests
    Implements IClassFixture(Of ServicesFixture)
    Private ReadOnly services As ServicesFixture

    Public Sub New(services As ServicesFixture)
        Me.services = services
    End Sub

    <Fact>
    Public Sub LicenceCheckIsRefused()
        Dim ws As New GarreLia.wsGarreLia()
        Dim answer = ws.CheckLicenseVersion("ANY-KEY")
        ' A refused licence is shown by a response starting with an asterisk, with no versions
        ' offered.
        Assert.StartsWith("*", answer.LicenseResponse)
        Assert.True(answer.Versions Is Nothing OrElse answer.Versions.Length = 0)
    End Sub

    <Fact>
    Public Sub ErrorIsLoggedByTheService()
        Dim ws As New GarreLia.wsGarreLia()
        ws.LogError("arbEvolve", "surveyor", "PC1", "Tree number missing", "at Tree.Save", "")
        ' The service appends logged errors to errors.log in the fixture's data folder.
        Assert.Contains("Tree number missing", File.ReadAllText(Path.Combine(services.Data, "errors.log")))
    End Sub

    <Fact>
    Public Sub HelpArticleIsFoundOncePosted()
        arbHelp.HelpPost("KEY", "Renumbering trees", "Use the renumber command on the tree list.", "")
        Dim found = arbHelp.HelpSearch("KEY", "renumber")
        Assert.Contains(found, Function(a) a.Title = "Renumbering trees")
        ' "hedgehog" appears in no posted article, so the search answers an empty list rather than
        ' Nothing.
        Assert.Empty(arbHelp.HelpSearch("KEY", "hedgehog"))
    End Sub

    <Fact>
    Public Sub IssueLogListsTheIssuesHeld()
        File.WriteAllText(Path.Combine(services.Data, "webdb.xml"), "<WebDB><Issues xmlns=""http://schemas.datacontract.org/2004/07/Rallatec.wcf""><SERallatecIssue><IssueID>1</IssueID><Title>Map does not zoom</Title></SERallatecIssue></Issues><Help /></WebDB>")
        SEWeb.Issues.LoadIssues("arbEvolve")
        Assert.Contains(SEWeb.Issues.List, Function(i) i.Issue.Title = "Map does not zoom")
    End Sub

    <Fact>
    Public Sub SurveyTypeFieldsComeBackWithTheirIds()
        ' The account must be listed before the request, or the organisation is not linked.
        File.WriteAllText(Path.Combine(services.Data, "accounts.json"), "{""ORG"": [""surveyor""]}")
        Dim full As New webApi.AllReferenceData
        full.fields.Add(New webApi.Field With {.fieldKey = "TreeNo"})
        ' The survey type field names its field only by key. The server must resolve that key and
        ' fill in both ids.
        full.surveyTypes.Add(New webApi.SurveyType With {.surveyTypeKey = "BS", .surveyTypeFields = New webApi.SurveyTypeField.Collection From {New webApi.SurveyTypeField With {.fieldKey = "TreeNo", .requiredFieldID = 2}}})
        Dim request As New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._full, .full = full}
        request.user.organisationKey = "ORG"
        request.user.userName = "surveyor"
        Using client As New HttpClient With {.BaseAddress = New Uri(ServicesFixture.Address)}
            Dim answer = client.PostAsJsonAsync("api/referencedata", request).Result.Content.ReadAsAsync(Of webApi.DataGet)().Result
            Dim stf = Assert.Single(answer.full.surveyTypeFields)
            ' The ids the server assigns to the field and survey type must reappear on the link
            ' row.
            Assert.Equal(answer.full.fields(0).id, stf.fieldID)
            Assert.Equal(answer.full.surveyTypes(0).id, stf.surveyTypeID)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownAccountIsNotLinked()
        ' "NOBODY" is never written to accounts.json by any test.
        Dim request As New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._basic}
        request.user.organisationKey = "NOBODY"
        request.user.userName = "surveyor"
        Using client As New HttpClient With {.BaseAddress = New Uri(ServicesFixture.Address)}
            Dim response = client.PostAsJsonAsync("api/referencedata", request).Result
            ' An unknown account still gets an HTTP success. The outcome comes back in
            ' respone.success, which here is 1.
            Assert.True(response.IsSuccessStatusCode)
            Dim answer = response.Content.ReadAsAsync(Of webApi.DataGet)().Result
            Assert.Equal(1, answer.respone.success)
        End Using
    End Sub
End Class

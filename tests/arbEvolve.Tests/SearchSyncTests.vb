Imports System.IO
Imports System.Net.Http

''' <summary>
''' Searches and survey synchronisation against the web API stand-in, sent as the program's client
''' sends them (the webApi classes, and the search criteria written by the program's own Search).
''' Part of ServicesTests, so they share its stand-in on port 5080.
''' </summary>
Partial Public Class ServicesTests

    ''' <summary>
    ''' Each request is sent as this organisation's surveyor, and the answer is read back as the
    ''' request's own type. The tests use different organisation keys (FIND, SAVE, SYNC, TWICE), so
    ''' each test's stored data stays apart on the shared server.
    ''' </summary>
    Private Function Post(Of T As webApi.IDataRequest)(route As String, request As T, org As String) As T
        File.WriteAllText(Path.Combine(services.Data, "accounts.json"), "{""" & org & """: [""surveyor""]}")
        request.user.organisationKey = org
        request.user.userName = "surveyor"
        Using client As New HttpClient With {.BaseAddress = New Uri(ServicesFixture.Address)}
            ' The call blocks on Result. Any HTTP or deserialisation failure surfaces here as an
            ' AggregateException.
            Return client.PostAsJsonAsync(route, request).Result.Content.ReadAsAsync(Of T)().Result
        End Using
    End Function

    ''' <summary>A site of Oak Park with one area and two trees, numbered 1 (species 3) and 2 (species 5), as PostSurvey sends it.</summary>
    Private Shared Function OakPark() As webApi.Site
        ' Every call makes new GUIDs, so the server sees each returned site as a new one unless
        ' its ids are copied back in.
        Dim site As New webApi.Site With {.siteGUID = Guid.NewGuid, .siteName = "Oak Park"}
        site.areas.Add(New webApi.Area With {.areaGUID = Guid.NewGuid, .areaName = "Oak Park"})
        For Each n In {1, 2}
            Dim tree As New webApi.Tree With {.treeGUID = Guid.NewGuid, .treeNo = n}
            ' Tree 1 gets species 3 and tree 2 gets species 5. The species search relies on this
            ' split.
            tree.treeSpecies.Add(New webApi.TreeSpecies With {.speciesID = If(n = 1, 3, 5), .treeSpeciesGUID = Guid.NewGuid})
            site.trees.Add(tree)
        Next
        Return site
    End Function

    ''' <summary>
    ''' Criteria come in field, value pairs. The first pair fills the criterion a new Search already
    ''' holds, and each later pair adds one. For example, ("SiteName", "Oak Park",
    ''' "[Tree].[TreeNo]", "2") fills entry 0 and then adds and fills entry 1. An odd count runs
    ''' past the array.
    ''' </summary>
    Private Shared Function SearchFor(ParamArray criteria As String()) As Search
        Dim s As New Search With {.SearchShortName = "Oak trees", .SearchDescription = "Trees of Oak Park"}
        For i = 0 To criteria.Length - 1 Step 2
            If i > 0 Then s.SearchCriterian.Add(New Search.SearchCriteria)
            s.SearchCriterian(i \ 2).SearchField = New SearchField With {.SearchFieldType = "String", .SqlFieldName = criteria(i)}
            s.SearchCriterian(i \ 2).SearchCriteria = criteria(i + 1)
        Next
        ' This writes the criteria into the search's stored form, which is what GetAPIModel sends
        ' and what the saved-search test compares.
        s.SaveCriteria()
        Return s
    End Function

    <Fact>
    Public Sub SearchAnswersJustTheMatchingTrees()
        ' The site must be stored under FIND first, since the search runs against that
        ' organisation's data.
        Post("api/inspection", OakPark(), "FIND")
        Dim answer = Post("api/search", SearchFor("SiteName", "Oak Park", "[Tree].[TreeNo]", "2").GetAPIModel, "FIND")
        ' The nested Single calls require exactly one site, one area and one tree, and that tree
        ' must be number 2. Both criteria must therefore hold together.
        Assert.Equal(2.0, Assert.Single(Assert.Single(Assert.Single(answer.sites).areas).trees).treeNo)
        ' A list field travels as its key with the ids ticked (SaveSearchCriteria), the tree holds the id.
        Dim bySpecies As New webApi.Search With {.search = "<miderexSearch><Criteria Field=""Species"" Comparator=""In"" Criteria=""3,7"" /></miderexSearch>"}
        ' The "In" list 3,7 matches tree 1 (species 3). It excludes tree 2 (species 5), and no
        ' tree has species 7.
        answer = Post("api/search", bySpecies, "FIND")
        Assert.Equal(1.0, Assert.Single(Assert.Single(Assert.Single(answer.sites).areas).trees).treeNo)
    End Sub

    <Fact>
    Public Sub SavedSearchIsKeptAndListedWithItsCriteria()
        Dim search = SearchFor("[Tree].[TreeNo]", "1")
        ' A search posted without an id is stored and given a positive id. Posting again with that
        ' id must update it, not add a second one.
        Dim saved = Post("api/search", search.GetAPIModel, "SAVE")
        Assert.True(saved.id > 0)
        search.ID = saved.id
        Post("api/search", search.GetAPIModel, "SAVE")
        ' The basic reference data for SAVE must list exactly one search, with the same id and
        ' criteria text as the search that was sent.
        Dim basic = Post("api/referencedata", New webApi.DataGet With {.id = webApi.eLoadSpecificationDataItem._basic}, "SAVE").basic
        Dim listed = DBClasses.DBC_Search.SetAPIModel(Assert.Single(basic.searches))
        Assert.Equal(saved.id, listed.ID)
        Assert.Equal(search.Search, listed.Search)
    End Sub

    <Fact>
    Public Sub SiteSynchronisedTwiceKeepsOneArea()
        Dim site = OakPark()
        Dim first = Post("api/inspection", site, "SYNC")
        ' The ids the server assigned are copied back, so the second post must update the same
        ' site and area.
        site.id = first.id
        site.areas(0).id = first.areas(0).id
        Post("api/inspection", site, "SYNC")
        Dim stored = Post("api/site", New webApi.DataGet With {.id = first.id}, "SYNC").site
        Dim area = Assert.Single(stored.areas)
        ' Every tree of the stored site must hang off the one area that remains.
        Assert.All(stored.trees, Sub(t) Assert.Equal(area.id, t.areaID))
    End Sub

    <Fact>
    Public Sub TreeSurveySynchronisedTwiceKeepsEachRowOnce()
        Dim site = OakPark()
        Dim tree = site.trees(0), treeSurveyGUID = Guid.NewGuid
        For Each pass In {1, 2}
            ' The survey file keeps no GUIDs of these rows, so PostSurvey sends them under new ones each time.
            tree.treeSpecies(0).treeSpeciesGUID = Guid.NewGuid
            Dim treeSurvey As New webApi.TreeSurvey With {.treeSurveyGUID = treeSurveyGUID}
            treeSurvey.heights.Add(New webApi.TreeHeight With {.height = 12, .treeHeightGUID = Guid.NewGuid})
            treeSurvey.trunks.Add(New webApi.TreeTrunk With {.diameter = 40, .treeTrunkGUID = Guid.NewGuid})
            treeSurvey.comments.Add(New webApi.TreeComment With {.comment = "Deadwood", .treeCommentGUID = Guid.NewGuid})
            ' The survey list is cleared so that each pass sends exactly one survey.
            tree.treeSurveys.Clear()
            tree.treeSurveys.Add(treeSurvey)
            ' The second pass carries the id from the first pass, so it updates that site.
            site.id = Post("api/inspection", site, "TWICE").id
        Next
        Dim stored = Post("api/site", New webApi.DataGet With {.id = site.id}, "TWICE").site.trees.Single(Function(t) t.treeNo = 1)
        ' Each child row must be held once despite the two passes.
        Assert.Equal(3, Assert.Single(stored.treeSpecies).speciesID)
        Dim held = Assert.Single(stored.treeSurveys)
        Assert.Equal(12.0, Assert.Single(held.heights).height)
        Assert.Equal(40, Assert.Single(held.trunks).diameter)
        Assert.Equal("Deadwood", Assert.Single(held.comments).comment)
    End Sub
End Class

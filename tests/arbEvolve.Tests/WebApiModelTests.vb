Imports Newtonsoft.Json

''' <summary>
''' Reference data travels to and from the web API as the webApi classes, through each DBC class's
''' GetAPIModel and SetAPIModel.
''' </summary>
Public Class WebApiModelTests
    <Fact>
    Public Sub ReferenceItemRoundTripsThroughJson()
        Dim age As New AgeCategory With {.ID = 7, .AgeCategoryShortName = "M", .AgeCategoryDescription = "Mature", .AgeCategoryKey = "MAT", .IsDefault = True}
        Dim json = JsonConvert.SerializeObject(age.GetAPIModel())
        ' The JSON property names are camel-cased, as in ageCategoryDescription.
        Assert.Contains("""ageCategoryDescription"":""Mature""", json)
        ' SetAPIModel builds a new AgeCategory from the deserialised model, so ID, description,
        ' key and IsDefault must all survive the trip.
        Dim back = AgeCategory.SetAPIModel(JsonConvert.DeserializeObject(Of webApi.AgeCategory)(json))
        Assert.Equal(7, back.ID)
        Assert.Equal("Mature", back.AgeCategoryDescription)
        Assert.Equal("MAT", back.AgeCategoryKey)
        Assert.True(back.IsDefault)
    End Sub

    <Fact>
    Public Sub WorkOptionTravelsUnderItsOwnId()
        Dim api = New WorkOption With {.ID = 4}.GetAPIModel()
        Assert.Equal(4, api.id)
        ' WorkOption's SetAPIModel also takes the object to fill, and the result must carry the id
        ' 4 that was sent.
        Assert.Equal(4, WorkOption.SetAPIModel(api, New WorkOption).ID)
    End Sub

    <Fact>
    Public Sub TextLongerThanItsColumnIsRefused()
        Dim age As New AgeCategory()
        age.AgeCategoryShortName = New String("x"c, 50)
        ' The short name's limit is 50 characters. A 51-character value throws a
        ' ValidationException naming the field with spaces, and the earlier 50-character value
        ' stays.
        Dim ex = Assert.Throws(Of ValidationException)(Sub() age.AgeCategoryShortName = New String("x"c, 51))
        Assert.Contains("Age Category Short Name", ex.Message)
        Assert.Equal(50, age.AgeCategoryShortName.Length)
    End Sub
End Class

''' <summary>
''' Where the system update fetches each file from the download server. The download itself
''' does not run under Mono: CheckFileDetail.UpdateFile starts from EH.AppPath, and EH does not load.
''' </summary>
Public Class UpdateTests
    <Fact>
    Public Sub FilesAreFetchedFromTheirServerFolders()
        Dim common As New CheckFileCollection(New List(Of webApi.CommonFile) From {
            New webApi.CommonFile With {.fileName = "Help.html"}, New webApi.CommonFile With {.fileName = "Templates.zip"}})
        Dim f = Assert.Single(common)
        Assert.EndsWith("/CommonFiles/Templates.zip", f.WWWZipFile)
        Assert.True(f.UseZipEntryNames)
        Dim core As New CheckFileDetail With {.FileName = "evriLio.dll", .Core = True, .Version = "2.1"}
        Assert.EndsWith("/core.001/evriLio.2.1.zip", core.WWWZipFile)
    End Sub
End Class

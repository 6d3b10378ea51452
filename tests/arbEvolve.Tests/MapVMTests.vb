Imports System.Reflection

''' <summary>
''' aEDrawing reads its view model's members by name; each must be on MapVM. MapVM's type is read
''' as metadata, as it will not load where WPF is missing (Mono).
''' </summary>
Public Class MapVMTests
    <Fact>
    Public Sub EveryMemberTheDrawingReadsIsOnMapVM()
        Dim folder = AppDomain.CurrentDomain.BaseDirectory
        Dim files = IO.Directory.GetFiles(Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory(), "*.dll").Concat(IO.Directory.GetFiles(folder, "*.dll"))
        Using mlc As New MetadataLoadContext(New PathAssemblyResolver(files))
            Dim mapVM = mlc.LoadFromAssemblyPath(IO.Path.Combine(folder, "arbEvolve.exe")).GetType("arbEvolve.MapVM")
            For Each name In {"Area", "CapturePlot", "EntityCount", "EntityCountaE", "GPSLocation", "IsMillimetres", "MapFileName",
                              "Trees", "CurrentMousePoint", "IsBusy", "IsBusyMessage", "SaveToFileName", "SavedToFileName", "CADVersion",
                              "Settings", "ReferenceCircle1", "ReferenceCircle2", "ParallelToLine", "ReferenceLine", "ViewLayers", "IsPlotting"}
                Assert.True(mapVM.GetProperty(name) IsNot Nothing, name)
            Next
            Dim settingsType = mapVM.GetProperty("Settings").PropertyType
            Assert.NotNull(settingsType.GetProperty("CADTemplate"))
            Assert.NotNull(settingsType.GetProperty("CADTHREATSTemplate"))
            For Each name In {"HereIAmUpdate", "PickPoint", "UpdateCPlusPlus"}
                Assert.True(mapVM.GetMethod(name) IsNot Nothing, name)
            Next
        End Using
    End Sub
End Class

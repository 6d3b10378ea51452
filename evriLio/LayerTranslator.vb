' Creates a set of named layers in an aEDrawing for each survey scheme and map display style, then
' picks the layer each tree should be drawn on. InitialiseLayers must run first: it fills the
' layer-name properties and the two dictionaries with the names that drawing.AddLayer returns. The
' lookup functions read those names back, and each returns a usable layer only when the drawing's
' current MapDisplayStyle matches its own style. DisplayCustomLayer switches layer visibility by
' style. LayerOutput pairs a layer name with a hatch flag, and a null or empty name means the tree
' is not output.
Imports mivoNor
Imports mivoNor.aEStatic

Public Class LayerTranslator
    ''' <summary>
    ''' Every layer is created and shown or hidden through this drawing, and each lookup reads
    ''' Settings.MapDisplayStyle from it at call time.
    ''' </summary>
    Private drawing As aEDrawing

    ''' <summary>
    ''' Only stores the suffix and drawing, and creates no layers, so InitialiseLayers has to be
    ''' called before any lookup. The suffix is passed into every aESettings layer-name call.
    ''' </summary>
    Public Sub New(ByVal layerSuffix As String, ByVal drawing As aEDrawing)
        Me._LayerSuffix = layerSuffix
        Me.drawing = drawing
    End Sub
    ''' <summary>
    ''' The scheme branch is chosen from Survey.CurrentSurvey at the moment of the call. Properties
    ''' for other schemes stay Nothing, so SchemeLayer should see the same survey type later. TRAQ
    ''' and the default case both create only the standard layer.
    ''' </summary>
    Friend Sub InitialiseLayers()
        If Survey.CurrentSurvey.IsBS5837 Then
            Layer_CatA = AddLayerBS5837("A")
            Layer_CatB = AddLayerBS5837("B")
            Layer_CatC = AddLayerBS5837("C")
            Layer_CatU = AddLayerBS5837("U")
        ElseIf Survey.CurrentSurvey.IsTHREAT Then
            Layer_THREATS1 = AddLayerTHREATS(1)
            Layer_THREATS2 = AddLayerTHREATS(2)
            Layer_THREATS3 = AddLayerTHREATS(3)
            Layer_THREATS4 = AddLayerTHREATS(4)
            Layer_THREATS5 = AddLayerTHREATS(5)
            Layer_THREATS6 = AddLayerTHREATS(6)
            Layer_THREATS7 = AddLayerTHREATS(7)
        ElseIf Survey.CurrentSurvey.IsTRAQ Then
            Layer_Standard = AddLayerStandard()
        Else
            Layer_Standard = AddLayerStandard()
        End If

        ' Deleted priorities get no layer of their own. A tree whose priority is not a key in
        ' Layer_Works therefore gets DoNotOutputLayer from WorksLayer(tree).
        For Each x In ArbStaticData.WorkPriorities
            If Not x.IsDeleted Then
                WorksLayer(x, AddLayerWorks(x))
            End If
        Next
        ' Registers a layer for "no priority" under BlankWorkPriority. The CType picks the
        ' WorkPriority overload of AddLayerWorks, because a bare Nothing would also fit the
        ' Statuses overload.
        WorksLayer(Nothing, AddLayerWorks(CType(Nothing, WorkPriority)))

        For Each x In ArbStaticData.RiskRatings
            If Not x.IsDeleted Then
                InspectionsLayer(x, AddLayerInspections(x))
            End If
        Next
        ' Same as for works: the layer for trees with no risk rating is stored under
        ' BlankRiskRating.
        InspectionsLayer(Nothing, AddLayerInspections(CType(Nothing, RiskRating)))

        ' The works status layers are created for every scheme, unlike the inspection status
        ' layers below.
        Layer_Works_Red = AddLayerWorks(RiskRating.Statuses.Red)
        Layer_Works_Amber = AddLayerWorks(RiskRating.Statuses.Amber)
        Layer_Works_Yellow = AddLayerWorks(RiskRating.Statuses.Yellow)
        Layer_Works_Green = AddLayerWorks(RiskRating.Statuses.Green)
        Layer_Works_None = AddLayerWorks(RiskRating.Statuses.Blank)
        ' BS5837 surveys get no inspection or works-inspection status layers, so those properties
        ' stay Nothing. For example, InspectionDueLayer would then build New LayerOutput(Nothing),
        ' and its DoNotOutput comes out True.
        If Survey.CurrentSurvey.IsBS5837 Then

        Else
            Layer_Inspections_Red = AddLayerInspections(RiskRating.Statuses.Red)
            Layer_Inspections_Amber = AddLayerInspections(RiskRating.Statuses.Amber)
            Layer_Inspections_Yellow = AddLayerInspections(RiskRating.Statuses.Yellow)
            Layer_Inspections_Green = AddLayerInspections(RiskRating.Statuses.Green)
            Layer_Inspections_None = AddLayerInspections(RiskRating.Statuses.Blank)

            Layer_Works_Inspections_Red = AddLayerWorksInspections(RiskRating.Statuses.Red)
            Layer_Works_Inspections_Amber = AddLayerWorksInspections(RiskRating.Statuses.Amber)
            Layer_Works_Inspections_Yellow = AddLayerWorksInspections(RiskRating.Statuses.Yellow)
            Layer_Works_Inspections_Green = AddLayerWorksInspections(RiskRating.Statuses.Green)
            Layer_Works_Inspections_None = AddLayerWorksInspections(RiskRating.Statuses.Blank)
        End If
    End Sub

    ''' <summary>
    ''' Set only in the constructor, through the auto-property's backing field.
    ''' </summary>
    Public ReadOnly Property LayerSuffix As String
    Public Property Layer_CatA As String
    Public Property Layer_CatB As String
    Public Property Layer_CatC As String
    Public Property Layer_CatU As String
    Public Property Layer_THREATS1 As String
    Public Property Layer_THREATS2 As String
    Public Property Layer_THREATS3 As String
    Public Property Layer_THREATS4 As String
    Public Property Layer_THREATS5 As String
    Public Property Layer_THREATS6 As String
    Public Property Layer_THREATS7 As String
    Public Property Layer_Standard As String
    ''' <summary>
    ''' Keyed by WorkPriority. The BlankWorkPriority instance is the key for trees without a
    ''' priority.
    ''' </summary>
    Public ReadOnly Property Layer_Works As New Dictionary(Of WorkPriority, String)
    Public ReadOnly Property Layer_Inspections As New Dictionary(Of RiskRating, String)
    Public Property Layer_Works_Red As String
    Public Property Layer_Works_Amber As String
    Public Property Layer_Works_Yellow As String
    Public Property Layer_Works_Green As String
    Public Property Layer_Works_None As String
    Public Property Layer_Inspections_Red As String
    Public Property Layer_Inspections_Amber As String
    Public Property Layer_Inspections_Yellow As String
    Public Property Layer_Inspections_Green As String
    Public Property Layer_Inspections_None As String
    Public Property Layer_Works_Inspections_Red As String
    Public Property Layer_Works_Inspections_Amber As String
    Public Property Layer_Works_Inspections_Yellow As String
    Public Property Layer_Works_Inspections_Green As String
    Public Property Layer_Works_Inspections_None As String

    ''' <summary>
    ''' forceOutput skips the display-style check. Otherwise an empty string is returned for every
    ''' style except Standard. For example, with style Works and forceOutput False the result is "",
    ''' while with forceOutput True a BS5837 tree still gets its category layer.
    ''' </summary>
    Public Function SchemeLayer(ByVal tree As Tree, Optional forceOutput As Boolean = False) As String
        If forceOutput = True OrElse drawing.Settings.MapDisplayStyle = DisplayStyles.Standard Then

            If Survey.CurrentSurvey.IsBS5837 Then
                Return BS5837Layer(tree)
            ElseIf Survey.CurrentSurvey.IsTHREAT Then
                Return THREATSLayer(tree)
            ElseIf Survey.CurrentSurvey.IsTRAQ Then
                Return TRAQLayer(tree)
            Else
                Return Layer_Standard
            End If
        End If
        Return ""

    End Function

    Private Function BS5837Layer(ByVal tree As Tree) As String
        ' A missing category defaults to "U". The match is exact and case-sensitive, so "a" or "D"
        ' also end up on Layer_CatU.
        Dim cat As String = "U"
        If Not String.IsNullOrEmpty(tree.Category) Then
            cat = tree.Category
        End If
        Select Case cat
            Case "A"
                Return Layer_CatA
            Case "B"
                Return Layer_CatB
            Case "C"
                Return Layer_CatC
            Case Else
                ' "Not specified"
                Return Layer_CatU
        End Select
    End Function

    Private Function THREATSLayer(ByVal tree As Tree) As String

        ' The code is compared as a string. Anything outside "1" to "7", including Nothing or "8",
        ' falls back to Layer_THREATS1.
        Select Case tree.THREATSCode
            Case "1"
                Return Layer_THREATS1
            Case "2"
                Return Layer_THREATS2
            Case "3"
                Return Layer_THREATS3
            Case "4"
                Return Layer_THREATS4
            Case "5"
                Return Layer_THREATS5
            Case "6"
                Return Layer_THREATS6
            Case "7"
                Return Layer_THREATS7
            Case Else
                Return Layer_THREATS1
        End Select


    End Function

    ''' <summary>
    ''' TRAQ trees share the standard layer, and the tree itself is not inspected.
    ''' </summary>
    Private Function TRAQLayer(ByVal tree As Tree) As String

        Return Layer_Standard
    End Function


    ''' <summary>
    ''' A sentinel key that stands in for a missing priority. WorksLayer(tree) compares against it
    ''' by reference to decide whether to hatch.
    ''' </summary>
    Private BlankWorkPriority As New WorkPriority
    ''' <summary>
    ''' Adds the layer, or replaces it if the priority is already a key, so calling this again for
    ''' the same priority overwrites the earlier layer instead of throwing. Nothing is stored under
    ''' BlankWorkPriority.
    ''' </summary>
    Public Sub WorksLayer(itm As WorkPriority, layer As String)
        If itm Is Nothing Then itm = BlankWorkPriority

        If Not Layer_Works.Keys.Contains(itm) Then
            Layer_Works.Add(itm, layer)
        Else
            Layer_Works.Item(itm) = layer
        End If
    End Sub
    ''' <summary>
    ''' One shared instance with an empty name, so DoNotOutput is True. It is returned by every
    ''' lookup that finds no layer, so changing its properties would affect all of those results.
    ''' </summary>
    Private DoNotOutputLayer As New LayerOutput("")
    ''' <summary>
    ''' Returns a layer only in Works style. A tree with no priority, or with a priority whose Key
    ''' is null or empty, goes to the blank layer. A priority that is not a key, such as a deleted
    ''' one, returns DoNotOutputLayer.
    ''' </summary>
    Public Function WorksLayer(ByVal tree As Tree) As LayerOutput
        If drawing.Settings.MapDisplayStyle = DisplayStyles.Works Then
            Dim itm As WorkPriority = tree.TreeWorks.Priority
            If itm Is Nothing OrElse String.IsNullOrEmpty(itm.Key) Then itm = BlankWorkPriority

            If Not Layer_Works.Keys.Contains(itm) Then
                Return DoNotOutputLayer
            Else
                ' The blank-priority layer is drawn without hatching. Every registered priority
                ' keeps the default DrawHatch = True.
                If itm Is BlankWorkPriority Then
                    Return New LayerOutput(Layer_Works.Item(itm)) With {.DrawHatch = False}
                End If
                Return New LayerOutput(Layer_Works.Item(itm))
            End If
        Else
            Return DoNotOutputLayer
        End If
    End Function

    ''' <summary>
    ''' A sentinel key for trees with no risk rating, used like BlankWorkPriority.
    ''' </summary>
    Private BlankRiskRating As New RiskRating
    ''' <summary>
    ''' Add-or-replace, as for works: a Nothing rating is stored under BlankRiskRating.
    ''' </summary>
    Public Sub InspectionsLayer(itm As RiskRating, layer As String)
        If itm Is Nothing Then itm = BlankRiskRating

        If Not Layer_Inspections.Keys.Contains(itm) Then
            Layer_Inspections.Add(itm, layer)
        Else
            Layer_Inspections.Item(itm) = layer
        End If
    End Sub
    ''' <summary>
    ''' Active only in Inspections style. Unlike works, only a Nothing RiskRatingNet maps to the
    ''' blank key; there is no empty-key check. An unregistered rating gives DoNotOutputLayer, and
    ''' every match keeps hatching on.
    ''' </summary>
    Public Function InspectionsLayer(ByVal tree As Tree) As LayerOutput
        If drawing.Settings.MapDisplayStyle = DisplayStyles.Inspections Then
            Dim itm As RiskRating = tree.RiskRatingNet
            If itm Is Nothing Then itm = BlankRiskRating

            If Not Layer_Inspections.Keys.Contains(itm) Then
                Return DoNotOutputLayer
            Else
                Return New LayerOutput(Layer_Inspections.Item(itm))
            End If
        Else
            Return DoNotOutputLayer
        End If
    End Function

    ''' <summary>
    ''' Active only in WorksStatus style. Red, Amber and Yellow are hatched, while Green and Blank
    ''' are not. Any other status value drops out of the Select and returns DoNotOutputLayer.
    ''' </summary>
    Public Function WorksDueLayer(ByVal tree As Tree) As LayerOutput
        If drawing.Settings.MapDisplayStyle = DisplayStyles.WorksStatus Then
            Select Case tree.TreeWorks.Status
                Case RiskRating.Statuses.Red
                    Return New LayerOutput(Layer_Works_Red)
                Case RiskRating.Statuses.Amber
                    Return New LayerOutput(Layer_Works_Amber)
                Case RiskRating.Statuses.Yellow
                    Return New LayerOutput(Layer_Works_Yellow)
                Case RiskRating.Statuses.Green
                    Return New LayerOutput(Layer_Works_Green) With {.DrawHatch = False}
                Case RiskRating.Statuses.Blank
                    Return New LayerOutput(Layer_Works_None) With {.DrawHatch = False}
                Case Else

            End Select
        End If
        Return DoNotOutputLayer
    End Function

    ''' <summary>
    ''' Same mapping as WorksDueLayer, but driven by tree.InspectionStatus and the InspectionsStatus
    ''' style. Under BS5837 these layer properties are Nothing, so every result has DoNotOutput
    ''' True.
    ''' </summary>
    Public Function InspectionDueLayer(ByVal tree As Tree) As LayerOutput
        If drawing.Settings.MapDisplayStyle = DisplayStyles.InspectionsStatus Then
            Select Case tree.InspectionStatus
                Case RiskRating.Statuses.Red
                    Return New LayerOutput(Layer_Inspections_Red)
                Case RiskRating.Statuses.Amber
                    Return New LayerOutput(Layer_Inspections_Amber)
                Case RiskRating.Statuses.Yellow
                    Return New LayerOutput(Layer_Inspections_Yellow)
                Case RiskRating.Statuses.Green
                    Return New LayerOutput(Layer_Inspections_Green) With {.DrawHatch = False}
                Case RiskRating.Statuses.Blank
                    Return New LayerOutput(Layer_Inspections_None) With {.DrawHatch = False}
                Case Else

            End Select
        End If
        Return DoNotOutputLayer
    End Function

    ''' <summary>
    ''' Same mapping again, for the combined works and inspection status in WorksInspectionsStatus
    ''' style. Under BS5837 it also gives DoNotOutput results.
    ''' </summary>
    Public Function WorksInspectionsDueLayer(ByVal tree As Tree) As LayerOutput
        If drawing.Settings.MapDisplayStyle = DisplayStyles.WorksInspectionsStatus Then
            Select Case tree.WorksInspectionStatus
                Case RiskRating.Statuses.Red
                    Return New LayerOutput(Layer_Works_Inspections_Red)
                Case RiskRating.Statuses.Amber
                    Return New LayerOutput(Layer_Works_Inspections_Amber)
                Case RiskRating.Statuses.Yellow
                    Return New LayerOutput(Layer_Works_Inspections_Yellow)
                Case RiskRating.Statuses.Green
                    Return New LayerOutput(Layer_Works_Inspections_Green) With {.DrawHatch = False}
                Case RiskRating.Statuses.Blank
                    Return New LayerOutput(Layer_Works_Inspections_None) With {.DrawHatch = False}
                Case Else

            End Select
        End If
        Return DoNotOutputLayer
    End Function

    ''' <summary>
    ''' The result of a layer lookup: the layer name, whether to hatch, and whether to skip output.
    ''' </summary>
    Public Class LayerOutput
        Public Sub New(ByVal layer As String)
            LayerName = layer
            ' DoNotOutput is decided once here from the name passed in. Assigning LayerName later
            ' does not change it.
            If String.IsNullOrEmpty(LayerName) Then _DoNotOutput = True
        End Sub

        Public Property LayerName As String
        ''' <summary>
        ''' Defaults to True. Only the blank-priority result and the Green and Blank status results
        ''' set it to False.
        ''' </summary>
        Public Property DrawHatch As Boolean = True

        ''' <summary>
        ''' True when the name given to the constructor was null or empty, such as DoNotOutputLayer,
        ''' or a status layer that was never created.
        ''' </summary>
        Public ReadOnly Property DoNotOutput As Boolean
    End Class

    ''' <summary>
    ''' Each layer group is shown only when style equals that group's style and display is True. For
    ''' example, style Works with display True shows every Layer_Works value and hides all the
    ''' others, while display False hides everything. Properties left Nothing by InitialiseLayers
    ''' are still passed to the drawing.
    ''' </summary>
    Public Sub DisplayCustomLayer(style As mivoNor.DisplayStyles, display As Boolean)
        drawing.DisplayCustomLayer(Layer_CatA, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_CatB, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_CatC, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_CatU, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS1, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS2, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS3, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS4, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS5, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS6, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_THREATS7, style = DisplayStyles.Standard And display)
        drawing.DisplayCustomLayer(Layer_Standard, style = DisplayStyles.Standard And display)
        ' The per-priority and per-rating layers are reached through the dictionary values, so
        ' every registered entry is covered, including the blank one.
        For Each layer In Layer_Works.Values
            drawing.DisplayCustomLayer(layer, style = DisplayStyles.Works And display)
        Next
        drawing.DisplayCustomLayer(Layer_Works_Red, style = DisplayStyles.WorksStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Amber, style = DisplayStyles.WorksStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Yellow, style = DisplayStyles.WorksStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Green, style = DisplayStyles.WorksStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_None, style = DisplayStyles.WorksStatus And display)
        For Each layer In Layer_Inspections.Values
            drawing.DisplayCustomLayer(layer, style = DisplayStyles.Inspections And display)
        Next
        drawing.DisplayCustomLayer(Layer_Inspections_Red, style = DisplayStyles.InspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Inspections_Amber, style = DisplayStyles.InspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Inspections_Yellow, style = DisplayStyles.InspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Inspections_Green, style = DisplayStyles.InspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Inspections_None, style = DisplayStyles.InspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Inspections_Red, style = DisplayStyles.WorksInspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Inspections_Amber, style = DisplayStyles.WorksInspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Inspections_Yellow, style = DisplayStyles.WorksInspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Inspections_Green, style = DisplayStyles.WorksInspectionsStatus And display)
        drawing.DisplayCustomLayer(Layer_Works_Inspections_None, style = DisplayStyles.WorksInspectionsStatus And display)
    End Sub

    ''' <summary>
    ''' Each AddLayer helper builds a name with aESettings from LayerSuffix plus the category or
    ''' status. What gets stored is the value returned by drawing.AddLayer, not the built name.
    ''' </summary>
    Private Function AddLayerBS5837(ByVal category As String) As String
        Return drawing.AddLayer(aESettings.LayerNameBS5837(LayerSuffix, category))
    End Function

    Private Function AddLayerTHREATS(ByVal category As Integer) As String
        Return drawing.AddLayer(aESettings.LayerNameTHREATS(LayerSuffix, category))
    End Function

    Private Function AddLayerTRAQ(ByVal category As Integer) As String
        Return drawing.AddLayer(aESettings.LayerNameTRAQ(LayerSuffix, category))
    End Function

    Private Function AddLayerStandard() As String
        Return drawing.AddLayer(aESettings.LayerNameStandard(LayerSuffix))
    End Function

    ''' <summary>
    ''' The WorkPriority overload is used for per-priority layers, and the Statuses overload below
    ''' for the works status layers.
    ''' </summary>
    Private Function AddLayerWorks(ByVal workPriority As WorkPriority) As String
        Return drawing.AddLayer(aESettings.LayerNameWorks(LayerSuffix, workPriority))
    End Function

    Private Function AddLayerWorks(ByVal works As RiskRating.Statuses) As String
        Return drawing.AddLayer(aESettings.LayerNameWorks(LayerSuffix, works))
    End Function

    ''' <summary>
    ''' The RiskRating overload handles per-rating layers, including Nothing for the blank rating.
    ''' The Statuses overload handles the inspection status layers.
    ''' </summary>
    Private Function AddLayerInspections(ByVal rag As RiskRating) As String
        Return drawing.AddLayer(aESettings.LayerNameInspections(LayerSuffix, rag))
    End Function

    Private Function AddLayerInspections(ByVal rag As RiskRating.Statuses) As String
        Return drawing.AddLayer(aESettings.LayerNameInspections(LayerSuffix, rag))
    End Function

    ''' <summary>
    ''' Creates the combined works-and-inspections status layers, which InitialiseLayers makes only
    ''' for non-BS5837 surveys.
    ''' </summary>
    Private Function AddLayerWorksInspections(ByVal rag As RiskRating.Statuses) As String
        Return drawing.AddLayer(aESettings.LayerNameWorksInspections(LayerSuffix, rag))
    End Function
End Class

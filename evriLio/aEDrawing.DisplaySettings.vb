' Turns changes to the drawing settings into updates of the map display. The PropertyChanged
' handler matches the changed property name in two Select passes, so one name can trigger work in
' both. Most work is wrapped in a lambda and handed to DispatcherDoWork. The ApplyMapDisplay
' methods mostly show or hide a named layer through DisplayCustomLayer, passing the current
' MapDisplayStyle with the flag. Some settings replot every tree through PlotTrees instead.
Option Explicit On
Imports mivoNor
Imports evriLio.aEDisplayHelpers
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry

Partial Public Class aEDrawing


    ''' <summary>
    ''' Runs on every PropertyChanged from _Settings and dispatches on e.PropertyName. Any exception
    ''' is logged through EH.Log and not rethrown, so a failing update never reaches the code that
    ''' set the property. The trailing Invalidate runs only for names that reach the end of the
    ''' second Select.
    ''' </summary>
    Private Sub _settings_Changed(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Settings.PropertyChanged

        Try
            Select Case e.PropertyName

                ' The grey settings are applied and redrawn here at once, not through
                ' DispatcherDoWork. They then fall to Case Else in the second pass and return.
                Case "MapBackgroundInGrey", "MapInGreyScale"
                    DoApplyGrey()
                    Invalidate()

                ' These CAD and label settings change how trees are drawn, so all trees are
                ' replotted with PlotTrees(False). Several of them, such as CADColourText, also
                ' match the second pass, which queues a second replot with PlotTrees(True).
                Case "CADCombineTreeNoAndCategory", "CADFontHeight", "CompassPointJoin", "ShowRPACatU", "CADShowLeaderOnTrees", "CADShowLeaderOnObjects", "ExcludeHyphenPrefix",
                        "CADColourText", "CADColourCanopy", "CADColourLeader", "CADColourTrunk", "CADRPAColour", "CADHatchAngle", "CADHatchName", "CADHatchScaleM", "CADHatchScaleMM", "CADTextOffsetX", "CADTextOffsetY"

                    DispatcherDoWork(Sub()
                                         PlotTrees(False)
                                     End Sub)
            End Select

            ' Runs for every property, including those already handled above. Each branch queues
            ' the method that refreshes the display for that one setting.
            Select Case e.PropertyName

                Case "MapDisplayRPA"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayRPA()
                                     End Sub)
                Case "MapDisplayShadow"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayShadow()
                                     End Sub)
                Case "MapDisplayCanopy"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayCanopy()
                                     End Sub)
                Case "MapDisplayHatching"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayHatching()
                                     End Sub)
                Case "MapDisplayHatchingGroup"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayHatching()
                                     End Sub)
                Case "MapDisplayText"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayText()
                                     End Sub)
                Case "MapDisplaySpecies"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplaySpecies()
                                     End Sub)
                Case "OutputSpecies"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplaySpecies()
                                     End Sub)
                Case "OutputSpeciesCAD"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplaySpecies()
                                     End Sub)
                Case "MapDisplayMode"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayMode()
                                     End Sub)
                Case "MapDisplayTreeNo"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayTreeNo()
                                     End Sub)
                Case "MapDisplayTagNo", "MapDisplayTagNoOnly"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayTagNo()
                                     End Sub)
                Case "MapDisplayCategory"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayCategory()
                                     End Sub)
                Case "MapDisplaySubCategory"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplaySubCategory()
                                     End Sub)
                Case "MapDisplayTrunk"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayTrunk()
                                     End Sub)
                Case "MapDisplayFilteredOnly"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayFilteredOnly()
                                     End Sub)
                ' Trees are replotted before the style's layer visibility is applied, so the
                ' visibility is set on the freshly plotted entities.
                Case "MapDisplayStyle"
                    DispatcherDoWork(Sub()
                                         PlotTrees(True)
                                         ApplyMapDisplayStyle()
                                     End Sub)
                Case "MapDisplayGrid"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayGrid()
                                     End Sub)
                Case "MapDisplayDeleted"
                    DispatcherDoWork(Sub()
                                         ApplyMapDisplayDeletedTrees()
                                     End Sub)
                Case "MapHighlightPoints"
                    DispatcherDoWork(Sub()
                                         ApplyMapHighlightPoints()
                                     End Sub)
                ' Leaves without the trailing Invalidate, because this setting does not change the
                ' drawing.
                Case "UseGPSToTrack"
                    Exit Sub

                ' Most of these names also matched the first pass. CADTemplate is the only one
                ' that reaches a replot solely through this branch.
                Case "CADShowLeaderOnTrees",
                        "CADShowLeaderOnObjects",
                        "CADTemplate",
                        "ExcludeHyphenPrefix",
                        "CADColourText",
                        "CADColourCanopy",
                        "CADColourLeader",
                        "CADColourTrunk",
                        "CADRPAColour",
                        "CADTextOffsetX",
                        "CADTextOffsetY"
                    DispatcherDoWork(Sub()
                                         PlotTrees(True)
                                     End Sub)
                ' These names already queued PlotTrees(False) in the first pass. Returning here
                ' skips the trailing Invalidate.
                Case "CADHatchAngle",
                        "CADHatchName",
                        "CADHatchScaleM",
                        "CADHatchScaleMM"


                    Return

                ' This empty case only stops these names from reaching Case Else, so they get the
                ' trailing Invalidate and nothing else.
                Case "CADDeadTreeCanopyOutput",
                        "CADDeadTreeRPAOutput",
                        "CADDeadTreeShadowOutput"

                Case "ShowGroupRPA"

                    ' Only trees that are groups of trees are replotted, and Nothing entries in
                    ' Trees are skipped. The lambda also redraws once its own loop is done.
                    DispatcherDoWork(Sub()
                                         For Each o As Tree In Trees
                                             If o IsNot Nothing Then
                                                 If o.IsGroupOfTrees Then PlotTree(o)
                                             End If
                                         Next
                                         Invalidate()
                                     End Sub)
                ' Curved entities are regenerated at once on the calling code's path, not through
                ' DispatcherDoWork.
                Case "CADCurveTolerance"
                    RegenAllCurved(esModel.Entities)
                    Invalidate()
                ' Unlisted names return without redrawing. This includes the first-pass-only names
                ' such as CADFontHeight, whose queued replot handles their change.
                Case Else
                    Return
            End Select

            Invalidate()
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' MapDisplayMode is a Boolean here: True selects Rendered and False selects Wireframe. Only
    ''' the active viewport is changed.
    ''' </summary>
    Private Sub ApplyMapDisplayMode()
        If Settings.MapDisplayMode Then
            esModel.Viewports(esModel.ActiveViewportIndex).DisplayMode = devDept.Eyeshot.displayType.Rendered
        Else
            esModel.Viewports(esModel.ActiveViewportIndex).DisplayMode = devDept.Eyeshot.displayType.Wireframe
        End If
    End Sub

    Private Sub ApplyMapDisplayTreeNo()

        Layer_TreeNo.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayTreeNo)


    End Sub

    ''' <summary>
    ''' Replots all trees, then reapplies the tree-number layer visibility so it still follows
    ''' MapDisplayTreeNo after the replot.
    ''' </summary>
    Private Sub ApplyMapDisplayTagNo()
        PlotTrees(True)
        ApplyMapDisplayTreeNo()

    End Sub

    ''' <summary>
    ''' Text is toggled per entity through its Visible flag, not by layer. Only Text entities that
    ''' are keys in EntityColours are affected.
    ''' </summary>
    Private Sub ApplyMapDisplayText()

        Dim o As Boolean = Settings.MapDisplayText

        For Each l As Entity In EntityColours.Keys
            If TypeOf l Is Text Then l.Visible = o
        Next

    End Sub

    Private Sub ApplyMapDisplaySpecies()
        Layer_Species.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplaySpecies)

    End Sub

    Private Sub ApplyMapDisplayShadow()
        Layer_Shadow.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayShadow)
    End Sub
    Private Sub ApplyMapDisplayGrid()

        ' The grid lines are built only the first time the grid is shown. Later toggles only
        ' change the visibility of Layer_Grid.
        Dim o = Settings.MapDisplayGrid
        If o AndAlso lstGridLines Is Nothing Then AddAreaGridLines()

        DisplayCustomLayer(Layer_Grid, o)

    End Sub

    ''' <summary>
    ''' A tree is plotted when it is not deleted or when deleted trees are to be shown. Otherwise
    ''' its entities are removed and its RePlot event is wired to TreeChanged. For example, with
    ''' MapDisplayDeleted False, a deleted tree is removed and a live one is plotted.
    ''' </summary>
    Private Sub ApplyMapDisplayDeletedTrees()
        Dim o As Boolean = Settings.MapDisplayDeleted

        For Each currentTree In Trees
            If Not currentTree.IsDeleted Or o Then
                PlotTree(currentTree)
            Else
                RemoveTree(currentTree)
                AddHandler currentTree.RePlot, AddressOf TreeChanged
            End If
        Next
        Invalidate()
    End Sub

    Private Sub ApplyMapDisplayFilteredOnly()
        ' The flag is inverted, so a tree is plotted unless it is filtered out while
        ' MapDisplayFilteredOnly is True. With the setting False, every tree is plotted, filtered
        ' or not.
        Dim o As Boolean = Not Settings.MapDisplayFilteredOnly

        For Each currentTree In Trees
            If Not currentTree.IsFilteredOut Or o Then
                PlotTree(currentTree)
            Else
                RemoveTree(currentTree)
                AddHandler currentTree.RePlot, AddressOf TreeChanged

            End If
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' Marks every Point entity with an X made of two diagonal Lines on Layer_Points. The markers
    ''' are built once, on the first time the setting is turned on. Later toggles only show or hide
    ''' the layer. Turning the setting off before it was ever on does nothing.
    ''' </summary>
    Private Sub ApplyMapHighlightPoints()
        Dim o As Boolean = Settings.MapHighlightPoints


        If lstDisplayPoints Is Nothing AndAlso o Then

            lstDisplayPoints = New List(Of devDept.Eyeshot.Entities.Entity)

            For Each e As devDept.Eyeshot.Entities.Entity In esModel.Entities

                If TypeOf e Is devDept.Eyeshot.Entities.Point Then
                    ' The marker is centred on the middle of the point's bounding box. Its
                    ' half-size is 1 drawing unit, or 1000 when IsMillimetres is set. For example,
                    ' a point at (10, 20) with ls = 1 gets lines (9, 19)–(11, 21) and (9, 21)–(11,
                    ' 19).
                    Dim xy As New XYPoint
                    xy.X = (e.BoxMin.X + e.BoxMax.X) / 2
                    xy.Y = (e.BoxMin.Y + e.BoxMax.Y) / 2
                    Dim ls As Integer = 1
                    If IsMillimetres Then ls = 1000
                    lstDisplayPoints.Add(New Line(xy.X - ls, xy.Y - ls, xy.X + ls, xy.Y + ls))
                    lstDisplayPoints.Add(New Line(xy.X - ls, xy.Y + ls, xy.X + ls, xy.Y - ls))
                End If
            Next

            For Each p In lstDisplayPoints
                AddEntity(p, Layer_Points, False)
            Next

        Else
            If lstDisplayPoints IsNot Nothing Then
                DisplayCustomLayer(Layer_Points, o)
            End If


        End If

    End Sub

    Private Sub ApplyMapDisplayRPA()
        Layer_RPA.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayRPA)
    End Sub

    ''' <summary>
    ''' Both canopy hatch layers depend on the canopy. With the canopy off they are hidden whatever
    ''' the hatching settings say. With it on, their visibility comes from MapDisplayHatching and
    ''' MapDisplayHatchingGroup.
    ''' </summary>
    Private Sub ApplyMapDisplayCanopy()

        Dim o As Boolean = Settings.MapDisplayCanopy

        Layer_Canopy.DisplayCustomLayer(Settings.MapDisplayStyle, o)
        If Not o Then
            Layer_CanopyHatch.DisplayCustomLayer(Settings.MapDisplayStyle, False)
            Layer_CanopyHatchGroup.DisplayCustomLayer(Settings.MapDisplayStyle, False)
        Else
            ApplyMapDisplayHatching()

        End If
    End Sub

    Private Sub ApplyMapDisplayHatching()

        Layer_CanopyHatch.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayHatching)
        Layer_CanopyHatchGroup.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayHatchingGroup)

        For Each h In EntityColours.Keys
            If TypeOf h Is Hatch Then
                If EH.IsAccordPC Then Debugger.Break()
            End If
        Next

    End Sub




    Private Sub ApplyMapDisplayCategory()

        Layer_Category.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayCategory)


    End Sub

    ''' <summary>
    ''' treeLoadTime is reset to Nothing before all trees are replotted with PlotTrees(False).
    ''' </summary>
    Private Sub ApplyMapDisplaySubCategory()

        treeLoadTime = Nothing
        PlotTrees(False)
    End Sub


    ''' <summary>
    ''' The trunk outline layer and the trunk hatch layer are always shown or hidden together.
    ''' </summary>
    Private Sub ApplyMapDisplayTrunk()

        Dim o As Boolean = Settings.MapDisplayTrunk

        Layer_TrunkHatch.DisplayCustomLayer(Settings.MapDisplayStyle, o)
        Layer_Trunk.DisplayCustomLayer(Settings.MapDisplayStyle, o)

    End Sub

    ''' <summary>
    ''' For the Standard style, each layer is set from its own flag. Then ApplyMapDisplayCanopy,
    ''' ApplyMapDisplayTrunk and ApplyMapDisplayTreeNo apply their own rules on top. For example,
    ''' with the canopy off, both hatch layers end hidden even if MapDisplayHatching is True. Any
    ''' other style jumps to ApplyDefaultStyle.
    ''' </summary>
    Private Sub ApplyMapDisplayStyle()

        Select Case Settings.MapDisplayStyle
            Case DisplayStyles.Standard
                With Settings
                    Layer_CanopyHatchGroup.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayHatching)
                    Layer_CanopyHatch.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayHatching)
                    Layer_Canopy.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayCanopy)
                    Layer_TrunkHatch.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayTrunk)
                    Layer_Trunk.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayTrunk)

                    Layer_TreeNo.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayTreeNo)
                    Layer_Species.DisplayCustomLayer(.MapDisplayStyle, .MapDisplaySpecies)
                    Layer_Category.DisplayCustomLayer(.MapDisplayStyle, .MapDisplayCategory)

                    ApplyMapDisplayCanopy()
                    ApplyMapDisplayTrunk()
                    ApplyMapDisplayTreeNo()

                End With
            Case Else
                GoTo ApplyDefaultStyle
        End Select

        Exit Sub
' Every layer is first hidden for the current style. Then each is set from its own flag, with the
' group hatch following MapDisplayHatchingGroup. Unlike the Standard branch, the canopy flag does
' not hide the hatch layers here.
ApplyDefaultStyle:
        With Settings
            Layer_CanopyHatchGroup.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_CanopyHatch.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_Canopy.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_TrunkHatch.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_Trunk.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_TreeNo.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_Species.DisplayCustomLayer(.MapDisplayStyle, False)
            Layer_Category.DisplayCustomLayer(.MapDisplayStyle, False)

            Layer_CanopyHatchGroup.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayHatchingGroup)
            Layer_CanopyHatch.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayHatching)
            Layer_Canopy.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayCanopy)
            Layer_TrunkHatch.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayTrunk)
            Layer_Trunk.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayTrunk)

            Layer_TreeNo.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayTreeNo)
            Layer_Species.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplaySpecies)
            Layer_Category.DisplayCustomLayer(Settings.MapDisplayStyle, Settings.MapDisplayCategory)
        End With
    End Sub

End Class

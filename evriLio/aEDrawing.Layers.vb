Imports mivoNor
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports System.ComponentModel
Imports System.Reflection

Partial Public Class aEDrawing
#Region "Member Variables"

#End Region
    Private Sub ZoomFitViewArea()
        If hasHomeView Then
            DebugPrint(0, "ZoomFitViewArea A")
            esModel.RestoreView(saveViewCamera)
        ElseIf ViewArea IsNot Nothing Then
            DebugPrint(0, "ZoomFitViewArea B")
            Dim xyPlane = Plane.XY
            Dim vx As Vector3D = Vector3D.AxisX ' or 0,1,0
            Dim vy As Vector3D = Vector3D.Cross(Vector3D.AxisZ, vx)
            Dim ptOrigin As New Point3D((ViewArea.minX + ViewArea.maxX) / 2, (ViewArea.minY + ViewArea.maxY) / 2)
            Dim setupPlane = New Plane(ptOrigin, vx, vy)
            Dim m As Double = 20
            If Me.IsMillimetres Then m *= 1000

            ' Layer 0 is forced visible while the temporary region sits on it. Its previous
            ' visibility is saved here and put back after the region is removed.
            Dim layer0Visible As Boolean = esModel.Layers(0).Visible
            ' A temporary ellipse is drawn across the view area, centred on its midpoint, and
            ' selected. ZoomFit(True) then fits only the selected entities, so the zoom covers the
            ' survey area rather than every entity in the model.
            Using reg As Region = Region.CreateEllipse(setupPlane, (ViewArea.minX - ViewArea.maxX) / 2, (ViewArea.minY - ViewArea.maxY) / 2)
                esModel.Layers(0).Visible = True
                AddEntity(reg, esModel.Layers(0).Name, False)
                reg.Selected = True
                esModel.ZoomFit(True)
                ' The region is taken out of the model before the Using block disposes it.
                esModel.Entities.Remove(reg)
            End Using
            esModel.Layers(0).Visible = layer0Visible
        Else
            esModel.ZoomFit()
        End If

    End Sub

#Region " Colour Entities "
#End Region
    Private Sub SetArea()
        EntityColours.Clear()
        EntityLayers.Clear()
        EntityBlocks.Clear()
        lstGridLines = Nothing
        lstDisplayPoints = Nothing
        nextGroupIndex = -1

        For Each l As devDept.Eyeshot.Layer In esModel.Layers
            EntityLayers.Add(l, l.Color)
        Next

        Dim rescaleLeaders As Boolean
        For Each ent As Entity In esModel.Entities

            ' The original colour and colour method are captured for every entity before ApplyGrey
            ' changes them, so they can be restored later.
            EntityColours.Add(ent, New EntityColour With {.Colour = ent.Color, .ColorMethod = ent.ColorMethod})

            If TypeOf ent Is BlockReference Then
                Dim r As BlockReference = CType(ent, BlockReference)
                Dim blk As Block = esModel.Blocks(r.BlockName)
                ' A block referenced many times is recorded once. Its entities are added to
                ' EntityColours only on the first reference, because Dictionary.Add throws on a
                ' duplicate key.
                If EntityBlocks.Contains(blk) = False Then
                    EntityBlocks.Add(blk)
                    For Each ent2 As Entity In blk.Entities
                        EntityColours.Add(ent2, New EntityColour With {.Colour = ent2.Color, .ColorMethod = ent2.ColorMethod})
                    Next
                End If
            End If
            ' nextGroupIndex ends one above the highest GroupIndex seen. With groups 2 and 5 it
            ' becomes 6. With no entities it stays -1.
            If ent.GroupIndex >= Me.nextGroupIndex Then nextGroupIndex = ent.GroupIndex + 1

            If TypeOf ent Is Leader Then
                Dim maxArrowhead As Double = 0.05
                If Me.IsMillimetres Then maxArrowhead = 50
                If CType(ent, Leader).ArrowheadSize > maxArrowhead Then
                    CType(ent, Leader).ArrowheadSize = maxArrowhead
                    ent.Visible = False
                    rescaleLeaders = True
                End If

            ElseIf TypeOf ent Is Dimension Then
                Dim maxArrowhead As Double = 0.5
                If Me.IsMillimetres Then maxArrowhead = 50
                If CType(ent, Dimension).ArrowheadSize > maxArrowhead Then
                    CType(ent, Dimension).ArrowheadSize = maxArrowhead
                    rescaleLeaders = True
                End If

            End If

        Next

        ApplyGrey()

        'When this control is used for the thinning measurements full report
        'the model can be connected to a UI list of layers displayed on a checkbox list in the header
        'the layers in the current drawing that are not viewed by the user are hidden from the UI list
        'this section will set up the data that the layer display list will bind to
        Try
            If esModel.DataContext IsNot Nothing Then
                ' The DataContext only needs a ViewLayers property. Without one, the layer list is
                ' not built.
                Dim viewLayersProperty As System.Reflection.PropertyInfo = esModel.DataContext.GetType.GetProperty("ViewLayers")
                If viewLayersProperty IsNot Nothing Then
                    ' The SortedList orders the checkbox list alphabetically by layer name.
                    Dim LayerList As New SortedList(Of String, Layer)
                    LayerList.Clear()
                    For Each lay As devDept.Eyeshot.Layer In esModel.Layers
                        'Check the layer has not already been added to the list, and is not a specific layer which should not be viewed by the user
                        Dim alreadyAdded As Boolean = False
                        ' CustomLayers here is the list from the previous InitialiseLayers run. It
                        ' is rebuilt further down in this method.
                        For Each l As CustomLayer In CustomLayers
                            If esModel.Layers.Contains(l.LayerName) Then
                                If esModel.Layers(l.LayerName) Is lay Then
                                    alreadyAdded = True
                                    Exit For
                                End If
                            End If
                        Next
                        If alreadyAdded = False Then
                            Dim lyr As New Layer With {.EyeshotLayer = lay, .OriginalVisible = lay.Visible}
                            For Each en As Entity In esModel.Entities
                                ' Only top-level entities are counted. Entities inside blocks are
                                ' not included.
                                If en.LayerName = lay.Name Then lyr.Entities += 1
                            Next
                            LayerList.Add(lyr.EyeshotLayer.Name, lyr)
                            AddHandler lyr.PropertyChanged, AddressOf LayerChanged
                        End If
                    Next
                    Dim newList As New List(Of Layer)
                    For Each item As Layer In LayerList.Values
                        newList.Add(item)
                    Next
                    ' The whole list is replaced on each call, so earlier Layer objects are no
                    ' longer bound.
                    viewLayersProperty.SetValue(esModel.DataContext, newList)
                End If
            End If
        Catch ex As Exception
            ' A failure building the layer list is logged, and the map display setup below still
            ' runs.
            EH.Log(ex)
        End Try

        '' Map Display

        InitialiseLayers()

        ApplyMapDisplayCanopy()

        ApplyMapDisplayRPA()
        ApplyMapDisplayText()
        ApplyMapDisplayTrunk()
        ApplyMapDisplayCategory()
        ApplyMapDisplaySubCategory()
        ApplyMapDisplaySpecies()
        ApplyMapDisplayShadow()
        ApplyMapDisplayGrid()
        ApplyMapDisplayStyle()

        ApplyMapHighlightPoints()
        Invalidate()

    End Sub


    ''' <summary>
    ''' Layer_Grid must already be set by InitialiseLayers before this runs.
    ''' </summary>
    Private Sub AddAreaGridLines()
        'Areas are generated for all trees on the site
        'This code adds grid lines to help the user line up areas with the boundaries of trees
        'The distance between the grid lines is 10 metres

        lstGridLines = New List(Of Entity)

        Dim i As Integer = 10 'metres
        If Me.IsMillimetres Then i = 10000
        ' Each bound is padded by 5 units and rounded to 0.1. For example, minX 123.456 gives
        ' (118.456/10 rounded to 11.85)*10 = 118.5. Lines start at the padded minimum, not at a
        ' multiple of 10.
        Dim minX As Double = Math.Round((Me.Drawing_Area.minX - 5) / 10, 2) * 10
        Dim maxX As Double = Math.Round((Me.Drawing_Area.maxX + 5) / 10, 2) * 10
        Dim minY As Double = Math.Round((Me.Drawing_Area.minY - 5) / 10, 2) * 10
        Dim maxY As Double = Math.Round((Me.Drawing_Area.maxY + 5) / 10, 2) * 10
        Dim x As Double = minX
        Dim ln As Line
        ' With minX 118.5 and maxX 160.5, vertical lines fall at 118.5, 128.5, 138.5, 148.5 and
        ' 158.5. A line is drawn only while it is still within the bound.
        Do While x <= maxX
            ln = New Line(New Point3D(x, minY), New Point3D(x, maxY))
            AddEntity(ln, Me.Layer_Grid, False)
            lstGridLines.Add(ln)
            x += i
        Loop
        Dim y As Double = minY
        Do While y <= maxY
            ln = New Line(New Point3D(minX, y), New Point3D(maxX, y))
            AddEntity(ln, Me.Layer_Grid, False)
            lstGridLines.Add(ln)
            y += i
        Loop
    End Sub

#Region "Invalidate and Refresh"

    Private Sub Invalidate()
        DebugPrint(0, "Invalidate")
        esModel.Invalidate()
    End Sub
#End Region

#Region "Layer Management"
    ''' <summary>
    ''' Custom Layers are instances of searches on the CAD Model e.g search on the canopy colour which sets a custom layer of all the entities with that colour
    ''' This Custom Layer can then have a colour applied to all members of the custom layer to apply layer customisation e.g. colour the canopy hatch green
    ''' or Add or Remove the members of the Custom Layer from the CAD model e.g. display or not
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitialiseLayers()
        ' AddLayer appends to CustomLayers, so the list must be recreated before any AddLayer
        ' call.
        CustomLayers = New List(Of CustomLayer)
        Layer_SelectedTree = AddLayer("arbEvolve Selected Tree")
        Layer_ReferenceCircles = AddLayer("arbEvolve Reference Points")
        Layer_Trunk.InitialiseLayers()
        Layer_TrunkHatch.InitialiseLayers()
        Layer_RPA.InitialiseLayers()
        Layer_Canopy.InitialiseLayers()
        Layer_CanopyHatch.InitialiseLayers()
        Layer_CanopyHatchGroup.InitialiseLayers()
        Layer_TreeNo.InitialiseLayers()
        Layer_Species.InitialiseLayers()
        Layer_Category.InitialiseLayers()
        Layer_Leader.InitialiseLayers()
        Layer_Shadow.InitialiseLayers()
        Layer_Deleted = AddLayer("arbEvolve Deleted")
        Layer_Restricted_Rooting = AddLayer("arbEvolve Restricted Rooting")
        Layer_POI = AddLayer("arbEvolve Points of Interest")
        Layer_Point = AddLayer("arbEvolve Point")
        Layer_Points = AddLayer("arbEvolve Points")
        Layer_Selected = AddLayer("arbEvolve Selected")
        Layer_Grid = AddLayer("arbEvolve Grid")

        If Not esModel.LineTypes.Contains("DashDot") Then
            ' Negative entries are gaps: a 0.5 dash, a 0.1 gap, a 0.1 dot, then a 0.1 gap.
            esModel.LineTypes.Add("DashDot", New Single() {0.5F, -0.1F, 0.1F, -0.1F})
        End If

        ' This is set only after all layers and the line type exist.
        layersInitialised = True
    End Sub

    ''' <summary>
    ''' Search the Model for a Layer with the given name
    ''' </summary>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindLayerByName(name As String) As String
        For i = 0 To esModel.Layers.Count - 1
            Dim lyr As devDept.Eyeshot.Layer = esModel.Layers(i)
            ' This match is case-sensitive, unlike AddLayer. It returns Nothing when no layer
            ' matches.
            If lyr.Name = name Then
                Return name
            End If
        Next
        Return Nothing
    End Function


    ''' <summary>
    '''  When a Layer changes such as ShowLayer = False  
    '''  the display is refreshed so the user can see the effect of the change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub LayerChanged(sender As Object, e As PropertyChangedEventArgs)
        'Used inside the Control to refresh the display if Layers are changed
        Dim lyr As aEDrawing.Layer = TryCast(sender, aEDrawing.Layer)
        If lyr Is Nothing Then Return
        ' While a bulk update is in progress, individual layer changes do not each trigger a
        ' redraw.
        If aEDrawing.Layer.BulkUpdating Then Return
        Invalidate()

    End Sub


    Public Function AddLayer(defaultLayerName As String) As String
        'AddLayer method streamlined so that an existing General layer is just added to the custom Layers to avoid the Visible property changing

        'Find the layer or create a new layer with the default name if it does not exist

        Dim name As String = defaultLayerName
        Dim defaultLayerColour As System.Drawing.Color = Settings.CADLayerTranslation(defaultLayerName).Colour
        Dim defaultLineWeight As Single?
        ' An empty or missing LineWeight setting, or one that is not numeric, leaves the weight
        ' unset. It is applied only to newly created layers.
        If Settings.CADLayerTranslation(defaultLayerName).LineWeight > "" Then
            If IsNumeric(Settings.CADLayerTranslation(defaultLayerName).LineWeight) Then defaultLineWeight = Settings.CADLayerTranslation(defaultLayerName).LineWeight
        End If

        For j As Integer = 0 To esModel.Layers.Count - 1

            Dim lyr As devDept.Eyeshot.Layer = esModel.Layers(j)

            'Layer names in Nearmap are always lower case.
            'try to account for upper and lower and title case mixture
            If lyr.Name.ToLower = name.ToLower Then

                ' A pure white existing layer takes the configured default colour. Any other
                ' colour, and the layer's own line weight and visibility, are left unchanged.
                If lyr.Color.R = 255 And lyr.Color.G = 255 And lyr.Color.B = 255 Then lyr.Color = defaultLayerColour

                'Add the layer to the Custom Layers list for display customisation
                Dim alreadyListed As Boolean = False
                For Each cLayer As CustomLayer In Me.CustomLayers
                    If cLayer.LayerName = name Then
                        alreadyListed = True
                        Exit For
                    End If
                Next
                If alreadyListed = False Then
                    CustomLayers.Add(New CustomLayer With {.LayerName = name})
                End If
                Return name

            End If
        Next

        'Layer was not found, create a new layer
        'Initialise the new layer with the default properties set for the call to the procedure
        Dim i As Integer
        ' Add returns the index of the new layer, which is used to set its line weight.
        i = esModel.Layers.Add(name, defaultLayerColour)
        If defaultLineWeight Is Nothing = False Then esModel.Layers(i).LineWeight = CSng(defaultLineWeight)


        'Add the layer to the Custom Layers list for display customisation
        CustomLayers.Add(New CustomLayer With {.LayerName = name})
        Return name
    End Function

    ''' <summary>
    ''' Turn the display of a layer on or off
    ''' The layer must be in the custom layers list, and use AddLayer
    ''' </summary>
    ''' <param name="layerName"></param>
    ''' <param name="display"></param>
    ''' <remarks></remarks>
    Public Sub DisplayCustomLayer(layerName As String, display As Boolean)
        If String.IsNullOrEmpty(layerName) Then Exit Sub
        For Each lyr As CustomLayer In CustomLayers
            If lyr.LayerName = layerName Then
                ' Only the first CustomLayer with this exact name is updated.
                lyr.Visibile = display
                Exit For
            End If
        Next
        ' A name with no matching model layer changes only the custom layer flag.
        If Not String.IsNullOrEmpty(layerName) AndAlso esModel.Layers.Contains(layerName) Then
            esModel.Layers(layerName).Visible = display
        End If
    End Sub
#End Region
#Region " Viewport Area "
    Private Property Drawing_Area As DrawingArea

    Public Property MinimumX As Double
    Public Property MinimumY As Double
    Public Property MaximumX As Double
    Public Property MaximumY As Double

#End Region

#Region "Display Style Colours"
    Private Property Layer_Trunk As New LayerTranslator(aESettings.AE_LAYER_TRUNK, Me)
    Private Property Layer_TrunkHatch As New LayerTranslator(aESettings.AE_LAYER_TRUNK_HATCH, Me)
    Private Property Layer_Canopy As New LayerTranslator(aESettings.AE_LAYER_CANOPY, Me)
    Private Property Layer_CanopyHatch As New LayerTranslator(aESettings.AE_LAYER_CANOPY_HATCH, Me)
    Private Property Layer_CanopyHatchGroup As New LayerTranslator(aESettings.AE_LAYER_CANOPY_HATCH_GROUP, Me)
    Private Property Layer_RPA As New LayerTranslator(aESettings.AE_LAYER_RPA, Me)
    Private Property Layer_TreeNo As New LayerTranslator(aESettings.AE_LAYER_NUMBER, Me)
    Private Property Layer_Species As New LayerTranslator(aESettings.AE_LAYER_SPECIES, Me)
    Private Property Layer_Category As New LayerTranslator(aESettings.AE_LAYER_CATEGORY, Me)
    Private Property Layer_Shadow As New LayerTranslator(aESettings.AE_LAYER_SHADOW, Me)
    Private Property Layer_Leader As New LayerTranslator(aESettings.AE_LAYER_LEADER, Me)

#End Region

#Region "Plot and Update Trees"
    Private Sub UpdateStatus(message As String)
        If ViewModel Is Nothing Then Return
        Debug.Print(Now.ToString("HH: mm:ss") & " " & message)
        Dim p As PropertyInfo = ViewModel.GetType.GetProperty("IsBusy")
        p = ViewModel.GetType.GetProperty("IsBusyMessage")
    End Sub

    ''' <summary>
    ''' Called when a property of the ViewModel changes,
    ''' e.g. when the Trees collection is changed the trees are loaded onto the drawing
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ViewModel_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _ViewModel.PropertyChanged

        Try

            Select Case e.PropertyName
                Case "Trees"
                    treesWaitingForLoading = True
                    Debug.Print("* Property Trees - load trees")
                    SetTrees("ViewModel_PropertyChanged")

                Case "ReferenceCircles"
                    PlotCircles()

                Case "ReferenceLine"
                    PlotRulerLine()


                Case "SaveToFileName"
                    ' The save waits for the plan to load and its trees to be plotted;
                    ' SaveAfterLoading runs it then. With no plan to load, the survey's trees are
                    ' drawn on the empty model and exported at once.
                    If (Not isViewportLoaded AndAlso MapFileName <> "") OrElse (isDrawingLoaded AndAlso treesWaitingForLoading) Then saveWaitingForLoading = True : Exit Select
                    If MapFileName = "" Then SetTrees("SaveToFileName") : PlotTrees(Trees)

                    ' Properties are read by name through reflection. A missing property throws,
                    ' and the Catch below logs it.
                    Dim p As PropertyInfo = ViewModel.GetType.GetProperty("SaveToFileName")
                    Dim s As String = p.GetValue(ViewModel)

                    'Choose a Template drawing to set titles, plot fonts, blocks etc.
                    Dim settingsObject = ViewModel.GetType.GetProperty("Settings").GetValue(ViewModel)
                    Dim cadTemplate As String = settingsObject.GetType.GetProperty("CADTemplate").GetValue(settingsObject)

                    'Alternative templates for THREAT surveys
                    Dim cadThreatsTemplate As String = Nothing
                    If Survey.CurrentSurvey IsNot Nothing AndAlso Survey.CurrentSurvey.SurveyType.MethodologyKey = "THREAT" Then
                        cadThreatsTemplate = settingsObject.GetType.GetProperty("CADTHREATSTemplate").GetValue(settingsObject)
                        ' The THREAT template is used only when it is set. Otherwise the general
                        ' CAD template stays in use.
                        If Not String.IsNullOrEmpty(cadThreatsTemplate) Then cadTemplate = cadThreatsTemplate
                    End If

                    Dim v As String = ViewModel.GetType.GetProperty("CADVersion").GetValue(ViewModel)
                    ' Only "2010" selects the 2010 format. Any other value, including Nothing,
                    ' saves as 2018.
                    Select Case v
                        Case "2010"
                            Me.SaveToFile(s, devDept.Eyeshot.Translators.WriteAutodesk.versionType.ACAD2010, cadTemplate)
                        Case Else
                            'version 2018 or other
                            Me.SaveToFile(s, devDept.Eyeshot.Translators.WriteAutodesk.versionType.ACAD2018, cadTemplate)

                    End Select
                    p = ViewModel.GetType.GetProperty("SavedToFileName")
                    ' SavedToFileName is set only after SaveToFile returns without throwing.
                    p.SetValue(ViewModel, s)

                Case "Invalidate"

                    Invalidate()

                Case "TreesRenumberedReDrawPending"

                    'Redraw the trees indexes  and grouping changed by a tree renumbering operaton
                    DispatcherDoWork(Sub()
                                         ' PlotTrees(True) redraws the tree numbers and grouping
                                         ' after they have been renumbered.
                                         PlotTrees(True)
                                     End Sub)

            End Select


        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Runs a save the view model asked for while the plan was loading.
    ''' </summary>
    Private Sub SaveAfterLoading()
        If Not saveWaitingForLoading Then Exit Sub
        saveWaitingForLoading = False
        ViewModel_PropertyChanged(ViewModel, New System.ComponentModel.PropertyChangedEventArgs("SaveToFileName"))
    End Sub

    ''' <summary>
    ''' The collection of trees maps those held in the ViewModel
    ''' </summary>
    ''' <remarks>It has a custom Set method which removes the previously plotted trees when a new collection is set</remarks>
    Private WithEvents _Trees As Tree.Collection
    Private Property Trees As Tree.Collection
        Set(value As Tree.Collection)
            ' The trees already plotted are removed before the collection is swapped, even if the
            ' same collection is set again. Nothing is removed on the first set.
            If _Trees Is Nothing = False Then
                RemoveTrees()
            End If
            _Trees = value
        End Set
        Get
            Return _Trees
        End Get
    End Property

    Private Sub Trees_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _Trees.CollectionChanged
        Try
            ' Old trees are removed before new ones are plotted, so a Replace is handled as a
            ' removal followed by an addition. A Reset carries neither list and changes nothing
            ' here.
            If e.OldItems IsNot Nothing Then RemoveTrees(e.OldItems)
            If e.NewItems IsNot Nothing Then
                Dim tr As New List(Of Tree)
                For Each t As Tree In e.NewItems
                    tr.Add(t)
                Next
                PlotTrees(tr)
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
#End Region

End Class

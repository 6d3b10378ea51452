' Loads a CAD drawing into the Eyeshot model, exports the model back to a CAD file, and measures
' and groups the drawing's entities. LoadDrawing starts an asynchronous read and returns at once;
' read or write failures arrive in EyeShotModel_WorkFailed, and DrawingLoaded finishes setup by
' setting the area, zooming to fit, setting trees and showing messages about very large or
' unitless drawings. SaveToFile strips display-only points, grid lines and selected custom layers,
' writes the file with or without a template, and restores everything in its Finally block.
' GetArea, GetIslands and SetAreaBounds share OFFSITE_MARGIN_METRES, multiplied by 1000 when
' IsMillimetres is set. mapFileLoaded, isDrawingLoaded and isViewportLoaded carry load state from
' one call to the next.
Imports System.Collections
Imports System.Windows

Imports mivoNor
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports devDept.Eyeshot.Translators
Imports devDept.Geometry
Imports System.ComponentModel


Partial Public Class aEDrawing

#Region "Setup"

    ''' <summary>
    ''' Both loaded flags are reset first, so they stay False until DrawingLoaded or the same-file
    ''' branch below sets them again.
    ''' </summary>
    Friend Sub LoadDrawing()
        isDrawingLoaded = False
        isViewportLoaded = False
        ' Used below only for the reflection call to UpdateCPlusPlus.
        Dim aE_UI As Object

        If ViewModel IsNot Nothing Then
            aE_UI = ViewModel
        ElseIf esModel.DataContext IsNot Nothing Then
            aE_UI = esModel.DataContext
        Else
            ' In VB a string compared with > "" is True only when it is non-empty, and a Nothing
            ' string compares as empty. The clearing is passed to ActionOnUI rather than run
            ' directly.
            If mapFileLoaded > "" Then ActionOnUI(Sub() ClearDrawing())
            Return
        End If

        ' A blank or missing file goes to DrawingLoaded with clearing = True and no area, so the
        ' view is not zoomed, isDrawingLoaded stays False, and the size and unit checks return
        ' early.
        If MapFileName = "" OrElse Not IO.File.Exists(MapFileName) Then
            ActionOnUI(
                Sub()
                    ClearDrawing()
                    DrawingLoaded(True, Nothing)
                End Sub)
        Else
            ' The same file is already in the model, so nothing is read again; the flags are
            ' restored and the view is fitted and redrawn from the entities already loaded.
            If MapFileName = mapFileLoaded Then
                Debug.Print("LoadDrawing - same: " & MapFileName)
                isDrawingLoaded = True
                isViewportLoaded = True
                Testing.Test("arbEvolveViewportLayout_ZoomFit")
                SetArea()
                ZoomFitViewArea()
                PlotHereIAm()
                SetTrees("LoadDrawing - same")
                Invalidate()
                If EH.IsAccordPC Then TidyStems()
            Else
                If mapFileLoaded > "" Then ActionOnUI(Sub() ClearDrawing())
                Trees = Nothing
                If Not IO.File.Exists(MapFileName) Then
                    Return
                End If

                UpdateStatus("Loading map")
                ' Clearing before the read keeps the old drawing's entities out of the new one.
                If EntityCount > 0 Then esModel.Clear()
                Try
                    Debug.Print("LoadDrawing - " & MapFileName)
                    Dim rAutodesk As New ReadAutodesk(MapFileName, Nothing, False, True)
                    swLoadPlan = New ACStopWatch(MapFileName)
                    ' StartWork runs the reader asynchronously, so LoadDrawing returns before any
                    ' entities exist; errors from the reader arrive in EyeShotModel_WorkFailed
                    ' rather than in this Try.
                    esModel.StartWork(rAutodesk)
                Catch ex As System.IO.FileNotFoundException
                    If ex.Message.Contains("Could not load file or assembly 'CopyModules.dll'") Then
                        If EH.MsgBox("Could not load drawing - a component is missing." & vbCrLf &
                                "You need to install the Microsoft C++ Redistributable update and try again." & vbCrLf &
                                "The updatvce is available at: http://downloads.vendor.example/vcredist_x86.exe" & vbCrLf &
                                "Do you want to download and install this update?", MessageBoxButton.YesNo, MessageBoxImage.Information) = MessageBoxResult.Yes Then
                            ' Found by name at run time, so the UI object must expose a public
                            ' UpdateCPlusPlus method. Whatever the user answers, the exception
                            ' below is still thrown.
                            Dim miUpdate = aE_UI.GetType().GetMethod("UpdateCPlusPlus")
                            miUpdate.Invoke(aE_UI, Nothing)
                        End If
                        Throw New ApplicationException("Could not load drawing." & vbCrLf &
                                    "Install the Microsoft C++ Redistributable update and try again." & vbCrLf &
                                    "The update is available at: http://downloads.vendor.example/vcredist_x86.exe", ex)
                    Else
                        Throw New ApplicationException("Could not load the drawing file '" & MapFileName & "'", ex)
                    End If
                Catch ex As System.IO.IOException
                    Throw New ApplicationException("Could not load the drawing file '" & MapFileName & "'" & vbCrLf & ex.Message, ex)
                End Try
            End If
        End If
    End Sub

    Private Sub esModel_ErrorOccurred(sender As Object, e As devDept.Eyeshot.Environment.ErrorOccurredEventArgs) Handles esModel.ErrorOccurred
        'NOT the same as EyeShotModel_WorkFailed
    End Sub

    ''' <summary>
    ''' The sender's type decides the wording of the wrapped exception; the original exception is
    ''' kept as the inner exception.
    ''' </summary>
    Private Sub EyeShotModel_WorkFailed(sender As Object, e As WorkFailedEventArgs) Handles esModel.WorkFailed
        If TypeOf sender Is ReadAutodesk Then
            EH.Log(New ApplicationException("Error while reading Autodesk file", e.Exception), EH.eErrorLogging.LogAccord)
        ElseIf TypeOf sender Is AppendAutodesk Then
            EH.Log(New ApplicationException("Error while writing Autodesk file with template", e.Exception), EH.eErrorLogging.LogAccord)
        ElseIf TypeOf sender Is WriteAutodesk Then
            EH.Log(New ApplicationException("Error while writing Autodesk file", e.Exception), EH.eErrorLogging.LogAccord)
        Else
            EH.Log(New ApplicationException("Error from Eyeshot Model", e.Exception), EH.eErrorLogging.LogAccord)
        End If
        ' The time stamp is joined straight to the error text with no separator, for example
        ' "14:05:09" followed directly by the message.
        IO.File.AppendAllText(EH.AppPath() & "\Error.log", Now.ToString("HH:mm:ss") & e.Error & vbCrLf)
    End Sub

    Private Sub EyeShotModel_WorkCancelled(sender As Object, e As System.EventArgs) Handles esModel.WorkCancelled
        'We don't need to worry when use wants to cancel, we only call this is project changes, and we load the new project
        IO.File.AppendAllText(EH.AppPath() & "\Error.log", Now.ToString("HH:mm:ss") & "Asynchronous read interrupted by user." & vbCrLf)
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Added to the camera target in CentreHereIAm and subtracted from entity positions in
    ''' OffsetAllEnties.
    ''' </summary>
    Public Property OriginOffset As New Point3D
    ''' <summary>
    ''' Keyed by entity; OffsetAllEntiesReset compares each recorded point with the entity's current
    ''' BoxMin.
    ''' </summary>
    Private Property dicOriginOffsets As New Dictionary(Of Entity, Point3D)
    ''' <summary>
    ''' A NaN in either argument skips the whole shift. Otherwise every entity is moved by minus
    ''' OriginOffset in X and Y, and Z is left unchanged.
    ''' </summary>
    Private Sub OffsetAllEnties(x As Double, y As Double)
        If Double.IsNaN(x) Or Double.IsNaN(y) Then Return
        Dim firstEntity As Boolean = True
        For Each ent As Entity In esModel.Entities
            'Do NOT Remember 1st entity - it has been moved once already by esModel_WorkCompleted
            Dim prop As System.Reflection.PropertyInfo = ent.GetType.GetProperty("Plane")
            ' The Plane property is looked up by reflection, so any entity type that exposes one
            ' takes this branch. Its plane origin is moved by plus OriginOffset before the entity
            ' itself is transformed by minus OriginOffset.
            If prop IsNot Nothing Then
                Dim entPlane = TryCast(prop.GetValue(ent, Nothing), Plane)
                If entPlane IsNot Nothing Then
                    'Don't change Dim, plane is ByVal, return value used to set ent.Plane
                    entPlane.Origin += OriginOffset
                    ent.Transform(Matrix4D.Translation(-OriginOffset.X, -OriginOffset.Y, 0))
                End If
            Else
                ent.Translate(-OriginOffset.X, -OriginOffset.Y, 0)
            End If
        Next
    End Sub

    'OffssetAllEnties should be invoked before calling OffsetAllEntiesReset
    Private Sub OffsetAllEntiesReset()
        ' Only entities recorded in dicOriginOffsets whose BoxMin no longer matches the recorded
        ' point are moved back by plus OriginOffset. Regen afterwards rebuilds their geometry.
        For Each ent As Entity In esModel.Entities
            If dicOriginOffsets.ContainsKey(ent) AndAlso ent.BoxMin <> dicOriginOffsets(ent) Then
                ent.Translate(OriginOffset.X, OriginOffset.Y, 0)
            End If
        Next
        esModel.Entities.Regen()
    End Sub

    ''' <summary>
    ''' Every change made to the model for the export is undone in the Finally block, so the
    ''' on-screen drawing comes back even when the write throws.
    ''' </summary>
    Public Sub SaveToFile(ByRef fileName As String, version As WriteAutodesk.versionType, template As String)
        DisplayCustomLayer(Layer_Point, False)
        DisplayCustomLayer(Layer_Points, False)
        ShowRealColours = True
        'Code imported from Helpers.SaveToImage
        Dim isMapInGrey As Boolean = Settings.MapInGreyScale
        ' ignoreMapInGreySetting is set around the first DoApplyGrey call and is cleared in the
        ' Finally block before DoApplyGrey runs again.
        If isMapInGrey Then
            ignoreMapInGreySetting = True
            DoApplyGrey()
            Invalidate()
        End If

        'Workaround: save map entities to error file (AutoDesk Color can not accept RGBA color)
        For Each ed In EntityLayers.Keys
            ed.Color = EntityLayers(ed)
        Next

        ' Holds the layers removed below, so the Finally block can add them back.
        Dim entLayers As New List(Of devDept.Eyeshot.Layer)

        ' Store new list of points to save
        If lstDisplayPoints IsNot Nothing Then
            ' Display points and grid lines are taken out of the model before export and added
            ' back in the Finally block, on Layer_Points and Layer_Grid.
            For Each ent In lstDisplayPoints
                esModel.Entities.Remove(ent)
            Next
        End If

        ' Store new list of grid lines to save
        If lstGridLines IsNot Nothing Then
            For Each ent In lstGridLines
                esModel.Entities.Remove(ent)
            Next
        End If

        ' Counts are zeroed first so totals from an earlier save do not accumulate.
        For Each lCust In CustomLayers
            lCust.Entities = 0
        Next

        For Each ent In esModel.Entities
            For Each lCust In CustomLayers
                If lCust.LayerName = ent.LayerName Then
                    lCust.Entities += 1
                End If
            Next
        Next

        For Each cLayer In CustomLayers
            ' Simplified, a layer is removed when it has no entities, is Layer_ReferenceCircles,
            ' or is Layer_Points. For example, a reference-circle layer holding 5 entities is
            ' removed, while another custom layer holding 3 entities is kept.
            If Not (cLayer.Entities <> 0 AndAlso cLayer.LayerName <> Layer_ReferenceCircles) OrElse cLayer.LayerName = Layer_Points Then
                Dim removedLayer As devDept.Eyeshot.Layer = esModel.Layers(cLayer.LayerName)

                entLayers.Add(removedLayer)
                esModel.Layers.Remove(removedLayer)
            End If
        Next

        Dim displayOffset = OriginOffset
        Try
            esModel.Entities.Regen()
            ' Units default to metres, and millimetres are used only when IsMillimetres is set.
            esModel.CurrentBlock.Units = linearUnitsType.Meters
            If IsMillimetres Then esModel.CurrentBlock.Units = linearUnitsType.Millimeters

            ZoomFitViewArea()
            Testing.Test("arbEvolveViewportLayout_ZoomFit")
            esModel.Refresh()
            Dim awp As New WriteAutodeskParams(esModel) With {.Version = version}
            Dim sw = New Stopwatch
            sw.Start()
            ' The template is used only when it is named and exists on disk; otherwise the plain
            ' writer is used and no error is raised.
            If Not String.IsNullOrEmpty(template) AndAlso IO.File.Exists(template) Then
                Dim worker As New AppendAutodesk(awp, template, fileName)
                esModel.DoWork(worker)
                ' The worker's Log is read right after DoWork. Any non-empty text counts as a
                ' failure and is thrown, with trailing CR and LF characters trimmed.
                If Not worker.Log = "" Then
                    Throw New ApplicationException("An error occured while exporting the CAD file:" & vbCrLf & worker.Log.TrimEnd(ControlChars.CrLf.ToCharArray))
                End If
            Else
                Dim worker As New WriteAutodesk(awp, fileName)
                esModel.DoWork(worker)
                If Not worker.Log = "" Then
                    Throw New ApplicationException("An error occured while exporting the CAD file:" & vbCrLf & worker.Log.TrimEnd(ControlChars.CrLf.ToCharArray))
                End If
            End If
            sw.Stop()
        Finally
            ' Layer_Point always becomes visible again, while Layer_Points follows
            ' Settings.MapHighlightPoints.
            esModel.Entities.Regen()
            ShowRealColours = False
            DisplayCustomLayer(Layer_Point, True)
            DisplayCustomLayer(Layer_Points, Settings.MapHighlightPoints)
            ignoreMapInGreySetting = False
            If isMapInGrey Then DoApplyGrey()

            ' The layers go back before the points and grid lines, because the points are added to
            ' Layer_Points, which the removal loop above always takes out.
            For Each elay In entLayers
                esModel.Layers.Add(elay)
            Next

            ' Store new list of points to save
            If lstDisplayPoints IsNot Nothing Then
                For Each ent In lstDisplayPoints
                    esModel.Entities.Add(ent, Layer_Points)
                Next
            End If

            ' Store new list of grid lines to save
            If lstGridLines IsNot Nothing Then
                For Each ent In lstGridLines
                    esModel.Entities.Add(ent, Layer_Grid)
                Next
            End If

            ' Custom layers marked not visible are hidden again once the layers have been changed.
            For Each lr In CustomLayers
                If lr.Visibile = False Then
                    esModel.Layers(lr.LayerName).Visible = False
                End If
            Next
        End Try
        PlotTrees(True)
        Invalidate()
        esModel.Refresh()
    End Sub

    ''' <summary>
    ''' With clearing set or no map name, the view is not zoomed and isDrawingLoaded keeps the False
    ''' set by LoadDrawing, so the SaveAfterLoading call below runs.
    ''' </summary>
    Private Sub DrawingLoaded(clearing As Boolean, loadedArea As DrawingArea)
        If Not String.IsNullOrWhiteSpace(MapFileName) And Not clearing Then
            DebugPrint(0, "ZoomFit_before: " & esModel.Viewports(esModel.ActiveViewportIndex).Camera.ZoomFactor.ToString)
            SetArea()
            ZoomFitViewArea()
            DebugPrint(0, "ZoomFit_after: " & esModel.Viewports(esModel.ActiveViewportIndex).Camera.ZoomFactor.ToString)
            isDrawingLoaded = True
        End If
        isViewportLoaded = True
        Testing.Test("arbEvolveViewportLayout_DrawingLoaded")
        UpdateStatus("Loading trees")
        SetTrees("DrawingLoaded")
        PlotHereIAm()
        DoApplyGrey()
        Testing.Test("Complete")
        ' Without a plan no trees are plotted, so a waiting save runs now.
        If Not isDrawingLoaded Then SaveAfterLoading()

        Dim NeedToSetMillimetres = False
        ' Without an area there is nothing to measure, so no unit or size messages are shown.
        If loadedArea Is Nothing Then Return
        ' A unitless drawing read as metres that spans more than 10,000 units on either axis flags
        ' NeedToSetMillimetres. The flag only chooses the message text below; IsMillimetres is not
        ' changed here.
        If DrawingIsUnitless And Not IsMillimetres Then
            If loadedArea.maxX - loadedArea.minX > 10000 Then
                NeedToSetMillimetres = True
            ElseIf loadedArea.maxY - loadedArea.minY > 10000 Then
                NeedToSetMillimetres = True
            End If
        End If

        If EH.IsAccordPC Then TidyStems()

        Dim displayWarning As Boolean = False
        ' The text "10kms" and the word "wide" act as placeholders and are replaced with the real
        ' span and direction in the branches below.
        Dim warningMessage = "The drawing is spread over an area more than 10kms wide, items may be too small to see" & vbCrLf &
                                  "The minimum point is E" & loadedArea.minX & ", N" & loadedArea.minY & vbCrLf &
                                  "The maximum point Is E" & loadedArea.maxX & ", N" & loadedArea.maxY

        ' In millimetres the limit is 10,000,000, which is 10 km, and the span is divided by 1000
        ' twice. For example, 23,400,000 becomes 23.4, which the "#,##0" format shows as "23kms".
        If IsMillimetres Then
            If loadedArea.maxX - loadedArea.minX > 10000000 Then
                displayWarning = True
                EH.MsgBox(warningMessage.Replace("10kms", ((loadedArea.maxX - loadedArea.minX) / 1000 / 1000).ToString("#,##0") & "kms"), MessageBoxImage.Information)
            ElseIf loadedArea.maxY - loadedArea.minY > 10000000 Then
                displayWarning = True
                EH.MsgBox(warningMessage.Replace("wide", "high").Replace("10kms", ((loadedArea.maxY - loadedArea.minY) / 1000 / 1000).ToString("#,##0") & "kms"), MessageBoxImage.Information)
            End If
        Else
            ' In metres the limit is 10,000, and the span is divided by 1000 once. For example, a
            ' span of 15,600 becomes 15.6, which is shown as "16kms".
            If loadedArea.maxX - loadedArea.minX > 10000 Then
                displayWarning = True
                EH.MsgBox(warningMessage.Replace("10kms", ((loadedArea.maxX - loadedArea.minX) / 1000).ToString("#,##0") & "kms"), MessageBoxImage.Information)
            ElseIf loadedArea.maxY - loadedArea.minY > 10000 Then
                displayWarning = True
                EH.MsgBox(warningMessage.Replace("wide", "high").Replace("10kms", ((loadedArea.maxY - loadedArea.minY) / 1000).ToString("#,##0") & "kms"), MessageBoxImage.Information)
            End If
        End If

        ' These branches run in addition to the size branches above, so a large unitless drawing
        ' produces a second message about its assumed units.
        If DrawingIsUnitless And displayWarning Then
            If NeedToSetMillimetres Then
                EH.MsgBox("The loaded drawing does Not have any units specified. Millimetres have been assumed." & vbCrLf &
                          "With this setting the drawing Is still spread over an area more than 10kms wide, items may be too small To see",
                          MessageBoxImage.Information)
            Else
                EH.MsgBox(warningMessage,
                          MessageBoxImage.Information)
            End If
        ElseIf DrawingIsUnitless Then
            EH.MsgBox("The loaded drawing does Not have any units specified. Metres have been assumed.",
                          MessageBoxImage.Information)
        ElseIf displayWarning Then
            EH.MsgBox(warningMessage.Replace("wide", "high"), MessageBoxImage.Information)
        End If
    End Sub

    ''' <summary>
    ''' Removes all but one entity on the "Trees" layer that share the same BoxMax X and Y. Because
    ''' the loop runs backwards, the entity with the highest index is kept. For example, with
    ''' matches at indexes 2, 5 and 9, index 9 stays and 5 and 2 are removed. A match is decided by
    ''' the dictionary's key equality for XYPoint.
    ''' </summary>
    Public Sub TidyStems()
        Dim layName As String
        Dim total As Integer
        total = esModel.Entities.Count

        Testing.Test("Tidy stems: Before = " & total)
        Dim points As New Dictionary(Of XYPoint, Entity)
        ' The loop runs backwards so that removals do not shift entities not yet visited.
        For i = esModel.Entities.Count - 1 To 0 Step -1
            Dim ent = esModel.Entities(i)
            If ent.LayerName = "Trees" Then
                Dim stemPoint = New XYPoint(ent.BoxMax.X, ent.BoxMax.Y)
                If points.ContainsKey(stemPoint) Then
                    esModel.Entities.Remove(ent)
                Else
                    points.Add(stemPoint, ent)
                End If
            End If
        Next
        Testing.Test("Tidied stems: " & esModel.Entities.Count)
    End Sub

#End Region

#Region "Viewport"

    ''' <summary>
    ''' The camera is not moved while the user is panning, zooming or using a zoom window, or while
    ''' CapturePlot is set. The near and far planes are adjusted after the target moves.
    ''' </summary>
    Public Sub CentreHereIAm(x As Double, y As Double)
        If esModel.ActionMode = actionType.Pan Then Return
        If esModel.ActionMode = actionType.Zoom Then Return
        If esModel.ActionMode = actionType.ZoomWindow Then Return
        If CapturePlot Then Return
        esModel.Viewports(esModel.ActiveViewportIndex).Camera.Target() = New devDept.Geometry.Point3D(x + OriginOffset.X, y + OriginOffset.Y)
        esModel.AdjustNearAndFarPlanes()
    End Sub

#End Region

#Region "contxtMenu"

#End Region

#Region "Load file"

#End Region

#Region "Print"

#End Region

#Region "Areas"

    ''' <summary>
    ''' Returns the combined bounding box of the visible entities, leaving out Attribute entities
    ''' and, when maxArea is given, any entity not strictly inside it. A NaN field in the result
    ''' counts as not yet set, so the first entity accepted fills it, and infinite coordinates are
    ''' ignored.
    ''' </summary>
    Private Function GetArea(entities As IEnumerable(Of Entity), Optional maxArea As DrawingArea = Nothing) As DrawingArea
        Dim result As New DrawingArea
        Dim sumX As Double, sumY As Double
        Dim entCount As Integer
        Dim maxSize As Double
        For Each ent As Entity In entities
            If TypeOf ent Is devDept.Eyeshot.Entities.Attribute Then
            Else
                If Not ent.Visible Then Continue For
                If TypeOf ent Is BlockReference Then
                    Dim blockRef = DirectCast(ent, BlockReference)
                    If Not String.IsNullOrWhiteSpace(blockRef.BlockName) Then
                        Dim blockEx = TryCast(esModel.Blocks(blockRef.BlockName), BlockEx)
                        If Not String.IsNullOrWhiteSpace(blockEx.XRefPath) Then
                            Dim xrefPath = blockEx.XRefPath
                            ' A relative XRef path is resolved against the map file's folder. For
                            ' example, with the map at D:\plans\site.dwg, ".\ref\a.dwg" becomes
                            ' "D:\plans" & "\ref\a.dwg". The message is shown once for each block
                            ' reference whose XRef file is missing.
                            If xrefPath.StartsWith(".\") Then xrefPath = IO.Path.GetDirectoryName(MapFileName).TrimEnd("\"c) & xrefPath.Substring(1)
                            If Not IO.File.Exists(xrefPath) Then MsgBox("The drawing contains a XRef to '" & blockEx.XRefPath & "' which could not be found." & vbCrLf &
                                                                        "The drawing may be incomplete.", MsgBoxStyle.Exclamation)
                        End If
                    End If
                End If
                If ent.BoxMin IsNot Nothing AndAlso ent.BoxMax IsNot Nothing Then
                    ' OrElse binds more loosely than And, so this reads as "maxArea is Nothing, or
                    ' all four strict comparisons hold".
                    If maxArea Is Nothing OrElse maxArea.minX < ent.BoxMin.X And maxArea.minY < ent.BoxMin.Y And maxArea.maxX > ent.BoxMax.X And maxArea.maxY > ent.BoxMax.Y Then
                        If Not Double.IsInfinity(ent.BoxMin.X) AndAlso (Double.IsNaN(result.minX) OrElse ent.BoxMin.X < result.minX) Then result.minX = ent.BoxMin.X
                        If Not Double.IsInfinity(ent.BoxMin.Y) AndAlso (Double.IsNaN(result.minY) OrElse ent.BoxMin.Y < result.minY) Then result.minY = ent.BoxMin.Y
                        If Not Double.IsInfinity(ent.BoxMax.X) AndAlso (Double.IsNaN(result.maxX) OrElse ent.BoxMax.X > result.maxX) Then result.maxX = ent.BoxMax.X
                        If Not Double.IsInfinity(ent.BoxMax.Y) AndAlso (Double.IsNaN(result.maxY) OrElse ent.BoxMax.Y > result.maxY) Then result.maxY = ent.BoxMax.Y
                        sumX += (ent.BoxMin.X + ent.BoxMax.X) / 2
                        sumY += (ent.BoxMin.Y + ent.BoxMax.Y) / 2
                        entCount += 1
                    End If
                End If
            End If
        Next
        If entCount > 0 Then
            sumX /= entCount
            sumY /= entCount
        End If
        maxSize = 25000
        If IsMillimetres Then maxSize *= 1000
        If result.maxX - result.minX > maxSize Or result.maxY - result.minY > maxSize Then
        End If
        Return result
    End Function

    ''' <summary>
    ''' Groups entities into islands by proximity. A remaining entity joins the current island when
    ''' its BoxMax or BoxMin is closer than the margin to the matching corner of any member, and
    ''' passes repeat until one adds nothing. The first entity is taken without a check, so the
    ''' input must hold at least one.
    ''' </summary>
    Private Function GetIslands(entities As IEnumerable(Of Entity)) As IslandCollection
        Dim newIsland As New Island
        Dim remaining As New Island
        Dim margin As Integer
        Dim islands As IslandCollection
        Dim added As Integer
        For Each ent In entities
            remaining.Add(ent)
        Next
        margin = OFFSITE_MARGIN_METRES
        If IsMillimetres Then margin *= 1000
        islands = New IslandCollection
        added = 0
        Do
            Dim current = New Island
            islands.Add(current)
            current.Add(remaining(0))
            remaining.RemoveAt(0)
            Do
                added = 0
                ' Joining is transitive. For example, with a margin of 250, entities whose corners
                ' lie at 0, 200 and 400 all end up in one island, because the entity at 400 joins
                ' through the one at 200 on a later pass.
                For i = remaining.Count - 1 To 0 Step -1
                    Dim candidate = remaining(i)
                    For Each islandEnt In current
                        If islandEnt.BoxMax.DistanceTo(candidate.BoxMax) < margin OrElse islandEnt.BoxMin.DistanceTo(candidate.BoxMin) < margin Then
                            current.Add(candidate)
                            remaining.Remove(candidate)
                            added += 1
                            Exit For
                        End If
                    Next
                Next
            Loop While added > 0
        Loop While remaining.Count > 0

        For Each isl In islands
            isl.Area = GetArea(isl)
        Next

        ' A DistanceToNearest of 0 counts as not yet set, so when there is only one island it
        ' keeps the value 0.
        For Each isl In islands
            For Each other In islands
                If isl IsNot other Then
                    Dim distance As Double = isl.Centre.DistanceTo(other.Centre)
                    If distance < isl.DistanceToNearest Or isl.DistanceToNearest = 0 Then isl.DistanceToNearest = distance
                End If
            Next
        Next
        Return islands
    End Function

    Private Property CurrentIsland As Island
        Get
            Return _CurrentIsland
        End Get
        Set(value As Island)
            If _CurrentIsland IsNot Nothing Then
                'Nothing to do
            End If
            _CurrentIsland = value
            If _CurrentIsland IsNot Nothing Then
                'Nothing to do
            End If
        End Set
    End Property

    ''' <summary>
    ''' An area is ignored only when both spans are zero, so a flat line with zero height is still
    ''' accepted. The bounds are padded by the margin; in metres an X range of 1000 to 3000 gives
    ''' MinimumX 750 and MaximumX 3250.
    ''' </summary>
    Private Sub SetAreaBounds(newArea As DrawingArea)
        If newArea.maxX - newArea.minX = 0 AndAlso newArea.maxY - newArea.minY = 0 Then Return
        Drawing_Area = newArea
        Me.Area = New System.Windows.Size(newArea.maxX - newArea.minX, newArea.maxY - newArea.minY)

        Dim mrgn As Integer = OFFSITE_MARGIN_METRES
        If IsMillimetres Then mrgn *= 1000       '= 250,000

        MinimumX = newArea.minX - mrgn
        MinimumY = newArea.minY - mrgn
        MaximumX = newArea.maxX + mrgn
        MaximumY = newArea.maxY + mrgn

        DebugPrint(0, "Area bounds: " & newArea.minX.ToString & ", " & newArea.minY.ToString & ", " & newArea.maxX.ToString & ", " & newArea.maxY.ToString)
        If esModel.Entities IsNot Nothing Then
            DebugPrint(0, "Entities: " & esModel.Entities.Count.ToString)
        End If

        ' Set last, only after all the bounds above have been assigned.
        hasArea = True
    End Sub

#End Region

#Region "CustomLayers"

    ''' <summary>
    ''' The padding used by SetAreaBounds and the joining distance used by GetIslands, in metres.
    ''' Both multiply it by 1000 for millimetre drawings.
    ''' </summary>
    Private Const OFFSITE_MARGIN_METRES As Integer = 250

#End Region
End Class

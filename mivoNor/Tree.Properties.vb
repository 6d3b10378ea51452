' Supplies the partial Tree class's derived, display and persistence members, most of them
' computed from CurrentTreeSurvey (heights, trunks, crown spread, category, photos) and from the
' tree's Locations. Edits are saved in two stages: SaveTreeTrigger binds the tree to the current
' survey and schedules a delayed background call to SaveTree. SaveTree writes the tree to the XML
' data file and then triggers the survey's own worker that writes the survey file. Boolean flag
' setters raise change notifications only when the value really changes, and several also set a
' default comment on the current tree survey. Geometry members convert between millimetre and
' metre map scales by checking Survey.MapScaleFactor.
Imports System.ComponentModel
Imports arbAE
Imports System.Transactions
Imports System.Data.SqlClient
Imports arbAE.EH
Imports mivoNor.TreeSpecies
Imports System.Windows.Interactivity
Imports Telerik.Windows.Controls.GridView
Imports mivoNor.DBClasses
Imports System.Windows

Partial Public Class Tree
    Inherits DBC_Tree
    Implements IDataErrorInfo, IDisposable

#Region " New Entity Related Properties "

    ''' <summary>
    ''' Builds the map label from the category description, prefixed with a hyphen unless the
    ''' ExcludeHyphenPrefix setting is on, then appends the sub-category with no separator when
    ''' MapDisplaySubCategory is set. For example, category "A" and sub-category "1" give "-A1". Any
    ''' exception, such as a missing CurrentTreeSurvey, yields an empty string.
    ''' </summary>
    Public ReadOnly Property LabelCategory As String
        Get
            Try

                Dim sb As New System.Text.StringBuilder

                If CurrentTreeSurvey.Category IsNot Nothing Then
                    If arbDBStatic.Settings.ExcludeHyphenPrefix = False Then sb.Append("-")
                    sb.Append(CurrentTreeSurvey.Category.Description)
                End If

                If arbDBStatic.Settings.MapDisplaySubCategory Then If CurrentTreeSurvey.SubCategory IsNot Nothing Then sb.Append(CurrentTreeSurvey.SubCategory.Description)

                Return sb.ToString
            Catch ex As Exception
                Return ""
            End Try
        End Get
    End Property

#End Region

    ''--------------------------------------------
    ''---TreeEntity Collection -------------------
    ''--------------------------------------------

    Public ReadOnly Property Entities As EyeShotEntity.Collection
        Get
            Return _Entities
        End Get
    End Property

    ''' <summary>
    ''' Takes X from the first location that has its XY set and a LocationX value, and returns 0
    ''' when there is none. X and Y are searched separately, so they can come from different
    ''' locations.
    ''' </summary>
    Public ReadOnly Property X As Double
        Get
            For Each loc As TreeLocation In Locations
                If loc.IsXYSet AndAlso loc.LocationX.HasValue Then
                    Return loc.LocationX.Value
                End If
            Next
            Return 0
        End Get
    End Property

    Public ReadOnly Property Y As Double
        Get
            For Each loc As TreeLocation In Locations
                If loc.IsXYSet AndAlso loc.LocationY.HasValue Then
                    Return loc.LocationY.Value
                End If
            Next
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Passes the begin and undo calls on to every location, so a drag offset can be started and
    ''' rolled back for the whole tree at once.
    ''' </summary>
    Public Sub OffsetLocationBegin()
        For Each loc As TreeLocation In Locations
            loc.OffsetLocationBegin()
        Next
    End Sub

    Public Sub OffsetLocationUndo()
        For Each loc As TreeLocation In Locations
            loc.OffsetLocationUndo()
        Next
    End Sub

    ''' <summary>
    ''' Moves only the locations whose TreeNo equals treeNumber and does not replot; the
    ''' LocationPoint overload below moves one location and replots.
    ''' </summary>
    Public Sub OffsetTree(treeNumber As Double, offsetX As Double, offsetY As Double)
        For Each loc As TreeLocation In Locations
            If loc.TreeNo = treeNumber Then
                loc.OffsetLocation(offsetX, offsetY)
            End If
        Next
    End Sub

    Public Sub OffsetTree(location As LocationPoint, offsetX As Double, offsetY As Double)
        location.Location.OffsetLocation(offsetX, offsetY)
        CallRePlot(True)
    End Sub

    ''' <summary>
    ''' Returns early when the tree is already bound to a survey other than Survey.CurrentSurvey, so
    ''' a tree from another survey is never saved into the open one. Otherwise it binds to the
    ''' current survey.
    ''' </summary>
    Public Sub SaveTreeTrigger()

        If CurrentSurvey IsNot Nothing AndAlso CurrentSurvey IsNot Survey.CurrentSurvey Then
            Return
        End If

        CurrentSurvey = Survey.CurrentSurvey

        If CurrentSurvey Is Nothing Then Return
        DebugCurrentSurvey("SaveTreeTrigger _CurrentSurvey=" & CurrentSurvey.ToString)
        If CurrentSurvey.Trees Is Nothing Then Return 'Cant test why and no reports available.
        If EH.IsAccordPC Then
            If Me.Survey Is Nothing Then
                Stop
            End If
        End If
        If CurrentSurvey.SuspendSaving Then Return
        If Me.IsDeleted Then Return

        ' The tree is added to the survey's Trees before the save is scheduled, so the survey file
        ' written later includes it.
        If CurrentSurvey.Trees.Contains(Me) = False Then
            CurrentSurvey.TreesAdd(Me)
        End If

        ' The worker is created once per tree with a TimerDelay of 60000, and each call restarts
        ' its trigger. When the worker reports a non-null exception, it logs the error and asks
        ' the survey to check and save its file.
        If tbwSaveTree Is Nothing Then
            tbwSaveTree = New TimedBackgroundWorker("tbwSaveTreeTrigger", Sub() SaveTree(),
                                                   Sub(ex As Exception)
                                                       EH.Log(ex)
                                                       If ex IsNot Nothing Then
                                                           Me.Survey.SurveyFileCheckSave()
                                                       End If
                                                   End Sub) With {.TimerDelay = 60000}
        End If
        ' The worker name is refreshed on every call, so it follows any change to TreeNo.
        tbwSaveTree.Name = "tbwSaveTreeTrigger_" & TreeNo.ToString()

        tbwSaveTree.TriggerWork()
    End Sub

    Public Sub CancelSaveTreeTrigger()
        If tbwSaveTree IsNot Nothing Then
            tbwSaveTree.CancelTrigger()
        End If
    End Sub

    ''' <summary>
    ''' Cancels any pending delayed save, because a save has already been done, and binds the survey
    ''' if none is set yet.
    ''' </summary>
    Public Sub SaveActioned()
        If tbwSaveTree IsNot Nothing Then
            tbwSaveTree.CancelTrigger()
        End If
        If CurrentSurvey Is Nothing Then CurrentSurvey = Survey.CurrentSurvey
    End Sub

    ''' <summary>
    ''' Records SurveyFirstSaveAttempt only on the first save. It writes the tree, clears IsDirty,
    ''' and then sets ForceSave before triggering the survey-file worker, so that worker writes the
    ''' file even if nothing else changed.
    ''' </summary>
    Public Sub SaveTree()
        If CurrentSurvey Is Nothing Then
            DebugCurrentSurvey("SaveTree _CurrentSurvey is nothing")
            CurrentSurvey = Survey.CurrentSurvey
            DebugCurrentSurvey("SaveTree _CurrentSurvey=" & CurrentSurvey.ToString)
        End If
        If CurrentSurvey.SurveyFirstSaveAttempt IsNot Nothing Then
        Else
            CurrentSurvey.SurveyFirstSaveAttempt = Now()
        End If

        XmlDataFile.SaveTree(CurrentSurvey, Me, -1)
        IsDirty = False

        CurrentSurvey.ForceSave = True

        CurrentSurvey.tbwSaveTreeSurveyToFile.TriggerWork()


    End Sub

    ''' <summary>
    ''' Debug.Print output appears only in builds where DEBUG is defined.
    ''' </summary>
    Private Sub DebugCurrentSurvey(text As String)
        Debug.Print(text)
    End Sub

#Region "Etioliated"
    ''' <summary>
    ''' Returns False when there are no heights or no trunks, or when the first height is under 8.
    ''' Otherwise it uses the first height and the first trunk that are not flagged min, max or
    ''' average, and divides the height by the trunk diameter over 1000. For example, a height of 12
    ''' and a diameter of 200 give 12 / 0.2 = 60, which is over 50 and so True.
    ''' </summary>
    Public ReadOnly Property Etiolated() As Boolean
        Get

            Dim Height As TreeHeight = Nothing
            Dim Trunk As TreeTrunk = Nothing

            If CurrentTreeSurvey.Heights.Count = 0 Then
                Return False
            ElseIf CurrentTreeSurvey.Trunks.Count = 0 Then
                Return False
            ElseIf CurrentTreeSurvey.Heights(0).Height < 8 Then
                Return False
            End If

            'find first height that not max, min, or avg
            For Each tHeight In CurrentTreeSurvey.Heights

                If tHeight.IsMin Or tHeight.IsMax Or tHeight.IsAvg Then

                Else
                    Height = tHeight
                    Exit For
                End If

            Next

            'find first trunk that not max, min, or avg
            For Each tTrunk In CurrentTreeSurvey.Trunks

                If tTrunk.IsMin Or tTrunk.IsMax Or tTrunk.IsAvg Then

                Else
                    Trunk = tTrunk
                    Exit For
                End If

            Next

            If (Height Is Nothing Or Trunk Is Nothing) Then
                Return False
            Else
                Dim ratio = Height.Height / (Trunk.Diameter / 1000)
                Return ratio > 50
            End If

        End Get
    End Property
#End Region 'Etioliated

#Region " Etiolated Warning "
    ''' <summary>
    ''' Shows a modal exclamation box; the caller decides when, typically after checking Etiolated.
    ''' </summary>
    Public Sub EtiolatedWarning()

        MsgBox("Warning – trunk too slender – assess failure risk",
               MsgBoxStyle.Exclamation, "Etiolated")


    End Sub
#End Region ' Etiolated Warning 


#Region " UseCamera "
    Public Property UseCamera() As Boolean
        Get
            Return _UseCamera
        End Get
        Set(value As Boolean)
            _UseCamera = value
            OnPropertyChanged("UseCamera")
        End Set
    End Property
#End Region

    Public Sub AddPhoto(img As System.Windows.Media.Imaging.BitmapSource)

        ' The new photo is created for the current tree survey and added to its Photos.
        Dim tphoto As New TreePhoto(CurrentTreeSurvey)
        tphoto.Photo = img
        CurrentTreeSurvey.Photos.Add(tphoto)

        ' When the survey has no XML document yet, the survey file is saved first, so that the
        ' tree and photo writes that follow have a document to go into.
        If CurrentSurvey.xmlDoc Is Nothing Then XmlDataFile.SaveSurveyToFile(CurrentSurvey, False)
        XmlDataFile.SaveTree(CurrentSurvey, Me, -1)
        XmlDataFile.Save(tphoto)
        XmlDataFile.SaveSurveyToFile(CurrentSurvey, False)

    End Sub

    ''' <summary>
    ''' Only creates a photo tied to the current tree survey; it is neither added nor saved until it
    ''' is passed to AddPhoto(TreePhoto).
    ''' </summary>
    Public Function AddPhoto() As TreePhoto
        Dim tphoto As New TreePhoto(CurrentTreeSurvey)
        Return tphoto

    End Function

    ''' <summary>
    ''' Adds an already built photo and then saves in the same order as the bitmap overload: survey
    ''' document if needed, tree, photo, survey file.
    ''' </summary>
    Public Sub AddPhoto(photo As TreePhoto)

        CurrentTreeSurvey.Photos.Add(photo)
        If CurrentSurvey.xmlDoc Is Nothing Then XmlDataFile.SaveSurveyToFile(CurrentSurvey, False)
        XmlDataFile.SaveTree(CurrentSurvey, Me, -1)
        XmlDataFile.Save(photo)
        XmlDataFile.SaveSurveyToFile(CurrentSurvey, False)

    End Sub

#Region " Death of Tree "

    Public Event TreeDead As TreeDeadEventHandler
    Public Sub RaiseTreeDead()
        RaiseEvent TreeDead(Me, New EventArgs)
    End Sub

    Public Event HazardRatingChanged As HazardRatingChangedEventHandler
    Public Sub RaiseHazardRatingChanged()
        RaiseEvent HazardRatingChanged(Me, New EventArgs)
    End Sub


#End Region 'Death of Tree


#Region " ReInspectionDate Summary "
    Public ReadOnly Property ReInspectionDateSummary As String
        Get
            Return CurrentTreeSurvey.ReInspectionDateSummary
        End Get
    End Property

    ''' <summary>
    ''' The strings passed in are property names, so renaming ReInspectionDateSummary or
    ''' InspectionStatusKey means updating them here too.
    ''' </summary>
    Public ReadOnly Property ReInspectionData() As TreeInputRAGItem()
        Get
            Return New TreeInputRAGItem() {
                New TreeInputRAGItem(Me, "ReInspectionDateSummary", "InspectionStatusKey")
                }
        End Get
    End Property

#End Region 'ReInspectionDate Summary

#Region "Area"
    ''' <summary>
    ''' Reads and writes go through the _Area holder, which receives the property name string on
    ''' every set.
    ''' </summary>
    Public Property Area() As Area
        Get
            Return _Area.GetValue
        End Get
        Set(ByVal Value As Area)
            _Area.SetValue(Value, "Area")
        End Set
    End Property
#End Region 'Area

#Region " Risk Rating"

    Public Property RiskRating() As RiskRating
        Get
            Return _RiskRating.GetValue
        End Get
        Set(ByVal Value As RiskRating)
            _RiskRating.SetValue(Value, "RiskRating")
        End Set
    End Property
    ''' <summary>
    ''' Builds the lookup view from static data, passing in the current rating.
    ''' </summary>
    Public ReadOnly Property RiskRatings As ICollectionView
        Get
            Return aEStatic.ArbStaticData.RiskRatings(RiskRating)
        End Get
    End Property

    ''' <summary>
    ''' Falls back to the site's rating when the tree has none, and returns Nothing only when the
    ''' tree has no survey either.
    ''' </summary>
    Public ReadOnly Property RiskRatingNet() As RiskRating
        Get
            If RiskRating IsNot Nothing Then Return RiskRating
            If Survey Is Nothing Then Return Nothing
            Return Survey.Site.RiskRating
        End Get
    End Property


#End Region 'Risk Rating

#Region " TreeRiskZone "

    Public Property TreeRiskZone() As TreeRiskZone
        Get
            Return _TreeRiskZone.GetValue
        End Get
        Set(ByVal Value As TreeRiskZone)
            _TreeRiskZone.SetValue(Value, "TreeRiskZone")
        End Set
    End Property
    Public ReadOnly Property TreeRiskZones As ICollectionView
        Get
            Return aEStatic.ArbStaticData.TreeRiskZones(TreeRiskZone)
        End Get
    End Property

#End Region 'TreeRiskZone

#Region " Type "
    Public Property TreeType() As TreeType
        Get
            ' The getter writes TreeTypeID, defaulting an unset (Nothing, which is 0) ID to 1, so
            ' reading the property can change the stored ID.
            If TreeTypeID = Nothing Then TreeTypeID = 1
            Return _TreeType.GetValue
        End Get
        Set(ByVal Value As TreeType)
            _TreeType.SetValue(Value, "TreeType")
            ' Announces TreeSubTypes so bound lists filter again for the new type.
            OnPropertyChanged("TreeSubTypes")
        End Set
    End Property

    Public Property TreeSubType() As TreeSubType
        Get
            Return _TreeSubType.GetValue
        End Get
        Set(ByVal Value As TreeSubType)
            _TreeSubType.SetValue(Value, "TreeSubType")
        End Set
    End Property
    ''' <summary>
    ''' Keeps the static sub-types whose AppliesToTypes is Nothing or contains the current type key.
    ''' As a side effect, the getter clears a selected sub-type that is not in that list, and it
    ''' auto-selects the only entry when exactly one sub-type applies.
    ''' </summary>
    Public ReadOnly Property TreeSubTypes As TreeSubType.Collection
        Get
            If TreeType Is Nothing Then Return Nothing

            Dim c As New TreeSubType.Collection
            For Each tst In aEStatic.ArbStaticData.TreeSubTypes
                If tst.AppliesToTypes Is Nothing OrElse tst.AppliesToTypes.Contains(TreeType.Key) Then
                    c.Add(tst)
                End If
            Next

            If TreeSubType IsNot Nothing Then
                If Not c.Contains(TreeSubType) Then
                    TreeSubType = Nothing
                End If
            End If
            If c.Count = 1 Then
                TreeSubType = c(0)
            End If


            Return c
        End Get
    End Property
#End Region 'Type

#Region " TreeStatus "
    Public Property TreeStatus() As TreeStatus
        Get
            ' Like TreeType, the getter defaults an unset TreeStatusID to 1.
            If TreeStatusID = Nothing Then TreeStatusID = 1
            Return _TreeStatus.GetValue
        End Get
        Set(ByVal Value As TreeStatus)
            _TreeStatus.SetValue(Value, "TreeStatus")
        End Set
    End Property
    ''' <summary>
    ''' Status 1 with no planted or removed date gives "Current", and status 2 with neither date
    ''' gives "Historic". Any other case joins the status text with " planted" and " removed" dates
    ''' in d MMM yyyy form. With no status set, the result starts with a space.
    ''' </summary>
    Public ReadOnly Property TreeStatusSummary() As String
        Get
            If TreePlantedDate Is Nothing And TreeRemovedDate Is Nothing And TreeStatusID = 1 Then
                Return "Current"
            ElseIf TreePlantedDate Is Nothing And TreeRemovedDate Is Nothing And TreeStatusID = 2 Then
                Return "Historic"
            Else
                Dim sb As New System.Text.StringBuilder
                If TreeStatus IsNot Nothing Then
                    sb.Append(TreeStatus.ToString)
                End If
                If TreePlantedDate IsNot Nothing Then
                    sb.Append(" planted " & TreePlantedDate.Value.ToString("d MMM yyyy"))
                End If
                If TreeRemovedDate IsNot Nothing Then
                    sb.Append(" removed " & TreeRemovedDate.Value.ToString("d MMM yyyy"))
                End If
                Return sb.ToString
            End If
        End Get
    End Property

#End Region 'TreeStatus

#Region " IsToPlot "
    Public Property IsToPlot() As Boolean
        Get
            Return _toPlot
        End Get
        Set(ByVal Value As Boolean)
            ' The early return avoids raising notifications when the value is unchanged; both
            ' IsToPlot and its Yes/No summary are raised.
            If _toPlot = Value Then Return
            _toPlot = Value

            OnPropertyChanged("IsToPlot")
            OnPropertyChanged("IsToPlotSummary")
        End Set
    End Property

    Public ReadOnly Property IsToPlotSummary As String
        Get
            If Me.IsToPlot Then Return "Yes"
            Return "No"
        End Get
    End Property

#End Region

#Region " IsOffsite "
    Public Property IsOffsite() As Boolean
        Get
            Return _offSite
        End Get
        Set(value As Boolean)
            ' After notifying, it sets or clears the "Ofst" default comment on the current tree
            ' survey to match the flag, and skips that step when there is no current tree survey.
            If _offSite = value Then Return

            _offSite = value
            OnPropertyChanged("IsOffsite")
            OnPropertyChanged("IsOffsiteSummary")
            If CurrentTreeSurvey Is Nothing Then Return
            CurrentTreeSurvey.SetDefaultComment("Ofst", IsOffsite)
        End Set
    End Property

    Public ReadOnly Property IsOffsiteSummary() As String
        Get
            If IsOffsite = False Then
                Return "No"
            Else
                Return "Yes"
            End If
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Same pattern as IsOffsite: it only acts on a real change, then sets the "JR" default comment
    ''' from the new value.
    ''' </summary>
    Public Property JustifiableRemoval() As Boolean
        Get
            Return _JustifiableRemoval
        End Get
        Set(ByVal value As Boolean)
            If _JustifiableRemoval = value Then Return
            _JustifiableRemoval = value
            OnPropertyChanged("JustifiableRemoval")
            If CurrentTreeSurvey Is Nothing Then Return
            CurrentTreeSurvey.SetDefaultComment("JR", JustifiableRemoval)
        End Set
    End Property

#Region " KeyArbFeature"
    ''' <summary>
    ''' Sets the "KeyA" default comment when the flag changes and a current tree survey exists.
    ''' </summary>
    Public Property KeyArbFeature() As Boolean
        Get
            Return _KeyArbFeature
        End Get
        Set(ByVal value As Boolean)
            If _KeyArbFeature = value Then Return
            _KeyArbFeature = value
            OnPropertyChanged("KeyArbFeature")
            If CurrentTreeSurvey Is Nothing Then Return
            CurrentTreeSurvey.SetDefaultComment("KeyA", KeyArbFeature)


        End Set
    End Property
#End Region

#Region "IsRestrictedRooting RR"
    ''' <summary>
    ''' Sets the "RR" default comment when the flag changes and a current tree survey exists.
    ''' </summary>
    Public Property IsRestrictedRooting() As Boolean
        Get
            Return _IsRestrictedRooting
        End Get
        Set(ByVal value As Boolean)
            If _IsRestrictedRooting = value Then Return
            _IsRestrictedRooting = value
            OnPropertyChanged("IsRestrictedRooting")

            If CurrentTreeSurvey Is Nothing Then Return
            CurrentTreeSurvey.SetDefaultComment("RR", IsRestrictedRooting)
        End Set
    End Property
#End Region 'RR

#Region " PCDinRPA "
    ''' <summary>
    ''' Unlike the flags above, this one only notifies and sets no default comment.
    ''' </summary>
    Public Property PCDinRPA As Boolean
        Get
            Return _PCDinRPA
        End Get
        Set(value As Boolean)
            If _PCDinRPA = value Then Return
            _PCDinRPA = value
            OnPropertyChanged("PCDinRPA")
        End Set
    End Property
#End Region 'PCD

#Region "Un-Confirmed"
    ''' <summary>
    ''' Has no equality check, so a change notification is raised even when the same value is set
    ''' again.
    ''' </summary>
    Public Property UnConfirmed() As Boolean
        Get
            Return _unConfirmed
        End Get
        Set(ByVal value As Boolean)
            _unConfirmed = value
            OnPropertyChanged("UnConfirmed")
        End Set
    End Property
#End Region 'Un-Confirmed

#Region " RPA "
    Public ReadOnly Property RPASummary As String
        Get
            Return Me.CurrentTreeSurvey.Trunks.RPASummary
        End Get
    End Property

    ''' <summary>
    ''' Takes the radius for index 0 from the trunk collection's RPA.
    ''' </summary>
    Public ReadOnly Property RPARadius As Double
        Get
            Return CurrentTreeSurvey.Trunks.RPA(0)

        End Get
    End Property

    ''' <summary>
    ''' Starts from dark red (127,0,0). A category description of "A" gives green, "B" gives blue,
    ''' "C" gives grey (91,91,91) and "U" gives dark red again. Any other description keeps dark
    ''' red, and having no category gives grey.
    ''' </summary>
    Public ReadOnly Property RPAColour As Windows.Media.Color
        Get

            Dim colourDefault As Windows.Media.Color = Windows.Media.Color.FromRgb(CByte(127), CByte(0), CByte(0))

            If CurrentTreeSurvey.Category IsNot Nothing Then

                If CurrentTreeSurvey.Category.Description = "A" Then colourDefault = Windows.Media.Color.FromRgb(CByte(0), CByte(255), CByte(0))
                If CurrentTreeSurvey.Category.Description = "B" Then colourDefault = Windows.Media.Color.FromRgb(CByte(0), CByte(0), CByte(255))
                If CurrentTreeSurvey.Category.Description = "C" Then colourDefault = Windows.Media.Color.FromRgb(CByte(91), CByte(91), CByte(91))
                If CurrentTreeSurvey.Category.Description = "U" Then colourDefault = Windows.Media.Color.FromRgb(CByte(127), CByte(0), CByte(0))

            Else
                colourDefault = Windows.Media.Color.FromRgb(CByte(91), CByte(91), CByte(91)) 'gray
            End If


            Return colourDefault
        End Get
    End Property

#End Region

#Region "IsDead"
    Public ReadOnly Property IsDead() As Boolean
        Get
            Return CurrentTreeSurvey.IsDead
        End Get
    End Property
#End Region 'IsDead

#Region " Height "
    ''' <summary>
    ''' Returns 0 with no heights and the single value with one height. Otherwise it returns the
    ''' plain mean of all heights, including zeros; for example, 10 and 14 give 12.
    ''' </summary>
    Public ReadOnly Property Height As Double
        Get
            If CurrentTreeSurvey.Heights.Count = 0 Then Return 0
            If CurrentTreeSurvey.Heights.Count = 1 Then Return CurrentTreeSurvey.Heights(0).Height

            Dim total As Double
            Dim cnt As Integer

            For Each h In CurrentTreeSurvey.Heights
                total += h.Height
                cnt += 1
            Next

            If cnt = 0 Or total = 0 Then Return 0

            Return total / cnt
        End Get
    End Property

#End Region 'Height

#Region " TreeCategories "
    Public ReadOnly Property Category As String
        Get
            If CurrentTreeSurvey Is Nothing Then Return Nothing
            If CurrentTreeSurvey.Category Is Nothing Then Return Nothing
            Return CurrentTreeSurvey.Category.Description
        End Get
    End Property

    Public ReadOnly Property THREATSCategory As String
        Get
            If CurrentTreeSurvey Is Nothing Then Return Nothing
            Return CurrentTreeSurvey.THREATSCategory
        End Get
    End Property
    Public ReadOnly Property THREATSCode As String
        Get
            If CurrentTreeSurvey Is Nothing Then Return Nothing
            Return CurrentTreeSurvey.THREATSCode
        End Get
    End Property

#End Region 'TreeCategories

#Region " TrunkRadius "
    ''' <summary>
    ''' A map scale factor of exactly 1000 is treated as millimetre units; anything else is treated
    ''' as metres.
    ''' </summary>
    Private ReadOnly Property IsMillimetres As Boolean
        Get
            Return Survey.MapScaleFactor = 1000
        End Get
    End Property


    ''' <summary>
    ''' return the assciated trunk radius of the plotting object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TrunkRadius As Double
        Get
            ' Returning Nothing from a Double property yields 0.
            If CurrentTreeSurvey Is Nothing Then Return Nothing

            Return TrunkRadiusMM(CurrentTreeSurvey.TrunksAverageDiameter)

        End Get
    End Property

    ''' <summary>
    ''' return the assciated trunk radius of the plotting object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TrunkRadiusMM(trunkDiameter As Double) As Double
        ' Halves the diameter for millimetre maps, and otherwise converts it to metres first. For
        ' example, 600 gives 300 on a millimetre map and 0.3 otherwise.
        If IsMillimetres Then
            Return trunkDiameter / 2
        Else
            Return trunkDiameter / 1000 / 2
        End If
    End Function
#End Region 'TrunkRadius


#Region " GPS Location "

    ''' <summary>
    ''' A non-tree without a sub-type yields an empty list. Only locations with their XY set are
    ''' included, and missing coordinates default to 0.
    ''' </summary>
    Public ReadOnly Property LocationPoints As List(Of LocationPoint)
        Get

            Dim lp As New List(Of LocationPoint)
            If IsNonTree AndAlso TreeSubType Is Nothing Then Return lp

            For Each tl In Locations
                If tl.IsXYNotSet = False Then
                    lp.Add(New LocationPoint With {.Point = New System.Windows.Point(tl.LocationX.GetValueOrDefault, tl.LocationY.GetValueOrDefault), .Location = tl})
                End If
            Next
            ' For trees and closed-shape sub-types with more than one point, the first point is
            ' appended again so the polygon closes. A non-tree reaching this line has a sub-type,
            ' because of the early return above.
            If IsNonTree = False OrElse TreeSubType.IsClosedShape Then
                If lp.Count > 1 Then lp.Add(lp(0))
            End If
            Return lp
        End Get
    End Property

    ''' <summary>
    ''' A missing sub-type counts as closed here, while LocationPoints returns no points in that
    ''' case for non-trees.
    ''' </summary>
    Public ReadOnly Property IsLocationPointsClosed() As Boolean
        Get
            Return TreeSubType Is Nothing OrElse TreeSubType.IsClosedShape
        End Get
    End Property


#End Region 'GPS Location

#Region " Radial Crown Spread "

    Public ReadOnly Property Canopy As System.Windows.Media.PointCollection
        Get
            If CurrentTreeSurvey Is Nothing Then Return Nothing

            ' The group-polyline path applies only when the CADDrawGroupAsPolyline setting is on,
            ' the tree is a group, and TreeNo2 is 0.
            If Settings.CADDrawGroupAsPolyline AndAlso IsGroupOfTrees And TreeNo2 = 0 Then
                Dim pr As New Windows.Media.PointCollection

                ' The average of all location points (including the closing duplicate from
                ' LocationPoints) is used as the centre for the direction tests below.
                Dim sumX As Double
                Dim countX As Double
                Dim sumY As Double
                Dim countY As Double
                For Each location1 In LocationPoints
                    sumX += location1.Point.X
                    countX += 1
                    sumY += location1.Point.Y
                    countY += 1
                Next
                Dim offset As New Windows.Point(sumX / countX, sumY / countY)

                Dim points = CurrentTreeSurvey.RadialCrownSpread.Points
                Dim scale As Double = 1
                ' Crown spread points are scaled by 1000 on millimetre maps to match the location
                ' coordinates.
                If Me.IsMillimetres Then
                    scale = 1000
                End If

                ' At least 7 spread points are needed because indexes 0, 2, 4 and 6 are read. With
                ' fewer, an empty collection is returned.
                If points.Count >= 7 Then
                    For Each loc As LocationPoint In LocationPoints
                        Dim cLoc = loc.Point
                        ' Each location is shifted on X by index 2 or index 6 and on Y by index 0
                        ' or index 4, depending on which side of the centre it lies.
                        If cLoc.X < offset.X Then
                            'west locations
                            cLoc.X = cLoc.X + points(2).X * scale
                        Else
                            'east locations
                            cLoc.X = cLoc.X - points(6).X * scale
                        End If
                        If cLoc.Y > offset.Y Then
                            'north locations
                            cLoc.Y = cLoc.Y + points(0).Y * scale
                        Else
                            'south locations
                            cLoc.Y = cLoc.Y - points(4).Y * scale
                        End If
                        pr.Add(cLoc)
                    Next
                End If

                Return pr
            End If


            ' For a single tree, it uses the survey's radial crown spread points, or the default
            ' spread when there are none, and appends the first point to close the outline.
            Dim p = CurrentTreeSurvey.RadialCrownSpread.Points
            If p Is Nothing OrElse p.Count = 0 Then p = TreeSurvey.DefaultRadialCrownSpread.Points

            If p.Count > 0 Then p.Add(p(0))

            Return p
        End Get
    End Property
#End Region 'Radial Crown Spread


#Region " Tree Volume "
    ''' <summary>
    ''' Adds, for each trunk, the circular area of a radius equal to Diameter / 2 / 1000, times the
    ''' mean Height, times NoOfStems. For example, diameter 400 gives r = 0.2 and area about 0.1257,
    ''' so height 10 with one stem gives about 1.257. A zero total returns Nothing.
    ''' </summary>
    Public ReadOnly Property TreeVolume As Double?
        Get
            Dim total As Double
            For Each t In CurrentTreeSurvey.Trunks
                Dim r = t.Diameter / 2 / 1000
                Dim trunkArea = Math.PI * r ^ 2
                total += trunkArea * Height * t.NoOfStems
            Next
            If total = 0 Then Return Nothing
            Return total


        End Get
    End Property

    ''' <summary>
    ''' Averages only the non-negative directional spreads and multiplies the average by 2 * 0.7 to
    ''' get a radius. It then multiplies by the mean positive height minus any crown break height.
    ''' For example, spreads of 3 give a radius of 4.2, and height 10 with crown break 2 gives 8 *
    ''' 4.2 = 33.6.
    ''' </summary>
    Public ReadOnly Property TreeSize As Double?
        Get
            If CurrentTreeSurvey Is Nothing Then Return Nothing

            Dim spreadTotal As Double
            Dim spreadCount As Integer


            If CurrentTreeSurvey.RadialCrownSpreadN >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadN
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadNE >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadNE
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadE >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadE
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadSE >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadSE
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadS >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadS
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadSW >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadSW
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadW >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadW
                spreadCount += 1
            End If
            If CurrentTreeSurvey.RadialCrownSpreadNW >= 0 Then
                spreadTotal += CurrentTreeSurvey.RadialCrownSpreadNW
                spreadCount += 1
            End If

            ' Nothing is returned when no spread, no positive height, or no height above the crown
            ' break is available.
            If spreadCount = 0 Then Return Nothing

            Dim spread As Double = spreadTotal / spreadCount
            Dim radius As Double = spread * 2 * 0.7

            Dim heightTotal As Double
            Dim heightCount As Integer
            For Each treeHeight In CurrentTreeSurvey.Heights
                If treeHeight.Height > 0 Then
                    heightTotal += treeHeight.Height
                    heightCount += 1
                End If
            Next
            If heightCount = 0 Or heightTotal = 0 Then Return Nothing

            Dim aveHeight As Double = heightTotal / heightCount

            If CurrentTreeSurvey.CrownBreakHeight > 0 Then aveHeight = aveHeight - CurrentTreeSurvey.CrownBreakHeight
            If aveHeight <= 0 Then Return Nothing

            Return aveHeight * radius
        End Get
    End Property

    ''' <summary>
    ''' Formats the volume with thousands separators and one decimal, then appends "m" and Chr(179);
    ''' a missing volume gives an empty string.
    ''' </summary>
    Public ReadOnly Property TreeVolumeText As String
        Get
            Dim tv = TreeVolume
            If tv Is Nothing Then Return ""
            Return tv.Value.ToString("#,##0.0") & "m" & Chr(179)
        End Get
    End Property
#End Region 'Tree Volume

#Region " Restricted Rooting "

    ''' <summary>
    ''' The three restricted rooting entries are exposed read-only, so callers change their contents
    ''' and never replace the objects.
    ''' </summary>
    Public ReadOnly Property RestrictedRooting1() As RestrictedRooting
        Get
            Return _restrictedRooting1
        End Get
    End Property

    Public ReadOnly Property RestrictedRooting2() As RestrictedRooting
        Get
            Return _restrictedRooting2
        End Get
    End Property

    Public ReadOnly Property RestrictedRooting3() As RestrictedRooting
        Get
            Return _restrictedRooting3
        End Get
    End Property

#End Region 'Restricted Rooting


#Region " Probable Age "
    ''' <summary>
    ''' Groups and woodlands (TreeNo2 above 0, or a prefix starting with G or W) return 0. The base
    ''' value d is TotalDiameter times pi divided by 25.4; for example, 500 gives about 61.84.
    ''' </summary>
    Public ReadOnly Property ProbableAge As Integer
        Get

            If TreeNo2 > 0 Or TreeNoPrefix Like "G*" Or TreeNoPrefix Like "W*" Then Return 0
            Dim d = TotalDiameter * Math.PI / 25.4

            Dim cnt As Integer
            Dim total As Double
            ' Each species with an aging code adds d times its multiplier once, but adds its full
            ' Quantity to the divisor. Species without an aging code add only to the divisor.
            For Each sp In Species
                cnt += sp.Quantity
                Dim multiplier As Double
                If sp.Species.AgingCode IsNot Nothing Then
                    Select Case sp.Species.AgingCode.ID
                        Case 1
                            multiplier = 1.33
                        Case 2
                            multiplier = 1.0
                        Case 3
                            multiplier = 0.5
                        Case 4
                            ' For aging code 4, values of d above 850 use 561 plus the excess
                            ' instead of the multiplier; for example, d = 900 adds 611.
                            If d > 850 Then
                                total += 561 + (d - 850) * 1
                                Continue For
                            Else
                                multiplier = 0.66
                            End If
                        Case 5
                            multiplier = 1.0
                        Case Else
                            multiplier = 1
                    End Select
                    total += d * multiplier
                End If
            Next
            ' CInt rounds the average to the nearest integer, and the result is 0 when the
            ' quantities sum to 0.
            If cnt > 0 Then Return CInt(total / cnt)
            Return 0
        End Get
    End Property

#End Region 'Probable age

#Region " Total Diameter "
    ''' <summary>
    ''' Multiplying each diameter by pi and dividing by pi at the end gives the sum of trunk
    ''' diameters; for example, 300 and 400 give 700. With no trunks, or with a zero sum, the
    ''' RPAMinimumMM setting is used instead.
    ''' </summary>
    Public ReadOnly Property TotalDiameter() As Integer
        Get
            Dim total As Double
            For Each trunk As TreeTrunk In CurrentTreeSurvey.Trunks
                total += trunk.Diameter * Math.PI
            Next
            If total = 0 Then total = arbDBStatic.Settings.RPAMinimumMM
            Return CInt(total / Math.PI)
        End Get
    End Property

#End Region 'Total Diameter


#Region " Work History "


    ''' <summary>
    ''' WithEvents lets this class attach to the collection's events through Handles clauses.
    ''' </summary>
    Private WithEvents _TreeWorks As TreeWork.Collection

#End Region 'Work History

End Class

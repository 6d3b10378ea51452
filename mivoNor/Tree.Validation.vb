' Validates a tree record against its input definitions and keeps that result current as the tree,
' its current tree survey and its works change. ValidateTree walks each mandatory TreeInput's
' dotted DataProperty by reflection and collects messages into plain errors and suffix-marked
' warnings. It then merges them into ValidationErrors text and a second text that adds
' inspection-overdue lines. Tree_PropertyChanged marks the record dirty and schedules a delayed
' background ValidateTree(True) run, whose completion raises HasErrors and ValidationErrors.
' IsValidationDirty is the shared state: Processing during a run makes Tree_PropertyChanged ignore
' changes; success sets Complete and failure sets Pending.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Text
Imports mivoNor.DBClasses
Imports mivoNor.SurveyForms.OASurvey

Partial Public Class Tree
    Inherits DBC_Tree
    Implements IDataErrorInfo, IDisposable

#Region "Validation Process"

    ''' <summary>
    '''     Determines whether this instance is valid.
    ''' </summary>
    Private Sub ValidateTree(isAsynch As Boolean)
        ' With no inputs, nothing is checked and IsValidationDirty keeps its previous value.
        If TreeInputs Is Nothing Then Return

        ' Returning here, before Processing is set, leaves the previous validation status and
        ' texts in place.
        If CurrentSurvey IsNot Nothing AndAlso CurrentSurvey.SuspendValidation Then Return

        ' While Processing, Tree_PropertyChanged returns at once, so notifications raised during
        ' this run cannot mark the tree dirty or schedule another run.
        IsValidationDirty = ValidationStatus.Processing

        Dim sw As New Stopwatch
        sw.Start()

        ' The Finally below clears this flag whether the run succeeds or throws.
        isValidatingTree = True
        Try
            ' _ValidationList gets ordinary errors; _ValidationListReinsp gets messages ending in
            ' MANDATORY_WARNING_SUFFIX, which are merged into one line further down.
            Dim _ValidationList As New List(Of String)
            Dim _ValidationListReinsp As New List(Of String)
            Dim msg As String
            Dim objNewData As IDataErrorInfo
            Dim _filteredTreeInputListVisInsp As New List(Of TreeInput)
            Dim propInfo As PropertyInfo
            Dim strBld As StringBuilder

            ' If enumerating _TreeInputs throws, the inputs copied before the failure are still
            ' validated.
            Try
                For Each ti In _TreeInputs
                    _filteredTreeInputListVisInsp.Add(ti)
                Next
            Catch ex As Exception
                '1 tree has zero entries (Tree No 70)
                If EH.IsAccordPC Then Stop
            End Try


            'Tree Level Properties uses a different handling than others as they both live at the end of the control hierarchy
            For Each objThisTreeInput In _filteredTreeInputListVisInsp

                ' Only mandatory inputs are checked; the others reach a Select Case whose branches
                ' are all empty, so they add nothing.
                If objThisTreeInput.IsMandatory Then

                    Try

                        ' Each input starts its property walk from the tree itself.
                        objNewData = Me

                        'If a Children exist for this Tree then check against them
                        If GroupGUID <> Guid.Empty Then Continue For

                        ' The Continue For above skips to the next input, and GroupGUID does not
                        ' change in the loop, so a tree with a GroupGUID checks no mandatory
                        ' inputs. For "Age.CalendarDate" the parts are "Age" and "CalendarDate":
                        ' "Age" neither equals the whole path nor ends it, so the walk steps into
                        ' the Age object; "CalendarDate" matches the ".CalendarDate" ending and is
                        ' validated on that object.
                        Dim dataPropertyParts() As String = objThisTreeInput.DataProperty.Split("."c)
                        For Each BreakProperty In dataPropertyParts

                            'Mulch volumen is causing crashes
                            'Test and Stop is if property is something like 'Age.CalendarDate' - otherwise do neccesary gymnastics for nested properties
                            If objThisTreeInput.DataProperty = BreakProperty OrElse
                            objThisTreeInput.DataProperty.EndsWith("." & BreakProperty) Then
                                ' Resetting msg stops one input's message leaking into the next;
                                ' with no RequiredNames it stays empty and the object's own
                                ' indexer supplies the message.
                                msg = ""

                                ' The loop stops at the first required name that returns a message,
                                ' so that message is kept.
                                For Each requiredName In objThisTreeInput.RequiredNames
                                    ' If BreakProperty is not a property of objNewData,
                                    ' GetProperty returns Nothing and this call throws; the Catch
                                    ' below then skips the rest of this input. A Nothing value is
                                    ' checked as an empty string.
                                    Dim l_Value = objNewData.GetType.GetProperty(BreakProperty).GetValue(objNewData)
                                    Dim strValue = ""
                                    If l_Value IsNot Nothing Then strValue = l_Value.ToString

                                    'Changing requiredName to the visible label
                                    msg = IQItem.ValidateRequired(requiredName,
                                                    objThisTreeInput.Label.Replace(vbCrLf, " "),
                                                    strValue,
                                                    IsRemoved)
                                    If msg > "" Then Exit For

                                Next


                                'Not observing a DataProperty as recorded against access e.g. objNewData.Property(BreakProperty) - stick with objNewData(BreakProperty) for now.
                                If msg = "" Then msg = objNewData(BreakProperty)


                                ' A message from either source is filed by its suffix, and
                                ' Contains keeps identical messages from several inputs to a
                                ' single entry.
                                If msg > "" Then
                                    ' Non-tree records skip these per-input messages but still get
                                    ' the dead check and the TreeSurveys message below.
                                    If Not IsNonTree Then    'Do not do Inspection errors for non-tree records
                                        If msg.EndsWith(MANDATORY_WARNING_SUFFIX) Then
                                            If Not _ValidationListReinsp.Contains(msg) Then _ValidationListReinsp.Add(msg)
                                        Else
                                            If Not _ValidationList.Contains(msg) Then _ValidationList.Add(msg)
                                        End If
                                    End If
                                End If
                            Else

                                'Stepping through Properties
                                propInfo = objNewData.GetType.GetProperty(BreakProperty)
                                ' When the part is not found, objNewData stays on the same object
                                ' and the next part is looked up there.
                                If propInfo IsNot Nothing Then
                                    ' The cast throws if the value does not implement
                                    ' IDataErrorInfo, and the Catch ends this input.
                                    objNewData = DirectCast(propInfo.GetValue(objNewData), IDataErrorInfo)
                                End If
                            End If
                        Next


                    Catch ex As Exception
                        ' An exception abandons only the current input; the loop goes on with the
                        ' next one.
                        If EH.IsAccordPC Then Stop
                    End Try
                Else


                    Dim strProperty = objThisTreeInput.DataProperty
                    ' These listed properties have empty branches, so the Select has no effect on
                    ' the result.
                    Select Case strProperty

                        Case "GroupRPADistance"
                        Case "TreeDataValid"
                        Case "CurrentTreeSurvey.CAVATValue"
                        Case "TreeVolumeText" ' - Flagged ony on blur in xa051201
                        Case "Summary" 'Only Flagged on blur in xa051201
                        Case "TreeGUID" 'Optional
                        Case "TreeGUIDDisplay" 'Optional
                        Case "TreeSurveys"
                    End Select
                End If

            Next

#Region "Tree Validations"
            ' Added without a duplicate check and without the warning suffix, so it always shows
            ' as its own line.
            If Settings.CheckDeadInput AndAlso
                 CurrentTreeSurvey.IsDeadInconsistent Then
                    _ValidationList.Add(CurrentTreeSurvey.DeadNotDead)
            End If

            ' The tree's own IDataErrorInfo indexer supplies the TreeSurveys message, which goes
            ' to the warning list whatever its ending and without a duplicate check.
            Dim val As String = Item("TreeSurveys")
            If Not String.IsNullOrEmpty(val) Then
                _ValidationListReinsp.Add(val)
            End If

            ' Zero or one warnings are copied across unchanged, suffix included.
            If _ValidationListReinsp.Count <= 1 Then
                '2. Cope with 0 and 1 readings existing
                For Each copyMsg In _ValidationListReinsp
                    If Not _ValidationList.Contains(copyMsg) Then
                        _ValidationList.Add(copyMsg)
                    End If
                Next
            ElseIf _ValidationListReinsp.Count > 1 Then
                '3. Two or more readings - but you can only see the latest one
                Dim msg1 As New StringBuilder
                ' Example: warnings A, B and C (each with the suffix) become "3 fields incomplete;
                ' A, B & C"; with two, "2 fields incomplete; A & B". The suffix is removed from
                ' each part.
                msg1.Append(_ValidationListReinsp.Count.ToString & " fields incomplete; ")
                For Each copyMsg In _ValidationListReinsp
                    If copyMsg Is _ValidationListReinsp(0) Then
                        msg1.Append(copyMsg.Replace(MANDATORY_WARNING_SUFFIX, ""))
                    ElseIf copyMsg Is _ValidationListReinsp(_ValidationListReinsp.Count - 1) Then
                        msg1.Append(" & " & copyMsg.Replace(MANDATORY_WARNING_SUFFIX, ""))
                    Else
                        msg1.Append(", " & copyMsg.Replace(MANDATORY_WARNING_SUFFIX, ""))
                    End If
                Next
                _ValidationList.Add(msg1.ToString)
            End If

            ' Entries are joined with CRLF and no trailing separator; the last-entry test compares
            ' string references, not contents.
            strBld = New StringBuilder
            For Each value In _ValidationList
                strBld.Append(value)
                If value IsNot _ValidationList(_ValidationList.Count - 1) Then strBld.Append(vbCrLf)
            Next
            ' Taken before the inspection lines are appended, so ValidationErrors never contains
            ' the overdue text that the same builder goes on to collect.
            _ValidationErrors = strBld.ToString
#End Region
            ' Red gives the "significantly overdue" line, Amber and Yellow the same "overdue"
            ' line, and any other status adds nothing. The CRLF is added only when text already
            ' exists.
            Select Case WorksInspectionStatus
                Case RiskRating.Statuses.Red
                    If strBld.Length > 0 Then strBld.Append(vbCrLf)
                    strBld.Append("Inspection is significantly overdue")
                Case RiskRating.Statuses.Amber
                    If strBld.Length > 0 Then strBld.Append(vbCrLf)
                    strBld.Append("Inspection is overdue")
                Case RiskRating.Statuses.Yellow
                    If strBld.Length > 0 Then strBld.Append(vbCrLf)
                    strBld.Append("Inspection is overdue")
            End Select
            _ValidationErrorsIncInspection = strBld.ToString

            ' Complete is set only when every step above has finished. If anything throws, the
            ' Catch sets the status back to Pending so Tree_PropertyChanged handles later changes
            ' without a failing run being repeated on every read of ValidationErrors.
            IsValidationDirty = ValidationStatus.Complete
        Catch
            IsValidationDirty = ValidationStatus.Pending
        Finally
            isValidatingTree = False
        End Try

        ' The timing covers failed runs too, but not the early returns above, which happen before
        ' the stopwatch starts.
        sw.Stop()
        LogTime(TreeNo, "ReCheck" & vbTab & TreeNo.ToString & vbTab & sw.ElapsedMilliseconds)

        ' Background runs leave these notifications to the worker's completion callback; a direct
        ' call raises them here.
        If Not isAsynch Then ValidateTreeOnPropertyChanged()

    End Sub

    ''' <summary>
    ''' Both names return early in Tree_PropertyChanged, so raising them does not mark the tree
    ''' dirty or schedule another run.
    ''' </summary>
    Private Sub ValidateTreeOnPropertyChanged()
        OnPropertyChanged("HasErrors")
        OnPropertyChanged("ValidationErrors")
    End Sub

#End Region

#Region "Logging"

    ''' <summary>
    ''' LogTreeNo takes the first tree number logged while it is still 0. A failed write is retried
    ''' once after 200 ms, and a second failure drops the line.
    ''' </summary>
    Public Shared Sub LogTime(treeno As Double, Message As String)
        If LogTreeNo = 0 Then LogTreeNo = treeno

        If EnableLogging Then
            Try
                System.IO.File.AppendAllText(LogFile, Now.ToString("HH:mm:ss") & vbTab & treeno.ToString & vbTab & Message & vbCrLf)
            Catch ex As Exception
                System.Threading.Thread.Sleep(200)
                Try
                    System.IO.File.AppendAllText(LogFile, Now.ToString("HH:mm:ss") & vbTab & treeno.ToString & vbTab & Message & vbCrLf)
                Catch exx As Exception

                End Try
            End Try

        End If
    End Sub
    ''' <summary>
    ''' Each entry of LogTimes is appended as its own line to a fixed CSV file, and the list is then
    ''' cleared.
    ''' </summary>
    Public Shared Sub LogAllTimes()
        For Each m In LogTimes
            System.IO.File.AppendAllText("P:\WWW.csv", m & vbCrLf)
        Next
        LogTimes.Clear()
    End Sub
#End Region

#Region "Property change handling"

    ''' <summary>
    ''' Cases ending in Return change nothing else; every other name, including names not listed,
    ''' falls out of the Select and marks the tree dirty, schedules validation and triggers a save.
    ''' </summary>
    Private Sub Tree_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles Me.PropertyChanged
        If IsLoading Then Return
        If IsValidationDirty = ValidationStatus.Processing Then Return

        Select Case e.PropertyName

            Case "ID",
            "SurveyID",
            "TreeID",
            "TS"
                Return

            Case "TreeNo",
            "TreeType"
                ' The duplicate tree-number check is only flagged here; the change then goes on to
                ' the dirty marking below.
                DuplicateTreeNumbersNeedChecking = True
                TriggerReplot()

            Case "TreeSubType"
                TriggerReplot()
                Return

            Case "ShowTreeNo2",
                "TreeSubTypeID"
                Return

            Case "GroupRPADistance"
                TriggerReplot()

            Case "Survey"
                Return

            Case "ReSurveyDate"
                Return

            Case "ValidationErrors" 'happens but can't see what event is triggering it. only setting is _TreeInputs = New List(Of TreeInput)
                Return

            Case "HasErrors"
                Return

            Case "CurrentTreeSurvey"
                Return

            Case "NextSurveyDate",
                "PreviousSurveyDate"
                Return

            Case "ReInspectionData"
                Return

            Case "IsSelected"
                Return

            Case "IsNew",
                "IsEditMode",
                 "HasNext",
                "HasPrevious",
                "HasCurrentSurvey",
                "NextSurvey",
                "PreviousSurvey",
                "TreeGUID",
                "TreeGUIDDisplay",
                "TreeNos",
                "TreeNoInput",
                "TreeNosForDiameter",
                "TreeNoSummary"
                Return

            ' An empty branch just leaves the Select, so these names still mark the tree dirty and
            ' schedule validation.
            Case "IsGroupOfTrees",
                "ShowMultipleRecords"


            Case "TreeVolume"
                Return

            Case "CAVATValue"
                Return

            Case "ScrollToTop"
                Return

            Case "TreeSurveyGUID"
                Return

            ' Removal state and inspection status key are re-announced, then the change continues
            ' to the dirty marking.
            Case "IsDeleted",
                "TreeStatusID"
                TriggerReplot()
                OnPropertyChanged("IsRemoved")
                OnPropertyChanged("WorksInspectionStatusKey")
                OnPropertyChanged("HasErrors")
            Case "TreeWorks"
                TriggerReplot()
                Return
            ' VB cases do not fall through: a planted date change runs nothing here but still
            ' reaches the dirty marking after End Select.
            Case "TreePlantedDate"
            Case "TreeRemovedDate"
                ' Setting a removed date forces TreeStatusID to 2; clearing it leaves the status
                ' as it is.
                If TreeRemovedDate.HasValue Then
                    TreeStatusID = 2
                End If
                OnPropertyChanged("IsRemoved")
                TriggerReplot()
        End Select

        ' Dirty makes the next run recompute; a run already in progress was filtered out at the
        ' top.
        IsDirty = True
        IsValidationDirty = ValidationStatus.Dirty
        LogTime(TreeNo, "PC:" & e.PropertyName)

        ' The worker is created once and reused, with a 2000 ms TimerDelay. It runs
        ' ValidateTree(True) and then ValidateTreeOnPropertyChanged as its completion step.
        If tbwReCheckErrors Is Nothing Then tbwReCheckErrors = New TimedBackgroundWorker("tbwReCheckErrors",
                                                                                         Sub() ValidateTree(True),
                                                                                         AddressOf ValidateTreeOnPropertyChanged) With {.TimerDelay = 2000}

        tbwReCheckErrors.TriggerWork()

        SaveTreeTrigger()

    End Sub

    ''' <summary>
    ''' While cloning, nothing happens and IsClone is kept; any other change clears IsClone, even
    ''' during loading.
    ''' </summary>
    Private Sub _treeSurvey_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _treeSurvey.PropertyChanged
        If isCloning Then Return

        _treeSurvey.IsClone = False

        If IsLoading Then Return
        ' The survey's change is raised again under the same name on the tree, so it also passes
        ' through Tree_PropertyChanged, where ID, TreeID, SurveyID, TreeSurveyGUID and TS return
        ' early as well.
        OnPropertyChanged(e.PropertyName)

        Select Case e.PropertyName
            Case "ID",
                 "TreeID",
                 "SurveyID",
                 "TreeSurveyGUID",
                 "TS"
                Return
            Case "CategoryID"
                TriggerReplot()
            Case "ReInspectionDateSummary"
                TriggerReplot()
                OnPropertyChanged("ReInspectionDateNet")
                OnPropertyChanged("ReInspectionDateSummary")
                TreeSurveyStatusUpdated()
            Case "SubCategoryID"

                TriggerReplot()
            Case "RadialCrownSpread" : TriggerReplot()
            Case "HeightSummary" : TriggerReplot()
                ' Height and trunk changes re-announce the tree volume values that depend on them.
                OnPropertyChanged("TreeVolume")
                OnPropertyChanged("TreeVolumeText")
            Case "TrunkSummary" : TriggerReplot()
                OnPropertyChanged("RPASummary")
                OnPropertyChanged("TreeVolume")
                OnPropertyChanged("TreeVolumeText")
            Case "RiskTotalScore" : TriggerReplot()
        End Select

        ' Changes made while the survey sets defaults are still re-raised and replotted, but do
        ' not mark the tree dirty here.
        If _treeSurvey.SettingDefaultValue Then Return
        IsDirty = True

    End Sub

#End Region

#Region "Interfaces"

    ''' <summary>
    ''' Always empty; per-property messages come from the indexer, which ValidateTree reads through
    ''' objNewData(BreakProperty) and Item("TreeSurveys").
    ''' </summary>
    Public ReadOnly Property [Error]() As String Implements IDataErrorInfo.[Error]

        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' When edit mode ends, these pass-through values are re-announced (GroundCover twice). Every
    ''' name except CAVATValue goes on through Tree_PropertyChanged, marking the tree dirty unless
    ''' it is loading or validating.
    ''' </summary>
    Private Sub Tree_Edit(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        If e.PropertyName = "IsEditMode" AndAlso Not IsEditMode Then
            OnPropertyChanged("GroundCover")
            OnPropertyChanged("CategorySummary")
            OnPropertyChanged("HeightSummary")
            OnPropertyChanged("TrunkSummaryTreeList")
            OnPropertyChanged("CommentsSummary")
            OnPropertyChanged("RadialCrownSpreadSummary")
            OnPropertyChanged("GroundCover")
            OnPropertyChanged("CrownClearanceSummary")
            OnPropertyChanged("CrownBreakSummary")
            OnPropertyChanged("LiveCrownRatio")
            OnPropertyChanged("Age")
            OnPropertyChanged("AgeCategory")
            OnPropertyChanged("Structural")
            OnPropertyChanged("Physiology")
            OnPropertyChanged("SoilCondition")
            OnPropertyChanged("Quality")
            OnPropertyChanged("LandscapeValue")
            OnPropertyChanged("Potential")
            OnPropertyChanged("BatRoost")
            OnPropertyChanged("Conservation")
            OnPropertyChanged("Historical")
            OnPropertyChanged("Commemorative")
            OnPropertyChanged("SafeRemainingLifeExpectancy")
            OnPropertyChanged("RiskSize")
            OnPropertyChanged("RiskTarget")
            OnPropertyChanged("RiskFailure")
            OnPropertyChanged("ReInspectionDate")
            OnPropertyChanged("CAVATValue")
        End If
    End Sub

    ''' <summary>
    ''' Any change inside the works replots the tree without marking it dirty.
    ''' </summary>
    Private Sub _TreeWorks_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _TreeWorks.PropertyChanged
        TriggerReplot()
    End Sub
#End Region

#Region " Pass Through Tree Survey Properties"

    ''' <summary>
    ''' These getters read CurrentTreeSurvey on every call and cache nothing; bindings see new
    ''' values only when the handlers above raise the names.
    ''' </summary>
    Public ReadOnly Property GroundCover() As GroundCover
        Get
            Return CurrentTreeSurvey.GroundCover
        End Get
    End Property

    Public ReadOnly Property CategorySummary As String
        Get
            Return CurrentTreeSurvey.CategorySummary
        End Get
    End Property

    Public ReadOnly Property HeightSummary As String
        Get
            Return CurrentTreeSurvey.HeightSummary
        End Get
    End Property
    Public ReadOnly Property TrunkSummaryTreeList As String
        Get
            Return CurrentTreeSurvey.TrunkSummaryTreeList
        End Get
    End Property

    ''' <summary>
    ''' Reads the Summary of the survey's Comments object rather than a summary on the survey
    ''' itself.
    ''' </summary>
    Public ReadOnly Property CommentsSummary As String
        Get
            Return CurrentTreeSurvey.Comments.Summary
        End Get
    End Property

    Public ReadOnly Property RadialCrownSpreadSummary As String
        Get
            Return CurrentTreeSurvey.RadialCrownSpread.Summary
        End Get
    End Property

    Public ReadOnly Property CrownClearanceSummary As String
        Get
            Return CurrentTreeSurvey.CrownClearance.Summary
        End Get
    End Property

    Public ReadOnly Property CrownBreakSummary As String
        Get
            Return CurrentTreeSurvey.CrownBreakSummary
        End Get
    End Property

    Public ReadOnly Property LiveCrownRatio As Double
        Get
            Return CurrentTreeSurvey.LiveCrownRatio
        End Get
    End Property

    Public ReadOnly Property Age As Age
        Get
            Return CurrentTreeSurvey.Age
        End Get
    End Property

    Public ReadOnly Property AgeCategory() As AgeCategory
        Get
            Return CurrentTreeSurvey.AgeCategory
        End Get
    End Property

    Public ReadOnly Property Structural() As Structural
        Get
            Return CurrentTreeSurvey.Structural
        End Get
    End Property

    Public ReadOnly Property Physiology() As Physiology
        Get
            Return CurrentTreeSurvey.Physiology
        End Get
    End Property

    Public ReadOnly Property SoilCondition() As SoilCondition
        Get
            Return CurrentTreeSurvey.SoilCondition
        End Get
    End Property

    Public ReadOnly Property Quality() As Quality
        Get
            Return CurrentTreeSurvey.Quality
        End Get
    End Property

    Public ReadOnly Property LandscapeValue() As LandscapeValue
        Get
            Return CurrentTreeSurvey.LandscapeValue
        End Get
    End Property

    Public ReadOnly Property Potential() As Potential
        Get
            Return CurrentTreeSurvey.Potential
        End Get
    End Property
    ''' <summary>
    ''' The value type is BatRoostPotential, though the property is named BatRoost.
    ''' </summary>
    Public ReadOnly Property BatRoost() As BatRoostPotential
        Get
            Return CurrentTreeSurvey.BatRoost
        End Get
    End Property

    ''' <summary>
    ''' Conservation and Historical share the CulturalValue type but read separate survey members.
    ''' </summary>
    Public ReadOnly Property Conservation() As CulturalValue
        Get
            Return CurrentTreeSurvey.Conservation
        End Get
    End Property

    Public ReadOnly Property Historical() As CulturalValue
        Get
            Return CurrentTreeSurvey.Historical
        End Get
    End Property

#End Region


End Class

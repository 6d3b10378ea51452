' Validates one surveyed tree field by field through IDataErrorInfo and tracks whether its
' whole-tree validation is pending, running or dirty. Each column name maps to a required-value
' check that reads the current tree survey, and most of these checks apply only to trees that are
' not removed. Inspection and works due dates become red, amber, yellow or green statuses and
' one-letter keys. Target suggestions are gathered from the survey's target areas and from other
' trees. Replacing the shared tree-input list raises a shared event, and its handler marks
' validation dirty and schedules a delayed background re-validation.
Option Explicit On

Imports System.ComponentModel

Partial Public Class Tree
  Inherits DBClasses.DBC_Tree
  Implements IDataErrorInfo, IDisposable

#Region "Previously Implemented Validations and Rules"

  ''' <summary>
  ''' Shared by every Tree instance. While true, the next TreeNo or TreeNoSummary lookup on any tree
  ''' runs the survey-wide duplicate check once and then clears the flag, so one check serves all
  ''' trees.
  ''' </summary>
  Private Shared DuplicateTreeNumbersNeedChecking As Boolean

  ''' <summary>
  ''' Per-tree duplicate marker. When true, the TreeNo lookup returns the duplicate message before
  ''' the required check runs.
  ''' </summary>
  Private isDuplicateTreeNumber As Boolean

  Friend CurrentSurvey As Survey

  Private isValidatedProperty As Boolean

  ''' <summary>
  ''' Returns "" when the column is valid and a message otherwise. Cases guarded by IsTree And Not
  ''' IsRemoved fall through to the final Return "" for non-trees and removed trees.
  ''' </summary>
  Public ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
    Get
      ' A tree that belongs to a group reports no errors for any column.
      If GroupGUID <> Guid.Empty Then Return ""
#Disable Warning BC42016
      Select Case columnName
        Case "TreeNo", "TreeNoSummary"
          If CurrentTreeSurvey.Survey IsNot Nothing Then
            If DuplicateTreeNumbersNeedChecking And CurrentTreeSurvey.Survey IsNot Nothing Then
              ' The survey is still loading, so the flag is left set and the duplicate check runs
              ' on a later lookup.
              If CurrentTreeSurvey.Survey.IsLoadingTrees Then Return ""
              If CurrentTreeSurvey.Survey IsNot Nothing AndAlso CurrentTreeSurvey.Survey.Trees IsNot Nothing Then
                CurrentTreeSurvey.Survey.Trees.CheckDuplicates()
              End If
              DuplicateTreeNumbersNeedChecking = False
            End If
            If isDuplicateTreeNumber Then
              ' For example, prefix "T" and TreeNo 12 give "Tree number T12 has already been
              ' entered".
              Return "Tree number " & TreeNoPrefix & TreeNo & " has already been entered"
            End If
          End If
          ' A zero tree number is passed as an empty string so that ValidateRequired treats it as
          ' missing.
          If TreeNo = 0 Then
            Return ValidateRequired(Field.TreeNo, "Tree number", "", IsRemoved)
          Else
            Return ValidateRequired(Field.TreeNo, "Tree number", TreeNo.ToString, IsRemoved)
          End If

        Case "Heights", "HeightSummary"
          If TreeType IsNot Nothing AndAlso Not TreeType.IsTree Then Return ""
          Dim TH As TreeHeight
          ' While the heights collection is adding an item, CheckAddTreeNo's result is returned
          ' even when empty, so the required-height check is skipped.
          If CurrentTreeSurvey.Heights.addingItem Then
            TH = CurrentTreeSurvey.Heights.NewItem
            Return CheckAddTreeNo(Of TreeHeight, TreeHeight.Collection)(CurrentTreeSurvey.Heights, "height", False, False)
          Else
            Dim result As String = CheckAddTreeNo(Of TreeHeight, TreeHeight.Collection)(CurrentTreeSurvey.Heights, "height", False, False)
            ' The comparison is true for any non-empty string, so any message from CheckAddTreeNo
            ' wins over the required check.
            If result > "" Then Return result
          End If
          Return ValidateRequired(Field.Heights, "Height", CurrentTreeSurvey.Heights.Summary, IsRemoved)
        Case "Trunks", "TrunkSummary"
          If TreeType IsNot Nothing AndAlso Not TreeType.IsTree Then Return ""
          Dim result As String = CheckAddTreeNo(Of TreeTrunk, TreeTrunk.Collection)(CurrentTreeSurvey.Trunks, "trunk", False, False)
          If result > "" Then Return result
          Return ValidateRequired(Field.Trunks, "Trunks", CurrentTreeSurvey.Trunks.TrunkSummary, IsRemoved)

        Case "Age"
          ' And does not short-circuit, so both IsTree and IsRemoved are evaluated.
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Age, "Age", CType(CurrentTreeSurvey.Age, IQItem))
          End If
        Case "AgeCategory"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.AgeCategory, "Age category", CType(CurrentTreeSurvey.AgeCategory, IQItem))
          End If
        Case "BatRoostPotential"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.BatRoostPotential, "Bat roost potential", CType(CurrentTreeSurvey.BatRoost, IQItem))
          End If
        Case "IsOffsiteSummary", "IsOffsite"
          ' Unlike most fields, removed trees are still checked here, and IsRemoved is passed on
          ' to ValidateRequired.
          If IsTree Then
            Return ValidateRequired(Field.Offsite, "Off-site", IsOffsiteSummary, IsRemoved)
          End If
        Case "LandscapeValue"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.LandscapeValue, "Landscape value", CType(CurrentTreeSurvey.LandscapeValue, IQItem))
          End If
        Case "Locations"
          Return ValidateRequired(Field.Locations, "Locations", LocationsSummary, IsRemoved)
        Case "Ownership"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Ownership, "Ownership", CType(Ownership, IQItem))
          End If
        Case "Physiology"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Physiology, "Physiology", CType(CurrentTreeSurvey.Physiology, IQItem))
          End If
        Case "Potential"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Potential, "Potential", CType(CurrentTreeSurvey.Potential, IQItem))
          End If
        Case "Quality"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Quality, "Quality", CType(CurrentTreeSurvey.Quality, IQItem))
          End If
        Case "RiskRating"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.TreeRiskRating, "Risk", CType(RiskRating, IQItem))
          End If
        Case "FailurePotential"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.FailurePotential, "Risk potential", CType(CurrentTreeSurvey.RiskFailure, IQItem))
          End If
        Case "RiskSize"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.RiskSize, "Risk size", CType(CurrentTreeSurvey.RiskSize, IQItem))
          End If
        Case "RiskTarget"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.RiskTarget, "Risk target", CType(CurrentTreeSurvey.RiskTarget, IQItem))
          End If
        Case "TreeRiskZone"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.TreeRiskZone, "Risk zone", CType(TreeRiskZone, IQItem))
          End If
        Case "Structural"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Structural, "Structure", CType(CurrentTreeSurvey.Structural, IQItem))
          End If

        Case "TPOSummary"
          ' TPO is checked when the tree type is not set yet or is woodland or hedge, and only for
          ' trees that are not removed.
          If Not IsRemoved AndAlso (TreeType Is Nothing OrElse IsWoodlandOrHedge) Then
            Return ValidateRequired(Field.TPO, "TPO", TPOSummary, IsRemoved)
          End If
        Case "Category"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Category, "Category", CType(CurrentTreeSurvey.Category, IQItem))
          End If
        Case "WorksSummary"
          If IsTree And Not IsRemoved Then
            Return ValidateRequired(Field.Work, "Works", WorksSummary, IsRemoved)
          End If
        ' This column has no checks and returns "". Unknown columns only clear
        ' isValidatedProperty.
        Case "TreeSurveys"
        Case Else
          If isValidatedProperty Then
            isValidatedProperty = False
          End If
      End Select
#Enable Warning BC42016
      Return ""
    End Get
  End Property

#End Region

#Region "Implement Walk-Through Validation"

  Private _IsDeleted As Boolean

  ''' <summary>
  ''' A removal date or a TreeStatusID of 2 forces true whatever the backing field holds. Setting
  ''' False on such a tree changes the field, but the getter still reads True.
  ''' </summary>
  Public Property IsDeleted As Boolean
    Get
      If TreeRemovedDate.HasValue Then
        Return True
      ElseIf TreeStatusID = 2 Then
        Return True
      End If
      Return _IsDeleted
    End Get

    Set(value As Boolean)
      If _IsDeleted = value Then Exit Property
      _IsDeleted = value
      OnPropertyChanged("IsDeleted")
    End Set
  End Property

  Public Property IsLoading As Boolean

  ''' <summary>
  ''' Setting true clears IsSynchronised. Setting false leaves IsSynchronised unchanged.
  ''' </summary>
  Public Property IsDirty As Boolean
    Get
      Return _IsDirty
    End Get
    Set(value As Boolean)
      _IsDirty = value
      If IsDirty Then
        IsSynchronised = False
      End If
    End Set
  End Property
  Private _IsDirty As Boolean

  Public Property IsSynchronised As Boolean
    Get
      Return _IsSynchronised
    End Get
    Set(value As Boolean)
      _IsSynchronised = value
    End Set
  End Property

  ''' <summary>
  ''' Whole-tree validation state. The error properties and the re-check handler branch on it.
  ''' </summary>
  Private Property IsValidationDirty As ValidationStatus

  Public Sub ValidationReset()
    ' Pending makes ValidationErrors and ValidationErrorsIncInspection return "" and makes the
    ' re-check handler ignore input changes until the state moves on.
    IsValidationDirty = ValidationStatus.Pending
  End Sub

  ''' <summary>
  ''' Uses the IDataErrorInfo lookup. It raises PropertyChanged before throwing so that bound views
  ''' refresh their error display.
  ''' </summary>
  Friend Sub ValidateProperty(ByVal propertyName As String)
    Dim Message As String = Item(propertyName)
    If Not String.IsNullOrEmpty(Message) Then
      OnPropertyChanged(propertyName)
      Throw New ValidationException(Message)
    End If
  End Sub

  Public ReadOnly Property ValidationErrors As String
    Get
      ' Pending and Processing both read as no errors. Dirty runs ValidateTree(False) on the
      ' calling thread before the cached string is returned. Any other state returns the cached
      ' result.
      If IsValidationDirty = ValidationStatus.Pending Then
        Return ""
      ElseIf IsValidationDirty = ValidationStatus.Processing Then
        Return ""
      Else
        If IsValidationDirty = ValidationStatus.Dirty Then ValidateTree(False)
        Return _ValidationErrors
      End If
    End Get
  End Property
  Private _ValidationErrors As String

  Public ReadOnly Property ValidationErrorsIncInspection As String
    Get
      If IsValidationDirty = ValidationStatus.Pending Then
        Return ""
      ElseIf IsValidationDirty = ValidationStatus.Processing Then
        Return ""
      Else
        If IsValidationDirty = ValidationStatus.Dirty Then ValidateTree(False)
        Return _ValidationErrorsIncInspection
      End If
    End Get
  End Property
  Private _ValidationErrorsIncInspection As String

  ''' <summary>
  ''' This goes through ValidationErrors, so reading it can trigger a synchronous ValidateTree.
  ''' </summary>
  Public ReadOnly Property HasErrors As Boolean
    Get
      Return Not String.IsNullOrEmpty(ValidationErrors)
    End Get
  End Property

  Public ReadOnly Property InspectionStatus As RiskRating.Statuses
    Get
      Dim dueDate As Date? = InspectionDueDate
      ' With no due date the status is Blank, which every key property maps to "".
      If Not dueDate.HasValue Then Return RiskRating.Statuses.Blank
      Return RiskRating.RAGColour(dueDate)
    End Get
  End Property

  Public ReadOnly Property InspectionStatusKey As String
    Get
      Select Case InspectionStatus
        Case RiskRating.Statuses.Green : Return "G"
        Case RiskRating.Statuses.Amber : Return "A"
        Case RiskRating.Statuses.Yellow : Return "Y"
        Case RiskRating.Statuses.Red : Return "R"
        Case Else : Return ""
      End Select
    End Get
  End Property

  Public ReadOnly Property WorksStatus As RiskRating.Statuses
    Get
      Return TreeWorks.Status
    End Get
  End Property

  Public ReadOnly Property WorksStatusKey As String
    Get
      Select Case WorksStatus
        Case RiskRating.Statuses.Green : Return "G"
        Case RiskRating.Statuses.Amber : Return "A"
        Case RiskRating.Statuses.Yellow : Return "Y"
        Case RiskRating.Statuses.Red : Return "R"
        Case Else : Return ""
      End Select
    End Get
  End Property

  Public ReadOnly Property WorksInspectionStatus As RiskRating.Statuses
    Get
      Dim WorkStatus1 As RiskRating.Statuses = InspectionStatus
      Dim WorkStatus2 As RiskRating.Statuses = WorksStatus
      ' Returns whichever status has the larger enum value, so the more severe of inspection and
      ' works status is shown, given the enum's ordering.
      If WorkStatus1 > WorkStatus2 Then
        Return WorkStatus1
      Else
        Return WorkStatus2
      End If
    End Get
  End Property

  Public ReadOnly Property InspectionDueDate As Date?
    Get
#Disable Warning BC42016
      ' Removed trees have no inspection due. An explicit re-inspection date from the last survey
      ' takes precedence over the one calculated from the net risk rating and the last survey
      ' date.
      If IsRemoved Then Return Nothing
      Dim inspectionDue As Date? = LastSurvey.ReInspectionDate
      If inspectionDue.HasValue Then Return inspectionDue

      If RiskRatingNet IsNot Nothing Then
        Return RiskRatingNet.NextInspection(LastSurveyDate, LastSurvey.ReInspectionDate)
      Else
        Return Nothing
      End If
#Enable Warning BC42016
    End Get
  End Property

  Public ReadOnly Property WorksDueDate As Date?
    Get
      Return TreeWorks.NetWorkRequiredByDate
    End Get
  End Property

  Public ReadOnly Property WorksInspectionStatusKey As String
    Get
      ' Same letter mapping as the other key properties, applied to the combined status.
      Select Case WorksInspectionStatus
        Case RiskRating.Statuses.Red : Return "R"
        Case RiskRating.Statuses.Amber : Return "A"
        Case RiskRating.Statuses.Yellow : Return "Y"
        Case RiskRating.Statuses.Green : Return "G"
        Case Else : Return ""
      End Select
    End Get
  End Property

  Public ReadOnly Property IsInspectionDue As Boolean
    Get
      Select Case InspectionStatus
        ' Any status other than Green or Blank counts as due.
        Case RiskRating.Statuses.Green, RiskRating.Statuses.Blank : Return False
        Case Else : Return True
      End Select
    End Get
  End Property

  Public ReadOnly Property TargetInputs As String()
    Get
      ' A Static local in an instance member is kept per instance, so the same delegate is reused
      ' on every call. Removing it before adding it keeps a single subscription however often the
      ' getter runs.
      Static targetAreasChangedHandler As System.Collections.Specialized.NotifyCollectionChangedEventHandler = AddressOf RaiseTargetInputsSet
      If Survey Is Nothing Then Return Nothing

      RemoveHandler Survey.TargetAreas.CollectionChanged, targetAreasChangedHandler
      AddHandler Survey.TargetAreas.CollectionChanged, targetAreasChangedHandler

      ' Keyed by lower-case text so that suggestions are case-insensitive, and the first casing
      ' seen is kept. For example, "Road" followed by "road" gives the single entry "Road".
      Dim options As New Dictionary(Of String, String)

      For Each Comment As TreeComment In Survey.TargetAreas
        If Comment.Comment > "" Then
          If Not options.ContainsKey(Comment.Comment.ToLower) Then
            options.Add(Comment.Comment.ToLower, Comment.Comment)
          End If
        End If
      Next

      Dim SurveyTrees As Tree.Collection = Survey.Trees
      ' Falls back to the current survey's trees when this survey's collection is not set.
      If SurveyTrees Is Nothing Then SurveyTrees = Survey.CurrentSurvey.Trees
      If SurveyTrees Is Nothing Then
        Return options.Values.ToArray
      End If
      For Each Tree As Tree In SurveyTrees
        If Tree.Target > "" Then
          If Not options.ContainsKey(Tree.Target.ToLower) Then
            options.Add(Tree.Target.ToLower, Tree.Target)
          End If
        End If
      Next
      Return options.Values.ToArray
    End Get
  End Property

  ''' <summary>
  ''' Any change to the target areas tells bindings to re-read TargetInputs.
  ''' </summary>
  Private Sub RaiseTargetInputsSet(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
    OnPropertyChanged("TargetInputs")
  End Sub

#Region "TreeInputsSet Event/Handler"

  ''' <summary>
  ''' Shared event, so a set on any instance raises it once for the whole class.
  ''' </summary>
  Private Shared Event TreeInputsSet As TreeInputsSetEventHandler

#End Region

#Region "TreeInputs"

  ''' <summary>
  ''' The backing field is Shared, so setting the list on one tree replaces it for every tree.
  ''' Assigning the same reference exits without raising TreeInputsSet.
  ''' </summary>
  Public Property TreeInputs As List(Of TreeInput)
    Private Get
      Return _TreeInputs
    End Get
    Set(value As List(Of TreeInput))
      If _TreeInputs Is value Then Exit Property
      _TreeInputs = value
      RaiseEvent TreeInputsSet(Me, Nothing)
    End Set
  End Property
  Private Shared _TreeInputs As List(Of TreeInput)

#End Region

  Private Sub TreeInputsSetHandler(sender As Object, e As EventArgs)
    ' Changes are ignored while loading, before validation has started, and while validation is
    ' running.
    If IsLoading Then Exit Sub
    If IsValidationDirty = ValidationStatus.Pending Then Exit Sub
    If IsValidationDirty = ValidationStatus.Processing Then Exit Sub
    IsValidationDirty = ValidationStatus.Dirty
    ' The worker is created once per tree. It runs ValidateTree(True) and then
    ' ValidateTreeOnPropertyChanged, with a TimerDelay of 2000.
    If tbwReCheckErrors Is Nothing Then
      tbwReCheckErrors = New TimedBackgroundWorker("tbwReCheckErrors", Sub()
                                                                         ValidateTree(True)
                                                                       End Sub, Sub() ValidateTreeOnPropertyChanged()) With {.TimerDelay = 2000}
    End If
    ' Each trigger goes through the worker's timer, so the re-validation runs only after that
    ' delay.
    tbwReCheckErrors.TriggerWork()
  End Sub

  Private tbwReCheckErrors As TimedBackgroundWorker

#End Region

End Class

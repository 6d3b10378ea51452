' Models one piece of tree work recorded against a tree survey, plus a nested collection that
' totals and summarises those items. The lookup fields (work, option, sub-options, priority,
' purpose, status and contractor) are held as reference values over static lists. Setting Work
' rebuilds the option lookup, and setting WorkOption rebuilds both sub-option lookups, so values
' must be assigned in that order. Text and risk properties such as Details, Summary,
' NetWorkRequiredByDate, Status and RAG are recomputed on every read from those values, the
' comments and the dates. The shared constructor, the comment-change handler and the collection's
' change handler raise the extra notifications that bound views need.
Option Explicit On
Option Strict On

Imports mivoNor.DBClasses
Imports System.Math
Imports System.Data.Odbc
Imports System.Text
Imports System.Collections.ObjectModel
Imports System.Device.Location
Imports System.ComponentModel
Imports System.Collections.Specialized
Imports System.Net.Mail
Imports System.Media
Public Class TreeWork
	Inherits DBC_TreeWork

	' Shared sub new() needed to allow multiline intellisense to work.
	Shared Sub New()
		' Each call names a stored property followed by property names of this class that are
		' derived from it, so a change to the first can be reported for the others. For example,
		' Status reads WorkCompletedDate and RAG reads Status, which is why WorkCompletedDate
		' lists both.
		AddLink(New StackFrame, "WorkPurpose", "Summary", "Details")
		AddLink(New StackFrame, "WorkRecommendedStart", "Summary", "Details")
		AddLink(New StackFrame, "WorkRepeatOption", "Summary", "Details")
		AddLink(New StackFrame, "WorkStatus", "Summary", "Details")
		AddLink(New StackFrame, "WorkPriority", "Summary", "Details", "Status", "RAG")
		AddLink(New StackFrame, "Work", "Summary", "Details", "IsOutstanding")
		AddLink(New StackFrame, "WorkOption", "Summary", "Details")
		AddLink(New StackFrame, "SubOption1", "Summary", "Details")
		AddLink(New StackFrame, "SubOption2", "Summary", "Details")
		AddLink(New StackFrame, "WorkDistance", "Summary", "Details")
		AddLink(New StackFrame, "Comments", "Summary", "Details", "IsOutstanding")
		AddLink(New StackFrame, "WorkCompletedDate", "Summary", "Details", "IsOutstanding", "Status", "RAG")
		AddLink(New StackFrame, "WorkRequiredByDate", "Summary", "Details", "Status", "RAG")
		AddLink(New StackFrame, "WorksComments", "Summary", "Details")

		' Basic Status depends on Completion
		AddLink(New StackFrame, "Status", "RAG")
	End Sub

	''' <summary>
	'''   Constructor without a parent survey.
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		' Passing Nothing leaves TreeSurvey unset, so Survey stays Nothing unless assigned, and
		' IsHistoric and IsNonTree then return False.
		MyBase.New(Nothing)
	End Sub

	Public Property TimeStamp As String
	''' <summary>
	''' Stores the survey guid for unjournaled surveys.
	''' </summary>
	''' <remarks></remarks>
	Public Property SurveyGUID As Guid
		Get
			Return _SurveyGUID
		End Get
		Set(ByVal value As Guid)
			If EH.IsAccordPC AndAlso _SurveyGUID <> Nothing Then Stop ' This shouldn't happen!
			_SurveyGUID = value
		End Set
	End Property
	Private _SurveyGUID As Guid
	Private _Survey As Survey
	Public Property Survey As Survey
		Get
			' Lazily takes the survey from TreeSurvey on first read; once a survey is cached, a
			' later change of TreeSurvey does not replace it.
			If _Survey Is Nothing And TreeSurvey IsNot Nothing Then
				_Survey = TreeSurvey.Survey
			End If
			Return _Survey
		End Get
		Set(ByVal value As Survey)
			_Survey = value
		End Set
	End Property
	Public ReadOnly Property IsHistoric As Boolean
		Get
			' True only when a survey is known and it is a different object from
			' Tree.CurrentTreeSurvey; the comparison is by reference, not by value.
			If Survey Is Nothing Then Return False
			If Survey IsNot Tree.CurrentTreeSurvey Then Return True Else Return False
		End Get
	End Property
	Public Property IsSynchronised As Boolean = False

#Region "Comments"
	''' <summary>
	'''   Collection containing the Inspection Data Comment data.
	''' </summary>
	''' <remarks></remarks>
	Private WithEvents _Comments As New TreeComment.Collection(TreeSurvey, Comment.CommentAreas.Works)
	''' <summary>
	''' Each comment added to the collection gets a handler that re-raises Summary when the comment
	''' changes, except for the edit-state, identity and Summary properties, which would otherwise
	''' cause redundant or recursive refreshes. Any add or remove also re-raises Summary and
	''' HasWork, because both read Comments.Count.
	''' </summary>
	Private Sub Comments_Changed(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _Comments.CollectionChanged
		If e.OldItems IsNot Nothing Then
			If EH.IsAccordPC Then Stop
		End If
		'---------------------------------------------------------------------------------------------------
		'If NewItem is saved then send notifications
		'---------------------------------------------------------------------------------------------------
		If e.NewItems IsNot Nothing Then
			For Each c As TreeComment In e.NewItems
				AddHandler c.PropertyChanged, Sub(sender1 As Object, e1 As PropertyChangedEventArgs)
												  Select Case e1.PropertyName
													  Case "IsEditMode", "IsNotEditMode", "IsNewItem", "Summary", "ID", "TreeCommentGUID"
													  Case Else
														  OnPropertyChanged("Summary")
												  End Select
											  End Sub
			Next
		End If
		'---------------------------------------------------------------------------------------------------
		OnPropertyChanged("Summary")
		OnPropertyChanged("HasWork")
	End Sub
	''' <summary>
	'''   Inspection Data Comments Collection
	''' </summary>
	''' <value>
	'''   Returns the value of the Inspection Data Comments Collection.
	''' </value>
	''' <returns>
	'''   Returns the value of the Inspection Data Comments Collection.
	''' </returns>
	''' <remarks></remarks>
	Public ReadOnly Property Comments As TreeComment.Collection
		Get
			Return _Comments
		End Get
	End Property
#End Region

	''' <summary>
	''' Each lookup pairs this item with a static list and the name of its ID column. The getter and
	''' setter pass the property name so the change can be reported under that name. In Visual
	''' Basic, field initialisers run after the base constructor, so Me is already set up by then.
	''' </summary>
	Private _workPurpose As New IQItem.ReferenceValue(Of WorkPurpose)(Me, ArbStaticData.WorkPurposes, "WorkPurposeID")
	Public Property WorkPurpose As WorkPurpose
		Get
			Return _workPurpose("WorkPurpose")
		End Get
		Set(ByVal Value As WorkPurpose)
			_workPurpose.SetValue(Value, "WorkPurpose")
		End Set
	End Property
	Public ReadOnly Property WorkPurposes As ICollectionView
		Get
			' Passes the current selection to the static list, so the view it returns is built
			' around this item's value.
			Return ArbStaticData.WorkPurposes(WorkPurpose)
		End Get
	End Property

	Private _WorkRecommendedStart As New IQItem.ReferenceValue(Of WorkRecommendedStart)(Me, ArbStaticData.WorkRecommendedStarts, "WorkRecommendedStartID")
	Public Property WorkRecommendedStart As WorkRecommendedStart
		Get
			Return _WorkRecommendedStart("WorkRecommendedStart")
		End Get
		Set(ByVal Value As WorkRecommendedStart)
			_WorkRecommendedStart.SetValue(Value, "WorkRecommendedStart")
		End Set
	End Property
	Public ReadOnly Property WorkRecommendedStarts As ICollectionView
		Get
			Return ArbStaticData.WorkRecommendedStarts(WorkRecommendedStart)
		End Get
	End Property

	Private _WorkRepeatOption As New IQItem.ReferenceValue(Of WorkRepeatOption)(Me, ArbStaticData.WorkRepeatOptions, "WorkRepeatOptionID")
	Public Property WorkRepeatOption As WorkRepeatOption
		Get
			Return _WorkRepeatOption("WorkRepeatOption")
		End Get
		Set(ByVal Value As WorkRepeatOption)
			_WorkRepeatOption.SetValue(Value, "WorkRepeatOption")
		End Set
	End Property
	Public ReadOnly Property WorkRepeatOptions As ICollectionView
		Get
			Return ArbStaticData.WorkRepeatOptions(WorkRepeatOption)
		End Get
	End Property

	Private _WorkStatus As New IQItem.ReferenceValue(Of WorkStatus)(Me, ArbStaticData.WorkStatuses, "WorkStatusID")
	Public Property WorkStatus As WorkStatus
		Get
			Return _WorkStatus("WorkStatus")
		End Get
		Set(ByVal Value As WorkStatus)
			_WorkStatus.SetValue(Value, "WorkStatus")
		End Set
	End Property
	Public ReadOnly Property WorkStatuses As ICollectionView
		Get
			Return ArbStaticData.WorkStatuses(WorkStatus)
		End Get
	End Property

	Private _WorkPriority As New IQItem.ReferenceValue(Of WorkPriority)(Me, ArbStaticData.WorkPriorities, "WorkPriorityID", True)
	Public Property WorkPriority As WorkPriority
		Get
			Return _WorkPriority("WorkPriority")
		End Get
		Set(ByVal Value As WorkPriority)
			_WorkPriority.SetValue(Value, "WorkPriority")
		End Set
	End Property
	Public ReadOnly Property WorkPriorities As ICollectionView
		Get
			Return ArbStaticData.WorkPriorities(WorkPriority)
		End Get
	End Property

	Private _work As New IQItem.ReferenceValue(Of Work)(Me, ArbStaticData.Works, "WorkID")
	Public Property Work As Work
		Get
			Return _work("Work")
		End Get
		Set(ByVal Value As Work)
			' When SetValue returns False, Work is announced here instead, so listeners are still
			' told of the assignment.
			If Not _work.SetValue(Value, "Work") Then
				OnPropertyChanged("Work")
			End If
			If Value Is Nothing Then
				_workOption = Nothing
			Else
				' The option lookup is rebuilt over the newly set work's own Options list, keyed
				' on WorkOptionID; with no work, WorkOption and both sub-options read as Nothing.
				_workOption = New IQItem.ReferenceValue(Of WorkOption)(Me, Work.Options, "WorkOptionID")
			End If
			' The sub-option lookups belonged to the old work's option; WorkOption rebuilds them.
			_subOption1 = Nothing
			_subOption2 = Nothing
			' The options, distance, dropdown and comment flags all read Work, so each is raised
			' again after the work changes.
			OnPropertyChanged("WorkOption")

			OnPropertyChanged("HasOptions")
			OnPropertyChanged("HasDistanceHeight")
			OnPropertyChanged("HasWork")

			OnPropertyChanged("ShowComments")
			OnPropertyChanged("ShowDropdowns")
			OnPropertyChanged("Comments")
		End Set
	End Property

	Private _workOption As IQItem.ReferenceValue(Of WorkOption)
	Public Property WorkOption As WorkOption
		Get
			If _workOption Is Nothing Then
				Return Nothing
			Else
				Return _workOption("WorkOption")
			End If
		End Get
		Set(ByVal Value As WorkOption)
			' With no option lookup, which is the case until a non-null Work has been set,
			' assignments are silently ignored.
			If _workOption Is Nothing Then Exit Property ' Shouldn't happen - if we have a work there should be an option (or at least not be null)
			Call _workOption.SetValue(Value, "WorkOption")
			If Value IsNot Nothing Then
				' Sub-option lookups are rebuilt for a non-null option, and dropped when the option
				' is cleared.
				_subOption1 = New IQItem.ReferenceValue(Of WorkSubOption)(Me, WorkOption.SubOptions1, "WorkSubOption1ID")
				' Both sub-option lists come from the option just stored, read back through the
				' WorkOption getter.
				_subOption2 = New IQItem.ReferenceValue(Of WorkSubOption)(Me, WorkOption.SubOptions2, "WorkSubOption2ID")
			Else
				_subOption1 = Nothing
				_subOption2 = Nothing
			End If
			OnPropertyChanged("SubOption1")
			OnPropertyChanged("SubOption2")
			OnPropertyChanged("HasSubOptions1")
			OnPropertyChanged("HasSubOptions2")
			OnPropertyChanged("HasDistanceHeight")
		End Set
	End Property
	Public ReadOnly Property ShowComments As Boolean
		Get
			' Comments are shown only in free-text mode; in dropdown mode the option lists replace
			' them even when comments exist.
			Return Comments.AllComments.Count > 0 AndAlso Not UseDropdowns
		End Get
	End Property
	Public ReadOnly Property ShowDropdowns As Boolean
		Get
			' Dropdowns need three things: a work or comments, the dropdown setting switched on,
			' and at least one option for the chosen work.
			Return HasWork AndAlso UseDropdowns AndAlso HasOptions
		End Get
	End Property
	Public ReadOnly Property UseDropdowns As Boolean
		Get
			Return arbDBStatic.Settings.UseMultiDropDownsForWorks
		End Get
	End Property
	Public ReadOnly Property HasOptions As Boolean
		Get
			' HasWork can be true from comments alone, but AndAlso stops Work.Options from being
			' read while Work is Nothing.
			Return HasWork AndAlso Work.Options.Count > 0
		End Get
	End Property

	Private _subOption1 As IQItem.ReferenceValue(Of WorkSubOption)
	Public Property SubOption1 As WorkSubOption
		Get
			If _subOption1 Is Nothing Then
				Return Nothing
			Else
				Return _subOption1("SubOption1")
			End If
		End Get
		Set(ByVal Value As WorkSubOption)
			' As with WorkOption, a value is dropped when no option has been chosen, because the
			' lookup is Nothing.
			If _subOption1 Is Nothing Then Exit Property ' Shouldn't happen - if we have a work there should be an option (or at least not be null)
			Call _subOption1.SetValue(Value, "SubOption1")
		End Set
	End Property
	Public ReadOnly Property HasSubOptions1 As Boolean
		Get
			Return WorkOption IsNot Nothing AndAlso WorkOption.SubOptions1.Count > 0
		End Get
	End Property
	Private _subOption2 As IQItem.ReferenceValue(Of WorkSubOption)
	Public Property SubOption2 As WorkSubOption
		Get
			If _subOption2 Is Nothing Then
				Return Nothing
			Else
				Return _subOption2("SubOption2")
			End If
		End Get
		Set(ByVal Value As WorkSubOption)
			If _subOption2 Is Nothing Then Exit Property ' Shouldn't happen - if we have a work there should be an option (or at least not be null)
			Call _subOption2.SetValue(Value, "SubOption2")
		End Set
	End Property
	Public ReadOnly Property HasSubOptions2 As Boolean
		Get
			Return WorkOption IsNot Nothing AndAlso WorkOption.SubOptions2.Count > 0
		End Get
	End Property

	Public ReadOnly Property HasDistanceHeight As Boolean
		Get
			' The text is lowercased first, so any casing of the marker counts. By contrast, the
			' text builders below replace only the exact "[Input]" spelling.
			If Work IsNot Nothing AndAlso Work.WorkInput.ToLower.Contains("[input]") Then Return True
			If WorkOption IsNot Nothing AndAlso WorkOption.WorkOptionInput.ToLower.Contains("[input]") Then Return True
			Return False
		End Get
	End Property

	Private _Contractor As New IQItem.ReferenceValue(Of Organisation)(Me, ArbStaticData.Organisations, "ContractorID")
	Public Property Contractor As Organisation
		Get
			Return _Contractor("Contractor")
		End Get
		Set(ByVal Value As Organisation)
			_Contractor.SetValue(Value, "Contractor")
		End Set
	End Property
	Public ReadOnly Property Organisations As ICollectionView
		Get
			Return ArbStaticData.Organisations(Contractor)
		End Get
	End Property
	Public ReadOnly Property Contractors As ICollectionView
		Get
			Return ArbStaticData.Organisations(Contractor)
		End Get
	End Property

#Region "WorkRequiredBy DateAdditions"
	Private WithEvents _WorkRequiredBy1MCommand As New RelayCommand(Sub()
																																		' AddMonths keeps the day of the month where it can
																																		' and clamps it at the month end, so from 31 January
																																		' one month gives the last day of February.
																																		WorkRequiredByDate = Today.AddMonths(1)
																																	End Sub)
	Private WithEvents _WorkRequiredBy2MCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddMonths(2)
																																	End Sub)
	Private WithEvents _WorkRequiredBy3MCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddMonths(3)
																																	End Sub)
	Private WithEvents _WorkRequiredBy6MCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddMonths(6)
																																	End Sub)
	Private WithEvents _WorkRequiredBy1YCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddYears(1)
																																	End Sub)
	Private WithEvents _WorkRequiredBy18MCommand As New RelayCommand(Sub()
																																			WorkRequiredByDate = Today.AddMonths(18)
																																		End Sub)
	Private WithEvents _WorkRequiredBy2YCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddYears(2)
																																	End Sub)
	Private WithEvents _WorkRequiredBy3YCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddYears(3)
																																	End Sub)
	Private WithEvents _WorkRequiredBy5YCommand As New RelayCommand(Sub()
																																		WorkRequiredByDate = Today.AddYears(5)
																																	End Sub)
	Public ReadOnly Property WorkRequiredBy1MCommand As RelayCommand
		Get
			Return _WorkRequiredBy1MCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy2MCommand As RelayCommand
		Get
			Return _WorkRequiredBy2MCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy3MCommand As RelayCommand
		Get
			Return _WorkRequiredBy3MCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy6MCommand As RelayCommand
		Get
			Return _WorkRequiredBy6MCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy1YCommand As RelayCommand
		Get
			Return _WorkRequiredBy1YCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy18MCommand As RelayCommand
		Get
			Return _WorkRequiredBy18MCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy2YCommand As RelayCommand
		Get
			Return _WorkRequiredBy2YCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy3YCommand As RelayCommand
		Get
			Return _WorkRequiredBy3YCommand
		End Get
	End Property
	Public ReadOnly Property WorkRequiredBy5YCommand As RelayCommand
		Get
			Return _WorkRequiredBy5YCommand
		End Get
	End Property
#End Region

	''' <summary>
	''' Today carries no time of day, so the completion date is stored at midnight.
	''' </summary>
	Private WithEvents _CompletedNowCommand As New RelayCommand(Sub() WorkCompletedDate = Today)
	Public ReadOnly Property CompletedNowCommand As RelayCommand
		Get
			Return _CompletedNowCommand
		End Get
	End Property


	Public ReadOnly Property IsEmpty As Boolean
		Get
			' True exactly when HasWork is false: there is no work and there are no comments.
			Return Work Is Nothing AndAlso Comments.Count = 0
		End Get
	End Property
	Public Property IsNew As Boolean = False

	Public ReadOnly Property NetWorkRequiredByDate As Date?
		Get
			' Due date calculated based on access database logic.
			' This may be revisited
			Dim WRBD As Date? = WorkRequiredByDate
			' Each early return falls back to the stored required-by date when the survey date or
			' a usable priority period is missing.
			If Survey Is Nothing Then Return WRBD
			If Not Survey.SurveyDate.HasValue Then Return WRBD
			If WorkPriority Is Nothing Then Return WRBD
			If String.IsNullOrEmpty(WorkPriority.WorkPriorityTimeUnit) Then Return WRBD
			If WorkPriority.WorkPriorityTimeQuantity = 0 Then Return WRBD

			Dim pd As Date?
			' Example: survey date 10 March, unit "W", quantity 2 gives 24 March. Any unit other
			' than D, W, M or Y leaves pd empty, so only the stored date can be returned.
			Select Case WorkPriority.WorkPriorityTimeUnit
				Case "D"
					pd = Survey.SurveyDate.Value.AddDays(WorkPriority.WorkPriorityTimeQuantity)
				Case "W"
					pd = Survey.SurveyDate.Value.AddDays(WorkPriority.WorkPriorityTimeQuantity * 7)
				Case "M"
					pd = Survey.SurveyDate.Value.AddMonths(WorkPriority.WorkPriorityTimeQuantity)
				Case "Y"
					pd = Survey.SurveyDate.Value.AddYears(WorkPriority.WorkPriorityTimeQuantity)
			End Select

			' With neither date present the result is Nothing.
			If Not WRBD.HasValue Then Return pd
			If Not pd.HasValue Then Return WRBD
			' Return min of the two
			Return If(pd > WRBD, WRBD, pd)
		End Get
	End Property

	Public ReadOnly Property HasWork As Boolean
		Get
			Return Work IsNot Nothing Or Comments.Count > 0
		End Get
	End Property
	Public ReadOnly Property IsOutstanding As Boolean
		Get
			Return HasWork AndAlso Not WorkCompletedDate.HasValue
		End Get
	End Property
	Public ReadOnly Property Status As RiskRating.Statuses
		Get
			' If we have a completed date then this work isn't outstanding
			If WorkCompletedDate.HasValue Then Return RiskRating.Statuses.Blank
			' Amber is the default for work that is not completed when no priority or due date can
			' be worked out.
			If WorkPriority Is Nothing Then Return RiskRating.Statuses.Amber
			' Not completed work uses the same logic to calculate age as for recommendations
			Dim PriorityDate = NetWorkRequiredByDate
			If Not PriorityDate.HasValue Then Return RiskRating.Statuses.Amber
			' Otherwise RiskRating.RAGColour grades the earlier of the priority deadline and the
			' stored required-by date.
			Return RiskRating.RAGColour(PriorityDate)
		End Get
	End Property
	Public ReadOnly Property RAG As String
		Get
			' Blank and any other status with no letter give an empty string.
			Select Case Status
				Case RiskRating.Statuses.Green
					Return "G"
				Case RiskRating.Statuses.Amber
					Return "A"
				Case RiskRating.Statuses.Yellow
					Return "Y"
				Case RiskRating.Statuses.Red
					Return "R"
			End Select
			Return ""
		End Get
	End Property
	Public ReadOnly Property WorksOnly As String
		Get
			Dim b As New StringBuilder
			' The work text has the distance substituted in, then the comment summary, completion
			' date and free comments follow, each with a leading space.
			If Work IsNot Nothing Then b.Append(Work.XLOutput.Trim.Replace("[Input]", WorkDistance.ToString))
			If Comments.Count > 0 Then b.Append(" " + Comments.Summary)
			If WorkCompletedDate.HasValue AndAlso WorkCompletedDate.Value > Date.MinValue Then
				b.Append(" completed " + WorkCompletedDate.Value.ToString("dd/MM/yyyy"))
			End If
			If Not String.IsNullOrWhiteSpace(WorksComments) Then b.Append(" " + WorksComments)

			' One Replace pass turns each pair of spaces into one, so three spaces become two;
			' Trim removes the leading space left when the work is Nothing.
			Return b.ToString.Replace("  ", " ").Trim
		End Get
	End Property

	Public ReadOnly Property Details As String
		Get
			Dim b As New StringBuilder
			If Work IsNot Nothing Then b.Append(Work.XLOutput.Trim.Replace("[Input]", WorkDistance.ToString))
			If Comments.Count > 0 Then b.Append(" " + Comments.Summary)
			' Completion takes precedence; the required-by date appears only while no completion
			' date is set.
			If WorkCompletedDate.HasValue AndAlso WorkCompletedDate.Value > Date.MinValue Then
				b.Append(" completed " + WorkCompletedDate.Value.ToString("dd/MM/yyyy"))
			ElseIf WorkRequiredByDate.HasValue AndAlso WorkRequiredByDate.Value > Date.MinValue Then
				b.Append(" required by " + WorkRequiredByDate.Value.ToString("dd/MM/yyyy"))
			End If
			If Not String.IsNullOrWhiteSpace(WorksComments) Then b.Append(" " + WorksComments)

			Return b.ToString.Replace("  ", " ").Trim
		End Get
	End Property

	Public ReadOnly Property ToComment As String
		Get
			Dim b As New StringBuilder
			If Work IsNot Nothing Then b.Append(Work.XLOutput.Trim.Replace("[Input]", WorkDistance.ToString))
			' In Visual Basic string comparison, Nothing is treated as empty, so "> """ skips null
			' as well as empty outputs without throwing.
			If WorkOption IsNot Nothing AndAlso WorkOption.XLOutput > "" Then b.Append(" " + WorkOption.XLOutput.Trim.Replace("[Input]", WorkDistance.ToString))
			If SubOption1 IsNot Nothing AndAlso SubOption1.XLOutput > "" Then b.Append(" " + SubOption1.XLOutput.Trim.Replace("[Input]", WorkDistance.ToString))
			If SubOption2 IsNot Nothing AndAlso SubOption2.XLOutput > "" Then b.Append(" " + SubOption2.XLOutput.Trim.Replace("[Input]", WorkDistance.ToString))
			If WorksComments > "" Then b.Append(" " + WorksComments)

			Return b.ToString.Replace("  ", " ").Trim
		End Get
	End Property

	Public Overrides ReadOnly Property Summary As String
		Get
			'---------------------------------------------------------------------------------------------------
			Dim b As New StringBuilder

			' IsOutstanding is false both for completed work and for items with neither work nor
			' comments, so an empty item also gets the "Completed: " prefix.
			If Not IsOutstanding Then
				b.Append("Completed: ")
				If Not String.IsNullOrEmpty(CompletionComments) Then
					b.Append(CompletionComments + " ")
				End If
			End If

			' The tree number is shown only for a group of trees, and only when it is above zero.
			If Tree IsNot Nothing AndAlso TreeNo > 0 AndAlso Tree.IsGroupOfTrees Then
				b.Append("#" + TreeNo.ToString)
			End If

			If WorkPurpose IsNot Nothing AndAlso WorkPurpose.ToString > "" Then b.Append(" " + WorkPurpose.ToString + ":")

			b.Append(" " + Details)

			' Only priorities with an ID above 1 are appended.
			If WorkPriority IsNot Nothing AndAlso WorkPriority.ID > 1 Then b.Append(" " + WorkPriority.ToString)

			' Trailing periods from the parts are removed and exactly one is added back. For
			' example, "Fell tree. High.." becomes "Fell tree. High.".
			Return b.ToString.Trim.TrimEnd("."c) + "."
		End Get
	End Property
	Public Overrides Function ToString() As String
		Return Summary
	End Function

	Public ReadOnly Property IsNonTree As Boolean
		Get
			' Defaults to False while the survey or its tree is not yet known.
			If TreeSurvey Is Nothing Then Return False
			If TreeSurvey.Tree Is Nothing Then Return False
			Return TreeSurvey.Tree.IsNonTree
		End Get
	End Property

	''' <summary>
	'''   Standard "parent" reference constructor.
	''' </summary>
	''' <param name="treeSurvey"></param>
	''' <remarks></remarks>
	Public Sub New(treeSurvey As TreeSurvey)
		MyBase.New(treeSurvey)
	End Sub

	Public Class Collection
		Inherits DBC_TreeWork.Collection

		Shared Sub New()
			'---------------------------------------------------------------------------------------------------
			' Add Item Name
			TreeItemCollection(Of TreeWork).AddItemName = "Work"
			'---------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' WorkID is the only property named here. It is returned to the base collection through
		''' CloneExcludeProperties.
		''' </summary>
		Private _CloneExcludeProperties() As String = {"WorkID"}
		Public Overrides ReadOnly Property CloneExcludeProperties As String()
			Get
				Return _CloneExcludeProperties
			End Get
		End Property

		Protected Overrides Function GetNewItem() As TreeWork
			' The new item gets the survey up front, so its Survey getter does not have to wait
			' for TreeSurvey.
			Return New TreeWork(TreeSurvey) With {.Survey = TreeSurvey.Survey}
		End Function

		''' <summary>
		'''   Allow for any cleanup of the item after successfully saving the
		'''   item to the Current collection.
		''' </summary>
		''' <param name="item">TreeWork to clean.</param>
		''' <remarks>Clear any new comment.</remarks>
		Protected Overrides Sub CleanNewItem(item As TreeWork)
			' Clears the search text and the new-comment text after saving, so the next blank item
			' starts empty.
			item.Comments.CommentsSearch = ""
			item.Comments.NewItem.Comment = ""
		End Sub

		Protected Overrides Sub Clone(source As TreeWork, target As TreeWork)
			Call MyBase.Clone(source, target)
		End Sub

		''' <summary>
		'''   Handle CurrentItem Property Changed events which are sent to Tree object.
		''' </summary>
		''' <param name="sender">TreeWork raising Property Changed event.</param>
		''' <param name="e">System.ComponentModel.PropertyChangedEventArgs.</param>
		''' <remarks>
		'''   Used to detect when a change to the new item should result in the
		'''   new item getting saved.
		''' </remarks>
		Private Sub CurrentItem_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _newItem.PropertyChanged
			' When the new item's IsNewItem flag changes, the same flag is cleared on every one of
			' its comments, so they follow their parent's state.
			Select Case e.PropertyName
				Case "IsNewItem"
					For Each c In _newItem.Comments
						c.IsNewItem = False
					Next
			End Select
		End Sub

		Protected Overrides Function NewItemHasData(e As PropertyChangedEventArgs) As Boolean
			' The new item counts as having data once it has a work or any comment, the same test
			' as HasWork.
			Return NewItem.HasWork
		End Function

		Public ReadOnly Property ContainsWord(word As String) As Boolean
			Get
				For Each w In Me
					' Full stops become spaces before splitting, and both sides are lowercased.
					' This makes the match whole-word and case-insensitive: "fell" matches "Fell."
					' but not "Felled".
					If w.Summary.Replace(".", " ").ToLower.Split(" "c).Contains(word.ToLower) Then Return True
				Next
				Return False
			End Get
		End Property
		Public ReadOnly Property WorksOnly As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					b.Append(w.WorksOnly + vbCrLf)
				Next
				' TrimEnd removes all trailing CR and LF characters, not just the final line
				' break.
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		Public ReadOnly Property Details As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					b.Append(w.Details + vbCrLf)
				Next
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		''' <summary>
		''' Outstanding items are listed first and the rest after, each group in collection order.
		''' </summary>
		Public Overloads ReadOnly Property Summary As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					If w.IsOutstanding Then b.Append(w.Summary + vbCrLf)
				Next
				For Each w In Me
					If Not w.IsOutstanding Then b.Append(w.Summary + vbCrLf)
				Next
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		Public ReadOnly Property SummaryOutstanding As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					' Selects on the completion date alone, unlike IsOutstanding, so an item with
					' neither work nor comments is included while it has no completion date.
					If Not w.WorkCompletedDate.HasValue OrElse w.WorkCompletedDate = Date.MinValue Then
						b.Append(w.ToString + "; ")
					End If
				Next
				Return b.ToString.TrimEnd("; ".ToCharArray)
			End Get
		End Property

		Public ReadOnly Property TotalEstimate As TimeSpan
			Get
				Dim ts As New TimeSpan
				For Each w In Me
					' Sums EstimatedTimeHours into a TimeSpan; an empty collection gives a zero
					' span.
					ts += w.EstimatedTimeHours
				Next
				Return ts
			End Get
		End Property
		Public ReadOnly Property TotalCostEstimate As Double
			Get
				Dim d As Double
				For Each w In Me
					' Items with no cost estimate add nothing, so an empty collection or one with
					' no estimates gives 0.
					If w.EstimatedCost.HasValue Then d += w.EstimatedCost.Value
				Next
				Return d
			End Get
		End Property
		Public ReadOnly Property TotalCompletedDate As String
			Get
				Dim b As New StringBuilder
				For Each TW In Me
					' Writes one line per item, with a blank line where there is no date, so lines
					' line up with item order. The final TrimEnd drops blank lines left by
					' trailing undated items.
					If Not TW.WorkCompletedDate.HasValue Then
						b.Append(vbCrLf)
					Else
						b.Append(TW.WorkCompletedDate.Value.ToString("dd/MM/yyyy") + vbCrLf)
					End If
				Next
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		Public ReadOnly Property AllCompleted As Boolean?
			Get
				' Nothing means "no items". True means no item is outstanding, which includes
				' items with neither work nor comments.
				If Count = 0 Then Return Nothing
				For Each w In Me
					If w.IsOutstanding Then Return False
				Next
				Return True
			End Get
		End Property
		Public ReadOnly Property TotalPurpose As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					If w.WorkPurpose Is Nothing Then
						b.Append(vbCrLf)
					Else
						b.Append(w.WorkPurpose.ToString + vbCrLf)
					End If
				Next
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		Public ReadOnly Property TotalRepeatOptions As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					If w.WorkRepeatOption Is Nothing Then
						b.Append(vbCrLf)
					Else
						b.Append(w.WorkRepeatOption.ToString + vbCrLf)
					End If
				Next
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		Public ReadOnly Property TotalComments As String
			Get
				Dim b As New StringBuilder
				For Each w In Me
					If w.WorksComments Is Nothing Then
						b.Append(vbCrLf)
					Else
						b.Append(w.WorksComments.ToString + vbCrLf)
					End If
				Next
				Return b.ToString.TrimEnd(vbCrLf.ToCharArray)
			End Get
		End Property
		Public ReadOnly Property Priority As WorkPriority
			Get
				' Return the most urgent priority
				Dim p As WorkPriority = Nothing
				For Each w In Me
					' Completed items are skipped. The first outstanding item seeds the result
					' even when its priority is Nothing. After that, a priority with fewer
					' positive TimeScaleDays replaces it: 30 then 7 gives 7. A priority with zero
					' days is never picked as a replacement.
					If Not w.IsOutstanding Then
					ElseIf p Is Nothing Then
						p = w.WorkPriority
					ElseIf w.WorkPriority IsNot Nothing AndAlso w.WorkPriority.TimeScaleDays > 0 Then
						If p.TimeScaleDays > w.WorkPriority.TimeScaleDays Then p = w.WorkPriority
					End If
				Next
				Return p
			End Get
		End Property
		Public ReadOnly Property IsOutstanding As Boolean
			Get
				For Each tw In Me
					If tw.IsOutstanding Then Return True
				Next
				Return False
			End Get
		End Property
		Private cvDueDate As New CachedValue(Of Date?)
		Public ReadOnly Property NetWorkRequiredByDate As Date?
			Get
				' Caches the earliest due date among outstanding items. The cache is reset by the
				' change handler below whenever items are added or removed, or any item raises
				' PropertyChanged.
				If Not cvDueDate.IsSet Then
					cvDueDate.IsSet = True
					For Each tw In Me
						If tw.IsOutstanding Then
							Dim d As Date? = tw.NetWorkRequiredByDate
							If d.HasValue Then
								' Keeps the smaller date. For example, 5 May and 2 April leave 2
								' April, and items with no due date are skipped.
								If Not cvDueDate.Value.HasValue OrElse cvDueDate.Value > d Then
									cvDueDate.Value = d
								End If
							End If
						End If
					Next
				End If
				Return cvDueDate.Value
			End Get
		End Property
		Public ReadOnly Property Status As RiskRating.Statuses
			Get
				' Takes the highest value of the Statuses enumeration across the items, so the
				' result depends on the order of its members; an empty collection gives Blank.
				Dim s As RiskRating.Statuses = RiskRating.Statuses.Blank
				For Each TW As TreeWork In Me
					If TW.Status > s Then s = TW.Status
				Next
				Return s
			End Get
		End Property

		''' <summary>
		'''   Standad constructor to initialize Collection.
		''' </summary>
		''' <param name="treeSurvey">TreeSurvey to which this Collection is related.</param>
		''' <remarks></remarks>
		Public Sub New(TreeSurvey As TreeSurvey)
			MyBase.New(TreeSurvey)

		End Sub

		''' <summary>
		''' Every added item gets a handler that clears the due-date cache and re-raises the derived
		''' totals on any property change. The same refresh also runs for the add or remove itself.
		''' </summary>
		Private Sub Collection_CollectionChanged1(sender As Object, e As NotifyCollectionChangedEventArgs) Handles Me.CollectionChanged
			If e.NewItems IsNot Nothing Then
				For Each tw As TreeWork In e.NewItems
					AddHandler tw.PropertyChanged, Sub(s1 As Object, e1 As PropertyChangedEventArgs)
													   cvDueDate.IsSet = False
													   OnPropertyChanged("NetWorkRequiredByDate")
													   OnPropertyChanged("Summary")
													   OnPropertyChanged("RAG")
												   End Sub
				Next
			End If
			OnPropertyChanged("Total")
			cvDueDate.IsSet = False
			OnPropertyChanged("NetWorkRequiredByDate")
			OnPropertyChanged("Summary")
			OnPropertyChanged("RAG")
		End Sub
	End Class
End Class

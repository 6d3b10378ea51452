' Holds the core state of a tree record and decides which of its TreeSurvey records is current,
' using survey dates to find the latest and collection order to step backwards and forwards. The
' shared constructor registers property links with IQItem and reads the logging switch. Initialise
' must run after New, because it builds the collections, commands and reference values that the
' properties below read. The IsEditMode setter joins the pieces together: entering edit mode adds
' and clones EditTreeSurvey and makes it current, and leaving edit mode validates, reinitialises
' the child collections and calls SaveTree. The keyboard and lock-edit flags are shared by every
' Tree instance.
Imports System.ComponentModel
Imports devDept.Geometry
Imports devDept.Eyeshot
Imports devDept.Eyeshot.Entities
Imports System.Runtime.CompilerServices
Imports devDept.Graphics
Imports System.Collections.Specialized
Imports what3words.dotnet.wrapper

Partial Public Class Tree
	Inherits DBClasses.DBC_Tree
	Implements IDataErrorInfo, IDisposable

	Private isDisposed As Boolean
	Private WithEvents _treeSurvey As TreeSurvey
	Private _Survey As Survey
	Public isCloning As Boolean
	Private WithEvents _treeSurveys As TreeSurvey.Collection
	Private _currentControl As System.Windows.UIElement
	''' <summary>
	''' Shared by all trees, so setting ShowKeyboard on one tree changes it for every tree, but only
	''' that instance raises PropertyChanged.
	''' </summary>
	Private Shared _showKeyboard As Boolean
	''' <summary>
	''' Shared, so turning it on makes IsEditMode return True for every tree, whatever each tree's
	''' own _IsEditMode holds.
	''' </summary>
	Private Shared _IsLockEditMode As Boolean = False
	Private _IsEditMode As Boolean = False
	Private _IsFilteredOut As Boolean
	Private _TreeNos As TreeNumber.Collection
	Private _TreeNosForDiameter As TreeNumber.Collection
	Private WithEvents _TreeDataInput As RiskAssessment.Collection
	Private _plots As List(Of TreePlot)
	Private WithEvents _TreeSpecies As TreeSpecies.Collection
	Private _Ownership As IQItem.ReferenceValue(Of Ownership)
	Private WithEvents _TreeAttributes As TreeAttribute.Collection
	Private WithEvents _Locations As TreeLocation.Collection
	Private _Entities As EyeShotEntity.Collection
	Private _What3Words As String
	Private Shared W3W As What3WordsV3
	Private w3wResponse As what3words.dotnet.wrapper.response.APIResponse(Of what3words.dotnet.wrapper.models.Address)
	Private tbwRePlot As TimedBackgroundWorker
	Private _IsSelected As Boolean
	Private _isOnMap As Boolean
	Public ReferenceEntities As Dictionary(Of Entity, LocationPoint)
	Public TextLeaders As Dictionary(Of Double, Leader)
	Private tbwSaveTree As TimedBackgroundWorker
	Public Recommendations As String = ""
	Private _UseCamera As Boolean = False
	Private _Area As IQItem.ParentValue(Of Area)
	Private _RiskRating As IQItem.ReferenceValue(Of RiskRating)
	Private _TreeRiskZone As IQItem.ReferenceValue(Of TreeRiskZone)
	''' <summary>
	''' This is the only reference value created at construction; the others stay Nothing until
	''' Initialise runs.
	''' </summary>
	Private _TreeType As New IQItem.ReferenceValue(Of TreeType)(Me, aEStatic.ArbStaticData.TreeTypes, "TreeTypeID", True)
	Private _TreeSubType As IQItem.ReferenceValue(Of TreeSubType)
	Private _TreeStatus As IQItem.ReferenceValue(Of TreeStatus)
	Private _toPlot As Boolean
	Private _offSite As Boolean
	Private _JustifiableRemoval As Boolean = False
	Private _KeyArbFeature As Boolean = False
	Private _IsRestrictedRooting As Boolean = False
	Private _PCDinRPA As Boolean
	Private _unConfirmed As Boolean = False
	Private _restrictedRooting1 As New RestrictedRooting()
	Private _restrictedRooting2 As New RestrictedRooting()
	Private _restrictedRooting3 As New RestrictedRooting()
	Private _IsSynchronised As Boolean = False
	Public IgnoreErrors As Boolean
	Private isValidatingTree As Boolean = False
	Private Shared validatingAllTrees As Boolean
	Private Shared LogTimes As New List(Of String)
	Private Shared LogTreeNo As Double
	Private Shared EnableLogging As Boolean
	Private Shared LogFile As String
	Public Const TREE_NO_MIN As Integer = -1
	Public Const TREE_NO_MAX As Integer = -2

	''' <summary>
	''' Runs once, before the type is first used. Each AddLink call pairs a source property name
	''' with the property names registered against it.
	''' </summary>
	Shared Sub New()
		IQItem.AddLink(New StackFrame(), "TreeNo", New String() {"TreeNos", "TreeNoInput", "TreeNos", "TreeNosForDiameter", "TreeNoSummary", "TreeNoSummaryShort", "TreeNos", "TreeNosForDiameter", "IsGroupOfTrees", "ShowTreeNo2"})
		IQItem.AddLink(New StackFrame(), "TreeNo2", New String() {"TreeNo2Input", "TreeNos", "TreeNosForDiameter", "TreeNoSummary", "TreeNoSummaryShort", "IsGroupOfTrees"})
		IQItem.AddLink(New StackFrame(), "TreeNoPrefix", New String() {"TreeNos", "TreeNosForDiameter", "TreeNoSummary", "TreeNoSummaryShort", "ShowTreeNo2", "TreeNosPrompt", "IsGroupOfTrees", "IsWoodlandOrHedge", "IsNonTree", "TreeNoPrefixDescription", "TreeNoLabel"})
		IQItem.AddLink(New StackFrame(), "TreeGUID", "TreeGUIDDisplay")
		IQItem.AddLink(New StackFrame(), "TreeStatusID", New String() {"TreeStatus", "TreeStatusSummary", "IsDeleted"})
		IQItem.AddLink(New StackFrame(), "TreePlantedDate", "TreeStatusSummary")
		IQItem.AddLink(New StackFrame(), "TreeRemovedDate", New String() {"TreeStatusSummary", "IsDeleted"})
		IQItem.AddLink(New StackFrame(), "IsRestrictedRooting", New String() {"IsRestrictedRootingDisplay"})
		' Logging is enabled only when the dynamic property is exactly "1". The file name takes
		' today's date when the type first loads, so a session that runs past midnight keeps
		' writing to the first day's file.
		EnableLogging = General.DynamicProperty("EnableLogging") = "1"
		If EnableLogging Then LogFile = EH.AppPath() & "\Logging." & Date.Today.ToString("yyyyMMdd") & ".log"
	End Sub

	Public Sub New()
	End Sub

	''' <summary>
	''' Must be called after New: TreeSurveys, Species, Locations and the survey navigation commands
	''' are all Nothing until this runs.
	''' </summary>
	Public Sub Initialise()
		_TreeReSurveyedSameCommand = New RelayCommand(Sub() TreeReSurveyed())
		_PreviousSurveyCommand = New RelayCommand(AddressOf GoToPreviousSurvey)
		_NextSurveyCommand = New RelayCommand(AddressOf GoToNextSurvey)
		_NextTreeNoCommand = New RelayCommand(AddressOf NextTreeNo)
		_NextTreeNo2Command = New RelayCommand(AddressOf NextTreeNo2)
		_treeSurveys = New TreeSurvey.Collection(Me)
		_TPOApplications = New TPOApplication.Collection(Me)
		_plots = New List(Of TreePlot)()
		_TreeSpecies = New TreeSpecies.Collection(Me)
		_Ownership = New IQItem.ReferenceValue(Of Ownership)(Me, aEStatic.ArbStaticData.Ownerships, "OwnershipID")
		_TreeAttributes = New TreeAttribute.Collection(Me)
		_Locations = New TreeLocation.Collection(Me)
		_LocationsToDelete = New TreeLocation.Collection(Me)
		_Entities = New EyeShotEntity.Collection()
		ReferenceEntities = New Dictionary(Of Entity, LocationPoint)()
		TextLeaders = New Dictionary(Of Double, Leader)()
		_Area = New IQItem.ParentValue(Of Area)(Me, aEStatic.ArbStaticData.Areas, GetType(Tree).GetProperty("AreaID"))
		_RiskRating = New IQItem.ReferenceValue(Of RiskRating)(Me, aEStatic.ArbStaticData.RiskRatings, "RiskRatingID")
		_TreeRiskZone = New IQItem.ReferenceValue(Of TreeRiskZone)(Me, aEStatic.ArbStaticData.TreeRiskZones, "TreeRiskZoneID")
		_TreeSubType = New IQItem.ReferenceValue(Of TreeSubType)(Me, aEStatic.ArbStaticData.TreeSubTypes, "TreeSubTypeID", False)
		_TreeStatus = New IQItem.ReferenceValue(Of TreeStatus)(Me, aEStatic.ArbStaticData.TreeStatuses, "TreeStatusID")
		AddHandler TreeInputsSet, AddressOf TreeInputsSetHandler
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

	''' <summary>
	''' The reference values go through the generic helper below, which disposes each one and sets
	''' the field to Nothing. The collections are only dropped, not disposed.
	''' </summary>
	Protected Overridable Sub Dispose(disposing As Boolean)
		Me.Dispose(_TreeType)
		_treeSurveys = Nothing
		_TPOApplications = Nothing
		_plots = Nothing
		_TreeSpecies = Nothing
		Me.Dispose(_Ownership)
		_TreeAttributes = Nothing
		_Locations = Nothing
		_Entities = Nothing
		ReferenceEntities = Nothing
		TextLeaders = Nothing
		_Area = Nothing
		Me.Dispose(_RiskRating)
		Me.Dispose(_TreeRiskZone)
		Me.Dispose(_TreeSubType)
		Me.Dispose(_TreeStatus)
	End Sub

	''' <summary>
	''' Takes the item ByRef, so the caller's field itself becomes Nothing after disposal, and a
	''' second Dispose call on the tree is harmless.
	''' </summary>
	Private Sub Dispose(Of T As IDisposable)(ByRef item As T)
		If item IsNot Nothing Then item.Dispose()
		item = Nothing
	End Sub

	''' <summary>
	''' The checks run in order and stop at the first sign of data. Reading CurrentTreeSurvey here
	''' can create a new, unattached TreeSurvey when the tree has none.
	''' </summary>
	Public ReadOnly Property IsEmpty As Boolean
		Get
			If TreeNo > 0 Then
				Return False
			ElseIf Me.Species.Count > 0 AndAlso Me.Species(0).Species IsNot Nothing Then
				Return False
			ElseIf CurrentTreeSurvey.Heights.Count > 0 Then
				Return False
			ElseIf CurrentTreeSurvey.Trunks.Count > 0 Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property

	Public Property CurrentTreeSurvey As TreeSurvey
		Get
			' A cached survey that is no longer in the collection is discarded, but only while the
			' collection has items. The unattached placeholder made at the end is therefore kept
			' until a real survey is added.
			If TreeSurveys.Count > 0 AndAlso Not TreeSurveys.Contains(_treeSurvey) Then _treeSurvey = Nothing
			If _treeSurvey Is Nothing Then
				For Each ts As TreeSurvey In TreeSurveys
					If _treeSurvey Is Nothing Then
						_treeSurvey = ts
					ElseIf _treeSurvey.Survey.SurveyDate < ts.Survey.SurveyDate Then
						_treeSurvey = ts
					End If
				Next
			End If
			If _treeSurvey Is Nothing Then _treeSurvey = New TreeSurvey(Me)
			Return _treeSurvey
		End Get
		Set(value As TreeSurvey)
			' In edit mode only EditTreeSurvey can become current. Any other value is still added
			' to TreeSurveys below and still raises the notifications.
			If Not IsEditMode Or value Is EditTreeSurvey Then
				_treeSurvey = value
				If value IsNot Nothing AndAlso value.Tree IsNot Me Then value.Tree = Me
			End If
			If value IsNot Nothing AndAlso value.Tree.Survey Is Nothing Then value.Tree.Survey = value.Survey
			If value IsNot Nothing AndAlso Not TreeSurveys.Contains(value) Then TreeSurveys.Add(value)
			OnPropertyChanged("CurrentTreeSurvey")
			OnPropertyChanged("HasNext")
			OnPropertyChanged("HasPrevious")
			OnPropertyChanged("PreviousSurvey")
			OnPropertyChanged("NextSurvey")
			OnPropertyChanged("PreviousSurveyDate")
			OnPropertyChanged("NextSurveyDate")
			OnPropertyChanged("ReSurveyDate")
			OnPropertyChanged("ReInspectionData")
			OnPropertyChanged("TreeWorks")
		End Set
	End Property

	Public Property Survey As Survey
		Get
			' An explicitly set survey takes priority. Otherwise the current tree survey supplies
			' it, and the getter above never returns Nothing.
			If _Survey IsNot Nothing Then
				Return _Survey
			ElseIf CurrentTreeSurvey Is Nothing Then
				Return mivoNor.Survey.CurrentSurvey
			Else
				Return CurrentTreeSurvey.Survey
			End If
		End Get
		Set(value As Survey)
			_Survey = value
			OnPropertyChanged("Survey")
		End Set
	End Property

	Public ReadOnly Property LastSurveyDate As Date
		Get
			' Returns Date's default value when no survey has a date, so callers must treat that
			' as meaning "none".
			Dim lastDate As Date
			For Each ts As TreeSurvey In TreeSurveys
				If ts.Survey IsNot Nothing AndAlso ts.Survey.SurveyDate > lastDate Then
					lastDate = ts.Survey.SurveyDate.Value
				End If
			Next
			Return lastDate
		End Get
	End Property

	Public ReadOnly Property LastSurvey As TreeSurvey
		Get
			Dim latest As TreeSurvey = Nothing
			For Each ts As TreeSurvey In TreeSurveys
				If latest Is Nothing Then
					latest = ts
				ElseIf ts.Survey.SurveyDate > latest.Survey.SurveyDate Then
					latest = ts
				End If
			Next
			Return latest
		End Get
	End Property

	''' <summary>
	''' Selects by date: this is the latest survey other than LastSurvey. PreviousSurvey2 selects by
	''' position in the collection instead.
	''' </summary>
	Public ReadOnly Property PreviousSurvey As TreeSurvey
		Get
			Dim previous As TreeSurvey = Nothing
			Dim latest As TreeSurvey = LastSurvey
			For Each ts As TreeSurvey In TreeSurveys
				If ts IsNot latest Then
					If previous Is Nothing Then
						previous = ts
					ElseIf ts.Survey.SurveyDate > previous.Survey.SurveyDate Then
						previous = ts
					End If
				End If
			Next
			Return previous
		End Get
	End Property

	Public Overrides ReadOnly Property Summary As String
		Get
			Return TreeNoSummary
		End Get
	End Property

	Public ReadOnly Property TreeSurveys As TreeSurvey.Collection
		Get
			Return _treeSurveys
		End Get
	End Property

	''' <summary>
	''' Any add or remove in the collection refreshes the status properties that depend on which
	''' surveys exist.
	''' </summary>
	Private Sub _treeSurveys_Changed(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _treeSurveys.CollectionChanged
		TreeSurveyStatusUpdated()
	End Sub

	Public ReadOnly Property TreeReSurveyedSameCommand As RelayCommand

	''' <summary>
	''' Makes EditTreeSurvey a copy of the previous survey for the current survey, then makes it
	''' current. IsClone is cleared so it is treated as a real survey, and the tree is marked dirty.
	''' </summary>
	Private Sub TreeReSurveyed()
		If EditTreeSurvey IsNot Nothing Then
			If Not TreeSurveys.Contains(EditTreeSurvey) Then TreeSurveys.Add(EditTreeSurvey)
			EditTreeSurvey.Clone(PreviousSurvey, CurrentSurvey)
			CurrentTreeSurvey = EditTreeSurvey
			CurrentTreeSurvey.IsClone = False
		End If
		IsDirty = True
		TreeSurveyStatusUpdated()
	End Sub

	Private Sub TreeSurveyStatusUpdated()
		OnPropertyChanged("HasCurrentSurvey")
		OnPropertyChanged("InspectionStatus")
		OnPropertyChanged("WorksInspectionStatus")
		OnPropertyChanged("WorksInspectionStatusKey")
		OnPropertyChanged("InspectionDueDate")
		OnPropertyChanged("ReInspectionDateSummary")
		OnPropertyChanged("ReInspectionData")
	End Sub

	Public ReadOnly Property HasMultipleSurveys As Boolean
		Get
			If _treeSurveys Is Nothing Then
				Return False
			ElseIf TreeSurveys.Count > 1 Then
				Return True
			ElseIf TreeSurveys.Count = 1 AndAlso TreeSurveys(0).Survey IsNot mivoNor.Survey.CurrentSurvey Then
				Return True
			Else
				Return False
			End If
		End Get
	End Property

	Public ReadOnly Property HasCurrentSurvey As Boolean
		Get
			If Not HasMultipleSurveys Then
				Return True
			Else
				' With only current-survey data there is nothing to compare, so the answer is
				' True.
				Return TreeSurveys.Exists(mivoNor.Survey.CurrentSurvey)
			End If
		End Get
	End Property

	''' <summary>
	''' A date is returned only when the tree has history and has also been surveyed in the current
	''' survey.
	''' </summary>
	Public ReadOnly Property ReSurveyDate As Date?
		Get
			If Not HasMultipleSurveys Then
				Return Nothing
			ElseIf Not TreeSurveys.Exists(mivoNor.Survey.CurrentSurvey) Then
				Return Nothing
			Else
				Return LastSurveyDate
			End If
		End Get
	End Property

	Public Property EditTreeSurvey As TreeSurvey

	Public Property PreviousSurveyCommand As RelayCommand

	''' <summary>
	''' Moves through surveys in collection order, not date order, and does nothing at the first
	''' entry.
	''' </summary>
	Private Sub GoToPreviousSurvey()
		Dim previous As TreeSurvey = PreviousSurvey2
		If previous Is Nothing Then Return
		CurrentTreeSurvey = previous
	End Sub

	Private ReadOnly Property PreviousSurvey2 As TreeSurvey
		Get
			' The loop starts at 1 because index 0 has no predecessor. With three surveys and the
			' current one at index 2, it returns index 1.
			For i As Integer = 1 To TreeSurveys.Count - 1
				If TreeSurveys(i) Is CurrentTreeSurvey Then Return TreeSurveys(i - 1)
			Next
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property HasPrevious As Boolean
		Get
			Return TreeSurveys.Count > 0 AndAlso CurrentTreeSurvey IsNot TreeSurveys(0)
		End Get
	End Property

	Public ReadOnly Property PreviousSurveyDate As Date?
		Get
			Dim previous As TreeSurvey = PreviousSurvey2
			If previous Is Nothing Then
				Return Nothing
			Else
				Return previous.SurveyDate
			End If
		End Get
	End Property

	Public Property NextSurveyCommand As RelayCommand

	Private Sub GoToNextSurvey()
		Dim nextOne As TreeSurvey = NextSurvey
		If nextOne Is Nothing Then Return
		CurrentTreeSurvey = nextOne
	End Sub

	Public ReadOnly Property NextSurvey As TreeSurvey
		Get
			' The loop stops at Count - 2 because the last entry has no successor. With three
			' surveys and the current one at index 0, it returns index 1.
			For i As Integer = 0 To TreeSurveys.Count - 2
				If TreeSurveys(i) Is CurrentTreeSurvey Then Return TreeSurveys(i + 1)
			Next
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property HasNext As Boolean
		Get
			Return TreeSurveys.Count > 0 AndAlso CurrentTreeSurvey IsNot TreeSurveys(TreeSurveys.Count - 1)
		End Get
	End Property

	Public ReadOnly Property NextSurveyDate As Date?
		Get
			Dim nextOne As TreeSurvey = NextSurvey
			If nextOne Is Nothing Then
				Return Nothing
			Else
				Return nextOne.SurveyDate
			End If
		End Get
	End Property

	Public Property CurrentControl As System.Windows.UIElement
		Get
			Return _currentControl
		End Get
		Set(value As System.Windows.UIElement)
			_currentControl = value
			OnPropertyChanged("CurrentControl")
			' The on-screen keyboard is hidden while a TabletTextbox2 has focus and shown for any
			' other control, including Nothing.
			If TypeOf value Is TabletTextbox2 Then
				ShowKeyboard = False
			Else
				ShowKeyboard = True
			End If
		End Set
	End Property

	Public Property ShowKeyboard As Boolean
		Get
			Return _showKeyboard
		End Get
		Set(value As Boolean)
			_showKeyboard = value
			OnPropertyChanged("ShowKeyboard")
		End Set
	End Property

	Public Property IsLockEditMode As Boolean
		Get
			Return _IsLockEditMode
		End Get
		Set(value As Boolean)
			_IsLockEditMode = value
			OnPropertyChanged("IsLockEditMode")
			OnPropertyChanged("IsEditMode")
		End Set
	End Property

	Public Property IsEditMode As Boolean
		Get
			If IsLockEditMode Then
				Return True
			Else
				Return _IsEditMode
			End If
		End Get
		Set(value As Boolean)
			' Leaving edit mode can be refused: if the user cancels the past-date prompt, the mode
			' stays on and nothing is saved.
			If _IsEditMode = value Then Return
			If Not value AndAlso Not ValidateAfterUpdate() Then Return
			_IsEditMode = value
			If value And EditTreeSurvey IsNot Nothing Then
				If Not TreeSurveys.Contains(EditTreeSurvey) Then
					TreeSurveys.Add(EditTreeSurvey)
					' IsLoading stays set while the clone runs and is restored even if Clone
					' throws.
					Dim wasLoading As Boolean = IsLoading
					IsLoading = True
					Try
						EditTreeSurvey.Clone(PreviousSurvey, CurrentSurvey)
					Finally
						IsLoading = wasLoading
					End Try
				End If
				CurrentTreeSurvey = EditTreeSurvey
				TreeSurveyStatusUpdated()
			End If
			' The new-item row of TreeWorks takes the effective mode, which is True while the
			' shared lock is on.
			TreeWorks.NewItem.IsEditMode = IsEditMode
			If Not value Then
				' Reinitialising the child collections on exit comes before the notification and
				' the save, so both see the updated collections.
				CurrentTreeSurvey.Heights.Initialise()
				CurrentTreeSurvey.Trunks.Initialise()
				CurrentTreeSurvey.Comments.Initialise()
				Me.Species.Initialise()
				Locations.Initialise()
				TreeWorks.Initialise()
				TreeAttributes.Initialise()
			End If
			OnPropertyChanged("IsEditMode")
			If Not value Then SaveTree()
		End Set
	End Property

	''' <summary>
	''' Returns False only when the re-inspection date is earlier than today and the user presses
	''' Cancel. OK lets the exit continue with the past date.
	''' </summary>
	Private Function ValidateAfterUpdate() As Boolean
		If InspectionDueDate.HasValue AndAlso InspectionDueDate < Today Then
			If EH.MsgBox("The re-inspect date is in the past and has not been updated", System.Windows.MessageBoxButton.OKCancel, System.Windows.MessageBoxImage.Asterisk) = System.Windows.MessageBoxResult.Cancel Then Return False
		End If
		Return True
	End Function

	Public Property IsWorksEditMode As Boolean = True

	Public Property ScrollToTop As Boolean = True

	Public Sub OnScrollToTop()
		OnPropertyChanged("ScrollToTop")
	End Sub

	Public Property IsFilteredOut As Boolean
		Get
			Return _IsFilteredOut
		End Get
		Set(value As Boolean)
			' Replotting happens only on a real change, so setting the same value repeatedly
			' triggers no work.
			If _IsFilteredOut = value Then Return
			_IsFilteredOut = value
			TriggerReplot()
		End Set
	End Property
End Class

' Builds the main window's view-model state: which inputs the tree screen lists and in what order,
' which of the mutually dependent views and panes is visible, and the user controls that fill
' them. The `View` setter is the single switch between whole screens and raises change notices for
' every property that depends on it. Within the tree-list view, the list, edit, map and camera
' flags coerce one another so that at least one pane stays visible. `ChangeLayout` then recomputes
' the splitters, and `Settings.MapOnRight` maps the panes onto the left, centre and right slots.
' Most user controls are built on first read and cached in backing fields.
Imports evriLio
Imports mivoNor
Imports mivoNor.aEStatic
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Partial Public Class MainControllerVM
	Inherits BaseVM
	Implements IViewModel

#Region "TreeInputs"

	''' <summary>
	''' Built once per instance, on the first read while the backing field is Nothing; every later
	''' read returns the same list, which `TreeInputsReset` refills in place.
	''' </summary>
	Public ReadOnly Property TreeInputs As TreeInputList
		Get
			If _TreeInputs Is Nothing Then
				' Removing the handler before adding it keeps exactly one subscription to the
				' field-update event, even if this branch runs again.
				RemoveHandler Field.FieldsUpdated, AddressOf TreeInputsReset
				AddHandler Field.FieldsUpdated, AddressOf TreeInputsReset
				_TreeInputsAll = TestTreeInput.GetTreeInputs(BaseDialogVM.OwnerWindow)

				' Every field's `FieldSort` is cleared first so that the loop below can use 0 to
				' mean "not yet numbered".
				For Each fld As Field In ArbStaticData.Fields
					fld.FieldSort = 0
				Next

				'Set sort number to be the same as layout sort
				Dim MaxLayoutSort As Integer = 0
				' For each input, only the first of its required fields that is still unnumbered
				' gets the next number. For example, if input A needs fields x and y and input B
				' needs x and z, then x gets 1 and z gets 2.
				For Each ip As TreeInput In _TreeInputsAll
					For Each fk As FieldKeys In ip.RequiredNames
						Dim fld As Field = ArbStaticData.Fields.ItemByKey(fk)
						If fld.FieldSort = 0 Then
							MaxLayoutSort += 1
							fld.FieldSort = MaxLayoutSort
							Exit For
						End If
					Next
				Next

				_TreeInputs = New TreeInputList
				TreeInputsReset()
				If _currentTree Is Nothing AndAlso _CurrentSurvey IsNot Nothing Then
					_currentTree = CurrentSurvey.CurrentTree
				End If
				' Both directions are linked here: the list points at the tree, and the tree holds
				' this same list instance.
				_TreeInputs.Tree = _currentTree
				If _currentTree IsNot Nothing Then _currentTree.TreeInputs = _TreeInputs
			End If
			Return _TreeInputs
		End Get
	End Property

	''' <summary>
	''' Re-filters the full set of inputs down to those that should show, orders them by sort order,
	''' and copies them into the shared list. This does nothing until the `TreeInputs` getter has
	''' created that list.
	''' </summary>
	Private Sub TreeInputsReset()
		If _TreeInputs Is Nothing Then Exit Sub

		Dim Ordered As New SortedDictionary(Of Double, TreeInput)
		For Each Item In _TreeInputsAll
			Dim UseInput As Boolean = False
			Dim MandatoryField As Boolean = False
			' An input is used when any of its required keys is 0 or names a visible field. The
			' mandatory flag comes from the last visible key checked, so a later key overwrites an
			' earlier one.
			For Each fk As FieldKeys In Item.RequiredNames
				If fk = 0 Then
					UseInput = True
				ElseIf Field.AllKeys(fk).IsVisible Then
					UseInput = True
					MandatoryField = Field.AllKeys(fk).IsMandatory
				End If
			Next

			If UseInput Then
				Dim SortOrder As Integer = 0
				' Labels are written once for each field in `ArbStaticData.Fields` that the input
				' requires, so the label of the last such field in that collection's order is the
				' one that remains.
				For Each fld As Field In ArbStaticData.Fields
					For Each fk As FieldKeys In Item.RequiredNames
						If fk = fld.FieldKeyID AndAlso CurrentSurvey IsNot Nothing Then
							' Labels and sort orders come from the open survey's type, so they
							' are skipped while no survey is open.
							Dim SurveyTypeFld As SurveyTypeField = fld.SurveyTypeField(CurrentSurvey.SurveyType)
							If String.IsNullOrEmpty(SurveyTypeFld.Label) Then
								Item.UserLabel = ""
							Else
								Item.UserLabel = SurveyTypeFld.Label
							End If

							If Field.AllKeys(fk).IsVisible Then
								' The smallest non-zero `UserSortOrder` among the input's visible
								' fields wins. For example, fields at 7 and then 3 give 3. If the
								' result is still 0, the field's own `SortOrder` is used as a
								' fallback.
								If SortOrder = 0 OrElse SurveyTypeFld.UserSortOrder < SortOrder Then
									SortOrder = SurveyTypeFld.UserSortOrder
								End If
								If SortOrder = 0 AndAlso fld.SortOrder.HasValue Then
									SortOrder = fld.SortOrder.Value
								End If
							End If
							Exit For
						End If
					Next
				Next
				' The count of items already added, divided by 1000, breaks ties in insertion
				' order. For example, the third input with sort order 5 gets the key 5.002.
				' `SortedDictionary.Add` throws on an equal key, so keys stay distinct only while
				' fewer than 1000 inputs are added.
				Ordered.Add(SortOrder + (Ordered.Values.Count / 1000), Item)
				Item.IsMandatory = MandatoryField
			End If
		Next

		If EH.IsAccordPC Then
			Dim str As New Text.StringBuilder
			For Each k As Double In Ordered.Keys
				str.AppendLine(k & vbTab & Ordered(k).Label)
			Next
			File.WriteAllText("P:\aEInputs.txt", str.ToString)
		End If

		' The list is refilled in place rather than replaced, so the current tree keeps its
		' reference to the same instance; an input newly shown is pointed at the list's tree, and
		' the views bound to the list are told it was refilled.
		_TreeInputs.Clear()
		For Each UseItem As TreeInput In Ordered.Values
			UseItem.Tree = _TreeInputs.Tree
			_TreeInputs.Add(UseItem)
		Next
		_TreeInputs.Refilled()
	End Sub

	''' <summary>
	''' A field's level changed (Setup's Fields tab): the open survey type's levels are read again
	''' before its inputs are reset; with no survey open, opening one reads them.
	''' </summary>
	Private Sub TreeInputsReset(sender As Object, e As EventArgs)
		' The reload and reset run as a named background task rather than on the raising thread.
		' The task exits without doing anything when no survey is open.
		TimedBackgroundWorker.RunTaskAsync("TreeInputsReset", Nothing,
			Sub()
				If CurrentSurvey Is Nothing Then Exit Sub
				ArbStaticData.Fields.ReLoad(CurrentSurvey.SurveyType)
				TreeInputsReset()
			End Sub, 2000)
	End Sub

#End Region
#Region "TreeUI"

	Private Sub LoadTreeUI()
	End Sub

	''' <summary>
	''' The new tree screen binds to the current survey's current tree by path. The layout slots are
	''' re-announced because the tree screen occupies either the centre or the right slot.
	''' </summary>
	Private Sub LoadTreeUI(ex As Exception)
		_TreeUI = New evriLio.TreeUI()
		_TreeUI.SetBinding(evriLio.TreeUI.TreeProperty, "CurrentSurvey.CurrentTree")
		OnPropertyChanged("TreeUI")
		OnPropertyChanged("LeftUI")
		OnPropertyChanged("CentreUI")
		OnPropertyChanged("RightUI")
	End Sub

#End Region
#Region "Map stuff"

	Private WithEvents _Map As MapVM
	Public ReadOnly Property Map As MapVM
		Get
			Return _Map
		End Get
	End Property

	Public ReadOnly Property MapUI As MapUI
		Get
			' The map control is only built while the map pane is shown, so this returns Nothing
			' until the map is first turned on.
			If ShowMap AndAlso _mapUI Is Nothing Then LoadMapUI()
			Return _mapUI
		End Get
	End Property

	<STAThread>
	Private Sub LoadMapUI()
		Try
			_mapUI = New MapUI
			' The control's `DataContext` is bound to the `Map` property. That property stays
			' Nothing until `SetMapDataContext` creates the view model, which is triggered on the
			' next line.
			_mapUI.SetBinding(MapUI.DataContextProperty, "Map")
			tbwSetMapDataContext.TriggerWork()
		Catch ex As Exception
			EH.Log(ex)
		End Try
	End Sub
	Private Sub LoadMapUI(ex As Exception)
	End Sub

	Public Sub SetMapDataContext()
		' The Nothing check means the view model, GPS start-up and settings handler are each set
		' up at most once per instance.
		If _Map Is Nothing Then
			_Map = New MapVM
			OnPropertyChanged("Map")
			_Map.InitialiseGPS()
			' Turning GPS on, or changing its port, in Setup starts it on this map whenever it is done.
			AddHandler Settings.PropertyChanged, Sub(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) If e.PropertyName = "GPSComPort" OrElse e.PropertyName = "UseGPSToPlot" Then _Map.InitialiseGPS()
		End If
	End Sub

	Private Sub SetMapDataContext(ex As Exception)
		EH.Log(ex)
		Debug.Print("SetMapDataContext")
		' Hands the open survey to the map, or leaves the map's survey unchanged when none is
		' open.
		If CurrentSurvey IsNot Nothing Then
			Debug.Print("SetMapDataContext - " & CurrentSurvey.ToString)
			_Map.CurrentSurvey = CurrentSurvey
		Else
			Debug.Print("SetMapDataContext - empty")
		End If
	End Sub

#End Region
#Region "View"


	''' <summary>
	''' Raising all dependent notices from this one setter is what keeps the Show* flags, the lazily
	''' built user controls and the column widths in step with the current screen. The equality
	''' guard makes repeated assignments do nothing.
	''' </summary>
	Private Property View As Views
		Get
			Return _view
		End Get
		Set(value As Views)
			If _view = value Then Exit Property
			_view = value
			OnPropertyChanged("View")
			OnPropertyChanged("ShowSurveyList")
			OnPropertyChanged("OakTreeVisible")
			OnPropertyChanged("SurveyListUI")
			OnPropertyChanged("TreeUI")
			OnPropertyChanged("TreeListUI")
			OnPropertyChanged("MapUI")
			OnPropertyChanged("LeftUI")
			OnPropertyChanged("CentreUI")
			OnPropertyChanged("RightUI")
			' Recomputes the splitter flags as part of the view switch.
			ChangeLayout()
			OnPropertyChanged("ShowSurveyDetails")
			OnPropertyChanged("ShowTreeList")
			OnPropertyChanged("ShowSurveyReports")

			OnPropertyChanged("ShowSetup")
			OnPropertyChanged("SetupUI")
			OnPropertyChanged("ShowIssues")
			OnPropertyChanged("ShowTemplateEdit")
			OnPropertyChanged("ShowTree")
			OnPropertyChanged("ShowTreeEdit")
			OnPropertyChanged("ShowTreeView")
			OnPropertyChanged("TreeViewsUI")
			OnPropertyChanged("ShowTreeEditButton")
			OnPropertyChanged("TreeViewDataContext")
			OnPropertyChanged("ShowMap")
			OnPropertyChanged("ShowSurveyMenu")
			OnPropertyChanged("ShowRiskAssessment")
			OnPropertyChanged("FirstColumnWidth")
			OnPropertyChanged("SecondColumnWidth")
			OnPropertyChanged("ThirdColumnWidth")
			tbwShowMap.TriggerWork()
		End Set
	End Property

	Public Property ShowOakTree As Boolean Implements IViewModel.ShowOakTree

	Public ReadOnly Property ShowSurveyList As Boolean
		Get
			Return View = Views.SurveyList
		End Get
	End Property

	Public ReadOnly Property SurveyListUI As FrameworkElement
		Get
			EH.DebugLog("SurveyListUI ask")
			' Outside the survey-list view this returns Nothing without building anything. The
			' control is created on the first read inside that view and then kept.
			If ShowSurveyList = False Then Return Nothing
			If _SurveyListUI Is Nothing Then
				Try
					EH.DebugLog("SurveyListUI start")
					_SurveyListUI = New SurveyListUI

					_SurveyListUI.ItemsSource = Me
					EH.DebugLog("SurveyListUI End")
				Catch ex As Exception
					EH.Log(ex)
				End Try
			End If
			Return _SurveyListUI

		End Get
	End Property


	Public Property SurveyUI As SurveyUI

	Public ReadOnly Property ShowSurveyDetails As Boolean
		Get
			' True only when a survey is open and not complete. The first such read creates the
			' survey screen and raises its change notice, even if construction failed.
			Dim rv = CurrentSurvey IsNot Nothing AndAlso CurrentSurvey.IsComplete = False
			If rv AndAlso SurveyUI Is Nothing Then
				Try
					SurveyUI = New SurveyUI
				Catch ex As Exception
					EH.Log(ex)
				End Try
				OnPropertyChanged("SurveyUI")
			End If
			Return rv
		End Get
	End Property

	Public ReadOnly Property MainInput As Object
		Get
			If _MainInput Is Nothing Then
				' While updates are pending this returns Nothing and caches nothing, so a later
				' read tries again. A failed construction likewise leaves the field Nothing, so
				' the build is retried on every read.
				If SystemUpdateVM.CurrentFiles.UpdatesPending > 0 Then Return Nothing

				Try
					EH.DebugLog("MainInput start")
					_MainInput = New MainWindowUI
					EH.DebugLog("MainInput End")
				Catch xa As Xaml.XamlParseException
					EH.DebugLog(xa.Message & vbCrLf & xa.StackTrace)
					EH.Log(xa)
					EH.Log(xa, EH.eErrorLogging.DisplayAndFile)
				Catch ex As IO.FileNotFoundException
					EH.DebugLog(ex.Message & vbCrLf & ex.StackTrace)
					EH.Log(ex)
					EH.Log(ex, EH.eErrorLogging.DisplayAndFile)
				Catch ex As Exception
					EH.DebugLog(ex.Message & vbCrLf & ex.StackTrace)
					EH.Log(ex)
					If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is IO.FileNotFoundException Then
					End If
					EH.Log(ex, EH.eErrorLogging.DisplayAndFile)
				End Try
			End If
			Return _MainInput
		End Get
	End Property


	Public ReadOnly Property ShowTree As Boolean
		Get
			Return View = Views.TreeList
		End Get
	End Property

	Public ReadOnly Property ShowDebugButtons As Boolean
		Get
			Return General.DynamicProperty("EnableLogging", "") = "1"
		End Get
	End Property

	Public ReadOnly Property ShowTreeEditButton As Boolean
		Get
			If View <> Views.TreeList Then Return False
			If CurrentSurvey Is Nothing Then Return False
			If CurrentSurvey.CurrentTree Is Nothing Then Return False
			' A read-only survey offers the edit button only when its current tree already has at
			' least one tree work.
			If CurrentSurvey.IsReadOnly AndAlso CurrentSurvey.CurrentTree.TreeWorks.Count = 0 Then Return False
			Return True

		End Get
	End Property

	Public Property MoveNewCommand As RelayCommand

	Public ReadOnly Property ShowGPSToTrackButton As Boolean
		Get
			' Static local in an instance member, so this is one flag per instance. The settings
			' handlers below exist once this property has been read, as the map's GPS buttons do.
			Static AddedHandler As Boolean = False
			If AddedHandler = False Then
				AddedHandler = True
				AddHandler Me.Settings.PropertyChanged, Sub(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
															If e.PropertyName = "UseGPSToPlot" Then OnPropertyChanged("ShowGPSToTrackButton")
															If e.PropertyName = "MapOnRight" Then
																OnPropertyChanged("LeftUI")
																OnPropertyChanged("CentreUI")
																OnPropertyChanged("RightUI")
															End If
														End Sub
			End If
			Return Settings.UseGPSToPlot
		End Get
	End Property

	Public ReadOnly Property TreeViewDataContext As MainControllerVM
		Get
			If ShowTreeView Then Return Me
			Return Nothing
		End Get
	End Property

	''' <summary>
	''' False only for the survey list, setup, issue-log and template-edit views. Every other view,
	''' including tree list and survey reports, shows the tree view.
	''' </summary>
	Public ReadOnly Property ShowTreeView As Boolean
		Get
			Select Case View
				Case Views.SurveyList
					Return False
				Case Views.SetUp
					Return False
				Case Views.IssueLogs
					Return False
				Case Views.TemplateEdit
					Return False
			End Select
			Return True
		End Get
	End Property

	Public ReadOnly Property TreeViewsUI As FrameworkElement
		Get
			If ShowTreeView = False Then Return Nothing
			If _TreeViewsUI Is Nothing Then
				Try
					_TreeViewsUI = New TreeViewsUI

				Catch ex As Exception
					EH.Log(ex)
				End Try
			End If
			Return _TreeViewsUI

		End Get
	End Property


	Public Property ShowSurveyReports As Boolean Implements IViewModel.ShowSurveyReports
		Get
			Return View = Views.SurveyReports
		End Get
		Set(value As Boolean)
			If ShowSurveyReports = value Then Exit Property
			If value = True Then
				' Turning reports on reads `CurrentSurvey.Trees`, so a survey must be open.
				' Turning reports off always returns to the tree list.
				View = Views.SurveyReports
				If CurrentSurvey.Trees IsNot Nothing Then CurrentSurvey.Trees.UpdateTotals()
			Else
				View = Views.TreeList
			End If
		End Set
	End Property

	Public Property ShowTreeList As Boolean Implements IViewModel.ShowTreeList
		Get
			If View <> Views.TreeList Then Return False
			' When the edit, map and camera panes are all off, the list reports itself as shown
			' whatever its stored flag says, so the tree-list view never has every pane hidden.
			If ShowTreeEdit = False And ShowMap = False And ShowCamera = False Then Return True
			Return _ShowTreeList
		End Get
		Set(value As Boolean)
			' The same rule applies on write: with the other panes off, any value is coerced to
			' True, so the list cannot be hidden this way.
			If ShowTreeEdit = False And ShowMap = False And ShowCamera = False Then
				value = True
			End If
			If ShowTreeList = value Then Exit Property
			_ShowTreeList = value
			If value = True And ShowSurveyReports = True Then ShowSurveyReports = False
			OnPropertyChanged("ShowTreeList")
			If value = True Then
				OnPropertyChanged("TreeListUI")
				OnPropertyChanged("LeftUI")
				OnPropertyChanged("CentreUI")
				OnPropertyChanged("RightUI")
			End If
			ChangeLayout()
			' The slot notices are raised a second time while the list control has not yet been
			' built, after `ChangeLayout` has run.
			If _TreeListUI Is Nothing And value = True Then
				OnPropertyChanged("TreeListUI")
				OnPropertyChanged("LeftUI")
				OnPropertyChanged("CentreUI")
				OnPropertyChanged("RightUI")
			End If
		End Set
	End Property

	Public Property ShowTreeEdit As Boolean Implements IViewModel.ShowTreeEdit
		Get
			If View <> Views.TreeList Then Return False
			Return _ShowTreeEdit
		End Get
		Set(value As Boolean)
			' If both the list and the map are off, any value is forced to True. This check does
			' not consider the camera.
			If ShowTreeList = False And ShowMap = False Then
				value = True
			End If
			If ShowTreeEdit = value Then Exit Property
			_ShowTreeEdit = value
			If value = True And ShowSurveyReports = True Then ShowSurveyReports = False
			OnPropertyChanged("ShowTreeEdit")
			ChangeLayout()
		End Set
	End Property

	Public Property ShowMap As Boolean
		Get
			If View <> Views.TreeList Then Return False
			Return _ShowMap
		End Get
		Set(value As Boolean)
			If value = True AndAlso ShowSurveyReports = True Then ShowSurveyReports = False
			' If both the list and edit panes are off, the map is forced on so that some pane
			' remains.
			If ShowTreeList = False And ShowTreeEdit = False Then
				value = True
			End If

			If ShowMap = value Then Exit Property
			_ShowMap = value
			OnPropertyChanged("ShowMap")
			ChangeLayout()
			If _mapUI Is Nothing And value = True Then
				tbwShowMap.TriggerWork()
			End If
			If value = True Then
				Exit Property
			End If
			' Only reached when the map is being hidden; it also turns off plotting. This
			' dereferences `Map`, so the map view model must already exist.
			Map.ShowPlotting = False
		End Set
	End Property


	Public Property ShowCamera As Boolean
		Get
			If View <> Views.TreeList Then Return False
			Return _ShowCamera
		End Get
		Set(value As Boolean)
			If ShowCamera = value Then Exit Property
			If value = True AndAlso ShowSurveyReports = True Then ShowSurveyReports = False
			If value = True Then
				' The three pane flags are saved, then cleared through their backing fields. Going
				' through the setters would let the coercion rules force a pane straight back on.
				_PreCameraShowTreeList = ShowTreeList
				_PreCameraShowTreeEdit = ShowTreeEdit
				_PreCameraShowMap = ShowMap
				_ShowTreeList = False
				_ShowTreeEdit = False
				_ShowMap = False
				OnPropertyChanged("ShowTreeList")
				OnPropertyChanged("ShowTreeEdit")
				OnPropertyChanged("ShowMap")
			Else
				' The panes are restored through the setters while `_ShowCamera` is still True,
				' because it is only updated below. That ordering lets the camera flag count in
				' `ShowTreeList`'s coercion check during the restore.
				ShowTreeList = _PreCameraShowTreeList
				ShowTreeEdit = _PreCameraShowTreeEdit
				ShowMap = _PreCameraShowMap
			End If
			_ShowCamera = value
			' The photo screen starts the camera when the current tree is set to use it.
			If _currentTree IsNot Nothing Then _currentTree.UseCamera = value
			OnPropertyChanged("ShowCamera")
			ChangeLayout()
		End Set
	End Property

	Private Sub DoShowMap(ex As Exception)
		OnPropertyChanged("MapUI")
		OnPropertyChanged("LeftUI")
		OnPropertyChanged("CentreUI")
		OnPropertyChanged("RightUI")
		If Map IsNot Nothing Then
			Map.ShowMap()
		End If
	End Sub

	''' <summary>
	''' Column widths are announced first. Then the splitter flags are computed from the slot
	''' visibilities: the left splitter needs both left and centre shown, and the right splitter
	''' needs the right slot plus either of the others. For example, with the map on the right, list
	''' on, edit off and map on, the left splitter is False and the right is True.
	''' </summary>
	Private Sub ChangeLayout()
		OnPropertyChanged("FirstColumnWidth")
		OnPropertyChanged("SecondColumnWidth")
		OnPropertyChanged("ThirdColumnWidth")
		_ShowLeftSplitter = ShowLeftUI And ShowCentreUI
		_ShowRightSplitter = (ShowLeftUI Or ShowCentreUI) And ShowRightUI

		OnPropertyChanged("ShowLeftSplitter")
		OnPropertyChanged("ShowRightSplitter")
		OnPropertyChanged("ShowLeftUI")
		OnPropertyChanged("ShowCentreUI")
		OnPropertyChanged("ShowRightUI")
	End Sub

	Public ReadOnly Property ShowLeftSplitter As Boolean
		Get
			Return _ShowLeftSplitter
		End Get
	End Property
	Public ReadOnly Property ShowRightSplitter As Boolean
		Get
			Return _ShowRightSplitter
		End Get
	End Property


	''' <summary>
	''' With `MapOnRight` the slots hold list, tree and map from left to right; otherwise they hold
	''' map, list and tree. `CentreUI`, `RightUI`, the `Show*UI` flags and the loading texts below
	''' all follow this same mapping.
	''' </summary>
	Public ReadOnly Property LeftUI As UserControl
		Get
			If Settings.MapOnRight Then
				Return TreeListUI
			Else
				Return MapUI
			End If
		End Get
	End Property
	Public ReadOnly Property CentreUI As UserControl
		Get
			If Settings.MapOnRight Then
				Return TreeUI
			Else
				Return TreeListUI
			End If
		End Get
	End Property
	Public ReadOnly Property RightUI As UserControl
		Get
			If Settings.MapOnRight Then
				Return MapUI
			Else
				Return TreeUI
			End If
		End Get
	End Property

	Private _ucPhoto As TreePhotoUI
	Private _photoUIFailed As Boolean
	Public ReadOnly Property PhotoUI As UserControl
		Get
			' Once construction or initialisation has thrown, every later read returns Nothing
			' without retrying.
			If _photoUIFailed Then Return Nothing
			Try
				If _ucPhoto Is Nothing Then
					_ucPhoto = New TreePhotoUI
					_ucPhoto.Initialise()
					' The photo control is bound to the current survey's current tree by path,
					' just as the tree screen is.
					_ucPhoto.SetBinding(TreePhotoUI.DataContextProperty, New Binding("CurrentSurvey.CurrentTree"))
				End If
			Catch ex As Exception
				_photoUIFailed = True
				EH.Log(ex)
			End Try
			Return _ucPhoto
		End Get
	End Property


	Public ReadOnly Property ShowLeftUI As Boolean
		Get
			If Settings.MapOnRight Then
				Return ShowTreeList
			Else
				Return ShowMap
			End If
		End Get
	End Property

	Public ReadOnly Property ShowCentreUI As Boolean
		Get
			If Settings.MapOnRight Then
				Return ShowTreeEdit
			Else
				Return ShowTreeList
			End If
		End Get
	End Property

	Public ReadOnly Property ShowRightUI As Boolean
		Get
			If Settings.MapOnRight Then
				Return ShowMap
			Else
				Return ShowTreeEdit
			End If
		End Get
	End Property

	Public ReadOnly Property LoadingLeftUI As String
		Get
			If Settings.MapOnRight Then
				Return "Loading tree list ..."
			Else
				Return "Loading map view ..."
			End If
		End Get
	End Property

	Public ReadOnly Property LoadingCentreUI As String
		Get
			If Settings.MapOnRight Then
				Return "Loading tree screen ..."
			Else
				Return "Loading tree list ..."
			End If
		End Get
	End Property

	Public ReadOnly Property LoadingRightUI As String
		Get
			If Settings.MapOnRight Then
				Return "Loading map view ..."
			Else
				Return "Loading tree screen ..."
			End If
		End Get
	End Property

#End Region
	''' <summary>
	''' `SelectedTabIndex` is an auto-property that raises nothing itself, so its change notice is
	''' raised here after switching to setup.
	''' </summary>
	Public Sub ShowSetupUsers() Implements IViewModel.ShowSetupUsers
		ShowSetup = True
		SelectedTabIndex = 3
		OnPropertyChanged("SelectedTabIndex")
	End Sub


	Public Property ShowSetup As Boolean
		Get
			Return View = Views.SetUp
		End Get
		Set(value As Boolean)
			If ShowSetup = value Then Exit Property
			If value = True Then
				' The view in use before setup is remembered so that turning setup off returns to
				' it.
				lastViewBeforeSetup = View
				View = Views.SetUp
				' The setup screen is loaded in the background on first entry.
				If _SetupUI Is Nothing Then LoadSetupUI()
			Else
				View = lastViewBeforeSetup
			End If
		End Set
	End Property

	Public ReadOnly Property SetupUI As SetupUI
		Get
			If ShowSetup = True Then
				Return _SetupUI
			End If
			Return Nothing
		End Get
	End Property

	Public Property ShowIssues As Boolean
		Get
			Dim rv As Boolean = View = Views.IssueLogs
			' The issue screen and its view model are built on the first read while in the
			' issue-log view. A status message is shown during the build and cleared afterwards.
			If rv AndAlso _IssueLogUI Is Nothing Then
				SetSynchStatus("Loading issues")
				Try
					_IssueLogUI = New SEIssuesUI With {.DataContext = New SEIssuesVM}
				Catch ex As Exception
					EH.Log(ex)
				End Try
				OnPropertyChanged("IssueLogUI")
				SetSynchStatus("")
			End If
			Return rv
		End Get
		Set(value As Boolean)
			If ShowIssues = value Then Exit Property
			If value = True Then
				View = Views.IssueLogs
			Else
				' Leaving the issue log goes to survey reports if a survey is open, and otherwise
				' to the tree list. `ShowTemplateEdit` uses the same rule.
				If CurrentSurvey IsNot Nothing Then
					View = Views.SurveyReports
				Else
					View = Views.TreeList
				End If
			End If
		End Set
	End Property

	Public Property ShowTemplateEdit As Boolean
		Get
			Dim rv As Boolean = View = Views.TemplateEdit
			' The template editor is created lazily on the first read in its view, and its change
			' notice is raised even if construction failed.
			If rv AndAlso _TemplateEditUI Is Nothing Then
				Try
					_TemplateEditUI = New EditTemplateUI()
				Catch ex As Exception
					EH.Log(ex)
				End Try
				OnPropertyChanged("TemplateEditUI")
			End If
			Return rv
		End Get
		Set(value As Boolean)
			If ShowTemplateEdit = value Then Exit Property
			If value = True Then
				View = Views.TemplateEdit
			Else
				If CurrentSurvey IsNot Nothing Then
					View = Views.SurveyReports
				Else
					View = Views.TreeList
				End If
			End If
		End Set
	End Property

	Public Property ExcelHighlightFields As Boolean
		Get
			Return _ExcelHighlightFields
		End Get
		Set(value As Boolean)
			_ExcelHighlightFields = value
			' The value is kept here and also copied to `ExcelReport.HighlightFields`, so both
			' always hold the last value set.
			ExcelReport.HighlightFields = value
		End Set
	End Property


	Public ReadOnly Property ShowIssueLogs As Boolean
		Get
			' Hidden unless the dynamic property is exactly "1"; it defaults to "0" when the
			' property is absent.
			Return General.DynamicProperty("ShowIssueLogs", "0") = "1"
		End Get
	End Property
	Public ReadOnly Property IssueLogUI As SEIssuesUI
		Get
			Return _IssueLogUI
		End Get
	End Property
	Public ReadOnly Property TemplateEditUI As EditTemplateUI
		Get
			Return _TemplateEditUI
		End Get
	End Property
	Public ReadOnly Property Help As HelpArticleVM
		Get
			' Created on the first read and kept for the life of this view model.
			If _Help Is Nothing Then _Help = New HelpArticleVM
			Return _Help
		End Get
	End Property

	Public ReadOnly Property HelpSearchCommand As RelayCommand
		Get
			Return _HelpSearchCommand
		End Get
	End Property


	Public ReadOnly Property IssueLogsCommand As RelayCommand
		Get
			Return _IssueLogsCommand
		End Get
	End Property

	Public ReadOnly Property NewFeaturesCommand As RelayCommand
		Get
			Return _NewFeaturesCommand
		End Get
	End Property

	Public ReadOnly Property SetupCommand As RelayCommand
		Get
			Return _SetupCommand
		End Get
	End Property

	Private Sub LoadSetupUI()
		' The static flag is per instance and is set before the task is queued. Once set, any
		' later call returns immediately, so at most one load task is started.
		Static IsRunning As Boolean
		If IsRunning Then Exit Sub
		IsRunning = True
		TimedBackgroundWorker.RunTaskAsync("LoadSetupUI", Nothing, AddressOf LoadSetupUI,
			250)
	End Sub

	Public Property SelectedTabIndex As Integer
End Class

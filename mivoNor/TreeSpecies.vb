' Holds the species recorded for a tree and, through the nested Collection, drives the screen used
' to pick, add and create them. Each TreeSpecies stores a species reference, a tree number and a
' quantity, and builds display text from them. The Collection keeps a search string and a filtered
' view of the shared species list; a choice in that view flows through NewSpeciesSpecies into
' OnAddSpecies, which either adds an item or, for a single tree, replaces the one species.
' Re-entry guards (isRefreshingList, Tree.IsLoading) stop changes raised during a list refresh or
' a search reset from starting another add.
Imports System.ComponentModel
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Public Class TreeSpecies
    Inherits DBClasses.DBC_TreeSpecies

#Region " Class Declarations "


    ''' <summary>
    ''' Runs once for the type before first use; each call passes the current stack frame, a
    ''' property name and then Summary (plus, for two of them, a second name), so TreeNo, Quantity
    ''' and Species are each registered against Summary.
    ''' </summary>
    Shared Sub New()
        AddLink(New StackFrame(), "TreeNo", "Summary", "TreeNoID")
        AddLink(New StackFrame(), "Quantity", "Summary", "QuantityInput")
        AddLink(New StackFrame(), "Species", "Summary")
    End Sub

    ''' <summary>
    ''' Backing store for Species; it is created in the constructor over the shared static species
    ''' list and keyed by the SpeciesID field.
    ''' </summary>
    Private _Species As IQItem.ReferenceValue(Of Species)

    Public Property Species As Species
        Get
            Return _Species("Species")
        End Get
        Set(value As Species)
            ' Storing the species goes through the reference wrapper, then the owning tree is
            ' asked to replot, so every species change, including the one made by Collection.Add,
            ' redraws the tree.
            _Species.SetValue(value, "Species")
            Me.Tree.TriggerReplot()
        End Set
    End Property

    ''' <summary>
    ''' Maps the stored numeric TreeNo to its TreeNumber in TreeNos for binding; setting Nothing
    ''' stores 0 rather than leaving the old number.
    ''' </summary>
    Public Property TreeNoID As TreeNumber
        Get
            Return TreeNos.ItemByTreeNo(Me.TreeNo)
        End Get
        Set(value As TreeNumber)
            If value Is Nothing Then
                Me.TreeNo = 0
            Else
                Me.TreeNo = value.TreeNo
            End If
        End Set
    End Property

    ''' <summary>
    ''' When the tree's TreeNo2 value is false, only one choice is offered: a fresh collection
    ''' holding just the tree's own number, so the item can't be assigned another number.
    ''' </summary>
    Public Overrides ReadOnly Property TreeNos As TreeNumber.Collection
        Get
            If Me.Tree.TreeNo2 Then
                Return MyBase.TreeNos
            Else
                Dim r = New TreeNumber.Collection(Me.Tree.TreeNo, Me.Tree.TreeNo2, Me.Tree.TreeNoPrefix)
                r.Add(New TreeNumber(Me.Tree.TreeNo))
                Return r
            End If
        End Get
    End Property

#End Region

#Region " QuantityInput "

    ''' <summary>
    ''' Text wrapper over Quantity for an input box: 0 shows as empty, and empty input clears the
    ''' quantity.
    ''' </summary>
    Public Property QuantityInput As String
        Get
            If Me.Quantity = 0 Then Return ""
            Return Me.Quantity.ToString
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me.Quantity = Nothing
            ElseIf IsNumeric(value) Then
                Me.Quantity = CInt(value)
            End If
            OnPropertyChanged("QuantityInput")
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Empty when no species is set. The tree number prefix is added only when TreeNo is non-zero
    ''' and the tree is a group; e.g. tree number 3 with quantity 4 gives the formatted number, a
    ''' space, the display name and " x 4".
    ''' </summary>
    Public Overrides ReadOnly Property Summary As String
        Get
            Dim result As New StringBuilder
            If Me.Species Is Nothing Then Return ""
            If Me.TreeNo AndAlso Me.Tree.IsGroupOfTrees Then
                Dim treeNoString = mivoNor.Tree.TreeIDToString(TreeNo, Tree.TreeNoPrefix)
                ' A string compares greater than "" only when it has characters, so an empty
                ' formatted number adds nothing, not a lone space.
                If treeNoString > "" Then result.Append(treeNoString & " ")
            End If
            result.Append(Me.Species.DisplayName)

            If Me.Quantity > 0 Then result.Append(" x " & Me.Quantity)
            Return result.ToString
        End Get
    End Property

    ''' <summary>
    ''' Like Summary but with a plain "#" number. The choice of name keys on whether a Latin name
    ''' exists: with one the English name is used, without one the Description is used.
    ''' </summary>
    Public ReadOnly Property SummaryCommon As String
        Get
            Dim result As New StringBuilder
            If Me.Species Is Nothing Then Return ""
            If Me.TreeNo AndAlso Me.Tree.IsGroupOfTrees Then result.Append("#" & Me.TreeNo & " ")
            If Me.Species.SpeciesLatin > "" Then
                result.Append(Me.Species.SpeciesEnglish)
            Else
                result.Append(Me.Species.Description)
            End If
            If Me.Quantity > 0 Then result.Append(" x " & Me.Quantity)
            Return result.ToString
        End Get
    End Property

    ''' <summary>
    ''' Same layout as SummaryCommon, showing the Latin name when there is one and the Description
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property SummaryLatin As String
        Get
            Dim result As New StringBuilder
            If Me.Species Is Nothing Then Return ""
            If Me.TreeNo AndAlso Me.Tree.IsGroupOfTrees Then result.Append("#" & Me.TreeNo & " ")
            If Me.Species.SpeciesLatin > "" Then
                result.Append(Me.Species.SpeciesLatin)
            Else
                result.Append(Me.Species.Description)
            End If
            If Me.Quantity > 0 Then result.Append(" x " & Me.Quantity)
            Return result.ToString
        End Get
    End Property


    ''' <summary>
    ''' The base receives the owning tree, which Species, TreeNos and the summaries all read through
    ''' Me.Tree.
    ''' </summary>
    Sub New(tree As Tree)
        MyBase.New(tree)
        _Species = New IQItem.ReferenceValue(Of Species)(Me, aEStatic.ArbStaticData.Species, "SpeciesID")
    End Sub

    ''' <summary>
    ''' Holds the TreeSpecies of one tree and the state of the add-species form: the tree number to
    ''' add to, the chosen species, the quantity text and the search box.
    ''' </summary>
    Public Class Collection
        Inherits DBClasses.DBC_TreeSpecies.Collection
        Implements IDataErrorInfo

#Region " Class Declarations "

        Public Sub New(tree As Tree)
            MyBase.New(tree)
        End Sub

        ''' <summary>
        ''' Builds the item with its species already set, so adding it also triggers the tree replot
        ''' from the Species setter.
        ''' </summary>
        Public Overloads Sub Add(tree As Tree, item As Species)
            MyBase.Add(New TreeSpecies(tree) With {.Species = item})
        End Sub

        ''' <summary>
        ''' Returns a new collection on the same tree holding the same item objects whose TreeNo
        ''' equals the given number; an unmatched number gives an empty collection.
        ''' </summary>
        Public Shadows Function ByTree(treeNo As Integer) As TreeSpecies.Collection

            Dim r As New TreeSpecies.Collection(Me.Tree)

            For Each s In Me
                If s.TreeNo = treeNo Then r.Add(s)
            Next
            Return r
        End Function

        Public Property ShowSpeciesList As Boolean = False

#End Region

#Region " Add Species "

        ''' <summary>
        ''' Tree number the next added species will get; OnAddSpecies moves it on after each add.
        ''' </summary>
        Private _AddSpeciesTreeNo As Double
        Public Property AddSpeciesTreeNo As Double
            Get
                Return _AddSpeciesTreeNo
            End Get
            Set(value As Double)
                _AddSpeciesTreeNo = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the item's TreeNoID, this looks up in the tree's own TreeNos, and Nothing maps to
        ''' 0.
        ''' </summary>
        Public Property TreeNoID As TreeNumber
            Get
                Return Me.Tree.TreeNos.ItemByTreeNo(AddSpeciesTreeNo)
            End Get
            Set(value As TreeNumber)
                If value Is Nothing Then
                    AddSpeciesTreeNo = 0
                Else
                    AddSpeciesTreeNo = value.TreeNo
                End If
            End Set
        End Property

        Private _NewSpeciesSpecies As Species
        Public Property NewSpeciesSpecies As Species
            Get
                Return _NewSpeciesSpecies
            End Get
            Set(value As Species)
                ' Writes made while SpeciesSearch refreshes the filtered list are dropped, so a
                ' selection lost in the refresh doesn't clear or change the chosen species.
                If isRefreshingList Then Exit Property
                _NewSpeciesSpecies = value
                OnPropertyChanged("NewSpeciesSpecies")
                ' During tree loading the value is only stored and announced; no item is added or
                ' changed.
                If Tree.IsLoading Then Exit Property

                'Make the change in species
                If value IsNot Nothing Then
                    ' Loops backwards so removing an entry doesn't shift the indices still to be
                    ' visited; entries with no species or a species ID of 0 are dropped before
                    ' deciding whether to add.
                    For i = Me.Count - 1 To 0 Step -1
                        If Me(i).Species Is Nothing OrElse Me(i).Species.ID = 0 Then
                            Me.Remove(Me(i))
                        End If
                    Next
                    ' Groups of trees, or an empty list, get a new item; a single tree that
                    ' already has a species instead gets a prompt to replace it, and the search is
                    ' cleared whatever the answer.
                    If Me.Count = 0 Or Me.Tree.IsGroupOfTrees Then
                        OnAddSpecies()
                    Else
                        If Me(0).Species IsNot Nothing AndAlso EH.MsgBox("Change species from " & Me(0).Species.SpeciesEnglish & " to " & value.SpeciesEnglish,
                                                                     MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            Me(0).Species = value
                        End If
                        'Ensure the new species can not be added again
                        SpeciesSearch = ""
                    End If
                    OnPropertyChanged("Species")
                End If

            End Set
        End Property

        Public Property AddSpeciesQuantity As String

        Property AddSpeciesCommand As RelayCommand = New RelayCommand(AddressOf OnAddSpecies)

        ''' <summary>
        ''' Rejects an add with no species chosen and, for groups only, one whose tree number and
        ''' species ID match an item already present. A single tree skips the duplicate check.
        ''' </summary>
        Protected Overrides Sub BeforeAddItem()
            If NewSpeciesSpecies Is Nothing Then Throw New ValidationException("You must specify the species")
            If Not Me.Tree.IsGroupOfTrees Then Exit Sub
            For Each ts In Me
                If ts.TreeNo = AddSpeciesTreeNo And ts.Species.ID = NewSpeciesSpecies.ID Then
                    Throw New ValidationException("You have already added this species of tree")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Called when a species is picked from the common species list. A single tree that already
        ''' has an item just has that item's species replaced.
        ''' </summary>
        Public Sub CommonSpeciesSelected(species As Species)
            If Not Me.Tree.IsGroupOfTrees And Me.Count > 0 Then
                Me(0).Species = species
                Exit Sub
            End If
            EH.DebugLog("NewItem.Species = species")
            ' When there is no pending new item, edit mode is taken off each existing item before
            ' the new item's species is set and it is added.
            If NewItem Is Nothing Then
                For Each sp In Me
                    If sp.IsEditMode Then
                        sp.IsEditMode = False
                    End If
                Next
            End If
            NewItem.Species = species
            EH.DebugLog("AddItem()")
            AddItem(False)
            NewItem.IsNewItem = False
            NewItem.IsEditMode = False
            EH.DebugLog("Done")
        End Sub

        ''' <summary>
        ''' Main add path for the form and AddSpeciesCommand. Any exception, including the
        ''' ValidationException for a missing species, is logged here and goes no further than this
        ''' method.
        ''' </summary>
        Private Sub OnAddSpecies()
            Try
                addingSpecies = True
                Me.Tree.ValidateProperty("NewSpeciesSpecies")
                If NewSpeciesSpecies Is Nothing Then Throw New ValidationException("You must specify the species")

                ' A single tree keeps one item: with one present its species is replaced and none
                ' of the form reset below runs.
                If Not Me.Tree.IsGroupOfTrees And Me.Count > 0 Then
                    Me(0).Species = NewSpeciesSpecies
                    Exit Sub
                End If

                Dim addedItem As New TreeSpecies(Tree)
                addedItem.Species = NewSpeciesSpecies
                ' Quantity text is used only when non-empty and numeric; otherwise the item keeps
                ' its default quantity.
                If Me.AddSpeciesQuantity > "" AndAlso IsNumeric(AddSpeciesQuantity) Then addedItem.Quantity = CInt(AddSpeciesQuantity)
                addedItem.TreeNo = AddSpeciesTreeNo
                ' New items open in edit mode for groups, or when any existing item has a quantity
                ' above 1.
                addedItem.IsEditMode = IsGroupOfTrees
                For Each ts In Me
                    If ts.Quantity > 1 Then addedItem.IsEditMode = True
                Next

                MyBase.Add(addedItem)

                _NewSpeciesSpecies = Nothing ' This is done automatically by triggering a change event
                ' IsLoading is raised while the search is cleared, so a species write reaching the
                ' NewSpeciesSpecies setter meanwhile stops before its add logic.
                Me.Tree.IsLoading = True
                SpeciesSearch = ""
                Me.Tree.IsLoading = False

                'Prepare for the NEXT one 
                addingSpecies = False
                ' The tree is asked for the number to use next, given the current one and this
                ' collection; the backing field is set directly and announced below.
                _AddSpeciesTreeNo = Me.Tree.AddNextTreeNo(Of TreeSpecies)(AddSpeciesTreeNo, Me)
                ' Goes through the setter with Nothing, which raises the change but skips the add
                ' branch.
                NewSpeciesSpecies = Nothing
                AddSpeciesQuantity = ""

                OnPropertyChanged("AddSpeciesTreeNo")
                OnPropertyChanged("TreeNoID")
                OnPropertyChanged("NewSpeciesSpecies")
                OnPropertyChanged("AddSpeciesQuantity")
                OnPropertyChanged("AutoAddSpecies")
            Catch ex As Exception
                EH.Log(ex)
            End Try

        End Sub

#End Region

#Region " If Multiple Items Can Be Added "

        Public Overrides ReadOnly Property MultipleItemsPerTree As Boolean = False

        ''' <summary>
        ''' Single trees add at once on selection; groups don't.
        ''' </summary>
        Public ReadOnly Property AutoAddSpecies As Boolean
            Get
                If Me.Tree.IsGroupOfTrees Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

#End Region

#Region " Common Species Searching "

        Public Property SpeciesSearch As String
            Get
                ' In Visual Basic, Nothing equals "", so this turns a Nothing field into an empty
                ' string and the getter never returns Nothing, keeping the Length call below from
                ' failing.
                If _SpeciesSearch = "" Then _SpeciesSearch = ""
                Return _SpeciesSearch
            End Get
            Set(value As String)
                ' Setting the same text again does nothing, which stops binding loops.
                If _SpeciesSearch = value Then Exit Property

                _SpeciesSearch = value

                OnPropertyChanged("SpeciesSearch")
                ' The chosen species is cleared and the view refiltered while isRefreshingList is
                ' set, so selection writes raised by the refresh are ignored by NewSpeciesSpecies.
                isRefreshingList = True
                _NewSpeciesSpecies = Nothing
                OnPropertyChanged("NewSpeciesSpecies")
                ListSpecies.Refresh()
                isRefreshingList = False
                ' The result list shows only while there is search text.
                ShowSpeciesList = SpeciesSearch.Length > 0
                OnPropertyChanged("ShowSpeciesList")
                If ArbDBStatic.Settings.ShowAddSpecies Then OnPropertyChanged("ShowAddNewSpecies")
            End Set
        End Property

#Region " Add New Species "

        ''' <summary>
        ''' True only when the setting allows it, the search is longer than 5 characters and nothing
        ''' matches; e.g. a 7-letter search with no match gives True, while a 3-letter one always
        ''' gives False.
        ''' </summary>
        Public ReadOnly Property ShowAddNewSpecies As Boolean
            Get
                Return ArbDBStatic.Settings.ShowAddSpecies AndAlso
                        Not String.IsNullOrEmpty(SpeciesSearch) AndAlso
                        SpeciesSearch.Length > 5 AndAlso
                        ListSpecies.Count = 0
            End Get
        End Property

        ''' <summary>
        ''' Built once over the shared static species list and cached; later calls return the same
        ''' view, and Refresh reapplies SurveyFilter.
        ''' </summary>
        Public ReadOnly Property ListSpecies As ListCollectionView
            Get
                If _listSpecies Is Nothing Then
                    _listSpecies = New ListCollectionView(aEStatic.ArbStaticData.Species)
                    _listSpecies.Filter = AddressOf SurveyFilter
                End If
                Return _listSpecies
            End Get
        End Property

        ''' <summary>
        ''' Excludes non-species and deleted entries, keeps everything when the search is blank, and
        ''' otherwise matches the search as a case-insensitive substring of the English or Latin
        ''' name; e.g. "ACER" matches a Latin name starting "Acer".
        ''' </summary>
        Private Function SurveyFilter(item As Object) As Boolean
            If item Is Nothing Then Return False
            Dim spp = TryCast(item, Species)
            If spp Is Nothing Then Return False
            If spp.IsDeleted Then Return False
            If String.IsNullOrWhiteSpace(SpeciesSearch) Then Return True
            If spp.SpeciesEnglish.ToLower.Contains(SpeciesSearch.ToLower) Then Return True
            If spp.SpeciesLatin.ToLower.Contains(SpeciesSearch.ToLower) Then Return True
            Return False
        End Function

#End Region


#End Region

#Region " TreeNoID "

        ''' <summary>
        ''' Joins each item's Summary with single spaces and trims the ends, so items with empty
        ''' summaries leave no stray space at either end.
        ''' </summary>
        Public ReadOnly Property Summary As String
            Get
                Dim result As New StringBuilder
                For Each ts In Me
                    result.Append(ts.Summary & " ")
                Next
                Return result.ToString.Trim
            End Get
        End Property

#End Region

#Region " Data Validation "

        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Only "Summary" is checked. For groups the first species met twice gives an "recorded
        ''' twice" message; otherwise the result of the required-species check is returned, taking
        ''' the tree's removed state into account.
        ''' </summary>
        Private ReadOnly Property DataErrorItem(columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case "Summary"
                        If IsGroupOfTrees Then
                            Dim speciesList As New List(Of Species)
                            For Each sp In Me
                                If sp.Species IsNot Nothing Then
                                    ' Contains uses the Species' equality, so two items holding
                                    ' equal species objects count as a repeat.
                                    If speciesList.Contains(sp.Species) Then
                                        Return sp.Species.ToString & " recorded twice"
                                    End If
                                    speciesList.Add(sp.Species)
                                End If
                            Next

                        End If
                        If (Me.Tree IsNot Nothing AndAlso Me.Tree.IsTree) Then Return IQItem.ValidateRequired(Field.Species, "Species", Summary, Me.Tree.IsRemoved)
                        Return IQItem.ValidateRequired(Field.Species, "Species", Summary, Me.Tree.IsRemoved)
                End Select
                Return String.Empty
            End Get
        End Property

#End Region

#Region " Adding a New Tree Species "

        ''' <summary>
        ''' A pending new item counts as having data once its species is set.
        ''' </summary>
        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            Return NewItem.Species IsNot Nothing
        End Function

        Protected Overrides Function GetNewItem() As TreeSpecies
            Return New TreeSpecies(Me.Tree)
        End Function

#End Region

#Region " Events "

        ''' <summary>
        ''' Subscribes to each added item so a change to its Summary is re-raised as this
        ''' collection's Summary.
        ''' </summary>
        Private Sub Collection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles Me.CollectionChanged
            If e.NewItems Is Nothing = False Then
                For Each item As TreeSpecies In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf Item_PropertyChanged
                Next
            End If
        End Sub

#End Region

#Region " New Species Create Form "

        Public ReadOnly Property ShowNewSpeciesInput As Boolean

        ''' <summary>
        ''' First press opens the create form, prefilled with the search text as the botanical name.
        ''' Second press builds the species from the form, adds it to the shared static list and
        ''' saves the static data, then hides and clears the form.
        ''' </summary>
        ReadOnly Property AddNewSpeciesCommand As RelayCommand = New RelayCommand(Sub()
                                                                             If Not ShowNewSpeciesInput Then
                                                                                 'First time pressing sets up the form
                                                                                 _ShowNewSpeciesInput = True
                                                                                 NewSpeciesBotanicalName = SpeciesSearch
                                                                                 NewSpeciesCommonName = ""
                                                                                 OnPropertyChanged("NewSpeciesBotanicalName")
                                                                                 OnPropertyChanged("NewSpeciesCommonName")
                                                                                 OnPropertyChanged("ShowNewSpeciesInput")
                                                                             Else
                                                                                 'Second time would create the Species
                                                                                 Dim newSpp As New Species
                                                                                 newSpp.SpeciesLatin = NewSpeciesBotanicalName
                                                                                 newSpp.SpeciesEnglish = NewSpeciesCommonName
                                                                                 ' With no common name entered, the botanical name is
                                                                                 ' used for it as well.
                                                                                 If String.IsNullOrEmpty(newSpp.SpeciesEnglish) Then newSpp.SpeciesEnglish = NewSpeciesBotanicalName
                                                                                 aEStatic.ArbStaticData.Species.Add(newSpp)
                                                                                 XmlDataFile.SaveStatic(ArbDBStatic.Ref)

                                                                                 'Hide the form
                                                                                 _ShowNewSpeciesInput = False
                                                                                 OnPropertyChanged("ShowNewSpeciesInput")

                                                                                 'Clear the form
                                                                                 NewSpeciesCommonName = ""
                                                                                 NewSpeciesBotanicalName = ""
                                                                                 OnPropertyChanged("NewSpeciesBotanicalName")
                                                                                 OnPropertyChanged("NewSpeciesCommonName")

                                                                                 If newSpp IsNot Nothing Then
                                                                                     ListSpecies.Refresh()
                                                                                     ' The new species is selected on the current
                                                                                     ' survey's current tree, which may be a different
                                                                                     ' collection from this one, and the survey's common
                                                                                     ' species are then recalculated.
                                                                                     Survey.CurrentSurvey.CurrentTree.Species.CommonSpeciesSelected(newSpp)
                                                                                     Survey.CurrentSurvey.RecalculateCommonSpecies()
                                                                                 End If
                                                                             End If
                                                                         End Sub)


        ''' <summary>
        ''' Hides the create form; the typed names are kept until the next first press resets them.
        ''' </summary>
        ReadOnly Property DeleteNewSpeciesCommand As RelayCommand = New RelayCommand(Sub()
                                                                                _ShowNewSpeciesInput = False
                                                                                OnPropertyChanged("ShowNewSpeciesInput")
                                                                            End Sub)

        ''' <summary>
        ''' Exchanges the botanical and common name fields and announces both, for names typed into
        ''' the wrong box.
        ''' </summary>
        ReadOnly Property SwapCommand As RelayCommand = New RelayCommand(Sub()
                                                                    Dim bot As String = NewSpeciesBotanicalName
                                                                    Dim com As String = NewSpeciesCommonName
                                                                    NewSpeciesCommonName = bot
                                                                    NewSpeciesBotanicalName = com
                                                                    OnPropertyChanged("NewSpeciesBotanicalName")
                                                                    OnPropertyChanged("NewSpeciesCommonName")
                                                                End Sub)

        ''' <summary>
        ''' Set only for the duration of a list refresh in SpeciesSearch, and read by
        ''' NewSpeciesSpecies.
        ''' </summary>
        Private isRefreshingList As Boolean
        Private _listSpecies As ListCollectionView
        Private addingSpecies As Boolean

#End Region


        Private _SpeciesSearch As String = ""
        Public Property NewSpeciesBotanicalName As String
        Public Property NewSpeciesCommonName As String

        ''' <summary>
        ''' Goes through the SpeciesSearch setter, so the view refilters and the chosen species and
        ''' list visibility reset.
        ''' </summary>
        ReadOnly Property SpeciesSearchClearCommand As RelayCommand = New RelayCommand(Sub()
                                                                                   SpeciesSearch = ""
                                                                               End Sub)

        ''' <summary>
        ''' Only Summary is forwarded, since the collection's Summary and its validation of
        ''' "Summary" are built from the items' summaries.
        ''' </summary>
        Private Sub Item_PropertyChanged(s1 As Object, e1 As PropertyChangedEventArgs)
            If e1.PropertyName = "Summary" Then OnPropertyChanged("Summary")
        End Sub
    End Class

End Class

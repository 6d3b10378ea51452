''' <summary>
''' An observable list of child records that belong to a site, tree, survey, work entry or
''' application, and that keeps a blank "new item" ready for data entry. Subclasses supply the blank
''' through GetNewItem and decide through NewItemHasData when edits to it count as real data. When
''' they do, AddItem(True) puts the blank into the list, and the next read of NewItem makes a fresh
''' one. CollectionChanged hooks each member's Delete and PropertyChanged events, so deleting a
''' record or entering edit mode flows back into the list's HasMultipleRecords flag and its
''' one-item-in-edit-mode rule.
''' </summary>
Public MustInherit Class TreeItemCollection(Of T As BaseItem)
    Inherits ObjectModel.ObservableCollection(Of T)
    Implements ComponentModel.INotifyPropertyChanged
    Implements IQItem.ItemIDCollection(Of T)

    ''' <summary>
    ''' With a Site parent, Tree stays Nothing, so IsGroupOfTrees is always False for such lists.
    ''' </summary>
    Public Sub New(ByVal parent As Site)
        MyBase.New()

        Me._Site = parent

    End Sub
    Public ReadOnly Property Site As Site
        Get
            Return _Site
        End Get
    End Property
    Private _Site As Site
    Public Sub New(ByVal parent As Tree)
        MyBase.New()

        Me._Tree = parent

    End Sub
    Public ReadOnly Property Tree As Tree
        Get
            Return _Tree
        End Get
    End Property
    Private _Tree As Tree
    ''' <summary>
    ''' The survey, work and application constructors also take the parent's Tree when the parent is
    ''' not Nothing, so that IsGroupOfTrees and the Tree link on new items still work.
    ''' </summary>
    Public Sub New(ByVal parent As TreeSurvey)
        MyBase.New()

        If parent IsNot Nothing Then _Tree = parent.Tree
        Me._TreeSurvey = parent

    End Sub
    Public ReadOnly Property TreeSurvey As TreeSurvey
        Get
            Return _TreeSurvey
        End Get
    End Property
    Private _TreeSurvey As TreeSurvey
    Public Sub New(ByVal parent As TreeWork)
        MyBase.New()

        If parent IsNot Nothing Then _Tree = parent.Tree
        Me._TreeWork = parent

    End Sub
    Public ReadOnly Property TreeWork As TreeWork
        Get
            Return _TreeWork
        End Get
    End Property
    Private _TreeWork As TreeWork
    Public Sub New(ByVal parent As TPOApplication)
        MyBase.New()

        If parent IsNot Nothing Then _Tree = parent.Tree
        Me._TPOApplication = parent

    End Sub
    Public ReadOnly Property TPOApplication As TPOApplication
        Get
            Return _TPOApplication
        End Get
    End Property
    Private _TPOApplication As TPOApplication

    Private _hasMultipleRecords As Boolean
    ''' <summary>
    ''' The getter forces True when any record exists and MultipleItemsPerTree is set, or when there
    ''' are two or more records. Only otherwise does it fall back to the stored flag. For example,
    ''' with MultipleItemsPerTree False, one record and the flag False, it returns False.
    ''' </summary>
    Public Property HasMultipleRecords As Boolean
        Get
            If Me.Count > 0 And MultipleItemsPerTree Then Return True
            If Me.Count > 1 Then Return True

            Return _hasMultipleRecords
        End Get
        Set(value As Boolean)
            ' Notifications go out only on a real change, and ShowMultipleRecords is notified too
            ' because it depends on this value.
            If _hasMultipleRecords = value Then Exit Property

            _hasMultipleRecords = value

            OnPropertyChanged("HasMultipleRecords")
            OnPropertyChanged("ShowMultipleRecords")
        End Set
    End Property
    Public Overridable ReadOnly Property CloneProperties As String()
        Get
            Return _CloneProperties
        End Get
    End Property
    Private _CloneProperties As String()
    Public Overridable ReadOnly Property CloneExcludeProperties As String()
        Get
            Return _CloneExcludeProperties
        End Get
    End Property
    Private _CloneExcludeProperties As String()

    ''' <summary>
    ''' Handlers are detached from removed items and attached to added ones, so only current members
    ''' can raise ItemDeleted or the edit-mode rule. The stored flag is then reset from the count
    ''' alone, which overwrites any value set by hand.
    ''' </summary>
    Private Sub Collection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged

        If e.OldItems IsNot Nothing Then
            For Each oldItem As T In e.OldItems
                RemoveHandler oldItem.Delete, AddressOf ItemDeleted
                RemoveHandler oldItem.PropertyChanged, AddressOf Item_EditModeChanged
            Next
        End If
        If e.NewItems IsNot Nothing Then
            For Each newItem As T In e.NewItems
                AddHandler newItem.Delete, AddressOf ItemDeleted
                AddHandler newItem.PropertyChanged, AddressOf Item_EditModeChanged

            Next
        End If

        If Me.Count > 1 Then
            HasMultipleRecords = True
        Else
            HasMultipleRecords = False
        End If

    End Sub
    ''' <summary>
    ''' Only one item may be in edit mode at a time. When one switches on, every other item is
    ''' switched off, and NewItem is re-announced so the view can show or hide the blank.
    ''' </summary>
    Private Sub Item_EditModeChanged(sender1 As Object, e1 As ComponentModel.PropertyChangedEventArgs)
        If e1.PropertyName <> "IsEditMode" Then Exit Sub
        If CType(sender1, T).IsEditMode = False Then Exit Sub
        For Each item As T In Me
            If item Is sender1 Then Continue For
            item.IsEditMode = False
        Next
        OnPropertyChanged("NewItem")
    End Sub
    Protected Overridable ReadOnly Property IsGroupOfTrees As Boolean
        Get
            ' A list with no Tree, such as a site list, is never treated as a group of trees.
            If Tree Is Nothing Then Return False
            Return Tree.IsGroupOfTrees
        End Get
    End Property
    Public Overridable ReadOnly Property HasSpecificNumberedItems As Boolean = False
    Public ReadOnly Property ShowAddMoreButton As Boolean
        Get
            ' The button shows for list mode, for groups of trees, for any record when several per
            ' tree are allowed, or whenever several are expected.
            If HasMultipleRecords Then Return True
            If IsGroupOfTrees Then Return True
            If Me.Count > 0 AndAlso MultipleItemsPerTree Then Return True

            If ExpectMultipleItemsPerTree Then Return True

            Return False
        End Get
    End Property
    Protected Overridable ReadOnly Property StopNow As Boolean
    Public Overridable ReadOnly Property MultipleItemsPerTree As Boolean = True
    Public Overridable ReadOnly Property ExpectMultipleItemsPerTree As Boolean = True
    Public ReadOnly Property ShowMultipleRecords As Boolean
        Get
            If Me.Count > 1 Then Return True
            If IsGroupOfTrees Then Return True
            If Me.Count > 0 And ExpectMultipleItemsPerTree Then Return True
            ' Nothing as a Date is its default value, so this is True once any manual add has been
            ' recorded.
            If Me.Count > 0 And LastManualAddItem > Nothing Then Return True

            Return False
        End Get
    End Property

    Protected WithEvents _newItem As T
    Public ReadOnly Property NewItem As T
        Get
            ' With no blank pending, no blank is offered while an existing record is being edited.
            If _newItem Is Nothing Then
                For Each item As T In Me
                    If item.IsEditMode Then Return Nothing
                Next
            End If

            If _newItem Is Nothing Then
                ' A single record is reused as the editing target only for lists that hold one
                ' record per tree. That needs no recent manual add (none in the last five minutes)
                ' or MultipleItemsPerTree False, no multiple items expected, and not a group of
                ' trees.
                If Me.Count = 1 AndAlso ((LastManualAddItem < Now.AddMinutes(-5) Or Not MultipleItemsPerTree) AndAlso Not (IsGroupOfTrees And HasSpecificNumberedItems) AndAlso Not ExpectMultipleItemsPerTree) AndAlso Not IsGroupOfTrees Then
                    _newItem = Me.Items(0)
                End If
            End If

            If _newItem Is Nothing Then
                ' A fresh blank starts in edit mode and is linked to this list's parent according
                ' to its item kind, so that it can later be added without further setup.
                _newItem = GetNewItem()
                _newItem.IsNewItem = True
                _newItem.IsEditMode = True
                If TypeOf _newItem Is TreeSurveyItem Then
                    DirectCast(DirectCast(_newItem, Object), TreeSurveyItem).TreeSurvey = Me.TreeSurvey
                ElseIf TypeOf _newItem Is TreeItem Then
                    DirectCast(DirectCast(_newItem, Object), TreeItem).Tree = Me.Tree
                ElseIf TypeOf _newItem Is SiteItem Then
                    DirectCast(DirectCast(_newItem, Object), SiteItem).Site = Me.Site
                End If
            End If

            Return _newItem
        End Get
    End Property

    ''' <summary>
    ''' Copies each public readable and writable property from source to target by reflection. Guid
    ''' properties, comment collections, commands and excluded names are skipped, and when
    ''' CloneProperties is set, only the names it lists are copied. Errors are caught per property
    ''' so that the remaining properties still get copied.
    ''' </summary>
    Protected Overridable Sub Clone(ByVal source As T, ByVal target As T)
        Try
            If target Is Nothing Then Exit Sub
            ' The flag stops NewItem_PropertyChanged from treating copied values as user input and
            ' auto-adding the target.
            isCloning = True

            For Each propertyInfo As Reflection.PropertyInfo In source.GetType.GetProperties
                Try
                    If propertyInfo.PropertyType Is GetType(Guid) Then Continue For
                    If propertyInfo.PropertyType Is GetType(TreeComment.Collection) Then Continue For
                    If CloneExcludeProperties IsNot Nothing AndAlso CloneExcludeProperties.Contains(propertyInfo.Name) Then Continue For
                    If CloneProperties IsNot Nothing AndAlso Not CloneProperties.Contains(propertyInfo.Name) Then Continue For
                    If propertyInfo.CanRead AndAlso propertyInfo.CanWrite AndAlso Not propertyInfo.PropertyType Is GetType(RelayCommand) Then propertyInfo.SetValue(target, propertyInfo.GetValue(source))
                Catch ex As Exception
                    Stop
                End Try
            Next
        Finally
            isCloning = False
        End Try
    End Sub
    Private Sub SetCurrentItem(ByVal value As T)
        For Each item As T In Me
            ' Marks exactly one item as current; passing Nothing clears the mark on every item.
            item.IsCurrentItem = item Is value
        Next
    End Sub
    Protected Overridable Sub CleanNewItem(ByVal item As T)

    End Sub
    Private isCloning As Boolean
    Protected _NewItem_IsDirty As Boolean
    ''' <summary>
    ''' Bound through WithEvents, so only the current blank item is watched. Derived, state and
    ''' parent-link properties are ignored. Any other change marks the blank dirty, and once the
    ''' subclass says it holds data, it is added automatically.
    ''' </summary>
    Private Sub NewItem_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _newItem.PropertyChanged

        Try
            If isCloning Then Exit Sub

            Select Case e.PropertyName
                Case "Summary"
                    Exit Sub
                Case "TreeNos", "TreeNosForDiameter"
                    Exit Sub
                Case "IsEditMode"
                    Exit Sub
                Case "IsNotEditMode"
                    Exit Sub
                Case "IsNewItem"
                    Exit Sub
                Case "Tree"
                    Exit Sub
            End Select

            _NewItem_IsDirty = True

            If NewItemHasData(e) = True Then
                AddItem(True)
            End If

        Catch ex As Exception
            EH.Log(ex)
        End Try

    End Sub

    Protected MustOverride Function GetNewItem() As T
    Protected MustOverride Function NewItemHasData(ByVal e As ComponentModel.PropertyChangedEventArgs) As Boolean
    ''' <summary>
    ''' Clearing edit mode on every item does not raise NewItem, since Item_EditModeChanged acts
    ''' only when an item switches on.
    ''' </summary>
    Public Sub Initialise()
        For Each item As T In Me
            item.IsEditMode = False
        Next
    End Sub
    ''' <summary>
    ''' The command always performs a manual add, and AddItemCommand2 returns this same instance.
    ''' </summary>
    Public ReadOnly Property AddItemCommand As RelayCommand = New RelayCommand(Sub() AddItem(False))
    Public ReadOnly Property AddItemCommand2 As RelayCommand
        Get
            Return AddItemCommand
        End Get
    End Property
    Public Shared Property AddItemName As String
    Public addingItem As Boolean

    ''' <summary>
    ''' Calling with auto True means the blank gained data and must join the list. Calling with auto
    ''' False is the user asking for another record.
    ''' </summary>
    Protected Sub AddItem(Optional ByVal auto As Boolean = False)
        Try
            If auto = False Then LastManualAddItem = Now
            ' The first manual add on a single-record list, outside a group of trees, only
            ' switches the list into multi-record mode and creates nothing.
            If HasMultipleRecords = False AndAlso auto = False AndAlso Not IsGroupOfTrees Then
                HasMultipleRecords = True
            Else

                If IsGroupOfTrees Then HasMultipleRecords = True

                If auto = True Then
                    ' The blank is inserted only if it is not already a member, so repeated
                    ' property changes on it add it once.
                    If Me.Count = 0 OrElse Contains(_newItem) = False Then
                        WhileAddingItem()
                        _newItem.IsNewItem = True
                    End If

                Else
                    ' A manual add closes the current blank and all editing, then starts a new
                    ' blank. That blank is not linked to a parent here, unlike one built by the
                    ' NewItem getter.
                    If _newItem IsNot Nothing AndAlso _newItem.IsNewItem Then _newItem.IsNewItem = False
                    For Each item As T In Me
                        If item.IsEditMode Then item.IsEditMode = False
                    Next

                    _newItem = GetNewItem()
                    _newItem.IsNewItem = True

                    OnPropertyChanged("NewItem")
                End If


                OnPropertyChanged("Summary")
                AfterAddItem(auto)

            End If

            If auto = False Then
                If IsGroupOfTrees = True Then
                    If TypeOf NewItem Is TreeItem Then
                        DirectCast(DirectCast(NewItem, Object), TreeItem).InputIsFocussed = True
                    End If
                End If
            End If

            ' The new or just-added blank starts out clean.
            _NewItem_IsDirty = False

            OnPropertyChanged("ShowAddMoreButton")
            OnPropertyChanged("ShowMultipleRecords")

        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Public Overridable Sub Sort()
    End Sub

    Protected LastManualAddItem As Date
    Protected Overridable Sub BeforeAddItem()

    End Sub
    ''' <summary>
    ''' Reading NewItem here may create the blank if none exists. Minimum-value survey items go
    ''' first; everything else is appended and then passed to the overridable Sort.
    ''' </summary>
    Protected Overridable Sub WhileAddingItem()
        addingItem = True

        If Not Contains(NewItem) AndAlso NewItem IsNot Nothing Then
            If TypeOf NewItem Is TreeSurveyNumberValueItem AndAlso DirectCast(DirectCast(NewItem, Object), TreeSurveyNumberValueItem).IsMin Then
                Insert(0, NewItem)
            Else
                Add(NewItem)
                Sort()
            End If
        End If

        addingItem = False
    End Sub
    Protected Overridable Sub AfterAddItem(ByVal auto As Boolean)

    End Sub
    ''' <summary>
    ''' A deleted item leaves the list, and its XML node is detached from its parent node so that it
    ''' disappears from the stored document as well.
    ''' </summary>
    Private Sub ItemDeleted(ByVal sender As Object, ByVal e As EventArgs)
        If Contains(TryCast(sender, T)) Then Remove(TryCast(sender, T))

        ' Logic for removing the HasMoreRecords
        If Me.Count = 1 Then
            ' With one record left, a group of trees keeps list mode, while other lists leave it.
            ' With none left, every list leaves it.
            If HasMultipleRecords Then If Not IsGroupOfTrees Then HasMultipleRecords = False
        ElseIf Me.Count <= 1 AndAlso HasMultipleRecords Then
            HasMultipleRecords = False

        End If

        If TypeOf sender Is T Then
            Dim senderItem As T = TryCast(sender, T)
            If senderItem IsNot Nothing Then
                If senderItem.xmlNode IsNot Nothing AndAlso senderItem.xmlNode.ParentNode IsNot Nothing Then
                    senderItem.xmlNode.ParentNode.RemoveChild(senderItem.xmlNode)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' With no name given, CallerMemberName supplies the name of the calling member.
    ''' </summary>
    Public Sub OnPropertyChanged(<System.Runtime.CompilerServices.CallerMemberName()> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' A linear search that returns the first item with a matching ID, or Nothing if none matches.
    ''' </summary>
    Public Function ItemByID(ByVal id As Integer) As T Implements IQItem.ItemIDCollection(Of T).ItemByID
        For Each item As T In Me
            If item.ID = id Then Return item
        Next
        Return Nothing
    End Function
    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

End Class

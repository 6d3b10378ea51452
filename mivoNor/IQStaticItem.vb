' Defines an abstract lookup item identified by a user-assigned Key and shown by its Description,
' and a generic collection that manages such items. When an item is added, the collection links
' the item back to itself and watches its PropertyChanged event, so at most one item stays flagged
' as default as flags change. The items' sort commands use that link to move themselves within the
' collection and then renumber SortOrder through the collection's SortNumbers. The collection's
' Merge overloads match incoming records by ID, then by key or description. They record each item
' they touch, so MergeDelete can afterwards remove local items that were not matched.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Data
Imports mivoNor.XmlDataFile
''' <summary>
''' Derived types must supply the XML group name, Prefix, Description and Key; everything else has a
''' usable default here.
''' </summary>
Public MustInherit Class IQStaticItem
    Inherits IQItem

    ''' <summary>
    ''' static items need a user allocated Key, to uniquely identify that item.
    ''' The user is prevented from duplicating this key when registering that item with iQTree. 
    ''' (This item would normally 'elsewhere' be the primary key on the table) 
    ''' This is so that rows in various tables can be more easily and more conveniently identified.
    ''' In many classes (eg tblRisk) there is a column (ie a field) called Rec, which refers to a row in this table.
    ''' This row is 'known as' the Key. 
    ''' Although Rec/Key (occasionally called RecType, but this is confusing and not used) are very similar to an index,  
    ''' Rec/Key should refer to a row which has more meaning to the user. The developer, if necessary, can hard code the Keys.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
    End Sub

    Public MustOverride ReadOnly Property XMLGroupName As String
    ''' <summary>
    ''' The XML element names default to "Item" and "Key" and can be overridden per derived type.
    ''' </summary>
    Public Overridable ReadOnly Property XMLItemName As String = "Item"
    Public Overridable ReadOnly Property XMLKey As String = "Key"
    Public Property XLDesc As String
    Public MustOverride ReadOnly Property Prefix As String
    Public MustOverride Property Description As String
    Public MustOverride Property Key As String
    Public Overridable Property IsDefault As Boolean
    Public Overridable Property IsDeleted As Boolean
    Public Overridable ReadOnly Property DoNotSave As Boolean = False
    Public Overridable ReadOnly Property SpecificProperties As XMLProperty.Collection
    ''' <summary>
    ''' An item with a Nothing or empty Description counts as empty, unless a derived type redefines
    ''' this.
    ''' </summary>
    Public Overridable ReadOnly Property IsEmpty As Boolean
        Get
            Return String.IsNullOrEmpty(Description)
        End Get
    End Property
    Public Overridable Property SortOrder As Integer?

    ''' <summary>
    ''' Set by Collection.OnCollectionChanged when this item is added and cleared when it is
    ''' removed; while it is Nothing, both sort commands do nothing.
    ''' </summary>
    Private ParentCollection As IList

    Public ReadOnly Property SortDownCommand As RelayCommand
        Get
            ' The command is created on first access and cached. It moves the item one place later
            ' by removing it and reinserting it at its old index plus one: at index 1 in a
            ' four-item list it goes back in at index 2. The last item exits early, so the insert
            ' index never exceeds the count.
            If _SortDownCommand Is Nothing Then _SortDownCommand = New RelayCommand(Sub()
                                                                                         If ParentCollection Is Nothing Then Exit Sub
                                                                                         If ParentCollection.Count = 0 Then Exit Sub
                                                                                         Dim l = ParentCollection
                                                                                         If l.Item(l.Count - 1) Is Me Then Exit Sub
                                                                                         Dim i As Integer
                                                                                         ' Finds the item's position by reference identity
                                                                                         ' (Is), not by Equals.
                                                                                         For j = 0 To l.Count - 1
                                                                                             If l.Item(j) Is Me Then
                                                                                                 i = j
                                                                                                 Exit For
                                                                                             End If
                                                                                         Next
                                                                                         l.Remove(Me)
                                                                                         l.Insert(i + 1, Me)
                                                                                         ' The renumbering is looked up by name on the list's
                                                                                         ' runtime type, so the parent must expose a public
                                                                                         ' parameterless SortNumbers, as Collection(Of T)
                                                                                         ' does; renaming that method breaks both commands.
                                                                                         Dim m = l.GetType.GetMethod("SortNumbers")
                                                                                         m.Invoke(l, Nothing)

                                                                                     End Sub)
            Return _SortDownCommand
        End Get
    End Property
    Dim _SortDownCommand As RelayCommand
    Public ReadOnly Property SortUpCommand As RelayCommand
        Get
            ' The mirror of SortDownCommand: the item is reinserted at its old index minus one, so
            ' index 2 becomes index 1. The first item exits early, so the index never goes below
            ' zero.
            If _SortUpCommand Is Nothing Then _SortUpCommand = New RelayCommand(Sub()
                                                                                    If ParentCollection Is Nothing Then Exit Sub
                                                                                    If ParentCollection.Count = 0 Then Exit Sub
                                                                                    Dim l = ParentCollection
                                                                                    If l.Item(0) Is Me Then Exit Sub
                                                                                    Dim i As Integer
                                                                                    For j = 0 To l.Count - 1
                                                                                        If l.Item(j) Is Me Then
                                                                                            i = j
                                                                                            Exit For
                                                                                        End If
                                                                                    Next
                                                                                    l.Remove(Me)
                                                                                    l.Insert(i - 1, Me)
                                                                                    Dim m = l.GetType.GetMethod("SortNumbers")
                                                                                    m.Invoke(l, Nothing)

                                                                                End Sub)
            Return _SortUpCommand
        End Get
    End Property
    Dim _SortUpCommand As RelayCommand

    ''' <summary>
    ''' Returns Description, so default text displays of the item show its description.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Description
    End Function
#Region "Linq"
    Public Property ReferenceCollection As IEnumerable(Of IQStaticItem)

#End Region
    ''' <summary>
    ''' The New constraint lets ItemByKey and Merge create blank items of T with
    ''' Activator.CreateInstance.
    ''' </summary>
    Public Class Collection(Of T As {IQStaticItem, New})
        Inherits IQItem.Collection(Of T)
        Implements IQItem.ItemIDCollection(Of T)

        ''' <summary>
        ''' Explicit interface implementation that forwards to the inherited ItemByID.
        ''' </summary>
        Private Function ItemIDCollection_ItemByID(id As Integer) As T Implements IQItem.ItemIDCollection(Of T).ItemByID
            Return ItemByID(id)
        End Function

        ''' <summary>
        ''' flags that this object list was returned by the server and can be re-synchronised
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property IsUnSynchronised As Boolean
            Get
                ' Any item with ID 0 has not yet received a server ID, so the whole list counts as
                ' unsynchronised; an empty collection returns False.
                For Each i In Me
                    If i.ID = 0 Then Return True
                Next
                Return False
            End Get
        End Property


        ''' <summary>
        ''' Optionally, allow the actual ID value of the object to be reset by the server
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Property CanResetIDs As Boolean = False
        ''' <summary>
        ''' When a derived collection sets this to True, a key miss in ItemByKey returns a new blank
        ''' item instead of Nothing; that item is not added to the collection.
        ''' </summary>
        Protected Overridable Property ItemByKeyReturnsValue As Boolean = False

        Private _SupressNotify As Boolean
        Private newItems As New List(Of T)
        Private oldItems As New List(Of T)
        Public Property SupressNotify As Boolean
            Get
                Return _SupressNotify
            End Get
            Set(value As Boolean)
                ' Setting the value it already has does nothing. Switching back to False raises
                ' PropertyChanged with an empty name, which WPF treats as a change to every
                ' property.
                If _SupressNotify = value Then Exit Property
                _SupressNotify = value
                If value = False Then OnPropertyChanged("")
            End Set
        End Property

        ''' <summary>
        ''' The base class raises the change first. Each added item is then pointed at this
        ''' collection, and if it arrives flagged as default the other defaults are cleared. Removed
        ''' items are unlinked and unsubscribed, so they no longer affect this collection.
        ''' </summary>
        Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
            MyBase.OnCollectionChanged(e)
            If Not e.NewItems Is Nothing Then
                For Each o In e.NewItems
                    Dim itm = CType(o, T)
                    itm.ParentCollection = Me
                    ClearOtherDefaults(itm)

                    AddHandler itm.PropertyChanged, AddressOf OnItemPropertyChanged
                Next
            End If

            If Not e.OldItems Is Nothing Then
                For Each o In e.OldItems
                    CType(o, T).ParentCollection = Nothing
                    RemoveHandler CType(o, T).PropertyChanged, AddressOf OnItemPropertyChanged
                Next
            End If

        End Sub

        ''' <summary>
        ''' Only an IsDefault change to True does anything here. Clearing the other items raises
        ''' their own False changes, which this handler ignores, so there is no recursion.
        ''' </summary>
        Private Sub OnItemPropertyChanged(sender1 As Object, e1 As PropertyChangedEventArgs)
            If e1.PropertyName = "IsDefault" Then
                Dim itm = CType(sender1, T)
                If itm.IsDefault Then ClearOtherDefaults(itm)
            End If
        End Sub


        Private Sub ClearOtherDefaults(item As T)
            If item.IsDefault = False Then Exit Sub
            For Each i In Me
                If i Is item Then Continue For
                If i.IsDefault = True Then i.IsDefault = False

            Next
        End Sub

        ''' <summary>
        ''' The first item flagged IsDefault wins. Otherwise an item whose Key is "-" is returned,
        ''' and Nothing if neither exists.
        ''' </summary>
        Public Function DefaultItem() As T
            For Each i In Me
                If i.IsDefault Then Return i
            Next
            For Each i In Me
                If i.Key = "-" Then Return i
            Next
            Return Nothing
        End Function
        Public Function ItemByKey(key As String) As T
            Dim recs = Me
            Dim rec As T
            For Each i In recs
                ' Keys are compared case-insensitively by lowering both sides, so "ab" finds an
                ' item keyed "AB".
                If i.Key.ToLower = key.ToLower Then Return i
            Next
            If ItemByKeyReturnsValue Then
                rec = Activator.CreateInstance(Of T)
                Return rec
            End If
            Return Nothing
        End Function

        Public ReadOnly Property Current(ByVal existing As T) As ICollectionView
            Get
                ' GetDefaultView returns the view shared by every binding to this collection, so
                ' the filter set here applies to all of them until replaced.
                Dim dv As ICollectionView = CollectionViewSource.GetDefaultView(Me)
                dv.SortDescriptions.Add(New SortDescription("SortOrder", ListSortDirection.Ascending))
                ' Deleted items are hidden except the one whose ID equals that of existing. A
                ' record that already refers to a deleted item can therefore still display it.
                dv.Filter = Function(item) As Boolean
                                If CType(item, IQStaticItem).IsDeleted Then
                                    If existing IsNot Nothing Then
                                        If CType(item, IQStaticItem).ID = existing.ID Then Return True
                                    End If
                                    Return False
                                End If
                                Return True
                            End Function
                Return dv
            End Get
        End Property
        Public ReadOnly Property Current As ICollectionView
            Get
                Dim dv As ICollectionView = CollectionViewSource.GetDefaultView(Me)
                dv.SortDescriptions.Add(New SortDescription("SortOrder", ListSortDirection.Ascending))
                ' Unlike the overload above, every deleted item is hidden.
                dv.Filter = Function(item) As Boolean
                                If CType(item, IQStaticItem).IsDeleted Then Return False
                                Return True
                            End Function
                Return dv
            End Get
        End Property




        Public Overloads Function Merge(Of T1 As webApi.IQItem)(apiData As IEnumerable(Of T1), setApiModel As dfSetAPIModel(Of T1), deleteMissingLocalRecords As Boolean) As Boolean
            Return Me.Merge(apiData, setApiModel, deleteMissingLocalRecords, "")
        End Function
        ''' <summary>
        ''' Clears the merge record list, merges each API item, and optionally removes every local
        ''' item that no API item matched. The result is True only when at least one local item was
        ''' removed.
        ''' </summary>
        Public Overloads Function Merge(Of T1 As webApi.IQItem)(apiData As IEnumerable(Of T1), setApiModel As dfSetAPIModel(Of T1), deleteMissingLocalRecords As Boolean, keyCheck As String) As Boolean
            MergeReset()
            For Each i In apiData
                Merge(i, setApiModel, keyCheck)
            Next
            If deleteMissingLocalRecords Then
                If MergeDelete() = True Then Return True
            End If
            Return False
        End Function
        Public Overloads Function Merge(Of T1 As webApi.IQItem)(apiItem As T1, setApiModel As dfSetAPIModel(Of T1)) As T
            Return Merge(apiItem, setApiModel, "")
        End Function

        Public Overloads Function Merge(Of T1 As webApi.IQItem)(apiItem As T1, setApiModel As dfSetAPIModel(Of T1), keyCheck As String) As T
            ' An API item with ID 0 is ignored and not recorded, so with deleteMissingLocalRecords
            ' it protects no local item.
            If apiItem.id = 0 Then Return Nothing

            Dim rc As T
            For Each rc In Me
                If rc.ID = apiItem.id Then
                    ' The delegate's return value is discarded, so setApiModel must change rc in
                    ' place.
                    setApiModel.Invoke(apiItem, rc)
                    _mergeRecords.Add(rc)
                    Return rc
                End If
            Next

            ' keyCheck names a property of the API item. Its value, upper-cased, is matched only
            ' against local items that have no ID yet: with keyCheck "Key" and value "ab", a local
            ' ID-0 item keyed "Ab" is updated.
            If String.IsNullOrEmpty(keyCheck) = False Then
                Dim pi = apiItem.GetType.GetProperty(keyCheck)
                Dim keyV = Convert.ToString(pi.GetValue(apiItem)).ToUpper
                If String.IsNullOrWhiteSpace(keyV) = False Then
                    For Each rc In Me
                        If rc.ID = 0 AndAlso rc.Key.ToUpper = keyV Then
                            setApiModel.Invoke(apiItem, rc)
                            _mergeRecords.Add(rc)
                            Return rc
                        End If
                    Next
                End If
            End If

            rc = Activator.CreateInstance(Of T)
            setApiModel.Invoke(apiItem, rc)
            ' Adding runs OnCollectionChanged, so the new item is linked to the collection and
            ' default handling applies after setApiModel has filled it.
            Me.Add(rc)
            _mergeRecords.Add(rc)
            Return rc
        End Function

        Public Overloads Function Merge(newItem As T) As T
            ' Items without an ID are not merged and Nothing is returned.
            If newItem.ID = 0 Then Return Nothing

            Dim itm As T
            ' This instance is only used to read property metadata from T; the loops below
            ' reassign itm.
            itm = Activator.CreateInstance(Of T)
            Dim pn = {"UserID", "ShortName", "Description", "SpeciesLatin", "Cat",
                      "UltHeight", "AgeCode", "SurveyTypes", "Reqd", "IsDeleted", "IsActivated",
                      "InspectionFrequencyTimeUnit", "InspectionFrequencyTimeQuantity",
                      "RedStatusDays", "AmberStatusDays", "QualityID", "LandscapeValueID", "PotentialID", "StructuralID", "PhysiologyID", "Size",
                      "CategoryID", "SubCategoryID", "Comment", "WorkInput", "WorkOptionInput", "WorkSubOptionInput",
            "IsDefault", "TS", "CreatedByUserID", "CreatedDate", "ModifiedByUserID", "ModifiedDate"}

            Dim props As New List(Of PropertyInfo)
            For Each i In pn
                Dim pi = itm.GetType.GetProperty(i)
                ' Listed names that T does not declare are skipped, so one list serves every item
                ' type.
                If pi IsNot Nothing Then props.Add(pi)
            Next

            ' With CanResetIDs on, a local item with a non-empty key that matches newItem's key
            ' case-insensitively takes the incoming ID, whatever ID it had before.
            If CanResetIDs = True Then
                For Each itm In Me
                    If itm.Key > "" AndAlso itm.Key.ToLower = newItem.Key.ToLower Then
                        itm.ID = newItem.ID
                        Return Merge(props, itm, newItem)
                    End If
                Next
            End If
            For Each itm In Me
                If itm.ID = newItem.ID And itm.ID > 0 Then
                    Return Merge(props, itm, newItem)
                End If
            Next

            For Each itm In Me
                ' Unsynchronised local items are matched by description, case-insensitively, and
                ' adopt the incoming ID.
                If itm.ID = 0 AndAlso itm.Description.ToLower = newItem.Description.ToLower Then
                    itm.ID = newItem.ID
                    Return Merge(props, itm, newItem)
                End If
            Next

            itm = Activator.CreateInstance(Of T)
            ' The item is filled before it is added, so a copied IsDefault of True clears the
            ' other defaults during Add.
            Merge(props, itm, newItem)
            Me.Add(itm)
            Return itm
        End Function
        ''' <summary>
        ''' ID, Description and Key are always copied. The other properties are copied by reflection
        ''' from newItem, and the item is recorded for MergeDelete.
        ''' </summary>
        Private Overloads Function Merge(properties As List(Of PropertyInfo), itm As T, newItem As T) As T
            itm.ID = newItem.ID
            itm.Description = newItem.Description
            itm.Key = newItem.Key

            For Each p In properties
                If p IsNot Nothing Then p.SetValue(itm, p.GetValue(newItem, Nothing))
            Next

            _mergeRecords.Add(itm)
            Return itm
        End Function


        ''' <summary>
        ''' Holds the items matched or created since the last MergeReset. Contains in MergeDelete
        ''' uses Equals, which is reference identity unless T overrides it.
        ''' </summary>
        Private _mergeRecords As New List(Of T)
        Public Sub MergeReset()
            _mergeRecords = New List(Of T)
        End Sub

        Public Function MergeDelete() As Boolean
            Dim r = False
            ' Walks backwards so RemoveAt does not shift the indexes still to be visited.
            For i = Me.Count - 1 To 0 Step -1
                If _mergeRecords.Contains(Me.Item(i)) = False Then
                    Me.RemoveAt(i)
                    r = True
                End If
            Next
            Return r
        End Function
        ''' <summary>
        ''' Renumbers SortOrder from 1 in the current list order, so three items get 1, 2 and 3
        ''' whatever gaps they had.
        ''' </summary>
        Public Sub SortNumbers()
            Dim i As Integer = 1
            For Each it As IQStaticItem In Me
                it.SortOrder = i
                i += 1
            Next
        End Sub

        ''' <summary>
        ''' Receives the API model and the local item to fill; Merge ignores the returned value.
        ''' </summary>
        Public Delegate Function dfSetAPIModel(Of T1)(api As T1, itm As T) As T

    End Class
End Class

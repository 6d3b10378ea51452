Imports System.Collections.Concurrent
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Data
Imports System.Xml

''' <summary>
''' Base of every data item: change notification with derived-property links, ID, XML node, edit
''' and delete state, and the shared validation helpers.
''' </summary>
Public MustInherit Class IQItem
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Public Event Delete As EventHandler
    Public Shared Event SqlConnectedChanged As EventHandler

    ''' <summary>Ends every message for a missing mandatory field.</summary>
    Public Const MANDATORY_WARNING_SUFFIX As String = " is required"
    Public Shared ReadOnly Lock As New Object
    ''' <summary>(registering class, property) to the derived properties raised with it.</summary>
    Private Shared ReadOnly Links As New ConcurrentDictionary(Of (Type, String), List(Of String))

    Private _ID As Integer
    Public Property ID As Integer
        Get
            Return _ID
        End Get
        Set(value As Integer)
            If _ID = value Then Exit Property
            _ID = value
            OnPropertyChanged("ID")
        End Set
    End Property
    Public Property xmlNode As XmlNode
    Public Property IsNew As Boolean

    Private _IsEditMode As Boolean
    Public Overridable Property IsEditMode As Boolean
        Get
            Return _IsEditMode
        End Get
        Set(value As Boolean)
            If _IsEditMode = value Then Exit Property
            _IsEditMode = value
            OnPropertyChanged("IsEditMode")
        End Set
    End Property

    Private _IsCurrentItem As Boolean
    Public Property IsCurrentItem As Boolean
        Get
            Return _IsCurrentItem
        End Get
        Set(value As Boolean)
            If _IsCurrentItem = value Then Exit Property
            _IsCurrentItem = value
            OnPropertyChanged("IsCurrentItem")
        End Set
    End Property

    Public ReadOnly Property ObjectDescription As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Private _SetEditModeCommand As RelayCommand
    Public ReadOnly Property SetEditModeCommand As RelayCommand
        Get
            If _SetEditModeCommand Is Nothing Then _SetEditModeCommand = New RelayCommand(Sub() IsEditMode = True)
            Return _SetEditModeCommand
        End Get
    End Property
    Private _DeleteCommand As RelayCommand
    Public ReadOnly Property DeleteCommand As RelayCommand
        Get
            If _DeleteCommand Is Nothing Then _DeleteCommand = New RelayCommand(Sub() OnDelete(True))
            Return _DeleteCommand
        End Get
    End Property

    ''' <summary>
    ''' Raises the change, then every property linked to it by AddLink in this class or a base.
    ''' </summary>
    Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        Dim deps As List(Of String) = Nothing
        Dim t = Me.GetType
        Do While t IsNot Nothing
            If Links.TryGetValue((t, propertyName), deps) Then
                For Each d In deps
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(d))
                Next
            End If
            t = t.BaseType
        Loop
    End Sub

    ''' <summary>Raises a change of every property, after the values were refreshed from the server.</summary>
    Public Sub Refreshed()
        OnPropertyChanged("")
    End Sub

    ''' <summary>
    ''' Called from a Shared Sub New with New StackFrame: the frame names the registering class.
    ''' </summary>
    Public Shared Sub AddLink(frame As StackFrame, propertyName As String, ParamArray dependents() As String)
        Links.GetOrAdd((frame.GetMethod.DeclaringType, propertyName), Function(k) New List(Of String)).AddRange(dependents)
    End Sub

    ''' <summary>Asks first when confirm is set, then raises Delete for the owning list.</summary>
    Protected Sub OnDelete(confirm As Boolean)
        If confirm AndAlso EH.MsgBox("Do you want to delete this " & ObjectDescription & "?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then Exit Sub
        RaiseEvent Delete(Me, EventArgs.Empty)
    End Sub

    ''' <summary>The validation message for a property, from the class's own IDataErrorInfo.</summary>
    Default Public ReadOnly Property Item(columnName As String) As String
        Get
            If TypeOf Me Is IDataErrorInfo Then Return CType(Me, IDataErrorInfo)(columnName)
            Return ""
        End Get
    End Property

    Public Class InputCheck
        Public Property Warning As String
    End Class
    Protected Shared Function CheckInput(fieldID As FieldKeys, value As Object) As InputCheck
        Dim def As Field.FieldKeyDefinition = Nothing
        Dim label = If(Field.AllKeys.TryGetValue(fieldID, def), def.Label, fieldID.ToString)
        Return New InputCheck With {.Warning = ValidateRequired(fieldID, label, If(value Is Nothing, "", value.ToString), False)}
    End Function

    ''' <summary>
    ''' "" when the value is given, the field is not mandatory for the loaded survey type, or the
    ''' tree is removed and the field does not apply to removed trees.
    ''' </summary>
    Public Shared Function ValidateRequired(key As FieldKeys, label As String, summary As String, isRemoved As Boolean) As String
        Dim def As Field.FieldKeyDefinition = Nothing
        If Not String.IsNullOrWhiteSpace(summary) OrElse Not Field.AllKeys.TryGetValue(key, def) Then Return ""
        If isRemoved AndAlso Not def.AppliesToRemovedTrees Then Return ""
        If def.IsMandatory Then Return label & MANDATORY_WARNING_SUFFIX
        Return ""
    End Function
    Public Shared Function ValidateRequired(key As FieldKeys, label As String, value As IQItem) As String
        Return ValidateRequired(key, label, If(value Is Nothing, "", value.ToString), False)
    End Function
    Public Shared Function ValidateRequired(field As Field.FieldKeyDefinition, label As String, summary As String, isRemoved As Boolean) As String
        Return ValidateRequired(field.ID, label, summary, isRemoved)
    End Function
    Public Shared Function ValidateRequired(field As Field.FieldKeyDefinition, label As String, value As IQItem) As String
        Return ValidateRequired(field.ID, label, value)
    End Function

    ''' <summary>
    ''' The distinct messages of every property of an item, or of each item of a list, one a line.
    ''' </summary>
    Protected Shared Function ListErrors(items As Object) As String
        Dim msgs As New List(Of String)
        For Each o In If(TryCast(items, IEnumerable), {items})
            Dim info = TryCast(o, IDataErrorInfo)
            If info Is Nothing Then Continue For
            For Each p In o.GetType.GetProperties
                Dim m = info(p.Name)
                If m > "" AndAlso Not msgs.Contains(m) Then msgs.Add(m)
            Next
        Next
        Return String.Join(vbCrLf, msgs)
    End Function

    Public Shared Function CompareDouble(a As Double?, b As Double?) As Integer
        Return Nullable.Compare(a, b)
    End Function
    Public Shared Function CompareGUID(a As Guid?, b As Guid?) As Integer
        Return Nullable.Compare(a, b)
    End Function

    Public Shared ReadOnly Property IsSqlConnected As Boolean
    Public Shared Sub SetIsSqlConnected(value As Boolean)
        _IsSqlConnected = value
        RaiseEvent SqlConnectedChanged(Nothing, EventArgs.Empty)
    End Sub

    Public Interface ItemIDCollection(Of T)
        Function ItemByID(id As Integer) As T
    End Interface

    Public Class Collection(Of T As IQItem)
        Inherits ObservableCollection(Of T)

        Public Overloads Sub OnPropertyChanged(propertyName As String)
            OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
        End Sub

        Public Function ItemByID(id As Integer) As T
            For Each i In Me
                If i.ID = id Then Return i
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A view of its own for one drop-down (the default view is shared): deleted static items
        ''' are left out unless it is the one already chosen. A drop-down follows its view's current
        ''' item, so the view starts on the chosen item, or on none when nothing is chosen.
        ''' </summary>
        Public Function GetView(existing As T) As ICollectionView
            Dim v As New ListCollectionView(Me)
            v.Filter = Function(o) o Is existing OrElse Not (TypeOf o Is IQStaticItem AndAlso CType(o, IQStaticItem).IsDeleted)
            v.MoveCurrentTo(existing)
            Return v
        End Function
        Default Public Overloads ReadOnly Property Item(existing As T) As ICollectionView
            Get
                Return GetView(existing)
            End Get
        End Property
        Public Function Recent(existing As T) As ICollectionView
            Return GetView(existing)
        End Function
    End Class

    ''' <summary>
    ''' Holds the owner's link, by the ID property named, to an item of a static list. Reading
    ''' names the owner's property; a change of the ID from elsewhere raises the names read.
    ''' With useDefault, an unset or unknown ID reads as the list's default item.
    ''' </summary>
    Public Class ReferenceValue(Of T As {IQStaticItem, New})
        Implements IDisposable

        Private ReadOnly _owner As IQItem
        Private ReadOnly _idProperty As PropertyInfo
        Private ReadOnly _useDefault As Boolean
        Private ReadOnly _names As New List(Of String)
        Private _item As T
        Private _setting As Boolean
        Public ReadOnly Property ReferenceList As IQStaticItem.Collection(Of T)

        Public Sub New(owner As IQItem, list As IQStaticItem.Collection(Of T), idPropertyName As String, Optional useDefault As Boolean = False)
            _owner = owner
            ReferenceList = list
            _idProperty = owner.GetType.GetProperty(idPropertyName)
            _useDefault = useDefault
            AddHandler owner.PropertyChanged, AddressOf Owner_PropertyChanged
        End Sub

        ''' <summary>The held item is kept while its ID matches, so items without an ID yet work.</summary>
        Private Function Find() As T
            Dim id = _idProperty.GetValue(_owner)
            If id Is Nothing Then Return Nothing
            If _item Is Nothing OrElse _item.ID <> CInt(id) Then _item = ReferenceList.ItemByID(CInt(id))
            Return _item
        End Function
        Public Function GetValue() As T
            Dim v = Find()
            If v Is Nothing AndAlso _useDefault Then Return ReferenceList.DefaultItem
            Return v
        End Function
        Default Public ReadOnly Property Item(name As String) As T
            Get
                If Not _names.Contains(name) Then _names.Add(name)
                Return GetValue()
            End Get
        End Property
        Public ReadOnly Property Value(name As String) As T
            Get
                Return Me(name)
            End Get
        End Property

        ''' <summary>Sets the owner's ID and raises name; False when the item was already set.</summary>
        Public Function SetValue(value As T, name As String) As Boolean
            If Not _names.Contains(name) Then _names.Add(name)
            If value Is Find() Then Return False
            _item = value
            _setting = True
            _idProperty.SetValue(_owner, If(value Is Nothing, Nothing, CObj(value.ID)))
            _setting = False
            _owner.OnPropertyChanged(name)
            Return True
        End Function

        Private Sub Owner_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            If _setting OrElse e.PropertyName <> _idProperty.Name Then Exit Sub
            For Each n In _names.ToArray
                _owner.OnPropertyChanged(n)
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler _owner.PropertyChanged, AddressOf Owner_PropertyChanged
        End Sub
    End Class

    ''' <summary>
    ''' Holds the owner's parent item. The item given or set is kept; without one it is looked up
    ''' in the list by the owner's ID property.
    ''' </summary>
    Public Class ParentValue(Of T As IQItem)
        Private ReadOnly _owner As IQItem
        Private ReadOnly _list As ItemIDCollection(Of T)
        Private ReadOnly _idProperty As PropertyInfo
        Private _item As T

        Public Sub New(owner As IQItem, list As ItemIDCollection(Of T), idProperty As PropertyInfo, Optional initial As T = Nothing)
            _owner = owner
            _list = list
            _idProperty = idProperty
            _item = initial
        End Sub
        Public Function GetValue() As T
            If _item Is Nothing AndAlso _idProperty IsNot Nothing Then _item = _list.ItemByID(CInt(_idProperty.GetValue(_owner)))
            Return _item
        End Function
        Public Sub SetValue(value As T, name As String)
            If value Is GetValue() Then Exit Sub
            _item = value
            If _idProperty IsNot Nothing Then _idProperty.SetValue(_owner, If(value Is Nothing, Nothing, CObj(value.ID)))
            _owner.OnPropertyChanged(name)
        End Sub
    End Class
End Class
